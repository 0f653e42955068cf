' Drives a HID relay board through HidLibrary feature reports. Start stores a product-name prefix
' and creates a timer whose ticks call Connect, which enumerates HID devices again, adopts the
' first whose product string begins with that prefix, and opens it. Relay states are read from
' byte 8 of a feature report as an eight-bit mask. Relays are switched by writing 10-byte feature
' reports, either one relay at a time or for the whole board. Several members share the 10-byte
' _bwork buffer, so each read overwrites the bytes an earlier read returned.
Imports System.Text

Imports ixdevio.WinEnviron

Imports HidLibrary

Public Class HIDRelay
  Inherits lorvitroBase
  Implements IDisposable

  ''' <summary>
  ''' Raised by Connect only when IsConnected goes from False to True, so a tick that finds the
  ''' board again while it is still connected raises nothing.
  ''' </summary>
  Public Event Connected()
  Public Event InError(result As String)
  Public Event Message(message As String)

  ''' <summary>
  ''' Created by Start; each Tick runs a full Connect, so the device is looked up again on every
  ''' tick.
  ''' </summary>
  Private WithEvents _timer As WinEnviron.Timer

  ''' <summary>
  ''' Shared 10-byte scratch buffer for product, manufacturer and feature reads; ReadFeatureData
  ''' hands back this same array rather than a copy.
  ''' </summary>
  Private _bwork(9) As Byte
  Private _cevent As Boolean
  Private _hiddevice As HidDevice
  ''' <summary>
  ''' True only while the last Connect found a device whose product string matches _Name; the
  ''' Manufacturer, Product, Version and Status device details depend on it.
  ''' </summary>
  Private _isavailable As Boolean
  Private _Name As String

  Public ErrorStr As String
  ''' <summary>
  ''' IsOpen and IsConnected are cached flags; Connect clears both, and Open refreshes them from the
  ''' device.
  ''' </summary>
  Public IsOpen As Boolean
  Public IsConnected As Boolean
  ''' <summary>
  ''' Set True by every failure path and not cleared anywhere in this class.
  ''' </summary>
  Public iserror As Boolean

  Private Sub _timer_Tick() Handles _timer.Tick
    Connect()
  End Sub

  Public ReadOnly Property cevent As Boolean
    Get
      Return _cevent
    End Get
  End Property
  Public ReadOnly Property DLLVersion As String
    Get
      Return My.Application.Info.Version.ToString
    End Get
  End Property
  Public ReadOnly Property FeatureData As String
    Get
      ' Checks the cached flags, so a device that dropped since the last Open or Connect still
      ' reports data until they are refreshed.
      If Not IsOpen OrElse Not IsConnected Then
        Return "unknown"
      Else
        Return bstring(ReadFeatureData())
      End If
    End Get
  End Property
  Public ReadOnly Property Manufacturer As String
    Get
      If _isavailable Then
        _hiddevice.ReadManufacturer(_bwork)
        Return bstring(_bwork)
      Else
        Return ""
      End If
    End Get
  End Property
  Public ReadOnly Property Name As String
    Get
      Return _Name
    End Get
  End Property
  Public ReadOnly Property Product As String
    Get
      If _isavailable Then
        _hiddevice.ReadProduct(_bwork)
        Return bstring(_bwork)
      Else
        Return ""
      End If
    End Get
  End Property
  Public ReadOnly Property QueryAll() As Integer
    Get
      ' Byte 8 of the feature report is the relay bitmask; relay 1 is bit 0.
      Return ReadFeatureData()(8)
    End Get
  End Property
  ''' <summary>
  ''' Relay n is on when bit 2^(n-1) of byte 8 is set, e.g. a mask of 5 gives True for relays 1 and
  ''' 3. A relay outside 1 to 8 always yields False.
  ''' </summary>
  Default Public ReadOnly Property QueryR(relay As Integer) As Boolean
    Get
      Dim rc As Boolean = False
      _bwork = ReadFeatureData()
      If relay = 1 AndAlso (_bwork(8) And 1) Then rc = True
      If relay = 2 AndAlso (_bwork(8) And 2) Then rc = True
      If relay = 3 AndAlso (_bwork(8) And 4) Then rc = True
      If relay = 4 AndAlso (_bwork(8) And 8) Then rc = True
      If relay = 5 AndAlso (_bwork(8) And 16) Then rc = True
      If relay = 6 AndAlso (_bwork(8) And 32) Then rc = True
      If relay = 7 AndAlso (_bwork(8) And 64) Then rc = True
      If relay = 8 AndAlso (_bwork(8) And 128) Then rc = True
      Return rc
    End Get
  End Property
  ''' <summary>
  ''' For example, v = 5 switches relays 1 and 3 on and the other six off, one write each. v = 256
  ''' also takes the per-relay path, with every low bit clear, so all eight are switched off
  ''' individually.
  ''' </summary>
  Public WriteOnly Property SetAll As Integer
    Set(v As Integer)
      Select Case v
        ' 0 and 255 each send one whole-board command. Any other value sends eight separate writes,
        ' one per relay, in order 1 to 8.
        Case 0
          update_relay(False, 256)
        Case 255
          update_relay(True, 256)
        Case Else
          If (v And 1) Then update_relay(True, 1) Else update_relay(False, 1)
          If (v And 2) Then update_relay(True, 2) Else update_relay(False, 2)
          If (v And 4) Then update_relay(True, 3) Else update_relay(False, 3)
          If (v And 8) Then update_relay(True, 4) Else update_relay(False, 4)
          If (v And 16) Then update_relay(True, 5) Else update_relay(False, 5)
          If (v And 32) Then update_relay(True, 6) Else update_relay(False, 6)
          If (v And 64) Then update_relay(True, 7) Else update_relay(False, 7)
          If (v And 128) Then update_relay(True, 8) Else update_relay(False, 8)
      End Select
    End Set
  End Property
  ''' <summary>
  ''' Passes the index straight to update_relay; an index above 255 acts on the whole board.
  ''' </summary>
  Public WriteOnly Property SetR(relay As Integer) As Boolean
    Set(v As Boolean)
      update_relay(v, relay)
    End Set
  End Property
  Public ReadOnly Property State As String
    Get
      Dim rs As String = ""
      ' Yields one of four strings, such as "open/unconnected".
      If IsOpen Then rs += "open" Else rs += "closed"
      If IsConnected Then rs += "/connected" Else rs += "/unconnected"
      Return rs
    End Get
  End Property
  ''' <summary>
  ''' Queries the live device while building the report, including feature, input-report and plain
  ''' reads when it is open and connected, so reading Status is not side-effect free.
  ''' </summary>
  Public Shadows ReadOnly Property Status As lorvitroMessages
    Get
      Dim ds As lorvitroMessages = StatusMessages("Status")
      ds.Source = "HIDRelay"

      ds.StoreTitled("dll version", My.Application.Info.Version.ToString, "Status")
      ds.StoreTitled("connected", IsConnected.ToString & " open:" & IsOpen.ToString, "Status")
      ds.StoreTitled("state", State & " error:" & iserror.ToString, "Status")
      If iserror Then ds.StoreTitled("errorstr", ErrorStr, "Status")

      ds.StoreSep("devices", "Status")
      If _isavailable Then
        ds.StoreTitled("manufacturer", Manufacturer, "Status")
        ds.StoreTitled("product", Product, "Status")
        ds.StoreTitled("description", _hiddevice.Description, "Status")
        ds.StoreTitled("path", _hiddevice.DevicePath, "Status")
        ds.StoreTitled("handles", "read:" & _hiddevice.ReadHandle.ToString + " writehandle:" & _hiddevice.WriteHandle.ToString + " monitordeviceevents:" & _hiddevice.MonitorDeviceEvents.ToString, "Status")

        Dim da As HidDeviceAttributes = _hiddevice.Attributes
        ds.StoreTitled("attributes", "pid:" + da.ProductId.ToString + "/h" + New String(da.ProductHexId.ToCharArray) + " vid:" + da.VendorId.ToString + "/h" + New String(da.VendorHexId.ToCharArray), "Status")
        ds.StoreTitled("version", da.Version, "Status")
        da = Nothing

        Dim dc As HidDeviceCapabilities = _hiddevice.Capabilities
        ds.Store("< < capabilities > >", "Status")
        ds.StoreTitled("featurereportbytelength", dc.FeatureReportByteLength.ToString, "Status")
        If dc.FeatureReportByteLength > 0 Then
          ' Overwrites the shared _bwork buffer, like every other feature read in this class.
          _hiddevice.ReadFeatureData(_bwork, 0)
          ds.StoreTitled("featuredata", bstring(_bwork), "Status")
        End If
        ds.StoreTitled("inputreportbytelength", dc.InputReportByteLength.ToString, "Status")
        ds.StoreTitled("outputreportbytelength", dc.OutputReportByteLength.ToString, "Status")

        If IsOpen AndAlso IsConnected AndAlso dc.InputReportByteLength > 0 Then
          Dim drpt As HidReport = _hiddevice.ReadReport()
          ds.StoreTitled("report", "id:" & drpt.ReportId.ToString + " data:" + bstring(drpt.Data), "Status")
          drpt = Nothing
        End If
        dc = Nothing

        If IsOpen AndAlso IsConnected Then
          Dim hdd As HidDeviceData = _hiddevice.Read()
          ds.StoreTitled("devicedata status", hdd.Status.ToString, "Status")
          If hdd.Status = HidDeviceData.ReadStatus.Success Then
            ds.StoreTitled("devicedata read", bstring(hdd.Data), "Status")
          End If
          hdd = Nothing
        End If

        If IsOpen AndAlso IsConnected Then
          ds.StoreTitled("queryall", QueryAll.ToString, "Status")
        End If
      End If
      Return ds
    End Get
  End Property
  Public ReadOnly Property Version As String
    Get
      If _isavailable Then
        Return _hiddevice.Attributes.Version
      Else
        Return ""
      End If
    End Get
  End Property


  Public Sub New()
  End Sub
  ''' <summary>
  ''' Drops every zero byte wherever it occurs, not just trailing padding, and maps each remaining
  ''' byte directly to the character with that code.
  ''' </summary>
  Private Function bstring(ibyte() As Byte) As String
    Dim sb As New StringBuilder
    For i As Integer = 0 To UBound(ibyte)
      If ibyte(i) <> 0 Then sb.Append(Convert.ToChar(ibyte(i)))
    Next i
    Return sb.ToString
  End Function
  ''' <summary>
  ''' Resets availability and both flags before searching, so if no device matches, the object
  ''' reports closed and unconnected.
  ''' </summary>
  Private Sub Connect()
    Dim wasconnected As Boolean = IsConnected
    _isavailable = False
    IsOpen = False
    IsConnected = False
    Try
      For Each dev In HidLibrary.HidDevices.Enumerate()
        dev.ReadProduct(_bwork)
        ' Prefix match ignoring case; only the first matching device in enumeration order is used.
        If bstring(_bwork).StartsWith(_Name, StringComparison.OrdinalIgnoreCase) Then
          _isavailable = True
          ' Closes the previously held device before replacing it, so the old handle is not left
          ' open.
          If _hiddevice IsNot Nothing AndAlso _hiddevice.IsOpen Then _hiddevice.CloseDevice()
          _hiddevice = dev
          Open()
          Exit For
        End If
      Next
    Catch ex As Exception
      ' Any exception during enumeration or opening leaves the flags as reset above and records
      ' the error text.
      iserror = True
      ErrorStr = ex.ToString
    End Try
    If IsConnected AndAlso Not wasconnected Then RaiseEvent Connected()
  End Sub
  ''' <summary>
  ''' Called before every read and write, so a device that was closed is reopened on demand.
  ''' </summary>
  Private Sub Open()
    If _hiddevice Is Nothing Then Exit Sub
    Push("init isconnected(" + _hiddevice.IsConnected.ToString + ") isopen(" + _hiddevice.IsOpen.ToString + ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "Open")
    If _isavailable Then
      ' Taken from the library before opening; IsOpen reflects the state after the open attempt.
      IsConnected = _hiddevice.IsConnected
      If Not _hiddevice.IsOpen Then _hiddevice.OpenDevice()
      IsOpen = _hiddevice.IsOpen
    End If
    Push("term isconnected(" + _hiddevice.IsConnected.ToString + ") isopen(" + _hiddevice.IsOpen.ToString + ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "Open")
  End Sub
  Private Function ReadFeatureData() As Byte()
    Open()

    If IsOpen Then
      Push("isopen", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "ReadFeatureData")

      ' Reads report 0 into _bwork.
      Dim rcb As Boolean = _hiddevice.ReadFeatureData(_bwork, 0)

      Push("rc:" + rcb.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "ReadFeatureData")
      If Not rcb Then
        iserror = True
        ErrorStr = "error reading feature data"
      End If
    Else
      ' Replaces _bwork with a 9-element zero array (indices 0 to 8), so byte 8 reads as 0 and
      ' QueryR returns False for every relay.
      ReDim _bwork(8)
      iserror = True
      ErrorStr = "unable to open hid device"
    End If

    Return _bwork
  End Function
  Private Sub update_relay(turnon As Boolean, idx As Integer)
    Open()
    If IsOpen Then
      ' Ten bytes, all zero; byte 0 stays 0 as the report id.
      Dim swork(9) As Byte
      ' Indices above 255 send a whole-board command using only byte 1 (254 for on, 252 for off).
      If idx > 255 Then
        If turnon Then swork(1) = 254 Else swork(1) = 252
      Else
        swork(0) = 0
        ' A single-relay command puts 255 for on or 253 for off in byte 1 and the relay number in
        ' byte 2. A negative idx makes Convert.ToByte throw.
        If turnon Then swork(1) = 255 Else swork(1) = 253
        swork(2) = Convert.ToByte(idx)
      End If
      Push("before writefeature data turnon(" + turnon.ToString + ") index(" + idx.ToString + ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "update_relay")
      Dim rcb As Boolean = _hiddevice.WriteFeatureData(swork)
      Push("writefeature rc:" + rcb.ToString, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "update_relay")
      If Not rcb Then
        iserror = True
        ErrorStr = "error writing feature data"
      End If
    End If
  End Sub
  Public Sub Close()
    ' The timer is stopped so no later tick reopens the device; Start makes a new one.
    If _timer IsNot Nothing Then _timer.Enabled = False
    If IsOpen Then
      ' Switches every relay off with the whole-board command before releasing the handle;
      ' IsConnected is left unchanged.
      update_relay(False, 256)
      _hiddevice.CloseDevice()
      IsOpen = False
    End If
  End Sub
  Public Sub Start(name As String)
    _Name = name
    Push("starting name:" + _Name, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "Start")
    ' Each Start creates a new timer, which then drives Connect through _timer_Tick.
    _timer = New WinEnviron.Timer(500, True)
    Push("port:" + _Name, lorvitroMessages.lorvitroMessage.eSeverity.msInfo, lorvitroMessages.lorvitroMessage.eMessageType.General, "Start")
  End Sub

#Region "IDisposable Support"
  Private _disposedValue As Boolean ' To detect redundant calls

  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me._disposedValue Then
      If disposing Then
        Try
          ' Any exception from Close is swallowed, and the object is marked disposed either way.
          Close()
        Catch ex As Exception

        End Try
      End If
    End If
    Me._disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region
End Class
