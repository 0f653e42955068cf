''' <summary>
''' Shows a modal chooser for which kind of update to run: content, Velopack, or none. Each button
''' stores its choice in SelectedUpdateType, sets DialogResult (OK for a real choice, Cancel for
''' none) and closes, so the caller reads SelectedUpdateType after ShowDialog returns. The
''' constructor taking a point switches to manual placement, and OnLoad then moves the window so it
''' stays on the working area of the screen holding that point.
''' </summary>
Public Class frmUpdates
    Enum eUpdateType
        None
        Content
        Velopack
    End Enum

    Private _targetLocation As Point = Point.Empty
    Sub New()
        InitializeComponent()
        StartPosition = FormStartPosition.CenterParent ' temporarily center on parent
    End Sub
    Sub New(targetLocation As Point)
        Me.New()
        _targetLocation = targetLocation
        ' Point.Empty (0,0) means "no target", so a target of exactly (0,0) keeps the
        ' parent-centered placement.
        If _targetLocation <> Point.Empty Then StartPosition = FormStartPosition.Manual
    End Sub

    ''' <summary>
    ''' Nothing on an enum is its zero value, so this starts as None.
    ''' </summary>
    Private _SelectedUpdateType As eUpdateType = Nothing
    Public Property SelectedUpdateType As eUpdateType
        Get
            Return _SelectedUpdateType
        End Get
        Set(value As eUpdateType)
            _SelectedUpdateType = value
        End Set
    End Property

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        SelectedUpdateType = eUpdateType.None
        Me.DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnContent_Click(sender As Object, e As EventArgs) Handles btncontent.Click
        SelectedUpdateType = eUpdateType.Content
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnVelo_Click(sender As Object, e As EventArgs) Handles btnvelo.Click
        SelectedUpdateType = eUpdateType.Velopack
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        CancelButton = btncancel

        ixdevio.modHelpers.ApplyTheme(Me)

        If _targetLocation <> Point.Empty Then
            Dim targetScreen = Screen.FromPoint(_targetLocation)
            Dim workArea = targetScreen.WorkingArea
            ' Clamps the window inside the work area, e.g. a 1920-wide area, a 400-wide form and
            ' target X 1800 give Min(1800, 1520) = 1520, so the right edge stays on screen.
            Dim X = Math.Min(_targetLocation.X, workArea.Right - Me.Width)
            Dim Y = Math.Min(_targetLocation.Y, workArea.Bottom - Me.Height)
            Me.Location = New Point(Math.Max(workArea.Left, X), Math.Max(workArea.Top, Y))
        End If
    End Sub
End Class
