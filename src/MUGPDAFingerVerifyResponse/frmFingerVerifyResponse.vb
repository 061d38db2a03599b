' Display stores the result kind, match flag and bitmap in fields and then shows the form modally,
' so the fields must be set before ShowDialog because the Load handler reads them. Load saves the
' input panel state, lays out and fills the controls through DisplayInit and PlaceControls, and
' starts the blink timer. A match with a bitmap gets a scaled image above a smaller label. Any
' other result gets a label filling the working area. The timer blinks the label until OK, Enter
' or Escape closes the form, and Closing restores the input panel state.
Option Strict Off
Option Explicit On

Partial Public Class frmFingerVerifyResponse
    ''' <summary>
    ''' Input panel state saved at load, because DisplayInit disables the panel and Closing puts
    ''' this value back.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean
    Private m_bMatch As Boolean
    Private m_eFingerVerifyType As clsMUGPDAFingerVerifyResponse.FingerVerifyType
    Private m_oBitmap As Bitmap = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub Display(ByVal eFingerVerifyType As clsMUGPDAFingerVerifyResponse.FingerVerifyType, ByVal bMatch As Boolean, ByRef oBitmap As Bitmap)

        m_eFingerVerifyType = eFingerVerifyType
        m_bMatch = bMatch
        m_oBitmap = oBitmap

        ' Blocks until the form closes.
        ShowDialog()

    End Sub

    Private Sub frmFingerVerifyResponse_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        m_bInputPanelEnabled = InputPanel1.Enabled

        DisplayInit()

        TimerBlink.Enabled = True ' start the timer

    End Sub
    Private Sub DisplayInit()

        On Error GoTo DisplayInitError

        InputPanel1.Enabled = False

        PlaceControls()

        ' This is the only branch where PlaceControls gave pbImage the free area above the label,
        ' which the scaling below starts from.
        If m_bMatch = True Then
            lblMatch.Text = "Prints Match"
            lblMatch.ForeColor = System.Drawing.Color.Green
            lblMatch.Visible = True
            If m_oBitmap IsNot Nothing Then
                Dim iScaledHeight As Long
                Dim iScaledWidth As Long
                Dim dScale As Double
                iScaledHeight = pbImage.Height
                iScaledWidth = pbImage.Width
                ' The image is fitted by height first and by width if it is still too wide. For a
                ' 220 wide by 200 high box and a 600 by 400 bitmap, height gives 0.5, but 600 *
                ' 0.5 = 300 exceeds 220. The width then gives about 0.367 and a height of about
                ' 147.
                dScale = iScaledHeight / m_oBitmap.Height
                If m_oBitmap.Width * dScale > iScaledWidth Then
                    dScale = iScaledWidth / m_oBitmap.Width
                    If m_oBitmap.Height * dScale > iScaledHeight Then
                        ' something wrong
                        MsgBox("Error trying to scale the image", MsgBoxStyle.OkOnly, Me.Text)
                        Exit Sub
                    End If
                End If
                pbImage.Height = m_oBitmap.Height * dScale
                pbImage.Width = m_oBitmap.Width * dScale
                ' Centres across the whole form width, not the working area from PlaceControls.
                pbImage.Left = (Me.Width - pbImage.Width) / 2
                pbImage.SizeMode = PictureBoxSizeMode.StretchImage
                pbImage.Image = m_oBitmap
                pbImage.Visible = True
            Else
                pbImage.Visible = False
            End If
        Else
            ' Verify shows "Prints Do Not Match", and Search or any other value shows "No Match".
            If m_eFingerVerifyType = clsMUGPDAFingerVerifyResponse.FingerVerifyType.FingerVerifyType_Verify Then
                lblMatch.Text = "Prints Do Not Match"
            Else
                lblMatch.Text = "No Match"
            End If
            lblMatch.ForeColor = System.Drawing.Color.Red
            lblMatch.Visible = True
            pbImage.Visible = False
        End If

        Exit Sub

' Any runtime error in this method ends here with a message, and the form still opens.
DisplayInitError:

        MsgBox("frmFingerVerifyResponse.DisplayInit" & ": " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    Private Sub PlaceControls()

        Dim oDisplayForm As MUGPDADisplayForm.clsMUGPDADisplayForm
        Dim lTop As Long
        Dim lLeft As Long
        Dim lHeight As Long
        Dim lWidth As Long
        oDisplayForm = New MUGPDADisplayForm.clsMUGPDADisplayForm
        ' Fills the four ByRef values with the usable area that later positions are measured from.
        oDisplayForm.GetWorkingDimensions(Me, lTop, lLeft, lHeight, lWidth, InputPanel1)

        ' set the button 8 from the left
        btnOK.Left = lLeft + 8
        btnOK.Width = lWidth - 16
        ' 8 from the bottom
        btnOK.Top = lTop + lHeight - (btnOK.Height + 8)

        ' Without an image, the label takes all height between the top margin and the button, in a
        ' 40 point font.
        If (m_bMatch = False) Or (m_oBitmap Is Nothing) Then
            lblMatch.Top = lTop + 8
            lblMatch.Left = btnOK.Left
            lblMatch.Width = btnOK.Width
            lblMatch.Height = btnOK.Top - (lblMatch.Top + 8)
            lblMatch.Font = New System.Drawing.Font(lblMatch.Font.Name, 40, System.Drawing.FontStyle.Bold)
        Else
            ' lblMatch
            '   height = one line
            '   bottom above btnOK
            lblMatch.Top = btnOK.Top - (lblMatch.Height + 8)
            lblMatch.Left = btnOK.Left
            lblMatch.Width = btnOK.Width
            ' Top was computed from the label's existing height, which this font change leaves as
            ' it is.
            lblMatch.Font = New System.Drawing.Font(lblMatch.Font.Name, 24, System.Drawing.FontStyle.Bold)
            ' pbImage
            '   top below the top, 8 pixels
            '   left to the left, 8 pixels
            '   width to width less 16 pixels
            '   height to just above lblMatch.top
            pbImage.Top = lTop + 8
            pbImage.Left = lLeft + 8
            pbImage.Width = lWidth - 16
            ' The image box fills the space between the top margin and the label, and DisplayInit
            ' then shrinks it to the bitmap's proportions.
            pbImage.Height = lblMatch.Top - (pbImage.Top + 8)
        End If
        ' Lets pending window messages be processed before DisplayInit continues.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub TimerBlink_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TimerBlink.Tick
        ' Each tick flips visibility, so the label blinks at the timer's interval.
        lblMatch.Visible = Not (lblMatch.Visible)
    End Sub

    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        ' Stops the blinking before closing so the label is no longer toggled.
        TimerBlink.Enabled = False
        Me.Close()
    End Sub

    Private Sub frmFingerVerifyResponse_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        InputPanel1.Enabled = m_bInputPanelEnabled
    End Sub

    Private Sub frmFingerVerifyResponse_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        DoKeyDown(sender, e)
    End Sub
    Private Sub btnOK_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles btnOK.KeyDown
        DoKeyDown(sender, e)
    End Sub
    Private Sub DoKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Enter and Escape both act as OK, and both the form and the button route their keys here.
        If e.KeyCode = System.Windows.Forms.Keys.Enter Or e.KeyCode = System.Windows.Forms.Keys.Escape Then
            ' The arguments passed are placeholders, and btnOK_Click does not read them.
            btnOK_Click(New Object, New System.EventArgs())
        End If
    End Sub

End Class
