Partial Public Class frmDisplayStatus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents pBorder As System.Windows.Forms.Panel
    Friend WithEvents pContents As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDisplayStatus))
        Me.pBorder = New System.Windows.Forms.Panel
        Me.pContents = New System.Windows.Forms.Panel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.pBorder.SuspendLayout()
        Me.pContents.SuspendLayout()
        Me.SuspendLayout()
        '
        'pBorder
        '
        Me.pBorder.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.pBorder.Controls.Add(Me.pContents)
        Me.pBorder.Location = New System.Drawing.Point(0, 0)
        Me.pBorder.Name = "pBorder"
        Me.pBorder.Size = New System.Drawing.Size(150, 60)
        '
        'pContents
        '
        Me.pContents.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pContents.Controls.Add(Me.lblStatus)
        Me.pContents.Location = New System.Drawing.Point(2, 2)
        Me.pContents.Name = "pContents"
        Me.pContents.Size = New System.Drawing.Size(146, 56)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(10, 10)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(126, 36)
        '
        'frmDisplayStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(150, 60)
        Me.ControlBox = False
        Me.Controls.Add(Me.pBorder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDisplayStatus"
        Me.pBorder.ResumeLayout(False)
        Me.pContents.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
