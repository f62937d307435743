Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

'*************************************
'帳票出力（gintPrintType 1:画面 2:印刷 3:ＰＤＦ）
'*************************************
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Report output form. On load it runs RptTY2521_Out, then by gintPrintType either shows the
    ''' result in the viewer (1), prints it (2), or writes an A4 landscape PDF (3) to the file name
    ''' left in gobjCommDB's CSV dialog fields. The shared print sequence is advanced once per load
    ''' before the report runs. The PDF is drawn as plain text lines from each report page, using a
    ''' font resolver that reads the IPAGothic file from a fixed path.
    ''' </summary>
    Public Viewer1 As New DataDynamics.ActiveReports.Viewer.Viewer
    Public mrpt As RptTY2521_Out

    Private Const M_FONT_FILE As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"

    Public Sub New()
        Me.ClientSize = New Size(1100, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.KeyPreview = True
        Me.ShowInTaskbar = False
        Viewer1.Dock = DockStyle.Fill
        Me.Controls.Add(Viewer1)
    End Sub

    Private Sub mFrmRptPrint_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Text = gstrPGMID & " " & gHeaderTitle.Trim

        '帳票は取得後のデータで作る
        gobjCommDB.psbPrintSEQ_Up()
        mrpt = New RptTY2521_Out
        mrpt.Run()

        Select Case gintPrintType
            Case 1
                Viewer1.Document = mrpt.Document
            Case 2
                ' A non-blank gstrPrinterNm wins; Nothing or blank falls back to gstrIniプリンター.
                Dim strPrinter As String = If(gstrPrinterNm, "").Trim
                mrpt.Document.Print(If(strPrinter <> "", strPrinter, gstrIniプリンター))
            Case 3
                subPDF_Write(mrpt.Document, gobjCommDB.mstrCSV_Write_File_Name)
        End Select
        '印刷・ＰＤＦは書いたら閉じる
        If gintPrintType <> 1 Then Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview lets these keys close the form even while the viewer has focus.
        If e.KeyCode = Keys.Escape Or e.KeyCode = Keys.F1 Then Me.Close()
    End Sub

    '*************************************
    'ＰＤＦ書出（A4横、IPAゴシックの等幅）
    '*************************************
    Private Sub subPDF_Write(ByVal doc As DataDynamics.ActiveReports.Document.Document, ByVal strFile As String)
        ' GlobalFontSettings is process-wide, so the resolver is installed only on the first PDF.
        If GlobalFontSettings.FontResolver Is Nothing Then
            GlobalFontSettings.FontResolver = New clsIPAFontResolver
        End If
        Using pdf As New PdfDocument
            Dim fnt As New XFont("IPAGothic", 8)
            For Each pg As DataDynamics.ActiveReports.Document.Page In doc.Pages
                Dim pdfPage As PdfPage = pdf.AddPage()
                pdfPage.Size = PdfSharp.PageSize.A4
                pdfPage.Orientation = PdfSharp.PageOrientation.Landscape
                Using gfx As XGraphics = XGraphics.FromPdfPage(pdfPage)
                    For intI As Integer = 0 To pg.Lines.Count - 1
                        If pg.Lines(intI).Trim <> "" Then
                            gfx.DrawString(pg.Lines(intI), fnt, XBrushes.Black, 24, 24 + intI * 9, XStringFormats.TopLeft)
                        End If
                    Next
                End Using
            Next
            pdf.Save(strFile)
        End Using
    End Sub

    ''' <summary>ＰＤＦの文字は IPAゴシック（fonts-ipafont-gothic）</summary>
    Private Class clsIPAFontResolver
        Implements IFontResolver

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            ' Every family, bold or italic request maps to the same face, so all PDF text uses one
            ' style.
            Return New FontResolverInfo("IPAGothic")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            ' The font file is read on each request, and a missing file throws.
            Return System.IO.File.ReadAllBytes(M_FONT_FILE)
        End Function
    End Class
End Class
