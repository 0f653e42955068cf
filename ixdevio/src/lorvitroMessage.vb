Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' One hop a message passed through on its way up. ToString gives "Source.Procedure", or just
''' Source when no procedure is set.
''' </summary>
<Serializable>
Public Class lorvitroMsgChain
    <XmlElement("Source", Order:=1)>
    Public Property Source As String = ""
    <XmlElement("Procedure", Order:=2)>
    Public Property Procedure As String = ""

    Public Sub New()
    End Sub
    Public Sub New(sourceName As String, procedureName As String)
        Source = sourceName
        Procedure = procedureName
    End Sub

    Public Overrides Function ToString() As String
        If String.IsNullOrEmpty(Procedure) Then Return Source
        Return $"{Source}.{Procedure}"
    End Function

End Class

''' <summary>
''' A single log entry. The XmlElement Order values fix the element order, and Source (7) is read
''' back before Procedure (8), which the Procedure setter relies on.
''' </summary>
<XmlRoot("Message")>
Public Class lorvitroMessage

    ''' <summary>
    ''' Lower values are more severe; lorvitroStack.Push with a list uses Math.Min to keep the more
    ''' severe of two levels.
    ''' </summary>
    Public Enum eSeverity
        msError = 1
        msWarn = 2
        msInfo = 4
        msVerbose = 8
        msTrace = 16
    End Enum

    Public Enum eMessageTarget
        mtNA         ' Target not specified   
        mtDelete     ' do not keep this message - just render the message (console printing)
        mtToFile     ' stored in a log file (or multiple files), log file contains entries for both pass and fail results
        mtToEvent    ' determines the result is a PASS/PASS or FAIL/FAIL - roll this up to something beyond the scope of common exe behavior
    End Enum

    Public Enum eMessageFormat
        mfMessage        ' message content ONLY
        mfFull           ' Full message: {time} ({source}) {message content}   
        mfCSV            ' like Full message, except it renders a CSV file format   
        mfIndented       ' message indented by the depth of its chain
        mfTree           ' like indented, but with some ASCII tree characters in place of spaces
        mfFullIndented   ' Full message, indented by the depth of its chain
        mfFullTree       ' Like FullIndented except with some ASCII Tree characters for indents
    End Enum

    Public Structure Attributes
        Dim bcol As Color
        Dim ccol As Integer
        Dim fcol As Color
        Dim mchar As String
    End Structure

    Private _Chain As New List(Of lorvitroMsgChain)
    Private _application As String = ""
    Private _asflowerbox As Boolean
    Private _continuation As Boolean
    Private _message As String
    Private _procedure As String = ""
    Private _severity As eSeverity
    Private _source As String = ""
    Private _target As eMessageTarget = eMessageTarget.mtNA
    ''' <summary>
    ''' Set when the object is built, so every message carries its creation time unless
    ''' TimeStampString overwrites it.
    ''' </summary>
    Private _timestamp As DateTime = Now


    ' for csv header output
    Public Const XMLHEADER As String = "Message"
    Public Const CSVHEADER As String = "Time,Application,Source,Procedure,Chain,Target,Severity,Message"

    <XmlElement("MessageText", Order:=1)>
    Public Property MessageText As String
        Get
            Return _message
        End Get
        Set(value As String)
            _message = value
        End Set
    End Property
    <XmlElement("Severity", Order:=2)>
    Public Property Severity As eSeverity
        Get
            Return _severity
        End Get
        Set(value As eSeverity)
            _severity = value
        End Set
    End Property
    <XmlElement("AsFlowerBox", Order:=3)>
    Public Property AsFlowerBox As Boolean
        Get
            Return _asflowerbox
        End Get
        Set(value As Boolean)
            _asflowerbox = value
        End Set
    End Property
    <XmlElement("TimeStamp", Order:=4)>
    Public Property TimeStampString As String
        Get
            ' Same layout as every rendered format below.
            Return _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff")
        End Get
        Set(value As String)
            ' Only set _timestamp if parsing succeeds; keep existing value if invalid
            Dim parsed As DateTime
            ' TryParse follows the current culture; text it cannot read leaves the existing time
            ' in place.
            If DateTime.TryParse(value, parsed) Then
                _timestamp = parsed
            End If
        End Set
    End Property
    ''' <summary>
    ''' Index 0 is the most recent hop, because PushToChain inserts at the front.
    ''' </summary>
    <XmlArray("Chain", Order:=5)>
    <XmlArrayItem("MsgChain")>
    Public Property Chain As List(Of lorvitroMsgChain)
        Get
            Return _Chain
        End Get
        Set(value As List(Of lorvitroMsgChain))
            _Chain = value
        End Set
    End Property
    <XmlElement("Application", Order:=6)>
    Public Property Application As String
        Get
            Return _application
        End Get
        Set(value As String)
            _application = value
        End Set
    End Property
    <XmlElement("Source", Order:=7)>
    Public Property Source As String
        Get
            Return _source
        End Get
        Set(value As String)
            _source = value
        End Set
    End Property
    <XmlElement("Procedure", Order:=8)>
    Public Property Procedure As String
        Get
            Return _procedure
        End Get
        Set(value As String)
            ' A dotted name such as "Player.Start" is split into Source "Player" and Procedure
            ' "Start", but only while no source is set; otherwise the whole text is kept as the
            ' procedure.
            If value.Contains(".") AndAlso _source = "" Then
                Dim parts = value.Split(New Char() {"."c}, 2)
                _source = parts(0)
                _procedure = parts(1)
            Else
                _procedure = value
            End If
        End Set
    End Property
    <XmlElement("Target", Order:=9)>
    Public Property Target As eMessageTarget
        Get
            Return _target
        End Get
        Set(value As eMessageTarget)
            _target = value
        End Set
    End Property

    '''<summary> Colors & output char assigned by Severity</summary>
    <XmlIgnore>
    Public ReadOnly Property MessageAttr As Attributes
        Get
            ' Background is always black; only the character and foreground values change by
            ' severity.
            Dim attr As New Attributes With {.bcol = Color.Black}
            Select Case Severity
                Case eSeverity.msError
                    attr.mchar = "E"
                    attr.fcol = Color.Red
                    attr.ccol = 12
                Case eSeverity.msWarn
                    attr.mchar = "W"
                    attr.fcol = Color.Yellow
                    attr.ccol = 14
                Case eSeverity.msInfo
                    attr.mchar = "I"
                    attr.fcol = Color.Green
                    attr.ccol = 10
                Case eSeverity.msVerbose
                    attr.mchar = "V"
                    attr.fcol = Color.Salmon
                    attr.ccol = 7
                Case eSeverity.msTrace
                    attr.mchar = "T"
                    attr.fcol = Color.Salmon
                    attr.ccol = 7
                ' Covers values outside the enum, including 0, which a message built with the
                ' parameterless constructor has until Severity is set.
                Case Else
                    attr.mchar = "?"
                    attr.fcol = Color.White
                    attr.ccol = 15
            End Select

            Return attr

        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property TimeStamp As DateTime
        Get
            Return _timestamp
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property Message(Optional format As eMessageFormat = eMessageFormat.mfMessage) As String
        Get
            ' Returned unchanged only for a format value outside eMessageFormat.
            Dim retv = "*error*"

            Select Case format
                Case eMessageFormat.mfMessage
                    retv = _message   ' message content ONLY
                Case eMessageFormat.mfFull    ' Full message: {time} ({source}) {message content}
                    If Source = "" Then
                        retv = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & _message
                    Else
                        retv = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & "(" & Source & ") " & _message
                    End If
                Case eMessageFormat.mfCSV    ' like Full message, except it renders a CSV file format
                    ' Hops are joined with "|", e.g. two hops give "Player.Start|Show.Run", which
                    ' stays in one CSV field.
                    Dim chainstring = String.Join("|", Chain.Select(Function(c) c.ToString))
                    ' The timestamp is not escaped because its format never holds a comma, quote
                    ' or line break. Field order must match CSVHEADER.
                    retv = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & "," &
                           EscapeCsvField(Application) & "," &
                           EscapeCsvField(Source) & "," &
                           EscapeCsvField(Procedure) & "," &
                           EscapeCsvField(chainstring) & "," &
                           EscapeCsvField(Target.ToString) & "," &
                           EscapeCsvField(_severity.ToString) & "," &
                           EscapeCsvField(_message)
                Case eMessageFormat.mfIndented   ' message indented by the depth of its chain
                    Dim prefix = BuildIndentPrefix(isTree:=False)
                    retv = ApplyPrefixToMessage(_message, prefix)
                Case eMessageFormat.mfTree   ' like indented, but with some ASCII tree characters in place of spaces
                    Dim prefix = BuildIndentPrefix(isTree:=True)
                    retv = ApplyPrefixToMessage(_message, prefix)
                Case eMessageFormat.mfFullIndented  ' Full message, indented by the depth of its chain
                    Dim fullparts As String
                    If Source = "" Then
                        fullparts = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & _message
                    Else
                        fullparts = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & "(" & Source & ") " & _message
                    End If
                    Dim prefix = BuildIndentPrefix(isTree:=False)
                    retv = ApplyPrefixToMessage(fullparts, prefix)
                Case eMessageFormat.mfFullTree   ' Like FullIndented except with some ASCII Tree characters for indents
                    Dim fullparts As String
                    If Source = "" Then
                        fullparts = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & _message
                    Else
                        fullparts = _timestamp.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & "(" & Source & ") " & _message
                    End If
                    Dim prefix = BuildIndentPrefix(isTree:=True)
                    retv = ApplyPrefixToMessage(fullparts, prefix)
            End Select

            Return retv

        End Get

    End Property

    Public Sub New()
        ' Parameterless constructor for serialization
    End Sub

    Public Sub New(message As String,
                  Optional severity As eSeverity = eSeverity.msInfo,
                  <CallerFilePath> Optional callerPath As String = "",
                  <CallerMemberName> Optional callerMember As String = "")
        Me.New()   ' chain the default constructor
        _message = message
        _severity = severity

        ' Only the file name is kept, so ".../Show/Player.vb" gives Source "Player".
        Dim sourceName As String = IO.Path.GetFileNameWithoutExtension(callerPath)
        _source = sourceName
        _procedure = callerMember
    End Sub

    Public Sub New(message As String, customSource As String, customProcedure As String, Optional severity As eSeverity = eSeverity.msInfo)
        Me.New()   ' chain the default constructor
        _message = message
        _severity = severity
        ' Fields are assigned directly, so a dotted customProcedure is not split as the Procedure
        ' setter would do.
        _source = customSource
        _procedure = customProcedure
    End Sub

    Private Function BuildIndentPrefix(isTree As Boolean) As String
        ' Chain can be replaced through its setter, so a missing list counts as depth 0.
        Dim chainCount As Integer = If(Chain IsNot Nothing, Chain.Count, 0)

        If chainCount <= 0 Then
            Return ""
        End If

        ' Example with two hops: tree prefix "|   |-- ", plain prefix eight spaces.
        If isTree Then
            '  Each chain link after the first gets: "|   " continuation,
            '  then the final "|-- " at the message level.
            Dim continuations = String.Concat(Enumerable.Repeat("|   ", chainCount - 1))
            Return continuations & "|-- "
        End If

        Return New String(" "c, chainCount * 4)
    End Function

    '''<summary> Prepends a prefix to every line in the multi-line message</summary>
    Private Function ApplyPrefixToMessage(rawText As String, prefix As String) As String
        ' An empty prefix (no chain) or empty text returns the text untouched.
        If String.IsNullOrEmpty(prefix) OrElse String.IsNullOrEmpty(rawText) Then
            Return rawText
        End If

        ' CRLF is listed first so it splits as one break rather than leaving an empty line; lines
        ' are rejoined with Environment.NewLine.
        Dim lines = rawText.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
        For i = 0 To lines.Length - 1
            lines(i) = prefix & lines(i)
        Next
        Return String.Join(Environment.NewLine, lines)
    End Function

    Public Sub PushToChain(newSource As String, newProcedure As String)
        ' Forwarding again from the same source and procedure leaves the chain unchanged, so it
        ' does not grow.
        If Source <> newSource OrElse Procedure <> newProcedure Then
            ' An empty current source is not recorded as a hop.
            If Not String.IsNullOrEmpty(Source) Then
                Chain.Insert(0, New lorvitroMsgChain(Source, Procedure))
            End If
            ' Source is set before Procedure so that, with a non-empty newSource, the Procedure
            ' setter does not split a dotted name.
            Source = newSource
            Procedure = newProcedure
        End If
    End Sub

    Public Function Clone() As lorvitroMessage
        ' Fields are copied directly, skipping the Procedure setter's splitting.
        Dim clonedMsg As New lorvitroMessage()

        clonedMsg._message = _message
        clonedMsg._severity = _severity
        clonedMsg._asflowerbox = _asflowerbox
        clonedMsg._timestamp = _timestamp
        clonedMsg._application = _application
        clonedMsg._source = _source
        clonedMsg._procedure = _procedure
        clonedMsg._target = _target

        ' Deep copy the Chain list
        clonedMsg.Chain = New List(Of lorvitroMsgChain)
        ' New chain objects, so PushToChain on the copy leaves the original's chain untouched.
        For Each chainItem In Chain
            clonedMsg.Chain.Add(New lorvitroMsgChain(chainItem.Source, chainItem.Procedure))
        Next

        Return clonedMsg
    End Function

    ''' <summary>
    ''' Escapes a field for CSV output, handling special characters like commas, quotes, and newlines.
    ''' </summary>
    ''' <param name="fieldData">The data to be escaped</param>
    ''' <returns>CSV-safe escaped string</returns>
    Private Function EscapeCsvField(fieldData As String) As String
        ' Nothing becomes an empty field.
        If fieldData Is Nothing Then
            Return ""
        End If

        ' Check for characters that require quoting
        Dim needsQuotes As Boolean = fieldData.Contains(",") OrElse fieldData.Contains(vbCr) OrElse fieldData.Contains(vbLf) OrElse fieldData.Contains(vbCrLf) OrElse fieldData.Contains("""")

        ' Double up any quotes in the data
        Dim escaped As String = fieldData.Replace("""", """""")

        ' Wrap in quotes if necessary
        If needsQuotes Then
            ' The check runs on the raw text, so a field with only a quote is still wrapped, e.g.
            ' a"b becomes "a""b".
            Return $"""{escaped}"""
        Else
            Return escaped
        End If
    End Function

End Class
