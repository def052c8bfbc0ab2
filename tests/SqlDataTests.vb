Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.DataAccess

Public Class SqlDataTests

    <Fact>
    Public Sub Editable_adapter_writes_back_inserted_changed_and_deleted_rows()
        ' Each test gets a fresh database; the second insert leaves Alta null for Goma. Lápiz gets
        ' Id 1 and Goma gets Id 2.
        Dim cs = NewDatabase(
            "CREATE TABLE Articulos (Id int IDENTITY(1,1) PRIMARY KEY, Nombre nvarchar(30) NOT NULL, Precio decimal(10,2), Alta datetime)",
            "INSERT INTO Articulos (Nombre, Precio, Alta) VALUES (N'Lápiz', 4.5, GETDATE()); INSERT INTO Articulos (Nombre, Precio) VALUES (N'Goma', 2)")
        Dim data As New CLS_DATA(cs)
        ' Update is called later on this adapter, so it must be able to issue inserts, updates and
        ' deletes from a SELECT *.
        data.SetDataAdapter_("SELECT * FROM Articulos")
        Dim dt As New DataTable
        data.DataAdapter.Fill(dt)
        Assert.Equal(2, dt.Rows.Count)

        dt.Rows(0)("Precio") = 5.25D
        ' Delete only marks the row as Deleted, so Update can send a DELETE for Id 2.
        dt.Rows(1).Delete()
        Dim row = dt.NewRow()
        row("Nombre") = "Regla"
        row("Precio") = 12D
        row("Alta") = New DateTime(2024, 3, 1, 9, 30, 0)
        ' IDENTITY gives the new row Id 3, because Id 2 stays used even though its row is deleted.
        dt.Rows.Add(row)
        ' The number of rows affected: 1 update + 1 delete + 1 insert = 3.
        Assert.Equal(3, data.DataAdapter.Update(dt))

        Dim back = SqlHelper.ExecuteDatatable("SELECT Id, Nombre, Precio, Alta FROM Articulos ORDER BY Id", cs)
        ' The invariant format prints 12 as "12.00" whatever the current culture.
        Assert.Equal({"1 Lápiz 5.25", "3 Regla 12.00"}, back.Rows.Cast(Of DataRow).Select(Function(r) r("Id") & " " & CStr(r("Nombre")) & " " & CDec(r("Precio")).ToString("0.00", Globalization.CultureInfo.InvariantCulture)))
        ' The time is compared exactly; it has whole seconds, which a datetime column stores
        ' without loss.
        Assert.Equal(New DateTime(2024, 3, 1, 9, 30, 0), CDate(back.Rows(1)("Alta")))
    End Sub

    <Fact>
    Public Sub Command_of_a_query_runs_on_the_objects_connection()
        Dim cs = NewDatabase("CREATE TABLE Monedas (Id int PRIMARY KEY, Clave nvarchar(3))", "INSERT INTO Monedas VALUES (1, N'MXN')")
        Dim data As New CLS_SQL_DATA(cs)
        ' The command runs on data.Connection, which the caller has to open and close itself.
        data.SetCommand_("SELECT Clave FROM Monedas WHERE Id = 1")
        data.Connection.Open()
        Assert.Equal("MXN", CStr(data.Command.ExecuteScalar()))
        data.Connection.Close()
    End Sub

    <Fact>
    Public Sub Server_settings_file_row_gives_the_connection()
        Dim cs = NewDatabase("CREATE TABLE Sucursales (Id int PRIMARY KEY, Nombre nvarchar(20))", "INSERT INTO Sucursales VALUES (1, N'Centro')")
        ' InitialCatalog is the name of the database NewDatabase just created.
        Dim db = New SqlConnectionStringBuilder(cs).InitialCatalog
        ' The folder is named after that database, so tests running side by side write different
        ' files.
        Dim folder = Path.Combine(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), "sqldata-" & db)
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, "servidores.xml")
        ' Two Servidor entries: the first points nowhere usable, the second points to the test
        ' server and database.
        IO.File.WriteAllText(file,
            "<Servidores>" &
            "<Servidor><SERVER>otro</SERVER><INSTANCE>X</INSTANCE><PORT>1</PORT><DATABASE>nada</DATABASE></Servidor>" &
            "<Servidor><SERVER>127.0.0.1</SERVER><INSTANCE>SQLEXPRESS</INSTANCE><PORT>" & Environment.GetEnvironmentVariable("LORVAVEX_SQL_PORT") &
            "</PORT><DATABASE>" & db & "</DATABASE></Servidor></Servidores>")

        ' Index 1 picks the second Servidor entry, so the index counts from zero.
        Dim data As New CLS_SQL_DATA(file, 1)
        data.SetConnection_()
        data.Connection.Open()
        Using cmd As New SqlCommand("SELECT Nombre FROM Sucursales WHERE Id = 1", data.Connection)
            Assert.Equal("Centro", CStr(cmd.ExecuteScalar()))
        End Using
        data.Connection.Close()

        ' without the file there is no connection string
        Dim none As New CLS_SQL_DATA(Path.Combine(folder, "no-existe.xml"), 0)
        none.SetConnection_()
        Assert.Equal("", none.Connection.ConnectionString)
    End Sub
End Class

