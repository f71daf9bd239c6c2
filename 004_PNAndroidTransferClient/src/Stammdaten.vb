Imports System.IO
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports System.ServiceModel
Imports System.Data

''' <summary>
''' Exports one MySQL table to the transfer service. ExportStammdaten stores its arguments in module
''' fields and calls Export_Tabelle. Export_Tabelle reads those fields, loads the selected rows into
''' a DataTable and serializes them to JSON. It then saves a timestamped copy under a TEMP folder
''' and sends the JSON, with the company number and password, as a StammRequest. Export_Tabelle is
''' public and takes no parameters, so a direct call works on whatever the last ExportStammdaten
''' call stored. The result is True only when rows were found and the server's ErrorNr is not 99.
''' </summary>
Module Stammdaten
    Dim Firma As String
    Dim FirmaPW As String
    Dim MySQL_DB As String
    Dim PW As String
    Dim Server As String
    Dim User As String
    Dim Port As String
    Dim Mitarbeiter As String
    Dim Delete As Boolean
    Dim AlleMitarbeiter As Boolean
    Dim Tabelle As String
    Dim ExportFilter As String
    Public Function ExportStammdaten(_Server As String, _User As String, _PW As String, _Port As String, _MySQL_DB As String, _Delete As Boolean, _Tabelle As String, _ExportFilter As String, _Mitarbeiter As String, _AlleMitarbeiter As Boolean, _Firma As String, _FirmaPW As String) As Boolean
        Server = _Server
        User = _User
        PW = _PW
        Port = _Port
        MySQL_DB = _MySQL_DB
        Delete = _Delete
        Tabelle = _Tabelle
        ExportFilter = _ExportFilter
        Mitarbeiter = _Mitarbeiter
        AlleMitarbeiter = _AlleMitarbeiter
        Firma = _Firma
        FirmaPW = _FirmaPW
        Return Export_Tabelle()

    End Function
    Public Function Export_Tabelle() As Boolean
        Dim ConStr As String = "server=" & Server & ";user=" & User & ";pwd=" & PW & ";database=" & MySQL_DB & ";port=" & Port & ";"
        Dim con As MySqlConnection = New MySqlConnection(ConStr)
        Dim dt As DataTable = New DataTable
        Using con
            Dim Sql_SELECT As String = ""
            ' Both values are spliced into the statement as text, so the filter must be a complete
            ' SQL condition: table T with filter X=1 yields SELECT * FROM T WHERE X=1, and an
            ' empty filter selects every row.
            If ExportFilter = "" Then
                Sql_SELECT = "SELECT * FROM " & Tabelle
            Else
                Sql_SELECT = "SELECT * FROM " & Tabelle & " WHERE " & ExportFilter
            End If
            Using cmd As New MySqlCommand(Sql_SELECT, con)
                Try
                    con.Open()
                    Dim da As MySqlDataAdapter = New MySqlDataAdapter(cmd)
                    da.Fill(dt)
                    da.Dispose()
                    con.Close()
                Catch ex As Exception
                    If con.State <> Data.ConnectionState.Closed Then con.Close()
                    WriteErrorLog(ex.Message & " " & ex.StackTrace)

                    Return False
                End Try
            End Using
        End Using
        If Not dt Is Nothing Then
            ' Zero rows also return False without writing or sending, so a caller cannot tell an
            ' empty table from a failed query by the result alone.
            If dt.Rows.Count > 0 Then

                Dim json = JsonConvert.SerializeObject(dt, Formatting.Indented)
                ' Date parts are not zero-padded, so month 3, day 9 at 14:05:07 give
                ' T_<year>_3_9_14_5_7.json, and two exports of one table within the same second
                ' share a file. If getTempDirectory failed, the path starts at the root of the
                ' current drive.
                Dim Path As String = getTempDirectory() & "\" & Tabelle & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                File.AppendAllText(Path, json)
                ' WriteAllText replaces what AppendAllText just wrote, so the saved file ends up
                ' holding the compact serialization while the service receives the indented one.
                File.WriteAllText(Path, JsonConvert.SerializeObject(dt))

                Dim Service As TransferService.ITransferService
                ' The parameterless constructor takes binding and address from the configured
                ' client endpoint for ITransferService.
                Service = New TransferService.TransferServiceClient()

                Dim sr As New TransferService.StammRequest
                sr.FirmaPW = FirmaPW
                sr.Daten = json
                sr.FirmaNr = Firma
                sr.Tabelle = Tabelle
                sr.MitarbeiterNr = Mitarbeiter
                sr.Filter = ExportFilter
                sr.AlleMitarbeiter = AlleMitarbeiter
                Dim srep As New TransferService.StammResponse
                srep = Service.StammFromFirmaToServer(sr)
                CType(Service, ICommunicationObject).Close()

                ' Only ErrorNr 99 counts as a failure, and its ErrorText is logged; every other
                ' number is reported as success.
                If srep.ErrorNr <> 99 Then
                    Return True
                Else
                    WriteErrorLog(srep.ErrorText)
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the parent of the current directory. At a drive root, Parent is Nothing, so the
    ''' access throws and the logged error yields an empty string.
    ''' </summary>
    Private Function getHandwerkDirectory() As String
        Try
            Dim Dir As New System.IO.DirectoryInfo(Environment.CurrentDirectory)
            Dim pDir As New System.IO.DirectoryInfo(Dir.Parent.FullName)
            Return pDir.ToString
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)

            Return ""
        End Try
        
    End Function
    ''' <summary>
    ''' Goes one level above getHandwerkDirectory and appends \TEMP, so a current directory of
    ''' C:\A\B\C gives C:\A\B and then C:\A\TEMP. The folder is not created here, and AppendAllText
    ''' needs it to exist.
    ''' </summary>
    Private Function getTempDirectory() As String
        Try
            Dim Dir As New System.IO.DirectoryInfo(getHandwerkDirectory)
            Dim pDir As New System.IO.DirectoryInfo(Dir.Parent.FullName)
            Return pDir.ToString & "\TEMP"
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return ""
        End Try
        
    End Function
End Module
