Imports Npgsql

'*************************************
'マスタ共通（接続と共通クラスを持つ）
'*************************************
Public Class clsMaster
    ''' <summary>
    ''' Data access for master tables. clsMaster builds Npgsql commands with positional parameters
    ''' on the connection assigned to mcnnMate, and returns either the first column or a filled
    ''' DataTable. The subclasses add store and department lookups, a zero-row filler for store by
    ''' department tables, other-name records and the system row. The structured classes use slot 0
    ''' of a one-element array both ways: the caller sets the key fields, calls get or put, and
    ''' reads the result from the same slot. mcnnMate must be assigned before any query runs.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB

    ''' <summary>パラメータ @p0, @p1 … に値を入れたコマンド</summary>
    Private Function FncCommand(ByVal strSQL As String, ByVal objPara() As Object) As NpgsqlCommand
        ' Values are bound by position as p0, p1 and so on in argument order, so the SQL must use
        ' @p0, @p1 in the same order as the arguments.
        Dim cmd As New NpgsqlCommand(strSQL, mcnnMate)
        For intI As Integer = 0 To objPara.Length - 1
            cmd.Parameters.AddWithValue("p" & intI, objPara(intI))
        Next
        Return cmd
    End Function

    ''' <summary>1列目の値を返す。行が無ければ Nothing。</summary>
    Protected Function FncScalar(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As Object
        Using cmd As NpgsqlCommand = FncCommand(strSQL, objPara)
            ' Gives the first column of the first row, Nothing when there is no row, and DBNull
            ' when the value is null.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Protected Function FncTable(ByVal strSQL As String, ByVal ParamArray objPara() As Object) As DataTable
        Dim dtb As New DataTable
        ' Fill opens the connection if it is closed and returns it to its earlier state
        ' afterwards.
        Using da As New NpgsqlDataAdapter(FncCommand(strSQL, objPara))
            da.Fill(dtb)
        End Using
        Return dtb
    End Function
End Class

'*************************************
'店舗マスタ
'*************************************
Public Class clsTenpo
    Inherits clsMaster

    Public Function FncName_Get(ByVal intTenpo As Integer) As String
        ' The company comes from gintIni会社; a missing row or a null name gives "".
        Dim obj As Object = FncScalar("SELECT tenpo_nm FROM tenpo_mst WHERE kaisya = @p0 AND tenpo = @p1", gintIni会社, intTenpo)
        If obj Is Nothing OrElse IsDBNull(obj) Then Return ""
        Return CStr(obj)
    End Function

    ''' <summary>店舗一覧（CD, NM）</summary>
    Public Function FncList_Get() As DataTable
        ' The columns are aliased cd and nm, the names that mFrmコード選択.subList_Fill reads.
        Return FncTable("SELECT tenpo AS cd, tenpo_nm AS nm FROM tenpo_mst WHERE kaisya = @p0 ORDER BY tenpo", gintIni会社)
    End Function
End Class

