Public Class DMXRepository
    Inherits ixdevio.lorvitroBase

    ''' <summary>
    ''' Walks all 512 buffer slots and groups consecutive slots of the same device into one
    ''' "$"-joined string. Each group starts with the device header and is printed when the
    ''' device changes. Unassigned groups are printed only when includeunassigned is True.
    ''' </summary>
    Public ReadOnly Property DMXBuffer_Dump(Optional ByVal includeunassigned As Boolean = False) As lorvitroMessages
        Get

            Dim status As lorvitroMessages = StatusMessages(NameOf(DMXBuffer_Dump))
            Dim channel As Integer
            Dim device As Device
            Dim sdev As String = ""
            Dim sdevLast As String = ""
            status.StoreSep("DMXBuffer Dump", NameOf(DMXBuffer_Dump))

            Dim command As String
            For dmxaddress As Integer = 0 To DMXBuffer.Length - 1

                device = ShowRepository.Current.GetDMXDeviceByChannel(dmxaddress + 1)
                If device.DeviceType = Device.eDeviceType.unsupported Then
                    sdevLast = "UNASSIGNED"
                Else
                    sdevLast = device.EntityName & " address(" & device.DeviceAddress.ToString & ") channels(" & device.Channels.ChannelCount.ToString & ")"
                End If
                ' The group string begins with its device header, so a header the string does
                ' not start with means a new device has begun and the previous group is
                ' flushed.
                If sdev <> "" AndAlso Not sdev.StartsWith(sdevLast) Then
                    If Not sdev.StartsWith("UNASSIGNED") OrElse includeunassigned Then DMXCommand_Formatter(sdev, status, "$")
                    sdev = ""
                End If

                If device.DeviceType = Device.eDeviceType.unsupported Then
                    ' Unassigned slots show the 0-based buffer index, not the 1-based DMX
                    ' address.
                    command = "abschannel(" & dmxaddress.ToString("00") & ") value(" & DMXBuffer(dmxaddress).ToString("000") & ")"
                Else
                    ' This is the 1-based channel within the device. For a device at address
                    ' 10, buffer index 11 (address 12) gives channel 3.
                    channel = 1 + (dmxaddress + 1 - device.DeviceAddress)
                    command = "channel(" & channel.ToString("00") & ") value(" & DMXBuffer(dmxaddress).ToString("000") & ") function(" & device.Channels(channel)?.ChannelFunction & ")"
                End If
                If sdev = "" Then
                    sdev = sdevLast & "$" & command
                Else
                    sdev &= "$" & command
                End If

            Next

            ' Flushes the final group, which has no following device change to trigger it.
            If sdev <> "" Then
                If Not sdev.StartsWith("UNASSIGNED") OrElse includeunassigned Then DMXCommand_Formatter(sdev, status, "$")
            End If

            Return status

        End Get
    End Property
    Public Shadows ReadOnly Property Status As lorvitroMessages
        Get
            Dim msgs As lorvitroMessages = StatusMessages(Me.GetType.Name)
            msgs.StoreSep(Me.GetType.Name, "Status")
            msgs.Store(dmxsd.Status)
            Return msgs
        End Get
    End Property
    Public DMXConfig As DMXConfig
    ''' <summary>
    ''' Slot index = DMX address − 1. ReadOnly fixes only the array reference; the bytes
    ''' themselves are written by UpdateDMXBuffer.
    ''' </summary>
    Public ReadOnly DMXBuffer() As Byte = New Byte(511) {}

    Private dmxconfigdirty As Boolean = False
    Private dmxdirty As Boolean = False

    Public dmxsd As clsDMXSD

    Public Sub New(ByVal dmxconfigentry As ShowRepository.ShowEntry)
        Load(dmxconfigentry)
        _current = Me
    End Sub


    Public Structure DMXMap
        Public ChannelCount As Integer
        Public DeviceName As String
        Public StartAddress As Integer
        Public Sub New(ByVal name As String, ByVal startAddr As Integer, ByVal channels As Integer)

            Me.DeviceName = name
            Me.StartAddress = startAddr
            Me.ChannelCount = channels

        End Sub
    End Structure

    ''' <summary>
    ''' Returns the 1-based start address of the first run of at least neededchannels free
    ''' channels, or -1. For example, with devices on 1–6 and 10–20 and 3 channels needed, the
    ''' result is 7. Device channels outside 1–512 are ignored.
    ''' </summary>
    Public Function DMXAvailableAddress(ByVal neededchannels As Integer) As Integer

        DMXAvailableAddress = -1
        Dim BusyChannels(511) As Byte
        For Each device As DMXRepository.DMXMap In DMXMaps()
            For daddress As Integer = device.StartAddress To device.StartAddress + device.ChannelCount - 1
                ' Mark the channel as taken (addresses are 1-based)
                If daddress >= 1 AndAlso daddress <= BusyChannels.Length Then BusyChannels(daddress - 1) = 255
            Next
        Next

        ' ------------------ Find STart Of Needed Available Block ------------------
        For daddress As Integer = 0 To BusyChannels.Length - 1
            If BusyChannels(daddress) = 0 Then ' Not busy
                Dim freeCount As Integer = 0
                For nextAddress As Integer = daddress To BusyChannels.Length - 1
                    If BusyChannels(nextAddress) <> 0 Then Exit For
                    freeCount += 1
                    If freeCount >= neededchannels Then
                        DMXAvailableAddress = daddress + 1
                        Exit For
                    End If
                Next
            End If
            If DMXAvailableAddress <> -1 Then Exit For
        Next
    End Function


    ''' <summary>
    ''' The first segment is the group header and is stored unindented. Every later segment is
    ''' indented by four spaces.
    ''' </summary>
    Private Sub DMXCommand_Formatter(ByVal commandinfo As String, ByRef stack As lorvitroMessages, ByVal linesep As String)

        Dim commands() As String = Split(commandinfo, linesep)
        Dim spacer As String = ""
        For cindex As Integer = 0 To commands.GetUpperBound(0)
            stack.Store(spacer & commands(cindex), NameOf(DMXCommand_Formatter))
            spacer = "    "
        Next
    End Sub

    ''' <summary>
    ''' Relies on DMXCue_String returning one value from 0 to 255 per channel. Because of that,
    ''' CByte cannot overflow and states is filled exactly.
    ''' </summary>
    Public Function DMXCue_Bytes(ByVal device As Device, ByVal devicecue As ShowCue) As Byte()

        'values are returned in cue that match the channel in the device

        Dim states() As Byte = Nothing
        ReDim states(device.Channels.Count - 1)
        Dim values() As String = Split(DMXCue_String(device, devicecue), ",")
        For channel As Integer = 0 To values.Length - 1
            states(channel) = CByte(values(channel))
        Next
        Return states

    End Function

    Public Function DMXMaps() As List(Of DMXMap)

        DMXMaps = New List(Of DMXMap)
        For Each device As Device In ShowRepository.Current.GetAllDevices()
            If device.DMXEligible Then DMXMaps.Add(New DMXRepository.DMXMap(device.EntityName, device.DeviceAddress, device.Channels.Count))
        Next

    End Function

    Public Sub Load(ByVal dmxconfigentry As ShowRepository.ShowEntry)
        _dmxconfigentry = dmxconfigentry
        Me.DMXConfig = _dmxconfigentry.GetTypedObject(Of ixdevio.DMXConfig)()
        dmxsd = New clsDMXSD
        dmxsd.BuildSDEntries(ShowRepository.eEntryType.DMXSDCard)
    End Sub

    Public Sub Save()

        ' The config entry is committed only when dmxconfigdirty is set; otherwise Save does
        ' nothing.
        If dmxconfigdirty Then
            ShowRepository.Current.Commit(_dmxconfigentry)
        End If

    End Sub
    <Xml.Serialization.XmlRoot("DMX")>
    Public Class clsDMX
        Inherits ixdevio.lorvitroXMLBase

        Public Const XMLHEADER As String = "DMX"

        Public Sub New()
            MyBase.New()
            Me.EntityName = eDMXProvider.ENTTEC_OpenDMX
            Me.Universe = 0
        End Sub
        <Xml.Serialization.XmlElement("EntityName", Order:=101)> Public Property EntityName As eDMXProvider
        <Xml.Serialization.XmlElement("Universe", Order:=102)> Public Property Universe As Integer
        <Xml.Serialization.XmlIgnore()> Public Overrides ReadOnly Property Status As lorvitroMessages
            Get

                Dim msgs As lorvitroMessages = StatusMessages(NameOf(Status))
                msgs.StoreSep(Me.GetType.Name, "Status")
                msgs.StoreTitled(NameOf(EntityName), EntityName.ToString, NameOf(Status))
                msgs.StoreTitled(NameOf(Universe), Universe.ToString, NameOf(Status))
                Return msgs

            End Get
        End Property
        Public Overrides Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean

            Dim messages As lorvitroMessages = ValidationMessages(Me.GetType.Name)
            Dim ret As Boolean = False
            Select Case validatetype
                Case eValidateType.Shallow
                    ret = True
                Case eValidateType.Deep
                    ret = True
            End Select

            If Not ret Then
                Me.lorvitroMessages.Clear()
                Me.lorvitroMessages.Store(messages)
            End If
            Return ret
        End Function

    End Class
    Public Enum eDMXProvider
        ENTTEC_OpenDMX
        ENTTEC_ProDMX
        DMXKing_EDMX1
        DMXKing_EDMX2
    End Enum
    Public Class clsDMXSD
        Inherits ixdevio.lorvitroBase

        Public Enum eBuildType
            btFromValidated
            btFromPending
        End Enum

        Public Const MAXFILESPERSD As Integer = 256
        Private Const MAXFILESPERFOLDER As Integer = 1
        ''' <summary>
        ''' Compared with the volume label ignoring case.
        ''' </summary>
        Public Const REQUIRED_SD_LABEL = "RGBLASER"
        Public Const FOLDERPREFIX As String = "FLDR"
        Public Const PRGPREFIX As String = "zzz"
        Public Const PRGSUFFIX As String = ".prg"

        Private _dmxsdconfig As clsDMXSDConfig

        <Xml.Serialization.XmlRoot("DMXSDConfig")>
        Public Class clsDMXSDConfig
            Inherits ixdevio.lorvitroXMLBase

            Public Const FILENAME As String = "musicshow"
            Public Const XMLHEADER As String = "DMXSDConfig"
            Public Const XMLSUFFIX As String = ".DMXSDConfig.xml"

            Public Sub New()
            End Sub

            <Xml.Serialization.XmlElement("ChannelCount", Order:=6)> Public Property ChannelCount As Integer
            <Xml.Serialization.XmlElement("EntityName", Order:=1)> Public Property EntityName As String
            <Xml.Serialization.XmlElement("FileChannel", Order:=2)> Public Property FileChannel As Integer
            <Xml.Serialization.XmlElement("FolderChannel", Order:=3)> Public Property FolderChannel As Integer
            <Xml.Serialization.XmlElement("ModeChannel", Order:=4)> Public Property ModeChannel As Integer
            <Xml.Serialization.XmlElement("ModeValue", Order:=5)> Public Property ModeValue As Integer

            <Xml.Serialization.XmlIgnore()> Public Overrides ReadOnly Property Status As lorvitroMessages
                Get

                    Dim msgs As New lorvitroMessages
                    msgs.StoreSep(Me.GetType.Name, "Status")
                    msgs.StoreTitled(NameOf(ModeChannel), ModeChannel.ToString, NameOf(Status))
                    msgs.StoreTitled(NameOf(ModeValue), ModeValue.ToString, NameOf(Status))
                    msgs.StoreTitled(NameOf(FolderChannel), FolderChannel.ToString, NameOf(Status))
                    msgs.StoreTitled(NameOf(FileChannel), FileChannel.ToString, NameOf(Status))
                    Return msgs

                End Get
            End Property
            Public Overrides Function Validate(ByVal validatetype As lorvitroBase.eValidateType) As Boolean

                Dim messages As lorvitroMessages = ValidationMessages(Me.GetType.Name)
                Dim ret As Boolean = False
                Select Case validatetype
                    Case eValidateType.Shallow
                        ret = True
                    Case eValidateType.Deep
                        ret = True
                End Select

                If Not ret Then
                    Me.lorvitroMessages.Clear()
                    Me.lorvitroMessages.Store(messages)
                End If
                Return ret
            End Function

        End Class

        ''' <summary>
        ''' Reads every DMXSDPRG file as lines of "name,scanspeed,framespeed". Lines with fewer
        ''' than three fields or non-integer speeds are skipped without a message.
        ''' </summary>
        Public Class clsdmxsdprg

            Private prg As Dictionary(Of String, DMXSDEntry)

            Public Sub New()

                prg = New Dictionary(Of String, DMXSDEntry)
                For Each prgentry As ShowRepository.ShowEntry In ShowRepository.Current.GetGroup(ShowRepository.eEntryType.DMXSDPRG, "")
                    Using textfieldparser As New FileIO.TextFieldParser(prgentry.FullPath)
                        Dim target As clsILDA.ILDATarget
                        With textfieldparser
                            .TextFieldType = FileIO.FieldType.Delimited   ' Delimited with "," as delimiter
                            .SetDelimiters(",")

                            Do While Not .EndOfData
                                ' Read Line into array fields
                                Dim fields() As String = .ReadFields()

                                ' Check if we have at least 3 fields
                                If fields IsNot Nothing AndAlso fields.Length >= 3 Then
                                    Dim iname As String = fields(0).Trim()
                                    Dim speed1 As Integer
                                    Dim speed2 As Integer

                                    ' Parse integers
                                    If Integer.TryParse(fields(1), speed1) AndAlso Integer.TryParse(fields(2), speed2) Then
                                        target = New clsILDA.ILDATarget With {.ILDAFile = iname}
                                        prg(iname) = New DMXSDEntry With {.ILDATarget = target, .ScanSpeed = speed1, .FrameSpeed = speed2}
                                    End If
                                End If
                            Loop
                        End With
                    End Using

                Next

            End Sub
            Public ReadOnly Property Entry(ByVal entityname As String) As DMXSDEntry
                Get
                    If prg.ContainsKey(entityname) Then
                        Return prg.Item(entityname)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property
            Public ReadOnly Property EntryExists(ByVal entityname As String) As Boolean
                Get
                    If String.IsNullOrWhiteSpace(entityname) Then Return False
                    Return prg.ContainsKey(entityname)
                End Get
            End Property

            Public ReadOnly Property Status As lorvitroMessages
                Get

                    Dim msgs As New lorvitroMessages
                    msgs.StoreSep(Me.GetType.Name, "Status")
                    msgs.StoreTitled("EntryCount", prg.Count.ToString, "Status")
                    For Each entry As KeyValuePair(Of String, DMXSDEntry) In prg
                        msgs.Store(entry.Value.Status)
                    Next
                    Return msgs

                End Get
            End Property
        End Class
        Public Class DMXSDEntry
            Public Property DMXString As String
            Public Property FrameCount As Integer = 1
            Public Property FrameSpeed As Decimal
            Public Property ILDATarget As clsILDA.ILDATarget = New clsILDA.ILDATarget()
            ''' <summary>
            ''' Example: SourcePath "C:\x\STAR.ILD" with speeds 30 and 30 gives
            ''' "STAR.ILD,30,30". The extension check ignores case, so ".ILD" is not doubled.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property PRGRecord As String
                Get

                    Dim filename As String = If(String.IsNullOrEmpty(SourcePath),
                          ILDATarget.ILDAFile,
                          IO.Path.GetFileName(SourcePath))

                    ' Safeguard to ensure it ends properly (optional)
                    If Not String.IsNullOrEmpty(filename) AndAlso
                           Not filename.EndsWith(".ild", StringComparison.OrdinalIgnoreCase) Then
                        filename &= ".ild"
                    End If

                    Return filename & "," & ScanSpeed.ToString & "," & FrameSpeed.ToString

                End Get
            End Property
            Public Property ScanSpeed As Integer
            Public Property SourcePath As String = String.Empty
            Public ReadOnly Property Status As lorvitroMessages
                Get
                    Dim msgs As New lorvitroMessages
                    msgs.Chain(ILDATarget.Status, NameOf(Status))
                    msgs.StoreTitled("PRG", $"scanspeed({ScanSpeed}) framespeed({FrameSpeed}) framecount({FrameCount})", "Status")
                    msgs.StoreTitled("DMXString", DMXString, NameOf(Status))
                    Return msgs
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Keys ignore case, so "star.ild" and "STAR.ILD" are one entry.
        ''' </summary>
        Public SDEntries As New Dictionary(Of String, DMXSDEntry)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Entry(ByVal entityname As String) As DMXSDEntry
            Get
                If SDEntries.ContainsKey(entityname) Then
                    Return SDEntries.Item(entityname)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Null or blank names return False before ContainsKey, which throws on Nothing.
        ''' Callers check this before calling Entry.
        ''' </summary>
        Public ReadOnly Property EntryExists(ByVal entityname As String) As Boolean
            Get
                If String.IsNullOrWhiteSpace(entityname) Then Return False
                Return SDEntries.ContainsKey(entityname)
            End Get
        End Property


        Private _sdlabel As String = ""
        Private _sdletter As String = ""

        Public ReadOnly Property SDLabel As String
            Get
                Return _sdlabel
            End Get
        End Property
        Public ReadOnly Property SDLetter As String
            Get
                Return _sdletter
            End Get
        End Property

        Public Event Progress(ByVal percent As Integer, message As String)

        Private _progress As Integer
        Private _selectedmxsd As String


        ' Checks all ILDA files in the folder
        Private Function CheckFolder(
folderPath As String,
folderLabel As String,
checkDuplicateInValidated As Boolean,
ByRef logMessages As lorvitroMessages
) As Boolean

            ' Returns False when the folder is missing and True for an empty one. Every file
            ' is checked instead of stopping at the first failure, so all problems appear in
            ' logMessages. Files without the .ild extension are ignored.
            logMessages = New lorvitroMessages($"Check{folderLabel}")
            Dim valid As Boolean = True

            logMessages.Store($"Checking {folderPath} contents...", NameOf(CheckFolder))

            ' Validate folderPath existence
            If Not IO.Directory.Exists(folderPath) Then
                logMessages.Store($"{folderLabel} folder does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msWarn, NameOf(CheckFolder))
                CheckFolder = False
                Exit Function
            End If

            ' Process all files in the selected folder
            For Each ildaFileFullPath As String In IO.Directory.GetFiles(folderPath)

                If Not ildaFileFullPath.EndsWith(".ild", StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If

                Dim ildafile As String = IO.Path.GetFileName(ildaFileFullPath)

                ' Validate ILDA file (must be single-frame and correctly structured)
                Using ildaIn As clsILDA = New clsILDA(ildaFileFullPath)
                    If Not ildaIn.IsValid Then
                        logMessages.Store($"Invalid format/contents: {ildafile}", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(CheckFolder))
                        valid = False
                    ElseIf ildaIn.FrameCount <> 1 Then
                        logMessages.Store($"Not single-frame ({ildaIn.FrameCount} frames): {ildafile}", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(CheckFolder))
                        valid = False
                    End If
                End Using

                ' Optionally check if file already exists in "Validated" folder
                If checkDuplicateInValidated AndAlso
       IO.File.Exists(IO.Path.Combine(ShowRepository.MUSICSHOWDMXSDVALIDATED, ildafile)) Then

                    ' Only the file name is compared, so a Pending file with the same name as
                    ' a Validated one blocks promotion regardless of content.
                    logMessages.Store($"Already exists in Validated: {ildafile}", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(CheckFolder))
                    valid = False
                End If

                ' Ensure filename adheres to 8.3 DOS-style naming (12 characters max)
                If ildafile.Length > 12 Then
                    ' 12 characters is an 8-character name plus the dot plus a 3-character
                    ' extension. "STARBURST.ILD" has 13 characters and is rejected.
                    logMessages.Store($"Invalid filename length (>12 chars): {ildafile}", lorvitroMessages.lorvitroMessage.eSeverity.msError, NameOf(CheckFolder))
                    valid = False
                End If

            Next

            logMessages.Store($"{folderLabel} check complete.", NameOf(CheckFolder))

            Return valid
        End Function


        ''' <summary>
        ''' Scans the "Pending" folder to ensure all files meet requirements for promotion to validated storage.
        ''' Any issues found are reported in logMessages.
        ''' </summary>
        Public Function CheckPending(ByRef logMessages As lorvitroMessages) As Boolean
            Return CheckFolder(
    ShowRepository.MUSICSHOWDMXSDPENDING,
    "Pending",
    checkDuplicateInValidated:=True,
    logMessages
)
        End Function
        Public Function CheckValidated(ByRef logMessages As lorvitroMessages) As Boolean
            Return CheckFolder(
    ShowRepository.MUSICSHOWDMXSDVALIDATED,
    "Validated",
    checkDuplicateInValidated:=False,
    logMessages
)
        End Function
        ''' <summary>
        ''' Copies a selected ILDA file from an arbitrary location into the Pending folder,
        ''' after validating its format and filename length.
        ''' </summary>
        ''' <param name="sourceIldaPath">Full path of ILDA file to copy.</param>
        ''' <param name="statusMessage">Byref message to report success or error conditions.</param>
        ''' <returns>True if the file was successfully copied, False otherwise.</returns>
        Public Function CopyToPending(
    sourceIldaPath As String,
    ByRef statusMessage As String
) As Boolean

            ' Validate the provided file path
            If String.IsNullOrWhiteSpace(sourceIldaPath) OrElse Not IO.File.Exists(sourceIldaPath) Then
                statusMessage = "No valid ILDA file is currently selected."
                Return False
            End If

            Dim ildafile As String = IO.Path.GetFileName(sourceIldaPath)

            ' Check filename constraints (8.3 DOS style limit)
            If ildafile.Length > 12 Then
                statusMessage = $"Cannot copy '{ildafile}': filename exceeds 12 characters (8.3 limit)."
                Return False
            End If

            ' Validate ILDA file content
            Using ildaIn As clsILDA = New clsILDA(sourceIldaPath)
                If Not ildaIn.IsValid OrElse ildaIn.FrameCount <> 1 Then
                    statusMessage = $"Cannot copy '{ildafile}': only valid single-frame ILDA files are supported."
                    Return False
                End If
            End Using

            ' Delegate safe copy logic to the repository
            Return ShowRepository.Current.CopyFileToGroup(
        sourceIldaPath,
        ShowRepository.eEntryType.DMXSDPending,
        statusMessage,
        False
    )

        End Function

        ''' <summary>
        ''' Deletes the ILDA file of the given entry and refreshes its repository group.
        ''' </summary>
        ''' <param name="entry">The entry to remove.</param>
        ''' <param name="folderLabel">Folder name used in messages.</param>
        ''' <param name="repoType">Repository group to refresh.</param>
        ''' <param name="statusMessage">Byref message indicating success or failure.</param>
        ''' <returns>True if the file was successfully removed, False otherwise.</returns>
        Private Function DeleteEntry(
entry As ShowRepository.ShowEntry,
folderLabel As String,
repoType As ShowRepository.eEntryType,
ByRef statusMessage As String
) As Boolean

            If entry Is Nothing OrElse String.IsNullOrWhiteSpace(entry.FullPath) OrElse Not IO.File.Exists(entry.FullPath) Then
                statusMessage = $"No valid {folderLabel} ILDA file is selected to delete."
                Return False
            End If

            Dim ilda As String = entry.File

            ' Attributes are reset first because File.Delete throws
            ' UnauthorizedAccessException on a read-only file.
            IO.File.SetAttributes(entry.FullPath, IO.FileAttributes.Normal)
            IO.File.Delete(entry.FullPath)

            ShowRepository.Current.RefreshGroup(repoType)

            statusMessage = $"Deleted '{ilda}' from {folderLabel}."
            Return True

        End Function
        Public Function DeleteFromPending(
pendingEntry As ShowRepository.ShowEntry,
ByRef statusMessage As String
) As Boolean
            DeleteFromPending = ShowRepository.Current.DeleteEntry(pendingEntry, statusMessage)
        End Function

        Public Function DeleteFromValidated(
validatedEntry As ShowRepository.ShowEntry,
ByRef statusMessage As String
) As Boolean

            DeleteFromValidated = ShowRepository.Current.DeleteEntry(validatedEntry, statusMessage)
        End Function



        ''' <summary>
        ''' Logical ordering sorts names by embedded numbers, so "F2" comes before "F10".
        ''' </summary>
        Public Function GetPendingFileNames() As List(Of String)
            Return ShowRepository.Current.GetEntityNames(
    ShowRepository.eEntryType.DMXSDPending,
    refresh:=True,
    New LogicalStringComparer
)
        End Function
        Public Function GetValidatedFileNames() As List(Of String)
            Return ShowRepository.Current.GetEntityNames(
    ShowRepository.eEntryType.DMXSDValidated,
    refresh:=True,
    New LogicalStringComparer
)
        End Function
        ''' <summary>
        ''' Moves the ILDA file from the Pending folder into the Validated folder
        ''' after performing final validations (filename format, content schema, and existence).
        ''' </summary>
        ''' <param name="pendingEntry">Entry to move.</param>
        ''' <param name="statusMessage">Byref message output describing the result or error.</param>
        ''' <returns>True if successfully moved; False otherwise.</returns>
        Public Function MovePendingToValidated(
pendingEntry As ShowRepository.ShowEntry,
ByRef statusMessage As String
) As Boolean

            ' Validate basic selection state
            If pendingEntry Is Nothing OrElse String.IsNullOrWhiteSpace(pendingEntry.FullPath) OrElse Not IO.File.Exists(pendingEntry.FullPath) Then
                statusMessage = "No valid Pending ILDA file is selected to move."
                Return False
            End If

            Dim ildafile As String = pendingEntry.File

            ' Enforce 8.3 DOS filename constraints for SD compatibility
            If ildafile.Length > 12 Then
                statusMessage = $"Cannot move '{ildafile}': filename exceeds 12 characters (8.3 limit)."
                Return False
            End If

            ' Validate ILDA contents against schema
            Using ildaIn As clsILDA = New clsILDA(pendingEntry.FullPath)
                ' These checks are repeated at move time, so a file that fails them never
                ' reaches Validated, whether or not CheckPending was run.
                If Not ildaIn.IsValid OrElse ildaIn.FrameCount <> 1 Then
                    statusMessage = $"Cannot move '{ildafile}': only valid single-frame ILDA files are supported."
                    Return False
                End If
            End Using

            ' Delegate move to repository
            Return ShowRepository.Current.MoveEntryToGroup(
    pendingEntry,
    ShowRepository.eEntryType.DMXSDValidated,
    statusMessage,
    False
)
        End Function

        Public Sub New()
            ' This can return Nothing. Build_SD retries the lookup and throws
            ' InvalidOperationException if it is still absent.
            _dmxsdconfig = ShowRepository.Current.GetDMXSDConfig(clsDMXSDConfig.FILENAME)
        End Sub

        ''' <summary>
        ''' A new clsdmxsdprg is built on every read, which parses every PRG file from disk
        ''' again.
        ''' </summary>
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get

                Dim msgs As lorvitroMessages = StatusMessages(NameOf(Status))
                msgs.StoreSep(Me.GetType().Name, "Status")
                If _sdletter <> "" Then msgs.Store("sd:" & _sdletter & " " & _sdlabel, NameOf(Status))
                If _dmxsdconfig IsNot Nothing Then msgs.Chain(_dmxsdconfig.Status, NameOf(Status))
                Dim prg As New clsdmxsdprg
                msgs.Store(prg.Status)
                msgs.StoreSep("Entries", NameOf(Status))
                For Each entry As KeyValuePair(Of String, DMXSDEntry) In SDEntries
                    msgs.Store(entry.Value.Status)
                Next
                Return msgs

            End Get
        End Property

        ''' <summary>
        ''' This overload re-reads the source folder first. The eEntryType overload, used by
        ''' Load for the card group, loads without that refresh.
        ''' </summary>
        Public Sub BuildSDEntries(ByVal buildtype As eBuildType)
            Dim type As ShowRepository.eEntryType = If(buildtype = eBuildType.btFromValidated, ShowRepository.eEntryType.DMXSDValidated, ShowRepository.eEntryType.DMXSDPending)
            ' ALWAYS force a full refresh from the source folder.
            ShowRepository.Current.RefreshGroup(type)
            BuildSDEntries(type)
        End Sub
        Public Sub BuildSDEntries(ByVal type As ShowRepository.eEntryType)
            SDEntries.Clear()
            Load_EntriesFromRepository(type)
        End Sub

        ''' <summary>
        ''' reset sets progress to 0 before adding the increment. The total is capped at 100, so
        ''' the final calls always report 100.
        ''' </summary>
        Private Sub Build_Progress(ByVal progressincr As Integer, ByVal message As String, Optional ByVal reset As Boolean = False)

            If reset Then _progress = 0
            _progress += progressincr
            If (_progress > 100) Then _progress = 100
            RaiseEvent Progress(_progress, message)

        End Sub
        Public Sub Build_SD()
            ' Defensive: ensure we have a config before building.
            If _dmxsdconfig Is Nothing Then
                _dmxsdconfig = ShowRepository.Current.GetDMXSDConfig(clsDMXSDConfig.FILENAME)
            End If
            If _dmxsdconfig Is Nothing Then
                Throw New InvalidOperationException($"Missing DMXSD config '{clsDMXSDConfig.FILENAME}'.")
            End If

            Build_SD(_dmxsdconfig)
        End Sub
        Public Sub Build_SD(ByVal dmxsdconfig As clsDMXSDConfig)

            Dim prgfile As New List(Of String)

            Dim SDpath As String = ""

            Dim ildafile As String
            Dim ilda_ssfolder_index As Integer  'ssfolder on sdcard
            Dim ilda_ssfolder_file As Integer  'ssfolderfile index

            Build_Progress(5, "preparing channels", True)

            Dim showchannels As New Device.clsChannels(dmxsdconfig.ChannelCount)
            ' showchannels is reused for every entry. The mode channel is set once here, and
            ' only the folder and file channels change per entry, so every CommandString
            ' carries the same mode value.
            showchannels.SetChannelValue(dmxsdconfig.ModeChannel, dmxsdconfig.ModeValue)

            Build_Progress(5, "preparing config files")

            ' clean path for dmxsd
            CleanUp(ShowRepository.MUSICSHOWDMXSDSDCARD)
            ' The staging folder must be emptied first because CopySD copies every staged
            ' folder to the card.
            Build_Progress(1, "cleanup " + ShowRepository.MUSICSHOWDMXSDSDCARD)

            'accumulate progress per file, lets just track file count
            Dim ildafilecount As Integer = SDEntries.Count
            ' copy files to destination folder pending writing prg file for contents
            Dim idr As Integer = Math.Ceiling(ildafilecount / 1)

            ' distribute files across the entire range of foldernames
            'if 10 files, folder 0, 26, 52 etc etc (0,26,52,78,104,130,.....,248)
            Dim protecteddittocount As Integer = ildafilecount
            Dim ilda_folder_ptr As Integer = 0
            Dim ilda_folder_filecount As Integer = 0
            Dim ilda_ssfolder_files As Integer
            For Each ilda As DMXSDEntry In SDEntries.Values
                ' This is true on every pass. SDpath is empty only on the first entry, and
                ' from then on ilda_folder_filecount is already 1 when the check runs, so each
                ' entry gets a folder of its own.
                If String.IsNullOrEmpty(SDpath) OrElse ilda_folder_filecount >= 1 Then
                    If SDpath <> "" Then
                        ' A folder's PRG lines are written only when the next folder opens.
                        ' WritePRGFile empties prgfile, so each zzzNNN.prg holds only the
                        ' records of its own folder. The last folder is written after the loop
                        ' ends.
                        WritePRGFile(ilda_folder_ptr, SDpath, prgfile)
                        ilda_folder_ptr += 1
                    End If
                    ilda_folder_filecount = 0
                    ' The staging path is concatenated rather than combined, so
                    ' MUSICSHOWDMXSDSDCARD must end with a path separator. CleanUp and CopySD
                    ' both expect subfolders whose path contains "\FLDR". Folder names run
                    ' FLDR000, FLDR001 and so on.
                    SDpath = ShowRepository.MUSICSHOWDMXSDSDCARD & FOLDERPREFIX & ilda_folder_ptr.ToString("000")
                    IO.Directory.CreateDirectory(SDpath)
                    ' Each entry gets its own folder, and this value spreads those folders
                    ' over the 0–255 range in steps of 256 \ entry count. With 10 entries the
                    ' step is 25, so FLDR000 to FLDR009 get folder values 0, 25, 50 … 225.
                    ' dmxstring derives the same value from an FLDRnnn folder name.
                    ilda_ssfolder_index = (ilda_folder_ptr) * (MAXFILESPERSD \ Math.Max(1, idr))
                End If
                ilda_folder_filecount += 1

                ' ssfolder ptr and ssfile ptr
                ilda_ssfolder_files = Math.Min(1, protecteddittocount)
                ' ilda_ssfolder_files comes from Math.Min(1, …), so it is never above 1. This
                ' condition is therefore never true, and the file channel is always written as
                ' 0, which is the same value dmxstring puts there.
                ilda_ssfolder_file = If(ilda_ssfolder_files > 1, (ilda_folder_filecount - 1) * (MAXFILESPERSD \ (ilda_ssfolder_files - 1)), 0)
                ' The name comes from SourcePath. Without one, it comes from
                ' ILDATarget.ILDAFile with ".ild" appended if absent. PRGRecord applies the
                ' same rule, so the PRG line names the file as it was copied.
                ildafile = IO.Path.GetFileName(ilda.SourcePath)
                ' We are primarily interested in the filename from 1. the repo in which it came from 2. the
                ' memorized source path from the reload file from the known permalink/validated folder
                If String.IsNullOrEmpty(ildafile) Then
                    ildafile = ilda.ILDATarget.ILDAFile
                    If Not ildafile.EndsWith(".ild", StringComparison.OrdinalIgnoreCase) Then ildafile &= ".ild"
                End If

                ' A missing source file is skipped without an error, but its PRG record is
                ' still added below. Ready reports missing files before a build.
                If Not String.IsNullOrEmpty(ilda.SourcePath) Then
                    If IO.File.Exists(ilda.SourcePath) Then
                        IO.File.Copy(ilda.SourcePath, IO.Path.Combine(SDpath, ildafile), True)
                    End If
                End If

                ' update folder and file channels in dmxsd for this file
                showchannels.SetChannelValue(dmxsdconfig.FolderChannel, ilda_ssfolder_index)
                showchannels.SetChannelValue(dmxsdconfig.FileChannel, ilda_ssfolder_file)

                ' get dmxstring and write into banked record
                ilda.DMXString = showchannels.CommandString

                prgfile.Add(ilda.PRGRecord)

                ' progress message only, accumulated incr checked/exit above
                protecteddittocount -= 1
                ' Each entry adds 2 to progress. Build_Progress caps the total at 100, so a
                ' large build can show 100 before the copy to the card starts.
                Build_Progress(2, SDpath)

            Next

            ' its a partial block record, avoid debug title
            If SDpath <> "" AndAlso prgfile.Count > 0 Then WritePRGFile(ilda_folder_ptr, SDpath, prgfile)

            CopySD()
            ShowRepository.Current.RefreshGroup(ShowRepository.eEntryType.DMXSDCard)
            ShowRepository.Current.RefreshGroup(ShowRepository.eEntryType.DMXSDPRG)
            Build_Progress(10, "copy To sd")
            Build_Progress(100, "build indexes")

        End Sub

        ''' <summary>
        ''' Guards against wiping the wrong drive. Any subfolder other than FLDR* or System
        ''' Volume Information stops the cleanup with a message. So does any file in such a
        ''' folder that is not .ILD or .prg. Folders already handled stay deleted and the rest
        ''' stay as they are. Files in the root itself are never examined. "\FLDR" and ".prg"
        ''' are matched case-sensitively; ".ILD" is not.
        ''' </summary>
        Private Sub CleanUp(ByVal path As String)

            'dmxsd to be a subfolder will be created if not
            If Not IO.Directory.Exists(path) Then IO.Directory.CreateDirectory(path)

            For Each folder As String In IO.Directory.GetDirectories(path)
                If Not folder.Contains("\FLDR") AndAlso Not folder.ToUpper.Contains("SYSTEM VOLUME INFORMATION") Then
                    MsgBox("Possible incorrect target (folder " & folder & ") notify support", vbOKOnly + vbApplicationModal, "lorvitroMusicShow")
                    Throw New InvalidOperationException("Possible incorrect target (folder " & folder & ")")
                End If
                For Each file As String In IO.Directory.GetFiles(folder)
                    If Not file.ToUpper.EndsWith(".ILD") AndAlso
                       Not file.EndsWith(PRGSUFFIX) AndAlso
                       Not folder.ToUpper.Contains("SYSTEM VOLUME INFORMATION") Then
                        MsgBox("Possible incorrect target (file " & file & "), notify support", vbOKOnly + vbApplicationModal, "lorvitroMusicShow")
                        Exit Sub
                    End If
                    Delete(file)
                Next
                IO.Directory.Delete(folder, True)
            Next
        End Sub

        Private Sub CopySD()

            Dim music As New clsMusicShow
            Dim targetsd As String

            ' establish sd address
            Build_Progress(1, "determining sd address")
            ' A drive letter found by an earlier SDAvail call is reused without rescanning.
            ' Only an empty letter triggers a new scan.
            If _sdletter = "" Then
                If Not SDAvail() Then
                    MsgBox("SD target must be labeled " & REQUIRED_SD_LABEL & ", correct to proceed.", vbOKOnly + vbApplicationModal, "lorvitroMusicShow")
                    Exit Sub 'fatal incorrect sd
                End If
            End If
            ' The card's old FLDR folders are removed before copying because File.Copy below
            ' is called without overwrite and throws IOException when a target file already
            ' exists.
            CleanUp(_sdletter)
            Build_Progress(1, "cleanup sd")

            ' copy each interim dmxsd folder to the target sd
            For Each folder As String In IO.Directory.GetDirectories(ShowRepository.MUSICSHOWDMXSDSDCARD)
                ' _sdletter holds a DriveInfo root such as "E:\", so it already ends with a
                ' separator.
                targetsd = _sdletter & music.folderpart(folder, 0)
                IO.Directory.CreateDirectory(targetsd)
                Build_Progress(2, "sd " & targetsd)
                For Each file As String In IO.Directory.GetFiles(folder)
                    IO.File.Copy(file, targetsd & "\" & music.filepart(file, False))
                Next
            Next

            ' The drive is ejected before the message telling the user the card may be
            ' removed.
            modHelpers.EjectUsbDrive(_sdletter)

            Remove()

        End Sub
        Private Sub Delete(ByVal file As String)
            ' Attributes are reset so that read-only files on the card or in staging can be
            ' deleted.
            IO.File.SetAttributes(file, IO.FileAttributes.Normal)
            IO.File.Delete(file)
        End Sub

        ''' <summary>
        ''' Builds a DMX payload of ChannelCount values that mirrors what Build_SD writes. The
        ''' folder channel is taken from the parent folder name, and files outside FLDRnnn
        ''' folders (Pending, Validated) keep 0. Config channel numbers are 1-based and must lie
        ''' within 1..ChannelCount, or the indexing throws IndexOutOfRangeException. ModeValue
        ''' must fit in a byte, or the assignment throws OverflowException.
        ''' </summary>
        Private Function dmxstring(ByVal folderpath As String, ByVal filecount As Integer) As String
            ' Build the DMX channel payload (channel count from config): mode, folder index and file index channels, all others zero
            Dim bytes() As Byte = Nothing
            ReDim bytes(_dmxsdconfig.ChannelCount - 1) ' 0-based array; count comes from config

            ' Mode value comes from config
            bytes(_dmxsdconfig.ModeChannel - 1) = _dmxsdconfig.ModeValue

            ' Always zero File channel in the number of files per folder control
            bytes(_dmxsdconfig.FileChannel - 1) = 0

            ' Derive Folder index from the parent folder name ("FLDRnnn")
            Dim fname As String = IO.Path.GetFileName(IO.Path.GetDirectoryName(folderpath))
            Dim folderIndex As Integer
            ' filecount is the size of the whole group, not of one folder. With 10 entries,
            ' FLDR003 gives 3 * (256 \ 10) = 75. The result is clamped to 0–255 before it is
            ' stored.
            If fname IsNot Nothing AndAlso fname.StartsWith(FOLDERPREFIX, StringComparison.OrdinalIgnoreCase) AndAlso
           Integer.TryParse(fname.Substring(FOLDERPREFIX.Length), folderIndex) Then

                ' Determine how many files this folder will hold at most
                Dim files_per_folder As Integer = Math.Max(1, CInt(Math.Ceiling(filecount / 1)))

                ' Compute the starting file number for this folder
                Dim starting_file_in_folder As Integer = folderIndex * (MAXFILESPERSD \ files_per_folder)

                ' Store only if it fits within the DMX channel range
                bytes(_dmxsdconfig.FolderChannel - 1) = CByte(Math.Min(255, Math.Max(0, starting_file_in_folder)))
            End If

            ' Convert to comma-delimited bytes for downstream writers
            Return String.Join(",", bytes)
        End Function


        ''' <summary>
        ''' Saved PRG speeds are loaded only for the DMXSDCard group. Pending and Validated
        ''' entries start with scan speed and frame speed of 30.
        ''' </summary>
        Private Sub Load_EntriesFromRepository(ByVal type As ShowRepository.eEntryType)

            Dim dmxsdprg As clsdmxsdprg = Nothing

            ' 1. If we're building the SD content, load existing PRG metadata
            If type = ShowRepository.eEntryType.DMXSDCard Then
                dmxsdprg = New clsdmxsdprg()
            End If

            ' 2. Load or initialize DMXSDEntry for each ILDA file
            Dim se As DMXSDEntry
            Dim shentries = ShowRepository.Current.GetGroup(type, "")
            ' SDEntries stays empty here because both BuildSDEntries overloads clear it first.
            If shentries Is Nothing Then Exit Sub
            For Each entry As ShowRepository.ShowEntry In shentries
                Dim frames As Integer

                ' Attempt to determine frame count safely
                Try
                    Using ildaIn As clsILDA = New clsILDA(entry.FullPath)
                        frames = ildaIn.FrameCount
                    End Using  ' Automatically disposes ildaIn
                Catch
                    ' Here an unreadable file counts as one frame. Ready opens each file again
                    ' and reports it as invalid.
                    frames = 1 ' Fallback to single-frame if invalid or unreadable
                End Try

                ' Use cached PRG metadata if available, otherwise initialize
                If type = ShowRepository.eEntryType.DMXSDCard AndAlso dmxsdprg IsNot Nothing AndAlso dmxsdprg.EntryExists(entry.File) Then
                    ' The saved entry is reused for this file name, but FrameCount,
                    ' SourcePath, ILDATarget and DMXString are overwritten below. Only the
                    ' scan and frame speeds carry over.
                    se = dmxsdprg.Entry(entry.File)
                Else
                    se = New DMXSDEntry With {
            .ScanSpeed = 30,
            .FrameSpeed = 30
        }
                End If

                ' Set dynamic values for custom fields in DMXSDEntry
                se.FrameCount = frames
                se.SourcePath = entry.FullPath  ' Necessary metadata for build/replication
                ' Construct or reset the ILDATarget reference
                se.ILDATarget = New clsILDA.ILDATarget With {
        .ILDAFile = entry.EntityName,
        .ILDAType = clsILDA.ILDATarget.eILDAType.SDCard
    }
                ' The group's total entry count is passed, which is the same figure Build_SD
                ' divides 256 by.
                se.DMXString = dmxstring(entry.FullPath, shentries.Count)

                ' Register the entry if not already present
                If Not SDEntries.ContainsKey(se.ILDATarget.ILDAFile) Then
                    ' SDEntries ignores case, so a later file whose name differs only in case
                    ' is dropped and the first one kept.
                    SDEntries.Add(se.ILDATarget.ILDAFile, se)
                End If

            Next

        End Sub
        Public Function Ready(ByRef errorMessage As String) As Boolean

            Dim issues As New List(Of String)

            ' 1. Ensure SDEntries is loaded and contains at least one ILDA file
            If SDEntries Is Nothing OrElse SDEntries.Count = 0 Then
                issues.Add("• No ILDA entries available to build.")
            End If

            ' 2. Ensure entry count doesn't exceed the hardware limit
            If SDEntries IsNot Nothing AndAlso SDEntries.Count > MAXFILESPERSD Then
                issues.Add($"• Entry count ({SDEntries.Count}) exceeds maximum supported ({MAXFILESPERSD}).")
            End If

            ' 3. Check each ILDA entry for existence, format, and naming constraints
            If SDEntries IsNot Nothing AndAlso SDEntries.Count > 0 Then
                For Each entry As DMXSDEntry In SDEntries.Values
                    ' Ensure source file path exists
                    If String.IsNullOrWhiteSpace(entry.SourcePath) OrElse Not IO.File.Exists(entry.SourcePath) Then
                        issues.Add($"• File missing: '{entry.ILDATarget.ILDAFile}'")
                        Continue For
                    End If

                    ' Validate filename length (8.3 compliance)
                    Dim ildafile = IO.Path.GetFileName(entry.SourcePath)
                    If ildafile.Length > 12 Then
                        issues.Add($"• Filename exceeds 12 characters (8.3 limit): '{ildafile}'")
                    End If

                    ' Validate ILDA file format and frame count
                    Try
                        Using ildaIn As clsILDA = New clsILDA(entry.SourcePath)
                            If Not ildaIn.IsValid Then
                                issues.Add($"• Corrupt/Invalid ILDA format: '{ildafile}'")
                            ElseIf ildaIn.FrameCount <> 1 Then
                                issues.Add($"• Only single-frame ILDA is supported on SD ({ildaIn.FrameCount} frames): '{ildafile}'")
                            End If
                        End Using
                    Catch ex As Exception
                        issues.Add($"• Unreadable ILDA file '{ildafile}': {ex.Message}")
                    End Try
                Next
            End If

            ' Compile final message if issues were detected
            If issues.Count > 0 Then
                errorMessage = "Configuration validation failed with the following issues:" & vbCrLf & vbCrLf &
                           String.Join(vbCrLf, issues)
                Return False
            Else
                errorMessage = String.Empty
                Return True
            End If
        End Function


        Private Sub Remove()
            MsgBox("it Is now ok To remove USB/SD card", vbApplicationModal + vbOKOnly, "jalmeLor")
        End Sub
        ''' <summary>
        ''' Scans connected removable drives for a volume labeled REQUIRED_SD_LABEL.
        ''' If exactly one is found, it's selected automatically. If multiple are found and
        ''' allowPrompt is True, user selection is prompted. Otherwise returns False.
        ''' </summary>
        ''' <param name="allowPrompt">Whether to allow UI selection dialog on multiple matches.</param>
        ''' <returns>True if an SD card was identified (and selected), False if none or cancelled.</returns>
        Public Function SDAvail(Optional allowPrompt As Boolean = True) As Boolean
            ' Both values are cleared first, so a failed scan leaves no earlier drive selected
            ' for CopySD.
            _sdletter = ""
            _sdlabel = ""

            Dim targetlabel As String = REQUIRED_SD_LABEL
            Dim matchingDrives As New List(Of IO.DriveInfo)

            Build_Progress(0, "Scanning PC for SD card...", True)

            Dim drives = IO.DriveInfo.GetDrives()
            ' Each drive adds 100 \ drive count to progress; 6 drives add 16 each.
            Dim driveShare As Integer = If(drives.Length > 0, 100 \ drives.Length, 10)

            For Each drive As IO.DriveInfo In drives
                Build_Progress(driveShare, $"Checking drive {drive.Name}...")
                ' Reading IsReady or VolumeLabel can throw for drives that disappear or deny
                ' access. Such drives are skipped.
                Try
                    If drive.DriveType = IO.DriveType.Removable AndAlso drive.IsReady Then
                        If drive.VolumeLabel.Equals(targetlabel, StringComparison.OrdinalIgnoreCase) Then
                            matchingDrives.Add(drive)
                        End If
                    End If
                Catch ex As Exception
                    ' Silently skip drives we can't inspect
                End Try
            Next

            If matchingDrives.Count = 1 Then
                _sdletter = matchingDrives(0).Name
                _sdlabel = matchingDrives(0).VolumeLabel
                Build_Progress(100, $"Found '{targetlabel}' on {_sdletter}")
                Return True
            ElseIf matchingDrives.Count > 1 AndAlso allowPrompt Then
                Dim options As New List(Of String)()
                For Each d In matchingDrives
                    options.Add($"{d.Name} ({d.VolumeLabel})")
                Next

                Dim selected = PromptForSelection(options, "Select Target SD Card", $"Multiple '{targetlabel}' SD Cards Found:", Nothing, "")
                If Not String.IsNullOrEmpty(selected) Then
                    ' Options look like "E:\ (RGBLASER)". Drive root names contain no space,
                    ' so the first token is the root.
                    Dim parts = selected.Split(" "c)
                    If parts.Length > 0 Then
                        _sdletter = parts(0)
                        _sdlabel = targetlabel
                        Build_Progress(100, $"Selected '{targetlabel}' on {_sdletter}")
                        Return True
                    End If
                End If
            End If

            Build_Progress(100, $"No SD card labeled '{targetlabel}' found.")
            Return False
        End Function
        Public Function SelectILDA() As DMXSDEntry
            SelectILDA = Nothing

            Dim ildanames As New List(Of String)
            Dim prgname As String
            For Each ilda As KeyValuePair(Of String, DMXSDEntry) In SDEntries
                ' PRG files are named with the zzz prefix, so they are kept out of the ILDA
                ' choices.
                If ilda.Key.StartsWith(PRGPREFIX, StringComparison.OrdinalIgnoreCase) Then Continue For
                ildanames.Add(ilda.Key)
            Next
            prgname = PromptForSelection(ildanames, "Select SDCard ILDA File", "Available ILDA:", Nothing, "")
            ' Returns Nothing when the prompt is cancelled.
            If Not (String.IsNullOrEmpty(prgname)) Then Return Entry(prgname)

        End Function
        ''' <summary>
        ''' foldind 7 writes "zzz007.prg" and replaces any existing file of that name. The list
        ''' is cleared afterwards, which starts the caller's next folder with an empty list. An
        ''' empty list writes nothing.
        ''' </summary>
        Private Sub WritePRGFile(ByVal foldind As Integer, ByVal path As String, ByRef contents As List(Of String))
            If contents.Count <= 0 Then Exit Sub

            Dim prgfile As String = PRGPREFIX + foldind.ToString("000") + PRGSUFFIX

            Using Writer As System.IO.StreamWriter = New System.IO.StreamWriter(path + "\" + prgfile)
                For Each line As String In contents
                    Writer.WriteLine(line)
                Next
            End Using

            contents.Clear()

        End Sub
        ''' <summary>
        ''' Uses the Windows shell's numeric-aware comparison from shlwapi; elsewhere the same order
        ''' is made here: runs of digits compare as numbers, the rest ignoring case.
        ''' </summary>
        Public Class LogicalStringComparer
            Implements IComparer, IComparer(Of String)

            <Runtime.InteropServices.DllImport("shlwapi.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
            Private Shared Function StrCmpLogicalW(ByVal x As String, ByVal y As String) As Integer
            End Function

            Private Function Compare1(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

                Return Compare(CStr(x), CStr(y))

            End Function

            Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare

                If WinEnviron.isWindows() Then Return StrCmpLogicalW(x, y)
                Dim xs() As String = Text.RegularExpressions.Regex.Split(If(x, ""), "(\d+)")
                Dim ys() As String = Text.RegularExpressions.Regex.Split(If(y, ""), "(\d+)")
                For i As Integer = 0 To Math.Min(xs.Length, ys.Length) - 1
                    ' Split keeps the digit runs at the odd indexes.
                    Dim c As Integer = If(i Mod 2 = 1, Double.Parse(xs(i)).CompareTo(Double.Parse(ys(i))), String.Compare(xs(i), ys(i), StringComparison.OrdinalIgnoreCase))
                    If c <> 0 Then Return c
                Next
                Return xs.Length.CompareTo(ys.Length)

            End Function

        End Class

        ''' <summary>
        ''' Controls the LASER SD Mux to temporarily grant the PC access to upload ILDA files,
        ''' and then switches the SD back to the laser for showtime.
        ''' </summary>
        Public Class LaserMuxController
            ' Path to the sdwire CLI tool on the PC
            Private Const MuxCliPath As String = "C:\Tools\sdwire.exe"

            ' Drive letter assigned when the host PC has access
            Private Const LaserDriveLetter As String = "E:\"

            ''' <summary>
            ''' Safely ejects a drive from Windows using PowerShell
            ''' </summary>
            Private Sub EjectDrive(ByVal driveLetter As String)
                ' Strip the colon for PowerShell compatibility
                Dim driveLetterNoColon As String = driveLetter.Replace("\", "").Replace(":", "")
                ' "E:\" is reduced to "E" and rebuilt as "E:" for ParseName.
                Dim psCmd As String = $"(New-Object -comObject Shell.Application).Namespace(17).ParseName('{driveLetterNoColon}:').InvokeVerb('Eject')"

                Dim psi = New ProcessStartInfo("powershell", "-Command " & psCmd)
                psi.CreateNoWindow = True
                psi.UseShellExecute = False

                ' Waits for PowerShell to finish, so the eject request has completed before
                ' the caller's pause and switch.
                Using proc = Process.Start(psi)
                    proc.WaitForExit()
                End Using
            End Sub

            ''' <summary>
            ''' Runs a Mux SD command using sdwire.exe with the specified arguments
            ''' </summary>
            Private Sub RunMuxCommand(ByVal arguments As String)
                Dim psi As New ProcessStartInfo()
                psi.FileName = MuxCliPath
                psi.Arguments = arguments
                psi.UseShellExecute = False
                psi.CreateNoWindow = True
                psi.RedirectStandardOutput = True

                Using proc As Process = Process.Start(psi)
                    proc.WaitForExit()
                End Using
            End Sub

            ''' <summary>
            ''' Full workflow to upload a file to the SD card via the Mux and eject it
            ''' </summary>
            ''' <param name="ildFilePath">Local ILDA file to copy to the SD card</param>
            Public Sub UploadIldaFilesToLaser(ByVal ildFilePath As String)
                ' The order matters. The host must own the card before copying, and the drive
                ' must be ejected so its writes are flushed before the card is switched back
                ' to the laser. Any exception ends the sequence at the step where it occurred.
                Try
                    ' 1. Switch the Mux to give the PC control of the SD card
                    Console.WriteLine("Switching SD Card to PC...")
                    RunMuxCommand("switch host")

                    ' 2. Wait for the drive to mount
                    If Not WaitForDrive(LaserDriveLetter, 10) Then
                        Throw New Exception("Timed out waiting for SD card drive to mount.")
                    End If

                    ' 3. Copy the ILDA file
                    Console.WriteLine("Writing ILDA file...")
                    ' Every upload writes the same name, SHOW.ILD, replacing the previous
                    ' file.
                    Dim targetPath As String = IO.Path.Combine(LaserDriveLetter, "SHOW.ILD")
                    IO.File.Copy(ildFilePath, targetPath, overwrite:=True)

                    ' 4. Eject the drive to flush changes
                    Console.WriteLine("Flushing and ejecting drive...")
                    EjectDrive(LaserDriveLetter)
                    System.Threading.Thread.Sleep(1000) ' Give some breathing room

                    ' 5. Switch the Mux back to give the laser access
                    Console.WriteLine("Switching SD Card to Laser...")
                    RunMuxCommand("switch dut")

                    Console.WriteLine("Success! Laser can now play the new ILDA file.")
                Catch ex As Exception
                    Try
                        RunMuxCommand("switch dut")
                    Catch
                    End Try
                    Throw
                End Try
            End Sub

            ''' <summary>
            ''' Polls for the target drive letter until it appears or times out
            ''' </summary>
            Private Function WaitForDrive(ByVal driveLetter As String, ByVal timeoutSeconds As Integer) As Boolean
                ' driveLetter must match DriveInfo.Name, which includes the trailing backslash
                ' ("E:\"). With a 10-second timeout and a poll every half second, the drive is
                ' checked about 20 times.
                Dim timer = Stopwatch.StartNew()

                While timer.Elapsed.TotalSeconds < timeoutSeconds
                    For Each drive As IO.DriveInfo In IO.DriveInfo.GetDrives()
                        If drive.Name.Equals(driveLetter, StringComparison.OrdinalIgnoreCase) AndAlso drive.IsReady Then
                            ' Drive is ready
                            Return True
                        End If
                    Next

                    System.Threading.Thread.Sleep(500) ' Poll every half second
                End While

                Return False
            End Function
        End Class
    End Class


    ''' <summary>
    ''' Each DMXRepository constructor replaces this value, so the instance built last is the
    ''' one Current returns.
    ''' </summary>
    Private Shared _current As DMXRepository
    Public Shared ReadOnly Property Current As DMXRepository
        Get
            Return _current
        End Get
    End Property
    Private _dmxconfigentry As ShowRepository.ShowEntry
    ''' <summary>
    ''' Cues are applied in order, so a later cue for the same device overwrites an earlier one.
    ''' Channels of devices that are not DMX-eligible keep their previous bytes.
    ''' </summary>
    Public Sub UpdateDMXBuffer(ByVal devicecues As ShowCues)
        'updates total dmx stack in proper channel orientation
        Dim device As Device

        For Each cue As ShowCue In devicecues
            device = ShowRepository.Current.GetDevice(cue.DeviceName, False)
            If device.DMXEligible Then
                'values are returned in cue that match the channel in the device
                Dim states() As Byte = DMXCue_Bytes(device, cue)
                'install values into proper channels within dmxbuffer
                UpdateDMXBuffer(states, device.DeviceAddress - 1)
            End If

        Next

    End Sub
    ''' <summary>
    ''' saddr is 0-based. A device at address 17 with 6 channels fills DMXBuffer(16) to
    ''' DMXBuffer(21). Channels past the 512th are not copied.
    ''' </summary>
    Private Sub UpdateDMXBuffer(ByVal channels() As Byte, ByVal saddr As Integer)

        ' copy channel assignments into master update
        Array.Copy(channels, 0, DMXBuffer, saddr, Math.Min(channels.Length, DMXBuffer.Length - saddr))

    End Sub
    ''' <summary>
    ''' Source order for an SD cue: the SD entry named by ILDA, then the stored cue file, then
    ''' the cue's own DMXString. A plain DMX cue uses its cue file, then its own string. The
    ''' result is always normalised to exactly one value per device channel.
    ''' </summary>
    Private Function DMXCue_String(ByVal device As Device, ByVal devicecue As ShowCue) As String
        ' returns dmx string for device cue
        ' must pass DMXstring assigned to sdentry,  otherwise operation fails
        ' adjusts length to match channel count of device

        ' default to empty
        DMXCue_String = String.Empty

        ' check if the cue is a DMXSDCue
        Dim dmxsdcue As DMXSDCue = TryCast(devicecue, DMXSDCue)
        If dmxsdcue IsNot Nothing Then

            If Not String.IsNullOrEmpty(dmxsdcue.ILDA) AndAlso
               dmxsd.EntryExists(dmxsdcue.ILDA) Then
                DMXCue_String = dmxsd.Entry(dmxsdcue.ILDA).DMXString

            ElseIf Not String.IsNullOrEmpty(dmxsdcue.CueFile) AndAlso
                   ShowRepository.Current.ExistsDMXCueEntry(device.EntityName, dmxsdcue.CueFile) Then
                DMXCue_String = ShowRepository.Current.GetDMXSDCue(device.EntityName, dmxsdcue.CueFile).DMXString

            ElseIf Not String.IsNullOrEmpty(dmxsdcue.DMXString) Then
                DMXCue_String = dmxsdcue.DMXString

            End If

        Else
            Dim dmxcue As DMXCue = TryCast(devicecue, DMXCue)
            If dmxcue IsNot Nothing Then
                If Not String.IsNullOrEmpty(dmxcue.CueFile) AndAlso
                   ShowRepository.Current.ExistsDMXCueEntry(device.EntityName, dmxcue.CueFile) Then
                    DMXCue_String = ShowRepository.Current.GetDMXCue(device.EntityName, dmxcue.CueFile).DMXString

                ElseIf Not String.IsNullOrEmpty(dmxcue.DMXString) Then
                    DMXCue_String = dmxcue.DMXString

                End If
            End If
        End If

        If DMXCue_String Is Nothing Then DMXCue_String = String.Empty

        ' validate each value in the string is numeric and in range 0-255
        If DMXCue_String <> String.Empty Then
            Dim states() As String = Split(DMXCue_String.TrimEnd(","c), ",")
            For s As Integer = 0 To states.Length - 1
                ' An empty field, as in "1,,3", fails IsNumeric. One bad or out-of-range value
                ' blanks the whole string, and the device then gets all zeros.
                If Not IsNumeric(states(s)) OrElse CInt(states(s)) < 0 OrElse CInt(states(s)) > 255 Then

                    DMXCue_String = String.Empty
                    Exit For

                End If
            Next
        End If

        ' Ensure correct channel count, zero-filling or stripping as necessary

        ' Right trim for commas
        DMXCue_String = DMXCue_String.TrimEnd(","c)

        ' Split or create empty array, prevent nulls
        Dim values() As String = If(String.IsNullOrEmpty(DMXCue_String),
                                Array.Empty(Of String)(),
                                Split(DMXCue_String, ",")
                               )

        ' normalize channels into target DMXCue_String
        ' Reconstruct the normalized string
        DMXCue_String = String.Empty
        ' Pads with "0" or truncates to the channel count. For 4 channels, "255,128," becomes
        ' "255,128,0,0", and a 6-value string keeps only its first 4 values.
        For chanIndex As Integer = 0 To device.Channels.Count - 1
            Dim value As String = If(chanIndex < values.Length, values(chanIndex), "0")
            DMXCue_String &= value
            If chanIndex < device.Channels.Count - 1 Then DMXCue_String &= ","
        Next

    End Function


End Class
