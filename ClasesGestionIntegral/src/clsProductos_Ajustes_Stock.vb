''' <summary>
''' Reads stock adjustments from PostgreSQL. It can list one product's adjustments, list all
''' adjustments with optional filters and cost columns, give the distinct detail texts, give a
''' product's adjustments after a date, or sum quantities up to a date. Each query method creates a
''' new conPostgreSQL object, concatenates its arguments into the SQL held in query, runs it and
''' closes the connection. The DataSet methods return their rows. MaximoValor and
''' traerCantidad_ProductosAjustesStock_HastaFecha use consultas instead, and the navigation methods
''' at the end read whatever result conPostgreSQL then holds.
''' </summary>
Public Class clsProductos_Ajustes_Stock

    Private query As String

    ''' <summary>
    ''' Used by traerCantidad_ProductosAjustesStock_HastaFecha to turn the summed Cantidad into a
    ''' number before CDbl, because SUM over no matching rows yields NULL.
    ''' </summary>
    Private util As clsUtilidades

    Sub New()
        util = New clsUtilidades
    End Sub

#Region "Funciones y Procedimientos Públicos"

    ''' <summary>
    ''' Returns the highest adjustment id as text, taken from the single row of the MAX query.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_ajuste_stock) AS idProductoAjustesStock " &
                " FROM productos_ajustes_stock"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProductoAjustesStock")

    End Function

    '' <summary>
    '' Devuelve todos los ajustes de un producto
    '' </summary>
    Public Function getProductosAjustesStock_DataSet(ByVal esCtaCte As String, ByVal idProducto As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pas.id_producto_ajuste_stock AS ID, "
        query &= "pas.fec_producto_ajuste_stock AS ""Fecha"", "
        query &= "pas.can_producto_ajuste_stock AS ""Cantidad"", "
        query &= "pas.des_producto_ajuste_stock AS ""Detalle"", "
        query &= "r.cod_producto AS ""Código"", "
        query &= "r.des_producto AS ""Descripción"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM productos_ajustes_stock pas, "
        query &= "productos r, "
        query &= "operarios o "
        ' Joins written as WHERE conditions act as inner joins, so an adjustment whose product or
        ' operario row is absent is left out.
        query &= "WHERE pas.fk_id_producto = r.id_producto "
        query &= "AND pas.fk_id_operario = o.id_operario "
        query &= "AND pas.fk_id_producto = " & idProducto & " "
        ' An empty esCtaCte skips this filter. Otherwise CBool turns the text into True or False,
        ' which is concatenated as a bare SQL boolean, and text CBool cannot convert raises an
        ' exception.
        If esCtaCte <> "" Then
            query &= "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query &= "ORDER BY pas.fec_producto_ajuste_stock "

        getProductosAjustesStock_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Returns each distinct detail text once, sorted, across every product and without the
    ''' esCtaCte filter.
    ''' </summary>
    Public Function getDetalles_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT pas.des_producto_ajuste_stock AS ""Detalle"" "
        query &= "FROM productos_ajustes_stock pas "
        query &= "ORDER BY pas.des_producto_ajuste_stock "

        getDetalles_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function


    '' <summary>
    '' Devuelve todos los ajustes
    '' </summary>
    Public Function getProductosAjustesStock_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal Filtro As String = "", Optional ByVal IDDeposito As Long = 0, Optional ByVal IDProductoRubro As Long = 0, Optional ByVal IDProductoMarca As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "pas.id_producto_ajuste_stock AS ID, "
        query &= "pas.fec_producto_ajuste_stock AS ""Fecha"", "
        query &= "pas.des_producto_ajuste_stock AS ""Detalle"", "
        query &= "pas.can_producto_ajuste_stock AS ""Cantidad"", "
        query &= "p.id_producto AS ""IDProducto"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Producto"", "

        query &= "p.costo_producto AS ""Costo Neto"", "
        ' IVA is a percentage of cost. With costo 200 and porc_iva 21, Costo + IVA is 200 +
        ' 21*200/100 = 242, and for an adjustment of 5 units the totals are 1000 and 1210.
        ' Negative quantities give negative totals.
        query &= "p.costo_producto + (p.porc_iva_producto * p.costo_producto / 100) AS ""Costo + IVA"", "
        query &= "pas.can_producto_ajuste_stock * p.costo_producto AS ""Costo Neto Total"", "
        query &= "pas.can_producto_ajuste_stock * (p.costo_producto + (p.porc_iva_producto * p.costo_producto / 100)) AS ""Costo Total + IVA"", "

        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM productos_ajustes_stock pas, "
        query &= "operarios AS o, "
        query &= "productos As p, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr, "
        query &= "productos_depositos AS pd "
        ' An adjustment appears only if its product has matching rubro and marca rows and its
        ' depósito and operario exist.
        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND pas.fk_id_operario = o.id_operario "
        query &= "AND pas.fk_id_producto = p.id_producto "
        query &= "AND pas.fk_id_producto_deposito = pd.id_producto_deposito "
        If esCtaCte <> "" Then
            query &= "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Zero means no filter for each of the three id arguments.
        If IDDeposito <> 0 Then
            query += "AND pas.fk_id_producto_deposito = " & IDDeposito & " "
        End If

        If IDProductoMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & IDProductoMarca & " "
        End If
        If IDProductoRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & IDProductoRubro & " "
        End If

        If Filtro <> "" Then
            ' Single quotes are doubled so the text stays inside its SQL literal, and the % on
            ' both sides makes ILIKE a case-insensitive substring match. Filtro "ab" tests each
            ' column against '%ab%'.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query += "AND ((p.des_producto ILIKE '" & Filtro & "') "
            ' text() lets the numeric quantity match as text, so a filter of 5 also matches 15 or
            ' 50.
            query += "or (text(pas.can_producto_ajuste_stock) ILIKE '" & Filtro & "') "
            query += "or (p.cod_producto ILIKE '" & Filtro & "') "
            query += "or (pas.des_producto_ajuste_stock ILIKE '" & Filtro & "') "
            query += "or (pd.des_producto_deposito ILIKE '" & Filtro & "') "
            query += "or (pm.des_producto_marca ILIKE '" & Filtro & "') "
            query += "or (pr.des_producto_rubro ILIKE '" & Filtro & "')) "
        End If

        ' The range applies only when both ends are given. The start is set to 00:00:00 and the
        ' end to 23:59:59 so BETWEEN covers both whole days, and CDate throws on text it cannot
        ' read as a date.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query &= "AND (pas.fec_producto_ajuste_stock BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        query &= "ORDER BY pas.fec_producto_ajuste_stock"

        getProductosAjustesStock_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getAjustes_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, ByVal fechaDesde As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "pas.id_producto_ajuste_stock AS ID, "
        query &= "pas.fec_producto_ajuste_stock AS ""Fecha"", "
        query &= "pas.des_producto_ajuste_stock AS ""Detalle"", "
        query &= "o.des_operario AS ""Usuario"", "
        ' The GROUP BY includes the adjustment id, so SUM adds the quantities of rows sharing that
        ' id into Cantidad.
        query &= "SUM(pas.can_producto_ajuste_stock) "
        query &= "AS Cantidad "
        query &= "FROM productos_ajustes_stock pas, "
        query &= "productos r, "
        query &= "operarios o "
        query &= "WHERE pas.fk_id_producto = r.id_producto "
        query &= "AND pas.fk_id_operario = o.id_operario "
        query &= "AND pas.fk_id_producto = " & idProducto & " "
        If esCtaCte <> "" Then
            query &= "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            query += "AND pas.fk_id_producto_deposito = " & idDeposito & " "
        End If
        ' The comparison is strictly after midnight of fechaDesde, so that day is included except
        ' an adjustment stamped exactly 00:00:00. An empty fechaDesde keeps all dates.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (pas.fec_producto_ajuste_stock > '" & fechaDesde & "') "
        End If
        query &= "GROUP BY "
        query &= "pas.id_producto_ajuste_stock, "
        query &= "pas.fec_producto_ajuste_stock, "
        query &= "pas.des_producto_ajuste_stock, "
        query &= "o.des_operario "
        query &= "ORDER BY pas.fec_producto_ajuste_stock"

        getAjustes_idProducto_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums one product's adjustment quantities, optionally for one depósito and up to a date.
    ''' Adjustments of +10 and -3 give 7.
    ''' </summary>
    Public Function traerCantidad_ProductosAjustesStock_HastaFecha(ByVal esCtaCte As String,
                                                                   ByVal idProducto As Long,
                                                                   ByVal idDeposito As Long,
                                                                   Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "SUM(pas.can_producto_ajuste_stock) "
        query += "AS Cantidad "
        query += "FROM productos_ajustes_stock pas "
        query += "WHERE pas.fk_id_producto = " & idProducto & " "
        If esCtaCte <> "" Then
            query += "AND pas.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idDeposito <> 0 Then
            query += "AND pas.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If fechaHasta <> "" Then
            ' The end is 00:00:00 of fechaHasta compared with <=, so adjustments later that same
            ' day are not counted, unlike the 23:59:59 end used by the listing method.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (pas.fec_producto_ajuste_stock <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' An aggregate query returns one row with a NULL sum even when nothing matches, which is
        ' why the value still passes through obtenerNumeroNoNulo.
        If Not conPostgreSQL.estaVacio Then
            traerCantidad_ProductosAjustesStock_HastaFecha = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad")))
        Else
            traerCantidad_ProductosAjustesStock_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' siguiente, estaVacio, primero and CantidadRegistros read the result conPostgreSQL holds
    ''' after the last query method, so one must run first.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
