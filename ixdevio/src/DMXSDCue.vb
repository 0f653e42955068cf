' Holds a DMX cue with an extra ILDA value, stored as XML and exchanged as
' "Action|DMXString|ILDA". Construction, lookup and validation follow the same path as the plain
' DMX cue, with three differences. The repository lookup uses GetDMXSDCue, ILDA is carried through
' every step, and Deep validation also runs the base Deep check.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages

<XmlRoot("DMXSDCue")>
Public Class DMXSDCue : Inherits ShowCue
  Public Const XMLHEADER = "DMXSDCue"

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

  Private _ILDA As String
  <XmlElement("ILDA", Order:=3)>
  Public Property ILDA As String
    Set(value As String)
      _ILDA = value
    End Set
    Get
      Return _ILDA
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' "Show|abc|cfg" sets Action Show, DMXString "abc" and ILDA "cfg", and missing trailing fields
  ''' leave those properties unset. A string without a pipe is treated as an XML path if the file
  ''' exists, and otherwise as a cue name in the current repository.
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
        If array.Length > 2 Then ILDA = array(2)
      Else
        If IO.File.Exists(istr) Then
          LoadFromXmlFile(istr)
        ElseIf ShowRepository.Current IsNot Nothing Then
          Dim cue As DMXSDCue = ShowRepository.Current.GetDMXSDCue(device, istr)
          If cue IsNot Nothing Then
            DMXString = cue.DMXString
            Action = cue.Action
            DeviceName = cue.DeviceName
            EntityName = cue.EntityName
            XMLFile = cue.XMLFile
            ILDA = cue.ILDA
            CueFile = cue.CueFile
          End If
        End If
      End If
    End If
  End Sub


  Public Overrides ReadOnly Property CommandString As String
    Get
      ' Always writes three fields, so a null ILDA still ends the string with "|", and New then
      ' reads ILDA back as an empty string.
      Return $"{Action.ToString}|{DMXString}|{ILDA}"
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayString As String
    Get
      Dim result As String = String.Empty

      ' For Show the text falls back from ILDA to CueFile to the trimmed DMX string. Stop shows
      ' "Stop " with its trailing space, and other actions show nothing.
      Select Case Action
        Case eCueAction.Show
          If ILDA IsNot Nothing AndAlso Not String.IsNullOrEmpty(ILDA) Then
            result = ILDA
          ElseIf CueFile IsNot Nothing AndAlso Not String.IsNullOrEmpty(CueFile) Then
            result = CueFile
          ElseIf DMXString IsNot Nothing AndAlso Not String.IsNullOrEmpty(DMXString) Then
            result = TrimDMXString(DMXString)
          Else
            result = String.Empty
          End If
        Case eCueAction.Stop
          result = "Stop "

      End Select

      Return result
    End Get
  End Property

  <XmlIgnore>
  Public Overrides ReadOnly Property Status As lorvitroMessages
    Get
      Dim result As lorvitroMessages = MyBase.Status
      If Not String.IsNullOrEmpty(DMXString) Then result.StoreTitled("DMXString", TrimDMXString(DMXString), "Status")
      ' ILDA is reported under the title "SDConfig".
      If Not String.IsNullOrEmpty(ILDA) Then result.StoreTitled("SDConfig", ILDA, "Status")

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

        ' CueFile is checked with the same DMX repository lookup as the plain DMX cue, keyed by
        ' DeviceName, and it fails when no repository is current.
        If CueFile IsNot Nothing AndAlso Not String.IsNullOrEmpty(CueFile) AndAlso (ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsDMXCueEntry(DeviceName, CueFile)) Then
          result = False
          messages.Store($"failed shallow validation, file {CueFile} not found", "Validate")
        End If

      Case lorvitroBase.eValidateType.Deep
        result = True
        ' Unlike the shallow branch, this adds no CueFile check, so only the base Deep result
        ' decides.
        If Not MyBase.Validate(lorvitroBase.eValidateType.Deep) Then
          result = False
          messages.Store(lorvitroMessages)
        End If

    End Select
    ' Messages from the base call are copied before this Clear, so the final list holds every
    ' failure gathered above.
    If Not result Then
      lorvitroMessages.Clear()
      lorvitroMessages.Store(messages)
    End If
    Return result
  End Function
End Class
