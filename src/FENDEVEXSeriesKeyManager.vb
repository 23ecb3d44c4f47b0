' Manages a layout map frame that serves as a key map for a map series: it reads the key settings
' stored on the frame, checks them against the book, section and template structure, and draws one
' text label per series page onto the key map. SetKeyFrame loads the settings and calls
' CheckKeyMapProperties with persistence on, which finds the named series frame, binds the shared
' map series manager to it and keeps the index layer table that labels are evaluated against.
' RefreshMap needs both a set frame and a passed check before DrawPage removes old labels and adds
' new ones, each built by GetLabelText from a page feature and its book page number. Reset clears
' the frame binding, so SetKeyFrame must run again before refreshing or reading the two
' properties.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF
Imports FENDEVEXMapSeries
Imports FENDEVEXBookLayouts
Imports MLCTOCLayouts
Imports FENDEVEXExpressions
Imports FENDEVEXExceptionHandler

<ComClass(FENDEVEXSeriesKeyManager.ClassId, FENDEVEXSeriesKeyManager.InterfaceId, FENDEVEXSeriesKeyManager.EventsId)> _
<System.Runtime.InteropServices.ProgId("FENDEVEXSeriesKeyFrame.FENDEVEXSeriesKeyManager")> _
Public Class FENDEVEXSeriesKeyManager

#Region "COM GUIDs"
    ''' <summary>
    ''' COM clients and the registry reach the class, its interface and its events through these
    ''' three identifiers, so they must stay fixed once the class is registered.
    ''' </summary>
    Public Const ClassId As String = "2FD0B0DD-D00B-456B-8C18-F449EA3816D7"
    Public Const InterfaceId As String = "09982594-D7BE-4B29-BF1A-5831434F4E4F"
    Public Const EventsId As String = "CF487732-F6B1-4332-BF3D-1C77B72911C2"
