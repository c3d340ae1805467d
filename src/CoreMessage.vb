''' <summary>
''' Holds the error code and message that every derived message carries. It starts at Success with
''' an empty message. SetError and ClearError change that state, and the two properties classify the
''' code by its enum order.
''' </summary>
Public MustInherit Class CoreMessage

    Public ErrCode As ErrorCode = ErrorCode.Success
    Public ErrMsg As String = ""

    Sub New()
    End Sub

    Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.New()

        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Field initializers run first, then both values are overwritten from Msg.
    ''' </summary>
    Sub New(Msg As CoreMessage)
        Me.ErrCode = Msg.ErrCode
        Me.ErrMsg = Msg.ErrMsg
    End Sub

    Public Sub SetError(ErrCode As ErrorCode, ErrMsg As String)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    Public Sub ClearError()
        Me.ErrCode = ErrorCode.Success
        Me.ErrMsg = ""
    End Sub

    Public ReadOnly Property IsError As Boolean
        Get
            ' Only codes ordered above Success count as errors; lower codes leave IsError false.
            Return Me.ErrCode > ErrorCode.Success
        End Get
    End Property

    Public ReadOnly Property IsTxError As Boolean
        Get
            ' True for any code whose enum value is below SQLITE_ROW.
            Return If(Me.ErrCode < ErrorCode.SQLITE_ROW, True, False)
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Gives the enum member name followed by the message in parentheses, after a fixed prefix.
        Return String.Format("2Dortatec.{0}({1})", Me.ErrCode.ToString(), Me.ErrMsg)
    End Function

End Class
