' Translates the data layer's own parameter descriptions and query text into what the SqlClient
' and OleDb providers expect. ConvertTypeToSQLType maps a single DatabaseLayerDBType to an
' SqlDbType. ParametersToSQL and ParametersToOleDb copy whole DatabaseLayerParameter arrays into
' provider parameter arrays, each with its own type mapping. ParseQuery rewrites an Oracle-style
' query in place, turning colon-prefixed parameter names into at-prefixed ones in both the SQL and
' the parameter objects, and swaps a few Oracle functions and operators for SQL Server ones.
' Calling ParseQuery before ParametersToSQL gives the SqlParameter objects names with the @
' prefix, and nothing is kept between calls.
Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Module Functions

    ''' --- <summary>
    ''' --- Konwertuje typy dla warstwy dostępu do danych na typy bazodanowe.
    ''' ---
    ''' --- </summary>
    ''' --- <param name="LayerType">
    ''' --- Typ wejściowy dla warstwy.
    ''' --- </param>
    ''' --- <returns>
    ''' --- SqlDbType
    ''' --- </returns>
    ''' --- <remarks>
    ''' --- </remarks>
    Public Function ConvertTypeToSQLType(ByVal LayerType As Types.DatabaseLayerDBType) As SqlDbType
        ' Each member of the layer's enum is matched to an SqlDbType; NUMBER becomes Float, so
        ' numeric values travel as double-precision floating point.
        Select Case LayerType
            Case Types.DatabaseLayerDBType.BINARY
                Return SqlDbType.Binary
            Case Types.DatabaseLayerDBType.BOOLEAN
                Return SqlDbType.Bit
            Case Types.DatabaseLayerDBType.CURSOR
                Return SqlDbType.BigInt
            Case Types.DatabaseLayerDBType.DATETIME
                Return SqlDbType.DateTime
            Case Types.DatabaseLayerDBType.GUID
                Return SqlDbType.UniqueIdentifier
            Case Types.DatabaseLayerDBType.IMAGE
                Return SqlDbType.Image
            Case Types.DatabaseLayerDBType.NUMBER
                Return SqlDbType.Float
            Case Types.DatabaseLayerDBType.VARCHAR
                Return SqlDbType.VarChar
        End Select
    End Function

    ''' --- <summary>
    ''' --- Konweter tabeli <seealso cref="DatabaseLayerParameter">DatabaseLayerParameter</seealso>
    ''' --- na <seealso cref="Data.SqlClient.SqlParameter">SqlParameter</seealso>
    ''' ---
    ''' --- </summary>
    ''' --- <param name="Parameter">
    ''' --- Tablica paramterów <seealso cref="DatabaseLayerParameter">DatabaseLayerParameter</seealso>
    ''' --- </param>
    ''' --- <returns>
    ''' --- Tablica paramterów <seealso cref="Data.SqlClient.SqlParameter">SqlParameter</seealso> lub Nothing.
    ''' --- </returns>
    ''' --- <remarks>
    ''' --- </remarks>
    Public Function ParametersToSQL(ByVal Parameter() As DatabaseLayerParameter) As System.Data.SqlClient.SqlParameter()
        ' A Nothing array yields Nothing rather than an empty array, so callers must check the
        ' result before using it.
        If Parameter Is Nothing Then Return Nothing

        Dim _item As DatabaseLayerParameter
        ' Starts as Nothing and gains elements only as non-null items arrive, so an input holding
        ' nothing but Nothing entries also returns Nothing.
        Dim Params() As System.Data.SqlClient.SqlParameter = Nothing
        Dim count As Integer = 0
        Dim _value As System.Data.SqlClient.SqlParameter

        For Each _item In Parameter
            ' Nothing entries are skipped without taking a slot; for input {a, Nothing, b} the
            ' result has two elements, a's at index 0 and b's at index 1.
            If _item Is Nothing Then Continue For

            ' Grows the array by one while keeping earlier elements, so count is both the next
            ' free index and, after the loop, the number of converted parameters.
            ReDim Preserve Params(count)

            _value = New System.Data.SqlClient.SqlParameter

            ' Types without a case here, such as CURSOR, leave the new SqlParameter's default type
            ' in place.
            Select Case _item.LayerDBType
                Case Types.DatabaseLayerDBType.VARCHAR
                    _value.SqlDbType = SqlDbType.VarChar
                Case Types.DatabaseLayerDBType.NUMBER
                    _value.SqlDbType = SqlDbType.Float
                Case Types.DatabaseLayerDBType.GUID
                    _value.SqlDbType = SqlDbType.UniqueIdentifier
                Case Types.DatabaseLayerDBType.DATETIME
                    _value.SqlDbType = SqlDbType.DateTime
                Case Types.DatabaseLayerDBType.BOOLEAN
                    _value.SqlDbType = SqlDbType.Bit
                Case Types.DatabaseLayerDBType.BINARY
                    _value.SqlDbType = SqlDbType.Binary
                Case Types.DatabaseLayerDBType.IMAGE
                    _value.SqlDbType = SqlDbType.Image
            End Select

            ' The remaining properties are copied one to one, including Direction, so output and
            ' return-value parameters keep their role.
            _value.Direction = _item.Direction
            _value.IsNullable = _item.IsNullable
            _value.ParameterName = _item.ParameterName
            _value.Size = _item.Size
            _value.Precision = _item.Precision
            _value.Scale = _item.Scale
            _value.SourceColumn = _item.SourceColumn
            _value.Value = _item.Value

            Params(count) = _value

            count += 1
        Next

        Return Params
    End Function

    ''' --- <summary>
    ''' --- Konweter tabeli <seealso cref="DatabaseLayerParameter">DatabaseLayerParameter</seealso>
    ''' --- na <seealso cref="OleDb.OleDbParameter">OleDbParameter</seealso>
    ''' ---
    ''' --- </summary>
    ''' --- <param name="Parameter">
    ''' --- Tablica paramterów <seealso cref="DatabaseLayerParameter">DatabaseLayerParameter</seealso>
    ''' --- </param>
    ''' --- <returns>
    ''' --- Tablica paramterów <seealso cref="OleDb.OleDbParameter">OleDbParameter</seealso> lub Nothing
    ''' --- </returns>
    ''' --- <remarks>
    ''' --- </remarks>
    Public Function ParametersToOleDb(ByVal Parameter() As DatabaseLayerParameter) As OleDbParameter()
        ' Same contract as ParametersToSQL: Nothing in gives Nothing out, Nothing entries are
        ' dropped, and the result holds only the converted items in input order.
        If Parameter Is Nothing Then Return Nothing

        Dim _item As DatabaseLayerParameter
        Dim _params() As OleDbParameter = Nothing
        Dim _count As Integer = 0
        Dim _value As OleDbParameter

        For Each _item In Parameter
            If _item Is Nothing Then Continue For

            ReDim Preserve _params(_count)
            _value = New OleDbParameter

            ' Both BINARY and IMAGE become Binary here; NUMBER becomes Numeric, for which the
            ' Precision and Scale copied below apply.
            Select Case _item.LayerDBType
                Case Types.DatabaseLayerDBType.VARCHAR
                    _value.OleDbType = OleDb.OleDbType.VarChar
                Case Types.DatabaseLayerDBType.NUMBER
                    _value.OleDbType = OleDb.OleDbType.Numeric
                Case Types.DatabaseLayerDBType.GUID
                    _value.OleDbType = OleDb.OleDbType.Guid
                Case Types.DatabaseLayerDBType.DATETIME
                    _value.OleDbType = OleDb.OleDbType.Date
                Case Types.DatabaseLayerDBType.BOOLEAN
                    _value.OleDbType = OleDb.OleDbType.Boolean
                Case Types.DatabaseLayerDBType.BINARY
                    _value.OleDbType = OleDb.OleDbType.Binary
                Case Types.DatabaseLayerDBType.IMAGE
                    _value.OleDbType = OleDb.OleDbType.Binary
            End Select

            _value.Direction = _item.Direction
            _value.IsNullable = _item.IsNullable
            _value.ParameterName = _item.ParameterName
            _value.Size = _item.Size
            _value.Precision = _item.Precision
            _value.Scale = _item.Scale
            _value.SourceColumn = _item.SourceColumn
            _value.Value = _item.Value

            _params(_count) = _value

            _count += 1
        Next


        Return _params
    End Function

    ''' <summary>
    ''' Both arguments are ByRef: the caller's SQL variable receives the rewritten text, and the
    ''' parameter objects in the array are renamed in place.
    ''' </summary>
    Public Sub ParseQuery(ByRef SQL As String, ByRef Parameter() As DatabaseLayerParameter)

        Dim Prefix As String = String.Empty
        Dim NewParameterName As String = String.Empty
        Dim Item As DatabaseLayerParameter

        If Not Parameter Is Nothing AndAlso Parameter.Length > 0 Then
            For Each Item In Parameter
                If Not Item Is Nothing Then
                    ' Only the first character is checked; names not starting with a colon are
                    ' left unchanged, both in the SQL and on the parameter.
                    Prefix = Mid(Item.ParameterName, 1, 1)

                    If Prefix = ":" Then
                        'BARDZO wolne
                        NewParameterName = Item.ParameterName.Replace(":", "@")
                        ' Every case-insensitive match of the old name in the SQL is replaced,
                        ' e.g. ':id' in 'WHERE ID = :id' becomes '@id', the same name then stored
                        ' on the parameter.
                        SQL = Regex.Replace(SQL, Item.ParameterName, Regex.Escape(NewParameterName), RegexOptions.IgnoreCase)

                        ' Renaming after the SQL rewrite lets the pattern above still use the
                        ' colon form; a later ParametersToSQL call copies this @ name into the
                        ' SqlParameter.
                        Item.ParameterName = NewParameterName
                    End If
                End If
            Next
        End If

        ' Translates Oracle syntax to SQL Server: NVL to ISNULL, SYSDATE to GETDATE() and the ||
        ' concatenation operator to +. String.Replace is case-sensitive, so only all-uppercase or
        ' all-lowercase spellings are matched; 'Nvl' stays as written.
        SQL = SQL.Replace("NVL", "ISNULL").Replace("nvl", "isnull").Replace("SYSDATE", "GETDATE()").Replace("sysdate", "getdate()").Replace("||", "+")

    End Sub

End Module
