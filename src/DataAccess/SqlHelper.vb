Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text

Namespace DataAccess

Public Class SqlHelper
    Public Const VWBaseName As String = "uvw_Query_"

#Region "Routines to handle connections and transactions"

    ''' <summary>
    ''' Process-wide shared state read by GetCHKConnections. When it is set, any string-based
    ''' wrapper whose connection string matches one of its three connections runs on that open
    ''' connection and its transaction instead of opening a new one. While it is Nothing, each call
    ''' opens and closes its own connection.
    ''' </summary>
    Public Shared _CHKConnections As Clases.CLS_CHKConnections

    ''' <summary>
    ''' Reads and writes the same value as the public field. Assigning through either one changes
    ''' routing for every later call in the process.
    ''' </summary>
    Public Shared Property CHKConnections As Clases.CLS_CHKConnections
        Get
            Return _CHKConnections
        End Get
        Set(value As Clases.CLS_CHKConnections)
            _CHKConnections = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a connection string to one of the three shared connection and transaction pairs.
    ''' Returns Nothing when no pairs are set or none matches. Matching is by substring: the first
    ''' shared connection whose ConnectionString contains the database name wins, checked in the
    ''' order Ebook, Estuder, Password. When the string names no database, the extracted data source
    ''' is matched instead. Every string-based wrapper below calls this first, so a match makes its
    ''' work join the open transaction.
    ''' </summary>
    Public Shared Function GetCHKConnections(ConnectionString As String) As Tuple(Of SqlConnection, SqlTransaction)
        ' With no shared connections set, none matches.
        If CHKConnections Is Nothing Then Return Nothing

        Dim vsDatabase As String
        Dim vnStart As Integer
        Dim vsDataSource As String = Nothing

        ' The builder parses the string, so a malformed connection string throws here, before any
        ' wrapper reaches its own connection path.
        Dim CN As New SqlConnectionStringBuilder(ConnectionString)

        vsDatabase = Nothing
        If CN IsNot Nothing Then
            vsDatabase = CN.InitialCatalog
        End If
        If Not String.IsNullOrEmpty(vsDatabase) Then
            ' The null-conditional operator turns a missing shared connection into a Nothing
            ' Boolean, which If treats as False, so the next candidate is tried. Because the test
            ' is a substring test, a short catalog name can also match a longer name in another
            ' connection's string. The order of these checks then decides which pair is returned.
            If CHKConnections.ConnectionEbook?.ConnectionString.Contains(vsDatabase) Then
                Return New Tuple(Of SqlConnection, SqlTransaction)(CHKConnections.ConnectionEbook, CHKConnections.TransactionEbook)
            ElseIf CHKConnections.ConnectionEstuder?.ConnectionString.Contains(vsDatabase) Then
                Return New Tuple(Of SqlConnection, SqlTransaction)(CHKConnections.ConnectionEstuder, CHKConnections.TransactionEstuder)
            ElseIf CHKConnections.ConnectionPassword?.ConnectionString.Contains(vsDatabase) Then
                Return New Tuple(Of SqlConnection, SqlTransaction)(CHKConnections.ConnectionPassword, CHKConnections.TransactionPassword)
            End If
        Else
            ' Without a database name, the data source is cut out of the raw text. It starts 16
            ' characters after the start of the first marker and runs up to the next occurrence of
            ' the closing text. For example, with the marker at index 12, vnStart is 28 and the
            ' value runs from 28 to the closing text found at or after 28. If the closing text is
            ' absent, IndexOf gives -1, the length goes negative and Substring throws.
            If ConnectionString.Contains(am.gs(1897508048)) Then
                vnStart = ConnectionString.IndexOf(am.gs(1897508048)) + 16
                vsDataSource = ConnectionString.Substring(vnStart, ConnectionString.IndexOf(am.gs(1897472933), vnStart) - vnStart)
                If vsDataSource IsNot Nothing Then
                    If CHKConnections.ConnectionEbook?.ConnectionString.Contains(vsDataSource) Then
                        Return New Tuple(Of SqlConnection, SqlTransaction)(CHKConnections.ConnectionEbook, CHKConnections.TransactionEbook)
                    ElseIf CHKConnections.ConnectionEstuder?.ConnectionString.Contains(vsDataSource) Then
                        Return New Tuple(Of SqlConnection, SqlTransaction)(CHKConnections.ConnectionEstuder, CHKConnections.TransactionEstuder)
                    ElseIf CHKConnections.ConnectionPassword?.ConnectionString.Contains(vsDataSource) Then
                        Return New Tuple(Of SqlConnection, SqlTransaction)(CHKConnections.ConnectionPassword, CHKConnections.TransactionPassword)
                    End If
                End If

            End If
        End If

        ' Reached when neither the catalog nor the data source matches, or when the string holds
        ' neither a catalog nor the marker.
        Return Nothing
    End Function
#End Region

#Region "SqlCommand Wrappers"

#Region "Datatable"
    ''' <summary>
    ''' Uses a 90-second command timeout and no parameters.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, ConnectionString As String) As DataTable
        Return ExecuteDatatable(SelectStatement, ConnectionString, 90)
    End Function
    Public Shared Function ExecuteDatatable(SelectStatement As String, ConnectionString As String, CommandTimeout As Integer) As DataTable
        Return ExecuteDatatable(SelectStatement, Nothing, ConnectionString, CommandTimeout)
    End Function
    ''' <summary>
    ''' Fills a new DataTable from SelectStatement, adding the named Parameters first; Parameters
    ''' may be Nothing. Any failure, including an empty statement or connection string, is written
    ''' to the console and rethrown as a plain Exception. Its message is a fixed prefix plus the
    ''' original message; the original exception type and stack are not attached.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, Parameters As Hashtable, ConnectionString As String, CommandTimeout As Integer) As DataTable
        Try
            If Not String.IsNullOrEmpty(SelectStatement) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                Dim oDS As New DataTable

                ' On a shared match the command joins the shared transaction, and the connection
                ' stays open for its owner.
                Dim TC = GetCHKConnections(ConnectionString)
                If TC IsNot Nothing Then
                    ' Disposes the command and adapter when the block ends; the shared connection
                    ' is not disposed, because CHKConnections owns it.
                    Using oCmd As New SqlCommand(SelectStatement, TC.Item1, TC.Item2) With {.CommandTimeout = CommandTimeout}, oAdap As New SqlDataAdapter(oCmd)
                        AddParameters(oCmd, Parameters)
                        oAdap.Fill(oDS)
                    End Using
                    Return oDS
                Else
                    ' Private path: a connection used only for this call.
                    Dim oConn As New SqlConnection(ConnectionString)
                    Dim oCmd As SqlCommand
                    Dim oAdap As SqlDataAdapter
                    ' The connection is opened before Fill, so Fill leaves it open afterwards. The
                    ' Close and Dispose calls below are what release it.
                    oConn.Open()
                    oCmd = New SqlCommand(SelectStatement, oConn)
                    oCmd.CommandTimeout = CommandTimeout
                    If Not Parameters Is Nothing Then
                        AddParameters(oCmd, Parameters)
                    End If

                    oAdap = New SqlDataAdapter(oCmd)
                    oAdap.Fill(oDS)
                    oConn.Close()

                    If oConn IsNot Nothing Then oConn.Dispose()
                    If oCmd IsNot Nothing Then oCmd.Dispose()
                    If oAdap IsNot Nothing Then oAdap.Dispose()

                    Return oDS
                End If
            Else
                ' Thrown inside the Try, so the caller gets it back re-wrapped by the Catch below,
                ' with the prefix added.
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = am.gs(1897508627) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    ''' <summary>
    ''' Runs on a caller-owned connection inside the given transaction. A Nothing connection makes
    ''' the ConnectionString check throw, and the Catch wraps that like any other failure. Fill
    ''' opens a closed connection and closes it again afterwards, so the connection may be passed
    ''' open or closed.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection, Transaction As SqlTransaction) As DataTable
        Try
            If Not String.IsNullOrEmpty(SelectStatement) AndAlso Not String.IsNullOrEmpty(Connection.ConnectionString) Then
                Dim oCmd As SqlCommand
                Dim oDs As New DataTable
                Dim oAdap As SqlDataAdapter

                oCmd = New SqlCommand(SelectStatement, Connection, Transaction)
                ' Reuses the connection's ConnectionTimeout, the seconds allowed for connecting,
                ' as the command timeout.
                oCmd.CommandTimeout = Connection.ConnectionTimeout

                oAdap = New SqlDataAdapter(oCmd)
                oAdap.Fill(oDs)

                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oAdap IsNot Nothing Then oAdap.Dispose()

                Return oDs
            Else
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = am.gs(1897508627) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function
    ''' <summary>
    ''' Same as the previous overload, but takes an explicit command timeout in seconds instead of
    ''' reusing the connect timeout.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection, Transaction As SqlTransaction, CommandTimeout As Integer) As DataTable
        Try
            If Not String.IsNullOrEmpty(SelectStatement) AndAlso Not String.IsNullOrEmpty(Connection.ConnectionString) Then
                Dim oCmd As SqlCommand
                Dim oDs As New DataTable
                Dim oAdap As SqlDataAdapter

                oCmd = New SqlCommand(SelectStatement, Connection, Transaction)
                oCmd.CommandTimeout = CommandTimeout

                oAdap = New SqlDataAdapter(oCmd)
                oAdap.Fill(oDs)

                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oAdap IsNot Nothing Then oAdap.Dispose()

                Return oDs
            Else
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = am.gs(1897508627) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function
    ''' <summary>
    ''' Runs on a caller-owned connection with no transaction set. SqlClient rejects a command whose
    ''' Transaction is unset while its connection has a pending local transaction, so this overload
    ''' needs a connection with no pending transaction.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection) As DataTable
        Try
            If Not String.IsNullOrEmpty(SelectStatement) AndAlso Not String.IsNullOrEmpty(Connection.ConnectionString) Then
                Dim oCmd As SqlCommand
                Dim oDs As New DataTable
                Dim oAdap As SqlDataAdapter

                oCmd = New SqlCommand(SelectStatement, Connection)
                oCmd.CommandTimeout = Connection.ConnectionTimeout
                oAdap = New SqlDataAdapter(oCmd)
                oAdap.Fill(oDs)

                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oAdap IsNot Nothing Then oAdap.Dispose()

                Return oDs
            Else
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = am.gs(1897508627) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function

    ''' <summary>
    ''' Same as the previous overload, with an explicit command timeout in seconds.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, Connection As SqlConnection, TimeOut As Integer) As DataTable
        Try
            If Not String.IsNullOrEmpty(SelectStatement) AndAlso Not String.IsNullOrEmpty(Connection.ConnectionString) Then
                Dim oCmd As SqlCommand
                Dim oDs As New DataTable
                Dim oAdap As SqlDataAdapter

                oCmd = New SqlCommand(SelectStatement, Connection)
                oCmd.CommandTimeout = TimeOut
                oAdap = New SqlDataAdapter(oCmd)
                oAdap.Fill(oDs)
                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oAdap IsNot Nothing Then oAdap.Dispose()
                Return oDs
            Else
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = am.gs(1897508627) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Both the connection and the timeout come from Transaction.Connection. A transaction that has
    ''' been committed or rolled back has no connection, so the property access throws and the Catch
    ''' wraps it.
    ''' </summary>
    Public Shared Function ExecuteDatatable(SelectStatement As String, Transaction As SqlTransaction) As DataTable
        Try
            If Not String.IsNullOrEmpty(SelectStatement) AndAlso Not String.IsNullOrEmpty(Transaction.Connection.ConnectionString) Then
                Dim oCmd As SqlCommand
                Dim oDs As New DataTable
                Dim oAdap As SqlDataAdapter

                oCmd = New SqlCommand(SelectStatement, Transaction.Connection, Transaction)
                oCmd.CommandTimeout = Transaction.Connection.ConnectionTimeout
                oAdap = New SqlDataAdapter(oCmd)
                oAdap.Fill(oDs)
                If oCmd IsNot Nothing Then oCmd.Dispose()
                If oAdap IsNot Nothing Then oAdap.Dispose()
                Return oDs
            Else
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = am.gs(1897508627) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function
#End Region


