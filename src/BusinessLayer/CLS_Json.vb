Imports System.Web.Script.Serialization

Namespace BusinessLayer
    ''' <summary>
    ''' JavaScriptSerializer limits JSON to 2,097,152 characters by default and throws beyond that.
    ''' DateTime values are written as "\/Date(milliseconds)\/".
    ''' </summary>
    Public Class CLS_Json
#Region "Json"
        ''' <summary>
        ''' Convierte un objeto en una cadena JSON.
        ''' </summary>
        ''' <param name="Obj">Objeto que será convertido.</param>
        ''' <returns></returns>
        Public Shared Function SerializeObject(ByVal Obj As Object) As String
            Return New JavaScriptSerializer().Serialize(Obj)
        End Function

        ''' <summary>
        ''' Devuelve un objeto a partir de una cadena JSON.
        ''' </summary>
        ''' <param name="Json">Cadena JSON que será convertida a Objeto.</param>
        ''' <param name="TargetType">Objeto destino. Ej.</param>
        ''' <returns></returns>
        ''' <example>
        ''' <code>
        ''' # Retorna un objeto C# CLS_Productos a partir de una cadena JSON usando C#
        ''' CLS_Productos product = (CLS_Productos)CLS_Json.DeserializeObject("cadena Json", typeof(CLS_Productos));
        ''' </code>
        ''' <code>
        ''' ' Retorna un objeto C# CLS_Productos a partir de una cadena JSON usando Visual Basic
        ''' Dim product As CLS_Productos = CType(CLS_Json.DeserializeObject(Json, GetType(CLS_Productos)), CLS_Productos)
        ''' </code>
        ''' </example>
        Public Shared Function DeserializeObject(ByVal Json As String, ByVal TargetType As Type) As Object
            ' Returns Object, so the caller must cast it to TargetType. Complex target types need
            ' a parameterless constructor.
            Return New JavaScriptSerializer().Deserialize(Json, TargetType)
        End Function
#End Region
    End Class
End Namespace
