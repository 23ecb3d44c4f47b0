' Stand-in for ArcObjects' Framework library (ESRI.ArcGIS.Framework), which is ArcMap itself: the
' running application, its status bar, commands and the property page interfaces.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document() As IDocument
        ReadOnly Property StatusBar() As IStatusBar
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars() As ICommandBars
    End Interface

    Public Interface ICommandBars
        Function Find(ByVal identifier As Object, ByVal noRecurse As Boolean, ByVal noCreate As Boolean) As ICommandItem
    End Interface

    Public Interface ICommandItem
        Sub Execute()
    End Interface

    Public Interface IAnimationProgressor
        Sub Show()
        Sub Play(ByVal startFrame As Integer, ByVal endFrame As Integer, ByVal repeat As Integer)
        Sub [Stop]()
        Sub Hide()
    End Interface

    Public Interface IStatusBar
        Property Message(ByVal pane As Integer) As String
        ReadOnly Property ProgressAnimation() As IAnimationProgressor
    End Interface

    Public Interface IComPropertyPageSite
        Sub PageChanged()
    End Interface

    Public Interface IComPropertyPage
        Function Activate() As Integer
        Function Applies(ByVal objects As ISet) As Boolean
        Sub Apply()
        Sub Cancel()
        Sub Deactivate()
        ReadOnly Property Height() As Integer
        ReadOnly Property HelpContextID(ByVal controlID As Integer) As Integer
        ReadOnly Property HelpFile() As String
        Sub Hide()
        ReadOnly Property IsPageDirty() As Boolean
        WriteOnly Property PageSite() As IComPropertyPageSite
        Property Priority() As Integer
        Sub SetObjects(ByVal objects As ISet)
        Sub Show()
        Property Title() As String
        ReadOnly Property Width() As Integer
    End Interface

    ''' <summary>The commands of a document, found by the ProgId that a UID names.</summary>
    Public Class CommandBars
        Implements ICommandBars

        ''' <summary>A new command item whose ProgId is the UID's value, or Nothing where there is none.</summary>
        Public Function Find(ByVal identifier As Object, ByVal noRecurse As Boolean, ByVal noCreate As Boolean) As ICommandItem Implements ICommandBars.Find
            Try
                Return TryCast(CreateObject(CType(identifier, IUID).Value), ICommandItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>The status bar keeps the last message of each pane; there is no animation to show.</summary>
    Public Class StatusBar
        Implements IStatusBar, IAnimationProgressor

        Private ReadOnly m_Messages As New Dictionary(Of Integer, String)

        Public Property Message(ByVal pane As Integer) As String Implements IStatusBar.Message
            Get
                Dim sMessage As String = ""
                m_Messages.TryGetValue(pane, sMessage)
                Return sMessage
            End Get
            Set(ByVal Value As String)
                m_Messages(pane) = Value
            End Set
        End Property

        Public ReadOnly Property ProgressAnimation() As IAnimationProgressor Implements IStatusBar.ProgressAnimation
            Get
                Return Me
            End Get
        End Property

        Public Sub Show() Implements IAnimationProgressor.Show
        End Sub

        Public Sub Play(ByVal startFrame As Integer, ByVal endFrame As Integer, ByVal repeat As Integer) Implements IAnimationProgressor.Play
        End Sub

        Public Sub [Stop]() Implements IAnimationProgressor.Stop
        End Sub

        Public Sub Hide() Implements IAnimationProgressor.Hide
        End Sub
    End Class

    ''' <summary>
    ''' Every AppRef is the one running application: its document is the one that the host set
    ''' running, and its status bar is shared.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("esriFramework.AppRef")>
    Public Class AppRef
        Implements IApplication

        Private Shared ReadOnly s_StatusBar As New StatusBar

        Public Shared Property RunningDocument() As IDocument

        Public ReadOnly Property Document() As IDocument Implements IApplication.Document
            Get
                Return RunningDocument
            End Get
        End Property

        Public ReadOnly Property StatusBar() As IStatusBar Implements IApplication.StatusBar
            Get
                Return s_StatusBar
            End Get
        End Property
    End Class

End Namespace
