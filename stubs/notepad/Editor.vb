' Stand-in for the Windows editor notepad.exe, which the monitor (002) opens files with:
' `notepad.exe <file>` shows the file's text in a window (read-only). The script stubs/notepad/notepad.exe starts it;
' Process.Start("notepad.exe", file) finds that script on PATH.
Module Editor

    Sub Main(ByVal args As String())
        Dim Datei As String = String.Join(" ", args) ' die ganze Befehlszeile ist der Dateiname, wie beim Windows-Editor
        Dim Fenster As New Form With {.Text = Path.GetFileName(Datei) & " - Editor", .Size = New Size(700, 500)}
        Dim Text As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
        If File.Exists(Datei) Then Text.Text = File.ReadAllText(Datei)
        Fenster.Controls.Add(Text)
        Application.Run(Fenster)
    End Sub

End Module
