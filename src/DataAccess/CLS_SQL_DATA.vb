' Wraps a SqlClient connection, data adapter and command so a caller can fill and save DataSets or
' run a statement. The connection string comes from the constructor, either passed in or assembled
' from one row of an XML config file. SetConnection_ turns it into Connection. SetDataAdapter_ and
' SetCommand_ create Connection only when none exists, so an earlier SetConnection_(string) call
' overrides the stored string for later calls. CLS_DATA reuses all of this through inheritance.
Imports System.Data.SqlClient
Imports System.IO
Namespace DataAccess
    Public Class CLS_SQL_DATA
        Public Property Connection As SqlConnection
        Public ReadOnly Property DataAdapter As SqlDataAdapter
        Public Property Command As SqlCommand
        Private Property cb_ As SqlCommandBuilder
        Private ReadOnly Property StringConnection As String
        Private ReadOnly Property ds As DataSet

#Region "Constructores"
        Public Sub New()
            Command = New SqlCommand()
        End Sub
        Public Sub New(ByVal StringConnection As String)
            Me.StringConnection = StringConnection
            Command = New SqlCommand()
        End Sub
        Public Sub New(ByVal PathConfig As String, ByVal Registro As Integer)
            ' Registro picks the zero-based row of the first table in the file. A missing file
            ' leaves StringConnection as Nothing.
            If File.Exists(PathConfig) Then
                ds = New DataSet()
                ds.ReadXml(PathConfig)
                Dim ComputerName As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_SERVER), String)
                Dim InstanceName As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_INSTANCE), String)
                Dim port As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_PORT), String)
                Dim DatabaseName As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_DATABASE), String)
                ' Example: server DB1, instance MAIN, port 1450 and database Stock give
                ' Server=DB1\MAIN,1450;Database=Stock.
                Me.StringConnection = "Server=" & ComputerName & "\" & InstanceName & "," & port & ";Database=" & DatabaseName
            End If
            Command = New SqlCommand()
        End Sub
#End Region

        Public Sub SetConnection_()
            SetConnection_(StringConnection)
        End Sub
        ''' <summary>
        ''' Exceptions are swallowed here, so Connection keeps its previous value, possibly Nothing.
        ''' </summary>
        Public Sub SetConnection_(ByVal StringConnection As String)
            Try
                Connection = New SqlConnection(StringConnection)
            Catch
            End Try
        End Sub
        Public Sub SetDataAdapter_(ByVal query As String)
            If Connection Is Nothing Then
                SetConnection_()
            End If
            SetDataAdapter_(query, Connection)
        End Sub
        Public Sub SetDataAdapter_(ByVal query As String, StringConnection As String)
            SetConnection_(StringConnection)
            SetDataAdapter_(query, Connection)
        End Sub
        Public Sub SetDataAdapter_(ByVal query As String, ByVal Connection As SqlConnection)
            Try
                ' The adapter is assigned before the builder runs. If command generation fails,
                ' for example for a SELECT without a key, the catch leaves DataAdapter set but
                ' missing the commands not yet assigned.
                _DataAdapter = New SqlDataAdapter(query, Connection)
                cb_ = New SqlCommandBuilder(_DataAdapter)
                ' Bracket quoting lets the generated commands handle table or column names that
                ' contain spaces or are reserved words.
                cb_.QuotePrefix = "["
                cb_.QuoteSuffix = "]"
                _DataAdapter.InsertCommand = cb_.GetInsertCommand()
                _DataAdapter.UpdateCommand = cb_.GetUpdateCommand()
                _DataAdapter.DeleteCommand = cb_.GetDeleteCommand()
            Catch
            End Try
        End Sub
        Public Sub SetCommand_(ByVal query As String)
            If Connection Is Nothing Then
                SetConnection_()
            End If
            ' This replaces Command outright, dropping any parameters set on the previous one.
            Command = New SqlCommand(query, Connection)
        End Sub

    End Class
End Namespace
