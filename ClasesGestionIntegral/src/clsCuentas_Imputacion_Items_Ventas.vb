' Reads the sales imputation accounts and totals sales vouchers by account from PostgreSQL,
' following the same pattern as the purchase class. Each query method stores a new connection
' object in conPostgreSQL, opens it, builds SQL in the query field and closes it. The two report
' methods close it in a Finally block, so the close also runs when CDate or the query throws. The
' getter and cursor methods at the end read whatever result the object in conPostgreSQL holds, so
' they are used after MaximoValor or another call that fills it.
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsCuentas_Imputacion_Items_Ventas
    ''' <summary>
    ''' SQL text buffer. Each method resets it with a plain assignment before appending, so no text
    ''' carries over between calls.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Returns the highest account id as a String. The MAX alias repeats the column name so that
    ''' getCampo finds it by that name.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_cuenta_imputacion_item_venta) AS id_cuenta_imputacion_item_venta FROM Cuentas_Imputacion_Items_Ventas"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("id_cuenta_imputacion_item_venta")
    End Function
    
    ''' <summary>
    ''' Lists every sales account under the display headers ID and Descripción, sorted by
    ''' description.
    ''' </summary>
    Public Function getCuentas_Imputacion_Items_Ventas_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT ciiv.id_cuenta_imputacion_item_venta AS ""ID"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Descripción"" "
        query &= "FROM Cuentas_Imputacion_Items_Ventas AS ciiv "
        query &= "ORDER BY ciiv.des_cuenta_imputacion_item_venta"

        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return data
    End Function

    ''' <summary>
    ''' Totals the sales items of each account within the accounting-date window. Only active
    ''' vouchers whose type is flagged for the IVA book are counted. This method takes no cuenta
    ''' corriente switch, so the es_ctacte flag is never filtered here.
    ''' </summary>
    Public Function getImputacionesContablesVentas_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "ciiv.id_cuenta_imputacion_item_venta AS ""ID"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Cuenta"", "
        ' Line amount is quantity × net, plus the item percentage of that, plus the voucher
        ' percentage of the result. Quantity 2, net 50, item -10 and voucher 5 give 100 → 90 →
        ' 94.5. Internal taxes of 2 × 3 are added outside, for a total of 100.5.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= " AS ""Total"" "
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "cuentas_imputacion_items_ventas AS ciiv "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND icv.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.se_incluye_en_libro_iva = True "

        ' CDate throws on strings it cannot parse under the current culture. The times stretch the
        ' window from midnight of the first day to the last second of the last day, so BETWEEN
        ' covers both whole days.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query &= "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query &= "GROUP BY ciiv.id_cuenta_imputacion_item_venta,"
        query &= "ciiv.des_cuenta_imputacion_item_venta "

        ' The Return inside Try still runs Finally, so the connection is closed after the DataSet
        ' is built.
        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return data
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Lists sales per voucher and account with date, formatted voucher number, Neto, I.V.A.,
    ''' internal taxes, perceptions, Total, customer name and document. An idCuenta of 0 covers all
    ''' accounts.
    ''' </summary>
    Public Function getImputacionesContablesVentasDetallado_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal idCuenta As Long, ByVal boolIncluirCtaCte As Boolean) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "ciiv.id_cuenta_imputacion_item_venta AS ""ID"", "
        query &= "ciiv.des_cuenta_imputacion_item_venta AS ""Cuenta"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        ' The branch number is padded to 4 digits and the voucher number to 8, joined by a dash
        ' after the type description. Branch 12 and number 345 give 0012-00000345. Numbers that
        ' are already longer are left as they are.
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        ' Neto here excludes internal taxes, which get their own Imp. Int. column.
        query &= "As ""Neto"","
        ' I.V.A. is each item's percentage of its adjusted line amount. 21 on the example's 94.5
        ' gives 19.845.
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "

        ' Internal taxes are summed separately as quantity × unit internal amount, giving 6 in the
        ' example.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "

        ' The correlated subquery sums the voucher's perceptions, and Coalesce returns 0 when
        ' there are none. It is valid because cv.id_comprobante_venta is in the GROUP BY.
        query &= "Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= "AS ""Percepciones"", "

        ' Total repeats the Neto, I.V.A., Imp. Int. and Percepciones expressions and adds them.
        ' The example gives 94.5 + 19.845 + 6 + perceptions. Any change to one column must be
        ' mirrored here.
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
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " AS ""Total"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "c.doc_cliente AS ""CUIT"" "
        query &= "FROM Items_Comprobantes_ventas AS icv, "
        query &= "Comprobantes_ventas AS cv, "
        query &= "Clientes AS c, "
        query &= "Tipos_Comprobantes_ventas AS tcv, "
        query &= "cuentas_imputacion_items_ventas AS ciiv "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        ' False keeps only voucher types with es_ctacte true. True applies no filter on that flag.
        If Not boolIncluirCtaCte Then
            query &= "AND tcv.es_ctacte = true "
        End If

        'si viene una cuenta imputable
        If idCuenta <> 0 Then
            ' idCuenta is a Long and is concatenated as digits, so it needs no quoting.
            query &= "AND (icv.fk_id_cuenta_imputacion_item_venta = " & idCuenta & ") "
        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query &= "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        ' The label expression is repeated because it is selected unaggregated. Grouping by
        ' voucher id keeps vouchers with the same date and label as separate rows.
        query &= "GROUP BY ciiv.id_cuenta_imputacion_item_venta,"
        query &= "ciiv.des_cuenta_imputacion_item_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.id_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query &= "c.raz_soc_cliente, "
        query &= "c.doc_cliente  "


        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return data
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' This getter and the cursor helpers below read the result held by conPostgreSQL from
    ''' consultas, not the returned DataSets. The value from getCampo is converted to Long on
    ''' return.
    ''' </summary>
    Public Function getid_cuenta_imputacion_item_venta() As Long
        Return conPostgreSQL.getCampo("id_cuenta_imputacion_item_venta")
    End Function

    Public Function getdes_cuenta_imputacion_item_venta() As String
        Return conPostgreSQL.getCampo("des_cuenta_imputacion_item_venta")
    End Function
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
