' Stand-in for stdole's font (the OLE Automation types). The stdole package's StdFont needs ole32,
' which Mono lacks, so the font is only its name and size here.
Namespace stdole

    Public Interface IFontDisp
        Property Name() As String
        Property Size() As Decimal
    End Interface

    Public Class StdFont
        Implements IFontDisp

        Public Property Name() As String = "" Implements IFontDisp.Name
        Public Property Size() As Decimal Implements IFontDisp.Size
    End Class

End Namespace
