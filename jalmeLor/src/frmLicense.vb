''' <summary>
''' Shows the machine serial, the product number and the current license status, and lets the user
''' enter and activate a license key. Load fills read-only fields and colors a status label by
''' license type. Typing in the key box is rewritten into dash-separated groups of five hex digits.
''' Save passes the trimmed key to TryApplyLicenseKey and stores it in settings only when that
''' succeeds. The _formatting flag, shared with the text-change handler, stops that handler from
''' reacting to its own rewrite.
''' </summary>
Public Class frmLicense

    ''' <summary>
    ''' True only while the TextChanged handler assigns the box's text, so the nested TextChanged
    ''' raised by that assignment exits at once instead of reformatting again.
    ''' </summary>
    Private _formatting As Boolean = False

    Private Sub form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set Version in Title
        Dim myVersion = My.Application.Info.Version
        Me.Text = $"{Me.Text} - v{myVersion.Major}.{myVersion.Minor}.{myVersion.Build}"

        ' Populate Info
        tbWinser.Text = ixdevio.WinEnviron.winser()
        tbWinser.ReadOnly = True
        tbprodser.Text = ixdevio.clsMusicShow.Product.Current.ProductNumber
        tbprodser.ReadOnly = True


        Dim current As ixdevio.clsMusicShow.Product = ixdevio.clsMusicShow.Product.Current
        Dim OptionalText As String

        If current.IsPro Then
            OptionalText = "Professional"
        Else
            OptionalText = "Registered"
        End If

        ' Each known license type gets its own text and color; any other value falls to Case Else,
        ' which shows the enum name in black.
        Select Case current.LicenseType
            Case ixdevio.clsMusicShow.Product.eLicenseType.Registered
                ' "d" is the short date pattern of the current culture.
                Dim warnDateString As String = current.Unsupported().ToString("d")
                lblictype.Text = $"{OptionalText} (Version sunsets on {warnDateString})"
                lblictype.ForeColor = Color.DarkOrange
            Case ixdevio.clsMusicShow.Product.eLicenseType.Unsupported
                Dim warnDateString As String = current.Unsupported().ToString("d")
                lblictype.Text = $"Unsupported (Sunset on {warnDateString})"
                lblictype.ForeColor = Color.Red
            Case ixdevio.clsMusicShow.Product.eLicenseType.Trial
                lblictype.Text = $"Trial ({current.TrialDaysRemaining} days remaining)"
                lblictype.ForeColor = Color.Blue
            Case ixdevio.clsMusicShow.Product.eLicenseType.Unregistered
                lblictype.Text = "Unregistered (Trial Expired)"
                lblictype.ForeColor = Color.Red
            Case ixdevio.clsMusicShow.Product.eLicenseType.Professional
                lblictype.Text = "Professional Edition"
                lblictype.ForeColor = Color.Green
            Case ixdevio.clsMusicShow.Product.eLicenseType.Registered
                lblictype.Text = "Registered (Basic Edition)"
                lblictype.ForeColor = Color.Green
            Case Else
                lblictype.Text = current.LicenseType.ToString
                lblictype.ForeColor = Color.Black
        End Select

        With tblicensenumber
            ' Upper casing matches the uppercase hex digits the formatter below produces.
            .CharacterCasing = CharacterCasing.Upper
            .Text = current.UserLicenseCode
        End With

        ' Enter triggers Save and Esc triggers Close.
        Me.AcceptButton = ButtonSave
        Me.CancelButton = Buttonclose
        ixdevio.modHelpers.ApplyTheme(Me)
    End Sub

    Private Sub Buttonclose_Click(sender As Object, e As EventArgs) Handles Buttonclose.Click
        Me.Close()

    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click

        Dim enteredKey = tblicensenumber.Text.Trim()

        ' IsPro is read after the key is applied, so the message reflects the newly applied
        ' license.
        If ixdevio.clsMusicShow.Product.Current.TryApplyLicenseKey(enteredKey) Then
            My.Settings.UserLicenseCode = enteredKey
            ' Saving the settings makes the accepted key outlast a restart.
            My.Settings.Save()

            Dim OptionalText As String
            OptionalText = If(ixdevio.clsMusicShow.Product.Current.IsPro, "Professional", "Registered")

            MessageBox.Show($"License activated successfully as {OptionalText}!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("The license key entered is invalid for this computer.", "Activation Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On failure the whole key is selected, so the user can retype it at once.
            tblicensenumber.Focus()
            tblicensenumber.SelectAll()
        End If
    End Sub

    Private Sub tblicensenumber_TextChanged(sender As Object, e As EventArgs) Handles tblicensenumber.TextChanged

        If _formatting Then Exit Sub

        Dim tb As TextBox = DirectCast(sender, TextBox)
        ' Dashes are removed first, so separators already in the box don't count toward grouping.
        Dim inputText = tb.Text.Replace("-", "").ToUpper().Trim()

        Dim hexChars As New System.Text.StringBuilder()
        For Each c As Char In inputText
            ' Any character that is not a hex digit is dropped, e.g. "ab-12z" becomes "AB12".
            If "0123456789ABCDEF".Contains(c) Then
                hexChars.Append(c)
            End If
        Next
        Dim rawHex = hexChars.ToString()

        ' Caps the key at 20 hex digits, which is four groups of five.
        If rawHex.Length > 20 Then
            rawHex = rawHex.Substring(0, 20)
        End If

        Dim formatted As New System.Text.StringBuilder()
        For i = 0 To rawHex.Length - 1
            ' A dash goes before indexes 5, 10 and 15, e.g. "0123456789AB" becomes
            ' "01234-56789-AB".
            If i > 0 AndAlso i Mod 5 = 0 Then
                formatted.Append("-"c)
            End If
            formatted.Append(rawHex(i))
        Next
        Dim finalStr = formatted.ToString()

        ' Update the TextBox safely
        _formatting = True
        Dim currentSelectionStart = tb.SelectionStart
        tb.Text = finalStr

        ' Move the cursor to the end of the formatted text
        tb.SelectionStart = tb.Text.Length
        _formatting = False
    End Sub
End Class
