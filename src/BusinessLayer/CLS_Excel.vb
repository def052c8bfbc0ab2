Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Data.Odbc
Imports System.Text.RegularExpressions
Imports System.Text
Imports SpreadsheetGear

Imports ClosedXML.Excel

Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Export
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting

Namespace BusinessLayer
Public Class CLS_Excel

    Public Shared Function saveExcelFile(ByVal HeaderTable As DataTable, ByRef ExcelFileName As String) As Integer
        Try
            Dim WB As IWorkbook = Factory.GetWorkbook()
            Dim WS As IWorksheet = WB.Worksheets("Resultados")
            ' A missing table returns -1 and no file is written.
            If HeaderTable Is Nothing Then Return -1
            WS.Name = "Excel"
            If Not String.IsNullOrWhiteSpace(HeaderTable.TableName) Then
                WS.Name = HeaderTable.TableName
            End If

            Dim RowSize As Integer = HeaderTable.Rows.Count + 1

            ' AllText writes every value as text; row 1 receives the column names and is
            ' overwritten with the captions below.
            WS.Cells("A1").CopyFromDataTable(HeaderTable, SpreadsheetGear.Data.SetDataFlags.AllText)

            Dim Cl As IRange
            With WS.Cells
                For J As Integer = 0 To HeaderTable.Columns.Count - 1
                    Dim CapT As String = HeaderTable.Columns(J).Caption
                    Cl = .Item(0, J)
                    ' Caption falls back to ColumnName when no caption was set.
                    Cl.Value = CapT
                    ' Unlocked columns stay editable once the sheet is protected below.
                    Cl.EntireColumn.Locked = False
                    Cl.EntireColumn.AutoFit()
                    ' Autofit widths of 244 or more are capped at 200; others get 20 extra, e.g.
                    ' 30 becomes 50.
                    If (Cl.EntireColumn.ColumnWidth >= 244) Then
                        Cl.EntireColumn.ColumnWidth = 200
                    Else
                        Cl.EntireColumn.ColumnWidth += 20
                    End If
                    Cl.Interior.Color = System.Drawing.Color.LightGray
                    Cl.Locked = False
                    Cl.Font.Bold = True
                Next
            End With
            ' Protection is set after the unlocking so only the unlocked cells remain editable,
            ' with no password.
            WS.Protect(Nothing)
            ' Leaves sheets free to be added, renamed or moved.
            WB.ProtectStructure = False
            WB.SaveAs(ExcelFileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)

            WB.Close()
            Return 0
        Catch ex As Exception
            Throw New Exception("Error: " + ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Crea un archivo de Excel con la información del DataTable y el nombre indicado, devolviendo 0 si se creo el archivo con exito.
    ''' </summary>
    ''' <param name="Path">Carpeta donde se guardará el archivo de Excel.</param>
    ''' <param name="FileName">Es el nombre del archivo, se le agrega la extension .xlsx en automático.</param>
    ''' <returns>Regresa un valor de cero(0) si se creo el archivo con exito.</returns>
    Public Shared Function Save2ExcelFile(ByVal dt As DataTable, ByVal Path As String, ByVal FileName As String) As Integer
        Dim Status As Integer       'Indica el estatus de guardado del archivo de Excel.
        Try
            If dt IsNot Nothing AndAlso Path IsNot Nothing AndAlso FileName IsNot Nothing AndAlso FileName.Trim() <> String.Empty Then
                ' Create a new workbook
                Dim FullFileName As String
                ' The ".xlsx" extension is always appended to FileName.
                FullFileName = Funciones.mod_path_(Path) + FileName + ".xlsx"
                ' Delegates to the two-argument overload, which writes with AllText set to False.
                Status = CLS_Excel.Save2ExcelFile(dt, FullFileName)

            End If
            Return Status
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al guardar el Excel:{0}", ex), "Error Save2ExcelFile")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Export to Excel from Devexpress GridView .
    ''' </summary>
    ''' <param name="FileName">Stream file name.</param>
    ''' <param name="DataView">The View to export.</param>
    Public Shared Function ExportToExcel(FileName As String, DataView As GridView, DataViewDetail As GridView, GridC As GridControl, AutoSize As Boolean)
        'En caso que este abierto el Excel se pierde.
        'As fuciona la grid en caso de que limpie y carge de nuevo la información.
        'Se hace el llamado a la libreria que me crea el archivo de Excel
        Try
            ' Always exports the grid's default view; the value passed as DataView is replaced
            ' here.
            DataView = GridC.DefaultView
            ' The layout is captured before any option changes so it can be restored once the file
            ' is written.
            Dim sLayoutStream = GetLayoutXml(DataView)
            DataView.OptionsPrint.PrintFooter = False
            DataView.OptionsPrint.UsePrintStyles = False
            DataView.OptionsPrint.AutoWidth = False
            DataView.OptionsPrint.ExpandAllDetails = True
            DataView.OptionsPrint.ExpandAllGroups = True
            DataView.OptionsPrint.PrintDetails = True
            DataView.OptionsBehavior.AutoPopulateColumns = True
            DataView.OptionsView.ColumnAutoWidth = False
            For n = 0 To DataView.Columns.Count - 1
                DataView.Columns(n).BestFit()
            Next
            DataView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
            ' DataViewDetail is dereferenced below, so it must not be Nothing even though
            ' GetLayoutXml accepts Nothing.
            Dim sLayoutStreamDetail = GetLayoutXml(DataViewDetail)
            DataViewDetail.OptionsPrint.PrintFooter = False
            DataViewDetail.OptionsPrint.UsePrintStyles = False
            DataViewDetail.OptionsPrint.AutoWidth = False
            DataViewDetail.OptionsPrint.ExpandAllDetails = True
            DataViewDetail.OptionsPrint.ExpandAllGroups = True
            DataViewDetail.OptionsPrint.PrintDetails = True
            DataViewDetail.OptionsBehavior.AutoPopulateColumns = True
            DataViewDetail.OptionsView.ColumnAutoWidth = False
            For n = 0 To DataViewDetail.Columns.Count - 1
                DataViewDetail.Columns(n).BestFit()
            Next
            DataViewDetail.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Flat
            Dim op As New XlsxExportOptionsEx(TextExportMode.Text)
            op.ExportType = DevExpress.Export.ExportType.WYSIWYG
            op.ExportMode = XlsxExportMode.SingleFile
            op.SuppressMaxRowsWarning = True

            Dim file As New System.IO.FileInfo(FileName)
            ' The extension match is case-sensitive: ".CSV" or ".XLSX" fall to the XLS branch.
            Select Case file.Extension
                Case ".csv"
                    DataView.ExportToCsv(FileName)
                Case ".xlsx"
                    DataView.ExportToXlsx(FileName, op)
                Case Else
                    Dim opts As New DevExpress.XtraPrinting.XlsExportOptionsEx
                    opts.ExportType = DevExpress.Export.ExportType.WYSIWYG
                    DataView.ExportToXls(FileName, opts)
            End Select
            DataView.OptionsView.ColumnAutoWidth = True
            DataViewDetail.OptionsView.ColumnAutoWidth = True
            DataView.RestoreLayoutFromStream(sLayoutStream)
            DataViewDetail.RestoreLayoutFromStream(sLayoutStreamDetail)
            ' Opens the file with the program the shell associates with its extension.
            Process.Start(FileName)
            MessageBox.Show("Archivo exportado con éxito", "éxito", MessageBoxButtons.OK)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns a MemoryStream positioned at the start; it is empty when Editor is Nothing.
    ''' </summary>
    Public Shared Function GetLayoutXml(Editor As Object)
        Dim ms As New MemoryStream()
        If Editor IsNot Nothing Then
            ' Only an exact GridView gets the full layout; a subclass takes the default overload.
            If Editor.[GetType]() = GetType(GridView) Then
                Editor.SaveLayoutToStream(ms, DevExpress.Utils.OptionsLayoutBase.FullLayout)
            Else
                Editor.SaveLayoutToStream(ms)
            End If
            ' Rewinding is needed so RestoreLayoutFromStream reads from the beginning.
            ms.Seek(0, SeekOrigin.Begin)
            ms.Position = 0
        End If
        Return ms
    End Function
    ''' <summary>
    ''' Crea un archivo de Excel con la información del DataTable y el nombre indicado, devolviendo 0 si se creo el archivo con exito.
    ''' </summary>
    ''' <param name="FullFileName">Es la ruta y el nombre del archivo a guardar.</param>
    ''' <returns>Regresa un valor de cero(0) si se creo el archivo con exito.</returns>
    Public Shared Function Save2ExcelFile(ByVal dt As DataTable, ByVal FullFileName As String) As Integer
        Try
            If dt IsNot Nothing AndAlso Not String.IsNullOrEmpty(FullFileName) Then
                Return CLS_Excel.Save2ExcelFile(dt, FullFileName, False)
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al guardar el Excel:{0}", ex), "Error Save2ExcelFile")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Crea un archivo de Excel con la información del DataTable y el nombre indicado, devolviendo 0 si se creo el archivo con exito.
    ''' </summary>
    ''' <param name="FullFileName">Es la ruta y el nombre del archivo a guardar.</param>
    ''' <param name="AllText">Si es True guardará toda la información como texto, tomando en cuenta los ceros iniciales, si es false los ceros iniciales los quita</param>
    ''' <returns>Regresa un valor de cero(0) si se creo el archivo con exito.</returns>
    Public Shared Function Save2ExcelFile(ByVal dt As DataTable, ByVal FullFileName As String, ByVal AllText As Boolean) As Integer
        Try
            If dt IsNot Nothing AndAlso Not String.IsNullOrEmpty(FullFileName) Then
                ' Create a new workbook
                Dim resultBook As IWorkbook
                resultBook = Factory.GetWorkbook()


                ' Get the worksheets
                Dim resultSheet As IWorksheet = resultBook.Worksheets("Resultados")

                Dim firstCell As IRange = resultSheet.Cells("A1")

                If AllText Then
                    firstCell.CopyFromDataTable(dt, SpreadsheetGear.Data.SetDataFlags.AllText)
                Else
                    firstCell.CopyFromDataTable(dt, SpreadsheetGear.Data.SetDataFlags.None)
                End If

                ' An existing file is deleted first; if it is open elsewhere, Delete throws and
                ' the exception reaches the caller.
                If File.Exists(FullFileName) Then
                    File.Delete(FullFileName)
                End If
                ' Autofit runs after the copy so widths match the written data.
                resultSheet.UsedRange.Columns.AutoFit()
                resultBook.SaveAs(FullFileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)

                resultBook.Close()

                Return 0
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al guardar el Excel:{0}", ex), "Error Save2ExcelFile")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes one sheet per table, in table order, named after its TableName; returns False without
    ''' writing when an argument is missing.
    ''' </summary>
    Public Shared Function Save2ExcelFile(ByVal dsXls As DataSet, ByVal path As String, ByVal fileName As String) As Boolean
        Try
            If (dsXls IsNot Nothing AndAlso path IsNot Nothing AndAlso fileName IsNot Nothing AndAlso fileName.Trim() <> String.Empty) Then
                Dim resultBook As IWorkbook = Factory.GetWorkbook()

                Dim Conta As Integer = 0
                For Each dt As DataTable In dsXls.Tables
                    If Conta <> 0 Then
                        ' Add worksheet to the end
                        resultBook.Worksheets.Add()
                    End If

                    Dim resultSheet As IWorksheet = resultBook.Worksheets(Conta)
                    resultSheet.Cells("A1").CopyFromDataTable(dt, SpreadsheetGear.Data.SetDataFlags.None)
                    resultSheet.UsedRange.Columns.AutoFit()
                    resultSheet.Name = dt.TableName

                    Conta += 1
                Next

                Dim FullFileName As String
                FullFileName = Funciones.mod_path_(path) + fileName + ".xlsx"
                ' Save workbook
                resultBook.SaveAs(FullFileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)

                ' Close Workbook
                resultBook.Close()

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al guardar el Excel:{0}", ex.ToString()))
            Throw ex
        End Try
    End Function

    Public Shared Function OpenExcelFile(ByVal FileFullName As String) As Integer
        Dim proExel As New Process    'Se crea EL Objeto para abrir el archivo generado
        Dim Dir As String
        Try

            ' Se abre el archivo generado
            Dir = FileFullName
            ' InStrRev is 1-based, so the cut keeps the trailing backslash: "C:\out\a.xlsx" gives
            ' 7 and "C:\out\". With no backslash the working directory is empty.
            Dir = Dir.Substring(0, InStrRev(Dir, "\"))
            With proExel.StartInfo
                .FileName = FileFullName
                .WorkingDirectory = Dir
                .Arguments = String.Empty
            End With
            proExel.Start()
        Catch ex As Exception
            Console.WriteLine(String.Format("Error al abrir el Excel: {0}", ex.Message))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lee de un archivo de Excel el contenido de todas las hojas (Incluyendo las vacias) y devuelve todo el contenido en un DataSet
    ''' </summary>
    ''' <param name="FileName">Ruta y nombre del archivo de Excel a cargar</param>
    ''' <returns>Devuelve un DataSet con todas las hojas del archivo de Excel, cada tabla del DataSet tendrá como .TableName el nombre de la hoja.</returns>
    Public Shared Function GetExcelData(ByVal FileName As String) As DataSet
        Try
            ' Both flags make every cell come back as its displayed text.
            Return Factory.GetWorkbook(FileName).GetDataSet(SpreadsheetGear.Data.GetDataFlags.FormattedText Or SpreadsheetGear.Data.GetDataFlags.AllText)
        Catch ex As Exception
            Dim msgEx As String = String.Format("Error al obtener el archivo de Excel:{0}", ex.Message)
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function

    ''' <summary>
    ''' Lee de un archivo de Excel el contenido de todas las hojas (Incluyendo las vacias) y devuelve todo el contenido en un DataSet
    ''' </summary>
    ''' <param name="FileName">Ruta y nombre del archivo de Excel a cargar</param>
    ''' <returns>Devuelve un DataSet con todas las hojas del archivo de Excel, cada tabla del DataSet tendrá como .TableName el nombre de la hoja.</returns>
    Public Shared Function GetExcelDataXLSX(ByVal FileName As String) As DataSet
        Try
            Using wbXLSX As New XLWorkbook(FileName)
                Dim TSheets As Integer = wbXLSX.Worksheets.Count

                Dim Ds As New DataSet(System.IO.Path.GetFileName(FileName))

                For idS As Integer = 1 To TSheets
                    Dim ws = wbXLSX.Worksheet(idS)
                    Dim Tit As Boolean = True
                    Dim IniCol As Integer = 0
                    Dim EndCol As Integer = 0
                    Dim Dt As New DataTable(ws.Name)
                    For Each xlRow As IXLRow In ws.Rows()
                        For Each xlCell As IXLCell In xlRow.Cells()
                            ' IniCol is the column of the first cell visited; EndCol is the
                            ' largest column seen in any row.
                            If IniCol = 0 Then IniCol = xlCell.Address.ColumnNumber
                            If (xlCell.Address.ColumnNumber > EndCol) Then EndCol = xlCell.Address.ColumnNumber
                        Next
                    Next
                    For Each xlRow As IXLRow In ws.Rows()
                        ' The first row becomes the column names; repeated header text makes
                        ' Columns.Add throw, and an empty one gets an automatic name.
                        If Tit Then
                            For Each xlCell As IXLCell In xlRow.Cells(IniCol, EndCol)
                                Dt.Columns.Add(xlCell.Value.ToString)
                            Next
                            Tit = False
                        Else
                            Dt.Rows.Add()
                            Dim NextC As Integer = 0
                            For Each xlCell As IXLCell In xlRow.Cells(IniCol, EndCol)
                                ' Values are placed by position from IniCol and stored as text.
                                Dt.Rows(Dt.Rows.Count - 1).Item(NextC) = xlCell.Value.ToString
                                NextC += 1
                            Next
                        End If
                    Next
                    ' A sheet with no rows still adds a table with no columns.
                    Ds.Tables.Add(Dt)
                Next
                wbXLSX.Dispose()

                Return Ds
            End Using
        Catch ex As Exception
            Dim msgEx As String = String.Format("Error al obtener el archivo de Excel:{0}", ex.Message)
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function

    ''' <summary>
    ''' Lee de un archivo de Excel el contenido de todas las hojas (Incluyendo las vacias) y devuelve todo el contenido en un DataSet
    ''' </summary>
    ''' <param name="FileName">Ruta y nombre del archivo de Excel a cargar</param>
    ''' <returns>Devuelve un DataSet con todas las hojas del archivo de Excel, cada tabla del DataSet tendrá como .TableName el nombre de la hoja.</returns>
    Public Shared Function GetExcelDataSet(ByVal FileName As String) As DataSet
        ' Tries SpreadsheetGear first and falls back to ClosedXML; when both fail, the two
        ' messages are joined on separate lines.
        Try
            Try

                Return CLS_Excel.GetExcelData(FileName)
            Catch ex As Exception
                Try
                    Return CLS_Excel.GetExcelDataXLSX(FileName)
                Catch exSp As Exception
                    Throw New Exception(String.Format("Error de Excel: {2}{0}{2}XLSX: {1}", ex.Message, exSp.Message, vbCrLf))
                End Try
            End Try
        Catch ex As Exception
            Dim msgEx As String = String.Format("Error al obtener el archivo de Excel:{0}", ex.Message)
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function

    ''' <summary>
    ''' Abre un archivo con extensión .CSV y devuelve un DataTable
    ''' </summary>
    ''' <param name="CSVFilePath">Archivo.csv a procesar</param>
    ''' <returns>DataTable con la información contenida en el archivo, el nombre del datatable contendrá el mismo nombre del archivo a leer</returns>
    Public Shared Function GetCSVFileData(ByVal CSVFilePath As String) As DataTable
        Dim dtR As DataTable = Nothing
        Dim conn As OdbcConnection = Nothing
        Dim dataAdapter As OdbcDataAdapter = Nothing
        Try
            ' schema.ini must exist before the connection opens; it is written into the CSV's
            ' folder and replaces any schema.ini already there, so files read from the same folder
            ' share it.
            CrearSchemaIni(CSVFilePath)
            Dim csvFile As New FileInfo(CSVFilePath)
            Dim dt As DataTable = Nothing

            ' Dbq names the folder; the file itself is the table queried below.
            conn = New OdbcConnection("Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" & csvFile.Directory.FullName & ";Extensions=asc,csv,tab,txt;")
            conn.Open()

            dataAdapter = New OdbcDataAdapter(String.Format("SELECT * FROM [{0}]", csvFile.Name), conn)

            ' Replace removes every occurrence of the extension, e.g. "a.csv.csv" becomes "a".
            dt = New DataTable(csvFile.Name.Replace(csvFile.Extension, String.Empty))

            dataAdapter.Fill(dt)
            conn.Close()

            dtR = dt
        Catch ex As Exception
            Dim msg As String = String.Format("Error al obtener la información del archivo de Cátalogo CFDi:{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        Finally
            If conn IsNot Nothing Then
                If conn.State = ConnectionState.Open Then conn.Close()
                conn.Dispose()
            End If
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()
        End Try
        Return dtR
    End Function

    ''' <summary>
    ''' The section name must match the file name exactly for the text driver to apply these
    ''' settings: pipe-delimited, first line as header, ANSI text.
    ''' </summary>
    Private Shared Sub CrearSchemaIni(ByVal CSVFilePath As String)
        Try
            Dim file As New FileInfo(CSVFilePath)
            Using stream As New FileStream(Path.Combine(file.Directory.FullName, "schema.ini"), FileMode.Create, FileAccess.Write)
                Using writer As New StreamWriter(stream)
                    writer.WriteLine(String.Format("[{0}]", file.Name))
                    writer.WriteLine("Format=Delimited(|)")
                    writer.WriteLine("ColNameHeader=True")
                    writer.WriteLine("DecimalSymbol=.")
                    writer.WriteLine("CharacterSet=ANSI")
                    writer.Close()
                End Using
                stream.Close()
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format("Error al crear archivo SchemaINI (Procedimiento: CrearSchemaIni):{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Abre un archivo con extensión .CSV y devuelve un DataTable
    ''' </summary>
    ''' <param name="CSVFilePath">Archivo.csv a procesar</param>
    ''' <param name="ds">DataSet que se leyó para el complemento 6.9 CFDi originalmente, donde se buscará el catálogo y A69</param>
    ''' <param name="Catalogo">Catalogo originalmente configurado al que se le generará un formato A69</param>
    ''' <param name="A69">Será NO cuando no corresponde que se genere un Anexo 69, será SI cuando se tenga que generar un anexo 69</param>
    ''' <returns>DataTable con la información contenida en el archivo, el nombre del datatable contendrá el mismo nombre del archivo a leer, pero sin extensión</returns>
    ''' <remarks>La finalidad de la función es que cuando se lee el archivo de Excel se busque si dentro hay un catalogo.A69 contra el catalogo al que se va a generar
    ''' el filtrado es que el Catalogo sea igual, y que la columna C1 sea Anexo_69-XX, posteriormente busca si dentro hay una columna en el catalogo.Columnas69 del DataSet
    ''' entonces obtiene las columnas que se le cargan para la generación de cuerpo de datos. </remarks>
    Public Shared Function GetCSVFileData69(ByVal CSVFilePath As String, ByVal ds As DataSet, ByVal Catalogo As String, ByVal A69 As String) As DataTable
        Dim dtR As DataTable = Nothing
        Dim conn As OdbcConnection = Nothing
        Dim dataAdapter As OdbcDataAdapter = Nothing
        Try
            CrearSchemaIni(CSVFilePath, ds, Catalogo, A69)
            Dim csvFile As New FileInfo(CSVFilePath)
            Dim dt As DataTable = Nothing

            conn = New OdbcConnection("Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" & csvFile.Directory.FullName & ";Extensions=asc,csv,tab,txt;")
            conn.Open()

            dataAdapter = New OdbcDataAdapter(String.Format("SELECT * FROM [{0}]", csvFile.Name), conn)

            dt = New DataTable(csvFile.Name.Replace(csvFile.Extension, String.Empty))

            dataAdapter.Fill(dt)
            conn.Close()

            dtR = dt
        Catch ex As Exception
            Dim msg As String = String.Format("Error al obtener la información del archivo de Cátalogo CFDi:{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        Finally
            If conn IsNot Nothing Then
                If conn.State = ConnectionState.Open Then conn.Close()
                conn.Dispose()
            End If
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()
        End Try
        Return dtR
    End Function

    Private Shared Sub CrearSchemaIni(ByVal CSVFilePath As String, ByVal ds As DataSet, ByVal Catalogo As String, ByVal A69 As String)
        Try
            Dim file As New FileInfo(CSVFilePath)
            Dim Col69 As Integer = 0    'Columnas que tiene el cátalogo para la generación del Anexo69 en diferente archivo (Se utiliza cuando es un Requerimiento por REST ó CFDi)
            Using stream As New FileStream(Path.Combine(file.Directory.FullName, "schema.ini"), FileMode.Create, FileAccess.Write)
                Using writer As New StreamWriter(stream)
                    writer.WriteLine(String.Format("[{0}]", file.Name))
                    writer.WriteLine("Format=Delimited(|)")
                    writer.WriteLine("ColNameHeader=True")
                    writer.WriteLine("DecimalSymbol=.")
                    writer.WriteLine("CharacterSet=ANSI")
                    Dim DataCat = ds.Tables("Catalogos").Select(String.Format("Catalogo='{0}'", Catalogo))
                    If DataCat.Length > 0 AndAlso ds IsNot Nothing AndAlso ds.Tables.Contains("Catalogos.A69") AndAlso ds.Tables("Catalogos.A69").Rows.Count > 0 Then
                        ' If no Catalogos.A69 row has the catalog's CatA69, indexing (0) throws
                        ' and the caller gets a schema error.
                        Col69 = Convert.ToInt32(ds.Tables("Catalogos.A69").Select(String.Format("ID69={0}", DataCat(0)("CatA69")))(0)("ID69"))
                        If ds IsNot Nothing AndAlso ds.Tables.Contains("Catalogos.Columnas69") AndAlso ds.Tables("Catalogos.Columnas69").Rows.Count > 0 Then
                            Dim filasColumnas69() As DataRow = ds.Tables("Catalogos.Columnas69").Select(String.Format("ID69={0}", Col69))
                            ' Declaring every column as text stops the text driver from guessing
                            ' types from the first rows. Example: 5 matching rows give Col1 to
                            ' Col5, plus Col6 when A69 is "SI".
                            For a As Integer = 1 To filasColumnas69.Length
                                writer.WriteLine(String.Format("Col{0}=text", a))
                            Next
                            ' The comparison is exact and case-sensitive; "si" adds no extra
                            ' column.
                            If A69 = "SI" Then
                                writer.WriteLine(String.Format("Col{0}=text", filasColumnas69.Length + 1)) 'Se agrega esta columna temporal, porque luego se quitará, debido a que los archivos 6.9 están mal
                            End If
                        End If
                    End If
                    writer.Close()
                End Using
                stream.Close()
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format("Error al crear archivo SchemaINI (Procedimiento: CrearSchemaIni):{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Abre un archivo con extensión .CSV y devuelve un DataTable
    ''' </summary>
    ''' <param name="CSVFilePath">Archivo.csv a procesar</param>
    ''' <param name="ds">DataSet que se leyó para el complemento 6.9 CFDi originalmente, de donde se toman las columnas de Catalogos.Columnas69</param>
    ''' <returns>DataTable con la información contenida en el archivo, el nombre del datatable contendrá el mismo nombre del archivo a leer, pero sin extensión</returns>
    Public Shared Function GetCSVFileData69Local(ByVal CSVFilePath As String, ByVal ds As DataSet) As DataTable
        Dim dtR As DataTable = Nothing
        Dim conn As OdbcConnection = Nothing
        Dim dataAdapter As OdbcDataAdapter = Nothing
        Try
            CrearSchemaIni(CSVFilePath, ds)
            Dim csvFile As New FileInfo(CSVFilePath)
            Dim dt As DataTable = Nothing

            conn = New OdbcConnection("Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" & csvFile.Directory.FullName & ";Extensions=asc,csv,tab,txt;")
            conn.Open()

            dataAdapter = New OdbcDataAdapter(String.Format("SELECT * FROM [{0}]", csvFile.Name), conn)

            dt = New DataTable(csvFile.Name.Replace(csvFile.Extension, String.Empty))

            dataAdapter.Fill(dt)
            conn.Close()

            dtR = dt
        Catch ex As Exception
            Dim msg As String = String.Format("Error al obtener la información del archivo de Cátalogo CFDi:{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        Finally
            If conn IsNot Nothing Then
                If conn.State = ConnectionState.Open Then conn.Close()
                conn.Dispose()
            End If
            If dataAdapter IsNot Nothing Then dataAdapter.Dispose()
        End Try
        Return dtR
    End Function

    Private Shared Sub CrearSchemaIni(ByVal CSVFilePath As String, ByVal ds As DataSet)
        Try
            Dim file As New FileInfo(CSVFilePath)
            Using stream As New FileStream(Path.Combine(file.Directory.FullName, "schema.ini"), FileMode.Create, FileAccess.Write)
                Using writer As New StreamWriter(stream)
                    writer.WriteLine(String.Format("[{0}]", file.Name))
                    writer.WriteLine("Format=Delimited(|)")
                    writer.WriteLine("ColNameHeader=True")
                    writer.WriteLine("DecimalSymbol=.")
                    writer.WriteLine("CharacterSet=ANSI")
                    ' Counts every row of Catalogos.Columnas69, whatever its ID69; the table must
                    ' exist in ds.
                    For a As Integer = 1 To ds.Tables("Catalogos.Columnas69").Rows.Count
                        writer.WriteLine(String.Format("Col{0}=text", a))
                    Next
                    writer.Close()
                End Using
                stream.Close()
            End Using
        Catch ex As Exception
            Dim msg As String = String.Format("Error al crear archivo SchemaINI (Procedimiento: CrearSchemaIni):{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    Public Shared Function GetCSVFile69New(ByVal CSVFilePath As String, ByVal ds As DataSet, ByVal Catalogo As String, ByVal A69 As String) As DataTable
        Try
            Dim dt As New DataTable
            Dim NCols As Integer = 0    'Cantidad de columnas a generar
            Dim NReg As Integer = 0
            ' With no matching catalog, dt gets no columns and each data line still adds an empty
            ' row.
            Dim DataCat = ds.Tables("Catalogos").Select(String.Format("Catalogo='{0}'", Catalogo))
            If DataCat.Length > 0 Then
                Dim dtCat As DataTable = ds.Tables("Catalogos.Columnas69").Copy
                If ds IsNot Nothing AndAlso ds.Tables.Contains("Catalogos.A69") AndAlso ds.Tables("Catalogos.A69").Rows.Count > 0 Then
                    If ds IsNot Nothing AndAlso ds.Tables.Contains("Catalogos.Catalogos69") AndAlso ds.Tables("Catalogos.Catalogos69").Rows.Count > 0 Then
                        Dim filasCatalogo69 = ds.Tables("Catalogos.Catalogos69").Select(String.Format("ID69={0}", DataCat(0)("CatA69")))
                        NCols = Convert.ToInt32(filasCatalogo69(0)("Columnas"))
                        NReg = Convert.ToInt32(filasCatalogo69(0)("Registros"))
                    End If
                    ' Walks backwards so deleting a row does not shift the indexes still to be
                    ' visited.
                    For i As Integer = dtCat.Rows.Count - 1 To 0 Step -1
                        Dim row As DataRow = dtCat.Rows(i)
                        ' Keeps only the rows of this catalog's CatA69 whose Columna is not "-";
                        ' Or evaluates both tests on every row.
                        If row("ID69").ToString <> DataCat(0)("CatA69") Or row("Columna").ToString = "-" Then
                            row.Delete()
                        End If
                    Next
                    ' Drops the rows marked as deleted, so the loop below sees only the kept ones.
                    dtCat.AcceptChanges()
                    'Aquí se pasa después de eliminar las columnas que se encuentren 
                    Dim dtTemp As DataTable
                    ' The clone retypes Columna as Int32 so the sort below is numeric: "10" comes
                    ' after "9" instead of between "1" and "2".
                    dtTemp = ds.Tables("Catalogos.Columnas69").Clone
                    dtTemp.Columns.Remove(dtTemp.Columns("Columna"))
                    dtTemp.Columns.Add("Columna", System.Type.GetType("System.Int32"))
                    For Each row As DataRow In dtCat.Rows
                        Dim dRow As DataRow = dtTemp.NewRow
                        ' Convert.ToInt32 throws on a blank or non-numeric Columna; only the copy
                        ' in dtCat is changed, not the source table.
                        row("Columna") = Convert.ToInt32(row("Columna"))
                        dRow = row
                        dtTemp.ImportRow(dRow)
                    Next
                    dtTemp.DefaultView.Sort = "Columna"
                    dtTemp = dtTemp.DefaultView.ToTable
                    If dtTemp IsNot Nothing AndAlso dtTemp.Rows.Count > 0 Then
                        Dim filasColumna = dtTemp.Select("Columna>=1")
                        ' Adds NCols - 1 generic columns, e.g. NCols = 4 gives Col1, Col2 and
                        ' Col3; NCols of 0 or 1 adds none here.
                        If NCols > 1 Then
                            For a As Integer = 1 To NCols - 1
                                dt.Columns.Add(String.Format("Col{0}", a))
                            Next
                        End If
                        ' Then one column for each described row kept above, named by its
                        ' Descripcion, in Columna order.
                        For Each row As DataRow In filasColumna
                            If row("Columna").ToString <> "-" And row("Columna").ToString <> String.Empty Then
                                dt.Columns.Add(row("Descripcion").ToString)
                            End If
                        Next
                    End If
                End If
            End If
            Dim CatalogosCSV As New StreamReader(CSVFilePath, Encoding.Default)
            ' Rewrites the source file in place: each single line-break character followed by a
            ' double quote is removed together with that quote, so a field that continued on a new
            ' line starting with a quote is joined back, and the caller's file is changed on disk.
            Dim textoCSV As String = Regex.Replace(CatalogosCSV.ReadToEnd(), "[\n\r]""", String.Empty)
            CatalogosCSV.Close()
            CatalogosCSV.Dispose()
            System.IO.File.WriteAllText(CSVFilePath, textoCSV, Encoding.Default)
            CatalogosCSV = New StreamReader(CSVFilePath, Encoding.Default)
            Dim boa69 As Boolean = False
            ' Skips every line up to and including the first one containing "Anexo_69-"; if no
            ' line has it, the read past the end fails and the method throws.
            Do While boa69 = False
                If CatalogosCSV.ReadLine.Contains("Anexo_69-") Then
                    boa69 = True
                End If
            Loop
            ' Seeds NReg empty rows ahead of the file data, e.g. NReg = 3 puts three blank rows
            ' first; NReg of 0 or 1 adds none.
            If NReg > 1 Then
                For a As Integer = 1 To NReg
                    dt.Rows.Add(dt.NewRow)
                Next
            End If
            Do While CatalogosCSV.EndOfStream = False
                Dim CamposLeer() As String = Regex.Split(CatalogosCSV.ReadLine, "[|]{1}")
                Dim drow As DataRow = dt.NewRow
                For cl As Integer = 0 To dt.Columns.Count - 1
                    ' Lines with fewer fields leave the trailing columns DBNull; fields beyond the
                    ' column count are ignored.
                    If CamposLeer.Length = dt.Columns.Count Then
                        drow(cl) = CamposLeer(cl)
                    Else
                        If cl <= CamposLeer.Length - 1 Then
                            drow(cl) = CamposLeer(cl)
                        End If
                    End If
                Next
                dt.Rows.Add(drow)
            Loop
            CatalogosCSV.Close()
            CatalogosCSV.Dispose()
            Return dt
        Catch ex As Exception
            Dim msg As String = String.Format("Error al crear archivo NEW 6.9 (Procedimiento: GetCSVFile69New):{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Abre un archivo con extensión .CSV y devuelve un DataTable
    ''' </summary>
    ''' <param name="CSVFilePath">Archivo.csv a procesar</param>
    ''' <returns>DataTable con la información contenida en el archivo, tomando la primera línea como nombres de columna</returns>
    Public Shared Function GetCSVFile69NewLocal(ByVal CSVFilePath As String) As DataTable
        Try
            Dim dt As New DataTable
            Dim CatalogosCSV As New StreamReader(CSVFilePath, Encoding.Default)
            ' The first line supplies the column names with quotes stripped; an empty file fails
            ' here and the method throws.
            Dim colum() As String = CatalogosCSV.ReadLine.Split("|"c)
            For Each Columna As String In colum
                dt.Columns.Add(Columna.Replace("""", String.Empty))
            Next
            Do While CatalogosCSV.EndOfStream = False
                ' Split ignores quoting, so a pipe inside a quoted field starts a new field.
                Dim campos() As String = CatalogosCSV.ReadLine.Split("|"c)
                Dim drow As DataRow = dt.NewRow
                For cl As Integer = 0 To dt.Columns.Count - 1
                    If campos.Length = dt.Columns.Count Then
                        drow(cl) = campos(cl)
                    Else
                        If cl <= campos.Length - 1 Then
                            drow(cl) = campos(cl)
                        End If
                    End If
                Next
                dt.Rows.Add(drow)
            Loop
            CatalogosCSV.Close()
            CatalogosCSV.Dispose()
            Return dt
        Catch ex As Exception
            Dim msg As String = String.Format("Error al crear archivo NEW 6.9 (Procedimiento: GetCSVFile69NewLocal):{0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function


    Public Shared Function GetDataOfExcel(ByVal FileName As String)
        Dim workbook As DevExpress.Spreadsheet.Workbook = Nothing
        Try
            Try
                Dim ds As New DataSet
                workbook = New DevExpress.Spreadsheet.Workbook
                ' Opening with only FileMode requests read/write access, so a read-only file or
                ' one locked by another program fails.
                Using fs As FileStream = New FileStream(FileName, FileMode.Open)
                    ' The match is exact and case-sensitive; any other extension, ".XLSX"
                    ' included, is loaded as XLS.
                    If Path.GetExtension(FileName).Equals(".xlsx") Then
                        workbook.LoadDocument(fs, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                    Else
                        workbook.LoadDocument(fs, DevExpress.Spreadsheet.DocumentFormat.Xls)
                    End If
                    For i As Integer = 0 To workbook.Worksheets.Count - 1
                        ' LastUsedIndex is zero-based: row 0 is the header and rows 1 to lastRow
                        ' are data, e.g. lastRow = 10 gives 10 data rows.
                        Dim lastRow As Integer = workbook.Worksheets(i).Rows.LastUsedIndex
                        Dim lastCol As Integer = workbook.Worksheets(i).Columns.LastUsedIndex
                        Dim dt As New DataTable(workbook.Worksheets(i).Name)
                        Dim NameHead As String = String.Empty
                        For j As Integer = 0 To lastCol
                            NameHead = workbook.Worksheets(i).Columns(j)(0).Value.TextValue
                            ' A header cell without text, such as a number, gets "Column-" plus
                            ' its index, e.g. "Column-3".
                            dt.Columns.Add(IIf(NameHead IsNot Nothing, NameHead, String.Format("Column-{0}", j)))
                        Next
                        For j As Integer = 1 To lastRow
                            Dim drnew As DataRow = dt.NewRow
                            For c As Integer = 0 To lastCol
                                If workbook.Worksheets(i).Columns(c)(j).Value.IsDateTime Then
                                    ' Dates are stored as dd/MM/yyyy text so the result does not
                                    ' depend on the machine's culture.
                                    drnew.Item(c) = workbook.Worksheets(i).Columns(c)(j).Value.DateTimeValue.ToString("dd/MM/yyyy")
                                Else
                                    drnew.Item(c) = workbook.Worksheets(i).Columns(c)(j).Value
                                End If
                            Next
                            dt.Rows.Add(drnew)
                        Next
                        ds.Tables.Add(dt)
                    Next
                    Return ds
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("Error al obtener el archivo de Excel:{0}", ex.Message))
            End Try
        Finally
            ' The workbook is disposed even when loading fails.
            workbook.Dispose()
        End Try
    End Function
End Class
End Namespace
