'*************************************
'Mono の WinForms で終了処理を通すための補い
' Mono は使用不可（Enabled = False）のフォームへの WM_CLOSE を捨て、また入れ子のモーダル中に
' メインフォームが閉じても Application.Run を終えない。このフォームのコードが頼む Close を
' そのまま効かせ、閉じたらプログラムを終える。
'*************************************
Partial Class mFrmTY2521

    ''' <summary>
    ''' Lets a close request reach the main form even while it is disabled, and ends the main
    ''' message loop after it closes, but only once every open modal loop has finished.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_CLOSE As Integer = &H10
        If m.Msg = WM_CLOSE AndAlso Not Me.Enabled Then
            Me.Enabled = True
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub mFrmTY2521_FormClosed_Exit(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        subExit_Post(Nothing)
    End Sub

    ''' <summary>モーダルのループが終わってから、メインのループを終える</summary>
    Private Shared Sub subExit_Post(ByVal obj As Object)
        If Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal) Then
            Threading.SynchronizationContext.Current.Post(AddressOf subExit_Post, Nothing)
        Else
            Application.ExitThread()
        End If
    End Sub
End Class
