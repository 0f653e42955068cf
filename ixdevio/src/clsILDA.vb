' Loads laser frame data from ILDA binary files or from this class's own CSV exports, keeps it as
' frames of points plus header metadata, and can preview, analyse, optimize and write it back. The
' path constructor fills _FileData, _Header and the load report through ReadIldaFile or
' ReadCsvFile, and everything else reads that shared state, so a parameterless instance must have
' its fields filled (as SaveSubsetIlda does) before use. Analyze runs IldaAnalyzer over all
' frames; the analyzer in turn runs IldaOptimizer on a clone of the densest frame to tune its
' suggestions, and may copy them into a Helios settings object. Optimize replaces each non-palette
' frame in place with the IldaOptimizer output, and SaveIlda, SaveSubsetIlda and SaveAsCSV
' serialise the current frames, so their output reflects any optimization done before the call.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Frames, palettes and the last header parsed live in private fields that every public member
''' reads. The order of use is: construct with a path (which reads the file), then query, draw,
''' analyse or optimize, then save. Nested types hold the file model (IldaPoint, ILDAFrame,
''' IldaFileData), the settings (Helios, IldaSetting, IldaDefaultSettings) and the processing passes
''' (IldaAnalyzer, IldaOptimizer, RamerDouglasPeucker).
''' </summary>
Public Class clsILDA
    Inherits lorvitroBase
    Implements IDisposable

    ''' <summary>
    ''' Compared against the first four bytes of every header on read (IldaHeader.IsMagic). On save
    ''' it is written as four ASCII bytes at the start of every header, including the terminating
    ''' one.
    ''' </summary>
    Public Const ILDA_MAGIC_NUMBER As String = "ILDA"

    ''' <summary>
    ''' Set only by Analyze and replaced on each call, so Analyzer_Report and SaveAnalysisReport
    ''' show the latest analysis. Both check for Nothing because no analysis may have run yet.
    ''' </summary>
    Private _Analyzer As IldaAnalyzer
    ''' <summary>
    ''' Holds the bitmap from the most recent Bitmap indexer call. Each call creates a new one and
    ''' drops this reference to the old one, so Dispose only disposes the latest.
    ''' </summary>
    Private _bitmap As Bitmap
    ''' <summary>
    ''' Path of the loaded file; report file names are derived from it. SaveIlda replaces it with
    ''' the path it wrote, so later saves and reports follow the new file.
    ''' </summary>
    Private _file As String
    ''' <summary>
    ''' Nothing until ReadIldaFile or ReadCsvFile runs; both replace it with a fresh instance even
    ''' when reading fails. Frame, Info, Analyze, Optimize and SaveAsCSV use it without a Nothing
    ''' check, so they need an instance that has loaded a file.
    ''' </summary>
    Private _FileData As IldaFileData
    ''' <summary>
    ''' ReadIldaFile assigns every header it parses here, so after loading this holds the last
    ''' header in the file. When the file ends with a zero-record terminating header, CompanyName,
    ''' FrameOrObjectName and ScannerHead therefore show that header's values. ReadCsvFile leaves a
    ''' default header whose names are Nothing.
    ''' </summary>
    Private _Header As IldaHeader
    Private _info As IldaInfo
    Private _Optimizer As IldaOptimizer
    ''' <summary>
    ''' Created only by the path constructor, before the read that logs into it. The parameterless
    ''' constructor leaves it Nothing, and SaveLoadReport handles that by writing a placeholder.
    ''' </summary>
    Private _Report As lorvitroMessages
    ''' <summary>
    ''' Frame number and total from the most recent zero-record header seen while reading. SaveIlda
    ''' copies them into the terminating header it writes; a total of 0 makes it fall back to the
    ''' actual frame count.
    ''' </summary>
    Private _nullHeaderFrameNum As UShort = 0
    Private _nullHeaderTotalFrames As UShort = 0
    Private disposedValue As Boolean

    ''' <summary>
    ''' Returns exactly length bytes. The text is padded on the right with spaces, Nothing becomes
    ''' all spaces, and ASCII encoding gives one byte per character (non-ASCII characters become
    ''' '?'). Example: ("ABC", 8) gives 41 42 43 20 20 20 20 20. Used for the two 8-byte name fields
    ''' of every header SaveIlda writes.
    ''' </summary>
    Private Shared Function PadFixedString(input As String, length As Integer) As Byte()
        Dim padded As String = If(input, "").PadRight(length, " "c)
        If padded.Length > length Then
            padded = padded.Substring(0, length)
        End If
        Return Encoding.ASCII.GetBytes(padded)
    End Function

    ''' <summary>
    ''' ILDA stores integers big-endian. BitConverter returns bytes in machine order, so on a
    ''' little-endian machine reversing them yields big-endian output: -2 gives FE FF and is written
    ''' as FF FE, and 0x1234 gives 34 12 and is written as 12 34. The two helpers below do the same
    ''' for 16-bit and 32-bit unsigned values.
    ''' </summary>
    Private Shared Sub WriteInt16BE(writer As BinaryWriter, val As Short)
        Dim bytes As Byte() = BitConverter.GetBytes(val)
        Array.Reverse(bytes)
        writer.Write(bytes)
    End Sub

    Private Shared Sub WriteUInt16BE(writer As BinaryWriter, val As UShort)
        Dim bytes As Byte() = BitConverter.GetBytes(val)
        Array.Reverse(bytes)
        writer.Write(bytes)
    End Sub

    ''' <summary>
    ''' Used for the 4-byte format field: format 5 is written as 00 00 00 05, which ReadIldaFile
    ''' reads back as the UInt32 value 5.
    ''' </summary>
    Private Shared Sub WriteUInt32BE(writer As BinaryWriter, val As UInteger)
        Dim bytes As Byte() = BitConverter.GetBytes(val)
        Array.Reverse(bytes)
        writer.Write(bytes)
    End Sub

    ''' <summary>
    ''' The setter keeps at most 8 characters, the width of the field PadFixedString writes, and
    ''' stores Nothing as an empty string. The getter returns Nothing while _Header is still a
    ''' default structure, as after the parameterless constructor before a name is set.
    ''' </summary>
    Public Property CompanyName As String
        Get
            Return _Header.CompanyName
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.Length > 8 Then
                value = value.Substring(0, 8)
            End If
            _Header.CompanyName = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Same 8-character truncation and Nothing handling as CompanyName. The value is written into
    ''' every frame header on save.
    ''' </summary>
    Public Property FrameOrObjectName As String
        Get
            Return _Header.FrameOrObjectName
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.Length > 8 Then
                value = value.Substring(0, 8)
            End If
            _Header.FrameOrObjectName = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Written as the single scanner-head byte of every frame header on save; the terminating
    ''' header always gets 0 instead.
    ''' </summary>
    Public Property ScannerHead As Byte
        Get
            Return _Header.ScannerHead
        End Get
        Set(value As Byte)
            _Header.ScannerHead = value
        End Set
    End Property

    ''' <summary>
    ''' Empty strings and Nothing mean "leave unchanged", so this method cannot clear a name; set
    ''' the property to "" for that. A nullable byte is used for the scanner head so that 0 can
    ''' still be set explicitly. Values go through the property setters and are truncated to 8
    ''' characters there.
    ''' </summary>
    Public Sub UpdateMetadata(Optional newCompanyName As String = "", Optional frameName As String = "", Optional newScannerHead As Byte? = Nothing)
        If Not String.IsNullOrEmpty(newCompanyName) Then
            CompanyName = newCompanyName
        End If
        If Not String.IsNullOrEmpty(frameName) Then
            FrameOrObjectName = frameName
        End If
        If newScannerHead.HasValue Then
            ScannerHead = newScannerHead.Value
        End If
    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only _bitmap is released here; frames, palettes and reports are managed objects left to the
    ''' garbage collector. Calling Dispose again does nothing because disposedValue is already True.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing AndAlso _bitmap IsNot Nothing Then
                _bitmap.Dispose()
                _bitmap = Nothing
            End If
            disposedValue = True
        End If
    End Sub

    ' Angle at p1 between the incoming and outgoing vectors, in degrees
    Private Shared Function CalculateAngleDegrees(p0 As IldaPoint, p1 As IldaPoint, p2 As IldaPoint) As Double
        ' This is the interior angle between the vectors from p1 back to p0 and on to p2: a
        ' straight run gives 180, a right-angle turn 90 and a full reversal 0. Example: (0,0),
        ' (10,0), (10,10) gives 90. Zero-length vectors return 180.
        Dim result As Double
        ' Only X and Y enter the angle and Z is ignored, whereas Distance below uses all three
        ' axes. Subtracting in Double avoids Short overflow for differences such as 32767 -
        ' (-32768).
        Dim inX As Double = CDbl(p0.X) - CDbl(p1.X)
        Dim inY As Double = CDbl(p0.Y) - CDbl(p1.Y)
        Dim outX As Double = CDbl(p2.X) - CDbl(p1.X)
        Dim outY As Double = CDbl(p2.Y) - CDbl(p1.Y)
        Dim inLength As Double = Math.Sqrt(inX * inX + inY * inY)
        Dim outLength As Double = Math.Sqrt(outX * outX + outY * outY)
        If inLength < Double.Epsilon OrElse outLength < Double.Epsilon Then
            result = 180.0
        Else
            Dim cosTheta As Double = (inX * outX + inY * outY) / (inLength * outLength)
            ' Rounding can push the ratio slightly past ±1 for nearly straight or fully reversed
            ' runs, and Math.Acos returns NaN outside that range, so the value is clamped first.
            cosTheta = Math.Max(-1.0, Math.Min(1.0, cosTheta))
            result = Math.Acos(cosTheta) * (180.0 / Math.PI)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Full 3D Euclidean distance, used by AnalyzeFrame for long-jump detection and vector-length
    ''' statistics; for example, (0,0,0) to (3,4,12) gives 13. The optimizer and RDP classes have
    ''' their own 2D versions.
    ''' </summary>
    Private Shared Function Distance(p1 As IldaPoint, p2 As IldaPoint) As Double
        Dim dx As Double = CDbl(p1.X) - CDbl(p2.X)
        Dim dy As Double = CDbl(p1.Y) - CDbl(p2.Y)
        Dim dz As Double = CDbl(p1.Z) - CDbl(p2.Z)
        Return Math.Sqrt(dx * dx + dy * dy + dz * dz)
    End Function

    ''' <summary>
    ''' Leaves every field at its default: no file, no data and no load report, so IsValid is False
    ''' and FrameCount is 0. SaveSubsetIlda uses this constructor and then sets _file, the metadata
    ''' and _FileData directly before saving.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The load report is created first because ReadIldaFile writes to it. A missing path triggers
    ''' a file prompt; a non-empty missing path is first reported in a modal message box, while an
    ''' empty path goes straight to the prompt. The file extension then selects the reader,
    ''' case-insensitively. Any other extension loads nothing, so _FileData stays Nothing and
    ''' IsValid is False.
    ''' </summary>
    Public Sub New(ildaPath As String)
        _Report = New lorvitroMessages("<LoadReport>") With {.MaxSize = 10000}
        If Not File.Exists(ildaPath) Then
            If ildaPath <> "" Then
                MsgBox("ILDA " & ildaPath & vbCrLf & "does Not exist, please Select one", MsgBoxStyle.ApplicationModal, "MusicShow")
            End If
            ildaPath = modHelpers.PromptForFile(ShowRepository.MUSICSHOWILDASINGLE, "*.ild", "Select ILDA File", "Select a file:", Nothing)
        End If
        _file = ildaPath
        ' Per-record logging is switched on, so every header field and every decoded point is
        ' written to the load report.
        If _file.EndsWith(".ild", StringComparison.OrdinalIgnoreCase) Then
            ReadIldaFile(True)
        End If
        If _file.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
            ' CSV rows are grouped into rebuilt frames of 40 accepted points each.
            ReadCsvFile(40)
        End If
    End Sub

    ''' <summary>
    ''' True once any frame exists. Palette sections are stored as format-2 frames too, so a file
    ''' containing only a palette still counts as valid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return _FileData IsNot Nothing AndAlso _FileData.Frames.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty list before Analyze has run. Otherwise it returns one formatted line per
    ''' message in the analyzer report, in stored order.
    ''' </summary>
    Public ReadOnly Property Analyzer_Report As List(Of String)
        Get
            Dim lines As New List(Of String)
            If _Analyzer IsNot Nothing AndAlso _Analyzer.Report IsNot Nothing Then
                For Each msg As lorvitroMessages.lorvitroMessage In _Analyzer.Report
                    lines.Add(msg.ToFormat(lorvitroMessages.lorvitroMessage.ePresentationFormat.pfMessage, 0))
                Next
            End If
            Return lines
        End Get
    End Property

    ''' <summary>
    ''' Redraws the frame into a new 250 x 250 bitmap on every read; an index outside the frame
    ''' list, or no loaded data, returns Nothing. Drawing maps larger Y values further down the
    ''' image, so rotate = True mirrors the image vertically (RotateNoneFlipY) to put positive Y at
    ''' the top. The returned object is the one kept in _bitmap.
    ''' </summary>
    Default Public ReadOnly Property Bitmap(ptr As Integer, rotate As Boolean) As Bitmap
        Get
            If _FileData IsNot Nothing AndAlso ptr >= 0 AndAlso ptr < _FileData.Frames.Count Then
                Dim drawFrame As ILDAFrame = _FileData.Frames(ptr)
                Bitmap_Draw(drawFrame)
                If rotate Then
                    _bitmap.RotateFlip(RotateFlipType.RotateNoneFlipY)
                End If
                Return _bitmap
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Shadows, not Overrides: code holding this instance as lorvitroBase gets the base Status
    ''' instead. The same holds for the other Status properties declared with Shadows.
    ''' </summary>
    Public Shadows ReadOnly Property Status As lorvitroMessages
        Get
            ' Combines the file info, the frame and palette summary and the header summary, then
            ' adds the three metadata values. With nothing loaded only a single message is stored,
            ' because Info reads _FileData without a check.
            Dim msgs As lorvitroMessages = StatusMessages("Status")
            If _FileData IsNot Nothing Then
                msgs.Chain(Info.Status)
                msgs.Chain(_FileData.Status)
                msgs.Chain(_Header.Status)
                msgs.StoreSep("companyName: " & _Header.CompanyName)
                msgs.StoreSep("frameOrObjectName: " & _Header.FrameOrObjectName)
                msgs.StoreSep("scannerHead: " & _Header.ScannerHead.ToString)
            Else
                msgs.Store("File data Is null. No frames Or points available.")
            End If
            Return msgs
        End Get
    End Property

    Public ReadOnly Property FilePath As String
        Get
            Return _file
        End Get
    End Property

    ''' <summary>
    ''' No range or Nothing check is made. An index outside 0 to FrameCount - 1 throws from List,
    ''' and an instance with no loaded data throws NullReferenceException. The frame is returned by
    ''' reference, so changes to it change the loaded data.
    ''' </summary>
    Public ReadOnly Property Frame(ptr As Integer) As ILDAFrame
        Get
            Return _FileData.Frames(ptr)
        End Get
    End Property

    Public ReadOnly Property FrameCount As Integer
        Get
            If _FileData IsNot Nothing Then
                Return _FileData.Frames.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, so adding, removing or replacing frames through it changes what is
    ''' drawn, analysed and saved. With no data loaded a new empty list is returned each time, and
    ''' changes made to it are not kept.
    ''' </summary>
    Public ReadOnly Property Frames As List(Of ILDAFrame)
        Get
            If _FileData IsNot Nothing Then
                Return _FileData.Frames
            Else
                Return New List(Of ILDAFrame)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Built fresh on each read. Type is etMulti for more than one frame and etSingle otherwise,
    ''' with palette frames counted. It needs loaded data, since _FileData is used without a check.
    ''' </summary>
    Public ReadOnly Property Info As IldaInfo
        Get
            Dim result As New IldaInfo
            With result
                .FrameCount = _FileData.Frames.Count
                If .FrameCount > 1 Then
                    .Type = eType.etMulti
                Else
                    .Type = eType.etSingle
                End If
                .File = _file
            End With
            Return result
        End Get
    End Property

    ''' <summary>
    ''' A new IldaAnalyzer replaces any earlier one. The corner-angle and long-jump thresholds come
    ''' from IldaDefaultSettings, not from config. config is marked Analyzed whatever the mode, but
    ''' its tuning values change only when mode includes amApply.
    ''' </summary>
    Public Sub Analyze(mode As AnalysisMode, ByRef config As Helios)
        _Analyzer = New IldaAnalyzer()
        _Analyzer.Analyze(_FileData.Frames, mode, config, IldaDefaultSettings.AnalysisSharpCornerThresholdDegrees.DefaultValue, IldaDefaultSettings.LongJumpThreshold.DefaultValue)
        config.Analyzed = True
    End Sub

    ''' <summary>
    ''' The Using block disposes the Graphics before returning, while the bitmap itself stays in
    ''' _bitmap for the caller.
    ''' </summary>
    Private Sub Bitmap_Draw(drawFrame As ILDAFrame)
        _bitmap = New Bitmap(250, 250)
        Using g As Graphics = Graphics.FromImage(_bitmap)
            Bitmap_DrawFrame(drawFrame, g, New Rectangle(Point.Empty, _bitmap.Size))
        End Using
    End Sub

    ''' <summary>
    ''' Maps the signed 16-bit range onto the area, since coordinate / 32767 / 2 + 0.5 runs from
    ''' about 0 to 1. Example on a 250-pixel area: X = 0 gives 125, X = 16384 gives about 187.50,
    ''' which CInt rounds to 188, and X = -32767 gives 0. The background is cleared to black first,
    ''' so only drawn lines show.
    ''' </summary>
    Private Sub Bitmap_DrawFrame(drawFrame As ILDAFrame, canvas As Graphics, area As Rectangle)
        canvas.Clear(Color.Black)
        ' Point.Empty serves as the "no previous point" marker, so no line is drawn to the first
        ' point. A point that lands exactly on pixel (0,0) is also treated as having no
        ' predecessor.
        Dim lastPoint As Point = Point.Empty
        Dim linePen As Pen = Nothing
        For Each pt As IldaPoint In drawFrame.Points
            Dim px As Integer = CInt(area.Width * (pt.X / 32767.0 / 2.0 + 0.5))
            Dim py As Integer = CInt(area.Height * (pt.Y / 32767.0 / 2.0 + 0.5))
            Dim screenPoint As New Point(area.X + px, area.Y + py)
            ' A line goes to each visible point from wherever the previous point was, blanked or
            ' not, in the destination point's color. Blanked points draw nothing but still move
            ' lastPoint.
            If Not pt.IsBlanking AndAlso lastPoint <> Point.Empty Then
                If linePen IsNot Nothing Then
                    linePen.Dispose()
                End If
                ' Each line gets a new Pen built from the point's palette index. The previous pen
                ' is disposed first and the last one after the loop. The color comes only from
                ' ColorIndex via FullPaletteValues, so true-color points are drawn with their
                ' resolved index, not their stored RGB.
                linePen = pt.Pen(pt.ColorIndex)
                canvas.DrawLine(linePen, lastPoint, screenPoint)
            End If
            lastPoint = screenPoint
        Next
        If linePen IsNot Nothing Then
            linePen.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds one load-report line for a header field. It shows the file offset, the field name,
    ''' the byte count, the raw bytes in hex, the bytes as printable ASCII ('.' for codes outside 32
    ''' to 126), and the decoded value. Integer types also show hex, so bytes 01 2C give "300
    ''' (0x12C)". Byte is not in the list, so scanner head and reserved print in decimal only.
    ''' </summary>
    Private Function LogFileRecord(fieldName As String, startPos As Long, bytesRead As Byte(), value As Object) As String
        Dim hexText As String = BitConverter.ToString(bytesRead).Replace("-", " ")
        Dim charText As String = New String(bytesRead.Select(Function(b) If(b >= 32 AndAlso b <= 126, ChrW(b), "."c)).ToArray())
        Dim valueText As String
        If TypeOf value Is Short OrElse TypeOf value Is UShort OrElse TypeOf value Is Integer OrElse TypeOf value Is UInteger OrElse TypeOf value Is Long OrElse TypeOf value Is ULong Then
            valueText = String.Format("{0} (0x{1:X})", value, value)
        Else
            valueText = value.ToString()
        End If
        Return String.Format("[0x{0:X8}] Field: {1,-20} | Length: {2,-2} | Hex: {3,-24} | Chars: '{4,-8}' | Value: {5}", startPos, fieldName, bytesRead.Length.ToString(), hexText, charText, valueText)
    End Function

    ''' <summary>
    ''' One palette entry: offset, entry number, decimal channels and a six-digit hex form; for
    ''' example, R=255 G=128 B=0 shows 0xFF8000.
    ''' </summary>
    Private Function LogPaletteRecord(recordIndex As Integer, startPos As Long, c As Color) As String
        Return String.Format("[0x{0:X8}] Palette Color #{1}: R={2,-3} G={3,-3} B={4,-3} (0x{5:X2}{6:X2}{7:X2})", startPos, recordIndex.ToString(), c.R.ToString(), c.G.ToString(), c.B.ToString(), c.R, c.G, c.B)
    End Function

    ''' <summary>
    ''' Multi-line dump of one decoded point. The color name is looked up in FullPaletteNames by
    ''' ColorIndex, and indices past the end of that list are reported as out of range instead of
    ''' throwing. For true-color points the index shown is the one ResolveTrueColorToPaletteIndex
    ''' chose.
    ''' </summary>
    Private Function LogPointRecord(recordIndex As Integer, startPos As Long, p As IldaPoint) As String
        Dim sb As New StringBuilder()
        Dim colorName As String
        If p.ColorIndex >= 0 AndAlso p.ColorIndex < IldaFileData.FullPaletteNames.Count Then
            colorName = IldaFileData.FullPaletteNames(p.ColorIndex)
        Else
            colorName = "Index out of range"
        End If
        sb.AppendLine(String.Format("[0x{0:X8}] --- Point Record #{1} ---", startPos, recordIndex.ToString()))
        sb.AppendLine(String.Format("  ├─ X: {0,-6} (0x{1:X4})", p.X.ToString(), p.X))
        sb.AppendLine(String.Format("  ├─ Y: {0,-6} (0x{1:X4})", p.Y.ToString(), p.Y))
        sb.AppendLine(String.Format("  ├─ Z: {0,-6} (0x{1:X4})", p.Z.ToString(), p.Z))
        sb.AppendLine(String.Format("  ├─ Status: {0,-3} (0x{1:X2}) [Blanking={2}, Last={3}]", p.Status.ToString(), p.Status, p.IsBlanking.ToString(), p.IsLastPoint.ToString()))
        sb.AppendLine(String.Format("  └─ ColorIdx: {0,-3} (0x{1:X2}) [{2}]", p.ColorIndex.ToString(), p.ColorIndex, colorName))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Uses a fresh Helios, which holds the IldaDefaultSettings values: FPS 30 and 30000 PPS, so
    ''' FPS targeting aims at 1000 points per frame. Frames are replaced in the loaded list, so the
    ''' original points are gone unless the file is reloaded; palette frames are left as they are.
    ''' Needs loaded data.
    ''' </summary>
    Public Sub Optimize()
        _Optimizer = New IldaOptimizer()
        Dim defaults As New Helios()
        _Optimizer.Optimize(_FileData.Frames, defaults)
    End Sub

    ''' <summary>
    ''' Same as Optimize() but with caller-supplied settings. config itself is not modified, because
    ''' per-frame adjustments are made on a clone.
    ''' </summary>
    Public Sub Optimize(config As Helios)
        _Optimizer = New IldaOptimizer()
        _Optimizer.Optimize(_FileData.Frames, config)
    End Sub

    ''' <summary>
    ''' Reads the layout SaveAsCSV writes. Frames are rebuilt by count, not from the Frame column:
    ''' every pointsPerSegmentFrame accepted rows close a frame, and a shorter remainder forms the
    ''' last one. For example, with 40, 95 valid rows give frames of 40, 40 and 15 points. The
    ''' header row is required, and a missing file throws FileNotFoundException.
    ''' </summary>
    Private Sub ReadCsvFile(Optional pointsPerSegmentFrame As Integer = 40)
        Dim currentPoints As New List(Of IldaPoint)
        Dim formatCode As Byte = 0
        Dim numInvariant As CultureInfo = CultureInfo.InvariantCulture
        If Not File.Exists(_file) Then
            Throw New FileNotFoundException($"CSV file not found at path: {_file}")
        End If
        _FileData = New IldaFileData()
        _Header = New IldaHeader()
        Using reader As New StreamReader(_file)
            Dim line As String = reader.ReadLine()
            ' Only the start of the header row is checked, so files with or without the FormatCode
            ' column both pass.
            If line Is Nothing OrElse Not line.Trim().StartsWith("Frame,Point,", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("CSV file does not have the expected header row.")
            End If
            line = reader.ReadLine()
            While line IsNot Nothing
                If String.IsNullOrWhiteSpace(line) Then
                    line = reader.ReadLine()
                    Continue While
                End If
                Dim parts As String() = line.Split(","c)
                If parts.Length >= 7 Then
                    Try
                        ' Eight or more columns means the FormatCode column is present and shifts
                        ' the point columns by one. Example: "0,3,4,100,-200,0,7,0" gives format
                        ' 4, X 100, Y -200, Z 0, color index 7 and status 0. The seven-column form
                        ' "0,3,100,-200,0,7,0" gives the same point and leaves the format as it
                        ' was.
                        Dim offset As Integer = If(parts.Length >= 8, 1, 0)
                        If offset = 1 Then
                            ' formatCode is not reset per row, so each frame gets the value
                            ' current when it closes. An unparsable entry sets it to 0 because
                            ' TryParse clears its result on failure.
                            Byte.TryParse(parts(2), Globalization.NumberStyles.Integer, numInvariant, formatCode)
                        End If
                        Dim xVal As Short = Short.Parse(parts(2 + offset), numInvariant)
                        Dim yVal As Short = Short.Parse(parts(3 + offset), numInvariant)
                        Dim zVal As Short = Short.Parse(parts(4 + offset), numInvariant)
                        Dim colorIdx As Byte = Byte.Parse(parts(5 + offset), numInvariant)
                        Dim statusByte As Byte = Byte.Parse(parts(6 + offset), numInvariant)
                        ' CSV rows carry no RGB, so the constructor's white (255, 255, 255) stays
                        ' on every point, including those of true-color frames.
                        Dim pt As New IldaPoint(xVal, yVal, zVal, statusByte, colorIdx)
                        currentPoints.Add(pt)
                        If currentPoints.Count >= pointsPerSegmentFrame Then
                            ' ILDAFrame copies the list, so clearing currentPoints afterwards does
                            ' not empty the stored frame.
                            _FileData.Frames.Add(New ILDAFrame(currentPoints, formatCode))
                            currentPoints.Clear()
                        End If
                    Catch ex As FormatException
                        ' Rows that fail to parse or overflow Short or Byte are skipped and count
                        ' toward no frame, while other exception types end the read. Skip messages
                        ' go to the console, not to the load report.
                        Console.WriteLine($"Skipping line due to format error: {line} - {ex.Message}")
                    Catch ex As OverflowException
                        Console.WriteLine($"Skipping line due to overflow error: {line} - {ex.Message}")
                    End Try
                Else
                    Console.WriteLine($"Skipping malformed line: {line}")
                End If
                line = reader.ReadLine()
            End While
            If currentPoints.Count > 0 Then
                _FileData.Frames.Add(New ILDAFrame(currentPoints, formatCode))
            End If
        End Using

        ' Make sure every frame ends with a last-point flag
        For Each frm As ILDAFrame In _FileData.Frames
            If frm.Points.Any() Then
                Dim lastPt As IldaPoint = frm.Points.Last()
                If Not lastPt.IsLastPoint Then
                    lastPt.IsLastPoint = True
                    ' IldaPoint is a structure, so Last() returned a copy; the flagged copy must
                    ' be written back by index for the change to reach the list.
                    frm.Points(frm.Points.Count - 1) = lastPt
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads header after header until the end of the stream, logging every field into _Report.
    ''' Each point section (formats 0, 1, 4, 5) becomes one frame, and each palette section becomes
    ''' a palette plus a format-2 frame; format 3 and unknown formats are skipped by size.
    ''' Structural problems stop the loop but keep the frames collected so far, and any exception is
    ''' written to the report instead of propagating.
    ''' </summary>
    Private Sub ReadIldaFile(Optional logeveryrecord As Boolean = True)
        ' Fresh containers are created even when the file is missing, so a failed read leaves
        ' _FileData empty rather than Nothing, and IsValid is False.
        _FileData = New IldaFileData()
        _Header = New IldaHeader()
        If Not File.Exists(_file) Then
            _Report.Store($"File not found: {_file}")
            Return
        End If
        Try
            Using fs As New FileStream(_file, FileMode.Open, FileAccess.Read)
                Using reader As New BinaryReader(fs, Encoding.ASCII)
                    Dim currentPoints As New List(Of IldaPoint)
                    Dim currentFormat As Byte = 0
                    While reader.BaseStream.Position < reader.BaseStream.Length
                        Dim headerStart As Long = reader.BaseStream.Position
                        If logeveryrecord Then
                            _Report.Store("".PadRight(80, "="c))
                        End If
                        ' A header is 32 bytes: magic 4, format 4, name 8, company 8, record count
                        ' 2, frame number 2, total 2, scanner head 1 and reserved 1. A shorter
                        ' tail is reported and ignored; when no bytes remain the loop simply
                        ' stops.
                        If reader.BaseStream.Position + 32 > reader.BaseStream.Length Then
                            If reader.BaseStream.Position >= reader.BaseStream.Length Then
                                Exit While
                            End If
                            _Report.Store($"[0x{headerStart:X8}] ERROR: Partial header data. Need 32 bytes, only {(reader.BaseStream.Length - reader.BaseStream.Position).ToString} available.")
                            Exit While
                        End If

                        ' --- Header ---
                        Dim header As New IldaHeader()
                        Dim fieldStart As Long = reader.BaseStream.Position
                        Dim raw As Byte() = reader.ReadBytes(4)
                        header.Magic = Encoding.ASCII.GetString(raw)
                        _Report.Store(LogFileRecord("Magic Number", fieldStart, raw, header.Magic))
                        ' A bad magic stops the scan; the frames collected before it are still
                        ' kept by the flush after the loop.
                        If Not header.IsMagic Then
                            _Report.Store($"[0x{fieldStart:X8}] ERROR: Invalid magic ('{header.Magic}'). Halting.")
                            Exit While
                        End If

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(4)
                        ' The four format bytes are read as one big-endian UInt32, and
                        ' ActualFormatCode keeps only its low byte, so 00 00 00 05 gives 5.
                        header.FormatCode = BitConverter.ToUInt32(raw.Reverse().ToArray(), 0)
                        _Report.Store(LogFileRecord("Format Code (raw)", fieldStart, raw, header.FormatCode))
                        _Report.Store($"[0x{fieldStart:X8}] INFO:  └─ Interpreted as Format: {header.ActualFormatCode.ToString}")

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(8)
                        ' Trailing NULs and spaces are trimmed, so the space padding SaveIlda
                        ' writes does not come back on reload.
                        header.FrameOrObjectName = Encoding.ASCII.GetString(raw).TrimEnd(ControlChars.NullChar, " "c)
                        _Report.Store(LogFileRecord("Frame/Object Name", fieldStart, raw, $"'{header.FrameOrObjectName}'"))

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(8)
                        header.CompanyName = Encoding.ASCII.GetString(raw).TrimEnd(ControlChars.NullChar, " "c)
                        _Report.Store(LogFileRecord("Company Name", fieldStart, raw, $"'{header.CompanyName}'"))

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(2)
                        ' Big-endian 16-bit value: bytes 01 2C give 300 records. The two fields
                        ' below are read the same way.
                        header.NumberOfRecords = BitConverter.ToUInt16(raw.Reverse().ToArray(), 0)
                        _Report.Store(LogFileRecord("Number of Records", fieldStart, raw, header.NumberOfRecords))

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(2)
                        header.FrameOrObjectNumber = BitConverter.ToUInt16(raw.Reverse().ToArray(), 0)
                        _Report.Store(LogFileRecord("Frame/Object Number", fieldStart, raw, header.FrameOrObjectNumber))

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(2)
                        header.TotalFramesOrObjects = BitConverter.ToUInt16(raw.Reverse().ToArray(), 0)
                        _Report.Store(LogFileRecord("Total Frames/Objects", fieldStart, raw, header.TotalFramesOrObjects))

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(1)
                        header.ScannerHead = raw(0)
                        _Report.Store(LogFileRecord("Scanner Head", fieldStart, raw, header.ScannerHead))

                        fieldStart = reader.BaseStream.Position
                        raw = reader.ReadBytes(1)
                        header.Reserved4 = raw(0)
                        _Report.Store(LogFileRecord("Reserved", fieldStart, raw, header.Reserved4))

                        _Header = header
                        Dim recordCount As UShort = header.NumberOfRecords
                        ' Bytes per record for the section's format, used to check that enough
                        ' data remains and to skip formats that are not decoded. It is 0 for
                        ' formats IldaHeader does not know.
                        Dim recordSize As Integer = header.ExpectedRecordSize
                        Dim fmt As Byte = header.ActualFormatCode

                        ' A new point section closes the previous frame
                        If fmt = 0 OrElse fmt = 1 OrElse fmt = 4 OrElse fmt = 5 Then
                            If currentPoints.Count > 0 Then
                                _FileData.Frames.Add(New ILDAFrame(currentPoints, currentFormat))
                                currentPoints = New List(Of IldaPoint)
                            End If
                            ' Point sections set the format of the frame now being collected; a
                            ' palette section does not change it.
                            currentFormat = fmt
                        End If

                        ' A zero-record header is treated as a terminator, but the scan continues,
                        ' so any sections after it are still read. Its frame number and total are
                        ' remembered for SaveIlda. A zero-record point header has still closed the
                        ' previous frame above.
                        If recordCount = 0 Then
                            _nullHeaderFrameNum = header.FrameOrObjectNumber
                            _nullHeaderTotalFrames = header.TotalFramesOrObjects
                            _Report.Store($"[0x{headerStart:X8}] INFO: Null/Header Terminator encountered (FrameNum={_nullHeaderFrameNum}, Total={_nullHeaderTotalFrames}). Continuing scan...")
                        Else
                            Dim dataStart As Long = reader.BaseStream.Position
                            _Report.Store($"[0x{dataStart:X8}] INFO: Starting data processing for {recordCount.ToString} records of Format {fmt.ToString}, {recordSize.ToString} bytes.")
                            ' The whole section must fit in the remaining bytes before any record
                            ' is read, and the product is taken in Long. For example, 300 format-4
                            ' records need 300 x 10 = 3000 bytes. If they do not fit, reading
                            ' stops before any record of the section is taken.
                            If recordCount > 0 AndAlso recordSize > 0 Then
                                Dim totalBytes As Long = CLng(recordCount) * recordSize
                                If reader.BaseStream.Position + totalBytes > reader.BaseStream.Length Then
                                    _Report.Store($"[0x{dataStart:X8}] ERROR: Not enough data for {recordCount.ToString} records of {recordSize.ToString} bytes type {fmt.ToString} records.")
                                    _Report.Store($"[0x{dataStart:X8}] Expected {totalBytes.ToString} bytes, but only {(reader.BaseStream.Length - reader.BaseStream.Position).ToString} available.")
                                    _Report.Store($"[0x{dataStart:X8}] Halting processing due to insufficient data.")
                                    Exit While
                                End If
                            End If

                            Select Case fmt
                                Case 0
                                    ' 3D indexed color
                                    For i As Integer = 0 To recordCount - 1
                                        ' Format 0 record: X, Y and Z as big-endian 16-bit values,
                                        ' then the status byte and a palette index, 8 bytes in
                                        ' all.
                                        Dim recStart As Long = reader.BaseStream.Position
                                        Dim xVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim yVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim zVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim statusByte As Byte = reader.ReadByte()
                                        Dim colorIdx As Byte = reader.ReadByte()
                                        Dim pt As New IldaPoint(xVal, yVal, zVal, statusByte, colorIdx)
                                        If i = recordCount - 1 AndAlso (pt.Status And 128) = 128 Then
                                            pt.IsLastPoint = True
                                        End If
                                        If logeveryrecord Then
                                            _Report.Store(LogPointRecord(i, recStart, pt))
                                        End If
                                        currentPoints.Add(pt)
                                    Next
                                Case 1
                                    ' 2D indexed color
                                    For i As Integer = 0 To recordCount - 1
                                        ' Format 1 record: X and Y, then status and palette index;
                                        ' Z is stored as 0.
                                        Dim recStart As Long = reader.BaseStream.Position
                                        Dim xVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim yVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim statusByte As Byte = reader.ReadByte()
                                        Dim colorIdx As Byte = reader.ReadByte()
                                        Dim pt As New IldaPoint(xVal, yVal, CShort(0), statusByte, colorIdx)
                                        If i = recordCount - 1 AndAlso (pt.Status And 128) = 128 Then
                                            pt.IsLastPoint = True
                                        End If
                                        If logeveryrecord Then
                                            _Report.Store(LogPointRecord(i, recStart, pt))
                                        End If
                                        currentPoints.Add(pt)
                                    Next
                                Case 2
                                    ' Color palette
                                    If currentPoints.Count > 0 Then
                                        ' A palette section first closes the frame being collected
                                        ' and is then stored twice. One copy is a color list in
                                        ' Palettes; the other is a format-2 frame whose points
                                        ' carry the RGB values with their entry number as
                                        ' ColorIndex, which is what SaveIlda writes back.
                                        _FileData.Frames.Add(New ILDAFrame(currentPoints, currentFormat))
                                        currentPoints = New List(Of IldaPoint)
                                    End If
                                    Dim colors As New List(Of Color)(If(recordCount <= 0, 0, CInt(recordCount)))
                                    Dim palettePoints As New List(Of IldaPoint)
                                    For i As Integer = 0 To recordCount - 1
                                        Dim recStart As Long = reader.BaseStream.Position
                                        Dim redByte As Byte = reader.ReadByte()
                                        Dim greenByte As Byte = reader.ReadByte()
                                        Dim blueByte As Byte = reader.ReadByte()
                                        Dim paletteColor As Color = Color.FromArgb(255, redByte, greenByte, blueByte)
                                        Dim palettePoint As New IldaPoint(CShort(0), CShort(0), CShort(0), CByte(0), CByte(i))
                                        palettePoint.Red = redByte
                                        palettePoint.Green = greenByte
                                        palettePoint.Blue = blueByte
                                        palettePoints.Add(palettePoint)
                                        colors.Add(paletteColor)
                                        If logeveryrecord Then
                                            _Report.Store(LogPaletteRecord(i, recStart, paletteColor))
                                        End If
                                    Next
                                    ' Palettes are keyed by the palette header's frame number, and
                                    ' a later palette with the same number replaces the earlier
                                    ' one. True-color sections look up their colors by their own
                                    ' frame number, so only palettes read before them can match.
                                    _FileData.Palettes(header.FrameOrObjectNumber) = colors
                                    _FileData.Frames.Add(New ILDAFrame(palettePoints, 2))
                                Case 4
                                    ' 3D true color (stored as B, G, R)
                                    For i As Integer = 0 To recordCount - 1
                                        ' Format 4 record: X, Y, Z, status, then the color as
                                        ' blue, green, red, 10 bytes in all. The exact RGB is kept
                                        ' on the point, and a palette index is derived for code
                                        ' that works with indices, such as drawing and the
                                        ' optimizer's color checks.
                                        Dim recStart As Long = reader.BaseStream.Position
                                        Dim xVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim yVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim zVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim statusByte As Byte = reader.ReadByte()
                                        Dim blueByte As Byte = reader.ReadByte()
                                        Dim greenByte As Byte = reader.ReadByte()
                                        Dim redByte As Byte = reader.ReadByte()
                                        Dim colorIdx As Byte = ResolveTrueColorToPaletteIndex(Color.FromArgb(255, redByte, greenByte, blueByte), _FileData.Palettes, header.FrameOrObjectNumber)
                                        Dim pt As New IldaPoint(xVal, yVal, zVal, statusByte, colorIdx)
                                        pt.Red = redByte
                                        pt.Green = greenByte
                                        pt.Blue = blueByte
                                        If i = recordCount - 1 AndAlso (pt.Status And 128) = 128 Then
                                            pt.IsLastPoint = True
                                        End If
                                        If logeveryrecord Then
                                            _Report.Store(LogPointRecord(i, recStart, pt))
                                        End If
                                        currentPoints.Add(pt)
                                    Next
                                Case 5
                                    ' 2D true color (stored as B, G, R)
                                    For i As Integer = 0 To recordCount - 1
                                        Dim recStart As Long = reader.BaseStream.Position
                                        Dim xVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim yVal As Short = modHelpers.ReadInt16BE(reader)
                                        Dim statusByte As Byte = reader.ReadByte()
                                        Dim blueByte As Byte = reader.ReadByte()
                                        Dim greenByte As Byte = reader.ReadByte()
                                        Dim redByte As Byte = reader.ReadByte()
                                        Dim colorIdx As Byte = ResolveTrueColorToPaletteIndex(Color.FromArgb(255, redByte, greenByte, blueByte), _FileData.Palettes, header.FrameOrObjectNumber)
                                        Dim pt As New IldaPoint(xVal, yVal, CShort(0), statusByte, colorIdx)
                                        pt.Red = redByte
                                        pt.Green = greenByte
                                        pt.Blue = blueByte
                                        If i = recordCount - 1 AndAlso (pt.Status And 128) = 128 Then
                                            pt.IsLastPoint = True
                                        End If
                                        If logeveryrecord Then
                                            _Report.Store(LogPointRecord(i, recStart, pt))
                                        End If
                                        currentPoints.Add(pt)
                                    Next
                                ' Format 3 is not decoded. Its records are skipped by seeking
                                ' recordCount x 9 bytes, which the size check above has already
                                ' confirmed are present, so the next header is read at the right
                                ' offset.
                                Case 3
                                    _Report.Store($"[0x{dataStart:X8}] SKIPPING Deprecated Format 3 with {recordCount.ToString} records.")
                                    If recordCount > 0 AndAlso recordSize > 0 Then
                                        reader.BaseStream.Seek(CLng(recordCount) * recordSize, SeekOrigin.Current)
                                    ElseIf recordCount > 0 Then
                                        _Report.Store($"[0x{dataStart:X8}] ERROR: Cannot skip Format 3, size unknown. Halting.")
                                        Exit While
                                    End If
                                ' ExpectedRecordSize is 0 for formats it does not know, so a
                                ' section with records in such a format always stops the scan
                                ' here. Zero-record sections never reach this branch.
                                Case Else
                                    _Report.Store($"[0x{dataStart:X8}] SKIPPING Unsupported Format {fmt.ToString} with {recordCount.ToString} records.")
                                    If recordCount > 0 AndAlso recordSize > 0 Then
                                        reader.BaseStream.Seek(CLng(recordCount) * recordSize, SeekOrigin.Current)
                                    ElseIf recordCount > 0 Then
                                        _Report.Store($"[0x{dataStart:X8}] ERROR: Cannot skip unknown format, size unknown. Halting.")
                                        Exit While
                                    End If
                            End Select
                        End If
                    End While

                    ' Flushes the last frame, also after an Exit While, so a truncated or damaged
                    ' file still yields the frames before the problem.
                    If currentPoints.Count > 0 Then
                        _FileData.Frames.Add(New ILDAFrame(currentPoints, currentFormat))
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' An exception ends the read with a report entry. Frames added before the failure stay
            ' in _FileData, but points of the frame still being collected are dropped.
            _Report.Store($"Fatal Error reading ILDA file: {ex.GetType().Name} - {ex.Message}{vbCrLf}StackTrace: {ex.StackTrace}")
        End Try
    End Sub

    ''' <summary>
    ''' First looks for an exact ARGB match in the first 256 entries of the palette stored under the
    ''' section's frame number, then in palette 0. Without a match, black maps to 0, white to 7 and
    ''' any other color to 1. Both callers build colors with alpha 255, so the alpha test does not
    ''' apply to them. Example: (255, 0, 0) with no palettes read gives 1.
    ''' </summary>
    Private Function ResolveTrueColorToPaletteIndex(trueColor As Color, palettes As Dictionary(Of UShort, List(Of Color)), framePaletteNum As UShort) As Byte
        Dim palette As List(Of Color) = Nothing
        If palettes.TryGetValue(framePaletteNum, palette) Then
            For i As Integer = 0 To Math.Min(255, palette.Count - 1)
                If palette(i).ToArgb() = trueColor.ToArgb() Then
                    Return CByte(i)
                End If
            Next
        End If
        If framePaletteNum <> 0 AndAlso palettes.TryGetValue(0US, palette) Then
            For i As Integer = 0 To Math.Min(255, palette.Count - 1)
                If palette(i).ToArgb() = trueColor.ToArgb() Then
                    Return CByte(i)
                End If
            Next
        End If
        If trueColor.A = 0 Then
            Return 0
        ElseIf trueColor.R = 255 AndAlso trueColor.G = 255 AndAlso trueColor.B = 255 Then
            Return 7
        ElseIf trueColor.R = 0 AndAlso trueColor.G = 0 AndAlso trueColor.B = 0 Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' target is an output: it receives the report path, built from the reports folder, the file's
    ''' name part, "_analysisreport_" and a 12-digit yyMMddHHmmss stamp. When Analyze has not run, a
    ''' one-line placeholder report is written instead, so the caller gets a report path in both
    ''' cases.
    ''' </summary>
    Public Sub SaveAnalysisReport(ByRef target As String)
        target = ShowRepository.MUSICSHOWSUPPORTREPORTS & modHelpers.filepart(_file, True) & "_analysisreport_" & Now.ToString("yyMMddHHmmss") & ".txt"
        If _Analyzer Is Nothing OrElse _Analyzer.Report Is Nothing Then
            Dim msgs As lorvitroMessages = StatusMessages("<AnalysisReport>")
            msgs.Store("No report data available. The Report object is null.")
            msgs.SaveAsTXT(target)
            Return
        End If
        _Analyzer.Report.SaveAsTXT(target)
    End Sub

    ''' <summary>
    ''' Writes one row per point: frame number, point number within the frame (both 0-based), the
    ''' frame's format code and IldaPoint.CSV. A non-empty prefix gets a trailing underscore if it
    ''' lacks one, so "test" gives "test_&lt;name&gt;_&lt;stamp&gt;.csv". RGB values are not
    ''' written, which is why ReadCsvFile restores points as white.
    ''' </summary>
    Public Sub SaveAsCSV(Optional prefix As String = "")
        Dim show As New clsMusicShow()
        If prefix.Length <> 0 AndAlso Right(prefix, 1) <> "_" Then
            prefix &= "_"
        End If
        Dim baseName As String = prefix & modHelpers.filepart(_file, True) & "_" & Now.ToString("yyMMddHHmmss")
        Dim lines As New List(Of String)
        lines.Add("Frame,Point,FormatCode," & IldaPoint.CSVHeader)
        Try
            Dim frameIndex As Integer = 0
            Dim pointIndex As Integer = 0
            For Each frm As ILDAFrame In _FileData.Frames
                pointIndex = 0
                For Each pt As IldaPoint In frm.Points
                    lines.Add(frameIndex.ToString & "," & pointIndex.ToString & "," & frm.FormatCode.ToString & "," & pt.CSV)
                    pointIndex += 1
                Next
                frameIndex += 1
            Next
            clsMusicShow.SaveAsCSV(lines, baseName & ".csv", True)
        Catch ex As Exception
            ' Any failure is rethrown with the original exception as InnerException.
            Throw New Exception($"Error writing to CSV file: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every frame as a 32-byte header followed by its records, then a zero-record
    ''' terminating header. All frame headers share this instance's name, company and scanner head,
    ''' and frames are numbered by their position in the list. The target folder is created if
    ''' needed, and the read-only flag is cleared before writing and set again afterwards; _file
    ''' then points at the saved path. Throws InvalidOperationException when there is no path or no
    ''' frame.
    ''' </summary>
    Public Sub SaveIlda(Optional targetFilePath As String = "")
        Dim savePath As String = If(String.IsNullOrWhiteSpace(targetFilePath), _file, targetFilePath)
        If String.IsNullOrWhiteSpace(savePath) Then
            Throw New InvalidOperationException("Cannot save ILDA file: No target file path was specified and no original file path exists.")
        End If
        If _FileData Is Nothing OrElse _FileData.Frames Is Nothing OrElse _FileData.Frames.Count = 0 Then
            Throw New InvalidOperationException("Cannot save ILDA file: No frame or point data exists in memory.")
        End If
        Dim folder As String = Path.GetDirectoryName(savePath)
        If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        ' FileMode.Create cannot open a read-only file, and this method marks every file it writes
        ' as read-only, so the flag must be cleared first for an overwrite to work.
        If File.Exists(savePath) Then
            Dim attrs As FileAttributes = File.GetAttributes(savePath)
            If (attrs And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                File.SetAttributes(savePath, attrs And Not FileAttributes.ReadOnly)
            End If
        End If
        Dim frameTotal As Integer = _FileData.Frames.Count
        ' The 16-bit total is capped at 65535; the same cap is applied to each frame's record
        ' count and frame number below.
        Dim totalFrames As UShort = CUShort(Math.Min(frameTotal, 65535))

        Using fs As New FileStream(savePath, FileMode.Create, FileAccess.Write)
            Using writer As New BinaryWriter(fs, Encoding.ASCII)
                For i As Integer = 0 To frameTotal - 1
                    Dim frm As ILDAFrame = _FileData.Frames(i)
                    Dim pointTotal As Integer = frm.PointCount
                    Dim recordCount As UShort = CUShort(Math.Min(pointTotal, 65535))
                    ' Frames are renumbered 0, 1, 2 and so on by position, whatever numbers they
                    ' had when read.
                    Dim frameNumber As UShort = CUShort(Math.Min(i, 65535))
                    Dim fmt As Byte = frm.FormatCode

                    ' --- Header ---
                    writer.Write(Encoding.ASCII.GetBytes(ILDA_MAGIC_NUMBER))
                    ' Widened to UInt32 and written big-endian, giving 00 00 00 fmt, the inverse
                    ' of the read.
                    WriteUInt32BE(writer, fmt)
                    writer.Write(PadFixedString(FrameOrObjectName, 8))
                    writer.Write(PadFixedString(CompanyName, 8))
                    WriteUInt16BE(writer, recordCount)
                    WriteUInt16BE(writer, frameNumber)
                    WriteUInt16BE(writer, totalFrames)
                    ' The scanner head and a zero reserved byte complete the 32-byte header.
                    writer.Write(ScannerHead)
                    writer.Write(CByte(0))

                    ' Palette frames have 3-byte records taken from Red, Green and Blue; Continue
                    ' For skips the point-record loop for them.
                    If fmt = 2 Then
                        For Each pt As IldaPoint In frm.Points
                            writer.Write(pt.Red)
                            writer.Write(pt.Green)
                            writer.Write(pt.Blue)
                        Next
                        Continue For
                    End If

                    ' --- Records ---
                    For j As Integer = 0 To pointTotal - 1
                        Dim pt As IldaPoint = frm.Points(j)
                        Select Case fmt
                            Case 0
                                WriteInt16BE(writer, pt.X)
                                WriteInt16BE(writer, pt.Y)
                                WriteInt16BE(writer, pt.Z)
                                writer.Write(pt.Status)
                                writer.Write(pt.ColorIndex)
                            Case 1
                                WriteInt16BE(writer, pt.X)
                                WriteInt16BE(writer, pt.Y)
                                writer.Write(pt.Status)
                                writer.Write(pt.ColorIndex)
                            ' True-color formats write the color as blue, green, red, matching the
                            ' order ReadIldaFile expects.
                            Case 4
                                WriteInt16BE(writer, pt.X)
                                WriteInt16BE(writer, pt.Y)
                                WriteInt16BE(writer, pt.Z)
                                writer.Write(pt.Status)
                                writer.Write(pt.Blue)
                                writer.Write(pt.Green)
                                writer.Write(pt.Red)
                            Case 5
                                WriteInt16BE(writer, pt.X)
                                WriteInt16BE(writer, pt.Y)
                                writer.Write(pt.Status)
                                writer.Write(pt.Blue)
                                writer.Write(pt.Green)
                                writer.Write(pt.Red)
                            ' Any other format code is written with the format-0 record layout.
                            Case Else
                                WriteInt16BE(writer, pt.X)
                                WriteInt16BE(writer, pt.Y)
                                WriteInt16BE(writer, pt.Z)
                                writer.Write(pt.Status)
                                writer.Write(pt.ColorIndex)
                        End Select
                    Next
                Next

                ' --- Terminating null header ---
                writer.Write(Encoding.ASCII.GetBytes(ILDA_MAGIC_NUMBER))
                ' The terminating header has format 0, zero records, space-filled names and
                ' scanner head 0. Its frame number is that of the last zero-record header read (0
                ' if none), and its total is that header's total, or else the capped frame count.
                WriteUInt32BE(writer, 0UI)
                writer.Write(PadFixedString("", 8))
                writer.Write(PadFixedString("", 8))
                WriteUInt16BE(writer, 0)
                WriteUInt16BE(writer, _nullHeaderFrameNum)
                WriteUInt16BE(writer, If(_nullHeaderTotalFrames > 0, _nullHeaderTotalFrames, totalFrames))
                writer.Write(CByte(0))
                writer.Write(CByte(0))
            End Using
        End Using

        ' Marking the file read-only here is why the next save to the same path first clears the
        ' flag.
        File.SetAttributes(savePath, File.GetAttributes(savePath) Or FileAttributes.ReadOnly)
        _file = savePath
    End Sub

    ''' <summary>
    ''' Exports frames startFrameIndex to endFrameIndex inclusive (0-based; the end defaults to the
    ''' start) as a new ILDA file and returns its path. Indices are checked before anything is
    ''' written, and out-of-range values throw ArgumentOutOfRangeException. This instance's frames,
    ''' palettes and _file are not changed.
    ''' </summary>
    Public Function SaveSubsetIlda(startFrameIndex As Integer, Optional endFrameIndex As Integer? = Nothing, Optional targetFilePath As String = "", Optional singleFolder As String = "", Optional multiFolder As String = "") As String
        If _FileData Is Nothing OrElse _FileData.Frames Is Nothing OrElse _FileData.Frames.Count = 0 Then
            Throw New InvalidOperationException("Cannot export subset: No frames exist in memory.")
        End If
        Dim lastIndex As Integer = If(endFrameIndex.HasValue, endFrameIndex.Value, startFrameIndex)
        If startFrameIndex < 0 OrElse startFrameIndex >= _FileData.Frames.Count Then
            Throw New ArgumentOutOfRangeException(NameOf(startFrameIndex), $"Start frame index {startFrameIndex} is out of bounds (0 to {_FileData.Frames.Count - 1}).")
        End If
        If lastIndex < startFrameIndex OrElse lastIndex >= _FileData.Frames.Count Then
            Throw New ArgumentOutOfRangeException(NameOf(endFrameIndex), $"End frame index {lastIndex} is out of bounds ({startFrameIndex} to {_FileData.Frames.Count - 1}).")
        End If

        Dim savePath As String = targetFilePath
        If String.IsNullOrWhiteSpace(savePath) Then
            Dim isSingle As Boolean = startFrameIndex = lastIndex
            Dim baseName As String = Path.GetFileNameWithoutExtension(_file)
            If String.IsNullOrWhiteSpace(baseName) Then
                baseName = "ILDA_Export"
            End If
            ' File names use 1-based frame numbers: start 2 and end 4 give "_f3-f5", and a single
            ' frame 0 gives "_f1". Unless a folder is passed, single-frame exports go to the
            ' single-ILDA folder and ranges to the multi-ILDA folder.
            Dim suffix As String = If(isSingle, $"_f{startFrameIndex + 1}", $"_f{startFrameIndex + 1}-f{lastIndex + 1}")
            Dim folder As String = If(isSingle,
                If(String.IsNullOrWhiteSpace(singleFolder), ShowRepository.MUSICSHOWILDASINGLE, singleFolder),
                If(String.IsNullOrWhiteSpace(multiFolder), ShowRepository.MUSICSHOWILDAMULTI, multiFolder))
            Const exportExt As String = ".ild"
            Dim ext As String = If(exportExt.StartsWith("."), exportExt, "." & exportExt)
            savePath = Path.Combine(folder, baseName & suffix & ext)
        End If

        ' A parameterless instance is filled directly. Its null-header fields stay 0, so the
        ' terminating header it writes uses the subset's own frame count as total.
        Dim subset As New clsILDA()
        subset._file = savePath
        subset.CompanyName = CompanyName
        subset.FrameOrObjectName = FrameOrObjectName
        subset.ScannerHead = ScannerHead
        subset._FileData = New IldaFileData()
        ' Palette color lists and frames are copied rather than shared, so the save cannot affect
        ' this instance's data.
        If _FileData.Palettes IsNot Nothing Then
            For Each kvp As KeyValuePair(Of UShort, List(Of Color)) In _FileData.Palettes
                subset._FileData.Palettes(kvp.Key) = New List(Of Color)(kvp.Value)
            Next
        End If
        For i As Integer = startFrameIndex To lastIndex
            subset._FileData.Frames.Add(_FileData.Frames(i).Clone())
        Next
        subset.SaveIlda(savePath)
        Return savePath
    End Function

    ''' <summary>
    ''' Same naming scheme as SaveAnalysisReport, with "_loadreport_". _Report is Nothing for
    ''' instances made with the parameterless constructor, and those get a placeholder report.
    ''' </summary>
    Public Sub SaveLoadReport(ByRef target As String)
        target = ShowRepository.MUSICSHOWSUPPORTREPORTS & modHelpers.filepart(_file, True) & "_loadreport_" & Now.ToString("yyMMddHHmmss") & ".txt"
        If _Report Is Nothing Then
            Dim msgs As lorvitroMessages = StatusMessages("<LoadReport>")
            msgs.Store("No report data available. The Report object is null.")
            msgs.SaveAsTXT(target)
            Return
        End If
        _Report.SaveAsTXT(target)
    End Sub

    ''' <summary>
    ''' Reports only the most recent Optimize call; before any optimization a placeholder is
    ''' written. The optimizer run inside Analyze is not included.
    ''' </summary>
    Public Sub SaveOptimizerReport(ByRef target As String)
        target = ShowRepository.MUSICSHOWSUPPORTREPORTS & modHelpers.filepart(_file, True) & "_optimizerreport_" & Now.ToString("yyMMddHHmmss") & ".txt"
        If _Optimizer Is Nothing OrElse _Optimizer.Report Is Nothing Then
            Dim msgs As lorvitroMessages = StatusMessages("<OptimizerReport>")
            msgs.Store("No report data available. The Report object is null.")
            msgs.SaveAsTXT(target)
            Return
        End If
        _Optimizer.Report.SaveAsTXT(target)
    End Sub

    ''' <summary>
    ''' One 32-byte section header as read from the file. Being a structure, it is copied on
    ''' assignment, so ReadIldaFile fills a local header and stores the finished copy in _Header.
    ''' </summary>
    Private Structure IldaHeader
        ''' <summary>
        ''' The format lives in the low byte of the 32-bit field, so 0x00000104 gives 4.
        ''' </summary>
        Public ReadOnly Property ActualFormatCode As Byte
            Get
                Return CByte(FormatCode And &HFF)
            End Get
        End Property
        Public CompanyName As String
        Public FormatCode As UInteger
        Public FrameOrObjectName As String
        Public FrameOrObjectNumber As UShort
        ''' <summary>
        ''' Bytes per record for each format, and 0 for unknown formats, which ReadIldaFile takes as
        ''' "cannot skip" and then stops.
        ''' </summary>
        Public ReadOnly Property ExpectedRecordSize As Integer
            Get
                Select Case ActualFormatCode
                    Case 0 : Return 8
                    Case 1 : Return 8
                    Case 2 : Return 3
                    Case 4 : Return 10
                    Case 5 : Return 8
                    Case 3 : Return 9
                    Case Else : Return 0
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Exact, case-sensitive comparison, so "ilda" fails.
        ''' </summary>
        Public ReadOnly Property IsMagic As Boolean
            Get
                Return Magic = ILDA_MAGIC_NUMBER
            End Get
        End Property

        Public Magic As String
        Public NumberOfRecords As UShort
        Public Reserved4 As Byte
        Public ScannerHead As Byte
        Public TotalFramesOrObjects As UShort
        ''' <summary>
        ''' Summary used by Status; NUL characters in the name are replaced by spaces so the text
        ''' prints.
        ''' </summary>
        Public ReadOnly Property Status As lorvitroMessages
            Get
                Dim s As New lorvitroMessages("IldaHeader")
                With s
                    If IsMagic Then
                        .Store($"Valid ILDA Header: Magic={Magic}")
                        .Store($"FormatCode={ActualFormatCode.ToString}")
                        .Store($"FrameOrObjectName={Replace(FrameOrObjectName, vbNullChar, " ")}")
                    Else
                        .Store($"Invalid ILDA Header: Magic={Magic}")
                    End If
                End With
                Return s
            End Get
        End Property

    End Structure

#Region "IldaPoint - struct"
    ''' <summary>
    ''' One point of a frame. It is a structure, so a point taken from a list is a copy, and changes
    ''' must be written back by index, as ReadCsvFile and the optimizer do. Status bit 64 marks
    ''' blanking and bit 128 the last point. ColorIndex serves indexed formats and palette entries,
    ''' while Red, Green and Blue serve true-color formats and palettes.
    ''' </summary>
    Public Structure IldaPoint
        Public ColorIndex As Byte
        Public Status As Byte
        Public X As Short
        Public Y As Short
        Public Z As Short
        Public Red As Byte
        Public Green As Byte
        Public Blue As Byte
        'clone
        Public Sub New(sourcePoint As IldaPoint, makeBlanked As Boolean)
            ' Copy constructor used for dwell and interpolated points. All fields are copied and
            ' blanking is optionally added, while the last-point bit is always cleared, so an
            ' inserted copy never ends a frame.
            X = sourcePoint.X
            Y = sourcePoint.Y
            Z = sourcePoint.Z
            ColorIndex = sourcePoint.ColorIndex
            Status = sourcePoint.Status
            Red = sourcePoint.Red
            Green = sourcePoint.Green
            Blue = sourcePoint.Blue

            If makeBlanked Then
                Status = CByte(Status Or 64) ' Set blanking bit
            End If
            Status = CByte(Status And (Not 128)) ' Make sure it's not "last"
        End Sub
        ''' <summary>
        ''' Constructor used for arrival and color-change dwells. Me.New() zeroes the structure,
        ''' then Z and Status are 0 and RGB is white; blank sets only bit 64.
        ''' </summary>
        Public Sub New(xVal As Short, yVal As Short, colorVal As Byte, blank As Boolean)
            Me.New()
            X = xVal
            Y = yVal
            Z = 0
            ColorIndex = colorVal
            Status = 0
            Red = 255
            Green = 255
            Blue = 255
            If blank Then
                IsBlanking = True ' Use the property to correctly set the bit
            End If
        End Sub
        ''' <summary>
        ''' RGB starts as white; readers of true-color and palette data overwrite it afterwards.
        ''' </summary>
        Public Sub New(xVal As Short, yVal As Short, zVal As Short, statusVal As Byte, colorVal As Byte)
            X = xVal
            Y = yVal
            Z = zVal
            Status = statusVal
            ColorIndex = colorVal
            Red = 255
            Green = 255
            Blue = 255
        End Sub


        ''' <summary>
        ''' Five columns in the CSVHeader order. RGB is not included, so a CSV round trip loses true
        ''' color.
        ''' </summary>
        Public ReadOnly Property CSV As String
            Get
                Return X.ToString & "," & Y.ToString & "," & Z.ToString & "," & ColorIndex.ToString & "," & Status.ToString
            End Get
        End Property
        Public Overloads Shared ReadOnly Property CSVHeader As String
            Get
                Return "X,Y,Z,ColorIndex,Status"
            End Get
        End Property
        ''' <summary>
        ''' Reads or changes bit 64 only and leaves the other status bits. For example, status 0xC0
        ''' reads as both blanking and last point, and clearing blanking gives 0x80.
        ''' </summary>
        Public Property IsBlanking As Boolean
            Get
                Return (Status And 64) = 64
            End Get
            Set(value As Boolean)
                If value Then
                    Status = CByte(Status Or 64)
                Else
                    Status = CByte(Status And (Not 64))
                End If
            End Set
        End Property

        Public Property IsLastPoint As Boolean
            Get
                Return (Status And 128) = 128
            End Get
            Set(value As Boolean)
                If value Then
                    Status = CByte(Status Or 128)
                Else
                    Status = CByte(Status And (Not 128))
                End If
            End Set
        End Property
        Structure RGB
            Public Blue As Integer
            Public Green As Integer
            Public Red As Integer
        End Structure
        Public Enum eColor
            ecRed = 0
            ecGreen = 1
            ecBlue = 2
        End Enum
        ''' <summary>
        ''' Default indexer over StandardPalette. The entry at index is split on spaces and the
        ''' requested channel is converted to Integer; the initial 255 is returned only for an
        ''' eColor value outside the three members. An index outside StandardPalette throws.
        ''' </summary>
        Default Public ReadOnly Property LineColor(index As Integer, request As eColor) As Integer
            Get
                Dim result As Integer = 255
                Dim vals() As String = Split(IldaFileData.StandardPalette(index), " ")
                Select Case request
                    Case eColor.ecRed : result = vals(0)
                    Case eColor.ecGreen : result = vals(1)
                    Case eColor.ecBlue : result = vals(2)
                End Select
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Returns a new Pen on each call; the caller owns it and must dispose it, as
        ''' Bitmap_DrawFrame does.
        ''' </summary>
        Public ReadOnly Property Pen(index As Integer) As Pen
            Get
                Return New Pen(PenColor(index))
            End Get
        End Property
        ''' <summary>
        ''' Builds the color from the "R G B" text in FullPaletteValues at index, converting each
        ''' part implicitly; the point's own Red, Green and Blue are not used.
        ''' </summary>
        Private ReadOnly Property PenColor(index As Integer) As Color
            Get
                If index < 0 OrElse index >= IldaFileData.FullPaletteValues.Count Then
                    index = New Random().Next(0, 64)
                End If
                ' An index outside FullPaletteValues picks a random entry from 0 to 63.
                Dim vals() As String = Split(IldaFileData.FullPaletteValues(index), " ")
                Return Color.FromArgb(vals(0), vals(1), vals(2))
            End Get
        End Property

        ''' <summary>
        ''' Palette color for ColorIndex as integers. The result is white when the index is past
        ''' FullPaletteValues or the entry does not split into three parts. A part that fails to
        ''' parse becomes 0, because TryParse clears its result.
        ''' </summary>
        Public ReadOnly Property PointRGB As RGB
            Get
                Dim result As New RGB
                With result
                    .Red = 255
                    .Green = 255
                    .Blue = 255
                    If ColorIndex < IldaFileData.FullPaletteValues.Count AndAlso ColorIndex >= 0 Then
                        ' Get the standard VGA palette value
                        Dim paletteValue As String = IldaFileData.FullPaletteValues(ColorIndex)

                        ' Split the value into RGB components
                        Dim rgbValues As String() = paletteValue.Split(" "c)

                        If rgbValues.Length = 3 Then
                            ' Parse RGB values
                            Integer.TryParse(rgbValues(0), .Red)
                            Integer.TryParse(rgbValues(1), .Green)
                            Integer.TryParse(rgbValues(2), .Blue)
                        End If
                    End If

                End With
                Return result

            End Get
        End Property

        '-- Clone method to deep copy the point
        Public Function Clone() As IldaPoint
            ' Copies all eight fields, so the result equals a plain assignment of the structure.
            Dim p As New IldaPoint(Me.X, Me.Y, Me.Z, Me.Status, Me.ColorIndex)
            p.Red = Me.Red
            p.Green = Me.Green
            p.Blue = Me.Blue

            Return p
        End Function
        ''' <summary>
        ''' Compares position only (X, Y, Z); status and color are ignored.
        ''' </summary>
        Public Function IsGeometricallyIdentical(other As IldaPoint) As Boolean
            Return Me.X = other.X AndAlso Me.Y = other.Y AndAlso Me.Z = other.Z
        End Function

        ''' <summary>
        ''' Compares position, palette index and the blanking bit; the last-point bit and RGB are
        ''' ignored.
        ''' </summary>
        Public Function IsIdenticalTo(other As IldaPoint) As Boolean
            Return Me.X = other.X AndAlso
                   Me.Y = other.Y AndAlso
                   Me.Z = other.Z AndAlso
                   Me.ColorIndex = other.ColorIndex AndAlso
                   Me.IsBlanking = other.IsBlanking
        End Function

        ''' <summary>
        ''' Copies only ColorIndex and leaves RGB as it was. Being a structure method, it changes a
        ''' point only when called on a variable, not on a copy taken from a list.
        ''' </summary>
        Public Sub SetColorFrom(sourcePoint As IldaPoint)
            Me.ColorIndex = sourcePoint.ColorIndex
        End Sub

    End Structure
#End Region

#Region "ILDATarget"
    ''' <summary>
    ''' Names an ILDA file and its kind. It is XML-serialised, and CommandString and New(istr) give
    ''' a compact "file~Type" form of the same data.
    ''' </summary>
    <Xml.Serialization.XmlRoot("ILDATarget")>
    Public Class ILDATarget
        Inherits lorvitroXMLBase

        Public Const XMLHEADER As String = "ILDATarget"
        Public Const SEPCHAR As String = "~"

        Private _ILDAFile As String
        Private _ILDAType As eILDAType

        <Xml.Serialization.XmlElement("ILDAFile", Order:=1)>
        Public Property ILDAFile As String
            Get
                Return _ILDAFile
            End Get
            Set(value As String)
                _ILDAFile = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("ILDAType", Order:=2)>
        Public Property ILDAType As eILDAType
            Get
                Return _ILDAType
            End Get
            Set(value As eILDAType)
                _ILDAType = value
            End Set
        End Property

        Public Sub New()
            ILDAFile = ""
            ILDAType = eILDAType.None
        End Sub
        ''' <summary>
        ''' Parses "file~Type": "intro.ild~Multi" gives ILDAFile "intro.ild" and type Multi. The
        ''' type name is matched case-insensitively, and Enum.TryParse also accepts a number such as
        ''' "1". Text without "~" leaves the defaults from New(), and with more than one "~" only
        ''' the first two parts are used.
        ''' </summary>
        Public Sub New(istr As String)
            Me.New()
            If Not String.IsNullOrEmpty(istr) Then
                If istr.Contains(SEPCHAR) Then
                    Dim parts() As String = Split(istr, SEPCHAR)
                    ILDAFile = parts(0)
                    If parts.Length > 1 Then
                        If Not [Enum].TryParse(parts(1), True, ILDAType) Then ILDAType = eILDAType.None
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inverse of New(istr) as long as the file name contains no "~".
        ''' </summary>
        Public ReadOnly Property CommandString As String
            Get
                Return ILDAFile & "~" & ILDAType.ToString
            End Get
        End Property
        Public ReadOnly Property DisplayString As String
            Get
                Return $"{ILDAFile} ({ILDAType.ToString})"
            End Get
        End Property

        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property Status As lorvitroMessages
            Get
                Dim rpt As lorvitroMessages = StatusMessages(Me.GetType.Name)
                With rpt
                    If Not String.IsNullOrEmpty(ILDAFile) Then
                        .StoreTitled("ILDA/Type", $"{ILDAFile} / {ILDAType.ToString}")
                    End If
                End With
                Return rpt
            End Get
        End Property

        ''' <summary>
        ''' Shallow checks existence in the repository only for Single and Multi targets, so an
        ''' empty file name, None and SDCard all pass. Deep always passes. On failure this
        ''' validation report is handed to lorvitroMessages after clearing it.
        ''' </summary>
        Public Overrides Function Validate(validatetype As eValidateType) As Boolean
            Dim valreport As lorvitroMessages = ValidationMessages(Me.GetType.Name)
            Dim result As Boolean = False
            With valreport

                Select Case validatetype
                    Case eValidateType.Shallow
                        result = True
                        If Not String.IsNullOrEmpty(ILDAFile) Then
                            If ILDAType = eILDAType.Single Then
                                If Not ShowRepository.Current.ExistsILDASingleEntry(ILDAFile) Then
                                    result = False
                                    .Store($"ILDA '{ILDAFile}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                                End If
                            End If
                            If ILDAType = eILDAType.Multi Then
                                If Not ShowRepository.Current.ExistsILDAMultiEntry(ILDAFile) Then
                                    result = False
                                    .Store($"ILDA '{ILDAFile}' failed shallow validation, does not exist.", lorvitroMessages.lorvitroMessage.eSeverity.msError)
                                End If
                            End If
                        End If
                    Case eValidateType.Deep : result = True
                End Select
            End With

            If Not result Then
                lorvitroMessages.Clear()
                lorvitroMessages.Store(valreport)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Matched by name in New(istr). Single and Multi are the only values Validate checks.
        ''' </summary>
        Public Enum eILDAType
            None
            [Single]
            Multi
            SDCard
        End Enum

    End Class
