' Shows a DataTable in a ListView as columns and rows, and rebuilds the list whenever DataSource
' is assigned. The setter stores the table and calls AddControl, which clears the list and then
' runs AddColumns before AddRows. That order matters because AddRows widens the columns that
' AddColumns created, matching them by index. GetColumnWidth supplies the widths for both the
' headers and the cells. Each step catches its own errors and reports them in a message box
' instead of throwing.
Imports System.Windows.Forms

Namespace Controls
Public Class CTRL_LISTVIEW_DETAILS
    Private _DataSource As DataTable
    Public Property DataSource() As DataTable

        Get
            Return _DataSource
        End Get
        Set(ByVal value As DataTable)
            _DataSource = value
            ' Assigning Nothing stores it but leaves the current contents on screen, because
            ' AddControl skips a null table.
            AddControl()
        End Set
    End Property
    Public ReadOnly Property FocusedItem As ListViewItem
        Get
            Return ListView1.FocusedItem
        End Get
    End Property
    Public Sub AddControl()
        Try
            If Not _DataSource Is Nothing Then
                ' The columns and rows of an earlier table go first, so only this one is shown.
                ListView1.Clear()
                AddColumns()
                AddRows()
            End If
        Catch ex As Exception
            MessageBox.Show("Error en el procedimiento " & ex.TargetSite.Name & " " & ex.Message, "Error GRID", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub AddColumns()
        Try
            For Each col As DataColumn In _DataSource.Columns
                ListView1.Columns.Add(col.ColumnName.Trim.ToUpper, GetColumnWidth(col.ColumnName.Trim.ToUpper), HorizontalAlignment.Left)
            Next
        Catch ex As Exception
            MessageBox.Show("Error en el procedimiento " & ex.TargetSite.Name & " " & ex.Message, "Error GRID", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
    ''' <summary>
    ''' Measures the text in the list's font with typographic formatting, wrapping at 500 pixels,
    ''' then adds 20 pixels of padding and rounds the fractional width to an Integer. If measuring
    ''' fails, it reports the error and returns 0.
    ''' </summary>
    Private Function GetColumnWidth(text As String) As Integer
        Dim retVal As Integer = 0
        Dim g As System.Drawing.Graphics
        Try
            g = System.Drawing.Graphics.FromHwnd(ListView1.Handle)
            Dim sf As System.Drawing.StringFormat = New System.Drawing.StringFormat(StringFormat.GenericTypographic)
            retVal = g.MeasureString(text, ListView1.Font, 500, sf).Width + 20
            g.Dispose()
            Return retVal
        Catch ex As Exception
            MessageBox.Show("Error en el procedimiento " & ex.TargetSite.Name & " " & ex.Message, "Error GRID", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    Private Sub AddRows()
        Dim col As Integer
        Dim lvt As ListViewItem = Nothing
        Try
            For Each row As DataRow In _DataSource.Rows
                col = 0
                If _DataSource.Columns.Count > 0 Then
                    For Each column As DataColumn In _DataSource.Columns
                        If col = 0 Then
                            ' The first column's value becomes the item text and later columns
                            ' become subitems, so subitem order follows the table's column order.
                            lvt = New ListViewItem(row.Item(column.ColumnName).ToString.Trim())
                        Else
                            lvt.SubItems.Add(row.Item(column.ColumnName).ToString.Trim())
                        End If
                        Dim stringsize As Double = GetColumnWidth(row.Item(column.ColumnName).ToString.Trim())
                        ' Columns only grow: a header measured at 60 with a cell measuring 90 ends
                        ' at 90, and a later cell measuring 45 leaves it at 90.
                        If col < ListView1.Columns.Count Then
                            If ListView1.Columns(col).Width < stringsize Then
                                ListView1.Columns(col).Width = stringsize
                            End If
                        End If
                        col += 1
                    Next
                End If
                ListView1.Items.Add(lvt)
            Next
        Catch ex As Exception
            MessageBox.Show("Error en el procedimiento " & ex.TargetSite.Name & " " & ex.Message, "Error GRID", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
End Class
End Namespace
