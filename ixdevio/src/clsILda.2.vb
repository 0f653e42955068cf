' Loads laser-show frames from binary ILDA (.ild) files or from CSV point dumps into a list of
' ILDAFrame objects holding IldaPoint values, and can draw, analyze, optimize and write them back.
' Loading fills _FileData, overwrites _Header with each section header and logs every header field
' to _Report. Analyze runs IldaAnalyzer, which trial-optimizes a clone of the densest frame to
' tune settings and may write them into a Helios config; Optimize replaces each frame with a
' simplified, dwell-augmented copy. SaveIlda writes one header per frame plus a terminator, and
' SaveSubsetIlda reuses it through a temporary instance.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Partial Public Class clsILDA
    Inherits lorvitroBase
    Implements IDisposable

    ''' <summary>
    ''' Holds the fields of one 32-byte ILDA section header as ReadIldaFile parses them; after a CSV
    ''' load _Header is the all-default structure. The public CompanyName, FrameOrObjectName and
    ''' ScannerHead properties read and write the copy kept in _Header.
    ''' </summary>
    Private Structure IldaHeader
        Public CompanyName As String        ' 8 bytes, Offset 10-17
        Public FormatCode As UInt32         ' 4 bytes, Offset 4-7 (Big Endian, actual format is last byte)
        Public FrameOrObjectName As String  ' 8 bytes, Offset 18-25
        Public FrameOrObjectNumber As UInt16 ' 2 bytes, Offset 28-29
        Public Magic As String              ' 4 bytes, Offset 0-3 "ILDA"
        Public NumberOfRecords As UInt16    ' 2 bytes, Offset 26-27
        Public Reserved4 As Byte            ' 1 byte,  Offset 31
        Public ScannerHead As Byte          ' 1 byte,  Offset 30
        Public TotalFramesOrObjects As UInt16 ' 2 bytes, Offset 30-31
        ''' <summary>
        ''' Masks off everything but the lowest byte: a raw FormatCode of &amp;H00000104 yields 4,
        ''' so higher bytes never influence how records are parsed.
        ''' </summary>
        Public ReadOnly Property ActualFormatCode As Byte
            Get
                Return CByte(FormatCode And &HFF)
            End Get
        End Property
        ''' <summary>
        ''' Bytes per data record for the format, used by ReadIldaFile to check that a whole section
        ''' fits in the file and to seek past format 3 or unknown sections. A return of 0 means the
        ''' size is unknown, and the reader then halts on a non-empty section rather than guess its
        ''' length. Example: format 4 with 100 records requires 1000 bytes after the header.
        ''' </summary>
        Public ReadOnly Property ExpectedRecordSize As Integer
            Get
                Select Case ActualFormatCode
                    ' Matches what the format 0 branch reads per record: three 2-byte coordinates,
                    ' a status byte and a colour index byte.
                    Case 0 : Return 8  ' 3D unpacked
                    Case 1 : Return 8  ' 2D unpacked
                    ' One red, one green and one blue byte per palette entry.
                    Case 2 : Return 3  ' Palette
                    ' Three 2-byte coordinates, a status byte and blue, green and red bytes, the
                    ' ten bytes the format 4 branch reads per record.
                    Case 4 : Return 10 ' 3D TrueColor
                    Case 5 : Return 8  ' 2D TrueColor
                    Case 3 : Return 9  ' 2D TrueColorUnaligned
                    Case Else : Return 0
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Compares the four magic bytes, decoded as ASCII, with ILDA_MAGIC_NUMBER; a freshly reset
        ''' header has Magic Nothing, and ReadIldaFile halts at the first header that fails this
        ''' test.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Magic = ILDA_MAGIC_NUMBER
            End Get
        End Property
        ''' <summary>
        ''' Summarizes the header for status output; with a bad magic only the magic is reported,
        ''' because ReadIldaFile stops before reading the remaining fields of such a header.
        ''' </summary>
        Public ReadOnly Property Status As lorvitroStack
            Get
                Dim retval As New lorvitroStack("<IldaHeader Status>")
                With retval
                    If IsValid Then
                        .Push($"Valid ILDA Header: Magic={Magic}", lorvitroMessage.eSeverity.msInfo)
                        .Push($"FormatCode={ActualFormatCode.ToString}", lorvitroMessage.eSeverity.msInfo)
                        ' NUL padding is shown as spaces so names read from zero-padded fields
                        ' print cleanly.
                        .Push("FrameOrObjectName=" & Replace(FrameOrObjectName, Chr(0), " "), lorvitroMessage.eSeverity.msInfo)
                    Else
                        .Push($"Invalid ILDA Header: Magic={Magic}", lorvitroMessage.eSeverity.msInfo)
                    End If
                End With
                Return retval
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Converts a string to exactly length ASCII bytes for the fixed-width name fields: Nothing
    ''' becomes empty, short values are padded with spaces and long ones are cut. Example: "Laser"
    ''' with length 8 gives the five letters followed by three spaces, and a ten-character name
    ''' keeps its first eight. Encoding.ASCII turns each non-ASCII character into '?', so the byte
    ''' count still equals length.
    ''' </summary>
    Private Shared Function PadFixedString(input As String, length As Integer) As Byte()
        Dim result As String = If(input, "").PadRight(length, " "c)
        If result.Length > length Then result = result.Substring(0, length)
        Return Encoding.ASCII.GetBytes(result)
    End Function
    ''' <summary>
    ''' BitConverter returns bytes in host order, little-endian on the usual x86 and x64 machines;
    ''' reversing gives the big-endian order ILDA uses. Example: -2 (&amp;HFFFE) is written as FF
    ''' FE.
    ''' </summary>
    Private Shared Sub WriteInt16BE(writer As BinaryWriter, val As Int16)
        Dim b = BitConverter.GetBytes(val)
        Array.Reverse(b)
        writer.Write(b)
    End Sub
    ''' <summary>
    ''' Same reversal for unsigned 16-bit values, used for record counts and frame numbers: 300 is
    ''' written as 01 2C.
    ''' </summary>
    Private Shared Sub WriteUInt16BE(writer As BinaryWriter, val As UInt16)
        Dim b = BitConverter.GetBytes(val)
        Array.Reverse(b)
        writer.Write(b)
    End Sub
    ''' <summary>
    ''' Writes the 4-byte format code field; format 4 goes out as 00 00 00 04, which ReadIldaFile
    ''' reads back through ActualFormatCode as 4.
    ''' </summary>
    Private Shared Sub WriteUInt32BE(writer As BinaryWriter, val As UInt32)
        Dim b = BitConverter.GetBytes(val)
        Array.Reverse(b)
        writer.Write(b)
    End Sub
    ''' <summary>
    ''' Reads and writes the copy in _Header, so after a load it reflects the last header read.
    ''' Values longer than 8 characters are cut to the field width and Nothing is stored as an empty
    ''' string; SaveIlda writes this one value into every frame header.
    ''' </summary>
    Public Property CompanyName As String
        Get
            Return _Header.CompanyName
        End Get
        Set
            If Value IsNot Nothing AndAlso Value.Length > 8 Then
                Value = Value.Substring(0, 8)
            End If
            _Header.CompanyName = If(Value, "")
        End Set
    End Property
    ''' <summary>
    ''' Same eight-character rule as CompanyName; since only this single value is kept and SaveIlda
    ''' writes it into every frame header, per-frame names read from a file are not preserved beyond
    ''' the last header.
    ''' </summary>
    Public Property FrameOrObjectName As String
        Get
            Return _Header.FrameOrObjectName
        End Get
        Set
            If Value IsNot Nothing AndAlso Value.Length > 8 Then
                Value = Value.Substring(0, 8)
            End If
            _Header.FrameOrObjectName = If(Value, "")
        End Set
    End Property
    ''' <summary>
    ''' Single byte that SaveIlda writes into every frame header; the terminator header always gets
    ''' 0 instead.
    ''' </summary>
    Public Property ScannerHead As Byte
        Get
            Return _Header.ScannerHead
        End Get
        Set
            _Header.ScannerHead = Value
        End Set
    End Property
    ''' <summary>
    ''' Only non-empty names and a supplied scanner head are applied, so calling with the defaults
    ''' leaves all three values as they were, and a name cannot be cleared through this method.
    ''' </summary>
    Public Sub UpdateMetadata(Optional companyName As String = "", Optional frameName As String = "", Optional scannerHead As Byte? = Nothing)
        If Not String.IsNullOrEmpty(companyName) Then Me.CompanyName = companyName
        If Not String.IsNullOrEmpty(frameName) Then Me.FrameOrObjectName = frameName
        If scannerHead.HasValue Then Me.ScannerHead = scannerHead.Value
    End Sub

    ''' <summary>
    ''' True once Dispose has run, after which the cached bitmap has been released.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Standard dispose pattern: the only resource released is the cached _bitmap built by the
    ''' Bitmap property. disposedValue makes repeated calls do nothing, and a call with disposing
    ''' False leaves managed objects untouched.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Dispose managed resources 
                If _bitmap IsNot Nothing Then
                    _bitmap.Dispose()
                    _bitmap = Nothing
                End If
            End If
            disposedValue = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do NOT change this code.
        Dispose(True)
        ' Nothing is left for a finalizer after an explicit Dispose, so the object is taken off
        ' the finalization queue.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Info reports etMulti when the loaded data has more than one frame, palette frames included,
    ''' and etSingle otherwise.
    ''' </summary>
    Public Enum eType
        etSingle = 0
        etMulti = 1
    End Enum
    ''' <summary>
    ''' Bit flags: each member is a separate bit, so callers combine them with Or and
    ''' IldaAnalyzer.Analyze tests each with HasFlag. amApply controls whether recommendations are
    ''' written into the config; the others select which report sections are produced.
    ''' </summary>
    Public Enum AnalysisMode
        amNone = 0
        amFrameSummary = 1 << 0
        amFileSummary = 1 << 1
        amRecommends = 1 << 2
        amNotes = 1 << 3
        amAll = 1 << 4
        amApply = 1 << 5
    End Enum
    ''' <summary>
    ''' Returns the angle at p1 between the directions to p0 and p2 in the X/Y plane, ignoring Z:
    ''' 180 means the points lie straight, small values are sharp turns. Example: p0 (0,0), p1
    ''' (10,0), p2 (10,10) give vectors (-10,0) and (0,10), dot product 0, so 90 degrees; turning
    ''' straight back to (0,0) gives cosine 1 and 0 degrees.
    ''' </summary>
    Private Shared Function CalculateAngleDegrees(p0 As IldaPoint, p1 As IldaPoint, p2 As IldaPoint) As Double
        ' Vector 1 (p1 to p0)
        Dim v1x As Double = CDbl(p0.X) - p1.X
        ' Converting to Double before subtracting keeps differences such as 32767 minus -32768
        ' from overflowing Short arithmetic.
        Dim v1y As Double = CDbl(p0.Y) - p1.Y
        ' Vector 2 (p1 to p2)
        Dim v2x As Double = CDbl(p2.X) - p1.X
        Dim v2y As Double = CDbl(p2.Y) - p1.Y
        Dim v1_mag As Double = Math.Sqrt(v1x * v1x + v1y * v1y)
        Dim v2_mag As Double = Math.Sqrt(v2x * v2x + v2y * v2y)
        ' A zero-length side has no direction; answering 180 keeps repeated points from being
        ' counted as sharp corners in AnalyzeFrame.
        If v1_mag < Double.Epsilon OrElse v2_mag < Double.Epsilon Then
            Return 180.0 ' Effectively a straight line or one point segment, 180 degrees (not sharp)
        End If
        Dim dot_product As Double = v1x * v2x + v1y * v2y
        ' Clamp dot_product to avoid domain errors with Acos
        Dim cosTheta As Double = dot_product / (v1_mag * v2_mag)
        ' Math.Acos returns NaN outside -1..1, and a NaN angle would compare False against every
        ' threshold, so rounding noise must not push the ratio past the limits.
        cosTheta = Math.Max(-1.0, Math.Min(1.0, cosTheta))
        Return Math.Acos(cosTheta) * (180.0 / Math.PI)
    End Function
    ''' <summary>
    ''' Calculates the distance between two IldaPoints.
    ''' </summary>
    Private Shared Function Distance(p1 As IldaPoint, p2 As IldaPoint) As Double
        ' Uses all three axes, so Z differences count toward the long-jump test in AnalyzeFrame,
        ' whereas IldaOptimizer's own Distance ignores Z.
        Dim dx As Double = CDbl(p1.X) - p2.X
        Dim dy As Double = CDbl(p1.Y) - p2.Y
        Dim dz As Double = CDbl(p1.Z) - p2.Z
        Return Math.Sqrt(dx * dx + dy * dy + dz * dz)
    End Function

#Region "Load Analyze Optimize Save etc"
    ''' <summary>
    ''' Creates an empty instance with no path, report or frame data; SaveSubsetIlda uses it and
    ''' fills the private fields directly.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets up the load report, resolves the path and loads by extension: .ild goes to ReadIldaFile
    ''' with every record logged, .csv to ReadCsvFile, and any other extension leaves no frame data.
    ''' The report is created with MaxSize 10000 before reading because the binary reader pushes a
    ''' line for every header field and, when logging, for every point.
    ''' </summary>
    Public Sub New(file As String)
        _Report = New lorvitroStack("<LoadReport>") With {.MaxSize = 10000}

        If Not IO.File.Exists(file) Then
            ' A message appears only when a path was actually given; either way the user is then
            ' asked for a file through PromptForFile.
            If Not file = "" Then MsgBox("ILDA " & file & vbCrLf & "does Not exist, please Select one", MsgBoxStyle.ApplicationModal, "MusicShow")
            file = PromptForFile(clsMusicShow.MUSICSHOWILDASINGLE, "*.ild", "Select ILDA File", "Select a file:", Nothing)
        End If
        _file = file
        ' Extension tests ignore case, so names ending in .ILD or .Csv are accepted too.
        If _file.EndsWith(".ild", StringComparison.OrdinalIgnoreCase) Then
            ReadIldaFile(True)
        End If
        If _file.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
            ReadCsvFile()
        End If
    End Sub
    ''' <summary>
    ''' Flattens the analyzer's report into plain message strings; the list stays empty until
    ''' Analyze has run.
    ''' </summary>
    Public ReadOnly Property Analyzer_Report As List(Of String)
        Get
            Dim retVal = New List(Of String)
            If _Analyzer IsNot Nothing Then
                If _Analyzer.Report IsNot Nothing Then
                    For Each m In _Analyzer.Report(True)
                        retVal.Add(m.Message(lorvitroMessage.eMessageFormat.mfMessage))
                    Next
                End If
            End If
            Return retVal
        End Get
    End Property
    ''' <summary>
    ''' Creates a fresh analyzer on each call and analyzes the loaded frames with the default corner
    ''' and long-jump thresholds from IldaDefaultSettings, not the thresholds held in config. Config
    ''' settings change only when mode includes amApply, but Analyzed is set to True in every case,
    ''' even when there were no frames. Requires loaded data, since _FileData.Frames is read
    ''' directly.
    ''' </summary>
    Public Sub Analyze(mode As AnalysisMode, ByRef config As Helios)
        _Analyzer = New IldaAnalyzer()
        _Analyzer.Analyze(_FileData.Frames, mode, config, IldaDefaultSettings.AnalysisSharpCornerThresholdDegrees.DefaultValue, IldaDefaultSettings.LongJumpThreshold.DefaultValue)
        config.Analyzed = True
    End Sub
    ''' <summary>
    ''' Builds the path from MUSICSHOWLOGS, the loaded file's name part and a timestamp to the
    ''' second, and hands it back through target so the caller can open it. When Analyze has not
    ''' run, a one-line placeholder report is written instead, so a file is produced either way; two
    ''' saves in the same second share one name.
    ''' </summary>
    Public Sub SaveAnalysisReport(ByRef target As String)
        target = clsMusicShow.MUSICSHOWLOGS & filepart(_file, True) & "_analysisreport_" & Now.ToString("yyMMddHHmmss") & ".txt"
        If _Analyzer Is Nothing OrElse _Analyzer.Report Is Nothing Then
            Dim msg As New lorvitroStack("<AnalysisReport>")
            msg.Push("No report data available. The Report object is null.", lorvitroMessage.eSeverity.msInfo)
            msg.SaveAsTXT(target)
            Exit Sub
        End If
        _Analyzer.Report.SaveAsTXT(target)
    End Sub
#End Region

#Region "Load and Save"
    ''' <summary>
    ''' Frame number and total count taken from the zero-record terminator header during
    ''' ReadIldaFile. SaveIlda copies them into the terminator it writes; they stay 0 for CSV loads,
    ''' files without a terminator and subset exports.
    ''' </summary>
    Private _nullHeaderFrameNum As UInt16 = 0
    Private _nullHeaderTotalFrames As UInt16 = 0
    ''' <summary>
    ''' Draws the requested frame into a new 250 by 250 bitmap on every access and returns the
    ''' instance now held in _bitmap, which Dispose releases; the previously returned bitmap is
    ''' replaced without being disposed. An index outside the frame list or missing data returns
    ''' Nothing.
    ''' </summary>
    Default Public ReadOnly Property Bitmap(ptr As Integer, rotate As Boolean) As Bitmap
        Get
            If _FileData IsNot Nothing AndAlso ptr >= 0 AndAlso ptr < _FileData.Frames.Count Then
                Dim selectedFrame As ILDAFrame = _FileData.Frames(ptr)
                Bitmap_Draw(selectedFrame)
                ' Rotate180FlipX amounts to a top-to-bottom flip, so positive ILDA Y, which the
                ' drawing maps downward, then appears upward.
                If rotate Then _bitmap.RotateFlip(RotateFlipType.Rotate180FlipX)
                Return _bitmap
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Combines Info, the file data summary and the header summary; Info is read only inside the
    ''' null check because it dereferences _FileData.Frames.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim retval As New lorvitroStack()
            If _FileData IsNot Nothing Then
                retval.Push(Info.Status, lorvitroMessage.eSeverity.msInfo)
                retval.Push(_FileData.Status, lorvitroMessage.eSeverity.msInfo)
                retval.Push(_Header.Status, lorvitroMessage.eSeverity.msInfo)
                retval.PushSep("companyName: " & _Header.CompanyName, lorvitroStack.eSepType.maj)
                retval.PushSep("frameOrObjectName: " & _Header.FrameOrObjectName, lorvitroStack.eSepType.maj)
                retval.PushSep("scannerHead: " & _Header.ScannerHead.ToString(), lorvitroStack.eSepType.maj)
            Else
                retval.Push("File data Is null. No frames Or points available.", lorvitroMessage.eSeverity.msInfo)
            End If
            Return retval
        End Get
    End Property
    Private Sub Bitmap_Draw(targetFrame As ILDAFrame)
        ' The bitmap size is fixed here and the whole bitmap is passed as the drawing area; Using
        ' disposes the Graphics while the bitmap itself stays in _bitmap.
        _bitmap = New Bitmap(250, 250) ' Example size
        Using g As Graphics = Graphics.FromImage(_bitmap)
            Bitmap_DrawFrame(targetFrame, g, New Rectangle(Point.Empty, _bitmap.Size))
        End Using
    End Sub
    ''' <summary>
    ''' Maps ILDA coordinates linearly onto the area: value / 32767 / 2 + 0.5 turns a coordinate
    ''' into a 0 to 1 fraction of width or height. Example on a 250-wide area: X 0 lands at 125 and
    ''' X 16384 at about 187.5, which CInt rounds to 188. Lines run from the previous position to
    ''' each visible point; blanked points only move the position.
    ''' </summary>
    Private Sub Bitmap_DrawFrame(targetFrame As ILDAFrame, gfx As Graphics, area As Rectangle)
        gfx.Clear(Color.Black)
        Dim centerX As Integer = area.Width \ 2
        Dim centerY As Integer = area.Height \ 2
        ' Point.Empty stands for "no previous point yet", so the first point of the frame only
        ' sets the start position.
        Dim lastPoint As Point = Point.Empty
        Dim currentPen As Pen = Nothing
        For Each pt In targetFrame.Points
            Dim x As Integer = CInt(area.Width * (pt.X / 32767.0 / 2.0 + 0.5))
            Dim y As Integer = CInt(area.Height * (pt.Y / 32767.0 / 2.0 + 0.5))
            Dim screenPoint As Point = New Point(area.X + x, area.Y + y)
            If Not pt.IsBlanking AndAlso lastPoint <> Point.Empty Then
                If currentPen IsNot Nothing Then currentPen.Dispose() ' Dispose previous pen
                ' A new pen is made for each drawn segment from the destination point's
                ' ColorIndex, and the previous pen is disposed first so only one pen is alive at a
                ' time.
                currentPen = pt.Pen(pt.ColorIndex)
                gfx.DrawLine(currentPen, lastPoint, screenPoint)
            End If
            lastPoint = screenPoint
        Next
        ' Disposes the last pen created in the loop.
        If currentPen IsNot Nothing Then currentPen.Dispose()
    End Sub

    ' --- HELPER FUNCTION TO CREATE A DEEP LOG ---
    Private Function LogFileRecord(fieldName As String, startPos As Long, bytesRead As Byte(), value As Object) As String
        ' Format bytes as hex string (e.g., "49 4C 44 41")
        Dim hexValues = BitConverter.ToString(bytesRead).Replace("-", " ")

        ' Format bytes as chars (e.g., "ILDA")
        Dim charValues = New String(bytesRead.Select(Function(b) If(b >= 32 AndAlso b <= 126, ChrW(b), "."c)).ToArray())

        ' LogFileRecord formats one header field as its offset, a padded name, the byte count, a
        ' hex dump, a printable view with '.' for bytes outside 32..126, and the parsed value.
        ' Integer types get decimal and hex, so a UInt16 of 300 shows as "300 (0x12C)"; Byte is
        ' not in that list, so scanner head and reserved bytes print in decimal only.
        Dim valueString As String
        ' For numeric values, show both decimal and hex
        If TypeOf value Is Int16 OrElse TypeOf value Is UInt16 OrElse TypeOf value Is Int32 OrElse TypeOf value Is UInt32 OrElse TypeOf value Is Int64 OrElse TypeOf value Is UInt64 Then
            valueString = $"{value} (0x{value:X})"
        Else
            valueString = value.ToString()
        End If

        ' Alignment widths pad the name, length, hex and character columns so successive log lines
        ' line up.
        Return $"[0x{startPos:X8}] Field: {fieldName,-20} | Length: {bytesRead.Length.ToString,-2} | Hex: {hexValues,-24} | Chars: '{charValues,-8}' | Value: {valueString}"
    End Function
    ' --- HELPER for point logging to make the main loop cleaner ---
    Private Function LogPaletteRecord(recordIndex As Integer, startPos As Long, c As Color) As String
        ' Logs one palette entry with its offset, index, decimal components and a six-digit hex
        ' colour.
        Return $"[0x{startPos:X8}] Palette Color #{recordIndex.ToString}: R={c.R.ToString,-3} G={c.G.ToString,-3} B={c.B.ToString,-3} (0x{c.R:X2}{c.G:X2}{c.B:X2})"
    End Function
    ''' <summary>
    ''' Builds a multi-line block for one point: an offset line, each coordinate in decimal and
    ''' 4-digit hex, the status byte with its blanking and last-point bits decoded, and the colour
    ''' index with its FullPaletteNames label.
    ''' </summary>
    Private Function LogPointRecord(recordIndex As Integer, startPos As Long, p As IldaPoint) As String
        Dim sb = New StringBuilder()
        Dim paletteName As String
        ' Indexes beyond the name table get a placeholder label instead of throwing.
        If p.ColorIndex >= 0 AndAlso p.ColorIndex < IldaFileData.FullPaletteNames.Count Then
            paletteName = IldaFileData.FullPaletteNames(p.ColorIndex)
        Else
            paletteName = "Index out of range"
        End If

        sb.AppendLine($"[0x{startPos:X8}] --- Point Record #{recordIndex.ToString} ---")
        ' A negative coordinate shows as its two's-complement hex, so -1 prints as 0xFFFF.
        sb.AppendLine($"  ├─ X: {p.X.ToString,-6} (0x{p.X:X4})")
        sb.AppendLine($"  ├─ Y: {p.Y.ToString,-6} (0x{p.Y:X4})")
        sb.AppendLine($"  ├─ Z: {p.Z.ToString,-6} (0x{p.Z:X4})")
        sb.AppendLine($"  ├─ Status: {p.Status.ToString,-3} (0x{p.Status:X2}) [Blanking={p.IsBlanking.ToString}, Last={p.IsLastPoint.ToString}]")
        sb.AppendLine($"  └─ ColorIdx: {p.ColorIndex.ToString,-3} (0x{p.ColorIndex:X2}) [{paletteName}]")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Path of the loaded file; SaveIlda replaces it with the path it last wrote.
    ''' </summary>
    Public ReadOnly Property FilePath As String
        Get
            Return _file
        End Get
    End Property
    ''' <summary>
    ''' Returns the frame object itself, so changes made through it alter the loaded data; an index
    ''' outside the list throws, and so does a call with nothing loaded.
    ''' </summary>
    Public ReadOnly Property Frame(ptr As Integer) As ILDAFrame
        Get
            Return _FileData.Frames(ptr)
        End Get
    End Property
    ''' <summary>
    ''' Zero when nothing is loaded; palette frames are included in the count.
    ''' </summary>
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
    ''' Returns the live frame list, so additions or replacements by the caller change what SaveIlda
    ''' writes; with nothing loaded a new empty list is returned each time, and changes to it are
    ''' lost.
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
    ''' Builds a new snapshot on every access; it reads _FileData.Frames without a null check, so it
    ''' needs loaded data.
    ''' </summary>
    Public ReadOnly Property Info As IldaInfo
        Get
            Dim retval As New IldaInfo
            With retval
                .IsValid = IsValid
                .FrameCount = _FileData.Frames.Count
                If .FrameCount > 1 Then .Type = eType.etMulti Else .Type = eType.etSingle
                .File = _file
            End With
            Return retval
        End Get
    End Property
    ''' <summary>
    ''' Collects this object's problems in its own stack and adds them to the shared validationStack
    ''' under one heading only if any were found. A missing path or file, a bad header magic and an
    ''' empty frame list are errors; frames that exist but hold no points give a warning.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByRef validationStack As lorvitroStack)
        Dim validationMessagesForThisItem As New lorvitroStack()
        If String.IsNullOrWhiteSpace(_file) Then
            validationMessagesForThisItem.Push("ILDA file path Is empty.", lorvitroMessage.eSeverity.msError)
        ElseIf Not IO.File.Exists(_file) Then
            validationMessagesForThisItem.Push($"ILDA file Not found: '{_file}'", lorvitroMessage.eSeverity.msError)
        End If
        If Not _Header.IsValid Then
            validationMessagesForThisItem.Push($"Invalid ILDA header magic: '{_Header.Magic}' (Expected 'ILDA').", lorvitroMessage.eSeverity.msError)
        End If
        If _FileData Is Nothing OrElse _FileData.Frames Is Nothing OrElse _FileData.Frames.Count = 0 Then
            validationMessagesForThisItem.Push("ILDA file contains no frame data.", lorvitroMessage.eSeverity.msError)
        ElseIf _FileData.Frames.Sum(Function(f) CLng(f.PointCount)) = 0 Then
            validationMessagesForThisItem.Push("ILDA file contains 0 points across all frames.", lorvitroMessage.eSeverity.msWarn)
        End If
        If validationMessagesForThisItem.AddCount > 0 Then
            validationStack.PushSep("clsILDA Validation", lorvitroStack.eSepType.maj)
            validationStack.Push(validationMessagesForThisItem, lorvitroMessage.eSeverity.msInfo)
        End If
    End Sub
