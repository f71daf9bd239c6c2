Imports System.IO
Imports System.Text

' Liest die Einstellungsdatei hw2000.ini des Handwerksprogramms (Abschnitte [Name], Zeilen Schlüssel=Wert),
' wie es das Lesen von Profil-Strings unter Windows tut: Abschnitt und Schlüssel ohne Groß-/Kleinschreibung,
' Werte ohne führende und folgende Leerzeichen, der Vorgabewert wenn Datei, Abschnitt oder Schlüssel fehlt,
' höchstens Größe - 1 Zeichen. Monitor, Dienst und Setup lesen damit dieselbe Datei (004 und 001 binden diese Datei ein).
Public Class ConfigFile

    Private ReadOnly IniPfad As String

    Public Sub New(ByVal Pfad As String)
        IniPfad = Pfad
    End Sub

    Public Function ReadValue(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String, ByVal Size As Integer) As String

        Dim Wert As String = DefaultValue

        Try
            If File.Exists(IniPfad) Then

                Dim AktSection As String = Nothing

                ' ANSI-Datei wie unter Windows; eine Datei mit BOM wird in ihrer Kodierung gelesen
                For Each Zeile As String In File.ReadAllLines(IniPfad, Encoding.GetEncoding(1252))

                    Dim z As String = Zeile.Trim()

                    If z.StartsWith("[") Then
                        If AktSection IsNot Nothing AndAlso String.Equals(AktSection, Section, StringComparison.OrdinalIgnoreCase) Then Exit For
                        Dim Ende As Integer = z.IndexOf("]"c)
                        AktSection = If(Ende > 0, z.Substring(1, Ende - 1), z.Substring(1)).Trim()
                        Continue For
                    End If

                    If AktSection Is Nothing OrElse Not String.Equals(AktSection, Section, StringComparison.OrdinalIgnoreCase) Then Continue For

                    Dim Pos As Integer = z.IndexOf("="c)
                    If Pos < 0 Then Continue For

                    If String.Equals(z.Substring(0, Pos).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then
                        Wert = z.Substring(Pos + 1).Trim()
                        ' Ein Wert in passenden Anführungszeichen wird ohne sie geliefert
                        If Wert.Length > 1 AndAlso (Wert.StartsWith("""") AndAlso Wert.EndsWith("""") OrElse Wert.StartsWith("'") AndAlso Wert.EndsWith("'")) Then
                            Wert = Wert.Substring(1, Wert.Length - 2)
                        End If
                        Exit For
                    End If

                Next

            End If
        Catch ex As Exception
            Wert = DefaultValue
        End Try

        If Wert Is Nothing Then Wert = ""
        If Size < 1 Then Return ""
        If Wert.Length > Size - 1 Then Wert = Wert.Substring(0, Size - 1)

        Return Wert

    End Function

End Class