#End Region

    ''' <summary>
    ''' RefreshMap and both properties check this flag. It becomes True only when SetKeyFrame gets
    ''' past loading every stored setting, and Reset sets it back to False.
    ''' </summary>
    Private m_bKeyFrameSet As Boolean = False
    Private m_pKeyFrame As IMapFrame
    ''' <summary>
    ''' Property set taken from the key frame's custom properties; SetKeyFrame copies the individual
    ''' settings from it into the fields below.
    ''' </summary>
    Private SeriesKeyProperties As IPropertySet
    Private m_pExpressionBuilder As New FENDEVEXExpressionEvaluator
    ''' <summary>
    ''' This one manager is shared. CheckKeyMapProperties and GetMapSeriesFrames work through it,
    ''' and CheckKeyMapProperties rebinds it to other frames. DrawPage reads PageCount and page
    ''' features from whatever frame it is bound to at that moment.
    ''' </summary>
    Private m_pMapSeriesManager As New FENDEVEXMapSeriesManager
    Private m_pBookLayoutManager As New FENDEVEXBookLayoutManager
    Private m_pTOCLayoutsManager As New MLCTOCLayoutsManager

    ''' <summary>
    ''' These six fields are filled by CheckKeyMapProperties when it persists values for a valid
    ''' series, and Reset clears them. SetKeyFrame first sets the three collections to empty ones.
    ''' DrawPage and GetLabelText rely on m_pMapSeriesFrame and m_pIndexLayerTable.
    ''' </summary>
    Private m_pSectionKeys As Collection
    Private m_pTemplateKeys As Collection
    Private m_pMapSeriesFrames As Collection
    Private m_pMapSeriesFrame As IMapFrame
    Private m_pIndexLayer As IFeatureLayer
    Private m_pIndexLayerTable As ITable

    Private m_sMapSeriesSectionKey As String
    Private m_sMapSeriesTemplateKey As String
    Private m_sMapSeriesFrameName As String
    ''' <summary>
    ''' Label settings copied from the stored key properties. DrawPage applies the angle and
    ''' alignment to the label symbol, and m_sLabelText is the expression GetLabelText verifies and
    ''' evaluates.
    ''' </summary>
    Private m_lLabelAngle As Integer
    Private m_sLabelAlignment As String
    Private m_sLabelText As String
    Private m_pLabelSymbol As ISymbol
    Private m_bAutoRefresh As Boolean

    ''' <summary>
    ''' SetKeyFrame first loads the stored CanDrawKey value here, then overwrites it at once with
    ''' the result of a persisting CheckKeyMapProperties call.
    ''' </summary>
    Private m_bCanDrawKey As Boolean
    Private m_pTextSym As ISimpleTextSymbol
    Private m_bValidMapSeriesFrame As Boolean

#Region "COM Registration Function(s)"
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' NOTE: System object references here must be fully qualified.
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' NOTE: System object references here must be fully qualified.
    End Sub
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Public Functions"

    ''' <summary>
    ''' Loads the key settings from MapFrame and validates them. Any failure is caught and shown in
    ''' a dialog rather than passed to the caller, including the error raised for a frame without
    ''' key properties. In that case m_bKeyFrameSet keeps its earlier value, though m_pKeyFrame may
    ''' already point at the new frame.
    ''' </summary>
    Public Sub SetKeyFrame(ByRef MapFrame As IMapFrame)
        Dim AppRefObject As Object
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pElement As IElement
        Dim pElementProperties As IElementProperties
        Dim pCustomProperties As IPropertySet
        Dim pSelriNexProperties As IPropertySet
        Try
            AppRefObject = CreateObject("esriFramework.AppRef")
            pApp = AppRefObject
            pMxDoc = pApp.Document

            ' In VB.NET, Err.Raise throws an exception, so control goes straight to the Catch
            ' block below.
            If HasKeyProperties(MapFrame) = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.SetKeyFrame", "MapFrame has no key properties.")
            End If

            m_pKeyFrame = MapFrame

            pElement = MapFrame
            pElementProperties = pElement
            pCustomProperties = pElementProperties.CustomProperty
            ' The settings sit two levels down: the element's custom property set holds
            ' SelriNexProperties, which in turn holds SeriesKeyProperties.
            pSelriNexProperties = pCustomProperties.GetProperty("SelriNexProperties")

            SeriesKeyProperties = pSelriNexProperties.GetProperty("SeriesKeyProperties")

            m_sMapSeriesSectionKey = CStr(SeriesKeyProperties.GetProperty("MapSeriesSectionKey"))
            m_sMapSeriesTemplateKey = CStr(SeriesKeyProperties.GetProperty("MapSeriesTemplateKey"))
            m_sMapSeriesFrameName = CStr(SeriesKeyProperties.GetProperty("MapSeriesFrameName"))
            ' CInt and CBool throw on values they cannot convert, which ends the load through the
            ' Catch block.
            m_lLabelAngle = CInt(SeriesKeyProperties.GetProperty("LabelAngle"))
            m_sLabelAlignment = CStr(SeriesKeyProperties.GetProperty("LabelAlignment"))
            m_sLabelText = CStr(SeriesKeyProperties.GetProperty("LabelText"))
            m_bAutoRefresh = CBool(SeriesKeyProperties.GetProperty("AutoRefresh"))
            Dim pClone As IClone
            ' The symbol is cloned because DrawPage changes the angle and alignment of
            ' m_pLabelSymbol. Cloning keeps those changes off the symbol held in the frame's
            ' stored properties.
            pClone = SeriesKeyProperties.GetProperty("LabelSymbol")
            m_pLabelSymbol = pClone.Clone
            m_bCanDrawKey = CBool(SeriesKeyProperties.GetProperty("CanDrawKey"))

            ' The check below refills this validation state. If the check fails, the three
            ' collections stay empty.
            m_bValidMapSeriesFrame = False
            m_pSectionKeys = New Collection
            m_pTemplateKeys = New Collection
            m_pMapSeriesFrames = New Collection

            m_bKeyFrameSet = True
            ' Runs with persistence on. A valid result also stores the series frame, the index
            ' layer and its table for DrawPage and GetLabelText.
            m_bCanDrawKey = CheckKeyMapProperties(MapFrame, True)

        Catch ex As Exception
            HandledExceptionManager.ShowDialog("An error has occured while attempting to initialize series key properties." & vbCrLf, "", "", ex, _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, HandledExceptionManager.UserErrorDefaultButton.Default)
        End Try
    End Sub

    ''' <summary>
    ''' Only tests that key properties exist, not that they still match the book structure;
    ''' CanDrawKeyMap covers that.
    ''' </summary>
    Public Function IsSeriesKeyFrame(ByRef MapFrame As IMapFrame) As Boolean
        Dim bIsSeriesKey As Boolean

        bIsSeriesKey = False

        If HasKeyProperties(MapFrame) = True Then
            bIsSeriesKey = True
        End If

        IsSeriesKeyFrame = bIsSeriesKey

    End Function

    Public Function CanDrawKeyMap(ByRef MapFrame As IMapFrame) As Boolean
        ' Validates without storing any results. As a side effect, the shared manager is left
        ' bound to the stored series frame, or, when none is stored, to the frame this check just
        ' found.
        CanDrawKeyMap = CheckKeyMapProperties(MapFrame, False)

    End Function

    Public Sub RefreshMap()
        Try
            ' Both guards raise inside the Try. An unset or invalid frame is reported in a dialog,
            ' DrawPage is not reached, and no error gets to the caller.
            If m_bKeyFrameSet = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.RefreshMap", "MapFrame has not been set.")
            End If

            If m_bCanDrawKey = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.RefreshMap", "Frame properties have not been set.")
            End If

            DrawPage()

        Catch ex As Exception
            HandledExceptionManager.ShowDialog("An error has occured while attempting to upate series key." & vbCrLf, "", "", ex, _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, HandledExceptionManager.UserErrorDefaultButton.Default)
        End Try

    End Sub

    Public Function MakeKeyProperties() As IPropertySet
        MakeKeyProperties = NewKeyProperties()
    End Function

    Public Sub AddKeyProperties(ByRef MapFrame As IMapFrame, ByRef SeriesProperties As IPropertySet)
        Dim bResult As Boolean

        ' This method has no Try block, so the error raised for a False result from
        ' SetKeyProperties goes to the caller.
        bResult = SetKeyProperties(MapFrame, SeriesProperties)

        If Not bResult Then
            Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.AddKeyProperties", "Error attempting to set series key properties.")
        End If
    End Sub

    Public Sub RemoveKeyProperties(ByRef MapFrame As IMapFrame)
        DeleteKeyProperties(MapFrame)
    End Sub

    ''' <summary>
    ''' Clears the binding and the cached series objects, but keeps m_pKeyFrame, the label settings
    ''' and m_bCanDrawKey. Because m_bKeyFrameSet becomes False, RefreshMap, ParentMapSeriesFrame
    ''' and AutoRefresh refuse to work until SetKeyFrame runs again. The shared map series manager
    ''' stays bound as it was.
    ''' </summary>
    Public Sub Reset()

        m_bKeyFrameSet = False
        m_pMapSeriesFrames = Nothing
        m_pMapSeriesFrame = Nothing
        m_pIndexLayer = Nothing
        m_pIndexLayerTable = Nothing
        m_pSectionKeys = Nothing
        m_pTemplateKeys = Nothing
        m_pTextSym = Nothing

    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Rebuilds every key label. It removes each element named MLCKEYMAPLABEL from the key map,
    ''' adds one text element per series page at that page's envelope label point, and refreshes the
    ''' view. It assumes the shared manager is bound to the series frame and m_pIndexLayerTable is
    ''' set, which a passing check in SetKeyFrame provides. Its errors surface in RefreshMap's
    ''' dialog.
    ''' </summary>
    Private Sub DrawPage()
        Dim AppRefObject As Object
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pActiveView As IActiveView
        Dim pDisplay As IDisplay
        Dim pKeyElementProp As IElementProperties
        Dim pFeature As IFeature
        Dim pFeatureSR As ISpatialReference
        Dim pGeometry As IGeometry
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pGraphicsContainerSelect As IGraphicsContainerSelect
        Dim pLabelPoint As IPoint
        Dim pMap As IMap
        Dim pMapSR As ISpatialReference
        Dim pArea As IArea
        Dim pTextSym As ISimpleTextSymbol

        Dim PageCount As Integer
        Dim TemplatePage As Integer
        Dim iPageOffsetIndex As Integer
        Dim iPageIndex As Integer
        Dim StartPage As Integer
        Dim i As Integer

        Dim sLabelText As String
        Dim pTextElem As ITextElement
        Dim pElement As IElement
        Dim pPageTemplates As Collection

        Dim KeyElements As Collection
        Dim k As Integer

        Dim sKey As String
        Dim sKeyParts() As String

        AppRefObject = CreateObject("esriFramework.AppRef")
        pApp = AppRefObject
        pMxDoc = pApp.Document

        pActiveView = pMxDoc.ActiveView
        pDisplay = pActiveView.ScreenDisplay

        pMap = m_pKeyFrame.Map
        pMapSR = pMap.SpatialReference

        If pMap Is Nothing Then
            MsgBox("Could not find map in DrawPage routine!!!")
            Exit Sub
        End If

        ' The key frame is an element of the page layout, so the document is switched to layout
        ' view if it is showing data view.
        If Not TypeOf pMxDoc.ActiveView Is IPageLayout Then pMxDoc.ActiveView = pMxDoc.PageLayout

        UpdateStatusBar("Removing existing key labels...", False, False)

        ' first delete existing key labels
        pGraphicsContainer = pMap
        pGraphicsContainer.Reset()
        ' Matching elements are collected first and deleted afterwards, so the container is not
        ' changed while Next is walking through it.
        KeyElements = New Collection
        pKeyElementProp = pGraphicsContainer.Next
        Do Until pKeyElementProp Is Nothing
            ' This name tag marks the labels this class creates; every other element in the map
            ' keeps its place.
            If pKeyElementProp.Name = "MLCKEYMAPLABEL" Then
                KeyElements.Add(pKeyElementProp)
            End If
            pKeyElementProp = pGraphicsContainer.Next
        Loop

        For k = 1 To KeyElements.Count
            pGraphicsContainer.DeleteElement(KeyElements(k))
        Next k

        KeyElements = Nothing

        PageCount = m_pMapSeriesManager.PageCount
        ' Book page number of the first page in the series' section; page numbers for the labels
        ' count on from here.
        StartPage = (m_pBookLayoutManager.SectionStartingPageNumber(m_sMapSeriesSectionKey))
        TemplatePage = 0

        ' Each entry must be a template key and an integer joined by "$". An entry without "$"
        ' leaves sKeyParts(1) out of range, and a non-numeric second part makes CInt throw.
        pPageTemplates = m_pBookLayoutManager.SectionPageTemplateKeys(m_sMapSeriesSectionKey)

        ' Take into account the alignment, angle and vert. alignment
        ' that the user selects in properties
        pTextSym = m_pLabelSymbol
        pTextSym.Angle = CDbl(m_lLabelAngle)
        pTextSym.VerticalAlignment = esriTextVerticalAlignment.esriTVACenter
        ' Any alignment string other than these four leaves the symbol's horizontal alignment
        ' unchanged.
        Select Case m_sLabelAlignment
            Case "Left"
                pTextSym.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
            Case "Right"
                pTextSym.HorizontalAlignment = esriTextHorizontalAlignment.esriTHARight
            Case "Center"
                pTextSym.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
            Case "Justify"
                pTextSym.HorizontalAlignment = esriTextHorizontalAlignment.esriTHAFull
        End Select

        ' now loop through the pages and add labels
        pGraphicsContainer.Reset()

        For iPageIndex = 1 To PageCount
            ' Series pages are fetched by their one-based index from the frame the manager is
            ' bound to.
            pFeature = m_pMapSeriesManager.GetPageFeature(iPageIndex)
            TemplatePage = 0
            ' figure out which template page matches the current page
            ' this is used to determine which label (from the set of user defined expressions) is to be used
            For iPageOffsetIndex = 1 To pPageTemplates.Count
                ' The section's template list is searched for the entry with this class's template
                ' key and the current page number. That entry's position in the list becomes the
                ' page's offset within the section. For example, with the list A$1, T$1, T$2 and
                ' template key T, page 2 matches the third entry, so TemplatePage is 3.
                sKey = CStr(pPageTemplates(iPageOffsetIndex))
                sKeyParts = Split(sKey, "$")
                sKey = sKeyParts(0)
                i = CInt(sKeyParts(1))
                If sKey = m_sMapSeriesTemplateKey And i = iPageIndex Then
                    TemplatePage = iPageOffsetIndex
                    Exit For
                End If
            Next iPageOffsetIndex
            ' When no template entry matches, the series page index is used as the position. In
            ' the example below, page 3 would then be labelled 5 + 3 - 1 = 7.
            If TemplatePage = 0 Then TemplatePage = iPageIndex

            ' The page number handed to the expression is StartPage + TemplatePage - 1. Continuing
            ' the example with StartPage 10, page 2 gets 10 + 3 - 1 = 12.
            sLabelText = GetLabelText(pFeature, StartPage + TemplatePage - 1)

            UpdateStatusBar("Adding key label for page " & iPageIndex, False, False)

            ' if no lablel could be made then move to the next page
            If Not sLabelText = "" Then
                ' initialize the text element
                pTextElem = New TextElementClass
                ' Every element shares the same symbol. With ScaleText set to False, the text
                ' keeps a fixed size instead of scaling with the map.
                pTextElem.Symbol = pTextSym
                pTextElem.Text = sLabelText
                pTextElem.ScaleText = False

                ' now place label in the center of the map page
                pGeometry = pFeature.ShapeCopy
                ' The copy is tagged with the feature's spatial reference and projected into the
                ' map's, so the label lands in map coordinates. When the map has no spatial
                ' reference, the geometry is used as stored.
                pFeatureSR = pFeature.Extent.SpatialReference
                If Not pMapSR Is Nothing Then
                    pGeometry.SpatialReference = pFeatureSR
                    pGeometry.Project(pMapSR)
                End If
                ' The envelope's label point gives a point inside the page feature's bounding
                ' rectangle.
                pArea = pGeometry.Envelope
                pLabelPoint = pArea.LabelPoint

                pElement = pTextElem
                pElement.Geometry = pLabelPoint
                pKeyElementProp = pElement
                ' This name lets the next DrawPage run find and remove the element.
                pKeyElementProp.Name = "MLCKEYMAPLABEL"
                Call pGraphicsContainer.AddElement(pElement, 0)
            End If

        Next iPageIndex

        pGraphicsContainerSelect = pMap
        pGraphicsContainerSelect.UnselectAllElements()

        UpdateStatusBar("", False, True)

        pMxDoc.ActiveView.Refresh()

    End Sub

    ''' <summary>
    ''' Returns True only when all of these hold: the stored section is among the sections of the
    ''' book reached from the active TOC key, the stored template belongs to that section, a
    ''' drawable series frame with the stored name exists on the template's layout, and the label
    ''' expression verifies against that frame's index table. A frame without key properties returns
    ''' the default False and touches no state. PersistValues chooses between storing what was found
    ''' and restoring the manager's earlier binding.
    ''' </summary>
    Private Function CheckKeyMapProperties(ByRef MapFrame As IMapFrame, ByRef PersistValues As Boolean) As Boolean
        Dim bFrameFound As Boolean
        Dim bSectionFound As Boolean
        Dim bTemplateFound As Boolean
        Dim bValidExpression As Boolean
        Dim bValidMapSeries As Boolean
        Dim g As Integer
        Dim AppRefObject As Object
        Dim pApp As IApplication
        Dim pCustomProperties As IPropertySet
        Dim pElement As IElement
        Dim pElementProperties As IElementProperties
        Dim pFeatureClass As IFeatureClass
        Dim sName As String
        Dim pIndexLayer As IFeatureLayer
        Dim pIndexLayerTable As ITable
        Dim pFrame As IMapFrame
        Dim pSelriNexProperties As IPropertySet
        Dim pFrameElement As IElement
        Dim pFrameElementProperties As IElementProperties
        Dim pMapSeriesFrame As IMapFrame
        Dim pMapSeriesFrames As Collection
        Dim pMxDoc As IMxDocument
        Dim pPageLayout As IPageLayout
        Dim pSectionKeys As Collection
        Dim pSeriesKeyProperties As IPropertySet
        Dim pTemplateKeys As Collection
        Dim sBookKey As String
        Dim sLabelText As String
        Dim sFrameName As String
        Dim sSectionKey As String
        Dim sTemplateKey As String
        Dim sParentSectionKey As String
        Dim sActiveKey As String

        If HasKeyProperties(MapFrame) = True Then
            pElement = MapFrame
            pElementProperties = pElement
            pCustomProperties = pElementProperties.CustomProperty
            pSelriNexProperties = pCustomProperties.GetProperty("SelriNexProperties")
            pSeriesKeyProperties = pSelriNexProperties.GetProperty("SeriesKeyProperties")

            sSectionKey = CStr(pSeriesKeyProperties.GetProperty("MapSeriesSectionKey"))
            sTemplateKey = CStr(pSeriesKeyProperties.GetProperty("MapSeriesTemplateKey"))
            sFrameName = CStr(pSeriesKeyProperties.GetProperty("MapSeriesFrameName"))
            sLabelText = CStr(pSeriesKeyProperties.GetProperty("LabelText"))

            bValidMapSeries = False
            pSectionKeys = New Collection
            pTemplateKeys = New Collection
            pMapSeriesFrames = New Collection

            ' make sure the section still belongs to the active book
            sActiveKey = CStr(m_pTOCLayoutsManager.ActiveKey)
            ' The active TOC key is walked up to its parent section and then its book. The stored
            ' section must be among that book's section keys.
            sParentSectionKey = m_pBookLayoutManager.ParentSectionKey(sActiveKey)
            sBookKey = m_pBookLayoutManager.ParentBookKey(sParentSectionKey)
            pSectionKeys = m_pBookLayoutManager.SectionKeys(sBookKey)
            bSectionFound = False
            For g = 1 To pSectionKeys.Count
                If sSectionKey = pSectionKeys(g) Then
                    bSectionFound = True
                End If
            Next g

            AppRefObject = CreateObject("esriFramework.AppRef")
            pApp = AppRefObject

            If bSectionFound Then
                ' make sure the template still belongs to the section
                pTemplateKeys = m_pBookLayoutManager.TemplateKeys(sSectionKey)
                bTemplateFound = False
                For g = 1 To pTemplateKeys.Count
                    If sTemplateKey = pTemplateKeys(g) Then
                        bTemplateFound = True
                    End If
                Next g

                If bTemplateFound Then
                    ' When the template is the one currently active, the document's live page
                    ' layout is searched; otherwise the book manager's stored layout for that
                    ' template is used.
                    If m_pTOCLayoutsManager.ActiveKey = sTemplateKey Then
                        pMxDoc = pApp.Document
                        pPageLayout = pMxDoc.PageLayout
                    Else
                        pPageLayout = m_pBookLayoutManager.Template(sTemplateKey)
                    End If

                    ' find the map series frame by name
                    pMapSeriesFrames = GetMapSeriesFrames(pPageLayout)
                    bFrameFound = False
                    ' The loop does not stop at a match. If several frames share the name, the
                    ' last one wins and the manager ends up bound to it.
                    For g = 1 To pMapSeriesFrames.Count
                        pFrame = pMapSeriesFrames(g)
                        pFrameElement = pFrame
                        pFrameElementProperties = pFrameElement
                        sName = pFrameElementProperties.Name
                        If sName = sFrameName Then
                            pMapSeriesFrame = pFrame
                            ' The shared map series manager is rebound here to reach the index
                            ' layer. When PersistValues is False it is bound back below, because
                            ' DrawPage's PageCount and GetPageFeature depend on this binding.
                            m_pMapSeriesManager.Reset()
                            m_pMapSeriesManager.SetMapFrame(pMapSeriesFrame)
                            pIndexLayer = m_pMapSeriesManager.IndexLayer
                            pFeatureClass = pIndexLayer.FeatureClass
                            pIndexLayerTable = pFeatureClass
                            bFrameFound = True
                        End If
                    Next g

                    If bFrameFound Then
                        bValidMapSeries = True
                    End If
                End If
            End If

            bValidExpression = False
            ' The expression is checked only after a frame was found, because pIndexLayerTable is
            ' assigned only in that case.
            If bValidMapSeries Then
                bValidExpression = m_pExpressionBuilder.VerifyExpression(pIndexLayerTable, sLabelText)
            End If

            ' When persisting, the validity flag is always updated. The stored objects are
            ' replaced only when this check found a valid series, otherwise the earlier ones are
            ' kept.
            If PersistValues Then
                m_bValidMapSeriesFrame = bValidMapSeries
                If bValidMapSeries Then
                    m_pSectionKeys = pSectionKeys
                    m_pTemplateKeys = pTemplateKeys
                    m_pMapSeriesFrames = pMapSeriesFrames
                    m_pMapSeriesFrame = pMapSeriesFrame
                    m_pIndexLayer = pIndexLayer
                    m_pIndexLayerTable = pIndexLayerTable
                End If
            ElseIf Not m_pMapSeriesFrame Is Nothing Then
                m_pMapSeriesManager.Reset()
                m_pMapSeriesManager.SetMapFrame(m_pMapSeriesFrame)
            End If

            CheckKeyMapProperties = bValidMapSeries And bValidExpression
        End If

    End Function

    ''' <summary>
    ''' Collects frames that the map series manager both recognises as series frames and can draw
    ''' pages for. It looks at top-level layout elements and one level into element enumerations and
    ''' group elements; deeper nesting is not searched.
    ''' </summary>
    Private Function GetMapSeriesFrames(ByRef PageLayout As IPageLayout) As Collection
        Dim i As Integer
        Dim pElement As IElement
        Dim pSubElement As IElement
        Dim pEnumElement As IEnumElement
        Dim pGraphicsContainer As IGraphicsContainer
        Dim pGroupMember As IElement
        Dim pGroupElement As IGroupElement
        Dim pMapFrame As IMapFrame
        Dim pFrames As New Collection

        pGraphicsContainer = PageLayout
        pGraphicsContainer.Reset()
        pElement = pGraphicsContainer.Next
        Do Until pElement Is Nothing
            If TypeOf pElement Is IMapFrame Then
                pMapFrame = pElement
                If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) Then
                    If m_pMapSeriesManager.CanDrawPages(pMapFrame) Then
                        pFrames.Add(pMapFrame)
                    End If
                End If
            ElseIf TypeOf pElement Is IEnumElement Then
                pEnumElement = pElement
                pEnumElement.Reset()
                pSubElement = pEnumElement.Next
                Do Until pSubElement Is Nothing
                    If TypeOf pSubElement Is IMapFrame Then
                        pMapFrame = pSubElement
                        If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) AndAlso m_pMapSeriesManager.CanDrawPages(pMapFrame) Then
                            pFrames.Add(pMapFrame)
                        End If
                    End If
                    pSubElement = pEnumElement.Next
                Loop
            ElseIf TypeOf pElement Is IGroupElement Then
                pGroupElement = pElement
                ' Group members are indexed from zero, unlike the one-based Collection objects
                ' used elsewhere in this class.
                For i = 0 To pGroupElement.ElementCount - 1
                    pGroupMember = pGroupElement.Element(i)
                    If TypeOf pGroupMember Is IMapFrame Then
                        pMapFrame = pGroupMember
                        If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) AndAlso m_pMapSeriesManager.CanDrawPages(pMapFrame) Then
                            pFrames.Add(pMapFrame)
                        End If
                    End If
                Next i
            End If
            pElement = pGraphicsContainer.Next
        Loop

        GetMapSeriesFrames = pFrames
    End Function

    ''' <summary>
    ''' Evaluates the stored label expression for one page feature against m_pIndexLayerTable, with
    ''' the page number supplied under the PAGE_NUMBER key. An expression that fails verification
    ''' yields an empty string, and DrawPage treats that as no label for the page. The expression is
    ''' verified again for every page.
    ''' </summary>
    Private Function GetLabelText(ByRef pFeature As IFeature, ByRef PageNumber As Integer) As String
        Dim bValid As Boolean
        Dim pValues As New Collection
        pValues.Add(PageNumber, "PAGE_NUMBER")
        Dim pRow As IRow
        Dim sExpression As String = m_sLabelText
        Dim sLabel As String = m_sLabelText

        pRow = pFeature
        bValid = m_pExpressionBuilder.VerifyExpression(m_pIndexLayerTable, sExpression)
        If bValid Then
            GetLabelText = m_pExpressionBuilder.MakeLabel(m_pIndexLayerTable, pRow, sLabel, pValues)
        Else
            GetLabelText = ""
        End If
    End Function

#End Region

    Public ReadOnly Property ParentMapSeriesFrame() As ESRI.ArcGIS.Carto.IMapFrame
        Get
            ' Both guards raise outside any Try, so the caller receives the error. After a passing
            ' SetKeyFrame, the frame returned is the one CheckKeyMapProperties found.
            If m_bKeyFrameSet = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.ParentMapSeriesFrame", "MapFrame has not been set.")
            End If

            If m_bCanDrawKey = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.ParentMapSeriesFrame", "Frame properties have not been set.")
            End If

            ParentMapSeriesFrame = m_pMapSeriesFrame
        End Get
    End Property

    Public ReadOnly Property AutoRefresh() As Boolean
        Get

            ' Returns the AutoRefresh setting loaded by SetKeyFrame, under the same two guards as
            ' ParentMapSeriesFrame, which also reach the caller unhandled.
            If m_bKeyFrameSet = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.AutoRefresh", "MapFrame has not been set.")
            End If

            If m_bCanDrawKey = False Then
                Err.Raise(vbObjectError + 513, "FENDEVEXSeriesKeyManager.AutoRefresh", "Frame properties have not been set.")
            End If

            AutoRefresh = m_bAutoRefresh
        End Get
    End Property

End Class
