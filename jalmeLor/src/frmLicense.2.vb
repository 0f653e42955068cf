''' <summary>
''' Displays machine and product identifiers and the saved license code on load, and saves an edited
''' code to application settings.
''' </summary>
Public Class frmLicense
    Private Sub frmLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Built from the saved code, not from the text box.
        Dim prod As New ixdevio.clsMusicShow.Product(ixdevio.clsMusicShow.Product.eProduct.winshow, My.Application, My.Settings.LicenseCode, "")

        tbWinser.Text = ixdevio.WinEnviron.winser
        tbprodser.Text = prod.ProductNumber
        lblictype.Text = prod.LicenseType.ToString
        tblicensenumber.Text = My.Settings.LicenseCode

    End Sub


    Private Sub Buttonclose_Click_1(sender As Object, e As EventArgs) Handles Buttonclose.Click
        Me.Close()
    End Sub

    Private Sub ButtonSave_Click_1(sender As Object, e As EventArgs) Handles ButtonSave.Click
        ' The displayed product details refresh only when the form loads again.
        My.Settings.LicenseCode = tblicensenumber.Text
        My.Settings.Save()
    End Sub
End Class
