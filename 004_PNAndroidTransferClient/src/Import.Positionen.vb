' Writes imported order data into the MySQL order database: it hands out the next free order
' number, makes sure each title referenced by incoming rows exists, and inserts or updates
' position rows. Table names are built from the SQL_TableName prefix plus "Titel" or "Pos", and
' the prefix "BuO_Auftrag" switches positions to a different column set that is keyed by order
' number instead of title. ImportDo_SyncAuftragPos decides per row whether to update only the
' quantity by PosID or to pass the row to ImportDo_SyncAuftragPos_SyncGUID, which matches on
' PosGUID and inserts or fully updates. Every query opens and closes its connection around a
' single command, and database errors go to WriteErrorLog instead of being thrown.
Imports MySql.Data.MySqlClient

Partial Module Import

    ''' <summary>
    ''' Returns the next free order number. It starts from the 'AuftragNr' value in BelegNr in the
    ''' BlgEinst database, then counts upward until no Auftrag row (and for "W" no WaBericht row)
    ''' has that number. Example: stored value 100, with orders 100 and 101 present, returns 102.
    ''' Nothing is written back to BelegNr here. Any database error returns 0, so callers must
    ''' treat 0 as failure.
    ''' </summary>
    Private Function getAuftragNr(ByVal AuftragArt As String) As Integer
        ' The outer handler catches failures outside the two query blocks, such as a malformed
        ' connection string, and also maps them to 0.
        Try
            Dim retAuftragNr As Integer = 0

            ' The connection string is built from the module-level Server, User and PW values. The
            ' counter is read from the BlgEinst database, while the collision check below runs
            ' against the order database.
            Dim ConnStrBlgEinst As String = "server=" & Server & ";" & "user=" & User & ";" & _
                                 "pwd=" & PW & ";" & "database=" & MySQL_DB_BlgEinst & ";"
            Dim ConnBlgEinst As New MySqlConnection(ConnStrBlgEinst)
            Dim TableBlgEinst As New DataTable

            'Lesen der neuen Belegnr aus der MySql-Datenbank:
            Using ConnBlgEinst
                ' All columns are fetched, but only wert is read below.
                Using myCommand As New MySqlCommand("SELECT * FROM BelegNr WHERE feld = 'AuftragNr'", ConnBlgEinst)

                    Dim adap As MySqlDataAdapter
                    Try
                        ConnBlgEinst.Open()
                        adap = New MySqlDataAdapter(myCommand)
                        adap.Fill(TableBlgEinst)
                        adap.Dispose()
                        ConnBlgEinst.Close()
                    Catch ex As Exception
                        If ConnBlgEinst.State <> ConnectionState.Closed Then
                            ConnBlgEinst.Close()
                        End If
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return 0
                    End Try
                End Using
            End Using

            'Hier kannst du ausgeben welcher Wert nun neu wäre
            Dim i As Integer = 0
            ' If several rows match, the last one wins. A non-null but non-numeric wert makes
            ' TryParse set i back to 0, so the search then starts at 1.
            For Each row As DataRow In TableBlgEinst.Rows
                If Not IsDBNull((row("wert"))) Then
                    Integer.TryParse(row("wert").ToString, i)
                End If
            Next

            ' A missing, null or zero counter starts the search at 1. A negative stored value is
            ' used as it is.
            If i = 0 Then
                retAuftragNr = 1
            Else
                retAuftragNr = i
            End If

            ' Switches to the order database, where existing numbers are checked.
            ConnStrBlgEinst = "server=" & Server & ";" & "user=" & User & ";" & _
                                 "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";"
            ConnBlgEinst = New MySqlConnection(ConnStrBlgEinst)
            Dim DataAdp As New MySqlDataAdapter
            Dim table As New DataTable

            Dim cancel As Boolean = False

            Using ConnBlgEinst
                ' Each candidate number costs one open, query and close round trip. The loop only
                ' ends when a number has no row, or on an error, which returns 0.
                Do Until cancel = True
                    ' For AuftragArt "W" the number must be free in both Auftrag and WaBericht,
                    ' and any other kind checks Auftrag only. Example: stored value 102, Auftrag
                    ' holds 102 and WaBericht holds 103. For "W" the search goes 102, 103, 104 and
                    ' returns 104. For other kinds it returns 103.
                    Using myCommand As New MySqlCommand("SELECT Nr FROM Auftrag WHERE Nr = @Nr" & If(AuftragArt = "W", " UNION ALL SELECT Nr FROM WaBericht WHERE Nr = @Nr", ""), ConnBlgEinst)

                        ' The command is created anew on each iteration, so @Nr always carries the
                        ' current candidate.
                        myCommand.Parameters.AddWithValue("@Nr", retAuftragNr)

                        Dim adap As MySqlDataAdapter
                        Try
                            ConnBlgEinst.Open()
                            adap = New MySqlDataAdapter(myCommand)
                            ' table is shared across iterations and Fill appends to it. Without
                            ' Clear, the rows from an earlier, taken number would keep Rows.Count
                            ' above 0 and the loop would never stop.
                            table.Clear()
                            adap.Fill(table)
                            adap.Dispose()
                            ConnBlgEinst.Close()
                        Catch ex As Exception
                            If ConnBlgEinst.State <> ConnectionState.Closed Then
                                ConnBlgEinst.Close()
                            End If
                            WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            Return 0
                        End Try
                    End Using

                    If table.Rows.Count = 0 Then
                        cancel = True
                    Else
                        retAuftragNr += 1
                    End If
                Loop
            End Using

            Return retAuftragNr
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Ensures that each distinct TitelID in dt has a row in the prefix's Titel table, inserting
    ''' missing ones with an order number taken from the AuftragNr column with letters removed, for
    ''' example "A4711" becomes 4711. The returned value is the last TitelID parsed from the
    ''' distinct list or, if that is 0, the first nonzero one. On an exception outside the query
    ''' blocks no explicit value is returned, which yields 0.
    ''' </summary>
    Private Function ImportDo_SyncAuftragTitel(ByVal dt As DataTable, ByVal SQL_TableName As String) As Integer
        Try
            Dim ConnStr As String = "server=" & Server & ";" & "user=" & User & ";" & _
                             "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";"
            Dim conn As New MySqlConnection(ConnStr)

            Dim sAuftragNr As String = String.Empty
            Dim iTitelID As Integer

            ' A Nothing table skips all work and returns 0.
            If dt Is Nothing = False Then
                ' The loop runs over every row but keeps only the result for the last one, so all
                ' titles are inserted with that row's order number.
                For Each row As DataRow In dt.Rows
                    sAuftragNr = row("AuftragNr").ToString
                    Dim builder As New Text.StringBuilder
                    ' Only letters are dropped, and digits and any other characters stay. For
                    ' example, "A-12" becomes "-12", which parses as -12.
                    For Each c As Char In sAuftragNr
                        If Char.IsLetter(c) = False Then builder.Append(c)
                    Next
                    sAuftragNr = builder.ToString
                Next

                ' Gives one row per distinct TitelID, so each title is checked once even when many
                ' positions share it.
                Dim dtTitel As DataTable = GroupBy("TitelID", "TitelID", dt)
                For Each row As DataRow In dtTitel.Rows
                    Using conn
                        ' The table name is concatenated from the caller's prefix. Only the values
                        ' are passed as parameters.
                        Dim strSQL As String = "SELECT TitelID From " & SQL_TableName & "Titel WHERE TitelID = @TitelID"

                        Dim dtTitelCheck As New DataTable

                        Using myCommand As New MySqlCommand(strSQL, conn)
                            ' An empty or non-numeric TitelID parses to 0 and is then checked, and
                            ' possibly inserted, as title 0.
                            Integer.TryParse(row("TitelID").ToString, iTitelID)
                            myCommand.Parameters.AddWithValue("@TitelID", iTitelID)

                            Dim adap As MySqlDataAdapter
                            Dim builder As MySqlCommandBuilder
                            Try
                                conn.Open()
                                adap = New MySqlDataAdapter(myCommand)
                                builder = New MySqlCommandBuilder(adap)
                                adap.Fill(dtTitelCheck)
                                adap.Dispose()
                                conn.Close()
                            Catch ex As Exception
                                If conn.State <> ConnectionState.Closed Then
                                    conn.Close()
                                End If
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                ' A failed lookup abandons the remaining titles and returns 0.
                                Return 0
                            End Try
                        End Using

                        'TitelID nicht vorhanden
                        If dtTitelCheck.Rows.Count = 0 Then
                            strSQL = "INSERT INTO " & SQL_TableName & "Titel (TitelID, Nr) VALUES (@TitelID, @Nr) "

                            Using myCommand = New MySqlCommand(strSQL, conn)
                                Dim iAuftragNr As Integer
                                ' An order number that does not parse, such as an empty string
                                ' after stripping, inserts Nr 0.
                                Integer.TryParse(sAuftragNr, iAuftragNr)
                                myCommand.Parameters.AddWithValue("@Nr", iAuftragNr)
                                myCommand.Parameters.AddWithValue("@TitelID", iTitelID)

                                Try
                                    conn.Open()
                                    ' ExecuteScalar only runs the INSERT, and its result is
                                    ' ignored.
                                    myCommand.ExecuteScalar()
                                    conn.Close()
                                Catch ex As Exception
                                    If conn.State <> ConnectionState.Closed Then
                                        conn.Close()
                                    End If
                                    ' Insert failures are logged and the loop continues with the
                                    ' next title, whereas lookup failures return.
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                End Try
                            End Using
                        End If
                    End Using
                Next

                ' Example: the distinct TitelIDs are 7 then 0. The loop above leaves iTitelID at
                ' 0, so this scan returns 7. With 0 then 7, iTitelID is already 7 and no scan is
                ' needed.
                If iTitelID = 0 Then
                    For Each row As DataRow In dtTitel.Rows
                        Integer.TryParse(row("TitelID").ToString, iTitelID)
                        If iTitelID <> 0 Then
                            Return iTitelID
                        End If
                    Next
                End If
            End If

            Return iTitelID
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' One row per distinct value of GroupByColumn in dt.
    ''' </summary>
    Private Function GroupBy(ByVal GroupByColumn As String, ByVal AggregateColumn As String, ByVal dt As DataTable) As DataTable
        ' The result keeps only the grouping column, and all other columns of dt are dropped.
        Return dt.DefaultView.ToTable(True, GroupByColumn)
    End Function

    ''' <summary>
    ''' Writes the positions in dtTemp to the prefix's Pos table one row at a time. Rows whose
    ''' PosIDFirma points to an existing PosID only get their Menge updated. Rows without a usable
    ''' PosIDFirma, or whose PosID is not found, go to ImportDo_SyncAuftragPos_SyncGUID for a
    ''' GUID-based insert or full update. The result is False on every path, including success.
    ''' </summary>
    Private Function ImportDo_SyncAuftragPos(ByVal dtTemp As DataTable, ByVal iTitelID As Integer, ByVal SQL_TableName As String)

        Try
            Dim ConnStr As String = "server=" & Server & ";" & "user=" & User & ";" & _
                            "pwd=" & PW & ";" & "database=" & MySQL_DB_Auftrag & ";"
            Dim conn As New MySqlConnection(ConnStr)

            Dim dvTemp As DataView
            Dim dtSQL As DataTable
            Dim lPosID As Long

            If dtTemp Is Nothing = False Then
                dvTemp = dtTemp.DefaultView

                ' Sorting sets the order in which rows are written, and ToTable copies them in
                ' that order. BuO_Auftrag rows are ordered by PosID and all others by PosNrInt, so
                ' dtTemp must have the matching column or setting Sort throws, which the outer
                ' handler logs.
                If Not SQL_TableName = "BuO_Auftrag" Then
                    dvTemp.Sort = "PosNrInt ASC"
                Else
                    dvTemp.Sort = "PosID ASC"
                End If
                dtSQL = dvTemp.ToTable

                For Each row As DataRow In dtSQL.Rows
                    ' The reset is needed so that a null PosIDFirma, which skips TryParse, cannot
                    ' carry the previous row's ID.
                    lPosID = 0
                    If Not IsDBNull(row("PosIDFirma")) Then
                        Long.TryParse(row("PosIDFirma").ToString, lPosID)
                    End If

                    ' Example: a PosIDFirma that is null, empty or 0 sends the row straight to the
                    ' GUID path, while a PosIDFirma of 57 is first looked up as PosID 57.
                    If lPosID = 0 Then
                        ImportDo_SyncAuftragPos_SyncGUID(conn, row, SQL_TableName)
                    Else
                        Dim dtPosCheck As New DataTable
                        Dim strSQL As String = "SELECT PosID FROM " & SQL_TableName & "Pos WHERE PosID = @PosID"

                        Using myCommand As New MySqlCommand(strSQL, conn)
                            myCommand.Parameters.AddWithValue("@PosID", lPosID)

                            Dim adap As MySqlDataAdapter
                            Dim builder As MySqlCommandBuilder
                            Try
                                conn.Open()
                                adap = New MySqlDataAdapter(myCommand)
                                builder = New MySqlCommandBuilder(adap)
                                adap.Fill(dtPosCheck)
                                adap.Dispose()
                                conn.Close()
                            Catch ex As Exception
                                If conn.State <> ConnectionState.Closed Then
                                    conn.Close()
                                End If
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                ' A failed lookup stops processing of all remaining rows.
                                Return False
                            End Try
                        End Using

                        ' A PosIDFirma that does not exist in the table is treated like a new
                        ' position and matched by GUID instead.
                        If dtPosCheck.Rows.Count = 0 Then
                            ImportDo_SyncAuftragPos_SyncGUID(conn, row, SQL_TableName)
                        Else
                            ' For known positions only the quantity is overwritten, and text,
                            ' prices and numbering stay as stored.
                            Dim dMenge As Double
                            If Not IsDBNull(row("Menge")) Then
                                Double.TryParse(row("Menge").ToString, dMenge)
                            End If
                            strSQL = "UPDATE " & SQL_TableName & "Pos SET " & _
                                      " Menge = @Menge" & _
                                      " WHERE PosID = @PosID"

                            Using myCommand = New MySqlCommand(strSQL, conn)
                                myCommand.Parameters.AddWithValue("@PosID", lPosID)
                                myCommand.Parameters.AddWithValue("@Menge", dMenge)

                                Try
                                    conn.Open()
                                    myCommand.ExecuteScalar()
                                    conn.Close()
                                Catch ex As Exception
                                    If conn.State <> ConnectionState.Closed Then
                                        conn.Close()
                                    End If
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                    ' An update failure also stops the remaining rows.
                                    Return False
                                End Try
                            End Using
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates one position in the prefix's Pos table, matching on the row's PosGUID. No
    ''' match inserts, while a match updates the listed columns where PosGUID equals it. For
    ''' prefixes other than BuO_Auftrag, the position gets the title ID from GetFirstTitelID, or
    ''' from CreateTitel when that gives 0, plus freshly computed PosNrInt and PosNr. For
    ''' BuO_Auftrag it is tied to the order number directly. Null input fields become empty strings
    ''' or 0.
    ''' </summary>
    Private Function ImportDo_SyncAuftragPos_SyncGUID(ByVal conn As MySqlConnection, ByVal row As DataRow, ByVal SQL_TableName As String)
        Try
            Using conn
                ' Uses the same letter stripping as the title sync. The result is passed as a
                ' string to the title lookups and as @Nr for BuO_Auftrag.
                Dim sAuftragNr As String = row("AuftragNr").ToString
                Dim builder As New Text.StringBuilder
                For Each c As Char In sAuftragNr
                    If Char.IsLetter(c) = False Then builder.Append(c)
                Next
                sAuftragNr = builder.ToString

                Dim dtPosCheck As New DataTable
                Dim sPosGUID As String = ""
                Dim strSQL As String = "SELECT posGUID FROM " & SQL_TableName & "Pos WHERE posGUID = @PosGUID"

                Using myCommand As New MySqlCommand(strSQL, conn)
                    If Not IsDBNull(row("PosGUID")) Then
                        sPosGUID = row("PosGUID").ToString
                    End If
                    myCommand.Parameters.AddWithValue("@PosGUID", sPosGUID)

                    Dim adap As MySqlDataAdapter
                    Dim build As MySqlCommandBuilder

                    Try
                        conn.Open()
                        adap = New MySqlDataAdapter(myCommand)
                        build = New MySqlCommandBuilder(adap)
                        adap.Fill(dtPosCheck)
                        adap.Dispose()
                        conn.Close()
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        ' A lookup failure returns False before anything is written.
                        Return False
                    End Try
                End Using

                Dim lTitelID As Long = 0
                Dim iPosNrInt As Integer = 0
                Dim sPosNr As String = ""

                ' Numbering runs only for other prefixes. For BuO_Auftrag, lTitelID, iPosNrInt and
                ' sPosNr keep their initial 0, 0 and empty values, and those are what get written.
                If Not SQL_TableName = "BuO_Auftrag" Then
                    'TitelId bestimmen
                    lTitelID = GetFirstTitelID(SQL_TableName, sAuftragNr)
                    If lTitelID = 0 Then
                        lTitelID = CreateTitel(SQL_TableName, sAuftragNr)
                    End If

                    ' PosNrInt and PosNr are recomputed on every call, also when an existing GUID
                    ' is updated, so an updated position gets the new numbers instead of keeping
                    ' its stored ones.
                    iPosNrInt = NeuePosNrInt(SQL_TableName, lTitelID)
                    Dim lAuftragNrFilter As Long
                    ' The stripped order number is parsed to a Long, so only a number goes into
                    ' the AutoNumStep filter text. An unparsable order number filters on Nr = 0.
                    Long.TryParse(sAuftragNr, lAuftragNrFilter)
                    sPosNr = NeuePosNr(SQL_TableName, lTitelID, 3, _
                                   GetValueFromTable(SQL_TableName, "AutoNumStep", "Nr = " & lAuftragNrFilter.ToString, MySQL_DB_Auftrag))
                End If

                Dim sPosArt As String = ""
                If Not IsDBNull(row("PosArt")) Then
                    sPosArt = row("PosArt").ToString
                End If
                ' An empty or null PosArt is stored as "Normal". This field is only written for
                ' prefixes other than BuO_Auftrag.
                If sPosArt = "" Then sPosArt = "Normal"

                Dim sIdentNr As String = ""
                If Not IsDBNull(row("IdentNr")) Then
                    sIdentNr = row("IdentNr").ToString
                End If

                Dim sKurztext As String = ""
                If Not IsDBNull(row("Kurztext")) Then
                    sKurztext = row("Kurztext").ToString
                End If

                Dim sLangtext As String = ""
                If Not IsDBNull(row("Langtext")) Then
                    sLangtext = row("Langtext").ToString
                End If

                ' Numeric fields that are null or not parsable stay 0. TryParse uses the current
                ' culture, so the decimal separator in the source data must match it.
                Dim dVPE As Double
                If Not IsDBNull(row("VPE")) Then
                    Double.TryParse(row("VPE").ToString, dVPE)
                End If

                Dim sME As String = ""
                If Not IsDBNull(row("ME")) Then
                    sME = row("ME").ToString
                End If

                Dim dMenge As Double
                If Not IsDBNull(row("Menge")) Then
                    Double.TryParse(row("Menge").ToString, dMenge)
                End If

                Dim dEK As Double
                If Not IsDBNull(row("EK")) Then
                    Double.TryParse(row("EK").ToString, dEK)
                End If

                Dim dAufschlag As Double
                If Not IsDBNull(row("Aufschlag")) Then
                    Double.TryParse(row("Aufschlag").ToString, dAufschlag)
                End If

                Dim dVK As Double
                If Not IsDBNull(row("VK")) Then
                    Double.TryParse(row("VK").ToString, dVK)
                End If

                ' No stored GUID means insert, otherwise update. BuO_Auftrag writes Nr, PosVK, PE
                ' and SchadenLfdNr, and stores Aufschlag in PosAufschlag. It does not write
                ' TitelID, PosArt, EK, ParentID, EKMat or VKMat.
                If dtPosCheck.Rows.Count = 0 Then
                    If Not SQL_TableName = "BuO_Auftrag" Then
                        strSQL = "INSERT INTO " & SQL_TableName & "Pos (TitelID, PosNrInt, PosNr, PosArt, IdentNr, Text, Textspeicher, VPE, ME, Menge, EK, Aufschlag, VK, ParentID, EKMat, VKMat, PosGUID) " & _
                                                 "VALUES  (@TitelID, @PosNrInt, @PosNr, @PosArt, @IdentNr, @Text, @Textspeicher, @VPE, @ME, @Menge, @EK, @Aufschlag, @VK, @ParentID, @EKMat, @VKMat, @PosGUID) "
                    Else
                        ' The table name is fixed here, and it equals the prefix plus "Pos"
                        ' because this branch only runs for BuO_Auftrag.
                        strSQL = "INSERT INTO BuO_AuftragPos (Nr, PosNrInt, PosNr, IdentNr, Text, Textspeicher, VPE, ME, Menge, PosVK, PosAufschlag, VK, PE, PosGUID, SchadenLfdNr) " & _
                                                 "VALUES  (@Nr, @PosNrInt, @PosNr, @IdentNr, @Text, @Textspeicher, @VPE, @ME, @Menge, @PosVK, @Aufschlag, @VK, @PE, @PosGUID, @SchadenLfdNr) "
                    End If
                Else
                    If Not SQL_TableName = "BuO_Auftrag" Then
                        ' The GUID appears in both SET and WHERE, so it is rewritten with the same
                        ' value. Every row sharing that GUID is updated.
                        strSQL = "UPDATE " & SQL_TableName & "Pos SET " & _
                                 "TitelID = @TitelID, " & _
                                 "PosNrInt = @PosNrInt, " & _
                                 "PosNr = @PosNr, " & _
                                 "PosArt = @PosArt, " & _
                                 "IdentNr = @IdentNr, " & _
                                 "Text = @Text, " & _
                                 " Textspeicher = @Textspeicher, " & _
                                 "VPE = @VPE, " & _
                                 "ME = @ME, " & _
                                 "Menge = @Menge, " & _
                                 "EK = @EK, " & _
                                 "Aufschlag = @Aufschlag, " & _
                                 "VK = @VK, " & _
                                 "ParentID = @ParentID, " & _
                                 " EKMat = @EKMat, " & _
                                 "VKMat = @VKMat, " & _
                                 "PosGUID = @PosGUID " & _
                                 " WHERE PosGUID = @PosGUID "

                    Else
                        strSQL = "UPDATE " & SQL_TableName & "Pos SET " & _
                                 "Nr = @Nr, " & _
                                 "PosNrInt = @PosNrInt, " & _
                                 "PosNr = @PosNr, " & _
                                 "IdentNr = @IdentNr, " & _
                                 "Text = @Text, " & _
                                 "Textspeicher = @Textspeicher, " & _
                                 " VPE = @VPE, " & _
                                 "ME = @ME, " & _
                                 "Menge = @Menge, " & _
                                 "PosVK = @PosVK, " & _
                                 "PosAufschlag = @Aufschlag, " & _
                                 "VK = @VK, " & _
                                 "PE = @PE, " & _
                                 "PosGUID = @PosGUID, " & _
                                 "SchadenLfdNr = @SchadenLfdNr " & _
                                 " WHERE PosGUID = @PosGUID "
                    End If
                End If

                Using myCommand = New MySqlCommand(strSQL, conn)

                    ' The parameter set must match the statement chosen above. Both use the same
                    ' prefix test, so insert and update for one prefix take the same parameters.
                    If Not SQL_TableName = "BuO_Auftrag" Then
                        myCommand.Parameters.AddWithValue("@TitelID", lTitelID)
                        myCommand.Parameters.AddWithValue("@PosNrInt", iPosNrInt)
                        myCommand.Parameters.AddWithValue("@PosNr", sPosNr)
                        myCommand.Parameters.AddWithValue("@PosArt", sPosArt)
                        myCommand.Parameters.AddWithValue("@IdentNr", sIdentNr)
                        myCommand.Parameters.AddWithValue("@Text", sKurztext)
                        myCommand.Parameters.AddWithValue("@Textspeicher", sLangtext)
                        myCommand.Parameters.AddWithValue("@VPE", dVPE)
                        myCommand.Parameters.AddWithValue("@ME", sME)
                        myCommand.Parameters.AddWithValue("@Menge", dMenge)
                        myCommand.Parameters.AddWithValue("@EK", dEK)
                        myCommand.Parameters.AddWithValue("@Aufschlag", dAufschlag)
                        myCommand.Parameters.AddWithValue("@VK", dVK)
                        ' ParentID is always 0, and EKMat and VKMat receive the same values as EK
                        ' and VK.
                        myCommand.Parameters.AddWithValue("@ParentID", 0)
                        myCommand.Parameters.AddWithValue("@EKMat", dEK)
                        myCommand.Parameters.AddWithValue("@VKMat", dVK)
                        myCommand.Parameters.AddWithValue("@PosGUID", sPosGUID)
                    Else
                        ' A VPE of 0, whether from null or unparsable input, becomes 1, but only
                        ' for BuO_Auftrag.
                        If dVPE = 0 Then
                            dVPE = 1
                        End If

                        myCommand.Parameters.AddWithValue("@Nr", sAuftragNr)
                        myCommand.Parameters.AddWithValue("@PosNrInt", iPosNrInt)
                        myCommand.Parameters.AddWithValue("@PosNr", sPosNr)
                        myCommand.Parameters.AddWithValue("@IdentNr", sIdentNr)
                        myCommand.Parameters.AddWithValue("@Text", sKurztext)
                        myCommand.Parameters.AddWithValue("@Textspeicher", sLangtext)
                        myCommand.Parameters.AddWithValue("@VPE", dVPE)
                        myCommand.Parameters.AddWithValue("@ME", sME)
                        myCommand.Parameters.AddWithValue("@Menge", dMenge)
                        ' PosVK is the line total, for example Menge 2 and VK 5.5 give 11. PE and
                        ' SchadenLfdNr are always written as 1.
                        myCommand.Parameters.AddWithValue("@PosVK", dMenge * dVK)
                        myCommand.Parameters.AddWithValue("@Aufschlag", dAufschlag)
                        myCommand.Parameters.AddWithValue("@VK", dVK)
                        myCommand.Parameters.AddWithValue("@PE", 1)
                        myCommand.Parameters.AddWithValue("@PosGUID", sPosGUID)
                        myCommand.Parameters.AddWithValue("@SchadenLfdNr", 1)
                    End If

                    Try
                        conn.Open()
                        ' ExecuteScalar only runs the statement, and the number of affected rows
                        ' is not checked.
                        myCommand.ExecuteScalar()
                        conn.Close()
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        ' A write failure returns False. On success the function leaves the Using
                        ' blocks without an explicit Return, which yields Nothing.
                        Return False
                    End Try
                End Using
            End Using
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

End Module
