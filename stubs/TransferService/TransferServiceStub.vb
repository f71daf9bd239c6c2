' Stand-in for the web service that the phones and the office share (not the real service): a
' ServiceHost on the address from the command line (BasicHttpBinding) for the operations that
' PN_AndroidTransferClient and the monitor call. It keeps what the office sends and hands out what
' the devices left waiting, all as files in the data folder from the command line; the layout is
' described in the README.
'   TransferServiceStub.exe <Adresse> <Datenordner>
Imports System.ServiceModel
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq
Imports TransferServiceStub.TransferService

Module Program

    Public Datenordner As String = ""

    Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.WriteLine("Aufruf: TransferServiceStub.exe <Adresse> <Datenordner>")
            Environment.Exit(1)
        End If

        Datenordner = Path.GetFullPath(args(1))
        Directory.CreateDirectory(Datenordner)

        Dim binding As New BasicHttpBinding()
        binding.MaxReceivedMessageSize = Integer.MaxValue
        binding.MaxBufferSize = Integer.MaxValue
        binding.MaxBufferPoolSize = Integer.MaxValue
        binding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
        binding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
        binding.ReaderQuotas.MaxNameTableCharCount = Integer.MaxValue
        binding.SendTimeout = TimeSpan.FromMinutes(10)
        binding.ReceiveTimeout = TimeSpan.FromMinutes(10)
        ' Listens only on the host of the address (e.g. localhost), not on every interface.
        binding.HostNameComparisonMode = HostNameComparisonMode.Exact

        Dim host As New ServiceHost(GetType(Dienst), New Uri(args(0)))
        host.AddServiceEndpoint(GetType(ITransferService), binding, "")
        host.Open()
        Console.WriteLine("TransferServiceStub bereit: " & args(0) & " Daten: " & Datenordner)

        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

