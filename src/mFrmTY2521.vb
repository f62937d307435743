' Runs a department sales report broken down by tender kind. On Load it opens or borrows the
' database connection and hands it, with gobjCommDB, to every global helper. It then loads the
' screen definition XML, writing a default file when none exists, and builds three working
' DataTables. On Shown it sets up gFrmプリント範囲 and shows it modally, and each function key pressed
' there comes back through gFrmプリント範囲_Out. F5 to F8 validate the input, then call Fncデータ取得実行. That
' method fetches item and tender lines, sums them per slip, and splits each department's amount
' across the slip's ten tender kinds in proportion. It adds the parts into gdtbMain per store and
' department before a report, PDF or CSV is produced. Nearly all state travels through globals, so
' Load must run first, then Shown, then key handling.
Imports System.Math
Imports Microsoft.VisualBasic.ControlChars
Imports System.io
Imports System.Text
Imports System.Xml.Serialization


Public Class mFrmTY2521

    ''' <summary>
    ''' True only when Load opened the connection itself through pfcDBOpen, and only then does
    ''' FormClosed close gobjCommDB.mcnnMate. If Load found mcnnMate already open, this stays False
    ''' and the borrowed connection is left open for whoever opened it.
    ''' </summary>
    Private mblnDBOpen As Boolean

    ''' <summary>
    ''' Relative path only; subXml_画面定義_Read prefixes gstrAPL_PATH, so the file is expected in the
    ''' INI folder under the application's startup folder, and subXML_NoFile creates it there when
    ''' missing.
    ''' </summary>
    Private mstr画面定義_File As String = "\" & "INI" & "\" & "TY2521_特定部門別ﾃﾝﾀﾞｰ売上.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' Both reading and writing of the definition file use this encoding, so a definition file
    ''' saved in another encoding would have its Japanese captions misread.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the raw definition strings. Every field except Xml名称 and Xmlプリンター is a comma-separated
    ''' record that subXml_to_項目Data splits and converts into the global definition arrays.
    ''' </summary>
    Public mXml画面定義 As New XmlData

    ''' <summary>
    ''' Created once for XmlData and reused both for Deserialize in subXml_画面定義_Read and for
    ''' Serialize in subXML_NoFile.
    ''' </summary>
    Private serializer As New XmlSerializer(GetType(XmlData))
    ''' <summary>
    ''' Row count of gdtbMain after the last fetch in Fncデータ取得実行; a count of zero leads to
    ''' SubNo_Data and stops the output.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    Private mstrCommand As String

    ''' <summary>
    ''' mRow and mstrData serve as the loop row and the line buffer of fncCSV_Write_Item.
    ''' </summary>
    Private mRow As DataRow
    Private mstrData As String

    '*************************************
    '画面定義XMLデータ
    '*************************************
    Public Structure XmlData
        ''' <summary>
        ''' Field legend for the item records below. subXml_to_項目Data does not convert it. Position
        ''' 0 of every record is a placeholder that each converter skips, and positions 1 to 18
        ''' follow this legend from Name to Meno2.
        ''' </summary>
        Public Xml名称 As String
        Public Xmlタイトル As String
        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        ''' <summary>
        ''' A plain printer name, not a comma record. When it is not blank it appears in header slot
        ''' 11, and subXml_to_項目Data copies it into gstrPrinterNm.
        ''' </summary>
        Public Xmlプリンター As String
    End Structure


    '*************************************
    'ﾌｫｰﾑ･ｸﾛｰｽﾞ処理
    '*************************************
    Private Sub mFrmTY2521_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed


        ' Writes the operator and level back into the shared initial settings before psb共通終了, as
        ' five-digit and one-digit strings, so operator 42 is stored as "00042". The CSV folder
        ' remembered after the last successful export is saved as well.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '終了処理
        gobjCommDB.psb共通終了()

        ' Only a connection this form opened is closed here; one that was already open at Load
        ' belongs to another owner and stays open.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()
        End If

        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjDbnri = Nothing
        gobjBunri = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjMaker = Nothing
        gobjRegmf = Nothing
        gobjSystm = Nothing
        gobjClass = Nothing
        gobjEigyo = Nothing
        gobjSname = Nothing

        gFrmMs_Get = Nothing
        gFrmモニター明細 = Nothing
        gFrmプリント範囲 = Nothing


    End Sub

    '*************************************
    '開始処理
    '*************************************
    Private Sub mFrmTY2521_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gstrVER = "Ver " & Me.ProductVersion

        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath

        gobjCommDB.mstrPATH = gstrAPL_PATH

        ' If common start-up fails, End terminates the whole process at once rather than just
        ' closing this form.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        ' mcnnMate is the shared connection. When it is closed, gobjCommDB opens its own, this
        ' form takes that connection and records ownership. When it is already open, it is pushed
        ' into gobjCommDB and ownership stays with whoever opened it.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every helper and sub-form receives the same connection and gobjCommDB before anything
        ' further happens. This covers the gobjSname and gobjSystm lookups below and the later
        ' data fetch through gFrmモニター明細.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjDbnri.mcnnMate = gobjCommDB.mcnnMate
        gobjBunri.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjEigyo.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjRegmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmモニター明細.gcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjDbnri.mobjcommDB = gobjCommDB
        gobjBunri.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjRegmf.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjEigyo.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB

        ' Reads the database date and time once and keeps them as the session start values.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '初期値代入
        gintIni会社 = CType(gobjCommDB.Xml初期設定.Xml会社, Integer)
        ' The settings object holds strings. Each CType here throws if a numeric or Boolean
        ' setting cannot be converted, so a malformed settings file aborts Load at this point.
        gintIni店舗 = CType(gobjCommDB.Xml初期設定.Xml店舗, Integer)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CType(gobjCommDB.Xml初期設定.Xml端末, Integer)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CType(gobjCommDB.Xml初期設定.Xml担当者, Long)
        gintInt複数起動 = CType(gobjCommDB.Xml初期設定.Xml複数起動, Integer)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CType(gobjCommDB.Xml初期設定.XmlCSV_READ_Last, Integer)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CType(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last, Integer)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CType(gobjCommDB.Xml初期設定.Xml端末Level, Integer)
        gintIni担当Level = CType(gobjCommDB.Xml初期設定.Xml担当Level, Integer)
        gintIniメンテMode = CType(gobjCommDB.Xml初期設定.XmlメンテMode, Integer)
        gblnIni実行chk = CType(gobjCommDB.Xml初期設定.Xml実行チェック, Boolean)
        gintIniSuperPassWord = CType(gobjCommDB.Xml初期設定.XmlSuperPassWord, Integer)
        gintIniPrintNo = CType(gobjCommDB.Xml初期設定.XmlPrintNo, Integer)
        gintIni検索 = CType(gobjCommDB.Xml初期設定.Xml検索, Integer)
        gintIni処理店舗 = CType(gobjCommDB.Xml初期設定.Xml処理店舗, Integer)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CType(gobjCommDB.Xml初期設定.Xml週開始曜日, Integer)

        gintIniTotalPage = CType(gobjCommDB.Xml初期設定.XmlTotalPage, Integer)

        ' The department range starts as the full 0 to 9999 span. It is reset again after the XML
        ' read and may then be narrowed by the name-table lookup below.
        gintBUMON_S = 0
        gintBUMON_E = 9999

        ' The command line must be captured before subXml_画面定義_Read, because subXml_to_項目Data
        ' splits mstrCommand into gudtCommandData at the end of its conversion.
        mstrCommand = Command()

        subXml_画面定義_Read()

        gblnBUMON_Set = False
        gintBUMON_S = 0
        gintBUMON_E = 9999

        ' Looks up name-table entry main 999, sub 77 for the company. When it is found, VALUE1 and
        ' VALUE2 become a fixed department range and gblnBUMON_Set is raised, which later makes
        ' gFrmプリント範囲_ShownGo lock the department inputs.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社      '会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 77

            If .fncその他名_get() = True Then
                gblnBUMON_Set = True
                gintBUMON_S = .mudtSNAME(0).mdecVALUE1
                gintBUMON_E = .mudtSNAME(0).mdecVALUE2
            End If
        End With
        ' Runs after the definition has been converted, so this range overrides the InitFrom and
        ' InitTo that the XML gave item 6 (department). Without a name-table entry it resets them
        ' to 0 and 9999.
        gudt項目Data(6).mlngInitFrom = gintBUMON_S
        gudt項目Data(6).mlngInitTo = gintBUMON_E

        SubSNAME_Get()


        '******************************************
        'ｼｽﾃﾑﾃｰﾌﾞﾙの情報を取得
        '******************************************

        With gobjSystm
            '全クリア
            .subシステム_Clear_All()
            ' Reads the company's system record. The period start and closing day taken from it
            ' are passed to gobj日付管理 in Fncデータ取得実行 for the week, month, quarter and year bounds.
            .mudtSYSTM(0).mintKAISYA = gintIni会社   '会社
            .fncシステム_get()


            '*****************************************************
            'システムよりパラメータ値取得
            '*****************************************************

            gint期首 = .mudtSYSTM(0).mintHAJIME
            gint締日 = .mudtSYSTM(0).mintSIME
        End With


        'DataTable関係初期化と、定義
        '主データテーブル
        subMainDataTable_Set()
        '売上テーブル
        subITEMDataTable_Set()
        'テンダーテーブル
        subTENDERDataTable_Set()
    End Sub
    '*************************************************************************************************
    'ShownイベントＦブリントフォーム（Ｆランク項目の制御）
    '*************************************************************************************************
    Private Sub FrmTY2521_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim intI As Integer

        With gFrmプリント範囲
            'Eventを橋渡し
            AddHandler .Frmプリント範囲_ShownGo, AddressOf Me.gFrmプリント範囲_ShownGo
            ' The print-range form raises these events for function keys, focus changes, text
            ' changes and option clicks. They are handled here, so every report action runs in
            ' this form although the user works in gFrmプリント範囲.
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf Me.gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf Me.gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf Me.gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf Me.gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf Me.gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf Me.gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf Me.gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf Me.gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf Me.gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf Me.gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf Me.gFrmプリント範囲_Chk2Chg


            .mstr画面定義_File = mstr画面定義_File

            ' Hands the definition arrays filled by subXml_to_項目Data during Load to the
            ' print-range form. Each ReDim is followed at once by the assignment that replaces it.
            ReDim .gudtCommandData(UBound(gudtCommandData) + 1)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(UBound(gudtチェックボックス項目Data) + 1)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(UBound(gudtラジオボックス項目Data) + 1)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data

            ReDim .gudt項目Data(UBound(gudt項目Data) + 1)
            .gudt項目Data = gudt項目Data

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            gHeaderTitle = .gudt項目Data(0).mstrMemo1.TrimEnd
            ' The title record's Memo1 becomes the report title. All full-width and half-width
            ' spaces are stripped from it for the caption, and the same stripping is applied to
            ' the CSV and PDF titles and file names.
            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            ' Header slots: 0 holds the title, 1 the name and 2 the version, then label and value
            ' pairs for store, terminal and operator. Format "####0" prints store 7 as "7".
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' Slot 11 receives the printer only when the definition names one; a blank name leaves
            ' it as mcntHP_Init set it.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            '*************************************
            ' FUNCTIONキーを表示するために一旦登録
            '*************************************

            .CntFP.mcntFP_Init()

            '<-- Fキー設定　変更

            .CntFP.mcntFPintF_FUNC(0) = True

            ''1
            .CntFP.mcntFPintF_FUNC(1) = True
            ' Each key slot takes an enable flag, a key label, a button caption and two colours.
            ' Slot 17 is the key that gFrmプリント範囲_Out handles as the settings dialog.
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black

            ''3
            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red

            ''5
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示

            ''6
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字

            ''7
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ

            ''8
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ


            ''13
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black

            '17
            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black


            ' Copies the registered enable flags into Fkey 1 to 24 before the first display, so
            ' the buttons are first drawn from the registered state.
            For intI = 1 To 24
                .Fkey(intI) = .CntFP.mcntFPintF_FUNC(intI)
            Next


            .CntFP.cntsubFP_Disp(1)


            .mblnChk_Cancel = False
            ' Redisplays the operator zero-padded to five digits, so operator 7 now shows "00007"
            ' instead of the "7" written above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' Set after the display and before subFkey_Function, so keys 3, 13 and 17, registered
            ' as False above, end up True in Fkey.
            .Fkey(1) = True '終了
            .Fkey(3) = True
            .Fkey(5) = True '表示
            .Fkey(6) = True
            .Fkey(7) = True
            .Fkey(8) = True
            .Fkey(13) = True '担当者
            .Fkey(17) = True '設定

            .subFkey_Function()

            ' With the 99999 processing-store setting, both the individual-store and store-total
            ' boxes of check group 1 start checked; otherwise only individual stores are checked.
            ' Fncデータ取得実行 turns these boxes into gblnItemTenpo and gblnAllTenpo, which decide
            ' whether per-store rows, 99999 total rows, or both are built.
            If gintIni処理店舗 = 99999 Then '店舗ランク　ALL9
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = True
            Else
                .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
                .gudtチェックボックス項目Data(1).mblnchkNm2_Chk = False
            End If

            ' Must run before ShowDialog, so that the period option preset from the command line
            ' is already in place when the print-range form appears.
            Call subCommand_処理()

            ' Blocks until the print-range form closes. This form then closes as well, which runs
            ' FormClosed and saves the settings.
            .ShowDialog()
            Me.Close()
        End With
    End Sub

    '*************************************
    'コマンド処理
    '*************************************
    Private Sub subCommand_処理()
        Dim intINo As Integer

        With gFrmプリント範囲
            ' The first command-line token applies to radio group 2, the period options, and only
            ' when that group's flag is 1, as it is in the default definition. Empty, non-numeric,
            ' 0, or anything outside 1 to 6 selects option 6, while "3" selects option 3. An empty
            ' command line arrives as an empty string, which Visual Basic treats as equal to
            ' Nothing.
            intINo = 2
            If .gudtラジオボックス項目Data(intINo).mintFlag = 1 Then
                If gudtCommandData(1).mstrConnand = Nothing Then
                    .gudtラジオボックス項目Data(intINo).mblnchkNm6_Chk = True
                Else
                    If Not IsNumeric(gudtCommandData(1).mstrConnand) Then
                        .gudtラジオボックス項目Data(intINo).mblnchkNm6_Chk = True
                    ElseIf CType(gudtCommandData(1).mstrConnand, Integer) = 0 Then
                        .gudtラジオボックス項目Data(intINo).mblnchkNm6_Chk = True
                    Else
                        Select Case CType(gudtCommandData(1).mstrConnand, Integer)
                            Case 1
                                .gudtラジオボックス項目Data(intINo).mblnchkNm1_Chk = True
                            Case 2
                                .gudtラジオボックス項目Data(intINo).mblnchkNm2_Chk = True
                            Case 3
                                .gudtラジオボックス項目Data(intINo).mblnchkNm3_Chk = True
                            Case 4
                                .gudtラジオボックス項目Data(intINo).mblnchkNm4_Chk = True
                            Case 5
                                .gudtラジオボックス項目Data(intINo).mblnchkNm5_Chk = True
                            Case 6
                                .gudtラジオボックス項目Data(intINo).mblnchkNm6_Chk = True
                            Case Else
                                .gudtラジオボックス項目Data(intINo).mblnchkNm6_Chk = True
                        End Select
                    End If
                End If

            End If

        End With
    End Sub

