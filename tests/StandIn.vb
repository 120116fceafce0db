''' <summary>
''' Starts the SQL Server stand-in once for all the tests, with the schema and the tests' own data,
''' and points the library's con at it.
''' </summary>
Public Class StandIn
    Public Sub New()
        Dim server As New SqlServerStandIn({"schema.sql", "data.sql"}.Select(Function(f) IO.Path.Combine(AppContext.BaseDirectory, f)), 0)
        con = $"Data Source=127.0.0.1,{server.Port};User ID=sa;Password=any;Encrypt=False"
    End Sub

    ''' <summary>Runs plain SQL, as a test reads a table back, and returns the first value.</summary>
    Public Shared Function Query(sql As String) As Object
        Using connection As New SqlConnection(con)
            connection.Open()
            Return New SqlCommand(sql, connection).ExecuteScalar()
        End Using
    End Function
End Class

<CollectionDefinition("database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of StandIn)
End Class
