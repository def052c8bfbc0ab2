' Stands in for SpreadsheetGear: the calls that BusinessLayer.CLS_Excel makes (Factory.GetWorkbook,
' the workbook's sheets, cells and ranges with what the code sets on them, CopyFromDataTable,
' GetDataSet, SaveAs .xlsx, Close), handing each on to ClosedXML. Ranges and cells are
' zero-based as in SpreadsheetGear. A new workbook's first sheet comes into being when it is first
' asked for: by index it is "Sheet1", by name it takes that name; a name not there adds a sheet.
Imports System.Data
Imports System.Globalization
Imports ClosedXML.Excel

Public Enum FileFormat
    OpenXMLWorkbook
End Enum

Public Class Factory
    Public Shared Function GetWorkbook() As IWorkbook
        ' A workbook from GetWorkbook() here has no sheets until one is asked for, while
        ' SpreadsheetGear's new workbook already holds Sheet1. So Add on a fresh workbook gives
        ' Sheet1 here rather than Sheet2, and GetDataSet on it gives no tables.
        Return New Workbook(New XLWorkbook())
    End Function

    Public Shared Function GetWorkbook(fileName As String) As IWorkbook
        Return New Workbook(New XLWorkbook(fileName))
    End Function
End Class

Public Interface IWorkbook
    ReadOnly Property Worksheets As IWorksheets
    Property ProtectStructure As Boolean
    Sub SaveAs(fileName As String, fileFormat As FileFormat)
    Sub Close()
    Function GetDataSet(flags As Data.GetDataFlags) As DataSet
End Interface

Public Interface IWorksheets
    Default ReadOnly Property Item(name As String) As IWorksheet
    Default ReadOnly Property Item(index As Integer) As IWorksheet
    Function Add() As IWorksheet
End Interface

Public Interface IWorksheet
    Property Name As String
    ReadOnly Property Cells As IRange
    ReadOnly Property UsedRange As IRange
    Sub Protect(password As String)
End Interface

Public Interface IRange
    Default ReadOnly Property Item(address As String) As IRange
    Default ReadOnly Property Item(row As Integer, column As Integer) As IRange
    Property Value As Object
    Property Locked As Boolean
    Property ColumnWidth As Double
    ReadOnly Property EntireColumn As IRange
    ReadOnly Property Columns As IRange
    ReadOnly Property Interior As IInterior
    ReadOnly Property Font As IFont
    Sub AutoFit()
    Sub CopyFromDataTable(table As DataTable, flags As Data.SetDataFlags)
End Interface

Public Interface IInterior
    Property Color As System.Drawing.Color
End Interface

Public Interface IFont
    Property Bold As Boolean
End Interface

