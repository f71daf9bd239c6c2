' Computes and stores cost and price figures: it looks up wage-group rates, recalculates order
' totals, updates a document's status and finds a document's first title. Each database routine
' builds its own MySQL connection from the module-level server settings, fills a DataTable with a
' parameterized query, and logs exceptions through WriteErrorLog instead of rethrowing them.
' BuO_Auftrag_Sum drives the order totals by passing one order row through the wage, sales and
' purchase helpers in turn. Each helper overwrites fields of that in-memory row, and the row's
' totals are then written back with one UPDATE. The markup helpers cal_ZuschlSatz, r_VK, r_div and
' myRound share one rounding rule, and the wage lookup relies on them.
Imports System
Imports System.Data
Imports MySql.Data.MySqlClient
Partial Module Import


    ''' <summary>
    ''' Returns its results through the ByRef arguments, so callers pass in variables that are
    ''' overwritten only when a LohnGrp row matches both group numbers. If no row matches, every
    ''' output keeps its incoming value and the function still returns True. A failed query returns
    ''' False. Any other exception is logged, and the function ends without an explicit return
    ''' value.
    ''' </summary>
    Private Function Arbeitszeit_GetLohn(ByRef _HauptLohnGrp As Integer,
                                         ByRef _LohnGrp As Integer,
                                         ByRef _Bez As String,
                                         ByRef _EK1 As Double,
                                         ByRef _Aufschlag1 As Double,
                                         ByRef _EK2 As Double,
                                         ByRef _Aufschlag2 As Double,
                                         ByRef _EKLohnProStd As Double,
                                         ByRef _AufschlagLohnProStd As Double,
                                         ByRef _VKLohnProStd As Double)
        Try
            ' VKMOD and AufschlagMOD hold the stored sales rate and markup, which are inputs to
            ' the markup recalculation below rather than outputs.
            Dim VKMOD As Double
            Dim AufschlagMOD As Double
            Dim EKLohnNurLohnkosten As Integer
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_BlgEinst & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)

            Dim DT As New DataTable
            Using mySQLconnection
                Dim msstr As String = "SELECT * From LohnGrp WHERE LohnHptGrp = @LohnHptGrp AND LohnGrp = @LohnGrp"
                Using mySqlCommand As New MySqlCommand(msstr, mySQLconnection)
                    mySqlCommand.Parameters.AddWithValue("@LohnHptGrp", _HauptLohnGrp)
                    mySqlCommand.Parameters.AddWithValue("@LohnGrp", _LohnGrp)

                    Try
                        mySQLconnection.Open()
                        Dim mySQLAdapter As New MySqlDataAdapter(mySqlCommand)
                        Dim mySQLCmdBuilder As New MySqlCommandBuilder(mySQLAdapter)
                        mySQLAdapter.Fill(DT)
                        mySQLAdapter.Dispose()
                        mySQLconnection.Close()

                    Catch ex As Exception
                        If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return False
                    End Try
                End Using
            End Using
            ' The filter is on both group keys, so normally at most one row is read. If several
            ' rows match, the last one processed supplies the outputs.
            For Each row As DataRow In DT.Rows
                _Bez = row("Bez").ToString
                Double.TryParse(row("EK1").ToString, _EK1)
                Double.TryParse(row("Aufschlag1").ToString, _Aufschlag1)
                Double.TryParse(row("EK2").ToString, _EK2)
                Double.TryParse(row("Aufschlag2").ToString, _Aufschlag2)
                Double.TryParse(row("VKLohnProStd").ToString, VKMOD)
                Double.TryParse(row("AufschlagLohnProStd").ToString, AufschlagMOD)
                ' The EKLohnNurLohnkosten setting comes from the project database and is read
                ' again for each row. If it is missing or not an integer, TryParse leaves 0, which
                ' selects the Else branch.
                Integer.TryParse(GetValueFromTable("Projektstdrdwerte", "wert", "Feld = 'EKLohnNurLohnkosten'", MySQL_DB_Projekt), EKLohnNurLohnkosten)
                ' With the setting at -1, the cost per hour is taken from EK2, and the markup is
                ' recomputed so that cost plus markup gives the stored sales rate. For example,
                ' EK2 40, VKLohnProStd 52 and a stored markup of 25 give 30, because 40 * 1.25 =
                ' 50 does not equal 52. Otherwise the EKLohnProStd column and the stored markup
                ' are used unchanged.
                If EKLohnNurLohnkosten = -1 Then
                    Double.TryParse(row("EK2").ToString, _EKLohnProStd)
                    _AufschlagLohnProStd = cal_ZuschlSatz(_EKLohnProStd, VKMOD, AufschlagMOD)
                Else
                    Double.TryParse(row("EKLohnProStd").ToString, _EKLohnProStd)
                    _AufschlagLohnProStd = AufschlagMOD
                End If

                Double.TryParse(row("VKLohnProStd").ToString, _VKLohnProStd)
            Next
            Return True
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Function
    ''' <summary>
    ''' Sets the status of document Nr in the table named by Belegart. True means the UPDATE ran
    ''' without error, not that a row matched, because the affected-row count is not checked.
    ''' </summary>
    Private Function WriteAuftragStatusGesendet(ByVal Nr As Long, ByVal Belegart As String, ByVal Status As String)
        Dim strSQL As String
        Try
            ' Belegart is concatenated into the SQL as a table name, because identifiers cannot be
            ' passed as parameters. That is why it is checked against the letters, digits and
            ' underscore rule first.
            If Not IsSafeTableName(Belegart) Then Return False
            ' database connection string
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)
            strSQL = ""
            ' The BuO_Auftrag table keeps this value in its Mobilstatus column, while every other
            ' document table uses Status.
            If Belegart <> "BuO_Auftrag" Then
                strSQL = "UPDATE " & Belegart & " SET Status = @Status WHERE Nr = @Nr "
            Else
                strSQL = "UPDATE " & Belegart & " SET Mobilstatus = @Status WHERE Nr = @Nr "
            End If


            Using mysqlcommand As New MySqlCommand(strSQL, mySQLconnection)
                mysqlcommand.Parameters.AddWithValue("@Status", Status)
                mysqlcommand.Parameters.AddWithValue("@Nr", Nr)
                Try
                    mySQLconnection.Open()
                    mysqlcommand.ExecuteScalar()
                    mySQLconnection.Close()
                    Return True
                Catch ex As Exception
                    If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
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
    ''' Accepts a name only if each character is a letter, a digit or an underscore, so spaces,
    ''' quotes, dots and semicolons are rejected. Char.IsLetterOrDigit also accepts non-ASCII
    ''' letters. A null or empty name returns True.
    ''' </summary>
    Private Function IsSafeTableName(ByVal Name As String) As Boolean
        If String.IsNullOrEmpty(Name) Then Return True
        For Each ch As Char In Name
            If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns the percentage markup that turns EK into VK. The previous markup is kept when it
    ''' still reproduces VK after rounding to two decimals, so an existing rate is not replaced by a
    ''' slightly different recalculated one. If an exception occurs, it is logged and the function
    ''' returns no explicit value.
    ''' </summary>
    Public Function cal_ZuschlSatz(ByVal EK As Double, ByVal VK As Double, ByVal OldAufschlag As Double)
        Try
            Dim EK1, VK1, Zuschlsatz As Double


            EK1 = EK
            VK1 = VK
            ' For example, EK 40, VK 50 and OldAufschlag 25 give r_VK(40, 25) = 50.00, which
            ' matches, so 25 is returned unchanged.
            If r_VK(EK1, OldAufschlag) = VK1 Then
                Return OldAufschlag
            Else
                ' If the division throws, the error value 0 comes back. That value, and a VK of 0,
                ' both lead to a markup of 0 rather than -100.
                Zuschlsatz = r_div(VK1, EK1, 0)
                If Zuschlsatz = 0 Then
                    Return 0
                Else
                    ' A ratio of 1.3 becomes (1.3 - 1) * 100 = 30, rounded to four decimals so
                    ' that floating-point residue such as 30.000000000000004 disappears.
                    Return myRound((Zuschlsatz - 1) * 100, 4)
                End If

            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Computes the sales price as EK plus a percentage markup, rounded to two decimals. For
    ''' example, EK 40 with markup 25 gives 40 * 1.25 = 50. The Object parameters are converted to
    ''' Double on assignment. When EK is 0, the If is skipped and the function returns the Double
    ''' default 0.
    ''' </summary>
    Public Function r_VK(ByVal EK As Object, ByVal Zuschlsatz As Object) As Double
        Try
            Dim zsatz As Double = Zuschlsatz
            Dim ek1 As Double

            ek1 = EK
            If ek1 <> 0 Then
                Return myRound(ek1 * (1 + (zsatz / 100)), 2)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)

        End Try
    End Function

    ''' <summary>
    ''' Divides two values that are converted at run time, and returns Fehlerwert only when the
    ''' division raises an exception. Any exception is swallowed without logging.
    ''' </summary>
    Public Function r_div(ByVal Dividend As Object, ByVal divisor As Object, ByVal Fehlerwert As Object) As Double
        Try
            Return (Dividend / divisor)
        Catch ex As Exception

        End Try
        Return Fehlerwert
    End Function

    ''' <summary>
    ''' Rounds half away from zero by adding 0.5 with the sign of d and truncating with Fix. For
    ''' example, 1.25 to one decimal gives Fix(12.5 + 0.5) / 10 = 1.3, and -1.25 gives Fix(-12.5 -
    ''' 0.5) / 10 = -1.3. The multiplier 10 ^ decimals is a Double converted to Long.
    ''' </summary>
    Function myRound(ByVal d As Double, ByVal decimals As Integer) As Double
        Try
            Dim mult As Long = 10 ^ decimals
            Return Fix(d * mult + 0.5 * Math.Sign(d)) / mult
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try


    End Function
    ''' <summary>
    ''' Recomputes the hours, wage cost, sales total, material, external and overall cost of one
    ''' BuO_Auftrag order, then stores them on that order's row. The helper calls must come before
    ''' reading BelegEKLohn, BelegEKMat and BelegEKFremd, because the helpers fill those fields.
    ''' </summary>
    Function BuO_Auftrag_Sum(ByVal AuftragNr As Integer)
        ' These accumulators start at 0 and are declared outside the row loop, so a NULL column
        ' leaves whatever value they already hold.
        Dim EKLohn, EKMat, EKFremd As Double
        Try
            ' database connection string
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)
            Dim DT As New DataTable
            Using mySQLconnection
                Dim msstr As String = "SELECT * From BuO_Auftrag WHERE Nr = @Nr"
                Using mySqlCommand As New MySqlCommand(msstr, mySQLconnection)
                    mySqlCommand.Parameters.AddWithValue("@Nr", AuftragNr)

                    Try
                        mySQLconnection.Open()
                        Dim mySQLAdapter As New MySqlDataAdapter(mySqlCommand)
                        Dim mySQLCmdBuilder As New MySqlCommandBuilder(mySQLAdapter)
                        mySQLAdapter.Fill(DT)
                        mySQLAdapter.Dispose()
                        mySQLconnection.Close()


                    Catch ex As Exception
                        If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return False
                    End Try
                End Using
            End Using
            For Each row As DataRow In DT.Rows
                ' Each helper takes the order number from the row itself and returns the same row
                ' with its fields overwritten. If a helper's query finds nothing, the fields keep
                ' the values loaded from the database.
                row = BuO_Auftrag_Sum_Lohn(row("Nr").ToString, row)
                row = BuO_Auftrag_Sum_VK(row("Nr").ToString, row)
                row = BuO_Auftrag_Sum_EK(row("Nr").ToString, row)
                If IsDBNull(row("BelegEKLohn")) = False Then Double.TryParse(row("BelegEKLohn").ToString, EKLohn)
                If IsDBNull(row("BelegEKMat")) = False Then Double.TryParse(row("BelegEKMat").ToString, EKMat)
                If IsDBNull(row("BelegEKFremd")) = False Then Double.TryParse(row("BelegEKFremd").ToString, EKFremd)
                row.BeginEdit()
                ' The total cost is the sum of the three components, each rounded to two decimals
                ' first. For example, 10.004 + 5.006 + 1 gives 10.00 + 5.01 + 1.00 = 16.01.
                row("BelegEK") = myRound(EKLohn, 2) + myRound(EKMat, 2) + myRound(EKFremd, 2)
                row.EndEdit()

                ' The sums are written back to the order.
                Using mySQLconnectionUpdate As New MySqlConnection(conSQLstr)
                    Using mySqlCommand As New MySqlCommand("UPDATE BuO_Auftrag SET BelegStunden = @BelegStunden, BelegEKLohn = @BelegEKLohn, BelegVK = @BelegVK, BelegEKMat = @BelegEKMat, BelegEKFremd = @BelegEKFremd, BelegEK = @BelegEK WHERE Nr = @Nr", mySQLconnectionUpdate)
                        ' Every parameter value is read from the updated in-memory row, so the
                        ' parameter names must match the column names of BuO_Auftrag exactly, and
                        ' Nr identifies the row to update.
                        For Each Feld As String In {"BelegStunden", "BelegEKLohn", "BelegVK", "BelegEKMat", "BelegEKFremd", "BelegEK", "Nr"}
                            mySqlCommand.Parameters.AddWithValue("@" & Feld, row(Feld))
                        Next
                        mySQLconnectionUpdate.Open()
                        mySqlCommand.ExecuteScalar()
                    End Using
                End Using

            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Writes the sum of work-report hours and wage cost for the order into BelegStunden and
    ''' BelegEKLohn. If the query fails, the error is logged and rw is returned without changes. An
    ''' exception outside the query returns Nothing.
    ''' </summary>
    Private Function BuO_Auftrag_Sum_Lohn(ByVal AuftragNr As Integer, ByRef rw As DataRow) As DataRow
        Dim Stunden, EKLohn As Double
        Try
            Stunden = 0.0
            EKLohn = 0.0
            ' database connection string
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)
            Dim DT As New DataTable
            Using mySQLconnection
                ' The inner query tags each work report with hour flags from its wage type.
                ' NurStunden counts hours only where KzStd is set, while DMGesamt is summed for
                ' every report. Grouping by Belegart and BelegNr, combined with the HAVING filter,
                ' keeps only reports that belong to a BuO_Auftrag document with this number.
                Dim msstr As String = "Select Belegart, BelegNr, Sum(NurStunden) AS BelegStunden, Sum(DMGesamt) as BelegEKLohn" _
                                     & " FROM " _
                                     & " (SELECT DISTINCTROW Arbeitsbericht.*, Arbeitsbericht.LohnProStd AS Lohn, If(KzProduktiv,Stunden,0) AS ProduktivStunden, If(KzStd,Stunden,0) AS NurStunden, If(KzStd,LohnProStdGes,0) AS NurLohnProStdGes, Lohnarten.KzStd, Lohnarten.Bez AS LohnartBez, Projekt.Bez, Projekt.Suchwort " _
                                     & " FROM (Arbeitsbericht LEFT JOIN Lohnarten ON Arbeitsbericht.LohnartNr = Lohnarten.LohnartNr) LEFT JOIN Projekt ON Arbeitsbericht.ProjektID = Projekt.ProjektID " _
                                     & " WHERE BelegNr = @BelegNr ORDER BY Arbeitsbericht.Datum, Arbeitsbericht.vonZeit, Arbeitsbericht.ID) AS Arbeitsbericht " _
                                     & " GROUP BY Belegart, Belegnr Having (Belegart = 'Buo_Auftrag') "
                Using mySqlCommand As New MySqlCommand(msstr, mySQLconnection)
                    mySqlCommand.Parameters.AddWithValue("@BelegNr", AuftragNr)

                    Try
                        mySQLconnection.Open()
                        Dim mySQLAdapter As New MySqlDataAdapter(mySqlCommand)
                        Dim mySQLCmdBuilder As New MySqlCommandBuilder(mySQLAdapter)
                        mySQLAdapter.Fill(DT)
                        mySQLAdapter.Dispose()
                        mySQLconnection.Close()


                    Catch ex As Exception
                        If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    End Try
                End Using
            End Using
            For Each row As DataRow In DT.Rows
                ' Stunden and EKLohn start at 0 on each call, so a NULL sum is written as 0 rather
                ' than as the row's previous value.
                If IsDBNull(row("BelegStunden")) = False Then Double.TryParse(row("BelegStunden").ToString, Stunden)
                If IsDBNull(row("BelegEKLohn")) = False Then Double.TryParse(row("BelegEKLohn").ToString, EKLohn)
                rw.BeginEdit()
                rw("BelegStunden") = Stunden
                rw("BelegEKLohn") = EKLohn
                rw.EndEdit()


            Next
            Return rw
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Totals the order's positions in BuO_AuftragPos, and only the PosVK total is copied into
    ''' BelegVK. With no positions, BelegVK keeps its loaded value.
    ''' </summary>
    Private Function BuO_Auftrag_Sum_VK(ByVal AuftragNr As Integer, ByVal rw As DataRow) As DataRow
        Dim VK As Double
        Try
            Dim DT As New DataTable


            ' database connection string
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)
            Using mySQLconnection
                Dim msstr As String = "SELECT BuO_AuftragPos.Nr, Sum(BuO_AuftragPos.PosEKMat) AS PosEKMat, Sum(BuO_AuftragPos.PosEKFremd) AS PosEKFremd, Sum(BuO_AuftragPos.PosEKLohn) AS PosEKLohn, Sum(BuO_AuftragPos.PosEK) AS PosEK, Sum(BuO_AuftragPos.PosVK) AS PosVK " _
                                    & " FROM BuO_AuftragPos " _
                                    & " WHERE BuO_AuftragPos.Nr = @BelegNr " _
                                    & " GROUP BY BuO_AuftragPos.Nr "
                Using mySqlCommand As New MySqlCommand(msstr, mySQLconnection)
                    mySqlCommand.Parameters.AddWithValue("@BelegNr", AuftragNr)

                    Try
                        mySQLconnection.Open()
                        Dim mySQLAdapter As New MySqlDataAdapter(mySqlCommand)
                        Dim mySQLCmdBuilder As New MySqlCommandBuilder(mySQLAdapter)
                        mySQLAdapter.Fill(DT)
                        mySQLAdapter.Dispose()
                        mySQLconnection.Close()


                    Catch ex As Exception
                        If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    End Try
                End Using
                For Each row As DataRow In DT.Rows
                    If IsDBNull(row("PosVK")) = False Then Double.TryParse(row("PosVK").ToString, VK)
                    rw.BeginEdit()
                    rw("BelegVK") = VK
                    rw.EndEdit()


                Next
            End Using

            Return rw
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Splits the order's material lines into two totals: lines whose posart is Normal or NULL
    ''' count toward BelegEKMat, and lines whose posart is Fremd count toward BelegEKFremd. Lines
    ''' with any other posart count toward neither.
    ''' </summary>
    Private Function BuO_Auftrag_Sum_EK(ByVal AuftragNr As Integer, ByVal rw As DataRow) As DataRow
        Dim EKMat As Double
        Dim EKFremd As Double
        Try
            Dim DT As New DataTable


            ' database connection string
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)
            Using mySQLconnection
                Dim msstr As String = "SELECT BuO_AuftragPosMat.Nr, Sum(If(posart='Normal' Or Posart Is Null,PosEKmat,0)) AS PosEK_Mat, Sum(If(posart='Fremd',PosEKmat,0)) AS PosEKFremd " _
                                    & " FROM BuO_AuftragPosMat " _
                                    & " WHERE BuO_AuftragPosMat.Nr = @BelegNr " _
                                    & " GROUP BY BuO_AuftragPosMat.Nr"
                Using mySqlCommand As New MySqlCommand(msstr, mySQLconnection)
                    mySqlCommand.Parameters.AddWithValue("@BelegNr", AuftragNr)

                    Try
                        mySQLconnection.Open()
                        Dim mySQLAdapter As New MySqlDataAdapter(mySqlCommand)
                        Dim mySQLCmdBuilder As New MySqlCommandBuilder(mySQLAdapter)
                        mySQLAdapter.Fill(DT)
                        mySQLAdapter.Dispose()
                        mySQLconnection.Close()


                    Catch ex As Exception
                        If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    End Try
                End Using
                For Each row As DataRow In DT.Rows
                    If IsDBNull(row("PosEKFremd")) = False Then Double.TryParse(row("PosEKFremd").ToString, EKFremd)
                    If IsDBNull(row("PosEK_Mat")) = False Then Double.TryParse(row("PosEK_Mat").ToString, EKMat)
                    rw.BeginEdit()
                    rw("BelegEKFremd") = EKFremd
                    rw("BelegEKMat") = EKMat
                    rw.EndEdit()


                Next
            End Using
            Return rw
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Returns the TitelID of the lowest positive TitelNrInt in the title table for this document
    ''' type. For example, Belegart BuO_Auftrag reads BuO_AuftragTitel. The result is 0 when the
    ''' name fails the check, no title matches or an error occurs.
    ''' </summary>
    Private Function GetFirstTitelID(ByVal Belegart As String, ByVal BelegNr As String) As Long
        Try
            If Not IsSafeTableName(Belegart) Then Return 0
            ' database connection string
            Dim conSQLstr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB_Auftrag & ";"
            Dim mySQLconnection As New MySqlConnection(conSQLstr)
            Dim msstr As String = "SELECT TitelID, TitelNrInt FROM " & Belegart & "Titel " _
                                & "WHERE Nr = @Nr AND TitelNrInt > 0 " _
                                & "ORDER BY TitelNrInt ASC "
            Dim DT As New DataTable
            Using mySqlCommand As New MySqlCommand(msstr, mySQLconnection)
                mySqlCommand.Parameters.AddWithValue("@Nr", BelegNr)

                Try
                    mySQLconnection.Open()
                    Dim mySQLAdapter As New MySqlDataAdapter(mySqlCommand)
                    Dim mySQLCmdBuilder As New MySqlCommandBuilder(mySQLAdapter)
                    mySQLAdapter.Fill(DT)
                    mySQLAdapter.Dispose()
                    mySQLconnection.Close()

                Catch ex As Exception
                    If mySQLconnection.State <> ConnectionState.Closed Then mySQLconnection.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)
                    Return 0
                End Try
            End Using

            ' Sorting by TitelNrInt in ascending order puts the wanted title first, so only the
            ' first row is parsed and the loop is left at once. A TitelID that cannot be parsed
            ' yields 0.
            If DT.Rows.Count = 0 Then Return 0

            Dim TitelID As Long = 0
            For Each rw As DataRow In DT.Rows
                Long.TryParse(rw("TitelID").ToString, TitelID)
                Exit For
            Next

            Return TitelID
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return 0
        End Try
    End Function

End Module
