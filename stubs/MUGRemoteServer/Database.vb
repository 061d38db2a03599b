' The stand-in server's SQLite database (Mono.Data.Sqlite over Debian's libsqlite3), in memory.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>The columns and rows of the last SELECT of a script.</summary>
Public Class SqlResult
    Public Columns As New List(Of String)
    Public Rows As New List(Of Object())

    ''' <summary>The value of a column of the first row (Nothing for NULL), or False when absent.</summary>
    Public Function TryFirst(ByVal sColumn As String, ByRef oValue As Object) As Boolean
        Dim i As Integer = Columns.FindIndex(Function(s) String.Equals(s, sColumn, StringComparison.OrdinalIgnoreCase))
        If i < 0 Or Rows.Count = 0 Then Return False
        oValue = If(IsDBNull(Rows(0)(i)), Nothing, Rows(0)(i))
        Return True
    End Function
End Class

Module Database

    Private m_oConnection As SqliteConnection
    Private m_sFolder As String

    ''' <summary>Builds a fresh database from every *.sql of sFolder, in name order.</summary>
    Public Sub Open(ByVal sFolder As String)
        m_sFolder = sFolder
        m_oConnection = New SqliteConnection("Data Source=:memory:")
        m_oConnection.Open()
        Dim sFiles() As String = Directory.GetFiles(sFolder, "*.sql")
        Array.Sort(sFiles, StringComparer.Ordinal)
        For Each sFile As String In sFiles
            Run(File.ReadAllText(sFile), Nothing)
        Next
    End Sub

    ''' <summary>The script of stored procedure sName (sql/procs/sName.sql), or Nothing.</summary>
    Public Function ProcedureText(ByVal sName As String) As String
        If sName Is Nothing OrElse Not Regex.IsMatch(sName, "^\w+$") Then Return Nothing
        Dim sFile As String = Path.Combine(m_sFolder, "procs", sName & ".sql")
        Return If(File.Exists(sFile), File.ReadAllText(sFile), Nothing)
    End Function

    ''' <summary>
    ''' Runs every statement of sSql, each @Name bound to oParams("Name") (case-insensitive; NULL
    ''' when not given), and returns the last SELECT's columns and rows.
    ''' </summary>
    Public Function Run(ByVal sSql As String, ByVal oParams As IDictionary(Of String, Object)) As SqlResult
        Dim oResult As New SqlResult
        Using oCommand As New SqliteCommand(sSql, m_oConnection)
            For Each oName As Match In Regex.Matches(sSql, "@(\w+)")
                Dim sName As String = oName.Groups(1).Value
                If oCommand.Parameters.Contains("@" & sName) Then Continue For
                Dim oValue As Object = Nothing
                If oParams IsNot Nothing Then
                    For Each oPair In oParams
                        If String.Equals(oPair.Key, sName, StringComparison.OrdinalIgnoreCase) Then oValue = oPair.Value
                    Next
                End If
                oCommand.Parameters.AddWithValue("@" & sName, If(oValue, DBNull.Value))
            Next
            Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                Do
                    If oReader.FieldCount > 0 Then
                        oResult = New SqlResult
                        For i As Integer = 0 To oReader.FieldCount - 1
                            oResult.Columns.Add(oReader.GetName(i))
                        Next
                        While oReader.Read()
                            Dim oRow(oReader.FieldCount - 1) As Object
                            oReader.GetValues(oRow)
                            oResult.Rows.Add(oRow)
                        End While
                    End If
                Loop While oReader.NextResult()
            End Using
        End Using
        Return oResult
    End Function

End Module
