''' <summary>
''' Records a service's name, its last known open or closed state, and an error message, which the
''' constructors and SetState fill in together.
''' </summary>
Public Class ServiceStatus
    Public ServiceName As String
    Public State As ServiceState
    Public ErrMsg As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Starts the service in the Unknown state with no error message.
    ''' </summary>
    Public Sub New(ServiceName)
        Me.New(ServiceName, ServiceState.Unknown, Nothing)
    End Sub

    Public Sub New(ServiceName As String, State As ServiceState, ErrMsg As String)
        Me.ServiceName = ServiceName
        Me.State = State
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Overwrites both fields at once, so passing Nothing clears any earlier error message.
    ''' </summary>
    Public Sub SetState(State As ServiceState, ErrMsg As String)
        Me.State = State
        Me.ErrMsg = ErrMsg
    End Sub

    Enum ServiceState
        Unknown
        Open
        Closed
    End Enum
End Class
