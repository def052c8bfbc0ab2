' Opens up to three SQL Server connections, each with its own read-committed transaction, using
' connection strings taken from configuration when the object is built, and later closes them all
' with either commit or rollback. A database whose connection string is blank is skipped, and its
' transaction stays Nothing, which tells the closing methods to leave it alone. The three
' databases are committed one after another, not as one transaction, so a failure partway through
' leaves the earlier databases already committed. Both closing methods clear the shared
' SqlHelper.CHKConnections reference only when every close succeeds.
Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.Classes
Imports LORVAVEX.EVRERA.EntityObjects.Password
Imports LORVAVEX.EVRERA.EntityObjects.ACC
Imports LORVAVEX.EVRERA.EntityObjects.HISE
Imports [GLOBAL]
Namespace Clases
''' <summary>
''' Clase para manejar conecciones
''' </summary>
''' <remarks></remarks>
Public Class CLS_CHKConnections
    ''' <summary>
    ''' The strings are copied into properties, so they can be changed before
    ''' StartConnectionsAndTransactions to point this instance at other databases.
    ''' </summary>
    Public Sub New()
        SystemConnectionString = CONFIG.SystemConnectionString
        EstuderConnectionString = CONFIG.EstuderConnectionString
        PassConnectionString = CONFIG.PassConnectionString
    End Sub

    ''' <summary>
    ''' Opens the system, estuder and password databases in that order; if one fails, any connection
    ''' opened before it stays open with its transaction pending.
    ''' </summary>
    Sub StartConnectionsAndTransactions()
        Try
            '----------SISTEMA--------------
            If Not String.IsNullOrWhiteSpace(SystemConnectionString) Then
                ConnectionEbook = New SqlConnection(SystemConnectionString)
                ConnectionEbook.Open()
                TransactionEbook = ConnectionEbook.BeginTransaction(IsolationLevel.ReadCommitted)
            End If
            '-----------ESTUDER--------------
            If Not String.IsNullOrWhiteSpace(EstuderConnectionString) Then
                ConnectionEstuder = New SqlConnection(EstuderConnectionString)
                ConnectionEstuder.Open()
                TransactionEstuder = ConnectionEstuder.BeginTransaction(IsolationLevel.ReadCommitted)
            End If
            '-----------PASSWORD--------------
            If Not String.IsNullOrWhiteSpace(PassConnectionString) Then
                ConnectionPassword = New SqlConnection(PassConnectionString)
                ConnectionPassword.Open()
                TransactionPassword = ConnectionPassword.BeginTransaction(IsolationLevel.ReadCommitted)
            End If
        Catch ex As Exception
            ' Only the inner message survives; the original exception is not attached as
            ' InnerException.
            Throw New Exception(String.Format("Error al tratar de de abrir conexiones de {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Each block is guarded by its transaction rather than its connection, because a connection is
    ''' only ever created together with its transaction.
    ''' </summary>
    Sub CloseWithCommit()
        Try
            If TransactionEbook IsNot Nothing Then
                'EBOOK
                TransactionEbook.Commit()
                ConnectionEbook.Close()
                ConnectionEbook.Dispose()
            End If
            'ESTUDER
            If TransactionEstuder IsNot Nothing Then
                TransactionEstuder.Commit()
                ConnectionEstuder.Close()
                ConnectionEstuder.Dispose()
            End If
            'PASSWORD
            If TransactionPassword IsNot Nothing Then
                TransactionPassword.Commit()
                ConnectionPassword.Close()
                ConnectionPassword.Dispose()
            End If
            ' Reached only after all three blocks succeed; if any commit throws, the catch rewraps
            ' the error and this reference stays set.
            SqlHelper.CHKConnections = Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("Error al tratar de de CONMMIT y cerrar transacciones de {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Same order and guards as CloseWithCommit, rolling back each open transaction instead of
    ''' committing it.
    ''' </summary>
    Sub CloseWithRollBack()
        Try
            If TransactionEbook IsNot Nothing Then
                'EBOOK
                TransactionEbook.Rollback()
                ConnectionEbook.Close()
                ConnectionEbook.Dispose()
            End If
            'ESTUDER
            If TransactionEstuder IsNot Nothing Then
                TransactionEstuder.Rollback()
                ConnectionEstuder.Close()
                ConnectionEstuder.Dispose()
            End If
            'PASSWORD
            If TransactionPassword IsNot Nothing Then
                TransactionPassword.Rollback()
                ConnectionPassword.Close()
                ConnectionPassword.Dispose()
            End If
            SqlHelper.CHKConnections = Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("Error al tratar de de CONMMIT y cerrar transacciones de {0}", ex.Message))
        End Try
    End Sub

    Public Property PassConnectionString As String
    Public Property EstuderConnectionString As String
    Public Property SystemConnectionString As String

    '----------------------SISTEMA-------------------
    Public Property ConnectionEbook As SqlConnection
    ''' <summary>
    ''' Not Nothing only after that database opened successfully, which the close methods rely on.
    ''' </summary>
    Public Property TransactionEbook As SqlTransaction
    '----------------------ESTUDER-------------------
    Public Property ConnectionEstuder As SqlConnection
    Public Property TransactionEstuder As SqlTransaction
    '----------------------PASSWORD------------------
    Public Property ConnectionPassword As SqlConnection
    Public Property TransactionPassword As SqlTransaction

End Class
End Namespace
