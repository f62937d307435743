'*************************************
'設定（テンダー種別１０種の見出しと表示有無）
' その他名（主コード gintSNAME_TENDER、サブ 1～10）の名称と値１（1:表示）を書く。
'*************************************
Public Class FrmTY2521_設定
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A fixed dialog for the ten tender headings, stored as other-name records with main code
    ''' gintSNAME_TENDER and sub 1–10. The constructor fills each row from FncSname_NM_Get and
    ''' FncSname_Set_Get. On save, each row is compared again with those getters, and only changed
    ''' rows are upserted through the shared gobjSname slot. SubSNAME_Get then runs and the dialog
    ''' closes with OK. Index 0 of both control arrays is unused.
    ''' </summary>
    Public txtNM(10) As TextBox
    Public chkSET(10) As CheckBox
    Public WithEvents btn保存 As New Button With {.Text = "保存"}
    Public btnキャンセル As New Button With {.Text = "キャンセル", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = gstrPGMID & " 設定"
        Me.ClientSize = New Size(360, 380)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.Add(New Label With {.Text = "No  見出し                          表示", .Location = New Point(16, 10), .AutoSize = True})
        For intI As Integer = 1 To 10
            ' Rows are 28 px apart starting at y = 38, so row 10 sits at y = 290, above the
            ' buttons at 335.
            Dim intY As Integer = 10 + intI * 28
            Me.Controls.Add(New Label With {.Text = CStr(intI), .Location = New Point(16, intY + 3), .AutoSize = True})
            txtNM(intI) = New TextBox With {.Location = New Point(50, intY), .Width = 200, .MaxLength = 20, .Text = FncSname_NM_Get(intI)}
            chkSET(intI) = New CheckBox With {.Location = New Point(270, intY), .AutoSize = True, .Checked = FncSname_Set_Get(intI)}
            Me.Controls.Add(txtNM(intI))
            Me.Controls.Add(chkSET(intI))
        Next
        btn保存.SetBounds(160, 335, 90, 30)
        btnキャンセル.SetBounds(258, 335, 90, 30)
        Me.Controls.Add(btn保存)
        Me.Controls.Add(btnキャンセル)
        ' Escape or the cancel button closes the dialog with Cancel and nothing is written.
        Me.CancelButton = btnキャンセル
    End Sub

    '*************************************
    '保存：変わったものだけ書き、読み直す
    '*************************************
    Private Sub btn保存_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn保存.Click
        For intI As Integer = 1 To 10
            ' Or evaluates both getters on every row. A row is written when either its name or its
            ' checkbox differs from what is read now.
            If txtNM(intI).Text <> FncSname_NM_Get(intI) Or chkSET(intI).Checked <> FncSname_Set_Get(intI) Then
                ' The single slot mudtSNAME(0) is reused for every write, so all six fields are
                ' set again before each put.
                With gobjSname
                    .mudtSNAME(0).mintKAISYA = gintIni会社
                    .mudtSNAME(0).mintMAIN = gintSNAME_TENDER
                    .mudtSNAME(0).mlngSUB = intI
                    .mudtSNAME(0).mstrNAME = txtNM(intI).Text
                    ' A checked box is stored as value1 = 1 and an unchecked one as 0; value2 is
                    ' always written as 0.
                    .mudtSNAME(0).mdecVALUE1 = If(chkSET(intI).Checked, 1, 0)
                    .mudtSNAME(0).mdecVALUE2 = 0
                    .fncその他名_put()
                End With
            End If
        Next
        ' Runs once after the loop, even when no row was written.
        SubSNAME_Get()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
