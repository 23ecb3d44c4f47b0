' Stand-in for the maker's Refresh Layout command (FENDEVEXLayoutsCmds), which can't be had: it
' redraws the key maps of the running document's page layout.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework

Namespace FENDEVEXLayoutsCmds

    <System.Runtime.InteropServices.ProgId("FENDEVEXLayoutsCmds.RefreshLayout")>
    Public Class RefreshLayout
        Implements ICommandItem

        ''' <summary>
        ''' Binds each map frame with key settings to a key manager and redraws its key map where it
        ''' can be drawn and refreshes itself; then refreshes the active view.
        ''' </summary>
        Public Sub Execute() Implements ICommandItem.Execute
            Dim pApp As IApplication = New AppRef
            Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
            Dim pContainer As IGraphicsContainer = CType(pMxDoc.PageLayout, IGraphicsContainer)
            ' The frames are gathered first, since the key manager walks the same layout.
            Dim pFrames As New List(Of IMapFrame)
            pContainer.Reset()
            Dim pElement As IElement = pContainer.Next
            Do Until pElement Is Nothing
                If TypeOf pElement Is IMapFrame Then pFrames.Add(CType(pElement, IMapFrame))
                pElement = pContainer.Next
            Loop

            For Each pFrame As IMapFrame In pFrames
                Dim pKeyManager As Object = CreateObject("FENDEVEXSeriesKeyFrame.FENDEVEXSeriesKeyManager")
                If pKeyManager.IsSeriesKeyFrame(pFrame) Then
                    pKeyManager.SetKeyFrame(pFrame)
                    If pKeyManager.CanDrawKeyMap(pFrame) AndAlso pKeyManager.AutoRefresh Then pKeyManager.RefreshMap()
                End If
            Next
            pMxDoc.ActiveView.Refresh()
        End Sub

    End Class

End Namespace
