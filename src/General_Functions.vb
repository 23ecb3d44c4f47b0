Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports stdole
Module General_Functions

#Region "API Calls"

    'API call to GetDeviceCaps()
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Integer, ByVal nIndex As Integer) As Integer

#End Region

    Public Sub UpdateStatusBar(ByVal sMessage As String, Optional ByVal AnimationOnly As Boolean = False, Optional ByVal ClearStatusBar As Boolean = False)
        ' Any failure, such as the application not being reachable, is ignored, so status updates
        ' never stop the caller.
        On Error Resume Next
        'This allows updating of the ArcMap Status Bar. If AnimationOnly is set to True
        'then NO message will be sent to the status bar. It simply starts the animation. If
        'ClearStatusBar is set to True, the status bar will be cleared and the animation
        'stopped.

        Dim vObject As Object
        Dim pApp As IApplication

        ' The AppRef ProgID gives the running ArcMap application rather than starting a new one.
        vObject = CreateObject("esriFramework.AppRef")
        pApp = vObject

        If ClearStatusBar = True Then
            pApp.StatusBar.Message(0) = ""
            pApp.StatusBar.ProgressAnimation.Stop()
            pApp.StatusBar.ProgressAnimation.Hide()
        ElseIf AnimationOnly = True Then
            pApp.StatusBar.ProgressAnimation.Show()
            pApp.StatusBar.ProgressAnimation.Play(0, -1, -1)
        Else
            pApp.StatusBar.Message(0) = sMessage
        End If

        ' Pumps pending messages so the status bar repaints before the caller goes on with long
        ' work.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Public Function ImageFromSymbol(ByVal symbol As ISymbol, ByVal width As Integer, ByVal height As Integer) As Image

        Dim hDC As IntPtr
        Dim iMargin As Integer

        Dim oBMP As New System.Drawing.Bitmap(width, height)

        Dim oGRH As Graphics = Graphics.FromImage(oBMP)
        hDC = oGRH.GetHdc

        Dim pSymShape As IGeometry
        pSymShape = Nothing

        Try
            iMargin = 0
            If hDC <> 0 Then
                Dim pEnvelope As IEnvelope = New Envelope

                ' Query if the Symbol is a line or a marker symbol and create the appropriate shape
                If TypeOf symbol Is IMarkerSymbol Then
                    ' The margin is always 0. A marker gets the whole image, e.g. (0,0)-(40,20)
                    ' for a 40 x 20 image, so it sits at the centre.
                    pEnvelope.PutCoords(iMargin, iMargin, width - iMargin, height - iMargin)
                ElseIf TypeOf symbol Is ITextSymbol Then
                    pEnvelope.PutCoords(iMargin, (height - iMargin) / 2, width - iMargin, height - iMargin)
                ElseIf TypeOf symbol Is ILineSymbol Or TypeOf symbol Is ITextSymbol Then
                    pEnvelope.PutCoords(iMargin, (height - iMargin) / 2, width - iMargin, height - iMargin)
                Else
                    ' Any other symbol, such as a fill, gets the whole image, e.g. (0,0)-(40,20).
                    pEnvelope.PutCoords(iMargin, iMargin, width - iMargin, height - iMargin)
                End If

                ' Create the ITransformation to transform from Map space to Device space
                Dim pTrans As ITransformation
                pTrans = CreateTransFromDC(CInt(hDC), width, height)

                'need to know type of symbol so we can create a proper shape for it
                pSymShape = CreateSymShape(symbol, pEnvelope)

                If (Not pTrans Is Nothing) And (Not pSymShape Is Nothing) Then
                    ' Setup the Symbol
                    symbol.SetupDC(CInt(hDC), pTrans)
                    ' Render the symbol to the DC
                    symbol.Draw(pSymShape)
                    ' Release the Symbol
                    symbol.ResetDC()
                Else
                    ' The device context is still released below when this raises.
                    Err.Raise(vbObjectError + 7008, "basDrawSymbol.DrawToDC", "Could not create required Transformation or Geometry for this draw operation.")
                End If

            End If
        Finally
            ' The device context must be released before the Graphics is disposed and before the
            ' bitmap is returned. While it is held, the Graphics cannot draw.
            oGRH.ReleaseHdc(hDC)
            oGRH.Dispose()
        End Try

        Return oBMP

    End Function

    Public Function CreateTransFromDC(ByVal hDC As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer) As ITransformation

        'Creates a transformation from map space to the device space of the passed DC. Both
        '   are the rectangle (0,0)-(lWidth,lHeight), so the symbol is drawn at one pixel a unit.

        Const LOGPIXELSX As Integer = 88

        Dim pBoundsEnvelope As IEnvelope
        pBoundsEnvelope = New Envelope
        pBoundsEnvelope.PutCoords(0, 0, lWidth, lHeight)

        Dim DeviceRect As tagRECT
        DeviceRect.left = 0
        DeviceRect.top = 0
        DeviceRect.right = lWidth
        DeviceRect.bottom = lHeight

        Dim pDisplayTransformation As IDisplayTransformation
        pDisplayTransformation = New DisplayTransformation
        pDisplayTransformation.VisibleBounds = pBoundsEnvelope
        pDisplayTransformation.Bounds = pBoundsEnvelope
        pDisplayTransformation.DeviceFrame = DeviceRect

        CreateTransFromDC = pDisplayTransformation

        ' Where gdi32 has no GetDeviceCaps, the transformation keeps its default resolution.
        On Error Resume Next
        pDisplayTransformation.Resolution = GetDeviceCaps(hDC, LOGPIXELSX)

    End Function

    Public Function CreateSymShape(ByVal pSymbol As ESRI.ArcGIS.Display.ISymbol, ByVal pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope) As IGeometry
        Dim pGeometry As IGeometry
        pGeometry = Nothing
        ' Query if the Symbol is a line or a marker symbol and create the appropriate shape
        If TypeOf pSymbol Is ESRI.ArcGIS.Display.IMarkerSymbol Then
            Dim pEnvArea As ESRI.ArcGIS.Geometry.IArea
            pEnvArea = pEnvelope
            ' A marker is drawn once, at the centre of the envelope. With the (0,0)-(40,20)
            ' envelope that point is (20,10).
            pGeometry = pEnvArea.Centroid
        ElseIf TypeOf pSymbol Is ESRI.ArcGIS.Display.ILineSymbol Or TypeOf pSymbol Is ESRI.ArcGIS.Display.ITextSymbol Then
            Dim pLine As ESRI.ArcGIS.Geometry.IPolyline
            pLine = New ESRI.ArcGIS.Geometry.Polyline
            ' Line and text symbols run along the bottom edge of the envelope, e.g. from (0,10) to
            ' (40,10).
            pLine.FromPoint = pEnvelope.LowerLeft
            pLine.ToPoint = pEnvelope.LowerRight
            pGeometry = pLine
        Else
            ' Any other symbol, such as a fill, is drawn over the envelope itself.
            pGeometry = pEnvelope
        End If
        CreateSymShape = pGeometry
    End Function

    ''' <summary>
    ''' Key settings are nested in two levels: the frame's CustomProperty holds "SelriNexProperties",
    ''' which holds "SeriesKeyProperties". Call HasKeyProperties first, because this raises when the
    ''' nested set is absent.
    ''' </summary>
    Public Function GetKeyProperties(ByRef pMapFrame As IMapFrame) As IPropertySet

        'Checks the passed in frame for property bag properties.

        If HasKeyProperties(pMapFrame) Then
            Dim pPropSet As IPropertySet
            Dim pSelriNexPropSet As IPropertySet
            Dim pElement As IElement

            pElement = pMapFrame
            Dim pElemProps As IElementProperties
            pElemProps = pElement

            pPropSet = pElemProps.CustomProperty
            pSelriNexPropSet = pPropSet.GetProperty("SelriNexProperties")
            GetKeyProperties = pSelriNexPropSet.GetProperty("SeriesKeyProperties")
        Else
            Err.Raise(vbObjectError + 513, "SeriesKeyProperties.GetKeyProperties", "MapFrame has no key properties.")
        End If

    End Function

    Public Function HasKeyProperties(ByRef pMapFrame As IMapFrame) As Boolean

        'Determine if the passed MapFrame has key properties stored in it's property bag.

        HasKeyProperties = False

        Dim pElement As IElement
        Dim pPropSet As IPropertySet

        'QueryInterface for the IElement Interface
        pElement = pMapFrame

        'Check for SelriNexProperties property set in the MapFrame's Property Bag.
        If HasSelriNexProperties(pElement) Then

            Dim pElemProps As IElementProperties
            pElemProps = pElement
            pPropSet = pElemProps.CustomProperty

            'Check pSelriNexPropSet for our Key Props Prop Set
            Dim pKeyProps As IPropertySet
            Dim pSelriNexPropSet As IPropertySet
            pSelriNexPropSet = pPropSet.GetProperty("SelriNexProperties")
            ' From here, errors are ignored for the rest of the function. A missing key leaves
            ' pKeyProps as Nothing, so the result stays False instead of raising.
            On Error Resume Next
            pKeyProps = pSelriNexPropSet.GetProperty("SeriesKeyProperties")
            If TypeName(pKeyProps) <> "Nothing" Then
                ' The value is read again so that True is returned only when the stored value
                ' really is a property set.
                If TypeOf pSelriNexPropSet.GetProperty("SeriesKeyProperties") Is IPropertySet Then
                    HasKeyProperties = True
                End If
            End If
        End If

    End Function

    Private Function HasSelriNexProperties(ByRef pElement As IElement) As Boolean

        'Determine if the passed Element has MapSeriesLogic stored in it's property Bag.
        HasSelriNexProperties = False

        Dim pElemProps As IElementProperties
        pElemProps = pElement

        If IsNothing(pElemProps.CustomProperty()) Then
            Exit Function
        End If

        If TypeOf pElemProps.CustomProperty Is IPropertySet Then

            'Check for our SelriNexProps property set.
            Dim pPropSet As IPropertySet
            pPropSet = pElemProps.CustomProperty

            'Check the MapSeriesLogic propset for our PropSet
            Dim pSelriNexPropSet As IPropertySet
            ' Errors are ignored from here on, so a missing "SelriNexProperties" key returns False
            ' instead of raising.
            On Error Resume Next
            pSelriNexPropSet = pPropSet.GetProperty("SelriNexProperties")
            If TypeName(pSelriNexPropSet) <> "Nothing" Then
                If TypeOf pPropSet.GetProperty("SelriNexProperties") Is IPropertySet Then
                    HasSelriNexProperties = True
                End If
            End If
        End If

    End Function

    Public Function FindDataFrame(ByRef pMxDoc As IMxDocument, ByRef sDataFrameName As String) As IMapFrame

        'Locate the MapFrame by passing in the MapFrame name which is the same as the ArcMap
        '   Map name.

        Dim pGraphicsCont As IGraphicsContainer
        Dim pMapFrame As IFrameElement
        Dim pMap As IMap
        Dim pMFrame As IMapFrame

        'Get a reference to the PageLayout Graphics container
        pGraphicsCont = pMxDoc.PageLayout

        'Find the Map
        pMap = FindMap(pMxDoc, sDataFrameName)

        'Locate the map frame.
        pMapFrame = pGraphicsCont.FindFrame(pMap)

        ' This raises whenever no frame matches, including when FindMap found no map of that name.
        If pMapFrame Is Nothing Then
            Err.Raise(vbObjectError + 513, "GeneralFunctions.FindDataFrame", "DataFrame Not found.")
        End If

        pMFrame = pMapFrame
        FindDataFrame = pMFrame

    End Function

    ''' <summary>
    ''' The name must match exactly, case included, and the first matching map is used. Returns
    ''' Nothing when none matches.
    ''' </summary>
    Public Function FindMap(ByRef pDoc As IMxDocument, ByRef sFrameName As String) As IMap

        'Locate the Map by passing in the MapFrame name which is the same as the ArcMap
        '   Map name.

        Dim pMap As IMap
        Dim i As Integer

        For i = 0 To pDoc.Maps.Count - 1
            If pDoc.Maps.Item(i).Name = sFrameName Then
                'Found the Map
                pMap = pDoc.Maps.Item(i)
                Exit For
            End If
        Next i

        '2.1.2.0 if added to check for failure. 
        If Not pMap Is Nothing Then
            FindMap = pMap
        End If

    End Function

    Public Function FindLayer(ByRef sLayerName As String, ByRef pMap As IMap) As IFeatureLayer

        'Locate the sLayerName indicated. If not found return Nothing.
        Dim i As Short
        Dim pFLayer As IFeatureLayer
        Dim bFound As Boolean

        bFound = False
        FindLayer = Nothing
        ' Only layers given by pMap.Layer are searched. The match ignores case, and the first
        ' matching feature layer wins. Layers inside a group layer are not reached, because the
        ' group is not an IFeatureLayer. The Short counter limits this to 32767 layers.
        For i = 0 To pMap.LayerCount - 1
            If TypeOf pMap.Layer(i) Is IFeatureLayer Then
                pFLayer = pMap.Layer(i)
                If UCase(pFLayer.Name) = UCase(sLayerName) Then
                    bFound = True
                    FindLayer = pFLayer
                    Exit For
                End If
            End If
        Next i

        If bFound = False Then
            FindLayer = Nothing
        End If


    End Function

    'One definition of sort of the core object here. Contains default
    'settings describing what should be drawn, and where it should be drawn.
    Public Function NewKeyProperties() As IPropertySet

        'Create a new default SelriNexPropertySet for MapSeriesSelriNex
        'This is a key property collection that will store the properties that
        'can be applied to a map frame.
        Dim pKeyProps As IPropertySet
        ' Keys written here: MapSeriesSectionKey, MapSeriesTemplateKey, MapSeriesFrameName,
        ' LabelAngle, LabelAlignment, LabelText, LabelSymbol, AutoRefresh, CanDrawKey and Version
        ' (1).
        pKeyProps = New PropertySet

        'Fill the PropertySet with our default settings...
        Dim sDefaultSeriesSectionKey As String
        ' "<None>" marks a key setting that has not been chosen yet.
        sDefaultSeriesSectionKey = "<None>"

        Dim sDefaultSeriesTemplateKey As String
        sDefaultSeriesTemplateKey = "<None>"

        Dim sDefaultMapSeriesFrameName As String
        sDefaultMapSeriesFrameName = "<None>"

        Dim sAlign As String
        ' The alignment is stored as the string "Center". The symbol below is given the matching
        ' enum value separately.
        sAlign = "Center" 'esriTextHorizontalCenter

        Dim iAngle As Integer
        iAngle = 0

        Const sDefaultText As String = "Page $$PAGE_NUMBER"

        Dim pfDefaultFont As IFontDisp
        pfDefaultFont = New stdole.StdFont
        pfDefaultFont.Size = 12
        pfDefaultFont.Name = "Helvetica"

        Dim Color As IColor
        Color = New RgbColor
        Color.RGB = RGB(0, 0, 0)

        Dim pTextSymbol As ITextSymbol
        pTextSymbol = New TextSymbol
        pTextSymbol.Font = pfDefaultFont
        pTextSymbol.Color = Color
        ' Str puts a leading space before a non-negative number, so two spaces end up between the
        ' font name and the size.
        pTextSymbol.Text = pfDefaultFont.Name & " " & Str(pTextSymbol.Size)
        pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVACenter
        pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter

        Dim pSymbol As ISymbol
        pSymbol = pTextSymbol

        Const bAutoRefresh As Boolean = True

        ' New key settings start with drawing turned off.
        Const bCanDrawKey As Boolean = False

        'Set the defaults for this Key Property Set
        pKeyProps.SetProperty("MapSeriesSectionKey", sDefaultSeriesSectionKey)
        pKeyProps.SetProperty("MapSeriesTemplateKey", sDefaultSeriesTemplateKey)
        pKeyProps.SetProperty("MapSeriesFrameName", sDefaultMapSeriesFrameName)
        pKeyProps.SetProperty("LabelAngle", iAngle)
        pKeyProps.SetProperty("LabelAlignment", sAlign)
        pKeyProps.SetProperty("LabelText", sDefaultText)
        pKeyProps.SetProperty("LabelSymbol", pSymbol)
        pKeyProps.SetProperty("AutoRefresh", bAutoRefresh)
        pKeyProps.SetProperty("CanDrawKey", bCanDrawKey)
        pKeyProps.SetProperty("Version", 1)

        NewKeyProperties = pKeyProps

    End Function

    ''' <summary>
    ''' Always returns True; a failure raises instead of returning False. Any existing
    ''' SeriesKeyProperties entry is replaced.
    ''' </summary>
    Public Function SetKeyProperties(ByRef pMapFrame As IMapFrame, ByRef pProperties As IPropertySet) As Boolean

        Dim bResult As Boolean
        'Check if the passed Map Frame has a property bag.
        bResult = False


        Dim pPropSet As IPropertySet
        Dim pElement As IElement
        Dim pElemProps As IElementProperties
        Dim pSelriNex As IPropertySet


        pElement = pMapFrame
        pElemProps = pElement
        'See if the SelriNexProperties PropSet exists. If not add it and the new Key
        'Props PropSet
        If Not HasSelriNexProperties(pElement) Then
            If IsNothing(pElemProps.CustomProperty()) Then
                pPropSet = New PropertySet
                pElemProps.CustomProperty = pPropSet
            ElseIf Not TypeOf pElemProps.CustomProperty Is IPropertySet Then
                pPropSet = New PropertySet
                pElemProps.CustomProperty = pPropSet
            Else
                pPropSet = pElemProps.CustomProperty
            End If

            pSelriNex = New PropertySet
            pPropSet.SetProperty("SelriNexProperties", pSelriNex)
        Else
            'The SelriNexProperties propSet does exist. Add the passed pKeyProps pointer to that
            '   propset.
            pPropSet = pElemProps.CustomProperty

            pSelriNex = pPropSet.GetProperty("SelriNexProperties")
        End If

        ' Add the Key Property Set
        pSelriNex.SetProperty("SeriesKeyProperties", pProperties)

        bResult = True

        SetKeyProperties = bResult

    End Function

    Public Sub DeleteKeyProperties(ByRef pMapFrame As IMapFrame)

        'Find the SelriNex properties propset and the Key Properties property set and remove it.

        Dim pElement As IElement
        Dim pElemProps As IElementProperties
        Dim pPropSet As IPropertySet

        pElement = pMapFrame
        pElemProps = pElement

        ' Does nothing when no key settings exist. Only the nested key set is removed; the
        ' "SelriNexProperties" container stays on the frame.
        If HasKeyProperties(pMapFrame) Then
            'Has key Props. Delete them.
            pPropSet = pElemProps.CustomProperty
            Dim pSelriNexPropSet As IPropertySet
            pSelriNexPropSet = pPropSet.GetProperty("SelriNexProperties")
            pSelriNexPropSet.RemoveProperty("SeriesKeyProperties")
        End If

    End Sub

End Module
