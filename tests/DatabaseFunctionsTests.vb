Imports ObdaBex.Database
Imports ObdaBex.Database.Types

Public Class DatabaseFunctionsTests

    ''' <summary>
    ''' Of the three inputs, the Nothing entry is skipped, which leaves two SqlParameters. NUMBER
    ''' maps to Float and GUID to UniqueIdentifier, and the value and the Output direction are
    ''' carried over.
    ''' </summary>
    <Fact>
    Public Sub ParametersToSQL_DropsNothingAndMapsTypes()
        Assert.Null(ObdaBex.Database.Functions.ParametersToSQL(Nothing))
        Dim out As New DatabaseLayerParameter("@id", DatabaseLayerDBType.GUID) With {.Direction = ParameterDirection.Output}
        Dim res = ObdaBex.Database.Functions.ParametersToSQL({New DatabaseLayerParameter("@n", DatabaseLayerDBType.NUMBER) With {.Value = 2.5}, Nothing, out})
        Assert.Equal(2, res.Length)
        Assert.Equal(SqlDbType.Float, res(0).SqlDbType)
        Assert.Equal(2.5, res(0).Value)
        Assert.Equal(SqlDbType.UniqueIdentifier, res(1).SqlDbType)
        Assert.Equal(ParameterDirection.Output, res(1).Direction)
    End Sub

    <Fact>
    Public Sub ParseQuery_RewritesColonNamesAndOracleWords()
        Dim sql = "SELECT NVL(a,0) || b FROM t WHERE id = :ID AND d < SYSDATE"
        Dim p() As DatabaseLayerParameter = {New DatabaseLayerParameter(":id", DatabaseLayerDBType.VARCHAR), New DatabaseLayerParameter("@x", DatabaseLayerDBType.VARCHAR)}
        ObdaBex.Database.Functions.ParseQuery(sql, p)
        Assert.Equal("SELECT ISNULL(a,0) + b FROM t WHERE id = @id AND d < GETDATE()", sql)
        Assert.Equal("@id", p(0).ParameterName)
        Assert.Equal("@x", p(1).ParameterName)
    End Sub

End Class
