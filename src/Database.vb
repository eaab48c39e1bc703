''' <summary>
''' Runs SQL against the connection string "DataConnection" in web.config, through the provider that it
''' names. Parameters are given as name and value pairs: "@Name", value, ...
''' </summary>
Friend NotInheritable Class Database

    ''' <summary>
    ''' Each call opens a new connection through the provider factory that DataConnection's
    ''' ProviderName names. The caller owns the connection and must dispose it, as every method here
    ''' does with Using.
    ''' </summary>
    Friend Shared Function OpenConnection() As DbConnection

        Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("DataConnection")
        Dim connection As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
        connection.ConnectionString = settings.ConnectionString
        connection.Open()
        Return connection

    End Function

    Friend Shared Function CreateCommand(ByVal connection As DbConnection, ByVal sql As String, ByVal ParamArray parameters() As Object) As DbCommand

        Dim command As DbCommand = connection.CreateCommand()
        command.CommandText = sql
        ' Parameters come as name and value pairs, so i steps over the names. For example, ("@A",
        ' 1, "@B", Nothing) gives @A = 1 and @B = NULL. An odd count makes parameters(i + 1) run
        ' past the end of the array.
        For i As Integer = 0 To parameters.Length - 1 Step 2
            Dim parameter As DbParameter = command.CreateParameter()
            parameter.ParameterName = parameters(i)
            parameter.Value = If(parameters(i + 1), DBNull.Value)
            command.Parameters.Add(parameter)
        Next
        Return command

    End Function

    Friend Shared Sub Execute(ByVal sql As String, ByVal ParamArray parameters() As Object)
        Using connection As DbConnection = OpenConnection()
            CreateCommand(connection, sql, parameters).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query returns no rows.
    ''' </summary>
    Friend Shared Function QueryValue(ByVal sql As String, ByVal ParamArray parameters() As Object) As Object
        Using connection As DbConnection = OpenConnection()
            Return CreateCommand(connection, sql, parameters).ExecuteScalar()
        End Using
    End Function

    Friend Shared Function QueryTable(ByVal sql As String) As DataTable
        Dim table As New DataTable()
        Using connection As DbConnection = OpenConnection()
            ' The reader is drained into the table before the Usings close it and the connection,
            ' so the returned table outlives both.
            Using reader As DbDataReader = CreateCommand(connection, sql).ExecuteReader()
                table.Load(reader)
            End Using
        End Using
        Return table
    End Function

End Class
