' Builds and runs two product queries against PostgreSQL, each returning a DataSet. The first
' computes a per-product list price entirely inside SQL, from cost, currency rate, rubro, price
' list, tax and marca percentages, with optional upward rounding, marca or rubro filters and word
' search. The second returns raw product master data with costs, percentages and tax-activity
' codes. Both replace the shared mdlClasesSistema.conPostgreSQL with a new object, open it, run
' consultas_DataSet and close it. Each statement is assembled piece by piece in the class's query
' string, so the order of the SELECT, FROM, WHERE and ORDER BY appends matters.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient


Partial Public Class clsProductos

    ''' <summary>
    ''' Returns the products shown to buyers: only rows not discontinued and flagged
    ''' incluir_en_carro_compras, priced against the price list marked lista_predeterminada. A zero
    ''' idProductoMarca or idProductoRubro means no filter on that field.
    ''' </summary>
    Function getProductosRemotoTORRATIA_DataSet(Optional ByVal Filtro As String = "", Optional ByVal idProductoRubro As Long = 0, Optional ByVal idProductoMarca As Long = 0, Optional ByVal boolUtilizaPorcentajeProducto As Boolean = False, Optional ByVal boolRedondea As Boolean = False, Optional ByVal strTipoRedondeo As String = "", Optional ByVal boolIncluyeIVA As Boolean = False) As DataSet

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")


        query = "SELECT p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"", "
        query &= "p.imagen_producto AS ""Imagen"", "
        ' Rounding is switched off unless util.esTipoRedondeo accepts strTipoRedondeo. The CEIL(
        ' and CAST( openings added here are closed only by the matching Select Case branch further
        ' down, so the two places must stay in step.
        If Not util.esTipoRedondeo(strTipoRedondeo) Then boolRedondea = False
        If boolRedondea = True Then
            query &= "CEIL("
        End If
        If boolRedondea = True Then
            query &= "CAST("
        End If
        ' Without the product margin: C = costo_producto * imp_moneda_precio, B = C + rubro% of C,
        ' S = B + list% of B, T = S + IVA% of S, result = T + marca% of T. Example: C=100, rubro
        ' 10 gives B=110; list 20 gives S=132; IVA 21 gives T=159.72; marca 5 gives 167.706.
        If boolUtilizaPorcentajeProducto = False Then
            If boolIncluyeIVA = True Then
                query &= "((p.porc_iva_producto * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((p.porc_iva_producto * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            Else
                ' Same expression shape, but the IVA percentage is replaced by 0, so no tax is
                ' added. With the numbers above, T stays 132 and the result is 132 + 5% = 138.6.
                query &= "((0 * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((0 * ("
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((p.costo_producto * m.imp_moneda_precio) + ((pr.porc_precio_producto_rubro * (p.costo_producto * m.imp_moneda_precio)) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            End If
        Else
            ' With the product margin, C is first replaced by C + porc_gan_producto% of C, and the
            ' rest of the chain is unchanged. Example: C=100 with margin 50 starts from 150, so
            ' rubro 10 gives 165 before the list, IVA and marca steps.
            If boolIncluyeIVA = True Then
                query &= "((p.porc_iva_producto * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((p.porc_iva_producto * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            Else
                query &= "((0 * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= " + "
                query &= "(pm.porc_precio_producto_marca * "
                query &= "((0 * ("
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100) "
                query &= ") / 100) "
                query &= " + "
                query &= "(((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100) "
                query &= " + "
                query &= "((lp.porc_lista_precio) * ((((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100))) + ((pr.porc_precio_producto_rubro * (((p.costo_producto * m.imp_moneda_precio) + ((p.costo_producto * m.imp_moneda_precio) * p.porc_gan_producto / 100)))) / 100)) / 100)) "
                query &= "/ 100 "
                query &= ") "
            End If
        End If
        ' Each case closes the CAST and CEIL opened earlier, rounding the price up to a multiple.
        ' Example for 167.706: Centecimal gives ceil(1677.06)*0.10 = 167.80; Decimal gives 168; 5
        ' en 5 gives ceil(33.54)*5 = 170; 10 en 10 gives 170; 50 en 50 and 100 en 100 give 200.
        If boolRedondea = True Then
            Select Case strTipoRedondeo
                Case "Centecimal"
                    query &= " AS NUMERIC)/0.10) * 0.10 "
                Case "Decimal"
                    query &= " AS NUMERIC)) "
                Case "Enteros de 5 en 5"
                    query &= " AS NUMERIC)/5.0)*5 "
                Case "Enteros de 10 en 10"
                    query &= " AS NUMERIC)/10.0)*10 "
                Case "Enteros de 50 en 50"
                    query &= " AS NUMERIC)/50.0)*50 "
                Case "Enteros de 100 en 100"
                    query &= " AS NUMERIC)/100.0)*100 "
                Case Else
            End Select
        End If
        ' The computed column carries this name whether or not boolIncluyeIVA added tax. The
        ' columns that follow are fixed text 'CONSULTAR' or 0.0 rather than values read from the
        ' product.
        query &= " AS ""Precio Lista IVA Incluido"", "
        query &= "'CONSULTAR' AS ""Precio Público"", "
        query &= "'CONSULTAR' AS ""Costo Sin IVA"", "
        query &= "0.0 AS ""Precio Con IVA"", "
        query &= "pm.des_producto_marca AS ""Marca"", "
        query &= "pr.des_producto_rubro AS ""Rubro"", "
        query &= "p.porc_iva_producto AS ""IVA"", "
        query &= "p.stock_temporal AS ""Stock Cantidad"", "
        query &= "'CONSULTAR' AS ""Stock"", "
        query &= "p.stock_temporal_detalle  AS ""Detalle Stock"" "
        ' Comma joins are resolved in the WHERE clause. listas_precios is restricted only by
        ' lista_predeterminada, so each product row repeats once per list flagged as default, and
        ' none come back if no list is flagged.
        query &= "FROM Productos p, "
        query &= "Monedas AS m, "
        query &= "listas_precios AS lp, "
        query &= "productos_marcas AS pm, "
        query &= "productos_rubros AS pr "

        query &= "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query &= "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query &= "AND p.fk_id_moneda = m.id_moneda "
        query &= "AND lp.lista_predeterminada = True "
        ' Numbers are appended directly; zero skips the condition entirely.
        If idProductoMarca <> 0 Then
            query &= "AND p.fk_id_producto_marca = " & idProductoMarca & " "
        End If
        If idProductoRubro <> 0 Then
            query &= "AND p.fk_id_producto_rubro = " & idProductoRubro & " "
        End If
        query &= "AND p.discontinuado = False "
        query &= "AND p.incluir_en_carro_compras = True "
        If Filtro <> "" Then
            ' The trimmed text is split on single spaces, and each word adds its own AND group, so
            ' every word must match at least one of description, code, notes, marca or rubro.
            ' Example: "tornillo 8mm" requires both %tornillo% and %8mm% somewhere.
            Dim separadas() As String = Split(Filtro.Trim, " ")
            For i As Integer = 0 To separadas.Length - 1
                ' In PostgreSQL E'' string literals, a backslash starts an escape, so backslashes
                ' are doubled. Single quotes are doubled to stay inside the literal. The %
                ' wrappers turn each word into a substring match, and ILIKE ignores case.
                Filtro = "%" & Replace(Replace(separadas(i), "\", "\\"), "'", "''") & "%"
                query &= "AND ((p.des_producto ILIKE E'" & Filtro & "') "
                query &= "or (p.cod_producto ILIKE E'" & Filtro & "') "
                query &= "or (p.obs_producto ILIKE E'" & Filtro & "') "
                query &= "or (pm.des_producto_marca ILIKE E'" & Filtro & "') "
                query &= "or (pr.des_producto_rubro ILIKE E'" & Filtro & "')) "
            Next
        End If
        query &= "ORDER BY p.des_producto "

        ' Results are ordered by description; the connection is closed once the DataSet has been
        ' filled.
        getProductosRemotoTORRATIA_DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Opens the connection with the given connection string, where the other methods pass "".
    ''' Returns stored costs and percentages as separate columns instead of a computed price, for
    ''' products not discontinued, ordered by id.
    ''' </summary>
    Function getProductosCaltazo_DataSet(Optional ByVal strConnectionString As String = "") As DataSet

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection(strConnectionString)


        query = "SELECT p.id_producto AS ""ID"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "p.pre_producto AS ""Presentación"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "p.costo_producto AS ""Costo"", "
        query += "p.costo_comparativa AS ""Costo Comparativa"", "
        query += "m.des_moneda AS ""Moneda Costo"", "
        query += "p.porc_gan_producto AS ""% Producto"", "
        query += "p.porc_iva_producto AS ""IVA"", "
        query += "pr.porc_precio_producto_rubro AS ""% Rubro"", "
        query += "pm.porc_precio_producto_marca AS ""% Marca"", "
        query += "p.stock_minimo_producto AS ""Stock Crítico"", "
        query += "p.stock_ideal_producto AS ""Stock Ideal"", "
        query += "p.obs_producto AS ""Observaciones"", "
        query += "p.ubi_producto AS ""Ubicación"", "
        ' Code and description are joined with a space through ||. In PostgreSQL, a NULL in either
        ' part makes the whole column NULL.
        query += "ali.cod_actividad_liquidacion_iva "
        query += "|| ' ' || "
        query += "ali.des_actividad_liquidacion_iva AS ""Act. Liq. IVA"", "
        query += "ald.cod_actividad_liquidacion_dgr "
        query += "|| ' ' || "
        query += "ald.des_actividad_liquidacion_dgr AS ""Act. Liq. DGR"", "
        query += "ald.id_actividad_liquidacion_dgr AS ""IDActividadesDGR"", "
        query += "ali.id_actividad_liquidacion_iva AS ""IDActividadesIVA"", "
        query += "p.cant_unidades_x_envase AS ""Cant. Unid. x Envase"" , "
        query += "pc.cod_plan_de_cuenta AS ""Código Plan Cuenta"" , "
        query += "p.fk_id_moneda AS ""IDMoneda"", "
        query += "p.fk_id_producto_unidad_de_medida AS ""IDUnidad"", "
        query += "p.discontinuado AS ""Discontinuado"", "
        query += "p.visado AS ""Visado"", "
        query += "p.incluir_en_listas_precios AS ""Incluir en Listas Precios"" "
        query += "FROM Productos p, "
        query += "Monedas AS m, "
        query += "actividades_liquidacion_iva AS ali, "
        query += "actividades_liquidacion_dgr AS ald, "
        query += "planes_de_cuentas AS pc, "
        query += "productos_marcas AS pm, "
        query += "productos_rubros AS pr "

        ' These equalities act as inner joins, so a product lacking a matching rubro, marca, IVA
        ' activity, DGR activity, currency or plan de cuenta row is left out of the result.
        query += "WHERE p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_actividad_liquidacion_iva = ali.id_actividad_liquidacion_iva "
        query += "AND p.fk_id_actividad_liquidacion_dgr = ald.id_actividad_liquidacion_dgr "
        query += "AND p.fk_id_moneda = m.id_moneda "
        query += "AND p.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND p.discontinuado = False "
        query += "ORDER BY p.id_producto "

        getProductosCaltazo_DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

End Class
