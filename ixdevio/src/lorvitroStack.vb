' Keeps a bounded, oldest-first list of lorvitroMessage objects and can mirror each pushed message
' to a CSV file as it arrives. Every Push overload and helper (HexDump, PushSep, PushBox,
' PushStatus) ends in Push(msg As lorvitroMessage). That method stamps the application name,
' records errors, writes to the log file when enabled, then appends and trims. OutputFile must be
' set before pushing for messages to reach the file. The save methods and ToFormattedStack read a
' snapshot taken through Messages.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.CompilerServices

Public Class lorvitroStack
    Private Const QUEUESIZE As Integer = 1000     ' maxsize (technically the actual size is maxsize -2)
    Private _addcount As Double = 0               ' total number of messages that were added to the stack
    Private _application As String = "Music Show" ' used in output header of TXT or CSV
    Private _containsErrors As Boolean = False
    Private _maxsize As Integer = QUEUESIZE
    Private _messages As New LinkedList(Of lorvitroMessage)
    Private _outputfile As String = ""      ' optional real-time log file name
    Private _outputfileonly As Boolean = True ' output only to Logfile, not to the stack
    ''' <summary>
    ''' True only after the header write in OutputFile succeeded; a failed append in Push turns it
    ''' off until OutputFile is set again.
    ''' </summary>
    Private _outputfilewriting As Boolean = False   ' state info
    Private _truncated As Boolean = False

    <Obsolete("Source is now managed automatically at the message level by compiler attributes.")>
    Public Property Source As String
        Get
            ' Kept so old callers still compile; reads give an empty string and writes are
            ' ignored.
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    <Obsolete("Procedure is now managed automatically at the message level by compiler attributes.")>
    Public Property Procedure As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    ' Overload to create a stack with default application name
    Public Sub New()
        Me.New("Music Show")
    End Sub

    ' Overload to create a stack with a custom application name
    Public Sub New(applicationName As String)
        _application = applicationName
        _messages = New LinkedList(Of lorvitroMessage)
    End Sub

    Public ReadOnly Property AddCount As Integer
        Get
            ' Counts every message given to Push(msg), including ones sent only to the file and
            ' ones later evicted, so it can exceed QueuedCount.
            Return _addcount
        End Get
    End Property

    Public WriteOnly Property Application As String
        Set(value As String)
            _application = value
        End Set
    End Property

    Public ReadOnly Property ContainsErrors As Boolean
        Get
            Return _containsErrors
        End Get
    End Property

    Public Property MaxSize As Integer
        Get
            Return _maxsize
        End Get
        Set(value As Integer)
            _maxsize = value
        End Set
    End Property

    Public ReadOnly Property Messages(Optional peek As Boolean = False) As List(Of lorvitroMessage)
        Get
            ' output the entire collection onto a list
            Dim newlist As New List(Of lorvitroMessage)
            ' The list returned is new, so callers may enumerate it while pushing into this stack,
            ' but it holds the same message objects, so edits to them show in the stack.
            For Each msg As lorvitroMessage In _messages
                newlist.Add(msg)
            Next msg
            Return newlist
        End Get
    End Property

    Public WriteOnly Property OutputFile As String
        Set(value As String)
            _outputfile = value

            ' Initialize the CSV file with headers if starting logging now
            If Not String.IsNullOrEmpty(_outputfile) Then
                Try
                    ' Write CSV header row
                    File.WriteAllText(_outputfile, lorvitroMessage.CSVHEADER & Environment.NewLine)
                    _outputfilewriting = True
                Catch ex As Exception
                    ' If we can't initialize the file, don't start logging
                    _outputfilewriting = False
                    Return
                End Try
            Else
                ' If the output file path is cleared, stop logging
                _outputfilewriting = False
                Return
            End If

        End Set
    End Property

    Public WriteOnly Property OutputFileOnly As Boolean
        Set(value As Boolean)
            _outputfileonly = value
        End Set
    End Property

    Public ReadOnly Property QueuedCount As Integer
        Get
            Return _messages.Count
        End Get
    End Property

    Public ReadOnly Property Truncated As Boolean
        Get
            Return _truncated
        End Get
    End Property
    Public Sub Clear()
        ' Only the list and the error flag are reset; AddCount and Truncated keep their values.
        _messages.Clear()
        _containsErrors = False
    End Sub

    Public Sub HexDump(_dump As Byte())
        Dim outputStr As String = ""
        Me.Push(vbTab & "Hex/Dec  0  1  2  3  4  5  6  7  8  9  A  B  C  D  E  F")
        For i = 0 To _dump.Length - 1
            If outputStr = "" Then
                ' Each row starts with the offset of its first byte in hex and decimal, for
                ' example i=16 gives "010/016 " followed by the byte as two hex digits.
                outputStr = i.ToString("X3").PadLeft(3, "0"c) & "/" & i.ToString().PadLeft(3, "0"c) & " " & _dump(i).ToString("X2").PadLeft(2, "0"c)
            Else
                outputStr &= "|" & _dump(i).ToString("X2").PadLeft(2, "0"c)
            End If
            ' Rows are flushed after every 16th byte, and a shorter last row is flushed after the
            ' loop. An empty array pushes only the header line, and each row is its own message
            ' whose procedure is recorded as HexDump.
            If (i + 1) Mod 16 = 0 AndAlso i > 0 Then
                Me.Push(vbTab & outputStr)
                outputStr = ""
            End If

        Next
        If outputStr <> "" Then
            Me.Push(vbTab & outputStr)
        End If

    End Sub

    Public Sub Push(imessage As String, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo, <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Dim msg As New lorvitroMessage(imessage, severity, callerPath, callerMember)
        Push(msg)
    End Sub

    Public Sub Push(msg As lorvitroMessage)
        _addcount += 1

        ' attributes and error checks
        With msg
            ' Only blank names are filled, so messages cloned from another stack keep their own
            ' application.
            If .Application = "" Then : .Application = _application : End If
            ' Set by any pushed error and cleared only by Clear, so it stays true even after that
            ' message is evicted.
            If .Severity = lorvitroMessage.eSeverity.msError Then : _containsErrors = True : End If
        End With

        ' Handle real-time CSV logging if enabled 
        If _outputfilewriting Then
            Try
                ' Append to CSV file using StreamWriter 
                Using writer As New StreamWriter(_outputfile, True) ' true for append mode
                    writer.WriteLine(msg.Message(lorvitroMessage.eMessageFormat.mfCSV))
                End Using
            Catch ex As Exception
                ' Handle file write errors gracefully - disable logging and add error message
                _outputfilewriting = False
                Dim errorMsg As New lorvitroMessage($"Error writing to real-time log. Logging disabled. Error: {ex.Message}") With {
                    .Severity = lorvitroMessage.eSeverity.msError,
                    .Source = "lorvitroStack"
                }
                ' Appended directly, so it is not counted in AddCount and does not go through the
                ' application and error checks. The original message still falls through to the
                ' list because writing is now off.
                _messages.AddLast(errorMsg)
            End Try

            ' Return early if logging only to file (not to stack)
            If _outputfileonly AndAlso _outputfilewriting Then
                ' Skips the list only while the file write is still working, so a message is never
                ' dropped from both places.
                Return
            End If
        End If

        ' add the message to the stack
        _messages.AddLast(msg)

        ' queue control
        If _messages.Count >= _maxsize - 1 Then
            ' Trimming starts when the count reaches MaxSize - 1, so with 1000 the 999th message
            ' evicts the oldest. Only one message is removed per push, so lowering MaxSize below
            ' the current count shrinks the list by at most one each time.
            _truncated = True
            _messages.RemoveFirst()
        End If
    End Sub

    Public Sub Push(msgs As List(Of lorvitroMessage), Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo, <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Dim sourceName As String = IO.Path.GetFileNameWithoutExtension(callerPath)
        For Each m As lorvitroMessage In msgs
            ' Cloning leaves the caller's messages and chains untouched.
            Dim mnew = m.Clone
            mnew.PushToChain(sourceName, callerMember)
            ' The lower number wins, for example msWarn (2) pushed with the default msInfo (4)
            ' stays msWarn. msVerbose (8) pushed with that default becomes msInfo.
            Dim newseverity As lorvitroMessage.eSeverity = Math.Min(mnew.Severity, severity)
            mnew.Severity = newseverity
            Push(mnew)
        Next
    End Sub

    Public Sub Push(stack As lorvitroStack, Optional severity As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.msInfo, <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Dim sourceName As String = IO.Path.GetFileNameWithoutExtension(callerPath)
        ' The other stack is read through its Messages snapshot and is left unchanged. The
        ' caller's name is already stripped of path and extension before being passed on as
        ' callerPath.
        Push(stack.Messages, severity, sourceName, callerMember)
    End Sub

    Public Enum eSepType
        min
        med
        maj
    End Enum

    Public Sub PushSep(Optional msg As String = "", Optional septype As eSepType = eSepType.maj, <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Dim imessage As String = msg
        If String.IsNullOrEmpty(imessage) Then
            Dim sourceName As String = "Unknown"
            If Not String.IsNullOrEmpty(callerPath) Then
                sourceName = IO.Path.GetFileNameWithoutExtension(callerPath)
            End If
            ' An empty msg falls back to the caller's file name, or "Unknown" when no path was
            ' supplied.
            imessage = sourceName   ' use the source name (i.e. filename minus path & extension)
        End If

        Dim mod_prefix As String = ""
        Dim mod_suffix As String = ""
        Select Case septype
            Case eSepType.min
                mod_prefix = "< "
                mod_suffix = " >"
            Case eSepType.med
                mod_prefix = "< < "
                mod_suffix = " > >"
            ' For example, "Init" with maj becomes "< < < < Init > > > >".
            Case eSepType.maj
                mod_prefix = "< < < < "
                mod_suffix = " > > > >"
        End Select
        Dim sep As New lorvitroMessage(mod_prefix & imessage & mod_suffix, lorvitroMessage.eSeverity.msInfo, callerPath, callerMember)
        Push(sep)
    End Sub


    Public Sub PushBox(Optional msg As String = "", <CallerFilePath> Optional callerPath As String = "", <CallerMemberName> Optional callerMember As String = "")
        Dim imessage As String = msg
        Dim sourceName As String = "Unknown"
        If Not String.IsNullOrEmpty(callerPath) Then
            sourceName = IO.Path.GetFileNameWithoutExtension(callerPath)
        End If
        If String.IsNullOrEmpty(imessage) Then
            imessage = sourceName   ' use the source name (i.e. filename minus path & extension)
        End If
        ' Source is assigned before Procedure so that the Procedure setter sees a non-empty source
        ' and stores callerMember as given, without splitting it at a dot.
        Dim sep As New lorvitroMessage(imessage) With {.AsFlowerBox = True, .Source = sourceName, .Procedure = callerMember}
        Push(sep)
    End Sub

    Public Sub PushStatus(title As String, Optional value As String = "", Optional padlen As Integer = 21)
        ' For example, title "Port" is padded to 21 characters before ":" and the value; longer
        ' titles are not cut. The message's procedure is recorded as PushStatus.
        Push(title.PadRight(padlen) & ":" & value)
    End Sub

    Public Function ToFormattedStack(format As lorvitroMessage.eMessageFormat) As lorvitroStack
        Dim msgstack As New lorvitroStack(_application)
        For Each msg In Me.Messages
            ' Each message is rendered to text and pushed as a new message with its severity, a
            ' fresh timestamp and source lorvitroStack. The new stack has the default MaxSize and
            ' no output file.
            msgstack.Push(msg.Message(format), msg.Severity)
        Next
        Return msgstack
    End Function

    Public Function SaveAsCSV(Optional filepath As String = "") As String
        ' Save the stack as a CSV file using lorvitroMessage CSV formatting
        If filepath = "" OrElse String.IsNullOrEmpty(filepath) Then
            ' The default name is relative to the current directory and stamped to the second, so
            ' two saves within one second overwrite each other.
            filepath = $"lorvitroStack_{Now.ToString("yyMMddHHmmss")}.csv" ' default filename
        End If

        Dim csvLogs As New List(Of String)
        ' Add header row
        For Each msg As lorvitroMessage In Me.Messages
            ' The header is added before the first message only, so an empty stack writes an empty
            ' file.
            If csvLogs.Count = 0 Then
                csvLogs.Add("Time,Application,Source,Procedure,Chain,Target,Severity,Message")
            End If
            csvLogs.Add(msg.Message(lorvitroMessage.eMessageFormat.mfCSV))
        Next
        File.WriteAllLines(filepath, csvLogs)
        Return filepath
    End Function

    Public Function SaveAsTXT(Optional filepath As String = "") As String
        ' Save the stack as a plain text file
        If filepath = "" OrElse String.IsNullOrEmpty(filepath) Then
            filepath = $"lorvitroStack_{Now.ToString("yyMMddHHmmss")}.txt" ' default filename
        End If

        ' output as raw text with one message per line
        Dim txtLogs As New List(Of String)
        For Each msg As lorvitroMessage In Me.Messages
            ' Only the message text is written, so a multi-line message takes several lines in the
            ' file.
            txtLogs.Add(msg.Message(lorvitroMessage.eMessageFormat.mfMessage))
        Next
        File.WriteAllLines(filepath, txtLogs)
        Return filepath
    End Function

End Class
