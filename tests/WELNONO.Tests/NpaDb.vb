Imports Npgsql

''' <summary>Reads the site's database for the tests' checks.</summary>
Public Module NpaDb

    ''' <summary>
    ''' Runs one query on its own freshly opened connection and returns the first column of the
    ''' first row, which the tests compare against counts and values they expect.
    ''' </summary>
    Public Function DbValue(ByVal StrSql As String, ParamArray Values() As Object) As Object
        ' Port, database name and user each fall back to a fixed default when their environment
        ' variable is unset, because If with two arguments returns the second only when the first
        ' is Nothing.
        Dim StrConn As String = "Host=127.0.0.1;Port=" & If(Environment.GetEnvironmentVariable("NPA_DB_PORT"), "55432") & _
            ";Database=" & If(Environment.GetEnvironmentVariable("NPA_DB_NAME"), "welnono") & ";Username=" & If(Environment.GetEnvironmentVariable("NPA_DB_USER"), "welnono")
        Using objConn As New NpgsqlConnection(StrConn)
            objConn.Open()
            Using objCmd As New NpgsqlCommand(StrSql, objConn)
                For i As Integer = 0 To Values.Length - 1
                    ' Values become p0, p1 and so on in the order passed, so the SQL must refer to
                    ' them by those names and positions.
                    objCmd.Parameters.AddWithValue("p" & i, Values(i))
                Next
                Return objCmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
