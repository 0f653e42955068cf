''' <summary>
''' The picture box the AV player and the show window place on their forms.
''' </summary>
Public Class custompicturebox
    Inherits PictureBox
End Class
