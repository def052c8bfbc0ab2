' Shows in a DevExpress grid the rows of vw_contabilidad_br that match an account key, a reference
' and a cut-off date, and labels them with a deposited amount. The caller sets CveCtaContable,
' Referencia, FhaCorte and Saldo before the form loads, because CtrlLoad reads them both to build
' the query and to fill the header labels. Once the table is bound, GrdColumnFormat styles the
' grid columns from the table's schema. If lEsconderVentanaVacia is set and nothing matches, the
' form closes itself during load.
Imports LORVAVEX.EVRERA.DataAccess

Namespace Forms
Public Class frmPagosAfactura

    Private _CveCtaContable As String
    Private _Referencia As String
    ''' <summary>
    ''' Kept as text and passed through Convert.ToDecimal in CtrlLoad, so it must hold a number that
    ''' parses in the current culture. Otherwise the load ends in the catch after the grid has
    ''' already been bound.
    ''' </summary>
    Private _Saldo As String = String.Empty
    Private _FhaCorte As Date
    Private _lEsconderVentanaVacia As Boolean

    Public Sub New()
        MyBase.New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Public Sub New(ByVal Source As DataTable)
        MyBase.New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Public Property CveCtaContable() As String
        Get
            Return Me._CveCtaContable
        End Get
        Set(ByVal Value As String)
            Me._CveCtaContable = Value
        End Set
    End Property

    Public Property Referencia() As String
        Get
            Return Me._Referencia
        End Get
        Set(ByVal Value As String)
            Me._Referencia = Value
        End Set
    End Property

    Public Property Saldo() As String
        Get
            Return Me._Saldo
        End Get
        Set(ByVal Value As String)
            Me._Saldo = Value
        End Set
    End Property

    Public Property FhaCorte() As Date
        Get
            Return Me._FhaCorte
        End Get
        Set(ByVal Value As Date)
            Me._FhaCorte = Value
        End Set
    End Property

    Public Property lEsconderVentanaVacia() As Boolean
        Get
            Return Me._lEsconderVentanaVacia
        End Get
        Set(ByVal Value As Boolean)
            Me._lEsconderVentanaVacia = Value
        End Set
    End Property

    Private Sub CtrlLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Tabla As DataTable = Nothing
        Dim Query As String
        Try
            Query = String.Empty
            Query = "SELECT" + vbCrLf

            Query += "  vcb.Concepto" + vbCrLf
            Query += " , vcb.Poliza_Idcotizacion" + vbCrLf
            Query += " , vcb.Fecha" + vbCrLf
            Query += " , vcb.Clave_Referencia" + vbCrLf
            Query += " , vcb.Clave_contable" + vbCrLf

            Query += " FROM vw_contabilidad_br vcb" + vbCrLf

            Query += " WHERE" + vbCrLf

            ' Single quotes are doubled so each value stays inside its SQL literal, for example
            ' AB'C becomes AB''C.
            Query += "     vcb.Clave_contable = '" + Replace(Me.CveCtaContable, "'", "''") + "'" + vbCrLf + " AND vcb.Clave_referencia = '" + Replace(Me.Referencia, "'", "''") + "'" + vbCrLf
            ' Only year, month and day are written, so any time part of FhaCorte plays no part in
            ' the match.
            Query += " AND vcb.Fecha = '" + Format(Me.FhaCorte, "yyyy/MM/dd") + "'" + vbCrLf


            Query += " ; " + vbCrLf
            Tabla = SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG.SystemConnectionString)

            Me.grdListadoSABI.DataSource = Tabla

            ' Must run after DataSource is assigned, since GrdColumnFormat reads the table back
            ' from the grid rather than taking it as an argument.
            Call Me.GrdColumnFormat()

            Me.lblTitleSABI.Text = "Búsqueda con Referencia igual a: [" + Me.Referencia.Trim + "] y Fecha del Corte Igual a: [" + Me.FhaCorte.ToShortDateString
            ' Uses a thousands separator and two decimals, so a Saldo of "1234.5" shows as
            ' 1,234.50 in a culture that uses those separators.
            Me.lblResultsSABI.Text = "Con Importe por de " + String.Format("{0:#,0.00}", Convert.ToDecimal(Me.Saldo)) + " depositado a la fecha."


            ' An empty result closes the form only when the caller asked for it. Otherwise the
            ' empty grid is shown together with the labels.
            If Me.lEsconderVentanaVacia Then
                If Tabla.Rows.Count = 0 Then
                    Me.Close()
                    Me.Dispose()
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("Error en Método (CtrlLoad) -> " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each grid column by the name of a bound table column, so every column in the table
    ''' needs a matching column in grdView_listadoSABI.
    ''' </summary>
    Private Sub GrdColumnFormat()
        Dim Table As DataTable
        Try
            Table = Me.grdListadoSABI.DataSource
            If Table IsNot Nothing AndAlso Table.Columns.Count > 0 Then
                For Each column As DataColumn In Table.Columns
                    Me.grdView_listadoSABI.Columns(column.ColumnName).OptionsColumn.AllowFocus = False
                    If column.ColumnName = "Concepto" Then Me.grdView_listadoSABI.Columns(column.ColumnName).Width = 220


                    ' Only Double, Integer and Long columns get the sum footer and money format.
                    ' Columns of any other type, Decimal included, keep their default display.
                    If GetType(Double).Equals(column.DataType) OrElse
                       GetType(Integer).Equals(column.DataType) OrElse
                       GetType(Long).Equals(column.DataType) Then

                        'SUMMARY SECTION
                        Me.grdView_listadoSABI.Columns(column.ColumnName).Summary.Add(DevExpress.Data.SummaryItemType.Sum, column.ColumnName, "{0:#,0.00}")

                        'CURRENCY FORMAT SECTION
                        Me.grdView_listadoSABI.Columns(column.ColumnName).DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        ' The currency symbol and separators come from the current culture.
                        Me.grdView_listadoSABI.Columns(column.ColumnName).DisplayFormat.FormatString = "c2" '-> MONEY FORMAT WITH 2 DECIMAL POINTS ("c2")

                    End If

                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error en Método (GrdColumnFormat) -> " + ex.Message)
        End Try
    End Sub

    Private Sub ShortCuts(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close() : Me.Dispose()
    End Sub

    Private Sub cmdRegresa(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegresarSABI.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub cmdExcel(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExcelSABI.Click
        Me.Close()
        Me.Dispose()
    End Sub

End Class
End Namespace
