' Shows a splash screen with a progress bar and labels holding license, product, version and build
' text. Init fills the labels once, and UpdateSplash can then be called from any thread to move
' the bar.
Imports ixdevio

Public Class ucSplash
    Private licnum As String
    Private version As String
    Public Sub UpdateSplash(ByVal percent As Integer)
        If Me.InvokeRequired Then ' if not invoked ucSplash will not get updated
            ' Invoke runs this method again on the control's own thread and waits until the bar is
            ' set.
            Me.Invoke(Sub() UpdateSplash(percent))
        Else
            ' Values outside 0 to 100 leave the bar unchanged but still repaint, so -1 only
            ' refreshes.
            If percent >= 0 AndAlso percent <= 100 Then
                Me.ProgressBar.Value = percent
            End If
            Me.Refresh()
        End If
    End Sub

    Public Sub Init(version As String, build As String)
        Me.version = version
        With lbllictype
            ' Each label is moved onto PictureBox1 so it draws over the image, and its Location
            ' becomes relative to the picture box.
            .Parent = Me.PictureBox1
            .Text = clsMusicShow.Product.Current.LicenseType.ToString
        End With
        With lbllicensenumber
            .Parent = Me.PictureBox1
            .Text = clsMusicShow.Product.Current.Key
        End With
        With lblproductname
            .Parent = Me.PictureBox1
            .Text = My.Application.Info.ProductName
        End With
        With lblversion
            .Parent = Me.PictureBox1
            .Text = version
        End With
        With lblsernum
            .Parent = Me.PictureBox1
            .Text = clsMusicShow.Product.Current.ProductNumber
        End With
        With lblbuild
            .Parent = Me.PictureBox1
            .Text = build
        End With
        With lblcopyright
            .Parent = Me.PictureBox1
            .Text = My.Application.Info.Copyright
        End With
        With lblcomment
            .Parent = Me.PictureBox1
            .Text = My.Application.Info.Description
        End With
    End Sub
End Class
