' Collects diagnostic messages in a size-limited, lock-guarded linked list and can also stream
' each one as a CSV row to a file. Every Store, StoreBox, StoreSep, StoreTitled, StoreHexDump and
' Chain path builds or takes a lorvitroMessage made of content, a route (type, severity, target)
' and an origin (source, procedure, earlier hops), and ends in the private Add. Add updates the
' counters, writes the file row and trims the list. CreateParams supplies the default route and
' origin, either a per-collection MessageParams or the built-in defaults. Each nested part renders
' its own columns, so the combined GetCSVHeader and ToFormat output line up.
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Public Class lorvitroMessages

#Region "Public :  Methods"
    ''' <summary>
    ''' Re-stamps the message's origin with this collection's _source and the calling member before
    ''' storing it, and the previous origin moves to the front of Origin.Chain. The message is
    ''' changed in place, so any other collection holding the same instance sees the new origin.
    ''' Example: a message from Parser.Read, chained here by Load in a collection whose source is
    ''' Loader, ends as Loader.Load with chain Parser.Read.
    ''' </summary>
    Public Sub Chain(message As lorvitroMessage,
               <CallerMemberName> Optional member As String = "")
        message.Origin.PushToChain(_source, member)
        Add(message)
    End Sub

    ''' <summary>
    ''' Overwrites origin.Procedure with the caller name, then wraps the three parts. The parts are
    ''' stored by reference, so the origin object passed in is modified and shared with the new
    ''' message.
    ''' </summary>
    Public Function Create(content As lorvitroMessage.MessageContent,
                                route As lorvitroMessage.MessageRoute,
                                origin As lorvitroMessage.MessageOrigin,
                                <CallerMemberName> Optional ByVal member As String = "") As lorvitroMessage
        origin.Procedure = member
        Return New lorvitroMessage(content, route, origin)
    End Function
    ''' <summary>
    ''' Renders the bytes as a table in a temporary collection. It stores a header row, then one row
    ''' per 16 bytes. Each row starts with the offset of its first byte in three-digit hex and
    ''' three-digit decimal, followed by the bytes as two hex digits joined by a bar. For 20 bytes
    ''' it yields the header, a row starting 000/000 with 16 bytes and a row starting 010/016 with 4
    ''' bytes. All rows share the params.Route and params.Origin instances.
    ''' </summary>
    Private Function CreateHexDump(dump As Byte(),
                                   params As MessageParams,
                                   <CallerMemberName> Optional member As String = "") As lorvitroMessages
        ' The temporary collection starts with default settings, so no output file is written
        ' here, and its default MaxSize of 1000 applies to the rows it holds before StoreHexDump
        ' copies them.
        Dim messages As New lorvitroMessages(_source)
        params.Origin.Procedure = member
        messages.Store(New lorvitroMessage.MessageContent(vbTab & "Hex/Dec  0  1  2  3  4  5  6  7  8  9  A  B  C  D  E  F", ""), params.Route, params.Origin, member)

        Dim line As String = ""
        For i As Integer = 0 To dump.Length - 1
            ' An empty line means a new row begins at byte i, so the offset prefix is built from
            ' i. PadLeft only pads, so offsets past FFF or 999 grow wider than three digits.
            If line = "" Then
                line = i.ToString("X3").PadLeft(3, "0"c) & "/" & i.ToString.PadLeft(3, "0"c) & " " &
                       dump(i).ToString("X2").PadLeft(2, "0"c)
            Else
                line &= "|" & dump(i).ToString("X2").PadLeft(2, "0"c)
            End If

            ' Flushes after every 16th byte (i = 15, 31, 47, ...), so each stored row except the
            ' last holds exactly 16 bytes.
            If (i + 1) Mod 16 = 0 AndAlso i > 0 Then
                messages.Store(New lorvitroMessage.MessageContent(vbTab & line, ""), params.Route, params.Origin, member)
                line = ""
            End If
        Next

        ' Stores the final partial row. When the length is a multiple of 16 nothing is left over,
        ' and an empty array yields only the header row.
        If line <> "" Then
            messages.Store(New lorvitroMessage.MessageContent(vbTab & line, ""), params.Route, params.Origin, member)
        End If

        Return messages
    End Function
    ''' <summary>
    ''' Lowest-level store overload. It routes through Create so the caller name lands in
    ''' origin.Procedure.
    ''' </summary>
    Public Sub Store(content As lorvitroMessage.MessageContent,
                                route As lorvitroMessage.MessageRoute,
                                origin As lorvitroMessage.MessageOrigin,
                                <CallerMemberName> Optional ByVal member As String = "")
        Me.Add(Me.Create(content, route, origin, member))
    End Sub
    ''' <summary>
    ''' Adds an already built message as is, without touching its origin or procedure.
    ''' </summary>
    Public Sub Store(message As lorvitroMessage)
        Me.Add(message)
    End Sub
    ''' <summary>
    ''' Copies references from the other collection's snapshot. The messages are shared, not cloned,
    ''' and each one counts towards this collection's AddCount, file output and MaxSize.
    ''' </summary>
    Public Sub Store(messages As lorvitroMessages)
        For Each q In messages
            Me.Add(q)
        Next
    End Sub
    ''' <summary>
    ''' Chains every message from the other collection's snapshot, stamping all of them with the
    ''' same caller member and this collection's source.
    ''' </summary>
    Public Sub Chain(messages As lorvitroMessages,
               <CallerMemberName> Optional member As String = "")
        For Each q In messages
            Chain(q, member)
        Next
    End Sub


    ''' <summary>
    ''' Uses the CreateParams route object itself, so later changes to CreateParams.Route also show
    ''' on messages stored here. The origin comes from _source and the caller, not from
    ''' CreateParams.Origin.
    ''' </summary>
    Public Sub Store(Text As String, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent(Text, "")
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, CreateParams.Route, origin, member))
    End Sub
    ''' <summary>
    ''' Copies the type and target of CreateParams into a new route with the given severity, so only
    ''' this message carries that severity.
    ''' </summary>
    Public Sub Store(Text As String, severity As lorvitroMessage.eSeverity, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent(Text, "")
        Dim route As New lorvitroMessage.MessageRoute(CreateParams.Route.MessageType, severity, CreateParams.Route.Target)
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub
    ''' <summary>
    ''' Overrides both type and severity; only the target is taken from CreateParams.
    ''' </summary>
    Public Sub Store(Text As String, severity As lorvitroMessage.eSeverity, type As lorvitroMessage.eMessageType, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent(Text, "")
        Dim route As New lorvitroMessage.MessageRoute(type, severity, CreateParams.Route.Target)
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub
    ''' <summary>
    ''' Stores a flower box: empty text with the title kept in Title, which the CSV form renders in
    ''' square brackets. Like Store(Text), it reuses the CreateParams route instance.
    ''' </summary>
    Public Sub StoreBox(Title As String, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent("", Title, lorvitroMessage.eMessageFormat.mfFlowerBox)
        Dim route As lorvitroMessage.MessageRoute = CreateParams.Route
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub
    ''' <summary>
    ''' Uses the CreateParams object itself, not a copy, so setting Procedure here also writes the
    ''' caller name into the shared default or per-collection origin that later calls read.
    ''' </summary>
    Public Sub StoreHexDump(dump As Byte(), <CallerMemberName> Optional member As String = "")
        Dim params As MessageParams = CreateParams
        params.Origin.Procedure = member

        StoreHexDump(dump, params, member)
    End Sub
    ''' <summary>
    ''' Adds each row produced by CreateHexDump individually, so every row goes through Add's
    ''' counting, file output and trimming.
    ''' </summary>
    Public Sub StoreHexDump(dump As Byte(), params As MessageParams, <CallerMemberName> Optional member As String = "")
        params.Origin.Procedure = member
        For Each l In CreateHexDump(dump, params, member)
            Me.Add(l)
        Next
    End Sub
    ''' <summary>
    ''' The three separator levels differ only in format. mfSeparator renders with four angle
    ''' brackets on each side, mfSeparator2 with two and mfSeparator1 with one, in both pfLog and
    ''' CSV output.
    ''' </summary>
    Public Sub StoreSep(Title As String, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent("", Title, lorvitroMessage.eMessageFormat.mfSeparator)
        Dim route As New lorvitroMessage.MessageRoute(CreateParams.Route.MessageType, CreateParams.Route.Severity, CreateParams.Route.Target)
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub
    Public Sub StoreSep2(Title As String, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent("", Title, lorvitroMessage.eMessageFormat.mfSeparator2)
        Dim route As New lorvitroMessage.MessageRoute(CreateParams.Route.MessageType, CreateParams.Route.Severity, CreateParams.Route.Target)
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub
    Public Sub StoreSep1(Title As String, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent("", Title, lorvitroMessage.eMessageFormat.mfSeparator1)
        Dim route As New lorvitroMessage.MessageRoute(CreateParams.Route.MessageType, CreateParams.Route.Severity, CreateParams.Route.Target)
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub
    ''' <summary>
    ''' Keeps title and text in one message. pfLog pads the title to 24 characters before a colon,
    ''' while CSV joins them as Title: text.
    ''' </summary>
    Public Sub StoreTitled(Title As String, text As String, <CallerMemberName> Optional member As String = "")
        Dim content As New lorvitroMessage.MessageContent(text, Title, lorvitroMessage.eMessageFormat.mfTitled)
        Dim route As New lorvitroMessage.MessageRoute(CreateParams.Route.MessageType, CreateParams.Route.Severity, CreateParams.Route.Target)
        Dim origin As New lorvitroMessage.MessageOrigin(_source, member)
        Add(Create(content, route, origin, member))
    End Sub

#Region "Factory"
    ''' <summary>
    ''' Every factory collection starts with Info severity and target mtNA; only the message type
    ''' differs. The params become the new collection's CreateParams, so overloads that read
    ''' CreateParams inherit this route, while the origin names the given source and the calling
    ''' member.
    ''' </summary>
    Private Function BuildMessages(source As String,
                                  callermember As String,
                                  messagetype As lorvitroMessage.eMessageType) As lorvitroMessages
        Dim route As New lorvitroMessage.MessageRoute(messagetype,
                                                  lorvitroMessage.eSeverity.msInfo,
                                                  lorvitroMessage.eMessageTarget.mtNA)
        Dim origin As New lorvitroMessage.MessageOrigin(source, callermember)
        Dim params As New MessageParams(route, origin)
        Return New lorvitroMessages(source, params)
    End Function
    ''' <summary>
    ''' The factory methods are instance members but neither read nor change this collection; each
    ''' only picks the message type passed to BuildMessages.
    ''' </summary>
    Public Function GeneralMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.General)
    End Function
    Public Function LogMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.Log)
    End Function
    Public Function StatusMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.Status)
    End Function
    Public Function TraceMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.Trace)
    End Function
    Public Function ValidationMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.Validation)
    End Function
    Public Function VerboseMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.Verbose)
    End Function
    Public Function XMLDiagMessages(source As String,
                                   <CallerMemberName> Optional callerMember As String = "") As lorvitroMessages
        Return BuildMessages(source, callerMember, lorvitroMessage.eMessageType.XMLDiag)
    End Function
#End Region

#Region "  Support"
    Private _outputfile As String = ""
    ''' <summary>
    ''' Defaults to True, so once an output file is set, messages go only to the file unless
    ''' OutputFileOnly is set to False.
    ''' </summary>
    Private _outputfileonly As Boolean = True
    ''' <summary>
    ''' True only while a non-empty output path is set and no write to it has failed since.
    ''' </summary>
    Private _outputfilewriting As Boolean = False
    ''' <summary>
    ''' Counts every Add since construction, including messages written only to the file and
    ''' messages trimmed later. Clear does not reset it.
    ''' </summary>
    Private _addcount As Double = 0
    Private _containsErrors As Boolean = False
    Private _truncated As Boolean = False
    ''' <summary>
    ''' While True, the next file write replaces the file and writes a fresh header. Clear sets it
    ''' again.
    ''' </summary>
    Private _firstAdd As Boolean = True
    Private ReadOnly _syncLock As New Object()

    ''' <summary>
    ''' Returns an array copied under the lock, so callers can enumerate it while other threads keep
    ''' adding.
    ''' </summary>
    Public ReadOnly Property All As IEnumerable(Of lorvitroMessage)
        Get
            SyncLock _syncLock
                Return _messages.ToArray()
            End SyncLock
        End Get
    End Property
    ''' <summary>
    ''' Lets For Each work over the collection. It iterates a copied list, not the live linked list,
    ''' so adding during the loop does not disturb it.
    ''' </summary>
    Public Function GetEnumerator() As Collections.Generic.IEnumerator(Of lorvitroMessage)
        SyncLock _syncLock
            Return _messages.ToList.GetEnumerator()
        End SyncLock
    End Function
    ''' <summary>
    ''' Counts only messages held in memory. This can be fewer than AddCount after trimming or
    ''' file-only output.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            SyncLock _syncLock
                Return _messages.Count
            End SyncLock
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Writes to the built-in default origin only. While CreateParams points at a separate
    ''' MessageParams object, this has no effect on it. The Store overloads build their origin from
    ''' _source, so among the shown paths only StoreHexDump without params reads this origin.
    ''' </summary>
    Public WriteOnly Property Procedure As String
        Set(value As String)
            _defaultparams.Origin.Procedure = value
        End Set
    End Property

    ''' <summary>
    ''' Appends rather than replaces: with a default source of Core, setting Net and then Io yields
    ''' Core/Net/Io. It changes the default origin, not the _source used by the Store overloads.
    ''' </summary>
    Public WriteOnly Property Source As String
        Set(value As String)
            _defaultparams.Origin.Source &= "/" & value
        End Set
    End Property
    ''' <summary>
    ''' A non-empty path turns on CSV streaming in Add, and an empty or null one turns it off. The
    ''' path is not opened here; a failing write later in Add switches streaming off again. The
    ''' header goes out with the first streamed message after construction or Clear.
    ''' </summary>
    Public WriteOnly Property OutputFile As String
        Set(value As String)
            _outputfile = value
            If Not String.IsNullOrEmpty(_outputfile) Then
                Try
                    _outputfilewriting = True
                Catch
                    _outputfilewriting = False
                End Try
            Else
                _outputfilewriting = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True, a message written to the file without error is not kept in memory. When False, it
    ''' is kept in memory as well.
    ''' </summary>
    Public WriteOnly Property OutputFileOnly As Boolean
        Set(value As Boolean)
            _outputfileonly = value
        End Set
    End Property
    ''' <summary>
    ''' Writes the in-memory messages as CSV, not the streamed file. The header row is taken from
    ''' the first message, so an empty collection produces an empty file. Without a path, the name
    ''' is Messages_ followed by twelve digits of the current time, in the current directory. An
    ''' existing file is overwritten, and the path used is returned.
    ''' </summary>
    Public Function SaveAsCSV(Optional filepath As String = "") As String
        Dim printheader As Boolean = True

        ' Use a default file path if none is specified
        If String.IsNullOrEmpty(filepath) Then
            filepath = $"Messages_{Now:yyMMddHHmmss}.csv"
        End If

        Dim LL As New List(Of String)
        For Each msg In All
            If printheader Then
                LL.Add(msg.GetCSVHeader)
                printheader = False
            End If

            LL.Add(msg.ToFormat(lorvitroMessage.ePresentationFormat.pfCSV))
        Next

        ' GetDirectoryName gives an empty string for a bare file name, so the directory step is
        ' skipped for the default path.
        Dim dirPath As String = System.IO.Path.GetDirectoryName(filepath)
        If Not String.IsNullOrEmpty(dirPath) AndAlso Not System.IO.Directory.Exists(dirPath) Then
            System.IO.Directory.CreateDirectory(dirPath)
        End If

        ' Write the collected lines to the file in a single operation
        IO.File.WriteAllLines(filepath, LL)
        Return filepath
    End Function
    ''' <summary>
    ''' Uses pfMessage, but lorvitroMessage.ToFormat still appends route and origin. A line
    ''' therefore reads like disk full,[msError],(Loader.Load), and it ends in a bare comma when the
    ''' origin has no source. The default name, overwrite and directory handling match SaveAsCSV.
    ''' </summary>
    Public Function SaveAsTXT(Optional filepath As String = "") As String

        ' Use a default file path if none is specified
        If String.IsNullOrEmpty(filepath) Then
            filepath = $"Messages_{Now:yyMMddHHmmss}.txt"
        End If

        Dim LL As New List(Of String)
        For Each msg In All
            LL.Add(msg.ToFormat(lorvitroMessage.ePresentationFormat.pfMessage))
        Next

        ' Ensure the directory exists
        Dim dirPath As String = System.IO.Path.GetDirectoryName(filepath)
        If Not String.IsNullOrEmpty(dirPath) AndAlso Not System.IO.Directory.Exists(dirPath) Then
            System.IO.Directory.CreateDirectory(dirPath)
        End If

        ' Write the lines to the file
        IO.File.WriteAllLines(filepath, LL)
        Return filepath
    End Function

    ''' <summary>
    ''' Lists the severities Add avoids evicting when the list reaches MaxSize; by default only
    ''' errors. Setting it to Nothing or to an empty list makes every message evictable.
    ''' </summary>
    Public Property ProtectedSeverities As New List(Of lorvitroMessage.eSeverity) From {lorvitroMessage.eSeverity.msError}

    Private Function IsSeverityProtected(sev As lorvitroMessage.eSeverity) As Boolean
        Return ProtectedSeverities IsNot Nothing AndAlso ProtectedSeverities.Contains(sev)
    End Function

    Public ReadOnly Property AddCount As Double
        Get
            Return _addcount
        End Get
    End Property
    ''' <summary>
    ''' Set by UpdateStatus for any msError message, even one later trimmed or written only to the
    ''' file. Only Clear resets it.
    ''' </summary>
    Public ReadOnly Property ContainsErrors As Boolean
        Get
            Return _containsErrors
        End Get
    End Property

    ''' <summary>
    ''' Trimming starts once the count reaches this value, so at most MaxSize - 1 messages remain
    ''' after each Add. With 1 or less, the list is emptied on every add.
    ''' </summary>
    Private _maxsize As Integer = 1000
    Public Property MaxSize As Integer
        Set(value As Integer)
            _maxsize = value
        End Set
        Get
            Return _maxsize
        End Get
    End Property

    ''' <summary>
    ''' Becomes True the first time a message is evicted for size and stays True afterwards,
    ''' including after Clear.
    ''' </summary>
    Public ReadOnly Property Truncated As Boolean
        Get
            Return _truncated
        End Get
    End Property

    ''' <summary>
    ''' Empties memory, resets the error flag and re-arms the file header, so the next streamed
    ''' message overwrites the output file.
    ''' </summary>
    Public Sub Clear()
        SyncLock _syncLock
            _messages.Clear()
            _containsErrors = False
            _firstAdd = True
        End SyncLock
    End Sub
    ''' <summary>
    ''' Runs before any file or size handling. Only msError marks the collection as containing
    ''' errors; warnings do not.
    ''' </summary>
    Private Sub UpdateStatus(message As lorvitroMessage)
        SyncLock _syncLock
            _addcount += 1
        End SyncLock
        If message.Route.Severity = lorvitroMessage.eSeverity.msError Then _containsErrors = True
    End Sub

    ''' <summary>
    ''' Returns deep copies in a new collection with the same source but default settings, so
    ''' changing the results leaves this collection untouched. The new collection's own MaxSize
    ''' still applies to the copies.
    ''' </summary>
    Public Function GetMessagesBySeverity(severity As lorvitroMessage.eSeverity) As lorvitroMessages
        Dim m As New lorvitroMessages(_source)
        For Each msg In All
            If msg.Route.Severity = severity Then
                m.Add(msg.Clone())
            End If
        Next
        Return m
    End Function

    ''' <summary>
    ''' Works like GetMessagesBySeverity but filters on message type.
    ''' </summary>
    Public Function GetMessagesByType(type As lorvitroMessage.eMessageType) As lorvitroMessages
        Dim m As New lorvitroMessages(_source)
        For Each msg In All
            If msg.Route.MessageType = type Then
                m.Add(msg.Clone())
            End If
        Next
        Return m
    End Function


    ''' <summary>
    ''' Builds the built-in default params: type General, Info severity, target mtNA. _source is
    ''' assigned only after this runs, so the default origin keeps the earlier _source value unless
    ''' the type overload copies the source in.
    ''' </summary>
    Public Sub New()
        _defaultorigin = New lorvitroMessage.MessageOrigin With {
            .Source = _source
        }
        _defaultroute = New lorvitroMessage.MessageRoute(lorvitroMessage.eMessageType.General, lorvitroMessage.eSeverity.msInfo, lorvitroMessage.eMessageTarget.mtNA)
        _defaultparams = New MessageParams(_defaultroute, _defaultorigin)
    End Sub
    Public Sub New(source As String)
        Me.New()
        _source = source
    End Sub
    ''' <summary>
    ''' Uses the given params as CreateParams. They are held by reference, so later changes to that
    ''' object show in this collection's defaults.
    ''' </summary>
    Public Sub New(source As String, createparams As MessageParams)
        Me.New()
        _source = source
        _createparams = createparams
    End Sub
    ''' <summary>
    ''' Makes _createparams the same object as _defaultparams, so the Procedure and Source setters
    ''' act on CreateParams here, and the given source and type are written into that shared object.
    ''' </summary>
    Public Sub New(source As String, type As lorvitroMessage.eMessageType)
        Me.New()
        _source = source
        _createparams = _defaultparams
        _createparams.Origin.Source = source
        _createparams.Route.MessageType = type
    End Sub
    ''' <summary>
    ''' Falls back to the built-in defaults while no params are set; assigning Nothing restores that
    ''' fallback.
    ''' </summary>
    Public Property CreateParams As MessageParams
        Get
            If _createparams IsNot Nothing Then Return _createparams Else Return _defaultparams
        End Get
        Set(value As MessageParams)
            _createparams = value
        End Set
    End Property

#End Region

#Region "Private"

    Private _createparams As MessageParams
    Private ReadOnly _defaultorigin As lorvitroMessage.MessageOrigin
    Private ReadOnly _defaultparams As MessageParams
    Private ReadOnly _defaultroute As lorvitroMessage.MessageRoute
    ''' <summary>
    ''' Oldest message first. Add appends at the end and evicts starting from the front.
    ''' </summary>
    Private ReadOnly _messages As New LinkedList(Of lorvitroMessage)
    Private _source As String = ""

    ''' <summary>
    ''' Central sink for every store path. It counts the message first, then streams it as a CSV row
    ''' if an output file is active. It keeps the message in memory unless file-only output is on
    ''' and the write succeeded.
    ''' </summary>
    Private Sub Add(message As lorvitroMessage)

        UpdateStatus(message)

        If _outputfilewriting Then
            SyncLock _syncLock
                Try
                    ' The first streamed message replaces any existing file with the header row,
                    ' and each message then appends one row. Any exception switches streaming off
                    ' until OutputFile is set again.
                    If _firstAdd Then
                        System.IO.File.WriteAllText(_outputfile, message.GetCSVHeader() & Environment.NewLine)
                        _firstAdd = False
                    End If
                    System.IO.File.AppendAllText(_outputfile, message.ToFormat(lorvitroMessage.ePresentationFormat.pfCSV) & Environment.NewLine)
                Catch
                    _outputfilewriting = False
                End Try
            End SyncLock

            ' Returns only when the write just succeeded, so after a failed write the message
            ' falls through and is kept in memory.
            If _outputfileonly AndAlso _outputfilewriting Then Return
        End If

        SyncLock _syncLock
            _messages.AddLast(message)
            ' Evicts the oldest message whose severity is not protected, scanning from the front.
            ' Example with MaxSize 3: the list holds Error and Info and a new Info arrives; the
            ' older Info is removed, leaving Error and the new Info.
            If _messages.Count >= _maxsize Then
                _truncated = True

                Dim current = _messages.First
                Dim removed As Boolean = False
                Do While current IsNot Nothing
                    If Not IsSeverityProtected(current.Value.Route.Severity) Then
                        _messages.Remove(current)
                        removed = True
                        Exit Do
                    End If
                    current = current.Next
                Loop

                ' When every held message is protected, the oldest one is removed anyway, so the
                ' size limit still holds.
                If Not removed Then
                    _messages.RemoveFirst()

                End If

            End If
        End SyncLock
    End Sub

    Public Sub Dump()
        ' Iterates a snapshot, so messages added during the dump are not visited.
        For Each message In All
            message.Dump()
        Next
    End Sub

#End Region

#Region "Classes"

    ''' <summary>
    ''' A single message made of three parts. XmlRoot names its element for XmlSerializer, and the
    ''' Order values write Content, Route, Origin in that order whatever the declaration order.
    ''' </summary>
    <XmlRoot("lorvitroMessage")>
    Public Class lorvitroMessage
        Implements IFormattedMessage

        ''' <summary>
        ''' Parameterless constructor for XmlSerializer; each part starts at its own defaults.
        ''' </summary>
        Public Sub New()
            Content = New MessageContent()
            Route = New MessageRoute()
            Origin = New MessageOrigin()
        End Sub
        Public Sub New(content As MessageContent,
                       route As MessageRoute,
                       origin As MessageOrigin)
            Me.Content = content
            Me.Route = route
            Me.Origin = origin
        End Sub

#Region "Public Properties"

        ''' <summary>
        ''' Chooses display attributes by first match, and a Trace or Verbose type wins over
        ''' severity, so a Trace message with msError shows V, not E. sev ranks error 1, warning 2,
        ''' info 3, trace or verbose 4, and 0 otherwise. bcol is Black in every case. It is
        ''' XmlIgnore because it is computed.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property MessageAttr As Attributes
            Get
                Dim z As Attributes
                z.bcol = Color.Black
                Select Case True
                    Case Route.MessageType = eMessageType.Trace OrElse
                                 Route.MessageType = eMessageType.Verbose
                        z.mchar = "V"
                        z.fcol = Color.Salmon
                        z.ccol = 7
                        z.sev = 4
                    Case Route.Severity = eSeverity.msError
                        z.mchar = "E"
                        z.fcol = Color.Red
                        z.ccol = 12
                        z.sev = 1
                    Case Route.Severity = eSeverity.msWarn
                        z.mchar = "W"
                        z.fcol = Color.Yellow
                        z.ccol = 14
                        z.sev = 2
                    Case Route.Severity = eSeverity.msInfo
                        z.mchar = "I"
                        z.fcol = Color.Green
                        z.ccol = 10
                        z.sev = 3
                    Case Else
                        z.mchar = "?"
                        z.fcol = Color.White
                        z.ccol = 15
                        z.sev = 0
                End Select
                Return z
            End Get
        End Property
        Public Const XMLHeader As String = "lorvitroMessage"
        ''' <summary>
        ''' Joins the part headers into eight columns: Time, Message, Severity, Target, MessageType,
        ''' Source, Procedure, Chain. This matches the column order of ToFormat with pfCSV.
        ''' </summary>
        Public Function GetCSVHeader() As String _
                        Implements IFormattedMessage.GetCSVHeader

            Return Content.GetCSVHeader() & "," &
                   Route.GetCSVHeader() & "," &
                   Origin.GetCSVHeader()

        End Function
        ''' <summary>
        ''' Joins the three parts with commas in every format, not only CSV. The content's indent is
        ''' the origin chain length, so in pfLog a message chained twice is indented four spaces.
        ''' The indent argument reaches only route and origin, which ignore it.
        ''' </summary>
        Public Function ToFormat(pformat As ePresentationFormat,
                                 Optional ByVal indent As Integer = 0) As String _
                             Implements IFormattedMessage.ToFormat
            Return Content.ToFormat(pformat, Origin.Chain.Count) & "," &
                   Route.ToFormat(pformat, indent) & "," &
                   Origin.ToFormat(pformat, indent)
        End Function

        <XmlElement("Content", Order:=1)>
        Public Property Content As New MessageContent

        <XmlElement("Origin", Order:=3)>
        Public Property Origin As New MessageOrigin

        <XmlElement("Route", Order:=2)>
        Public Property Route As New MessageRoute

        <XmlIgnore()>
        Public ReadOnly Property AsFlowerBox As Boolean
            Get
                Return Content.Format = eMessageFormat.mfFlowerBox
            End Get
        End Property

        ''' <summary>
        ''' Only mfSeparator counts here; mfSeparator1 and mfSeparator2 return False.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property AsSeparator As Boolean
            Get
                Return Content.Format = eMessageFormat.mfSeparator
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property AsTitle As Boolean
            Get
                Return Content.Format = eMessageFormat.mfTitled
            End Get
        End Property

        ''' <summary>
        ''' Makes a deep copy: new parts with the same values and a fresh chain list. TimeStamp is
        ''' copied explicitly because the MessageContent constructor would otherwise stamp the
        ''' current time.
        ''' </summary>
        Public Function Clone() As lorvitroMessage
            Dim c As New MessageContent(Content.Text, Content.Title, Content.Format) With
                     {.TimeStamp = Content.TimeStamp}

            Dim r As New MessageRoute(Route.MessageType, Route.Severity, Route.Target)

            Dim o As New MessageOrigin(Origin.Source, Origin.Procedure)

            ' Chain has a public setter and may have been set to Nothing, so it is checked before
            ' copying.
            If Origin.Chain IsNot Nothing Then
                For Each n In Origin.Chain
                    o.Chain.Add(New MessageOrigin.OriginChain(n.Source, n.Procedure))
                Next
            End If

            Return New lorvitroMessage(c, r, o)

        End Function

        Public Sub Dump()
            Content.Dump()
            Route.Dump()
            Origin.Dump()
        End Sub

#End Region

#Region "Classes"

        ''' <summary>
        ''' Holds the text, an optional title, a layout format and the creation time of a message,
        ''' and renders the Time and Message CSV columns.
        ''' </summary>
        <Serializable()>
        Public Class MessageContent
            Implements IFormattedMessage
            ''' <summary>
            ''' Stamps the creation time, so TimeStamp records when the content was built, not when
            ''' the message was added.
            ''' </summary>
            Public Sub New()
                Format = eMessageFormat.mfNone
                Text = ""
                TimeStamp = Now
                Title = ""
                TimeStamp = Now
            End Sub
            ''' <summary>
            ''' A Nothing title becomes an empty string, so Title.PadRight in the titled pfLog
            ''' layout does not fail. Text is kept as given.
            ''' </summary>
            Public Sub New(text As String,
                           title As String,
                           Optional ByVal format As eMessageFormat = eMessageFormat.mfNone)
                Me.New()
                Me.Text = text
                If title Is Nothing Then title = ""
                Me.Title = title
                Me.Format = format
            End Sub

            <XmlElement("Format", Order:=1)>
            Public Property Format As eMessageFormat

            <XmlElement("Text", Order:=2)>
            Public Property Text As String

            <XmlElement("TimeStamp", Order:=3)>
            Public Property TimeStamp As Date

            <XmlElement("Title", Order:=4)>
            Public Property Title As String

            Public Const XMLHeader As String = "Content"
            Public Sub Dump()
            End Sub

            ''' <summary>
            '''     Called before 'writing' this message to prevent parsing errors with CSV <br />
            '''     If the column data contains a comma, surround the column data with quotes.<br />
            '''     If the column data contains quotes, double them up.<br />
            ''' </summary>
            Private Function EscapeCsvField(fieldData As String) As String

                Dim Result As String

                ' Example: say "hi", ok becomes "say ""hi"", ok" with the whole field wrapped in
                ' quotes, while a plain hi stays unchanged.
                If String.IsNullOrEmpty(fieldData) Then
                    Result = ""
                Else
                    ' Double up any quotes
                    Dim workString As String = fieldData.Replace(ControlChars.Quote, ControlChars.Quote & ControlChars.Quote)
                    ' Surround with quotes if it contains a comma
                    If fieldData.Contains(",") OrElse fieldData.Contains(ControlChars.Quote) Then
                        Result = String.Format("{0}{1}{0}", ControlChars.Quote, workString)
                    Else
                        Result = workString
                    End If
                End If

                Return Result

            End Function

            Public Function GetCSVHeader() As String _
                            Implements IFormattedMessage.GetCSVHeader

                Return "Time,Message"

            End Function

            ''' <summary>
            ''' Builds the Time and Message text for the given presentation format. indent counts
            ''' levels of two spaces and is used only by pfLog. pfMessage returns Text alone, even
            ''' for separators and titled messages. pfFull and any other value fall back to the
            ''' timestamp, a space and the text.
            ''' </summary>
            Public Function ToFormat(pformat As ePresentationFormat,
                                     Optional ByVal indent As Integer = 0) As String _
                                 Implements IFormattedMessage.ToFormat

                Dim Result As String
                Dim indentStr As String

                If indent > 0 Then
                    indentStr = New String(" "c, indent * 2)
                Else
                    indentStr = ""
                End If

                Select Case pformat
                    Case ePresentationFormat.pfLog

                        ' mfFlowerBox has no pfLog case, so it prints only its Text, which
                        ' StoreBox leaves empty.
                        Select Case True
                            Case Format = eMessageFormat.mfSeparator
                                Result = $"{indentStr}< < < < {Title} > > > >"
                            Case Format = eMessageFormat.mfSeparator2
                                Result = $"{indentStr}< < {Title} > >"
                            Case Format = eMessageFormat.mfSeparator1
                                Result = $"{indentStr}< {Title} >"
                            Case Format = eMessageFormat.mfTitled
                                Result = $"{indentStr}{Title.PadRight(24)} : {Text}"
                            Case Else
                                Result = $"{indentStr}{Text}"
                        End Select

                    Case ePresentationFormat.pfMessage
                        Result = $"{Text}"
                    Case ePresentationFormat.pfCSV

                        Dim workString As String

                        ' CSV merges title and text into one field before escaping. A titled
                        ' message Size with text 4 KB becomes Size: 4 KB in the Message column.
                        Select Case True
                            Case Format = eMessageFormat.mfFlowerBox
                                workString = $"[{Title}]"
                            Case Format = eMessageFormat.mfSeparator
                                workString = $"< < < < {Title} > > > >"
                            Case Format = eMessageFormat.mfSeparator2
                                workString = $"< < {Title} > >"
                            Case Format = eMessageFormat.mfSeparator1
                                workString = $"< {Title} >"
                            Case Format = eMessageFormat.mfTitled
                                workString = $"{Title}: {Text}"
                            Case Else
                                workString = $"{Text}"
                        End Select

                        ' The timestamp is given to the millisecond, followed by the escaped
                        ' field, giving exactly the Time and Message columns.
                        Result = $"{TimeStamp:yyyy-MM-dd HH:mm:ss.fff},{EscapeCsvField(workString)}"
                    Case Else
                        Result = $"{TimeStamp:yyyy-MM-dd HH:mm:ss.fff} {Text}"
                End Select

                Return Result

            End Function

        End Class

        ''' <summary>
        ''' Records where a message came from: the current source and procedure, plus the earlier
        ''' hops in Chain, newest first, filled by PushToChain.
        ''' </summary>
        <Serializable()>
        Public Class MessageOrigin
            Implements IFormattedMessage

            Public Sub New()
                Chain = New List(Of OriginChain)
                Procedure = ""
                Source = ""
            End Sub
            ''' <summary>
            ''' When no name is passed, the caller member default fills Procedure with the name of
            ''' the calling method.
            ''' </summary>
            Public Sub New(source As String,
                           <CallerMemberName> Optional ByVal callerMember As String = "")
                Me.New
                Me.Source = source
                Me.Procedure = callerMember
            End Sub

            <XmlArray("OriginChain", Order:=3)>
            <XmlArrayItem("OriginChain")>
            Public Property Chain As List(Of OriginChain)

            <XmlElement("Procedure", Order:=2)>
            Public Property Procedure As String

            <XmlElement("Source", Order:=1)>
            Public Property Source As String

            Public Const XMLHeader As String = "Origin"

            Public Sub Dump()
                For Each q In Chain
                    q.Dump()
                Next
            End Sub

            ''' <summary>
            '''     Called before 'writing' this message to prevent parsing errors with CSV <br />
            '''     If the column data contains a comma, surround the column data with quotes.<br />
            '''     If the column data contains quotes, double them up.<br />
            ''' </summary>
            Private Function EscapeCsvField(fieldData As String) As String

                Dim Result As String

                If String.IsNullOrEmpty(fieldData) Then
                    Result = ""
                Else
                    ' Double up any quotes
                    Dim workString As String = fieldData.Replace(ControlChars.Quote, ControlChars.Quote & ControlChars.Quote)
                    ' Surround with quotes if it contains a comma
                    If fieldData.Contains(",") OrElse fieldData.Contains(ControlChars.Quote) Then
                        Result = String.Format("{0}{1}{0}", ControlChars.Quote, workString)
                    Else
                        Result = workString
                    End If
                End If

                Return Result

            End Function

            Public Function GetCSVHeader() As String _
                                            Implements IFormattedMessage.GetCSVHeader
                Return "Source,Procedure,Chain"
            End Function
            ''' <summary>
            ''' Does nothing if the origin already names the new source and procedure, so chaining
            ''' twice at the same place adds no hop. An origin missing either its source or its
            ''' procedure is replaced without being recorded. Example: Parser.Read pushed to
            ''' Loader.Load gives chain Parser.Read; a further push to App.Run gives chain
            ''' Loader.Load then Parser.Read.
            ''' </summary>
            Public Sub PushToChain(newSource As String, newProcedure As String)
                If Me.Source <> newSource OrElse Me.Procedure <> newProcedure Then
                    If Not String.IsNullOrEmpty(Me.Source) AndAlso Not String.IsNullOrEmpty(Me.Procedure) Then
                        Chain.Insert(0, New OriginChain(Me.Source, Me.Procedure))
                    End If
                    Me.Source = newSource
                    Me.Procedure = newProcedure
                End If
            End Sub
            ''' <summary>
            ''' CSV gives three escaped columns with the chain joined by bars, such as
            ''' Loader.Load|Parser.Read. Other formats give (Source.Procedure), or an empty string
            ''' when Source is empty, and leave out the chain.
            ''' </summary>
            Public Function ToFormat(format As ePresentationFormat,
                                     Optional ByVal indent As Integer = 0) As String _
                                 Implements IFormattedMessage.ToFormat

                Dim sep As String = "|"
                Dim chainstr As String = String.Join(sep, Chain.Select(Function(c) c.ToString()))
                Select Case format
                    Case ePresentationFormat.pfCSV
                        Return $"{EscapeCsvField(Source)},{EscapeCsvField(Procedure)},{EscapeCsvField(chainstr)}"

                    Case Else
                        If String.IsNullOrEmpty(Source) Then Return ""
                        Return $"({Source}.{Procedure})"

                End Select


            End Function

#Region "Support"

            ''' <summary>
            ''' One recorded hop: a plain source and procedure pair with no further history of its
            ''' own.
            ''' </summary>
            <Serializable()>
            Public Class OriginChain
                Public Sub New()
                    Procedure = ""
                    Source = ""
                End Sub
                Public Sub New(source As String,
                               <CallerMemberName> Optional ByVal callerMember As String = "")
                    Me.New
                    Me.Source = source
                    Me.Procedure = callerMember
                End Sub

                <XmlElement("Procedure", Order:=2)>
                Public Property Procedure As String

                <XmlElement("Source", Order:=1)>
                Public Property Source As String

                Public Const XMLHeader As String = "OriginChain"

                Public Sub Dump()
                End Sub
                ''' <summary>
                ''' Falls back to the source alone when no procedure was recorded.
                ''' </summary>
                Public Overrides Function ToString() As String
                    ' Return a string representation, e.g., "Source.Procedure"
                    If Not String.IsNullOrEmpty(Procedure) Then
                        Return $"{Source}.{Procedure}"
                    Else
                        Return Source
                    End If
                End Function

            End Class
#End Region
        End Class

        ''' <summary>
        ''' Classifies a message by type, severity and target. Target is XmlIgnore, so XmlSerializer
        ''' does not write it, and it reads back as mtNA from the parameterless constructor.
        ''' </summary>
        <Serializable()>
        Public Class MessageRoute
            Implements IFormattedMessage

            Public Sub New()
                MessageType = eMessageType.General
                Severity = eSeverity.msInfo
                Target = eMessageTarget.mtNA
            End Sub
            ''' <summary>
            ''' Target is left at the enum's zero value, mtNA.
            ''' </summary>
            Public Sub New(messagetype As eMessageType, severity As eSeverity)
                Me.MessageType = messagetype
                Me.Severity = severity
            End Sub
            Public Sub New(messagetype As eMessageType, severity As eSeverity, target As eMessageTarget)
                Me.MessageType = messagetype
                Me.Severity = severity
                Me.Target = target
            End Sub

            <XmlElement("MessageType", Order:=1)>
            Public Property MessageType As eMessageType

            <XmlElement("Severity", Order:=2)>
            Public Property Severity As eSeverity

            <XmlIgnore()>
            Public Property Target As eMessageTarget

            Public Const XMLHeader As String = "Route"

            Public Sub Dump()
            End Sub

            Public Function GetCSVHeader() As String _
                            Implements IFormattedMessage.GetCSVHeader

                Return "Severity,Target,MessageType"

            End Function

            ''' <summary>
            ''' Enum values print by name, so CSV gives for example msWarn,mtNA,Validation, and
            ''' other formats give [msWarn].
            ''' </summary>
            Public Function ToFormat(format As ePresentationFormat,
                                     Optional ByVal indent As Integer = 0) As String _
                                 Implements IFormattedMessage.ToFormat
                Select Case format
                    Case ePresentationFormat.pfCSV
                        Return $"{Severity},{Target},{MessageType}"
                    Case Else
                        Return $"[{Severity}]"
                End Select

            End Function

        End Class

#End Region

#Region "Enumerations"

        ''' <summary>
        ''' Values filled only by MessageAttr: two Color values, an integer colour code, a
        ''' one-letter marker and an integer rank.
        ''' </summary>
        Public Structure Attributes
            Dim bcol As Color
            Dim ccol As Integer
            Dim fcol As Color
            Dim mchar As String
            Dim sev As Integer
        End Structure

        ''' <summary>
        ''' Layout hint read by MessageContent.ToFormat. mfFlowerBox has its own form only in CSV
        ''' output.
        ''' </summary>
        Public Enum eMessageFormat
            mfNone = 0
            mfFlowerBox = 1
            mfSeparator = 2
            mfSeparator2 = 3
            mfSeparator1 = 4
            mfTitled = 5
        End Enum

        Public Enum eMessageTarget
            mtNA = 0
            mtDelete = 1
            mtToFile = 2
            mtToEvent = 3
        End Enum

        Public Enum eMessageType
            General = 0
            Validation = 1
            XMLDiag = 2
            Status = 3
            Verbose = 4
            Trace = 5
            Log = 6
        End Enum

        ''' <summary>
        ''' pfLog and pfCSV have their own layouts. pfMessage gives the content text alone, and
        ''' pfFull takes the content's fallback of timestamp plus text.
        ''' </summary>
        Public Enum ePresentationFormat
            pfMessage = 0
            pfFull = 1
            pfCSV = 2
            pfLog = 3
        End Enum

        ''' <summary>
        ''' A lower value means more severe. msError is the only value that sets ContainsErrors and
        ''' the only one protected from eviction by default.
        ''' </summary>
        Public Enum eSeverity
            msError = 0
            msWarn = 1
            msInfo = 2
        End Enum

#End Region

    End Class

    ''' <summary>
    ''' Pairs a default route and origin. The fields hold references, so every holder of the same
    ''' instance sees changes made through any of them.
    ''' </summary>
    Public Class MessageParams

        Public Sub New(route As lorvitroMessage.MessageRoute,
                       origin As lorvitroMessage.MessageOrigin)
            Me.Route = route
            Me.Origin = origin
        End Sub

        Public Origin As lorvitroMessage.MessageOrigin
        Public Route As lorvitroMessage.MessageRoute

    End Class

    ''' <summary>
    ''' Contract for the message and its three parts. GetCSVHeader names the columns, and ToFormat
    ''' with pfCSV must produce the same number of values in the same order.
    ''' </summary>
    Public Interface IFormattedMessage
        Function GetCSVHeader() As String

        Function ToFormat(format As lorvitroMessage.ePresentationFormat,
                          Optional ByVal indent As Integer = 0) As String

    End Interface

#End Region

End Class
