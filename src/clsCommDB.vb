Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Npgsql

'*************************************
'共通クラス（初期設定・DB接続・メッセージ・ＣＳＶ書出）
'*************************************
Public Class clsCommDB

    ''' <summary>
    ''' Common services object. It loads and writes back the Shift_JIS settings XML under mstrPATH,
    ''' keeps the print sequence file, opens the PostgreSQL connection from the Xmlオラクル field, reads
    ''' the server date and time and message texts, and picks and writes a CSV file. mstrPATH must
    ''' be set before pfc共通開始. pfcDBOpen depends on the settings it loads, and pfcGetSysdate and
    ''' FncGET_MSG depend on the connection pfcDBOpen opens. pfcCSV_Write_Main leaves a status and a
    ''' file name that callers check before calling pfcCSV_Write_Item.
    ''' </summary>
    Public mstrPATH As String = ""
    Public Xml初期設定 As XmlIniData
    ''' <summary>
    ''' Replaced by a new connection in pfcDBOpen; the initial instance has no connection string.
    ''' </summary>
    Public mcnnMate As New NpgsqlConnection

    ''' <summary>
    ''' yyyymmdd as an integer, and mintSYSDATE_Time is hhmmss; both are filled by pfcGetSysdate.
    ''' </summary>
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String = ""

    Public mstrCSV_Write_Title As String = ""
    Public mstrCSV_Write_Path As String = ""
    Public mstrCSV_Write_Name As String = ""
    Public mstrCSV_Write_Filter As String = ""
    Public mstrCSV_Write_Filter_Chk As String = ""
    Public mstrCSV_Write_File_Name As String = ""
    ''' <summary>
    ''' 0 chosen, 1 cancelled, 2 wrong extension, 9 any exception, as set by pfcCSV_Write_Main.
    ''' </summary>
    Public mintCSV_Write_Status As Integer

    ''' <summary>
    ''' 印刷シーケンス（1～999）。帳票を出力するごとに psbPrintSEQ_Up で進み、INI\PRINTSEQ.txt に残る。
    ''' </summary>
    Public mintPrintSEQ_999 As Integer

    ''' <summary>
    ''' 保存ダイアログを開く処理。テストはここに自分の応答を入れる。
    ''' </summary>
    Public mfncSaveDialog As Func(Of SaveFileDialog, DialogResult) = Function(dlg) dlg.ShowDialog()

    Private Const M_INI_FILE As String = "\INI\共通設定.xml"
    Private Const M_SEQ_FILE As String = "\INI\PRINTSEQ.txt"
    ''' <summary>
    ''' Used for the settings file as well as for every CSV line.
    ''' </summary>
    Private mShift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private mserializer As New XmlSerializer(GetType(XmlIniData))

    '*************************************
    '共通設定XMLデータ
    '*************************************
    Public Structure XmlIniData
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public XmlTotalPage As String
    End Structure

    '*************************************
    '共通開始（初期設定の読込）
    '*************************************
    Public Function pfc共通開始(ByVal objFrm As Object) As Boolean
        Dim strFile As String = mstrPATH & M_INI_FILE

        ' A missing settings file returns False and leaves Xml初期設定 unchanged.
        If Not File.Exists(strFile) Then
            Return False
        End If
        Try
            Using sr As New StreamReader(strFile, mShift_JIS)
                Xml初期設定 = CType(mserializer.Deserialize(sr), XmlIniData)
            End Using
        Catch ex As Exception
            ' Any read or XML error returns False, and the sequence file is then not read.
            Return False
        End Try

        If File.Exists(mstrPATH & M_SEQ_FILE) Then
            ' A non-numeric file sets the counter to 0, so the next psbPrintSEQ_Up gives 1. A
            ' missing file leaves the counter as it was.
            Integer.TryParse(File.ReadAllText(mstrPATH & M_SEQ_FILE).Trim, mintPrintSEQ_999)
        End If
        Return True
    End Function

    '*************************************
    '共通終了（初期設定の書戻し）
    '*************************************
    Public Sub psb共通終了()
        ' Overwrites the settings file with the current Xml初期設定, including any changes made while
        ' running. Write errors are not caught here.
        Using sw As New StreamWriter(mstrPATH & M_INI_FILE, False, mShift_JIS)
            mserializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    '*************************************
    '印刷シーケンスを進める（999の次は1）
    '*************************************
    Public Sub psbPrintSEQ_Up()
        ' Wraps within 1..999: 0 becomes 1, 998 becomes 999, and 999 becomes 1. The file is
        ' rewritten on every step.
        mintPrintSEQ_999 = mintPrintSEQ_999 Mod 999 + 1
        File.WriteAllText(mstrPATH & M_SEQ_FILE, CStr(mintPrintSEQ_999))
    End Sub

    '*************************************
    'ＤＢ接続
    '*************************************
    Public Function pfcDBOpen() As Boolean
        Try
            ' Any failure in building or opening the connection returns False; the field still
            ' holds the new connection object.
            mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '*************************************
    'ＤＢの日付・時刻取得
    '*************************************
    Public Sub pfcGetSysdate()
        ' Uses the server's now(), so the values follow the database clock and not the local one.
        ' An open connection is required, and errors propagate.
        Using cmd As New NpgsqlCommand("SELECT to_char(now(), 'YYYYMMDD'), to_char(now(), 'HH24MISS')", mcnnMate)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                rdr.Read()
                mintSYSDATE = CInt(rdr.GetString(0))
                mintSYSDATE_Time = CInt(rdr.GetString(1))
            End Using
        End Using
    End Sub

    '*************************************
    'メッセージ取得（mstrMsg_1へ）
    '*************************************
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        ' Returns the text of the lowest message number in the range. For example, 100–199 with
        ' rows 105 and 120 gives 105.
        Using cmd As New NpgsqlCommand("SELECT msg FROM msg_mst WHERE msgno BETWEEN @f AND @t ORDER BY msgno LIMIT 1", mcnnMate)
            cmd.Parameters.AddWithValue("f", intFrom)
            cmd.Parameters.AddWithValue("t", intTo)
            Dim obj As Object = cmd.ExecuteScalar()
            ' With no matching row, the result is False and mstrMsg_1 keeps its previous text.
            If obj Is Nothing Then
                Return False
            End If
            mstrMsg_1 = CStr(obj)
        End Using
        Return True
    End Function

    '*************************************
    'ＣＳＶ書出ファイル選択
    ' 0:選択 1:キャンセル 2:拡張子違い 9:その他
    '*************************************
    Public Sub pfcCSV_Write_Main()
        ' Cleared first so that a cancel or error leaves no stale file name.
        mstrCSV_Write_File_Name = ""
        Try
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                ' A remembered folder that no longer exists is skipped, and the dialog opens in
                ' its default folder.
                If Directory.Exists(mstrCSV_Write_Path) Then
                    dlg.InitialDirectory = mstrCSV_Write_Path
                End If
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' No overwrite prompt is shown; the first pfcCSV_Write_Item call with blnAppend
                ' False replaces the file anyway.
                dlg.OverwritePrompt = False

                If mfncSaveDialog(dlg) <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Exit Sub
                End If
                mstrCSV_Write_File_Name = dlg.FileName
            End Using

            ' The comparison ignores case, and the check value needs the dot because GetExtension
            ' includes it. For example, "a.CSV" against ".csv" passes.
            If String.Compare(Path.GetExtension(mstrCSV_Write_File_Name), mstrCSV_Write_Filter_Chk, True) <> 0 Then
                mintCSV_Write_Status = 2
                Exit Sub
            End If
            ' The chosen folder becomes the starting folder for the next dialog.
            mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
            mintCSV_Write_Status = 0
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
    End Sub

    '*************************************
    'ＣＳＶ１行書出（Shift_JIS）
    '*************************************
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            ' Opens and closes the file on each line; blnAppend False truncates it first, and True
            ' adds to the end. Any I/O error returns False.
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, mShift_JIS)
                sw.WriteLine(strData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
