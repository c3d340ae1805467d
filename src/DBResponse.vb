''' <summary>
''' A database reply whose only difference from CoreMessage is a longer fixed ToString prefix.
''' </summary>
Public Class DBResponse
    Inherits CoreMessage

    Sub New()
        MyBase.New()
    End Sub
    Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("2Dortatec.DB.{0}({1})", Me.ErrCode.ToString, Me.ErrMsg)
    End Function
End Class
