' Reads the link table between supplier payments and supplier current-account adjustments for
' display and totals. One DataSet lists the adjustments a payment was applied to. The other lists
' the payments applied to an adjustment, with each payment's total built from all its means of
' payment minus its credit notes. MaximoValor and traerPagosEnlazadosPorAjuste run single-row
' queries and read one field. Each query method assigns a new connection to conPostgreSQL and
' closes it, and siguiente, estaVacio, primero and CantidadRegistros then act on whatever
' conPostgreSQL holds.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsPagos_en_Ajustes_Cuentas_Corrientes_Proveedores
    Private util As ClasesGestionIntegral.clsUtilidades
    Private query As String

    Public Sub New()
        util = New ClasesGestionIntegral.clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns the highest link id, as text from getCampo. The INSERT in
    ''' clsPago_en_Ajuste_Cuenta_Corriente_Proveedor does not return the id it creates, and this
    ''' value is that new id only if no other insert happened in between.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT MAX(id_pago_en_ajuste_cuenta_corriente_proveedor) AS idPCC FROM pagos_en_ajustes_cuenta_corriente_proveedores"

        Call conPostgreSQL.consultas(query)

        Call conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idPCC")
    End Function

    ''' <summary>
    ''' Lists the adjustments that payment idPago was applied to, sorted by adjustment date. Importe
    ''' is the adjustment amount and Pago is the part of this payment applied to it.
    ''' </summary>
    Public Function getPagos_en_Ajustes_Cuenta_Corriente_Proveedores_IDPago_Dataset(ByVal idPago As Long, Optional ByVal strEsSaldoPagoAnterior As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "accp.id_ajuste_cuenta_corriente_proveedor AS ""ID"", "
        query = query & "accp.fec_ajuste_cuenta_corriente_proveedor AS ""Fecha"", "
        query = query & "accp.des_ajuste_cuenta_corriente_proveedor AS ""Detalle"", "

        ' SUM runs per group of adjustment id, date, detail and applied amount. With one link row
        ' per adjustment and payment, Importe equals the adjustment's own amount; two link rows
        ' with the same amount for the same pair would double it.
        query = query & "Coalesce( "
        query = query & "SUM(accp.imp_ajuste_cuenta_corriente_proveedor) "
        query = query & ",0) "

        query = query & " AS ""Importe"", "

        query = query & "Coalesce( "
        query = query & "paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor "
        query = query & ",0) "
        query = query & "AS ""Pago"" "

        query = query & "FROM ajustes_cuenta_corriente_proveedores AS accp, "
        query = query & "pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query & "WHERE paccp.fk_id_ajuste_cuenta_corriente_proveedor = accp.id_ajuste_cuenta_corriente_proveedor "
        query = query & "AND paccp.fk_id_pago = " & idPago & " "

        ' An empty strEsSaldoPagoAnterior keeps both kinds of rows. Any other value must pass
        ' CBool: "True" keeps only previous-balance rows, "False" keeps only the others, and text
        ' that is not boolean throws.
        If strEsSaldoPagoAnterior <> "" Then
            query = query & "AND paccp.es_saldo_pago_anterior = " & CBool(strEsSaldoPagoAnterior) & " "
        End If


        query = query & "GROUP BY "
        query = query & "accp.id_ajuste_cuenta_corriente_proveedor, "
        query = query & "accp.fec_ajuste_cuenta_corriente_proveedor, "
        query = query & "accp.des_ajuste_cuenta_corriente_proveedor, "
        query = query & "paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor "

        query = query & "ORDER BY "
        query = query & "accp.fec_ajuste_cuenta_corriente_proveedor "


        getPagos_en_Ajustes_Cuenta_Corriente_Proveedores_IDPago_Dataset = conPostgreSQL.consultas_DataSet(query)

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns one row per link to adjustment idACCP, with the payment's id, date, a Salida label,
    ''' the supplier, the computed payment total as Importe, the applied amount as Imputado, the
    ''' notes and the operator.
    ''' </summary>
    Public Function getPagos_en_Ajustes_Cuenta_Corriente_Proveedores_idACCP_Dataset(ByVal idACCP As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "p.id_pago AS ""ID"", "
        query = query & "p.fec_pago AS ""Fecha"", "
        ' Salida joins the payment type description, the branch number and the payment number, so
        ' type X, branch 1 and number 25 give "X 1-25". In PostgreSQL a NULL part makes the whole
        ' label NULL.
        query = query & "tp.des_tipo_pago "
        query = query & "|| ' ' || "
        query = query & "p.nro_suc_pago "
        query = query & "|| '-' ||"
        query = query & "p.nro_pago "
        query = query & "AS ""Salida"", "

        query = query & "pro.raz_soc_proveedor AS ""Proveedor"", "

        ' Importe adds one correlated subquery per means of payment of p. Each is wrapped in
        ' Coalesce, so a payment without that means adds 0 instead of turning the whole sum NULL.
        query = query & "Coalesce("
        query = query & "(SELECT SUM(rg.imp_retencion) "
        query = query & "FROM "
        query = query & "retenciones_ganancias AS rg "
        query = query & "WHERE rg.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        ' Cash and bank deposits are multiplied by imp_equivalente_peso, so 100 at an equivalence
        ' of 350 adds 35000. Card, other, bank-movement and cheque amounts are added as stored.
        query = query & "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query & "FROM "
        query = query & "Efectivo_Medio_de_Pago AS emp, "
        query = query & "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query & "WHERE "
        query = query & "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query & "AND empp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        query = query & "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query & "FROM "
        query = query & "Efectivo_Deposito_Bancario AS edb, "
        query = query & "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query & "WHERE "
        query = query & "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query & "AND edbp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        query = query & "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query & "FROM "
        query = query & "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query & "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        query = query & "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query & "FROM "
        query = query & "Otro_Medio_de_Pago AS omp, "
        query = query & "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query & "WHERE "
        query = query & "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query & "AND ompp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        query = query & "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query & "FROM "
        query = query & "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query & "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query & "WHERE "
        query = query & "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query & "AND mcbp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        query = query & "(SELECT SUM(c.imp_cheque) "
        query = query & "FROM "
        query = query & "Cheques AS c, "
        query = query & "Cheques_en_Pagos AS cp "
        query = query & "WHERE "
        query = query & "c.id_cheque = cp.fk_id_cheque "
        query = query & "AND cp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        query = query & "Coalesce("
        query = query & "(SELECT SUM(cp.imp_cheque_propio) "
        query = query & "FROM "
        query = query & "Cheques_Propios AS cp, "
        query = query & "Cheques_Propios_en_Pagos AS cpp "
        query = query & "WHERE "
        query = query & "cp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query & "AND cpp.fk_id_pago = p.id_pago) "
        query = query & ",0)"

        query = query & " + "

        ' This last term is the total of the credit notes linked to the payment. The * -1 further
        ' down negates it, so it lowers Importe.
        query = query & "Coalesce("
        query = query & "("


        '###############################################################################################
        '###############################################################################################
        'PARA NUEVO CALCULO DE TOTAL DE COMPROBANTES INCLUYENDO DESCUENTOS.

        query = query & "(SELECT "
        ' For each item, the base is quantity times net plus the item percentage of that amount,
        ' and then the document percentage of the result. Percentages are added, so a discount
        ' lowers the total only when stored negative. For example, 2 × 100 = 200, an item
        ' percentage of -10 gives 180, and a document percentage of -5 gives 171.
        query = query & "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "

        'Agregado para incluir los impuestos por items.
        query = query & "+ "
        ' IVA adds the item's percentage of that same adjusted base, so at 21 the 171 above adds
        ' 35.91.
        query = query & "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query & "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "

        query = query & "+ "
        ' Internal taxes add quantity times the per-unit internal amount, with no percentages
        ' applied. Two units at 5 add 10, so the note totals 216.91 and Importe drops by that
        ' amount.
        query = query & "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "

        'SE AGREGA EL IMPORTE DEL REGIMEN ESPECIAL
        query = query & "+ "
        ' Sums the special-regime amounts of every credit note of the payment that has at least
        ' one item. Because this sits in the select list of the aggregated subquery, it only
        ' counts when item rows exist. Otherwise the SUMs are NULL, NULL plus this term is NULL,
        ' and the outer Coalesce makes the whole credit-note term 0.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query & "FROM regimenes_especiales_x_comprobantes_compras AS recc, Notas_Creditos_Compras_en_Pagos AS nccpre "
        query = query & "WHERE recc.fk_id_comprobante_compra = nccpre.fk_id_comprobante_compra AND nccpre.fk_id_pago = p.id_pago "
        query = query & "AND EXISTS (SELECT 1 FROM Items_Comprobantes_Compras AS iccre WHERE iccre.fk_id_comprobante_compra = nccpre.fk_id_comprobante_compra)) "
        query = query & ", 0 ) "

        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Items_Comprobantes_Compras AS icc, "
        query = query & "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND nccp.fk_id_pago = p.id_pago) "
        '###############################################################################################
        '###############################################################################################


        query = query & ") * -1"

        query = query & ",0)"

        query = query & " As ""Importe"", "

        query = query & "Coalesce( "
        query = query & "paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor "
        query = query & ",0) "
        query = query & "AS ""Imputado"", "
        query = query & "p.obs_pago AS ""Observaciones"", "
        query = query & "o.des_operario AS ""Usuario"" "

        query = query & "FROM Pagos AS p, "
        query = query & "pagos_en_ajustes_cuenta_corriente_proveedores AS paccp, "
        query = query & "Operarios AS o, "
        query = query & "Proveedores AS pro, "
        query = query & "Tipos_Pagos AS tp "
        query = query & "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query & "AND paccp.fk_id_pago = p.id_pago "
        query = query & "AND p.fk_id_operario = o.id_operario "
        query = query & "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' A payment appears once per link row to this adjustment, and Imputado shows 0 where the
        ' applied amount is NULL.
        query = query & "AND paccp.fk_id_ajuste_cuenta_corriente_proveedor = " & idACCP & " "
        query = query & "ORDER BY p.fec_pago"

        getPagos_en_Ajustes_Cuenta_Corriente_Proveedores_idACCP_Dataset = conPostgreSQL.consultas_DataSet(query)

        Call conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Returns the total applied to adjustment idAjuste across all payments. An aggregate without
    ''' GROUP BY always returns one row, so estaVacio is false even when there are no links. In that
    ''' case SUM is NULL, and the value goes through util.obtenerNumeroNoNulo before CDbl.
    ''' </summary>
    Public Function traerPagosEnlazadosPorAjuste(ByVal idAjuste As Long) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "

        query = query & "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query & " AS ""Importe"" "

        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query & "WHERE paccp.fk_id_ajuste_cuenta_corriente_proveedor = " & idAjuste & " "

        Call conPostgreSQL.consultas(query)


        If Not conPostgreSQL.estaVacio Then
            traerPagosEnlazadosPorAjuste = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerPagosEnlazadosPorAjuste = 0
        End If

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' These four methods act on the connection object in conPostgreSQL, which every query method
    ''' reassigns. Call them right after the query whose rows are wanted, before any other query
    ''' method runs.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        Call conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
