' Shared helpers that run an OLE DB statement and return a table, a row count or a single value.
' Each operation has a string overload that opens and disposes its own connection. That overload
' delegates to a sibling taking an already open connection, which stays owned by the caller.
' Failures inside the try blocks are shown in a MessageBox and turned into a fallback return value
' instead of being rethrown, so these helpers assume a UI is present. Building the connection from
' a malformed string happens outside any try and still throws.
Imports System.Data.OleDb

Namespace DataAccess
    Public Class OledbHelper

        Public Sub New()
        End Sub

#Region "ExecutaDatatable"
        ''' <summary>
        ''' Returns Nothing on any caught failure, not an empty table, so callers must test for
        ''' Nothing.
        ''' </summary>
        Public Shared Function ExecutaDatatable_(ByVal strconn As String, ByVal sql As String) As DataTable
            Dim dt As DataTable = Nothing
            Dim cn As OleDbConnection = New OleDbConnection(strconn)
            Try
                cn.Open()
                dt = ExecutaDatatable_(cn, sql)
            Catch ex As Exception
                MessageBox.Show("ExecutaDatatable - " & ex.Message)
            Finally
                cn.Dispose()
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' The caller must pass a usable connection. The adapter is created per call and not
        ''' disposed here.
        ''' </summary>
        Public Shared Function ExecutaDatatable_(ByVal cn As OleDbConnection, ByVal sql As String) As DataTable
            Dim dt As DataTable = Nothing
            Dim dt_ As DataTable = New DataTable()
            Try

                Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, cn)
                da.Fill(dt_)
                ' Filling a local table and assigning it only afterwards means a failed Fill
                ' yields Nothing rather than a partly filled table.
                dt = dt_
            Catch ex As Exception
                MessageBox.Show(String.Format("ExecutaDatatable - {0}", ex.Message))
            End Try
            Return dt
        End Function
#End Region

#Region "ExecutaNoQuery"
        ''' <summary>
        ''' Ejecuta una sentencia sql y retorna el numero de filas afectadas.
        ''' </summary>
        ''' <param name="strconn"></param>
        ''' <param name="sql"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ExecutaNoQuery_(ByVal strconn As String, ByVal sql As String) As Integer
            ' If opening fails, rows keeps its default 0, which looks the same as zero affected rows.
            Dim rows As Integer
            Dim cn As OleDbConnection = New OleDbConnection(strconn)
            Try
                cn.Open()
                rows = ExecutaNoQuery_(cn, sql)
            Catch ex As Exception
                MessageBox.Show("ExecutaNoQuery - " & ex.Message)
            Finally
                cn.Dispose()
            End Try
            Return rows
        End Function
        ''' <summary>
        ''' Returns -1 when execution fails. The string overload passes that -1 through, so -1 means
        ''' the statement failed, while 0 can mean either no rows or a failed open.
        ''' </summary>
        Public Shared Function ExecutaNoQuery_(ByVal cn As OleDbConnection, ByVal sql As String) As Integer
            Dim rows As Integer
            Dim cmd As OleDbCommand = New OleDbCommand()
            Try
                cmd.Connection = cn
                cmd.CommandText = sql
                rows = cmd.ExecuteNonQuery()
            Catch ex As Exception
                MessageBox.Show("ExecutaNoQuery - " & ex.Message)
                rows = -1
            End Try
            Return rows
        End Function
#End Region

#Region "ExecutaScalar"
        Public Shared Function ExecutaScalar_(ByVal strconn As String, ByVal sql As String) As Object
            Dim value As Object = Nothing
            Dim cn As OleDbConnection = New OleDbConnection(strconn)
            Try
                cn.Open()
                value = ExecutaScalar_(cn, sql)
            Catch ex As Exception
                MessageBox.Show("ExecutaScalar - " & ex.Message)
            Finally
                cn.Dispose()
            End Try
            Return value
        End Function
        ''' <summary>
        ''' A Nothing result means a caught failure or an empty result set. A database NULL comes
        ''' back as DBNull instead.
        ''' </summary>
        Public Shared Function ExecutaScalar_(ByVal cn As OleDbConnection, ByVal sql As String) As Object
            Dim value As Object = Nothing
            Try
                value = New OleDbCommand(sql, cn).ExecuteScalar()
            Catch ex As Exception
                MessageBox.Show("ExecutaScalar - " & ex.Message)
            End Try
            Return value
        End Function
#End Region
    End Class
End Namespace