#Region "NonQuery"
    ''' <summary>
    ''' Adds each key of Parameters as a named parameter. AddWithValue infers the SQL type from the
    ''' value's runtime type. Keys are converted with CStr, so they must already be written as the
    ''' statement or procedure expects its parameter names.
    ''' </summary>
    Private Shared Sub AddParameters(ByRef Command As SqlCommand, Parameters As Hashtable)
        ' A Nothing or empty table adds nothing, which is why the shared branch of
        ' ExecuteDatatable can call this without its own check.
        If Not Parameters Is Nothing AndAlso Parameters.Keys.Count > 0 Then
            For Each vsKey In Parameters.Keys
                Command.Parameters.AddWithValue(CStr(vsKey), Parameters(vsKey))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checks both arguments, then runs the statement and returns the row count reported by
    ''' SqlClient. Errors are written to the console and rethrown, with the exception message and
    ''' the query text formatted into a fixed template.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(Query As String, Connectionstring As String) As Integer
        Try
            If String.IsNullOrEmpty(Query) Then
                Throw New ArgumentException(am.gs(1897508660))
            End If

            If String.IsNullOrEmpty(Connectionstring) Then
                Throw New ArgumentException(am.gs(1897508672))
            End If

            Dim TC = GetCHKConnections(Connectionstring)
            If TC IsNot Nothing Then
                ' Passes a timeout of 0, which the transaction overload treats as keeping the
                ' command's default.
                Return ExecuteNonQuery(Query, TC.Item1, TC.Item2, 0)
            Else
                ' The Using blocks close the connection and dispose the command even when
                ' ExecuteNonQuery throws. No timeout is set, so the SqlCommand default of 30
                ' seconds applies.
                Using oConn As New SqlConnection(Connectionstring)
                    oConn.Open()
                    Using Command As New SqlCommand(Query)
                        Command.Connection = oConn
                        Return Command.ExecuteNonQuery()
                    End Using
                End Using
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508763), ex.Message, Query)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' TimeOut is optional, and Nothing for an Integer is 0.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(Query As String, Connection As SqlConnection, Transaction As SqlTransaction, Optional TimeOut As Integer = Nothing) As Integer
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Connection IsNot Nothing Then

                Dim Command As New SqlCommand(Query, Connection, Transaction)

                ' Assigns the timeout only when it is not 0. For example, 120 gives a 120-second
                ' limit, while 0 or an omitted argument leaves CommandTimeout at its default.
                If Not TimeOut = Nothing Then Command.CommandTimeout = TimeOut

                Return Command.ExecuteNonQuery()
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508763), ex.Message, Query)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Like the two-argument overload, but applies Timeout on both paths. The private path assigns
    ''' the value as is, and there a CommandTimeout of 0 means no time limit. The shared path passes
    ''' 0 on to the transaction overload, which keeps the default instead. The error template here
    ''' gets only the exception message, not the query.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(Query As String, Connectionstring As String, Timeout As Integer) As Integer
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Not String.IsNullOrEmpty(Connectionstring) Then

                Dim TC = GetCHKConnections(Connectionstring)
                If TC IsNot Nothing Then
                    Return ExecuteNonQuery(Query, TC.Item1, TC.Item2, Timeout)
                Else
                    Using oConn As New SqlConnection(Connectionstring)
                        oConn.Open()
                        Using Command As New SqlCommand(Query)
                            Command.Connection = oConn
                            Command.CommandTimeout = Timeout
                            Return Command.ExecuteNonQuery()
                        End Using
                    End Using
                End If
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508812), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Runs a command the caller built, so its parameters and CommandType are kept, while its
    ''' Connection, and on a shared match its Transaction, are overwritten. On the private path the
    ''' connection is disposed on return, so cmd is left pointing at a closed connection. The caller
    ''' still owns cmd and disposes it.
    ''' </summary>
    Public Shared Function ExecuteNonQuery(cmd As SqlCommand, Connectionstring As String) As Integer
        Try
            If cmd IsNot Nothing Then
                Dim TC = GetCHKConnections(Connectionstring)
                If TC IsNot Nothing Then
                    cmd.Connection = TC.Item1
                    cmd.Transaction = TC.Item2
                    Return cmd.ExecuteNonQuery()
                Else
                    Using oConn As New SqlConnection(Connectionstring)
                        oConn.Open()
                        cmd.Connection = oConn
                        Return cmd.ExecuteNonQuery()
                    End Using
                End If

            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508380), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
#End Region

