' Stand-in for ArcObjects' Carto library (ESRI.ArcGIS.Carto), which comes with ArcMap: layout
' elements, map frames, maps and their graphics, and feature layers. Nothing is rendered.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface IElement
        Property Geometry() As IGeometry
    End Interface

    Public Interface IElementProperties
        Property CustomProperty() As Object
        Property Name() As String
    End Interface

    Public Interface IFrameElement
    End Interface

    Public Interface IMapFrame
        ReadOnly Property Map() As IMap
    End Interface

    Public Interface ITextElement
        Property Symbol() As ITextSymbol
        Property Text() As String
        Property ScaleText() As Boolean
    End Interface

    Public Interface IEnumElement
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Interface IGroupElement
        ReadOnly Property ElementCount() As Integer
        ReadOnly Property Element(ByVal Index As Integer) As IElement
    End Interface

    Public Interface IGraphicsContainer
        Sub Reset()
        Function [Next]() As IElement
        Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer)
        Sub DeleteElement(ByVal Element As IElement)
        ''' <summary>
        ''' This stub matches only a map frame whose map is the very object given. ArcObjects also
        ''' finds frames that hold other kinds of object.
        ''' </summary>
        Function FindFrame(ByVal frameObject As Object) As IFrameElement
    End Interface

    Public Interface IGraphicsContainerSelect
        Sub UnselectAllElements()
    End Interface

    Public Interface IActiveView
        ReadOnly Property ScreenDisplay() As IDisplay
        Sub Refresh()
    End Interface

    Public Interface IPageLayout
    End Interface

    Public Interface IMap
        Property Name() As String
        Property SpatialReference() As ISpatialReference
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As Object
    End Interface

    Public Interface IMaps
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(ByVal Index As Integer) As IMap
    End Interface

    Public Interface IFeatureLayer
        Property Name() As String
        Property FeatureClass() As IFeatureClass
    End Interface

    ''' <summary>What every layout element shares: its geometry, custom property and name.</summary>
    Public MustInherit Class Element
        Implements IElement, IElementProperties

        Public Property Geometry() As IGeometry Implements IElement.Geometry
        Public Property CustomProperty() As Object Implements IElementProperties.CustomProperty
        Public Property Name() As String = "" Implements IElementProperties.Name
    End Class

    Public Class MapFrame
        Inherits Element
        Implements IMapFrame, IFrameElement

        Public Sub New(ByVal Map As IMap)
            Me.Map = Map
        End Sub

        ''' <summary>
        ''' The map is fixed when the frame is constructed here, whereas IMapFrame.Map in ArcObjects
        ''' can also be set.
        ''' </summary>
        Public ReadOnly Property Map() As IMap Implements IMapFrame.Map
    End Class

    Public Class TextElementClass
        Inherits Element
        Implements ITextElement

        ''' <summary>
        ''' A new text element has no symbol here until one is set, unlike ArcObjects, which gives a
        ''' new text element a default text symbol.
        ''' </summary>
        Public Property Symbol() As ITextSymbol Implements ITextElement.Symbol
        Public Property Text() As String = "" Implements ITextElement.Text
        Public Property ScaleText() As Boolean = True Implements ITextElement.ScaleText
    End Class

    ''' <summary>Elements in the order added; Next gives Nothing after the last.</summary>
    Public MustInherit Class GraphicsContainer
        Implements IGraphicsContainer

        Private ReadOnly m_Elements As New List(Of IElement)
        Private m_Position As Integer

        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_Position = 0
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If m_Position >= m_Elements.Count Then Return Nothing
            m_Position += 1
            Return m_Elements(m_Position - 1)
        End Function

        Public Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer) Implements IGraphicsContainer.AddElement
            m_Elements.Add(Element)
        End Sub

        Public Sub DeleteElement(ByVal Element As IElement) Implements IGraphicsContainer.DeleteElement
            m_Elements.Remove(Element)
        End Sub

        ''' <summary>The map frame that shows the given map, or Nothing.</summary>
        Public Function FindFrame(ByVal frameObject As Object) As IFrameElement Implements IGraphicsContainer.FindFrame
            For Each pElement As IElement In m_Elements
                If TypeOf pElement Is IMapFrame AndAlso CType(pElement, IMapFrame).Map Is frameObject Then Return CType(pElement, IFrameElement)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>A map: its layers, and the graphics drawn on it.</summary>
    Public Class Map
        Inherits GraphicsContainer
        Implements IMap, IGraphicsContainerSelect

        Private ReadOnly m_Layers As New List(Of Object)

        Public Property Name() As String = "" Implements IMap.Name
        Public Property SpatialReference() As ISpatialReference Implements IMap.SpatialReference

        Public Sub AddLayer(ByVal Layer As Object)
            m_Layers.Add(Layer)
        End Sub

        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return m_Layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal Index As Integer) As Object Implements IMap.Layer
            Get
                Return m_Layers(Index)
            End Get
        End Property

        ''' <summary>Nothing in this stand-in selects graphics, so there is nothing to unselect.</summary>
        Public Sub UnselectAllElements() Implements IGraphicsContainerSelect.UnselectAllElements
        End Sub
    End Class

    ''' <summary>The page layout: the elements on the page, and the view that shows them.</summary>
    Public Class PageLayout
        Inherits GraphicsContainer
        Implements IPageLayout, IActiveView

        ''' <summary>The renderer is not rebuilt: there is no screen display.</summary>
        Public ReadOnly Property ScreenDisplay() As IDisplay Implements IActiveView.ScreenDisplay
            Get
                ' Any caller that draws on the view gets Nothing here, unlike ArcMap, which gives
                ' the layout's screen display.
                Return Nothing
            End Get
        End Property

        ''' <summary>The renderer is not rebuilt: there is nothing to redraw.</summary>
        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub
    End Class

    Public Class Maps
        Implements IMaps

        Private ReadOnly m_Maps As New List(Of IMap)

        Public Sub Add(ByVal Map As IMap)
            m_Maps.Add(Map)
        End Sub

        Public ReadOnly Property Count() As Integer Implements IMaps.Count
            Get
                Return m_Maps.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal Index As Integer) As IMap Implements IMaps.Item
            Get
                Return m_Maps(Index)
            End Get
        End Property
    End Class

    Public Class FeatureLayer
        Implements IFeatureLayer

        Public Property Name() As String = "" Implements IFeatureLayer.Name
        Public Property FeatureClass() As IFeatureClass Implements IFeatureLayer.FeatureClass
    End Class

End Namespace
