' Reads purchase credit notes, which are rows tying a purchase voucher to the voucher issued as
' its credit note, and totals the item amounts of those notes for one purchase voucher.
' getNotas_Creditos_Compras loads the whole table into conPostgreSQL. The row getters, siguiente,
' primero, estaVacio and CantidadRegistros then walk that result, so they must follow it with no
' other query run through conPostgreSQL in between. The sum functions open, query and close on
' their own and return a Double.
Imports ClasesConexionGestionIntegral
Public Class clsNotas_Creditos_Compras
    Dim query As String
    Dim util As New clsUtilidades


    ''' <summary>
    ''' Returns the highest note id as getCampo gives it. MAX yields NULL when the table has no
    ''' rows.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_nota_credito_compra) AS id_nota_credito_compra FROM Notas_Creditos_Compras"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_nota_credito_compra")
    End Function

    ''' <summary>
    ''' Loads every note row with no filter or ordering. The result is reachable only through the
    ''' getters and cursor methods below.
    ''' </summary>
    Public Sub getNotas_Creditos_Compras()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_nota_credito_compra, "
        query &= "fk_id_comprobante_compra, "
        query &= "fk_id_comprobante_nota_credito_compra "
        query &= "FROM Notas_Creditos_Compras "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' Per item the amount is qty*net + iva% of qty*net /100 + desc% of qty*net /100 +
    ''' qty*internal. For example, qty 2, net 100, iva 21, desc 0 and internal 5 give 200 + 42 + 0 +
    ''' 10 = 252. Only items of note vouchers linked to idComprobante count, and Coalesce yields 0
    ''' when none match.
    ''' </summary>
    Public Function getSumaImporte_Notas_Creditos_Compras_x_ComprobanteCompra(ByVal idComprobante As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT Coalesce(SUM( "
        query &= "(icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) "
        query &= "+ "
        query &= "((icc.porc_iva_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100) "
        query &= "+ "
        query &= "((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100) "
        query &= "+ "
        query &= "(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra) "
        query &= "),0) AS Importe "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Notas_Creditos_Compras AS ncc "
        query &= "WHERE icc.fk_id_comprobante_compra = ncc.fk_id_comprobante_nota_credito_compra "
        query &= "AND ncc.fk_id_comprobante_compra = " & idComprobante & " "
        query &= "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        ' cc is joined on the item's own voucher, so the 'activo' check applies to the credit-note
        ' voucher, not to the purchase voucher passed in.
        query &= "AND cc.estado_comprobante_compra = 'activo' "
        conPostgreSQL.consultas(query)
        Dim valor As Double = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        conPostgreSQL.closeConection()

        Return valor
    End Function
    ''' <summary>
    ''' Gives the same total but leaves out the note voucher idNC, so the result covers only the
    ''' other notes of that purchase voucher.
    ''' </summary>
    Public Function getSumaImporte_Notas_Creditos_Compras_x_ComprobanteCompraEditar(ByVal idComprobante As Long, ByVal idNC As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT Coalesce(SUM( "
        query &= "(icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) "
        query &= "+ "
        query &= "((icc.porc_iva_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100) "
        query &= "+ "
        query &= "((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100) "
        query &= "+ "
        query &= "(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra) "
        query &= "),0) AS Importe "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "Comprobantes_Compras AS cc, "
        query &= "Notas_Creditos_Compras AS ncc "
        query &= "WHERE icc.fk_id_comprobante_compra = ncc.fk_id_comprobante_nota_credito_compra "
        query &= "AND ncc.fk_id_comprobante_compra = " & idComprobante & " "
        query &= "AND ncc.fk_id_comprobante_nota_credito_compra <> " & idNC & " "
        query &= "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query &= "AND cc.estado_comprobante_compra = 'activo' "
        conPostgreSQL.consultas(query)
        Dim valor As Double = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        conPostgreSQL.closeConection()

        Return valor
    End Function

    ''' <summary>
    ''' These getters read the current row of the last result held in conPostgreSQL, so they only
    ''' return note data after getNotas_Creditos_Compras.
    ''' </summary>
    Public Function getid_nota_credito_compra() As Long
        Return conPostgreSQL.getCampo("id_nota_credito_compra")
    End Function
    Public Function getfk_id_comprobante_compra() As Long
        Return conPostgreSQL.getCampo("fk_id_comprobante_compra")
    End Function
    Public Function getfk_id_comprobante_nota_credito_compra() As Long
        Return conPostgreSQL.getCampo("fk_id_comprobante_nota_credito_compra")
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

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