#Region "Scalar"
    ''' <summary>
    ''' Uses a 30-second command timeout.
    ''' </summary>
    Public Shared Function ExecuteScalar(Query As String, Connectionstring As String) As Object
        Return ExecuteScalar(Query, Connectionstring, 30)
    End Function
    ''' <summary>
    ''' Returns the first column of the first row, Nothing when the query yields no rows, or
    ''' DBNull.Value when that cell is null. Callers further down convert this result with CInt,
    ''' implicit casts or ToString and depend on these three cases. Errors are rethrown with the
    ''' query and the message formatted into a fixed template.
    ''' </summary>
    Public Shared Function ExecuteScalar(Query As String, Connectionstring As String, CommandTimeout As Integer) As Object
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Not String.IsNullOrEmpty(Connectionstring) Then
                Dim TC = GetCHKConnections(Connectionstring)
                If TC IsNot Nothing Then
                    ' The timeout is passed on to the shared connection and applied as is, so 0
                    ' means no limit on either path.
                    Return ExecuteScalar(Query, TC.Item1, TC.Item2, CommandTimeout)
                Else
                    Using oConn As New SqlConnection(Connectionstring)
                        oConn.Open()
                        Using Command As New SqlCommand(Query)
                            Command.Connection = oConn
                            Command.CommandTimeout = CommandTimeout
                            Return Command.ExecuteScalar
                        End Using
                    End Using
                End If
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508475), Query, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    ''' <summary>
    ''' Connection handling is the same as in ExecuteNonQuery(cmd, ...). ExecuteStoredProcedure
    ''' relies on this overload: when it returns, the reader behind ExecuteScalar is closed, so the
    ''' output parameters on cmd already hold their values.
    ''' </summary>
    Public Shared Function ExecuteScalar(cmd As SqlCommand, Connectionstring As String) As Object
        Try
            If cmd IsNot Nothing Then
                Dim TC = GetCHKConnections(Connectionstring)
                If TC IsNot Nothing Then
                    cmd.Connection = TC.Item1
                    cmd.Transaction = TC.Item2
                    Return cmd.ExecuteScalar
                Else
                    Using oConn As New SqlConnection(Connectionstring)
                        oConn.Open()
                        cmd.Connection = oConn
                        Return cmd.ExecuteScalar
                    End Using
                End If
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508380), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Runs inside a caller-supplied transaction with the default command timeout. The command is
    ''' disposed on return, and the connection stays open.
    ''' </summary>
    Public Shared Function ExecuteScalar(Query As String, Connection As SqlConnection, Transaction As SqlTransaction) As Object
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Connection IsNot Nothing Then
                Using Command As New SqlCommand(Query, Connection, Transaction)
                    Return Command.ExecuteScalar
                End Using
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508475), Query, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    ''' <summary>
    ''' Target of the string overload's shared path. CommandTimeOut is assigned directly, so 0 here
    ''' means no limit.
    ''' </summary>
    Public Shared Function ExecuteScalar(Query As String, Connection As SqlConnection, Transaction As SqlTransaction, CommandTimeOut As Integer) As Object
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Connection IsNot Nothing Then
                Using Command As New SqlCommand(Query, Connection, Transaction)
                    Command.CommandTimeout = CommandTimeOut
                    Return Command.ExecuteScalar
                End Using
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508475), Query, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
#End Region

#Region "Reader"
    ''' <summary>
    ''' Uses a 30-second command timeout.
    ''' </summary>
    Public Shared Function ExecuteReader(Query As String, Connectionstring As String) As SqlDataReader
        Return ExecuteReader(Query, Connectionstring, 30)
    End Function
    ''' <summary>
    ''' Returns an open reader, and the caller must close it. On a shared match, the CommandTimeout
    ''' argument is not passed on, so the default applies. The shared connection also stays open
    ''' after the reader is closed.
    ''' </summary>
    Public Shared Function ExecuteReader(Query As String, Connectionstring As String, CommandTimeout As Integer) As SqlDataReader
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Not String.IsNullOrEmpty(Connectionstring) Then
                Dim TC = GetCHKConnections(Connectionstring)
                If TC IsNot Nothing Then
                    Return ExecuteReader(Query, TC.Item1, TC.Item2)
                Else
                    ' Not in a Using, so the connection outlives this method.
                    ' CommandBehavior.CloseConnection makes closing the returned reader close this
                    ' connection too.
                    Dim oConn As New SqlConnection(Connectionstring)
                    oConn.Open()
                    ' Disposing the command at the end of this block does not close the reader
                    ' being returned.
                    Using Command As New SqlCommand(Query)
                        Command.Connection = oConn
                        Command.CommandTimeout = CommandTimeout
                        Return Command.ExecuteReader(CommandBehavior.CloseConnection)
                    End Using
                End If
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508573), Query, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Until the returned reader is closed, it occupies the caller's connection. Unless multiple
    ''' active result sets are enabled, no other command can run on that connection in the meantime.
    ''' </summary>
    Public Shared Function ExecuteReader(Query As String, Connection As SqlConnection, Transaction As SqlTransaction) As SqlDataReader
        Try
            If Not String.IsNullOrEmpty(Query) AndAlso Not Connection Is Nothing Then
                Using Command As New SqlCommand(Query, Connection, Transaction)
                    Return Command.ExecuteReader
                End Using
            Else
                Throw New ArgumentException(am.gs(1897508041))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897508573), Query, ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function


#End Region

#End Region

    ''' <summary>
    ''' The scalar is converted implicitly to Boolean. Nothing becomes False, and a value that
    ''' cannot be converted throws.
    ''' </summary>
    Public Shared Function IsLinkedServer(ByVal serverName As String, ConnectionString As String) As Boolean
        Return ExecuteScalar(String.Format(am.gs(1897505034), serverName), ConnectionString)
    End Function
    ''' <summary>
    ''' Splits ConnectionStringToLink at semicolons and removes a fixed text from each of the first
    ''' three segments, which give the alias, server and user in that order. For "a;b;c" the
    ''' segments are "a", "b" and "c" before removal. Fewer than three segments throws
    ''' IndexOutOfRangeException, which is not caught here. The alias fills format items 0 and 1.
    ''' </summary>
    Public Shared Function AddLinkedServer(ByVal ConnectionStringToLink As String, ConnectionString As String) As Boolean
        Dim ServerAlias, ServerLink, UserLink As String
        ServerAlias = ConnectionStringToLink.Split(";"c)(0).Replace(am.gs(1897471903), String.Empty)
        ServerLink = ConnectionStringToLink.Split(";"c)(1).Replace(am.gs(1897505120), String.Empty)
        UserLink = ConnectionStringToLink.Split(";"c)(2).Replace(am.gs(1897505133), String.Empty)
        Return ExecuteScalar(String.Format(
                                am.gs(1897505174),
                                ServerAlias, ServerAlias, ServerLink, UserLink), ConnectionString)
    End Function

