' Stand-in for the maker's NorthernApex.Zebra.BarcodeEngine wrapper of the Zebra scanner SDK,
' written from the calls in src/ (not the maker's code). No scanner is ever attached here: the
' engine lists none, raises no event, and every scanner command fails.

Namespace NorthernApex.Zebra.BarcodeEngine

    Public Enum ActionCommand
        SCAN_ENABLE = 0
    End Enum

    Public Enum USBHostMode
        USB_COM = 4
    End Enum

    ''' <summary>
    ''' One scanner (or cradle) as the engine reports it.
    ''' </summary>
    Public Class scanner
        Public Property ScannerID As Integer
        Public Property Model As String
        Public Property ModelNumber As String
        Public Property PortName As String
        Public Property PortPath As String
        Public Property IsCradle As Boolean
        ''' <summary>The scanners seated in a cradle.</summary>
        Public Property SubScanners As New List(Of scanner)
        ''' <summary>The devices attached to a cradle.</summary>
        Public Property Devices As New List(Of scanner)
    End Class

    Public Class BarcodeScanData
        Public Sub New(decodedData As String)
            Me.DecodedData = decodedData
        End Sub

        Public ReadOnly Property DecodedData As String
    End Class

    Public Class BarcodeEngine
        Public Delegate Sub BarcodeReadDelegate(scanner As scanner, barcode As BarcodeScanData)
        Public Delegate Sub ScannerConnectionChangeDelegate(scanner As scanner, connected As Boolean)

        Public Event BarcodeRead As BarcodeReadDelegate
        Public Event ScannerConnectionChange As ScannerConnectionChangeDelegate

        ''' <summary>All scanners the engine knows: none.</summary>
        Public ReadOnly Property ScannerCount As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property ConnectedScannerCount As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property ScannerList As List(Of scanner)
            Get
                Return New List(Of scanner)
            End Get
        End Property

        ''' <summary>Scanner status events received so far: none.</summary>
        Public ReadOnly Property StatusEventCount As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function ClaimScanner(scannerId As Integer) As Boolean
            Return False
        End Function

        Public Function SendAction(scannerId As Integer, action As ActionCommand) As Boolean
            Return False
        End Function

        Public Function PerformAction(scannerId As Integer, action As ActionCommand) As Boolean
            Return False
        End Function

        Public Function PingScanner(scannerId As Integer) As Boolean
            Return False
        End Function

        Public Function AllowRequestsFromHost(scannerId As Integer, mode As USBHostMode, silent As Boolean, permanent As Boolean) As Boolean
            Return False
        End Function

        Public Function ActivateScanner(scannerId As Integer, mode As USBHostMode, silent As Boolean, permanent As Boolean) As Boolean
            Return False
        End Function

        ''' <summary>Releases the engine: no scanner is held here.</summary>
        Public Sub Close()
        End Sub
    End Class

End Namespace
