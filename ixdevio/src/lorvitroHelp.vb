Imports System.IO ' Required for StreamReader and Path operations
Imports System.Reflection ' Required for resource access
Imports System.Text ' Required for StringBuilder
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

''' <summary>
''' Wraps a modal help window that shows either an RTF file in a RichTextBox or any other file in a
''' WebBrowser. The instance owns the form and disposes it.
''' </summary>
Public Class lorvitroHelp
    Inherits lorvitroBase
    Implements IDisposable

#Region "classBuildDateInfo"
    ' New Public Shared Function BuildDateInfo() function to retrieve build date and time from resource
    ''' <summary>
    ''' Gets the build date and time information from the embedded resource.
    ''' </summary>
    ''' 
    ''' <returns>A string containing the build information.</returns>
    Public Shared Function BuildDateInfo(assemblyType As Type) As String ' Implemented assembly navigation for access to the BuildData.txt
        Try
            ' Get the assembly that contains the given type
            Dim Assembly = System.Reflection.Assembly.GetAssembly(assemblyType)

            ' All failures come back as message text rather than exceptions, so a caller cannot
            ' tell an error from real build data by the return type.
            If Assembly Is Nothing Then Return "Executing assembly not found."

            ' The resource name is the assembly name plus the folder path with dots. For an
            ' assembly named Foo this gives "Foo.Resources.BuildData.txt".
            Dim resourceName As String = $"{Assembly.GetName().Name}.Resources.BuildData.txt"

            ' Read the embedded resource content
            Using stream = Assembly.GetManifestResourceStream(resourceName)
                If stream Is Nothing Then
                    Return "BuildData.txt resource not found."
                End If

                Using reader As New StreamReader(stream, Encoding.UTF8)
                    Dim resourceContent = reader.ReadToEnd()
                    Return resourceContent
                End Using
            End Using
        Catch ex As Exception
            Return $"An error occurred: {ex.Message}"
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Creates a new instance of lorvitroHelp from an auxiliary file.
    ''' </summary>
    ''' <param name="title">The title for the help window.</param>
    ''' <param name="relativeFileName">
    ''' The path to the file, relative to the project library (e.g., 'MyHelp.rtf').
    ''' The 'Resources\HelpContent\' prefix is optional.
    ''' </param>
    ''' <param name="resourceAssemblyType">
    ''' Any Type from the assembly where the help file content lives (e.g., GetType(MainForm)).
    ''' </param>
    ''' <returns>A new lorvitroHelp instance.</returns>
    Public Shared Function FromFile(title As String, relativeFileName As String, resourceAssemblyType As Type) As lorvitroHelp
        Try
            ' The check ignores case and uses backslashes, so "resources\helpcontent\A.rtf" is not
            ' prefixed a second time.
            If Not relativeFileName.StartsWith("Resources\HelpContent\", StringComparison.OrdinalIgnoreCase) Then
                relativeFileName = "Resources\HelpContent\" & relativeFileName
            End If

            ' This throws FileNotFoundException when the file is absent. The catch below turns
            ' that into an error window, so FromFile returns a form instead of throwing for a
            ' missing file.
            Dim filePath As String = ContentLoader.GetContentFilePath(relativeFileName, resourceAssemblyType)

            Return New lorvitroHelp(title, filePath)
        Catch ex As Exception
            ' Create the error content
            Dim errorContent As String
            ' If the prefix was already added, the error page shows the prefixed name. Only ".rtf"
            ' selects RTF; any other extension, or none, gets the HTML page.
            Dim fileExtension As String = Path.GetExtension(relativeFileName).ToLowerInvariant()

            If fileExtension = ".rtf" Then
                errorContent = CreateErrorRtf(relativeFileName, resourceAssemblyType, ex)
            Else
                errorContent = CreateErrorHtml(relativeFileName, resourceAssemblyType, ex)
            End If

            ' Create a help form from the error content
            Return New lorvitroHelp("Help Content Error", errorContent, fileExtension)
        End Try
    End Function

#Region "ErrorDisplay"
    ''' <summary>
    ''' Builds the error message string formatted as RTF.
    ''' </summary>
    Private Shared Function CreateErrorRtf(fileName As String, resourceAssemblyType As Type, ex As Exception) As String
        Dim errorBuilder As New StringBuilder()
        ' This opens the document group. The final "}}" in the last append closes both the italic
        ' group and this group.
        errorBuilder.Append("{\rtf1\ansi\deff0{\fonttbl{\f0 Segoe UI;}}{\colortbl;\red255\green0\blue0;}\pard\fs20 ")
        errorBuilder.Append("{\fs24\b\cf1 Error: Could not load help content.}\par\par")
        errorBuilder.Append("The file could not be found or loaded. Please check the following details:\par\par")
        errorBuilder.Append("{\b File Name Searched For:}\tab " & EscapeRtf(fileName) & "\par")
        errorBuilder.Append("{\b Assembly Searched In:}\tab " & resourceAssemblyType.Assembly.FullName & "\par\par")
        errorBuilder.Append("{\b To fix this, ensure that:}\par")
        errorBuilder.Append("1. The file '{\b " & EscapeRtf(fileName) & "}' exists in the project library: {\b " & resourceAssemblyType.Assembly.GetName().Name & "}.\par")
        errorBuilder.Append("2. The file's '{\b Build Action}' property is set to '{\b Content}'.\par")
        errorBuilder.Append("3. The file's '{\b Copy to Output Directory}' property is set to '{\b Copy if newer}' or '{\b Copy always}'.\par\par")
        ' The message is escaped because braces or backslashes in it would otherwise break the RTF
        ' group structure.
        errorBuilder.Append("{\i Detailed Error: " & EscapeRtf(ex.Message) & "}}")
        Return errorBuilder.ToString()
    End Function

    ''' <summary>
    ''' Escapes characters that have a special meaning in RTF.
    ''' </summary>
    Private Shared Function EscapeRtf(text As String) As String
        If text Is Nothing Then Return String.Empty
        ' Backslashes must be doubled first. Otherwise the backslashes added before braces would
        ' be doubled too. For example, "a{b" becomes "a\{b", not "a\\{b".
        Return text.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}")
    End Function
#End Region

#Region "ErrorDisplay"
    ''' <summary>
    ''' Builds the error message string formatted as HTML.
    ''' </summary>
    Private Shared Function CreateErrorHtml(fileName As String, resourceAssemblyType As Type, ex As Exception) As String
        Dim errorBuilder As New StringBuilder()
        errorBuilder.AppendLine("<html><body style='font-family: Segoe UI, sans-serif; font-size: 10pt;'>")
        errorBuilder.AppendLine("<h2 style='color: #CC0000;'>Error: Could not load help content.</h2>")
        errorBuilder.AppendLine("<p>The file could not be found or loaded. Please check the following details:</p>")
        errorBuilder.AppendLine("<table border='0' style='border-collapse: collapse;'>")
        errorBuilder.AppendLine($"<tr><td style='padding-right: 10px;'><b>File Name Searched For:</b></td><td>{fileName}</td></tr>")
        errorBuilder.AppendLine($"<tr><td style='padding-right: 10px;'><b>Assembly Searched In:</b></td><td>{resourceAssemblyType.Assembly.FullName}</td></tr>")
        errorBuilder.AppendLine("</table><br/>")
        errorBuilder.AppendLine("<b>To fix this, ensure that:</b>")
        errorBuilder.AppendLine("<ol>")
        errorBuilder.AppendLine($"<li>The file '<b>{fileName}</b>' exists in the project library: <b>{resourceAssemblyType.Assembly.GetName().Name}</b>.</li>")
        errorBuilder.AppendLine("<li>The file's '<b>Build Action</b>' property is set to '<b>Content</b>'.</li>")
        errorBuilder.AppendLine("<li>The file's '<b>Copy to Output Directory</b>' property is set to '<b>Copy if newer</b>' or '<b>Copy always</b>'.</li>")
        errorBuilder.AppendLine("</ol>")
        ' SecurityElement.Escape replaces &, <, >, quotes and apostrophes, so the message text
        ' cannot add markup.
        errorBuilder.AppendLine($"<p><i><b>Detailed Error:</b> {System.Security.SecurityElement.Escape(ex.Message)}</i></p>")
        errorBuilder.AppendLine("</body></html>")
        Return errorBuilder.ToString()
    End Function
