' Shows a small button panel for working with stored questions, and can enlarge itself to list
' them in a read-only grid. Load shrinks the form and tests the database connection, and the first
' Activated closes the form if the caller did not set the three user fields. ConsultarTodas and
' ConsultarSinFiltro build a query, pass it to LlenarGrid and enlarge the form to show the grid
' panel. tipoConsulta records which of the two ran last, so a double-click can reload the same
' list after the detail dialog closes.
Namespace Forms
Public Class Preguntas

    'Declaracion de variables
    Private conexion As New SqlClient.SqlConnection
    Private dsConsultas As DataSet
    ''' <summary>
    ''' The caller must set these before the form is first activated. They are handed on to every
    ''' Preguntar dialog, and userLevel and userInitials also decide the filter in ConsultarTodas.
    ''' </summary>
    Public userInitials, userName, userLevel As String
    ''' <summary>
    ''' 0 means the grid came from ConsultarTodas and 1 means ConsultarSinFiltro;
    ''' grdConsultas_DoubleClick reads it to refresh the right list.
    ''' </summary>
    Private tipoConsulta As Integer = 0
    ''' <summary>
    ''' Makes the user-field checks in Preguntas_Activated run only on the first activation.
    ''' </summary>
    Private primeraVez As Boolean = True


    'Se crean los eventos necesarios para llenar el datagrid
    Private Sub LlenarGrid(ByVal sql As String, ByVal encabezados() As String) 'Eventos para llenar el grid
        Dim estilo As New DataGridTableStyle
        Dim dap As New SqlClient.SqlDataAdapter(sql, [GLOBAL].CONFIG.CONN_STRING_PASS)
        Try
            'Llena el dataset con la consulta hecha previamente
            Me.dsConsultas = New DataSet
            ' AddWithKey also loads primary key information into the table schema.
            dap.MissingSchemaAction = MissingSchemaAction.AddWithKey
            dap.Fill(dsConsultas)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        Dim numColumnas As Integer = encabezados.Length
        Dim columnas(numColumnas) As DataGridTextBoxColumn
        Dim i As Integer
        Dim columna As DataColumn
        estilo.MappingName = dsConsultas.Tables(0).TableName
        estilo.ReadOnly = True
        grdConsultas.DataSource = Me.dsConsultas.Tables(0)
        For i = LBound(encabezados) To UBound(encabezados)
            columnas(i) = New DataGridTextBoxColumn
            columnas(i).HeaderText = encabezados(i)
            columna = dsConsultas.Tables(0).Columns(i)
            columnas(i).MappingName = columna.ColumnName
            Try
                ' Splits the grid width, less 56 pixels, evenly among the columns; a 556-pixel
                ' grid with 5 headers gives 100 pixels each. The empty Catch lets the column be
                ' added even if the width cannot be set.
                columnas(i).Width = (grdConsultas.Width - 56) / numColumnas
            Catch
            End Try
            estilo.GridColumnStyles.Add(columnas(i))
        Next
        Try
            ' The old style is cleared first because the collection rejects a second style with
            ' the same mapping name.
            Me.grdConsultas.TableStyles.Clear()
            Me.grdConsultas.TableStyles.Add(estilo)
            Me.grdConsultas.CaptionVisible = False
        Catch ex As Exception
            MsgBox(ex)
        End Try
    End Sub
    'Este se toma de preferencias para validar la conexión
    Private Sub ProbarConexion()
        Dim cn As New System.Data.SqlClient.SqlConnection
        cn.ConnectionString = [GLOBAL].CONFIG.CONN_STRING_PASS
        Call cn.Open()
    End Sub
    'En este evento se define el tamaño del panel "Consultas"
    Private Sub OcultarConsultas()
        Me.Width = 256 'Tamaño del formulario 
        Me.Height = 196 'Tamaño del formulario
        Me.grpConsultas.Visible = False 'Oculto
    End Sub

    Private Sub Preguntas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.OcultarConsultas()
        Try
            Me.ProbarConexion()
        Catch ex As Exception
            MessageBox.Show("No se pudo establecer la conexión con la base de datos.")
            ' Disposing here closes the form when the database cannot be reached, and Exit Sub
            ' skips Show.
            Me.Dispose()
            Exit Sub
        End Try
        Me.Show()
    End Sub

    Private Sub btnContestar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContestar.Click
        Me.tipoConsulta = 0
        Me.ConsultarTodas()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Me.OcultarConsultas()
        Me.btnTodas.Focus()
    End Sub
    Private Sub Preguntas_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        conexion.Close()
    End Sub

    ''' <summary>
    ''' Also handles btnCancelar. Opens the selected row in Preguntar with answer editing allowed,
    ''' then reloads the list so changes appear.
    ''' </summary>
    Private Sub grdConsultas_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdConsultas.DoubleClick, btnCancelar.Click
        'Si la consulta si devuelve mas de 0 filas entonces....
        If Me.dsConsultas.Tables.Count <> 0 AndAlso Me.dsConsultas.Tables(0).Rows.Count <> 0 AndAlso Me.dsConsultas.Tables(0).Rows.Count >= Me.grdConsultas.CurrentRowIndex Then
            With New Forms.Preguntar
                .Fila = Me.dsConsultas.Tables(0).Rows(Me.grdConsultas.CurrentRowIndex)
                .Columnas = Me.dsConsultas.Tables(0).Columns
                .Editar = False
                .AllowAnswerEdit = True
                .userInitials = userInitials
                .userName = userName
                .userLevel = userLevel
                .ShowDialog()
            End With
            If Me.tipoConsulta = 0 Then
                ConsultarTodas()
            Else
                ConsultarSinFiltro()
            End If
        Else 'De lo contrario...
            MsgBox("No hay filas para analizar.") ' Mensaje de error
        End If
    End Sub
    ''' <summary>
    ''' Opens Preguntar with Editar set and no row given, after hiding any open list.
    ''' </summary>
    Private Sub btnTodas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTodas.Click
        Dim pregunta As New Forms.Preguntar
        Me.OcultarConsultas()
        pregunta.Editar = True
        pregunta.userInitials = userInitials
        pregunta.userName = userName
        pregunta.userLevel = userLevel
        pregunta.ShowDialog()
    End Sub
    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Me.tipoConsulta = 1
        Me.ConsultarSinFiltro()
    End Sub
    Private Sub Botones_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.GotFocus, btnContestar.GotFocus
        Me.OcultarConsultas()
    End Sub
    ''' <summary>
    ''' Escape on the main buttons closes the whole form, while Escape inside the list only
    ''' collapses it.
    ''' </summary>
    Private Sub Botones_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnEditar.KeyDown, btnContestar.KeyDown, btnTodas.KeyDown, btnAgregaryResponder.KeyDown, btnSearch.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close() 'Cerrar
            Me.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Returns focus to btnTodas after collapsing, so further keys go to the main buttons.
    ''' </summary>
    Private Sub Consultas_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grpConsultas.KeyDown, grdConsultas.KeyDown, btnAceptar.KeyDown, btnCancelar.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.OcultarConsultas()
            Me.btnTodas.Focus()
        End If
    End Sub

    Private Sub btnAgregaryResponder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregaryResponder.Click
        Me.Dispose()
    End Sub
    Private Sub ConsultarTodas()
        Dim sql As String
        sql = "SELECT Preguntas.IdPreg, Preguntas.Titulo, Preguntas.Mensaje, " & _
        "Preguntas.Fecha, Clientes.Nombre As Nombre FROM Preguntas INNER JOIN Clientes ON Preguntas.Cve_Cte = Clientes.Cve_Cte "
        ' Users at level Service_Engineer see every question; others see only rows with their own
        ' initials. Single quotes are doubled, so O'B becomes O''B inside the SQL literal.
        If Me.userLevel <> "Service_Engineer" Then
            sql = sql & "WHERE Preguntas.Iniciales = '" & Replace(userInitials, "'", "''") & "' "
        End If
        ' Sorts by date and time together.
        sql = sql & "ORDER BY Preguntas.Fecha + Preguntas.Hora"
        Me.LlenarGrid(sql, New String() {"ID", "Título", "Pregunta", "Fecha", "Cliente"})
        Me.Width = 590
        Me.Height = 428
        Me.grpConsultas.Text = "Lista todas las Preguntas"
        Me.grpConsultas.Visible = True
        Me.grpConsultas.Focus()
    End Sub
    Private Sub ConsultarSinFiltro()
        ' Lists every question with no user filter and no client join, so only four headers are
        ' given for the four columns.
        Me.LlenarGrid("SELECT IdPreg, Titulo, Mensaje, Fecha FROM preguntas ORDER BY Fecha + Hora", New String() {"ID", "Título", "Pregunta", "Fecha"})
        Me.Width = 590
        Me.Height = 428
        Me.grpConsultas.Text = "События"
        Me.grpConsultas.Visible = True
        Me.grpConsultas.Focus()
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        With New Forms.frmFAQSubjects
            Me.OcultarConsultas()
            Call .ShowDialog()
        End With

    End Sub

    ''' <summary>
    ''' Activated fires each time the form regains focus, so primeraVez limits these checks to the
    ''' first time, after the caller has had a chance to set the fields.
    ''' </summary>
    Private Sub Preguntas_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Me.primeraVez Then
            Me.primeraVez = False
            If userInitials Is Nothing Then 'Siempre debe ir con medidas de prevención.
                MessageBox.Show("Necesito las iniciales del usuario (userInitials) para poder buscar", "Configurando...")
                Me.Dispose()
                Exit Sub
            End If
            If userName Is Nothing Then 'Siempre debe ir con medidas de prevención.
                MessageBox.Show("Necesito el nombre del usuario (userName) para poder buscar", "Configurando...")
                Me.Dispose()
                Exit Sub
            End If
            If userLevel Is Nothing Then 'Siempre debe ir con medidas de prevención.
                MessageBox.Show("Necesito el nivel del usuario (userLevel) para poder buscar", "Configurando...")
                Me.Dispose()
                Exit Sub
            End If
        End If
    End Sub
End Class
End Namespace
