Imports System.Threading
Imports NorthernApex.Banjo
Imports NorthernApex.RFID.EPCglobal
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.Threading

''' <summary>
''' Tests that an MXeControl writes NewValve onto a tag only when exactly one tag is in the reader's
''' field, and times out when there is none. StartReader puts the wanted tags into
''' MercuryComm.Field, then blocks until ConnectionStatusChanged reports a connection. WriteAndWait
''' starts the write and blocks until TagWriteResponse hands back the resulting TagRecord. Each test
''' disposes the reader through ThreadManager in a Finally block, so its threads stop even when an
''' assertion fails.
''' </summary>
Public Class MXeControlTests

    ''' <summary>
    ''' Every write test starts from this ID, which is six 16-bit words with &amp;H3000 first.
    ''' </summary>
    Private Shared ReadOnly Blank As New EPCEncoding(New UInt16() {&H3000, 1, 2, 3, 4, 5})
    Private Shared ReadOnly NewValve As New VALVE128(VALVE128.FilterValues.SingleBarcode, "BV-200", 7, 3, Date.Today, &H101)

    ''' <summary>
    ''' Starts a reader control on the stand-in reader with the given tags in its field.
    ''' </summary>
    Private Shared Function StartReader(ParamArray tags() As EPCEncoding) As MXeControl
        ' MercuryComm.Field is shared, so tags left by an earlier test must be removed first, or a
        ' one-tag test would see several tags.
        MercuryComm.Field.Clear()
        For Each tag As EPCEncoding In tags
            MercuryComm.Field.Add(New C1G2.RFIDTag(tag))
        Next
        Dim reader As New MXeControl()
        Dim connected As New ManualResetEventSlim()
        ' False notifications are ignored, so only an actual connection releases the wait.
        AddHandler reader.ConnectionStatusChanged, Sub(isConnected) If isConnected Then connected.Set()
        reader.ComPort = "COM3"
        reader.ConnectMoxy()
        ' The five-second cap turns a connection that never comes up into a failed test instead of
        ' a hang.
        Assert.True(connected.Wait(5000))
        Return reader
    End Function

    ''' <summary>
    ''' Starts writing NewValve and returns the record the write ends with.
    ''' </summary>
    Private Shared Function WriteAndWait(reader As MXeControl) As TagRecord
        Dim response As TagRecord = Nothing
        Dim done As New ManualResetEventSlim()
        AddHandler reader.TagWriteResponse, Sub(sender, rec)
                                                response = rec
                                                done.Set()
                                            End Sub
        ' This write is given 10000, against 300 in the timeout test, so here the record must come
        ' from the write itself.
        reader.StartWriteTag(10000, NewValve)
        Assert.True(done.Wait(5000))
        Return response
    End Function

    <Fact>
    Public Sub WritingGivesTheOneTagInTheFieldTheNewId()
        Dim reader As MXeControl = StartReader(Blank)
        Try
            Dim response As TagRecord = WriteAndWait(reader)
            ' Single() also checks that the field still holds exactly one tag.
            Assert.Equal(NewValve, MercuryComm.Field.Single().EPCData)
            Assert.Equal(Blank, response.OriginalTag)
            Assert.Equal(NewValve, response.NewTag)
        Finally
            ThreadManager.DisposeOfThreadManagerArray(2000, reader)
        End Try
    End Sub

    <Fact>
    Public Sub SeveralTagsInTheFieldEndTheWriteUnwritten()
        Dim other As New EPCEncoding(New UInt16() {&H3000, 9, 9, 9, 9, 9})
        Dim reader As MXeControl = StartReader(Blank, other)
        Try
            Dim response As TagRecord = WriteAndWait(reader)
            Assert.Null(response.OriginalTag)
            ' The error text ends in "2", matching the two tags placed in the field.
            Assert.EndsWith("2", response.LastError)
            ' Both tags keep their IDs in their original order, so nothing was written to either.
            Assert.Equal(Blank, MercuryComm.Field(0).EPCData)
            Assert.Equal(other, MercuryComm.Field(1).EPCData)
        Finally
            ThreadManager.DisposeOfThreadManagerArray(2000, reader)
        End Try
    End Sub

    <Fact>
    Public Sub AWriteWithNoTagTimesOut()
        Dim reader As MXeControl = StartReader()
        Try
            Dim timedOut As New ManualResetEventSlim()
            AddHandler reader.RFIDProcessTimeout, Sub(sender) timedOut.Set()
            ' With no tag in the field, the write cannot finish, and the 300 limit raises
            ' RFIDProcessTimeout well inside the five-second wait.
            reader.StartWriteTag(300, NewValve)
            Assert.True(timedOut.Wait(5000))
        Finally
            ThreadManager.DisposeOfThreadManagerArray(2000, reader)
        End Try
    End Sub

End Class
