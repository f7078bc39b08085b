''' <summary>
''' Exercises the four typed tables one at a time: Add numbers rows from 0, FindBy looks a row up by
''' that number, typed setters write through to the row the positional indexer returns, and Remove
''' makes the lookup return Nothing. Further tests cover empty columns, the 255-character limit, the
''' read-only key, and the order in which typed change and delete events fire across all four
''' tables.
''' </summary>
Public Class TableTests

    <Fact>
    Public Sub StudentsAreNumberedFoundChangedAndRemoved()
        Dim alumnos = New DataSet28().T_Alumnos
        Dim ana = alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01")
        Dim luis = alumnos.AddT_AlumnosRow("2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "Dirección", "2026-02-02")
        ' The key column auto-increments from 0, so the first two rows receive 0 and 1 in the
        ' order they were added.
        Assert.Equal({0, 1}, {ana.No_Registro, luis.No_Registro})

        Dim found = alumnos.FindByNo_Registro(1)
        ' The getters return the fields in the same order they were passed to AddT_AlumnosRow,
        ' showing the Add parameters map one-to-one onto the columns after the key.
        Assert.Equal({"2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "Dirección", "2026-02-02"},
                     {found.Anio_Electivo, found.Nombre_del_Alumno, found.RNE_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.Registrado_por, found.Fecha_de_Registro})
        found.Curso = "6to"
        ' The indexer is by position; position 1 is also key 1 here only because rows were added
        ' in key order, so the edit made through found shows up there.
        Assert.Equal("6to", alumnos(1).Curso)

        alumnos.RemoveT_AlumnosRow(found)
        ' After removal the key no longer resolves, while the other row remains the same object.
        Assert.Null(alumnos.FindByNo_Registro(1))
        Assert.Same(ana, alumnos.FindByNo_Registro(0))
    End Sub

    <Fact>
    Public Sub BooksAreNumberedFoundChangedAndRemoved()
        Dim inventario = New DataSet28().T_Inventario
        ' Cantidad is a String column, so quantities are passed and compared as text such as "10"
        ' and "4".
        inventario.AddT_InventarioRow("2026", "Álgebra", "Baldor", "Patria", "10", "Matemática", "LIB-001", "Académica", "4to", "A", "Biblioteca", "2026-01-15")
        Dim libro = inventario.AddT_InventarioRow("2026", "Don Quijote", "Cervantes", "Santillana", "5", "Lengua", "LIB-002", "Técnica", "5to", "B", "Dirección", "2026-01-16")
        Assert.Equal(1, libro.No_Registro)

        Dim found = inventario.FindByNo_Registro(1)
        Assert.Equal({"2026", "Don Quijote", "Cervantes", "Santillana", "5", "Lengua", "LIB-002", "Técnica", "5to", "B", "Dirección", "2026-01-16"},
                     {found.Anio_Electivo, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Cantidad, found.Materia, found.Codigo_del_Libro, found.Modalidad, found.Curso, found.Seccion, found.Registrado_por, found.Fecha_de_Registro})
        found.Cantidad = "4"
        Assert.Equal("4", inventario(1).Cantidad)

        inventario.RemoveT_InventarioRow(found)
        Assert.Null(inventario.FindByNo_Registro(1))
        Assert.Equal("Álgebra", inventario.FindByNo_Registro(0).Nombre_del_Libro)
    End Sub

    <Fact>
    Public Sub LoansAreNumberedFoundChangedAndRemoved()
        Dim prestamos = New DataSet28().T_Prestamos
        prestamos.AddT_PrestamosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-03-02")
        ' The loan table names its key No_Prestamo and numbers from 0 like the others, so the
        ' second loan gets 1.
        Dim prestamo = prestamos.AddT_PrestamosRow("2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "LIB-002", "Don Quijote", "Cervantes", "Santillana", "Lengua", "Dirección", "2026-03-03")
        Assert.Equal(1, prestamo.No_Prestamo)

        Dim found = prestamos.FindByNo_Prestamo(1)
        Assert.Equal({"2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "LIB-002", "Don Quijote", "Cervantes", "Santillana", "Lengua", "Dirección", "2026-03-03"},
                     {found.Anio_Electivo, found.Nombre_del_Alumno, found.RNE_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.Codigo_del_Libro, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Materia, found.Entregado_por, found.Fecha_de_Prestamo})
        found.Fecha_de_Prestamo = "2026-03-04"
        Assert.Equal("2026-03-04", prestamos(1).Fecha_de_Prestamo)

        prestamos.RemoveT_PrestamosRow(found)
        Assert.Null(prestamos.FindByNo_Prestamo(1))
        Assert.Equal("Ana Pérez", prestamos.FindByNo_Prestamo(0).Nombre_del_Alumno)
    End Sub

    <Fact>
    Public Sub ReturnsAreNumberedFoundChangedAndRemoved()
        Dim entregas = New DataSet28().T_Entregas
        ' The return table takes Modalidad, Curso and Seccion before RNE_del_Alumno, unlike the
        ' loan table, and the getters below follow that same order.
        entregas.AddT_EntregasRow("2026", "Ana Pérez", "Académica", "4to", "A", "RNE-001", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-04-01")
        Dim entrega = entregas.AddT_EntregasRow("2026", "Luis Gómez", "Técnica", "5to", "B", "RNE-002", "LIB-002", "Don Quijote", "Cervantes", "Santillana", "Lengua", "Dirección", "2026-04-02")
        Assert.Equal(1, entrega.No_Entrega)

        Dim found = entregas.FindByNo_Entrega(1)
        Assert.Equal({"2026", "Luis Gómez", "Técnica", "5to", "B", "RNE-002", "LIB-002", "Don Quijote", "Cervantes", "Santillana", "Lengua", "Dirección", "2026-04-02"},
                     {found.Anio_Electivo, found.Nombre_del_Alumno, found.Modalidad, found.Curso, found.Seccion, found.RNE_del_Alumno, found.Codigo_del_Libro, found.Nombre_del_Libro, found.Nombre_del_Autor, found.Editorial, found.Materia, found.Recibido_por, found.Fecha_de_Entrega})
        found.Recibido_por = "Secretaría"
        Assert.Equal("Secretaría", entregas(1).Recibido_por)

        entregas.RemoveT_EntregasRow(found)
        Assert.Null(entregas.FindByNo_Entrega(1))
        Assert.Equal("Ana Pérez", entregas.FindByNo_Entrega(0).Nombre_del_Alumno)
    End Sub

    <Fact>
    Public Sub EmptyFieldsAnswerNullAndRefuseToBeRead()
        Dim ds As New DataSet28()
        ' NewT_InventarioRow builds a detached row with no field set; adding it gives it key 0
        ' from the auto-increment while every other column stays DBNull.
        Dim libro = ds.T_Inventario.NewT_InventarioRow()
        ds.T_Inventario.AddT_InventarioRow(libro)
        Assert.Equal(0, libro.No_Registro)
        Assert.True(libro.IsCantidadNull())
        ' Reading a DBNull field through its typed getter throws StrongTypingException, whose
        ' message names the column and table and wraps the InvalidCastException from casting
        ' DBNull; test IsCantidadNull first.
        Dim e = Assert.Throws(Of StrongTypingException)(Function() libro.Cantidad)
        Assert.Contains("'Cantidad'", e.Message)
        Assert.Contains("'T_Inventario'", e.Message)
        Assert.IsType(Of InvalidCastException)(e.InnerException)

        Dim prestamo = ds.T_Prestamos.AddT_PrestamosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-03-02")
        Assert.False(prestamo.IsEntregado_porNull())
        ' SetEntregado_porNull clears only that column; the other fields of the same row keep
        ' their values.
        prestamo.SetEntregado_porNull()
        Assert.True(prestamo.IsEntregado_porNull())
        Assert.False(prestamo.IsNombre_del_AlumnoNull())
    End Sub

    <Fact>
    Public Sub FieldsKeepTheLengthAndNumberRules()
        Dim alumnos = New DataSet28().T_Alumnos
        Dim ana = alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01")
        ' Exactly 255 characters is accepted; 256 exceeds the column's MaxLength and throws
        ' ArgumentException.
        ana.Nombre_del_Alumno = New String("a"c, 255)
        Assert.Throws(Of ArgumentException)(Sub() ana.Nombre_del_Alumno = New String("a"c, 256))
        Assert.Throws(Of ArgumentException)(Sub() alumnos.AddT_AlumnosRow("2026", New String("b"c, 256), "RNE-002", "Técnica", "5to", "B", "Secretaría", "2026-02-02"))
        ' The rejected Add leaves no row behind, so the table still holds only the first student.
        Assert.Equal(1, alumnos.Count)
        ' The key column is read-only, so assigning 7 throws ReadOnlyException, the key stays 0
        ' and nothing is found under 7.
        Assert.Throws(Of ReadOnlyException)(Sub() ana.No_Registro = 7)
        Assert.Equal(0, ana.No_Registro)
        Assert.Null(alumnos.FindByNo_Registro(7))
    End Sub

    <Fact>
    Public Sub EveryTableRaisesTypedChangeEvents()
        Dim ds As New DataSet28()
        Dim seen As New List(Of String)
        Dim seenRows As New List(Of DataRow)
        ' Each event records the row's runtime type name, the event kind and the action, plus the
        ' row itself, so both order and identity can be compared afterwards.
        Dim record = Sub(kind As String, row As DataRow, action As DataRowAction)
                         seen.Add(TypeName(row) & " " & kind & " " & action.ToString())
                         seenRows.Add(row)
                     End Sub

        AddHandler ds.T_Alumnos.T_AlumnosRowChanging, Sub(s, e) record("Changing", e.Row, e.Action)
        AddHandler ds.T_Alumnos.T_AlumnosRowChanged, Sub(s, e) record("Changed", e.Row, e.Action)
        AddHandler ds.T_Alumnos.T_AlumnosRowDeleting, Sub(s, e) record("Deleting", e.Row, e.Action)
        AddHandler ds.T_Alumnos.T_AlumnosRowDeleted, Sub(s, e) record("Deleted", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowChanging, Sub(s, e) record("Changing", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowChanged, Sub(s, e) record("Changed", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowDeleting, Sub(s, e) record("Deleting", e.Row, e.Action)
        AddHandler ds.T_Inventario.T_InventarioRowDeleted, Sub(s, e) record("Deleted", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowChanging, Sub(s, e) record("Changing", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowChanged, Sub(s, e) record("Changed", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowDeleting, Sub(s, e) record("Deleting", e.Row, e.Action)
        AddHandler ds.T_Prestamos.T_PrestamosRowDeleted, Sub(s, e) record("Deleted", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowChanging, Sub(s, e) record("Changing", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowChanged, Sub(s, e) record("Changed", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowDeleting, Sub(s, e) record("Deleting", e.Row, e.Action)
        AddHandler ds.T_Entregas.T_EntregasRowDeleted, Sub(s, e) record("Deleted", e.Row, e.Action)

        ' All four Add calls run before the loop, so each table's Changing Add and Changed Add
        ' pair is raised here, in table order, before any edit.
        Dim rows As DataRow() = {
            ds.T_Alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01"),
            ds.T_Inventario.AddT_InventarioRow("2026", "Álgebra", "Baldor", "Patria", "10", "Matemática", "LIB-001", "Académica", "4to", "A", "Biblioteca", "2026-01-15"),
            ds.T_Prestamos.AddT_PrestamosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-03-02"),
            ds.T_Entregas.AddT_EntregasRow("2026", "Ana Pérez", "Académica", "4to", "A", "RNE-001", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-04-01")}
        For Each row In rows
            ' Writing through the untyped string indexer still raises the typed Changing and
            ' Changed events with action Change.
            row("Anio_Electivo") = "2027"
            ' The rows were never accepted, so Delete acts on added rows and raises Deleting then
            ' Deleted with action Delete.
            row.Delete()
        Next

        Dim added = {" Changing Add", " Changed Add"}
        Dim changed = {" Changing Change", " Changed Change", " Deleting Delete", " Deleted Delete"}
        ' The expected list is 4 rows times 2 add events, then 4 rows times 4 edit and delete
        ' events, 24 entries in all; the first two are "T_AlumnosRow Changing Add" and
        ' "T_AlumnosRow Changed Add".
        Assert.Equal(rows.SelectMany(Function(r) added.Select(Function(x) TypeName(r) & x)).Concat(
                     rows.SelectMany(Function(r) changed.Select(Function(x) TypeName(r) & x))), seen)
        ' The same expansion over rows checks that each event handed its handler the very row
        ' object returned by the Add call.
        Assert.Equal(rows.SelectMany(Function(r) added.Select(Function(x) r)).Concat(
                     rows.SelectMany(Function(r) changed.Select(Function(x) r))), seenRows)
    End Sub

End Class
