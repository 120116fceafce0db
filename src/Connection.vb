Public Module Connection
    ''' <summary>
    ''' The SQL Server connection string every function opens; read from DB_CON, a caller may set it.
    ''' </summary>
    Public con As String = Environment.GetEnvironmentVariable("DB_CON")
End Module
