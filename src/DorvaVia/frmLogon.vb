' Runs a site-and-credential logon dialog backed by stored procedures called through
' clsMUGPDACommXML. Display first loads the site list with SiteRetrieveAll unless Local is set,
' then shows the form modally. Load positions the controls and fills the site combo from the
' cached rows. OK checks the entered user and password against the chosen site with
' UserPasswordVerify. Results travel back only through the m_s fields and m_iSuccess, which
' Display copies into its ByRef arguments after ShowDialog returns. The connection properties must
' be set before Display, because GetSites and VerifyUser read them when they run.
Imports JalmeLio
Imports MUGPDACommXML

Public Class frmLogon

    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String
    Private m_sSite As String

    Private m_sUserName As String
    Private m_sPassword As String
    Private m_bLocal As Boolean

    Private m_oJalmeLio As New clsJalmeLio
    Private m_sLastError As String

    Private m_iSuccess As Integer
    ''' <summary>
    ''' Counts consecutive failed verifications; it is reset to zero by a successful OK, and once it
    ''' is above 3, VerifyUser stops calling the server.
    ''' </summary>
    Private m_iFailures As Integer

    ''' <summary>
    ''' Site columns and a flat row-major data array from SiteRetrieveAll; a cell is found as row
    ''' times m_lSiteNumColumns plus one of the column offsets below.
    ''' </summary>
    Private m_sSiteColumns() As String
    Private m_sSiteData() As String

    Private m_lSiteNumRows As Long = 0
    Private m_lSiteNumColumns As Long = 0
    ''' <summary>
    ''' Column offsets within a row, set by GetSites.
    ''' </summary>
    Private m_lSIIDId As Long
    Private m_lCodeId As Long
    Private m_lDescriptionId As Long
    Private m_lLocalGroupsId As Long
    Private m_lGlobalGroupsId As Long
    Private m_lLDAPId As Long

    Private m_bSiteWithOSSecurity As Boolean = False

    ''' <summary>
    ''' Input panel state at load time, restored when the form closes.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean

    Public Sub New()
        MyBase.new()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_sLastError = ""
        m_iSuccess = 0
        m_iFailures = 0

    End Sub

    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property
    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property
    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property
    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property
    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property
    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property
    Public Property Local() As Boolean
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Close()

    End Sub


    ''' <summary>
    ''' Outputs are written only on the two normal exits; if GetSites fails or an error is trapped,
    ''' the caller's ByRef values keep what they held.
    ''' </summary>
    Public Sub Display(ByRef sUserName As String, _
                       ByRef sPassword As String, _
                       ByRef sSite As String, _
                       ByRef iSuccess As Integer)

        On Error GoTo PROC_ERR

        ' Clear the results first so a cancelled dialog reports success 0 and empty strings.
        m_iSuccess = 0

        m_sUserName = ""
        m_sPassword = ""
        m_sSite = ""

        If Not m_bLocal Then

            If GetSites() <> 0 Then

                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub

            End If

            ' A single site with OS security skips the dialog entirely; the outputs take the field
            ' values as they stand at this point.
            If m_lSiteNumRows = 1 And m_bSiteWithOSSecurity Then

                sUserName = m_sUserName
                sPassword = m_sPassword
                sSite = m_sSite
                iSuccess = m_iSuccess
                Exit Sub

            End If

        End If

        ' ShowDialog blocks until OK or Cancel closes the form, so the fields read below already
        ' hold whatever btnOK_Click stored.
        Me.ShowDialog()
        sUserName = m_sUserName
        sPassword = m_sPassword
        sSite = m_sSite
        iSuccess = m_iSuccess

        Exit Sub

PROC_ERR:
        MsgBox("frmLogon.Display: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation, Me.Text)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns 0 on success and 1 on any failure, leaving the reason in m_sLastError for Display to
    ''' show; the default of 1 covers every early exit and the error handler.
    ''' </summary>
    Private Function GetSites() As Integer
        Dim oCommXML As clsMUGPDACommXML
        Dim lRetVal As Integer

        On Error GoTo PROC_ERR

        GetSites = 1

        oCommXML = New clsMUGPDACommXML
        With oCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lRetVal = .ExecuteProcedure("SiteRetrieveAll", _
                                        True, _
                                        False, _
                                        0, _
                                        Nothing)
        End With
        If lRetVal <> 0 Then
            m_sLastError = oCommXML.LastError
            Exit Function
        End If

        m_sSiteColumns = oCommXML.Columns
        m_sSiteData = oCommXML.Data
        m_lSiteNumRows = oCommXML.NumRows
        ' UBound of the column array is used as the row stride for every cell lookup in
        ' m_sSiteData.
        m_lSiteNumColumns = UBound(m_sSiteColumns)

        ' An empty result is treated as a failure even though the call itself succeeded.
        If m_lSiteNumRows = 0 Then
            m_sLastError = "No sites or access denied"
            Exit Function
        End If

        ' Subtracting one turns each FindIndex result into the offset used inside a row; for
        ' example, with a stride of 4 and Code at offset 1, row 2's code sits at 2 * 4 + 1 = 9.
        m_lSIIDId = FindIndex(m_sSiteColumns, "SI_ID") - 1
        m_lCodeId = FindIndex(m_sSiteColumns, "Code") - 1
        m_lDescriptionId = FindIndex(m_sSiteColumns, "Description") - 1
        m_lLocalGroupsId = FindIndex(m_sSiteColumns, "LocalGroup") - 1
        m_lGlobalGroupsId = FindIndex(m_sSiteColumns, "GlobalGroup") - 1
        m_lLDAPId = FindIndex(m_sSiteColumns, "LDAP") - 1


        GetSites = 0

        Exit Function

PROC_ERR:
        m_sLastError = "frmLogon.GetSites: " & Err.Number & " - " & Err.Description

    End Function

    Private Sub frmLogon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo PROC_ERR

        ' Remember the panel's state so frmLogon_Closing can restore it after the form enables the
        ' panel.
        m_bInputPanelEnabled = InputPanel1.Enabled
        InputPanel1.Enabled = True

        ' The order matters: controls are positioned, then cleared, then the site combo is filled
        ' from the rows GetSites already cached.
        PlaceControls()

        ClearForm()

        FillSites()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        MsgBox("frmLogon.Load: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation, Me.Text)

        Exit Sub

    End Sub

    Private Sub PlaceControls()

        Dim lWidth As Long, _
            lLeft As Long, _
            lTop As Long, _
            lHeight As Long
        Dim oDisplayForm As MUGPDADisplayForm.clsMUGPDADisplayForm

        oDisplayForm = New MUGPDADisplayForm.clsMUGPDADisplayForm
        ' GetWorkingDimensions fills the four ByRef values; only lTop is used below to stack the
        ' rows.
        oDisplayForm.GetWorkingDimensions(Me, lTop, lLeft, lWidth, lHeight, InputPanel1)

        ' Each row sits 8 pixels below the previous one; with lTop 0 and 20-pixel text boxes, user
        ' name lands at 8, password at 36 and the site combo at 64.
        txtUserName.Top = lTop + 8
        lblUserName.Top = txtUserName.Top
        txtPassword.Top = (txtUserName.Top + txtUserName.Height) + 8
        lblPassword.Top = txtPassword.Top
        cboSite.Top = (txtPassword.Top + txtPassword.Height) + 8
        lblSite.Top = cboSite.Top
        btnCancel.Top = cboSite.Top + cboSite.Height + 8
        btnOK.Top = btnCancel.Top

        ' Process pending messages so the repositioned controls are drawn before loading
        ' continues.
        Application.DoEvents()

    End Sub

    Private Sub ClearForm()

        txtUserName.Text = ""
        txtPassword.Text = ""
        cboSite.Items.Clear()

    End Sub

    Private Sub FillSites()

        On Error GoTo PROC_ERR

        ' Local mode shows one fixed entry and leaves the credential fields as they are.
        If m_bLocal Then
            cboSite.Items.Insert(0, "Local")
            cboSite.SelectedIndex = 0

            Exit Sub
        End If

        If m_lSiteNumRows < 1 Then
            Exit Sub
        End If

        Dim Index As Long
        ' Combo index equals row index, which btnOK_Click and VerifyUser rely on to map
        ' SelectedIndex back to a row's Code.
        For Index = 0 To m_lSiteNumRows - 1
            Dim sValue As String = m_sSiteData((Index * m_lSiteNumColumns) + m_lDescriptionId)
            ' A row with a blank description still gets a combo entry, and its code is stored in
            ' Site.
            If Len(Trim(sValue)) <= 0 Then
                Site = m_sSiteData((Index * m_lSiteNumColumns) + m_lCodeId)
            End If
            cboSite.Items.Insert(Index, sValue)
        Next Index
        cboSite.SelectedIndex = 0

        ' With OS security, the user name and password boxes are hidden and disabled, so their
        ' cleared text is what gets verified.
        If Not m_bSiteWithOSSecurity Then
            lblUserName.Visible = True
            lblPassword.Visible = True
            txtUserName.Visible = True
            txtUserName.Enabled = True
            txtPassword.Visible = True
            txtPassword.Enabled = True
            txtUserName.Focus()
        Else
            lblUserName.Visible = False
            lblPassword.Visible = False
            txtUserName.Visible = False
            txtUserName.Enabled = False
            txtPassword.Visible = False
            txtPassword.Enabled = False
        End If

        Exit Sub

PROC_ERR:
        m_sLastError = "frmLogon.FillSites: " & Err.Number & " - " & Err.Description

    End Sub

    ''' <summary>
    ''' The status message is hidden on every exit path, including the error handler, before any
    ''' message box appears.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim bVerified As Boolean

        On Error GoTo PROC_ERR

        m_oJalmeLio.DisplayStatus(Me.Text, "Verifying Logon")

        If Not m_bLocal Then

            If VerifyUser(bVerified) <> 0 Then

                m_oJalmeLio.HideStatus()
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)

                Exit Sub

            End If

            ' A rejected logon clears only the password and raises the failure count; the form
            ' stays open for another try.
            If Not bVerified Then

                txtPassword.Text = ""
                m_iFailures = m_iFailures + 1

                m_oJalmeLio.HideStatus()
                MsgBox("Unable to logon. Please verify Username and Password", MsgBoxStyle.OkOnly, Me.Text)

                Exit Sub

            End If

        End If

        m_oJalmeLio.HideStatus()

        ' In Local mode nothing is stored and m_iSuccess stays 0, so the caller sees the same
        ' result as Cancel.
        If Not m_bLocal Then

            m_sUserName = txtUserName.Text
            m_sPassword = txtPassword.Text
            ' The site result is the selected row's Code column, not the description shown in the
            ' combo.
            m_sSite = m_sSiteData((cboSite.SelectedIndex * m_lSiteNumColumns) + m_lCodeId)
            m_iSuccess = 1
            m_iFailures = 0
        End If

        Me.Close()

        Exit Sub