Friend Class Workbook
    Implements IWorkbook, IWorksheets
    Friend ReadOnly Book As XLWorkbook

    Public Sub New(book As XLWorkbook)
        Me.Book = book
    End Sub

    Public ReadOnly Property Worksheets As IWorksheets Implements IWorkbook.Worksheets
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Item(name As String) As IWorksheet Implements IWorksheets.Item
        Get
            Dim ws As IXLWorksheet = Nothing
            ' A name that is not in the workbook adds a sheet of that name here, while
            ' SpreadsheetGear gives null for it.
            If Not Book.Worksheets.TryGetWorksheet(name, ws) Then ws = Book.Worksheets.Add(name)
            Return New Worksheet(ws)
        End Get
    End Property

    Public ReadOnly Property Item(index As Integer) As IWorksheet Implements IWorksheets.Item
        Get
            If index = 0 AndAlso Book.Worksheets.Count = 0 Then Book.Worksheets.Add("Sheet1")
            Return New Worksheet(Book.Worksheet(index + 1))
        End Get
    End Property

    Public Function Add() As IWorksheet Implements IWorksheets.Add
        Dim n = Book.Worksheets.Count + 1
        While Book.Worksheets.Contains("Sheet" & n)
            n += 1
        End While
        Return New Worksheet(Book.Worksheets.Add("Sheet" & n))
    End Function

    Public Property ProtectStructure As Boolean Implements IWorkbook.ProtectStructure
        Get
            Return Book.IsProtected
        End Get
        Set(value As Boolean)
            If value AndAlso Not Book.IsProtected Then Book.Protect()
            If Not value AndAlso Book.IsProtected Then Book.Unprotect()
        End Set
    End Property

    Public Sub SaveAs(fileName As String, fileFormat As FileFormat) Implements IWorkbook.SaveAs
        ' The fileFormat argument is ignored here and ClosedXML always saves an .xlsx package,
        ' while SpreadsheetGear writes the format the argument names.
        Book.SaveAs(fileName)
    End Sub

    Public Sub Close() Implements IWorkbook.Close
        Book.Dispose()
    End Sub

    ' One table a sheet, named after it; the sheet's first used row gives the column names.
    Public Function GetDataSet(flags As Data.GetDataFlags) As DataSet Implements IWorkbook.GetDataSet
        Dim ds As New DataSet()
        For Each ws In Book.Worksheets
            Dim dt = ds.Tables.Add(ws.Name)
            Dim used = ws.RangeUsed()
            If used Is Nothing Then Continue For
            For Each cell In used.FirstRow().Cells()
                Dim name = cell.GetFormattedString()
                dt.Columns.Add(If(name = "" OrElse dt.Columns.Contains(name), Nothing, name), GetType(String))
            Next
            For Each row In used.Rows().Skip(1)
                dt.Rows.Add(row.Cells().Select(Function(c) If((flags And Data.GetDataFlags.FormattedText) <> 0, c.GetFormattedString(), c.Value.ToString())).ToArray())
            Next
        Next
        Return ds
    End Function
End Class

Friend Class Worksheet
    Implements IWorksheet
    Private ReadOnly ws As IXLWorksheet

    Public Sub New(ws As IXLWorksheet)
        Me.ws = ws
    End Sub

    Public Property Name As String Implements IWorksheet.Name
        Get
            Return ws.Name
        End Get
        Set(value As String)
            ws.Name = value
        End Set
    End Property

    Public ReadOnly Property Cells As IRange Implements IWorksheet.Cells
        Get
            Return New Range(ws, 0, 0, XLHelper.MaxRowNumber - 1, XLHelper.MaxColumnNumber - 1)
        End Get
    End Property

    Public ReadOnly Property UsedRange As IRange Implements IWorksheet.UsedRange
        Get
            Dim used = ws.RangeUsed()
            If used Is Nothing Then Return New Range(ws, 0, 0, 0, 0)
            Return Range.Over(ws, used)
        End Get
    End Property

    Public Sub Protect(password As String) Implements IWorksheet.Protect
        If password Is Nothing Then ws.Protect() Else ws.Protect(password)
    End Sub
End Class

