' A user control that shows one scene entry as a time label and a "last" button, and carries a
' Used flag. Setting Scene updates the label from the scene type and can switch the button on.
' Last reads and writes btnLast's clicked state directly, so the button is its only store. The
' nested EventArgs classes each hold one value, a Boolean or an Integer.
Option Strict On

Imports System.ComponentModel
Imports ixdevio
Public Class ucScene

    Public Sub New()
        ' isInitializingComponent is True only while InitializeComponent runs and is cleared right
        ' after it.
        isInitializingComponent = True
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        isInitializingComponent = False
        'Do not remove following line of code. 
        ReLoadForm(False)
    End Sub

    ''' <summary>
    ''' Returns a new instance built the same way as New.
    ''' </summary>
    Public Shared Function CreateInstance() As ucScene
        Dim reference As New ucScene()

        Return reference
    End Function

    Public Sub ReLoadForm(ByVal addEvents As Boolean)

    End Sub
    Private visualControls() As String = New String() {"components", "ToolTipMain", "txtWord", "_shpMark_1", "_shpMark_0", "lblTime", "shpLast", "shpAV", "_shpLEDB_7", "_shpLEDB_6", "_shpLEDB_5", "_shpLEDB_4", "_shpLEDB_3", "_shpLEDB_2", "_shpLEDB_1", "_shpLEDB_0", "_shpLEDA_7", "_shpLEDA_6", "_shpLEDA_5", "_shpLEDA_4", "_shpLEDA_3", "_shpLEDA_2", "_shpLEDA_1", "_shpLEDA_0", "shpLEDA", "shpLEDB", "shpMark"}
    Private isInitializingComponent As Boolean

    <Browsable(True)>
    Public Property Last As Boolean
        Get
            ' CBool turns the button's MouseClicked value into the Boolean this property returns.
            Return CBool(btnLast.MouseClicked)
        End Get
        Set(ByVal Value As Boolean)
            btnLast.MouseClicked = Value
        End Set
    End Property

    Public NotInheritable Class MarkLastEventArgs
        Inherits EventArgs
        Public iset As Boolean
        Public Sub New(ByVal iset As Boolean)
            Me.iset = iset
        End Sub
    End Class

    Public NotInheritable Class SwitchCEventArgs
        Inherits EventArgs
        Public nValue As Integer
        Public Sub New(nValue As Integer)
            Me.nValue = nValue
        End Sub
    End Class

    Public NotInheritable Class SwitchBEventArgs
        Inherits EventArgs
        Public nValue As Integer
        Public Sub New(ByVal nValue As Integer)
            Me.nValue = nValue
        End Sub
    End Class


    Private _scene As clsScenes.clsScenesEntry
    Public Property Scene As clsScenes.clsScenesEntry
        Get
            Return _scene
        End Get
        Set(value As clsScenes.clsScenesEntry)
            ' "pre" and "post" scenes show those words, and any other type shows its Elapsed value
            ' as text.
            _scene = value
            Select Case _scene.SceneType
                Case clsScenes.clsScenesEntry.eSceneType.pre
                    lblTime.Text = "pre"
                Case clsScenes.clsScenesEntry.eSceneType.post
                    lblTime.Text = "post"
                Case Else
                    lblTime.Text = _scene.Elapsed.ToString
            End Select
            ' Only "only" scenes switch btnLast on here, and no type switches it off, so an
            ' earlier on state stays.
            If _scene.SceneType = clsScenes.clsScenesEntry.eSceneType.only Then btnLast.SetOn()
            ' Refresh redraws the control so the new label and button state appear at once.
            Refresh()
        End Set
    End Property

    Private cblnActive As Boolean
    Private cblnUsed As Boolean
    <Browsable(True)>
    Public Property Used As Boolean
        Get
            Return cblnUsed
        End Get
        Set(ByVal Value As Boolean)
            ' The flag is only stored, and setting it changes nothing visible in this control.
            cblnUsed = Value

        End Set
    End Property

End Class
