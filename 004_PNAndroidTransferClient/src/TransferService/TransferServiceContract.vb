Namespace TransferService
    
    ''' <summary>
    ''' Client contract for the remote transfer service. ConfigurationName is the name the
    ''' endpoint's contract setting in the application configuration must use. Each operation
    ''' appears twice, once blocking and once returning a Task, with the same Action and
    ''' ReplyAction, so WCF maps both onto one operation on the wire and callers may use either.
    ''' Argument types carry the full PN_AndroidTransferClient.TransferService path, so they depend
    ''' on the project's root namespace.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ServiceModel.ServiceContractAttribute(ConfigurationName:="TransferService.ITransferService")>  _
    Public Interface ITransferService
        
        ''' <summary>
        ''' Sends a DownloadRequest holding only a file name. The reply is a RemoteFileInfo whose
        ''' descriptive fields arrive as SOAP headers and whose content arrives as the body stream.
        ''' The caller reads FileByteStream and closes it when done.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile", ReplyAction:="http://tempuri.org/ITransferService/DownloadFileResponse")>  _
        Function DownloadFile(ByVal request As PN_AndroidTransferClient.TransferService.DownloadRequest) As PN_AndroidTransferClient.TransferService.RemoteFileInfo
        
        ''' <summary>
        ''' Task-based form of DownloadFile. The file content is still read from FileByteStream
        ''' after the Task completes.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile", ReplyAction:="http://tempuri.org/ITransferService/DownloadFileResponse")>  _
        Function DownloadFileAsync(ByVal request As PN_AndroidTransferClient.TransferService.DownloadRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.RemoteFileInfo)
        
        ''' <summary>
        ''' Uses no message contract, unlike DownloadFile. The name is sent as a plain parameter
        ''' element called filename, and the reply body is the bare Stream, so no Length or Name
        ''' headers come back with it.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile2", ReplyAction:="http://tempuri.org/ITransferService/DownloadFile2Response")>  _
        Function DownloadFile2(ByVal filename As String) As Global.System.IO.Stream
        
        ''' <summary>
        ''' Task-based form of DownloadFile2, the same operation on the wire because it shares the
        ''' Action.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile2", ReplyAction:="http://tempuri.org/ITransferService/DownloadFile2Response")>  _
        Function DownloadFile2Async(ByVal filename As String) As Global.System.Threading.Tasks.Task(Of Global.System.IO.Stream)
        
        ''' <summary>
        ''' Uploads with the same RemoteFileInfo type that DownloadFile returns: the string and
        ''' Length fields go as headers and FileByteStream as the body. UploadFileResponse has no
        ''' members and is unwrapped, so the reply is an empty body.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/UploadFile", ReplyAction:="http://tempuri.org/ITransferService/UploadFileResponse")>  _
        Function UploadFile(ByVal request As PN_AndroidTransferClient.TransferService.RemoteFileInfo) As PN_AndroidTransferClient.TransferService.UploadFileResponse
        
        ''' <summary>
        ''' The source stream is read while the message is sent, so it must stay open until this
        ''' Task completes.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/UploadFile", ReplyAction:="http://tempuri.org/ITransferService/UploadFileResponse")>  _
        Function UploadFileAsync(ByVal request As PN_AndroidTransferClient.TransferService.RemoteFileInfo) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.UploadFileResponse)
        
        ''' <summary>
        ''' AuftragFromFirmaToServer and AuftragFromServerToFirma share AuftragRequest and
        ''' AuftragResponse and differ only by Action. The direction is therefore chosen by which
        ''' method is called, not by any request field. The response carries ErrorNr and ErrorText
        ''' alongside the data fields.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromFirmaToServerResponse")>  _
        Function AuftragFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.AuftragResponse
        
        ''' <summary>
        ''' Same Action as the blocking form above, so WCF treats it as the same operation.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromFirmaToServerResponse")>  _
        Function AuftragFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' Same message types as AuftragFromFirmaToServer under a different Action, so a request
        ''' filled for one can be sent through the other unchanged.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromServerToFirmaResponse")>  _
        Function AuftragFromServerToFirma(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.AuftragResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromServerToFirmaResponse")>  _
        Function AuftragFromServerToFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' Takes the same AuftragRequest as the single-item calls but answers with
        ''' Firma_AuftragsListeResponse. That response carries a string array in List instead of a
        ''' single Daten string.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetAuftraegeFirma", ReplyAction:="http://tempuri.org/ITransferService/GetAuftraegeFirmaResponse")>  _
        Function GetAuftraegeFirma(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.Firma_AuftragsListeResponse
        
        ''' <summary>
        ''' Task-based form of GetAuftraegeFirma; the List array is complete when the Task finishes.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetAuftraegeFirma", ReplyAction:="http://tempuri.org/ITransferService/GetAuftraegeFirmaResponse")>  _
        Function GetAuftraegeFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.Firma_AuftragsListeResponse)
        
        ''' <summary>
        ''' Reuses AuftragRequest and AuftragResponse like the other Auftrag operations and is told
        ''' apart from them only by its Action.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOKResponse")>  _
        Function SetFirmaAuftragAbgeholtOK(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As PN_AndroidTransferClient.TransferService.AuftragResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOKResponse")>  _
        Function SetFirmaAuftragAbgeholtOKAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' The Dokument operations mirror the Auftrag ones: two direction-specific calls with
        ''' identical message types, a list call, and SetFirmaDokumentAbgeholtOK. DokumentRequest
        ''' adds DateiNr to the AuftragRequest fields and drops Status and StatusU.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromFirmaToServerResponse")>  _
        Function DokumentFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.DokumentResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromFirmaToServerResponse")>  _
        Function DokumentFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.DokumentResponse)
        
        ''' <summary>
        ''' Differs from DokumentFromFirmaToServer only by Action; the message types are identical.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromServerToFirmaResponse")>  _
        Function DokumentFromServerToFirma(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.DokumentResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromServerToFirmaResponse")>  _
        Function DokumentFromServerToFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.DokumentResponse)
        
        ''' <summary>
        ''' Returns Firma_DokumenteListeResponse, which has the same four members in the same order
        ''' as Firma_AuftragsListeResponse. It uses a separate wrapper element, so the two cannot be
        ''' exchanged on the wire.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetDokumenteFirma", ReplyAction:="http://tempuri.org/ITransferService/GetDokumenteFirmaResponse")>  _
        Function GetDokumenteFirma(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.Firma_DokumenteListeResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetDokumenteFirma", ReplyAction:="http://tempuri.org/ITransferService/GetDokumenteFirmaResponse")>  _
        Function GetDokumenteFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.Firma_DokumenteListeResponse)
        
        ''' <summary>
        ''' Takes DokumentRequest and returns DokumentResponse under its own Action.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOKResponse")>  _
        Function SetFirmaDokumentAbgeholtOK(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As PN_AndroidTransferClient.TransferService.DokumentResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOKResponse")>  _
        Function SetFirmaDokumentAbgeholtOKAsync(ByVal request As PN_AndroidTransferClient.TransferService.DokumentRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.DokumentResponse)
        
        ''' <summary>
        ''' StammRequest uses a FirmaPW member instead of PW and has no AuftragNr. StammResponse
        ''' carries FirmaNr and Tabelle next to the error fields but no Daten, so nothing but status
        ''' comes back.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StammFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StammFromFirmaToServerResponse")>  _
        Function StammFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.StammRequest) As PN_AndroidTransferClient.TransferService.StammResponse
        
        ''' <summary>
        ''' Task-based form of StammFromFirmaToServer sharing its Action.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StammFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StammFromFirmaToServerResponse")>  _
        Function StammFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.StammRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.StammResponse)
        
        ''' <summary>
        ''' StatusRequest holds no AuftragNr or MitarbeiterNr. The call sends status strings for a
        ''' FirmaNr, and the reply carries only ErrorNr, ErrorText and FirmaNr.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StatusFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StatusFromFirmaToServerResponse")>  _
        Function StatusFromFirmaToServer(ByVal request As PN_AndroidTransferClient.TransferService.StatusRequest) As PN_AndroidTransferClient.TransferService.StatusResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StatusFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StatusFromFirmaToServerResponse")>  _
        Function StatusFromFirmaToServerAsync(ByVal request As PN_AndroidTransferClient.TransferService.StatusRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.StatusResponse)
        
        ''' <summary>
        ''' Sends AuftragNrOld and AuftragNrNew in one message, and the response repeats both
        ''' fields. Here MitarbeiterNr is a String in the response as well, unlike AuftragResponse
        ''' and DokumentResponse, where it is a Long.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirma", ReplyAction:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirmaResponse")>  _
        Function SetNewAuftragNrFromFirma(ByVal request As PN_AndroidTransferClient.TransferService.AuftragNrChangeRequest) As PN_AndroidTransferClient.TransferService.AuftragNrChangeResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirma", ReplyAction:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirmaResponse")>  _
        Function SetNewAuftragNrFromFirmaAsync(ByVal request As PN_AndroidTransferClient.TransferService.AuftragNrChangeRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.AuftragNrChangeResponse)
        
        ''' <summary>
        ''' Sends a Daten string for a named Tabelle together with FirmaNr and FirmaPW.
        ''' EinstResponse has the same members as StammResponse under a different wrapper name.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetEinstData", ReplyAction:="http://tempuri.org/ITransferService/SetEinstDataResponse")>  _
        Function SetEinstData(ByVal request As PN_AndroidTransferClient.TransferService.EinstRequest) As PN_AndroidTransferClient.TransferService.EinstResponse
        
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetEinstData", ReplyAction:="http://tempuri.org/ITransferService/SetEinstDataResponse")>  _
        Function SetEinstDataAsync(ByVal request As PN_AndroidTransferClient.TransferService.EinstRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.EinstResponse)
        
        ''' <summary>
        ''' Sends VerArt and VerIst and receives VerMin and VerMsg with an ErrorNr. VerResponse has
        ''' no FirmaNr or ErrorText, unlike every other wrapped response here.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetVer", ReplyAction:="http://tempuri.org/ITransferService/GetVerResponse")>  _
        Function GetVer(ByVal request As PN_AndroidTransferClient.TransferService.VerRequest) As PN_AndroidTransferClient.TransferService.VerResponse
        
        ''' <summary>
        ''' Task-based form of GetVer sharing its Action and reply type.
        ''' </summary>
        <Global.System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetVer", ReplyAction:="http://tempuri.org/ITransferService/GetVerResponse")>  _
        Function GetVerAsync(ByVal request As PN_AndroidTransferClient.TransferService.VerRequest) As Global.System.Threading.Tasks.Task(Of PN_AndroidTransferClient.TransferService.VerResponse)
        
    End Interface
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="DownloadRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class DownloadRequest
        
        ''' <summary>
        ''' Wrapped message: the single body member is sent inside a DownloadRequest element in the
        ''' contract namespace, with Order 0 fixing its position. The field name becomes the element
        ''' name, so renaming it breaks matching with the service.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FileName As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="RemoteFileInfo", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class RemoteFileInfo
        
        ''' <summary>
        ''' Everything except the stream travels as a header, because WCF streaming allows only one
        ''' body member when that member is a Stream. File name, size and credentials must therefore
        ''' go in headers. The same type serves as the DownloadFile reply and the UploadFile
        ''' request.
        ''' </summary>
        <Global.System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public FileName As String
        
        <Global.System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public Info As String
        
        ''' <summary>
        ''' Sent separately because a streamed body need not expose its size; the receiver learns it
        ''' only from this header. Nothing in the contract checks it against the bytes actually
        ''' sent.
        ''' </summary>
        <Global.System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public Length As Long
        
        <Global.System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public Name As String
        
        ''' <summary>
        ''' PW and User are headers, so on UploadFile they go out with every file sent.
        ''' </summary>
        <Global.System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public PW As String
        
        <Global.System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public User As String
        
        ''' <summary>
        ''' The only body member. On upload, WCF sends the stream from its current position to its
        ''' end, so the stream must be positioned at the start of the content before the call.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FileByteStream As Global.System.IO.Stream
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class UploadFileResponse
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="AuftragRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class AuftragRequest
        
        ''' <summary>
        ''' Order values 0 to 6 fix the sequence of the body elements inside the AuftragRequest
        ''' wrapper. Both sides must agree on it, so any new member needs an Order that matches the
        ''' service.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AuftragNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public Daten As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
        
        ''' <summary>
        ''' A String here but a Long in AuftragResponse, so values moved between request and
        ''' response need converting.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public MitarbeiterNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public PW As String
        
        ''' <summary>
        ''' Status and StatusU also appear by name in StatusRequest, but as separate members of a
        ''' different message.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public Status As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public StatusU As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="AuftragResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class AuftragResponse
        
        ''' <summary>
        ''' Shares AuftragNr, Daten, FirmaNr and Status with AuftragRequest, has no PW or StatusU,
        ''' and adds ErrorNr and ErrorText. Because members are ordered alphabetically, the shared
        ''' ones do not sit at the same Order positions as in the request.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AuftragNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public Daten As String
        
        ''' <summary>
        ''' A Long; a new instance holds 0 until a value is received.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public FirmaNr As String
        
        ''' <summary>
        ''' A Long here, unlike the String in AuftragRequest, so an empty or non-numeric value
        ''' cannot be carried in this member.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public MitarbeiterNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public Status As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="Firma_AuftragsListeResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class Firma_AuftragsListeResponse
        
        ''' <summary>
        ''' List reply for GetAuftraegeFirma: a string array plus the error fields and FirmaNr.
        ''' There is no AuftragNr or Daten member, so the entries of List are the only per-item data
        ''' returned.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
        
        ''' <summary>
        ''' An array member whose length is whatever the service sends, zero included.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public List() As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="DokumentRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class DokumentRequest
        
        ''' <summary>
        ''' Like AuftragRequest, but DateiNr sits at Order 1 between AuftragNr and Daten, and there
        ''' are no Status fields.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AuftragNr As String
        
        ''' <summary>
        ''' A String in both DokumentRequest and DokumentResponse, so unlike MitarbeiterNr it needs
        ''' no conversion between them.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public DateiNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public Daten As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public MitarbeiterNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public PW As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="DokumentResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class DokumentResponse
        
        ''' <summary>
        ''' Pairs AuftragNr and DateiNr with Daten and the error fields. MitarbeiterNr becomes a
        ''' Long at Order 6.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AuftragNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public DateiNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public Daten As String
        
        ''' <summary>
        ''' Same Long error number as in every other response here, placed at Order 3 because of the
        ''' alphabetical member order.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public MitarbeiterNr As Long
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="Firma_DokumenteListeResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class Firma_DokumenteListeResponse
        
        ''' <summary>
        ''' Same members and Order as Firma_AuftragsListeResponse, but under the
        ''' Firma_DokumenteListeResponse wrapper element, so the two classes are not interchangeable
        ''' although their fields match.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public List() As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="StammRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class StammRequest
        
        ''' <summary>
        ''' The only request with a Boolean member. A Boolean has no empty state, so leaving it
        ''' unset sends False.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AlleMitarbeiter As Boolean
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public Daten As String
        
        ''' <summary>
        ''' Filter and Tabelle are free strings sent with Daten; the contract places no restriction
        ''' on their contents.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public Filter As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public FirmaNr As String
        
        ''' <summary>
        ''' Named FirmaPW here, as in StatusRequest, EinstRequest and VerRequest, while the Auftrag,
        ''' Dokument and AuftragNrChange requests use PW.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public FirmaPW As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public MitarbeiterNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=6)>  _
        Public Tabelle As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="StammResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class StammResponse
        
        ''' <summary>
        ''' Returns only the error fields with FirmaNr and Tabelle, and no Daten.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public Tabelle As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="StatusRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class StatusRequest
        
        ''' <summary>
        ''' Members are ordered alphabetically, so StatusFolge sits at Order 3 between Status and
        ''' StatusU.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public FirmaPW As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public Status As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public StatusFolge As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public StatusU As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="StatusResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class StatusResponse
        
        ''' <summary>
        ''' The smallest wrapped response: ErrorNr, ErrorText and FirmaNr only.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="AuftragNrChangeRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class AuftragNrChangeRequest
        
        ''' <summary>
        ''' AuftragNrNew sorts before AuftragNrOld, so the new number is at Order 0 and the old one
        ''' at Order 1. Both are Strings, so swapped values go undetected by the contract.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AuftragNrNew As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public AuftragNrOld As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public MitarbeiterNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public PW As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="AuftragNrChangeResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class AuftragNrChangeResponse
        
        ''' <summary>
        ''' Repeats both numbers at the same Order positions as the request, followed by the error
        ''' fields, FirmaNr and a String MitarbeiterNr.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AuftragNrNew As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public AuftragNrOld As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=4)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=5)>  _
        Public MitarbeiterNr As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="EinstRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class EinstRequest
        
        ''' <summary>
        ''' StammRequest without AlleMitarbeiter, Filter and MitarbeiterNr: only Daten, FirmaNr,
        ''' FirmaPW and Tabelle, in that Order.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Daten As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaPW As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public Tabelle As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="EinstResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class EinstResponse
        
        ''' <summary>
        ''' Same four members and Order as StammResponse, under the EinstResponse wrapper.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public ErrorText As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public Tabelle As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="VerRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class VerRequest
        
        ''' <summary>
        ''' Identifies the caller by FirmaNr and FirmaPW and adds two strings, VerArt and VerIst.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FirmaNr As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public FirmaPW As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public VerArt As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=3)>  _
        Public VerIst As String
    End Class
    
    <Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.ServiceModel.MessageContractAttribute(WrapperName:="VerResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Partial Public Class VerResponse
        
        ''' <summary>
        ''' Besides ErrorNr it returns only two strings, VerMin and VerMsg.
        ''' </summary>
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public ErrorNr As Long
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public VerMin As String
        
        <Global.System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=2)>  _
        Public VerMsg As String
    End Class
End Namespace
