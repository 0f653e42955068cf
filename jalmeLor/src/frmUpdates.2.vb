''' <summary>
''' Modal chooser that stores the kind of update the user picked in SelectedUpdateType and closes
''' with OK, or closes with Cancel and None. If a caller passes a screen point, OnLoad places the
''' form there, kept inside that screen's working area; otherwise the form centres on its parent.
''' </summary>
Public Class frmUpdates
    Public Enum eUpdateType
        None
        Content
        Velopack
    End Enum

    Private _targetLocation As Point = Point.Empty
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(targetLocation As Point)
        Me.New()
        _targetLocation = targetLocation
    End Sub



    Public Property SelectedUpdateType As eUpdateType = eUpdateType.None

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        SelectedUpdateType = eUpdateType.None
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnContent_Click(sender As Object, e As EventArgs) Handles btncontent.Click
        SelectedUpdateType = eUpdateType.Content
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnVelo_Click(sender As Object, e As EventArgs) Handles btnvelo.Click
        SelectedUpdateType = eUpdateType.Velopack
        DialogResult = DialogResult.OK
        Close()
    End Sub


    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Point.Empty means no location was given, so passing (0,0) also falls back to centring.
        If _targetLocation <> Point.Empty Then
            StartPosition = FormStartPosition.Manual

            Dim wa = Screen.FromPoint(_targetLocation).WorkingArea
            ' With a working-area right edge of 1920 and a width of 400, an X of 1800 becomes
            ' 1520, so the form stays fully on screen.
            Dim x = Math.Min(_targetLocation.X, wa.Right - Width)
            Dim y = Math.Min(_targetLocation.Y, wa.Bottom - Height)
            Location = New Point(Math.Max(wa.Left, x), Math.Max(wa.Top, y))
        Else
            StartPosition = FormStartPosition.CenterParent
        End If
    End Sub
End Class