Public Class ConfigCorpTests

    Private Shared Function NewFolder() As String
        ' A new GUID folder per test keeps settings files from clashing.
        Dim folder = Path.Combine(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), "procorp-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub Settings_are_saved_encrypted_and_read_back_with_their_connection_strings()
        ' With no arguments, the file name is ProCorp.con in the current directory.
        Assert.Equal(Path.Combine(Environment.CurrentDirectory, "ProCorp.con"), New CLS_ConfigCorp().ConfigFileName)
        Dim folder = NewFolder()
        Dim cfg As New CLS_ConfigCorp("ProCorp", folder)
        cfg.Read() ' no file yet: one is written from the current (empty) values
        ' Even with empty values, the whole file is written as Base64.
        Assert.True(Funciones.IsBase64String(File.ReadAllText(cfg.ConfigFileName)))

        cfg.Server = "srv1" : cfg.Username = "sa" : cfg.Password = "clave" : cfg.DbSystem = "Sistema"
        cfg.ServerPassword = "srv2" : cfg.DbPass = "Pass"
        cfg.LicenseServer = "lic" : cfg.DbLicense = "Licencias"
        cfg.Save()
        ' Removing the outer AES256 layer gives XML whose root is <ProCorp>.
        Dim plain = CLS_Encryption.AES256_Decrypt(File.ReadAllText(cfg.ConfigFileName))
        Assert.StartsWith("<ProCorp>", plain)
        Assert.DoesNotContain("clave", plain) ' each value is encrypted again inside

        Dim back As New CLS_ConfigCorp("ProCorp", folder)
        back.Read()
        Assert.Equal({"srv1", "sa", "clave", "Sistema", "lic", "Licencias"}, {back.Server, back.Username, back.Password, back.DbSystem, back.LicenseServer, back.DbLicense})
        ' A username is set for this database, so the string uses UID/PWD; only this string
        ' carries the Connection Timeout part.
        Assert.Equal("data source=srv1;UID=sa;PWD=clave;INITIAL CATALOG=Sistema;Connection Timeout=7200", back.CONN_STRING_SIST)
        ' No username was set for this database, so the string falls back to Trusted_Connection.
        Assert.Equal("data source=srv2;Trusted_Connection=True;Initial Catalog=Pass", back.CONN_STRING_PASS)

        ' Copy gives a CLS_ConfigCorp with the same values
        Dim copy As CLS_ConfigCorp = back.Copy()
        Assert.Equal(back.SystemConnectionString, copy.SystemConnectionString)
    End Sub

    <Fact>
    Public Sub A_plain_xml_settings_file_is_read_and_rewritten_encrypted()
        Dim folder = NewFolder()
        Dim file = Path.Combine(folder, "Planta.con")
        ' Plain XML whose values are each encrypted with Encrypt; the third value is deliberately
        ' not encrypted.
        Dim xml = "<ProCorp><Config><SystemDatabase>" &
                  "<Server value=""" & CLS_Encryption.Encrypt("srv9") & """ />" &
                  "<DbSQL value=""" & CLS_Encryption.Encrypt("Planta") & """ />" &
                  "<DbMinetraServer value=""no es base64"" />" &
                  "</SystemDatabase></Config></ProCorp>"
        IO.File.WriteAllText(file, xml)

        Dim cfg As New CLS_ConfigCorp("Planta", folder)
        cfg.Read()
        Assert.Equal("srv9", cfg.Server)
        Assert.Equal("Planta", cfg.DbSystem)
        Assert.Equal("", cfg.DbMinetraServer) ' a value that does not decrypt loads as empty
        ' No username was read, so the system string uses Trusted_Connection.
        Assert.Equal("data source=srv9;Trusted_Connection=True;Initial Catalog=Planta", cfg.CONN_STRING_SIST)
        ' After Read, the file holds exactly the original XML, now encrypted with AES256.
        Assert.Equal(xml, CLS_Encryption.AES256_Decrypt(IO.File.ReadAllText(file)))
    End Sub

    <Fact>
    Public Sub VerifyConnectionToDatabases_is_true_and_names_the_database_it_cannot_reach()
        ' Three fresh databases; only their names are kept for the settings.
        Dim names = {NewDatabase(), NewDatabase(), NewDatabase()}.Select(Function(c) New SqlConnectionStringBuilder(c).InitialCatalog).ToArray()
        Dim server = Environment.GetEnvironmentVariable("LORVAVEX_SQL_SERVER")
        Dim cfg As New CLS_ConfigCorp("Verifica", NewFolder()) With {
            .Server = server, .Username = "sa", .Password = "sa", .DbSystem = names(0),
            .ServerPassword = server, .UsernamePassword = "sa", .PasswordPassword = "sa", .DbPass = names(1),
            .ServerEstuder = server, .UsernameEstuder = "sa", .PasswordEstuder = "sa", .DbEstuder = names(2)}
        Assert.True(cfg.VerifyConnectionToDatabases())

        ' Only this database is unreachable now, and the message names the connection that failed
        ' instead of the call returning False.
        cfg.DbPass = "NoExiste"
        Dim ex = Assert.Throws(Of Exception)(Function() cfg.VerifyConnectionToDatabases())
        Assert.Equal("Se produjo un error al leer la información de las bases de datos: Error de conexión al servidor Passgen. Verifique la configuración", ex.Message)
    End Sub
End Class
