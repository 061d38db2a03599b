<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.ButtonExit = New System.Windows.Forms.Button()
        Me.listBox1 = New System.Windows.Forms.ListBox()
        Me.MagStripe1 = New MagStripe.MagStripe()
        Me.SuspendLayout()
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 246)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(240, 22)
        Me.StatusBar1.Text = "StatusBar1"
        '
        'ButtonExit
        '
        Me.ButtonExit.Location = New System.Drawing.Point(0, 193)
        Me.ButtonExit.Name = "ButtonExit"
        Me.ButtonExit.Size = New System.Drawing.Size(72, 20)
        Me.ButtonExit.TabIndex = 1
        Me.ButtonExit.Text = "Exit"
        '
        'listBox1
        '
        Me.listBox1.Location = New System.Drawing.Point(0, 0)
        Me.listBox1.Name = "listBox1"
        Me.listBox1.Size = New System.Drawing.Size(191, 184)
        Me.listBox1.TabIndex = 0
        '
        'MagStripe1
        '
        Me.MagStripe1.DeviceName = Nothing
        Me.MagStripe1.EnableMagstripe = True
        Me.MagStripe1.MagStripeParams.ReservedChar1.format = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar1.sr_ascii = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar1.sr_bits = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar2.format = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar2.sr_ascii = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar2.sr_bits = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar3.format = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar3.sr_ascii = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar3.sr_bits = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar4.format = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar4.sr_ascii = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar4.sr_bits = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar5.format = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar5.sr_ascii = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar5.sr_bits = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar6.format = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar6.sr_ascii = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MagStripe1.MagStripeParams.ReservedChar6.sr_bits = Global.Microsoft.VisualBasic.ChrW(0)
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.ButtonExit)
        Me.Controls.Add(Me.listBox1)
        Me.Menu = Me.mainMenu1
        Me.Name = "Form1"
        Me.Text = "VB_MagStripeControlSample1"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents ButtonExit As System.Windows.Forms.Button
    Friend WithEvents listBox1 As System.Windows.Forms.ListBox
    Friend WithEvents MagStripe1 As MagStripe.MagStripe
End Class
