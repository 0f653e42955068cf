' Holds a still-image cue made of an image File and a clsLayout, exchanged as "Show|File,layout
' values" or as a bare action name. The string constructor splits the comma list, taking File from
' the first item and the layout from the rest. CommandString rebuilds that list through
' Layout.CommandString. Status and Validate merge the layout's own status and messages with the
' cue's.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages
Imports ixdevio.ShowCues

<XmlRoot("StillCue")>
Public Class StillCue : Inherits ShowCue
  Implements ILayOut


  Public Const XMLHEADER = "StillCue"

  Private _File As String
  <XmlElement("File", Order:=1)>
  Public Property File As String
    Set(value As String)
      _File = value
    End Set
    Get
      Return _File
    End Get
  End Property

  Private _Layout As clsLayout
  <XmlElement("Layout", Order:=2)>
  Public Property Layout As clsLayout Implements ILayOut.Layout
    Set(value As clsLayout)
      _Layout = value
    End Set
    Get
      Return _Layout
    End Get
  End Property

  ''' <summary>
  ''' Starting with a clsLayout lets CommandString, Status and Validate use Layout on a default cue,
  ''' and DeviceName is fixed to "Still".
  ''' </summary>
  Public Sub New()
    MyBase.New()
    File = ""
    Layout = New clsLayout
    DeviceName = "Still"
  End Sub

#Region "methods"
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
      ' Needs at least seven comma items, e.g. "Show|b.png,1,2,3,4,5,6", or else File and Layout
      ' keep their defaults. A bare action such as "Stop" skips this step.
      If array.Length > 1 AndAlso array(1).Contains(",") Then
        Dim parts() As String = Split(array(1), ",")
        If parts.Length >= 7 Then
          File = parts(0)
          Layout = New clsLayout(parts, 1)
        End If
      End If
    End If
  End Sub
#End Region

#Region "properties"
  Public Overrides ReadOnly Property CommandString As String
    Get
      Dim result As String = String.Empty
      ' Only Show carries the file and layout, so a Stop cue sends just "Stop", which matches the
      ' bare form the constructor accepts.
      If Action = eCueAction.Show Then
        result = $"{Action.ToString}|{File},{Layout.CommandString}"
      Else
        result = Action.ToString
      End If
      Return result
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayString As String
    Get
      Dim result As String = String.Empty
      ' Show displays the file name, and every other action displays its own name.
      If Action = eCueAction.Show Then
        result = File
      Else
        result = Action.ToString
      End If
      Return result
    End Get
  End Property

  Public Shared ReadOnly Property Extensions() As String()
    Get
      ' Each read builds a new array, so changing the returned one does not affect later reads.
      Return {".jpg", ".png", ".bmp"}
    End Get
  End Property

  <XmlIgnore>
  Public Overrides ReadOnly Property Status As lorvitroMessages
    Get
      Dim result As lorvitroMessages = MyBase.Status
      If Not String.IsNullOrEmpty(File) Then result.StoreTitled("File", File, "Status")
      result.Store(Layout.Status)
      Return result
    End Get
  End Property
#End Region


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
        If Not String.IsNullOrEmpty(File) Then
          ' File must be a still-image entry in the current repository, and the check fails when
          ' no repository is current.
          If ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsStillImageEntry(File) Then
            result = False
            messages.Store($"Still image file '{File}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError, $"Validate")
          End If
        End If
        ' The layout is validated at the same level, but only in the Shallow branch, and its
        ' messages join the cue's.
        If Not Layout.Validate(validatetype) Then
          result = False
          messages.Store(Layout.lorvitroMessages)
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
