Namespace Classes
    ''' <summary>
    ''' What a position (CLS_PUESTO) and the login dialog's user share: the permission set, the
    ''' level, the days of the month allowed (DIAINI to DIAFIN), the weekday mask (m_DIAS, one
    ''' character a day from Monday, blank for a day not allowed) with its seven flags, and the
    ''' hours of the day allowed (HORAINI to HORAFIN).
    ''' </summary>
    Public Class CLS_ELEMENTO

        Protected m_PERMISOS As CLS_PERMISOS
        Protected m_NIVEL As Integer
        Protected m_DIAINI As Integer
        Protected m_DIAFIN As Integer
        Protected m_DIAS As String
        Protected m_LUNES As Boolean
        Protected m_MARTES As Boolean
        Protected m_MIERCOLES As Boolean
        Protected m_JUEVES As Boolean
        Protected m_VIERNES As Boolean
        Protected m_SABADO As Boolean
        Protected m_DOMINGO As Boolean
        Protected m_HORAINI As Date
        Protected m_HORAFIN As Date

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The hour (0 to 23) the allowed time of day starts at. Setting it keeps the minutes.
        ''' </summary>
        Public Property HoraInicial As Integer
            Get
                Return m_HORAINI.Hour
            End Get
            Set(value As Integer)
                m_HORAINI = m_HORAINI.Date.AddHours(value).AddMinutes(m_HORAINI.Minute)
            End Set
        End Property

        ''' <summary>
        ''' The hour (0 to 23) the allowed time of day ends at. Setting it keeps the minutes.
        ''' </summary>
        Public Property HoraFinal As Integer
            Get
                Return m_HORAFIN.Hour
            End Get
            Set(value As Integer)
                m_HORAFIN = m_HORAFIN.Date.AddHours(value).AddMinutes(m_HORAFIN.Minute)
            End Set
        End Property

    End Class
End Namespace
