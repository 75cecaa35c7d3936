Imports Npgsql

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Runs SQL against the BloodBank connection string; values bind to @p0, @p1, ... in order.</summary>
    Friend Module Database

        ''' <summary>
        ''' Returns an already opened connection; the caller owns it and disposes it, as Query and
        ''' the save do with Using.
        ''' </summary>
        Friend Function Connect() As NpgsqlConnection
            Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("BloodBank").ConnectionString)
            connection.Open()
            Return connection
        End Function

        Friend Function Command(ByVal connection As NpgsqlConnection, ByVal transaction As NpgsqlTransaction, ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, connection, transaction)
            For i As Integer = 0 To values.Length - 1
                ' Names follow position, so values(0) binds @p0; a Nothing value is sent as
                ' DBNull.Value, which stores SQL NULL.
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using connection As NpgsqlConnection = Connect()
                Dim table As New DataTable
                ' The adapter fills from the open connection; the DataTable keeps its rows in
                ' memory, so it stays usable after Using closes the connection.
                Call New NpgsqlDataAdapter(Command(connection, Nothing, sql, values)).Fill(table)
                Return table
            End Using
        End Function

    End Module

End Namespace
