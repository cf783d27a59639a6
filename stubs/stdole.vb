' Stand-in for ArcObjects (stdole): declarations written from the calls in src/; not ESRI's library.

Namespace stdole

    Public Interface IFontDisp
        Property Name As String
        Property Size As Decimal
    End Interface

    Public Class StdFont
        Implements IFontDisp

        Public Property Name As String = "MS Sans Serif" Implements IFontDisp.Name
        Public Property Size As Decimal = 8D Implements IFontDisp.Size
    End Class

    Public Class StdFontClass
        Inherits StdFont
    End Class

End Namespace
