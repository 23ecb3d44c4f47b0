' Stand-in for the maker's licensing (Common_Functions), which can't be had. It always refuses:
' no licence level is ever given.
Public Module Common_Functions

    Public Function LicenseLevel(ByRef ProtectCode As Boolean) As Integer
        Return 0
    End Function

End Module
