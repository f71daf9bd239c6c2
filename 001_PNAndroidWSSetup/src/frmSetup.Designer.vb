<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOfdHandwerk = New System.Windows.Forms.Button()
        Me.lblHandwerkDir = New System.Windows.Forms.Label()
        Me.fbdHandwerk = New System.Windows.Forms.FolderBrowserDialog()
        Me.fbdTemp = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnCheckUNC = New System.Windows.Forms.Button()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.btnUnInstall = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnUnInstallOldBackup = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(197, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ZENDAVIO Handwerk-Verzeichnis:"
        '
        'btnOfdHandwerk
        '
        Me.btnOfdHandwerk.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOfdHandwerk.Location = New System.Drawing.Point(410, 157)
        Me.btnOfdHandwerk.Name = "btnOfdHandwerk"
        Me.btnOfdHandwerk.Size = New System.Drawing.Size(75, 25)
        Me.btnOfdHandwerk.TabIndex = 1
        Me.btnOfdHandwerk.Text = "..."
        Me.btnOfdHandwerk.UseVisualStyleBackColor = True
        '
        'lblHandwerkDir
        '
        Me.lblHandwerkDir.AutoSize = True
        Me.lblHandwerkDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHandwerkDir.Location = New System.Drawing.Point(12, 162)
        Me.lblHandwerkDir.Name = "lblHandwerkDir"
        Me.lblHandwerkDir.Size = New System.Drawing.Size(57, 20)
        Me.lblHandwerkDir.TabIndex = 2
        Me.lblHandwerkDir.Text = "Label2"
        '
        'btnInstall
        '
        Me.btnInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstall.Location = New System.Drawing.Point(277, 266)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(208, 33)
        Me.btnInstall.TabIndex = 6
        Me.btnInstall.Text = "Installieren"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(15, 205)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(470, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 7
        Me.ProgressBar1.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(12, 231)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(57, 20)
        Me.lblStatus.TabIndex = 8
        Me.lblStatus.Text = "Label2"
        '
        'btnCheckUNC
        '
        Me.btnCheckUNC.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckUNC.Location = New System.Drawing.Point(15, 266)
        Me.btnCheckUNC.Name = "btnCheckUNC"
        Me.btnCheckUNC.Size = New System.Drawing.Size(145, 33)
        Me.btnCheckUNC.TabIndex = 13
        Me.btnCheckUNC.Text = "Prüfe UNC Credentials"
        Me.btnCheckUNC.UseVisualStyleBackColor = True
        Me.btnCheckUNC.Visible = False
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbbrechen.Location = New System.Drawing.Point(277, 442)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(208, 33)
        Me.btnAbbrechen.TabIndex = 14
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'btnUnInstall
        '
        Me.btnUnInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUnInstall.Location = New System.Drawing.Point(277, 305)
        Me.btnUnInstall.Name = "btnUnInstall"
        Me.btnUnInstall.Size = New System.Drawing.Size(208, 36)
        Me.btnUnInstall.TabIndex = 15
        Me.btnUnInstall.Text = "Deinstallieren"
        Me.btnUnInstall.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label3.Location = New System.Drawing.Point(12, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(377, 20)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Bitte beachten Sie, das der Dienst nur auf einen PC "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label2.Location = New System.Drawing.Point(12, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(253, 20)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "im Netzwerk installiert werden darf."
        '
        'btnUnInstallOldBackup
        '
        Me.btnUnInstallOldBackup.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUnInstallOldBackup.Location = New System.Drawing.Point(277, 347)
        Me.btnUnInstallOldBackup.Name = "btnUnInstallOldBackup"
        Me.btnUnInstallOldBackup.Size = New System.Drawing.Size(208, 59)
        Me.btnUnInstallOldBackup.TabIndex = 19
        Me.btnUnInstallOldBackup.Text = "Alten Backup-Dienst deinstallieren"
        Me.btnUnInstallOldBackup.UseVisualStyleBackColor = True
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(509, 513)
        Me.Controls.Add(Me.btnUnInstallOldBackup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnUnInstall)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnCheckUNC)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.lblHandwerkDir)
        Me.Controls.Add(Me.btnOfdHandwerk)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZENDAVIO Android WS Dienst - Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOfdHandwerk As System.Windows.Forms.Button
    Friend WithEvents lblHandwerkDir As System.Windows.Forms.Label
    Friend WithEvents fbdHandwerk As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents fbdTemp As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnCheckUNC As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents btnUnInstall As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnUnInstallOldBackup As System.Windows.Forms.Button

End Class
