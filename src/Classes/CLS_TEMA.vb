Imports LORVAVEX.EVRERA.DataAccess

Namespace Classes
    ''' <summary>
    ''' The support topics of the FAQ dialogs: the PASS database's Alias table (Alias_, Descripcion),
    ''' which Preguntar also reads one alias at a time.
    ''' </summary>
    Public Class CLS_TEMA

        ''' <summary>
        ''' Every topic, by alias, with the columns Alias_ and Descripcion.
        ''' </summary>
        Public Shared Function GetAllSubjects_() As DataTable
            Return SqlHelper.ExecuteDatatable("SELECT Alias_, Descripcion FROM Alias ORDER BY Alias_", [GLOBAL].CONFIG.CONN_STRING_PASS)
        End Function

    End Class
End Namespace
