<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFingerSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents pLeftHand As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents pbLL As System.Windows.Forms.PictureBox
    Friend WithEvents pbLR As System.Windows.Forms.PictureBox
    Friend WithEvents pbLM As System.Windows.Forms.PictureBox
    Friend WithEvents pbLI As System.Windows.Forms.PictureBox
    Friend WithEvents pbLT As System.Windows.Forms.PictureBox
    Friend WithEvents pbLH As System.Windows.Forms.PictureBox
    Friend WithEvents pRightHand As System.Windows.Forms.Panel
    Friend WithEvents pbRL As System.Windows.Forms.PictureBox
    Friend WithEvents pbRR As System.Windows.Forms.PictureBox
    Friend WithEvents pbRM As System.Windows.Forms.PictureBox
    Friend WithEvents pbRI As System.Windows.Forms.PictureBox
    Friend WithEvents pbRT As System.Windows.Forms.PictureBox
    Friend WithEvents pbRH As System.Windows.Forms.PictureBox
    Friend WithEvents btnLeftHand As System.Windows.Forms.Button
    Friend WithEvents btnRightHand As System.Windows.Forms.Button
    Friend WithEvents lblRight As System.Windows.Forms.Label
    Friend WithEvents lblLeft As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuOK = New System.Windows.Forms.MenuItem
        Me.btnOK = New System.Windows.Forms.Button
        Me.pLeftHand = New System.Windows.Forms.Panel
        Me.lblLeft = New System.Windows.Forms.Label
        Me.pbLH = New System.Windows.Forms.PictureBox
        Me.pbLL = New System.Windows.Forms.PictureBox
        Me.pbLR = New System.Windows.Forms.PictureBox
        Me.pbLM = New System.Windows.Forms.PictureBox
        Me.pbLI = New System.Windows.Forms.PictureBox
        Me.pbLT = New System.Windows.Forms.PictureBox
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.pRightHand = New System.Windows.Forms.Panel
        Me.lblRight = New System.Windows.Forms.Label
        Me.pbRL = New System.Windows.Forms.PictureBox
        Me.pbRR = New System.Windows.Forms.PictureBox
        Me.pbRM = New System.Windows.Forms.PictureBox
        Me.pbRI = New System.Windows.Forms.PictureBox
        Me.pbRT = New System.Windows.Forms.PictureBox
        Me.pbRH = New System.Windows.Forms.PictureBox
        Me.btnLeftHand = New System.Windows.Forms.Button
        Me.btnRightHand = New System.Windows.Forms.Button
        Me.pLeftHand.SuspendLayout()
        Me.pRightHand.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuOK)
        '
        'mnuOK
        '
        Me.mnuOK.Text = "OK"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(0, 235)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(237, 30)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'pLeftHand
        '
        Me.pLeftHand.BackColor = System.Drawing.Color.White
        Me.pLeftHand.Controls.Add(Me.lblLeft)
        Me.pLeftHand.Controls.Add(Me.pbLH)
        Me.pLeftHand.Controls.Add(Me.pbLL)
        Me.pLeftHand.Controls.Add(Me.pbLR)
        Me.pLeftHand.Controls.Add(Me.pbLM)
        Me.pLeftHand.Controls.Add(Me.pbLI)
        Me.pLeftHand.Controls.Add(Me.pbLT)
        Me.pLeftHand.Location = New System.Drawing.Point(0, 37)
        Me.pLeftHand.Name = "pLeftHand"
        Me.pLeftHand.Size = New System.Drawing.Size(157, 193)
        Me.pLeftHand.Visible = False
        '
        'lblLeft
        '
        Me.lblLeft.BackColor = System.Drawing.Color.DarkGray
        Me.lblLeft.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblLeft.Location = New System.Drawing.Point(9, 134)
        Me.lblLeft.Name = "lblLeft"
        Me.lblLeft.Size = New System.Drawing.Size(108, 24)
        Me.lblLeft.Text = "Left"
        Me.lblLeft.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pbLH
        '
        Me.pbLH.BackColor = System.Drawing.Color.DarkGray
        Me.pbLH.Location = New System.Drawing.Point(7, 111)
        Me.pbLH.Name = "pbLH"
        Me.pbLH.Size = New System.Drawing.Size(112, 75)
        '
        'pbLL
        '
        Me.pbLL.BackColor = System.Drawing.Color.DarkGray
        Me.pbLL.Location = New System.Drawing.Point(7, 39)
        Me.pbLL.Name = "pbLL"
        Me.pbLL.Size = New System.Drawing.Size(25, 67)
        '
        'pbLR
        '
        Me.pbLR.BackColor = System.Drawing.Color.DarkGray
        Me.pbLR.Location = New System.Drawing.Point(36, 21)
        Me.pbLR.Name = "pbLR"
        Me.pbLR.Size = New System.Drawing.Size(25, 85)
        '
        'pbLM
        '
        Me.pbLM.BackColor = System.Drawing.Color.DarkGray
        Me.pbLM.Location = New System.Drawing.Point(65, 6)
        Me.pbLM.Name = "pbLM"
        Me.pbLM.Size = New System.Drawing.Size(25, 100)
        '
        'pbLI
        '
        Me.pbLI.BackColor = System.Drawing.Color.DarkGray
        Me.pbLI.Location = New System.Drawing.Point(94, 19)
        Me.pbLI.Name = "pbLI"
        Me.pbLI.Size = New System.Drawing.Size(25, 87)
        '
        'pbLT
        '
        Me.pbLT.BackColor = System.Drawing.Color.DarkGray
        Me.pbLT.Location = New System.Drawing.Point(124, 78)
        Me.pbLT.Name = "pbLT"
        Me.pbLT.Size = New System.Drawing.Size(28, 70)
        '
        'pRightHand
        '
        Me.pRightHand.BackColor = System.Drawing.Color.White
        Me.pRightHand.Controls.Add(Me.lblRight)
        Me.pRightHand.Controls.Add(Me.pbRL)
        Me.pRightHand.Controls.Add(Me.pbRR)
        Me.pRightHand.Controls.Add(Me.pbRM)
        Me.pRightHand.Controls.Add(Me.pbRI)
        Me.pRightHand.Controls.Add(Me.pbRT)
        Me.pRightHand.Controls.Add(Me.pbRH)
        Me.pRightHand.Location = New System.Drawing.Point(80, 37)
        Me.pRightHand.Name = "pRightHand"
        Me.pRightHand.Size = New System.Drawing.Size(157, 193)
        Me.pRightHand.Visible = False
        '
        'lblRight
        '
        Me.lblRight.BackColor = System.Drawing.Color.DarkGray
        Me.lblRight.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblRight.Location = New System.Drawing.Point(42, 134)
        Me.lblRight.Name = "lblRight"
        Me.lblRight.Size = New System.Drawing.Size(108, 24)
        Me.lblRight.Text = "Right"
        Me.lblRight.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pbRL
        '
        Me.pbRL.BackColor = System.Drawing.Color.DarkGray
        Me.pbRL.Location = New System.Drawing.Point(127, 39)
        Me.pbRL.Name = "pbRL"
        Me.pbRL.Size = New System.Drawing.Size(25, 67)
        '
        'pbRR
        '
        Me.pbRR.BackColor = System.Drawing.Color.DarkGray
        Me.pbRR.Location = New System.Drawing.Point(98, 21)
        Me.pbRR.Name = "pbRR"
        Me.pbRR.Size = New System.Drawing.Size(25, 85)
        '
        'pbRM
        '
        Me.pbRM.BackColor = System.Drawing.Color.DarkGray
        Me.pbRM.Location = New System.Drawing.Point(69, 6)
        Me.pbRM.Name = "pbRM"
        Me.pbRM.Size = New System.Drawing.Size(25, 100)
        '
        'pbRI
        '
        Me.pbRI.BackColor = System.Drawing.Color.DarkGray
        Me.pbRI.Location = New System.Drawing.Point(40, 19)
        Me.pbRI.Name = "pbRI"
        Me.pbRI.Size = New System.Drawing.Size(25, 87)
        '
        'pbRT
        '
        Me.pbRT.BackColor = System.Drawing.Color.DarkGray
        Me.pbRT.Location = New System.Drawing.Point(7, 78)
        Me.pbRT.Name = "pbRT"
        Me.pbRT.Size = New System.Drawing.Size(28, 70)
        '
        'pbRH
        '
        Me.pbRH.BackColor = System.Drawing.Color.DarkGray
        Me.pbRH.Location = New System.Drawing.Point(40, 112)
        Me.pbRH.Name = "pbRH"
        Me.pbRH.Size = New System.Drawing.Size(112, 75)
        '
        'btnLeftHand
        '
        Me.btnLeftHand.Location = New System.Drawing.Point(0, 3)
        Me.btnLeftHand.Name = "btnLeftHand"
        Me.btnLeftHand.Size = New System.Drawing.Size(115, 30)
        Me.btnLeftHand.TabIndex = 2
        Me.btnLeftHand.Text = "Left Hand"
        '
        'btnRightHand
        '
        Me.btnRightHand.Location = New System.Drawing.Point(122, 3)
        Me.btnRightHand.Name = "btnRightHand"
        Me.btnRightHand.Size = New System.Drawing.Size(115, 30)
        Me.btnRightHand.TabIndex = 3
        Me.btnRightHand.Text = "Right Hand"
        '
        'frmFingerSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.pLeftHand)
        Me.Controls.Add(Me.pRightHand)
        Me.Controls.Add(Me.btnRightHand)
        Me.Controls.Add(Me.btnLeftHand)
        Me.Controls.Add(Me.btnOK)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmFingerSelect"
        Me.Text = "Select Finger"
        Me.pLeftHand.ResumeLayout(False)
        Me.pRightHand.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
