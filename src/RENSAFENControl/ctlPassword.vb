''' <summary>
''' The password box of the logon forms: a text box that shows each typed character as "*".
''' </summary>
Public Class ctlPassword
    Inherits TextBox

    Public Sub New()
        MyBase.New()
        PasswordChar = "*"c
    End Sub

End Class
