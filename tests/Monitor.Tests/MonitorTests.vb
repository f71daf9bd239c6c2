Imports System.Diagnostics
Imports System.Reflection
Imports MySql.Data.MySqlClient
Imports PN_AndroidWS_Service_Monitor

Module Einstieg
    ' Leer: AppDomain.ExecuteAssembly macht diese Assembly zur Entry Assembly (der Monitor liest ApplicationPath daraus).
    Sub Main()
    End Sub
End Module

' Der Monitor in einem Installationsordner (der Ausgabeordner der Tests) mit Config.xml, die auf eine Kopie von
' stubs/handwerk/ERP zeigt; Datenbank aus stubs/handwerk/handwerk.sql; Dienste im Ordner SERVICECONTROL_DIR.
Public Class MonitorTests
    Implements IDisposable

    ReadOnly Temp As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "montest_" & Guid.NewGuid().ToString("N"))).FullName
    ReadOnly Install As String
    ReadOnly Repo As String
    ReadOnly M As PN_AndroidWS_Service_Monitor.PN_AndroidWS_Service_Monitor
    ReadOnly Prozesse As New List(Of Process)

    Public Sub New()
        If Assembly.GetEntryAssembly() Is Nothing Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(MonitorTests).Assembly.Location)
        ' Turning AutoInstall off keeps the forms created below from installing a
        ' WindowsFormsSynchronizationContext on the test thread.
        Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
        ' Install is the test output folder, not Temp. That is why Dispose deletes the files
        ' written here one by one instead of removing the folder.
        Install = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
        Repo = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the base directory one parent at a time until a folder containing
        ' stubs/handwerk is found; that folder becomes the repository root.
        While Not Directory.Exists(Path.Combine(Repo, "stubs", "handwerk"))
            Repo = Path.GetDirectoryName(Repo)
        End While
        ' Tests work on a copy of the sample ERP folder, so changes never reach the repository
        ' files.
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Repo, "stubs", "handwerk", "ERP"), Path.Combine(Temp, "ERP"))
        Dim ds As New DataSet
        ' Config.xml is a DataSet with a Config table of Name/Value rows. Its single row points
        ' Handwerk-Directory at the copied ERP folder.
        ds.Tables.Add("Config").Columns.AddRange({New DataColumn("Name"), New DataColumn("Value")})
        ds.Tables("Config").Rows.Add("Handwerk-Directory", Path.Combine(Temp, "ERP"))
        ds.WriteXml(Path.Combine(Install, "Config.xml"))
        ' The variable is process-wide and must be set before the monitor is constructed. The sc
        ' folder itself is only created by Status_folgt_dem_Dienst.
        Environment.SetEnvironmentVariable("SERVICECONTROL_DIR", Path.Combine(Temp, "sc"))
        M = New PN_AndroidWS_Service_Monitor.PN_AndroidWS_Service_Monitor()
        ' The form is never shown, so its Load handler is called directly to make it read its
        ' settings.
        Aufruf(M, "PN_AndroidWS_Service_Monitor_Load")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Processes the tests started, such as the sleep posing as the service or the web service
        ' stub, are killed before Temp is deleted.
        For Each p In Prozesse
            If Not p.HasExited Then p.Kill()
        Next
        M.NotifyIcon1.Dispose()
        M.Dispose()
        ' File.Delete does not throw for a missing file, so every test can run the same cleanup
        ' whichever of these files it created.
        For Each f In {"Config.xml", "Error.txt", "PN_AndroidWS_Service_StartStop.exe", "PN_AndroidWS_Service_StartStop.exe.args"}
            File.Delete(Path.Combine(Install, f))
        Next
        Directory.Delete(Temp, True)
    End Sub

    Private Shared Function Aufruf(Ziel As Object, Name As String) As Object
        ' Finds a non-public instance method by name and calls it with Nothing and
        ' EventArgs.Empty, matching an event handler's sender/e signature. A misspelled name makes
        ' GetMethod return Nothing and the call fail.
        Return Ziel.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ziel, {Nothing, EventArgs.Empty})
    End Function

    Private Function Starten(Datei As String, Args As String) As Process
        ' Standard output is redirected so Updatepruefung_zeigt_die_drei_Texte can read the stub's
        ' first line. Every process is kept for Dispose.
        Dim p As Process = Process.Start(New ProcessStartInfo(Datei, Args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Prozesse.Add(p)
        Return p
    End Function

    ' Ein Skript unter dem Namen eines Programms, das seine Argumente in <Datei>.args schreibt
    Private Function Attrappe(Datei As String) As String
        ' Removing the old .args file makes Warten see only what this run writes, since theory
        ' cases reuse the same path.
        File.Delete(Datei & ".args")
        File.WriteAllText(Datei, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Datei & ".args""" & vbLf)
        ' The script must be executable before the handler under test starts it, hence the wait
        ' for chmod.
        Starten("chmod", "+x """ & Datei & """").WaitForExit()
        Return Datei & ".args"
    End Function

    Private Shared Function Warten(Datei As String) As String
        ' Polls up to 100 times at 100 ms, about 10 seconds. It returns the trimmed text once the
        ' file is non-empty, or "" on timeout so the assertion shows the expected value.
        For i = 1 To 100
            If File.Exists(Datei) AndAlso File.ReadAllText(Datei).Length > 0 Then Return File.ReadAllText(Datei).Trim()
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    Private Shared Sub Sql(Befehl As String, ParamArray Werte() As Object)
        Using con As New MySqlConnection("server=localhost;user=androidws;pwd=androidws;database=hw_projekt;port=3306;")
            con.Open()
            Using cmd As New MySqlCommand(Befehl, con)
                For i = 0 To Werte.Length - 1
                    ' Values are bound by position: Werte(0) becomes @p0, Werte(1) becomes @p1.
                    cmd.Parameters.AddWithValue("@p" & i, Werte(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    <Fact> Public Sub Start_liest_Einstellungen_und_zeigt_Version()
        Assert.Equal("Version: 1.0.0.0", M.VersionToolStripMenuItem.Text)
        Assert.True(M.NotifyIcon1.Visible)
    End Sub

    <Fact> Public Sub Status_folgt_dem_Dienst()
        Dim Ordner As String = Directory.CreateDirectory(Path.Combine(Temp, "sc")).FullName
        ' A .service file in the registry folder, holding the program path, makes the service
        ' count as installed.
        File.WriteAllText(Path.Combine(Ordner, "PN_AndroidWS_Service.service"), Path.Combine(Install, "PN_AndroidTransferClient.exe"))
        ' Reads pixel (8, 8) of the status icon as ARGB so it can be compared with Color.Red and
        ' Color.Green.
        Dim Farbe = Function() CType(M.StatusToolStripMenuItem.Image, Bitmap).GetPixel(8, 8).ToArgb()

        ' With only the .service file present, the status is stopped and the icon is red.
        Aufruf(M, "Timer1_Tick")
        Assert.Equal("Dienst beendet", M.StatusToolStripMenuItem.Text)
        Assert.Equal(Color.Red.ToArgb(), Farbe())

        ' An empty .starting file next to it switches the status to starting.
        File.WriteAllText(Path.Combine(Ordner, "PN_AndroidWS_Service.starting"), "")
        Aufruf(M, "Timer1_Tick")
        Assert.Equal("Dienst wird gestartet", M.StatusToolStripMenuItem.Text)

        ' Ein lebender Prozess mit mono-service und der Sperrdatei in der Befehlszeile gilt als laufender Dienst
        Dim Sperre As String = Path.Combine(Ordner, "PN_AndroidWS_Service.lock")
        ' exec -a replaces argv[0], so the sleep process's command line reads mono-service
        ' -l:<lock file>. The lock file then receives its process id.
        Dim p As Process = Starten("bash", "-c ""exec -a 'mono-service -l:" & Sperre & "' sleep 60""")
        File.WriteAllText(Sperre, p.Id.ToString())
        ' Gives bash time to exec, so the renamed command line is visible before the tick runs.
        Threading.Thread.Sleep(300)
        Aufruf(M, "Timer1_Tick")
        Assert.Equal("Dienst läuft", M.StatusToolStripMenuItem.Text)
        Assert.Equal(Color.Green.ToArgb(), Farbe())
    End Sub

    <Theory>
    <InlineData("PNAndroidWSServiceStartenToolStripMenuItem_Click", "Start")>
    <InlineData("PNAndroidWSServiceBeendenToolStripMenuItem_Click", "Stop")>
    Public Sub Menue_startet_das_Start_Stop_Programm(Handler As String, Befehl As String)
        ' The script takes the Start/Stop program's place in the install folder; the handler's
        ' argument lands in the .args file.
        Dim Args As String = Attrappe(Path.Combine(Install, "PN_AndroidWS_Service_StartStop.exe"))
        Aufruf(M, Handler)
        Assert.Equal(Befehl, Warten(Args))
    End Sub

    <Theory>
    <InlineData("FehlerdateiPrüfenToolStripMenuItem_Click", "Error.txt")>
    <InlineData("ConfigXMLÖffnenToolStripMenuItem_Click", "Config.xml")>
    Public Sub Datei_oeffnet_im_Editor(Handler As String, Datei As String)
        ' Appending an empty string creates the file if it is missing without changing existing
        ' content.
        File.AppendAllText(Path.Combine(Install, Datei), "")
        Dim Args As String = Attrappe(Path.Combine(Directory.CreateDirectory(Path.Combine(Temp, "bin")).FullName, "notepad.exe"))
        Dim PfadAlt As String = Environment.GetEnvironmentVariable("PATH")
        ' The bin folder is put first on PATH, with the Unix separator, so the notepad.exe script
        ' is found. The Finally restores PATH because the variable is process-wide.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Temp, "bin") & ":" & PfadAlt)
        Try
            Aufruf(M, Handler)
            Assert.Equal(Path.Combine(Install, Datei), Warten(Args))
        Finally
            Environment.SetEnvironmentVariable("PATH", PfadAlt)
        End Try
    End Sub

    <Fact> Public Sub Historie_zeigt_Mobilstatus_neueste_zuerst()
        ' @p1 is later than @p0, so the history must list mt_neu before mt_alt.
        Sql("INSERT INTO Mobilstatus (Tabelle, KeyID, Datum, MitArbNr, Status) VALUES ('Auftrag', 'mt_alt', @p0, 7, 'Gesendet'), ('Auftrag', 'mt_neu', @p1, 7, 'Eingelesen')", New DateTime(2099, 1, 1), New DateTime(2099, 1, 2))
        Try
            M.Show()
            Using H As New frmHistorie
                Aufruf(H, "frmHistorie_Load")
                Dim dt As DataTable = H.dgvHistorie.DataSource
                Assert.Equal({"mt_neu", "mt_alt"}, {dt.Rows(0)("KeyID"), dt.Rows(1)("KeyID")})
                Assert.Equal("Eingelesen", dt.Rows(0)("Status"))
            End Using
        Finally
            ' Only the two inserted rows are removed, even when an assertion fails.
            Sql("DELETE FROM Mobilstatus WHERE KeyID IN ('mt_alt', 'mt_neu')")
        End Try
    End Sub

    ' GetVer beim Stand-in (Adresse aus Stdrdwerte: Android_WSURL) mit drei Versionen.txt; falsches Passwort: Text bleibt
    <Fact> Public Sub Updatepruefung_zeigt_die_drei_Texte()
        Dim Daten As String = Directory.CreateDirectory(Path.Combine(Temp, "ws")).FullName
        ' Firmen.txt in the stub's data folder holds a company number and a password separated by
        ' a semicolon.
        File.WriteAllText(Path.Combine(Daten, "Firmen.txt"), "1000;geheim")
        Dim p As Process = Starten("mono", """" & Path.Combine(Repo, "stubs", "TransferService", "bin", "Release", "net48", "TransferServiceStub.exe") & """ http://localhost:8733/TransferService """ & Daten & """")
        ' Blocks until the stub prints its first line, so requests are only sent once it is
        ' listening.
        p.StandardOutput.ReadLine()
        ' Writes the versions file, runs an update check and one Timer2 tick, and returns the
        ' version menu text.
        Dim Text = Function(Versionen As String) As String
                       File.WriteAllText(Path.Combine(Daten, "Versionen.txt"), Versionen)
                       Aufruf(M, "TimerCheckUpdt_Tick")
                       Aufruf(M, "Timer2_Tick")
                       Return M.VersionToolStripMenuItem.Text
                   End Function

        Assert.Equal("Das Update 1.1.0.0 muss installiert werden", Text("WinDienst;1.1.0.0;1.2.0.0"))
        Dim Farbe As Color = M.VersionToolStripMenuItem.ForeColor
        ' A second Timer2 tick changes the text colour, so the update text alternates colours.
        Aufruf(M, "Timer2_Tick")
        Assert.NotEqual(Farbe, M.VersionToolStripMenuItem.ForeColor)
        Assert.Equal("Das Update 1.2.0.0 steht zum Download zur Verfügung", Text("WinDienst;1.0.0.0;1.2.0.0"))
        Assert.Equal("Installierte Version: 1.0.0.0", Text("WinDienst;1.0.0.0;1.0.0.0"))

        ' With a different password the check gets no versions. The text stays at the installed
        ' version although the file would require 1.1.0.0.
        File.WriteAllText(Path.Combine(Daten, "Firmen.txt"), "1000;anders")
        Assert.Equal("Installierte Version: 1.0.0.0", Text("WinDienst;1.1.0.0;1.2.0.0"))
    End Sub

End Class
