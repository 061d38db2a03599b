<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImageImport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnAction = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuAction = New System.Windows.Forms.MenuItem
        Me.mnuCancel = New System.Windows.Forms.MenuItem
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.pbImage = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(0, 40)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'Timer1
        '
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(0, 72)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(56, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnAction
        '
        Me.btnAction.Location = New System.Drawing.Point(0, 8)
        Me.btnAction.Name = "btnAction"
        Me.btnAction.Size = New System.Drawing.Size(56, 24)
        Me.btnAction.TabIndex = 0
        Me.btnAction.Text = "Capture"
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.Add(Me.mnuAction)
        Me.mnuMain.MenuItems.Add(Me.mnuCancel)
        '
        'mnuAction
        '
        Me.mnuAction.Text = "Capture"
        '
        'mnuCancel
        '
        Me.mnuCancel.Text = "Cancel"
        '
        'pbImage
        '
        Me.pbImage.Location = New System.Drawing.Point(69, 15)
        Me.pbImage.Name = "pbImage"
        Me.pbImage.Size = New System.Drawing.Size(153, 243)
        '
        'frmImageImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbImage)
        Me.Controls.Add(Me.btnAction)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Menu = Me.mnuMain
        Me.Name = "frmImageImport"
        Me.Text = "Symbol Image Import"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuAction As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnAction As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents pbImage As System.Windows.Forms.PictureBox

End Class
