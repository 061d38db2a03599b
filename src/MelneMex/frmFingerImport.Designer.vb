Partial Public Class frmFingerImport
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cboFinger As System.Windows.Forms.ComboBox
    Friend WithEvents lblFingerPrompt As System.Windows.Forms.Label
    Friend WithEvents btnAction As System.Windows.Forms.Button
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents btnCalibrate As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cboFinger = New System.Windows.Forms.ComboBox()
        Me.lblFingerPrompt = New System.Windows.Forms.Label()
        Me.btnAction = New System.Windows.Forms.Button()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.btnCalibrate = New System.Windows.Forms.Button()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 80)
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 240)
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.Text = "Cancel"
        '
        'cboFinger
        '
        Me.cboFinger.Location = New System.Drawing.Point(80, 240)
        Me.cboFinger.Size = New System.Drawing.Size(152, 22)
        '
        'lblFingerPrompt
        '
        Me.lblFingerPrompt.Location = New System.Drawing.Point(80, 224)
        Me.lblFingerPrompt.Size = New System.Drawing.Size(96, 16)
        Me.lblFingerPrompt.Text = "Finger:"
        '
        'btnAction
        '
        Me.btnAction.Location = New System.Drawing.Point(8, 0)
        Me.btnAction.Size = New System.Drawing.Size(64, 24)
        Me.btnAction.Text = "Capture"
        '
        'btnCalibrate
        '
        Me.btnCalibrate.Location = New System.Drawing.Point(8, 160)
        Me.btnCalibrate.Size = New System.Drawing.Size(64, 24)
        Me.btnCalibrate.Text = "Calibrate"
        '
        'frmFingerImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboFinger)
        Me.Controls.Add(Me.btnCalibrate)
        Me.Controls.Add(Me.btnAction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblFingerPrompt)
        Me.Menu = Me.mnuMain
        Me.Text = "DSVII Finger Import"

    End Sub

End Class
