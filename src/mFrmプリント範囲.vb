'*************************************
'プリント範囲画面
' 項目・チェック・ラジオは mFrmTY2521 から渡された定義で配置する。
'*************************************
Public Class mFrmプリント範囲
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Range entry form whose layout is built at load time from definitions the caller assigns:
    ''' gudt項目Data for up to 23 From/To text box pairs, plus the check box and radio button group
    ''' definitions. Formatting, validation and F-key dispatch happen here. All other actions go out
    ''' as events carrying an item, key or option number for the owning form to handle. Before Load
    ''' the caller must set the definition arrays, gobjCommDB and the globals read here, and call
    ''' subFkey_Function to enable keys. Items 1 (store) and 6 (department) switch to a checked-list
    ''' picker when their flag is 10 or 11.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    Public gobjCommDB As clsCommDB
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public mstr画面定義_File As String = ""
    Public glngIni担当者 As Long

    Public gudt項目Data() As udt項目Data
    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data

    ''' <summary>
    ''' Slots 1–24 as in CntFP; after subFkey_Function, CntFP holds this same array.
    ''' </summary>
    Public Fkey(24) As Boolean
    ''' <summary>
    ''' When True, the next Validating is skipped once and the flag reset, so focus can leave a box
    ''' whose entry is invalid.
    ''' </summary>
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' Result of the most recent field check; True means the last checked box failed.
    ''' </summary>
    Public mblnERR_On As Boolean

    Public WithEvents CntHP As New CntHP
    Public WithEvents CntFP As New CntFP
    Public gFrm店舗選択 As New mFrm店舗選択
    Public gFrm部門選択 As New mFrm部門選択

    Public txt店舗From As New NnsTextBox.NnsTextBox, txt店舗To As New NnsTextBox.NnsTextBox
    Public txt年月From As New NnsTextBox.NnsTextBox, txt年月To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox, txt日付To As New NnsTextBox.NnsTextBox
    Public txt大分類From As New NnsTextBox.NnsTextBox, txt大分類To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox, txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox, txt部門To As New NnsTextBox.NnsTextBox
    Public txt仕入先From As New NnsTextBox.NnsTextBox, txt仕入先To As New NnsTextBox.NnsTextBox
    Public txtメーカーFrom As New NnsTextBox.NnsTextBox, txtメーカーTo As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox, txt商品To As New NnsTextBox.NnsTextBox
    Public txt得意先From As New NnsTextBox.NnsTextBox, txt得意先To As New NnsTextBox.NnsTextBox
    Public txt担当者From As New NnsTextBox.NnsTextBox, txt担当者To As New NnsTextBox.NnsTextBox
    Public txtクラスFrom As New NnsTextBox.NnsTextBox, txtクラスTo As New NnsTextBox.NnsTextBox
    Public txt委託From As New NnsTextBox.NnsTextBox, txt委託To As New NnsTextBox.NnsTextBox
    Public txtレポートFrom As New NnsTextBox.NnsTextBox, txtレポートTo As New NnsTextBox.NnsTextBox
    Public txtレジFrom As New NnsTextBox.NnsTextBox, txtレジTo As New NnsTextBox.NnsTextBox
    Public txt品番From As New NnsTextBox.NnsTextBox, txt品番To As New NnsTextBox.NnsTextBox
    Public txtカラーFrom As New NnsTextBox.NnsTextBox, txtカラーTo As New NnsTextBox.NnsTextBox
    Public txtサイズFrom As New NnsTextBox.NnsTextBox, txtサイズTo As New NnsTextBox.NnsTextBox
    Public txt季節From As New NnsTextBox.NnsTextBox, txt季節To As New NnsTextBox.NnsTextBox
    Public txt年月日From As New NnsTextBox.NnsTextBox, txt年月日To As New NnsTextBox.NnsTextBox
    Public txt年月日２From As New NnsTextBox.NnsTextBox, txt年月日２To As New NnsTextBox.NnsTextBox
    Public txt年月日３From As New NnsTextBox.NnsTextBox, txt年月日３To As New NnsTextBox.NnsTextBox
    Public txt年月日４From As New NnsTextBox.NnsTextBox, txt年月日４To As New NnsTextBox.NnsTextBox
    Public lbl年月 As New Label
    Public cbo部門From As New ComboBox, cbo部門To As New ComboBox

    Public chk1_1 As New CheckBox, chk1_2 As New CheckBox, chk1_3 As New CheckBox, chk1_4 As New CheckBox, chk1_5 As New CheckBox, chk1_6 As New CheckBox
    Public chk2_1 As New CheckBox, chk2_2 As New CheckBox, chk2_3 As New CheckBox, chk2_4 As New CheckBox, chk2_5 As New CheckBox, chk2_6 As New CheckBox
    Public rbn1_1 As New RadioButton, rbn1_2 As New RadioButton, rbn1_3 As New RadioButton, rbn1_4 As New RadioButton, rbn1_5 As New RadioButton, rbn1_6 As New RadioButton
    Public rbn2_1 As New RadioButton, rbn2_2 As New RadioButton, rbn2_3 As New RadioButton, rbn2_4 As New RadioButton, rbn2_5 As New RadioButton, rbn2_6 As New RadioButton
    Public rbn3_1 As New RadioButton, rbn3_2 As New RadioButton, rbn3_3 As New RadioButton, rbn3_4 As New RadioButton, rbn3_5 As New RadioButton, rbn3_6 As New RadioButton

    ''' <summary>
    ''' Indexed by item number 1–23; index 0 is Nothing.
    ''' </summary>
    Private mtxtFrom() As NnsTextBox.NnsTextBox
    Private mtxtTo() As NnsTextBox.NnsTextBox
    Private mlbl(23) As Label
    Private mlblKara(23) As Label
    ''' <summary>
    ''' [group, option] with row 0 and column 0 empty: two check groups and three radio groups of
    ''' six options each.
    ''' </summary>
    Private mchk(,) As CheckBox
    Private mrbn(,) As RadioButton

    '項目の種類
    Private Const M_CODE As Integer = 0
    Private Const M_NENGETU As Integer = 1
    Private Const M_HIDUKE As Integer = 2

    Public Sub New()
        ' The position in this list defines the item number used by the labels, the definitions,
        ' Tag values and events; for example, 1 store, 2 year-month, 3 date, 6 department.
        mtxtFrom = New NnsTextBox.NnsTextBox() {Nothing, txt店舗From, txt年月From, txt日付From, txt大分類From, txt分類From, txt部門From, txt仕入先From, txtメーカーFrom, txt商品From, txt得意先From, txt担当者From, txtクラスFrom, txt委託From, txtレポートFrom, txtレジFrom, txt品番From, txtカラーFrom, txtサイズFrom, txt季節From, txt年月日From, txt年月日２From, txt年月日３From, txt年月日４From}
        mtxtTo = New NnsTextBox.NnsTextBox() {Nothing, txt店舗To, txt年月To, txt日付To, txt大分類To, txt分類To, txt部門To, txt仕入先To, txtメーカーTo, txt商品To, txt得意先To, txt担当者To, txtクラスTo, txt委託To, txtレポートTo, txtレジTo, txt品番To, txtカラーTo, txtサイズTo, txt季節To, txt年月日To, txt年月日２To, txt年月日３To, txt年月日４To}
        mchk = New CheckBox(,) {{Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
                                {Nothing, chk1_1, chk1_2, chk1_3, chk1_4, chk1_5, chk1_6},
                                {Nothing, chk2_1, chk2_2, chk2_3, chk2_4, chk2_5, chk2_6}}
        mrbn = New RadioButton(,) {{Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing},
                                   {Nothing, rbn1_1, rbn1_2, rbn1_3, rbn1_4, rbn1_5, rbn1_6},
                                   {Nothing, rbn2_1, rbn2_2, rbn2_3, rbn2_4, rbn2_5, rbn2_6},
                                   {Nothing, rbn3_1, rbn3_2, rbn3_3, rbn3_4, rbn3_5, rbn3_6}}

        Me.ClientSize = New Size(1010, 640)
        Me.BackColor = Color.FromArgb(224, 224, 224)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
        Me.KeyPreview = True
        Me.Font = New Font(SystemFonts.DefaultFont.FontFamily, 10)
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)

        For intI As Integer = 1 To 23
            ' Item 2's label is the public lbl年月, so code that uses lbl年月 reaches the same label.
            mlbl(intI) = If(intI = 2, lbl年月, New Label)
            mlblKara(intI) = New Label With {.Text = "～", .AutoSize = True}
            mlbl(intI).TextAlign = ContentAlignment.MiddleLeft
            For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                ' Tag holds the item number, which every handler and event below reads.
                txt.Tag = intI
                txt.Visible = False
                AddHandler txt.GotFocus, AddressOf subTxt_Got
                AddHandler txt.TextChanged, AddressOf subTxt_Chg
                AddHandler txt.KeyDown, AddressOf subTxt_KeyDown
                AddHandler txt.Validating, AddressOf subTxt_Validating
                AddHandler txt.LostFocus, AddressOf subTxt_Lost
                AddHandler txt.Click, AddressOf subTxt_Click
            Next
            mlbl(intI).Visible = False
            mlblKara(intI).Visible = False
            Me.Controls.AddRange(New Control() {mlbl(intI), mtxtFrom(intI), mlblKara(intI), mtxtTo(intI)})
        Next
        For Each cbo As ComboBox In New ComboBox() {cbo部門From, cbo部門To}
            cbo.DropDownStyle = ComboBoxStyle.DropDownList
            cbo.Visible = False
            cbo.Width = 170
            ' The combos are out of the tab order; a choice copies the code into the department
            ' text box.
            cbo.TabStop = False
            AddHandler cbo.SelectionChangeCommitted, AddressOf subCbo部門_Chg
            Me.Controls.Add(cbo)
        Next
        AddHandler CntFP.FP_Click, AddressOf subFkey_Exec
    End Sub

    ''' <summary>項目の種類（0:コード 1:年月 2:日付）</summary>
    Private Shared Function FncKind(ByVal intI As Integer) As Integer
        Select Case intI
            Case 2
                Return M_NENGETU
            Case 3, 20, 21, 22, 23
                Return M_HIDUKE
        End Select
        Return M_CODE
    End Function

    ''' <summary>項目の開始値</summary>
    Private Function FncInit(ByVal intI As Integer, ByVal blnTo As Boolean) As String
        ' Date items start at gintSTART_Date; code items start at their definition values.
        Select Case FncKind(intI)
            Case M_NENGETU
                ' yyyymmdd \ 100 leaves yyyymm, which "0000/00" formats as "yyyy/mm".
                Return Format(gintSTART_Date \ 100, "0000/00")
            Case M_HIDUKE
                Return Format(gintSTART_Date, "0000/00/00")
        End Select
        Return CStr(If(blnTo, gudt項目Data(intI).mlngInitTo, gudt項目Data(intI).mlngInitFrom))
    End Function

    Private Function FncFree(ByVal intI As Integer) As Boolean
        ' Only items 1 and 6, and only with flag 10 or 11. The text box is then read-only, and the
        ' value comes from the picker dialog.
        Return (intI = 1 Or intI = 6) AndAlso (gudt項目Data(intI).mintFlag = 10 Or gudt項目Data(intI).mintFlag = 11)
    End Function

    ''' <summary>チェック・ラジオの選択肢の値（例 "mblnchkNm{0}Flag"）</summary>
    Private Shared Function FncOpt(ByVal udt As udtボックス項目Data, ByVal strField As String, ByVal intN As Integer) As Object
        ' Reads a field of the definition by name, with {0} replaced by the option number;
        ' "mintchkNm{0}_X" with 3 reads mintchkNm3_X. A name that does not exist throws.
        Return GetType(udtボックス項目Data).GetField(String.Format(strField, intN)).GetValue(udt)
    End Function

    '*************************************
    '画面作成（定義から配置）
    '*************************************
    Private Sub mFrmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim intI As Integer
        Dim intX As Integer

        ' The form keeps its own copy, which F13 changes without touching the module value.
        glngIni担当者 = modGlobal.glngIni担当者
        For intI = 1 To UBound(gudt項目Data)
            With gudt項目Data(intI)
                ' Items with flag 0 stay hidden and are skipped by every check.
                If .mintFlag = 0 Then Continue For
                ' Item 3 always gets a To box here; subDate_To_Disp at the end of Load then
                ' decides whether it shows.
                Dim blnTo As Boolean = (.mintToTxtFlag = 1 Or intI = 3)
                mlbl(intI).Text = .mstrName.Trim
                mlbl(intI).SetBounds(.mintPosX, .mintPosY, 130, 24)
                intX = .mintPosX + 135
                For Each txt As NnsTextBox.NnsTextBox In New NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    ' Code items use the defined length; year-month needs at least 7 characters
                    ' for "yyyy/mm" and dates at least 10 for "yyyy/mm/dd".
                    txt.MaxLength = If(FncKind(intI) = M_CODE, .mintNnsMaxByte, Math.Max(.mintNnsMaxByte, If(FncKind(intI) = M_HIDUKE, 10, 7)))
                    ' 10 px per character plus 16, with at least 4 characters; MaxLength 5 gives
                    ' 66 px.
                    txt.Width = Math.Max(txt.MaxLength, 4) * 10 + 16
                    txt.TextAlign = If(FncKind(intI) = M_CODE, HorizontalAlignment.Right, HorizontalAlignment.Center)
                    txt.ReadOnly = FncFree(intI)
                Next
                mtxtFrom(intI).Location = New Point(intX, .mintPosY)
                ' The tab order follows the item number, From before To.
                mtxtFrom(intI).TabIndex = intI * 2
                mtxtTo(intI).TabIndex = intI * 2 + 1
                intX = intX + mtxtFrom(intI).Width + 6
                ' The department combo sits between the From box and "～" only when department is
                ' not a free-select item.
                If intI = 6 And Not FncFree(6) Then
                    cbo部門From.Location = New Point(intX, .mintPosY)
                    cbo部門From.Visible = True
                    intX = intX + cbo部門From.Width + 6
                End If
                mlblKara(intI).Location = New Point(intX, .mintPosY + 3)
                mtxtTo(intI).Location = New Point(intX + 26, .mintPosY)
                If intI = 6 And Not FncFree(6) Then
                    cbo部門To.Location = New Point(mtxtTo(6).Right + 6, .mintPosY)
                    cbo部門To.Visible = blnTo
                End If
                mlbl(intI).Visible = True
                mtxtFrom(intI).Visible = True
                mtxtTo(intI).Visible = blnTo
                mlblKara(intI).Visible = blnTo
            End With
        Next
        subBox_Set(gudtチェックボックス項目Data, mchk, 2, AddressOf subChk_Chg)
        subBox_Set(gudtラジオボックス項目Data, mrbn, 3, AddressOf subRbn_Chg)
        subInit_Set()

        ' Entries are "cccc name" with a zero-padded code, which subCbo部門_Chg splits at the first
        ' space.
        If gudt項目Data(6).mintFlag <> 0 And Not FncFree(6) Then
            For Each dRow As DataRow In gobjBumon.FncList_Get().Rows
                cbo部門From.Items.Add(Format(dRow("cd"), "0000") & " " & CStr(dRow("nm")))
                cbo部門To.Items.Add(Format(dRow("cd"), "0000") & " " & CStr(dRow("nm")))
            Next
        End If
        ' Each picker list is loaded once per Load, with every code checked.
        If FncFree(1) Then gFrm店舗選択.subList_Load()
        If FncFree(6) Then gFrm部門選択.subList_Load()
        subDate_To_Disp()
    End Sub

    ''' <summary>チェック・ラジオのグループを定義から作る</summary>
    Private Sub subBox_Set(ByVal udtData() As udtボックス項目Data, ByVal ctl(,) As Object, ByVal intMax As Integer, ByVal hdl As EventHandler)
        For intG As Integer = 1 To intMax
            ' A group is skipped when the definition array has no entry for it or its flag is not
            ' 1; its controls then get no Tag and no handler.
            If intG > UBound(udtData) OrElse udtData(intG).mintFlag <> 1 Then Continue For
            Dim gbx As New GroupBox
            gbx.Text = udtData(intG).mstrGbxNm.Trim
            gbx.SetBounds(udtData(intG).mintLocationX, udtData(intG).mintLocationY, udtData(intG).mintSizeWidth, udtData(intG).mintSizeHeight)
            For intN As Integer = 1 To 6
                Dim btn As ButtonBase = ctl(intG, intN)
                ' Tag = group*10 + option, so group 2 option 3 gets 23; the handlers decode it
                ' with \ 10 and Mod 10.
                btn.Tag = intG * 10 + intN
                If Not CBool(FncOpt(udtData(intG), "mblnchkNm{0}Flag", intN)) Then Continue For
                btn.Text = CStr(FncOpt(udtData(intG), "mstrchkNm{0}", intN)).Trim
                btn.Location = New Point(CInt(FncOpt(udtData(intG), "mintchkNm{0}_X", intN)), CInt(FncOpt(udtData(intG), "mintchkNm{0}_Y", intN)))
                ' Width is capped at 150 px and at the group box width less the option's left edge
                ' and 4 px.
                btn.Width = Math.Min(150, udtData(intG).mintSizeWidth - btn.Left - 4)
                gbx.Controls.Add(btn)
            Next
            Me.Controls.Add(gbx)
            ' Handlers are attached for all six options in the group, including those not shown.
            For intN As Integer = 1 To 6
                If TypeOf ctl(intG, intN) Is CheckBox Then
                    AddHandler DirectCast(ctl(intG, intN), CheckBox).CheckedChanged, hdl
                Else
                    AddHandler DirectCast(ctl(intG, intN), RadioButton).CheckedChanged, hdl
                End If
            Next
        Next
    End Sub

    '*************************************
    '開始値を入れる（F3 でも使う）
    '*************************************
    Private Sub subInit_Set()
        For intI As Integer = 1 To UBound(gudt項目Data)
            If gudt項目Data(intI).mintFlag = 0 Then Continue For
            mtxtFrom(intI).Text = FncInit(intI, False)
            mtxtTo(intI).Text = FncInit(intI, True)
        Next
        ' Setting Checked here runs subChk_Chg and subRbn_Chg, so the check and radio events fire
        ' during Load and on F3.
        For intG As Integer = 1 To 2
            For intN As Integer = 1 To 6
                If intG <= UBound(gudtチェックボックス項目Data) Then mchk(intG, intN).Checked = CBool(FncOpt(gudtチェックボックス項目Data(intG), "mblnchkNm{0}_Chk", intN))
            Next
        Next
        For intG As Integer = 1 To 3
            For intN As Integer = 1 To 6
                ' Only True is applied, so if a definition marks several options, the last marked
                ' one stays selected.
                If intG <= UBound(gudtラジオボックス項目Data) AndAlso CBool(FncOpt(gudtラジオボックス項目Data(intG), "mblnchkNm{0}_Chk", intN)) Then mrbn(intG, intN).Checked = True
            Next
        Next
        mblnERR_On = False
        ' Clears any earlier error so that a reset starts with no message.
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
    End Sub

    Private Sub mFrmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub

    '*************************************
    'Ｆキーの有効化
    '*************************************
    Public Sub subFkey_Function()
        CntFP.subFkey_Set(Fkey)
    End Sub

    Private Sub mFrmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' F1–F12 become 1–12, plus 12 with Shift; Shift+F5 gives 17.
            subFkey_Exec(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        End If
    End Sub

    '*************************************
    'Ｆキー処理（3:中止 13:担当者 は画面で、他は Out へ）
    '*************************************
    Public Sub subFkey_Exec(ByVal intNo As Integer)
        ' A key whose slot is off is ignored, whether it came from the keyboard or a footer
        ' button.
        If Not Fkey(intNo) Then Exit Sub
        Select Case intNo
            Case 3
                subInit_Set()
                RaiseEvent Frmプリント範囲_Disp_New_Go()
            Case 13
                sub担当者_Set()
            ' Any other enabled slot number matches no case here and only brings focus back below.
            Case 1, 5, 6, 7, 8, 17
                '入力中の項目もチェックしてから
                If intNo >= 5 And intNo <= 8 AndAlso TypeOf Me.ActiveControl Is NnsTextBox.NnsTextBox Then FncTxt_Chk(Me.ActiveControl)
                RaiseEvent Frmプリント範囲_Out(intNo)
        End Select
        '閉じたダイアログからこの画面の入力へ戻す
        If Me.Visible Then
            Me.Activate()
            If Me.ActiveControl IsNot Nothing Then Me.ActiveControl.Focus()
        End If
    End Sub

    Private Sub sub担当者_Set()
        Dim strIn As String = InputBox("担当者番号を入力してください。", "担当者", Format(glngIni担当者, "00000"))
        ' Cancel or empty input, more than five characters, or any non-digit leaves the value
        ' unchanged; "123" becomes 123 and shows as "00123".
        If strIn.Length = 0 OrElse strIn.Length > 5 OrElse Not strIn.All(AddressOf Char.IsDigit) Then Exit Sub
        glngIni担当者 = CLng(strIn)
        ' Header slot 8 shows the staff number.
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
        CntHP.mcntHP_Disp()
    End Sub

    '*************************************
    '入力チェック（離れる時）
    '*************************************
    Public Function fnc入力チェック(ByVal txt As NnsTextBox.NnsTextBox) As Boolean
        Dim intI As Integer = CInt(txt.Tag)
        ' Slashes are removed, so "yyyy/mm" and "yyyymm" are both accepted.
        Dim strFrom As String = mtxtFrom(intI).Text.Replace("/", "").Trim
        Dim strTo As String = mtxtTo(intI).Text.Replace("/", "").Trim
        Dim strVal As String = If(txt Is mtxtFrom(intI), strFrom, strTo)

        ' Free-select and unused items always pass.
        If FncFree(intI) Or gudt項目Data(intI).mintFlag = 0 Then Return True
        If strVal.Length = 0 OrElse Not strVal.All(AddressOf Char.IsDigit) Then Return False
        Select Case FncKind(intI)
            Case M_NENGETU
                ' Appending "01" checks the year-month as a real date, and only six digits reach 8
                ' characters; the value is then shown again with a slash.
                If Not FncDate_Chk(strVal & "01") Then Return False
                txt.Text = strVal.Substring(0, 4) & "/" & strVal.Substring(4)
            Case M_HIDUKE
                If Not FncDate_Chk(strVal) Then Return False
                txt.Text = strVal.Substring(0, 4) & "/" & strVal.Substring(4, 2) & "/" & strVal.Substring(6)
            Case Else
                ' The definition's initial From and To values are also the allowed range for code
                ' items.
                If CLng(strVal) < gudt項目Data(intI).mlngInitFrom Or CLng(strVal) > gudt項目Data(intI).mlngInitTo Then Return False
        End Select
        ' The order is checked only when the To box is visible and both sides are all digits; From
        ' 50 with To 10 fails, and dates compare as yyyymmdd numbers.
        If mtxtTo(intI).Visible AndAlso strFrom.Length > 0 AndAlso strTo.Length > 0 AndAlso strFrom.All(AddressOf Char.IsDigit) AndAlso strTo.All(AddressOf Char.IsDigit) Then
            If CDec(strFrom) > CDec(strTo) Then Return False
        End If
        Return True
    End Function

    Private Shared Function FncDate_Chk(ByVal strVal As String) As Boolean
        Dim dt As Date
        ' Exactly eight characters that form a real calendar date.
        Return strVal.Length = 8 AndAlso Date.TryParseExact(strVal, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, dt)
    End Function

    Private Sub subTxt_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If mblnChk_Cancel Then
            mblnChk_Cancel = False
            Exit Sub
        End If
        ' Cancel keeps focus in the box until its entry passes.
        e.Cancel = Not FncTxt_Chk(sender)
    End Sub

    ''' <summary>チェックしてエラー状態とメッセージを出す</summary>
    Private Function FncTxt_Chk(ByVal txt As NnsTextBox.NnsTextBox) As Boolean
        mblnERR_On = Not fnc入力チェック(txt)
        ' The error text is the item's mstrMemo1, shown in the footer message line.
        CntFP.mcntFPstrMsg = If(mblnERR_On, gudt項目Data(CInt(txt.Tag)).mstrMemo1.Trim, "")
        CntFP.cntsubFP_Disp(5)
        Return Not mblnERR_On
    End Function

    Private Sub subTxt_Lost(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Lost(CInt(sender.Tag))
    End Sub

    Private Sub subTxt_Got(ByVal sender As Object, ByVal e As EventArgs)
        ' The whole text is selected on focus, so typing replaces it.
        CType(sender, TextBox).SelectAll()
        RaiseEvent Frmプリント範囲_Got(CInt(sender.Tag))
    End Sub

    Private Sub subTxt_Chg(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Txtchg(CInt(sender.Tag))
    End Sub

    Private Sub subTxt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Stops Enter from being passed on as a key press.
        e.SuppressKeyPress = True
        RaiseEvent Frmプリント範囲_TxtIn(CInt(sender.Tag))
        ' Enter opens the picker on free-select items and otherwise moves to the next tab stop,
        ' wrapping at the end.
        If FncFree(CInt(sender.Tag)) Then
            subTxt_Click(sender, e)
        Else
            Me.SelectNextControl(sender, True, True, False, True)
        End If
    End Sub

    '自由選択の項目はリストを開く
    Private Sub subTxt_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Non-free items map to 0, so clicking them does nothing.
        Select Case If(FncFree(CInt(sender.Tag)), CInt(sender.Tag), 0)
            Case 1
                ' ShowDialog hides the form on close without disposing it, so the same picker and
                ' its checks are reused; closing runs subResult_Set.
                gFrm店舗選択.ShowDialog(Me)
            Case 6
                gFrm部門選択.ShowDialog(Me)
        End Select
    End Sub

    Private Sub subCbo部門_Chg(ByVal sender As Object, ByVal e As EventArgs)
        Dim cbo As ComboBox = sender
        Dim txt As NnsTextBox.NnsTextBox = If(cbo Is cbo部門From, txt部門From, txt部門To)
        If cbo.SelectedIndex < 0 Then Exit Sub
        ' The code before the first space is parsed, so leading zeros drop: "0012 name" gives
        ' "12". Focus then moves to the box, so leaving it runs Validating.
        txt.Text = CStr(CInt(cbo.SelectedItem.ToString.Split(" "c)(0)))
        txt.Focus()
    End Sub

    Private Sub subChk_Chg(ByVal sender As Object, ByVal e As EventArgs)
        ' Check events fire for both checking and unchecking and carry the option number 1–6.
        Select Case CInt(sender.Tag) \ 10
            Case 1
                RaiseEvent Frmプリント範囲_Chk1Chg(CInt(sender.Tag) Mod 10)
            Case 2
                RaiseEvent Frmプリント範囲_Chk2chg(CInt(sender.Tag) Mod 10)
        End Select
    End Sub

    Private Sub subRbn_Chg(ByVal sender As Object, ByVal e As EventArgs)
        ' Changing the radio selection raises CheckedChanged on the old and the new option; only
        ' the newly checked one goes on.
        If Not CType(sender, RadioButton).Checked Then Exit Sub
        Dim intN As Integer = CInt(sender.Tag) Mod 10
        Select Case CInt(sender.Tag) \ 10
            Case 1
                ' Groups 1 and 3 also store the option in module globals; group 2 instead updates
                ' whether the To date shows.
                gintRbn1_Type = intN
                RaiseEvent Frmプリント範囲_Rbn1Chg(intN)
            Case 2
                subDate_To_Disp()
                RaiseEvent Frmプリント範囲_Rbn2Chg(intN)
            Case 3
                gintRbn3_Type = intN
                RaiseEvent Frmプリント範囲_Rbn3Chg(intN)
        End Select
    End Sub

    ''' <summary>日付Toは期間指定の時だけ（その期間だけが読む）</summary>
    Private Sub subDate_To_Disp()
        ' The To date shows only when item 3 is in use and option 6 of radio group 2 is checked.
        Dim blnOn As Boolean = gudt項目Data(3).mintFlag <> 0 And rbn2_6.Checked
        txt日付To.Visible = blnOn
        mlblKara(3).Visible = blnOn
    End Sub
End Class

'*************************************
'コード選択（自由選択の一覧）
'*************************************
Public Class mFrmコード選択
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' mlst items and mintCd entries share the same index.
    ''' </summary>
    Protected mlst As New CheckedListBox
    Protected mintCd As New List(Of Integer)

    Public Sub New()
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Me.ClientSize = New Size(320, 400)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        mlst.SetBounds(10, 10, 300, 340)
        mlst.CheckOnClick = True
        btnOK.SetBounds(230, 360, 80, 30)
        Me.Controls.AddRange(New Control() {mlst, btnOK})
        Me.AcceptButton = btnOK
    End Sub

    ''' <summary>一覧（cd, nm）を全て選択済みで入れる</summary>
    Protected Sub subList_Fill(ByVal dtb As DataTable)
        ' Each fill replaces the list, and every code starts checked.
        mlst.Items.Clear()
        mintCd.Clear()
        For Each dRow As DataRow In dtb.Rows
            mintCd.Add(CInt(dRow("cd")))
            mlst.Items.Add(CStr(dRow("cd")) & " " & CStr(dRow("nm")), True)
        Next
        ' The result arrays are filled straight after loading, so selections exist even if the
        ' dialog is never opened.
        subResult_Set()
    End Sub

    Protected Overridable Sub subResult_Set()
    End Sub

    Private Sub mFrmコード選択_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Every close, by OK or the close box, stores the current checks; no path discards them.
        subResult_Set()
    End Sub
End Class

Public Class mFrm店舗選択
    Inherits mFrmコード選択

    Public mintTenpo_Max As Integer
    Public mudtTENPO_SET() As udtTENPO_SEL

    Public Structure udtTENPO_SEL
        Public blnTSEL As Boolean
        Public intCd As Integer
    End Structure

    Public Sub subList_Load()
        Me.Text = "店舗選択"
        subList_Fill(gobjTenpo.FncList_Get())
    End Sub

    Protected Overrides Sub subResult_Set()
        mintTenpo_Max = mintCd.Count
        ' ReDim to the count gives count + 1 slots, and only 0..count-1 are filled; three stores
        ' fill indices 0–2 and leave 3 at defaults.
        ReDim mudtTENPO_SET(mintTenpo_Max)
        For intI As Integer = 0 To mintTenpo_Max - 1
            mudtTENPO_SET(intI).intCd = mintCd(intI)
            mudtTENPO_SET(intI).blnTSEL = mlst.GetItemChecked(intI)
        Next
    End Sub
End Class

Public Class mFrm部門選択
    Inherits mFrmコード選択

    Public mintBumon_Max As Integer
    Public mudtBUMON_SET() As udtBUMON_SEL

    Public Structure udtBUMON_SEL
        Public blnBSEL As Boolean
        Public intCd As Integer
    End Structure

    Public Sub subList_Load()
        Me.Text = "部門選択"
        subList_Fill(gobjBumon.FncList_Get())
    End Sub

    Protected Overrides Sub subResult_Set()
        mintBumon_Max = mintCd.Count
        ' The same sizing as the store picker: count + 1 slots with the last left at defaults.
        ReDim mudtBUMON_SET(mintBumon_Max)
        For intI As Integer = 0 To mintBumon_Max - 1
            mudtBUMON_SET(intI).intCd = mintCd(intI)
            mudtBUMON_SET(intI).blnBSEL = mlst.GetItemChecked(intI)
        Next
    End Sub
End Class
