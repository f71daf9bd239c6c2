Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

<RunInstaller(True)>
Public Class ProjectInstaller
    Inherits Installer

    Public Sub New()
        Dim DienstProzessInstaller As New ServiceProcessInstaller
        ' Runs the service process under the LocalSystem account.
        DienstProzessInstaller.Account = ServiceAccount.LocalSystem

        Dim DienstInstaller As New ServiceInstaller
        ' Must stay equal to the ServiceName set in the PN_AndroidWS_Service constructor.
        ' Automatic start launches the service at system boot.
        DienstInstaller.ServiceName = "PN_AndroidWS_Service"
        DienstInstaller.DisplayName = "PN_AndroidWS_Service"
        DienstInstaller.StartType = ServiceStartMode.Automatic

        Installers.Add(DienstProzessInstaller)
        Installers.Add(DienstInstaller)
    End Sub

End Class
