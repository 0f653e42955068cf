Imports System.IO

''' <summary>
''' Shared helpers for paths, files, prompts and binary reads, called across the parts.
''' </summary>
Public Module modHelpers

    Public Enum eSaveType
        CSV
        TXT
    End Enum

    Private ReadOnly PathSeparators As Char() = {"\"c, "/"c}

    ''' <summary>
    ''' The last node of a path; with nameonly, without its extension.
    ''' </summary>
    Public Function filepart(ByVal value As String, Optional nameonly As Boolean = False) As String
        Dim name As String = value.TrimEnd(PathSeparators)
        name = name.Substring(name.LastIndexOfAny(PathSeparators) + 1)
        If nameonly AndAlso name.Contains(".") Then name = name.Substring(0, name.LastIndexOf("."c))
        Return name
    End Function

    ''' <summary>
    ''' The name of the node parent levels above the last one: 0 is the last node itself.
    ''' </summary>
    Public Function folderpart(ByVal value As String, Optional parent As Integer = 1) As String
        Dim nodes As String() = value.Split(PathSeparators, StringSplitOptions.RemoveEmptyEntries)
        Dim index As Integer = nodes.Length - 1 - parent
        Return If(index >= 0, nodes(index), String.Empty)
    End Function

    Public Function foldernodes(ByVal path As String) As Integer
        Return path.Split(PathSeparators, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    ''' <summary>
    ''' An open-file dialog on dir; an empty string when cancelled.
    ''' </summary>
    Public Function SelectFile(dir As String, filter As String, title As String) As String
        Using dialog As New OpenFileDialog With {.InitialDirectory = dir, .Filter = filter, .Title = title}
            Return If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName, String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Writes the lines to ifile, appended or anew; CSV and TXT are both plain lines.
    ''' </summary>
    Public Sub SaveAsFile(savetype As eSaveType, lines As List(Of String), ifile As String, Optional append As Boolean = False)
        Directory.CreateDirectory(Path.GetDirectoryName(ifile))
        Using writer As New StreamWriter(ifile, append)
            For Each line In lines
                writer.WriteLine(line)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Reads a big-endian 16-bit integer, as ILDA files store their coordinates.
    ''' </summary>
    Public Function ReadInt16BE(reader As BinaryReader) As Short
        Dim bytes As Byte() = reader.ReadBytes(2)
        If bytes.Length < 2 Then Throw New EndOfStreamException()
        Return CShort((CInt(bytes(0)) << 8 Or bytes(1)) - If(bytes(0) >= 128, 65536, 0))
    End Function

    ''' <summary>
    ''' A modal list to choose one item; the chosen text, or an empty string when cancelled.
    ''' </summary>
    Public Function PromptForSelection(items As IEnumerable(Of String), caption As String, promptLabel As String,
                                       Optional owner As IWin32Window = Nothing, Optional defaultItem As String = "") As String
        Using dialog As New Form With {.Text = caption, .Width = 360, .Height = 320, .StartPosition = FormStartPosition.CenterParent,
                                       .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
            Dim label As New Label With {.Text = promptLabel, .Dock = DockStyle.Top}
            Dim list As New ListBox With {.Dock = DockStyle.Fill}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            list.Items.AddRange(items.Cast(Of Object).ToArray())
            If list.Items.Contains(defaultItem) Then list.SelectedItem = defaultItem
            AddHandler list.DoubleClick, Sub() dialog.DialogResult = DialogResult.OK
            dialog.Controls.AddRange({list, label, ok})
            dialog.AcceptButton = ok
            If dialog.ShowDialog(owner) = DialogResult.OK AndAlso list.SelectedItem IsNot Nothing Then
                Return list.SelectedItem.ToString()
            End If
            Return String.Empty
        End Using
    End Function

    ''' <summary>
    ''' Picks one of the options; its 1-based number, or 0 when cancelled.
    ''' </summary>
    Public Function PromptForChoice(prompt As String, title As String, options As String(), defaultChoice As Integer,
                                    Optional owner As IWin32Window = Nothing) As Integer
        Dim defaultItem As String = If(defaultChoice >= 1 AndAlso defaultChoice <= options.Length, options(defaultChoice - 1), "")
        Return Array.IndexOf(options, PromptForSelection(options, title, prompt, owner, defaultItem)) + 1
    End Function

    ''' <summary>
    ''' Offers the files in folder that match pattern; the chosen full path, or an empty string.
    ''' </summary>
    Public Function PromptForFile(folder As String, pattern As String, caption As String, promptLabel As String,
                                  Optional owner As IWin32Window = Nothing) As String
        If Not Directory.Exists(folder) Then Return String.Empty
        Dim files = Directory.GetFiles(folder, pattern)
        Dim selected As String = PromptForSelection(files.Select(Function(f) filepart(f)), caption, promptLabel, owner)
        Return If(selected = String.Empty, String.Empty, files.First(Function(f) filepart(f) = selected))
    End Function

    ''' <summary>
    ''' Asks the system to eject a removable drive. Windows only; elsewhere the card is left mounted.
    ''' </summary>
    Public Sub EjectUsbDrive(driveroot As String)
        If Not WinEnviron.isWindows Then Return
        Dim letter As String = driveroot.TrimEnd(PathSeparators)
        Interaction.CreateObject("Shell.Application").Namespace(17).ParseName(letter).InvokeVerb("Eject")
    End Sub

    ''' <summary>
    ''' The kinds of number PromptForNumber asks for.
    ''' </summary>
    Public Enum eNumberType
        [Integer]
        HardwareDMX
    End Enum

    ''' <summary>
    ''' Bytes from comma-separated values, as clsChannels.CommandString gives them ("0,255,12").
    ''' </summary>
    Public Function StringToBytes(value As String) As Byte()
        Return value.Split(","c).Select(Function(v) CByte(Math.Min(255, Math.Max(0, CInt(Val(v)))))).ToArray()
    End Function

    ''' <summary>
    ''' Asks for a text; the default when cancelled. With required, an empty answer is asked again.
    ''' </summary>
    Public Function PromptForString(prompt As String, title As String, defaultValue As String,
                                    Optional owner As IWin32Window = Nothing, Optional required As Boolean = False) As String
        Do
            Using dialog As New Form With {.Text = title, .Width = 360, .Height = 140, .StartPosition = FormStartPosition.CenterParent,
                                           .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
                Dim label As New Label With {.Text = prompt, .Dock = DockStyle.Top}
                Dim box As New TextBox With {.Text = defaultValue, .Dock = DockStyle.Top}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                dialog.Controls.AddRange({box, label, ok})
                dialog.AcceptButton = ok
                If dialog.ShowDialog(owner) <> DialogResult.OK Then Return defaultValue
                If Not required OrElse box.Text.Trim <> "" Then Return box.Text
            End Using
        Loop
    End Function

    ''' <summary>
    ''' Asks for a whole number between minimum and maximum; the given value when cancelled.
    ''' </summary>
    Public Function PromptForNumber(prompt As String, title As String, value As Decimal, numbertype As eNumberType,
                                    minimum As Decimal, maximum As Decimal, Optional owner As IWin32Window = Nothing) As Decimal
        Using dialog As New Form With {.Text = title, .Width = 360, .Height = 140, .StartPosition = FormStartPosition.CenterParent,
                                       .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
            Dim label As New Label With {.Text = prompt, .Dock = DockStyle.Top}
            Dim box As New NumericUpDown With {.Minimum = minimum, .Maximum = maximum, .Dock = DockStyle.Top,
                                               .Value = Math.Min(maximum, Math.Max(minimum, value)), .Hexadecimal = False}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            dialog.Controls.AddRange({box, label, ok})
            dialog.AcceptButton = ok
            If dialog.ShowDialog(owner) = DialogResult.OK Then Return box.Value
            Return value
        End Using
    End Function

    ''' <summary>
    ''' Shows a list of names in a modal box, or emptyMessage when there are none.
    ''' </summary>
    Public Sub DisplayList(items As IEnumerable(Of String), title As String, promptLabel As String,
                           Optional owner As IWin32Window = Nothing, Optional emptyMessage As String = "")
        If items Is Nothing OrElse Not items.Any() Then
            MessageBox.Show(owner, emptyMessage, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        PromptForSelection(items, title, promptLabel, owner)
    End Sub

    ''' <summary>
    ''' Gives the containers of a form (panels, group boxes, tab pages) the form's own colours.
    ''' </summary>
    Public Sub ApplyTheme(root As Control)
        For Each child As Control In root.Controls
            If TypeOf child Is Panel OrElse TypeOf child Is GroupBox OrElse TypeOf child Is TabPage Then
                child.BackColor = root.BackColor
                child.ForeColor = root.ForeColor
            End If
            ApplyTheme(child)
        Next
    End Sub

End Module
