Namespace My
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            ' Das Formular versteckt sich in Load (Tray-Programm); Beenden im Menü beendet das Programm.
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
            ' Unter Mono bleibt der GetVer-Aufruf im Timer sonst an der Synchronisierung mit dem UI-Thread hängen.
            Global.System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PN_AndroidWS_Service_Monitor.PN_AndroidWS_Service_Monitor
            ' Mono nimmt NotifyIcon1 nicht in components auf; ohne Freigabe bleibt das Programm nach Beenden hängen.
            Dim Monitor As Global.PN_AndroidWS_Service_Monitor.PN_AndroidWS_Service_Monitor = Me.MainForm
            AddHandler Monitor.Disposed, Sub() Monitor.NotifyIcon1.Dispose()
        End Sub
    End Class
End Namespace
