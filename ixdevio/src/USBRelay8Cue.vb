' Represents a cue that holds eight on/off switch states. It reads them from a text form such as
' "Show|1,0,1,0,0,0,0,0" and writes them back to that form. For XML it uses integer surrogate
' properties. The Boolean SW properties are the only store of the state, and the surrogates,
' Switch, IntVal, DisplayString and Status all read them. Because the string constructor and
' CommandString use the same layout, a Show cue survives a round trip through text. Validate
' relies on the base cue's shallow check.
Imports System.Xml.Serialization
<XmlRoot(USBRelay8Cue.XMLHEADER)>
Public Class USBRelay8Cue
    Inherits ShowCue

    ''' <summary>
    ''' Used by the XmlRoot attribute as the root element name, so changing it changes the element
    ''' name in saved XML.
    ''' </summary>
    Public Const XMLHEADER As String = "USBRelay8Cue"
    Public Const DEVICE As String = "USBRelay8"


    'numeric properties, importable into tables, used for export to XML
    <XmlElement("SW1", Order:=1)> Public Property SW1_Surrogate() As Integer
        Get
            ' XML stores each switch as 1 or 0 rather than true/false, and the Order values 1 to 8
            ' write the elements as SW1 through SW8.
            Return If(SW1, 1, 0)
        End Get
        Set(value As Integer)
            ' Any nonzero value reads as on, so 2 or -1 both set SW1 True; only 0 clears it.
            SW1 = (value <> 0)
        End Set
    End Property
    ''' <summary>
    ''' SW2 through SW8 use the same 1/0 mapping as SW1, each with its own element name and order.
    ''' </summary>
    <XmlElement("SW2", Order:=2)> Public Property SW2_Surrogate() As Integer
        Get
            Return If(SW2, 1, 0)
        End Get
        Set(value As Integer)
            SW2 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW3", Order:=3)> Public Property SW3_Surrogate() As Integer
        Get
            Return If(SW3, 1, 0)
        End Get
        Set(value As Integer)
            SW3 = (value <> 0)
        End Set
    End Property

    <XmlElement("SW4", Order:=4)> Public Property SW4_Surrogate() As Integer
        Get
            Return If(SW4, 1, 0)
        End Get
        Set(value As Integer)
            SW4 = (value <> 0)
        End Set
    End Property

    <XmlElement("SW5", Order:=5)> Public Property SW5_Surrogate() As Integer
        Get
            Return If(SW5, 1, 0)
        End Get
        Set(value As Integer)
            SW5 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW6", Order:=6)> Public Property SW6_Surrogate() As Integer
        Get
            Return If(SW6, 1, 0)
        End Get
        Set(value As Integer)
            SW6 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW7", Order:=7)> Public Property SW7_Surrogate() As Integer
        Get
            Return If(SW7, 1, 0)
        End Get
        Set(value As Integer)
            SW7 = (value <> 0)
        End Set
    End Property
    <XmlElement("SW8", Order:=8)> Public Property SW8_Surrogate() As Integer
        Get
            Return If(SW8, 1, 0)
        End Get
        Set(value As Integer)
            SW8 = (value <> 0)
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer needs a parameterless constructor; it leaves all switches False.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A null or empty string, or an action name that matches no eCueAction member (case ignored),
    ''' leaves Action as None.
    ''' </summary>
    Public Sub New(istr As String)
        Me.New()
        If String.IsNullOrEmpty(istr) Then
            Me.Action = ShowCue.eCueAction.None
            Exit Sub
        End If
        ' With no pipe the whole string is treated as the action name, and all switches stay off.
        If Not istr.Contains("|"c) Then
            If Not System.Enum.TryParse(Of ShowCue.eCueAction)(istr, True, Me.Action) Then
                Me.Action = ShowCue.eCueAction.None
            End If
            Exit Sub
        End If
        Dim parts() As String = Split(istr, "|")
        If Not System.Enum.TryParse(Of ShowCue.eCueAction)(parts(0), True, Me.Action) Then
            Me.Action = ShowCue.eCueAction.None
        End If
        ' Only parts(1) is read, so any further pipe segments are dropped. A settings part with no
        ' comma is ignored entirely, so "Show|1" sets no switch.
        If parts.Length <= 1 Then Exit Sub
        If Not parts(1).Contains(",") Then Exit Sub
        Dim settings() As String = Split(parts(1), ",")
        ' Flags map by position to SW1..SW8, and only the exact text "1" turns a switch on.
        ' Missing trailing flags keep their False default, and flags beyond the eighth are
        ' ignored. For example, "Show|1,,1" turns on SW1 and SW3 only.
        If settings.Length >= 1 Then SW1 = (settings(0) = "1")
        If settings.Length >= 2 Then SW2 = (settings(1) = "1")
        If settings.Length >= 3 Then SW3 = (settings(2) = "1")
        If settings.Length >= 4 Then SW4 = (settings(3) = "1")
        If settings.Length >= 5 Then SW5 = (settings(4) = "1")
        If settings.Length >= 6 Then SW6 = (settings(5) = "1")
        If settings.Length >= 7 Then SW7 = (settings(6) = "1")
        If settings.Length >= 8 Then SW8 = (settings(7) = "1")
    End Sub

    ''' <summary>
    ''' The string constructor parses this output back. For a non-Show cue the result is empty,
    ''' which that constructor turns into action None with all switches off.
    ''' </summary>
    Public Overrides ReadOnly Property CommandString As String
        Get
            Dim cmdstr As String = String.Empty
            If Me.Action = ShowCue.eCueAction.Show Then
                ' Switches are written SW1 first, as the constructor reads them, so with only SW1
                ' on this gives "Show|1,0,0,0,0,0,0,0". Any action other than Show gives an empty
                ' string.
                cmdstr = Me.Action.ToString() & "|" & Convert.ToInt32(Me.SW1).ToString() & "," & Convert.ToInt32(Me.SW2).ToString() & "," & Convert.ToInt32(Me.SW3).ToString() & "," & Convert.ToInt32(Me.SW4).ToString() & "," & Convert.ToInt32(Me.SW5).ToString() & "," & Convert.ToInt32(Me.SW6).ToString() & "," & Convert.ToInt32(Me.SW7).ToString() & "," & Convert.ToInt32(Me.SW8).ToString()
            Else
                cmdstr = String.Empty
            End If
            Return cmdstr
        End Get
    End Property

    ''' <summary>
    ''' Gives the same eight flags as CommandString without the "Show|" prefix, for example
    ''' "1,0,0,0,0,0,0,0", and is empty for any other action.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayString As String
        Get
            Dim dstr As String = String.Empty
            If Me.Action = ShowCue.eCueAction.Show Then
                dstr = Convert.ToInt32(Me.SW1).ToString() & "," & Convert.ToInt32(Me.SW2).ToString() & "," & Convert.ToInt32(Me.SW3).ToString() & "," & Convert.ToInt32(Me.SW4).ToString() & "," & Convert.ToInt32(Me.SW5).ToString() & "," & Convert.ToInt32(Me.SW6).ToString() & "," & Convert.ToInt32(Me.SW7).ToString() & "," & Convert.ToInt32(Me.SW8).ToString()
            Else
                dstr = String.Empty
            End If
            Return dstr
        End Get
    End Property

    ''' <summary>
    ''' Packs the switches into one byte, SW1 as bit 0 through SW8 as bit 7, giving a range of 0 to
    ''' 255. For example, SW1 and SW3 on give 1 + 4 = 5, and all eight on give 255.
    ''' </summary>
    Public ReadOnly Property IntVal() As Integer
        Get
            Dim result As Integer = 0
            If Me.SW1 Then result += 1
            If Me.SW2 Then result += 2
            If Me.SW3 Then result += 4
            If Me.SW4 Then result += 8
            If Me.SW5 Then result += 16
            If Me.SW6 Then result += 32
            If Me.SW7 Then result += 64
            If Me.SW8 Then result += 128
            Return result
        End Get
    End Property

    Private _SW1 As Boolean
    ''' <summary>
    ''' XmlIgnore keeps the Boolean form out of XML, so the state is written only through the
    ''' SWn_Surrogate integers.
    ''' </summary>
    <XmlIgnore()> Public Property SW1() As Boolean
        Get
            Return Me._SW1
        End Get
        Set(value As Boolean)
            Me._SW1 = value
        End Set
    End Property

    Private _SW2 As Boolean
    <XmlIgnore()> Public Property SW2() As Boolean
        Get
            Return Me._SW2
        End Get
        Set(value As Boolean)
            Me._SW2 = value
        End Set
    End Property

    Private _SW3 As Boolean
    <XmlIgnore()> Public Property SW3() As Boolean
        Get
            Return Me._SW3
        End Get
        Set(value As Boolean)
            Me._SW3 = value
        End Set
    End Property

    Private _SW4 As Boolean
    <XmlIgnore()> Public Property SW4() As Boolean
        Get
            Return Me._SW4
        End Get
        Set(value As Boolean)
            Me._SW4 = value
        End Set
    End Property

    Private _SW5 As Boolean
    <XmlIgnore()> Public Property SW5() As Boolean
        Get
            Return Me._SW5
        End Get
        Set(value As Boolean)
            Me._SW5 = value
        End Set
    End Property

    Private _SW6 As Boolean
    <XmlIgnore()> Public Property SW6() As Boolean
        Get
            Return Me._SW6
        End Get
        Set(value As Boolean)
            Me._SW6 = value
        End Set
    End Property

    Private _SW7 As Boolean
    <XmlIgnore()> Public Property SW7() As Boolean
        Get
            Return Me._SW7
        End Get
        Set(value As Boolean)
            Me._SW7 = value
        End Set
    End Property

    Private _SW8 As Boolean
    <XmlIgnore()> Public Property SW8() As Boolean
        Get
            Return Me._SW8
        End Get
        Set(value As Boolean)
            Me._SW8 = value
        End Set
    End Property


    ''' <summary>
    ''' Lookup is one-based: index 1 returns SW1 and 8 returns SW8. An index of 0, a negative number
    ''' or anything above 8 returns False instead of raising, so a bad index looks the same as an
    ''' off switch.
    ''' </summary>
    Public Function Switch(index As Integer) As Boolean
        Select Case index
            Case 1
                Return Me.SW1
            Case 2
                Return Me.SW2
            Case 3
                Return Me.SW3
            Case 4
                Return Me.SW4
            Case 5
                Return Me.SW5
            Case 6
                Return Me.SW6
            Case 7
                Return Me.SW7
            Case 8
                Return Me.SW8
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Adds a Switches entry to the base status holding CommandString, which is empty unless the
    ''' action is Show.
    ''' </summary>
    <XmlIgnore()> Public Overrides ReadOnly Property Status() As lorvitroMessages
        Get
            Dim m As lorvitroMessages = MyBase.Status
            m.StoreTitled("Switches", Me.CommandString, "Status")
            Return m
        End Get
    End Property

    ''' <summary>
    ''' A Shallow check passes only if the base shallow check passes, a Deep check always passes,
    ''' and any other type returns False.
    ''' </summary>
    Public Overrides Function Validate(ByVal validatetype As eValidateType) As Boolean
        Dim msgs As lorvitroMessages = Me.ValidationMessages(Me.GetType.Name)
        Dim result As Boolean = False
        Select Case validatetype
            Case eValidateType.Shallow
                result = True
                If Not MyBase.Validate(eValidateType.Shallow) Then
                    result = False
                    ' The base messages are copied into msgs here because the cue's own list is
                    ' replaced below when the result is False.
                    msgs.Store(Me.lorvitroMessages)
                End If
            Case eValidateType.Deep
                result = True
            Case Else
        End Select
        ' On failure the cue's messages are cleared and replaced by the collected set; on success
        ' they are left untouched.
        If Not result Then
            Me.lorvitroMessages.Clear()
            Me.lorvitroMessages.Store(msgs)
        End If
        Return result
    End Function

End Class
