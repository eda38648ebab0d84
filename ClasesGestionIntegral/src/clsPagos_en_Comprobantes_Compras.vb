''' <summary>
''' Records and queries the links that apply a supplier payment to a purchase voucher ("comprobante
''' de compra"), and builds the totals and grid data sets drawn from those links.
''' clsPago_en_Comprobante_Compra holds one link as strings: nuevoPago_en_Comprobante_Compra or the
''' setters fill it, guardarPago_en_Comprobante_Compra inserts it, and getPago_en_Comprobante_Compra
''' reloads it by id. clsPagos_en_Comprobantes_Compras runs the aggregate and listing queries, and
''' its last four methods move through the rows of the most recent query. Neither class declares
''' conPostgreSQL: every query method in both classes puts a new connection object in it, opens it,
''' runs one statement and closes it, so the cursor methods act on whatever object the latest call
''' left there.
''' </summary>
Public Class clsPago_en_Comprobante_Compra

#Region "Atributos"

    Private util As New clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' Rebuilt from scratch by each query method, so it only ever holds the text of the last
    ''' statement this instance ran.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Every column is kept as a string and converted only when used: CLng, CDbl and CBool when
    ''' saving, and Long conversions in the getters.
    ''' </summary>
    Private v_id_pago_en_comprobante_compra As String
    Private v_fk_id_pago As String
    Private v_fk_id_comprobante_compra As String
    Private v_imp_pago_en_comprobante_compra As String
    Private v_es_saldo_pago_anterior As String
    Private v_imp_neto_pago_en_comprobante_compra As String
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Neto defaults to "0" and the flag to "False", so a caller may skip those two setters. The
    ''' ids and the gross amount are left empty and must be set before saving, because CLng and CDbl
    ''' raise an exception on an empty string.
    ''' </summary>
    Public Sub nuevoPago_en_Comprobante_Compra()
        v_imp_neto_pago_en_comprobante_compra = "0"
        v_es_saldo_pago_anterior = "False"
        v_id_pago_en_comprobante_compra = ""
        v_fk_id_comprobante_compra = ""
        v_fk_id_pago = ""
        v_imp_pago_en_comprobante_compra = ""
    End Sub

    Public Function guardarPago_en_Comprobante_Compra() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO Pagos_en_Comprobantes_Compras "
        query += "(fk_id_pago, "
        query += "imp_pago_en_comprobante_compra, "
        query += "imp_neto_pago_en_comprobante_compra, "
        query += "es_saldo_pago_anterior, "
        query += "fk_id_comprobante_compra) "
        query += "VALUES ("
        ' Converting to Long before concatenating means only digits reach the SQL text, and a
        ' non-numeric id fails here instead of in the database.
        query += CLng(v_fk_id_pago) & ", "
        ' CDbl reads the string in the current culture and ToString writes it with the invariant
        ' culture, so the decimal separator is always a dot. For example, "12,5" under a
        ' comma-decimal culture becomes 12.5 and is written as "12.5".
        query += CDbl(v_imp_pago_en_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CDbl(v_imp_neto_pago_en_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CBool of "True" or "False" concatenates as True or False, which PostgreSQL accepts as
        ' boolean literals.
        query += CBool(v_es_saldo_pago_anterior) & ", "
        query += CLng(v_fk_id_comprobante_compra) & ") "

        conPostgreSQL.openConection("")
        ' The insercion result is stored as the return value before the connection closes, so
        ' closing does not change what the caller receives. The new row's id is not read back
        ' here.
        guardarPago_en_Comprobante_Compra = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_comprobante_compra(ByVal fk_id_comprobante_compra As String)
        v_fk_id_comprobante_compra = fk_id_comprobante_compra
    End Sub
    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setimp_pago_en_comprobante_compra(ByVal imp_pago_en_comprobante_compra As String)
        v_imp_pago_en_comprobante_compra = imp_pago_en_comprobante_compra
    End Sub
    Public Sub setimp_neto_pago_en_comprobante_compra(ByVal imp_neto_pago_en_comprobante_compra As String)
        v_imp_neto_pago_en_comprobante_compra = imp_neto_pago_en_comprobante_compra
    End Sub

    Public Sub setes_saldo_pago_anterior(ByVal es_saldo_pago_anterior As String)
        v_es_saldo_pago_anterior = es_saldo_pago_anterior
    End Sub
    Public Function getimp_pago_en_comprobante_compra() As String
        getimp_pago_en_comprobante_compra = v_imp_pago_en_comprobante_compra
    End Function

    ''' <summary>
    ''' Reads one link by its primary key and overwrites all six fields. The query is not checked
    ''' for emptiness, so the fields end up with whatever the utility methods return for the fields
    ''' getCampo gives back.
    ''' </summary>
    Public Sub getPago_en_Comprobante_Compra(ByVal id_pago_en_comprobante_compra As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcc.id_pago_en_comprobante_compra, "
        query += "pcc.fk_id_pago, "
        query += "pcc.imp_pago_en_comprobante_compra, "
        query += "pcc.imp_neto_pago_en_comprobante_compra, "
        query += "pcc.es_saldo_pago_anterior, "
        query += "pcc.fk_id_comprobante_compra "
        query += "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query += "WHERE pcc.id_pago_en_comprobante_compra = " & id_pago_en_comprobante_compra & " "
        conPostgreSQL.consultas(query)

        ' The connection is closed before the fields are read. The reads below use the same object
        ' that ran the query.
        conPostgreSQL.closeConection()

        ' The id and the two amounts go through obtenerNumeroNoNulo, while the foreign keys and
        ' the flag go through obtenerValorNoNulo.
        v_id_pago_en_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pago_en_comprobante_compra"))
        v_fk_id_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_imp_pago_en_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_pago_en_comprobante_compra"))
        v_imp_neto_pago_en_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_pago_en_comprobante_compra"))
        v_es_saldo_pago_anterior = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_saldo_pago_anterior"))

    End Sub
    ''' <summary>
    ''' These getters turn the stored strings into Long implicitly. They are meant to be called
    ''' after getPago_en_Comprobante_Compra or the setters, because the empty strings that
    ''' nuevoPago_en_Comprobante_Compra leaves do not convert.
    ''' </summary>
    Public Function getfk_id_comprobante_compra() As Long
        getfk_id_comprobante_compra = v_fk_id_comprobante_compra
    End Function
    Public Function getid_pago_en_comprobante_compra() As Long
        getid_pago_en_comprobante_compra = v_id_pago_en_comprobante_compra
    End Function
    Public Function getfk_id_pago() As Long
        getfk_id_pago = v_fk_id_pago
    End Function

    Public Function getes_saldo_pago_anterior() As Long
        ' The flag string goes through Boolean, and VB converts True to -1 and False to 0. For
        ' example, "True" returns -1.
        getes_saldo_pago_anterior = CLng(CBool(v_es_saldo_pago_anterior))
    End Function

    ''' <summary>
    ''' Removes every imputation of one payment, whichever vouchers it touched, and returns what
    ''' eliminacion reports.
    ''' </summary>
    Public Function eliminarPago_en_Comprobante_Compra_x_idPago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Pagos_en_Comprobantes_Compras "
        query += "WHERE (fk_id_pago = " & idPago & ") "

        eliminarPago_en_Comprobante_Compra_x_idPago = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Same deletion, keyed on the voucher instead of the payment: it clears every payment applied
    ''' to voucher idCC.
    ''' </summary>
    Public Function eliminarPago_en_Comprobante_Compra_x_idCC(ByVal idCC As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Pagos_en_Comprobantes_Compras "
        query += "WHERE (fk_id_comprobante_compra = " & idCC & ") "

        eliminarPago_en_Comprobante_Compra_x_idCC = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Reaches the supplier through Pagos: it deletes every imputation whose payment belongs to
    ''' idProveedor, across all of that supplier's vouchers.
    ''' </summary>
    Public Function eliminarPago_en_Comprobante_Compra_x_idProveedor(ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Pagos_en_Comprobantes_Compras "
        query += "WHERE fk_id_pago IN "
        query += "(SELECT p.id_pago FROM Pagos AS p "
        query += "WHERE p.fk_id_proveedor = " & idProveedor & ") "

        eliminarPago_en_Comprobante_Compra_x_idProveedor = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one imputation references the payment. SELECT * only feeds estaVacio, and
    ''' no row data is kept.
    ''' </summary>
    Public Function existeImputaciones_en_Pago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Pagos_en_Comprobantes_Compras "
        query += "WHERE (fk_id_pago = " & idPago & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeImputaciones_en_Pago = False
        Else
            existeImputaciones_en_Pago = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any payment is applied to voucher idCC. When it is true, the method also changes
    ''' the instance's state, as described below.
    ''' </summary>
    Public Function existeImputaciones_en_ComprobantesCompras(ByVal idCC As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Pagos_en_Comprobantes_Compras "
        query += "WHERE (fk_id_comprobante_compra = " & idCC & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeImputaciones_en_ComprobantesCompras = False
        Else
            ' On a match, the payment id from the current row is copied into v_fk_id_pago, so
            ' getfk_id_pago then returns it. When nothing matches, the previous value is left
            ' unchanged.
            v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
            existeImputaciones_en_ComprobantesCompras = True
        End If

        conPostgreSQL.closeConection()
    End Function
#End Region
End Class

''' <summary>
''' Read-only queries over the same table, returning totals or DataSets for grids. Each method opens
''' its own connection and closes it before returning.
''' </summary>
Public Class clsPagos_en_Comprobantes_Compras

#Region "Atributos"

    Private util As New clsUtilidades
    Private query As String

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Returns the highest link id as the raw string from getCampo. It is read after
    ''' closeConection, like the other single-value reads.
    ''' </summary>
    Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_pago_en_comprobante_compra) AS idRCV FROM Pagos_en_Comprobantes_Compras"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idRCV")
    End Function


    ''' <summary>
    ''' Trae todos los comprobantes relacionados a un pago específico
    ''' </summary>
    ''' <param name="idPago"></param>
    ''' <param name="strEsSaldoPagoAnterior"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 15/02/2012
    ''' </remarks>
    Public Function getPagos_en_Comprobantes_Compras_idPago_Dataset(ByVal idPago As Long, Optional ByVal strEsSaldoPagoAnterior As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query =
            "SELECT " &
                "cc.id_comprobante_compra AS ""ID"", " &
                "cc.fec_comprobante_compra AS ""Fecha"", " &
                "tcc.des_tipo_comprobante_compra || ' ' || " &
                "cc.nro_suc_comprobante_compra || '-' || " &
                "cc.nro_comprobante_compra AS ""Comprobante"", "

        ' Voucher total per row, built from items. The item base is quantity × unit net plus the
        ' item percentage of that product. The voucher percentage of the base is added next, then
        ' VAT on that subtotal, internal taxes (quantity × unit internal tax), and special-regime
        ' amounts, with Coalesce turning "none" into 0. Example: quantity 2, net 50, item
        ' percentage -10, voucher percentage 0, VAT 21 gives base 100 − 10 = 90, VAT 18.9, Importe
        ' 108.9.
        query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "+ " &
            "(cc.porc_desc_comprobante_compra * " &
            "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "/ 100) ) " &
            "+ " &
            "SUM(icc.porc_iva_item_comprobante_compra * " &
            "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "+ " &
            "(cc.porc_desc_comprobante_compra * " &
            "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "/ 100) ) " &
            "/ 100) " &
            "+ " &
            "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) " &
            "+ " &
            "Coalesce( " &
            "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) " &
            "FROM regimenes_especiales_x_comprobantes_compras AS recc " &
            "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) " &
            ", 0 ) " &
            " AS ""Importe"", "

        ' Amount of this payment applied to the voucher, with a NULL shown as 0.
        query += "Coalesce( " &
            "pcc.imp_pago_en_comprobante_compra " &
            ",0) " &
            "AS ""Pago"" " &
            "FROM Comprobantes_Compras AS cc, " &
            "Pagos_en_Comprobantes_Compras AS pcc, " &
            "Tipos_Comprobantes_Compras AS tcc, " &
            "Proveedores AS p," &
            "Condiciones_Compra AS coc, " &
            "Items_Comprobantes_Compras AS icc " &
            "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra " &
            "AND pcc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        ' Restricts the rows to imputations of the requested payment.
        query += "AND pcc.fk_id_pago = " & idPago & " "
        query += "AND cc.fk_id_proveedor = p.id_proveedor " &
            "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra " &
            "AND cc.fk_id_condicion_compra = coc.id_condicion_compra " &
            "AND cc.estado_comprobante_compra = 'activo' " &
            "AND tcc.es_nc = 'false' "

        ' 14/02/2012: Añadido para mostrar el pago de un saldo de pago anterior.
        If strEsSaldoPagoAnterior <> "" Then
            ' An empty string means no filter. Any other value must parse as a Boolean, or CBool
            ' raises an exception before the query runs.
            query += "AND pcc.es_saldo_pago_anterior = " & CBool(strEsSaldoPagoAnterior) & " "
        End If

        ' The group repeats the non-aggregated select expressions, including the concatenated
        ' label. Grouping by the applied amount as well gives one row per voucher and imputation
        ' amount, sorted by voucher date.
        query += "GROUP BY " &
            "cc.id_comprobante_compra, " &
            "cc.fec_comprobante_compra, " &
            "tcc.des_tipo_comprobante_compra || ' ' || " &
            "cc.nro_suc_comprobante_compra || '-' || " &
            "cc.nro_comprobante_compra, " &
            "pcc.imp_pago_en_comprobante_compra " &
            "ORDER BY cc.fec_comprobante_compra"

        getPagos_en_Comprobantes_Compras_idPago_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Devuelve la suma de los importes netos de los pagos de un proveedor en un mes y año
    ''' </summary>
    ''' <remarks>
    ''' 02/07/2012
    ''' </remarks>
    Function traerImportesNetosPagos_x_Proveedor_PorMes(ByVal idProveedor As Long, ByVal Mes As Integer, ByVal Anio As Integer, Optional ByVal strNoMostrarTodo As String = "") As Double
        ' Sums the net imputed amounts of one supplier's payments whose payment date falls in the
        ' given month and year.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT SUM(pcc.imp_neto_pago_en_comprobante_compra) AS ""Importe"" " &
            "FROM Pagos_en_Comprobantes_Compras AS pcc, " &
            "Pagos AS p, " &
            "Proveedores AS pro, " &
            "tipos_pagos AS tp " &
            "WHERE pcc.fk_id_pago = p.id_pago " &
            "AND p.fk_id_proveedor = pro.id_proveedor " &
            "AND p.fk_id_tipo_pago = tp.id_tipo_pago " &
            "AND pro.id_proveedor = " & idProveedor & " "

        ' date_part compares month and year separately on the payment date. For example, Mes 3 and
        ' Anio 2024 keep only payments dated in March 2024.
        query += "AND date_part('month', p.fec_pago) = " & Mes & " "
        query += "AND date_part('year', p.fec_pago) = " & Anio & " "

        ' Permitimos mostrar sólo los pagos a cuenta corriente, o todos.
        If strNoMostrarTodo <> "" Then
            ' The text is lowercased and its single quotes are doubled, then compared as a quoted
            ' literal with es_ctacte. For example, "True" becomes 'true', which keeps only
            ' current-account payment types. An empty string keeps every type.
            query += "AND tp.es_ctacte = '" & Replace(LCase(strNoMostrarTodo), "'", "''") & "' "
        End If

        conPostgreSQL.consultas(query)

        ' SUM without GROUP BY yields one row even when nothing matches, with a NULL total, so the
        ' result still goes through obtenerNumeroNoNulo. The zero branch only covers a result with
        ' no rows.
        If Not conPostgreSQL.estaVacio() Then
            traerImportesNetosPagos_x_Proveedor_PorMes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportesNetosPagos_x_Proveedor_PorMes = 0
        End If

        conPostgreSQL.closeconection()
    End Function

    ''' <summary>
    ''' Trae el saldo de pagos enlazados hasta fechaHasta
    ''' </summary>
    ''' <param name="idProveedor"></param>
    ''' <param name="esCtaCte"></param>
    ''' <param name="fechaHasta"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 02/07/2012
    ''' </remarks>
    Function traerSaldoPagosEnlazadosComprobantes_Compras_x_Proveedor_HastaFecha(ByVal idProveedor As Long, ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "") As Double
        ' Sums the imputations applied to one supplier's active vouchers, optionally limited by
        ' the type's current-account flag and by voucher date.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT " &
            "SUM (pcc.imp_pago_en_comprobante_compra) " &
            " AS ""Importe"" " &
            "FROM Comprobantes_Compras AS cc, " &
            "Tipos_Comprobantes_Compras AS tcc, " &
            "Pagos_en_Comprobantes_Compras AS pcc   " &
            "WHERE pcc.fk_id_comprobante_compra  = cc.id_comprobante_compra " &
            "AND cc.fk_id_tipo_comprobante_compra  = tcc.id_tipo_comprobante_compra " &
            "AND cc.estado_comprobante_compra = 'activo' " &
            "AND cc.fk_id_proveedor = " & idProveedor & " " &
            "AND cc.id_comprobante_compra NOT IN " &
            "(SELECT nccp.fk_id_comprobante_compra " &
            "FROM Notas_Creditos_Compras_en_pagos AS nccp) "

        'añadimos los parámetros Tipo del comprobante
        If esCtaCte <> "" Then
            ' Unlike the es_ctacte filter in traerImportesNetosPagos_x_Proveedor_PorMes, this one
            ' goes through CBool. A non-boolean string raises an exception instead of matching
            ' nothing.
            query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'añadimos los parámetros de Fechas
        If fechaHasta <> "" Then
            ' CDate parses with the current culture and Format rewrites the value as yyyy-MM-dd
            ' with a midnight time. If the column holds times, vouchers later than midnight on
            ' that day fall outside the <= comparison.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (cc.fec_comprobante_compra <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            traerSaldoPagosEnlazadosComprobantes_Compras_x_Proveedor_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerSaldoPagosEnlazadosComprobantes_Compras_x_Proveedor_HastaFecha = 0
        End If

        conPostgreSQL.closeconection()
    End Function


    ''' <summary>
    ''' Total already applied to one voucher. Unlike the per-supplier balance, it does not check the
    ''' voucher's state or exclude credit notes. A voucher with no imputations still yields one row
    ''' with a NULL sum.
    ''' </summary>
    Public Function traerPagosEnlazadosPorComprobanteCompra(ByVal idComprobanteCompra As Long) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT " &
            "SUM (pcc.imp_pago_en_comprobante_compra) " &
            " AS ""Importe"" " &
            "FROM Comprobantes_Compras AS cc, " &
            "Pagos_en_Comprobantes_Compras AS pcc   " &
            "WHERE pcc.fk_id_comprobante_compra  = cc.id_comprobante_compra " &
            "AND cc.id_comprobante_compra  = " & idComprobanteCompra & " "


        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio() Then
            traerPagosEnlazadosPorComprobanteCompra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerPagosEnlazadosPorComprobanteCompra = 0
        End If

        conPostgreSQL.closeconection()
    End Function

    ''' <summary>
    ''' Trae todos los pagos de un comprobante de compra
    ''' </summary>
    ''' <param name="idCC"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 20/03/2012
    ''' </remarks>
    Public Function getPagos_en_Comprobantes_Compras_idCC_Dataset(ByVal idCC As Long) As DataSet
        ' One grid row per payment imputed to voucher idCC. Each row shows the payment's full
        ' amount from all its means of payment and the part of it applied to this voucher.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The "Salida" label joins the payment type description, the branch number and the payment
        ' number, for example type, branch 1 and number 25 give "<type> 1-25".
        query = "SELECT " &
            "p.id_pago AS ""ID"", " &
            "p.fec_pago AS ""Fecha"", " &
            "tp.des_tipo_pago " &
            "|| ' ' || " &
            "p.nro_suc_pago " &
            "|| '-' ||" &
            "p.nro_pago " &
            "AS ""Salida"", " &
            "pro.raz_soc_proveedor AS ""Proveedor"", "
        ' Payment amount. It adds retentions, cash times imp_equivalente_peso, bank cash deposits
        ' times imp_equivalente_peso, own credit cards, other means, bank movements and third-party
        ' cheques. Own cheques are added as an absolute value, and
        ' credit notes applied to the payment are subtracted using the same total formula as
        ' invoices. Each Coalesce turns a missing part into 0, so one empty subquery does not make
        ' the whole sum NULL. Worked example: cash 100 at 1, an own cheque stored as -50, and a
        ' credit note of 30 give 100 + 50 - 30 = 120.
        query += "Coalesce(" &
            "(SELECT SUM(rg.imp_retencion) " &
            "FROM " &
            "retenciones_ganancias AS rg " &
            "WHERE rg.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "Coalesce(" &
            "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) " &
            "FROM " &
            "Efectivo_Medio_de_Pago AS emp, " &
            "Efectivo_Medio_De_Pago_en_Pagos AS empp " &
            "WHERE " &
            "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago " &
            "AND empp.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "Coalesce(" &
            "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) " &
            "FROM " &
            "Efectivo_Deposito_Bancario AS edb, " &
            "Efectivo_Deposito_Bancario_en_Pagos AS edbp " &
            "WHERE " &
            "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario " &
            "AND edbp.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "Coalesce(" &
            "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) " &
            "FROM " &
            "tarjetas_creditos_propias_en_pagos AS tcpp " &
            "WHERE tcpp.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "Coalesce(" &
            "(SELECT SUM(omp.imp_otro_medio_de_pago) " &
            "FROM " &
            "Otro_Medio_de_Pago AS omp, " &
            "Otro_Medio_De_Pago_en_Pagos AS ompp " &
            "WHERE " &
            "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago " &
            "AND ompp.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "Coalesce(" &
            "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) " &
            "FROM " &
            "Movimientos_Cuentas_Bancarias AS mcb, " &
            "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp " &
            "WHERE " &
            "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria " &
            "AND mcbp.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "Coalesce(" &
            "(SELECT SUM(c.imp_cheque) " &
            "FROM " &
            "Cheques AS c, " &
            "Cheques_en_Pagos AS cp " &
            "WHERE " &
            "c.id_cheque = cp.fk_id_cheque " &
            "AND cp.fk_id_pago = p.id_pago) " &
            ",0)" &
            " + " &
            "ABS(" &
            "Coalesce(" &
            "(SELECT SUM(chp.imp_cheque_propio) " &
            "FROM " &
            "Cheques_Propios AS chp, " &
            "Cheques_Propios_en_Pagos AS cpp " &
            "WHERE " &
            "chp.id_cheque_propio = cpp.fk_id_cheque_propio " &
            "AND cpp.fk_id_pago = p.id_pago) " &
            ",0)" &
            ")" &
            " + " &
            "Coalesce(" &
            "(" &
            "(SELECT " &
            "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "+ " &
            "(cc.porc_desc_comprobante_compra * " &
            "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "/ 100) ) " &
            "+ " &
            "SUM(icc.porc_iva_item_comprobante_compra * " &
            "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "+ " &
            "(cc.porc_desc_comprobante_compra * " &
            "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) " &
            "/ 100) ) " &
            "/ 100) " &
            "+ " &
            "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) " &
            "+ " &
            "Coalesce( " &
            "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) " &
            "FROM regimenes_especiales_x_comprobantes_compras AS recc " &
            "WHERE recc.fk_id_comprobante_compra IN " &
            "(SELECT nccp2.fk_id_comprobante_compra FROM Notas_Creditos_Compras_en_Pagos AS nccp2 " &
            "WHERE nccp2.fk_id_pago = p.id_pago)) " &
            ", 0 ) " &
            "FROM Comprobantes_Compras AS cc, " &
            "Items_Comprobantes_Compras AS icc, " &
            "Notas_Creditos_Compras_en_Pagos AS nccp " &
            "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra " &
            "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra " &
            "AND nccp.fk_id_pago = p.id_pago) " &
            ") * -1" &
            ",0)" &
            " As ""Importe"", "

        ' "Imputado" is the share of the payment applied to this voucher, which can be smaller
        ' than "Importe" when the payment covers several vouchers.
        query += "Coalesce( " &
            "pcc.imp_pago_en_comprobante_compra " &
            ",0) " &
            "AS ""Imputado"", " &
            "p.obs_pago AS ""Observaciones"", " &
            "o.des_operario AS ""Usuario"" " &
            "FROM Pagos AS p, " &
            "Pagos_en_Comprobantes_Compras AS pcc, " &
            "Operarios AS o, " &
            "Proveedores AS pro, " &
            "Tipos_Pagos AS tp " &
            "WHERE p.fk_id_proveedor = pro.id_proveedor " &
            "AND pcc.fk_id_pago = p.id_pago " &
            "AND p.fk_id_operario = o.id_operario " &
            "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' Filters by voucher and sorts by payment date, so a grid shows the oldest payment first.
        query += "AND pcc.fk_id_comprobante_compra = " & idCC & " " &
            "ORDER BY p.fec_pago"


        getPagos_en_Comprobantes_Compras_idCC_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Moves to the next row of the object in conPostgreSQL, which is the one stored by the latest
    ''' query method in either class.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports whether the latest query on the shared connection object returned no rows.
    ''' </summary>
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Goes back to the first row of the latest result held by the shared connection object.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the latest result held in conPostgreSQL, using the same shared object as the
    ''' other three cursor methods.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
