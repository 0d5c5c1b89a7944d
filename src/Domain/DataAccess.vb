Namespace Cylaza.Mediware.CAS.Domain

    ' Runs SQL against the database of the "CAS" connection string; values are passed as @p0, @p1, ...
    Public Class DataAccess

        ''' <summary>
        ''' Opens a new connection on each call; the caller owns the command and its connection and
        ''' must dispose both, as GetTable and Execute do.
        ''' </summary>
        Private Shared Function Command(ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Dim cmd As New NpgsqlCommand(sql, connection)
            For i As Integer = 0 To values.Length - 1
                ' Value i binds as @pi, so values(1) fills @p1; Nothing becomes DBNull and reaches
                ' the SQL as NULL.
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Shared Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            ' Disposing the command alone would not close its connection, so both are disposed.
            Using cmd As NpgsqlCommand = Command(sql, values), connection As NpgsqlConnection = cmd.Connection
                ' Load reads all rows before the connection closes, so the table stays usable
                ' afterwards.
                table.Load(cmd.ExecuteReader())
            End Using
            Return table
        End Function

        Public Shared Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd As NpgsqlCommand = Command(sql, values), connection As NpgsqlConnection = cmd.Connection
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
