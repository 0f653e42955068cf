' Manages the show content that sits under clsMusicShow.MUSICSHOW by comparing the newest local
' content_*.zip archive against a remote JSON manifest, then either downloading an update or
' installing an archive the user picks. Content_ManageAsync is the entry point: it calls
' IsWorkspaceInstalled and Content_Current to read local state, fetches the manifest, and then
' opens frmDownLoadContent or falls back to PromptForOfflineSetup and ExecuteOfflineSetup. Every
' message goes through Logit, which sends it to the base class and also to the owner form when
' that form is a frmShow.
Imports System.IO.Compression
Imports ixdevio
Public Class clsContentManager
    Inherits ixdeVio.lorvitroBase

    ''' <summary>
    ''' Builds a new stack on each read, holding only the "ContentManager" separator.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim result As New lorvitroStack
            result.PushSep("ContentManager")
            Return result
        End Get
    End Property

    ''' <summary>
    ''' ownerForm may be Nothing or a form other than frmShow. In that case TryCast yields Nothing
    ''' and the message only goes to Push.
    ''' </summary>
    Private Sub Logit(ownerForm As Form, message As String, Optional severity As ixdeVio.lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.Info)
        Push(message, severity)

        Dim mshow As frmShow = TryCast(ownerForm, frmShow)
        If mshow IsNot Nothing Then
            mshow.logit(message, severity, False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the version taken from the newest archive name, or "" when the folder is missing,
    ''' holds no archives, or throws. Callers treat "" as "no version".
    ''' </summary>
    Public Function Content_Current(ownerForm As Form) As String
        Logit(ownerForm, $"Scanning local directory for content: '{clsMusicShow.MUSICSHOWCONTENT}'")

        Try
            If IO.Directory.Exists(clsMusicShow.MUSICSHOWCONTENT) Then
                Dim files() As String = IO.Directory.GetFiles(clsMusicShow.MUSICSHOWCONTENT, "content_*.zip")
                If files.Length > 0 Then
                    ' After sorting, the last name counts as the newest. With content_A.zip and
                    ' content_B.zip, "B" is returned, so archive names must sort in version order.
                    Array.Sort(files)
                    For Each c In files
                        Logit(ownerForm, $"Discovered local backup archive: '{IO.Path.GetFileName(c)}'")
                    Next

                    Dim filename As String = IO.Path.GetFileNameWithoutExtension(files(files.Length - 1))
                    ' The version is the text between the first and second underscore:
                    ' "content_B_extra" gives "B".
                    Dim parts() As String = filename.Split("_"c)

                    If (parts.Length > 1) Then
                        Dim result = parts(1)
                        Logit(ownerForm, $"Latest local content archive identified: '{filename}.zip' (Version: {result})")
                        Return result
                    End If
                Else
                    Logit(ownerForm, "No local 'content_*.zip' archives were found in the backup folder.")
                End If
            Else
                Logit(ownerForm, "Local backup directory does not exist on disk.")
            End If
        Catch ex As Exception
            Logit(ownerForm, "Error parsing local content directory: " & ex.Message, lorvitroMessage.eSeverity.Warn)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' The workspace counts as installed when the base folder has any subfolder except "content"
    ''' and "logs", compared case-insensitively. A missing base folder, or one holding only those
    ''' two, gives False. Errors are logged and also give False.
    ''' </summary>
    Public Function IsWorkspaceInstalled(ownerForm As Form) As Boolean
        Dim musicBasePath As String = clsMusicShow.MUSICSHOW
        If Not IO.Directory.Exists(musicBasePath) Then Return False

        Try
            Dim workspaceFolders() As String = IO.Directory.GetDirectories(musicBasePath)
            For Each folder In workspaceFolders
                Dim folderName As String = IO.Path.GetFileName(folder)
                If folderName.ToLower() <> "content" AndAlso folderName.ToLower() <> "logs" Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Logit(ownerForm, "Error verifying local workspace directories: " & ex.Message, lorvitroMessage.eSeverity.Warn)
        End Try
        Return False
    End Function

    Private Function PromptForOfflineSetup(ownerForm As Form) As String
        ' Dialogs must run on the UI thread. When called from another thread, the method re-enters
        ' itself through Invoke and passes the chosen path back.
        If ownerForm IsNot Nothing AndAlso ownerForm.InvokeRequired Then
            Return CType(ownerForm.Invoke(Function() PromptForOfflineSetup(ownerForm)), String)
        End If

        ' Stays "" when the user answers No, cancels the file dialog, or the dialog throws.
        ' Callers read "" as no selection.
        Dim selectedFilePath As String = ""
        If MessageBox.Show(ownerForm,
                          "MusicShow cannot connect to the server to download required show content, and no local files were found on this computer." & vbCrLf & vbCrLf &
                          "Do you have a backup 'content_*.zip' file (e.g., on a USB drive) that you would like to install offline?",
                          "Offline Setup Required",
                          MessageBoxButtons.YesNo,
                          MessageBoxIcon.Question) = DialogResult.Yes Then
            Try
                Using ofd As New OpenFileDialog
                    ofd.Title = "Select MusicShow Content ZIP File"
                    ofd.Filter = "MusicShow Content ZIP (content_*.zip)|content_*.zip|ZIP Files (*.zip)|*.zip"
                    ofd.RestoreDirectory = True

                    If ofd.ShowDialog(ownerForm) = DialogResult.OK Then
                        selectedFilePath = ofd.FileName
                    End If
                End Using
            Catch ex As Exception
                Logit(ownerForm, $"[Offline Setup] [ERROR] Failed to open File Dialog: {ex.Message}", lorvitroMessage.eSeverity.Err)
            End Try
        End If

        Return selectedFilePath
    End Function

    ''' <summary>
    ''' Returns False only when the app cannot continue with no content (ownerForm is asked to close
    ''' on those paths), or when an offline install fails. force marks a check the user asked for,
    ''' which shows result dialogs instead of updating silently.
    ''' </summary>
    Public Async Function Content_ManageAsync(ownerForm As Form, Optional force As Boolean = False) As Task(Of Boolean)
        Logit(ownerForm, "Starting Content Management check...")

        Dim metaValue_finalPath = clsMusicShow.MUSICSHOW
        Dim metavalue_finalPathContent = clsMusicShow.MUSICSHOWCONTENT

        Dim isCurrentlyInstalled As Boolean = IsWorkspaceInstalled(ownerForm)
        Dim needsUpdate As Boolean = False
        Dim isOfflineSetupTriggered As Boolean = False
        Dim localZipPath As String = ""

        Dim latestZipName As String = ""
        Dim dateStamp As String = ""

        Dim remoteManifestUrl = "https://downloads.example/musicshow/content/content_manifest.json"

        Try
            Logit(ownerForm, $"Querying remote manifest URL: '{remoteManifestUrl}'")
            Using client As New Net.Http.HttpClient()
                ' The short timeout keeps startup from stalling when the server cannot be reached.
                ' Any failure goes to the Catch below.
                client.Timeout = TimeSpan.FromSeconds(5)
                Dim strManifestJson As String = Await client.GetStringAsync(remoteManifestUrl)

                Logit(ownerForm, "Successfully retrieved manifest from webserver. Parsing JSON...")
                Using jsonDoc As Text.Json.JsonDocument = Text.Json.JsonDocument.Parse(strManifestJson)
                    ' GetProperty throws when a key is missing, so a malformed manifest follows
                    ' the same path as a network failure.
                    latestZipName = jsonDoc.RootElement.GetProperty("latest_zip_name").GetString()
                    dateStamp = jsonDoc.RootElement.GetProperty("date_stamp").GetString()
                End Using
                Logit(ownerForm, $"Webserver Manifest: Latest File = '{latestZipName}', Version Date = '{dateStamp}'")
            End Using
        Catch ex As Exception
            Logit(ownerForm, $"[ERROR Connection] Failed to fetch remote manifest: {ex.Message}", lorvitroMessage.eSeverity.Err)

            ' For a check the user asked for, a network failure is reported and ends the run
            ' without touching local content.
            If force Then
                If ownerForm IsNot Nothing Then
                    ownerForm.Invoke(Sub()
                                         MessageBox.Show(ownerForm, "An error occurred while checking for content updates. Please verify your internet connection." & vbCrLf & vbCrLf & "Error: " & ex.Message, "Network Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                     End Sub)
                End If
                Return True
            End If

            ' An installed workspace skips this block and falls through with dateStamp still "",
            ' so the version check below sees no update.
            If Not isCurrentlyInstalled Then
                ' With no network and no content, a user-chosen archive is the only way to
                ' continue.
                localZipPath = PromptForOfflineSetup(ownerForm)
                If Not String.IsNullOrEmpty(localZipPath) Then
                    isOfflineSetupTriggered = True
                Else
                    Logit(ownerForm, "Critical failure: Application is offline and no content exists. Aborting.", lorvitroMessage.eSeverity.Err)
                    If ownerForm IsNot Nothing Then
                        ownerForm.Invoke(Sub()
                                             ownerForm.Close()
                                         End Sub)
                    End If
                    Return False
                End If
            End If
        End Try

        If isOfflineSetupTriggered Then
            ' After an offline install, the manifest comparison and download steps are skipped.
            Dim offlineConfigCompleted = Await ExecuteOfflineSetup(ownerForm, localZipPath)
            Return offlineConfigCompleted
        End If

        Dim localVersion = Content_Current(ownerForm)

        ' Uses a plain string comparison, so versions must sort as text: local "A" against remote
        ' "B" needs an update. When localVersion is "", any non-empty dateStamp counts as newer.
        ' When both are "", no update is needed.
        needsUpdate = (localVersion < dateStamp)
        Logit(ownerForm, $"Local folder workspace installed: {isCurrentlyInstalled}")


        If force Then
            ' With force, an up-to-date installed workspace gets a confirmation. In every other
            ' case the user is asked whether to download, and declining returns True without
            ' changes.
            If Not needsUpdate AndAlso isCurrentlyInstalled Then

                ' Determine an appropriate version label fallback
                Dim displayLocalVersion As String = If(localVersion = "", "Unknown (Manual Install)", localVersion)

                MessageBox.Show(ownerForm,
                                "Your show content is fully up to date!" & vbCrLf & vbCrLf &
                                $"Current Version: {displayLocalVersion}",
                                "Up to Date",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return True
            Else
                Dim displayLocalVersion As String = If(localVersion = "", "None (Manual Install)", localVersion)
                Dim sMsg = "A new content update is available!" & vbCrLf & vbCrLf &
                           $"Current Version: {displayLocalVersion}" & vbCrLf &
                           $"New Version: {dateStamp}" & vbCrLf & vbCrLf &
                           "Would you like to download this content update?"

                If MessageBox.Show(ownerForm, sMsg, "Content Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return True
                End If

                ' Set so the download block below runs even when the string comparison alone would
                ' not trigger it.
                needsUpdate = True
            End If
        End If

        ' Also reached when nothing is installed, so a first run always opens the downloader.
        If needsUpdate OrElse Not isCurrentlyInstalled OrElse (localVersion < dateStamp) Then
            Logit(ownerForm, $"Triggering automatic content downloader form for file: '{latestZipName}'", lorvitroMessage.eSeverity.Warn)

            ' The downloader receives the manifest's file name and version. The owner form is
            ' passed only when it is a frmShow, and Nothing otherwise.
            Using dlgForm As New frmDownLoadContent(latestZipName, dateStamp, TryCast(ownerForm, frmShow))

                If dlgForm.ShowDialog(ownerForm) <> DialogResult.OK Then
                    Logit(ownerForm, "Downloader form closed without returning OK.", lorvitroMessage.eSeverity.Err)

                    ' When a startup download fails on a machine with no content, the user is
                    ' offered an offline archive before the app gives up.
                    If Not force AndAlso Not isCurrentlyInstalled Then
                        localZipPath = PromptForOfflineSetup(ownerForm)

                        If Not String.IsNullOrEmpty(localZipPath) Then
                            Dim offlineReconfigSucceeded = Await ExecuteOfflineSetup(ownerForm, localZipPath)
                            Return offlineReconfigSucceeded
                        End If
                    End If

                    ' With no installed content there is nothing to run, so the app closes. With
                    ' existing content, the app keeps running on the old directories.
                    If Not isCurrentlyInstalled Then
                        MessageBox.Show(ownerForm, "Failed to download required show content, cannot continue.", "Initialization Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        If ownerForm IsNot Nothing Then ownerForm.Close()
                        Return False
                    End If

                    Logit(ownerForm, "Content update failed or was canceled. Running with existing local show directories.", lorvitroMessage.eSeverity.Warn)
                    Return True
                End If
            End Using
        End If

        Logit(ownerForm, "Content check complete. Show files are successfully verified.")

        Return True
    End Function

    ''' <summary>
    ''' Sends a HEAD request with a 5-second timeout. It returns True only for a success status, and
    ''' False for any other status or any exception.
    ''' </summary>
    Public Async Function CheckRemoteFileExistsAsync(url As String) As Task(Of Boolean)
        Try
            Using client As New Net.Http.HttpClient()
                client.Timeout = TimeSpan.FromSeconds(5)
                Dim request As New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Head, url)
                Using response As Net.Http.HttpResponseMessage = Await client.SendAsync(request)
                    Return response.IsSuccessStatusCode
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the chosen archive into the content folder, then replaces every other subfolder of
    ''' the base path with the archive's contents. Returns True only when every step succeeds, and
    ''' reports any exception to the user.
    ''' </summary>
    Private Async Function ExecuteOfflineSetup(ownerForm As Form, selectedZipPath As String) As Task(Of Boolean)
        Dim musicBasePath As String = clsMusicShow.MUSICSHOW
        Dim musicContentPath As String = clsMusicShow.MUSICSHOWCONTENT

        Try
            Dim filename As String = IO.Path.GetFileName(selectedZipPath)
            ' Used only for logging. It stays "0" when the file name has no underscore.
            Dim versionLink As String = "0"
            Dim parts() As String = IO.Path.GetFileNameWithoutExtension(filename).Split("_"c)
            If parts.Length > 1 Then versionLink = parts(1)

            Logit(ownerForm, $"[Offline Setup] Selected local archive: '{selectedZipPath}' (Version: {versionLink})")

            If Not IO.Directory.Exists(musicContentPath) Then
                IO.Directory.CreateDirectory(musicContentPath)
            End If

            Dim destinationZipPath As String = IO.Path.Combine(musicContentPath, filename)
            Logit(ownerForm, $"[Offline Setup] Copying archive to backup folder: '{destinationZipPath}'")
            ' Copying a file onto itself would fail, so the copy is skipped when the chosen
            ' archive is already in the content folder.
            If Not String.Equals(IO.Path.GetFullPath(selectedZipPath), IO.Path.GetFullPath(destinationZipPath), StringComparison.OrdinalIgnoreCase) Then
                IO.File.Copy(selectedZipPath, destinationZipPath, True)
            End If

            Logit(ownerForm, "[Offline Setup] Extracting show directories...")
            ' Deleting and extracting run off the UI thread so the form stays responsive.
            Await Task.Run(Sub()
                               Dim folders() As String = IO.Directory.GetDirectories(musicBasePath)
                               For Each folder In folders
                                   ' Only "content" survives, so the archive backup and the next
                                   ' Content_Current read are kept. "logs" and all other
                                   ' subfolders are deleted, while loose files in the base folder
                                   ' remain.
                                   If IO.Path.GetFileName(folder).ToLower() <> "content" Then
                                       IO.Directory.Delete(folder, True)
                                   End If
                               Next
                               ' This overload does not overwrite. A file in the archive that
                               ' clashes with a loose file left in the base folder throws, and the
                               ' Catch reports it.
                               ZipFile.ExtractToDirectory(destinationZipPath, musicBasePath)
                           End Sub)

            Logit(ownerForm, "[Offline Setup] Extraction complete. Show directories populated.")
            MessageBox.Show(ownerForm, "Offline content installation completed successfully!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True

        Catch ex As Exception
            Logit(ownerForm, $"[Offline Setup] [ERROR] Installation failed: {ex.Message}", lorvitroMessage.eSeverity.Err)
            MessageBox.Show(ownerForm, "Failed to install local show content: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Class
