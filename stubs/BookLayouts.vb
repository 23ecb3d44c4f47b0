' Stand-in for the maker's book layouts component (FENDEVEXBookLayouts), which can't be had. The
' book is the open document's, so every instance reads the same books, sections and templates;
' the host fills them with AddSection and AddTemplate. Lists are 1-based Collections in the order given.
Imports ESRI.ArcGIS.Carto

Namespace FENDEVEXBookLayouts

    Public Class FENDEVEXBookLayoutManager

        Private Class Section
            Public BookKey As String
            Public Name As String
            Public StartingPageNumber As Integer
            Public TemplateKeys As New List(Of String)
        End Class

        Private Class TemplateEntry
            Public SectionKey As String
            Public Name As String
            Public Layout As IPageLayout
            Public PageCount As Integer
        End Class

        Private Shared ReadOnly s_Sections As New Dictionary(Of String, Section)
        Private Shared ReadOnly s_Templates As New Dictionary(Of String, TemplateEntry)

        ''' <summary>Empties the book, as when another document opens.</summary>
        Public Shared Sub Clear()
            s_Sections.Clear()
            s_Templates.Clear()
        End Sub

        Public Shared Sub AddSection(ByVal BookKey As String, ByVal SectionKey As String, ByVal SectionName As String, ByVal StartingPageNumber As Integer)
            s_Sections.Add(SectionKey, New Section With {.BookKey = BookKey, .Name = SectionName, .StartingPageNumber = StartingPageNumber})
        End Sub

        ''' <summary>Adds a template, with its page layout and pages, after the section's other pages.</summary>
        Public Shared Sub AddTemplate(ByVal SectionKey As String, ByVal TemplateKey As String, ByVal TemplateName As String, ByVal Layout As IPageLayout, ByVal PageCount As Integer)
            s_Templates.Add(TemplateKey, New TemplateEntry With {.SectionKey = SectionKey, .Name = TemplateName, .Layout = Layout, .PageCount = PageCount})
            s_Sections(SectionKey).TemplateKeys.Add(TemplateKey)
        End Sub

        Public Function SectionKeys(ByVal BookKey As String) As Collection
            SectionKeys = New Collection
            For Each pSection As KeyValuePair(Of String, Section) In s_Sections
                If pSection.Value.BookKey = BookKey Then SectionKeys.Add(pSection.Key)
            Next
        End Function

        Public Function TemplateKeys(ByVal SectionKey As String) As Collection
            TemplateKeys = New Collection
            For Each sKey As String In s_Sections(SectionKey).TemplateKeys
                TemplateKeys.Add(sKey)
            Next
        End Function

        Public Function SectionName(ByVal SectionKey As String) As String
            Return s_Sections(SectionKey).Name
        End Function

        Public Function TemplateName(ByVal TemplateKey As String) As String
            Return s_Templates(TemplateKey).Name
        End Function

        Public Function Template(ByVal TemplateKey As String) As IPageLayout
            Return s_Templates(TemplateKey).Layout
        End Function

        Public Function ParentSectionKey(ByVal LayoutKey As String) As String
            Return s_Templates(LayoutKey).SectionKey
        End Function

        Public Function ParentBookKey(ByVal SectionKey As String) As String
            Return s_Sections(SectionKey).BookKey
        End Function

        Public Function SectionStartingPageNumber(ByVal SectionKey As String) As Integer
            Return s_Sections(SectionKey).StartingPageNumber
        End Function

        ''' <summary>The section's pages in book order, each "templatekey$n" for the n-th page of that template.</summary>
        Public Function SectionPageTemplateKeys(ByVal SectionKey As String) As Collection
            SectionPageTemplateKeys = New Collection
            For Each sKey As String In s_Sections(SectionKey).TemplateKeys
                For n As Integer = 1 To s_Templates(sKey).PageCount
                    SectionPageTemplateKeys.Add(sKey & "$" & n)
                Next
            Next
        End Function

    End Class

End Namespace
