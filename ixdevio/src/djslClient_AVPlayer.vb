''' <summary>
''' Ties the AV player communication client to a Windows form, registering with the form's handle
''' and reporting the form's name in Status.
''' </summary>
Public Class lorvitroClient_AVPlayer
	Inherits lorvitroComm_AVPlayer

	Private _parentForm As Form

	Public Sub New(parentForm As Form, Optional clientSuffix As String = "", Optional diagmode As eDiagMode = eDiagMode.dmNormal, Optional realtimelogging As Boolean = False)
		MyBase.New(diagmode, realtimelogging)

		_parentForm = parentForm
		InitializeClient(clientSuffix)

	End Sub

	Private Sub InitializeClient(suffix As String)
		Dim name = My.Application.Info.AssemblyName

		If Not String.IsNullOrEmpty(suffix) Then
			name = $"{name}_{suffix}"
		End If

		Initialize(_parentForm.Handle, name)

		' BeginInvoke queues the flush on the form's thread, so it runs after the constructor has
		' returned and the caller has had a chance to attach event handlers.
		_parentForm.BeginInvoke(Sub() FlushStartupEvents())

	End Sub

	Public Sub Term()
		Close()
	End Sub

	Public Overloads ReadOnly Property Status As lorvitroMessages
		Get
			Dim status_msg_stack = StatusMessages()
			status_msg_stack.Source = Me.GetType.Name

			status_msg_stack.StoreSep(Me.GetType.Name, "Status")
			status_msg_stack.StoreTitled("ParentForm", _parentForm.Name, "Status")

			status_msg_stack.Store(MyBase.Status)

			Return status_msg_stack

		End Get
	End Property

End Class
