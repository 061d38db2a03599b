Partial Class frmFingerImport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TimerLive As System.Windows.Forms.Timer
    Friend WithEvents pbImage As System.Windows.Forms.PictureBox
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cboFinger As System.Windows.Forms.ComboBox
    Friend WithEvents lblFingerPrompt As System.Windows.Forms.Label
    Friend WithEvents btnAction As System.Windows.Forms.Button
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cboFinger = New System.Windows.Forms.ComboBox()
        Me.lblFingerPrompt = New System.Windows.Forms.Label()
        Me.btnAction = New System.Windows.Forms.Button()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.TimerLive = New System.Windows.Forms.Timer()
        Me.pbImage = New System.Windows.Forms.PictureBox()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 80)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 240)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'cboFinger
        '
        Me.cboFinger.Location = New System.Drawing.Point(80, 240)
        Me.cboFinger.Name = "cboFinger"
        Me.cboFinger.Size = New System.Drawing.Size(152, 22)
        Me.cboFinger.TabIndex = 0
        '
        'lblFingerPrompt
        '
        Me.lblFingerPrompt.Location = New System.Drawing.Point(80, 224)
        Me.lblFingerPrompt.Name = "lblFingerPrompt"
        Me.lblFingerPrompt.Size = New System.Drawing.Size(96, 16)
        Me.lblFingerPrompt.Text = "Finger:"
        '
        'btnAction
        '
        Me.btnAction.Location = New System.Drawing.Point(8, 0)
        Me.btnAction.Name = "btnAction"
        Me.btnAction.Size = New System.Drawing.Size(64, 24)
        Me.btnAction.TabIndex = 2
        Me.btnAction.Text = "Capture"
        '
        'pbImage
        '
        Me.pbImage.Location = New System.Drawing.Point(81, 3)
        Me.pbImage.Name = "pbImage"
        Me.pbImage.Size = New System.Drawing.Size(151, 221)
        Me.pbImage.Visible = False
        '
        'lblInstructions
        '
        Me.lblInstructions.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblInstructions.Location = New System.Drawing.Point(81, 80)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(153, 59)
        Me.lblInstructions.Text = "Place finger on reader."
        Me.lblInstructions.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInstructions.Visible = False
        '
        'frmFingerImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.pbImage)
        Me.Controls.Add(Me.cboFinger)
        Me.Controls.Add(Me.btnAction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblFingerPrompt)
        Me.Menu = Me.mnuMain
        Me.Name = "frmFingerImport"
        Me.Text = "DAP Finger Import"
        Me.ResumeLayout(False)

    End Sub

End Class
