' STAND-IN for the commercial report engine DataDynamics.ActiveReports, which no registry serves.
' Not the real package: written from RptTY2521_Out's and mFrmRptPrint's calls alone. It reads the
' plain XML layout (.rpx) embedded in the report's assembly, runs DataInitialize once and FetchData
' until EOF, binds each record's fields to the controls, starts a page and a group when the group
' header's field changes, sums the group footer's fields, runs the Format events before a section
' is laid out and lays the document out as pages of text lines (10 columns and 5 lines an inch).
Imports System.Drawing
Imports System.Globalization
Imports System.Xml.Linq

Namespace DataDynamics.ActiveReports

    ''' <summary>
    ''' Run raises DataInitialize, then FetchData until EOF, and puts each bound and formatted
    ''' section into the current page's list of placed items. When a section would push the page
    ''' past PageLines, it closes the page with the footer and opens a new one with the header.
    ''' subRender then fills in the page-number boxes, which can only be done once the page count is
    ''' known, and turns each page's items into text lines. Each Run starts a new Document.
    ''' </summary>
    Public Enum SummaryRunning
        None
        Group
        All
    End Enum

    Public Enum SummaryType
        None
        SubTotal
        PageCount
    End Enum

    '*** 部品 ***
    Public Class ARControl
        Public Name As String = ""
        Public Left As Single
        Public Top As Single
        Public Width As Single = 1
        Public Visible As Boolean = True
        Public DataField As String = ""
        Public Alignment As String = "Left"
        Public Text As String = ""
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
        Public SummaryRunning As SummaryRunning = SummaryRunning.None
        Public SummaryType As SummaryType = SummaryType.None
        Public OutputFormat As String = "#,##0"
    End Class

    Public Class Line
        Inherits ARControl
    End Class

    Public Class ControlCollection
        Private mlst As New List(Of ARControl)

        Public Sub Add(ByVal ctl As ARControl)
            mlst.Add(ctl)
        End Sub

        Default Public ReadOnly Property Item(ByVal intIndex As Integer) As ARControl
            Get
                Return mlst(intIndex)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal strName As String) As ARControl
            Get
                Return mlst.First(Function(c) String.Equals(c.Name, strName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mlst.Count
            End Get
        End Property

        Friend ReadOnly Property All As List(Of ARControl)
            Get
                Return mlst
            End Get
        End Property
    End Class

    '*** セクション ***
    Public Class Section
        Public Name As String = ""
        Public Height As Single
        Public BackColor As Color = Color.White
        Public Visible As Boolean = True
        Public ReadOnly Controls As New ControlCollection
        Friend mlstBookmark As New List(Of String)

        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub AddBookmark(ByVal strText As String)
            mlstBookmark.Add(strText)
        End Sub

        Friend Sub RaiseFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
        Public DataField As String = ""
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class SectionCollection
        Private mlst As New List(Of Section)

        Public Sub Add(ByVal sec As Section)
            mlst.Add(sec)
        End Sub

        Public ReadOnly Property Item(ByVal strName As String) As Section
            Get
                Return mlst.FirstOrDefault(Function(s) s.Name = strName)
            End Get
        End Property

        Friend Function OfKind(Of T As Section)() As T
            Return mlst.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

    '*** フィールド ***
    Public Class Field
        Public Name As String = ""
        Public Value As Object
    End Class

    Public Class FieldCollection
        Private mdic As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal strName As String)
            mdic(strName) = New Field With {.Name = strName}
        End Sub

        Public ReadOnly Property Item(ByVal strName As String) As Field
            Get
                Return mdic(strName)
            End Get
        End Property

        Friend Function Has(ByVal strName As String) As Boolean
            Return strName <> "" AndAlso mdic.ContainsKey(strName)
        End Function
    End Class

    Public Class FetchEventArgs
        Inherits EventArgs
        Public EOF As Boolean = True
    End Class

    '*** レポート ***
    Public Class ActiveReport
        Public ReadOnly Sections As New SectionCollection
        Public ReadOnly Fields As New FieldCollection
        Public Document As New Document.Document
        ''' <summary>1ページの行数</summary>
        Public PageLines As Integer = 60

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Private mlstBand As New List(Of List(Of Object()))
        Private mintLines As Integer

        '*************************************
        'レイアウト読込（埋め込みリソースの XML）
        '*************************************
        Protected Sub LoadLayout(ByVal typ As Type, ByVal strResource As String)
            Dim xdoc As XDocument
            Using st As IO.Stream = typ.Assembly.GetManifestResourceStream(strResource)
                If st Is Nothing Then Throw New ArgumentException("layout not found: " & strResource)
                xdoc = XDocument.Load(st)
            End Using
            If xdoc.Root.Attribute("PageLines") IsNot Nothing Then PageLines = CInt(xdoc.Root.Attribute("PageLines").Value)
            For Each xSec As XElement In xdoc.Root.Elements("Section")
                Dim sec As Section
                Select Case xSec.Attribute("Type").Value
                    Case "PageHeader" : sec = New PageHeader
                    Case "GroupHeader" : sec = New GroupHeader With {.DataField = FncAttr(xSec, "DataField", "")}
                    Case "Detail" : sec = New Detail
                    Case "GroupFooter" : sec = New GroupFooter
                    Case Else : sec = New PageFooter
                End Select
                sec.Name = xSec.Attribute("Name").Value
                sec.Height = CSng(Val(FncAttr(xSec, "Height", "0")))
                For Each xCtl As XElement In xSec.Elements("Control")
                    Dim ctl As ARControl
                    Select Case xCtl.Attribute("Type").Value
                        Case "TextBox"
                            Dim txt As New TextBox
                            txt.SummaryType = [Enum].Parse(GetType(SummaryType), FncAttr(xCtl, "SummaryType", "None"))
                            txt.SummaryRunning = [Enum].Parse(GetType(SummaryRunning), FncAttr(xCtl, "SummaryRunning", "None"))
                            txt.OutputFormat = FncAttr(xCtl, "OutputFormat", "#,##0")
                            ctl = txt
                        Case "Line" : ctl = New Line
                        Case Else : ctl = New Label
                    End Select
                    ctl.Name = xCtl.Attribute("Name").Value
                    ctl.Left = CSng(Val(FncAttr(xCtl, "Left", "0")))
                    ctl.Top = CSng(Val(FncAttr(xCtl, "Top", "0")))
                    ctl.Width = CSng(Val(FncAttr(xCtl, "Width", "1")))
                    ctl.Visible = FncAttr(xCtl, "Visible", "True") = "True"
                    ctl.DataField = FncAttr(xCtl, "DataField", "")
                    ctl.Alignment = FncAttr(xCtl, "Align", "Left")
                    ctl.Text = FncAttr(xCtl, "Text", "")
                    sec.Controls.Add(ctl)
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Function FncAttr(ByVal x As XElement, ByVal strName As String, ByVal strDefault As String) As String
            Return If(x.Attribute(strName) Is Nothing, strDefault, x.Attribute(strName).Value)
        End Function

        '*************************************
        '実行：レコードを読み、ページに割り付ける
        '*************************************
        Public Sub Run()
            Dim secPH As PageHeader = Sections.OfKind(Of PageHeader)()
            ' Only the first section of each kind is used, so this stub handles one level of
            ' grouping, whereas ActiveReports lets group sections nest.
            Dim secGH As GroupHeader = Sections.OfKind(Of GroupHeader)()
            Dim secDT As Detail = Sections.OfKind(Of Detail)()
            Dim secGF As GroupFooter = Sections.OfKind(Of GroupFooter)()
            Dim secPF As PageFooter = Sections.OfKind(Of PageFooter)()
            Dim lstRec As New List(Of Dictionary(Of String, Object))
            Dim objKey As Object = Nothing
            Dim blnFirst As Boolean = True

            Document = New Document.Document
            mlstBand.Clear()
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                Dim args As New FetchEventArgs
                RaiseEvent FetchData(Me, args)
                If args.EOF Then Exit Do
                Dim objNow As Object = If(secGH IsNot Nothing AndAlso Fields.Has(secGH.DataField), Fields.Item(secGH.DataField).Value, Nothing)
                If blnFirst OrElse Not Object.Equals(objNow, objKey) Then
                    If Not blnFirst Then subBand(secGF, lstRec, secPH, secPF)
                    ' Here every change of the group field starts a new page. In ActiveReports a
                    ' group starts a new page only when the section's NewPage property asks for
                    ' it.
                    subNewPage(secPH, secPF, Not blnFirst)
                    subBand(secGH, lstRec, secPH, secPF)
                    lstRec.Clear()
                    objKey = objNow
                    blnFirst = False
                End If
                lstRec.Add(New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
                For Each ctl As ARControl In If(secGF Is Nothing, New List(Of ARControl), secGF.Controls.All)
                    If Fields.Has(ctl.DataField) Then lstRec(lstRec.Count - 1)(ctl.DataField) = Fields.Item(ctl.DataField).Value
                Next
                subBand(secDT, lstRec, secPH, secPF)
            Loop
            If blnFirst Then
                subNewPage(secPH, secPF, False)
            Else
                subBand(secGF, lstRec, secPH, secPF)
            End If
            subBand(secPF, lstRec, Nothing, Nothing)
            subRender()
        End Sub

        Private Sub subNewPage(ByVal secPH As Section, ByVal secPF As Section, ByVal blnCloseLast As Boolean)
            If blnCloseLast Then subBand(secPF, Nothing, Nothing, Nothing)
            mlstBand.Add(New List(Of Object()))
            mintLines = 0
            subBand(secPH, Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>セクションを束縛・Format し、今のページに置く（あふれたら改ページ）</summary>
        Private Sub subBand(ByVal sec As Section, ByVal lstRec As List(Of Dictionary(Of String, Object)), ByVal secPH As Section, ByVal secPF As Section)
            If sec Is Nothing Then Exit Sub
            For Each ctl As ARControl In sec.Controls.All
                Dim txt As TextBox = TryCast(ctl, TextBox)
                If txt IsNot Nothing AndAlso txt.SummaryType = SummaryType.SubTotal AndAlso lstRec IsNot Nothing Then
                    Dim decSum As Decimal = 0
                    For Each dic As Dictionary(Of String, Object) In lstRec
                        If dic.ContainsKey(ctl.DataField) Then decSum += Decimal.Parse(CStr(dic(ctl.DataField)), NumberStyles.Any, CultureInfo.InvariantCulture)
                    Next
                    ctl.Text = Microsoft.VisualBasic.Format(decSum, txt.OutputFormat)
                ElseIf (txt Is Nothing OrElse txt.SummaryType = SummaryType.None) AndAlso Fields.Has(ctl.DataField) Then
                    ctl.Text = CStr(If(Fields.Item(ctl.DataField).Value, ""))
                End If
            Next
            sec.mlstBookmark.Clear()
            sec.RaiseFormat()
            If Not sec.Visible Then Exit Sub

            Dim intRows As Integer = Math.Max(CInt(Math.Round(sec.Height * 5)), 0)
            Dim lstItem As New List(Of Object())
            For Each ctl As ARControl In sec.Controls.All
                If Not ctl.Visible Then Continue For
                Dim intRow As Integer = CInt(Math.Round(ctl.Top * 5))
                Dim txt As TextBox = TryCast(ctl, TextBox)
                Dim strText As String = If(TypeOf ctl Is Line, New String("-"c, CInt(ctl.Width * 10)), ctl.Text)
                Dim intPage As Integer = If(txt IsNot Nothing AndAlso txt.SummaryType = SummaryType.PageCount, If(txt.SummaryRunning = SummaryRunning.All, 1, 2), 0)
                lstItem.Add(New Object() {intRow, CInt(Math.Round(ctl.Left * 10)), CInt(Math.Round(ctl.Width * 10)), ctl.Alignment, strText, intPage})
                intRows = Math.Max(intRows, intRow + 1)
            Next
            If secPH IsNot Nothing AndAlso mintLines + intRows > PageLines Then
                subNewPage(secPH, secPF, True)
            End If
            For Each obj As Object() In lstItem
                obj(0) = CInt(obj(0)) + mintLines
            Next
            For Each strMark As String In sec.mlstBookmark
                Document.Bookmarks.Add(strMark)
            Next
            mlstBand(mlstBand.Count - 1).AddRange(lstItem)
            mintLines += intRows
        End Sub

        ''' <summary>ページ番号・総ページ数を入れて文字に割り付ける</summary>
        Private Sub subRender()
            For intP As Integer = 0 To mlstBand.Count - 1
                Dim lstRow As New List(Of List(Of String))
                For Each obj As Object() In mlstBand(intP)
                    Dim strText As String = CStr(obj(4))
                    If CInt(obj(5)) = 1 Then strText = CStr(intP + 1)
                    If CInt(obj(5)) = 2 Then strText = CStr(mlstBand.Count)
                    While lstRow.Count <= CInt(obj(0))
                        lstRow.Add(New List(Of String))
                    End While
                    subPut(lstRow(CInt(obj(0))), CInt(obj(1)), CInt(obj(2)), CStr(obj(3)), strText)
                Next
                Dim pg As New Document.Page
                For Each lst As List(Of String) In lstRow
                    pg.Lines.Add(String.Concat(lst.Where(Function(s) s IsNot Nothing)).TrimEnd())
                Next
                Document.Pages.Add(pg)
            Next
        End Sub

        ''' <summary>全角は２桁として幅に収め、揃えて置く</summary>
        Private Shared Sub subPut(ByVal lst As List(Of String), ByVal intCol As Integer, ByVal intWidth As Integer, ByVal strAlign As String, ByVal strText As String)
            Dim lstCh As New List(Of String)
            For Each ch As Char In strText
                Dim intW As Integer = Global.DataDynamics.ActiveReports.Document.Document.FncWidth(ch)
                If lstCh.Count + intW > intWidth Then Exit For
                lstCh.Add(ch)
                If intW = 2 Then lstCh.Add(Nothing)
            Next
            Dim intPad As Integer = intWidth - lstCh.Count
            Dim intStart As Integer = intCol + If(strAlign = "Right", intPad, If(strAlign = "Center", intPad \ 2, 0))
            While lst.Count < intStart + lstCh.Count
                lst.Add(" ")
            End While
            For intI As Integer = 0 To lstCh.Count - 1
                lst(intStart + intI) = lstCh(intI)
            Next
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Document

    Public Class Page
        Public ReadOnly Lines As New List(Of String)
    End Class

    ''' <summary>出来上がった帳票：テキスト行のページ</summary>
    Public Class Document
        Public ReadOnly Pages As New List(Of Page)
        Public ReadOnly Bookmarks As New List(Of String)

        ''' <summary>表示幅（全角 2、半角 1）</summary>
        Public Shared Function FncWidth(ByVal ch As Char) As Integer
            Return If(AscW(ch) > &HFF AndAlso Not (AscW(ch) >= &HFF61 AndAlso AscW(ch) <= &HFF9F), 2, 1)
        End Function

        ''' <summary>
        ''' STAND-IN printer: no printer is reached. The pages are appended, as text, to
        ''' TY2521_printer/&lt;printer&gt;.txt under the system's temporary folder.
        ''' </summary>
        Public Sub Print(ByVal strPrinter As String)
            Dim strDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "TY2521_printer")
            Dim strFile As String = IO.Path.Combine(strDir, If(strPrinter = "", "default", strPrinter) & ".txt")
            IO.Directory.CreateDirectory(strDir)
            For Each pg As Page In Pages
                IO.File.AppendAllText(strFile, String.Join(vbLf, pg.Lines) & vbLf & vbFormFeed, New System.Text.UTF8Encoding(False))
            Next
        End Sub
    End Class
End Namespace