#End Region


#Region "file handling"
    ''' <summary>
    ''' Creates a Help form from a content file (HTML or RTF).
    ''' </summary>
    Private Sub New(title As String, filePath As String)
        ' This must run first, because helpForm is Nothing until InitializeForm creates it.
        InitializeForm(title)

        If Path.GetExtension(filePath).ToLowerInvariant() = ".rtf" Then
            ' Use RichTextBox for RTF to respect formatting and hyperlinks
            Dim rtfBox As New RichTextBox With {
            .Dock = DockStyle.Fill,
            .ReadOnly = True,
            .BorderStyle = BorderStyle.None
        }
            helpForm.Controls.Add(rtfBox)
            ' Reading Handle forces the native control to be created before content is loaded into
            ' it.
            Dim h As IntPtr = rtfBox.Handle ' Ensure handle is created
            Try
                ' Open the file stream and pass it directly to LoadFile.
                ' This is the most reliable method for RichTextBoxes.
                Using stream As Stream = File.OpenRead(filePath)
                    rtfBox.LoadFile(stream, RichTextBoxStreamType.RichText)
                End Using
            Catch ex As Exception
                ' In this error page, the assembly shown is the one containing lorvitroHelp, and
                ' the file name is the full resolved path.
                rtfBox.Rtf = CreateErrorRtf(filePath, Me.GetType(), ex)
            End Try
        Else
            ' Use WebBrowser for HTML
            Dim webBrowser As New WebBrowser With {
            .Dock = DockStyle.Fill,
            .AllowWebBrowserDrop = False,
            .IsWebBrowserContextMenuEnabled = False,
            .ScriptErrorsSuppressed = True
        }
            helpForm.Controls.Add(webBrowser)
            Try
                ' Navigate using a proper file URI for robustness.
                webBrowser.Navigate(New Uri(filePath).AbsoluteUri)
            Catch ex As Exception
                webBrowser.DocumentText = CreateErrorHtml(filePath, Me.GetType(), ex)
            End Try
        End If
    End Sub
#End Region

#Region "errorHandling"
    ''' <summary>
    ''' Creates a Help form by displaying an error message as formatted RTF or HTML.
    ''' </summary>
    Private Sub New(title As String, errorContent As String, fileExtension As String)
        InitializeForm(title)

        ' Use the appropriate control to display the error content
        If fileExtension = ".rtf" Then
            Dim rtfBox As New RichTextBox With {
            .Dock = DockStyle.Fill,
            .ReadOnly = True,
            .BorderStyle = BorderStyle.None
        }
            helpForm.Controls.Add(rtfBox)
            rtfBox.Rtf = errorContent
        Else
            Dim webBrowser As New WebBrowser With {
                .Dock = DockStyle.Fill,
                .AllowWebBrowserDrop = False,
                .IsWebBrowserContextMenuEnabled = False,
                .ScriptErrorsSuppressed = True
            }
            helpForm.Controls.Add(webBrowser)
            webBrowser.DocumentText = errorContent
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shared helper to initialize the form's properties.
    ''' </summary>
    Private Sub InitializeForm(title As String)
        helpForm = New Form()
        With helpForm
            .Text = title
            .StartPosition = FormStartPosition.CenterParent
            .FormBorderStyle = FormBorderStyle.Sizable
            ' This sets the client area, excluding the border and title bar, to 750 by 500 pixels.
            .ClientSize = New Size(750, 500)
            .ControlBox = True
        End With
    End Sub

    Public Sub ShowDialog()
        ' This blocks until the window closes. It must not be called after Dispose, because
        ' helpForm is set to Nothing there.
        helpForm.ShowDialog()
    End Sub

    '***************************************************************************
#Region "IDisposable Support"

    Private helpForm As Form
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeated calls do nothing after the first.
        If Me.disposedValue Then
            Return
        End If
        If disposing Then
            'dispose of managed resources you create, not the ones passed to you
            If helpForm IsNot Nothing Then
                helpForm.Dispose()
                helpForm = Nothing
            End If
        End If

        Me.disposedValue = True
    End Sub

    ' This code added to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        ' There is no finalizer in this class. This only keeps derived classes from doing
        ' redundant finalization.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "ContentLoader class"
    ''' <summary>
    ''' A private helper class to centralize the logic for locating non-resource
    ''' content files based on a specified assembly type.
    ''' </summary>
    Private NotInheritable Class ContentLoader
        Private Sub New()
        End Sub

        Public Shared Function GetContentFilePath(relativeFilePath As String, contentAssemblyType As Type) As String
            Dim executingAssembly As Assembly = Reflection.Assembly.GetAssembly(contentAssemblyType)

            If executingAssembly IsNot Nothing Then
                ' Content files are looked up beside the assembly file, so they must be copied to
                ' the output folder next to it.
                Dim assemblyUri As Uri = New Uri(executingAssembly.Location)
                Dim assemblyDirectory As String = Path.GetDirectoryName(assemblyUri.LocalPath)

                If assemblyDirectory IsNot Nothing Then
                    Dim fullPath As String = Path.Combine(assemblyDirectory, relativeFilePath)
                    If Not File.Exists(fullPath) Then
                        Throw New FileNotFoundException($"Content file not found. The path '{fullPath}' does not exist.", fullPath)
                    End If
                    Return fullPath
                End If
            End If
            ' This is reached only when the assembly or its directory cannot be resolved.
            Throw New FileNotFoundException("Failed to resolve content assembly directory.")
        End Function
    End Class
#End Region


#Region "class status"
    Public ReadOnly Property ChildStatus() As lorvitroStack
        Get
            Dim returnStack As New lorvitroStack
            returnStack.PushSep("lorvitroHelp", lorvitroStack.eSepType.maj)
            returnStack.PushStatus("Title", helpForm.Text, 21)
            Return returnStack
        End Get
    End Property
#End Region

End Class
