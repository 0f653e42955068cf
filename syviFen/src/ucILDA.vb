''' <summary>
''' Shows the frames of one ILDA file in PictureBox1, with the file path and a frame counter in
''' labels and an animate toggle that drives Timer1. LoadILDA clears the control, builds a clsILDA
''' from the path and draws frame 0 through Display_ILDA(True). Timer ticks then step frameptr and
''' redraw with Display_ILDA(False). The fields ilda, frameptr and rotate are shared by these
''' methods, and each redraw disposes the image it replaces.
''' </summary>
Public Class ucILDA
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Reset must come after InitializeComponent because it uses Timer1, PictureBox1 and the
        ' labels that the designer creates.
        Reset()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private ilda As ixdevio.clsILDA = Nothing
    ''' <summary>
    ''' This is the zero-based index of the frame shown.
    ''' </summary>
    Private frameptr As Integer = 0
    ''' <summary>
    ''' It is passed to every Bitmap call, and nothing in this class changes it.
    ''' </summary>
    Private rotate As Boolean = True
    Private Sub Display_ILDA(init As Boolean)
        ' Without a loaded, valid file that has at least one frame, nothing is drawn and the state
        ' left by Reset stays.
        If Not ilda Is Nothing AndAlso ilda.IsValid AndAlso ilda.FrameCount <> 0 Then
            If init Then
                Me.frameptr = 0
                With lblilda
                    .Visible = True
                    .Text = Me.ilda.FilePath
                End With
                With rbanimate
                    ' Animation is offered only for two or more frames, which matches the guard in
                    ' Timer1_Tick.
                    .Enabled = Me.ilda.FrameCount > 1
                    .Checked = False
                End With
            End If

            With lblframe
                ' The label is one-based, so with frameptr 2 of 5 frames it reads "frame: 3/5".
                .Text = String.Format("frame: {0}/{1}", Me.frameptr + 1, Me.ilda.FrameCount)
                .Visible = True
            End With
            With Me.PictureBox1
                Dim im As Image = ilda.Bitmap(Me.frameptr, rotate)
                Dim bm As Image = .Image
                ' The new image is set before the old one is disposed, so the box never holds a
                ' disposed image.
                .Image = im
                If Not bm Is Nothing Then bm.Dispose()
            End With
        End If

    End Sub
    Private Sub Reset()
        Timer1.Enabled = False
        With Me.PictureBox1
            Dim bm As Image = .Image
            .Image = Nothing
            If Not bm Is Nothing Then bm.Dispose()
        End With
        lblilda.Visible = False
        With rbanimate
            .Enabled = False : .Checked = False
        End With
        With lblframe
            .Text = "frame: 0/0"
            .Visible = False
        End With
    End Sub
    Public Sub LoadILDA(ByVal ildaPath As String)
        Reset()
        ' With a null or empty path the control stays in its cleared state.
        If String.IsNullOrEmpty(ildaPath) Then Exit Sub

        ilda = New ixdevio.clsILDA(ildaPath)
        If Not ilda Is Nothing AndAlso ilda.IsValid Then
            Display_ILDA(True)
        End If
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Not Me.ilda Is Nothing AndAlso Me.ilda.FrameCount > 1 Then
            ' This wraps around. With 4 frames, index 3 goes back to 0.
            Me.frameptr = (Me.frameptr + 1) Mod Me.ilda.FrameCount
            Display_ILDA(False)
        End If
    End Sub

    Private Sub rbanimate_Click(sender As Object, e As EventArgs) Handles rbanimate.Click
        ' Each click flips the check state by hand, and the timer runs exactly while the button is
        ' checked.
        rbanimate.Checked = Not rbanimate.Checked : Timer1.Enabled = rbanimate.Checked
    End Sub
End Class
