' The start/stop tool run as the monitor and the setup run it (mono PN_AndroidWS_Service_StartStop.exe
' Start|Stop), against a test service registered in a registry folder of its own (SERVICECONTROL_DIR).
Imports System.Diagnostics
Imports System.IO
Imports System.ServiceProcess
Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test, so every test registers the service afresh in its own
''' folder and Dispose removes it again.
''' </summary>
Public Class StartStopTests
    Implements IDisposable

    Private ReadOnly sBin As String = Path.GetDirectoryName(New Uri(GetType(StartStopTests).Assembly.CodeBase).LocalPath)
    ''' <summary>
    ''' A GUID-named temp folder keeps each test's registration and lock file apart from every other
    ''' run.
    ''' </summary>
    Private ReadOnly sOrdner As String = Path.Combine(Path.GetTempPath(), "StartStopTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Set on this process before any tool starts, so the tool launched by Werkzeug inherits
        ' the same registry folder.
        Environment.SetEnvironmentVariable("SERVICECONTROL_DIR", sOrdner)
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        ServiceControl.ServiceRegistry.Registrieren("PN_AndroidWS_Service", Path.Combine(sBin, "TestDienst.exe"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The lock file lives inside sOrdner, so a service left running by a failed assertion is
        ' killed before the folder goes; without a lock file Pid gives 0 and nothing is killed.
        Dim iPid As Integer = Pid()
        If iPid > 0 Then Process.Start("kill", "-9 " & iPid).WaitForExit()
        Directory.Delete(sOrdner, True)
    End Sub

    ' Runs the tool; True when it ended within the time.
    Private Function Werkzeug(sArg As String, Optional iSekunden As Integer = 60) As Boolean
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(sBin, "PN_AndroidWS_Service_StartStop.exe") & """ " & sArg)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            ' Both streams are drained asynchronously and discarded, so a talkative tool cannot
            ' stall on a full pipe.
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            If p.WaitForExit(iSekunden * 1000) Then Return True
            ' A tool that overran is killed so it cannot outlive the test; the False return then
            ' fails the caller's Assert.True.
            p.Kill()
            Return False
        End Using
    End Function

    Private Function Status() As ServiceControllerStatus
        ' Single throws unless exactly one service carries this name, so a lost registration fails
        ' the test instead of yielding a status.
        Return ServiceController.GetServices().Single(Function(s) s.ServiceName = "PN_AndroidWS_Service").Status
    End Function

    ' The pid in mono-service's lock file, 0 without one.
    Private Function Pid() As Integer
        Dim sLock As String = Path.Combine(sOrdner, "PN_AndroidWS_Service.lock")
        Return If(File.Exists(sLock), CInt(File.ReadAllText(sLock).Trim()), 0)
    End Function

    Private Shared Function Lebt(iPid As Integer) As Boolean
        ' Besides the /proc entry, the command line must name TestDienst.exe, so a pid reused by
        ' another process counts as dead.
        Return Directory.Exists("/proc/" & iPid) AndAlso File.ReadAllText("/proc/" & iPid & "/cmdline").Contains("TestDienst.exe")
    End Function

    <Fact>
    Public Sub Start_StartetDenDienstUndStartetEinenLaufendenNeu()
        Assert.True(Werkzeug("Start"))
        Dim iErster As Integer = Pid()
        Assert.Equal(ServiceControllerStatus.Running, Status())
        Assert.True(Lebt(iErster))

        ' A second Start on a running service must restart it: a new pid in the lock file, and the
        ' first process gone.
        Assert.True(Werkzeug("Start"))
        Assert.Equal(ServiceControllerStatus.Running, Status())
        Assert.NotEqual(iErster, Pid())
        Assert.True(Lebt(Pid()))
        Assert.False(Lebt(iErster))
    End Sub

    <Fact>
    Public Sub Stop_BeendetDenDienst()
        Assert.True(Werkzeug("Start"))
        ' Read before Stop, because once the lock file is gone Pid would return 0.
        Dim iPid As Integer = Pid()
        Assert.True(Werkzeug("Stop"))
        Assert.Equal(ServiceControllerStatus.Stopped, Status())
        Assert.False(Lebt(iPid))
    End Sub

    <Fact>
    Public Sub OhneArgument_EndetSofortUndStartetNichts()
        ' With no argument the tool gets 15 seconds instead of 60 to end on its own.
        Assert.True(Werkzeug("", 15))
        Assert.Equal(ServiceControllerStatus.Stopped, Status())
    End Sub
End Class
