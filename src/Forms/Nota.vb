' Shows a small note editor next to a given control and stores one note text for each pair of form
' name and control name, with an optional index suffix on the control name. Nota_Load loads the
' rows for the owning form into m_dset and gives that table a two-column primary key. fillnota
' then looks up the current pair to choose between insert and update. OK edits the in-memory row
' and disposes the form, and the Disposed handler writes the table back through the same adapter.
' ExisteNota_ separately runs its own query to check whether a non-empty note exists.
Imports DevExpress.Utils
Imports LORVAVEX.EVRERA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.EVRERA.Classes

Namespace Forms
    Public Class Nota
        Private m_controlparent As Control
        Private m_Nota_xusr As CLS_USUARIO
        ''' <summary>
        ''' Appended to the control name to build the key, so one control can hold several notes;
        ''' when no index is passed the key is the control name alone.
        ''' </summary>
        Private m_idxlink As String = String.Empty
        Private m_frmname As String
        Private m_ctrlname As String
        Private m_data As CLS_DATA
        Private m_dset As DataSet
        ''' <summary>
        ''' Set by fillnota when a row already exists for this key, so btn_ok_Click edits that row
        ''' instead of adding a duplicate key.
        ''' </summary>
        Private m_update As Boolean = False
        Private m_msg As String = String.Empty
        Public Sub New(ByVal ctrl As Control)
            MyBase.New()
            InitializeComponent()
            m_controlparent = ctrl
            Me.ShowInTaskbar = False
        End Sub
        Public Sub New(ByVal ctrl As Control, ByVal xusr As CLS_USUARIO)
            MyBase.New()
            InitializeComponent()
            m_controlparent = ctrl
            m_Nota_xusr = xusr
            Me.ShowInTaskbar = False
        End Sub
        Public Sub New(ByVal ctrl As Control, ByVal xusr As CLS_USUARIO, ByVal idx As String)
            MyBase.New()
            InitializeComponent()
            m_controlparent = ctrl
            m_idxlink = idx
            m_Nota_xusr = xusr
            Me.ShowInTaskbar = False
        End Sub
        Public Sub New(ByVal ctrl As Control, ByVal msg As String)
            MyBase.New()
            InitializeComponent()
            m_controlparent = ctrl
            m_msg = msg
            Me.ShowInTaskbar = False
        End Sub
        Private Sub btn_cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_cancel.Click
            Me.Dispose(True)
        End Sub
        Private Sub Nota_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

            Dim xPK(1) As DataColumn   ' Datacolumn array for setting primary key
            Dim xpos As Point
            Dim c_frmparent As Form = m_controlparent.FindForm()
            Dim x As Integer = c_frmparent.Location.X
            Dim y As Integer = c_frmparent.Location.Y
            ' Example: a control at (100,40) inside a panel at (10,20) on a form located at
            ' (300,200) gives (110,60), so X becomes 410.
            xpos = GetPosicion(m_controlparent)
            xpos.X += x
            ' Places the form's vertical middle near the control: with form height 200, Y = 60 +
            ' (200 - 100 + 5) = 165. Me.Height / 2 is floating division, and CInt rounds the sum.
            xpos.Y = CInt(xpos.Y + (y - (Me.Height / 2) + 5))

            Me.StartPosition = FormStartPosition.Manual
            Me.Location = xpos

            m_data = New CLS_DATA([GLOBAL].CONFIG.CONN_STRING_PASS)
            m_dset = New DataSet(am.gs(1897499934))
            ' The query is built from the parent form's name only, so every row for that form is
            ' loaded, not just this control's.
            m_data.SetDataAdapter_(am.gs(1897528130) + c_frmparent.Name + am.gs(1897475266))
            m_data.DataAdapter.Fill(m_dset, am.gs(1897519004))
            If m_dset.Tables.Count > 0 Then
                xPK(0) = m_dset.Tables(am.gs(1897519004)).Columns(am.gs(1897518989))
                xPK(1) = m_dset.Tables(am.gs(1897519004)).Columns(am.gs(1897499190))
                ' Rows.Find in fillnota and btn_ok_Click needs this key on the form-name and
                ' control-name columns, so it must be set before fillnota runs.
                m_dset.Tables(am.gs(1897519004)).PrimaryKey = xPK
            End If


            ' Starts from the constructor's message (empty when none given), so a field with no saved
            ' note opens with it.
            Me.tb_nota.Text = m_msg
            m_frmname = m_controlparent.FindForm().Name
            m_ctrlname = m_controlparent.Name & m_idxlink
            fillnota()

        End Sub        'Nota_Load
        Public Shared Function ExisteNota_(ByVal xControl As Control, ByVal xIndex As String) As Boolean
            Dim xPK(1) As String 'String array for primary keys
            Dim xdata As CLS_DATA
            Dim xdset As DataSet

            Try
                ' Builds the same key pair as fillnota but asks the database directly, so it works
                ' without an open Nota form.
                xPK(0) = xControl.FindForm().Name.Trim()
                xPK(1) = xControl.Name.Trim() & xIndex

                xdata = New CLS_DATA
                xdata.SetConnection_([GLOBAL].CONFIG.CONN_STRING_PASS)
                xdata.SetDataAdapter_(am.gs(1897528130) + xPK(0) + am.gs(1897528318) + xPK(1) + am.gs(1897475266))

                xdset = New DataSet
                xdata.DataAdapter.Fill(xdset)

                If Not xdset Is Nothing Then
                    If xdset.Tables(0).Rows.Count > 0 Then
                        ' True only when a row came back and its note column is non-empty; a saved
                        ' row with empty text counts as no note.
                        If xdset.Tables(0).Rows(0).Item(am.gs(1897475340)) <> String.Empty Then Return True
                    End If
                End If
                Return False

            Catch

                ' Any failure, such as a missing table or a bad connection, reads as no note.
                Return False
            End Try

        End Function
        Private Function GetPosicion(ByVal ctrl As Control) As Drawing.Point
            Dim xpos As New Point

            Try
                ' Recursion stops at the control whose parent is the form, so the summed Location
                ' values give the offset inside the form.
                If ctrl.Parent.Name = ctrl.FindForm().Name Then
                    xpos.X = ctrl.Location.X
                    xpos.Y = ctrl.Location.Y
                    Return xpos
                End If
                xpos = GetPosicion(ctrl.Parent)
                xpos.X += ctrl.Location.X
                xpos.Y += ctrl.Location.Y
                Return xpos

            Catch ex As Exception
                MessageBox.Show(am.gs(1897528174) + ex.Message)
            End Try
        End Function
        Private Sub fillnota()
            Dim xdr As DataRow
            Dim xPK(1) As String 'String array for primary keys

            Try
                xPK(0) = m_controlparent.FindForm().Name.Trim()
                xPK(1) = m_controlparent.Name.Trim() & m_idxlink
                xdr = m_dset.Tables(am.gs(1897519004)).Rows.Find(xPK)
                If Not xdr Is Nothing Then
                    ' A saved note replaces the constructor message placed in tb_nota during
                    ' Nota_Load.
                    Me.tb_nota.Text = xdr.Item(am.gs(1897475340))
                    m_update = True
                End If
            Catch ex As Exception
                MessageBox.Show(am.gs(1897528202) + ex.Message)
            End Try

        End Sub
        Private Sub btn_ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_ok.Click
            Dim xdr As DataRow
            Dim xPK(1) As String 'String array for primary keys

            Try
                ' New rows stay in the Added state until the Disposed handler sends them to the
                ' database.
                If Not m_update Then
                    xdr = m_dset.Tables(am.gs(1897519004)).NewRow()
                    xdr.Item(am.gs(1897518989)) = m_frmname
                    xdr.Item(am.gs(1897499190)) = m_ctrlname
                    xdr.Item(am.gs(1897475340)) = Me.tb_nota.Text.Trim()
                    m_dset.Tables(am.gs(1897519004)).Rows.Add(xdr)
                Else
                    xPK(0) = m_frmname
                    xPK(1) = m_ctrlname
                    xdr = m_dset.Tables(am.gs(1897519004)).Rows.Find(xPK)
                    xdr.Item(am.gs(1897475340)) = Me.tb_nota.Text.Trim()
                End If
                Me.tb_nota.Focus()
                ' Disposing raises Nota_Disposed, which writes this change to the database.
                Me.Dispose(True)

            Catch ex As Exception
                MessageBox.Show(am.gs(1897528227) + ex.Message)
            End Try
        End Sub
        Private Sub Nota_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
            Try
                ' Runs on every disposal, Cancel included; when no rows have changed, Update sends
                ' no commands.
                m_data.DataAdapter.Update(m_dset.Tables(am.gs(1897519004)))
                m_dset.Tables(am.gs(1897528283)).AcceptChanges()
            Catch ex As Exception
                MessageBox.Show(am.gs(1897528264) + ex.Message)
            End Try

        End Sub
    End Class
End Namespace
