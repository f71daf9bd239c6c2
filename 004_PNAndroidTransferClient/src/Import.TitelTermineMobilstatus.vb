Option Explicit On
Option Infer On
Imports MySql.Data.MySqlClient
Imports System.Text

Partial Module Import


#Region "Titel"
    ''' <summary>
    ''' Inserts one title row for the document number into the table named Belegart plus "Titel" and
    ''' returns its new auto-increment ID. The row always gets TitelNrInt 1, description "Titel",
    ''' number "01" and the current time. Belegart is placed into the SQL text unquoted, so it must
    ''' be an existing table prefix. Errors go to the error log instead of being thrown.
    ''' </summary>
    Private Function CreateTitel(Belegart As String, BelegNr As String) As Long
        Try
            Dim _conAuftrag As MySqlConnection
            Dim _constrAuftrag As String
            Dim NewID As Integer
            Dim cmdText As String

            ' The connection string is built from module-level settings for server, user, password
            ' and the order database.
            _constrAuftrag = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            _conAuftrag = New MySqlConnection(_constrAuftrag)

            NewID = 0

            ' The command holds two statements. The INSERT returns no result set, so ExecuteScalar
            ' returns the value of the SELECT LAST_INSERT_ID() that follows, which is the ID just
            ' created on this same connection.
            cmdText = "INSERT INTO " & Belegart & "Titel (Nr, TitelNrInt, TitelBez, TitelNr, Datum) VALUES  (@Nr, @TitelNrInt, @TitelBez, @TitelNr, @Datum); SELECT LAST_INSERT_ID(); "

            Using _cmd = New MySqlCommand(cmdText, _conAuftrag)
                _cmd.Parameters.AddWithValue("@Nr", BelegNr)
                _cmd.Parameters.AddWithValue("@TitelNrInt", 1)
                _cmd.Parameters.AddWithValue("@TitelBez", "Titel")
                _cmd.Parameters.AddWithValue("@TitelNr", "01")
                _cmd.Parameters.AddWithValue("@Datum", Now)

                Try
                    _conAuftrag.Open()

                    ' LAST_INSERT_ID comes back as a 64-bit value. Convert.ToInt32 narrows it and
                    ' throws if it exceeds Int32 range, which lands in the catch below.
                    NewID = Convert.ToInt32(_cmd.ExecuteScalar())

                    _conAuftrag.Close()
                Catch ex As Exception
                    ' The open may have succeeded before the failure, so the connection is closed
                    ' here before logging.
                    If _conAuftrag.State <> ConnectionState.Closed Then
                        _conAuftrag.Close()
                    End If

                    Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

                    ' With the Long return type, False converts to 0, the same value NewID holds
                    ' when nothing was returned.
                    Return False
                End Try

                Return NewID
            End Using
        Catch ex As Exception
            ' Nothing converts to 0 for the Long result, so callers see 0 for errors outside the
            ' query as well.
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Neue Pos-Nummer"
    ''' <summary>
    ''' Returns the next integer position number for a title. It takes the highest PosNrInt among
    ''' the title's top-level rows (ParentID 0 or NULL) in the table Belegart plus "Pos" and adds
    ''' one. Example: top-level rows with PosNrInt 3, 2 and 1 give 4; no rows give 1.
    ''' </summary>
    Public Function NeuePosNrInt(Belegart As String, ByVal TitelID As Long) As Long
        Try
            Dim _PosNr As Long
            Dim _conPos As MySqlConnection
            Dim _constrPos As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim dtPos As DataTable
            Dim _SqlCommand As String

            _conPos = New MySqlConnection(_constrPos)

            ' TitelID is a Long, so concatenating it yields a plain number in the SQL; only
            ' Belegart is taken verbatim as a table prefix.
            _SqlCommand = "Select PosNrInt, ParentID From " & Belegart & "Pos where TitelID = " & _
                TitelID

            ' Sorting descending puts the largest PosNrInt first, so the loop below only has to
            ' find the first non-null value.
            _SqlCommand &= " and (ParentID = 0 or ParentID Is Null) order by PosNrInt DESC"

            dtPos = New DataTable

            Using _cmdSelect As New MySqlCommand(_SqlCommand, _conPos)
                Try
                    Dim daPos As MySqlDataAdapter
                    Dim builderPos As MySqlCommandBuilder

                    _conPos.Open()

                    daPos = New MySqlDataAdapter(_cmdSelect)
                    builderPos = New MySqlCommandBuilder(daPos)

                    daPos.Fill(dtPos)
                    daPos.Dispose()

                    _conPos.Close()
                Catch ex As Exception
                    If _conPos.State <> ConnectionState.Closed Then
                        _conPos.Close()
                    End If

                    Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

                    ' False converts to 0 for the Long return type, so a failed query reaches the
                    ' caller as 0.
                    Return False
                End Try
            End Using

            ' Nothing for an Integer is 0, so this tests for an empty result.
            If dtPos.Rows.Count = Nothing Then
                Return 1
            Else
                For Each _r As DataRow In dtPos.Rows
                    ' Rows whose PosNrInt is NULL are skipped. The first non-null one is the
                    ' maximum because of the descending sort.
                    If Not IsDBNull(_r("PosNrInt")) Then
                        ' If the value does not parse, TryParse sets _PosNr to 0 and the loop
                        ' still stops, so the result becomes 1.
                        Long.TryParse(_r("PosNrInt").ToString, _PosNr)
                        Exit For
                    End If
                Next
            End If

            ' When every row's PosNrInt is NULL, _PosNr keeps its default 0 and the result is 1.
            Return _PosNr + 1
        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the next text position number for a title. It continues from the PosNr of the
    ''' top-level row with the highest PosNrInt, ignoring rows whose PosArt is 'Text' or 'Summe',
    ''' and right-aligns the result with spaces to iLen characters. Example: lStep 10 with no
    ''' matching rows gives "  10"; after a last PosNr of "  20" it gives "  30".
    ''' </summary>
    Public Function NeuePosNr(Belegart As String, ByVal TitelID As Long, ByVal iLen As Integer, ByVal lStep As Long) As String
        Try
            Dim _PosNr As String
            Dim _conPos As MySqlConnection
            Dim _constrPos As String
            Dim dtPos As DataTable
            Dim _SqlCommand As String

            ' A step of 10 or more forces a width of four characters, overriding the caller's
            ' iLen.
            If lStep >= 10 Then iLen = 4

            ' A step of 0 is treated as 1, so the increment loop in StrIncLen runs at least once.
            If lStep = 0 Then lStep = 1

            _constrPos = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            _conPos = New MySqlConnection(_constrPos)

            _SqlCommand = "Select PosNrInt, PosNr, ParentID From " & Belegart & "Pos where TitelID = " & _
                TitelID
            ' Text and sum lines do not take part in the numbering, so they are left out of the
            ' search for the last number.
            _SqlCommand &= " and PosArt <> 'Text' and Posart <> 'Summe'"
            _SqlCommand &= " and (ParentID = 0 or ParentID Is Null) order by PosNrInt DESC"
            dtPos = New DataTable

            Using _cmdSelect As New MySqlCommand(_SqlCommand, _conPos)
                Try
                    Dim daPos As MySqlDataAdapter
                    Dim builderPos As MySqlCommandBuilder

                    _conPos.Open()

                    daPos = New MySqlDataAdapter(_cmdSelect)
                    builderPos = New MySqlCommandBuilder(daPos)

                    daPos.Fill(dtPos)
                    daPos.Dispose()

                    _conPos.Close()
                Catch ex As Exception
                    If _conPos.State <> ConnectionState.Closed Then
                        _conPos.Close()
                    End If

                    Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

                    Return False
                End Try
            End Using

            If dtPos.Rows.Count = Nothing Then
                ' The first position of an empty title is the step itself, padded; for example,
                ' step 1 with iLen 3 gives "  1".
                Return CStr(lStep).PadLeft(iLen)
            Else
                For Each _r As DataRow In dtPos.Rows
                    ' Because of the descending PosNrInt sort, the first non-null PosNr belongs to
                    ' the highest-ranked counted row.
                    If Not IsDBNull(_r("PosNr")) Then
                        _PosNr = _r("PosNr").ToString
                        Exit For
                    End If
                Next
                ' Trim of an unassigned string yields "", so a title whose rows all have NULL or
                ' blank PosNr also restarts at the step value.
                If Len(Trim(_PosNr)) = 0 Then
                    Return CStr(lStep).PadLeft(iLen)
                Else
                    ' Incrementing the existing text keeps its letters and layout; for example, "
                    ' A9" with step 1 becomes "  B0".
                    Return StrIncLen(_PosNr, iLen, lStep)
                End If
            End If

        Catch ex As Exception
            ' On an unexpected error the function ends without a Return, so callers get Nothing.
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Applies af_StrInc iStufen times, then left-pads the result with spaces until it is at least
    ''' iLen long; longer results are not shortened. Example: "  10" with width 4 and step 10 gives
    ''' "  20". The parameters are untyped Objects, so iLen and iStufen are converted where they are
    ''' used.
    ''' </summary>
    Public Function StrIncLen(ByVal s, ByVal iLen, ByVal iStufen) As String
        Try
            Dim sVal As String
            Dim i As Integer

            sVal = s

            ' For iStufen 0 or less the loop body never runs and only the padding is applied.
            For i = 1 To iStufen
                sVal = af_StrInc(sVal)
            Next i
            ' Padding happens after all increments. Since af_StrInc never changes the length, this
            ' only adds spaces when s was already shorter than iLen.
            Do While Len(sVal) < iLen
                sVal = " " & sVal
            Loop

            StrIncLen = sVal
        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Increments a position string by one like an odometer, working right to left over an
    ''' uppercased copy. Digits roll from 0 to 9 and letters from A to Z, and a roll-over carries to
    ''' the character on the left. Examples: "12" becomes "13", "A9" becomes "B0", " 9" becomes
    ''' "10". The length never changes, so "99" becomes "00" and "Z" becomes "A".
    ''' </summary>
    Public Function af_StrInc(ByVal s As String) As String
        Try
            Dim vs As String
            Dim fOK As Integer
            Dim iLen As Integer
            Dim sACT As String

            vs = UCase(s)
            ' fOK = -1 is True and means a carry is still pending. Setting it to False stops the
            ' loop after the current character is written back.
            fOK = -1
            iLen = Len(vs)

            ' With Option Strict off, And is a bitwise And of -1 or 0 with the Boolean converted
            ' to -1 or 0, which acts as a logical And.
            Do While (fOK And iLen > 0)
                sACT = Mid(vs, iLen, 1)
                If IsNumeric(sACT) Then
                    ' A comma is never incremented even if the numeric test accepts it. It is
                    ' written back unchanged and the carry moves left.
                    If sACT <> "," Then
                        ' This is a string comparison on a single digit character; "9" takes the
                        ' else branch and becomes "0" with the carry kept.
                        If sACT < "9" Then
                            sACT = Chr(Asc(sACT) + 1)
                            fOK = False
                        Else
                            sACT = "0"
                        End If
                    End If
                Else
                    ' Only A to Z roll. Because vs was uppercased, lowercase input letters count
                    ' too but come back uppercase.
                    If sACT >= "A" And sACT <= "Z" Then
                        If sACT < "Z" Then
                            sACT = Chr(Asc(sACT) + 1)
                            fOK = False
                        Else
                            sACT = "A"
                        End If
                    Else
                        ' A space reached while a carry is pending becomes the new leading symbol:
                        ' "1" if the already rewritten character to its right is a digit,
                        ' otherwise "A". Example: " Z" becomes "AA".
                        If sACT = " " And fOK Then
                            sACT = IIf(IsNumeric(Mid(vs, iLen + 1, 1)), "1", "A")
                            fOK = False
                        End If
                    End If
                End If
                ' Any other character, such as "-", is written back unchanged and a pending carry
                ' passes over it to the left. Writing back before moving left lets the space case
                ' read the updated neighbour.
                Mid(vs, iLen, 1) = sACT
                iLen = iLen - 1
            Loop

            af_StrInc = vs

        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function
#End Region

#Region "GetValueFromTable"
    ''' <summary>
    ''' Reads a single value by running SELECT Field FROM Table WHERE Filter in the database
    ''' MySQL_DB. It returns the Field column of the first row as text, or "" when there is no row
    ''' or an error occurs. Filter is inserted as raw SQL, so callers pass a complete condition with
    ''' their own quoting. Field must be one column name, because it is also used to read the row.
    ''' </summary>
    Public Function GetValueFromTable(ByVal Table As String, ByVal Field As String, ByVal Filter As String, ByVal MySQL_DB As String) As String
        Try
            Dim s As String
            Dim _conAuftrag As MySqlConnection
            Dim _constrAuftrag As String
            Dim dtSelect As DataTable

            _constrAuftrag = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB & ";"
            _conAuftrag = New MySqlConnection(_constrAuftrag)

            dtSelect = New DataTable

            s = "SELECT " & Field & " FROM " & Table & " WHERE " & Filter

            ' The Using blocks dispose of the connection and the command on every exit, including
            ' the early Return in the catch.
            Using _conAuftrag
                Using _cmdSelect As New MySqlCommand(s, _conAuftrag)
                    Try
                        Dim daPos As MySqlDataAdapter

                        _conAuftrag.Open()

                        daPos = New MySqlDataAdapter(_cmdSelect)
                        daPos.Fill(dtSelect)
                        daPos.Dispose()

                        _conAuftrag.Close()
                    Catch ex As Exception
                        Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

                        Return ""
                    End Try
                End Using
            End Using

            If dtSelect.Rows.Count > 0 Then
                ' The loop returns on its first pass, so only the first row is read; a NULL there
                ' gives "" through DBNull.ToString.
                For Each _x As DataRow In dtSelect.Rows
                    Return _x(Field).ToString
                Next
            Else
                Return ""
            End If
        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

            Return ""
        End Try
    End Function
#End Region

#Region "ImportDo_SyncTermin"

    ''' <summary>
    ''' Copies appointment rows from dt into KalenderTermine in the address database, keyed by the
    ''' GUID in TerminGUID. For each row it looks up the GUID, then inserts a new entry when none
    ''' exists or updates the existing one. SQL_TableName is stored as the Belegart of every entry.
    ''' A failed lookup ends the whole run with False, while a failed insert or update is only
    ''' logged and the loop continues.
    ''' </summary>
    Private Function ImportDo_SyncTermin(ByVal dt As DataTable, ByVal SQL_TableName As String)
        Try
            Dim _conAdresse As MySqlConnection
            Dim _constrAdresse As String
            Dim _Select As String
            Dim _rAppoint As DataRow

            _constrAdresse = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Adressen & ";"
            _conAdresse = New MySqlConnection(_constrAdresse)

            For Each _rAppoint In dt.Rows
                Using _conAdresse
                    Dim BelegNr As String
                    Dim MitarbeiterNr As Integer = 0
                    Dim MitarbText As String
                    Dim VonDatum As DateTime = Nothing
                    Dim BisDatum As DateTime = Nothing
                    Dim BisZeit As DateTime = Nothing
                    Dim VonZeit As DateTime = Nothing
                    Dim Suchbegriff As String
                    Dim Beschreibung As String
                    Dim MeldeDatumZeit As DateTime = Nothing
                    Dim KzGanztaegig As Integer
                    Dim Ort As String
                    Dim EintragsNr As String
                    Dim LastUpdated As DateTime = Nothing

                    BelegNr = _rAppoint("AuftragNr").ToString

                    Dim chars As New StringBuilder

                    ' Letters are removed from the order number and every other character is kept;
                    ' for example, "AB1234" becomes "1234" and "A-12" becomes "-12".
                    For Each c As Char In BelegNr
                        If Char.IsLetter(c) = False Then chars.Append(c)

                    Next

                    BelegNr = chars.ToString

                    EintragsNr = ""

                    _Select = "SELECT GUID From KalenderTermine WHERE GUID = @GUID"

                    Dim dtSelect As DataTable
                    Dim daSelect As MySqlDataAdapter
                    Dim builder As MySqlCommandBuilder

                    dtSelect = New DataTable

                    Using _cmdSelect As New MySqlCommand(_Select, _conAdresse)
                        ' The GUID from the incoming row is the only key used to match an existing
                        ' calendar entry.
                        If Not IsDBNull(_rAppoint("TerminGUID")) Then EintragsNr = _rAppoint("TerminGUID").ToString

                        _cmdSelect.Parameters.AddWithValue("@GUID", EintragsNr)

                        Try
                            _conAdresse.Open()

                            daSelect = New MySqlDataAdapter(_cmdSelect)
                            builder = New MySqlCommandBuilder(daSelect)

                            daSelect.Fill(dtSelect)
                            daSelect.Dispose()

                            _conAdresse.Close()
                        Catch ex As Exception
                            If _conAdresse.State <> ConnectionState.Closed Then
                                _conAdresse.Close()
                            End If

                            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

                            Return False
                        End Try
                    End Using

                    If Not IsDBNull(_rAppoint("TerminGUID")) Then EintragsNr = _rAppoint("TerminGUID").ToString

                    ' Integer.TryParse receives the cell as an Object and relies on late
                    ' conversion to String; an unparsable value leaves MitarbeiterNr at 0.
                    If Not IsDBNull(_rAppoint("MitarbNr")) Then Integer.TryParse(_rAppoint("MitarbNr"), MitarbeiterNr)

                    MitarbText = ""
                    If Not IsDBNull(_rAppoint("MitarbText")) Then MitarbText = _rAppoint("MitarbText").ToString

                    ' VonDatum and VonZeit both receive the full date-time parsed from
                    ' VonDatumZeit; the Bis pair below works the same way.
                    If Not IsDBNull(_rAppoint("VonDatumZeit")) Then DateTime.TryParse(_rAppoint("VonDatumZeit"), VonDatum)
                    If Not IsDBNull(_rAppoint("VonDatumZeit")) Then DateTime.TryParse(_rAppoint("VonDatumZeit"), VonZeit)

                    If Not IsDBNull(_rAppoint("BisDatumZeit")) Then DateTime.TryParse(_rAppoint("BisDatumZeit"), BisDatum)
                    If Not IsDBNull(_rAppoint("BisDatumZeit")) Then DateTime.TryParse(_rAppoint("BisDatumZeit"), BisZeit)
                    If Not IsDBNull(_rAppoint("KzGanztaegig")) Then Integer.TryParse(_rAppoint("KzGanztaegig").ToString, KzGanztaegig)

                    ' Date fields that are NULL or fail to parse stay at the DateTime default
                    ' value and are written with that value.
                    If Not IsDBNull(_rAppoint("MeldeDatumZeit")) Then DateTime.TryParse(_rAppoint("MeldeDatumZeit"), MeldeDatumZeit)

                    Ort = ""
                    If Not IsDBNull(_rAppoint("Ort")) Then Ort = _rAppoint("Ort").ToString

                    Suchbegriff = ""
                    If Not IsDBNull(_rAppoint("Suchbegriff")) Then Suchbegriff = _rAppoint("Suchbegriff").ToString

                    Beschreibung = ""
                    If Not IsDBNull(_rAppoint("Beschreibung")) Then Beschreibung = _rAppoint("Beschreibung").ToString

                    If Not IsDBNull(_rAppoint("LastUpdate")) Then DateTime.TryParse(_rAppoint("LastUpdate"), LastUpdated)

                    ' No matching GUID means the appointment is new.
                    If dtSelect.Rows.Count = 0 Then
                        _Select = "INSERT INTO KalenderTermine (Belegart, BelegNr, MitarbeiterNr, VonDatum, VonZeit, BisDatum, BisZeit, Suchbegriff, Beschreibung, MeldeDatumZeit, GUID, LastUpdated) " & _
                            "VALUES  (@Belegart, @BelegNr, @MitarbeiterNr, @VonDatum, @VonZeit, @BisDatum, @BisZeit, @Suchbegriff, @Beschreibung, @MeldeDatumZeit, @GUID, @LastUpdated) "
                        Using _cmdINSERT As New MySqlCommand(_Select, _conAdresse)
                            _cmdINSERT.Parameters.AddWithValue("@GUID", EintragsNr)
                            _cmdINSERT.Parameters.AddWithValue("@Belegart", SQL_TableName)
                            _cmdINSERT.Parameters.AddWithValue("@Belegnr", BelegNr)
                            _cmdINSERT.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                            _cmdINSERT.Parameters.AddWithValue("@VonDatum", VonDatum)
                            _cmdINSERT.Parameters.AddWithValue("@BisDatum", BisDatum)
                            _cmdINSERT.Parameters.AddWithValue("@VonZeit", VonZeit)
                            _cmdINSERT.Parameters.AddWithValue("@BisZeit", BisZeit)
                            _cmdINSERT.Parameters.AddWithValue("@Suchbegriff", Suchbegriff)
                            _cmdINSERT.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                            _cmdINSERT.Parameters.AddWithValue("@MeldeDatumZeit", MeldeDatumZeit)
                            _cmdINSERT.Parameters.AddWithValue("@LastUpdated", LastUpdated)
                            Try
                                _conAdresse.Open()

                                ' ExecuteScalar only runs the statement here; its return value is
                                ' ignored.
                                _cmdINSERT.ExecuteScalar()

                                _conAdresse.Close()
                            Catch ex As Exception
                                If _conAdresse.State <> ConnectionState.Closed Then
                                    _conAdresse.Close()
                                End If

                                Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            End Try
                        End Using
                    Else
                        ' The update overwrites every synced column of the entry, so values from
                        ' the incoming row replace those already stored in KalenderTermine.
                        _Select = "UPDATE KalenderTermine SET Belegart=@Belegart, BelegNr=@BelegNr, MitarbeiterNr=@MitarbeiterNr, VonDatum=@VonDatum, VonZeit=@VonZeit, BisDatum=@BisDatum, " & _
                                    " BisZeit=@BisZeit, Suchbegriff=@Suchbegriff, Beschreibung=@Beschreibung, MeldeDatumZeit=@MeldeDatumZeit, LastUpdated=@LastUpdated WHERE GUID = @GUID "
                        Using _cmdUPDATE As New MySqlCommand(_Select, _conAdresse)
                            _cmdUPDATE.Parameters.AddWithValue("@GUID", EintragsNr)
                            _cmdUPDATE.Parameters.AddWithValue("@Belegart", SQL_TableName)
                            _cmdUPDATE.Parameters.AddWithValue("@Belegnr", BelegNr)
                            _cmdUPDATE.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                            _cmdUPDATE.Parameters.AddWithValue("@VonDatum", VonDatum)
                            _cmdUPDATE.Parameters.AddWithValue("@BisDatum", BisDatum)
                            _cmdUPDATE.Parameters.AddWithValue("@VonZeit", VonZeit)
                            _cmdUPDATE.Parameters.AddWithValue("@BisZeit", BisZeit)
                            _cmdUPDATE.Parameters.AddWithValue("@Suchbegriff", Suchbegriff)
                            _cmdUPDATE.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                            _cmdUPDATE.Parameters.AddWithValue("@MeldeDatumZeit", MeldeDatumZeit)
                            _cmdUPDATE.Parameters.AddWithValue("@LastUpdated", LastUpdated)
                            Try
                                _conAdresse.Open()

                                _cmdUPDATE.ExecuteScalar()

                                _conAdresse.Close()
                            Catch ex As Exception
                                If _conAdresse.State <> ConnectionState.Closed Then
                                    _conAdresse.Close()
                                End If

                                Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
                            End Try
                        End Using
                    End If
                End Using
            Next
        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function

