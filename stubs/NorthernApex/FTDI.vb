' Stand-in for the maker's NorthernApex.FTDI wrapper of the FTDI USB-serial driver, written from the
' calls in src/ (not the maker's code). No FTDI device is ever found here: ListDevices reports
' none, and a connection to a serial number never opens.

Namespace NorthernApex.FTDI

    Public Class FTDI

        Public Enum DeviceId
            Unknown = 0
            FT232BM
            FT2232
            FT232R
        End Enum

        Public Enum StatusCode
            NSUCCESS = 0
            DEVICE_NOT_FOUND
            DEVICE_NOT_OPENED
            IO_ERROR
            INVALID_PARAMETER
        End Enum

        Public Enum Data_Bits
            EightDataBits = 8
        End Enum

        Public Enum Parity
            NONE = 0
        End Enum

        Public Enum Stop_Bits
            Stop_Bit_1 = 0
        End Enum

        Public Class DeviceInfo
            Public ID As DeviceId
            Public SerialNumber As String
        End Class

        ''' <summary>
        ''' Lists the attached FTDI devices. None is attached here: returns False with status
        ''' DEVICE_NOT_FOUND and leaves devices as it was.
        ''' </summary>
        Public Shared Function ListDevices(ByRef devices As List(Of DeviceInfo), ByRef status As StatusCode) As Boolean
            status = StatusCode.DEVICE_NOT_FOUND
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Serial settings for the FTDI device with this serial number. Open fails while no such
    ''' device is attached (always, here).
    ''' </summary>
    Public Class FTDIUSBConnection
        Public Sub New(serialNumber As String, baudRate As Integer, dataBits As FTDI.Data_Bits, parity As FTDI.Parity, stopBits As FTDI.Stop_Bits)
            Me.SerialNumber = serialNumber
            Me.BaudRate = baudRate
        End Sub

        Public ReadOnly Property SerialNumber As String
        Public ReadOnly Property BaudRate As Integer

        ''' <summary>
        ''' Opens when ListDevices lists a device with this serial number.
        ''' </summary>
        Friend Function Open() As Boolean
            Dim devices As List(Of FTDI.DeviceInfo) = Nothing
            Return FTDI.ListDevices(devices, Nothing) AndAlso devices.Exists(Function(d) d.SerialNumber = SerialNumber)
        End Function
    End Class

End Namespace
