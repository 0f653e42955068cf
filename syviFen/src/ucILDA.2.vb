' Shows the frames of a file read through clsILDA in PictureBox1, with labels for the file path
' and the current frame, and can step through the frames on Timer1. LoadILDA clears the control,
' builds a new clsILDA and, if it is valid, draws the first frame. Each tick moves frameptr
' forward and redraws it, and clicking rbanimate turns the timer on or off. Every redraw hands
' PictureBox1 a new bitmap and disposes the one it replaced.
Imports ixdevio

Public Class ucILDA
    Private ilda As clsILDA = Nothing
    Private frameptr As Integer = 0
    Private rotate As Boolean = True

    Public Sub New()
        InitializeComponent()
        Reset()
    End Sub

    ''' <summary>
    ''' With init True the frame pointer returns to zero and the path label and animate button are
    ''' set up; with False only the current frame is redrawn. Nothing happens without valid data
    ''' holding at least one frame.
    ''' </summary>
    Private Sub Display_ILDA(init As Boolean)
        If ilda IsNot Nothing AndAlso ilda.IsValid AndAlso ilda.FrameCount <> 0 Then
            If init Then
                frameptr = 0
                With lblilda
                    .Visible = True
                    .Text = ilda.FilePath
                End With
                With rbanimate
                    .Enabled = ilda.FrameCount > 1
                    .Checked = False
                End With
            End If
            With lblframe
                ' frameptr counts from zero but is shown from one, so frameptr 2 of 5 frames reads
                ' "frame: 3/5".
                .Text = $"frame: {frameptr + 1}/{ilda.FrameCount}"
                .Visible = True
            End With

            Dim bm As Bitmap = ilda.Bitmap(frameptr, rotate)
            ' The old image is held until the new one is assigned, so it is disposed only after
            ' PictureBox1 no longer shows it.
            Dim bm_curr As Image = PictureBox1.Image
            PictureBox1.Image = bm

            bm_curr?.Dispose()
        End If
    End Sub

    Private Sub Reset()
        Timer1.Enabled = False
        Dim bm_curr As Image = PictureBox1.Image 'dispose existing image for performance's sake
        PictureBox1.Image = Nothing
        bm_curr?.Dispose()

        lblilda.Visible = False
        With rbanimate
            .Enabled = False
            .Checked = False
        End With
        With lblframe
            .Text = $"frame: 0/0"
            .Visible = False
        End With
    End Sub

    'PUBLIC INTERFACE
    Public Sub LoadILDA(ildaPath As String)
        ' Reset runs before the path check, so an empty or null path leaves the control cleared.
        Reset()
        If Not String.IsNullOrEmpty(ildaPath) Then
            ilda = New clsILDA(ildaPath)
            If ilda IsNot Nothing AndAlso ilda.IsValid Then
                Call Display_ILDA(True)
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If ilda IsNot Nothing Then
            If ilda.FrameCount > 1 Then
                ' The pointer wraps around: with 4 frames it goes 3 to 0.
                frameptr = (frameptr + 1) Mod ilda.FrameCount
                Call Display_ILDA(False)
            End If
        End If
    End Sub

    Private Sub rbanimate_Click(sender As Object, e As EventArgs) Handles rbanimate.Click
        ' The click flips Checked by hand, and Checked alone decides whether the timer runs.
        rbanimate.Checked = Not rbanimate.Checked
        Timer1.Enabled = rbanimate.Checked
    End Sub
End Class
