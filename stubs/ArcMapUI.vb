' Stand-in for ArcObjects' ArcMapUI library (ESRI.ArcGIS.ArcMapUI), which is ArcMap's document: its
' page layout, active view, maps and commands.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxDocument
        Property ActiveView() As IActiveView
        ReadOnly Property PageLayout() As IPageLayout
        ReadOnly Property Maps() As IMaps
    End Interface

    ''' <summary>A document with an empty page layout, which is also its active view.</summary>
    Public Class MxDocument
        Implements IMxDocument, IDocument

        Private ReadOnly m_pPageLayout As New PageLayout
        Private ReadOnly m_pCommandBars As New CommandBars

        Public Sub New()
            ActiveView = m_pPageLayout
        End Sub

        Public Property ActiveView() As IActiveView Implements IMxDocument.ActiveView

        Public ReadOnly Property PageLayout() As IPageLayout Implements IMxDocument.PageLayout
            Get
                Return m_pPageLayout
            End Get
        End Property

        ''' <summary>The maps of the map frames on the page layout.</summary>
        Public ReadOnly Property Maps() As IMaps Implements IMxDocument.Maps
            Get
                Dim pMaps As New Maps
                Dim pElement As IElement
                m_pPageLayout.Reset()
                pElement = m_pPageLayout.Next
                Do Until pElement Is Nothing
                    If TypeOf pElement Is IMapFrame Then pMaps.Add(CType(pElement, IMapFrame).Map)
                    pElement = m_pPageLayout.Next
                Loop
                Return pMaps
            End Get
        End Property

        Public ReadOnly Property CommandBars() As ICommandBars Implements IDocument.CommandBars
            Get
                Return m_pCommandBars
            End Get
        End Property
    End Class

End Namespace
