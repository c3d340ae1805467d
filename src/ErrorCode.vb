''' <summary>
''' Integer result codes: Success is zero, failures run 1 to 7, plus SQLITE_ROW at 100 and Unknown
''' at 255.
''' </summary>
Public Enum ErrorCode As Integer
    Success = 0
    NotAuthorized = 1
    InvalidActivationKey = 2
    DatabaseError = 3
    OrderDoesNotExist = 4
    ServerFault = 5
    NoResponse = 6
    BaseNotAuthorized = 7

    SQLITE_ROW = 100
    Unknown = 255
End Enum
