' Reads the purchase imputation accounts and totals purchase vouchers by account from PostgreSQL.
' Each query method stores a new ClasesConexionGestionIntegral.clsConectarPostgreSQL object in
' conPostgreSQL, opens it, builds its SQL in the query field and then closes it. conPostgreSQL is
' not declared here; it is reached through the Imports line. The DataSet methods return their
' result directly. MaximoValor loads its result with consultas, and the getter and cursor methods
' at the end read from whatever object conPostgreSQL holds, so they are used after a call that
' filled it. The report queries share one per-line amount formula and one inclusive window on the
' accounting date.
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsCuentas_Imputacion_Items_Compras
    ''' <summary>
    ''' SQL text buffer. Each method starts it with a plain assignment before appending, so text
    ''' from an earlier call never carries into the next query.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Gets the highest account id with MAX. The alias repeats the column name so that getCampo can
    ''' read the value back under that name, and it is returned as a String.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_cuenta_imputacion_item_compra) AS id_cuenta_imputacion_item_compra FROM Cuentas_Imputacion_Items_Compras"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("id_cuenta_imputacion_item_compra")
    End Function
    
    ''' <summary>
    ''' Lists every account for selection, with the columns renamed to the display headers ID and
    ''' Descripción and the rows sorted by description rather than by id.
    ''' </summary>
    Public Function getCuentas_Imputacion_Items_Compras_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT ciic.id_cuenta_imputacion_item_compra AS ""ID"", "
        query &= "ciic.des_cuenta_imputacion_item_compra AS ""Descripción"" "
        query &= "FROM Cuentas_Imputacion_Items_Compras AS ciic "
        query &= "ORDER BY ciic.des_cuenta_imputacion_item_compra"

        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return data
    End Function

    ''' <summary>
    ''' Totals the purchase items of each account within the accounting-date window, giving one row
    ''' per account with ID, Cuenta and Total. Only active vouchers whose type is flagged for the
    ''' IVA book are counted. Accounts with no matching items get no row.
    ''' </summary>
    Public Function getImputacionesContablesCompras_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal boolIncluirCtaCte As Boolean) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "ciic.id_cuenta_imputacion_item_compra AS ""ID"", "
        query &= "ciic.des_cuenta_imputacion_item_compra AS ""Cuenta"", "
        ' For each item line the base is quantity × net unit amount. The item percentage is
        ' applied to it, then the voucher percentage is applied to that result, and both are added
        ' rather than subtracted. Example: quantity 2, net 50, item -10, voucher 5 gives 100 → 90
        ' → 94.5, so negative percentages lower the amount.
        query &= "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        ' Internal taxes are quantity × unit internal amount, summed on their own and added
        ' outside the percentage terms, so no percentage touches them. With 2 × 3 the example line
        ' totals 94.5 + 6 = 100.5.
        query &= "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query &= " AS ""Total"" "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc, "
        query &= "cuentas_imputacion_items_compras AS ciic "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND icc.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query &= "AND cc.estado_comprobante_compra = 'activo' "
        query &= "AND tcc.se_incluye_en_libro_iva = True "

        ' When boolIncluirCtaCte is False, only voucher types with es_ctacte true are kept. When
        ' it is True, the flag is not filtered, so both kinds are counted.
        If Not boolIncluirCtaCte Then
            query &= "AND tcc.es_ctacte = true "
        End If

        ' CDate reads the incoming strings with the current culture and throws on text it cannot
        ' parse. Rewriting them as an ISO date plus a time makes the start begin at midnight of
        ' the first day and the end reach the last second of the last day, so BETWEEN includes
        ' both whole days.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query &= "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query &= "GROUP BY ciic.id_cuenta_imputacion_item_compra,"
        query &= "ciic.des_cuenta_imputacion_item_compra "

        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return data
    End Function

    ''' <summary>
    ''' Uses the same amount formula as getImputacionesContablesCompras_DataSet, but sums per
    ''' result-statement group of the accounts and orders by the group's order column. Unlike that
    ''' method, it does not require the voucher type to be flagged for the IVA book.
    ''' </summary>
    Public Function getImputacionesContablesCompras_x_EstadoResultado_DataSet(ByVal fechaDesde As String, _
                                                                              ByVal fechaHasta As String, _
                                                                              ByVal boolIncluirCtaCte As Boolean, _
                                                                              ByVal strIgualA As String, _
                                                                              ByVal strDistintoA As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "ciic.des_grupo_estado_resultado AS ""Grupo"", "
        query &= "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query &= " AS ""Total"" "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Tipos_Comprobantes_Compras AS tcc, "
        query &= "cuentas_imputacion_items_compras AS ciic "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND icc.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query &= "AND cc.estado_comprobante_compra = 'activo' "

        If Not boolIncluirCtaCte Then
            query &= "AND tcc.es_ctacte = true "
        End If

        ' A non-empty strIgualA keeps only that group and also drops accounts whose group is
        ' empty. Single quotes are doubled so the value stays one SQL literal. An empty string
        ' adds no filter.
        If strIgualA <> "" Then
            query &= "AND (ciic.des_grupo_estado_resultado <> '' "
            query &= "AND ciic.des_grupo_estado_resultado = '" & Replace(strIgualA, "'", "''") & "') "
        End If

        ' A non-empty strDistintoA excludes that group and also leaves out accounts with an empty
        ' group. It can be combined with strIgualA, and both conditions then apply.
        If strDistintoA <> "" Then
            query &= "AND (ciic.des_grupo_estado_resultado <> '' "
            query &= "AND ciic.des_grupo_estado_resultado <> '" & Replace(strDistintoA, "'", "''") & "') "
        End If


        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query &= "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        ' orden_grupo_estado_resultado must be grouped on for the ORDER BY to be valid. Two
        ' accounts that share a group name but have different order values therefore give two
        ' rows.
        query &= "GROUP BY ciic.des_grupo_estado_resultado, "
        query &= "ciic.orden_grupo_estado_resultado "
        query &= "ORDER BY ciic.orden_grupo_estado_resultado "

        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return data
    End Function


    ''' <summary>
    ''' Lists purchases per voucher and account with date, formatted voucher number, Neto, I.V.A.,
    ''' Total, supplier name and CUIT. An idCuenta of 0 returns all accounts.
    ''' </summary>
    Public Function getImputacionesContablesComprasDetallado_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal idCuenta As Long, ByVal boolIncluirCtaCte As Boolean) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "ciic.id_cuenta_imputacion_item_compra AS ""ID"", "
        query &= "ciic.des_cuenta_imputacion_item_compra AS ""Cuenta"", "
        query &= "cc.fec_comprobante_compra AS ""Fecha"", "
        query &= "tcc.des_tipo_comprobante_compra "
        query &= "|| ' ' || "
        ' The label is the type description, a space, the branch number left-padded with zeros to
        ' 4 digits, a dash, and the number padded to 8. Branch 12 and number 345 give
        ' 0012-00000345. repeat yields nothing for longer numbers, which are shown unpadded.
        query &= "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
        query &= "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        ' Neto here includes internal taxes, unlike the sales detail, where they have a column of
        ' their own.
        query &= " AS ""Neto"", "
        ' I.V.A. applies each item's percentage to its line amount after the percentages, without
        ' internal taxes. In the running example, 21 on 94.5 gives 19.845.
        query &= "SUM(icc.porc_iva_item_comprobante_compra * "
        query &= "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "+ "
        query &= "(cc.porc_desc_comprobante_compra * "
        query &= "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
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
        ' The special-regime amounts of the whole voucher are added once per output row through a
        ' correlated subquery. Coalesce turns a voucher that has none into 0, so Total does not
        ' become NULL. The running example would give 94.5 + 19.845 + 6 + regimes.
        query &= "Coalesce( "
        query &= "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query &= "FROM regimenes_especiales_x_comprobantes_compras AS recc "
        query &= "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
        query &= ", 0 ) "
        query &= " AS ""Total"", "
        query &= "p.raz_soc_proveedor AS ""Proveedor"", "
        query &= "p.cuit_proveedor AS ""CUIT"" "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Proveedores AS p, "
        query &= "Tipos_Comprobantes_Compras AS tcc, "
        query &= "cuentas_imputacion_items_compras AS ciic "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND cc.fk_id_proveedor = p.id_proveedor "
        query &= "AND icc.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query &= "AND cc.estado_comprobante_compra = 'activo' "

        If Not boolIncluirCtaCte Then
            query &= "AND tcc.es_ctacte = true "
        End If

        'si viene una cuenta imputable
        If idCuenta <> 0 Then
            query &= "AND (icc.fk_id_cuenta_imputacion_item_compra = " & idCuenta & ") "
        End If

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query &= "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        ' The label expression is repeated verbatim in GROUP BY because it is selected without
        ' aggregation. Grouping by voucher id keeps apart two vouchers with the same date and
        ' label, and it also allows the correlated subquery to use cc.id_comprobante_compra.
        query &= "GROUP BY ciic.id_cuenta_imputacion_item_compra,"
        query &= "ciic.des_cuenta_imputacion_item_compra, "
        query &= "cc.fec_comprobante_compra, "
        query &= "cc.id_comprobante_compra, "
        query &= "tcc.des_tipo_comprobante_compra "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra, "
        query &= "p.raz_soc_proveedor, "
        query &= "p.cuit_proveedor "

        Dim data As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return data
    End Function

    ''' <summary>
    ''' This getter and the cursor helpers below read the result loaded into conPostgreSQL through
    ''' consultas, not the returned DataSets. The value from getCampo is converted to Long on
    ''' return.
    ''' </summary>
    Public Function getid_cuenta_imputacion_item_compra() As Long
        Return conPostgreSQL.getCampo("id_cuenta_imputacion_item_compra")
    End Function

    Public Function getdes_cuenta_imputacion_item_compra() As String
        Return conPostgreSQL.getCampo("des_cuenta_imputacion_item_compra")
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
