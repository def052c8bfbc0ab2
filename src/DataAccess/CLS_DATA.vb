' Adds nothing to CLS_SQL_DATA and only forwards each of its three constructor forms, so callers
' can build it in the same three ways.
Imports System.Drawing

Namespace DataAccess
    Public Class CLS_DATA
        Inherits LORVAVEX.EVRERA.DataAccess.CLS_SQL_DATA


#Region "Constructores"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal StringConnection As String)
            MyBase.New(StringConnection)
        End Sub
        Public Sub New(ByVal PathConfig As String, ByVal Registro As Integer)
            MyBase.New(PathConfig, Registro)
        End Sub
#End Region

    End Class
End Namespace
