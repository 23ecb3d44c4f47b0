' ArcMap's element properties window, for the start: the page with OK and Cancel.
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework

''' <summary>
''' Hosts one property page as a modal form and serves as its page site. Apply and Cancel reach the
''' page only through the two buttons, including Enter and Esc. Deactivate runs on every close.
''' </summary>
Public Class PropertySheet
    Inherits Form
    Implements IComPropertyPageSite

    Private ReadOnly m_pPage As IComPropertyPage

    ''' <summary>
    ''' The page must also be a Control, or the CType throws. Buttons sit 5 pixels below the page,
    ''' and the form adds 35 pixels for that row: a 400×300 page puts OK at (230, 305) and makes a
    ''' 400×335 form.
    ''' </summary>
    Public Sub New(ByVal pPage As IComPropertyPage)
        m_pPage = pPage
        Text = "Properties: " & pPage.Title
        ' The site is set before Activate so the page can call PageChanged from then on.
        pPage.PageSite = Me
        pPage.Activate()
        Controls.Add(CType(pPage, Control))

        Dim pOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(pPage.Width - 170, pPage.Height + 5)}
        Dim pCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(pPage.Width - 85, pPage.Height + 5)}
        ' The Click handler runs before the dialog closes, so Apply finishes first. Closing with
        ' the title bar box calls neither Apply nor Cancel.
        AddHandler pOK.Click, Sub() m_pPage.Apply()
        AddHandler pCancel.Click, Sub() m_pPage.Cancel()
        Controls.Add(pOK)
        Controls.Add(pCancel)
        AcceptButton = pOK
        CancelButton = pCancel
        ClientSize = New Size(pPage.Width, pPage.Height + 35)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        m_pPage.Deactivate()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' The page calls this through its site, and the title shows " (changed)" while IsPageDirty is
    ''' true.
    ''' </summary>
    Public Sub PageChanged() Implements IComPropertyPageSite.PageChanged
        Text = "Properties: " & m_pPage.Title & If(m_pPage.IsPageDirty, " (changed)", "")
    End Sub
End Class
