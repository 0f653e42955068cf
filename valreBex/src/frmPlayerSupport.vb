''' <summary>
''' A modal picker where each button stores one ePlayerCommand in SelectedCommand, sets DialogResult
''' and closes, so the caller reads SelectedCommand after ShowDialog returns.
''' </summary>
Public Class frmPlayerSupport

	Public Enum ePlayerCommand
		None = 0
		Status
		ControlMode
		Reposition
		[Exit]
	End Enum

	''' <summary>
	''' On a new instance this stays None until a button sets it, so a close without a button press
	''' also reads as None.
	''' </summary>
	Public Property SelectedCommand As ePlayerCommand = ePlayerCommand.None

	Private Sub btnStatus_Click(sender As Object, e As EventArgs) Handles btnstatus.Click
		SelectedCommand = ePlayerCommand.Status
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub btnControl_Click(sender As Object, e As EventArgs) Handles btncontrol.Click
		SelectedCommand = ePlayerCommand.ControlMode
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub btnReposition_Click(sender As Object, e As EventArgs) Handles btnreposition.Click
		SelectedCommand = ePlayerCommand.Reposition
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnexit.Click
		SelectedCommand = ePlayerCommand.Exit
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub btnNone_Click(sender As Object, e As EventArgs) Handles btnnone.Click
		SelectedCommand = ePlayerCommand.None
		' None is the only choice that returns Cancel; every other button returns OK.
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

End Class
