Imports System.Reflection
Imports System.Text
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as it joins itself: mFrmTY2521 loads the settings and masters, its Shown opens
''' the print-range screen, the script presses keys there, and F1 ends it. A timer answers the
''' dialogs the program opens (message boxes, the report viewer, other dialogs through DialogAction).
''' </summary>
Public Module TestApp
    ''' <summary>
    ''' Test database on a local server at a non-default port; Reset creates it when missing and
    ''' points the settings INI at it.
    ''' </summary>
    Public Const CONN As String = "Host=127.0.0.1;Port=54321;Username=postgres;Database=ty2521_test"
    ''' <summary>
    ''' Texts of the message boxes the dialog timer closed during the latest run; cleared when each
    ''' run starts.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Pages from each report viewer the timer closed, each page as its text lines, in the order
    ''' the viewers appeared; cleared when each run starts.
    ''' </summary>
    Public ReadOnly Pages As New List(Of List(Of String))
    ''' <summary>
    ''' Called with any other visible form the program shows; subRun sets it back to Nothing after
    ''' each run so a handler does not carry into the next test.
    ''' </summary>
    Public DialogAction As Action(Of Form)
    ''' <summary>
    ''' Shift_JIS is used both for the settings XML written by Reset and for reading the CSV output.
    ''' </summary>
    Public ReadOnly Enc As Encoding = Encoding.GetEncoding("Shift_JIS")

    Public ReadOnly Property AppDir As String
        Get
            Return Application.StartupPath
        End Get
    End Property

    ''' <summary>
    ''' Climbs from the test binary's directory, parent by parent, until strRel exists below it, so
    ''' repository files are found wherever the build output sits.
    ''' </summary>
    Public Function RepoFile(ByVal strRel As String) As String
        Dim strDir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(strDir, strRel))
            ' The base directory ends in a separator; trimming it makes GetDirectoryName return
            ' the parent instead of the same directory.
            strDir = Path.GetDirectoryName(strDir.TrimEnd("/"c))
        Loop
        Return Path.Combine(strDir, strRel)
    End Function

    Public Sub DbExec(ByVal strSQL As String)
        Using cnn As New NpgsqlConnection(CONN)
            cnn.Open()
            Using cmd As New NpgsqlCommand(strSQL, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Fresh schema, settings and screen definition; two stores' sales in December 2026.</summary>
    Public Sub Reset(Optional ByVal blnSample As Boolean = True)
        ' Connects to the postgres maintenance database, because the test database may not exist
        ' yet and cannot be created through a connection to itself.
        Using cnn As New NpgsqlConnection(CONN.Replace("ty2521_test", "postgres"))
            cnn.Open()
            Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname = 'ty2521_test'", cnn)
                If CLng(cmd.ExecuteScalar()) = 0 Then
                    cmd.CommandText = "CREATE DATABASE ty2521_test"
                    cmd.ExecuteNonQuery()
                End If
            End Using
        End Using
        ' Dropping and recreating the schema removes every table and row from earlier tests before
        ' schema.sql rebuilds them.
        DbExec("DROP SCHEMA public CASCADE; CREATE SCHEMA public;")
        DbExec(File.ReadAllText(RepoFile("src/DB/schema.sql")))
        If blnSample Then
            ' Two stores with December slips, plus one slip for store 1 dated 20261101 that the
            ' December totals in the report tests do not include.
            DbExec("INSERT INTO tenpo_mst VALUES (1,1,'本店'),(1,2,'駅前店');" &
                   "INSERT INTO bumon_mst VALUES (1,10,'食品'),(1,20,'衣料'),(1,30,'雑貨');" &
                   "INSERT INTO jnl34_m (s_date,tenpo,regno,denp,bumon,urkeis) VALUES " &
                   "(20261210,1,1,1,10,333),(20261210,1,1,1,20,667),(20261211,1,1,2,10,500)," &
                   "(20261212,2,1,1,30,1200),(20261212,2,1,1,10,300),(20261101,1,1,5,10,100);" &
                   "INSERT INTO jnl34_t (s_date,tenpo,regno,denp,dkubn,data1) VALUES " &
                   "(20261210,1,1,1,1,600),(20261210,1,1,1,5,400),(20261211,1,1,2,1,500)," &
                   "(20261212,2,1,1,6,1000),(20261212,2,1,1,1,500),(20261101,1,1,5,1,100);")
        End If
        Directory.CreateDirectory(Path.Combine(AppDir, "INI"))
        ' Only the database name in the connection string changes, so the program run in-process
        ' reads the test database.
        Dim strIni As String = File.ReadAllText(RepoFile("src/INI/共通設定.xml"), Enc).Replace("Database=ty2521<", "Database=ty2521_test<")
        File.WriteAllText(Path.Combine(AppDir, "INI", "共通設定.xml"), strIni, Enc)
        ' Deleting the report's settings file and the sequence file makes each test start from
        ' default settings and from sequence 1.
        File.Delete(Path.Combine(AppDir, "INI", "TY2521_特定部門別ﾃﾝﾀﾞｰ売上.xml"))
        File.Delete(Path.Combine(AppDir, "INI", "PRINTSEQ.txt"))
    End Sub

    ''' <summary>The globals as a fresh start of the program has them.</summary>
    Private Sub subGlobals_New()
        ' The program keeps its state in these globals; each Run is a fresh program start in the
        ' same process, so they are rebuilt here instead of being kept from the previous test.
        gobjCommDB = New clsCommDB
        gobjTenpo = New clsTenpo
        gobjBumon = New clsBumon
        gobjSname = New clsSname
        gobjSystm = New clsSystm
        gobjDbnri = New clsMaster : gobjBunri = New clsMaster : gobjTanto = New clsMaster
        gobjSiire = New clsMaster : gobjMaker = New clsMaster : gobjSyohn = New clsMaster
        gobjKmf = New clsMaster : gobjClass = New clsMaster : gobjEigyo = New clsMaster : gobjRegmf = New clsMaster
        gFrmMs_Get = New mFrmMs_Get
        gFrmモニター明細 = New Frmモニター明細.mFrmモニター明細
        gFrmプリント範囲 = New mFrmプリント範囲
        gdtbMain = New DataTable : gdtbITEM = New DataTable : gdtbTENDER = New DataTable
        mcnnMate = New NpgsqlConnection
    End Sub

    ''' <summary>Starts the program, runs the script on the print-range screen, then presses F1.
    ''' Each run has a thread of its own, as the ended program leaves its thread's message queue quit.</summary>
    Public Sub Run(ByVal script As Action(Of mFrmプリント範囲))
        Dim exRun As Exception = Nothing
        ' The exception is caught inside the thread, where the test could not see it, and rethrown
        ' on the test thread after Join.
        Dim thd As New Threading.Thread(Sub()
                                            Try
                                                subRun(script)
                                            Catch ex As Exception
                                                exRun = ex
                                            End Try
                                        End Sub)
        ' Windows Forms and its dialogs need a single-threaded apartment.
        thd.SetApartmentState(Threading.ApartmentState.STA)
        thd.Start()
        thd.Join()
        If exRun IsNot Nothing Then Throw New Exception(exRun.Message, exRun)
    End Sub

    Private Sub subRun(ByVal script As Action(Of mFrmプリント範囲))
        Dim blnStarted As Boolean = False
        Dim blnClosed As Boolean = False
        Dim exFail As Exception = Nothing
        ' Both are Forms timers, so their ticks run on this thread whenever messages are pumped,
        ' including inside the modal loops of dialogs the script opens; that is how dialogs get
        ' answered while the script waits on them.
        Dim tmr As New Timer With {.Interval = 50}
        Dim tmrScript As New Timer With {.Interval = 50}
        Dim frmMain As mFrmTY2521

        Messages.Clear()
        Pages.Clear()
        subGlobals_New()
        frmMain = New mFrmTY2521
        AddHandler frmMain.FormClosed, Sub() blnClosed = True
        AddHandler tmr.Tick,
            Sub()
                ' Copies the open-forms list first, as closing a form inside the loop changes the
                ' collection.
                For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not frm.Visible Then Continue For
                    If frm.GetType.Name = "MessageBoxForm" Then
                        ' The message box text is read from its private field by reflection, then
                        ' the box is closed as if dismissed.
                        Messages.Add(CStr(frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                        frm.Close()
                    ElseIf TypeOf frm Is mFrmRptPrint AndAlso CType(frm, mFrmRptPrint).mrpt IsNot Nothing Then
                        Pages.AddRange(CType(frm, mFrmRptPrint).mrpt.Document.Pages.Select(Function(p) p.Lines))
                        frm.Close()
                    ElseIf Not (TypeOf frm Is mFrmTY2521 OrElse TypeOf frm Is mFrmプリント範囲 OrElse TypeOf frm Is mFrmRptPrint OrElse TypeOf frm Is Frmモニター明細.mFrmモニター明細) AndAlso DialogAction IsNot Nothing Then
                        DialogAction(frm)
                    End If
                Next
            End Sub
        AddHandler tmrScript.Tick,
            Sub()
                ' blnStarted is set before the script runs, because the script's modal dialogs
                ' keep pumping messages and this timer would otherwise start it again.
                If blnStarted OrElse gFrmプリント範囲 Is Nothing OrElse Not gFrmプリント範囲.Visible Then Exit Sub
                blnStarted = True
                Try
                    script(gFrmプリント範囲)
                Catch ex As Exception
                    exFail = ex
                Finally
                    ' F1 is pressed even when the script throws, so the program ends and the pump
                    ' loop below can finish.
                    If gFrmプリント範囲 IsNot Nothing Then gFrmプリント範囲.subFkey_Exec(1)
                End Try
            End Sub
        tmr.Start()
        tmrScript.Start()
        ' Show rather than ShowDialog, so the pump loop below keeps control and can stop once the
        ' main form has closed.
        frmMain.Show()
        ' Pump until the program has ended (F1) and its dialogs are gone.
        Do Until blnClosed AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal)
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        tmr.Stop()
        tmrScript.Stop()
        DialogAction = Nothing
        ' A script failure is rethrown only after the timers stop and DialogAction is cleared,
        ' with the original kept as the inner exception.
        If exFail IsNot Nothing Then Throw New Exception(exFail.Message, exFail)
        ' Fails the test when the print-range screen never became visible, so the script never
        ' ran.
        Assert.True(blnStarted, "the print-range screen never showed")
    End Sub

    ''' <summary>Answers a dialog: its text box gets strText, then its OK button is clicked.</summary>
    Public Sub Answer(ByVal frm As Form, ByVal strText As String)
        Dim lst As New List(Of Control)
        ' Collects every control at any depth with an explicit stack; pops come in reverse order,
        ' so the first text box and OK button below are first in this walk, not in tab order.
        Dim stk As New Stack(Of Control)(frm.Controls.Cast(Of Control))
        Do While stk.Count > 0
            Dim ctl As Control = stk.Pop()
            lst.Add(ctl)
            For Each c As Control In ctl.Controls
                stk.Push(c)
            Next
        Loop
        ' First throws when the dialog has no text box or no button labelled OK.
        lst.OfType(Of TextBox).First().Text = strText
        lst.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
    End Sub

    ''' <summary>The save dialog answers with this file (or Cancel when Nothing).</summary>
    Public Sub SaveAs(ByVal frm As mFrmプリント範囲, ByVal strFile As String)
        ' Replaces the save-dialog function on the form's gobjCommDB so no real dialog opens; the
        ' F7 and F8 outputs get their file name, or a Cancel, from here.
        frm.gobjCommDB.mfncSaveDialog =
            Function(dlg)
                If strFile Is Nothing Then Return DialogResult.Cancel
                dlg.FileName = strFile
                Return DialogResult.OK
            End Function
    End Sub

    Public Function TempFile(ByVal strExt As String) As String
        ' The "N" format gives 32 hex digits without dashes, so each call names a new file; the
        ' file itself is not created.
        Return Path.Combine(Path.GetTempPath(), "ty2521_" & Guid.NewGuid.ToString("N") & strExt)
    End Function

    ''' <summary>
    ''' Expected message texts are read from msg_mst, so the asserts follow the table's wording
    ''' instead of copies of it.
    ''' </summary>
    Public Function Msg(ByVal intNo As Integer) As String
        Using cnn As New NpgsqlConnection(CONN)
            cnn.Open()
            Using cmd As New NpgsqlCommand("SELECT msg FROM msg_mst WHERE msgno = @no", cnn)
                cmd.Parameters.AddWithValue("no", intNo)
                Return CStr(cmd.ExecuteScalar())
            End Using
        End Using
    End Function
End Module
