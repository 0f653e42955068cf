Imports ixdevio
Public Class frmManage
    ' ===================================================================
    '  Form Load / Close
    ' ===================================================================
    Private Sub frmManage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Output boxes stay read-only so keys can be copied but not edited.
        tbregistered.ReadOnly = True
        tbpro.ReadOnly = True

        ' ensure the Generate button is the default, and Escape cancels
        Me.AcceptButton = Me.btngenerate
        Me.CancelButton = Me.Buttonclose

        ' apply theme to this form and all its controls
        modHelpers.ApplyTheme(Me)

    End Sub


    ''' <summary>
    ''' Closes the registration generator form.
    ''' </summary>
    Private Sub Buttonclose_Click(sender As Object, e As EventArgs) Handles Buttonclose.Click
        Me.Close()
    End Sub


    Private Sub btngenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btngenerate.Click
        ' 1) Validate Windows Serial is entered
        Dim winSerial = tbWinser.Text.Trim()
        If String.IsNullOrWhiteSpace(winSerial) Then
            ' Stale keys are cleared so a blank entry never leaves a previous customer's keys on
            ' screen.
            tbregistered.Clear()
            tbpro.Clear()
            MessageBox.Show(Me, "Please enter the customer's Windows Serial Number.", "Windows Serial Required", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            tbWinser.Focus()
            Return
        End If

        ' 2) Use the helper in Product to calculate ProductSerial & Keys
        Dim details = clsMusicShow.Product.GenerateLicenseDetails(winSerial)

        ' 3) (Optional) Check/User-entered ProductSerial
        '    If tbprodser is populated, user is verifying; warn if mismatch.
        Dim customerProdSerial = tbprodser.Text.Trim()
        ' A blank product serial skips the check, and keys are shown from the Windows serial
        ' alone.
        If Not String.IsNullOrWhiteSpace(customerProdSerial) Then
            ' Case is ignored, so a lower-case serial still matches; surrounding spaces were
            ' already trimmed.
            If Not String.Equals(customerProdSerial, details.ProductSerial, StringComparison.OrdinalIgnoreCase) Then
                ' Keys from an earlier run are cleared so none stay visible beside the mismatch
                ' warning.
                tbregistered.Clear()
                tbpro.Clear()
                MessageBox.Show(Me, $"Warning: Customer's Product Serial ('{customerProdSerial}') does not match calculated ('{details.ProductSerial}')!", "Mismatch Detected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                tbprodser.Focus()
                tbprodser.SelectAll()
                Return
            End If
        End If

        ' 4) Display
        tbregistered.Text = details.RegistrationKey
        tbpro.Text = details.ProfessionalKey
    End Sub
End Class
