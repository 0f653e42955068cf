' Drives a USB serial DMX512 interface through the native ftd2xx.dll driver. The constructor lists
' the attached devices once into _devices, keyed by driver index. Open sets up one of them with
' the DMX512 line settings, and an optional sender thread then sends the shared 512-byte _buffer
' over and over as a DMX packet. Callers change channel values through Buffer or ClearBuffer,
' which write under _buffer_lock, while WriteDMX reads _buffer on each pass until _IsOpen turns
' False. Close clears _IsOpen and joins the sender before it resets and closes the handle. Most
' driver calls leave their return code in _lastApiResult, which Push log lines and Status report.
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class ENTTEC : Inherits lorvitroBase : Implements IDisposable

  ''' <summary>
  ''' Filled in two stages: DevicesBuild sets DeviceIndex, SerialNumber and Description from the
  ''' device list, and DevicesUpdate fills the other fields only once ftHandle is non-zero, which
  ''' Open sets just for the device it opens.
  ''' </summary>
  Private Class FTDevice : Inherits lorvitroBase
    Public BitMode As BitMode
    Public Description As String
    Public DeviceIndex As Integer
    Public Estatus As Integer
    Public ftHandle As IntPtr = IntPtr.Zero
    Public ID As Integer
    Public MStatus As ModemStatus
    Public RxQBytes As Integer
    Public SerialNumber As String
    Public TxQBytes As Integer
    ''' <summary>
    ''' Type and VidPid keep "unknown" until FT_GetDeviceInfo succeeds on an open handle in
    ''' DevicesUpdate.
    ''' </summary>
    Public Type As String = "unknown"
    Public VidPid As String = "unknown"
  End Class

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

  Private Enum BitMode As Integer
    RESET_BITMODE = &H0
    ASYNCHRONOUS_BIT_BANG = &H1
    MPSSE = &H2
    SYNCHRONOUS_BIT_BANG = &H4
    MCU_HOST = &H8
    OPTO_ISOLATE = &H10
  End Enum

  Private Enum DataBits As Byte
    Bits8 = &H8
    Bits7 = &H7
  End Enum

  ''' <summary>
  ''' Members after Unknown count up from 0 in declaration order, and DevicesUpdate casts the
  ''' driver's type code straight to this enum, so inserting or reordering members changes the
  ''' reported name; a code past the last member is shown as its number by ToString.
  ''' </summary>
  Private Enum DeviceType As Integer
    Unknown = -1
    DeviceBM
    DeviceAM
    Device100AX
    DeviceUNKNOWN
    Device2232
    Device232R
    Device2232H
    Device4232H
    Device232H
    DeviceX_SERIES
    Device4222H_0
    Device4222H_1_2
    Device4222H_3
    Device4222_PROG
    DeviceFT900
    DeviceFT930
    DeviceUMFTPD3A
    Device2233HP
    Device4233HP
    Device2232HP
    Device4232HP
    Device233HP
    Device232HP
    Device2232HA
    Device4232HA
  End Enum

  ''' <summary>
  ''' A structure's fields are laid out in declaration order by default, so reordering or resizing
  ''' them changes the memory layout any native call would see.
  ''' </summary>
  Structure FT_PROGRAM_DATA
    Dim AIsHighCurrent As Byte
    Dim AIsVCP As Byte
    Dim BIsHighCurrent As Byte
    Dim BIsVCP As Byte
    Dim Description As Integer
    Dim IFAIsFastSer As Byte
    Dim IFAIsFifo As Byte
    Dim IFAIsFifoTar As Byte
    Dim IFBIsFastSer As Byte
    Dim IFBIsFifo As Byte
    Dim IFBIsFifoTar As Byte
    Dim IsoIn As Byte
    Dim IsoInA As Byte
    Dim IsoInB As Byte
    Dim IsoOut As Byte
    Dim IsoOutA As Byte
    Dim IsoOutB As Byte
    Dim Manufacturer As Integer
    Dim ManufacturerID As Integer
    Dim MaxPower As Short
    Dim PnP As Short
    Dim ProductID As Short
    Dim PullDownEnable As Byte
    Dim PullDownEnable5 As Byte
    Dim RemoteWakeup As Short
    Dim Rev4 As Byte
    Dim Rev5 As Byte
    Dim SelfPowered As Short
    Dim SerialNumber As Integer
    Dim SerNumEnable As Byte
    Dim SerNumEnable5 As Byte
    Dim Signature1 As Integer
    Dim Signature2 As Integer
    Dim USBVersion As Short
    Dim USBVersion5 As Short
    Dim USBVersionEnable As Byte
    Dim USBVersionEnable5 As Byte
    Dim VendorID As Short
    Dim Version As Integer
  End Structure

  ''' <summary>
  ''' Values run from 0 to 17 in declaration order, and the log lines cast _lastApiResult to this
  ''' enum to name it, e.g. a return of 2 prints as DeviceNotFound, so the order must not change.
  ''' </summary>
  Private Enum FT_Status As Integer
    Ok = 0
    InvalidHandle
    DeviceNotFound
    DeviceNotOpen
    IoError
    InsufficientResources
    InvalidParameter
    InvalidBaudRate
    DeviceNotOpenedForErase
    DeviceNotOpenedForWrite
    FailedToWriteDevice
    EepromReadFailed
    EepromWriteFailed
    EepromEraseFailed
    EepromNotPresent
    EepromNotProgrammed
    InvalidArgs
    OtherError
  End Enum

  Private Enum FlowControl As UInt16
    None = &H0
    RtsCts = &H100
    DtrDsr = &H200
    XonXoff = &H400
  End Enum

  ''' <summary>
  ''' DevicesBuild writes these flags as literals: &amp;H80000000 to get the count, and
  ''' &amp;H40000000 combined with 1 or 2, the values of OpenType's serial-number and description
  ''' members, to choose which string is read for an index.
  ''' </summary>
  Private Enum ListType As Integer
    LIST_NUMBER_ONLY = &H80000000
    LIST_BY_INDEX = &H40000000
    LIST_ALL = &H20000000
  End Enum

  ''' <summary>
  ''' These are single bits, so the driver's value may combine several; &amp;H30, for example, is
  ''' CTS and DSR together and has no single member name.
  ''' </summary>
  Private Enum ModemStatus As Integer
    Status_CTS = &H10
    Status_DSR = &H20
    Status_RI = &H40
    Status_DCD = &H80
  End Enum

  ''' <summary>
  ''' Raised from inside Open, on the caller's thread, when the index is not in _devices or
  ''' FT_OpenByIndex returns non-zero; in both cases Open returns with _IsOpen unchanged.
  ''' </summary>
  Public Event OpenError(message As String)

  Private Enum OpenType As Integer
    OPEN_BY_SERIAL_NUMBER = 1
    OPEN_BY_DESCRIPTION = 2
  End Enum

  Private Enum Parity As Byte
    None = &H0
    [Odd] = &H1
    Even = &H2
    Mark = &H3
    Space = &H4
  End Enum

  Private Enum PurgeCommands As Integer
    Purge_RX = &H1
    Purge_TX = &H2
  End Enum

  Private Enum PurgeFlags As Byte
    PurgeRx = &H1
    PurgeTx = &H2
  End Enum

  Private Enum StopBits As Byte
    StopBits1 = &H0
    StopBits2 = &H2
  End Enum

  Private Const In_Buffer_Size = &H100000
  Private Const In_Buffer_Index = &HFFFFF
  Private Const Out_Buffer_Size = &H10000
  Private Const Out_Buffer_Index = &HFFFF
  Public Const EVENT_RXCHAR = &H1
  Public Const EVENT_MODEM_STATUS = &H2
  Public Const WAIT_ABANDONED = &H80
  Public Const WAIT_OBJECT_0 = &H0
  Public Const WAIT_TIMEOUT = &H102
  Public Const INFINITE = -1

  Dim _Any As Boolean
  Dim _containserror As Boolean
  Dim _containsverbose As Boolean
  Dim _ready As Boolean = False
  Dim _inspecting As Boolean = False
  Dim _isDraggingSelection As Boolean = False
  Dim _selectionStartMsgIndex As Integer = -1
  Dim _selectionEndMsgIndex As Integer = -1
  Dim _AnyDevicesFound As Boolean
  Dim _device As Integer
  Dim _parentForm As System.Windows.Forms.Form
  Private _pause As Boolean = False

  ''' <summary>
  ''' Channel 1 is at index 0. In this class the array is created only here; Buffer and ClearBuffer
  ''' copy into it or clear it, so WriteDMX keeps reading the same array.
  ''' </summary>
  Private _buffer As Byte() = New Byte(511) {}
  Private ReadOnly _buffer_lock As New Object()

  Private ReadOnly _devices As New Dictionary(Of Integer, FTDevice)
  ''' <summary>
  ''' Used as the pause in milliseconds between packets in WriteDMX, and doubled as the wait in
  ''' Close.
  ''' </summary>
  Private _frequency As Integer = 200 ' 200 = 5Hz, 40 = 25Hz

  ''' <summary>
  ''' One handle shared by Open, WriteDMX and Close; Open also copies it into the opened device's
  ''' ftHandle.
  ''' </summary>
  Private _handle As IntPtr = IntPtr.Zero
  Private _IsDisposed As Boolean
  Private _IsOpen As Boolean
  Private _IsReady As Boolean
  ''' <summary>
  ''' Overwritten by every call that stores a driver result, including those on the sender thread,
  ''' so Status shows whichever call ran last.
  ''' </summary>
  Private _lastApiResult As Integer
  Private _threading As Boolean
  Private _senderThread As Thread
  Private _includeBufferInStatus As Boolean = True

  ''' <summary>
  ''' Devices are listed only here, so a device plugged in later is not in _devices for this
  ''' instance.
  ''' </summary>
  Public Sub New()
    Push("new: calling devicesbuild", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    DevicesBuild()
    Push("new: < < devices > >", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    For Each d As FTDevice In _devices.Values
      Push(d.Status, lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    Next
  End Sub

  Public ReadOnly Property BufferHexDump As lorvitroMessages
    Get
      ' Dumps the live 512-byte array as it is at the moment of the read.
      BufferHexDump = StatusMessages("BufferHexDump")
      BufferHexDump.StoreHexDump(_buffer, "BufferHexDump")
    End Get
  End Property

  Public ReadOnly Property BuildInfo As String
    Get
      Dim info As New WinEnviron.BuildInfo()
      BuildInfo = WinEnviron.BuildInfo.AssemblyInfo & "-" & WinEnviron.BuildInfo.oe
    End Get
  End Property

  ''' <summary>
  ''' The getter returns the internal array itself, not a copy, so writes through it change what the
  ''' sender transmits.
  ''' </summary>
  Public Property Buffer As Byte()
    Get
      Return _buffer
    End Get
    Set(value As Byte())
      ' A value of any other length throws ArgumentException; a Nothing value fails at .Length; a
      ' valid value is dropped without error while the device is closed.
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
      ' Looks up _device, which is 0 until Open changes it; throws KeyNotFoundException when no
      ' device has that key, and returns Nothing if the driver's string read failed in
      ' DevicesBuild.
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

  Public ReadOnly Property Log(Optional clear As Boolean = True) As lorvitroMessages
    Get
      ' The message set is taken before FlushMessages runs when clear is True.
      Log = Me.lorvitroMessages
      If (clear) Then FlushMessages()
    End Get
  End Property

  Public ReadOnly Property SerialNumber As String
    Get
      Return _devices(_device).SerialNumber
    End Get
  End Property

  ''' <summary>
  ''' Shadows the base Status and rebuilds the report on each read; because it calls DevicesUpdate,
  ''' every read also queries the driver for each open device's queues, modem status and bit mode.
  ''' </summary>
  Public Shadows ReadOnly Property Status As lorvitroMessages
    Get
      Status = StatusMessages("Status")
      Status.StoreTitled("buildinfo", BuildInfo, "Status")
      Status.StoreTitled("ready", _IsReady.ToString, "Status")
      Status.StoreTitled("open", _IsOpen.ToString, "Status")
      Status.StoreTitled("handle", _handle.ToString, "Status")
      Status.StoreTitled("ft_status", _lastApiResult.ToString, "Status")
      Status.StoreTitled("threading", _threading.ToString, "Status")
      Status.StoreTitled("current device", _device.ToString, "Status")

      Status.StoreSep2("device list", "Status")
      DevicesUpdate()

      If _devices.Count > 0 Then
        For Each d As KeyValuePair(Of Integer, FTDevice) In _devices
          Status.Chain(d.Value.Status, "Status")
        Next
      Else
        Status.Store("no valid DMX devices detected", "Status")
      End If

      If (_includeBufferInStatus) Then
        Status.StoreSep2("Buffer", "Status")
        Status.Chain(BufferHexDump, "Status")
      End If

    End Get
  End Property

  ''' <summary>
  ''' Zeroes all 512 channels under the lock even while closed, unlike the Buffer setter; does
  ''' nothing once disposed.
  ''' </summary>
  Public Sub ClearBuffer()
    If Not _IsDisposed Then
      SyncLock _buffer_lock
        Array.Clear(_buffer, 0, _buffer.Length)
      End SyncLock
    End If
  End Sub

  ''' <summary>
  ''' Does nothing when not open; otherwise it stops the sender before it touches the handle.
  ''' </summary>
  Public Sub Close(Optional withclear As Boolean = True)
    If _IsOpen Then
      If withclear Then
        ' Clear the buffer and wait for a full update if necessary
        ClearBuffer()
        ' With _frequency at 200 this waits 400 ms, two sender intervals, so the sender can send
        ' the zeroed buffer before it stops.
        Thread.Sleep(_frequency * 2)
      End If

      ' The sender loop tests _IsOpen, so clearing it first is what lets Join return; Join waits
      ' out the current pass, including its sleep.
      _IsOpen = False
      If _senderThread IsNot Nothing Then
        _senderThread.Join()
        _senderThread = Nothing
      End If

      ' _handle keeps its value after FT_Close, so a later Open overwrites it.
      _lastApiResult = FT_ResetDevice(_handle)
      _lastApiResult = FT_Close(_handle)

    End If
  End Sub

  ''' <summary>
  ''' Fills _devices with keys 0 to count-1, the same indices FT_OpenByIndex takes; Add throws on a
  ''' key that is already present, so this runs once, from the constructor.
  ''' </summary>
  Private Sub DevicesBuild()
    Dim cnt As Integer
    ' 16 bytes for the serial number and 64 for the description are the sizes handed to the driver
    ' for each string.
    Dim serial(15) As Byte
    Dim desc(63) As Byte

    Try
      'step 1
      _IsReady = False

      'step 2
      ' Ascertain the number of connected UsbFT devices
      _lastApiResult = FT_GetNumberOfDevices(cnt, vbNullChar, &H80000000)

      Push("devicesbuild: ft_getnumberofdevices status(" & DirectCast(_lastApiResult, FT_Status).ToString & ") count(" & cnt.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

      'step 3
      For i As Integer = 0 To cnt - 1

        Dim d As New FTDevice

        d.DeviceIndex = i

        'step 4 serialnumber
        Array.Clear(serial, 0, serial.Length)
        ' Clearing the array before each call keeps bytes from the previous device's longer string
        ' out of this one.
        _lastApiResult = FT_GetDeviceString(i, serial, &H40000000 Or &H1)
        ' A serial of "AB12" followed by twelve zero bytes becomes "AB12": the zeros are trimmed
        ' first, then any surrounding whitespace.
        Dim str = System.Text.Encoding.ASCII.GetString(serial).Trim(ControlChars.NullChar).Trim
        Push("devicesbuild: ft_getdevicestring status(" & DirectCast(_lastApiResult, FT_Status).ToString & ") serialnumber(" & str & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        ' On a non-zero status SerialNumber stays Nothing, but the device is still added.
        If _lastApiResult = 0 Then d.SerialNumber = str

        'step 5 description
        Array.Clear(desc, 0, desc.Length)
        _lastApiResult = FT_GetDeviceString(i, desc, &H40000000 Or &H2)
        str = System.Text.Encoding.ASCII.GetString(desc).Trim(ControlChars.NullChar).Trim
        Push("devicesbuild: ft_getdevicestring status(" & DirectCast(_lastApiResult, FT_Status).ToString & ") description(" & str & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
        If _lastApiResult = 0 Then d.Description = str

        'step 6
        _devices.Add(i, d)

      Next

      'step 7
      _IsReady = True

      Push("devicesbuild: devicesbuild done isready(" & _IsReady.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    Catch ex As Exception
      ' An exception leaves _IsReady False, and the devices added before it stay in _devices.
      Push("Error: DevicesBuild failed. Details: " & ex.Message, lorvitroMessages.lorvitroMessage.eSeverity.msError)
    End Try

  End Sub

  ''' <summary>
  ''' Reads type, id, queues, modem status and bit mode from the driver for each open device.
  ''' </summary>
  Private Sub DevicesUpdate()
    For Each d As FTDevice In _devices.Values
      ' Only a device Open has given a handle is queried; the others keep their enumeration
      ' values.
      If d.ftHandle = IntPtr.Zero Then Continue For
      Dim ftType, id, modem As Integer
      Dim mode As Byte
      ' Fresh serial and description arrays are passed and then discarded; only the type code and
      ' id are used.
      If FT_GetDeviceInfo(d.ftHandle, ftType, id, New Byte(15) {}, New Byte(63) {}, IntPtr.Zero) = 0 Then
        d.Type = DirectCast(ftType, DeviceType).ToString
        d.ID = id
        ' An id of 255, for example, becomes "000000FF".
        d.VidPid = id.ToString("X8")
      End If
      ' The queue counts and event status are written straight into the device's fields; this is
      ' the only call in the loop that updates _lastApiResult.
      _lastApiResult = FT_GetStatus(d.ftHandle, d.RxQBytes, d.TxQBytes, d.Estatus)
      If FT_GetModemStatus(d.ftHandle, modem) = 0 Then d.MStatus = DirectCast(modem, ModemStatus)
      If FT_GetBitMode(d.ftHandle, mode) = 0 Then d.BitMode = DirectCast(CInt(mode), BitMode)
    Next
  End Sub

  ''' <summary>
  ''' Precondition: deviceIndex must be a key built by DevicesBuild.
  ''' </summary>
  Public Sub Open(deviceIndex As Integer, wThread As Boolean)

    'step 1 check for device exists
    Push("open: deviceindex(" & deviceIndex.ToString & ") wthread(" & wThread.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    If Not _devices.ContainsKey(deviceIndex) Then
      RaiseEvent OpenError("device " & deviceIndex.ToString & " not available")
      Return
    End If

    ' Closes without clearing or waiting, so the buffer contents carry over to the new device.
    If _IsOpen Then Close(False)

    _device = deviceIndex
    _threading = wThread

    'step 2
    _lastApiResult = FT_OpenByIndex(deviceIndex, _handle)

    ' Each driver result is logged and kept in _lastApiResult. After the open, the steps go on
    ' whatever it returns.
    Push("open: ft_openbyindex status(" & DirectCast(_lastApiResult, FT_Status).ToString & ") handle(" & _handle.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)
    ' On failure, _device and _threading already hold the new values while _IsOpen stays False.
    If _lastApiResult <> FT_Status.Ok Then
      RaiseEvent OpenError("device " & deviceIndex.ToString & " could not be opened")
      Return
    End If
    ' Reset the USB device (from original example, seemingly unnecessary)
    _lastApiResult = FT_ResetDevice(_handle)
    Push("open: ft_resetdevice status(" & DirectCast(_lastApiResult, FT_Status).ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    'step 3
    ' Set the baud rate for DMX512 serial communications
    _lastApiResult = FT_SetDivisor(_handle, &HC)
    Push("open: ft_setdivisor status(" & DirectCast(_lastApiResult, FT_Status).ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    'step 4
    ' Set character settings for DMX512 serial communications
    _lastApiResult = FT_SetDataCharacteristics(_handle, DataBits.Bits8, StopBits.StopBits2, Parity.None)
    Push("open: ft_setdatacharacteristics status(" & DirectCast(_lastApiResult, FT_Status).ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    'step 5
    ' Set flow control setting for DMX512 serial communications
    _lastApiResult = FT_SetFlowControl(_handle, FlowControl.None, 0, 0)
    Push("open: ft_setflowcontrol status(" & DirectCast(_lastApiResult, FT_Status).ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    'step 6
    ' Clear RTS ((re)action) for DMX512 serial communications 
    _lastApiResult = FT_ClrRts(_handle)
    Push("open: ft_clrrts status(" & DirectCast(_lastApiResult, FT_Status).ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    'step 7
    _IsOpen = True
    Push("open: isopen(" & _IsOpen.ToString & ")", lorvitroMessages.lorvitroMessage.eSeverity.msInfo)

    ' Giving only this device a handle is what lets DevicesUpdate query it.
    _devices(deviceIndex).ftHandle = _handle

    DevicesUpdate()

    'step 8
    If wThread Then
      ' The thread is not marked as a background thread, so it keeps the process alive until Close
      ' or Dispose clears _IsOpen.
      Dim write As New Thread(New ThreadStart(AddressOf WriteDMX))
      _senderThread = write
      write.Start()
    End If

  End Sub

  ''' <summary>
  ''' Each pass sends one DMX512 packet and then sleeps _frequency ms, repeating until _IsOpen is
  ''' False.
  ''' </summary>
  Private Sub WriteDMX()

    ' An exception in a pass is discarded and the loop goes on while the device is open.
    While _IsOpen
      Try
        ' Purge transmit and receive buffers
        _lastApiResult = FT_Purge(_handle, PurgeFlags.PurgeTx)
        _lastApiResult = FT_Purge(_handle, PurgeFlags.PurgeRx)

        ' Set transmit operation breaks
        _lastApiResult = FT_SetBreakOn(_handle)
        _lastApiResult = FT_SetBreakOff(_handle)

        ' Send the contents of the transmit buffer for this update
        Dim intBytesWritten As Integer = 0
        ' Dim with upper bound _buffer.Length makes 513 elements; index 0 stays zero as the DMX512
        ' start code.
        Dim txbuffer(_buffer.Length) As Byte
        ' Channel data is shifted by one, so _buffer(0) goes out as byte 1; the write passes
        ' txbuffer(0) by reference, so the driver reads all 513 bytes from the array's start.
        System.Buffer.BlockCopy(_buffer, 0, txbuffer, 1, _buffer.Length)

        'Note txbuffer.Length should be smaller than _outTransferSize set with SetUSBParameters
        _lastApiResult = FT_Write_Bytes(_handle, txbuffer(0), txbuffer.Length, intBytesWritten)

        'sleep determines update rate
        Thread.Sleep(_frequency)
      Catch ex As Exception
      End Try
    End While

  End Sub

#Region "IDisposable Support"

  Private Shared _bytesWritten As Integer = 0

  ''' <summary>
  ''' Close runs before _IsDisposed is set, so its ClearBuffer call still zeroes the buffer.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me._IsDisposed Then
      If disposing Then
        Try
          If Me._IsOpen Then
            Me.Close(True)
          End If
        Catch ex As Exception
        End Try
      End If

      ' Set even if Close threw, so a second Dispose does nothing.
      Me._IsDisposed = True
    End If
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

  ''' <summary>
  ''' Each declaration binds to a function in ftd2xx.dll and returns the driver's status code, where
  ''' 0 matches FT_Status.Ok.
  ''' </summary>
  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_Close(lnghandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_ClrDtr(lnghandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_ClrRts(lngHandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_GetBitMode(lnghandle As IntPtr, ByRef ucMode As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_GetDeviceInfo(
      lnghandle As IntPtr,
      ByRef lngFT_Type As Integer,
      ByRef lngID As Integer,
      pucSerialNumber() As Byte,
      pucDescription() As Byte,
      pvDummy As IntPtr) As Integer
  End Function

  ''' <summary>
  ''' Byte arrays are blittable and pinned while the call runs, so the driver writes the string
  ''' straight into the array passed.
  ''' </summary>
  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_ListDevices")>
  Public Shared Function FT_GetDeviceString(lngDeviceIndex As Integer,
                                            ByVal lpszDeviceString() As Byte,
                                            ByVal lngFlags As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_GetLatencyTimer(lnghandle As IntPtr, ByRef ucTimer As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_GetModemStatus(lnghandle As IntPtr, ByRef lngModemStatus As Integer) As Integer
  End Function

  ''' <summary>
  ''' Same entry point as FT_GetDeviceString with a different parameter shape; the flags argument
  ''' tells the driver how to read the other two.
  ''' </summary>
  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_ListDevices")>
  Public Shared Function FT_GetNumberOfDevices(ByRef lngNumberOfDevices As Integer,
                                               ByVal pvArg2 As String,
                                               ByVal lngFlags As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_GetQueueStatus(ByVal lnghandle As IntPtr, ByRef lngRxBytes As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_GetStatus(lnghandle As IntPtr,
                                      ByRef lngamountInRxQueue As Integer,
                                      ByRef lngAmountInTxQueue As Integer,
                                      ByRef lngEventStatus As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_OpenEx")>
  Public Shared Function FT_OpenByDescription(Description As String,
                                              lngFlags As Integer,
                                              ByRef lngHandle As IntPtr) As Integer
    ' Flags indicates the value to be passed as the dwFlags parameter in the 
    ' FT_OpenEx API call
  End Function

  ''' <summary>
  ''' The driver writes the new handle into lngHandle, which Open passes as _handle.
  ''' </summary>
  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_Open")>
  Public Shared Function FT_OpenByIndex(intDeviceNumber As Integer, ByRef lngHandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_OpenEx")>
  Public Shared Function FT_OpenBySerialNumber(SerialNumber As String,
                                               lngFlags As Integer,
                                               ByRef lngHandle As IntPtr) As Integer
    ' Flags indicates the value to be passed as the dwFlags parameter in the 
    ' FT_OpenEx API call
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_Purge(lnghandle As IntPtr, ByVal lngMask As Integer) As Integer
  End Function

  ''' <summary>
  ''' Pass the first element of a byte array; the driver writes up to lngBufferSize bytes starting
  ''' there.
  ''' </summary>
  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_Read")>
  Public Shared Function FT_Read_Bytes(lnghandle As IntPtr,
                                       ByRef lpvBuffer As Byte,
                                       ByVal lngBufferSize As Integer,
                                       ByRef lngBytesReturned As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_Read")>
  Public Shared Function FT_Read_String(lnghandle As IntPtr,
                                       ByVal lpvBuffer As String,
                                       ByVal lngBufferSize As Integer,
                                       ByRef lngBytesReturned As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_ResetDevice(lngHandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetBaudRate(lnghandle As IntPtr, lngBaudRate As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetBitMode(lnghandle As IntPtr, ucMask As Byte, ucEnable As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetBreakOff(lnghandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetBreakOn(lnghandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetChars(
      lnghandle As IntPtr,
      byEventChar As Byte,
      byEventCharEnabled As Byte,
      byErrorChar As Byte,
      byErrorCharEnabled As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetDataCharacteristics(lngHandle As IntPtr, byWordLength As Byte, byStopBits As Byte, byParity As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetDivisor(lngHandle As IntPtr, intDivisor As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetDtr(lnghandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetEventNotification(lnghandle As IntPtr, lngEventMask As Integer, lngEvent As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetFlowControl(
      lngHandle As IntPtr,
      intFlowControl As Integer,
      byXonChar As Byte,
      byXoffChar As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetLatencyTimer(lnghandle As IntPtr, ucTimer As Byte) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetRts(lnghandle As IntPtr) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetTimeouts(lnghandle As IntPtr, lngReadTimeout As Integer, lngWriteTimeout As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi)>
  Public Shared Function FT_SetUSBParameters(lnghandle As IntPtr, lngInTransferSize As Integer, lngOutTransferSize As Integer) As Integer
  End Function

  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_Write")>
  Public Shared Function FT_Write_String(lnghandle As IntPtr, ByVal lpvBuffer As String, ByVal lngBufferSize As Integer, ByRef lngBytesWritten As Integer) As Integer
  End Function

  ''' <summary>
  ''' Pass the first element of a byte array; the driver reads lngBufferSize bytes from that
  ''' address, as WriteDMX does with txbuffer.
  ''' </summary>
  <DllImport("ftd2xx.dll", CharSet:=CharSet.Ansi, EntryPoint:="FT_Write")>
  Public Shared Function FT_Write_Bytes(lnghandle As IntPtr, ByRef lpvBuffer As Byte, ByVal lngBufferSize As Integer, ByRef lngBytesWritten As Integer) As Integer
  End Function

End Class
