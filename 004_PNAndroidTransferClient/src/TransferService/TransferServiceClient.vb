Namespace TransferService
    
    ''' <summary>
    ''' Client proxy for ITransferService built on ClientBase, which owns one channel per instance.
    ''' The channel opens on the first call and stays usable until Close or Abort, and once it has
    ''' faulted the instance cannot be reused. Most synchronous operations appear twice: an
    ''' Implements member that forwards the request object to MyBase.Channel, and a public overload
    ''' that flattens that request into parameters. DebuggerStepThrough makes the debugger step over
    ''' these members instead of into them.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class TransferServiceClient
        Inherits Global.System.ServiceModel.ClientBase(Of PN_AndroidTransferClient.TransferService.ITransferService)
        Implements PN_AndroidTransferClient.TransferService.ITransferService
        
        ''' <summary>
        ''' Takes binding and address from the client endpoint configured for ITransferService;
        ''' Stammdaten.Export_Tabelle creates the client this way. If several endpoints for the
        ''' contract are configured, ClientBase needs a name, so one of the named constructors must
        ''' be used.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the configured endpoint element whose name matches endpointConfigurationName; an
        ''' unknown name makes construction throw.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configuration for binding and behaviors but replaces its address with
        ''' remoteAddress, which must be an absolute URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, except that the address comes as an EndpointAddress, which
        ''' can also carry identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As Global.System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Bypasses configuration entirely: binding and address are supplied in code, so no
        ''' endpoint entry has to exist.
        ''' </summary>
        Public Sub New(ByVal binding As Global.System.ServiceModel.Channels.Binding, ByVal remoteAddress As Global.System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Explicit implementation of the request-object operation. EditorBrowsable Advanced hides
        ''' it from normal IntelliSense listings, so callers see the flattened overload below. It
        ''' forwards the DownloadRequest to the channel and returns the RemoteFileInfo unchanged.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function DownloadFile(ByVal request As PN_AndroidTransferClient.TransferService.DownloadRequest) As PN_AndroidTransferClient.TransferService.RemoteFileInfo Implements PN_AndroidTransferClient.TransferService.ITransferService.DownloadFile
            Return MyBase.Channel.DownloadFile(request)
        End Function
        
        ''' <summary>
        ''' Flattened DownloadFile. FileName is sent in the request and then overwritten with the
        ''' name the server returns. The other ByRef parameters receive the response's Length, Name,
        ''' PW, User and stream, and the Info field becomes the return value.
        ''' </summary>
        Public Function DownloadFile(ByRef FileName As String, <System.Runtime.InteropServices.OutAttribute()> ByRef Length As Long, <System.Runtime.InteropServices.OutAttribute()> ByRef Name As String, <System.Runtime.InteropServices.OutAttribute()> ByRef PW As String, <System.Runtime.InteropServices.OutAttribute()> ByRef User As String, <System.Runtime.InteropServices.OutAttribute()> ByRef FileByteStream As Global.System.IO.Stream) As String
            Dim inValue As PN_AndroidTransferClient.TransferService.DownloadRequest = New PN_AndroidTransferClient.TransferService.DownloadRequest()
            inValue.FileName = FileName
            ' The cast to ITransferService routes the call through the explicit implementation
            ' above rather than recursing into this overload, whose signature differs.
            Dim retVal As PN_AndroidTransferClient.TransferService.RemoteFileInfo = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).DownloadFile(inValue)
            FileName = retVal.FileName
            Length = retVal.Length
            Name = retVal.Name
            PW = retVal.PW
            User = retVal.User
            ' The caller takes over the returned stream and is responsible for reading and
            ' disposing it.
            FileByteStream = retVal.FileByteStream
            Return retVal.Info
        End Function
        
        ''' <summary>
        ''' Implements the interface's DownloadFileAsync under a different member name, so callers
        ''' reach it only through an ITransferService reference. It returns the channel's task as
        ''' is.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function TransferService_ITransferService_DownloadFileAsync(ByVal request As PN_AndroidTransferClient.TransferService.DownloadRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.RemoteFileInfo) Implements PN_AndroidTransferClient.TransferService.ITransferService.DownloadFileAsync
            Return MyBase.Channel.DownloadFileAsync(request)
        End Function
        
        ''' <summary>
        ''' Async counterpart of the flattened download, but only the request is flattened. The task
        ''' yields the whole RemoteFileInfo, so FileName, Length, Info and the stream are read from
        ''' its result.
        ''' </summary>
        Public Function DownloadFileAsync(ByVal FileName As String) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.RemoteFileInfo)
            Dim inValue As PN_AndroidTransferClient.TransferService.DownloadRequest = New PN_AndroidTransferClient.TransferService.DownloadRequest()
            inValue.FileName = FileName
            Return CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).DownloadFileAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Downloads by file name without request or response wrappers. The server's stream is
        ''' returned directly and, like FileByteStream above, must be read and disposed by the
        ''' caller.
        ''' </summary>
        Public Function DownloadFile2(ByVal filename As String) As Global.System.IO.Stream Implements PN_AndroidTransferClient.TransferService.ITransferService.DownloadFile2
            Return MyBase.Channel.DownloadFile2(filename)
        End Function
        
        ''' <summary>
        ''' Task-based DownloadFile2; the stream is available once the task completes.
        ''' </summary>
        Public Function DownloadFile2Async(ByVal filename As String) As Global.System.Threading.Tasks.Task(Of Global.System.IO.Stream) Implements PN_AndroidTransferClient.TransferService.ITransferService.DownloadFile2Async
            Return MyBase.Channel.DownloadFile2Async(filename)
        End Function
        
        ''' <summary>
        ''' Explicit upload operation. The RemoteFileInfo carries the descriptive fields together
        ''' with the stream and is forwarded unchanged.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadFile(ByVal request As PN_AndroidTransferClient.TransferService.RemoteFileInfo) As PN_AndroidTransferClient.TransferService.UploadFileResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.UploadFile
            Return MyBase.Channel.UploadFile(request)
        End Function
        
        ''' <summary>
        ''' Flattened upload, declared as a Sub. Every argument goes into one RemoteFileInfo, and
        ''' the UploadFileResponse is received but not handed back, so failures reach the caller
        ''' only as exceptions from the channel.
        ''' </summary>
        Public Sub UploadFile(ByVal FileName As String, ByVal Info As String, ByVal Length As Long, ByVal Name As String, ByVal PW As String, ByVal User As String, ByVal FileByteStream As Global.System.IO.Stream)
            Dim inValue As PN_AndroidTransferClient.TransferService.RemoteFileInfo = New PN_AndroidTransferClient.TransferService.RemoteFileInfo()
            inValue.FileName = FileName
            inValue.Info = Info
            ' Length is passed through as given; nothing here compares it with the size of
            ' FileByteStream.
            inValue.Length = Length
            inValue.Name = Name
            inValue.PW = PW
            inValue.User = User
            inValue.FileByteStream = FileByteStream
            Dim retVal As PN_AndroidTransferClient.TransferService.UploadFileResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).UploadFile(inValue)
        End Sub
        
        ''' <summary>
        ''' Explicit async upload; returns the channel's task of UploadFileResponse without wrapping
        ''' it.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function UploadFileAsync(ByVal request As PN_AndroidTransferClient.TransferService.RemoteFileInfo) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.UploadFileResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.UploadFileAsync
            Return MyBase.Channel.UploadFileAsync(request)
        End Function
        
        ''' <summary>
        ''' Builds the same RemoteFileInfo as the UploadFile Sub. Unlike the Sub, it returns the
        ''' task, so the caller can await and inspect the UploadFileResponse.
        ''' </summary>
        Public Function UploadFileAsync(ByVal FileName As String, ByVal Info As String, ByVal Length As Long, ByVal Name As String, ByVal PW As String, ByVal User As String, ByVal FileByteStream As Global.System.IO.Stream) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.UploadFileResponse)
            Dim inValue As PN_AndroidTransferClient.TransferService.RemoteFileInfo = New PN_AndroidTransferClient.TransferService.RemoteFileInfo()
            inValue.FileName = FileName
            inValue.Info = Info
            inValue.Length = Length
            inValue.Name = Name
            inValue.PW = PW
            inValue.User = User
            inValue.FileByteStream = FileByteStream
            Return CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).UploadFileAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Explicit operation sending an AuftragRequest from the company side. The same request
        ''' type is shared by four operations in this class, which differ only in the operation
        ''' invoked and, for the list query, the response type.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AuftragFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.AuftragResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.AuftragFromFirmaToServer
            Return MyBase.Channel.AuftragFromFirmaToServer(request)
        End Function
        
        ''' <summary>
        ''' Flattened form. AuftragNr, Daten, FirmaNr and Status are ByRef: they go out in the
        ''' request and come back replaced by the response's values. MitarbeiterNr, PW and StatusU
        ''' are only sent. The response's MitarbeiterNr returns as a Long through the separate
        ''' MitarbeiterNr1 parameter, since the outgoing MitarbeiterNr is a String. ErrorText is
        ''' output only, and ErrorNr is the return value.
        ''' </summary>
        Public Function AuftragFromFirmaToServer(ByRef AuftragNr As String, ByRef Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, ByRef Status As String, ByVal StatusU As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef MitarbeiterNr1 As Long) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.AuftragRequest = New PN_AndroidTransferClient.TransferService.AuftragRequest()
            inValue.AuftragNr = AuftragNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            inValue.Status = Status
            inValue.StatusU = StatusU
            ' Going through the interface sends one AuftragRequest message via the explicit member
            ' above.
            Dim retVal As PN_AndroidTransferClient.TransferService.AuftragResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).AuftragFromFirmaToServer(inValue)
            AuftragNr = retVal.AuftragNr
            Daten = retVal.Daten
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr1 = retVal.MitarbeiterNr
            Status = retVal.Status
            ' Nothing in this class interprets ErrorNr; the caller decides what counts as failure,
            ' as Stammdaten does with 99 for the Stamm operation.
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Public async form that takes the request object. Unlike the flattened overload, the
        ''' caller reads AuftragNr, Status, ErrorNr and the other fields from the task's
        ''' AuftragResponse.
        ''' </summary>
        Public Function AuftragFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.AuftragFromFirmaToServerAsync
            Return MyBase.Channel.AuftragFromFirmaToServerAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit member for the server-to-company direction. It shares AuftragRequest and
        ''' AuftragResponse with AuftragFromFirmaToServer, so on this side the two differ only in
        ''' the operation invoked.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function AuftragFromServerToFirma(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.AuftragResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.AuftragFromServerToFirma
            Return MyBase.Channel.AuftragFromServerToFirma(request)
        End Function
        
        ''' <summary>
        ''' Same parameter pattern as AuftragFromFirmaToServer. Because Daten is ByRef, the caller
        ''' reads the returned data from the same variable it passed in.
        ''' </summary>
        Public Function AuftragFromServerToFirma(ByRef AuftragNr As String, ByRef Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, ByRef Status As String, ByVal StatusU As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef MitarbeiterNr1 As Long) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.AuftragRequest = New PN_AndroidTransferClient.TransferService.AuftragRequest()
            inValue.AuftragNr = AuftragNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            inValue.Status = Status
            inValue.StatusU = StatusU
            Dim retVal As PN_AndroidTransferClient.TransferService.AuftragResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).AuftragFromServerToFirma(inValue)
            AuftragNr = retVal.AuftragNr
            Daten = retVal.Daten
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr1 = retVal.MitarbeiterNr
            Status = retVal.Status
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task-based form taking the AuftragRequest directly; its result is the full
        ''' AuftragResponse.
        ''' </summary>
        Public Function AuftragFromServerToFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.AuftragFromServerToFirmaAsync
            Return MyBase.Channel.AuftragFromServerToFirmaAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit list query. It returns Firma_AuftragsListeResponse instead of the
        ''' AuftragResponse used by the other order operations.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetAuftraegeFirma(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.Firma_AuftragsListeResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.GetAuftraegeFirma
            Return MyBase.Channel.GetAuftraegeFirma(request)
        End Function
        
        ''' <summary>
        ''' Flattened list query. Every request field is ByVal except FirmaNr, which is replaced by
        ''' the response's FirmaNr. The response's List array and ErrorText come back through output
        ''' parameters. AuftragNr, Daten and Status are sent but not updated, unlike in the
        ''' single-order operations.
        ''' </summary>
        Public Function GetAuftraegeFirma(ByVal AuftragNr As String, ByVal Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, ByVal Status As String, ByVal StatusU As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef List() As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.AuftragRequest = New PN_AndroidTransferClient.TransferService.AuftragRequest()
            inValue.AuftragNr = AuftragNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            inValue.Status = Status
            inValue.StatusU = StatusU
            Dim retVal As PN_AndroidTransferClient.TransferService.Firma_AuftragsListeResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).GetAuftraegeFirma(inValue)
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            List = retVal.List
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the list query; returns the whole Firma_AuftragsListeResponse.
        ''' </summary>
        Public Function GetAuftraegeFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.Firma_AuftragsListeResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.GetAuftraegeFirmaAsync
            Return MyBase.Channel.GetAuftraegeFirmaAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit member for an order acknowledgement. It takes and returns the same message
        ''' types as AuftragFromFirmaToServer.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function SetFirmaAuftragAbgeholtOK(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.AuftragResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.SetFirmaAuftragAbgeholtOK
            Return MyBase.Channel.SetFirmaAuftragAbgeholtOK(request)
        End Function
        
        ''' <summary>
        ''' Same ByRef layout as AuftragFromFirmaToServer: AuftragNr, Daten, FirmaNr and Status
        ''' round-trip, the response's MitarbeiterNr arrives in MitarbeiterNr1, and ErrorNr is
        ''' returned.
        ''' </summary>
        Public Function SetFirmaAuftragAbgeholtOK(ByRef AuftragNr As String, ByRef Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, ByRef Status As String, ByVal StatusU As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef MitarbeiterNr1 As Long) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.AuftragRequest = New PN_AndroidTransferClient.TransferService.AuftragRequest()
            inValue.AuftragNr = AuftragNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            inValue.Status = Status
            inValue.StatusU = StatusU
            Dim retVal As PN_AndroidTransferClient.TransferService.AuftragResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).SetFirmaAuftragAbgeholtOK(inValue)
            AuftragNr = retVal.AuftragNr
            Daten = retVal.Daten
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr1 = retVal.MitarbeiterNr
            Status = retVal.Status
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form taking the AuftragRequest; the caller unpacks the AuftragResponse itself.
        ''' </summary>
        Public Function SetFirmaAuftragAbgeholtOKAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.SetFirmaAuftragAbgeholtOKAsync
            Return MyBase.Channel.SetFirmaAuftragAbgeholtOKAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit member sending a DokumentRequest, which adds DateiNr to the order fields and
        ''' carries no Status or StatusU.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function DokumentFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.DokumentResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.DokumentFromFirmaToServer
            Return MyBase.Channel.DokumentFromFirmaToServer(request)
        End Function
        
        ''' <summary>
        ''' Flattened document send. AuftragNr, DateiNr, Daten and FirmaNr round-trip through ByRef,
        ''' while MitarbeiterNr and PW are only sent. The response's numeric MitarbeiterNr comes
        ''' back in MitarbeiterNr1.
        ''' </summary>
        Public Function DokumentFromFirmaToServer(ByRef AuftragNr As String, ByRef DateiNr As String, ByRef Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef MitarbeiterNr1 As Long) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.DokumentRequest = New PN_AndroidTransferClient.TransferService.DokumentRequest()
            inValue.AuftragNr = AuftragNr
            inValue.DateiNr = DateiNr
            ' Daten is a String, so any document content must already be encoded as text by the
            ' caller.
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            Dim retVal As PN_AndroidTransferClient.TransferService.DokumentResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).DokumentFromFirmaToServer(inValue)
            AuftragNr = retVal.AuftragNr
            DateiNr = retVal.DateiNr
            Daten = retVal.Daten
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr1 = retVal.MitarbeiterNr
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the document send; returns the whole DokumentResponse.
        ''' </summary>
        Public Function DokumentFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.DokumentResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.DokumentFromFirmaToServerAsync
            Return MyBase.Channel.DokumentFromFirmaToServerAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit member for documents travelling from server to company. It shares
        ''' DokumentRequest and DokumentResponse with the opposite direction.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function DokumentFromServerToFirma(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.DokumentResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.DokumentFromServerToFirma
            Return MyBase.Channel.DokumentFromServerToFirma(request)
        End Function
        
        ''' <summary>
        ''' Same parameters as DokumentFromFirmaToServer. The returned Daten overwrites the caller's
        ''' variable, so content from the server arrives through the same argument that was sent.
        ''' </summary>
        Public Function DokumentFromServerToFirma(ByRef AuftragNr As String, ByRef DateiNr As String, ByRef Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef MitarbeiterNr1 As Long) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.DokumentRequest = New PN_AndroidTransferClient.TransferService.DokumentRequest()
            inValue.AuftragNr = AuftragNr
            inValue.DateiNr = DateiNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            Dim retVal As PN_AndroidTransferClient.TransferService.DokumentResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).DokumentFromServerToFirma(inValue)
            AuftragNr = retVal.AuftragNr
            DateiNr = retVal.DateiNr
            Daten = retVal.Daten
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr1 = retVal.MitarbeiterNr
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the server-to-company document transfer.
        ''' </summary>
        Public Function DokumentFromServerToFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.DokumentResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.DokumentFromServerToFirmaAsync
            Return MyBase.Channel.DokumentFromServerToFirmaAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit document list query, returning Firma_DokumenteListeResponse.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetDokumenteFirma(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.Firma_DokumenteListeResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.GetDokumenteFirma
            Return MyBase.Channel.GetDokumenteFirma(request)
        End Function
        
        ''' <summary>
        ''' Flattened document list. Only FirmaNr is ByRef and updated, and the response's List
        ''' array and ErrorText come back through output parameters. AuftragNr, DateiNr and Daten
        ''' are sent unchanged, and ErrorNr is the return value.
        ''' </summary>
        Public Function GetDokumenteFirma(ByVal AuftragNr As String, ByVal DateiNr As String, ByVal Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef List() As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.DokumentRequest = New PN_AndroidTransferClient.TransferService.DokumentRequest()
            inValue.AuftragNr = AuftragNr
            inValue.DateiNr = DateiNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            Dim retVal As PN_AndroidTransferClient.TransferService.Firma_DokumenteListeResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).GetDokumenteFirma(inValue)
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            List = retVal.List
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the document list query.
        ''' </summary>
        Public Function GetDokumenteFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.Firma_DokumenteListeResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.GetDokumenteFirmaAsync
            Return MyBase.Channel.GetDokumenteFirmaAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit acknowledgement for a document, using the DokumentRequest and DokumentResponse
        ''' pair.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function SetFirmaDokumentAbgeholtOK(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.DokumentResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.SetFirmaDokumentAbgeholtOK
            Return MyBase.Channel.SetFirmaDokumentAbgeholtOK(request)
        End Function
        
        ''' <summary>
        ''' Same ByRef layout as the other single-document operations; ErrorNr is the return value
        ''' and ErrorText the message that comes with it.
        ''' </summary>
        Public Function SetFirmaDokumentAbgeholtOK(ByRef AuftragNr As String, ByRef DateiNr As String, ByRef Daten As String, ByRef FirmaNr As String, ByVal MitarbeiterNr As String, ByVal PW As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String, <System.Runtime.InteropServices.OutAttribute()> ByRef MitarbeiterNr1 As Long) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.DokumentRequest = New PN_AndroidTransferClient.TransferService.DokumentRequest()
            inValue.AuftragNr = AuftragNr
            inValue.DateiNr = DateiNr
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            Dim retVal As PN_AndroidTransferClient.TransferService.DokumentResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).SetFirmaDokumentAbgeholtOK(inValue)
            AuftragNr = retVal.AuftragNr
            DateiNr = retVal.DateiNr
            Daten = retVal.Daten
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr1 = retVal.MitarbeiterNr
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the document acknowledgement.
        ''' </summary>
        Public Function SetFirmaDokumentAbgeholtOKAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.DokumentResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.SetFirmaDokumentAbgeholtOKAsync
            Return MyBase.Channel.SetFirmaDokumentAbgeholtOKAsync(request)
        End Function
        
        ''' <summary>
        ''' Stammdaten.Export_Tabelle uses this member through an ITransferService variable and
        ''' checks the returned StammResponse for ErrorNr 99.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function StammFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.StammRequest) As PN_AndroidTransferClient.TransferService.StammResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.StammFromFirmaToServer
            Return MyBase.Channel.StammFromFirmaToServer(request)
        End Function
        
        ''' <summary>
        ''' Flattened Stamm send. AlleMitarbeiter, Daten, Filter, FirmaPW and MitarbeiterNr are only
        ''' sent, while FirmaNr and Tabelle are replaced by the response's values. ErrorText is
        ''' output only, and ErrorNr is the return value. Export_Tabelle fills the same StammRequest
        ''' fields but uses the request-object form above.
        ''' </summary>
        Public Function StammFromFirmaToServer(ByVal AlleMitarbeiter As Boolean, ByVal Daten As String, ByVal Filter As String, ByRef FirmaNr As String, ByVal FirmaPW As String, ByVal MitarbeiterNr As String, ByRef Tabelle As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.StammRequest = New PN_AndroidTransferClient.TransferService.StammRequest()
            inValue.AlleMitarbeiter = AlleMitarbeiter
            inValue.Daten = Daten
            inValue.Filter = Filter
            inValue.FirmaNr = FirmaNr
            inValue.FirmaPW = FirmaPW
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.Tabelle = Tabelle
            Dim retVal As PN_AndroidTransferClient.TransferService.StammResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).StammFromFirmaToServer(inValue)
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            Tabelle = retVal.Tabelle
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the Stamm send; a caller awaiting it checks ErrorNr on the StammResponse
        ''' itself.
        ''' </summary>
        Public Function StammFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.StammRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.StammResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.StammFromFirmaToServerAsync
            Return MyBase.Channel.StammFromFirmaToServerAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit status operation with its own StatusRequest and StatusResponse pair.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function StatusFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.StatusRequest) As PN_AndroidTransferClient.TransferService.StatusResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.StatusFromFirmaToServer
            Return MyBase.Channel.StatusFromFirmaToServer(request)
        End Function
        
        ''' <summary>
        ''' Flattened status send. FirmaPW, Status, StatusFolge and StatusU go out by value, FirmaNr
        ''' and ErrorText are the only fields written back, and ErrorNr is the result.
        ''' </summary>
        Public Function StatusFromFirmaToServer(ByRef FirmaNr As String, ByVal FirmaPW As String, ByVal Status As String, ByVal StatusFolge As String, ByVal StatusU As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.StatusRequest = New PN_AndroidTransferClient.TransferService.StatusRequest()
            inValue.FirmaNr = FirmaNr
            inValue.FirmaPW = FirmaPW
            inValue.Status = Status
            inValue.StatusFolge = StatusFolge
            inValue.StatusU = StatusU
            Dim retVal As PN_AndroidTransferClient.TransferService.StatusResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).StatusFromFirmaToServer(inValue)
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the status send.
        ''' </summary>
        Public Function StatusFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.StatusRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.StatusResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.StatusFromFirmaToServerAsync
            Return MyBase.Channel.StatusFromFirmaToServerAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit member for changing an order number, using AuftragNrChangeRequest and
        ''' AuftragNrChangeResponse.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function SetNewAuftragNrFromFirma(ByVal request As PN_AndroidTransferClient.TransferService.AuftragNrChangeRequest) As PN_AndroidTransferClient.TransferService.AuftragNrChangeResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.SetNewAuftragNrFromFirma
            Return MyBase.Channel.SetNewAuftragNrFromFirma(request)
        End Function
        
        ''' <summary>
        ''' Flattened renumbering. AuftragNrNew, AuftragNrOld, FirmaNr and MitarbeiterNr are all
        ''' ByRef and overwritten by the response, so afterwards the variables hold what the server
        ''' reports rather than what was sent. PW is only sent. Unlike the order operations,
        ''' MitarbeiterNr comes back through the same parameter instead of a separate
        ''' MitarbeiterNr1.
        ''' </summary>
        Public Function SetNewAuftragNrFromFirma(ByRef AuftragNrNew As String, ByRef AuftragNrOld As String, ByRef FirmaNr As String, ByRef MitarbeiterNr As String, ByVal PW As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.AuftragNrChangeRequest = New PN_AndroidTransferClient.TransferService.AuftragNrChangeRequest()
            inValue.AuftragNrNew = AuftragNrNew
            inValue.AuftragNrOld = AuftragNrOld
            inValue.FirmaNr = FirmaNr
            inValue.MitarbeiterNr = MitarbeiterNr
            inValue.PW = PW
            Dim retVal As PN_AndroidTransferClient.TransferService.AuftragNrChangeResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).SetNewAuftragNrFromFirma(inValue)
            AuftragNrNew = retVal.AuftragNrNew
            AuftragNrOld = retVal.AuftragNrOld
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            MitarbeiterNr = retVal.MitarbeiterNr
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the renumbering.
        ''' </summary>
        Public Function SetNewAuftragNrFromFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragNrChangeRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragNrChangeResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.SetNewAuftragNrFromFirmaAsync
            Return MyBase.Channel.SetNewAuftragNrFromFirmaAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit member sending EinstRequest data together with the company number and password.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function SetEinstData(ByVal request As PN_AndroidTransferClient.TransferService.EinstRequest) As PN_AndroidTransferClient.TransferService.EinstResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.SetEinstData
            Return MyBase.Channel.SetEinstData(request)
        End Function
        
        ''' <summary>
        ''' Flattened form. Daten and FirmaPW are only sent, FirmaNr and Tabelle round-trip,
        ''' ErrorText is output, and ErrorNr is returned. It has the same shape as the Stamm
        ''' overload, minus the employee and filter fields.
        ''' </summary>
        Public Function SetEinstData(ByVal Daten As String, ByRef FirmaNr As String, ByVal FirmaPW As String, ByRef Tabelle As String, <System.Runtime.InteropServices.OutAttribute()> ByRef ErrorText As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.EinstRequest = New PN_AndroidTransferClient.TransferService.EinstRequest()
            inValue.Daten = Daten
            inValue.FirmaNr = FirmaNr
            inValue.FirmaPW = FirmaPW
            inValue.Tabelle = Tabelle
            Dim retVal As PN_AndroidTransferClient.TransferService.EinstResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).SetEinstData(inValue)
            ErrorText = retVal.ErrorText
            FirmaNr = retVal.FirmaNr
            Tabelle = retVal.Tabelle
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of SetEinstData.
        ''' </summary>
        Public Function SetEinstDataAsync(ByVal request As PN_AndroidTransferClient.TransferService.EinstRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.EinstResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.SetEinstDataAsync
            Return MyBase.Channel.SetEinstDataAsync(request)
        End Function
        
        ''' <summary>
        ''' Explicit version query using VerRequest and VerResponse.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetVer(ByVal request As PN_AndroidTransferClient.TransferService.VerRequest) As PN_AndroidTransferClient.TransferService.VerResponse Implements PN_AndroidTransferClient.TransferService.ITransferService.GetVer
            Return MyBase.Channel.GetVer(request)
        End Function
        
        ''' <summary>
        ''' Flattened version query. FirmaNr, FirmaPW, VerArt and VerIst are sent, VerMin and VerMsg
        ''' come back as outputs, and ErrorNr is returned. Unlike the other flattened overloads it
        ''' has no ErrorText parameter, and FirmaNr is ByVal, so it is not refreshed from the
        ''' response.
        ''' </summary>
        Public Function GetVer(ByVal FirmaNr As String, ByVal FirmaPW As String, ByVal VerArt As String, ByVal VerIst As String, <System.Runtime.InteropServices.OutAttribute()> ByRef VerMin As String, <System.Runtime.InteropServices.OutAttribute()> ByRef VerMsg As String) As Long
            Dim inValue As PN_AndroidTransferClient.TransferService.VerRequest = New PN_AndroidTransferClient.TransferService.VerRequest()
            inValue.FirmaNr = FirmaNr
            inValue.FirmaPW = FirmaPW
            inValue.VerArt = VerArt
            inValue.VerIst = VerIst
            Dim retVal As PN_AndroidTransferClient.TransferService.VerResponse = CType(Me,PN_AndroidTransferClient.TransferService.ITransferService).GetVer(inValue)
            VerMin = retVal.VerMin
            VerMsg = retVal.VerMsg
            Return retVal.ErrorNr
        End Function
        
        ''' <summary>
        ''' Task form of the version query; returns the whole VerResponse.
        ''' </summary>
        Public Function GetVerAsync(ByVal request As PN_AndroidTransferClient.TransferService.VerRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.VerResponse) Implements PN_AndroidTransferClient.TransferService.ITransferService.GetVerAsync
            Return MyBase.Channel.GetVerAsync(request)
        End Function
    End Class
End Namespace
