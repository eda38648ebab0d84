' Reads payment imputation lines, each pairing a payment with a purchase-item account and an
' amount, and returns them as DataSets. One method lists the lines of one payment or of every
' payment. The other builds a report joined with payment, supplier and payment type, optionally
' narrowed by type, account, cash box and date range. Both put a new connection in the shared
' conPostgreSQL and close it before returning, and the four navigation methods at the end act on
' whatever that shared object last held.
Imports ClasesConexionGestionIntegral

Public Class clsCuentas_Imputacion_Pagos_x_Pagos
    'Propiedades Privadas
    Private query As String
    Private util As clsUtilidades
    'Propiedades Publicas
    'Metodos Privados

    'Metodos Publicos
    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' An idPago of 0 drops the payment filter and returns the lines of every payment.
    ''' </summary>
    Public Function getCuentasImputacionPagos_x_idPago_DataSet(Optional ByVal idPago As Long = 0) As DataSet
        Dim dts As DataSet = Nothing
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' The aliases are double-quoted so PostgreSQL keeps their capitals, which gives the
        ' DataSet the column names ID, Cuenta and Importe.
        query &= "ciic.id_cuenta_imputacion_item_compra AS ""ID"", "
        query &= "ciic.des_cuenta_imputacion_item_compra AS ""Cuenta"", "
        query &= "cipp.imp_cuenta_imputacion_pago_x_pago AS ""Importe"" "
        query &= "FROM cuentas_imputacion_pagos_x_pagos AS cipp, "
        query &= "cuentas_imputacion_items_compras AS ciic "
        query &= "WHERE cipp.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        If idPago <> 0 Then
            query &= "AND cipp.fk_id_pago = " & CStr(idPago) & " "
        End If

        dts = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
        Return dts
    End Function

    ''' <summary>
    ''' No return type is declared, so the function returns Object; the value is the DataSet from
    ''' consultas_DataSet, and each argument left at 0 or empty adds no condition.
    ''' </summary>
    Public Function getCuentasImputacionPagosDetallado_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", _
                                                     Optional ByVal idCuenta As Long = 0, Optional ByVal idTipo As Long = 0, Optional ByVal idCaja As Long = 0)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Finally closes the connection whether the query succeeds, CDate rejects a date or the
        ' DataSet call fails; the Return inside Try still runs the Finally first.
        Try

        query = "SELECT "
        query &= "p.id_pago AS ""ID"", "
        query &= "p.fec_pago AS ""Fecha"", "
        query &= "tp.des_tipo_pago AS ""Tipo"", "
        query &= "tp.des_tipo_pago "
        ' Salida is built as type, space, branch number, dash, number, so type X with branch 2 and
        ' number 150 gives "X 2-150". Under PostgreSQL's || rules, a NULL in any part makes the
        ' whole label NULL.
        query &= "|| ' ' || "
        query &= "p.nro_suc_pago "
        query &= "|| '-' ||"
        query &= "p.nro_pago "
        query &= "AS ""Salida"", "
        query &= "pro.raz_soc_proveedor AS ""Proveedor"", "
        query &= "tp.es_ctacte AS ""CtaCte"", "
        query &= "ciic.des_cuenta_imputacion_item_compra AS ""Cuenta"", "
        query &= "cipp.imp_cuenta_imputacion_pago_x_pago AS ""Importe"" "
        query &= "FROM cuentas_imputacion_pagos_x_pagos AS cipp, "
        query &= "cuentas_imputacion_items_compras AS ciic, "
        query &= "pagos AS p, "
        query &= "Proveedores AS pro, "
        query &= "Tipos_pagos AS tp "
        query &= "WHERE cipp.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query &= "AND cipp.fk_id_pago = p.id_pago "
        query &= "AND p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' The joins give one row per imputation line, so a payment split across several accounts
        ' appears once per account unless idCuenta selects one.
        If idTipo <> 0 Then
            query &= "AND tp.id_tipo_pago = " & CStr(idTipo) & " "
        End If
        If idCuenta <> 0 Then
            query &= "AND ciic.id_cuenta_imputacion_item_compra = " & CStr(idCuenta) & " "
        End If

        ' With a cash box, a payment is kept only when the money it moved through that box, summed
        ' over all payment media, is above zero. Each medium is a subquery correlated on p.id_pago
        ' and wrapped in Coalesce, because SUM over no rows is NULL and a single NULL term would
        ' make the whole sum NULL.
        If idCaja <> 0 Then
            query &= "AND "
            query &= "Coalesce("
            'Efectivo
            query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
            query &= "FROM "
            query &= "Efectivo_Medio_de_Pago AS emp, "
            query &= "Efectivo_Medio_De_Pago_en_Pagos AS empp "
            query &= "WHERE "
            query &= "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
            query &= "AND empp.fk_id_caja = " & CStr(idCaja) & " "
            query &= "AND empp.fk_id_pago = p.id_pago) "
            query &= ",0)"
            query &= " + "
            'Otro
            query &= "Coalesce("
            query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
            query &= "FROM "
            query &= "Otro_Medio_de_Pago AS omp, "
            query &= "Otro_Medio_De_Pago_en_Pagos AS ompp "
            query &= "WHERE "
            query &= "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
            query &= "AND ompp.fk_id_caja = " & CStr(idCaja) & " "
            query &= "AND ompp.fk_id_pago = p.id_pago) "
            query &= ",0)"
            query &= " + "
            'Movimiento Cuenta Bancaria
            query &= "Coalesce("
            query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
            query &= "FROM "
            query &= "Movimientos_Cuentas_Bancarias AS mcb, "
            query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
            query &= "WHERE "
            query &= "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
            query &= "AND mcbp.fk_id_caja = " & CStr(idCaja) & " "
            query &= "AND mcbp.fk_id_pago = p.id_pago) "
            query &= ",0)"
            query &= " + "
            'Cheque
            query &= "Coalesce("
            query &= "(SELECT SUM(c.imp_cheque) "
            query &= "FROM "
            query &= "Cheques AS c, "
            query &= "Cheques_en_Pagos AS cp "
            query &= "WHERE "
            query &= "c.id_cheque = cp.fk_id_cheque "
            query &= "AND cp.fk_id_caja = " & CStr(idCaja) & " "
            query &= "AND cp.fk_id_pago = p.id_pago) "
            query &= ",0)"
            query &= " + "
            'Cheque Propio
            query &= "ABS("
            query &= "Coalesce("
            query &= "(SELECT SUM(chp.imp_cheque_propio) "
            query &= "FROM "
            query &= "Cheques_Propios AS chp, "
            query &= "Cheques_Propios_en_Pagos AS cpp "
            query &= "WHERE "
            query &= "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
            query &= "AND cpp.fk_id_caja = " & CStr(idCaja) & " "
            query &= "AND cpp.fk_id_pago = p.id_pago) "
            query &= ",0)"
            query &= ")"
            query &= " + "
            'Notas Credito
            query &= "Coalesce("
            query &= "("
            query &= "(SELECT "
            ' Per item, the base is cantidad × neto, plus porc_desc_item × base / 100, plus
            ' porc_desc_comprobante × that value / 100. IVA is porc_iva × the adjusted value /
            ' 100, and internal taxes add cantidad × imp_int. For example, 2 × 50 = 100; an item
            ' percentage of -10 gives 90; a voucher percentage of 0 keeps 90; IVA 21 adds 18.9;
            ' with no internal tax the total is 108.9.
            query &= "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query &= "+ "
            query &= "(cc.porc_desc_comprobante_compra * "
            query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query &= "/ 100) ) "
            query &= "+ "
            query &= "SUM(icc.porc_iva_item_comprobante_compra * "
            query &= "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query &= "+ "
            query &= "(cc.porc_desc_comprobante_compra * "
            query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query &= "/ 100) ) "
            query &= "/ 100) "
            query &= "+ "
            query &= "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
            query &= "+ "
            query &= "Coalesce( "
            ' Special-regime amounts are summed once per linked voucher. Coalesce turns a payment
            ' with none into 0, so it still counts.
            query &= "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
            query &= "FROM regimenes_especiales_x_comprobantes_compras AS recc, Notas_Creditos_Compras_en_Pagos AS nccpre "
            query &= "WHERE recc.fk_id_comprobante_compra = nccpre.fk_id_comprobante_compra AND nccpre.fk_id_pago = p.id_pago) "
            query &= ", 0 ) "
            query &= "FROM Comprobantes_Compras AS cc, "
            query &= "Items_Comprobantes_Compras AS icc, "
            query &= "Notas_Creditos_Compras_en_Pagos AS nccp "
            query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query &= "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query &= "AND nccp.fk_id_pago = p.id_pago) "
            ' The negated total enters the sum, so cash of 200 and a note of 108.9 leave 91.1 and
            ' the payment is kept. With no linked notes the subquery is NULL and the outer
            ' Coalesce gives 0.
            query &= ") * -1 "
            query &= ",0)"
            ' The test is strictly greater than zero, so a payment whose media in the box are
            ' fully offset by credit notes is left out.
            query &= " > 0 "
        End If

        ' Both dates are needed, and if only one is given no date condition is added. CDate parses
        ' with the current culture, and the times 00:00:00 and 23:59:59 make both end days fully
        ' included.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Rows come out in payment date order; rows with the same date have no defined order among
        ' themselves.
        query &= "ORDER BY p.fec_pago "

        Dim dts As Object
        dts = conPostgreSQL.consultas_DataSet(query)

        Return dts
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' These four methods delegate to the shared conPostgreSQL, so they see the result of the most
    ''' recent query run through that variable by any code, not necessarily by this class.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