#Region "Stored Procedure Samples"

    ''' <summary>
    ''' Calls the procedure with no parameters and the 90-second default timeout.
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(SPName As String, ConnectionString As String) As DataTable
        Return GetTableFromStoredProcedure(SPName, Nothing, ConnectionString)
    End Function

    ''' <summary>
    ''' Calls the procedure with no parameters and the given timeout.
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(SPName As String, ConnectionString As String, TimeOut As Integer) As DataTable
        Return GetTableFromStoredProcedure(SPName, Nothing, ConnectionString, TimeOut)
    End Function

    ''' <summary>
    ''' Uses the 90-second default timeout.
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String) As DataTable
        Return GetTableFromStoredProcedure(SPName, ParameterValues, ConnectionString, 90)
    End Function
    ''' <summary>
    ''' Runs on a caller-owned connection with the 90-second default timeout.
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As SqlConnection) As DataTable
        Return GetTableFromStoredProcedure(SPName, ParameterValues, ConnectionString, 90)
    End Function

    ''' <summary>
    ''' Get Datatable from Stored Procedure with parameters
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String, TimeOut As Integer) As DataTable

        Try
            If Not String.IsNullOrEmpty(SPName) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                Dim dtResult As New DataTable
                Dim da As SqlDataAdapter

                ' On a shared match the adapter's command joins the shared transaction. Otherwise
                ' the adapter is built from the connection string and creates its own connection,
                ' which Fill opens and closes.
                Dim TC = GetCHKConnections(ConnectionString)
                If TC IsNot Nothing Then
                    da = New SqlDataAdapter(New SqlCommand(SPName, TC.Item1, TC.Item2))
                Else
                    da = New SqlDataAdapter(SPName, ConnectionString)
                End If
                ' Must be set before Fill, so that SPName is called as a procedure name and not
                ' run as command text.
                da.SelectCommand.CommandType = CommandType.StoredProcedure
                da.SelectCommand.CommandTimeout = TimeOut
                'Add Parameter if any
                If Not ParameterValues Is Nothing AndAlso ParameterValues.Count > 0 Then
                    For Each Key In ParameterValues.Keys
                        da.SelectCommand.Parameters.AddWithValue(Key.ToString, ParameterValues(Key))
                    Next
                End If
                da.Fill(dtResult)
                da.Dispose()
                Return dtResult
            Else
                Throw New Exception(am.gs(1897508041))
            End If

        Catch ex As Exception
            ' Joins a fixed prefix, the exception type, the message and the stack trace with a
            ' fixed separator. Callers therefore get more detail here than from ExecuteDatatable.
            Dim Msg As String = am.gs(1897504883) + ex.GetType.ToString + am.gs(1897468273) + _
                ex.Message + am.gs(1897468273) + ex.StackTrace

            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try


    End Function

    ''' <summary>
    ''' Get DataSet from Stored Procedure with parameters
    ''' </summary>
    Public Shared Function GetDataSetFromStoredProcedure(SPName As String,
                                                         ParameterValues As Hashtable,
                                                         ConnectionString As String,
                                                         TimeOut As Integer) As DataSet

        ' Follows the same connection choice and parameter handling as
        ' GetTableFromStoredProcedure.
        Try
            If Not String.IsNullOrEmpty(SPName) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                Dim dtResult As New DataSet
                Dim da As SqlDataAdapter

                Dim TC = GetCHKConnections(ConnectionString)
                If TC IsNot Nothing Then
                    da = New SqlDataAdapter(New SqlCommand(SPName, TC.Item1, TC.Item2))
                Else
                    da = New SqlDataAdapter(SPName, ConnectionString)
                End If
                da.SelectCommand.CommandType = CommandType.StoredProcedure
                da.SelectCommand.CommandTimeout = TimeOut
                'Add Parameter if any
                If Not ParameterValues Is Nothing AndAlso ParameterValues.Count > 0 Then
                    For Each Key In ParameterValues.Keys
                        da.SelectCommand.Parameters.AddWithValue(Key.ToString, ParameterValues(Key))
                    Next
                End If
                ' Filling a DataSet keeps every result set the procedure returns, one table per
                ' set, instead of only the first.
                da.Fill(dtResult)
                da.Dispose()
                Return dtResult
            Else
                Throw New Exception(am.gs(1897508041))
            End If

        Catch ex As Exception
            Dim Msg As String = am.gs(1897504897) + ex.GetType.ToString + am.gs(1897468273) + _
                ex.Message + am.gs(1897468273) + ex.StackTrace

            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try


    End Function
    ''' <summary>
    ''' Execute Store procedure
    ''' </summary>
    ''' <returns>ID Column -return- value</returns>
    Public Shared Function ExecuteStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String) As Object
        ' Uses a 90-second timeout and no output parameters.
        Return ExecuteStoredProcedure(SPName, ParameterValues, ConnectionString, 90)
    End Function

    Public Shared Function ExecuteStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As String, Timeout As Integer) As Object

        ' Passes Nothing for the output parameters.
        Return ExecuteStoredProcedure(SPName, ParameterValues, Nothing, ConnectionString, Timeout)

    End Function

    ''' <summary>
    ''' Execute stored procedure with OutPut Parameters.
    ''' </summary>
    ''' <param name="SPName">Stored procedure name</param>
    ''' <param name="ParameterValues">Hashtable must Have IDs information in format "@ID",-1</param>
    ''' <param name="OutputParameters">HashTable to verify if some parameter are OutPuts and will fill those output with values</param>
    Public Shared Function ExecuteStoredProcedure(SPName As String, ParameterValues As Hashtable, OutputParameters As Hashtable, ConnectionString As String, Timeout As Integer) As Object

        Try
            If Not String.IsNullOrEmpty(SPName) AndAlso Not String.IsNullOrEmpty(ConnectionString) Then

                Dim oResult As Object = Nothing


                ' The command is created without a connection. ExecuteScalar(cmd,
                ' ConnectionString) binds it later to a shared or a private connection.
                Using cmd As New SqlCommand(SPName)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Timeout
                    If Not ParameterValues Is Nothing AndAlso ParameterValues.Count > 0 Then
                        For Each Key In ParameterValues.Keys
                            cmd.Parameters.AddWithValue(Key.ToString, ParameterValues(Key))
                        Next

                    End If

                    'Add Output Parameter if Output value for Id was provided
                    If Not OutputParameters Is Nothing AndAlso OutputParameters.Count > 0 Then

                        For Each Key In OutputParameters.Keys
                            ' The initializer replaces the BigInt given to the constructor, so
                            ' each output parameter is NVarChar with size 4000. Only the keys of
                            ' OutputParameters are used here; their current values are ignored.
                            Dim Param As New SqlParameter(Key.ToString, SqlDbType.BigInt) With {.Direction = ParameterDirection.Output, _
                                                                                                .SqlDbType = SqlDbType.NVarChar, _
                                                                                                .Size = 4000}
                            cmd.Parameters.Add(Param)
                        Next
                    End If

                    ' The procedure runs only here, and the write-back loop below must come after
                    ' it. SqlClient fills output parameters once the result has been consumed,
                    ' which has happened by the time ExecuteScalar returns.
                    oResult = ExecuteScalar(cmd, ConnectionString)

                    'If there are output parameter attempt to fill the hashtable with values
                    If Not OutputParameters Is Nothing AndAlso OutputParameters.Count > 0 Then
                        Dim vcmdParameter As SqlParameter
                        ' The direction test skips input parameters. Each output value is stored
                        ' under ParameterName, which is the same string added from Key.ToString,
                        ' so existing keys are overwritten in place. For example, key "@ID" comes
                        ' back holding what the procedure set, or DBNull if it set nothing.
                        For Each vcmdParameter In cmd.Parameters
                            If vcmdParameter.Direction = ParameterDirection.Output Then
                                OutputParameters.Item(vcmdParameter.ParameterName) = vcmdParameter.Value
                            End If
                        Next
                    End If
                End Using

                ' This is the first column of the first row, if any. Output values come back only
                ' through the hashtable.
                Return oResult
            Else
                Throw New Exception(am.gs(1897508041))
            End If
        Catch ex As Exception
            ' Errors already wrapped by ExecuteScalar are wrapped a second time here with a
            ' different template.
            Dim Msg As String = String.Format(am.gs(1897504977), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function

    ''' <summary>
    ''' Get Datatable from Stored Procedure with parameters
    ''' </summary>
    Public Shared Function GetTableFromStoredProcedure(SPName As String, ParameterValues As Hashtable, ConnectionString As SqlConnection, TimeOut As Integer) As DataTable
        ' This overload does not check its arguments first, so a Nothing or empty procedure name
        ' fails only at Fill, where it is wrapped. Fill opens and closes the connection if it is
        ' closed, and no transaction is attached to the command.
        Try
            Dim dtResult As New DataTable
            Dim da As New SqlDataAdapter(SPName, ConnectionString)
            da.SelectCommand.CommandType = CommandType.StoredProcedure
            da.SelectCommand.CommandTimeout = TimeOut
            'Add Parameter if any
            If Not ParameterValues Is Nothing AndAlso ParameterValues.Count > 0 Then
                For Each Key In ParameterValues.Keys
                    da.SelectCommand.Parameters.AddWithValue(Key.ToString, ParameterValues(Key))
                Next
            End If
            da.Fill(dtResult)
            da.Dispose()
            Return dtResult
        Catch ex As Exception
            Dim Msg As String = am.gs(1897504883) + ex.GetType.ToString + am.gs(1897468273) + _
                ex.Message + am.gs(1897468273) + ex.StackTrace

            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try


    End Function

#End Region

#Region "Schema and Data Type Info"

    ''' <summary>
    ''' Returns a schema table with information about the fields of the table.
    ''' </summary>
    ''' <remarks>Returns a schema table with information about the fields of the table.
    ''' name
    ''' Column Ordinal
    ''' Maximum Length
    ''' Data Type
    ''' Allow DbNull
    ''' Is Unique
    ''' Is Key
    ''' Base Catalog Name
    ''' Base Column Name
    ''' Base Schema Name
    ''' Table
    ''' </remarks>
    Public Shared Function GetSchemaTable(SelectStatement As String, ConnectionString As String) As DataTable
        ' On a shared match the statement is executed, not only described, so any effects it has
        ' take place inside the shared transaction.
        Dim TC = GetCHKConnections(ConnectionString)
        If TC IsNot Nothing Then
            Using cmd As New SqlCommand(SelectStatement, TC.Item1, TC.Item2)
                Dim Reader = cmd.ExecuteReader
                GetSchemaTable = Reader.GetSchemaTable()
                ' Closes the reader so that the shared connection can run other commands again.
                Reader.Close()
            End Using
        Else
            ' The private path opens a fresh connection and hands it to the SqlConnection
            ' overload.
            Using Cn As New SqlConnection(ConnectionString)
                Cn.Open()
                GetSchemaTable = GetSchemaTable(SelectStatement, Cn)
                Cn.Close()
            End Using
        End If

    End Function

    Public Shared Function GetSchemaTable(SQLStatement As String, Connection As SqlConnection) As DataTable
        ' The connection must already be open. The schema DataTable is a separate object and stays
        ' usable after the reader is disposed.
        Using Cmd As New SqlCommand(SQLStatement, Connection), Reader = Cmd.ExecuteReader
            Return Reader.GetSchemaTable()
        End Using
    End Function

