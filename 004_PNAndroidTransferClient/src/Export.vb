Imports System.Text.RegularExpressions
Imports System.IO
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports PN_AndroidTransferClient.TransferService


''' <summary>
''' Keeps the settings of one export run in module-level fields. ExportDo fills them on the caller's
''' thread and the background worker reads them. Every database method builds its MySQL connection
''' string from Server, User, PW, Port and one catalog name. Pending spool rows are turned into JSON
''' or XML payloads and posted to the transfer web service. When the service accepts a payload, the
''' spool row is stamped as sent through MobilSpool_ID.
''' </summary>
Module Export

    ''' <summary>
    ''' Root folder for stored files. Paths are built by plain concatenation such as DatenPfad &amp;
    ''' "Dokumente\", so the value must end with a path separator.
    ''' </summary>
    Dim DatenPfad As String = String.Empty
    ''' <summary>
    ''' Folder for the JSON copy of each payload, returned by getTempDirectory. The document exports
    ''' append "\Name_...", while WS_Stammdaten_Upload appends the name with no separator.
    ''' </summary>
    Dim TempPfad As String = String.Empty
    Dim HandwerkPfad As String = String.Empty

    ''' <summary>
    ''' One worker shared by all calls. ExportDo refuses to start while it is busy, which also stops
    ''' the module fields below from being overwritten during a run.
    ''' </summary>
    Dim bw As New BackgroundWorker
    ''' <summary>
    ''' Pending spool rows of the current run. GetMobilSpool fills this table and bw_DoWork walks
    ''' it.
    ''' </summary>
    Dim dtSpool As New DataTable
    ''' <summary>
    ''' ID of the spool row being processed. bw_DoWork sets it before dispatching each row, and
    ''' MobilStatus_SetGesendetDate stamps whichever ID is stored here. It must therefore be set
    ''' before any export or upload method runs.
    ''' </summary>
    Dim MobilSpool_ID As Integer = 0

    ''' <summary>
    ''' Placeholder definitions loaded from the EinfVar XML file. GetTextVarContent reads its
    ''' EinfVarFormat table, and the order exports check Tables(0) for rows before substituting.
    ''' </summary>
    Dim ds_EinfVar As New DataSet
    Dim EinfVar_XML As String
    ''' <summary>
    ''' Pieces joined into a "server=...;user=...;pwd=...;database=...;port=..." string by every
    ''' database method; only the database name changes between methods.
    ''' </summary>
    Dim Server As String = String.Empty
    Dim User As String = String.Empty
    Dim PW As String = String.Empty
    Dim Port As String = String.Empty

    ''' <summary>
    ''' Catalog names per area. Auftrag also holds the WaBericht and BuO_Auftrag tables read and
    ''' updated here. Adressen holds customers, objects, staff, clerks, calendar entries and master
    ''' data; Arbeit holds work reports; Briefe holds document files. Projekt holds the spool,
    ''' status and settings tables, and Daten holds Stdrdwerte. The remaining catalogs are used only
    ''' for the document history.
    ''' </summary>
    Dim MySQL_DB_Auftrag As String = String.Empty
    Dim MySQL_DB_Projekt As String = String.Empty
    Dim MySQL_DB_Adressen As String = String.Empty
    Dim MySQL_DB_Arbeit As String = String.Empty
    Dim MySQL_DB_Briefe As String = String.Empty
    Dim MySQL_DB_Angebot As String = String.Empty
    Dim MySQL_DB_Rechnung As String = String.Empty
    Dim MySQL_DB_Lieferschein As String = String.Empty
    Dim MySQL_DB_Gutschrift As String = String.Empty
    Dim MySQL_DB_Bestellung As String = String.Empty
    Dim MySQL_DB_WaBericht As String = String.Empty
    Dim MySQL_DB_Daten As String = String.Empty


    ''' <summary>
    ''' Service endpoint address plus the company number and password sent in every request.
    ''' getStdrdValues reads them from Stdrdwerte at the start of each run.
    ''' </summary>
    Dim Ws_URL As String = String.Empty
    Dim Ws_Firma_User As String = String.Empty
    Dim Ws_Firma_PW As String = String.Empty

    ''' <summary>
    ''' Which document types KdnObj_FillHis searches for customer history. Each flag is True only
    ''' when its Stdrdwerte value parses as the text "True" in any case.
    ''' </summary>
    Dim BelegHis_Auftrag As Boolean
    Dim BelegHis_Rechnung As Boolean
    Dim BelegHis_Angebot As Boolean
    Dim BelegHis_Lieferschein As Boolean
    Dim BelegHis_Gutschrift As Boolean
    Dim BelegHis_WaBericht As Boolean

    ''' <summary>
    ''' Look-back window in days for the history. Only documents dated after the current moment
    ''' minus lTage are included, so 0 or an unparsable setting admits only documents dated after
    ''' now.
    ''' </summary>
    Dim lTage As Integer
    ''' <summary>
    ''' Together with bProjekt, selects the ProjektID range in the history filter; with both False
    ''' no history is built.
    ''' </summary>
    Dim bTaglohn As Boolean
    Dim bProjekt As Boolean

    ''' <summary>
    ''' History table shared across orders. GetMobilSpool recreates it each run, and KdnObj_FillHis
    ''' refills it per order and hands out a copy.
    ''' </summary>
    Dim dt_His As DataTable

    ''' <summary>
    ''' Entry point. It stores all connection and path settings in the module fields, reloads the
    ''' web-service settings and starts bw_DoWork on a background thread, then returns immediately.
    ''' A call made while a previous run is still working is dropped, not queued.
    ''' </summary>
    Sub ExportDo(ByVal _MySQL_DB_Auftrag As String, ByVal _MySQL_DB_Projekt As String, ByVal _MySQL_DB_Adressen As String, ByVal _MySQL_DB_Arbeit As String, ByVal _MySQL_DB_Briefe As String, ByVal _MySQL_DB_Angebot As String, ByVal _MySQL_DB_Rechnung As String, ByVal _MySQL_DB_Lieferschein As String, ByVal _MySQL_DB_Gutschrift As String, ByVal _MySQL_DB_Bestellung As String, ByVal _MySQL_DB_WaBericht As String, ByVal _Port As String, ByVal _PW As String, ByVal _User As String, ByVal _Server As String, ByVal _DatenPfad As String, ByVal _EinfVar_XML As String, ByVal _MySQL_DB_Daten As String, ByVal _HandwerkPfad As String, ByVal _TempPfad As String)

        ' The check comes before any field is written, so a running export keeps its settings.
        If bw.IsBusy Then Exit Sub

        MySQL_DB_Auftrag = _MySQL_DB_Auftrag
        MySQL_DB_Projekt = _MySQL_DB_Projekt
        MySQL_DB_Adressen = _MySQL_DB_Adressen
        MySQL_DB_Arbeit = _MySQL_DB_Arbeit
        MySQL_DB_Briefe = _MySQL_DB_Briefe
        MySQL_DB_Angebot = _MySQL_DB_Angebot
        MySQL_DB_Rechnung = _MySQL_DB_Rechnung
        MySQL_DB_Lieferschein = _MySQL_DB_Lieferschein
        MySQL_DB_Gutschrift = _MySQL_DB_Gutschrift
        MySQL_DB_Bestellung = _MySQL_DB_Bestellung
        MySQL_DB_WaBericht = _MySQL_DB_WaBericht
        MySQL_DB_Daten = _MySQL_DB_Daten

        Port = _Port
        PW = _PW
        User = _User
        Server = _Server
        DatenPfad = _DatenPfad
        EinfVar_XML = _EinfVar_XML
        HandwerkPfad = _HandwerkPfad
        TempPfad = _TempPfad

        ' Settings are read synchronously on the calling thread, so a slow Daten database delays
        ' the caller before the worker starts.
        getStdrdValues()

        bw.WorkerSupportsCancellation = True
        bw.WorkerReportsProgress = True
        ' Handlers are removed before being added because the worker instance is shared across
        ' calls. RemoveHandler on a handler that is not attached does nothing, so each event ends
        ' up with exactly one handler however often ExportDo runs.
        RemoveHandler bw.DoWork, AddressOf bw_DoWork
        RemoveHandler bw.ProgressChanged, AddressOf bw_ProgressChanged
        RemoveHandler bw.RunWorkerCompleted, AddressOf bw_Completed
        AddHandler bw.DoWork, AddressOf bw_DoWork
        AddHandler bw.ProgressChanged, AddressOf bw_ProgressChanged
        AddHandler bw.RunWorkerCompleted, AddressOf bw_Completed
        ' RunWorkerAsync returns at once; the outcome shows only in the database tables, the temp
        ' files and the error log.
        bw.RunWorkerAsync()

    End Sub
    ''' <summary>
    ''' Reads each setting with its own GetValueFromTable query on Stdrdwerte, matching the feld
    ''' column. A missing row or a failed query yields "", which leaves the strings empty and the
    ''' flags False.
    ''' </summary>
    Private Sub getStdrdValues()

        Try
            Ws_URL = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSURL'", MySQL_DB_Daten)
            Ws_Firma_User = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSBenutzer'", MySQL_DB_Daten)
            Ws_Firma_PW = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSPasswort'", MySQL_DB_Daten)

            ' Boolean.TryParse accepts only "True" or "False" text, so a stored "-1" or "1" sets
            ' the flag to False. The Taglohn and Projekt settings below work the other way: only
            ' the exact text "-1" counts as True.
            Boolean.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Auftrag'", MySQL_DB_Daten), BelegHis_Auftrag)
            Boolean.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Rechnung'", MySQL_DB_Daten), BelegHis_Rechnung)
            Boolean.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Angebot'", MySQL_DB_Daten), BelegHis_Angebot)
            Boolean.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Lieferschein'", MySQL_DB_Daten), BelegHis_Lieferschein)
            Boolean.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Gutschrift'", MySQL_DB_Daten), BelegHis_Gutschrift)
            Boolean.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_WaBericht'", MySQL_DB_Daten), BelegHis_WaBericht)
            ' TryParse gives 0 when the value is missing or not a whole number, which makes the
            ' history window end at the current moment.
            Long.TryParse(GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Tage'", MySQL_DB_Daten), lTage)

            If GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Taglohn'", MySQL_DB_Daten) = "-1" Then
                bTaglohn = True
            Else
                bTaglohn = False
            End If

            If GetValueFromTable("Stdrdwerte", "Wert", "feld = 'BelegHis_Projekt'", MySQL_DB_Daten) = "-1" Then
                bProjekt = True
            Else
                bProjekt = False
            End If


        Catch ex As Exception
            ' An exception stops reading at that setting, so the fields after it keep the values
            ' from the previous run or their defaults.
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Loads the unsent spool rows into dtSpool, reloads the placeholder definitions from the XML
    ''' file and recreates dt_His. bw_DoWork calls it once at the start of every run.
    ''' </summary>
    Private Sub GetMobilSpool()

        Try
            Dim sSQL As String
            ' The spool table lives in the Projekt catalog, like the status tables written later.
            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Projekt & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim cmd As MySqlCommand
            Dim da As MySqlDataAdapter

            Using ConnSpool

                ' Cleared before filling so rows from the last run do not repeat. When the query
                ' fails the table stays empty and this run sends nothing.
                dtSpool.Clear()

                ' A row counts as pending while Gesendet is empty or NULL.
                ' MobilStatus_SetGesendetDate fills Gesendet, which takes the row out of this
                ' selection.
                sSQL = "SELECT * FROM MobilSpool WHERE (Gesendet = '' OR Gesendet IS NULL) AND MobilApp = 'Android'"

                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dtSpool)
                    da.Dispose()
                    ConnSpool.Close()
                Catch ex As Exception
                    ' The connection is closed in the catch so a failed Fill does not leave it
                    ' open until the Using block disposes it.
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try


                ' When the XML file is missing, the method leaves before dt_His is recreated. The
                ' history table of the previous run, or none on the first run, then stays in
                ' place.
                Dim fiEinfVar As New FileInfo(EinfVar_XML)
                If fiEinfVar.Exists Then
                    ' Clear empties the rows of the existing tables before ReadXml loads the file
                    ' again, so repeated runs do not accumulate placeholder rows.
                    ds_EinfVar.Clear()
                    ds_EinfVar.ReadXml(EinfVar_XML)
                Else
                    WriteErrorLog("EinfVar-XML Datei nicht gefunden")
                    Exit Sub
                End If


                ' Columns mirror the rows KdnObj_FillHis builds. KdnNr is typed String to match
                ' the Auftrag.KdnNr column it is later related to, and Datum is DateTime so the
                ' document date keeps its type.
                dt_His = New DataTable

                dt_His.Columns.Add("HisID")
                ' The auto-increment settings give each added row a consecutive HisID starting at
                ' 1.
                dt_His.Columns("HisID").AutoIncrement = True
                dt_His.Columns("HisID").AutoIncrementSeed = 1
                dt_His.Columns.Add("AuftragNr")
                dt_His.Columns.Add("BelegartNr")
                dt_His.Columns.Add("KdnNr", System.Type.GetType("System.String"))
                dt_His.Columns.Add("Objekt")
                dt_His.Columns.Add("Datum", System.Type.GetType("System.DateTime"))
                dt_His.Columns.Add("MitarbNr")
                dt_His.Columns.Add("MitarbMatchcode")
                dt_His.Columns.Add("Postexte")
                dt_His.Columns.Add("AuftragText")
                dt_His.Columns.Add("Notiz")

            End Using

            Exit Sub
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. It loads the pending spool rows and dispatches each one by its
    ''' Belegart text. The four document types Auftrag, WaBericht, BuO_Auftrag and Dokument write
    ''' two status rows only when their export returns True. The six master-data and settings types
    ''' ignore the upload result, and a row with any other Belegart is left untouched and stays
    ''' pending.
    ''' </summary>
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try

            ' Errors inside GetMobilSpool are logged there, so the loop below simply sees whatever
            ' rows were loaded, possibly none.
            GetMobilSpool()

            Dim Belegart As String = ""
            Dim Nr As String = ""
            Dim MitarbNr As Integer


            ' Rows are processed one after another in table order. An exception that escapes a
            ' handler ends the whole pass in the catch below, and the remaining rows stay pending
            ' for the next run.
            For Each row As DataRow In dtSpool.Rows
                Belegart = row("Belegart").ToString()
                Nr = row("BelegNr").ToString()
                ' TryParse sets MitarbNr to 0 when the column is empty or not numeric, so 0
                ' reaches the status tables rather than the previous row's number.
                Integer.TryParse(row("MitarbNr").ToString(), MitarbNr)
                ' Must happen before any export or upload call, because each success path stamps
                ' the spool row stored here.
                Integer.TryParse(row("ID").ToString(), MobilSpool_ID)
                ' Every branch compares the same Belegart text, so at most one of them fires per
                ' row.
                If Belegart = "Auftrag" Then
                    If CreateJsonFile_Auftrag(Nr) = True Then
                        MobilStatus_Add(Belegart, Nr, MitarbNr, "Gesendet")
                        ' Runs only after the export returned True, that is after the service
                        ' accepted the data and the spool row was stamped. ProjektID is always 0
                        ' from here.
                        MobilStatusBelege_Add(Belegart, Nr, MitarbNr, "Mobil gesendet", 0)
                    End If
                End If

                If Belegart = "WaBericht" Then
                    If CreateJsonFile_WaAuftrag(Nr) = True Then
                        MobilStatus_Add(Belegart, Nr, MitarbNr, "Gesendet")
                        MobilStatusBelege_Add(Belegart, Nr, MitarbNr, "Mobil gesendet", 0)
                    End If
                End If

                If Belegart = "BuO_Auftrag" Then
                    If CreateJsonFile_BuoAuftrag(Nr) = True Then
                        MobilStatus_Add(Belegart, Nr, MitarbNr, "Gesendet")
                        MobilStatusBelege_Add(Belegart, Nr, MitarbNr, "Mobil gesendet", 0)
                    End If
                End If

                If Belegart = "Dokument" Then
                    If CreateJsonFile_Dokumente(Nr) = True Then
                        MobilStatus_Add(Belegart, Nr, MitarbNr, "Gesendet")
                        MobilStatusBelege_Add(Belegart, Nr, MitarbNr, "Mobil gesendet", 0)
                    End If
                End If

                If Belegart = "StatusAbarbeitung" Then
                    WS_Upload_Status()
                End If

                If Belegart = "MitarbMobilAndroid" Then
                    WS_Upload_MitarbMobilAndroid()
                End If
                If Belegart = "MobAndroidEinst" Then
                    WS_Upload_MobAndroidEinst()
                End If

                ' Mitarb rows carry their own SQL filter and employee list. In
                ' WS_Stammdaten_Upload the list decides whether the data goes to all employees.
                If Belegart = "Mitarb" Then
                    Dim TabFilter As String = row("TabFilter").ToString
                    Dim MitarbListe As String = row("MitarbListe").ToString
                    WS_Stammdaten_Upload(Belegart, TabFilter, MitarbListe)
                End If
                If Belegart = "Lohnart" Then
                    WS_Stammdaten_Upload(Belegart, "", "")
                End If
                If Belegart = "ME" Then
                    WS_Stammdaten_Upload(Belegart, "", "")
                End If
            Next

            Exit Sub
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Sends one master-data table from the Adressen catalog to the service as indented JSON. It
    ''' returns False when the query, serialization or service call throws inside the inner block;
    ''' other paths end without assigning a result.
    ''' </summary>
    Private Function WS_Stammdaten_Upload(ByVal Table As String, ByVal Filter As String, ByVal MitarbList As String)

        Try
            Dim sSQL As String
            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Adressen & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim cmd As MySqlCommand
            Dim da As MySqlDataAdapter

            Dim dt_Table As New DataTable
            Dim ds_JSON As New DataSet

            Using ConnSpool

                ' Spool names map to table names: "Lohnart" reads Lohnarten, "ME" reads zME, and
                ' "Mitarb" is used as is. The mapped name also becomes the DataTable name, the
                ' file prefix and the Tabelle sent to the service.
                If Table = "Lohnart" Then Table = "Lohnarten"
                If Table = "ME" Then Table = "zME"

                ' Filter is the spool row's TabFilter text and is appended unchanged as the WHERE
                ' clause. An empty filter reads the whole table.
                sSQL = "SELECT * FROM " & Table
                If Filter <> "" Then
                    sSQL = sSQL & " WHERE " & Filter
                End If


                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt_Table)
                    da.Dispose()
                    ConnSpool.Close()
                    dt_Table.TableName = Table
                    ds_JSON.Tables.Add(dt_Table)
                    ' Serializing the DataSet rather than the table puts the rows under the table
                    ' name, e.g. {"zME":[{...},{...}]}.
                    Dim dataString As String = JsonConvert.SerializeObject(ds_JSON, Formatting.Indented)
                    ' The time parts are not zero-padded, so 14:05:09 yields "_14_5_9.json". Two
                    ' uploads of the same table within one second share one file name.
                    Dim myPath As String = getTempDirectory() & Table & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                    ' WriteAllText on the same path replaces what AppendAllText wrote. The file
                    ' therefore ends up holding the compact JSON, while the indented text in
                    ' dataString is what is sent.
                    File.AppendAllText(myPath, dataString)
                    File.WriteAllText(myPath, JsonConvert.SerializeObject(ds_JSON))


                    ' A new client is created per call, using the endpoint configuration
                    ' "BasicHttpBinding_ITransferService" with the address from Stdrdwerte. It is
                    ' closed through ICommunicationObject right after its single request.
                    Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
                    Dim StammReq As New StammRequest

                    StammReq.FirmaPW = Ws_Firma_PW
                    StammReq.FirmaNr = Ws_Firma_User
                    StammReq.Daten = dataString
                    StammReq.Tabelle = Table
                    StammReq.MitarbeiterNr = MitarbList
                    StammReq.Filter = Filter
                    ' An empty employee list sends the data to all employees. Lohnart and ME rows
                    ' always pass "", so they always go to everyone.
                    If MitarbList = "" Then
                        StammReq.AlleMitarbeiter = True
                    Else
                        StammReq.AlleMitarbeiter = False
                    End If

                    Dim StammResp As New StammResponse
                    StammResp = ITS.StammFromFirmaToServer(StammReq)
                    CType(ITS, ServiceModel.ICommunicationObject).Close()

                    ' Any ErrorNr other than 99 is taken as success and stamps the spool row. With
                    ' 99 only ErrorText is logged and the row stays pending, so the next run sends
                    ' it again.
                    If StammResp.ErrorNr <> 99 Then
                        MobilStatus_SetGesendetDate()
                    Else
                        WriteErrorLog(StammResp.ErrorText)
                    End If


                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

            End Using


            Exit Function
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Sends the whole MitarbMobilAndroid table as DataTable XML with Tabelle "Mitarbeiter", each
    ''' row extended by the employee's name. A failure while reading or building the XML returns
    ''' False before the service is contacted.
    ''' </summary>
    Private Function WS_Upload_MitarbMobilAndroid() As Boolean

        Try
            Dim sSQL As String
            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Adressen & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim cmd As MySqlCommand
            Dim da As MySqlDataAdapter

            Dim dt_MitarbMob As New DataTable
            Dim xmlString As String
            Using ConnSpool

                sSQL = "SELECT * FROM MitarbMobilAndroid"

                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt_MitarbMob)
                    da.Dispose()
                    ConnSpool.Close()
                    ' WriteXml needs a table name, so it is set before serialization; it also
                    ' becomes the element name of every row in the XML.
                    dt_MitarbMob.TableName = "MitarbMobilAndroid"
                    dt_MitarbMob.Columns.Add("MitarbeiterName")
                    Dim MitarbNr As Long
                    For Each row As DataRow In dt_MitarbMob.Rows
                        ' A NULL employee number becomes 0, and so does unparsable text because
                        ' TryParse then sets 0. The name lookup below then runs with Nr = 0.
                        If Not IsDBNull(row.Item("MitArbNr")) Then Long.TryParse(row.Item("MitArbNr").ToString, MitarbNr) Else MitarbNr = 0
                        row.BeginEdit()
                        ' One extra query per row, each opening its own connection inside
                        ' GetValueFromTable.
                        row("MitarbeiterName") = GetValueFromTable("Mitarb", "Name1", "Nr = " & MitarbNr, MySQL_DB_Adressen)
                        row.EndEdit()
                    Next
                    Dim strWrite As New StringWriter()
                    dt_MitarbMob.WriteXml(strWrite)

                    xmlString = strWrite.ToString()

                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

            End Using

            ' The service is contacted only after the Using block has disposed the database
            ' connection.
            Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
            Dim EinstReq As New EinstRequest
            ' Daten carries the DataTable XML text here, not JSON.
            EinstReq.Daten = xmlString
            EinstReq.FirmaNr = Ws_Firma_User
            EinstReq.FirmaPW = Ws_Firma_PW
            EinstReq.Tabelle = "Mitarbeiter"
            Dim EinstResp As New EinstResponse
            EinstResp = ITS.SetEinstData(EinstReq)
            CType(ITS, ServiceModel.ICommunicationObject).Close()

            If EinstResp.ErrorNr <> 99 Then
                MobilStatus_SetGesendetDate()
            Else
                WriteErrorLog(EinstResp.ErrorText)
            End If

            Exit Function
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Sends the settings table from the Projekt catalog with Tabelle "Einst". Rows that name a
    ''' file have their Wert replaced by the file's content in Base64.
    ''' </summary>
    Private Function WS_Upload_MobAndroidEinst() As Boolean

        Try
            Dim sSQL As String
            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Projekt & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim cmd As MySqlCommand
            Dim da As MySqlDataAdapter

            Dim dt_MobAndroidEinst As New DataTable
            Dim xmlString As String
            Using ConnSpool

                sSQL = "SELECT * FROM mobAndroidEinst"

                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt_MobAndroidEinst)
                    da.Dispose()
                    ConnSpool.Close()

                    ' Files are embedded only when the AndroidEinst folder exists; without it
                    ' every row goes out with Wert unchanged.
                    Dim DocPfad As String = DatenPfad & "Dokumente\AndroidEinst"
                    Dim dirDokumente As New IO.DirectoryInfo(DocPfad)
                    If dirDokumente.Exists Then
                        For Each row As DataRow In dt_MobAndroidEinst.Rows
                            If Not IsDBNull(row.Item("DateiType")) Then
                                If Not IsDBNull(row.Item("Wert")) Then
                                    ' A row counts as a file reference when DateiType is non-empty
                                    ' and Wert is not NULL. Wert is then read as a path under
                                    ' DatenPfad & "Dokumente\". A file that cannot be read throws
                                    ' into the catch, so nothing is uploaded in that run.
                                    If row.Item("DateiType").ToString <> "" Then
                                        row.BeginEdit()
                                        ' Base64 grows the data by a third, so a 3,000-byte file
                                        ' becomes a 4,000-character value, all held in memory
                                        ' inside the XML string.
                                        row("Wert") = ConvertFileToBase64(DatenPfad & "Dokumente\" & row.Item("Wert").ToString)
                                        row.EndEdit()
                                    End If
                                End If
                            End If
                        Next
                    End If

                    dt_MobAndroidEinst.TableName = "mobAndroidEinst"
                    Dim strWrite As New StringWriter()
                    dt_MobAndroidEinst.WriteXml(strWrite)

                    xmlString = strWrite.ToString()

                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

            End Using


            Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
            Dim EinstReq As New EinstRequest
            EinstReq.Daten = xmlString
            EinstReq.FirmaNr = Ws_Firma_User
            EinstReq.FirmaPW = Ws_Firma_PW
            EinstReq.Tabelle = "Einst"
            Dim EinstResp As New EinstResponse
            EinstResp = ITS.SetEinstData(EinstReq)
            CType(ITS, ServiceModel.ICommunicationObject).Close()

            If EinstResp.ErrorNr <> 99 Then
                MobilStatus_SetGesendetDate()
            Else
                WriteErrorLog(EinstResp.ErrorText)
            End If

            Exit Function
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Reads StatusAbarbeitung, StatusAbarbeitungU and StatusAbarbeitungFolge from the Projekt
    ''' catalog, serializes each to its own XML string and sends all three in one StatusRequest. If
    ''' any read fails the method returns False and nothing is sent, so the three tables always
    ''' travel together.
    ''' </summary>
    Private Function WS_Upload_Status() As Boolean

        Try
            Dim sSQL As String
            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Projekt & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim cmd As MySqlCommand
            Dim da As MySqlDataAdapter

            Dim dt_status As New DataTable
            Dim dt_statusU As New DataTable
            Dim dt_statusFolge As New DataTable
            Dim statusString As String
            Dim statusUString As String
            Dim statusFolgeString As String
            Using ConnSpool

                sSQL = "SELECT * FROM StatusAbarbeitung"


                ' The same connection object is opened and closed once per table. Each command is
                ' disposed in its Finally before the next one is created.
                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt_status)
                    da.Dispose()
                    ConnSpool.Close()
                    dt_status.TableName = "StatusAbarbeitung"

                    Dim strWrite As New StringWriter()
                    dt_status.WriteXml(strWrite)

                    statusString = strWrite.ToString()

                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

                sSQL = "SELECT * FROM StatusAbarbeitungU"


                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt_statusU)
                    da.Dispose()
                    ConnSpool.Close()
                    dt_statusU.TableName = "StatusAbarbeitungU"

                    Dim strWrite As New StringWriter()
                    dt_statusU.WriteXml(strWrite)

                    statusUString = strWrite.ToString()

                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

                sSQL = "SELECT * FROM StatusAbarbeitungFolge"


                cmd = New MySqlCommand(sSQL, ConnSpool)

                Try
                    ConnSpool.Open()
                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt_statusFolge)
                    da.Dispose()
                    ConnSpool.Close()
                    dt_statusFolge.TableName = "StatusAbarbeitungFolge"

                    Dim strWrite As New StringWriter()
                    dt_statusFolge.WriteXml(strWrite)

                    statusFolgeString = strWrite.ToString()

                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

            End Using


            Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
            Dim statusReq As New StatusRequest
            statusReq.FirmaPW = Ws_Firma_PW
            statusReq.FirmaNr = Ws_Firma_User
            statusReq.Status = statusString
            statusReq.StatusU = statusUString
            statusReq.StatusFolge = statusFolgeString
            Dim statusResp As New StatusResponse
            ' As with the other uploads, an ErrorNr of 99 leaves the spool row pending for another
            ' attempt.
            statusResp = ITS.StatusFromFirmaToServer(statusReq)
            CType(ITS, ServiceModel.ICommunicationObject).Close()

            If statusResp.ErrorNr <> 99 Then
                MobilStatus_SetGesendetDate()
            Else
                WriteErrorLog(statusResp.ErrorText)
            End If
            Exit Function
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Appends one log row to Mobilstatus with the current time. It returns True when the insert
    ''' ran, and False with a log entry otherwise.
    ''' </summary>
    Private Function MobilStatus_Add(ByVal Belegart As String, ByVal Nr As String, ByVal MitNr As Long, ByVal Status As String) As Boolean

        Try

            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Projekt & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim sSQL As String = "INSERT INTO Mobilstatus (Tabelle, KeyID, Datum, MitArbNr, Status) VALUES (@Tabelle, @KeyID, @Datum, @MitArbNr, @Status) "

            Using cmd As New MySqlCommand(sSQL, ConnSpool)

                cmd.Parameters.AddWithValue("@Tabelle", Belegart)
                cmd.Parameters.AddWithValue("@KeyID", Nr)
                cmd.Parameters.AddWithValue("@Datum", Now)
                cmd.Parameters.AddWithValue("@MitArbNr", MitNr)
                cmd.Parameters.AddWithValue("@Status", Status)

                Try
                    ConnSpool.Open()
                    ' ExecuteScalar runs the INSERT; its return value is not used.
                    cmd.ExecuteScalar()
                    ConnSpool.Close()
                    Return True
                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                End Try

            End Using

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same pattern for the per-document status table, which also records a ProjektID.
    ''' </summary>
    Private Function MobilStatusBelege_Add(ByVal Belegart As String, ByVal Nr As String, ByVal MitNr As Long, ByVal Status As String, ByVal ProjektID As Long) As Boolean

        Try

            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Projekt & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim sSQL As String = "INSERT INTO MobilStatusBelege (Belegart, BelegNr, Status, ProjektID, DatumZeit, MitarbeiterNr) VALUES (@Belegart, @BelegNr, @Status, @ProjektID, @DatumZeit, @MitarbeiterNr) "

            Using cmd As New MySqlCommand(sSQL, ConnSpool)

                cmd.Parameters.AddWithValue("@Belegart", Belegart)
                cmd.Parameters.AddWithValue("@BelegNr", Nr)
                cmd.Parameters.AddWithValue("@Status", Status)
                cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                cmd.Parameters.AddWithValue("@DatumZeit", Now)
                cmd.Parameters.AddWithValue("@MitarbeiterNr", MitNr)

                Try
                    ConnSpool.Open()
                    cmd.ExecuteScalar()
                    ConnSpool.Close()
                    Return True
                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                End Try

            End Using

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Builds the one-row AuftragAddData table that each order export relates to its head row. The
    ''' key column's type must equal the type of Auftrag.AuftragNr in the calling export, because a
    ''' DataRelation between columns of different types is rejected. The prefixed "A..." and "W..."
    ''' keys are strings; for "BuO" the key is the number itself.
    ''' </summary>
    Private Function AuftragAddData(ByVal AuftragNr As String, ByVal Art As String) As DataTable

        Dim dt As New DataTable
        Try

            dt.Columns.Add("ID", GetType(Integer))
            If Art = "BuO" Then
                dt.Columns.Add("AuftragNr", GetType(Integer))
            Else
                dt.Columns.Add("AuftragNr", GetType(String))
            End If

            dt.Columns.Add("FeldName", GetType(String))
            dt.Columns.Add("FeldWert", GetType(String))

            If Art = "BuO" Then
                Dim intNr As Integer = 0
                Integer.TryParse(AuftragNr, intNr)
                ' The field name and value are fixed. The A and W exports prefix AuftragNr
                ' afterwards, while the BuO export leaves the number as it is.
                dt.Rows.Add(1, intNr, "Feld1", "Dummy")
            Else
                dt.Rows.Add(1, AuftragNr, "Feld1", "Dummy")
            End If


            dt.TableName = "AuftragAddData"

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

        Return dt

    End Function
    ''' <summary>
    ''' Exports one order. The order head, its top-level positions and its status history come from
    ''' the Auftrag catalog, appointments from Adressen and work times from Arbeit, all into one
    ''' DataSet. Columns are then enriched and renamed, every table is linked to the head by "A"
    ''' plus the number, and the indented JSON is posted to the service. Returns True only when the
    ''' service answers with an ErrorNr other than 99; otherwise it logs and returns False.
    ''' </summary>
    Private Function CreateJsonFile_Auftrag(ByVal Nr As String) As Boolean

        Try

            Dim SqlAuftrag As String = ""
            Dim SqlPosTitel As String = ""
            Dim SqlTermin As String = ""
            Dim SqlArbeitsbericht As String = ""
            Dim SqlStatusHis As String = ""


            ' CInt(Nr) throws for non-numeric text, which ends the export through the outer catch
            ' before any query runs.
            SqlAuftrag = "SELECT Nr, Datum, Abgeschlossen as AbgeschlossenDat, Kategorie, Vortext as AuftragText, Vortext2 AS AuftragTextDurchgef, Notiz, Sachbearbeiter, MitarbNr, AuftragErteiltdurch, " _
            & " KundenNr , Matchcode as KdnSuchbegriff, Name1 as KdnName1, Name2 as KdnName2, Name3 as KdnName3, Straße as KdnStrasse, `P-PLZ` as KdnPLZ, `P-Ort` as KdnOrt, " _
            & "Ansprechpartner as KdnAnsprechpartner, Objekt, Montagestelle, ObjMatchcode as ObjSuchbegriff, ObjName1, ObjName2, ObjName3, ObjStraße as ObjStrasse, `ObjP-PLZ` as ObjPLZ, `ObjP-Ort` as ObjOrt, " _
            & "ObjAnsprechpartner, ObjID, ProjektID, NrTempMobil, StatusAbarbeitung AS Status, StatusAbarbeitungU AS StatusU, StatusDatumZeit, Wiedervorlage, LastUpdateFirma, LastUpdateMobil, AuftragGUID FROM Auftrag WHERE Nr = " & CInt(Nr)

            ' Only positions whose ParentID is NULL or 0 are taken, so sub-positions are left out.
            ' PosID is aliased to PosIDFirma; the PosID column added later starts empty.
            SqlPosTitel = "SELECT AuftragTitel.TitelID AS TitelID, AuftragTitel.Nr, AuftragPos.PosID AS PosIDFirma, PosNrInt, PosNr, PosArt, IdentNr, Text AS Kurztext, Textspeicher AS Langtext, AuftragPos.VPE, AuftragPos.ME, Menge, EK, Aufschlag, VK, PosGUID" _
                & " FROM AuftragTitel INNER JOIN AuftragPos ON AuftragTitel.TiteliD = AuftragPos.TiteliD " _
                & " WHERE (((AuftragPos.ParentID) Is Null Or (AuftragPos.ParentID)=0)) AND Nr = " & CInt(Nr)

            ' Date and time columns are joined into text in SQL, e.g. VonDatum and VonZeit become
            ' "yyyy-mm-ddThh:mm:ss". The work-time query builds all three values on the single
            ' Datum, so a 30-minute pause reads "<Datum>T00:30:00".
            SqlTermin = "SELECT GUID AS TerminGUID, MitarbeiterNr as MitarbNr, CONCAT(DATE_FORMAT(VonDatum, '%Y-%m-%d'), 'T', DATE_FORMAT(VonZeit,'%H:%i:%s')) AS VonDatumZeit, CONCAT(DATE_FORMAT(BisDatum, '%Y-%m-%d'), 'T', DATE_FORMAT(BisZeit,'%H:%i:%s')) AS BisDatumZeit, Suchbegriff, Beschreibung, MeldeDatumZeit, LastUpdated, BelegNr FROM KalenderTermine " _
                & " WHERE Belegart = 'Auftrag' AND BelegNr = " & CInt(Nr)
            SqlArbeitsbericht = "SELECT GUID AS ArbeitszeitGUID, BelegNr, MitarbeiterNr AS MitarbNr, CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(VonZeit,'%H:%i:%s')) AS VonDatumZeit,  CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(BisZeit,'%H:%i:%s')) AS BisDatumZeit , CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(Pause,'%H:%i:%s')) AS Pause,  Stunden, Arbeiten, LohnartNr" _
                            & " FROM Arbeitsbericht " _
                            & " WHERE Belegart = 'Auftrag' AND BelegNr = " & CInt(Nr)

            SqlStatusHis = "SELECT GUID, Nr AS sNr, Status, StatusU, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Kategorie " _
            & " FROM AuftragStatusAbarbeitungHis " _
            & " WHERE Nr = " & CInt(Nr)

            Dim sConnSpoolAuftrag As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";" & "port=" & Port & ";"
            Dim connAuftrag As New MySqlConnection(sConnSpoolAuftrag)
            Dim sConnSpoolAdressen As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Adressen & ";" & "port=" & Port & ";"
            Dim connAdressen As New MySqlConnection(sConnSpoolAdressen)
            Dim sConnSpoolArbeit As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Arbeit & ";" & "port=" & Port & ";"
            Dim connArbeit As New MySqlConnection(sConnSpoolArbeit)

            Dim ds As New DataSet
            Dim KdnNr As String = ""
            Dim Objekt As String = ""
            Dim Status As String = ""
            Dim StatusU As String = ""

            ' Each catalog gets its own connection. AddToDS logs and swallows a failed query, so
            ' that table is simply missing from ds. The first later access to it throws into the
            ' inner catch and the order is not sent.
            Using connAuftrag
                Try
                    connAuftrag.Open()
                    AddToDS(ds, "Auftrag", connAuftrag, SqlAuftrag)
                    AddToDS(ds, "AuftragPos", connAuftrag, SqlPosTitel)
                    AddToDS(ds, "AuftragStatusHis", connAuftrag, SqlStatusHis)
                Catch ex As Exception
                    If connAuftrag.State <> ConnectionState.Closed Then connAuftrag.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connAuftrag.Close()
            End Using

            Using connAdressen
                Try
                    connAdressen.Open()
                    AddToDS(ds, "Termin", connAdressen, SqlTermin)
                Catch ex As Exception
                    If connAdressen.State <> ConnectionState.Closed Then connAdressen.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connAdressen.Close()
            End Using

            Using connArbeit
                Try
                    connArbeit.Open()
                    AddToDS(ds, "Arbeitszeit", connArbeit, SqlArbeitsbericht)
                Catch ex As Exception
                    If connArbeit.State <> ConnectionState.Closed Then connArbeit.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connArbeit.Close()
            End Using
            ' Added after the queries, so the table exists even when every query returned no rows.
            ds.Tables.Add(AuftragAddData(Nr, ""))

            Try
                ' These columns exist for the mobile format. Some are filled in the loop below;
                ' KzGesperrt, KzNotfall, AuftragErteilDurchTel and ArtikelTreeID stay empty for
                ' this order type.
                ds.Tables("Auftrag").Columns.Add("ObjLaengengrad")
                ds.Tables("Auftrag").Columns.Add("ObjBreitengrad")

                ds.Tables("Auftrag").Columns.Add("AuftragNr")
                ds.Tables("Auftrag").Columns.Add("AuftragErteilDurchTel")
                ds.Tables("Auftrag").Columns.Add("KzGesperrt")
                ds.Tables("Auftrag").Columns.Add("KzNotfall")
                ds.Tables("Auftrag").Columns.Add("AuftragTyp")
                ds.Tables("Auftrag").Columns.Add("SachbearbeiterTel")
                ds.Tables("Auftrag").Columns.Add("Projekt")
                ds.Tables("Auftrag").Columns.Add("MitarbText")
                ds.Tables("Auftrag").Columns.Add("KdnAnrede")
                ds.Tables("Auftrag").Columns.Add("KdnTel1")
                ds.Tables("Auftrag").Columns.Add("KdnTel2")
                ds.Tables("Auftrag").Columns.Add("KdnTel3")
                ds.Tables("Auftrag").Columns.Add("KdnMail")
                ds.Tables("Auftrag").Columns.Add("ObjAnrede")
                ds.Tables("Auftrag").Columns.Add("ObjTel1")
                ds.Tables("Auftrag").Columns.Add("ObjTel2")
                ds.Tables("Auftrag").Columns.Add("ObjTel3")
                ds.Tables("Auftrag").Columns.Add("ObjMail")
                ' Typed String because the history relation later pairs it with the String KdnNr
                ' column of dt_His.
                ds.Tables("Auftrag").Columns.Add("KdnNr", System.Type.GetType("System.String"))
                ds.Tables("Auftrag").Columns.Add("ArtikelTreeID")

                Dim MitarbNr As Integer = 0
                ' The query selects one Nr, so the loop normally sees a single row. KdnNr, Objekt,
                ' Status, StatusU and MitarbNr keep the last row's values for the history and the
                ' request.
                For Each row As DataRow In ds.Tables("Auftrag").Rows
                    row.BeginEdit()
                    ' Order 4711 becomes "A4711", the key shared by all child tables and sent as
                    ' AuftragNr.
                    row("AuftragNr") = "A" & row("Nr").ToString
                    row("AuftragTyp") = "A"

                    row("KdnNr") = row("KundenNr").ToString
                    KdnNr = row("KdnNr").ToString

                    row("KdnTel1") = GetValueFromTable("Kdn", "Tel1", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    ' The clerk's name goes into a quoted literal and is escaped. The customer
                    ' filters use KdnNr as read, so an empty KundenNr makes those lookups fail and
                    ' GetValueFromTable returns "".
                    row("SachbearbeiterTel") = GetValueFromTable("Sachbearbeiter", "Tel", "Name = '" & MySqlHelper.EscapeString(row("Sachbearbeiter").ToString) & "'", MySQL_DB_Adressen)

                    Dim ProjektID As Integer = 0
                    Integer.TryParse(row("ProjektID").ToString, ProjektID)
                    row("Projekt") = GetValueFromTable("Projekt", "Bez", "ProjektID = " & ProjektID, MySQL_DB_Projekt)

                    Integer.TryParse(row("MitarbNr").ToString, MitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & MitarbNr, MySQL_DB_Adressen)

                    row("KdnAnrede") = GetValueFromTable("Kdn", "Anrede", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnTel1") = GetValueFromTable("Kdn", "Tel1", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnTel2") = GetValueFromTable("Kdn", "Tel2", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnTel3") = GetValueFromTable("Kdn", "Tel3", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    ' The mail fields are taken from the Tel4 and ObjTel4 columns.
                    row("KdnMail") = GetValueFromTable("Kdn", "Tel4", "Nr = " & KdnNr, MySQL_DB_Adressen)

                    Dim ObjID As Integer = 0
                    Integer.TryParse(row("ObjID").ToString, ObjID)
                    row("ObjAnrede") = GetValueFromTable("KdnObj", "ObjAnrede", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel1") = GetValueFromTable("KdnObj", "ObjTel1", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel2") = GetValueFromTable("KdnObj", "ObjTel2", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel3") = GetValueFromTable("KdnObj", "ObjTel3", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjMail") = GetValueFromTable("KdnObj", "ObjTel4", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjLaengengrad") = GetValueFromTable("KdnObj", "ObjLaengengrad", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjBreitengrad") = GetValueFromTable("KdnObj", "ObjBreitengrad", "ObjID = " & ObjID, MySQL_DB_Adressen)

                    Objekt = row("Objekt").ToString

                    ' A NULL status leaves the variable unchanged, so an order without a usable
                    ' status is not sent (see the Status check below).
                    If Not IsDBNull(row("Status")) Then Status = row("Status").ToString
                    If Not IsDBNull(row("StatusU")) Then
                        StatusU = row("StatusU").ToString

                        ' A sub-status of "-" is turned into "" both in the row and in the
                        ' request.
                        If StatusU = "-" Then
                            StatusU = ""
                            row("StatusU") = ""
                        End If
                    End If
                    row.EndEdit()
                Next

                ' The source columns are dropped only after the loop that reads them. As a result,
                ' {Nr}, {KundenNr}, {ObjID} and {ProjektID} placeholders can no longer be filled
                ' later, while {AuftragNr} and {KdnNr} can.
                ds.Tables("Auftrag").Columns.Remove("ObjID")
                ds.Tables("Auftrag").Columns.Remove("ProjektID")
                ds.Tables("Auftrag").Columns.Remove("KundenNr")
                ds.Tables("Auftrag").Columns.Remove("Nr")


                ds.Tables("AuftragPos").Columns.Add("KzGesperrt")
                ds.Tables("AuftragPos").Columns.Add("PosID")
                ds.Tables("AuftragPos").Columns.Add("AuftragNr")


                For Each row As DataRow In ds.Tables("AuftragPos").Rows
                    row.BeginEdit()
                    row("AuftragNr") = "A" & row("Nr").ToString

                    row.EndEdit()
                Next
                ' Once the key is rewritten, the raw Nr is removed, so each child table carries
                ' only the prefixed AuftragNr.
                ds.Tables("AuftragPos").Columns.Remove("Nr")

                For Each row As DataRow In ds.Tables("AuftragAddData").Rows
                    row.BeginEdit()
                    row("AuftragNr") = "A" & row("AuftragNr").ToString
                    row.EndEdit()
                Next


                ds.Tables("Termin").Columns.Add("MitarbText")
                ds.Tables("Termin").Columns.Add("KzGanztaegig")
                ds.Tables("Termin").Columns.Add("Ort")
                ds.Tables("Termin").Columns.Add("AuftragNr")

                For Each row As DataRow In ds.Tables("Termin").Rows
                    Dim TerminMitarbNr As Integer = 0
                    Integer.TryParse(row("MitarbNr").ToString, TerminMitarbNr)
                    row.BeginEdit()
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & TerminMitarbNr, MySQL_DB_Adressen)
                    row("AuftragNr") = "A" & row("BelegNr").ToString
                    row.EndEdit()
                Next
                ds.Tables("Termin").Columns.Remove("BelegNr")

                ds.Tables("Arbeitszeit").Columns.Add("AuftragTextDurchgef")
                ds.Tables("Arbeitszeit").Columns.Add("AuftragNr")
                ds.Tables("Arbeitszeit").Columns.Add("MitarbText")


                For Each row As DataRow In ds.Tables("Arbeitszeit").Rows
                    Dim ZeitMitarbNr As Integer = 0
                    Integer.TryParse(row("MitarbNr").ToString, ZeitMitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & ZeitMitarbNr, MySQL_DB_Adressen)
                    row("AuftragNr") = "A" & row("BelegNr").ToString
                Next
                ds.Tables("Arbeitszeit").Columns.Remove("BelegNr")

                ds.Tables("AuftragStatusHis").Columns.Add("AuftragNr")

                For Each row As DataRow In ds.Tables("AuftragStatusHis").Rows
                    row("AuftragNr") = "A" & row("sNr").ToString
                Next
                ds.Tables("AuftragStatusHis").Columns.Remove("sNr")

                ' Each relation makes the head's AuftragNr the parent of one child table. With the
                ' default constraints, Add requires unique parent keys and a parent for every
                ' child key; this holds because all tables carry the same "A" prefix and number.
                ' Children of an order whose head row is missing make Add throw and stop the
                ' export.
                Dim ColPos As DataColumn = ds.Tables("AuftragPos").Columns("AuftragNr")
                Dim ColAuftrag As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrUnterpositionen As New DataRelation("Auftrag mit Positionen", ColAuftrag, ColPos)
                ds.Relations.Add(relationAuftrUnterpositionen)

                Dim ColTermin As DataColumn = ds.Tables("Termin").Columns("AuftragNr")
                ColAuftrag = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrTermine As New DataRelation("Auftrag mit Terminen", ColAuftrag, ColTermin)
                ds.Relations.Add(relationAuftrTermine)

                Dim ColArbeitszeit As DataColumn = ds.Tables("Arbeitszeit").Columns("AuftragNr")
                Dim ColErfrBer As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftragArbeitszeit As New DataRelation("Auftrag mit Arbeitszeiten", ColErfrBer, ColArbeitszeit)
                ds.Relations.Add(relationAuftragArbeitszeit)

                Dim colStatusHis As DataColumn = ds.Tables("AuftragStatusHis").Columns("AuftragNr")
                Dim ColAuftrag1 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftragStatusHis As New DataRelation("Auftrag mit StatusHis", ColAuftrag1, colStatusHis)
                ds.Relations.Add(relationAuftragStatusHis)

                Dim ColAuftragAddData As DataColumn = ds.Tables("AuftragAddData").Columns("AuftragNr")
                Dim colAuftrag2 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAddData As New DataRelation("Auftrag Add Data", colAuftrag2, ColAuftragAddData)
                ds.Relations.Add(relationAddData)

                ' History is built only for a known customer. KdnNr is converted to a number for
                ' KdnObj_FillHis, so non-numeric text throws into the inner catch.
                If KdnNr <> "" Then

                    Dim dtBelegHis As DataTable = KdnObj_FillHis(KdnNr, Objekt, Nr)
                    If Not dtBelegHis Is Nothing Then
                        ' An empty or missing history adds no BelegHis table, so the JSON contains
                        ' that table only when entries exist.
                        If dtBelegHis.Rows.Count > 0 Then

                            ds.Tables.Add(dtBelegHis)
                            ds.Tables("BelegHis").Columns.Add("AuftragtextDurchgef")

                            Dim relColUpKdlHis As DataColumn
                            Dim relColParentKdlHis As DataColumn
                            ' KdnObj_FillHis filters on the same customer number, so every history
                            ' row finds its parent KdnNr.
                            relColUpKdlHis = ds.Tables("BelegHis").Columns("KdnNr")
                            relColParentKdlHis = ds.Tables("Auftrag").Columns("KdnNr")
                            Dim relationKundeBelegHris As New DataRelation("Auftrag mit Historie", relColParentKdlHis, relColUpKdlHis)
                            ds.Relations.Add(relationKundeBelegHris)
                        End If
                    End If
                End If

                ' Tables(0) is the first table read from the EinfVar file. When it has rows,
                ' placeholders in both order texts are filled from the head row.
                If ds_EinfVar.Tables(0).Rows.Count > 0 Then
                    For Each row As DataRow In ds.Tables("Auftrag").Rows
                        row.BeginEdit()
                        row("AuftragText") = GetTextVarContent(ds_EinfVar, row, "AuftragText")
                        row("AuftragTextDurchgef") = GetTextVarContent(ds_EinfVar, row, "AuftragTextDurchgef")
                        row.EndEdit()
                    Next
                End If


                ' Tags are stripped after substitution, so inserted values lose their tags too.
                For Each row As DataRow In ds.Tables("Auftrag").Rows
                    row.BeginEdit()
                    row("AuftragText") = RemoveHTML_Tags(row("AuftragText").ToString)
                    row("AuftragTextDurchgef") = RemoveHTML_Tags(row("AuftragTextDurchgef").ToString)
                    row.EndEdit()
                Next

                For Each row As DataRow In ds.Tables("AuftragPos").Rows
                    row.BeginEdit()
                    row("Kurztext") = RemoveHTML_Tags(row("Kurztext").ToString)
                    row("Langtext") = RemoveHTML_Tags(row("Langtext").ToString)
                    ' Every position is sent with KzGesperrt = 1.
                    row("KzGesperrt") = 1

                    ' A position without a PosGUID gets a new GUID, which is first written back to
                    ' the position in the database. The row takes the GUID only when that UPDATE
                    ' ran, so the sent copy and the stored position carry the same value. NULL and
                    ' "" are handled by two identical branches.
                    If IsDBNull(row("PosGUID")) Then
                        Dim newGUID As System.Guid = System.Guid.NewGuid()
                        Dim _PosGUID As String = newGUID.ToString
                        Dim PosIDFirma As Long = 0
                        ' PosIDFirma is the stored PosID. An unparsable value gives 0, and the
                        ' UPDATE then targets PosID 0.
                        Long.TryParse(row("PosIDFirma").ToString(), PosIDFirma)
                        If WriteGuidToPosition("AuftragPos", PosIDFirma, _PosGUID) = True Then
                            row("PosGUID") = _PosGUID
                        End If
                    ElseIf row("PosGUID").ToString = "" Then
                        Dim newGUID As System.Guid = System.Guid.NewGuid()
                        Dim _PosGUID As String = newGUID.ToString
                        Dim PosIDFirma As Long = 0
                        Long.TryParse(row("PosIDFirma").ToString(), PosIDFirma)
                        If WriteGuidToPosition("AuftragPos", PosIDFirma, _PosGUID) = True Then
                            row("PosGUID") = _PosGUID
                        End If
                    End If

                    row.EndEdit()
                Next


                ' An empty Status means no file, no request and a False result. bw_DoWork then
                ' writes no status rows and the spool row stays pending.
                If Status <> "" Then ' Dadurch werden alle nicht abzuarbeitenden Aufträge automatisch gefiltert

                    Dim dataString As String = JsonConvert.SerializeObject(ds, Formatting.Indented)

                    ' Example: order 4711 at 14:05:09 writes
                    ' "...\Auftrag_4711_<year>_<month>_<day>_14_5_9.json" under TempPfad.
                    Dim myPath As String = getTempDirectory() & "\Auftrag_" & Nr & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                    ' The next line replaces this content, so the file ends up holding the compact
                    ' JSON.
                    File.AppendAllText(myPath, dataString)

                    File.WriteAllText(myPath, JsonConvert.SerializeObject(ds))

                    Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
                    Dim ausReq As New AuftragRequest

                    ausReq.AuftragNr = "A" & Nr
                    ausReq.Daten = dataString
                    ausReq.FirmaNr = Ws_Firma_User
                    ausReq.Status = Status
                    ausReq.StatusU = StatusU
                    ausReq.PW = Ws_Firma_PW
                    ' MitarbNr is the employee of the order head, not the employee of the spool
                    ' row.
                    ausReq.MitarbeiterNr = MitarbNr.ToString

                    Dim ausResp As New AuftragResponse
                    ' Only ErrorNr is checked. A fault thrown by the call lands in the inner catch
                    ' and returns False.
                    ausResp = ITS.AuftragFromFirmaToServer(ausReq)
                    CType(ITS, ServiceModel.ICommunicationObject).Close()

                    If ausResp.ErrorNr <> 99 Then
                        MobilStatus_SetGesendetDate()
                        ' Nr is converted to Long for the update; the order head's Status column
                        ' becomes "Mobil gesendet".
                        WriteAuftragStatusGesendet(Nr, "Auftrag", "Mobil gesendet")
                        Return True
                    Else
                        WriteErrorLog(ausResp.ErrorText)
                    End If

                End If
            Catch ex As Exception
                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                Exit Function
            End Try


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Sets the send status on the head row of an order-type table in the Auftrag catalog. The
    ''' table name comes from Belegart, which the exports pass as fixed names. BuO_Auftrag keeps
    ''' this status in Mobilstatus, the other tables in Status. Declared without a type, it returns
    ''' True or False as Object.
    ''' </summary>
    Private Function WriteAuftragStatusGesendet(ByVal Nr As Long, ByVal Belegart As String, ByVal Status As String)

        Try

            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim sSQL As String = ""
            ' BuO heads use Status for another value (the export reads it as StatusU), so the send
            ' status goes to Mobilstatus there.
            If Belegart <> "BuO_Auftrag" Then
                sSQL = "UPDATE " & Belegart & " SET Status = @Status WHERE Nr = @Nr "
            Else
                sSQL = "UPDATE " & Belegart & " SET Mobilstatus = @Status WHERE Nr = @Nr "
            End If
            Using cmd As New MySqlCommand(sSQL, ConnSpool)

                cmd.Parameters.AddWithValue("@Status", Status)
                cmd.Parameters.AddWithValue("@Nr", Nr)

                Try
                    ConnSpool.Open()
                    cmd.ExecuteScalar()
                    ConnSpool.Close()
                    Return True
                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                End Try

            End Using

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Stores a position GUID by PosID in the given position table of the Auftrag catalog. It
    ''' returns True whenever the UPDATE ran, even if no row had that PosID.
    ''' </summary>
    Private Function WriteGuidToPosition(ByVal Table As String, ByVal ID As Long, ByVal sGUID As String) As Boolean

        Try

            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim sSQL As String = "UPDATE " & Table & " SET PosGUID = @PosGUID WHERE PosID = @PosID "
            Using cmd As New MySqlCommand(sSQL, ConnSpool)

                cmd.Parameters.AddWithValue("@PosGUID", sGUID)
                cmd.Parameters.AddWithValue("@PosID", ID)

                Try
                    ConnSpool.Open()
                    cmd.ExecuteScalar()
                    ConnSpool.Close()
                    Return True
                Catch ex As Exception
                    If ConnSpool.State <> ConnectionState.Closed Then ConnSpool.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return False
                End Try

            End Using

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the same pipeline as CreateJsonFile_Auftrag for the WaBericht tables. The key prefix is
    ''' "W", and appointments and work times are selected with Belegart 'WaBericht'. New position
    ''' GUIDs go to WaBerichtPos, and on success the WaBericht head gets the sent status. The JSON
    ''' uses the same table names (Auftrag, AuftragPos, and so on) as a normal order.
    ''' </summary>
    Private Function CreateJsonFile_WaAuftrag(ByVal Nr As String) As Boolean

        Try

            Dim SqlAuftrag As String = ""
            Dim SqlPosTitel As String = ""
            Dim SqlTermin As String = ""
            Dim SqlArbeitsbericht As String = ""
            Dim SqlStatusHis As String = ""


            ' Reads WaBericht from the Auftrag catalog. The aliases follow the Auftrag export,
            ' except that Wiedervorlage is not selected.
            SqlAuftrag = "SELECT Nr, Datum, Abgeschlossen as AbgeschlossenDat, Kategorie, Vortext as AuftragText, Vortext2 AS AuftragTextDurchgef, Notiz, Sachbearbeiter, MitarbNr, AuftragErteiltdurch, " _
            & " KundenNr , Matchcode as KdnSuchbegriff, Name1 as KdnName1, Name2 as KdnName2, Name3 as KdnName3, Straße as KdnStrasse, `P-PLZ` as KdnPLZ, `P-Ort` as KdnOrt, " _
            & "Ansprechpartner as KdnAnsprechpartner, Objekt, Montagestelle, ObjMatchcode as ObjSuchbegriff, ObjName1, ObjName2, ObjName3, ObjStraße as ObjStrasse, `ObjP-PLZ` as ObjPLZ, `ObjP-Ort` as ObjOrt, " _
            & "ObjAnsprechpartner, ObjID, ProjektID, NrTempMobil, StatusAbarbeitung AS Status, StatusAbarbeitungU AS StatusU, AuftragGUID, StatusDatumZeit, LastUpdateMobil, LastUpdateFirma FROM WaBericht WHERE Nr = " & CInt(Nr)

            SqlPosTitel = "SELECT WaBerichtTitel.TitelID AS TitelID, WaBerichtTitel.Nr, WaBerichtPos.PosID AS PosIDFirma, PosNrInt, PosNr, PosArt, IdentNr, Text AS Kurztext, Textspeicher AS Langtext, WaBerichtPos.VPE, WaBerichtPos.ME, Menge, EK, Aufschlag, VK, PosGUID" _
                & " FROM WaBerichtTitel INNER JOIN WaBerichtPos ON WaBerichtTitel.TiteliD = WaBerichtPos.TiteliD " _
                & " WHERE (((WaBerichtPos.ParentID) Is Null Or (WaBerichtPos.ParentID)=0)) AND Nr = " & CInt(Nr)

            SqlTermin = "SELECT GUID AS TerminGUID, MitarbeiterNr as MitarbNr, CONCAT(DATE_FORMAT(VonDatum, '%Y-%m-%d'), 'T', DATE_FORMAT(VonZeit,'%H:%i:%s')) AS VonDatumZeit, CONCAT(DATE_FORMAT(BisDatum, '%Y-%m-%d'), 'T', DATE_FORMAT(BisZeit,'%H:%i:%s')) AS BisDatumZeit, Suchbegriff, Beschreibung, MeldeDatumZeit, LastUpdated, BelegNr FROM KalenderTermine " _
                & " WHERE Belegart = 'WaBericht' AND BelegNr = " & CInt(Nr)
            SqlArbeitsbericht = "SELECT GUID AS ArbeitszeitGUID, BelegNr, MitarbeiterNr AS MitarbNr, CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(VonZeit,'%H:%i:%s')) AS VonDatumZeit,  CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(BisZeit,'%H:%i:%s')) AS BisDatumZeit , CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(Pause,'%H:%i:%s')) AS Pause,  Stunden, Arbeiten, LohnartNr" _
                & " FROM Arbeitsbericht " _
                & " WHERE Belegart = 'WaBericht' AND BelegNr = " & CInt(Nr)

            SqlStatusHis = "SELECT GUID, Nr AS sNr, Status, StatusU, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Kategorie " _
            & " FROM WaBerichtStatusAbarbeitungHis " _
            & " WHERE Nr = " & CInt(Nr)



            Dim sConnSpoolAuftrag As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";" & "port=" & Port & ";"
            Dim connAuftrag As New MySqlConnection(sConnSpoolAuftrag)
            Dim sConnSpoolAdressen As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Adressen & ";" & "port=" & Port & ";"
            Dim connAdressen As New MySqlConnection(sConnSpoolAdressen)
            Dim sConnSpoolArbeit As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Arbeit & ";" & "port=" & Port & ";"
            Dim connArbeit As New MySqlConnection(sConnSpoolArbeit)

            Dim ds As New DataSet
            Dim KdnNr As String = ""
            Dim Objekt As String = ""
            Dim Status As String = ""
            Dim StatusU As String = ""

            Using connAuftrag
                Try
                    connAuftrag.Open()
                    AddToDS(ds, "Auftrag", connAuftrag, SqlAuftrag)
                    AddToDS(ds, "AuftragPos", connAuftrag, SqlPosTitel)
                    AddToDS(ds, "AuftragStatusHis", connAuftrag, SqlStatusHis)
                Catch ex As Exception
                    If connAuftrag.State <> ConnectionState.Closed Then connAuftrag.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connAuftrag.Close()
            End Using

            Using connAdressen
                Try
                    connAdressen.Open()
                    AddToDS(ds, "Termin", connAdressen, SqlTermin)
                Catch ex As Exception
                    If connAdressen.State <> ConnectionState.Closed Then connAdressen.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connAdressen.Close()
            End Using

            Using connArbeit
                Try
                    connArbeit.Open()
                    AddToDS(ds, "Arbeitszeit", connArbeit, SqlArbeitsbericht)
                Catch ex As Exception
                    If connArbeit.State <> ConnectionState.Closed Then connArbeit.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connArbeit.Close()
            End Using
            ' The string-typed AddData key matches the "W..." key after prefixing.
            ds.Tables.Add(AuftragAddData(Nr, ""))

            Try
                ds.Tables("Auftrag").Columns.Add("ObjLaengengrad")
                ds.Tables("Auftrag").Columns.Add("ObjBreitengrad")

                ds.Tables("Auftrag").Columns.Add("AuftragErteilDurchTel")

                ds.Tables("Auftrag").Columns.Add("AuftragNr")
                ds.Tables("Auftrag").Columns.Add("KzGesperrt")
                ds.Tables("Auftrag").Columns.Add("KzNotfall")
                ds.Tables("Auftrag").Columns.Add("AuftragTyp")
                ds.Tables("Auftrag").Columns.Add("SachbearbeiterTel")
                ds.Tables("Auftrag").Columns.Add("Projekt")
                ds.Tables("Auftrag").Columns.Add("MitarbText")
                ds.Tables("Auftrag").Columns.Add("KdnAnrede")
                ds.Tables("Auftrag").Columns.Add("KdnTel1")
                ds.Tables("Auftrag").Columns.Add("KdnTel2")
                ds.Tables("Auftrag").Columns.Add("KdnTel3")
                ds.Tables("Auftrag").Columns.Add("KdnMail")
                ds.Tables("Auftrag").Columns.Add("ObjAnrede")
                ds.Tables("Auftrag").Columns.Add("ObjTel1")
                ds.Tables("Auftrag").Columns.Add("ObjTel2")
                ds.Tables("Auftrag").Columns.Add("ObjTel3")
                ds.Tables("Auftrag").Columns.Add("ObjMail")
                ds.Tables("Auftrag").Columns.Add("ArtikelTreeID")
                ds.Tables("Auftrag").Columns.Add("KdnNr", System.Type.GetType("System.String"))

                Dim MitarbNr As Integer = 0
                For Each row As DataRow In ds.Tables("Auftrag").Rows
                    row.BeginEdit()
                    ' Report 815 becomes "W815" in every table and in the request.
                    row("AuftragNr") = "W" & row("Nr").ToString
                    row("AuftragTyp") = "W"

                    row("KdnNr") = row("KundenNr").ToString
                    KdnNr = row("KdnNr").ToString

                    row("KdnTel1") = GetValueFromTable("Kdn", "Tel1", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("SachbearbeiterTel") = GetValueFromTable("Sachbearbeiter", "Tel", "Name = '" & MySqlHelper.EscapeString(row("Sachbearbeiter").ToString) & "'", MySQL_DB_Adressen)


                    Dim ProjektID As Integer = 0
                    Integer.TryParse(row("ProjektID").ToString, ProjektID)
                    row("Projekt") = GetValueFromTable("Projekt", "Bez", "ProjektID = " & ProjektID, MySQL_DB_Projekt)

                    Integer.TryParse(row("MitarbNr").ToString, MitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & MitarbNr, MySQL_DB_Adressen)

                    row("KdnAnrede") = GetValueFromTable("Kdn", "Anrede", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnTel1") = GetValueFromTable("Kdn", "Tel1", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnTel2") = GetValueFromTable("Kdn", "Tel2", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnTel3") = GetValueFromTable("Kdn", "Tel3", "Nr = " & KdnNr, MySQL_DB_Adressen)
                    row("KdnMail") = GetValueFromTable("Kdn", "Tel4", "Nr = " & KdnNr, MySQL_DB_Adressen)

                    Dim ObjID As Integer = 0
                    Integer.TryParse(row("ObjID").ToString, ObjID)
                    row("ObjAnrede") = GetValueFromTable("KdnObj", "ObjAnrede", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel1") = GetValueFromTable("KdnObj", "ObjTel1", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel2") = GetValueFromTable("KdnObj", "ObjTel2", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel3") = GetValueFromTable("KdnObj", "ObjTel3", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjMail") = GetValueFromTable("KdnObj", "ObjTel4", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjLaengengrad") = GetValueFromTable("KdnObj", "ObjLaengengrad", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjBreitengrad") = GetValueFromTable("KdnObj", "ObjBreitengrad", "ObjID = " & ObjID, MySQL_DB_Adressen)

                    Objekt = row("Objekt").ToString

                    If Not IsDBNull(row("Status")) Then Status = row("Status").ToString
                    If Not IsDBNull(row("StatusU")) Then
                        StatusU = row("StatusU").ToString

                        If StatusU = "-" Then
                            StatusU = ""
                            row("StatusU") = ""
                        End If
                    End If
                    row.EndEdit()
                Next

                ds.Tables("Auftrag").Columns.Remove("ObjID")
                ds.Tables("Auftrag").Columns.Remove("ProjektID")
                ds.Tables("Auftrag").Columns.Remove("KundenNr")
                ds.Tables("Auftrag").Columns.Remove("Nr")


                ds.Tables("AuftragPos").Columns.Add("KzGesperrt")
                ds.Tables("AuftragPos").Columns.Add("PosID")
                ds.Tables("AuftragPos").Columns.Add("AuftragNr")


                For Each row As DataRow In ds.Tables("AuftragPos").Rows
                    row.BeginEdit()
                    row("AuftragNr") = "W" & row("Nr").ToString
                    row.EndEdit()
                Next
                ds.Tables("AuftragPos").Columns.Remove("Nr")

                ds.Tables("Termin").Columns.Add("MitarbText")
                ds.Tables("Termin").Columns.Add("KzGanztaegig")
                ds.Tables("Termin").Columns.Add("Ort")
                ds.Tables("Termin").Columns.Add("AuftragNr")

                For Each row As DataRow In ds.Tables("Termin").Rows
                    Dim TerminMitarbNr As Integer = 0
                    Integer.TryParse(row("MitarbNr").ToString, TerminMitarbNr)
                    row.BeginEdit()
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & TerminMitarbNr, MySQL_DB_Adressen)
                    row("AuftragNr") = "W" & row("BelegNr").ToString
                    row.EndEdit()
                Next
                ds.Tables("Termin").Columns.Remove("BelegNr")

                ds.Tables("AuftragStatusHis").Columns.Add("AuftragNr")

                For Each row As DataRow In ds.Tables("AuftragStatusHis").Rows
                    row("AuftragNr") = "W" & row("sNr").ToString
                Next
                ds.Tables("AuftragStatusHis").Columns.Remove("sNr")

                ds.Tables("Arbeitszeit").Columns.Add("AuftragTextDurchgef")
                ds.Tables("Arbeitszeit").Columns.Add("AuftragNr")
                ds.Tables("Arbeitszeit").Columns.Add("MitarbText")


                For Each row As DataRow In ds.Tables("Arbeitszeit").Rows
                    Dim ZeitMitarbNr As Integer = 0
                    Integer.TryParse(row("MitarbNr").ToString, ZeitMitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & ZeitMitarbNr, MySQL_DB_Adressen)
                    row("AuftragNr") = "W" & row("BelegNr").ToString
                Next
                ds.Tables("Arbeitszeit").Columns.Remove("BelegNr")

                For Each row As DataRow In ds.Tables("AuftragAddData").Rows
                    row.BeginEdit()
                    row("AuftragNr") = "W" & row("AuftragNr").ToString
                    row.EndEdit()
                Next

                Dim ColPos As DataColumn = ds.Tables("AuftragPos").Columns("AuftragNr")
                Dim ColAuftrag As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrUnterpositionen As New DataRelation("Auftrag mit Positionen", ColAuftrag, ColPos)
                ds.Relations.Add(relationAuftrUnterpositionen)

                Dim ColTermin As DataColumn = ds.Tables("Termin").Columns("AuftragNr")
                ColAuftrag = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrTermine As New DataRelation("Auftrag mit Terminen", ColAuftrag, ColTermin)
                ds.Relations.Add(relationAuftrTermine)

                Dim ColArbeitszeit As DataColumn = ds.Tables("Arbeitszeit").Columns("AuftragNr")
                Dim ColErfrBer As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftragArbeitszeit As New DataRelation("Auftrag mit Arbeitszeiten", ColErfrBer, ColArbeitszeit)
                ds.Relations.Add(relationAuftragArbeitszeit)

                Dim colStatusHis As DataColumn = ds.Tables("AuftragStatusHis").Columns("AuftragNr")
                Dim ColAuftrag1 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftragStatusHis As New DataRelation("Auftrag mit StatusHis", ColAuftrag1, colStatusHis)
                ds.Relations.Add(relationAuftragStatusHis)

                Dim ColAuftragAddData As DataColumn = ds.Tables("AuftragAddData").Columns("AuftragNr")
                Dim colAuftrag2 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAddData As New DataRelation("Auftrag Add Data", colAuftrag2, ColAuftragAddData)
                ds.Relations.Add(relationAddData)

                If KdnNr <> "" Then

                    Dim dtBelegHis As DataTable = KdnObj_FillHis(KdnNr, Objekt, Nr)
                    If Not dtBelegHis Is Nothing Then
                        If dtBelegHis.Rows.Count > 0 Then

                            ds.Tables.Add(dtBelegHis)
                            ds.Tables("BelegHis").Columns.Add("AuftragtextDurchgef")

                            Dim relColUpKdlHis As DataColumn
                            Dim relColParentKdlHis As DataColumn
                            relColUpKdlHis = ds.Tables("BelegHis").Columns("KdnNr")
                            relColParentKdlHis = ds.Tables("Auftrag").Columns("KdnNr")
                            Dim relationKundeBelegHris As New DataRelation("Auftrag mit Historie", relColParentKdlHis, relColUpKdlHis)
                            ds.Relations.Add(relationKundeBelegHris)
                        End If
                    End If
                End If

                If ds_EinfVar.Tables(0).Rows.Count > 0 Then
                    For Each row As DataRow In ds.Tables("Auftrag").Rows
                        row.BeginEdit()
                        row("AuftragText") = GetTextVarContent(ds_EinfVar, row, "AuftragText")
                        row("AuftragTextDurchgef") = GetTextVarContent(ds_EinfVar, row, "AuftragTextDurchgef")
                        row.EndEdit()
                    Next
                End If


                For Each row As DataRow In ds.Tables("Auftrag").Rows
                    row.BeginEdit()
                    row("AuftragText") = RemoveHTML_Tags(row("AuftragText").ToString)
                    row("AuftragTextDurchgef") = RemoveHTML_Tags(row("AuftragTextDurchgef").ToString)
                    row.EndEdit()
                Next

                For Each row As DataRow In ds.Tables("AuftragPos").Rows
                    row.BeginEdit()
                    row("Kurztext") = RemoveHTML_Tags(row("Kurztext").ToString)
                    row("Langtext") = RemoveHTML_Tags(row("Langtext").ToString)
                    row("KzGesperrt") = 1

                    If IsDBNull(row("PosGUID")) Then
                        Dim newGUID As System.Guid = System.Guid.NewGuid()
                        Dim _PosGUID As String = newGUID.ToString
                        Dim PosIDFirma As Long = 0
                        Long.TryParse(row("PosIDFirma").ToString(), PosIDFirma)
                        ' Report positions get their GUIDs written to WaBerichtPos in the Auftrag
                        ' catalog.
                        If WriteGuidToPosition("WaBerichtPos", PosIDFirma, _PosGUID) = True Then
                            row("PosGUID") = _PosGUID
                        End If
                    ElseIf row("PosGUID").ToString = "" Then
                        Dim newGUID As System.Guid = System.Guid.NewGuid()
                        Dim _PosGUID As String = newGUID.ToString
                        Dim PosIDFirma As Long = 0
                        Long.TryParse(row("PosIDFirma").ToString(), PosIDFirma)
                        If WriteGuidToPosition("WaBerichtPos", PosIDFirma, _PosGUID) = True Then
                            row("PosGUID") = _PosGUID
                        End If
                    End If
                    row.EndEdit()

                Next


                If Status <> "" Then ' Dadurch werden alle nicht abzuarbeitenden Aufträge automatisch gefiltert

                    Dim dataString As String = JsonConvert.SerializeObject(ds, Formatting.Indented)

                    ' File prefix WaAuftrag_; as above, WriteAllText leaves the compact JSON in
                    ' the file.
                    Dim myPath As String = getTempDirectory() & "\WaAuftrag_" & Nr & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                    File.AppendAllText(myPath, dataString)

                    File.WriteAllText(myPath, JsonConvert.SerializeObject(ds))

                    Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
                    Dim ausReq As New AuftragRequest

                    ausReq.AuftragNr = "W" & Nr
                    ausReq.Daten = dataString
                    ausReq.FirmaNr = Ws_Firma_User
                    ausReq.Status = Status
                    ausReq.StatusU = StatusU
                    ausReq.PW = Ws_Firma_PW
                    ausReq.MitarbeiterNr = MitarbNr.ToString

                    Dim ausResp As New AuftragResponse
                    ausResp = ITS.AuftragFromFirmaToServer(ausReq)
                    CType(ITS, ServiceModel.ICommunicationObject).Close()

                    If ausResp.ErrorNr <> 99 Then
                        MobilStatus_SetGesendetDate()
                        ' Sets Status on the WaBericht head in the Auftrag catalog.
                        WriteAuftragStatusGesendet(Nr, "WaBericht", "Mobil gesendet")
                        Return True
                    Else
                        WriteErrorLog(ausResp.ErrorText)
                    End If

                End If
            Catch ex As Exception
                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                Exit Function
            End Try


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Exports one BuO_Auftrag with the same overall flow. The key is the unprefixed number,
    ''' returned as AuftragNr by every query, and material positions form an extra AuftragPosMat
    ''' table. The order text is composed from Bereich, Raum, Inventar and Schaden, and on success
    ''' the head's Mobilstatus column is set.
    ''' </summary>
    Private Function CreateJsonFile_BuoAuftrag(ByVal Nr As String) As Boolean

        Try

            Dim SqlAuftrag As String = ""
            Dim SqlPositionen As String = ""
            Dim SqlPosMat As String = ""
            Dim SqlTermin As String = ""
            Dim SqlArbeitsbericht As String = ""
            Dim SqlStatusHis As String = ""


            ' Aliases map the BuO columns onto the fields of the other exports. Stoerungsart
            ' becomes Kategorie, Etage becomes Montagestelle, StatusAbarbeitung becomes Status,
            ' and Status becomes StatusU.
            SqlAuftrag = "SELECT Nr as AuftragNr, Datumeingang as Datum, TerminEnde as AbgeschlossenDat, Stoerungsart AS Kategorie, Bemerkungen AS AuftragTextDurchgef, " _
                & "StatusBemerkungen AS Notiz, Sachbearbeiter, MitarbNr, AnfName AS AuftragErteiltDurch, AnfTel as AuftragErteiltDurchTel , KundenNr , Matchcode as KdnSuchbegriff, Name1 as KdnName1, Name2 as KdnName2, Name3 as KdnName3, " _
                & "Straße as KdnStrasse, `P-PLZ` as KdnPLZ, `P-Ort` as KdnOrt, Ansprechpartner as KdnAnsprechpartner, Objekt, KzNotfall AS Notfall, Etage AS Montagestelle, " _
                & "ObjMatchcode as ObjSuchbegriff, ObjName1, ObjName2, ObjName3, ObjStrasse, `ObjP-PLZ` as ObjPLZ, `ObjP-Ort` as ObjOrt, " _
                & "ObjAnsprechpartner, ObjID,  StatusAbarbeitung AS Status, Status AS StatusU, StatusDatumZeit, Wiedervorlage, Bereich, Raum, Inventar, Schaden " _
                & " FROM BuO_Auftrag WHERE Nr = " & CInt(Nr)

            SqlPositionen = "SELECT Nr AS AuftragNr, PosID AS PosIDFirma, PosNrInt, PosNr, IdentNr, Text AS Kurztext, Textspeicher AS Langtext, VPE, ME, Menge, PosAufschlag AS Aufschlag, PosVK AS VK, PosGUID" _
                & " FROM Buo_AuftragPos " _
                & " WHERE Nr = " & CInt(Nr)
            ' Only material rows with Posart 'Normal' are taken, and their ID serves as
            ' PosIDFirma.
            SqlPosMat = "SELECT Nr AS AuftragNr, ID AS PosIDFirma, PosArt, IdentNr, Text AS Kurztext, Textspeicher AS Langtext, VPE, ME, Menge, EKMat" _
                & " FROM Buo_AuftragPosMat " _
                & " WHERE Posart = 'Normal' AND  Nr = " & CInt(Nr)

            SqlTermin = "SELECT GUID AS TerminGUID, MitarbeiterNr as MitarbNr, CONCAT(DATE_FORMAT(VonDatum, '%Y-%m-%d'), 'T', DATE_FORMAT(VonZeit,'%H:%i:%s')) AS VonDatumZeit, CONCAT(DATE_FORMAT(BisDatum, '%Y-%m-%d'), 'T', DATE_FORMAT(BisZeit,'%H:%i:%s')) AS BisDatumZeit, Suchbegriff, Beschreibung, MeldeDatumZeit, LastUpdated, BelegNr AS AuftragNr" _
                & " FROM KalenderTermine " _
                & " WHERE Belegart = 'BuO_Auftrag' AND BelegNr = " & CInt(Nr)

            SqlArbeitsbericht = "SELECT GUID AS ArbeitszeitGUID, BelegNr AS AuftragNr, MitarbeiterNr AS MitarbNr, CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(VonZeit,'%H:%i:%s')) AS VonDatumZeit,  CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(BisZeit,'%H:%i:%s')) AS BisDatumZeit , CONCAT(DATE_FORMAT(Datum, '%Y-%m-%d'), 'T', DATE_FORMAT(Pause,'%H:%i:%s')) AS Pause,  Stunden, Arbeiten, LohnartNr" _
                & " FROM Arbeitsbericht " _
                & " WHERE Belegart = 'BuO_Auftrag' AND BelegNr = " & CInt(Nr)

            SqlStatusHis = "SELECT Nr AS AuftragNr, StatusAbarbeitung AS Status, Status AS StatusU, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Stoerungsart AS Kategorie " _
            & " FROM BuO_AuftragStatusHistorie " _
            & " WHERE Nr = " & CInt(Nr)

            Dim sConnSpoolAuftrag As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";" & "port=" & Port & ";"
            Dim connAuftrag As New MySqlConnection(sConnSpoolAuftrag)
            Dim sConnSpoolAdressen As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Adressen & ";" & "port=" & Port & ";"
            Dim connAdressen As New MySqlConnection(sConnSpoolAdressen)
            Dim sConnSpoolArbeit As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Arbeit & ";" & "port=" & Port & ";"
            Dim connArbeit As New MySqlConnection(sConnSpoolArbeit)

            Dim ds As New DataSet
            Dim KdnNr As String = ""
            Dim Objekt As String = ""
            Dim Status As String = ""
            Dim StatusU As String = ""

            Using connAuftrag
                Try
                    connAuftrag.Open()
                    AddToDS(ds, "Auftrag", connAuftrag, SqlAuftrag)
                    AddToDS(ds, "AuftragPos", connAuftrag, SqlPositionen)
                    AddToDS(ds, "AuftragPosMat", connAuftrag, SqlPosMat)
                    AddToDS(ds, "AuftragStatusHis", connAuftrag, SqlStatusHis)
                Catch ex As Exception
                    If connAuftrag.State <> ConnectionState.Closed Then connAuftrag.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connAuftrag.Close()
            End Using

            Using connAdressen
                Try
                    connAdressen.Open()
                    AddToDS(ds, "Termin", connAdressen, SqlTermin)
                Catch ex As Exception
                    If connAdressen.State <> ConnectionState.Closed Then connAdressen.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connAdressen.Close()
            End Using

            Using connArbeit
                Try
                    connArbeit.Open()
                    AddToDS(ds, "Arbeitszeit", connArbeit, SqlArbeitsbericht)
                Catch ex As Exception
                    If connArbeit.State <> ConnectionState.Closed Then connArbeit.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                End Try
                connArbeit.Close()
            End Using
            ' "BuO" gives the AddData key the integer type used for the unprefixed key.
            ds.Tables.Add(AuftragAddData(Nr, "BuO"))

            Try
                ds.Tables("Auftrag").Columns.Add("ObjLaengengrad")
                ds.Tables("Auftrag").Columns.Add("ObjBreitengrad")

                ds.Tables("Auftrag").Columns.Add("KzGesperrt")
                ds.Tables("Auftrag").Columns.Add("AuftragTyp")
                ds.Tables("Auftrag").Columns.Add("SachbearbeiterTel")
                ds.Tables("Auftrag").Columns.Add("Projekt")
                ds.Tables("Auftrag").Columns.Add("MitarbText")
                ds.Tables("Auftrag").Columns.Add("KdnAnrede")
                ds.Tables("Auftrag").Columns.Add("KdnTel1")
                ds.Tables("Auftrag").Columns.Add("KdnTel2")
                ds.Tables("Auftrag").Columns.Add("KdnTel3")
                ds.Tables("Auftrag").Columns.Add("KdnMail")
                ds.Tables("Auftrag").Columns.Add("ObjAnrede")
                ds.Tables("Auftrag").Columns.Add("ObjTel1")
                ds.Tables("Auftrag").Columns.Add("ObjTel2")
                ds.Tables("Auftrag").Columns.Add("ObjTel3")
                ds.Tables("Auftrag").Columns.Add("ObjMail")

                ' These columns exist in the Auftrag and WaBericht heads but not in the BuO query.
                ' ArtikelTreeID, KzNotfall and AuftragText are filled below; the others stay
                ' empty, as do Projekt and the Kdn contact columns.
                ds.Tables("Auftrag").Columns.Add("AuftragGUID")
                ds.Tables("Auftrag").Columns.Add("LastUpdateMobil")
                ds.Tables("Auftrag").Columns.Add("LastUpdateFirma")
                ds.Tables("Auftrag").Columns.Add("NrTempMobil")
                ds.Tables("Auftrag").Columns.Add("KzNotfall")
                ds.Tables("Auftrag").Columns.Add("ArtikelTreeID")
                ds.Tables("Auftrag").Columns.Add("AuftragText")


                ds.Tables("Auftrag").Columns.Add("KdnNr", System.Type.GetType("System.String"))

                Dim MitarbNr As Integer = 0
                For Each row As DataRow In ds.Tables("Auftrag").Rows
                    row.BeginEdit()
                    row("AuftragTyp") = "B"
                    row("SachbearbeiterTel") = GetValueFromTable("Sachbearbeiter", "Tel", "Name = '" & MySqlHelper.EscapeString(row("Sachbearbeiter").ToString) & "'", MySQL_DB_Adressen)

                    Integer.TryParse(row("MitarbNr").ToString, MitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & MitarbNr, MySQL_DB_Adressen)

                    ' Example: Bereich "Keller", Raum "K2", Inventar "Pumpe" and Schaden "undicht"
                    ' give "Keller - K2 - Pumpe", a line break, then "undicht". NULL parts become
                    ' "" and leave their separators.
                    row("AuftragText") = row("Bereich").ToString & " - " & row("Raum").ToString & " - " & row("Inventar").ToString & vbCrLf & row("Schaden").ToString

                    Dim ObjID As Integer = 0
                    Integer.TryParse(row("ObjID").ToString, ObjID)
                    row("ObjAnrede") = GetValueFromTable("KdnObj", "ObjAnrede", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel1") = GetValueFromTable("KdnObj", "ObjTel1", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel2") = GetValueFromTable("KdnObj", "ObjTel2", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjTel3") = GetValueFromTable("KdnObj", "ObjTel3", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjMail") = GetValueFromTable("KdnObj", "ObjTel4", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjLaengengrad") = GetValueFromTable("KdnObj", "ObjLaengengrad", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    row("ObjBreitengrad") = GetValueFromTable("KdnObj", "ObjBreitengrad", "ObjID = " & ObjID, MySQL_DB_Adressen)
                    Dim KdnID As Long = 0
                    ' A customer number that is not a whole number looks up Kdn row 0.
                    Long.TryParse(row("KundenNr").ToString, KdnID)
                    row("ArtikelTreeID") = GetValueFromTable("Kdn", "ArtikelTreeID", "Nr = " & KdnID, MySQL_DB_Adressen)

                    row("KdnNr") = row("KundenNr").ToString
                    KdnNr = row("KdnNr").ToString

                    Objekt = row("Objekt").ToString

                    ' The Notfall flag becomes KzNotfall 1 or 0; NULL leaves KzNotfall empty.
                    If Not IsDBNull(row("Notfall")) Then
                        If (row("Notfall") = True) Then
                            row("KzNotfall") = 1
                        End If
                        If (row("Notfall") = False) Then
                            row("KzNotfall") = 0
                        End If
                    End If

                    If Not IsDBNull(row("Status")) Then Status = row("Status").ToString
                    If Not IsDBNull(row("StatusU")) Then
                        StatusU = row("StatusU").ToString

                        If StatusU = "-" Then
                            StatusU = ""
                            row("StatusU") = ""
                        End If
                    End If
                    row.EndEdit()
                Next

                ' Helper and source columns are removed after the loop that reads them; KundenNr
                ' stays in the BuO head.
                ds.Tables("Auftrag").Columns.Remove("ObjID")
                ds.Tables("Auftrag").Columns.Remove("Notfall")
                ds.Tables("Auftrag").Columns.Remove("Bereich")
                ds.Tables("Auftrag").Columns.Remove("Raum")
                ds.Tables("Auftrag").Columns.Remove("Inventar")
                ds.Tables("Auftrag").Columns.Remove("Schaden")

                ' Both position tables receive the position columns the BuO queries lack, such as
                ' PosID, TitelID, EK, PosNrInt and PosNr. All stay empty except KzGesperrt, which
                ' is set to 1 later.
                ds.Tables("AuftragPos").Columns.Add("KzGesperrt")
                ds.Tables("AuftragPos").Columns.Add("PosID")
                ds.Tables("AuftragPos").Columns.Add("TitelID")
                ds.Tables("AuftragPos").Columns.Add("EK")

                ds.Tables("AuftragPosMat").Columns.Add("PosID")
                ds.Tables("AuftragPosMat").Columns.Add("KzGesperrt")
                ds.Tables("AuftragPosMat").Columns.Add("PosNrInt")
                ds.Tables("AuftragPosMat").Columns.Add("PosNr")


                ds.Tables("Termin").Columns.Add("MitarbText")
                ds.Tables("Termin").Columns.Add("KzGanztaegig")
                ds.Tables("Termin").Columns.Add("Ort")

                ' The BuO appointment and work-time queries already return AuftragNr, so only the
                ' employee name is added.
                For Each row As DataRow In ds.Tables("Termin").Rows
                    Dim TerminMitarbNr As Integer = 0
                    Integer.TryParse(row("MitarbNr").ToString, TerminMitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & TerminMitarbNr, MySQL_DB_Adressen)
                Next

                ds.Tables("Arbeitszeit").Columns.Add("AuftragTextDurchgef")
                ds.Tables("Arbeitszeit").Columns.Add("MitarbText")

                For Each row As DataRow In ds.Tables("Arbeitszeit").Rows
                    Dim ZeitMitarbNr As Integer = 0
                    Integer.TryParse(row("MitarbNr").ToString, ZeitMitarbNr)
                    row("MitarbText") = GetValueFromTable("Mitarb", "Name1", "Nr = " & ZeitMitarbNr, MySQL_DB_Adressen)
                Next

                Dim ColPos As DataColumn = ds.Tables("AuftragPos").Columns("AuftragNr")
                Dim ColAuftrag As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrUnterpositionen As New DataRelation("Auftrag mit Positionen", ColAuftrag, ColPos)
                ds.Relations.Add(relationAuftrUnterpositionen)

                ' Material positions get their own relation to the head, keyed on the same
                ' unprefixed number.
                Dim colPosMat As DataColumn = ds.Tables("AuftragPosMat").Columns("AuftragNr")
                Dim colAuftrag2 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrUnterMatPositionen As New DataRelation("Auftrag mit Mat-Positionen", colAuftrag2, colPosMat)

                ds.Relations.Add(relationAuftrUnterMatPositionen)

                Dim ColTermin As DataColumn = ds.Tables("Termin").Columns("AuftragNr")
                ColAuftrag = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftrTermine As New DataRelation("Auftrag mit Terminen", ColAuftrag, ColTermin)
                ds.Relations.Add(relationAuftrTermine)

                Dim ColArbeitszeit As DataColumn = ds.Tables("Arbeitszeit").Columns("AuftragNr")
                Dim ColErfrBer As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftragArbeitszeit As New DataRelation("Auftrag mit Arbeitszeiten", ColErfrBer, ColArbeitszeit)
                ds.Relations.Add(relationAuftragArbeitszeit)

                Dim colStatusHis As DataColumn = ds.Tables("AuftragStatusHis").Columns("AuftragNr")
                Dim ColAuftrag1 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAuftragStatusHis As New DataRelation("Auftrag mit StatusHis", ColAuftrag1, colStatusHis)
                ds.Relations.Add(relationAuftragStatusHis)

                Dim ColAuftragAddData As DataColumn = ds.Tables("AuftragAddData").Columns("AuftragNr")
                Dim colAuftrag3 As DataColumn = ds.Tables("Auftrag").Columns("AuftragNr")
                Dim relationAddData As New DataRelation("Auftrag Add Data", colAuftrag3, ColAuftragAddData)
                ds.Relations.Add(relationAddData)

                If KdnNr <> "" Then

                    Dim dtBelegHis As DataTable = KdnObj_FillHis(KdnNr, Objekt, Nr)
                    If Not dtBelegHis Is Nothing Then
                        If dtBelegHis.Rows.Count > 0 Then

                            ds.Tables.Add(dtBelegHis)
                            ds.Tables("BelegHis").Columns.Add("AuftragtextDurchgef")

                            Dim relColUpKdlHis As DataColumn
                            Dim relColParentKdlHis As DataColumn
                            relColUpKdlHis = ds.Tables("BelegHis").Columns("KdnNr")
                            relColParentKdlHis = ds.Tables("Auftrag").Columns("KdnNr")
                            Dim relationKundeBelegHris As New DataRelation("Auftrag mit Historie", relColParentKdlHis, relColUpKdlHis)
                            ds.Relations.Add(relationKundeBelegHris)
                        End If
                    End If
                End If

                If ds_EinfVar.Tables(0).Rows.Count > 0 Then
                    For Each row As DataRow In ds.Tables("Auftrag").Rows
                        row.BeginEdit()
                        row("AuftragText") = GetTextVarContent(ds_EinfVar, row, "AuftragText")
                        row("AuftragTextDurchgef") = GetTextVarContent(ds_EinfVar, row, "AuftragTextDurchgef")
                        row.EndEdit()
                    Next
                End If


                For Each row As DataRow In ds.Tables("Auftrag").Rows
                    row.BeginEdit()
                    row("AuftragText") = RemoveHTML_Tags(row("AuftragText").ToString)
                    row("AuftragTextDurchgef") = RemoveHTML_Tags(row("AuftragTextDurchgef").ToString)
                    row.EndEdit()
                Next

                For Each row As DataRow In ds.Tables("AuftragPos").Rows
                    row.BeginEdit()
                    row("Kurztext") = RemoveHTML_Tags(row("Kurztext").ToString)
                    row("Langtext") = RemoveHTML_Tags(row("Langtext").ToString)
                    row("KzGesperrt") = 1

                    If IsDBNull(row("PosGUID")) Then
                        Dim newGUID As System.Guid = System.Guid.NewGuid()
                        Dim _PosGUID As String = newGUID.ToString
                        Dim PosIDFirma As Long = 0
                        Long.TryParse(row("PosIDFirma").ToString(), PosIDFirma)
                        If WriteGuidToPosition("BuO_AuftragPos", PosIDFirma, _PosGUID) = True Then
                            row("PosGUID") = _PosGUID
                        End If
                    ElseIf row("PosGUID").ToString = "" Then
                        Dim newGUID As System.Guid = System.Guid.NewGuid()
                        Dim _PosGUID As String = newGUID.ToString
                        Dim PosIDFirma As Long = 0
                        Long.TryParse(row("PosIDFirma").ToString(), PosIDFirma)
                        If WriteGuidToPosition("BuO_AuftragPos", PosIDFirma, _PosGUID) = True Then
                            row("PosGUID") = _PosGUID
                        End If
                    End If
                    row.EndEdit()

                Next

                ' Material positions get the HTML stripping and the lock flag, but no GUID
                ' handling.
                For Each row As DataRow In ds.Tables("AuftragPosMat").Rows
                    row.BeginEdit()
                    row("Kurztext") = RemoveHTML_Tags(row("Kurztext").ToString)
                    row("Langtext") = RemoveHTML_Tags(row("Langtext").ToString)
                    row("KzGesperrt") = 1
                    row.EndEdit()

                Next

                If Status <> "" Then ' Dadurch werden alle nicht abzuarbeitenden Aufträge automatisch gefiltert

                    Dim dataString As String = JsonConvert.SerializeObject(ds, Formatting.Indented)

                    Dim myPath As String = getTempDirectory() & "\BuOAuftrag_" & Nr & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                    File.AppendAllText(myPath, dataString)

                    File.WriteAllText(myPath, JsonConvert.SerializeObject(ds))

                    Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
                    Dim ausReq As New AuftragRequest

                    ' The number is sent without a prefix, matching the key inside the JSON.
                    ausReq.AuftragNr = Nr
                    ausReq.Daten = dataString
                    ausReq.FirmaNr = Ws_Firma_User
                    ausReq.Status = Status
                    ausReq.StatusU = StatusU
                    ausReq.PW = Ws_Firma_PW
                    ausReq.MitarbeiterNr = MitarbNr.ToString

                    Dim ausResp As New AuftragResponse
                    ausResp = ITS.AuftragFromFirmaToServer(ausReq)
                    CType(ITS, ServiceModel.ICommunicationObject).Close()

                    If ausResp.ErrorNr <> 99 Then
                        MobilStatus_SetGesendetDate()
                        ' Sets Mobilstatus on the BuO_Auftrag head.
                        WriteAuftragStatusGesendet(Nr, "BuO_Auftrag", "Mobil gesendet")
                        Return True
                    Else
                        WriteErrorLog(ausResp.ErrorText)
                    End If

                End If
            Catch ex As Exception
                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                Exit Function
            End Try


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Replaces each {VarName} listed in EinfVarFormat with the same-named column of the row. For
    ''' example, "Zugang über {ObjName1}" with ObjName1 "Halle 3" gives "Zugang über Halle 3".
    ''' Placeholders whose column is missing or NULL stay in the text. An exception returns "", and
    ''' the caller stores that as the text.
    ''' </summary>
    Function GetTextVarContent(ByVal dsEinf As DataSet, ByVal row As DataRow, ByVal Textart As String) As String

        Try

            Dim TextVar As String = row(Textart).ToString

            For Each EinfRow As DataRow In dsEinf.Tables("EinfVarFormat").Rows
                Dim VarName As String = EinfRow("VarName").ToString
                ' Replace changes every occurrence of the placeholder in one step.
                If TextVar.Contains("{" & VarName & "}") Then
                    If row.Table.Columns.Contains(VarName) Then
                        If Not IsDBNull(row(VarName)) Then
                            Dim VarInhalt As String = row(VarName).ToString
                            TextVar = TextVar.Replace("{" & VarName & "}", VarInhalt)
                        End If
                    End If
                End If
            Next

            Return TextVar


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Returns at most nLen leading characters, clamping to the text length, so sLeft("abc", 5)
    ''' gives "abc". A negative nLen throws into the catch, which logs and returns Nothing.
    ''' </summary>
    Function sLeft(ByVal sText As String, ByVal nLen As Integer) As String
        Try
            If nLen > sText.Length Then nLen = sText.Length
            Return sText.Substring(0, nLen)
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)

        End Try
    End Function
    ''' <summary>
    ''' Builds the document history for one customer and object. For each document type enabled in
    ''' the settings, it reads that type's recent documents from their catalog, collects each
    ''' document's position texts and adds one summary row to dt_His. Returns a copy of dt_His, or
    ''' Nothing when history is switched off, the customer number is not positive, or any query
    ''' fails.
    ''' </summary>
    Function KdnObj_FillHis(ByVal lKundenNr As Long, ByVal sObjekt As String, ByVal AuftragNr As String) As DataTable

        Try

            Dim sFilter As String = ""

            Dim BelegArtList As List(Of String) = BelegHis_GetConfig()
            If BelegArtList.Count <= 0 Then
                Return Nothing
            End If

            If lKundenNr <= 0 Then
                Return Nothing
            End If
            ' With neither flag set nothing is searched; with both set no ProjektID condition is
            ' added.
            If bTaglohn = False And bProjekt = False Then
                Return Nothing
            End If

            ' Example: Taglohn only, customer 123 and object "Halle" give "ProjektID < 10 AND
            ' KundenNr = 123 AND Objekt = 'Halle'".
            If bTaglohn = True And bProjekt = False Then sFilter = "ProjektID < 10"
            If bTaglohn = False And bProjekt = True Then sFilter = "ProjektID >= 10"
            If bTaglohn = True And bProjekt = True Then
            End If

            If lKundenNr <> 0 Then
                If sFilter <> "" Then sFilter = sFilter & " AND KundenNr = " & lKundenNr Else sFilter = "KundenNr = " & lKundenNr
            End If
            If sObjekt <> "" Then
                ' Object names go into a quoted literal and are escaped. An empty object adds no
                ' condition, so all of the customer's documents qualify.
                If sFilter <> "" Then sFilter = sFilter & " AND Objekt = '" & MySqlHelper.EscapeString(sObjekt) & "'" Else sFilter = "Objekt = '" & MySqlHelper.EscapeString(sObjekt) & "'"
            End If


            ' Clear removes the previous order's rows from the shared table, which is why the
            ' method returns a copy at the end.
            dt_His.Clear()
            dt_His.TableName = "BelegHis"

            Try
                For Each sTable As String In BelegArtList
                    Dim sKatalog As String = ""
                    ' sTable selects the catalog and is also the table name. The positions query
                    ' appends "Titel" and "Pos", e.g. Rechnung, RechnungTitel and RechnungPos.
                    Select Case sTable

                        Case "Angebot"
                            sKatalog = MySQL_DB_Angebot
                        Case "Auftrag"
                            sKatalog = MySQL_DB_Auftrag
                        Case "Rechnung"
                            sKatalog = MySQL_DB_Rechnung
                        Case "Lieferschein"
                            sKatalog = MySQL_DB_Lieferschein
                        Case "Gutschrift"
                            sKatalog = MySQL_DB_Gutschrift
                        Case "Bestell"
                            sKatalog = MySQL_DB_Bestellung
                        Case "WaBericht"
                            sKatalog = MySQL_DB_WaBericht
                    End Select

                    If sKatalog = "" Then Debug.Print("stop")

                    Dim ConnTitel As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & sKatalog & ";" & "port=" & Port & ";"
                    Dim ConnPosTitel As New MySqlConnection(ConnTitel)
                    Dim CmdTitel As New MySqlCommand
                    Dim DaTitel As New MySqlDataAdapter
                    Dim DtTitel As New DataTable
                    Dim DtPos As New DataTable

                    Try
                        Using ConnPosTitel
                            ConnPosTitel.Open()
                            CmdTitel.Connection = ConnPosTitel
                            If sFilter <> "" Then
                                CmdTitel.CommandText = "SELECT * FROM " & sTable & " WHERE " & sFilter & " AND Datum > @Datum"
                            Else
                                CmdTitel.CommandText = "SELECT * FROM " & sTable & " WHERE Datum > @Datum"
                            End If
                            ' The cut-off is passed as a parameter; with lTage 30, only documents
                            ' dated after this moment minus 30 days count.
                            CmdTitel.Parameters.Add("@Datum", MySqlDbType.DateTime).Value = Now.AddDays(-lTage)
                            DaTitel.SelectCommand = CmdTitel
                            DaTitel.Fill(DtTitel)
                            ConnPosTitel.Close()
                        End Using

                        ' For each document, a second query fetches its positions through the
                        ' title table, ordered by title and PosID, reusing the same command and
                        ' adapter.
                        For Each Dr As DataRow In DtTitel.Rows
                            Using ConnPosTitel
                                ConnPosTitel.Open()
                                CmdTitel.Connection = ConnPosTitel
                                CmdTitel.CommandText = "SELECT DISTINCTROW " & sTable & "Titel.Nr, " & sTable & "Pos.* FROM " & sTable & "Titel INNER JOIN " & sTable & "Pos ON " & sTable & "Titel.TiteliD = " & sTable & "Pos.TiteliD " _
                                    & " WHERE Nr = " & CInt(Dr("Nr")) _
                                    & " ORDER BY " & sTable & "Titel.Nr, " & sTable & "Pos.TiteliD, " & sTable & "Pos.PosiD"
                                DaTitel.SelectCommand = CmdTitel
                                DtPos.Clear()
                                DaTitel.Fill(DtPos)
                                ConnPosTitel.Close()
                            End Using

                            Dim row As DataRow = dt_His.NewRow

                            ' AuftragNr holds the exported order's number as passed in, without
                            ' prefix. BelegartNr combines type and number, e.g. "Rechnung 815".
                            row("AuftragNr") = AuftragNr
                            row("BelegartNr") = sTable & " " & Dr("Nr").ToString
                            row("KdnNr") = Dr("KundenNr").ToString
                            row("Objekt") = Dr("Objekt").ToString
                            row("Datum") = Dr("Datum")


                            row("MitarbNr") = Dr("MitarbNr").ToString

                            Dim TextPos As String = ""

                            For Each drPos As DataRow In DtPos.Rows
                                ' Each position becomes one line "Menge ME Text", e.g. "2 Stk
                                ' Ventil" followed by CRLF.
                                TextPos = TextPos & drPos("Menge").ToString & " " & drPos("ME").ToString & " " & drPos("Text").ToString.Trim & vbCrLf
                            Next
                            ' Texts of 32,768 characters or more are cut to the first 32,768 and
                            ' end with a notice line; a 40,000-character text loses its last 7,232
                            ' characters.
                            If TextPos.Length >= 32768 Then TextPos = sLeft(TextPos, 32768) & vbCrLf & "... Die folgenden Positionen werden nicht mehr dargestellt ..."

                            row("Postexte") = RemoveHTML_Tags(TextPos)
                            row("AuftragText") = RemoveHTML_Tags(Dr("Vortext").ToString)

                            row("Notiz") = Dr("Notiz").ToString

                            dt_His.Rows.Add(row)

                        Next

                    Catch ex As Exception
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        ' A failure in any one document type discards the whole history for this
                        ' order.
                        Return Nothing
                    End Try

                Next
            Catch ex As Exception
                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                Return Nothing
            End Try

            ' A DataTable can belong to only one DataSet, and dt_His is refilled for the next
            ' order. The copy is what the caller adds to the order's DataSet.
            Return dt_His.Copy()

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' Lists the enabled history types in a fixed order: Auftrag, Rechnung, Angebot, Lieferschein,
    ''' Gutschrift, WaBericht. An empty list makes KdnObj_FillHis return Nothing.
    ''' </summary>
    Private Function BelegHis_GetConfig() As List(Of String)

        Try

            Dim BelegArtList As New List(Of String)

            If BelegHis_Auftrag = True Then BelegArtList.Add("Auftrag")
            If BelegHis_Rechnung = True Then BelegArtList.Add("Rechnung")
            If BelegHis_Angebot = True Then BelegArtList.Add("Angebot")
            If BelegHis_Lieferschein = True Then BelegArtList.Add("Lieferschein")
            If BelegHis_Gutschrift = True Then BelegArtList.Add("Gutschrift")
            If BelegHis_WaBericht = True Then BelegArtList.Add("WaBericht")

            Return BelegArtList

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Writes the current time into Gesendet of the spool row MobilSpool_ID, which removes that row
    ''' from GetMobilSpool's selection. Returns True only when the UPDATE ran; a failure to open the
    ''' connection reaches the outer catch and gives False.
    ''' </summary>
    Private Function MobilStatus_SetGesendetDate() As Boolean

        Try

            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Projekt & ";" & "port=" & Port & ";"

            Dim ConnSpool As New MySqlConnection(sConnSpool)

            Dim bOk As Boolean = False

            Using ConnSpool
                Dim sSql As String
                sSql = "UPDATE MobilSpool SET Gesendet = @Gesendet WHERE ID = @ID"

                Using cmd As New MySqlCommand(sSql, ConnSpool)
                    cmd.Parameters.AddWithValue("@ID", MobilSpool_ID)
                    ' Gesendet receives the current DateTime of the worker's machine.
                    cmd.Parameters.AddWithValue("@Gesendet", Now)
                    ConnSpool.Open()
                    Try
                        cmd.ExecuteNonQuery()
                        bOk = True
                    Catch ex As Exception
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    End Try
                    cmd.Dispose()
                    ConnSpool.Close()
                End Using
            End Using

            If bOk = True Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends one stored document file. It reads the file's DokumentDateien row from the Briefe
    ''' catalog by DateiNr, embeds the file content as Base64 and posts the compact JSON with the
    ''' order key the file belongs to. Unlike the order exports there is no status check; an ErrorNr
    ''' other than 99 returns True.
    ''' </summary>
    Private Function CreateJsonFile_Dokumente(ByVal Nr As String) As Boolean

        Try

            Dim SqlDokumente As String = ""
            ' Nr is the text DateiNr, so it is escaped and quoted; it is also returned under the
            ' name DateiGUID.
            SqlDokumente = "SELECT DateiNr AS DateiGUID, Belegart, BelegNr , DateiBez, DateiEndung, MitarbNr, CONCAT(DATE_FORMAT(DatumZeit, '%Y-%m-%d'), 'T', DATE_FORMAT(DatumZeit,'%H:%i:%s')) AS DatumZeit, DateiKByte, DateiName " _
                & "FROM DokumentDateien " _
                & "WHERE DateiNr = '" & MySqlHelper.EscapeString(Nr) & "'"

            Dim sConnSpoolDokumente As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB_Briefe & ";" & "port=" & Port & ";"
            Dim connDokumente As New MySqlConnection(sConnSpoolDokumente)

            Dim ds As New DataSet
            Dim MitarbNr As Long = 0
            Dim sAuftragNr As String = ""

            Using connDokumente
                Using cmd As New MySqlCommand(SqlDokumente, connDokumente)
                    Try
                        connDokumente.Open()
                        AddToDS(ds, "DokumentDatei", connDokumente, SqlDokumente)
                        connDokumente.Close()

                        ds.Tables("DokumentDatei").Columns.Add("Daten")
                        ds.Tables("DokumentDatei").Columns.Add("AuftragNr")


                        For Each row As DataRow In ds.Tables("DokumentDatei").Rows
                            row.BeginEdit()
                            Dim sBelegart As String = row("Belegart").ToString
                            ' The order key uses the same prefixes as the order exports, so a
                            ' document of order 4711 is linked to "A4711". Other Belegart values
                            ' leave AuftragNr NULL, and the request then carries "".
                            Select Case sBelegart
                                Case "WaBericht"
                                    row("AuftragNr") = "W" & row("BelegNr").ToString
                                Case "BuO_Auftrag"
                                    row("AuftragNr") = row("BelegNr").ToString
                                Case "Auftrag"
                                    row("AuftragNr") = "A" & row("BelegNr").ToString
                            End Select

                            ' Reads DatenPfad\Dokumente\DateiName wholly into memory. A missing
                            ' file throws into the catch, and the document is not sent.
                            row("Daten") = ConvertFileToBase64(DatenPfad & "Dokumente\" & row("DateiName").ToString)
                            row.EndEdit()
                            ' MitarbNr and the order key come from the last row; the query by
                            ' DateiNr normally returns one row.
                            If Not IsDBNull(row("MitarbNr")) Then Long.TryParse(row("MitarbNr").ToString, MitarbNr)
                            If Not IsDBNull(row("AuftragNr")) Then sAuftragNr = row("AuftragNr").ToString
                        Next


                    Catch ex As Exception
                        If connDokumente.State <> ConnectionState.Closed Then connDokumente.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return False
                    End Try
                End Using
            End Using

            ' No indentation here; this compact text is both sent and written to the file.
            Dim dataString As String = JsonConvert.SerializeObject(ds)
            Debug.Print(dataString)
            Dim myPath As String = getTempDirectory() & "\Dokumente_" & Nr & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
            File.AppendAllText(myPath, dataString)

            File.WriteAllText(myPath, JsonConvert.SerializeObject(ds))


            Dim ITS As ITransferService = New TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)
            Dim DokuReq As New DokumentRequest

            DokuReq.DateiNr = Nr
            DokuReq.Daten = dataString
            DokuReq.AuftragNr = sAuftragNr
            DokuReq.FirmaNr = Ws_Firma_User
            DokuReq.PW = Ws_Firma_PW
            DokuReq.MitarbeiterNr = MitarbNr.ToString

            Dim ausResp As New DokumentResponse
            ausResp = ITS.DokumentFromFirmaToServer(DokuReq)
            CType(ITS, ServiceModel.ICommunicationObject).Close()

            If ausResp.ErrorNr <> 99 Then
                MobilStatus_SetGesendetDate()
                Return True
            Else
                WriteErrorLog(ausResp.ErrorText)
            End If

            Exit Function
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Strips tags with a lazy pattern and turns &amp;nbsp; into spaces, so
    ''' "&lt;p&gt;Hallo&amp;nbsp;Welt&lt;/p&gt;" gives "Hallo Welt". The dot does not match line
    ''' breaks, so a tag split across lines stays. Text like "a &lt; b &gt; c" loses "&lt; b &gt;"
    ''' and gives "a  c". On error it returns "".
    ''' </summary>
    Function RemoveHTML_Tags(ByVal txt As String) As String
        Try
            Dim ReturnVal As String = txt
            ReturnVal = Regex.Replace(ReturnVal, "<.*?>", "")
            ReturnVal = ReturnVal.Replace("&nbsp;", " ")
            Return ReturnVal

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Has no error handling of its own: a missing or locked file throws to the caller, whose catch
    ''' then drops that upload. The output has four characters per three bytes, rounded up.
    ''' </summary>
    Function ConvertFileToBase64(ByVal fileName As String) As String

        Return Convert.ToBase64String(IO.File.ReadAllBytes(fileName))
    End Function

    ''' <summary>
    ''' Runs "SELECT Field FROM Table WHERE Filter" on the given catalog and returns the first row's
    ''' value as text. It returns "" when no row matches, the value is NULL or the query fails, so
    ''' callers cannot tell these cases apart. Field must be a plain column name, because the result
    ''' is read back by that name.
    ''' </summary>
    Function GetValueFromTable(ByVal Table As String, ByVal Field As String, ByVal Filter As String, ByVal MySQL_DB As String) As String

        Try
            Dim Result As String
            Dim sConnSpool As String = "server=" & Server & ";" & "user=" & User & ";" & "pwd=" & PW & ";" & "database=" & MySQL_DB & ";" & "port=" & Port & ";"
            Dim ConnSpool As New MySqlConnection(sConnSpool)
            Dim dt As New DataTable
            Dim sSql As String

            sSql = "SELECT " & Field & " FROM " & Table & " WHERE " & Filter

            Using ConnSpool
                Dim da As MySqlDataAdapter
                Dim cmd As New MySqlCommand(sSql, ConnSpool)

                Try

                    ConnSpool.Open()

                    da = New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                    da.Dispose()
                    ConnSpool.Close()

                Catch ex As Exception
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return ""
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                End Try

            End Using
            ' Only the first row counts; the loop returns on its first pass.
            If dt.Rows.Count > 0 Then
                For Each Dr As DataRow In dt.Rows
                    If Not IsDBNull(Dr.Item(Field)) Then
                        Result = Dr.Item(Field).ToString
                        Return Result
                    Else
                        Return ""
                    End If
                Next
            Else
                Return ""
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Fills the query result into a table called Name, creating it if absent or appending to it
    ''' otherwise. The caller opens the connection, and Fill leaves an open connection open. A
    ''' failing query is logged and leaves no table, which callers notice only when they access it.
    ''' </summary>
    Sub AddToDS(ByVal DS As DataSet, ByVal Name As String, ByVal Conn As MySqlConnection, ByVal SQL As String)

        Try
            Dim da As New MySqlDataAdapter(SQL, Conn)
            da.Fill(DS, Name)
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same tag pattern as RemoveHTML_Tags, but without the &amp;nbsp; replacement and
    ''' without error handling.
    ''' </summary>
    Function RemoveHTML(ByVal Text As String) As String
        Return Regex.Replace(Text, "<.*?>", "")
    End Function

    Private Sub bw_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

    End Sub
    Private Sub bw_Completed(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub
    ''' <summary>
    ''' Returns TempPfad as stored by ExportDo.
    ''' </summary>
    Private Function getTempDirectory() As String
        Try

            Return TempPfad

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return ""

        End Try
    End Function
    ''' <summary>
    ''' Returns HandwerkPfad as stored by ExportDo.
    ''' </summary>
    Private Function getHandwerkDirectory() As String
        Try

            Return HandwerkPfad

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return ""

        End Try
    End Function


End Module
