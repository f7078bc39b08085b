''' <summary>
''' Checks the fixed shape of DataSet28: its name, its four tables, their column lists, the numbered
''' key column and the string columns. It also checks that Clone, Copy, GetChanges, Merge and table
''' removal keep the typed table properties pointing at the right tables.
''' </summary>
Public Class DataSetTests

    <Fact>
    Public Sub NewDataSetHoldsTheFourTablesWithTheirColumnsAndKeys()
        Dim ds As New DataSet28()
        Dim expected As New Dictionary(Of String, String()) From {
            {"T_Alumnos", {"No_Registro", "Anio_Electivo", "Nombre_del_Alumno", "RNE_del_Alumno", "Modalidad", "Curso", "Seccion", "Registrado_por", "Fecha_de_Registro"}},
            {"T_Entregas", {"No_Entrega", "Anio_Electivo", "Nombre_del_Alumno", "Modalidad", "Curso", "Seccion", "RNE_del_Alumno", "Codigo_del_Libro", "Nombre_del_Libro", "Nombre_del_Autor", "Editorial", "Materia", "Recibido_por", "Fecha_de_Entrega"}},
            {"T_Inventario", {"No_Registro", "Anio_Electivo", "Nombre_del_Libro", "Nombre_del_Autor", "Editorial", "Cantidad", "Materia", "Codigo_del_Libro", "Modalidad", "Curso", "Seccion", "Registrado_por", "Fecha_de_Registro"}},
            {"T_Prestamos", {"No_Prestamo", "Anio_Electivo", "Nombre_del_Alumno", "RNE_del_Alumno", "Modalidad", "Curso", "Seccion", "Codigo_del_Libro", "Nombre_del_Libro", "Nombre_del_Autor", "Editorial", "Materia", "Entregado_por", "Fecha_de_Prestamo"}}}

        Assert.Equal("DataSet28", ds.DataSetName)
        ' The expected names come out of the dictionary in insertion order, so this also pins the
        ' table order to Alumnos, Entregas, Inventario, Prestamos.
        Assert.Equal(expected.Keys, ds.Tables.Cast(Of DataTable)().Select(Function(t) t.TableName))
        ' DataTable compares by reference, so this proves each typed property returns the very
        ' table held in the Tables collection.
        Assert.Equal(New DataTable() {ds.T_Alumnos, ds.T_Entregas, ds.T_Inventario, ds.T_Prestamos}, ds.Tables.Cast(Of DataTable)())
        For Each table As DataTable In ds.Tables
            Dim columns = table.Columns.Cast(Of DataColumn)().ToList()
            Assert.Equal(expected(table.TableName), columns.Select(Function(c) c.ColumnName))
            ' Column 0 of each table is an auto-incremented, read-only Integer that is the table's
            ' sole primary key; every other column is a String capped at 255 characters.
            Dim number = columns(0)
            Assert.Equal(GetType(Integer), number.DataType)
            Assert.True(number.AutoIncrement)
            Assert.True(number.ReadOnly)
            Assert.Equal(New DataColumn() {number}, table.PrimaryKey)
            Assert.All(columns.Skip(1), Sub(c)
                                            Assert.Equal(GetType(String), c.DataType)
                                            Assert.Equal(255, c.MaxLength)
                                        End Sub)
        Next
    End Sub

    <Fact>
    Public Sub CloneCopyChangesAndTableRemovalKeepTheTypedTables()
        Dim ds As New DataSet28()
        ds.T_Alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01")
        ' Accepting changes marks the first row unchanged, so the GetChanges call below returns
        ' only the row added afterwards.
        ds.AcceptChanges()

        ' Clone copies the schema without rows, so the cloned typed table exists and is wired up
        ' but is empty.
        Dim clone = Assert.IsType(Of DataSet28)(ds.Clone())
        Assert.Same(clone.Tables("T_Alumnos"), clone.T_Alumnos)
        Assert.Equal(0, clone.T_Alumnos.Count)

        Dim copy = Assert.IsType(Of DataSet28)(ds.Copy())
        Assert.Same(copy.Tables("T_Alumnos"), copy.T_Alumnos)
        ' Auto numbering starts at 0, so the first row added is found under key 0.
        Assert.Equal("Ana Pérez", copy.T_Alumnos.FindByNo_Registro(0).Nombre_del_Alumno)

        ds.T_Alumnos.AddT_AlumnosRow("2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "Secretaría", "2026-02-02")
        Dim changes = Assert.IsType(Of DataSet28)(ds.GetChanges())
        Assert.Equal(1, changes.T_Alumnos.Count)
        ' The change set holds only key 1, which the copy lacks, so the merge adds it and the copy
        ' ends with 2 rows.
        copy.Merge(changes)
        Assert.Equal("Luis Gómez", copy.T_Alumnos.FindByNo_Registro(1).Nombre_del_Alumno)
        Assert.Equal(2, copy.T_Alumnos.Count)

        ds.Tables.Remove("T_Prestamos")
        ' Removing a table from the collection makes its typed property return Nothing, while the
        ' other typed properties keep their tables.
        Assert.Null(ds.T_Prestamos)
        Assert.NotNull(ds.T_Alumnos)
    End Sub

End Class
