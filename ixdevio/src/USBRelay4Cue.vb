' Holds a cue for a four-switch USB relay, stored as XML and exchanged as "Show|s1,s2,s3,s4",
' where each switch is 1 or 0. Each switch is a Boolean property that the serializer ignores,
' paired with an Integer surrogate that the XML actually carries. The string constructor,
' CommandString and DisplayString all use the same switch order. IntVal packs the switches into a
' four-bit number.
Imports System.Xml.Serialization
Imports ixdevio.lorvitroMessages

<XmlRoot("USBRelay4Cue")>
Public Class USBRelay4Cue : Inherits ShowCue
  Public Const XMLHEADER = "USBRelay4Cue"
  Public Const DEVICE = "USBRelay4"

  Private _SW1 As Boolean
  ''' <summary>
  ''' The XML stores 1 or 0. When reading, any nonzero value turns the switch on, so a stored 2
  ''' reads as on and is written back as 1.
  ''' </summary>
  <XmlElement("SW1", Order:=1)>
  Public Property SW1_Surrogate As Integer
    Get
      Return If(SW1, 1, 0)
    End Get
    Set(value As Integer)
      SW1 = (value <> 0)
    End Set
  End Property

  Private _SW2 As Boolean
  <XmlElement("SW2", Order:=2)>
  Public Property SW2_Surrogate As Integer
    Get
      Return If(SW2, 1, 0)
    End Get
    Set(value As Integer)
      SW2 = (value <> 0)
    End Set
  End Property

  Private _SW3 As Boolean
  <XmlElement("SW3", Order:=3)>
  Public Property SW3_Surrogate As Integer
    Get
      Return If(SW3, 1, 0)
    End Get
    Set(value As Integer)
      SW3 = (value <> 0)
    End Set
  End Property

  Private _SW4 As Boolean
  <XmlElement("SW4", Order:=4)>
  Public Property SW4_Surrogate As Integer
    Get
      Return If(SW4, 1, 0)
    End Get
    Set(value As Integer)
      SW4 = (value <> 0)
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Only the text "1" turns a switch on, so "Show|1,0,1,0" sets SW1 and SW3. The list is read only
  ''' when it contains a comma, and fewer than four items leave the remaining switches off.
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
      If array.Length > 1 AndAlso array(1).Contains(",") Then
        Dim parts() As String = Split(array(1), ",")
        If parts.Length >= 1 Then SW1 = (parts(0) = "1")
        If parts.Length >= 2 Then SW2 = (parts(1) = "1")
        If parts.Length >= 3 Then SW3 = (parts(2) = "1")
        If parts.Length >= 4 Then SW4 = (parts(3) = "1")
      End If
    End If
  End Sub

  <XmlIgnore>
  Public Overrides ReadOnly Property Status As lorvitroMessages
    Get
      Dim result As lorvitroMessages = MyBase.Status
      ' Uses CommandString, so any action other than Show reports an empty Switches entry.
      result.StoreTitled("Switches", Me.CommandString, "Status")
      Return result
    End Get
  End Property

  Public Overrides Function Validate(validatetype As lorvitroBase.eValidateType) As Boolean

    Dim messages = ValidationMessages(Me.GetType.Name)
    Dim result As Boolean = False
    ' Shallow relies only on the base check, and Deep returns True.
    Select Case validatetype
      Case lorvitroBase.eValidateType.Shallow
        result = True
        If Not MyBase.Validate(lorvitroBase.eValidateType.Shallow) Then
          result = False
          messages.Store(lorvitroMessages)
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

  Public Overrides ReadOnly Property CommandString As String
    Get
      Dim result As String = String.Empty
      ' Switches are written SW1 first, as the constructor reads them, so only SW1 on gives
      ' "Show|1,0,0,0". Any action other than Show sends an empty string.
      If Action = eCueAction.Show Then result = $"{Action.ToString}|{Convert.ToInt32(SW1).ToString},{Convert.ToInt32(SW2).ToString},{Convert.ToInt32(SW3).ToString},{Convert.ToInt32(SW4).ToString}"
      Return result
    End Get
  End Property

  Public Overrides ReadOnly Property DisplayString As String
    Get
      Dim result As String = String.Empty
      ' Gives the same list as the command without the action, e.g. "1,0,1,0". Non-Show actions
      ' display as empty.
      If Action = eCueAction.Show Then result = $"{Convert.ToInt32(SW1).ToString},{Convert.ToInt32(SW2).ToString},{Convert.ToInt32(SW3).ToString},{Convert.ToInt32(SW4).ToString}"
      Return result
    End Get
  End Property

  ''' <summary>
  ''' Switches are numbered 1 to 4, and any other index returns False instead of throwing.
  ''' </summary>
  Public Function Switch(index As Integer) As Boolean
    Select Case index
      Case 1
        Return SW1
      Case 2
        Return SW2
      Case 3
        Return SW3
      Case 4
        Return SW4
      Case Else
        Return False
    End Select
  End Function

  Public ReadOnly Property IntVal As Integer
    Get
      ' SW1 is bit 0 and SW4 is bit 3, so SW1 and SW3 on gives 1 + 4 = 5, and all four on gives
      ' 15.
      Dim result As Integer = 0
      If SW1 Then result += 1
      If SW2 Then result += 2
      If SW3 Then result += 4
      If SW4 Then result += 8
      Return result
    End Get
  End Property

  ''' <summary>
  ''' These are the values the code reads and writes. The serializer skips them and uses the
  ''' surrogates above.
  ''' </summary>
  <XmlIgnore>
  Public Property SW1 As Boolean
    Set(value As Boolean)
      _SW1 = value
    End Set
    Get
      Return _SW1
    End Get
  End Property
  <XmlIgnore>
  Public Property SW2 As Boolean
    Set(value As Boolean)
      _SW2 = value
    End Set
    Get
      Return _SW2
    End Get
  End Property
  <XmlIgnore>
  Public Property SW3 As Boolean
    Set(value As Boolean)
      _SW3 = value
    End Set
    Get
      Return _SW3
    End Get
  End Property
  <XmlIgnore>
  Public Property SW4 As Boolean
    Set(value As Boolean)
      _SW4 = value
    End Set
    Get
      Return _SW4
    End Get
  End Property


End Class
