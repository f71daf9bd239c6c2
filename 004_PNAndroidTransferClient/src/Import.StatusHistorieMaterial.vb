' Copies status-history and position rows from a DataTable into MySQL tables. For each row it
' first queries whether a matching row exists, then runs an INSERT or an UPDATE.
' ImportDo_SyncStatusHis keys rows by GUID in a <table>StatusAbarbeitungHis table, and
' ImportDo_SyncStatusHis_BuO keys them by Nr, StatusAbarbeitung and StatusDatumZeit in
' BuO_AuftragStatusHistorie. ImportDo_SyncAuftragPosMat either updates Menge of an existing PosMat
' row or hands the row to ImportDo_SyncAuftragPosMat_SyncGUID. Each function builds its connection
' string from the module-level Server, User, PW and MySQL_DB_Auftrag values and opens and closes
' the connection around every single command. Any exception is logged through WriteErrorLog and
' stops the loop at that row, so earlier rows stay written and later ones are not touched.
Imports MySql.Data.MySqlClient
Imports System.Globalization
Imports System.Text

Partial Module Import


    ''' <summary>
    ''' Writes each row of dt into AuftragStatusAbarbeitungHis or WaBerichtStatusAbarbeitungHis,
    ''' picked by SQL_TableName. Per row it cleans AuftragNr, looks up the GUID, reads the remaining
    ''' columns and then runs an INSERT when no row with that GUID exists, or an UPDATE otherwise.
    ''' dt must have the columns AuftragNr, GUID, Status, StatusU, StatusDatumZeit, Sachbearbeiter,
    ''' StatusBemerkungen, Wiedervorlage and Kategorie; a missing column throws from row.Item and
    ''' lands in the outer Catch.
    ''' </summary>
    Private Function ImportDo_SyncStatusHis(dt As DataTable, SQL_TableName As String)

        Try
            ' Only these two names are accepted because the name is concatenated into the lookup
            ' SELECT and selects one of the fixed INSERT and UPDATE strings below; any other value
            ' returns False before a connection is built.
            If SQL_TableName <> "Auftrag" AndAlso SQL_TableName <> "WaBericht" Then Return False

            Dim strConnection As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim strSQLSelect As String
            Dim AuftragID As String
            Dim GUID As String

            ' This one connection object is reused for every command of every row; each command
            ' opens it just before running and closes it right after.
            Dim myConnMySQL As New MySqlConnection(strConnection)
            Dim provider As CultureInfo = CultureInfo.InvariantCulture

            If Not dt Is Nothing Then
                For Each row As DataRow In dt.Rows

                    Using conn = myConnMySQL
                        'Nr gemacht
                        AuftragID = ""
                        ' A DBNull AuftragNr leaves AuftragID empty, and that empty value is then
                        ' written as Nr.
                        If Not IsDBNull(row.Item("AuftragNr")) Then AuftragID = row.Item("AuftragNr").ToString

                        Dim stringBuilder = New StringBuilder()

                        ' Char.IsLetter drops only letters, so digits, separators and spaces
                        ' survive: AuftragNr 'AB-1234' becomes '-1234', and 'A 12' becomes ' 12'.
                        For Each c As Char In AuftragID
                            If Char.IsLetter(c) = False Then
                                stringBuilder.Append(c)
                            End If
                        Next

                        AuftragID = stringBuilder.ToString

                        'GUID
                        GUID = ""
                        ' A GUID found in the matching StatusAbarbeitungHis table turns the write
                        ' into an UPDATE of that row.
                        strSQLSelect = "SELECT GUID FROM " & SQL_TableName & "StatusAbarbeitungHis WHERE GUID = @GUID"
                        Dim dt3 = New DataTable
                        Using MyCommand As New MySqlCommand(strSQLSelect, myConnMySQL)
                            ' The GUID is read here, inside the lookup, and the same value is
                            ' reused as the key of the later INSERT or UPDATE.
                            If Not IsDBNull(row.Item("GUID")) Then GUID = row.Item("GUID").ToString
                            MyCommand.Parameters.AddWithValue("@GUID", GUID)
                            Try
                                ' The connection is open only for this query and is closed again
                                ' right after Fill, so the write further down must open it anew.
                                myConnMySQL.Open()
                                Dim myDA As New MySqlDataAdapter(MyCommand)
                                Dim cb As New MySqlCommandBuilder(myDA)
                                myDA.Fill(dt3)
                                myDA.Dispose()
                                myConnMySQL.Close()
                            Catch ex As Exception
                                ' An open connection is closed before logging; the Return False
                                ' leaves all remaining rows of dt unprocessed.
                                If myConnMySQL.State = ConnectionState.Closed Then
                                Else
                                    myConnMySQL.Close()
                                End If
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                Return False
                            End Try
                        End Using


                        Dim Status As String = ""
                        If Not IsDBNull(row.Item("Status")) Then Status = row.Item("Status").ToString

                        Dim StatusU As String = ""
                        If Not IsDBNull(row.Item("StatusU")) Then StatusU = row.Item("StatusU").ToString

                        Dim StatusDatumZeit As DateTime = Nothing
                        ' ParseExact with InvariantCulture demands two-digit day and month, a
                        ' four-digit year and 24-hour time, joined by dots and colons; any other
                        ' text throws FormatException, which the outer Catch logs. A DBNull keeps
                        ' DateTime's default, DateTime.MinValue, and that value is written as is.
                        If Not IsDBNull(row.Item("StatusDatumZeit")) Then StatusDatumZeit = DateTime.ParseExact(row.Item("StatusDatumZeit").ToString, "dd.MM.yyyy HH:mm:ss", provider)

                        Dim Sachbearbeiter As String = ""
                        If Not IsDBNull(row.Item("Sachbearbeiter")) Then Sachbearbeiter = row.Item("Sachbearbeiter").ToString

                        Dim StatusBemerkungen As String = ""
                        If Not IsDBNull(row.Item("StatusBemerkungen")) Then StatusBemerkungen = row.Item("StatusBemerkungen").ToString

                        Dim Wiedervorlage As DateTime = Nothing
                        ' Same format, same exception path and same DateTime.MinValue fallback as
                        ' StatusDatumZeit.
                        If Not IsDBNull(row.Item("Wiedervorlage")) Then Wiedervorlage = DateTime.ParseExact(row.Item("Wiedervorlage").ToString, "dd.MM.yyyy HH:mm:ss", provider)

                        Dim Kategorie As String = ""
                        If Not IsDBNull(row.Item("Kategorie")) Then Kategorie = row.Item("Kategorie").ToString


                        ' An empty lookup result means no row with this GUID exists yet in the
                        ' chosen history table.
                        If dt3.Rows.Count = 0 Then
                            'insert
                            Select Case SQL_TableName
                                Case "Auftrag"
                                    ' The table names are fixed strings in each branch, but they
                                    ' match the name the lookup builds from SQL_TableName, so the
                                    ' lookup and the write hit the same table.
                                    strSQLSelect = "INSERT INTO AuftragStatusAbarbeitungHis (GUID, Nr, Status, StatusU, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Kategorie) VALUES (@GUID, @Nr, @Status, @StatusU, @StatusDatumZeit, @Sachbearbeiter, @StatusBemerkungen, @Wiedervorlage, @Kategorie)"
                                Case "WaBericht"
                                    strSQLSelect = "INSERT INTO WaBerichtStatusAbarbeitungHis (GUID, Nr, Status, StatusU, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Kategorie) VALUES (@GUID, @Nr, @Status, @StatusU, @StatusDatumZeit, @Sachbearbeiter, @StatusBemerkungen, @Wiedervorlage, @Kategorie)"
                            End Select
                            ' All nine columns come from the locals above, so empty strings and
                            ' DateTime.MinValue stand in the database where the source row had
                            ' DBNull.
                            Using myCommand = New MySqlCommand(strSQLSelect, myConnMySQL)
                                myCommand.Parameters.AddWithValue("@GUID", GUID)
                                myCommand.Parameters.AddWithValue("@Nr", AuftragID)
                                myCommand.Parameters.AddWithValue("@Status", Status)
                                myCommand.Parameters.AddWithValue("@StatusU", StatusU)
                                myCommand.Parameters.AddWithValue("@StatusDatumZeit", StatusDatumZeit)
                                myCommand.Parameters.AddWithValue("@Sachbearbeiter", Sachbearbeiter)
                                myCommand.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                                myCommand.Parameters.AddWithValue("@Wiedervorlage", Wiedervorlage)
                                myCommand.Parameters.AddWithValue("@Kategorie", Kategorie)
                                Try
                                    myConnMySQL.Open()
                                    ' ExecuteScalar runs the statement; its returned value is not
                                    ' used.
                                    myCommand.ExecuteScalar()
                                    myConnMySQL.Close()
                                Catch ex As Exception
                                    If myConnMySQL.State = ConnectionState.Closed Then
                                    Else
                                        myConnMySQL.Close()
                                    End If
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                    Return False
                                End Try
                            End Using
                        Else
                            'update
                            Select Case SQL_TableName
                                Case "Auftrag"
                                    ' The UPDATE rewrites every column except GUID, which stays
                                    ' the match key.
                                    strSQLSelect = "UPDATE AuftragStatusAbarbeitungHis SET Nr = @Nr, Status = @Status, StatusU = @StatusU, StatusDatumZeit = @StatusDatumZeit, Sachbearbeiter = @Sachbearbeiter, StatusBemerkungen = @StatusBemerkungen, Wiedervorlage = @Wiedervorlage, Kategorie = @Kategorie  WHERE GUID = @GUID"
                                Case "WaBericht"
                                    strSQLSelect = "UPDATE WaBerichtStatusAbarbeitungHis SET Nr = @Nr, Status = @Status, StatusU = @StatusU, StatusDatumZeit = @StatusDatumZeit, Sachbearbeiter = @Sachbearbeiter, StatusBemerkungen = @StatusBemerkungen, Wiedervorlage = @Wiedervorlage, Kategorie = @Kategorie  WHERE GUID = @GUID"
                            End Select
                            Using myCommand = New MySqlCommand(strSQLSelect, myConnMySQL)
                                myCommand.Parameters.AddWithValue("@GUID", GUID)
                                myCommand.Parameters.AddWithValue("@Nr", AuftragID)
                                myCommand.Parameters.AddWithValue("@Status", Status)
                                myCommand.Parameters.AddWithValue("@StatusU", StatusU)
                                myCommand.Parameters.AddWithValue("@StatusDatumZeit", StatusDatumZeit)
                                myCommand.Parameters.AddWithValue("@Sachbearbeiter", Sachbearbeiter)
                                myCommand.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                                myCommand.Parameters.AddWithValue("@Wiedervorlage", Wiedervorlage)
                                myCommand.Parameters.AddWithValue("@Kategorie", Kategorie)
                                Try
                                    myConnMySQL.Open()
                                    myCommand.ExecuteScalar()
                                    myConnMySQL.Close()
                                Catch ex As Exception
                                    If myConnMySQL.State = ConnectionState.Closed Then
                                    Else
                                        myConnMySQL.Close()
                                    End If
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                    Return False
                                End Try
                            End Using
                        End If

                    End Using


                Next
            End If

            ' Reached once the loop finishes or when dt is Nothing.
            Return False

        Catch ex As Exception
            ' Catches failures outside the per-command handlers, such as a missing column or a
            ' date text that does not match the expected format.
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the same row loop against BuO_AuftragStatusHistorie, where a row counts as existing
    ''' when Nr, StatusAbarbeitung and StatusDatumZeit all match the cleaned AuftragNr, Status and
    ''' parsed StatusDatumZeit. Source columns go to differently named targets: Status to
    ''' StatusAbarbeitung, StatusU to Status and Kategorie to Stoerungsart.
    ''' </summary>
    Private Function ImportDo_SyncStatusHis_BuO(dt As DataTable)

        Try
            Dim strConnection As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim strSQLSelect As String
            Dim AuftragID As String

            Dim myConnMySQL As New MySqlConnection(strConnection)
            Dim provider As CultureInfo = CultureInfo.InvariantCulture

            If Not dt Is Nothing Then
                For Each row As DataRow In dt.Rows

                    Using conn = myConnMySQL
                        'Nr gemacht
                        AuftragID = ""
                        If Not IsDBNull(row.Item("AuftragNr")) Then AuftragID = row.Item("AuftragNr").ToString

                        Dim stringBuilder = New StringBuilder()

                        For Each c As Char In AuftragID
                            If Char.IsLetter(c) = False Then
                                stringBuilder.Append(c)
                            End If
                        Next

                        ' The cleaned number is both part of the lookup key and the value written
                        ' to Nr, so 'A100' and '100' hit the same history row.
                        AuftragID = stringBuilder.ToString

                        Dim Status As String = ""
                        If Not IsDBNull(row.Item("Status")) Then Status = row.Item("Status").ToString

                        Dim StatusDatumZeit As DateTime = Nothing
                        ' StatusDatumZeit is parsed before the lookup because it is part of the
                        ' key; a DBNull becomes DateTime.MinValue, so undated rows with equal Nr
                        ' and Status match one another.
                        If Not IsDBNull(row.Item("StatusDatumZeit")) Then StatusDatumZeit = DateTime.ParseExact(row.Item("StatusDatumZeit").ToString, "dd.MM.yyyy HH:mm:ss", provider)

                        ' Matching on the exact datetime means a status sent twice with the same
                        ' second merges into one row, while a different second creates a new row.
                        strSQLSelect = "SELECT Nr, StatusAbarbeitung, StatusDatumZeit FROM BuO_AuftragStatusHistorie WHERE Nr = @Nr AND StatusAbarbeitung = @Status AND StatusDatumZeit = @StatusDatumZeit"
                        Dim dt3 = New DataTable
                        Using MyCommand As New MySqlCommand(strSQLSelect, myConnMySQL)
                            MyCommand.Parameters.AddWithValue("@Nr", AuftragID)
                            MyCommand.Parameters.AddWithValue("@Status", Status)
                            MyCommand.Parameters.AddWithValue("@StatusDatumZeit", StatusDatumZeit)
                            Try
                                myConnMySQL.Open()
                                Dim myDA As New MySqlDataAdapter(MyCommand)
                                Dim cb As New MySqlCommandBuilder(myDA)
                                myDA.Fill(dt3)
                                myDA.Dispose()
                                myConnMySQL.Close()
                            Catch ex As Exception
                                If myConnMySQL.State = ConnectionState.Closed Then
                                Else
                                    myConnMySQL.Close()
                                End If
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                Return False
                            End Try
                        End Using

                        ' These columns are not part of the key, so they are read only after the
                        ' lookup; they go into the new row or overwrite the matched one.
                        Dim StatusU As String = ""
                        If Not IsDBNull(row.Item("StatusU")) Then StatusU = row.Item("StatusU").ToString

                        Dim Sachbearbeiter As String = ""
                        If Not IsDBNull(row.Item("Sachbearbeiter")) Then Sachbearbeiter = row.Item("Sachbearbeiter").ToString

                        Dim StatusBemerkungen As String = ""
                        If Not IsDBNull(row.Item("StatusBemerkungen")) Then StatusBemerkungen = row.Item("StatusBemerkungen").ToString

                        Dim Wiedervorlage As DateTime = Nothing
                        If Not IsDBNull(row.Item("Wiedervorlage")) Then Wiedervorlage = DateTime.ParseExact(row.Item("Wiedervorlage").ToString, "dd.MM.yyyy HH:mm:ss", provider)

                        Dim Kategorie As String = ""
                        If Not IsDBNull(row.Item("Kategorie")) Then Kategorie = row.Item("Kategorie").ToString


                        ' No row with this Nr, StatusAbarbeitung and StatusDatumZeit exists, so
                        ' the status entry is inserted.
                        If dt3.Rows.Count = 0 Then
                            'insert

                            strSQLSelect = "INSERT INTO BuO_AuftragStatusHistorie (Nr, StatusAbarbeitung, Status, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Stoerungsart) VALUES (@Nr, @Status, @StatusU, @StatusDatumZeit, @Sachbearbeiter, @StatusBemerkungen, @Wiedervorlage, @Kategorie)"
                            ' @Status fills StatusAbarbeitung and @StatusU fills Status, following
                            ' the order of the INSERT column list.
                            Using myCommand = New MySqlCommand(strSQLSelect, myConnMySQL)
                                myCommand.Parameters.AddWithValue("@Nr", AuftragID)
                                myCommand.Parameters.AddWithValue("@Status", Status)
                                myCommand.Parameters.AddWithValue("@StatusU", StatusU)
                                myCommand.Parameters.AddWithValue("@StatusDatumZeit", StatusDatumZeit)
                                myCommand.Parameters.AddWithValue("@Sachbearbeiter", Sachbearbeiter)
                                myCommand.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                                myCommand.Parameters.AddWithValue("@Wiedervorlage", Wiedervorlage)
                                myCommand.Parameters.AddWithValue("@Kategorie", Kategorie)
                                Try
                                    myConnMySQL.Open()
                                    myCommand.ExecuteScalar()
                                    myConnMySQL.Close()
                                Catch ex As Exception
                                    If myConnMySQL.State = ConnectionState.Closed Then
                                    Else
                                        myConnMySQL.Close()
                                    End If
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                    Return False
                                End Try
                            End Using
                        Else
                            'update

                            strSQLSelect = "UPDATE BuO_AuftragStatusHistorie SET Nr = @Nr, StatusAbarbeitung = @Status, Status = @StatusU, StatusDatumZeit = @StatusDatumZeit, Sachbearbeiter = @Sachbearbeiter, StatusBemerkungen = @StatusBemerkungen, Wiedervorlage = @Wiedervorlage, Stoerungsart = @Kategorie  " &
                                                                            " WHERE Nr = @Nr AND StatusAbarbeitung = @Status AND StatusDatumZeit = @StatusDatumZeit"
                            ' The SET clause assigns Nr, StatusAbarbeitung and StatusDatumZeit the
                            ' same values the WHERE clause matches, so only the other five columns
                            ' change, and every row sharing that key is updated.
                            Using myCommand = New MySqlCommand(strSQLSelect, myConnMySQL)
                                myCommand.Parameters.AddWithValue("@Nr", AuftragID)
                                myCommand.Parameters.AddWithValue("@Status", Status)
                                myCommand.Parameters.AddWithValue("@StatusU", StatusU)
                                myCommand.Parameters.AddWithValue("@StatusDatumZeit", StatusDatumZeit)
                                myCommand.Parameters.AddWithValue("@Sachbearbeiter", Sachbearbeiter)
                                myCommand.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                                myCommand.Parameters.AddWithValue("@Wiedervorlage", Wiedervorlage)
                                myCommand.Parameters.AddWithValue("@Kategorie", Kategorie)
                                Try
                                    myConnMySQL.Open()
                                    myCommand.ExecuteScalar()
                                    myConnMySQL.Close()
                                Catch ex As Exception
                                    If myConnMySQL.State = ConnectionState.Closed Then
                                    Else
                                        myConnMySQL.Close()
                                    End If
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                    Return False
                                End Try
                            End Using
                        End If

                    End Using


                Next
            End If

            ' Reached once the loop finishes or when dt is Nothing.
            Return False

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Synchronises position rows of dtTemp into &lt;SQL_TableName&gt;PosMat. A row whose
    ''' PosIDFirma is missing, zero or not a whole number, or whose ID is not found on the server,
    ''' goes to ImportDo_SyncAuftragPosMat_SyncGUID. A row whose ID is found only gets its Menge
    ''' updated.
    ''' </summary>
    Private Function ImportDo_SyncAuftragPosMat(dtTemp As DataTable, iTitelID As Integer, SQL_TableName As String)

        Try
            ' Any table name other than BuO_Auftrag returns Nothing, not False, and this happens
            ' before a connection exists.
            If SQL_TableName <> "BuO_Auftrag" Then Return Nothing

            Dim strConnection As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            ' One connection object serves every query in the loop and is also passed to
            ' ImportDo_SyncAuftragPosMat_SyncGUID; here it is opened and closed around each
            ' command.
            Dim conn = New MySqlConnection(strConnection)

            If dtTemp Is Nothing Then Return False

            ' DefaultView plus ToTable yields a sorted copy, so rows are handled in ascending
            ' PosID order while dtTemp's row collection keeps its order. dtTemp needs a PosID
            ' column, or setting Sort throws into the outer Catch.
            Dim view As DataView = dtTemp.DefaultView
            view.Sort = "PosID ASC"
            Dim dt As DataTable = view.ToTable

            For Each row As DataRow In dt.Rows

                Dim PosID As Long = 0
                ' TryParse leaves PosID at 0 when the text is not a whole number, e.g. '12.0' or
                ' 'abc', so such rows take the same path as rows without a position id. The sort
                ' above uses PosID, while the id used here comes from PosIDFirma.
                If Not IsDBNull(row.Item("PosIDFirma")) Then Long.TryParse(row.Item("PosIDFirma").ToString, PosID)

                If PosID = 0 Then
                    '    PosID nicht vorhanden
                    '    Zeile quasi neu
                    ImportDo_SyncAuftragPosMat_SyncGUID(conn, row, SQL_TableName)
                Else
                    '    PosID vorhanden

                    '    schauen, ob die PosID Nr auch am Server vorhanden ist, wenn ja, Menge nachziehen, wenn nciht, neues Produkt
                    Dim strSQLSelectPosMat As String
                    ' The ID lookup separates a position that already exists on the server from
                    ' one that still has to be created.
                    strSQLSelectPosMat = "SELECT ID FROM " & SQL_TableName & "PosMat WHERE ID = @PosID"
                    Dim dt2 = New DataTable
                    Using MyCommand As New MySqlCommand(strSQLSelectPosMat, conn)
                        MyCommand.Parameters.AddWithValue("@PosID", PosID)
                        Try
                            conn.Open()
                            Dim myDA As New MySqlDataAdapter(MyCommand)
                            Dim cb As New MySqlCommandBuilder(myDA)
                            myDA.Fill(dt2)
                            myDA.Dispose()
                            conn.Close()
                        Catch ex As Exception
                            If conn.State = ConnectionState.Closed Then
                            Else
                                conn.Close()
                            End If
                            WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            Return False
                        End Try
                    End Using

                    ' No server row carries this ID, so the row is handed on as new, the same way
                    ' as a zero PosID.
                    If dt2.Rows.Count = 0 Then
                        '        PosID nicht vorhanden, also neue Importzeile zu sehen
                        ImportDo_SyncAuftragPosMat_SyncGUID(conn, row, SQL_TableName)
                    Else
                        '        nur Menge synchronisieren

                        Dim Menge As Double = 0
                        ' Double.TryParse uses the current culture, unlike the invariant date
                        ' parsing above, so the decimal separator follows the machine settings.
                        ' Text it cannot parse leaves Menge at 0, and that 0 is written.
                        If Not IsDBNull(row.Item("Menge")) Then Double.TryParse(row.Item("Menge").ToString, Menge)

                        'PosID gibt es schon, nur Menge aktualisieren
                        Dim strSQLUpdatePosMat As String
                        ' Only Menge changes; every other column of the existing position keeps
                        ' its server value.
                        strSQLUpdatePosMat = "UPDATE " & SQL_TableName & "PosMat SET  Menge = @Menge WHERE ID = @PosID"

                        Using myCommand2 = New MySqlCommand(strSQLUpdatePosMat, conn)
                            myCommand2.Parameters.AddWithValue("@PosID", PosID)
                            myCommand2.Parameters.AddWithValue("@Menge", Menge)
                            Try
                                conn.Open()
                                myCommand2.ExecuteScalar()
                                conn.Close()
                            Catch ex As Exception
                                If conn.State = ConnectionState.Closed Then
                                Else
                                    conn.Close()
                                End If
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                Return False
                            End Try
                        End Using

                    End If

                End If

            Next
            ' Reached after every row of the sorted copy has been processed.
            Return False

        Catch ex As Exception
            ' Catches errors outside the query handlers, such as a missing PosID, PosIDFirma or
            ' Menge column.
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

End Module
