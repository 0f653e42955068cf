' Holds a DMX lighting cue that is stored as XML and exchanged as the pipe-separated command
' "Action|DMXString". The string constructor accepts three forms: that command, a path to an XML
' file, or a cue name looked up in the current ShowRepository for a device. CommandString,
' DisplayString and Status render the cue. Validate checks that a referenced CueFile is known to
' the repository.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages

<XmlRoot("DMXCue")>
Public Class DMXCue : Inherits ShowCue
  Public Const XMLHEADER = "DMXCue"

  Private _DMXString As String
  <XmlElement("DMXString", Order:=1)>
  Public Overrides Property DMXString As String
    Set(value As String)
      _DMXString = value
    End Set
    Get
      Return _DMXString
    End Get
  End Property

  Private _CueFile As String
  <XmlElement("CueFile", Order:=2)>
  Public Property CueFile As String
    Set(value As String)
      _CueFile = value
    End Set
    Get
      Return _CueFile
    End Get
  End Property


  Public Sub New()
  End Sub

  ''' <summary>
  ''' "Show|abc" gives Action Show and DMXString "abc". An action that fails the case-insensitive
  ''' parse becomes None, but the DMX text is still kept. Without a pipe, an existing file path wins
  ''' over the repository lookup, and an unknown name leaves the defaults.
  ''' </summary>
  Public Sub New(istr As String, device As String)
    Me.New()
    If Not String.IsNullOrEmpty(istr) Then
      If istr.Contains("|"c) Then
        DeviceName = device
        Dim array() As String = Split(istr, "|")
        If Not [Enum].TryParse(Of eCueAction)(array(0), True, Action) Then
          Action = eCueAction.None
        End If
        If array.Length > 1 Then DMXString = array(1)
      Else
        If IO.File.Exists(istr) Then
          LoadFromXmlFile(istr)
        ElseIf ShowRepository.Current IsNot Nothing Then
          Dim cue As DMXCue = ShowRepository.Current.GetDMXCue(device, istr)
          If cue IsNot Nothing Then
            DMXString = cue.DMXString
            Action = cue.Action
            DeviceName = cue.DeviceName
            EntityName = cue.EntityName
            XMLFile = cue.XMLFile
            CueFile = cue.CueFile
          End If
        End If
      End If
    End If
  End Sub

  Public Overrides ReadOnly Property CommandString As String
    Get
      ' Uses the layout the constructor splits on, so passing this string back to New restores
      ' Action and DMXString.
      Return $"{Action.ToString}|{DMXString}"
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayString As String
    Get
      Dim result As String = String.Empty
      ' Only Show yields text, and CueFile is preferred over the trimmed DMX string.
      If Action = eCueAction.Show Then
        If CueFile IsNot Nothing AndAlso Not String.IsNullOrEmpty(CueFile) Then
          result = CueFile
        ElseIf DMXString IsNot Nothing AndAlso Not String.IsNullOrEmpty(DMXString) Then
          result = TrimDMXString(DMXString)
        Else
          result = String.Empty
        End If
      End If
      Return result
    End Get
  End Property

  <XmlIgnore>
  Public Overrides ReadOnly Property Status As lorvitroMessages
    Get
      Dim result As lorvitroMessages = MyBase.Status
      If Not String.IsNullOrEmpty(DMXString) Then result.StoreTitled("DMXString", TrimDMXString(DMXString), "Status")
      Return result
    End Get
  End Property

  Public Overrides Function Validate(validatetype As lorvitroBase.eValidateType) As Boolean
    Dim messages = ValidationMessages(Me.GetType.Name)
    Dim result As Boolean = False
    Select Case validatetype
      Case lorvitroBase.eValidateType.Shallow
        result = True
        If Not MyBase.Validate(lorvitroBase.eValidateType.Shallow) Then
          result = False
          messages.Store(lorvitroMessages)
        End If

        ' A CueFile must be registered under this DeviceName, and the check fails when no
        ' repository is current.
        If CueFile IsNot Nothing AndAlso Not String.IsNullOrEmpty(CueFile) AndAlso (ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsDMXCueEntry(DeviceName, CueFile)) Then
          result = False
          messages.Store($"failed shallow validation, file {CueFile} not found", "Validate")
        End If

      Case lorvitroBase.eValidateType.Deep
        result = True
    End Select
    ' Base messages were copied into messages before this Clear, so failures from both levels
    ' survive.
    If Not result Then
      lorvitroMessages.Clear()
      lorvitroMessages.Store(messages)
    End If
    Return result
  End Function
End Class
