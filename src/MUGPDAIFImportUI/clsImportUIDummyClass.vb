' Defines a class whose only method does nothing but return 0.
Option Strict On
Option Explicit On

Public Class clsImportUIDummyClass
    Public Function ImportUIDummyFunc() As Integer
        Return 0
    End Function
End Class
