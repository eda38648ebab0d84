' Builds read-only SQL over the special-regime amounts attached to purchase vouchers: a
' per-voucher list, a filtered detailed listing, totals grouped by tax or by regime, and single
' sums for a voucher, a VAT month or a supplier up to a date. Each method assigns a new
' clsConectarPostgreSQL to the externally declared conPostgreSQL and opens it. It then appends
' optional WHERE conditions according to which arguments are non-empty or non-zero, runs the query
' and closes the connection. DataSet methods return the result, and the sum methods read one field
' through clsUtilidades. The region helpers at the end walk whatever result conPostgreSQL
' currently holds.
Imports ClasesConexionGestionIntegral

Public Class clsRegimenes_Especiales_x_Comprobantes_Compras

    ''' <summary>
    ''' Each method rebuilds this from scratch with an initial assignment, so nothing carries over
    ''' between calls.
    ''' </summary>
    Dim query As String
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Devuelve un DataSet de los Regímenes Especiales de un Comprobante de Compra, o todos los Regímenes Especiales en caso de especificar 0 como parámetro
    ''' </summary>
    ''' <param name="idComprobanteCompra">ID del Comprobante de Compra</param>
    ''' <returns>DataSet</returns>
    Function getRegimenes_Especiales_DataSet(Optional ByVal idComprobanteCompra As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' ID is the link row's own id and IDRegEsp is the regime's id; the quoted aliases become
        ' the DataSet column names, accents included.
        query += "rexcc.id_regimen_especial_x_comprobante_compra AS ""ID"", "
        query += "re.id_regimen_especial AS ""IDRegEsp"", "
        query += "re.cod_regimen_especial AS ""Código"", "
        query += "re.des_regimen_especial AS ""Detalle"", "
        query += "rexcc.imp_regimen_especial_x_comprobante_compra AS ""Importe"", "
        query += "ic.des_impuesto_compra AS ""Impuesto"", "
        query += "trc.des_tipo_regimen_compra AS ""Tipo"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS rexcc, "
        query += "regimenes_especiales AS re, "
        query += "impuestos_compras AS ic, "
        query += "tipos_regimenes_compras AS trc "
        query += "WHERE rexcc.fk_id_regimen_especial = re.id_regimen_especial "
        query += "AND re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND re.fk_id_tipo_regimen_compra = trc.id_tipo_regimen_compra "
        ' Zero is the sentinel for no filter: 0 returns every link row of every voucher, while 57
        ' appends AND rexcc.fk_id_comprobante_compra = 57.
        If idComprobanteCompra <> 0 Then
            query += "AND rexcc.fk_id_comprobante_compra = " & CStr(idComprobanteCompra) & " "
        End If

        getRegimenes_Especiales_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Every argument is optional, and each one adds a condition only when it is set. With all
    ''' defaults the query lists every regime amount of every voucher. The voucher is shown as its
    ''' type description, a space, the branch number, a hyphen and the number; for example, type X,
    ''' branch 3 and number 120 give "X 3-120".
    ''' </summary>
    Function getRegimenes_Especiales_Detallado_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strTiposFechas As String = "", Optional ByVal strDetalle As String = "", Optional ByVal strProveedor As String = "", Optional ByVal idImpuesto As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "cc.id_comprobante_compra AS ""ID"", "
        query += "cc.fec_comprobante_compra AS ""Fecha"", "
        query += "cc.fec_contab_comprobante_compra AS ""Contab."", "
        query += "tcc.des_tipo_comprobante_compra || ' ' || "
        query += "cc.nro_suc_comprobante_compra || '-' || cc.nro_comprobante_compra AS ""Comprobante"", "
        query += "p.raz_soc_proveedor AS ""Proveedor"", "
        query += "p.cuit_proveedor AS ""CUIT"", "
        query += "re.cod_regimen_especial AS ""Código"", "
        query += "re.des_regimen_especial AS ""Detalle"", "
        query += "rexcc.imp_regimen_especial_x_comprobante_compra AS ""Importe"", "
        query += "ic.des_impuesto_compra AS ""Impuesto"", "
        query += "trc.des_tipo_regimen_compra AS ""Tipo"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS rexcc, "
        query += "regimenes_especiales AS re, "
        query += "impuestos_compras AS ic, "
        query += "tipos_regimenes_compras AS trc, "
        query += "Proveedores AS p, "
        query += "Tipos_Comprobantes_Compras AS tcc, "
        query += "comprobantes_compras AS cc "
        query += "WHERE rexcc.fk_id_regimen_especial = re.id_regimen_especial "
        query += "AND rexcc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND cc.fk_id_proveedor = p.id_proveedor "
        query += "AND re.fk_id_tipo_regimen_compra = trc.id_tipo_regimen_compra "

        If idImpuesto <> 0 Then
            query += "AND ic.id_impuesto_compra = " & CStr(idImpuesto) & " "
        End If

        If strProveedor <> "" Then
            ' Quotes are doubled and the text is wrapped in % for a case-insensitive substring
            ' match: O'Neil becomes %O''Neil%.
            strProveedor = "%" & Replace(strProveedor, "'", "''") & "%"
            query += "AND (p.raz_soc_proveedor ILIKE '" & strProveedor & "') "
        End If

        If strDetalle <> "" Then
            ' The same pattern is tried against the regime code and its description, joined by OR
            ' inside parentheses so the surrounding AND chain is not altered.
            strDetalle = "%" & Replace(strDetalle, "'", "''") & "%"
            query += "AND ((re.cod_regimen_especial ILIKE '" & strDetalle & "') "
            query += "OR (re.des_regimen_especial ILIKE '" & strDetalle & "')) "
        End If

        ' The dates filter only when both bounds are given; a single bound is ignored. The end
        ' bound is pushed to 23:59:59 so the whole last day is included, and CDate parses the
        ' input with the current culture.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' Only COMPROBANTE or CONTABILIZACION add the range together with an ORDER BY on that
            ' same date. Any other value, including the empty default, adds neither, which leaves
            ' the row order to the database. ORDER BY must remain the last clause, so any new
            ' condition has to be appended before this block.
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query += "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    query += "ORDER BY cc.fec_comprobante_compra "
                Case "CONTABILIZACION"
                    query += "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    query += "ORDER BY cc.fec_contab_comprobante_compra "
            End Select


        End If

        getRegimenes_Especiales_Detallado_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Devuelve un DataSet con el total de Regímenes Especiales agrupados por sus impuestos relacionados dentro de un rango de Fechas Contables
    ''' </summary>
    ''' <param name="fechaDesde">Fecha Contable desde la que se quiere filtrar</param>
    ''' <param name="fechaHasta">Fecha Contable hasta la que se quiere filtrar</param>
    ''' <param name="boolIncluirCtaCte">Variable que informa si se deben incluir los Tipos de Comprobante de Cta Cte</param>
    ''' <returns>DataSet con los Regímenes Especiales agrupados por impuesto</returns>
    Function getRegimenesEspeciales_AgrupadoPorImpuesto_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal boolIncluirCtaCte As Boolean) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' Each group label is the regime type description, a space and the tax description; for
        ' example, type A with tax B gives "A B". The GROUP BY below repeats the same expression,
        ' so each such pair yields one total.
        query += "trc.des_tipo_regimen_compra || ' '  || ic.des_impuesto_compra AS ""Impuesto"", "
        query += "SUM(rexcc.imp_regimen_especial_x_comprobante_compra) AS ""Total"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS rexcc, "
        query += "regimenes_especiales AS re, "
        query += "impuestos_compras AS ic, "
        query += "tipos_regimenes_compras AS trc, "
        query += "Tipos_Comprobantes_Compras AS tcc, "
        query += "comprobantes_compras AS cc "
        query += "WHERE rexcc.fk_id_regimen_especial = re.id_regimen_especial "
        query += "AND rexcc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query += "AND re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND re.fk_id_tipo_regimen_compra = trc.id_tipo_regimen_compra "
        ' Only active vouchers whose type is flagged for the IVA book contribute to the totals.
        query += "AND cc.estado_comprobante_compra = 'activo' "
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND tcc.se_incluye_en_libro_iva = True "
        ' With the flag False, only vouchers whose type has es_ctacte true are summed; with True,
        ' no es_ctacte condition is added, so both kinds of type count.
        If boolIncluirCtaCte = False Then
            query += "AND tcc.es_ctacte = true "
        End If
        ' Both dates are required here: they are converted unconditionally, and CDate on an empty
        ' string throws. The range runs from midnight of the first day to 23:59:59 of the last.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query += "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query += "GROUP BY "
        query += "trc.des_tipo_regimen_compra || ' ' || ic.des_impuesto_compra "

        getRegimenesEspeciales_AgrupadoPorImpuesto_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Funcion que devuelve el Importe TOTAL de un DataSet de Regimenes Especiales
    ''' </summary>
    ''' <param name="idCC">ID del Comprobante de Compra</param>
    Function traerImporte_Regimenes_Especiales_x_ComprobanteCompraDataSet(ByVal idCC As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' A SUM with no GROUP BY returns exactly one row even when the voucher has no regimes,
        ' with Importe NULL. That row goes through obtenerNumeroNoNulo, so the zero branch is
        ' reached only when the result holds no row at all.
        query = "SELECT "
        query += "SUM(rexcc.imp_regimen_especial_x_comprobante_compra) "
        query += " AS ""Importe"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS rexcc "
        query += "WHERE rexcc.fk_id_comprobante_compra = " & CStr(idCC) & " "

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Regimenes_Especiales_x_ComprobanteCompraDataSet = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Regimenes_Especiales_x_ComprobanteCompraDataSet = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    Function traerImportePercepcionesIVA(ByVal intMes As Integer, ByVal intAnio As Integer) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "SUM(recc.imp_regimen_especial_x_comprobante_compra) AS ""Total"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query += "regimenes_especiales AS re, "
        query += "impuestos_compras AS ic, "
        query += "tipos_comprobantes_compras tcc, "
        query += "Comprobantes_Compras AS cc "
        query += "WHERE recc.fk_id_regimen_especial = re.id_regimen_especial "
        query += "AND recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query += "AND re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND cc.estado_comprobante_compra = 'activo' "
        ' The month and year are matched through date_part on the contabilization date, so intMes
        ' is expected in 1 to 12; intMes 3 selects March of intAnio. Only taxes with es_iva set
        ' are summed.
        query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & CStr(intMes) & " "
        query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & CStr(intAnio) & " "
        query += "AND tcc.se_incluye_en_libro_iva = True "
        query += "AND ic.es_iva = True "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            ' This is the same single-row SUM as above; CDbl converts whatever obtenerNumeroNoNulo
            ' returns into the Double result.
            traerImportePercepcionesIVA = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total")))
        Else
            traerImportePercepcionesIVA = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    Function getTotalesRegimenesEspeciales_LibroIVA_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Uses the same month, year, active and IVA-book filters as traerImportePercepcionesIVA.
        ' It has no impuestos_compras join and no es_iva condition, so every tax counts, and it
        ' returns one total per regime code and description with no ORDER BY.
        query = "SELECT "
        query += "re.cod_regimen_especial as ""Código"", "
        query += "re.des_regimen_especial as ""Detalle"", "
        query += "SUM(recc.imp_regimen_especial_x_comprobante_compra) AS ""Total"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query += "regimenes_especiales AS re, "
        query += "tipos_comprobantes_compras tcc, "
        query += "Comprobantes_Compras AS cc "
        query += "WHERE recc.fk_id_regimen_especial = re.id_regimen_especial "
        query += "AND recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND cc.estado_comprobante_compra = 'activo' "
        query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & CStr(Mes) & " "
        query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & CStr(Anio) & " "
        query += "AND tcc.se_incluye_en_libro_iva = True "
        query += "GROUP BY  "
        query += "re.cod_regimen_especial, "
        query += "re.des_regimen_especial "

        getTotalesRegimenesEspeciales_LibroIVA_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Sums the regime amounts of active vouchers that generate cta cte, optionally for one
    ''' supplier (0 means all) and up to a date. It returns 0 only when the result is empty.
    ''' </summary>
    Function traerImporteRegimenesEspeciales_Comprobantes_Compras_x_Proveedor_HastaFecha(ByVal idProveedor As Long, ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "", Optional ByVal strNoIncluirNCEnImporteFinal As String = "", Optional ByVal strFechaTipo As String = "COMPROBANTE") As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "SUM(recc.imp_regimen_especial_x_comprobante_compra) AS ""Total"" "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query += "Comprobantes_Compras AS cc, "
        query += "Tipos_Comprobantes_Compras AS tcc "
        query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query += "AND cc.estado_comprobante_compra = 'activo' "
        query += "AND cc.genera_cta_cte = True "
        ' Only the exact string "True" keeps vouchers used in Notas_Creditos_Compras_en_pagos. The
        ' empty default, "true" or any other text excludes every voucher whose id appears in that
        ' table's fk_id_comprobante_compra.
        If strNoIncluirNCEnImporteFinal <> "True" Then
            query += "AND cc.id_comprobante_compra NOT IN "
            query += "(SELECT nccp.fk_id_comprobante_compra "
            query += "FROM Notas_Creditos_Compras_en_pagos AS nccp) "
        End If
        If idProveedor <> 0 Then
            query += "AND cc.fk_id_proveedor = " & CStr(idProveedor) & " "
        End If
        ' esCtaCte must be empty or text that CBool accepts, such as "True" or "false", which is
        ' then written back as the literal True or False; any other text throws
        ' InvalidCastException.
        If esCtaCte <> "" Then
            query += "AND tcc.es_ctacte = " & CStr(CBool(esCtaCte)) & " "
        End If

        ' This is only an upper bound, extended to 23:59:59 of that day. strFechaTipo picks the
        ' due, contabilization or voucher date, and any other value adds no date condition.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Select Case strFechaTipo
                Case "VENCIMIENTO"
                    query += "AND (cc.fec_venc_comprobante_compra <= '" & fechaHasta & "') "
                Case "CONTABILIZACION"
                    query += "AND (cc.fec_contab_comprobante_compra <= '" & fechaHasta & "') "
                Case "COMPROBANTE"
                    query += "AND (cc.fec_comprobante_compra <= '" & fechaHasta & "') "
            End Select

        End If


        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio() Then
            ' Existe.
            traerImporteRegimenesEspeciales_Comprobantes_Compras_x_Proveedor_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            ' No existe.
            traerImporteRegimenesEspeciales_Comprobantes_Compras_x_Proveedor_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()
    End Function


    '' ----------------------------------------------------------------------------------------------------------------------------------------------------
#Region "Funciones Estándar Dataset"

    ''' <summary>
    ''' Ir al siguiente registro dentro del Dataset
    ''' </summary>
    ''' <returns>Boolean, usualmente sirve para validar un While en el Formulario recorrer los datos de la tabla</returns>
    ''' <remarks>Usar siempre luego que la función Buscar llenó el dataset con información</remarks>
    Function siguiente() As Boolean
        ' These helpers act on conPostgreSQL as most recently assigned by any method that sets it,
        ' not on a result owned by this instance. Call them right after the query whose rows are
        ' wanted.
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Reports TotalFilas of the current conPostgreSQL, that is, of the last query run through it.
    ''' </summary>
    Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region
    '' ----------------------------------------------------------------------------------------------------------------------------------------------------

End Class
