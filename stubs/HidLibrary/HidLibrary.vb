' Stand-in for the HidLibrary package (not served here): one USB relay board of the
' USBRelay4/USBRelay8 kind (product string "USBRelay4" or "USBRelay8", 4 or 8 relays).
' The board is chosen by the environment variable HIDRELAY_BOARD (USBRelay4 when unset, "none" for
' no board). It keeps its relay states in the text file named by HIDRELAY_STATE (default
' usbrelay.state in the temp folder), so a run can read them, and answers the board's feature
' reports: write {0, 255|253, n} switches relay n on|off, {0, 254|252} all on|off; a feature read
' gives {reportid, serial(5), 0, 0, states}, relay n at bit n-1 of the last byte.

Imports System.IO

Public Class HidDevices
    Public Shared Function Enumerate() As IEnumerable(Of HidDevice)
        Dim board As String = If(Environment.GetEnvironmentVariable("HIDRELAY_BOARD"), "USBRelay4")
        Dim found As New List(Of HidDevice)
        If board.Equals("USBRelay4", StringComparison.OrdinalIgnoreCase) Then found.Add(New HidDevice("USBRelay4", 4))
        If board.Equals("USBRelay8", StringComparison.OrdinalIgnoreCase) Then found.Add(New HidDevice("USBRelay8", 8))
        Return found
    End Function
End Class

Public Class HidDeviceAttributes
    Public Property ProductId As Integer
    Public Property VendorId As Integer
    Public Property ProductHexId As String = ""
    Public Property VendorHexId As String = ""
    Public Property Version As Integer
End Class

Public Class HidDeviceCapabilities
    Public Property FeatureReportByteLength As Short
    Public Property InputReportByteLength As Short
    Public Property OutputReportByteLength As Short
End Class

Public Class HidReport
    Public Property ReportId As Byte
    Public Property Data As Byte() = {}
End Class

Public Class HidDeviceData
    Public Enum ReadStatus
        Success
        NoDataRead
    End Enum
    Public Property Data As Byte() = {}
    Public Property Status As ReadStatus
End Class

Public Class HidDevice
    Private Const SERIAL As String = "RLY01"
    Private ReadOnly _product As String
    Private ReadOnly _relays As Integer
    Private _open As Boolean

    Public Sub New(product As String, relays As Integer)
        _product = product
        _relays = relays
        DevicePath = StatePath
        Attributes = New HidDeviceAttributes With {.VendorId = &H16C0, .ProductId = &H5DF, .VendorHexId = "0x16C0", .ProductHexId = "0x05DF", .Version = &H100}
        Capabilities = New HidDeviceCapabilities With {.FeatureReportByteLength = 9}
    End Sub

    ''' <summary>
    ''' The file holding the board's relay states.
    ''' </summary>
    Public Shared ReadOnly Property StatePath As String
        Get
            Return If(Environment.GetEnvironmentVariable("HIDRELAY_STATE"), Path.Combine(Path.GetTempPath(), "usbrelay.state"))
        End Get
    End Property

    Public Property Description As String = "HID-compliant device"
    Public Property DevicePath As String = ""
    Public Property ReadHandle As IntPtr
    Public Property WriteHandle As IntPtr
    Public Property MonitorDeviceEvents As Boolean
    Public Property Attributes As New HidDeviceAttributes
    Public Property Capabilities As New HidDeviceCapabilities
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return _open
        End Get
    End Property
    Public Sub OpenDevice()
        _open = True
    End Sub
    Public Sub CloseDevice()
        _open = False
    End Sub
    Public Function ReadProduct(ByRef data As Byte()) As Boolean
        data = New Byte(253) {}
        Text.Encoding.Unicode.GetBytes(_product, 0, _product.Length, data, 0)
        Return True
    End Function
    Public Function ReadManufacturer(ByRef data As Byte()) As Boolean
        data = New Byte(253) {}
        Text.Encoding.Unicode.GetBytes("www.dcttech.com", 0, 15, data, 0)
        Return True
    End Function
    Public Function ReadFeatureData(ByRef data As Byte(), Optional reportId As Byte = 0) As Boolean
        data = New Byte(Capabilities.FeatureReportByteLength - 1) {}
        data(0) = reportId
        Text.Encoding.ASCII.GetBytes(SERIAL, 0, SERIAL.Length, data, 1)
        data(8) = ReadState()
        Return True
    End Function
    Public Function WriteFeatureData(data As Byte()) As Boolean
        Dim all As Integer = (1 << _relays) - 1
        Dim state As Integer = ReadState()
        Select Case data(1)
            Case 254 : state = all
            Case 252 : state = 0
            Case 255, 253
                If data(2) < 1 OrElse data(2) > _relays Then Return True
                Dim bit As Integer = 1 << (data(2) - 1)
                state = If(data(1) = 255, state Or bit, state And Not bit)
            Case Else
                Return False
        End Select
        WriteState(state)
        Return True
    End Function
    Public Function ReadReport() As HidReport
        Return New HidReport
    End Function
    ''' <summary>
    ''' The board sends no input reports.
    ''' </summary>
    Public Function Read() As HidDeviceData
        Return New HidDeviceData With {.Status = HidDeviceData.ReadStatus.NoDataRead}
    End Function

    ''' <summary>
    ''' The file reads "product=..", "state=n" (bit n-1 for relay n) and "relays=1,0,..".
    ''' </summary>
    Private Function ReadState() As Byte
        If Not File.Exists(StatePath) Then Return 0
        For Each line In File.ReadAllLines(StatePath)
            If line.StartsWith("state=") Then Return CByte(line.Substring(6))
        Next
        Return 0
    End Function
    Private Sub WriteState(state As Integer)
        Dim relays = Enumerable.Range(0, _relays).Select(Function(i) If((state >> i And 1) = 1, "1", "0"))
        File.WriteAllText(StatePath, $"product={_product}{vbLf}state={state}{vbLf}relays={String.Join(",", relays)}{vbLf}")
    End Sub
End Class
