''' <summary>
''' Handler signature that receives the new ServiceStatus value whenever a service state change is
''' reported.
''' </summary>
Public Delegate Sub ServiceStateChangedDelegate(ByVal Status As ServiceStatus)
