''' <summary>
''' Builds a small library data set in memory, saves it as an XML file that embeds its schema, then
''' loads that file into a fresh DataSet28 and prints each row. The loan and return rows are filled
''' by copying field values from the first student row and the first book row, so they hold text
''' copies rather than links to those rows.
''' </summary>
Module Program

    Sub Main(args As String())
        ' The first command-line argument, if given, names the output file; otherwise the file
        ' lands in the working directory.
        Dim path = If(args.Length > 0, args(0), "biblioteca.xml")
        Dim ds As New DataSet28()

        Dim ana = ds.T_Alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01")
        ds.T_Alumnos.AddT_AlumnosRow("2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "Secretaría", "2026-02-02")
        Dim libro = ds.T_Inventario.AddT_InventarioRow("2026", "Álgebra", "Baldor", "Patria", "10", "Matemática", "LIB-001", "Académica", "4to", "A", "Biblioteca", "2026-01-15")
        ds.T_Inventario.AddT_InventarioRow("2026", "Don Quijote", "Cervantes", "Santillana", "5", "Lengua", "LIB-002", "Técnica", "5to", "B", "Biblioteca", "2026-01-16")

        ds.T_Prestamos.AddT_PrestamosRow(ana.Anio_Electivo, ana.Nombre_del_Alumno, ana.RNE_del_Alumno, ana.Modalidad, ana.Curso, ana.Seccion,
                                         libro.Codigo_del_Libro, libro.Nombre_del_Libro, libro.Nombre_del_Autor, libro.Editorial, libro.Materia, "Biblioteca", "2026-03-02")
        ' The return call takes Modalidad, Curso and Seccion before RNE_del_Alumno, unlike the
        ' loan call above, so the argument order differs between the two tables.
        ds.T_Entregas.AddT_EntregasRow(ana.Anio_Electivo, ana.Nombre_del_Alumno, ana.Modalidad, ana.Curso, ana.Seccion, ana.RNE_del_Alumno,
                                       libro.Codigo_del_Libro, libro.Nombre_del_Libro, libro.Nombre_del_Autor, libro.Editorial, libro.Materia, "Biblioteca", "2026-04-01")

        ds.WriteXml(path, XmlWriteMode.WriteSchema)

        Dim loaded As New DataSet28()
        loaded.ReadXml(path)
        For Each table As DataTable In loaded.Tables
            For Each row As DataRow In table.Rows
                ' Column 0 is each table's auto-numbered key, printed on its own ahead of the
                ' remaining fields, which are joined with commas.
                Console.WriteLine("{0} {1}: {2}", table.TableName, row(0), String.Join(", ", row.ItemArray.Skip(1)))
            Next
        Next
    End Sub

End Module
