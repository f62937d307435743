Namespace NnsTextBox
    '*************************************
    '入力テキストボックス（プリント範囲の入力項目）
    '*************************************
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox
    End Class
End Namespace

'*************************************
'ヘッダー部（タイトル・名称・バージョン・店舗・端末・担当者・プリンター）
'*************************************
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Two docked strips share this file: a header that shows twelve texts from a public string
    ''' array, and a footer with twelve function-key buttons, a message label and a progress bar.
    ''' Callers fill the public arrays and fields, then call mcntHP_Disp or cntsubFP_Disp with a
    ''' mode number; neither strip redraws by itself. Footer slots 1–12 are the plain keys and 13–24
    ''' the same keys with Shift, both drawn on the same button. A click raises FP_Click with the
    ''' slot number. The enable flags come from the array passed to subFkey_Set, which is held by
    ''' reference and not copied.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    ''' <summary>
    ''' Label n shows mcntHP_NAME(n); the same index is used in both arrays.
    ''' </summary>
    Private mlbl(11) As Label

    Public Sub New()
        Dim intI As Integer
        Me.Height = 56
        Me.Dock = DockStyle.Top
        Me.BackColor = Color.SteelBlue
        For intI = 0 To 11
            mlbl(intI) = New Label With {.AutoSize = True, .ForeColor = Color.White, .BackColor = Color.Transparent}
            Me.Controls.Add(mlbl(intI))
        Next
        ' Label 0 is the title and is the only one drawn larger and bold.
        mlbl(0).Font = New Font(Me.Font.FontFamily, 14, FontStyle.Bold)
        '配置：0タイトル 1名称 2バージョン 3-4店舗 5-6端末 7-8担当者 9-10予備 11プリンター
        Dim intPos(,) As Integer = {{10, 4}, {10, 34}, {820, 4}, {500, 34}, {570, 34}, {630, 34}, {700, 34}, {750, 34}, {810, 34}, {880, 34}, {940, 34}, {500, 4}}
        ' Each row of intPos is (x, y) for the label with the same index; for example, label 2
        ' goes to (820, 4).
        For intI = 0 To 11
            mlbl(intI).Location = New Point(intPos(intI, 0), intPos(intI, 1))
        Next
    End Sub

    Public Sub mcntHP_Init()
        ' ReDim without Preserve sets all twelve entries to Nothing, so the display that follows
        ' blanks every label.
        ReDim mcntHP_NAME(11)
        mcntHP_Disp()
    End Sub

    Public Sub mcntHP_Disp()
        For intI As Integer = 0 To 11
            mlbl(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class

'*************************************
'ファンクションキー部（F1～F12、Shift で 13～24）とメッセージ・進捗
'*************************************
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' In every per-key array below, index 0 is unused; 1–12 are F1–F12 and 13–24 are the same keys
    ''' with Shift.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' Element 0 is the maximum and element 1 the current value; both are read by display mode 6.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer

    Public mbtn(12) As Button
    Public mlblMsg As New Label
    Public mpbr As New ProgressBar
    ''' <summary>
    ''' Replaced by the caller's array in subFkey_Set, which must have at least 25 entries because
    ''' display mode 1 reads up to index 24.
    ''' </summary>
    Private mblnFkey(24) As Boolean

    ''' <summary>キー番号（Shift 付きは +12）</summary>
    Public Event FP_Click(ByVal intNo As Integer)

    Public Sub New()
        Me.Height = 84
        Me.Dock = DockStyle.Bottom
        mlblMsg.SetBounds(8, 4, 760, 22)
        mlblMsg.ForeColor = Color.Red
        mpbr.SetBounds(780, 4, 200, 20)
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbr)
        For intI As Integer = 1 To 12
            ' Tag carries the key number 1–12 back to subBtn_Click. CausesValidation False lets a
            ' button be clicked without running Validating on the text box that has focus.
            mbtn(intI) = New Button With {.Tag = intI, .CausesValidation = False, .Font = New Font(Me.Font.FontFamily, 8)}
            ' Buttons are 82 px apart with an extra 8 px gap after every group of four; for
            ' example, F5 is at x = 8 + 4*82 + 1*8 = 344.
            mbtn(intI).SetBounds(8 + (intI - 1) * 82 + ((intI - 1) \ 4) * 8, 30, 78, 48)
            AddHandler mbtn(intI).Click, AddressOf subBtn_Click
            Me.Controls.Add(mbtn(intI))
        Next
        ' Fills default colours, so a mode 1 display before any caller setup shows system colours
        ' and not empty Color values.
        mcntFP_Init()
    End Sub

    Public Sub mcntFP_Init()
        ' ReDim clears all names and flags; the loop below then restores colours for slots 1–24,
        ' leaving slot 0 empty.
        ReDim mcntFPintF_FUNC(24)
        ReDim mcntFPstrL_NAME(24)
        ReDim mcntFPstrB_NAME(24)
        ReDim mcntFPcolBColor(24)
        ReDim mcntFPcolFColor(24)
        For intI As Integer = 1 To 24
            mcntFPcolBColor(intI) = SystemColors.Control
            mcntFPcolFColor(intI) = SystemColors.ControlText
        Next
    End Sub

    ''' <summary>フォームの Fkey を受けてボタンを有効にする</summary>
    Public Sub subFkey_Set(ByVal blnFkey() As Boolean)
        ' Later changes to the caller's array take effect at the next mode 1 display, because only
        ' the reference is stored.
        mblnFkey = blnFkey
        cntsubFP_Disp(1)
    End Sub

    '*************************************
    '表示 1:キー 5:メッセージ 6:進捗
    '*************************************
    Public Sub cntsubFP_Disp(ByVal intType As Integer)
        Select Case intType
            Case 1
                For intI As Integer = 1 To 12
                    ' The label name and button name are joined and trimmed, so either one may be
                    ' blank.
                    Dim strText As String = (mcntFPstrL_NAME(intI) & " " & mcntFPstrB_NAME(intI)).Trim
                    ' A second line for the Shift key is added only when its slot is enabled and
                    ' has a button name. For example, if slot 15 is enabled, the F3 button also
                    ' shows the slot 15 text after "⇧".
                    If mblnFkey(intI + 12) AndAlso mcntFPstrB_NAME(intI + 12) <> "" Then
                        strText = strText & vbCrLf & "⇧" & (mcntFPstrL_NAME(intI + 12) & " " & mcntFPstrB_NAME(intI + 12)).Trim
                    End If
                    mbtn(intI).Text = strText
                    mbtn(intI).BackColor = mcntFPcolBColor(intI)
                    mbtn(intI).ForeColor = mcntFPcolFColor(intI)
                    ' The button is enabled if either the plain or the shifted slot is on; the
                    ' receiver of FP_Click must decide whether the slot it gets is allowed.
                    mbtn(intI).Enabled = mblnFkey(intI) Or mblnFkey(intI + 12)
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
                ' Refresh paints at once, so the message appears even while long work is holding
                ' up the message loop.
                mlblMsg.Refresh()
            Case 6
                ' Maximum is kept at 1 or more and the value is clamped to 0..Maximum. For
                ' example, (10, 15) shows 10 of 10, and (0, 5) shows 1 of 1.
                mpbr.Maximum = Math.Max(mcntFPintPbar(0), 1)
                mpbr.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbr.Maximum)
                mpbr.Refresh()
        End Select
    End Sub

    Private Sub subBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intNo As Integer = CInt(CType(sender, Button).Tag)
        ' Shift is read at click time, so a button clicked with Shift held reports 13–24.
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            intNo = intNo + 12
        End If
        RaiseEvent FP_Click(intNo)
    End Sub
End Class
