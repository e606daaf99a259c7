<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBoxIcon = New System.Windows.Forms.PictureBox()
        Me.LabelVerzeichnis = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.FolderBrowserDialogInstallationDirectory = New System.Windows.Forms.FolderBrowserDialog()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.LabelCurrentVersion = New System.Windows.Forms.Label()
        Me.BackgroundWorkerXMLFiles = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorkerProgramFiles = New System.ComponentModel.BackgroundWorker()
        Me.LabelNewestVersion = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        CType(Me.PictureBoxIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(224, 12)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(154, 32)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Button"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'PictureBoxIcon
        '
        Me.PictureBoxIcon.Location = New System.Drawing.Point(12, 12)
        Me.PictureBoxIcon.Name = "PictureBoxIcon"
        Me.PictureBoxIcon.Size = New System.Drawing.Size(32, 32)
        Me.PictureBoxIcon.TabIndex = 1
        Me.PictureBoxIcon.TabStop = False
        '
        'LabelVerzeichnis
        '
        Me.LabelVerzeichnis.AutoSize = True
        Me.LabelVerzeichnis.Location = New System.Drawing.Point(32, 86)
        Me.LabelVerzeichnis.Name = "LabelVerzeichnis"
        Me.LabelVerzeichnis.Size = New System.Drawing.Size(64, 13)
        Me.LabelVerzeichnis.TabIndex = 2
        Me.LabelVerzeichnis.Text = "Verzeichnis:"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(224, 50)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(154, 23)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Verzeichnis ändern"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(50, 4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(148, 17)
        Me.CheckBox1.TabIndex = 4
        Me.CheckBox1.Text = "Startmenüeintrag erstellen"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Checked = True
        Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox2.Location = New System.Drawing.Point(50, 27)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(168, 17)
        Me.CheckBox2.TabIndex = 5
        Me.CheckBox2.Text = "Desktopverknüpfung erstellen"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Timer2
        '
        Me.Timer2.Interval = 5000
        '
        'LabelCurrentVersion
        '
        Me.LabelCurrentVersion.AutoSize = True
        Me.LabelCurrentVersion.Location = New System.Drawing.Point(14, 60)
        Me.LabelCurrentVersion.Name = "LabelCurrentVersion"
        Me.LabelCurrentVersion.Size = New System.Drawing.Size(82, 13)
        Me.LabelCurrentVersion.TabIndex = 6
        Me.LabelCurrentVersion.Text = "Current Version:"
        '
        'BackgroundWorkerXMLFiles
        '
        Me.BackgroundWorkerXMLFiles.WorkerReportsProgress = True
        '
        'BackgroundWorkerProgramFiles
        '
        Me.BackgroundWorkerProgramFiles.WorkerReportsProgress = True
        '
        'LabelNewestVersion
        '
        Me.LabelNewestVersion.AutoSize = True
        Me.LabelNewestVersion.Location = New System.Drawing.Point(12, 73)
        Me.LabelNewestVersion.Name = "LabelNewestVersion"
        Me.LabelNewestVersion.Size = New System.Drawing.Size(84, 13)
        Me.LabelNewestVersion.TabIndex = 7
        Me.LabelNewestVersion.Text = "Newest Version:"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 118)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(366, 23)
        Me.ProgressBar1.TabIndex = 8
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 153)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.LabelNewestVersion)
        Me.Controls.Add(Me.LabelCurrentVersion)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.LabelVerzeichnis)
        Me.Controls.Add(Me.PictureBoxIcon)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "T3CP Installer"
        CType(Me.PictureBoxIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents PictureBoxIcon As System.Windows.Forms.PictureBox
    Friend WithEvents LabelVerzeichnis As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialogInstallationDirectory As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents LabelCurrentVersion As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorkerXMLFiles As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorkerProgramFiles As System.ComponentModel.BackgroundWorker
    Friend WithEvents LabelNewestVersion As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

End Class
