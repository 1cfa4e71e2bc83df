Namespace My
    ' The VB application framework's start: SplashScreen1, then the default instance of GotABotClass.
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.GotABot.GotABotClass
        End Sub

        Protected Overrides Sub OnCreateSplashScreen()
            Me.SplashScreen = Global.GotABot.SplashScreen1
        End Sub
    End Class
End Namespace
