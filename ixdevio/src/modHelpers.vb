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
    ''' Asks for a text; Nothing when cancelled. With required, an empty answer is asked again.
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
                If dialog.ShowDialog(owner) <> DialogResult.OK Then Return Nothing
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

    ''' <summary>
    ''' What a prompt gave back: the button that closed it, and the title and length typed in.
    ''' </summary>
    Public Class PromptResult
        Public Property Result As DialogResult = DialogResult.Cancel
        Public Property Title As String = ""
        Public Property Length As Double
    End Class

    ''' <summary>
    ''' What an editor is asked to do on opening: leave, make a new entry or load one.
    ''' </summary>
    Public Enum eEditAction
        doExit
        doNew
        doLoad
    End Enum

    ''' <summary>
    ''' Asks whether to create a new entity, load an existing one or leave.
    ''' </summary>
    Public Function PromptForAction(entityname As String, title As String, Optional owner As IWin32Window = Nothing) As eEditAction
        Select Case PromptForChoice($"{entityname}: what would you like to do?", title, {"New " & entityname, "Load " & entityname, "Exit"}, 1, owner)
            Case 1 : Return eEditAction.doNew
            Case 2 : Return eEditAction.doLoad
            Case Else : Return eEditAction.doExit
        End Select
    End Function

    ''' <summary>
    ''' Asks for the title of an entry of the given type.
    ''' </summary>
    Public Function PromptForTitle(entrytype As ShowRepository.eEntryType, Optional owner As IWin32Window = Nothing, Optional defaultTitle As String = "") As PromptResult
        Dim result As New PromptResult
        Dim title As String = PromptForString($"Enter the {entrytype} title:", $"{entrytype} Title", defaultTitle, owner)
        If title IsNot Nothing AndAlso title.Trim <> "" Then
            result.Title = title.Trim
            result.Result = DialogResult.OK
        End If
        Return result
    End Function

    ''' <summary>
    ''' Asks for the title and the length of a new entry: seconds for songs and scene lists, the
    ''' number of songs for set lists, the channel count for devices.
    ''' </summary>
    Public Function PromptForEntry(entrytype As ShowRepository.eEntryType, Optional owner As IWin32Window = Nothing) As PromptResult
        Dim result As PromptResult = PromptForTitle(entrytype, owner)
        If result.Result <> DialogResult.OK Then Return result
        Select Case entrytype
            Case ShowRepository.eEntryType.Song, ShowRepository.eEntryType.SceneList
                Dim length As Double? = PromptForTimeString("Enter the length (Format: 'mm:ss.xx' or 'sss.xx'):", $"{entrytype} Length", 180, 1, 3600, owner)
                If Not length.HasValue Then result.Result = DialogResult.Cancel Else result.Length = length.Value
            Case ShowRepository.eEntryType.SetList, ShowRepository.eEntryType.Device
                result.Length = PromptForNumber(If(entrytype = ShowRepository.eEntryType.Device, "Number of channels:", "Number of songs:"),
                                                $"{entrytype} Length", 1, eNumberType.Integer, 1, 512, owner)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Reads a time as seconds from 'ss.xx', 'mm:ss.xx' or 'mm.ss.xx'.
    ''' </summary>
    Public Function TryParseTime(text As String, ByRef seconds As Double) As Boolean
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Dim parts As String() = text.Trim.Split(":"c)
        If parts.Length = 1 AndAlso text.Split("."c).Length = 3 Then
            Dim dotted As String() = text.Trim.Split("."c)
            parts = {dotted(0), dotted(1) & "." & dotted(2)}
        End If
        Dim minutes As Double = 0, secs As Double
        If parts.Length > 2 Then Return False
        If parts.Length = 2 AndAlso Not Double.TryParse(parts(0), Globalization.NumberStyles.Float, inv, minutes) Then Return False
        If Not Double.TryParse(parts(parts.Length - 1), Globalization.NumberStyles.Float, inv, secs) Then Return False
        seconds = minutes * 60 + secs
        Return True
    End Function

    ''' <summary>
    ''' Asks for a time between minimum and maximum seconds; Nothing when cancelled.
    ''' </summary>
    Public Function PromptForTimeString(prompt As String, title As String, current As Double, minimum As Double, maximum As Double,
                                        Optional owner As IWin32Window = Nothing) As Double?
        Dim text As String = TimeSpan.FromSeconds(current).ToString("mm\:ss\.ff")
        Do
            Dim answer As String = PromptForString(prompt, title, text, owner)
            If answer Is Nothing Then Return Nothing
            Dim seconds As Double
            If TryParseTime(answer, seconds) AndAlso seconds >= minimum AndAlso seconds <= maximum Then Return seconds
            If MessageBox.Show(owner, $"Enter a time between {minimum} and {maximum} seconds.", title, MessageBoxButtons.RetryCancel) = DialogResult.Cancel Then Return Nothing
            text = answer
        Loop
    End Function

    ''' <summary>
    ''' Asks how a set list entry goes on: by hand or after its delay.
    ''' </summary>
    Public Function PromptForCommand(prompt As String, title As String, Optional owner As IWin32Window = Nothing) As SetList.SetListEntry.eSetListAction
        Return If(PromptForChoice(prompt, title, {"Manual", "Timed"}, 1, owner) = 2,
                  SetList.SetListEntry.eSetListAction.Timed, SetList.SetListEntry.eSetListAction.Manual)
    End Function

    ''' <summary>
    ''' Makes the text boxes in container open an editor on click instead of taking typing; with
    ''' enabled False they are left to plain typing.
    ''' </summary>
    Public Sub ConfigureClickToEdit(container As Control, enabled As Boolean, Optional tip As ToolTip = Nothing, Optional hint As String = "")
        For Each child As Control In container.Controls
            Dim box = TryCast(child, TextBox)
            If box IsNot Nothing Then
                box.ReadOnly = enabled
                box.Cursor = If(enabled, Cursors.Hand, Cursors.IBeam)
                If tip IsNot Nothing Then tip.SetToolTip(box, If(enabled, hint, ""))
            End If
            ConfigureClickToEdit(child, enabled, tip, hint)
        Next
    End Sub

    ''' <summary>
    ''' Edits the number in box with a prompt; an empty box starts from defaultValue.
    ''' </summary>
    Public Sub EditNumberTextBox(box As TextBox, prompt As String, Optional title As String = "", Optional defaultValue As Decimal = 0,
                                 Optional minimum As Decimal = 0, Optional maximum As Decimal = 100, Optional format As String = "",
                                 Optional owner As IWin32Window = Nothing)
        Dim current As Decimal = defaultValue
        If box.Text.Trim <> "" Then Decimal.TryParse(box.Text, current)
        box.Text = PromptForNumber(prompt, If(title = "", prompt, title), current, eNumberType.Integer, minimum, maximum, owner).ToString(format)
    End Sub

    ''' <summary>
    ''' Edits the number in box within the setting's range; an empty box starts from its default.
    ''' An answer that is not a T in range leaves the box as it was.
    ''' </summary>
    Public Sub EditNumberTextBox(Of T As {IComparable, IFormattable, IConvertible})(box As TextBox, setting As clsILDA.IldaSetting(Of T), Optional owner As IWin32Window = Nothing)
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Dim current As String = If(box.Text.Trim = "", setting.DefaultValue.ToString(Nothing, inv), box.Text)
        Dim answer As String = PromptForString(setting.Prompt, setting.Name, current, owner, True)
        If answer Is Nothing Then Return
        Dim value As Decimal
        If Decimal.TryParse(answer, Globalization.NumberStyles.Float, inv, value) AndAlso value >= setting.MinValueDec AndAlso value <= setting.MaxValueDec _
           AndAlso (setting.AllowDecimals OrElse value = Math.Truncate(value)) Then
            box.Text = Convert.ToString(Convert.ChangeType(value, GetType(T), inv), inv)
        Else
            MessageBox.Show(owner, $"Enter a value from {setting.MinValueDec} to {setting.MaxValueDec}.", setting.Name)
        End If
    End Sub

    ''' <summary>
    ''' Edits the text in box with a prompt; an empty box starts from defaultValue.
    ''' </summary>
    Public Sub EditStringTextBox(box As TextBox, prompt As String, defaultValue As String, allowEmpty As Boolean, Optional owner As IWin32Window = Nothing)
        box.Text = If(PromptForString(prompt, box.Name, If(box.Text = "", defaultValue, box.Text), owner, Not allowEmpty), box.Text)
    End Sub

End Module
