' A setup window lets the user pick a Handwerk directory and then run one of three actions
' (install, uninstall, or uninstall old backup) on a BackgroundWorker. All three action buttons
' follow the same path: copy the directory into cEinst, disable every button, set cEinst.Aktion,
' and start the worker. DoWork runs the matching routine and records the outcome in
' cEinst.bSuccess and ErrorText. RunWorkerCompleted reports that outcome and ends the program.
' Meanwhile a timer copies cEinst.Status into a label, and a separate button tests write access to
' the UNC data path.
Imports System.ComponentModel
Imports System.IO


Public Class frmSetup

    ''' <summary>
    ''' Ending the application here means closing the window by any route also ends the process.
    ''' </summary>
    Private Sub frmSetup_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Application.Exit()
    End Sub

    Private Sub frmSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        Try

            ' The directory label is filled from cEinst.HandwerkDir only after GetCommandLines has
            ' run.
            cEinst.GetCommandLines()

            lblHandwerkDir.Text = cEinst.HandwerkDir

            lblStatus.Text = ""

            ' The worker thread cannot update controls directly, so the UI thread polls
            ' cEinst.Status every 10 ms through Timer1_Tick.
            Timer1.Interval = 10
            Timer1.Enabled = True
            Timer1.Start()


        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click


        Try

            ' DoWork reads only cEinst, so the directory shown in the label must be copied there
            ' before the worker starts.
            cEinst.HandwerkDir = lblHandwerkDir.Text


            ' Every button is disabled while the worker runs. This blocks a second RunWorkerAsync
            ' call, which BackgroundWorker rejects with InvalidOperationException while busy, and
            ' it also blocks cancelling midway.
            ProgressBar1.Visible = True
            btnInstall.Enabled = False
            btnUnInstall.Enabled = False
            btnAbbrechen.Enabled = False
            btnOfdHandwerk.Enabled = False
            btnCheckUNC.Enabled = False
            btnUnInstallOldBackup.Enabled = False

            ' This string must match a literal compared in DoWork and RunWorkerCompleted exactly;
            ' otherwise no action runs and the message shows an empty action name.
            cEinst.Aktion = "Install"

            BackgroundWorker1.RunWorkerAsync()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnUnInstall_Click(sender As Object, e As EventArgs) Handles btnUnInstall.Click


        Try

            cEinst.HandwerkDir = lblHandwerkDir.Text

            ProgressBar1.Visible = True
            btnInstall.Enabled = False
            btnUnInstall.Enabled = False
            btnAbbrechen.Enabled = False
            btnOfdHandwerk.Enabled = False
            btnCheckUNC.Enabled = False
            btnUnInstallOldBackup.Enabled = False

            cEinst.Aktion = "UnInstall"

            BackgroundWorker1.RunWorkerAsync()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnUnInstallOldBackup_Click(sender As Object, e As EventArgs) Handles btnUnInstallOldBackup.Click


        cEinst.HandwerkDir = lblHandwerkDir.Text

        ProgressBar1.Visible = True
        btnInstall.Enabled = False
        btnUnInstall.Enabled = False
        btnAbbrechen.Enabled = False
        btnOfdHandwerk.Enabled = False
        btnCheckUNC.Enabled = False
        btnUnInstallOldBackup.Enabled = False

        ' Same flow as the install and uninstall buttons, with the third action string.
        cEinst.Aktion = "UnInstallOldBackup"

        BackgroundWorker1.RunWorkerAsync()

    End Sub

    Private Sub btnAbbrechen_Click(sender As Object, e As EventArgs) Handles btnAbbrechen.Click
        Try

            Application.Exit()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOfdHandwerk_Click(sender As Object, e As EventArgs) Handles btnOfdHandwerk.Click

        ' A chosen folder is kept only if it is non-empty, exists and contains hw2000.ini.
        ' Otherwise the label is cleared, so a later action would pass an empty HandwerkDir.
        If fbdHandwerk.ShowDialog() = DialogResult.OK Then


            lblHandwerkDir.Text = fbdHandwerk.SelectedPath


            If lblHandwerkDir.Text = "" Then

                MessageBox.Show("Das Handwerk-Verzeichnis ist nicht korrekt", "Setup", MessageBoxButtons.OK)

                lblHandwerkDir.Text = ""
                Exit Sub

            End If



            Dim di As New IO.DirectoryInfo(lblHandwerkDir.Text)
            If di.Exists = False Then

                MessageBox.Show("Das Handwerk-Verzeichnis ist nicht korrekt", "Setup", MessageBoxButtons.OK)
                lblHandwerkDir.Text = ""

                Exit Sub

            End If

            Dim myIniFile As New System.IO.FileInfo(System.IO.Path.Combine(lblHandwerkDir.Text, "hw2000.ini"))
            If myIniFile.Exists = False Then

                MessageBox.Show("Das Handwerk-Verzeichnis ist nicht korrekt", "Setup", MessageBoxButtons.OK)
                lblHandwerkDir.Text = ""
            End If

        End If


    End Sub

    ''' <summary>
    ''' Runs off the UI thread. The result reaches the user only through bSuccess and ErrorText, so an
    ''' exception that escapes an action is put there.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Try

            ' Selects the routine by cEinst.Aktion; an unknown value runs nothing.
            If cEinst.Aktion = "UnInstall" Then
                unInstall()
            ElseIf cEinst.Aktion = "Install" Then
                install()
            ElseIf cEinst.Aktion = "UnInstallOldBackup" Then
                unInstallOldBackup()

            End If

        Catch ex As Exception
            ' The exception is stored rather than rethrown, so RunWorkerCompleted reports it the
            ' same way as a failure the routine records itself.
            cEinst.bSuccess = False
            cEinst.ErrorText = ex.Message

        End Try

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        Try

            ProgressBar1.Visible = False

            ' Stays empty if Aktion matches none of the three known actions.
            Dim sAktion As String = ""

            If cEinst.Aktion = "UnInstall" Then
                sAktion = "Deinstallation"
            ElseIf cEinst.Aktion = "Install" Then
                sAktion = "Installation"
            ElseIf cEinst.Aktion = "UnInstallOldBackup" Then
                sAktion = "Alte Backup deinstallieren"
            End If

            ' Both branches exit the application, so each run of the form performs at most one
            ' action.
            If cEinst.bSuccess Then
                MessageBox.Show("Die " & sAktion & " ist erfolgreich abgeschlossen!", "Setup", MessageBoxButtons.OK)
                Application.Exit()
            Else
                MessageBox.Show("Bei der " & sAktion & " sind folgende Fehler aufgetreten: " & cEinst.ErrorText, "Setup", MessageBoxButtons.OK)

                Application.Exit()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' Runs on the UI thread; a failure is logged instead of shown so the 10 ms tick does
            ' not open repeated dialogs.
            lblStatus.Text = cEinst.Status
        Catch ex As Exception
            WriteErrorLog(ex.Message & "_" & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnCheckUNC_Click(sender As Object, e As EventArgs) Handles btnCheckUNC.Click

        Dim bSuccess As Boolean = False

        ' HandwerkDir is assigned before GetIniValues so the UNC settings come from the directory
        ' currently shown.
        cEinst.HandwerkDir = lblHandwerkDir.Text
        cEinst.GetIniValues()
        cEinst.Status = ""


        Try
            ' The share connection is opened with the stored credentials. The Using block releases
            ' it even when the write or delete throws.
            Using NetworkShareAccesser.Access(cEinst.UNC_ComputerName, cEinst.UNC_Domain, cEinst.UNC_User, cEinst.UNC_PW)

                ' The test counts as passed only if a file can be created (opened in append mode)
                ' and then deleted in the data path.
                Using TestLog As New System.IO.StreamWriter(IO.Path.Combine(cEinst.UNC_DatenPfad, "AndroidService_Test.txt"), True)
                    TestLog.WriteLine("Test Setup")
                End Using

                IO.File.Delete(IO.Path.Combine(cEinst.UNC_DatenPfad, "AndroidService_Test.txt"))


                bSuccess = True
            End Using

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
            bSuccess = False
        End Try

        If bSuccess Then
            MessageBox.Show("UNC Einstellungen erfolgreich getestet")
        Else
            MessageBox.Show("UNC Einstellungen sind nicht korrekt")
        End If

    End Sub
End Class