#End Region

#Region "Helios - class"
    ''' <summary>
    ''' Optimizer and analysis settings plus the target file, XML-serialised. New() fills every
    ''' tuning value from IldaDefaultSettings. Analyze can overwrite them under amApply, Optimize
    ''' reads them, and the analyzer's auto-tuning works on its own instance.
    ''' </summary>
    <Xml.Serialization.XmlRoot("Helios")>
    Public Class Helios
        Inherits lorvitroXMLBase

        Public Const XMLHEADER As String = "Helios"
        Public Const XMLSUFFIX As String = ".Helios.xml"

        Private _EntityName As String
        Private _Analyzed As Boolean
        Private _ColorChangeDwellPointCount As Integer
        Private _CornerDwellPointCount As Integer
        Private _FPS As Double
        Private _ILDATarget As ILDATarget
        Private _LongJumpArrivalDwellPoints As Integer
        Private _LongJumpDepartureDwellPoints As Integer
        Private _LongJumpThreshold As Double
        Private _MasterIntensity As Byte
        Private _MaxInterPointDistance As Double
        Private _MinAngleForCornerDwellDegrees As Double
        Private _RdpEpsilon As Double
        Private _Scale As Integer
        Private _TargetScannerPpsRate As Integer
        Private _Loop As Integer

        ''' <summary>
        ''' Order numbers set the XML element order, which differs from the declaration order here;
        ''' for example, Loop is 6 and FPS is 7.
        ''' </summary>
        <Xml.Serialization.XmlElement("EntityName", Order:=1)>
        Public Property EntityName As String
            Get
                Return _EntityName
            End Get
            Set(value As String)
                _EntityName = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("Analyzed", Order:=2)>
        Public Property Analyzed As Boolean
            Get
                Return _Analyzed
            End Get
            Set(value As Boolean)
                _Analyzed = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("ColorChangeDwellPointCount", Order:=11)>
        Public Property ColorChangeDwellPointCount As Integer
            Get
                Return _ColorChangeDwellPointCount
            End Get
            Set(value As Integer)
                _ColorChangeDwellPointCount = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("CornerDwellPointCount", Order:=13)>
        Public Property CornerDwellPointCount As Integer
            Get
                Return _CornerDwellPointCount
            End Get
            Set(value As Integer)
                _CornerDwellPointCount = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("FPS", Order:=7)>
        Public Property FPS As Double
            Get
                Return _FPS
            End Get
            Set(value As Double)
                _FPS = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("ILDATarget", Order:=3)>
        Public Property ILDATarget As ILDATarget
            Get
                Return _ILDATarget
            End Get
            Set(value As ILDATarget)
                _ILDATarget = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("LongJumpArrivalDwellPoints", Order:=15)>
        Public Property LongJumpArrivalDwellPoints As Integer
            Get
                Return _LongJumpArrivalDwellPoints
            End Get
            Set(value As Integer)
                _LongJumpArrivalDwellPoints = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("LongJumpDepartureDwellPoints", Order:=14)>
        Public Property LongJumpDepartureDwellPoints As Integer
            Get
                Return _LongJumpDepartureDwellPoints
            End Get
            Set(value As Integer)
                _LongJumpDepartureDwellPoints = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("LongJumpThreshold", Order:=16)>
        Public Property LongJumpThreshold As Double
            Get
                Return _LongJumpThreshold
            End Get
            Set(value As Double)
                _LongJumpThreshold = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("MasterIntensity", Order:=5)>
        Public Property MasterIntensity As Byte
            Get
                Return _MasterIntensity
            End Get
            Set(value As Byte)
                _MasterIntensity = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("MaxInterPointDistance", Order:=10)>
        Public Property MaxInterPointDistance As Double
            Get
                Return _MaxInterPointDistance
            End Get
            Set(value As Double)
                _MaxInterPointDistance = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("MinAngleForCornerDwellDegrees", Order:=12)>
        Public Property MinAngleForCornerDwellDegrees As Double
            Get
                Return _MinAngleForCornerDwellDegrees
            End Get
            Set(value As Double)
                _MinAngleForCornerDwellDegrees = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("RdpEpsilon", Order:=9)>
        Public Property RdpEpsilon As Double
            Get
                Return _RdpEpsilon
            End Get
            Set(value As Double)
                _RdpEpsilon = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("Scale", Order:=4)>
        Public Property Scale As Integer
            Get
                Return _Scale
            End Get
            Set(value As Integer)
                _Scale = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("TargetScannerPpsRate", Order:=8)>
        Public Property TargetScannerPpsRate As Integer
            Get
                Return _TargetScannerPpsRate
            End Get
            Set(value As Integer)
                _TargetScannerPpsRate = value
            End Set
        End Property
        <Xml.Serialization.XmlElement("Loop", Order:=6)>
        Public Property [Loop] As Integer
            Get
                Return _Loop
            End Get
            Set(value As Integer)
                _Loop = value
            End Set
        End Property

        ''' <summary>
        ''' EntityName is not set and stays Nothing. ILDATarget gets an empty target, so Status and
        ''' Display can use it without a Nothing check.
        ''' </summary>
        Public Sub New()
            Me.Analyzed = False
            Me.ColorChangeDwellPointCount = IldaDefaultSettings.ColorChangeDwellPointCount.DefaultValue
            Me.CornerDwellPointCount = IldaDefaultSettings.CornerDwellPointCount.DefaultValue
            Me.FPS = IldaDefaultSettings.FPS.DefaultValue
            Me.LongJumpArrivalDwellPoints = IldaDefaultSettings.LongJumpArrivalDwellPoints.DefaultValue
            Me.LongJumpDepartureDwellPoints = IldaDefaultSettings.LongJumpDepartureDwellPoints.DefaultValue
            Me.LongJumpThreshold = IldaDefaultSettings.LongJumpThreshold.DefaultValue
            Me.MasterIntensity = IldaDefaultSettings.MasterIntensity.DefaultValue
            Me.MaxInterPointDistance = IldaDefaultSettings.MaxInterPointDistance.DefaultValue
            Me.MinAngleForCornerDwellDegrees = IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue
            Me.RdpEpsilon = IldaDefaultSettings.RdpEpsilon.DefaultValue
            Me.Scale = IldaDefaultSettings.Scale.DefaultValue
            Me.TargetScannerPpsRate = IldaDefaultSettings.TargetScannerPpsRate.DefaultValue
            Me.Loop = IldaDefaultSettings.LoopCount.DefaultValue
            Me.ILDATarget = New ILDATarget
        End Sub

        ''' <summary>
        ''' Each tuning value is reported through PushStatusWithDefault, which appends the default
        ''' when the value differs from it.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property Status As lorvitroMessages
            Get
                Dim rpt As lorvitroMessages = StatusMessages(Me.GetType.Name)
                With rpt
                    .StoreSep(Me.GetType.Name)
                    .StoreTitled("EntityName", EntityName)
                    .Store(ILDATarget.Status)
                    .StoreTitled("analyzed", Analyzed.ToString)
                    PushStatusWithDefault(rpt, "FPS", FPS, IldaDefaultSettings.FPS.DefaultValue)
                    PushStatusWithDefault(rpt, "Scale", Scale, IldaDefaultSettings.Scale.DefaultValue)
                    PushStatusWithDefault(rpt, "Master Intensity", MasterIntensity, IldaDefaultSettings.MasterIntensity.DefaultValue)
                    PushStatusWithDefault(rpt, "Loop", Me.Loop, IldaDefaultSettings.LoopCount.DefaultValue)

                    ' --- Show Scanner Performance Parameters ---
                    PushStatusWithDefault(rpt, "Target Scanner PPS Rate", TargetScannerPpsRate, IldaDefaultSettings.TargetScannerPpsRate.DefaultValue)
                    PushStatusWithDefault(rpt, "RDP Epsilon", RdpEpsilon, IldaDefaultSettings.RdpEpsilon.DefaultValue)
                    PushStatusWithDefault(rpt, "Max Inter-Point Distance", MaxInterPointDistance, IldaDefaultSettings.MaxInterPointDistance.DefaultValue)
                    PushStatusWithDefault(rpt, "Min Angle For Corner Dwell", MinAngleForCornerDwellDegrees, IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue)
                    PushStatusWithDefault(rpt, "Color Change Dwell Points", ColorChangeDwellPointCount, IldaDefaultSettings.ColorChangeDwellPointCount.DefaultValue)
                    PushStatusWithDefault(rpt, "Corner Dwell Points", CornerDwellPointCount, IldaDefaultSettings.CornerDwellPointCount.DefaultValue)
                    PushStatusWithDefault(rpt, "Long Jump Threshold", LongJumpThreshold, IldaDefaultSettings.LongJumpThreshold.DefaultValue)
                    PushStatusWithDefault(rpt, "Long Jump Departure Dwells", LongJumpDepartureDwellPoints, IldaDefaultSettings.LongJumpDepartureDwellPoints.DefaultValue)
                    PushStatusWithDefault(rpt, "Long Jump Arrival Dwells", LongJumpArrivalDwellPoints, IldaDefaultSettings.LongJumpArrivalDwellPoints.DefaultValue)

                    .Store(MyBase.Status)
                End With
                Return rpt
            End Get
        End Property

        ''' <summary>
        ''' Shallow delegates to the target's check and, on failure, passes its validation messages
        ''' on; Deep always passes.
        ''' </summary>
        Public Overrides Function Validate(validatetype As eValidateType) As Boolean

            Dim result As Boolean = False

            Select Case validatetype
                Case eValidateType.Shallow
                    'validate ildatarget
                    result = ILDATarget.Validate(eValidateType.Shallow)
                    If Not result Then
                        'clone messages
                        lorvitroMessages.Clear()
                        lorvitroMessages.Store(ILDATarget.ValidationMessages)
                    End If
                Case eValidateType.Deep : result = True
            End Select

            Return result
        End Function

        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Display As String
            Get
                Return ILDATarget.ILDAFile
            End Get
        End Property
        ''' <summary>
        ''' A new Helios starts with all defaults, then CopyFrom copies every setting into it.
        ''' </summary>
        Public Function Clone() As Helios
            Dim copy As New Helios
            copy.CopyFrom(Me)
            Return copy
        End Function

        ''' <summary>
        ''' Copies the analysed flag, a new ILDATarget with the same file and type, and every tuning
        ''' value; EntityName is not copied. A Nothing source leaves this instance unchanged, and
        ''' source.ILDATarget must not be Nothing.
        ''' </summary>
        Public Sub CopyFrom(source As Helios)
            If source IsNot Nothing Then
                Me.Analyzed = source.Analyzed
                Me.ILDATarget = New ILDATarget With {
                .ILDAFile = source.ILDATarget.ILDAFile,
                .ILDAType = source.ILDATarget.ILDAType
                }

                Me.Scale = source.Scale
                Me.MasterIntensity = source.MasterIntensity
                Me.Loop = source.Loop
                Me.FPS = source.FPS
                Me.TargetScannerPpsRate = source.TargetScannerPpsRate
                Me.RdpEpsilon = source.RdpEpsilon
                Me.MaxInterPointDistance = source.MaxInterPointDistance
                Me.ColorChangeDwellPointCount = source.ColorChangeDwellPointCount
                Me.MinAngleForCornerDwellDegrees = source.MinAngleForCornerDwellDegrees
                Me.CornerDwellPointCount = source.CornerDwellPointCount
                Me.LongJumpDepartureDwellPoints = source.LongJumpDepartureDwellPoints
                Me.LongJumpArrivalDwellPoints = source.LongJumpArrivalDwellPoints
                Me.LongJumpThreshold = source.LongJumpThreshold
            End If
        End Sub

        'utility to make the status section easier to read and show if a property has been changed from the default.
        Private Sub PushStatusWithDefault(stack As lorvitroMessages, key As String, currentValue As Object, defaultValue As Object)
            ' Formats one status line and appends the default when the value differs. Doubles
            ' count as different only beyond 0.00001, so FPS 25 against 30 gives "25 (Default:30)"
            ' while 30.000001 shows as default. Other types are compared with Object.Equals, which
            ' also requires the same boxed type, so Integer 2 against Byte 2 would count as
            ' custom.
            Dim formattedValue As String = If(currentValue IsNot Nothing, currentValue.ToString, "Nothing")
            Dim isCustom As Boolean = False

            ' Handle floating point comparison with a small tolerance
            If TypeOf currentValue Is Double AndAlso TypeOf defaultValue Is Double Then
                If Math.Abs(CDbl(currentValue) - CDbl(defaultValue)) > 0.00001 Then
                    isCustom = True
                End If
            ElseIf Not Object.Equals(currentValue, defaultValue) Then
                isCustom = True
            End If

            If isCustom Then
                formattedValue = formattedValue & " (Default:" & defaultValue.ToString & ")"
            End If

            stack.StoreTitled(key, formattedValue, "PushStatusWithDefault")
        End Sub

    End Class
