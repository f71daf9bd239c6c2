Imports System.IO

' Die Einstellungen des Setups: das Handwerk-Verzeichnis, die laufende Aktion mit ihrem Stand und Ergebnis
' und die Freigabe-Einstellungen (Abschnitt UNC der hw2000.ini).
Public Class cEinst

    Public Shared HandwerkDir As String = ""
    Public Shared Aktion As String = ""
    Public Shared Status As String = ""
    Public Shared bSuccess As Boolean = False
    Public Shared ErrorText As String = ""

    Public Shared UNC_ComputerName As String = ""
    Public Shared UNC_Domain As String = ""
    Public Shared UNC_User As String = ""
    Public Shared UNC_PW As String = ""
    Public Shared UNC_DatenPfad As String = ""

    ' Das erste Argument ist das Handwerk-Verzeichnis; das Update des Monitors uebergibt es in Anfuehrungszeichen.
    Public Shared Function GetCommandLines(Optional ByVal Args As String() = Nothing) As Boolean
        Try
            If Args Is Nothing Then Args = Environment.GetCommandLineArgs
            If Args.Length > 1 Then HandwerkDir = Args(1).Trim(""""c)
            Return True
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

    Public Shared Function GetIniValues() As Boolean
        Try
            Dim SettFile As New ConfigFile(Path.Combine(HandwerkDir, "hw2000.ini"))

            UNC_ComputerName = SettFile.ReadValue("UNC", "UNC_ComputerName", "", 1024)
            UNC_Domain = SettFile.ReadValue("UNC", "UNC_Domain", "", 1024)
            UNC_User = SettFile.ReadValue("UNC", "UNC_User", "", 1024)
            UNC_PW = SettFile.ReadValue("UNC", "UNC_PW", "", 1024)
            UNC_DatenPfad = SettFile.ReadValue("UNC", "UNC_DatenPfad", "", 1024)
            Return True
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            Return False
        End Try
    End Function

End Class
