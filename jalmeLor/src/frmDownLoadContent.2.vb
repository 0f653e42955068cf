' Downloads a content ZIP over HTTP into a local content folder while a small dialog shows
' progress, then unpacks it into the show folder when that folder is missing or holds no
' subdirectory other than the support directory. The constructor builds the dialog's controls and
' one cancellation source. OnShown starts DownloadAndExtractAsync once the form is visible and
' closes the form with OK or Cancel according to its Boolean result. The Cancel button and any
' close attempt during the run signal the same cancellation source, and m_Running tells
' OnFormClosing whether to veto the close.
Imports System.IO
Imports System.Net.Http
Imports System.IO.Compression
Imports ixdevio

Public Class frmDownLoadContent
    Private m_ZipName As String
    Private m_DateStamp As String
    Private m_MainForm As frmShow

    ''' <summary>
    ''' Shared by the Cancel button, OnFormClosing and the download; it is disposed only on a close
    ''' that is not vetoed.
    ''' </summary>
    Private cts As Threading.CancellationTokenSource
    ''' <summary>
    ''' True only while OnShown awaits the download, so OnFormClosing knows a task is still using
    ''' the token.
    ''' </summary>
    Private m_Running As Boolean

    Public Sub New(ByVal zipName As String, ByVal dateStamp As String, ByVal mainForm As frmShow)
        Try
            m_ZipName = zipName
            m_DateStamp = dateStamp
            m_MainForm = mainForm

            If m_MainForm IsNot Nothing Then
                m_MainForm.logit("[Downloader] Constructor initialized.", ixdevio.lorvitroMessage.eSeverity.INFO, False)
            End If

            Me.Text = "Music Show - Initializing Content"
            Me.Size = New Size(450, 180)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.MaximizeBox = False
            Me.MinimizeBox = False

            lblStatus = New Label() With {
                .Text = "Preparing download...",
                .Location = New Point(20, 20),
                .Size = New Size(400, 35),
                .TextAlign = ContentAlignment.MiddleLeft
            }

            pbDownload = New ProgressBar() With {
                .Location = New Point(20, 65),
                .Size = New Size(400, 23),
                .Minimum = 0,
                .Maximum = 100
            }

            ' Assigning through the field attaches the Handles clause on btnCancel_Click to this
            ' new button.
            Me.btnCancel = New Button With {
                .Text = "Cancel",
                .Location = New Point(345, 105),
                .Size = New Size(75, 25)
            }

            Me.Controls.Add(lblStatus)
            Me.Controls.Add(pbDownload)
            Me.Controls.Add(btnCancel)

            cts = New Threading.CancellationTokenSource()
        Catch ex As Exception
            ' Any failure while writing the crash note is swallowed, so the rethrow below passes
            ' on the original exception with its stack.
            Try
                Dim crashDir As String = "C:\temp"
                If Not Directory.Exists(crashDir) Then Directory.CreateDirectory(crashDir)
                File.WriteAllText(Path.Combine(crashDir, "downloader_init_crash.txt"), "Constructor Exception: " & ex.ToString())
            Catch
            End Try
            Throw
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The download observes the token at its next ReadAsync or WriteAsync and throws
        ' OperationCanceledException, which DownloadAndExtractAsync turns into a False result.
        cts.Cancel()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        ' A close while the task runs cancels it and keeps the form open. OnShown closes the form
        ' itself once the task ends, so the token source is disposed only after the download has
        ' finished or stopped.
        If m_Running Then
            e.Cancel = True
            cts.Cancel()
            Return
        End If
        cts.Dispose()
    End Sub

    Protected Overrides Async Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)

        Try
            m_MainForm.logit("[Downloader] OnShown executing on UI thread.", ixdevio.lorvitroMessage.eSeverity.INFO, False)

            Dim localZipPath As String = Path.Combine(clsMusicShow.MUSICSHOWCONTENT, m_ZipName)
            m_MainForm.logit($"[Downloader] Target local ZIP path resolved: '{localZipPath}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)

            If Not Directory.Exists(clsMusicShow.MUSICSHOWCONTENT) Then
                m_MainForm.logit($"[Downloader] Creating local backup directory: '{clsMusicShow.MUSICSHOWCONTENT}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)
                Directory.CreateDirectory(clsMusicShow.MUSICSHOWCONTENT)
            End If

            Dim downloadUrl As String = "https://downloads.example/musicshow/content/" & m_ZipName
            ' Set just before the await so a close during the download is vetoed, and cleared
            ' after it so the Close calls below are not vetoed.
            m_Running = True
            Dim success As Boolean = Await DownloadAndExtractAsync(downloadUrl, clsMusicShow.MUSICSHOW, clsMusicShow.MUSICSHOWCONTENT, localZipPath, cts.Token)
            m_Running = False

            If success Then
                m_MainForm.logit("[Downloader] Download completed successfully. Closing form.", ixdevio.lorvitroMessage.eSeverity.INFO, False)
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                m_MainForm.logit("[Downloader] Download failed or was canceled. Closing form.", ixdevio.lorvitroMessage.eSeverity.WARNING, False)
                Me.DialogResult = DialogResult.Cancel
                Me.Close()
            End If

        Catch ex As Exception
            m_MainForm.logit("[Downloader] Fatal exception in OnShown: " & ex.Message, ixdevio.lorvitroMessage.eSeverity.FATAL, False)
            Try
                Dim crashDir As String = "C:\temp"
                If Not Directory.Exists(crashDir) Then Directory.CreateDirectory(crashDir)
                File.WriteAllText(Path.Combine(crashDir, "downloader_shown_crash.txt"), "OnShown Exception: " & ex.ToString())
            Catch
            End Try
            ' Cleared here as well because an exception thrown before the reset above would
            ' otherwise leave OnFormClosing vetoing the Close that follows.
            m_Running = False
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End Try
    End Sub

    Private Async Function DownloadAndExtractAsync(url As String, extractFolder As String, backupFolder As String, localZipPath As String, token As Threading.CancellationToken) As Task(Of Boolean)
        Dim zipOpened As Boolean = False
        Try
            ' Stays True when extractFolder is missing or every subdirectory equals the support
            ' path. Any other subdirectory sets it False and extraction is skipped. The support
            ' path is lower-cased with its trailing backslash trimmed, so "...\Support\" becomes
            ' "...\support". It matches only if it is the same full path that GetDirectories
            ' returns.
            Dim targetWorkspacesExist As Boolean = True
            Dim downloadedZipPath As String = localZipPath

            ' 1. Check if local workspaces exist
            Dim processDirs As String() = {clsMusicShow.MUSICSHOWSUPPORT.TrimEnd("\"c).ToLower()}
            If Directory.Exists(extractFolder) Then
                Dim dirsInTarget As String() = Directory.GetDirectories(extractFolder)
                For Each d In dirsInTarget
                    If Not d.ToLower() = processDirs(0) Then
                        targetWorkspacesExist = False
                        Exit For
                    End If
                Next
            End If
            m_MainForm.logit($"[Downloader] Target workspace exists: {(Not targetWorkspacesExist).ToString()}", ixdevio.lorvitroMessage.eSeverity.INFO, False)

            ' 2. Begin remote download sequentially
            m_MainForm.logit($"[Downloader] Preparing HTTP client. Target URL: '{url}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)
            m_MainForm.logit($"[Downloader] Local download destination: '{downloadedZipPath}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)

            Using client As New HttpClient()
                ' ResponseHeadersRead returns once the headers arrive, so the body is streamed in
                ' chunks rather than buffered. A non-success status throws before any file is
                ' opened, so zipOpened stays False and an existing local ZIP is kept.
                Using response As HttpResponseMessage = Await client.GetAsync(url, HttpCompletionOption.ResponseHeadersRead, token)
                    response.EnsureSuccessStatusCode()

                    Dim contentLength As Long? = response.Content.Headers.ContentLength
                    m_MainForm.logit($"[Downloader] Connection established. File Size: {If(contentLength.HasValue, (contentLength.Value / (1024 * 1024)).ToString("0.0") & " MB", "Unknown")}", ixdevio.lorvitroMessage.eSeverity.INFO, False)

                    ' FileMode.Create truncates any earlier ZIP. From this point the local file is
                    ' this run's partial output, which the catch handlers delete on failure.
                    Using zipStream As FileStream = New FileStream(downloadedZipPath, FileMode.Create, FileAccess.Write, FileShare.None)
                        zipOpened = True
                        Using responseStream As Stream = Await response.Content.ReadAsStreamAsync(token)
                            ' A VB array bound of 8192 gives 8193 bytes. ReadAsync may fill fewer,
                            ' and only bytesRead bytes are written.
                            Dim buffer(8192) As Byte
                            Dim bytesRead As Integer
                            Dim totalRead As Long = 0
                            ' Starting at -10 makes the first chunk log, since 0 >= -10 + 10.
                            ' After that a line is logged only when percent reaches the last
                            ' logged value plus 10, so if 13 was logged the next line comes at 23
                            ' or more.
                            Dim lastReportedPct As Integer = -10

                            Do
                                bytesRead = Await responseStream.ReadAsync(buffer, 0, buffer.Length, token)
                                If bytesRead = 0 Then Exit Do

                                Await zipStream.WriteAsync(buffer, 0, bytesRead, token)
                                totalRead += bytesRead

                                If contentLength.HasValue Then
                                    ' For example, 5,242,880 of 52,428,800 bytes gives 10. Without
                                    ' a Content-Length header the bar and label are never updated
                                    ' during the download.
                                    Dim percent As Integer = CInt((totalRead * 100) / contentLength.Value)
                                    ' BeginInvoke queues the update without waiting. percent is a
                                    ' fresh variable each iteration, but totalRead is declared
                                    ' outside the loop, so the label shows whatever total it holds
                                    ' when the delegate actually runs.
                                    BeginInvoke(Sub()
                                                    pbDownload.Value = percent
                                                    lblStatus.Text = $"Downloading sample media: {percent}%" & vbCrLf & $"({totalRead / (1024 * 1024):0.0} MB / {contentLength.Value / (1024 * 1024):0.0} MB)"
                                                End Sub)

                                    If percent >= lastReportedPct + 10 Then
                                        m_MainForm.logit($"[Downloader] Download progress: {percent}% ({totalRead / (1024 * 1024):0.0} MB / {contentLength.Value / (1024 * 1024):0.0} MB)", ixdevio.lorvitroMessage.eSeverity.INFO, False)
                                        lastReportedPct = percent
                                    End If
                                End If
                            Loop
                        End Using
                    End Using
                End Using
            End Using
            m_MainForm.logit("[Downloader] Download complete.", ixdevio.lorvitroMessage.eSeverity.INFO, False)

            ' 3. Begin extraction of downloaded ZIP archive
            If targetWorkspacesExist Then
                m_MainForm.logit("[Downloader] Fresh installation detected. Initializing extraction thread.", ixdevio.lorvitroMessage.eSeverity.INFO, False)

                ' Marquee style is used because extraction reports no progress of its own.
                BeginInvoke(Sub()
                                lblStatus.Text = "Extracting media files. Please wait..."
                                pbDownload.Style = ProgressBarStyle.Marquee
                            End Sub)

                ' The token passed to Task.Run only prevents the work from starting. Once running,
                ' the deletion and extraction go on to the end.
                Await Task.Run(Sub()
                                   m_MainForm.logit($"[Extractor] Starting extraction of '{Path.GetFileName(downloadedZipPath)}' to '{extractFolder}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)

                                   ' Deletes every subdirectory except the support directory.
                                   ' Files at the top level are left in place, and
                                   ' ExtractToDirectory throws if a destination file already
                                   ' exists, which ends in the general error handler.
                                   Dim dirsInTarget As String() = Directory.GetDirectories(extractFolder)
                                   For Each dirPath In dirsInTarget
                                       If Not dirPath.ToLower() = processDirs(0) Then
                                           m_MainForm.logit($"[Extractor] Deleting old directory: '{dirPath}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)
                                           Directory.Delete(dirPath, True)
                                       End If
                                   Next

                                   m_MainForm.logit("[Extractor] Running decompression algorithm...", ixdevio.lorvitroMessage.eSeverity.INFO, False)
                                   ZipFile.ExtractToDirectory(downloadedZipPath, extractFolder)
                                   m_MainForm.logit("[Extractor] Decompression complete. Show directories populated.", ixdevio.lorvitroMessage.eSeverity.INFO, False)
                               End Sub, token)
            Else
                ' In this branch the downloaded ZIP is left at localZipPath and nothing under
                ' extractFolder changes.
                m_MainForm.logit($"[Downloader] Workspace already exists on disk. Skipping extraction. ZIP stored safely inside '{backupFolder}'", ixdevio.lorvitroMessage.eSeverity.INFO, False)
            End If

            Return True

        Catch ex As OperationCanceledException
            ' Reached through the Cancel button or a vetoed close. TaskCanceledException from the
            ' HTTP calls also lands here because it derives from OperationCanceledException.
            m_MainForm.logit("[Downloader] Task canceled by user.", ixdevio.lorvitroMessage.eSeverity.WARNING, False)
            MessageBox.Show("Download was canceled.", "Canceled", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            ' The zipOpened check means a ZIP from an earlier run survives when the failure
            ' happens before this run opened the file.
            If zipOpened AndAlso File.Exists(localZipPath) Then File.Delete(localZipPath)
            Return False
        Catch ex As Exception
            ' After the message box the method returns False, so OnShown logs a warning and closes
            ' the dialog with Cancel.
            m_MainForm.logit("[Downloader] [ERROR] Task failed: " & ex.Message, ixdevio.lorvitroMessage.eSeverity.FATAL, False)
            MessageBox.Show("Failed to download sample content:" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            If zipOpened AndAlso File.Exists(localZipPath) Then File.Delete(localZipPath)
            Return False
        End Try
    End Function

End Class
