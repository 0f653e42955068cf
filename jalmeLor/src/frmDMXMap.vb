' Shows a 32-by-16 grid of labels, one for each DMX channel from 1 to 512, and colours each label
' by the patched devices that claim that channel. The constructor builds the layout and the grid
' once. LoadPatch can then be called any number of times to recolour the same labels and rebuild
' the legend. It first maps each channel to the device names that cover it, then gives each
' distinct name a palette colour and a legend entry, and finally paints each label as unused,
' owned, or in conflict. One tooltip component is shared by the grid and the legend.
Imports System.Drawing
Imports System.Windows.Forms
Imports ixdevio

Public Class frmDMXMap

    ''' <summary>
    ''' Occupies ChannelCount consecutive channels starting at StartAddress, which is 1-based like
    ''' the grid's channel numbers.
    ''' </summary>
    Public Structure DmxDevicePatch
        Public ChannelCount As Integer
        Public DeviceName As String
        Public StartAddress As Integer

        Public Sub New(name As String, startAddr As Integer, channels As Integer)
            DeviceName = name
            StartAddress = startAddr
            ChannelCount = channels
        End Sub
    End Structure

    ''' <summary>
    ''' Index i holds the label for channel i + 1. BuildChannelGrid fills the array once, and every
    ''' LoadPatch call reuses it.
    ''' </summary>
    Private ReadOnly _channelLabels(511) As Label
    ''' <summary>
    ''' Colours are handed out in order to distinct device names. After 18 names they repeat, so two
    ''' devices can share a colour.
    ''' </summary>
    Private ReadOnly _devicePalette() As Color = {
        Color.FromArgb(100, 180, 255), Color.FromArgb(120, 220, 120), Color.FromArgb(200, 150, 255),
        Color.FromArgb(255, 230, 100), Color.FromArgb(100, 220, 220), Color.FromArgb(255, 180, 120),
        Color.FromArgb(255, 160, 210), Color.FromArgb(180, 230, 90), Color.FromArgb(150, 210, 255),
        Color.FromArgb(220, 180, 255), Color.FromArgb(160, 240, 200), Color.FromArgb(255, 200, 160),
        Color.FromArgb(240, 200, 80), Color.FromArgb(150, 170, 240), Color.FromArgb(100, 220, 170),
        Color.FromArgb(220, 140, 220), Color.FromArgb(120, 240, 255), Color.FromArgb(255, 210, 80)
    }

    Private ReadOnly _pnlGrid As New Panel()
    Private ReadOnly _pnlLegend As New FlowLayoutPanel()
    Private ReadOnly _toolTip As New ToolTip()


    Public Sub New()
        InitializeComponent()
        InitializeFormProperties()
        ' The tooltip belongs to no components container, so it is disposed explicitly together
        ' with the form.
        AddHandler Me.Disposed, Sub(s, e) _toolTip.Dispose()

        BuildChannelGrid()
    End Sub

    Private Sub BuildChannelGrid()
        _pnlGrid.SuspendLayout()

        ' Cells are 28 px on a 30 px pitch. For example, i = 32 (channel 33) lands at column 0,
        ' row 1, giving Left 2 and Top 32. The grid is 32×30 = 960 px wide and 16×30 = 480 px
        ' tall, which matches the panel size.
        For i As Integer = 0 To 511
            Dim col As Integer = i Mod 32
            Dim row As Integer = i \ 32
            Dim ch As Integer = i + 1

            Dim lbl As New Label() With {
                .Width = 28,
                .Height = 28,
                .Left = col * 30 + 2,
                .Top = row * 30 + 2,
                .Text = ch.ToString(),
                .TextAlign = ContentAlignment.MiddleCenter,
                .Font = New Font("Segoe UI", 6.5F, FontStyle.Regular),
                .ForeColor = Color.DimGray,
                .BackColor = Color.LightGray,
                .BorderStyle = BorderStyle.FixedSingle,
                .Tag = ch
            }

            _toolTip.SetToolTip(lbl, $"Channel {ch}: Unused")
            _channelLabels(i) = lbl
            _pnlGrid.Controls.Add(lbl)
        Next

        _pnlGrid.ResumeLayout()
    End Sub

    Private Sub InitializeFormProperties()
        Me.Text = "DMX Universe Patch Map (512 Channels)"
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        Me.StartPosition = FormStartPosition.CenterParent
        ' Leaves room for the grid at (10,10) and for the legend strip below it at y = 495.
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
            Me.Controls.Add(_pnlGrid)
        End With

        With _pnlLegend
            .Location = New Point(10, 495)
            .Size = New Size(600, 55)
            .AutoScroll = True
            .WrapContents = True
            .FlowDirection = FlowDirection.LeftToRight
            .BackColor = Color.Transparent
            Me.Controls.Add(_pnlLegend)
        End With
    End Sub


    Public Sub LoadPatch(devices As IEnumerable(Of DmxDevicePatch))
        ' A null sequence acts as an empty patch, which resets every channel to Unused and empties
        ' the legend.
        Dim deviceList As List(Of DmxDevicePatch) = If(devices?.ToList(), New List(Of DmxDevicePatch)())


        Dim deviceColorMap As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase)
        Dim channelAssignments As New Dictionary(Of Integer, List(Of String))()

        ' Every channel gets an empty list up front, so the painting loop can index any channel
        ' without a key check.
        For ch As Integer = 1 To 512
            channelAssignments(ch) = New List(Of String)()
        Next

        Dim hasConflicts As Boolean = False

        For Each dev As DmxDevicePatch In deviceList
            For c As Integer = 0 To dev.ChannelCount - 1
                Dim absoluteAddr As Integer = dev.StartAddress + c
                ' Addresses outside 1 to 512 are dropped. A device at 510 with 6 channels marks
                ' only 510, 511 and 512. A ChannelCount of zero or less marks nothing.
                If absoluteAddr >= 1 AndAlso absoluteAddr <= 512 Then
                    channelAssignments(absoluteAddr).Add(dev.DeviceName)

                    ' Names are not de-duplicated, so the same device listed twice over the same
                    ' channels also counts as a conflict.
                    If channelAssignments(absoluteAddr).Count > 1 Then
                        hasConflicts = True
                    End If
                End If
            Next
        Next

        _pnlLegend.SuspendLayout()
        ' The controls are copied before Clear so that each old label, and the Font made for it,
        ' can be disposed. The shared tooltip drops each label first.
        Dim oldLegend As Control() = _pnlLegend.Controls.Cast(Of Control)().ToArray()
        _pnlLegend.Controls.Clear()
        For Each oldControl As Control In oldLegend
            Dim oldFont As Font = oldControl.Font
            _toolTip.SetToolTip(oldControl, Nothing)
            oldControl.Dispose()
            oldFont.Dispose()
        Next

        Dim colorIndex As Integer = 0
        For Each dev As DmxDevicePatch In deviceList
            ' Each distinct name gets a colour and a legend entry, matched case-insensitively and
            ' in order of first appearance. A later entry with the same name reuses that colour,
            ' and the tooltip reports only the first entry's start and count.
            If Not deviceColorMap.ContainsKey(dev.DeviceName) Then
                Dim assignedColor As Color = _devicePalette(colorIndex Mod _devicePalette.Length)
                deviceColorMap(dev.DeviceName) = assignedColor
                colorIndex += 1

                Dim lblLegend As New Label() With {
                    .Text = dev.DeviceName,
                    .Font = New Font("Microsoft Sans Serif", 6.0F, FontStyle.Regular),
                    .BackColor = assignedColor,
                    .ForeColor = Color.Black,
                    .BorderStyle = BorderStyle.FixedSingle,
                    .AutoSize = True,
                    .Margin = New Padding(2, 2, 4, 2),
                    .Padding = New Padding(3, 1, 3, 1)
                }
                _toolTip.SetToolTip(lblLegend, $"Device: {dev.DeviceName} (Start: {dev.StartAddress}, Channels: {dev.ChannelCount})")
                _pnlLegend.Controls.Add(lblLegend)
            End If
        Next

        ' The conflict key is always added after all device entries.
        If hasConflicts Then
            Dim lblConflict As New Label() With {
                .Text = "CONFLICT (>1 Device)",
                .Font = New Font("Microsoft Sans Serif", 6.0F, FontStyle.Bold),
                .BackColor = Color.Tomato,
                .ForeColor = Color.White,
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

        For i As Integer = 0 To 511
            Dim channelNumber As Integer = i + 1
            Dim labelControl As Label = _channelLabels(i)
            Dim assignedDevices As List(Of String) = channelAssignments(channelNumber)

            ' Count 0 restores the look set by BuildChannelGrid, which clears channels left over
            ' from an earlier patch. Count 1 uses the device's colour; the map always holds it,
            ' because every assigned name came from deviceList. Higher counts list the names in
            ' patch order, e.g. "Channel 5 [CONFLICT]: Dimmer, Spot".
            Select Case assignedDevices.Count
                Case 0
                    labelControl.BackColor = Color.LightGray
                    labelControl.ForeColor = Color.DimGray
                    _toolTip.SetToolTip(labelControl, $"Channel {channelNumber}: Unused")

                Case 1
                    Dim devName As String = assignedDevices(0)

                    labelControl.BackColor = deviceColorMap(devName)
                    labelControl.ForeColor = Color.Black
                    _toolTip.SetToolTip(labelControl, $"Channel {channelNumber}: {devName}")

                Case Else
                    labelControl.BackColor = Color.Tomato
                    labelControl.ForeColor = Color.White

                    Dim nameList As String = String.Join(", ", assignedDevices)
                    _toolTip.SetToolTip(labelControl, $"Channel {channelNumber} [CONFLICT]: {nameList}")
            End Select
        Next

        _pnlGrid.ResumeLayout()
    End Sub

    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        clsMusicShow.ShowHelp(clsMusicShow.eHelpSection.DMXSetup)
    End Sub

    ''' <summary>
    ''' ControlBox is off, so this button is the form's only visible way to close.
    ''' </summary>
    Private Sub ButtonEnd_Click(sender As Object, e As EventArgs) Handles ButtonEnd.Click
        Me.Close()
    End Sub
End Class
