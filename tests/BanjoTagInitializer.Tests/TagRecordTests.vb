Imports NorthernApex.Banjo
Imports NorthernApex.RFID.EPCglobal.TDS

''' <summary>
''' Tests TagRecord, WriteTagManager and TagObservation. A record built from an original tag, TID
''' words and a new valve tag starts as WriteSuccess and is keyed by the original tag's hex string.
''' WriteTagManager upserts by that key, so later records for the same tag replace the earlier one,
''' and error records that have no original tag are not added. A TagObservation parses its EPC text
''' into a VALVE128 when it can and otherwise keeps the text as given.
''' </summary>
Public Class TagRecordTests

    Private Shared Function Valve(serial As UInt16) As VALVE128
        Return New VALVE128(VALVE128.FilterValues.SingleBarcode, "BV-200", 7, 3, #2026-12-16#, serial)
    End Function

    <Fact>
    Public Sub RecordsAreKeyedByTheirOriginalTag()
        Dim blank As New EPCEncoding(New UInt16() {1, 2, 3, 4, 5, 6})
        Dim tid As UInt16() = {&HE200, &H1234}
        Dim rec As New TagRecord(blank, tid, Valve(&H101))
        Assert.Equal(TagRecord.TagStatus.WriteSuccess, rec.Status)
        Assert.Equal(blank.AsHexString(), rec.Key)
        ' Each 16-bit word is split high byte first, so word 1 becomes 0, 1.
        Assert.Equal(New Byte() {0, 1, 0, 2, 0, 3, 0, 4, 0, 5, 0, 6}, rec.CurrentBinaryEpc)
        ' &HE200 becomes &HE2, 0, and &H1234 becomes &H12, &H34.
        Assert.Equal(New Byte() {&HE2, 0, &H12, &H34}, rec.TIDAsBytes)
        ' The record keeps its own copies.
        tid(0) = 0
        Assert.Equal(New Byte() {&HE2, 0, &H12, &H34}, rec.TIDAsBytes)

        Dim mgr As New WriteTagManager()
        mgr.UpsertTagRecord(rec)
        ' The same original tag gives the same key, so this replaces the first record and the
        ' count stays at 1.
        mgr.UpsertTagRecord(New TagRecord(blank, tid, Valve(&H101)))
        Assert.Equal(1, mgr.Count)
        ' A status change updates the entry that the tag already has.
        Dim verified As New TagRecord(blank, tid, Valve(&H101))
        verified.Status = TagRecord.TagStatus.Verified
        mgr.UpsertTagRecord(verified)
        Assert.Equal(TagRecord.TagStatus.Verified, mgr.Single().Value.Status)
        ' A record without an original tag is not added.
        mgr.UpsertTagRecord(New TagRecord("no tag", TagRecord.TagError.MultiTagError))
        Assert.Equal(1, mgr.Count)
    End Sub

    <Fact>
    Public Sub SuccessNeedsVerifiedAndTheSuccessCode()
        Dim rec As New TagRecord(New EPCEncoding(New UInt16() {1, 2, 3, 4, 5, 6}), New UInt16() {1}, Valve(1))
        rec.Status = TagRecord.TagStatus.Verified
        ' A Verified status alone is not success; IsSuccess also needs ErrorCode to be Success.
        Assert.False(rec.IsSuccess)
        rec.ErrorCode = TagRecord.TagError.Success
        Assert.True(rec.IsSuccess)
        Assert.False(rec.IsExpired)

        Dim failed As New TagRecord("2 tags", TagRecord.TagError.MultiTagError)
        Assert.False(failed.IsSuccess)
        ' An error record counts as expired at once, whereas the successful record above does not.
        Assert.True(failed.IsExpired)
        Assert.Equal("2 tags", failed.LastError)
        ' No TID was given, so there is no TID text.
        Assert.Null(failed.TIDAsString)
    End Sub

    <Fact>
    Public Sub ObservationKeepsTheParsedTagOrTheGivenText()
        Dim tag As VALVE128 = Valve(&H1A2)
        ' The observation is built from the valve's binary string, which TagId parses back into an
        ' equal VALVE128.
        Dim obs As New TagObservation(Date.Now, tag.AsBinaryString(), "E200", "Station 3", TagObservation.ObservationType.Initialize, 0)
        Assert.Equal(tag, obs.TagId)
        Assert.Equal(&H1A2US, obs.ValveTag.SerialNumber)
        Assert.Equal(tag.AsString_TDS_1_5_ENC(), obs.TagAsString)

        ' Text that does not parse clears TagId, and TagAsString then falls back to the raw text.
        obs.EPCData = "not a tag"
        Assert.Null(obs.TagId)
        Assert.Equal("not a tag", obs.TagAsString)

        ' Setting TagId writes its binary string back into EPCData.
        obs.TagId = tag
        obs.Antenna = 2
        Assert.Equal(tag.AsBinaryString(), obs.EPCData)
        ' The clone carries over TagId, the ValveTag derived from it, and Antenna.
        Dim copy As TagObservation = obs.Clone()
        Assert.Equal(tag, copy.TagId)
        Assert.Equal(&H1A2US, copy.ValveTag.SerialNumber)
        Assert.Equal(2, copy.Antenna)
    End Sub

End Class
