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
            ' Mono: the WCF client posts its completions to the UI thread's synchronization context,
            ' which FileTrans blocks while it waits for the reply, so each such call hung until its
            ' 1-minute timeout. No code here uses the context, so none is installed.
            Global.System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BraleVio.frmMain
        End Sub
    End Class
End Namespace
