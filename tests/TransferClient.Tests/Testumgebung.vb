' Shared surroundings of the transfer service's tests: the schema reloaded from stubs/handwerk, a copy of
' the sample ERP folder with its install folder AndroidWS as working directory, the web-service stand-in
' with its own data folder, and ExportDo / ImportDo called as the service calls them.
Imports System.Reflection
Imports MySql.Data.MySqlClient
Imports PN_AndroidTransferClient

Public Class Testumgebung
    Implements IDisposable

    Public Const WsAdresse As String = "http://localhost:8733/TransferService"
    Public Const Firma As String = "1000"

    Public ReadOnly Wurzel As String
    Public ReadOnly TempPfad As String
    Public ReadOnly ErpPfad As String
    Public ReadOnly InstallPfad As String
    Public ReadOnly WsDaten As String
    ''' <summary>
    ''' Each line the StandIn process writes to standard output is appended here. The handler runs
    ''' on the output-reading thread and takes this list's lock for every append.
    ''' </summary>
    Public ReadOnly WsAufrufe As New List(Of String)

    Dim StandIn As Process
    ''' <summary>
    ''' Captured when the object is created, before the constructor changes the working directory,
    ''' so that Dispose can restore it.
    ''' </summary>
    Dim AltesVerzeichnis As String = Environment.CurrentDirectory

    Public Sub New(Optional ByVal MitStandIn As Boolean = True)
        Wurzel = Path.GetDirectoryName(GetType(Testumgebung).Assembly.CodeBase.Replace("file://", ""))
        Do Until Directory.Exists(Path.Combine(Wurzel, "stubs", "handwerk"))
            Wurzel = Path.GetDirectoryName(Wurzel)
        Loop

        ' Runs through /bin/sh so that the shell performs the < redirect into the mariadb client.
        ' Ausfuehren throws on a non-zero exit code, so a failed schema load stops the
        ' constructor.
        Ausfuehren("/bin/sh", "-c ""mariadb < '" & Path.Combine(Wurzel, "stubs", "handwerk", "handwerk.sql") & "'""")

        ' A GUID in "N" format is 32 hex digits with no hyphens, so every instance gets its own
        ' temporary folder.
        TempPfad = Path.Combine(Path.GetTempPath(), "tctest_" & Guid.NewGuid.ToString("N"))
        ErpPfad = Path.Combine(TempPfad, "ERP")
        InstallPfad = Path.Combine(ErpPfad, "AndroidWS")
        WsDaten = Path.Combine(TempPfad, "ws")
        Directory.CreateDirectory(TempPfad)
        ' ErpPfad does not exist yet, so cp -r creates it as the copy instead of nesting ERP
        ' inside it. InstallPfad is then created inside that copy.
        Ausfuehren("cp", "-r '" & Path.Combine(Wurzel, "stubs", "handwerk", "ERP") & "' '" & ErpPfad & "'")
        Directory.CreateDirectory(InstallPfad)
        Directory.CreateDirectory(WsDaten)
        File.WriteAllText(Path.Combine(WsDaten, "Firmen.txt"), Firma & ";geheim" & vbLf)

        ' Builds a DataSet named EinfVar with one table, EinfVarFormat, holding a VarName column
        ' and the single row KdnName1. ExportLaufen later passes this file's path to ExportDo.
        Dim dsEinf As New DataSet("EinfVar")
        dsEinf.Tables.Add("EinfVarFormat").Columns.Add("VarName")
        dsEinf.Tables(0).Rows.Add("KdnName1")
        dsEinf.WriteXml(Path.Combine(InstallPfad, "EinfVarFormat.xml"))

        ' Fehlerdatei is deleted right after the directory change, so Fehlertext shows only what
        ' the current run wrote.
        Environment.CurrentDirectory = InstallPfad
        File.Delete(Fehlerdatei)
        If MitStandIn Then StandInStarten()
    End Sub

    Public Sub StandInStarten()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Wurzel, "stubs", "TransferService", "bin", "Release", "net48", "TransferServiceStub.exe") & """ " & WsAdresse & " """ & WsDaten & """")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        StandIn = New Process With {.StartInfo = psi}
        ' A Nothing value in e.Data marks the end of the stream, so it is not added to the list.
        AddHandler StandIn.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock WsAufrufe : WsAufrufe.Add(e.Data) : End SyncLock
        StandIn.Start()
        StandIn.BeginOutputReadLine()
        ' Polls every 100 ms until some output line contains "bereit". It throws TimeoutException
        ' after 30 seconds.
        Warten(Function() WsAufrufe.ToArray().Any(Function(z) z.Contains("bereit")), 30)
    End Sub

    Public Sub StandInBeenden()
        If StandIn Is Nothing Then Exit Sub
        ' Kill is called only while the process is still running. Resetting StandIn to Nothing
        ' makes a second call, for example from Dispose after a test has already stopped it,
        ' return at once.
        If Not StandIn.HasExited Then StandIn.Kill()
        StandIn.WaitForExit()
        StandIn = Nothing
    End Sub

    ' Error.txt beside PN_AndroidTransferClient.exe (WriteErrorLog)
    Public ReadOnly Property Fehlerdatei As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(PN_AndroidWS_Service).Assembly.Location), "Error.txt")
        End Get
    End Property

    Public Function Fehlertext() As String
        If File.Exists(Fehlerdatei) Then Return File.ReadAllText(Fehlerdatei)
        Return ""
    End Function

    ' A value of the copied hw2000.ini, read as the service reads it.
    Public Function Ini(ByVal Abschnitt As String, ByVal Schluessel As String) As String
        ' A new ConfigFile is read on each call, with an empty default and a 1024-character
        ' buffer, so edits a test makes to the ini are picked up.
        Return New ConfigFile(Path.Combine(ErpPfad, "hw2000.ini")).ReadValue(Abschnitt, Schluessel, "", 1024)
    End Function

    ' ExportDo with the service's arguments; returns when its worker has finished (unless told not to wait).
    Public Sub ExportLaufen(Optional ByVal Abwarten As Boolean = True)
        Dim K As Func(Of String, String) = Function(n) Ini("SQLServerKataloge", n)
        ' The arguments follow ExportDo's parameter order. The last one is TempPfad with a
        ' trailing separator.
        ExportDo(K("auftrag"), K("projekt"), K("adressen"), K("arbeit"), K("briefe"), K("angebot"), K("rechnung"), K("liefers"), K("gutschr"), K("bestell"), K("wartung"),
                 Ini("SQLServer", "Port"), Ini("SQLServer", "PASSWORD"), Ini("SQLServer", "User"), Ini("SQLServer", "Server"), Ini("System", "DatenPfad"),
                 Path.Combine(InstallPfad, "EinfVarFormat.xml"), K("daten"), ErpPfad, TempPfad & Path.DirectorySeparatorChar)
        If Abwarten Then WartenAufWorker(GetType(Export), "bw")
    End Sub

    ' ImportDo with the service's arguments; returns when both its workers have finished.
    Public Sub ImportLaufen()
        Dim K As Func(Of String, String) = Function(n) Ini("SQLServerKataloge", n)
        ImportDo(Ini("SQLServer", "Server"), Ini("SQLServer", "User"), Ini("SQLServer", "PASSWORD"), K("auftrag"), K("projekt"), K("adressen"), K("arbeit"), K("briefe"),
                 Ini("System", "DatenPfad"), K("daten"), K("blgeinst"))
        WartenAufWorker(GetType(Import), "bwImp", "bwImpDok")
    End Sub

    Public Shared Sub WartenAufWorker(ByVal Modul As Type, ByVal ParamArray Felder() As String)
        For Each Feld As String In Felder
            ' Reads a private shared field of the module by reflection. If no field has that name,
            ' GetField returns Nothing and the GetValue call fails.
            Dim bw As ComponentModel.BackgroundWorker = Modul.GetField(Feld, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            Warten(Function() Not bw.IsBusy, 120)
        Next
    End Sub

    Public Shared Sub Warten(ByVal Bedingung As Func(Of Boolean), ByVal Sekunden As Integer)
        ' The condition is checked before the deadline. A condition already true returns at once;
        ' otherwise Sekunden = 30 allows about 300 checks 100 ms apart.
        Dim Ende As Date = Now.AddSeconds(Sekunden)
        Do Until Bedingung()
            If Now > Ende Then Throw New TimeoutException("Bedingung nicht erfüllt")
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ' Runs SQL with the programs' user; values as @p0, @p1 ...
    Public Function Sql(ByVal Db As String, ByVal Befehl As String, ByVal ParamArray Werte() As Object) As DataTable
        Dim dt As New DataTable
        Using con As New MySqlConnection("server=" & Ini("SQLServer", "Server") & ";user=" & Ini("SQLServer", "User") & ";pwd=" & Ini("SQLServer", "PASSWORD") & ";database=" & Db & ";")
            Dim cmd As New MySqlCommand(Befehl, con)
            For i As Integer = 0 To Werte.Length - 1
                ' Parameters are named by position. Sql(db, "... WHERE a=@p0 AND b=@p1", 5, "x")
                ' binds @p0 to 5 and @p1 to "x".
                cmd.Parameters.AddWithValue("@p" & i, Werte(i))
            Next
            con.Open()
            ' Load reads every row before Using closes the connection, so the returned table needs
            ' no open connection.
            dt.Load(cmd.ExecuteReader())
        End Using
        Return dt
    End Function

    Public Function Wert(ByVal Db As String, ByVal Befehl As String, ByVal ParamArray Werte() As Object) As String
        Dim dt As DataTable = Sql(Db, Befehl, Werte)
        ' An empty result gives "". A DBNull first cell also gives "", because its ToString is
        ' empty.
        If dt.Rows.Count = 0 Then Return ""
        Return dt.Rows(0)(0).ToString
    End Function

    Public Shared Sub Ausfuehren(ByVal Programm As String, ByVal Argumente As String)
        Dim psi As New ProcessStartInfo(Programm, Argumente) With {.UseShellExecute = False}
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            ' The exception message carries the command line and its exit code. Callers rely on
            ' the throw to stop on a failed shell command.
            If p.ExitCode <> 0 Then Throw New Exception(Programm & " " & Argumente & ": " & p.ExitCode)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is stopped and the working directory restored before deletion. A failed
        ' delete is swallowed, so Dispose does not throw from the cleanup.
        StandInBeenden()
        Environment.CurrentDirectory = AltesVerzeichnis
        Try
            Directory.Delete(TempPfad, True)
        Catch
        End Try
    End Sub

End Class
