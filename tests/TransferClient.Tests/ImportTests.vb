' The import jobs of the transfer service (004): device orders and documents left waiting in the
' web-service stand-in, read through ImportDo as the service calls it.
Imports Newtonsoft.Json

''' <summary>
''' xUnit builds a new instance for each test; Dispose hands cleanup to the field's own Dispose.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    ReadOnly U As New Testumgebung()

    ''' <summary>
    ''' Tabelle fills values by position, so the order of these names decides which column each
    ''' value lands in; shorter value arrays leave the trailing columns empty.
    ''' </summary>
    Const AuftragSpalten As String = "AuftragNr,AuftragTyp,MitarbNr,Status,StatusU,Kategorie,KdnName1,NrTempMobil,Datum,AbgeschlossenDat,StatusDatumZeit,Wiedervorlage,LastUpdateMobil,LastUpdateFirma," &
        "AuftragText,AuftragTextDurchgef,Notiz,Sachbearbeiter,AuftragErteiltdurch,AuftragErteiltDurchTel,KdnNr,KdnSuchbegriff,KdnName2,KdnName3,KdnStrasse,KdnPLZ,KdnOrt,KdnAnsprechpartner," &
        "KdnTel1,KdnTel2,KdnTel3,KdnMail,Objekt,Montagestelle,ObjSuchbegriff,ObjName1,ObjName2,ObjName3,ObjStrasse,ObjPLZ,ObjOrt,ObjAnsprechpartner,ObjTel1,ObjTel2,ObjTel3,ObjMail,ObjLaengengrad,ObjBreitengrad"
    Const PosSpalten As String = "AuftragNr,TitelID,PosIDFirma,PosID,PosNrInt,Kurztext,Menge,EK,VK,PosGUID,PosArt,IdentNr,Langtext,VPE,ME,Aufschlag"
    ''' <summary>
    ''' Dates as dd.MM.yyyy HH:mm:ss strings, the form the order and history rows use.
    ''' </summary>
    Const Tag As String = "14.12.2026 16:00:00"

    Shared Sub New()
        ' Mono's config reader fails now and then when both import workers make their first WCF client at once.
        Activator.CreateInstance(GetType(PN_AndroidTransferClient.TransferService.TransferServiceClient), "BasicHttpBinding_ITransferService", Testumgebung.WsAdresse)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        U.Dispose()
    End Sub

    ' A device order as the JSON DataSet it uploads: the order row, its positions (and materials), a working
    ' time, an appointment and one status history entry, all with GUIDs made from the order number.
    Private Function Auftrag(ByVal Nr As String, ByVal Typ As String, ByVal Pos As Object()(), Optional ByVal Menge As String = "3.5") As DataSet
        Dim ds As New DataSet
        ' The 14 values fill AuftragNr through LastUpdateFirma; NrTempMobil repeats the order
        ' number, and AuftragText onwards stays empty.
        Tabelle(ds, "Auftrag", AuftragSpalten, {Nr, Typ, "7", "Erledigt", "Mobil", "Reparatur", "Schulz GmbH", Nr, "14.12.2026 08:00:00", Tag, Tag, "21.12.2026 08:00:00", Tag, Tag})
        Tabelle(ds, "AuftragPos", PosSpalten, Pos)
        ' Menge defaults to 3.5, so the material is worth 3.5 times EK 4, that is 14;
        ' Erneut_gesendeter_Auftrag_aendert_statt_anzuhaengen passes 5.
        Tabelle(ds, "AuftragPosMat", "AuftragNr,PosIDFirma,PosID,Kurztext,Menge,EK,PosGUID,PosArt,IdentNr,Langtext,VPE,ME", {Nr, "0", "1", "Kupferrohr", Menge, "4", Nr & "-mat"})
        ' 08:00 to 12:00 with a half-hour pause gives the 3.5 hours on wage type 1.
        Tabelle(ds, "Arbeitszeit", "AuftragNr,ArbeitszeitGUID,MitarbNr,VonDatumZeit,BisDatumZeit,Pause,Stunden,Arbeiten,LohnartNr", {Nr, Nr & "-zeit", "7", "2026-12-14T08:00:00", "2026-12-14T12:00:00", "2026-12-14T00:30:00", "3.5", "Ventil getauscht", "1"})
        Tabelle(ds, "Termin", "AuftragNr,TerminGUID,MitarbNr,VonDatumZeit,BisDatumZeit,MeldeDatumZeit,LastUpdate,Beschreibung,MitarbText,KzGanztaegig,Ort,Suchbegriff", {Nr, Nr & "-ter", "7", "2026-12-18T09:00:00", "2026-12-18T11:00:00", "2026-12-14T16:10:00", "2026-12-14T16:10:00", "Nacharbeit"})
        Tabelle(ds, "AuftragStatusHis", "AuftragNr,GUID,Status,StatusDatumZeit,Wiedervorlage,StatusU,Sachbearbeiter,StatusBemerkungen,Kategorie", {Nr, Nr & "-his", "Erledigt", Tag, "21.12.2026 08:00:00"})
        Return ds
    End Function

    ''' <summary>
    ''' A single String array arrives as one row; an Object()() such as Pos is taken as the list of
    ''' rows, and {} adds none.
    ''' </summary>
    Private Shared Sub Tabelle(ByVal ds As DataSet, ByVal Name As String, ByVal Spalten As String, ByVal ParamArray Zeilen As Object()())
        ' Every column is untyped, so all values stay strings in the serialized JSON.
        Dim dt As DataTable = ds.Tables.Add(Name)
        For Each s As String In Spalten.Split(","c)
            dt.Columns.Add(s)
        Next
        For Each z As Object() In Zeilen
            ' Rows.Add fills from the first column; columns past the end of a short array stay
            ' null.
            dt.Rows.Add(z)
        Next
    End Sub

    ' Leaves an upload waiting in the stand-in for employee 7 (Art: Auftraege or Dokumente).
    Private Function Bereitlegen(ByVal Art As String, ByVal ID As String, ByVal ds As DataSet) As String
        ' The opposite direction to the export: VonGeraet/<Art>/7/<ID>.json.
        Dim Datei As String = Path.Combine(U.WsDaten, Testumgebung.Firma, "VonGeraet", Art, "7", ID & ".json")
        Directory.CreateDirectory(Path.GetDirectoryName(Datei))
        ' Json.NET writes a DataSet as one object whose properties are the table names, each
        ' holding an array of rows.
        File.WriteAllText(Datei, JsonConvert.SerializeObject(ds))
        ' Returned so a test can tell whether the upload is still waiting; a confirmed pickup
        ' deletes it.
        Return Datei
    End Function

    ' The rows an update needs: the A and B orders the office sent, the employee's wage group, the wage type.
    Private Sub Bestand()
        ' Orders 990 and 1000 exist; position 40 under title 30 has PosGUID A990-a, the GUID of
        ' the first uploaded position; BuO order 700 exists.
        U.Sql("hw_auftrag", "INSERT INTO Auftrag (Nr, AutoNumStep) VALUES (990, 1), (1000, 1); INSERT INTO AuftragTitel (TitelID, Nr, TitelNrInt) VALUES (30, 990, 1);" &
              "INSERT INTO AuftragPos (PosID, TitelID, ParentID, PosNrInt, PosNr, PosArt, Menge, PosGUID) VALUES (40, 30, 0, 1, NULL, 'Text', 1, 'A990-a');" &
              "INSERT INTO BuO_Auftrag (Nr) VALUES (700)")
        U.Sql("hw_adressen", "INSERT INTO Mitarb (Nr, Name1, LohnGrp) VALUES (7, 'Max', 2)")
        ' Employee 7 is in wage group 2 at 38 per hour; wage type 1 has KzStd -1.
        U.Sql("hw_blgeinst", "INSERT INTO LohnGrp (LohnHptGrp, LohnGrp, EK1, EKLohnProStd) VALUES (99, 2, 30, 38); INSERT INTO Lohnarten (LohnartNr, KzStd) VALUES ('1', -1)")
    End Sub

    <Fact>
    Public Sub Auftraege_A_W_B_werden_eingelesen()
        Bestand()
        ' A990-a matches the existing position 40 and must update its quantity; A990-b matches
        ' nothing and must be added.
        Dim a As String = Bereitlegen("Auftraege", "A990", Auftrag("A990", "A", {New Object() {"A990", "30", "40", "0", "1", "Ventil", "3", "0", "0", "A990-a"}, New Object() {"A990", "30", "0", "0", "2", "Düse", "1", "8", "14", "A990-b"}}))
        Dim w As String = Bereitlegen("Auftraege", "W90001", Auftrag("W90001", "W", {}))
        Dim w2 As String = Bereitlegen("Auftraege", "W90002", Auftrag("W90002", "W", {}))
        Dim b As String = Bereitlegen("Auftraege", "700", Auftrag("700", "B", {New Object() {"700", "0", "0", "1", "0", "Leckortung", "1", "0", "85", "700-a"}}))

        U.ImportLaufen()

        ' W: new on the device, so each gets the next free number (BelegNr 1000 is taken, then the first one's), which goes back to the web service
        Assert.Equal("W90001,W90002", U.Wert("hw_auftrag", "SELECT GROUP_CONCAT(NrTempMobil ORDER BY NrTempMobil) FROM WaBericht WHERE Nr IN (1001, 1002) AND ProjektID = 2"))
        Assert.True(File.Exists(Path.Combine(U.WsDaten, Testumgebung.Firma, "VonFirma", "Auftraege", "7", "W1001.json")) AndAlso File.Exists(Path.Combine(U.WsDaten, Testumgebung.Firma, "VonFirma", "Auftraege", "7", "W1002.json")))
        ' A: the order, the quantity of the office's position, a new position numbered under its title, history, time with wage, appointment
        Assert.Equal("Erledigt|Mobil importiert", U.Wert("hw_auftrag", "SELECT CONCAT(StatusAbarbeitung, '|', Status) FROM Auftrag WHERE Nr = 990"))
        ' Position 40 becomes quantity 3 with no PosNr, giving "3"; the new one has quantity 1 and
        ' PosNr "  1", giving "1|  1"; joined: "3|1|  1".
        Assert.Equal("3|1|  1", U.Wert("hw_auftrag", "SELECT GROUP_CONCAT(Menge, IFNULL(CONCAT('|', PosNr), '') ORDER BY PosID SEPARATOR '|') FROM AuftragPos WHERE TitelID = 30"))
        Assert.Equal("2026-12-21 08:00:00", U.Wert("hw_auftrag", "SELECT DATE_FORMAT(Wiedervorlage, '%Y-%m-%d %T') FROM AuftragStatusAbarbeitungHis WHERE Nr = 990"))
        ' DMGesamt is 3.5 hours times the group's 38 per hour: 133.
        Assert.Equal("Ventil getauscht|133", U.Wert("hw_arbeit", "SELECT CONCAT(Arbeiten, '|', DMGesamt) FROM Arbeitsbericht WHERE Belegart = 'Auftrag' AND BelegNr = 990"))
        Assert.Equal("1", U.Wert("hw_adressen", "SELECT COUNT(*) FROM KalenderTermine WHERE Belegart = 'Auftrag' AND BelegNr = 990"))
        ' B: positions and materials by order number, its own history table, Mobilstatus
        Assert.Equal("85|14", U.Wert("hw_auftrag", "SELECT CONCAT(p.PosVK, '|', m.PosEKMat) FROM BuO_AuftragPos p JOIN BuO_AuftragPosMat m ON m.Nr = p.Nr WHERE p.Nr = 700"))
        Assert.Equal("Erledigt|Mobil importiert", U.Wert("hw_auftrag", "SELECT CONCAT(h.StatusAbarbeitung, '|', b.Mobilstatus) FROM BuO_AuftragStatusHistorie h JOIN BuO_Auftrag b ON b.Nr = h.Nr"))
        ' each: Eingelesen, Mobil importiert, and the pickup confirmed (the waiting file is gone)
        Assert.Equal("Auftrag 990,BuO_Auftrag 700,WaBericht 90001,WaBericht 90002", U.Wert("hw_projekt", "SELECT GROUP_CONCAT(CONCAT(Tabelle, ' ', KeyID) ORDER BY Tabelle, KeyID) FROM Mobilstatus WHERE Status = 'Eingelesen'"))
        Assert.Equal("4", U.Wert("hw_projekt", "SELECT COUNT(*) FROM MobilStatusBelege WHERE Status = 'Mobil importiert'"))
        Assert.False(File.Exists(a) OrElse File.Exists(w) OrElse File.Exists(w2) OrElse File.Exists(b))
    End Sub

    <Fact>
    Public Sub Dokument_wird_abgelegt()
        Dim ds As New DataSet
        Tabelle(ds, "DokumentDatei", "DateiGUID,AuftragNr,DatumZeit,DateiEndung,DateiBez,DateiKByte,DateiName,Daten", {"d1", "W500", "14.12.2026 15:30:00", "txt", "Aufmaß", "1", "aufmass.txt", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("3,5 m Rohr"))})
        Dim Datei As String = Bereitlegen("Dokumente", "d1", ds)
        ' a document whose date can't be read is not stored, so it stays waiting
        ds.Tables(0).Rows(0).ItemArray = {"d2", "W500", "14.12.2026", "txt", "Foto", "1", "foto.txt", ""}
        Dim Datei2 As String = Bereitlegen("Dokumente", "d2", ds)

        U.ImportLaufen()

        ' The folder comes from DatumZeit: 14.12.2026 gives Dok2026 and 12-14.
        Assert.Equal("3,5 m Rohr", File.ReadAllText(Path.Combine(U.ErpPfad, "Daten", "Dokumente", "Dok2026", "12-14", "aufmass.txt")))
        ' W500 becomes WaBericht 500, and DateiName is stored relative to the document folder with
        ' backslashes.
        Assert.Equal("WaBericht|500|Dok2026\12-14\aufmass.txt", U.Wert("hw_briefe", "SELECT CONCAT(Belegart, '|', BelegNr, '|', DateiName) FROM DokumentDateien WHERE DateiNr = 'd1'"))
        Assert.False(File.Exists(Datei))
        Assert.True(File.Exists(Datei2))
        ' Only d1 is marked Eingelesen.
        Assert.Equal("d1", U.Wert("hw_projekt", "SELECT GROUP_CONCAT(KeyID) FROM Mobilstatus WHERE Status = 'Eingelesen'"))
    End Sub

    <Fact>
    Public Sub Erneut_gesendeter_Auftrag_aendert_statt_anzuhaengen()
        Bestand()
        Dim Pos As Object()() = {New Object() {"700", "0", "0", "1", "0", "Leckortung", "1", "0", "85", "700-a"}}
        Bereitlegen("Auftraege", "700", Auftrag("700", "B", Pos))
        U.ImportLaufen()
        ' The same GUIDs are sent again with material quantity 5, so the rows must be changed, not
        ' added.
        Bereitlegen("Auftraege", "700", Auftrag("700", "B", Pos, "5"))
        U.ImportLaufen()

        Assert.Equal("1|5", U.Wert("hw_auftrag", "SELECT CONCAT(COUNT(*), '|', MAX(Menge)) FROM BuO_AuftragPosMat"))
        Assert.Equal("1", U.Wert("hw_auftrag", "SELECT COUNT(*) FROM BuO_AuftragPos"))
        ' The working time keeps GUID 700-zeit, so one report remains.
        Assert.Equal("1", U.Wert("hw_arbeit", "SELECT COUNT(*) FROM Arbeitsbericht"))
        Bereitlegen("Auftraege", "A990", Auftrag("A990", "A", {}))
        U.ImportLaufen()
        ' A990 twice with history GUID A990-his must leave one history row.
        Bereitlegen("Auftraege", "A990", Auftrag("A990", "A", {}))
        U.ImportLaufen()
        Assert.Equal("1", U.Wert("hw_auftrag", "SELECT COUNT(*) FROM AuftragStatusAbarbeitungHis"))
    End Sub

    <Fact>
    Public Sub Mehrzeiliger_BuO_Auftrag_mit_Summen()
        Bestand()
        ' Wage type 2 adds a 25 % surcharge and has KzStd 0.
        U.Sql("hw_blgeinst", "INSERT INTO Lohnarten (LohnartNr, KzStd, Aufschlagsatz) VALUES ('2', 0, 25)")
        Dim ds As DataSet = Auftrag("700", "B", {New Object() {"700", "0", "0", "1", "0", "Leckortung", "1", "0", "85", "700-a"}})
        ' a second row in each table, with its own wage type, position type, and fields left empty
        ds.Tables("AuftragPosMat").Rows.Add("700", "0", "2", "Fremdleistung", "1", "20", "700-mat2", "Fremd")
        ds.Tables("Arbeitszeit").Rows.Add("700", "700-zeit2", "7", "2026-12-15T20:00:00", "2026-12-15T22:00:00", Nothing, "2", "Nachtzuschlag", "2")
        ' Only order number and GUID: the appointment has no employee and the history entry no
        ' date.
        ds.Tables("Termin").Rows.Add("700", "700-ter2")
        ds.Tables("AuftragStatusHis").Rows.Add("700", "700-his2", "Offen")
        Bereitlegen("Auftraege", "700", ds)

        U.ImportLaufen()

        ' Fremd material as sent; the surcharge wage type at 25 % of the group's 38 for 2 h; empty fields stay empty
        ' instead of taking the previous row's values; the order's sums saved
        Assert.Equal("Normal,Fremd", U.Wert("hw_auftrag", "SELECT GROUP_CONCAT(PosArt ORDER BY ID) FROM BuO_AuftragPosMat"))
        ' Row 1: pause 00:30, 3.5 times 38 = 133; row 2: no pause, so 00:00 rather than 00:30, and
        ' 2 hours times 38 times 25 % = 19.
        Assert.Equal("00:30 133|00:00 19", U.Wert("hw_arbeit", "SELECT GROUP_CONCAT(CONCAT(TIME_FORMAT(Pause, '%H:%i'), ' ', IFNULL(DMGesamt, '-')) ORDER BY ID SEPARATOR '|') FROM Arbeitsbericht"))
        ' The second appointment sent no employee and gets 0, not the first row's 7.
        Assert.Equal("7,0", U.Wert("hw_adressen", "SELECT GROUP_CONCAT(MitarbeiterNr ORDER BY ID) FROM KalenderTermine"))
        ' The second history entry sent no date and lands in year 1, not 2026.
        Assert.Equal("2026,1", U.Wert("hw_auftrag", "SELECT GROUP_CONCAT(YEAR(StatusDatumZeit) ORDER BY ID) FROM BuO_AuftragStatusHistorie"))
        ' Hours 3.5 are the first row's alone (wage type 2 has KzStd 0); EK wage 133 + 19 = 152;
        ' EK material 3.5 times 4 = 14; foreign 1 times 20 = 20.
        Assert.Equal("3.5|152|85|14|20", U.Wert("hw_auftrag", "SELECT CONCAT(BelegStunden, '|', BelegEKLohn, '|', BelegVK, '|', BelegEKMat, '|', BelegEKFremd) FROM BuO_Auftrag WHERE Nr = 700"))
    End Sub

    <Fact>
    Public Sub Unbekannter_Typ_und_neuer_BuO_Auftrag_bleiben_liegen()
        Dim x As String = Bereitlegen("Auftraege", "X5", Auftrag("X5", "X", {}))
        ' Without Bestand there is no BuO order 701, so neither this upload nor type X is read.
        Dim b As String = Bereitlegen("Auftraege", "701", Auftrag("701", "B", {}))

        U.ImportLaufen()

        Assert.True(File.Exists(x) AndAlso File.Exists(b))
        Assert.Equal("0", U.Wert("hw_projekt", "SELECT COUNT(*) FROM Mobilstatus"))
        Assert.Equal("0", U.Wert("hw_auftrag", "SELECT COUNT(*) FROM BuO_Auftrag"))
    End Sub

    <Fact>
    Public Sub Falsches_Passwort_liest_nichts_ein()
        ' The wrong password stops the run before any upload is read, so the file stays and no
        ' order is written.
        U.Sql("hw_daten", "UPDATE Stdrdwerte SET Wert = 'falsch' WHERE feld = 'Android_WSPasswort'")
        Dim a As String = Bereitlegen("Auftraege", "A900001", Auftrag("A900001", "A", {}))

        U.ImportLaufen()

        Assert.True(File.Exists(a))
        Assert.Equal("0", U.Wert("hw_auftrag", "SELECT COUNT(*) FROM Auftrag"))
        Assert.Contains("Firma oder Passwort falsch", U.Fehlertext())
    End Sub

    <Fact>
    Public Sub Leere_Liste_ohne_Fehler_einmal_je_Lauf()
        U.ImportLaufen()
        U.ImportLaufen()

        ' Counts logged web-service calls naming GetAuftraegeFirma, over a copy taken by ToArray.
        Dim Listen As Func(Of Integer) = Function() U.WsAufrufe.ToArray().Count(Function(z) z.Contains("GetAuftraegeFirma"))
        Testumgebung.Warten(Function() Listen() >= 2, 10)
        ' Half a second more, so a late third call would still be counted: exactly one list
        ' request per run.
        Threading.Thread.Sleep(500)
        Assert.Equal(2, Listen())
        Assert.Equal("", U.Fehlertext())
    End Sub

End Class
