Imports System.Data
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports LORVAVEX.EVRERA.DataAccess

''' <summary>The SQL Server stand-in that tests/run.sh starts (LORVAVEX_SQL_SERVER); each test makes its own database.</summary>
Friend Module SqlStandIn
    ''' <summary>
    ''' Every test connects with the sa login; the 10-unit connect timeout keeps an unreachable
    ''' server from stalling a test for long.
    ''' </summary>
    Public Function ConnectionString(database As String) As String
        Return "Data Source=" & Environment.GetEnvironmentVariable("LORVAVEX_SQL_SERVER") & ";Initial Catalog=" & database &
               ";User ID=sa;Password=sa;Connect Timeout=10"
    End Function

    ''' <summary>A new database with the given statements run in it; its connection string.</summary>
    Public Function NewDatabase(ParamArray setup As String()) As String
        ' The leading "t" makes the name start with a letter, so it works as an unquoted
        ' identifier; 12 GUID hex digits make it unique per call.
        Dim name = "t" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' The database is created from master, since the new database does not exist yet.
        Run(ConnectionString("master"), "CREATE DATABASE " & name)
        Dim cs = ConnectionString(name)
        ' Each setup string runs as its own batch, which is what lets CREATE PROCEDURE statements
        ' stand alone.
        For Each statement In setup
            Run(cs, statement)
        Next
        Return cs
    End Function

    Public Sub Run(cs As String, statement As String)
        ' A new connection per statement, closed by Using even when the statement fails.
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(statement, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>A port on 127.0.0.1 where nothing listens.</summary>
    Public Function ClosedPort() As Integer
        ' Port 0 lets the OS pick a free port; once the listener stops nothing listens there, so
        ' connecting is refused.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function
End Module

Public Class SqlHelperTests

    <Fact>
    Public Sub Statements_run_on_a_connection_string_with_hashtable_parameters()
        Dim cs = NewDatabase("CREATE TABLE Clientes (Id int IDENTITY(1,1) PRIMARY KEY, Nombre nvarchar(50) NOT NULL, Saldo money)")
        Assert.Equal(1, SqlHelper.ExecuteNonQuery("INSERT INTO Clientes (Nombre, Saldo) VALUES (N'Ana', 10.5)", cs))
        ' Two inserts in one batch count as 2 rows; the 30 is the timeout argument.
        Assert.Equal(2, SqlHelper.ExecuteNonQuery("INSERT INTO Clientes (Nombre, Saldo) VALUES (N'Luis', 3.25); INSERT INTO Clientes (Nombre, Saldo) VALUES (N'Eva', 7)", cs, 30))
        ' The command has no connection of its own; SqlHelper runs it on cs. Saldo above 5 matches
        ' Ana (10.5) and Eva (7), not Luis (3.25).
        Using cmd As New SqlCommand("UPDATE Clientes SET Saldo = Saldo WHERE Saldo > @min")
            cmd.Parameters.AddWithValue("@min", 5D)
            Assert.Equal(2, SqlHelper.ExecuteNonQuery(cmd, cs))
        End Using

        ' Hashtable keys are parameter names including "@"; ordered by Saldo this gives Eva (7),
        ' then Ana (10.5).
        Dim dt = SqlHelper.ExecuteDatatable("SELECT Nombre, Saldo FROM Clientes WHERE Saldo >= @min ORDER BY Saldo", New Hashtable From {{"@min", 5D}}, cs, 30)
        Assert.Equal({"Eva", "Ana"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nombre"))))
        Assert.Equal(10.5D, CDec(dt.Rows(1)("Saldo")))
        Assert.Equal(3, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Clientes", cs)))

        Dim ids As New List(Of Integer)
        Using rdr = SqlHelper.ExecuteReader("SELECT Id, Nombre FROM Clientes ORDER BY Id", cs)
            While rdr.Read()
                ids.Add(rdr.GetInt32(0))
            End While
        End Using
        ' IDENTITY numbered the three rows 1, 2 and 3 in insert order.
        Assert.Equal({1, 2, 3}, ids)
    End Sub

    <Fact>
    Public Sub Statements_run_on_an_open_connection_and_transaction_rollback_and_commit_seen()
        Dim cs = NewDatabase("CREATE TABLE Pagos (Id int PRIMARY KEY, Monto decimal(18,2))")
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Once a transaction is pending on cn, every call on cn has to pass tx, which is why
            ' each call below takes it.
            Dim tx = cn.BeginTransaction()
            Assert.Equal(1, SqlHelper.ExecuteNonQuery("INSERT INTO Pagos VALUES (1, 100.25)", cn, tx))
            Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Pagos", cn, tx)))
            ' Only the transaction is passed here, so the connection comes from tx.
            Assert.Equal(100.25D, CDec(SqlHelper.ExecuteDatatable("SELECT Monto FROM Pagos", tx).Rows(0)(0)))
            tx.Rollback()
            ' A separate connection sees no rows after the rollback.
            Assert.Equal(0, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Pagos", cs)))

            tx = cn.BeginTransaction()
            SqlHelper.ExecuteNonQuery("INSERT INTO Pagos VALUES (2, 5)", cn, tx, 30)
            ' The reader is disposed before Commit; an open reader would block further commands on
            ' this connection.
            Using rdr = SqlHelper.ExecuteReader("SELECT Id FROM Pagos", cn, tx)
                Assert.True(rdr.Read())
                Assert.Equal(2, rdr.GetInt32(0))
            End Using
            tx.Commit()
            Assert.Equal(1, SqlHelper.ExecuteDatatable("SELECT * FROM Pagos", cn).Rows.Count)
        End Using
        ' A fresh connection sees the committed row with Id 2.
        Assert.Equal(2, CInt(SqlHelper.ExecuteScalar("SELECT Id FROM Pagos", cs)))
    End Sub

    <Fact>
    Public Sub Stored_procedures_give_a_table_a_dataset_and_output_parameters()
        Dim cs = NewDatabase(
            "CREATE TABLE Productos (Id int IDENTITY(1,1) PRIMARY KEY, Nombre nvarchar(40), Precio money)",
            "CREATE PROCEDURE dbo.AltaProducto @Nombre nvarchar(40), @Precio money, @Id int OUTPUT AS
             BEGIN
                 SET NOCOUNT ON
                 INSERT INTO Productos (Nombre, Precio) VALUES (@Nombre, @Precio)
                 SET @Id = SCOPE_IDENTITY()
             END",
            "CREATE PROCEDURE dbo.ProductosDesde @min money AS SELECT Nombre, Precio FROM Productos WHERE Precio >= @min ORDER BY Precio",
            "CREATE PROCEDURE dbo.Resumen AS BEGIN SELECT COUNT(*) AS Total FROM Productos; SELECT Nombre FROM Productos ORDER BY Nombre END")

        ' @Id starts as Nothing; the call fills it with the output value.
        Dim outputs As New Hashtable From {{"@Id", Nothing}}
        SqlHelper.ExecuteStoredProcedure("AltaProducto", New Hashtable From {{"@Nombre", "Lápiz"}, {"@Precio", 4.5D}}, outputs, cs, 30)
        Assert.Equal("1", CStr(outputs("@Id")))
        SqlHelper.ExecuteStoredProcedure("AltaProducto", New Hashtable From {{"@Nombre", "Cuaderno"}, {"@Precio", 30D}}, outputs, cs, 30)
        Assert.Equal("2", CStr(outputs("@Id")))

        ' With @min 10 only Cuaderno (30) qualifies; Lápiz at 4.5 is left out.
        Dim dt = SqlHelper.GetTableFromStoredProcedure("ProductosDesde", New Hashtable From {{"@min", 10D}}, cs)
        Assert.Equal("Cuaderno", CStr(Assert.Single(dt.Rows.Cast(Of DataRow))("Nombre")))

        ' Nothing is accepted as the parameter table; the procedure's two result sets become two
        ' tables.
        Dim ds = SqlHelper.GetDataSetFromStoredProcedure("Resumen", Nothing, cs, 30)
        Assert.Equal(2, ds.Tables.Count)
        Assert.Equal(2, CInt(ds.Tables(0).Rows(0)("Total")))
        Assert.Equal({"Cuaderno", "Lápiz"}, ds.Tables(1).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub Command_with_transaction_commits()
        Dim cs = NewDatabase("CREATE TABLE Mov (Id int PRIMARY KEY, Importe float)")
        ' The Using disposes the object after the commit.
        Using t As New CLS_SqlCommandWithTransaction(cs)
            Assert.Equal(1, t.ExecuteNonQuery("INSERT INTO Mov VALUES (1, 10)"))
            Assert.Equal(1, t.ExecuteNonQuery("UPDATE Mov SET Importe = Importe * 2 WHERE Id = 1"))
            ' 10 doubled by the UPDATE gives 20, read inside the same transaction.
            Assert.Equal(20.0, CDbl(t.ExecuteScalar("SELECT Importe FROM Mov WHERE Id = 1")))
            Assert.Single(t.ExecuteDatable("SELECT * FROM Mov").Rows.Cast(Of DataRow))
            t.CommitTransaction()
            ' After the commit the object's connection is closed.
            Assert.Equal(ConnectionState.Closed, t.Connection.State)
        End Using
        Assert.Equal(20.0, CDbl(SqlHelper.ExecuteScalar("SELECT Importe FROM Mov", cs)))
    End Sub

    <Fact>
    Public Sub Command_with_transaction_rolls_back()
        Dim cs = NewDatabase("CREATE TABLE Mov (Id int PRIMARY KEY, Importe float)", "INSERT INTO Mov VALUES (1, 10)")
        Using t As New CLS_SqlCommandWithTransaction(cs)
            t.ExecuteNonQuery("DELETE FROM Mov")
            t.ExecuteNonQuery("INSERT INTO Mov VALUES (2, 99)")
            Assert.Equal(2, CInt(t.ExecuteScalar("SELECT Id FROM Mov")))
            t.RollBackTransaction()
        End Using
        ' After the rollback the original row with Id 1 is the only one left.
        Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT Id FROM Mov", cs)))
        Assert.Equal(1, CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM Mov", cs)))
    End Sub

    <Fact>
    Public Sub VerifyDatabaseConnection_is_true_for_the_server_and_false_where_it_cannot_log_in()
        Assert.True(SqlHelper.VerifyDatabaseConnection(ConnectionString("master")))
        ' A port with nothing listening gives False rather than an exception.
        Assert.False(SqlHelper.VerifyDatabaseConnection("Data Source=127.0.0.1," & ClosedPort() & ";Initial Catalog=master;User ID=sa;Password=sa;Connect Timeout=3"))
        ' A login to a database that does not exist also gives False.
        Assert.False(SqlHelper.VerifyDatabaseConnection(ConnectionString("NoSuchDatabase")))
    End Sub

    <Fact>
    Public Sub Schema_of_a_query_leaves_its_connection_free_for_the_next_command()
        Dim cs = NewDatabase("CREATE TABLE Bancos (Id int PRIMARY KEY, Nombre nvarchar(30))", "INSERT INTO Bancos VALUES (7, N'Norte')")
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The schema read must release the connection, or the ExecuteDatatable below on the
            ' same cn would fail.
            Dim schema = SqlHelper.GetSchemaTable("SELECT Id, Nombre FROM Bancos", cn)
            Assert.Equal({"Id", "Nombre"}, schema.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ColumnName"))))
            Assert.Equal("Norte", CStr(SqlHelper.ExecuteDatatable("SELECT Nombre FROM Bancos", cn).Rows(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub An_sql_error_reaches_the_caller_as_the_wrapped_exception()
        Dim cs = NewDatabase()
        ' For a plain query, the message ends with the server's own text and no InnerException is
        ' kept.
        Dim ex = Assert.Throws(Of Exception)(Function() SqlHelper.ExecuteDatatable("SELECT * FROM NoExiste", cs))
        Assert.EndsWith("Invalid object name 'NoExiste'.", ex.Message)
        Assert.Null(ex.InnerException)
        ' the same from a stored procedure call carries the SqlException's type and message
        Dim ex2 = Assert.Throws(Of Exception)(Function() SqlHelper.GetTableFromStoredProcedure("NoExiste", cs))
        Assert.Contains("System.Data.SqlClient.SqlException", ex2.Message)
        Assert.Contains("Could not find stored procedure 'NoExiste'.", ex2.Message)
    End Sub
End Class
