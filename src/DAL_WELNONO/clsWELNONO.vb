Imports System.Configuration
Imports Npgsql

Namespace DAL_WELNONO

    ''' <summary>
    ''' The database access every other class shares: the one place that opens connections.
    ''' The connection string is "WELNONO" in web.config; the environment variable NPA_DB_PORT,
    ''' set by the start command, overrides its port. Values always travel as parameters
    ''' @p0, @p1, ... in the order they are given.
    ''' </summary>
    Public Class clsWELNONO

        Private Shared Function FnConnString() As String
            Dim objBuilder As New NpgsqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings("WELNONO").ConnectionString)
            Dim strPort As String = Environment.GetEnvironmentVariable("NPA_DB_PORT")
            If strPort <> "" Then objBuilder.Port = CInt(strPort)
            Return objBuilder.ConnectionString
        End Function

        Private Shared Function FnCommand(ByVal objConn As NpgsqlConnection, ByVal StrSql As String, ByVal Values() As Object) As NpgsqlCommand
            Dim objCmd As New NpgsqlCommand(StrSql, objConn)
            For i As Integer = 0 To Values.Length - 1
                objCmd.Parameters.AddWithValue("p" & i, If(Values(i), DBNull.Value))
            Next
            Return objCmd
        End Function

        ''' <summary>Runs a query and returns its rows.</summary>
        Public Function FnGetDataTable(ByVal StrSql As String, ByVal ParamArray Values() As Object) As DataTable
            Using objConn As New NpgsqlConnection(FnConnString())
                objConn.Open()
                Dim objTable As New DataTable("Table")
                Using objAdapter As New NpgsqlDataAdapter(FnCommand(objConn, StrSql, Values))
                    objAdapter.Fill(objTable)
                End Using
                Return objTable
            End Using
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Function FnGetValue(ByVal StrSql As String, ByVal ParamArray Values() As Object) As Object
            Dim objTable As DataTable = FnGetDataTable(StrSql, Values)
            If objTable.Rows.Count = 0 OrElse IsDBNull(objTable.Rows(0)(0)) Then Return Nothing
            Return objTable.Rows(0)(0)
        End Function

        ''' <summary>Runs the statements in one transaction; returns the rows each one touched.</summary>
        Public Function FnExecute(ByVal ParamArray Statements()() As Object) As Integer()
            Dim intRows(Statements.Length - 1) As Integer
            Using objConn As New NpgsqlConnection(FnConnString())
                objConn.Open()
                Using objTran As NpgsqlTransaction = objConn.BeginTransaction()
                    For i As Integer = 0 To Statements.Length - 1
                        Dim arrStmt() As Object = Statements(i)
                        Dim arrValues(arrStmt.Length - 2) As Object
                        Array.Copy(arrStmt, 1, arrValues, 0, arrValues.Length)
                        intRows(i) = FnCommand(objConn, CStr(arrStmt(0)), arrValues).ExecuteNonQuery()
                    Next
                    objTran.Commit()
                End Using
            End Using
            Return intRows
        End Function

        ''' <summary>One statement for FnExecute: the SQL followed by its values.</summary>
        Public Shared Function FnStmt(ByVal StrSql As String, ByVal ParamArray Values() As Object) As Object()
            Dim arrStmt(Values.Length) As Object
            arrStmt(0) = StrSql
            Values.CopyTo(arrStmt, 1)
            Return arrStmt
        End Function

    End Class

End Namespace