#End Region

    Public Shared Function TableExists(Tablename As String, ConnectionString As String) As Boolean
        Try
            Dim QueryString As New StringBuilder
            ' TableName is formatted straight into the query text.
            QueryString.AppendFormat(am.gs(1897505002), Tablename)
            ' CInt(Nothing) is 0, so a query that returns no row gives False. A DBNull result
            ' makes CInt throw, and the Catch wraps that.
            If CInt(ExecuteScalar(QueryString.ToString, ConnectionString)) > 0 Then Return True Else Return False
        Catch ex As Exception
            Dim Msg As String = am.gs(1897505662) + ex.Message
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try


    End Function

    Public Shared Function TableContainsColumn(TableName As String, Column As String, ConnectionString As String) As Boolean
        ' Any non-empty scalar counts as "column present". Nothing converts to a Nothing string
        ' and counts as absent.
        Return Not String.IsNullOrEmpty(ExecuteScalar(String.Format(am.gs(1897505673), TableName, Column), ConnectionString))
    End Function

    ''' <summary>
    ''' Declared without Shared, so callers need a SqlHelper instance to use it.
    ''' </summary>
    Public Function ViewExists(ViewName As String, ConnectionString As String) As Boolean
        If String.IsNullOrEmpty(ViewName) Then Throw New ArgumentNullException(am.gs(1897505298))
        If String.IsNullOrEmpty(ConnectionString) Then Throw New ArgumentNullException(am.gs(1897505343))

        Dim Result = ExecuteScalar(String.Format(am.gs(1897505426), ViewName), ConnectionString)

        ' AndAlso stops on Nothing before the comparison. Only a result equal to 1 gives True.
        Return Result IsNot Nothing AndAlso Result = 1
    End Function

#Region "Verify Connection"

    ''' <summary>
    ''' Verify if database connection can be created
    ''' </summary>
    Public Shared Function VerifyDatabaseConnection(Server As String, User As String, Password As String, Database As String) As Boolean

        ' When all four values are non-blank after trimming, a SQL login connection string is
        ' assembled by concatenation and opened once. For example, an empty User with Server and
        ' Database set falls to the Windows-authentication branch. Server "  " also passes the
        ' IsNullOrEmpty test there, and the Windows check then trims it and throws. A failed Open
        ' is written to the console and rethrown.
        Try
            If Not Server Is Nothing AndAlso Server.Trim <> String.Empty AndAlso _
            Not User Is Nothing AndAlso User.Trim <> String.Empty AndAlso _
            Not Password Is Nothing AndAlso Password.Trim <> String.Empty AndAlso _
            Not Database Is Nothing AndAlso Database.Trim <> String.Empty Then
                Using Connection As New SqlConnection
                    With Connection
                        .ConnectionString = am.gs(1897471903) & Server & am.gs(1897471885) & User & _
                    am.gs(1897471929) & Password & am.gs(1897471909) & Database
                        .Open()
                        .Close()
                    End With

                    Return True
                End Using

            ElseIf Not String.IsNullOrEmpty(Server) AndAlso Not String.IsNullOrEmpty(Database) Then
                Return VerifyDatabaseConnectionWithWindowsAuth(Server, Database)
            Else
                Throw New Exception(am.gs(1897505481))
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Verify if database connection can be created
    ''' </summary>
    Public Shared Function VerifyDatabaseConnectionWithWindowsAuth(Server As String, Database As String) As Boolean

        Try
            If Not Server Is Nothing AndAlso Server.Trim <> String.Empty AndAlso _
            Not Database Is Nothing AndAlso Database.Trim <> String.Empty Then
                Using Connection As New SqlConnection
                    ' Format item 0 is Database and item 1 is Server.
                    Connection.ConnectionString = String.Format(am.gs(1897506059), Database, Server)
                    With Connection
                        .Open()
                        .Close()
                    End With

                    Return True
                End Using

            Else
                Throw New Exception(am.gs(1897505481))
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try

    End Function

    Public Shared Function VerifyDatabaseConnection(ConnectionString As String) As Boolean

        Try
            ' A Nothing or whitespace-only string throws below, and the outer Catch rethrows it.
            If Not ConnectionString Is Nothing AndAlso ConnectionString.Trim <> String.Empty Then
                Using Connection As New SqlConnection
                    With Connection
                        ' A malformed string throws here, outside the inner Try, so it reaches the
                        ' outer Catch and is rethrown instead of returning False.
                        .ConnectionString = ConnectionString
                        Try
                            .Open()
                            .Close()
                            Return True
                        Catch ex As Exception
                            ' A failure to open is reported only as False; the reason is lost.
                            Return False
                        End Try
                    End With


                End Using

            Else
                Throw New Exception(am.gs(1897505481))
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try

    End Function


    Public Shared Function VerifyDatabaseConnection(ConnectionString As String, Timeout As Integer) As Boolean

        Try
            If Not ConnectionString Is Nothing AndAlso ConnectionString.Trim <> String.Empty Then
                ' The extra text is appended before formatting, and the whole combined string is
                ' passed to String.Format with Timeout as item 0. Braces inside ConnectionString
                ' are therefore read as format items, and unmatched ones raise FormatException.
                ' That exception, like constructor errors, goes to the outer Catch.
                Using Connection As New SqlConnection(String.Format(ConnectionString & am.gs(1897506151), Timeout))
                    With Connection
                        Try
                            ' Writes the effective connect timeout, which shows whether the
                            ' formatted value was applied.
                            Console.Write(am.gs(1897506181) & CStr(.ConnectionTimeout))
                            .Open()
                            .Close()
                            Return True
                        Catch ex As Exception
                            Return False
                        End Try
                    End With


                End Using

            Else
                Throw New Exception(am.gs(1897505481))
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Throw ex
        End Try

    End Function

#End Region

#Region "Database Schema Table Manipulation"
    ''' <summary>
    ''' Builds one creation batch from the schema rows and runs it through the string-based
    ''' ExecuteNonQuery, so a shared match runs it inside that transaction. Rows with a field name
    ''' add a column definition. Rows without one add their InitializeQuery, appended with no
    ''' separator. The batch is the table header, the column list, the identity script and then the
    ''' initialize queries. Returns True or throws a wrapped error.
    ''' </summary>
    Public Shared Function CreateTable(dtSchema As Data.GeneralTables.DatabaseSchemaDataTable, CurrentConnectionString As String) As Boolean
        Try
            Dim row As Data.GeneralTables.DatabaseSchemaRow
            Dim IdentityScript As String = String.Empty
            Dim FieldsScript As String = String.Empty
            Dim InitializeQuery As String = String.Empty

            For Each row In dtSchema.Rows
                If Not String.IsNullOrEmpty(row.FieldName.ToString) Then

                    ' Built from fixed pieces around FieldName and SQLTypeName, plus an identity
                    ' marker when IsIdentity, plus one of two nullability texts chosen by
                    ' AllowNull.
                    Dim Script As String = am.gs(1897508293) & row.FieldName & am.gs(1897506238) & row.SQLTypeName & am.gs(1897478766) & _
                        IIf(row.IsIdentity, am.gs(1897506217), String.Empty) & _
                        IIf(Not row.AllowNull, am.gs(1897506268), am.gs(1897506253))

                    ' The separator is added only from the second definition on: for columns A and
                    ' B the result is defA, separator, defB.
                    FieldsScript &= IIf(FieldsScript.Trim <> String.Empty, am.gs(1897474954) & Script, Script)
                    ' Reassigned on each identity row, so the last identity row decides the
                    ' script.
                    If row.IsIdentity Then IdentityScript = am.gs(1897506294) & dtSchema.TableName & am.gs(1897506282) & dtSchema.TableName & am.gs(1897505798) & row.FieldName.ToString.Trim & am.gs(1897505833)
                Else
                    InitializeQuery &= row.InitializeQuery.ToString.Trim
                End If
            Next

            FieldsScript = am.gs(1897505911) & dtSchema.TableName & am.gs(1897505902) & FieldsScript & am.gs(1897505944) & _
                IIf(IdentityScript.Trim <> String.Empty, IdentityScript, String.Empty) & InitializeQuery

            'Add Fields initialize data if any
            ExecuteNonQuery(FieldsScript, CurrentConnectionString)

            Return True
        Catch ex As Exception
            Throw New Exception(am.gs(1897505968) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the schema columns missing from the live table and leaves existing columns untouched.
    ''' Rows with a blank name or type are skipped. When nothing is missing, no statement runs. True
    ''' is returned in that case too, and also when dtSchema is Nothing or ConnectionString is
    ''' empty.
    ''' </summary>
    Public Shared Function VerifyTableDefinition(dtSchema As Data.GeneralTables.DatabaseSchemaDataTable, ConnectionString As String) As Boolean

        Try
            If Not dtSchema Is Nothing AndAlso Not String.IsNullOrEmpty(ConnectionString) Then
                Dim rowSchema As Data.GeneralTables.DatabaseSchemaRow
                Dim FieldList As New StringBuilder
                Dim InitializeFields As New StringBuilder
                ' Reads the live column list through GetTableWithNoData, which opens its own
                ' connection even when a shared one matches.
                Dim dtTable As DataTable = GetTableWithNoData(dtSchema.TableName, ConnectionString)

                For Each rowSchema In dtSchema.Rows
                    ' DataColumnCollection.Contains ignores case, so a schema field that differs
                    ' from an existing column only in case counts as present.
                    If Not dtTable.Columns.Contains(rowSchema.FieldName) AndAlso Not String.IsNullOrEmpty(rowSchema.FieldName) _
                            AndAlso Not String.IsNullOrEmpty(rowSchema.SQLTypeName) Then
                        If Not String.IsNullOrEmpty(FieldList.ToString.Trim) Then
                            FieldList.Append(am.gs(1897506001))
                        End If
                        ' Format items are 0 name, 1 type, 2 nullability and 3 default clause.
                        ' Item 2 uses the same two texts as CreateTable. Item 3 is filled only
                        ' when DefaultValue is non-blank and is empty otherwise.
                        FieldList.Append(String.Format(am.gs(1897506008),
                                                       rowSchema.FieldName,
                                                       rowSchema.SQLTypeName,
                                                         IIf(rowSchema.AllowNull, am.gs(1897506253), am.gs(1897506268)),
                                                         IIf(Not String.IsNullOrEmpty(rowSchema.DefaultValue.ToString.Trim),
                                                             String.Format(am.gs(1897506032),
                                                                           rowSchema.DefaultValue.ToString.Trim), String.Empty)))
                        If Not String.IsNullOrEmpty(rowSchema.InitializeQuery.Trim) Then
                            InitializeFields.AppendLine(rowSchema.InitializeQuery.Trim)
                        End If
                    End If

                Next

                ' All missing columns are added in one statement. The initialize queries of those
                ' columns then run as a second batch, and only if at least one column was added.
                If Not String.IsNullOrEmpty(FieldList.ToString.Trim) Then
                    ExecuteNonQuery(String.Format(am.gs(1897506020), dtSchema.TableName, FieldList.ToString),
                                    ConnectionString)
                    If Not String.IsNullOrEmpty(InitializeFields.ToString.Trim) Then
                        ExecuteNonQuery(InitializeFields.ToString, ConnectionString)
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897506562), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataTable that has the table's columns and no rows. It always opens its own
    ''' connection and ignores CHKConnections. Errors are written to the console and rethrown
    ''' wrapped.
    ''' </summary>
    Public Shared Function GetTableWithNoData(TableName As String, ConnectionString As String) As DataTable
        Dim Result As DataTable = Nothing
        Try

            Dim tbSchema As New DataTable(am.gs(1897506607))
            Using oConn As New SqlConnection(ConnectionString)
                oConn.Open()
                ' TableName is formatted straight into the query text.
                Using oCmd As New SqlCommand(String.Format(
                    am.gs(1897506625),
                TableName), oConn)
                    ' SchemaType.Mapped applies the adapter's table mappings to the schema it
                    ' reads.
                    Using oAdap As New SqlDataAdapter(oCmd)
                        'Fill schema only
                        oAdap.FillSchema(tbSchema, SchemaType.Mapped)
                    End Using
                End Using
                oConn.Close()
            End Using

            Result = tbSchema
        Catch ex As Exception
            Dim Msg As String = String.Format(
                am.gs(1897506659),
                ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

        Return Result
    End Function

#End Region

#Region "View Handler"
    ''' <summary>
    ''' Probes CONFIG.SystemConnectionString with a query built from ViewName. The result picks one
    ''' of two name prefixes for ProcedureName; both names share the same suffix. The creation
    ''' statement then gets ProcedureName as item 0 and ViewQuery as item 1. Errors are shown in a
    ''' message box and not rethrown, so the method then returns the Boolean default False. On
    ''' success it returns True.
    ''' </summary>
    Public Shared Function CreateView(ViewName As String, ViewQuery As String) As Boolean
        Try
            Dim StoredProcedureType As String = ExecuteScalar(
                am.gs(1897506699) & ViewName & am.gs(1897506806) &
                am.gs(1897506315) &
                am.gs(1897506344) &
                am.gs(1897506391), CONFIG.SystemConnectionString)

            Dim ProcedureName As String
            ' Only an exact match with the fixed text selects the first prefix. Nothing, any other
            ' text, or an empty result selects the second.
            If StoredProcedureType IsNot Nothing AndAlso StoredProcedureType = am.gs(1897472173) Then
                ProcedureName = am.gs(1897506418) & ViewName & am.gs(1897506413)
            Else
                ProcedureName = am.gs(1897506454) & ViewName & am.gs(1897506413)
            End If
            ExecuteNonQuery(
                    String.Format(am.gs(1897506480),
                    ProcedureName, ViewQuery),
                    CONFIG.SystemConnectionString)
            Return True
        Catch ex As Exception
            ' ex.TargetSite names the method where the exception was raised.
            MessageBox.Show(am.gs(1897506464) & ex.TargetSite.Name & am.gs(1897511717) &
                            ex.Message, am.gs(1897464657), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same probe as CreateView. The drop runs only when the probe matches. Otherwise
    ''' nothing runs and the Boolean default False is returned. Errors go to a message box and also
    ''' give False.
    ''' </summary>
    Public Shared Function DropView(ViewName As String) As Boolean
        Dim StoredProcedureType As String
        Dim DropProcedure As String = String.Empty
        Dim IsStoredProcedure As Boolean
        Try
            StoredProcedureType = ExecuteScalar(
                    am.gs(1897506699) & ViewName & am.gs(1897506806) &
                    am.gs(1897506315) &
                    am.gs(1897506344) &
                    am.gs(1897506391),
                                  CONFIG.SystemConnectionString)

            If StoredProcedureType IsNot Nothing AndAlso StoredProcedureType = am.gs(1897472173) Then

                DropProcedure = am.gs(1897506502) & ViewName & am.gs(1897508301)
                IsStoredProcedure = True

            Else
                IsStoredProcedure = False
            End If

            If IsStoredProcedure Then
                ExecuteNonQuery(
                    DropProcedure,
                    CONFIG.SystemConnectionString)
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show(am.gs(1897506558) & ex.TargetSite.Name & am.gs(1897511717) &
                            ex.Message, am.gs(1897464657), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the statement succeeds. A failure propagates as the exception wrapped by
    ''' ExecuteNonQuery, so False is never returned.
    ''' </summary>
    Public Shared Function DropProcedure(ProcedureName As String) As Boolean
        ExecuteNonQuery(String.Format(am.gs(1897519362), ProcedureName),
                        CONFIG.SystemConnectionString)
        Return True
    End Function
    ''' <summary>
    ''' Behaves like DropProcedure, with a different statement template.
    ''' </summary>
    Public Shared Function DropFunction(FunctionName As String) As Boolean
        ExecuteNonQuery(String.Format(am.gs(1897519424), FunctionName),
                        CONFIG.SystemConnectionString)
        Return True
    End Function

    ''' <summary>
    ''' Two statements, each formatted with TableName, are sent as one batch joined by line breaks.
    ''' True is returned unless ExecuteNonQuery throws.
    ''' </summary>
    Public Shared Function DropTable(TableName As String, ConnectionString As String) As Boolean
        Dim DropSQL As StringBuilder = New StringBuilder
        DropSQL.AppendLine(String.Format(am.gs(1897519518), TableName))
        DropSQL.AppendLine(String.Format(am.gs(1897519611), TableName))
        ExecuteNonQuery(DropSQL.ToString, ConnectionString)
        Return True
    End Function

    ''' <summary>
    ''' Uses the same probe as CreateView. On a match it runs the query through ExecuteDatatable on
    ''' the system connection with the 90-second default. Otherwise it returns Nothing. Errors go to
    ''' a message box, and the method then returns Nothing.
    ''' </summary>
    Public Shared Function SelectView(ViewName As String) As DataTable
        Dim StoredProcedureType As String
        Dim Query As String = String.Empty
        Dim IsStoredProcedure As Boolean
        Dim ResultTb As DataTable = Nothing
        Try
            StoredProcedureType = ExecuteScalar(
                    am.gs(1897506699) & ViewName & am.gs(1897506806) &
                    am.gs(1897506315) &
                    am.gs(1897506344) &
                    am.gs(1897506391),
                    CONFIG.SystemConnectionString)

            If StoredProcedureType IsNot Nothing AndAlso StoredProcedureType = am.gs(1897472173) Then

                Query = am.gs(1897519598) & ViewName & am.gs(1897508301)
                IsStoredProcedure = True

            Else
                Query = CStr(False)
            End If

            If IsStoredProcedure Then
                ResultTb = ExecuteDatatable(
                    Query,
                    CONFIG.SystemConnectionString)
            End If
            Return ResultTb
        Catch ex As Exception
            MessageBox.Show(am.gs(1897519114) & ex.TargetSite.Name & am.gs(1897511717) &
                            ex.Message, am.gs(1897464657), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Return physical log file name
    ''' </summary>
    Public Shared Function GetLogName(ConnectionString As String) As String
        Try
            ' A Nothing result makes ToString throw, and the Catch wraps that. DBNull.ToString
            ' gives an empty string, which ShrinkLogFile treats as failure.
            Return ExecuteScalar(am.gs(1897519184), ConnectionString).ToString
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897519213), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function
    ''' <summary>
    ''' Build SQL Connection string
    ''' </summary>
    Public Shared Function BuildSQLConnectionString(Server As String, User As String, Password As String, Database As String) As String
        ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing User or
        ' Password selects the second branch. For example, Server "S", User "" and Password "p"
        ' give the server, the database and a fixed trailing text with no arguments. Database is
        ' not checked in either branch.
        Try
            Dim ConnectionString As New StringBuilder
            If Server <> String.Empty AndAlso User <> String.Empty AndAlso Password <> String.Empty Then
                ConnectionString.AppendFormat(am.gs(1897519245), Server)
                ConnectionString.AppendFormat(am.gs(1897519295), User)
                ConnectionString.AppendFormat(am.gs(1897519276), Password)
                ConnectionString.AppendFormat(am.gs(1897519325), Database)
            Else
                ConnectionString.AppendFormat(am.gs(1897519245), Server)
                ConnectionString.AppendFormat(am.gs(1897519310), Database)
                ConnectionString.AppendFormat(am.gs(1897519330))
            End If
            Return ConnectionString.ToString
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897519875), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function

    ''' <summary>
    ''' Runs three batches in order on one connection string. The first is built from Database plus
    ''' a fixed line. The second is formatted with Database and gets a 999-second timeout. The third
    ''' is Database plus another fixed line. Each batch starts only after the previous one succeeds,
    ''' so a failure in the middle leaves the third batch unrun. Errors reuse the template from
    ''' BuildSQLConnectionString.
    ''' </summary>
    Public Shared Function ShrinkLogFile(Server As String, User As String, Password As String, Database As String) As Boolean
        Try

            Dim ConnectionString As String = BuildSQLConnectionString(Server, User, Password, Database)
            If Not String.IsNullOrEmpty(ConnectionString) Then

                Dim LogName As String
                LogName = GetLogName(ConnectionString)

                ' The log name must be non-empty for the work to continue; it is not inserted into
                ' the batches.
                If Not String.IsNullOrEmpty(LogName) Then
                    Dim Update As New StringBuilder
                    Update.AppendLine(String.Format(am.gs(1897519953), Database))
                    Update.AppendLine(am.gs(1897519947))
                    ExecuteNonQuery(Update.ToString, ConnectionString)

                    Dim Update1 As New StringBuilder
                    Update1.AppendLine(String.Format(am.gs(1897519972), Database))
                    ExecuteNonQuery(Update1.ToString, ConnectionString, 999) '16 minutes Timeout

                    Dim Update2 As New StringBuilder
                    Update2.AppendLine(String.Format(am.gs(1897520007), Database))
                    Update2.AppendLine(am.gs(1897520033))
                    ExecuteNonQuery(Update2.ToString, ConnectionString)

                    Return True
                Else
                    Throw New Exception(am.gs(1897520088))
                End If
            Else
                Throw New Exception(am.gs(1897519643))
            End If

        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897519875), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function


    Public Shared Function CreateDatabase(Server As String, UserName As String, Password As String, Database As String) As Boolean
        Try
            ' Connects to the fixed database named by the text passed in, not to Database, and
            ' then runs the statement formatted with Database.
            Dim cn As String = BuildSQLConnectionString(Server, UserName, Password, am.gs(1897519708))
            ExecuteNonQuery(String.Format(am.gs(1897519691), Database), cn)
            Return True
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897519717), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function

    Public Shared Function DropDatabase(Server As String, UserName As String, Password As String, Database As String) As Boolean
        Try
            Dim Query As String
            ' Fills one template with 0 Server, 1 UserName and 2 Password, so only the SQL login
            ' form is produced here.
            Dim cn As String = String.Format(am.gs(1897519753), Server, UserName, Password)
            Query = String.Format(am.gs(1897519784), Database)
            ' The first result is inserted as item 0 of a second template, with Database as item
            ' 1. Because it goes in as an argument and not as the format string, braces inside it
            ' are not read again.
            Query = String.Format(am.gs(1897519850), Query, Database)
            ExecuteNonQuery(Query, cn)
            Return True
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897520390), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

