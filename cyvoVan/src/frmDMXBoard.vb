' Shows the 512 channels of one DMX universe as a 32 by 16 grid of labels and runs in one of three
' modes. Map only displays who occupies each channel, Select lets the user pick a start address
' with enough free channels for a target device, and Board edits a caller-supplied byte buffer in
' place. Both constructors set the mode and then call InitCommon, which builds the grid once.
' After that, LoadPatch is the single repaint routine. It rebuilds the per-channel occupancy lists
' from the repository, then the legend, then every label's colour, text and tooltip, and it is
' called again after each selection or value change.
Option Strict On
Imports ixdevio

Public Class frmDMXBoard
    ''' <summary>
    ''' One label per channel, indexed by channel minus one (0 to 511). LoadPatch restyles these
    ''' labels and never recreates them.
    ''' </summary>
    Private ReadOnly _channelLabels(511) As Label
    ''' <summary>
    ''' Indexed by channel number 1 to 512, so element 0 stays Nothing. Each list holds the names of
    ''' the devices patched onto that channel. In Select mode the target device itself is left out,
    ''' so its current address does not block it.
    ''' </summary>
    Private ReadOnly _otherPatchMap(512) As List(Of String)

    ''' <summary>
    ''' Legend and cell colours are handed out by first appearance in the patch list and wrap with
    ''' Mod. With these 18 entries, the 19th distinct device reuses the first colour.
    ''' </summary>
    Private ReadOnly _devicePalette As Color() = {
        Color.FromArgb(100, 180, 255),
        Color.FromArgb(120, 220, 120),
        Color.FromArgb(200, 150, 255),
        Color.FromArgb(255, 230, 100),
        Color.FromArgb(100, 220, 220),
        Color.FromArgb(255, 180, 120),
        Color.FromArgb(255, 160, 210),
        Color.FromArgb(180, 230, 90),
        Color.FromArgb(150, 210, 255),
        Color.FromArgb(220, 180, 255),
        Color.FromArgb(160, 240, 200),
        Color.FromArgb(255, 200, 160),
        Color.FromArgb(240, 200, 80),
        Color.FromArgb(150, 170, 240),
        Color.FromArgb(100, 220, 170),
        Color.FromArgb(220, 140, 220),
        Color.FromArgb(120, 240, 255),
        Color.FromArgb(255, 210, 80)
    }

    Private ReadOnly _pnlGrid As New Panel
    Private ReadOnly _pnlLegend As New FlowLayoutPanel
    Private ReadOnly _toolTip As New ToolTip()

    Private Shared ReadOnly AvailableColor As Color = Color.FromArgb(225, 250, 225)
    Private Shared ReadOnly SelectedColor As Color = Color.DodgerBlue
    Private Shared ReadOnly FontRegular As New Font("Segoe UI", 6.5F, FontStyle.Regular)
    Private Shared ReadOnly FontBoard As New Font("Segoe UI", 5.75F, FontStyle.Regular)
    Private Shared ReadOnly FontBold As New Font("Segoe UI", 6.5F, FontStyle.Bold)
    Private Shared ReadOnly FontLegend As New Font("Microsoft Sans Serif", 6, FontStyle.Regular)
    Private Shared ReadOnly FontLegendBold As New Font("Microsoft Sans Serif", 6, FontStyle.Bold)

    ''' <summary>
    ''' Set only in the constructors. Select is used only when a target device exists and needs at
    ''' least one channel, which is why ConfigureModeButtons can read _targetDevice without a null
    ''' check.
    ''' </summary>
    Private ReadOnly _mode As eBoardMode = eBoardMode.Map

    ' ---- Mode: Map / Select (device-centric) ----
    Private ReadOnly _targetDevice As Device
    ''' <summary>
    ''' Width of the block being placed. CanPlaceAt checks channels start to start + _channelsNeeded
    ''' - 1 against it.
    ''' </summary>
    Private ReadOnly _channelsNeeded As Integer = 0
    ''' <summary>
    ''' Starts at the device's existing address and is later replaced only by a left-click that
    ''' passes CanPlaceAt. Values below 1 never count as placeable.
    ''' </summary>
    Private _selectedAddress As Integer = -1

    ' ---- Mode: Board (live buffer) ----
    Private ReadOnly _dmxBuffer As Byte()
    ''' <summary>
    ''' Optional callback run after any byte of _dmxBuffer changes, so the owner can react to edits
    ''' made directly in its own array.
    ''' </summary>
    Private ReadOnly _onBufferChanged As Action

    Private Enum eBoardMode
        Map
        [Select]
        Board
    End Enum

    ''' <summary>
    ''' Map / Select mode, based on an existing (or new) device.
    ''' </summary>
    Public Sub New(Optional targetDevice As Device = Nothing, Optional channelCountOverride As Integer = 0)
        InitializeComponent()

        ' A positive channelCountOverride wins over the device's channel count. If neither gives a
        ' count above zero, the form falls back to read-only Map mode.
        _targetDevice = targetDevice
        If _targetDevice IsNot Nothing Then
            If channelCountOverride > 0 Then
                _channelsNeeded = channelCountOverride
            ElseIf _targetDevice.Channels IsNot Nothing Then
                _channelsNeeded = _targetDevice.Channels.Count
            End If
            _selectedAddress = _targetDevice.DeviceAddress
            _mode = If(_channelsNeeded > 0, eBoardMode.Select, eBoardMode.Map)
        Else
            _mode = eBoardMode.Map
        End If
        InitCommon()
    End Sub

    ''' <summary>
    ''' Board mode, which allows manual DMX editing.
    ''' </summary>
    Public Sub New(ByVal dmxBuffer As Byte(), Optional onBufferChanged As Action = Nothing)
        InitializeComponent()

        ' Channel n is read and written at index n - 1, so at least 512 bytes are needed. The
        ' array is kept rather than copied, so every edit lands in the caller's buffer.
        If dmxBuffer Is Nothing OrElse dmxBuffer.Length < 512 Then
            Throw New ArgumentException("A 512-byte DMX buffer is required for Board mode.", NameOf(dmxBuffer))
        End If

        _dmxBuffer = dmxBuffer
        _onBufferChanged = onBufferChanged
        _mode = eBoardMode.Board
        InitCommon()
    End Sub

    Public ReadOnly Property SelectedAddress As Integer
        Get
            Return _selectedAddress
        End Get
    End Property

    ''' <summary>
    ''' The order matters. The occupancy lists must exist before LoadPatch clears them,
    ''' InitializeFormProperties sets a default title that ConfigureModeButtons then overrides, and
    ''' BuildChannelGrid must fill _channelLabels before LoadPatch styles them.
    ''' </summary>
    Private Sub InitCommon()
        For i = 1 To 512
            _otherPatchMap(i) = New List(Of String)
        Next i

        InitializeFormProperties()
        AddHandler Disposed, Sub(s, e) _toolTip.Dispose()
        ConfigureModeButtons()
        modHelpers.ApplyTheme(Me)
        BuildChannelGrid()
        LoadPatch()
    End Sub

    ''' <summary>
    ''' True only in Select mode, when the whole block fits inside 1..512 and every channel in it is
    ''' free of other devices. For example, with 6 channels needed, start 507 covers 507-512 and can
    ''' pass, but start 508 would reach 513 and fails.
    ''' </summary>
    Private Function CanPlaceAt(startChannel As Integer) As Boolean
        If _mode <> eBoardMode.Select OrElse startChannel < 1 OrElse startChannel + _channelsNeeded - 1 > 512 Then
            Return False
        End If

        For ch = startChannel To startChannel + _channelsNeeded - 1
            If _otherPatchMap(ch).Count > 0 Then Return False
        Next ch

        Return True
    End Function

    ''' <summary>
    ''' Places label i at column i Mod 32 and row i \ 32 on a 30-pixel pitch with 28-pixel cells.
    ''' The 32 by 16 layout fills the 960x480 panel exactly. The first styling is a placeholder,
    ''' since LoadPatch repaints every label straight afterwards.
    ''' </summary>
    Private Sub BuildChannelGrid()
        _pnlGrid.SuspendLayout()

        For i = 0 To 511
            Dim columnIndex = i Mod 32
            Dim rowIndex = i \ 32
            Dim channelNum = i + 1

            Dim lblChannel As New Label With {
                .Width = 28,
                .Height = 28,
                .Left = (columnIndex * 30) + 2,
                .Top = (rowIndex * 30) + 2,
                .Text = channelNum.ToString(),
                .TextAlign = ContentAlignment.MiddleCenter,
                .Font = FontRegular,
                .ForeColor = Drawing.Color.DimGray,
                .BackColor = Drawing.Color.LightGray,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = channelNum
            }

            AddHandler lblChannel.MouseClick, AddressOf ChannelLabel_MouseClick
            _toolTip.SetToolTip(lblChannel, $"Channel {channelNum}: Unused")

            _channelLabels(i) = lblChannel
            _pnlGrid.Controls.Add(lblChannel)
        Next i

        _pnlGrid.ResumeLayout()
    End Sub

    Private Sub ChannelLabel_MouseClick(sender As Object, e As MouseEventArgs)
        ' The channel number comes from the label's Tag, set in BuildChannelGrid. Map mode matches
        ' no case, so clicks there do nothing.
        Dim channelNum = CType(DirectCast(sender, Label).Tag, Integer)

        Select Case _mode
            Case eBoardMode.Select
                If e.Button = MouseButtons.Left Then
                    If CanPlaceAt(channelNum) Then
                        _selectedAddress = channelNum
                        LoadPatch()
                    Else
                        System.Media.SystemSounds.Beep.Play()
                    End If
                End If
            ' In Board mode a right-click always edits the single byte. A left-click edits the
            ' byte on a free channel and opens the device editor on a patched one.
            Case eBoardMode.Board
                If (e.Button = MouseButtons.Right) Then
                    EditChannelValue(channelNum)
                ElseIf (e.Button = MouseButtons.Left) Then
                    If (_otherPatchMap(channelNum).Count = 0) Then
                        EditChannelValue(channelNum)
                    Else
                        EditDeviceInCueDMX(channelNum)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the prompt caption from the occupancy list. When the repository resolves the channel
    ''' to a DMX-eligible device, it instead shows the device's relative channel and its function.
    ''' For example, a device at address 10 clicked on channel 12 shows Ch 3.
    ''' </summary>
    Private Sub EditChannelValue(channelNum As Integer)
        Dim currentValue = CInt(_dmxBuffer(channelNum - 1))
        Dim labelText As String
        If _otherPatchMap(channelNum).Count = 0 Then
            labelText = $"Channel {channelNum} (Unassigned):"
        Else
            labelText = $"Channel {channelNum} ({String.Join(", ", _otherPatchMap(channelNum))}):"
            Dim labelDev = ShowRepository.Current.GetDMXDeviceByChannel(channelNum)
            If labelDev IsNot Nothing AndAlso labelDev.DMXEligible Then
                Dim labelChNum As Integer = 1 + (channelNum - labelDev.DeviceAddress)
                If labelDev.Channels IsNot Nothing AndAlso labelDev.Channels.ContainsChannel(labelChNum) Then
                    Dim sFunction = labelDev.Channels.Channel(labelChNum).ChannelFunction
                    labelText = $"{labelDev.EntityName} - Ch {labelChNum} ({sFunction})"
                End If
            End If
        End If
        Dim newValue = modHelpers.PromptForNumber(labelText, $"Edit DMX Channel {channelNum}", currentValue, modHelpers.eNumberType.HardwareDMX, 0, 100, Me)

        ' Clamping to 0..255 keeps CByte from overflowing. The buffer, callback and repaint are
        ' touched only when the value actually changes.
        Dim byteValue = CByte(Math.Min(255, Math.Max(0, CInt(newValue))))
        If byteValue <> _dmxBuffer(channelNum - 1) Then
            _dmxBuffer(channelNum - 1) = byteValue
            _onBufferChanged?.Invoke()
            LoadPatch()
        End If
    End Sub

    ''' <summary>
    ''' Opens the cue DMX editor for the one device on the clicked channel, working on that device's
    ''' slice of the live buffer. The first checks repeat the occupancy test because the method can
    ''' be reached on its own.
    ''' </summary>
    Private Sub EditDeviceInCueDMX(channelNum As Integer)
        If _otherPatchMap(channelNum).Count = 0 Then
            System.Media.SystemSounds.Beep.Play()
            Return
        End If

        ' Two or more names on a channel mean an address conflict. Editing is refused because the
        ' repository lookup could only return one of the devices.
        If _otherPatchMap(channelNum).Count > 1 Then
            Dim devList = String.Join(", ", _otherPatchMap(channelNum))
            MessageBox.Show(Me, $"Channel {channelNum} has overlapping devices ({devList}). Resolve the address conflict before editing.",
                "DMX Conflict", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim dev = ShowRepository.Current.GetDMXDeviceByChannel(channelNum)
        If dev Is Nothing OrElse Not dev.DMXEligible OrElse
           dev.Channels Is Nothing OrElse dev.Channels.Count = 0 Then
            Return
        End If

        ' DeviceAddress is 1-based and the buffer is 0-based. A device at address 10 with 4
        ' channels maps to indexes 9 to 12.
        Dim patchStart As Integer = dev.DeviceAddress - 1
        Dim patchCount As Integer = dev.Channels.Count

        ' Stops silently if the device's block would run past the end of the buffer. This covers
        ' devices patched near channel 512 with more channels than remain.
        If patchStart < 0 OrElse patchStart + patchCount > _dmxBuffer.Length Then
            Return
        End If

        ' Snapshot of the device's bytes before the dialog opens. It seeds the cue's
        ' comma-separated DMX string and is written back if the dialog is cancelled.
        Dim originalBytes(patchCount - 1) As Byte
        Array.Copy(_dmxBuffer, patchStart, originalBytes, 0, patchCount)
        Dim csv As String = String.Join(",", originalBytes)

        Dim cue As ShowCue
        ' The cue type depends on DMXSDEligible. Both variants receive identical fields: device
        ' name, slot 1, Show action and the snapshot string.
        If dev.DMXSDEligible Then
            Dim sdCue = New DMXSDCue()
            sdCue.DeviceName = dev.EntityName
            sdCue.Slot = 1
            sdCue.Action = ShowCue.eCueAction.Show
            sdCue.DMXString = csv
            cue = sdCue
        Else
            Dim dmxCue = New DMXCue()
            dmxCue.DeviceName = dev.EntityName
            dmxCue.Slot = 1
            dmxCue.Action = ShowCue.eCueAction.Show
            dmxCue.DMXString = csv
            cue = dmxCue
        End If

        ' Writes at most patchCount bytes starting at the device's offset, bounded by both the
        ' incoming array and the remaining buffer space. Null or empty input changes nothing and
        ' does not fire the callback. The same delegate is handed to the dialog and used here for
        ' the final result.
        Dim applyChanges = New Action(Of Byte())(
            Sub(newBytes As Byte())
                If newBytes IsNot Nothing Then
                    Dim copyLen = Math.Min(patchCount, Math.Min(newBytes.Length, _dmxBuffer.Length - patchStart))
                    If copyLen > 0 Then
                        Array.Copy(newBytes, 0, _dmxBuffer, patchStart, copyLen)
                        _onBufferChanged?.Invoke()
                    End If
                End If
            End Sub)

        ' OK commits the dialog's result bytes and repaints the grid. Any other result restores
        ' the snapshot, which reverts bytes written through applyChanges while the dialog was
        ' open.
        Using dlg = New frmCueDMX(cue, dev, True, applyChanges)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                applyChanges(dlg.ResultBytes)
                LoadPatch()
            Else
                applyChanges(originalBytes)
            End If
        End Using
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnsave.Click
        ' Saving requires Select mode and a start address that still passes CanPlaceAt. Setting
        ' DialogResult to OK then closes the modal form, and the caller reads SelectedAddress.
        If _mode <> eBoardMode.Select OrElse Not CanPlaceAt(_selectedAddress) Then
            MessageBox.Show(Me, $"Please select a green start channel with {_channelsNeeded} consecutive free channels.",
                "Invalid DMX Address", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub

    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        Me.Close()
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.DMX)
    End Sub

    ''' <summary>
    ''' Select mode shows Save and Cancel wired to Enter and Esc. The other modes show only the End
    ''' button, which serves as the Esc target.
    ''' </summary>
    Private Sub ConfigureModeButtons()
        Dim isSelectMode As Boolean = (_mode = eBoardMode.Select)
        ButtonEnd.Visible = Not isSelectMode
        btnsave.Visible = isSelectMode
        btncancel.Visible = isSelectMode

        Select Case _mode
            Case eBoardMode.Select
                Dim devName As String = If(String.IsNullOrWhiteSpace(_targetDevice.EntityName), "Device", _targetDevice.EntityName)
                Me.Text = $"Select DMX Address - {devName} ({_channelsNeeded} ch)"
                Me.AcceptButton = btnsave
                Me.CancelButton = btncancel
            Case eBoardMode.Board
                Me.Text = "DMX Live Board (512 Channels - Right-Click Channel to Edit)"
                Me.AcceptButton = Nothing
                Me.CancelButton = ButtonEnd
            Case Else
                Me.Text = "DMX Universe Patch Map (512 Channels)"
                Me.AcceptButton = Nothing
                Me.CancelButton = ButtonEnd
        End Select
    End Sub

    ''' <summary>
    ''' Fixed dialog with no control box, so the form can only be closed through its own buttons.
    ''' The grid panel is sized to the 32 by 16 cell layout, and the legend sits below it.
    ''' </summary>
    Private Sub InitializeFormProperties()
        Me.Text = "DMX Universe Patch Map (512 Channels)"
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(990, 575)
        Me.BackColor = SystemColors.Control

        With _toolTip
            .AutoPopDelay = 10000
            .InitialDelay = 150
            .ReshowDelay = 100
            .IsBalloon = False
        End With

        With _pnlGrid
            .Location = New Point(10, 10)
            .Size = New Size(960, 480)
            .BackColor = SystemColors.ControlDark
        End With
        Me.Controls.Add(_pnlGrid)

        With _pnlLegend
            .Location = New Point(10, 495)
            .Size = New Size(600, 55)
            .AutoScroll = True
            .WrapContents = True
            .FlowDirection = FlowDirection.LeftToRight
            .BackColor = Color.Transparent
        End With
        Me.Controls.Add(_pnlLegend)
    End Sub

    ''' <summary>
    ''' Three passes in order: rebuild the occupancy lists, then the legend, then every cell. The
    ''' cell pass depends on deviceColors from the legend pass having an entry for every name the
    ''' first pass stored.
    ''' </summary>
    Public Sub LoadPatch()
        ' Keys are compared case-insensitively, the same way the target device is matched. Device
        ' names differing only in case therefore share one colour and one legend entry.
        Dim deviceColors As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase)
        Dim patchList = DMXRepository.Current.DMXMaps()
        Dim selfDeviceName = If(_targetDevice IsNot Nothing, _targetDevice.EntityName, String.Empty)

        For i = 1 To 512
            _otherPatchMap(i).Clear()
        Next i

        Dim hasConflict = False
        For Each devicePatch In patchList
            ' In Select mode the target device's own patch entry is skipped, so it can be moved
            ' onto or across its current channels.
            If _mode = eBoardMode.Select AndAlso
           Not String.IsNullOrEmpty(selfDeviceName) AndAlso
           devicePatch.DeviceName.Equals(selfDeviceName, StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            For offset = 0 To devicePatch.ChannelCount - 1
                Dim absChannel As Integer = devicePatch.StartAddress + offset
                ' Channels outside 1..512 are ignored rather than raising an error. A device
                ' starting at 510 with 5 channels records only 510 to 512.
                If absChannel < 1 OrElse absChannel > 512 Then Continue For

                _otherPatchMap(absChannel).Add(devicePatch.DeviceName)
                If _otherPatchMap(absChannel).Count > 1 Then hasConflict = True
            Next offset
        Next devicePatch

        ' Worked out once and reused by the Save button, the legend text and the blue highlight of
        ' the chosen range.
        Dim canPlaceSelected = (_mode = eBoardMode.Select) AndAlso CanPlaceAt(_selectedAddress)
        If _mode = eBoardMode.Select Then
            btnsave.Enabled = canPlaceSelected
        End If

        _pnlLegend.SuspendLayout()
        ' The old legend labels are copied out before Clear, so each one can have its tooltip
        ' removed and then be disposed.
        Dim oldLegend As Control() = _pnlLegend.Controls.Cast(Of Control)().ToArray()
        _pnlLegend.Controls.Clear()
        For Each oldControl As Control In oldLegend
            _toolTip.SetToolTip(oldControl, Nothing)
            oldControl.Dispose()
        Next
        Dim colorIndex = 0

        ' Uses the same skip rule as the first pass, so every name stored in _otherPatchMap
        ' receives a colour here. A name that appears twice gets only one legend label, whose
        ' tooltip shows its first entry's start address.
        For Each devicePatch In patchList
            If _mode = eBoardMode.Select AndAlso
           Not String.IsNullOrEmpty(selfDeviceName) AndAlso
           devicePatch.DeviceName.Equals(selfDeviceName, StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            If Not deviceColors.ContainsKey(devicePatch.DeviceName) Then
                Dim deviceColor = _devicePalette(colorIndex Mod _devicePalette.Length)
                deviceColors(devicePatch.DeviceName) = deviceColor
                colorIndex += 1

                Dim lblLegend As New Label With {
                    .Text = devicePatch.DeviceName,
                    .Font = FontLegend,
                    .BackColor = deviceColor,
                    .ForeColor = Drawing.Color.Black,
                    .BorderStyle = BorderStyle.FixedSingle,
                    .AutoSize = True,
                    .Margin = New Padding(2, 2, 4, 2),
                    .Padding = New Padding(3, 1, 3, 1)
                }
                _toolTip.SetToolTip(lblLegend, $"Device: {devicePatch.DeviceName} (Start: {devicePatch.StartAddress}, Channels: {devicePatch.ChannelCount})")
                _pnlLegend.Controls.Add(lblLegend)
            End If
        Next devicePatch

        ' Select mode adds two extra legend entries: the chosen range (or a prompt to click) and
        ' the colour key for available start channels.
        If _mode = eBoardMode.Select Then
            Dim selDevName = If(String.IsNullOrWhiteSpace(selfDeviceName), "New Device", selfDeviceName)
            Dim selText As String = If(canPlaceSelected,
                $"{selDevName} (Selected: {_selectedAddress}-{_selectedAddress + _channelsNeeded - 1})",
                $"{selDevName} (Click a green start channel)")

            Dim lblSelected As New Label With {
                .Text = selText,
                .Font = FontLegendBold,
                .BackColor = SelectedColor,
                .ForeColor = Drawing.Color.White,
                .BorderStyle = BorderStyle.FixedSingle,
                .AutoSize = True,
                .Margin = New Padding(2, 2, 4, 2),
                .Padding = New Padding(3, 1, 3, 1)
            }
            _pnlLegend.Controls.Add(lblSelected)

            Dim lblAvailable As New Label With {
                .Text = $"Available ({_channelsNeeded} ch fit)",
                .Font = FontLegend,
                .BackColor = AvailableColor,
                .ForeColor = Drawing.Color.DimGray,
                .BorderStyle = BorderStyle.FixedSingle,
                .AutoSize = True,
                .Margin = New Padding(2, 2, 4, 2),
                .Padding = New Padding(3, 1, 3, 1)
            }
            _pnlLegend.Controls.Add(lblAvailable)
        End If

        ' The conflict key appears only when the first pass found a channel with more than one
        ' device.
        If hasConflict Then
            Dim lblConflict As New Label With {
                .Text = "CONFLICT (>1 Device)",
                .Font = FontLegendBold,
                .BackColor = Drawing.Color.Tomato,
                .ForeColor = Drawing.Color.White,
                .BorderStyle = BorderStyle.FixedSingle,
                .AutoSize = True,
                .Margin = New Padding(2, 2, 4, 2),
                .Padding = New Padding(3, 1, 3, 1)
            }
            _toolTip.SetToolTip(lblConflict, "One or more channels have multiple devices assigned.")
            _pnlLegend.Controls.Add(lblConflict)
        End If
        _pnlLegend.ResumeLayout()

        _pnlGrid.SuspendLayout()
        For i = 0 To 511
            Dim ch As Integer = i + 1
            Dim lbl = _channelLabels(i)
            Dim devices = _otherPatchMap(ch)

            ' Cells inside a valid selected range are painted as the selection before occupancy is
            ' checked. Their cursor still shows whether each cell could itself start a placement.
            If canPlaceSelected AndAlso ch >= _selectedAddress AndAlso ch <= _selectedAddress + _channelsNeeded - 1 Then
                Dim placeName = If(String.IsNullOrWhiteSpace(selfDeviceName), "Selected Device", selfDeviceName)
                lbl.Text = ch.ToString()
                lbl.BackColor = SelectedColor
                lbl.ForeColor = Drawing.Color.White
                lbl.Font = FontBold
                lbl.Cursor = If(CanPlaceAt(ch), Cursors.Hand, Cursors.Default)
                _toolTip.SetToolTip(lbl, $"Channel {ch}: {placeName} (Selected {_selectedAddress}-{_selectedAddress + _channelsNeeded - 1})")
                Continue For
            End If

            Select Case devices.Count
                Case 0
                    ' A free channel is green in Select mode only if a full block can start there.
                    ' In Board mode it shows the channel and current byte on two lines. Otherwise
                    ' it stays grey.
                    If _mode = eBoardMode.Select AndAlso CanPlaceAt(ch) Then
                        lbl.Text = ch.ToString()
                        lbl.Font = FontRegular
                        lbl.BackColor = AvailableColor
                        lbl.ForeColor = Drawing.Color.DarkGreen
                        lbl.Cursor = Cursors.Hand
                        _toolTip.SetToolTip(lbl, $"Channel {ch}: Click to assign {_channelsNeeded} ch ({ch}-{ch + _channelsNeeded - 1})")
                    ElseIf _mode = eBoardMode.Board Then
                        Dim value = _dmxBuffer(ch - 1)
                        lbl.Font = FontBoard
                        lbl.Text = String.Concat(ch, vbCrLf, value)
                        lbl.BackColor = Drawing.Color.LightGray
                        lbl.ForeColor = If(value > 0, Drawing.Color.Black, Drawing.Color.DimGray)
                        lbl.Cursor = Cursors.Hand
                        _toolTip.SetToolTip(lbl, $"Channel {ch}: Unassigned | Value = {value} (Click to edit)")
                    Else
                        lbl.Text = ch.ToString()
                        lbl.Font = FontRegular
                        lbl.BackColor = Drawing.Color.LightGray
                        lbl.ForeColor = Drawing.Color.DimGray
                        lbl.Cursor = Cursors.Default
                        _toolTip.SetToolTip(lbl,
                            If(_mode = eBoardMode.Select, $"Channel {ch}: Unused (cannot fit {_channelsNeeded} channels)", $"Channel {ch}: Unused"))
                    End If

                Case 1
                    Dim singleName = devices(0)
                    ' This lookup relies on the legend pass having coloured every single-device
                    ' name. In Board mode the cell adds the live value and shows the two click
                    ' actions.
                    lbl.BackColor = deviceColors(singleName)
                    lbl.ForeColor = Drawing.Color.Black
                    If _mode = eBoardMode.Board Then
                        Dim value = _dmxBuffer(ch - 1)
                        lbl.Font = FontBoard
                        lbl.Text = String.Concat(ch, vbCrLf, value)
                        lbl.Cursor = Cursors.Hand
                        _toolTip.SetToolTip(lbl, $"Channel {ch}: {singleName} | Value = {value} (Left-click: Device Board, Right-click: Edit Value)")
                    Else
                        lbl.Font = FontRegular
                        lbl.Text = ch.ToString()
                        lbl.Cursor = Cursors.Default
                        _toolTip.SetToolTip(lbl, $"Channel {ch}: {singleName}")
                    End If

                ' Cells shared by several devices are painted tomato and list every name in the
                ' tooltip. In Board mode they still show the value and stay editable by
                ' right-click.
                Case Else
                    lbl.BackColor = Drawing.Color.Tomato
                    lbl.ForeColor = Drawing.Color.White
                    Dim conflictList As String = String.Join(", ", devices)
                    If _mode = eBoardMode.Board Then
                        Dim value = _dmxBuffer(ch - 1)
                        lbl.Font = FontBoard
                        lbl.Text = String.Concat(ch, vbCrLf, value)
                        lbl.Cursor = Cursors.Hand
                        _toolTip.SetToolTip(lbl, $"Channel {ch} [CONFLICT]: {conflictList} | Value = {value} (Right-click to edit)")
                    Else
                        lbl.Font = FontRegular
                        lbl.Text = ch.ToString()
                        lbl.Cursor = Cursors.Default
                        _toolTip.SetToolTip(lbl, $"Channel {ch} [CONFLICT]: {conflictList}")
                    End If
            End Select
        Next i
        _pnlGrid.ResumeLayout()
    End Sub
End Class
