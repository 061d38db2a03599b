Partial Class frmImage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents pbImage As System.Windows.Forms.PictureBox
    Friend WithEvents lblImagesCount As System.Windows.Forms.Label
    Friend WithEvents lblObjectCategory As System.Windows.Forms.Label
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents chkFullSize As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.pbImage = New System.Windows.Forms.PictureBox
        Me.lblImagesCount = New System.Windows.Forms.Label
        Me.lblObjectCategory = New System.Windows.Forms.Label
        Me.btnPrevious = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.chkFullSize = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(176, 240)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(112, 240)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(56, 24)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "Delete"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(48, 240)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(56, 24)
        Me.btnAdd.TabIndex = 3
        Me.btnAdd.Text = "Add"
        '
        'pbImage
        '
        Me.pbImage.Location = New System.Drawing.Point(5, 5)
        Me.pbImage.Name = "pbImage"
        Me.pbImage.Size = New System.Drawing.Size(227, 179)
        '
        'lblImagesCount
        '
        Me.lblImagesCount.Location = New System.Drawing.Point(32, 216)
        Me.lblImagesCount.Name = "lblImagesCount"
        Me.lblImagesCount.Size = New System.Drawing.Size(180, 16)
        Me.lblImagesCount.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblObjectCategory
        '
        Me.lblObjectCategory.Location = New System.Drawing.Point(32, 192)
        Me.lblObjectCategory.Name = "lblObjectCategory"
        Me.lblObjectCategory.Size = New System.Drawing.Size(180, 16)
        Me.lblObjectCategory.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnPrevious
        '
        Me.btnPrevious.Location = New System.Drawing.Point(8, 216)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(20, 20)
        Me.btnPrevious.TabIndex = 1
        Me.btnPrevious.Text = "<"
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(208, 216)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(20, 20)
        Me.btnNext.TabIndex = 0
        Me.btnNext.Text = ">"
        '
        'chkFullSize
        '
        Me.chkFullSize.Location = New System.Drawing.Point(8, 240)
        Me.chkFullSize.Name = "chkFullSize"
        Me.chkFullSize.Size = New System.Drawing.Size(40, 24)
        Me.chkFullSize.TabIndex = 2
        Me.chkFullSize.Text = "Full"
        '
        'frmImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnPrevious)
        Me.Controls.Add(Me.chkFullSize)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblObjectCategory)
        Me.Controls.Add(Me.lblImagesCount)
        Me.Controls.Add(Me.pbImage)
        Me.Menu = Me.mnuMain
        Me.Name = "frmImage"
        Me.Text = "Image"
        Me.ResumeLayout(False)

    End Sub

End Class