#Region "Stored Procedure Utils"

    Public Shared Function StoreProcedureExists(SPName As String) As Boolean
        Try
            ' True only when the scalar converts to exactly 1. CInt(Nothing) is 0, so a missing
            ' row gives False.
            Return CInt(ExecuteScalar(String.Format(am.gs(1897520424), SPName), CONFIG.SystemConnectionString)) = 1
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897520515), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Same test, run on the given connection string.
    ''' </summary>
    Public Shared Function StoreProcedureExists(SPName As String, ConnectionString As String) As Boolean
        Try
            Return CInt(ExecuteScalar(String.Format(am.gs(1897520424), SPName), ConnectionString)) = 1
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897520515), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
    ''' <summary>
    ''' Runs inside the given transaction. A finished transaction has no Connection, and the
    ''' resulting error is wrapped.
    ''' </summary>
    Public Shared Function StoreProcedureExists(SPName As String, transaction As SqlTransaction) As Boolean
        Try
            Return CInt(ExecuteScalar(String.Format(am.gs(1897520424), SPName), transaction.Connection, transaction)) = 1
        Catch ex As Exception
            Dim Msg As String = String.Format(am.gs(1897520515), ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' check if a table has any field tagged as PrimaryKey or Unique
    ''' if not return true to indicate that Table has no Unique Fields
    ''' return true if Table Unique fields does not exists in ConnectionString
    ''' </summary>
    Public Shared Function ChechForUniqueColumn(TableName As String, ColumnName As String, ConnectionString As String) As Boolean
        ' TableName and ColumnName are concatenated into the query several times. The checks run
        ' outside any Try, so invalid arguments throw unwrapped.
        If Not String.IsNullOrEmpty(TableName) AndAlso Not String.IsNullOrEmpty(ColumnName) AndAlso Not ConnectionString Is Nothing AndAlso ConnectionString.Trim <> String.Empty Then
            Dim ColumnCount As Integer = CInt(ExecuteScalar(
                                              am.gs(1897520557) & TableName & am.gs(1897520133) & ColumnName & am.gs(1897520222) &
TableName & am.gs(1897520205) & ColumnName & am.gs(1897520238) & ColumnName & am.gs(1897520261) & ColumnName & am.gs(1897520222) &
TableName & am.gs(1897520324) & ColumnName & am.gs(1897520238) & ColumnName & am.gs(1897520375), ConnectionString))
            ' Any count other than 0 falls through to the end of the function, which returns the
            ' Boolean default False.
            If ColumnCount = 0 Then
                Return True
            End If
        Else
            Throw New Exception(am.gs(1897520922))
        End If

    End Function


