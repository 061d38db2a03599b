''' <summary>
''' Drives dialogs for the tests: each queued step waits until a form that it accepts is open,
''' then acts on it (fills fields, PerformClick). Steps run in order from a timer on the test's
''' thread, which ticks while a dialog or message box runs its loop.
''' </summary>
Public Class FormDriver
    Private Shared ReadOnly m_oSteps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private Shared m_oTimer As Timer
    Private Shared m_oTimerThread As Threading.Thread
    Private Shared ReadOnly m_oSeen As New Dictionary(Of Form, DateTime)
    Private Shared m_dWaitingSince As DateTime

    ''' <summary>Queues a step for the first open form whose caption starts with sTitle.</summary>
    Public Shared Sub WhenShown(ByVal sTitle As String, ByVal oAct As Action(Of Form))
        WhenShown(Function(f) f.Visible AndAlso f.Text.StartsWith(sTitle), oAct)
    End Sub

    Public Shared Sub WhenShown(ByVal oAccept As Func(Of Form, Boolean), ByVal oAct As Action(Of Form))
        m_oSteps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(oAccept, oAct))
        ' A Forms timer ticks only in the message loop of the thread that made it.
        If m_oTimer Is Nothing OrElse m_oTimerThread IsNot Threading.Thread.CurrentThread Then
            m_oTimer = New Timer With {.Interval = 100}
            m_oTimerThread = Threading.Thread.CurrentThread
            AddHandler m_oTimer.Tick, AddressOf Tick
        End If
        If Not m_oTimer.Enabled Then m_dWaitingSince = DateTime.Now
        m_oTimer.Enabled = True
    End Sub

    ''' <summary>Queues an answer to the message box with this caption; returns its text.</summary>
    Public Shared Function AnswerMessage(ByVal sCaption As String, ByVal eAnswer As DialogResult) As Func(Of String)
        Dim sText As String = Nothing
        WhenShown(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm" AndAlso f.Text = sCaption,
                  Sub(f)
                      sText = MessageText(f)
                      f.DialogResult = eAnswer
                  End Sub)
        Return Function() sText
    End Function

    ''' <summary>Drops the steps left by a test that failed.</summary>
    Public Shared Sub Reset()
        m_oSteps.Clear()
        m_oSeen.Clear()
        If m_oTimer IsNot Nothing Then m_oTimer.Enabled = False
    End Sub

    ''' <summary>Raises a control's KeyDown for a key, as pressing it with the control focused.</summary>
    Public Shared Sub PressKey(ByVal oControl As Control, ByVal eKey As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, New Object() {New KeyEventArgs(eKey)})
    End Sub

    ''' <summary>Raises a control's Click, for controls without PerformClick.</summary>
    Public Shared Sub Click(ByVal oControl As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, New Object() {EventArgs.Empty})
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal f As Form, ByVal sName As String) As T
        Return CType(f.Controls.Find(sName, True)(0), T)
    End Function

    ' A test whose check throws on some other open form does not stop the driver.
    Private Shared Function Accepts(ByVal oAccept As Func(Of Form, Boolean), ByVal f As Form) As Boolean
        Try
            Return oAccept.Invoke(f)
        Catch
            Return False
        End Try
    End Function

    Public Shared Function MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    Private Shared Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        If m_oSteps.Count = 0 Then
            m_oTimer.Enabled = False
            Return
        End If
        Dim oStep = m_oSteps.Peek()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' A form is acted on once it has been open for 700 ms, so that its own start-up
            ' timers have run.
            If Accepts(oStep.Key, f) Then
                If Not m_oSeen.ContainsKey(f) Then m_oSeen(f) = DateTime.Now
                If (DateTime.Now - m_oSeen(f)).TotalMilliseconds >= 700 Then
                    m_oSteps.Dequeue()
                    m_oSeen.Clear()
                    m_dWaitingSince = DateTime.Now
                    ' Posted, so that a dialog the action opens runs its loop outside this tick.
                    f.BeginInvoke(oStep.Value, f)
                    Return
                End If
            End If
        Next
        ' A step that finds no form within 60 s fails the test instead of hanging it: the steps
        ' are dropped and every open dialog is closed.
        If (DateTime.Now - m_dWaitingSince).TotalSeconds > 60 Then
            Console.WriteLine("FormDriver: no form for a step; open: " & String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(f) f.Text)))
            Reset()
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If f.Modal Then f.Close()
            Next
        End If
    End Sub

End Class
