' Stand-in for the Windows service control manager: the folder of registered services.
' One file <ServiceName>.service a service, holding the full path of its exe; beside it mono-service's
' lock file <ServiceName>.lock and the markers <ServiceName>.starting / .stopping.
' The folder is $SERVICECONTROL_DIR, else ~/.local/share/ServiceControl of the user.
Namespace ServiceControl

    Public Module ServiceRegistry

        Public Function Ordner() As String
            Dim sOrdner As String = Environment.GetEnvironmentVariable("SERVICECONTROL_DIR")
            If String.IsNullOrEmpty(sOrdner) Then
                sOrdner = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData, Environment.SpecialFolderOption.Create), "ServiceControl")
            End If
            Return Directory.CreateDirectory(sOrdner).FullName
        End Function

        Public Function Datei(sName As String, sEndung As String) As String
            Return Path.Combine(Ordner(), sName & sEndung)
        End Function

        Public Function Namen() As String()
            Return Directory.GetFiles(Ordner(), "*.service").Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToArray()
        End Function

        Public Function ExePfad(sName As String) As String
            Return File.ReadAllText(Datei(sName, ".service")).Trim()
        End Function

        Public Sub Registrieren(sName As String, sExe As String)
            If File.Exists(Datei(sName, ".service")) Then Throw New InvalidOperationException("Der Dienst " & sName & " ist bereits installiert.")
            File.WriteAllText(Datei(sName, ".service"), sExe & Environment.NewLine)
        End Sub

        Public Sub Entfernen(sName As String)
            If Not File.Exists(Datei(sName, ".service")) Then Throw New InvalidOperationException("Der Dienst " & sName & " ist nicht installiert.")
            For Each sEndung As String In {".service", ".starting", ".stopping"}
                File.Delete(Datei(sName, sEndung))
            Next
        End Sub

    End Module

End Namespace
