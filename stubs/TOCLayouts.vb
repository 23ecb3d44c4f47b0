' Stand-in for the maker's TOC layouts component (MLCTOCLayouts), which can't be had: the key of
' the layout open in the document, the same for every instance.
Namespace MLCTOCLayouts

    Public Class MLCTOCLayoutsManager
        Private Shared s_ActiveKey As String = ""

        ''' <summary>The template key of the layout open in the document; the host sets it on opening one.</summary>
        Public Property ActiveKey() As String
            Get
                Return s_ActiveKey
            End Get
            Set(ByVal Value As String)
                s_ActiveKey = Value
            End Set
        End Property
    End Class

End Namespace
