Partial Class frmShow
    Inherits System.Windows.Forms.Form

    Friend WithEvents ButtonOff As Button
End Class
