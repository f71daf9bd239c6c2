Imports System.IO
Imports System.ServiceProcess

' Installation, Deinstallation und das Entfernen des alten Backup-Dienstes; laeuft im BackgroundWorker von
' frmSetup. Jeder Schritt steht in cEinst.Status, das Ergebnis in cEinst.bSuccess und cEinst.ErrorText.
Module Installation

    ' Der Name des Dienstes aus dem ServiceInstaller des Dienstprogramms
    Const DienstName As String = "PN_AndroidWS_Service"
    ''' <summary>
    ''' The service program: it is copied under this name into the install folder, passed to
    ''' InstallUtil to register or unregister the service, and its presence is what unInstall checks
    ''' to decide that an installation exists.
    ''' </summary>
    Const DienstExe As String = "PN_AndroidTransferClient.exe"

    ' Der alte Backup-Dienst und sein Programm im Handwerk-Verzeichnis
    Const AlterBackupDienst As String = "PN_Backup_Service"
    ''' <summary>
    ''' Relative to the Handwerk-Verzeichnis, so with HandwerkDir "C:\HW" unInstallOldBackup passes
    ''' "C:\HW\Backup\PN_Backup_Service.exe" to InstallUtil /u.
    ''' </summary>
    Const AlterBackupExe As String = "Backup\PN_Backup_Service.exe"

    ' Der Installationsordner: der Unterordner AndroidWS des Handwerk-Verzeichnisses
    Function InstallPfad() As String
        ' Computed from cEinst.HandwerkDir on every call, so HandwerkDir must be set before any
        ' step runs; "C:\HW" gives "C:\HW\AndroidWS".
        Return Path.Combine(cEinst.HandwerkDir, "AndroidWS")
    End Function

    ' Die Dateien, die der Dienst, der Monitor und das Start/Stop-Programm zum Laufen brauchen
    Private Function Dateien() As Dictionary(Of String, Object)
        ' Maps each target file name to its resource. A value is either a String (text resources
        ' such as the .config files) or a Byte() (programs and DLLs), and install picks the write
        ' method by that type. unInstall deletes the same keys, so a file added here is both
        ' installed and removed.
        Return New Dictionary(Of String, Object) From {
            {DienstExe, My.Resources.PN_AndroidTransferClient},
            {DienstExe & ".config", My.Resources.PN_AndroidTransferClient_exe},
            {"PN_AndroidWS_Service_Monitor.exe", My.Resources.PN_AndroidWS_Service_Monitor},
            {"PN_AndroidWS_Service_Monitor.exe.config", My.Resources.PN_AndroidWS_Service_Monitor_exe},
            {"PN_AndroidWS_Service_StartStop.exe", My.Resources.PN_AndroidWS_Service_StartStop},
            {"PN_AndroidWS_Service_StartStop.exe.config", My.Resources.PN_AndroidWS_Service_StartStop_exe},
            {"MySql.Data.dll", My.Resources.MySql_Data},
            {"Newtonsoft.Json.dll", My.Resources.Newtonsoft_Json},
            {"InstallUtil.exe", My.Resources.InstallUtil},
            {"ServiceControl.dll", My.Resources.ServiceControl},
            {"BouncyCastle.Crypto.dll", My.Resources.BouncyCastle_Crypto},
            {"Google.Protobuf.dll", My.Resources.Google_Protobuf},
            {"K4os.Compression.LZ4.dll", My.Resources.K4os_Compression_LZ4},
            {"K4os.Compression.LZ4.Streams.dll", My.Resources.K4os_Compression_LZ4_Streams},
            {"K4os.Hash.xxHash.dll", My.Resources.K4os_Hash_xxHash},
            {"System.Buffers.dll", My.Resources.System_Buffers},
            {"System.Memory.dll", My.Resources.System_Memory},
            {"System.Numerics.Vectors.dll", My.Resources.System_Numerics_Vectors},
            {"System.Resources.Extensions.dll", My.Resources.System_Resources_Extensions},
            {"System.Runtime.CompilerServices.Unsafe.dll", My.Resources.System_Runtime_CompilerServices_Unsafe},
            {"ZstdNet.dll", My.Resources.ZstdNet}}
    End Function

    ''' <summary>
    ''' Checks the directory, stops the running service, copies all files, writes Config.xml,
    ''' registers the service again and starts it. Each step sets cEinst.Status first. Any early
    ''' exit leaves bSuccess False with ErrorText set.
    ''' </summary>
    Sub install()
        ' Clears the result of an earlier action, so the caller never sees a stale success or
        ' error text.
        cEinst.bSuccess = False
        cEinst.ErrorText = ""
        Try
            cEinst.Status = "Prüfe das Handwerk-Verzeichnis ..."
            ' An empty directory or one without hw2000.ini stops the setup before anything is
            ' stopped or written.
            If cEinst.HandwerkDir = "" OrElse Not File.Exists(Path.Combine(cEinst.HandwerkDir, "hw2000.ini")) Then
                cEinst.ErrorText = "Das Handwerk-Verzeichnis ist nicht korrekt"
                Exit Sub
            End If

            cEinst.Status = "Beende den Dienst ..."
            ' Windows keeps a running program's file locked, so the service must be stopped before
            ' its exe and DLLs are overwritten below.
            DienstBeenden(DienstName)

            cEinst.Status = "Kopiere die Dateien ..."
            Directory.CreateDirectory(InstallPfad())
            For Each Datei As KeyValuePair(Of String, Object) In Dateien()
                ' Text resources go through WriteAllText and all others are cast to Byte(). A
                ' value of any other type would raise an InvalidCastException, which the outer
                ' Catch reports.
                If TypeOf Datei.Value Is String Then
                    File.WriteAllText(Path.Combine(InstallPfad(), Datei.Key), CStr(Datei.Value))
                Else
                    File.WriteAllBytes(Path.Combine(InstallPfad(), Datei.Key), CType(Datei.Value, Byte()))
                End If
            Next
            ' This file is not in Dateien, so unInstall adds it to its delete list by name.
            File.WriteAllText(Path.Combine(InstallPfad(), "EinfVarFormat.xml"), My.Resources.EinfVarFormat)

            cEinst.Status = "Schreibe die Config.xml ..."
            ' WriteXml of a DataSet with one table "Config" produces one Config element with a
            ' Name and a Value child, for example Name "Handwerk-Directory" and Value "C:\HW".
            Dim ds As New DataSet
            Dim dt As DataTable = ds.Tables.Add("Config")
            dt.Columns.Add("Name")
            dt.Columns.Add("Value")
            dt.Rows.Add("Handwerk-Directory", cEinst.HandwerkDir)
            ds.WriteXml(Path.Combine(InstallPfad(), "Config.xml"))

            cEinst.Status = "Installiere den Dienst ..."
            ' Ein schon installierter Dienst (Update) wird mit dem neuen Programm neu eingetragen
            If DienstInstalliert(DienstName) Then InstallUtilAusfuehren(InstallPfad(), "/u """ & Path.Combine(InstallPfad(), DienstExe) & """")
            ' The exe path is quoted so a directory with spaces reaches InstallUtil as a single
            ' argument. Only a nonzero exit code of this registration counts as failure; the
            ' result of the unregister call above is not checked.
            If Not InstallUtilAusfuehren(InstallPfad(), """" & Path.Combine(InstallPfad(), DienstExe) & """") Then
                cEinst.ErrorText = "Der Dienst " & DienstName & " konnte nicht installiert werden"
                Exit Sub
            End If

            cEinst.Status = "Starte den Dienst ..."
            ' The start is left to the Start/Stop program with the argument "Start". Waiting for
            ' it keeps the final status from appearing before the start has run.
            Using p As Process = Process.Start(Path.Combine(InstallPfad(), "PN_AndroidWS_Service_StartStop.exe"), "Start")
                p.WaitForExit()
            End Using

            cEinst.Status = "Die Installation ist abgeschlossen"
            cEinst.bSuccess = True
        Catch ex As Exception
            ' The message and stack trace go to Error.txt next to the running setup, while only
            ' the message goes to ErrorText.
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            cEinst.ErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Stops and unregisters the service, then deletes the installed files. The AndroidWS folder
    ''' itself remains.
    ''' </summary>
    Sub unInstall()
        cEinst.bSuccess = False
        cEinst.ErrorText = ""
        Try
            cEinst.Status = "Prüfe den Installationsordner ..."
            ' Tests for the exe in the install folder, not for the service registration.
            If cEinst.HandwerkDir = "" OrElse Not File.Exists(Path.Combine(InstallPfad(), DienstExe)) Then
                cEinst.ErrorText = "Im Handwerk-Verzeichnis ist der Dienst nicht installiert"
                Exit Sub
            End If

            cEinst.Status = "Beende den Dienst ..."
            DienstBeenden(DienstName)

            cEinst.Status = "Deinstalliere den Dienst ..."
            ' With AndAlso, a service that is not registered skips InstallUtil and goes straight
            ' to deleting the files.
            If DienstInstalliert(DienstName) AndAlso Not InstallUtilAusfuehren(InstallPfad(), "/u """ & Path.Combine(InstallPfad(), DienstExe) & """") Then
                cEinst.ErrorText = "Der Dienst " & DienstName & " konnte nicht deinstalliert werden"
                Exit Sub
            End If

            cEinst.Status = "Lösche die Dateien ..."
            ' File.Delete raises no error for a file that does not exist, so files that are
            ' already missing do not stop the loop.
            For Each Datei As String In Dateien().Keys.Concat({"EinfVarFormat.xml", "Config.xml"})
                File.Delete(Path.Combine(InstallPfad(), Datei))
            Next

            cEinst.Status = "Die Deinstallation ist abgeschlossen"
            cEinst.bSuccess = True
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            cEinst.ErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other two actions, an old service that is not found counts as a failure and sets
    ''' ErrorText.
    ''' </summary>
    Sub unInstallOldBackup()
        cEinst.bSuccess = False
        cEinst.ErrorText = ""
        Try
            cEinst.Status = "Suche den alten Backup-Dienst ..."
            If Not DienstInstalliert(AlterBackupDienst) Then
                cEinst.ErrorText = "Der alte Backup-Dienst " & AlterBackupDienst & " ist nicht installiert"
                Exit Sub
            End If

            cEinst.Status = "Beende den alten Backup-Dienst ..."
            DienstBeenden(AlterBackupDienst)

            cEinst.Status = "Deinstalliere den alten Backup-Dienst ..."
            ' InstallUtil and ServiceControl.dll are written to a folder under the temp path, so
            ' this step works whether or not the AndroidWS folder exists.
            Dim TempPfad As String = Path.Combine(Path.GetTempPath(), "PN_AndroidWS_Setup")
            Directory.CreateDirectory(TempPfad)
            File.WriteAllBytes(Path.Combine(TempPfad, "InstallUtil.exe"), My.Resources.InstallUtil)
            File.WriteAllBytes(Path.Combine(TempPfad, "ServiceControl.dll"), My.Resources.ServiceControl)
            If Not InstallUtilAusfuehren(TempPfad, "/u """ & Path.Combine(cEinst.HandwerkDir, AlterBackupExe) & """") Then
                cEinst.ErrorText = "Der alte Backup-Dienst " & AlterBackupDienst & " konnte nicht deinstalliert werden"
                Exit Sub
            End If

            cEinst.Status = "Der alte Backup-Dienst ist deinstalliert"
            cEinst.bSuccess = True
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            cEinst.ErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Compares the service name, not the display name.
    ''' </summary>
    Private Function DienstInstalliert(ByVal Name As String) As Boolean
        Return ServiceController.GetServices().Any(Function(s) s.ServiceName = Name)
    End Function

    ''' <summary>
    ''' Does nothing if the service is not installed or is already stopped. A stop that is already
    ''' pending is only waited for. WaitForStatus has no timeout, so it waits until the service has
    ''' stopped.
    ''' </summary>
    Private Sub DienstBeenden(ByVal Name As String)
        For Each Svc As ServiceController In ServiceController.GetServices()
            If Svc.ServiceName = Name AndAlso Svc.Status <> ServiceControllerStatus.Stopped Then
                If Svc.Status <> ServiceControllerStatus.StopPending Then Svc.Stop()
                Svc.WaitForStatus(ServiceControllerStatus.Stopped)
            End If
        Next
    End Sub

    ' Fuehrt InstallUtil.exe aus dem Ordner aus und wartet auf sein Ende
    Private Function InstallUtilAusfuehren(ByVal Ordner As String, ByVal Argumente As String) As Boolean
        ' ExitCode is read only after WaitForExit, because it is not available while the process
        ' is still running.
        Using p As Process = Process.Start(Path.Combine(Ordner, "InstallUtil.exe"), Argumente)
            p.WaitForExit()
            Return p.ExitCode = 0
        End Using
    End Function

End Module
