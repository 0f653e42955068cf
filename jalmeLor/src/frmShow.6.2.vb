' Velo_Manage checks the update feed at clsMusicShow.MUSICSHOWUPDATEURL through Velopack's
' UpdateManager, then leads the user through a chain of dialogs: report that the app is up to
' date, or offer a download followed by an immediate restart to apply it. The caption and wait
' cursor signal work in progress and are reset on every exit path, including both error handlers.
' The enums below are nested in the same partial form class and fix explicit integer values for
' each member.
Imports System.Drawing.Text
Imports System.Windows.Forms.VisualStyles
Imports lorvitroUC.clsWinPad
Imports System.Drawing.Imaging
Imports lorvitroUC.clsArtHelper
Imports System.Drawing.Drawing2D
Imports lorvitroUC
Imports ixdevio.lorvitroMessage
Imports ixdevio
Imports ixdevio.clsSequence
Imports System.Net.Mail
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.Json
Imports Velopack
Imports Velopack.Sources
Imports Velopack.Exceptions
Partial Public Class frmShow
    Inherits System.Windows.Forms.Form

#Region "Velo Pack Updates"

    ''' <summary>
    ''' Declared Async Sub so the UI thread stays responsive during the awaits; callers cannot await
    ''' it, so every failure is caught and reported here instead.
    ''' </summary>
    Private Async Sub Velo_Manage()
        ' 1. Initialize the update source and manager

        Dim Thisurl As String = clsMusicShow.MUSICSHOWUPDATEURL
        ' If using a GitHub repository, use the GithubSource class
        ' If using a custom URL/S3 bucket, use the SimpleFileSource class
        Dim mgr As UpdateManager = Nothing

        logit("checking for sw updates", eSeverity.Info, False)

        ' T is the caption written back on every exit; the caption in place before the check is
        ' not saved, so the form always ends up titled "Music Show".
        Dim T As String
        T = "Music Show"
        Me.Text = "Checking for software updates..."
        Me.UseWaitCursor = True
        Try
            ' Construction sits in its own Try and returns on failure, because mgr would otherwise
            ' still be Nothing at the IsInstalled check below.
            mgr = New UpdateManager(Thisurl, Nothing, Nothing)
        Catch ex As Exception
            Me.UseWaitCursor = False
            Me.Text = T
            MessageBox.Show(Me, $"Failed to initialize update manager: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        Dim strCurrent As String = ""
        ' Get current version from Velopack if installed and set output to string else set a default value
        If mgr.IsInstalled AndAlso mgr.CurrentVersion IsNot Nothing Then
            strCurrent = mgr.CurrentVersion.ToString()
        Else
            strCurrent = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & " (Debug/Not Installed)"
        End If

        Try
            ' 2. Check for application updates
            Dim newVersion = Await mgr.CheckForUpdatesAsync()
            ' Cursor and caption are reset right after the check, before any dialog appears, so no
            ' message box is shown under the wait cursor.
            Me.UseWaitCursor = False
            Me.Text = T

            ' 3. Prompt the user if an update is found
            If newVersion Is Nothing Then
                MessageBox.Show(Me, "Your application is fully up to date!" & vbCrLf & vbCrLf &
                            $"Current Version: {strCurrent}", "Up to Date", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' The version shown comes from the full release package that the update targets.
                Dim newVer As String = newVersion.TargetFullRelease.Version.ToString()

                Dim result = MessageBox.Show(Me, "A new software update is available!" & vbCrLf & vbCrLf &
                                         $"Current Version: {strCurrent}" & vbCrLf &
                                         $"New Version: {newVer}" & vbCrLf & vbCrLf &
                                         "Would you like to download and install this update?", "Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If result = DialogResult.Yes Then
                    logit("Starting background download of software update...", eSeverity.Info, False)
                    Me.UseWaitCursor = True

                    ' 4. Download the update, passing a progress handler
                    Await mgr.DownloadUpdatesAsync(newVersion, AddressOf Updateprogress, Nothing)

                    Me.UseWaitCursor = False
                    Me.Text = T

                    ' 5. Prompt to apply the update
                    Dim applyResult = MessageBox.Show(Me, "Download complete! Would you like to restart the application now to apply the update?", "Apply Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If applyResult = DialogResult.Yes Then
                        ' Velopack exits the running process here to apply the package and
                        ' relaunch, so no code after this call runs on this path.
                        mgr.ApplyUpdatesAndRestart(newVersion.TargetFullRelease, Nothing)
                    Else
                        MessageBox.Show(Me, "The update has been downloaded and will be automatically applied the next time you open the application.", "Update Postponed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If
        Catch ex As NotInstalledException
            Me.UseWaitCursor = False
            Me.Text = T
            MessageBox.Show(Me, "This application is currently in development mode." & vbCrLf & vbCrLf &
                           $"Local Assembly Version: {strCurrent}", "Development Mode", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            Me.UseWaitCursor = False
            Me.Text = T
            MessageBox.Show(Me, "An error occurred while checking for updates. Please verify your internet connection." & vbCrLf & vbCrLf & "Error: " & ex.Message, "Network Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Members get explicit values from 0 upward, so integers cast to this type keep their meaning
    ''' even if members are reordered.
    ''' </summary>
    Private Enum eActive As Integer
        eScene = 0
        eScenes = 1
        eSong = 2
        eSet = 3
    End Enum

    ''' <summary>
    ''' dtNone = 0 is also the value an unassigned field of this type holds.
    ''' </summary>
    Private Enum eListDelayType As Integer
        dtNone = 0
        dtPlay = 1
        dtNext = 2
    End Enum

    ''' <summary>
    ''' Public, unlike the two enums above, so it can appear in members visible outside the form.
    ''' </summary>
    Public Enum eSongCommand As Integer
        scLoad = 0
        scPlay = 1
        scRestart = 2
        scResume = 3
        scStop = 4
        scHide = 5
        scTick = 6
        scClick = 7
    End Enum

    ''' <summary>
    ''' Values run 0 to 45 without gaps; members sharing a suffix sit in adjacent blocks, e.g. the
    ''' Helios block spans 40 to 45 and alone has an stm member.
    ''' </summary>
    Public Enum eSupportType As Integer
        stNone = 0
        stValidate = 1
        stcLog = 2
        stsLog = 3
        stpLog = 4
        strLog = 5
        stcAV = 6
        stsAV = 7
        stpAV = 8
        strAV = 9
        steAV = 10
        stcCountDown = 11
        stsCountDown = 12
        stpCountDown = 13
        strCountDown = 14
        steCountDown = 15
        stcSwitch = 16
        stsSwitch = 17
        stpSwitch = 18
        strSwitch = 19
        steSwitch = 20
        stcShow = 21
        stsShow = 22
        stpShow = 23
        strShow = 24
        stcSheet = 25
        stsSheet = 26
        stpSheet = 27
        strSheet = 28
        steSheet = 29
        stcChord = 30
        stsChord = 31
        stpChord = 32
        strChord = 33
        steChord = 34
        stcDMX = 35
        stsDMX = 36
        stpDMX = 37
        strDMX = 38
        steDMX = 39
        stcHelios = 40
        stsHelios = 41
        stpHelios = 42
        strHelios = 43
        stmHelios = 44
        steHelios = 45
    End Enum

End Class
