' Stand-in for logging on to a Windows share (there is no SMB here): Access opens a scope for the given
' computer, domain, user and password, and disposing it ends that scope. Its scope opens no connection;
' the share's path is used as it is. Compiled into the setup (001) by a link in its project file.
Public Class NetworkShareAccesser
    Implements IDisposable

    Public Shared Function Access(ByVal RemoteComputerName As String, ByVal DomainOrComputerName As String, ByVal UserName As String, ByVal Password As String) As NetworkShareAccesser
        Return New NetworkShareAccesser
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
