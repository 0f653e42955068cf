Imports System.IO

''' <summary>
''' Holds the application's shared folder layout, file-type and media-type detection, file-picker
''' filters, time and number parsing and validation, help launching, and status reporting. It also
''' nests the Product licensing class and the LoadingTask busy indicator.
''' </summary>
Public Class clsMusicShow
    Inherits lorvitroBase

    ''' <summary>
    ''' Suffixes are compared case-insensitively by FileType. The ".xlsx" suffix is recognised
    ''' there, but FilePick only offers ".xlsm" for Excel.
    ''' </summary>
    Public Const TXTSUFFIX As String = ".txt"
    Public Const ILDASUFFIX As String = ".ild"
    Public Const XLSXSUFFIX As String = ".xlsx"
    Public Const XLSMSUFFIX As String = ".xlsm"
    Public Const XMLSUFFIX As String = ".xml"
    Public Const CSVSUFFIX As String = ".csv"

    ''' <summary>
    ''' Each filter begins with a space so that a caller can prepend a description; for example
    ''' "CSV" &amp; CSVFILTER gives "CSV files(*.csv)|*.csv".
    ''' </summary>
    Public Const CSVFILTER As String = " files(*.csv)|*.csv"
    Public Const ILDAFILTER As String = " files(*.ild)|*.ild"
    Public Const EXCELFILTER As String = " files(*.xlsm)|*.xlsm"
    Public Const XMLFILTER As String = " files(*.xml)|*.xml"
    Public Const TXTFILTER As String = " files(*.txt)|*.txt"

    ''' <summary>
    ''' The getter runs its directory test on every read, so the result switches between the local
    ''' releases folder and the web address as the mapped drive appears or disappears.
    ''' </summary>
    Public Shared ReadOnly Property MUSICSHOWUPDATEURL As String
        Get
            ' Checks if the 'Z:' drive exists (Windows). Otherwise, uses cloud path.
            If Directory.Exists("Z:\Releases\") Then
                Return "Z:\Releases\"
            Else
                Return "https://www.showvendor.example/app-updates/"
            End If
        End Get
    End Property

    Public Const MUSICSHOWURL As String = "https://www.showvendor.example/"
    Public Const MUSICSHOWCONTENTURL As String = "https://www.showvendor.example/musicshow/content/"
    Public Const MUSICSHOWCONTENTMANIFEST As String = "https://www.showvendor.example/musicshow/content/content_manifest.json"
    Public Const MUSICSHOWSUBSCRIBE As String = "https://www.showvendor.example/subscribe.php"
    Public Const MUSICSHOWTITLE As String = "Music Show"
    Public Const MUSICSHOWDEVICEAUDIO As String = "Audio"
    Public Const MUSICSHOWDEVICECAMERA As String = "Camera"
    Public Const MUSICSHOWDEVICECHORD As String = "Chord"
    Public Const MUSICSHOWDEVICECOUNTDOWN As String = "CountDown"
    Public Const MUSICSHOWDEVICEHELIOS As String = "Helios"
    Public Const MUSICSHOWDEVICESCENE As String = "Scene"
    Public Const MUSICSHOWDEVICESTILL As String = "Still"
    Public Const MUSICSHOWDEVICESLIDE As String = "Slide"
    Public Const MUSICSHOWDEVICEWMP As String = "WMP"

    Public Enum eFileRequest
        AsIs = 0
        Shrink = 1
        Expand = 2
        FileOnly = 3
        FileNameOnly = 4
    End Enum

    ''' <summary>
    ''' Any and Unknown have no suffix in FilePick, so they add no pattern there. FileType returns
    ''' Unknown for a name with no recognised suffix.
    ''' </summary>
    Public Enum eFileType
        Any = 0
        Excel = 1
        XML = 2
        CSV = 3
        TXT = 4
        ILDA = 5
        Unknown = 6
    End Enum

    ''' <summary>
    ''' The members hold distinct power-of-two values apart from Unsupported and None. MediaType
    ''' only ever returns Unsupported, WMP or Still.
    ''' </summary>
    Public Enum eMediaType
        Unsupported = -1
        None = 0
        Still = 1
        WMP = &H2
        Slide = &H4
        Camera = &H8
    End Enum
    ''' <summary>
    ''' Shared read-only fields initialise in the order they are written. This one must stay first,
    ''' because every path below is built from it, directly or through MUSICSHOW. Moving a field
    ''' above the one it concatenates would build its path from Nothing.
    ''' </summary>
    Public Shared ReadOnly MUSICSHOW_DRIVE As String = GetRootDrive()
    ''' <summary>
    ''' With the fallback drive this becomes "C:\Music Show\". The trailing backslash lets every
    ''' derived path below be built by plain string concatenation.
    ''' </summary>
    Public Shared ReadOnly MUSICSHOW As String = Path.Combine(MUSICSHOW_DRIVE, MUSICSHOWTITLE) & "\"
    Public Shared ReadOnly MUSICSHOWSUPPORT As String = MUSICSHOW & "Support\"
    Public Shared ReadOnly MUSICSHOWLOGS As String = MUSICSHOWSUPPORT & "Logs\"
    Public Shared ReadOnly MUSICSHOWDOC As String = MUSICSHOWSUPPORT & "Documentation\"
    Public Shared ReadOnly MUSICSHOWUSERMANUAL As String = MUSICSHOWDOC & "music-show.html"
    Public Shared ReadOnly MUSICSHOWGETTINGSTARTED As String = MUSICSHOWDOC & "getting-started.html"
    Public Shared ReadOnly MUSICSHOWDMXSETUP As String = MUSICSHOWDOC & "dmx-setup.html"
    Public Shared ReadOnly MUSICSHOWTROUBLESHOOTING As String = MUSICSHOWDOC & "troubleshooting.html"
    Public Shared ReadOnly MUSICSHOWCONTENT As String = MUSICSHOWSUPPORT & "Content\"
    Public Shared ReadOnly MUSICSHOWAV As String = MUSICSHOW & "AV\"
    Public Shared ReadOnly MUSICSHOWDEVICES As String = MUSICSHOW & "Devices\"
    Public Shared ReadOnly MUSICSHOWDMX As String = MUSICSHOW & "DMX\"
    Public Shared ReadOnly MUSICSHOWDMXSD As String = MUSICSHOWDMX & "DMXSD\"
    Public Shared ReadOnly MUSICSHOWDMXSDSDCARD As String = MUSICSHOWDMXSD & "SDcard\"
    Public Shared ReadOnly MUSICSHOWDMXSDVALIDATED As String = MUSICSHOWDMXSD & "Validated\"
    Public Shared ReadOnly MUSICSHOWDMXSDPENDING As String = MUSICSHOWDMXSD & "Pending\"
    Public Shared ReadOnly MUSICSHOWDMXSDCONFIG As String = MUSICSHOWDMXSD & "sample.DMXSDConfig.xml"
    Public Shared ReadOnly MUSICSHOWDMXSETTINGS As String = MUSICSHOWDMX & "Settings\"
    Public Shared ReadOnly MUSICSHOWDMXCUES As String = MUSICSHOWDMX & "DeviceCues\"
    Public Shared ReadOnly MUSICSHOWDMXSDCUES As String = MUSICSHOWDMX & "SDDeviceCues\"
    Public Shared ReadOnly MUSICSHOWHELIOS As String = MUSICSHOW & "Helios\"
    Public Shared ReadOnly MUSICSHOWILDA As String = MUSICSHOW & "ILDA\"
    Public Shared ReadOnly MUSICSHOWILDAMULTI As String = MUSICSHOW & "ILDA\MultiFrame\"
    Public Shared ReadOnly MUSICSHOWILDASINGLE As String = MUSICSHOW & "ILDA\SingleFrame\"
    Public Shared ReadOnly MUSICSHOWSCENELISTS As String = MUSICSHOW & "SceneLists\"
    Public Shared ReadOnly MUSICSHOWSCENES As String = MUSICSHOW & "Scenes\"
    Public Shared ReadOnly MUSICSHOWSETLISTS As String = MUSICSHOW & "SetLists\"
    Public Shared ReadOnly MUSICSHOWSHEETMUSIC As String = MUSICSHOW & "SheetMusic\"
    Public Shared ReadOnly MUSICSHOWSHEETS As String = MUSICSHOWSHEETMUSIC & "sheets\"
    Public Shared ReadOnly MUSICSHOWBARS As String = MUSICSHOWSHEETMUSIC & "bars\"
    Public Shared ReadOnly MUSICSHOWLINES As String = MUSICSHOWSHEETMUSIC & "lines\"
    Public Shared ReadOnly MUSICSHOWSONGS As String = MUSICSHOW & "Songs\"
    Public Shared ReadOnly MUSICSHOWSWITCH As String = MUSICSHOW & "Switch\"
    Public Shared ReadOnly MUSICSHOWSLIDESHOWS As String = MUSICSHOW & "SlideShows\"
    Public Shared ReadOnly MUSICSHOWMASTER As String = MUSICSHOW & "sample.ShowConfig.xml"
    Public Shared ReadOnly MUSICSHOWAVMASTER As String = MUSICSHOWAV & "sample.AVConfig.xml"
    Public Shared ReadOnly MUSICSHOWDMXMASTER As String = MUSICSHOWDMX & "sample.DMXConfig.xml"
    Public Shared ReadOnly MUSICSHOWDMXBOARD As String = MUSICSHOWDMX & "sample.DMXBoard.xml"
    Public Shared ReadOnly MUSICSHOWHELIOSMASTER As String = MUSICSHOWHELIOS & "sample.HeliosConfig.xml"
    Public Shared ReadOnly MUSICSHOWSWITCHMASTER As String = MUSICSHOWSWITCH & "sample.SwitchConfig.xml"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Picks the drive root for the whole folder tree. It returns the root of the drive the
    ''' application runs from, but only if a folder named by MUSICSHOWTITLE exists directly under
    ''' it; otherwise it returns "C:\".
    ''' </summary>
    Private Shared Function GetRootDrive() As String
        Try
            ' Path.GetPathRoot turns a base directory such as "D:\Apps\Show\" into "D:\".
            Dim root As String = Path.GetPathRoot(AppDomain.CurrentDomain.BaseDirectory)
            If Directory.Exists(Path.Combine(root, MUSICSHOWTITLE)) Then
                Return root
            End If
        Catch
        End Try
        ' Any exception from the root lookup or the existence test is swallowed, so initialising
        ' the shared paths cannot fail here.
        Return "C:\"
    End Function

    ''' <summary>
    ''' Builds an open-file dialog filter from the requested file types and hands it to
    ''' modHelpers.SelectFile, which returns the chosen path. The header is placed into every
    ''' pattern, so it acts as a double extension. For example, header "Scene" with Excel and XML
    ''' gives "All Supported Scene files (*.Scene.xlsm;*.Scene.xml)|*.Scene.xlsm;*.Scene.xml|Scene
    ''' Excel (*.Scene.xlsm)|*.Scene.xlsm|Scene XML (*.Scene.xml)|*.Scene.xml".
    ''' </summary>
    Public Function FilePick(header As String, ipath As String, ParamArray fileTypes() As eFileType) As String
        ' With no types given, the dialog defaults to Excel and XML.
        If fileTypes.Length = 0 Then
            fileTypes = {eFileType.Excel, eFileType.XML}
        End If

        Dim patterns As New List(Of String)
        Dim filters As New List(Of String)
        Dim allpatterns, filter As String

        For Each ftype As eFileType In fileTypes
            Dim suffix As String = ""
            Dim desc As String = ""
            Select Case ftype
                Case eFileType.Excel
                    suffix = XLSMSUFFIX
                    desc = "Excel"
                Case eFileType.XML
                    suffix = XMLSUFFIX
                    desc = "XML"
                Case eFileType.CSV
                    suffix = CSVSUFFIX
                    desc = "CSV"
                Case eFileType.TXT
                    suffix = TXTSUFFIX
                    desc = "Text"
                Case eFileType.ILDA
                    suffix = ILDASUFFIX
                    desc = "ILDA"
            End Select
            ' Any and Unknown leave the suffix empty and are skipped, so they contribute neither a
            ' pattern nor a filter entry.
            If suffix <> "" Then
                Dim pattern As String = "*." & header & suffix
                patterns.Add(pattern)
                filters.Add(String.Format("{0} {1} ({2})|{2}", header, desc, pattern))
            End If
        Next

        ' When every requested type was skipped, allpatterns is empty. The dialog then shows only
        ' the "All Supported" entry with an empty pattern.
        allpatterns = String.Join(";", patterns)
        filter = String.Format("All Supported {0} files ({1})|{1}", header, allpatterns)
        ' The combined entry always comes first, so it is the filter the dialog selects initially.
        If filters.Count > 0 Then
            filter = filter & "|" & String.Join("|", filters)
        End If

        Return modHelpers.SelectFile(ipath, filter, "Select " & header & " File")
    End Function

    ''' <summary>
    ''' Classifies a file name only by its ending, ignoring case; the file is never opened.
    ''' "show.XLSX" and "show.xlsm" both give Excel, and "notes" with no suffix gives Unknown.
    ''' </summary>
    Public Function FileType(ifile As String) As eFileType
        Dim ftype As eFileType

        ' Select Case True runs the first Case whose test is true. The suffixes do not overlap, so
        ' the order of the tests does not change the result.
        Select Case True
            Case ifile.EndsWith(XLSXSUFFIX, StringComparison.OrdinalIgnoreCase) OrElse ifile.EndsWith(XLSMSUFFIX, StringComparison.OrdinalIgnoreCase)
                ftype = eFileType.Excel
            Case ifile.EndsWith(XMLSUFFIX, StringComparison.OrdinalIgnoreCase)
                ftype = eFileType.XML
            Case ifile.EndsWith(CSVSUFFIX, StringComparison.OrdinalIgnoreCase)
                ftype = eFileType.CSV
            Case ifile.EndsWith(ILDASUFFIX, StringComparison.OrdinalIgnoreCase)
                ftype = eFileType.ILDA
            Case ifile.EndsWith(TXTSUFFIX, StringComparison.OrdinalIgnoreCase)
                ftype = eFileType.TXT
            Case Else
                ftype = eFileType.Unknown
        End Select

        Return ftype
    End Function

    ''' <summary>
    ''' Maps a file's extension to a media kind. The upper-cased extension is searched for inside a
    ''' fixed list string, so ".mov" becomes ".MOV" and is found, giving WMP. An empty name or a
    ''' name without an extension stays Unsupported.
    ''' </summary>
    Public Shared Function MediaType(ifile As String) As eMediaType
        Dim mtype As eMediaType = eMediaType.Unsupported

        If ifile <> String.Empty Then
            Dim finfo As New FileInfo(ifile)
            If finfo.Extension <> String.Empty Then
                If ".MP4 .MOV .WMV .MP3".IndexOf(finfo.Extension.ToUpper()) > -1 Then
                    mtype = eMediaType.WMP
                End If
                ' The Still test runs second, so it would override a WMP match. ".JPEG" is not
                ' found inside ".JPG", so that spelling stays Unsupported.
                If ".JPG".IndexOf(finfo.Extension.ToUpper()) > -1 Then
                    mtype = eMediaType.Still
                End If
            End If
        End If

        Return mtype
    End Function

    Partial Public Class Product
        Inherits lorvitroBase

        ''' <summary>
        ''' LicenseType below can return Unsupported, Expiring, Licensed, Registered, Trial or
        ''' Unknown. Error is only its starting value, and Unregistered is never assigned there.
        ''' </summary>
        Public Enum eLicenseType
            [Error] = 0
            Unknown = 1
            Unsupported = 2
            Unregistered = 3
            Trial = 4
            Registered = 5
            Licensed = 6
            Expiring = 7
        End Enum

        Public Enum eProduct
            stStool = 0
            stScene = 1
            stShow = 2
        End Enum

        Private _product As eProduct

        ''' <summary>
        ''' Stores the product, application and user-entered licence code. These feed every licence
        ''' property, which rebuilds its codes on each read. An empty winser falls back to the
        ''' serial read from WinEnviron, so a caller can supply another serial, for example to check
        ''' a different machine.
        ''' </summary>
        Public Sub New(ByRef product As eProduct, app As ApplicationServices.ApplicationBase _
                       , liccode As String, Optional winser As String = "")

            _product = product
            _app = app
            _liccode = liccode
            If winser = "" Then
                _winser = ixdevio.WinEnviron.winser
            Else
                _winser = winser
            End If

        End Sub

        ''' <summary>
        ''' The code the user must enter for a full licence. It is derived from the product number
        ''' by the Licensed seed row of this product and the app's major version.
        ''' </summary>
        Public ReadOnly Property LicenseCode() As String
            Get
                Dim phash As New Product.Hashing(_winser)
                Return phash.Unlock(ProductNumber, _app, _product, eLicenseType.Licensed)
            End Get
        End Property

        ''' <summary>
        ''' Works out the licence state on each read. The support-cutoff checks come first, so even
        ''' a valid licence code reports Unsupported once six months have passed after the version's
        ''' cutoff, and Expiring once three months have passed. After that, a match with the full
        ''' licence code beats a match with the registration code. Failing both, an install younger
        ''' than 60 days is Trial, and anything else is Unknown.
        ''' </summary>
        Public ReadOnly Property LicenseType() As eLicenseType
            Get
                Dim phash As New ixdevio.clsMusicShow.Product.Hashing(_winser)

                Dim ltype As eLicenseType = eLicenseType.Error
                Dim dtn As DateTime = DateTime.Now
                Dim diw As DateTime = GetInstallDate() ' deprecated w/ msix
                ' Unsupported returns the cutoff date for the running version. A version missing
                ' from its table gets the -1 entry, whose date plus six months is long past, so
                ' such a version reports Unsupported.
                Dim dt As DateTime = Unsupported()

                ' DateSerial accepts a month above 12 and rolls it into the next year, so a cutoff
                ' in month 9 plus 6 lands in month 3 of the following year.
                If DateTime.Now > DateSerial(dt.Year, dt.Month + 6, dt.Day) Then
                    ltype = eLicenseType.Unsupported
                ElseIf DateTime.Now > DateSerial(dt.Year, dt.Month + 3, dt.Day) Then
                    ltype = eLicenseType.Expiring
                ElseIf LicenseCode = _liccode Then
                    ltype = eLicenseType.Licensed
                ElseIf RegistrationCode = _liccode Then
                    ltype = eLicenseType.Registered
                ElseIf dtn.Subtract(diw).TotalDays < 60 Then
                    ' The difference is measured from GetInstallDate, so the trial window depends
                    ' on whichever install-date source that method finds.
                    ltype = eLicenseType.Trial
                Else
                    ltype = eLicenseType.Unknown
                End If

                Return ltype

            End Get
        End Property

        ''' <summary>
        ''' The machine-bound product number: the Windows serial run through the Ser seed row for
        ''' this product and major version. It is also the input from which both unlock codes are
        ''' derived.
        ''' </summary>
        Public ReadOnly Property ProductNumber() As String
            Get
                Dim phash As New Product.Hashing(_winser)
                Return phash.ProductNumber(_product, _app)
            End Get
        End Property

        ''' <summary>
        ''' The code accepted for the Registered state, built the same way as LicenseCode but with
        ''' the Registered seed row.
        ''' </summary>
        Public ReadOnly Property RegistrationCode() As String
            Get
                Dim phash As New Product.Hashing(_winser)
                Return phash.Unlock(ProductNumber, _app, _product, eLicenseType.Registered)
            End Get
        End Property

        ''' <summary>
        ''' Lists product, licence state, serial and install date for diagnostics. Reading it
        ''' evaluates LicenseType and so runs the full licence check.
        ''' </summary>
        Public Overrides ReadOnly Property ChildStatus As lorvitroStack
            Get
                Dim nstack As New lorvitroStack
                nstack.PushStatus("Product", _product.ToString, 21)
                nstack.PushStatus("Product Number", ProductNumber, 21)
                nstack.PushStatus("License Type", LicenseType.ToString, 21)
                nstack.PushStatus("Windows SerNum", _winser, 21)
                nstack.PushStatus("Install Date", GetInstallDate.ToString("d"), 21)
                If _liccode = "" Then
                    nstack.PushStatus("User Lic Code", "<none>", 21)
                Else
                    nstack.PushStatus("User Lic Code", _liccode, 21)
                End If
                ' The expected unlock codes are added only when running inside the IDE, so
                ' released builds never display them.
                If WinEnviron.inIDE() Then
                    nstack.PushStatus("License Code", LicenseCode, 21)
                    nstack.PushStatus("Registration Code", RegistrationCode, 21)
                End If

                Return nstack
            End Get
        End Property

        ''' <summary>
        ''' Returns the best available install date; LicenseType uses it for the trial window. For a
        ''' network-deployed ClickOnce process it takes the executable's creation time. Otherwise it
        ''' looks for an uninstall registry entry and, if none is found or the lookup throws, falls
        ''' back to the executable's creation time.
        ''' </summary>
        Public Function GetInstallDate() As Date
            ' this is deprecated w/ msix

            ' Check if the application is deployed by ClickOnce
            Dim clickOnceDeployment As String = System.Environment.GetEnvironmentVariable("ClickOnce_IsNetworkDeployed")

            ' The environment value is compared case-insensitively with "true"; a missing or empty
            ' value goes to the registry branch.
            If Not String.IsNullOrEmpty(clickOnceDeployment) AndAlso clickOnceDeployment.ToLower() = "true" Then
                ' Get the creation time of the executable
                Dim deploymentManifestPath As String = System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName
                Return IO.File.GetCreationTime(deploymentManifestPath)
            Else
                ' Try to determine the earliest installation date from registry
                Try
                    Dim appName = "MyApplicationName"
                    ' A parse error from a malformed registry date surfaces here as an exception.
                    ' It is caught, so control drops through to the file-time fallback.
                    Dim installDate = GetMsiInstallDate(appName)
                    If installDate <> DateTime.MinValue Then Return installDate ' Return the determined date
                Catch ex As Exception
                End Try

                ' Fallback to file creation time if MSI info is not available
                Return System.IO.File.GetCreationTime(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)
            End If
        End Function

        ''' <summary>
        ''' Searches the uninstall keys in the machine-wide hive first and then in the per-user
        ''' hive, returning the first date found. DateTime.MinValue means neither hive had a usable
        ''' entry, and the caller treats that value as "not found".
        ''' </summary>
        Private Function GetMsiInstallDate(appName As String) As DateTime
            Dim uninstallKeyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

            ' Check HKEY_LOCAL_MACHINE
            Using hklm As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(uninstallKeyPath)
                ' OpenSubKey returns Nothing when the key is missing or not readable, so the hive
                ' is skipped rather than searched.
                If hklm IsNot Nothing Then
                    Dim date1 As DateTime = SearchSubKeys(hklm, appName)
                    If date1 <> DateTime.MinValue Then Return date1
                End If
            End Using

            ' Check HKEY_CURRENT_USER
            Using hkcu As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(uninstallKeyPath)
                If hkcu IsNot Nothing Then
                    Dim date1 As DateTime = SearchSubKeys(hkcu, appName)
                    If date1 <> DateTime.MinValue Then Return date1
                End If
            End Using

            ' If not found, return the minimum date
            Return DateTime.MinValue
        End Function

        ''' <summary>
        ''' Walks every uninstall subkey and returns the date of the first one whose DisplayName
        ''' contains appName and whose InstallDate has exactly eight characters. A matching entry
        ''' without a usable date does not stop the search; later subkeys are still checked.
        ''' </summary>
        Private Function SearchSubKeys(rootKey As Microsoft.Win32.RegistryKey, appName As String) As DateTime
            For Each subKeyName As String In rootKey.GetSubKeyNames()
                Using subKey As Microsoft.Win32.RegistryKey = rootKey.OpenSubKey(subKeyName)
                    If subKey IsNot Nothing Then
                        Dim displayName As Object = subKey.GetValue("DisplayName")
                        If displayName IsNot Nothing AndAlso displayName.ToString().Contains(appName) Then
                            Dim installDate As Object = subKey.GetValue("InstallDate")
                            ' The length test only guards the fixed-position slicing below.
                            ' Non-digit characters still make Integer.Parse throw, and that
                            ' exception propagates to GetInstallDate.
                            If installDate IsNot Nothing AndAlso installDate.ToString().Length = 8 Then
                                ' Convert InstallDate format from "YYYYMMDD" to a DateTime object
                                Dim fmtDate As String = installDate.ToString()
                                ' An eight-character value in YYYYMMDD form is split into 4, 2 and
                                ' 2 characters for year, month and day. An impossible month or day
                                ' makes the DateTime constructor throw.
                                Return New DateTime(Integer.Parse(fmtDate.Substring(0, 4)),
                                                    Integer.Parse(fmtDate.Substring(4, 2)),
                                                    Integer.Parse(fmtDate.Substring(6, 2)))
                            End If
                        End If
                    End If
                End Using
            Next

            Return DateTime.MinValue
        End Function

        ''' <summary>
        ''' Maps the running version to its support cutoff date through a small table keyed by a
        ''' Double version value.
        ''' </summary>
        Public Function Unsupported() As DateTime

            Dim mydict As New Dictionary(Of Double, DateTime)
            Dim dt1 As Date = Date.FromOADate(0)
            mydict.Add(-1, CDate("01/01/2000")) ' no expiration for app version < minimum
            mydict.Add(0.2, CDate("03/31/2026"))
            mydict.Add(0.3, CDate("09/30/2026"))
            mydict.Add(1.0, CDate("03/31/2027"))

            ' Combines major and minor into one Double by dividing the minor number by ten.
            ' Version 0.3 gives 0 + 3/10 = 0.3, which equals the 0.3 key exactly. Minor 12 on
            ' major 0 gives 1.2, and a minor of 10 collides with the next major: 0.10 gives 1.0.
            Dim cur_ver As Double = _app.Info.Version.Major + _app.Info.Version.Minor / 10

            With mydict
                ' The lookup uses exact Double equality, so only versions that produce one of the
                ' listed keys get a specific cutoff; every other version gets the -1 entry.
                If .ContainsKey(cur_ver) Then
                    dt1 = CDate(mydict.Item(cur_ver))
                Else
                    dt1 = CDate(mydict.Item(-1))
                End If
            End With

            Return dt1

        End Function

        ' ******************************************************  
        '   Hashing class
        '   Hashes a serial number so the code cannot be logically deciphered.
        '
        '   SerCode is a structure that defines the composition of a serial number
        '   where each part is 2 hexadecimal digits.  Serial numbers used by this
        '   class take the form:
        '
        '               AA-bb-CC-DD
        '   where:
        '           AA = serial version number
        '           bb = Hex portion of Win2K serial number
        '           CC = Hex portion of Win2000 serial number
        '           DD = Hex portion of Win2000 serial number
        '
        '   While this set up can be changed by modifying the Unstring function,
        '   most of the cryptography functions assume the AA-bb-CC-DD configuration.
        '
        '   Construction:
        '       New(winser) -- winser is the Windows serial number that the
        '                      product number is derived from.
        '
        '   Properties:
        '       ProductNumber - returns the hashed product number for a product,
        '                       using the seed values of the app's major version.
        '       Unlock
        '         Unlock takes the current serial version, current
        '         hash and the input serial number and encrypts it into a hashed
        '         unlocking code.  The key is to make it difficult for a hacker
        '         to see a pattern between the serial numbers on an install CD,
        '         the registry, and the input unlocking code.  
        ' ******************************************************

        ' Do not modify the Hashing functions below

        Private Class Hashing

            ''' <summary>
            ''' Fixed seed rows, one row of ten strings for each product and code kind; the row
            ''' index is the app's major version. The Stool set routines copy these constants, while
            ''' the Scene and Show routines assign literals directly. Changing any string changes
            ''' every product number or unlock code issued for that product, kind and version.
            ''' </summary>
            Private Const HASH_DATE_0 As String = "3D92A7C14B65F8E"
            Private Const HASH_DATE_1 As String = "B894CD65F7AE312"
            Private Const HASH_DATE_2 As String = "B95C1D76FE8A423"
            Private Const HASH_DATE_3 As String = "3A7B5492EC6D18F"
            Private Const HASH_DATE_4 As String = "16834A9F2C7D5BE"
            Private Const HASH_DATE_5 As String = "82C74593EB16DAF"
            Private Const HASH_DATE_6 As String = "2EA6384F197DB5C"
            Private Const HASH_DATE_7 As String = "AC3D4F1672B89E5"
            Private Const HASH_DATE_8 As String = "FDB7C562A3984E1"
            Private Const HASH_DATE_9 As String = "B95C1D76FE8A423"
            Private Const HASH_STO_SER_0 As String = "46432A56CD46FF1"
            Private Const HASH_STO_SER_1 As String = "3D92A7C14B65F8E"
            Private Const HASH_STO_SER_2 As String = "B894CD65F7AE312"
            Private Const HASH_STO_SER_3 As String = "B95C1D76FE8A423"
            Private Const HASH_STO_SER_4 As String = "3A7B5492EC6D18F"
            Private Const HASH_STO_SER_5 As String = "16834A9F2C7D5BE"
            Private Const HASH_STO_SER_6 As String = "82C74593EB16DAF"
            Private Const HASH_STO_SER_7 As String = "2EA6384F197DB5C"
            Private Const HASH_STO_SER_8 As String = "AC3D4F1672B89E5"
            Private Const HASH_STO_SER_9 As String = "FDB7C562A3984E1"
            Private Const HASH_STO_UNLOCK_REGISTERED_0 As String = "4654623FDA32BA3"
            Private Const HASH_STO_UNLOCK_REGISTERED_1 As String = "3D92A7C14B65F8E"
            Private Const HASH_STO_UNLOCK_REGISTERED_2 As String = "B894CD65F7AE312"
            Private Const HASH_STO_UNLOCK_REGISTERED_3 As String = "B95C1D76FE8A423"
            Private Const HASH_STO_UNLOCK_REGISTERED_4 As String = "3A7B5492EC6D18F"
            Private Const HASH_STO_UNLOCK_REGISTERED_5 As String = "16834A9F2C7D5BE"
            Private Const HASH_STO_UNLOCK_REGISTERED_6 As String = "82C74593EB16DAF"
            Private Const HASH_STO_UNLOCK_REGISTERED_7 As String = "2EA6384F197DB5C"
            Private Const HASH_STO_UNLOCK_REGISTERED_8 As String = "AC3D4F1672B89E5"
            Private Const HASH_STO_UNLOCK_REGISTERED_9 As String = "FDB7C562A3984E1"
            Private Const HASH_STO_UNLOCK_LICENSED_0 As String = "DDFF32432A76B32"
            Private Const HASH_STO_UNLOCK_LICENSED_1 As String = "CB83451DFE72A69"
            Private Const HASH_STO_UNLOCK_LICENSED_2 As String = "E854361CDB729FA"
            Private Const HASH_STO_UNLOCK_LICENSED_3 As String = "9E4D27C685AF3B1"
            Private Const HASH_STO_UNLOCK_LICENSED_4 As String = "75CED3216F9B48A"
            Private Const HASH_STO_UNLOCK_LICENSED_5 As String = "7FA849CE5B61D23"
            Private Const HASH_STO_UNLOCK_LICENSED_6 As String = "19578C2ADB34FE6"
            Private Const HASH_STO_UNLOCK_LICENSED_7 As String = "964A31D78FCBE25"
            Private Const HASH_STO_UNLOCK_LICENSED_8 As String = "2F5ADC38791EB46"
            Private Const HASH_STO_UNLOCK_LICENSED_9 As String = "F897163A2B4ECD5"
            Private Const HASH_SCE_SER_0 As String = "83434AB34092FFF"
            Private Const HASH_SCE_SER_1 As String = "3D92A7C14B65F8E"
            Private Const HASH_SCE_SER_2 As String = "B894CD65F7AE312"
            Private Const HASH_SCE_SER_3 As String = "B95C1D76FE8A423"
            Private Const HASH_SCE_SER_4 As String = "3A7B5492EC6D18F"
            Private Const HASH_SCE_SER_5 As String = "16834A9F2C7D5BE"
            Private Const HASH_SCE_SER_6 As String = "82C74593EB16DAF"
            Private Const HASH_SCE_SER_7 As String = "2EA6384F197DB5C"
            Private Const HASH_SCE_SER_8 As String = "AC3D4F1672B89E5"
            Private Const HASH_SCE_SER_9 As String = "FDB7C562A3984E1"
            Private Const HASH_SCE_UNLOCK_REGISTERED_0 As String = "12DE562CD35D57A"
            Private Const HASH_SCE_UNLOCK_REGISTERED_1 As String = "3D92A7C14B65F8E"
            Private Const HASH_SCE_UNLOCK_REGISTERED_2 As String = "B894CD65F7AE312"
            Private Const HASH_SCE_UNLOCK_REGISTERED_3 As String = "B95C1D76FE8A423"
            Private Const HASH_SCE_UNLOCK_REGISTERED_4 As String = "3A7B5492EC6D18F"
            Private Const HASH_SCE_UNLOCK_REGISTERED_5 As String = "16834A9F2C7D5BE"
            Private Const HASH_SCE_UNLOCK_REGISTERED_6 As String = "82C74593EB16DAF"
            Private Const HASH_SCE_UNLOCK_REGISTERED_7 As String = "2EA6384F197DB5C"
            Private Const HASH_SCE_UNLOCK_REGISTERED_8 As String = "AC3D4F1672B89E5"
            Private Const HASH_SCE_UNLOCK_REGISTERED_9 As String = "FDB7C562A3984E1"
            Private Const HASH_SCE_UNLOCK_LICENSED_0 As String = "73763F6567A345D"
            Private Const HASH_SCE_UNLOCK_LICENSED_1 As String = "CB83451DFE72A69"
            Private Const HASH_SCE_UNLOCK_LICENSED_2 As String = "E854361CDB729FA"
            Private Const HASH_SCE_UNLOCK_LICENSED_3 As String = "9E4D27C685AF3B1"
            Private Const HASH_SCE_UNLOCK_LICENSED_4 As String = "75CED3216F9B48A"
            Private Const HASH_SCE_UNLOCK_LICENSED_5 As String = "7FA849CE5B61D23"
            Private Const HASH_SCE_UNLOCK_LICENSED_6 As String = "19578C2ADB34FE6"
            Private Const HASH_SCE_UNLOCK_LICENSED_7 As String = "964A31D78FCBE25"
            Private Const HASH_SCE_UNLOCK_LICENSED_8 As String = "2F5ADC38791EB46"
            Private Const HASH_SCE_UNLOCK_LICENSED_9 As String = "F897163A2B4ECD5"
            Private Const HASH_SHO_SER_0 As String = "83434AB34092FFF"
            Private Const HASH_SHO_SER_1 As String = "3D92A7C14B65F8E"
            Private Const HASH_SHO_SER_2 As String = "B894CD65F7AE312"
            Private Const HASH_SHO_SER_3 As String = "B95C1D76FE8A423"
            Private Const HASH_SHO_SER_4 As String = "3A7B5492EC6D18F"
            Private Const HASH_SHO_SER_5 As String = "16834A9F2C7D5BE"
            Private Const HASH_SHO_SER_6 As String = "82C74593EB16DAF"
            Private Const HASH_SHO_SER_7 As String = "2EA6384F197DB5C"
            Private Const HASH_SHO_SER_8 As String = "AC3D4F1672B89E5"
            Private Const HASH_SHO_SER_9 As String = "FDB7C562A3984E1"
            Private Const HASH_SHO_UNLOCK_REGISTERED_0 As String = "12DE562CD35D57A"
            Private Const HASH_SHO_UNLOCK_REGISTERED_1 As String = "3D92A7C14B65F8E"
            Private Const HASH_SHO_UNLOCK_REGISTERED_2 As String = "B894CD65F7AE312"
            Private Const HASH_SHO_UNLOCK_REGISTERED_3 As String = "B95C1D76FE8A423"
            Private Const HASH_SHO_UNLOCK_REGISTERED_4 As String = "3A7B5492EC6D18F"
            Private Const HASH_SHO_UNLOCK_REGISTERED_5 As String = "16834A9F2C7D5BE"
            Private Const HASH_SHO_UNLOCK_REGISTERED_6 As String = "82C74593EB16DAF"
            Private Const HASH_SHO_UNLOCK_REGISTERED_7 As String = "2EA6384F197DB5C"
            Private Const HASH_SHO_UNLOCK_REGISTERED_8 As String = "AC3D4F1672B89E5"
            Private Const HASH_SHO_UNLOCK_REGISTERED_9 As String = "FDB7C562A3984E1"
            Private Const HASH_SHO_UNLOCK_LICENSED_0 As String = "73763F6567A345D"
            Private Const HASH_SHO_UNLOCK_LICENSED_1 As String = "CB83451DFE72A69"
            Private Const HASH_SHO_UNLOCK_LICENSED_2 As String = "E854361CDB729FA"
            Private Const HASH_SHO_UNLOCK_LICENSED_3 As String = "9E4D27C685AF3B1"
            Private Const HASH_SHO_UNLOCK_LICENSED_4 As String = "75CED3216F9B48A"
            Private Const HASH_SHO_UNLOCK_LICENSED_5 As String = "7FA849CE5B61D23"
            Private Const HASH_SHO_UNLOCK_LICENSED_6 As String = "19578C2ADB34FE6"
            Private Const HASH_SHO_UNLOCK_LICENSED_7 As String = "964A31D78FCBE25"
            Private Const HASH_SHO_UNLOCK_LICENSED_8 As String = "2F5ADC38791EB46"
            Private Const HASH_SHO_UNLOCK_LICENSED_9 As String = "F897163A2B4ECD5"

            ''' <summary>
            ''' The seed row currently in use. One of the Set routines below must fill it before
            ''' ProductNumber or Unlock hashes, and it is indexed by major version. The routines
            ''' fill indices 0 to 9, so the major version must fall in that range.
            ''' </summary>
            Private cstrHash(10) As String          ' hashing seed values (generated)
            ''' <summary>
            ''' Holds the most recently split serial. ProductNumber and Unlock overwrite it on each
            ''' call, so it carries nothing between calls.
            ''' </summary>
            Private pudtSer As SerCode = SerCode.CreateInstance()             ' hashed serial number

            '##########################################################################################
            '                                 Product sets
            '##########################################################################################
            ' Hashing code can be changed each time it's compiled
            ' to make it difficult to hack. the following show effects at runtime
            Private Sub SetSceneLic()
                ' Each Set routine overwrites all ten seed slots with one product's row for one
                ' code kind. The last routine called decides which seeds the next hash uses.
                cstrHash(0) = "73763F6567A345D"
                cstrHash(1) = "CB83451DFE72A69"
                cstrHash(2) = "E854361CDB729FA"
                cstrHash(3) = "9E4D27C685AF3B1"
                cstrHash(4) = "75CED3216F9B48A"
                cstrHash(5) = "7FA849CE5B61D23"
                cstrHash(6) = "19578C2ADB34FE6"
                cstrHash(7) = "964A31D78FCBE25"
                cstrHash(8) = "2F5ADC38791EB46"
                cstrHash(9) = "F897163A2B4ECD5"
            End Sub
            Private Sub SetSceneReg()
                cstrHash(0) = "12DE562CD35D57A"
                cstrHash(1) = "3D92A7C14B65F8E"
                cstrHash(2) = "B894CD65F7AE312"
                cstrHash(3) = "B95C1D76FE8A423"
                cstrHash(4) = "3A7B5492EC6D18F"
                cstrHash(5) = "16834A9F2C7D5BE"
                cstrHash(6) = "82C74593EB16DAF"
                cstrHash(7) = "2EA6384F197DB5C"
                cstrHash(8) = "AC3D4F1672B89E5"
                cstrHash(9) = "FDB7C562A3984E1"
            End Sub
            Private Sub SetSceneSer()
                cstrHash(0) = "83434AB34092FFF"
                cstrHash(1) = "3D92A7C14B65F8E"
                cstrHash(2) = "B894CD65F7AE312"
                cstrHash(3) = "B95C1D76FE8A423"
                cstrHash(4) = "3A7B5492EC6D18F"
                cstrHash(5) = "16834A9F2C7D5BE"
                cstrHash(6) = "82C74593EB16DAF"
                cstrHash(7) = "2EA6384F197DB5C"
                cstrHash(8) = "AC3D4F1672B89E5"
                cstrHash(9) = "FDB7C562A3984E1"
            End Sub
            Private Sub SetShowLic()
                cstrHash(0) = "73763F6567A345D"
                cstrHash(1) = "CB83451DFE72A69"
                cstrHash(2) = "E854361CDB729FA"
                cstrHash(3) = "9E4D27C685AF3B1"
                cstrHash(4) = "75CED3216F9B48A"
                cstrHash(5) = "7FA849CE5B61D23"
                cstrHash(6) = "19578C2ADB34FE6"
                cstrHash(7) = "964A31D78FCBE25"
                cstrHash(8) = "2F5ADC38791EB46"
                cstrHash(9) = "F897163A2B4ECD5"
            End Sub
            Private Sub SetShowReg()
                cstrHash(0) = "12DE562CD35D57A"
                cstrHash(1) = "3D92A7C14B65F8E"
                cstrHash(2) = "B894CD65F7AE312"
                cstrHash(3) = "B95C1D76FE8A423"
                cstrHash(4) = "3A7B5492EC6D18F"
                cstrHash(5) = "16834A9F2C7D5BE"
                cstrHash(6) = "82C74593EB16DAF"
                cstrHash(7) = "2EA6384F197DB5C"
                cstrHash(8) = "AC3D4F1672B89E5"
                cstrHash(9) = "FDB7C562A3984E1"
            End Sub
            Private Sub SetShowSer()
                cstrHash(0) = "83434AB34092FFF"
                cstrHash(1) = "3D92A7C14B65F8E"
                cstrHash(2) = "B894CD65F7AE312"
                cstrHash(3) = "B95C1D76FE8A423"
                cstrHash(4) = "3A7B5492EC6D18F"
                cstrHash(5) = "16834A9F2C7D5BE"
                cstrHash(6) = "82C74593EB16DAF"
                cstrHash(7) = "2EA6384F197DB5C"
                cstrHash(8) = "AC3D4F1672B89E5"
                cstrHash(9) = "FDB7C562A3984E1"
            End Sub
            ''' <summary>
            ''' The Stool routines load the same kind of rows through the named constants rather
            ''' than literals; the effect on cstrHash is the same.
            ''' </summary>
            Private Sub SetStoolLic()
                cstrHash(0) = HASH_STO_UNLOCK_LICENSED_0
                cstrHash(1) = HASH_STO_UNLOCK_LICENSED_1
                cstrHash(2) = HASH_STO_UNLOCK_LICENSED_2
                cstrHash(3) = HASH_STO_UNLOCK_LICENSED_3
                cstrHash(4) = HASH_STO_UNLOCK_LICENSED_4
                cstrHash(5) = HASH_STO_UNLOCK_LICENSED_5
                cstrHash(6) = HASH_STO_UNLOCK_LICENSED_6
                cstrHash(7) = HASH_STO_UNLOCK_LICENSED_7
                cstrHash(8) = HASH_STO_UNLOCK_LICENSED_8
                cstrHash(9) = HASH_STO_UNLOCK_LICENSED_9
            End Sub
            Private Sub SetStoolReg()
                cstrHash(0) = HASH_STO_UNLOCK_REGISTERED_0
                cstrHash(1) = HASH_STO_UNLOCK_REGISTERED_1
                cstrHash(2) = HASH_STO_UNLOCK_REGISTERED_2
                cstrHash(3) = HASH_STO_UNLOCK_REGISTERED_3
                cstrHash(4) = HASH_STO_UNLOCK_REGISTERED_4
                cstrHash(5) = HASH_STO_UNLOCK_REGISTERED_5
                cstrHash(6) = HASH_STO_UNLOCK_REGISTERED_6
                cstrHash(7) = HASH_STO_UNLOCK_REGISTERED_7
                cstrHash(8) = HASH_STO_UNLOCK_REGISTERED_8
                cstrHash(9) = HASH_STO_UNLOCK_REGISTERED_9
            End Sub
            Private Sub SetStoolSer()
                cstrHash(0) = HASH_STO_SER_0
                cstrHash(1) = HASH_STO_SER_1
                cstrHash(2) = HASH_STO_SER_2
                cstrHash(3) = HASH_STO_SER_3
                cstrHash(4) = HASH_STO_SER_4
                cstrHash(5) = HASH_STO_SER_5
                cstrHash(6) = HASH_STO_SER_6
                cstrHash(7) = HASH_STO_SER_7
                cstrHash(8) = HASH_STO_SER_8
                cstrHash(9) = HASH_STO_SER_9

            End Sub


            '##########################################################################################
            '                                 Product encryption
            '##########################################################################################
            ' Hashing code can be changed each time it's compiled
            ' to make it difficult to hack.

            Private _winser As String

            ''' <summary>
            ''' The serial supplied here is used only by ProductNumber. Unlock hashes whatever
            ''' serial it is given.
            ''' </summary>
            Public Sub New(winser As String)
                _winser = winser
            End Sub

            ''' <summary>
            ''' Loads the Ser seed row for the product, splits the Windows serial on "-" into four
            ''' groups, and hashes each group with its position 1 to 4. The result is four groups
            ''' joined by "-", each as long as the matching input group. A product value outside the
            ''' three cases loads no row, so the previous contents of cstrHash are used.
            ''' </summary>
            Default Public ReadOnly Property ProductNumber(ByVal product As eProduct, app As ApplicationServices.ApplicationBase) As String
                Get
                    Dim strSerNum As String = String.Empty
                    Dim iver As Integer

                    'get major version
                    iver = app.Info.Version.Major

                    ' set the correct version for the product
                    Select Case product
                        Case eProduct.stScene
                            SetSceneSer()
                        Case eProduct.stStool
                            SetStoolSer()
                        Case eProduct.stShow
                            SetShowSer()
                    End Select

                    ' unstring the serial number 
                    pudtSer = UnString(_winser)

                    ' Hash the function
                    ProductNumber = Hash_It(1, cstrHash(iver), pudtSer.p1) & "-" &
                                    Hash_It(2, cstrHash(iver), pudtSer.p2) & "-" &
                                    Hash_It(3, cstrHash(iver), pudtSer.p3) & "-" &
                                    Hash_It(4, cstrHash(iver), pudtSer.p4)
                End Get
            End Property

            ''' <summary>
            ''' Turns a product number into an unlock code by the same four-group hashing, using the
            ''' Registered or Licensed seed row. Only those two licence types load a row; for any
            ''' other type, cstrHash keeps whatever an earlier call left in it. LicenseCode and
            ''' RegistrationCode compare this result with the user's entry.
            ''' </summary>
            Public ReadOnly Property Unlock(ByVal iprodser As String, app As ApplicationServices.ApplicationBase, ByVal iprod As eProduct _
                                  , ByVal IType As eLicenseType) As String
                Get
                    Dim strSerNum As String = String.Empty
                    Dim iver As Integer

                    'get major version
                    iver = app.Info.Version.Major

                    ' set the correct version for the product
                    Select Case iprod
                        Case eProduct.stShow
                            If IType = eLicenseType.Registered Then SetShowReg()
                            If IType = eLicenseType.Licensed Then SetShowLic()
                        Case eProduct.stScene
                            If IType = eLicenseType.Registered Then SetSceneReg()
                            If IType = eLicenseType.Licensed Then SetSceneLic()
                        Case eProduct.stStool
                            If IType = eLicenseType.Registered Then SetStoolReg()
                            If IType = eLicenseType.Licensed Then SetStoolLic()
                    End Select

                    ' unstring the serial number 
                    pudtSer = UnString(iprodser)

                    ' Hash the function
                    Unlock = Hash_It(1, cstrHash(iver), pudtSer.p1) & "-" &
                             Hash_It(2, cstrHash(iver), pudtSer.p2) & "-" &
                             Hash_It(3, cstrHash(iver), pudtSer.p3) & "-" &
                             Hash_It(4, cstrHash(iver), pudtSer.p4)
                End Get
            End Property

            ''' <summary>
            ''' Produces one output hex digit per input digit: (seed digit minus input digit) mod
            ''' 16. The seed digit is taken from hash_str at position i + part, so each group reads
            ''' the seed starting one place further along. With seed digit C and input 5 the result
            ''' is 7; with seed 3 and input E it is 16 - (14 - 3) = 5; equal digits give 0. The seed
            ''' strings are 15 characters long, so part plus group length must stay within 15.
            ''' </summary>
            Private Function Hash_It(ByRef part As Integer, ByRef hash_str As String, ByRef portion As String) _
                      As String
                Dim strHash As String = String.Empty
                Dim sb As New Text.StringBuilder
                Dim c1 As Integer
                Dim p1 As Integer
                Dim i As Integer

                ' A group of any length works, and the output always has the same length as the
                ' input group.
                For i = 1 To portion.Length
                    c1 = Hex2Dec(Mid(hash_str, i + part, 1))
                    p1 = Hex2Dec(Mid(portion, i, 1))
                    Select Case p1
                        Case Is < c1
                            sb.Append((c1 - p1).ToString("X"))
                        Case c1
                            sb.Append("0")
                        Case Is > c1
                            ' This branch wraps a negative difference back into 0 to F, which
                            ' keeps every output a single hex digit.
                            sb.Append((&H10 - (p1 - c1)).ToString("X"))
                    End Select
                Next i

                Return sb.ToString()

            End Function

            ''' <summary>
            ''' Parses up to eight hex digits into an Integer; more than eight returns -1. Hash_It
            ''' only ever passes one character, which takes the plain loop below.
            ''' </summary>
            Private Function Hex2Dec(ByVal hexLong As String) As Integer
                Dim hexDig As Integer = 0

                If hexLong.Length > 8 Then
                    Hex2Dec = -1
                Else
                    Hex2Dec = 0
                    ' For exactly eight digits, the top bit of the first digit is cleared with Xor
                    ' 8 so that the sum fits in a positive Integer. "FFFFFFFF" becomes "7FFFFFFF",
                    ' which is 2147483647, and "80000000" becomes 0.
                    If hexLong.Length = 8 Then
                        hexDig = HexDigit2Dec(hexLong.Substring(0, 1)) Xor &H8
                        hexLong = hexDig.ToString("X") & hexLong.Substring(1)
                    End If

                    ' Reversing the string puts the least significant digit first, so loop index i
                    ' matches the power of 16. "1A" reverses to "A1", giving 10 * 1 + 1 * 16 = 26.
                    Dim r() As Char = hexLong.ToCharArray
                    Array.Reverse(r)
                    hexLong = New String(r)

                    For i As Integer = 0 To hexLong.Length - 1
                        hexDig = HexDigit2Dec(Mid(hexLong, i + 1, 1))
                        Hex2Dec += CInt(hexDig * System.Math.Pow(&H10, i))
                    Next
                End If
            End Function

            ''' <summary>
            ''' Only the first character of the input is used. Any non-hex character counts as 0, so
            ''' a stray letter in a serial group hashes as if it were the digit 0.
            ''' </summary>
            Private Function HexDigit2Dec(ByVal hexDigit As String) As Integer
                ' ******************************************************
                ' Purpose:
                '   This function takes a hexDigit, which can be either
                '   upper or lower case and then returns the decimal
                '   value for that digit.
                '
                ' Inputs:  1 Hex Digit (base 16) between 0 toc F.
                '
                ' Outputs:  The value as a base 10 integer, which should
                '           beetween 0 and 15.
                ' ******************************************************
                Dim i As Integer
                hexDigit = Left(hexDigit.ToUpper, 1)

                ' make sure the digit passed in is a hex value.  
                '  If not, return 0
                If Not IsHexDigit(hexDigit) Then hexDigit = "0"

                ' Digits sort below "A", so they subtract the code of "0". Letters subtract the
                ' code of "A" less ten, so "F" gives 70 - 55 = 15.
                Dim ch As Char = hexDigit(0)
                If ch < "A"c Then
                    i = AscW("0"c)
                Else
                    i = AscW("A"c) - &HA
                End If
                HexDigit2Dec = AscW(ch) - i
            End Function

            ''' <summary>
            ''' Looks the character up in the digit list while ignoring case. Callers pass a single
            ''' character, so a match means a valid hex digit.
            ''' </summary>
            Private Function IsHexDigit(ByVal hexDigit As String) As Boolean
                ' ******************************************************
                ' Purpose:
                '   This function takes one digit in base 16 (0-9, A-F)
                '   and returns True if it is a hex digit.
                '
                ' Inputs:  1 string in base 16.
                '
                ' Outputs:  True if s is a hex digit, False otherwise.
                ' ******************************************************
                IsHexDigit = "0123456789ABCDEF".IndexOf(hexDigit.ToUpper, StringComparison.CurrentCultureIgnoreCase) _
                          >= 0
            End Function

            ' ******************************************************
            '   SerCode Structure - serial number structure
            '        AA-bb-CC-DD
            '   Where:  AA - version number
            '           bb - Portion 1 of the Win 8 serial number
            '           CC - Portion 2 of the Win 8 serial number
            '           DD - Portion 3 of the Win 8 serial number
            ' ******************************************************
            Public Structure SerCode
                ''' <summary>
                ''' One dash-separated group of a serial or product number. The fields are
                ''' positional: p1 is hashed with part 1, and so on through p4.
                ''' </summary>
                Dim p1 As String
                Dim p2 As String
                Dim p3 As String
                Dim p4 As String

                ''' <summary>
                ''' Starts all four parts as empty strings rather than Nothing, so a fresh value can
                ''' be hashed or concatenated without null checks.
                ''' </summary>
                Public Shared Function CreateInstance() As SerCode
                    Return New SerCode With {.p1 = String.Empty, .p2 = String.Empty, .p3 = String.Empty, .p4 = String.Empty}
                End Function
            End Structure

            ''' <summary>
            ''' Splits on "-" and keeps the first four groups, so "1A-2B-3C-4D" gives p1 "1A"
            ''' through p4 "4D". Extra groups are ignored. Fewer than four groups make the array
            ''' index throw, so every serial and product number must contain at least three dashes.
            ''' </summary>
            Private Function UnString(ByRef SerNum As String) _
                      As SerCode

                ' ******************************************************
                ' Purpose: 
                '   This function takes the complete serial number, including
                '   version number, and splits it up into it's individual
                '   parts based on the SerCode structure defined above.
                '
                ' Inputs: A string containing the complete serial number, including
                '         version number, in the form "AA-bb-CC-DD"
                '
                ' Outputs: a SerCode structure, containing that serial number
                ' ******************************************************
                Dim strArray() As String

                UnString = SerCode.CreateInstance()
                strArray = SerNum.Split("-"c)
                UnString.p1 = strArray(0)
                UnString.p2 = strArray(1)
                UnString.p3 = strArray(2)
                UnString.p4 = strArray(3)
            End Function
        End Class

        ''' <summary>
        ''' Posts the subscriber's email with OS version, app version, Windows serial and product
        ''' number as URL-encoded form fields to the subscribe endpoint. It returns True only for a
        ''' success status. Any failure, whether a network error, a timeout or an HTTP error status,
        ''' clears this object's message stack, records three info messages and returns False, so no
        ''' exception reaches the caller.
        ''' </summary>
        Public Async Function RegisterEmailOnlineAsync(email As String) As Task(Of Boolean)
            Try
                Dim osver As String = Environment.OSVersion.ToString()
                Dim appver As String = _app.Info.Version.ToString()
                Dim winserial As String = _winser
                Dim licensekey As String = ProductNumber

                Using client As New System.Net.Http.HttpClient()
                    ' A five-second limit keeps a slow or unreachable server from holding
                    ' registration open; when the limit is exceeded, the request fails into the
                    ' catch block.
                    client.Timeout = TimeSpan.FromSeconds(5)

                    Dim valuesRegister As New Dictionary(Of String, String) From {
                        {"subscriber_email", email},
                        {"source", "app_registration"},
                        {"os_version", osver},
                        {"windows_serial", winserial},
                        {"app_version", appver},
                        {"license_key", licensekey}
                    }

                    Dim content As New System.Net.Http.FormUrlEncodedContent(valuesRegister)

                    Using response = Await client.PostAsync(MUSICSHOWSUBSCRIBE, content)
                        ' throws on HTTP errors (404, 500) so the catch block reports them
                        response.EnsureSuccessStatusCode()
                        Return True
                    End Using
                End Using
            Catch ex As Exception
                ' The stack is flushed first so that only this failure's messages remain for the
                ' caller to show.
                FlushStack()
                Push($"Network Error during registration: {ex.Message}", lorvitroMessage.eSeverity.msInfo)
                Push($"Target URL attempted: '{MUSICSHOWSUBSCRIBE}'", lorvitroMessage.eSeverity.msInfo)
                Push($"Stack Trace: {ex.StackTrace}", lorvitroMessage.eSeverity.msInfo)
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Parses either plain seconds or a single "minutes:seconds" pair into seconds. "1:30" gives 90
    ''' and "2.5" gives 2.5. "1:2:3" has three parts and returns False, and text that fails to parse
    ''' returns False.
    ''' </summary>
    Public Overloads Shared Function ShowSeconds(ByVal input As String, ByRef seconds As Double) As Boolean
        ' Validate input
        input = input.Trim()
        If String.IsNullOrEmpty(input) Then Return False

        ' If input contains a colon, treat it as minutes:seconds
        If input.Contains(":"c) Then
            Dim parts As String() = input.Split(":"c)
            Dim min, sec As Double
            ' Both halves must parse, and the minutes may be fractional, so "1.5:0" gives 90
            ' seconds.
            If parts.Length = 2 AndAlso Double.TryParse(parts(0), min) AndAlso Double.TryParse(parts(1), sec) Then
                seconds = (min * 60) + sec
                Return True
            Else
                Return False
            End If
        Else
            ' If no colon, treat input as seconds
            Return Double.TryParse(input, seconds)
        End If
    End Function
    ''' <summary>
    ''' Opens a local HTML help file in the default browser, optionally at an anchor. A missing file
    ''' or a failed launch is reported in a warning box rather than thrown.
    ''' </summary>
    Public Shared Sub ShowHelp(Optional section As String = "", Optional document As String = "")
        ' 1. Set default document if not provided
        If document Is Nothing OrElse document = String.Empty Then
            ' Nothing or an empty value falls back to the user manual path.
            document = MUSICSHOWUSERMANUAL
        End If

        Try
            ' 2. Validate the local file exists
            If Not File.Exists(document) Then
                Throw New FileNotFoundException("The help documentation file could not be found.", document)
            End If

            ' 3. Build the file URI
            Dim baseUri As New Uri("file:///" & document.Replace("\", "/"))
            ' Backslashes are turned into forward slashes and the string is parsed as a file URI;
            ' AbsoluteUri then escapes spaces, so "Music Show" appears as "Music%20Show".
            Dim finalUrl As String = baseUri.AbsoluteUri

            ' 4. Apply anchor/section if provided
            If Not String.IsNullOrWhiteSpace(section) Then
                ' A leading "#" is stripped so that "#dmx setup" and "dmx setup" both become
                ' "#dmx%20setup".
                section = section.TrimStart("#"c)
                finalUrl &= "#" & Uri.EscapeDataString(section)
            End If

            ' 5. Open in the default browser
            Dim browser As String = WinEnviron.GetDefaultBrowserPath()
            ' Calling the browser executable directly keeps the anchor. When the helper gives back
            ' "cmd.exe", the URL is instead opened with start, whose first quoted argument is the
            ' window title; the empty "" keeps the quoted URL from being taken as that title.
            If browser <> "cmd.exe" Then
                Process.Start(browser, $"""{finalUrl}""")
            Else
                Process.Start(New ProcessStartInfo() With {
                .FileName = "cmd.exe",
                .Arguments = $"/c start """" ""{finalUrl}""",
                .CreateNoWindow = True,
                .UseShellExecute = False
            })
            End If

        Catch ex As Exception
            ' Provide user feedback if the file is missing or corrupt
            MessageBox.Show($"Unable to open offline help. Error: {ex.Message}",
                        "Help System Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Formats seconds as "m:ss.ss", rounded to the nearest quarter second. A negative input
    ''' returns False and leaves formattedTime unchanged.
    ''' </summary>
    Public Shared Function ShowTime(input As Decimal, ByRef formattedTime As String) As Boolean
        If input < 0 Then Return False ' No time should be printed for negative values
        Try
            ' Multiplying by 4, rounding and dividing by 4 snaps to quarter seconds, with halves
            ' rounded away from zero. 75.13 becomes 300.52, rounds to 301, and gives 75.25.
            Dim input15s As Decimal = Math.Round(input * 4, MidpointRounding.AwayFromZero) / 4
            ' Whole minutes come from truncation, so 75.25 gives 1 minute and leaves 15.25
            ' seconds.
            Dim minutes As Integer = CInt(Math.Truncate(input15s / 60))
            Dim seconds As Decimal = input15s - (minutes * 60)

            ' The seconds are padded to two integer digits, so 5 seconds shows as "0:05.00" and
            ' 75.25 shows as "1:15.25".
            formattedTime = $"{minutes}:{seconds:00.00}"
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports the main folder paths for diagnostics. The stack is tagged with this class as its
    ''' source and starts with a major separator.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim nstack As New lorvitroStack With {.Source = "clsMusicShow"}

            nstack.PushSep("clsMusicShow", lorvitroStack.eSepType.maj)
            nstack.PushStatus("musicshow", MUSICSHOW, 21)
            nstack.PushStatus("musicshow av", MUSICSHOWAV, 21)
            nstack.PushStatus("musicshow sheet", MUSICSHOWSHEETMUSIC, 21)
            nstack.PushStatus("musicshow devices", MUSICSHOWDEVICES, 21)
            nstack.PushStatus("dmx master", MUSICSHOWDMXMASTER, 21)
            nstack.PushStatus("musicshow scenes", MUSICSHOWSCENES, 21)
            nstack.PushStatus("musicshow scene lists", MUSICSHOWSCENELISTS, 21)
            nstack.PushStatus("musicshow setlists", MUSICSHOWSETLISTS, 21)
            nstack.PushStatus("musicshow songs", MUSICSHOWSONGS, 21)

            Return nstack
        End Get
    End Property

    ''' <summary>
    ''' The three folder helpers forward unchanged to modHelpers, so their behaviour is defined
    ''' there.
    ''' </summary>
    Public Function filepart(ByVal value As String, Optional nameonly As Boolean = False) As String
        Return modHelpers.filepart(value, nameonly)
    End Function

    Public Function foldernodes(ByVal path As String) As Integer
        Return modHelpers.foldernodes(path)
    End Function

    Public Function folderpart(ByVal value As String _
                               , Optional ByVal parent As Integer = 1) As String
        Return modHelpers.folderpart(value, parent)
    End Function


    ''' <summary>
    ''' Both save wrappers pass the list, target and append flag to modHelpers.SaveAsFile and differ
    ''' only in the save type.
    ''' </summary>
    Public Overloads Shared Sub SaveAsCSV(ByVal csv As List(Of String), ByVal ifile As String, Optional append As Boolean = False)
        modHelpers.SaveAsFile(modHelpers.eSaveType.CSV, csv, ifile, append)
    End Sub

    Public Overloads Shared Sub SaveAsTXT(ByVal txt As List(Of String), ByVal ifile As String, Optional append As Boolean = False)
        modHelpers.SaveAsFile(modHelpers.eSaveType.TXT, txt, ifile, append)
    End Sub

    Public Function SelectFile(dir As String, filter As String, title As String) As String
        Return modHelpers.SelectFile(dir, filter, title)
    End Function


    ''' <summary>
    ''' Builds the same path list as ChildStatus, but headed by an info line instead of a separator
    ''' and with no source tag. The result is returned through the function's name.
    ''' </summary>
    Public Overloads Shared Function PathStatus() As lorvitroStack

        PathStatus = New lorvitroStack

        PathStatus.Push("< < Paths > >", lorvitroMessage.eSeverity.msInfo)
        PathStatus.PushStatus("musicshow", MUSICSHOW, 21)
        PathStatus.PushStatus("musicshow av", MUSICSHOWAV, 21)
        PathStatus.PushStatus("musicshow sheet", MUSICSHOWSHEETMUSIC, 21)
        PathStatus.PushStatus("musicshow devices", MUSICSHOWDEVICES, 21)
        PathStatus.PushStatus("dmx master", MUSICSHOWDMXMASTER, 21)
        PathStatus.PushStatus("musicshow scenes", MUSICSHOWSCENES, 21)
        PathStatus.PushStatus("musicshow scene lists", MUSICSHOWSCENELISTS, 21)
        PathStatus.PushStatus("musicshow setlists", MUSICSHOWSETLISTS, 21)
        PathStatus.PushStatus("musicshow songs", MUSICSHOWSONGS, 21)

    End Function

    Public Shared Sub UnZip(ByVal zipfile As String, ByVal targetpath As String)

        ' ExtractToDirectory creates the target folder if needed and throws if a file being
        ' extracted already exists there.
        System.IO.Compression.ZipFile.ExtractToDirectory(zipfile, targetpath)

    End Sub

    ''' <summary>
    ''' Checks a typed number, shows a message box for any problem, and returns whether it passed. A
    ''' parse failure or a fractional value for an integer type is reported at once. Range and
    ''' increment problems are collected and shown together in one box.
    ''' </summary>
    Public Overloads Shared Function ValidNumber(ByVal value As String, ntype As Type _
                                        , Optional minrange As Double = Double.MinValue _
                                        , Optional maxrange As Double = Double.MaxValue _
                                        , Optional incr As Double = 0) As Boolean

        Dim errstr As String = String.Empty
        Dim dblvalue As Double
        Dim decvalue As Decimal
        Dim decincr As Decimal
        Dim decrem As Decimal

        ' Check if the value is convertible to a double
        If Not Double.TryParse(value, dblvalue) Then
            errstr = $"'{value}' is not a valid number." & " please try again"
            MessageBox.Show(errstr, "MusicShow", MessageBoxButtons.OK)
            Return False
        End If

        ' Check if the value is an integer if the type requires it
        If (ntype Is GetType(Integer) OrElse ntype Is GetType(Long) OrElse ntype Is GetType(Short)) AndAlso dblvalue <> Math.Truncate(dblvalue) Then
            ' Only Integer, Long and Short demand a whole number, so "2.5" fails for those types
            ' but passes for Double or Decimal.
            errstr = $"'{value}' is not a valid number." & " please try again"
            MessageBox.Show(errstr, "MusicShow", MessageBoxButtons.OK)
            Return False
        End If

        ' verify in range
        If dblvalue < minrange Then
            ' A value can fail both range checks only if minrange is above maxrange; each failure
            ' adds its own line.
            errstr += $"'{value}' is below the minimum of {minrange.ToString}." & " please try again" & vbCrLf
        End If

        ' verify in range
        If dblvalue > maxrange Then
            errstr += $"'{value}' is above the maximum of {maxrange.ToString}." & " please try again" & vbCrLf
        End If

        ' verify increment use decimals to keep remainder uniform
        If incr > 0 Then
            Try
                ' The remainder is taken in Decimal so that decimal steps divide evenly. "2.5"
                ' with step 0.5 leaves 0 and passes, while "2.3" leaves 0.3 and fails.
                decvalue = dblvalue
                decincr = incr
                decrem = decvalue Mod decincr
                If Not decrem = 0 Then
                    errstr += $"'{value}' is not a valid increment of {incr.ToString}." & " please try again" & vbCrLf
                End If
            Catch
                ' Converting a Double too large for Decimal throws, and that failure is reported
                ' here as an unknown error.
                errstr += $"'{value}' unknown error for {incr.ToString}." & " please try again" & vbCrLf

            End Try

        End If

        If errstr = String.Empty Then
            Return True
        Else
            MessageBox.Show(errstr, "MusicShow", MessageBoxButtons.OK)
            Return False
        End If
    End Function

    ' Inner class for LoadingTask
    Public Class LoadingTask

        ''' <summary>
        ''' A borderless-style progress window with a message and a marquee bar; the bar only
        ''' animates, so it shows activity rather than progress.
        ''' </summary>
        Private Class frmLoading
            Inherits Form

            Public Sub New(msg As String)
                Size = New Size(300, 80)
                FormBorderStyle = FormBorderStyle.FixedDialog
                ControlBox = False
                ShowInTaskbar = False
                Text = ""

                Dim bar As New ProgressBar With {.Style = ProgressBarStyle.Marquee, .MarqueeAnimationSpeed = 30, .Dock = DockStyle.Bottom, .Height = 15}
                Dim lbl As New Label With {.Text = msg, .TextAlign = ContentAlignment.MiddleCenter, .Dock = DockStyle.Fill}
                ' The label is added before the bar. Docking then places the bottom bar first and
                ' lets the Fill label take the space that remains above it.
                Controls.Add(lbl)
                Controls.Add(bar)
            End Sub
        End Class

        ''' <summary>
        ''' Shows the loading window over the parent, disables the parent, and runs the work on a
        ''' thread-pool thread. The Finally re-enables the parent and closes the window even when
        ''' the work throws; the exception still reaches the awaiting caller. Because the work runs
        ''' off the UI thread, it must not touch controls directly.
        ''' </summary>
        Public Shared Async Function Run(parent As Form, message As String, work As Action) As Task
            Using frm As New frmLoading(message)
                frm.StartPosition = FormStartPosition.Manual
                ' Centres the window on the parent with integer division. A parent at X 100 and
                ' width 800, with the 300-wide window, gives X = 100 + 250 = 350.
                frm.Location = New Point(parent.Location.X + (parent.Width - frm.Width) \ 2, parent.Location.Y + (parent.Height - frm.Height) \ 2)
                ' Show with an owner keeps the window above the parent without blocking, so the UI
                ' thread stays free while the work runs.
                frm.Show(parent)
                parent.Enabled = False
                Try
                    ' Await the task to ensure modal blocking until work is done
                    Await Task.Run(work)
                Finally
                    parent.Enabled = True
                    frm.Close()
                End Try
            End Using
        End Function

    End Class

End Class
