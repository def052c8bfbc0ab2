' Copies an object's public properties to and from a single DataRow by reflection, and stores such
' an object in an XML file. FindFieldMapped resolves each property's column name for both
' directions, and FillEntityObject and GetEntityRow agree on storing Color as an integer ARGB
' value and TimeSpan as text. The nested EntityXml keeps its own helper for the mapping. Its
' PopulateXml settles the folder and file name and reports whether the file exists. Load then
' reads the first row of the object's table or writes the object when none is found, and Save
' always rewrites the file.
Imports System
Imports System.IO
Imports System.Data
Imports System.Reflection
Imports System.Collections
Namespace BusinessLayer
Public Class CLS_EntityObject

#Region "Properties"

    ''' <summary>
    ''' Maps property names to column names; a name that is absent, or that is mapped to Nothing or
    ''' blank text, falls back to the property name itself.
    ''' </summary>
    Public Property FieldMapping As Hashtable

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Properties whose resolved column is not in the row's table keep their current values, and so
    ''' does every property when Row is Nothing.
    ''' </summary>
    Public Sub FillEntityObject(ByRef EntityObject As Object, ByVal Row As DataRow)
        Try
            For Each info As PropertyInfo In EntityObject.GetType.GetProperties()
                Dim fieldName As String = Me.FindFieldMapped(info.Name)
                Dim value As Object

                If fieldName Is Nothing Then fieldName = info.Name
                If Row IsNot Nothing AndAlso Row.Table.Columns.Contains(fieldName) Then
                    Dim pType As Type = info.PropertyType

                    ' Color and TimeSpan are first converted to the storage types GetEntityRow
                    ' gives their columns, Integer and String, then turned back into the property
                    ' type below.
                    Select Case info.PropertyType
                        Case GetType(Color)
                            pType = GetType(Integer)

                        Case GetType(TimeSpan)
                            pType = GetType(String)
                    End Select

                    Dim dataValue As Object = Row(fieldName)
                    ' DBNull becomes an empty string for string targets (and TimeSpan, read as
                    ' TimeSpan.Zero below) and Nothing for the rest, so the conversion gives the
                    ' type's default: False, 0, or the Color of ARGB 0.
                    If IsDBNull(dataValue) Then dataValue = If(pType Is GetType(String), String.Empty, Nothing)
                    ' CTypeDynamic applies Visual Basic conversion rules at run time, so a column
                    ' holding the text "42" can fill an Integer property.
                    value = CTypeDynamic(dataValue, pType)

                    Select Case info.PropertyType
                        Case GetType(String)
                            If (value Is Nothing OrElse IsDBNull(value) OrElse String.IsNullOrEmpty(value)) Then value = String.Empty

                        Case GetType(Boolean)
                            If (value Is Nothing OrElse IsDBNull(value) OrElse String.IsNullOrEmpty(value)) Then value = False

                        Case GetType(Color)
                            ' Rebuilds the color from the value ToArgb wrote, so alpha survives
                            ' the round trip along with red, green and blue.
                            value = Color.FromArgb(value)

                        Case GetType(TimeSpan)
                            ' Parses text written by TimeSpan.ToString, e.g. "01:30:00" back to
                            ' one hour thirty minutes; empty text is TimeSpan.Zero.
                            value = If(String.IsNullOrEmpty(value), TimeSpan.Zero, TimeSpan.Parse(value.ToString()))
                    End Select

                    ' A failure on one property stops the loop; properties already assigned keep
                    ' their new values, and the error is rethrown as a new Exception that carries
                    ' only the original message.
                    info.SetValue(EntityObject, value, Nothing)
                End If
            Next

        Catch ex As Exception
            Throw New Exception(String.Format("Error al llenar datos del objeto de negocio. [{0}]", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Each call creates a new DataTable, adds one column per public property and returns a
    ''' detached row of it; PopulateDataSet later adds that row to its table.
    ''' </summary>
    Public Function GetEntityRow(ByVal EntityObject As Object) As DataRow
        Try
            Dim value As Object
            Dim row As DataRow = New DataTable().NewRow()

            For Each Info As PropertyInfo In EntityObject.GetType().GetProperties()
                Dim fieldName As String = Me.FindFieldMapped(Info.Name)
                Dim pType As Type

                If fieldName Is Nothing Then fieldName = Info.Name
                pType = Info.PropertyType

                Select Case Info.PropertyType
                    Case GetType(Color)
                        pType = GetType(Integer)

                    Case GetType(TimeSpan)
                        pType = GetType(String)
                End Select

                ' If two properties map to the same column, the column keeps the first property's
                ' type and the later property's value overwrites the earlier one.
                If Not row.Table.Columns.Contains(fieldName) Then row.Table.Columns.Add(fieldName, pType)
                value = Info.GetValue(EntityObject, Nothing)

                Select Case Info.PropertyType
                    Case GetType(String)
                        If (value Is Nothing OrElse IsDBNull(value) OrElse String.IsNullOrEmpty(value)) Then value = String.Empty

                    Case GetType(Color)
                        value = value.ToArgb()

                    Case GetType(TimeSpan)
                        ' TimeSpan.ToString gives the hh:mm:ss form, with days or fractions when
                        ' present, which TimeSpan.Parse reads back in FillEntityObject.
                        value = value.ToString()
                End Select

                row(fieldName) = value
            Next

            Return row
        Catch ex As Exception
            Throw New Exception(String.Format("Error al obtener fila a partir de objeto de negocio: [{0}]", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no mapping, when the name is Nothing or blank, when the key is
    ''' absent, or when the mapped value is blank; key lookup follows the Hashtable's own comparer.
    ''' </summary>
    Public Function FindFieldMapped(ByVal FieldName As String) As String
        Try
            If (Me.FieldMapping IsNot Nothing AndAlso
               FieldName IsNot Nothing AndAlso
               Not String.IsNullOrEmpty(FieldName.Trim()) AndAlso
               Me.FieldMapping.ContainsKey(FieldName)) Then

                Dim mapped As String = Me.FieldMapping(FieldName)
                If (mapped IsNot Nothing AndAlso Not String.IsNullOrEmpty(mapped.Trim)) Then Return mapped
            End If

            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("Error al buscar Mapeo de Campo. [{0}]", ex.Message))
        End Try
    End Function

#End Region

#Region "Inner Classes"

    ''' <summary>
    ''' Persists one object as the first row of a table, named by TableName or else by the object's
    ''' type, inside an XML file.
    ''' </summary>
    Public Class EntityXml

#Region "FIELDS"

        Private _entityObjectHelper As New CLS_EntityObject
        Private _filePath As String
        Private _fileName As String
        Private _fullFileName As String
        Private _tableName As String
        Private _dataSetName As String
        Private _entityDataSet As DataSet

#End Region

#Region "CONSTRUCTORS"

        ''' <summary>
        ''' With no arguments, PopulateXml settles on Parametros.xml in the current directory and
        ''' creates that directory if needed.
        ''' </summary>
        Public Sub New()
            Me.PopulateXml()
        End Sub

        Public Sub New(ByVal FileName As String, ByVal FilePath As String, ByVal DataSetName As String, ByVal TableName As String)
            Me._fileName = FileName
            Me._filePath = FilePath
            Me._tableName = TableName
            Me._dataSetName = DataSetName
            Me.PopulateXml()
        End Sub

#End Region

#Region "PROPERTIES"

        Public ReadOnly Property FilePath As String
            Get
                Return Me._filePath
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return Me._fileName
            End Get
        End Property

        Public ReadOnly Property TableName As String
            Get
                Return Me._tableName
            End Get
        End Property

        Public ReadOnly Property DataSetName As String
            Get
                Return Me._dataSetName
            End Get
        End Property

        Public ReadOnly Property FullFileName As String
            Get
                Return Me._fullFileName
            End Get
        End Property

        ''' <summary>
        ''' Replaced by the DataSet built in each Load or Save.
        ''' </summary>
        Public ReadOnly Property EntityDataSet As DataSet
            Get
                Return Me._entityDataSet
            End Get
        End Property

        Public Property FieldMapping As Hashtable
            Get
                Return Me._entityObjectHelper.FieldMapping
            End Get

            Set(value As Hashtable)
                Me._entityObjectHelper.FieldMapping = value
            End Set
        End Property

#End Region

#Region "METHODS"

        ''' <summary>
        ''' When the file or the object's row is missing, the object's current property values are
        ''' written to the file, so they become the stored defaults.
        ''' </summary>
        Public Sub Load(ByRef EntityObject As Object)
            ' A blank DataSetName falls back to the file name as given, extension included.
            If (Me._dataSetName Is Nothing OrElse String.IsNullOrEmpty(Me._dataSetName.Trim)) Then Me._dataSetName = Me._fileName
            Dim ds As New DataSet(Me._dataSetName)

            Try
                If Not Me.PopulateXml() Then
                    'Escribe Objeto al XML
                    Me.PopulateDataSet(EntityObject, ds)
                Else
                    'Lee campos de objeto
                    ds.ReadXml(Me._fullFileName)

                    ' For example, an instance of a class named Settings uses the table Settings
                    ' unless a TableName was given.
                    If (Me._tableName Is Nothing OrElse String.IsNullOrEmpty(Me._tableName)) Then Me._tableName = EntityObject.GetType().Name

                    If ds IsNot Nothing Then
                        If (ds.Tables.Count > 0 AndAlso ds.Tables.Contains(Me._tableName) AndAlso ds.Tables(Me._tableName).Rows.Count > 0) Then
                            ' Reads the first row of this object's table in the file.
                            Me._entityObjectHelper.FillEntityObject(EntityObject, ds.Tables(Me._tableName).Rows(0))
                        Else
                            'Si aún no existe, escribe Objeto al XML
                            Me.PopulateDataSet(EntityObject, ds)
                        End If
                    Else
                        Throw New Exception("No se encontró archivo XML de parámetros del sistema.")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al leer objeto XML. [{0}]", ex.Message))
            Finally
                ' Runs on success and failure alike: the previous DataSet is disposed and replaced
                ' by this call's one, which is then disposed as well.
                If Me._entityDataSet IsNot Nothing Then Me._entityDataSet.Dispose()
                Me._entityDataSet = ds
                ds.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Writes a DataSet holding only this object's table, so the file ends up with that one
        ''' table whatever it held before.
        ''' </summary>
        Public Sub Save(ByVal EntityObject As Object)
            If (Me._dataSetName Is Nothing OrElse String.IsNullOrEmpty(Me._dataSetName.Trim)) Then Me._dataSetName = Me._fileName
            Dim ds As New DataSet(Me._dataSetName)

            Try
                Me.PopulateXml()
                Me.PopulateDataSet(EntityObject, ds)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al guardar objeto XML. [{0}]", ex.Message))
            Finally
                If Me._entityDataSet IsNot Nothing Then Me._entityDataSet.Dispose()
                Me._entityDataSet = ds
                ds.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Fills TableName from the object's type when it is blank, so later Loads look for the
        ''' same table name.
        ''' </summary>
        Private Sub PopulateDataSet(ByVal EntityObject As Object, ByRef DataSet As DataSet)
            Try
                'Obtiene nombre de tabla
                If (Me._tableName Is Nothing OrElse String.IsNullOrEmpty(Me._tableName)) Then Me._tableName = EntityObject.GetType().Name
                Dim row As DataRow = Me._entityObjectHelper.GetEntityRow(EntityObject)

                'Crea Tabla y Registro con Objeto
                row.Table.TableName = Me._tableName
                ' The row is added to the table it was created from, and that table, renamed,
                ' becomes part of the given DataSet.
                row.Table.Rows.Add(row)
                DataSet.Tables.Add(row.Table)

                'Escribe Archivo XML.
                If (Not System.IO.File.Exists(Me._fullFileName)) Then System.IO.File.Create(Me._fullFileName).Close()
                DataSet.WriteXml(Me._fullFileName)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al guardar objeto XML. [{0}]", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when the resolved XML file already exists; along the way it fills a
        ''' blank FilePath and FileName and creates the folder.
        ''' </summary>
        Private Function PopulateXml() As Boolean
            Try
                If (Me._filePath Is Nothing OrElse String.IsNullOrEmpty(Me._filePath)) Then Me._filePath = Environment.CurrentDirectory
                If (Me._fileName Is Nothing OrElse String.IsNullOrEmpty(Me._fileName)) Then Me._fileName = "Parametros.xml"

                ' The extension is forced to .xml: a FileName of "Config.ini" in folder Data gives
                ' Data\Config.xml.
                Me._fullFileName = Path.Combine(Me._filePath, String.Format("{0}.xml", Path.GetFileNameWithoutExtension(Me._fileName)))
                If (Not Directory.Exists(Me._filePath)) Then Directory.CreateDirectory(Me._filePath)

                Return File.Exists(Me._fullFileName)
            Catch ex As Exception
                Throw New Exception(String.Format("Error al poblar registros XML. [{0}]", ex.Message))
            End Try
        End Function

#End Region

    End Class

#End Region

End Class
End Namespace
