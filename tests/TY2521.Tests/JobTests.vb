Imports System.Reflection

''' <summary>Each job as a user runs it, through the program's own code.</summary>
Public Class JobTests

    ''' <summary>
    ''' Ticks the third period button, which the F8 test's CSV heading shows as 月次, and dates the
    ''' run 2026/12/15.
    ''' </summary>
    Private Shared Sub SetMonth(ByVal frm As mFrmプリント範囲)
        frm.rbn2_3.Checked = True
        frm.txt日付From.Text = "2026/12/15"
    End Sub

    ''' <summary>
    ''' Rows.Find matches gdtbMain's key columns in order, here store then department, and gives
    ''' Nothing when no row has that pair; the range tests show the all-store total rows under store
    ''' 99999.
    ''' </summary>
    Private Shared Function Row(ByVal intTenpo As Integer, ByVal intBumon As Integer) As DataRow
        Return gdtbMain.Rows.Find(New Object() {intTenpo, intBumon})
    End Function

    <Fact>
    Public Sub Start_lays_out_the_definition_and_shows_the_settings_in_the_header()
        Reset()
        Run(Sub(frm)
                ' Header cells 0, 1, 4, 6 and 8 hold the title, 本部, 99999, 1 and the staff number,
                ' which the staff-key test shows changing to 00042.
                Assert.Equal({"特定部門別テンダー売上", "本部", "99999", "1", "00001"}, {frm.CntHP.mcntHP_NAME(0), frm.CntHP.mcntHP_NAME(1), frm.CntHP.mcntHP_NAME(4), frm.CntHP.mcntHP_NAME(6), frm.CntHP.mcntHP_NAME(8)})
                Assert.True(frm.txt店舗From.Visible And frm.txt店舗To.Visible And frm.lbl年月.Visible And frm.txt部門From.Visible And frm.cbo部門To.Visible)
                Assert.False(frm.txt大分類From.Visible Or frm.txt品番From.Visible)
                ' The From date starts as gintSTART_Date shown with slashes; for example, 20261215
                ' is shown as 2026/12/15.
                Assert.Equal(Format(gintSTART_Date, "0000/00/00"), frm.txt日付From.Text)
                Assert.Equal("99999", frm.txt店舗To.Text)
                Assert.True(frm.chk1_1.Checked And frm.chk1_2.Checked)
                Assert.Equal("日 次", frm.rbn2_1.Text)
                ' The test host's command line is no period number, so 期間指定 is ticked and its To date shows.
                Assert.True(frm.rbn2_6.Checked And frm.txt日付To.Visible)
                ' Picking the daily button hides the To date again.
                frm.rbn2_1.Checked = True
                Assert.False(frm.txt日付To.Visible)
                Assert.Equal(3, frm.cbo部門From.Items.Count)
            End Sub)
    End Sub

    <Fact>
    Public Sub Start_fails_without_settings_or_database()
        Reset()
        ' A new GUID-named folder under the temp path has no INI folder, so pfc共通開始 must fail; the
        ' next step gives it a settings file that is not well-formed XML.
        Dim db As New clsCommDB With {.mstrPATH = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))}
        Assert.False(db.pfc共通開始(Nothing))
        Directory.CreateDirectory(Path.Combine(db.mstrPATH, "INI"))
        File.WriteAllText(Path.Combine(db.mstrPATH, "INI", "共通設定.xml"), "<broken")
        Assert.False(db.pfc共通開始(Nothing))

        ' AppDir holds working settings. The connection string is then pointed at port 1 on the
        ' local host with a two-second timeout, so pfcDBOpen must report failure rather than wait.
        db.mstrPATH = AppDir
        Assert.True(db.pfc共通開始(Nothing))
        db.Xml初期設定.Xmlオラクル = "Host=127.0.0.1;Port=1;Username=postgres;Database=ty2521_test;Timeout=2"
        Assert.False(db.pfcDBOpen())
    End Sub

    <Fact>
    Public Sub Staff_key_and_F1_keep_the_staff_and_the_last_csv_folder()
        Reset()
        Dim strCsv As String = TempFile(".csv")
        ' The dialog that F13 opens gets 42 typed in, and the header shows it padded to five
        ' digits.
        DialogAction = Sub(f) Answer(f, "42")
        Run(Sub(frm)
                frm.subFkey_Exec(13)
                Assert.Equal("00042", frm.CntHP.mcntHP_NAME(8))
                SetMonth(frm)
                SaveAs(frm, strCsv)
                frm.subFkey_Exec(8)
            End Sub)
        ' A new clsCommDB reads the settings again from AppDir, so these checks prove that the
        ' staff number and the CSV folder were saved, not only held by the form.
        Dim db As New clsCommDB With {.mstrPATH = AppDir}
        Assert.True(db.pfc共通開始(Nothing))
        Assert.Equal("00042", db.Xml初期設定.Xml担当者)
        Assert.Equal(Path.GetDirectoryName(strCsv), db.Xml初期設定.XmlCSV_WRITE_PATHLast)
    End Sub

    <Fact>
    Public Sub F8_writes_each_department_split_over_its_slips_tenders()
        Reset()
        Dim strCsv As String = TempFile(".csv")
        Run(Sub(frm)
                SetMonth(frm)
                SaveAs(frm, strCsv)
                frm.subFkey_Exec(8)
                Assert.Equal(Msg(27), frm.CntFP.mcntFPstrMsg)
            End Sub)
        ' The file has two heading lines, then the column names, then one row per store and
        ' department, then one 店舗合計 row per department with the store left empty. For example, 食品
        ' cash is 700 at store 1 plus 100 at store 2, 800 in all. Every line ends with a comma.
        Assert.Equal({"特定部門別テンダー売上(月次)(TY2521)", "",
                      "店舗,店舗名称,部門,部門名称,現金,CH,切手,その他,ｸﾚｼﾞｯﾄ,商品券,共通券,ﾎﾟｲﾝﾄ,未収,釣銭,",
                      "1,本店,10,食品,700,0,0,0,133,0,0,0,0,0,",
                      "1,本店,20,衣料,400,0,0,0,267,0,0,0,0,0,",
                      "2,駅前店,10,食品,100,0,0,0,0,200,0,0,0,0,",
                      "2,駅前店,30,雑貨,400,0,0,0,0,800,0,0,0,0,",
                      ",店舗合計,10,食品,800,0,0,0,133,200,0,0,0,0,",
                      ",店舗合計,20,衣料,400,0,0,0,267,0,0,0,0,0,",
                      ",店舗合計,30,雑貨,400,0,0,0,0,800,0,0,0,0,"}, File.ReadAllLines(strCsv, Enc))
    End Sub

    <Fact>
    Public Sub Split_puts_the_rest_on_the_largest_part_and_lowest_kind_on_a_tie()
        Reset(False)
        ' One store and two slips of department 10: slip 1 sells 100, paid by tender kinds 1, 5
        ' and 6 at 100 each; slip 2 sells 50, paid by kinds 2 and 3 at 1 and 2. Each slip's sale
        ' is shared out in the tenders' proportions.
        DbExec("INSERT INTO tenpo_mst VALUES (1,1,'本店');" &
               "INSERT INTO jnl34_m (s_date,tenpo,regno,denp,bumon,urkeis) VALUES (20261215,1,1,1,10,100),(20261215,1,1,2,10,50);" &
               "INSERT INTO jnl34_t (s_date,tenpo,regno,denp,dkubn,data1) VALUES (20261215,1,1,1,1,100),(20261215,1,1,1,5,100),(20261215,1,1,1,6,100)," &
               "(20261215,1,1,2,2,1),(20261215,1,1,2,3,2);")
        Run(Sub(frm)
                SetMonth(frm)
                SaveAs(frm, TempFile(".csv"))
                frm.subFkey_Exec(8)
                Dim dRow As DataRow = Row(1, 10)
                ' Slip 1: three equal thirds of 100 round to 33 each; the missing 1 goes to cash.
                ' Slip 2: 50 x 1/3 and 50 x 2/3 round to 17 and 33, which already add up.
                Assert.Equal({34D, 17D, 33D, 33D, 33D}, {dRow("URKEI1"), dRow("URKEI2"), dRow("URKEI3"), dRow("URKEI5"), dRow("URKEI6")})
                ' Store 99999's parts add back to the two slips' 100 + 50, so no rounding is lost
                ' in the total.
                Assert.Equal(150D, Row(99999, 10)("URKEI1") + Row(99999, 10)("URKEI2") + Row(99999, 10)("URKEI3") + Row(99999, 10)("URKEI5") + Row(99999, 10)("URKEI6"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Each_period_takes_its_own_dates()
        Reset(False)
        ' Week starts on Monday (settings), fiscal year in April, closing at month end (schema).
        Dim intDays() As Integer = {20261215, 20261214, 20261213, 20261201, 20261130, 20261001, 20260930, 20260401, 20260331}
        For intI As Integer = 0 To intDays.Length - 1
            ' Each day's row carries 1 << index, a distinct bit, so a period's total shows exactly
            ' which days it took in.
            DbExec(String.Format("INSERT INTO jnl34_m (s_date,tenpo,regno,denp,bumon,urkeis) VALUES ({0},1,1,{1},10,{2});" &
                                 "INSERT INTO jnl34_t (s_date,tenpo,regno,denp,dkubn,data1) VALUES ({0},1,1,{1},1,{2});", intDays(intI), intI, 1 << intI))
        Next
        Run(Sub(frm)
                Dim rbn() As RadioButton = {frm.rbn2_1, frm.rbn2_2, frm.rbn2_3, frm.rbn2_4, frm.rbn2_5, frm.rbn2_6}
                ' Traced: daily takes 15 Dec only (1); the week from Monday 14 Dec adds 14 Dec
                ' (3); the month adds 13 and 1 Dec (15); the fourth button reaches back to 1 Oct
                ' (63) and the fifth to 1 Apr (255), leaving 31 Mar out; 30 Nov to 13 Dec takes 4
                ' + 8 + 16 = 28.
                Dim decWant() As Decimal = {1, 3, 15, 63, 255, 28}
                frm.txt日付From.Text = "2026/12/15"
                frm.txt日付To.Text = "2026/12/13"
                For intI As Integer = 0 To 5
                    ' Only the last, free period runs from 2026/11/30 to 2026/12/13; the others
                    ' keep 2026/12/15 as their date.
                    If intI = 5 Then frm.txt日付From.Text = "2026/11/30"
                    rbn(intI).Checked = True
                    SaveAs(frm, TempFile(".csv"))
                    frm.subFkey_Exec(8)
                    Assert.Equal(decWant(intI), CDec(Row(1, 10)("URKEI1")))
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub Store_and_department_ranges_and_an_empty_range()
        Reset()
        Dim strNone As String = TempFile(".csv")
        Run(Sub(frm)
                SetMonth(frm)
                frm.txt店舗From.Text = "2" : frm.txt店舗To.Text = "2"
                SaveAs(frm, TempFile(".csv"))
                frm.subFkey_Exec(8)
                ' Store 2 alone keeps its two departments, 10 and 30, and then their two total
                ' rows under 99999.
                Assert.Equal({2, 2, 99999, 99999}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TENPO"))))
                frm.txt店舗From.Text = "0" : frm.txt店舗To.Text = "99999"
                frm.txt部門From.Text = "20" : frm.txt部門To.Text = "20"
                frm.subFkey_Exec(8)
                ' Only store 1 sells department 20, so one store row and one total row remain.
                Assert.Equal({20, 20}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("BUMON"))))
                frm.txt部門From.Text = "40" : frm.txt部門To.Text = "50"
                SaveAs(frm, strNone)
                frm.subFkey_Exec(8)
                ' Departments 40 to 50 match nothing: message 15 is the only message, and no CSV
                ' is created.
                Assert.Equal({Msg(15)}, Messages)
            End Sub)
        Assert.False(File.Exists(strNone))
    End Sub

    <Fact>
    Public Sub Csv_dialog_cancel_wrong_kind_and_write_failure()
        Reset()
        Dim strTxt As String = TempFile(".txt")
        Run(Sub(frm)
                SetMonth(frm)
                ' Cancelling the save dialog leaves message 21; choosing a .txt name gives message
                ' 22 and writes nothing.
                SaveAs(frm, Nothing)
                frm.subFkey_Exec(8)
                Assert.Equal(Msg(21), frm.CntFP.mcntFPstrMsg)
                SaveAs(frm, strTxt)
                frm.subFkey_Exec(8)
                Assert.Equal(Msg(22), frm.CntFP.mcntFPstrMsg)
                Assert.False(File.Exists(strTxt))
            End Sub)
        ' A folder path used as the CSV file name cannot be written, so pfcCSV_Write_Item returns
        ' False instead of throwing.
        Dim db As New clsCommDB With {.mstrCSV_Write_File_Name = Path.GetTempPath()}
        Assert.False(db.pfcCSV_Write_Item("TY2521", False, "x"))
    End Sub

    <Fact>
    Public Sub Screen_checks_and_keys()
        Reset()
        Run(Sub(frm)
                ' Each box is checked on its own: six digits are too many for a store, From 5
                ' above To 3 fails on the To box, and 1a is not a number.
                frm.txt店舗From.Text = "123456"
                Assert.False(frm.fnc入力チェック(frm.txt店舗From))
                frm.txt店舗From.Text = "5" : frm.txt店舗To.Text = "3"
                Assert.False(frm.fnc入力チェック(frm.txt店舗To))
                frm.txt店舗To.Text = "99999"
                Assert.True(frm.fnc入力チェック(frm.txt店舗To))
                frm.txt部門From.Text = "1a"
                Assert.False(frm.fnc入力チェック(frm.txt部門From))
                ' 30 February is not a date. A good eight-digit date is rewritten with slashes,
                ' and a month of 13 fails while 202611 becomes 2026/11.
                frm.txt日付From.Text = "20260230"
                Assert.False(frm.fnc入力チェック(frm.txt日付From))
                frm.txt日付From.Text = "20261215"
                Assert.True(frm.fnc入力チェック(frm.txt日付From))
                Assert.Equal("2026/12/15", frm.txt日付From.Text)
                frm.txt年月From.Text = "202613"
                Assert.False(frm.fnc入力チェック(frm.txt年月From))
                frm.txt年月From.Text = "202611"
                Assert.True(frm.fnc入力チェック(frm.txt年月From))
                Assert.Equal("2026/11", frm.txt年月From.Text)

                ' A wrong store in the box being typed in: its message, then F5 refuses with message 17.
                frm.txt店舗From.Focus()
                frm.txt店舗From.Text = "123456"
                frm.subFkey_Exec(5)
                Assert.True(frm.mblnERR_On)
                Assert.Equal(Msg(17), frm.CntFP.mcntFPstrMsg)
                Assert.Empty(Pages)

                ' F3 puts the start values back and clears the error.
                frm.txt部門To.Text = "20"
                ' 部門To was changed just before, so the reset can be seen when it goes back to
                ' 9999.
                frm.subFkey_Exec(3)
                Assert.False(frm.mblnERR_On)
                Assert.Equal({"0", "99999", "9999", ""}, {frm.txt店舗From.Text, frm.txt店舗To.Text, frm.txt部門To.Text, frm.CntFP.mcntFPstrMsg})

                ' A key that is off does nothing.
                frm.Fkey(5) = False
                frm.subFkey_Exec(5)
                Assert.Empty(Pages)
                frm.Fkey(5) = True
            End Sub)
    End Sub

    <Fact>
    Public Sub Store_list_picks_the_stores_the_query_gets()
        Reset()
        Run(Sub(frm)
            End Sub)
        Dim strDef As String = Path.Combine(AppDir, "INI", "TY2521_特定部門別ﾃﾝﾀﾞｰ売上.xml")
        File.WriteAllText(strDef, File.ReadAllText(strDef, Enc).Replace("店舗コード*:   ,0001,", "店舗コード*:   ,0010,"), Enc)
        DialogAction = Sub(f)
                           ' The store list dialog unticks its first store and presses its accept
                           ' button.
                           f.Controls.OfType(Of CheckedListBox).First().SetItemChecked(0, False)
                           CType(f.AcceptButton, Button).PerformClick()
                       End Sub
        Run(Sub(frm)
                SetMonth(frm)
                ' Two stores are listed to pick from.
                Assert.Equal(2, frm.gFrm店舗選択.mintTenpo_Max)
                ' OnClick is protected on Control, so reflection raises the store box's Click as a
                ' mouse click would; this brings up the store list that DialogAction answers.
                GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm.txt店舗From, {EventArgs.Empty})
                Assert.False(frm.gFrm店舗選択.mudtTENPO_SET(0).blnTSEL)
                SaveAs(frm, TempFile(".csv"))
                frm.subFkey_Exec(8)
                ' With store 1 unticked, only store 2 and the total rows are left.
                Assert.Equal({2, 2, 99999, 99999}, gdtbMain.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TENPO"))))
                ' F3 without a store box to type in puts the focus on the date.
                frm.subFkey_Exec(3)
                Assert.Same(frm.txt日付From, frm.ActiveControl)
            End Sub)
    End Sub

End Class
