Namespace My

    ''' <summary>
    ''' Start-up of the program through the Visual Basic application framework: the splash screen,
    ''' then the main window, whose closing ends the program.
    ''' </summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThrough()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThrough()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Dravotix.ReNCAT.GUI.frmMainMDI
        End Sub

        <Global.System.Diagnostics.DebuggerStepThrough()>
        Protected Overrides Sub OnCreateSplashScreen()
            Me.SplashScreen = Global.Dravotix.ReNCAT.GUI.SplashScreen
        End Sub
    End Class
End Namespace
