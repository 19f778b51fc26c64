Namespace My
    ''' <summary>
    ''' アプリケーション フレームワークの設定（アプリケーション デザイナが書く内容）。
    ''' frmMain（タスクトレイ常駐）をメインフォームにし、閉じるとプログラムが終了する。
    ''' </summary>
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BraleVio.frmMain
        End Sub
    End Class
End Namespace
