Imports MySql.Data.MySqlClient

''' <summary>
''' Shows the Mobilstatus table in a grid.
''' </summary>
Public Class frmHistorie

    Private Sub frmHistorie_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Die Verbindungsdaten hat der laufende Monitor beim Start aus der hw2000.ini gelesen
        Dim Monitor As PN_AndroidWS_Service_Monitor = Application.OpenForms.OfType(Of PN_AndroidWS_Service_Monitor)().First()

        Try
            ' The connection values are read from the monitor form that is already open.
            Dim MySQLConStr As String = "server=" & Monitor.Server & ";user=" & Monitor.User & ";pwd=" + Monitor.PW & ";database=" & Monitor.MySQL_DB_Projekt & ";port=" & Monitor.Port & ";"
            Dim DT_Historie As New DataTable

            Using DB_Con As New MySqlConnection(MySQLConStr)
                ' Entries with the same Datum are ordered by descending ID, so the newest entry
                ' stays on top.
                Using DB_da As New MySqlDataAdapter("SELECT Tabelle, KeyID, Datum, MitArbNr, Status FROM Mobilstatus ORDER BY Datum DESC, ID DESC", DB_Con)
                    DB_da.Fill(DT_Historie)
                End Using
            End Using

            dgvHistorie.DataSource = DT_Historie

        Catch ex As Exception
            ' On an error the grid stays empty, and the error is logged through the monitor.
            Monitor.WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

End Class