#Region "Xml"
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    '*************************************
    '画面定義xmlファイルREAD処理
    '*************************************
    Private Sub subXml_画面定義_Read()
        ' Builds the absolute path once; subXML_NoFile writes the default file to this same path
        ' when it is missing.
        mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        If IO.File.Exists(mstrXml画面定義_File) Then
            Dim sr As StreamReader = New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                'XMLファイルを読み込み、逆シリアル化する
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)

                sr.Close()
                ' The conversion runs inside the Try, so a malformed record is also caught and
                ' reported with message 90. This covers too few fields or a value CType cannot
                ' convert. Closing the already closed reader again in the handler raises no error.
                subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)

                    End If
                End With
                sr.Close()
                Me.Close()
            End Try
        Else
            ' With no file, the built-in defaults are first serialized to disk and then converted
            ' exactly as a loaded file would be.
            subXML_NoFile()
            subXml_to_項目Data()
        End If
    End Sub
    '*************************************
    '画面定義NoFile処理
    '*************************************

    Private Sub subXML_NoFile()
        'タイトル
        'ラベル
        '項目名
        'データベース
        'テーブル名
        '個数
        'Flag
        'X座標
        'Y座標
        'ｻｲｽﾞW
        'ｻｲｽﾞH
        'Key
        'Index
        'Home
        'Order
        'Nns,str
        'Sel,key,index,jp,TmpOff,Etc
        'ErrMsg
        'InitFrom
        'MaxByte
        '最小値
        '最大値
        'メモ1
        'メモ2
        'ＩＮＳ項目
        'ＳEL項目
        'ＣＳ項目
        'ＣＮ項目

        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

        ' An item record splits into at least 19 elements: placeholder, then Name, Flag, Key,
        ' PosX, PosY, Index, TabStop, Home, Order, NoteFlag, NoteContents, ToTxtFlag, InitFrom,
        ' InitTo, NnsMaxByte, CopyFlag, Memo1 and Memo2. The trailing comma adds an empty 20th
        ' element. For the title, Flag 0 means Fncデータ取得実行 pre-loads no department rows, and Memo1
        ' supplies the report title.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,特定部門別テンダー売上                                    ,                  ,"
        ' Worked example: the store record converts to Flag 1, Key 3, PosX 270, PosY 124, Index 1,
        ' TabStop 1, Home 3 and Order 1. It also gives a range of 0 to 99999 and a 5-byte maximum.
        ' CType("0001", Integer) yields 1, so the zero padding only keeps the columns aligned.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0270,0124,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0001,000,0270,0176,0002,0001,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,基準日付*:     ,0001,001,0270,0202,0003,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000007,00000000,日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0270,0234,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0270,0286,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        ' Department is item 6. Its Flag of 1 is neither 10 nor 11, and its ToTxtFlag is 1, so
        ' subモニター明細_共通項目作成 reads the From and To boxes as a range. Load replaces its 0 to 9999
        ' limits with the name-table range or the default.
        mXml画面定義.Xml部門 = "Dummy,特定部門*:     ,0001,006,0270,0250,0006,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0270,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0270,0442,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0270,0498,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,0999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0270,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0999999999999,0000000013,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0270,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0270,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"

        mXml画面定義.Xml委託 = "Dummy,委託   :     　,0000,019,0270,0554,0000,0000,0999,00001,0000,委託　　　            ,000000001,0000000000000,0000000000009,0000000001,00000001,委託を設定してください。　０－９  　　               　　　,                  ,"

        mXml画面定義.Xmlレポート = "Dummy,レポート : ,0000,015,0270,0582,0000,0000,0999,00001,0000,レポート　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レポート番号を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0480,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"


        ' Check box layout: position 1 is the group flag, 2 the caption, and 3 to 6 the location
        ' and size. Positions 7 to 30 hold six blocks of four: enabled flag, X, Y and caption. "1"
        ' and "0" convert to True and False. Group 1's first two boxes are the individual-store
        ' and store-total choices.
        mXml画面定義.Xmlチェック1 = "Dummy,1,プリント店舗,270,480,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,プリント店舗,192,400,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"

        mXml画面定義.Xmlラジオ1 = "　Dummy,0,プリント明細,270,480,590,062,1,152,024,部門別  ,1,388,024,分類別  ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,"

        ' Radio group 2 lists the six periods in the order Fncデータ取得実行 maps rbn2_1 to rbn2_6 onto
        ' gintRbnFlag2 values 1 to 6: day, week, month, quarter, year and free period. Its flag 1
        ' lets subCommand_処理 preselect one. The leading full-width space sits only in the ignored
        ' position 0.
        mXml画面定義.Xmlラジオ2 = "　Dummy,1,期間指定    ,030,114,220,300,1,060,040,日 次   ,1,060,080,週      ,1,060,120,月　次  ,1,060,160,４半期  ,1,060,200,年　次  ,1,060,240,期間指定,"
        ' Header records carry up to 30 captions at positions 1 to 30. fncCSV_Write_Title uses
        ' only the first four captions of record A: store, store name, department and department
        ' name.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,店舗,店舗名称,部門,部門名称,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,部門    ,売上数量,客点数  ,客数    ,      　,売上金額,客単価  ,点単価  ,粗利額  ,粗利率  ,売上予算対比,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xml帳票ヘッダーC = "Dummy,部門名称,前年対比,構成比　,前年対比,構成比　,前年対比,        ,構成比　,前年対比,構成比　,粗利予算対比,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xmlプリンター = ""
        ' Saves the defaults with the same serializer and encoding used for reading, so the next
        ' start loads this file instead of rebuilding it.
        Dim sw As StreamWriter = New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(sw, mXml画面定義)
        sw.Close()
    End Sub
    '*************************************
    'ITEM値移送処理
    '*************************************
    Private Sub subXml_to_項目Data()
        Dim dataArry As String() '
        '取得：初期化
        gudt項目Data(0).mintHome = 14 'タイトル

        ' Each record goes to a fixed slot: title 0, store 1, year-month 2, date 3, and so on up
        ' to register 15. Other code addresses slots by number, for example 1 for store and 6 for
        ' department, so the order must not change. The Home value of 14 set above is overwritten
        ' by the title record's own Home field.
        dataArry = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(dataArry, 0)

        dataArry = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(dataArry, 1)
        dataArry = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(dataArry, 2)
        dataArry = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(dataArry, 3)
        dataArry = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(dataArry, 4)
        dataArry = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(dataArry, 5)
        dataArry = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(dataArry, 6)
        dataArry = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(dataArry, 7)
        dataArry = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(dataArry, 8)
        dataArry = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(dataArry, 9)
        dataArry = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(dataArry, 10)
        dataArry = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(dataArry, 11)
        dataArry = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(dataArry, 12)
        dataArry = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(dataArry, 13)
        dataArry = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(dataArry, 14)
        dataArry = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(dataArry, 15)


        'チェックボックス
        dataArry = Split(mXml画面定義.Xmlチェック1, ",")
        ' Check box groups and radio groups are stored at indexes 1 and 2; index 0 is not filled
        ' here.
        Call subチェックボックス定義変換処理(dataArry, 1)
        dataArry = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(dataArry, 2)
        'ラジオボックス
        dataArry = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(dataArry, 1)
        dataArry = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(dataArry, 2)

        '帳票ヘッダー
        dataArry = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(dataArry, 1)
        dataArry = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(dataArry, 2)
        dataArry = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(dataArry, 3)
        dataArry = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(dataArry, 4)

        ' The printer name is copied unchanged, so an empty definition value leaves gstrPrinterNm
        ' empty.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Splitting an empty command line still yields one empty element, so gudtCommandData(1)
        ' becomes an empty string rather than staying unset.
        dataArry = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(dataArry)


    End Sub
    '*************************************
    'Command各項目定義変換
    '*************************************
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim iLngC As Integer

        ' Only the first five tokens are kept, in gudtCommandData(1) to (5). Extra tokens are
        ' ignored, and slots without a token keep their earlier values, so "3,abc" sets only
        ' entries 1 and 2.
        For iLngC = 0 To strData.GetUpperBound(0)
            Select Case iLngC
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)

            End Select
        Next
    End Sub

    '*************************************
    '帳票ヘッダー項目定義変換
    '*************************************
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' intI selects header row 1 to 4, records A to D. strData(1) to (30) must exist, so a
        ' record with fewer than 30 commas throws IndexOutOfRangeException.
        With gudt帳票ヘッダー項目Data(intI)

            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub
    '*************************************
    'チェックBOX各項目定義変換
    '*************************************
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudtチェックボックス項目Data(intI)
            ' Needs at least 31 elements. Flags go through CType to Boolean, so "1" and "0" or
            ' "True" and "False" work, but an empty flag field throws InvalidCastException.
            .mintFlag = CType(strData(1), Integer)
            .mstrGbxNm = strData(2)
            .mintLocationX = CType(strData(3), Integer)
            .mintLocationY = CType(strData(4), Integer)
            .mintSizeWidth = CType(strData(5), Integer)
            .mintSizeHeight = CType(strData(6), Integer)

            .mblnchkNm1Flag = CType(strData(7), Boolean)
            .mintchkNm1_X = CType(strData(8), Integer)
            .mintchkNm1_Y = CType(strData(9), Integer)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CType(strData(11), Boolean)
            .mintchkNm2_X = CType(strData(12), Integer)
            .mintchkNm2_Y = CType(strData(13), Integer)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CType(strData(15), Boolean)
            .mintchkNm3_X = CType(strData(16), Integer)
            .mintchkNm3_Y = CType(strData(17), Integer)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CType(strData(19), Boolean)
            .mintchkNm4_X = CType(strData(20), Integer)
            .mintchkNm4_Y = CType(strData(21), Integer)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CType(strData(23), Boolean)
            .mintchkNm5_X = CType(strData(24), Integer)
            .mintchkNm5_Y = CType(strData(25), Integer)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CType(strData(27), Boolean)
            .mintchkNm6_X = CType(strData(28), Integer)
            .mintchkNm6_Y = CType(strData(29), Integer)
            .mstrchkNm6 = strData(30)
        End With
    End Sub

    '*************************************
    'ラジオボックス各項目定義変換
    '*************************************
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Same layout as the check box records. The mblnchkNmN_Chk selections are not part of the
        ' record; subCommand_処理, for example, sets them separately on the print-range form's copy.
        With gudtラジオボックス項目Data(intI)
            .mintFlag = CType(strData(1), Integer)
            .mstrGbxNm = strData(2)
            .mintLocationX = CType(strData(3), Integer)
            .mintLocationY = CType(strData(4), Integer)
            .mintSizeWidth = CType(strData(5), Integer)
            .mintSizeHeight = CType(strData(6), Integer)

            .mblnchkNm1Flag = CType(strData(7), Boolean)
            .mintchkNm1_X = CType(strData(8), Integer)
            .mintchkNm1_Y = CType(strData(9), Integer)
            .mstrchkNm1 = strData(10)
            .mblnchkNm2Flag = CType(strData(11), Boolean)
            .mintchkNm2_X = CType(strData(12), Integer)
            .mintchkNm2_Y = CType(strData(13), Integer)
            .mstrchkNm2 = strData(14)
            .mblnchkNm3Flag = CType(strData(15), Boolean)
            .mintchkNm3_X = CType(strData(16), Integer)
            .mintchkNm3_Y = CType(strData(17), Integer)
            .mstrchkNm3 = strData(18)
            .mblnchkNm4Flag = CType(strData(19), Boolean)
            .mintchkNm4_X = CType(strData(20), Integer)
            .mintchkNm4_Y = CType(strData(21), Integer)
            .mstrchkNm4 = strData(22)
            .mblnchkNm5Flag = CType(strData(23), Boolean)
            .mintchkNm5_X = CType(strData(24), Integer)
            .mintchkNm5_Y = CType(strData(25), Integer)
            .mstrchkNm5 = strData(26)
            .mblnchkNm6Flag = CType(strData(27), Boolean)
            .mintchkNm6_X = CType(strData(28), Integer)
            .mintchkNm6_Y = CType(strData(29), Integer)
            .mstrchkNm6 = strData(30)
        End With
    End Sub

    '*************************************
    '各項目定義変換
    '*************************************
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        ' Fields 1 to 18 are taken in the order of the Xml名称 legend. A blank or non-numeric
        ' Integer field throws, which subXml_画面定義_Read reports as message 90. InitFrom and InitTo
        ' are Long so that 13-digit limits such as 0999999999999 fit.
        With gudt項目Data(intI)

            .mstrName = strData(1)
            .mintFlag = CType(strData(2), Integer)
            .mintKey = CType(strData(3), Integer)
            .mintPosX = CType(strData(4), Integer)
            .mintPosY = CType(strData(5), Integer)
            .mintIndex = CType(strData(6), Integer)
            .mintTabStop = CType(strData(7), Integer)
            .mintHome = CType(strData(8), Integer)
            .mintOrder = CType(strData(9), Integer)
            .mintNoteFlag = CType(strData(10), Integer) 'cbo
            .mstrNoteContents = strData(11)
            .mintToTxtFlag = CType(strData(12), Integer)
            .mlngInitFrom = CType(strData(13), Long)
            .mlngInitTo = CType(strData(14), Long)
            .mintNnsMaxByte = CType(strData(15), Integer)
            .mintCopyFlag = CType(strData(16), Integer)
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)

        End With

    End Sub
