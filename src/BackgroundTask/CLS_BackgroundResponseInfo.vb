' Holds the status, messages and one typed result of a background operation, with room for a SQL
' step, dictionary entries and arbitrary objects. The constructor leaves each string empty and
' TableValue as an empty DataTable, so those can be read at once. The collection and object
' properties start as Nothing.
Namespace BackgroundTask
    Public Class CLS_BackgroundResponseInfo

#Region "PROPIEDADES"

        Public Property IsProcessing As Boolean
        Public Property MssgGral As String
        Public Property MssgDet As String
        Public Property MssgError As String

        Public Property StrValue As String
        Public Property IntValue As Integer
        Public Property DoubleValue As Double
        Public Property DecimalValue As Decimal
        Public Property BoolValue As Boolean
        Public Property TableValue As DataTable

        Public Property StepSQL As StepSQLType
        Public Property StepCustom As String

        ''' <summary>
        ''' StepSQL starts as None in the constructor until a caller sets one of the SQL phases.
        ''' </summary>
        Public Enum StepSQLType
            None
            Selecting
            Inserting
            Updating
            Deleting
        End Enum

        Public Property DictionaryPair As DictionaryEntry

        Public Property DictionaryList As List(Of DictionaryEntry)

        Public Property Obj As Object
        Public Property ObjList As List(Of Object)

#End Region

        ''' <summary>
        ''' Assigning Nothing to the numeric and Boolean properties gives their defaults, 0 and
        ''' False. DictionaryList and ObjList stay Nothing, so a caller must create a list before
        ''' adding to it.
        ''' </summary>
        Sub New()
            Me.IsProcessing = False
            Me.MssgGral = String.Empty
            Me.MssgDet = String.Empty
            Me.MssgError = String.Empty
            Me.StrValue = String.Empty
            Me.IntValue = Nothing
            Me.DoubleValue = Nothing
            Me.DecimalValue = Nothing
            Me.BoolValue = Nothing
            Me.TableValue = New DataTable()
            Me.StepSQL = StepSQLType.None
            Me.DictionaryPair = Nothing
            Me.DictionaryList = Nothing
            Me.Obj = Nothing
            Me.ObjList = Nothing
        End Sub

    End Class
End Namespace
