' The export jobs of the transfer service (004): each from a MobilSpool row through ExportDo as the
' service calls it, into the web-service stand-in; the service's own start under mono-service.
Public Class ExportTests
    Implements IDisposable

    ReadOnly U As New Testumgebung()
    ''' <summary>
    ''' Kept as a field so Dispose can stop the forwarder that Datenbank_an_anderem_Port starts.
    ''' </summary>
    Dim Weiterleitung As Net.Sockets.TcpListener
    ''' <summary>
    ''' Counts connections the forwarder accepted; incremented on its thread, read and reset by the
    ''' test.
    ''' </summary>
    Dim Weitergeleitet As Integer

    Public Sub New()
        ' Customer 100 and employee 7 are what Auftrag and Spool refer to, so every test starts
        ' with them.
        U.Sql("hw_adressen", "INSERT INTO Kdn (Nr, Tel1) VALUES (100, '0711-1'); INSERT INTO Mitarb (Nr, Name1) VALUES (7, 'Max Monteur')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the blocked AcceptTcpClient throw, which ends the forwarder
        ' loop through its empty Catch.
        If Weiterleitung IsNot Nothing Then Weiterleitung.Stop()
        U.Dispose()
    End Sub

    Private Sub Spool(ByVal Belegart As String, Optional ByVal BelegNr As String = "", Optional ByVal MobilApp As String = "Android", Optional ByVal MitarbListe As String = "")
        ' Every row is for employee 7 and leaves Gesendet unset, so Ungesendet counts it until the
        ' export marks it; @p0 to @p3 take the trailing arguments in order.
        U.Sql("hw_projekt", "INSERT INTO MobilSpool (Belegart, BelegNr, MitarbNr, MobilApp, TabFilter, MitarbListe) VALUES (@p0, @p1, 7, @p2, '', @p3)", Belegart, BelegNr, MobilApp, MitarbListe)
    End Sub

    Private Function Ungesendet() As Integer
        ' A row counts as open only while Gesendet is NULL;
        ' Nur_offene_Android_Zeilen_mit_Status_gehen fills it by hand to fake a row sent earlier.
        Return CInt(U.Wert("hw_projekt", "SELECT COUNT(*) FROM MobilSpool WHERE Gesendet IS NULL"))
    End Function

    Private Function VonFirma(ByVal ParamArray Teile() As String) As String
        Return Path.Combine({U.WsDaten, Testumgebung.Firma, "VonFirma"}.Concat(Teile).ToArray())
    End Function

    ' An order of customer 100 for employee 7 with one position "Ventil".
    Private Sub Auftrag(ByVal Belegart As String, ByVal Nr As Integer, Optional ByVal Status As String = "Offen")
        ' BuO_Auftrag has its own layout (Datumeingang, Bereich, Schaden, positions keyed by Nr);
        ' the other kinds have a title row between order and positions.
        If Belegart = "BuO_Auftrag" Then
            U.Sql("hw_auftrag", "INSERT INTO BuO_Auftrag (Nr, Datumeingang, MitarbNr, KundenNr, StatusAbarbeitung, Bereich, Schaden) VALUES (@p0, NOW(), 7, 100, @p1, 'Bau A', 'tropft');" &
                  "INSERT INTO BuO_AuftragPos (Nr, Text) VALUES (@p0, 'Ventil')", Nr, Status)
        Else
            ' Belegart is pasted into the table names, so "WaBericht" writes WaBericht,
            ' WaBerichtTitel and WaBerichtPos; the title reuses the order number as TitelID, so
            ' @p0 fills both.
            U.Sql("hw_auftrag", "INSERT INTO " & Belegart & " (Nr, Datum, Vortext, MitarbNr, KundenNr, Name1, Objekt, StatusAbarbeitung) VALUES (@p0, NOW(), 'Auftrag fuer {KdnName1}', 7, 100, 'Hans Meier', 'Haus', @p1);" &
                  "INSERT INTO " & Belegart & "Titel (TitelID, Nr) VALUES (@p0, @p0); INSERT INTO " & Belegart & "Pos (TitelID, Text) VALUES (@p0, 'Ventil')", Nr, Status)
        End If
    End Sub

    ''' <summary>
    ''' Each case gives the file name the export must write and the column holding the order's sent
    ''' state: WaBericht 601 becomes W601.json with column Status, BuO_Auftrag 701 becomes 701.json
    ''' with Mobilstatus.
    ''' </summary>
    <Theory>
    <InlineData("Auftrag", 501, "A501", "Status")>
    <InlineData("WaBericht", 601, "W601", "Status")>
    <InlineData("BuO_Auftrag", 701, "701", "Mobilstatus")>
    Public Sub Auftrag_geht_an_den_Webservice(ByVal Belegart As String, ByVal Nr As Integer, ByVal AuftragNr As String, ByVal StatusSpalte As String)
        Auftrag(Belegart, Nr)
        Spool(Belegart, Nr.ToString)
        U.ExportLaufen()

        Dim Json As String = File.ReadAllText(VonFirma("Auftraege", "7", AuftragNr & ".json"))
        Assert.Contains("Ventil", Json)
        Assert.Contains("""KdnNr"": ""100""", Json)
        ' The Vortext placeholder {KdnName1} must arrive filled with the order's Name1; BuO orders
        ' have no Vortext.
        If Belegart <> "BuO_Auftrag" Then Assert.Contains("Auftrag fuer Hans Meier", Json)
        ' The sent state must land in three places: Mobilstatus, MobilStatusBelege and the order
        ' row itself.
        Assert.Equal("Gesendet", U.Wert("hw_projekt", "SELECT Status FROM Mobilstatus WHERE Tabelle = @p0 AND KeyID = @p1 AND MitArbNr = 7", Belegart, Nr))
        Assert.Equal("Mobil gesendet", U.Wert("hw_projekt", "SELECT Status FROM MobilStatusBelege WHERE Belegart = @p0 AND BelegNr = @p1", Belegart, Nr))
        Assert.Equal("Mobil gesendet", U.Wert("hw_auftrag", "SELECT " & StatusSpalte & " FROM " & Belegart & " WHERE Nr = @p0", Nr))
        Assert.Equal(0, Ungesendet())
    End Sub

    <Fact>
    Public Sub Dokument_geht_mit_Dateiinhalt_an_den_Webservice()
        ' dok-1's file exists under Daten/Dokumente, while dok-2 names fehlt.txt, which is never
        ' written.
        File.WriteAllText(Path.Combine(U.ErpPfad, "Daten", "Dokumente", "skizze.txt"), "Skizze")
        U.Sql("hw_briefe", "INSERT INTO DokumentDateien (DateiNr, Belegart, BelegNr, MitarbNr, DatumZeit, DateiName) VALUES ('dok-1', 'Auftrag', 501, 7, NOW(), 'skizze.txt'), ('dok-2', 'Auftrag', 501, 7, NOW(), 'fehlt.txt')")
        Spool("Dokument", "dok-1")
        Spool("Dokument", "dok-2")
        U.ExportLaufen()

        Dim Json As String = File.ReadAllText(VonFirma("Dokumente", "7", "dok-1.json"))
        ' The file content travels as Base64 of its UTF-8 bytes.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Skizze")), Json)
        ' The document of Auftrag 501 carries the order number with the same A prefix as the order
        ' files.
        Assert.Contains("""A501""", Json)
        Assert.Equal("Gesendet", U.Wert("hw_projekt", "SELECT Status FROM Mobilstatus WHERE Tabelle = 'Dokument' AND KeyID = 'dok-1'"))
        ' a document whose file is missing is not sent and stays in the spool
        Assert.False(File.Exists(VonFirma("Dokumente", "7", "dok-2.json")))
        Assert.Equal("", U.Wert("hw_projekt", "SELECT Status FROM Mobilstatus WHERE KeyID = 'dok-2'"))
        ' The one open row is dok-2's.
        Assert.Equal(1, Ungesendet())
    End Sub

    <Fact>
    Public Sub Status_und_Einstellungen_gehen_an_den_Webservice()
        ' The logo's Wert in mobAndroidEinst, AndroidEinst/logo.txt, is a path below
        ' Daten/Dokumente, so the file is written there.
        Directory.CreateDirectory(Path.Combine(U.ErpPfad, "Daten", "Dokumente", "AndroidEinst"))
        File.WriteAllText(Path.Combine(U.ErpPfad, "Daten", "Dokumente", "AndroidEinst", "logo.txt"), "LOGO")
        U.Sql("hw_projekt", "INSERT INTO StatusAbarbeitung (Status) VALUES ('Offen'); INSERT INTO StatusAbarbeitungU (Status, StatusU) VALUES ('Offen', 'Material fehlt');" &
              "INSERT INTO StatusAbarbeitungFolge (Status, StatusFolge) VALUES ('Offen', 'Erledigt'); INSERT INTO mobAndroidEinst (Feld, Wert, DateiType) VALUES ('Logo', 'AndroidEinst/logo.txt', 'txt')")
        U.Sql("hw_adressen", "INSERT INTO MitarbMobilAndroid (MitArbNr) VALUES (7)")
        Spool("StatusAbarbeitung")
        Spool("MitarbMobilAndroid")
        Spool("MobAndroidEinst")
        U.ExportLaufen()

        ' Status and settings arrive as XML files, unlike the JSON of orders and master data.
        Assert.Contains("Material fehlt", File.ReadAllText(VonFirma("Status", "StatusU.xml")))
        Assert.Contains("Erledigt", File.ReadAllText(VonFirma("Status", "StatusFolge.xml")))
        Assert.Contains("Max Monteur", File.ReadAllText(VonFirma("Einst", "Mitarbeiter.xml")))
        Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("LOGO")), File.ReadAllText(VonFirma("Einst", "Einst.xml")))
        Assert.Equal(0, Ungesendet())
    End Sub

    <Fact>
    Public Sub Stammdaten_gehen_an_den_Webservice()
        U.Sql("hw_blgeinst", "INSERT INTO Lohnarten (LohnartNr, Bez) VALUES ('10', 'Geselle')")
        U.Sql("hw_adressen", "INSERT INTO zME (ME) VALUES ('Stk')")
        ' Only the Mitarb job carries an employee list, and its file lands in the employee's
        ' folder Stamm/7; Lohnarten and zME sit directly under Stamm.
        Spool("Mitarb", MitarbListe:="7")
        Spool("Lohnart")
        Spool("ME")
        U.ExportLaufen()

        Assert.Contains("Max Monteur", File.ReadAllText(VonFirma("Stamm", "7", "Mitarb.json")))
        Assert.Contains("Geselle", File.ReadAllText(VonFirma("Stamm", "Lohnarten.json")))
        Assert.Contains("Stk", File.ReadAllText(VonFirma("Stamm", "zME.json")))
        Assert.Equal(0, Ungesendet())
    End Sub

    ' The orders of one customer go in one run, each with the customer's document history and its texts.
    <Fact>
    Public Sub Auftraege_eines_Kunden_in_einem_Lauf()
        Auftrag("Auftrag", 501)
        Auftrag("WaBericht", 601)
        Auftrag("BuO_Auftrag", 701)
        Spool("Auftrag", "501")
        Spool("WaBericht", "601")
        Spool("BuO_Auftrag", "701")
        U.ExportLaufen()

        ' Three kinds for the same customer in one run must not log any error.
        Assert.Equal("", U.Fehlertext())
        Assert.Contains("WaBericht 601", File.ReadAllText(VonFirma("Auftraege", "7", "W601.json")))
        For Each Datei As String In {"W601.json", "701.json"}
            Dim His As Newtonsoft.Json.Linq.JToken = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(VonFirma("Auftraege", "7", Datei)))("BelegHis")
            Assert.NotNull(His)
            ' Auftrag 501 must appear in the history of both the WaBericht and the BuO order, with
            ' its Vortext as stored, placeholder not filled.
            Assert.Contains(His, Function(r) r("BelegartNr").ToString = "Auftrag 501" AndAlso r("AuftragText").ToString = "Auftrag fuer {KdnName1}")
        Next
        Assert.Equal(0, Ungesendet())
    End Sub

    ' Only unsent Android rows are read; orders without a status and unknown kinds are not sent.
    <Fact>
    Public Sub Nur_offene_Android_Zeilen_mit_Status_gehen()
        ' An empty status makes this order one that must not be sent.
        Auftrag("Auftrag", 502, "")
        Spool("Auftrag", "502")
        Spool("Unbekannt")
        Spool("Lohnart", MobilApp:="iOS")
        Spool("ME")
        ' ME is marked as sent yesterday, so the export must skip it.
        U.Sql("hw_projekt", "UPDATE MobilSpool SET Gesendet = NOW() - INTERVAL 1 DAY WHERE Belegart = 'ME'")
        Spool("Mitarb", MitarbListe:="7")
        U.ExportLaufen()

        Assert.True(File.Exists(VonFirma("Stamm", "7", "Mitarb.json")))
        ' Not even the Auftraege folder may be created.
        Assert.False(Directory.Exists(VonFirma("Auftraege")))
        Assert.False(File.Exists(VonFirma("Stamm", "Lohnarten.json")))
        Assert.False(File.Exists(VonFirma("Stamm", "zME.json")))
        ' Open afterwards: Auftrag 502, the Unbekannt row and the iOS Lohnart row; ME was already
        ' marked and Mitarb is sent.
        Assert.Equal(3, Ungesendet())
    End Sub

    ' The database on another port (a forwarder in front of MariaDB counts what it passes on): the export and the
    ' older Stammdaten.ExportStammdaten reach it there; ExportStammdaten sends with the company's number and password
    ' and tells whether the web service took the data.
    <Fact>
    Public Sub Datenbank_an_anderem_Port()
        Dim Port As String = DatenbankWeiterleiten().ToString
        Dim Ini As String = Path.Combine(U.ErpPfad, "hw2000.ini")
        ' Only the ini's port points at the forwarder, so a nonzero count shows the export read
        ' its port from there and did not go straight to 3306.
        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("Port=3306", "Port=" & Port))
        U.Sql("hw_blgeinst", "INSERT INTO Lohnarten (LohnartNr, Bez) VALUES ('10', 'Geselle')")
        Spool("Lohnart")
        U.ExportLaufen()

        Assert.Contains("Geselle", File.ReadAllText(VonFirma("Stamm", "Lohnarten.json")))
        Assert.Equal(0, Ungesendet())
        Assert.NotEqual(0, Weitergeleitet)

        ' The file and the counter are cleared so the second half proves ExportStammdaten's own
        ' traffic.
        File.Delete(VonFirma("Stamm", "Lohnarten.json"))
        Weitergeleitet = 0
        Directory.CreateDirectory(Path.Combine(U.TempPfad, "TEMP"))
        Dim S As String = U.Ini("SQLServer", "Server"), B As String = U.Ini("SQLServer", "User"), P As String = U.Ini("SQLServer", "PASSWORD")
        ' The last argument is the web-service password: "geheim" must be taken, "falsch" below
        ' refused with False.
        Assert.True(PN_AndroidTransferClient.Stammdaten.ExportStammdaten(S, B, P, Port, "hw_blgeinst", False, "Lohnarten", "", "", True, Testumgebung.Firma, "geheim"))
        Assert.Contains("Geselle", File.ReadAllText(VonFirma("Stamm", "Lohnarten.json")))
        Assert.NotEqual(0, Weitergeleitet)
        Assert.False(PN_AndroidTransferClient.Stammdaten.ExportStammdaten(S, B, P, Port, "hw_blgeinst", False, "Lohnarten", "", "", True, Testumgebung.Firma, "falsch"))
    End Sub

    ' Passes each connection to a free port of this machine on to MariaDB's port 3306; returns that port.
    Private Function DatenbankWeiterleiten() As Integer
        ' Port 0 lets the system choose a free port, read back from LocalEndpoint on return.
        Weiterleitung = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Weiterleitung.Start()
        Dim T As New Threading.Thread(
            Sub()
                Try
                    Do
                        Dim Client As Net.Sockets.TcpClient = Weiterleitung.AcceptTcpClient()
                        ' Interlocked, because the test thread reads and resets the count.
                        Threading.Interlocked.Increment(Weitergeleitet)
                        Dim Db As New Net.Sockets.TcpClient("127.0.0.1", 3306)
                        ' Each direction closes the other side once its source ends, so the
                        ' MariaDB connection ends with the client's; the loop does not wait and
                        ' goes on accepting.
                        Client.GetStream().CopyToAsync(Db.GetStream()).ContinueWith(Sub(a) Db.Close())
                        Db.GetStream().CopyToAsync(Client.GetStream()).ContinueWith(Sub(a) Client.Close())
                    Loop
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        T.Start()
        Return CType(Weiterleitung.LocalEndpoint, Net.IPEndPoint).Port
    End Function

    ' A refused password is logged once a run, and the row stays in the spool for the next run.
    <Fact>
    Public Sub Falsches_Passwort_landet_in_Error_txt()
        U.Sql("hw_daten", "UPDATE Stdrdwerte SET Wert = 'falsch' WHERE feld = 'Android_WSPasswort'")
        Spool("Lohnart")
        U.ExportLaufen()
        U.ExportLaufen()

        ' Splitting on the message gives one piece more than it occurs: two runs give three
        ' pieces, so two occurrences, one per run.
        Assert.Equal(2, U.Fehlertext().Split({"Firma oder Passwort falsch"}, StringSplitOptions.None).Length - 1)
        ' The refused row must stay open for the next run.
        Assert.Equal(1, Ungesendet())
    End Sub

    <Fact>
    Public Sub Webservice_nicht_erreichbar_landet_in_Error_txt()
        U.StandInBeenden()
        Auftrag("Auftrag", 501)
        Spool("Auftrag", "501")
        U.ExportLaufen()

        Assert.NotEqual("", U.Fehlertext())
        ' Nothing may be marked sent when the web service could not be reached.
        Assert.Equal("", U.Wert("hw_projekt", "SELECT Status FROM Mobilstatus"))
        Assert.Equal(1, Ungesendet())
    End Sub

    ' A timer tick while the export still runs neither throws nor sends twice.
    <Fact>
    Public Sub ExportDo_waehrend_der_Arbeit_sendet_einmal()
        Auftrag("Auftrag", 501)
        Spool("Auftrag", "501")
        ' The first call is made with False and the second follows at once; the run must still
        ' leave one Mobilstatus row and no open spool row.
        U.ExportLaufen(False)
        U.ExportLaufen()

        Assert.Equal("1", U.Wert("hw_projekt", "SELECT COUNT(*) FROM Mobilstatus"))
        Assert.Equal(0, Ungesendet())
    End Sub

    ' The service under mono-service reads Config.xml and hw2000.ini and exports on its timer.
    <Fact>
    Public Sub Dienst_startet_exportiert_und_endet()
        ' The service's build output is copied into the install folder that mono-service is
        ' pointed at.
        For Each Datei As String In Directory.GetFiles(Path.Combine(U.Wurzel, "004_PNAndroidTransferClient", "src", "bin", "Release", "net48"))
            File.Copy(Datei, Path.Combine(U.InstallPfad, Path.GetFileName(Datei)))
        Next
        Dim ds As New DataSet
        ds.Tables.Add("Config").Columns.Add("Name")
        ds.Tables("Config").Columns.Add("Value")
        ds.Tables("Config").Rows.Add("Handwerk-Directory", U.ErpPfad)
        ' Config.xml is a DataSet written as XML with one Name/Value row: Handwerk-Directory
        ' pointing at the ERP folder.
        ds.WriteXml(Path.Combine(U.InstallPfad, "Config.xml"))
        U.Sql("hw_blgeinst", "INSERT INTO Lohnarten (LohnartNr, Bez) VALUES ('10', 'Geselle')")
        Spool("Lohnart")

        Dim Sperre As String = Path.Combine(U.TempPfad, "dienst.lock")
        ' -l names the lock file that receives the service's pid; -d sets the folder holding
        ' Config.xml and the program.
        Testumgebung.Ausfuehren("mono-service", "-l:" & Sperre & " -d:" & U.InstallPfad & " PN_AndroidTransferClient.exe")
        Try
            ' The spool draining within 60 seconds shows the timer ran an export.
            Testumgebung.Warten(Function() Ungesendet() = 0, 60)
            Assert.Contains("Geselle", File.ReadAllText(VonFirma("Stamm", "Lohnarten.json")))
        Finally
            ' Runs even after a failed assertion: wait for the pid in the lock file, kill that
            ' process, then wait until the lock file is removed.
            Testumgebung.Warten(Function() File.Exists(Sperre), 30)
            Testumgebung.Ausfuehren("kill", File.ReadAllText(Sperre).Trim())
            Testumgebung.Warten(Function() Not File.Exists(Sperre), 30)
        End Try
    End Sub

End Class
