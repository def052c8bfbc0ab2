Namespace Data
''' <summary>
''' Typed DataSet of general-purpose tables: value/description pairs (number formats) and the
''' field definitions of a database table (SqlHelper.CreateTable and VerifyTableDefinition).
''' </summary>
Partial Public Class GeneralTables
    Inherits DataSet

    ''' <summary>
    ''' Both tables are created here, so the two properties below find them on every new instance.
    ''' </summary>
    Public Sub New()
        DataSetName = "GeneralTables"
        Tables.Add(New ValueDescriptionDataTableDataTable())
        Tables.Add(New DatabaseSchemaDataTable())
    End Sub

    Public ReadOnly Property ValueDescriptionDataTable As ValueDescriptionDataTableDataTable
        Get
            ' The name must match the one passed to MyBase.New in the table's constructor.
            Return CType(Tables("ValueDescriptionDataTable"), ValueDescriptionDataTableDataTable)
        End Get
    End Property

    Public ReadOnly Property DatabaseSchema As DatabaseSchemaDataTable
        Get
            Return CType(Tables("DatabaseSchema"), DatabaseSchemaDataTable)
        End Get
    End Property

    ''' <summary>
    ''' Two string columns with no key or constraint, so duplicate values are accepted.
    ''' </summary>
    Public Class ValueDescriptionDataTableDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ValueDescriptionDataTable")
            Columns.Add("Value", GetType(String))
            Columns.Add("Description", GetType(String))
        End Sub

        ''' <summary>
        ''' NewRow goes through the NewRowFromBuilder override, so the cast succeeds; the row joins
        ''' the table only on Rows.Add.
        ''' </summary>
        Public Function NewValueDescriptionDataTableRow() As ValueDescriptionDataTableRow
            Return CType(NewRow(), ValueDescriptionDataTableRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New ValueDescriptionDataTableRow(builder)
        End Function

        ''' <summary>
        ''' DataTable uses this type to build the typed arrays it returns, for example from Select.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ValueDescriptionDataTableRow)
        End Function
    End Class

    Public Class ValueDescriptionDataTableRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Value As String
            Get
                ' These columns have no default, so reading Value or Description before it is set
                ' meets DBNull, and CStr throws InvalidCastException.
                Return CStr(Me("Value"))
            End Get
            Set(value As String)
                Me("Value") = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return CStr(Me("Description"))
            End Get
            Set(value As String)
                Me("Description") = value
            End Set
        End Property
    End Class

    Public Class DatabaseSchemaDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("DatabaseSchema")
            Columns.Add("FieldName", GetType(String))
            Columns.Add("SQLTypeName", GetType(String))
            ' Until they are set, a new schema row reads as non-identity and nullable, with an
            ' empty default and an empty initialization query.
            Columns.Add("IsIdentity", GetType(Boolean)).DefaultValue = False
            Columns.Add("AllowNull", GetType(Boolean)).DefaultValue = True
            Columns.Add("DefaultValue", GetType(String)).DefaultValue = String.Empty
            Columns.Add("InitializeQuery", GetType(String)).DefaultValue = String.Empty
        End Sub

        Public Function NewDatabaseSchemaRow() As DatabaseSchemaRow
            Return CType(NewRow(), DatabaseSchemaRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New DatabaseSchemaRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(DatabaseSchemaRow)
        End Function
    End Class

    Public Class DatabaseSchemaRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property FieldName As String
            Get
                ' Unlike ValueDescriptionDataTableRow, a null text field reads as an empty string
                ' here instead of throwing.
                Return If(IsNull("FieldName"), String.Empty, CStr(Me("FieldName")))
            End Get
            Set(value As String)
                Me("FieldName") = value
            End Set
        End Property

        Public Property SQLTypeName As String
            Get
                Return If(IsNull("SQLTypeName"), String.Empty, CStr(Me("SQLTypeName")))
            End Get
            Set(value As String)
                Me("SQLTypeName") = value
            End Set
        End Property

        Public Property IsIdentity As Boolean
            Get
                ' The column default is False, but a DBNull stored explicitly would make CBool
                ' throw; the same holds for AllowNull.
                Return CBool(Me("IsIdentity"))
            End Get
            Set(value As Boolean)
                Me("IsIdentity") = value
            End Set
        End Property

        Public Property AllowNull As Boolean
            Get
                Return CBool(Me("AllowNull"))
            End Get
            Set(value As Boolean)
                Me("AllowNull") = value
            End Set
        End Property

        Public Property DefaultValue As String
            Get
                Return If(IsNull("DefaultValue"), String.Empty, CStr(Me("DefaultValue")))
            End Get
            Set(value As String)
                Me("DefaultValue") = value
            End Set
        End Property

        Public Property InitializeQuery As String
            Get
                Return If(IsNull("InitializeQuery"), String.Empty, CStr(Me("InitializeQuery")))
            End Get
            Set(value As String)
                Me("InitializeQuery") = value
            End Set
        End Property
    End Class

End Class
End Namespace
