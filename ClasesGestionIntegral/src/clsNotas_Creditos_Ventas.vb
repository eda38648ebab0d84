' Reads sales credit notes, which are rows tying a sales voucher to the voucher issued as its
' credit note, and totals what those notes amount to for one sales voucher. One query adds the
' item amounts, the note voucher's header discount and its perceptions. getNotas_Creditos_Ventas
' loads the table into conPostgreSQL for the row getters and cursor methods that follow, which
' read that result until another query replaces it.
Imports ClasesConexionGestionIntegral
Public Class clsNotas_Creditos_Ventas
    Dim query As String
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest note id through getCampo. MAX gives NULL when there are no notes.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_nota_credito_venta) AS id_nota_credito_venta FROM Notas_Creditos_Ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_nota_credito_venta")
    End Function

    ''' <summary>
    ''' Loads all rows unfiltered and unordered. Iterate them with primero, siguiente and the
    ''' getters.
    ''' </summary>
    Public Sub getNotas_Creditos_Ventas()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_nota_credito_venta, "
        query &= "fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_nota_credito_venta "
        query &= "FROM Notas_Creditos_Ventas "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getSumaImporte_Notas_Creditos_Ventas_x_ComprobanteVenta(ByVal idComprobante As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' First term, per item: qty*net, plus the iva and discount percentages of that product,
        ' plus qty*internal. For example, qty 1, net 200 and iva 21 give 200 + 42 = 242.
        query = "SELECT Coalesce(SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= "),0) "
        ' Second term: each item amount times its voucher's porc_desc_comprobante_venta /100.
        ' Items totalling 242 with a header discount of 10 add 24.2.
        query &= " + "
        query &= "Coalesce(SUM(( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= ") "
        query &= "* cv.porc_desc_comprobante_venta /100 "
        query &= "),0) "
        query &= "+ "
        ' The perception subquery sums all perception rows of the voucher and counts only on the
        ' voucher's first item row, so a voucher with 3 items and perception 50 adds 50.
        query &= "SUM(Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= ", 0 )) "
        query &= " AS ""Importe"" "
        ' Items are joined to their own voucher cv, so the 'activo' check and the header discount
        ' both come from the credit-note voucher, not from idComprobante.
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Notas_Creditos_Ventas AS ncv "
        query &= "WHERE icv.fk_id_comprobante_venta = ncv.fk_id_comprobante_nota_credito_venta "
        ' Only notes whose fk_id_comprobante_venta equals idComprobante are summed.
        query &= "AND ncv.fk_id_comprobante_venta = " & idComprobante & " "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        ' The header discount is applied per item row, so one row covers all matching notes, and
        ' Coalesce gives 0 when there are none.
        conPostgreSQL.consultas(query)
        Dim valor As Double = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        conPostgreSQL.closeConection()
        Return valor
    End Function

    ''' <summary>
    ''' These getters read the current row left in conPostgreSQL by the last query, so call
    ''' getNotas_Creditos_Ventas first.
    ''' </summary>
    Public Function getid_nota_credito_venta() As Long
        Return conPostgreSQL.getCampo("id_nota_credito_venta")
    End Function
    Public Function getfk_id_comprobante_venta() As Long
        Return conPostgreSQL.getCampo("fk_id_comprobante_venta")
    End Function
    Public Function getfk_id_comprobante_nota_credito_venta() As Long
        Return conPostgreSQL.getCampo("fk_id_comprobante_nota_credito_venta")
    End Function
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Gives the row count of that same last result.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
