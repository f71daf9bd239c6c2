Imports System.Text

' Shared by the monitor and the service (004 links this file): both read the same hw2000.ini.
Module Verschluesselung


#Region "Text-Verschlüsselung/-Entschlüsselung"
    ''' <summary>
    ''' Reverses the encoding in two steps: Base64 to text, then XOR with the key. Any exception
    ''' yields "".
    ''' </summary>
    Public Function str_Entschluesseln(ByVal s As String, ByVal sKey As String) As String
        Dim sReturn As String = ""
        Try

            s = c_Base64ToStr(s)
            sReturn = CharXor(s, sKey)

        Catch ex As Exception
        End Try
        Return sReturn

    End Function
    Public Function c_Base64ToStr(ByVal sText As String) As String
        ' If the Base64 is invalid, both following calls fail and are skipped, so the input text
        ' is returned unchanged.
        On Error Resume Next
        Dim Results As String = sText

        Dim ByteResults() As Byte = Convert.FromBase64String(sText)

        Results = Encoding.Default.GetString(ByteResults)
        Return Results
    End Function
    ''' <summary>
    ''' Each character is XORed with the key character at the same position, with the key repeated.
    ''' A 5-character text and a 2-character key use key positions 1,2,1,2,1. An empty key returns s
    ''' unchanged.
    ''' </summary>
    Public Function CharXor(ByVal s As String, ByVal sKey As String) As String
        Dim sReturn As String = ""
        Try
            Dim x As Integer = 0, j As Integer
            Dim TextLen As Integer, KeyLen As Integer
            TextLen = Len(s)
            KeyLen = Len(sKey)
            If (KeyLen <> 0) Then
                While (x < TextLen)
                    j = 0
                    While (j < KeyLen)
                        x = x + 1
                        j = j + 1
                        Mid$(s, x, 1) = Chr(Asc(Mid$(s, x, 1)) Xor Asc(Mid$(sKey, j, 1)))
                        ' Leaves both loops as soon as the last text character is done, even in
                        ' the middle of the key.
                        If (x = TextLen) Then GoTo skipper
                    End While

                End While
            End If
skipper:
            sReturn = s

        Catch ex As Exception
        End Try
        Return sReturn

        '        Eine Zeichenweise XOR Verknüpfung (oder auch Char Xor Char)
    End Function

#End Region

End Module
