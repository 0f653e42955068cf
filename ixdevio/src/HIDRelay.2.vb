' Finds a USB HID relay board whose product string starts with a given name, opens it, and
' switches or queries up to eight relays through HID feature reports. Start stores the name and
' creates a timer whose ticks call Connect, which enumerates devices again, swaps in the matching
' device and opens it. Reads go through ReadFeatureData and writes through update_relay; both call
' Open first and record failures in iserror and ErrorStr instead of throwing. Every path shares
' the _bwork buffer, so a returned array can be overwritten by the next device call.
Imports System.Text
Imports HidLibrary

Public Class HIDRelay
    Inherits lorvitroBase
    Implements IDisposable

    Public Event Connected()
    Public Event InError(result As String)
    Public Event Message(message As String)

    ''' <summary>
    ''' Ten-byte scratch buffer (indices 0 to 9) shared by the string reads and the feature reports.
    ''' ReadFeatureData can replace it with a nine-byte array, which still covers index 8 used by
    ''' the relay queries.
    ''' </summary>
    Private _bwork(9) As Byte
    Private _cevent As Boolean
    Private _hiddevice As HidDevice
    Private _isavailable As Boolean
    Private WithEvents _timer As WinEnviron.Timer
    Private _Name As String
    Private _disposedValue As Boolean
    ''' <summary>
    ''' Each tick reruns Connect, so the device is found and opened again on every tick, not just
    ''' once.
    ''' </summary>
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
    ''' <summary>
    ''' Returns "unknown" unless both flags are set. bstring drops zero bytes, so the text holds
    ''' only the nonzero bytes of the report.
    ''' </summary>
    Public ReadOnly Property FeatureData As String
        Get
            If (Not IsOpen) OrElse (Not IsConnected) Then Return "unknown"
            Return bstring(ReadFeatureData)
        End Get
    End Property
    Public ErrorStr As String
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
    ''' <summary>
    ''' Byte 8 of the feature report is a bitmask of relay states with bit 0 for relay 1. For
    ''' example, 5 means relays 1 and 3 are on. It is 0 when the device could not be opened.
    ''' </summary>
    Public ReadOnly Property QueryAll As Integer
        Get
            Return ReadFeatureData()(8)
        End Get
    End Property
    ''' <summary>
    ''' A relay number outside 1 to 8 matches no test and returns False. An open failure also
    ''' returns False because the buffer is then all zeros.
    ''' </summary>
    Default Public ReadOnly Property QueryR(relay As Integer) As Boolean
        Get
            Dim rc As Boolean = False

            _bwork = ReadFeatureData()
            If relay = 1 Then rc = (_bwork(8) And &B0000_0001) <> 0
            If relay = 2 Then rc = (_bwork(8) And &B0000_0010) <> 0
            If relay = 3 Then rc = (_bwork(8) And &B0000_0100) <> 0
            If relay = 4 Then rc = (_bwork(8) And &B0000_1000) <> 0
            If relay = 5 Then rc = (_bwork(8) And &B0001_0000) <> 0
            If relay = 6 Then rc = (_bwork(8) And &B0010_0000) <> 0
            If relay = 7 Then rc = (_bwork(8) And &B0100_0000) <> 0
            If relay = 8 Then rc = (_bwork(8) And &B1000_0000) <> 0
            Return rc
        End Get
    End Property
    ''' <summary>
    ''' 0 and 255 each send one all-relays request. Any other value sends eight single-relay writes,
    ''' and bits above 128 are ignored. For example, 6 turns relays 2 and 3 on and the rest off, and
    ''' 256 turns all eight off one by one.
    ''' </summary>
    Public WriteOnly Property SetAll() As Integer
        Set(value As Integer)
            Select Case value
                Case 0 : update_relay(False, 256)
                Case 255 : update_relay(True, 256)
                Case Else
                    If value And 1 Then update_relay(True, 1) Else update_relay(False, 1)
                    If value And 2 Then update_relay(True, 2) Else update_relay(False, 2)
                    If value And 4 Then update_relay(True, 3) Else update_relay(False, 3)
                    If value And 8 Then update_relay(True, 4) Else update_relay(False, 4)
                    If value And 16 Then update_relay(True, 5) Else update_relay(False, 5)
                    If value And 32 Then update_relay(True, 6) Else update_relay(False, 6)
                    If value And 64 Then update_relay(True, 7) Else update_relay(False, 7)
                    If value And 128 Then update_relay(True, 8) Else update_relay(False, 8)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The relay number is passed straight to update_relay, so any number above 255 acts on all
    ''' relays at once.
    ''' </summary>
    Public WriteOnly Property SetR(relay As Integer) As Boolean
        Set(value As Boolean)
            update_relay(value, relay)
        End Set
    End Property
    ''' <summary>
    ''' Produces strings such as "open/unconnected" from the two public flags.
    ''' </summary>
    Public ReadOnly Property State As String
        Get
            Dim rc As String = ""

            If (IsOpen = True) Then rc += "open" Else rc += "closed"
            If (IsConnected = True) Then rc += "/connected" Else rc += "/unconnected"
            Return rc
        End Get
    End Property
    ''' <summary>
    ''' Builds a diagnostic stack. Report reads and QueryAll run only when the device is open and
    ''' connected, and QueryAll can itself set iserror.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus As lorvitroStack
        Get
            Dim rc As New lorvitroStack With {.Source = "HIDRelay"}

            rc.PushStatus("dll version", My.Application.Info.Version.ToString)
            rc.PushStatus("connected", $"{IsConnected} open:{IsOpen}")
            rc.PushStatus("state", $"{State} error:{iserror}")
            If iserror Then rc.PushStatus("errorstr", ErrorStr)
            rc.PushSep("devices", lorvitroStack.eSepType.maj)
            If _isavailable Then
                rc.PushStatus("manufacturer", Manufacturer)
                rc.PushStatus("product", Product)
                rc.PushStatus("description", _hiddevice.Description)
                rc.PushStatus("path", _hiddevice.DevicePath)
                rc.PushStatus("handles",
                              $"read:{_hiddevice.ReadHandle} writehandle:{_hiddevice.WriteHandle} monitordeviceevents:{_hiddevice.MonitorDeviceEvents}")

                With _hiddevice.Attributes
                    rc.PushStatus("attributes", $"pid:{ .ProductId}/h{New String(.ProductHexId.ToCharArray)} vid:{ .VendorId}/h{New String(.VendorHexId.ToCharArray)}")
                    rc.PushStatus("version", .Version)

                End With 'Attributes

                ' The feature report is read into the shared _bwork buffer only when the
                ' capabilities report a nonzero feature length.
                With _hiddevice.Capabilities
                    rc.Push($"< < capabilities > >")
                    rc.PushStatus("featurereportbytelength", .FeatureReportByteLength.ToString)
                    If .FeatureReportByteLength > 0 Then
                        _hiddevice.ReadFeatureData(_bwork)
                        rc.PushStatus("featuredata", bstring(_bwork))
                    End If
                    rc.PushStatus("inputreportbytelength", .InputReportByteLength.ToString)
                    rc.PushStatus("outputreportbytelength", .OutputReportByteLength.ToString)
                    If (IsOpen) AndAlso (IsConnected) Then
                        If (.InputReportByteLength > 0) Then
                            With _hiddevice.ReadReport()
                                rc.PushStatus("report", $"id:{ .ReportId } data:{bstring(.Data)}")
                            End With 'report
                        End If
                    End If
                End With 'capabilities

                If (IsOpen) AndAlso (IsConnected) Then
                    With _hiddevice.Read
                        rc.PushStatus("devicedata status", .Status.ToString)
                        If .Status = HidDeviceData.ReadStatus.Success Then rc.PushStatus("devicedata read", bstring(.Data))
                    End With
                End If

                If (IsOpen) AndAlso (IsConnected) Then
                    rc.PushStatus("queryall", QueryAll.ToString)
                End If
            End If

            Return rc
        End Get
    End Property
    Public ReadOnly Property Version As String
        Get
            If _isavailable Then
                Return CStr(_hiddevice.Attributes.Version)
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Every nonzero byte becomes one character, and zeros are skipped wherever they occur. For
    ''' example, bytes 0,65,0,66 give "AB".
    ''' </summary>
    Private Function bstring(ibyte() As Byte) As String

        Dim sb As New StringBuilder

        For idx As Integer = 0 To UBound(ibyte)
            If ibyte(idx) <> 0 Then sb.Append(Convert.ToChar(ibyte(idx)))
        Next
        Return sb.ToString

    End Function

    ''' <summary>
    ''' All three flags are cleared first, so they stay False if no device matches. The first
    ''' enumerated device whose product string starts with _Name (ignoring case) is used. The
    ''' previously held device is closed before it is replaced. Exceptions set iserror, which
    ''' Connect never clears.
    ''' </summary>
    Private Sub Connect()

        Dim wasconnected As Boolean = IsConnected
        _isavailable = False
        IsOpen = False
        IsConnected = False
        Try
            For Each thing In HidDevices.Enumerate
                thing.ReadProduct(_bwork)
                If bstring(_bwork).StartsWith(_Name, StringComparison.OrdinalIgnoreCase) Then
                    _isavailable = True
                    If _hiddevice IsNot Nothing AndAlso _hiddevice.IsOpen Then _hiddevice.CloseDevice()
                    _hiddevice = thing
                    Open()
                    Exit For
                End If
            Next
        Catch ex As Exception
            iserror = True
            ErrorStr = ex.ToString
        End Try
        ' Connected is raised on the tick that first finds a connected device.
        If IsConnected AndAlso Not wasconnected Then RaiseEvent Connected()

    End Sub
    Public IsConnected As Boolean
    Public iserror As Boolean
    Public IsOpen As Boolean
    ''' <summary>
    ''' Does nothing unless a device is held. The flags change only when Connect has marked the
    ''' device available, and the device is opened only if it is not already open. The device state
    ''' is pushed before and after.
    ''' </summary>
    Private Sub Open()

        If _hiddevice Is Nothing Then Exit Sub
        Push($"init isconnected({_hiddevice.IsConnected.ToString}) isopen({_hiddevice.IsOpen.ToString})")
        If _isavailable Then
            IsConnected = _hiddevice.IsConnected
            If _hiddevice.IsOpen = False Then _hiddevice.OpenDevice()
            IsOpen = _hiddevice.IsOpen
        End If
        Push($"term isconnected({_hiddevice.IsConnected.ToString}) isopen({_hiddevice.IsOpen.ToString})")

    End Sub
    ''' <summary>
    ''' On success, returns _bwork filled with the report. If the device cannot be opened, it
    ''' returns a fresh nine-byte zero array, so callers reading index 8 see no relays on.
    ''' </summary>
    Private Function ReadFeatureData() As Byte()

        Open()
        If (IsOpen) Then
            Push("isopen")
            Dim rc As Boolean = _hiddevice.ReadFeatureData(_bwork)
            Push("rc:" & rc.ToString)
            If rc = False Then
                iserror = True
                ErrorStr = "error reading feature data"
            End If
        Else
            _bwork = New Byte(8) {}
            iserror = True
            ErrorStr = "unable to open hid device"
        End If
        Return _bwork

    End Function
    ''' <summary>
    ''' Sends the all-relays off request before closing the device, so a closed board is left with
    ''' its relays off.
    ''' </summary>
    Public Sub Close()

        ' The timer is stopped so no later tick reopens the device; Start makes a new one.
        If _timer IsNot Nothing Then _timer.Enabled = False
        If (IsOpen) Then
            update_relay(False, 256)
            _hiddevice.CloseDevice()
            IsOpen = False
        End If

    End Sub
    ''' <summary>
    ''' Builds a ten-byte report with byte 0 set to 0. For idx above 255, byte 1 is &amp;HFE to turn
    ''' on or &amp;HFC to turn off, and byte 2 stays 0. Otherwise byte 1 is &amp;HFF or &amp;HFD,
    ''' and byte 2 holds the relay number. For example, update_relay(True, 3) sends 0,&amp;HFF,3
    ''' followed by zeros.
    ''' </summary>
    Private Sub update_relay(turnon As Boolean, idx As Integer)

        Open()
        If (IsOpen) = False Then Exit Sub

        Dim rc As Boolean
        ' A separate array is used so the write does not disturb _bwork, which the read paths
        ' return.
        Dim work2() As Byte = New Byte(9) {}

        If idx > 255 Then
            If turnon Then work2(1) = &HFE Else work2(1) = &HFC
        Else
            work2(0) = 0
            If turnon Then work2(1) = &HFF Else work2(1) = &HFD
            work2(2) = Convert.ToByte(idx)
        End If
        Push($"before writefeature data turnon({turnon.ToString}) index({idx.ToString})")
        rc = _hiddevice.WriteFeatureData(work2)
        Push($"writefeature rc:{rc.ToString}")
        If rc = False Then
            iserror = True
            ErrorStr = "error writing feature data"
        End If

    End Sub
    ''' <summary>
    ''' No device is searched for here. The first Connect runs on the first timer tick, so until
    ''' then the device properties return empty strings. Each call creates a new timer.
    ''' </summary>
    Public Sub Start(name As String)

        _Name = name
        Push($"starting name:{_Name}")
        _timer = New WinEnviron.Timer(500, True)
        Push($"port:{_Name}")

    End Sub
    ''' <summary>
    ''' Runs only once. Exceptions from Close are swallowed so that disposal always completes and
    ''' sets the flag.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            If disposing Then
                Try
                    Close()
                Catch ex As Exception
                End Try
            End If

            _disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in 'Dispose(disposing As Boolean)' method
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
