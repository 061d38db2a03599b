''' <summary>
''' Drives dialogs for the tests: each queued step waits until a form that it accepts is open,
''' then acts on it (fills fields, PerformClick). Steps run in order from a timer on the test's
''' thread, which ticks while a dialog or message box runs its loop.
''' </summary>
Public Class FormDriver
    Private Shared ReadOnly m_oSteps As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private Shared m_oTimer As Timer

    ''' <summary>Queues a step for the first open form whose caption starts with sTitle.</summary>
    Public Shared Sub WhenShown(ByVal sTitle As String, ByVal oAct As Action(Of Form))
        WhenShown(Function(f) f.Visible AndAlso f.Text.StartsWith(sTitle), oAct)
    End Sub

    Public Shared Sub WhenShown(ByVal oAccept As Func(Of Form, Boolean), ByVal oAct As Action(Of Form))
        m_oSteps.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(oAccept, oAct))
        If m_oTimer Is Nothing Then
            m_oTimer = New Timer With {.Interval = 100}
            AddHandler m_oTimer.Tick, AddressOf Tick
        End If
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
        If m_oTimer IsNot Nothing Then m_oTimer.Enabled = False
    End Sub

    Public Shared Function MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    Private Shared Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        If m_oSteps.Count = 0 Then
            m_oTimer.Enabled = False
            Return
        End If
        Dim oStep = m_oSteps.Peek()
        For Each f As Form In Application.OpenForms
            If oStep.Key.Invoke(f) Then
                m_oSteps.Dequeue()
                oStep.Value.Invoke(f)
                Return
            End If
        Next
    End Sub

End Class
