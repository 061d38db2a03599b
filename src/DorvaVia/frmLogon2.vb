''' <summary>
''' A modal logon dialog. Display pre-fills the username and shows the form modally. Only when OK is
''' accepted does it return the trimmed username and password through its ByRef arguments. On load,
''' the clear-name link appears only if a name was supplied, and the password controls are hidden
''' when NoPassword is set. OK accepts any username that is not blank, and the menu items reuse the
''' button handlers.
''' </summary>
Public Class frmLogon2
    Inherits System.Windows.Forms.Form

    Private m_bOK As Boolean = False
    Private m_sUserName As String = ""
    Private m_sPassword As String = ""
    Private m_bNoPassword As Boolean = False

    Public Property NoPassword() As Boolean
        Get
            NoPassword = m_bNoPassword
        End Get
        Set(ByVal Value As Boolean)
            m_bNoPassword = Value
        End Set
    End Property

    Public Function Display(ByRef sUserName As String, ByRef sPassword As String) As Boolean
        Me.m_sUserName = sUserName
        Me.ShowDialog()
        ' If the dialog closes any way other than an accepted OK, the result is False and the
        ' caller's strings keep their values.
        Display = m_bOK
        If m_bOK Then
            sUserName = m_sUserName
            sPassword = m_sPassword
        End If
    End Function

    Private Sub frmLogon2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        txtUserName.Text = m_sUserName

        lnkClearUsername.Visible = (m_sUserName.Length > 0)

        ' NoPassword must be set before Display is called, because it is read only here as the
        ' form loads.
        If m_bNoPassword Then
            lblPassword.Visible = False
            txtPassword.Visible = False
        End If
    End Sub

    Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
        On Error GoTo ErrorHandler
        m_sUserName = Trim(txtUserName.Text)
        m_sPassword = Trim(txtPassword.Text)

        ' A blank or all-space username keeps the dialog open with no message, but an empty
        ' password is accepted.
        If m_sUserName = "" Then Exit Sub

        m_bOK = True
        Me.Close()

        Exit Sub
ErrorHandler:
        MsgBox("Error (" & Me.GetType.ToString & ".btnOK_Click): " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Me.Text)
        Exit Sub
    End Sub

    Private Sub lnkClearUsername_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lnkClearUsername.Click
        txtUserName.Text = ""
    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        m_bOK = False
        Me.Close()
    End Sub

    Private Sub mnuOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOK.Click
        btnOK.Focus()
        btnOK_Click(eventSender, eventArgs)
    End Sub

    Private Sub mnuCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCancel.Click
        btnCancel.Focus()
        btnCancel_Click(eventSender, eventArgs)
    End Sub
End Class
