'*************************************
'共通変数・共通関数
'*************************************
Public Module modGlobal

    ''' <summary>
    ''' Program identifier kept as a fixed string.
    ''' </summary>
    Public gstrPGMID As String = "TY2521"

    '共通クラス・マスタ
    Public gobjCommDB As New clsCommDB
    ''' <summary>
    ''' One instance of each master class is created when the module is first used and shared by the
    ''' whole program.
    ''' </summary>
    Public gobjTenpo As New clsTenpo
    Public gobjDbnri As New clsMaster
    Public gobjBunri As New clsMaster
    Public gobjBumon As New clsBumon
    Public gobjTanto As New clsMaster
    Public gobjSiire As New clsMaster
    Public gobjMaker As New clsMaster
    Public gobjSyohn As New clsMaster
    Public gobjKmf As New clsMaster
    Public gobjClass As New clsMaster
    Public gobjEigyo As New clsMaster
    Public gobjSname As New clsSname
    Public gobjRegmf As New clsMaster
    Public gobjSystm As New clsSystm
    Public gobj4Out5In As New cls4Out5In
    Public gobj日付管理 As New cls日付管理

    'フォーム
    Public gFrmMs_Get As New mFrmMs_Get
    ''' <summary>
    ''' A single form instance is reused. Its VisibleChanged handler fetches again on every showing,
    ''' so callers reset it with subPara_new before setting new parameters.
    ''' </summary>
    Public gFrmモニター明細 As New Frmモニター明細.mFrmモニター明細
    Public gFrmプリント範囲 As New mFrmプリント範囲

    '共有コネクション
    Public mcnnMate As New Npgsql.NpgsqlConnection

    '初期設定
    Public gintIni会社 As Integer
    ''' <summary>
    ''' Initial settings. SubSNAME_Get uses gintIni会社 as the company key for every name lookup.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String = ""
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String = ""
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String = ""
    Public gstrIniCSV_READ_PATH As String = ""
    Public gstrIniCSV_READ_PATHLast As String = ""
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String = ""
    Public gstrIniCSV_WRITE_PATHLast As String = ""
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String = ""
    Public gstrIniPDF_PATH As String = ""
    Public gstrIniLOG_PATH As String = ""
    Public gstrIniLOG As String = ""
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String = ""
    Public gintIni週開始曜日 As Integer
    Public gintIniTotalPage As Integer

    '状態
    Public gstrVER As String = ""
    Public gstrAPL_PATH As String = ""
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gHeaderTitle As String = ""
    Public gstrPrinterNm As String = ""
    Public gintPrintType As Integer
    Public gintBUMON_S As Integer
    Public gintBUMON_E As Integer
    Public gblnBUMON_Set As Boolean
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean
    Public gintRbnFlag2 As Integer
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer

    'Ｆキー色
    Public gcolB表示 As Color = Color.LightSkyBlue
    ''' <summary>
    ''' Each B/F pair gives the back and fore colour for one output mode: display, immediate print,
    ''' PDF and CSV.
    ''' </summary>
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black

    'データテーブル
    Public gdtbMain As New DataTable
    ''' <summary>
    ''' Program-wide result tables, separate from the ones the detail form fills.
    ''' </summary>
    Public gdtbITEM As New DataTable
    Public gdtbTENDER As New DataTable
    ''' <summary>
    ''' Key fields of one sales row together with its amount.
    ''' </summary>
    Public gItemData As udtItemData
    ''' <summary>
    ''' Declared with upper bound 10, so it holds 11 amounts, indexes 0 to 10.
    ''' </summary>
    Public gdecURKEI(10) As Decimal

    '画面定義
    Public gudt項目Data(23) As udt項目Data
    ''' <summary>
    ''' Bounds are upper indexes, so gudt項目Data holds 24 screen items and the header array 5
    ''' entries.
    ''' </summary>
    Public gudtCommandData(5) As udtCommandData
    Public gudtチェックボックス項目Data(3) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data

    'テンダー種別（その他名 主コード）
    Public Const gintSNAME_TENDER As Integer = 2521
    ''' <summary>
    ''' Filled by SubSNAME_Get at indexes 1 to 10. Until it runs, the names are Nothing and the
    ''' flags False.
    ''' </summary>
    Private mstrSname_NM(10) As String
    Private mblnSname_Set(10) As Boolean

    Public Structure udtItemData
        Public intS_DATE As Integer
        Public intTENPO As Integer
        Public intREGNO As Integer
        Public intDENP As Integer
        Public intBUMON As Integer
        Public intDKUBN As Integer
        Public decUrkei As Decimal
    End Structure

    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    ''' <summary>
    ''' Group box layout with up to six check or radio items, each with its own flag, position,
    ''' caption and checked state.
    ''' </summary>
    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
        Public mstrchkNm7 As String
        Public mstrchkNm8 As String
    End Structure

    ''' <summary>
    ''' Thirty header captions for one report header definition.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure

    '*************************************
    '店舗名称取得（無い場合は""）
    '*************************************
    Public Function gFnc店舗名称取得(ByVal intTenpo As Integer) As String
        ' Delegates to the shared gobjTenpo instance, so the result for an unknown code comes from
        ' FncName_Get.
        Return gobjTenpo.FncName_Get(intTenpo)
    End Function

    '*************************************
    '部門名称取得（無い場合は""）
    '*************************************
    Public Function gFnc部門名称取得(ByVal intBumon As Integer) As String
        Return gobjBumon.FncName_Get(intBumon)
    End Function

    '*************************************
    'テンダー種別（その他名）読込
    '*************************************
    Public Sub SubSNAME_Get()
        Dim intI As Integer

        ' Slot 0 of mudtSNAME serves as both request and result. The keys are written again on
        ' every pass, and the name is copied out before the next lookup overwrites it.
        With gobjSname
            For intI = 1 To 10
                .mudtSNAME(0).mintKAISYA = gintIni会社
                .mudtSNAME(0).mintMAIN = gintSNAME_TENDER
                .mudtSNAME(0).mlngSUB = intI
                If .fncその他名_get() = True Then
                    mstrSname_NM(intI) = .mudtSNAME(0).mstrNAME
                    ' The display flag is set only when VALUE1 is exactly 1, so a value of 2 or 0
                    ' hides that tender type.
                    mblnSname_Set(intI) = (.mudtSNAME(0).mdecVALUE1 = 1)
                Else
                    ' A failed lookup clears the entry, so a type removed since the last load does
                    ' not keep its old name or flag.
                    mstrSname_NM(intI) = ""
                    mblnSname_Set(intI) = False
                End If
            Next
        End With
    End Sub

    'テンダー種別の見出し
    Public Function FncSname_NM_Get(ByVal intI As Integer) As String
        ' intI must be 0 to 10, or an IndexOutOfRangeException is thrown.
        Return mstrSname_NM(intI)
    End Function

    'テンダー種別の表示有無
    Public Function FncSname_Set_Get(ByVal intI As Integer) As Boolean
        ' Reports False for any type not loaded or not flagged, including every type before
        ' SubSNAME_Get runs.
        Return mblnSname_Set(intI)
    End Function

End Module
