' Configuration for the DMX part of a show: the shared name and SceneList plus a DMX object,
' stored under the DMX show folder. It seeds eight placeholder scenes like the other
' configurations and adds the DMX status to the report.
Imports System.Xml.Serialization

<XmlRoot("DMXConfig")>
Public Class DMXConfig
    Inherits ixdevio.ConfigBase(Of DMXConfig)
    Public Const Entries = 8
    Public Const XMLHEADER = "DMXConfig"
    Public Const XMLSuffix = ".DMXConfig.xml"

    Sub New()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Order 101 places this element after the base EntityName (1) and SceneList (2).
    ''' </summary>
    <XmlElement("DMX", Order:=101)>
    Public Property DMX As New DMXRepository.clsDMX
#End Region

    <XmlIgnore>
    Public Overrides ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs = MyBase.Status
            msgs.StoreTitled("Entries", Entries.ToString, "Status")
            msgs.Store(Me.DMX.Status)
            Return msgs
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetFolder As String = ShowRepository.MUSICSHOWDMX
    Protected Overrides ReadOnly Property TargetSuffix As String = XMLSuffix
    Protected Overrides Sub DeSerializedSuccess()
        MyBase.DeSerializedSuccess()
    End Sub
    ''' <summary>
    ''' Runs from the base constructor and adds eight scenes, "entry 1 not set" to "entry 8 not
    ''' set", with Elapsed 1 to 8.
    ''' </summary>
    Protected Overrides Sub InitializeNew()
        For i = 1 To Entries
            Dim elem = New Scenes.ScenesEntry With {.EntityName = $"entry {i.ToString} not set", .Elapsed = i}
            Me.SceneList.Scenes.Scene_Update(elem)
        Next
    End Sub
    ''' <summary>
    ''' Passes straight through to the base, leaving lorvitroMessages as the base validation set them.
    ''' </summary>
    Public Overrides Function Validate(validatetype As eValidateType) As Boolean
        ' A validatetype other than Shallow or Deep returns False without touching
        ' lorvitroMessages.
        Dim valid = False
        Select Case validatetype
            Case eValidateType.Shallow
                valid = MyBase.Validate(eValidateType.Shallow)
            Case eValidateType.Deep
                valid = MyBase.Validate(eValidateType.Deep)
        End Select
        Return valid
    End Function


End Class
