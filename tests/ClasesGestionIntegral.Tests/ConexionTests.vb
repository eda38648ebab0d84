Imports ClasesConexionGestionIntegral

''' <summary>
''' The connection layer (clsConectarPostgreSQL), the INI stand-in through INIAccess and the error
''' log, as the library's classes use them.
''' </summary>
Public Class ConexionTests

    ''' <summary>
    ''' Counts the rows through BaseDatos.Valor, which reads the column aliased valor; COUNT(*)
    ''' always yields one row, so CInt never gets an empty string here.
    ''' </summary>
    Private Function Marcas() As Integer
        Return CInt(Valor("SELECT COUNT(*) AS valor FROM productos_marcas"))
    End Function

    <Fact>
    Public Sub ConsultaConFilasSinFilasYNulos()
        Ejecutar("DELETE FROM productos_marcas")
        ' Two brands, one with a NULL percentage, so the test can check how a NULL field is
        ' returned.
        Ejecutar("INSERT INTO productos_marcas (des_producto_marca, porc_precio_producto_marca) VALUES ('UNO', 5), ('DOS', NULL)")
        Dim con As New clsConectarPostgreSQL
        Assert.True(con.openConection(""))
        ' Ordering by description puts DOS before UNO, so the cursor starts on DOS and Siguiente
        ' moves to UNO.
        con.consultas("SELECT des_producto_marca, porc_precio_producto_marca FROM productos_marcas ORDER BY des_producto_marca")
        con.closeConection()
        ' Read after closeConection, as the library does.
        Assert.False(con.estaVacio())
        Assert.Equal(2, con.TotalFilas)
        Assert.Equal("DOS", con.getCampo("des_producto_marca"))
        ' A NULL column comes back as an empty string, not Nothing.
        Assert.Equal("", con.getCampo("porc_precio_producto_marca"))
        Assert.True(con.Siguiente())
        Assert.Equal("UNO", con.getCampo("des_producto_marca"))
        ' Siguiente returns False once past the last of the two rows; Primero then goes back to
        ' DOS.
        Assert.False(con.Siguiente())
        con.Primero()
        Assert.Equal("DOS", con.getCampo("des_producto_marca"))

        con.openConection()
        ' A query with no match leaves the result empty, and getCampo then returns "" instead of
        ' throwing.
        con.consultas("SELECT * FROM productos_marcas WHERE des_producto_marca = 'NINGUNA'")
        con.closeConection()
        Assert.True(con.estaVacio())
        Assert.Equal("", con.getCampo("des_producto_marca"))
    End Sub

    <Fact>
    Public Sub DataSetConTablaMultiple()
        Ejecutar("DELETE FROM productos_marcas")
        Dim marca As New clsProducto_Marca
        marca.setdes_producto_marca("ACME")
        marca.setporc_precio_producto_marca("10")
        Assert.True(marca.guardarMarca_Producto())
        ' The listing class returns its rows in a table named TablaMultiple, with the description
        ' under the column Descripción.
        Dim ds As DataSet = New clsProductos_Marcas().getMarcas_Productos_DataSet()
        Assert.Equal("TablaMultiple", ds.Tables(0).TableName)
        Assert.Equal("ACME", ds.Tables("TablaMultiple").Rows(0).Item("Descripción"))
    End Sub

    <Fact>
    Public Sub RollbackDeshaceLoGuardadoPorOtraInstancia()
        Ejecutar("DELETE FROM productos_marcas")
        Dim util As New clsUtilidades
        ' The wrappers act on the connection of the last library call, as in frmAltaPedido.
        Call New clsProductos_Marcas().getMarcas_Productos_DataSet()
        util.openConection("")
        ' Once Begin runs, the save by a separate clsProducto_Marca instance falls inside the same
        ' transaction, as the next assertion shows.
        util.Begin()
        Dim marca As New clsProducto_Marca
        marca.setdes_producto_marca("EN TRANSACCION")
        marca.setporc_precio_producto_marca("1")
        Assert.True(marca.guardarMarca_Producto())
        ' Another instance inside the transaction sees the row.
        Assert.Equal(1, New clsProductos_Marcas().getMarcas_Productos_DataSet().Tables(0).Rows.Count)
        ' Marcas reads through a fresh connection from BaseDatos, so a count of 0 proves the
        ' insert was undone, not just hidden.
        util.Rollback()
        Assert.Equal(0, Marcas())

        ' The same setup call is repeated before opening, so the wrappers again get a connection
        ' to act on; this time the work ends in Commint and the row stays.
        Call New clsProductos_Marcas().getMarcas_Productos_DataSet()
        util.openConection("")
        util.Begin()
        Assert.True(marca.guardarMarca_Producto())
        util.Commint()
        Assert.Equal(1, Marcas())
    End Sub

    <Fact>
    Public Sub ConexionFallidaDevuelveFalse()
        ' Port 1 with Timeout=2 keeps the failing attempt short; openConection reports the failure
        ' as False.
        Assert.False(New clsConectarPostgreSQL().openConection("Server=127.0.0.1;Port=1;Database=x;User Id=x;Timeout=2;"))
    End Sub

    <Fact>
    Public Sub IniLeeEscribeYDevuelveElDefault()
        Dim ini As String = IO.Path.Combine(IO.Path.GetTempPath(), "prueba_ini.ini")
        ' LF line endings and a space after the value; the read below gets it trimmed, with
        ' section and key matched regardless of case.
        IO.File.WriteAllText(ini, "[Uno]" & vbLf & "clave = valor " & vbLf & "[Dos]" & vbLf & "otra=2" & vbLf)
        ' Backslash separators are read as '/'.
        Dim iniBarra As String = ini.Replace("/", "\")
        Assert.Equal("valor", INIAccess.INIRead(iniBarra, "uno", "CLAVE", "x"))
        Assert.Equal("por defecto", INIAccess.INIRead(ini, "Uno", "falta", "por defecto"))
        Assert.Equal("", INIAccess.INIRead(ini, "Uno", "falta"))
        ' A key written with a trailing space reads back without it, and writing to the missing
        ' section Tres creates it.
        INIAccess.INIWrite(ini, "Dos", "nueva ", "3")
        INIAccess.INIWrite(ini, "Tres", "c", "4")
        Assert.Equal("3", INIAccess.INIRead(ini, "Dos", "nueva", ""))
        Assert.Equal("4", INIAccess.INIRead(ini, "Tres", "c", ""))
    End Sub

    <Fact>
    Public Sub EscribeLineaDeErrorEnElArchivoDeConfigIni()
        Dim archivo As String = IO.Path.Combine(INIAccess.GetCarpetaErroresSistema(), INIAccess.GetArchivoErroresSistema())
        ' Deleting the log first means Contains only sees the line written by this run.
        If IO.File.Exists(archivo) Then IO.File.Delete(archivo)
        TXTAccess.escribirLineaError("fallo de prueba modulo metodo")
        Assert.Contains("fallo de prueba modulo metodo", IO.File.ReadAllText(archivo))
    End Sub

End Class
