<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_DownloadMassPos
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_DownloadMassPos))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbl_Welcome = New System.Windows.Forms.Label()
        Me.PictBox = New System.Windows.Forms.PictureBox()
        Me.lbl_Update = New System.Windows.Forms.Label()
        Me.Prog_Trans = New System.Windows.Forms.ProgressBar()
        Me.Timer_Update = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorkDownload = New System.ComponentModel.BackgroundWorker()
        Me.lbl_Time = New System.Windows.Forms.Label()
        CType(Me.PictBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(37, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(711, 20)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Will install : Winrar , Crystal Report for Reports, SQL for database, MASS POS , " &
    "Anydesk for support"
        '
        'lbl_Welcome
        '
        Me.lbl_Welcome.AutoSize = True
        Me.lbl_Welcome.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Welcome.Location = New System.Drawing.Point(11, 10)
        Me.lbl_Welcome.Name = "lbl_Welcome"
        Me.lbl_Welcome.Size = New System.Drawing.Size(888, 20)
        Me.lbl_Welcome.TabIndex = 22
        Me.lbl_Welcome.Text = "Welcome to MASS POS ..  Auto install will Help you to setup all required Program" &
    "s .. Please enter Next to install each program"
        '
        'PictBox
        '
        Me.PictBox.BackgroundImage = CType(resources.GetObject("PictBox.BackgroundImage"), System.Drawing.Image)
        Me.PictBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictBox.Location = New System.Drawing.Point(12, 99)
        Me.PictBox.Name = "PictBox"
        Me.PictBox.Size = New System.Drawing.Size(58, 58)
        Me.PictBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictBox.TabIndex = 21
        Me.PictBox.TabStop = False
        '
        'lbl_Update
        '
        Me.lbl_Update.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Update.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lbl_Update.Location = New System.Drawing.Point(19, 160)
        Me.lbl_Update.Name = "lbl_Update"
        Me.lbl_Update.Size = New System.Drawing.Size(890, 32)
        Me.lbl_Update.TabIndex = 20
        Me.lbl_Update.Text = "Data Sends Successfully"
        Me.lbl_Update.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lbl_Update.Visible = False
        '
        'Prog_Trans
        '
        Me.Prog_Trans.Location = New System.Drawing.Point(76, 134)
        Me.Prog_Trans.Name = "Prog_Trans"
        Me.Prog_Trans.Size = New System.Drawing.Size(823, 23)
        Me.Prog_Trans.Step = 20
        Me.Prog_Trans.TabIndex = 19
        Me.Prog_Trans.Value = 1
        '
        'lbl_Time
        '
        Me.lbl_Time.AutoSize = True
        Me.lbl_Time.Location = New System.Drawing.Point(38, 170)
        Me.lbl_Time.Name = "lbl_Time"
        Me.lbl_Time.Size = New System.Drawing.Size(39, 13)
        Me.lbl_Time.TabIndex = 24
        Me.lbl_Time.Text = "Label2"
        Me.lbl_Time.Visible = False
        '
        'Frm_DownloadMassPos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(921, 203)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_Time)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbl_Welcome)
        Me.Controls.Add(Me.PictBox)
        Me.Controls.Add(Me.lbl_Update)
        Me.Controls.Add(Me.Prog_Trans)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Frm_DownloadMassPos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MASS POS ... for any help please contact us whats app +1 (555) 010-0199"
        CType(Me.PictBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents lbl_Welcome As Label
    Friend WithEvents PictBox As PictureBox
    Friend WithEvents lbl_Update As Label
    Friend WithEvents Prog_Trans As ProgressBar
    Friend WithEvents Timer_Update As Timer
    Friend WithEvents BackgroundWorkDownload As System.ComponentModel.BackgroundWorker
    Friend WithEvents lbl_Time As Label
End Class
