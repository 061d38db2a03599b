' Stand-in for the device-management API (Intermec.DeviceManagement.SmartSystem): Get answers the
' fields of the Identity group that a query names from identity.txt (Field=Value lines) in the
' device folder.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Intermec.DeviceManagement.SmartSystem

    Public Class ITCSSErrors
        Public Const E_SS_SUCCESS As UInt32 = 0UI
        Public Const E_SS_NOT_FOUND As UInt32 = &HC1000002UI
        Public Const E_SS_BUFFER_TOO_SMALL As UInt32 = &HC1000004UI
    End Class

    Public Class ITCSSApi

        Public Function [Get](ByVal sQuery As String, ByVal sbReply As StringBuilder, ByRef iSize As Integer, ByVal iTimeout As Integer) As UInt32
            Dim sFile As String = DeviceFolder.PathOf("identity.txt")
            If Not File.Exists(sFile) Then Return ITCSSErrors.E_SS_NOT_FOUND
            Dim oValues As New Dictionary(Of String, String)
            For Each sLine As String In File.ReadAllLines(sFile)
                Dim iPos As Integer = sLine.IndexOf("="c)
                If iPos > 0 Then oValues(sLine.Substring(0, iPos).Trim()) = sLine.Substring(iPos + 1).Trim()
            Next
            Dim sReply As String = sQuery
            For Each oMatch As Match In Regex.Matches(sQuery, "<Field Name=""([^""]+)"">\s*</Field>")
                Dim sName As String = oMatch.Groups(1).Value
                If Not oValues.ContainsKey(sName) Then Return ITCSSErrors.E_SS_NOT_FOUND
                sReply = sReply.Replace(oMatch.Value, "<Field Name=""" & sName & """>" & oValues(sName) & "</Field>")
            Next
            If sReply.Length >= iSize Then Return ITCSSErrors.E_SS_BUFFER_TOO_SMALL
            sbReply.Length = 0
            sbReply.Append(sReply)
            iSize = sReply.Length
            Return ITCSSErrors.E_SS_SUCCESS
        End Function

    End Class

End Namespace