#Region "Data Backup/Restore Routines"

    ''' <summary>
    ''' Get Restore Datafile and LogFile names from BAK file
    ''' </summary>
    Public Shared Function InfoBackUpToRestore(BakFile As String, ConnectionString As String) As DataTable
        ' BakFile is concatenated between two fixed texts and run with ExecuteDatatable's
        ' 90-second default. RestoreDatabase depends on the row order of this result.
        Return ExecuteDatatable(am.gs(1897520991) & BakFile & am.gs(1897487502), ConnectionString)
    End Function

    ''' <summary>
    ''' Restore Database
    ''' </summary>
    ''' <param name="BakFile">Backup File complete Path</param>
    ''' <param name="RestorePath">Restore directory on Server</param>
    ''' <param name="dtBackUpInfo">Information about Backup file</param>
    Public Shared Function RestoreDatabase(NewDataBaseName As String, BakFile As String, RestorePath As String, dtBackUpInfo As DataTable, ConnectionString As String) As Boolean
        'Datafile name
        Dim sDataFile As String = dtBackUpInfo.Rows(0)(am.gs(1897520998)).ToString.Trim
        'LogFile name
        Dim sLogFile As String = dtBackUpInfo.Rows(1)(am.gs(1897520998)).ToString.Trim


        ' Before this line, dtBackUpInfo must have at least two rows, because row 0 gives the data
        ' file name and row 1 the log file name, both from the same column. Fewer rows throw
        ' before any statement runs.
        RestorePath = Funciones.mod_path_(RestorePath)

        ' One restore statement relocates both files. Each target path is RestorePath, as returned
        ' by Funciones.mod_path_, then NewDataBaseName, then a fixed suffix, with no separator
        ' added here. It runs with a 999-second timeout and returns True unless ExecuteNonQuery
        ' throws.
        SqlHelper.ExecuteNonQuery(
            am.gs(1897521048) & NewDataBaseName & am.gs(1897521072) &
            BakFile & am.gs(1897521063) &
            sDataFile & am.gs(1897521115) &
            RestorePath & NewDataBaseName & am.gs(1897521094) & sLogFile & am.gs(1897521115) &
            RestorePath & NewDataBaseName & am.gs(1897521146), ConnectionString, 999)

        Return True

    End Function

    Public Shared Function BackupDatabase(Database As String, BackupFileFullName As String, ConnectionString As String) As Boolean
        ' Item 0 is Database and item 1 is BackupFileFullName. With timeout 0, a private
        ' connection runs with no time limit, while a shared match keeps the command default.
        ExecuteNonQuery(
            String.Format(
            am.gs(1897521130),
            Database, BackupFileFullName), ConnectionString, 0)
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Returns the Data Directory where SQL Server stores databases
    ''' </summary>
    Public Shared Function GetSQLDataDirectory(MasterConnectionString As String) As String
        Dim Result = String.Empty
        ' ExecuteDatatable throws rather than returning Nothing, so only the row count test
        ' decides the result here.
        Dim dt As DataTable = ExecuteDatatable(am.gs(1897520692), MasterConnectionString)
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Dim sPath = dt.Rows(0)(am.gs(1897520740)).ToString.Trim
            ' Keeps only the directory part: "D:\Data\db.mdf" gives "D:\Data". FileInfo parses the
            ' path text with client-side rules and does not touch the file. When there are no
            ' rows, the result stays an empty string.
            Result = New FileInfo(sPath).DirectoryName
        End If

        Return Result
    End Function


