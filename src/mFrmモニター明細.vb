Imports Npgsql

Namespace Frmモニター明細

    '*************************************
    'モニター明細（売上ジャーナルの取得）
    ' gintTABLE の明細行（jnlNN_m）を gdtbOutTableM へ、テンダー行（jnlNN_t）を gdtbOutTableT へ。
    '*************************************
    Public Class mFrmモニター明細
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Connection every query in FncSelect runs on. It must be assigned before the form is
        ''' shown. A closed connection is opened and closed again by NpgsqlDataAdapter.Fill.
        ''' </summary>
        Public gcnnMate As NpgsqlConnection

        Public gintBaraType As Integer
        ''' <summary>
        ''' Number placed inside the table names, so 7 reads jnl7_m and jnl7_t.
        ''' </summary>
        Public gintTABLE As Integer
        ''' <summary>
        ''' Together with gblnGet合計, chooses which of the two queries subデータ取得 runs; if neither is
        ''' set, both result tables come back empty.
        ''' </summary>
        Public gblnGeT明細 As Boolean
        Public gblnGet合計 As Boolean
        Public gblnFrmDisp As Boolean

        ''' <summary>
        ''' Indexed by the condition numbers at the front of mstrWhereCol (1, 3, 6, 18, 28). Only
        ''' entries whose blnWhereFlag is True add a filter.
        ''' </summary>
        Public gPara基本(40) As udtPara基本
        ''' <summary>
        ''' Indexed by the leading numbers in mstrGetColM (4 and 10). gPara取得T is read only at index
        ''' 15.
        ''' </summary>
        Public gPara取得M(40) As udtPara取得
        Public gPara取得T(40) As udtPara取得

        ''' <summary>
        ''' When set, condition 3 matches the first mintTENPO_Free_MAX codes of mudtTENPO_SET as a
        ''' list instead of the lngFrom..lngTo range; the bumon fields below work the same way for
        ''' condition 6.
        ''' </summary>
        Public mblnTenpoFree As Boolean
        Public mudtTENPO_SET() As Integer
        Public mintTENPO_Free_MAX As Integer
        Public mblnBumonFree As Boolean
        Public mudtBUMON_SET() As Integer
        Public mintBUMON_Free_MAX As Integer

        ''' <summary>
        ''' Replaced by new tables on every fetch, so callers must read them again after each
        ''' showing instead of keeping the old reference.
        ''' </summary>
        Public gdtbOutTableM As New DataTable
        Public gdtbOutTableT As New DataTable

        Public Structure udtPara基本
            Public blnWhereFlag As Boolean
            Public lngFrom As Long
            Public lngTo As Long
        End Structure

        Public Structure udtPara取得
            Public blnGetFlag As Boolean
        End Structure

        Private mlblMsg As New Label
        Private mpbr As New ProgressBar

        '条件番号 → 列（明細・テンダーのどちらにあるか）
        Private Shared ReadOnly mstrWhereCol() As String = {"1:s_date:MT", "3:tenpo:MT", "6:bumon:M", "18:gyotai:MT", "28:func_kbn:T"}
        '取得番号 → 列
        Private Shared ReadOnly mstrGetColM() As String = {"4:suryo AS SURYO", "10:bds_bumon AS BDS_BUMON"}

        ''' <summary>
        ''' Builds the small progress dialog in code, then clears all parameters; callers set their
        ''' parameters after construction or after calling subPara_new.
        ''' </summary>
        Public Sub New()
            Me.Text = "データ取得中"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(360, 80)
            Me.ControlBox = False
            Me.ShowInTaskbar = False
            mlblMsg.SetBounds(12, 10, 336, 20)
            mlblMsg.Text = "売上データを取得しています。"
            mpbr.SetBounds(12, 40, 336, 22)
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbr)
            subPara_new()
        End Sub

        '*************************************
        'パラメータクリア
        '*************************************
        Public Sub subPara_new()
            ' ReDim gives fresh default arrays with indexes 0 to 40, so flags from the previous
            ' request do not carry over; ReDim (-1) leaves the code lists empty.
            ReDim gPara基本(40)
            ReDim gPara取得M(40)
            ReDim gPara取得T(40)
            ReDim mudtTENPO_SET(-1)
            ReDim mudtBUMON_SET(-1)
            gintBaraType = 0
            gintTABLE = 0
            gblnGeT明細 = False
            gblnGet合計 = False
            gblnFrmDisp = False
            mblnTenpoFree = False
            mintTENPO_Free_MAX = 0
            mblnBumonFree = False
            mintBUMON_Free_MAX = 0
        End Sub

        '表示のたびに取得して閉じる（Shown は最初の表示だけなので使わない）
        Private Sub mFrmモニター明細_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
            ' BeginInvoke queues the fetch until the visibility change has finished, so the label
            ' and bar can paint before the query blocks the UI thread.
            If Me.Visible Then Me.BeginInvoke(New MethodInvoker(AddressOf subShow_Get))
        End Sub

        Private Sub subShow_Get()
            mpbr.Visible = gblnFrmDisp
            mlblMsg.Visible = gblnFrmDisp
            Me.Refresh()
            subデータ取得()
            ' When the form was opened with ShowDialog, setting DialogResult closes it and returns
            ' OK to the caller.
            Me.DialogResult = DialogResult.OK
        End Sub

        '*************************************
        'データ取得
        '*************************************
        Public Sub subデータ取得()
            ' Two steps: 1 after the detail query, 2 after the tender query, whether or not either
            ' query ran.
            mpbr.Maximum = 2
            mpbr.Value = 0
            ' New empty tables mean a skipped query leaves an empty result instead of the previous
            ' one.
            gdtbOutTableM = New DataTable
            gdtbOutTableT = New DataTable
            If gblnGeT明細 Then
                Dim strCols As String = "s_date AS S_DATE, tenpo AS TENPO, regno AS REGNO, denp AS DENP, bumon AS BUMON, urkeis AS URKEIS"
                For Each strCol As String In mstrGetColM
                    ' The text before the colon is the flag index and the text after it is the
                    ' select item; for example, "4:suryo AS SURYO" is added when
                    ' gPara取得M(4).blnGetFlag is True.
                    If gPara取得M(CInt(strCol.Split(":"c)(0))).blnGetFlag Then
                        strCols = strCols & ", " & strCol.Split(":"c)(1)
                    End If
                Next
                gdtbOutTableM = FncSelect(strCols, "m", "M")
            End If
            subProgress(1)
            If gblnGet合計 Then
                Dim strCols As String = "s_date AS S_DATE, tenpo AS TENPO, regno AS REGNO, denp AS DENP"
                If gPara取得T(15).blnGetFlag Then
                    strCols = strCols & ", dkubn AS DKUBN"
                End If
                gdtbOutTableT = FncSelect(strCols & ", data1 AS DATA1", "t", "T")
            End If
            subProgress(2)
        End Sub

        Private Sub subProgress(ByVal intValue As Integer)
            ' With the display off, the bar is hidden and left untouched.
            If gblnFrmDisp Then
                mpbr.Value = intValue
                mpbr.Refresh()
            End If
        End Sub

        Private Function FncSelect(ByVal strCols As String, ByVal strSuffix As String, ByVal strKind As String) As DataTable
            Dim dtb As New DataTable
            Using cmd As New NpgsqlCommand()
                ' Starting with TRUE lets every condition be appended as " AND ..." with no
                ' first-condition special case.
                Dim strWhere As String = " WHERE TRUE"
                cmd.Connection = gcnnMate

                For Each strDef As String In mstrWhereCol
                    Dim strPart() As String = strDef.Split(":"c)
                    Dim intNo As Integer = CInt(strPart(0))
                    ' The third field lists the queries a column exists in, so "6:bumon:M" filters
                    ' only the detail query and "28:func_kbn:T" only the tender query.
                    If gPara基本(intNo).blnWhereFlag AndAlso strPart(2).Contains(strKind) Then
                        If intNo = 3 And mblnTenpoFree Then
                            strWhere = strWhere & " AND tenpo = ANY(@w3)"
                            cmd.Parameters.AddWithValue("w3", FncCodes(mudtTENPO_SET, mintTENPO_Free_MAX))
                        ElseIf intNo = 6 And mblnBumonFree Then
                            strWhere = strWhere & " AND bumon = ANY(@w6)"
                            cmd.Parameters.AddWithValue("w6", FncCodes(mudtBUMON_SET, mintBUMON_Free_MAX))
                        Else
                            ' Parameter names carry the condition number, for example f18 and t18,
                            ' so they stay unique within one command.
                            strWhere = strWhere & " AND " & strPart(1) & " BETWEEN @f" & intNo & " AND @t" & intNo
                            cmd.Parameters.AddWithValue("f" & intNo, gPara基本(intNo).lngFrom)
                            cmd.Parameters.AddWithValue("t" & intNo, gPara基本(intNo).lngTo)
                        End If
                    End If
                Next

                cmd.CommandText = "SELECT " & strCols & " FROM jnl" & gintTABLE & "_" & strSuffix & strWhere
                Using da As New NpgsqlDataAdapter(cmd)
                    da.Fill(dtb)
                End Using
            End Using
            Return dtb
        End Function

        ''' <summary>
        ''' Returns the first intMax codes. With intMax 0 the result is an empty array, and ANY over
        ''' it matches no rows. If intMax is larger than intSet, Array.Copy throws an
        ''' ArgumentException.
        ''' </summary>
        Private Shared Function FncCodes(ByVal intSet() As Integer, ByVal intMax As Integer) As Integer()
            Dim intCodes(intMax - 1) As Integer
            Array.Copy(intSet, intCodes, intMax)
            Return intCodes
        End Function

    End Class
End Namespace
