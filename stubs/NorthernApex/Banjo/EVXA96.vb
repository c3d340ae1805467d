' Stand-in for the maker's NorthernApex.Banjo.EVXA96 tag encoding, written from the calls in src/
' (not the maker's code): src only tells it apart from other EPCs (TryCast), so it is a 96-bit EPC
' (6 words) recognised by its own header in the top 8 bits.
Imports NorthernApex.RFID.EPCglobal.TDS

Namespace NorthernApex.Banjo

    Public Class EVXA96
        Inherits EPCEncoding

        Public Const HeaderValue As Byte = &HB9
        Public Const WordLength As Integer = 6

        ''' <summary>
        ''' An EVXA96 of these 6 words, whose top 8 bits must be HeaderValue.
        ''' </summary>
        Public Sub New(words As UInt16())
            MyBase.New(words)
            If words.Length <> WordLength OrElse (words(0) >> 8) <> HeaderValue Then
                Throw New ArgumentException("An EVXA96 is 6 words starting with its header.", NameOf(words))
            End If
        End Sub
    End Class

End Namespace
