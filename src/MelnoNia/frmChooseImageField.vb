' A modal dialog that lists the clsField objects from a caller-supplied collection and returns the
' one the user picks. Display stores the collection, shows the form, and after it closes copies
' out the selection and the OK flag. Load starts a 10 ms one-shot timer, and its tick runs
' DisplayInit, which places the controls and fills the list. Both buttons stay disabled until the
' list is filled. The input panel's enabled state is saved on load, switched off during init and
' restored on closing.
Option Strict Off
Option Explicit On

Imports LordaRel

Public Class frmChooseImageField

    Private m_cImageFields As Collection
    Private m_oSelectedField As clsField
    Private m_bOK As Boolean
#Region " Variables for controls "

    Private m_bInputPanelEnabled As Boolean

    Private m_sLastError As String

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The return value is True only when OK closed the dialog with an item selected. Cancel sets
    ''' oSelectedField to Nothing and returns False. On a new form, closing by any other means also
    ''' yields Nothing and False.
    ''' </summary>
    Public Function Display(ByVal cImageFields As Collection, ByRef oSelectedField As clsField) As Boolean

        m_cImageFields = cImageFields

        Me.ShowDialog()

        oSelectedField = m_oSelectedField

        Display = m_bOK

    End Function

    Private Sub frmChooseImageField_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_bInputPanelEnabled = InputPanel1.Enabled
        ' Running the setup from a timer lets Load return first, so the list is filled after the
        ' form is shown.
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim iRetval As Integer

        ' The timer is switched off before anything else so that the setup runs only once.
        Timer1.Enabled = False

        iRetval = DisplayInit()
        ' After a failure only Cancel is re-enabled; OK stays disabled, so the user can only
        ' dismiss the dialog.
        If (iRetval <> 0) Then
            MsgBox(m_sLastError, , Text)
            btnCancel.Enabled = True
        End If

    End Sub

    Private Function DisplayInit() As Integer
        On Error GoTo ErrorHandler

        Dim iRetval As Integer

        ' The function returns 1 unless every step completes. On an error the handler keeps the 1
        ' and stores the message in m_sLastError for the timer to show.
        DisplayInit = 1

        InputPanel1.Enabled = False

        PlaceControls()


        btnOK.Enabled = False
        btnCancel.Enabled = False

        iRetval = FillImageFieldList()
        ' A failed fill leaves both buttons disabled here; the timer tick then re-enables Cancel.
        If (iRetval <> 0) Then Exit Function

        btnOK.Enabled = True
        btnCancel.Enabled = True

        DisplayInit = 0
        Exit Function

ErrorHandler:
        m_sLastError = "frmChooseImageField.DisplayInit: " & System.Convert.ToString(Err.Number) & " - " & Err.Description
        Exit Function
    End Function

    Private Sub PlaceControls()
        Dim lHeight As Long, lWidth As Long
        Dim lTop As Long, lLeft As Long

        Dim oTempDispForm As New MUGPDADisplayForm.clsMUGPDADisplayForm
        ' lTop comes from the shared helper, and the controls are stacked below it with 8-pixel
        ' gaps. For example, with lTop 26 the label goes to 34 and the list to 34 plus the label
        ' height plus 8.
        oTempDispForm.GetWorkingDimensions(Me, lTop, lLeft, lWidth, lHeight, InputPanel1)


        lblPrompt.Top = lTop + 8
        lstImageField.Top = lblPrompt.Top + lblPrompt.Height + 8
        btnCancel.Top = lstImageField.Top + lstImageField.Height + 8
        btnOK.Top = btnCancel.Top

        ' Processes pending window messages so the moved controls repaint before the list is
        ' filled.
        Application.DoEvents()

    End Sub

    Private Function FillImageFieldList() As Integer
        On Error GoTo ErrorHandler

        Dim ctlMe As Windows.Forms.ListBox
        Dim i As Long
        Dim iRetval As Integer
        Dim oField As clsField

        FillImageFieldList = 1

        ctlMe = lstImageField
        ctlMe.Items.Clear()

        ' The clsField objects themselves are added, so SelectedItem can later be cast straight
        ' back. If m_cImageFields is Nothing, the loop raises an error and the function returns 1.
        For Each oField In m_cImageFields
            ctlMe.Items.Add(oField)
        Next


        ' The first item is selected so that OK works at once. An empty collection leaves nothing
        ' selected, and OK then does nothing.
        If (m_cImageFields.Count > 0) Then
            ctlMe.SelectedIndex = 0
        End If

        FillImageFieldList = 0
        Exit Function

ErrorHandler:
        ' Execution falls out of the function here, keeping the return value of 1.
        m_sLastError = "frmChooseImageField.FillImageFieldList: " & System.Convert.ToString(Err.Number) & " - " & Err.Description
    End Function


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' With no selection the click is ignored and the dialog stays open.
        If (lstImageField.SelectedItem Is Nothing) Then Exit Sub

        m_oSelectedField = CType(lstImageField.SelectedItem, clsField)
        m_bOK = True

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_oSelectedField = Nothing
        m_bOK = False
        Me.Close()

    End Sub

    Private Sub frmChooseImageField_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Restores the input panel state saved in Load, whichever way the dialog was closed.
        InputPanel1.Enabled = m_bInputPanelEnabled
    End Sub
End Class
