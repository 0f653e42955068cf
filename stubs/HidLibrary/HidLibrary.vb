' Stand-in for the HidLibrary package (not served here): one USB relay board.
' TODO(issue 8): the board's behaviour; for now only the members HIDRelay calls.

Public Class HidDevices
    Public Shared Function Enumerate() As IEnumerable(Of HidDevice)
        Return New List(Of HidDevice)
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
        WaitTimedOut
        WaitFail
        NoDataRead
        ReadError
        NotConnected
    End Enum
    Public Property Data As Byte() = {}
    Public Property Status As ReadStatus
End Class

Public Class HidDevice
    Public Property Description As String = ""
    Public Property DevicePath As String = ""
    Public Property ReadHandle As IntPtr
    Public Property WriteHandle As IntPtr
    Public Property MonitorDeviceEvents As Boolean
    Public Property Attributes As New HidDeviceAttributes
    Public Property Capabilities As New HidDeviceCapabilities
    Public ReadOnly Property IsConnected As Boolean
    Public ReadOnly Property IsOpen As Boolean
    Public Sub OpenDevice()
    End Sub
    Public Sub CloseDevice()
    End Sub
    Public Function ReadProduct(ByRef data As Byte()) As Boolean
        Return False
    End Function
    Public Function ReadManufacturer(ByRef data As Byte()) As Boolean
        Return False
    End Function
    Public Function ReadFeatureData(ByRef data As Byte(), Optional reportId As Byte = 0) As Boolean
        Return False
    End Function
    Public Function WriteFeatureData(data As Byte()) As Boolean
        Return False
    End Function
    Public Function ReadReport() As HidReport
        Return New HidReport
    End Function
    Public Function Read() As HidDeviceData
        Return New HidDeviceData With {.Status = HidDeviceData.ReadStatus.NotConnected}
    End Function
End Class
