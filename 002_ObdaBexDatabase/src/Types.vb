Namespace Types

    ''' <summary>
    ''' Column and parameter types of the data layer; Functions.vb maps them to the provider types.
    ''' </summary>
    Public Enum DatabaseLayerDBType
        VARCHAR
        NUMBER
        GUID
        DATETIME
        [BOOLEAN]
        BINARY
        IMAGE
        CURSOR
    End Enum

    ''' <summary>
    ''' Why OnExecuteSQL was raised.
    ''' </summary>
    Public Enum SQLExecutionReason
        INSERT
        UPDATE
        DELETE
    End Enum

End Namespace
