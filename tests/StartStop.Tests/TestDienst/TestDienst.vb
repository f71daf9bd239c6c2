' A service for the start/stop tool's tests: named like the transfer service, it does nothing but run.
Imports System.ServiceProcess

Public Class TestDienst
    Inherits ServiceBase

    Public Sub New()
        ServiceName = "PN_AndroidWS_Service"
    End Sub

    Public Shared Sub Main()
        ServiceBase.Run(New TestDienst())
    End Sub
End Class
