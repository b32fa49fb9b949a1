Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

''' <summary>
''' One IDbConnection facade over two provider layers. Every member switches on DatabaseType and
''' forwards to the one layer that exists, either the SQL Server client layer or the Access layer.
''' For a type that is neither, each member falls back to Nothing, False, 0 or Closed.
''' </summary>
Public Class DatabaseLayer
    Implements IDbConnection


    ' For the connection
    Private _ConnectionTimeout As Integer
    Private disposedValue As Boolean
    Public Enum eDatabaseType
        SQLSERVER
        ACCESS
    End Enum

    Private _DatabaseType As eDatabaseType = eDatabaseType.SQLSERVER
    Private _TraceEnabled As Boolean = False
    ''' <summary>
    ''' At most one of these two fields is non-Nothing, and which one is decided by _DatabaseType.
    ''' </summary>
    Dim WithEvents _SQLClient As SQLClientLayer = Nothing
    Dim WithEvents _Access As AccessLayer = Nothing

    Private Const _OracleParameterPrefix As String = ":"
    Private Const _SQLParameterPrefix As String = "@"
    Private Const _SQLCEParameterPrefix As String = "@"
    Private Const _AccessParameterPrefix As String = "@"

    'For the event for SQL TRACE 
    Public Event OnTrace(sender As Object, e As EventArgs, sql As String)

    'For the event for database ready 

    Public Event OnDatabaseConnect(sender As Object, e As EventArgs)

    'For the event for executed SQLS
    Public Event OnExecuteSQL(sender As Object, e As EventArgs, TableName As String, PrimaryKeyValue As Object, Reason As Types.SQLExecutionReason)

    Private _Username As String = ""
    Private _Password As String = ""
    Private _Server As String = ""
    Private _Catalog As String = ""


    ''' <summary>
    ''' Creates a new instance of the business database layer on the given database type
    ''' </summary>
    ''' <param name="DatabaseType">The type of the database</param>
    ''' <remarks>This types currently exists SQLSERVER, ACCESS</remarks>
    Public Sub New(DatabaseType As eDatabaseType)
        ' The type must be stored before CreateLayer runs, because CreateLayer chooses which layer
        ' to build from DatabaseType.
        _DatabaseType = DatabaseType
        'Create the SQL layer by the given parameters
        CreateLayer()
    End Sub

    ''' <summary>
    ''' Return the actual database type
    ''' <see cref="eDatabaseType"/>
    ''' </summary>
    Public ReadOnly Property DatabaseType() As eDatabaseType
        Get
            Return _DatabaseType
        End Get
    End Property

    ''' <summary>
    ''' Enables or disables the SQL trace 
    ''' to the console
    ''' </summary>
    Public Property TraceEnabled() As Boolean
        Get
            Return _TraceEnabled
        End Get
        Set(value As Boolean)
            _TraceEnabled = value
            ' The trace flag is forwarded to the layer that exists.
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    _SQLClient.TraceEnabled = value
                Case eDatabaseType.ACCESS
                    _Access.TraceEnabled = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Return the active database layer
    ''' transaction object or nothing
    ''' </summary>
    ''' <value>
    ''' Returns nothing if the database type is 
    ''' not known
    ''' </value>
    ''' <returns></returns>
    Public ReadOnly Property GetTransaction() As IDbTransaction
        Get
            Dim ret As IDbTransaction
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ' The layer's current transaction is returned, or Nothing if none was begun.
                    ' It is the same object BeginTransaction returned.
                    ret = _SQLClient.Transaction
                Case eDatabaseType.ACCESS
                    ret = _Access.Transaction
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property


    ''' <summary>
    ''' Returns the parameter prefix char used by the given database layer
    ''' </summary>
    ''' <value>Return nothing if the database type is unknown, otherwise the perameter prefix</value>
    ''' <returns></returns>
    Public ReadOnly Property GetParameterPrefix As String
        Get
            Dim ret As String
            ' SQL Server and Access both use "@", so SQL built with this prefix is the same for
            ' either type.
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ret = _SQLParameterPrefix
                Case eDatabaseType.ACCESS
                    ret = _AccessParameterPrefix
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property


    ''' <summary>
    ''' Returns the database layer active 
    ''' database layers connection object
    ''' or Nothing if the database type
    ''' is not known
    ''' </summary>
    ''' <value>The active database layer connection object</value>
    ''' <returns></returns>
    Public ReadOnly Property GetConnection() As Object
        Get
            Dim ret As Object
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ret = _SQLClient.Connection
                Case eDatabaseType.ACCESS
                    ret = _Access.Connection
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual username used by the database layer
    ''' </summary>
    ''' <value>Returns the username.
    ''' If the database type is unknown, it returns nothing</value>
    ''' <returns></returns>
    Public ReadOnly Property Username() As String
        Get
            Dim ret As String
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ret = _SQLClient.Username
                Case eDatabaseType.ACCESS
                    ret = _Access.Username
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the actual password used by the database layer
    ''' </summary>
    ''' <value>Returns the password. If the database type is unknown it returns nothing</value>
    ''' <returns></returns>
    Public ReadOnly Property Password() As String
        Get
            Dim ret As String
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ret = _SQLClient.Password
                Case eDatabaseType.ACCESS
                    ret = _Access.Password
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the data source by the given database layer
    ''' </summary>
    ''' <value>Returns the server. If the database type is unknown it returns nothing</value>
    ''' <returns></returns>
    Public ReadOnly Property Server() As String
        Get
            Dim ret As String
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ret = _SQLClient.Server
                Case eDatabaseType.ACCESS
                    ret = _Access.Server
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns the initial database of the database layer
    ''' </summary>
    ''' <value>Returns the catalog. If the database type is unknown it returns nothing</value>
    ''' <returns></returns>
    Public ReadOnly Property Catalog() As String
        Get
            Dim ret As String
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    ret = _SQLClient.Catalog
                Case eDatabaseType.ACCESS
                    ret = _Access.Catalog
                Case Else
                    ret = Nothing

            End Select
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Primary key name. (Default value: id)
    ''' </summary>
    ''' <returns>Returns the primary key name</returns>
    Private _PrimaryKeyName As String = "id"
    Public Property PrimaryKeyName() As String
        Get
            Return _PrimaryKeyName
        End Get
        Set(value As String)
            _PrimaryKeyName = value
            ' The new name is pushed to the active layer at once, so the layer's copy matches this
            ' property from then on.
            AttachPropertiesToLayer()
        End Set
    End Property

    'Primary key DBType
    Private _PrimaryKeyDBType As Types.DatabaseLayerDBType = Types.DatabaseLayerDBType.NUMBER
    ''' <summary>
    ''' Primary key DBType
    ''' <seealso cref="Types.DatabaseLayerDBType"></seealso>
    ''' </summary>
    ''' <returns></returns>
    Public Property PrimaryKeyDBType() As Types.DatabaseLayerDBType
        Get
            Return _PrimaryKeyDBType
        End Get
        Set(value As Types.DatabaseLayerDBType)
            _PrimaryKeyDBType = value
            ' As with PrimaryKeyName, the active layer receives the new type at once. The default
            ' is NUMBER until a caller sets it.
            AttachPropertiesToLayer()
        End Set
    End Property

    ''' <summary>
    ''' Attach properites to layer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AttachPropertiesToLayer()
        ' Each case exits when its layer has not been created yet. That lets the property setters
        ' run safely before CreateLayer, and CreateLayer applies the stored values afterwards.
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                If _SQLClient Is Nothing Then Exit Sub
                _SQLClient.PrimaryKeyName = PrimaryKeyName
                _SQLClient.PrimaryKeyDBType = PrimaryKeyDBType
            Case eDatabaseType.ACCESS
                If _Access Is Nothing Then Exit Sub
                _Access.PrimaryKeyName = PrimaryKeyName
                _Access.PrimaryKeyDBType = PrimaryKeyDBType

        End Select


    End Sub

    ''' <summary>
    ''' Create the appropiate SQL layer
    ''' </summary>
    Private Sub CreateLayer()
        ' Both fields are cleared first, so after this call only the layer that matches
        ' DatabaseType exists. Every dispatching member relies on that and reaches only the field
        ' for the current type.
        _SQLClient = Nothing
        _Access = Nothing
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient = New SQLClientLayer
                ' The layer's events are routed through this class, so subscribers attach once
                ' here and never to the inner layer. A replaced layer is a new object, so handlers
                ' are not doubled on one instance.
                AddHandler _SQLClient.OnDatabaseConnect, AddressOf DatabaseConnect
                AddHandler _SQLClient.OnExecuteSQL, AddressOf ExecuteSQLFunction
                AddHandler _SQLClient.OnTrace, AddressOf Trace
            Case eDatabaseType.ACCESS
                _Access = New AccessLayer
                AddHandler _Access.OnDatabaseConnect, AddressOf DatabaseConnect
                AddHandler _Access.OnExecuteSQL, AddressOf ExecuteSQLFunction
                AddHandler _Access.OnTrace, AddressOf Trace
        End Select

        'Set the layer with typical options
        AttachPropertiesToLayer()

    End Sub

    ''' <summary>
    ''' Re-Raise Onn database connect
    ''' </summary>
    ''' <param name="sender">The instance of the database layer</param>
    ''' <param name="e">Event arguments event arguments</param>
    ''' <remarks></remarks>
    Private Sub DatabaseConnect(sender As Object, e As EventArgs)
        ' The sender is replaced with Me here too. The layer's own EventArgs are passed through
        ' unchanged.
        RaiseEvent OnDatabaseConnect(Me, e)
    End Sub

    ''' <summary>
    ''' Re-Raise On trace, with this instance as sender
    ''' </summary>
    Private Sub Trace(sender As Object, e As EventArgs, sql As String)
        RaiseEvent OnTrace(Me, e, sql)
    End Sub

    ''' <summary>
    ''' Re-Raise ExecuteSQLFunction
    ''' </summary>
    ''' <param name="TableName">Name of commited table</param>
    ''' <param name="PrimaryKeyValue">Primary key of commited row</param>
    ''' <param name="Reason">The Reason of execute</param>
    ''' <remarks></remarks>
    Private Sub ExecuteSQLFunction(TableName As String, PrimaryKeyValue As Object, Reason As Types.SQLExecutionReason)
        ' The event is re-raised with Me as sender, so subscribers see this facade and not the
        ' inner layer. Each raise gets a fresh EventArgs.
        RaiseEvent OnExecuteSQL(Me, New EventArgs, TableName, PrimaryKeyValue, Reason)
    End Sub


    ''' <summary>
    ''' Raise on execute SQL functions
    ''' </summary>
    ''' <param name="TableName">Name of commited table</param>
    ''' <param name="PrimaryKeyValue">Primary key of commited row</param>
    ''' <param name="Reason">The Reason of execute <seealso cref="Types.SQLExecutionReason"/> </param>
    Public Sub RaiseOnExecuteSQLEvent(TableName As String, PrimaryKeyValue As Object, Reason As Types.SQLExecutionReason)
        ' Code outside this class can raise the same OnExecuteSQL notification the layers produce.
        ' Subscribers cannot tell the two apart.
        RaiseEvent OnExecuteSQL(Me, New EventArgs, TableName, PrimaryKeyValue, Reason)
    End Sub

    ''' <summary>
    ''' Commit the open transaction
    ''' </summary>
    Public Sub CommitTransaction()
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient.CommitTransaction()
            Case eDatabaseType.ACCESS
                _Access.CommitTransaction()
        End Select
    End Sub

    ''' <summary>
    ''' Rollback the open transactions
    ''' </summary>
    Public Sub RollbackTransaction()
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient.RollbackTransaction()
            Case eDatabaseType.ACCESS
                _Access.RollbackTransaction()
        End Select
    End Sub


    ''' <summary>
    ''' Connect to database
    ''' </summary>
    Public Function Connect() As Boolean
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                ' A layer is rebuilt only when the one for the current type is missing. Rebuilding
                ' also re-applies PrimaryKeyName and PrimaryKeyDBType.
                If _SQLClient Is Nothing Then CreateLayer()
            Case eDatabaseType.ACCESS
                If _Access Is Nothing Then CreateLayer()

        End Select
        ' Closing first means every call starts from a closed connection. A connection string set
        ' just before this call therefore takes effect on the following Open.
        Disconnect()
        Open()
        ' This returns True whenever Open returns without throwing. It does not check the
        ' connection State.
        Return True
    End Function

    ''' <summary>
    ''' Connect to database
    ''' </summary>
    ''' <param name="prop">The (ConnectionProperties) object prepaired for the layer</param>
    ''' <returns>Returns the result of the connection process</returns>
    Public Function Connect(Prop As Object) As Boolean
        ' Prop is cast to the provider-specific ConnectionProperties, so passing the other
        ' provider's type throws InvalidCastException. For an unknown type the function ends
        ' without a Return and yields False.
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.Connect(CType(Prop, SQLClientLayer.ConnectionProperties))
            Case eDatabaseType.ACCESS
                Return _Access.Connect(CType(Prop, AccessLayer.ConnectionProperties))
        End Select
    End Function

    ''' <summary>
    ''' Connect to database
    ''' </summary>
    ''' <param name="dataSource">Datasource name in the connection object or file location (in access)</param>
    ''' <param name="UserName">Username in the connection object (Ignored in Access)</param>
    ''' <param name="Password">Password in the connection object (Ignored in Access)</param>
    ''' <param name="Catalog">Catalog name in the connectoin object. (Ignored in Access)</param>
    ''' <param name="Options">Options for the connection. </param>
    ''' <returns></returns>
    Public Function Connect(DataSource As String, UserName As String, Password As String, Catalog As String,
                            Optional Options As String = "") As Boolean
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.Connect(New SQLClientLayer.ConnectionProperties(DataSource, UserName, Password, Catalog, Options))
            ' The Access properties take no catalog. Username and password are still handed over.
            Case eDatabaseType.ACCESS
                ' the metdod will ignore the username, password and catalog. 
                Return _Access.Connect(New AccessLayer.ConnectionProperties(DataSource, UserName, Password, Options))
        End Select
    End Function

    ''' <summary>
    ''' Connect to a database with raw connection string parameters
    ''' </summary>
    ''' <param name="ConnectionString">The connection string, sample: "Server=server1;Database=northwind;Uid=user1;Pwd=pw1"</param>
    ''' <returns></returns>
    Public Function Connect(ConnectionString As String) As Boolean
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                ' Only the connection string is replaced here. The reconnect through Connect()
                ' closes any open connection before opening with the new string.
                _SQLClient.ConnectionString = ConnectionString
            Case eDatabaseType.ACCESS
                _Access.ConnectionString = ConnectionString
        End Select
        Return Connect()

    End Function

    ''' <summary>
    ''' Disconnect the database connection
    ''' </summary>
    ''' <returns>Ragardless this instance fires always true</returns>
    Public Function Disconnect() As Boolean
        ' This always returns True, whatever state the connection was in before.
        Close()
        Return True
    End Function


    ''' <summary>
    ''' Disconnects from the database and clears the connecitno pool
    ''' </summary>
    ''' <returns></returns>
    Public Function DisconnectAndClearPool() As Boolean
        ' This always returns True once the layer call returns.
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient.DisconnectAndClearPool()
            Case eDatabaseType.ACCESS
                _Access.DisconnectAndClearPool()
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Format the given string to database datetime format. If the string is not a valid date the method will return NULL.
    ''' </summary>
    ''' <param name="Value">The datatime information string that converts to SQL format. Sample dd.MM.yyyy HH:mm:ss</param>
    ''' <param name="Truncate">If true, the time portion will be truncated. If false the time portion will be added.</param>
    ''' <returns></returns>
    Public Function DBFormatDate(Value As String, Optional ByVal Truncate As Boolean = False) As String
        Dim ret As String

        ' Nothing, or the text NULL in any letter case, gives the unquoted SQL keyword NULL.
        ' Callers can therefore concatenate the result straight into a statement.
        If Value Is Nothing OrElse Value.ToUpper = "NULL" Then
            ret = "NULL"
            DBFormatDate = ret
            Exit Function
        End If
        ' IsDate and DateValue parse using the current culture, and an empty or unparseable string
        ' gives NULL. Style 120 is the canonical yyyy-mm-dd hh:mi:ss form. For example, a value
        ' whose time part is 13:05 becomes CONVERT(datetime, 'yyyy-MM-dd 13:05:00', 120) with its
        ' date filled in. A value without a time part gets 00:00:00.
        If IsDate(Value) Then
            ret = "CONVERT(datetime, '" & Format(DateValue(Value), "yyyy-MM-dd") & " " &
                      Format(TimeValue(Value), "HH:mm:ss") & "', 120)"
        Else
            ret = "NULL"
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Format the given string to database datetime format. If the string is not a valid date the method will return NULL.
    ''' </summary>
    ''' <param name="Value">The datatime information string that converts to SQL format. Sample dd.MM.yyyy HH:mm:ss</param>
    ''' <returns></returns>
    Public Function DBFormatDate(Value As DateTime) As String
        ' This goes through the string overload, so both overloads emit the same CONVERT text. The
        ' text is in the ISO order, which every culture reads back the same. The format has whole
        ' seconds only, so any fraction of a second is lost.
        Return DBFormatDate(Format(Value, "yyyy-MM-dd HH:mm:ss"), False)
    End Function

    ''' <summary>
    ''' Format the bool value to database query message
    ''' </summary>
    ''' <param name="tValue">Boolean value of the field</param>
    ''' <returns>Returns "1" if tValue is true, "0" if not</returns>
    Public Function DBFormatBool(tValue As Boolean) As String
        If tValue Then Return "1"
        Return "0"
    End Function

    ''' <summary>
    ''' Format the bool value to database query message
    ''' </summary>
    ''' <param name="tValue">Boolean value of the field as string </param>
    ''' <returns></returns>
    Public Function DBFormatBool(tValue As String) As String
        ' Only "1", or "TRUE" in any letter case, maps to "1". Anything else gives "0", including
        ' Nothing, "yes" and "-1".
        If tValue = "1" OrElse UCase(tValue) = "TRUE" Then Return "1"
        Return "0"
    End Function

    ''' <summary>
    ''' Format the bool value to database query message
    ''' </summary>
    ''' <param name="tValue">Boolean value of the field presented with integers</param>
    ''' <returns></returns>
    Public Function DBFormatBool(tValue As Integer) As String
        ' Only exactly 1 maps to "1". So -1, which is True converted to an integer in VB, gives
        ' "0", as do 2 and 0.
        If tValue = 1 Then Return "1"
        Return "0"
    End Function


    ''' <summary>
    ''' Executes the SQL command
    ''' </summary>
    ''' <param name="SQL">SQL command to execute</param>
    ''' <returns>Returns the DataTable that receives the results of the SQL</returns>
    Public Function GetDataTable(SQL As String) As DataTable
        ' ParseQuery receives Nothing for the parameters, because this overload takes plain SQL
        ' text.
        Dim DummyParams As DatabaseLayerParameter() = Nothing
        ParseQuery(SQL, DummyParams)

        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataTable(SQL)
            Case eDatabaseType.ACCESS
                Return _Access.GetDataTable(SQL)
        End Select

        Return Nothing

    End Function


    ''' <summary>
    ''' Executes the SQL command
    ''' </summary>
    ''' <param name="SQL">SQL command to execute</param>
    ''' <param name="Parameters">Array of parameters</param>
    ''' <returns>Returns the DataTable that receives the results of the SQL</returns>
    Public Function GetDataTable(SQL As String, Parameters() As DatabaseLayerParameter) As DataTable
        ParseQuery(SQL, Parameters)

        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataTable(SQL, ParametersToSQL(Parameters))
            Case eDatabaseType.ACCESS
                Return _Access.GetDataTable(SQL, ParametersToOleDb(Parameters))
        End Select

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the rows of the given table that match the given primary key value
    ''' </summary>
    ''' <param name="TableName">Table name to select</param>
    ''' <param name="PrimaryKeyValue">Primary key value</param>
    ''' <param name="PrimaryKeyName"> The override of the primary key name </param>
    ''' <returns>Returns the DataTable that receives the results</returns>
    ''' <remarks></remarks>
    Public Function GetDataTable(TableName As String, PrimaryKeyValue As String,
                                 Optional PrimaryKeyName As String = "") As DataTable
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataTable(TableName, PrimaryKeyValue, PrimaryKeyName)
            Case eDatabaseType.ACCESS
                Return _Access.GetDataTable(TableName, PrimaryKeyValue, PrimaryKeyName)
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Executes the SQL command
    ''' </summary>
    ''' <param name="TableName">Table name to select</param>
    ''' <param name="WherePart">Where clause</param>
    ''' <returns>Returns the DataTable that receives the results of the SQL</returns>
    ''' <remarks></remarks>
    Public Function GetDataTableWhere(TableName As String, WherePart As String) As DataTable
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataTableWhere(TableName, WherePart)
            Case eDatabaseType.ACCESS
                Return _Access.GetDataTableWhere(TableName, WherePart)
        End Select

        Return Nothing

    End Function


    ''' <summary>
    ''' Executes the SQL command
    ''' </summary>
    ''' <param name="SQL">SQL command to execute</param>
    ''' <param name="Parameters">Array of parameters</param>
    ''' <returns>Returns the DataTable that receives the results of the SQL</returns>
    Public Function GetDataTableParams(SQL As String, Parameters As IDataParameter()) As DataTable
        ParseQuery(SQL, Parameters)

        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataTable(SQL, ParametersToSQL(Parameters))
            Case eDatabaseType.ACCESS
                Return _Access.GetDataTable(SQL, ParametersToOleDb(Parameters))
        End Select

        Return Nothing

    End Function


    ''' <summary>
    ''' Executes the given SQL query
    ''' </summary>
    ''' <param name="SQL">The SQL query to execute</param>
    ''' <returns>Returns a datarow of the result. If the row does not exists returns nothing</returns>
    Public Function GetDataRow(SQL As String) As DataRow
        Select Case DatabaseType

            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataRow(SQL)

            Case eDatabaseType.ACCESS
                Return _Access.GetDataRow(SQL)

        End Select
        Return Nothing

    End Function


    Public Function GetDataRow(TableName As String, PrimaryKeyValue As String,
                               Optional PrimaryKeyName As String = "") As DataRow
        Select Case DatabaseType

            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataRow(TableName, PrimaryKeyValue, PrimaryKeyName)
            Case eDatabaseType.ACCESS
                Return _Access.GetDataRow(TableName, PrimaryKeyValue, PrimaryKeyName)

        End Select
        Return Nothing
    End Function

    Public Function GetDataRow(SQL As String, Parameters() As DatabaseLayerParameter) As DataRow
        ParseQuery(SQL, Parameters)

        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataRow(SQL, ParametersToSQL(Parameters))
            Case eDatabaseType.ACCESS
                Return _Access.GetDataRow(SQL, ParametersToOleDb(Parameters))

        End Select

        Return Nothing
    End Function


    Public Function ExecuteSQL(SQL As String) As Boolean
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.ExecuteSQL(SQL)
            Case eDatabaseType.ACCESS
                Return _Access.ExecuteSQL(SQL)
        End Select

        Return False
    End Function

    Public Function ExecuteSQL(SQL As String, Parameters As IDataParameter()) As Boolean
        ParseQuery(SQL, Parameters)
        Dim ret As Boolean = False
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Dim SQLParameters As SqlClient.SqlParameter() = ParametersToSQL(Parameters)
                ret = _SQLClient.ExecuteSQL(SQL, SQLParameters)
                ' This must run after execution, because the output values exist only on the
                ' converted SqlParameter copies. The caller's own parameter objects see them only
                ' through this copy-back.
                UpdateParameters(Parameters, SQLParameters)
            Case eDatabaseType.ACCESS
                Dim OleDbParameters As OleDb.OleDbParameter() = ParametersToOleDb(Parameters)
                ret = _Access.ExecuteSQL(SQL, OleDbParameters)
                UpdateParameters(Parameters, OleDbParameters)
        End Select

        Return ret
    End Function

    ''' <summary>
    ''' Parameters may be Nothing when the procedure takes none.
    ''' </summary>
    Public Function ExecuteProc(ProcName As String, Optional Parameters As IDataParameter() = Nothing) As DataTable
        ParseQuery(ProcName, Parameters)
        Dim SQLParameters As SqlClient.SqlParameter()
        Dim OleDbParameters As OleDb.OleDbParameter()
        Dim ret As DataTable = Nothing
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                SQLParameters = ParametersToSQL(Parameters)
                ret = _SQLClient.ExecuteProc(ProcName, SQLParameters)
                ' As in ExecuteSQL, output and return values reach the caller's array only through
                ' this copy after the procedure has run.
                UpdateParameters(Parameters, SQLParameters)
            Case eDatabaseType.ACCESS
                OleDbParameters = ParametersToOleDb(Parameters)
                ret = _Access.ExecuteProc(ProcName, OleDbParameters)
                UpdateParameters(Parameters, OleDbParameters)
        End Select
        Return ret
    End Function

    Public Function GetRowCount(TableName As String, Optional WhereExpression As String = "",
                                Optional Parameters As IDataParameter() = Nothing) As Integer

        ' Only the WHERE expression goes through ParseQuery, because that is the only SQL text the
        ' caller supplies here. An unknown type ends without a Return and yields 0.
        ParseQuery(WhereExpression, Parameters)

        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetRowCount(TableName, WhereExpression, ParametersToSQL(Parameters))
            Case eDatabaseType.ACCESS
                Return _Access.GetRowCount(TableName, WhereExpression, ParametersToOleDb(Parameters))
        End Select
    End Function


    ''' <summary>
    ''' Retrieves the first value (field) of the first row from a 
    ''' simple SQL statement which provides a single, one-field 
    ''' result. If it returns a list, this method returns the first
    ''' value in the first row.
    ''' </summary>
    ''' <param name="TableName">Table name to query from</param>
    ''' <param name="FieldName">Field name to retrieve</param>
    ''' <param name="PrimaryKeyValue">Value for primary key (only if you want to query specified row)</param>
    ''' <param name="WhereExpression">Where expression (only if you want to query specified row(s))</param>
    ''' <returns></returns>
    Public Function GetSingleValue(TableName As String, FieldName As String, Optional PrimaryKeyValue As String = "",
                                   Optional WhereExpression As String = "", Optional PrimaryKeyName As String = "") _
        As Object
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetSingleValue(TableName, FieldName, PrimaryKeyValue, WhereExpression, PrimaryKeyName)
            Case eDatabaseType.ACCESS
                Return _Access.GetSingleValue(TableName, FieldName, PrimaryKeyValue, WhereExpression, PrimaryKeyName)
        End Select

        Return Nothing
    End Function

    Public Function GetSingleValue(SQL As String) As Object
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetSingleValue(SQL)
            Case eDatabaseType.ACCESS
                Return _Access.GetSingleValue(SQL)
        End Select

        Return Nothing
    End Function

    Public Function GetSingleValue(SQL As String, Parameters As IDataParameter()) As Object
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetSingleValue(SQL, ParametersToSQL(Parameters))
            Case eDatabaseType.ACCESS
                Return _Access.GetSingleValue(SQL, ParametersToOleDb(Parameters))
        End Select

        Return Nothing
    End Function


    Public Function DeleteDataRow(TableName As String, PrimaryKeyValue As String,
                                  Optional PrimaryKeyName As String = "") As Integer
        Select Case DatabaseType

            Case eDatabaseType.SQLSERVER
                Return _SQLClient.DeleteDataRow(TableName, PrimaryKeyValue, PrimaryKeyName)
            Case eDatabaseType.ACCESS
                Return _Access.DeleteDataRow(TableName, PrimaryKeyValue, PrimaryKeyName)

        End Select
        Return 0

    End Function

    Public Function DeleteDataRows(TableName As String, WherePart As String) As Integer
        Select Case DatabaseType

            Case eDatabaseType.SQLSERVER
                Return _SQLClient.DeleteDataRows(TableName, WherePart)
            Case eDatabaseType.ACCESS
                Return _Access.DeleteDataRows(TableName, WherePart)

        End Select
        Return 0
    End Function


    ''' <summary>
    ''' Retrieves the table definition without any records (the table will be empty )
    ''' </summary>
    ''' <param name="TableName">The table name to retrieve</param>
    ''' <returns></returns>
    Public Function GetDataTableDefinition(TableName As String) As DataTable
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetDataTableDefinition(TableName)
            Case eDatabaseType.ACCESS
                Return _Access.GetDataTableDefinition(TableName)
        End Select

        Return Nothing

    End Function


    Public Function UpdateDataTable(TableName As String, ByRef TB As DataTable, Optional PrimaryKeyName As String = "",
                                    Optional ExcludedFields As String() = Nothing,
                                    Optional IncludedFields As String() = Nothing, Optional OnlyDeleted As Boolean = False,
                                    Optional PrimaryKeyDBType As Types.DatabaseLayerDBType = Types.DatabaseLayerDBType.NUMBER) _
        As Boolean
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.UpdateDataTable(TableName, TB, PrimaryKeyName, ExcludedFields, IncludedFields, OnlyDeleted,
                                                  PrimaryKeyDBType)
            Case eDatabaseType.ACCESS
                Return _Access.UpdateDataTable(TableName, TB, PrimaryKeyName, ExcludedFields, IncludedFields, OnlyDeleted,
                                               PrimaryKeyDBType)
        End Select

        Return False
    End Function

    Public Function InsertDataTable(TableName As String, ByRef TB As DataTable) As Boolean
        ' Only SQL Server has a branch here. For Access the call returns False and TB is left
        ' untouched.
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.InsertDataTable(TableName, TB)
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Copies output values back into the caller's parameters after a call. Input-only parameters
    ''' are skipped; Output, InputOutput and ReturnValue ones are matched by name, ignoring case,
    ''' and the first match wins. A provider parameter with no matching caller name is dropped. A
    ''' SQL array of Nothing means there is nothing to copy.
    ''' </summary>
    Private Sub UpdateParameters(ByRef Parameters As IDataParameter(),
                                 ByRef SQLParameters As SqlClient.SqlParameter())
        If SQLParameters Is Nothing Then Exit Sub

        For Each aP As SqlClient.SqlParameter In SQLParameters
            If aP.Direction = ParameterDirection.Input Then Continue For

            For Each P As IDataParameter In Parameters
                If UCase(aP.ParameterName) = UCase(P.ParameterName) Then
                    P.Value = aP.Value
                    Exit For
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' This is the OleDb version of the copy-back, with the same rules: input-only parameters are
    ''' skipped, the name match ignores case, and the first match wins.
    ''' </summary>
    Private Sub UpdateParameters(ByRef Parameters As IDataParameter(),
                                 ByRef SQLParameters As OleDb.OleDbParameter())

        For Each aP As OleDb.OleDbParameter In SQLParameters
            If aP.Direction = ParameterDirection.Input Then Continue For

            For Each P As IDataParameter In Parameters
                If UCase(aP.ParameterName) = UCase(P.ParameterName) Then
                    P.Value = aP.Value
                    Exit For
                End If
            Next

        Next

    End Sub

    Public Function GetReturnValueDefinition(Optional PrimaryKey As String = "id",
                                             Optional ParamOut As String = "id") As String
        Select Case DatabaseType

            Case eDatabaseType.SQLSERVER
                ' The leading space lets the result be appended directly after an INSERT
                ' statement. For example, ParamOut "NewId" gives " SELECT
                ' @NewId=SCOPE_IDENTITY()". The caller must supply a matching output parameter
                ' named @NewId.
                Return " SELECT @" & ParamOut & "=SCOPE_IDENTITY()"
            Case eDatabaseType.ACCESS
                Return " SELECT @" & ParamOut & "=SCOPE_IDENTITY()"

        End Select
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns a list of the available tables in the database
    ''' </summary>
    ''' <returns>dataset on the list of tables presented as the table name</returns>
    Public Function GetTableList() As DataTable
        Select Case DatabaseType

            Case eDatabaseType.SQLSERVER
                Return _SQLClient.GetTableList()
            Case eDatabaseType.ACCESS
                Return _Access.GetTableList()

        End Select
        Return Nothing

    End Function


    ''' <summary>
    ''' Begin a new transaction
    ''' </summary>
    ''' <returns>Return the transaction object</returns>
    Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                ' The parameterless overload always uses ReadCommitted. Use the other overload for
                ' a different isolation level.
                Return _SQLClient.BeginTransaction(IsolationLevel.ReadCommitted)
            Case eDatabaseType.ACCESS
                Return _Access.BeginTransaction(IsolationLevel.ReadCommitted)
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Begin a new transaction
    ''' </summary>
    ''' <param name="il">Isolation level of the transaction</param>
    ''' <returns>Return the transaction object</returns>
    Public Function BeginTransaction(il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.BeginTransaction(il)
            Case eDatabaseType.ACCESS
                Return _Access.BeginTransaction(il)
        End Select

        Return Nothing
    End Function

    Public Sub ChangeDatabase(databaseName As String) Implements IDbConnection.ChangeDatabase
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient.ChangeDatabase(databaseName)
            Case eDatabaseType.ACCESS
                _Access.ChangeDatabase(databaseName)
        End Select
    End Sub


    Public Sub Close() Implements IDbConnection.Close
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient.Close()
            Case eDatabaseType.ACCESS
                _Access.Close()
        End Select
    End Sub

    ''' <summary>
    ''' The string lives in the active layer, not in this class. Replacing the layer through
    ''' CreateLayer starts with that layer's own value.
    ''' </summary>
    Public Property ConnectionString As String Implements IDbConnection.ConnectionString
        Get
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    Return _SQLClient.ConnectionString
                Case eDatabaseType.ACCESS
                    Return _Access.ConnectionString
            End Select

            Return Nothing
        End Get
        Set(value As String)
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    _SQLClient.ConnectionString = value
                Case eDatabaseType.ACCESS
                    _Access.ConnectionString = value
            End Select
        End Set
    End Property

    Public ReadOnly Property ConnectionTimeout As Integer Implements IDbConnection.ConnectionTimeout
        Get
            Return Me._ConnectionTimeout
        End Get
    End Property

    Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.CreateCommand()

            Case eDatabaseType.ACCESS
                Return _Access.CreateCommand()

        End Select
        Return Nothing
    End Function


    ''' <summary>
    ''' Return the current dataadapter object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateDataAdapter() As IDbDataAdapter
        ' With no Return after the Select, an unknown type yields Nothing.
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                Return _SQLClient.CreateDataAdapter()
            Case eDatabaseType.ACCESS
                Return _Access.CreateDataAdapter()

        End Select


    End Function

    Public ReadOnly Property Database As String Implements IDbConnection.Database
        Get
            Return String.Empty
        End Get
    End Property

    Public Sub Open() Implements IDbConnection.Open
        Select Case DatabaseType
            Case eDatabaseType.SQLSERVER
                _SQLClient.Open()

            Case eDatabaseType.ACCESS
                _Access.Open()

        End Select
    End Sub

    Public ReadOnly Property State As System.Data.ConnectionState Implements System.Data.IDbConnection.State
        Get
            Select Case DatabaseType
                Case eDatabaseType.SQLSERVER
                    Return _SQLClient.State

                Case eDatabaseType.ACCESS
                    Return _Access.State


            End Select


            ' An unknown database type reports Closed instead of throwing.
            Return ConnectionState.Closed
        End Get
    End Property


    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then

            If disposing Then
                ' The active layer's connection is closed and released with the facade.
                Dim Connection As IDisposable = GetConnection
                If Connection IsNot Nothing Then Connection.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' These derive from the layers' ConnectionProperties, so instances can be passed to
    ''' Connect(Prop). The CType there to the base type succeeds.
    ''' </summary>
    Public Class SQLClientConnectionProperties
        Inherits SQLClientLayer.ConnectionProperties

    End Class

    Public Class AccessConnectionProperties
        Inherits AccessLayer.ConnectionProperties

    End Class

End Class
