' Reads the links between client receipts and current-account adjustments stored in
' recibos_en_ajustes_cuenta_corriente_clientes. One query lists the adjustments a receipt pays,
' with the amount applied to each. Another lists the receipts applied to an adjustment and
' computes each receipt's full total in SQL. A third sums the amounts applied to one adjustment.
' Every query method replaces the shared conPostgreSQL with a new connection, and siguiente,
' estaVacio, primero and CantidadRegistros act on whatever result that object last held, so they
' mean something only after a method that ran consultas.
Imports ClasesConexionGestionIntegral
Imports System.Math
Public Class clsRecibos_en_Ajustes_Cuenta_Corriente_Clientes

    Private query As String
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest link id, read through getCampo once the connection is closed. On an
    ''' empty table MAX yields SQL NULL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_recibo_en_ajuste_cuenta_corriente_cliente) AS idRCV FROM recibos_en_ajustes_cuenta_corriente_clientes"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idRCV")

    End Function

    ''' <summary>
    ''' Retorna todos los AJUSTES de la CTACTE que pertenecen a un RECIBO dado su IDRECIBO
    ''' </summary>
    Public Function getRecibos_en_Ajustes_Cuenta_Corriente_Clientes_IDRecibo_Dataset(ByVal idRecibo As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Returns one row per adjustment linked to the receipt, ordered by adjustment date.
        ' Importe sums the adjustment amount over the grouped link rows, so with one link per
        ' adjustment it equals that adjustment's amount. Recibo is the part of this receipt
        ' applied to it.
        query = "SELECT "
        query &= "accc.id_ajuste_cuenta_corriente_cliente AS ""ID"", "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente AS ""Fecha"", "
        query &= "accc.des_ajuste_cuenta_corriente_cliente AS ""Detalle"", "
        query &= "Coalesce( "
        query &= "SUM(accc.imp_ajuste_cuenta_corriente_cliente) "
        query &= ",0) "
        query &= " AS ""Importe"", "
        query &= "Coalesce( "
        query &= "raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente "
        query &= ",0) "
        query &= "AS ""Recibo"" "
        query &= "FROM ajustes_cuenta_corriente_clientes AS accc, "
        query &= "recibos_en_ajustes_cuenta_corriente_clientes AS raccc "
        query &= "WHERE raccc.fk_id_ajuste_cuenta_corriente_cliente = accc.id_ajuste_cuenta_corriente_cliente "
        query &= "AND raccc.fk_id_recibo = " & idRecibo & " "
        query &= "GROUP BY "
        query &= "accc.id_ajuste_cuenta_corriente_cliente, "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente, "
        query &= "accc.des_ajuste_cuenta_corriente_cliente, "
        query &= "raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente "
        query &= "ORDER BY "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente "

        getRecibos_en_Ajustes_Cuenta_Corriente_Clientes_IDRecibo_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Retorna el importe total de los recibos enlazados a un AJUSTE en la CTACTE 
    ''' </summary>
    ''' <param name="idAjuste"></param>
    Public Function traerRecibosEnlazadosPorAjuste(ByVal idAjuste As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' SUM without GROUP BY yields a single row, holding NULL when the adjustment has no links.
        ' That value is passed through obtenerNumeroNoNulo.
        query = "SELECT "
        query &= "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query &= " AS ""Importe"" "
        query &= "FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc "
        query &= "WHERE raccc.fk_id_ajuste_cuenta_corriente_cliente = " & idAjuste & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerRecibosEnlazadosPorAjuste = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerRecibosEnlazadosPorAjuste = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Retorna todos los RECIBOS que pertenecen a un AJUSTE dado su idACCC.
    ''' </summary>
    Public Function getRecibos_en_Ajustes_Cuenta_Corriente_Clientes_idACCC_Dataset(ByVal idACCC As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Importe adds every payment kind attached to the receipt. Each subquery is wrapped in
        ' Coalesce, so a receipt lacking that kind adds 0 instead of making the whole sum NULL.
        query = "SELECT "
        query &= "r.id_recibo AS ""ID"", "
        query &= "r.fec_recibo AS ""Fecha"", "
        query &= "tr.des_tipo_recibo "
        query &= "|| ' ' || "
        query &= "r.nro_suc_recibo "
        query &= "|| '-' ||"
        query &= "r.nro_recibo "
        query &= "AS ""Entrada"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce("
        ' Cash amounts are multiplied by their peso equivalence before summing: 100 at 350 adds
        ' 35000.
        query &= "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query &= "FROM "
        query &= "Efectivo_Medio_de_Pago AS emp, "
        query &= "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query &= "WHERE "
        query &= "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query &= "AND empr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= " + " ' y los sumamos
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce("
        query &= "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query &= "FROM "
        query &= "Otro_Medio_de_Pago AS omp, "
        query &= "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query &= "WHERE "
        query &= "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query &= "AND ompr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= " + " ' y los sumamos
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce("
        query &= "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "FROM "
        query &= "Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE "
        query &= "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= " + " ' y los sumamos
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce("
        query &= "(SELECT SUM(c.imp_cheque) "
        query &= "FROM "
        query &= "Cheques AS c, "
        query &= "Cheques_en_Recibos AS cr "
        query &= "WHERE "
        query &= "c.id_cheque = cr.fk_id_cheque "
        query &= "AND cr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= " + " ' y los sumamos
        '---------------------------------------------------------------------------------------------------
        query &= "ABS("              ' traemos el VALOR ABSOLUTO
        query &= "Coalesce("
        query &= "(SELECT SUM(cor.imp_comprobante_retencion) "
        query &= "FROM "
        query &= "Comprobantes_Retenciones AS cor, "
        query &= "Comprobantes_Retenciones_en_Recibos AS corr "
        query &= "WHERE "
        query &= "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query &= "AND corr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= ")"                 ' cerramos el VALOR ABSOLUTO
        query &= " + " ' y los sumamos
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce("
        query &= "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query &= "FROM "
        query &= "Movimientos_tarjeta_credito AS mtc, "
        query &= "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query &= "WHERE "
        query &= "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query &= "AND mtcr.fk_id_recibo = r.id_recibo) "
        query &= ",0)"
        query &= " + " ' y los sumamos
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce("
        ' Credit notes attached to the receipt are recomputed from their items, and the result is
        ' multiplied by -1 so that they subtract from the total.
        query &= "("        ' extraemos el VALOR NEGATIVO

        query &= "(SELECT "

        '------------------------------ BASE IMPONIBLE
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        '------------------------------ DESCUENTO CV
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        '------------------------------ IVA due to desc in item
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        '------------------------------ IVA due to desc in cv
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        ' ------------------------------ IMPUESTOS INTERNOS
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "

        '---------------------------------------------------------------------------------------------------
        query &= "+ "
        query &= "Coalesce( "
        ' Perceptions belong to the voucher, but the join repeats them on every item row. The CASE
        ' keeps them only on the row with the lowest item id, so a three-item voucher with 50 of
        ' perceptions adds 50, not 150.
        query &= "SUM((SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= "), 0 ) "
        query &= "FROM "
        query &= "Comprobantes_ventas AS cv, "
        query &= "Items_Comprobantes_ventas AS icv, "
        query &= "Notas_Creditos_Ventas_en_Recibos AS ncvr "
        query &= "WHERE ncvr.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND ncvr.fk_id_recibo = r.id_recibo) "
        query &= ") * -1"
        ' When the receipt has no credit notes the aggregate is NULL, the negation stays NULL, and
        ' Coalesce turns that part into 0.
        query &= ",0)"
        query &= " As ""Importe"", "
        '---------------------------------------------------------------------------------------------------
        query &= "Coalesce( "
        query &= "raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente "
        query &= ",0) "
        query &= "AS ""Imputado"", "
        '-------------------------------------------------------------------------------------------
        query &= "r.obs_recibo AS ""Observaciones"", "
        query &= "o.des_operario AS ""Usuario"" "
        '-------------------------------------------------------------------------------------------
        query &= "FROM Recibos AS r, "
        query &= "recibos_en_ajustes_cuenta_corriente_clientes AS raccc, "
        query &= "Operarios AS o, "
        query &= "Clientes AS c, "
        query &= "Tipos_Recibos AS tr "
        query &= "WHERE r.fk_id_cliente = c.id_cliente "
        query &= "AND raccc.fk_id_recibo = r.id_recibo "
        query &= "AND r.fk_id_operario = o.id_operario "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query &= "AND raccc.fk_id_ajuste_cuenta_corriente_cliente = " & idACCC & " "
        query &= "ORDER BY r.fec_recibo"

        getRecibos_en_Ajustes_Cuenta_Corriente_Clientes_idACCC_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Moves through the result of the last consultas call on the shared connection.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Returns to the first row of that same last result.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of that same last result.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
