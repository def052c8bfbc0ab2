Imports System.Data
Imports System.Text
Imports System.Windows.Forms
Imports ClosedXML.Excel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.EVRERA.BusinessLayer
Imports NPOI.HSSF.UserModel

' CLS_Excel through the SpreadsheetGear and DevExpress stand-ins, ClosedXML and NPOI (.xls). The ODBC readers
' (GetCSVFileData, GetCSVFileData69, GetCSVFileData69Local) need Windows' text driver and are not run.
Public Class ExcelTests

    ''' <summary>
    ''' Each call makes a new GUID-named folder under the work directory from the environment, or
    ''' the temp path when that variable is unset, so tests do not share files.
    ''' </summary>
    Private Shared Function Dir() As String
        Return Directory.CreateDirectory(Path.Combine(If(Environment.GetEnvironmentVariable("LORVAVEX_TEST_WORK"), Path.GetTempPath()), "excel-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    Private Shared Function Clientes() As DataTable
        Dim dt As New DataTable("Clientes")
        dt.Columns.Add("Clave")
        ' The caption differs from the column name so the tests can tell which one each writer
        ' uses as the header.
        dt.Columns.Add("Nombre").Caption = "Nombre del cliente"
        dt.Columns.Add("Saldo", GetType(Decimal))
        ' Leading zeros in Clave show whether a reader keeps text or turns it into a number; the
        ' null Saldo checks empty cells.
        dt.Rows.Add("0012", "Ana", 10.5D)
        dt.Rows.Add("0340", "Luis", DBNull.Value)
        Return dt
    End Function

    Private Shared Function Values(t As DataTable) As String()
        ' Joins each row's cells with | so a whole table compares as an array of strings; a DBNull
        ' item joins as an empty string, as in "340|Luis|".
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub DataTableIsSavedAndReadBack()
        Dim folder = Dir()
        ' With a folder and a base name, Save2ExcelFile returns 0 on success and writes
        ' numeros.xlsx there.
        Assert.Equal(0, CLS_Excel.Save2ExcelFile(Clientes(), folder, "numeros"))
        Dim file = Path.Combine(folder, "numeros.xlsx")
        ' After this save both readers return Clave without its leading zeros, as 12 and 340,
        ' under the table name Resultados, and GetExcelDataXLSX must agree with GetExcelData cell
        ' for cell.
        Dim viaGear = CLS_Excel.GetExcelData(file).Tables("Resultados")
        Assert.Equal({"Clave", "Nombre", "Saldo"}, viaGear.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"12|Ana|10.5", "340|Luis|"}, Values(viaGear))
        Assert.Equal(Values(viaGear), Values(CLS_Excel.GetExcelDataXLSX(file).Tables("Resultados")))

        ' The overload taking a full path and True rewrites the same file, and read through
        ' GetExcelDataSet the Clave values keep their leading zeros.
        Assert.Equal(0, CLS_Excel.Save2ExcelFile(Clientes(), file, True))
        Assert.Equal({"0012|Ana|10.5", "0340|Luis|"}, Values(CLS_Excel.GetExcelDataSet(file).Tables("Resultados")))

        Dim protegido = Path.Combine(folder, "captura.xlsx")
        ' saveExcelFile names the sheet after the table, writes column captions as a bold header,
        ' protects the sheet yet leaves header and data cells unlocked, and keeps Clave as text.
        Assert.Equal(0, CLS_Excel.saveExcelFile(Clientes(), protegido))
        Using wb As New XLWorkbook(protegido)
            Dim ws = wb.Worksheet("Clientes")
            Assert.Equal("Nombre del cliente", ws.Cell("B1").GetString())
            Assert.True(ws.Cell("B1").Style.Font.Bold And ws.IsProtected)
            Assert.False(ws.Cell("B1").Style.Protection.Locked Or ws.Cell("B3").Style.Protection.Locked)
            Assert.Equal("0340", ws.Cell("A3").GetString())
        End Using
        ' A Nothing table is reported with -1 rather than an exception.
        Assert.Equal(-1, CLS_Excel.saveExcelFile(Nothing, protegido))
    End Sub

    <Fact>
    Public Sub DataSetIsSavedOneSheetATable()
        Dim folder = Dir()
        Dim ds As New DataSet()
        ds.Tables.Add(Clientes())
        Dim pagos = ds.Tables.Add("Pagos")
        pagos.Columns.Add("Folio", GetType(Integer))
        pagos.Rows.Add(7)
        ' For a DataSet the overload returns a Boolean and writes one sheet per table, named after
        ' it and in table order.
        Assert.True(CLS_Excel.Save2ExcelFile(ds, folder, "libro"))
        Dim back = CLS_Excel.GetExcelData(Path.Combine(folder, "libro.xlsx"))
        Assert.Equal({"Clientes", "Pagos"}, back.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.Equal({"12|Ana|10.5", "340|Luis|"}, Values(back.Tables(0)))
        Assert.Equal({"7"}, Values(back.Tables(1)))
        ' A blank base name makes the save return False.
        Assert.False(CLS_Excel.Save2ExcelFile(ds, folder, " "))
    End Sub

    ' A book the way people hand them over: the table starts at C2, a date, a numeric header, an empty sheet.
    Private Shared Function Entregado() As String
        Dim file = Path.Combine(Dir(), "entregado.xlsx")
        Using wb As New XLWorkbook()
            Dim ws = wb.Worksheets.Add("Ventas")
            ' The numeric header 2024 must come back as the column name "2024".
            ws.Cell("C2").Value = "Fecha" : ws.Cell("D2").Value = "Importe" : ws.Cell("E2").Value = 2024
            ws.Cell("C3").Value = New Date(2031, 3, 4) : ws.Cell("D3").Value = 12.5 : ws.Cell("E3").Value = "sí"
            ' The sheet with no cells must come back as a table with no columns.
            wb.Worksheets.Add("Vacía")
            wb.SaveAs(file)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub XlsxReaderTakesTheTableWhereItStarts()
        ' GetExcelDataXLSX names the DataSet after the file and each table after its sheet, and
        ' finds the table where the used range starts at C2 instead of assuming A1.
        Dim ds = CLS_Excel.GetExcelDataXLSX(Entregado())
        Assert.Equal("entregado.xlsx", ds.DataSetName)
        Dim ventas = ds.Tables("Ventas")
        Assert.Equal({"Fecha", "Importe", "2024"}, ventas.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' Skip(1) leaves the date out of the comparison; the number reads back as 12.5.
        Assert.Equal("12.5|sí", String.Join("|", ventas.Rows(0).ItemArray.Skip(1)))
        Assert.Equal(0, ds.Tables("Vacía").Columns.Count)
    End Sub

    <Fact>
    Public Sub SpreadsheetReaderWritesDatesAsDayMonthYear()
        Dim file = Path.Combine(Dir(), "desde-a1.xlsx")
        Using wb As New XLWorkbook()
            Dim ws = wb.Worksheets.Add("Ventas")
            ws.Cell("A1").Value = "Fecha" : ws.Cell("B1").Value = 2024
            ws.Cell("A2").Value = New Date(2031, 3, 4) : ws.Cell("B2").Value = "sí"
            wb.SaveAs(file)
        End Using
        ' GetDataOfExcel returns Object, hence the cast; unlike the XLSX reader it replaces a
        ' numeric header with the generated name Column-1 and writes the date cell as
        ' day/month/year text.
        Dim ventas = CType(CLS_Excel.GetDataOfExcel(file), DataSet).Tables("Ventas")
        Assert.Equal({"Fecha", "Column-1"}, ventas.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"04/03/2031|sí"}, Values(ventas))
        ' A missing file raises an exception whose message starts with this fixed prefix.
        Assert.StartsWith("Error al obtener el archivo de Excel:", Assert.ThrowsAny(Of Exception)(Function() CLS_Excel.GetDataOfExcel(file & ".no")).Message)
    End Sub

    ''' <summary>
    ''' Builds the catalogue tables GetCSVFile69New looks up: Catalogos links the name Proveedores
    ''' to ID 2, Catalogos69 gives that ID its Columnas and Registros values, and Columnas69 lists
    ''' extra columns per ID.
    ''' </summary>
    Private Shared Function Catalogos(registros As Integer) As DataSet
        Dim ds As New DataSet()
        Dim cat = ds.Tables.Add("Catalogos") : cat.Columns.Add("Catalogo") : cat.Columns.Add("CatA69")
        cat.Rows.Add("Proveedores", "2")
        Dim a69 = ds.Tables.Add("Catalogos.A69") : a69.Columns.Add("ID69", GetType(Integer)) : a69.Rows.Add(2)
        Dim c69 = ds.Tables.Add("Catalogos.Catalogos69") : c69.Columns.Add("ID69", GetType(Integer)) : c69.Columns.Add("Columnas") : c69.Columns.Add("Registros")
        ' Registros is the parameter as text; with 2 the same file gives two more rows than with
        ' 0.
        c69.Rows.Add(2, "4", registros.ToString())
        Dim col = ds.Tables.Add("Catalogos.Columnas69") : col.Columns.Add("ID69") : col.Columns.Add("Columna") : col.Columns.Add("Descripcion")
        ' Only the ID 2 rows with a numeric Columna add columns, RFC and Situación; the "-" row
        ' and the ID 3 row add none.
        col.Rows.Add("2", "1", "RFC") : col.Rows.Add("2", "10", "Situación") : col.Rows.Add("2", "-", "Nota") : col.Rows.Add("3", "2", "Otro")
        Return ds
    End Function

    <Fact>
    Public Sub Anexo69FileIsReadAfterItsMarker()
        Dim csv = Path.Combine(Dir(), "69.csv")
        ' Everything up to the marker line Anexo_69-2| is skipped; after it come a full row, a
        ' short row split by a line starting with a quote, and a row with a fourth field.
        File.WriteAllText(csv, "Lista|x" & vbLf & "Anexo_69-2|" & vbLf & "AAA010101AAA|Uno|Definitivo" & vbLf & "BBB|Dos " & vbLf & """partido" & vbLf & "CCC|Tres|Presunto|Sobra", Encoding.UTF8)
        Dim dt = CLS_Excel.GetCSVFile69New(csv, Catalogos(0), "Proveedores", "SI")
        Assert.Equal({"Col1", "Col2", "Col3", "RFC", "Situación"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' The quoted line continues the line before it, giving "Dos partido"; short rows are
        ' padded with empty cells and the extra field Sobra lands in the fourth column.
        Assert.Equal({"AAA010101AAA|Uno|Definitivo||", "BBB|Dos partido|||", "CCC|Tres|Presunto|Sobra|"}, Values(dt))
        ' The reader rewrites the file on disk without its quote characters.
        Assert.DoesNotContain("""", File.ReadAllText(csv))

        Assert.Equal(3 + 2, CLS_Excel.GetCSVFile69New(csv, Catalogos(2), "Proveedores", "SI").Rows.Count)
        ' Without the marker line the read fails with a message starting with this prefix.
        File.WriteAllText(csv, "sin|marca")
        Assert.StartsWith("Error al crear archivo NEW 6.9", Assert.ThrowsAny(Of Exception)(Function() CLS_Excel.GetCSVFile69New(csv, Catalogos(0), "Proveedores", "SI")).Message)
    End Sub

    <Fact>
    Public Sub PipeFileIsReadWithItsHeader()
        Dim csv = Path.Combine(Dir(), "local.csv")
        ' Here the first line is the header with its quotes stripped; a short row is padded and a
        ' row with an extra field is cut to the header's width.
        File.WriteAllText(csv, """RFC""|""Nombre""" & vbLf & "AAA010101AAA|Uno" & vbLf & "BBB" & vbLf & "CCC|Tres|Sobra", Encoding.UTF8)
        Dim dt = CLS_Excel.GetCSVFile69NewLocal(csv)
        Assert.Equal({"RFC", "Nombre"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"AAA010101AAA|Uno", "BBB|", "CCC|Tres"}, Values(dt))
        ' An empty file fails with the same message prefix as the marker-based reader.
        File.WriteAllText(csv, "")
        Assert.StartsWith("Error al crear archivo NEW 6.9", Assert.ThrowsAny(Of Exception)(Function() CLS_Excel.GetCSVFile69NewLocal(csv)).Message)
    End Sub

    ' Exports Clientes() shown in a grid through CLS_Excel.ExportToExcel, one file a name, and gives the folder.
    Private Shared Function Exported(ParamArray names As String()) As String
        Dim folder = Dir()
        Using form As New Form()
            Dim grid As New GridControl With {.Dock = DockStyle.Fill}
            Dim view As New GridView()
            grid.MainView = view
            form.Controls.Add(grid)
            grid.DataSource = Clientes()
            ' The n2 display format and the caption are what the export must carry, giving 10.50
            ' and the header Nombre del cliente.
            view.Columns("Saldo").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            view.Columns("Saldo").DisplayFormat.FormatString = "n2"
            view.Columns("Nombre").Caption = "Nombre del cliente"
            ' Showing the form gives the view real column widths to record before exporting.
            form.Show()
            ' The widths are captured so each export can be checked to leave them, and
            ' ColumnAutoWidth, as they were.
            Dim widths = view.Columns.Select(Function(c) c.Width).ToArray()
            ' A message box would follow the export if a program opened the file; close it.
            Dim closer As New Timer With {.Interval = 200, .Enabled = True}
            ' Every 200 ms every open form but the test's own is closed, so a message box cannot
            ' block the export call.
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot form).ToList().ForEach(Sub(f) f.Close())
            For Each name In names
                ' Record.Exception captures a failure instead of ending the test, so the layout
                ' checks below still run after each export.
                Dim ex = Record.Exception(Sub() CLS_Excel.ExportToExcel(Path.Combine(folder, name), Nothing, New GridView(), grid, False))
                ' Opening the file needs a program for it; without one Mono's Process.Start refuses.
                If ex IsNot Nothing Then Assert.IsType(Of System.ComponentModel.Win32Exception)(ex)
                Assert.Equal(widths, view.Columns.Select(Function(c) c.Width))
                Assert.True(view.OptionsView.ColumnAutoWidth)
            Next
            closer.Dispose()
        End Using
        Return folder
    End Function

    <Fact>
    Public Sub GridIsExportedAndItsLayoutRestored()
        ' Both files come from the same grid, one export per extension.
        Dim folder = Exported("grid.xlsx", "grid.csv")
        Dim back = CLS_Excel.GetExcelDataXLSX(Path.Combine(folder, "grid.xlsx")).Tables(0)
        Assert.Equal({"Clave", "Nombre del cliente", "Saldo"}, back.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' The xlsx carries the grid's display text: the caption header, Clave with its leading
        ' zeros and Saldo formatted as 10.50.
        Assert.Equal({"0012|Ana|10.50", "0340|Luis|"}, Values(back))
        ' The csv is comma separated with the caption header, and the null Saldo leaves a trailing
        ' empty field.
        Assert.Equal({"Clave,Nombre del cliente,Saldo", "0012,Ana,10.50", "0340,Luis,"}, File.ReadAllLines(Path.Combine(folder, "grid.csv")))
    End Sub

    <Fact>
    Public Sub GridExportedToXlsIsReadBack()
        Dim back = CType(CLS_Excel.GetDataOfExcel(Path.Combine(Exported("grid.xls"), "grid.xls")), DataSet).Tables(0)
        Assert.Equal({"Clave", "Nombre del cliente", "Saldo"}, back.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' Read through GetDataOfExcel, the .xls gives Saldo as 10.5, not the displayed 10.50.
        Assert.Equal({"0012|Ana|10.5", "0340|Luis|"}, Values(back))
    End Sub

    <Fact>
    Public Sub XlsBookIsRead()
        Dim libro = Path.Combine(Dir(), "entregado.xls")
        ' The date cell gets an explicit date format so it reads back as a date rather than a
        ' serial number.
        Dim wb As New HSSFWorkbook()
        Dim ws = wb.CreateSheet("Ventas")
        ws.CreateRow(0).CreateCell(0).SetCellValue("Fecha") : ws.GetRow(0).CreateCell(1).SetCellValue(2024)
        Dim fecha = ws.CreateRow(1).CreateCell(0)
        fecha.SetCellValue(New Date(2031, 3, 4)) : fecha.CellStyle = wb.CreateCellStyle()
        fecha.CellStyle.DataFormat = wb.CreateDataFormat().GetFormat("d/m/yy")
        ws.GetRow(1).CreateCell(1).SetCellValue("sí")
        Using fs = File.Create(libro) : wb.Write(fs) : End Using
        Dim ventas = CType(CLS_Excel.GetDataOfExcel(libro), DataSet).Tables("Ventas")
        ' The expectations match the .xlsx case, so GetDataOfExcel must treat both formats alike.
        Assert.Equal({"Fecha", "Column-1"}, ventas.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"04/03/2031|sí"}, Values(ventas))
    End Sub

    ' ClosedXML's own fit of a column (its font's measure of the texts) is the width the text needs.
    <Fact>
    Public Sub XlsxExportColumnsFitTheirText()
        Using wb As New XLWorkbook(Path.Combine(Exported("grid.xlsx"), "grid.xlsx"))
            For Each col In wb.Worksheet(1).ColumnsUsed()
                Dim exported = col.Width
                ' AdjustToContents changes the column, so the exported width is read first.
                Dim fit = col.AdjustToContents().Width
                ' The exported width may exceed the fitted width by up to 4 but may not fall short
                ' of it.
                Assert.InRange(exported, fit, fit + 4)
            Next
        End Using
    End Sub
End Class