#End Region

    ''' <summary>
    ''' Measures every frame, combines the results into file-wide recommendations, and tunes them
    ''' against the densest frame by running the optimizer on a copy. Depending on the mode flags it
    ''' then applies them to a Helios and writes report sections. Nothing here changes the frames it
    ''' is given.
    ''' </summary>
    Private Class IldaAnalyzer
        Inherits lorvitroBase

        Public Report As lorvitroMessages

        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim msgs As lorvitroMessages = StatusMessages("Status")
                msgs.StoreTitled("Report", If(Report IsNot Nothing, Report.ToString(), "No report generated."))
                Return msgs
            End Get
        End Property

        ''' <summary>
        ''' Order matters. Per-frame analysis comes first, then averages and the inter-point
        ''' recommendation, then FPS, then auto-tuning, which reads the recommendations and
        ''' overwrites some of them. Only then are values applied and reported, so the applied and
        ''' reported values are the tuned ones.
        ''' </summary>
        Public Sub Analyze(frameList As List(Of ILDAFrame), mode As AnalysisMode, configToUpdate As Helios, overallSharpCornerAngleThreshold As Double, overallLongJumpThreshold As Double)
            Dim numInvariant As CultureInfo = CultureInfo.InvariantCulture
            Report = New lorvitroMessages("<AnalysisReport>")
            Dim frameAnalyses As New List(Of IldaFrameAnalysis)()
            Dim summary As New IldaFileAnalysisSummary()
            ' The minimum starts at Integer.MaxValue so the first non-empty frame replaces it. The
            ' frame numbers start at -1, meaning "none yet", and auto-tuning is skipped while
            ' FrameNumberOfMaxPoints stays -1.
            summary.MinPointsInAnyFrame = Integer.MaxValue
            summary.FrameNumberOfMaxPoints = -1
            summary.FrameNumberOfMaxSharpCorners = -1
            summary.RecommendedRdpEpsilon = IldaDefaultSettings.RdpEpsilon.DefaultValue
            summary.RecommendedMaxInterPointDistance = IldaDefaultSettings.MaxInterPointDistance.DefaultValue
            summary.RecommendedMinAngleForCornerDwellDegrees = IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue
            summary.RecommendedCornerDwellPointCount = 0
            summary.RecommendedColorChangeDwellPointCount = 0
            summary.RecommendedMaxAccelerationTier = "N/A" ' Placeholder
            summary.RecommendedFramesPerSecond = IldaDefaultSettings.FPS.DefaultValue
            summary.RecommendedScanRate = 0.0
            summary.TotalLongJumpsWithoutBlanking = 0
            summary.AverageLongJumpsPerFrame = 0.0
            summary.RecommendedLongJumpThreshold = overallLongJumpThreshold
            summary.RecommendedLongJumpDwellPoints = IldaDefaultSettings.AnalysisSuggestedJumpDwells.DefaultValue

            ' With no frames the method returns after one report line. config is not changed even
            ' with amApply, and no other report section is written.
            If frameList Is Nothing OrElse frameList.Count = 0 Then
                Report.Store("--- No frames provided for analysis. ---")
                Return ' Exit analysis if no frames
            End If

            summary.TotalFrames = frameList.Count
            Dim totalPointsAccumulator As Long = 0
            Dim totalVisiblePointsAccumulator As Long = 0
            Dim totalBlankedPointsAccumulator As Long = 0
            Dim totalSharpCornersAccumulator As Long = 0
            Dim totalLongJumpsAccumulator As Long = 0 ' Accumulator for long jumps

            For i As Integer = 0 To frameList.Count - 1
                Dim frameComplexity As IldaFrameAnalysis = AnalyzeFrame(frameList(i), overallSharpCornerAngleThreshold, overallLongJumpThreshold)
                frameAnalyses.Add(frameComplexity)

                totalPointsAccumulator += frameComplexity.TotalPoints
                totalVisiblePointsAccumulator += frameComplexity.VisiblePoints
                totalBlankedPointsAccumulator += frameComplexity.BlankedPoints
                totalSharpCornersAccumulator += frameComplexity.SharpCornerCount
                totalLongJumpsAccumulator += frameComplexity.LongJumpsWithoutBlanking ' Accumulate long jumps

                If frameComplexity.TotalPoints > summary.MaxPointsInAnyFrame Then
                    summary.MaxPointsInAnyFrame = frameComplexity.TotalPoints
                    summary.FrameNumberOfMaxPoints = i
                End If
                ' Frames with no points are left out of the minimum.
                If frameComplexity.TotalPoints > 0 AndAlso frameComplexity.TotalPoints < summary.MinPointsInAnyFrame Then
                    summary.MinPointsInAnyFrame = frameComplexity.TotalPoints
                End If
                If frameComplexity.SharpCornerCount > summary.MaxSharpCornersInAnyFrame Then
                    summary.MaxSharpCornersInAnyFrame = frameComplexity.SharpCornerCount
                    summary.FrameNumberOfMaxSharpCorners = i
                End If

                ' Aggregate recommendations
                summary.RecommendedRdpEpsilon = Math.Max(summary.RecommendedRdpEpsilon, frameComplexity.SuggestedRdpEpsilon)
                ' summary.RecommendedMinAngleForCornerDwell is set globally later
                summary.RecommendedCornerDwellPointCount = Math.Max(summary.RecommendedCornerDwellPointCount, frameComplexity.SuggestedCornerDwellCount)
                ' Dwell recommendations take the largest suggestion of any frame, starting from 0;
                ' RDP epsilon above does the same but starts from its default. For example, frames
                ' suggesting 0, 1 and 2 corner dwells give 2.
                summary.RecommendedColorChangeDwellPointCount = Math.Max(summary.RecommendedColorChangeDwellPointCount, frameComplexity.SuggestedColorChangeDwellPointCount)
                ' Starts at the AnalysisSuggestedJumpDwells default, and each frame suggests
                ' either that default or 0, so the maximum stays at the default.
                summary.RecommendedLongJumpDwellPoints = Math.Max(summary.RecommendedLongJumpDwellPoints, frameComplexity.SuggestedLongJumpDwellPoints)
            Next

            If summary.TotalFrames > 0 Then

                ' Averages the per-frame average vector lengths, leaving out frames without a
                ' visible non-zero vector.
                Dim totalVectorLengthAcrossFramesAccumulator As Double = 0.0
                Dim validVectorFramesCount As Long = 0
                For Each fa As IldaFrameAnalysis In frameAnalyses
                    If fa.AverageVectorLength > 0.0 Then
                        totalVectorLengthAcrossFramesAccumulator += fa.AverageVectorLength
                        validVectorFramesCount += 1
                    End If
                Next
                Dim overallAvgVectorLength As Double = If(validVectorFramesCount > 0, totalVectorLengthAcrossFramesAccumulator / validVectorFramesCount, 0.0)

                ' Averages of 3000 or more keep the default. Otherwise the value is divided by 16
                ' and rounded to 0.1; OptimizeFrame multiplies it by 16 again, so the result
                ' subdivides visible moves longer than the overall average. Example: frame
                ' averages of 800 and 1600 give 1200 and a recommendation of 75.0.
                If overallAvgVectorLength > 0.0 AndAlso overallAvgVectorLength < 3000.0 Then
                    summary.RecommendedMaxInterPointDistance = Math.Round(overallAvgVectorLength / 16.0, 1)
                End If
            End If

            summary.TotalPointsAcrossAllFrames = totalPointsAccumulator
            summary.TotalLongJumpsWithoutBlanking = CInt(totalLongJumpsAccumulator) ' Store the accumulated total

            If summary.TotalFrames > 0 Then
                summary.AveragePointsPerFrame = totalPointsAccumulator / summary.TotalFrames
                summary.AverageVisiblePointsPerFrame = totalVisiblePointsAccumulator / summary.TotalFrames
                summary.AverageBlankedPointsPerFrame = totalBlankedPointsAccumulator / summary.TotalFrames
                summary.AverageSharpCornersPerFrame = totalSharpCornersAccumulator / summary.TotalFrames
                summary.AverageLongJumpsPerFrame = totalLongJumpsAccumulator / summary.TotalFrames
            End If
            ' When no frame had points, 0 is reported instead of the sentinel.
            If summary.MinPointsInAnyFrame = Integer.MaxValue Then
                summary.MinPointsInAnyFrame = 0
            End If

            ' The corner angle is taken from the threshold only when some frame asked for corner
            ' dwells; otherwise the default stays. Both are 150 with the values in
            ' IldaDefaultSettings.
            If summary.RecommendedCornerDwellPointCount > 0 Then ' If any corner dwells are needed
                summary.RecommendedMinAngleForCornerDwellDegrees = overallSharpCornerAngleThreshold
            End If

            ' --- Performance Prediction: Frames Per Second & Scan Rate based on the densest frame ---
            If summary.MaxPointsInAnyFrame > 0 Then
                ' Tiers on the densest frame: under 750 points gives 30 FPS, under 2000 gives 25,
                ' under 4000 gives 20, and otherwise 15; the scan rate is points x FPS. Example:
                ' 1800 points gives 25 FPS and 45000 PPS.
                Dim targetFps As Double
                If summary.MaxPointsInAnyFrame < 750 Then targetFps = 30.0
                If summary.MaxPointsInAnyFrame >= 750 AndAlso summary.MaxPointsInAnyFrame < 2000 Then targetFps = 25.0
                If summary.MaxPointsInAnyFrame >= 2000 AndAlso summary.MaxPointsInAnyFrame < 4000 Then targetFps = 20.0
                If summary.MaxPointsInAnyFrame >= 4000 Then targetFps = 15.0

                summary.RecommendedFramesPerSecond = targetFps
                summary.RecommendedScanRate = summary.MaxPointsInAnyFrame * targetFps
            Else
                ' Handle case with no points in any frame
                summary.RecommendedFramesPerSecond = 0.0
                summary.RecommendedScanRate = 0.0
            End If

            ' --- Direct hardware limit auto-tuning loop ---
            If summary.FrameNumberOfMaxPoints >= 0 Then
                ' The peak frame is run through the optimizer with the current recommendations.
                ' While the result stays above this limit, the settings get more aggressive for at
                ' most 10 rounds.
                Dim helHardLimit As Integer = 4000

                ' Prepare the test configuration using the current suggestions
                Dim tuneTestConf As New Helios()
                ' tuneTestConf starts from a new Helios, so its FPS (30) and TargetScannerPpsRate
                ' (30000) are defaults. Inside Optimize that turns on FPS targeting at 1000 points
                ' per frame, so a peak frame above that has epsilon and inter-point distance
                ' scaled up further in each test run.
                tuneTestConf.RdpEpsilon = summary.RecommendedRdpEpsilon
                tuneTestConf.MaxInterPointDistance = summary.RecommendedMaxInterPointDistance
                tuneTestConf.MinAngleForCornerDwellDegrees = summary.RecommendedMinAngleForCornerDwellDegrees
                tuneTestConf.CornerDwellPointCount = summary.RecommendedCornerDwellPointCount
                tuneTestConf.ColorChangeDwellPointCount = summary.RecommendedColorChangeDwellPointCount
                tuneTestConf.LongJumpThreshold = summary.RecommendedLongJumpThreshold
                tuneTestConf.LongJumpDepartureDwellPoints = summary.RecommendedLongJumpDwellPoints
                tuneTestConf.LongJumpArrivalDwellPoints = summary.RecommendedLongJumpDwellPoints

                Dim peakFrame As ILDAFrame = frameList(summary.FrameNumberOfMaxPoints)
                Dim tuneOptimizer As New IldaOptimizer()
                ' Optimize replaces list entries with new frames, so the test list holds a clone.
                ' The real frames are never touched, and each round starts again from the original
                ' peak frame.
                Dim runList As New List(Of ILDAFrame) From {peakFrame.Clone()}

                tuneOptimizer.Optimize(runList, tuneTestConf)
                Dim finalPointCount As Integer = runList(0).PointCount

                Dim iterations As Integer = 0
                Dim reductionNeeded As Boolean = False

                ' The Auto Tuning Loop
                While finalPointCount > helHardLimit AndAlso iterations < 10
                    ' Each round raises epsilon by 0.5 and multiplies the inter-point distance by
                    ' 1.25. From round 6 on, each dwell count also drops by one, down to 0.
                    ' Example: starting from 1.5 and 50.0, three rounds give 3.0 and 97.65625.
                    iterations += 1
                    reductionNeeded = True

                    ' Incrementally aggressive settings
                    tuneTestConf.RdpEpsilon += 0.5
                    tuneTestConf.MaxInterPointDistance *= 1.25

                    ' Try to shed small amounts of dwell first, scaling down over time
                    If iterations > 5 Then
                        If tuneTestConf.CornerDwellPointCount > 0 Then tuneTestConf.CornerDwellPointCount -= 1
                        If tuneTestConf.LongJumpDepartureDwellPoints > 0 Then tuneTestConf.LongJumpDepartureDwellPoints -= 1
                        If tuneTestConf.LongJumpArrivalDwellPoints > 0 Then tuneTestConf.LongJumpArrivalDwellPoints -= 1
                    End If

                    ' Rerun test optimization loop
                    runList = New List(Of ILDAFrame) From {peakFrame.Clone()}
                    tuneOptimizer.Optimize(runList, tuneTestConf)
                    finalPointCount = runList(0).PointCount
                End While

                ' Reflect the tune up modifications directly into recommendations
                summary.RecommendedRdpEpsilon = tuneTestConf.RdpEpsilon
                ' The tuned values are copied back even when no round ran, in which case they
                ' equal the earlier recommendations. Arrival and departure dwell counts start
                ' equal and always change together, so their maximum equals either of them.
                summary.RecommendedMaxInterPointDistance = tuneTestConf.MaxInterPointDistance
                summary.RecommendedCornerDwellPointCount = tuneTestConf.CornerDwellPointCount
                summary.RecommendedLongJumpDwellPoints = Math.Max(tuneTestConf.LongJumpArrivalDwellPoints, tuneTestConf.LongJumpDepartureDwellPoints)

                ' Log outcome to the comprehensive analysis report
                If reductionNeeded Then
                    ' The tuning section is reported only if at least one round ran, independently
                    ' of the mode flags.
                    Report.StoreSep("Helios Hardware Limit Auto-Tuning")
                    If finalPointCount <= helHardLimit Then
                        Report.Store($"Frame {summary.FrameNumberOfMaxPoints.ToString} originally optimized to > 4000 points.")
                        Report.Store($"Analyzer auto-tuned point-reduction settings over {iterations.ToString} iteration(s).")
                        Report.Store($"New expected peak point count: {finalPointCount.ToString} (Safe for DAC).")
                    Else
                        Report.Store($"CRITICAL WARNING: Even with aggressive reduction, Frame {summary.FrameNumberOfMaxPoints.ToString} exceeds 4096 points.")
                        Report.Store($"Lowest point count achieved: {finalPointCount.ToString}.")
                        Report.Store("The image will forcibly truncate at runtime. This file is too dense.")
                    End If
                End If
            End If

            ' --- End of Scan Rate and FPS Prediction Logic ---

            If mode.HasFlag(AnalysisMode.amApply) Then
                ' amApply copies the final recommendations into the caller's config.
                ' LongJumpThreshold is the threshold Analyze received, and the scan rate is
                ' converted with CInt, which rounds.
                configToUpdate.RdpEpsilon = summary.RecommendedRdpEpsilon
                configToUpdate.MaxInterPointDistance = summary.RecommendedMaxInterPointDistance
                configToUpdate.MinAngleForCornerDwellDegrees = summary.RecommendedMinAngleForCornerDwellDegrees
                configToUpdate.CornerDwellPointCount = summary.RecommendedCornerDwellPointCount
                configToUpdate.ColorChangeDwellPointCount = summary.RecommendedColorChangeDwellPointCount
                ' Apply recommended FPS and Scan Rate
                configToUpdate.FPS = summary.RecommendedFramesPerSecond
                configToUpdate.TargetScannerPpsRate = CInt(summary.RecommendedScanRate)
                ' Apply new direct long jump settings from summary
                configToUpdate.LongJumpThreshold = summary.RecommendedLongJumpThreshold
                configToUpdate.LongJumpDepartureDwellPoints = summary.RecommendedLongJumpDwellPoints
                configToUpdate.LongJumpArrivalDwellPoints = summary.RecommendedLongJumpDwellPoints
            End If

            If mode.HasFlag(AnalysisMode.amNotes) Then
                Report.StoreSep("Misc Notes")
                Report.Store("Optimizer settings (RDP Epsilon; Dwell Counts; Dwell Angle) are generally the MAX suggested by any single frame; or a default if none suggested.")
                Report.Store($"Performance targets (FPS; Scan Rate) are based on the most demanding frame (Frame {summary.FrameNumberOfMaxPoints.ToString} with {summary.MaxPointsInAnyFrame.ToString} points).")
                If summary.TotalLongJumpsWithoutBlanking > 0 Then
                    Report.Store($"WARNING: Detected {summary.TotalLongJumpsWithoutBlanking.ToString} long jumps across visible segments. Consider enabling optimizer's long jump blanking repair.")
                End If
            End If

            ' Analysis Report Generation
            If mode.HasFlag(AnalysisMode.amFileSummary) Then
                ' Each report section below is written only when its flag is set in mode.
                Report.StoreSep("File Analysis")
                Report.Store($"TotalFramesInFile: {summary.TotalFrames.ToString(numInvariant)}")
                Report.Store($"TotalPointsAcrossAllFrames: {summary.TotalPointsAcrossAllFrames.ToString(numInvariant)}")
                Report.Store($"AveragePointsPerFrame: {summary.AveragePointsPerFrame.ToString("F2", numInvariant)}")
                Report.Store($"MaxPointsInAnyFrame: {summary.MaxPointsInAnyFrame.ToString(numInvariant)} (Frame {summary.FrameNumberOfMaxPoints.ToString(numInvariant)})")
                Report.Store($"MinNonZeroPointsInAnyFrame: {If(summary.MinPointsInAnyFrame = Integer.MaxValue, 0, summary.MinPointsInAnyFrame).ToString(numInvariant)}")
                Report.Store($"TotalLongJumpsWithoutBlanking (Threshold > {overallLongJumpThreshold.ToString(numInvariant)} units): {summary.TotalLongJumpsWithoutBlanking.ToString(numInvariant)}")
            End If

            If mode.HasFlag(AnalysisMode.amRecommends) Then
                Report.StoreSep("Recommended Optimizer Settings")
                Report.Store($"RdpEpsilon: {summary.RecommendedRdpEpsilon.ToString("F2", numInvariant)}")
                Report.Store($"MaxInterPointDistance: {summary.RecommendedMaxInterPointDistance.ToString("F1", numInvariant)}")
                Report.Store($"MinAngleForCornerDwellDegrees: {summary.RecommendedMinAngleForCornerDwellDegrees.ToString(numInvariant)} degrees")
                Report.Store($"CornerDwellPointCount: {summary.RecommendedCornerDwellPointCount.ToString(numInvariant)}")
                Report.Store($"ColorChangeDwellPointCount: {summary.RecommendedColorChangeDwellPointCount.ToString(numInvariant)}")
                Report.Store($"RecommendedFramesPerSecond: {summary.RecommendedFramesPerSecond.ToString("F1", numInvariant)} FPS")
                Report.Store($"RecommendedScanRate: {summary.RecommendedScanRate.ToString("F0", numInvariant)} PPS") ' PPS as whole number
                Report.Store($"LongJumpDetectionThreshold (Optimizer): {summary.RecommendedLongJumpThreshold.ToString("F0", numInvariant)} units")
                Report.Store($"LongJumpDwellPoints (Optimizer): {summary.RecommendedLongJumpDwellPoints.ToString(numInvariant)} points")
            End If

            ' One nested block per frame, with its point count, sharp-corner count and notes,
            ' chained into the report as a single group.
            If mode.HasFlag(AnalysisMode.amFrameSummary) Then
                Report.StoreSep("Frame Analysis Details")
                Dim frameReports As lorvitroMessages = StatusMessages("<FrameAnalysisDetails>")
                For i As Integer = 0 To frameAnalyses.Count - 1
                    Dim fa As IldaFrameAnalysis = frameAnalyses(i)
                    Dim currentFrameReport As lorvitroMessages = StatusMessages($"FrameAnalysis {i.ToString(numInvariant)}")
                    currentFrameReport.Store($"TotalPoints: {fa.TotalPoints.ToString(numInvariant)}")
                    currentFrameReport.Store($"SharpCornerCount (Angle < {fa.AnalysisSharpCornerAngleThresholdDegrees.ToString(numInvariant)} degrees): {fa.SharpCornerCount.ToString(numInvariant)}")
                    For Each note As String In fa.Notes
                        currentFrameReport.Store(note)
                    Next
                    frameReports.Chain(currentFrameReport)
                Next
                Report.Chain(frameReports)
            End If
        End Sub

        ''' <summary>
        ''' A single pass over the points computes counts, long jumps, segments, color changes,
        ''' vector lengths and sharp corners, and tiered suggestions follow. Frames with fewer than
        ''' two points return only their point count, a note and the constructor's default
        ''' suggestions, and those defaults still take part in Analyze's maxima.
        ''' </summary>
        Private Shared Function AnalyzeFrame(sourceFrame As ILDAFrame, sharpCornerAngleThresholdDegrees As Double, longJumpThresholdForFrameAnalysis As Double) As IldaFrameAnalysis
            Dim fa As New IldaFrameAnalysis(If(sourceFrame IsNot Nothing, sourceFrame.PointCount, 0), sharpCornerAngleThresholdDegrees, longJumpThresholdForFrameAnalysis)

            If sourceFrame Is Nothing OrElse sourceFrame.PointCount < 2 Then
                fa.Notes.Add("Frame is empty or has less than 2 points for meaningful analysis.")
                Return fa
            End If

            Dim pointsCurrentSegment As Integer = 0
            Dim vectorLengthAccumulator As Double = 0.0
            Dim validVectorCountInFrame As Integer = 0
            Dim distinctColorIndices As New HashSet(Of Byte)

            For i As Integer = 0 To sourceFrame.PointCount - 1
                Dim currentPt As IldaPoint = sourceFrame.Points(i)

                ' Point counts
                If currentPt.IsBlanking Then
                    fa.BlankedPoints += 1
                Else
                    fa.VisiblePoints += 1
                End If

                ' --- Long Jump without blanking calculation ---
                If i > 0 AndAlso Not currentPt.IsBlanking Then
                    ' A long jump is a move between two consecutive visible points whose 3D
                    ' distance exceeds the threshold. Example with 2000: (0,0,0) to (1500,1500,0)
                    ' is about 2121, so it counts.
                    Dim prevPt As IldaPoint = sourceFrame.Points(i - 1)
                    If Not prevPt.IsBlanking Then
                        If Distance(sourceFrame.Points(i - 1), currentPt) > fa.AnalysisLongJumpThreshold Then ' Use the analyzer's temporary threshold
                            fa.LongJumpsWithoutBlanking += 1
                        End If
                    End If
                End If

                ' Segment and Color Change Analysis
                distinctColorIndices.Add(currentPt.ColorIndex)
                ' A segment is a run of points with the same palette index and blanking state, and
                ' a change closes the previous run. Example: indices A, A, B, B, B followed by one
                ' blanked point give three segments, the longest having 3 points.
                pointsCurrentSegment += 1
                If i > 0 Then
                    Dim prevPl As IldaPoint = sourceFrame.Points(i - 1)
                    If currentPt.ColorIndex <> prevPl.ColorIndex OrElse currentPt.IsBlanking <> prevPl.IsBlanking Then
                        fa.NumberOfSegments += 1
                        If pointsCurrentSegment - 1 > 0 Then
                            fa.MaxPointsInSegment = Math.Max(fa.MaxPointsInSegment, pointsCurrentSegment - 1)
                            fa.MinPointsInSegment = Math.Min(fa.MinPointsInSegment, pointsCurrentSegment - 1)
                        End If
                        pointsCurrentSegment = 1
                    End If
                    If currentPt.ColorIndex <> prevPl.ColorIndex Then
                        fa.NumberOfColorChanges += 1
                    End If

                    ' Vector Analysis
                    If Not prevPl.IsBlanking AndAlso Not currentPt.IsBlanking Then
                        ' Only moves between two visible points with non-zero length count toward
                        ' the average vector length, which Analyze later turns into the
                        ' MaxInterPointDistance recommendation.
                        Dim dLen As Double = Distance(prevPl, currentPt)
                        If dLen > Double.Epsilon Then ' Only count non-zero length vectors
                            vectorLengthAccumulator += dLen
                            validVectorCountInFrame += 1
                            fa.MaxVectorLength = Math.Max(fa.MaxVectorLength, dLen)
                            fa.MinVectorLengthNonZero = Math.Min(fa.MinVectorLengthNonZero, dLen)
                        End If
                    End If
                End If

                ' Sharp Corner Detection (requires 3 points: pt_A, pt_B, pt_C)
                If i >= 2 Then
                    Dim pa As IldaPoint = sourceFrame.Points(i - 2)
                    Dim pb As IldaPoint = sourceFrame.Points(i - 1)
                    Dim pc As IldaPoint = currentPt

                    If Not pa.IsBlanking AndAlso Not pb.IsBlanking AndAlso Not pc.IsBlanking Then
                        ' Corners are tested only across three visible points with no repeated
                        ' position on either side, using the shared interior-angle
                        ' CalculateAngleDegrees.
                        If Not pa.IsGeometricallyIdentical(pb) AndAlso Not pb.IsGeometricallyIdentical(pc) Then
                            ' Angles below the threshold count, so with 150 a turn of more than 30
                            ' degrees from straight is sharp. Example: (0,0), (100,0), (200,10)
                            ' gives about 174.3 degrees and is not counted.
                            If CalculateAngleDegrees(pa, pb, pc) < sharpCornerAngleThresholdDegrees Then ' Use global threshold
                                fa.SharpCornerCount += 1
                            End If
                        End If
                    End If
                End If
            Next
            ' Closes the final run, which the loop itself never closes.
            If pointsCurrentSegment > 0 Then
                fa.NumberOfSegments += 1
                fa.MaxPointsInSegment = Math.Max(fa.MaxPointsInSegment, pointsCurrentSegment)
                fa.MinPointsInSegment = Math.Min(fa.MinPointsInSegment, pointsCurrentSegment)
            End If
            If fa.MinPointsInSegment = Integer.MaxValue Then fa.MinPointsInSegment = If(fa.TotalPoints > 0, fa.TotalPoints, 0) ' Handle all blanking case or empty

            If fa.MinVectorLengthNonZero = Double.MaxValue Then fa.MinVectorLengthNonZero = 0.0 ' No valid vectors found
            fa.DistinctColorsUsed = distinctColorIndices.Count

            ' Average run length over all points, blanked ones included.
            If fa.NumberOfSegments > 0 Then fa.AveragePointsPerSegment = fa.TotalPoints / fa.NumberOfSegments
            If validVectorCountInFrame > 0 Then fa.AverageVectorLength = vectorLengthAccumulator / validVectorCountInFrame


            ' Suggest Optimization Parameters based on frame analysis
            fa.Notes.Add("--- Suggested Tuning Parameters (for Optimizer) ---")
            ' Epsilon tiers: above 30000 points gives 3.0 and above 10000 gives 2.0; smaller
            ' frames keep the default set in the constructor.
            If fa.TotalPoints > 30000 Then
                fa.SuggestedRdpEpsilon = 3.0
                fa.Notes.Add($"High point count ({fa.TotalPoints.ToString()}). Suggesting higher RdpEpsilon ({fa.SuggestedRdpEpsilon.ToString()}).")
            ElseIf fa.TotalPoints > 10000 Then
                fa.SuggestedRdpEpsilon = 2.0
                fa.Notes.Add($"High point count ({fa.TotalPoints.ToString()}). Suggesting RdpEpsilon ({fa.SuggestedRdpEpsilon.ToString()}).")
            End If

            ' Corner dwell tiers: more than 20 sharp corners give 2 dwells, more than 5 give 1,
            ' and otherwise 0, not the default of 2.
            If fa.SharpCornerCount > 20 Then
                fa.SuggestedMinAngleForCornerDwell = sharpCornerAngleThresholdDegrees
                fa.SuggestedCornerDwellCount = 2
                fa.Notes.Add($"Frame has {fa.SharpCornerCount.ToString()} sharp corners. Suggesting MinAngle={fa.SuggestedMinAngleForCornerDwell.ToString()}°, DwellCount={fa.SuggestedCornerDwellCount.ToString()}.")
            ElseIf fa.SharpCornerCount > 5 Then
                fa.SuggestedMinAngleForCornerDwell = sharpCornerAngleThresholdDegrees
                fa.SuggestedCornerDwellCount = 1
                fa.Notes.Add($"Frame has some sharp corners ({fa.SharpCornerCount.ToString()}). Suggesting MinAngle={fa.SuggestedMinAngleForCornerDwell.ToString()}°, DwellCount={fa.SuggestedCornerDwellCount.ToString()}.")
            Else
                fa.SuggestedCornerDwellCount = 0
            End If

            ' Color-change tiers: more than 10 changes give 2 dwells, more than 3 give 1, and
            ' otherwise 0. For example, 5 changes give 1, and no note is added for that tier.
            If fa.NumberOfColorChanges > 10 Then
                fa.SuggestedColorChangeDwellPointCount = 2
                fa.Notes.Add($"Frequent color changes ({fa.NumberOfColorChanges.ToString()}). Suggesting ColorDwellCount={fa.SuggestedColorChangeDwellPointCount.ToString()}.")
            ElseIf fa.NumberOfColorChanges > 3 Then
                fa.SuggestedColorChangeDwellPointCount = 1
            Else
                fa.SuggestedColorChangeDwellPointCount = 0
            End If

            If fa.LongJumpsWithoutBlanking > 0 Then
                ' Use a default suggestion if long jumps are present
                fa.Notes.Add($"Frame has {fa.LongJumpsWithoutBlanking.ToString()} long jumps. Suggesting {fa.SuggestedLongJumpDwellPoints.ToString()} dwell points for optimizer.")
            Else
                ' Frames with long jumps keep the constructor's AnalysisSuggestedJumpDwells
                ' default; frames without them get 0.
                fa.SuggestedLongJumpDwellPoints = 0
            End If
            fa.Notes.Add("--- Suggested Performance Targets (For This Frame) ---")
            ' Same tiers as the file-level prediction, applied to this frame; for example, 4000
            ' points give 15 FPS and 60000 PPS.
            If fa.TotalPoints > 0 Then
                Dim targetFps As Double
                If fa.TotalPoints < 750 Then targetFps = 30.0
                If fa.TotalPoints >= 750 AndAlso fa.TotalPoints < 2000 Then targetFps = 25.0
                If fa.TotalPoints >= 2000 AndAlso fa.TotalPoints < 4000 Then targetFps = 20.0
                If fa.TotalPoints >= 4000 Then targetFps = 15.0

                fa.RecommendedFramesPerSecond = targetFps
                fa.RecommendedScanRate = fa.TotalPoints * targetFps
                fa.Notes.Add($"Rec. Target FPS: {fa.RecommendedFramesPerSecond.ToString("F1")} fps, Resulting Scan Rate: {fa.RecommendedScanRate.ToString("F0")} pps")
            End If
            Return fa
        End Function

        ''' <summary>
        ''' Per-frame results, returned by value from AnalyzeFrame. Notes is a list, so copies of
        ''' the structure share the same note list.
        ''' </summary>
        Private Structure IldaFrameAnalysis
            Public AnalysisLongJumpThreshold As Double
            Public AnalysisSharpCornerAngleThresholdDegrees As Double
            Public AveragePointsPerSegment As Double
            Public AverageVectorLength As Double
            Public BlankedPoints As Integer
            Public CurrentColorChangeDwellPointCount As Integer
            Public CurrentCornerDwellPointCount As Integer
            Public CurrentMinAngleForCornerDwellDegrees As Double
            Public CurrentRdpEpsilon As Double
            Public DistinctColorsUsed As Integer
            Public LongJumpsWithoutBlanking As Integer
            Public MaxPointsInSegment As Integer
            Public MaxVectorLength As Double
            Public MinPointsInSegment As Integer
            Public MinVectorLengthNonZero As Double
            Public Notes As List(Of String)
            Public NumberOfColorChanges As Integer
            Public NumberOfSegments As Integer
            Public RecommendedFramesPerSecond As Double
            Public RecommendedMaxAcceleration As String
            Public RecommendedScanRate As Double
            Public SharpCornerCount As Integer
            Public SuggestedColorChangeDwellPointCount As Integer
            Public SuggestedCornerDwellCount As Integer
            Public SuggestedLongJumpDwellPoints As Integer
            Public SuggestedMinAngleForCornerDwell As Double
            Public SuggestedRdpEpsilon As Double
            Public TotalPoints As Integer
            Public VisiblePoints As Integer

            ''' <summary>
            ''' Stores the point count and thresholds and seeds the suggestions with
            ''' IldaDefaultSettings defaults. Fields not set here start at 0 or Nothing.
            ''' </summary>
            Public Sub New(total As Integer, cornerThreshold As Double, longJumpThresholdForAnalysis As Double)
                TotalPoints = total
                AnalysisSharpCornerAngleThresholdDegrees = cornerThreshold
                AnalysisLongJumpThreshold = longJumpThresholdForAnalysis
                Notes = New List(Of String)
                SuggestedRdpEpsilon = IldaDefaultSettings.RdpEpsilon.DefaultValue
                SuggestedMinAngleForCornerDwell = IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue
                SuggestedCornerDwellCount = IldaDefaultSettings.CornerDwellPointCount.DefaultValue
                SuggestedColorChangeDwellPointCount = IldaDefaultSettings.ColorChangeDwellPointCount.DefaultValue
                SuggestedLongJumpDwellPoints = IldaDefaultSettings.AnalysisSuggestedJumpDwells.DefaultValue
                BlankedPoints = 0
                VisiblePoints = 0
                LongJumpsWithoutBlanking = 0
                SharpCornerCount = 0
            End Sub
        End Structure

        ''' <summary>
        ''' File-wide totals and recommendations built by Analyze; it lives only for one Analyze
        ''' call.
        ''' </summary>
        Private Structure IldaFileAnalysisSummary
            Public AverageBlankedPointsPerFrame As Double
            Public AverageLongJumpsPerFrame As Double
            Public AveragePointsPerFrame As Double
            Public AverageSharpCornersPerFrame As Double
            Public AverageVisiblePointsPerFrame As Double
            Public FrameNumberOfMaxPoints As Integer
            Public FrameNumberOfMaxSharpCorners As Integer
            Public MaxPointsInAnyFrame As Integer
            Public MaxSharpCornersInAnyFrame As Integer
            Public MinPointsInAnyFrame As Integer
            Public RecommendedColorChangeDwellPointCount As Integer
            Public RecommendedCornerDwellPointCount As Integer
            Public RecommendedFramesPerSecond As Double
            Public RecommendedLongJumpDwellPoints As Integer
            Public RecommendedLongJumpThreshold As Double
            Public RecommendedMaxAccelerationTier As String
            Public RecommendedMaxInterPointDistance As Double
            Public RecommendedMinAngleForCornerDwellDegrees As Double
            Public RecommendedRdpEpsilon As Double
            Public RecommendedScanRate As Double
            Public TotalFrames As Integer
            Public TotalLongJumpsWithoutBlanking As Integer
            Public TotalPointsAcrossAllFrames As Long
        End Structure
    End Class

    ' --- IldaSetting Base Class, Types, and Collection ---
    Public Class IldaSetting(Of T As {IComparable, IFormattable, IConvertible})
        ''' <summary>
        ''' Describes one tunable setting: its kind, default, allowed range and a prompt. T must be
        ''' a type Convert.ToDecimal accepts, since MinValueDec and MaxValueDec convert through it.
        ''' </summary>
        Public Enum eSettingType
            AnalysisSharpCornerThresholdDegrees
            AnalysisSuggestedJumpDwells
            ColorChangeDwellPointCount
            CornerDwellPointCount
            FPS
            LongJumpArrivalDwellPoints
            LongJumpDepartureDwellPoints
            LongJumpThreshold
            LoopCount
            MasterIntensity
            MaxInterPointDistance
            MinAngleForCornerDwellDegrees
            RdpEpsilon
            Scale
            TargetScannerPpsRate
        End Enum

        Private ReadOnly _prompt As String
        Public ReadOnly Property SettingType As eSettingType
        Public ReadOnly Property DefaultValue As T
        Public ReadOnly Property MaxValue As T
        Public ReadOnly Property MinValue As T

        ' Read-only properties for convenience and consistent UI presentation

        Public ReadOnly Property Name As String
            Get
                Return SettingType.ToString
            End Get
        End Property
        ''' <summary>
        ''' Falls back to the enum name when no prompt text was given; Description returns the same
        ''' text.
        ''' </summary>
        Public ReadOnly Property Prompt As String
            Get
                Return If(String.IsNullOrWhiteSpace(_prompt), Name, _prompt)
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return Prompt
            End Get
        End Property


        Public Sub New(kind As eSettingType, defaultVal As T, minVal As T, maxVal As T, Optional promptText As String = "")
            Me.SettingType = kind
            Me.DefaultValue = defaultVal
            Me.MinValue = minVal
            Me.MaxValue = maxVal
            Me._prompt = promptText
        End Sub

        ' Numeric type information
        Public ReadOnly Property MinValueDec As Decimal
            Get
                ' Decimal views of the range; for example, Byte 255 gives 255D and Double 1.5
                ' gives 1.5D.
                Return Convert.ToDecimal(MinValue)
            End Get
        End Property

        Public ReadOnly Property MaxValueDec As Decimal
            Get
                Return Convert.ToDecimal(MaxValue)
            End Get
        End Property

        ''' <summary>
        ''' True only for Double, Single and Decimal; Integer and Byte settings are whole numbers
        ''' only.
        ''' </summary>
        Public ReadOnly Property AllowDecimals As Boolean
            Get
                Return GetType(T) Is GetType(Double) OrElse
                       GetType(T) Is GetType(Single) OrElse
                       GetType(T) Is GetType(Decimal)
            End Get
        End Property

        ''' <summary>
        ''' Follows from MinValue. Each setting in IldaDefaultSettings has a minimum of 0 or more,
        ''' so all of them report False.
        ''' </summary>
        Public ReadOnly Property AllowNegative As Boolean
            Get
                Return MinValueDec < 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shared catalogue of setting descriptions and defaults; the private constructor prevents
    ''' instances. Helios.New, the analyzer and Helios.Status all read DefaultValue from here.
    ''' Nothing in this file checks values against MinValue or MaxValue.
    ''' </summary>
    Public NotInheritable Class IldaDefaultSettings
        ''' <summary>
        ''' Builds a short RTF document: a header with a font table, a bold title (\b ... \b0),
        ''' paragraph breaks (\par) and the closing brace.
        ''' </summary>
        Public Shared ReadOnly Property TroubleshootingRtfText As String
            Get
                Dim sb As New System.Text.StringBuilder()
                ' Standard RTF header for Word and WordPad
                sb.AppendLine("{\rtf1\ansi\deff0{\fonttbl{\f0 Segoe UI;}}\fs20")

                ' Section: Core Concepts
                sb.AppendLine("\b Troubleshooting Your Laser Display\b0\par\par")
                sb.AppendLine("The analyzer provides great starting settings, but you can override them here to fix common display issues.\par\par")

                sb.AppendLine("}")
                Return sb.ToString()
            End Get
        End Property
        ''' <summary>
        ''' Corner threshold used by Analyze both for frame analysis and for the recommended corner
        ''' angle, with the same default and range as MinAngleForCornerDwellDegrees.
        ''' </summary>
        Public Shared ReadOnly AnalysisSharpCornerThresholdDegrees As New IldaSetting(Of Double)(
                IldaSetting(Of Double).eSettingType.AnalysisSharpCornerThresholdDegrees, 150.0, 90.0, 179.0, "")
        Public Shared ReadOnly AnalysisSuggestedJumpDwells As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.AnalysisSuggestedJumpDwells, 1, 0, 10, "")
        Public Shared ReadOnly ColorChangeDwellPointCount As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.ColorChangeDwellPointCount, 2, 0, 20, "Color Change Dwell Points")
        Public Shared ReadOnly CornerDwellPointCount As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.CornerDwellPointCount, 2, 0, 20, "Corner Dwell Points")
        Public Shared ReadOnly FPS As New IldaSetting(Of Double)(
                IldaSetting(Of Double).eSettingType.FPS, 30.0, 1.0, 120.0, "Frames Per Second (FPS)")
        Public Shared ReadOnly LongJumpArrivalDwellPoints As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.LongJumpArrivalDwellPoints, 4, 0, 50, "Long Jump Arrival Dwells")
        Public Shared ReadOnly LongJumpDepartureDwellPoints As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.LongJumpDepartureDwellPoints, 4, 0, 50, "Long Jump Departure Dwells")
        ''' <summary>
        ''' Distance in raw coordinate units; Analyze passes this default to long-jump detection and
        ''' to the recommendation it applies.
        ''' </summary>
        Public Shared ReadOnly LongJumpThreshold As New IldaSetting(Of Double)(
                IldaSetting(Of Double).eSettingType.LongJumpThreshold, 2000.0, 0.0, 30000.0, "Long Jump Threshold")
        Public Shared ReadOnly LoopCount As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.LoopCount, 0, 0, 100, "Loop Count")
        Public Shared ReadOnly MasterIntensity As New IldaSetting(Of Byte)(
                IldaSetting(Of Byte).eSettingType.MasterIntensity, 255, 0, 255, "Master Intensity")
        Public Shared ReadOnly MaxInterPointDistance As New IldaSetting(Of Double)(
                IldaSetting(Of Double).eSettingType.MaxInterPointDistance, 150.0, 0.0, 5000.0, "Max Inter-Point Distance")
        Public Shared ReadOnly MinAngleForCornerDwellDegrees As New IldaSetting(Of Double)(
                IldaSetting(Of Double).eSettingType.MinAngleForCornerDwellDegrees, 150.0, 90.0, 179.0, "Min Angle for Corner Dwell (Degrees)")
        Public Shared ReadOnly RdpEpsilon As New IldaSetting(Of Double)(
                IldaSetting(Of Double).eSettingType.RdpEpsilon, 1.5, 0.0, 50.0, "RDP Epsilon")
        Public Shared ReadOnly Scale As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.Scale, 100, 10, 100, "Scale (%)")
        Public Shared ReadOnly TargetScannerPpsRate As New IldaSetting(Of Integer)(
                IldaSetting(Of Integer).eSettingType.TargetScannerPpsRate, 30000, 1000, 100000, "Target Scan Rate (PPS)")

        Private Sub New() ' Prevent instantiation
        End Sub
    End Class

    ''' <summary>
    ''' Holds the frames in file order plus the palettes read, keyed by the palette header's frame
    ''' number. Its shared name and value tables turn palette indices into display names and colors.
    ''' </summary>
    Private Class IldaFileData
        Inherits lorvitroBase

        ' Represents the 64 standard colors of a VGA palette, in order.
        Public Shared ReadOnly FullPaletteNames As List(Of String) = New List(Of String) From {
    "Red", "Red-Orange (1)", "Red-Orange (2)", "Red-Orange (3)", "Red-Orange (4)", "Orange (5)", "Orange (6)", "Orange (7)",
    "Yellow-Orange (8)", "Yellow-Orange (9)", "Yellow-Orange (10)", "Yellow-Orange (11)", "Yellow (12)", "Yellow (13)", "Yellow (14)", "Yellow (15)",
    "Yellow-Green", "Lime-Green (1)", "Lime-Green (2)", "Lime-Green (3)", "Lime-Green (4)", "Green (5)", "Green (6)", "Green (7)",
    "Green", "Green-Cyan (1)", "Green-Cyan (2)", "Green-Cyan (3)", "Green-Cyan (4)", "Cyan (5)", "Cyan (6)", "Cyan",
    "Sky-Blue (1)", "Sky-Blue (2)", "Sky-Blue (3)", "Sky-Blue (4)", "Blue (5)", "Blue (6)", "Blue (7)", "Deep-Blue",
    "Blue", "Blue-Violet (1)", "Blue-Violet (2)", "Violet (3)", "Violet (4)", "Violet (5)", "Violet (6)", "Magenta",
    "Magenta-Pink (1)", "Magenta-Pink (2)", "Magenta-Pink (3)", "Pink (4)", "Pink (5)", "Pink (6)", "Light-Pink (7)", "White",
    "Light-Gray 1", "Light-Gray 2", "Light-Gray 3", "Medium-Gray", "Dark-Gray 1", "Dark-Gray 2", "Dark-Gray 3", "Black"
}
        ''' <summary>
        ''' Looked up by ColorIndex in PenColor and PointRGB; each entry is an "R G B" string split
        ''' on spaces.
        ''' </summary>
        Public Shared ReadOnly FullPaletteValues As List(Of String) = New List(Of String) From {
    "255 0 0", "255 16 0", "255 32 0", "255 48 0", "255 64 0", "255 80 0", "255 96 0", "255 112 0", "255 128 0", "255 144 0",
    "255 160 0", "255 176 0", "255 192 0", "255 208 0", "255 224 0", "255 240 0", "255 255 0", "224 255 0", "192 255 0", "160 255 0",
    "128 255 0", "96 255 0", "64 255 0", "32 255 0", "0 255 0", "0 255 36", "0 255 73", "0 255 109", "0 255 146", "0 255 182",
    "0 255 219", "0 255 255", "0 227 255", "0 198 255", "0 170 255", "0 142 255", "0 113 255", "0 85 255", "0 56 255", "0 28 255",
    "0 0 255", "32 0 255", "64 0 255", "96 0 255", "128 0 255", "160 0 255", "192 0 255", "224 0 255", "255 0 255", "255 32 255",
    "255 64 255", "255 96 255", "255 128 255", "255 160 255", "255 192 255", "255 224 255", "255 255 255", "255 224 224", "255 192 192", "255 160 160",
    "255 128 128", "255 96 96", "255 64 64", "255 32 32", "0 0 0"
}
        ''' <summary>
        ''' Used only by IldaPoint.LineColor; each entry is an "R G B" string.
        ''' </summary>
        Public Shared ReadOnly StandardPalette As List(Of String) = New List(Of String) From {
 "255 0 0", "0 255 0", "0 0 255", "255 255 0",
 "0 255 255", "255 0 255", "255 255 255", "128 128 128",
 "255 128 0", "128 255 0", "0 255 128", "0 128 255",
 "128 0 255", "255 0 128"
}
        Public Frames As List(Of ILDAFrame) = New List(Of ILDAFrame)()
        ''' <summary>
        ''' Filled by ReadIldaFile's palette sections and read by ResolveTrueColorToPaletteIndex
        ''' while later true-color sections are read.
        ''' </summary>
        Public Palettes As Dictionary(Of UShort, List(Of Color)) = New Dictionary(Of UShort, List(Of Color))()
        Public Sub New()
            Me.Frames = New List(Of ILDAFrame)()
        End Sub
        ''' <summary>
        ''' One line per palette, with its key and color count.
        ''' </summary>
        Public ReadOnly Property PalleteInfo As lorvitroMessages
            Get
                Dim msgs As lorvitroMessages = StatusMessages("ILDAFile Palette Info")
                With msgs
                    .Store("<<Pallettes>>")
                    If Palettes.Count = 0 Then
                        .Store("No palettes found in the ILDA file.")
                    Else
                        For Each kvp As KeyValuePair(Of UShort, List(Of Color)) In Palettes
                            Dim paletteId As UShort = kvp.Key
                            Dim colors As List(Of Color) = kvp.Value
                            .Store($"Palette {paletteId.ToString}: {colors.Count.ToString} colors")
                        Next

                    End If
                End With
                Return msgs
            End Get
        End Property

        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim msgs As lorvitroMessages = StatusMessages("<IldaFileData Status>")

                With msgs
                    ' Report info about the collection of frames and shared palettes.
                    .Store($"Total Frames: {Frames.Count.ToString}")
                    .Chain(Me.PalleteInfo)
                End With
                Return msgs
            End Get
        End Property
    End Class
    ''' <summary>
    ''' A frame: its points in drawing order and the format code of the section it came from. Format
    ''' 2 frames hold palette entries instead of drawable points.
    ''' </summary>
    Public Class ILDAFrame
        Public Points As List(Of IldaPoint)
        Public FormatCode As Byte = 0 ' Can store Format 0, 1, 2, 4, 5 etc.
        Public Sub New()
            Me.Points = New List(Of IldaPoint)()
        End Sub

        ' Convenience constructor to pre-populate points
        Public Sub New(sourcePoints As List(Of IldaPoint), Optional frameFormat As Byte = 0)
            ' Copies the list, so the caller can clear or reuse its own list. Points are
            ' structures, so the new list holds independent copies.
            Me.Points = New List(Of IldaPoint)(sourcePoints)
            Me.FormatCode = frameFormat
        End Sub

        Public ReadOnly Property PointCount As Integer
            Get
                Return If(Points Is Nothing, 0, Points.Count)
            End Get
        End Property

        '-- Clone method to deep copy the frame and its points
        Public Function Clone() As ILDAFrame
            ' Deep copy with a new point list and copied points, so changes to the clone's points
            ' do not reach this frame.
            Dim newFrame As New ILDAFrame()
            newFrame.FormatCode = Me.FormatCode
            If Me.Points IsNot Nothing Then
                For Each originalPoint In Me.Points
                    newFrame.Points.Add(originalPoint.Clone())
                Next
            End If
            Return newFrame
        End Function

    End Class
    ''' <summary>
    ''' Snapshot produced by clsILDA.Info; it does not update when the frames change.
    ''' </summary>
    Public Class IldaInfo
        Inherits lorvitroBase

        Public File As String
        Public FrameCount As Integer
        Public IsValid As Boolean
        Public [Type] As eType

        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim msgs As lorvitroMessages = StatusMessages("<IldaInfo Status>")
                With msgs
                    .Store($"File: {File}")
                    .Store($"State: {IsValid.ToString}")
                    .Store($"Type: {[Type].ToString}")
                    .Store($"FrameCount: {FrameCount.ToString}")
                End With
                Return msgs
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Rewrites frames for scanning. Each non-palette frame goes through blanking-based
    ''' segmentation, the Ramer-Douglas-Peucker routine, color snapping, dwell insertion and
    ''' subdivision of long visible moves, and then gets a last-point flag. Report collects one
    ''' block per frame for the latest Optimize call.
    ''' </summary>
    Private Class IldaOptimizer
        Inherits lorvitroBase

        'the report - Add the msg reporting functionality
        Public Report As lorvitroMessages

        ' Helper function to calculate angle between three points (in degrees)
        Private Function CalculateAngleDegrees(p1 As IldaPoint, p2 As IldaPoint, p3 As IldaPoint) As Double
            ' p1 -- p2 -- p3
            ' p2 is the vertex
            ' Vector p2->p1  (A) and p2->p3 (B)
            Dim vA_x As Long = CLng(p1.X) - p2.X
            ' These subtractions run in Long, like vA_x above, so differences such as 32767 -
            ' (-32768) = 65535 stay exact.
            Dim vA_y As Long = CLng(p1.Y) - p2.Y
            Dim vB_x As Long = CLng(p3.X) - p2.X
            Dim vB_y As Long = CLng(p3.Y) - p2.Y

            ' This measures the angle between the two vectors leaving the vertex, as the shared
            ' CalculateAngleDegrees does. A straight run gives 180, a
            ' right-angle turn 90 and a hairpin 0. A MinAngleForCornerDwellDegrees of 150
            ' therefore selects turns sharper than 30 degrees from straight. Only X and Y are
            ' used.
            Dim dotProduct As Double = CDbl(vA_x) * vB_x + CDbl(vA_y) * vB_y
            Dim magA As Double = Math.Sqrt(CDbl(vA_x) * vA_x + CDbl(vA_y) * vA_y)
            Dim magB As Double = Math.Sqrt(CDbl(vB_x) * vB_x + CDbl(vB_y) * vB_y)

            If magA = 0 OrElse magB = 0 Then
                Return 180.0 ' No angle if one vector has no length (degenerate case)
            End If

            Dim cosTheta As Double = dotProduct / (magA * magB)
            ' Clamp cosTheta due to potential floating point inaccuracies
            cosTheta = Math.Max(-1.0, Math.Min(1.0, cosTheta))
            Dim angleRad As Double = Math.Acos(cosTheta)
            Return angleRad * (180.0 / Math.PI)
        End Function

        ' Helper function for distance
        Private Function Distance(p1 As IldaPoint, p2 As IldaPoint) As Double
            ' 2D distance only, with Z ignored, unlike the shared 3D Distance; used for the
            ' long-jump arrival test and for subdivision.
            Dim dx As Double = CDbl(p1.X) - p2.X
            Dim dy As Double = CDbl(p1.Y) - p2.Y
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        Public Sub New()
            MyBase.New()
        End Sub
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim msgs As lorvitroMessages = StatusMessages("Status")
                If Report IsNot Nothing Then
                    msgs.Chain(Report)
                End If
                Return msgs
            End Get
        End Property
        ''' <summary>
        ''' When FPS and scan rate are both positive, the point budget per frame is rate / FPS, for
        ''' example 30000 / 30 = 1000. Each frame is optimized with config or, if it is over budget,
        ''' with a clone scaled by its overload ratio. The optimized frame then replaces the
        ''' original in frameList.
        ''' </summary>
        Public Sub Optimize(frameList As List(Of ILDAFrame), config As Helios)
            ' A new report is created on each call, so only the latest run is kept.
            Me.Report = New lorvitroMessages("<OptimizerReport>") ' Initialize the report object

            ' --- Initialization ---
            ' Apply FPS and Scan Rate logic to calculate dynamic targets
            Dim useFpsTargeting As Boolean = False
            Dim targetPointsPerFrame As Double = 0
            If config.FPS > 0 AndAlso config.TargetScannerPpsRate > 0 Then
                targetPointsPerFrame = config.TargetScannerPpsRate / config.FPS
                If targetPointsPerFrame > 0 Then
                    useFpsTargeting = True
                    Report.Store($"FPS Targeting Active: Aiming for ~{targetPointsPerFrame:F0} points/frame.")
                End If
            End If

            For fIdx As Integer = 0 To frameList.Count - 1
                Dim currentFrame As ILDAFrame = frameList(fIdx)
                ' Palette frames (format 2) and Nothing entries are left in place untouched.
                If currentFrame IsNot Nothing AndAlso currentFrame.FormatCode <> 2 Then
                    Dim currentHelios As Helios = config

                    ' Dynamically adjust helios settings for this frame if FPS targeting is active

                    Dim frameReport As lorvitroMessages = StatusMessages($"<OptimizerFrameReport Frame='{fIdx.ToString}'>")

                    If useFpsTargeting AndAlso currentFrame.PointCount > targetPointsPerFrame Then
                        ' If frame has more points than target, make optimization more aggressive for this frame.
                        currentHelios = config.Clone()
                        ' Example: 2500 points against a budget of 1000 gives a ratio of 2.5,
                        ' turning epsilon 1.5 into 3.75 and inter-point distance 150 into 375 for
                        ' this frame only. config keeps its values because only the clone is
                        ' changed.
                        Dim ratio As Double = currentFrame.PointCount / targetPointsPerFrame
                        If ratio > 1 Then
                            currentHelios.RdpEpsilon = currentHelios.RdpEpsilon * ratio
                            currentHelios.MaxInterPointDistance = currentHelios.MaxInterPointDistance * ratio
                        End If
                    End If
                    Dim result As Tuple(Of ILDAFrame, lorvitroMessages) = OptimizeFrame(currentFrame, currentHelios, frameReport)
                    frameList(fIdx) = result.Item1
                    Report.Chain(result.Item2)


                End If
            Next

        End Sub
        ''' <summary>
        ''' Runs the passes in a fixed order: segment by blanking, pass each run through
        ''' RamerDouglasPeucker.Simplify, snap colors at blank-to-visible transitions, insert
        ''' dwells, subdivide long visible moves, then flag the last point. Frames with fewer than
        ''' three points come back unchanged as clones. The returned frame keeps the original format
        ''' code.
        ''' </summary>
        Private Function OptimizeFrame(originalFrame As ILDAFrame, config As Helios, frameReport As lorvitroMessages) As Tuple(Of ILDAFrame, lorvitroMessages)
            frameReport.Store($"OriginalPointCount: {originalFrame.PointCount.ToString}")

            If originalFrame Is Nothing OrElse originalFrame.PointCount < 3 Then Return New Tuple(Of ILDAFrame, lorvitroMessages)(originalFrame.Clone, frameReport)

            ' Both settings are multiplied by 16 before use: epsilon 1.5 becomes 24 and an
            ' inter-point distance of 150 becomes 2400.
            Dim scaledRdpEpsilon As Double = config.RdpEpsilon * 16.0 ' Direct epsilon scaling from configuration. This sets the fidelity level of the RDP algorithm.
            Dim scaledMaxInterPointDistance As Double = config.MaxInterPointDistance * 16.0 ' Distance threshold used when injecting intermediate points.

            ' --- Pass 0: Segment the frame's points by their Blanking Status ---
            Dim pointSegments As New List(Of List(Of IldaPoint))()
            ' Splits the points into consecutive runs of equal blanking state; for example,
            ' visible, visible, blanked, blanked, visible gives three runs. Each run is processed
            ' on its own, so blanked and visible points never share a run.
            If originalFrame.PointCount > 0 Then
                pointSegments.Add(New List(Of IldaPoint)())
                Dim currentBlankingStatus As Boolean = originalFrame.Points(0).IsBlanking
                For Each currentPoint In originalFrame.Points
                    If currentPoint.IsBlanking <> currentBlankingStatus Then
                        ' Start of a new segment
                        pointSegments.Add(New List(Of IldaPoint)())
                        currentBlankingStatus = currentPoint.IsBlanking
                    End If
                    ' Add point to the current (last) segment
                    pointSegments.Last().Add(currentPoint)
                Next
            End If

            ' --- Pass 1: Point Simplification (Ramer-Douglas-Peucker) on visible and blanking segments ---
            Dim simplifiedPointsList As New List(Of IldaPoint)()
            Dim rdp_VisiblePointsIn As Integer = 0, rdp_VisiblePointsOut As Integer = 0
            Dim rdp_BlankingPointsIn As Integer = 0, rdp_BlankingPointsOut As Integer = 0

            For Each segment In pointSegments
                If segment.Count > 0 Then
                    Dim isBlankingSegment As Boolean = segment(0).IsBlanking
                    If Not isBlankingSegment Then ' Visible Segment
                        rdp_VisiblePointsIn += segment.Count

                        ' Visible runs go through Simplify with the scaled epsilon, and an epsilon
                        ' of 0 keeps the run as it is. The point counts in and out are reported.
                        Dim finalSegment = If(scaledRdpEpsilon > 0, RamerDouglasPeucker.Simplify(segment, scaledRdpEpsilon), segment)

                        simplifiedPointsList.AddRange(finalSegment)
                        rdp_VisiblePointsOut += finalSegment.Count
                    Else ' Blanking Segment
                        rdp_BlankingPointsIn += segment.Count

                        ' Blanked runs use twice the epsilon, but at least 3; for example, scaled
                        ' 24 gives 48 and scaled 1 gives 3.
                        Dim finalSegment = If(scaledRdpEpsilon > 0, RamerDouglasPeucker.Simplify(segment, Math.Max(scaledRdpEpsilon * 2.0, 3.0)), segment)

                        simplifiedPointsList.AddRange(finalSegment)
                        rdp_BlankingPointsOut += finalSegment.Count
                    End If
                End If
            Next

            If scaledRdpEpsilon > 0 Then
                frameReport.Store($"RDP Visible: {rdp_VisiblePointsIn.ToString} -> {rdp_VisiblePointsOut.ToString} points.")
                frameReport.Store($"RDP Blanking: {rdp_BlankingPointsIn.ToString} -> {rdp_BlankingPointsOut.ToString} points.")
            End If

            ' --- Pass 1.5: Color Snapping ---
            For i As Integer = 1 To simplifiedPointsList.Count - 1
                ' At each blank-to-visible step, a first visible point with index 63 or 0 takes
                ' the first later index in the same visible run that is neither; if there is none,
                ' it is left alone. Example: indices 0, 0, 12 after a blank become 12, 0, 12,
                ' since only the first point is changed.
                Dim p_prev = simplifiedPointsList(i - 1)
                Dim p_curr = simplifiedPointsList(i)

                If p_prev.IsBlanking AndAlso Not p_curr.IsBlanking Then
                    If p_curr.ColorIndex = 63 OrElse p_curr.ColorIndex = 0 Then
                        Dim targetColor As Byte = p_curr.ColorIndex
                        For j As Integer = i + 1 To simplifiedPointsList.Count - 1
                            If simplifiedPointsList(j).IsBlanking Then Exit For
                            If simplifiedPointsList(j).ColorIndex <> 63 AndAlso simplifiedPointsList(j).ColorIndex <> 0 Then
                                targetColor = simplifiedPointsList(j).ColorIndex
                                Exit For
                            End If
                        Next

                        If p_curr.ColorIndex <> targetColor Then
                            Dim pointToModify = simplifiedPointsList(i)
                            pointToModify.ColorIndex = targetColor
                            simplifiedPointsList(i) = pointToModify
                        End If
                    End If
                End If
            Next

            ' --- Pass 2: Dwell Point Generation ---
            Dim dwellPointsList As New List(Of IldaPoint)()
            Dim colorDwellsAdded As Integer = 0
            Dim cornerDwellsAdded As Integer = 0
            Dim longJumpDwellsAdded As Integer = 0

            ' Dwells are inserted only for more than two points. The first and last points are
            ' copied without dwell checks, since each check needs a neighbour on both sides.
            If simplifiedPointsList.Count > 2 Then
                dwellPointsList.Add(simplifiedPointsList(0))

                ' For each inner point, departure dwells go before it when it is visible and the
                ' next point is blanked, and corner dwells go after it at sharp visible corners.
                ' When it is blanked and the next point is visible, arrival and color dwells go
                ' after it at the next point's position. No departure or corner dwell is added at
                ' a point that shares its position with either neighbour.
                For i As Integer = 1 To simplifiedPointsList.Count - 2
                    Dim p_prev = simplifiedPointsList(i - 1)
                    Dim currentPoint As IldaPoint = simplifiedPointsList(i)
                    Dim nextPoint As IldaPoint = simplifiedPointsList(i + 1)

                    ' Calculate angle only if, PREV, CURR, NEXT all VISIBLE and no duplicates
                    Dim currentIsDuplicate As Boolean = currentPoint.IsGeometricallyIdentical(p_prev) OrElse currentPoint.IsGeometricallyIdentical(nextPoint)

                    ' --- LONG JUMP DEPARTURE DWELL ---
                    If Not currentPoint.IsBlanking AndAlso nextPoint.IsBlanking AndAlso config.LongJumpDepartureDwellPoints > 0 AndAlso Not currentIsDuplicate Then
                        ' This is a visible "departure point" before a blank jump.
                        For dc As Integer = 1 To config.LongJumpDepartureDwellPoints
                            ' Departure copies are visible, have the last-point bit cleared and
                            ' are added before the original, whatever the jump length; with 4
                            ' departure dwells the point appears 5 times in a row.
                            dwellPointsList.Add(New IldaPoint(currentPoint, False))
                            longJumpDwellsAdded += 1
                        Next
                    End If

                    dwellPointsList.Add(currentPoint) ' Add the original point.

                    ' --- SHARP CORNER DWELL ---
                    If config.CornerDwellPointCount > 0 AndAlso Not p_prev.IsBlanking AndAlso Not currentPoint.IsBlanking AndAlso Not nextPoint.IsBlanking AndAlso Not currentIsDuplicate Then
                        ' Uses the optimizer's 2D angle. With the default of 150, any turn of more
                        ' than 30 degrees from straight gets CornerDwellPointCount extra copies
                        ' after the point.
                        If CalculateAngleDegrees(p_prev, currentPoint, nextPoint) < config.MinAngleForCornerDwellDegrees Then
                            For dc As Integer = 1 To config.CornerDwellPointCount
                                dwellPointsList.Add(New IldaPoint(currentPoint, False))
                                cornerDwellsAdded += 1
                            Next
                        End If
                    End If

                    ' --- LONG JUMP ARRIVAL AND COLOR DWELLS ---
                    If currentPoint.IsBlanking AndAlso Not nextPoint.IsBlanking Then
                        ' Check for long jump blanking and add dwell
                        Dim jumpDistance As Double = Distance(currentPoint, nextPoint)
                        ' Arrival and color dwells are skipped when the next point is already
                        ' repeated by the one after it. The jump length is measured in 2D from the
                        ' blanked point to the next visible point.
                        Dim arrivalIsDuplicate As Boolean = i + 2 < simplifiedPointsList.Count AndAlso nextPoint.IsGeometricallyIdentical(simplifiedPointsList(i + 2))

                        ' --- LONG JUMP ARRIVAL DWELL ---
                        If jumpDistance > config.LongJumpThreshold AndAlso config.LongJumpArrivalDwellPoints > 0 AndAlso Not arrivalIsDuplicate Then
                            ' Arrival dwells are blanked points at the destination carrying the
                            ' blanked point's color index, while color dwells (below) use the
                            ' destination's index. Example: a 3000-unit jump with threshold 2000,
                            ' 4 arrival dwells and 2 color dwells puts 6 blanked points at the
                            ' destination before the visible point.
                            For dc As Integer = 1 To config.LongJumpArrivalDwellPoints
                                dwellPointsList.Add(New IldaPoint(nextPoint.X, nextPoint.Y, currentPoint.ColorIndex, True))
                                longJumpDwellsAdded += 1
                            Next
                        End If

                        ' --- COLOR CHANGE DWELL ---
                        If config.ColorChangeDwellPointCount > 0 AndAlso Not arrivalIsDuplicate Then
                            For dc As Integer = 1 To config.ColorChangeDwellPointCount
                                dwellPointsList.Add(New IldaPoint(nextPoint.X, nextPoint.Y, nextPoint.ColorIndex, True))
                                colorDwellsAdded += 1
                            Next
                        End If
                    End If
                Next
                ' The last point is added after the loop, without dwell checks.
                dwellPointsList.Add(simplifiedPointsList.Last())

                If colorDwellsAdded > 0 Then frameReport.Store($"Added {colorDwellsAdded.ToString} color dwells.")
                If cornerDwellsAdded > 0 Then frameReport.Store($"Added {cornerDwellsAdded.ToString} corner dwells.")
                If longJumpDwellsAdded > 0 Then frameReport.Store($"Added {longJumpDwellsAdded.ToString} long jump dwells.")

            Else
                dwellPointsList.AddRange(simplifiedPointsList)
            End If

            ' --- Pass 3: Max Inter-Point Distance Filter ---
            Dim finalPointsThroughMaxDistance As New List(Of IldaPoint)()
            Dim interPointPointsAdded As Integer = 0
            ' Subdivides moves that start at a visible point and are longer than the scaled
            ' distance; moves starting at a blanked point are copied unchanged. Nothing is done
            ' when the distance is 0 or fewer than two points remain.
            If scaledMaxInterPointDistance > 0 AndAlso dwellPointsList.Count > 1 Then
                ' Add the very first point of this pass without modification
                finalPointsThroughMaxDistance.Add(dwellPointsList(0))

                ' Iterate through the segments, starting from the first segment (between pt[0] and pt[1])
                For i As Integer = 1 To dwellPointsList.Count - 1
                    Dim p_previous As IldaPoint = dwellPointsList(i - 1)
                    Dim p_current As IldaPoint = dwellPointsList(i)
                    Dim segmentLength As Double = Distance(p_previous, p_current)

                    If Not p_previous.IsBlanking AndAlso segmentLength > scaledMaxInterPointDistance Then
                        ' Segment is too long and visible, subdivide it.
                        Dim numSubSegments As Integer = CInt(Math.Ceiling(segmentLength / scaledMaxInterPointDistance))

                        ' The number of pieces is the length divided by the limit, rounded up; for
                        ' example, 5000 against 2400 gives 3 pieces and 2 inserted points at 1/3
                        ' and 2/3 of the way. Inserted points are visible copies of the start
                        ' point, even when the destination is blanked.
                        If numSubSegments > 1 Then
                            For k As Integer = 1 To numSubSegments - 1
                                Dim lerpFactor As Double = CDbl(k) / numSubSegments
                                ' Interpolating between two Short values stays within Short
                                ' range, and CShort rounds to the nearest integer. The
                                ' inserted points copy the start point's colour and RGB, with
                                ' X, Y and Z interpolated.
                                Dim intermediateX As Short = CShort(p_previous.X + lerpFactor * (CInt(p_current.X) - p_previous.X))
                                Dim intermediateY As Short = CShort(p_previous.Y + lerpFactor * (CInt(p_current.Y) - p_previous.Y))
                                Dim intermediateZ As Short = CShort(p_previous.Z + lerpFactor * (CInt(p_current.Z) - p_previous.Z))

                                ' Add the new intermediate point (it's visible and inherits the color of the start of the segment)
                                finalPointsThroughMaxDistance.Add(New IldaPoint(p_previous, False) With {.X = intermediateX, .Y = intermediateY, .Z = intermediateZ})
                                interPointPointsAdded += 1
                            Next
                        End If
                    End If

                    ' Add the original destination point for the current segment
                    finalPointsThroughMaxDistance.Add(p_current)
                Next
                If interPointPointsAdded > 0 Then frameReport.Store($"Added {interPointPointsAdded.ToString} points for max distance spacing.")
            Else
                finalPointsThroughMaxDistance.AddRange(dwellPointsList)
            End If

            ' --- Final Assembly and Status Flag Setting ---
            Dim finalPointsList As List(Of IldaPoint) = finalPointsThroughMaxDistance
            ' The final point always carries the last-point bit; bits already set on other points
            ' are left as they are.
            If finalPointsList.Count > 0 Then
                Dim lastPoint As IldaPoint = finalPointsList(finalPointsList.Count - 1)
                lastPoint.IsLastPoint = True
                finalPointsList(finalPointsList.Count - 1) = lastPoint
            End If

            frameReport.Store($"FinalPointCount: {finalPointsList.Count.ToString}")

            Return New Tuple(Of ILDAFrame, lorvitroMessages)(New ILDAFrame(finalPointsList, originalFrame.FormatCode), frameReport)
        End Function

    End Class

    ''' <summary>
    ''' Ramer-Douglas-Peucker routine working on X and Y only; Z, color and status play no part in
    ''' choosing points. The private constructor prevents instances.
    ''' </summary>
    Public NotInheritable Class RamerDouglasPeucker
        Private Sub New()
        End Sub

        ' Helper function for distance
        Private Shared Function Distance(p1 As IldaPoint, p2 As IldaPoint) As Double
            ' 2D distance, used when the chord has zero length.
            Dim dx As Double = CDbl(p2.X) - p1.X
            Dim dy As Double = CDbl(p2.Y) - p1.Y
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        ' Helper function for perpendicular distance of a point to a line segment
        Private Shared Function PerpendicularDistance(pt As IldaPoint, lineStart As IldaPoint, lineEnd As IldaPoint) As Double
            ' Distance from pt to the infinite line through the two points: |dy*x - dx*y + x2*y1 -
            ' y2*x1| divided by the chord length. Example: the line (0,0)-(10,0) and point (5,3)
            ' give |0 - 30 + 0 - 0| / 10 = 3.
            Dim dx As Double = CDbl(lineEnd.X) - lineStart.X
            Dim dy As Double = CDbl(lineEnd.Y) - lineStart.Y

            If dx = 0 AndAlso dy = 0 Then ' lineStart and lineEnd are the same point
                Return Distance(pt, lineStart)
            End If

            Dim num As Double = Math.Abs(dy * pt.X - dx * pt.Y + CDbl(lineEnd.X) * lineStart.Y - CDbl(lineEnd.Y) * lineStart.X)
            Dim den As Double = Math.Sqrt(dx * dx + dy * dy)
            If den = 0 Then Return 0 ' Avoid division by zero if lineStart and lineEnd are identical
            Return num / den
        End Function

        ' Recursive RDP algorithm
        Private Shared Function RdpRecursive(pointList As List(Of IldaPoint), epsilon As Double) As List(Of IldaPoint)
            ' Finds the interior point farthest from the chord between the first and last points,
            ' with the first index winning on ties. If that distance exceeds epsilon, the list is
            ' split there and both halves are processed the same way.
            Dim dMax As Double = 0.0
            Dim index As Integer = 0
            Dim endIndex As Integer = pointList.Count - 1

            For i As Integer = 1 To endIndex - 1
                Dim d As Double = PerpendicularDistance(pointList(i), pointList(0), pointList(endIndex))
                If d > dMax Then
                    index = i
                    dMax = d
                End If
            Next

            Dim resultList As New List(Of IldaPoint)()
            If dMax > epsilon Then
                ' Recursive Call
                Dim recResults1 As List(Of IldaPoint) = RdpRecursive(pointList.GetRange(0, index + 1), epsilon)
                Dim recResults2 As List(Of IldaPoint) = RdpRecursive(pointList.GetRange(index, endIndex - index + 1), epsilon)

                ' Build the result list
                resultList.AddRange(recResults1.Take(recResults1.Count - 1))
                ' The split point ends the first half and starts the second, so the first half's
                ' last element is dropped to keep that point only once.
                resultList.AddRange(recResults2)
            Else
                Return pointList
            End If

            Return resultList
        End Function

        ' Public entry point for RDP simplification
        Public Shared Function Simplify(pointList As List(Of IldaPoint), epsilon As Double) As List(Of IldaPoint)
            ' Lists of fewer than three points come back as a new list with the same points;
            ' longer lists go to RdpRecursive.
            If pointList Is Nothing OrElse pointList.Count < 3 Then
                Return New List(Of IldaPoint)(pointList)
            End If
            Return RdpRecursive(pointList, epsilon)
        End Function
    End Class

    ''' <summary>
    ''' Each report mode is a single bit, so modes combine with Or and are tested with HasFlag.
    ''' amAll is the Or of the four report modes, so every report section is written; it does
    ''' not include amApply.
    ''' </summary>
    Public Enum AnalysisMode
        amNone = 0
        amFrameSummary = 1
        amFileSummary = 2
        amRecommends = 4
        amNotes = 8
        amAll = amFrameSummary Or amFileSummary Or amRecommends Or amNotes
        amApply = 32
    End Enum

    Public Enum eType
        etSingle
        etMulti
    End Enum

End Class
