' A multiple-choice lookup dialog. The caller sets Caption, DataSource, Display and Valor before
' showing the form, and Load binds them to the checked list. Accept copies the Valor column of
' each checked row into Valores and sets Seleccion to a label. The form then disposes itself, and
' the caller reads Seleccion and Valores from the same object.
Namespace Forms
Public Class ayudaMultiple
    Inherits System.Windows.Forms.Form

    Private mDisplay As String
    Private mValor As String
    Private mCaption As String
    Private mDataSource As System.Data.DataTable
    ''' <summary>
    ''' Stays empty if the dialog is left through Regresar, because only Accept assigns it.
    ''' </summary>
    Private mSeleccion As String = String.Empty
    ''' <summary>
    ''' Filled only when some, but not all, items are checked. Otherwise it is left as Nothing.
    ''' </summary>
    Private mValores As String()

#Region "Funciones y procedimientos iniciales"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region
#Region "Propiedades"

    Public Property Caption() As String
        Get
            Return mCaption
        End Get
        Set(ByVal Value As String)
            mCaption = Value
            ' The caption is also pushed into the window title at once.
            Me.Text = mCaption
        End Set
    End Property

    Public Property DataSource() As System.Data.DataTable
        Get
            Return mDataSource
        End Get
        Set(ByVal Value As System.Data.DataTable)
            mDataSource = Value
        End Set
    End Property

    Public Property Display() As String
        Get
            Return mDisplay
        End Get
        Set(ByVal Value As String)
            mDisplay = Value
        End Set
    End Property

    Public Property Valor() As String
        Get
            Return mValor
        End Get
        Set(ByVal Value As String)
            mValor = Value
        End Set
    End Property

    Public ReadOnly Property Valores() As Array
        Get
            Return mValores
        End Get
    End Property

    Public ReadOnly Property Seleccion() As String
        Get
            Return mSeleccion
        End Get
    End Property

#End Region
#Region "Funciones y procedimientos privados"

    Private Sub ayudaMultiple_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Binding happens only here, so later changes to DataSource, Display or Valor are not
            ' reapplied to the list.
            clbLista.DataSource = mDataSource
            clbLista.DisplayMember = mDisplay
            clbLista.ValueMember = mValor
        Catch ex As Exception
            MessageBox.Show("Error al abrir la forma: " & ex.Message)
        End Try
    End Sub

    Private Sub ayudaMultiple_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    Private Sub ayudaMultiple_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Marcar todo (btnSeleccionar) ticks every item and Desmarcar todo (btnCancelar) unticks them.
    ''' </summary>
    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click, btnCancelar.Click
        For i As Integer = 0 To clbLista.Items.Count - 1
            clbLista.SetItemChecked(i, sender Is btnSeleccionar)
        Next
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim item As Integer = 0
        Dim indice As Object
        Try
            mValores = Nothing
            Dim indicesSeleccionados As System.Windows.Forms.CheckedListBox.CheckedIndexCollection = clbLista.CheckedIndices

            ' For example, with 5 items and rows 1 and 3 checked, the count is 2, which is below 5
            ' and not zero. Valores then gets the trimmed Valor of rows 1 and 3, and Seleccion
            ' becomes "Selección Múltiple". Checking 0 or all 5 gives "Todas".
            If indicesSeleccionados.Count < Me.clbLista.Items.Count And indicesSeleccionados.Count <> 0 Then
                ReDim Me.mValores(indicesSeleccionados.Count)

                If indicesSeleccionados.Count < mDataSource.Rows.Count Then
                    For Each indice In indicesSeleccionados
                        ' A checked list index is used directly as a row index, which relies on
                        ' the list showing the rows in table order.
                        mValores(item) = mDataSource.Rows(CInt(indice)).Item(mValor).ToString().Trim()
                        item += 1
                    Next
                    mSeleccion = "Selección Múltiple"
                Else
                    mSeleccion = "Todas"
                End If
            Else
                mSeleccion = "Todas"
            End If

            ' DialogResult is never set, so callers tell the outcome by reading Seleccion.
            Me.Dispose(True)
        Catch ex As Exception
            MessageBox.Show("Error al devolver valores seleccionados: " & ex.Message)
        End Try

    End Sub

    Private Sub btnRegresar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegresar.Click
        ' Leaves Seleccion and Valores as they were before this dialog was dismissed.
        Me.Dispose(True)
    End Sub

#End Region

End Class
End Namespace
