' Stand-in for DevExpress.Spreadsheet (the workbook CLS_Excel.GetDataOfExcel reads), handing on to
' ClosedXML: it loads .xlsx documents (.xls ones through NPOI, Xls.vb) and gives the sheets,
' their last used row and column, and each cell's value. Indexes are zero-based as in DevExpress.
Imports ClosedXML.Excel

Namespace Spreadsheet

    Public Enum DocumentFormat
        Undefined
        Xlsx
        Xls
    End Enum

    Public Class Workbook
        Implements IDisposable
        Private _book As XLWorkbook

        Public ReadOnly Property Worksheets As New WorksheetCollection

        Public Sub LoadDocument(stream As IO.Stream, format As DocumentFormat)
            If format = DocumentFormat.Undefined Then Throw New NotSupportedException("The document's format must be given: Xlsx or Xls.")
            Dispose()
            _book = If(format = DocumentFormat.Xls, Xls.Load(stream), New XLWorkbook(stream))
            Worksheets.Clear()
            For Each ws In _book.Worksheets
                Worksheets.Add(New Worksheet(ws))
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _book IsNot Nothing Then _book.Dispose()
            _book = Nothing
        End Sub
    End Class

    Public Class WorksheetCollection
        Inherits System.Collections.ObjectModel.Collection(Of Worksheet)
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Sheet.Name
            End Get
        End Property

        Public ReadOnly Property Rows As New RowCollection(Me)
        Public ReadOnly Property Columns As New ColumnCollection(Me)
    End Class

    Public Class RowCollection
        Private ReadOnly _ws As Worksheet

        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        ''' <summary>The zero-based index of the last row holding a value, -1 for an empty sheet.</summary>
        Public ReadOnly Property LastUsedIndex As Integer
            Get
                Dim row = _ws.Sheet.LastRowUsed()
                Return If(row Is Nothing, -1, row.RowNumber() - 1)
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly _ws As Worksheet

        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        ''' <summary>The zero-based index of the last column holding a value, -1 for an empty sheet.</summary>
        Public ReadOnly Property LastUsedIndex As Integer
            Get
                Dim col = _ws.Sheet.LastColumnUsed()
                Return If(col Is Nothing, -1, col.ColumnNumber() - 1)
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column(_ws, index)
            End Get
        End Property
    End Class

    Public Class Column
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _index As Integer

        Friend Sub New(ws As Worksheet, index As Integer)
            _ws = ws
            _index = index
        End Sub

        ''' <summary>The cell of this column in the given zero-based row.</summary>
        Default Public ReadOnly Property Item(rowIndex As Integer) As Cell
            Get
                Return New Cell(_ws.Sheet.Cell(rowIndex + 1, _index + 1))
            End Get
        End Property
    End Class

    Public Class Cell
        Private ReadOnly _cell As IXLCell

        Friend Sub New(cell As IXLCell)
            _cell = cell
        End Sub

        Public ReadOnly Property Value As CellValue
            Get
                Return New CellValue(_cell.Value)
            End Get
        End Property
    End Class

    ''' <summary>A cell's value: text, number, date, boolean or empty.</summary>
    Public Class CellValue
        Private ReadOnly _value As XLCellValue

        Friend Sub New(value As XLCellValue)
            _value = value
        End Sub

        ''' <summary>The text of a text cell; Nothing for any other kind of value.</summary>
        Public ReadOnly Property TextValue As String
            Get
                Return If(_value.IsText, _value.GetText(), Nothing)
            End Get
        End Property

        Public ReadOnly Property IsDateTime As Boolean
            Get
                Return _value.IsDateTime
            End Get
        End Property

        Public ReadOnly Property DateTimeValue As Date
            Get
                Return If(_value.IsDateTime, _value.GetDateTime(), Date.MinValue)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return If(_value.IsBlank, String.Empty, _value.ToString(Globalization.CultureInfo.CurrentCulture))
        End Function
    End Class

End Namespace
