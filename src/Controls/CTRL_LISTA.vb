' A user control that loads a list of rows for the current user with a stored-procedure call,
' shows them in a grid and lets the user pick one row. At load, ListType decides whether the call
' ends with flag 0 or 1. Moving the current cell keeps a whole row highlighted and stores its
' DataRow in the grid's RowSelected. Enter, double-click or the select button then copy that row's
' ID into SelectedValue, raise SelectedClicked and dispose the control; the return button only
' raises RegresarClick.
Imports System.Data
Imports System.Data.OleDb

Namespace Controls
Public Class CTRL_LISTA
    Inherits System.Windows.Forms.UserControl


    Public Event RegresarClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SelectedClicked(ByVal sender As Object, ByVal e As EventArgs)

    Dim _CURRENT_USER As Classes.CLS_USUARIO
    ''' <summary>
    ''' Holds the chosen row's ID column and stays 0 until a row is picked.
    ''' </summary>
    Dim _selectedValue As Integer = 0
    ''' <summary>
    ''' Zero loads with flag 0 and any other value with flag 1; it must be set before Load runs to
    ''' take effect.
    ''' </summary>
    Public ListType As Integer = 0

    Sub New(ByVal Usuario As Classes.CLS_USUARIO)
        MyBase.New()
        InitializeComponent()
        _CURRENT_USER = Usuario
    End Sub

    Sub New(ByVal Usuario As Classes.CLS_USUARIO, ByVal tipoLista As Integer)
        MyBase.New()
        InitializeComponent()
        _CURRENT_USER = Usuario

        Me.ListType = tipoLista
    End Sub

    Dim _db As DataTable

    Public ReadOnly Property SelectedValue() As Integer
        Get
            Return _selectedValue
        End Get
    End Property

    Private Sub CTRL_LISTA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            If Me.ListType = 0 Then
                _db = GetListData(_CURRENT_USER.ID)
            Else
                _db = GetListData1(_CURRENT_USER.ID)
            End If

            ' If the query failed, _db is Nothing and the grid shows no rows, since the load
            ' function has already shown its own message.
            GridPagos.DataSource = _db
        Catch ex As Exception
            MessageBox.Show("Error al cargar informacion:" & ex.Message)
        End Try
    End Sub

    Private Sub btnnew256_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnnew256.Click
        Seleccionalo()
    End Sub

    Private Sub btnrec55_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnrec55.Click
        RaiseEvent RegresarClick(sender, New EventArgs)
    End Sub

    Private Function GetListData(ByVal User As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = DataAccess.SqlHelper.ExecuteDatatable("seg_SelectListaBenefic " & User.ToString & " , 0", [GLOBAL].CONFIG.CONN_STRING_PASS)

        Catch ex As Exception
            MessageBox.Show("ERROR AL CARGAR DATOS DE LISTA: " & ex.Message)
        End Try
        Return dt
    End Function

    Private Function GetListData1(ByVal User As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = DataAccess.SqlHelper.ExecuteDatatable("seg_SelectListaBenefic " & User.ToString & " , 1", [GLOBAL].CONFIG.CONN_STRING_PASS)

        Catch ex As Exception
            MessageBox.Show("ERROR AL CARGAR DATOS DE LISTA: " & ex.Message)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Forces the current cell into column 0 and selects the whole row, so that the selection
    ''' handlers can read RowSelected; for example, clicking row 3, column 2 moves the cell to (3,
    ''' 0) and stores dt.Rows(3).
    ''' </summary>
    Private Sub GridPagos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPagos.CurrentCellChanged
        Dim _cell As New DataGridCell
        _cell.RowNumber = GridPagos.CurrentRowIndex
        _cell.ColumnNumber = 0
        GridPagos.CurrentCell = _cell
        GridPagos.Select(_cell.RowNumber)
        Dim dt As DataTable
        dt = CType(GridPagos.DataSource, DataTable)
        GridPagos.RowSelected = dt.Rows(GridPagos.CurrentRowIndex)
        GridPagos.Focus()
    End Sub

    Private Sub GridPagos_GridEnterPressed_(ByVal sender As Object, ByVal e As EventArgs) Handles GridPagos.GridEnterPressed_
        Dim dr As DataRow = GridPagos.RowSelected
        ' Nothing when no row is current (an empty list): Enter then chooses nothing.
        If dr Is Nothing Then Exit Sub
        ' Assumes the ID column holds a value that CInt can convert.
        _selectedValue = CInt(dr("ID"))
        RaiseEvent SelectedClicked(Me, New EventArgs)
        MyBase.Dispose()
    End Sub

    Private Sub GridPagos_Navigate(ByVal sender As Object, ByVal e As System.Windows.Forms.NavigateEventArgs) Handles GridPagos.Navigate

    End Sub

    Private Sub GridPagos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPagos.DoubleClick
        Seleccionalo()
    End Sub
    ''' <summary>
    ''' Shared by the select button and double-click.
    ''' </summary>
    Private Sub Seleccionalo()

        Dim dr As DataRow = GridPagos.RowSelected
        If Not dr Is Nothing Then
            _selectedValue = CInt(dr("ID"))
            RaiseEvent SelectedClicked(Me, New EventArgs)
            ' The event is raised before disposal, so handlers can still read SelectedValue.
            MyBase.Dispose()
        Else
            MessageBox.Show("Posicionarse en el renglon a seleccionar con la barra !flechas y presionar enter, o hacer doble click.", _
                "Debe tener un renglon seleccionado!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
End Namespace
