Imports System.IO

''' <summary>
''' The update installer: started from the staging folder that holds it, beside the staged files
''' and MUGPDAUpdate.txt (Process, Target, Executable). Waits for the application to end, moves
''' the staged files into Target and starts Executable again.
''' </summary>
Module modUpdate

    Function Main() As Integer
        On Error GoTo ErrorHandler

        Dim sDir As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        Dim sSelf As String = Reflection.Assembly.GetExecutingAssembly().Location
        Dim sSettings As String = Path.ChangeExtension(sSelf, "txt")
        Dim cValues As New Dictionary(Of String, String)
        Dim sLine As String
        Dim sFile As String
        Dim sTarget As String

        For Each sLine In File.ReadAllLines(sSettings)
            If InStr(sLine, "=") > 0 Then cValues(Trim(Left(sLine, InStr(sLine, "=") - 1))) = Trim(Mid(sLine, InStr(sLine, "=") + 1))
        Next

        Do While IsRunning(CInt(cValues("Process")))
            Threading.Thread.Sleep(250)
        Loop

        For Each sFile In Directory.GetFiles(sDir)
            If sFile <> sSelf And sFile <> sSettings Then
                sTarget = Path.Combine(cValues("Target"), Path.GetFileName(sFile))
                If File.Exists(sTarget) Then File.Delete(sTarget)
                File.Move(sFile, sTarget)
            End If
        Next

        Process.Start(cValues("Executable"), "")
        Return 0

ErrorHandler:
        Console.Error.WriteLine("Error (MUGPDAUpdate): " & Err.Number & " - " & Err.Description)
        Return 1
    End Function

    Private Function IsRunning(ByVal iProcess As Integer) As Boolean
        Try
            Return Not Process.GetProcessById(iProcess).HasExited
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

End Module
