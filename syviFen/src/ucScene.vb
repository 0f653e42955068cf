' A user control for one scene tile. Setting Scene stores the entry and writes "pre", "post" or
' the elapsed value into lblTime. For an End scene it also switches btnLast on, and then it
' repaints. Last reads and writes btnLast.MouseClicked directly, while Used keeps its own flag.
' Nested EventArgs classes carry a Boolean or an Integer payload for events about the last mark
' and the switches.
Imports ixdevio

Partial Public Class ucScene
    ''' <summary>
    ''' This is a factory that returns a newly constructed control.
    ''' </summary>
    Public Shared Function CreateInstance() As ucScene
        Return New ucScene()
    End Function

    Sub New()

        ' This call is required by the designer.
        isInitializingComponent = True
        InitializeComponent()
        isInitializingComponent = False
        ReLoadForm(False)
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    ''' <summary>
    ''' These are the names of the designer controls, kept as plain strings.
    ''' </summary>
    Private visualControls() As String = { _
            "components", _
            "ToolTipMain", _
            "txtWord", _
            "_shpMark_1", _
            "_shpMark_0", _
            "lblTime", _
            "shpLast", _
            "shpAV", _
            "_shpLEDB_7", _
            "_shpLEDB_6", _
            "_shpLEDB_5", _
            "_shpLEDB_4", _
            "_shpLEDB_3", _
            "_shpLEDB_2", _
            "_shpLEDB_1", _
            "_shpLEDB_0", _
            "_shpLEDA_7", _
            "_shpLEDA_6", _
            "_shpLEDA_5", _
            "_shpLEDA_4", _
            "_shpLEDA_3", _
            "_shpLEDA_2", _
            "_shpLEDA_1", _
            "_shpLEDA_0", _
            "shpLEDA", _
            "shpLEDB", _
            "shpMark" _
            }

    Dim cblnActive As Boolean
    Dim cblnUsed As Boolean
    Dim isInitializingComponent As Boolean

    ''' <summary>
    ''' The body is empty, so the constructor's call with False does nothing.
    ''' </summary>
    Public Sub ReLoadForm(ByVal addEvents As Boolean)
    End Sub

    <System.ComponentModel.Browsable(True)>
    Public Property Last() As Boolean
        Get
            ' No field backs this property. Its value is always the button's current MouseClicked
            ' state.
            Return btnLast.MouseClicked
        End Get
        Set(ByVal Value As Boolean)

            btnLast.MouseClicked = Value

        End Set
    End Property
    Dim _scene As Scenes.ScenesEntry
    Property Scene As Scenes.ScenesEntry
        Get
            Return _scene
        End Get
        Set(value As Scenes.ScenesEntry)
            _scene = value
            ' The value must not be Nothing, because SceneType is read as soon as it is stored.
            Select Case Me._scene.SceneType
                Case Scenes.ScenesEntry.eSceneType.Pre
                    lblTime.Text = "pre"
                Case Scenes.ScenesEntry.eSceneType.Post
                    lblTime.Text = "post"
                Case Else
                    ' Any scene type other than Pre or Post shows Elapsed in its ToString form.
                    lblTime.Text = Me._scene.Elapsed.ToString
            End Select
            ' btnLast is only switched on here and never off, so a scene that is not End leaves
            ' its previous state.
            If Me._scene.SceneType = Scenes.ScenesEntry.eSceneType.[End] Then
                btnLast.SetOn()
            End If
            Me.Refresh()
        End Set
    End Property
    <System.ComponentModel.Browsable(True)>
    Public Property Used() As Boolean
        Get
            ' Assigning to the property name sets the return value of the Get.
            Used = Me.cblnUsed
        End Get
        Set(ByVal Value As Boolean)
            Me.cblnUsed = Value

        End Set
    End Property
    Public NotInheritable Class MarkLastEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' This tells whether the last mark was set or cleared.
        ''' </summary>
        Public iset As Boolean

        Public Sub New(ByVal iset As Boolean)
            MyBase.New()
            Me.iset = iset
        End Sub

    End Class
    Public NotInheritable Class SwitchCEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' This is the integer value that belongs to the C switch event.
        ''' </summary>
        Public nValue As Integer

        Public Sub New(ByVal nValue As Integer)
            MyBase.New()
            Me.nValue = nValue
        End Sub

    End Class
    Public NotInheritable Class SwitchBEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' This is the integer value that belongs to the B switch event.
        ''' </summary>
        Public nValue As Integer

        Public Sub New(ByVal nValue As Integer)
            MyBase.New()
            Me.nValue = nValue
        End Sub

    End Class

End Class
