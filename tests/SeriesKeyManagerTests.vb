Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Example.Program
Imports FENDEVEXBookLayouts
Imports MLCTOCLayouts
Imports QuavaRex
Imports Xunit

''' <summary>
''' Tests of FENDEVEXSeriesKeyManager against the example document, which most tests rebuild through
''' KeyFrame. Book sections and templates go through shared members of FENDEVEXBookLayoutManager,
''' and the active layout key is shared by every MLCTOCLayoutsManager, so tests run side by side
''' would share that state; the assembly runs its tests one at a time.
''' </summary>
Public Class SeriesKeyManagerTests

    ''' <summary>
    ''' The exact entry Answering records for the update error, as caption "Error", then the two
    ''' message lines joined by vbCrLf; the manager shows this one when no frame is bound, and one
    ''' character of difference fails the assertion.
    ''' </summary>
    Private Const NotSet As String = "Error: An error has occured while attempting to upate series key." & vbCrLf & "MapFrame has not been set."
    Private Const NotDrawable As String = "Error: An error has occured while attempting to upate series key." & vbCrLf & "Frame properties have not been set."

    ''' <summary>
    ''' The order KeyLabels gives is kept, so comparisons with this array check order as well as
    ''' content.
    ''' </summary>
    Private Function Texts(ByVal pFrame As IMapFrame) As String()
        Return KeyLabels(pFrame).Select(Function(pLabel) pLabel.Text).ToArray()
    End Function

    <Fact>
    Public Sub MakeKeyPropertiesGivesTheDefaultSettings()
        Dim pKeys As IPropertySet = New FENDEVEXSeriesKeyManager().MakeKeyProperties()
        For Each sKey As String In {"MapSeriesSectionKey", "MapSeriesTemplateKey", "MapSeriesFrameName"}
            Assert.Equal("<None>", pKeys.GetProperty(sKey))
        Next
        Assert.Equal(0, pKeys.GetProperty("LabelAngle"))
        Assert.Equal("Center", pKeys.GetProperty("LabelAlignment"))
        Assert.Equal("Page $$PAGE_NUMBER", pKeys.GetProperty("LabelText"))
        Assert.Equal(True, pKeys.GetProperty("AutoRefresh"))
        Assert.Equal(False, pKeys.GetProperty("CanDrawKey"))
        Assert.Equal(1, pKeys.GetProperty("Version"))
        ' The stored symbol's Text must be exactly "Helvetica  12", with two spaces, and its
        ' horizontal alignment agrees with the "Center" LabelAlignment.
        Dim pSymbol As ITextSymbol = pKeys.GetProperty("LabelSymbol")
        Assert.Equal("Helvetica  12", pSymbol.Text)
        Assert.Equal(esriTextHorizontalAlignment.esriTHACenter, pSymbol.HorizontalAlignment)
    End Sub

    <Fact>
    Public Sub AddKeyPropertiesStoresTheSettingsOnTheFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        ' A custom property that is not a property set gives way to one.
        Dim pFrame As IMapFrame = New MapFrame(New Map) With {.CustomProperty = "text"}
        Dim pFirst As IPropertySet = pKeyManager.MakeKeyProperties()
        ' The custom property is the string "text" here, so this call has to put a container in
        ' its place; Assert.Same then shows the set is kept by reference, not copied.
        pKeyManager.AddKeyProperties(pFrame, pFirst)
        Assert.Same(pFirst, KeySettings(pFrame))

        ' Later settings replace the earlier ones and leave the container's other entries.
        Properties(pFrame, "SelriNexProperties").SetProperty("Other", 7)
        Dim pSecond As IPropertySet = pKeyManager.MakeKeyProperties()
        pKeyManager.AddKeyProperties(pFrame, pSecond)
        Assert.Same(pSecond, KeySettings(pFrame))
        Assert.Equal(7, Properties(pFrame, "SelriNexProperties").GetProperty("Other"))

        ' Any exception satisfies this check; its type is not fixed.
        Assert.ThrowsAny(Of Exception)(Sub() pKeyManager.AddKeyProperties(Nothing, pSecond))
    End Sub

    <Fact>
    Public Sub RemoveKeyPropertiesLeavesTheContainer()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        ' Only the key entry goes: the frame stops counting as a key frame, yet SelriNexProperties
        ' stays on it.
        pKeyManager.RemoveKeyProperties(pFrame)
        Assert.False(pKeyManager.IsSeriesKeyFrame(pFrame))
        Assert.NotNull(Properties(pFrame, "SelriNexProperties"))
    End Sub

    <Fact>
    Public Sub IsSeriesKeyFrameNeedsAKeyPropertySet()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        Assert.True(pKeyManager.IsSeriesKeyFrame(pFrame))
        ' Each false case lacks key settings in its own way: no custom property, a string custom
        ' property, the series frame, whose container has no key entry, and then a
        ' SeriesKeyProperties entry that is a string.
        Assert.False(pKeyManager.IsSeriesKeyFrame(New MapFrame(New Map)))
        Assert.False(pKeyManager.IsSeriesKeyFrame(New MapFrame(New Map) With {.CustomProperty = "text"}))
        Assert.False(pKeyManager.IsSeriesKeyFrame(Frame("Series Frame")))
        Properties(pFrame, "SelriNexProperties").SetProperty("SeriesKeyProperties", "text")
        Assert.False(pKeyManager.IsSeriesKeyFrame(pFrame))
    End Sub

    <Fact>
    Public Sub CanDrawKeyMapChecksWithoutBinding()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        ' Checking does not bind, so RefreshMap straight after still shows the not-set error.
        Assert.True(pKeyManager.CanDrawKeyMap(pFrame))
        Assert.Equal({NotSet}, Answering(Sub() pKeyManager.RefreshMap()))

        ' A check of another key frame, over a series of one page, leaves the bound frame's series.
        NoDialog(Sub() pKeyManager.SetKeyFrame(pFrame))
        ' "Other Series" gets a one-page index layer and reuses the Series Frame's custom property
        ' object, so it carries the same map series settings; pOther, which is never put on the
        ' layout, points at it.
        Dim pPages As New FeatureClass("NAME")
        pPages.CreateFeature().Shape = New Envelope
        Dim pSeriesMap As New Map
        pSeriesMap.AddLayer(New FeatureLayer With {.Name = "Index Grid", .FeatureClass = pPages})
        Dim pSeriesProperties As Object = CType(Frame("Series Frame"), IElementProperties).CustomProperty
        CType(Document().PageLayout, IGraphicsContainer).AddElement(New MapFrame(pSeriesMap) With {.Name = "Other Series", .CustomProperty = pSeriesProperties}, 0)
        Dim pOther As IMapFrame = New MapFrame(New Map)
        AddKeySettings(pOther)
        KeySettings(pOther).SetProperty("MapSeriesFrameName", "Other Series")
        Assert.True(pKeyManager.CanDrawKeyMap(pOther))
        ' RefreshMap still draws for the frame bound earlier: four labels for the original series,
        ' not one for "Other Series".
        NoDialog(Sub() pKeyManager.RefreshMap())
        Assert.Equal(4, KeyLabels(pFrame).Count)
    End Sub

    <Fact>
    Public Sub CanDrawKeyMapRefusesSettingsThatDoNotFitTheBook()
        Dim pFrame As IMapFrame = KeyFrame()
        FENDEVEXBookLayoutManager.AddSection("Other Book", "Other.Section", "Other", 1)
        FENDEVEXBookLayoutManager.AddTemplate("Other.Section", "Other.Template", "Other", Document().PageLayout, 4)
        Dim pKeys As IPropertySet = KeySettings(pFrame)
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        ' Each case sets one bad value, expects a refusal and restores the kept value, so only one
        ' setting is wrong at a time; the last check shows that restoring them all makes drawing
        ' possible again.
        For Each pCase As String() In {({"MapSeriesSectionKey", "Other.Section"}), ({"MapSeriesTemplateKey", "Other.Template"}),
                                       ({"MapSeriesFrameName", "Key Map"}), ({"LabelText", "[MISSING] $$PAGE_NUMBER"}), ({"LabelText", ""})}
            Dim sKept As String = pKeys.GetProperty(pCase(0))
            pKeys.SetProperty(pCase(0), pCase(1))
            Assert.False(pKeyManager.CanDrawKeyMap(pFrame), pCase(1))
            pKeys.SetProperty(pCase(0), sKept)
        Next
        Assert.True(pKeyManager.CanDrawKeyMap(pFrame))
    End Sub

    <Fact>
    Public Sub CanDrawKeyMapReadsTheOpenLayoutForTheActiveTemplate()
        Dim pFrame As IMapFrame = KeyFrame()
        ' The book's own copy of the template has no frames; the open document's layout has them.
        FENDEVEXBookLayoutManager.Clear()
        FENDEVEXBookLayoutManager.AddSection("Atlas", SectionKey, "Maps", 5)
        FENDEVEXBookLayoutManager.AddTemplate(SectionKey, TemplateKey, "Map Sheets", New PageLayout, 4)
        FENDEVEXBookLayoutManager.AddTemplate(SectionKey, "Atlas.Maps.Cover", "Cover", New PageLayout, 1)
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        Assert.True(pKeyManager.CanDrawKeyMap(pFrame))
        ' A new instance is enough, because ActiveKey writes a shared field that the manager's own
        ' instance reads; once the cover template is the open one, the check fails.
        Dim pTOCLayouts As New MLCTOCLayoutsManager With {.ActiveKey = "Atlas.Maps.Cover"}
        Assert.False(pKeyManager.CanDrawKeyMap(pFrame))
    End Sub

    <Fact>
    Public Sub SetKeyFrameBindsTheFrame()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        Assert.ThrowsAny(Of Exception)(Function() pKeyManager.ParentMapSeriesFrame)
        Assert.ThrowsAny(Of Exception)(Function() pKeyManager.AutoRefresh)
        NoDialog(Sub() pKeyManager.SetKeyFrame(pFrame))
        ' After binding, the parent is the very "Series Frame" element of the running layout, not
        ' a copy.
        Assert.Same(Frame("Series Frame"), pKeyManager.ParentMapSeriesFrame)
        Assert.True(pKeyManager.AutoRefresh)
    End Sub

    <Fact>
    Public Sub SetKeyFrameShowsAnErrorForAFrameWithoutKeySettings()
        KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        ' Binding a frame without key settings fails with the initialize error and leaves the
        ' manager unbound, as the not-set error that follows shows.
        Assert.Equal({"Error: An error has occured while attempting to initialize series key properties." & vbCrLf & "MapFrame has no key properties."},
                     Answering(Sub() pKeyManager.SetKeyFrame(Frame("Series Frame"))))
        Assert.Equal({NotSet}, Answering(Sub() pKeyManager.RefreshMap()))
    End Sub

    <Fact>
    Public Sub RefreshMapLabelsEachSeriesPageWithItsBookPage()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        Dim pApp As IApplication = New AppRef
        ' The planted message shows that RefreshMap blanks status bar slot 0.
        pApp.StatusBar.Message(0) = "Ready"
        NoDialog(Sub()
                     pKeyManager.SetKeyFrame(pFrame)
                     pKeyManager.RefreshMap()
                 End Sub)

        ' With the book as KeyFrame leaves it, series pages 1 to 4 get book pages 5 to 8.
        Assert.Equal({"Sheet A: page 5", "Sheet B: page 6", "Sheet C: page 7", "Sheet D: page 8"}, Texts(pFrame))
        Dim pPoint As IPoint = CType(KeyLabels(pFrame)(3), IElement).Geometry
        Assert.Equal({150.0, 120.0}, {pPoint.X, pPoint.Y})
        Assert.Equal("", pApp.StatusBar.Message(0))
    End Sub

    <Fact>
    Public Sub RefreshMapRefusesSettingsThatCanNotDraw()
        Dim pFrame As IMapFrame = KeyFrame()
        ' A series frame name of "<None>" fails the drawing check, so binding is still allowed but
        ' the refresh shows the not-drawable error and draws nothing.
        KeySettings(pFrame).SetProperty("MapSeriesFrameName", "<None>")
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        pKeyManager.SetKeyFrame(pFrame)
        Assert.Equal({NotDrawable}, Answering(Sub() pKeyManager.RefreshMap()))
        Assert.ThrowsAny(Of Exception)(Function() pKeyManager.ParentMapSeriesFrame)
        Assert.Empty(KeyLabels(pFrame))
    End Sub

    <Fact>
    Public Sub ResetDropsTheBinding()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        pKeyManager.SetKeyFrame(pFrame)
        ' After Reset the manager behaves as if never bound.
        pKeyManager.Reset()
        Assert.Equal({NotSet}, Answering(Sub() pKeyManager.RefreshMap()))
        Assert.ThrowsAny(Of Exception)(Function() pKeyManager.AutoRefresh)
        Assert.Empty(KeyLabels(pFrame))
    End Sub

    <Fact>
    Public Sub BookPagesFollowTheSectionsPageList()
        Dim pFrame As IMapFrame = KeyFrame()
        ' Two cover pages come first, and the series template lists three of the four series pages.
        FENDEVEXBookLayoutManager.Clear()
        FENDEVEXBookLayoutManager.AddSection("Atlas", SectionKey, "Maps", 5)
        FENDEVEXBookLayoutManager.AddTemplate(SectionKey, "Atlas.Maps.Cover", "Cover", New PageLayout, 2)
        FENDEVEXBookLayoutManager.AddTemplate(SectionKey, TemplateKey, "Map Sheets", Document().PageLayout, 3)
        KeySettings(pFrame).SetProperty("LabelText", "$$PAGE_NUMBER")
        ' Book page = section start + entry − 1: entries 1 and 2 are the cover, so series page 1
        ' is entry 3 and gets 5 + 3 − 1 = 7; series page 4 uses 4 and gets 8.
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        NoDialog(Sub()
                     pKeyManager.SetKeyFrame(pFrame)
                     pKeyManager.RefreshMap()
                 End Sub)
        ' Series pages 1 to 3 are entries 3 to 5; page 4 has no entry and takes its own index.
        Assert.Equal({"7", "8", "9", "8"}, Texts(pFrame))

        ' An entry whose page is not a number ends in the error dialog.
        FENDEVEXBookLayoutManager.AddTemplate(SectionKey, "Atlas$Back", "Back", New PageLayout, 1)
        ' The manager is still bound, so this refresh reads the section again with the new Back
        ' template; Single demands exactly one dialog.
        Dim pSeen As List(Of String) = Answering(Sub() pKeyManager.RefreshMap())
        Assert.StartsWith("Error: An error has occured while attempting to upate series key.", pSeen.Single())
    End Sub

    <Fact>
    Public Sub RedrawingReplacesOnlyTheKeyLabels()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pNote As IElement = New TextElementClass With {.Text = "North", .Name = "Note"}
        CType(pFrame.Map, IGraphicsContainer).AddElement(pNote, 0)
        ' The second page has no name, so its label is empty and no element is made for it.
        Dim pIndexLayer As IFeatureLayer = Frame("Series Frame").Map.Layer(0)
        ' Blanking the second feature's first field empties its [NAME] label, so no element is
        ' made for it.
        pIndexLayer.FeatureClass.Features(1).Value(0) = ""
        KeySettings(pFrame).SetProperty("LabelText", "[NAME]")
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        NoDialog(Sub()
                     pKeyManager.SetKeyFrame(pFrame)
                     pKeyManager.RefreshMap()
                 End Sub)
        ' A second refresh replaces the first round of labels instead of adding to it, and the
        ' note survives both.
        NoDialog(Sub() pKeyManager.RefreshMap())
        Assert.Equal({"North", "Sheet A", "Sheet C", "Sheet D"}, Texts(pFrame))
    End Sub

    <Fact>
    Public Sub LabelsTakeTheAngleAndAlignmentOnACopyOfTheStoredSymbol()
        Dim pFrame As IMapFrame = KeyFrame()
        KeySettings(pFrame).SetProperty("LabelAngle", 30)
        KeySettings(pFrame).SetProperty("LabelAlignment", "Left")
        Dim pKeyManager As New FENDEVEXSeriesKeyManager
        NoDialog(Sub()
                     pKeyManager.SetKeyFrame(pFrame)
                     pKeyManager.RefreshMap()
                 End Sub)

        Dim pLabelSymbol As ISimpleTextSymbol = KeyLabels(pFrame)(0).Symbol
        Assert.Equal(30.0, pLabelSymbol.Angle)
        Assert.Equal(esriTextHorizontalAlignment.esriTHALeft, pLabelSymbol.HorizontalAlignment)
        ' The stored symbol keeps angle 0 and centre alignment, so the angle and alignment went
        ' only onto each label's copy.
        Dim pStoredSymbol As ISimpleTextSymbol = KeySettings(pFrame).GetProperty("LabelSymbol")
        Assert.Equal(0.0, pStoredSymbol.Angle)
        Assert.Equal(esriTextHorizontalAlignment.esriTHACenter, pStoredSymbol.HorizontalAlignment)
    End Sub

End Class
