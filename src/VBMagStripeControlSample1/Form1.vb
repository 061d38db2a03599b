' Shows card-reader output and rescales the form's layout to the screen. Each read adds a line to
' a list box that keeps the newest ten, status text goes to the status bar, and Exit turns the
' reader off before closing. Load calls DoScale, which sets orientation and size flags and then
' runs ScaleUI. ScaleUI resizes the form and three levels of controls, then stores the new form
' size as the reference for the next pass. Resize calls ScaleUI again after each orientation flip
' or size change, using the shared flags to pick a full rescale or a proportional one.
Imports System.Drawing
Imports MagStripe

Public Class Form1

    ''' <summary>
    ''' When True, the next ScaleUI pass ignores the maxLength cap; ScaleUI clears it when it
    ''' finishes.
    ''' </summary>
    Dim bSkipMaxLen As Boolean = False
    ''' <summary>
    ''' When True, the next ScaleUI pass first sizes the form from the screen. It stays True until
    ''' the first pass ends, so Resize ignores events before then.
    ''' </summary>
    Dim bInitialScale As Boolean = True
    ''' <summary>
    ''' Width and height that current control positions and sizes are relative to; ScaleUI divides
    ''' by them and then replaces them with the form's new size.
    ''' </summary>
    Dim resWidthReference As Integer = 240
    Dim resHeightReference As Integer = 268

    ''' <summary>
    ''' Cap in inches: ScaleUI multiplies it by the DPI to get a pixel limit, e.g. 5.5 * 96 = 528
    ''' pixels.
    ''' </summary>
    Const maxLength As Double = 5.5

    ''' <summary>
    ''' Shared, so every instance of this form sees the same last-known orientation.
    ''' </summary>
    Private Shared bPortrait As Boolean = True


    Private Sub ButtonExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        ' The reader is switched off before the form closes.
        MagStripe1.EnableMagstripe = False
        Me.Close()
    End Sub


    Private Sub ButtonExit_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ButtonExit.KeyDown
        If (e.KeyValue = Keys.Enter) Then
            ' Lets Enter on the focused Exit button act like a click.
            ButtonExit_Click(Nothing, e)
        End If
    End Sub


    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Any key release sends focus back to the list box.
        listBox1.Focus()
    End Sub

    Private Sub MagStripe1_OnRead(ByVal sender As Object, ByVal readerData As Symbol.MagStripe.CreditCardReaderData) Handles MagStripe1.OnRead
        ' Oldest entries are dropped first, so after the Add the list holds at most ten reads.
        While listBox1.Items.Count >= 10
            listBox1.Items.RemoveAt(0)
        End While
        listBox1.Items.Add(readerData.Text)
    End Sub

    Private Sub MagStripe1_OnStatus(ByVal sender As Object, ByVal magStripeStatus As Symbol.MagStripe.MagStripeStatus) Handles MagStripe1.OnStatus
        Me.StatusBar1.Text = magStripeStatus.Text
    End Sub

    Public Sub DoScale()
        If (Symbol.Win32.PlatformType = "PocketPC") Then
            ' Gives PocketPC forms an empty menu bar before any size is measured.
            Me.Menu = New MainMenu()
        End If
        Dim res As Rectangle = Screen.PrimaryScreen.Bounds
        ' A screen wider than it is tall starts as landscape; bPortrait is never set back to True
        ' here.
        If res.Width > Screen.PrimaryScreen.Bounds.Height Then
            bPortrait = False
        End If
        If (Me.WindowState = FormWindowState.Maximized) Then
            ' A maximized form already fills the screen, so the first pass skips the length cap.
            bSkipMaxLen = True
        End If
        If (Symbol.Win32.PlatformType = "SYMBOL WinCE") Then
            ' On this platform, the form's current size becomes the reference, so the first pass
            ' scales from it.
            resWidthReference = Me.Width
            resHeightReference = Me.Height
        End If
        ScaleUI(Me)
    End Sub

    Private Shared Sub ScaleUI(ByVal frm As Form1)

        Dim resX As Integer = Screen.PrimaryScreen.WorkingArea.Width
        Dim resY As Integer = Screen.PrimaryScreen.WorkingArea.Height

        ' Is it a square device?
        If (Screen.PrimaryScreen.Bounds.Width <= 1.5 * Screen.PrimaryScreen.Bounds.Height And _
            Screen.PrimaryScreen.Bounds.Height <= 1.5 * Screen.PrimaryScreen.Bounds.Width) Then
            ' It's square. Leave the resolution as-is
        Else
            ' it's not square. Are we in portrait?
            If (Screen.PrimaryScreen.Bounds.Width > Screen.PrimaryScreen.Bounds.Height) Then
                ' Landscape device
                resX = CInt(1.33 * resY)
            End If
        End If

        ' The Graphics object only supplies DPI. It is disposed once DpiY has been read, after the
        ' width pass.
        Dim g As Graphics = frm.CreateGraphics()
        Dim dpiX As Single = g.DpiX

        ' Initial pass: PocketPC takes the working-area width directly; other platforms scale by
        ' resX / reference. For example, 240 * 480 / 240 = 480.
        If frm.bInitialScale = True Then
            If (Symbol.Win32.PlatformType = "PocketPC") Then
                frm.Width = resX
            Else
                frm.Width = frm.Width * resX / frm.resWidthReference
            End If
        End If

        ' Limit to the maximum desired length on longer devices
        If ((frm.Width <= (frm.maxLength * dpiX)) Or frm.bSkipMaxLen = True) Then
            ' iterate through the controls of the form for width
            Dim myControl As Control
            For Each myControl In frm.Controls
                ' Each dimension is multiplied by form width / reference width and rounded back to
                ' an integer. From the example above, 480 / 240 = 2, so a 100-pixel control
                ' becomes 200 pixels. Only three nesting levels are scaled; deeper controls keep
                ' their size.
                myControl.Width = (myControl.Width * frm.Width) / frm.resWidthReference
                myControl.Left = (myControl.Left * frm.Width) / frm.resWidthReference
                Dim myChildControl1 As Control
                For Each myChildControl1 In myControl.Controls
                    myChildControl1.Width = (myChildControl1.Width * frm.Width) / frm.resWidthReference
                    myChildControl1.Left = (myChildControl1.Left * frm.Width) / frm.resWidthReference
                    Dim myChildControl2 As Control
                    For Each myChildControl2 In myChildControl1.Controls
                        myChildControl2.Width = (myChildControl2.Width * frm.Width) / frm.resWidthReference
                        myChildControl2.Left = (myChildControl2.Left * frm.Width) / frm.resWidthReference
                    Next myChildControl2
                Next myChildControl1
            Next myControl
        Else
            Dim myControl As Control
            For Each myControl In frm.Controls
                ' Capped branch: the factor is resX * cap / (reference * width). With resX = width
                ' = 1200, reference 240 and a 528-pixel cap, the factor is 528 / 240 = 2.2, so 100
                ' becomes 220.
                myControl.Width = (myControl.Width * resX * (frm.maxLength * dpiX)) / _
                                    (frm.resWidthReference * frm.Width)
                myControl.Left = (myControl.Left * resX * (frm.maxLength * dpiX)) / _
                                    (frm.resWidthReference * frm.Width)
                Dim myChildControl1 As Control
                For Each myChildControl1 In myControl.Controls
                    myChildControl1.Width = (myChildControl1.Width * resX * (frm.maxLength * dpiX)) / _
                                                    (frm.resWidthReference * frm.Width)
                    myChildControl1.Left = (myChildControl1.Left * resX * (frm.maxLength * dpiX)) / _
                                                    (frm.resWidthReference * frm.Width)
                    Dim myChildControl2 As Control
                    For Each myChildControl2 In myChildControl1.Controls
                        myChildControl2.Width = (myChildControl2.Width * resX * (frm.maxLength * dpiX)) / _
                                                    (frm.resWidthReference * frm.Width)
                        myChildControl2.Left = (myChildControl2.Left * resX * (frm.maxLength * dpiX)) / _
                                                    (frm.resWidthReference * frm.Width)
                    Next myChildControl2
                Next myChildControl1
            Next myControl
            ' Width cancels, so the form ends at exactly maxLength * dpiX pixels, such as 528.
            frm.Width = CInt(frm.Width * (frm.maxLength * dpiX) / frm.Width)
        End If

        'Change the reference point for future scale operations
        frm.resWidthReference = frm.Width

        '_______________
        ' Vertical Scale

        ' Is it a square device?
        If (Screen.PrimaryScreen.Bounds.Width < 1.5 * Screen.PrimaryScreen.Bounds.Height And _
            Screen.PrimaryScreen.Bounds.Height < 1.5 * Screen.PrimaryScreen.Bounds.Width) Then
            ' It's square. Leave the resolution as-is
        Else
            ' it's not square. Are we in portrait?
            If (Screen.PrimaryScreen.Bounds.Height > Screen.PrimaryScreen.Bounds.Width) Then
                ' Portrait device
                resY = CInt(1.33 * resX)
            End If
        End If

        ' Read before Dispose below; g is not used after that.
        Dim dpiY As Single = g.DpiY
        g.Dispose()

        ' Height follows the same steps as width, using resY, resHeightReference and dpiY.
        If frm.bInitialScale = True Then
            If (Symbol.Win32.PlatformType = "PocketPC") Then
                frm.Height = resY
            Else
                frm.Height = frm.Height * resY / frm.resHeightReference
            End If
        End If

        ' Limit to the maximum desired length on longer devices
        If ((frm.Height <= (frm.maxLength * dpiY)) Or frm.bSkipMaxLen = True) Then
            ' iterate through the controls of the form for height
            Dim myControl As Control
            For Each myControl In frm.Controls
                myControl.Height = (myControl.Height * frm.Height) / frm.resHeightReference
                myControl.Top = (myControl.Top * frm.Height) / frm.resHeightReference
                Dim myChildControl1 As Control
                For Each myChildControl1 In myControl.Controls
                    myChildControl1.Height = (myChildControl1.Height * frm.Height) / frm.resHeightReference
                    myChildControl1.Top = (myChildControl1.Top * frm.Height) / frm.resHeightReference
                    Dim myChildControl2 As Control
                    For Each myChildControl2 In myChildControl1.Controls
                        myChildControl2.Height = (myChildControl2.Height * frm.Height) / frm.resHeightReference
                        myChildControl2.Top = (myChildControl2.Top * frm.Height) / frm.resHeightReference
                    Next myChildControl2
                Next myChildControl1
            Next myControl
        Else
            Dim myControl As Control
            For Each myControl In frm.Controls
                ' Same capped factor as the width pass: resY * cap / (reference height * current
                ' height).
                myControl.Height = (myControl.Height * resY * (frm.maxLength * dpiY)) / (frm.resHeightReference * frm.Height)
                myControl.Top = (myControl.Top * resY * (frm.maxLength * dpiY)) / (frm.resHeightReference * frm.Height)
                Dim myChildControl1 As Control
                For Each myChildControl1 In myControl.Controls
                    myChildControl1.Height = (myChildControl1.Height * resY * (frm.maxLength * dpiY)) / (frm.resHeightReference * frm.Height)
                    myChildControl1.Top = (myChildControl1.Top * resY * (frm.maxLength * dpiY)) / (frm.resHeightReference * frm.Height)
                    Dim myChildControl2 As Control
                    For Each myChildControl2 In myChildControl1.Controls
                        myChildControl2.Height = (myChildControl2.Height * resY * (frm.maxLength * dpiY)) / (frm.resHeightReference * frm.Height)
                        myChildControl2.Top = (myChildControl2.Top * resY * (frm.maxLength * dpiY)) / (frm.resHeightReference * frm.Height)
                    Next myChildControl2
                Next myChildControl1
            Next
            ' The form height ends at exactly maxLength * dpiY pixels.
            frm.Height = CInt(frm.Height * (frm.maxLength * dpiY) / frm.Height)
        End If

        'Change the reference point for future scale operations
        frm.resHeightReference = frm.Height

        ' Both flags are cleared, so a later call makes a proportional rescale unless Resize sets
        ' one of them again.
        If frm.bInitialScale = True Then
            frm.bInitialScale = False
        End If
        If (frm.bSkipMaxLen = True) Then
            frm.bSkipMaxLen = False
        End If

    End Sub


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Scales once at load. This ends the initial state that made Resize return early.
        DoScale()
        listBox1.Focus()
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize events during construction or before the first scale are ignored, because there
        ' is no valid reference size yet.
        If (bInitialScale = True) Then
            Exit Sub
        End If
        Dim res As Rectangle = Screen.PrimaryScreen.Bounds
        If res.Width > Screen.PrimaryScreen.Bounds.Height Then
            ' landscape
            If (bPortrait = True) Then
                'i.e. landscape
                bPortrait = False
                ' After an orientation flip, the form is re-sized from the new screen dimensions
                ' as if on first load.
                bInitialScale = True
                ScaleUI(Me)
            Else
                ' Same orientation: controls follow the form's new size relative to the last
                ' reference, with no cap.
                bSkipMaxLen = True
                ScaleUI(Me)
            End If
        Else
            ' portrait
            If (bPortrait = False) Then
                'i.e. portrait
                bPortrait = True
                ' Flip to portrait: bPortrait is updated first, so a repeat Resize in portrait
                ' takes the proportional path.
                bInitialScale = True
                ScaleUI(Me)
            Else
                ' Proportional rescale against the last stored reference, skipping the length cap.
                bSkipMaxLen = True
                ScaleUI(Me)
            End If


        End If

    End Sub

End Class
