' Runs application startup and holds the module-level state that the forms share. Main prepares
' Velopack, TLS and visual styles, builds the Product from saved settings and writes back any
' settings it changed. In dev mode it first asks which form to launch. Then it passes the license
' gate result to a Select that decides whether frmShow runs or the process ends. InitDMXRepository
' chooses a DMX configuration, first the saved one and then the built-in default.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text.Json
Imports ixdevio
Imports Velopack

Module modMain
    ''' <summary>
    ''' Shared state read by other code; product is assigned in Main before any form is shown, and
    ''' DMXRepository is set by InitDMXRepository.
    ''' </summary>
    Public product As clsMusicShow.Product
    Public DeviceCue As ShowCue
    Public ShowRepository As ShowRepository
    Public DMXRepository As DMXRepository

    ''' <summary>
    ''' Delegate for logging callback 
    ''' </summary>
    ''' <param name="message">string log message</param>
    Public Delegate Sub LogCallback(message As String, severity As lorvitroMessages.lorvitroMessage.eSeverity)

    <STAThread>
    Public Sub Main()
        ' Runs first, before settings or UI are touched, so Velopack's startup handling comes
        ' ahead of all other work.
        VelopackApp.Build().Run()

        ' Process-wide setting, applied before any form can open a network connection.
        ServicePointManager.SecurityProtocol =  ' enforce tls 1.2/1.3 only
            SecurityProtocolType.Tls13 Or SecurityProtocolType.Tls12

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        ' Initialize application
        product = New clsMusicShow.Product(My.Application, My.Settings.UserLicenseCode, My.Settings.TrialStartDate, My.Settings.FirstRun, "")
        ' Settings are saved only when Product reports a change, e.g. when it records a trial
        ' start date on first run.
        If product.SettingsModified Then
            My.Settings.FirstRun = product.IsFirstRun
            My.Settings.TrialStartDate = product.TrialStartDate
            My.Settings.Save()
        End If

        If clsMusicShow.Product.IsDevMode Then
            ' rtNone ends the session; Support and Manage run their own form and return without
            ' passing the license gate; only rtShow goes on to the gate below.
            Select Case PromptRunType()
                Case eRunType.rtNone
                    Return
                Case eRunType.rtShow
                    ' apply the dev license
                    product.PromptAndApplyDevLicense()
                Case eRunType.rtSupport
                    Application.Run(New frmSupport())
                    Return
                Case eRunType.rtManage
                    Application.Run(New frmManage())
                    Return
            End Select
        End If

        ' In dev mode only the rtShow choice reaches this point, so this shows the license state
        ' after the dev license was applied.
        If clsMusicShow.Product.IsDevMode Then
            MessageBox.Show(
                "Running in Development Mode" & vbCrLf &
                $"state     : {product.LicenseType}." & vbCrLf &
                $"reglicense: {product.RegistrationCode}" & vbCrLf &
                $"prolicense: {product.ProCode}",
                "Development Mode",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
        End If

        ' check license gate
        Select Case product.CheckLicenseGate()

            ' Only Allowed starts frmShow directly; any gate result not listed leaves the Select,
            ' and Main returns, which ends the application.
            Case clsMusicShow.Product.eGateResult.Allowed
                Application.Run(New frmShow())

            Case clsMusicShow.Product.eGateResult.TrialExpired
                Dim result = MessageBox.Show(
                    "Your 30-day trial period has ended." & vbCrLf & vbCrLf &
                    "Would you like to enter a license key now?",
                    "Trial Expired",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Information)

                ' If the user declines, or the license is still invalid after the license dialog,
                ' Main returns and the process exits.
                If result = DialogResult.Yes Then
                    Using frm = New frmLicense()
                        frm.ShowDialog()
                    End Using

                    If product.IsValid Then
                        Application.Run(New frmShow())
                    End If
                    ' else fall through to exit
                End If

            ' Sunset shows an error and ends the session; no way to continue is offered.
            Case clsMusicShow.Product.eGateResult.Sunset
                MessageBox.Show(
                    $"This version of {My.Application.Info.ProductName} is no longer supported." & vbCrLf & vbCrLf &
                    "Please update to the latest version to continue.",
                    "Version Expired",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
        End Select
    End Sub
    Private Enum eRunType
        rtNone = 0
        rtShow = 1
        rtSupport = 2
        rtManage = 3
    End Enum
    Private Function PromptRunType() As eRunType
        Dim options = New String() {
            "Show (frmShow)",
            "Support (frmSupport)",
            "Keygen / Manage (frmManage)"
        }
        ' Choices are numbered from 1, matching the cases below, with 1 (Show) as the default; any
        ' value outside 1 to 3 becomes rtNone.
        Dim Selected = ixdeVio.modHelpers.PromptForChoice("Select which mode to launch for this session:", "Launcher", options, 1, Nothing)
        Select Case Selected
            Case 1 : Return eRunType.rtShow
            Case 2 : Return eRunType.rtSupport
            Case 3 : Return eRunType.rtManage
            Case Else
                Return eRunType.rtNone
        End Select
    End Function
    Private Function CheckLicenseGate() As Boolean
        Select Case product.LicenseType
            Case clsMusicShow.Product.eLicenseType.Unsupported
                MessageBox.Show(
                    $"This version of {My.Application.Info.ProductName} is no longer supported." & vbCrLf & vbCrLf &
                    "Please update to the latest version to continue.",
                    "Version Expired",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
                Return False

            Case clsMusicShow.Product.eLicenseType.Trial
                Dim result = MessageBox.Show(
                    "Your 30-day trial period has ended." & vbCrLf & vbCrLf &
                    "Would you like to enter a license key now?",
                    "Trial Expired",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Information)

                If result = DialogResult.Yes Then
                    Using frm = New frmLicense()
                        frm.ShowDialog()
                    End Using

                    If product.IsValid Then Return True
                    ' else fall through to exit
                End If
                Return False

            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Requires ShowRepository.Current to be set. The saved name is used only if it is non-empty
    ''' and that entry exists. Otherwise it falls back to MUSICSHOWDMXCONFIG. If neither exists,
    ''' DMXRepository keeps its previous value. log may be Nothing, and then nothing is reported.
    ''' </summary>
    Public Sub InitDMXRepository(log As LogCallback)
        If My.Settings.DMXConfig <> "" Then
            If ShowRepository.Current.ExistsDMXConfigEntry(My.Settings.DMXConfig) Then
                DMXRepository = New DMXRepository(ShowRepository.Current.GetDMXConfigEntry(My.Settings.DMXConfig))
                Return
            End If
        End If

        ' Warns before trying the default, so the switch away from the saved name is visible in
        ' the log.
        If log IsNot Nothing Then log($"no dmxconfig file in settings, loading {ShowRepository.MUSICSHOWDMXCONFIG}", lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        If ShowRepository.Current.ExistsDMXConfigEntry(ShowRepository.MUSICSHOWDMXCONFIG) Then
            DMXRepository = New DMXRepository(ShowRepository.Current.GetDMXConfigEntry(ShowRepository.MUSICSHOWDMXCONFIG))
        Else
            If log IsNot Nothing Then log("no dmxconfig file in settings, and no default config found", lorvitroMessages.lorvitroMessage.eSeverity.msError)
        End If
    End Sub
End Module
