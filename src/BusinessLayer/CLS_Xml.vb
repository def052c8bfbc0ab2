' Provides static and instance helpers that move XML between files, strings, byte arrays and
' objects, plus attribute lookups on a loaded XmlDocument. Reading a file reports failure through
' a ByRef message and returns Nothing. Writing a file, deserializing and serializing instead wrap
' any failure in a new Exception that carries only the original message. The two attribute lookups
' are instance methods, so they need a CLS_Xml object, and both match names ignoring case and take
' the first hit. No state is shared, so members may be called in any order.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace BusinessLayer
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Encapsula funtionalidad de archivos XML. Por ejemplo, serialización y
    ''' deserialización
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class CLS_Xml

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Retorna el xml en string
        ''' </summary>
        ''' <param name="XMLPath">XMLPath</param>
        ''' <returns>Un String con el contenido del XML</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function GetXMLString(ByVal XMLPath As String, Optional ByRef ErrorMessage As String = "") As String
            ' Every failure is caught here and copied into ErrorMessage, including the
            ' missing-file case thrown below, so the caller gets Nothing and must read that
            ' message to learn why.
            Try
                If Not String.IsNullOrEmpty(XMLPath) AndAlso File.Exists(XMLPath) Then
                    Dim doc As New XmlDocument
                    Dim strWriter As New StringWriter
                    Dim xmlWriter As New XmlTextWriter(strWriter)

                    ' A malformed document also ends in the Catch. PreserveWhitespace is left
                    ' False, so the returned text is the parsed document written out again, with
                    ' insignificant whitespace dropped, not the raw file contents.
                    doc.Load(XMLPath)
                    doc.WriteTo(xmlWriter)

                    Return strWriter.ToString()
                Else
                    ' Thrown only to reach the Catch below, so a null, empty or nonexistent path
                    ' becomes this text in ErrorMessage rather than an exception for the caller.
                    Throw New Exception("El archivo no existe o fue eliminado.")
                End If
            Catch ex As Exception
                ErrorMessage = ex.Message
            End Try

            Return Nothing
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Devuelve el XMl String en base al XMl en Bytes
        ''' </summary>
        ''' <param name="XMLBytes">XMLBytes</param>
        ''' <returns>Un string</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function GetXMLString(ByVal XMLBytes() As Byte) As String
            ' Decodes the bytes as UTF-8 without parsing, so text that is not valid XML passes
            ' through unchanged.
            Return New UTF8Encoding().GetString(XMLBytes)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Escribe en XMl el string enviado por parámetros
        ''' </summary>
        ''' <param name="FullFileName">FullFileName</param>
        ''' <param name="XMLString">XMLString</param>
        ''' <returns>Un booleano</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function WriteXMLString(ByVal FullFileName As String, ByVal XMLString As String) As Boolean
            ' The result is True or an exception, never False: any failure is printed to the
            ' console and rethrown as a new Exception whose text includes the original message.
            Try
                Dim doc As New XmlDocument

                ' Trim drops leading whitespace that LoadXml would reject before an XML
                ' declaration. Parsing happens before Save, so malformed text never reaches the
                ' target file.
                doc.LoadXml(XMLString.Trim())
                doc.Save(FullFileName)
                Return True
            Catch ex As Exception
                Dim msg As String = String.Format("Se produjo un error al intentar guardar el archivo. ({0})", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Esta función retorna un atributo dentro de la raiz del documento
        ''' </summary>
        ''' <param name="Document">Documento XML</param>
        ''' <param name="AttributeName">Nombre del atributo a buscar</param>
        ''' <returns>El atributo encontrado o Nothing en caso que no exista</returns>
        ''' -----------------------------------------------------------------------------
        Public Function GetDocumentAttribute(Document As XmlDocument, AttributeName As String) As XmlAttribute
            Dim foundAttribute As XmlAttribute = Nothing

            If Document IsNot Nothing AndAlso Not String.IsNullOrEmpty(AttributeName) Then
                If Document.DocumentElement IsNot Nothing AndAlso Document.DocumentElement.Attributes IsNot Nothing AndAlso Document.DocumentElement.Attributes.Count > 0 Then
                    For Each m_attr As XmlAttribute In Document.DocumentElement.Attributes
                        ' The comparison ignores case and uses the qualified name, so "ID" finds
                        ' id="5", while a prefixed attribute must be asked for with its prefix.
                        If String.Compare(AttributeName, m_attr.Name, True) = 0 Then
                            foundAttribute = m_attr

                            Exit For
                        End If
                    Next
                End If
            Else
                ' A missing attribute gives Nothing, but a Nothing document or an empty name is
                ' treated as an error.
                Throw New ArgumentException("DocumentoXML o AttributeName no pueden ser nulos")
            End If

            Return foundAttribute
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Esta función retorna un atributo de un nodo (etiqueta XML)
        ''' </summary>
        ''' <param name="Document">Documento XML</param>
        ''' <param name="NodeName">Nombre de la etiqueta que posee el atributo buscado</param>
        ''' <param name="AttributeName">Nombre del atributo</param>
        ''' <returns>Valor del atributo. Vacio en caso que no exista la etiqueta o el atributo</returns>
        ''' -----------------------------------------------------------------------------
        Public Function GetAttributeFromNode(Document As XmlDocument, NodeName As String, AttributeName As String) As String
            ' Returned unchanged when the tag or attribute is absent, so a missing attribute looks
            ' the same as one whose value is empty.
            Dim attrValue As String = String.Empty

            If Document IsNot Nothing AndAlso Not String.IsNullOrEmpty(NodeName) AndAlso Not String.IsNullOrEmpty(AttributeName) Then
                ' The tag name must match exactly, including case. Elements come back in document
                ' order and only the first is read, so with two <item> tags the second is ignored.
                Dim nodeList As XmlNodeList = Document.GetElementsByTagName(NodeName)

                If nodeList IsNot Nothing AndAlso nodeList.Count > 0 Then
                    If nodeList.Item(0).Attributes IsNot Nothing AndAlso nodeList.Item(0).Attributes.Count > 0 Then
                        For Each m_attr As XmlAttribute In nodeList.Item(0).Attributes
                            If String.Compare(AttributeName, m_attr.Name, True) = 0 Then
                                attrValue = m_attr.Value

                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                Throw New Exception(String.Format("Alguno de los valores no puede ser nulo. NodeName: {0} - AttributeName: {1}", NodeName, AttributeName))
            End If

            Return attrValue
        End Function

        Public Shared Function XMLScape(ByVal XMLString As String) As String
            Dim escStr As New StringBuilder
            Dim escStrAux As String = String.Empty

            ' A Nothing input throws. Only &, <, > and the double quote are replaced; every other
            ' character is copied unchanged.
            For Each ch As Char In XMLString
                ' For "a<b" the loop appends a, &lt; and b, giving "a&lt;b". Each character is
                ' handled on its own, so text that is already escaped is escaped again: "&lt;"
                ' becomes "&amp;lt;".
                If String.Compare(ch, "&") = 0 Then
                    escStrAux = "&amp;"
                ElseIf String.Compare(ch, "<") = 0 Then
                    escStrAux = "&lt;"
                Else
                    If String.Compare(ch, ">") = 0 Then
                        escStrAux = "&gt;"
                    Else
                        If String.Compare(ch, """") = 0 Then
                            escStrAux = "&quot;"
                        Else
                            escStrAux = ch
                        End If
                    End If
                End If

                escStr.Append(escStrAux)
            Next

            Return escStr.ToString()
        End Function

        Public Shared Function DeserializeXmlIntoObject(ByVal XmlString As String, TargetType As Type) As Object
            Try
                ' A null, empty or whitespace-only string, or a Nothing type, returns Nothing
                ' instead of throwing.
                If Not String.IsNullOrWhiteSpace(XmlString) AndAlso TargetType IsNot Nothing Then
                    ' The string is encoded to UTF-8 bytes so XmlSerializer can read it as a
                    ' stream. The result comes back as Object for the caller to cast to
                    ' TargetType.
                    Using ms As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(XmlString))
                        Dim serializer As New XmlSerializer(TargetType)

                        Return serializer.Deserialize(ms)
                    End Using
                End If

                Return Nothing
            Catch ex As Exception
                ' A root element that does not fit TargetType also ends here, and only its message
                ' is kept.
                Throw New Exception(String.Format("Se produjo un error al intentar cargar el Xml. ({0})", ex.Message))
            End Try
        End Function

        Public Shared Function SerializeObjectIntoXml(ByVal Obj As Object) As String
            Try
                If Obj IsNot Nothing Then
                    Using ms As New MemoryStream
                        Using sw As New StreamWriter(ms, Encoding.UTF8)
                            ' Built from the runtime type, so a derived instance held in a
                            ' base-typed variable is written with its own members and root name.
                            Dim serializer As New XmlSerializer(Obj.GetType)

                            serializer.Serialize(sw, Obj)

                            ' The bytes are copied out while the writer and stream are still open.
                            ' Returning inside both Using blocks still disposes them afterwards.
                            Return Encoding.UTF8.GetString(ms.ToArray)
                        End Using
                    End Using
                End If

                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("Se produjo un error al intentar serializar el objeto recibido como parámetro. ({0})", ex.Message))
            End Try
        End Function
    End Class
End Namespace
