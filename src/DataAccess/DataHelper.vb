' Exposes whatever SqlHelper provides under this name, adding a public parameterless constructor.
Namespace DataAccess
    Public Class DataHelper
        Inherits SqlHelper
#Region "Constructor"
        Public Sub New()
        End Sub
#End Region

    End Class
End Namespace
