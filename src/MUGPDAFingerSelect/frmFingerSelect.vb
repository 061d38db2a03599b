' Runs a modal dialog where the user picks one of ten fingers, shown as picture boxes on a
' left-hand and a right-hand panel. Display shows the form and returns whether OK was accepted,
' and the caller reads the chosen two-letter code back through Finger. Load starts a one-shot
' timer whose tick runs DisplayInit, which lays out the controls, optionally limits which fingers
' are available, then selects the hand and finger. Each picture box's BackColor doubles as its
' state: the unavailable color blocks selection and the selected color marks the current finger.
' The input panel's Enabled state is saved on Load and restored on Closing.
Imports System.Windows.Forms
Imports MUGPDADisplayForm.clsMUGPDADisplayForm

Public Class frmFingerSelect

    ''' <summary>
    ''' Holds InputPanel1.Enabled as found on Load, so Closing can restore it after DisplayInit
    ''' disables the panel.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean
    ''' <summary>
    ''' The hand currently shown, "L" or "R". It is empty until the first SelectHand, so that first
    ''' call never takes the early return.
    ''' </summary>
    Private m_sHand As String = ""
    ''' <summary>
    ''' Hand letter followed by finger letter, matching the picture box name after its "pb" prefix,
    ''' e.g. "RI" for pbRI. Empty means nothing is selected.
    ''' </summary>
    Private m_sFinger As String = ""
    ''' <summary>
    ''' Set only by btnOK_Click, so closing the form any other way makes Display return False.
    ''' </summary>
    Private m_bOK As Boolean = False
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers() As String
    ''' <summary>
    ''' Only the first m_iNumLimitedFingers entries of m_sLimitedFingers are read. A count larger
    ''' than the array sends SetLimitedFingers to its error handler.
    ''' </summary>
    Private m_iNumLimitedFingers As Integer = 0

    '================================================================

    Private m_oSelectedColor As System.Drawing.Color = System.Drawing.Color.Blue
    ''' <summary>
    ''' Availability is decided by comparing BackColor with these values, so the three colors must
    ''' stay distinct.
    ''' </summary>
    Private m_oAvailableColor As System.Drawing.Color = System.Drawing.Color.DarkGray     'DarkGray
    Private m_oUnavailableColor As System.Drawing.Color = System.Drawing.Color.IndianRed

    ''' <summary>
    ''' Filled in by the private routines whenever they return 1, and shown by their callers in a
    ''' message box.
    ''' </summary>
    Private m_sLastError As String = ""

    '================================================================

    Public Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()

    End Sub

    '=========================================================

    Public Property Finger() As String
        Get
            Return m_sFinger
        End Get
        Set(ByVal Value As String)
            m_sFinger = Value
        End Set
    End Property

    Public Property LimitFingers() As Boolean
        Get
            Return m_bLimitFingers
        End Get
        Set(ByVal Value As Boolean)
            m_bLimitFingers = Value
        End Set
    End Property

    Public Property LimitedFingers() As String()
        Get
            Return m_sLimitedFingers
        End Get
        Set(ByVal Value() As String)
            m_sLimitedFingers = Value
        End Set
    End Property

    Public Property NumLimitedFingers() As Integer
        Get
            Return m_iNumLimitedFingers
        End Get
        Set(ByVal Value As Integer)
            m_iNumLimitedFingers = Value
        End Set
    End Property


    ''' <summary>
    ''' Blocks until the form closes, then reports whether OK was accepted.
    ''' </summary>
    Public Function Display() As Boolean

        ShowDialog()

        Return m_bOK

    End Function

    Private Sub frmFingerSelect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_bInputPanelEnabled = InputPanel1.Enabled
        ' Layout and initial selection run from the timer tick, from the message loop after Load
        ' returns, instead of inside Load itself.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim iRC As Integer

        ' Disabled first so the tick runs only once, even while the error message box below is
        ' open.
        Timer1.Enabled = False

        iRC = DisplayInit()
        If iRC <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Return
        End If

    End Sub


    ''' <summary>
    ''' Returns 0 on success, or 1 with m_sLastError set. Limits are applied before selection
    ''' because SetLimitedFingers may seed m_sFinger. For example, with LimitedFingers {"LI","LM"}
    ''' and no preset finger, m_sFinger becomes "LI", SelectHand("L") shows the left panel and
    ''' itself selects "LI", and the call below selects it again.
    ''' </summary>
    Private Function DisplayInit() As Integer
        On Error GoTo DisplayInit_Error

        Dim iRC As Integer

        DisplayInit = 1

        ' Disabled before PlaceControls passes InputPanel1 to GetWorkingDimensions; Closing
        ' restores the saved state.
        InputPanel1.Enabled = False

        PlaceControls()

        If m_bLimitFingers Then
            iRC = SetLimitedFingers()
            If iRC <> 0 Then Exit Function
        End If

        ' With no preset finger, only the right hand is shown and nothing is selected, so OK will
        ' ask for a selection.
        If m_sFinger = "" Then
            iRC = SelectHand("R")
            If iRC <> 0 Then Exit Function
        ElseIf m_sFinger <> "" Then
            ' Any code not starting with "L" shows the right hand. An unrecognized code then fails
            ' in SelectFinger.
            If Mid(m_sFinger, 1, 1) = "L" Then
                iRC = SelectHand("L")
                If iRC <> 0 Then Exit Function
            Else
                iRC = SelectHand("R")
                If iRC <> 0 Then Exit Function
            End If
            iRC = SelectFinger(m_sFinger)
            If iRC <> 0 Then Exit Function
        End If

        DisplayInit = 0

        Exit Function

DisplayInit_Error:
        ' On Error routes runtime errors here; the return value is still the 1 set on entry.
        m_sLastError = Me.Name & ".DisplayInit: " & Err.Number & " - " & Err.Description

    End Function

    Private Sub PlaceControls()

        Dim lTop As Long
        Dim lLeft As Long
        Dim lHeight As Long
        Dim lWidth As Long

        Dim oDisplay As New MUGPDADisplayForm.clsMUGPDADisplayForm

        oDisplay.GetWorkingDimensions( _
                                        Me, _
                                        lTop, _
                                        lLeft, _
                                        lHeight, _
                                        lWidth, _
                                        InputPanel1 _
                                      )

        btnLeftHand.Left = lLeft + 6
        ' The two buttons share the working width minus 24 pixels of margins. For example, lWidth
        ' 240 gives each button (240-24)/2 = 108, with the left button at lLeft+6 and the right at
        ' lLeft+120. An odd result is rounded when assigned to Width.
        btnLeftHand.Width = (lWidth - 24) / 2
        btnRightHand.Left = btnLeftHand.Left + btnLeftHand.Width + 6
        btnRightHand.Width = btnLeftHand.Width

        btnLeftHand.Top = lTop + 2
        btnRightHand.Top = btnLeftHand.Top

        ' The left panel keeps its designed size. The right panel copies it and is right-aligned
        ' under the right button.
        pLeftHand.Top = btnLeftHand.Top + btnLeftHand.Height + 3
        pLeftHand.Left = btnLeftHand.Left
        pRightHand.Top = pLeftHand.Top
        pRightHand.Width = pLeftHand.Width
        pRightHand.Height = pLeftHand.Height
        pRightHand.Left = btnRightHand.Left + btnRightHand.Width - pRightHand.Width

        btnOK.Top = pLeftHand.Top + pLeftHand.Height + 6
        btnOK.Left = btnLeftHand.Left
        ' Stretches OK from the left edge of the left button to the right edge of the right
        ' button.
        btnOK.Width = btnRightHand.Left + btnRightHand.Width - btnOK.Left

        ' Lets pending messages, such as repaints, be processed before the selection work that
        ' follows.
        Application.DoEvents()

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        On Error GoTo btnOK_Click_Error

        ' Needed because mnuOK_Click calls this handler directly, bypassing a disabled button.
        If Not btnOK.Enabled Then Return

        If m_sFinger = "" Then
            MsgBox("Please select a finger.", MsgBoxStyle.OkOnly, Me.Text)
            Return
        End If

        m_bOK = True

        ' Closing ends ShowDialog, so Display returns the m_bOK just set.
        Me.Close()

        Exit Sub

btnOK_Click_Error:
        MsgBox(Me.Name & ".btnOK_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click

        Call btnOK_Click(sender, e)

    End Sub

    Private Sub frmFingerSelect_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        InputPanel1.Enabled = m_bInputPanelEnabled

    End Sub

    Private Sub btnRightHand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightHand.Click

        Dim iRC As Integer

        iRC = SelectHand("R")

        If iRC <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Return
        End If

    End Sub

    Private Sub btnLeftHand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeftHand.Click

        Dim iRC As Integer

        iRC = SelectHand("L")

        If iRC <> 0 Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Shows the panel for "L" or "R" and hides the other, returning 0 at once if that hand is
    ''' already shown. An existing selection moves to the same finger on the new hand, e.g. "RI"
    ''' becomes "LI". If that finger is unavailable, SelectFinger clears m_sFinger, so switching
    ''' hands can drop the selection.
    ''' </summary>
    Private Function SelectHand(ByVal sHand As String) As Integer

        On Error GoTo SelectHand_Error

        Dim iRC As Integer

        SelectHand = 1

        If sHand = m_sHand Then
            Return 0
        End If

        If sHand = "L" Then

            pRightHand.Visible = False
            pLeftHand.Visible = True

        ElseIf sHand = "R" Then

            pLeftHand.Visible = False
            pRightHand.Visible = True

        Else

            m_sLastError = "Invalid 'Hand' - " & sHand
            Return SelectHand

        End If

        m_sHand = sHand

        If m_sFinger <> "" Then

            ' Builds the code from the new hand and the second letter of the old code.
            iRC = SelectFinger(m_sHand & Mid(m_sFinger, 2, 1))
            If iRC <> 0 Then Return SelectHand

        End If

        Return 0

SelectHand_Error:
        m_sLastError = Me.Name & ".SelectHand: " & Err.Number & " - " & Err.Description
        ' Returns the 1 set on entry.
        Return SelectHand
    End Function

    ''' <summary>
    ''' Stores the code, repaints every box that is not unavailable in the available color, then
    ''' marks the chosen box. If the chosen box is unavailable, it clears m_sFinger but still
    ''' returns 0, so callers see success with nothing selected.
    ''' </summary>
    Private Function SelectFinger(ByVal sFinger As String) As Integer

        On Error GoTo SelectFinger_Error

        '================================================================
        Dim oFinger As Windows.Forms.PictureBox

        SelectFinger = 1
        '================================================================
        m_sFinger = sFinger

        '================================================================
        'Reset all fingers as available
        SetFingerAvailable(pbRT)
        SetFingerAvailable(pbRI)
        SetFingerAvailable(pbRM)
        SetFingerAvailable(pbRR)
        SetFingerAvailable(pbRL)
        SetFingerAvailable(pbLT)
        SetFingerAvailable(pbLI)
        SetFingerAvailable(pbLM)
        SetFingerAvailable(pbLR)
        SetFingerAvailable(pbLL)

        'Set background for selected finger
        If m_sFinger = "RT" Then
            oFinger = pbRT
        ElseIf m_sFinger = "RI" Then
            oFinger = pbRI
        ElseIf m_sFinger = "RM" Then
            oFinger = pbRM
        ElseIf m_sFinger = "RR" Then
            oFinger = pbRR
        ElseIf m_sFinger = "RL" Then
            oFinger = pbRL
        ElseIf m_sFinger = "LT" Then
            oFinger = pbLT
        ElseIf m_sFinger = "LI" Then
            oFinger = pbLI
        ElseIf m_sFinger = "LM" Then
            oFinger = pbLM
        ElseIf m_sFinger = "LR" Then
            oFinger = pbLR
        ElseIf m_sFinger = "LL" Then
            oFinger = pbLL
        Else
            m_sLastError = "Invalid 'Finger' - " & m_sFinger
            Return SelectFinger
        End If

        If oFinger.BackColor = m_oUnavailableColor Then
            m_sFinger = ""
        Else
            oFinger.BackColor = m_oSelectedColor
        End If
        '================================================================

        Return 0

