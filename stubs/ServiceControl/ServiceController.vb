' Stand-in for the Windows service control manager (System.ServiceProcess.ServiceController), for the
' members that the monitor and the start/stop tool call. The services are the entries of the folder in
' ServiceRegistry.vb; a service runs under mono-service, whose lock file holds its pid.
Imports ServiceControl

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController

        ' As the service control manager: a service that is not up 30 s after its start counts as failed.
        Private Const StartZeit As Integer = 30

        Private ReadOnly sName As String

        Friend Sub New(sName As String)
            Me.sName = sName
        End Sub

        Public Shared Function GetServices() As ServiceController()
            Return ServiceRegistry.Namen().Select(Function(n) New ServiceController(n)).ToArray()
        End Function

        Public ReadOnly Property ServiceName As String
            Get
                Return sName
            End Get
        End Property

        ' StopPending: a Stop was sent and the process still lives. Running: the lock file holds the pid of
        ' a live mono-service. StartPending: a Start is under way and the process is not up yet.
        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Dim bLebt As Boolean = Pid() > 0
                If bLebt AndAlso File.Exists(ServiceRegistry.Datei(sName, ".stopping")) Then Return ServiceControllerStatus.StopPending
                If bLebt Then Return ServiceControllerStatus.Running
                Dim sStart As String = ServiceRegistry.Datei(sName, ".starting")
                If File.Exists(sStart) AndAlso File.GetLastWriteTimeUtc(sStart).AddSeconds(StartZeit) > DateTime.UtcNow Then
                    Return ServiceControllerStatus.StartPending
                End If
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        ' The pid in mono-service's lock file, when that process lives and is the service's mono-service; else 0.
        Private Function Pid() As Integer
            Try
                Dim sLock As String = ServiceRegistry.Datei(sName, ".lock")
                Dim iPid As Integer = CInt(File.ReadAllText(sLock).Trim())
                Dim sCmd As String = File.ReadAllText("/proc/" & iPid & "/cmdline")
                If sCmd.Contains("mono-service") AndAlso sCmd.Contains(sLock) Then Return iPid
            Catch ex As Exception
            End Try
            Return 0
        End Function

        ' Sends the service to mono-service and returns once its process is up (the lock file holds its pid).
        Public Sub Start()
            If Status <> ServiceControllerStatus.Stopped Then Throw New InvalidOperationException("Der Dienst " & sName & " läuft bereits.")
            Dim sExe As String = ServiceRegistry.ExePfad(sName)
            Dim sLock As String = ServiceRegistry.Datei(sName, ".lock")
            Dim sStart As String = ServiceRegistry.Datei(sName, ".starting")
            ' A lock file left by a killed mono-service would keep it from starting; a Stop's marker is done.
            File.Delete(sLock)
            File.Delete(ServiceRegistry.Datei(sName, ".stopping"))
            File.WriteAllText(sStart, DateTime.Now.ToString())
            Try
                Dim psi As New ProcessStartInfo("mono-service", "-l:""" & sLock & """ -d:""" & Path.GetDirectoryName(sExe) & """ """ & sExe & """")
                psi.UseShellExecute = False
                psi.EnvironmentVariables("MONO_IOMAP") = "all"
                Using p As Process = Process.Start(psi)
                    p.WaitForExit()
                End Using
                Dim dEnde As DateTime = DateTime.UtcNow.AddSeconds(StartZeit)
                While Pid() = 0
                    If DateTime.UtcNow > dEnde Then Throw New InvalidOperationException("Der Dienst " & sName & " konnte nicht gestartet werden.")
                    Threading.Thread.Sleep(100)
                End While
            Finally
                File.Delete(sStart)
            End Try
        End Sub

        ' Sends SIGTERM to the service's mono-service (it calls OnStop and ends) and returns.
        Public Sub [Stop]()
            Dim iPid As Integer = Pid()
            If iPid = 0 Then Throw New InvalidOperationException("Der Dienst " & sName & " wurde nicht gestartet.")
            File.WriteAllText(ServiceRegistry.Datei(sName, ".stopping"), DateTime.Now.ToString())
            Using p As Process = Process.Start("kill", iPid.ToString())
                p.WaitForExit()
            End Using
        End Sub

        Public Sub WaitForStatus(desiredStatus As ServiceControllerStatus)
            While Status <> desiredStatus
                Threading.Thread.Sleep(250)
            End While
        End Sub

    End Class

End Namespace
