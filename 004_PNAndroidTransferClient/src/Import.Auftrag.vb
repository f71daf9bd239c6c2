' Synchronises order rows sent from the Android device into the MySQL order database.
' ImportDo_SyncAuftrag reduces each incoming order number to its digits and looks it up in the
' given table. An unknown number is inserted under a number from getAuftragNr, and a known one is
' updated, with type "B" orders updated in BuO_Auftrag instead. After an insert, the web service
' is told the old and new numbers. Connection settings, service URL and firm credentials come from
' module-level values, and errors go to WriteErrorLog with False as the result.
Imports System.Text
Imports MySql.Data.MySqlClient
Imports System.Globalization
Imports PN_AndroidTransferClient.TransferService


Partial Module Import



    ''' <summary>
    ''' Returns True once a row has been written, and False in these cases: dt is Nothing or empty,
    ''' the lookup or write throws, a date is malformed, or a type "B" order is not found. Every
    ''' path through the loop body ends in a Return, so only the first row of dt is acted on. Mit_Nr
    ''' is passed only to the web service. SQL_TableName is spliced into the SQL text of the lookup,
    ''' the insert and the non-"B" update.
    ''' </summary>
    Private Function ImportDo_SyncAuftrag(ByVal dt As DataTable, Mit_Nr As Integer, ByVal SQL_TableName As String) As Boolean
        Try

            ' The connection string is built by plain concatenation from the module-level Server,
            ' User, PW and MySQL_DB_Auftrag, so each value goes in exactly as stored.
            Dim con As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            ' This one connection object serves both the lookup and the write below, each inside
            ' its own Using block on the same variable.
            Dim conn As New MySqlConnection(con)
            Dim sqlstr As String
            ' Holds the device's order number, with letters stripped, for the web service request
            ' after aufNr has been replaced by a newly allocated number.
            Dim oldAuftrNr As String = ""
            Dim aufNr As Integer
            ' Set to True only when an insert is prepared. It then selects the ProjektID parameter
            ' and triggers the web service call after the write.
            Dim isNew As Boolean


            ' Declared outside the loop, so a null Datum or AbgeschlossenDat leaves the default
            ' Date value in place.
            Dim d1, d2 As DateTime
            ' The invariant culture keeps ParseExact independent of the machine's regional
            ' settings; the exact format string fixes the separators.
            Dim culture As CultureInfo = CultureInfo.InvariantCulture


            isNew = False
            If Not dt Is Nothing Then
                ' Each row goes through lookup, field extraction, then insert or update, and the
                ' Return in every branch ends the loop after this first pass.
                For Each row As DataRow In dt.Rows
                    ' Receives the lookup result; only its row count is used, deciding between
                    ' insert and update.
                    Dim dtTemp As DataTable = New DataTable
                    Dim da As MySqlDataAdapter
                    Dim comBuilder As MySqlCommandBuilder

                    Dim AuftragTyp, Kategorie, AuftragErteiltdurch, AuftragErteiltdurchTel, KdnSuchbegriff, KdnName1, KdnName2, KdnName3, KdnStrasse, KdnPLZ, KdnOrt, KdnAnsprechpartner, KdnTel1, KdnTel2, KdnTel3, KdnMail, Objekt, Montagestelle As String
                    Dim ObjSuchbegriff, ObjName1, ObjName2, ObjName3, ObjStrasse, ObjPLZ, ObjOrt, ObjAnsprechpartner, ObjTel1, ObjTel2, ObjTel3, ObjMail As String
                    Dim NrtempMobil, Status, StatusU As String
                    Dim KdnNr As Integer
                    Dim StatusDatumZeit, Wiedervorlage, LastUpdateMobil, LastUpdateFirma As Date
                    Dim longitude, latitude As String

                    ' Indexing a column name that dt lacks throws, and that exception reaches the
                    ' outer Catch.
                    Dim AuftragNr As String = row("AuftragNr").ToString

                    Dim AuftragNr_new As New System.Text.StringBuilder()

                    ' Only letters are removed, e.g. "W0815" becomes "0815" and parses to 815.
                    ' Other characters such as "-" or spaces remain, and then TryParse fails.
                    For Each c As Char In AuftragNr
                        If (Not Char.IsLetter(c)) Then
                            AuftragNr_new.Append(c)
                        End If
                    Next
                    AuftragNr = AuftragNr_new.ToString()


                    'auftragnr nicht in der db vorhanden aber bei android --> neuer auftrag
                    aufNr = 0

                    ' On failure TryParse leaves aufNr at 0, e.g. for an empty string or digits
                    ' beyond the Int32 range, and the lookup then searches for Nr = 0.
                    Integer.TryParse(AuftragNr, aufNr)

                    ' Only the table name is concatenated and the number is a parameter. The
                    ' lookup always uses SQL_TableName, also for type "B" orders that are later
                    ' updated in BuO_Auftrag.
                    Dim command As String = "SELECT Nr From " & SQL_TableName & " WHERE Nr = @Nr"

                    Using conn
                        Using comm As New MySqlCommand(command, conn)
                            comm.Parameters.AddWithValue("@Nr", aufNr)
                            Try
                                ' The connection stays open only for the fill and is closed again
                                ' before the field parsing that follows.
                                conn.Open()
                                da = New MySqlDataAdapter(comm)
                                comBuilder = New MySqlCommandBuilder(da)
                                ' Fill copies any matching Nr into dtTemp; zero rows means the
                                ' number is unknown in SQL_TableName.
                                da.Fill(dtTemp)
                                da.Dispose()
                                conn.Close()
                            Catch ex As Exception
                                ' Closes only if the exception left the connection open, then logs
                                ' and ends the whole call with False.
                                If conn.State <> ConnectionState.Closed Then
                                    conn.Close()
                                End If

                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                Return False
                            End Try
                        End Using
                    End Using

                    'Einsatzdatum
                    If Not IsDBNull(row("Datum")) Then d1 = DateTime.ParseExact(row("Datum").ToString, "dd.MM.yyyy HH:mm:ss", culture)

                    'Abgeschlossendatum
                    If Not IsDBNull(row("AbgeschlossenDat")) Then d2 = DateTime.ParseExact(row("AbgeschlossenDat").ToString, "dd.MM.yyyy HH:mm:ss", culture)

                    'Kategorie
                    Kategorie = ""
                    ' Text fields follow one pattern: start from an empty string and take ToString
                    ' only when the value isn't DBNull, so a null from the device is stored as an
                    ' empty string rather than SQL NULL.
                    If Not IsDBNull(row("Kategorie")) Then Kategorie = row("Kategorie").ToString

                    'Auftragstyp
                    AuftragTyp = ""
                    ' AuftragTyp drives the rest of the function. "B" is a fault report kept in
                    ' BuO_Auftrag, and "A" and "W" select the ProjektID of a new order.
                    If Not IsDBNull(row("AuftragTyp")) Then AuftragTyp = row("AuftragTyp").ToString

                    'Auftragstext
                    Dim Vortext, Vortext2 As String
                    Vortext = ""
                    ' AuftragText feeds @Vortext and AuftragTextDurchgef feeds @Vortext2. For type
                    ' "B" only Vortext2 is written, into the Bemerkungen column.
                    If Not IsDBNull(row("AuftragText")) Then Vortext = row("AuftragText").ToString

                    Vortext2 = ""
                    If Not IsDBNull(row("AuftragTextDurchgef")) Then Vortext2 = row("AuftragTextDurchgef").ToString

                    'Notiz
                    Dim Notiz As String = ""
                    If Not IsDBNull(row("Notiz")) Then Notiz = row("Notiz").ToString

                    'Sachbearbeiter
                    Dim Sachbearbeiter As String = ""
                    If Not IsDBNull(row("Sachbearbeiter")) Then Sachbearbeiter = row("Sachbearbeiter").ToString

                    'MitarbNr
                    Dim MitarbNr As Integer = 0
                    ' MitarbNr and KdnNr use TryParse, so a non-numeric value is stored as 0
                    ' instead of throwing.
                    If Not IsDBNull(row("MitarbNr")) Then Integer.TryParse(row("MitarbNr").ToString, MitarbNr)

                    'AuftragErteiltdurch
                    AuftragErteiltdurch = ""
                    If Not IsDBNull(row("AuftragErteiltdurch")) Then AuftragErteiltdurch = row("AuftragErteiltdurch").ToString

                    AuftragErteiltdurchTel = ""
                    ' Only the "B" update writes this number, to AnfTel, and its parameter is
                    ' added for that type alone.
                    If Not IsDBNull(row("AuftragErteiltDurchTel")) Then AuftragErteiltdurchTel = row("AuftragErteiltDurchTel").ToString

                    'KundenNr
                    KdnNr = 0
                    If Not IsDBNull(row("KdnNr")) Then Integer.TryParse(row("KdnNr").ToString, KdnNr)

                    'KundenSuchbegriff
                    KdnSuchbegriff = ""
                    If Not IsDBNull(row("KdnSuchbegriff")) Then KdnSuchbegriff = row("KdnSuchbegriff").ToString

                    'KundenName1
                    KdnName1 = ""
                    If Not IsDBNull(row("KdnName1")) Then KdnName1 = row("KdnName1").ToString

                    'KundenName2
                    KdnName2 = ""
                    If Not IsDBNull(row("KdnName2")) Then KdnName2 = row("KdnName2").ToString

                    'KundenName3
                    KdnName3 = ""
                    If Not IsDBNull(row("KdnName3")) Then KdnName3 = row("KdnName3").ToString

                    'KundenStrasse
                    KdnStrasse = ""
                    If Not IsDBNull(row("KdnStrasse")) Then KdnStrasse = row("KdnStrasse").ToString

                    KdnPLZ = ""
                    If Not IsDBNull(row("KdnPLZ")) Then KdnPLZ = row("KdnPLZ").ToString

                    KdnOrt = ""
                    If Not IsDBNull(row("KdnOrt")) Then KdnOrt = row("KdnOrt").ToString

                    KdnAnsprechpartner = ""
                    If Not IsDBNull(row("KdnAnsprechpartner")) Then KdnAnsprechpartner = row("KdnAnsprechpartner").ToString

                    KdnTel1 = ""
                    If Not IsDBNull(row("KdnTel1")) Then KdnTel1 = row("KdnTel1").ToString

                    KdnTel2 = ""
                    If Not IsDBNull(row("KdnTel2")) Then KdnTel2 = row("KdnTel2").ToString

                    KdnTel3 = ""
                    If Not IsDBNull(row("KdnTel3")) Then KdnTel3 = row("KdnTel3").ToString

                    KdnMail = ""
                    If Not IsDBNull(row("KdnMail")) Then KdnMail = row("KdnMail").ToString

                    'Objekt
                    Objekt = ""
                    If Not IsDBNull(row("Objekt")) Then Objekt = row("Objekt").ToString

                    Montagestelle = ""
                    ' Stored as Montagestelle in SQL_TableName but as Etage in BuO_Auftrag.
                    If Not IsDBNull(row("Montagestelle")) Then Montagestelle = row("Montagestelle").ToString

                    ObjSuchbegriff = ""
                    If Not IsDBNull(row("ObjSuchbegriff")) Then ObjSuchbegriff = row("ObjSuchbegriff").ToString

                    ObjName1 = ""
                    If Not IsDBNull(row("ObjName1")) Then ObjName1 = row("ObjName1").ToString

                    ObjName2 = ""
                    If Not IsDBNull(row("ObjName2")) Then ObjName2 = row("ObjName2").ToString

                    ObjName3 = ""
                    If Not IsDBNull(row("ObjName3")) Then ObjName3 = row("ObjName3").ToString

                    ObjStrasse = ""
                    If Not IsDBNull(row("ObjStrasse")) Then ObjStrasse = row("ObjStrasse").ToString

                    ObjPLZ = ""
                    If Not IsDBNull(row("ObjPLZ")) Then ObjPLZ = row("ObjPLZ").ToString

                    ObjOrt = ""
                    If Not IsDBNull(row("ObjOrt")) Then ObjOrt = row("ObjOrt").ToString

                    ObjAnsprechpartner = ""
                    If Not IsDBNull(row("ObjAnsprechpartner")) Then ObjAnsprechpartner = row("ObjAnsprechpartner").ToString

                    ObjTel1 = ""
                    If Not IsDBNull(row("ObjTel1")) Then ObjTel1 = row("ObjTel1").ToString

                    ObjTel2 = ""
                    If Not IsDBNull(row("ObjTel2")) Then ObjTel2 = row("ObjTel2").ToString

                    ObjTel3 = ""
                    If Not IsDBNull(row("ObjTel3")) Then ObjTel3 = row("ObjTel3").ToString

                    ObjMail = ""
                    If Not IsDBNull(row("ObjMail")) Then ObjMail = row("ObjMail").ToString

                    'NrTempMobil
                    NrtempMobil = ""
                    ' Written only for types other than "B", since the BuO_Auftrag update has no
                    ' such column.
                    If Not IsDBNull(row("NrTempMobil")) Then NrtempMobil = row("NrTempMobil").ToString

                    'Status
                    Status = ""
                    If Not IsDBNull(row("Status")) Then Status = row("Status").ToString

                    ' Status goes to StatusAbarbeitung in both tables. StatusU goes to
                    ' StatusAbarbeitungU in SQL_TableName but to Status in BuO_Auftrag.
                    StatusU = ""
                    If Not IsDBNull(row("StatusU")) Then StatusU = row("StatusU").ToString

                    'StatusDatumZeit
                    If Not IsDBNull(row("StatusDatumZeit")) Then StatusDatumZeit = DateTime.ParseExact(row("StatusDatumZeit").ToString, "dd.MM.yyyy HH:mm:ss", culture)

                    'Wiedervorlage
                    If Not IsDBNull(row("Wiedervorlage")) Then Wiedervorlage = DateTime.ParseExact(row("Wiedervorlage").ToString, "dd.MM.yyyy HH:mm:ss", culture)

                    'longitude/latitude
                    longitude = ""
                    If Not IsDBNull(row("ObjLaengengrad")) Then longitude = row("ObjLaengengrad").ToString

                    latitude = ""
                    If Not IsDBNull(row("ObjBreitengrad")) Then latitude = row("ObjBreitengrad").ToString

                    ' All dates from the device must match "dd.MM.yyyy HH:mm:ss", e.g. "05.03.2021
                    ' 14:30:00". Any other format throws, and the outer Catch then returns False.
                    ' For a null field the variable is not assigned, so its current value is what
                    ' gets written; only a null closing date is written as NULL.
                    If Not IsDBNull(row("LastUpdateMobil")) Then LastUpdateMobil = DateTime.ParseExact(row("LastUpdateMobil").ToString, "dd.MM.yyyy HH:mm:ss", culture)
                    If Not IsDBNull(row("LastUpdateFirma")) Then LastUpdateFirma = DateTime.ParseExact(row("LastUpdateFirma").ToString, "dd.MM.yyyy HH:mm:ss", culture)


                    ' The write section reuses the same conn variable; it holds the statement
                    ' choice, parameter binding, execution and the service call.
                    Using conn

                        'new
                        If dtTemp.Rows.Count = 0 Then
                            ' An unknown "B" order is not created: the function returns False
                            ' without writing anything, because no insert exists for BuO_Auftrag.
                            If AuftragTyp = "B" Then
                                Return False
                            Else
                                ' Nr is listed explicitly and receives the newly allocated number.
                                ' ProjektID appears only in this statement, and all other columns
                                ' match those of the update.
                                sqlstr = "INSERT INTO " & SQL_TableName & " (Nr, Datum, Abgeschlossen, Kategorie, Vortext2, Notiz, Sachbearbeiter, MitarbNr, AuftragErteiltdurch, KundenNr, Matchcode, Name1, Name2, " &
                                                 " Name3, Straße, `P-PLZ`, `P-Ort`, Ansprechpartner, Objekt, Montagestelle, " &
                                                 " ObjMatchcode, ObjName1, ObjName2, ObjName3, ObjStraße, `ObjP-PLZ`, " &
                                                 " `ObjP-Ort`, ObjAnsprechpartner, NrTempMobil, StatusAbarbeitung, StatusAbarbeitungU, StatusDatumZeit, Wiedervorlage, Vortext, " &
                                                 "   ProjektID) VALUES (@Nr, @Datum, @Abgeschlossen, @Kategorie, @Vortext2, @Notiz, @Sachbearbeiter, @MitarbNr, @AuftragErteiltdurch, @KundenNr, @Matchcode, @Name1, @Name2, " &
                                                 " @Name3, @Straße, @P_PLZ, @P_Ort, @Ansprechpartner, @Objekt, @Montagestelle, @ObjMatchcode, @ObjName1, @ObjName2, @ObjName3, @ObjStraße, @ObjP_PLZ, " &
                                                 " @ObjP_Ort, @ObjAnsprechpartner, @NrTempMobil, @StatusAbarbeitung, @StatusAbarbeitungU, @StatusDatumZeit, @Wiedervorlage, @Vortext, " &
                                                 " @ProjektID)  "
                                ' Stores the stripped device number as text before aufNr is
                                ' overwritten, e.g. "815" for "W0815". The service later receives
                                ' this value as AuftragNrOld.
                                oldAuftrNr = aufNr
                                ' getAuftragNr supplies the new number based on the order type,
                                ' and the insert writes it as Nr.
                                aufNr = getAuftragNr(AuftragTyp)
                                isNew = True
                            End If
                        Else
                            If Not AuftragTyp = "B" Then
                                ' Updates the matching Nr in SQL_TableName. The number itself and
                                ' ProjektID stay unchanged.
                                sqlstr = "UPDATE " & SQL_TableName & " SET Datum=@Datum, Abgeschlossen = @Abgeschlossen, Kategorie = @Kategorie, Vortext2=@Vortext2, Notiz = @Notiz, Sachbearbeiter=@Sachbearbeiter, MitarbNr=@MitarbNr, AuftragErteiltdurch=@AuftragErteiltdurch, KundenNr=@KundenNr, Matchcode=@Matchcode, Name1=@Name1, Name2=@Name2, " &
                                                 " Name3=@Name3, Straße=@Straße, `P-PLZ`=@P_PLZ, `P-Ort`=@P_Ort, Ansprechpartner=@Ansprechpartner, Objekt=@Objekt, Montagestelle=@Montagestelle, " &
                                                 " ObjMatchcode=@ObjMatchcode, ObjName1=@ObjName1, ObjName2=@ObjName2, ObjName3=@ObjName3, ObjStraße=@ObjStraße, `ObjP-PLZ`=@ObjP_PLZ, " &
                                                 " `ObjP-Ort`=@ObjP_Ort, ObjAnsprechpartner=@ObjAnsprechpartner, NrTempMobil=@NrTempMobil, StatusAbarbeitung=@StatusAbarbeitung, StatusAbarbeitungU=@StatusAbarbeitungU, " &
                                                 " StatusDatumZeit = @StatusDatumZeit" & ", Wiedervorlage = @Wiedervorlage" & ", Vortext = @Vortext" & "  WHERE Nr = @Nr"
                            Else
                                ' The fixed table BuO_Auftrag maps the shared parameters to its
                                ' own columns, e.g. @Kategorie to Stoerungsart, @Abgeschlossen to
                                ' TerminEnde and @Vortext2 to Bemerkungen.
                                sqlstr = "UPDATE BuO_Auftrag SET DatumEingang=@Datum, TerminEnde = @Abgeschlossen, Stoerungsart = @Kategorie, Bemerkungen=@Vortext2, StatusBemerkungen = @Notiz, Sachbearbeiter=@Sachbearbeiter, MitarbNr=@MitarbNr, AnfName=@AuftragErteiltdurch, AnfTel=@AuftragErteiltdurchTel, KundenNr=@KundenNr, Matchcode=@Matchcode, Name1=@Name1, Name2=@Name2, " &
                                                 " Name3=@Name3, Straße=@Straße, `P-PLZ`=@P_PLZ, `P-Ort`=@P_Ort, Ansprechpartner=@Ansprechpartner, Objekt=@Objekt, Etage=@Montagestelle, " &
                                                 " ObjMatchcode=@ObjMatchcode, ObjName1=@ObjName1, ObjName2=@ObjName2, ObjName3=@ObjName3, ObjStrasse=@ObjStraße, `ObjP-PLZ`=@ObjP_PLZ, " &
                                                 " `ObjP-Ort`=@ObjP_Ort, ObjAnsprechpartner=@ObjAnsprechpartner, " &
                                                 " StatusAbarbeitung=@StatusAbarbeitung, Status=@StatusAbarbeitungU, " &
                                                 " StatusDatumZeit = @StatusDatumZeit" & ", Wiedervorlage = @Wiedervorlage" & "    WHERE Nr = @Nr"
                            End If

                        End If

                        Using comm As New MySqlCommand(sqlstr, conn)
                            ' For an insert, ProjektID is bound as 1 for type "A" and 2 for type
                            ' "W".
                            If isNew Then
                                'projektID
                                If AuftragTyp = "A" Then
                                    comm.Parameters.AddWithValue("@ProjektID", 1)
                                ElseIf AuftragTyp = "W" Then
                                    comm.Parameters.AddWithValue("@ProjektID", 2)
                                End If
                            End If
                            'mappen in datatable
                            comm.Parameters.AddWithValue("@Nr", aufNr)
                            ' @Nr above holds the new number for an insert and the device number
                            ' for an update. @Datum takes d1 as parsed.
                            comm.Parameters.AddWithValue("@Datum", d1)
                            ' CObj gives both branches of If the type Object, so either
                            ' DBNull.Value or the boxed date can be passed as the value.
                            comm.Parameters.AddWithValue("@Abgeschlossen", If(IsDBNull(row("AbgeschlossenDat")), DBNull.Value, CObj(d2)))
                            comm.Parameters.AddWithValue("@Kategorie", Kategorie)
                            ' The parameter set follows the chosen statement: "B" omits @Vortext
                            ' and @NrTempMobil and adds @AuftragErteiltdurchTel.
                            If Not AuftragTyp = "B" Then
                                comm.Parameters.AddWithValue("@Vortext", Vortext)
                                comm.Parameters.AddWithValue("@NrTempMobil", NrtempMobil)
                            End If
                            comm.Parameters.AddWithValue("@Vortext2", Vortext2)
                            comm.Parameters.AddWithValue("@Notiz", Notiz)
                            comm.Parameters.AddWithValue("@Sachbearbeiter", Sachbearbeiter)
                            comm.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                            comm.Parameters.AddWithValue("@AuftragErteiltdurch", AuftragErteiltdurch)
                            If AuftragTyp = "B" Then
                                comm.Parameters.AddWithValue("@AuftragErteiltdurchTel", AuftragErteiltdurchTel)
                            End If
                            comm.Parameters.AddWithValue("@KundenNr", KdnNr)
                            comm.Parameters.AddWithValue("@Matchcode", KdnSuchbegriff)
                            comm.Parameters.AddWithValue("@Name1", KdnName1)
                            comm.Parameters.AddWithValue("@Name2", KdnName2)
                            comm.Parameters.AddWithValue("@Name3", KdnName3)
                            comm.Parameters.AddWithValue("@Straße", KdnStrasse)
                            comm.Parameters.AddWithValue("@P_PLZ", KdnPLZ)
                            comm.Parameters.AddWithValue("@P_Ort", KdnOrt)
                            comm.Parameters.AddWithValue("@Ansprechpartner", KdnAnsprechpartner)
                            comm.Parameters.AddWithValue("@Objekt", Objekt)
                            comm.Parameters.AddWithValue("@Montagestelle", Montagestelle)
                            comm.Parameters.AddWithValue("@ObjMatchcode", ObjSuchbegriff)
                            comm.Parameters.AddWithValue("@ObjName1", ObjName1)
                            comm.Parameters.AddWithValue("@ObjName2", ObjName2)
                            comm.Parameters.AddWithValue("@ObjName3", ObjName3)
                            comm.Parameters.AddWithValue("@ObjStraße", ObjStrasse)
                            comm.Parameters.AddWithValue("@ObjP_PLZ", ObjPLZ)
                            comm.Parameters.AddWithValue("@ObjP_Ort", ObjOrt)
                            comm.Parameters.AddWithValue("@ObjAnsprechpartner", ObjAnsprechpartner)
                            comm.Parameters.AddWithValue("@StatusAbarbeitung", Status)
                            comm.Parameters.AddWithValue("@StatusAbarbeitungU", StatusU)


                            ' Both dates are bound as Date values whether or not the device sent
                            ' them, unlike @Abgeschlossen.
                            comm.Parameters.AddWithValue("@StatusDatumZeit", StatusDatumZeit)
                            comm.Parameters.AddWithValue("@Wiedervorlage", Wiedervorlage)

                            Try
                                ' Exactly one statement runs per call, either the INSERT or one of
                                ' the two UPDATEs.
                                conn.Open()
                                comm.ExecuteScalar() 'ExecuteScalar für Insert Response, wo Auto Increment ID zurückgegeben wird
                                conn.Close()
                                ' The database write is complete here. If the service call below
                                ' throws, the Catch returns False although the row is already
                                ' stored.
                                If isNew = True Then
                                    If Not AuftragTyp = "B" Then
                                        ' The client uses the endpoint configuration named
                                        ' BasicHttpBinding_ITransferService with the address in
                                        ' Ws_URL, and is closed after its single call.
                                        Dim ws As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)

                                        ' The request pairs the device's old number with the
                                        ' database's new one, carries the firm credentials and is
                                        ' tagged with the employee number Mit_Nr.
                                        Dim wsRequest As New AuftragNrChangeRequest
                                        wsRequest.AuftragNrNew = aufNr
                                        wsRequest.AuftragNrOld = oldAuftrNr
                                        wsRequest.FirmaNr = Ws_Firma_User
                                        wsRequest.PW = Ws_Firma_PW
                                        wsRequest.MitarbeiterNr = Mit_Nr


                                        Dim Response As TransferService.AuftragNrChangeResponse = ws.SetNewAuftragNrFromFirma(wsRequest)
                                        ws.Close()

                                        ' A service-side error is only logged. The function still
                                        ' returns True because the database write has succeeded.
                                        If Not Response.ErrorNr = 0 Then
                                            WriteErrorLog(Response.ErrorText)
                                        End If
                                    End If
                                End If
                                ' Returning here ends the For Each, so rows after the first are
                                ' never reached.
                                Return True
                            Catch ex As Exception
                                ' Closes the connection if open or execute failed, then logs. A
                                ' row written before the failure stays written.
                                If conn.State <> ConnectionState.Closed Then
                                    conn.Close()
                                End If
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                Return False
                            End Try
                        End Using
                    End Using
                Next

            End If


            ' Reached only when dt is Nothing or has no rows, since every iteration returns.
            Return False
        Catch ex As Exception
            ' Catches failures outside the inner Try blocks, such as a date not in dd.MM.yyyy
            ' HH:mm:ss, a column missing from dt or an exception from getAuftragNr.
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

End Module
