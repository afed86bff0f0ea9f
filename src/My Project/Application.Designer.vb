Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ' The textbook question comes before the menu: the program ends unless it is answered right.
        Protected Overrides Function OnStartup(ByVal e As ApplicationServices.StartupEventArgs) As Boolean
            If New Global.MOS365.dlgAuth().ShowDialog() <> DialogResult.OK Then Return False
            Return MyBase.OnStartup(e)
        End Function

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MOS365.fomStartMenu
        End Sub
    End Class
End Namespace
