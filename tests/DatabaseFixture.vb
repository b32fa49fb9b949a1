Imports ObdaBex.Database

''' <summary>
''' A DatabaseLayer on the SQL Server stand-in (stubs/SqlServer/start.sh, which test.sh runs) with
''' the program's schema loaded afresh.
''' </summary>
Public Class DatabaseFixture

    Public Shared ReadOnly ConnectionString As String =
        "Data Source=127.0.0.1," & If(Environment.GetEnvironmentVariable("LDS_SQL_PORT"), "14330") & ";User ID=lds;Password=lds;Initial Catalog=odvjetnik"

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Public Shared Function Connect() As DatabaseLayer
        Dim db As New DatabaseLayer(DatabaseLayer.eDatabaseType.SQLSERVER)
        db.PrimaryKeyDBType = Types.DatabaseLayerDBType.GUID
        db.PrimaryKeyName = "guid"
        db.Connect(ConnectionString)
        Return db
    End Function

    Public Shared Function LoadSchema() As DatabaseLayer
        Dim db = Connect()
        db.ExecuteSQL("DROP TABLE IF EXISTS users, config, signer_group, karton, Service_queue, PropertyList, Files")
        db.ExecuteSQL(File.ReadAllText(Path.Combine(Root, "003_LegalDocumentSign", "sql", "schema.sql")))
        Return db
    End Function

    ''' <summary>Text parameters for the tests' own SQL, given as name and value in turn.</summary>
    Public Shared Function Values(ParamArray nameAndValue() As Object) As DatabaseLayerParameter()
        Return Enumerable.Range(0, nameAndValue.Length \ 2).Select(Function(i) New DatabaseLayerParameter(CStr(nameAndValue(2 * i)), nameAndValue(2 * i + 1))).ToArray()
    End Function

    ''' <summary>The schema with stubs/SqlServer/sample.sql loaded through the stand-in.</summary>
    Public Shared Function LoadSample() As DatabaseLayer
        Dim db = LoadSchema()
        db.ExecuteSQL(File.ReadAllText(Path.Combine(Root, "stubs", "SqlServer", "sample.sql")))
        Return db
    End Function

End Class
