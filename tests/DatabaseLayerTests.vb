Imports ObdaBex.Database
Imports ObdaBex.Database.Types

Public Class DatabaseLayerTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own connection and a schema
    ''' that is dropped and recreated.
    ''' </summary>
    Private ReadOnly Db As DatabaseLayer = DatabaseFixture.LoadSchema()

    <Fact>
    Public Sub Connect_RefusesAWrongPassword()
        Dim other As New DatabaseLayer(DatabaseLayer.eDatabaseType.SQLSERVER)
        ' A failed Connect on a second layer throws the SqlException to the caller and leaves the
        ' open connection of the shared layer as it was.
        Assert.ThrowsAny(Of SqlClient.SqlException)(Function() other.Connect(DatabaseFixture.ConnectionString.Replace("Password=lds", "Password=kriva")))
        Assert.Equal(ConnectionState.Open, Db.State)
    End Sub

    <Fact>
    Public Sub Queries_WithAndWithoutParameters()
        ' Two rows are inserted, so the later whole-table counts expect 2.
        Db.ExecuteSQL("INSERT INTO karton (spis) VALUES (@spis)", DatabaseFixture.Values("@spis", "P-1/24"))
        Db.ExecuteSQL("INSERT INTO karton (spis) VALUES (@spis)", DatabaseFixture.Values("@spis", "P-2/24"))
        ' GetSingleValue returns the column's own type, a Guid for the uniqueidentifier key, and
        ' not its text.
        Dim guid = Db.GetSingleValue("SELECT guid FROM karton WHERE spis = @spis", DatabaseFixture.Values("@spis", "P-1/24"))
        Assert.IsType(Of Guid)(guid)

        Dim p() As DatabaseLayerParameter = {New DatabaseLayerParameter("@guid", DatabaseLayerDBType.VARCHAR) With {.Value = guid.ToString()}}
        Assert.Equal("P-1/24", Db.GetDataRow("SELECT spis FROM karton WHERE guid = @guid", p)("spis"))
        ' This overload takes the table, the key value and the key column and builds the lookup by
        ' itself.
        Assert.Equal("P-1/24", Db.GetDataRow("karton", guid.ToString(), "guid")("spis"))
        Dim traced As String = Nothing
        ' The handler's third argument is the SQL text. It is only raised after TraceEnabled is
        ' turned on.
        AddHandler Db.OnTrace, Sub(sender, e, sql) traced = sql
        Db.TraceEnabled = True
        Assert.Equal(2, Db.GetDataTable("SELECT TOP 5 * FROM [karton]").Rows.Count)
        ' The traced text matches the input exactly, so a query with no colon names or Oracle
        ' words reaches the server unchanged.
        Assert.Equal("SELECT TOP 5 * FROM [karton]", traced)
        ' The :spis name is rewritten to @spis in both the SQL and the parameter, so an
        ' Oracle-style query runs on SQL Server.
        Assert.Equal(1, Db.GetDataTable("SELECT * FROM karton WHERE spis = :spis", {New DatabaseLayerParameter(":spis", DatabaseLayerDBType.VARCHAR) With {.Value = "P-2/24"}}).Rows.Count)
        Assert.Equal(2, Db.GetRowCount("karton"))
        Dim spis() As DatabaseLayerParameter = {New DatabaseLayerParameter("@spis", DatabaseLayerDBType.VARCHAR) With {.Value = "P-2/24"}}
        ' With a condition and parameters, only the P-2/24 row is counted.
        Assert.Equal(1, Db.GetRowCount("karton", "spis = @spis", spis))
        Assert.Equal("P-2/24x", Db.GetSingleValue("SELECT ISNULL(spis, '') + 'x' FROM karton WHERE spis = @spis", spis))

        ' DeleteDataRow returns the number of rows removed: 1 here, which leaves one of the two
        ' rows.
        Assert.Equal(1, Db.DeleteDataRow("karton", guid.ToString(), "guid"))
        Assert.Equal(1, Db.GetRowCount("karton"))
        ' A server error is passed on as a SqlException and is not hidden behind a return value.
        Assert.ThrowsAny(Of SqlClient.SqlException)(Function() Db.ExecuteSQL("SELECT * FROM nema_tablice"))
    End Sub

    <Fact>
    Public Sub UpdateDataTable_InsertsARowAndReturnsItsKey()
        ' GetDataTableDefinition gives an empty table with the columns of signer_group. The new
        ' row's guid is left empty, and the database default supplies it.
        Dim tb = Db.GetDataTableDefinition("signer_group")
        Dim row = tb.NewRow()
        row("naziv") = "Ugovori"
        row("uvjet") = "spis LIKE 'P-%'"
        tb.Rows.Add(row)
        Assert.True(Db.UpdateDataTable("signer_group", tb, "guid", {"guid"}, PrimaryKeyDBType:=DatabaseLayerDBType.GUID))
        ' After the insert, the row holds the generated key as a Guid and the key column is
        ' writable again. The second update finds the row through that key.
        Assert.IsType(Of Guid)(row("guid"))
        Assert.False(tb.Columns("guid").ReadOnly)
        Assert.Equal("Ugovori", Db.GetSingleValue("signer_group", "naziv", row("guid").ToString(), "", "guid"))

        row("naziv") = "Punomoći"
        ' Now that the row has a key, the call updates it instead of inserting. IncludedFields
        ' limits the written columns to naziv.
        Assert.True(Db.UpdateDataTable("signer_group", tb, "guid", IncludedFields:={"naziv"}, PrimaryKeyDBType:=DatabaseLayerDBType.GUID))
        Assert.Equal("Punomoći", Db.GetSingleValue("signer_group", "naziv", row("guid").ToString(), "", "guid"))

        Db.ExecuteSQL("DROP TABLE IF EXISTS mjere")
        ' The real column tests Single values. 2.5 is exact in binary, so it still equals 2.5
        ' after the round trip and CDbl.
        Db.ExecuteSQL("CREATE TABLE mjere (guid uniqueidentifier NOT NULL DEFAULT NEWID() PRIMARY KEY, tezina real)")
        Dim mjere As New DataTable
        mjere.Columns.Add("guid", GetType(Guid))
        mjere.Columns.Add("tezina", GetType(Single))
        ' A row with a DBNull key counts as new and is inserted. The DEFAULT NEWID() gives it a
        ' key.
        mjere.Rows.Add(DBNull.Value, 2.5F)
        Assert.True(Db.UpdateDataTable("mjere", mjere, "guid", PrimaryKeyDBType:=DatabaseLayerDBType.GUID))
        Assert.Equal(2.5, CDbl(Db.GetSingleValue("SELECT tezina FROM mjere")))
    End Sub

    <Fact>
    Public Sub Transaction_RolledBackLeavesNothing()
        ' Inside the transaction, GetRowCount sees the uncommitted insert because it uses the same
        ' connection. The rollback then removes it.
        Db.BeginTransaction()
        Db.ExecuteSQL("INSERT INTO karton (spis) VALUES (@spis)", DatabaseFixture.Values("@spis", "P-9/24"))
        Assert.Equal(1, Db.GetRowCount("karton"))
        Db.RollbackTransaction()
        Assert.Equal(0, Db.GetRowCount("karton"))

        Db.BeginTransaction()
        ' Here Connect is called while a transaction is open. A new transaction afterwards is
        ' accepted, and its committed insert is the only row, since P-9/24 was rolled back.
        Db.Connect(DatabaseFixture.ConnectionString)
        Db.BeginTransaction()
        Db.ExecuteSQL("INSERT INTO karton (spis) VALUES (@spis)", DatabaseFixture.Values("@spis", "P-10/24"))
        Db.CommitTransaction()
        Assert.Equal(1, Db.GetRowCount("karton"))
    End Sub

    <Fact>
    Public Sub Facade_TracesAccessFormatsDatesInAnyCultureAndClosesOnDispose()
        ' The ACCESS layer is never connected. It only checks that TraceEnabled keeps the value it
        ' is given.
        Dim access As New DatabaseLayer(DatabaseLayer.eDatabaseType.ACCESS)
        access.TraceEnabled = True
        Assert.True(access.TraceEnabled)

        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is switched to en-US to show that the date text does not follow the culture.
        ' The expected form is ISO style 120, with dashes and a 24-hour time.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.Equal("CONVERT(datetime, '2024-03-05 13:04:05', 120)", Db.DBFormatDate(New DateTime(2024, 3, 5, 13, 4, 5)))
        Finally
            ' The culture is restored in Finally so that a failed assertion does not leave en-US
            ' on the thread for later tests.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try

        Dim connection As IDbConnection
        ' The connection is kept beyond the Using block to show that disposing the layer closes
        ' it.
        Using other = DatabaseFixture.Connect()
            connection = CType(other.GetConnection, IDbConnection)
        End Using
        Assert.Equal(ConnectionState.Closed, connection.State)
    End Sub

    <Fact>
    Public Sub GetTableList_ListsTheSchema()
        ' Names are lower-cased so that a table stored as PropertyList matches "propertylist"
        ' whatever case the list returns.
        Dim names = Db.GetTableList().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)).ToLower()).ToList()
        Assert.Contains("signer_group", names)
        Assert.Contains("propertylist", names)
    End Sub

End Class
