Imports System.ServiceProcess
Imports System.IO
Imports System.IO.Compression
Imports System.Data

Imports System.Threading
Imports MySql.Data.MySqlClient

Imports PN_AndroidWS_Service_Monitor.TransferService

''' <summary>
''' Hidden Windows Forms window whose context menu watches and controls the PN_AndroidWS_Service
''' Windows service and offers its updates. On load it finds the installation directory from
''' Config.xml and reads the database connection and catalog names from hw2000.ini. It then pulls
''' the web service address, credentials and installed version from the Stdrdwerte table, and starts
''' three timers. One fast timer mirrors the service status into a menu item, another repaints the
''' version item from Versionstext, and a 5-second timer asks the web service for the minimum and
''' offered versions and rewrites Versionstext and DownloadVersion. Clicking the version item
''' downloads, unpacks and launches the setup when an update is pending, and errors are appended to
''' a log file beside the executable.
''' </summary>
Public Class PN_AndroidWS_Service_Monitor

    ''' <summary>
    ''' Connection settings and per-catalog database names, filled by the load handler from the
    ''' SQLServer and SQLServerKataloge sections of hw2000.ini. They stay empty when the ini is
    ''' missing or SQL is not enabled. GetValueFromTable builds its connection string from Server,
    ''' User, PW and Port plus whichever database name it is given.
    ''' </summary>
    Friend Server As String = String.Empty,
        User As String = String.Empty,
        PW As String = String.Empty,
        Port As String = String.Empty,
        MySQL_DB_Auftrag As String = String.Empty,
        MySQL_DB_Projekt As String = String.Empty,
        MySQL_DB_Adressen As String = String.Empty,
        MySQL_DB_Arbeit As String = String.Empty,
        MySQL_DB_Briefe As String = String.Empty,
        MySQL_DB_Angebot As String = String.Empty,
        MySQL_DB_Rechnung As String = String.Empty,
        MySQL_DB_Lieferschein As String = String.Empty,
        MySQL_DB_Gutschrift As String = String.Empty,
        MySQL_DB_Bestellung As String = String.Empty,
        MySQL_DB_WaBericht As String = String.Empty,
        MySQL_DB_Daten As String = String.Empty,
        MySQL_DB_BlgEinst As String = String.Empty,
        MySQL_DB_Material As String = String.Empty,
        MySQL_DB_HwSystem As String = String.Empty,
         DatenPfad As String = String.Empty


    ''' <summary>
    ''' Web service endpoint and company credentials read from Stdrdwerte at load; CheckUpdates
    ''' sends them with every version request.
    ''' </summary>
    Dim Ws_URL As String = "", Ws_Firma_User As String = "", Ws_Firma_PW As String = ""

    Dim aktVersion As String = ""
    ''' <summary>
    ''' Shared by CheckUpdates, which writes it, Timer2_Tick, which copies it into the version item,
    ''' and VersionToolStripMenuItem_Click, which starts a download only when it contains "Das
    ''' Update". The phrases "muss installiert werden" and "Das Update" are matched as text, so
    ''' rewording these messages changes behaviour.
    ''' </summary>
    Dim Versionstext As String = ""

    ''' <summary>
    ''' Version that DownloadUpdate will fetch. Nothing or an empty string means no download is
    ''' offered. CheckUpdates sets it to the offered version in both update cases and clears it when
    ''' the installed version is current.
    ''' </summary>
    Dim DownloadVersion As String

    Private Sub PN_AndroidWS_Service_Monitor_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' The form itself is never shown; all interaction goes through the context menu.
            Me.Visible = False
            Me.Opacity = 0
            Me.ShowInTaskbar = False

            ' Must run first, because it sets HandwerkPfad and the ini path below is built from
            ' it. Without a matching Config.xml entry, HandwerkPfad stays empty and Path.Combine
            ' yields the bare name "hw2000.ini", which is resolved against the current working
            ' directory.
            getHandwerkPfad()


            If File.Exists(Path.Combine(HandwerkPfad, "hw2000.ini")) = True Then

                Dim SettFile As New ConfigFile(Path.Combine(HandwerkPfad, "hw2000.ini"))

                Dim SQL_Server_Config As String = SettFile.ReadValue("SQLServer", "Aktiviert", "", 1024)

                ' Only the value "-1" enables this branch. Any other value leaves every connection
                ' field empty, so the later database lookups return empty strings.
                If SQL_Server_Config = "-1" Then 'SQL

                    Server = SettFile.ReadValue("SQLServer", "Server", "", 1024)
                    Port = SettFile.ReadValue("SQLServer", "Port", "", 1024)
                    User = SettFile.ReadValue("SQLServer", "User", "", 1024)
                    ' The encrypted PWD entry is tried first; when decryption yields an empty
                    ' string, the plain PASSWORD entry is used instead.
                    PW = str_Entschluesseln(SettFile.ReadValue("SQLServer", "PWD", "", 1024), "SQLServer_PWD")
                    If Len(PW) = 0 Then PW = SettFile.ReadValue("SQLServer", "PASSWORD", "", 1024)

                    HandwerkPfadOriginal = SettFile.ReadValue("System", "ProgrammPfad", "", 1024)

                    MySQL_DB_Auftrag = SettFile.ReadValue("SQLServerKataloge", "auftrag", "", 1024)
                    MySQL_DB_Projekt = SettFile.ReadValue("SQLServerKataloge", "projekt", "", 1024)
                    MySQL_DB_Adressen = SettFile.ReadValue("SQLServerKataloge", "adressen", "", 1024)
                    MySQL_DB_Arbeit = SettFile.ReadValue("SQLServerKataloge", "arbeit", "", 1024)
                    MySQL_DB_Briefe = SettFile.ReadValue("SQLServerKataloge", "briefe", "", 1024)
                    MySQL_DB_Daten = SettFile.ReadValue("SQLServerKataloge", "daten", "", 1024)
                    MySQL_DB_Angebot = SettFile.ReadValue("SQLServerKataloge", "angebot", "", 1024)
                    MySQL_DB_Rechnung = SettFile.ReadValue("SQLServerKataloge", "rechnung", "", 1024)
                    MySQL_DB_Lieferschein = SettFile.ReadValue("SQLServerKataloge", "liefers", "", 1024)
                    MySQL_DB_Gutschrift = SettFile.ReadValue("SQLServerKataloge", "gutschr", "", 1024)
                    MySQL_DB_Bestellung = SettFile.ReadValue("SQLServerKataloge", "bestell", "", 1024)
                    MySQL_DB_WaBericht = SettFile.ReadValue("SQLServerKataloge", "wartung", "", 1024)
                    MySQL_DB_BlgEinst = SettFile.ReadValue("SQLServerKataloge", "blgeinst", "", 1024)
                    MySQL_DB_Daten = SettFile.ReadValue("SQLServerKataloge", "daten", "", 1024)
                    MySQL_DB_Material = SettFile.ReadValue("SQLServerKataloge", "material", "", 1024)
                    MySQL_DB_HwSystem = SettFile.ReadValue("SQLServerKataloge", "hwsystem", "", 1024)

                    DatenPfad = SettFile.ReadValue("System", "DatenPfad", "", 1024)

                    ' These lookups need Server, User, PW, Port and MySQL_DB_Daten, which is why
                    ' they come after the ini reads. Each returns an empty string when the row is
                    ' missing or the query fails.
                    Ws_URL = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSURL'", MySQL_DB_Daten)
                    Ws_Firma_User = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSBenutzer'", MySQL_DB_Daten)
                    Ws_Firma_PW = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_WSPasswort'", MySQL_DB_Daten)
                    aktVersion = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_VersIst_WinDienst'", MySQL_DB_Daten)

                    Versionstext = "Version: " & aktVersion

                    ' Finds the version item by its initial text starting with "Version".
                    ' Timer2_Tick later locates the same item by name, because its text changes
                    ' once CheckUpdates has run.
                    For Each obj As ToolStripItem In ContextMenuStrip1.Items
                        If obj.Text.StartsWith("Version") Then
                            obj.Text = Versionstext
                            Exit For
                        End If
                    Next

                End If

            End If

            ' Timer1 polls the service status and Timer2 refreshes the version item every 100 ms;
            ' TimerCheckUpdt queries the update web service every 5 seconds.
            Timer1.Interval = 100
            Timer1.Enabled = True
            Timer1.Start()

            Timer2.Interval = 100
            Timer2.Enabled = True
            Timer2.Start()

            TimerCheckUpdt.Interval = 5000
            TimerCheckUpdt.Enabled = True
            TimerCheckUpdt.Start()

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub
    Private Sub PNAndroidWSServiceStartenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PNAndroidWSServiceStartenToolStripMenuItem.Click
        Try
            ' Service control goes through a separate helper executable beside this one, which
            ' receives a quoted "Start" argument; this form never starts or stops the service
            ' directly.
            System.Diagnostics.Process.Start(Path.Combine(ApplicationPath(), "PN_AndroidWS_Service_StartStop.exe"), """Start""")

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Private Sub PNAndroidWSServiceBeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PNAndroidWSServiceBeendenToolStripMenuItem.Click

        Try
            ' Same helper as the start item, with a quoted "Stop" argument.
            System.Diagnostics.Process.Start(Path.Combine(ApplicationPath(), "PN_AndroidWS_Service_StartStop.exe"), """Stop""")

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub
    Private Sub FehlerdateiPrüfenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FehlerdateiPrüfenToolStripMenuItem.Click
        Try
            ' Opens Error.txt from the application directory in Notepad; this class writes its own
            ' errors to Error_Monitor.txt instead.
            If File.Exists(Path.Combine(ApplicationPath(), "Error.txt")) = True Then
                System.Diagnostics.Process.Start("notepad.exe", Path.Combine(ApplicationPath(), "Error.txt"))
            Else
                MessageBox.Show("Die Datei " & Path.Combine(ApplicationPath(), "Error.txt") & " konnte leider nicht gefunden werden", "ZENDAVIO AndroidWS Service Monitor", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Directory of the entry executable. The helper, Config.xml, the logs and the Update folder
    ''' are all resolved there, regardless of the current working directory.
    ''' </summary>
    Private Function ApplicationPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location)
    End Function
    Private Sub ConfigXMLÖffnenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigXMLÖffnenToolStripMenuItem.Click
        Try

            If File.Exists(Path.Combine(ApplicationPath(), "Config.xml")) = True Then
                System.Diagnostics.Process.Start("notepad.exe", Path.Combine(ApplicationPath(), "Config.xml"))
            Else
                MessageBox.Show("Die Datei " & Path.Combine(ApplicationPath(), "Config.xml") & " konnte leider nicht gefunden werden", "ZENDAVIO AndroidWS Service Monitor", MessageBoxButtons.OK)
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub
    Private Sub BeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BeendenToolStripMenuItem.Click
        ' Ends only this monitor; nothing here stops the service.
        Application.Exit()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Try
            ' Enumerates every installed service on each tick and picks the one named
            ' PN_AndroidWS_Service. If that service is not installed, the status item keeps
            ' whatever text and image it last had.
            Dim services As ServiceController() = ServiceController.GetServices()

            For Each service As ServiceController In services
                If service.ServiceName = "PN_AndroidWS_Service" Then
                    ' Status maps to LED colour as follows: Running and StartPending are green,
                    ' Stopped and StopPending red, Paused and PausePending yellow, and
                    ' ContinuePending white. The checks are separate Ifs, but a status can match
                    ' only one of them.
                    If service.Status = ServiceControllerStatus.Running Then
                        StatusToolStripMenuItem.Text = "Dienst läuft"
                        StatusToolStripMenuItem.Image = My.Resources.led_green
                    End If
                    If service.Status = ServiceControllerStatus.Stopped Then
                        StatusToolStripMenuItem.Text = "Dienst beendet"
                        StatusToolStripMenuItem.Image = My.Resources.led_red
                    End If


                    If service.Status = ServiceControllerStatus.StopPending Then
                        StatusToolStripMenuItem.Text = "Dienst wird beendet"
                        StatusToolStripMenuItem.Image = My.Resources.led_red
                    End If
                    If service.Status = ServiceControllerStatus.StartPending Then
                        StatusToolStripMenuItem.Text = "Dienst wird gestartet"
                        StatusToolStripMenuItem.Image = My.Resources.led_green
                    End If

                    If service.Status = ServiceControllerStatus.Paused Then
                        StatusToolStripMenuItem.Text = "Dienst ist pausiert"
                        StatusToolStripMenuItem.Image = My.Resources.led_yellow
                    End If
                    If service.Status = ServiceControllerStatus.PausePending Then
                        StatusToolStripMenuItem.Text = "Dienst wird pausiert"
                        StatusToolStripMenuItem.Image = My.Resources.led_yellow
                    End If

                    If service.Status = ServiceControllerStatus.ContinuePending Then
                        StatusToolStripMenuItem.Text = "Dienst wird fortgesetzt"
                        StatusToolStripMenuItem.Image = My.Resources.led_white
                    End If

                End If
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Config.xml into a DataSet and takes the Value of the Config row whose Name is
    ''' "Handwerk-Directory"; if several rows match, the last one wins. The load handler ignores the
    ''' return value and relies only on HandwerkPfad being set.
    ''' </summary>
    Private Function getHandwerkPfad()

        Try

            Dim ds As New DataSet

            If File.Exists(ApplicationPath() & "\Config.xml") Then
                ds.ReadXml(ApplicationPath() & "\Config.xml")
                For Each r In ds.Tables("Config").Rows

                    Dim Name_Value As String = r.Item("Name").ToString
                    If Name_Value <> "Handwerk-Directory" Then Continue For
                    HandwerkPfad = r.Item("Value").ToString
                Next

                Return True
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Function

    Private Sub HistoriePrüfenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HistoriePrüfenToolStripMenuItem.Click
        ' Shown modally, so the menu does not respond until the history form closes.
        Dim Historie As New frmHistorie
        Historie.ShowDialog()
    End Sub

    ''' <summary>
    ''' Installation directory from Config.xml; it locates hw2000.ini and is passed as the argument
    ''' to the setup program.
    ''' </summary>
    Dim HandwerkPfad As String = ""
    Dim HandwerkPfadOriginal As String = ""
    ''' <summary>
    ''' Rereads the installed version from the database on every call, so a version changed after
    ''' startup is picked up. It then asks the web service for the minimum and offered versions of
    ''' kind "WinDienst" and classifies the installed version against them.
    ''' </summary>
    Private Function CheckUpdates()
        Try

            'Versionsicherung
            Dim VerIst As String = GetValueFromTable("Stdrdwerte", "Wert", "feld = 'Android_VersIst_WinDienst'", MySQL_DB_Daten)
            Dim VerMin As String = ""
            Dim VerMsg As String = ""

            Dim TransferServiceClient As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", Ws_URL)

            Dim request As TransferService.VerRequest = New TransferService.VerRequest()
            request.FirmaPW = Ws_Firma_PW
            request.FirmaNr = Ws_Firma_User
            request.VerIst = VerIst
            request.VerArt = "WinDienst"

            Dim response As TransferService.VerResponse = New TransferService.VerResponse()

            Try
                ' If the call fails, the channel is aborted and the error logged. The response
                ' then keeps its freshly constructed values, and VerMin and VerMsg are copied only
                ' when ErrorNr is not 99.
                TransferServiceClient.Open()
                response = TransferServiceClient.GetVer(request)
                TransferServiceClient.Close()

            Catch ex As Exception
                TransferServiceClient.Abort()
                WriteErrorLog(ex.Message & " " & ex.StackTrace)
            End Try

            If response.ErrorNr <> 99 Then
                VerMin = response.VerMin
                VerMsg = response.VerMsg
            End If

            ' Without an answer there is nothing to compare: the version item stays as it is.
            If VerMin = "" Or VerMsg = "" Then Exit Function

            ' Version parsing needs at least major.minor. A string such as "5" or an empty
            ' database value throws; the outer Catch logs it, and Versionstext and DownloadVersion
            ' keep their previous values.
            Dim CurrentVersion As New Version(VerIst)
            Dim VersionMin As New Version(VerMin)
            Dim VersionMsg As New Version(VerMsg)

            ' Take VerMin 2.1 and VerMsg 2.3. Installed 2.0 gives the mandatory message for 2.1
            ' but sets DownloadVersion to 2.3. Installed 2.2 gives the optional message for 2.3.
            ' Installed 2.3 or later clears DownloadVersion. The mandatory case therefore
            ' downloads the offered version, not the minimum.
            If CurrentVersion < VersionMin Then
                Versionstext = "Das Update " & VerMin & " muss installiert werden"
                DownloadVersion = VersionMsg.ToString
            End If

            If CurrentVersion >= VersionMin And CurrentVersion < VersionMsg Then
                Versionstext = "Das Update " & VerMsg & " steht zum Download zur Verfügung"
                DownloadVersion = VersionMsg.ToString
            End If

            If CurrentVersion >= VersionMsg Then
                DownloadVersion = ""
                Versionstext = "Installierte Version: " & VerIst
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when DownloadVersion is set and the user confirms. It empties the Update folder
    ''' below the application directory, downloads the zip for VerNummer into it and extracts it in
    ''' place. It then starts PN_AndroidWS_Setup.exe with the installation directory as a quoted
    ''' argument.
    ''' </summary>
    Private Sub DownloadUpdate(VerNummer As String)

        Try

            If DownloadVersion <> "" Then

                Dim Msg As DialogResult = MessageBox.Show("Möchten Sie das aktuelle Update herunterladen?", "Update einspielen", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If Msg = DialogResult.Yes Then

                    Dim ZipDateiName As String = "PN_Android_WS_Service_" & VerNummer & ".zip"
                    Dim UpdatePfad As String = Path.Combine(ApplicationPath(), "Update")

                    If Not Directory.Exists(UpdatePfad) Then
                        Directory.CreateDirectory(UpdatePfad)
                    End If

                    ' Deletes every file, including those in subfolders, so extraction does not
                    ' collide with files from an earlier update (ExtractToDirectory throws on
                    ' existing files); the subfolders themselves remain.
                    For Each foundFile As String In My.Computer.FileSystem.GetFiles(UpdatePfad, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                        My.Computer.FileSystem.DeleteFile(foundFile,
                                                          Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                                                          Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                    Next

                    Try
                        My.Computer.Network.DownloadFile("http://updates.example/downloads/updt2000/" & ZipDateiName, Path.Combine(UpdatePfad, ZipDateiName))
                    Catch ex As Exception
                        MsgBox("Beim Download des Update " & DownloadVersion & " ist folgender Fehler aufgetreten " & vbNewLine & ex.Message)
                        ' Clearing DownloadVersion blocks further attempts only until the next
                        ' CheckUpdates tick, which sets it again while the installed version is
                        ' still older.
                        DownloadVersion = ""
                        Exit Sub
                    End Try

                    If File.Exists(Path.Combine(UpdatePfad, ZipDateiName)) Then
                        ZipFile.ExtractToDirectory(Path.Combine(UpdatePfad, ZipDateiName), UpdatePfad)

                        ' Waits a second after extraction before the folder contents are checked.
                        Threading.Thread.Sleep(1000)

                        ' More than one top-level file means something besides the zip was
                        ' extracted; only then is the setup launched. DownloadVersion is cleared
                        ' first so a second click does not start another download, though
                        ' CheckUpdates may set it again.
                        If My.Computer.FileSystem.GetFiles(UpdatePfad).Count > 1 Then
                            DownloadVersion = ""
                            System.Diagnostics.Process.Start(Path.Combine(UpdatePfad, "PN_AndroidWS_Setup.exe"), """" & HandwerkPfad & """")

                        End If
                    End If

                End If

            End If


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Runs SELECT Field FROM Table WHERE Filter against the named database, inserting Filter
    ''' verbatim as SQL text, and returns the first row's value as a string. Missing rows, a failed
    ''' connection and any other error all yield "", so callers cannot tell an empty value from a
    ''' failure.
    ''' </summary>
    Private Function GetValueFromTable(Table As String, Field As String, Filter As String, MySQL_DB As String) As String

        Try

            Dim MySQLConStr As String = "server=" & Server & ";user=" & User & ";pwd=" + PW & ";database=" & MySQL_DB & ";port=" & Port & ";"

            Dim DB_Con As New MySqlConnection(MySQLConStr)
            Dim DT_Select As New DataTable
            Dim CmdString As String

            CmdString = "SELECT " & Field & " FROM " & Table & " WHERE " & Filter

            Using DB_Con

                Using db_cmd As New MySqlCommand(CmdString, DB_Con)
                    Try
                        DB_Con.Open()
                        Dim DB_da As New MySqlDataAdapter(db_cmd)
                        DB_da.Fill(DT_Select)
                        DB_da.Dispose()
                        DB_Con.Close()
                        DB_Con.Dispose()

                    Catch ex As Exception
                        WriteErrorLog(ex.Message & " " & ex.StackTrace)
                        Return ""
                    End Try
                End Using
            End Using


            If DT_Select.Rows.Count > 0 Then

                For Each row As DataRow In DT_Select.Rows

                    ' The column is read by the field name without backticks, so a caller may pass
                    ' "`Wert`" and the value comes from column Wert. The loop returns on its first
                    ' row.
                    Dim Field_Value As String = Field.Replace("`", "")
                    Return row.Item(Field_Value).ToString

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
    ''' Appends a timestamped entry to Error_Monitor.txt beside the executable. It swallows any
    ''' exception of its own, because every Catch in this class calls it and must not throw again.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal ErrorMessage As String)

        Try

            Dim AppPath As String = ApplicationPath() & "\Error_Monitor.txt"

            If AppPath <> "" Then
                Dim oFileInfo As New FileInfo(AppPath)

                If oFileInfo.Exists Then
                    ' Above 2 MiB (2,097,152 bytes), the current log is renamed with a
                    ' yyyy-MM-dd_HH-mm-ss_ prefix, so the write below starts a new file.
                    If oFileInfo.Length > 2097152 Then
                        Dim FehlerdateiAlt As String = oFileInfo.DirectoryName & "\" & Format(Now, "yyyy-MM-dd_HH-mm-ss") & "_" & oFileInfo.Name
                        oFileInfo.MoveTo(FehlerdateiAlt)
                    End If
                End If

                Dim oFileStream As New FileStream(AppPath, FileMode.OpenOrCreate, FileAccess.Write)
                Dim oStreamWriter As New StreamWriter(oFileStream)

                ' OpenOrCreate does not truncate, so seeking to the end appends. Each entry is a
                ' blank line, the current time, the message and a separator line.
                oStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
                oStreamWriter.WriteLine()

                oStreamWriter.Write(Now())
                oStreamWriter.Write(" " & ErrorMessage & vbCrLf & "---------------------------------------------------------------------------------------------------------------------------------")

                oStreamWriter.Close()
                oFileStream.Close()
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Finds the version item by name. While a mandatory update is pending, it toggles between red
    ''' underlined and black regular on each 100 ms tick, which makes the item blink. Otherwise it
    ''' resets the item to black regular, which also gives the toggle its starting colour.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        Try
            For Each obj As ToolStripItem In ContextMenuStrip1.Items

                If obj.Name = "VersionToolStripMenuItem" Then
                    If Versionstext.Contains("muss installiert werden") = True Then
                        obj.Text = Versionstext
                        If obj.ForeColor = Color.Black Then
                            obj.ForeColor = Color.Red
                            obj.Font = New Font(obj.Font, FontStyle.Underline)
                        ElseIf obj.ForeColor = Color.Red Then
                            obj.ForeColor = Color.Black
                            obj.Font = New Font(obj.Font, FontStyle.Regular)
                        End If
                    Else
                        obj.ForeColor = Color.Black
                        obj.Font = New Font(obj.Font, FontStyle.Regular)
                        obj.Text = Versionstext
                    End If

                    Exit For

                End If
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Calls CheckUpdates directly, so each tick waits for its database read and web service call
    ''' to finish.
    ''' </summary>
    Private Sub TimerCheckUpdt_Tick(sender As Object, e As EventArgs) Handles TimerCheckUpdt.Tick

        Try
            CheckUpdates()
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    Private Sub VersionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VersionToolStripMenuItem.Click
        Try
            ' Both update messages from CheckUpdates contain "Das Update", so a click reacts to
            ' mandatory and optional updates alike; any other text makes the click do nothing.
            If Versionstext.Contains("Das Update") = True Then
                DownloadUpdate(DownloadVersion)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub


End Class
