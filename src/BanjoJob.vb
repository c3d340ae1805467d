''' <summary>
''' A job order with a parent and quantity that also carries the shared error code and message.
''' </summary>
Public Class BanjoJob
    Inherits CoreMessage

    Public JobOrder As String
    Public fparent As String
    Public fquantity As Double

    Sub New()
        MyBase.New()
    End Sub
    Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Sub New(JobOrder As String, fparent As String, fquantity As Double)
        Me.JobOrder = JobOrder
        Me.fparent = fparent
        Me.fquantity = fquantity
    End Sub

    ''' <summary>
    ''' Copies only the three job fields, so the new object's error state starts at Success with an
    ''' empty message.
    ''' </summary>
    Sub New(Value As BanjoJob)
        Me.New(Value.JobOrder, Value.fparent, Value.fquantity)
    End Sub

End Class
