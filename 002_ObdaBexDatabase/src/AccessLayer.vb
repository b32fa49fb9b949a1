Imports System.Data.OleDb

''' <summary>
''' This class holds one OleDbConnection and at most one pending transaction. Commands created here
''' are bound to both.
''' </summary>
Public Class AccessLayer

#Region "Class for connection properties"
    ''' <summary>
    ''' These values are used to build a connection string. Empty values are left out of it.
    ''' </summary>
    Public Class ConnectionProperties
        Public DataSource As String
        Public Username As String
        Public Password As String
        Public Options As String

        Public Sub New()

        End Sub

        Public Sub New(DataSource As String, UserName As String, Password As String, Optional Options As String = "")
            Me.DataSource = DataSource
            Me.Username = UserName
            Me.Password = Password
            Me.Options = Options
        End Sub

        Dim _Provider As String
        Public Property Provider() As String
            Get
                ' A Provider that is Nothing also compares equal to "" in VB, so an unset Provider
                ' falls back to the ACE provider.
                If _Provider = "" Then
                    Return "Microsoft.ACE.OLEDB.12.0"
                Else
                    Return _Provider
                End If
            End Get
            Set(value As String)
                _Provider = value
            End Set
        End Property
    End Class
#End Region

    Dim _Connection As OleDbConnection
    Dim _Transaction As OleDbTransaction
    Dim _ConnectionString As String
    Dim _TraceEnabled As Boolean = False

    Public Event OnTrace(sender As Object, e As System.EventArgs, sql As String)
    Public Event OnDatabaseConnect(sender As Object, e As System.EventArgs)
    Public Event OnExecuteSQL(TableName As String, PrimaryKeyValue As Object, Reason As Types.SQLExecutionReason)

    ' Connection Transaction
    Public Property Transaction() As OleDbTransaction
        Get
            Return _Transaction
        End Get
        Set(value As OleDbTransaction)
            _Transaction = value
        End Set
    End Property

    ' Connection object
    Public Property Connection() As OleDbConnection
        Get
            Return _Connection
        End Get
        Set(value As OleDbConnection)
            _Connection = value
        End Set
    End Property

    ' Connection string
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    ' Enable/disable trace
    Public Property TraceEnabled() As Boolean
        Get
            Return _TraceEnabled
        End Get
        Set(value As Boolean)
            _TraceEnabled = value
        End Set
    End Property

    ' Set SQL for trace
    Public WriteOnly Property TraceSQL() As String
        Set(value As String)
            ' The SQL is passed to the event before it runs, and only while tracing is enabled.
            If _TraceEnabled Then
                RaiseEvent OnTrace(Me, New System.EventArgs, value)
            End If
        End Set
    End Property

    ' Return the state of the connection
    Public ReadOnly Property State() As ConnectionState
        Get
            ' This needs Connect to have run first, because until then _Connection is Nothing.
            Return _Connection.State
        End Get
    End Property

    ''' <summary>
    ''' Server, Username, Password and Provider are filled only by Connect(ConnectionProperties),
    ''' and only for non-empty values. Connecting with a raw string leaves them as they were.
    ''' </summary>
    Dim _Username As String = ""
    Public ReadOnly Property Username() As String
        Get
            Return _Username
        End Get
    End Property

    Dim _Password As String = ""
    Public ReadOnly Property Password() As String
        Get
            Return _Password
        End Get
    End Property

    Dim _Server As String = ""
    Public ReadOnly Property Server() As String
        Get
            Return _Server
        End Get
    End Property

    Dim _Provider As String = ""
    Public ReadOnly Property Provider() As String
        Get
            Return _Provider
        End Get
    End Property

    Dim _Catalog As String = ""
    Public ReadOnly Property Catalog() As String
        Get
            Return _Catalog
        End Get
    End Property

    ''' <summary>
    ''' The key name "id" and the NUMBER key type are the defaults used by every method that is not
    ''' given its own key name or type.
    ''' </summary>
    Dim _PrimaryKeyName As String = "id"
    Public Property PrimaryKeyName() As String
        Get
            Return _PrimaryKeyName
        End Get
        Set(value As String)
            _PrimaryKeyName = value
        End Set
    End Property

    Dim _PrimaryKeyDBType As Types.DatabaseLayerDBType = Types.DatabaseLayerDBType.NUMBER
    Public Property PrimaryKeyDBType() As Types.DatabaseLayerDBType
        Get
            Return _PrimaryKeyDBType
        End Get
        Set(value As Types.DatabaseLayerDBType)
            _PrimaryKeyDBType = value
        End Set
    End Property

    ' Main routine to connect to database
    Public Function Connect() As Boolean

        ' The StateChange handler is attached only to connections created here. A connection
        ' assigned through the Connection property raises no OnDatabaseConnect.
        If _Connection Is Nothing Then
            _Connection = New OleDb.OleDbConnection
            AddHandler _Connection.StateChange, AddressOf Me.StateChange
        End If

        ' OleDbConnection only accepts a new ConnectionString while closed, so any open connection
        ' is closed first.
        Disconnect()
        _Connection.ConnectionString = _ConnectionString
        ' Open throws on failure, so True is the only value returned.
        _Connection.Open()

        Return True

    End Function

    ''' <summary>
    ''' StateChange fires on every transition, but OnDatabaseConnect is raised only when the new
    ''' state is Open.
    ''' </summary>
    Private Sub StateChange(sender As Object, e As System.Data.StateChangeEventArgs)
        If _Connection IsNot Nothing Then
            If _Connection.State = ConnectionState.Open Then
                RaiseEvent OnDatabaseConnect(Me, New System.EventArgs)
            Else
                ' A closed connection has ended its transaction.
                _Transaction = Nothing
            End If
        End If
    End Sub

    ' Connect to database using specified ConnectionProperties
    Public Function Connect(ByVal tConnectionProperties As ConnectionProperties) As Boolean
        Dim cs As String = ""
        With tConnectionProperties
            ' Provider never returns "", so the string always starts with a Provider entry. For
            ' example, DataSource "data.accdb" with no user, password or options gives
            ' "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=data.accdb;".
            If .Provider <> "" Then cs &= "Provider=" & .Provider & ";" : _Provider = .Provider
            If .DataSource <> "" Then cs &= "Data Source=" & .DataSource & ";" : _Server = .DataSource
            If .Username <> "" Then cs &= "User ID=" & .Username & ";" : _Username = .Username
            If .Password <> "" Then cs &= "Password=" & .Password & ";" : _Password = .Password
            ' Options are appended exactly as given, with no separator added, so they must carry
            ' their own ";" between entries.
            cs &= .Options
        End With
        _ConnectionString = cs
        Return Connect()

    End Function

    ' Connect to database using specified information
    Public Function Connect(ByVal DataSource As String, ByVal UserName As String, ByVal Password As String, Optional ByVal Options As String = "") As Boolean

        Return Connect(New ConnectionProperties(DataSource, UserName, Password, Options))

    End Function

    ' Connect to database using raw connection string
    Public Function Connect(ByVal tConnectionString As String) As Boolean

        _ConnectionString = tConnectionString
        Return Connect()

    End Function

    ' Disconnect without clearing each pool
    Function Disconnect() As Boolean

        ' This throws if no connection has been created yet. A connection that is not open is left
        ' alone.
        If _Connection.State = ConnectionState.Open Then _Connection.Close()
        Return True

    End Function

    ' Disconnect (the pool is not cleared)
    Function DisconnectAndClearPool() As Boolean

        If _Connection.State = ConnectionState.Open Then _Connection.Close()
        Return True

    End Function

    ' Start a database transaction
    Function BeginTransaction(Optional il As IsolationLevel = IsolationLevel.ReadCommitted) As OleDbTransaction

        ' Only one transaction exists at a time. A second call returns the pending transaction and
        ' ignores il.
        If _Transaction Is Nothing Then
            _Transaction = _Connection.BeginTransaction(il)
        End If
        Return _Transaction

    End Function

    ' Commit database transaction
    Public Sub CommitTransaction()

        If Not _Transaction Is Nothing Then
            _Transaction.Commit()
            ' The field is cleared only after Commit succeeds, so if Commit throws, the
            ' transaction stays pending.
            _Transaction = Nothing

        End If

    End Sub

    ' Rollback database transaction
    Public Sub RollbackTransaction()

        If Not _Transaction Is Nothing Then
            _Transaction.Rollback()
            ' The field is cleared only after Rollback succeeds.
            _Transaction = Nothing
        End If
    End Sub

    ' Change currently open database
    ' Parameters:
    '  databaseName - name of database to change to
    Sub ChangeDatabase(ByVal databaseName As String)

        _Connection.ChangeDatabase(databaseName)

    End Sub

    ' Close the connection only, no pooling semantics covered
    Sub Close()

        _Connection.Close()

    End Sub

    ' Create a new command associated with this connection
    Public Function CreateCommand() As OleDbCommand

        ' The command captures the transaction pending at creation time. OleDb requires a command
        ' to carry the connection's pending transaction.
        Return New OleDbCommand("", _Connection, _Transaction)

    End Function

    ' Open an existing connection
    Public Sub Open()

        _Connection.Open()

    End Sub

    ' Create a new data adapter associated with this connection
    Public Function CreateDataAdapter() As OleDbDataAdapter

        Return New OleDbDataAdapter("", _Connection)

    End Function

    ' Return the list of user tables
    Function GetTableList() As DataTable

        Dim SQL As String

        ' This query reads the SQL Server sysobjects catalog, where xtype 'U' marks user tables.
        SQL = "SELECT DISTINCT name AS table_name FROM sysobjects WHERE xtype='U'"

        ' Trace SQL
        TraceSQL = SQL

        ' Build SQL command
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)
        cmd.CommandType = CommandType.Text
        ' A CommandTimeout of 0 means the command waits without limit.
        cmd.CommandTimeout = 0

        ' Build OleDbDataAdapter
        Dim TB As DataTable
        TB = New DataTable

        Dim da As OleDbDataAdapter
        da = New OleDbDataAdapter(cmd)
        da.Fill(TB)

        GetTableList = TB

    End Function

    ' Execute SQL to return a data table
    Function GetDataTable(ByVal SQL As String) As DataTable

        Dim TB As New DataTable

        ' Trace SQL
        TraceSQL = SQL

        ' Get DataSet
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)
        cmd.CommandTimeout = 0

        Dim da As OleDbDataAdapter
        da = New OleDbDataAdapter(cmd)
        da.Fill(TB)

        Return TB

    End Function

    ' Execute SQL to return a data table with parameters
    Function GetDataTable(ByVal SQL As String, ByVal Parameters As OleDbParameter()) As DataTable

        ' Build update SQL command
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)

        ' Trace SQL
        TraceSQL = SQL

        ' Add Parameters
        If Not Parameters Is Nothing Then cmd.Parameters.AddRange(Parameters)

        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = 0

        ' Get DataSet
        Dim TB As New DataTable
        Dim da As OleDbDataAdapter
        da = New OleDbDataAdapter(cmd)
        da.Fill(TB)

        Return TB

    End Function

    ' Return a data table for a table name and a key
    Function GetDataTable(ByVal TableName As String, ByVal PrimaryKeyValue As String, Optional ByVal PrimaryKeyName As String = "") As DataTable

        ' An empty key name falls back to the PrimaryKeyName property, whose default is "id".
        If PrimaryKeyName = "" Then PrimaryKeyName = Me.PrimaryKeyName

        Dim WherePart As String = ""
        ' An empty key value adds no WHERE clause, so every row of the table is returned.
        If PrimaryKeyValue <> "" Then
            ' The choice of quoting depends on IsNumeric. Numeric text is placed in the SQL
            ' unquoted, and any other text is wrapped in single quotes with embedded quotes
            ' doubled. For example, O'Neil becomes 'O''Neil'.
            If IsNumeric(PrimaryKeyValue) Then
                WherePart = "WHERE " & PrimaryKeyName & "=" & PrimaryKeyValue
            Else
                WherePart = "WHERE " & PrimaryKeyName & "='" & Replace(PrimaryKeyValue, "'", "''") & "'"
            End If
        End If

        Dim SQL As String
        SQL = String.Format("SELECT * FROM {0} {1}", TableName, WherePart)

        Return GetDataTable(SQL)

    End Function

    ' Return a data table for a table name and a where part
    Function GetDataTableWhere(ByVal TableName As String, ByVal WherePart As String) As DataTable

        ' Build SQL
        Dim TB As New DataTable
        Dim SQL As String = "SELECT * FROM " & TableName
        ' A WherePart that is blank or only whitespace selects the whole table.
        If Trim(WherePart) <> "" Then SQL = SQL & " WHERE " & WherePart

        ' Trace SQL
        TraceSQL = SQL

        ' Get DataSet
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)
        cmd.CommandTimeout = 0

        Dim da As OleDbDataAdapter
        da = New OleDbDataAdapter(cmd)
        da.Fill(TB)

        Return TB

    End Function

    ' Execute SQL with parameters and load the data reader into a data table
    Function GetDataTableParams(ByVal SQL As String, ByVal Parameters As OleDbParameter()) As DataTable

        Dim cmd As New OleDbCommand(SQL, _Connection, _Transaction)
        Dim rdr As OleDbDataReader
        ' Parameters must not be Nothing, and Nothing entries are skipped. DataTable.Load reads
        ' the reader through to the end.
        For Each param As OleDbParameter In Parameters
            If Not param Is Nothing Then cmd.Parameters.Add(param)
        Next
        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = 0
        rdr = cmd.ExecuteReader()

        Dim tb As New DataTable
        tb.Load(rdr)
        Return tb

    End Function

    ' Execute SQL to return a DataRow
    Public Function GetDataRow(ByVal SQL As String) As DataRow

        ' Get TB
        Dim TB As DataTable
        TB = GetDataTable(SQL)

        ' Trace SQL
        TraceSQL = SQL

        ' Process results, return DR
        If Not TB Is Nothing AndAlso TB.Rows.Count > 0 Then
            ' Only the first row is returned, and Nothing when the query yields no rows.
            GetDataRow = TB.Rows(0)
        Else
            GetDataRow = Nothing
        End If

    End Function

    ' Get a datarow for a table name and key
    Function GetDataRow(ByVal TableName As String, ByVal PrimaryKeyValue As String, Optional ByVal PrimaryKeyName As String = "") As DataRow

        If PrimaryKeyName = "" Then PrimaryKeyName = Me.PrimaryKeyName

        Dim TB As DataTable
        TB = GetDataTable(TableName, PrimaryKeyValue, PrimaryKeyName)

        If Not TB Is Nothing AndAlso TB.Rows.Count > 0 Then
            GetDataRow = TB.Rows(0)
        Else
            GetDataRow = Nothing
        End If

    End Function

    ' Get a DataRow for a sql and parameters
    Function GetDataRow(ByVal SQL As String, ByVal Parameters As OleDbParameter()) As DataRow

        Dim TB As DataTable = GetDataTable(SQL, Parameters)

        If Not TB Is Nothing AndAlso TB.Rows.Count > 0 Then
            GetDataRow = TB.Rows(0)
        Else
            GetDataRow = Nothing
        End If

    End Function

    ' Execute non-query
    Function ExecuteSQL(ByVal SQL As String) As Boolean

        ' Build command
        Dim cmd As OleDbCommand
        TraceSQL = SQL
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)
        cmd.CommandTimeout = 0
        cmd.ExecuteNonQuery()

        Return True

    End Function

    ' Execute non-query  with parameters
    Function ExecuteSQL(ByVal SQL As String, ByVal Parameters As OleDbParameter()) As Boolean

        ' Build command
        Dim cmd As OleDbCommand
        ' Trace SQL
        TraceSQL = SQL
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)

        ' Add Parameters
        For Each param As OleDbParameter In Parameters
            ' Parameters must not be Nothing here, because For Each over Nothing throws. Nothing
            ' entries are skipped. OleDb binds parameters by position, so array order must match
            ' the order of placeholders in the SQL.
            If Not param Is Nothing Then cmd.Parameters.Add(param)
        Next

        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = 0
        cmd.ExecuteNonQuery()

        Return True

    End Function

    ' Execute Proc with parameters
    Function ExecuteProc(ByVal ProcName As String, Optional Parameters As OleDbParameter() = Nothing) As DataTable

        ' Build ProcParameters
        Dim sParams As String = ""
        If Not Parameters Is Nothing Then
            For Each param As OleDbParameter In Parameters
                If Not param Is Nothing Then sParams &= "," & param.ParameterName
            Next
        End If
        If sParams <> "" Then sParams = Mid(sParams, 2)

        ' Build SQL
        Dim SQL As String
        SQL = ProcName
        TraceSQL = SQL

        ' Build Command
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)

        ' Add Parameters
        If Not Parameters Is Nothing Then
            For Each param As OleDbParameter In Parameters
                If Not param Is Nothing Then cmd.Parameters.Add(param)
            Next
        End If

        ' With CommandType.StoredProcedure, the command text is only the procedure name, and the
        ' parameters are bound to it.
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = 0

        ' Fill TB
        Dim TB As New DataTable
        Dim da As OleDbDataAdapter
        da = New OleDbDataAdapter(cmd)
        da.Fill(TB)

        Return TB

    End Function


    ' Return the number of rows in a table, optional whereexpression and parameters.
    ' when no parameters provided - we directly add expression (meaning its QA, testing etc.)
    Function GetRowCount(ByVal TableName As String, Optional ByVal WhereExpression As String = "", Optional ByVal Parameters As OleDbParameter() = Nothing) As Integer

        ' Build WHERE
        Dim WherePart As String = ""
        ' WhereExpression is placed in the SQL as written. When Parameters is given, its
        ' placeholders must match it in order.
        If Trim(WhereExpression) <> "" Then WherePart = " WHERE " & WhereExpression

        ' Build SQL
        Dim SQL As String = "SELECT count(*) FROM " & TableName & WherePart

        ' Trace SQL
        TraceSQL = SQL

        ' Execute query
        Dim TB As DataTable
        If Parameters Is Nothing Then
            TB = GetDataTable(SQL)
        Else
            TB = GetDataTable(SQL, Parameters)
        End If

        ' Process results
        If Not TB Is Nothing AndAlso TB.Rows.Count > 0 Then
            ' A DBNull count is reported as 0.
            If TypeOf TB.Rows(0)(0) Is DBNull Then
                GetRowCount = 0
            Else
                GetRowCount = CInt(TB.Rows(0)(0))
            End If
        Else
            GetRowCount = 0
        End If

    End Function

    ' Get a single value from database
    Public Function GetSingleValue(ByVal TableName As String, ByVal FieldName As String, Optional ByVal PrimaryKeyValue As String = "", Optional ByVal WhereExpression As String = "", Optional ByVal PrimaryKeyName As String = "") As Object

        If PrimaryKeyName = "" Then PrimaryKeyName = Me.PrimaryKeyName

        ' Build key part
        Dim WherePart As String = ""
        If PrimaryKeyValue <> "" Then
            If IsNumeric(PrimaryKeyValue) Then
                WherePart = WherePart & " AND " & PrimaryKeyName & "=" & PrimaryKeyValue
            Else
                WherePart = WherePart & " AND " & PrimaryKeyName & "='" & Replace(PrimaryKeyValue, "'", "''") & "'"
            End If
        End If
        If WhereExpression <> "" Then WherePart = WherePart & " AND " & WhereExpression
        ' Every condition was added with a leading " AND ". Mid(...,5) drops the first " AND" and
        ' keeps its trailing space. For example, " AND id=5 AND x=1" becomes " WHERE  id=5 AND
        ' x=1".
        If WherePart <> "" Then WherePart = " WHERE " & Mid(WherePart, 5)

        ' Build SQL
        Dim SQL As String
        SQL = String.Format(" SELECT {0} FROM {1} {2}", FieldName, TableName, WherePart)

        ' Execute SQL
        Dim tb As DataTable
        tb = GetDataTable(SQL)

        ' Process results
        If tb.Rows.Count > 0 Then
            ' This returns DBNull.Value when the row exists but the field is null, and Nothing
            ' when no row matches.
            Return tb.Rows(0)(0)
        Else
            Return Nothing
        End If

    End Function

    ' Get a single value from raw sql
    Public Function GetSingleValue(ByVal SQL As String) As Object

        ' Execute SQL and get TB
        Dim TB As DataTable
        TB = GetDataTable(SQL)

        ' Return result
        If TB.Rows.Count > 0 Then
            Return TB.Rows(0)(0)
        Else
            Return Nothing
        End If

    End Function

    ' Get a single value from raw sql and parameters
    Public Function GetSingleValue(ByVal SQL As String, ByVal Parameters As OleDbParameter()) As Object

        ' Execute SQL and get TB
        Dim TB As DataTable
        TB = GetDataTable(SQL, Parameters)

        ' Return result
        If TB.Rows.Count > 0 Then
            Return TB.Rows(0)(0)
        Else
            Return Nothing
        End If

    End Function

    ' Delete a data row from database
    Function DeleteDataRow(ByVal TableName As String, ByVal PrimaryKeyValue As String, Optional ByVal PrimaryKeyName As String = "") As Integer

        If PrimaryKeyName = "" Then PrimaryKeyName = Me.PrimaryKeyName

        ' Build SQL
        Dim SQL As String
        SQL = "DELETE FROM {0} WHERE {1}={2}"
        ' Unlike GetDataTable, an empty key value still produces a WHERE clause here.
        If IsNumeric(PrimaryKeyValue) Then
            SQL = String.Format(SQL, TableName, PrimaryKeyName, PrimaryKeyValue)
        Else
            SQL = String.Format(SQL, TableName, PrimaryKeyName, "'" & Replace(PrimaryKeyValue, "'", "''") & "'")
        End If

        ' Trace SQL
        TraceSQL = SQL

        ' Build command
        Dim cmd As OleDbCommand
        ' The method returns the number of rows ExecuteNonQuery reports as affected.
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)
        cmd.CommandTimeout = 0

        ' Execute query
        DeleteDataRow = cmd.ExecuteNonQuery()

    End Function

    ' Delete multiple rows from database
    Function DeleteDataRows(ByVal TableName As String, ByVal WherePart As String) As Integer

        ' Only an exactly empty WherePart is caught. It returns 0 and runs nothing.
        If WherePart = "" Then Return 0

        ' Build SQL
        Dim SQL As String
        SQL = "DELETE FROM {0} WHERE {1}"
        SQL = String.Format(SQL, TableName, WherePart)

        ' Trace SQL
        TraceSQL = SQL

        ' Build command
        Dim cmd As OleDbCommand
        cmd = New OleDbCommand(SQL, _Connection, _Transaction)
        cmd.CommandTimeout = 0

        ' Execute query
        DeleteDataRows = cmd.ExecuteNonQuery()

    End Function

    ' Return a data table definition
    Function GetDataTableDefinition(ByVal TableName As String) As DataTable

        ' The condition 1=2 is never true, so the result has the table's columns and no rows.
        GetDataTableDefinition = GetDataTable("SELECT * FROM " & TableName & " WHERE 1=2")
        ' The returned table is named after the table queried.
        GetDataTableDefinition.TableName = TableName

    End Function

    ' Update a DataTable (insert, update or delete rows)
    ' Parameters:
    '  TableName - which table to update
    '  ExcludedFields - which fields do not update or insert. All other fields will update of insert
    '  IncludedFields - which fields to update or insert. 
    '  OnlyDeleted - if set, only deleted items are updated (useful for updating the literals when adding a new column)
    Public Function UpdateDataTable(ByVal TableName As String,
                                    ByRef TB As DataTable,
                                    Optional ByVal PrimaryKeyName As String = "",
                                    Optional ExcludedFields As String() = Nothing,
                                    Optional IncludedFields As String() = Nothing,
                                    Optional ByVal OnlyDeleted As Boolean = False,
                                    Optional ByVal PrimaryKeyDBType As Types.DatabaseLayerDBType = Types.DatabaseLayerDBType.NUMBER) As Boolean

        If PrimaryKeyName = "" Then PrimaryKeyName = Me.PrimaryKeyName

        ' An empty table name or a Nothing table returns True without touching the database.
        If TableName = "" OrElse TB Is Nothing Then Return True

        Dim ParamPrefix As String = "@"
        Dim sql As String = ""
        Dim sCols As String = ""
        Dim sVals As String = ""
        Dim blnInclude As Boolean = True

        ' If IncludedFields or ExcludedFields is specified, set ReadOnly = True
        ' for all fields except included or exclude

        ' Exclude fields
        If Not ExcludedFields Is Nothing AndAlso ExcludedFields.Length > 0 Then
            ' Names are matched case-insensitively. ReadOnly is set on the caller's own DataTable
            ' columns and stays set after this method returns.
            For Each column As DataColumn In TB.Columns
                For Each sFld As String In ExcludedFields
                    If sFld.ToLower = column.ColumnName.ToLower Then
                        column.ReadOnly = True
                        Exit For
                    End If
                Next
            Next
        End If

        ' Include fields
        If Not IncludedFields Is Nothing AndAlso IncludedFields.Length > 0 Then
            ' Every column is first set ReadOnly and then only the listed ones are released.
            ' Because this runs after the exclude step, a field named in both lists ends up
            ' writable.
            For Each column As DataColumn In TB.Columns
                column.ReadOnly = True
                For Each sFld As String In IncludedFields
                    If sFld.ToLower = column.ColumnName.ToLower Then
                        column.ReadOnly = False
                        Exit For
                    End If
                Next
            Next
        End If

        ' Row states are not reset here, so rows stay Added, Modified or Deleted until the caller
        ' accepts the changes.
        For Each drModified As DataRow In TB.Rows

            sql = ""
            sCols = ""
            sVals = ""

            ' We have five types of operations on datarows:
            '  1. Added -> insert row in table
            '  2. Deleted -> delete row from table
            '  3. Modified -> update row in table
            '  4. Unchanged -> do nothing
            '  5. Detached -> do nothing

            If Not OnlyDeleted AndAlso drModified.RowState = DataRowState.Added Then

                ' This array has a slot for each column plus the output key parameter. Unused slots
                ' stay Nothing and ExecuteSQL skips them.
                Dim ap(TB.Columns.Count) As OleDbParameter
                Dim ParamCnt As Integer = -1

                ' Build the parameter list
                For Each tbColumn As DataColumn In TB.Columns

                    blnInclude = True

                    ' Skip fields that are read-only  (or in excluded list)
                    If tbColumn.ReadOnly Then blnInclude = False

                    ' Skip primary key field
                    If blnInclude AndAlso PrimaryKeyName <> "" AndAlso PrimaryKeyName.ToLower = tbColumn.ColumnName.ToLower AndAlso TypeOf drModified(tbColumn) Is DBNull Then blnInclude = False

                    ' The key column is left out only when its value is DBNull, so a key already
                    ' set on the row is inserted explicitly.
                    If blnInclude Then

                        sCols &= "," & tbColumn.ColumnName
                        sVals &= "," & ParamPrefix & tbColumn.ColumnName

                        ParamCnt += 1

                        If tbColumn.DataType.Equals(GetType(Decimal)) OrElse tbColumn.DataType.Equals(GetType(Int16)) _
                        OrElse tbColumn.DataType.Equals(GetType(Int32)) OrElse tbColumn.DataType.Equals(GetType(Int64)) _
                        OrElse tbColumn.DataType.Equals(GetType(Double)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.Float)
                        ElseIf tbColumn.DataType.Equals(GetType(String)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.VarChar)
                        ElseIf tbColumn.DataType.Equals(GetType(Guid)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.UniqueIdentifier)
                        ElseIf tbColumn.DataType.Equals(GetType(DateTime)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.DateTime)
                        ElseIf tbColumn.DataType.Equals(GetType(Boolean)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.Bit)
                        Else
                            ' Other types (e.g. arrays) take their type from the value.
                            ap(ParamCnt) = New OleDbParameter() With {.ParameterName = ParamPrefix & tbColumn.ColumnName}
                        End If

                        ' The value is taken from the row's current version.
                        ap(ParamCnt).Value = drModified(tbColumn)

                    End If

                Next

                ParamCnt += 1
                ' The output parameter always comes last, after all the column parameters.
                ap(ParamCnt) = New OleDbParameter(ParamPrefix & "param_out", Functions.ConvertTypeToSQLType(PrimaryKeyDBType))
                ap(ParamCnt).Direction = ParameterDirection.Output

                ' One T-SQL batch inserts the row, captures the key through OUTPUT INSERTED into a
                ' table variable, then copies it into @param_out. This returns keys filled by the
                ' server, such as identity or default values, where the key column was left out of
                ' the insert list.
                sql = "DECLARE @ids table(id " & Functions.ConvertTypeToSQLType(PrimaryKeyDBType).ToString() & ") " & vbLf
                sql &= "INSERT INTO " & TableName & "(" & Mid(sCols, 2) & ") OUTPUT INSERTED." & PrimaryKeyName & " INTO @ids VALUES (" & Mid(sVals, 2) & ")"
                sql &= "SELECT TOP 1 @param_out=id FROM @ids;"
                ' After the batch runs, the key produced by the server is written into the row's
                ' current value, so the caller can see the new id. The row state stays Added.
                ExecuteSQL(sql, ap)

                ' Get the value of an IDENTITY column
                TB.Columns(PrimaryKeyName).ReadOnly = False
                drModified(PrimaryKeyName) = ap(ParamCnt).Value

            ElseIf Not OnlyDeleted AndAlso drModified.RowState = DataRowState.Modified AndAlso PrimaryKeyName <> "" Then

                Dim ap(TB.Columns.Count) As OleDbParameter
                Dim ParamCnt As Integer = -1

                ' Build the parameter list
                For Each tbColumn As DataColumn In TB.Columns

                    ' Check if we should include this field in the update list
                    blnInclude = True

                    ' Skip fields that are read-only  (or in excluded list)
                    If tbColumn.ReadOnly Then blnInclude = False

                    ' Skip primary key field
                    If blnInclude AndAlso PrimaryKeyName <> "" AndAlso PrimaryKeyName.ToLower = tbColumn.ColumnName.ToLower AndAlso TypeOf drModified(tbColumn) Is DBNull Then blnInclude = False

                    ' The key column gets no SET entry; its parameter is added after the loop.
                    If Not tbColumn.ReadOnly AndAlso PrimaryKeyName.ToLower <> tbColumn.ColumnName.ToLower Then
                        sCols &= "," & tbColumn.ColumnName & "=" & ParamPrefix & tbColumn.ColumnName
                        ParamCnt += 1

                        If tbColumn.DataType.Equals(GetType(Decimal)) OrElse tbColumn.DataType.Equals(GetType(Int16)) _
                        OrElse tbColumn.DataType.Equals(GetType(Int32)) OrElse tbColumn.DataType.Equals(GetType(Int64)) _
                        OrElse tbColumn.DataType.Equals(GetType(Double)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.Float)
                        ElseIf tbColumn.DataType.Equals(GetType(String)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.VarChar)
                        ElseIf tbColumn.DataType.Equals(GetType(Guid)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.UniqueIdentifier)
                        ElseIf tbColumn.DataType.Equals(GetType(DateTime)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.DateTime)
                        ElseIf tbColumn.DataType.Equals(GetType(Boolean)) Then
                            ap(ParamCnt) = New OleDbParameter(ParamPrefix & tbColumn.ColumnName, SqlDbType.Bit)
                        Else
                            ' Other types (e.g. arrays) take their type from the value.
                            ap(ParamCnt) = New OleDbParameter() With {.ParameterName = ParamPrefix & tbColumn.ColumnName}
                        End If

                        ' The value is taken from the row's current version.
                        ap(ParamCnt).Value = drModified(tbColumn)
                    End If


                Next
                ' OleDb binds parameters by position, so the key's parameter comes last, as its
                ' placeholder in the WHERE clause does. It holds the key the row was read with.
                ParamCnt += 1
                ap(ParamCnt) = New OleDbParameter(ParamPrefix & PrimaryKeyName, drModified(PrimaryKeyName, DataRowVersion.Original))

                ' Create the SQL for the update
                sql = "UPDATE " & TableName & " SET " & Mid(sCols, 2) & " WHERE " & PrimaryKeyName & "=" & ParamPrefix & PrimaryKeyName

                ' Update table
                ExecuteSQL(sql, ap)

            ElseIf drModified.RowState = DataRowState.Deleted AndAlso PrimaryKeyName <> "" AndAlso Not TypeOf drModified(PrimaryKeyName, DataRowVersion.Original) Is DBNull Then

                ' Run "DELETE FROM TableName WHERE PrimaryKeyName=value", using the original key value

                ' Build the parameter list
                Dim ap As OleDbParameter()
                ReDim ap(0)
                ap(0) = New OleDbParameter(ParamPrefix & PrimaryKeyName, Functions.ConvertTypeToSQLType(PrimaryKeyDBType))
                ' A Deleted row only exposes its Original version, and reading its current values
                ' throws. Rows whose original key is DBNull are skipped.
                ap(0).Value = drModified(PrimaryKeyName, DataRowVersion.Original)

                ' Create the SQL for the update
                sql = "DELETE FROM " & TableName & " WHERE " & PrimaryKeyName & "=" & ParamPrefix & PrimaryKeyName

                ' Update table
                ExecuteSQL(sql, ap)

            End If

        Next

        ' The result is always True, and any database error surfaces as an exception.
        UpdateDataTable = True

    End Function
End Class
