Imports System.Data.SqlClient

Public Class SQLClientLayer

    ''' <summary>
    ''' Set either by the parameterless Connect, which creates it once and wires StateChange, or
    ''' through the Connection property. A connection assigned through the property gets no
    ''' StateChange handler, so OnDatabaseConnect never fires for it and _Transaction is not cleared
    ''' when it closes.
    ''' </summary>
    Private _Connection As SqlClient.SqlConnection
    ''' <summary>
    ''' The open transaction, if any. Every command built in this class is given it, so while it is
    ''' set every statement runs inside it. It goes back to Nothing on commit, on rollback and when
    ''' StateChange sees the connection leave the Open state.
    ''' </summary>
    Private _Transaction As SqlClient.SqlTransaction
    Private _ConnectionString As String

    ''' <summary>
    ''' Off by default, so assigning TraceSQL does nothing until a caller turns tracing on.
    ''' </summary>
    Private _TraceEnabled As Boolean = False
    Public Event OnTrace(sender As Object, e As EventArgs, sql As String)
    Public Event OnDatabaseConnect(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Raised by DeleteDataRow and by UpdateDataTable once for each row it inserts, updates or
    ''' deletes, with the table name and the key value of that row.
    ''' </summary>
    Public Event OnExecuteSQL(TableName As String, PrimaryKeyValue As Object, Reason As Types.SQLExecutionReason)

    ''' <summary>
    ''' Only Connect(ConnectionProperties) fills these, and only from non-empty values. A later call
    ''' that leaves a part empty keeps the value from the earlier call.
    ''' </summary>
    Private _Username As String = ""
    Private _Password As String = ""
    Private _Server As String = ""
    Private _Catalog As String = ""

    ''' <summary>
    ''' Used by every key-based method whenever its own PrimaryKeyName argument is empty.
    ''' </summary>
    Private _PrimaryKeyName As String = "id"
    ''' <summary>
    ''' UpdateDataTable has an optional parameter of the same name that hides this field inside it,
    ''' so the output key type there comes from that argument and not from this setting.
    ''' </summary>
    Private _PrimaryKeyDBType As Types.DatabaseLayerDBType = Types.DatabaseLayerDBType.NUMBER

    Public Property Transaction As SqlClient.SqlTransaction
        Get
            Return _Transaction
        End Get
        Set(value As SqlClient.SqlTransaction)
            _Transaction = value
        End Set
    End Property
    Public Property Connection As SqlClient.SqlConnection
        Get
            Return _Connection
        End Get
        Set(value As SqlClient.SqlConnection)
            _Connection = value
        End Set
    End Property
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property
    Public Property TraceEnabled As Boolean
        Get
            Return _TraceEnabled
        End Get
        Set(value As Boolean)
            _TraceEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Each query method assigns its SQL text here. The text reaches OnTrace listeners only while
    ''' TraceEnabled is True.
    ''' </summary>
    Public WriteOnly Property TraceSQL As String
        Set(value As String)
            If _TraceEnabled Then
                RaiseEvent OnTrace(Me, New EventArgs, value)
            End If
        End Set
    End Property

    Public ReadOnly Property State As ConnectionState
        Get
            ' Reads the connection directly. Nothing here creates the connection on demand, so it
            ' must exist first.
            Return _Connection.State
        End Get
    End Property
    Public ReadOnly Property Username As String
        Get
            Return _Username
        End Get
    End Property
    Public ReadOnly Property Password As String
        Get
            Return _Password
        End Get
    End Property
    Public ReadOnly Property Server As String
        Get
            Return _Server
        End Get
    End Property
    Public ReadOnly Property Catalog As String
        Get
            Return _Catalog
        End Get
    End Property

    Public Property PrimaryKeyName As String
        Get
            Return _PrimaryKeyName
        End Get
        Set(value As String)
            _PrimaryKeyName = value
        End Set
    End Property
    Public Property PrimaryKeyDBType As Types.DatabaseLayerDBType
        Get
            Return _PrimaryKeyDBType
        End Get
        Set(value As Types.DatabaseLayerDBType)
            _PrimaryKeyDBType = value
        End Set
    End Property

    ''' <summary>
    ''' Reuses one SqlConnection object for every reconnect. It closes the connection before
    ''' assigning the string because SqlConnection rejects a ConnectionString change while open.
    ''' Open throws on failure, so True is returned only after a successful open.
    ''' </summary>
    Public Function Connect() As Boolean

        If _Connection Is Nothing Then
            _Connection = New SqlClient.SqlConnection
            AddHandler _Connection.StateChange, AddressOf StateChange
        End If

        Disconnect()

        _Connection.ConnectionString = _ConnectionString
        _Connection.Open()

        Return True

    End Function
    ''' <summary>
    ''' Fires for every state change of the wired connection. Only the move to Open raises
    ''' OnDatabaseConnect; any other state drops the transaction reference.
    ''' </summary>
    Private Sub StateChange(sender As Object, e As StateChangeEventArgs)

        If _Connection IsNot Nothing Then
            If _Connection.State = ConnectionState.Open Then
                RaiseEvent OnDatabaseConnect(Me, New EventArgs)
            Else
                ' A closed connection has ended its transaction.
                _Transaction = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Appends only the parts that are non-empty. For example, DataSource "srv", Catalog "db" and
    ''' everything else empty gives "Data Source=srv;Initial Catalog=db;". The string is stored,
    ''' then the parameterless Connect opens it.
    ''' </summary>
    Public Function Connect(tConnectionProperties As ConnectionProperties) As Boolean

        Dim l_ConnectionString As String = ""

        With tConnectionProperties
            If .DataSource <> "" Then
                l_ConnectionString &= "Data Source=" & .DataSource & ";"
                _Server = .DataSource
            End If
            If .Username <> "" Then
                l_ConnectionString &= "User ID=" & .Username & ";"
                _Username = .Username
            End If
            If .Password <> "" Then
                l_ConnectionString &= "Password=" & .Password & ";"
                _Password = .Password
            End If
            If .Catalog <> "" Then
                l_ConnectionString &= "Initial Catalog=" & .Catalog & ";"
                _Catalog = .Catalog
            End If

            ' Added verbatim with no separator of its own, so any text here must already be in
            ' "key=value;" form.
            l_ConnectionString &= .Options
        End With

        _ConnectionString = l_ConnectionString

        Return Connect()

    End Function
    ''' <summary>
    ''' Wraps the arguments in ConnectionProperties so it shares the same string-building path.
    ''' </summary>
    Public Function Connect(DataSource As String,
                  UserName As String,
                  Password As String,
                  Catalog As String,
                  Optional Options As String = "") As Boolean

        Return Connect(New ConnectionProperties(DataSource, UserName, Password, Catalog, Options))

    End Function
    ''' <summary>
    ''' Takes a finished connection string as it is. Server, Username, Password and Catalog are not
    ''' updated from it.
    ''' </summary>
    Public Function Connect(tConnectionString As String) As Boolean

        _ConnectionString = tConnectionString
        Return Connect()

    End Function

    ''' <summary>
    ''' Closes only when the state is Open. A closed or broken connection is left as it is, and the
    ''' result is always True.
    ''' </summary>
    Public Function Disconnect() As Boolean

        If _Connection.State = ConnectionState.Open Then
            _Connection.Close()
        End If

        Return True

    End Function
    Public Function DisconnectAndClearPool() As Boolean

        ' Clears the pool for this connection's string before closing, so the next open builds a
        ' fresh physical connection instead of reusing a pooled one.
        SqlClient.SqlConnection.ClearPool(_Connection)
        If _Connection.State = ConnectionState.Open Then
            _Connection.Close()
        End If

        Return True

    End Function

    ''' <summary>
    ''' If a transaction already exists, that one is returned and the requested isolation level is
    ''' ignored. Nested calls therefore share a single transaction.
    ''' </summary>
    Public Function BeginTransaction(Optional il As IsolationLevel = IsolationLevel.ReadCommitted) As SqlClient.SqlTransaction

        If _Transaction Is Nothing Then
            ' SqlConnection.BeginTransaction needs an open connection and throws otherwise.
            _Transaction = _Connection.BeginTransaction(il)
        End If

        Return _Transaction

    End Function
    ''' <summary>
    ''' Does nothing when no transaction is active. After the commit the field is cleared so the
    ''' next BeginTransaction starts a new one.
    ''' </summary>
    Public Sub CommitTransaction()

        If _Transaction IsNot Nothing Then
            _Transaction.Commit()
            _Transaction = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as CommitTransaction: a no-op without a transaction, and the field is cleared
    ''' afterwards.
    ''' </summary>
    Public Sub RollbackTransaction()

        If _Transaction IsNot Nothing Then
            _Transaction.Rollback()
            _Transaction = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Switches database on the open connection. _Catalog keeps the value from the last Connect
    ''' call.
    ''' </summary>
    Public Sub ChangeDatabase(databaseName As String)
        _Connection.ChangeDatabase(databaseName)
    End Sub

    ''' <summary>
    ''' Unlike Disconnect, this tolerates a connection that was never created and closes it whatever
    ''' its state.
    ''' </summary>
    Public Sub Close()
        If _Connection IsNot Nothing Then
            _Connection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Captures the transaction current at this moment. A command made before BeginTransaction
    ''' keeps no transaction even after one starts.
    ''' </summary>
    Public Function CreateCommand() As SqlCommand
        Return New SqlCommand("", _Connection, _Transaction)
    End Function

    ''' <summary>
    ''' With no connection yet, this goes through Connect and uses the stored connection string.
    ''' Otherwise it reopens the existing object, which throws if that object is already open.
    ''' </summary>
    Public Sub Open()

        If _Connection Is Nothing Then
            Connect()
        Else
            _Connection.Open()
        End If

    End Sub
    ''' <summary>
    ''' The adapter gets no transaction, so commands run through it are not enlisted in
    ''' _Transaction.
    ''' </summary>
    Public Function CreateDataAdapter() As SqlClient.SqlDataAdapter
        Return New SqlClient.SqlDataAdapter("", _Connection)
    End Function

    Public Function GetTableList() As DataTable

        ' In the sysobjects catalog view, xtype 'U' marks user tables. The result is a single
        ' column named table_name.
        Dim SQL As String = "SELECT DISTINCT name AS table_name FROM sysobjects WHERE xtype='U'"
        TraceSQL = SQL

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
        l_SQLCommand.CommandType = CommandType.Text
        ' A timeout of 0 means the command waits without limit. Every query method in this class
        ' uses that setting.
        l_SQLCommand.CommandTimeout = 0
        Dim DTT As New DataTable
        Dim l_SqlDataAdapter As New SqlClient.SqlDataAdapter(l_SQLCommand)
        ' SqlDataAdapter.Fill opens a closed connection and closes it again afterwards, so this
        ' works without a prior Connect as long as no transaction is involved.
        l_SqlDataAdapter.Fill(DTT)
        Return DTT

    End Function
    ''' <summary>
    ''' Runs the raw SQL text as a command with no parameters and returns every result row. Fill
    ''' supplies the connection handling described for GetTableList.
    ''' </summary>
    Public Function GetDataTable(SQL As String) As DataTable

        Dim DTT As New DataTable
        TraceSQL = SQL

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
        l_SQLCommand.CommandTimeout = 0
        Dim l_SqlDataAdapter As New SqlClient.SqlDataAdapter(l_SQLCommand)
        l_SqlDataAdapter.Fill(DTT)

        Return DTT

    End Function
    ''' <summary>
    ''' A Nothing array is allowed and runs the SQL without parameters.
    ''' </summary>
    Public Function GetDataTable(SQL As String, Parameters() As SqlClient.SqlParameter) As DataTable

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
        TraceSQL = SQL

        If Parameters IsNot Nothing Then
            l_SQLCommand.Parameters.AddRange(Parameters)
        End If

        l_SQLCommand.CommandType = CommandType.Text
        l_SQLCommand.CommandTimeout = 0
        Dim DTT As New DataTable
        Dim l_SqlDataAdapter As New SqlClient.SqlDataAdapter(l_SQLCommand)
        l_SqlDataAdapter.Fill(DTT)
        ' Removes the parameters from this command so the same SqlParameter objects can be added
        ' to another command; a parameter cannot belong to two parameter collections at once.
        l_SQLCommand.Parameters.Clear()
        Return DTT

    End Function
    ''' <summary>
    ''' Builds the WHERE clause as text. "42" gives "WHERE id=42", "O'Neil" gives "WHERE
    ''' id='O''Neil'" with the quote doubled, and an empty value gives no WHERE clause, so the whole
    ''' table is returned.
    ''' </summary>
    Public Function GetDataTable(TableName As String, PrimaryKeyValue As String, Optional PrimaryKeyName As String = "") As DataTable


        If PrimaryKeyName = "" Then
            PrimaryKeyName = _PrimaryKeyName
        End If

        Dim WherePart As String = ""
        If PrimaryKeyValue <> "" Then
            If IsNumeric(PrimaryKeyValue) Then
                WherePart = "WHERE " & PrimaryKeyName & "=" & PrimaryKeyValue
            Else
                WherePart = "WHERE " & PrimaryKeyName & "='" & Replace(PrimaryKeyValue, "'", "''") & "'"
            End If
        End If

        Dim SQL As String = String.Format("SELECT * FROM {0} {1}", TableName, WherePart)

        Return GetDataTable(SQL)

    End Function
    ''' <summary>
    ''' The condition text is inserted as given after " WHERE ". A blank or whitespace-only
    ''' condition returns the whole table.
    ''' </summary>
    Public Function GetDataTableWhere(TableName As String, WherePart As String) As DataTable

        Dim DT As New DataTable
        Dim SQL As String = "SELECT * FROM " & TableName

        If Trim(WherePart) <> "" Then
            SQL &= " WHERE " & WherePart
        End If

        TraceSQL = SQL

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
        l_SQLCommand.CommandTimeout = 0
        Dim l_SqlDataAdapter As New SqlClient.SqlDataAdapter(l_SQLCommand)
        l_SqlDataAdapter.Fill(DT)

        Return DT

    End Function

    ''' <summary>
    ''' Null entries in the array are skipped. The array itself may be Nothing.
    ''' </summary>
    Public Function GetDataTableParams(SQL As String, Parameters() As SqlClient.SqlParameter) As DataTable

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)

        If Parameters IsNot Nothing Then
            For Each l_sqlP As SqlParameter In Parameters

                If l_sqlP IsNot Nothing Then
                    l_SQLCommand.Parameters.Add(l_sqlP)
                End If

            Next
        End If

        l_SQLCommand.CommandType = CommandType.Text
        l_SQLCommand.CommandTimeout = 0

        Dim l_sqlDR As SqlClient.SqlDataReader
        ' ExecuteReader does not open the connection the way Fill does, so the connection must
        ' already be open.
        l_sqlDR = l_SQLCommand.ExecuteReader

        Dim DTT As New DataTable
        DTT.Load(l_sqlDR)
        ' Clears the parameters so they can be reused, as in GetDataTable.
        l_SQLCommand.Parameters.Clear()

        Return DTT

    End Function

    ''' <summary>
    ''' Returns the first row of the result, or Nothing when there are no rows; any further rows are
    ''' ignored.
    ''' </summary>
    Public Function GetDataRow(SQL As String) As DataRow

        Dim DT As DataTable = GetDataTable(SQL)
        TraceSQL = SQL

        If DT Is Nothing OrElse DT.Rows.Count <= 0 Then
            Return Nothing
        Else
            Return DT.Rows(0)
        End If

    End Function
    ''' <summary>
    ''' Uses the same key-to-WHERE rules as GetDataTable(TableName, PrimaryKeyValue) and returns its
    ''' first row or Nothing. An empty key value therefore returns the first row of the whole table.
    ''' </summary>
    Public Function GetDataRow(TableName As String, PrimaryKeyValue As String, Optional PrimaryKeyName As String = "") As DataRow

        If PrimaryKeyName = "" Then
            PrimaryKeyName = _PrimaryKeyName
        End If

        Dim DT As DataTable = GetDataTable(TableName, PrimaryKeyValue, PrimaryKeyName)

        If DT Is Nothing OrElse DT.Rows.Count <= 0 Then
            Return Nothing
        Else
            Return DT.Rows(0)
        End If

    End Function
    ''' <summary>
    ''' Returns the first row of the parameterised query, or Nothing when it yields no rows.
    ''' </summary>
    Public Function GetDataRow(SQL As String, Parameters() As SqlClient.SqlParameter) As DataRow

        Dim DT As DataTable = GetDataTable(SQL, Parameters)

        If DT Is Nothing OrElse DT.Rows.Count <= 0 Then
            Return Nothing
        Else
            Return DT.Rows(0)
        End If

    End Function

    ''' <summary>
    ''' ExecuteNonQuery needs an open connection. The affected-row count is discarded, and errors
    ''' propagate as exceptions, so the result is True whenever the method returns.
    ''' </summary>
    Public Function ExecuteSQL(SQL As String) As Boolean

        TraceSQL = SQL

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
        l_SQLCommand.CommandTimeout = 0
        l_SQLCommand.ExecuteNonQuery()

        Return True

    End Function
    ''' <summary>
    ''' Unlike the query methods, this one loops over the array without checking it for Nothing
    ''' first, so callers must pass an array. Null entries inside it are skipped.
    ''' </summary>
    Public Function ExecuteSQL(SQL As String, Parameters() As SqlClient.SqlParameter) As Boolean

        TraceSQL = SQL

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)

        For Each l_sqlP As SqlParameter In Parameters

            If l_sqlP IsNot Nothing Then
                l_SQLCommand.Parameters.Add(l_sqlP)
            End If

        Next

        l_SQLCommand.CommandType = CommandType.Text
        l_SQLCommand.CommandTimeout = 0
        l_SQLCommand.ExecuteNonQuery()
        ' Clears the parameters after execution. UpdateDataTable relies on this because it reads
        ' the output parameter value afterwards.
        l_SQLCommand.Parameters.Clear()

        Return True

    End Function

    Public Function ExecuteProc(ProcName As String, Optional Parameters() As SqlClient.SqlParameter = Nothing) As DataTable

        Dim l_SQL As String = ""

        If Parameters IsNot Nothing Then
            For Each l_sqlP As SqlParameter In Parameters
                If l_sqlP IsNot Nothing Then
                    l_SQL &= "," & l_sqlP.ParameterName
                End If
            Next
        End If

        If l_SQL <> "" Then
            l_SQL = Mid(l_SQL, 2)
        End If

        l_SQL = ProcName
        TraceSQL = l_SQL

        ' The command text is the procedure name alone. Because CommandType is StoredProcedure,
        ' the parameters are bound by their names.
        Dim l_SQLCommand As New SqlClient.SqlCommand(l_SQL, _Connection, _Transaction)

        If Parameters IsNot Nothing Then
            For Each l_sqlP As SqlParameter In Parameters


                If l_sqlP IsNot Nothing Then
                    l_SQLCommand.Parameters.Add(l_sqlP)
                End If

            Next
        End If

        l_SQLCommand.CommandType = CommandType.StoredProcedure
        l_SQLCommand.CommandTimeout = 0

        Dim l_DT As New DataTable
        Dim l_SqlDataAdapter As New SqlClient.SqlDataAdapter(l_SQLCommand)
        ' Fill returns the first result set of the procedure. A procedure that returns no rows
        ' gives an empty table.
        l_SqlDataAdapter.Fill(l_DT)

        Return l_DT

    End Function

    ''' <summary>
    ''' Table "orders" with the expression "status=1" runs "SELECT count(*) FROM orders WHERE
    ''' status=1". Passing Parameters switches to the parameterised GetDataTable.
    ''' </summary>
    Public Function GetRowCount(TableName As String, Optional WhereExpression As String = "", Optional Parameters() As SqlClient.SqlParameter = Nothing) As Integer

        Dim WherePart As String = ""
        If Trim(WhereExpression) <> "" Then
            WherePart = " WHERE " & WhereExpression
        End If

        Dim SQL As String = "SELECT count(*) FROM " & TableName & WherePart
        TraceSQL = SQL

        Dim DT As DataTable

        If Parameters Is Nothing Then
            DT = GetDataTable(SQL)
        Else
            DT = GetDataTable(SQL, Parameters)
        End If

        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
            ' Guards the cast: DBNull and a missing row both count as 0.
            If TypeOf (DT.Rows(0)(0)) Is DBNull Then
                Return 0
            Else
                Return CInt(DT.Rows(0)(0))
            End If
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Each condition is first prefixed with " AND ". For key "7" and expression "active=1" the
    ''' parts become " AND id=7 AND active=1", and the WHERE text becomes " WHERE  id=7 AND
    ''' active=1".
    ''' </summary>
    Public Function GetSingleValue(TableName As String,
                               FieldName As String,
                               Optional PrimaryKeyValue As String = "",
                               Optional WhereExpression As String = "",
                               Optional PrimaryKeyName As String = "") As Object

        If PrimaryKeyName = "" Then
            PrimaryKeyName = _PrimaryKeyName
        End If

        Dim WherePart As String = ""
        If PrimaryKeyValue <> "" Then
            If IsNumeric(PrimaryKeyValue) Then
                WherePart &= " AND " & PrimaryKeyName & "=" & PrimaryKeyValue
            Else
                WherePart &= " AND " & PrimaryKeyName & "='" & Replace(PrimaryKeyValue, "'", "''") & "'"
            End If
        End If
        If WhereExpression <> "" Then
            WherePart &= " AND " & WhereExpression
        End If
        If WherePart <> "" Then
            ' Mid is 1-based, so starting at position 5 drops the leading " AND" (four characters)
            ' and keeps the space after it.
            WherePart = " WHERE " & Mid(WherePart, 5)
        End If

        Dim SQL As String = String.Format(" SELECT {0} FROM {1} {2}", FieldName, TableName, WherePart)
        Dim DT As DataTable = GetDataTable(SQL)

        ' Returns the first column of the first row, which may be DBNull. With no rows it returns
        ' Nothing, so callers must handle both cases.
        If DT.Rows.Count > 0 Then
            Return DT.Rows(0)(0)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Same first-cell rule as above, applied to raw SQL.
    ''' </summary>
    Public Function GetSingleValue(SQL As String) As Object

        Dim DT As DataTable = GetDataTable(SQL)

        If DT.Rows.Count > 0 Then
            Return DT.Rows(0)(0)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Same first-cell rule, applied to a parameterised query.
    ''' </summary>
    Public Function GetSingleValue(SQL As String, Parameters() As SqlClient.SqlParameter) As Object

        Dim DT As DataTable = GetDataTable(SQL, Parameters)

        If DT.Rows.Count > 0 Then
            Return DT.Rows(0)(0)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Quotes the key the same way as GetDataTable by key: a numeric value goes in bare, any other
    ''' value is quoted with single quotes doubled.
    ''' </summary>
    Public Function DeleteDataRow(TableName As String, PrimaryKeyValue As String, Optional PrimaryKeyName As String = "") As Integer

        If PrimaryKeyName = "" Then
            PrimaryKeyName = _PrimaryKeyName
        End If

        Dim SQL As String = "DELETE FROM {0} WHERE {1}={2}"

        If IsNumeric(PrimaryKeyValue) Then
            SQL = String.Format(SQL, TableName, PrimaryKeyName, PrimaryKeyValue)
        Else
            SQL = String.Format(SQL, TableName, PrimaryKeyName, "'" & Replace(PrimaryKeyValue, "'", "''") & "'")
        End If

        TraceSQL = SQL

        ' Raised before the statement runs, so listeners are notified even when the delete then
        ' fails or matches no row.
        RaiseEvent OnExecuteSQL(TableName, PrimaryKeyValue, Types.SQLExecutionReason.DELETE)

        Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
        l_SQLCommand.CommandTimeout = 0

        ' Returns the number of rows deleted, so 0 means the key matched nothing.
        Return l_SQLCommand.ExecuteNonQuery()

    End Function
    ''' <summary>
    ''' An empty condition returns 0 without running anything, so this method never issues an
    ''' unfiltered delete.
    ''' </summary>
    Public Function DeleteDataRows(TableName As String, WherePart As String) As Integer

        If WherePart = "" Then
            Return 0

        Else
            Dim SQL As String = "DELETE FROM {0} WHERE {1}"

            SQL = String.Format(SQL, TableName, WherePart)
            TraceSQL = SQL

            Dim l_SQLCommand As New SqlClient.SqlCommand(SQL, _Connection, _Transaction)
            l_SQLCommand.CommandTimeout = 0

            Return l_SQLCommand.ExecuteNonQuery()
        End If

    End Function

    Public Function GetDataTableDefinition(TableName As String) As DataTable

        ' The condition 1=2 matches no rows, so the result carries only the table's column schema.
        ' TableName is set so the table can be passed on with the matching name.
        Dim DTT As DataTable = GetDataTable("SELECT * FROM " & TableName & " WHERE 1=2")
        DTT.TableName = TableName
        Return DTT

    End Function

    ''' <summary>
    ''' Writes each pending change of TB back to the table. Added rows become INSERTs that return
    ''' the new key, modified rows become UPDATEs keyed on the original key value, and deleted rows
    ''' become DELETEs. With OnlyDeleted set, only the deletions are sent.
    ''' </summary>
    Public Function UpdateDataTable(TableName As String,
                                    ByRef TB As DataTable,
                                    Optional PrimaryKeyName As String = "",
                                    Optional ExcludedFields() As String = Nothing,
                                    Optional IncludedFields() As String = Nothing,
                                    Optional OnlyDeleted As Boolean = False,
                                    Optional PrimaryKeyDBType As Types.DatabaseLayerDBType = Types.DatabaseLayerDBType.NUMBER) As Boolean

        If PrimaryKeyName = "" Then
            PrimaryKeyName = _PrimaryKeyName
        End If

        ' Returns True without doing anything when there is no table name or no DataTable.
        If TableName = "" OrElse TB Is Nothing Then
            Return True
        End If

        ' The prefix for parameter names. Each column gets a parameter named after it, for example
        ' @name.
        Dim VarIndicator As String = "@"
        Dim l_SQL As String = ""
        Dim l_SQLFields As String = ""
        Dim l_SQLValues As String = ""
        Dim l_Scope As Boolean = True

        Dim OldPrimaryKeyValue As Object = Nothing

        ' The marks below steer this call only: the columns get their own ReadOnly flags back at the end.
        Dim ReadOnlyColumns As List(Of DataColumn) = TB.Columns.Cast(Of DataColumn).Where(Function(DC) DC.ReadOnly).ToList()

        'Excluded Fields
        If ExcludedFields IsNot Nothing AndAlso ExcludedFields.Length > 0 Then
            ' Excluded columns are matched case-insensitively and marked ReadOnly, which keeps
            ' them out of INSERT and SET lists below.
            For Each DC As DataColumn In TB.Columns
                For Each Exc As String In ExcludedFields
                    If Exc.ToLower = DC.ColumnName.ToLower Then
                        DC.ReadOnly = True
                        Exit For
                    End If
                Next
            Next
        End If

        'Included Fields
        If IncludedFields IsNot Nothing AndAlso IncludedFields.Length > 0 Then
            ' Runs after the exclusions and rebuilds every column's flag: only the listed columns
            ' become writable. When both lists are given, the included list therefore decides, and
            ' columns that were ReadOnly originally can also become writable.
            For Each DC As DataColumn In TB.Columns
                DC.ReadOnly = True
                For Each Inc As String In IncludedFields
                    If Inc.ToLower = DC.ColumnName.ToLower Then
                        DC.ReadOnly = False
                        Exit For
                    End If
                Next
            Next
        End If

        ' Rows in the Unchanged state match no branch and are skipped.
        For Each DR As DataRow In TB.Rows

            l_SQL = ""
            l_SQLFields = ""
            l_SQLValues = ""

            'INSERT
            If OnlyDeleted = False AndAlso DR.RowState = DataRowState.Added Then

                ' VB array bounds are inclusive, so this holds one more slot than there are
                ' columns; the extra slot is for the output key. Slots left Nothing are skipped by
                ' ExecuteSQL.
                Dim Params(TB.Columns.Count) As SqlClient.SqlParameter
                Dim Index As Integer = -1

                For Each l_DataColumn As DataColumn In TB.Columns

                    ' A column takes part only if it is writable. The check below also leaves out
                    ' a key column that is still DBNull, so the database can generate the key.
                    l_Scope = True
                    If l_DataColumn.ReadOnly Then
                        l_Scope = False
                    End If

                    'Following code removed the autonumber inserts...
                    If l_Scope = True AndAlso
                    PrimaryKeyName <> "" AndAlso
                    PrimaryKeyName.ToLower = l_DataColumn.ColumnName.ToLower AndAlso
                    TypeOf (DR(l_DataColumn)) Is DBNull Then
                        l_Scope = False
                    End If

                    If l_Scope Then

                        l_SQLFields &= "," & l_DataColumn.ColumnName
                        l_SQLValues &= "," & VarIndicator & l_DataColumn.ColumnName
                        Index += 1

                        ' Every numeric type, including Decimal and Long, is sent as
                        ' SqlDbType.Float. Strings are sent as VarChar.
                        If l_DataColumn.DataType.Equals(GetType(Decimal)) _
                        OrElse l_DataColumn.DataType.Equals(GetType(Short)) _
                        OrElse l_DataColumn.DataType.Equals(GetType(Integer)) _
                        OrElse l_DataColumn.DataType.Equals(GetType(Long)) _
                        OrElse l_DataColumn.DataType.Equals(GetType(Double)) _
                        OrElse l_DataColumn.DataType.Equals(GetType(Single)) _
                        OrElse l_DataColumn.DataType.Equals(GetType(Byte)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.Float)

                        ElseIf l_DataColumn.DataType.Equals(GetType(String)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.VarChar)

                        ElseIf l_DataColumn.DataType.Equals(GetType(Guid)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.UniqueIdentifier)

                        ElseIf l_DataColumn.DataType.Equals(GetType(DateTime)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.DateTime)

                        ElseIf l_DataColumn.DataType.Equals(GetType(Boolean)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.Bit)

                        ElseIf l_DataColumn.DataType.Equals(GetType(Byte())) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.Image)

                        ElseIf l_DataColumn.DataType.Equals(GetType(TimeSpan)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & l_DataColumn.ColumnName, SqlDbType.Time)

                        End If

                        ' Stores the row's current value. A DBNull value is sent as a database
                        ' NULL.
                        Params(Index).Value = DR(l_DataColumn)
                    End If

                Next

                ' Index now points just past the last column parameter. The key type comes from
                ' this method's PrimaryKeyDBType argument.
                Index += 1
                Params(Index) = New SqlClient.SqlParameter(VarIndicator & "param_out", Functions.ConvertTypeToSQLType(PrimaryKeyDBType))
                Params(Index).Direction = ParameterDirection.Output

                ' For the columns id (still DBNull) and name, this builds: DECLARE @ids table(id
                ' <type>), INSERT INTO T(name) OUTPUT INSERTED.id INTO @ids VALUES (@name), then
                ' SELECT TOP 1 @param_out=id FROM @ids. The last step copies the generated key
                ' into the output parameter.
                l_SQL = "DECLARE @ids table(id " & Functions.ConvertTypeToSQLType(PrimaryKeyDBType).ToString & ") " & vbLf
                l_SQL &= "INSERT INTO " & TableName & "(" & Mid(l_SQLFields, 2) & ") OUTPUT INSERTED." & PrimaryKeyName & " INTO @ids VALUES (" & Mid(l_SQLValues, 2) & ")"
                l_SQL &= "SELECT TOP 1 @param_out=id FROM @ids;"
                ExecuteSQL(l_SQL, Params)
                ' The key column may have been marked ReadOnly above or by the caller, so it is
                ' made writable to store the new key. Its original flag comes back after the loop.
                TB.Columns(PrimaryKeyName).ReadOnly = False
                DR(PrimaryKeyName) = Params(Index).Value
                RaiseEvent OnExecuteSQL(TableName, Params(Index).Value, Types.SQLExecutionReason.INSERT)

                'UPDATE
            ElseIf OnlyDeleted = False AndAlso DR.RowState = DataRowState.Modified AndAlso PrimaryKeyName <> "" Then

                ' Sent only when a key name is known, because the key is needed to target the row.
                Dim Params(TB.Columns.Count) As SqlClient.SqlParameter
                Dim Index As Integer = -1

                For Each Column As DataColumn In TB.Columns

                    l_Scope = True
                    If Column.ReadOnly Then
                        l_Scope = False
                    End If

                    If l_Scope = True AndAlso
                    PrimaryKeyName <> "" AndAlso
                    PrimaryKeyName.ToLower = Column.ColumnName.ToLower Then

                        ' Stores the row's current key value for the event raised after the
                        ' update; this happens only when the key column is writable.
                        OldPrimaryKeyValue = DR(Column)

                        If TypeOf (DR(Column)) Is DBNull Then
                            l_Scope = False
                        End If

                    End If

                    ' The key is always a parameter, because the WHERE clause names it.
                    If Column.ReadOnly = False OrElse PrimaryKeyName.ToLower = Column.ColumnName.ToLower Then

                        If PrimaryKeyName.ToLower <> Column.ColumnName.ToLower Then
                            l_SQLFields &= "," & Column.ColumnName & "=" & VarIndicator & Column.ColumnName
                        End If
                        ' Every writable column and the key get a parameter, but only non-key
                        ' columns go into the SET list. The key therefore filters the row and is
                        ' not rewritten.
                        Index += 1

                        If Column.DataType.Equals(GetType(Decimal)) _
                        OrElse Column.DataType.Equals(GetType(Short)) _
                        OrElse Column.DataType.Equals(GetType(Integer)) _
                        OrElse Column.DataType.Equals(GetType(Long)) _
                        OrElse Column.DataType.Equals(GetType(Double)) _
                        OrElse Column.DataType.Equals(GetType(Single)) _
                        OrElse Column.DataType.Equals(GetType(Byte)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.Float)

                        ElseIf Column.DataType.Equals(GetType(String)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.VarChar)

                        ElseIf Column.DataType.Equals(GetType(Guid)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.UniqueIdentifier)

                        ElseIf Column.DataType.Equals(GetType(DateTime)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.DateTime)

                        ElseIf Column.DataType.Equals(GetType(Boolean)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.Bit)

                        ElseIf Column.DataType.Equals(GetType(Byte())) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.Image)

                        ElseIf Column.DataType.Equals(GetType(TimeSpan)) Then

                            Params(Index) = New SqlClient.SqlParameter(VarIndicator & Column.ColumnName, SqlDbType.Time)

                        End If

                        ' The key is matched by the value it had when the row was read.
                        Params(Index).Value = If(PrimaryKeyName.ToLower = Column.ColumnName.ToLower, DR(Column, DataRowVersion.Original), DR(Column))

                    End If

                Next
                ' For the columns id and name this gives "UPDATE T SET name=@name WHERE id=@id".
                ' The @id parameter holds the original key value.
                l_SQL = "UPDATE " & TableName & " SET " & Mid(l_SQLFields, 2) & " WHERE " & PrimaryKeyName & "=" & VarIndicator & PrimaryKeyName
                ExecuteSQL(l_SQL, Params)

                ' The event is raised only when the key column was writable, since only then was
                ' OldPrimaryKeyValue captured.
                If OldPrimaryKeyValue IsNot Nothing Then
                    RaiseEvent OnExecuteSQL(TableName, OldPrimaryKeyValue, Types.SQLExecutionReason.UPDATE)
                End If

            ElseIf DR.RowState = DataRowState.Deleted AndAlso PrimaryKeyName <> "" AndAlso Not TypeOf (DR(PrimaryKeyName, DataRowVersion.Original)) Is DBNull Then

                ' Deleted rows expose their values only through the Original version. A row whose
                ' original key is DBNull was never stored, so no DELETE is sent for it.
                Dim Params(0) As SqlClient.SqlParameter
                Params(0) = New SqlClient.SqlParameter(VarIndicator & PrimaryKeyName, Functions.ConvertTypeToSQLType(PrimaryKeyDBType))
                Params(0).Value = DR(PrimaryKeyName, DataRowVersion.Original)

                l_SQL = "DELETE FROM " & TableName & " WHERE " & PrimaryKeyName & "=" & VarIndicator & PrimaryKeyName
                ExecuteSQL(l_SQL, Params)
                RaiseEvent OnExecuteSQL(TableName, Params(0).Value, Types.SQLExecutionReason.DELETE)

            End If

        Next

        ' Restores each column's ReadOnly flag to the snapshot taken at the start, which undoes
        ' the exclusion, inclusion and key marks.
        For Each DC As DataColumn In TB.Columns
            DC.ReadOnly = ReadOnlyColumns.Contains(DC)
        Next
        ' Runs only after every row was written. Added and modified rows become Unchanged, and
        ' deleted rows are removed from TB.
        TB.AcceptChanges()

        Return True

    End Function

    ''' <summary>
    ''' Inserts every row that is not deleted, whatever its state and including Unchanged rows, with
    ''' all columns and no key handling. It then accepts all changes.
    ''' </summary>
    Public Function InsertDataTable(TableName As String, ByRef TB As DataTable) As Boolean

        If TableName = "" OrElse TB Is Nothing Then
            Return True
        End If

        Dim VarIndicator As String = "@"
        Dim l_SQL As String = ""
        Dim l_SQLFields As String = ""
        Dim l_SQLValues As String = ""

        For Each DR As DataRow In TB.Rows

            ' A deleted row has no values left to insert.
            If DR.RowState = DataRowState.Deleted Then Continue For
            l_SQL = ""
            l_SQLFields = ""
            l_SQLValues = ""

            Dim Index As Integer = -1
            Dim ParameterName As String = ""
            ' Holds exactly one parameter per column, matching the column and value lists
            ' one-to-one.
            Dim l_SQLPArams(TB.Columns.Count - 1) As SqlClient.SqlParameter

            For Each DC As DataColumn In TB.Columns

                Index += 1
                ' Column and table names are bracketed, so names with spaces or reserved words
                ' still parse.
                l_SQLFields &= ",[" & DC.ColumnName & "]"
                ' Parameter names are positional (@ParameterField0, @ParameterField1, ...), so
                ' they do not depend on the column names.
                ParameterName = VarIndicator & "ParameterField" & Index.ToString
                l_SQLValues &= "," & ParameterName

                If DC.DataType.Equals(GetType(Decimal)) _
                OrElse DC.DataType.Equals(GetType(Short)) _
                OrElse DC.DataType.Equals(GetType(Integer)) _
                OrElse DC.DataType.Equals(GetType(Long)) _
                OrElse DC.DataType.Equals(GetType(Double)) _
                OrElse DC.DataType.Equals(GetType(Single)) _
                OrElse DC.DataType.Equals(GetType(Byte)) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.Float)

                ElseIf DC.DataType.Equals(GetType(String)) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.VarChar)

                ElseIf DC.DataType.Equals(GetType(Guid)) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.UniqueIdentifier)

                ElseIf DC.DataType.Equals(GetType(DateTime)) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.DateTime)

                ElseIf DC.DataType.Equals(GetType(Boolean)) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.Bit)

                ElseIf DC.DataType.Equals(GetType(Array)) Then

                    ' This matches only a column typed exactly as System.Array. A Byte() column
                    ' falls through to the Image branch below.
                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.Binary)

                ElseIf DC.DataType.Equals(GetType(Byte())) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.Image)

                ElseIf DC.DataType.Equals(GetType(TimeSpan)) Then

                    l_SQLPArams(Index) = New SqlClient.SqlParameter(ParameterName, SqlDbType.Time)

                End If

                ' An exception while copying the value is swallowed, and the loop continues with
                ' the next column.
                Try
                    l_SQLPArams(Index).Value = DR(DC)
                Catch ex As Exception
                End Try

            Next
            ' For the columns a and b this builds "INSERT INTO [T] ([a],[b]) VALUES
            ' (@ParameterField0,@ParameterField1)".
            l_SQL = "INSERT INTO [" & TableName & "] (" & Mid(l_SQLFields, 2) & ") VALUES (" & Mid(l_SQLValues, 2) & ")"
            ExecuteSQL(l_SQL, l_SQLPArams)

        Next

        ' Deleted rows were skipped above and are removed from TB here. All other rows become
        ' Unchanged.
        TB.AcceptChanges()

        Return True

    End Function

    ''' <summary>
    ''' Holds the parts from which Connect(ConnectionProperties) builds a connection string. Empty
    ''' fields are left out of that string.
    ''' </summary>
    Public Class ConnectionProperties
        Public DataSource As String
        Public Username As String
        Public Password As String
        Public Catalog As String
        Public Options As String
        Private _Provider As String

        Public Property Provider As String
            Get
                Return _Provider
            End Get
            Set(value As String)
                _Provider = value
            End Set
        End Property

        Sub New()

        End Sub
        ''' <summary>
        ''' Options defaults to empty, so the string carries only the four named parts unless extras
        ''' are given.
        ''' </summary>
        Sub New(DataSource As String,
                UserName As String,
                Password As String,
                Catalog As String,
                Optional Options As String = "")
            Me.DataSource = DataSource
            Me.Username = UserName
            Me.Password = Password
            Me.Catalog = Catalog
            Me.Options = Options
        End Sub
    End Class

End Class
