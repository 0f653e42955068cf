' Keeps the local show-content workspace in step with a remote manifest. Content_ManageAsync
' fetches a JSON manifest (five-second timeout), reads its latest zip name and date stamp, and
' compares that stamp with the version Content_Current parses from the newest local content_*.zip.
' Depending on the result it reports that content is current, opens a download form, or, when
' offline with no workspace, asks the user for a zip that ExecuteOfflineSetup installs.
' IsWorkspaceInstalled decides whether this is a first run, which changes how each failure is
' handled. Every step is logged through Logit, and PromptForOfflineSetup moves itself onto the
' form's UI thread before showing any dialog.
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Text.Json
Imports ixdevio

Public Class clsContentManager
    Inherits ixdevio.lorvitroBase

    ''' <summary>
    ''' Each read takes the base StatusMessages result and calls StoreSep on it with
    ''' "ContentManager" before returning it.
    ''' </summary>
    Public ReadOnly Property Status As ixdevio.lorvitroMessages
        Get
            Dim st = MyBase.StatusMessages()
            st.StoreSep("ContentManager")
            Return st
        End Get
    End Property

    ''' <summary>
    ''' Sends every message to Push, and also to the owner's logit when the owner is a frmShow. Any
    ''' other form, or Nothing, gets only the Push call.
    ''' </summary>
    Private Sub Logit(ownerForm As Form, message As String, Optional severity As ixdevio.lorvitroMessages.lorvitroMessage.eSeverity = ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        Push(message, severity)
        Dim frm = TryCast(ownerForm, frmShow)
        If frm IsNot Nothing Then frm.logit(message, severity, False)
    End Sub

    ' -------------------------------------------------------------------
    ' Get the latest show content version already in the backup folder
    ' -------------------------------------------------------------------
    Public Function Content_Current(ownerForm As Form) As String
        Logit(ownerForm, $"Scanning local directory for content: '{ShowRepository.MUSICSHOWSUPPORTCONTENT}'")

        Try
            ' Returns the text after "content_" in the name of the last archive after sorting.
            ' Every miss or error returns an empty string.
            If Directory.Exists(ShowRepository.MUSICSHOWSUPPORTCONTENT) Then
                Dim files As String() = Directory.GetFiles(ShowRepository.MUSICSHOWSUPPORTCONTENT, "content_*.zip")

                If files.Length > 0 Then
                    ' Full paths are sorted with the default string comparer, so the last entry is
                    ' the newest only when the stamps have equal width. For example,
                    ' content_0112.zip sorts after content_0105.zip and yields "0112".
                    Array.Sort(files)

                    ' Log files discovered
                    For Each f In files
                        Logit(ownerForm, $"Discovered local backup archive: '{Path.GetFileName(f)}'")
                    Next

                    Dim filename As String = Path.GetFileNameWithoutExtension(files(files.Length - 1))
                    ' parts(1) is the text between the first and second underscore, so
                    ' "content_0112_b" still yields "0112".
                    Dim parts As String() = filename.Split("_"c)
                    If parts.Length > 1 Then
                        Dim by As String = parts(1)
                        Logit(ownerForm, $"Latest local content archive identified: '{filename}.zip' (Version: {by})")
                        Return by
                    End If
                Else
                    Logit(ownerForm, $"No local 'content_*.zip' archives were found in the backup folder.")
                End If
            Else
                Logit(ownerForm, $"Local backup directory does not exist on disk.")
            End If
        Catch ex As Exception
            Logit(ownerForm, "Error parsing local content directory: " & ex.Message, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Try

        ' An empty result compares lower than any non-empty remote stamp in Content_ManageAsync,
        ' which forces a download there.
        Return ""
    End Function

    ''' <summary>
    ''' Returns True as soon as one subfolder is named something other than content or logs,
    ''' compared case-insensitively through ToLower. A missing folder or an enumeration error gives
    ''' False.
    ''' </summary>
    Public Function IsWorkspaceInstalled(ownerForm As Form) As Boolean
        Dim backupPath As String = ShowRepository.MUSICSHOW
        If Not Directory.Exists(backupPath) Then Return False

        Try
            For Each d As String In Directory.GetDirectories(backupPath)
                Dim dir = Path.GetFileName(d)
                If dir.ToLower <> "content" AndAlso dir.ToLower <> "logs" Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Logit(ownerForm, "Error verifying local workspace directories: " & ex.Message, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
        End Try

        Return False
    End Function

    ' -------------------------------------------------------------------
    ' Helper file dialog prompt for offline setup. Requires Invoke().
    ' -------------------------------------------------------------------
    Private Function PromptForOfflineSetup(ownerForm As Form) As String
        ' When called from a worker thread, the method re-enters itself on the form's UI thread,
        ' and Invoke hands back the path chosen in that nested call.
        If ownerForm IsNot Nothing AndAlso ownerForm.InvokeRequired Then
            Return ownerForm.Invoke(Function() PromptForOfflineSetup(ownerForm))
        End If

        Dim offlineFile As String = ""
        ' The result stays an empty string if the user answers No, cancels the dialog, or the
        ' dialog throws. Callers treat an empty string as a refusal.
        Dim response = MessageBox.Show(ownerForm,
                "MusicShow cannot connect to the server to download required show content, and no local files were found on this computer." & vbCrLf & vbCrLf & "Do you have a backup 'content_*.zip' file (e.g., on a USB drive) that you would like to install offline?",
                "Offline Setup Required", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If response = DialogResult.Yes Then
            Try
                Using ofd As New OpenFileDialog()
                    ofd.Title = "Select MusicShow Content ZIP File"
                    ' The second filter entry accepts any zip. A name with no underscore then gets
                    ' version "0" in ExecuteOfflineSetup.
                    ofd.Filter = "MusicShow Content ZIP (content_*.zip)|content_*.zip|ZIP Files (*.zip)|*.zip"
                    ofd.RestoreDirectory = True
                    If ofd.ShowDialog(ownerForm) = DialogResult.OK Then
                        offlineFile = ofd.FileName
                    End If
                End Using
            Catch ex As Exception
                Logit(ownerForm, $"[Offline Setup] [ERROR] Failed to open File Dialog: {ex.Message}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)
            End Try
        End If
        Return offlineFile
    End Function

    ' -------------------------------------------------------------------
    ' Main entry for async content checks
    ' -------------------------------------------------------------------
    Public Async Function Content_ManageAsync(ownerForm As Form, Optional force As Boolean = False) As Task(Of Boolean)
        Logit(ownerForm, "Starting Content Management check...")

        Dim musicShowPath As String = ShowRepository.MUSICSHOW
        Dim contentPath As String = ShowRepository.MUSICSHOWSUPPORTCONTENT

        ' Checked before any network access, because both failure branches below depend on whether
        ' a workspace already exists.
        Dim workspaceExists As Boolean = IsWorkspaceInstalled(ownerForm)

        Dim updateNeeded As Boolean = False
        Dim offlineSetupNeeded As Boolean = False
        Dim offlineZipPath As String = ""
        Dim latestRemoteZipName As String = ""
        Dim latestRemoteVersion As String = ""

        Dim manifestUrl As String = ShowRepository.WebUrl("https://content.example/musicshow/content/content_manifest.json")

        ' --- CONNECTIVITY ERROR HANDLING START ---
        Try
            Logit(ownerForm, $"Querying remote manifest URL: '{manifestUrl}'")
            Using client As New HttpClient()
                ' A timeout, a DNS failure, an HTTP error status and a missing JSON property all
                ' end in the Catch block below.
                client.Timeout = TimeSpan.FromSeconds(5)
                Dim manifestJson As String = Await client.GetStringAsync(manifestUrl)

                Logit(ownerForm, "Successfully retrieved manifest from webserver. Parsing JSON...")

                Using doc As JsonDocument = JsonDocument.Parse(manifestJson)
                    ' GetProperty throws when a key is absent, so a malformed manifest is handled
                    ' the same way as a connection failure.
                    latestRemoteZipName = doc.RootElement.GetProperty("latest_zip_name").GetString()
                    latestRemoteVersion = doc.RootElement.GetProperty("date_stamp").GetString()
                End Using

                Logit(ownerForm, $"Webserver Manifest: Latest File = '{latestRemoteZipName}', Version Date = '{latestRemoteVersion}'")
            End Using
        Catch ex As Exception
            Logit(ownerForm, $"[ERROR Connection] Failed to fetch remote manifest: {ex.Message}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)

            ' Handle manual update check failure
            If force Then
                If ownerForm IsNot Nothing Then
                    ownerForm.Invoke(Sub() MessageBox.Show(ownerForm, "An error occurred while checking for content updates. Please verify your internet connection." & vbCrLf & vbCrLf & "Error: " & ex.Message, "Network Error", MessageBoxButtons.OK, MessageBoxIcon.Warning))
                End If
                Return True ' Return True so the application keeps trucking!
            End If

            ' Handle Critical First-Time Launch connection failure
            If Not workspaceExists Then
                offlineZipPath = PromptForOfflineSetup(ownerForm)
                If Not String.IsNullOrEmpty(offlineZipPath) Then
                    offlineSetupNeeded = True
                Else
                    Logit(ownerForm, "Critical failure: Application is offline and no content exists. Aborting.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)
                    If ownerForm IsNot Nothing Then
                        ' Closing runs through Invoke because this code may resume off the UI
                        ' thread after the Await.
                        ownerForm.Invoke(Sub() ownerForm.Close())
                    End If
                    Return False
                End If
            End If
        End Try
        ' --- CONNECTIVITY ERROR HANDLING END ---

        ' Offline install path execution if user successfully selected a file
        If offlineSetupNeeded Then
            ' An offline install returns its own result and skips the version comparison entirely.
            Return Await ExecuteOfflineSetup(ownerForm, offlineZipPath)
        End If

        Dim localVersion As String = Content_Current(ownerForm)
        ' Plain string comparison of the stamps: "0105" < "0112" is True, and "" < "0112" is True
        ' when no local archive exists.
        Dim remoteIsNewer As Boolean = (localVersion < latestRemoteVersion)

        Logit(ownerForm, $"Local folder workspace installed: {workspaceExists}")

        ' Manual check routines
        If force Then
            ' On a manual check with nothing newer, the user only gets an information box.
            ' Declining the offered update returns True without downloading.
            If Not remoteIsNewer AndAlso workspaceExists Then
                Dim displayV As String = If(localVersion = "", "Unknown (Manual Install)", localVersion)
                MessageBox.Show(ownerForm, "Your show content is fully up to date!" & vbCrLf & vbCrLf & $"Current Version: {displayV}", "Up to Date", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            Else
                Dim displayV As String = If(localVersion = "", "None (Manual Install)", localVersion)
                Dim message As String = "A new content update is available!" & vbCrLf & vbCrLf & $"Current Version: {displayV}" & vbCrLf & $"New Version: {latestRemoteVersion}" & vbCrLf & vbCrLf & "Would you like to download this content update?"
                If MessageBox.Show(ownerForm, message, "Content Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return True
                End If
                updateNeeded = True
            End If
        End If

        ' Automated evaluation logic
        updateNeeded = updateNeeded OrElse Not workspaceExists OrElse remoteIsNewer

        If updateNeeded Then
            Logit(ownerForm, $"Triggering automatic content downloader form for file: '{latestRemoteZipName}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)

            Dim frm = TryCast(ownerForm, frmShow)

            ' Call your downloader form class to pull down the version file dynamically and populate show content folders
            Using downloadFrm As New frmDownLoadContent(latestRemoteZipName, latestRemoteVersion, frm)
                If downloadFrm.ShowDialog(ownerForm) <> DialogResult.OK Then
                    Logit(ownerForm, "Downloader form closed without returning OK.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)

                    ' The fallback offer of an offline zip is made only on an automatic first run,
                    ' where nothing usable exists locally.
                    If Not force AndAlso Not workspaceExists Then
                        offlineZipPath = PromptForOfflineSetup(ownerForm)
                        If Not String.IsNullOrEmpty(offlineZipPath) Then
                            Return Await ExecuteOfflineSetup(ownerForm, offlineZipPath)
                        End If
                    End If

                    ' Without a workspace, the application cannot continue, so the owner is closed
                    ' and False is returned. Otherwise, the existing folders are kept and True is
                    ' returned.
                    If Not workspaceExists Then
                        MessageBox.Show(ownerForm, "Failed to download required show content, cannot continue.", "Initialization Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        If ownerForm IsNot Nothing Then ownerForm.Close()
                        Return False
                    End If

                    Logit(ownerForm, "Content update failed or was canceled. Running with existing local show directories.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn)
                    Return True
                End If
            End Using
        End If

        Logit(ownerForm, "Content check complete. Show files are successfully verified.")
        Return True
    End Function


    ' -------------------------------------------------------------------
    ' Asynchronously checks if a remote URL resource exists without downloading it
    ' -------------------------------------------------------------------
    Public Async Function CheckRemoteFileExistsAsync(url As String) As Task(Of Boolean)
        ' Sends a HEAD request so only the headers are transferred. The result is True only for a
        ' success status, and any exception, including the five-second timeout or a malformed URL,
        ' gives False.
        Try
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(5)
                Dim request As New HttpRequestMessage(HttpMethod.Head, url)
                Using response = Await client.SendAsync(request)
                    Return response.IsSuccessStatusCode
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ' -------------------------------------------------------------------
    ' Logic to run extraction of local content zip offline
    ' -------------------------------------------------------------------
    Private Async Function ExecuteOfflineSetup(ownerForm As Form, selectedZipPath As String) As Task(Of Boolean)
        Dim musicShowPath As String = ShowRepository.MUSICSHOW
        Dim contentPath As String = ShowRepository.MUSICSHOWSUPPORTCONTENT

        Try
            Dim offlineFileName As String = Path.GetFileName(selectedZipPath)
            ' The version defaults to "0" when the file name has no underscore. Here it is used
            ' only in the log line.
            Dim offlineVersion As String = "0"
            Dim parts As String() = Path.GetFileNameWithoutExtension(offlineFileName).Split("_"c)

            If parts.Length > 1 Then offlineVersion = parts(1)

            Logit(ownerForm, $"[Offline Setup] Selected local archive: '{selectedZipPath}' (Version: {offlineVersion})")

            If Not Directory.Exists(contentPath) Then Directory.CreateDirectory(contentPath)

            Dim backupZipDest As String = Path.Combine(contentPath, offlineFileName)
            Logit(ownerForm, $"[Offline Setup] Copying archive to backup folder: '{backupZipDest}'")
            ' The copy is skipped when the chosen zip already is the backup file (full paths
            ' compared case-insensitively), because File.Copy onto the same path throws.
            If Not String.Equals(Path.GetFullPath(selectedZipPath), Path.GetFullPath(backupZipDest), StringComparison.OrdinalIgnoreCase) Then
                File.Copy(selectedZipPath, backupZipDest, True)
            End If

            Logit(ownerForm, "[Offline Setup] Extracting show directories...")
            ' Deletion and extraction run on a thread-pool task so the UI stays responsive. Every
            ' subfolder except content is removed, including logs, and only then is the archive
            ' extracted.
            Await Task.Run(
                Sub()
                    For Each folder As String In Directory.GetDirectories(musicShowPath)
                        Dim dirName As String = Path.GetFileName(folder)
                        If dirName.ToLower <> "content" Then
                            Directory.Delete(folder, True)
                        End If
                    Next
                    ' Extraction reads the backup copy, not the user's original, so the archive
                    ' stays in the content folder for Content_Current to find later.
                    ZipFile.ExtractToDirectory(backupZipDest, musicShowPath)
                End Sub)

            Logit(ownerForm, "[Offline Setup] Extraction complete. Show directories populated.")
            MessageBox.Show(ownerForm, "Offline content installation completed successfully!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True

        Catch ex As Exception
            ' Any failure, including one partway through deletion or extraction, is logged and
            ' shown to the user. False is returned, and Content_ManageAsync passes it on
            ' unchanged.
            Logit(ownerForm, $"[Offline Setup] [ERROR] Installation failed: {ex.Message}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError)
            MessageBox.Show(ownerForm, "Failed to install local show content: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Class
