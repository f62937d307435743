Imports Npgsql

''' <summary>F5, F6, F7 through mFrmRptPrint and RptTY2521_Out; the settings form; the date ranges.</summary>
Public Class ReportTests

    ''' <summary>
    ''' Joins a page's lines with line feeds so a Contains check can match anywhere in the page
    ''' text.
    ''' </summary>
    Private Shared Function Text(ByVal lst As List(Of String)) As String
        Return String.Join(vbLf, lst)
    End Function

    <Fact>
    Public Sub F5_F6_F7_output_the_store_pages_with_totals_conditions_and_shown_columns()
        Reset()
        ' Sets value1 to 0 on the settings row with sub 8, which the settings test reads back as
        ' ﾎﾟｲﾝﾄ, so that column is hidden before the program starts and loads its settings.
        DbExec("UPDATE sname_mst SET value1 = 0 WHERE main = 2521 AND sub = 8")
        Dim strPrinter As String = Path.Combine(Path.GetTempPath(), "TY2521_printer", "PRINTER1.txt")
        Dim strPdf As String = TempFile(".pdf")
        Dim strCancel As String = TempFile(".pdf")
        ' The F6 output is read back from this file, so deleting it first keeps a file left by an
        ' earlier run from passing the check.
        File.Delete(strPrinter)
        Run(Sub(frm)
                ' Checking rbn2_3 with this date gives the header 期間指定 月次 and base date 2026/12/15
                ' asserted below; the sample rows dated 20261101 are not in the expected totals.
                frm.rbn2_3.Checked = True
                frm.txt日付From.Text = "2026/12/15"
                frm.subFkey_Exec(5)
                ' Three pages: store 1, store 2, then the store total, which is why the third page
                ' also reads PAGE 3/3.
                Assert.Equal(3, Pages.Count)
                Dim str1 As String = Text(Pages(0))
                For Each strWant As String In {"特定部門別テンダー売上（月次）", "SEQ      1", "PAGE    1/    3", "店舗:      1 本店",
                                               "店舗コード:   0             ～ 99999", "基準日付:     2026/12/15", "期間指定      月　次", "現金", "釣銭"}
                    Assert.Contains(strWant, str1)
                Next
                ' ﾎﾟｲﾝﾄ is switched off: heading gone, nine figures a line.
                Assert.DoesNotContain("ﾎﾟｲﾝﾄ", str1)
                ' Store 1's slip 1 sold 333 in 10 and 667 in 20 and took 600 of kind 1 and 400 of
                ' kind 5; sharing those by sales gives 10 about 199.8 and 133.2, and slip 2 adds
                ' 500 of kind 1, so 700 and 133.
                Assert.Contains("   10 食品                   700        0        0        0      133        0        0                 0        0", str1)
                ' The store's tender totals, 600+500 = 1,100 of kind 1 and 400 of kind 5, equal
                ' its sales 333+667+500.
                Assert.Contains("      合計                 1,100        0        0        0      400        0        0                 0        0", str1)
                ' Store 2's single slip took 500 of kind 1 and 1,000 of kind 6.
                Assert.Contains("      合計                   500        0        0        0        0    1,000", Text(Pages(1)))
                Assert.Contains("店舗合計", Text(Pages(2)))
                Assert.Contains("PAGE    3/    3", Text(Pages(2)))

                ' The printed copy carries SEQ 2, so the print counter moved on from the F5
                ' preview.
                frm.subFkey_Exec(6)
                Assert.Equal(Msg(25), frm.CntFP.mcntFPstrMsg)
                Dim strPrinted As String = File.ReadAllText(strPrinter)
                Assert.Contains("SEQ      2", strPrinted)
                Assert.Contains("店舗合計", strPrinted)

                ' The first F7 is cancelled; the PDF below still carries SEQ 3, so the cancel did
                ' not use up a sequence number.
                SaveAs(frm, Nothing)
                frm.subFkey_Exec(7)
                Assert.Equal(Msg(21), frm.CntFP.mcntFPstrMsg)
                SaveAs(frm, strPdf)
                frm.subFkey_Exec(7)
            End Sub)
        ' -layout keeps the column positions and "-" sends the text to standard output, read as
        ' UTF-8 so the Japanese headings compare.
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & strPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = System.Text.Encoding.UTF8}
        Dim strPdfText As String = Process.Start(psi).StandardOutput.ReadToEnd()
        For Each strWant As String In {"特定部門別テンダー売上（月次）", "SEQ      3", "駅前店", "店舗合計", "1,100", "1,000"}
            Assert.Contains(strWant, strPdfText)
        Next
        ' Preview, print and PDF leave the stored sequence at 3, as Reset deleted the file before
        ' the run.
        Assert.Equal("3", File.ReadAllText(Path.Combine(AppDir, "INI", "PRINTSEQ.txt")))
    End Sub

    <Fact>
    Public Sub Settings_form_saves_and_reloads_and_a_cancel_saves_nothing()
        Reset()
        Dim strCsv As String = TempFile(".csv")
        ' The settings form is none of the program's own forms the dialog timer skips, so this
        ' handler fills it in and saves when F17 opens it.
        DialogAction = Sub(f)
                           Dim frmSet As FrmTY2521_設定 = f
                           frmSet.txtNM(1).Text = "現金計"
                           frmSet.chkSET(8).Checked = False
                           frmSet.btn保存.PerformClick()
                       End Sub
        Run(Sub(frm)
                ' F17 comes before F5, so the report pages already show the renamed 現金計 and lack
                ' ﾎﾟｲﾝﾄ.
                frm.subFkey_Exec(17)
                frm.rbn2_3.Checked = True
                frm.txt日付From.Text = "2026/12/15"
                frm.subFkey_Exec(5)
                Assert.Contains("現金計", Text(Pages(0)))
                Assert.DoesNotContain("ﾎﾟｲﾝﾄ", Text(Pages(0)))
                SaveAs(frm, strCsv)
                ' F8 writes the CSV through the same save-dialog hook that SaveAs set.
                frm.subFkey_Exec(8)
                ' The second handler edits name 2 and check 1 and then cancels, so neither change
                ' may reach the stored settings.
                DialogAction = Sub(f)
                                   Dim frmSet As FrmTY2521_設定 = f
                                   frmSet.txtNM(2).Text = "小切手"
                                   frmSet.chkSET(1).Checked = False
                                   frmSet.btnキャンセル.PerformClick()
                               End Sub
                frm.subFkey_Exec(17)
                ' After the cancel, name 1 keeps the saved 現金計 and name 2 its earlier CH.
                Assert.Equal({"現金計", "CH"}, {FncSname_NM_Get(1), FncSname_NM_Get(2)})
                Assert.True(FncSname_Set_Get(1))
            End Sub)
        ' Index 2 is the CSV's third line, the column header row, where tender names follow the
        ' store and department columns.
        Assert.StartsWith("店舗,店舗名称,部門,部門名称,現金計,CH,", File.ReadAllLines(strCsv, Enc)(2))
        ' What the next start reads.
        Using cnn As New NpgsqlConnection(CONN)
            cnn.Open()
            ' Reads sname_mst directly: value1 is 1 for a shown column and 0 for a hidden one, so
            ' row 8 holds the unchecked box and rows 1 and 2 show the cancel left them alone.
            Using cmd As New NpgsqlCommand("SELECT string_agg(sname || ':' || value1, ',' ORDER BY sub) FROM sname_mst WHERE main = 2521 AND sub IN (1, 2, 8)", cnn)
                Assert.Equal("現金計:1,CH:1,ﾎﾟｲﾝﾄ:0", cmd.ExecuteScalar())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Date_ranges_follow_the_closing_day_fiscal_start_and_week_start()
        ' Week start 1, fiscal start month 4 and closing day 20, around the base date 20261225.
        Dim dt As New cls日付管理 With {.mint週開始 = 1, .mint期首 = 4, .mint締日 = 20, .mintStartDate = 20261225}
        dt.Fnc日付範囲取得()
        dt.Fnc年月範囲取得()
        ' 20261220 is a Sunday, so the week containing the 25th runs from Sunday the 20th to
        ' Saturday the 26th.
        Assert.Equal({20261220, 20261226}, {dt.mintStart週日付, dt.mintEnd週日付})
        ' Past the 20th: the January closing month, the fourth quarter and the year to March 2027.
        Assert.Equal({20261221, 20270120}, {dt.mintStart月日付, dt.mintEnd月日付})
        ' Closing months run from the 21st to the 20th, so with an April fiscal start the fourth
        ' quarter covers the January to March closing months, 20261221 to 20270320.
        Assert.Equal({20261221, 20270320}, {dt.mintStart４半日付, dt.mintEnd４半日付})
        Assert.Equal({20260321, 20270320}, {dt.mintStart年日付, dt.mintEnd年日付})

        ' A closing day past the month's last day closes at the month end.
        dt.mint締日 = 31
        ' 10 February 2026 under a closing day of 31.
        dt.mintStartDate = 20260210
        dt.Fnc年月範囲取得()
        ' February 2026 has 28 days, so the month closes on the 28th and starts on the 1st.
        Assert.Equal({20260201, 20260228}, {dt.mintStart月日付, dt.mintEnd月日付})
        ' With month-end closing, quarter and year follow calendar months: January to March 2026,
        ' and April 2025 to March 2026.
        Assert.Equal({20260101, 20260331}, {dt.mintStart４半日付, dt.mintEnd４半日付})
        Assert.Equal({20250401, 20260331}, {dt.mintStart年日付, dt.mintEnd年日付})
    End Sub
End Class
