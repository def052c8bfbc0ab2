' Defines the properties an implementer exposes as documentation: a URL, author, last modifier,
' description, and creation and modification dates.
Namespace Interfaces
Public Interface iDocumentable
    Property UrlDocumentation As String
    Property ProgramadorAutor As String
    Property FechaCreacionFormulario As Date
    Property DescripcionFormulario As String
    Property ProgramadorUltimaModificacion As String
    Property FechaModificacionFormulario As Date

End Interface
End Namespace
