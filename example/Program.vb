' The start: does ArcMap's part for the plug-in. It builds a document with a key map frame and a
' map series frame, gives the key frame key settings, registers the property page, opens it on the
' key frame as ArcMap opens an element property page, then runs Refresh Layout and prints the labels.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports FENDEVEXBookLayouts
Imports MLCTOCLayouts
Imports QuavaRex

Public Module Program

    Public Const SectionKey As String = "Atlas.Maps"
    Public Const TemplateKey As String = "Atlas.Maps.Sheets"

    <STAThread()>
    Sub Main()
        Dim pKeyFrame As IMapFrame = BuildDocument()
        AddKeySettings(pKeyFrame)
        SeriesKeyPropertyPage.RegisterFunction(GetType(SeriesKeyPropertyPage))
        ShowPropertyPage(pKeyFrame)

        Dim pApp As IApplication = New AppRef
        Dim pUID As IUID = New UID With {.Value = "FENDEVEXLayoutsCmds.RefreshLayout"}
        pApp.Document.CommandBars.Find(pUID, False, False).Execute()

        For Each pLabel As ITextElement In KeyLabels(pKeyFrame)
            Dim pPoint As IPoint = CType(CType(pLabel, IElement).Geometry, IPoint)
            Console.WriteLine("{0} at ({1}, {2})", pLabel.Text, pPoint.X, pPoint.Y)
        Next
    End Sub

    ''' <summary>
    ''' Builds the document that ArcMap would have open, with its book, and sets it running:
    ''' a key map frame, and a map series frame over an index layer of four pages. The book has one
    ''' section, starting at page 5, whose one template is this layout. Returns the key map frame.
    ''' </summary>
    Public Function BuildDocument() As IMapFrame
        Dim pMxDoc As New MxDocument
        Dim pLayout As IGraphicsContainer = CType(pMxDoc.PageLayout, IGraphicsContainer)

        Dim pKeyFrame As New MapFrame(New Map With {.Name = "Key Map"}) With {.Name = "Key Map"}
        pLayout.AddElement(pKeyFrame, 0)

        Dim pIndexGrid As New FeatureClass("NAME")
        For i As Integer = 0 To 3
            Dim pPage As IFeature = pIndexGrid.CreateFeature()
            Dim pShape As IEnvelope = New Envelope
            pShape.PutCoords((i Mod 2) * 100, (i \ 2) * 80, (i Mod 2) * 100 + 100, (i \ 2) * 80 + 80)
            pPage.Shape = pShape
            pPage.Value(0) = "Sheet " & Chr(65 + i)
        Next
        Dim pSeriesMap As New Map With {.Name = "Series Frame"}
        pSeriesMap.AddLayer(New FeatureLayer With {.Name = "Index Grid", .FeatureClass = pIndexGrid})

        Dim pMapSeriesProperties As IPropertySet = New PropertySet
        pMapSeriesProperties.SetProperty("IndexLayerName", "Index Grid")
        Dim pSelriNexProperties As IPropertySet = New PropertySet
        pSelriNexProperties.SetProperty("MapSeriesProperties", pMapSeriesProperties)
        Dim pCustomProperty As IPropertySet = New PropertySet
        pCustomProperty.SetProperty("SelriNexProperties", pSelriNexProperties)
        pLayout.AddElement(New MapFrame(pSeriesMap) With {.Name = "Series Frame", .CustomProperty = pCustomProperty}, 0)

        FENDEVEXBookLayoutManager.Clear()
        FENDEVEXBookLayoutManager.AddSection("Atlas", SectionKey, "Maps", 5)
        FENDEVEXBookLayoutManager.AddTemplate(SectionKey, TemplateKey, "Map Sheets", pMxDoc.PageLayout, 4)
        Dim pTOCLayouts As New MLCTOCLayoutsManager
        pTOCLayouts.ActiveKey = TemplateKey
        AppRef.RunningDocument = pMxDoc
        Return pKeyFrame
    End Function

    ''' <summary>Gives the key frame key settings for the section, template and series frame above.</summary>
    Public Sub AddKeySettings(ByVal pKeyFrame As IMapFrame)
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        Dim pKeyProperties As IPropertySet = pKeyManager.MakeKeyProperties()
        pKeyProperties.SetProperty("MapSeriesSectionKey", SectionKey)
        pKeyProperties.SetProperty("MapSeriesTemplateKey", TemplateKey)
        pKeyProperties.SetProperty("MapSeriesFrameName", "Series Frame")
        pKeyProperties.SetProperty("LabelText", "[NAME]: page $$PAGE_NUMBER")
        pKeyManager.AddKeyProperties(pKeyFrame, pKeyProperties)
    End Sub

    ''' <summary>Opens the page on the frame as ArcMap opens an element property page.</summary>
    Private Sub ShowPropertyPage(ByVal pKeyFrame As IMapFrame)
        Dim pObjects As New SetClass
        pObjects.Add(pKeyFrame)
        Dim pPage As IComPropertyPage = New SeriesKeyPropertyPage
        If Not pPage.Applies(pObjects) Then Return
        pPage.SetObjects(pObjects)
        Using pSheet As New PropertySheet(pPage)
            pSheet.ShowDialog()
        End Using
    End Sub

    ''' <summary>The text elements on the key frame's map.</summary>
    Public Function KeyLabels(ByVal pKeyFrame As IMapFrame) As List(Of ITextElement)
        KeyLabels = New List(Of ITextElement)
        Dim pGraphics As IGraphicsContainer = CType(pKeyFrame.Map, IGraphicsContainer)
        pGraphics.Reset()
        Dim pElement As IElement = pGraphics.Next
        Do Until pElement Is Nothing
            If TypeOf pElement Is ITextElement Then KeyLabels.Add(CType(pElement, ITextElement))
            pElement = pGraphics.Next
        Loop
    End Function

End Module