PROC_ERR:
        m_oJalmeLio.HideStatus()
        MsgBox("frmLogon.btnOK_Click: " & Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation, Me.Text)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns 0 whenever the check completed, with bVerified saying whether the logon was
    ''' accepted; 1 comes only from the error handler.
    ''' </summary>
    Private Function VerifyUser(ByRef bVerified As Boolean) As Integer

        Dim oParams As Collection, _
                oParam As clsCommDBParam, _
                lRetVal As Integer
        Dim oCommXML As clsMUGPDACommXML

        On Error GoTo PROC_ERR

        VerifyUser = 1
        bVerified = False

        ' After four failed attempts the server is no longer asked, and every further OK reports
        ' an unverified logon.
        If m_iFailures > 3 Then

            VerifyUser = 0

            Exit Function

        End If

        If cboSite.Items.Count < 1 Then
            VerifyUser = 0

            Exit Function
        End If

        oParams = New Collection

        ' The three parameters go in the order LocationCode, UserName, Password, matching the
        ' count of 3 passed to ExecuteProcedure.
        oParam = New clsCommDBParam("LocationCode", 1, False, m_sSiteData((cboSite.SelectedIndex * m_lSiteNumColumns) + m_lCodeId), Nothing, False)
        oParams.Add(oParam)

        oParam = New clsCommDBParam("UserName", 2, False, txtUserName.Text, Nothing, False)
        oParams.Add(oParam)

        oParam = New clsCommDBParam("Password", 3, False, txtPassword.Text, Nothing, False)
        oParams.Add(oParam)

        oCommXML = New clsMUGPDACommXML

        With oCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lRetVal = .ExecuteProcedure("UserPasswordVerify", _
                                        False, _
                                        True, _
                                        3, _
                                        oParams)
            ' A call failure is shown but not returned; the ReturnValue check below still decides
            ' the outcome.
            If lRetVal <> 0 Then

                MsgBox(oCommXML.LastError, MsgBoxStyle.OkOnly, Me.Text)

            End If
        End With

        ' Only a return value of exactly "0" counts as a verified logon.
        If String.Compare(oCommXML.ReturnValue, "0") <> 0 Then

            VerifyUser = 0

            Exit Function

        End If

        bVerified = True
        VerifyUser = 0

        Exit Function

PROC_ERR:
        m_sLastError = "frmLogon.VerifyUser: " & Err.Number & " - " & Err.Description
        MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)

        Exit Function

    End Function

    ''' <summary>
    ''' Restores the input panel to its load-time state, whether the form closes through OK or
    ''' Cancel.
    ''' </summary>
    Private Sub frmLogon_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        InputPanel1.Enabled = m_bInputPanelEnabled

    End Sub
End Class
