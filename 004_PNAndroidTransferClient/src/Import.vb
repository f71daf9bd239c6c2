' Pulls orders and document files from a remote transfer web service into local MySQL databases
' and the file system. ImportDo copies the connection settings into module fields, reads the
' service address and company login from the Stdrdwerte table, then starts two BackgroundWorkers:
' bwImp for orders and bwImpDok for documents. Each worker asks the service for the IDs waiting
' for the company, fetches each item as JSON, deserializes it into a DataSet and passes its tables
' to the sync routines. Only after a successful sync does it write the mobile status records and
' tell the service the item was picked up; errors are logged rather than thrown.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports System.Globalization

Partial Module Import

    ''' <summary>
    ''' Runs bwImp_DoWork. Its IsBusy flag, together with bwImpDok's, makes a second ImportDo call
    ''' return without doing anything.
    ''' </summary>
    Dim bwImp As New BackgroundWorker
    Dim bwImpDok As New BackgroundWorker

    ''' <summary>
    ''' Set by ImportDo and read by the sync routines to build their connection strings, so they
    ''' must be filled before either worker starts.
    ''' </summary>
    Dim MySQL_DB_Auftrag As String = String.Empty
    Dim MySQL_DB_Projekt As String = String.Empty
    Dim MySQL_DB_Adressen As String = String.Empty
    Dim MySQL_DB_Arbeit As String = String.Empty
    Dim MySQL_DB_Briefe As String = String.Empty
    Dim MySQL_DB_Daten As String = String.Empty
    Dim MySQL_DB_BlgEinst As String = String.Empty
    Dim PW As String = String.Empty
    Dim Server As String = String.Empty
    Dim User As String = String.Empty
    Dim Datenpfad As String = String.Empty

    ''' <summary>
    ''' Filled by getStdrdValues. If that read throws, the assignments after the failing one do not
    ''' happen, so these keep their earlier values, which are empty on the first run.
    ''' </summary>
    Dim Ws_URL As String = ""
    Dim Ws_Firma_User As String = ""
    Dim Ws_Firma_PW As String = ""


    Public Sub ImportDo(_Server As String, _User As String, _PW As String, _MySQL_DB_Auftrag As String, _MySQL_DB_Projekt As String, _MySQL_DB_Adressen As String, _MySQL_DB_Arbeit As String,
                        _MySQL_DB_Briefe As String, _Datenpfad As String, _MySQL_DB_Daten As String, _MySQL_DB_BlgEinst As String)
        If bwImp.IsBusy OrElse bwImpDok.IsBusy Then Exit Sub

        Server = _Server
        User = _User
        PW = _PW
        MySQL_DB_Auftrag = _MySQL_DB_Auftrag
        MySQL_DB_Projekt = _MySQL_DB_Projekt
        MySQL_DB_Adressen = _MySQL_DB_Adressen
        MySQL_DB_Arbeit = _MySQL_DB_Arbeit
        MySQL_DB_Briefe = _MySQL_DB_Briefe
        MySQL_DB_Daten = _MySQL_DB_Daten
        MySQL_DB_BlgEinst = _MySQL_DB_BlgEinst
        Datenpfad = _Datenpfad

        ' Must run before the workers start, because both DoWork handlers build their service
        ' client from Ws_URL and send Ws_Firma_User and Ws_Firma_PW with every request.
        getStdrdValues()

        bwImp.WorkerSupportsCancellation = True
        bwImp.WorkerReportsProgress = True

        ' Removing before adding keeps exactly one handler per event. Without it, each ImportDo
        ' call would attach another copy and the import would run once more per call.
        ' RemoveHandler on a handler that is not attached does nothing.
        RemoveHandler bwImp.DoWork, AddressOf bwImp_DoWork
        RemoveHandler bwImp.ProgressChanged, AddressOf bwImp_ProgressChanged
        RemoveHandler bwImp.RunWorkerCompleted, AddressOf bwImp_Completed
        AddHandler bwImp.DoWork, AddressOf bwImp_DoWork
        AddHandler bwImp.ProgressChanged, AddressOf bwImp_ProgressChanged
        AddHandler bwImp.RunWorkerCompleted, AddressOf bwImp_Completed

        ' Both workers run at the same time and read the same module fields. A call while either
        ' is still busy returns at the top.
        bwImp.RunWorkerAsync()

        ' Same wiring as for bwImp, so repeated calls also leave one handler per event here.
        bwImpDok.WorkerSupportsCancellation = True
        bwImpDok.WorkerReportsProgress = True

        RemoveHandler bwImpDok.DoWork, AddressOf bwImpDok_DoWork
        RemoveHandler bwImpDok.ProgressChanged, AddressOf bwImpDok_ProgressChanged
        RemoveHandler bwImpDok.RunWorkerCompleted, AddressOf bwImpDok_Completed
        AddHandler bwImpDok.DoWork, AddressOf bwImpDok_DoWork
        AddHandler bwImpDok.ProgressChanged, AddressOf bwImpDok_ProgressChanged
        AddHandler bwImpDok.RunWorkerCompleted, AddressOf bwImpDok_Completed

        bwImpDok.RunWorkerAsync()

    End Sub


    ''' <summary>
    ''' Reads three values from Stdrdwerte in the MySQL_DB_Daten database, keyed by the feld column.
    ''' Any exception is logged, and the reads after it are skipped.
    ''' </summary>
    Private Sub getStdrdValues()
        Try

            Ws_URL = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSURL'", MySQL_DB_Daten)
            Ws_Firma_User = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSBenutzer'", MySQL_DB_Daten)
            Ws_Firma_PW = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSPasswort'", MySQL_DB_Daten)

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Document import: list the waiting document IDs, fetch each one, store it through
    ''' ImportDo_SyncDokument, and acknowledge only the documents that were stored.
    ''' </summary>
    Private Sub bwImpDok_DoWork(sender As Object, e As DoWorkEventArgs)
        Try

            ' The endpoint configuration is chosen by the binding name, and the address is
            ' overridden with Ws_URL, so an empty Ws_URL fails here and the outer Catch logs it.
            Dim dataTransfer As TransferService.ITransferService = New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)

            Dim dhrDok As New TransferService.DokumentRequest()
            Dim dhsDok As TransferService.DokumentResponse

            ' The list request carries only the company credentials; DateiNr and Daten are left
            ' empty and MitarbeiterNr is 0.
            dhrDok.DateiNr = ""
            dhrDok.Daten = ""
            dhrDok.FirmaNr = Ws_Firma_User
            dhrDok.PW = Ws_Firma_PW
            dhrDok.MitarbeiterNr = 0

            Dim AufListResponse As TransferService.Firma_DokumenteListeResponse = dataTransfer.GetDokumenteFirma(dhrDok)

            ' ErrorNr 0 marks a successful list call. Any other value only logs ErrorText, and
            ' nothing is imported in this run.
            If AufListResponse.ErrorNr = 0 Then
                ' If List is Nothing, this line throws and the outer Catch ends the run after
                ' logging. An exception from DokumentFromServerToFirma below also ends the whole
                ' loop, because that call sits outside the inner Try.
                If AufListResponse.List.Length > 0 Then

                    For Each strDokID As String In AufListResponse.List

                        ' Each ID gets a fresh request. The same object is later passed to
                        ' SetFirmaDokumentAbgeholtOK, so the acknowledgement names the same
                        ' DateiNr.
                        dhrDok = New TransferService.DokumentRequest()
                        dhrDok.DateiNr = strDokID
                        dhrDok.FirmaNr = Ws_Firma_User
                        dhrDok.PW = Ws_Firma_PW

                        dhsDok = dataTransfer.DokumentFromServerToFirma(dhrDok)

                        ' A Nothing or empty Daten payload is skipped without acknowledgement, so
                        ' the service keeps listing that ID.
                        If dhsDok.Daten IsNot Nothing Then

                            If dhsDok.Daten <> "" Then

                                Try

                                    ' Daten holds a whole DataSet as JSON, and the DokumentDatei
                                    ' table is expected in it. If that table is absent, Tables
                                    ' returns Nothing and ImportDo_SyncDokument logs the resulting
                                    ' error and returns False.
                                    Dim resultDataSet As DataSet = JsonConvert.DeserializeObject(Of DataSet)(dhsDok.Daten)

                                    ' Only a stored document is recorded and its pickup confirmed;
                                    ' any other stays waiting at the service for the next run.
                                    If ImportDo_SyncDokument(resultDataSet.Tables("DokumentDatei")) Then

                                        ' Both status records use the document ID and the
                                        ' MitarbeiterNr returned with the document.
                                        MobilStatus_Add("DokumentDateien", strDokID, dhsDok.MitarbeiterNr, "Eingelesen")
                                        MobilStatusBelege_Add("DokumentDateien", strDokID, dhsDok.MitarbeiterNr, "Mobil importiert", 0)

                                        dataTransfer.SetFirmaDokumentAbgeholtOK(dhrDok)

                                    End If

                                Catch ex As Exception
                                    ' A deserialize, status or acknowledge failure for one
                                    ' document is logged, and the loop continues with the next ID.
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                End Try

                            End If
                        End If


                    Next

                End If
            Else
                WriteErrorLog(AufListResponse.ErrorText)
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the file from the first row of dt to disk and inserts or updates its DokumentDateien
    ''' row. Returns True only when both the file write and the SQL statement succeed. Every path
    ''' through the loop body returns, so later rows are not processed, and an empty table returns
    ''' False.
    ''' </summary>
    Private Function ImportDo_SyncDokument(dt As DataTable) As Boolean

        Try

            Dim serverBeleg As String
            ' Connects to the MySQL_DB_Briefe database. The single connection object is opened and
            ' closed around each command.
            serverBeleg = "server=" + Server + ";user=" + User + ";pwd=" & PW & ";database=" & MySQL_DB_Briefe & ";"

            Dim mySql_Server_Verbindung_Beleg As New MySqlConnection(serverBeleg)

            ' Invariant culture makes DatumZeit parse the same way whatever the machine's regional
            ' settings are.
            Dim CultureDT As CultureInfo = CultureInfo.InvariantCulture

            For Each row As DataRow In dt.Rows

                Dim dt_MYSQL As New DataTable
                Dim dt_akt As DateTime

                Dim dateinr As String = ""
                Dim belegnr As String
                Dim dateiendung As String = ""
                Dim dateibez As String = ""
                Dim dateikbyte As String = ""
                Dim datenameAkt As String = ""
                Dim daten As String = ""

                ' DateiGUID is the key. If it is DBNull, dateinr stays empty and the lookup and
                ' write use an empty DateiNr.
                If Not IsDBNull(row("DateiGUID")) Then
                    dateinr = row("DateiGUID").ToString()
                End If

                ' This existence check decides below between INSERT and UPDATE.
                Dim selectString As String = "SELECT DateiNr FROM DokumentDateien WHERE DateiNr = @DateiNr"


                Using mySql_Server_Verbindung_Beleg
                    Using myCMD_Projekt = New MySqlCommand(selectString, mySql_Server_Verbindung_Beleg)

                        myCMD_Projekt.Parameters.AddWithValue("@DateiNr", dateinr)

                        Try
                            mySql_Server_Verbindung_Beleg.Open()

                            Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter(myCMD_Projekt)

                            Dim mysqlCmdB As New MySql.Data.MySqlClient.MySqlCommandBuilder(da)

                            da.Fill(dt_MYSQL)

                            da.Dispose()

                            mySql_Server_Verbindung_Beleg.Close()
                        Catch ex As Exception
                            If mySql_Server_Verbindung_Beleg.State <> ConnectionState.Closed Then mySql_Server_Verbindung_Beleg.Close()
                            WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            ' A failed lookup returns False, so the caller neither records nor
                            ' acknowledges the document.
                            Return False
                        End Try
                    End Using
                End Using

                ' The first character selects the document type: "A12345" gives Auftrag, "W…"
                ' gives WaBericht, and any other first character gives BuO_Auftrag. An empty
                ' AuftragNr makes belegnr(0) throw, and the outer Catch returns False.
                belegnr = row("AuftragNr").ToString()


                Dim belegart As String = ""

                Select Case belegnr(0).ToString()
                    Case "A"
                        belegart = "Auftrag"
                    Case "W"
                        belegart = "WaBericht"
                    Case Else
                        belegart = "BuO_Auftrag"
                End Select

                ' Drops letters only: "A12345" becomes "12345". Digits and other characters such
                ' as '-' are kept.
                Dim sb As New Text.StringBuilder()
                For Each s As Char In belegnr
                    If Not Char.IsLetter(s) Then
                        sb.Append(s)
                    End If
                Next
                belegnr = sb.ToString()


                ' The value must match dd.MM.yyyy HH:mm:ss or ParseExact throws, ending in the
                ' outer Catch with False. If it is DBNull, dt_akt keeps the default DateTime,
                ' which gives the folders Dok1\ and 01-01\.
                If Not IsDBNull(row("DatumZeit")) Then
                    dt_akt = DateTime.ParseExact(row("DatumZeit").ToString(), "dd.MM.yyyy HH:mm:ss", CultureDT)
                End If

                If Not IsDBNull(row("DateiEndung")) Then
                    dateiendung = row("DateiEndung").ToString()
                End If

                If Not IsDBNull(row("DateiBez")) Then
                    dateibez = row("DateiBez").ToString()
                End If

                If Not IsDBNull(row("DateiKByte")) Then
                    dateikbyte = row("DateiKByte").ToString()
                End If

                If Not IsDBNull(row("DateiName")) Then
                    datenameAkt = row("DateiName").ToString()
                End If

                If Not IsDBNull(row("Daten")) Then
                    daten = row("Daten").ToString()
                End If

                Using mySql_Server_Verbindung_Beleg

                    ' No existing row means INSERT; otherwise the row with this DateiNr is
                    ' overwritten.
                    If dt_MYSQL.Rows.Count = 0 Then
                        selectString = "INSERT INTO DokumentDateien (DateiNr, BelegNr, DatumZeit, DateiEndung, DateiBez, DateiKByte, DateiName, Belegart) VALUES (@DateiNr, @BelegNr, @DatumZeit, @DateiEndung, @DateiBez, @DateiKByte, @DateiName, @Belegart) "
                    Else
                        selectString = "UPDATE DokumentDateien SET DateiNr=@DateiNr, BelegNr = @BelegNr, DatumZeit = @DatumZeit, DateiEndung=@DateiEndung, DateiBez = @DateiBez, DateiKByte=@DateiKByte, DateiName=@DateiName, Belegart=@Belegart  WHERE DateiNr = @DateiNr"
                    End If


                    Using myCMD2 = New MySqlCommand(selectString, mySql_Server_Verbindung_Beleg)

                        ' Only the bare file name is kept and placed under year and month-day
                        ' folders. For example, day 05, month 03 of year Y, with a DateiName of
                        ' "x\scan.pdf", stores "DokY\03-05\scan.pdf".
                        Dim datenameOnly As String = Path.GetFileName(datenameAkt)
                        Dim FilePath As String = "Dok" + dt_akt.Year.ToString() + "\"
                        Dim dirPath As String = Format(dt_akt, "MM-dd") + "\"

                        myCMD2.Parameters.AddWithValue("@DateiNr", dateinr)
                        myCMD2.Parameters.AddWithValue("@BelegNr", belegnr)
                        myCMD2.Parameters.AddWithValue("@DatumZeit", dt_akt)
                        myCMD2.Parameters.AddWithValue("@DateiEndung", dateiendung)
                        myCMD2.Parameters.AddWithValue("@DateiBez", dateibez)
                        myCMD2.Parameters.AddWithValue("@DateiKByte", dateikbyte)
                        ' The database keeps the path relative to Datenpfad + "Dokumente\". The
                        ' file write below joins the same parts, so the row and the file point to
                        ' the same place. Datenpfad is concatenated directly, so it needs a
                        ' trailing backslash.
                        myCMD2.Parameters.AddWithValue("@DateiName", FilePath + dirPath + datenameOnly)
                        myCMD2.Parameters.AddWithValue("@Belegart", belegart)

                        Try

                            ' The file is written before the row. If the write fails, the database
                            ' is not touched and False is returned. If the SQL fails afterwards,
                            ' the written file remains, but False keeps the document listed at the
                            ' service for the next run.
                            If Base64ToFile(daten, Datenpfad + "Dokumente\" + FilePath + dirPath + datenameOnly) Then

                                mySql_Server_Verbindung_Beleg.Open()

                                ' Runs the INSERT or UPDATE; the scalar result is not used.
                                myCMD2.ExecuteScalar()

                                mySql_Server_Verbindung_Beleg.Close()

                                Return True

                            End If

                            Return False

                        Catch ex As Exception
                            If mySql_Server_Verbindung_Beleg.State <> ConnectionState.Closed Then mySql_Server_Verbindung_Beleg.Close()
                            WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            Return False
                        End Try

                    End Using

                End Using

            Next

            ' Reached only when dt has no rows.
            Return False

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates any missing folders, decodes the Base64 text and overwrites any existing file at
    ''' sFile. Invalid Base64 is logged and returns False. An empty string decodes to zero bytes and
    ''' produces an empty file with True.
    ''' </summary>
    Public Function Base64ToFile(base64string As String, sFile As String) As Boolean
        Try
            Dim dirInfo = New IO.DirectoryInfo(Path.GetDirectoryName(sFile))

            If Not dirInfo.Exists Then dirInfo.Create()

            Dim bytes As Byte() = Convert.FromBase64String(base64string)
            IO.File.WriteAllBytes(sFile, bytes)

            Return True

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' No worker calls ReportProgress, and both DoWork handlers catch their own exceptions, so
    ''' these handlers receive nothing to act on.
    ''' </summary>
    Private Sub bwImpDok_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

    End Sub


    Private Sub bwImpDok_Completed(sender As Object, e As RunWorkerCompletedEventArgs)

    End Sub

    Private Sub bwImp_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

    End Sub


    Private Sub bwImp_Completed(sender As Object, e As RunWorkerCompletedEventArgs)

    End Sub


    ''' <summary>
    ''' Order import: list the waiting order IDs, fetch each order's DataSet, sync its header and
    ''' the dependent tables, write status records, then acknowledge the order.
    ''' </summary>
    Private Sub bwImp_DoWork(sender As Object, e As DoWorkEventArgs)

        Try

            Dim dataTransfer As TransferService.ITransferService = New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)


            ' As with documents, the list request carries only the company credentials, with
            ' MitarbeiterNr 0.
            Dim dhr As New TransferService.AuftragRequest()
            Dim dhs As TransferService.AuftragResponse


            dhr.AuftragNr = ""
            dhr.Daten = ""
            dhr.FirmaNr = Ws_Firma_User
            dhr.PW = Ws_Firma_PW
            dhr.MitarbeiterNr = 0

            Dim AufListResponse As TransferService.Firma_AuftragsListeResponse = dataTransfer.GetAuftraegeFirma(dhr)

            If AufListResponse.ErrorNr = 0 Then
                If AufListResponse.List.Length > 0 Then

                    For Each strAufID As String In AufListResponse.List

                        ' This request is reused for SetFirmaAuftragAbgeholtOK, so the
                        ' acknowledgement names strAufID.
                        dhr = New TransferService.AuftragRequest
                        dhr.AuftragNr = strAufID
                        dhr.FirmaNr = Ws_Firma_User
                        dhr.PW = Ws_Firma_PW

                        dhs = dataTransfer.AuftragFromServerToFirma(dhr)

                        If dhs.Daten IsNot Nothing Then

                            If dhs.Daten <> "" Then

                                Try

                                    ' The DataSet is expected to contain the tables Auftrag,
                                    ' AuftragPos, AuftragPosMat, Arbeitszeit, Termin and
                                    ' AuftragStatusHis.
                                    Dim resultDataSet As DataSet = JsonConvert.DeserializeObject(Of DataSet)(dhs.Daten)

                                    Dim dr As DataRow

                                    ' Each Auftrag row with a non-null AuftragTyp runs the whole
                                    ' chain. The sync routines receive whole tables, not just this
                                    ' row.
                                    For Each dr In resultDataSet.Tables("Auftrag").Rows

                                        Dim AuftragTyp As String = ""
                                        Dim tableNameTyp As String = ""

                                        If Not IsDBNull(dr("AuftragTyp")) Then

                                            AuftragTyp = dr("AuftragTyp").ToString()

                                            ' Any type other than A, W or B leaves tableNameTyp
                                            ' empty, and that empty name is passed on to every
                                            ' sync routine.
                                            Select Case AuftragTyp
                                                Case "A"
                                                    tableNameTyp = "Auftrag"
                                                Case "W"
                                                    tableNameTyp = "WaBericht"
                                                Case "B"
                                                    tableNameTyp = "BuO_Auftrag"
                                            End Select


                                            ' The dependent tables, status records and
                                            ' acknowledgement follow only when the header sync
                                            ' returns True.
                                            If (ImportDo_SyncAuftrag(resultDataSet.Tables("Auftrag"), dhs.MitarbeiterNr, tableNameTyp)) Then


                                                ' For Auftrag and WaBericht, positions are imported
                                                ' only when ImportDo_SyncAuftragTitel returns a
                                                ' positive number, which is then passed to
                                                ' ImportDo_SyncAuftragPos. BuO_Auftrag imports
                                                ' positions and materials with 0 and has no title
                                                ' step.
                                                If tableNameTyp <> "BuO_Auftrag" Then

                                                    Dim MaxNr As Integer = ImportDo_SyncAuftragTitel(resultDataSet.Tables("AuftragPos"), tableNameTyp)

                                                    If MaxNr > 0 Then
                                                        ImportDo_SyncAuftragPos(resultDataSet.Tables("AuftragPos"), MaxNr, tableNameTyp)
                                                    End If

                                                Else
                                                    ImportDo_SyncAuftragPos(resultDataSet.Tables("AuftragPos"), 0, tableNameTyp)
                                                    ImportDo_SyncAuftragPosMat(resultDataSet.Tables("AuftragPosMat"), 0, tableNameTyp)
                                                End If

                                                ' The results of these calls are ignored, so a False
                                                ' from any of them does not stop the status writes
                                                ' or the acknowledgement.
                                                ImportDo_SyncArbeitszeit(resultDataSet.Tables("Arbeitszeit"), tableNameTyp)
                                                ImportDo_AddAuftragToMobil(resultDataSet.Tables("Auftrag"), tableNameTyp)
                                                ImportDo_SyncTermin(resultDataSet.Tables("Termin"), tableNameTyp)

                                                If tableNameTyp <> "BuO_Auftrag" Then
                                                    ImportDo_SyncStatusHis(resultDataSet.Tables("AuftragStatusHis"), tableNameTyp)
                                                Else
                                                    ImportDo_SyncStatusHis_BuO(resultDataSet.Tables("AuftragStatusHis"))
                                                End If

                                                Dim AuftragNr As String = strAufID

                                                ' "A12345" becomes 12345. If TryParse fails,
                                                ' projNrInt stays 0, and the status and summary
                                                ' calls below then use 0.
                                                Dim sb As New Text.StringBuilder()
                                                For Each s As Char In AuftragNr
                                                    If Not Char.IsLetter(s) Then
                                                        sb.Append(s)
                                                    End If
                                                Next
                                                AuftragNr = sb.ToString()

                                                Dim projNrInt As Long
                                                Long.TryParse(AuftragNr, projNrInt)

                                                BuO_Auftrag_Sum(projNrInt)


                                                MobilStatus_Add(tableNameTyp, projNrInt, dhs.MitarbeiterNr, "Eingelesen")
                                                MobilStatusBelege_Add(tableNameTyp, projNrInt, dhs.MitarbeiterNr, "Mobil importiert", 0)

                                                WriteAuftragStatusGesendet(projNrInt, tableNameTyp, "Mobil importiert")

                                                ' The acknowledgement comes last. An exception in
                                                ' any earlier step jumps to the Catch below, so the
                                                ' order is not acknowledged and stays listed.
                                                dataTransfer.SetFirmaAuftragAbgeholtOK(dhr)

                                            End If
                                        End If

                                    Next

                                Catch ex As Exception
                                    ' Logs the error and continues with the next order ID; the
                                    ' remaining Auftrag rows of this DataSet are skipped.
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                End Try


                            End If
                        End If


                    Next

                End If
            Else
                WriteErrorLog(AufListResponse.ErrorText)
            End If


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Makes sure MobilBelegSum has a row for the order number and type. Returns True right after
    ''' the first INSERT, and False on any error. When every row already exists or the table is
    ''' empty, the loop ends and the function returns the Boolean default, False.
    ''' </summary>
    Private Function ImportDo_AddAuftragToMobil(ByVal dtAuftrag As DataTable, ByVal SQL_TableName As String) As Boolean

        Try

            Dim servertext As String = "server=" + Server + ";user=" + User + ";pwd=" & PW & ";database=" + MySQL_DB_Projekt + ";"

            Dim mySql_Server_Verbindung_Projekt As New MySqlConnection(servertext)

            For Each row As DataRow In dtAuftrag.Rows

                ' Letters are removed, so "W00815" is looked up and stored as "00815". The string
                ' value, not the parsed integer, is used in both queries.
                Dim belegnr As String = row("AuftragNr").ToString


                Dim sb As New Text.StringBuilder()
                For Each s As Char In belegnr
                    If Not Char.IsLetter(s) Then
                        sb.Append(s)
                    End If
                Next
                belegnr = sb.ToString()

                Dim belegNrInt As Integer = 0

                Integer.TryParse(belegnr, belegNrInt)

                Dim selectString As String = "SELECT * FROM MobilBelegSum WHERE Nr = @Nr AND Belegart = @Belegart"

                'Prüfen, ob Auftrag bereits vorhanden ist.
                Dim dt_MySQL4 As New DataTable



                ' The connection is opened and closed around each command rather than held open
                ' across the loop.
                Using myCMD2 = New MySqlCommand(selectString, mySql_Server_Verbindung_Projekt)

                    myCMD2.Parameters.AddWithValue("@Nr", belegnr)
                    myCMD2.Parameters.AddWithValue("@Belegart", SQL_TableName)

                    Try
                        mySql_Server_Verbindung_Projekt.Open()

                        Dim da As New MySql.Data.MySqlClient.MySqlDataAdapter(myCMD2)

                        da.Fill(dt_MySQL4)

                        da.Dispose()

                        mySql_Server_Verbindung_Projekt.Close()
                    Catch ex As Exception
                        If mySql_Server_Verbindung_Projekt.State <> ConnectionState.Closed Then mySql_Server_Verbindung_Projekt.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return False
                    End Try
                End Using

                ' Inserts only when no row with this Nr and Belegart exists, so repeated imports
                ' do not create duplicates.
                If dt_MySQL4.Rows.Count = 0 Then

                    selectString = "INSERT INTO MobilBelegSum (Nr, Belegart) VALUES (@Nr, @Belegart) "

                    Using myCMD3 = New MySqlCommand(selectString, mySql_Server_Verbindung_Projekt)

                        myCMD3.Parameters.AddWithValue("@Nr", belegnr)
                        myCMD3.Parameters.AddWithValue("@Belegart", SQL_TableName)

                        Try

                            mySql_Server_Verbindung_Projekt.Open()
                            myCMD3.ExecuteScalar()
                            mySql_Server_Verbindung_Projekt.Close()

                            ' Returns at once, so any further Auftrag rows are not checked.
                            Return True

                        Catch ex As Exception
                            If mySql_Server_Verbindung_Projekt.State <> ConnectionState.Closed Then mySql_Server_Verbindung_Projekt.Close()
                            WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            Return False
                        End Try
                    End Using

                End If


            Next

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

End Module
