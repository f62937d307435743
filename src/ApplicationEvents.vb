Namespace My
    '*************************************
    'アプリケーション定義（メインフォーム：mFrmTY2521）
    '*************************************
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Sets up the application to use Windows authentication, allow several running copies,
        ''' enable visual styles and end when the main form closes, then creates mFrmTY2521 as that
        ''' main form.
        ''' </summary>
        Public Sub New()
            MyBase.New(ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TY2521.mFrmTY2521
        End Sub
    End Class
End Namespace