Friend Class Range
    Implements IRange, IInterior, IFont
    Private ReadOnly ws As IXLWorksheet
    Private ReadOnly r1, c1, r2, c2 As Integer

    Public Sub New(ws As IXLWorksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
        Me.ws = ws : Me.r1 = r1 : Me.c1 = c1 : Me.r2 = r2 : Me.c2 = c2
    End Sub

    Private ReadOnly Property XL As IXLRange
        Get
            Return ws.Range(r1 + 1, c1 + 1, r2 + 1, c2 + 1)
        End Get
    End Property

    Private ReadOnly Property XLColumns As IXLColumns
        Get
            Return ws.Columns(c1 + 1, c2 + 1)
        End Get
    End Property

    Private ReadOnly Property FirstCell As IXLCell
        Get
            Return ws.Cell(r1 + 1, c1 + 1)
        End Get
    End Property

    ' The zero-based range that covers the same cells as a ClosedXML range of the sheet.
    Friend Shared Function Over(ws As IXLWorksheet, a As IXLRange) As Range
        Return New Range(ws, a.FirstRow().RowNumber() - 1, a.FirstColumn().ColumnNumber() - 1, a.LastRow().RowNumber() - 1, a.LastColumn().ColumnNumber() - 1)
    End Function

    ' An address such as "A1" or "B2:C5", counted from the sheet's first cell.
    Public ReadOnly Property Item(address As String) As IRange Implements IRange.Item
        Get
            Return Over(ws, ws.Range(address))
        End Get
    End Property

    ' One cell, counted from this range's first cell.
    Public ReadOnly Property Item(row As Integer, column As Integer) As IRange Implements IRange.Item
        Get
            Return New Range(ws, r1 + row, c1 + column, r1 + row, c1 + column)
        End Get
    End Property

    Public Property Value As Object Implements IRange.Value
        Get
            Dim v = FirstCell.Value
            If v.IsBlank Then Return Nothing
            If v.IsNumber Then Return v.GetNumber()
            If v.IsBoolean Then Return v.GetBoolean()
            If v.IsDateTime Then Return v.GetDateTime()
            Return v.ToString()
        End Get
        Set(value As Object)
            XL.Value = XLCellValue.FromObject(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property Locked As Boolean Implements IRange.Locked
        Get
            Return FirstCell.Style.Protection.Locked
        End Get
        Set(value As Boolean)
            If IsWholeColumns Then XLColumns.Style.Protection.Locked = value Else XL.Style.Protection.Locked = value
        End Set
    End Property

    Public Property ColumnWidth As Double Implements IRange.ColumnWidth
        Get
            Return ws.Column(c1 + 1).Width
        End Get
        Set(value As Double)
            XLColumns.Width = value
        End Set
    End Property

    Private ReadOnly Property IsWholeColumns As Boolean
        Get
            Return r1 = 0 AndAlso r2 = XLHelper.MaxRowNumber - 1
        End Get
    End Property

    Public ReadOnly Property EntireColumn As IRange Implements IRange.EntireColumn
        Get
            Return New Range(ws, 0, c1, XLHelper.MaxRowNumber - 1, c2)
        End Get
    End Property

    Public ReadOnly Property Columns As IRange Implements IRange.Columns
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Interior As IInterior Implements IRange.Interior
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Font As IFont Implements IRange.Font
        Get
            Return Me
        End Get
    End Property

    Public Property Color As System.Drawing.Color Implements IInterior.Color
        Get
            Return FirstCell.Style.Fill.BackgroundColor.Color
        End Get
        Set(value As System.Drawing.Color)
            XL.Style.Fill.BackgroundColor = XLColor.FromColor(value)
        End Set
    End Property

    Public Property Bold As Boolean Implements IFont.Bold
        Get
            Return FirstCell.Style.Font.Bold
        End Get
        Set(value As Boolean)
            XL.Style.Font.Bold = value
        End Set
    End Property

    ' Fits the width of the range's columns to what they hold.
    Public Sub AutoFit() Implements IRange.AutoFit
        XLColumns.AdjustToContents()
    End Sub

    ' Column names in the first row, then one row a record. AllText writes every value as text;
    ' otherwise values keep their types and text that reads as a number is entered as one.
    Public Sub CopyFromDataTable(table As DataTable, flags As Data.SetDataFlags) Implements IRange.CopyFromDataTable
        For c = 0 To table.Columns.Count - 1
            ws.Cell(r1 + 1, c1 + c + 1).Value = table.Columns(c).ColumnName
        Next
        Dim number As Double
        For r = 0 To table.Rows.Count - 1
            For c = 0 To table.Columns.Count - 1
                Dim v = table.Rows(r)(c)
                Dim cell = ws.Cell(r1 + r + 2, c1 + c + 1)
                If v Is DBNull.Value Then
                    cell.Value = Blank.Value
                ElseIf (flags And Data.SetDataFlags.AllText) <> 0 Then
                    cell.Value = Convert.ToString(v, CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is String AndAlso Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                    cell.Value = number
                Else
                    cell.Value = XLCellValue.FromObject(v, CultureInfo.InvariantCulture)
                End If
            Next
        Next
    End Sub
End Class

Namespace Data
    <Flags>
    Public Enum SetDataFlags
        None = 0
        AllText = 1
    End Enum

    <Flags>
    Public Enum GetDataFlags
        None = 0
        FormattedText = 1
        AllText = 2
    End Enum
End Namespace