Public Class Dienst
    Implements ITransferService

    Private Const Abgewiesen As String = "Firma oder Passwort falsch"

    ' Firmen.txt: one line "FirmaNr;Passwort" per account.
    Private Shared Function Angemeldet(ByVal FirmaNr As String, ByVal PW As String) As Boolean
        Dim datei As String = Path.Combine(Datenordner, "Firmen.txt")
        If Not File.Exists(datei) Then Return False
        For Each zeile As String In File.ReadAllLines(datei)
            Dim teile() As String = zeile.Split(";"c)
            If teile.Length >= 2 AndAlso teile(0).Trim() = FirmaNr AndAlso teile(1).Trim() = PW Then Return True
        Next
        Return False
    End Function

    ' Folder below <Datenordner>\<FirmaNr>, created when missing.
    Private Shared Function Ordner(ByVal FirmaNr As String, ByVal ParamArray teile() As String) As String
        Dim pfad As String = Path.Combine({Datenordner, FirmaNr}.Concat(teile).ToArray())
        Directory.CreateDirectory(pfad)
        Return pfad
    End Function

    Private Shared Function Mitarb(ByVal MitarbeiterNr As String) As String
        If String.IsNullOrWhiteSpace(MitarbeiterNr) Then Return "0"
        Return MitarbeiterNr.Trim()
    End Function

    Private Shared Function OhneBuchstaben(ByVal Nr As String) As String
        Return New String(Nr.Where(Function(c) Not Char.IsLetter(c)).ToArray())
    End Function

    ' IDs of what the devices left waiting (VonGeraet\<Art>\<MitarbNr>\<ID>.json), all employees.
    Private Shared Function Wartend(ByVal FirmaNr As String, ByVal Art As String) As String()
        Return Directory.GetFiles(Ordner(FirmaNr, "VonGeraet", Art), "*.json", SearchOption.AllDirectories).Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n).ToArray()
    End Function

    Private Shared Function WartendeDatei(ByVal FirmaNr As String, ByVal Art As String, ByVal ID As String) As String
        If String.IsNullOrEmpty(ID) Then Return Nothing
        Return Directory.GetFiles(Ordner(FirmaNr, "VonGeraet", Art), Path.GetFileName(ID) & ".json", SearchOption.AllDirectories).FirstOrDefault()
    End Function

    ' The employee is the name of the folder that holds the waiting file.
    Private Shared Function MitarbVon(ByVal datei As String) As Long
        Dim nr As Long = 0
        Long.TryParse(Path.GetFileName(Path.GetDirectoryName(datei)), nr)
        Return nr
    End Function

    Private Shared Sub Protokoll(ByVal Operation As String, ByVal FirmaNr As String, ByVal ID As String, ByVal ErrorNr As Long)
        Console.WriteLine(Now.ToString("HH:mm:ss") & " " & Operation & " Firma " & FirmaNr & " " & ID & " -> " & ErrorNr)
    End Sub

    Public Function AuftragFromFirmaToServer(ByVal request As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragFromFirmaToServer
        Dim a As New AuftragResponse With {.AuftragNr = request.AuftragNr, .FirmaNr = request.FirmaNr, .Status = request.Status, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim pfad As String = Path.Combine(Ordner(request.FirmaNr, "VonFirma", "Auftraege", Mitarb(request.MitarbeiterNr)), request.AuftragNr)
            File.WriteAllText(pfad & ".json", request.Daten)
            File.WriteAllText(pfad & ".status", request.Status & ";" & request.StatusU)
            Long.TryParse(Mitarb(request.MitarbeiterNr), a.MitarbeiterNr)
        End If
        Protokoll("AuftragFromFirmaToServer", request.FirmaNr, request.AuftragNr, a.ErrorNr)
        Return a
    End Function

    Public Function GetAuftraegeFirma(ByVal request As AuftragRequest) As Firma_AuftragsListeResponse Implements ITransferService.GetAuftraegeFirma
        Dim a As New Firma_AuftragsListeResponse With {.FirmaNr = request.FirmaNr, .ErrorText = "", .List = New String() {}}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            a.List = Wartend(request.FirmaNr, "Auftraege")
        End If
        Protokoll("GetAuftraegeFirma", request.FirmaNr, String.Join(",", a.List), a.ErrorNr)
        Return a
    End Function

    Public Function AuftragFromServerToFirma(ByVal request As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragFromServerToFirma
        Dim a As New AuftragResponse With {.AuftragNr = request.AuftragNr, .FirmaNr = request.FirmaNr, .Daten = "", .Status = "", .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim datei As String = WartendeDatei(request.FirmaNr, "Auftraege", request.AuftragNr)
            If datei Is Nothing Then
                a.ErrorNr = 1 : a.ErrorText = "Auftrag " & request.AuftragNr & " nicht vorhanden"
            Else
                a.Daten = File.ReadAllText(datei)
                a.MitarbeiterNr = MitarbVon(datei)
            End If
        End If
        Protokoll("AuftragFromServerToFirma", request.FirmaNr, request.AuftragNr, a.ErrorNr)
        Return a
    End Function

    Public Function SetFirmaAuftragAbgeholtOK(ByVal request As AuftragRequest) As AuftragResponse Implements ITransferService.SetFirmaAuftragAbgeholtOK
        Dim a As New AuftragResponse With {.AuftragNr = request.AuftragNr, .FirmaNr = request.FirmaNr, .Status = request.Status, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim datei As String = WartendeDatei(request.FirmaNr, "Auftraege", request.AuftragNr)
            If datei Is Nothing Then
                a.ErrorNr = 1 : a.ErrorText = "Auftrag " & request.AuftragNr & " nicht vorhanden"
            Else
                a.MitarbeiterNr = MitarbVon(datei)
                File.Delete(datei)
            End If
        End If
        Protokoll("SetFirmaAuftragAbgeholtOK", request.FirmaNr, request.AuftragNr, a.ErrorNr)
        Return a
    End Function

    ' The employee's kept order whose number without letters is AuftragNrOld gets the number
    ' AuftragNrNew (its letters stay); without one, that employee's waiting device order is kept
    ' under the new number.
    Public Function SetNewAuftragNrFromFirma(ByVal request As AuftragNrChangeRequest) As AuftragNrChangeResponse Implements ITransferService.SetNewAuftragNrFromFirma
        Dim a As New AuftragNrChangeResponse With {.AuftragNrNew = request.AuftragNrNew, .AuftragNrOld = request.AuftragNrOld, .FirmaNr = request.FirmaNr, .MitarbeiterNr = request.MitarbeiterNr, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim behalten As String = Ordner(request.FirmaNr, "VonFirma", "Auftraege", Mitarb(request.MitarbeiterNr))
            Dim alt As String = Directory.GetFiles(behalten, "*.json").FirstOrDefault(Function(f) OhneBuchstaben(Path.GetFileNameWithoutExtension(f)) = request.AuftragNrOld)
            Dim geraet As String = Directory.GetFiles(Ordner(request.FirmaNr, "VonGeraet", "Auftraege", Mitarb(request.MitarbeiterNr)), "*.json").FirstOrDefault(Function(f) OhneBuchstaben(Path.GetFileNameWithoutExtension(f)) = request.AuftragNrOld)
            Dim quelle As String = If(alt, geraet)
            If quelle Is Nothing Then
                a.ErrorNr = 1 : a.ErrorText = "Auftrag " & request.AuftragNrOld & " nicht vorhanden"
            Else
                Dim name As String = Path.GetFileNameWithoutExtension(quelle)
                Dim neu As String = Path.Combine(behalten, New String(name.Where(Function(c) Char.IsLetter(c)).ToArray()) & request.AuftragNrNew)
                File.Copy(quelle, neu & ".json", True)
                If alt IsNot Nothing Then
                    File.Delete(alt)
                    If File.Exists(Path.ChangeExtension(alt, ".status")) Then
                        File.Copy(Path.ChangeExtension(alt, ".status"), neu & ".status", True)
                        File.Delete(Path.ChangeExtension(alt, ".status"))
                    End If
                End If
            End If
        End If
        Protokoll("SetNewAuftragNrFromFirma", request.FirmaNr, request.AuftragNrOld & " -> " & request.AuftragNrNew, a.ErrorNr)
        Return a
    End Function

    Public Function DokumentFromFirmaToServer(ByVal request As DokumentRequest) As DokumentResponse Implements ITransferService.DokumentFromFirmaToServer
        Dim a As New DokumentResponse With {.AuftragNr = request.AuftragNr, .DateiNr = request.DateiNr, .FirmaNr = request.FirmaNr, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            File.WriteAllText(Path.Combine(Ordner(request.FirmaNr, "VonFirma", "Dokumente", Mitarb(request.MitarbeiterNr)), request.DateiNr & ".json"), request.Daten)
            Long.TryParse(Mitarb(request.MitarbeiterNr), a.MitarbeiterNr)
        End If
        Protokoll("DokumentFromFirmaToServer", request.FirmaNr, request.DateiNr, a.ErrorNr)
        Return a
    End Function

    Public Function GetDokumenteFirma(ByVal request As DokumentRequest) As Firma_DokumenteListeResponse Implements ITransferService.GetDokumenteFirma
        Dim a As New Firma_DokumenteListeResponse With {.FirmaNr = request.FirmaNr, .ErrorText = "", .List = New String() {}}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            a.List = Wartend(request.FirmaNr, "Dokumente")
        End If
        Protokoll("GetDokumenteFirma", request.FirmaNr, String.Join(",", a.List), a.ErrorNr)
        Return a
    End Function

    Public Function DokumentFromServerToFirma(ByVal request As DokumentRequest) As DokumentResponse Implements ITransferService.DokumentFromServerToFirma
        Dim a As New DokumentResponse With {.DateiNr = request.DateiNr, .FirmaNr = request.FirmaNr, .AuftragNr = "", .Daten = "", .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim datei As String = WartendeDatei(request.FirmaNr, "Dokumente", request.DateiNr)
            If datei Is Nothing Then
                a.ErrorNr = 1 : a.ErrorText = "Dokument " & request.DateiNr & " nicht vorhanden"
            Else
                a.Daten = File.ReadAllText(datei)
                a.MitarbeiterNr = MitarbVon(datei)
                Try
                    a.AuftragNr = JObject.Parse(a.Daten)("DokumentDatei")(0)("AuftragNr").ToString()
                Catch ex As Exception
                    a.AuftragNr = ""
                End Try
            End If
        End If
        Protokoll("DokumentFromServerToFirma", request.FirmaNr, request.DateiNr, a.ErrorNr)
        Return a
    End Function

    Public Function SetFirmaDokumentAbgeholtOK(ByVal request As DokumentRequest) As DokumentResponse Implements ITransferService.SetFirmaDokumentAbgeholtOK
        Dim a As New DokumentResponse With {.AuftragNr = request.AuftragNr, .DateiNr = request.DateiNr, .FirmaNr = request.FirmaNr, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.PW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim datei As String = WartendeDatei(request.FirmaNr, "Dokumente", request.DateiNr)
            If datei Is Nothing Then
                a.ErrorNr = 1 : a.ErrorText = "Dokument " & request.DateiNr & " nicht vorhanden"
            Else
                a.MitarbeiterNr = MitarbVon(datei)
                File.Delete(datei)
            End If
        End If
        Protokoll("SetFirmaDokumentAbgeholtOK", request.FirmaNr, request.DateiNr, a.ErrorNr)
        Return a
    End Function

    Public Function StammFromFirmaToServer(ByVal request As StammRequest) As StammResponse Implements ITransferService.StammFromFirmaToServer
        Dim a As New StammResponse With {.FirmaNr = request.FirmaNr, .Tabelle = request.Tabelle, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.FirmaPW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim liste() As String = If(request.MitarbeiterNr, "").Split({";"c, ","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
            If request.AlleMitarbeiter OrElse liste.Length = 0 Then
                File.WriteAllText(Path.Combine(Ordner(request.FirmaNr, "VonFirma", "Stamm"), request.Tabelle & ".json"), request.Daten)
            Else
                For Each nr As String In liste
                    File.WriteAllText(Path.Combine(Ordner(request.FirmaNr, "VonFirma", "Stamm", nr), request.Tabelle & ".json"), request.Daten)
                Next
            End If
        End If
        Protokoll("StammFromFirmaToServer", request.FirmaNr, request.Tabelle, a.ErrorNr)
        Return a
    End Function

    Public Function StatusFromFirmaToServer(ByVal request As StatusRequest) As StatusResponse Implements ITransferService.StatusFromFirmaToServer
        Dim a As New StatusResponse With {.FirmaNr = request.FirmaNr, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.FirmaPW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            Dim pfad As String = Ordner(request.FirmaNr, "VonFirma", "Status")
            File.WriteAllText(Path.Combine(pfad, "Status.xml"), request.Status)
            File.WriteAllText(Path.Combine(pfad, "StatusU.xml"), request.StatusU)
            File.WriteAllText(Path.Combine(pfad, "StatusFolge.xml"), request.StatusFolge)
        End If
        Protokoll("StatusFromFirmaToServer", request.FirmaNr, "", a.ErrorNr)
        Return a
    End Function

    Public Function SetEinstData(ByVal request As EinstRequest) As EinstResponse Implements ITransferService.SetEinstData
        Dim a As New EinstResponse With {.FirmaNr = request.FirmaNr, .Tabelle = request.Tabelle, .ErrorText = ""}
        If Not Angemeldet(request.FirmaNr, request.FirmaPW) Then
            a.ErrorNr = 99 : a.ErrorText = Abgewiesen
        Else
            File.WriteAllText(Path.Combine(Ordner(request.FirmaNr, "VonFirma", "Einst"), request.Tabelle & ".xml"), request.Daten)
        End If
        Protokoll("SetEinstData", request.FirmaNr, request.Tabelle, a.ErrorNr)
        Return a
    End Function

    ' Versionen.txt: one line "VerArt;VerMin;VerMsg" per kind of program.
    Public Function GetVer(ByVal request As VerRequest) As VerResponse Implements ITransferService.GetVer
        Dim a As New VerResponse With {.VerMin = "", .VerMsg = ""}
        If Not Angemeldet(request.FirmaNr, request.FirmaPW) Then
            a.ErrorNr = 99
        Else
            Dim datei As String = Path.Combine(Datenordner, "Versionen.txt")
            Dim zeile() As String = If(File.Exists(datei), File.ReadAllLines(datei), New String() {}).Select(Function(z) z.Split(";"c)).FirstOrDefault(Function(t) t.Length >= 3 AndAlso t(0).Trim() = request.VerArt)
            If zeile Is Nothing Then
                a.ErrorNr = 1
            Else
                a.VerMin = zeile(1).Trim()
                a.VerMsg = zeile(2).Trim()
            End If
        End If
        Protokoll("GetVer", request.FirmaNr, request.VerArt & " " & request.VerIst, a.ErrorNr)
        Return a
    End Function

    Public Function DownloadFile(ByVal request As DownloadRequest) As RemoteFileInfo Implements ITransferService.DownloadFile
        Throw New FaultException("DownloadFile ist nicht implementiert")
    End Function

    Public Function DownloadFile2(ByVal filename As String) As Stream Implements ITransferService.DownloadFile2
        Throw New FaultException("DownloadFile2 ist nicht implementiert")
    End Function

    Public Function UploadFile(ByVal request As RemoteFileInfo) As UploadFileResponse Implements ITransferService.UploadFile
        Throw New FaultException("UploadFile ist nicht implementiert")
    End Function

    ' The Task forms of the contract answer like the plain ones.
    Public Function DownloadFileAsync(ByVal request As DownloadRequest) As Task(Of RemoteFileInfo) Implements ITransferService.DownloadFileAsync
        Return Task.FromResult(DownloadFile(request))
    End Function

    Public Function DownloadFile2Async(ByVal filename As String) As Task(Of Stream) Implements ITransferService.DownloadFile2Async
        Return Task.FromResult(DownloadFile2(filename))
    End Function

    Public Function UploadFileAsync(ByVal request As RemoteFileInfo) As Task(Of UploadFileResponse) Implements ITransferService.UploadFileAsync
        Return Task.FromResult(UploadFile(request))
    End Function

    Public Function AuftragFromFirmaToServerAsync(ByVal request As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragFromFirmaToServerAsync
        Return Task.FromResult(AuftragFromFirmaToServer(request))
    End Function

    Public Function AuftragFromServerToFirmaAsync(ByVal request As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragFromServerToFirmaAsync
        Return Task.FromResult(AuftragFromServerToFirma(request))
    End Function

    Public Function GetAuftraegeFirmaAsync(ByVal request As AuftragRequest) As Task(Of Firma_AuftragsListeResponse) Implements ITransferService.GetAuftraegeFirmaAsync
        Return Task.FromResult(GetAuftraegeFirma(request))
    End Function

    Public Function SetFirmaAuftragAbgeholtOKAsync(ByVal request As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.SetFirmaAuftragAbgeholtOKAsync
        Return Task.FromResult(SetFirmaAuftragAbgeholtOK(request))
    End Function

    Public Function DokumentFromFirmaToServerAsync(ByVal request As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.DokumentFromFirmaToServerAsync
        Return Task.FromResult(DokumentFromFirmaToServer(request))
    End Function

    Public Function DokumentFromServerToFirmaAsync(ByVal request As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.DokumentFromServerToFirmaAsync
        Return Task.FromResult(DokumentFromServerToFirma(request))
    End Function

    Public Function GetDokumenteFirmaAsync(ByVal request As DokumentRequest) As Task(Of Firma_DokumenteListeResponse) Implements ITransferService.GetDokumenteFirmaAsync
        Return Task.FromResult(GetDokumenteFirma(request))
    End Function

    Public Function SetFirmaDokumentAbgeholtOKAsync(ByVal request As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.SetFirmaDokumentAbgeholtOKAsync
        Return Task.FromResult(SetFirmaDokumentAbgeholtOK(request))
    End Function

    Public Function StammFromFirmaToServerAsync(ByVal request As StammRequest) As Task(Of StammResponse) Implements ITransferService.StammFromFirmaToServerAsync
        Return Task.FromResult(StammFromFirmaToServer(request))
    End Function

    Public Function StatusFromFirmaToServerAsync(ByVal request As StatusRequest) As Task(Of StatusResponse) Implements ITransferService.StatusFromFirmaToServerAsync
        Return Task.FromResult(StatusFromFirmaToServer(request))
    End Function

    Public Function SetNewAuftragNrFromFirmaAsync(ByVal request As AuftragNrChangeRequest) As Task(Of AuftragNrChangeResponse) Implements ITransferService.SetNewAuftragNrFromFirmaAsync
        Return Task.FromResult(SetNewAuftragNrFromFirma(request))
    End Function

    Public Function SetEinstDataAsync(ByVal request As EinstRequest) As Task(Of EinstResponse) Implements ITransferService.SetEinstDataAsync
        Return Task.FromResult(SetEinstData(request))
    End Function

    Public Function GetVerAsync(ByVal request As VerRequest) As Task(Of VerResponse) Implements ITransferService.GetVerAsync
        Return Task.FromResult(GetVer(request))
    End Function

End Class
