''' <summary>
''' Where the database tests find the SQL Server stand-in (stubs/SqlServer, started before the tests).
''' </summary>
Public Module BaseDados

    Public ReadOnly Porta As String = If(Environment.GetEnvironmentVariable("SQLSTUB_PORT"), "14330")
    Public ReadOnly Ligacao As String = "Data Source=127.0.0.1," & Porta & ";Initial Catalog=Lanletia;User ID=sa;Password=sa;Encrypt=False;TrustServerCertificate=True;Persist Security Info=True"

    ''' <summary>A number no other test run uses, for keys of the rows a test creates.</summary>
    Public Function NumeroUnico() As Integer
        Return 100000 + (Guid.NewGuid().GetHashCode() And &H3FFFFFFF)
    End Function

End Module
