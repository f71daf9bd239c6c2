Imports System.IO
Imports System.ServiceProcess

''' <summary>
''' Starts as a service and polls: OnStart reads Config.xml and hw2000.ini into the fields below,
''' then arms a one-shot timer, and each tick runs ExportDo and then ImportDo with those values
''' before arming the timer again.
''' </summary>
Public Class PN_AndroidWS_Service
    Inherits ServiceBase

    ''' <summary>
    ''' Connection settings and catalog names, filled once in OnStart and then only read by each
    ''' timer tick. They stay empty unless hw2000.ini exists and its SQL section is active, and in
    ''' that case the timer is never started anyway.
    ''' </summary>
    Dim Server As String = String.Empty,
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
        DatenPfad As String = String.Empty

    ''' <summary>
    ''' Folder holding hw2000.ini, taken from Config.xml. If the row or the file is missing it stays
    ''' empty, Path.Combine then yields the bare name hw2000.ini, and that name is resolved against
    ''' the process's current directory.
    ''' </summary>
    Dim HandwerkPfad As String = ""

    ''' <summary>
    ''' Fires once 10000 ms after Start, because OnStart sets AutoReset to False. The handler calls
    ''' Start again at its end, so the next run begins 10 seconds after the previous one finished
    ''' and two runs do not overlap.
    ''' </summary>
    Dim WithEvents TimerTransfer As New Timers.Timer(10000)

    Public Sub New()
        ' Kept identical to the ServiceName that ProjectInstaller registers.
        Me.ServiceName = "PN_AndroidWS_Service"
    End Sub

    Shared Sub Main()
        ' Hands the instance to ServiceBase.Run, which blocks while the service control manager
        ' calls OnStart and OnStop.
        ServiceBase.Run(New PN_AndroidWS_Service)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        Try
            Dim ds As New DataSet

            ' Config.xml is looked up beside the executable, not in the working directory. If
            ' several rows are named Handwerk-Directory, the last one wins. A file without a
            ' Config table makes Tables("Config") return Nothing, and the resulting exception
            ' lands in the Catch below.
            If File.Exists(ApplicationPath() & "\Config.xml") Then
                ds.ReadXml(ApplicationPath() & "\Config.xml")
                For Each r As DataRow In ds.Tables("Config").Rows
                    If r.Item("Name").ToString = "Handwerk-Directory" Then HandwerkPfad = r.Item("Value").ToString
                Next
            End If

            ' Without hw2000.ini only an error is logged and the timer is never armed, so the
            ' service keeps running but transfers nothing.
            If File.Exists(Path.Combine(HandwerkPfad, "hw2000.ini")) = True Then

                Dim SettFile As New ConfigFile(Path.Combine(HandwerkPfad, "hw2000.ini"))

                ' Only the exact value "-1" enables the transfer. Any other value, including a
                ' missing key read as the empty default, leaves every setting empty and the timer
                ' stopped.
                If SettFile.ReadValue("SQLServer", "Aktiviert", "", 1024) = "-1" Then 'SQL

                    Server = SettFile.ReadValue("SQLServer", "Server", "", 1024)
                    Port = SettFile.ReadValue("SQLServer", "Port", "", 1024)
                    User = SettFile.ReadValue("SQLServer", "User", "", 1024)
                    ' PWD is passed through str_Entschluesseln with the label SQLServer_PWD. Only
                    ' when that returns an empty string is the PASSWORD key used as read.
                    PW = str_Entschluesseln(SettFile.ReadValue("SQLServer", "PWD", "", 1024), "SQLServer_PWD")
                    If Len(PW) = 0 Then PW = SettFile.ReadValue("SQLServer", "PASSWORD", "", 1024)

                    ' Each catalog key has an empty default, so a missing key reaches ExportDo or
                    ' ImportDo as an empty string instead of failing here.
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

                    DatenPfad = SettFile.ReadValue("System", "DatenPfad", "", 1024)

                    ' AutoReset must be False before Start, because the Elapsed handler re-arms
                    ' the timer itself.
                    TimerTransfer.AutoReset = False
                    TimerTransfer.Start()
                End If
            Else
                WriteErrorLog("Die Datei " & Path.Combine(HandwerkPfad, "hw2000.ini") & " konnte nicht gefunden werden")
            End If

        Catch ex As Exception
            ' Start-up failures are logged and swallowed, so OnStart returns normally even though
            ' the timer may not be running.
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    Protected Overrides Sub OnStop()
        TimerTransfer.Stop()
    End Sub

    Private Sub TimerTransfer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles TimerTransfer.Elapsed

        Try
            ' Export always runs before import. If ExportDo throws, ImportDo is skipped for that
            ' tick. The argument orders differ: ExportDo takes Port, PW, User, Server, while
            ' ImportDo takes Server, User, PW and no Port, so swapped positions still compile.
            ExportDo(MySQL_DB_Auftrag, MySQL_DB_Projekt, MySQL_DB_Adressen, MySQL_DB_Arbeit, MySQL_DB_Briefe, MySQL_DB_Angebot, MySQL_DB_Rechnung, MySQL_DB_Lieferschein, MySQL_DB_Gutschrift, MySQL_DB_Bestellung, MySQL_DB_WaBericht,
                     Port, PW, User, Server, DatenPfad, ApplicationPath() & "\EinfVarFormat.xml", MySQL_DB_Daten, HandwerkPfad, Path.GetTempPath())

            ImportDo(Server, User, PW, MySQL_DB_Auftrag, MySQL_DB_Projekt, MySQL_DB_Adressen, MySQL_DB_Arbeit, MySQL_DB_Briefe, DatenPfad, MySQL_DB_Daten, MySQL_DB_BlgEinst)
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

        ' Re-arms the timer after the work and any logged exception, so a failing tick does not
        ' stop later ticks.
        TimerTransfer.Start()

    End Sub

    Private Function ApplicationPath() As String
        ' Uses the running assembly's folder, so Config.xml and EinfVarFormat.xml are found next
        ' to the executable whatever the current directory is.
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

End Class
