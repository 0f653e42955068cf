Imports System.IO
Imports System.Net.Http

Partial Public Class clsMusicShow
    Inherits lorvitroBase
    Public Const TXTSUFFIX As String = ".txt"
    Public Const ILDASUFFIX As String = ".ild"
    Public Const XLSXSUFFIX As String = ".xlsx"
    Public Const XLSMSUFFIX As String = ".xlsm"
    Public Const XMLSUFFIX As String = ".xml"
    Public Const CSVSUFFIX As String = ".csv"
    Public Const CSVFILTER As String = " files(*.csv)|*.csv"
    Public Const ILDAFILTER As String = " files(*.ild)|*.ild"
    Public Const EXCELFILTER As String = " files(*.xlsm)|*.xlsm"
    Public Const XMLFILTER As String = " files(*.xml)|*.xml"
    Public Const TXTFILTER As String = " files(*.txt)|*.txt"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Delegates to modHelpers.filepart, passing nameonly through unchanged.
    ''' </summary>
    Public Function filepart(ByVal value As String, Optional nameonly As Boolean = False) As String
        Return modHelpers.filepart(value, nameonly)
    End Function
    ''' <summary>
    ''' Builds a file dialog filter and returns the path that modHelpers.SelectFile gives back. The
    ''' header goes into each pattern, not only into the label. For example, header "Scene" with
    ''' Excel and XML gives "All Supported Scene files
    ''' (*.Scene.xlsm;*.Scene.xml)|*.Scene.xlsm;*.Scene.xml", then one entry per type such as "Scene
    ''' XML (*.Scene.xml)|*.Scene.xml". The all-supported entry always comes first.
    ''' </summary>
    Public Function FilePick(header As String, ipath As String, ParamArray fileTypes As eFileType()) As String
        ' Passing zero file types defaults to Excel and XML
        If fileTypes.Length = 0 Then fileTypes = {eFileType.Excel, eFileType.XML}

        Dim allExtensions As New List(Of String)
        Dim filterEntries As New List(Of String)

        ' Any and Unknown have no case here, so they leave suffix empty and add nothing to the
        ' filter.
        For Each ft In fileTypes
            Dim suffix As String = ""
            Dim description As String = ""

            Select Case ft
                Case eFileType.Excel
                    suffix = XLSMSUFFIX : description = "Excel"
                Case eFileType.XML
                    suffix = XMLSUFFIX : description = "XML"
                Case eFileType.CSV
                    suffix = CSVSUFFIX : description = "CSV"
                Case eFileType.TXT
                    suffix = TXTSUFFIX : description = "Text"
                Case eFileType.ILDA
                    suffix = ILDASUFFIX : description = "ILDA"
            End Select
            If suffix <> "" Then
                ' Only .xlsm is offered for Excel, although FileType also accepts .xlsx.
                Dim filtertype As String = "*." & header & suffix
                allExtensions.Add(filtertype)
                filterEntries.Add($"{header} {description} ({filtertype})|{filtertype}")
            End If
        Next

        Dim combinedPattern As String = String.Join(";", allExtensions)
        Dim combinedFilter As String = $"All Supported {header} files ({combinedPattern})|{combinedPattern}"

        ' If every requested type was Any or Unknown, the filter is just the all-supported entry
        ' with an empty pattern.
        If filterEntries.Count > 0 Then
            combinedFilter &= "|" & String.Join("|", filterEntries)
        End If

        Return modHelpers.SelectFile(ipath, combinedFilter, "Select " & header & " File")
    End Function
    ''' <summary>
    ''' Checks the suffix ordinally, ignoring case, in the order shown. The first match wins, so
    ''' "Show.XLSX" and "show.xlsm" both give Excel. A null name throws on EndsWith, and this
    ''' function never returns Any.
    ''' </summary>
    Public Function FileType(ifile As String) As eFileType
        Select Case True
            Case ifile.EndsWith(XLSXSUFFIX, StringComparison.OrdinalIgnoreCase) OrElse ifile.EndsWith(XLSMSUFFIX, StringComparison.OrdinalIgnoreCase)
                Return eFileType.Excel
            Case ifile.EndsWith(XMLSUFFIX, StringComparison.OrdinalIgnoreCase)
                Return eFileType.XML
            Case ifile.EndsWith(CSVSUFFIX, StringComparison.OrdinalIgnoreCase)
                Return eFileType.CSV
            Case ifile.EndsWith(ILDASUFFIX, StringComparison.OrdinalIgnoreCase)
                Return eFileType.ILDA
            Case ifile.EndsWith(TXTSUFFIX, StringComparison.OrdinalIgnoreCase)
                Return eFileType.TXT
            Case Else
                Return eFileType.Unknown
        End Select
    End Function
    Public Function foldernodes(ByVal path As String) As Integer
        Return modHelpers.foldernodes(path)
    End Function
    Public Function folderpart(ByVal value As String, Optional parent As Integer = 1) As String
        Return modHelpers.folderpart(value, parent)
    End Function
    ''' <summary>
    ''' Upper-cases the extension, then looks for it as a substring inside the literal lists. ".mov"
    ''' becomes ".MOV" and gives WMP, and ".jpg" gives Still. An empty path or a name with no
    ''' extension stays Unsupported, as does ".jpeg", which is not in either list.
    ''' </summary>
    Public Shared Function MediaType(ByVal ifile As String) As eMediaType
        Dim fi As FileInfo
        Dim iReturn As eMediaType
        Dim strExt As String

        iReturn = eMediaType.Unsupported
        If ifile <> String.Empty Then
            fi = New FileInfo(ifile)
            strExt = fi.Extension.ToUpper
            If strExt <> String.Empty Then
                If ".MP4 .MOV .WMV .MP3".IndexOf(strExt) > -1 Then iReturn = eMediaType.WMP
                ' This runs after the WMP test, so a match here overrides any earlier result.
                If ".JPG".IndexOf(strExt) > -1 Then iReturn = eMediaType.Still
            End If
        End If
        Return iReturn
    End Function
    ''' <summary>
    ''' Gets the message collection under the "PathStatus" key, adds a heading row, then adds one
    ''' titled row per ShowRepository path. Every row carries the same "PathStatus" source tag.
    ''' </summary>
    Public Function PathStatus() As lorvitroMessages
        Dim msg As lorvitroMessages
        msg = StatusMessages("PathStatus")
        msg.Store("< < Paths > >", "PathStatus")
        msg.StoreTitled("musicshow", ShowRepository.MUSICSHOW, "PathStatus")
        msg.StoreTitled("musicshow av", ShowRepository.MUSICSHOWAV, "PathStatus")
        msg.StoreTitled("musicshow sheet", ShowRepository.MUSICSHOWSHEETMUSIC, "PathStatus")
        msg.StoreTitled("musicshow devices", ShowRepository.MUSICSHOWDEVICES, "PathStatus")
        msg.StoreTitled("dmx config", ShowRepository.MUSICSHOWDMXCONFIG, "PathStatus")
        msg.StoreTitled("musicshow scenes", ShowRepository.MUSICSHOWSCENES, "PathStatus")
        msg.StoreTitled("musicshow scene lists", ShowRepository.MUSICSHOWSCENELISTS, "PathStatus")
        msg.StoreTitled("musicshow setlists", ShowRepository.MUSICSHOWSETLISTS, "PathStatus")
        msg.StoreTitled("musicshow songs", ShowRepository.MUSICSHOWSONGS, "PathStatus")
        Return msg
    End Function
    ''' <summary>
    ''' Shared wrapper; append is passed through to modHelpers.SaveAsFile with the CSV save type.
    ''' </summary>
    Public Shared Sub SaveAsCSV(csv As List(Of String), ifile As String, Optional append As Boolean = False)
        modHelpers.SaveAsFile(modHelpers.eSaveType.CSV, csv, ifile, append)
    End Sub
    ''' <summary>
    ''' Same as SaveAsCSV but with the TXT save type.
    ''' </summary>
    Public Shared Sub SaveAsTXT(txt As List(Of String), ifile As String, Optional append As Boolean = False)
        modHelpers.SaveAsFile(modHelpers.eSaveType.TXT, txt, ifile, append)
    End Sub
    Public Function SelectFile(dir As String, filter As String, title As String) As String
        Return modHelpers.SelectFile(dir, filter, title)
    End Function
    ''' <summary>
    ''' Opens the user manual at an anchor named after the enum member. For example,
    ''' eHelpSection.DMXSetup gives "...#DMXSetup". A missing manual file shows an error box and
    ''' returns before any process is started.
    ''' </summary>
    Public Shared Sub ShowHelp(ByVal helpsection As eHelpSection)
        Dim helpFilePath As String = ShowRepository.MUSICSHOWSUPPORTDOCUSERMANUAL
        If Not File.Exists(helpFilePath) Then
            MessageBox.Show($"Documentation file could not be found:{ControlChars.NewLine}{helpFilePath}",
                            "Help System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Try
            Dim rawSection As String = helpsection.ToString()
            ' TrimStart keeps the anchor to a single "#", even if the section text already starts
            ' with one.
            Dim anchorFragment As String = If(Not String.IsNullOrWhiteSpace(rawSection), "#" & rawSection.TrimStart("#"c), "")
            ' A rooted path makes a file URI by itself; "file:///" before a path that starts with "/"
            ' gave four slashes, which Uri refuses.
            Dim helpUri As String = New Uri(helpFilePath.Replace("\"c, "/"c)).AbsoluteUri & anchorFragment
            ' A usable browser path gets the URI directly as a quoted argument. Otherwise the URI
            ' is handed to the shell through cmd "start".
            Dim browserPath As String = WinEnviron.GetDefaultBrowserPath()
            If browserPath <> "cmd.exe" AndAlso File.Exists(browserPath) Then
                Process.Start(browserPath, $"""{helpUri}""")
            Else
                ' The empty "" after start fills the window-title slot. Without it, start would
                ' read the quoted URI as a title and open nothing. CreateNoWindow takes effect
                ' here because UseShellExecute is False.
                Dim startInfo As New ProcessStartInfo() With {
                    .FileName = "cmd.exe",
                    .Arguments = $"/c start """" ""{helpUri}""",
                    .CreateNoWindow = True,
                    .UseShellExecute = False
                }
                Process.Start(startInfo)
            End If
        Catch ex As Exception
            ' Failures from building the Uri or from Process.Start end up here and are shown as a
            ' warning rather than thrown.
            MessageBox.Show($"Unable to open documentation: {ex.Message}",
                            "Help System Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Parses either plain seconds or "minutes:seconds" into seconds. For example, "2:30" gives
    ''' 2*60+30 = 150, "90.5" gives 90.5, and "1:02:03" fails because it splits into three parts.
    ''' Parsing uses Double.TryParse with the current culture. A null input throws at Trim.
    ''' </summary>
    Public Shared Function ShowSeconds(input As String, ByRef seconds As Double) As Boolean
        input = input.Trim()
        If String.IsNullOrEmpty(input) Then Return False
        If input.Contains(":"c) Then
            Dim parts = input.Split(":"c)
            Dim minutes, secs As Double
            If parts.Length = 2 AndAlso
               Double.TryParse(parts(0), minutes) AndAlso
               Double.TryParse(parts(1), secs) Then
                seconds = minutes * 60 + secs
                Return True
            End If
            ' On this failure path the ByRef seconds is left untouched. The plain-number path
            ' below sets it to 0 when parsing fails.
            Return False
        End If
        Return Double.TryParse(input, seconds)
    End Function
    ''' <summary>
    ''' Formats a count of seconds (despite the local name totalMinutes) as M:SS.SS, rounded to a
    ''' quarter second. For example, 125.37 becomes 501.48 after multiplying by 4, rounds to 501,
    ''' divides back to 125.25, and gives 2 whole minutes with 5.25 seconds left: "2:05.25". A
    ''' negative input returns False and does not assign formattedTime.
    ''' </summary>
    Public Shared Function ShowTime(ByVal input As Decimal, ByRef formattedTime As String) As Boolean
        Dim totalMinutes As Decimal
        Dim roundedDecimalSeconds As Decimal
        Dim wholeMinutes As Integer

        If input < 0D Then Return False

        Try
            totalMinutes = input
            ' Round to the nearest quarter second:
            ' Multiply by 4, round to nearest whole, then divide by 4
            roundedDecimalSeconds = Math.Round(totalMinutes * 4, MidpointRounding.AwayFromZero) / 4
            ' A value too large for Integer makes CInt throw, and the Catch turns that into False.
            wholeMinutes = CInt(Decimal.Truncate(roundedDecimalSeconds / 60))
            Dim decimalseconds = roundedDecimalSeconds - (wholeMinutes * 60)
            ' Format output as M:SS.SS
            formattedTime = $"{wholeMinutes}:{decimalseconds:00.00}"
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Shows a small modeless progress window over a form while a delegate runs on the thread pool.
    ''' </summary>
    Public Class LoadingTask
        ''' <summary>
        ''' Marquee-only dialog with no caption buttons and no taskbar entry, so the user cannot
        ''' close it. Only Run closes it.
        ''' </summary>
        Private Class frmLoading
            Inherits Form

            Public Sub New(ByVal msg As String)
                Me.Size = New Size(300, 80)
                Me.FormBorderStyle = FormBorderStyle.FixedDialog
                Me.ControlBox = False
                Me.ShowInTaskbar = False
                Me.Text = ""

                Dim pb As New ProgressBar()
                pb.Style = ProgressBarStyle.Marquee
                pb.MarqueeAnimationSpeed = 30
                pb.Dock = DockStyle.Bottom
                pb.Height = 15

                Dim lbl As New Label()
                lbl.Text = msg
                lbl.TextAlign = ContentAlignment.MiddleCenter
                lbl.Dock = DockStyle.Fill

                ' Docking is laid out from the last-added control back to the first. The bar
                ' therefore takes the bottom strip before the Fill label claims the rest; swapping
                ' these two Add calls would let the label cover the bar.
                Me.Controls.Add(lbl)
                Me.Controls.Add(pb)
            End Sub
        End Class

        ''' <summary>
        ''' Centres the dialog over the parent with integer division and shows it owned by the
        ''' parent. It then disables the parent and awaits work on a thread-pool thread. Because
        ''' work does not run on the UI thread, it must not touch controls directly. The Finally
        ''' re-enables the parent and closes the dialog even when work throws; the exception then
        ''' surfaces at the caller's Await.
        ''' </summary>
        Public Overloads Shared Async Function Run(ByVal parent As Form, ByVal message As String, ByVal work As Action) As Task
            Dim frmLoading As New frmLoading(message)

            frmLoading.StartPosition = FormStartPosition.Manual
            frmLoading.Location = New Point(parent.Location.X + (parent.Width - frmLoading.Width) \ 2, parent.Location.Y + (parent.Height - frmLoading.Height) \ 2)
            frmLoading.Show(parent)

            Try
                parent.Enabled = False
                Await Task.Run(work)
            Finally
                parent.Enabled = True
                frmLoading.Close()
            End Try
        End Function
    End Class
    Partial Public Class Product
        Inherits lorvitroBase
        ''' <summary>
        ''' Number of months before the end-of-support date in which LicenseType reports Expiring
        ''' instead of the key's own tier.
        ''' </summary>
        Private Const SUNSET_WARNING_MONTHS As Integer = 1
        ''' <summary>
        ''' Supplies the running version used for feature gating, the end-of-support lookup, the
        ''' status report and the registration post.
        ''' </summary>
        Private _app As ApplicationServices.ApplicationBase
        ''' <summary>
        ''' Set by each constructor call, so Current returns the most recently constructed instance.
        ''' </summary>
        Private Shared _current As Product
        Private _isFirstRun As Boolean
        ''' <summary>
        ''' The user's entered code, kept trimmed. The constructor does not check it; LicenseType
        ''' compares it against the derived keys each time it is read.
        ''' </summary>
        Private _liccode As String
        Private _settingsModified As Boolean = False
        Private _trialStartDate As Date
        Private _winser As String
        ''' <summary>
        ''' Replaces the end-of-support date only while IsDevMode is true. Set only by
        ''' ApplyDevLicenseState.
        ''' </summary>
        Private _devSunsetOverride As Date? = Nothing
        ''' <summary>
        ''' Built once at type initialisation and shared by all instances; Unsupported reads it by
        ''' "major.minor" key.
        ''' </summary>
        Private Shared ReadOnly _eolTable As Dictionary(Of String, DateTime) = BuildEolTable()
        ''' <summary>
        ''' Reduced view of LicenseType: only Unsupported and Unregistered block, so Expiring still
        ''' counts as Allowed.
        ''' </summary>
        Public Enum eGateResult
            Allowed
            Sunset
            TrialExpired
        End Enum
        Public Enum eFeature
            av
            chord
            countdown
            dmx
            helios
            sheet
            switch
        End Enum
        ''' <summary>
        ''' LicenseType produces every member except Error. Warning still treats Error as a warning
        ''' state.
        ''' </summary>
        Public Enum eLicenseType
            [Error]
            Unsupported
            Expiring
            Unregistered
            Trial
            Registered
            Professional
        End Enum
        ''' <summary>
        ''' Outside dev mode this returns the real LicenseType without prompting. In dev mode it
        ''' maps the 1-based choice to a tier, with option 1 as the default. Any result outside 1 to
        ''' 6 falls back to Trial.
        ''' </summary>
        Public Function PromptLicType() As eLicenseType
            If Not IsDevMode Then Return LicenseType

            Dim options = {"Trial (Active)", "Registered (Basic)", "Professional (Pro)",
                           "Trial Expired (Unregistered)", "Expiring (Near Sunset)", "Unsupported (Past Sunset)"}
            Dim result = PromptForChoice("Select which license state to simulate for this session:",
                                         "Dev Launcher - License State", options, 1, Nothing)
            Select Case result
                Case 1 : Return eLicenseType.Trial
                Case 2 : Return eLicenseType.Registered
                Case 3 : Return eLicenseType.Professional
                Case 4 : Return eLicenseType.Unregistered
                Case 5 : Return eLicenseType.Expiring
                Case 6 : Return eLicenseType.Unsupported
                Case Else : Return eLicenseType.Trial
            End Select
        End Function
        Public Sub PromptAndApplyDevLicense()
            If Not IsDevMode Then Return
            Dim targetTier = PromptLicType()
            ApplyDevLicenseState(targetTier)
        End Sub
        ''' <summary>
        ''' Expiring keys and active trials both pass; only a past end-of-support date or a used-up
        ''' trial without a key stops the gate.
        ''' </summary>
        Public Function CheckLicenseGate() As eGateResult
            If LicenseType = eLicenseType.Unsupported Then Return eGateResult.Sunset
            If LicenseType = eLicenseType.Unregistered Then Return eGateResult.TrialExpired
            Return eGateResult.Allowed
        End Function
        ''' <summary>
        ''' Any tier that IsValid accepts gets every feature. The only other limit is the major
        ''' version, so a valid trial and Pro get the same answers.
        ''' </summary>
        Public Function FeatureSupported(feature As eFeature) As Boolean
            If Not IsValid Then Return False

            ' Version gate (applies even to Pro)
            If _app.Info.Version.Major < 2 AndAlso
               (feature = eFeature.chord OrElse feature = eFeature.sheet) Then
                Return False
            End If

            Return True
        End Function
        ''' <summary>
        ''' A null liccode throws at Trim. An empty winser is replaced by the machine's own serial,
        ''' which is what ProductNumber and both unlock keys are derived from. _current is assigned
        ''' before the trial date is settled.
        ''' </summary>
        Public Sub New(app As ApplicationServices.ApplicationBase, liccode As String, trialStartDate As Date, isFirstRun As Boolean, Optional winser As String = "")
            _app = app
            _liccode = liccode.Trim
            _winser = If(String.IsNullOrEmpty(winser), WinEnviron.winser(), winser)
            _current = Me
            ' If this is the very first run (no settings, no Liccode),
            ' OR if LoadSettings returned Date.MinValue for the trial start,
            ' then set the trial start date to NOW.
            If isFirstRun OrElse trialStartDate = DateTime.MinValue Then
                _trialStartDate = DateTime.Now
                _isFirstRun = False       ' Reset isFirstRun; its purpose was to trigger this
                ' Exposed through SettingsModified so the caller knows a freshly started trial
                ' date needs saving.
                _settingsModified = True

            Else
                ' Otherwise, use the trialStartDate loaded from settings.
                _trialStartDate = trialStartDate
                _isFirstRun = isFirstRun ' isFirstRun also comes from LoadSettings.
            End If
        End Sub
        Public Shared ReadOnly Property Current As Product
            Get
                Return _current
            End Get
        End Property
        ''' <summary>
        ''' In dev mode, sets the fields so that LicenseType later computes the chosen tier. A trial
        ''' started 7 days ago leaves 23 days. A start 35 days ago leaves 0, giving Unregistered. A
        ''' sunset 15 days ahead falls inside the one-month warning, giving Expiring. A sunset one
        ''' day past gives Unsupported. The override is cleared first, so even an unhandled tier
        ''' drops any earlier simulated sunset.
        ''' </summary>
        Public Sub ApplyDevLicenseState(targetTier As eLicenseType)
            If Not IsDevMode Then Return

            _devSunsetOverride = Nothing

            Select Case targetTier
                Case eLicenseType.Trial
                    _liccode = String.Empty
                    _trialStartDate = DateTime.Now.AddDays(-7)

                Case eLicenseType.Registered
                    ' The Registered and Professional cases keep the real end-of-support date, so
                    ' they still show as Expiring if that date is within the warning month.
                    _liccode = RegistrationCode

                Case eLicenseType.Professional
                    _liccode = ProCode

                Case eLicenseType.Unregistered
                    _liccode = String.Empty
                    _trialStartDate = DateTime.Now.AddDays(-35)

                Case eLicenseType.Expiring
                    _devSunsetOverride = DateTime.Now.AddDays(15)
                    _liccode = ProCode

                Case eLicenseType.Unsupported
                    _devSunsetOverride = DateTime.Now.AddDays(-1)
                    _liccode = ProCode

                Case Else
                    Return

            End Select

            _isFirstRun = False
        End Sub
        Public ReadOnly Property IsFirstRun As Boolean
            Get
                Return _isFirstRun
            End Get
        End Property
        ''' <summary>
        ''' Compares the key only and ignores end of support, so it stays True for a Pro key even
        ''' when LicenseType reports Expiring or Unsupported.
        ''' </summary>
        Public ReadOnly Property IsPro As Boolean
            Get
                Return Not String.IsNullOrEmpty(_liccode) AndAlso _liccode.Equals(ProCode, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
        ''' <summary>
        ''' Goes through LicenseType, so it is False for a Pro key and also for a basic key inside
        ''' the warning or past-sunset window.
        ''' </summary>
        Public ReadOnly Property IsRegistered As Boolean
            Get
                Return LicenseType = eLicenseType.Registered
            End Get
        End Property
        ''' <summary>
        ''' Dev mode is a case-insensitive match of the machine name against one literal. Every
        ''' dev-only path in this class checks it.
        ''' </summary>
        Public Shared ReadOnly Property IsDevMode As Boolean
            Get
                Return Environment.MachineName.Equals("DEV-DESKTOP", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
        Public ReadOnly Property IsTrial As Boolean
            Get
                Return LicenseType = eLicenseType.Trial
            End Get
        End Property

        ''' <summary>
        ''' Expiring still counts as valid; Unsupported and Unregistered do not.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Select Case LicenseType
                    Case eLicenseType.Professional, eLicenseType.Trial, eLicenseType.Registered, eLicenseType.Expiring
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Checks run in priority order. A passed sunset beats everything; a missing key with no
        ''' trial days comes next; then the warning window beats the key's own tier. For example, a
        ''' Pro key, or a trial with 10 days left, both report Expiring when the sunset is 20 days
        ''' away. Because Unsupported throws for a version missing from the table, this property and
        ''' everything built on it throw too.
        ''' </summary>
        Public ReadOnly Property LicenseType As eLicenseType
            Get
                Dim eol = Unsupported()
                If DateTime.Now > eol Then Return eLicenseType.Unsupported

                Dim hasKey = Not String.IsNullOrEmpty(_liccode) AndAlso
                             (_liccode.Equals(ProCode, StringComparison.OrdinalIgnoreCase) OrElse
                              _liccode.Equals(RegistrationCode, StringComparison.OrdinalIgnoreCase))
                If Not hasKey AndAlso TrialDaysRemaining <= 0 Then Return eLicenseType.Unregistered

                If DateTime.Now > eol.AddMonths(-SUNSET_WARNING_MONTHS) Then Return eLicenseType.Expiring

                If hasKey AndAlso _liccode.Equals(ProCode, StringComparison.OrdinalIgnoreCase) Then Return eLicenseType.Professional
                If hasKey Then Return eLicenseType.Registered
                If TrialDaysRemaining > 0 Then Return eLicenseType.Trial

                Return eLicenseType.Unregistered
            End Get
        End Property
        ''' <summary>
        ''' Recomputed on every read from ProductNumber, so it always follows the current _winser.
        ''' </summary>
        Public ReadOnly Property ProCode As String
            Get
                Return GenerateUnlockKey(ProductNumber, eLicenseType.Professional)
            End Get
        End Property
        Public ReadOnly Property ProductNumber As String
            Get
                Return GenerateProductNumber(_winser)
            End Get
        End Property
        Public ReadOnly Property RegistrationCode As String
            Get
                Return GenerateUnlockKey(ProductNumber, eLicenseType.Registered)
            End Get
        End Property
        Public ReadOnly Property SettingsModified As Boolean
            Get
                Return _settingsModified
            End Get
        End Property
        ''' <summary>
        ''' Shows a key only for Professional and Registered. Expiring, Unsupported and Unregistered
        ''' all give "&lt;None&gt;", even when a valid code was entered.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Select Case LicenseType
                    Case eLicenseType.Professional
                        Return ProCode
                    Case eLicenseType.Registered
                        Return RegistrationCode
                    Case eLicenseType.Trial
                        Return "<Trial>"
                    Case Else
                        Return "<None>"
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Hides the base Status. It adds titled rows under the "Status" tag: version, serials,
        ''' state and entered code. Trial dates are shown when neither IsPro nor IsRegistered holds,
        ''' and dev-only rows show the two target keys.
        ''' </summary>
        Public Shadows ReadOnly Property Status As lorvitroMessages
            Get
                Dim msg As lorvitroMessages
                msg = StatusMessages("Status")
                msg.StoreTitled("Product", "Music Show", "Status")
                msg.StoreTitled("App Version", $"{_app.Info.Version.Major}.{_app.Info.Version.Minor}.{_app.Info.Version.Build}", "Status")
                msg.StoreTitled("Windows Serial", _winser, "Status")
                msg.StoreTitled("Product Number", ProductNumber, "Status")
                msg.StoreTitled("License State", LicenseType.ToString(), "Status")
                msg.StoreTitled("Entered Key", If(String.IsNullOrEmpty(_liccode), "<none>", _liccode), "Status")

                If Not IsPro AndAlso Not IsRegistered Then
                    msg.StoreTitled("Trial Start Date", _trialStartDate.ToString("yyyy-MM-dd"), "Status")
                    msg.StoreTitled("Trial Days Left", TrialDaysRemaining.ToString(), "Status")
                End If

                Try
                    ' An exception from Unsupported is caught here and its message is stored in
                    ' place of the sunset date.
                    Dim eolDate = Unsupported()
                    ' The Integer conversion rounds the fractional day count to the nearest whole
                    ' number; 10.6 days shows as 11.
                    Dim daysToEOL = CType((eolDate - DateTime.Now).TotalDays, Integer)
                    msg.StoreTitled("Sunset Date", eolDate.ToString("yyyy-MM-dd"), "Status")
                    msg.StoreTitled("Days to Sunset", daysToEOL.ToString(), "Status")
                Catch ex As Exception
                    msg.StoreTitled("Sunset Date", "INVALID: " & ex.Message, "Status")
                End Try

                If IsDevMode Then
                    msg.StoreTitled("Dev Mode", "Active", "Status")
                    msg.StoreTitled("Target Basic Key", RegistrationCode, "Status")
                    msg.StoreTitled("Target Pro Key", ProCode, "Status")
                End If

                Return msg
            End Get
        End Property
        ''' <summary>
        ''' Thirty-day trial counted in whole elapsed days. A trial started 7.5 days ago gives 30 -
        ''' 7 = 23. An unset start returns 0. A start date in the future gives more than 30, because
        ''' the negative elapsed time floors to -1 or lower.
        ''' </summary>
        Public ReadOnly Property TrialDaysRemaining As Integer
            Get
                If _trialStartDate = DateTime.MinValue Then
                    Return 0
                End If

                Dim elapsedDays As Double = (DateTime.Now - _trialStartDate).TotalDays
                Dim daysLeft As Integer = 30 - CType(Math.Floor(elapsedDays), Integer)
                Return Math.Max(0, daysLeft)
            End Get
        End Property
        Public ReadOnly Property TrialStartDate As DateTime
            Get
                Return _trialStartDate
            End Get
        End Property
        ''' <summary>
        ''' Computes the same values the instance exposes, but from a given Windows serial. A null
        ''' serial throws at Trim.
        ''' </summary>
        Public Shared Function GenerateLicenseDetails(winser As String) As clsMusicShow.Product.LicenseDetails
            Dim details As New LicenseDetails()
            details.WindowsSerial = winser.Trim()
            details.ProductSerial = GenerateProductNumber(details.WindowsSerial)
            details.RegistrationKey = GenerateUnlockKey(details.ProductSerial, eLicenseType.Registered)
            details.ProfessionalKey = GenerateUnlockKey(details.ProductSerial, eLicenseType.Professional)
            Return details
        End Function
        Public Shared Function GenerateProductNumber(winser As String) As String
            Dim hashing As New Hashing(winser)
            Return hashing.ProductNumber
        End Function

        ''' <summary>
        ''' The Hashing constructor's serial is irrelevant here because Unlock works only from
        ''' prodser, so an empty one is passed.
        ''' </summary>
        Public Shared Function GenerateUnlockKey(prodser As String, tier As eLicenseType) As String
            Dim hashing As New Hashing(String.Empty)
            Return hashing.Unlock(prodser, tier)
        End Function
        ''' <summary>
        ''' Fills 24 keys, "1.1" to "1.12" and "2.1" to "2.12"; minor numbers are not zero-padded.
        ''' Each date is 1 January of year (2026 + major) plus minor months. So 1.12 ends on the
        ''' first day of the following year, one month before 2.1. A ".0" minor or any other major
        ''' has no entry.
        ''' </summary>
        Private Shared Function BuildEolTable() As Dictionary(Of String, DateTime)
            Dim table As New Dictionary(Of String, DateTime)
            For major As Integer = 1 To 2
                Dim eolYear As Integer = 2026 + major
                For minor As Integer = 1 To 12
                    Dim versionKey As String = $"{major}.{minor}"
                    Dim eolDate As DateTime = New DateTime(eolYear, 1, 1).AddMonths(minor)
                    table.Add(versionKey, eolDate)
                Next
            Next
            Return table
        End Function
        ''' <summary>
        ''' Accepts either derived key, case-insensitively, after trimming, and stores it exactly as
        ''' typed. It does not set SettingsModified, so saving the new code is left to the caller. A
        ''' null candidate throws at Trim.
        ''' </summary>
        Public Function TryApplyLicenseKey(candidateKey As String) As Boolean
            candidateKey = candidateKey.Trim()
            If candidateKey.Equals(ProCode, StringComparison.OrdinalIgnoreCase) OrElse
               candidateKey.Equals(RegistrationCode, StringComparison.OrdinalIgnoreCase) Then
                _liccode = candidateKey
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Returns the end-of-support date for the running major.minor version. The dev override
        ''' takes precedence only when IsDevMode is true.
        ''' </summary>
        Public Function Unsupported() As DateTime
            If IsDevMode AndAlso _devSunsetOverride.HasValue Then Return _devSunsetOverride.Value

            Dim versionKey As String = $"{_app.Info.Version.Major}.{_app.Info.Version.Minor}"
            If _eolTable.ContainsKey(versionKey) Then
                Return _eolTable(versionKey)
            Else
                Throw New InvalidOperationException($"Release Error: Version '{versionKey}' is missing from the EOL table. " &
                                                    "Supported versions are 1.1 through 1.12, and 2.1 through 2.12.")
            End If
        End Function
        ''' <summary>
        ''' Derives dash-separated codes four groups at a time. Each group comes from subtracting,
        ''' digit by digit, the input group from a constant hex string chosen by purpose.
        ''' </summary>
        Private Class Hashing
            ''' <summary>
            ''' Holds the four dash-separated groups. CreateInstance starts them as empty strings
            ''' rather than Nothing, so a missing group simply hashes to an empty result.
            ''' </summary>
            Public Structure SerCode
                Public p1 As String
                Public p2 As String
                Public p3 As String
                Public p4 As String
                Public Shared Function CreateInstance() As SerCode
                    Dim result As New SerCode
                    result.p1 = String.Empty
                    result.p2 = String.Empty
                    result.p3 = String.Empty
                    result.p4 = String.Empty
                    Return result
                End Function
            End Structure
            Private Const HASH_SHO_SER As String = "83434AB34092FFF"
            Private Const HASH_SHO_UNLOCK_REGISTERED As String = "12DE562CD35D57A"
            Private Const HASH_SHO_UNLOCK_LICENSED As String = "73763F6567A345D"
            Private _winser As String
            Public Sub New(winser As String)
                _winser = winser
            End Sub
            ''' <summary>
            ''' Splits the stored serial into groups and hashes each against the serial constant. A
            ''' serial with fewer than four dash-separated groups leaves all four groups empty and
            ''' yields "---".
            ''' </summary>
            Public ReadOnly Property ProductNumber As String
                Get
                    Dim sc As SerCode = UnString(_winser)

                    Return Hash_It(1, HASH_SHO_SER, sc.p1) _
                        & "-" _
                        & Hash_It(2, HASH_SHO_SER, sc.p2) _
                        & "-" _
                        & Hash_It(3, HASH_SHO_SER, sc.p3) _
                        & "-" _
                        & Hash_It(4, HASH_SHO_SER, sc.p4)
                End Get
            End Property
            ''' <summary>
            ''' For each position i of portion, reads key digit c1 at position i + part of hash_str
            ''' (1-based, so group 1 starts at the second digit) and input digit c2. It appends (c1
            ''' - c2) mod 16 as one hex digit: c1 5 and c2 3 give "2", c1 5 and c2 9 give 16 - 4 =
            ''' 12, "C", and equal digits give "0". Positions past the end of hash_str read as 0.
            ''' The output has the same length as portion.
            ''' </summary>
            Private Function Hash_It(ByRef part As Integer, ByRef hash_str As String, ByRef portion As String) As String
                Dim strResult As New System.Text.StringBuilder()
                Dim intC1, intC2 As Integer

                For intCtr As Integer = 1 To portion.Length
                    intC1 = Hex2Dec(Mid(hash_str, intCtr + part, 1))
                    intC2 = Hex2Dec(Mid(portion, intCtr, 1))

                    Select Case intC2
                        Case Is < intC1
                            strResult.Append((intC1 - intC2).ToString("X"))
                        Case intC1
                            strResult.Append("0")
                        Case Is > intC1
                            strResult.Append((16 - (intC2 - intC1)).ToString("X"))
                    End Select
                Next

                Return strResult.ToString()
            End Function
            ''' <summary>
            ''' Returns -1 for more than 8 digits and flips the top bit of the first digit when
            ''' there are exactly 8. Otherwise it reverses the string and sums digit * 16^position.
            ''' The callers here pass one character, for which it returns that digit's value.
            ''' </summary>
            Private Function Hex2Dec(hexLong As String) As Integer
                Dim intReturn As Integer = 0
                If hexLong.Length > 8 Then Return -1

                If hexLong.Length = 8 Then
                    Dim intMsb As Integer = HexDigit2Dec(hexLong.Substring(0, 1))
                    intMsb = intMsb Xor 8
                    hexLong = intMsb.ToString("X") & hexLong.Substring(1)
                End If

                Dim chars() As Char = hexLong.ToCharArray()
                Array.Reverse(chars)
                hexLong = New String(chars)

                For ctr As Integer = 0 To hexLong.Length - 1
                    Dim current As Integer = HexDigit2Dec(Mid(hexLong, ctr + 1, 1))
                    intReturn += CInt(current * Math.Pow(16, ctr))
                Next ctr

                Return intReturn
            End Function
            ''' <summary>
            ''' Uses only the first character, upper-cased. A non-hex character counts as "0". For
            ''' example, "b" becomes "B" and gives 66 - 55 = 11.
            ''' </summary>
            Private Function HexDigit2Dec(hexDigit As String) As Integer
                Dim intLowerLimit As Integer

                hexDigit = Left(hexDigit.ToUpper(), 1)
                Dim valDigit As Char = If(IsHexDigit(hexDigit), hexDigit, "0")

                intLowerLimit = If(valDigit < "A"c, AscW("0"c), AscW("A"c) - 10)

                Return AscW(valDigit) - intLowerLimit
            End Function
            Private Function IsHexDigit(hexDigit As String) As Boolean
                Return "0123456789ABCDEF".IndexOf(hexDigit.ToUpper(), StringComparison.CurrentCultureIgnoreCase) >= 0
            End Function
            ''' <summary>
            ''' Only Registered and Professional have a hash constant; any other tier returns an
            ''' empty string. The product number is split into four groups, each hashed against the
            ''' tier's constant, so the two tiers give different keys for the same product number.
            ''' </summary>
            Public Function Unlock(iprodser As String, iType As eLicenseType) As String
                Dim hash As String = String.Empty
                Dim sc As SerCode

                Select Case iType
                    Case eLicenseType.Registered
                        hash = HASH_SHO_UNLOCK_REGISTERED
                    Case eLicenseType.Professional
                        hash = HASH_SHO_UNLOCK_LICENSED
                    Case Else
                        Return String.Empty
                End Select


                sc = UnString(iprodser)
                Return Hash_It(1, hash, sc.p1) _
                        & "-" _
                        & Hash_It(2, hash, sc.p2) _
                        & "-" _
                        & Hash_It(3, hash, sc.p3) _
                        & "-" _
                        & Hash_It(4, hash, sc.p4)
            End Function
            ''' <summary>
            ''' Any groups after the fourth are ignored. Fewer than four groups leaves every field
            ''' empty rather than filling some.
            ''' </summary>
            Private Function UnString(ByRef SerNum As String) As SerCode
                Dim sc As SerCode = SerCode.CreateInstance()
                Dim parts As String() = SerNum.Split("-"c)

                If parts.Length >= 4 Then
                    sc.p1 = parts(0)
                    sc.p2 = parts(1)
                    sc.p3 = parts(2)
                    sc.p4 = parts(3)
                End If

                Return sc
            End Function
        End Class
        ''' <summary>
        ''' Plain container filled by GenerateLicenseDetails.
        ''' </summary>
        Public Structure LicenseDetails
            Public ProductSerial As String
            Public ProfessionalKey As String
            Public RegistrationKey As String
            Public WindowsSerial As String
        End Structure
        ''' <summary>
        ''' Posts the email with version and machine details as a form-encoded body, within a
        ''' five-second timeout. The "license_key" field carries the product number, not an unlock
        ''' key. It returns True only for a success status; EnsureSuccessStatusCode throws
        ''' otherwise, and every failure becomes False.
        ''' </summary>
        Public Async Function RegisterEmailOnlineAsync(email As String) As Task(Of Boolean)
            Try
                Dim osVersion As String = Environment.OSVersion.ToString()
                Dim appVersion As String = _app.Info.Version.ToString()
                Dim winSerial As String = _winser
                Dim productNum As String = ProductNumber
                Using client As New HttpClient()
                    client.Timeout = TimeSpan.FromSeconds(5)
                    Dim values As New Dictionary(Of String, String) From {
                        {"subscriber_email", email},
                        {"source", "app_registration"},
                        {"os_version", osVersion},
                        {"windows_serial", winSerial},
                        {"app_version", appVersion},
                        {"license_key", productNum}
                    }
                    Dim content As New FormUrlEncodedContent(values)
                    Using response As HttpResponseMessage = Await client.PostAsync(ShowRepository.WebUrl("https://www.musicshow-subscribe.example/subscribe.php"), content)
                        response.EnsureSuccessStatusCode()
                        Return True
                    End Using
                End Using
            Catch ex As Exception
                ' Clears the pending messages before pushing three info entries, so only this
                ' failure's error, target address and stack trace remain.
                FlushMessages()
                Push("Network Error during registration: " & ex.Message, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "RegisterEmailOnlineAsync")
                Push("Target URL attempted: '" & ShowRepository.WebUrl("https://www.musicshow-subscribe.example/subscribe.php") & "'", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "RegisterEmailOnlineAsync")
                Push("Stack Trace: " & ex.StackTrace, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "RegisterEmailOnlineAsync")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' The stored code as entered and trimmed; it need not match either derived key.
        ''' </summary>
        Public ReadOnly Property UserLicenseCode As String
            Get
                Return _liccode
            End Get
        End Property
        ''' <summary>
        ''' Registered and Professional never warn. A trial warns from 7 remaining days down. Error,
        ''' Unsupported, Expiring and Unregistered always warn.
        ''' </summary>
        Public ReadOnly Property Warning As Boolean
            Get
                Select Case LicenseType
                    Case eLicenseType.[Error], eLicenseType.Unsupported, eLicenseType.Expiring, eLicenseType.Unregistered
                        Return True
                    Case eLicenseType.Trial
                        Return TrialDaysRemaining <= 7
                    Case Else
                        Return False
                End Select
            End Get
        End Property
    End Class
    Public Enum eFileRequest
        AsIs
        Shrink
        Expand
        FileOnly
        FileNameOnly
    End Enum
    ''' <summary>
    ''' FileType never returns Any, and FilePick maps neither Any nor Unknown to a suffix.
    ''' </summary>
    Public Enum eFileType
        Any
        Excel
        XML
        CSV
        TXT
        ILDA
        Unknown
    End Enum
    Public Enum eHelpSection
        MusicShow
        Introduction
        GettingStarted
        Devices
        Scenes
        SceneLists
        Songs
        SetLists
        ConfigFiles
        AV
        DMX
        Helios
        Switch
        Chord
        CountDown
        Sheet
        Support
        DeviceEditor
        RangeEditor
        SceneEditor
        DMXConfigEditor
        SetListEditor
        CueEditor
        DMXCueEditor
        TroubleShooting
        DMXSetup
        LaserTuning
    End Enum
    ''' <summary>
    ''' MediaType produces only Unsupported, Still and WMP from this set.
    ''' </summary>
    Public Enum eMediaType
        Unsupported = -1
        None = 0
        Still = 1
        WMP = 2
        Slide = 4
        Camera = 8
    End Enum
    ''' <summary>
    ''' Where the log viewer saves its logs.
    ''' </summary>
    Public Shared ReadOnly MUSICSHOWLOGS As String = ShowRepository.MUSICSHOWSUPPORT & "Logs\"
End Class
