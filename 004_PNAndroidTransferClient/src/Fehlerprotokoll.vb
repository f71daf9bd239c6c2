Imports System.IO

' Error.txt neben dem laufenden Programm: Dienst und Setup (001 bindet diese Datei ein) schreiben ihre Fehler hierher.
Module Fehlerprotokoll

    ''' <summary>
    ''' Appends a time-stamped entry. Every exception is swallowed, so logging never raises an error
    ''' in the caller.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal ErrorMessage As String)

        Try

            ' Error.txt is placed in the folder of the assembly that is running.
            Dim AppPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\Error.txt"

            If AppPath <> "" Then
                Dim oFileInfo As New FileInfo(AppPath)

                If oFileInfo.Exists Then
                    ' Above 2 MB (2097152 bytes), the log is renamed with the prefix
                    ' "yyyy-MM-dd_HH-mm-ss_", and a new Error.txt is started.
                    If oFileInfo.Length > 2097152 Then
                        Dim FehlerdateiAlt As String = oFileInfo.DirectoryName & "\" & Format(Now, "yyyy-MM-dd_HH-mm-ss") & "_" & oFileInfo.Name
                        oFileInfo.MoveTo(FehlerdateiAlt)
                    End If
                End If

                ' Locking on the module type serializes writes from threads within the same
                ' process.
                SyncLock GetType(Fehlerprotokoll)
                    Dim oFileStream As New FileStream(AppPath, FileMode.OpenOrCreate, FileAccess.Write)
                    Dim oStreamWriter As New StreamWriter(oFileStream)

                    ' OpenOrCreate starts at position 0, so the stream seeks to the end in order
                    ' to append rather than overwrite.
                    oStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
                    oStreamWriter.WriteLine()

                    ' Each entry is an empty line, then Now in the current culture's format, the
                    ' message, and a dashed separator line.
                    oStreamWriter.Write(Now())
                    oStreamWriter.Write(" " & ErrorMessage & vbCrLf & "---------------------------------------------------------------------------------------------------------------------------------")

                    oStreamWriter.Close()
                    oFileStream.Close()
                End SyncLock
            End If

        Catch ex As Exception
        End Try

    End Sub

End Module
