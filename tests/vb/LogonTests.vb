''' <summary>
''' Drives the logon dialog of DorvaVia.clsDorvaVia through FormDriver. Each test queues handlers
''' that fill in or cancel a visible frmLogon or frmLogon2 and answer its message boxes, then calls
''' Display or Display2. Those calls do not return while the dialog is open, so the handlers must be
''' queued first, in the order of the showings the test expects, as in the four refused attempts
''' followed by a fifth. Display reports success through its argument as 1 or 0, and Display2
''' through its Boolean result. Dispose resets FormDriver after each test.
''' </summary>
Public Class LogonTests
    Implements IDisposable

    ''' <summary>
    ''' Text of every refusal message; the lockout test expects it for the fifth attempt too.
    ''' </summary>
    Private Const REFUSED As String = "Unable to logon. Please verify Username and Password"

    Public Sub Dispose() Implements IDisposable.Dispose
        FormDriver.Reset()
    End Sub

    Private Shared Function IsLogon(ByVal f As Form) As Boolean
        ' Either dialog name matches, but only while the form is visible.
        Return f.Visible AndAlso (f.Name = "frmLogon" OrElse f.Name = "frmLogon2")
    End Function

    ''' <summary>Fills the open logon dialog and presses OK.</summary>
    Private Shared Sub Enter(ByVal sUserName As String, ByVal sPassword As String, Optional ByVal iSite As Integer = -1)
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f)
                                                    FormDriver.Find(Of TextBox)(f, "txtUserName").Text = sUserName
                                                    FormDriver.Find(Of TextBox)(f, "txtPassword").Text = sPassword
                                                    ' -1 leaves the site the dialog chose; any other
                                                    ' value sets the combo index, e.g. 1 picks the
                                                    ' second listed site.
                                                    If iSite >= 0 Then FormDriver.Find(Of ComboBox)(f, "cboSite").SelectedIndex = iSite
                                                    FormDriver.Find(Of Button)(f, "btnOK").PerformClick()
                                                End Sub)
    End Sub

    Private Shared Sub Cancel()
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f) FormDriver.Find(Of Button)(f, "btnCancel").PerformClick())
    End Sub

    ''' <summary>
    ''' Display writes its outcome into the argument; the tests expect 1 after a good logon and 0
    ''' otherwise.
    ''' </summary>
    Private Shared Function Display(ByVal oLogon As DorvaVia.clsDorvaVia) As Integer
        Dim iSuccess As Integer = 0
        oLogon.Display(iSuccess)
        Return iSuccess
    End Function

    <Fact>
    Public Sub DisplayListsTheSitesAndLogsOnWithTheRightPassword()
        Dim sSites() As String = Nothing
        ' Registered before Enter's handler; it only reads the site list.
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f) sSites = FormDriver.Find(Of ComboBox)(f, "cboSite").Items.Cast(Of String).ToArray())
        Enter("officer", "badge123", 1)
        Dim oLogon As New DorvaVia.clsDorvaVia With {.CommURL = RemoteServer.URL}
        Assert.Equal(1, Display(oLogon))
        Assert.Equal({"Headquarters", "East Precinct", ""}, sSites)
        ' Index 1 selected "East Precinct", yet the stored Site is "EAST", not the listed text.
        Assert.Equal({"officer", "badge123", "EAST"}, {oLogon.UserName, oLogon.Password, oLogon.Site})
    End Sub

    <Fact>
    Public Sub WrongPasswordsAreRefusedAndAfterFourEvenTheRightOneIs()
        Dim oMessages As New List(Of Func(Of String))
        Dim sPasswordAfterFailure As String = Nothing
        ' Four wrong passwords, each followed by an answer queued for its refusal box.
        For i As Integer = 1 To 4
            Enter("officer", "wrong")
            oMessages.Add(FormDriver.AnswerMessage("Logon", DialogResult.OK))
        Next
        ' Sees the dialog after the refusals and reads the password box, which must have been
        ' cleared.
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f) sPasswordAfterFailure = FormDriver.Find(Of TextBox)(f, "txtPassword").Text)
        ' After four failures even the right password is refused; Cancel then closes the dialog
        ' and Display gives 0.
        Enter("officer", "badge123")
        oMessages.Add(FormDriver.AnswerMessage("Logon", DialogResult.OK))
        Cancel()
        Assert.Equal(0, Display(New DorvaVia.clsDorvaVia With {.CommURL = RemoteServer.URL}))
        Assert.Equal("", sPasswordAfterFailure)
        Assert.All(oMessages, Sub(m) Assert.Equal(REFUSED, m()))
    End Sub

    <Fact>
    Public Sub CancelGivesNoUserAndTheSiteWithABlankDescription()
        Cancel()
        ' Preset values are cleared on cancel, and Site falls back to "MOBILE".
        Dim oLogon As New DorvaVia.clsDorvaVia With {.CommURL = RemoteServer.URL, .UserName = "x", .Password = "y"}
        Assert.Equal(0, Display(oLogon))
        Assert.Equal({"", "", "MOBILE"}, {oLogon.UserName, oLogon.Password, oLogon.Site})
    End Sub

    <Fact>
    Public Sub UnreachableServerShowsTheErrorAndNoDialog()
        Dim bShown As Boolean
        Dim oMessage As Func(Of String) = FormDriver.AnswerMessage("Logon", DialogResult.OK)
        ' Closes the dialog if it ever appears; bShown staying False proves the server error ends
        ' Display before any dialog.
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f)
                                                    bShown = True
                                                    f.Close()
                                                End Sub)
        Assert.Equal(0, Display(New DorvaVia.clsDorvaVia With {.CommURL = RemoteServer.UNREACHABLE_URL}))
        Assert.StartsWith("clsMUGPDACommXML.ExecuteProcedure: ", oMessage())
        Assert.False(bShown)
    End Sub

    <Fact>
    Public Sub LocalShowsOnlyLocalAndCallsNoServer()
        Dim sSites() As String = Nothing
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f) sSites = FormDriver.Find(Of ComboBox)(f, "cboSite").Items.Cast(Of String).ToArray())
        Enter("officer", "badge123")
        ' With Local set, the unreachable URL is not reported; the list holds only "Local", and
        ' the result is 0 with a blank user and site.
        Dim oLogon As New DorvaVia.clsDorvaVia With {.CommURL = RemoteServer.UNREACHABLE_URL, .Local = True}
        Assert.Equal(0, Display(oLogon))
        Assert.Equal({"Local"}, sSites)
        Assert.Equal({"", ""}, {oLogon.UserName, oLogon.Site})
    End Sub

    <Fact>
    Public Sub Display2ReturnsTheTrimmedUserAndPassword()
        ' Leading and trailing spaces are entered to show that Display2 trims both values.
        Enter("  clerk ", " records1  ")
        Dim sUserName As String = "", sPassword As String = ""
        Assert.True(New DorvaVia.clsDorvaVia().Display2(sUserName, sPassword))
        Assert.Equal({"clerk", "records1"}, {sUserName, sPassword})
    End Sub

    <Fact>
    Public Sub Display2NoPasswordHidesThePassword()
        Dim bPasswordShown As Boolean = True
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f) bPasswordShown = FormDriver.Find(Of TextBox)(f, "txtPassword").Visible)
        Enter("clerk", "")
        Dim sUserName As String = "", sPassword As String = ""
        Assert.True(New DorvaVia.clsDorvaVia With {.NoPassword = True}.Display2(sUserName, sPassword))
        Assert.False(bPasswordShown)
        Assert.Equal("clerk", sUserName)
    End Sub

    <Fact>
    Public Sub Display2CancelLeavesTheArguments()
        Cancel()
        Dim sUserName As String = "clerk", sPassword As String = "old"
        Assert.False(New DorvaVia.clsDorvaVia().Display2(sUserName, sPassword))
        Assert.Equal({"clerk", "old"}, {sUserName, sPassword})
    End Sub

    <Fact>
    Public Sub Display2KeepsTheDialogOpenWithoutAUser()
        Dim bOpen As Boolean
        ' A user of only spaces is rejected without closing the dialog; the next handler finds the
        ' dialog still visible and cancels it.
        Enter("   ", "records1")
        FormDriver.WhenShown(AddressOf IsLogon, Sub(f)
                                                    bOpen = f.Visible
                                                    FormDriver.Find(Of Button)(f, "btnCancel").PerformClick()
                                                End Sub)
        Dim sUserName As String = "", sPassword As String = ""
        Assert.False(New DorvaVia.clsDorvaVia().Display2(sUserName, sPassword))
        Assert.True(bOpen)
    End Sub

End Class
