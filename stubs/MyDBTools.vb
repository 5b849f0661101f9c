' Stand-in for the maker's MyDBTools library. PostgreSQL stands in for SQL Server: the page's
' T-SQL goes to Npgsql with its bracketed names [x] turned into "x", and nothing else rewritten.
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace MyDBTools

    Public Class DBBaseTool
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Class

    Public Class DBSQLTool
        Public Shared Function GetSqlParameter(name As String, value As Object, type As SqlDbType) As SqlParameter
            Dim parameter As New SqlParameter(name, type)
            parameter.Value = value
            Return parameter
        End Function

        ''' <summary>Runs the query on the database of the connection string "DBConn" in Web.config.</summary>
        Public Shared Function GetDBTable(sql As String, parameters As DBBaseTool.ParameterCollection) As DataTable
            Dim table As New DataTable
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("DBConn").ConnectionString)
                Using cmd As New NpgsqlCommand(Regex.Replace(sql, "\[([^\]]*)\]", """$1"""), conn)
                    For Each parameter As SqlParameter In parameters
                        Dim npgParameter As New NpgsqlParameter(parameter.ParameterName, If(parameter.Value, DBNull.Value))
                        npgParameter.DbType = parameter.DbType
                        cmd.Parameters.Add(npgParameter)
                    Next
                    Using adapter As New NpgsqlDataAdapter(cmd)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
            Return table
        End Function

        ''' <summary>
        ''' SELECT * of the table in the given order, filtered on each column whose value is not
        ''' Nothing, 0 or -1: the data tools' calls pass those for "any".
        ''' </summary>
        Friend Shared Function GetFilteredTable(tableName As String, orderBy As String, columns As String(), values As Object()) As DataTable
            Dim sql As New Text.StringBuilder("SELECT * FROM " & tableName & " WHERE 1 = 1")
            Dim parameters As New DBBaseTool.ParameterCollection
            For i As Integer = 0 To columns.Length - 1
                If values(i) Is Nothing OrElse (TypeOf values(i) Is Integer AndAlso (CInt(values(i)) = 0 OrElse CInt(values(i)) = -1)) Then Continue For
                sql.Append(" AND [" & columns(i) & "] = @p" & i)
                parameters.Add(New SqlParameter("@p" & i, values(i)))
            Next
            Return GetDBTable(sql.Append(" ORDER BY " & orderBy).ToString, parameters)
        End Function
    End Class

End Namespace
