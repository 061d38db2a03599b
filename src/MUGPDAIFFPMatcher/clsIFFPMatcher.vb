Option Strict On
Option Explicit On

''' <summary>
''' The fingerprint matcher plug-in contract. Each operation returns 0 on success and 1 on
''' failure, with the reason in LastError.
''' </summary>
Public Interface clsIFFPMatcher
    Function InitMatcher() As Integer
    Function LastError() As String
    Function EnrollFingerFromFile(ByVal sFileName As String) As Integer
    Function LoadTemplateFromFile(ByVal sFileName As String) As Integer
    Function WriteTemplateToFile(ByVal sFileName As String) As Integer
    Function VerifyFingerFromFile(ByVal sFileName As String, ByRef bMatch As Boolean) As Integer
    Function VerifyTemplatesFromFiles(ByVal sFileName1 As String, ByVal sFileName2 As String, ByRef bMatch As Boolean) As Integer
End Interface
