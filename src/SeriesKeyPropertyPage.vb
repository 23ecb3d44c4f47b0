' A Windows Forms control exposed to COM as an ArcGIS element property page, used to edit the
' series-key settings kept in a property set on a map frame. Applies accepts the selection when
' any IMapFrame in it has key properties, and SetObjects copies that frame's property set into a
' working set. Activate loads the working set into fields and fills three linked combos: section,
' then template, then map-series frame. It also fills the label controls. Every user edit rewrites
' the whole working set through UpdateProperties and marks the page dirty, while m_bInitializing
' keeps handlers silent during population. Apply copies the set back onto the frame, asks the key
' manager whether the key can be drawn, and runs a layout refresh command.
Imports ESRI
Imports ESRI.ArcGIS.ArcMapUI

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DisplayUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports FENDEVEXBookLayouts
Imports FENDEVEXExpressions
Imports FENDEVEXMapSeries
Imports MLCTOCLayouts

<ComClass("61E3865C-D4C3-480E-8127-C8E16E293C48", "836A52A1-D636-4E25-AFBF-B79B03EA9DF1", "E3503FC0-419D-4F66-864A-289E978CCED6"), _
 System.Runtime.InteropServices.ProgId("FENDEVEXSeriesKeyFrame.SeriesKeyPropertyPage")> _
Partial Public Class SeriesKeyPropertyPage
    Inherits System.Windows.Forms.UserControl
    Implements ESRI.ArcGIS.Framework.IComPropertyPage
    ''' <summary>
    ''' Set by SetPageDirty and UpdateProperties, and read by Apply, Cancel and IsPageDirty. Apply
    ''' only writes to the frame when this is True.
    ''' </summary>
    Private m_dirtyFlag As Boolean = False
    ''' <summary>
    ''' Starts True, so control events raised before the first activation are ignored by every
    ''' handler. It is set back to True only for the span of SetupForActivation.
    ''' </summary>
    Private m_bInitializing As Boolean = True 'boolean to indicate that we are in the middle of populating form.

