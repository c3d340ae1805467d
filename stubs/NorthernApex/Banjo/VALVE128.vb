' Stand-in for the maker's NorthernApex.Banjo.VALVE128 tag encoding, written from the calls in
' src/ (not the maker's code). The layout below is this stand-in's own.
Imports System.Globalization
Imports System.Text
Imports NorthernApex.RFID.EPCglobal.TDS

Namespace NorthernApex.Banjo

    ''' <summary>
    ''' A valve's 128-bit EPC (8 words). Bits, top bit of word 0 first:
    '''   0-7     header (HeaderValue)
    '''   8-10    filter value
    '''   11-76   valve number, 11 characters of 6 bits (code 0 ends a shorter number)
    '''   77-84   manufacturer code
    '''   85-92   station id
    '''   93-108  manufacture date: year - 2000 (7 bits), month (4 bits), day (5 bits)
    '''   109-124 serial number
    '''   125-127 zero
    ''' Valve numbers are upper-cased; characters outside the 6-bit set become "?", and only the
    ''' first 11 characters are kept.
    ''' </summary>
    Public Class VALVE128
        Inherits EPCEncoding

        Public Const HeaderValue As Byte = &HB8
        Public Const WordLength As Integer = 8
        Public Const MaxValveNumberLength As Integer = 11

        Private Const FilterStart As Integer = 8, FilterBits As Integer = 3
        Private Const ValveStart As Integer = 11, CharBits As Integer = 6
        Private Const MfrStart As Integer = 77, StationStart As Integer = 85
        Private Const DateStart As Integer = 93, SerialStart As Integer = 109
        Private Const MinYear As Integer = 2000, MaxYear As Integer = 2127

        ' Index = 6-bit code; code 0 is the end marker.
        Private Const CharSet As String = ChrW(0) & "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-./ _#&+(),:;=*!@$%'<>[]^{?"

        ''' <summary>
        ''' Filter value of the 3-bit filter field.
        ''' </summary>
        Public Enum FilterValues As Byte
            AllOthers = 0
            SingleBarcode = 1
        End Enum

        ''' <summary>
        ''' Packs the fields into the 128 bits. mfrDate must lie in the years 2000 to 2127; only
        ''' its date part is kept.
        ''' </summary>
        Public Sub New(filter As FilterValues, valveNumber As String, mfrCode As Byte, stationId As Byte, mfrDate As Date, serialNumber As UInt16)
            MyBase.New(Pack(filter, valveNumber, mfrCode, stationId, mfrDate, serialNumber))
        End Sub

        Friend Sub New(words As UInt16())
            MyBase.New(words)
        End Sub

        Private Shared Function Pack(filter As FilterValues, valveNumber As String, mfrCode As Byte, stationId As Byte, mfrDate As Date, serialNumber As UInt16) As UInt16()
            If mfrDate.Year < MinYear OrElse mfrDate.Year > MaxYear Then
                Throw New ArgumentOutOfRangeException(NameOf(mfrDate), mfrDate, "A VALVE128 date lies in the years 2000 to 2127.")
            End If
            If CInt(filter) > 7 Then
                Throw New ArgumentOutOfRangeException(NameOf(filter), filter, "The filter value has 3 bits.")
            End If
            Dim words(WordLength - 1) As UInt16
            EPCBits.SetBits(words, 0, 8, HeaderValue)
            EPCBits.SetBits(words, FilterStart, FilterBits, CULng(filter))
            Dim text As String = If(valveNumber, "").ToUpperInvariant()
            For i As Integer = 0 To Math.Min(text.Length, MaxValveNumberLength) - 1
                EPCBits.SetBits(words, ValveStart + i * CharBits, CharBits, CULng(CharCode(text(i))))
            Next
            EPCBits.SetBits(words, MfrStart, 8, mfrCode)
            EPCBits.SetBits(words, StationStart, 8, stationId)
            Dim packedDate As Integer = ((mfrDate.Year - MinYear) << 9) Or (mfrDate.Month << 5) Or mfrDate.Day
            EPCBits.SetBits(words, DateStart, 16, CULng(packedDate))
            EPCBits.SetBits(words, SerialStart, 16, serialNumber)
            Return words
        End Function

        Private Shared Function CharCode(c As Char) As Integer
            Dim code As Integer = CharSet.IndexOf(c, 1)
            Return If(code > 0, code, CharSet.IndexOf("?"c))
        End Function

        Public ReadOnly Property Filter As FilterValues
            Get
                Return CType(GetBits(FilterStart, FilterBits), FilterValues)
            End Get
        End Property

        Public ReadOnly Property ValveNumber As String
            Get
                Dim sb As New StringBuilder()
                For i As Integer = 0 To MaxValveNumberLength - 1
                    Dim code As Integer = CInt(GetBits(ValveStart + i * CharBits, CharBits))
                    If code = 0 Then Exit For
                    sb.Append(CharSet(code))
                Next
                Return sb.ToString()
            End Get
        End Property

        Public ReadOnly Property MfrCode As Byte
            Get
                Return CByte(GetBits(MfrStart, 8))
            End Get
        End Property

        Public ReadOnly Property StationId As Byte
            Get
                Return CByte(GetBits(StationStart, 8))
            End Get
        End Property

        ''' <summary>
        ''' The manufacture date; Date.MinValue when the bits hold no valid date.
        ''' </summary>
        Public ReadOnly Property MfrDate As Date
            Get
                Dim packed As Integer = CInt(GetBits(DateStart, 16))
                Dim year As Integer = MinYear + (packed >> 9)
                Dim month As Integer = (packed >> 5) And &HF
                Dim day As Integer = packed And &H1F
                If month < 1 OrElse month > 12 OrElse day < 1 OrElse day > Date.DaysInMonth(year, month) Then Return Date.MinValue
                Return New Date(year, month, day)
            End Get
        End Property

        Public ReadOnly Property SerialNumber As UInt16
            Get
                Return CUShort(GetBits(SerialStart, 16))
            End Get
        End Property

        ''' <summary>
        ''' The tag id shown to the operator: the EPC in hex, as the reader reports it.
        ''' </summary>
        Public ReadOnly Property PartRFIDTID As String
            Get
                Return AsHexString()
            End Get
        End Property

        ''' <summary>
        ''' "urn:epc:tag:valve128:filter.valve.mfr.station.yyyyMMdd.serial".
        ''' </summary>
        Public Overrides Function AsString_TDS_1_5_ENC() As String
            Return String.Format(CultureInfo.InvariantCulture, "urn:epc:tag:valve128:{0}.{1}.{2}.{3}.{4:yyyyMMdd}.{5}",
                                 CInt(Filter), ValveNumber, MfrCode, StationId, MfrDate, SerialNumber)
        End Function
    End Class

End Namespace
