' Downloads a named content package over HTTP into a local support folder while showing progress.
' When the workspace holds nothing but the support folder, it then clears the workspace and
' unpacks the package into it. The constructor stores the package name and main form and creates
' the cancellation source. OnShown starts the work once the form is visible, awaits
' DownloadAndExtractAsync and closes the form with OK or Cancel. The Cancel button, OnFormClosing
' and every await share one token, and the m_Running flag keeps the form open until the awaited
' task has returned.
Imports System.Net.Http
Imports System.Threading
Imports System.Threading.Tasks
Imports System.IO.Compression
Imports System.IO
Imports ixdevio.ShowRepository
Imports ixdevio.modHelpers
Imports System.Windows.Forms

Public Class frmDownLoadContent

    Private m_ZipName As String
    Private m_DateStamp As String
    Private m_MainForm As frmShow
    ''' <summary>
    ''' Shared by the Cancel button, OnFormClosing and the download awaits; it is disposed only in
    ''' OnFormClosing.
    ''' </summary>
    Private cts As CancellationTokenSource
    ''' <summary>
    ''' True only while OnShown awaits the download; OnFormClosing reads it to refuse closing.
    ''' </summary>
    Private m_Running As Boolean

    Public Sub New(zipName As String, dateStamp As String, mainForm As frmShow)
        Try
            InitializeComponent()
            Me.m_ZipName = zipName
            Me.m_DateStamp = dateStamp
            Me.m_MainForm = mainForm

            If Me.m_MainForm IsNot Nothing Then Me.m_MainForm.logit("[Downloader] Constructor initialized.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

            Me.cts = New CancellationTokenSource()
            ApplyTheme(Me)
        Catch ex As Exception
            ' Records the failure on disk, then rethrows so the caller still sees construction
            ' fail.
            WriteCrashFallback("downloader_init_crash.txt", "Constructor Exception: " & ex.ToString())
            Throw
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        ' Only requests cancellation: the pending awaits throw OperationCanceledException,
        ' DownloadAndExtractAsync turns that into False, and OnShown then closes the form.
        If Me.cts IsNot Nothing AndAlso Not Me.cts.IsCancellationRequested Then Me.cts.Cancel()
    End Sub

    ''' <summary>
    ''' Closing the form while a download runs cancels it and keeps the form open; OnShown closes
    ''' it once the task ends, and only then is the token source disposed.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If Me.cts IsNot Nothing Then
            ' Cancellation is requested on every close; when nothing is running, no operation is
            ' left to observe it.
            If Not Me.cts.IsCancellationRequested Then Me.cts.Cancel()
            If m_Running Then
                e.Cancel = True
                Return
            End If
            Me.cts.Dispose()
        End If
    End Sub

    ' Helper method for independent disk writing
    Private Shared Sub WriteCrashFallback(fileName As String, content As String)
        Try
            Dim supportDir = MUSICSHOWSUPPORTREPORTS
            If Not Directory.Exists(supportDir) Then Directory.CreateDirectory(supportDir)
            File.WriteAllText(Path.Combine(supportDir, fileName), content)
        Catch
            Try
                File.WriteAllText(Path.Combine(Path.GetTempPath(), fileName), content)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' An Async Sub gives no caller a task to catch exceptions from, so the Try/Catch here handles
    ''' every failure and both paths end by closing the form.
    ''' </summary>
    Protected Overrides Async Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        Try
            Me.m_MainForm.logit("[Downloader] OnShown executing on UI thread.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

            Dim finalExtractFolder As String = MUSICSHOW
            Dim localDestPath As String = Path.Combine(MUSICSHOWSUPPORTCONTENT, Me.m_ZipName)

            Me.m_MainForm.logit($"[Downloader] Target local ZIP path resolved: '{localDestPath}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

            ' FileMode.Create does not create missing folders, so this folder must exist before
            ' the download opens the ZIP path.
            If Not Directory.Exists(MUSICSHOWSUPPORTCONTENT) Then
                Me.m_MainForm.logit($"[Downloader] Creating local backup directory: '{MUSICSHOWSUPPORTCONTENT}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                Directory.CreateDirectory(MUSICSHOWSUPPORTCONTENT)
            End If

            Dim url As String = ShowRepository.WebUrl("https://downloads.example/musicshow/content/" & Me.m_ZipName)
            ' Set around the await so a close request during the download is cancelled and
            ' deferred; it is cleared before Close so that Close goes through.
            m_Running = True
            Dim success As Boolean = Await DownloadAndExtractAsync(url, finalExtractFolder, MUSICSHOWSUPPORTCONTENT, localDestPath, Me.cts.Token)
            m_Running = False

            If success Then
                Me.m_MainForm.logit("[Downloader] Download completed successfully. Closing form.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                Me.DialogResult = DialogResult.OK
            Else
                Me.m_MainForm.logit("[Downloader] Download failed or was canceled. Closing form.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn, False)
                Me.DialogResult = DialogResult.Cancel
            End If
            Me.Close()

        Catch ex As Exception
            Me.m_MainForm.logit("[Downloader] Fatal exception in OnShown: " & ex.Message, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
            WriteCrashFallback("downloader_init_crash.txt", "Constructor Exception: " & ex.ToString())
            ' Cleared here too, otherwise OnFormClosing would refuse the Close below.
            m_Running = False
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End Try
    End Sub

    Private Async Function DownloadAndExtractAsync(url As String, extractFolder As String, backupFolder As String, localZipPath As String, token As CancellationToken) As Task(Of Boolean)
        ' Becomes True only once the FileStream has created or truncated the local ZIP. The catch
        ' blocks therefore delete a file only when this call wrote to that path; an HTTP error
        ' before then leaves any existing file alone.
        Dim zipOpened As Boolean = False
        Try
            Dim isFreshInstall As Boolean = True
            ' The workspace counts as a fresh install when the extract folder is missing, empty,
            ' or holds only the support folder. Folder names are compared lower-cased (a listing of
            ' a path built with "\" joins its entries differently under Mono).
            Dim targetWorkspace As String = folderpart(MUSICSHOWSUPPORT, 0).ToLower()
            ' If the extract folder does not exist, the loop is skipped and the install counts as
            ' fresh.
            If Directory.Exists(extractFolder) Then
                Dim workspaceDirectories = Directory.GetDirectories(extractFolder)
                For Each dir As String In workspaceDirectories
                    If folderpart(dir, 0).ToLower() <> targetWorkspace Then
                        isFreshInstall = False
                        Exit For
                    End If
                Next
            End If
            m_MainForm.logit($"[Downloader] Target workspace exists: {Not isFreshInstall}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

            Me.m_MainForm.logit($"[Downloader] Preparing HTTP client. Target URL: '{url}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            Me.m_MainForm.logit($"[Downloader] Local download destination: '{localZipPath}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromMinutes(10)
                ' ResponseHeadersRead returns once headers arrive, so the body is streamed to disk
                ' in chunks instead of buffered in memory. EnsureSuccessStatusCode turns a
                ' non-success status into an exception handled by the general catch.
                Using response As HttpResponseMessage = Await client.GetAsync(url, HttpCompletionOption.ResponseHeadersRead, token)
                    response.EnsureSuccessStatusCode()

                    ' Null when the server sends no Content-Length; the download still runs, but
                    ' the bar and percent logs are skipped. For 157,286,400 bytes the log shows
                    ' 150.0 MB.
                    Dim totalBytes As Long? = response.Content.Headers.ContentLength
                    Me.m_MainForm.logit($"[Downloader] Connection established. File Size: {If(Not totalBytes.HasValue, "Unknown", (totalBytes.Value / (1024.0 * 1024.0)).ToString("0.0") & " MB")}", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

                    Using targetStream As FileStream = New FileStream(localZipPath, FileMode.Create, FileAccess.Write, FileShare.None)
                        zipOpened = True
                        Using contentStream As Stream = Await response.Content.ReadAsStreamAsync()

                            ' VB array bounds are upper indices, so this buffer holds 8193 bytes;
                            ' reads use buffer.Length, so all of it is used.
                            Dim buffer() As Byte = New [Byte](8192) {}
                            Dim bytesRead As Integer
                            Dim totalBytesRead As Long = 0
                            ' Starting at -10 makes the first chunk log at any percent. After
                            ' that, a line is logged only when the percent has risen at least 10
                            ' points since the last logged value.
                            Dim lastReportedPercentage As Integer = -10

                            Do
                                bytesRead = Await contentStream.ReadAsync(buffer, 0, buffer.Length, token)
                                ' A zero-byte read marks the end of the body.
                                If bytesRead = 0 Then Exit Do

                                Await targetStream.WriteAsync(buffer, 0, bytesRead, token)
                                totalBytesRead += bytesRead

                                If totalBytes.HasValue AndAlso totalBytes.Value > 0 Then
                                    ' VB's / yields a Double that CInt rounds: 26,214,400 of
                                    ' 52,428,800 bytes gives 50. Min caps the value at 100 if more
                                    ' bytes arrive than announced.
                                    Dim percent As Integer = Math.Min(100, CInt((totalBytesRead * 100) / totalBytes.Value))

                                    ' BeginInvoke queues the UI update as a window message instead
                                    ' of running it inline in the read loop.
                                    Me.BeginInvoke(Sub()
                                                       Me.pbdownload.Value = percent
                                                       Me.lblstatus.Text = $"Downloading sample media: {percent}%" & vbCrLf &
                                                                           $"({(totalBytesRead / (1024.0 * 1024.0)):0.0} MB / {(totalBytes.Value / (1024.0 * 1024.0)):0.0} MB)"
                                                   End Sub)

                                    If percent >= lastReportedPercentage + 10 Then
                                        Me.m_MainForm.logit($"[Downloader] Download progress: {percent}% ({(totalBytesRead / (1024.0 * 1024.0)):0.0} MB / {(totalBytes.Value / (1024.0 * 1024.0)):0.0} MB)", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                                        lastReportedPercentage = percent
                                    End If
                                End If
                            Loop
                        End Using
                    End Using
                End Using
            End Using

            Me.m_MainForm.logit("[Downloader] Download complete.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            ' Only a fresh workspace is unpacked; otherwise the ZIP stays in the backup folder and
            ' existing show folders are untouched.
            If isFreshInstall Then
                Me.m_MainForm.logit("[Downloader] Fresh installation detected. Initializing extraction thread.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                Me.BeginInvoke(Sub()
                                   Me.lblstatus.Text = "Extracting media files. Please wait..."
                                   ' Marquee style because extraction reports no progress.
                                   Me.pbdownload.Style = ProgressBarStyle.Marquee
                               End Sub)

                ' Extraction runs on a pool thread to keep the form responsive. The token only
                ' stops the task from starting when cancellation was already requested; it is not
                ' checked during extraction.
                Await Task.Run(Sub()
                                   Me.m_MainForm.logit($"[Extractor] Starting extraction of '{Path.GetFileName(localZipPath)}' to '{extractFolder}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)

                                   ' DELETE OLD DIRECTORIES BEFORE EXTRACTION
                                   Dim existingDirectories = Directory.GetDirectories(extractFolder)
                                   ' Removes each top-level folder except the support folder,
                                   ' using the same comparison as the fresh-install check.
                                   For Each dir As String In existingDirectories
                                       If folderpart(dir, 0).ToLower() <> targetWorkspace Then
                                           Me.m_MainForm.logit($"[Extractor] Deleting old directory: '{dir}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                                           Directory.Delete(dir, True)
                                       End If
                                   Next

                                   Me.m_MainForm.logit("[Extractor] Running decompression algorithm...", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                                   ' Overwrite is on, so files already in the extract folder are
                                   ' replaced by those in the package (entry by entry: this
                                   ' framework's ExtractToDirectory has no overwrite flag). As that
                                   ' call does, an entry whose path leads outside the folder is refused.
                                   Using archive = ZipFile.OpenRead(localZipPath)
                                       ' The trailing separator makes the prefix test exact: with
                                       ' root C:\show\, a target in C:\show2\ fails StartsWith. An
                                       ' entry named ..\x.txt resolves above root and throws,
                                       ' which the general catch turns into False, deleting the
                                       ' ZIP.
                                       Dim root As String = Path.GetFullPath(extractFolder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                                       For Each entry In archive.Entries
                                           Dim target As String = Path.GetFullPath(Path.Combine(root, entry.FullName))
                                           If Not target.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then Throw New IOException("Extracting Zip entry would have resulted in a file outside the specified destination directory.")
                                           ' ExtractToFile does not create folders, so each parent
                                           ' is created first; entries with an empty Name are
                                           ' folder entries and need only that step.
                                           Directory.CreateDirectory(Path.GetDirectoryName(target))
                                           If entry.Name <> "" Then entry.ExtractToFile(target, True)
                                       Next
                                   End Using
                                   Me.m_MainForm.logit("[Extractor] Decompression complete. Show directories populated.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
                               End Sub, token)
            Else
                Me.m_MainForm.logit($"[Downloader] Workspace already exists on disk. Skipping extraction. ZIP stored safely inside '{backupFolder}'", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msInfo, False)
            End If

            ' True means the package was downloaded, and also unpacked if the workspace was fresh.
            Return True

        Catch ex As OperationCanceledException
            Me.m_MainForm.logit("[Downloader] Task canceled by user.", ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msWarn, False)
            MessageBox.Show("Download was canceled.", "Canceled", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            If zipOpened AndAlso File.Exists(localZipPath) Then File.Delete(localZipPath)
            Return False

        Catch ex As Exception
            Me.m_MainForm.logit("[Downloader] [ERROR] Task failed: " & ex.Message, ixdevio.lorvitroMessages.lorvitroMessage.eSeverity.msError, False)
            MessageBox.Show("Failed to download sample content:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If zipOpened AndAlso File.Exists(localZipPath) Then File.Delete(localZipPath)
            Return False
        End Try
    End Function

End Class
