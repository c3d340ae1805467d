' Stand-in for the maker's NorthernApex.RFID.EPCglobal.TDS (EPC encodings after the Tag Data
' Standard), written from the calls in src/ (not the maker's code). An EPC is held as 16-bit words,
' the first word holding the most significant bits; its first 8 bits are the header that tells the
' encoding (VALVE128, EVXA96, or a plain EPC).
Imports System.Globalization
Imports System.Text
Imports NorthernApex.Banjo

Namespace NorthernApex.RFID.EPCglobal.TDS

    Public Class EPCEncoding
        Implements ICloneable

        ' Never changed after construction, so clones may share it.
        Private ReadOnly mWords As UInt16()

        ''' <summary>
        ''' An EPC made of these words (copied); at least one word.
        ''' </summary>
        Public Sub New(words As UInt16())
            If words Is Nothing OrElse words.Length = 0 Then
                Throw New ArgumentException("An EPC needs at least one 16-bit word.", NameOf(words))
            End If
            mWords = CType(words.Clone(), UInt16())
        End Sub

        Friend ReadOnly Property WordCount As Integer
            Get
                Return mWords.Length
            End Get
        End Property

        ''' <summary>
        ''' count (at most 64) bits starting at bit start, bit 0 being the top bit of word 0.
        ''' </summary>
        Friend Function GetBits(start As Integer, count As Integer) As ULong
            Return EPCBits.GetBits(mWords, start, count)
        End Function

        Public Function AsWords() As UInt16()
            Return CType(mWords.Clone(), UInt16())
        End Function

        ''' <summary>
        ''' Every bit as "0" or "1", 16 characters a word, top bit first.
        ''' </summary>
        Public Function AsBinaryString() As String
            Dim sb As New StringBuilder(mWords.Length * 16)
            For Each w As UInt16 In mWords
                sb.Append(Convert.ToString(CInt(w), 2).PadLeft(16, "0"c))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Four upper-case hex digits a word, no separators.
        ''' </summary>
        Public Function AsHexString() As String
            Dim sb As New StringBuilder(mWords.Length * 4)
            For Each w As UInt16 In mWords
                sb.Append(w.ToString("X4", CultureInfo.InvariantCulture))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' A readable URI of the EPC; for a plain EPC the raw form "urn:epc:raw:96.x3000...".
        ''' </summary>
        Public Overridable Function AsString_TDS_1_5_ENC() As String
            Return "urn:epc:raw:" & (mWords.Length * 16).ToString(CultureInfo.InvariantCulture) & ".x" & AsHexString()
        End Function

        Public Function Clone() As EPCEncoding
            Return DirectCast(MemberwiseClone(), EPCEncoding)
        End Function

        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        ''' <summary>
        ''' Reads an EPC from its AsBinaryString form (only 0 and 1, a multiple of 16 characters).
        ''' The result is a VALVE128 or EVXA96 when length and header match one, a plain
        ''' EPCEncoding otherwise. On failure result is Nothing and False is returned.
        ''' </summary>
        Public Shared Function TryParse(text As String, ByRef result As EPCEncoding) As Boolean
            result = Nothing
            If text Is Nothing Then Return False
            Dim s As String = text.Trim()
            If s.Length = 0 OrElse Not IsBinaryText(s) Then Return False
            result = FromWords(ParseBinary(s))
            Return True
        End Function

        ''' <summary>
        ''' The most specific encoding for these words.
        ''' </summary>
        Friend Shared Function FromWords(words As UInt16()) As EPCEncoding
            If words Is Nothing OrElse words.Length = 0 Then Return Nothing
            Dim header As Byte = CByte(words(0) >> 8)
            If words.Length = VALVE128.WordLength AndAlso header = VALVE128.HeaderValue Then Return New VALVE128(words)
            If words.Length = EVXA96.WordLength AndAlso header = EVXA96.HeaderValue Then Return New EVXA96(words)
            Return New EPCEncoding(words)
        End Function

        Private Shared Function IsBinaryText(s As String) As Boolean
            If s.Length Mod 16 <> 0 Then Return False
            For Each c As Char In s
                If c <> "0"c AndAlso c <> "1"c Then Return False
            Next
            Return True
        End Function

        Private Shared Function ParseBinary(s As String) As UInt16()
            Dim words(s.Length \ 16 - 1) As UInt16
            For i As Integer = 0 To words.Length - 1
                words(i) = Convert.ToUInt16(s.Substring(i * 16, 16), 2)
            Next
            Return words
        End Function

        ''' <summary>
        ''' Equal when both are Nothing or both hold the same words.
        ''' </summary>
        Public Shared Operator =(a As EPCEncoding, b As EPCEncoding) As Boolean
            If a Is b Then Return True
            If a Is Nothing OrElse b Is Nothing Then Return False
            If a.mWords.Length <> b.mWords.Length Then Return False
            For i As Integer = 0 To a.mWords.Length - 1
                If a.mWords(i) <> b.mWords(i) Then Return False
            Next
            Return True
        End Operator

        Public Shared Operator <>(a As EPCEncoding, b As EPCEncoding) As Boolean
            Return Not (a = b)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As EPCEncoding = TryCast(obj, EPCEncoding)
            Return other IsNot Nothing AndAlso Me = other
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim h As Integer = 17
            For Each w As UInt16 In mWords
                h = (h * 31) Xor w
            Next
            Return h
        End Function

        Public Overrides Function ToString() As String
            Return AsString_TDS_1_5_ENC()
        End Function
    End Class

    ''' <summary>
    ''' Bit access on word arrays, bit 0 being the top bit of word 0.
    ''' </summary>
    Friend Module EPCBits
        Public Function GetBits(words As UInt16(), start As Integer, count As Integer) As ULong
            Dim value As ULong = 0
            For i As Integer = start To start + count - 1
                Dim bit As Integer = (words(i \ 16) >> (15 - (i Mod 16))) And 1
                value = (value << 1) Or CULng(bit)
            Next
            Return value
        End Function

        Public Sub SetBits(words As UInt16(), start As Integer, count As Integer, value As ULong)
            For i As Integer = 0 To count - 1
                Dim bitIndex As Integer = start + i
                Dim bit As Integer = CInt((value >> (count - 1 - i)) And 1UL)
                Dim mask As Integer = 1 << (15 - (bitIndex Mod 16))
                Dim w As Integer = words(bitIndex \ 16)
                w = If(bit = 1, w Or mask, w And Not mask)
                words(bitIndex \ 16) = CUShort(w And &HFFFF)
            Next
        End Sub
    End Module

End Namespace
