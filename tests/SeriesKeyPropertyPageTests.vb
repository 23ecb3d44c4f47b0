Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports Example.Program
Imports Microsoft.Win32
Imports QuavaRex
Imports Xunit

''' <summary>
''' Tests drive SeriesKeyPropertyPage through its property-page members (SetObjects, Activate,
''' Apply, Cancel, Deactivate) and its controls, checking what the controls show and what Apply
''' writes into a map frame's key settings.
''' </summary>
Public Class SeriesKeyPropertyPageTests

    ''' <summary>
    ''' Records how often the page reports a change, so a test can count PageChanged calls.
    ''' </summary>
    Private Class Site
        Implements IComPropertyPageSite
        Public Changes As Integer

        Public Sub PageChanged() Implements IComPropertyPageSite.PageChanged
            ' Each PageChanged call from the page adds one, and ChoicesCascadeFromSectionToFrame
            ' checks the running total.
            Changes += 1
        End Sub
    End Class

    ''' <summary>Opens the page on the frame as ArcMap does.</summary>
    Private Function OpenPage(ByVal pFrame As IMapFrame, Optional ByVal pSite As IComPropertyPageSite = Nothing) As SeriesKeyPropertyPage
        ' SetObjects and PageSite come before Activate, so every test sees the controls after they
        ' have been filled from the frame passed in.
        OpenPage = New SeriesKeyPropertyPage
        OpenPage.SetObjects(Objects(pFrame))
        OpenPage.PageSite = pSite
        OpenPage.Activate()
    End Function

    ''' <summary>
    ''' Returns the combo entries in display order so they can be compared with an expected array;
    ''' Cast throws if any item is not a String.
    ''' </summary>
    Private Function Items(ByVal pCombo As ComboBox) As String()
        Return pCombo.Items.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub RegisterFunctionPutsThePageIntoTheElementPropertyPages()
        ' The key checked is the class's CLSID entry under HKEY_CLASSES_ROOT, followed by the
        ' element property pages component category.
        Dim sKey As String = "CLSID\{" & GetType(SeriesKeyPropertyPage).GUID.ToString() & "}\Implemented Categories\" & ElementPropertyPages.CATID
        ' Registering and then unregistering checks both directions against the same key; the test
        ' writes to the machine registry, so it needs write access to HKEY_CLASSES_ROOT.
        SeriesKeyPropertyPage.RegisterFunction(GetType(SeriesKeyPropertyPage))
        Assert.NotNull(Registry.ClassesRoot.OpenSubKey(sKey))
        SeriesKeyPropertyPage.UnregisterFunction(GetType(SeriesKeyPropertyPage))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(sKey))
    End Sub

    <Fact>
    Public Sub AppliesToASetHoldingAKeyFrame()
        ' Applies is true only when some object in the set is a key frame; a string with a plain
        ' frame, an empty set or Nothing each give False.
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As New SeriesKeyPropertyPage
        Assert.True(pPage.Applies(Objects("text", Frame("Series Frame"), pFrame)))
        Assert.False(pPage.Applies(Nothing))
        Assert.False(pPage.Applies(Objects()))
        Assert.False(pPage.Applies(Objects("text", Frame("Series Frame"))))
    End Sub

    <Fact>
    Public Sub ActivateShowsTheStoredSettings()
        ' A freshly opened page mirrors the stored settings: each combo lists "<None>" and then
        ' its one choice, which is selected, and opening alone leaves the page clean.
        Dim pPage As SeriesKeyPropertyPage = OpenPage(KeyFrame())
        Assert.Equal({"<None>", "Maps"}, Items(pPage.cmbSection))
        Assert.Equal("Maps", pPage.cmbSection.Text)
        Assert.Equal({"<None>", "Map Sheets"}, Items(pPage.CmbTemplate))
        Assert.Equal("Map Sheets", pPage.CmbTemplate.Text)
        Assert.Equal({"<None>", "Series Frame"}, Items(pPage.cmbMapSeriesFrame))
        Assert.Equal("Series Frame", pPage.cmbMapSeriesFrame.Text)
        Assert.Equal("[NAME]: page $$PAGE_NUMBER", pPage.txtExpression.Text)
        Assert.NotNull(pPage.picSymbol.Image)
        Assert.Equal("Center", pPage.cmbAlignment.Text)
        Assert.Equal("0", pPage.txtAngle.Text)
        Assert.True(pPage.chkAutoRefresh.Checked)
        Assert.False(pPage.IsPageDirty)
        ' The licence stand-in refuses, so the tabs stay disabled.
        Assert.False(pPage.SSTabSeriesKeyProperties.Enabled)
    End Sub

    <Fact>
    Public Sub ChoicesCascadeFromSectionToFrame()
        Dim pSite As New Site
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(pFrame, pSite)

        ' Choosing "<None>" for the section cuts the template list, and through it the frame list,
        ' down to "<None>"; this one selection marks the page dirty and notifies the site once.
        pPage.cmbSection.SelectedIndex = 0
        Assert.Equal({"<None>"}, Items(pPage.CmbTemplate))
        Assert.Equal({"<None>"}, Items(pPage.cmbMapSeriesFrame))
        Assert.True(pPage.IsPageDirty)
        Assert.Equal(1, pSite.Changes)

        ' Every later selection notifies the site again: section, template, template back to
        ' "<None>", template again and frame make five more, six in all.
        pPage.cmbSection.SelectedIndex = 1
        Assert.Equal({"<None>", "Map Sheets"}, Items(pPage.CmbTemplate))
        pPage.CmbTemplate.SelectedIndex = 1
        Assert.Equal({"<None>", "Series Frame"}, Items(pPage.cmbMapSeriesFrame))
        pPage.CmbTemplate.SelectedIndex = 0
        Assert.Equal({"<None>"}, Items(pPage.cmbMapSeriesFrame))
        pPage.CmbTemplate.SelectedIndex = 1
        pPage.cmbMapSeriesFrame.SelectedIndex = 1
        Assert.Equal(6, pSite.Changes)

        ' With section, template and frame all chosen, Apply shows no dialog and stores the
        ' section key, the template key and the frame name.
        NoDialog(Sub() pPage.Apply())
        Assert.Equal(SectionKey, KeySettings(pFrame).GetProperty("MapSeriesSectionKey"))
        Assert.Equal(TemplateKey, KeySettings(pFrame).GetProperty("MapSeriesTemplateKey"))
        Assert.Equal("Series Frame", KeySettings(pFrame).GetProperty("MapSeriesFrameName"))

        ' "<None>" as the frame, or as the template, leaves no frame to draw from.
        For Each pCombo As ComboBox In {pPage.cmbMapSeriesFrame, pPage.CmbTemplate}
            ' Each pass first restores a full choice, then sets one combo to "<None>"; Apply then
            ' raises a dialog that is answered, and it stores "<None>" as the frame name with
            ' CanDrawKey False.
            pPage.CmbTemplate.SelectedIndex = 1
            pPage.cmbMapSeriesFrame.SelectedIndex = 1
            pCombo.SelectedIndex = 0
            Answering(Sub() pPage.Apply())
            Assert.Equal("<None>", KeySettings(pFrame).GetProperty("MapSeriesFrameName"))
            Assert.Equal(False, KeySettings(pFrame).GetProperty("CanDrawKey"))
        Next

        ' Where the stored section has left the book, the section holding the stored template
        ' lists its frames once.
        pFrame = KeyFrame()
        ' The stored section key is one the book does not hold, so the frames have to be found
        ' through the stored template's section; "Series Frame" must still appear only once.
        KeySettings(pFrame).SetProperty("MapSeriesSectionKey", "Old.Section")
        pPage = OpenPage(pFrame)
        pPage.cmbSection.SelectedIndex = 1
        Assert.Equal({"<None>", "Series Frame"}, Items(pPage.cmbMapSeriesFrame))
    End Sub

    <Fact>
    Public Sub EditExpressionReplacesTheExpressionWithTheEditorsResult()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(KeyFrame())
        ' The expression editor form gets a new expression and OK; pSeen holds the text the form
        ' showed, which must list the fields and the $$PAGE_NUMBER help line.
        Dim pSeen As List(Of String) = Answering(
            Sub(pForm)
                pForm.Controls.OfType(Of TextBox)().Single().Text = "[NAME] / $$PAGE_NUMBER"
                pForm.DialogResult = DialogResult.OK
            End Sub, Sub() Handle(pPage, "cmdExpression_Click"))
        Assert.Contains("[NAME]", pSeen.Single())
        Assert.Contains("$$PAGE_NUMBER: Page number for Map Series Frame index polygons", pSeen.Single())
        Assert.Equal("[NAME] / $$PAGE_NUMBER", pPage.txtExpression.Text)
        Assert.True(pPage.IsPageDirty)

        ' Cancelling the editor keeps the expression already in the text box.
        Answering(Sub(pForm) pForm.DialogResult = DialogResult.Cancel, Sub() Handle(pPage, "cmdExpression_Click"))
        Assert.Equal("[NAME] / $$PAGE_NUMBER", pPage.txtExpression.Text)
    End Sub

    <Fact>
    Public Sub ChangeSymbolStoresTheSymbolChosen()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(pFrame)
        Dim pPreview As System.Drawing.Image = pPage.picSymbol.Image
        Answering(Sub(pForm)
                      ' The size list is the first ListBox whose current text is numeric; choosing
                      ' 20 and pressing OK must replace the preview image and mark the page dirty.
                      Dim pSizes As ListBox = pForm.Controls.OfType(Of ListBox)().First(Function(pList) IsNumeric(pList.Text))
                      pSizes.SelectedIndex = pSizes.FindStringExact("20")
                      pForm.Controls.OfType(Of Button)().First(Function(pButton) pButton.Text = "OK").PerformClick()
                  End Sub, Sub() Handle(pPage, "cmdProps_Click"))
        Assert.True(pPage.IsPageDirty)
        Assert.NotSame(pPreview, pPage.picSymbol.Image)
        NoDialog(Sub() pPage.Apply())
        Dim pSymbol As ITextSymbol = KeySettings(pFrame).GetProperty("LabelSymbol")
        Assert.Equal(20.0, pSymbol.Size)
        ' The stored symbol's text is its font name, a space and its size, here ending " 20".
        Assert.Equal(pSymbol.Font.Name & " 20", pSymbol.Text)
    End Sub

    <Fact>
    Public Sub AlignmentAngleAndAutoRefreshAreStored()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(pFrame)
        pPage.cmbAlignment.Text = "Right"
        pPage.txtAngle.Text = "45"
        pPage.chkAutoRefresh.Checked = False
        Assert.True(pPage.IsPageDirty)
        NoDialog(Sub() pPage.Apply())
        Assert.Equal("Right", KeySettings(pFrame).GetProperty("LabelAlignment"))
        ' The angle is stored as a number, 45 from the text "45".
        Assert.Equal(45, KeySettings(pFrame).GetProperty("LabelAngle"))
        Assert.Equal(False, KeySettings(pFrame).GetProperty("AutoRefresh"))
        ' Without auto-refresh, Refresh Layout leaves the key map as it is.
        Assert.Empty(KeyLabels(pFrame))

        ' Angle text that is not a number is stored as 0.
        pPage.txtAngle.Text = "abc"
        NoDialog(Sub() pPage.Apply())
        Assert.Equal(0, KeySettings(pFrame).GetProperty("LabelAngle"))
    End Sub

    <Fact>
    Public Sub ApplyWritesACopyAndRedrawsTheKeyMap()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(pFrame)
        ' After Apply the page is clean, the angle is stored, and the key map is redrawn with four
        ' labels whose symbols take the new angle, 15.
        pPage.txtAngle.Text = "15"
        NoDialog(Sub() pPage.Apply())
        Assert.False(pPage.IsPageDirty)
        Assert.Equal(15, KeySettings(pFrame).GetProperty("LabelAngle"))
        Assert.Equal(4, KeyLabels(pFrame).Count)
        Assert.Equal(15.0, CType(KeyLabels(pFrame)(0).Symbol, ISimpleTextSymbol).Angle)

        ' Editing after Apply changes only the page; the stored angle stays 15 until the next
        ' Apply.
        pPage.txtAngle.Text = "20"
        Assert.Equal(15, KeySettings(pFrame).GetProperty("LabelAngle"))
    End Sub

    <Fact>
    Public Sub ApplyOfSettingsThatCanNotDrawStillWritesThem()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(pFrame)
        ' With the section at "<None>", Apply shows a single can-not-draw message, yet it still
        ' stores "<None>", clears the dirty flag and draws no labels.
        pPage.cmbSection.SelectedIndex = 0
        Assert.Equal({"Properties Incomplete: Series Key can not be drawn with current properties."}, Answering(Sub() pPage.Apply()))
        Assert.Equal("<None>", KeySettings(pFrame).GetProperty("MapSeriesSectionKey"))
        Assert.False(pPage.IsPageDirty)
        Assert.Empty(KeyLabels(pFrame))
    End Sub

    <Fact>
    Public Sub CancelWritesNothingAndDeactivateDisposesThePage()
        Dim pFrame As IMapFrame = KeyFrame()
        Dim pPage As SeriesKeyPropertyPage = OpenPage(pFrame)
        ' Cancel drops the edited angle, so the page is clean and the stored angle stays 0;
        ' Deactivate then disposes the page.
        pPage.txtAngle.Text = "45"
        pPage.Cancel()
        Assert.False(pPage.IsPageDirty)
        Assert.Equal(0, KeySettings(pFrame).GetProperty("LabelAngle"))
        pPage.Deactivate()
        Assert.True(pPage.IsDisposed)
    End Sub

End Class