#End Region
#Region "Optimize"
    ''' <summary>
    ''' Optimizes every loaded frame with a default Helios config and keeps the optimizer so
    ''' SaveOptimizerReport can write its report; the frames in _FileData are replaced by the
    ''' optimized ones.
    ''' </summary>
    Public Sub Optimize()
        _Optimizer = New IldaOptimizer()
        Dim config As New Helios() 'Use the defaults
        _Optimizer.Optimize(_FileData.Frames, config)
    End Sub
    ''' <summary>
    ''' Same as the parameterless overload with a caller-supplied config; FPS targeting inside the
    ''' optimizer uses that config's FPS and TargetScannerPpsRate.
    ''' </summary>
    Public Sub Optimize(config As Helios)
        _Optimizer = New IldaOptimizer()
        _Optimizer.Optimize(_FileData.Frames, config)
    End Sub
    ''' <summary>
    ''' Same path scheme and placeholder behaviour as SaveAnalysisReport, applied to the optimizer's
    ''' report.
    ''' </summary>
    Public Sub SaveOptimizerReport(ByRef target As String)
        target = clsMusicShow.MUSICSHOWLOGS & filepart(_file, True) & "_optimizerreport_" & Now.ToString("yyMMddHHmmss") & ".txt"
        If _Optimizer Is Nothing OrElse _Optimizer.Report Is Nothing Then
            Dim msg As New lorvitroStack("<OptimizerReport>")
            msg.Push("No report data available. The Report object is null.", lorvitroMessage.eSeverity.msInfo)
            msg.SaveAsTXT(target)
            Exit Sub
        End If
        _Optimizer.Report.SaveAsTXT(target)
    End Sub
#End Region
#Region "READING ILDA and CSV FILES"
    ''' <summary>
    ''' Loads points from a CSV whose first line starts with "Frame,Point," and groups them into
    ''' frames of pointsPerSegmentFrame points in file order, ignoring the frame and point columns.
    ''' Example: 100 valid rows with the default 40 give frames of 40, 40 and 20 points. Each
    ''' frame's format code is the FormatCode column of the row that completed it; seven-column rows
    ''' keep the previous value, initially 0. Unparsable rows are skipped with a console message.
    ''' </summary>
    Private Sub ReadCsvFile(Optional pointsPerSegmentFrame As Integer = 40)
        ' A list to temporarily hold points for a single "segment"
        Dim currentSegmentPoints As New List(Of IldaPoint)
        ' This will cycle through our hardware color indices (0-7)
        Dim nextPaletteIndex As Byte = 0
        ' Invariant culture keeps number parsing independent of the user's regional settings.
        Dim invariantCulture As CultureInfo = CultureInfo.InvariantCulture
        If Not File.Exists(_file) Then
            Throw New FileNotFoundException($"CSV file not found at path: {_file}")
        End If
        ' Ensure _FileData is new and clean for this loading operation.
        _FileData = New IldaFileData()
        ' Also, let's create a dummy header so other methods that check for it don't fail.
        _Header = Nothing
        Using reader As New StreamReader(_file)
            ' 1. Read and Validate Header
            Dim headerLine As String = reader.ReadLine()
            ' _FileData has already been replaced, so a rejected file leaves no frames, and the
            ' ArgumentException propagates out of the constructor.
            If headerLine Is Nothing OrElse Not headerLine.Trim().StartsWith("Frame,Point,", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("CSV file does not have the expected header row.")
            End If
            ' 2. Process Data Rows
            Dim line As String = reader.ReadLine()
            While line IsNot Nothing
                ' Blank lines are skipped without touching the frame being collected.
                If String.IsNullOrWhiteSpace(line) Then
                    line = reader.ReadLine() ' Skip empty lines
                    Continue While
                End If
                Dim values() As String = line.Split(","c)
                ' Handle both old and new formats robustly
                If values.Length >= 7 Then
                    Try
                        ' Eight or more columns mean the FormatCode column written by SaveAsCSV is
                        ' present, shifting X and the later fields one column right; exactly seven
                        ' columns are read as Frame, Point, X, Y, Z, ColorIndex, Status.
                        Dim offset As Integer = If(values.Length >= 8, 1, 0)
                        ' When that column is not a valid byte, TryParse leaves nextPaletteIndex
                        ' at 0.
                        If offset = 1 Then Byte.TryParse(values(2), invariantCulture, nextPaletteIndex)
                        ' Short.Parse rejects values outside -32768..32767 with an
                        ' OverflowException, which the handler below turns into a skipped row.
                        Dim x As Short = Short.Parse(values(2 + offset), invariantCulture)
                        Dim y As Short = Short.Parse(values(3 + offset), invariantCulture)
                        Dim z As Short = Short.Parse(values(4 + offset), invariantCulture)
                        ' After the coordinates comes ColorIndex, then Status, the same order
                        ' IldaPoint.CSV writes.
                        Dim colorIndex As Byte = Byte.Parse(values(5 + offset), invariantCulture)
                        Dim statusCode As Byte = Byte.Parse(values(6 + offset), invariantCulture)
                        ' Create the new IldaPoint.
                        Dim newPoint As New IldaPoint(x, y, z, statusCode, colorIndex)
                        currentSegmentPoints.Add(newPoint)
                        ' If we've hit our point target, create a new ILDAFrame.
                        If currentSegmentPoints.Count >= pointsPerSegmentFrame Then
                            ' ILDAFrame's constructor copies the list, so clearing
                            ' currentSegmentPoints on the next line does not empty the frame just
                            ' added.
                            _FileData.Frames.Add(New ILDAFrame(currentSegmentPoints, nextPaletteIndex))
                            ' This is the clean way to start the next segment.
                            currentSegmentPoints.Clear()
                        End If
                    Catch ex As FormatException
                        ' Only FormatException and OverflowException skip a single row; any other
                        ' exception ends the load, with Using still closing the reader.
                        Console.WriteLine($"Skipping line due to format error: {line} - {ex.Message}")
                    Catch ex As OverflowException
                        Console.WriteLine($"Skipping line due to overflow error: {line} - {ex.Message}")
                    End Try
                Else
                    ' Rows with fewer than seven columns are skipped.
                    Console.WriteLine($"Skipping malformed line: {line}")
                End If
                line = reader.ReadLine()
            End While
            ' After the loop, add any remaining points as a final ILDAFrame.
            If currentSegmentPoints.Count > 0 Then
                ' The leftover points become a final, shorter frame.
                _FileData.Frames.Add(New ILDAFrame(currentSegmentPoints, nextPaletteIndex))
            End If
        End Using 'reader is automatically closed and disposed here
        ' The "final point" logic also belongs in the new ILDAFrame objects.
        For Each csvFrame In _FileData.Frames
            ' IldaPoint is a structure, so Last() returns a copy; the changed copy has to be
            ' stored back by index for the last-point flag to reach the list.
            If csvFrame.Points.Any() Then
                Dim lastSegmentPoint As IldaPoint = csvFrame.Points.Last()
                If Not lastSegmentPoint.IsLastPoint Then
                    lastSegmentPoint.IsLastPoint = True
                    csvFrame.Points(csvFrame.Points.Count - 1) = lastSegmentPoint
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads section by section: a 32-byte header, then NumberOfRecords records whose layout
    ''' depends on the format code. Each point section of formats 0, 1, 4 or 5 becomes one frame,
    ''' because every such header first closes the frame in progress; a palette section is stored in
    ''' Palettes and kept as a format 2 frame; format 3 and unknown sections are skipped by seeking.
    ''' Errors stop the scan, leaving frames already added in _FileData.
    ''' </summary>
    Private Sub ReadIldaFile(Optional logeveryrecord As Boolean = True)
        ' Ensure new file data structures are initialized for each read operation
        _FileData = New IldaFileData()
        ' Both are reset first so a failed or partial read never mixes with data from an earlier
        ' load.
        _Header = New IldaHeader() ' Reset header

        ' A missing file is logged and leaves the empty structures just created.
        If Not IO.File.Exists(_file) Then
            _Report.Push($"File not found: {_file}", lorvitroMessage.eSeverity.msInfo)
            Exit Sub
        End If

        Try
            Using fs = New FileStream(_file, FileMode.Open, FileAccess.Read)
                Using reader = New BinaryReader(fs, Encoding.ASCII)
                    Dim currentFramePoints As List(Of IldaPoint) = New List(Of IldaPoint)()
                    ' Despite its name, this holds the format code of the latest point-format
                    ' header, which becomes the FormatCode of the frame being collected.
                    Dim currentPaletteIndexForNewFrame As Byte = 0
                    While reader.BaseStream.Position < reader.BaseStream.Length
                        Dim record_start_pos As Long = reader.BaseStream.Position

                        ' logeveryrecord adds this separator per section and a block per point or
                        ' colour; header fields are logged regardless.
                        If logeveryrecord Then _Report.Push("".PadRight(80, "="c), lorvitroMessage.eSeverity.msInfo)

                        ' A trailing fragment shorter than a header is logged and ignored, and the
                        ' scan ends.
                        If reader.BaseStream.Position + 32 > reader.BaseStream.Length Then
                            If reader.BaseStream.Position >= reader.BaseStream.Length Then Exit While
                            _Report.Push($"[0x{record_start_pos:X8}] ERROR: Partial header data. Need 32 bytes, only {(reader.BaseStream.Length - reader.BaseStream.Position).ToString} available.", lorvitroMessage.eSeverity.msInfo)
                            Exit While
                        End If
                        Dim currentHeader As New IldaHeader()
                        Dim fieldStartPos As Long
                        Dim bytesRead As Byte()

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(4)
                        currentHeader.Magic = Encoding.ASCII.GetString(bytesRead)
                        _Report.Push(LogFileRecord("Magic Number", fieldStartPos, bytesRead, currentHeader.Magic), lorvitroMessage.eSeverity.msInfo)
                        ' The first header with a wrong magic stops the scan; sections after it,
                        ' valid or not, are not read.
                        If Not currentHeader.IsValid Then
                            _Report.Push($"[0x{fieldStartPos:X8}] ERROR: Invalid magic ('{currentHeader.Magic}'). Halting.", lorvitroMessage.eSeverity.msInfo)
                            Exit While
                        End If
                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(4)
                        ' The four bytes are reversed before BitConverter so the big-endian field
                        ' becomes a host-order UInt32; the 16-bit fields below use the same
                        ' reversal.
                        currentHeader.FormatCode = BitConverter.ToUInt32(bytesRead.Reverse().ToArray(), 0)
                        _Report.Push(LogFileRecord("Format Code (raw)", fieldStartPos, bytesRead, currentHeader.FormatCode), lorvitroMessage.eSeverity.msInfo)
                        _Report.Push($"[0x{fieldStartPos:X8}] INFO:  └─ Interpreted as Format: {currentHeader.ActualFormatCode.ToString}", lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(8)
                        ' The frame or object name precedes the company name in each header, the
                        ' order SaveIlda writes them. Trailing NULs and spaces are trimmed, so
                        ' names padded either way load the same.
                        currentHeader.FrameOrObjectName = Encoding.ASCII.GetString(bytesRead).TrimEnd(Chr(0), " "c)
                        _Report.Push(LogFileRecord("Frame/Object Name", fieldStartPos, bytesRead, $"'{currentHeader.FrameOrObjectName}'"), lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(8)
                        currentHeader.CompanyName = Encoding.ASCII.GetString(bytesRead).TrimEnd(Chr(0), " "c)
                        _Report.Push(LogFileRecord("Company Name", fieldStartPos, bytesRead, $"'{currentHeader.CompanyName}'"), lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(2)
                        currentHeader.NumberOfRecords = BitConverter.ToUInt16(bytesRead.Reverse().ToArray(), 0)
                        _Report.Push(LogFileRecord("Number of Records", fieldStartPos, bytesRead, currentHeader.NumberOfRecords), lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(2)
                        currentHeader.FrameOrObjectNumber = BitConverter.ToUInt16(bytesRead.Reverse().ToArray(), 0)
                        _Report.Push(LogFileRecord("Frame/Object Number", fieldStartPos, bytesRead, currentHeader.FrameOrObjectNumber), lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(2)
                        currentHeader.TotalFramesOrObjects = BitConverter.ToUInt16(bytesRead.Reverse().ToArray(), 0)
                        _Report.Push(LogFileRecord("Total Frames/Objects", fieldStartPos, bytesRead, currentHeader.TotalFramesOrObjects), lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(1)
                        ' The 32-byte length check above ensures each single-byte read returns one
                        ' byte, so element 0 exists.
                        currentHeader.ScannerHead = bytesRead(0)
                        _Report.Push(LogFileRecord("Scanner Head", fieldStartPos, bytesRead, currentHeader.ScannerHead), lorvitroMessage.eSeverity.msInfo)

                        fieldStartPos = reader.BaseStream.Position
                        bytesRead = reader.ReadBytes(1)
                        currentHeader.Reserved4 = bytesRead(0)
                        _Report.Push(LogFileRecord("Reserved", fieldStartPos, bytesRead, currentHeader.Reserved4), lorvitroMessage.eSeverity.msInfo)

                        ' Every header read, including a zero-record terminator, replaces _Header,
                        ' so after loading the CompanyName, FrameOrObjectName and ScannerHead
                        ' properties show the last header in the file.
                        _Header = currentHeader

                        Dim numRecords As UInt16 = currentHeader.NumberOfRecords
                        Dim recordSize As Integer = currentHeader.ExpectedRecordSize
                        Dim actualFormat As Byte = currentHeader.ActualFormatCode

                        ' --- Finalize current frame if new compatible format header ---
                        If actualFormat = 0 OrElse actualFormat = 1 OrElse actualFormat = 4 OrElse actualFormat = 5 Then
                            If currentFramePoints.Count > 0 Then
                                _FileData.Frames.Add(New ILDAFrame(currentFramePoints, currentPaletteIndexForNewFrame))
                                currentFramePoints = New List(Of IldaPoint)()
                            End If
                            currentPaletteIndexForNewFrame = actualFormat
                        End If

                        ' Zero records marks a terminator: its frame number and total are kept for
                        ' SaveIlda, and the scan continues so any sections after it are still
                        ' read.
                        If numRecords = 0 Then
                            _nullHeaderFrameNum = currentHeader.FrameOrObjectNumber
                            _nullHeaderTotalFrames = currentHeader.TotalFramesOrObjects
                            _Report.Push($"[0x{record_start_pos:X8}] INFO: Null/Header Terminator encountered (FrameNum={_nullHeaderFrameNum}, Total={_nullHeaderTotalFrames}). Continuing scan...", lorvitroMessage.eSeverity.msInfo)
                            Continue While
                        End If

                        Dim dataSectionStart As Long = reader.BaseStream.Position
                        _Report.Push($"[0x{dataSectionStart:X8}] INFO: Starting data processing for {numRecords.ToString} records of Format {actualFormat.ToString}, {recordSize.ToString} bytes.", lorvitroMessage.eSeverity.msInfo)

                        ' The whole section must fit before any record is read; the product is
                        ' formed in UInt64, so 65535 records of 10 bytes (655350) cannot overflow.
                        ' A short file halts here and keeps the frames built so far.
                        If numRecords > 0 AndAlso recordSize > 0 Then
                            Dim requiredBytes As Long = CType(numRecords, UInt64) * CType(recordSize, UInt64)
                            If reader.BaseStream.Position + requiredBytes > reader.BaseStream.Length Then
                                _Report.Push($"[0x{dataSectionStart:X8}] ERROR: Not enough data for {numRecords.ToString} records of {recordSize.ToString} bytes type {actualFormat.ToString} records.", lorvitroMessage.eSeverity.msInfo)
                                _Report.Push($"[0x{dataSectionStart:X8}] Expected {requiredBytes.ToString} bytes, but only {(reader.BaseStream.Length - reader.BaseStream.Position).ToString} available.", lorvitroMessage.eSeverity.msInfo)
                                _Report.Push($"[0x{dataSectionStart:X8}] Halting processing due to insufficient data.", lorvitroMessage.eSeverity.msInfo)
                                Exit While
                            End If
                        End If
                        Select Case actualFormat
                            Case 0 ' 3D Unpacked
                                ' numRecords is at least 1 here, since zero-record sections
                                ' already left this iteration, so the bound numRecords - 1 never
                                ' goes negative.
                                For i As Integer = 0 To numRecords - 1
                                    Dim point_start_pos As Long = reader.BaseStream.Position
                                    Dim x = ReadInt16BE(reader)
                                    Dim y = ReadInt16BE(reader)
                                    Dim z = ReadInt16BE(reader)
                                    Dim status = reader.ReadByte()
                                    Dim ptColorIndex = reader.ReadByte()
                                    ' Indexed formats carry only a colour index, so the point
                                    ' keeps the constructor's white RGB values.
                                    Dim p = New IldaPoint(x, y, z, status, ptColorIndex)
                                    If i = numRecords - 1 AndAlso (p.Status And &H80) = &H80 Then p.IsLastPoint = True
                                    If logeveryrecord Then _Report.Push(LogPointRecord(i, point_start_pos, p), lorvitroMessage.eSeverity.msInfo)
                                    currentFramePoints.Add(p)
                                Next
                            Case 1 ' 2D Unpacked
                                For i As Integer = 0 To numRecords - 1
                                    Dim point_start_pos As Long = reader.BaseStream.Position
                                    Dim x = ReadInt16BE(reader)
                                    Dim y = ReadInt16BE(reader)
                                    Dim status = reader.ReadByte()
                                    Dim ptColorIndex = reader.ReadByte()
                                    ' 2D records have no Z, so Z is set to 0.
                                    Dim p = New IldaPoint(x, y, 0, status, ptColorIndex)
                                    If i = numRecords - 1 AndAlso (p.Status And &H80) = &H80 Then p.IsLastPoint = True
                                    If logeveryrecord Then _Report.Push(LogPointRecord(i, point_start_pos, p), lorvitroMessage.eSeverity.msInfo)
                                    currentFramePoints.Add(p)
                                Next
                            Case 2 ' PaletteDefinitionOnly
                                ' A palette section closes any frame being collected, so palette
                                ' entries and points never share a frame.
                                If currentFramePoints.Count > 0 Then
                                    _FileData.Frames.Add(New ILDAFrame(currentFramePoints, currentPaletteIndexForNewFrame))
                                    currentFramePoints = New List(Of IldaPoint)()
                                End If
                                Dim numColors As Integer = If(numRecords <= 0, 0, numRecords)

                                Dim palette As New List(Of Color)(numColors)
                                Dim paletteAsPoints As New List(Of IldaPoint)
                                For i As Integer = 0 To numRecords - 1
                                    Dim point_start_pos As Long = reader.BaseStream.Position
                                    Dim r As Byte = reader.ReadByte()
                                    Dim g As Byte = reader.ReadByte()
                                    Dim b As Byte = reader.ReadByte()
                                    ' Colours are built fully opaque, so alpha plays no part in
                                    ' later palette matches.
                                    Dim shallWhite As Color = Color.FromArgb(255, r, g, b)
                                    ' Each entry is also kept as a point whose ColorIndex is its
                                    ' position and whose RGB holds the colour, so SaveIlda can
                                    ' write the palette back. More than 256 entries make CByte(i)
                                    ' throw an OverflowException, which the outer Catch logs,
                                    ' ending the load.
                                    Dim p As New IldaPoint(0, 0, 0, 0, CByte(i)) With {
                                        .Red = r, .Green = g, .Blue = b
                                        }
                                    paletteAsPoints.Add(p)
                                    palette.Add(shallWhite)
                                    If logeveryrecord Then _Report.Push(LogPaletteRecord(i, point_start_pos, shallWhite), lorvitroMessage.eSeverity.msInfo)
                                Next
                                ' Palettes are keyed by the header's frame or object number; a
                                ' later palette with the same number replaces the earlier one.
                                _FileData.Palettes(currentHeader.FrameOrObjectNumber) = palette
                                ' Code 2 makes SaveIlda write this frame back as R, G, B triples
                                ' and makes the optimizer skip it.
                                _FileData.Frames.Add(New ILDAFrame(paletteAsPoints, 2)) ' Add a frame with format type 2 (palette)
                            Case 4 ' 3D TrueColor
                                For i As Integer = 0 To numRecords - 1
                                    Dim point_start_pos As Long = reader.BaseStream.Position
                                    Dim x = ReadInt16BE(reader)
                                    Dim y = ReadInt16BE(reader)
                                    Dim z = ReadInt16BE(reader)
                                    Dim status = reader.ReadByte()
                                    ' True-colour records store blue, then green, then red;
                                    ' SaveIlda writes them in the same order.
                                    Dim b = reader.ReadByte()
                                    Dim g = reader.ReadByte()
                                    Dim r = reader.ReadByte()
                                    ' Only palettes read earlier in the file can match, so a
                                    ' palette section has to precede the points that use it.
                                    Dim ptColorIndex = ResolveTrueColorToPaletteIndex(Color.FromArgb(255, r, g, b), _FileData.Palettes, currentHeader.FrameOrObjectNumber)
                                    Dim p As New IldaPoint(x, y, z, status, ptColorIndex) With {
                                        .Red = r, .Green = g, .Blue = b
                                        }
                                    If i = numRecords - 1 AndAlso (p.Status And &H80) = &H80 Then p.IsLastPoint = True
                                    If logeveryrecord Then _Report.Push(LogPointRecord(i, point_start_pos, p), lorvitroMessage.eSeverity.msInfo)
                                    currentFramePoints.Add(p)
                                Next
                            Case 5 ' 2D TrueColor
                                For i As Integer = 0 To numRecords - 1
                                    Dim point_start_pos As Long = reader.BaseStream.Position
                                    Dim x = ReadInt16BE(reader)
                                    Dim y = ReadInt16BE(reader)
                                    Dim status = reader.ReadByte()
                                    Dim b = reader.ReadByte()
                                    Dim g = reader.ReadByte()
                                    Dim r = reader.ReadByte()
                                    Dim ptColorIndex = ResolveTrueColorToPaletteIndex(Color.FromArgb(255, r, g, b), _FileData.Palettes, currentHeader.FrameOrObjectNumber)
                                    Dim p As New IldaPoint(x, y, 0, status, ptColorIndex) With {
                                        .Red = r, .Green = g, .Blue = b
                                        }
                                    If i = numRecords - 1 AndAlso (p.Status And &H80) = &H80 Then p.IsLastPoint = True
                                    If logeveryrecord Then _Report.Push(LogPointRecord(i, point_start_pos, p), lorvitroMessage.eSeverity.msInfo)
                                    currentFramePoints.Add(p)
                                Next
                            Case 3 ' Deprecated Format 3
                                _Report.Push($"[0x{dataSectionStart:X8}] SKIPPING Deprecated Format 3 with {numRecords.ToString} records.", lorvitroMessage.eSeverity.msInfo)
                                ' Format 3 sections are not converted; their records are skipped
                                ' by seeking NumberOfRecords times ExpectedRecordSize bytes, and
                                ' without a known size the scan halts.
                                If numRecords > 0 AndAlso recordSize > 0 Then reader.BaseStream.Seek(CType(numRecords, UInt64) * CType(recordSize, UInt64), SeekOrigin.Current) Else If numRecords > 0 Then _Report.Push($"[0x{dataSectionStart:X8}] ERROR: Cannot skip Format 3, size unknown. Halting.", lorvitroMessage.eSeverity.msInfo) : Exit While
                            Case Else
                                _Report.Push($"[0x{dataSectionStart:X8}] SKIPPING Unsupported Format {actualFormat.ToString} with {numRecords.ToString} records.", lorvitroMessage.eSeverity.msInfo)
                                ' Any other code has ExpectedRecordSize 0, so a non-empty section
                                ' of it cannot be skipped and ends the scan.
                                If numRecords > 0 AndAlso recordSize > 0 Then reader.BaseStream.Seek(CType(numRecords, UInt64) * CType(recordSize, UInt64), SeekOrigin.Current) Else If numRecords > 0 Then _Report.Push($"[0x{dataSectionStart:X8}] ERROR: Cannot skip unknown format, size unknown. Halting.", lorvitroMessage.eSeverity.msInfo) : Exit While
                        End Select
                    End While
                    ' Add any remaining points to the last frame
                    If currentFramePoints.Count > 0 Then
                        ' Points still being collected when the loop ends, at end of file or after
                        ' a halt, become the last frame.
                        _FileData.Frames.Add(New ILDAFrame(currentFramePoints, currentPaletteIndexForNewFrame))
                    End If
                End Using ' reader disposed and underlying stream (fs) closed
            End Using ' fs disposed and file handle released
        Catch ex As Exception
            ' Any exception is logged with its stack trace and not rethrown; frames added before
            ' it remain, but points of the section in progress are dropped.
            _Report.Push($"Fatal Error reading ILDA file: {ex.GetType().Name} - {ex.Message}{vbCrLf}StackTrace: {ex.StackTrace}", lorvitroMessage.eSeverity.msInfo)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a true-colour value to a palette index: first an exact ARGB match in the palette stored
    ''' under the header's frame number, then in palette 0, scanning at most 256 entries so the
    ''' index fits in a Byte. Without a match it falls back to fixed indexes: white gives 7, black 0
    ''' and any other colour 1. Example: pure red with no palettes loaded returns 1.
    ''' </summary>
    Private Function ResolveTrueColorToPaletteIndex(trueColor As Color, palettes As Dictionary(Of UInt16, List(Of Color)), framePaletteNum As UInt16) As Byte
        Dim palette As List(Of Color) = Nothing
        If palettes.TryGetValue(framePaletteNum, palette) Then
            For i As Integer = 0 To Math.Min(255, palette.Count - 1)
                If palette(i).ToArgb() = trueColor.ToArgb() Then Return CByte(i)
            Next
        End If
        ' Palette 0 is tried as a shared fallback only when the frame's own number is not 0, since
        ' otherwise it was already searched.
        If framePaletteNum <> 0 AndAlso palettes.TryGetValue(0US, palette) Then
            For i As Integer = 0 To Math.Min(255, palette.Count - 1)
                If palette(i).ToArgb() = trueColor.ToArgb() Then Return CByte(i)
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
    ''' Writes one row per point of every frame, palette frames included, under the header
    ''' Frame,Point,FormatCode followed by IldaPoint.CSVHeader. The name is the prefix, given a
    ''' trailing underscore when it lacks one, the loaded file's name part and a timestamp to the
    ''' second. ReadCsvFile accepts this eight-column layout but regroups rows into fixed-size
    ''' frames, so frame boundaries are not kept on reload, and Red, Green and Blue are not written.
    ''' </summary>
    Public Sub SaveAsCSV(Optional prefix As String = "")
        Dim ms As New clsMusicShow()
        If prefix.Length <> 0 AndAlso Right(prefix, 1) <> "_" Then prefix &= "_"
        Dim fileName As String = prefix & filepart(_file, True) & "_" & Now.ToString("yyMMddHHmmss")
        Dim lines As New List(Of String)
        lines.Add("Frame,Point,FormatCode," & IldaPoint.CSVHeader)
        Try
            Dim frameIndex As Integer = 0
            Dim pointIndex As Integer = 0
            For Each csvFrame In _FileData.Frames
                pointIndex = 0
                For Each pt In csvFrame.Points
                    lines.Add(frameIndex.ToString() & "," & pointIndex.ToString() & "," & csvFrame.FormatCode.ToString() & "," & pt.CSV)
                    pointIndex += 1
                Next
                frameIndex += 1
            Next
            clsMusicShow.SaveAsCSV(lines, fileName & ".csv", True)
        Catch ex As Exception
            ' Any failure is rethrown with a combined message and the original exception as
            ' InnerException.
            Throw New Exception($"Error writing to CSV file: {ex.Message}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes all frames to targetFilePath, or to the loaded path when that is blank, followed by a
    ''' terminator header. Each frame gets its own header with its point count, its index as frame
    ''' number and the total frame count; name, company and scanner head come from the object's
    ''' properties for every frame. The file is made read-only afterwards and becomes the object's
    ''' path, so later saves to it rely on the attribute clearing below.
    ''' </summary>
    Public Sub SaveIlda(Optional targetFilePath As String = "")
        Dim actualTargetPath As String = If(String.IsNullOrWhiteSpace(targetFilePath), _file, targetFilePath)
        If String.IsNullOrWhiteSpace(actualTargetPath) Then Throw New InvalidOperationException("Cannot save ILDA file: No target file path was specified and no original file path exists.")
        If _FileData Is Nothing OrElse _FileData.Frames Is Nothing OrElse _FileData.Frames.Count = 0 Then Throw New InvalidOperationException("Cannot save ILDA file: No frame or point data exists in memory.")

        Dim targetDirectory As String = Path.GetDirectoryName(actualTargetPath)
        If Not String.IsNullOrEmpty(targetDirectory) Then
            If Not Directory.Exists(targetDirectory) Then Directory.CreateDirectory(targetDirectory)
        End If

        ' A read-only target would make FileMode.Create fail, and this method itself leaves files
        ' read-only, so the flag is removed first.
        If File.Exists(actualTargetPath) Then
            Dim attributes As FileAttributes = File.GetAttributes(actualTargetPath)
            If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                File.SetAttributes(actualTargetPath, attributes And Not FileAttributes.ReadOnly)
            End If
        End If

        Dim totalFrames As Integer = _FileData.Frames.Count
        ' Counts are clamped to the 16-bit header field: 70000 frames would be written with a
        ' total of 65535.
        Dim totalFramesCount As UInt16 = CType(Math.Min(totalFrames, UInt16.MaxValue), UInt16)
        ' Open the file once for writing.
        Using fs As New FileStream(actualTargetPath, FileMode.Create, FileAccess.Write)
            Using writer As New BinaryWriter(fs, Encoding.ASCII)
                ' --- FRAME WRITING LOOP ---
                For i As Integer = 0 To totalFrames - 1
                    ' Get the next frame from the collection.
                    Dim currentFrame As ILDAFrame = _FileData.Frames(i)
                    Dim pointCount As Integer = currentFrame.PointCount
                    ' Create a NEW header for this specific frame.
                    Dim recordCountForThisFrame As UInt16 = CType(Math.Min(pointCount, UInt16.MaxValue), UInt16)
                    ' Frame numbers are the zero-based list position, clamped like the totals.
                    Dim frameNumberForThisFrame As UInt16 = CType(Math.Min(i, UInt16.MaxValue), UInt16)
                    ' The frame's own FormatCode selects the record layout below and goes into the
                    ' header.
                    Dim formatCode As Byte = currentFrame.FormatCode
                    ' Write the header for the current frame.
                    writer.Write(Encoding.ASCII.GetBytes(ILDA_MAGIC_NUMBER))
                    WriteUInt32BE(writer, formatCode)
                    ' PadFixedString forces exactly 8 bytes per name, keeping the header at 32
                    ' bytes: 4 magic, 4 format, 8 and 8 for the names, three 2-byte counts, the
                    ' scanner head and a reserved byte.
                    writer.Write(PadFixedString(FrameOrObjectName, 8))
                    writer.Write(PadFixedString(CompanyName, 8))
                    WriteUInt16BE(writer, recordCountForThisFrame)
                    WriteUInt16BE(writer, frameNumberForThisFrame) ' This uses the calculated frame number.
                    WriteUInt16BE(writer, totalFramesCount)       ' This is the same for all non-terminator frames.
                    writer.Write(ScannerHead)
                    writer.Write(CByte(0)) ' Reserved
                    ' Write the points for the current frame.
                    If formatCode = 2 Then ' Palette frames hold R, G, B triplets.
                        For Each pt In currentFrame.Points
                            writer.Write(pt.Red)
                            writer.Write(pt.Green)
                            writer.Write(pt.Blue)
                        Next
                        Continue For
                    End If
                    For j As Integer = 0 To pointCount - 1
                        Dim p As IldaPoint = currentFrame.Points(j)
                        ' The record layout follows the frame's format: 2D formats omit Z,
                        ' true-colour formats write blue, green, red in the reader's order, and
                        ' indexed formats write the colour index.
                        Select Case formatCode
                            Case 0 ' 3D Unpacked
                                WriteInt16BE(writer, p.X)
                                WriteInt16BE(writer, p.Y)
                                WriteInt16BE(writer, p.Z)
                                writer.Write(p.Status)
                                writer.Write(p.ColorIndex)
                            Case 1 ' 2D Unpacked
                                WriteInt16BE(writer, p.X)
                                WriteInt16BE(writer, p.Y)
                                writer.Write(p.Status)
                                writer.Write(p.ColorIndex)
                            Case 4 ' 3D TrueColor
                                WriteInt16BE(writer, p.X)
                                WriteInt16BE(writer, p.Y)
                                WriteInt16BE(writer, p.Z)
                                writer.Write(p.Status)
                                writer.Write(p.Blue)
                                writer.Write(p.Green)
                                writer.Write(p.Red)
                            Case 5 ' 2D TrueColor
                                WriteInt16BE(writer, p.X)
                                WriteInt16BE(writer, p.Y)
                                writer.Write(p.Status)
                                writer.Write(p.Blue)
                                writer.Write(p.Green)
                                writer.Write(p.Red)
                            Case Else ' Default to format 0 for safety
                                WriteInt16BE(writer, p.X)
                                WriteInt16BE(writer, p.Y)
                                WriteInt16BE(writer, p.Z)
                                writer.Write(p.Status)
                                writer.Write(p.ColorIndex)
                        End Select
                    Next
                Next

                ' --- TERMINATOR WRITING ---
                ' After the loop, write the single, correct terminator.
                writer.Write(Encoding.ASCII.GetBytes(ILDA_MAGIC_NUMBER))
                ' The terminator is a format 0 header with zero records and blank names, which
                ' ReadIldaFile records as the end marker without creating a frame.
                WriteUInt32BE(writer, 0) ' Formatcode
                writer.Write(PadFixedString("", 8))   ' Empty name
                writer.Write(PadFixedString("", 8))   ' Empty company
                WriteUInt16BE(writer, 0)            ' NumberOfRecords = 0
                ' Reuses the terminator frame number captured on load, or 0.
                WriteUInt16BE(writer, _nullHeaderFrameNum)
                WriteUInt16BE(writer, If(_nullHeaderTotalFrames > 0, _nullHeaderTotalFrames, totalFramesCount)) ' Force this because the last frame of the cartoon had "1" siting in this spot and it should be the same as all the others.
                writer.Write(CByte(0)) ' ScannerHead
                writer.Write(CByte(0)) ' Reserved
            End Using ' The stream is now closed, and the file is safely on disk.
        End Using

        ' Only after the streams are closed is the file marked read-only, adding the flag to its
        ' current attributes.
        File.SetAttributes(actualTargetPath, File.GetAttributes(actualTargetPath) Or FileAttributes.ReadOnly)
        _file = actualTargetPath
    End Sub
    ''' <summary>
    ''' Exports frames startFrameIndex through endFrameIndex, or only the start frame when no end is
    ''' given, to a new ILDA file and returns its path. Without a target path, the name is the
    ''' loaded file's base name plus a one-based frame suffix, placed in the single-frame or
    ''' multi-frame folder. Example: start 4 with no end gives "_f5" in the single folder; start 2
    ''' and end 5 give "_f3-f6" in the multi folder.
    ''' </summary>
    Public Function SaveSubsetIlda(startFrameIndex As Integer, Optional endFrameIndex As Integer? = Nothing, Optional targetFilePath As String = "", Optional singleFolder As String = "", Optional multiFolder As String = "") As String
        ' Pre-flight checks
        If _FileData Is Nothing OrElse _FileData.Frames Is Nothing OrElse _FileData.Frames.Count = 0 Then
            Throw New InvalidOperationException("Cannot export subset: No frames exist in memory.")
        End If

        Dim actualEndFrameIndex As Integer = If(endFrameIndex.HasValue, endFrameIndex.Value, startFrameIndex)

        ' Both indexes are checked against the loaded frame list before any file work, so an
        ' invalid range writes nothing.
        If startFrameIndex < 0 OrElse startFrameIndex >= _FileData.Frames.Count Then
            Throw New ArgumentOutOfRangeException(NameOf(startFrameIndex), $"Start frame index {startFrameIndex} is out of bounds (0 to {_FileData.Frames.Count - 1}).")
        End If
        If actualEndFrameIndex < startFrameIndex OrElse actualEndFrameIndex >= _FileData.Frames.Count Then
            Throw New ArgumentOutOfRangeException(NameOf(endFrameIndex), $"End frame index {actualEndFrameIndex} is out of bounds ({startFrameIndex} to {_FileData.Frames.Count - 1}).")
        End If

        ' Determine final save path
        Dim finalSavePath As String = targetFilePath
        If String.IsNullOrWhiteSpace(finalSavePath) Then
            ' Auto-generate filename
            Dim isSingleFrameExport As Boolean = (startFrameIndex = actualEndFrameIndex)
            Dim baseName As String = Path.GetFileNameWithoutExtension(_file)
            ' A loaded path with no file name falls back to a fixed base name.
            If String.IsNullOrWhiteSpace(baseName) Then baseName = "ILDA_Export"

            Dim suffix As String = If(isSingleFrameExport,
                          $"_f{startFrameIndex + 1}",
                          $"_f{startFrameIndex + 1}-f{actualEndFrameIndex + 1}")

            Dim targetFolder As String = If(isSingleFrameExport,
                                    If(String.IsNullOrWhiteSpace(singleFolder), clsMusicShow.MUSICSHOWILDASINGLE, singleFolder),
                                    If(String.IsNullOrWhiteSpace(multiFolder), clsMusicShow.MUSICSHOWILDAMULTI, multiFolder))

            ' This expression always yields ".ild".
            Dim ext As String = If(".ild".StartsWith("."), ".ild", "..ild")
            finalSavePath = Path.Combine(targetFolder, baseName & suffix & ext)
        End If

        ' Create a temporary in-memory object.
        Dim newIldaObject As New clsILDA()
        ' The temporary object comes from the parameterless constructor, so its terminator
        ' counters are 0 and SaveIlda writes this export's own frame count as the total.
        newIldaObject._file = finalSavePath ' Set the final destination path.
        ' Copy over the necessary metadata from the original file.
        newIldaObject.CompanyName = Me.CompanyName
        newIldaObject.FrameOrObjectName = Me.FrameOrObjectName
        newIldaObject.ScannerHead = Me.ScannerHead
        ' Initialize the data structures for our new object.
        newIldaObject._FileData = New IldaFileData()
        ' Copy over the necessary palettes from the original file.
        If Me._FileData.Palettes IsNot Nothing Then
            For Each paletteEntry As KeyValuePair(Of UInt16, List(Of Color)) In _FileData.Palettes
                ' Each palette list is copied so the export shares no lists with this object;
                ' Color is a structure, so the entries are copies.
                newIldaObject._FileData.Palettes(paletteEntry.Key) = New List(Of Color)(paletteEntry.Value)
            Next
        End If
        ' Clone the selected frames from the original and add them to our new object.
        For i As Integer = startFrameIndex To actualEndFrameIndex
            ' Clone copies every point, so the export and this object can be changed
            ' independently.
            newIldaObject._FileData.Frames.Add(Me._FileData.Frames(i).Clone())
        Next
        ' Now, use the new object to save its in-memory data to disk.
        ' The SaveIlda method will handle directory creation, attribute checks, and terminators.
        newIldaObject.SaveIlda(finalSavePath)
        Return finalSavePath
    End Function
    ''' <summary>
    ''' Writes the load report to a timestamped file in MUSICSHOWLOGS and hands the path back
    ''' through target; an object built with the parameterless constructor has no _Report and gets
    ''' the placeholder file.
    ''' </summary>
    Public Sub SaveLoadReport(ByRef target As String)
        target = clsMusicShow.MUSICSHOWLOGS & filepart(_file, True) & "_loadreport_" & Now.ToString("yyMMddHHmmss") & ".txt"
        If _Report Is Nothing Then
            Dim msg As New lorvitroStack("<LoadReport>")
            msg.Push("No report data available. The Report object is null.", lorvitroMessage.eSeverity.msInfo)
            msg.SaveAsTXT(target)
            Exit Sub
        End If
        _Report.SaveAsTXT(target)
    End Sub
#End Region
End Class
Partial Public Class clsILDA

    ''' <summary>
    ''' Computes per-frame statistics and a file summary, derives recommended optimizer settings,
    ''' and trial-runs IldaOptimizer on the densest frame to tune them under a point limit. Results
    ''' go into Report in sections selected by the AnalysisMode flags and, with amApply, into the
    ''' caller's config.
    ''' </summary>
    Private Class IldaAnalyzer
        Inherits lorvitroBase
        ''' <summary>
        ''' Created afresh by each Analyze call and Nothing before the first one.
        ''' </summary>
        Public Report As lorvitroStack

        Public Sub New()

        End Sub

        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim retval As New lorvitroStack()
                retval.PushStatus("Report", If(Report IsNot Nothing, Report.ToString(), "No report generated."), 21)
                Return retval
            End Get
        End Property
        ''' <summary>
        ''' Steps: seed the summary with defaults, analyze every frame and fold the results into
        ''' maxima and totals, derive the spacing recommendation from the average vector length,
        ''' pick FPS and scan rate from the densest frame, auto-tune against the point limit,
        ''' optionally apply to configToUpdate, then write report sections. Sections appear in this
        ''' fixed order whatever flags are set.
        ''' </summary>
        Public Sub Analyze(frames As List(Of ILDAFrame), mode As clsILDA.AnalysisMode, configToUpdate As clsILDA.Helios, overallSharpCornerAngleThreshold As Double, overallLongJumpThreshold As Double)


            Dim invariantCulture As CultureInfo = CultureInfo.InvariantCulture
            Report = New lorvitroStack("<AnalysisReport>")

            Dim framesAnalysisResults As New List(Of IldaFrameAnalysis)
            ' IldaFileAnalysisSummary is a structure, so this declaration already holds zeros;
            ' only fields needing another starting value are set below.
            Dim summary As IldaFileAnalysisSummary
            ' Starts at the largest Integer so the first non-empty frame lowers it; it is set back
            ' to 0 after the loop when no frame had points.
            summary.MinPointsInAnyFrame = Integer.MaxValue
            ' -1 stands for "no frame". FrameNumberOfMaxPoints stays -1 only when every frame is
            ' empty, because the comparison is strict against a starting count of 0, and that
            ' skips the auto-tuning step.
            summary.FrameNumberOfMaxPoints = -1       ' Initialize to ensure it's always set
            summary.FrameNumberOfMaxSharpCorners = -1 ' Initialize to ensure it's always set

            ' The RDP epsilon starts at its default and can only rise, because the loop keeps the
            ' larger of it and each frame's suggestion.
            summary.RecommendedRdpEpsilon = IldaDefaultSettings.RdpEpsilon.DefaultValue
            summary.RecommendedMaxInterPointDistance = IldaDefaultSettings.MaxInterPointDistance.DefaultValue
            summary.RecommendedMinAngleForCornerDwellDegrees = IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue
            ' Initialize to their no-dwell defaults or MinValue appropriate for "take the max"
            summary.RecommendedCornerDwellPointCount = 0
            ' Dwell counts start at 0 and rise to the largest per-frame suggestion.
            summary.RecommendedColorChangeDwellPointCount = 0
            summary.RecommendedMaxAccelerationTier = "N/A"

            ' Initialize new summary fields for long jump recommendations
            summary.RecommendedFramesPerSecond = IldaDefaultSettings.FPS.DefaultValue
            ' Filled in after the loop from the densest frame.
            summary.RecommendedScanRate = 0 ' Will be calculated

            summary.TotalLongJumpsWithoutBlanking = 0 ' Initialize the count
            summary.AverageLongJumpsPerFrame = 0 ' Initialize the average
            ' The threshold used for detection is reported back unchanged as the recommendation.
            summary.RecommendedLongJumpThreshold = overallLongJumpThreshold
            ' Long-jump dwells start at the default and can only rise through the loop.
            summary.RecommendedLongJumpDwellPoints = IldaDefaultSettings.AnalysisSuggestedJumpDwells.DefaultValue

            ' With no frames only a notice is written, and configToUpdate is left as it is.
            If frames Is Nothing OrElse frames.Count = 0 Then
                Report.Push("--- No frames provided for analysis. ---", lorvitroMessage.eSeverity.msInfo)
                Exit Sub
            End If
            summary.TotalFrames = frames.Count

            Dim totalPointsAcrossAllFrames As Long = 0
            Dim totalVisiblePointsAcrossAllFrames As Long = 0
            Dim totalBlankedPointsAcrossAllFrames As Long = 0
            Dim totalSharpCornersAcrossAllFrames As Long = 0
            Dim totalLongJumpsWithoutBlankingAcrossAllFrames As Long = 0 ' New total for long jumps

            For i As Integer = 0 To frames.Count - 1
                Dim currentFrame As ILDAFrame = frames(i)
                ' Every frame is analyzed, palette frames included, so palette entries count as
                ' points here.
                Dim frameResult As IldaFrameAnalysis = AnalyzeFrame(currentFrame, overallSharpCornerAngleThreshold, overallLongJumpThreshold) ' Pass long jump threshold here
                framesAnalysisResults.Add(frameResult)

                totalPointsAcrossAllFrames += frameResult.TotalPoints
                totalVisiblePointsAcrossAllFrames += frameResult.VisiblePoints
                totalBlankedPointsAcrossAllFrames += frameResult.BlankedPoints
                totalSharpCornersAcrossAllFrames += frameResult.SharpCornerCount
                totalLongJumpsWithoutBlankingAcrossAllFrames += frameResult.LongJumpsWithoutBlanking ' Accumulate long jumps

                ' The strict comparison keeps the earliest frame when several share the highest
                ' point count.
                If frameResult.TotalPoints > summary.MaxPointsInAnyFrame Then
                    summary.MaxPointsInAnyFrame = frameResult.TotalPoints
                    summary.FrameNumberOfMaxPoints = i
                End If
                ' Empty frames are excluded from the minimum.
                If frameResult.TotalPoints > 0 AndAlso frameResult.TotalPoints < summary.MinPointsInAnyFrame Then
                    summary.MinPointsInAnyFrame = frameResult.TotalPoints
                End If
                If frameResult.SharpCornerCount > summary.MaxSharpCornersInAnyFrame Then
                    summary.MaxSharpCornersInAnyFrame = frameResult.SharpCornerCount
                    summary.FrameNumberOfMaxSharpCorners = i
                End If

                ' Each recommendation keeps the largest value any frame suggested. A frame with
                ' fewer than two points returns from AnalyzeFrame with its constructor defaults,
                ' so it contributes those default suggestions here.
                summary.RecommendedRdpEpsilon = Math.Max(summary.RecommendedRdpEpsilon, frameResult.SuggestedRdpEpsilon)
                summary.RecommendedCornerDwellPointCount = Math.Max(summary.RecommendedCornerDwellPointCount, frameResult.SuggestedCornerDwellCount)
                summary.RecommendedColorChangeDwellPointCount = Math.Max(summary.RecommendedColorChangeDwellPointCount, frameResult.SuggestedColorChangeDwellPointCount)
                ' RecommendedMaxInterPointDistance is now set after the loop from average vector length.
                ' Aggregate long jump dwell points
                summary.RecommendedLongJumpDwellPoints = Math.Max(summary.RecommendedLongJumpDwellPoints, frameResult.SuggestedLongJumpDwellPoints)
            Next

            ' Calculate the overall average vector length to determine RecommendedMaxInterPointDistance
            If summary.TotalFrames > 0 Then
                Dim framesWithVectors As Long = 0
                Dim totalAvgVectorLenAcrossAllFrames As Double = 0
                For Each fa As IldaFrameAnalysis In framesAnalysisResults
                    ' Frames without any visible vector have an average of 0 and are left out, so
                    ' they do not pull the overall average down.
                    If fa.AverageVectorLength > 0 Then ' Only consider frames that actually have vectors
                        totalAvgVectorLenAcrossAllFrames += fa.AverageVectorLength
                        framesWithVectors += 1
                    End If
                Next

                Dim overallAvgVectorLength As Double = 0
                If framesWithVectors > 0 Then
                    overallAvgVectorLength = totalAvgVectorLenAcrossAllFrames / framesWithVectors
                End If

                ' Set MaxInterPointDistance based on overall average vector length FROM UNITS TO 1/16ths (standard settings in Hellios)
                If overallAvgVectorLength > 0 AndAlso overallAvgVectorLength < 3000 Then
                    ' The optimizer multiplies MaxInterPointDistance by 16, so the average is
                    ' divided by 16 here and rounded to one decimal: an average vector of 800
                    ' units becomes 50.0. An average of 0, or of 3000 or more, keeps the default.
                    summary.RecommendedMaxInterPointDistance = Math.Round(overallAvgVectorLength / 16.0, 1)
                End If
            End If

            ' Finalize File Summary
            summary.TotalPointsAcrossAllFrames = totalPointsAcrossAllFrames
            summary.TotalLongJumpsWithoutBlanking = CInt(totalLongJumpsWithoutBlankingAcrossAllFrames) ' Store the total
            If summary.TotalFrames > 0 Then
                ' Averages divide by all frames, empty ones included.
                summary.AveragePointsPerFrame = CDbl(totalPointsAcrossAllFrames) / summary.TotalFrames
                summary.AverageVisiblePointsPerFrame = CDbl(totalVisiblePointsAcrossAllFrames) / summary.TotalFrames
                summary.AverageBlankedPointsPerFrame = CDbl(totalBlankedPointsAcrossAllFrames) / summary.TotalFrames
                summary.AverageSharpCornersPerFrame = CDbl(totalSharpCornersAcrossAllFrames) / summary.TotalFrames
                summary.AverageLongJumpsPerFrame = CDbl(totalLongJumpsWithoutBlankingAcrossAllFrames) / summary.TotalFrames ' Calculate average
            End If
            ' Resets the sentinel when no frame had points, so reports show 0.
            If summary.MinPointsInAnyFrame = Integer.MaxValue Then summary.MinPointsInAnyFrame = 0
            ' The corner angle threshold is recommended only when some frame asked for corner
            ' dwells; otherwise the default angle stays.
            If summary.RecommendedCornerDwellPointCount > 0 Then
                summary.RecommendedMinAngleForCornerDwellDegrees = overallSharpCornerAngleThreshold
            End If

            ' Calculate recommended FPS and Scan Rate from the most demanding frame
            If summary.MaxPointsInAnyFrame > 0 Then
                ' Frame-rate tiers by the densest frame: under 750 points 30 fps, under 2000 25,
                ' under 4000 20, otherwise 15; the scan rate is that point count times the rate.
                ' Example: 1800 points give 25 fps and 45000 points per second.
                Dim calculatedFps As Double
                ' Determine FPS based on point count thresholds
                If summary.MaxPointsInAnyFrame < 750 Then
                    calculatedFps = 30.0
                ElseIf summary.MaxPointsInAnyFrame < 2000 Then
                    calculatedFps = 25.0
                ElseIf summary.MaxPointsInAnyFrame < 4000 Then
                    calculatedFps = 20.0
                Else
                    calculatedFps = 15.0
                End If
                summary.RecommendedFramesPerSecond = calculatedFps
                summary.RecommendedScanRate = summary.MaxPointsInAnyFrame * calculatedFps
            Else
                ' No points anywhere gives 0 for both, which amApply then writes into the config.
                summary.RecommendedFramesPerSecond = 0
                summary.RecommendedScanRate = 0
            End If

            ' --- AUTO-TUNING REJECTION SETTINGS FOR HARDWARE LIMIT (4096) ---
            If summary.FrameNumberOfMaxPoints >= 0 Then
                Dim hardLimit As Integer = 4000 ' Use the absolute 4096 max but buffer by 96 for overshoots/startup flicker.
                ' tunedConfig starts from defaults and only geometry and dwell settings are
                ' seeded, so its FPS of 30 and TargetScannerPpsRate of 30000 stay. The trial
                ' optimizer therefore targets 30000 / 30 = 1000 points per frame and scales
                ' epsilon and spacing for denser frames, on top of the changes made in the loop
                ' below.
                Dim tunedConfig As New Helios()

                ' Seed the tunable config with our auto-detected geometry baselines
                tunedConfig.RdpEpsilon = summary.RecommendedRdpEpsilon
                tunedConfig.MaxInterPointDistance = summary.RecommendedMaxInterPointDistance
                tunedConfig.MinAngleForCornerDwellDegrees = summary.RecommendedMinAngleForCornerDwellDegrees
                tunedConfig.CornerDwellPointCount = summary.RecommendedCornerDwellPointCount
                tunedConfig.ColorChangeDwellPointCount = summary.RecommendedColorChangeDwellPointCount
                tunedConfig.LongJumpThreshold = summary.RecommendedLongJumpThreshold
                tunedConfig.LongJumpDepartureDwellPoints = summary.RecommendedLongJumpDwellPoints
                tunedConfig.LongJumpArrivalDwellPoints = summary.RecommendedLongJumpDwellPoints

                Dim originalFrame As clsILDA.ILDAFrame = frames(summary.FrameNumberOfMaxPoints)
                Dim optimizerTestObj As New IldaOptimizer()
                ' Each trial works on a one-element list holding a clone, so the analyzed frames
                ' are never replaced by trial output.
                Dim testFrameList As New List(Of ILDAFrame) From {originalFrame.Clone()}

                ' Run initial test
                optimizerTestObj.Optimize(testFrameList, tunedConfig)
                Dim testPointCount As Integer = testFrameList(0).PointCount
                Dim reductionAttempts As Integer = 0
                Dim needsTuning As Boolean = False

                ' --- AGGRESSIVE REDUCTION LOOP ---
                ' Keep reducing until the peak frame drops below the hardware limit, max 10 times
                While testPointCount > hardLimit AndAlso reductionAttempts < 10
                    ' At most 10 rounds: each raises the RDP epsilon by 0.5 and multiplies the
                    ' spacing by 1.25, so from 1.5 and 150 three rounds reach 3.0 and about 293.
                    ' From round 6 on, corner and long-jump dwell counts also drop by one each,
                    ' never below 0. A larger spacing means fewer fill points, so both changes
                    ' lower the count.
                    reductionAttempts += 1
                    needsTuning = True

                    ' Degrade parameters incrementally to simplify vectors and drop dwell points
                    tunedConfig.RdpEpsilon += 0.5
                    tunedConfig.MaxInterPointDistance *= 1.25

                    ' Slowly strip away safety dwell point buffers if simplification isn't enough
                    If reductionAttempts > 5 Then
                        If tunedConfig.CornerDwellPointCount > 0 Then tunedConfig.CornerDwellPointCount -= 1
                        If tunedConfig.LongJumpDepartureDwellPoints > 0 Then tunedConfig.LongJumpDepartureDwellPoints -= 1
                        If tunedConfig.LongJumpArrivalDwellPoints > 0 Then tunedConfig.LongJumpArrivalDwellPoints -= 1
                    End If

                    ' Re-run optimizer with the updated point loosened config
                    testFrameList = New List(Of ILDAFrame) From {originalFrame.Clone()}
                    ' A fresh clone each round makes every trial start from the original points
                    ' rather than from the previous trial's output.
                    optimizerTestObj.Optimize(testFrameList, tunedConfig)
                    testPointCount = testFrameList(0).PointCount
                End While

                ' Commit the tuned engine calculations safely back to the main analysis report object
                summary.RecommendedRdpEpsilon = tunedConfig.RdpEpsilon
                summary.RecommendedMaxInterPointDistance = tunedConfig.MaxInterPointDistance
                summary.RecommendedCornerDwellPointCount = tunedConfig.CornerDwellPointCount
                summary.RecommendedLongJumpDwellPoints = Math.Max(tunedConfig.LongJumpArrivalDwellPoints, tunedConfig.LongJumpDepartureDwellPoints)


                ' Isolate Auto-Tuning journey into a dedicated detail section for the navigation breadcrumbs
                If needsTuning Then
                    Report.PushSep("Helios Hardware Limit Auto-Tuning", lorvitroStack.eSepType.maj)
                    ' The message depends on whether the final trial got under the limit or the
                    ' rounds ran out first.
                    If testPointCount <= hardLimit Then
                        Report.Push($"Frame {summary.FrameNumberOfMaxPoints.ToString} originally optimized to > 4000 points.", lorvitroMessage.eSeverity.msInfo)
                        Report.Push($"Analyzer auto-tuned point-reduction settings over {reductionAttempts.ToString} iteration(s).", lorvitroMessage.eSeverity.msInfo)
                        Report.Push($"New expected peak point count: {testPointCount.ToString} (Safe for DAC).", lorvitroMessage.eSeverity.msInfo)
                    Else
                        Report.Push($"CRITICAL WARNING: Even with aggressive reduction, Frame {summary.FrameNumberOfMaxPoints.ToString} exceeds 4096 points.", lorvitroMessage.eSeverity.msInfo)
                        Report.Push($"Lowest point count achieved: {testPointCount.ToString}.", lorvitroMessage.eSeverity.msInfo)
                        Report.Push("The image will forcibly truncate at runtime. This file is too dense.", lorvitroMessage.eSeverity.msInfo)
                    End If
                End If
            End If
            ' --- END AUTO-TUNING ---
            If mode.HasFlag(clsILDA.AnalysisMode.amApply) Then
                ' amApply copies the recommendations into the caller's Helios object. Colour dwell
                ' count and corner angle are not changed by the tuning loop, and FPS and scan rate
                ' may be 0 when no frame had points.
                configToUpdate.RdpEpsilon = summary.RecommendedRdpEpsilon
                configToUpdate.MaxInterPointDistance = summary.RecommendedMaxInterPointDistance
                configToUpdate.MinAngleForCornerDwellDegrees = summary.RecommendedMinAngleForCornerDwellDegrees
                configToUpdate.CornerDwellPointCount = summary.RecommendedCornerDwellPointCount
                configToUpdate.ColorChangeDwellPointCount = summary.RecommendedColorChangeDwellPointCount
                configToUpdate.FPS = summary.RecommendedFramesPerSecond
                configToUpdate.TargetScannerPpsRate = CInt(summary.RecommendedScanRate)
                configToUpdate.LongJumpThreshold = summary.RecommendedLongJumpThreshold
                configToUpdate.LongJumpDepartureDwellPoints = summary.RecommendedLongJumpDwellPoints
                configToUpdate.LongJumpArrivalDwellPoints = summary.RecommendedLongJumpDwellPoints
            End If

            If mode.HasFlag(clsILDA.AnalysisMode.amNotes) Then
                ' Notes explain how the recommendations were formed and warn when long jumps
                ' without blanking were found.
                Report.PushSep("Misc Notes", lorvitroStack.eSepType.maj)
                Report.Push("Optimizer settings (RDP Epsilon; Dwell Counts; Dwell Angle) are generally the MAX suggested by any single frame; or a default if none suggested.", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"Performance targets (FPS; Scan Rate) are based on the most demanding frame (Frame {summary.FrameNumberOfMaxPoints.ToString} with {summary.MaxPointsInAnyFrame.ToString} points).", lorvitroMessage.eSeverity.msInfo)
                If summary.TotalLongJumpsWithoutBlanking > 0 Then
                    Report.Push($"WARNING: Detected {summary.TotalLongJumpsWithoutBlanking.ToString} long jumps across visible segments. Consider enabling optimizer's long jump blanking repair.", lorvitroMessage.eSeverity.msInfo)
                End If

            End If

            If mode.HasFlag(clsILDA.AnalysisMode.amFileSummary) Then
                ' File totals and extremes; MinPointsInAnyFrame has already been reset to 0 when
                ' no frame had points.
                Report.PushSep("File Analysis", lorvitroStack.eSepType.maj)
                Report.Push($"TotalFramesInFile: {summary.TotalFrames.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"TotalPointsAcrossAllFrames: {summary.TotalPointsAcrossAllFrames.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"AveragePointsPerFrame: {summary.AveragePointsPerFrame.ToString("F2", invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"MaxPointsInAnyFrame: {summary.MaxPointsInAnyFrame.ToString(invariantCulture)} (Frame {summary.FrameNumberOfMaxPoints.ToString(invariantCulture)})", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"MinNonZeroPointsInAnyFrame: {(If(summary.MinPointsInAnyFrame = Integer.MaxValue, 0, summary.MinPointsInAnyFrame)).ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"TotalLongJumpsWithoutBlanking (Threshold > {overallLongJumpThreshold.ToString(invariantCulture)} units): {summary.TotalLongJumpsWithoutBlanking.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
            End If

            If mode.HasFlag(clsILDA.AnalysisMode.amRecommends) Then
                ' The recommended values as they stand after tuning, formatted with the invariant
                ' culture.
                Report.PushSep("Recommended Optimizer Settings", lorvitroStack.eSepType.maj)
                Report.Push($"RdpEpsilon: {summary.RecommendedRdpEpsilon.ToString("F2", invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"MaxInterPointDistance: {summary.RecommendedMaxInterPointDistance.ToString("F1", invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"MinAngleForCornerDwellDegrees: {summary.RecommendedMinAngleForCornerDwellDegrees.ToString(invariantCulture)} degrees", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"CornerDwellPointCount: {summary.RecommendedCornerDwellPointCount.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"ColorChangeDwellPointCount: {summary.RecommendedColorChangeDwellPointCount.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"RecommendedFramesPerSecond: {summary.RecommendedFramesPerSecond.ToString("F1", invariantCulture)} FPS", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"RecommendedScanRate: {summary.RecommendedScanRate.ToString("F0", invariantCulture)} PPS", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"LongJumpDetectionThreshold (Optimizer): {summary.RecommendedLongJumpThreshold.ToString("F0", invariantCulture)} units", lorvitroMessage.eSeverity.msInfo)
                Report.Push($"LongJumpDwellPoints (Optimizer): {summary.RecommendedLongJumpDwellPoints.ToString(invariantCulture)} points", lorvitroMessage.eSeverity.msInfo)
            End If

            If mode.HasFlag(clsILDA.AnalysisMode.amFrameSummary) Then
                ' Builds one nested stack per frame with its point count, sharp corner count and
                ' the notes AnalyzeFrame collected, all under one details stack.
                Report.PushSep("Frame Analysis Details", lorvitroStack.eSepType.maj)
                Dim iFrameDetails As New lorvitroStack($"<FrameAnalysisDetails>")
                For i As Integer = 0 To framesAnalysisResults.Count - 1
                    Dim fa = framesAnalysisResults(i)
                    Dim retvalfa As New lorvitroStack($"FrameAnalysis {i.ToString(invariantCulture)}")
                    retvalfa.Push($"TotalPoints: {fa.TotalPoints.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                    retvalfa.Push($"SharpCornerCount (Angle < {fa.AnalysisSharpCornerAngleThresholdDegrees.ToString(invariantCulture)} degrees): {fa.SharpCornerCount.ToString(invariantCulture)}", lorvitroMessage.eSeverity.msInfo)
                    For Each frame_note In fa.Notes
                        retvalfa.Push(frame_note, lorvitroMessage.eSeverity.msInfo)
                    Next
                    iFrameDetails.Push(retvalfa, lorvitroMessage.eSeverity.msInfo)
                Next
                Report.Push(iFrameDetails, lorvitroMessage.eSeverity.msInfo)
            End If
        End Sub
        ''' <summary>
        ''' One pass over the points counts blanked and visible points, long jumps between
        ''' consecutive visible points, distinct colour indexes, runs of equal colour and blanking,
        ''' colour changes, vector lengths between visible neighbours and sharp corners over visible
        ''' triples. Suggested optimizer settings and a frame rate are then derived from these
        ''' counts and noted. Frames with fewer than two points return with only a note and the
        ''' constructor's default suggestions.
        ''' </summary>
        Private Shared Function AnalyzeFrame(frame As ILDAFrame, sharpCornerAngleThresholdDegrees As Double, longJumpThresholdForFrameAnalysis As Double) As IldaFrameAnalysis
            ' TotalPoints is set once by the constructor from the frame's point count and is not
            ' recounted, so later ratios use that count.
            Dim frameAnalysis As New IldaFrameAnalysis(If(frame IsNot Nothing, frame.PointCount, 0), sharpCornerAngleThresholdDegrees, longJumpThresholdForFrameAnalysis) ' Initialize with frame point count and threshold

            If frame Is Nothing OrElse frame.PointCount < 2 Then
                frameAnalysis.Notes.Add("Frame is empty or has less than 2 points for meaningful analysis.")
                Return frameAnalysis
            End If

            Dim currentSegmentPointCount As Integer = 0
            Dim totalVectorLength As Double = 0
            Dim validVectorsInFrame As Integer = 0
            Dim distinctColorsInFrame As New HashSet(Of Byte)() ' To count distinct colors per frame

            For i As Integer = 0 To frame.PointCount - 1
                Dim currentPoint As IldaPoint = frame.Points(i)
                If currentPoint.IsBlanking Then
                    frameAnalysis.BlankedPoints += 1
                Else
                    frameAnalysis.VisiblePoints += 1
                End If

                ' Check for long jump without blanking (simplified check)
                If i > 0 AndAlso Not currentPoint.IsBlanking Then
                    ' A long jump is a step between two visible points whose 3D distance exceeds
                    ' the threshold; with the default 2000, a move from (0,0,0) to (3000,0,0)
                    ' counts, while any move into or out of a blanked point does not.
                    Dim prevPointForLongJump As IldaPoint = frame.Points(i - 1)
                    If Not prevPointForLongJump.IsBlanking AndAlso Distance(frame.Points(i - 1), currentPoint) > frameAnalysis.AnalysisLongJumpThreshold Then
                        frameAnalysis.LongJumpsWithoutBlanking += 1
                    End If
                End If

                ' Colour indexes of blanked points also count toward the distinct colours.
                distinctColorsInFrame.Add(currentPoint.ColorIndex)
                currentSegmentPointCount += 1

                If i > 0 Then
                    Dim prevPoint As IldaPoint = frame.Points(i - 1)
                    ' A run ends when colour or blanking changes. The counter already includes the
                    ' current point, so the finished run's length is the counter minus one, and
                    ' the counter restarts at 1 for the new run. Example: colours A, A, B reach
                    ' the change at the third point with counter 3, recording a run of 2.
                    If currentPoint.ColorIndex <> prevPoint.ColorIndex OrElse currentPoint.IsBlanking <> prevPoint.IsBlanking Then
                        frameAnalysis.NumberOfSegments += 1
                        If currentSegmentPointCount - 1 > 0 Then
                            frameAnalysis.MaxPointsInSegment = Math.Max(frameAnalysis.MaxPointsInSegment, currentSegmentPointCount - 1)
                            frameAnalysis.MinPointsInSegment = Math.Min(frameAnalysis.MinPointsInSegment, currentSegmentPointCount - 1)
                        End If
                        currentSegmentPointCount = 1
                    End If

                    ' Count actual color changes within the frame
                    If currentPoint.ColorIndex <> prevPoint.ColorIndex Then
                        frameAnalysis.NumberOfColorChanges += 1
                    End If

                    ' --- Vector length calculation ---
                    If Not prevPoint.IsBlanking AndAlso Not currentPoint.IsBlanking Then
                        ' Vector lengths come only from visible-to-visible steps, and zero-length
                        ' steps are skipped so repeated points do not pull the average or minimum
                        ' to 0.
                        Dim vectorLength As Double = Distance(prevPoint, currentPoint)
                        If vectorLength > Double.Epsilon Then
                            totalVectorLength += vectorLength
                            validVectorsInFrame += 1
                            frameAnalysis.MaxVectorLength = Math.Max(frameAnalysis.MaxVectorLength, vectorLength)
                            frameAnalysis.MinVectorLengthNonZero = Math.Min(frameAnalysis.MinVectorLengthNonZero, vectorLength)
                        End If
                    End If
                End If


                If i >= 2 Then
                    Dim p1 As IldaPoint = frame.Points(i - 2)
                    Dim p2 As IldaPoint = frame.Points(i - 1)
                    Dim p3 As IldaPoint = currentPoint
                    ' A corner counts when all three points are visible, neither adjacent pair
                    ' repeats a position and the angle is under the threshold: with the default
                    ' 150, a right angle (90) counts and a straight line (180) does not.
                    If Not p1.IsBlanking AndAlso Not p2.IsBlanking AndAlso Not p3.IsBlanking AndAlso
               Not p1.IsGeometricallyIdentical(p2) AndAlso Not p2.IsGeometricallyIdentical(p3) AndAlso
               CalculateAngleDegrees(p1, p2, p3) < sharpCornerAngleThresholdDegrees Then
                        frameAnalysis.SharpCornerCount += 1
                    End If
                End If
            Next

            ' The run still open at the end is closed here; because the counter restarts at 1,
            ' every frame reaching this point gets at least one segment.
            If currentSegmentPointCount > 0 Then
                frameAnalysis.NumberOfSegments += 1
                frameAnalysis.MaxPointsInSegment = Math.Max(frameAnalysis.MaxPointsInSegment, currentSegmentPointCount)
                frameAnalysis.MinPointsInSegment = Math.Min(frameAnalysis.MinPointsInSegment, currentSegmentPointCount)
            End If
            ' Sentinels still at their starting values are replaced with usable numbers;
            ' MinVectorLengthNonZero becomes 0 when the frame had no visible vector.
            If frameAnalysis.MinPointsInSegment = Integer.MaxValue Then frameAnalysis.MinPointsInSegment = If(frameAnalysis.TotalPoints > 0, frameAnalysis.TotalPoints, 0)
            If frameAnalysis.MinVectorLengthNonZero = Double.MaxValue Then frameAnalysis.MinVectorLengthNonZero = 0

            frameAnalysis.DistinctColorsUsed = distinctColorsInFrame.Count
            If frameAnalysis.NumberOfSegments > 0 Then frameAnalysis.AveragePointsPerSegment = CDbl(frameAnalysis.TotalPoints) / frameAnalysis.NumberOfSegments

            ' Calculate average vector length for the frame
            If validVectorsInFrame > 0 Then
                frameAnalysis.AverageVectorLength = totalVectorLength / validVectorsInFrame
            End If

            ' --- Suggested Tuning Parameters (for Optimizer settings) ---
            frameAnalysis.Notes.Add("--- Suggested Tuning Parameters (for Optimizer) ---")
            ' RDP suggestion tiers by point count: over 30000 suggests 3.0, over 10000 2.0,
            ' otherwise the constructor's default stays.
            If frameAnalysis.TotalPoints > 30000 Then ' Example high point count
                frameAnalysis.SuggestedRdpEpsilon = 3.0
                frameAnalysis.Notes.Add($"High point count ({frameAnalysis.TotalPoints.ToString}). Suggesting higher RdpEpsilon ({frameAnalysis.SuggestedRdpEpsilon.ToString}).")
            ElseIf frameAnalysis.TotalPoints > 10000 Then
                frameAnalysis.SuggestedRdpEpsilon = 2.0
                frameAnalysis.Notes.Add($"High point count ({frameAnalysis.TotalPoints.ToString}). Suggesting RdpEpsilon ({frameAnalysis.SuggestedRdpEpsilon.ToString}).")
            End If

            ' Corner dwell tiers by sharp corners: over 20 suggests 2 dwells, over 5 suggests 1,
            ' otherwise 0; the suggested angle is the threshold used for counting.
            If frameAnalysis.SharpCornerCount > 20 Then ' Example high sharp corner count
                frameAnalysis.SuggestedMinAngleForCornerDwell = sharpCornerAngleThresholdDegrees
                frameAnalysis.SuggestedCornerDwellCount = 2 ' More for many sharp corners
                frameAnalysis.Notes.Add($"Frame has {frameAnalysis.SharpCornerCount.ToString} sharp corners. Suggesting MinAngle={frameAnalysis.SuggestedMinAngleForCornerDwell.ToString}°, DwellCount={frameAnalysis.SuggestedCornerDwellCount.ToString}.")

            ElseIf frameAnalysis.SharpCornerCount > 5 Then
                frameAnalysis.SuggestedMinAngleForCornerDwell = sharpCornerAngleThresholdDegrees
                frameAnalysis.SuggestedCornerDwellCount = 1
                frameAnalysis.Notes.Add($"Frame has some sharp corners ({frameAnalysis.SharpCornerCount.ToString}). Suggesting MinAngle={frameAnalysis.SuggestedMinAngleForCornerDwell.ToString}°, DwellCount={frameAnalysis.SuggestedCornerDwellCount.ToString}.")
            Else
                frameAnalysis.SuggestedCornerDwellCount = 0
            End If

            ' Colour dwell tiers by colour changes: over 10 suggests 2, over 3 suggests 1,
            ' otherwise 0; only the top tier adds a note.
            If frameAnalysis.NumberOfColorChanges > 10 Then ' Example: 10+ color changes
                frameAnalysis.SuggestedColorChangeDwellPointCount = 2 ' More for many changes
                frameAnalysis.Notes.Add($"Frequent color changes ({frameAnalysis.NumberOfColorChanges.ToString}). Suggesting ColorDwellCount={frameAnalysis.SuggestedColorChangeDwellPointCount.ToString}.")
            ElseIf frameAnalysis.NumberOfColorChanges > 3 Then
                frameAnalysis.SuggestedColorChangeDwellPointCount = 1 ' Moderate
            Else
                frameAnalysis.SuggestedColorChangeDwellPointCount = 0 ' Default is None
            End If

            ' Add suggested dwell points for long jumps if present
            If frameAnalysis.LongJumpsWithoutBlanking > 0 Then
                ' Keep the default suggested in IldaFrameAnalysis
                frameAnalysis.Notes.Add($"Frame has {frameAnalysis.LongJumpsWithoutBlanking.ToString} long jumps. Suggesting {frameAnalysis.SuggestedLongJumpDwellPoints.ToString} dwell points for optimizer.")
            Else
                ' Without long jumps the suggestion is 0; with any, the constructor's default
                ' stays.
                frameAnalysis.SuggestedLongJumpDwellPoints = 0 ' Ensure zero if no jumps detected
            End If

            ' Suggested Performance Targets for this frame
            frameAnalysis.Notes.Add("--- Suggested Performance Targets (For This Frame) ---")
            ' Uses the same rate tiers as the file summary, applied to this frame alone: 3000
            ' points give 20 fps and a scan rate of 60000.
            If frameAnalysis.TotalPoints > 0 Then
                Dim calculatedFps As Double
                If frameAnalysis.TotalPoints < 750 Then
                    calculatedFps = 30.0
                ElseIf frameAnalysis.TotalPoints < 2000 Then
                    calculatedFps = 25.0
                ElseIf frameAnalysis.TotalPoints < 4000 Then
                    calculatedFps = 20.0
                Else
                    calculatedFps = 15.0
                End If
                frameAnalysis.RecommendedFramesPerSecond = calculatedFps
                frameAnalysis.RecommendedScanRate = frameAnalysis.TotalPoints * calculatedFps
                frameAnalysis.Notes.Add($"Rec. Target FPS: {frameAnalysis.RecommendedFramesPerSecond.ToString("F1")} fps, Resulting Scan Rate: {frameAnalysis.RecommendedScanRate.ToString("F0")} pps")
            End If

            Return frameAnalysis
        End Function
        ''' <summary>
        ''' Per-frame result of AnalyzeFrame. As a structure it is copied by value, so AnalyzeFrame
        ''' fills a local copy and returns it; the Notes list is the one reference shared between
        ''' copies.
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
            ' Fields for Vector Length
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
            ''' Seeds the suggestions with the defaults and sets the minimum trackers to their
            ''' type's largest value so the first Math.Min takes the real value. Notes has to be
            ''' created here, because a structure's reference fields otherwise start as Nothing.
            ''' </summary>
            Public Sub New(total As Integer, cornerThreshold As Double, longJumpThresholdForAnalysis As Double)
                Me.TotalPoints = total
                Me.AnalysisSharpCornerAngleThresholdDegrees = cornerThreshold
                Me.AnalysisLongJumpThreshold = longJumpThresholdForAnalysis
                Me.Notes = New List(Of String)()
                Me.SuggestedRdpEpsilon = IldaDefaultSettings.RdpEpsilon.DefaultValue
                Me.SuggestedMinAngleForCornerDwell = IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue
                Me.SuggestedCornerDwellCount = IldaDefaultSettings.CornerDwellPointCount.DefaultValue
                Me.SuggestedColorChangeDwellPointCount = IldaDefaultSettings.ColorChangeDwellPointCount.DefaultValue
                Me.SuggestedLongJumpDwellPoints = IldaDefaultSettings.AnalysisSuggestedJumpDwells.DefaultValue
                Me.BlankedPoints = 0
                Me.VisiblePoints = 0
                Me.LongJumpsWithoutBlanking = 0
                Me.SharpCornerCount = 0
                Me.MinPointsInSegment = Integer.MaxValue
                Me.MinVectorLengthNonZero = Double.MaxValue
            End Sub
        End Structure
        ''' <summary>
        ''' File-wide totals, extremes and recommendations gathered by Analyze.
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
End Class
Partial Public Class clsILDA

    ''' <summary>
    ''' Optimizer and playback settings serialized to XML under the root element Helios, with each
    ''' property's Order fixing its element position. The constructor fills every property from
    ''' IldaDefaultSettings, Clone and CopyFrom copy all of them, and the optimizer and analyzer
    ''' read and update the dwell, simplification and rate settings.
    ''' </summary>
    <XmlRoot("Helios")>
    Public Class Helios
        Inherits lorvitroBase
        Public Const XMLHEADER = "Helios"
        Public Const XMLSUFFIX = ".Helios.xml"
        Public Sub New()
            ' Analyzed starts False, so a new config reads as not yet analyzed.
            Analyzed = False
            ColorChangeDwellPointCount = IldaDefaultSettings.ColorChangeDwellPointCount.DefaultValue
            CornerDwellPointCount = IldaDefaultSettings.CornerDwellPointCount.DefaultValue
            FPS = IldaDefaultSettings.FPS.DefaultValue
            ILDA = ""
            LongJumpArrivalDwellPoints = IldaDefaultSettings.LongJumpArrivalDwellPoints.DefaultValue
            LongJumpDepartureDwellPoints = IldaDefaultSettings.LongJumpDepartureDwellPoints.DefaultValue
            LongJumpThreshold = IldaDefaultSettings.LongJumpThreshold.DefaultValue
            MasterIntensity = IldaDefaultSettings.MasterIntensity.DefaultValue
            MaxInterPointDistance = IldaDefaultSettings.MaxInterPointDistance.DefaultValue
            MinAngleForCornerDwellDegrees = IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue
            RdpEpsilon = IldaDefaultSettings.RdpEpsilon.DefaultValue
            Scale = IldaDefaultSettings.Scale.DefaultValue
            TargetScannerPpsRate = IldaDefaultSettings.TargetScannerPpsRate.DefaultValue
            [Loop] = IldaDefaultSettings.LoopCount.DefaultValue
        End Sub
        ''' <summary>
        ''' Lists each setting, appending its default when the current value differs, with a label
        ''' width of 21.
        ''' </summary>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Const filelen As Integer = 21
                Dim retval As New lorvitroStack

                retval.PushStatus("analyzed", Analyzed.ToString, filelen)
                retval.PushStatus("ILDA File", ILDA, filelen)

                PushStatusWithDefault(retval, "FPS", FPS, IldaDefaultSettings.FPS.DefaultValue)
                PushStatusWithDefault(retval, "Scale", Scale, IldaDefaultSettings.Scale.DefaultValue)
                PushStatusWithDefault(retval, "Master Intensity", MasterIntensity, IldaDefaultSettings.MasterIntensity.DefaultValue)
                PushStatusWithDefault(retval, "Loop", [Loop], IldaDefaultSettings.LoopCount.DefaultValue)
                PushStatusWithDefault(retval, "Target Scanner PPS Rate", TargetScannerPpsRate, IldaDefaultSettings.TargetScannerPpsRate.DefaultValue)

                PushStatusWithDefault(retval, "RDP Epsilon", RdpEpsilon, IldaDefaultSettings.RdpEpsilon.DefaultValue)
                PushStatusWithDefault(retval, "Max Inter-Point Distance", MaxInterPointDistance, IldaDefaultSettings.MaxInterPointDistance.DefaultValue)
                PushStatusWithDefault(retval, "Min Angle for Corner Dwell", MinAngleForCornerDwellDegrees, IldaDefaultSettings.MinAngleForCornerDwellDegrees.DefaultValue)
                PushStatusWithDefault(retval, "Color Change Dwell Points", ColorChangeDwellPointCount, IldaDefaultSettings.ColorChangeDwellPointCount.DefaultValue)
                PushStatusWithDefault(retval, "Corner Dwell Points", CornerDwellPointCount, IldaDefaultSettings.CornerDwellPointCount.DefaultValue)
                PushStatusWithDefault(retval, "Long Jump Threshold", LongJumpThreshold, IldaDefaultSettings.LongJumpThreshold.DefaultValue)
                PushStatusWithDefault(retval, "Long Jump Departure Dwells", LongJumpDepartureDwellPoints, IldaDefaultSettings.LongJumpDepartureDwellPoints.DefaultValue)
                PushStatusWithDefault(retval, "Long Jump Arrival Dwells", LongJumpArrivalDwellPoints, IldaDefaultSettings.LongJumpArrivalDwellPoints.DefaultValue)
                Return retval
            End Get
        End Property
        ''' <summary>
        ''' Display is computed from ILDA and excluded from XML serialization.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property Display As String
            Get
                ' Shows the file name without folder or extension.
                Return IO.Path.GetFileNameWithoutExtension(ILDA)
            End Get
        End Property
#Region "Properties"
        <XmlElement("Analyzed", Order:=1)>
        Public Property Analyzed As Boolean
        <XmlElement("ColorChangeDwellPointCount", Order:=10)>
        Public Property ColorChangeDwellPointCount As Integer
        <XmlElement("CornerDwellPointCount", Order:=12)>
        Public Property CornerDwellPointCount As Integer
        <XmlElement("FPS", Order:=6)>
        Public Property FPS As Double
        <XmlElement("ILDA", Order:=2)>
        Public Property ILDA As String
        <XmlElement("LongJumpArrivalDwellPoints", Order:=14)>
        Public Property LongJumpArrivalDwellPoints As Integer
        <XmlElement("LongJumpDepartureDwellPoints", Order:=13)>
        Public Property LongJumpDepartureDwellPoints As Integer
        <XmlElement("LongJumpThreshold", Order:=15)>
        Public Property LongJumpThreshold As Double
        <XmlElement("MasterIntensity", Order:=4)>
        Public Property MasterIntensity As Byte
        <XmlElement("MaxInterPointDistance", Order:=9)>
        Public Property MaxInterPointDistance As Double
        <XmlElement("MinAngleForCornerDwellDegrees", Order:=11)>
        Public Property MinAngleForCornerDwellDegrees As Double
        <XmlElement("RdpEpsilon", Order:=8)>
        Public Property RdpEpsilon As Double
        <XmlElement("Scale", Order:=3)>
        Public Property Scale As Integer
        <XmlElement("TargetScannerPpsRate", Order:=7)>
        Public Property TargetScannerPpsRate As Integer
        <XmlElement("Loop", Order:=5)>
        Public Property [Loop] As Integer
#End Region
        ''' <summary>
        ''' A separate copy lets the optimizer scale epsilon and spacing for one frame without
        ''' changing the shared config.
        ''' </summary>
        Public Function Clone() As Helios
            Dim newCopy As New Helios
            newCopy.CopyFrom(Me)
            Return newCopy
        End Function
        Public Sub CopyFrom(source As Helios)
            ' A Nothing source leaves every value unchanged.
            If source Is Nothing Then Exit Sub
            Analyzed = source.Analyzed
            ILDA = source.ILDA
            Scale = source.Scale
            MasterIntensity = source.MasterIntensity
            [Loop] = source.Loop
            FPS = source.FPS
            TargetScannerPpsRate = source.TargetScannerPpsRate
            RdpEpsilon = source.RdpEpsilon
            MaxInterPointDistance = source.MaxInterPointDistance
            ColorChangeDwellPointCount = source.ColorChangeDwellPointCount
            MinAngleForCornerDwellDegrees = source.MinAngleForCornerDwellDegrees
            CornerDwellPointCount = source.CornerDwellPointCount
            LongJumpDepartureDwellPoints = source.LongJumpDepartureDwellPoints
            LongJumpArrivalDwellPoints = source.LongJumpArrivalDwellPoints
            LongJumpThreshold = source.LongJumpThreshold
        End Sub
        ''' <summary>
        ''' Doubles count as default when within 0.00001 of it, so rounding noise does not flag a
        ''' value; other types use Object.Equals, which needs matching boxed types and values.
        ''' Example: FPS 25 against a default of 30 shows "25 (Default:30)".
        ''' </summary>
        Private Sub PushStatusWithDefault(stack As lorvitroStack, key As String, currentValue As Object, defaultValue As Object)

            Dim valStr As String = If(currentValue IsNot Nothing, currentValue.ToString(), "Nothing")
            Dim isNotDefault As Boolean = False

            If TypeOf currentValue Is Double AndAlso TypeOf defaultValue Is Double Then
                If Math.Abs(CDbl(currentValue) - CDbl(defaultValue)) > 0.00001 Then isNotDefault = True
            ElseIf Not Object.Equals(currentValue, defaultValue) Then
                isNotDefault = True
            End If

            If isNotDefault Then
                valStr &= " (Default:" & defaultValue.ToString() & ")"
            End If

            stack.PushStatus(key, valStr, 21)

        End Sub
    End Class
End Class

Partial Public Class clsILDA
    ''' <summary>
    ''' Shared table of SettingDetail entries, one per tunable value, whose DefaultValue seeds
    ''' Helios, the analyzer's starting recommendations and IldaFrameAnalysis suggestions, and is
    ''' shown beside changed values in Helios.ChildStatus. The private constructor keeps the class
    ''' from being instantiated.
    ''' </summary>
    Public NotInheritable Class IldaDefaultSettings
        Public Const ILDA_PATH As String = ""
        Public Shared ReadOnly AnalysisSharpCornerThresholdDegrees As New SettingDetail(Of Double)("AnalysisSharpCornerThresholdDegrees", 150.0, 90.0, 179.0, "Internal analyzer setting.")
        Public Shared ReadOnly AnalysisSuggestedJumpDwells As New SettingDetail(Of Integer)("AnalysisSuggestedJumpDwells", 1, 0, 10, "Internal analyzer setting.")
        Public Shared ReadOnly ColorChangeDwellPointCount As New SettingDetail(Of Integer)("ColorChangeDwellPointCount", 2, 0, 20, "ColorChangeDwellPointCount")
        Public Shared ReadOnly CornerDwellPointCount As New SettingDetail(Of Integer)("CornerDwellPointCount", 2, 0, 20, "CornerDwellPointCount")
        Public Shared ReadOnly FPS As New SettingDetail(Of Double)("FPS", 30.0, 1.0, 120.0, "FPS")
        Public Shared ReadOnly LongJumpArrivalDwellPoints As New SettingDetail(Of Integer)("LongJumpArrivalDwellPoints", 4, 0, 50, "LongJumpArrivalDwellPoints")
        Public Shared ReadOnly LongJumpDepartureDwellPoints As New SettingDetail(Of Integer)("LongJumpDepartureDwellPoints", 4, 0, 50, "LongJumpDepartureDwellPoints")
        Public Shared ReadOnly LongJumpThreshold As New SettingDetail(Of Double)("LongJumpThreshold", 2000.0, 0.0, 30000.0, "LongJumpThreshold")
        Public Shared ReadOnly LoopCount As New SettingDetail(Of Integer)("Loop", 0, 0, 100, "Loop Count")
        Public Shared ReadOnly MasterIntensity As New SettingDetail(Of Byte)("MasterIntensity", 255, 0, 255, "MasterIntensity")
        Public Shared ReadOnly MaxInterPointDistance As New SettingDetail(Of Double)("MaxInterPointDistance", 150.0, 0.0, 5000.0, "MaxInterPointDistance")
        Public Shared ReadOnly MinAngleForCornerDwellDegrees As New SettingDetail(Of Double)("MinAngleForCornerDwellDegrees", 150.0, 90.0, 179.0, "MinAngleForCornerDwellDegrees")
        Public Shared ReadOnly RdpEpsilon As New SettingDetail(Of Double)("RdpEpsilon", 1.5, 0.0, 50.0, "RdpEpsilon")
        Public Shared ReadOnly Scale As New SettingDetail(Of Integer)("Scale", 100, 10, 100, "Scale Percent")
        Public Shared ReadOnly TargetScannerPpsRate As New SettingDetail(Of Integer)("TargetScannerPpsRate", 30000, 1000, 100000, "TargetScannerPpsRate")
        ''' <summary>
        ''' Builds a short RTF document as plain text; braces and backslash control words are RTF
        ''' syntax and have to stay balanced for a viewer to render it.
        ''' </summary>
        Public Shared ReadOnly Property TroubleshootingRtfText As String
            Get
                Dim sb = New StringBuilder()
                sb.AppendLine("{\rtf1\ansi\deff0{\fonttbl{\f0 Segoe UI;}}\fs20")
                sb.AppendLine("\b Troubleshooting Your Laser Display\b0\par\par")
                sb.AppendLine("The analyzer provides great starting settings, but you can override them here to fix common display issues.\par\par")
                sb.AppendLine("}") ' Closing brace for the RTF document
                Return sb.ToString()
            End Get
        End Property
        Private Sub New()

        End Sub
    End Class
End Class

Partial Public Class clsILDA
    ''' <summary>
    ''' Holds the loaded frames and the palettes read from palette sections, keyed by header frame
    ''' number, plus shared lookup tables indexed by colour index. Each load creates a new instance.
    ''' </summary>
    Private Class IldaFileData
        Public Frames As List(Of ILDAFrame)
        ''' <summary>
        ''' Labels looked up by ColorIndex when points are logged.
        ''' </summary>
        Public Shared ReadOnly FullPaletteNames As List(Of String) = New List(Of String) From {
            "Red", "Red-Orange (1)", "Red-Orange (2)", "Red-Orange (3)", "Red-Orange (4)",
            "Orange (5)", "Orange (6)", "Orange (7)", "Yellow-Orange (8)", "Yellow-Orange (9)",
            "Yellow-Orange (10)", "Yellow-Orange (11)", "Yellow (12)", "Yellow (13)", "Yellow (14)",
            "Yellow (15)", "Yellow-Green", "Lime-Green (1)", "Lime-Green (2)", "Lime-Green (3)",
            "Lime-Green (4)", "Green (5)", "Green (6)", "Green (7)", "Green", "Green-Cyan (1)",
            "Green-Cyan (2)", "Green-Cyan (3)", "Green-Cyan (4)", "Cyan (5)", "Cyan (6)",
            "Cyan", "Sky-Blue (1)", "Sky-Blue (2)", "Sky-Blue (3)", "Sky-Blue (4)", "Blue (5)",
            "Blue (6)", "Blue (7)", "Deep-Blue", "Blue", "Blue-Violet (1)", "Blue-Violet (2)",
            "Violet (3)", "Violet (4)", "Violet (5)", "Violet (6)", "Magenta", "Magenta-Pink (1)",
            "Magenta-Pink (2)", "Magenta-Pink (3)", "Pink (4)", "Pink (5)", "Pink (6)", "Light-Pink (7)",
            "White", "Light-Gray 1", "Light-Gray 2", "Light-Gray 3", "Medium-Gray", "Dark-Gray 1",
            "Dark-Gray 2", "Dark-Gray 3", "Black"
        }
        ''' <summary>
        ''' Space-separated red, green and blue strings looked up by ColorIndex for drawing pens and
        ''' PointRGB.
        ''' </summary>
        Public Shared ReadOnly FullPaletteValues As List(Of String) = New List(Of String) From {
            "255 0 0", "255 16 0", "255 32 0", "255 48 0", "255 64 0", "255 80 0", "255 96 0",
            "255 112 0", "255 128 0", "255 144 0", "255 160 0", "255 176 0", "255 192 0", "255 208 0",
            "255 224 0", "255 240 0", "255 255 0", "224 255 0", "192 255 0", "160 255 0", "128 255 0",
            "96 255 0", "64 255 0", "32 255 0", "0 255 0", "0 255 36", "0 255 73", "0 255 109",
            "0 255 146", "0 255 182", "0 255 219", "0 255 255", "0 227 255", "0 198 255", "0 170 255",
            "0 142 255", "0 113 255", "0 85 255", "0 56 255", "0 28 255", "0 0 255", "32 0 255",
            "64 0 255", "96 0 255", "128 0 255", "160 0 255", "192 0 255", "224 0 255", "255 0 255",
            "255 32 255", "255 64 255", "255 96 255", "255 128 255", "255 160 255", "255 192 255", "255 224 255",
            "255 255 255", "255 224 224", "255 192 192", "255 160 160", "255 128 128", "255 96 96", "255 64 64",
            "255 32 32", "0 0 0"
        }
        ''' <summary>
        ''' Separate table read only by IldaPoint.LineColor.
        ''' </summary>
        Public Shared ReadOnly StandardPalette As List(Of String) = New List(Of String) From {
            "255 0 0", "0 255 0", "0 0 255", "255 255 0", "0 255 255", "255 0 255",
            "255 255 255", "128 128 128", "255 128 0", "128 255 0", "0 255 128",
            "0 128 255", "128 0 255", "255 0 128"
        }
        ''' <summary>
        ''' Read by ResolveTrueColorToPaletteIndex during loading and copied whole by
        ''' SaveSubsetIlda.
        ''' </summary>
        Public Palettes As Dictionary(Of UInt16, List(Of Color))
        Public Sub New()
            Frames = New List(Of ILDAFrame)
            Palettes = New Dictionary(Of UInt16, List(Of Color))
            Frames = New List(Of ILDAFrame)()
        End Sub

        ''' <summary>
        ''' Lists each palette's key and colour count, or a notice when none were read.
        ''' </summary>
        Public ReadOnly Property PalleteInfo As lorvitroStack
            Get
                Dim retval As New lorvitroStack("ILDAFile Palette Info")
                retval.Push("<<Pallettes>>", lorvitroMessage.eSeverity.msInfo)
                If Palettes.Count = 0 Then
                    retval.Push("No palettes found in the ILDA file.", lorvitroMessage.eSeverity.msInfo)
                    Return retval
                End If
                For Each palette In Palettes
                    retval.Push($"Palette {palette.Key.ToString}: {palette.Value.Count.ToString} colors", lorvitroMessage.eSeverity.msInfo)
                Next
                Return retval
            End Get
        End Property
        Public ReadOnly Property Status As lorvitroStack
            Get
                Dim retval As New lorvitroStack("<IldaFileData Status>")
                retval.Push($"Total Frames: {Frames.Count.ToString}", lorvitroMessage.eSeverity.msInfo)
                retval.Push(PalleteInfo, lorvitroMessage.eSeverity.msInfo)
                Return retval
            End Get
        End Property
    End Class
    ''' <summary>
    ''' One frame: its points in drawing order and the format code that decides how SaveIlda writes
    ''' them. Format 2 frames hold palette entries as points and are skipped by the optimizer.
    ''' </summary>
    Public Class ILDAFrame
        Public Points As List(Of IldaPoint)
        ' If the frame is a palette-only frame, this will hold the palette colors.
        ' If the frame has points, it will contain those points.
        Public FormatCode As Byte = 0
        ' The format code of the frame, used to determine how the points should be handled.
        ' 0 is for standard ILDA points, 2 is for palette definitions.
        Public Sub New()
            Points = New List(Of IldaPoint)()
        End Sub
        ''' <summary>
        ''' Copies the given list, so the caller can keep reusing or clearing its own list.
        ''' </summary>
        Public Sub New(points As List(Of IldaPoint), Optional formatCode As Byte = 0)
            Me.Points = New List(Of IldaPoint)(points)
            Me.FormatCode = formatCode
        End Sub
        ''' <summary>
        ''' Gets the number of points in this frame.
        ''' </summary>
        Public ReadOnly Property PointCount As Integer
            Get
                If Points Is Nothing Then Return 0
                Return Points.Count
            End Get
        End Property
        ''' <summary>
        ''' Creates a deep copy of this frame.
        ''' </summary>
        Public Function Clone() As ILDAFrame
            ' Each point is cloned into the new frame's own list, so adding or replacing points in
            ' either frame does not affect the other.
            Dim newFrame As New ILDAFrame()
            newFrame.FormatCode = Me.FormatCode

            If Me.Points IsNot Nothing Then
                For Each point In Me.Points
                    newFrame.Points.Add(point.Clone())
                    ' IldaPoint is a struct and therefore copied by value.
                Next
            End If
            Return newFrame
        End Function
    End Class
    ''' <summary>
    ''' Plain snapshot created by clsILDA.Info.
    ''' </summary>
    Public Class IldaInfo
        Inherits lorvitroBase
        Public File As String
        Public FrameCount As Integer
        Public IsValid As Boolean
        Public [Type] As eType
        Public Sub New()

        End Sub
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim retval As New lorvitroStack("<IldaInfo Status>")
                retval.Push($"File: {File}", lorvitroMessage.eSeverity.msInfo)
                retval.Push($"State: {IsValid.ToString}", lorvitroMessage.eSeverity.msInfo)
                retval.Push($"Type: {[Type].ToString}", lorvitroMessage.eSeverity.msInfo)
                retval.Push($"FrameCount: {FrameCount.ToString}", lorvitroMessage.eSeverity.msInfo)
                Return retval
            End Get
        End Property
    End Class
    ''' <summary>
    ''' One ILDA point as a value type: copies are independent, so changing a point taken from a
    ''' list requires storing it back. Status bit &amp;H40 marks blanking and bit &amp;H80 the last
    ''' point of a frame; Red, Green and Blue carry true colour or palette entries and default to
    ''' white in the coordinate constructors.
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
        'Major constructor for proper gutter cleaning of blanks
        Public Sub New(sourcePoint As IldaPoint, makeBlanked As Boolean)
            ' Copies every field, then optionally sets the blanking bit and always clears the
            ' last-point bit, so dwell copies never end a frame early. Passing False keeps the
            ' source's blanking bit rather than clearing it. Example: status &HC0 with makeBlanked
            ' False becomes &H40.
            Me.X = sourcePoint.X
            Me.Y = sourcePoint.Y
            Me.Z = sourcePoint.Z
            Me.ColorIndex = sourcePoint.ColorIndex
            Me.Status = sourcePoint.Status
            Me.Red = sourcePoint.Red
            Me.Green = sourcePoint.Green
            Me.Blue = sourcePoint.Blue

            If makeBlanked Then
                Me.Status = Me.Status Or &H40
            End If
            Me.Status = Me.Status And Not &H80 ' Clear the "end of geometry" flag in all cases for the new point
        End Sub
        ' --- Consolidated Constructor 1: For (X, Y, ColorIndex, IsBlanking) ---
        Public Sub New(xVal As Short, yVal As Short, colorVal As Byte, isBlanking As Boolean)
            ' This constructor always yields Z 0 and white RGB. The optimizer's blanked arrival
            ' and colour dwells are built with it, so they lose the source point's Z and true
            ' colour.
            Me.X = xVal
            Me.Y = yVal
            Me.Z = 0
            Me.ColorIndex = colorVal
            Me.Status = 0 ' status will be set below at IsBlanking = True
            Me.Red = 255 'Color not necessarily set
            Me.Green = 255 'But colorindex is! 
            Me.Blue = 255
            If isBlanking Then
                Me.IsBlanking = True
            End If
        End Sub
        ' --- Consolidated Constructor 2: For (X, Y, Z, StatusByte, ColorIndex) ---
        Public Sub New(xVal As Short, yVal As Short, zVal As Short, statusVal As Byte, colorVal As Byte)
            ' Used by both readers; RGB defaults to white and is overwritten by the true-colour
            ' and palette paths.
            Me.X = xVal
            Me.Y = yVal
            Me.Z = zVal
            Me.Status = statusVal
            Me.ColorIndex = colorVal
            Me.Red = 255 'Color not necessarily set
            Me.Green = 255 'But colorindex is! 
            Me.Blue = 255
        End Sub
        Public ReadOnly Property CSV As String
            Get
                ' Column order X, Y, Z, ColorIndex, Status matches CSVHeader and the order
                ' ReadCsvFile parses; Red, Green and Blue are left out.
                Return Me.X.ToString() & "," &
               Me.Y.ToString() & "," &
               Me.Z.ToString() & "," &
               Me.ColorIndex.ToString() & "," & ' Good for Editing
               Me.Status.ToString()
            End Get
        End Property
        Public Shared ReadOnly Property CSVHeader As String
            Get
                Return "X,Y,Z,ColorIndex,Status"
            End Get
        End Property
        Public Property IsBlanking As Boolean
            ' Blanking point if Bit 6 (&H40) is set in status.
            Get
                ' Setting or clearing touches only bit &H40, so status &H05 becomes &H45 when set;
                ' on a structure the change applies only to the copy it is called on.
                Return (Me.Status And &H40) = &H40
            End Get
            Set(value As Boolean)
                If value Then
                    Me.Status = Me.Status Or &H40
                Else
                    Me.Status = Me.Status And Not &H40
                End If
            End Set
        End Property
        Public Property IsLastPoint As Boolean
            ' End of geometry if Bit 7 (&H80) is set in status.
            Get
                ' Same single-bit handling for &H80; OptimizeFrame and ReadCsvFile set it on a
                ' frame's final point.
                Return (Me.Status And &H80) = &H80
            End Get
            Set(value As Boolean)
                If value Then
                    Me.Status = Me.Status Or &H80
                Else
                    Me.Status = Me.Status And Not &H80
                End If
            End Set
        End Property
        Default Public ReadOnly Property LineColor(index As Integer, request As eColor) As Integer
            Get
                ' Returns one component of a StandardPalette entry parsed from its space-separated
                ' string; an index outside that table throws, and a request outside the three enum
                ' values returns 255.
                Dim retval As Integer = 255
                Dim p() As String = Split(IldaFileData.StandardPalette(index), " ")
                Select Case request
                    Case eColor.ecRed : retval = CInt(p(0))
                    Case eColor.ecGreen : retval = CInt(p(1))
                    Case eColor.ecBlue : retval = CInt(p(2))
                End Select
                Return retval
            End Get
        End Property
        Public Enum eColor
            ecRed = 0
            ecGreen = 1
            ecBlue = 2
        End Enum
        Public ReadOnly Property Pen(index As Integer) As Pen
            Get
                ' Creates a new Pen on every call; the caller owns it and has to dispose it, as
                ' Bitmap_DrawFrame does.
                Return New Pen(PenColor(index))
            End Get
        End Property
        Private ReadOnly Property PenColor(index As Integer) As Color
            ' Bug in Render() where it sent colors out of range - Unsure if Fix prevents re-occurrance.
            Get
                ' Indexes outside FullPaletteValues are replaced, with a random 0 to 63. Other
                ' values index FullPaletteValues directly.
                If index < 0 OrElse index >= IldaFileData.FullPaletteValues.Count Then index = New Random().Next(0, 64) 'Twinkle Effect?
                Dim p() As String = Split(IldaFileData.FullPaletteValues(index), " ")
                ' The three-argument FromArgb yields a fully opaque colour.
                Return Color.FromArgb(CInt(p(0)), CInt(p(1)), CInt(p(2)))
            End Get
        End Property
        Public Structure RGB
            Public Blue As Int32
            Public Green As Int32
            Public Red As Int32
        End Structure
        Public ReadOnly Property PointRGB() As RGB
            Get
                ' Derived only from ColorIndex and FullPaletteValues, not from the Red, Green and
                ' Blue fields; an index past the table or an entry that does not split into three
                ' parts gives white.
                Dim retVal = New RGB
                retVal.Red = 255
                retVal.Green = 255
                retVal.Blue = 255 ' Default White

                If ColorIndex < IldaFileData.FullPaletteValues.Count AndAlso ColorIndex >= 0 Then
                    Dim p() As String = IldaFileData.FullPaletteValues(ColorIndex).Split(" "c)
                    If p.Length = 3 Then
                        Integer.TryParse(p(0), retVal.Red)
                        Integer.TryParse(p(1), retVal.Green)
                        Integer.TryParse(p(2), retVal.Blue)
                    End If
                End If
                Return retVal
            End Get
            ' No Set method needed, as this is derived from ColorIndex
        End Property
        Public Function Clone() As IldaPoint
            ' Copies every field, since the coordinate constructor alone would reset RGB to white.
            Dim newPt As New IldaPoint(Me.X, Me.Y, Me.Z, Me.Status, Me.ColorIndex) With {
            .Red = Me.Red,
            .Green = Me.Green,
            .Blue = Me.Blue
        }
            Return newPt
        End Function

        ''' <summary>
        ''' Compares position only, ignoring colour and status; the analyzer and optimizer use it to
        ''' detect repeated points.
        ''' </summary>
        Public Function IsGeometricallyIdentical(other As IldaPoint) As Boolean
            ' For structs, equality is typically based on values.
            Return Me.X = other.X AndAlso Me.Y = other.Y AndAlso Me.Z = other.Z
        End Function
        ''' <summary>
        ''' Compares position, colour index and the blanking bit; the last-point bit and RGB are
        ''' ignored.
        ''' </summary>
        Public Function IsIdenticalTo(other As IldaPoint) As Boolean
            ' Compares X, Y, Z, ColorIndex, and BlankingPoint status.
            Return Me.X = other.X AndAlso Me.Y = other.Y AndAlso Me.Z = other.Z AndAlso
               Me.ColorIndex = other.ColorIndex AndAlso Me.IsBlanking = other.IsBlanking
        End Function
        Public Sub SetColorFrom(sourcePoint As IldaPoint)
            ' Copies only ColorIndex, not RGB; because IldaPoint is a structure, the change
            ' reaches a list element only if the point is stored back.
            Me.ColorIndex = sourcePoint.ColorIndex
        End Sub
    End Structure
    ''' <summary>
    ''' Turns each non-palette frame into a new frame: RDP simplification per blanked or visible
    ''' run, recolouring of a run's first visible point when its colour index is 0 or 63, dwell
    ''' points at departures, corners and arrivals, fill points along long visible steps, and a
    ''' last-point flag on the final point. Report gathers one sub-report per frame and is replaced
    ''' on each Optimize call.
    ''' </summary>
    Private Class IldaOptimizer
        Inherits lorvitroBase
        Public Report As lorvitroStack

        ' Helper function to calculate angle
        Private Function CalculateAngleDegrees(p1 As IldaPoint, p2 As IldaPoint, p3 As IldaPoint) As Double
            ' Calculates angle P1-P2-P3.
            Dim v1x As Long = CLng(p1.X) - p2.X, v1y As Long = CLng(p1.Y) - p2.Y
            ' Differences are formed in Long so extremes such as 32767 and -32768 cannot overflow
            ' Short arithmetic; the angle is taken at p2.
            Dim v2x As Long = CLng(p3.X) - p2.X, v2y As Long = CLng(p3.Y) - p2.Y

            Dim dotProduct As Double = CDbl(v1x) * v2x + CDbl(v1y) * v2y
            Dim mag1 As Double = Math.Sqrt(CDbl(v1x) * v1x + CDbl(v1y) * v1y)
            Dim mag2 As Double = Math.Sqrt(CDbl(v2x) * v2x + CDbl(v2y) * v2y)

            ' An exact zero test is enough because the inputs are integers, so any non-zero vector
            ' has length of at least 1.
            If mag1 = 0.0 OrElse mag2 = 0.0 Then Return 180.0 ' Effectively a zero-length segment or no turn

            Dim cosAngle As Double = dotProduct / (mag1 * mag2)
            ' Clamp cosAngle to avoid domain errors with Acos due to floating point inaccuracies
            cosAngle = Math.Max(-1.0, Math.Min(1.0, cosAngle))
            Return Math.Acos(cosAngle) * (180.0 / Math.PI)
        End Function
        ''' <summary>
        ''' Measures in X and Y only, so Z plays no part in long-jump or spacing decisions here.
        ''' </summary>
        Private Function Distance(p1 As IldaPoint, p2 As IldaPoint) As Double
            Dim dx As Double = CDbl(p1.X) - p2.X
            Dim dy As Double = CDbl(p1.Y) - p2.Y
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        Public Sub New()

        End Sub
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim retval As New lorvitroStack()
                If Report IsNot Nothing Then
                    retval.Push(Report, lorvitroMessage.eSeverity.msInfo)
                End If
                Return retval
            End Get
        End Property
        ''' <summary>
        ''' When FPS and TargetScannerPpsRate are both positive, each frame gets a budget of rate
        ''' divided by FPS points, and denser frames get epsilon and spacing scaled by their excess
        ''' on a cloned config. Example: 30000 pps at 30 fps gives 1000 points, so a 2500-point
        ''' frame is optimized with both values times 2.5. Each frame is then replaced in the list
        ''' by its optimized version.
        ''' </summary>
        Public Sub Optimize(frames As List(Of ILDAFrame), config As clsILDA.Helios)
            ' This method acts on an otherwise stock ILDA object and a target config
            ' Optimize IO and rendering for smooth animation.
            Report = New lorvitroStack("<OptimizerReport>")
            Dim fpsTargetingEnabled As Boolean = False
            Dim targetPointsPerFrame As Double = 0
            ' This value must come IN from the ctl object along with the .ILDA settings.
            ' IT is "saved" to the XML as a path.
            ' Assume no reworking or re-optimizing is required in PlayerTab
            If config.FPS > 0 AndAlso config.TargetScannerPpsRate > 0 Then
                targetPointsPerFrame = config.TargetScannerPpsRate / config.FPS
                If targetPointsPerFrame > 0 Then
                    fpsTargetingEnabled = True
                    Report.Push($"FPS Targeting Active: Aiming for ~{targetPointsPerFrame:F0} points/frame.", lorvitroMessage.eSeverity.msInfo)
                End If
            End If
            ' Helios does not REQUIRE targeting; it is an override that has a high cost and should only be used as needed.
            ' Analyzer scaling targetpps to fps is fine; but not REQUIRED. If SOME frame is > 4095, then a problem, soemwhere


            For i As Integer = 0 To frames.Count - 1
                Dim frameToOptimize = frames(i)
                ' Palette frames and missing entries stay in place unchanged.
                If frameToOptimize Is Nothing OrElse frameToOptimize.FormatCode = 2 Then Continue For

                ' Frames within budget use the caller's config directly; OptimizeFrame only reads
                ' it.
                Dim currentFrameHelios = config
                Dim frameReport As New lorvitroStack($"<OptimizerFrameReport Frame='{i.ToString}'>")

                If fpsTargetingEnabled AndAlso frameToOptimize.PointCount > targetPointsPerFrame Then
                    currentFrameHelios = config.Clone()
                    Dim simplificationFactor As Double = frameToOptimize.PointCount / targetPointsPerFrame
                    If simplificationFactor > 1 Then
                        currentFrameHelios.RdpEpsilon *= simplificationFactor
                        currentFrameHelios.MaxInterPointDistance *= simplificationFactor
                    End If
                End If
                ' The tuple holds the new frame and the filled frame report, which is nested into
                ' the optimizer's report.
                Dim res = OptimizeFrame(frameToOptimize, currentFrameHelios, frameReport)
                frames(i) = res.Item1
                Report.Push(res.Item2, lorvitroMessage.eSeverity.msInfo)
            Next
        End Sub
        ''' <summary>
        ''' Runs the stages in order on one frame and returns a new frame with the original format
        ''' code; frames with fewer than three points come back as unchanged clones. Each stage
        ''' works on the previous stage's output, so dwells are added after simplification and fill
        ''' points after dwells.
        ''' </summary>
        Private Function OptimizeFrame(originalFrame As ILDAFrame, config As Helios, frameReport As lorvitroStack) As Tuple(Of ILDAFrame, lorvitroStack)
            frameReport.Push($"OriginalPointCount: {originalFrame.PointCount.ToString}", lorvitroMessage.eSeverity.msInfo)
            If originalFrame Is Nothing OrElse originalFrame.PointCount < 3 Then
                Return New Tuple(Of ILDAFrame, lorvitroStack)(originalFrame.Clone(), frameReport)
            End If

            ' [Math Scaling] These sensitivities were tuned to values specifically because 1 Integer Unit = 1/16th of a Pixel.
            Dim effectiveRdpEpsilon As Double = config.RdpEpsilon * 16.0
            ' With the default 1.5 and 150, the working values become 24 and 2400 coordinate
            ' units.
            Dim effectiveMaxInterPointDistance As Double = config.MaxInterPointDistance * 16.0

            ' 1. RDP vector simplification, per blanked/visible segment
            Dim segments As New List(Of List(Of IldaPoint))()
            If originalFrame.PointCount > 0 Then
                segments.Add(New List(Of IldaPoint)())
                ' Splits the points into consecutive runs of equal blanking state: visible,
                ' visible, blanked, blanked, visible gives three runs. Simplifying each run
                ' separately keeps every transition point.
                Dim lastIsBlanking As Boolean = originalFrame.Points(0).IsBlanking
                For Each pt In originalFrame.Points
                    If pt.IsBlanking <> lastIsBlanking Then
                        segments.Add(New List(Of IldaPoint)())
                        lastIsBlanking = pt.IsBlanking
                    End If
                    segments.Last().Add(pt)
                Next
            End If

            Dim rdpSimplifiedPoints As New List(Of IldaPoint)()
            Dim visiblePointsBeforeRdp = 0, visiblePointsAfterRdp = 0, blankPointsBeforeRdp = 0, blankPointsAfterRdp = 0

            For Each segment In segments
                If segment.Count > 0 Then
                    If Not segment(0).IsBlanking Then
                        visiblePointsBeforeRdp += segment.Count
                        ' RDP always keeps a run's first and last points, so run boundaries and
                        ' their positions survive.
                        Dim simplifiedSeg = If(effectiveRdpEpsilon > 0, RamerDouglasPeucker.Simplify(segment, effectiveRdpEpsilon), segment)
                        rdpSimplifiedPoints.AddRange(simplifiedSeg)
                        visiblePointsAfterRdp += simplifiedSeg.Count
                    Else
                        blankPointsBeforeRdp += segment.Count
                        ' Blanked runs are simplified harder, with twice the epsilon but at least
                        ' 3: a working epsilon of 24 becomes 48. With epsilon 0 both kinds of run
                        ' pass through unchanged.
                        Dim simplifiedSeg = If(effectiveRdpEpsilon > 0, RamerDouglasPeucker.Simplify(segment, CDbl(Math.Max(CDbl(effectiveRdpEpsilon * 2.0), CDbl(3.0)))), segment)
                        rdpSimplifiedPoints.AddRange(simplifiedSeg)
                        blankPointsAfterRdp += simplifiedSeg.Count
                    End If
                End If
            Next
            If effectiveRdpEpsilon > 0 Then
                frameReport.Push($"RDP Visible: {visiblePointsBeforeRdp.ToString} -> {visiblePointsAfterRdp.ToString} points.", lorvitroMessage.eSeverity.msInfo)
                frameReport.Push($"RDP Blanking: {blankPointsBeforeRdp.ToString} -> {blankPointsAfterRdp.ToString} points.", lorvitroMessage.eSeverity.msInfo)
            End If
            ' Step 2: When a visible point following a blanked point is an X or BLACK color,
            ' give it the color of the next real colored point in the visible run.
            For i As Integer = 1 To rdpSimplifiedPoints.Count - 1
                ' Only the first visible point after a blanked one is examined. The look-ahead
                ' stays within that visible run, stopping at the next blanked point, and takes the
                ' first colour other than 0 or 63; if none exists the point keeps its colour. The
                ' point is a structure copy, so it is changed and stored back by index, and later
                ' points of the run are left as they are.
                Dim p_prev As IldaPoint
                Dim p_curr As IldaPoint

                p_prev = rdpSimplifiedPoints(i - 1)
                If p_prev.IsBlanking Then
                    p_curr = rdpSimplifiedPoints(i)
                    If Not p_curr.IsBlanking Then
                        ' Is the point (which just became visible) an X or BLACK?
                        If rdpSimplifiedPoints(i).ColorIndex = 63 OrElse rdpSimplifiedPoints(i).ColorIndex = 0 Then
                            Dim newColorIndex = rdpSimplifiedPoints(i).ColorIndex

                            ' Look ahead to find another point with a color that is NOT X or BLACK. 
                            For ahead = i + 1 To rdpSimplifiedPoints.Count - 1
                                p_curr = rdpSimplifiedPoints(ahead)
                                If p_curr.IsBlanking Then Exit For
                                If rdpSimplifiedPoints(ahead).ColorIndex = 63 OrElse rdpSimplifiedPoints(ahead).ColorIndex = 0 Then Continue For
                                newColorIndex = rdpSimplifiedPoints(ahead).ColorIndex : Exit For ' override and exit, this is it (x, black are discard)
                            Next
                            If rdpSimplifiedPoints(i).ColorIndex <> newColorIndex Then
                                p_prev = rdpSimplifiedPoints(i)
                                p_prev.ColorIndex = newColorIndex
                                rdpSimplifiedPoints(i) = p_prev
                            End If
                        End If
                    End If
                End If

            Next

            ' 3. Corner and Color Dwell (Augmentation)
            Dim finalPoints As New List(Of IldaPoint)()
            Dim pointsAddedDueToColor = 0, pointsAddedDueToCorner = 0, pointsAddedDueToLongJump = 0
            ' Dwells need a previous and a next point, so frames of two or fewer points skip this
            ' stage, and the first and last points are copied without dwells.
            If rdpSimplifiedPoints.Count > 2 Then

                finalPoints.Add(rdpSimplifiedPoints(0))
                For i As Integer = 1 To rdpSimplifiedPoints.Count - 2
                    Dim p_prev = rdpSimplifiedPoints(i - 1)
                    Dim p_curr = rdpSimplifiedPoints(i)
                    Dim p_next = rdpSimplifiedPoints(i + 1)

                    ' A point that repeats a neighbour's position gets no departure or corner
                    ' dwells, so existing repeats are not lengthened.
                    Dim hasDuplicates = p_curr.IsGeometricallyIdentical(p_prev) OrElse p_curr.IsGeometricallyIdentical(p_next)

                    ' Check for a long jump from a visible point to a blank point
                    If Not p_curr.IsBlanking AndAlso p_next.IsBlanking AndAlso config.LongJumpDepartureDwellPoints > 0 AndAlso Not hasDuplicates Then
                        ' A visible point followed by a blanked one gets the departure dwells
                        ' before it, as copies of the point with the last-point bit cleared.
                        For j As Integer = 1 To config.LongJumpDepartureDwellPoints
                            ' No distance test applies here: every visible-to-blanked transition
                            ' at an interior, non-repeated point gets the departure dwells, unlike
                            ' the arrival dwells below.
                            finalPoints.Add(New IldaPoint(p_curr, False))
                            pointsAddedDueToLongJump += 1
                        Next
                    End If

                    finalPoints.Add(p_curr)

                    ' Corner Dwell
                    If config.CornerDwellPointCount > 0 AndAlso Not p_prev.IsBlanking AndAlso Not p_curr.IsBlanking AndAlso Not p_next.IsBlanking AndAlso
                       Not hasDuplicates AndAlso
                       CalculateAngleDegrees(p_prev, p_curr, p_next) < config.MinAngleForCornerDwellDegrees Then
                        ' Corner dwells follow the point itself. With the default angle 150 and
                        ' count 2, a right-angle turn (90 degrees) gets two extra copies and a
                        ' straight line (180) gets none.
                        For j As Integer = 1 To config.CornerDwellPointCount
                            finalPoints.Add(New IldaPoint(p_curr, False))
                            pointsAddedDueToCorner += 1
                        Next
                    End If

                    ' Check for a potential arrival jump
                    If p_curr.IsBlanking AndAlso Not p_next.IsBlanking Then
                        ' At a blanked-to-visible transition, arrival dwells go at the target
                        ' position when the XY jump exceeds LongJumpThreshold, carrying the
                        ' blanked point's colour, followed by colour-change dwells at every such
                        ' transition with the target's colour. Both sets are blanked points, so
                        ' the beam waits dark at the target. Example with defaults: a 2500-unit
                        ' jump adds 4 arrival and 2 colour dwells. None are added when the target
                        ' is followed by a copy of itself.
                        Dim jumpDistance As Double = Distance(p_curr, p_next)
                        Dim isImmediatelyIdentical As Boolean = (i + 2 < rdpSimplifiedPoints.Count) AndAlso p_next.IsGeometricallyIdentical(rdpSimplifiedPoints(i + 2))

                        ' Add Long Jump Dwell ONLY if the distance is significant AND it's not immediately duplicated

                        If jumpDistance > config.LongJumpThreshold AndAlso config.LongJumpArrivalDwellPoints > 0 AndAlso Not isImmediatelyIdentical Then
                            For j As Integer = 1 To config.LongJumpArrivalDwellPoints
                                finalPoints.Add(New IldaPoint(p_next.X, p_next.Y, p_curr.ColorIndex, True))
                                pointsAddedDueToLongJump += 1
                            Next
                        End If
                        If config.ColorChangeDwellPointCount > 0 AndAlso Not isImmediatelyIdentical Then
                            For j As Integer = 1 To config.ColorChangeDwellPointCount
                                finalPoints.Add(New IldaPoint(p_next.X, p_next.Y, p_next.ColorIndex, True))
                                pointsAddedDueToColor += 1
                            Next
                        End If
                    End If
                Next
                ' The final point is appended as is.
                finalPoints.Add(rdpSimplifiedPoints.Last())

                If pointsAddedDueToColor > 0 Then frameReport.Push($"Added {pointsAddedDueToColor.ToString} color dwells.", lorvitroMessage.eSeverity.msInfo)
                If pointsAddedDueToCorner > 0 Then frameReport.Push($"Added {pointsAddedDueToCorner.ToString} corner dwells.", lorvitroMessage.eSeverity.msInfo)
                If pointsAddedDueToLongJump > 0 Then frameReport.Push($"Added {pointsAddedDueToLongJump.ToString} long jump dwells.", lorvitroMessage.eSeverity.msInfo)
            Else
                ' Short lists pass through unchanged.
                finalPoints.AddRange(rdpSimplifiedPoints)
            End If

            ' 4. Max Distance based Point Augmentation
            Dim distanceAugmentedPoints As New List(Of IldaPoint)
            Dim pointsAddedDueToMaxDist = 0
            ' Only steps starting at a visible point and longer than the working spacing get fill
            ' points, spread evenly. Example: a 5000-unit step with spacing 2400 gives
            ' Ceiling(2.08) = 3 parts, so points at one third and two thirds are inserted. The
            ' length is measured in X and Y, while Z is interpolated as well.
            If effectiveMaxInterPointDistance > 0 AndAlso finalPoints.Count > 1 Then
                distanceAugmentedPoints.Add(finalPoints(0))
                For i As Integer = 1 To finalPoints.Count - 1
                    Dim p_curr = finalPoints(i - 1)
                    Dim p_next = finalPoints(i)
                    Dim dist = Distance(p_curr, p_next)

                    ' Only insert points into a visible line segment
                    If Not p_curr.IsBlanking AndAlso dist > effectiveMaxInterPointDistance Then
                        ' Gaps are filled only when they start at a visible point, so blanked
                        ' moves keep their length. Inserted points copy the starting point's
                        ' colour and RGB, with X, Y and Z interpolated.
                        Dim numToInsert = CInt(Math.Ceiling(dist / effectiveMaxInterPointDistance))
                        If numToInsert > 1 Then
                            For j As Integer = 1 To numToInsert - 1
                                Dim ratio = CDbl(j) / CDbl(numToInsert)
                                ' The target coordinate is widened to Integer before subtracting
                                ' so Short values cannot overflow; CShort rounds the interpolated
                                ' Double back to a coordinate.
                                Dim interX = CShort(p_curr.X + ratio * (CInt(p_next.X) - p_curr.X))
                                Dim interY = CShort(p_curr.Y + ratio * (CInt(p_next.Y) - p_curr.Y))
                                Dim interZ = CShort(p_curr.Z + ratio * (CInt(p_next.Z) - p_curr.Z))
                                ' Each inserted point is a copy of the starting point with the
                                ' last-point bit cleared and the interpolated position.
                                distanceAugmentedPoints.Add(New IldaPoint(p_curr, False) With {.X = interX, .Y = interY, .Z = interZ})
                                pointsAddedDueToMaxDist += 1
                            Next
                        End If
                    End If
                    distanceAugmentedPoints.Add(p_next)
                Next
                If pointsAddedDueToMaxDist > 0 Then frameReport.Push($"Added {pointsAddedDueToMaxDist.ToString} points for max distance spacing.", lorvitroMessage.eSeverity.msInfo)
            Else
                distanceAugmentedPoints.AddRange(finalPoints)
            End If
            Dim rez = distanceAugmentedPoints

            If rez.Count > 0 Then
                ' The final point always gets the last-point bit; as a structure copy it has to be
                ' written back.
                Dim lastPoint = rez(rez.Count - 1)
                lastPoint.IsLastPoint = True
                rez(rez.Count - 1) = lastPoint
            End If
            frameReport.Push($"FinalPointCount: {rez.Count.ToString}", lorvitroMessage.eSeverity.msInfo)
            ' The frame constructor copies the list into the new frame.
            Return New Tuple(Of ILDAFrame, lorvitroStack)(New ILDAFrame(rez, originalFrame.FormatCode), frameReport)
        End Function

    End Class
    ''' <summary>
    ''' Ramer-Douglas-Peucker polyline simplification on X and Y; Z is ignored in every distance
    ''' test. The public entry point copies short inputs and hands longer ones to the recursive
    ''' worker.
    ''' </summary>
    Public NotInheritable Class RamerDouglasPeucker
        Private Sub New()

        End Sub
        Private Shared Function Distance(p1 As IldaPoint, p2 As IldaPoint) As Double
            ' Plain X/Y distance, used when the reference line has zero length.
            Dim dx As Double = CDbl(p2.X) - p1.X
            Dim dy As Double = CDbl(p2.Y) - p1.Y
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function
        ''' <summary>
        ''' Calculates the perpendicular distance from a point to a line segment.
        ''' </summary>
        Private Shared Function PerpendicularDistance(pt As IldaPoint, lineStart As IldaPoint, lineEnd As IldaPoint) As Double
            ' Distance from pt to the infinite line through lineStart and lineEnd, not to the
            ' segment, from the cross-product formula. Example: line (0,0) to (10,0) and point
            ' (5,3) give |0*5 - 10*3 + 10*0 - 0*0| / 10 = 3. When both ends coincide, the plain
            ' distance to that point is used.
            Dim dx As Double = CDbl(lineEnd.X) - lineStart.X
            Dim dy As Double = CDbl(lineEnd.Y) - lineStart.Y

            If dx = 0 AndAlso dy = 0 Then Return Distance(pt, lineStart)

            Dim num As Double = Math.Abs(dy * pt.X - dx * pt.Y + CDbl(lineEnd.X) * lineStart.Y - CDbl(lineEnd.Y) * lineStart.X)
            Dim den As Double = Math.Sqrt(dx * dx + dy * dy)
            If den = 0 Then Return 0.0
            Return num / den
        End Function
        ''' <summary>
        ''' Recursive function that does the work of the RDP algorithm.
        ''' </summary>
        Private Shared Function RdpRecursive(pointList As List(Of IldaPoint), epsilon As Double) As List(Of IldaPoint)
            ' Finds the interior point farthest from the line between the first and last points.
            ' If that distance exceeds epsilon, both halves are simplified recursively, sharing
            ' the split point, and joined without duplicating it; otherwise only the two ends are
            ' kept. Example: (0,0), (5,3), (10,0) keep all three with epsilon 2 but reduce to
            ' (0,0) and (10,0) with epsilon 4. Recursion depth can grow with the number of points.
            Dim dmax As Double = 0.0
            Dim index As Integer = 0
            Dim endPoint As Integer = pointList.Count - 1

            ' Find the point on the line "lineStart" -> "lineEnd" with the maximum distance.
            For i As Integer = 1 To endPoint - 1
                Dim d As Double = PerpendicularDistance(pointList(i), pointList(0), pointList(endPoint))
                If d > dmax Then
                    index = i
                    dmax = d
                End If
            Next

            Dim resultList As New List(Of IldaPoint)()

            ' If max distance is greater than epsilon, recursively simplify.
            If dmax > epsilon Then
                Dim recResults1 = RdpRecursive(pointList.GetRange(0, index + 1), epsilon)
                ' The second half starts at the split point and runs to the end, so index belongs
                ' to both halves.
                Dim recResults2 = RdpRecursive(pointList.GetRange(index, endPoint - index + 1), epsilon)

                ' Build the result list, remove the last element of the first list to avoid duplication at the recursion join point.
                resultList.AddRange(recResults1.Take(recResults1.Count - 1))
                resultList.AddRange(recResults2)
            Else
                ' Base case: all intermediate points are within epsilon.
                ' Return only the two endpoints.
                Return New List(Of IldaPoint) From {pointList(0), pointList(endPoint)}
            End If

            Return resultList
        End Function

        ''' <summary>
        ''' Simplifies a list of points using the Ramer-Douglas-Peucker algorithm.
        ''' </summary>
        ''' <param name="pointList">The list of points to simplify.</param>
        ''' <param name="epsilon">The tolerance threshold. Higher values mean more simplification.</param>
        ''' <returns>A new list of simplified points.</returns>
        Public Shared Function Simplify(pointList As List(Of IldaPoint), epsilon As Double) As List(Of IldaPoint)
            ' Ensure there are enough points to be worth simplifying.
            If pointList Is Nothing OrElse pointList.Count < 3 Then
                ' Fewer than three points cannot be simplified, so a copy is returned; for longer
                ' lists RdpRecursive also builds new lists, so callers never get their input list
                ' back.
                Return New List(Of IldaPoint)(pointList) ' Return a copy of the list
            End If
            Return RdpRecursive(pointList, epsilon)
        End Function

    End Class

End Class
