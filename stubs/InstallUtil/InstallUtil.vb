' Stand-in for the framework's installer tool InstallUtil.exe, for services only:
'   InstallUtil.exe service.exe      registers the service named by the exe's ServiceInstaller
'   InstallUtil.exe /u service.exe   removes it (stopping it first is the caller's job)
' in the folder of the stand-in service manager (stubs/ServiceControl, ServiceRegistry.vb).
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection
Imports ServiceControl

Module InstallUtil

    Function Main(args As String()) As Integer
        Try
            Dim bEntfernen As Boolean = args.Any(Function(a) a.ToLower() = "/u" Or a.ToLower() = "-u" Or a.ToLower() = "/uninstall")
            Dim sExe As String = args.LastOrDefault(Function(a) a.ToLower().EndsWith(".exe") Or a.ToLower().EndsWith(".dll"))
            If sExe Is Nothing Then Throw New ArgumentException("Aufruf: InstallUtil.exe [/u] dienst.exe")
            sExe = Path.GetFullPath(sExe)
            If Not File.Exists(sExe) Then Throw New FileNotFoundException("Datei nicht gefunden: " & sExe)

            Dim sName As String = DienstName(Assembly.LoadFrom(sExe))
            If bEntfernen Then
                ServiceRegistry.Entfernen(sName)
                Console.WriteLine("Der Dienst " & sName & " wurde entfernt.")
            Else
                ServiceRegistry.Registrieren(sName, sExe)
                Console.WriteLine("Der Dienst " & sName & " wurde installiert: " & sExe)
            End If
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("Fehler: " & ex.Message)
            Return 1
        End Try
    End Function

    ' The ServiceName of the ServiceInstaller among the installers of the exe's RunInstaller(True) classes.
    Private Function DienstName(asm As Assembly) As String
        For Each t As Type In asm.GetTypes()
            Dim attr As RunInstallerAttribute = CType(Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute)), RunInstallerAttribute)
            If attr IsNot Nothing AndAlso attr.RunInstaller AndAlso GetType(Installer).IsAssignableFrom(t) Then
                Dim sName As String = SucheDienst(CType(Activator.CreateInstance(t), Installer))
                If sName IsNot Nothing Then Return sName
            End If
        Next
        Throw New InvalidOperationException("Kein ServiceInstaller in einer RunInstaller-Klasse von " & asm.Location)
    End Function

    Private Function SucheDienst(inst As Installer) As String
        If TypeOf inst Is ServiceProcess.ServiceInstaller Then Return CType(inst, ServiceProcess.ServiceInstaller).ServiceName
        For Each i As Installer In inst.Installers
            Dim sName As String = SucheDienst(i)
            If sName IsNot Nothing Then Return sName
        Next
        Return Nothing
    End Function

End Module
