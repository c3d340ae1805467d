Imports NorthernApex.Banjo

''' <summary>
''' Tests TagManager's serial-number sequence. NewManager seeds App.Configuration with a last date
''' and serial, a manufacturer code and a station ID, then builds a manager for one valve number.
''' PrimaryServer points at ClosingServer, so any database connection fails at once. PeekNextTag
''' previews the next VALVE128 without using it up, while GetNextTag consumes it and saves the new
''' last serial.
''' </summary>
Public Class TagManagerTests

    Private Shared Function NewManager(lastDate As Date, lastSerial As UInt16) As TagManager
        App.Configuration.LastMfrDate = lastDate
        App.Configuration.LastSerialNumber = lastSerial
        App.Configuration.MfrCode = 7
        App.Configuration.StationId = 3
        App.Configuration.PrimaryServer = ClosingServer.Address
        Dim mgr As New TagManager()
        mgr.ValveNumber = "BV-200"
        Return mgr
    End Function

    <Fact>
    Public Sub APeekConsumesNothingAndAGetAdvancesAndIsSaved()
        Dim mgr As TagManager = NewManager(Date.Today, &H200)
        Dim peeked As VALVE128 = mgr.PeekNextTag()
        Assert.Equal(peeked, mgr.PeekNextTag())
        ' The next serial is the last one plus one: &H200 gives &H201.
        Assert.Equal(&H201US, peeked.SerialNumber)
        Assert.Equal("BV-200", peeked.ValveNumber)
        Assert.Equal(CByte(7), peeked.MfrCode)
        Assert.Equal(CByte(3), peeked.StationId)
        Assert.Equal(Date.Today, peeked.MfrDate)

        Assert.Equal(peeked, mgr.GetNextTag())
        Assert.Equal(&H202US, mgr.PeekNextTag().SerialNumber)
        ' AppSettings.Load reads the saved settings, so this shows &H201 was persisted and not
        ' only kept in memory.
        Assert.Equal(&H201US, AppSettings.Load().LastSerialNumber)
    End Sub

    <Fact>
    Public Sub ANewDayRestartsAfter0x100()
        ' The last tag is dated yesterday with serial &H5000, so today's first tag restarts at
        ' &H101 rather than &H5001, and the stored date moves to today.
        Dim mgr As TagManager = NewManager(Date.Today.AddDays(-1), &H5000)
        Dim tag As VALVE128 = mgr.GetNextTag()
        Assert.Equal(&H101US, tag.SerialNumber)
        Assert.Equal(Date.Today, tag.MfrDate)
        Assert.Equal(Date.Today, App.Configuration.LastMfrDate)
    End Sub

    <Fact>
    Public Sub TheSerialNumberEndsAt0xFFFF()
        Dim mgr As TagManager = NewManager(Date.Today, &HFFFE)
        ' &HFFFE plus one is &HFFFF, the largest UInt16; another tag would overflow, so the limit
        ' flag is set and even a peek throws.
        Assert.Equal(&HFFFFUS, mgr.GetNextTag().SerialNumber)
        Assert.True(mgr.SerialNumberLimitReached)
        Assert.ThrowsAny(Of Exception)(Function() mgr.PeekNextTag())
    End Sub

End Class