#Region "Member Variables"
    ''' <summary>
    ''' Handed in by the host through PageSite. PageChanged is called on it whenever the dirty state
    ''' is raised, so the host can update its buttons.
    ''' </summary>
    Private m_pageSite As IComPropertyPageSite

    ''' <summary>
    ''' Manager objects are created anew on each PopulateForm and set to Nothing in Deactivate. The
    ''' handlers rely on PopulateForm having run first.
    ''' </summary>
    Private m_pMapSeriesManager As FENDEVEXMapSeriesManager
    Private m_pBookLayoutManager As FENDEVEXBookLayoutManager
    Private m_pTOCLayoutsManager As MLCTOCLayoutsManager
    Private m_pExpressionBuilder As FENDEVEXExpressionEvaluator

    ''' <summary>
    ''' Filled by SetObjects and written to by Apply.
    ''' </summary>
    Private m_MapFrame As IMapFrame ' This is reference to the MapFrame currently being edited.

    ''' <summary>
    ''' One-based collections of keys. Combo item i maps to collection item i, because
    ''' "&lt;None&gt;" always occupies combo index 0.
    ''' </summary>
    Private m_pSectionKeys As Collection
    Private m_pTemplateKeys As Collection
    Private m_pMapSeriesFrames As Collection
    ''' <summary>
    ''' The frame whose index layer the expression editor reads. It is kept in step with the frame
    ''' combo.
    ''' </summary>
    Private m_pMapSeriesFrame As ESRI.ArcGIS.Carto.IMapFrame

    ''' <summary>
    ''' The page's working copy, separate from the frame's own set. Edits reach the frame only
    ''' through Apply.
    ''' </summary>
    Private m_SeriesKeyProperties As ESRI.ArcGIS.esriSystem.IPropertySet 'Property Set used to store series key resides.

    ''' <summary>
    ''' These three hold "&lt;None&gt;" whenever the user clears the matching combo or the stored
    ''' value no longer exists in the new section or template.
    ''' </summary>
    Private m_sMapSeriesSectionKey As String
    Private m_sMapSeriesTemplateKey As String
    Private m_sMapSeriesFrameName As String
    Private m_lLabelAngle As Integer
    Private m_sLabelAlignment As String
    Private m_sLabelText As String
    Private m_pLabelSymbol As ESRI.ArcGIS.Display.ISymbol

    ''' <summary>
    ''' Mirrors the auto-refresh checkbox. It is read once on activation, and afterwards
    ''' UpdateProperties reads the checkbox directly.
    ''' </summary>
    Private m_bAutoRefresh As Boolean

    ''' <summary>
    ''' A clone of the stored label symbol. The symbol selector edits this clone, and only
    ''' UpdateProperties pushes it into the working set.
    ''' </summary>
    Private m_pTextSym As ESRI.ArcGIS.Display.ISimpleTextSymbol

    ''' <summary>
    ''' True only when a stored frame name matched a listed frame, or the user picked a frame. It
    ''' enables the expression button and becomes the stored CanDrawKey value.
    ''' </summary>
    Private m_bValidMapSeriesFrame As Boolean
    Private m_pageTitle As String
#End Region

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Run by .NET COM registration. ComVisible(False) keeps this helper off the COM interface.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)

        ArcGISCategoryRegistration(registerType)

    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)

        ArcGISCategoryUnregistration(registerType)

    End Sub

    ''' <summary>
    ''' The doubled braces in the format string produce literal braces, giving a path of the form
    ''' HKEY_CLASSES_ROOT\CLSID\{guid}. That class key is then registered under the element property
    ''' page category so ArcMap can offer this page for elements.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)

        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.ElementPropertyPages.Register(regKey)

    End Sub

    ''' <summary>
    ''' Reverses ArcGISCategoryRegistration using the same class key path.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)

        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.ElementPropertyPages.Unregister(regKey)

    End Sub

#End Region

#Region "Class Constructor"
    Public Sub New()
        MyBase.New()

        '
        ' Required for Windows Forms Class Composition Designer support
        '
        InitializeComponent()
        ' Lets the hosted Windows Forms controls draw with visual styles.
        System.Windows.Forms.Application.EnableVisualStyles()
        m_pageTitle = "Series Key"
    End Sub
#End Region

    ''' <summary>
    ''' Notifies the site only when the value actually changes. Repeated calls with the same value
    ''' do nothing.
    ''' </summary>
    Private Sub SetPageDirty(ByVal dirty As Boolean)
        If (m_dirtyFlag <> dirty) Then
            m_dirtyFlag = dirty

            If (m_pageSite IsNot Nothing) Then m_pageSite.PageChanged()
        End If
    End Sub

#Region "IComPropertyPage Members"
    ''' <summary>
    ''' Expects SetObjects to have filled m_SeriesKeyProperties first, since SetupForActivation
    ''' reads from it straight away.
    ''' </summary>
    Public Function Activate() As Integer Implements IComPropertyPage.Activate
        'setup form control amd populate with values etc.
        Call SetupForActivation()

        SetPageDirty(False) 'initialize
        ' The host embeds the page using this window handle, converted to a 32-bit integer.
        Return Me.Handle.ToInt32()

    End Function

    ''' <summary>
    ''' Returns True at the first IMapFrame that has key properties. Other object types are skipped,
    ''' and a Nothing or empty set gives False.
    ''' </summary>
    Public Function Applies(ByVal objects As ESRI.ArcGIS.esriSystem.ISet) As Boolean Implements IComPropertyPage.Applies
        If objects Is Nothing Then Return False
        If objects.Count = 0 Then Return False

        Dim bHasAppliedProperties As Boolean = False

        objects.Reset()
        Dim [object] As Object = objects.Next()
        While Not [object] Is Nothing
            If TypeOf [object] Is IMapFrame Then
                If (General_Functions.HasKeyProperties([object])) Then
                    bHasAppliedProperties = True
                    Exit While
                End If
            End If
            [object] = objects.Next()
        End While

        Return bHasAppliedProperties
    End Function

    Public Sub Apply() Implements IComPropertyPage.Apply
        If m_dirtyFlag = True Then
            ' The frame receives its own copy, so later edits on this page do not change the
            ' frame's set until the next Apply.
            Dim objCopy As IObjectCopy = New ObjectCopy()
            Dim propSetCopy As IPropertySet = objCopy.Copy(m_SeriesKeyProperties)
            Call General_Functions.SetKeyProperties(m_MapFrame, propSetCopy)

            Dim pKeyManager As New FENDEVEXSeriesKeyManager
            ' Evaluated after the new properties are stored, so the check sees the values just
            ' applied.
            If pKeyManager.CanDrawKeyMap(m_MapFrame) = True Then
                'since this frame is dirty we can assume that the properties changed
                Call pKeyManager.SetKeyFrame(m_MapFrame)

                Dim pRefreshCmd As ICommandItem
                Dim pAppRefSeriesKey As Object
                Dim pAppSeriesKey As IApplication

                ' AppRef returns the running application object, which gives access to its command
                ' bars from inside this component.
                pAppRefSeriesKey = CreateObject("esriFramework.AppRef")
                pAppSeriesKey = pAppRefSeriesKey

                'Assign our command to our pointer
                Dim pUID As IUID = New UID
                ' Identifies the layout refresh command by its ProgID string.
                pUID.Value = "FENDEVEXLayoutsCmds.RefreshLayout"

                ' When the command is not found, pRefreshCmd stays Nothing and the Execute call
                ' below is skipped.
                pRefreshCmd = pAppSeriesKey.Document.CommandBars.Find(pUID, False, False)  'I want to find the Refresh Layout Tool

                'Execute the command
                If pRefreshCmd IsNot Nothing Then
                    pRefreshCmd.Execute()
                End If
            Else
                'seriesKey Can not be drawn
                MsgBox("Series Key can not be drawn with current properties.", MsgBoxStyle.Information, "Properties Incomplete")
            End If

            ' Dirty is cleared whether or not the key could be drawn, so the same values are not
            ' applied again.
            SetPageDirty(False) ' we just applied so reset
        End If


    End Sub

    ''' <summary>
    ''' Only the flag is reset. The frame was never changed before Apply, so it keeps its earlier
    ''' properties.
    ''' </summary>
    Public Sub Cancel() Implements IComPropertyPage.Cancel
        If m_dirtyFlag = True Then
            SetPageDirty(False) 'reset dirty flag
        End If


    End Sub

    ''' <summary>
    ''' Releases every cached COM reference and collection, then disposes the control itself.
    ''' </summary>
    Public Sub Deactivate() Implements IComPropertyPage.Deactivate
        ' be sure to init all the cached variable to nothing, to avoid persist to the page. save mem
        m_MapFrame = Nothing
        m_SeriesKeyProperties = Nothing

        m_pMapSeriesFrames = Nothing
        m_pMapSeriesFrame = Nothing

        m_pMapSeriesManager = Nothing
        m_pBookLayoutManager = Nothing
        m_pTOCLayoutsManager = Nothing
        m_pExpressionBuilder = Nothing

        m_pSectionKeys = Nothing
        m_pTemplateKeys = Nothing

        m_pTextSym = Nothing

        Me.Dispose(True)

    End Sub

    ''' <summary>
    ''' Named with a suffix because UserControl already has a Height member. It reports the
    ''' control's own Height.
    ''' </summary>
    Public ReadOnly Property Height1() As Integer Implements IComPropertyPage.Height
        Get
            Return Height
        End Get
    End Property


    ''' <summary>
    ''' No help is provided, so every control gets context 0.
    ''' </summary>
    Public ReadOnly Property HelpContextID(ByVal controlID As Integer) As Integer Implements IComPropertyPage.HelpContextID
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements IComPropertyPage.HelpFile
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The page does no work when it is hidden.
    ''' </summary>
    Public Sub Hide1() Implements IComPropertyPage.Hide

    End Sub

    Public ReadOnly Property IsPageDirty() As Boolean Implements IComPropertyPage.IsPageDirty
        Get
            Return m_dirtyFlag
        End Get
    End Property

    'IComPropertyPage.PageSite 
    Public WriteOnly Property PageSite() As IComPropertyPageSite Implements IComPropertyPage.PageSite
        Set(ByVal Value As IComPropertyPageSite)
            m_pageSite = Value
        End Set
    End Property

    Public Property Priority() As Integer Implements IComPropertyPage.Priority
        Get
            ' Im not setting the priority, (picks automatically)
            Return 0
        End Get
        Set(ByVal Value As Integer)
            ' Im not setting the priority, (picks automatically)
        End Set
    End Property

    ''' <summary>
    ''' The loop does not stop at the first match. When several frames have key properties, the last
    ''' one enumerated becomes m_MapFrame and supplies the working set.
    ''' </summary>
    Public Sub SetObjects(ByVal objects As ESRI.ArcGIS.esriSystem.ISet) Implements IComPropertyPage.SetObjects
        ' save objects for use in Apply/IsPageDirty/etc
        ' must only be called when the tab is being initially displayed

        If objects Is Nothing Then Return
        If objects.Count = 0 Then Return

        objects.Reset()
        Dim [object] As Object = objects.Next()
        While Not [object] Is Nothing
            If TypeOf [object] Is IMapFrame Then
                If (General_Functions.HasKeyProperties([object])) Then
                    m_MapFrame = [object]

                    Dim pPropertySet As ESRI.ArcGIS.esriSystem.IPropertySet = General_Functions.GetKeyProperties([object])


                    Dim objCopy As IObjectCopy = New ObjectCopy()
                    ' The working set is a copy, so edits on the page leave the frame untouched
                    ' until Apply.
                    m_SeriesKeyProperties = objCopy.Copy(pPropertySet)
                End If
            End If
            [object] = objects.Next()
        End While

    End Sub

    Public Sub Show1() Implements IComPropertyPage.Show

    End Sub

    Public Property Title() As String Implements IComPropertyPage.Title
        Get
            Return m_pageTitle
        End Get
        Set(ByVal Value As String)
            ' page might be renamed in Visual Basic 6
            ' but you cant do this in .Net - so, do nothing
        End Set
    End Property

    Public ReadOnly Property Width1() As Integer Implements IComPropertyPage.Width
        Get
            Return Width
        End Get
    End Property

