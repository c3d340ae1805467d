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
            FT2232H
            FT4232H
            FT232H
        End Enum

        Public Enum StatusCode
            NSUCCESS = 0
            DEVICE_NOT_FOUND
            DEVICE_NOT_OPENED
            IO_ERROR
            INVALID_PARAMETER
        End Enum

        Public Enum Data_Bits
            SevenDataBits = 7
            EightDataBits = 8
        End Enum

        Public Enum Parity
            NONE = 0
            ODD
            EVEN
            MARK
            SPACE
        End Enum

        Public Enum Stop_Bits
            Stop_Bit_1 = 0
            Stop_Bit_2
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

        ''' <summary>
        ''' The attached device with this serial number; Nothing here.
        ''' </summary>
        Friend Shared Function FindDevice(serialNumber As String) As DeviceInfo
            Dim devices As List(Of DeviceInfo) = Nothing
            Dim status As StatusCode
            If ListDevices(devices, status) AndAlso devices IsNot Nothing Then
                For Each d As DeviceInfo In devices
                    If String.Equals(d.SerialNumber, serialNumber, StringComparison.OrdinalIgnoreCase) Then Return d
                Next
            End If
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Serial settings for the FTDI device with this serial number. Open fails while no such
    ''' device is attached (always, here).
    ''' </summary>
    Public Class FTDIUSBConnection
        Private mIsOpen As Boolean

        Public Sub New(serialNumber As String, baudRate As Integer, dataBits As FTDI.Data_Bits, parity As FTDI.Parity, stopBits As FTDI.Stop_Bits)
            Me.SerialNumber = serialNumber
            Me.BaudRate = baudRate
            Me.DataBits = dataBits
            Me.Parity = parity
            Me.StopBits = stopBits
        End Sub

        Public ReadOnly Property SerialNumber As String
        Public ReadOnly Property BaudRate As Integer
        Public ReadOnly Property DataBits As FTDI.Data_Bits
        Public ReadOnly Property Parity As FTDI.Parity
        Public ReadOnly Property StopBits As FTDI.Stop_Bits

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return mIsOpen
            End Get
        End Property

        Friend Function Open() As Boolean
            mIsOpen = FTDI.FindDevice(SerialNumber) IsNot Nothing
            Return mIsOpen
        End Function

        Friend Sub Close()
            mIsOpen = False
        End Sub
    End Class

End Namespace
