' Holds an OLE DB connection, data adapter and command so a caller can fill and save DataSets. The
' connection string is either passed in or built from one row of an XML config file.
' SetConnection_ turns that string into Connection. SetDataAdapter_ then builds an adapter for a
' SELECT, with insert, update and delete commands generated from it. The one-argument
' SetDataAdapter_ reuses Connection when it is already set, so an earlier SetConnection_(string)
' call wins over the stored string.
Imports System.Data.OleDb
Imports System.IO
Namespace DataAccess
    Public Class CLS_OLEDB_DATA
        Public Property Connection As OleDbConnection
        Public ReadOnly Property DataAdapter As OleDbDataAdapter
        Public Property Command As OleDbCommand
        Private Property cb_ As OleDbCommandBuilder
        Private ReadOnly Property StringConnection As String
        Private ReadOnly Property ds As DataSet

#Region "Constructores"
        Public Sub New()
            Command = New OleDbCommand()
        End Sub
        Public Sub New(ByVal StringConnection As String)
            Me.StringConnection = StringConnection
            Command = New OleDbCommand()
        End Sub
        ''' <summary>
        ''' Registro is the zero-based row in the first table read from the file, and an
        ''' out-of-range index throws. A missing file leaves StringConnection as Nothing.
        ''' </summary>
        Public Sub New(ByVal PathConfig As String, ByVal Registro As Integer)
            If File.Exists(PathConfig) Then
                ds = New DataSet()
                ds.ReadXml(PathConfig)
                Dim ComputerName As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_SERVER), String)
                Dim InstanceName As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_INSTANCE), String)
                Dim Port As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_PORT), String)
                Dim DatabaseName As String = CType(ds.Tables(0).Rows(Registro).Item(NAME_DATABASE), String)
                ' Example: server APP1, instance SQLX, port 1433 and database Sales give Data
                ' Source=APP1\SQLX,1433;Initial Catalog=Sales, using Windows authentication
                ' through SSPI.
                Me.StringConnection = "Provider=SQLOLEDB;Data Source=" & ComputerName & "\" & InstanceName & "," & Port & ";Initial Catalog=" & DatabaseName & ";Integrated Security=SSPI"
            End If
            Command = New OleDbCommand()
        End Sub
#End Region


        Public Sub SetConnection_()
            SetConnection_(StringConnection)
        End Sub
        Public Sub SetConnection_(ByVal StringConnection As String)
            ' Any exception from the constructor is swallowed, so Connection keeps its previous
            ' value, which may be Nothing.
            Try
                Connection = New OleDbConnection(StringConnection)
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
        ''' <summary>
        ''' The adapter is stored before the builder runs. If generating a command fails, for
        ''' example for a SELECT with no key, the catch leaves DataAdapter set with only the
        ''' commands assigned before the failure.
        ''' </summary>
        Public Sub SetDataAdapter_(ByVal Query As String, ByVal Connection As OleDbConnection)
            Try
                _DataAdapter = New OleDbDataAdapter(Query, Connection)
                cb_ = New OleDbCommandBuilder(_DataAdapter)
                _DataAdapter.InsertCommand = cb_.GetInsertCommand()
                _DataAdapter.UpdateCommand = cb_.GetUpdateCommand()
                _DataAdapter.DeleteCommand = cb_.GetDeleteCommand()
            Catch
            End Try
        End Sub
    End Class
End Namespace
