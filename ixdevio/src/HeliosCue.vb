' Holds a cue for the Helios device, whose only payload is a ConfigFile name. Commands take the
' form "Action" or "Show|ConfigFile", and the string constructor reads both forms back. Validate
' checks that a named config file exists in the current ShowRepository.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages

<XmlRoot("HeliosCue")>
Public Class HeliosCue : Inherits ShowCue
  Public Const XMLHEADER = "HeliosCue"

  Private _ConfigFile As String
  <XmlElement("ConfigFile", Order:=1)>
  Public Property ConfigFile As String
    Set(value As String)
      _ConfigFile = value
    End Set
    Get
      Return _ConfigFile
    End Get
  End Property
  ''' <summary>
  ''' The defaults are an empty ConfigFile and the fixed device name "Helios", which the string
  ''' constructor keeps.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    ConfigFile = ""
    DeviceName = "Helios"
  End Sub

  ''' <summary>
  ''' "Stop" parses as a bare action, and "Show|laser.cfg" also sets ConfigFile. An empty or
  ''' unparsable bare string leaves Action None. With a pipe, a bad action becomes None, yet
  ''' ConfigFile is still read.
  ''' </summary>
  Public Sub New(istr As String)
    Me.New()
    If String.IsNullOrEmpty(istr) Then
      Action = eCueAction.None
      Exit Sub
    End If
    If Not istr.Contains("|"c) Then
      If Not [Enum].TryParse(Of eCueAction)(istr, True, Action) Then
        Action = eCueAction.None
        Exit Sub
      End If
    Else
      Dim array() As String = Split(istr, "|")
      If Not [Enum].TryParse(Of eCueAction)(array(0), True, Action) Then Action = eCueAction.None
      If array.Length > 1 Then ConfigFile = array(1)
    End If
  End Sub

  Public Overrides ReadOnly Property CommandString As String
    Get
      Dim result As String = String.Empty
      ' Only Show carries the config file. Stop, Parser, Test and Gradient send just the action
      ' name, and any other action yields an empty command.
      Select Case Action
        Case eCueAction.Show
          result = $"{Action.ToString}|{ConfigFile}"
        Case eCueAction.Stop, eCueAction.Parser, eCueAction.Test, eCueAction.Gradient
          result = $"{Action.ToString}"
      End Select
      Return result
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayString As String
    Get
      Dim result As String = String.Empty
      If Action = eCueAction.Show Then
        ' Show displays the config file name alone, even when it is empty.
        result = ConfigFile
      Else
        result = Action.ToString
      End If
      Return result
    End Get
  End Property

  <XmlIgnore>
  Public Overrides ReadOnly Property Status As lorvitroMessages
    Get
      Dim result As lorvitroMessages = MyBase.Status
      If Not String.IsNullOrEmpty(ConfigFile) Then result.StoreTitled("ConfigFile", ConfigFile, "Status")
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
        If Not String.IsNullOrEmpty(ConfigFile) Then
          ' A missing config is logged at error severity, and an empty ConfigFile skips this
          ' check.
          If ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsHeliosEntry(ConfigFile) Then
            result = False
            messages.Store($"Helios config file '{ConfigFile}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError, $"Validate")
          End If
        End If

      Case lorvitroBase.eValidateType.Deep
        result = True
    End Select
    If Not result Then
      lorvitroMessages.Clear()
      lorvitroMessages.Store(messages)
    End If
    Return result
  End Function
End Class
