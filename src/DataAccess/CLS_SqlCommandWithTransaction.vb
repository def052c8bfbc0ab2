' Runs several SQL statements in one ReadCommitted transaction on a connection that the
' constructor opens. Each Execute method hands the shared Connection and Transaction to SqlHelper,
' so the statements commit or roll back together. The caller ends the work with CommitTransaction
' or RollBackTransaction, and each closes the connection afterwards. Errors from opening,
' committing or rolling back are written to the console and rethrown as a plain Exception carrying
' only the message text.
Imports System.Data.SqlClient

Namespace DataAccess
    Public Class CLS_SqlCommandWithTransaction
        Implements IDisposable
        Public Property Connection As SqlConnection
        Public Property Transaction As SqlTransaction
        ''' <summary>
        ''' Makes Dispose(Boolean) act on its first call only.
        ''' </summary>
        Private _disposedValue As Boolean = False 'Para detectar llamadas redundantes

#Region "Constructor"
        Public Sub New(ConnectionString As String)
            Abrir(ConnectionString)
        End Sub
#End Region
#Region "Open"
        ''' <summary>
        ''' If Open fails, Connection is set but closed and Transaction stays Nothing, and the
        ''' caller gets the rethrown exception instead of an object.
        ''' </summary>
        Private Sub Abrir(ConnectionString As String)
            Try
                Connection = New SqlConnection(ConnectionString)
                Connection.Open()
                Transaction = Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Catch ex As Exception
                Dim Message As String = String.Format("Error al abrir conexión:{0}", ex.Message)
                System.Console.WriteLine(Message)
                ' The original exception is not attached as InnerException, so only its message
                ' reaches the caller.
                Throw New Exception(Message)
            End Try
        End Sub
#End Region

#Region "Execute"
        Public Function ExecuteDatable(ByVal SelectStatement As String) As DataTable
            ' Only Transaction is passed here, and its Connection property leads to the same open
            ' connection.
            Return SqlHelper.ExecuteDatatable(SelectStatement, Transaction)
        End Function
        Public Function ExecuteScalar(ByVal SqlStatement As String) As Object
            Return SqlHelper.ExecuteScalar(SqlStatement, Connection, Transaction)
        End Function
        Public Function ExecuteNonQuery(ByVal SqlStatement As String) As Integer
            Return SqlHelper.ExecuteNonQuery(SqlStatement, Connection, Transaction, 0)
        End Function
#End Region

        Public Sub CommitTransaction()
            Try
                If Transaction IsNot Nothing Then
                    Transaction.Commit()
                    Transaction.Dispose()
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al abrir conexión:{0}", ex.Message)
                System.Console.WriteLine(Message)
                Throw New Exception(Message)
            Finally
                ' Cerrar runs in Finally, so the connection closes even when Commit throws. After
                ' either end call, the object can run no further statements.
                Cerrar()
            End Try
        End Sub
        Public Sub RollBackTransaction()
            Try
                If Transaction IsNot Nothing Then
                    Transaction.Rollback()
                    Transaction.Dispose()
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("Error al realizar reversioin de operaciones:{0}", ex.Message)
                System.Console.WriteLine(Message)
                Throw New Exception(Message)
            Finally
                Cerrar()
            End Try
        End Sub
        ''' <summary>
        ''' Only an open connection is closed and disposed here. One that never opened is left for
        ''' Dispose.
        ''' </summary>
        Private Sub Cerrar()
            If Connection IsNot Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Sub

#Region "IDisposable Support"

        ''' <summary>
        ''' Transaction is disposed only when called through Dispose(), while the connection is
        ''' closed and disposed on the first run either way. Calling this after a commit or rollback
        ''' disposes those objects again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    If Transaction IsNot Nothing Then
                        Transaction.Dispose()
                    End If
                End If
                If (Connection IsNot Nothing) Then
                    If (Connection.State = ConnectionState.Open) Then
                        Connection.Close()
                    End If
                End If
                If (Connection IsNot Nothing) Then
                    Connection.Dispose()
                End If
            End If
            _disposedValue = True
        End Sub

        '  El código agregado por Visual Basic para implementar el modelo de desechable correctamente.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' No cambie este código. Coloque el código de limpieza en Dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
End Namespace
