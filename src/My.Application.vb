Namespace My

    ' 应用程序设计器部分：以 Form1 为主窗体启动。
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' False lets several copies of the program run at once.
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            ' The program ends as soon as Form1 closes, even while other forms are still open.
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            ' Form1 here is its default instance, the same object My.Forms.Form1 returns.
            Me.MainForm = Global.GEtScreen.Form1
        End Sub
    End Class

End Namespace
