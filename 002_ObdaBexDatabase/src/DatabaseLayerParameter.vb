Imports ObdaBex.Database.Types

''' <summary>
''' A provider-neutral parameter: ParametersToSQL and ParametersToOleDb turn it into the provider's
''' own parameter, and DatabaseLayer copies output values back into it.
''' </summary>
Public Class DatabaseLayerParameter
    Implements IDbDataParameter

    Public Property ParameterName As String Implements IDataParameter.ParameterName
    Public Property LayerDBType As DatabaseLayerDBType = DatabaseLayerDBType.VARCHAR
    Public Property Value As Object Implements IDataParameter.Value
    Public Property Direction As ParameterDirection = ParameterDirection.Input Implements IDataParameter.Direction
    Public Property IsNullable As Boolean = True
    Public Property Size As Integer Implements IDbDataParameter.Size
    Public Property Precision As Byte Implements IDbDataParameter.Precision
    Public Property Scale As Byte Implements IDbDataParameter.Scale
    Public Property SourceColumn As String = String.Empty Implements IDataParameter.SourceColumn
    Public Property SourceVersion As DataRowVersion = DataRowVersion.Current Implements IDataParameter.SourceVersion
    Public Property DbType As DbType = DbType.String Implements IDataParameter.DbType

    Private ReadOnly Property IDataParameter_IsNullable As Boolean Implements IDataParameter.IsNullable
        Get
            Return IsNullable
        End Get
    End Property

    Public Sub New(ParameterName As String, LayerDBType As DatabaseLayerDBType)
        Me.ParameterName = ParameterName
        Me.LayerDBType = LayerDBType
    End Sub

    Public Sub New(ParameterName As String, LayerDBType As DatabaseLayerDBType, Size As Integer, SourceColumn As String)
        Me.New(ParameterName, LayerDBType)
        Me.Size = Size
        Me.SourceColumn = SourceColumn
    End Sub

    ''' <summary>
    ''' A text parameter holding the value, as TransactionManager gives the key of the row it updates.
    ''' </summary>
    Public Sub New(ParameterName As String, Value As Object)
        Me.ParameterName = ParameterName
        Me.Value = Value
    End Sub

End Class
