' Test helpers: the example's document, the frames' key settings, the page's private handlers, and
' dialogs answered by the test itself.
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Helpers

    ''' <summary>The example's document with its key frame given key settings; returns the key frame.</summary>
    Public Function KeyFrame() As IMapFrame
        KeyFrame = Example.Program.BuildDocument()
        Example.Program.AddKeySettings(KeyFrame)
    End Function

    Public Function Document() As IMxDocument
        Return CType(New AppRef().Document, IMxDocument)
    End Function

    ''' <summary>The running document's map frame of that name.</summary>
    Public Function Frame(ByVal sName As String) As IMapFrame
        Dim pLayout As IGraphicsContainer = CType(Document().PageLayout, IGraphicsContainer)
        pLayout.Reset()
        Dim pElement As IElement = pLayout.Next
        Do Until CType(pElement, IElementProperties).Name = sName
            pElement = pLayout.Next
        Loop
        Return CType(pElement, IMapFrame)
    End Function

    Public Function Properties(ByVal pFrame As IMapFrame, ByVal ParamArray Path() As String) As IPropertySet
        Properties = CType(CType(pFrame, IElementProperties).CustomProperty, IPropertySet)
        For Each sName As String In Path
            Properties = CType(Properties.GetProperty(sName), IPropertySet)
        Next
    End Function

    Public Function KeySettings(ByVal pFrame As IMapFrame) As IPropertySet
        Return Properties(pFrame, "SelriNexProperties", "SeriesKeyProperties")
    End Function

    Public Function Objects(ByVal ParamArray Items() As Object) As ISet
        Dim pSet As New SetClass
        For Each pItem As Object In Items
            pSet.Add(pItem)
        Next
        Return pSet
    End Function

    ''' <summary>Calls one of the page's event handlers, as a click on its control would.</summary>
    Public Sub Handle(ByVal pPage As Object, ByVal sHandler As String)
        pPage.GetType().GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pPage, {Nothing, Nothing})
    End Sub

    ''' <summary>
    ''' Runs pWork, answering each dialog that opens meanwhile with pAnswer. Returns each dialog's
    ''' caption and text, as "caption: text".
    ''' </summary>
    Public Function Answering(ByVal pAnswer As Action(Of Form), ByVal pWork As Action) As List(Of String)
        Dim pSeen As New List(Of String)
        Dim pAnswered As New HashSet(Of Form)
        Using pTimer As New Timer With {.Interval = 50}
            AddHandler pTimer.Tick,
                Sub()
                    For Each pForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If pAnswered.Add(pForm) Then
                            pSeen.Add(pForm.Text & ": " & DialogText(pForm))
                            pAnswer(pForm)
                        End If
                    Next
                End Sub
            pTimer.Start()
            pWork()
        End Using
        Return pSeen
    End Function

    Public Function Answering(ByVal pWork As Action) As List(Of String)
        Return Answering(Sub(pForm) pForm.DialogResult = DialogResult.OK, pWork)
    End Function

    ''' <summary>Runs pWork and checks that it opened no dialog.</summary>
    Public Sub NoDialog(ByVal pWork As Action)
        Xunit.Assert.Empty(Answering(pWork))
    End Sub

    Private Function DialogText(ByVal pForm As Form) As String
        Dim pText As FieldInfo = pForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If pText IsNot Nothing Then Return CStr(pText.GetValue(pForm))
        Return String.Join(" ", pForm.Controls.OfType(Of Label)().Select(Function(pLabel) pLabel.Text))
    End Function

End Module
