''' <summary>
''' Checks DataSet15 and its four typed tables. The checks cover key numbering and lookup, both ways
''' of adding rows, null fields, row events, each XML and formatter round trip, schema registration,
''' key constraints and the text length limit. Filled builds a shared fixture with known keys, and
''' AssertHoldsFilled reads back one field per table by key, so any copy or round trip can be
''' checked the same way.
''' </summary>
Public Class DataSet15Tests

    ''' <summary>
    ''' Keys are handed out in insertion order from 0. Ana gets student 0, Luis gets 1, and the
    ''' book, loan and return each get 0. Both AssertHoldsFilled and the tests below depend on those
    ''' numbers.
    ''' </summary>
    Private Shared Function Filled() As DataSet15
        Dim ds As New DataSet15()
        ds.T_Alumnos.AddT_AlumnosRow("2026", "Ana Rojas", "RNE-101", "Media", "3", "A", "Marta", "2026-03-02")
        ds.T_Alumnos.AddT_AlumnosRow("2026", "Luis Vera", "RNE-102", "Tecnica", "4", "B", "Marta", "2026-03-03")
        ds.T_Inventario.AddT_InventarioRow("2026", "Rayuela", "Julio Cortazar", "Sudamericana", "3", "Lengua", "L-7", "Media", "3", "A", "Marta", "2026-03-01")
        ds.T_Prestamos.AddT_PrestamosRow("2026", "Luis Vera", "RNE-102", "Tecnica", "4", "B", "L-7", "Rayuela", "Julio Cortazar", "Sudamericana", "Lengua", "Marta", "2026-04-10")
        ds.T_Entregas.AddT_EntregasRow("2026", "Luis Vera", "Tecnica", "4", "B", "RNE-102", "L-7", "Rayuela", "Julio Cortazar", "Sudamericana", "Lengua", "Pedro", "2026-04-24")
        Return ds
    End Function

    Private Shared Sub AssertHoldsFilled(ds As DataSet15)
        ' Key 1 is the second student added, which proves the numbering follows insertion order.
        Assert.Equal("Luis Vera", ds.T_Alumnos.FindByNo_Registro(1).Nombre_del_Alumno)
        Assert.Equal("Rayuela", ds.T_Inventario.FindByNo_Registro(0).Nombre_del_Libro)
        Assert.Equal("Marta", ds.T_Prestamos.FindByNo_Prestamo(0).Entregado_por)
        Assert.Equal("2026-04-24", ds.T_Entregas.FindByNo_Entrega(0).Fecha_de_Entrega)
    End Sub

    <Fact>
    Public Sub StudentsAreNumberedFoundAndRemoved()
        Dim ds = Filled()
        Dim ana = ds.T_Alumnos.FindByNo_Registro(0)
        Dim luis = ds.T_Alumnos.FindByNo_Registro(1)
        Assert.Equal(New String() {"2026", "Luis Vera", "RNE-102", "Tecnica", "4", "B", "Marta", "2026-03-03"},
                     New String() {luis.Anio_Electivo, luis.Nombre_del_Alumno, luis.RNE_del_Alumno, luis.Modalidad, luis.Curso, luis.Seccion, luis.Registrado_por, luis.Fecha_de_Registro})
        ' The third student gets 2, the next number after 0 and 1.
        Assert.Equal(2, ds.T_Alumnos.AddT_AlumnosRow("2026", "Eva Paz", "RNE-103", "Media", "1", "C", "Marta", "2026-03-04").No_Registro)
        ' Looking up an unused key returns Nothing rather than throwing.
        Assert.Null(ds.T_Alumnos.FindByNo_Registro(3))
        ' Removing Ana does not renumber the rest. Key 0 becomes empty, and Luis keeps key 1 as
        ' the very same row object.
        ds.T_Alumnos.RemoveT_AlumnosRow(ana)
        Assert.Null(ds.T_Alumnos.FindByNo_Registro(0))
        Assert.Same(luis, ds.T_Alumnos.FindByNo_Registro(1))
    End Sub

    <Fact>
    Public Sub BooksAddedEitherWayAreFound()
        Dim ds As New DataSet15()
        ' NewT_InventarioRow returns a row that is not yet in the table, so its fields can be set
        ' one by one before it is added.
        Dim libro = ds.T_Inventario.NewT_InventarioRow()
        libro.Anio_Electivo = "2026"
        libro.Nombre_del_Libro = "Ficciones"
        libro.Nombre_del_Autor = "Jorge Luis Borges"
        libro.Editorial = "Sur"
        libro.Cantidad = "5"
        libro.Materia = "Lengua"
        libro.Codigo_del_Libro = "L-1"
        libro.Modalidad = "Media"
        libro.Curso = "5"
        libro.Seccion = "A"
        libro.Registrado_por = "Marta"
        libro.Fecha_de_Registro = "2026-02-20"
        ds.T_Inventario.AddT_InventarioRow(libro)
        ds.T_Inventario.AddT_InventarioRow("2026", "Rayuela", "Julio Cortazar", "Sudamericana", "3", "Lengua", "L-7", "Tecnica", "3", "B", "Pedro", "2026-03-01")
        ' ItemArray shows the key as column 0 with the value 0, followed by the other columns in
        ' the same order as the parameters of AddT_InventarioRow.
        Assert.Equal(New Object() {0, "2026", "Ficciones", "Jorge Luis Borges", "Sur", "5", "Lengua", "L-1", "Media", "5", "A", "Marta", "2026-02-20"},
                     ds.T_Inventario.FindByNo_Registro(0).ItemArray)
        Dim rayuela = ds.T_Inventario.FindByNo_Registro(1)
        Assert.Equal(New String() {"2026", "Rayuela", "Julio Cortazar", "Sudamericana", "3", "Lengua", "L-7", "Tecnica", "3", "B", "Pedro", "2026-03-01"},
                     New String() {rayuela.Anio_Electivo, rayuela.Nombre_del_Libro, rayuela.Nombre_del_Autor, rayuela.Editorial, rayuela.Cantidad, rayuela.Materia, rayuela.Codigo_del_Libro, rayuela.Modalidad, rayuela.Curso, rayuela.Seccion, rayuela.Registrado_por, rayuela.Fecha_de_Registro})
    End Sub

    <Fact>
    Public Sub LoansAreFoundByTheirNumber()
        Dim ds = Filled()
        ' A second loan added after the fixture's loan 0 gets number 1.
        ds.T_Prestamos.AddT_PrestamosRow("2026", "Ana Rojas", "RNE-101", "Media", "3", "A", "L-1", "Ficciones", "Jorge Luis Borges", "Sur", "Lengua", "Pedro", "2026-04-12")
        Dim prestamo = ds.T_Prestamos.FindByNo_Prestamo(1)
        Assert.Equal(New String() {"2026", "Ana Rojas", "RNE-101", "Media", "3", "A", "L-1", "Ficciones", "Jorge Luis Borges", "Sur", "Lengua", "Pedro", "2026-04-12"},
                     New String() {prestamo.Anio_Electivo, prestamo.Nombre_del_Alumno, prestamo.RNE_del_Alumno, prestamo.Modalidad, prestamo.Curso, prestamo.Seccion, prestamo.Codigo_del_Libro, prestamo.Nombre_del_Libro, prestamo.Nombre_del_Autor, prestamo.Editorial, prestamo.Materia, prestamo.Entregado_por, prestamo.Fecha_de_Prestamo})
        Assert.Equal("Luis Vera", ds.T_Prestamos.FindByNo_Prestamo(0).Nombre_del_Alumno)
    End Sub

    <Fact>
    Public Sub ReturnsAreFoundByTheirNumber()
        Dim ds = Filled()
        ' The arguments follow the return-table order, with the RNE after Seccion.
        ds.T_Entregas.AddT_EntregasRow("2026", "Ana Rojas", "Media", "3", "A", "RNE-101", "L-1", "Ficciones", "Jorge Luis Borges", "Sur", "Lengua", "Marta", "2026-05-02")
        Dim entrega = ds.T_Entregas.FindByNo_Entrega(1)
        Assert.Equal(New String() {"2026", "Ana Rojas", "Media", "3", "A", "RNE-101", "L-1", "Ficciones", "Jorge Luis Borges", "Sur", "Lengua", "Marta", "2026-05-02"},
                     New String() {entrega.Anio_Electivo, entrega.Nombre_del_Alumno, entrega.Modalidad, entrega.Curso, entrega.Seccion, entrega.RNE_del_Alumno, entrega.Codigo_del_Libro, entrega.Nombre_del_Libro, entrega.Nombre_del_Autor, entrega.Editorial, entrega.Materia, entrega.Recibido_por, entrega.Fecha_de_Entrega})
        Assert.Equal("Pedro", ds.T_Entregas.FindByNo_Entrega(0).Recibido_por)
    End Sub

    <Fact>
    Public Sub EmptyFieldsReadAsNullAndRefuseTheirTypedValue()
        Dim ds = Filled()
        ' Only the student name is set, so every other field of this loan stays null once added.
        Dim prestamo = ds.T_Prestamos.NewT_PrestamosRow()
        prestamo.Nombre_del_Alumno = "Ana Rojas"
        ds.T_Prestamos.AddT_PrestamosRow(prestamo)
        Assert.True(prestamo.IsEntregado_porNull())
        ' Reading a null field through its typed property throws instead of returning a value, and
        ' the message names both the column and the table. CObj makes the lambda call the getter.
        Dim refused = Assert.Throws(Of StrongTypingException)(Function() CObj(prestamo.Entregado_por))
        Assert.Contains("'Entregado_por' in table 'T_Prestamos'", refused.Message)
        Dim entrega = ds.T_Entregas.FindByNo_Entrega(0)
        Assert.False(entrega.IsRecibido_porNull())
        ' A field that held a value can be set back to null, and it then behaves like a field that
        ' was never set.
        entrega.SetRecibido_porNull()
        Assert.True(entrega.IsRecibido_porNull())
        Assert.Throws(Of StrongTypingException)(Function() CObj(entrega.Recibido_por))
    End Sub

    <Fact>
    Public Sub EachTableReportsItsTypedRowChanges()
        Dim ds As New DataSet15()
        Dim seen As New List(Of String)
        ' Each record holds the typed row's class name, the event kind and the action. The
        ' expected list assumes each row class is named after its table plus "Row".
        Dim note = Sub(kind As String, row As DataRow, action As DataRowAction) seen.Add(String.Join(" ", row.GetType().Name, kind, action))
        AddHandler ds.T_Alumnos.T_AlumnosRowChanging, Sub(s, e) note("Changing", e.Row, e.Action)
        AddHandler ds.T_Alumnos.T_AlumnosRowChanged, Sub(s, e) note("Changed", e.Row, e.Action)
        AddHandler ds.T_Alumnos.T_AlumnosRowDeleting, Sub(s, e) note("Deleting", e.Row, e.Action)
        AddHandler ds.T_Alumnos.T_AlumnosRowDeleted, Sub(s, e) note("Deleted", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowChanging, Sub(s, e) note("Changing", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowChanged, Sub(s, e) note("Changed", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowDeleting, Sub(s, e) note("Deleting", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowDeleted, Sub(s, e) note("Deleted", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowChanging, Sub(s, e) note("Changing", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowChanged, Sub(s, e) note("Changed", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowDeleting, Sub(s, e) note("Deleting", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowDeleted, Sub(s, e) note("Deleted", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowChanging, Sub(s, e) note("Changing", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowChanged, Sub(s, e) note("Changed", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowDeleting, Sub(s, e) note("Deleting", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowDeleted, Sub(s, e) note("Deleted", e.Row, e.Action)
        Dim expected As New List(Of String)
        ' The expected list is built in the same loop that fires the events, so both follow the
        ' same table order.
        For Each table As DataTable In ds.Tables
            Dim row = table.NewRow()
            ' Adding the row fires the Add events, and setting a column on the added row fires the
            ' Change events. Delete then fires the Delete events, giving six records per table.
            ' Anio_Electivo exists in all four tables.
            table.Rows.Add(row)
            row("Anio_Electivo") = "2027"
            row.Delete()
            For Each happened In {"Changing Add", "Changed Add", "Changing Change", "Changed Change", "Deleting Delete", "Deleted Delete"}
                expected.Add(table.TableName & "Row " & happened)
            Next
        Next
        Assert.Equal(expected, seen)
    End Sub

    <Fact>
    Public Sub SavedXmlReloadsAndClonesKeepTheTypedTables()
        Dim ds = Filled()
        Dim xml As New StringWriter()
        ' The schema is written inline so that ReadXml can rebuild rows into a fresh DataSet15.
        ds.WriteXml(xml, XmlWriteMode.WriteSchema)
        Dim reloaded As New DataSet15()
        reloaded.ReadXml(New StringReader(xml.ToString()))
        AssertHoldsFilled(reloaded)
        ' Clone copies the typed tables without their rows, and Merge then brings the fixture's
        ' rows into the copy.
        Dim copy = CType(ds.Clone(), DataSet15)
        Assert.Empty(copy.T_Alumnos)
        copy.Merge(ds)
        AssertHoldsFilled(copy)
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub XmlSerializerRoundTripKeepsTheTypedTables(mode As SchemaSerializationMode)
        Dim ds = Filled()
        ' Both schema modes must round-trip through XmlSerializer.
        ds.SchemaSerializationMode = mode
        Dim serializer As New XmlSerializer(GetType(DataSet15))
        Dim xml As New StringWriter()
        serializer.Serialize(xml, ds)
        AssertHoldsFilled(CType(serializer.Deserialize(New StringReader(xml.ToString())), DataSet15))
    End Sub

    <Fact>
    Public Sub XmlSerializerRoundTripKeepsATypedTableAlone()
        ' Copy detaches one typed table so that it can be serialized on its own.
        Dim table = CType(Filled().T_Alumnos.Copy(), DataSet15.T_AlumnosDataTable)
        Dim serializer As New XmlSerializer(GetType(DataSet15.T_AlumnosDataTable))
        Dim xml As New StringWriter()
        serializer.Serialize(xml, table)
        Dim back = CType(serializer.Deserialize(New StringReader(xml.ToString())), DataSet15.T_AlumnosDataTable)
        Assert.Equal("Luis Vera", back.FindByNo_Registro(1).Nombre_del_Alumno)
    End Sub

    <Fact>
    Public Sub TypedSchemasJoinASchemaSetOnce()
        Dim schemas As New XmlSchemaSet()
        ' The data set schema is requested twice, then each table's schema once more. The set
        ' still ends with a single schema, so repeated calls do not add duplicates.
        DataSet15.GetTypedDataSetSchema(schemas)
        DataSet15.GetTypedDataSetSchema(schemas)
        DataSet15.T_AlumnosDataTable.GetTypedTableSchema(schemas)
        DataSet15.T_EntregasDataTable.GetTypedTableSchema(schemas)
        DataSet15.T_InventarioDataTable.GetTypedTableSchema(schemas)
        DataSet15.T_PrestamosDataTable.GetTypedTableSchema(schemas)
        Assert.Equal(1, schemas.Count)
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub FormatterPathRestoresTheTypedTables(mode As SchemaSerializationMode)
        Dim ds = Filled()
        ds.SchemaSerializationMode = mode
        Dim info As New SerializationInfo(GetType(DataSet15), New FormatterConverter())
        Dim context As New StreamingContext(StreamingContextStates.All)
        ' This mimics a formatter. GetObjectData fills the info, then the non-public constructor
        ' that takes SerializationInfo and StreamingContext is called by reflection to rebuild the
        ' data set.
        ds.GetObjectData(info, context)
        Dim restored = Activator.CreateInstance(GetType(DataSet15), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {info, context}, Nothing)
        AssertHoldsFilled(CType(restored, DataSet15))
    End Sub

    <Fact>
    Public Sub KeysAreReadOnlyAndUnique()
        Dim ds = Filled()
        ' The typed key property refuses writes on a row that is in the table.
        Assert.Throws(Of ReadOnlyException)(Sub() ds.T_Alumnos.FindByNo_Registro(0).No_Registro = 7)
        For Each table As DataTable In ds.Tables
            ' Column 0 is the key in every table, and it is read-only there too.
            Assert.Throws(Of ReadOnlyException)(Sub() table.Rows(0)(0) = 7)
            Dim taken = table.NewRow()
            ' The new row is still detached, so its key accepts a value. Adding it then clashes
            ' with the fixture's row 0 and raises ConstraintException.
            taken(0) = 0
            Assert.Throws(Of ConstraintException)(Sub() table.Rows.Add(taken))
        Next
    End Sub

    <Fact>
    Public Sub TextsAreKeptToTwoHundredFiftyFiveCharacters()
        Dim ds As New DataSet15()
        For Each table As DataTable In ds.Tables
            Dim row = table.NewRow()
            ' The empty row can be added because only the key is filled in, by the table.
            table.Rows.Add(row)
            For Each column As DataColumn In table.Columns
                ' Every text column accepts 255 characters and rejects 256 with an
                ' ArgumentException. Columns that are not text are skipped.
                If column.DataType Is GetType(String) Then
                    row(column) = New String("x"c, 255)
                    Assert.Throws(Of ArgumentException)(Sub() row(column) = New String("x"c, 256))
                End If
            Next
        Next
    End Sub
End Class
