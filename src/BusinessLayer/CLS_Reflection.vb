' Creates and inspects objects through reflection: building an instance from a Type, making a
' property-by-property copy of an object, and collecting a type's public constants as field
' metadata or as strings. The copier builds its target through the instance creator, and the
' string collector depends on the constant finder, so that filter decides which values appear.
' Failures are written to the console and rethrown with a Spanish message, except in the instance
' creator, which lets them pass.
Imports System.Reflection
Imports System.Reflection.FieldInfo
Imports System.Collections.Specialized

Namespace BusinessLayer
Public Class CLS_Reflection

    ''' <summary>
    ''' Needs a type with a public parameterless constructor; otherwise Activator.CreateInstance
    ''' throws, and that exception reaches the caller unwrapped.
    ''' </summary>
    Public Shared Function CreateObject(ByVal iType As Type) As Object
        Return Activator.CreateInstance(iType)
    End Function

    Public Shared Function CopyPropertyValues(ByVal SourceObject As Object) As Object
        Dim properties As PropertyInfo()
        Dim index As Integer
        Dim srcProperty As PropertyInfo
        Dim targetObject As Object

        Try
            If SourceObject Is Nothing Then
                Throw New Exception("No fue posible crear el objeto destino.")
            End If
            ' The target uses the runtime type of the source, so a derived object passed as Object
            ' is copied as the derived type.
            targetObject = CreateObject(SourceObject.GetType)

            properties = SourceObject.GetType.GetProperties()
            If Not properties Is Nothing AndAlso properties.Length > 0 Then
                For index = 0 To properties.Length - 1
                    srcProperty = properties(index)
                    ' Read-only properties are skipped; each writable one receives whatever the
                    ' source getter returns, with no deeper copy made here, and an indexed
                    ' property makes GetValue throw because no index arguments are passed.
                    If srcProperty.CanWrite Then
                        srcProperty.SetValue(targetObject, srcProperty.GetValue(SourceObject, Nothing), Nothing)
                    End If
                Next
            End If

            CopyPropertyValues = targetObject
        Catch ex As Exception
            Dim Msg As String = String.Format("Error al copiar el objeto: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function


    ''' <summary>
    ''' Obtenemos todas las constantes de una clase en cuestión
    ''' </summary>
    ''' <param name="TargetType"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Hay que tener cuidado, en este bucle del metodo typesSTatic(at).FlattenHierarchy 
    ''' regresara objetos de todos los niveles de la clase 
    ''' que pudieran tener el mismo nombre a nivel de clases base.
    ''' </remarks>
    Public Shared Function GetConstantFieldInfoArray(ByVal TargetType As Type) As FieldInfo()
        Try
            Dim fields() As FieldInfo = TargetType.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.FlattenHierarchy)
            Dim fieldList As New ArrayList
            For Each field As FieldInfo In fields
                ' Keeps only literal fields, that is Const members and enum members, leaving out
                ' Shared ReadOnly fields, which are init-only rather than literal; a type with no
                ' constants gives an empty array.
                If Not (field.IsInitOnly) AndAlso field.IsLiteral Then
                    ' field is a constant!
                    fieldList.Add(field)
                End If
            Next
            Return DirectCast(fieldList.ToArray(GetType(FieldInfo)), FieldInfo())
        Catch ex As Exception
            Dim Msg As String = String.Format("Error al reflexionar la clase: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function

    Public Shared Function GetConstantValueStringCollection(ByVal TargeType As Type, ByVal ConvertToLowerCase As Boolean, ByVal TrimWhiteSpace As Boolean) As StringCollection
        Try
            Dim iStrValue As String
            Dim iObjValue As Object
            Dim oStringCollection As StringCollection = Nothing
            Dim Info() As FieldInfo = GetConstantFieldInfoArray(TargeType)
            iStrValue = String.Empty
            iObjValue = Nothing
            oStringCollection = New StringCollection
            For Each Field As FieldInfo In Info
                iObjValue = Nothing
                iStrValue = String.Empty
                ' Constants are static, so no instance is passed; a constant whose value is
                ' Nothing makes ToString fail, and the whole call then fails with the wrapped
                ' message.
                iObjValue = Field.GetValue(Nothing)
                If ConvertToLowerCase Then
                    iStrValue = iObjValue.ToString.ToLower
                Else
                    iStrValue = iObjValue.ToString
                End If
                ' The collection keeps duplicates, so with both flags set the constants " Foo "
                ' and "foo" each add "foo".
                If TrimWhiteSpace Then
                    iStrValue = iStrValue.Trim
                End If
                oStringCollection.Add(iStrValue)
            Next
            Return oStringCollection
        Catch ex As Exception
            Dim Msg As String = String.Format("Error al reflexionar la clase: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function


End Class
End Namespace
