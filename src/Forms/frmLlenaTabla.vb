Namespace Forms
''' <summary>
''' A borderless wait window that runs Query once, fills Tabla and then closes itself. The caller
''' reads Tabla after the window has closed.
''' </summary>
Public Class frmLlenaTabla
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal Query As String, ByVal ConnString As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Variable de NO Ejecucion
        m_BnFirstTime = True
        m_Query = Query
        m_ConnString = ConnString

    End Sub

#End Region

#Region " Funcion Publica para los que quieran ocupar la clase "

    'Clase Tabla a regresar
    Private m_DataTable As System.Data.DataTable

    'Propiedad para el Usuario
    Public ReadOnly Property Tabla() As System.Data.DataTable
        Get
            ' Stays Nothing if the query returns no rows, the user declines, or the count fails.
            Return m_DataTable
        End Get
    End Property

#End Region

#Region " Variables Privadas del Sistema "

    'Variable de Ejecucion
    Private m_BnFirstTime As Boolean

    'Query
    Private m_Query As String
    Private m_ConnString As String

#End Region

#Region " Procedimientos Privados del Sistema "

    '##########################################################################################
    'PARA MOSTRAR EN FORMA SEGURA EN CUALQUIER SITUACION
    '##########################################################################################
    Private Sub frmLlenaTabla_Activated(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles MyBase.Activated

        Try

            ' Activated fires again whenever the window regains focus, for example after a message
            ' box, so the flag limits the load to one run.
            If m_BnFirstTime Then

                'Deshabilitamos
                m_BnFirstTime = False

                'Mostramos
                MyBase.Show()

                'Corremos el Proceso
                IntegraTabla()

                'Cerramos
                Close()

            End If

        Catch exc As Exception

            MessageBox.Show("Ocurrio un Error en el Procedimiento : " & exc.TargetSite.Name & " Descripcion : " & exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub IntegraTabla()

        Try

            'Ponemos cursor de Espera
            Cursor = Cursors.WaitCursor

            ' Brings this process to the front so the wait window and any prompt show on top. A
            ' failure here is ignored.
            Try : AppActivate(Process.GetCurrentProcess.Id) : Catch : End Try

            Dim l_cnConexion_1 As New SqlClient.SqlConnection(m_ConnString)
            ' The count wraps the query as written, less a closing ORDER BY (its parentheses balance),
            ' which SQL Server refuses in a derived table. For example, "select a from t order by a"
            ' becomes "SELECT COUNT(*) FROM (select a from t ) AS T".
            Dim l_Query As String = m_Query.Trim, l_Order As Integer = InStrRev(l_Query.ToUpper, "ORDER BY")
            If l_Order > 0 AndAlso Split(Mid(l_Query, l_Order), "(").Length = Split(Mid(l_Query, l_Order), ")").Length Then l_Query = l_Query.Substring(0, l_Order - 1)
            Dim l_cmCommand_1 As New SqlClient.SqlCommand("SELECT COUNT(*) FROM (" & l_Query & ") AS T", l_cnConexion_1)
            l_cnConexion_1.Open()

            'Activamos la Barra de Progreso
            ProgressBar1.Visible = True

            'Obtenemos el Numero de Datos a Traer
            ProgressBar1.Maximum = DirectCast(l_cmCommand_1.ExecuteScalar(), Integer)

            'Procedimiento de 2000 para Arriba
            Dim l_Result As DialogResult = DialogResult.Yes

            ' Above 2000 rows the user must confirm. At 2000 or fewer the load goes ahead without
            ' asking.
            If ProgressBar1.Maximum > 2000 Then

                l_Result = MessageBox.Show("El Procedimiento Va a traer una cantidad de : " & CStr(ProgressBar1.Maximum) & " Datos." & vbCrLf & "                         Desea Continuar.?", "Preguntas", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            End If

            'YES
            If l_Result = DialogResult.Yes Then

                ProgressBar1.Step = 1 : ProgressBar1.Minimum = 0 : Application.DoEvents()

                ' The 99-second timeout applies only to the row query. The count ran with the
                ' default timeout.
                l_cmCommand_1.CommandText = m_Query : l_cmCommand_1.CommandTimeout = 99
                Dim l_dataReader_1 As SqlClient.SqlDataReader = l_cmCommand_1.ExecuteReader()

                'Obtenemos las filas 
                Do While l_dataReader_1.Read

                    ' Columns are built from the reader schema on the first row, so an empty
                    ' result never creates the table.
                    If m_DataTable Is Nothing Then

                        'NAME TABLE
                        m_DataTable = New System.Data.DataTable("ESTRUCTURA")

                        Dim l_Table As DataTable = l_dataReader_1.GetSchemaTable

                        'Creamos
                        For Each l_Row As DataRow In l_Table.Rows
                            ' DataType holds a full type name such as System.Int32, which
                            ' Type.GetType resolves.
                            m_DataTable.Columns.Add(l_Row("ColumnName").ToString, System.Type.GetType(l_Row("DataType").ToString))
                        Next l_Row

                    End If

                    'ProgressBar
                    ProgressBar1.PerformStep() : Application.DoEvents()

                    'Creamos los Datos
                    Dim Nueva_Fila As DataRow = m_DataTable.NewRow

                    'Obtenemos Valores
                    Dim Valores(m_DataTable.Columns.Count - 1) As Object

                    'Obtenemos Valores
                    l_dataReader_1.GetValues(Valores)

                    'Asignamos
                    Nueva_Fila.ItemArray = Valores

                    'Agregamos la Fila a la Tabla
                    m_DataTable.Rows.Add(Nueva_Fila)

                Loop

                l_dataReader_1.Close() : l_cnConexion_1.Dispose()

            End If

        Catch exc As Exception

            ' Rows read before a failure stay in Tabla.
            MessageBox.Show("Ocurrio un Error en el Procedimiento : " & exc.TargetSite.Name.Trim & " Descripcion : " & exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally

            ' Runs on success, on decline and on failure alike, hiding the bar and restoring the
            ' cursor.
            ProgressBar1.Visible = False : Cursor = Cursors.Default

        End Try

    End Sub

#End Region

End Class
End Namespace
