''' <summary>
''' Round-trips one set of sample data through an XML file with embedded schema, through
''' XmlSerializer and through BinaryFormatter, the last two in both schema modes, and checks every
''' result with one shared assertion helper. It also checks that the typed schema providers add the
''' data set schema only once and tag each table's schema type with its class name.
''' </summary>
Public Class SerializationTests

    Private Shared Function SchoolData() As DataSet28
        Dim ds As New DataSet28()
        ds.T_Alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01")
        ' The added-then-removed row uses up key 1, so the keys left are 0 and 2; a round trip
        ' that renumbered rows would fail the checks below.
        ds.T_Alumnos.RemoveT_AlumnosRow(ds.T_Alumnos.AddT_AlumnosRow("2026", "Baja", "RNE-000", "Técnica", "5to", "B", "Secretaría", "2026-02-01"))
        ds.T_Alumnos.AddT_AlumnosRow("2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "Secretaría", "2026-02-02")
        ds.T_Inventario.AddT_InventarioRow("2026", "Álgebra", "Baldor", "Patria", "10", "Matemática", "LIB-001", "Académica", "4to", "A", "Biblioteca", "2026-01-15")
        ds.T_Prestamos.AddT_PrestamosRow("2026", "Luis Gómez", "RNE-002", "Técnica", "5to", "B", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-03-02")
        ds.T_Entregas.AddT_EntregasRow("2026", "Luis Gómez", "Técnica", "5to", "B", "RNE-002", "LIB-001", "Álgebra", "Baldor", "Patria", "Matemática", "Biblioteca", "2026-04-01")
        Return ds
    End Function

    Private Shared Sub AssertSchoolData(ds As DataSet28)
        ' Assert.Same confirms the loaded object wires its typed properties to the tables it
        ' actually holds, not to stale or separate instances.
        Assert.Same(ds.Tables("T_Alumnos"), ds.T_Alumnos)
        Assert.Same(ds.Tables("T_Prestamos"), ds.T_Prestamos)
        ' The surviving keys must come back as stored, gap included, rather than being reassigned
        ' on load.
        Assert.Equal({0, 2}, ds.T_Alumnos.Cast(Of DataSet28.T_AlumnosRow)().Select(Function(r) r.No_Registro))
        Assert.Equal("Luis Gómez", ds.T_Alumnos.FindByNo_Registro(2).Nombre_del_Alumno)
        Assert.Equal("LIB-001", ds.T_Inventario.FindByNo_Registro(0).Codigo_del_Libro)
        Assert.Equal("RNE-002", ds.T_Prestamos.FindByNo_Prestamo(0).RNE_del_Alumno)
        Assert.Equal("2026-04-01", ds.T_Entregas.FindByNo_Entrega(0).Fecha_de_Entrega)
    End Sub

    ''' <summary>
    ''' Serializes to an in-memory string and reads it back with the same serializer instance, so no
    ''' file is involved.
    ''' </summary>
    Private Shared Function ThroughXmlSerializer(Of T)(value As T) As T
        Dim serializer As New XmlSerializer(GetType(T))
        Dim text As New StringWriter()
        serializer.Serialize(text, value)
        Return CType(serializer.Deserialize(New StringReader(text.ToString())), T)
    End Function

    <Fact>
    Public Sub XmlFileWithSchemaReadsBackIntoTypedTables()
        ' A fresh GUID file name keeps parallel runs from sharing a file, and the Finally block
        ' deletes it even when an assertion fails.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            SchoolData().WriteXml(path, XmlWriteMode.WriteSchema)
            Dim loaded As New DataSet28()
            loaded.ReadXml(path)
            AssertSchoolData(loaded)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub XmlSerializerCarriesTheDataSet(mode As SchemaSerializationMode)
        Dim ds = SchoolData()
        ' Each mode is run separately; with ExcludeSchema the schema is left out of the stream, so
        ' the tables must come from the typed class itself.
        ds.SchemaSerializationMode = mode
        AssertSchoolData(ThroughXmlSerializer(ds))
    End Sub

    <Fact>
    Public Sub TypedDataSetSchemaIsAddedOnce()
        Dim schemas As New XmlSchemaSet()
        DataSet28.GetTypedDataSetSchema(schemas)
        ' Calling the provider a second time with the same set must not add a second copy, so the
        ' set still holds one schema.
        Dim type = DataSet28.GetTypedDataSetSchema(schemas)
        Assert.Equal(1, schemas.Count)
        ' The returned type's first sequence item is an xs:any wildcard bound to the DataSet28
        ' schema namespace.
        Assert.Equal("http://tempuri.org/DataSet28.xsd", CType(CType(type.Particle, XmlSchemaSequence).Items(0), XmlSchemaAny).Namespace)
    End Sub

    <Fact>
    Public Sub TypedTableTravelsAloneThroughXmlSerializer()
        Dim alumnos As New DataSet28.T_AlumnosDataTable()
        alumnos.AddT_AlumnosRow("2026", "Ana Pérez", "RNE-001", "Académica", "4to", "A", "Secretaría", "2026-02-01")
        Dim loaded = ThroughXmlSerializer(alumnos)
        ' A table serialized on its own comes back detached, with no owning DataSet, yet keeps its
        ' rows and keys.
        Assert.Null(loaded.DataSet)
        Assert.Equal("Ana Pérez", loaded.FindByNo_Registro(0).Nombre_del_Alumno)

        Dim types = {DataSet28.T_AlumnosDataTable.GetTypedTableSchema(New XmlSchemaSet()),
                     DataSet28.T_EntregasDataTable.GetTypedTableSchema(New XmlSchemaSet()),
                     DataSet28.T_InventarioDataTable.GetTypedTableSchema(New XmlSchemaSet()),
                     DataSet28.T_PrestamosDataTable.GetTypedTableSchema(New XmlSchemaSet())}
        ' Each table's schema type carries a fixed tableTypeName attribute equal to its typed
        ' table class name.
        Assert.Equal({"T_AlumnosDataTable", "T_EntregasDataTable", "T_InventarioDataTable", "T_PrestamosDataTable"},
                     types.Select(Function(t) t.Attributes.Cast(Of XmlSchemaAttribute)().Single(Function(a) a.Name = "tableTypeName").FixedValue))
    End Sub

    <Theory>
    <InlineData(SchemaSerializationMode.IncludeSchema)>
    <InlineData(SchemaSerializationMode.ExcludeSchema)>
    Public Sub BinaryFormatterCarriesTheDataSet(mode As SchemaSerializationMode)
        Dim ds = SchoolData()
        ds.SchemaSerializationMode = mode
        Dim stream As New MemoryStream()
#Disable Warning SYSLIB0011
        Dim formatter As New BinaryFormatter()
        formatter.Serialize(stream, ds)
        ' Serialize leaves the stream positioned at its end, so it is rewound to 0 before reading
        ' back.
        stream.Position = 0
        Dim loaded = CType(formatter.Deserialize(stream), DataSet28)
#Enable Warning SYSLIB0011
        AssertSchoolData(loaded)
    End Sub

End Class
