' Part of the DevExpress stand-in: the .xls (BIFF) files of GridView.ExportToXls and
' Spreadsheet.Workbook.LoadDocument, handing on to NPOI's HSSFWorkbook. The grid's cells are put into a
' ClosedXML workbook as for .xlsx, and copied from it into an .xls file here (or read from one into it).
Imports ClosedXML.Excel
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Friend Module Xls

    ''' <summary>Writes each sheet's used cells (text, number, boolean, date, blank) and column widths as an .xls file.</summary>
    Sub Save(book As XLWorkbook, filePath As String)
        Dim xls As New HSSFWorkbook()
        Dim dateStyle = xls.CreateCellStyle()
        dateStyle.DataFormat = xls.CreateDataFormat().GetFormat("dd/mm/yyyy")
        For Each ws In book.Worksheets
            Dim sheet = xls.CreateSheet(ws.Name)
            For Each col In ws.ColumnsUsed()
                sheet.SetColumnWidth(col.ColumnNumber() - 1, CInt(Math.Min(255, col.Width) * 256))
            Next
            For Each c In ws.CellsUsed()
                Dim row = If(sheet.GetRow(c.Address.RowNumber - 1), sheet.CreateRow(c.Address.RowNumber - 1))
                Dim cell = row.CreateCell(c.Address.ColumnNumber - 1)
                Dim v = c.Value
                If v.IsText Then
                    cell.SetCellValue(v.GetText())
                ElseIf v.IsNumber Then
                    cell.SetCellValue(v.GetNumber())
                ElseIf v.IsBoolean Then
                    cell.SetCellValue(v.GetBoolean())
                ElseIf v.IsDateTime Then
                    cell.SetCellValue(v.GetDateTime())
                    cell.CellStyle = dateStyle
                End If
            Next
        Next
        Using fs = IO.File.Create(filePath)
            xls.Write(fs)
        End Using
    End Sub

    ''' <summary>Reads an .xls document into a ClosedXML workbook, one sheet a sheet, each cell with its value.</summary>
    Function Load(stream As IO.Stream) As XLWorkbook
        Dim xls As New HSSFWorkbook(stream)
        Dim book As New XLWorkbook()
        For i = 0 To xls.NumberOfSheets - 1
            Dim sheet = xls.GetSheetAt(i)
            Dim ws = book.Worksheets.Add(sheet.SheetName)
            For Each row As IRow In sheet
                For Each cell In row.Cells
                    Dim kind = If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                    Dim target = ws.Cell(cell.RowIndex + 1, cell.ColumnIndex + 1)
                    If kind = CellType.String Then
                        target.Value = cell.StringCellValue
                    ElseIf kind = CellType.Numeric AndAlso DateUtil.IsCellDateFormatted(cell) Then
                        target.Value = DateUtil.GetJavaDate(cell.NumericCellValue)
                    ElseIf kind = CellType.Numeric Then
                        target.Value = cell.NumericCellValue
                    ElseIf kind = CellType.Boolean Then
                        target.Value = cell.BooleanCellValue
                    End If
                Next
            Next
        Next
        Return book
    End Function

End Module
