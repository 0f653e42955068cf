' Holds a slide cue made of an image File and a clsLayout, exchanged as "Action|File,layout
' values". The string constructor splits the comma list, taking the first item as File and handing
' the rest to clsLayout. CommandString rebuilds the list through Layout.CommandString. Status and
' Validate merge the layout's own status and validation messages with the cue's.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages
Imports ixdevio.ShowCues

<XmlRoot("SlideCue")>
Public Class SlideCue : Inherits ShowCue
  Implements ILayOut


  Public Const XMLHEADER = "SlideCue"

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
  ''' Starting with a clsLayout lets CommandString, Status and Validate use Layout on a default cue.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    File = ""
    Layout = New clsLayout
    DeviceName = "Slide"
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
      ' The list needs at least seven items, e.g. "Play|a.jpg,1,2,3,4,5,6". A shorter list, or one
      ' without a comma, leaves File empty and keeps the default layout.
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
      ' File and layout are written for every action, including Stop.
      Return $"{Action.ToString}|{File},{Layout.CommandString}"
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayString As String
    Get
      Dim result As String = String.Empty
      ' Loop and Play show as "Action:File", such as "Play:a.jpg". Stop shows "Stop", and other
      ' actions show nothing.
      Select Case Action
        Case eCueAction.Loop, eCueAction.Play
          result = $"{Action.ToString}:{File}"
        Case eCueAction.Stop
          result = "Stop"
      End Select
      Return result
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
          ' File must be listed as a slide show entry in the current repository, and the check
          ' fails when none is current.
          If ShowRepository.Current Is Nothing OrElse Not ShowRepository.Current.ExistsSlideShowEntry(File) Then
            result = False
            messages.Store($"Still image file '{File}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError, $"Validate")
          End If
        End If
        ' The layout is checked at the same level, and its messages join the cue's on failure.
        ' Only the Shallow branch runs this, so Deep ignores the layout.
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