#Region "Build Dynamic Select Statement"

    ''' <summary>
    ''' Build select statement 
    ''' </summary>
    Public Shared Function GetSelectStatement(Fields As List(Of String), TableName As String, FilterString As String) As String
        ' Returns Nothing when TableName is empty, or when every entry in Fields is Nothing or
        ' blank. When Fields is Nothing or empty, a fixed field text is used instead.
        Dim Result As String = Nothing
        If Not String.IsNullOrEmpty(TableName) Then
            Dim sFields As String = String.Empty

            If Not Fields Is Nothing AndAlso Fields.Count > 0 Then

                For Each field In Fields
                    If Not field Is Nothing AndAlso field.Trim <> String.Empty Then
                        ' Blank entries are skipped, and the separator is added only after the
                        ' first field: ["Id", " ", "Name"] gives "Id", separator, "Name".
                        sFields &= IIf(sFields.Trim <> String.Empty, am.gs(1897506001) & field, field)
                    End If
                Next

            Else
                sFields = am.gs(1897474275)
            End If

            If Not String.IsNullOrEmpty(sFields) Then
                ' The filter is appended after a fixed prefix only when it is non-blank. Item 0 is
                ' the fields, item 1 the table and item 2 the filter part.
                Result = String.Format(am.gs(1897520768), sFields, TableName, IIf(Not FilterString Is Nothing AndAlso FilterString.Trim <> String.Empty, am.gs(1897520831) & FilterString, String.Empty))
            End If

        End If
        Return Result
    End Function

#End Region


    ''' <summary>
    ''' Return a list of databases belonging to the principal instance
    ''' </summary>
    Public Shared Function GetAllDataBsesFrominstance() As List(Of String)
        Try
            ' Reads the first column of each row from the system connection.
            Dim Dt As DataTable = ExecuteDatatable(am.gs(1897520813), CONFIG.SystemConnectionString)
            If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                Dim lsResult As New List(Of String)
                For Each dr As DataRow In Dt.Rows
                    lsResult.Add(dr(0).ToString)
                Next
                Return lsResult
            End If

            ' When there are no rows, the result is Nothing, not an empty list.
            Return Nothing
        Catch ex As Exception
            ' The rethrown exception keeps only the message of the original.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Get a field LenghT 
    ''' </summary>
    ''' <param name="FieldName">Field to get LenghT</param>
    Public Shared Function GetDBFieldLength(Tablename As String, FieldName As String, ConnectionString As String) As Double
        Dim Result As Double
        Dim Value As Object = ExecuteScalar(String.Format(am.gs(1897520880), Tablename, FieldName), ConnectionString)
        ' IsNumeric(DBNull.Value) is False, so Nothing, DBNull and non-numeric results all leave
        ' the Double at 0.
        If Not Value Is Nothing AndAlso IsNumeric(Value) Then
            Result = CDbl(Value)
        End If
        Return Result
    End Function

#Region "DataBase Resize"

    Public Shared Function ResizeCharacterDBField(Tablename As String, FieldName As String, CharacterLength As Integer, ConnectionString As String) As Boolean
        ' Item 0 is CharacterLength, item 1 Tablename and item 2 FieldName. Returns True unless
        ' ExecuteNonQuery throws.
        ExecuteNonQuery(String.Format(am.gs(1897517384), CharacterLength, Tablename, FieldName), ConnectionString)
        Return True
    End Function

#End Region

#Region "Verify Server is Online"

    Public Shared Function IsHostAvailable(Server As String, Optional Timeout As Integer = 5) As Boolean
        Try
            If IsValidHostOrIP(Server) Then
                ' Chr(92) is the backslash, so "HOST\INSTANCE" pings only "HOST".
                Dim HostValue() = Server.Split(Chr(92))
                Using objping As New System.Net.NetworkInformation.Ping()
                    ' Timeout is in seconds and Ping expects milliseconds, so the default 5
                    ' becomes 5000.
                    Dim objPingReply As System.Net.NetworkInformation.PingReply = objping.Send(HostValue(0), Timeout * 1000)

                    If objPingReply Is Nothing Then
                        Throw New Exception(am.gs(1897517073))
                    End If

                    If objPingReply.Status = Net.NetworkInformation.IPStatus.Success Then
                        Return True
                    Else
                        ' A reply other than Success throws, and the bare Catch turns that into
                        ' False.
                        Throw New Exception(am.gs(1897464657))
                    End If
                End Using

            End If
            ' Reached when the host check fails. It then tests CONFIG.PassConnectionString, not
            ' Server, and an exception from that test also gives False.
            Return VerifyDatabaseConnection(CONFIG.PassConnectionString)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts any of three fixed names without a lookup, then any literal IP address, then any
    ''' name that DNS resolves to at least one address. A lookup failure throws and gives False.
    ''' </summary>
    Private Shared Function IsValidHostOrIP(ByVal HostOIP As String) As Boolean

        Try

            Dim HostValue() = HostOIP.Split(Chr(92))
            ' Or evaluates all three comparisons, which gives the same result as OrElse here.
            If (HostValue(0) = am.gs(1897517111) Or HostValue(0) = am.gs(1897517093)) Or HostValue(0) = am.gs(1897517137) Then
                HostOIP = am.gs(1897517137)
                Return True
            End If
            Dim lAddr As IPAddress = Nothing
            If IPAddress.TryParse(HostValue(0), lAddr) Then
                Return True
            Else
                Dim lAddrList() As IPAddress = Dns.GetHostAddresses(HostValue(0))
                If Not lAddrList Is Nothing AndAlso lAddrList.Length > 0 Then
                    IsValidHostOrIP = True
                    HostOIP = lAddrList(0).ToString
                    Exit Function
                End If
            End If

            Return False
        Catch
            Return False
        End Try

    End Function

#End Region

#Region "Verify last backup"
    ''' <summary>
    ''' Return last backup Date
    ''' </summary>
    Public Shared Function VerifyLastBackup(dbName As String) As DateTime
        Try
            ' dbName is formatted straight into the query, which runs on the system connection.
            Dim result As Object = ExecuteScalar(String.Format(am.gs(1897517121), dbName), CONFIG.SystemConnectionString)
            ' A DBNull result gives the default DateTime, DateTime.MinValue.
            If result Is DBNull.Value Then
                Return New DateTime
            End If
            Return Convert.ToDateTime(result)
        Catch
            ' A Nothing result converts to DateTime.MinValue, and any error also returns it.
            ' Callers therefore cannot tell a database with no recorded backup from a failed
            ' query.
            Return New DateTime
        End Try
    End Function
#End Region

End Class

End Namespace
