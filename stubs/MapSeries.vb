' Stand-in for the maker's map series component (FENDEVEXMapSeries), which can't be had. A map
' frame is a map series frame when its SelriNexProperties set holds a "MapSeriesProperties" set;
' that set's "IndexLayerName" names a feature layer of the frame's map whose features are the pages.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace FENDEVEXMapSeries

    Public Class FENDEVEXMapSeriesManager

        Private m_pIndexLayer As IFeatureLayer

        Public Function IsMapSeriesFrame(ByVal MapFrame As IMapFrame) As Boolean
            Return MapSeriesProperties(MapFrame) IsNot Nothing
        End Function

        ''' <summary>Whether the frame's index layer is there and has features.</summary>
        Public Function CanDrawPages(ByVal MapFrame As IMapFrame) As Boolean
            Dim pLayer As IFeatureLayer = FindIndexLayer(MapFrame)
            Return pLayer IsNot Nothing AndAlso pLayer.FeatureClass.Features.Count > 0
        End Function

        Public Sub SetMapFrame(ByVal MapFrame As IMapFrame)
            m_pIndexLayer = FindIndexLayer(MapFrame)
        End Sub

        Public Sub Reset()
            m_pIndexLayer = Nothing
        End Sub

        Public ReadOnly Property IndexLayer() As IFeatureLayer
            Get
                Return m_pIndexLayer
            End Get
        End Property

        Public ReadOnly Property PageCount() As Integer
            Get
                Return m_pIndexLayer.FeatureClass.Features.Count
            End Get
        End Property

        ''' <summary>Page i (1-based) is the i-th feature of the index layer.</summary>
        Public Function GetPageFeature(ByVal PageNumber As Integer) As IFeature
            Return m_pIndexLayer.FeatureClass.Features(PageNumber - 1)
        End Function

        Private Shared Function FindIndexLayer(ByVal MapFrame As IMapFrame) As IFeatureLayer
            Dim pProperties As IPropertySet = MapSeriesProperties(MapFrame)
            If pProperties Is Nothing Then Return Nothing
            Dim sName As String = CStr(pProperties.GetProperty("IndexLayerName"))
            For i As Integer = 0 To MapFrame.Map.LayerCount - 1
                Dim pLayer As IFeatureLayer = TryCast(MapFrame.Map.Layer(i), IFeatureLayer)
                If pLayer IsNot Nothing AndAlso pLayer.Name = sName Then Return pLayer
            Next
            Return Nothing
        End Function

        ''' <summary>The frame's map series settings, or Nothing where it has none.</summary>
        Private Shared Function MapSeriesProperties(ByVal MapFrame As IMapFrame) As IPropertySet
            Try
                Dim pCustom As IPropertySet = CType(CType(MapFrame, IElementProperties).CustomProperty, IPropertySet)
                Return TryCast(CType(pCustom.GetProperty("SelriNexProperties"), IPropertySet).GetProperty("MapSeriesProperties"), IPropertySet)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