#End Region


    'ＩＮ処理
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e
    End Sub
    'frmプロセス状況画面表示前処理
    Public Sub gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲

            ' When Load found a fixed department range in the name table, the department boxes are
            ' disabled and their combo boxes hidden, so that range cannot be edited. Focus then
            ' starts on the store From box.
            If gblnBUMON_Set = True Then
                .txt部門From.Enabled = False
                .txt部門To.Enabled = False
                .cbo部門From.Visible = False
                .cbo部門To.Visible = False
            End If

            .txt店舗From.Focus()
        End With
    End Sub

    '再表示後処理
    Public Sub gFrmプリント範囲_Disp_New_Go()
        With gFrmプリント範囲
            ' After a redisplay, focus returns to the store From box only with the 99999 setting
            ' and a store item flag of 1. In every other case it goes to the date From box, and
            ' the text is selected so it can be typed over.
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                    .txt店舗From.SelectAll()
                Else
                    .txt日付From.Focus()
                    .txt日付From.SelectAll()
                End If
            Else
                .txt日付From.Focus()
                .txt日付From.SelectAll()
            End If
        End With
    End Sub
    '項目の変換処理
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        Dim intIdx As Integer


        With gFrmプリント範囲
            intIdx = e
        End With
    End Sub
    '項目のチェック処理
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        Dim intIdx As Integer


        ' mblnChk_Cancel is cleared after every call, so a cancel set by the print-range form
        ' covers only one focus loss.
        If gFrmプリント範囲 Is Nothing Then
        Else
            With gFrmプリント範囲
                If .mblnChk_Cancel = False Then
                    intIdx = e
                End If
                .mblnChk_Cancel = False
            End With
        End If

    End Sub

    'Radioボタン
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e

        Select Case intIdx
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e

        Select Case intIdx
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e

        Select Case intIdx
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub
    'checkボタン
    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e

        Select Case intIdx
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e

        Select Case intIdx
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select

    End Sub
    '項目のチェック処理
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)
        Dim intIdx As Integer

        intIdx = e
    End Sub
    '*************************************
    '　ＣＳＶ書出処理
    '*************************************
    Private Sub subＣＳＶ書出処理()

        Dim intStatus As Integer

        With gobjCommDB
            ' Puts message 26 in the function panel before the save dialog opens; every panel
            ' message change in this file is followed by cntsubFP_Disp(5).
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With

        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        ' With gintIniCSV_WRITE_Last set to 1, the dialog opens in the folder of the last
        ' successful export; otherwise it opens in the configured CSV folder. The default name is
        ' the space-stripped title, an underscore, gstrPGMID and ".csv".
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        gobjCommDB.pfcCSV_Write_Main()

        '結果の受取
        intStatus = gobjCommDB.mintCSV_Write_Status

        ' Status 0 writes the file, statuses 1 and 2 show messages 21 and 22, and any other value
        ' shows message 20. Only a complete write of the period line, the title row and every data
        ' row shows message 27 and remembers the chosen folder, which FormClosed saves.
        Select Case intStatus
            Case 0
                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

                    End If
                End If
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select

    End Sub
    Private Function fncCSV_Write_Head() As Boolean
        Dim strB1 As String = ""

        ' The period label follows gintRbnFlag2 as set by Fncデータ取得実行; a value outside 1 to 6
        ' leaves strB1 empty.
        Select Case gintRbnFlag2
            Case 1
                '日次
                strB1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(日次)(" & gstrPGMID & ")" & vbCrLf
            Case 2
                '週
                strB1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(週)(" & gstrPGMID & ")" & vbCrLf
            Case 3
                '月次
                strB1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(月次)(" & gstrPGMID & ")" & vbCrLf
            Case 4
                '4半期
                strB1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(4半期)(" & gstrPGMID & ")" & vbCrLf
            Case 5
                '年次
                strB1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(年次)(" & gstrPGMID & ")" & vbCrLf
            Case 6
                '期間
                strB1 = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(期間)(" & gstrPGMID & ")" & vbCrLf
        End Select


        ' The first line is written with False and every later line with True. The title row is
        ' written only after this succeeds, and a failure at either step returns False, so
        ' fncCSV_Write_Item never runs.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strB1) = True Then
            If fncCSV_Write_Title() = True Then
                Return True
            Else
                Return False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function


    Private Function fncCSV_Write_Title() As Boolean
        Dim strData As String
        strData = ""
        Dim intI As Integer
        Dim i As Integer

        ' The title row is the four captions of header record A followed by ten captions from
        ' FncSname_NM_Get, matching the ten URKEI values written per row. Every field, including
        ' the last, is followed by a comma.
        intI = 1
        strData = strData & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm1 & ","
        strData = strData & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm2 & ","
        strData = strData & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm3 & ","
        strData = strData & gudt帳票ヘッダー項目Data(intI).mstrHeaderNm4 & ","

        For i = 1 To 10
            strData = strData & FncSname_NM_Get(i) & ","
        Next

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Return False
        End If
    End Function

    Private Function fncCSV_Write_Item() As Boolean
        Dim cnt As Integer
        cnt = 0

        With gFrmプリント範囲

            ' The progress bar runs from 0 to the row count, advancing one step per written row.
            .CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
            .CntFP.mcntFPintPbar(1) = cnt

            ' The result starts as True and changes only through the early Return False, so an
            ' empty gdtbMain returns True with only the period line and title row written.
            fncCSV_Write_Item = True

            For Each mRow In gdtbMain.Rows
                cnt = cnt + 1
                .CntFP.mcntFPintPbar(1) = cnt
                .CntFP.cntsubFP_Disp(6)

                'データの編集
                mstrData = ""

                ' TENPO 99999 marks the all-store total built by subdtbMainData_Set: its code cell
                ' is left blank and its name cell reads 店舗合計. For store 12, department 5 with only
                ' 1200 in cash, the line is 12, the store name, 5, the department name, 1200 and
                ' nine zeros, each followed by a comma.
                If CType(mRow.Item("TENPO"), Integer) = 99999 Then
                    mstrData = mstrData & "," '店舗ｺｰﾄﾞ
                    mstrData = mstrData & "店舗合計,"
                Else
                    mstrData = mstrData & mRow.Item("TENPO").ToString & ","
                    mstrData = mstrData & gFnc店舗名称取得(CType(mRow.Item("TENPO"), Integer)) & ","
                End If

                mstrData = mstrData & mRow.Item("BUMON").ToString & ","
                mstrData = mstrData & gFnc部門名称取得(CType(mRow.Item("BUMON"), Integer)) & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI1"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI2"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI3"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI4"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI5"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI6"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI7"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI8"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI9"), Decimal), "0") & ","
                mstrData = mstrData & Format(CType(mRow.Item("URKEI10"), Decimal), "0") & ","

                ' Any line that fails to write shows message 20 and ends the loop with False.
                If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, mstrData) = True Then
                Else
                    With gobjCommDB
                        If .FncGET_MSG(20, 20) Then
                            MsgBox(.mstrMsg_1)
                        End If
                    End With
                    Return False
                End If
            Next

        End With

    End Function
