Partial Class fmDownload
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmDownload))
        Me.StBar = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ProgressBar3 = New System.Windows.Forms.ProgressBar()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmdEsci = New System.Windows.Forms.Button()
        Me.cmdScaricaFile = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.ComboProfili = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbComponenti = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.StBar.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StBar
        '
        Me.StBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel})
        Me.StBar.Location = New System.Drawing.Point(0, 391)
        Me.StBar.Name = "StBar"
        Me.StBar.Size = New System.Drawing.Size(533, 22)
        Me.StBar.TabIndex = 47
        Me.StBar.Text = "Pronto"
        '
        'ToolStripStatusLabel
        '
        Me.ToolStripStatusLabel.Name = "ToolStripStatusLabel"
        Me.ToolStripStatusLabel.Size = New System.Drawing.Size(43, 17)
        Me.ToolStripStatusLabel.Text = "Pronto"
        Me.ToolStripStatusLabel.ToolTipText = "StatusBar"
        '
        'ProgressBar3
        '
        Me.ProgressBar3.Location = New System.Drawing.Point(10, 307)
        Me.ProgressBar3.Name = "ProgressBar3"
        Me.ProgressBar3.Size = New System.Drawing.Size(516, 15)
        Me.ProgressBar3.TabIndex = 56
        '
        'Label24
        '
        Me.Label24.AllowDrop = True
        Me.Label24.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label24.Location = New System.Drawing.Point(413, 373)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(110, 14)
        Me.Label24.TabIndex = 57
        Me.Label24.Text = "Rel..........................."
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdEsci
        '
        Me.cmdEsci.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEsci.Location = New System.Drawing.Point(302, 344)
        Me.cmdEsci.Name = "cmdEsci"
        Me.cmdEsci.Size = New System.Drawing.Size(153, 26)
        Me.cmdEsci.TabIndex = 2
        Me.cmdEsci.Text = "&Esci"
        Me.cmdEsci.UseVisualStyleBackColor = True
        '
        'cmdScaricaFile
        '
        Me.cmdScaricaFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdScaricaFile.Location = New System.Drawing.Point(77, 344)
        Me.cmdScaricaFile.Name = "cmdScaricaFile"
        Me.cmdScaricaFile.Size = New System.Drawing.Size(153, 26)
        Me.cmdScaricaFile.TabIndex = 1
        Me.cmdScaricaFile.Text = "&Avvia Download"
        Me.cmdScaricaFile.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AllowDrop = True
        Me.Label22.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label22.Location = New System.Drawing.Point(9, 287)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(206, 15)
        Me.Label22.TabIndex = 60
        Me.Label22.Text = "Caricamento componenti sul Server"
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.ComboProfili)
        Me.Frame1.Controls.Add(Me.Label6)
        Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Frame1.Location = New System.Drawing.Point(12, 232)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(516, 59)
        Me.Frame1.TabIndex = 6
        Me.Frame1.TabStop = False
        Me.Frame1.Text = " Tipo di installazione\profilo "
        '
        'ComboProfili
        '
        Me.ComboProfili.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboProfili.FormattingEnabled = True
        Me.ComboProfili.Location = New System.Drawing.Point(105, 29)
        Me.ComboProfili.Name = "ComboProfili"
        Me.ComboProfili.Size = New System.Drawing.Size(406, 22)
        Me.ComboProfili.TabIndex = 71
        '
        'Label6
        '
        Me.Label6.AllowDrop = True
        Me.Label6.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label6.Location = New System.Drawing.Point(4, 30)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(103, 16)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "Profilo Business: "
        '
        'Label2
        '
        Me.Label2.AllowDrop = True
        Me.Label2.Font = New System.Drawing.Font("Arial Narrow", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label2.Location = New System.Drawing.Point(136, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(203, 36)
        Me.Label2.TabIndex = 63
        Me.Label2.Text = "FenleLix"
        '
        'Label3
        '
        Me.Label3.AllowDrop = True
        Me.Label3.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label3.Location = New System.Drawing.Point(136, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(201, 60)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "Utilità download ed installazione aggiornamenti Gestionale DORLEZO."
        '
        'Label4
        '
        Me.Label4.AllowDrop = True
        Me.Label4.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label4.Location = New System.Drawing.Point(7, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(519, 78)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = resources.GetString("Label4.Text")
        '
        'Label5
        '
        Me.Label5.AllowDrop = True
        Me.Label5.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label5.Location = New System.Drawing.Point(7, 181)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(514, 53)
        Me.Label5.TabIndex = 68
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'Label1
        '
        Me.Label1.AllowDrop = True
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label1.Location = New System.Drawing.Point(6, 326)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 16)
        Me.Label1.TabIndex = 69
        Me.Label1.Text = "Nome del file: "
        '
        'lbComponenti
        '
        Me.lbComponenti.AllowDrop = True
        Me.lbComponenti.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbComponenti.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lbComponenti.Location = New System.Drawing.Point(89, 325)
        Me.lbComponenti.Name = "lbComponenti"
        Me.lbComponenti.Size = New System.Drawing.Size(435, 18)
        Me.lbComponenti.TabIndex = 70
        Me.lbComponenti.Text = "."
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(408, 5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(115, 96)
        Me.PictureBox2.TabIndex = 65
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(11, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(122, 82)
        Me.PictureBox1.TabIndex = 64
        Me.PictureBox1.TabStop = False
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog"
        '
        'fmDownload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(235, 235, 235)
        Me.ClientSize = New System.Drawing.Size(533, 413)
        Me.Controls.Add(Me.lbComponenti)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.cmdScaricaFile)
        Me.Controls.Add(Me.cmdEsci)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.ProgressBar3)
        Me.Controls.Add(Me.StBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fmDownload"
        Me.Text = "Aggiornamento guidato Gestionale DORLEZO (FenleLix)"
        Me.StBar.ResumeLayout(False)
        Me.StBar.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StBar As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProgressBar3 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents cmdEsci As System.Windows.Forms.Button
    Friend WithEvents cmdScaricaFile As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbComponenti As System.Windows.Forms.Label
    Friend WithEvents ComboProfili As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

    Private Enum OffuscAction As Integer
        ActionOffusc = 1
        ActionDeoffusc = 2
    End Enum
End Class
