' Tells whether a customer has older sale vouchers that are still unpaid, by opening a PostgreSQL
' connection, running one query and checking whether it returned any rows.
Imports System.Data.Odbc

Partial Public Class clsComprobantes_Ventas

    Public Function existenComprobantesImpagosAnteriores(ByVal idComprobanteVenta As Long, ByVal idCliente As Long) As Boolean

        'Devuelve verdadero si el cliente tiene comprobantres de ventas impagos anteriores al ingresado como parámetro.

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cv.id_comprobante_venta "
        query = query & "FROM Comprobantes_Ventas AS cv, "
        query = query & "Tipos_Comprobantes_Ventas tcv "
        query = query & "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND tcv.es_nc = false "
        query = query & "AND cv.genera_cta_cte = True "
        ' Only vouchers dated strictly earlier count, so one with the same date as the given
        ' voucher is ignored; if that voucher does not exist or belongs to another customer, the
        ' subquery gives no date and the result is False.
        query = query & "AND cv.fec_comprobante_venta < (SELECT cvv.fec_comprobante_venta FROM Comprobantes_Ventas cvv WHERE cvv.id_comprobante_venta = " & idComprobanteVenta & " AND cvv.fk_id_cliente = " & idCliente & ") "
        query = query & "AND cv.fk_id_cliente = " & idCliente & " "
        ' Any voucher linked to a receipt counts as paid here.
        query = query & "AND cv.id_comprobante_venta NOT IN (SELECT rcv.fk_id_comprobante_venta FROM Recibos_en_Comprobantes_Ventas AS rcv) "

        conPostgreSQL.consultas(query)

        Dim b As Boolean
        If Not conPostgreSQL.estaVacio() Then
            b = True
        Else
            b = False
        End If

        conPostgreSQL.closeConection()

        Return b

    End Function

End Class
