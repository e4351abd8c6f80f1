Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Runs SQL on the database that web.config's connection string "OPConnection" names. Values
    ''' go in as parameters @p0, @p1, … in the order given.
    ''' </summary>
    Friend Class DataAccess

        Public Shared Function OpenConnection() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("OPConnection").ConnectionString)
            con.Open()
            Return con
        End Function

        Public Shared Function NewCommand(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            ' A named table, so that the page can keep it in ViewState.
            Dim dt As New DataTable("Table")
            Using con As NpgsqlConnection = OpenConnection(), da As New NpgsqlDataAdapter(NewCommand(con, sql, values))
                da.Fill(dt)
            End Using
            Return dt
        End Function

    End Class
End Namespace
