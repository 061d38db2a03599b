''' <summary>
''' Examples of the logon dialogs (DorvaVia) against the remote-server stand-in. Nobody types
''' under Xvfb, so a timer fills the dialog as a person would and presses OK.
''' </summary>
Module Logon

    Private Const DEFAULT_URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"

    ''' <summary>
    ''' Runs oAct once on the first visible form named sName, from a timer, when it has been open
    ''' for a tick (its Load has run).
    ''' </summary>
    Private Sub WhenShown(ByVal sName As String, ByVal oAct As Action(Of Form))
        Dim oTimer As New Timer With {.Interval = 300}
        Dim oSeen As Form = Nothing
        AddHandler oTimer.Tick, Sub()
                                    Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Visible AndAlso o.Name = sName)
                                    If f IsNot Nothing AndAlso f Is oSeen Then
                                        oTimer.Stop()
                                        f.BeginInvoke(oAct, f)
                                    End If
                                    oSeen = f
                                End Sub
        oTimer.Start()
    End Sub

    Private Function Field(Of T As Control)(ByVal f As Form, ByVal sName As String) As T
        Return CType(f.Controls.Find(sName, True)(0), T)
    End Function

    ' Display: lists the sites from SiteRetrieveAll, logs on at the second one (East Precinct).
    ' A refused logon shows its message box; it is answered and the dialog cancelled.
    Function Display(ByVal sUserName As String, ByVal sPassword As String) As Integer
        Dim oLogon As New DorvaVia.clsDorvaVia With {.CommURL = DEFAULT_URL}
        Dim iSuccess As Integer = 0
        WhenShown("frmLogon", Sub(f)
                                  Dim cboSite As ComboBox = Field(Of ComboBox)(f, "cboSite")
                                  For Each sSite As String In cboSite.Items
                                      Console.WriteLine("Site: """ & sSite & """")
                                  Next
                                  Field(Of TextBox)(f, "txtUserName").Text = sUserName
                                  Field(Of TextBox)(f, "txtPassword").Text = sPassword
                                  cboSite.SelectedIndex = 1
                                  Console.WriteLine("Logging on as " & sUserName & " at " & CStr(cboSite.SelectedItem))
                                  WhenShown("", Sub(m)
                                                    Console.WriteLine("Message: " & CStr(m.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(m)))
                                                    m.Close()
                                                    WhenShown("frmLogon", Sub(g) Field(Of Button)(g, "btnCancel").PerformClick())
                                                End Sub)
                                  Field(Of Button)(f, "btnOK").PerformClick()
                              End Sub)
        oLogon.Display(iSuccess)
        Console.WriteLine("iSuccess " & iSuccess & ", user """ & oLogon.UserName & """, site """ & oLogon.Site & """")
        Return If(iSuccess = 1, 0, 1)
    End Function

    ' Display2: user name and password only; they come back trimmed.
    Function Display2(ByVal sUserName As String, ByVal sPassword As String) As Integer
        Dim sUser As String = "", sPass As String = ""
        WhenShown("frmLogon2", Sub(f)
                                   Field(Of TextBox)(f, "txtUserName").Text = "  " & sUserName & "  "
                                   Field(Of TextBox)(f, "txtPassword").Text = sPassword & " "
                                   Field(Of Button)(f, "btnOK").PerformClick()
                               End Sub)
        Dim bOK As Boolean = New DorvaVia.clsDorvaVia().Display2(sUser, sPass)
        Console.WriteLine("Display2 " & bOK & ", user """ & sUser & """, password """ & sPass & """")
        Return If(bOK, 0, 1)
    End Function

End Module
