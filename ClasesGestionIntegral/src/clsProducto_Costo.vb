' Records product costs in the productos_costos history table, copies a new cost into productos
' and into formula items, and reads past costs back. The class holds one cost record as string
' fields. The set… methods fill them before guardarProductoCosto runs, and getProductoCosto or the
' traerUltimoCambioCosto lookups fill them for the get… methods. Every database method assigns a
' new object to the shared conPostgreSQL, opens it, runs SQL built by string concatenation and
' closes it. A save can also go one level up: for each formula that contains the product, it
' recomputes the produced product's unit cost and writes that too.
Imports System.Data
Imports System.Globalization
Imports System.Math
Imports ClasesConexionGestionIntegral

Public Class clsProducto_Costo

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_fec_producto_costo As String
    Private v_imp_producto_costo As String
    Private v_id_producto_costo As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    ''' <summary>
    ''' Used by guardarProductoCosto to find the formulas that contain the product and to get each
    ''' formula's item total.
    ''' </summary>
    Public clsProductos_Formulas_Items As New clsProductos_Formulas_Items
    Public clsProductos_Formulas As New clsProductos_Formulas
    ''' <summary>
    ''' Loop index for guardarProductoCosto, kept as a field rather than a local.
    ''' </summary>
    Private j As Integer

    ''' <summary>
    ''' Clears only the five fields a save uses; v_des_producto and v_des_operario keep whatever
    ''' getProductoCosto last loaded.
    ''' </summary>
    Public Sub nuevaProductoCosto()
        v_id_producto_costo = ""
        v_imp_producto_costo = ""
        v_fec_producto_costo = ""
        v_fk_id_producto = ""
        v_fk_id_operario = ""
    End Sub

    ''' <summary>
    ''' Expects setimp_producto_costo, setfk_id_producto, setfk_id_operario and
    ''' setfec_producto_costo to have been called first; CDbl and CLng throw on empty or non-numeric
    ''' strings, and that happens after the connection is opened. boolRetorno is overwritten by each
    ''' statement, so the result reports only the last insert or update that ran.
    ''' </summary>
    Public Function guardarProductoCosto(ByVal boolActualizarCostoFormulas As Boolean, ByVal boolActualizarCostoFormulasProductoProducido As Boolean) As Boolean

        Dim boolRetorno As Boolean

        'Cargo el último costo en histórico
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO productos_costos "
        query += "(fec_producto_costo, "
        query += "imp_producto_costo, "
        query += "fk_id_operario, "
        query += "fk_id_producto) "
        ' The date arrives already formatted as yyyy-MM-dd HH:mm:ss by setfec_producto_costo.
        query += "VALUES ('" & v_fec_producto_costo & "', "
        ' CDbl parses with the current culture and InvariantCulture writes a dot decimal, so
        ' "12,5" under a comma-decimal culture becomes 12.5 in the SQL.
        query += CDbl(v_imp_producto_costo).ToString(CultureInfo.InvariantCulture) & ", "
        query += CLng(v_fk_id_operario) & ", "
        query += CLng(v_fk_id_producto) & ") "

        boolRetorno = conPostgreSQL.insercion(query)

        ' Sets the net price of every formula item that uses this product, in any formula, to the
        ' new cost.
        If boolActualizarCostoFormulas = True Then
            'Actualizo los costos de los items de formulas
            query = "UPDATE productos_formulas_items "
            query += "SET imp_neto_producto_formula_item = " & CDbl(v_imp_producto_costo).ToString(CultureInfo.InvariantCulture) & " "
            query += "WHERE (fk_id_producto = " & CLng(v_fk_id_producto) & ")"

            boolRetorno = conPostgreSQL.actualizacion(query)
        End If

        ' Taken from the local machine's clock once, so every productos row updated in this call,
        ' including the produced products below, gets the same fec_ult_producto_costo.
        Dim strHoraServidor As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        'Cargo el último costo en productos
        query = "UPDATE productos "
        query += "SET costo_producto = " & CDbl(v_imp_producto_costo).ToString(CultureInfo.InvariantCulture) & ", "
        query += "fec_ult_producto_costo = '" & strHoraServidor & "' "
        query += "WHERE (id_producto = " & CLng(v_fk_id_producto) & ")"

        boolRetorno = conPostgreSQL.actualizacion(query)

        If boolActualizarCostoFormulasProductoProducido = True Then
            'Actualizo los costos de los items de formulas que tienen cargado este producto (para no perder la relación)

            Dim ds As New DataSet
            ' Each row of table TablaMultiple supplies the columns IDPF, IDProductoProducido,
            ' Costo and CantFormula read in the loop.
            ds = clsProductos_Formulas_Items.getProductosEnFormulas_DataSet(CLng(v_fk_id_producto))
            Dim idPF As Long
            Dim idPFI_PP As Long
            Dim impPF As Double
            Dim cantPF As Double
            Dim impPF_Nuevo As Double
            Dim impPFITotal As Double

            For j = 0 To ds.Tables("TablaMultiple").Rows.Count - 1
                idPF = CLng(ds.Tables("TablaMultiple").Rows(j).Item("IDPF"))
                idPFI_PP = CLng(ds.Tables("TablaMultiple").Rows(j).Item("IDProductoProducido"))

                impPF = CDbl(ds.Tables("TablaMultiple").Rows(j).Item("Costo"))
                cantPF = CDbl(ds.Tables("TablaMultiple").Rows(j).Item("CantFormula"))

                impPFITotal = clsProductos_Formulas_Items.traerImporteProductosFormulasItems(idPF)
                ' The formula's item total divided by its quantity gives the produced product's
                ' unit cost; an item total of 300 for a formula quantity of 4 gives 75.
                impPF_Nuevo = impPFITotal / cantPF

                ' Exact Double comparison: only a changed unit cost writes a history row, the
                ' optional formula-item update and the productos update for the produced product.
                ' All of these reuse this save's date, operator and timestamp. The produced
                ' product's own parent formulas are not revisited, so the change goes up one level
                ' only.
                If impPF <> impPF_Nuevo Then

                    'Cargo el último costo en histórico
                    query = "INSERT INTO productos_costos "
                    query += "(fec_producto_costo, "
                    query += "imp_producto_costo, "
                    query += "fk_id_operario, "
                    query += "fk_id_producto) "
                    query += "VALUES ('" & v_fec_producto_costo & "', "
                    query += impPF_Nuevo.ToString(CultureInfo.InvariantCulture) & ", "
                    query += CLng(v_fk_id_operario) & ", "
                    query += idPFI_PP & ") "

                    boolRetorno = conPostgreSQL.insercion(query)

                    ' The caller's first flag also controls whether formula items that use the
                    ' produced product get its new cost.
                    If boolActualizarCostoFormulas = True Then
                        'Actualizo los costos de los items de formulas
                        query = "UPDATE productos_formulas_items "
                        query += "SET imp_neto_producto_formula_item = " & impPF_Nuevo.ToString(CultureInfo.InvariantCulture) & " "
                        query += "WHERE (fk_id_producto = " & idPFI_PP & ")"

                        boolRetorno = conPostgreSQL.actualizacion(query)
                    End If

                    'Cargo el último costo en productos
                    query = "UPDATE productos "
                    query += "SET costo_producto = " & impPF_Nuevo.ToString(CultureInfo.InvariantCulture) & ", "
                    query += "fec_ult_producto_costo = '" & strHoraServidor & "' "
                    query += "WHERE (id_producto = " & idPFI_PP & ")"

                    boolRetorno = conPostgreSQL.actualizacion(query)

                End If

            Next
        End If

        conPostgreSQL.closeConection()

        Return boolRetorno

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setimp_producto_costo(ByVal imp_producto_costo As String)
        v_imp_producto_costo = imp_producto_costo
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setfec_producto_costo(ByVal fec_producto_costo As String)
        ' Accepts any string that CType can turn into a Date under the current culture and stores
        ' it as yyyy-MM-dd HH:mm:ss; an unparsable string throws here rather than at save time.
        v_fec_producto_costo = Format(CType(fec_producto_costo, Date), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Function getid_producto_costo() As String
        Return v_id_producto_costo
    End Function

    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    Public Function getimp_producto_costo() As String
        Return v_imp_producto_costo
    End Function

    Public Function getfec_producto_costo() As String
        Return v_fec_producto_costo
    End Function

    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    ''' <summary>
    ''' The inner joins to operarios and productos mean a cost row with a missing operator or
    ''' product loads nothing.
    ''' </summary>
    Public Sub getProductoCosto(ByVal idPC As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_producto_costo, "
        query += "p.des_producto, "
        query += "pc.fk_id_producto, "
        query += "pc.imp_producto_costo, "
        query += "pc.fec_producto_costo, "
        query += "pc.fk_id_operario, "
        query += "o.des_operario "
        query += "FROM productos_costos pc, "
        query += "operarios o, "
        query += "productos p "
        query += "WHERE pc.fk_id_producto = p.id_producto "
        query += "AND pc.fk_id_operario = o.id_operario "
        query += "AND pc.id_producto_costo = " & idPC & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Fields are read after closeConection from the result held by conPostgreSQL; the amount
        ' goes through obtenerNumeroNoNulo and the other fields through obtenerValorNoNulo.
        v_id_producto_costo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_costo"))
        v_imp_producto_costo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_costo"))
        v_fec_producto_costo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_costo"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

    End Sub

    ''' <summary>
    ''' Returns the date of one cost record as dd/MM/yyyy, or "" when none matches. It also stores
    ''' that record's amount in v_imp_producto_costo for getimp_producto_costo. With no date range
    ''' it takes the newest record.
    ''' </summary>
    Public Function traerUltimoCambioCosto(ByVal idProducto As Long, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strPrimeroUltimo As String = "") As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_producto_costo, "
        query += "pc.fk_id_producto, "
        query += "pc.imp_producto_costo, "
        query += "pc.fec_producto_costo, "
        query += "pc.fk_id_operario "
        query += "FROM productos_costos pc "
        query += "WHERE pc.fk_id_producto = " & idProducto & " "

        ' And evaluates both sides; a single date on its own is ignored and the newest record
        ' overall is used. With both dates the range covers whole days, from fechaDesde 00:00:00
        ' to fechaHasta 23:59:59.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (pc.fec_producto_costo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            Select Case strPrimeroUltimo
                Case "Primero"
                    query += "ORDER BY pc.fec_producto_costo ASC "
                Case "Ultimo"
                    query += "ORDER BY pc.fec_producto_costo DESC "
                ' Any other strPrimeroUltimo adds no ORDER BY, so limit 1 returns whichever
                ' matching row the database yields first.
                Case Else
            End Select
        Else
            query += "ORDER BY pc.fec_producto_costo DESC "
        End If

        query += "limit 1"

        Dim strFechaCambioCosto As String

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() = False Then

            strFechaCambioCosto = Format(CDate(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_costo"))), "dd/MM/yyyy").Trim
            v_imp_producto_costo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_costo"))

        Else
            strFechaCambioCosto = ""
        End If

        conPostgreSQL.closeConection()

        Return strFechaCambioCosto

    End Function

    ''' <summary>
    ''' Finds the newest cost before 23:59:59 on the given day, which in practice means on or before
    ''' that date. It returns the stored date string unformatted, unlike traerUltimoCambioCosto, and
    ''' stores the amount in v_imp_producto_costo.
    ''' </summary>
    Public Function traerUltimoCambioCostoAntesDeFecha(ByVal idProducto As Long, ByVal fecha As Date) As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim strFechaCambioCosto As String
        Dim strHasta As String = Format(fecha, "yyyy-MM-dd") & " 23:59:59"


        query = "SELECT pc.id_producto_costo, "
        query += "pc.fk_id_producto, "
        query += "pc.imp_producto_costo, "
        query += "pc.fec_producto_costo, "
        query += "pc.fk_id_operario "
        query += "FROM productos_costos pc "
        query += "WHERE pc.fk_id_producto = " & idProducto & " "
        query += "AND (pc.fec_producto_costo < '" & strHasta & "') "
        query += "ORDER BY pc.fec_producto_costo DESC "
        query += "limit 1"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() = False Then

            ' No reformatting here, so callers get the text exactly as obtenerValorNoNulo returns
            ' it.
            strFechaCambioCosto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_costo"))
            v_imp_producto_costo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_costo"))

        Else
            strFechaCambioCosto = ""
        End If

        conPostgreSQL.closeConection()

        Return strFechaCambioCosto

    End Function

    ''' <summary>
    ''' Deletes a single history row by its id; productos.costo_producto and formula items keep the
    ''' value they already hold.
    ''' </summary>
    Public Function eliminarProductoCosto(ByVal idIC As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_costos "
        query += "WHERE (id_producto_costo = " & idIC & ") "

        Dim boolRetorno As Boolean

        boolRetorno = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return boolRetorno

    End Function

    ''' <summary>
    ''' Removes the product's whole cost history in one statement.
    ''' </summary>
    Public Function eliminarProductoCosto_xIDProducto(ByVal idP As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM productos_costos "
        query += "WHERE (fk_id_producto = " & idP & ") "

        Dim boolRetorno As Boolean

        boolRetorno = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return boolRetorno

    End Function

    ''' <summary>
    ''' True when the product has at least one history row; the SELECT * only serves the emptiness
    ''' check.
    ''' </summary>
    Public Function existeProducto_enProductoCosto(ByVal idP As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM productos_costos "
        query += "WHERE (fk_id_producto = " & idP & ") "

        conPostgreSQL.consultas(query)

        Dim boolRetorno As Boolean
        If conPostgreSQL.estaVacio Then
            boolRetorno = False
        Else
            boolRetorno = True
        End If

        conPostgreSQL.closeConection()

        Return boolRetorno

    End Function

End Class
