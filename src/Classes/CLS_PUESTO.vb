Imports DevExpress.Utils.Menu
Imports Microsoft.SqlServer
Imports LORVAVEX.EVRERA.DataAccess
Imports System.Text

Namespace Classes
    ''' <summary>
    ''' Entity for a "puesto" record. It stores ID, Clave and Descripcion itself and reads and
    ''' writes the level, day range, hour range and weekday fields it inherits from CLS_ELEMENTO.
    ''' Each call picks either the CONFIG.CONN_STRING_PASS connection or
    ''' CONFIG_CORP.DbMinetraConnectionString, by method name or by the LoadFromDbMinetra flag.
    ''' </summary>
    Public Class CLS_PUESTO
        Inherits CLS_ELEMENTO

        Public Sub New()
            MyBase.New()

            ' Insert and Update both call SetPermisosPuesto_ on this object. If it were not
            ' created here, those calls would raise, their handlers would catch the error, and
            ' both methods would return 0.
            m_PERMISOS = New CLS_PERMISOS
        End Sub

#Region "Propiedades"
        ''' <summary>
        ''' Only the reader methods fill this. Insert returns the new key but does not store it
        ''' here, so Update or Delete on a freshly inserted object keep using the old ID until the
        ''' caller assigns the returned value.
        ''' </summary>
        Public Property ID As Integer
        ''' <summary>
        ''' Insert and SaveInDbMinetra concatenate Clave first, while Update appends it after all
        ''' other values.
        ''' </summary>
        Public Property Clave As String
        Public Property Descripcion As String
#End Region

#Region "Metodos Privados y de Acceso a Datos"
        ''' <summary>
        ''' Concatenates string-table fragments with Clave, Descripcion, level, day range, the
        ''' weekday string and both hours, each hour formatted with the same format string. It runs
        ''' the result as a scalar on the pass connection and uses the scalar as the new record's
        ''' id.
        ''' </summary>
        Public Overridable Function Insert() As Integer
            Try
                Dim nId As Integer = SqlHelper.ExecuteScalar(StringTable.GetString(1897493485) & Clave & StringTable.GetString(1897474967) & Descripcion & StringTable.GetString(1897472162) & m_NIVEL.ToString & StringTable.GetString(1897474954) & m_DIAINI.ToString & StringTable.GetString(1897474954) & m_DIAFIN.ToString & StringTable.GetString(1897474994) & m_DIAS & StringTable.GetString(1897474967) & Format(m_HORAINI, StringTable.GetString(1897475005)) & StringTable.GetString(1897474967) & Format(m_HORAFIN, StringTable.GetString(1897475005)) & StringTable.GetString(1897493105), CONFIG.CONN_STRING_PASS)
                ' Needs the id from the scalar, so it must run after it. An exception here reaches
                ' the same handler as a failed scalar call, so the caller gets 0 even though the
                ' command already ran.
                m_PERMISOS.SetPermisosPuesto_(nId)
                Return nId

            Catch ex As Exception
                ' 0 is the only failure signal, because the error is shown to the user instead of
                ' being thrown.
                MessageBox.Show(StringTable.GetString(1897493144) & ex.Message)
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Sends the same value sequence as Insert, with License added before the closing fragment,
        ''' to the corporate connection. It has no permission step and shows no message, and the
        ''' scalar is converted to Integer implicitly.
        ''' </summary>
        Public Overridable Function SaveInDbMinetra(License As String) As Integer
            Try
                Return SqlHelper.ExecuteScalar(StringTable.GetString(1897493134) & Clave & StringTable.GetString(1897474967) & Descripcion & StringTable.GetString(1897472162) & m_NIVEL.ToString & StringTable.GetString(1897474954) & m_DIAINI.ToString & StringTable.GetString(1897474954) & m_DIAFIN.ToString & StringTable.GetString(1897474994) & m_DIAS & StringTable.GetString(1897474967) & Format(m_HORAINI, StringTable.GetString(1897475005)) & StringTable.GetString(1897474967) & Format(m_HORAFIN, StringTable.GetString(1897475005)) & StringTable.GetString(1897493764) & License & StringTable.GetString(1897493816), CONFIG_CORP.DbMinetraConnectionString)
            Catch ex As Exception
                ' The original exception is not attached as the inner exception, so only its
                ' message reaches the caller.
                Throw New Exception(String.Format(StringTable.GetString(1897493827), ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Late-bound export. Each value is set by name on Puesto through CallByName Let, and then
        ''' a named method on MinetraWS is invoked with Puesto and License. Both parameters are
        ''' Object, so a missing or mistyped member only fails at run time, inside the handler
        ''' below.
        ''' </summary>
        Public Overridable Function ImportToDbConsfotWS(Puesto As Object, MinetraWS As Object, License As String) As Integer
            Try
                If Puesto IsNot Nothing Then
                    CallByName(Puesto, StringTable.GetString(1897475328), CallType.Let, Clave)
                    CallByName(Puesto, StringTable.GetString(1897475340), CallType.Let, Descripcion)
                    CallByName(Puesto, StringTable.GetString(1897475390), CallType.Let, m_NIVEL)
                    CallByName(Puesto, StringTable.GetString(1897475370), CallType.Let, m_DIAINI)
                    CallByName(Puesto, StringTable.GetString(1897475418), CallType.Let, m_DIAFIN)
                    ' The hours go out through the HoraInicial and HoraFinal properties, not
                    ' through the raw m_HORAINI and m_HORAFIN fields that the SQL methods format.
                    CallByName(Puesto, StringTable.GetString(1897475401), CallType.Let, HoraInicial)
                    CallByName(Puesto, StringTable.GetString(1897475451), CallType.Let, HoraFinal)
                    CallByName(Puesto, StringTable.GetString(1897475435), CallType.Let, m_DIAS)
                    ' Positions 1 to 7 of m_DIAS become seven flags, in the same order the readers
                    ' use for m_LUNES through m_DOMINGO. A non-blank character gives True. For
                    ' example, "X X X  " gives True, False, True, False, True, False, False. Mid
                    ' returns an empty string past the end, so a 3-character m_DIAS leaves
                    ' positions 4 to 7 False.
                    CallByName(Puesto, StringTable.GetString(1897475476), CallType.Let, IIf(Trim(Mid(m_DIAS, 1, 1)) = String.Empty, False, True))
                    CallByName(Puesto, StringTable.GetString(1897475456), CallType.Let, IIf(Trim(Mid(m_DIAS, 2, 1)) = String.Empty, False, True))
                    CallByName(Puesto, StringTable.GetString(1897475471), CallType.Let, IIf(Trim(Mid(m_DIAS, 3, 1)) = String.Empty, False, True))
                    CallByName(Puesto, StringTable.GetString(1897475519), CallType.Let, IIf(Trim(Mid(m_DIAS, 4, 1)) = String.Empty, False, True))
                    CallByName(Puesto, StringTable.GetString(1897475498), CallType.Let, IIf(Trim(Mid(m_DIAS, 5, 1)) = String.Empty, False, True))
                    CallByName(Puesto, StringTable.GetString(1897475544), CallType.Let, IIf(Trim(Mid(m_DIAS, 6, 1)) = String.Empty, False, True))
                    CallByName(Puesto, StringTable.GetString(1897475527), CallType.Let, IIf(Trim(Mid(m_DIAS, 7, 1)) = String.Empty, False, True))
                    ' The remote method's return value is converted to Integer implicitly and
                    ' becomes this method's result.
                    Return CallByName(MinetraWS, StringTable.GetString(1897493880), CallType.Method, Puesto, License)
                Else
                    ' When Puesto is Nothing, the service is never called.
                    Return 0
                End If
            Catch ex As Exception
                ' After the message the function ends without a Return, so Visual Basic returns
                ' the Integer default, 0.
                MessageBox.Show(StringTable.GetString(1897493867) & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Builds the command from Descripcion, level, days, weekday string, hours and Clave, runs
        ''' it as a non-query on the pass connection, and returns the affected-row count reported by
        ''' ExecuteNonQuery.
        ''' </summary>
        Public Overridable Function Update() As Integer
            Try
                Dim nFilas = SqlHelper.ExecuteNonQuery(StringTable.GetString(1897493945) & Descripcion & StringTable.GetString(1897475145) & m_NIVEL.ToString & StringTable.GetString(1897475190) & m_DIAINI.ToString & StringTable.GetString(1897475175) & m_DIAFIN.ToString & StringTable.GetString(1897475220) & m_DIAS & StringTable.GetString(1897475202) & Format(m_HORAINI, StringTable.GetString(1897475005)) & StringTable.GetString(1897475252) & Format(m_HORAFIN, StringTable.GetString(1897475005)) & StringTable.GetString(1897493982) & Clave & StringTable.GetString(1897475266), CONFIG.CONN_STRING_PASS)
                ' Permissions are keyed by ID, not Clave. ID must already be loaded, for example
                ' through GetPuestoById_, or the permissions are written against the default 0.
                m_PERMISOS.SetPermisosPuesto_(ID)
                Return nFilas

            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(1897494008) & ex.Message)
            End Try
            ' Reached after a caught error as well, so 0 means either that no rows were affected
            ' or that the update failed.
            Return 0
        End Function

        ''' <summary>
        ''' Works in two steps: a usage check built from ID, then the delete command, which runs
        ''' only when the check finds nothing.
        ''' </summary>
        Public Overridable Function Delete() As Integer
            Dim nFilasAfectadas As Integer
            Dim sSql As New StringBuilder
            Try
                sSql.AppendLine(StringTable.GetString(1897493998))
                sSql.AppendLine(StringTable.GetString(1897493519))
                sSql.AppendLine(StringTable.GetString(1897493596))
                sSql.AppendLine(String.Format(StringTable.GetString(1897493651), ID))
                Dim dtUso As DataTable = SqlHelper.ExecuteDatatable(sSql.ToString(), CONFIG.CONN_STRING_PASS)
                ' Any returned row blocks the deletion. A Nothing table is treated like an empty
                ' one.
                If dtUso IsNot Nothing AndAlso dtUso.Rows.Count > 0 Then
                    ' The local handler catches this exception, shows the message, and leaves
                    ' nFilasAfectadas at 0.
                    Throw New Exception(StringTable.GetString(1897493642))
                Else
                    ' A new builder keeps the lines of the check query out of the second command.
                    sSql = New StringBuilder
                    sSql.AppendLine(String.Format(StringTable.GetString(1897493756), ID))
                    ' The value comes from ExecuteScalar, so it is whatever single value the
                    ' command yields, converted to Integer, rather than a row count reported by
                    ' ExecuteNonQuery.
                    nFilasAfectadas = SqlHelper.ExecuteScalar(sSql.ToString(), CONFIG.CONN_STRING_PASS)
                End If

            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(1897494329) & ex.Message)
            End Try

            ' Returns 0 when deletion was blocked, when it failed, or when the command itself
            ' yielded 0.
            Return nFilasAfectadas
        End Function

        ''' <summary>
        ''' Reads from the database selected by LoadFromDbMinetra. Errors from either reader are
        ''' shown to the user and Nothing is returned, so callers must check for Nothing.
        ''' </summary>
        Public Shared Function GetAllPuestos_() As DataTable
            Dim sqlT As DataTable = Nothing
            Try
                If LoadFromDbMinetra Then
                    sqlT = CLS_PUESTO.GetAllPuestosDbMinetra()
                Else
                    sqlT = CLS_PUESTO.GetAllPuestosDbPass()
                End If
            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(1897494319) & ex.Message)
            End Try
            Return sqlT
        End Function
        ''' <summary>
        ''' Has no handler, so an exception goes to the caller, or to GetAllPuestos_ when called
        ''' from there.
        ''' </summary>
        Public Shared Function GetAllPuestosDbPass() As DataTable
            Return SqlHelper.ExecuteDatatable(StringTable.GetString(1897494340), CONFIG.CONN_STRING_PASS)
        End Function
        Public Shared Function GetAllPuestosDbMinetra() As DataTable
            Return SqlHelper.ExecuteDatatable(StringTable.GetString(1897494427), CONFIG_CORP.DbMinetraConnectionString)
        End Function

        ''' <summary>
        ''' Uses a caller-supplied connection string instead of either configured one, and rethrows
        ''' failures as a new exception instead of showing them.
        ''' </summary>
        Public Shared Function GetAllPuestos(ConnectionString As String) As DataTable
            Dim sqlT As DataTable = Nothing
            Try
                sqlT = SqlHelper.ExecuteDatatable(StringTable.GetString(1897494491), ConnectionString)
            Catch ex As Exception
                Throw New Exception(Format(StringTable.GetString(1897494523), ex.Message))
            End Try
            Return sqlT
        End Function

        ''' <summary>
        ''' Has no handler of its own. Both readers catch their own errors and return Nothing, so a
        ''' failed lookup and a missing record look the same here.
        ''' </summary>
        Public Shared Function GetPuestoById_(nID As Integer) As CLS_PUESTO
            If Not LoadFromDbMinetra Then
                Return CLS_PUESTO.GetPuestoByIdDbPass(nID)
            Else
                Return CLS_PUESTO.GetPuestoByIdDbMinetra(nID)
            End If
        End Function
        Public Shared Function GetPuestoByIdDbPass(Id As Integer) As CLS_PUESTO
            ' String.Format inserts Id into the query template, and GetPuesto runs it on the pass
            ' connection.
            Return GetPuesto(String.Format(StringTable.GetString(1897494508), Id))
        End Function
        Public Shared Function GetPuestoByIdDbMinetra(Id As Integer) As CLS_PUESTO
            Return GetPuestoDbMinetra(String.Format(StringTable.GetString(1897494074), Id))
        End Function

        Public Shared Function GetPuestoByClave_(cCLAVE As String) As CLS_PUESTO
            If Not LoadFromDbMinetra Then
                Return CLS_PUESTO.GetPuestoByClaveDbPass(cCLAVE)
            Else
                Return CLS_PUESTO.GetPuestoByClaveDbMinetra(cCLAVE)
            End If
        End Function
        ''' <summary>
        ''' GetPuestoByClaveDbMinetra below uses the same template. Only the connection and the
        ''' mapping method differ.
        ''' </summary>
        Public Shared Function GetPuestoByClaveDbPass(Clave As String) As CLS_PUESTO
            Return GetPuesto(String.Format(StringTable.GetString(1897494095), Clave))
        End Function
        Public Shared Function GetPuestoByClaveDbMinetra(Clave As String) As CLS_PUESTO
            Return GetPuestoDbMinetra(String.Format(StringTable.GetString(1897494095), Clave))
        End Function

        ''' <summary>
        ''' Runs Sql on the pass connection and maps the first row only, ignoring any further rows.
        ''' It returns Nothing for a Nothing table, for zero rows, or after an exception, which is
        ''' shown to the user.
        ''' </summary>
        Private Shared Function GetPuesto(Sql As String) As CLS_PUESTO
            Dim oPuesto As CLS_PUESTO = Nothing
            Try
                Dim sqlT As DataTable = SqlHelper.ExecuteDatatable(Sql, CONFIG.CONN_STRING_PASS)
                Dim oNuevo As New CLS_PUESTO
                If sqlT IsNot Nothing Then
                    If (sqlT.Rows.Count > 0) Then
                        With sqlT.Rows(0)
                            ' ID, Clave and Descripcion have no DBNull check. A null value there
                            ' fails the implicit conversion, the handler catches it, and the
                            ' method returns Nothing.
                            oNuevo.ID = .Item(StringTable.GetString(1897472442))
                            oNuevo.Clave = .Item(StringTable.GetString(1897494146))
                            oNuevo.Descripcion = .Item(StringTable.GetString(1897494195))
                            ' Null columns get defaults: level 99, start day 1, end day 31. For
                            ' example, a row with a null level yields m_NIVEL = 99. IIf evaluates
                            ' both branches, so each column is read twice either way.
                            oNuevo.m_NIVEL = IIf(IsDBNull(.Item(StringTable.GetString(1897475390))), 99, .Item(StringTable.GetString(1897475390)))
                            oNuevo.m_DIAINI = IIf(IsDBNull(.Item(StringTable.GetString(1897472460))), 1, .Item(StringTable.GetString(1897472460)))
                            oNuevo.m_DIAFIN = IIf(IsDBNull(.Item(StringTable.GetString(1897475418))), 31, .Item(StringTable.GetString(1897475418)))
                            ' A null start or end hour gets the same default string, so both ends
                            ' of the range can hold one value.
                            oNuevo.m_HORAINI = IIf(IsDBNull(.Item(StringTable.GetString(1897472507))), StringTable.GetString(1897472489), .Item(StringTable.GetString(1897472507)))
                            oNuevo.m_HORAFIN = IIf(IsDBNull(.Item(StringTable.GetString(1897472022))), StringTable.GetString(1897472489), .Item(StringTable.GetString(1897472022)))
                            ' A null weekday column gets a default string, and the seven flags
                            ' below are derived from that default.
                            oNuevo.m_DIAS = IIf(IsDBNull(.Item(StringTable.GetString(1897475435))), StringTable.GetString(1897472004), .Item(StringTable.GetString(1897475435)))
                            ' Same rule as in ImportToDbConsfotWS: a blank or absent character at
                            ' position n makes flag n False.
                            oNuevo.m_LUNES = IIf(Trim(Mid(oNuevo.m_DIAS, 1, 1)) = String.Empty, False, True)
                            oNuevo.m_MARTES = IIf(Trim(Mid(oNuevo.m_DIAS, 2, 1)) = String.Empty, False, True)
                            oNuevo.m_MIERCOLES = IIf(Trim(Mid(oNuevo.m_DIAS, 3, 1)) = String.Empty, False, True)
                            oNuevo.m_JUEVES = IIf(Trim(Mid(oNuevo.m_DIAS, 4, 1)) = String.Empty, False, True)
                            oNuevo.m_VIERNES = IIf(Trim(Mid(oNuevo.m_DIAS, 5, 1)) = String.Empty, False, True)
                            oNuevo.m_SABADO = IIf(Trim(Mid(oNuevo.m_DIAS, 6, 1)) = String.Empty, False, True)
                            oNuevo.m_DOMINGO = IIf(Trim(Mid(oNuevo.m_DIAS, 7, 1)) = String.Empty, False, True)
                            oPuesto = oNuevo
                        End With
                    Else
                        oPuesto = Nothing
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(1897494176) & ex.Message)
            End Try
            Return oPuesto
        End Function

        ''' <summary>
        ''' Same mapping as GetPuesto except for two things: it runs on the corporate connection and
        ''' takes ID from a different column key. Everything after ID matches, including the
        ''' defaults 99, 1 and 31.
        ''' </summary>
        Private Shared Function GetPuestoDbMinetra(Sql As String) As CLS_PUESTO
            Dim oPuesto As CLS_PUESTO = Nothing
            Try
                Dim sqlT As DataTable = SqlHelper.ExecuteDatatable(Sql, CONFIG_CORP.DbMinetraConnectionString)
                Dim oNuevo As New CLS_PUESTO
                If sqlT IsNot Nothing Then
                    If (sqlT.Rows.Count > 0) Then
                        With sqlT.Rows(0)
                            oNuevo.ID = .Item(StringTable.GetString(1897472050))
                            oNuevo.Clave = .Item(StringTable.GetString(1897494146))
                            oNuevo.Descripcion = .Item(StringTable.GetString(1897494195))
                            oNuevo.m_NIVEL = IIf(IsDBNull(.Item(StringTable.GetString(1897475390))), 99, .Item(StringTable.GetString(1897475390)))
                            oNuevo.m_DIAINI = IIf(IsDBNull(.Item(StringTable.GetString(1897472460))), 1, .Item(StringTable.GetString(1897472460)))
                            oNuevo.m_DIAFIN = IIf(IsDBNull(.Item(StringTable.GetString(1897475418))), 31, .Item(StringTable.GetString(1897475418)))
                            oNuevo.m_HORAINI = IIf(IsDBNull(.Item(StringTable.GetString(1897472507))), StringTable.GetString(1897472489), .Item(StringTable.GetString(1897472507)))
                            oNuevo.m_HORAFIN = IIf(IsDBNull(.Item(StringTable.GetString(1897472022))), StringTable.GetString(1897472489), .Item(StringTable.GetString(1897472022)))
                            oNuevo.m_DIAS = IIf(IsDBNull(.Item(StringTable.GetString(1897475435))), StringTable.GetString(1897472004), .Item(StringTable.GetString(1897475435)))
                            oNuevo.m_LUNES = IIf(Trim(Mid(oNuevo.m_DIAS, 1, 1)) = String.Empty, False, True)
                            oNuevo.m_MARTES = IIf(Trim(Mid(oNuevo.m_DIAS, 2, 1)) = String.Empty, False, True)
                            oNuevo.m_MIERCOLES = IIf(Trim(Mid(oNuevo.m_DIAS, 3, 1)) = String.Empty, False, True)
                            oNuevo.m_JUEVES = IIf(Trim(Mid(oNuevo.m_DIAS, 4, 1)) = String.Empty, False, True)
                            oNuevo.m_VIERNES = IIf(Trim(Mid(oNuevo.m_DIAS, 5, 1)) = String.Empty, False, True)
                            oNuevo.m_SABADO = IIf(Trim(Mid(oNuevo.m_DIAS, 6, 1)) = String.Empty, False, True)
                            oNuevo.m_DOMINGO = IIf(Trim(Mid(oNuevo.m_DIAS, 7, 1)) = String.Empty, False, True)
                            oPuesto = oNuevo
                        End With
                    Else
                        oPuesto = Nothing
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(StringTable.GetString(1897494229) & ex.Message)
            End Try
            Return oPuesto
        End Function

        ''' <summary>
        ''' Maps a DataRow already in memory, with no query. A Nothing row gives Nothing. Conversion
        ''' errors are wrapped and thrown instead of shown, so callers looping over a table must
        ''' handle them.
        ''' </summary>
        Public Shared Function GetEntityObject(row As DataRow) As CLS_PUESTO
            Dim oPuesto As CLS_PUESTO = Nothing
            Try
                Dim oNuevo As New CLS_PUESTO
                If row IsNot Nothing Then
                    ' Uses the same ID column key as GetPuesto, not the corporate one, so the row
                    ' must have the pass-side column names.
                    oNuevo.ID = row.Item(StringTable.GetString(1897472442))
                    oNuevo.Clave = row.Item(StringTable.GetString(1897494146))
                    oNuevo.Descripcion = row.Item(StringTable.GetString(1897494195))
                    oNuevo.m_NIVEL = IIf(IsDBNull(row.Item(StringTable.GetString(1897475390))), 99, row.Item(StringTable.GetString(1897475390)))
                    oNuevo.m_DIAINI = IIf(IsDBNull(row.Item(StringTable.GetString(1897472460))), 1, row.Item(StringTable.GetString(1897472460)))
                    oNuevo.m_DIAFIN = IIf(IsDBNull(row.Item(StringTable.GetString(1897475418))), 31, row.Item(StringTable.GetString(1897475418)))
                    ' The hour text is rewritten only when the start hour contains one marker and
                    ' the end hour contains another. If just one of them matches, the Else branch
                    ' copies both hours unchanged.
                    If row.Item(StringTable.GetString(1897472507)).ToString().Contains(StringTable.GetString(1897494222)) And row.Item(StringTable.GetString(1897472022)).ToString().Contains(StringTable.GetString(1897494267)) Then
                        Dim HoraINI As String = row.Item(StringTable.GetString(1897472507)).ToString().Replace(StringTable.GetString(1897494222), StringTable.GetString(1897494245))
                        Dim HoraFIN As String = row.Item(StringTable.GetString(1897472022)).ToString().Replace(StringTable.GetString(1897494252), StringTable.GetString(1897490713))
                        oNuevo.m_HORAINI = IIf(IsDBNull(row.Item(StringTable.GetString(1897472507))), StringTable.GetString(1897472489), HoraINI)
                        oNuevo.m_HORAFIN = IIf(IsDBNull(row.Item(StringTable.GetString(1897472022))), StringTable.GetString(1897472489), HoraFIN)
                    Else
                        ' Copies the raw column values, or the shared default string when a value
                        ' is null, the same as GetPuesto.
                        oNuevo.m_HORAINI = IIf(IsDBNull(row.Item(StringTable.GetString(1897472507))), StringTable.GetString(1897472489), row.Item(StringTable.GetString(1897472507)))
                        oNuevo.m_HORAFIN = IIf(IsDBNull(row.Item(StringTable.GetString(1897472022))), StringTable.GetString(1897472489), row.Item(StringTable.GetString(1897472022)))
                    End If
                    ' The weekday string and its seven derived flags follow the same defaults and
                    ' position rule as GetPuesto.
                    oNuevo.m_DIAS = IIf(IsDBNull(row.Item(StringTable.GetString(1897475435))), StringTable.GetString(1897472004), row.Item(StringTable.GetString(1897475435)))
                    oNuevo.m_LUNES = IIf(Trim(Mid(oNuevo.m_DIAS, 1, 1)) = String.Empty, False, True)
                    oNuevo.m_MARTES = IIf(Trim(Mid(oNuevo.m_DIAS, 2, 1)) = String.Empty, False, True)
                    oNuevo.m_MIERCOLES = IIf(Trim(Mid(oNuevo.m_DIAS, 3, 1)) = String.Empty, False, True)
                    oNuevo.m_JUEVES = IIf(Trim(Mid(oNuevo.m_DIAS, 4, 1)) = String.Empty, False, True)
                    oNuevo.m_VIERNES = IIf(Trim(Mid(oNuevo.m_DIAS, 5, 1)) = String.Empty, False, True)
                    oNuevo.m_SABADO = IIf(Trim(Mid(oNuevo.m_DIAS, 6, 1)) = String.Empty, False, True)
                    oNuevo.m_DOMINGO = IIf(Trim(Mid(oNuevo.m_DIAS, 7, 1)) = String.Empty, False, True)
                    oPuesto = oNuevo
                Else
                    oPuesto = Nothing
                End If
            Catch ex As Exception
                ' The original exception is not kept as the inner exception, so only its message
                ' is available upstream.
                Throw New Exception(String.Format(StringTable.GetString(1897490688), ex.Message))
            End Try


            Return oPuesto
        End Function

#End Region

    End Class

End Namespace
