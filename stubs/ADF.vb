' Stand-in for ArcObjects' component category helpers (ESRI.ArcGIS.ADF.CATIDs), which come with
' ArcMap. The category's id is this stand-in's own.
Imports Microsoft.Win32

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>The category of element property pages, kept in the registry under each class.</summary>
    Public Class ElementPropertyPages
        Public Const CATID As String = "{6AF3C9D0-58B1-4E0B-9C2F-1E4D7A25B813}"

        ''' <summary>Adds the category under the class key, given as "HKEY_CLASSES_ROOT\CLSID\{...}".</summary>
        Public Shared Sub Register(ByVal CLSID As String)
            Registry.ClassesRoot.CreateSubKey(CategoryKey(CLSID)).Close()
        End Sub

        Public Shared Sub Unregister(ByVal CLSID As String)
            Registry.ClassesRoot.DeleteSubKey(CategoryKey(CLSID), False)
        End Sub

        Private Shared Function CategoryKey(ByVal CLSID As String) As String
            Return CLSID.Substring(CLSID.IndexOf("\") + 1) & "\Implemented Categories\" & CATID
        End Function
    End Class

End Namespace