#End Region

#Region "Form Specific Functions"

    ''' <summary>
    ''' Property values are converted implicitly to the field types, for example LabelAngle to
    ''' Integer and AutoRefresh to Boolean.
    ''' </summary>
    Private Sub SetupForActivation()
        'first disable the Update events.
        m_bInitializing = True 'indicate there's no need to update properties.

        'populate form controls and make them current
        m_sMapSeriesSectionKey = m_SeriesKeyProperties.GetProperty("MapSeriesSectionKey")
        ' Each key read here is written back under the same name by UpdateProperties.
        m_sMapSeriesTemplateKey = m_SeriesKeyProperties.GetProperty("MapSeriesTemplateKey")
        m_sMapSeriesFrameName = m_SeriesKeyProperties.GetProperty("MapSeriesFrameName")
        m_lLabelAngle = m_SeriesKeyProperties.GetProperty("LabelAngle")
        m_sLabelAlignment = m_SeriesKeyProperties.GetProperty("LabelAlignment")
        m_sLabelText = m_SeriesKeyProperties.GetProperty("LabelText")
        m_pLabelSymbol = m_SeriesKeyProperties.GetProperty("LabelSymbol")
        m_bAutoRefresh = m_SeriesKeyProperties.GetProperty("AutoRefresh")

        'Series Key Properties are valid now set the text Symbol
        m_pTextSym = CType(m_pLabelSymbol, IClone).Clone

        ' Reset before PopulateForm, which sets it True only when the stored frame is found.
        m_bValidMapSeriesFrame = False

        'call routine to populate.
        Call PopulateForm()

        '-setup form to open with first tab selected
        SSTabSeriesKeyProperties.SelectedIndex = 0

        Dim ProtectCode As Boolean = False
        ' A license level below 2 disables the whole tab control, so no property on the page can
        ' be edited.
        If Common_Functions.LicenseLevel(ProtectCode) < 2 Then
            SSTabSeriesKeyProperties.Enabled = False
        Else
            SSTabSeriesKeyProperties.Enabled = True
        End If

        Me.Refresh()

        'turn updating back on..
        m_bInitializing = False
    End Sub

    ''' <summary>
    ''' Works out the book from the active layout key, going from active key to parent section to
    ''' parent book, and lists that book's sections. The template combo is rebuilt only when the
    ''' stored section is found, and the frame combo only when the stored template is also found.
    ''' </summary>
    Private Sub PopulateForm()
        m_pMapSeriesManager = New FENDEVEXMapSeriesManager
        m_pBookLayoutManager = New FENDEVEXBookLayoutManager
        m_pTOCLayoutsManager = New MLCTOCLayoutsManager
        m_pExpressionBuilder = New FENDEVEXExpressionEvaluator

        m_pSectionKeys = New Collection
        m_pTemplateKeys = New Collection
        m_pMapSeriesFrames = New Collection


        Dim sActiveKey As String
        Dim sSectionKey As String
        Dim sBookKey As String

        sActiveKey = m_pTOCLayoutsManager.ActiveKey
        sSectionKey = m_pBookLayoutManager.ParentSectionKey(sActiveKey)
        sBookKey = m_pBookLayoutManager.ParentBookKey(sSectionKey)

        Dim iCount As Integer

        m_pSectionKeys = m_pBookLayoutManager.SectionKeys(sBookKey)

        cmbSection.Items.Clear()
        cmbSection.Items.Add("<None>")


        Dim sectFound As Boolean = False
        Dim iSectionIndex As Integer
        For iCount = 1 To m_pSectionKeys.Count
            ' Keys are compared as strings. With duplicate keys the last match wins.
            If m_sMapSeriesSectionKey = m_pSectionKeys.Item(iCount) Then
                sectFound = True
                iSectionIndex = iCount
            End If
            Dim sSectionName As String = m_pBookLayoutManager.SectionName(m_pSectionKeys.Item(iCount))
            cmbSection.Items.Add(sSectionName)
        Next iCount

        If sectFound = True Then
            ' iSectionIndex is the 1-based key position, and it matches the combo index because
            ' "<None>" was added first. When no section matches, nothing is selected and the
            ' template and frame combos keep whatever items they had.
            cmbSection.SelectedIndex = iSectionIndex
            m_pTemplateKeys = m_pBookLayoutManager.TemplateKeys(m_sMapSeriesSectionKey)

            CmbTemplate.Items.Clear()
            CmbTemplate.Items.Add("<None>")
            Dim templateFound As Boolean = False
            Dim iTemplateIndex As Integer
            ' For example, template keys T1, T2 and T3 with T3 stored give combo items "<None>",
            ' name1, name2 and name3, and index 3 selects name3.
            For iCount = 1 To m_pTemplateKeys.Count
                If m_sMapSeriesTemplateKey = m_pTemplateKeys.Item(iCount) Then
                    templateFound = True
                    iTemplateIndex = iCount
                End If
                Dim sTemplateName As String
                sTemplateName = m_pBookLayoutManager.TemplateName(m_pTemplateKeys.Item(iCount))
                CmbTemplate.Items.Add(sTemplateName)
            Next iCount

            If templateFound = True Then
                CmbTemplate.SelectedIndex = iTemplateIndex

                cmbMapSeriesFrame.Items.Clear()
                cmbMapSeriesFrame.Items.Add("<None>")
                Dim frameFound As Boolean = False
                Dim iFrameIndex As Integer

                Dim sFrameName As String
                Dim pElement As IElement
                Dim pElemProps As IElementProperties
                Dim pMapFrame As IMapFrame

                Dim pPageLayout As ESRI.ArcGIS.Carto.IPageLayout
                ' GetMapSeriesFrames appends to m_pMapSeriesFrames, which starts empty because it
                ' was created a few lines above in this method.
                pPageLayout = m_pBookLayoutManager.Template(m_sMapSeriesTemplateKey)
                Call GetMapSeriesFrames(pPageLayout)

                ' Combo index iCount matches collection item iCount, which
                ' cmbMapSeriesFrame_SelectedIndexChanged relies on later.
                For iCount = 1 To m_pMapSeriesFrames.Count
                    pMapFrame = m_pMapSeriesFrames.Item(iCount)
                    pElement = pMapFrame
                    pElemProps = pElement
                    sFrameName = pElemProps.Name
                    ' Frames are matched by element name. If two frames share a name, the last one
                    ' found is selected.
                    If sFrameName = m_sMapSeriesFrameName Then
                        m_pMapSeriesFrame = pMapFrame
                        frameFound = True
                        iFrameIndex = iCount
                    End If
                    cmbMapSeriesFrame.Items.Add(sFrameName)
                Next iCount

                If frameFound = True Then
                    cmbMapSeriesFrame.SelectedIndex = iFrameIndex
                    m_bValidMapSeriesFrame = True
                End If
            End If

        End If

        '- This stuff will handle the key labels.
        '- setup the combo box for labelling alignment
        cmbAlignment.Items.Clear()
        cmbAlignment.Items.Add("Left")
        cmbAlignment.Items.Add("Center")
        cmbAlignment.Items.Add("Right")
        cmbAlignment.Items.Add("Justify")
        ' The stored alignment is applied by text rather than by index.
        cmbAlignment.Text = m_sLabelAlignment

        If m_bAutoRefresh = True Then
            chkAutoRefresh.CheckState = CheckState.Checked
        Else
            chkAutoRefresh.CheckState = CheckState.Unchecked
        End If

        ' Draws a preview of the cloned text symbol at the picture box's client size.
        picSymbol.Image = General_Functions.ImageFromSymbol(m_pTextSym, picSymbol.ClientRectangle.Width, picSymbol.ClientRectangle.Height)
        txtAngle.Text = m_lLabelAngle
        txtExpression.Text = m_sLabelText

        '- disable Expression button if no map series frame specified.
        '- makes no sense to bring up the expression window here.
        If m_bValidMapSeriesFrame = True Then
            cmdExpression.Enabled = True
        Else
            cmdExpression.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Rewrites every property on each call, not just the one that changed. Section, template and
    ''' frame come from the fields kept by the combo handlers, while label values are read straight
    ''' from the controls.
    ''' </summary>
    Private Sub UpdateProperties()
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        'm_SeriesKeyProperties: Store Property Set temporarily. convenient for get/set properties,

        Dim sSectionKey As String
        Dim sTemplateKey As String
        Dim sMapSeriesFrameName As String
        Dim iAngle As Integer
        Dim sAlignment As String
        Dim sExpression As String
        Dim pSymbol As ESRI.ArcGIS.Display.ISymbol
        Dim bCanDrawKey As Boolean
        Dim lVersion As Integer
        Dim bAutoRefresh As Boolean

        sSectionKey = m_sMapSeriesSectionKey
        sTemplateKey = m_sMapSeriesTemplateKey
        sMapSeriesFrameName = m_sMapSeriesFrameName
        ' For example, "45" gives 45, while "abc" or "" gives 0. "45.6" passes IsNumeric and CInt
        ' rounds it to 46, while a numeric string beyond the Integer range makes CInt throw.
        If IsNumeric(txtAngle.Text) = True Then
            iAngle = CInt(txtAngle.Text)
        Else
            iAngle = 0
        End If
        sAlignment = cmbAlignment.Text
        sExpression = txtExpression.Text
        pSymbol = m_pTextSym
        ' bCanDrawKey keeps its default of False when no valid frame is chosen.
        If m_bValidMapSeriesFrame = True Then
            bCanDrawKey = True
        End If

        bAutoRefresh = (chkAutoRefresh.CheckState = CheckState.Checked)

        ' Every save stamps Version as 1.
        lVersion = 1 '(V1.01)

        m_SeriesKeyProperties.SetProperty("MapSeriesSectionKey", sSectionKey)
        m_SeriesKeyProperties.SetProperty("MapSeriesTemplateKey", sTemplateKey)
        m_SeriesKeyProperties.SetProperty("MapSeriesFrameName", sMapSeriesFrameName)
        m_SeriesKeyProperties.SetProperty("LabelAngle", iAngle)
        m_SeriesKeyProperties.SetProperty("LabelAlignment", sAlignment)
        m_SeriesKeyProperties.SetProperty("LabelText", sExpression)
        m_SeriesKeyProperties.SetProperty("LabelSymbol", pSymbol)
        m_SeriesKeyProperties.SetProperty("AutoRefresh", bAutoRefresh)

        m_SeriesKeyProperties.SetProperty("CanDrawKey", bCanDrawKey)

        m_SeriesKeyProperties.SetProperty("Version", lVersion) '(V1.01)

        ' The flag is set directly, not through SetPageDirty, so PageChanged is raised on every
        ' update, even when the page was already dirty.
        m_dirtyFlag = True
        If m_pageSite IsNot Nothing Then
            m_pageSite.PageChanged()
        End If

    End Sub

    ''' <summary>
    ''' Walks the layout's top-level elements and looks one level down into IEnumElement and
    ''' IGroupElement members. Frames in deeper nested groups are not reached. A frame is added only
    ''' if the manager treats it as a map series frame that can draw pages. The collection is never
    ''' cleared here, so callers supply a fresh one.
    ''' </summary>
    Private Sub GetMapSeriesFrames(ByRef PageLayout As IPageLayout)
        Dim Counter As Integer
        Dim pElement As IElement
        Dim pSubElement As IElement
        Dim pEnumElement As IEnumElement
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pGroupElement As IGroupElement
        Dim pMapFrame As IMapFrame

        ' The page layout is reached through its graphics container interface to enumerate
        ' elements.
        pGraphicsContainer = PageLayout
        pGraphicsContainer.Reset()

        pElement = pGraphicsContainer.Next
        While Not pElement Is Nothing
            If TypeOf pElement Is IMapFrame Then
                pMapFrame = pElement
                If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) Then
                    If (m_pMapSeriesManager.CanDrawPages(pMapFrame) = True) Then
                        m_pMapSeriesFrames.Add(pMapFrame)
                    End If
                End If

            ElseIf TypeOf pElement Is IEnumElement Then
                pEnumElement = pElement
                pEnumElement.Reset()
                pSubElement = pEnumElement.Next
                While Not pSubElement Is Nothing
                    If TypeOf pSubElement Is IMapFrame Then
                        pMapFrame = pSubElement
                        If (m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) AndAlso (m_pMapSeriesManager.CanDrawPages(pMapFrame) = True)) Then
                            m_pMapSeriesFrames.Add(pMapFrame)
                        End If
                    End If
                    pSubElement = pEnumElement.Next
                End While

            ElseIf TypeOf pElement Is IGroupElement Then
                pGroupElement = pElement
                ' Group members are zero-based, from 0 to ElementCount - 1.
                For Counter = 0 To pGroupElement.ElementCount - 1
                    pSubElement = pGroupElement.Element(Counter)
                    If TypeOf pSubElement Is IMapFrame Then
                        pMapFrame = pSubElement
                        If (m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) AndAlso (m_pMapSeriesManager.CanDrawPages(pMapFrame) = True)) Then
                            m_pMapSeriesFrames.Add(pMapFrame)
                        End If
                    End If
                Next Counter

            End If
            pElement = pGraphicsContainer.Next
        End While
    End Sub

    ''' <summary>
    ''' Choosing "&lt;None&gt;" resets section, template and frame to the "&lt;None&gt;" sentinel.
    ''' Any other choice rebuilds the template list for that section and keeps the previous template
    ''' if the new section still has it.
    ''' </summary>
    Private Sub cmbSection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSection.SelectedIndexChanged
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        'load template keys when user selects section

        If cmbSection.Text = "<None>" Then
            'set all previous control status to deactive
            CmbTemplate.Items.Clear()
            CmbTemplate.Items.Add("<None>")
            cmbMapSeriesFrame.Items.Clear()
            cmbMapSeriesFrame.Items.Add("<None>")

            m_pTemplateKeys = New Collection
            m_pMapSeriesFrames = New Collection

            m_sMapSeriesSectionKey = "<None>"
            m_sMapSeriesTemplateKey = "<None>"
            m_sMapSeriesFrameName = "<None>"
            m_bValidMapSeriesFrame = False
            cmdExpression.Enabled = False
        Else
            ' SelectedIndex maps directly onto the one-based key collection. For example, index 2
            ' gives m_pSectionKeys.Item(2).
            m_sMapSeriesSectionKey = m_pSectionKeys.Item(cmbSection.SelectedIndex)
            m_pTemplateKeys = m_pBookLayoutManager.TemplateKeys(m_sMapSeriesSectionKey)

            CmbTemplate.Items.Clear()
            CmbTemplate.Items.Add("<None>")
            Dim templateFound As Boolean = False
            Dim iTemplateIndex As Integer

            Dim iCount As Integer
            For iCount = 1 To m_pTemplateKeys.Count
                If m_sMapSeriesTemplateKey = m_pTemplateKeys.Item(iCount) Then
                    templateFound = True
                    iTemplateIndex = iCount
                End If
                Dim sTemplateName As String
                sTemplateName = m_pBookLayoutManager.TemplateName(m_pTemplateKeys.Item(iCount))
                CmbTemplate.Items.Add(sTemplateName)
            Next iCount

            If templateFound = True Then
                ' Setting SelectedIndex here raises CmbTemplate_SelectedIndexChanged
                ' synchronously, because initialization is over. That handler runs its own frame
                ' lookup and UpdateProperties before this code continues.
                CmbTemplate.SelectedIndex = iTemplateIndex


                cmbMapSeriesFrame.Items.Clear()
                cmbMapSeriesFrame.Items.Add("<None>")
                Dim frameFound As Boolean = False
                Dim iFrameIndex As Integer

                Dim sFrameName As String
                Dim pElement As IElement
                Dim pElemProps As IElementProperties
                Dim pMapFrame As IMapFrame

                Dim pPageLayout As ESRI.ArcGIS.Carto.IPageLayout
                pPageLayout = m_pBookLayoutManager.Template(m_sMapSeriesTemplateKey)
                ' A fresh collection is needed because GetMapSeriesFrames only appends.
                m_pMapSeriesFrames = New Collection
                Call GetMapSeriesFrames(pPageLayout)

                For iCount = 1 To m_pMapSeriesFrames.Count
                    pMapFrame = m_pMapSeriesFrames.Item(iCount)
                    pElement = pMapFrame
                    pElemProps = pElement
                    sFrameName = pElemProps.Name
                    If sFrameName = m_sMapSeriesFrameName Then
                        m_pMapSeriesFrame = pMapFrame
                        frameFound = True
                        iFrameIndex = iCount
                    End If
                    cmbMapSeriesFrame.Items.Add(sFrameName)
                Next iCount

                If frameFound = True Then
                    ' This raises cmbMapSeriesFrame_SelectedIndexChanged, which sets the frame
                    ' fields and enables the expression button.
                    cmbMapSeriesFrame.SelectedIndex = iFrameIndex

                Else
                    ' The stored frame name is not in the new template, so the frame is cleared.
                    m_sMapSeriesFrameName = "<None>"
                    m_bValidMapSeriesFrame = False
                    cmdExpression.Enabled = False

                End If

            Else
                ' The previous template key is not in the new section, so template and frame are
                ' both cleared.
                m_sMapSeriesTemplateKey = "<None>"
                m_sMapSeriesFrameName = "<None>"
                m_bValidMapSeriesFrame = False
                cmdExpression.Enabled = False

            End If
        End If

        ' updates if Properties changed
        Call UpdateProperties()

    End Sub

    ''' <summary>
    ''' Index i selects m_pTemplateKeys.Item(i). The frame list is rebuilt from that template's
    ''' layout, keeping the current frame name if it is still listed.
    ''' </summary>
    Private Sub CmbTemplate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbTemplate.SelectedIndexChanged
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        If CmbTemplate.Text = "<None>" Then
            cmbMapSeriesFrame.Items.Clear()
            cmbMapSeriesFrame.Items.Add("<None>")

            m_pMapSeriesFrames = New Collection

            m_sMapSeriesTemplateKey = "<None>"
            m_sMapSeriesFrameName = "<None>"
            m_bValidMapSeriesFrame = False
            cmdExpression.Enabled = False

        Else

            'add template frames to cmbMapSeriesFrame otherwise clear
            m_sMapSeriesTemplateKey = m_pTemplateKeys.Item(CmbTemplate.SelectedIndex)

            cmbMapSeriesFrame.Items.Clear()
            cmbMapSeriesFrame.Items.Add("<None>")
            m_pMapSeriesFrames = New Collection

            Dim frameFound As Boolean = False
            Dim iFrameIndex As Integer

            Dim sFrameName As String
            Dim pElement As IElement
            Dim pElemProps As IElementProperties
            Dim pMapFrame As IMapFrame

            Dim iCount As Integer
            Dim pPageLayout As ESRI.ArcGIS.Carto.IPageLayout
            pPageLayout = m_pBookLayoutManager.Template(m_sMapSeriesTemplateKey)
            Call GetMapSeriesFrames(pPageLayout)

            For iCount = 1 To m_pMapSeriesFrames.Count
                pMapFrame = m_pMapSeriesFrames.Item(iCount)
                pElement = pMapFrame
                pElemProps = pElement
                sFrameName = pElemProps.Name
                If sFrameName = m_sMapSeriesFrameName Then
                    m_pMapSeriesFrame = pMapFrame
                    frameFound = True
                    iFrameIndex = iCount
                End If
                cmbMapSeriesFrame.Items.Add(sFrameName)
            Next iCount

            If frameFound = True Then
                cmbMapSeriesFrame.SelectedIndex = iFrameIndex

            Else
                m_sMapSeriesFrameName = "<None>"
                m_bValidMapSeriesFrame = False
                cmdExpression.Enabled = False

            End If
        End If

        'Save changes, if any
        Call UpdateProperties()
    End Sub

    ''' <summary>
    ''' Maps the combo index onto the one-based m_pMapSeriesFrames collection, using the same
    ''' ordering PopulateForm and the other handlers build.
    ''' </summary>
    Private Sub cmbMapSeriesFrame_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMapSeriesFrame.SelectedIndexChanged
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        'Set expression AfterUpdate to
        '   Show Expression button if frame is selected and
        '   save name under 'Map Series Frame_name'
        ' NOTE: no index layer reset required as fields are used in expression (not layer)

        If cmbMapSeriesFrame.Text <> "<None>" Then
            m_pMapSeriesFrame = m_pMapSeriesFrames.Item(cmbMapSeriesFrame.SelectedIndex)
            m_sMapSeriesFrameName = cmbMapSeriesFrame.Text
            m_bValidMapSeriesFrame = True
            cmdExpression.Enabled = True
        Else
            ' Choosing "<None>" clears the frame name and the valid flag, and disables the
            ' expression button.
            m_sMapSeriesFrameName = "<None>"
            m_bValidMapSeriesFrame = False
            cmdExpression.Enabled = False
        End If

        Call UpdateProperties()
    End Sub

    ''' <summary>
    ''' Opens the expression editor on the attribute table of the chosen frame's index layer. It
    ''' offers the $$PAGE_NUMBER layout token alongside the table fields.
    ''' </summary>
    Private Sub cmdExpression_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpression.Click
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If
        '--- Edit the Expression ----
        'the reason def layer fields here.. means for each labels only need to have one set of fields.
        'only effectively for same same type of keys.


        'first we need to access the index layer
        Dim pLayoutFields As Collection
        Dim pLayoutValues As Collection

        pLayoutFields = New Collection
        pLayoutValues = New Collection


        'Layout Fields  & Values.
        pLayoutFields.Add("$$PAGE_NUMBER")
        ' The description is stored with the token as its Collection key, so it can be looked up
        ' by field name.
        pLayoutValues.Add("Page number for Map Series Frame index polygons", "$$PAGE_NUMBER")

        If m_bValidMapSeriesFrame = True Then
            '- Initialize and reset map series classes
            '- When implementing book publication, this can be pointed to
            '- the class field (no need to reinitialize every time)
            m_pMapSeriesManager.Reset()

            If (m_pMapSeriesManager.IsMapSeriesFrame(m_pMapSeriesFrame) = True) Then
                If m_pMapSeriesManager.CanDrawPages(m_pMapSeriesFrame) = True Then
                    '- CanDrawPages sets current MapSeriesFrame, Index layer etc
                    m_pMapSeriesManager.SetMapFrame(m_pMapSeriesFrame)

                    Dim pFLayer As IFeatureLayer
                    pFLayer = m_pMapSeriesManager.IndexLayer

                    Dim pFClass As IFeatureClass
                    pFClass = pFLayer.FeatureClass

                    Dim tableToUse As ITable
                    ' The feature class is passed on through its ITable interface.
                    tableToUse = pFClass

                    Dim sExpression As String = m_pExpressionBuilder.EditExpression(tableToUse, txtExpression.Text, pLayoutFields, pLayoutValues)
                    ' An empty result leaves the text unchanged. A new expression changes
                    ' txtExpression, whose TextChanged handler saves it.
                    If (sExpression <> "") Then
                        txtExpression.Text = sExpression
                    End If
                Else
                    MsgBox("Error attempting to access Map Series Frame's Index Layer Table", MsgBoxStyle.Critical, "Unable to Edit Expression!")
                End If
            Else
                MsgBox("Error attempting to access Map Series Frame's Index Layer Table", MsgBoxStyle.Critical, "Unable to Edit Expression!")
            End If
        End If


    End Sub

    Private Sub cmdProps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProps.Click
        'AfterUpdate
        'preseve labeling symbol properties (metafile & scale values are ignored)
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        ' Without a working symbol there is nothing to open in the selector.
        If m_pTextSym Is Nothing Then
            Exit Sub
        End If

        Dim pSymSelector As ISymbolSelector
        pSymSelector = New ESRI.ArcGIS.DisplayUI.SymbolSelector
        If pSymSelector.AddSymbol(m_pTextSym) = True Then
            'OK button pressed
            If pSymSelector.SelectSymbol(Me.Handle.ToInt32) Then
                ' The first symbol in the selector is the edited one, since it held just the one
                ' added above.
                m_pTextSym = pSymSelector.GetSymbolAt(0)
                ' Sets the preview text to the font name and size, so font name X at size 10 gives
                ' "X 10" and size 10.5 gives "X 10.5".
                m_pTextSym.Text = m_pTextSym.Font.Name & " " & CStr(m_pTextSym.Size)
                picSymbol.Image = General_Functions.ImageFromSymbol(m_pTextSym, picSymbol.ClientRectangle.Width, picSymbol.ClientRectangle.Height)

                Call UpdateProperties()
            End If
        End If

    End Sub

    Private Sub cmbAlignment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAlignment.SelectedIndexChanged
        'AfterUpdate
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        'after click call update properites
        Call UpdateProperties()
    End Sub

    ''' <summary>
    ''' Toggling the checkbox saves the whole set, including the new AutoRefresh value.
    ''' </summary>
    Private Sub chkAutoRefresh_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoRefresh.CheckedChanged
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If


        Call UpdateProperties()
    End Sub

    ''' <summary>
    ''' Saves on every keystroke, with non-numeric text stored as angle 0.
    ''' </summary>
    Private Sub txtAngle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAngle.TextChanged
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        Call UpdateProperties()
    End Sub

    ''' <summary>
    ''' Clicking the expression text opens the editor, but only when a valid frame has enabled the
    ''' button.
    ''' </summary>
    Private Sub txtExpression_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtExpression.MouseClick
        If cmdExpression.Enabled = True Then
            'psuedo click
            Call cmdExpression_Click(cmdExpression, New System.EventArgs)
        End If

    End Sub
    ''' <summary>
    ''' Covers both typing and expressions returned by the editor.
    ''' </summary>
    Private Sub txtExpression_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtExpression.TextChanged
        If m_bInitializing = True Then
            'do not update.
            Exit Sub
        End If

        'after click call update properites
        Call UpdateProperties()
    End Sub

    ''' <summary>
    ''' Clicking the preview opens the symbol selector when the properties button is enabled.
    ''' </summary>
    Private Sub picSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picSymbol.Click
        If cmdProps.Enabled = True Then
            Call cmdProps_Click(cmdProps, New System.EventArgs)
        End If
    End Sub

#End Region
End Class
