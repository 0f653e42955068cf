''' <summary>
''' Splash window that centers itself on the primary screen, stays on top, fills its labels from
''' assembly info and from license details built from saved settings, and shows caller progress in
''' its title bar.
''' </summary>
Public Class frmSplash
    Private Sub form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim prodInfo As ixdevio.clsMusicShow.Product

        'centers window on screen
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        ' The division yields a Double that is rounded when assigned, e.g. width 1920 and form 500
        ' give 710.
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        Me.TopMost = True

        ' The license type and product number labels below both come from this object.
        prodInfo = New ixdevio.clsMusicShow.Product(My.Application, My.Settings.UserLicenseCode, My.Settings.TrialStartDate, My.Settings.FirstRun, "")

        lbllictype.Text = prodInfo.LicenseType.ToString
        lbllicensenumber.Text = My.Settings.UserLicenseCode

        lblproductname.Text = My.Application.Info.ProductName
        ' Shows major.minor.build only, e.g. 2.1.30, leaving out the revision.
        lblVersion.Text = "Version " & My.Application.Info.Version.Major & "." & _
                         My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        'assign account number for product
        lblSerNum.Text = prodInfo.ProductNumber
        'assign copyright text
        lblCopyRight.Text = My.Application.Info.Copyright
        'assign product comment
        lblcomment.Text = My.Application.Info.Description
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Replaces the title with the message plus an ellipsis, e.g. "Loading" becomes "Loading...".
    ''' </summary>
    Public Sub UpdateSplash(statusMessage As String)
        ' update splash screen
        Me.Text = statusMessage & "..."
    End Sub

End Class
