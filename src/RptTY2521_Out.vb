' Prints an ActiveReports listing of the rows of the shared table gdtbMain: one detail line per
' store and department, with ten numeric columns URKEI1 to URKEI10, grouped by store with a footer
' per group. The constructor loads the layout and binds section controls by position.
' DataInitialize then fills the header from the print-range form and global option arrays and
' registers the fields. FetchData feeds one gdtbMain row per call, and the Detail and group-footer
' Format events shade alternate lines within each group and add bookmarks. gdtbMain must hold its
' final rows before construction, and the form and globals must be filled before the report runs.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports Microsoft.VisualBasic

''' <summary>
''' Report class driven by ActiveReports events. It keeps a read cursor into gdtbMain and a
''' per-group line counter; everything else it reads comes from module-level globals.
''' </summary>
Public Class RptTY2521_Out
    Inherits ActiveReport

    ''' <summary>
    ''' Zero-based index of the next gdtbMain row that FetchData will read. Only FetchData advances
    ''' it and nothing in this class resets it, so each run of an instance walks the table once from
    ''' the top.
    ''' </summary>
    Private mintI As Integer = 0
    ''' <summary>
    ''' Count of detail lines already formatted in the current store group; Detail_Format uses its
    ''' parity to pick the background colour. The initial 1 is overwritten with 0 in DataInitialize
    ''' before any detail is formatted.
    ''' </summary>
    Private mintDetailCnt As Integer = 1
    ''' <summary>
    ''' Row count captured by the field initializer while the instance is being constructed, not
    ''' when data is fetched. gdtbMain must therefore already hold every row before New is called;
    ''' rows added afterwards are never read, and rows removed afterwards would make FetchData index
    ''' past the end.
    ''' </summary>
    Private mintDitailMax As Integer = gdtbMain.Rows.Count
    Private mintTenpo As Integer
    ''' <summary>
    ''' Row FetchData is currently copying into the report fields; it is replaced on every call.
    ''' </summary>
    Private mRow_Main As DataRow

    ''' <summary>
    ''' Section fields are declared WithEvents so that the Handles clauses on Detail_Format and
    ''' GrpFTENPO_Format attach when InitializeReport assigns them. If a section name were missing
    ''' from the layout, the field would stay Nothing and its handler would never run.
    ''' </summary>
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents GrpHTENPO As DataDynamics.ActiveReports.GroupHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents GrpFTENPO As DataDynamics.ActiveReports.GroupFooter = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing

    ''' <summary>
    ''' Control handles filled by index in InitializeReport. Most are only read or toggled in
    ''' sub検索条件設定処理 and Sub検索条件設定; the numbered condition labels lbl1 to lbl10 with their From, To
    ''' and Kara partners form ten display slots.
    ''' </summary>
    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private Line1 As DataDynamics.ActiveReports.Line
    Private lblTENPO As DataDynamics.ActiveReports.Label
    Private lblTENPO_CD As DataDynamics.ActiveReports.Label
    Private lblTENPO_NM As DataDynamics.ActiveReports.Label
    Private lbl1 As DataDynamics.ActiveReports.Label
    Private lbl2 As DataDynamics.ActiveReports.Label
    Private lbl3 As DataDynamics.ActiveReports.Label
    Private lbl4 As DataDynamics.ActiveReports.Label
    Private lbl5 As DataDynamics.ActiveReports.Label
    Private lbl6 As DataDynamics.ActiveReports.Label
    Private lbl1Kara As DataDynamics.ActiveReports.Label
    Private lbl2Kara As DataDynamics.ActiveReports.Label
    Private lbl4Kara As DataDynamics.ActiveReports.Label
    Private lbl3Kara As DataDynamics.ActiveReports.Label
    Private lbl1From As DataDynamics.ActiveReports.Label
    Private lbl1To As DataDynamics.ActiveReports.Label
    Private lbl2From As DataDynamics.ActiveReports.Label
    Private lbl2To As DataDynamics.ActiveReports.Label
    Private lbl3From As DataDynamics.ActiveReports.Label
    Private lbl4From As DataDynamics.ActiveReports.Label
    Private lbl3To As DataDynamics.ActiveReports.Label
    Private lbl4To As DataDynamics.ActiveReports.Label
    Private lbl5Kara As DataDynamics.ActiveReports.Label
    Private lbl6Kara As DataDynamics.ActiveReports.Label
    Private lbl5From As DataDynamics.ActiveReports.Label
    Private lbl6From As DataDynamics.ActiveReports.Label
    Private lbl5To As DataDynamics.ActiveReports.Label
    Private lbl6To As DataDynamics.ActiveReports.Label
    Private lbl7 As DataDynamics.ActiveReports.Label
    Private lbl8 As DataDynamics.ActiveReports.Label
    Private lbl7Kara As DataDynamics.ActiveReports.Label
    Private lbl8Kara As DataDynamics.ActiveReports.Label
    Private lbl7From As DataDynamics.ActiveReports.Label
    Private lbl8From As DataDynamics.ActiveReports.Label
    Private lbl7To As DataDynamics.ActiveReports.Label
    Private lbl8To As DataDynamics.ActiveReports.Label
    Private lbl9 As DataDynamics.ActiveReports.Label
    Private lbl10 As DataDynamics.ActiveReports.Label
    Private lbl9Kara As DataDynamics.ActiveReports.Label
    Private lbl9From As DataDynamics.ActiveReports.Label
    Private lbl10From As DataDynamics.ActiveReports.Label
    Private lbl9To As DataDynamics.ActiveReports.Label
    Private lbl10To As DataDynamics.ActiveReports.Label
    Private lbl10Kara As DataDynamics.ActiveReports.Label
    Private LineHead As DataDynamics.ActiveReports.Line
    Private lbl12 As DataDynamics.ActiveReports.Label
    Private lbl11 As DataDynamics.ActiveReports.Label
    Private lbl13 As DataDynamics.ActiveReports.Label
    Private Line11 As DataDynamics.ActiveReports.Line
    Private Line10 As DataDynamics.ActiveReports.Line
    Private lblH01 As DataDynamics.ActiveReports.Label
    Private lblH02 As DataDynamics.ActiveReports.Label
    Private lblH06 As DataDynamics.ActiveReports.Label
    Private lblH07 As DataDynamics.ActiveReports.Label
    Private lblH08 As DataDynamics.ActiveReports.Label
    Private lblH09 As DataDynamics.ActiveReports.Label
    Private lblH10 As DataDynamics.ActiveReports.Label
    Private lblH11 As DataDynamics.ActiveReports.Label
    Private lblH12 As DataDynamics.ActiveReports.Label
    Private lblH05 As DataDynamics.ActiveReports.Label
    Private lblH04 As DataDynamics.ActiveReports.Label
    Private lblH03 As DataDynamics.ActiveReports.Label
    Private lblBUMON_CD As DataDynamics.ActiveReports.Label
    Private lblBumon_NM As DataDynamics.ActiveReports.Label
    Private lblURKEI4 As DataDynamics.ActiveReports.Label
    Private lblURKEI5 As DataDynamics.ActiveReports.Label
    Private lblURKEI6 As DataDynamics.ActiveReports.Label
    Private lblURKEI7 As DataDynamics.ActiveReports.Label
    Private lblURKEI8 As DataDynamics.ActiveReports.Label
    Private lblURKEI9 As DataDynamics.ActiveReports.Label
    Private lblURKEI10 As DataDynamics.ActiveReports.Label
    Private lblURKEI3 As DataDynamics.ActiveReports.Label
    Private lblURKEI2 As DataDynamics.ActiveReports.Label
    Private lblURKEI1 As DataDynamics.ActiveReports.Label
    Private TextBox1 As DataDynamics.ActiveReports.TextBox
    Private Line2 As DataDynamics.ActiveReports.Line
    Private txtURKEI3 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI5 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI7 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI9 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI4 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI6 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI8 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI10 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI1 As DataDynamics.ActiveReports.TextBox
    Private txtURKEI2 As DataDynamics.ActiveReports.TextBox

    ''' <summary>
    ''' Layout loading and control binding run in the constructor, after field initializers such as
    ''' mintDitailMax have already been evaluated.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeReport()
    End Sub

    ''' <summary>
    ''' Loads the report layout from the resource "TY2521.RptTY2521_Out.rpx" embedded in this type's
    ''' assembly, then wires the section and control fields. The binding is purely positional: the
    ''' index of each control in its section's Controls collection must match the order in the
    ''' layout file, or a field will point at the wrong control or fail to cast.
    ''' </summary>
    Public Sub InitializeReport()


        LoadLayout(Me.GetType, "TY2521.RptTY2521_Out.rpx")

        ' Sections are looked up by name, and the layout must contain exactly these names. The
        ' assignment from the generic section type to PageHeader, GroupHeader and so on relies on
        ' Option Strict Off allowing the implicit narrowing cast.
        PageHeader = Sections.Item("PageHeader")
        GrpHTENPO = Sections.Item("GrpHTENPO")
        Detail = Sections.Item("Detail")
        GrpFTENPO = Sections.Item("GrpFTENPO")
        PageFooter = Sections.Item("PageFooter")

        ' Page-header controls are indices 0 to 11. txtPage, txtTotalPage, Label5 and Label6 are
        ' adjusted in DataInitialize when only one total page is configured.
        txtHead = PageHeader.Controls(0)                ' ヘッダタイトル 
        lblDATE = PageHeader.Controls(1)                ' 日付        
        Label1 = PageHeader.Controls(2)                 ' "/"         
        Label3 = PageHeader.Controls(3)                 ' "PAGE"      
        txtPGMID = PageHeader.Controls(4)               ' プログラムID
        txtVer = PageHeader.Controls(5)                 ' バージョン  
        txtPage = PageHeader.Controls(6)                ' ページ番号  
        txtTotalPage = PageHeader.Controls(7)           ' 総ページ数  
        Label5 = PageHeader.Controls(8)                 ' "/"         
        Label6 = PageHeader.Controls(9)                 ' "PAGE"      
        Label4 = PageHeader.Controls(10)                ' シーケンス  
        txtSEQ = PageHeader.Controls(11)                ' シーケンス  

        ' Group-header controls are indices 0 to 61. lblH01 to lblH12 are later also found by
        ' name, lblH03 to lblH12 in the hiding loop, so both the index order and the control names
        ' in the layout must stay as they are.
        Line1 = GrpHTENPO.Controls(0)                 ' Line        
        lblTENPO = GrpHTENPO.Controls(1)            ' 店舗 :      
        lblTENPO_CD = GrpHTENPO.Controls(2)         ' 店舗ｺｰﾄﾞ   
        lblTENPO_NM = GrpHTENPO.Controls(3)         ' 店舗名     
        lbl1 = GrpHTENPO.Controls(4)                ' 条件項目１  
        lbl2 = GrpHTENPO.Controls(5)                ' 条件項目２  
        lbl3 = GrpHTENPO.Controls(6)                ' 条件項目３  
        lbl4 = GrpHTENPO.Controls(7)                ' 条件項目４  
        lbl5 = GrpHTENPO.Controls(8)                ' 条件項目５  
        lbl6 = GrpHTENPO.Controls(9)                ' 条件項目６  
        lbl1Kara = GrpHTENPO.Controls(10)            ' "～"       
        lbl2Kara = GrpHTENPO.Controls(11)            ' "～"       
        lbl4Kara = GrpHTENPO.Controls(12)            ' "～"       
        lbl3Kara = GrpHTENPO.Controls(13)            ' "～"       
        lbl1From = GrpHTENPO.Controls(14)           ' TextBox項目１
        lbl1To = GrpHTENPO.Controls(15)             ' TextBox項目１
        lbl2From = GrpHTENPO.Controls(16)           ' TextBox項目２
        lbl2To = GrpHTENPO.Controls(17)             ' TextBox項目２
        lbl3From = GrpHTENPO.Controls(18)           ' TextBox項目３
        lbl4From = GrpHTENPO.Controls(19)           ' TextBox項目４
        lbl3To = GrpHTENPO.Controls(20)             ' TextBox項目３
        lbl4To = GrpHTENPO.Controls(21)             ' TextBox項目４
        lbl5Kara = GrpHTENPO.Controls(22)            ' "～"       
        lbl6Kara = GrpHTENPO.Controls(23)            ' "～"       
        lbl5From = GrpHTENPO.Controls(24)           ' TextBox項目５
        lbl6From = GrpHTENPO.Controls(25)           ' TextBox項目６
        lbl5To = GrpHTENPO.Controls(26)             ' TextBox項目５
        lbl6To = GrpHTENPO.Controls(27)             ' TextBox項目６
        lbl7 = GrpHTENPO.Controls(28)                ' 条件項目７  
        lbl8 = GrpHTENPO.Controls(29)                ' 条件項目８  
        lbl7Kara = GrpHTENPO.Controls(30)            ' "～"       
        lbl8Kara = GrpHTENPO.Controls(31)            ' "～"       
        lbl7From = GrpHTENPO.Controls(32)           ' TextBox項目７
        lbl8From = GrpHTENPO.Controls(33)           ' TextBox項目８
        lbl7To = GrpHTENPO.Controls(34)             ' TextBox項目７
        lbl8To = GrpHTENPO.Controls(35)             ' TextBox項目８
        lbl9 = GrpHTENPO.Controls(36)              ' 条件項目９  
        lbl10 = GrpHTENPO.Controls(37)            ' 条件項目１０
        lbl9Kara = GrpHTENPO.Controls(38)          ' "～"       
        lbl9From = GrpHTENPO.Controls(39)         ' TextBox項目９
        lbl10From = GrpHTENPO.Controls(40)        ' TextBox項目１０
        lbl9To = GrpHTENPO.Controls(41)           ' TextBox項目９
        lbl10To = GrpHTENPO.Controls(42)          ' TextBox項目１０
        lbl10Kara = GrpHTENPO.Controls(43)        ' "～"       
        ' These header controls carry no inline notes. lbl11, lbl12 and lbl13 receive the
        ' radio-option captions, and lblH01 to lblH12 receive the column headings set in
        ' sub検索条件設定処理.
        LineHead = GrpHTENPO.Controls(44)
        lbl12 = GrpHTENPO.Controls(45)
        lbl11 = GrpHTENPO.Controls(46)
        lbl13 = GrpHTENPO.Controls(47)
        Line11 = GrpHTENPO.Controls(48)
        Line10 = GrpHTENPO.Controls(49)
        lblH01 = GrpHTENPO.Controls(50)
        lblH02 = GrpHTENPO.Controls(51)
        lblH06 = GrpHTENPO.Controls(52)
        lblH07 = GrpHTENPO.Controls(53)
        lblH08 = GrpHTENPO.Controls(54)
        lblH09 = GrpHTENPO.Controls(55)
        lblH10 = GrpHTENPO.Controls(56)
        lblH11 = GrpHTENPO.Controls(57)
        lblH12 = GrpHTENPO.Controls(58)
        lblH05 = GrpHTENPO.Controls(59)
        lblH04 = GrpHTENPO.Controls(60)
        lblH03 = GrpHTENPO.Controls(61)

        ' Detail controls are indices 0 to 11. lblURKEI1 to lblURKEI10 are also looked up by the
        ' names "lblURKEI1" to "lblURKEI10" when unused columns are hidden, so their layout names
        ' must keep that exact spelling with no zero padding.
        lblBUMON_CD = Detail.Controls(0)            ' 部門ｺｰﾄﾞ   
        lblBumon_NM = Detail.Controls(1)            ' 部門名 
        lblURKEI4 = Detail.Controls(2)
        lblURKEI5 = Detail.Controls(3)
        lblURKEI6 = Detail.Controls(4)
        lblURKEI7 = Detail.Controls(5)
        lblURKEI8 = Detail.Controls(6)
        lblURKEI9 = Detail.Controls(7)
        lblURKEI10 = Detail.Controls(8)
        lblURKEI3 = Detail.Controls(9)
        lblURKEI2 = Detail.Controls(10)
        lblURKEI1 = Detail.Controls(11)

        ' Group-footer controls are indices 0 to 11. The txtURKEI boxes are hidden by name
        ' together with the matching detail and heading controls, so each column is shown or
        ' hidden as a set across header, detail and footer.
        TextBox1 = GrpFTENPO.Controls(0)                ' "合計"      
        Line2 = GrpFTENPO.Controls(1)                 ' Line        
        txtURKEI3 = GrpFTENPO.Controls(2)           ' TextBox１   
        txtURKEI5 = GrpFTENPO.Controls(3)           ' TextBox６   
        txtURKEI7 = GrpFTENPO.Controls(4)           ' TextBox４   
        txtURKEI9 = GrpFTENPO.Controls(5)           ' TextBox７   
        txtURKEI4 = GrpFTENPO.Controls(6)           ' TextBox２   
        txtURKEI6 = GrpFTENPO.Controls(7)           ' TextBox８   
        txtURKEI8 = GrpFTENPO.Controls(8)           ' TextBox５   
        txtURKEI10 = GrpFTENPO.Controls(9)           ' TextBox９   
        txtURKEI1 = GrpFTENPO.Controls(10)          ' TextBox３   
        txtURKEI2 = GrpFTENPO.Controls(11)          ' TextBox１０ 

    End Sub
    ''' <summary>
    ''' Runs once before the first FetchData. It sets up the header controls first, then registers
    ''' the fields that FetchData writes and fills the report-wide ones. FetchData assigns
    ''' Fields.Item by name, so every name it uses must be added here first.
    ''' </summary>
    Private Sub RptTY2521_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize

        '１ファイルの場合は合計ページが表示されないので再度セットする
        If gintIniTotalPage = 1 Then
            Label6.Left = 9.66
            txtTotalPage.SummaryRunning = SummaryRunning.All
            txtPage.Visible = False
            Label5.Visible = False
        End If
        ' Only touches controls, not fields, so it can run before the fields exist; it reads
        ' gFrmプリント範囲 and the gudt arrays, which must be filled by now.
        Call sub検索条件設定処理()                      '条件を設定

        ' Field names must match the DataField names used by the layout's bound controls as well
        ' as the names FetchData writes. A field added here but never assigned stays empty rather
        ' than raising an error.
        With fields
            .Add("PGMID")               'プログラムID
            .Add("VER")                 'バージョン
            .Add("SEQ")                 'シーケンス
            .Add("DATE")                '日付
            .Add("TITLE")               'タイトル

            .Add("TENPO_CD")            '店舗ｺｰﾄﾞ
            .Add("TENPO_NM")            '店舗名
            .Add("TENPO_KEY")           '店舗ｺｰﾄﾞ（グループヘッダーのキーで使用）
            .Add("BUMON")                   '部門
            .Add("BUMONNM")               '部門名

            .Add("URKEI1")
            .Add("URKEI2")
            .Add("URKEI3")
            .Add("URKEI4")
            .Add("URKEI5")
            .Add("URKEI6")
            .Add("URKEI7")
            .Add("URKEI8")
            .Add("URKEI9")
            .Add("URKEI10")
        End With
        ' Starts line shading at 0 so the first detail line of the first group gets the even-count
        ' colour; GrpFTENPO_Format repeats this reset for every later group.
        mintDetailCnt = 0
        Fields.Item("PGMID").Value = gstrPGMID
        Fields.Item("VER").Value = gstrVER
        ' The print sequence number is formatted with no grouping or padding beyond one digit,
        ' e.g. 42 becomes "42" and 0 becomes "0".
        Fields.Item("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        ' The Japanese text around the pattern holds no format letters, so it is copied as-is and
        ' only the yyyy, MM, dd, HH, mm and ss parts are replaced by the current local time.
        Fields.Item("DATE").Value = Format(Now, "印字日時 : yyyy年MM月dd日 HH:mm:ss")


        ' Appends a period suffix to the shared title according to the selected period option.
        ' Only values 1 to 6 are handled; any other value leaves TITLE with no value, so the
        ' header title prints blank.
        Select Case gintRbnFlag2                    ' *** 年種類７区分を取得 ***
            Case 1                                  '日次
                Fields.Item("TITLE").Value = gHeaderTitle & "（日次）"
            Case 2                                  '週
                Fields.Item("TITLE").Value = gHeaderTitle & "（週）"
            Case 3                                  '月次
                Fields.Item("TITLE").Value = gHeaderTitle & "（月次）"
            Case 4                                  '4半期
                Fields.Item("TITLE").Value = gHeaderTitle & "（4半期）"
            Case 5                                  '年次
                Fields.Item("TITLE").Value = gHeaderTitle & "（年次）"
            Case 6                                  '期間
                Fields.Item("TITLE").Value = gHeaderTitle & "（期間）"
        End Select

    End Sub

    ''' <summary>
    ''' Called by ActiveReports once per detail record. It copies the row at mintI into the fields
    ''' and advances the cursor, setting EOF when the captured row count is reached. With an empty
    ''' gdtbMain the first call ends the data, so only the page and header sections print.
    ''' </summary>
    Private Sub RptTY2521_Out_FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs) Handles MyBase.FetchData

        ' EOF test against the count taken at construction. Example with 3 rows: calls with mintI
        ' 0, 1 and 2 read rows 0 to 2, and the fourth call sees 3 > 2 and stops without touching
        ' mRow_Main.
        If mintI > mintDitailMax - 1 Then
            eArgs.EOF = True                        'データの終わり
            Exit Sub
        Else
            mRow_Main = gdtbMain.Rows(mintI)
        End If


        ' The group key is always the formatted store code, including 99999, so the store-total
        ' rows form their own group like any other store. "####0" drops leading zeros, e.g. 123
        ' gives "123".
        Fields.Item("TENPO_KEY").Value = Format(mRow_Main("TENPO"), "####0")        '店舗コード（グループヘッダーのキーで使用）

        ' Store code 99999 is printed as a total line: the code cell is blanked and the fixed name
        ' "店舗合計" replaces the name lookup, so gFnc店舗名称取得 is never called with 99999.
        If CInt(mRow_Main("TENPO")) = 99999 Then
            Fields.Item("TENPO_CD").Value = ""
            Fields.Item("TENPO_NM").Value = "店舗合計"
        Else
            Fields.Item("TENPO_CD").Value = Format(mRow_Main("TENPO"), "####0")        '店舗コード
            Fields.Item("TENPO_NM").Value = gFnc店舗名称取得(mRow_Main("TENPO"))       '店舗名称
        End If

        ' Department code is formatted like the store code, so 7 gives "7". Its name comes from
        ' gFnc部門名称取得 on every row, including store-total rows.
        Fields.Item("BUMON").Value = Format(mRow_Main("BUMON"), "###0")        '部門コード
        Fields.Item("BUMONNM").Value = gFnc部門名称取得(mRow_Main("BUMON"))       '部門名称

        ' Each of the ten values becomes a text string with thousands separators and no decimals,
        ' e.g. 1234567 gives "1,234,567" and 0 gives "0". Because the fields hold strings, any
        ' summing done by the layout works on these formatted values.
        Fields.Item("URKEI1").Value = Format(mRow_Main("URKEI1"), "#,##0")
        Fields.Item("URKEI2").Value = Format(mRow_Main("URKEI2"), "#,##0")
        Fields.Item("URKEI3").Value = Format(mRow_Main("URKEI3"), "#,##0")
        Fields.Item("URKEI4").Value = Format(mRow_Main("URKEI4"), "#,##0")
        Fields.Item("URKEI5").Value = Format(mRow_Main("URKEI5"), "#,##0")
        Fields.Item("URKEI6").Value = Format(mRow_Main("URKEI6"), "#,##0")
        Fields.Item("URKEI7").Value = Format(mRow_Main("URKEI7"), "#,##0")
        Fields.Item("URKEI8").Value = Format(mRow_Main("URKEI8"), "#,##0")
        Fields.Item("URKEI9").Value = Format(mRow_Main("URKEI9"), "#,##0")
        Fields.Item("URKEI10").Value = Format(mRow_Main("URKEI10"), "#,##0")

        ' Advancing after the copy is what moves the next call to the following row; returning EOF
        ' = False tells the engine this call produced a record.
        mintI = mintI + 1
        eArgs.EOF = False

    End Sub

    ''' <summary>
    ''' Fires for each printed detail line. It adds a two-level bookmark (store, then department,
    ''' split by the backslash) built from the current label text, then sets the line's background
    ''' from the group line counter.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        With Detail
            .AddBookmark("(店舗：" & lblTENPO_CD.Text _
                       & ")" & lblTENPO_NM.Text _
                       & "\(部門：" & lblBUMON_CD.Text _
                       & ")" & lblBumon_NM.Text)
        End With
        ' Alternate shading restarts in every store group. Example: lines with counter 0, 1, 2 get
        ' WhiteSmoke, White, WhiteSmoke, and the first line after a footer is WhiteSmoke again
        ' because the footer resets the counter to 0.
        If mintDetailCnt Mod 2 = 0 Then
            Detail.BackColor = System.Drawing.Color.WhiteSmoke
        Else
            Detail.BackColor = System.Drawing.Color.White
        End If
        mintDetailCnt = mintDetailCnt + 1


    End Sub

    ''' <summary>
    ''' Resetting in the footer makes the shading pattern start fresh for the next store group
    ''' instead of running on from the previous group's count.
    ''' </summary>
    Private Sub GrpFTENPO_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrpFTENPO.Format
        mintDetailCnt = 0
    End Sub


    ''' <summary>
    ''' 指定された条件を設定処理。
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub sub検索条件設定処理()

        ' dtbTitle collects one row per active print-range condition; dtbtitle_S receives the same
        ' rows sorted by POSY, which decides the order of the header slots.
        Dim dtbTitle As New System.Data.DataTable
        Dim dtbtitle_S As System.Data.DataTable
        Dim intI As Integer
        Dim intj As Integer
        ' DataView sort expression: rows are ordered by POSY ascending.
        Dim strSort As String = " POSY "
        Dim dv As System.Data.DataView

        '出力帳票パターンから、条件項目を設定
        '初期値設定
        Call subdtbTilet_New_Set(dtbTitle)

        ' intj starts at -1 and Sub検索条件格納 adds 1 per row added, so afterwards it equals the index
        ' of the last row, or stays -1 when no condition is active.
        intj = -1
        Call Sub検索条件格納(dtbTitle, intj)     '指定された条件を配列に格納

        ' The table is sorted by copying: Clone gives an empty table with the same columns and
        ' defaults, and ImportRow copies each row in the view's sorted order. The row count is
        ' unchanged, so intj stays valid for the sorted table.
        dv = dtbTitle.DefaultView
        dtbtitle_S = dtbTitle.Clone
        dv.Sort = strSort

        For Each drv As DataRowView In dv
            dtbtitle_S.ImportRow(drv.Row)
        Next

        ' The unsorted table is emptied and the variable is pointed at the sorted copy, so
        ' Sub検索条件設定 fills slot 0 from the smallest POSY, slot 1 from the next, and so on.
        dtbTitle.Clear()
        dtbTitle = dtbtitle_S
        ' With intj = -1 the loop in Sub検索条件設定 does not run and no condition slot is changed.
        Call Sub検索条件設定(dtbTitle, intj)     '指定された条件を出力

        dtbTitle = Nothing

        'ラジオボックスの処理 01.12.11
        intI = 2
        ' Radio option 2 is shown in lbl11 as the group caption, two spaces, then the caption of
        ' the chosen choice 1 to 8. A type outside 1 to 8 still makes the label visible but leaves
        ' its layout text unchanged.
        If gudtラジオボックス項目Data(intI).mintFlag = 1 Then
            lbl11.Visible = True
            Select Case gintRbn2_Type
                Case 1
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm1
                Case 2
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm2
                Case 3
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm3
                Case 4
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm4
                Case 5
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm5
                Case 6
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm6
                Case 7
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm7
                Case 8
                    lbl11.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm8
            End Select
        End If
        ' Radio option 1 feeds lbl12 in the same way, choosing the caption from gintRbn1_Type.
        intI = 1
        If gudtラジオボックス項目Data(intI).mintFlag = 1 Then
            lbl12.Visible = True
            Select Case gintRbn1_Type
                Case 1
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm1
                Case 2
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm2
                Case 3
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm3
                Case 4
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm4
                Case 5
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm5
                Case 6
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm6
                Case 7
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm7
                Case 8
                    lbl12.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm8
            End Select

        End If

        ' Radio option 3 feeds lbl13, choosing the caption from gintRbn3_Type. Each of the three
        ' labels is only turned on here, so a flag other than 1 leaves it at its layout
        ' visibility.
        intI = 3
        If gudtラジオボックス項目Data(intI).mintFlag = 1 Then
            lbl13.Visible = True
            Select Case gintRbn3_Type
                Case 1
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm1
                Case 2
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm2
                Case 3
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm3
                Case 4
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm4
                Case 5
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm5
                Case 6
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm6
                Case 7
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm7
                Case 8
                    lbl13.Text = gudtラジオボックス項目Data(intI).mstrGbxNm & Space(2) & gudtラジオボックス項目Data(intI).mstrchkNm8
            End Select
        End If

        ' Headings come from entry 1 of the report header array; the store caption gets ":"
        ' appended. lblH01 and lblH02 head the code and name columns.
        intI = 1
        lblTENPO.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 & ":"
        lblH01.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3
        lblH02.Text = gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4
        ' The ten value columns take their headings from FncSname_NM_Get(1) to (10), in the same
        ' 1-to-10 order as URKEI1 to URKEI10.
        lblH03.Text = FncSname_NM_Get(1)
        lblH04.Text = FncSname_NM_Get(2)
        lblH05.Text = FncSname_NM_Get(3)
        lblH06.Text = FncSname_NM_Get(4)
        lblH07.Text = FncSname_NM_Get(5)
        lblH08.Text = FncSname_NM_Get(6)
        lblH09.Text = FncSname_NM_Get(7)
        lblH10.Text = FncSname_NM_Get(8)
        lblH11.Text = FncSname_NM_Get(9)
        lblH12.Text = FncSname_NM_Get(10)

        ' Hides every column whose FncSname_Set_Get(i) is False by looking up three controls by
        ' name. Heading names are offset by two and zero-padded while the value names are not: i =
        ' 1 gives "lblH03", "lblURKEI1" and "txtURKEI1"; i = 10 gives "lblH12", "lblURKEI10" and
        ' "txtURKEI10".
        For intI = 1 To 10
            If FncSname_Set_Get(intI) = False Then
                ' DirectCast requires the control found under each name to be exactly a Label or
                ' TextBox as written; a layout change of control type would make the cast throw
                ' here.
                DirectCast(GrpHTENPO.Controls("lblH" & Format(intI + 2, "00")), DataDynamics.ActiveReports.Label).Visible = False
                DirectCast(Detail.Controls("lblURKEI" & Format(intI, "0")), DataDynamics.ActiveReports.Label).Visible = False
                DirectCast(GrpFTENPO.Controls("txtURKEI" & Format(intI, "0")), DataDynamics.ActiveReports.TextBox).Visible = False
            End If
        Next

    End Sub
    ''' <summary>
    ''' 帳票タイトル項目列生成処理
    ''' </summary>
    ''' <param name="dtbtitle"></param>
    ''' <remarks></remarks>
    Private Sub subdtbTilet_New_Set(ByRef dtbtitle As DataTable)
        'データテーブルの新規項目
        With dtbtitle
            ' Fresh table schema for the condition rows. Columns.Add would throw on a second call
            ' for the same table, so this expects a table with no such columns yet, as the new
            ' DataTable passed by the caller is.
            .Clear()                '新規作成する際、予め、前データを削除
            ' NAME is the caption, POSY the sort position, FROM and To the range ends, and TOFLAG
            ' 1 when the To value should print. Later lookups use "TO"; DataTable column lookup
            ' ignores case, so those reach the "To" column.
            .Columns.Add("NAME", GetType(String))         '帳票項目タイトル名
            .Columns.Add("POSY", GetType(Integer))          'Ｙ軸位置
            .Columns.Add("FROM", GetType(String))         '地点ｺｰﾄﾞ開始
            .Columns.Add("To", GetType(String))           '地点ｺｰﾄﾞ終了
            .Columns.Add("TOFLAG", GetType(Integer))          '地点ｺｰﾄﾞ有無
            ' Defaults matter: rows that never set TO or TOFLAG get "" and 0, so CStr and CInt in
            ' Sub検索条件設定 never see DBNull and the range end stays hidden.
            .Columns("NAME").DefaultValue = ""
            .Columns("POSY").DefaultValue = 0
            .Columns("FROM").DefaultValue = ""
            .Columns("To").DefaultValue = ""
            .Columns("TOFLAG").DefaultValue = 0
        End With
    End Sub

    ''' <summary>
    ''' プリント範囲で指定された条件を配列に格納。
    ''' </summary>
    ''' <param name="dtbTitle">タイトル（条件)のデータテーブル</param>
    ''' <param name="intJ">データテーブルの項目数</param>
    ''' <remarks></remarks>
    Private Sub Sub検索条件格納(ByRef dtbTitle As DataTable, ByRef intJ As Integer)

        ' Item flag values: 1 means the condition was set with a range, and 10 (or 11 for the
        ' items that test M_JIYU + 1) means free selection, which prints "自由選択" with no range.
        Const M_SET_DATA As Integer = 1
        Const M_JIYU As Integer = 10

        ' Walks the 23 print-range items in fixed order, adding a row for each active one and
        ' raising intJ once per row. Order here does not matter because the caller re-sorts by
        ' POSY. All values are read live from gFrmプリント範囲, so that form must still hold its
        ' entries.
        Dim intI As Integer
        Dim myDrow As DataRow

        '地域 ========================
        For intI = 1 To 23
            ' Inside the With block, .gudt項目Data refers to the form's item array, and each item
            ' index 1 to 23 pairs with the form's matching From and To text boxes.
            With gFrmプリント範囲
                Select Case intI
                    Case 1  ' 場所 ========================
                        '地区設定=1、店舗=99999(店舗集計)の場合
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA _
                        Or gintIni処理店舗 <> 99999 Then
                            ' The store row is added when the item is set or when a single store
                            ' is being processed. Only in store-total mode (99999) are the To text
                            ' and TOFLAG copied; otherwise the defaults leave TOFLAG 0, so only
                            ' the From value prints.
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt店舗From.Text
                            If gintIni処理店舗 = 99999 Then
                                myDrow("TO") = gFrmプリント範囲.txt店舗To.Text
                                myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            End If
                            dtbTitle.Rows.Add(myDrow)

                        End If
                        '非店舗灯の場合
                        If .gudt項目Data(intI).mintFlag = M_JIYU _
                        Or .gudt項目Data(intI).mintFlag = M_JIYU Then
                            ' Free-selection row for the store item: its FROM is the fixed "自由選択"
                            ' and TOFLAG 0, so no range end or "～" is shown.
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = "自由選択"
                            myDrow("TO") = ""
                            myDrow("TOFLAG") = 0
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 2 '年月 ========================
                        ' The year-month item is selected by whether its form label is visible,
                        ' not by its flag, and always copies both range ends with the item's own
                        ' TOFLAG.
                        If gFrmプリント範囲.lbl年月.Visible Then

                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt年月From.Text
                            myDrow("TO") = gFrmプリント範囲.txt年月To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)


                        End If
                    Case 3 ' 日付 ========================
                        ' The date item copies the To text and sets TOFLAG to 1 only when the To
                        ' box is visible on the form; otherwise the defaults keep the range end
                        ' hidden.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt日付From.Text
                            If gFrmプリント範囲.txt日付To.Visible Then
                                myDrow("TO") = gFrmプリント範囲.txt日付To.Text
                                myDrow("TOFLAG") = M_SET_DATA
                            End If
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 4 ' 大分類 ========================
                        ' From here on each set item (flag 1) adds one row with both range ends,
                        ' and TOFLAG is taken from the item's mintToTxtFlag, so the item itself
                        ' decides whether the "～ To" part prints.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt大分類From.Text
                            myDrow("TO") = gFrmプリント範囲.txt大分類To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 5 ' 分類 ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt分類From.Text
                            myDrow("TO") = gFrmプリント範囲.txt分類To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 6 ' 部門 ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt部門From.Text
                            myDrow("TO") = gFrmプリント範囲.txt部門To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                        '非部門灯の場合
                        If .gudt項目Data(intI).mintFlag = M_JIYU _
                        Or .gudt項目Data(intI).mintFlag = M_JIYU + 1 Then
                            ' Department, supplier, maker and season accept flag 10 or 11 as free
                            ' selection and then add a row with the fixed "自由選択" text and no
                            ' range.
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = "自由選択"
                            myDrow("TO") = ""
                            myDrow("TOFLAG") = 0
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 7 '仕入先 ========================
                        ' Supplier follows the same two-branch pattern: flag 1 copies the form's
                        ' range, and flag 10 or 11 adds the free-selection row.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt仕入先From.Text
                            myDrow("TO") = gFrmプリント範囲.txt仕入先To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                        '非仕入先設定のとき
                        If .gudt項目Data(intI).mintFlag = M_JIYU _
                        Or .gudt項目Data(intI).mintFlag = M_JIYU + 1 Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = "自由選択"
                            myDrow("TO") = ""
                            myDrow("TOFLAG") = 0
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 8 'メーカー ========================
                        ' Maker follows the same pattern as supplier, reading its range from the
                        ' maker text boxes.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txtメーカーFrom.Text
                            myDrow("TO") = gFrmプリント範囲.txtメーカーTo.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                        '非メーカー設定のとき
                        If .gudt項目Data(intI).mintFlag = M_JIYU _
                        Or .gudt項目Data(intI).mintFlag = M_JIYU + 1 Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = "自由選択"
                            myDrow("TO") = ""
                            myDrow("TOFLAG") = 0
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 9 '商品 ========================
                        ' The items from product through register number have only the flag-1
                        ' branch; any other flag adds no row for them.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt商品From.Text
                            myDrow("TO") = gFrmプリント範囲.txt商品To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 10 '得意先 ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt得意先From.Text
                            myDrow("TO") = gFrmプリント範囲.txt得意先To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 11 '担当者 ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt担当者From.Text
                            myDrow("TO") = gFrmプリント範囲.txt担当者To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 12 ' クラス ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txtクラスFrom.Text
                            myDrow("TO") = gFrmプリント範囲.txtクラスTo.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 13 ' 委託 ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt委託From.Text
                            myDrow("TO") = gFrmプリント範囲.txt委託To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 14 'レポート ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txtレポートFrom.Text
                            myDrow("TO") = gFrmプリント範囲.txtレポートTo.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 15 'レジNo ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txtレジFrom.Text
                            myDrow("TO") = gFrmプリント範囲.txtレジTo.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 16 '品番 ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt品番From.Text
                            ' The product-number To box is referenced as txt品番to; VB names are
                            ' case-insensitive, so it resolves to the same control whatever its
                            ' declared casing.
                            myDrow("TO") = gFrmプリント範囲.txt品番to.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 17 'カラー ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txtカラーFrom.Text
                            myDrow("TO") = gFrmプリント範囲.txtカラーTo.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 18 'サイズ ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txtサイズFrom.Text
                            myDrow("TO") = gFrmプリント範囲.txtサイズTo.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 19 '季節 ========================
                        ' Season is the last item with a free-selection branch; flags 10 and 11
                        ' both produce the "自由選択" row.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt季節From.Text
                            myDrow("TO") = gFrmプリント範囲.txt季節To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                        '非季節設定のとき
                        If .gudt項目Data(intI).mintFlag = M_JIYU _
                        Or .gudt項目Data(intI).mintFlag = M_JIYU + 1 Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = "自由選択"
                            myDrow("TO") = ""
                            myDrow("TOFLAG") = 0
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 20 '年月日 ========================
                        ' The four date-range items 20 to 23 each read their own From and To text
                        ' boxes and share the flag-1 rule.
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt年月日From.Text
                            myDrow("TO") = gFrmプリント範囲.txt年月日To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 21 '年月日２ ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt年月日２From.Text
                            myDrow("TO") = gFrmプリント範囲.txt年月日２To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 22 '年月日３ ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt年月日３From.Text
                            myDrow("TO") = gFrmプリント範囲.txt年月日３To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If
                    Case 23 '年月日４ ========================
                        If .gudt項目Data(intI).mintFlag = M_SET_DATA Then
                            intJ = intJ + 1
                            myDrow = dtbTitle.NewRow
                            myDrow("POSY") = .gudt項目Data(intI).mintPosY
                            myDrow("NAME") = Replace(.gudt項目Data(intI).mstrName, "*", "")
                            myDrow("FROM") = gFrmプリント範囲.txt年月日４From.Text
                            myDrow("TO") = gFrmプリント範囲.txt年月日４To.Text
                            myDrow("TOFLAG") = .gudt項目Data(intI).mintToTxtFlag
                            dtbTitle.Rows.Add(myDrow)
                        End If

                End Select
            End With
        Next
    End Sub
    ''' <summary>
    ''' 指定された条件を帳票出力。
    ''' </summary>
    ''' <param name="dtbTitle">タイトル（条件)のデータテーブル</param>
    ''' <param name="intmax">データテーブルの項目数</param>
    ''' <remarks></remarks>
    Private Sub Sub検索条件設定(ByVal dtbTitle As DataTable, ByVal intmax As Integer)
        ' Fills the ten header condition slots from the sorted rows, slot n from row n. intmax is
        ' the last row index, so -1 skips the loop.
        Dim intI As Integer
        Dim myDrow As DataRow

        ' Only row indices 0 to 9 have a case, so a row past index 9 is read but changes nothing,
        ' and the header shows at most ten conditions.
        For intI = 0 To intmax
            ' Rows are read by position from the sorted table, so slot order follows POSY.
            myDrow = dtbTitle.Rows(intI)
            Select Case intI
                Case 0
                    ' When TOFLAG is 1, the "～" mark and the To value are shown next to From;
                    ' otherwise they keep their layout visibility. The caption and From value are
                    ' always turned on for a slot that has a row.
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl1Kara.Visible = True
                        lbl1To.Visible = True
                        lbl1To.Text = CStr(myDrow("TO"))
                    End If
                    lbl1.Visible = True
                    lbl1From.Visible = True
                    lbl1.Text = CStr(myDrow("NAME"))
                    lbl1From.Text = CStr(myDrow("FROM"))
                Case 1
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl2Kara.Visible = True
                        lbl2To.Visible = True
                        lbl2To.Text = CStr(myDrow("TO"))
                    End If
                    lbl2.Visible = True
                    lbl2From.Visible = True
                    lbl2.Text = CStr(myDrow("NAME"))
                    lbl2From.Text = CStr(myDrow("FROM"))
                Case 2
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl3Kara.Visible = True
                        lbl3To.Visible = True
                        lbl3To.Text = CStr(myDrow("TO"))
                    End If
                    lbl3.Visible = True
                    lbl3From.Visible = True
                    lbl3.Text = CStr(myDrow("NAME"))
                    lbl3From.Text = CStr(myDrow("FROM"))
                Case 3
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl4Kara.Visible = True
                        lbl4To.Visible = True
                        lbl4To.Text = CStr(myDrow("TO"))
                    End If
                    lbl4.Visible = True
                    lbl4From.Visible = True
                    lbl4.Text = CStr(myDrow("NAME"))
                    lbl4From.Text = CStr(myDrow("FROM"))
                Case 4
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl5Kara.Visible = True
                        lbl5To.Visible = True
                        lbl5To.Text = CStr(myDrow("TO"))
                    End If
                    lbl5.Visible = True
                    lbl5From.Visible = True
                    lbl5.Text = CStr(myDrow("NAME"))
                    lbl5From.Text = CStr(myDrow("FROM"))
                Case 5
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl6Kara.Visible = True
                        lbl6To.Visible = True
                        lbl6To.Text = CStr(myDrow("TO"))
                    End If
                    lbl6.Visible = True
                    lbl6From.Visible = True
                    lbl6.Text = CStr(myDrow("NAME"))
                    lbl6From.Text = CStr(myDrow("FROM"))
                Case 6
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl7Kara.Visible = True
                        lbl7To.Visible = True
                        lbl7To.Text = CStr(myDrow("TO"))
                    End If
                    lbl7.Visible = True
                    lbl7From.Visible = True
                    lbl7.Text = CStr(myDrow("NAME"))
                    lbl7From.Text = CStr(myDrow("FROM"))
                Case 7
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl8Kara.Visible = True
                        lbl8To.Visible = True
                        lbl8To.Text = CStr(myDrow("TO"))
                    End If
                    lbl8.Visible = True
                    lbl8From.Visible = True
                    lbl8.Text = CStr(myDrow("NAME"))
                    lbl8From.Text = CStr(myDrow("FROM"))
                Case 8
                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl9Kara.Visible = True
                        lbl9To.Visible = True
                        lbl9To.Text = CStr(myDrow("TO"))
                    End If
                    lbl9.Visible = True
                    lbl9From.Visible = True
                    lbl9.Text = CStr(myDrow("NAME"))
                    lbl9From.Text = CStr(myDrow("FROM"))
                ' Slot 10 applies the same rule as the earlier slots; together they cover the ten
                ' slots bound in InitializeReport.
                Case 9

                    If CInt(myDrow("TOFLAG")) = 1 Then
                        lbl10Kara.Visible = True
                        lbl10To.Visible = True
                        lbl10To.Text = CStr(myDrow("TO"))
                    End If
                    lbl10.Visible = True
                    lbl10From.Visible = True
                    lbl10.Text = CStr(myDrow("NAME"))
                    lbl10From.Text = CStr(myDrow("FROM"))
            End Select
        Next

    End Sub

End Class
