Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Connections to the database that web.config names ("CAS"), and commands and tables on them.</summary>
    Public Class DataAccess
        Public Shared Function OpenConnection() As SqliteConnection
            Dim con As New SqliteConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            con.Open()
            Return con
        End Function

        ''' <param name="parameters">Names and values in turn: "@name", value, ...</param>
        Private Shared Function CreateCommand(ByVal con As SqliteConnection, ByVal sql As String, ByVal ParamArray parameters() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = con.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To parameters.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Shared Function GetTable(ByVal sql As String, ByVal ParamArray parameters() As Object) As DataTable
            Dim dt As New DataTable
            ' Not DataTable.Load: it makes constraints of the reader's keys, and a join reports each table's key as unique.
            Using con As SqliteConnection = OpenConnection(), cmd As SqliteCommand = CreateCommand(con, sql, parameters), adapter As New SqliteDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        Public Shared Sub Execute(ByVal con As SqliteConnection, ByVal sql As String, ByVal ParamArray parameters() As Object)
            Using cmd As SqliteCommand = CreateCommand(con, sql, parameters)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class
End Namespace