SelectFinger_Error:
        m_sLastError = Me.Name & ".SelectHand: " & Err.Number & " - " & Err.Description
        Return SelectFinger
    End Function

    ''' <summary>
    ''' Boxes already in the unavailable color are left alone, so the limits survive every
    ''' reselection.
    ''' </summary>
    Private Sub SetFingerAvailable(ByRef oPB As System.Windows.Forms.PictureBox)

        If oPB.BackColor <> m_oUnavailableColor Then
            oPB.BackColor = m_oAvailableColor
        End If

    End Sub

    ''' <summary>
    ''' Marks all ten boxes unavailable, then makes each listed code available again. Codes that
    ''' match no box are skipped. If no finger was preset, the first list entry becomes m_sFinger.
    ''' </summary>
    Private Function SetLimitedFingers() As Integer

        On Error GoTo SetLimitedFingers_Error

        Dim i As Integer

        Dim sFinger As String = ""
        Dim oPB As Windows.Forms.PictureBox

        SetLimitedFingers = 1

        '====================================================================
        'Set all fingers as not available
        pbRT.BackColor = m_oUnavailableColor
        pbRI.BackColor = m_oUnavailableColor
        pbRM.BackColor = m_oUnavailableColor
        pbRR.BackColor = m_oUnavailableColor
        pbRL.BackColor = m_oUnavailableColor

        pbLT.BackColor = m_oUnavailableColor
        pbLI.BackColor = m_oUnavailableColor
        pbLM.BackColor = m_oUnavailableColor
        pbLR.BackColor = m_oUnavailableColor
        pbLL.BackColor = m_oUnavailableColor

        '====================================================================
        'Set limited fingers as available
        For i = 0 To m_iNumLimitedFingers - 1
            ' An index beyond the array's bounds raises an error that sends control to the handler
            ' below.
            sFinger = m_sLimitedFingers(i)

            oPB = Nothing

            If m_sFinger = "" Then m_sFinger = sFinger

            If sFinger = "RT" Then
                oPB = pbRT
            ElseIf sFinger = "RI" Then
                oPB = pbRI
            ElseIf sFinger = "RM" Then
                oPB = pbRM
            ElseIf sFinger = "RR" Then
                oPB = pbRR
            ElseIf sFinger = "RL" Then
                oPB = pbRL
            ElseIf sFinger = "LT" Then
                oPB = pbLT
            ElseIf sFinger = "LI" Then
                oPB = pbLI
            ElseIf sFinger = "LM" Then
                oPB = pbLM
            ElseIf sFinger = "LR" Then
                oPB = pbLR
            ElseIf sFinger = "LL" Then
                oPB = pbLL
            End If

            If Not oPB Is Nothing Then
                oPB.BackColor = m_oAvailableColor
            End If
        Next
        '====================================================================

        Return 0

SetLimitedFingers_Error:
        m_sLastError = Me.Name & ".SelectHand: " & Err.Number & " - " & Err.Description
        Return SetLimitedFingers
    End Function

    ''' <summary>
    ''' One handler serves all ten boxes. The code is the box name from its third character, e.g.
    ''' pbLM gives "LM". Clicks on unavailable boxes are ignored, and SelectFinger's return code is
    ''' not checked here.
    ''' </summary>
    Private Sub pbFinger_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbLL.Click, pbLR.Click, pbLM.Click, pbLI.Click, pbLT.Click, pbRL.Click, pbRR.Click, pbRM.Click, pbRI.Click, pbRT.Click
        '================================================================
        Dim sFinger As String = ""
        Dim oPB As Windows.Forms.PictureBox

        oPB = CType(sender, System.Windows.Forms.PictureBox)

        If oPB.BackColor <> m_oUnavailableColor Then
            sFinger = Mid(oPB.Name, 3)
            SelectFinger(sFinger)
        End If
        '================================================================

    End Sub

End Class
