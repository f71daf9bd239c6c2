Imports MySql.Data.MySqlClient

Partial Module Import

    ''' <summary>
    ''' Upserts one material line keyed by PosGUID. A SELECT on the PosMat table decides between
    ''' INSERT and UPDATE, and both statements write the same set of fields from the row. Returns
    ''' False when the lookup or the write fails, or when an exception escapes, and no value on
    ''' success. The connection comes from the caller, but the Using block below disposes it when
    ''' this returns.
    ''' </summary>
    Private Function ImportDo_SyncAuftragPosMat_SyncGUID(conn As MySqlConnection, ByVal row As DataRow, ByVal SQL_TableName As String)
        Try

            ' Each database step below opens and closes this connection itself, so it is closed
            ' between the lookup and the write.
            Using conn
                'Briefkopf
                Dim AuftragNr As String
                AuftragNr = row("AuftragNr").ToString

                ' remove any letters from the order number
                Dim sb As New System.Text.StringBuilder()
                ' Every letter is dropped, Unicode letters included, and all other characters
                ' stay, e.g. "AU-1024b" becomes "-1024".
                For Each c As Char In AuftragNr
                    If Not Char.IsLetter(c) Then
                        sb.Append(c)
                    End If
                Next
                AuftragNr = sb.ToString

                Dim v_PosGUID As String = ""
                ' A null PosGUID is searched and stored as an empty string, so all GUID-less lines
                ' match the rows whose PosGUID is empty.
                If Not IsDBNull(row("PosGUID")) Then v_PosGUID = row("PosGUID").ToString
                'SELECT Query
                Dim SelectQuery As String = "SELECT PosGUID From " & SQL_TableName & "PosMat WHERE PosGUID = @PosGUID"
                Dim SelectTable As New DataTable
                'SELECT Command
                Using SelectCommand As New MySqlCommand(SelectQuery, conn)
                    SelectCommand.Parameters.AddWithValue("@PosGUID", v_PosGUID)
                    'SELECT Table füllen
                    Try
                        conn.Open()
                        Dim SelectDataAdapter As New MySqlDataAdapter(SelectCommand)
                        Dim SelectSqlBuilder As New MySqlCommandBuilder(SelectDataAdapter)
                        ' Only the row count of SelectTable is used afterwards, to choose between
                        ' insert and update.
                        SelectDataAdapter.Fill(SelectTable)
                        SelectDataAdapter.Dispose()
                        conn.Close()
                    Catch ex As Exception
                        ' Connection failed
                        If Not conn.State = ConnectionState.Closed Then conn.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        ' A failed lookup returns before anything is written.
                        Return False
                    End Try
                End Using

                Dim PosArt As String = ""
                If Not IsDBNull(row("PosArt")) Then PosArt = row("PosArt").ToString
                ' An empty or null PosArt is stored as "Normal".
                If PosArt = "" Then PosArt = "Normal"

                Dim IdentNr As String = ""
                If Not IsDBNull(row("IdentNr")) Then IdentNr = row("IdentNr").ToString
                Dim Kurztext As String = ""
                If Not IsDBNull(row("Kurztext")) Then Kurztext = row("Kurztext").ToString
                Dim Langtext As String = ""
                If Not IsDBNull(row("Langtext")) Then Langtext = row("Langtext").ToString

                Dim VPE As Double

                ' TryParse leaves VPE at 0 for a null or non-numeric value, and that 0 is turned
                ' into 1 before writing.
                If Not IsDBNull(row("VPE")) Then Double.TryParse(row("VPE").ToString, VPE)
                Dim [ME] As String = ""
                If Not IsDBNull(row("ME")) Then [ME] = row("ME").ToString
                Dim Menge As Double
                ' Menge and EK likewise fall back to 0 when they are null or cannot be parsed,
                ' which makes PosEKMat 0 as well.
                If Not IsDBNull(row("Menge")) Then Double.TryParse(row("Menge").ToString, Menge)


                Dim EK As Double
                If Not IsDBNull(row("EK")) Then Double.TryParse(row("EK").ToString, EK)

                ' No row with this GUID means a new line. Otherwise the UPDATE matches on PosGUID
                ' and rewrites every row carrying that GUID.
                If SelectTable.Rows.Count = 0 Then
                    SelectQuery = "INSERT INTO BuO_AuftragPosMat (Nr, IdentNr, Text, Textspeicher, VPE, ME, Menge, PosEKMat, EKMat, PosArt, SchadenLfdNr, ParentID, PE, PosGUID) VALUES " & _
                                      " (@Nr, @IdentNr, @Text, @Textspeicher, @VPE, @ME, @Menge, @PosEKMat, @EKMat, @PosArt, @SchadenLfdNr, @ParentID, @PE, @PosGUID) "

                Else
                    SelectQuery = "UPDATE " & SQL_TableName & "PosMat SET Nr = @Nr, IdentNr = @IdentNr, Text = @Text, Textspeicher = @Textspeicher, VPE = @VPE, ME = @ME, " & _
                        " Menge = @Menge, PosEKMat = @PosEKMat, EKMat = @EKMat, PosArt = @PosArt, SchadenLfdNr = @SchadenLfdNr, ParentID = @ParentID, PE = @PE, " & _
                        " PosGUID = @PosGUID " & _
                        " WHERE PosGUID = @PosGUID "
                End If

                'Insert Command
                Using InsertCommand As New MySqlCommand(SelectQuery, conn)
                    ' A packing unit of 0 is written as 1, e.g. when VPE was missing.
                    If VPE = 0 Then VPE = 1

                    InsertCommand.Parameters.AddWithValue("@Nr", AuftragNr)
                    InsertCommand.Parameters.AddWithValue("@IdentNr", IdentNr)
                    InsertCommand.Parameters.AddWithValue("@Text", Kurztext)
                    InsertCommand.Parameters.AddWithValue("@Textspeicher", Langtext)
                    InsertCommand.Parameters.AddWithValue("@VPE", VPE)
                    InsertCommand.Parameters.AddWithValue("@ME", [ME])
                    InsertCommand.Parameters.AddWithValue("@Menge", Menge)
                    ' PosEKMat is the line's purchase total, e.g. EK 12.5 × Menge 4 = 50.
                    InsertCommand.Parameters.AddWithValue("@PosEKMat", EK * Menge)
                    InsertCommand.Parameters.AddWithValue("@EKMat", EK)
                    InsertCommand.Parameters.AddWithValue("@PosArt", PosArt)
                    ' SchadenLfdNr, ParentID and PE are fixed at 1, 0 and 1, whatever the row
                    ' contains.
                    InsertCommand.Parameters.AddWithValue("@SchadenLfdNr", 1)
                    InsertCommand.Parameters.AddWithValue("@ParentID", 0)
                    InsertCommand.Parameters.AddWithValue("@PE", 1)
                    InsertCommand.Parameters.AddWithValue("@PosGUID", v_PosGUID)

                    'InsertCommand ausführen
                    Try
                        conn.Open()
                        ' ExecuteScalar only runs the statement; its result is not read.
                        InsertCommand.ExecuteScalar()
                        conn.Close()
                    Catch ex As Exception
                        ' Connection failed
                        If Not conn.State = ConnectionState.Closed Then conn.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        ' A failed write is logged and reported as False.
                        Return False
                    End Try
                End Using
            End Using
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Upserts each time entry of dt into Arbeitsbericht in the MySQL_DB_Arbeit database, keyed by
    ''' ArbeitszeitGUID, then recalculates its wage fields through Arbeitszeit_LohnUpdate. A failed
    ''' lookup returns False and skips the remaining rows. A failed insert or update is only logged,
    ''' and the wage recalculation still runs for that GUID. A Nothing dt does nothing, and success
    ''' returns no value.
    ''' </summary>
    Private Function ImportDo_SyncArbeitszeit(ByVal dt As DataTable, ByVal SQL_TableName As String)
        Try
            Dim SQL_DB As String
            'Verbindung aufbauen
            SQL_DB = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Arbeit & ";"
            Dim MySqlConnection_Arbeit As New MySqlConnection(SQL_DB)

            ' A Nothing table is skipped without a log entry.
            If Not dt Is Nothing Then
                For Each row As DataRow In dt.Rows
                    Using conn = MySqlConnection_Arbeit
                        'Briefkopf
                        Dim AuftragNr As String
                        ' Letters are stripped as in the material sync, e.g. "A1024" becomes
                        ' "1024". The result is written to BelegNr as a string.
                        AuftragNr = row("AuftragNr").ToString

                        ' remove any letters from the order number
                        Dim sb As New System.Text.StringBuilder()
                        For Each c As Char In AuftragNr
                            If Not Char.IsLetter(c) Then
                                sb.Append(c)
                            End If
                        Next
                        AuftragNr = sb.ToString

                        Dim GUID As String = ""
                        'SELECT Query
                        Dim SelectQuery As String = "SELECT GUID From Arbeitsbericht WHERE GUID = @GUID"
                        Dim SelectTable As New DataTable
                        'SELECT Command
                        Using SelectCommand As New MySqlCommand(SelectQuery, MySqlConnection_Arbeit)
                            ' A null ArbeitszeitGUID leaves GUID empty, so all such rows look up
                            ' and overwrite the entries whose GUID is empty.
                            If Not IsDBNull(row("ArbeitszeitGUID")) Then GUID = row("ArbeitszeitGUID").ToString
                            SelectCommand.Parameters.AddWithValue("@GUID", GUID)
                            'SELECT Table füllen
                            Try
                                MySqlConnection_Arbeit.Open()
                                Dim SelectDataAdapter As New MySqlDataAdapter(SelectCommand)
                                Dim SelectSqlBuilder As New MySqlCommandBuilder(SelectDataAdapter)
                                SelectDataAdapter.Fill(SelectTable)
                                SelectDataAdapter.Dispose()
                                MySqlConnection_Arbeit.Close()
                            Catch ex As Exception
                                ' Connection failed
                                If Not MySqlConnection_Arbeit.State = ConnectionState.Closed Then MySqlConnection_Arbeit.Close()
                                WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                ' Returning here skips every later row of dt.
                                Return False
                            End Try
                        End Using
                        If Not IsDBNull(row("ArbeitszeitGUID")) Then GUID = row("ArbeitszeitGUID").ToString

                        Dim MitarbeiterNr As Integer = 0
                        ' A null or non-numeric MitarbNr leaves the employee number at 0.
                        If Not IsDBNull(row("MitarbNr")) Then Integer.TryParse(row("MitarbNr"), MitarbeiterNr)

                        Dim Arbeiten As String = ""
                        If Not IsDBNull(row("Arbeiten")) Then Arbeiten = row("Arbeiten").ToString

                        Dim VonZeit As DateTime = Nothing
                        ' VonZeit and VonDatum both parse VonDatumZeit, so Datum and VonZeit
                        ' receive the same full date and time. A null or unparsable value stays
                        ' DateTime.MinValue.
                        If Not IsDBNull(row("VonDatumZeit")) Then DateTime.TryParse(row("VonDatumZeit"), VonZeit)

                        Dim VonDatum As DateTime = Nothing
                        If Not IsDBNull(row("VonDatumZeit")) Then DateTime.TryParse(row("VonDatumZeit"), VonDatum)

                        Dim BisZeit As DateTime = Nothing
                        If Not IsDBNull(row("BisDatumZeit")) Then DateTime.TryParse(row("BisDatumZeit"), BisZeit)

                        Dim Stunden As Double = 0
                        If Not IsDBNull(row("Stunden")) Then Double.TryParse(row("Stunden").ToString, Stunden)

                        Dim Pause As DateTime = Nothing
                        ' Pause is parsed as a date and time, not as a number of hours.
                        If Not IsDBNull(row("Pause")) Then DateTime.TryParse(row("Pause"), Pause)

                        Dim LohnartNr As String = ""
                        If Not IsDBNull(row("LohnartNr")) Then LohnartNr = row("LohnartNr").ToString

                        ' An empty lookup result inserts a new entry. Otherwise the existing entry
                        ' with this GUID is overwritten with the same fields.
                        If SelectTable.Rows.Count = 0 Then
                            'Insert Query
                            SelectQuery = "INSERT INTO Arbeitsbericht (Belegart, BelegNr, MitarbeiterNr, Arbeiten, Datum, VonZeit, BisZeit, Stunden, Pause, LohnartNr, GUID) VALUES " &
                                " (@Belegart, @BelegNr, @MitarbeiterNr, @Arbeiten, @Datum, @VonZeit, @BisZeit, @Stunden, @Pause, @LohnartNr, @GUID) "

                            'Insert Command
                            Using InsertCommand As New MySqlCommand(SelectQuery, MySqlConnection_Arbeit)
                                InsertCommand.Parameters.AddWithValue("@GUID", GUID)
                                ' Belegart receives SQL_TableName itself.
                                InsertCommand.Parameters.AddWithValue("@Belegart", SQL_TableName)
                                InsertCommand.Parameters.AddWithValue("@Belegnr", AuftragNr)
                                InsertCommand.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                                InsertCommand.Parameters.AddWithValue("@Arbeiten", Arbeiten)
                                InsertCommand.Parameters.AddWithValue("@Datum", VonZeit)
                                InsertCommand.Parameters.AddWithValue("@VonZeit", VonDatum)
                                InsertCommand.Parameters.AddWithValue("@BisZeit", BisZeit)
                                InsertCommand.Parameters.AddWithValue("@Stunden", Stunden)
                                InsertCommand.Parameters.AddWithValue("@Pause", Pause)
                                InsertCommand.Parameters.AddWithValue("@LohnartNr", LohnartNr)

                                'InsertCommand ausführen
                                Try
                                    MySqlConnection_Arbeit.Open()
                                    InsertCommand.ExecuteScalar()
                                    MySqlConnection_Arbeit.Close()
                                Catch ex As Exception
                                    'Connection failed
                                    If Not MySqlConnection_Arbeit.State = ConnectionState.Closed Then MySqlConnection_Arbeit.Close()
                                    ' An insert failure is only logged. Processing goes on with
                                    ' the wage update and the next row.
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                End Try
                            End Using
                        Else
                            'Update Query
                            SelectQuery = "UPDATE Arbeitsbericht SET Belegart=@Belegart, BelegNr=@BelegNr, MitarbeiterNr=@MitarbeiterNr, Arbeiten=@Arbeiten, Datum=@Datum, VonZeit=@VonZeit, " &
                                " BisZeit=@BisZeit, Stunden=@Stunden, Pause=@Pause, LohnartNr=@LohnartNr  WHERE GUID = @GUID "
                            'Insert Command
                            Using InsertCommand As New MySqlCommand(SelectQuery, MySqlConnection_Arbeit)
                                InsertCommand.Parameters.AddWithValue("@GUID", GUID)
                                InsertCommand.Parameters.AddWithValue("@Belegart", SQL_TableName)
                                InsertCommand.Parameters.AddWithValue("@Belegnr", AuftragNr)
                                InsertCommand.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                                InsertCommand.Parameters.AddWithValue("@Arbeiten", Arbeiten)
                                InsertCommand.Parameters.AddWithValue("@Datum", VonZeit)
                                InsertCommand.Parameters.AddWithValue("@VonZeit", VonDatum)
                                InsertCommand.Parameters.AddWithValue("@BisZeit", BisZeit)
                                InsertCommand.Parameters.AddWithValue("@Stunden", Stunden)
                                InsertCommand.Parameters.AddWithValue("@Pause", Pause)
                                InsertCommand.Parameters.AddWithValue("@LohnartNr", LohnartNr)

                                'InsertCommand ausführen
                                Try
                                    MySqlConnection_Arbeit.Open()
                                    InsertCommand.ExecuteScalar()
                                    MySqlConnection_Arbeit.Close()
                                Catch ex As Exception
                                    'Connection failed
                                    If Not MySqlConnection_Arbeit.State = ConnectionState.Closed Then MySqlConnection_Arbeit.Close()
                                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                                End Try
                            End Using
                        End If
                        ' Runs for every row, whether or not the write above succeeded, and reads
                        ' the entry back by GUID.
                        Call Arbeitszeit_LohnUpdate(GUID)
                    End Using
                Next
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the wage columns of every Arbeitsbericht entry with the given GUID. For each
    ''' entry it determines the wage group and passes it, with the rate variables, to
    ''' Arbeitszeit_GetLohn. It then adjusts the rates by the wage type's surcharge or fixed total
    ''' and writes rates and totals back by GUID. A failed read returns False, a failed update is
    ''' only logged, and otherwise no value is returned.
    ''' </summary>
    Private Function Arbeitszeit_LohnUpdate(ByVal ArbeitszeitGUID As String)
        Try
            Dim SQL_DB As String
            SQL_DB = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Arbeit & ";"
            Dim MySqlConnection_Arbeit As New MySqlConnection(SQL_DB)

            Dim SelectTable As New DataTable
            Using conn = MySqlConnection_Arbeit
                'SELECT Query
                Dim SelectQuery As String = "SELECT * From Arbeitsbericht WHERE GUID = @GUID"
                'SELECT Command
                Using SelectCommand As New MySqlCommand(SelectQuery, MySqlConnection_Arbeit)
                    SelectCommand.Parameters.AddWithValue("@GUID", ArbeitszeitGUID)
                    'SELECT Table füllen
                    Try
                        ' SELECT * is needed because LohnartNr, Stunden, LohnGrp, MitarbeiterNr
                        ' and Arbeiten are all read from the row.
                        MySqlConnection_Arbeit.Open()

                        Dim SelectDataAdapter As New MySqlDataAdapter(SelectCommand)
                        Dim SelectSqlBuilder As New MySqlCommandBuilder(SelectDataAdapter)
                        SelectDataAdapter.Fill(SelectTable)
                        SelectDataAdapter.Dispose()
                        MySqlConnection_Arbeit.Close()
                    Catch ex As Exception
                        ' Connection failed
                        If Not MySqlConnection_Arbeit.State = ConnectionState.Closed Then MySqlConnection_Arbeit.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return False
                    End Try
                End Using
            End Using

            Dim LohnartNrStunde As String = ""
            Dim Text As String = ""
            Dim ArbeitSpeicher As String = ""

            For Each row As DataRow In SelectTable.Rows
                Dim LohnartAufschlag As Double
                ' The surcharge rate of the entry's wage type is read from Lohnarten in the
                ' BlgEinst database. LohnartNr is escaped because it is placed inside the filter
                ' text. A value that does not parse as a number gives 0.
                Double.TryParse(GetValueFromTable("Lohnarten", "Aufschlagsatz", "LohnartNr = '" & MySqlHelper.EscapeString(row("LohnartNr").ToString) & "'", MySQL_DB_BlgEinst), LohnartAufschlag)

                Dim Arbeitszeit As Double
                If Not IsDBNull(row("Stunden")) Then Double.TryParse(row("Stunden"), Arbeitszeit)

                Dim LohnGrp As Integer
                If Not IsDBNull(row("LohnGrp")) Then
                    Integer.TryParse(row("LohnGrp").ToString, LohnGrp)
                    If LohnGrp = 0 Then
                        ' A LohnGrp of 0, like a null one in the Else branch, falls back to the
                        ' employee's group from Mitarb in the address database, matched on
                        ' MitarbeiterNr. That number is joined into the filter unquoted.
                        LohnGrp = GetValueFromTable("Mitarb", "LohnGrp", "Nr = " & row("MitarbeiterNr").ToString, MySQL_DB_Adressen)
                    End If
                Else
                    LohnGrp = GetValueFromTable("Mitarb", "LohnGrp", "Nr = " & row("MitarbeiterNr").ToString, MySQL_DB_Adressen)
                End If
                Dim Lohn As Double
                Dim EKLohn As Double
                Dim HauptLohnGrp As Integer = 99
                Dim Aufschlag1 As Double = 0
                Dim EK2 As Double = 0
                Dim Aufschlag2 As Double = 0
                Dim AufschlagLohnProStd As Double = 0
                Dim VKLohnProStd As Double = 0
                ' HauptLohnGrp is passed as 99 together with the entry's LohnGrp. Lohn, EKLohn and
                ' Text are used afterwards as this call leaves them.
                Call Arbeitszeit_GetLohn(HauptLohnGrp, LohnGrp, Text, Lohn, Aufschlag1, EK2, Aufschlag2, EKLohn, AufschlagLohnProStd, VKLohnProStd)
                If Not IsDBNull(row("LohnartNr")) Then LohnartNrStunde = row("LohnartNr").ToString
                Dim KzStd As Integer
                If Not IsDBNull(row("KzStd")) Then Integer.TryParse(row("KzStd"), KzStd)
                ' The KzStd read from the row is replaced by the wage type's KzStd from Lohnarten,
                ' which is 0 when the type is not found.
                KzStd = GetKzSTDLohnarten(LohnartNrStunde)

                ' KzStd -1 keeps the rates as they came back. Any other value rescales them by the
                ' surcharge percentage, e.g. Lohn 40 with Aufschlagsatz 125 becomes 50. With no
                ' surcharge, both rates are replaced by the wage type's fixed DMGesamt.
                If Not KzStd = -1 Then
                    If LohnartAufschlag <> 0 Then
                        Lohn = (Lohn * LohnartAufschlag) / 100
                        EKLohn = (EKLohn * LohnartAufschlag) / 100
                    Else
                        Dim LohnDMGesamt As Double
                        LohnDMGesamt = GetValueFromTable("Lohnarten", "DMGesamt", "LohnartNr = '" & MySqlHelper.EscapeString(LohnartNrStunde) & "'", MySQL_DB_BlgEinst)
                        Lohn = LohnDMGesamt
                        EKLohn = LohnDMGesamt
                    End If
                End If

                Dim EKLohnProStd As Double
                ' EKLohnProStd is taken after the adjustment, so the EKLohn column holds the
                ' hourly cost rate while DMGesamt holds the total.
                EKLohnProStd = EKLohn

                Dim WB_NEU As Integer
                ' The StdrdWerte setting ArbeitstundenMitLohnGrpText decides whether the work text
                ' is replaced; only -1 switches it on.
                Integer.TryParse(GetValueFromTable("StdrdWerte", "wert", "Feld = 'ArbeitstundenMitLohnGrpText'", MySQL_DB_Daten), WB_NEU)
                ArbeitSpeicher = row("Arbeiten").ToString
                If WB_NEU = -1 Then
                    ' A nonzero length counts as True, so an empty Text keeps the entry's own
                    ' Arbeiten.
                    If Len(Text) Then ArbeitSpeicher = Text
                End If

                Using conn = MySqlConnection_Arbeit
                    'SELECT Query
                    Dim SelectQuery As String = "UPDATE Arbeitsbericht SET LohnartNr=@LohnartNr, LohnGrp=@LohnGrp, LohnProStd=@LohnProStd, EKLohn=@EKLohn, LohnProStdGes=@LohnProStdGes, DMGesamt=@DMGesamt, Arbeiten=@Arbeiten " &
                                                " WHERE GUID = @GUID "
                    'SELECT Command
                    Using SelectCommand As New MySqlCommand(SelectQuery, MySqlConnection_Arbeit)
                        SelectCommand.Parameters.AddWithValue("@GUID", ArbeitszeitGUID)
                        SelectCommand.Parameters.AddWithValue("@LohnartNr", LohnartNrStunde)
                        SelectCommand.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        SelectCommand.Parameters.AddWithValue("@LohnProStd", Lohn)
                        SelectCommand.Parameters.AddWithValue("@EKLohn", EKLohnProStd)
                        ' Totals are rate times hours, e.g. Lohn 50 for Stunden 2.5 gives
                        ' LohnProStdGes 125, and EKLohn 38 gives DMGesamt 95.
                        SelectCommand.Parameters.AddWithValue("@LohnProStdGes", Lohn * Arbeitszeit)
                        SelectCommand.Parameters.AddWithValue("@DMGesamt", EKLohn * Arbeitszeit)
                        SelectCommand.Parameters.AddWithValue("@Arbeiten", ArbeitSpeicher)

                        'SELECT Table füllen
                        Try
                            MySqlConnection_Arbeit.Open()
                            SelectCommand.ExecuteScalar()
                            MySqlConnection_Arbeit.Close()
                        Catch ex As Exception
                            ' Connection failed
                            If Not MySqlConnection_Arbeit.State = ConnectionState.Closed Then MySqlConnection_Arbeit.Close()
                            ' An update failure is only logged, and the next entry is still
                            ' processed.
                            WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        End Try
                    End Using
                End Using
            Next


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Returns the KzStd value of the wage type with this number from Lohnarten. The first row with
    ''' a non-null KzStd decides. No match, only nulls, a non-numeric value or a database error all
    ''' give 0.
    ''' </summary>
    Private Function GetKzSTDLohnarten(ByVal LohnartNr As String) As Integer
        Try
            Dim KzStd As Integer = 0
            Dim SQL_DB As String
            'Verbindung aufbauen
            SQL_DB = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_BlgEinst & ";"
            Dim MySqlConnection_BlgEinst As New MySqlConnection(SQL_DB)

            Dim SelectTable As New DataTable
            Using conn = MySqlConnection_BlgEinst
                'SELECT Query
                Dim SelectQuery As String = "SELECT * FROM lohnarten WHERE LohnartNr = @LohnartNr"
                'SELECT Command
                Using SelectCommand As New MySqlCommand(SelectQuery, MySqlConnection_BlgEinst)
                    SelectCommand.Parameters.AddWithValue("@LohnartNr", LohnartNr)
                    'SELECT Table füllen
                    Try
                        MySqlConnection_BlgEinst.Open()
                        Dim SelectDataAdapter As New MySqlDataAdapter(SelectCommand)
                        Dim SelectSqlBuilder As New MySqlCommandBuilder(SelectDataAdapter)
                        SelectDataAdapter.Fill(SelectTable)
                        SelectDataAdapter.Dispose()
                        MySqlConnection_BlgEinst.Close()
                    Catch ex As Exception
                        ' Connection failed
                        If Not MySqlConnection_BlgEinst.State = ConnectionState.Closed Then MySqlConnection_BlgEinst.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        ' A query failure returns 0, the same as an unknown wage type.
                        Return 0
                    End Try
                End Using
            End Using

            For Each row As DataRow In SelectTable.Rows
                If Not IsDBNull(row("KzStd")) Then
                    ' A non-numeric value leaves 0 but still ends the search, so later rows are
                    ' not tried.
                    Integer.TryParse(row("KzStd").ToString, KzStd)
                    Exit For
                End If
            Next
            ' Arbeitszeit_LohnUpdate treats the 0 returned for an unknown or empty LohnartNr like
            ' any other value except -1, so it applies the surcharge or DMGesamt adjustment.
            Return KzStd
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return 0
        End Try
    End Function

End Module
