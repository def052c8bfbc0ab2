Namespace DataAccess
    ''' <summary>
    ''' Column names of the XML server-settings file that CLS_SQL_DATA and CLS_OLEDB_DATA read in
    ''' New(PathConfig, Registro): the first table of the file holds one row a server.
    ''' </summary>
    Public Module ServerSettingsNames
        Public Const NAME_SERVER As String = "SERVER"
        Public Const NAME_INSTANCE As String = "INSTANCE"
        Public Const NAME_PORT As String = "PORT"
        Public Const NAME_DATABASE As String = "DATABASE"
    End Module
End Namespace