#Region "DataTable設定"
    '*************************************
    '主データテーブルの設定
    '*************************************
    Private Sub subMainDataTable_Set()
        'クリア
        gdtbMain.Clear()

        ' gdtbMain holds one row per store and department. The two-column primary key lets
        ' subdtbMainData_Set find the row to add into, and rows with store 99999 carry the
        ' all-store totals.
        Dim cols(1) As DataColumn

        '設定の定義
        cols(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        cols(1) = gdtbMain.Columns.Add("BUMON", GetType(Integer))

        ' 既定値の設定
        gdtbMain.Columns("TENPO").DefaultValue = 0
        ' A default of 0 on every amount column lets subMain_Update add to a fresh row without
        ' first checking for DBNull.
        gdtbMain.Columns("BUMON").DefaultValue = 0

        ' プライマリ キーの設定
        gdtbMain.PrimaryKey = cols


        '構成比の定義
        gdtbMain.Columns.Add("URKEI1", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI1").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI2", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI2").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI3", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI3").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI4", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI4").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI5", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI5").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI6", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI6").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI7", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI7").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI8", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI8").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI9", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI9").DefaultValue = 0

        '構成比の定義
        gdtbMain.Columns.Add("URKEI10", GetType(Decimal))
        '既定値の設定
        gdtbMain.Columns("URKEI10").DefaultValue = 0


    End Sub

    '*************************************
    '売上テーブルの設定
    '*************************************
    Private Sub subITEMDataTable_Set()
        'クリア
        gdtbITEM.Clear()

        ' gdtbITEM keeps one row per date, store, register, slip and department, summing URKEI
        ' over repeated detail lines. subdtbSUB_To_dtbMAIN_Syori reads it as input.
        Dim cols(4) As DataColumn

        '設定の定義
        cols(0) = gdtbITEM.Columns.Add("S_DATE", GetType(Integer))
        cols(1) = gdtbITEM.Columns.Add("TENPO", GetType(Integer))
        cols(2) = gdtbITEM.Columns.Add("REGNO", GetType(Integer))
        cols(3) = gdtbITEM.Columns.Add("DENP", GetType(Integer))
        cols(4) = gdtbITEM.Columns.Add("BUMON", GetType(Integer))


        ' 既定値の設定
        gdtbITEM.Columns("S_DATE").DefaultValue = 0
        gdtbITEM.Columns("TENPO").DefaultValue = 0
        gdtbITEM.Columns("REGNO").DefaultValue = 0
        gdtbITEM.Columns("DENP").DefaultValue = 0
        gdtbITEM.Columns("BUMON").DefaultValue = 0

        ' プライマリ キーの設定
        gdtbITEM.PrimaryKey = cols


        'データ項目
        '【売上】
        gdtbITEM.Columns.Add("URKEI", GetType(Decimal))
        '既定値の設定
        gdtbITEM.Columns("URKEI").DefaultValue = 0


    End Sub

    '*************************************
    'テンダーテーブルの設定
    '*************************************
    Private Sub subTENDERDataTable_Set()
        'クリア
        gdtbTENDER.Clear()

        ' gdtbTENDER keeps one row per date, store, register and slip, with no department column.
        ' It holds the slip's tender amounts split by kind in URKEI1 to 10 and their sum in TOTAL.
        ' Its key matches the first four key columns of gdtbITEM, so each item row can find its
        ' slip's tenders.
        Dim cols(3) As DataColumn

        '設定の定義
        cols(0) = gdtbTENDER.Columns.Add("S_DATE", GetType(Integer))
        cols(1) = gdtbTENDER.Columns.Add("TENPO", GetType(Integer))
        cols(2) = gdtbTENDER.Columns.Add("REGNO", GetType(Integer))
        cols(3) = gdtbTENDER.Columns.Add("DENP", GetType(Integer))

        ' 既定値の設定
        gdtbTENDER.Columns("S_DATE").DefaultValue = 0
        gdtbTENDER.Columns("TENPO").DefaultValue = 0
        gdtbTENDER.Columns("REGNO").DefaultValue = 0
        gdtbTENDER.Columns("DENP").DefaultValue = 0


        ' プライマリ キーの設定
        gdtbTENDER.PrimaryKey = cols

        'データ項目
        '【現金】
        gdtbTENDER.Columns.Add("URKEI1", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI1").DefaultValue = 0

        '【CH】
        gdtbTENDER.Columns.Add("URKEI2", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI2").DefaultValue = 0

        '【切手】
        gdtbTENDER.Columns.Add("URKEI3", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI3").DefaultValue = 0

        '【その他】
        gdtbTENDER.Columns.Add("URKEI4", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI4").DefaultValue = 0

        '【ｸﾚｼﾞｯﾄ】
        gdtbTENDER.Columns.Add("URKEI5", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI5").DefaultValue = 0

        '【商品券】
        gdtbTENDER.Columns.Add("URKEI6", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI6").DefaultValue = 0

        '【共通券】
        gdtbTENDER.Columns.Add("URKEI7", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI7").DefaultValue = 0

        '【ﾎﾟｲﾝﾄ】
        gdtbTENDER.Columns.Add("URKEI8", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI8").DefaultValue = 0

        '【未収】
        gdtbTENDER.Columns.Add("URKEI9", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI9").DefaultValue = 0

        '【釣銭】
        gdtbTENDER.Columns.Add("URKEI10", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("URKEI10").DefaultValue = 0

        '【合計】
        gdtbTENDER.Columns.Add("TOTAL", GetType(Decimal))
        '既定値の設定
        gdtbTENDER.Columns("TOTAL").DefaultValue = 0


    End Sub
#End Region

#Region "データTableへの処理"
    '*************************************
    'dtbData変数の中身より必要な変数を取得する処理
    '*************************************
    Private Sub subdtbData_To_dtbSUB_Syori(ByVal intType As Integer)
        Dim intMCnt As Integer
        Dim intI As Integer
        Dim frm As Frmモニター明細.mFrmモニター明細

        ' Reads the rows gFrmモニター明細 left after its ShowDialog in Fncデータ取得実行: detail lines in
        ' gdtbOutTableM and tender lines in gdtbOutTableT. All detail rows are merged first, then
        ' all tender rows.
        frm = gFrmモニター明細

        intMCnt = frm.gdtbOutTableM.Rows.Count
        For intI = 0 To intMCnt - 1
            subRowDataItem_Syori(frm.gdtbOutTableM.Rows(intI))
        Next


        intMCnt = frm.gdtbOutTableT.Rows.Count
        For intI = 0 To intMCnt - 1
            subRowDataTender_Syori(frm.gdtbOutTableT.Rows(intI))
        Next

        frm = Nothing
    End Sub
    '*************************************
    'dtbData変数の中身より必要な変数を取得する処理
    '*************************************
    Private Sub subRowDataItem_Syori(ByVal dROW As DataRow)
        Dim frmFindRow As DataRow
        Dim strKey() As Object
        ' The five key values must follow gdtbITEM's primary key order (date, store, register,
        ' slip, department), because Rows.Find matches them by position.
        ReDim strKey(4)

        'データ／日付
        gItemData.intS_DATE = dROW("S_DATE")
        '店コード
        gItemData.intTENPO = dROW("TENPO")
        'レジ番号
        gItemData.intREGNO = dROW("REGNO")
        '伝票番号
        gItemData.intDENP = dROW("DENP")

        '部門
        gItemData.intBUMON = dROW("BUMON")

        '【売上】
        gItemData.decUrkei = dROW("URKEIS")


        'Key設定
        strKey(0) = gItemData.intS_DATE
        strKey(1) = gItemData.intTENPO
        strKey(2) = gItemData.intREGNO
        strKey(3) = gItemData.intDENP
        strKey(4) = gItemData.intBUMON

        ' A new key creates a row carrying this line's amount, and a repeated key adds to URKEI.
        ' Two lines of 300 and 200 for the same slip and department leave one row holding 500. The
        ' monitor column URKEIS supplies the amount.
        frmFindRow = gdtbITEM.Rows.Find(strKey)

        If frmFindRow Is Nothing Then
            frmFindRow = gdtbITEM.NewRow
            frmFindRow("S_DATE") = gItemData.intS_DATE
            frmFindRow("TENPO") = gItemData.intTENPO
            frmFindRow("REGNO") = gItemData.intREGNO
            frmFindRow("DENP") = gItemData.intDENP
            frmFindRow("BUMON") = gItemData.intBUMON
            frmFindRow("URKEI") = gItemData.decUrkei
            gdtbITEM.Rows.Add(frmFindRow)
        Else
            frmFindRow("URKEI") = CType(frmFindRow("URKEI"), Decimal) + gItemData.decUrkei
        End If


    End Sub

    '*************************************
    'dtbData変数の中身より必要な変数を取得する処理
    '*************************************
    Private Sub subRowDataTender_Syori(ByVal dROW As DataRow)
        Dim frmFindRow As DataRow
        Dim strKey() As Object
        ' gItemData is shared scratch space. subRowDataTender_Syori_Sub reads intDKUBN and
        ' decUrkei from it, so both must be set before either call below.
        ReDim strKey(3)
        'データ／日付
        gItemData.intS_DATE = dROW("S_DATE")
        '店コード
        gItemData.intTENPO = dROW("TENPO")
        'レジ番号
        gItemData.intREGNO = dROW("REGNO")
        '伝票番号
        gItemData.intDENP = dROW("DENP")
        'データ区分
        gItemData.intDKUBN = dROW("DKUBN")

        '【売上】
        gItemData.decUrkei = dROW("DATA1")


        'Key設定
        strKey(0) = gItemData.intS_DATE
        strKey(1) = gItemData.intTENPO
        strKey(2) = gItemData.intREGNO
        strKey(3) = gItemData.intDENP


        ' The key has no DKUBN, so every tender line of a slip, whatever its kind, is added to the
        ' same row.
        frmFindRow = gdtbTENDER.Rows.Find(strKey)

        If frmFindRow Is Nothing Then
            frmFindRow = gdtbTENDER.NewRow
            frmFindRow("S_DATE") = gItemData.intS_DATE
            frmFindRow("TENPO") = gItemData.intTENPO
            frmFindRow("REGNO") = gItemData.intREGNO
            frmFindRow("DENP") = gItemData.intDENP

            subRowDataTender_Syori_Sub(frmFindRow)

            gdtbTENDER.Rows.Add(frmFindRow)
        Else

            subRowDataTender_Syori_Sub(frmFindRow)

        End If
    End Sub

    '*************************************
    'dtbData変数の中身より必要な変数を取得する処理
    '*************************************
    Private Sub subRowDataTender_Syori_Sub(ByRef FindRow As DataRow)
        With FindRow

            ' DKUBN 1 to 10 picks the URKEI column that receives DATA1, and TOTAL grows on every
            ' call, even for a kind outside 1 to 10. A slip paid 600 with kind 1 and 400 with kind
            ' 5 ends with URKEI1 600, URKEI5 400 and TOTAL 1000.
            Select Case gItemData.intDKUBN
                Case 1
                    '【現金】
                    FindRow("URKEI1") = CType(FindRow("URKEI1"), Decimal) + gItemData.decUrkei
                Case 2
                    '【CH】
                    FindRow("URKEI2") = CType(FindRow("URKEI2"), Decimal) + gItemData.decUrkei
                Case 3
                    '【切手】
                    FindRow("URKEI3") = CType(FindRow("URKEI3"), Decimal) + gItemData.decUrkei
                Case 4
                    '【その他】
                    FindRow("URKEI4") = CType(FindRow("URKEI4"), Decimal) + gItemData.decUrkei
                Case 5
                    '【ｸﾚｼﾞｯﾄ】
                    FindRow("URKEI5") = CType(FindRow("URKEI5"), Decimal) + gItemData.decUrkei
                Case 6
                    '【商品券】
                    FindRow("URKEI6") = CType(FindRow("URKEI6"), Decimal) + gItemData.decUrkei
                Case 7
                    '【共通券】
                    FindRow("URKEI7") = CType(FindRow("URKEI7"), Decimal) + gItemData.decUrkei
                Case 8
                    '【ﾎﾟｲﾝﾄ】
                    FindRow("URKEI8") = CType(FindRow("URKEI8"), Decimal) + gItemData.decUrkei
                Case 9
                    '【未収】
                    FindRow("URKEI9") = CType(FindRow("URKEI9"), Decimal) + gItemData.decUrkei
                Case 10
                    '【釣銭】
                    FindRow("URKEI10") = CType(FindRow("URKEI10"), Decimal) + gItemData.decUrkei
            End Select

            '【合計】
            FindRow("TOTAL") = CType(FindRow("TOTAL"), Decimal) + gItemData.decUrkei

        End With

    End Sub


    '*************************************
    'dtb変数の中身より必要な変数を取得する処理
    '*************************************
    Private Sub subdtbSUB_To_dtbMAIN_Syori()
        Dim intRcnt As Integer
        Dim intI As Integer

        ' Each slip-department row is split and added to gdtbMain. gdtbTENDER must already be
        ' complete, which is why Fncデータ取得実行 calls subdtbData_To_dtbSUB_Syori before this.
        intRcnt = gdtbITEM.Rows.Count
        For intI = 0 To intRcnt - 1
            subRowDataMain_Syori(gdtbITEM.Rows(intI))
        Next


    End Sub

    '*************************************
    'dtb変数の中身より必要な変数を取得する処理
    '*************************************
    Private Sub subRowDataMain_Syori(ByVal dRow As DataRow)

        Dim decMAX As Decimal
        Dim decTotal As Decimal

        Dim frmFindRow As DataRow
        Dim strKey() As Object
        Dim intI As Integer
        Dim intMAX As Integer


        'URKEI配列を初期化
        For intI = 1 To 10
            ' gdecURKEI is global and reused for every row. It is zeroed first so that a row
            ' without a matching tender row contributes only zeros.
            gdecURKEI(intI) = 0
        Next

        'データ／日付
        gItemData.intS_DATE = dRow("S_DATE")
        '店コード
        gItemData.intTENPO = dRow("TENPO")
        'レジ番号
        gItemData.intREGNO = dRow("REGNO")
        '伝票番号
        gItemData.intDENP = dRow("DENP")

        'Key設定
        ReDim strKey(3)
        strKey(0) = gItemData.intS_DATE
        strKey(1) = gItemData.intTENPO
        strKey(2) = gItemData.intREGNO
        strKey(3) = gItemData.intDENP

        ' When the slip has no tender row, the ten parts stay at 0, yet subdtbMainData_Set still
        ' runs, so the store and department row exists with zero amounts.
        frmFindRow = gdtbTENDER.Rows.Find(strKey)

        If frmFindRow Is Nothing Then

        Else 'テンダーが見つかった場合の処理

            '売上額10分割
            For intI = 1 To 10
                ' Splits the department amount by each tender kind's share of the slip's TOTAL.
                ' With URKEI1 600 and URKEI5 400 out of 1000, a 700 amount yields parts near 420
                ' and 280, and 0 for the other eight kinds.
                gdecURKEI(intI) = FncURKEI_Set(intI, frmFindRow, dRow("URKEI"))
            Next

            '再分割チェック
            decTotal = 0
            decMAX = 0
            intMAX = 0
            ' The parts are compared by size, so a return slip's negative parts are chosen as well.
            ' On a tie the lowest tender number wins.
            For intI = 1 To 10

                '最大収集
                If Math.Abs(gdecURKEI(intI)) > decMAX Then
                    intMAX = intI
                    decMAX = Math.Abs(gdecURKEI(intI))
                End If

                decTotal = decTotal + gdecURKEI(intI)
            Next

            ' Each part is computed on its own, so the parts may not add up to the item amount;
            ' the whole difference goes to the largest part. Parts of 333, 333 and 333 against
            ' 1000 total 999, so the first of the three becomes 334.
            If decTotal = CType(dRow("URKEI"), Decimal) Then
            Else
                gdecURKEI(intMAX) = gdecURKEI(intMAX) + (CType(dRow("URKEI"), Decimal) - decTotal)
            End If


        End If


        ' The ten parts reach subdtbMainData_Set through gdecURKEI, so nothing may change that
        ' array between the split above and this call.
        subdtbMainData_Set(dRow("TENPO"), dRow("BUMON"))


    End Sub

    ''' <summary>
    ''' Returns the part of decURKEI that belongs to tender column intI. A zero tender amount
    ''' returns 0 without calling gobj4Out5In. Otherwise URKEI_intI divided by TOTAL passes through
    ''' sub4Out5In with mintInKETA 8, and decURKEI times that result passes through again with
    ''' mintInKETA 0. The second output is the part. The division needs a nonzero TOTAL whenever the
    ''' column is nonzero.
    ''' </summary>
    Private Function FncURKEI_Set(ByVal intI As Integer, ByVal dROW As DataRow, ByVal decURKEI As Decimal) As Decimal
        Dim WK_KE2 As Decimal
        Dim w_Hit As Boolean

        WK_KE2 = 0
        w_Hit = False

        ' gobj4Out5In is shared: its inputs are set and its output read back straight away, so the
        ' two sub4Out5In calls must stay in this order with nothing in between.
        With gobj4Out5In

            .mintInType = 0
            .mintInKETA = 8

            Select Case intI
                Case 1
                    If CType(dROW("URKEI1"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI1"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If
                Case 2
                    If CType(dROW("URKEI2"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI2"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If
                Case 3
                    If CType(dROW("URKEI3"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI3"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If
                Case 4
                    If CType(dROW("URKEI4"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI4"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If

                Case 5
                    If CType(dROW("URKEI5"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI5"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If

                Case 6
                    If CType(dROW("URKEI6"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI6"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If

                Case 7
                    If CType(dROW("URKEI7"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI7"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If

                Case 8
                    If CType(dROW("URKEI8"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI8"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If

                Case 9
                    If CType(dROW("URKEI9"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI9"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If

                Case 10
                    If CType(dROW("URKEI10"), Decimal) = 0 Then
                    Else
                        w_Hit = True
                        .mdecInData = CType(dROW("URKEI10"), Decimal) / CType(dROW("TOTAL"), Decimal)
                    End If


            End Select

            ' When w_Hit is False the function's return value is never assigned, so the call
            ' returns Decimal's default of 0.
            If w_Hit = False Then
                WK_KE2 = 0
            Else

                .sub4Out5In()

                WK_KE2 = .mdecOutData

                .mintInType = 0
                .mintInKETA = 0
                .mdecInData = decURKEI * WK_KE2

                .sub4Out5In()

                FncURKEI_Set = .mdecOutData
            End If
        End With
    End Function
    '*************************************
    'データTableへの設定
    '*************************************
    Private Sub subdtbMainData_Set(ByVal intTenpo As Integer, ByVal intBumon As Integer)
        Dim FindRow As DataRow
        Dim strKey() As Object
        ReDim strKey(1)


        ' gblnItemTenpo adds the parts to the row of the actual store, and gblnAllTenpo adds them
        ' again under store 99999 with the same department. With both flags set, one item updates
        ' two rows. With neither, nothing is recorded, and a run can end in the no-data message.
        If gblnItemTenpo = True Then
            strKey(0) = intTenpo
            strKey(1) = intBumon
            FindRow = gdtbMain.Rows.Find(strKey)


            If FindRow Is Nothing Then 'The row was not found.
                FindRow = gdtbMain.NewRow
                FindRow("TENPO") = intTenpo
                FindRow("BUMON") = intBumon

                ' A new row is filled before Rows.Add, starting from the column defaults of 0.
                subMain_Update(FindRow)

                gdtbMain.Rows.Add(FindRow)
            Else
                subMain_Update(FindRow)
            End If
        End If

        If gblnAllTenpo = True Then
            intTenpo = 99999
            strKey(0) = intTenpo
            strKey(1) = intBumon
            FindRow = gdtbMain.Rows.Find(strKey)

            If FindRow Is Nothing Then 'The row was not found.
                FindRow = gdtbMain.NewRow
                FindRow("TENPO") = intTenpo
                FindRow("BUMON") = intBumon

                subMain_Update(FindRow)

                gdtbMain.Rows.Add(FindRow)

            Else
                subMain_Update(FindRow)
            End If
        End If
    End Sub

    Private Sub subMain_Update(ByRef FindRow As DataRow)
        ' Adds part n of gdecURKEI to column URKEIn for n from 1 to 10; element 0 of the array is
        ' not read.
        FindRow("URKEI1") = CType(FindRow("URKEI1"), Decimal) + gdecURKEI(1)
        FindRow("URKEI2") = CType(FindRow("URKEI2"), Decimal) + gdecURKEI(2)
        FindRow("URKEI3") = CType(FindRow("URKEI3"), Decimal) + gdecURKEI(3)
        FindRow("URKEI4") = CType(FindRow("URKEI4"), Decimal) + gdecURKEI(4)
        FindRow("URKEI5") = CType(FindRow("URKEI5"), Decimal) + gdecURKEI(5)
        FindRow("URKEI6") = CType(FindRow("URKEI6"), Decimal) + gdecURKEI(6)
        FindRow("URKEI7") = CType(FindRow("URKEI7"), Decimal) + gdecURKEI(7)
        FindRow("URKEI8") = CType(FindRow("URKEI8"), Decimal) + gdecURKEI(8)
        FindRow("URKEI9") = CType(FindRow("URKEI9"), Decimal) + gdecURKEI(9)
        FindRow("URKEI10") = CType(FindRow("URKEI10"), Decimal) + gdecURKEI(10)
    End Sub

#End Region

#Region "印刷"
    '******************************************************************
    'プリント範囲：Out（処理開始）
    '******************************************************************
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim intIdx As Integer
        Dim frmRpt As mFrmRptPrint

        Dim intStatus As Integer

        frmRpt = New mFrmRptPrint

        With gFrmプリント範囲
            ' Resets the progress bar to 0 of 20 and clears the panel message before any key is
            ' handled.
            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)


            intIdx = e
            Select Case intIdx

                ' Key 17 opens the settings dialog modally and redraws the function keys after it
                ' closes.
                Case 17 '設定
                    Dim frmSpopID As FrmTY2521_設定
                    frmSpopID = New FrmTY2521_設定
                    frmSpopID.ShowDialog()
                    frmSpopID = Nothing
                    .CntFP.cntsubFP_Disp(1)

                ' F1 takes the operator from the print-range form, closes that form and then this
                ' one; FormClosed then saves the operator to the settings.
                Case 1 'エンドの処理
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()

                ' F5 to F8 follow one pattern: check the input, fetch and aggregate with
                ' Fncデータ取得実行, then output. gintPrintType is set just before the report form opens:
                ' 1 for F5, 2 for F6 with messages 24 and 25 around it, and 3 for F7.
                Case 5
                    '実行条件チェック
                    If fnc実行条件チェック() = True Then

                        If Fncデータ取得実行() = True Then
                            gintPrintType = 1

                            frmRpt.ShowDialog()
                            frmRpt = Nothing
                        End If
                    End If
                Case 6

                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            gintPrintType = 2

                            With gobjCommDB
                                If .FncGET_MSG(24, 24) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            gFrmプリント範囲.CntFP.Refresh()


                            frmRpt.ShowDialog()
                            frmRpt = Nothing

                            With gobjCommDB
                                If .FncGET_MSG(25, 25) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        End If
                    End If

                Case 7

                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            With gobjCommDB
                                If .FncGET_MSG(28, 28) Then
                                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                                End If
                            End With

                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                            ' The report form is shown for PDF only when the save dialog returned
                            ' status 0; subPDFFile_Out has already shown the message for any other
                            ' status.
                            intStatus = subPDFFile_Out()


                            '結果の受取
                            If intStatus = 0 Then
                                gintPrintType = 3
                                frmRpt.ShowDialog()
                                frmRpt = Nothing
                            End If
                        Else
                            ' When Fncデータ取得実行 returns False, for example with no data, F7 clears
                            ' the panel message.
                            With gobjCommDB
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = ""
                            End With
                            .CntFP.cntsubFP_Disp(5)
                        End If
                    End If
                Case 8
                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then

                            subＣＳＶ書出処理()

                        End If
                    End If
            End Select
        End With
    End Sub

    Private Function fnc実行条件チェック() As Boolean
        Dim w_Flag As Boolean

        w_Flag = True
        With gFrmプリント範囲
            ' mblnERR_On, kept by the print-range form, blocks every output and shows message 17.
            If .mblnERR_On Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                w_Flag = False
                Exit Function
            End If

            ' These lines only ever set the flags to True. Fncデータ取得実行 reassigns both from the same
            ' check boxes, and its values are the ones used.
            If .chk1_1.Checked = True Then
                gblnItemTenpo = True
            End If

            If .chk1_2.Checked = True Then
                gblnAllTenpo = True
            End If

        End With

        Return w_Flag

    End Function

    Private Sub subモニター明細_共通項目作成()

        With gFrmモニター明細
            '店舗
            If gudt項目Data(1).mintFlag = 0 Then
            Else
                ' Store filter gPara基本(3): a store item flag of 0 adds nothing here. With the
                ' 99999 setting, flag 10 or 11 uses the free store list; otherwise a range of 0 to
                ' 99999 or more disables the filter, and a narrower range is applied as typed.
                ' Without the 99999 setting the filter is fixed to the configured store. Blank
                ' text throws in CType.
                If gintIni処理店舗 = 99999 Then
                    If gudt項目Data(1).mintFlag = 10 Or gudt項目Data(1).mintFlag = 11 Then
                        Call sub店舗_範囲_To_集計()
                    Else
                        If CType(gFrmプリント範囲.txt店舗From.Text, Long) = 0 And CType(gFrmプリント範囲.txt店舗To.Text, Long) >= 99999 Then
                            .gPara基本(3).blnWhereFlag = False
                        Else
                            .gPara基本(3).blnWhereFlag = True
                            .gPara基本(3).lngFrom = CType(gFrmプリント範囲.txt店舗From.Text, Long)
                            .gPara基本(3).lngTo = CType(gFrmプリント範囲.txt店舗To.Text, Long)
                        End If
                    End If
                Else
                    .gPara基本(3).blnWhereFlag = True
                    .gPara基本(3).lngFrom = gintIni処理店舗
                    .gPara基本(3).lngTo = gintIni処理店舗
                End If

            End If

            '部門
            If gudt項目Data(6).mintFlag <> 0 Then

                ' Department filter gPara基本(6): flag 10 or 11 uses the free department list, and a
                ' range of 0 to 9999 or more leaves the filter as subPara_new left it. Otherwise
                ' ToTxtFlag 1 applies From to To, and any other value filters on the From
                ' department alone, so From 5 gives 5 to 5.
                If gudt項目Data(6).mintFlag = 10 Or gudt項目Data(6).mintFlag = 11 Then
                    Call sub部門_範囲_To_集計()
                Else

                    If (CType(gFrmプリント範囲.txt部門From.Text, Long) = 0) And _
                        (CType(gFrmプリント範囲.txt部門To.Text, Long) >= 9999) Then

                    Else '全体からの選択じゃない場合だけ
                        .gPara基本(6).blnWhereFlag = True
                        If gudt項目Data(6).mintToTxtFlag = 1 Then
                            .gPara基本(6).lngFrom = CType(gFrmプリント範囲.txt部門From.Text, Long)
                            .gPara基本(6).lngTo = CType(gFrmプリント範囲.txt部門To.Text, Long)
                        Else '単一の場合
                            .gPara基本(6).lngFrom = CType(gFrmプリント範囲.txt部門From.Text, Long)
                            .gPara基本(6).lngTo = CType(gFrmプリント範囲.txt部門From.Text, Long)
                        End If
                    End If

                End If
            End If
        End With
    End Sub

    Private Sub sub店舗_範囲_To_集計()
        Dim intI As Integer
        Dim intCount As Integer
        Dim intJ As Integer

        intCount = gFrmプリント範囲.gFrm店舗選択.mintTenpo_Max
        With gFrmモニター明細
            intJ = -1
            .gPara基本(3).blnWhereFlag = True

            ' Builds a packed list of the ticked store codes. ReDim to -1 makes it empty, each
            ' ticked entry grows it by one with Preserve, and mintTENPO_Free_MAX always equals the
            ' count so far. Codes 10, 20 and 30 ticked true, false, true give {10, 30} with a
            ' count of 2. No ticks leave the list empty while the filter stays on.
            ReDim .mudtTENPO_SET(-1)
            .mintTENPO_Free_MAX = 0
            .mblnTenpoFree = True

            For intI = 0 To intCount - 1
                If gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).blnTSEL = True Then
                    intJ = intJ + 1
                    .mintTENPO_Free_MAX = intJ + 1
                    ReDim Preserve .mudtTENPO_SET(intJ)
                    .mudtTENPO_SET(intJ) = gFrmプリント範囲.gFrm店舗選択.mudtTENPO_SET(intI).intCd
                End If
            Next

        End With

    End Sub

    Private Sub sub部門_範囲_To_集計()
        Dim intI As Integer
        Dim intCount As Integer
        Dim intJ As Integer

        intCount = gFrmプリント範囲.gFrm部門選択.mintBumon_Max
        With gFrmモニター明細
            intJ = -1
            .gPara基本(6).blnWhereFlag = True

            ' Same packing as sub店舗_範囲_To_集計, here for the ticked codes of the department
            ' selection form.
            ReDim .mudtBUMON_SET(-1)
            .mintBUMON_Free_MAX = 0
            .mblnBumonFree = True

            For intI = 0 To intCount - 1
                If gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).blnBSEL = True Then
                    intJ = intJ + 1
                    .mintBUMON_Free_MAX = intJ + 1
                    ReDim Preserve .mudtBUMON_SET(intJ)
                    .mudtBUMON_SET(intJ) = gFrmプリント範囲.gFrm部門選択.mudtBUMON_SET(intI).intCd
                End If
            Next

        End With

    End Sub

    '*************************************
    '　ＰＤＦ書出処理
    '*************************************
    Private Function subPDFFile_Out() As Integer

        Dim intStatus As Integer


        ' Reuses gobjCommDB's CSV save-dialog fields for the PDF file: the title, the configured
        ' PDF folder with no last-folder option, and the name title_PGMID.PDF.
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"

        gobjCommDB.pfcCSV_Write_Main()

        '結果の受取
        intStatus = gobjCommDB.mintCSV_Write_Status


        ' Status 0 shows message 29, while 1, 2 and anything else show messages 21, 23 and 20. The
        ' status is returned, so gFrmプリント範囲_Out shows the report only on 0.
        Select Case intStatus
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select


        Return intStatus

    End Function
#End Region

#Region "Fncデータ取得実行() As Boolean"
    Private Function Fncデータ取得実行() As Boolean

        Dim w_Flag As Boolean
        Dim Dstart_Date As Long
        Dim Dend_Date As Long

        Dim strSortOrder As String
        Dim dtTable As DataTable
        Dim dvDataView As DataView
        Dim drvRowView As DataRowView

        w_Flag = True

        ' The final order of gdtbMain is by store, then by department.
        strSortOrder = " TENPO , BUMON "
        Dstart_Date = 0
        Dend_Date = 0

        With gFrmプリント範囲
            ' Progress runs in five steps: 1 at start, 2 with the filters set, 3 after slips are
            ' merged, 4 after the main rows are built, and 5 after sorting.
            .CntFP.mcntFPintPbar(0) = 5

            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)

            With gobjCommDB
                If .FncGET_MSG(37, 37) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            End With


            ' These two flags decide which rows subdtbMainData_Set writes: per store, the 99999
            ' total, or both.
            gblnItemTenpo = gFrmプリント範囲.chk1_1.Checked
            gblnAllTenpo = gFrmプリント範囲.chk1_2.Checked

            ' Maps the period options in screen order to 1 to 6; if none is checked, gintRbnFlag2
            ' keeps the value from the previous run.
            If gFrmプリント範囲.rbn2_1.Checked = True Then
                gintRbnFlag2 = 1
            ElseIf gFrmプリント範囲.rbn2_2.Checked = True Then
                gintRbnFlag2 = 2
            ElseIf gFrmプリント範囲.rbn2_3.Checked = True Then
                gintRbnFlag2 = 3
            ElseIf gFrmプリント範囲.rbn2_4.Checked = True Then
                gintRbnFlag2 = 4
            ElseIf gFrmプリント範囲.rbn2_5.Checked = True Then
                gintRbnFlag2 = 5
            ElseIf gFrmプリント範囲.rbn2_6.Checked = True Then
                gintRbnFlag2 = 6
            End If
            gintRbn2_Type = gintRbnFlag2

            'クリア
            gdtbMain.Clear()
            ' All three working tables are emptied, so each key press aggregates from scratch
            ' instead of adding to the previous run.
            gdtbITEM.Clear()
            gdtbTENDER.Clear()

            '日付管理クラスにパラメータをセット
            gobj日付管理.mint週開始 = gintIni週開始曜日
            gobj日付管理.mint期首 = gint期首
            gobj日付管理.mint締日 = gint締日

            ' Removing the slashes turns date text of the form yyyy/MM/dd into the number
            ' yyyyMMdd. Start and end both get the From date, and the two calls below fill the
            ' week, month, quarter and year bounds used by the Select Case further down.
            gobj日付管理.mintStartDate = Replace(.txt日付From.Text, "/", "")
            gobj日付管理.mintEndDate = Replace(.txt日付From.Text, "/", "")

            '日付から日付期間を定義する
            gobj日付管理.Fnc日付範囲取得()
            '日付から年月期間を定義する
            gobj日付管理.Fnc年月範囲取得()

            '数を取る
            mdecRec_Cnt = 0

            ' A title item flag of 1 or 2 pre-fills gdtbMain through gobjBumon, and flag 2 also
            ' passes the department From and To. With the default title flag of 0 neither branch
            ' runs and gdtbMain starts empty. Without the 99999 setting, the store From value is
            ' passed as both bounds.
            If gudt項目Data(0).mintFlag = 1 Then
                gobjBumon.mintKaisya = gintIni会社
                'テンポラリーテーブルにデータセット
                If gintIni処理店舗 = 99999 Then
                    gobjBumon.FncBUMON_DataTable_Get(gdtbMain, gblnItemTenpo, gblnAllTenpo, CType(.txt店舗From.Text, Integer), CType(.txt店舗To.Text, Integer))
                Else
                    gobjBumon.FncBUMON_DataTable_Get(gdtbMain, gblnItemTenpo, gblnAllTenpo, CType(.txt店舗From.Text, Integer), CType(.txt店舗From.Text, Integer))
                End If
            End If
            If gudt項目Data(0).mintFlag = 2 Then
                gobjBumon.mintKaisya = gintIni会社
                'テンポラリーテーブルにデータセット
                If gintIni処理店舗 = 99999 Then
                    gobjBumon.FncBUMON_DataTable_Get_A(gdtbMain, gblnItemTenpo, gblnAllTenpo, CType(.txt店舗From.Text, Integer), CType(.txt店舗To.Text, Integer), CType(.txt部門From.Text, Integer), CType(.txt部門To.Text, Integer))
                Else
                    gobjBumon.FncBUMON_DataTable_Get_A(gdtbMain, gblnItemTenpo, gblnAllTenpo, CType(.txt店舗From.Text, Integer), CType(.txt店舗From.Text, Integer), CType(.txt部門From.Text, Integer), CType(.txt部門To.Text, Integer))
                End If

            End If

            '期間チェックをする
            Select Case gintRbnFlag2
                ' Day (1) and free period (6) come straight from the text boxes, day using the
                ' From date for both ends. Week through year use the bounds computed by gobj日付管理.
                ' A day run on yyyy/MM/dd searches yyyyMMdd to yyyyMMdd.
                Case 1
                    Dstart_Date = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
                    Dend_Date = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
                Case 2
                    Dstart_Date = gobj日付管理.mintStart週日付
                    Dend_Date = gobj日付管理.mintEnd週日付
                Case 3
                    Dstart_Date = gobj日付管理.mintStart月日付
                    Dend_Date = gobj日付管理.mintEnd月日付
                Case 4
                    Dstart_Date = gobj日付管理.mintStart４半日付
                    Dend_Date = gobj日付管理.mintEnd４半日付
                Case 5
                    Dstart_Date = gobj日付管理.mintStart年日付
                    Dend_Date = gobj日付管理.mintEnd年日付
                Case 6
                    Dstart_Date = Replace(gFrmプリント範囲.txt日付From.Text, "/", "")
                    Dend_Date = Replace(gFrmプリント範囲.txt日付To.Text, "/", "")
            End Select

            .CntFP.mcntFPintPbar(1) = 2
            .CntFP.cntsubFP_Disp(6)
            'データ取得処理

            With gFrmモニター明細

                'パラメータクリア
                .subPara_new()

                ' The monitor form is configured in order: parameters cleared, then the common
                ' store and department filters, then the date range, filters 18 and 28 with ranges
                ' 1 to 2 and 1 to 10, and finally the columns to fetch.
                .gintBaraType = 0
                .gintTABLE = 34


                .gblnGeT明細 = True
                .gblnGet合計 = True
                .gblnFrmDisp = True

                '共通項目を作成する
                Call subモニター明細_共通項目作成()

                '日付範囲
                .gPara基本(1).blnWhereFlag = True
                .gPara基本(1).lngFrom = Dstart_Date
                .gPara基本(1).lngTo = Dend_Date

                '業態コード（1,2）
                .gPara基本(18).blnWhereFlag = True
                .gPara基本(18).lngFrom = 1
                .gPara基本(18).lngTo = 2

                'func区分
                .gPara基本(28).blnWhereFlag = True
                .gPara基本(28).lngFrom = 1
                .gPara基本(28).lngTo = 10


                '明細

                .gPara取得M(2).blnGetFlag = True    '部門コード
                ' The columns requested here must supply everything that subRowDataItem_Syori and
                ' subRowDataTender_Syori read by name, such as BUMON, REGNO, DENP and DKUBN.
                .gPara取得M(3).blnGetFlag = True    '売上
                .gPara取得M(4).blnGetFlag = True    '点数
                .gPara取得M(10).blnGetFlag = True    'ＢＤＳ切り分け部門コード
                .gPara取得M(16).blnGetFlag = True   'レジ番号
                .gPara取得M(35).blnGetFlag = True    '伝票番号


                .gPara取得T(15).blnGetFlag = True   'データ区分

                ' Modal, so the merging below reads gdtbOutTableM and gdtbOutTableT only after
                ' this form has closed.
                .ShowDialog()

            End With


            'dtbDataをdtbSUBにセット

            '主データ取得
            '売上・テンダー取得
            Call subdtbData_To_dtbSUB_Syori(1)

            .CntFP.mcntFPintPbar(1) = 3
            .CntFP.cntsubFP_Disp(6)


            '主データ作成
            Call subdtbSUB_To_dtbMAIN_Syori()


            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(6)


            'データソート
            dvDataView = gdtbMain.DefaultView
            dtTable = gdtbMain.Clone
            dvDataView.Sort = strSortOrder

            For Each drvRowView In dvDataView
                dtTable.ImportRow(drvRowView.Row)
            Next

            gdtbMain.Clear()

            gdtbMain = dtTable



            .CntFP.mcntFPintPbar(1) = 5
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            .CntFP.Refresh()

            mdecRec_Cnt = gdtbMain.Rows.Count

            ' No rows after aggregation, for example with both store check boxes cleared, shows
            ' message 15 and returns False, so no output follows.
            If mdecRec_Cnt = 0 Then
                SubNo_Data()
                w_Flag = False
            End If

        End With

        Return w_Flag

    End Function
#End Region

#Region "データ無し"
    Private Sub SubNo_Data()
        With gobjCommDB
            ' Only when message 15 exists does focus go back to the store From box if it is
            ' enabled, otherwise to the date box, and the progress bar reset to 0.
            If .FncGET_MSG(15, 15) Then
                MsgBox(.mstrMsg_1)

                If gFrmプリント範囲.txt店舗From.Enabled = True Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

            End If
        End With
    End Sub
#End Region

End Class
