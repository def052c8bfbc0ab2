' Stand-in for the DevExpress grid export and layout calls that CLS_Excel.ExportToExcel makes
' (GridView.ExportToCsv/ExportToXlsx/ExportToXls with their options, OptionsPrint, BorderStyle,
' SaveLayoutToStream/RestoreLayoutFromStream). The .xlsx file is written through ClosedXML, the
' .xls file from the same ClosedXML workbook through NPOI (Xls.vb), the .csv file directly.
Imports System.Xml.Linq
Imports ClosedXML.Excel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting

Namespace Export
    Public Enum ExportType
        [Default]
        DataAware
        WYSIWYG
    End Enum
End Namespace

Namespace XtraPrinting
    Public Enum TextExportMode
        Value
        Text
    End Enum

    Public Enum XlsxExportMode
        SingleFile
        SingleFilePageByPage
        DifferentFiles
    End Enum

    Public Class XlsxExportOptionsEx
        Public Sub New()
        End Sub

        Public Sub New(textExportMode As TextExportMode)
            Me.TextExportMode = textExportMode
        End Sub

        ''' <summary>Text writes each value as the grid shows it; Value writes the value itself.</summary>
        Public Property TextExportMode As TextExportMode
        Public Property ExportType As Export.ExportType
        Public Property ExportMode As XlsxExportMode
        Public Property SuppressMaxRowsWarning As Boolean
    End Class

    Public Class XlsExportOptionsEx
        Public Property TextExportMode As TextExportMode
        Public Property ExportType As Export.ExportType
    End Class
End Namespace

Namespace Utils
    ''' <summary>Which parts of a layout are saved; the stand-in's layout is always whole.</summary>
    Public Class OptionsLayoutBase
        Public Shared ReadOnly Property FullLayout As New OptionsLayoutBase
    End Class
End Namespace

Namespace XtraEditors.Controls
    Public Enum BorderStyles
        [Default]
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
        NoBorder
    End Enum
End Namespace