'*************************************
'部門マスタ
'*************************************
Public Class clsBumon
    Inherits clsMaster

    ''' <summary>
    ''' Used as the company only by FncBUMON_DataTable_Get_A; the name and list lookups use
    ''' gintIni会社 instead.
    ''' </summary>
    Public mintKaisya As Integer

    Public Function FncName_Get(ByVal intBumon As Integer) As String
        Dim obj As Object = FncScalar("SELECT bumon_nm FROM bumon_mst WHERE kaisya = @p0 AND bumon = @p1", gintIni会社, intBumon)
        If obj Is Nothing OrElse IsDBNull(obj) Then Return ""
        Return CStr(obj)
    End Function

    ''' <summary>部門一覧（CD, NM）</summary>
    Public Function FncList_Get() As DataTable
        Return FncTable("SELECT bumon AS cd, bumon_nm AS nm FROM bumon_mst WHERE kaisya = @p0 ORDER BY bumon", gintIni会社)
    End Function

    '*************************************
    '店舗範囲の全部門を０で登録
    '*************************************
    Public Function FncBUMON_DataTable_Get(ByRef dtb As DataTable, ByVal blnKobetu As Boolean, ByVal blnGoukei As Boolean, ByVal intTenpoFrom As Integer, ByVal intTenpoTo As Integer) As Boolean
        ' Passes a department range of 0..Integer.MaxValue, so every department of the company is
        ' included.
        Return FncBUMON_DataTable_Get_A(dtb, blnKobetu, blnGoukei, intTenpoFrom, intTenpoTo, 0, Integer.MaxValue)
    End Function

    '*************************************
    '店舗範囲・部門範囲の部門を０で登録
    '*************************************
    Public Function FncBUMON_DataTable_Get_A(ByRef dtb As DataTable, ByVal blnKobetu As Boolean, ByVal blnGoukei As Boolean, ByVal intTenpoFrom As Integer, ByVal intTenpoTo As Integer, ByVal intBumonFrom As Integer, ByVal intBumonTo As Integer) As Boolean
        ' The department list is read once and reused for every store.
        Dim dtbBumon As DataTable = FncTable("SELECT bumon FROM bumon_mst WHERE kaisya = @p0 AND bumon BETWEEN @p1 AND @p2 ORDER BY bumon", mintKaisya, intBumonFrom, intBumonTo)
        Dim lstTenpo As New List(Of Integer)

        If blnKobetu Then
            For Each dRow As DataRow In FncTable("SELECT tenpo FROM tenpo_mst WHERE kaisya = @p0 AND tenpo BETWEEN @p1 AND @p2 ORDER BY tenpo", mintKaisya, intTenpoFrom, intTenpoTo).Rows
                lstTenpo.Add(CInt(dRow("tenpo")))
            Next
        End If
        If blnGoukei Then
            ' 99999 is appended after the individual stores as the store code for the total rows.
            lstTenpo.Add(99999)
        End If

        For Each intTenpo As Integer In lstTenpo
            For Each dRow As DataRow In dtbBumon.Rows
                ' Rows.Find needs dtb to have a primary key of (TENPO, BUMON) in that order.
                ' Existing pairs are kept, so a repeat call adds only missing pairs. For example,
                ' stores 1 and 2 plus 99999 with departments 10 and 20 gives at most six rows.
                If dtb.Rows.Find(New Object() {intTenpo, dRow("bumon")}) Is Nothing Then
                    ' Columns other than TENPO and BUMON take the defaults defined on dtb's
                    ' columns.
                    Dim newRow As DataRow = dtb.NewRow
                    newRow("TENPO") = intTenpo
                    newRow("BUMON") = dRow("bumon")
                    dtb.Rows.Add(newRow)
                End If
            Next
        Next
        ' Always True; query errors propagate as exceptions.
        Return True
    End Function
End Class

'*************************************
'その他名
'*************************************
Public Class clsSname
    Inherits clsMaster

    ''' <summary>
    ''' One slot holds the key on input and the name and values on output.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mstrNAME As String
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public Function fncその他名_get() As Boolean
        With mudtSNAME(0)
            Dim dtb As DataTable = FncTable("SELECT sname, value1, value2 FROM sname_mst WHERE kaisya = @p0 AND main = @p1 AND sub = @p2", .mintKAISYA, .mintMAIN, .mlngSUB)
            ' With no row, the result is False and the slot's name and values stay as they were.
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            .mstrNAME = CStr(dtb.Rows(0)("sname"))
            .mdecVALUE1 = CDec(dtb.Rows(0)("value1"))
            .mdecVALUE2 = CDec(dtb.Rows(0)("value2"))
        End With
        Return True
    End Function

    ''' <summary>mudtSNAME(0) の名称・値１・値２を書く（無ければ登録）。</summary>
    Public Function fncその他名_put() As Boolean
        With mudtSNAME(0)
            ' Inserts the row, or overwrites the name and both values when (kaisya, main, sub)
            ' already exists. This needs a unique constraint on those three columns. Errors
            ' propagate; otherwise the function returns True.
            FncScalar("INSERT INTO sname_mst (kaisya, main, sub, sname, value1, value2) VALUES (@p0, @p1, @p2, @p3, @p4, @p5) " &
                      "ON CONFLICT (kaisya, main, sub) DO UPDATE SET sname = @p3, value1 = @p4, value2 = @p5",
                      .mintKAISYA, .mintMAIN, .mlngSUB, .mstrNAME, .mdecVALUE1, .mdecVALUE2)
        End With
        Return True
    End Function
End Class

'*************************************
'システム
'*************************************
Public Class clsSystm
    Inherits clsMaster

    Public mudtSYSTM(0) As udtSYSTM

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public Sub subシステム_Clear_All()
        ' ReDim also zeroes mintKAISYA, so it must be set again before fncシステム_get.
        ReDim mudtSYSTM(0)
    End Sub

    Public Function fncシステム_get() As Boolean
        With mudtSYSTM(0)
            ' Only the first row for the company is used; with no row, the result is False and the
            ' fields are left alone.
            Dim dtb As DataTable = FncTable("SELECT hajime, sime FROM system_mst WHERE kaisya = @p0", .mintKAISYA)
            If dtb.Rows.Count = 0 Then
                Return False
            End If
            .mintHAJIME = CInt(dtb.Rows(0)("hajime"))
            .mintSIME = CInt(dtb.Rows(0)("sime"))
        End With
        Return True
    End Function
End Class

'*************************************
'メッセージ取得画面（接続のみ使用）
'*************************************
Public Class mFrmMs_Get
    ''' <summary>
    ''' Holds only a connection for the code that uses this class.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection
End Class
