' Shared base for the show configuration classes. Each subclass supplies its storage folder, its
' file suffix and its default scenes, while this class owns the serialized EntityName and
' SceneList. The constructor calls the subclass's InitializeNew, so every instance built through
' the parameterless constructor starts with placeholder scenes. Status and Validate build on
' SceneList, and Initialize_Buttons copies scene names onto form buttons.
Imports System.Windows.Forms
Imports System.Xml.Serialization

Public MustInherit Class ConfigBase(Of T As {ConfigBase(Of T), New})
    Inherits lorvitroXMLBase
    ''' <summary>
    ''' Subclasses declare constants with the same names, which shadow these, so code inside
    ''' ConfigBase, such as Status, always reads the empty values here.
    ''' </summary>
    Public Const XMLHeader = ""
    Public Const XMLSuffix = ""
    Protected MustOverride ReadOnly Property TargetFolder As String
    Protected MustOverride ReadOnly Property TargetSuffix As String

    Protected MustOverride Sub InitializeNew()

#Region "Properties"
    <XmlElement("EntityName", Order:=1)>
    Public Property EntityName As String = ""
    <XmlElement("SceneList", Order:=2)>
    Public Property SceneList As New SceneList

#End Region
    Sub New()
        ' Runs after EntityName and SceneList are initialized but before any derived-class
        ' initializer, so overrides may rely on SceneList only.
        InitializeNew()
    End Sub

    <XmlIgnore>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get

            Dim msgs = Me.StatusMessages(Me.GetType.Name)
            msgs.StoreSep($"{Me.GetType().Name} {EntityName}", "Status")
            msgs.StoreTitled("EntityName", Me.EntityName, "Status")
            msgs.StoreTitled("XMLHeader", XMLHeader, "Status")
            msgs.StoreTitled("TargetFolder", Me.TargetFolder, "Status")
            msgs.StoreTitled("TargetSuffix", Me.TargetSuffix, "Status")
            msgs.Chain(MyBase.Status, "Status")
            msgs.Store(Me.SceneList.Status)
            Return msgs
        End Get
    End Property


    ''' <summary>
    ''' Only direct children of container are visited. Take a button whose name starts with
    ''' Buttonscene, in any case, and whose Tag is "3": it shows the name of scene key 3 and is
    ''' enabled. If that key or the scene list is absent, it reads "unavailable" and is disabled.
    ''' Buttons with other names, or with no integer Tag, are left untouched.
    ''' </summary>
    Sub Initialize_Buttons(container As System.Windows.Forms.Control)
        If container Is Nothing Then Exit Sub
        For Each ctl As System.Windows.Forms.Control In container.Controls
            If TypeOf ctl Is Button Then
                Dim btn = DirectCast(ctl, Button)
                Dim val As Integer
                If btn.Name.StartsWith("Buttonscene", StringComparison.OrdinalIgnoreCase) _
                    AndAlso btn.Tag IsNot Nothing _
                    AndAlso Integer.TryParse(btn.Tag.ToString, val) Then
                    If Me.SceneList IsNot Nothing AndAlso Me.SceneList.Scenes IsNot Nothing AndAlso Me.SceneList.Scenes.ScenesEntries.ContainsKey(val) Then

                        Dim sl = Me.SceneList.Scenes.ScenesEntries(val)
                        btn.Text = sl.EntityName
                        btn.Enabled = True
                    Else
                        btn.Text = "unavailable"
                        btn.Enabled = False
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Validate the object
    ''' </summary>
    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        Dim messages = Me.lorvitroMessages.ValidationMessages(Me.GetType.Name, "Validate")
        Dim Valid As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                Valid = True
                Valid = Me.SceneList.Validate(eValidateType.Shallow)
                If Valid = False Then
                    messages.StoreSep("Shallow Validation Failed", "Validate")
                    messages.Store(Me.SceneList.lorvitroMessages)
                End If
            Case eValidateType.Deep
                Valid = Me.SceneList.Validate(eValidateType.Deep)
                If Valid = False Then
                    messages.StoreSep("Deep Validation Failed", "Validate")
                    messages.Store(Me.SceneList.lorvitroMessages)
                End If
        End Select
        ' Any failure, or a validatetype other than Shallow or Deep, replaces the current messages
        ' with the collected set.
        If Valid = False Then
            Me.lorvitroMessages.Clear()
            Me.Store(messages)
        End If
        Return Valid
    End Function
End Class