Namespace XtraGrid.Views.Grid

    Public Class GridOptionsPrint
        ''' <summary>Writes the column summaries under the rows of an export.</summary>
        Public Property PrintFooter As Boolean = True
        Public Property UsePrintStyles As Boolean = True
        Public Property AutoWidth As Boolean = True
        Public Property ExpandAllDetails As Boolean
        Public Property ExpandAllGroups As Boolean = True
        Public Property PrintDetails As Boolean
    End Class

    Partial Public Class GridView
        Private _borderStyle As BorderStyles

        Public ReadOnly Property OptionsPrint As New GridOptionsPrint

        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                If GridControl IsNot Nothing Then GridControl.Table.BorderStyle = If(value = BorderStyles.NoBorder, Windows.Forms.BorderStyle.None,
                    If(value = BorderStyles.Style3D, Windows.Forms.BorderStyle.Fixed3D, Windows.Forms.BorderStyle.FixedSingle))
            End Set
        End Property

        ''' <summary>The rows of the DataSource, each as one value a column.</summary>
        Private Function ExportRows() As List(Of Object())
            ' Rows come straight from the DataSource in its own order, so the grid's filter,
            ' sorting and grouping play no part here, unlike DevExpress, which exports the rows as
            ' the view shows them.
            Dim rows As New List(Of Object())
            Dim source = GridControl?.DataSource
            Dim list = TryCast(If(source Is Nothing, Nothing, ListBindingHelper.GetList(source)), IList)
            If list Is Nothing Then Return rows
            Dim props = ListBindingHelper.GetListItemProperties(source)
            Dim getters = Columns.Select(Function(c) props.Find(c.FieldName, True)).ToList()
            For Each item In list
                rows.Add(getters.Select(Function(p) If(p Is Nothing, Nothing, p.GetValue(item))).ToArray())
            Next
            Return rows
        End Function

        ''' <summary>A value as the column shows it, with the column's display format.</summary>
        Private Function DisplayText(col As Columns.GridColumn, value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            Dim fmt = col.DisplayFormat.FormatString
            If col.DisplayFormat.FormatType = Utils.FormatType.None OrElse fmt = "" Then Return Convert.ToString(value)
            Return If(fmt.Contains("{0"), String.Format(fmt, value), String.Format("{0:" & fmt & "}", value))
        End Function

        Public Sub ExportToCsv(filePath As String)
            Dim quote = Function(s As String) If(s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
            Dim lines As New List(Of String) From {String.Join(",", Columns.Select(Function(c) quote(c.Caption)))}
            For Each row In ExportRows()
                lines.Add(String.Join(",", Columns.Select(Function(c, i) quote(DisplayText(c, row(i))))))
            Next
            IO.File.WriteAllLines(filePath, lines, Text.Encoding.UTF8)
        End Sub

        Public Sub ExportToXlsx(filePath As String, options As XlsxExportOptionsEx)
            ' Only TextExportMode is read, so ExportType, ExportMode and SuppressMaxRowsWarning
            ' are ignored in this stub, where DevExpress uses them to choose how the export is
            ' made and split.
            Export(filePath, options IsNot Nothing AndAlso options.TextExportMode = TextExportMode.Text, False)
        End Sub

        ''' <summary>Writes the header, rows and footer as one sheet, as .xlsx or (asXls) .xls; asText writes each value as the grid shows it.</summary>
        Private Sub Export(filePath As String, asText As Boolean, asXls As Boolean)
            Using book As New XLWorkbook()
                Dim ws = book.Worksheets.Add("Sheet")
                For i = 0 To Columns.Count - 1
                    ws.Cell(1, i + 1).Value = Columns(i).Caption
                    ws.Cell(1, i + 1).Style.Font.Bold = True
                    ws.Column(i + 1).Width = Columns(i).Width / 7.0
                Next
                Dim r = 2
                For Each row In ExportRows()
                    For i = 0 To Columns.Count - 1
                        If asText Then
                            ws.Cell(r, i + 1).Value = DisplayText(Columns(i), row(i))
                        Else
                            ws.Cell(r, i + 1).Value = If(row(i) Is Nothing OrElse TypeOf row(i) Is DBNull, Blank.Value, XLCellValue.FromObject(row(i)))
                        End If
                    Next
                    r += 1
                Next
                If OptionsPrint.PrintFooter Then
                    For i = 0 To Columns.Count - 1
                        If Columns(i).Summary.Count > 0 Then ws.Cell(r, i + 1).Value = String.Join("  ", Columns(i).Summary.Select(Function(s) s.GetDisplayText()))
                    Next
                End If
                If asXls Then Xls.Save(book, filePath) Else book.SaveAs(filePath)
            End Using
        End Sub

        Public Sub ExportToXls(filePath As String, options As XlsExportOptionsEx)
            Export(filePath, options IsNot Nothing AndAlso options.TextExportMode = TextExportMode.Text, True)
        End Sub

        ''' <summary>Saves the columns (field, caption, width) and the column auto-width option as XML.</summary>
        Public Sub SaveLayoutToStream(stream As IO.Stream, options As Utils.OptionsLayoutBase)
            ' The options argument is ignored and the XML has this stub's own shape, unlike
            ' DevExpress, which honours the options and writes its own layout format, so layouts
            ' saved by the one are not read by the other.
            Dim layout As New XElement("GridView", New XAttribute("ColumnAutoWidth", OptionsView.ColumnAutoWidth),
                Columns.Select(Function(c) New XElement("Column", New XAttribute("FieldName", c.FieldName), New XAttribute("Caption", c.Caption), New XAttribute("Width", c.Width))))
            layout.Save(stream)
        End Sub

        Public Sub SaveLayoutToStream(stream As IO.Stream)
            SaveLayoutToStream(stream, Utils.OptionsLayoutBase.FullLayout)
        End Sub

        Public Sub RestoreLayoutFromStream(stream As IO.Stream)
            Dim layout = XElement.Load(stream)
            OptionsView.ColumnAutoWidth = CBool(layout.Attribute("ColumnAutoWidth"))
            For Each saved In layout.Elements("Column")
                Dim col = Columns(CStr(saved.Attribute("FieldName")))
                If col Is Nothing Then Continue For
                col.Caption = CStr(saved.Attribute("Caption"))
                col.Width = CInt(saved.Attribute("Width"))
            Next
        End Sub
    End Class

End Namespace
