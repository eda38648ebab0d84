' Reads receipt imputation lines, each pairing a receipt with a sales-item account and an amount,
' and returns them as DataSets. One method lists the lines of one receipt or of every receipt. The
' other builds a report joined with receipt, client and receipt type, optionally narrowed by type,
' account, cash box and date range. Both keep their connection in the shared conPostgreSQL and
' close it before returning, and the navigation methods delegate to whatever that variable last
' held. The cash-box condition adds every medium a receipt brought into the box, subtracts its
' credit notes and keeps receipts whose total is above zero.
Imports ClasesConexionGestionIntegral

Public Class clsCuentas_Imputacion_Recibos_x_Recibos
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
    ''' An idRecibo of 0 returns the lines of every receipt, and the quoted aliases keep the
    ''' capitals of ID, Cuenta and Importe as DataSet column names.
    ''' </summary>
    Public Function getCuentasImputacionRecibos_x_idRecibo_DataSet(Optional ByVal idRecibo As Long = 0) As DataSet
        Dim dts As DataSet = Nothing
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "ciiv.id_cuenta_imputacion_item_venta AS ""ID"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Cuenta"", "
        query &= "cirr.imp_cuenta_imputacion_recibo_x_recibo AS ""Importe"" "
        query &= "FROM cuentas_imputacion_recibos_x_recibos AS cirr, "
        query &= "cuentas_imputacion_items_ventas AS ciiv "
        query &= "WHERE cirr.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        If idRecibo <> 0 Then
            query &= "AND cirr.fk_id_recibo = " & CStr(idRecibo) & " "
        End If

        dts = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
        Return dts
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding the DataSet; arguments left
    ''' at 0 or empty add no condition.
    ''' </summary>
    Public Function getCuentasImputacionRecibosDetallado_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", _
                                                    Optional ByVal idCuenta As Long = 0, Optional ByVal idTipo As Long = 0, Optional ByVal idCaja As Long = 0)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Finally closes the connection even when CDate rejects a date or the query fails, and it
        ' runs before the Return inside Try hands back the DataSet.
        Try

        query = "SELECT "
        query &= "r.id_recibo AS ""ID"", "
        query &= "r.fec_recibo AS ""Fecha"", "
        query &= "tr.des_tipo_recibo AS ""Tipo"", "
        query &= "tr.des_tipo_recibo "
        ' Entrada is built as type, space, branch, dash, number, so type R with branch 1 and
        ' number 42 gives "R 1-42"; a NULL in any part gives a NULL label.
        query &= "|| ' ' || "
        query &= "r.nro_suc_recibo "
        query &= "|| '-' ||"
        query &= "r.nro_recibo "
        query &= "AS ""Entrada"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "tr.es_ctacte AS ""CtaCte"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Cuenta"", "
        query &= "cirr.imp_cuenta_imputacion_recibo_x_recibo AS ""Importe"" "
        query &= "FROM cuentas_imputacion_recibos_x_recibos AS cirr, "
        query &= "cuentas_imputacion_items_ventas AS ciiv, "
        query &= "Recibos AS r, "
        query &= "Clientes AS c, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE cirr.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        ' The joins give one row per imputation line, so a receipt spread over two accounts
        ' appears twice unless idCuenta selects one.
        query &= "AND cirr.fk_id_recibo = r.id_recibo "
        query &= "AND r.fk_id_cliente = c.id_cliente "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        If idTipo <> 0 Then
            query &= "AND tr.id_tipo_recibo = " & CStr(idTipo) & " "
        End If
        If idCuenta <> 0 Then
            query &= "AND ciiv.id_cuenta_imputacion_item_venta = " & CStr(idCuenta) & " "
        End If

        ' Each medium is a subquery correlated on r.id_recibo, limited to the cash box and wrapped
        ' in Coalesce, so a medium the receipt did not use adds 0 instead of making the sum NULL.
        If idCaja <> 0 Then
            query &= "AND "
            query &= "Coalesce("
            'Efectivo
            query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
            query &= "FROM "
            query &= "Efectivo_Medio_de_Pago AS emp, "
            query &= "Efectivo_Medio_De_Pago_en_Recibos AS empr "
            query &= "WHERE "
            query &= "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
            ' Inside the outer idCaja block this test is always true, so every medium subquery is
            ' tied to the cash box.
            If idCaja <> 0 Then
                query &= "AND empr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND empr.fk_id_recibo = r.id_recibo) "
            query &= ",0)"
            query &= " + "
            'Otro
            query &= "Coalesce("
            query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
            query &= "FROM "
            query &= "Otro_Medio_de_Pago AS omp, "
            query &= "Otro_Medio_De_Pago_en_Recibos AS ompr "
            query &= "WHERE "
            query &= "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
            If idCaja <> 0 Then
                query &= "AND ompr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND ompr.fk_id_recibo = r.id_recibo) "
            query &= ",0)"
            query &= " + "
            'Movimiento Cuenta Bancaria
            query &= "Coalesce("
            query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
            query &= "FROM "
            query &= "Movimientos_Cuentas_Bancarias AS mcb, "
            query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
            query &= "WHERE "
            query &= "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
            If idCaja <> 0 Then
                query &= "AND mcbr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND mcbr.fk_id_recibo = r.id_recibo) "
            query &= ",0)"
            query &= " + "
            'Cheque
            query &= "Coalesce("
            query &= "(SELECT SUM(c.imp_cheque) "
            query &= "FROM "
            query &= "Cheques AS c, "
            query &= "Cheques_en_Recibos AS cr "
            query &= "WHERE "
            query &= "c.id_cheque = cr.fk_id_cheque "
            If idCaja <> 0 Then
                query &= "AND cr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND cr.fk_id_recibo = r.id_recibo) "
            query &= ",0)"
            query &= " + "
            'Comprobante Retencion
            query &= "ABS("
            query &= "Coalesce("
            query &= "(SELECT SUM(cor.imp_comprobante_retencion) "
            query &= "FROM "
            query &= "Comprobantes_Retenciones AS cor, "
            query &= "Comprobantes_Retenciones_en_Recibos AS corr "
            query &= "WHERE "
            query &= "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
            If idCaja <> 0 Then
                query &= "AND corr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND corr.fk_id_recibo = r.id_recibo) "
            query &= ",0)"
            query &= ")"
            query &= " + "
            'Movimiento de Tarjeta de Credito
            query &= "Coalesce("
            ' Credit card movements are summed at face value, with no equivalence factor as cash
            ' has.
            query &= "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
            query &= "FROM "
            query &= "Movimientos_tarjeta_credito AS mtc, "
            query &= "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
            query &= "WHERE "
            query &= "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
            If idCaja <> 0 Then
                query &= "AND mtcr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND mtcr.fk_id_recibo = r.id_recibo) "
            query &= ",0)"
            query &= " + "
            'Notas Credito. Son negativas en el total pero positivas en los recibos.
            'Entonces se invierte el saldo
            query &= "Coalesce("
            query &= "("
            query &= "(SELECT "
            ' This uses the same item formula as the payment report, on sales items: cantidad ×
            ' neto, adjusted by the item percentage and then the voucher percentage over 100, plus
            ' IVA on that value, plus cantidad × imp_int. One unit at 200 with no discounts, IVA
            ' 10.5 and an internal tax of 5 gives 200 + 21 + 5 = 226.
            query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "+ "
            query &= "(cv.porc_desc_comprobante_venta * "
            query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "/ 100) ) "
            query &= "+ "
            query &= "SUM(icv.porc_iva_item_comprobante_venta * "
            query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "+ "
            query &= "(cv.porc_desc_comprobante_venta * "
            query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "/ 100) ) "
            query &= "/ 100) "
            query &= "+ "
            query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
            query &= "+ "
            query &= "Coalesce( "
            ' Perceptions of the credit notes linked to this receipt in this box are added once to
            ' the note total, and Coalesce makes a receipt with none add 0.
            query &= "(SELECT SUM(pcv.imp_percepcion) "
            query &= "FROM percepciones_x_comprobantes_ventas AS pcv, "
            query &= "Notas_Creditos_Ventas_en_Recibos AS ncvp "
            query &= "WHERE pcv.fk_id_comprobante_venta = ncvp.fk_id_comprobante_venta "
            query &= "AND ncvp.fk_id_caja = " & CStr(idCaja) & " "
            query &= "AND ncvp.fk_id_recibo = r.id_recibo) "
            query &= ", 0 ) "
            query &= "FROM "
            query &= "Comprobantes_ventas AS cv, "
            query &= "Items_Comprobantes_ventas AS icv, "
            query &= "Notas_Creditos_Ventas_en_Recibos AS ncvr "
            ' When no credit note matches, the sums here are NULL, and the outer Coalesce turns
            ' the credit-note term into 0.
            query &= "WHERE ncvr.fk_id_comprobante_venta = cv.id_comprobante_venta "
            query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
            If idCaja <> 0 Then
                query &= "AND ncvr.fk_id_caja = " & CStr(idCaja) & " "
            End If
            query &= "AND ncvr.fk_id_recibo = r.id_recibo) "
            ' With cash of 150 and the 226 note above, the total is 150 - 226 = -76, which fails
            ' the > 0 test and drops the receipt.
            query &= ") * -1"
            query &= ",0)"
            query &= " > 0 "
        End If

        ' Both dates are required together. CDate uses the current culture, and the bounds
        ' 00:00:00 and 23:59:59 include both end days in full.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Rows come out in receipt date order; rows with the same date have no defined order among
        ' themselves.
        query &= "ORDER BY r.fec_recibo "

        Dim dts As Object
        dts = conPostgreSQL.consultas_DataSet(query)

        Return dts
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' These four methods act on the shared conPostgreSQL, so they reflect the most recent query
    ''' run through that variable by any code.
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
