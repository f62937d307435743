' STAND-IN for the report engine's on-screen viewer: not the real package. It shows the pages'
' text, one page at a time, with buttons (or PageUp / PageDown) to turn the pages.
Imports System.Drawing
Imports System.Windows.Forms

Namespace DataDynamics.ActiveReports.Viewer

    ''' <summary>
    ''' Setting Document shows the first page. ShowPage clamps any page number to the pages that
    ''' exist and does nothing while there is no document or it has no pages. The two buttons and
    ''' PageUp/PageDown all go through ShowPage.
    ''' </summary>
    Public Class Viewer
        Inherits UserControl

        Private mdoc As Document.Document
        Private mintPage As Integer
        Private mtxt As New System.Windows.Forms.TextBox
        Private mlblPage As New System.Windows.Forms.Label
        Private mbtnPrev As New Button With {.Text = "◀ 前頁"}
        Private mbtnNext As New Button With {.Text = "次頁 ▶"}

        Public Sub New()
            Dim pnl As New Panel With {.Dock = DockStyle.Top, .Height = 34}
            mbtnPrev.SetBounds(6, 4, 80, 26)
            mbtnNext.SetBounds(92, 4, 80, 26)
            mlblPage.SetBounds(184, 8, 200, 20)
            pnl.Controls.AddRange(New Control() {mbtnPrev, mbtnNext, mlblPage})
            mtxt.Multiline = True
            mtxt.ReadOnly = True
            mtxt.WordWrap = False
            mtxt.ScrollBars = ScrollBars.Both
            mtxt.Dock = DockStyle.Fill
            mtxt.Font = New Font("IPAGothic", 10)
            Me.Controls.Add(mtxt)
            Me.Controls.Add(pnl)
            AddHandler mbtnPrev.Click, Sub() ShowPage(mintPage - 1)
            AddHandler mbtnNext.Click, Sub() ShowPage(mintPage + 1)
            AddHandler mtxt.KeyDown, AddressOf subKeyDown
        End Sub

        Public Property Document As Document.Document
            Get
                Return mdoc
            End Get
            Set(ByVal value As Document.Document)
                mdoc = value
                ShowPage(0)
            End Set
        End Property

        ''' <summary>表示中のページ（0 から）</summary>
        Public ReadOnly Property CurrentPage As Integer
            Get
                Return mintPage
            End Get
        End Property

        ''' <summary>表示中の本文</summary>
        Public ReadOnly Property PageText As String
            Get
                Return mtxt.Text
            End Get
        End Property

        Public Sub ShowPage(ByVal intPage As Integer)
            If mdoc Is Nothing OrElse mdoc.Pages.Count = 0 Then Exit Sub
            mintPage = Math.Max(0, Math.Min(intPage, mdoc.Pages.Count - 1))
            mtxt.Text = String.Join(vbCrLf, mdoc.Pages(mintPage).Lines)
            mtxt.Select(0, 0)
            mlblPage.Text = (mintPage + 1) & " / " & mdoc.Pages.Count
        End Sub

        Private Sub subKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.PageDown Then ShowPage(mintPage + 1)
            If e.KeyCode = Keys.PageUp Then ShowPage(mintPage - 1)
        End Sub
    End Class
End Namespace