#End Region

#Region "Write in MobilStatusDB"

    ''' <summary>
    ''' Appends one row to Mobilstatus in the project database, recording table name, key, current
    ''' time, employee number and status. It returns True on success and False after logging any
    ''' error. Each call opens and closes its own connection.
    ''' </summary>
    Private Function MobilStatus_Add(ByVal Belegart As String, ByVal Nr As String, ByVal MitNr As Long, ByVal Status As String)
        Try
            Dim _conMobilStatus As MySqlConnection
            Dim _constrMobilStatus As String
            Dim _Insert As String

            _constrMobilStatus = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Projekt & ";"
            _conMobilStatus = New MySqlConnection(_constrMobilStatus)

            _Insert = "INSERT INTO Mobilstatus (Tabelle, KeyID, Datum, MitArbNr, Status) " & _
                "VALUES (@Tabelle, @KeyID, @Datum, @MitArbNr, @Status) "

            Using _cmd = New MySqlCommand(_Insert, _conMobilStatus)
                _cmd.Parameters.AddWithValue("@Tabelle", Belegart)
                _cmd.Parameters.AddWithValue("@KeyID", Nr)
                ' Datum comes from this client's local clock at the moment of the call.
                _cmd.Parameters.AddWithValue("@Datum", Now)
                _cmd.Parameters.AddWithValue("@MitArbNr", MitNr)
                _cmd.Parameters.AddWithValue("@Status", Status)
                Try
                    _conMobilStatus.Open()

                    _cmd.ExecuteScalar()

                    _conMobilStatus.Close()

                    Return True
                Catch ex As Exception
                    If _conMobilStatus.State <> ConnectionState.Closed Then
                        _conMobilStatus.Close()
                    End If

                    Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

                    Return False
                End Try
            End Using
        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one row to MobilStatusBelege in the project database with document type and number,
    ''' status, project ID, the current time and employee number. The Using block closes the
    ''' connection whether the insert succeeds or fails. It returns True or False the same way
    ''' MobilStatus_Add does.
    ''' </summary>
    Private Function MobilStatusBelege_Add(ByVal Belegart As String, ByVal Nr As String, ByVal MitNr As Long, ByVal Status As String, ByVal ProjektID As Long)
        Try
            Using _conMobilStatus As New MySqlConnection("server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Projekt & ";")
                Dim _cmd As New MySqlCommand("INSERT INTO MobilStatusBelege (Belegart, BelegNr, Status, ProjektID, DatumZeit, MitarbeiterNr) " & _
                    "VALUES (@Belegart, @BelegNr, @Status, @ProjektID, @DatumZeit, @MitarbeiterNr) ", _conMobilStatus)
                _cmd.Parameters.AddWithValue("@Belegart", Belegart)
                _cmd.Parameters.AddWithValue("@BelegNr", Nr)
                _cmd.Parameters.AddWithValue("@Status", Status)
                _cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                _cmd.Parameters.AddWithValue("@DatumZeit", Now)
                _cmd.Parameters.AddWithValue("@MitarbeiterNr", MitNr)
                _conMobilStatus.Open()
                _cmd.ExecuteScalar()
            End Using
            ' Reached only when the insert ran without an exception.
            Return True
        Catch ex As Exception
            Call WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function
#End Region

End Module
