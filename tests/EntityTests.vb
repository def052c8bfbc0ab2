Imports System.Drawing
Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' Ajustes mixes a string, an integer, a boolean, a Color and a TimeSpan so the tests cover the
''' conversion CLS_EntityObject and CLS_Reflection make for each kind of property.
''' </summary>
Public Class Ajustes
    Public Property Nombre As String
    Public Property Copias As Integer
    Public Property Activo As Boolean
    Public Property Fondo As Color
    Public Property Espera As TimeSpan
End Class

Public Class EntityTests

    Private Shared Function Sample() As Ajustes
        Return New Ajustes With {.Nombre = "caja", .Copias = 3, .Activo = True, .Fondo = Color.Red, .Espera = New TimeSpan(1, 30, 0)}
    End Function

    ''' <summary>
    ''' Colours are compared by ToArgb because Color equality also compares the name, and a Color
    ''' rebuilt from an ARGB integer is unnamed, so it would not equal Color.Red.
    ''' </summary>
    Private Shared Sub AssertSame(expected As Ajustes, actual As Ajustes)
        Assert.Equal(expected.Nombre, actual.Nombre)
        Assert.Equal(expected.Copias, actual.Copias)
        Assert.Equal(expected.Activo, actual.Activo)
        Assert.Equal(expected.Fondo.ToArgb(), actual.Fondo.ToArgb())
        Assert.Equal(expected.Espera, actual.Espera)
    End Sub

    <Fact>
    Public Sub ObjectsBecomeRowsAndBack()
        ' FieldMapping sends the property Nombre to the column NAME; properties absent from the
        ' mapping become columns under their own names, as the reads of Fondo and Espera below
        ' show.
        Dim helper As New CLS_EntityObject With {.FieldMapping = New Hashtable From {{"Nombre", "NAME"}}}
        Dim row = helper.GetEntityRow(Sample())
        Assert.Equal("caja", row("NAME"))
        ' A Color is stored as its ARGB integer and a TimeSpan as its text, so 1 hour 30 minutes
        ' becomes "01:30:00".
        Assert.Equal(Color.Red.ToArgb(), row("Fondo"))
        Assert.Equal("01:30:00", row("Espera"))
        ' Copias starts at 9 so the fill must overwrite it with the row's 3.
        Dim filled As New Ajustes With {.Copias = 9}
        helper.FillEntityObject(filled, row)
        AssertSame(Sample(), filled)
        ' With the Copias column gone, FillEntityObject leaves that property as it was instead of
        ' failing, so the 9 survives.
        row.Table.Columns.Remove("Copias")
        filled.Copias = 9
        helper.FillEntityObject(filled, row)
        Assert.Equal(9, filled.Copias)
        ' DBNull cells reset each property to its type's default: False, a Color whose ARGB is 0,
        ' and TimeSpan.Zero.
        row("Activo") = DBNull.Value
        row("Fondo") = DBNull.Value
        row("Espera") = DBNull.Value
        helper.FillEntityObject(filled, row)
        Assert.False(filled.Activo)
        Assert.Equal(0, filled.Fondo.ToArgb())
        Assert.Equal(TimeSpan.Zero, filled.Espera)
    End Sub

    <Fact>
    Public Sub EntityXmlSavesAndLoads()
        Dim dir = FileTests.NewDir()
        Dim saved = Sample()
        ' Save swaps the given extension for .xml, so Ajustes.cfg is written as Ajustes.xml.
        Call New CLS_EntityObject.EntityXml("Ajustes.cfg", dir, "Config", Nothing).Save(saved)
        Assert.True(File.Exists(Path.Combine(dir, "Ajustes.xml")))
        Dim loaded As Object = New Ajustes()
        Call New CLS_EntityObject.EntityXml("Ajustes.cfg", dir, "Config", Nothing).Load(loaded)
        AssertSame(saved, loaded)
        ' Loading from a file that does not exist writes the object's current values out, so the
        ' new Otro.xml holds Nombre nuevo.
        Dim fresh As Object = New Ajustes With {.Nombre = "nuevo"}
        Call New CLS_EntityObject.EntityXml("Otro", dir, Nothing, Nothing).Load(fresh)
        Assert.Contains("<Nombre>nuevo</Nombre>", File.ReadAllText(Path.Combine(dir, "Otro.xml")))
    End Sub

    <Fact>
    Public Sub EntityXmlKeepsTwoTypesInOneFile()
        Dim dir = FileTests.NewDir()
        Dim first As Object = Sample()
        ' Each load against Parametros adds the object's type when it is absent, so an Ajustes
        ' entry and then a Producto entry share one file; the third load must return the stored
        ' Producto values, not a fresh object's defaults.
        Call New CLS_EntityObject.EntityXml("Parametros", dir, Nothing, Nothing).Load(first)
        Dim second As Object = New Producto With {.Clave = "A1", .Precio = 2.5D}
        Call New CLS_EntityObject.EntityXml("Parametros", dir, Nothing, Nothing).Load(second)
        Dim loaded As Object = New Producto()
        Call New CLS_EntityObject.EntityXml("Parametros", dir, Nothing, Nothing).Load(loaded)
        Assert.Equal("A1", CType(loaded, Producto).Clave)
        Assert.Equal(2.5D, CType(loaded, Producto).Precio)
    End Sub

    <Fact>
    Public Sub ReflectionCopiesObjectsAndReadsConstants()
        Dim copy = CType(CLS_Reflection.CopyPropertyValues(Sample()), Ajustes)
        AssertSame(Sample(), copy)
        ' The result's order is not relied on, so the values are sorted before comparing.
        Dim values = CLS_Reflection.GetConstantValueStringCollection(GetType(CLS_ExecutableArguments.ArgumentNames), True, True)
        Assert.Equal({"pass", "urldoc", "usr"}, values.Cast(Of String)().OrderBy(Function(s) s))
        Assert.Throws(Of Exception)(Function() CLS_Reflection.CopyPropertyValues(Nothing))
    End Sub

End Class
