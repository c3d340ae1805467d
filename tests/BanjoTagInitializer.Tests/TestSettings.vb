Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' The tests share App.Configuration and the reader stand-in's tag field, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A listener on this machine that closes every connection it accepts: a SQL Server connection to it
''' fails at once instead of retrying until its timeout, as it does where nothing listens.
''' </summary>
Friend Module ClosingServer
    Private mAddress As String

    Public ReadOnly Property Address As String
        Get
            If mAddress Is Nothing Then
                Dim listener As New TcpListener(IPAddress.Loopback, 0)
                listener.Start()
                Dim acceptor As New Thread(Sub()
                                               Do
                                                   listener.AcceptTcpClient().Close()
                                               Loop
                                           End Sub)
                acceptor.IsBackground = True
                acceptor.Start()
                mAddress = "127.0.0.1," & CType(listener.LocalEndpoint, IPEndPoint).Port
            End If
            Return mAddress
        End Get
    End Property
End Module
