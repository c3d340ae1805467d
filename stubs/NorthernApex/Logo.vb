' Stand-in for the maker's logo control NorthernApex.NorthernApexRFIDLogo225x133, written from the
' calls in src/ (not the maker's code): a blank 225 x 133 placeholder.
Namespace NorthernApex

    Public Class NorthernApexRFIDLogo225x133
        Inherits UserControl

        Public Sub New()
            Me.Size = New Size(225, 133)
        End Sub
    End Class

End Namespace
