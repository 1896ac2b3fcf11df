Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Opens connections to the module's PostgreSQL database and reads query results into tables.</summary>
    Friend Module Database

        Friend Function Open() As NpgsqlConnection
            Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Return connection
        End Function

        ''' <summary>Runs a query whose values are given as name, value pairs.</summary>
        Friend Function Query(ByVal sql As String, ByVal ParamArray nameValues() As Object) As DataTable
            Dim result As New DataTable
            Using connection As NpgsqlConnection = Open(), command As NpgsqlCommand = NewCommand(connection, Nothing, sql, nameValues)
                Using reader As NpgsqlDataReader = command.ExecuteReader()
                    result.Load(reader)
                End Using
            End Using
            Return result
        End Function

        ''' <summary>Runs a statement, within the transaction when one is given; returns the rows it changed.</summary>
        Friend Function Execute(ByVal connection As NpgsqlConnection, ByVal transaction As NpgsqlTransaction, ByVal sql As String, ByVal ParamArray nameValues() As Object) As Integer
            Using command As NpgsqlCommand = NewCommand(connection, transaction, sql, nameValues)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Private Function NewCommand(ByVal connection As NpgsqlConnection, ByVal transaction As NpgsqlTransaction, ByVal sql As String, ByVal nameValues() As Object) As NpgsqlCommand
            Dim result As New NpgsqlCommand(sql, connection, transaction)
            For i As Integer = 0 To nameValues.Length - 1 Step 2
                result.Parameters.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
            Return result
        End Function

    End Module

End Namespace
