' Drives an FTDI-based DMX interface through the ftd2xx.dll driver, sending a shared 512-byte
' buffer as repeated frames. The constructor lists attached devices into _devices and logs each
' one's status. Open then picks one by index, opens and configures it, and can start a background
' thread that writes frames until _IsOpen goes False. Callers fill the buffer through Buffer or
' ClearBuffer while the device is open. Close, or Dispose, which calls it, stops the thread before
' resetting and closing the handle, and every driver call stores its code in _lastApiResult.
#Region "	SDK5"
Partial Public Class ENTTEC
    Inherits lorvitroBase
    Implements IDisposable

    ''' <summary>
    ''' Each size is a power of two and its Index partner is that size minus one, e.g. 1048576 =
    ''' 2^20 and 1048575 is the last valid offset.
    ''' </summary>
    Private Const In_Buffer_Size As Integer = 1048576
    Private Const In_Buffer_Index As Integer = 1048575
    Private Const Out_Buffer_Size As Integer = 65536
    Private Const Out_Buffer_Index As Integer = 65535

    'Division of headers into windows/nt style structures
    'Device Structures
    Public Structure FT_PROGRAM_DATA
        ''' <summary>
        ''' Fields run in a fixed sequence of Int32, Int16 and Byte members. Manufacturer,
        ''' ManufacturerID, Description and SerialNumber are held as Int32 values, not as strings,
        ''' so reordering or resizing a field changes the layout.
        ''' </summary>
        Public Signature1 As Int32
        Public Signature2 As Int32
        Public Version As Int32 ' 0x00000001
        Public VendorID As Int16
        Public ProductID As Int16
        Public Manufacturer As Int32
        Public ManufacturerID As Int32
        Public Description As Int32
        Public SerialNumber As Int32
        Public MaxPower As Int16
        Public PnP As Int16
        Public SelfPowered As Int16
        Public RemoteWakeup As Int16
        ' Rev4 extensions
        Public Rev4 As Byte ' non-zero if Rev4 chip, zero otherwise
        Public IsoIn As Byte ' non-zero if in endpoint is isochronous
        Public IsoOut As Byte ' non-zero if out endpoint is isochronous
        Public PullDownEnable As Byte ' non-zero if pull down enabled
        Public SerNumEnable As Byte ' non-zero if serial number to be used
        Public USBVersionEnable As Byte ' non-zero if chip uses USBVersion
        Public USBVersion As Int16 ' BCD (0x0200 => USB2)
        ' Rev 5 (FT2232C) extensions
        Public Rev5 As Byte ' non-zero if Rev5 chip, zero otherwise
        Public IsoInA As Byte ' non-zero if in endpoint is isochronous
        Public IsoInB As Byte ' non-zero if in endpoint is isochronous
        Public IsoOutA As Byte ' non-zero if out endpoint is isochronous
        Public IsoOutB As Byte ' non-zero if out endpoint is isochronous
        Public PullDownEnable5 As Byte ' non-zero if pull down enabled
        Public SerNumEnable5 As Byte ' non-zero if serial number to be used
        Public USBVersionEnable5 As Byte ' non-zero if chip uses USBVersion
        Public USBVersion5 As Int16 ' BCD (0x0200 => USB2)
        Public AIsHighCurrent As Byte ' non-zero if interface is high current
        Public BIsHighCurrent As Byte ' non-zero if interface is high current
        Public IFAIsFifo As Byte ' non-zero if interface is 245 FIFO
        Public IFAIsFifoTar As Byte ' non-zero if interface is 245 FIFO CPU target
        Public IFAIsFastSer As Byte ' non-zero if interface is Fast serial
        Public AIsVCP As Byte ' non-zero if interface is to use VCP drivers
        Public IFBIsFifo As Byte ' non-zero if interface is 245 FIFO
        Public IFBIsFifoTar As Byte ' non-zero if interface is 245 FIFO CPU target
        Public IFBIsFastSer As Byte ' non-zero if interface is Fast serial
        Public BIsVCP As Byte ' non-zero if interface is to use VCP drivers
    End Structure
    ''' <summary>
    ''' Standard rates in bits per second. Open sets the line speed with FT_SetDivisor instead of
    ''' any of these values.
    ''' </summary>
    Private Enum BaudRate As Integer
        BAUD_300 = 300
        BAUD_600 = 600
        BAUD_1200 = 1200
        BAUD_2400 = 2400
        BAUD_4800 = 4800
        BAUD_9600 = 9600
        BAUD_14400 = 14400
        BAUD_19200 = 19200
        BAUD_38400 = 38400
        BAUD_57600 = 57600
        BAUD_115200 = 115200
        BAUD_230400 = 230400
        BAUD_460800 = 460800
        BAUD_921600 = 921600
    End Enum
    ''' <summary>
    ''' Each mode is a single bit (1, 2, 4, 8, 16), so modes can be combined with Or; RESET_BITMODE
    ''' is zero.
    ''' </summary>
    Private Enum BitMode As Integer
        RESET_BITMODE = &H0
        ASYNCHRONOUS_BIT_BANG = &H1
        MPSSE = &H2
        SYNCHRONOUS_BIT_BANG = &H4
        MCU_HOST = &H8
        OPTO_ISOLATE = &H10
    End Enum
    Private Enum DataBits As Byte
        Bits8 = 8
        Bits7 = 7
    End Enum
    Private Enum DeviceType As Integer
        Unknown = -1
        DeviceBM = 0
        DeviceAM = 1
        Device100AX = 2
        DeviceUNKNOWN = 3
        Device2232 = 4
        Device232R = 5
        Device2232H = 6
        Device4232H = 7
        Device232H = 8
        DeviceX_SERIES = 9
        Device4222H_0 = 10
        Device4222H_1_2 = 11
        Device4222H_3 = 12
        Device4222_PROG = 13
        DeviceFT900 = 14
        DeviceFT930 = 15
        DeviceUMFTPD3A = 16
        Device2233HP = 17
        Device4233HP = 18
        Device2232HP = 19
        Device4232HP = 20
        Device233HP = 21
        Device232HP = 22
        Device2232HA = 23
        Device4232HA = 24
    End Enum
    ''' <summary>
    ''' The values sit in the high byte (&amp;H100, &amp;H200, &amp;H400), so None is zero and the
    ''' others do not overlap any low-byte value.
    ''' </summary>
    Private Enum FlowControl As UShort
        None = &H0
        RtsCts = &H100
        DtrDsr = &H200
        XonXoff = &H400
    End Enum
    Private Enum FT_Status As Integer
        Ok = 0
        InvalidHandle = 1
        DeviceNotFound = 2
        DeviceNotOpen = 3
        IoError = 4
        InsufficientResources = 5
        InvalidParameter = 6
        InvalidBaudRate = 7
        DeviceNotOpenedForErase = 8
        DeviceNotOpenedForWrite = 9
        FailedToWriteDevice = 10
        EepromReadFailed = 11
        EepromWriteFailed = 12
        EepromEraseFailed = 13
        EepromNotPresent = 14
        EepromNotProgrammed = 15
        InvalidArgs = 16
        OtherError = 17
    End Enum
    ''' <summary>
    ''' These are high-bit flags meant to be Or-ed with an OpenType value. In DevicesBuild,
    ''' LIST_BY_INDEX Or OPEN_BY_SERIAL_NUMBER gives &amp;H40000001, which asks for the serial
    ''' string of one device by index. LIST_NUMBER_ONLY is &amp;H80000000, which as an Integer is
    ''' -2147483648.
    ''' </summary>
    Private Enum ListType As Integer
        LIST_NUMBER_ONLY = &H80000000
        LIST_BY_INDEX = &H40000000
        LIST_ALL = &H20000000
    End Enum
    Private Enum ModemStatus As Integer
        Status_CTS = &H10
        Status_DSR = &H20
        Status_RI = &H40
        Status_DCD = &H80
    End Enum
    Private Enum OpenType As Integer
        OPEN_BY_SERIAL_NUMBER = 1
        OPEN_BY_DESCRIPTION = 2
    End Enum
    Private Enum Parity As Byte
        None = 0
        Odd = 1
        Even = 2
        Mark = 3
        Space = 4
    End Enum
    ''' <summary>
    ''' Same numbers as PurgeFlags but typed Integer; WriteDMX passes the PurgeFlags members.
    ''' </summary>
    Private Enum PurgeCommands As Integer
        Purge_RX = 1
        Purge_TX = 2
    End Enum
    Private Enum PurgeFlags As Byte
        PurgeRx = &H1
        PurgeTx = &H2
    End Enum
    ''' <summary>
    ''' The two-stop-bit setting is 2, not 1; Open uses StopBits2.
    ''' </summary>
    Private Enum StopBits As Byte
        StopBits1 = &H0
        StopBits2 = &H2
    End Enum
    Public Const EVENT_RXCHAR As Integer = 1
    Public Const EVENT_MODEM_STATUS As Integer = 2
    ''' <summary>
    ''' WAIT_TIMEOUT is &amp;H102, which is 258. INFINITE is written as &amp;HFFFFFFFF, which as a
    ''' VB Integer literal is -1.
    ''' </summary>
    Public Const WAIT_ABANDONED As Integer = &H80
    Public Const WAIT_OBJECT_0 As Integer = &H0
    Public Const WAIT_TIMEOUT As Integer = &H102
    Public Const INFINITE As Integer = &HFFFFFFFF

    'Standard FTDI Library Functions
    Public Declare Function FT_Close Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr) As Integer
    Public Declare Function FT_ClrDtr Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr) As Integer
    Public Declare Function FT_ClrRts Lib "ftd2xx.dll" (ByVal lngHandle As IntPtr) As Integer
    Public Declare Function FT_GetBitMode Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByRef ucMode As Byte) As Integer
    Public Declare Function FT_GetDeviceInfo Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByRef lngFT_Type As Integer, ByRef lngID As Integer, ByVal pucSerialNumber As Byte(), ByVal pucDescription As Byte(), ByVal pvDummy As IntPtr) As Integer
    ''' <summary>
    ''' This and FT_GetNumberOfDevices both bind to FT_ListDevices with different parameter shapes.
    ''' The caller's flags decide which shape the driver expects, so each must be paired with the
    ''' matching ListType flags.
    ''' </summary>
    Public Declare Function FT_GetDeviceString Lib "ftd2xx.dll" Alias "FT_ListDevices" (ByVal lngDeviceIndex As Integer, ByVal lpszDeviceString As Byte(), ByVal lngFlags As Integer) As Integer
    Public Declare Function FT_GetLatencyTimer Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByRef ucTimer As Byte) As Integer
    Public Declare Function FT_GetModemStatus Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByRef lngModemStatus As Integer) As Integer
    Public Declare Function FT_GetNumberOfDevices Lib "ftd2xx.dll" Alias "FT_ListDevices" (ByRef lngNumberOfDevices As Integer, ByVal pvArg2 As String, ByVal lngFlags As Integer) As Integer
    Public Declare Function FT_GetQueueStatus Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByRef lngRxBytes As Integer) As Integer
    Public Declare Function FT_GetStatus Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByRef lngamountInRxQueue As Integer, ByRef lngAmountInTxQueue As Integer, ByRef lngEventStatus As Integer) As Integer
    ''' <summary>
    ''' Both OpenBy declarations bind to FT_OpenEx and differ only in what the string names,
    ''' selected by the OpenType flag passed in lngFlags.
    ''' </summary>
    Public Declare Function FT_OpenByDescription Lib "ftd2xx.dll" Alias "FT_OpenEx" (ByVal Description As String, ByVal lngFlags As Integer, ByRef lngHandle As IntPtr) As Integer
    Public Declare Function FT_OpenByIndex Lib "ftd2xx.dll" Alias "FT_Open" (ByVal intDeviceNumber As Integer, ByRef lngHandle As IntPtr) As Integer
    Public Declare Function FT_OpenBySerialNumber Lib "ftd2xx.dll" Alias "FT_OpenEx" (ByVal SerialNumber As String, ByVal lngFlags As Integer, ByRef lngHandle As IntPtr) As Integer
    Public Declare Function FT_Purge Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal lngMask As Integer) As Integer
    ''' <summary>
    ''' lpvBuffer is passed ByRef as one Byte. Callers pass the first array element, so the driver
    ''' gets that element's address and reads or writes lngBufferSize bytes onward from it.
    ''' </summary>
    Public Declare Function FT_Read_Bytes Lib "ftd2xx.dll" Alias "FT_Read" (ByVal lnghandle As IntPtr, ByRef lpvBuffer As Byte, ByVal lngBufferSize As Integer, ByRef lngBytesReturned As Integer) As Integer
    Public Declare Function FT_Read_String Lib "ftd2xx.dll" Alias "FT_Read" (ByVal lnghandle As IntPtr, ByVal lpvBuffer As String, ByVal lngBufferSize As Integer, ByRef lngBytesReturned As Integer) As Integer
    Public Declare Function FT_ResetDevice Lib "ftd2xx.dll" (ByVal lngHandle As IntPtr) As Integer
    Public Declare Function FT_SetBaudRate Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal lngBaudRate As Integer) As Integer
    Public Declare Function FT_SetBitMode Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal ucMask As Byte, ByVal ucEnable As Byte) As Integer
    Public Declare Function FT_SetBreakOff Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr) As Integer
    Public Declare Function FT_SetBreakOn Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr) As Integer
    Public Declare Function FT_SetChars Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal byEventChar As Byte, ByVal byEventCharEnabled As Byte, ByVal byErrorChar As Byte, ByVal byErrorCharEnabled As Byte) As Integer
    Public Declare Function FT_SetDataCharacteristics Lib "ftd2xx.dll" (ByVal lngHandle As IntPtr, ByVal byWordLength As Byte, ByVal byStopBits As Byte, ByVal byParity As Byte) As Integer
    Public Declare Function FT_SetDivisor Lib "ftd2xx.dll" (ByVal lngHandle As IntPtr, ByVal intDivisor As Integer) As Integer
    Public Declare Function FT_SetDtr Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr) As Integer
    Public Declare Function FT_SetEventNotification Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal lngEventMask As Integer, ByVal lngEvent As Integer) As Integer
    Public Declare Function FT_SetFlowControl Lib "ftd2xx.dll" (ByVal lngHandle As IntPtr, ByVal intFlowControl As Integer, ByVal byXonChar As Byte, ByVal byXoffChar As Byte) As Integer
    Public Declare Function FT_SetLatencyTimer Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal ucTimer As Byte) As Integer
    Public Declare Function FT_SetRts Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr) As Integer
    Public Declare Function FT_SetTimeouts Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal lngReadTimeout As Integer, ByVal lngWriteTimeout As Integer) As Integer
    Public Declare Function FT_SetUSBParameters Lib "ftd2xx.dll" (ByVal lnghandle As IntPtr, ByVal lngInTransferSize As Integer, ByVal lngOutTransferSize As Integer) As Integer
    ''' <summary>
    ''' Used by WriteDMX with buf(0), so the whole 513-byte frame array is sent from its first
    ''' element.
    ''' </summary>
    Public Declare Function FT_Write_Bytes Lib "ftd2xx.dll" Alias "FT_Write" (ByVal lnghandle As IntPtr, ByRef lpvBuffer As Byte, ByVal lngBufferSize As Integer, ByRef lngBytesWritten As Integer) As Integer
    Public Declare Function FT_Write_String Lib "ftd2xx.dll" Alias "FT_Write" (ByVal lnghandle As IntPtr, ByVal lpvBuffer As String, ByVal lngBufferSize As Integer, ByRef lngBytesWritten As Integer) As Integer

    ''' <summary>
    ''' DevicesBuild must run first so _devices is filled before the loop pushes each device's
    ''' Status. With no devices attached, the loop logs nothing.
    ''' </summary>
    Public Sub New()
        Me.Push("new: calling devicesbuild", lorvitroMessage.eSeverity.msInfo)
        DevicesBuild()
        Me.Push("new: < < devices > >", lorvitroMessage.eSeverity.msInfo)
        For Each device As FTDevice In _devices.Values
            Me.Push(device.Status)
        Next
    End Sub

    ''' <summary>
    ''' Starts out admitting every severity.
    ''' </summary>
    Dim _severityfilter As lorvitroMessage.eSeverity = lorvitroMessage.eSeverity.AnyMessageType

    ''' <summary>
    ''' Dim with upper bound 511 gives 512 bytes, matching the exact length the Buffer setter
    ''' requires.
    ''' </summary>
    Dim _buffer(511) As Byte

    Private _senderThread As Threading.Thread

    ''' <summary>
    ''' Builds a new stack on each read from the live buffer contents, without taking _buffer_lock.
    ''' </summary>
    Public ReadOnly Property BufferHexDump As lorvitroStack
        Get
            Dim s As New lorvitroStack("< < Buffer > >")
            s.HexDump(Me._buffer)
            Return s
        End Get

    End Property

    Private Partial Class FTDevice
        Inherits lorvitroBase
    End Class

    ''' <summary>
    ''' Joins AssemblyInfo and lc from WinEnviron.BuildInfo with a hyphen.
    ''' </summary>
    Public ReadOnly Property BuildInfo As String
        Get
            Dim build As New WinEnviron.BuildInfo
            Return WinEnviron.BuildInfo.AssemblyInfo & "-" & WinEnviron.BuildInfo.lc
        End Get
    End Property

    Public Property Buffer As Byte()
        Get
            ' Returns the live array itself, not a copy. Writes through it change what the sender
            ' thread transmits, without going through _buffer_lock.
            Return _buffer
        End Get
        Set(value As Byte())
            ' The length must be exactly 512, or an ArgumentException is thrown. A correct-length
            ' value given while the device is closed is silently dropped: nothing is copied and no
            ' error is raised.
            If value.Length = 512 Then
                If _IsOpen Then
                    SyncLock _buffer_lock
                        Array.Copy(value, _buffer, 512)
                    End SyncLock
                End If
            Else
                Throw New ArgumentException("Buffer must be exactly 512 bytes long.")
            End If
        End Set
    End Property

    Public ReadOnly Property Description As String
        Get
            ' Reads the entry for _device. If _device is not a key in _devices, the Dictionary
            ' indexer throws. If the driver failed to report a description during DevicesBuild,
            ' the field was never assigned.
            Return _devices(_device).Description
        End Get
    End Property

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return _IsOpen
        End Get
    End Property

    Public ReadOnly Property IsReady As Boolean
        Get
            Return _IsReady
        End Get
    End Property

    Public ReadOnly Property Log(Optional ByVal clear As Boolean = True) As lorvitroStack
        Get
            ' Stack is read before FlushStack is called. Passing clear = False leaves the log in
            ' place for later reads.
            Dim logStack As lorvitroStack = Stack
            If clear Then
                FlushStack()
            End If
            Return logStack
        End Get
    End Property

    Public ReadOnly Property SerialNumber As String
        Get
            ' Same lookup rules as Description. SerialNumber is only set when FT_GetDeviceString
            ' returned Ok.
            Return _devices(_device).SerialNumber
        End Get
    End Property

    ''' <summary>
    ''' Gathers this object's state as name/value pairs, then the device list and, optionally, the
    ''' buffer dump.
    ''' </summary>
    Public Overrides ReadOnly Property ChildStatus() As lorvitroStack
        Get
            Dim Child_su As New lorvitroStack
            Child_su.PushStatus("buildinfo", BuildInfo)
            Child_su.PushStatus("ready", _IsReady.ToString)
            Child_su.PushStatus("open", _IsOpen.ToString)


            Child_su.PushStatus("handle", _handle.ToString)
            ' Holds only the most recent driver code. In threaded mode the sender loop keeps
            ' overwriting it.
            Child_su.PushStatus("ft_status", _lastApiResult.ToString)
            Child_su.PushStatus("threading", _threading.ToString)
            Child_su.PushStatus("current device", _device.ToString)



            Child_su.Push("< < < device list > > >")
            ' Every read of ChildStatus refreshes the device list first, so reading status also
            ' has that side effect.
            DevicesUpdate()
            If _devices.Count > 0 Then
                For Each de As KeyValuePair(Of Integer, FTDevice) In _devices
                    Child_su.Push(de.Value.Status)
                Next
            Else
                Child_su.Push("no valid DMX devices detected")
            End If
            ' The 512-byte hex dump is added only when _includeBufferInStatus is set.
            If _includeBufferInStatus Then
                Child_su.Push("< < Buffer >>")
                Child_su.Push(BufferHexDump)
            End If
            Return Child_su
        End Get
    End Property

    Public Sub ClearBuffer()
        ' After Dispose this does nothing. Otherwise all 512 bytes are zeroed under _buffer_lock.
        If Not _IsDisposed Then
            SyncLock _buffer_lock
                Array.Clear(_buffer, 0, _buffer.Length)
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless open. Open calls it with False to switch devices without zeroing the
    ''' buffer or waiting.
    ''' </summary>
    Public Sub Close(Optional withclear As Boolean = True)
        If _IsOpen Then
            If withclear Then
                ClearBuffer()
                ' The sender sleeps _frequency after each write. Waiting two periods gives it time
                ' to copy and send the zeroed buffer before the loop is stopped. With threading
                ' off, no frame goes out during this wait.
                Threading.Thread.Sleep(_frequency * 2)
            End If
            ' Must be cleared before Join. WriteDMX loops on _IsOpen, so the thread only ends
            ' after it sees False, at most one write and sleep later.
            _IsOpen = False
            If _senderThread IsNot Nothing Then
                _senderThread.Join()
                _senderThread = Nothing
            End If
            ' The handle is reset and closed only after the sender thread has finished, so no
            ' write runs against a closed handle.
            _lastApiResult = FT_ResetDevice(_handle)
            _lastApiResult = FT_Close(_handle)
        End If
    End Sub

    ''' <summary>
    ''' Fills _devices with one FTDevice per index the driver reports, keyed by that index. _IsReady
    ''' becomes True only if the whole loop ends without an exception.
    ''' </summary>
    Private Sub DevicesBuild()
        Dim numberOfDevices As Integer
        Dim serialArray(15) As Byte
        Dim descriptionArray(63) As Byte
        Try
            _IsReady = False

            ' LIST_NUMBER_ONLY makes the driver write only the count into numberOfDevices.
            ' vbNullChar fills the unused second argument.
            _lastApiResult = FT_GetNumberOfDevices(numberOfDevices, vbNullChar, ListType.LIST_NUMBER_ONLY)
            Push($"devicesbuild: ft_getnumberofdevices status({CType(_lastApiResult, FT_Status).ToString}) count({numberOfDevices.ToString})")

            ' With a count of zero the loop body never runs, and _IsReady still becomes True with
            ' an empty list.
            For i = 0 To numberOfDevices - 1
                Dim device As New FTDevice
                device.DeviceIndex = i
                ' The array is cleared before each call, so bytes left over from a longer string
                ' of an earlier device cannot trail a shorter one.
                Array.Clear(serialArray, 0, serialArray.Length)
                _lastApiResult = FT_GetDeviceString(i, serialArray, ListType.LIST_BY_INDEX Or OpenType.OPEN_BY_SERIAL_NUMBER)
                ' Decodes all 16 bytes as ASCII, then strips NUL padding and surrounding spaces.
                Dim serialno As String = System.Text.Encoding.ASCII.GetString(serialArray).Trim(Chr(0)).Trim
                Push($"devicesbuild: ft_getdevicestring status({CType(_lastApiResult, FT_Status).ToString}) serialnumber({serialno})")
                If _lastApiResult = FT_Status.Ok Then
                    device.SerialNumber = serialno
                End If
                Array.Clear(descriptionArray, 0, descriptionArray.Length)
                ' Same steps as the serial number, using the 64-byte array and the
                ' OPEN_BY_DESCRIPTION flag.
                _lastApiResult = FT_GetDeviceString(i, descriptionArray, ListType.LIST_BY_INDEX Or OpenType.OPEN_BY_DESCRIPTION)
                Dim description As String = System.Text.Encoding.ASCII.GetString(descriptionArray).Trim(Chr(0)).Trim
                Push($"devicesbuild: ft_getdevicestring status({CType(_lastApiResult, FT_Status).ToString}) description({description})")
                If _lastApiResult = FT_Status.Ok Then
                    device.Description = description
                End If
                ' A device is added even if both string queries failed; its SerialNumber and
                ' Description then stay unassigned. Add throws on an index that is already
                ' present, which lands in the Catch and leaves _IsReady False.
                _devices.Add(i, device)
            Next
            _IsReady = True
            Push($"devicesbuild: devicesbuild done isready({_IsReady.ToString})")
        Catch ex As Exception
            Push("Error: DevicesBuild failed. Details: " & ex.Message, lorvitroMessage.eSeverity.msError, "DevicesBuild")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the device at deviceIndex and configures its line. If wThread is True, it also starts
    ''' the sender thread; otherwise frames are never written by this class.
    ''' </summary>
    Public Sub Open(ByVal deviceIndex As Integer, wThread As Boolean)
        Push($"open: deviceindex({deviceIndex.ToString}) wthread({wThread.ToString})")
        ' Raises OpenError and returns at once for an index not present in _devices. Nothing else
        ' changes in that case.
        If Not _devices.ContainsKey(deviceIndex) Then
            RaiseEvent OpenError("device " & deviceIndex.ToString & " not available")
            Exit Sub
        End If

        If _IsOpen Then
            ' Passing False skips the buffer clear and the two-period wait before the old handle
            ' is closed.
            Close(False)
        End If

        ' _device and _threading are set before the open attempt, so a failed open still leaves
        ' them pointing at the new index.
        _device = deviceIndex
        _threading = wThread
        _lastApiResult = FT_OpenByIndex(deviceIndex, _handle)
        Push($"open: ft_openbyindex status({CType(_lastApiResult, FT_Status).ToString}) handle({_handle.ToString})")
        ' On failure, OpenError is raised and _IsOpen stays False, so no sender thread is started.
        If _lastApiResult <> FT_Status.Ok Then
            RaiseEvent OpenError("device " & deviceIndex.ToString & " could not be opened")
            Exit Sub
        End If
        _lastApiResult = FT_ResetDevice(_handle)
        Push($"open: ft_resetdevice status({CType(_lastApiResult, FT_Status).ToString})")
        ' The line speed comes from a fixed divisor of 12, not from the BaudRate values. Framing
        ' is then 8 data bits, 2 stop bits, no parity and no flow control.
        _lastApiResult = FT_SetDivisor(_handle, 12)
        Push($"open: ft_setdivisor status({CType(_lastApiResult, FT_Status).ToString})")
        _lastApiResult = FT_SetDataCharacteristics(_handle, DataBits.Bits8, StopBits.StopBits2, Parity.None)
        Push($"open: ft_setdatacharacteristics status({CType(_lastApiResult, FT_Status).ToString})")
        _lastApiResult = FT_SetFlowControl(_handle, FlowControl.None, 0, 0)
        Push($"open: ft_setflowcontrol status({CType(_lastApiResult, FT_Status).ToString})")
        _lastApiResult = FT_ClrRts(_handle)
        Push($"open: ft_clrrts status({CType(_lastApiResult, FT_Status).ToString})")
        ' The status codes after the open are only logged. This flag is set whatever they returned.
        _IsOpen = True
        Push($"open: isopen({_IsOpen.ToString})")
        ' The handle is stored on the device before DevicesUpdate runs, so the refreshed list sees
        ' it.
        _devices(deviceIndex).ftHandle = _handle
        DevicesUpdate()
        If wThread Then
            ' The thread is created only here and ends only through Close, which clears _IsOpen
            ' and then joins it.
            Dim thr As New Threading.Thread(AddressOf WriteDMX)
            _senderThread = thr
            thr.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the sender thread. Each pass purges both driver queues, raises and drops a break,
    ''' sends one frame and sleeps, until _IsOpen is False.
    ''' </summary>
    Private Sub WriteDMX()
        While _IsOpen
            Try
                _lastApiResult = FT_Purge(_handle, PurgeFlags.PurgeTx)
                _lastApiResult = FT_Purge(_handle, PurgeFlags.PurgeRx)
                _lastApiResult = FT_SetBreakOn(_handle)
                _lastApiResult = FT_SetBreakOff(_handle)
                Dim BytesWritten As Integer = 0
                ' Dim with upper bound _buffer.Length gives 513 elements. buf(0) stays 0 and
                ' becomes the start code, and BlockCopy puts the 512 channel bytes at offsets 1 to
                ' 512. The buffer is copied without _buffer_lock.
                Dim buf(_buffer.Length) As Byte ' One additional byte for the start code.
                System.Buffer.BlockCopy(_buffer, 0, buf, 1, _buffer.Length)
                _lastApiResult = FT_Write_Bytes(_handle, buf(0), buf.Length, BytesWritten)
                ' Thread.Sleep takes milliseconds, so _frequency is the gap between frames in ms,
                ' not a rate.
                Threading.Thread.Sleep(_frequency)
            Catch ex As Exception

            End Try
        End While
    End Sub

    ''' <summary>
    ''' With disposing True, an open device is closed and any error from Close is swallowed.
    ''' _IsDisposed is set even if Close failed, so repeat calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _IsDisposed Then
            If disposing Then
                Try
                    If _IsOpen Then
                        Me.Close()
                    End If
                Catch ex As Exception

                End Try
            End If
            _IsDisposed = True
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(disposing:=True)
        ' The work is already done here, so the runtime is told not to run a finalizer for this
        ' object.
        GC.SuppressFinalize(Me)
    End Sub
End Class
#End Region
