' Stand-in for the maker's FTDI USB driver wrapper: the reader's USB link is a device, so this is a
' plain stand-in. The attached devices are the files in the folder that the environment variable
' FTDI_DEVICES names (none without it); a file's name is the device's serial number.
Namespace FTDI

    Public NotInheritable Class FTDI

        Public Enum StatusCode
            FT_OK
        End Enum

        Public Enum Data_Bits
            EIGHT = 8
        End Enum

        Public Enum Parity
            NONE
        End Enum

        Public Enum Stop_Bits
            ONE
        End Enum

        Public Class DeviceInfo
            Public Flags As UInteger
            Public Type As String = "Reader file"
            Public ID As UInteger
            Public LocId As UInteger
            Public SerialNumber As String
            Public Description As String
        End Class

        ''' <summary>
        ''' The device files, in name order.
        ''' </summary>
        Friend Shared Function DeviceFiles() As String()
            Dim folder As String = Environment.GetEnvironmentVariable("FTDI_DEVICES")
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return New String() {}
            Dim files As String() = Directory.GetFiles(folder)
            Array.Sort(files, StringComparer.Ordinal)
            Return files
        End Function

        Friend Shared Function DevicePath(SerialNumber As String) As String
            Return Path.Combine(If(Environment.GetEnvironmentVariable("FTDI_DEVICES"), ""), SerialNumber)
        End Function

        Public Shared Function GetNumberOfDevices(ByRef Count As UInteger, ByRef Status As StatusCode) As Boolean
            Count = CUInt(DeviceFiles().Length)
            Status = StatusCode.FT_OK
            Return True
        End Function

        Public Shared Function GetDeviceInfo(Index As UInteger, ByRef Info As DeviceInfo) As Boolean
            Dim files As String() = DeviceFiles()
            If Index >= files.Length Then Return False
            Info = New DeviceInfo With {.SerialNumber = Path.GetFileName(files(CInt(Index))), .Description = files(CInt(Index))}
            Return True
        End Function
    End Class

    ''' <summary>
    ''' A link to the device with this serial number; the line settings are not applied.
    ''' </summary>
    Public Class FTDIUSBConnection
        Public ReadOnly DevicePath As String

        Public Sub New(SerialNumber As String, BaudRate As UInteger, DataBits As FTDI.Data_Bits, Parity As FTDI.Parity, StopBits As FTDI.Stop_Bits)
            Me.DevicePath = FTDI.DevicePath(SerialNumber)
        End Sub
    End Class

End Namespace
