' The setup's jobs, called as frmSetup's worker calls them, on a copy of the sample ERP folder
' (stubs/handwerk/ERP) and with a service registry folder of its own (SERVICECONTROL_DIR).
Imports System.ServiceProcess
Imports PN_AndroidWS_Setup

Public Class SetupTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder. Only sErp is created in the constructor; Dispose
    ''' deletes the whole tree.
    ''' </summary>
    Private ReadOnly sTemp As String = Path.Combine(Path.GetTempPath(), "SetupTests_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly sErp As String = Path.Combine(sTemp, "ERP")
    Private ReadOnly sDienste As String = Path.Combine(sTemp, "Dienste")

    Public Sub New()
        ' CodeBase is turned into a local path, then parents are walked up until the one
        ' containing stubs/handwerk is found.
        Dim sWurzel As String = Path.GetDirectoryName(New Uri(GetType(SetupTests).Assembly.CodeBase).LocalPath)
        Do Until Directory.Exists(Path.Combine(sWurzel, "stubs", "handwerk"))
            sWurzel = Path.GetDirectoryName(sWurzel)
        Loop
        Directory.CreateDirectory(sErp)
        ' Only hw2000.ini is copied into the ERP folder; the setup tests need nothing else from
        ' the sample.
        File.Copy(Path.Combine(sWurzel, "stubs", "handwerk", "ERP", "hw2000.ini"), Path.Combine(sErp, "hw2000.ini"))
        Environment.SetEnvironmentVariable("SERVICECONTROL_DIR", sDienste)
        ' MONO_IOMAP=all makes Mono map backslashes and letter case in paths, so Windows-style
        ' paths in the setup resolve.
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        ' cEinst is shared state, so each test sets HandwerkDir anew.
        cEinst.HandwerkDir = sErp
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sLock As String = Path.Combine(sDienste, "PN_AndroidWS_Service.lock")
        ' kill -9 ends a service left running by install, using the process id in its lock file.
        If File.Exists(sLock) Then Process.Start("kill", "-9 " & File.ReadAllText(sLock).Trim()).WaitForExit()
        Directory.Delete(sTemp, True)
    End Sub

    Private Function Dienst() As ServiceController
        ' Nothing when the service is not registered; SingleOrDefault throws if more than one
        ' matches.
        Return ServiceController.GetServices().SingleOrDefault(Function(s) s.ServiceName = "PN_AndroidWS_Service")
    End Function

    <Fact>
    Public Sub GetCommandLines_NimmtDasErsteArgumentOhneAnfuehrungszeichen()
        ' Cleared first, so the assertion proves the value comes from the arguments.
        cEinst.HandwerkDir = ""
        ' Element 0 is the program name. The quoted first argument becomes HandwerkDir without
        ' quotes, and the extra "x" is ignored.
        cEinst.GetCommandLines({"PN_AndroidWS_Setup.exe", """" & sErp & """", "x"})
        Assert.Equal(sErp, cEinst.HandwerkDir)
    End Sub

    <Fact>
    Public Sub InstallUpdateUndUnInstall()
        Dim sInstall As String = Path.Combine(sErp, "AndroidWS")
        install()
        Assert.True(cEinst.bSuccess, cEinst.ErrorText)
        For Each sDatei As String In {"PN_AndroidTransferClient.exe", "PN_AndroidWS_Service_Monitor.exe", "PN_AndroidWS_Service_StartStop.exe", "MySql.Data.dll", "EinfVarFormat.xml"}
            Assert.True(File.Exists(Path.Combine(sInstall, sDatei)), sDatei)
        Next
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(sInstall, "Config.xml"))
        Assert.Equal(sErp, ds.Tables("Config").Select("Name = 'Handwerk-Directory'")(0)("Value"))
        Assert.Equal(ServiceControllerStatus.Running, Dienst().Status)

        ' The monitor's update starts the setup again while the service is installed and runs
        Dim sPid As String = File.ReadAllText(Path.Combine(sDienste, "PN_AndroidWS_Service.lock"))
        ' The lock file's process id before the second install must differ afterwards, proving the
        ' update restarted the service.
        install()
        Assert.True(cEinst.bSuccess, cEinst.ErrorText)
        Assert.Equal(ServiceControllerStatus.Running, Dienst().Status)
        Assert.NotEqual(sPid, File.ReadAllText(Path.Combine(sDienste, "PN_AndroidWS_Service.lock")))

        unInstall()
        Assert.True(cEinst.bSuccess, cEinst.ErrorText)
        Assert.Null(Dienst())
        Assert.False(File.Exists(Path.Combine(sInstall, "PN_AndroidTransferClient.exe")))
        Assert.False(File.Exists(Path.Combine(sInstall, "Config.xml")))
    End Sub

    <Fact>
    Public Sub OhneHandwerkVerzeichnis_FehlerUndNichtsInstalliert()
        ' An empty path and an existing folder without hw2000.ini of its own are both rejected
        ' with the same message.
        For Each sDir As String In {"", sTemp}
            cEinst.HandwerkDir = sDir
            install()
            Assert.False(cEinst.bSuccess)
            Assert.Equal("Das Handwerk-Verzeichnis ist nicht korrekt", cEinst.ErrorText)
        Next
        Assert.Null(Dienst())
        Assert.False(Directory.Exists(Path.Combine(sTemp, "AndroidWS")))
    End Sub

    <Fact>
    Public Sub OhneInstallation_Fehler()
        unInstall()
        Assert.False(cEinst.bSuccess)
        Assert.Contains("nicht installiert", cEinst.ErrorText)
    End Sub

    <Fact>
    Public Sub AlterBackupDienstNichtInstalliert_Fehler()
        unInstallOldBackup()
        Assert.False(cEinst.bSuccess)
        Assert.Equal("Der alte Backup-Dienst PN_Backup_Service ist nicht installiert", cEinst.ErrorText)
    End Sub

    <Fact>
    Public Sub GetIniValues_LiestDenAbschnittUNC()
        ' [System] also has UNC_DatenPfad, and the assertion requires the value from [UNC] only.
        File.WriteAllLines(Path.Combine(sErp, "hw2000.ini"), {"[System]", "UNC_DatenPfad=falsch", "[UNC]", "UNC_ComputerName=srv", "UNC_Domain=dom", "UNC_User=ich", "UNC_PW=pw", "UNC_DatenPfad=" & sTemp})
        cEinst.GetIniValues()
        Assert.Equal({"srv", "dom", "ich", "pw", sTemp}, {cEinst.UNC_ComputerName, cEinst.UNC_Domain, cEinst.UNC_User, cEinst.UNC_PW, cEinst.UNC_DatenPfad})
    End Sub

End Class
