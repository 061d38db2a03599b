Partial Public Class frmFingerVerifyResponse
    Inherits System.Windows.Forms.Form
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents pbImage As System.Windows.Forms.PictureBox
    Friend WithEvents lblMatch As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents TimerBlink As System.Windows.Forms.Timer

    Protected Overloads Overrides Sub Dispose(
            ByVal Disposing As Boolean)
        MyBase.Dispose(Disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.pbImage = New System.Windows.Forms.PictureBox
        Me.lblMatch = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.TimerBlink = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "File"
        '
        'pbImage
        '
        Me.pbImage.Location = New System.Drawing.Point(8, 8)
        Me.pbImage.Name = "pbImage"
        Me.pbImage.Size = New System.Drawing.Size(216, 176)
        Me.pbImage.Visible = False
        '
        'lblMatch
        '
        Me.lblMatch.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Bold)
        Me.lblMatch.ForeColor = System.Drawing.Color.Green
        Me.lblMatch.Location = New System.Drawing.Point(8, 187)
        Me.lblMatch.Name = "lblMatch"
        Me.lblMatch.Size = New System.Drawing.Size(224, 40)
        Me.lblMatch.Text = "Prints Match"
        Me.lblMatch.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblMatch.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(8, 233)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(216, 36)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'TimerBlink
        '
        Me.TimerBlink.Interval = 350
        '
        'frmFingerVerifyResponse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMatch)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pbImage)
        Me.Menu = Me.mnuMain
        Me.Name = "frmFingerVerifyResponse"
        Me.Text = "Search Response"
        Me.ResumeLayout(False)

    End Sub

End Class
