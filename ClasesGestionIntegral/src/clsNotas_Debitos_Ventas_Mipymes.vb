' Reads Notas_Debitos_Ventas_Mipymes as a set: the highest id, a full list walked row by row, or
' the total amount of the active debit notes of a sales voucher. getNotas_Debitos_Ventas_Mipymes
' fills conPostgreSQL with all rows, and primero, siguiente and the three getters then read that
' result. For that reason, no other query may run through conPostgreSQL in between. The total is
' computed in SQL from the note items and their perceptions.
Imports ClasesConexionGestionIntegral

Public Class clsNotas_Debitos_Ventas_Mipymes

    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias equals the column name, so getid_nota_debito_venta_mipyme can also read this
        ' maximum after MaximoValor.
        query = "SELECT MAX(id_nota_debito_venta_mipyme) AS id_nota_debito_venta_mipyme FROM Notas_Debitos_Ventas_Mipymes"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("id_nota_debito_venta_mipyme")

    End Function

    Public Sub getNotas_Debitos_Ventas_Mipymes()

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_nota_debito_venta_mipyme, "
        query &= "fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_nota_debito_venta "
        query &= "FROM Notas_Debitos_Ventas_Mipymes "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' For each item, line = can × neto; the item total adds porc_iva% and porc_desc% of line, plus
    ''' can × imp_int. The second SUM adds each item total again, multiplied by the voucher's
    ''' porc_desc_comprobante_venta / 100. Example: 2 × 100 gives 200, and IVA 21 adds 42; with no
    ''' item discount or internal tax the item total is 242. A voucher discount of 10 then adds
    ''' 24.2, and a perception of 30 brings the result to 296.2.
    ''' </summary>
    Public Function getSumaImporte_Notas_Debitos_Ventas_Mipymes_x_ComprobanteVenta(ByVal idComprobante As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Coalesce turns the two item sums into 0 when no item matches. The outer perception SUM
        ' has no such wrapper, so with no matching items the whole expression is NULL and
        ' obtenerNumeroNoNulo receives a null field.
        query = "SELECT Coalesce(SUM( "
        query &= "(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) "
        query &= "+ "
        query &= "((icv.porc_iva_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100) "
        query &= "+ "
        query &= "(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta) "
        query &= "),0) "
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
        ' The perception rows of the voucher are summed and taken only on its first item row, so a
        ' note with 2 items and a perception of 30 adds 30.
        query &= "SUM(Coalesce( "
        query &= "(SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= ", 0 )) "
        query &= " AS ""Importe"" "
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "Comprobantes_Ventas AS cv, "
        query &= "Notas_Debitos_Ventas_Mipymes AS ncv "
        ' The join goes from the link's debit note id to that note's items and header, so only the
        ' notes of idComprobante are summed.
        query &= "WHERE icv.fk_id_comprobante_venta = ncv.fk_id_comprobante_nota_debito_venta "
        query &= "AND ncv.fk_id_comprobante_venta = " & idComprobante & " "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' Matches the state 'activo' in lowercase.
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        conPostgreSQL.consultas(query)

        ' Read before closeConection, unlike the other methods in this class.
        getSumaImporte_Notas_Debitos_Ventas_Mipymes_x_ComprobanteVenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads the current row of the last result held by conPostgreSQL and returns the field as a
    ''' Long through implicit conversion.
    ''' </summary>
    Public Function getid_nota_debito_venta_mipyme() As Long
        getid_nota_debito_venta_mipyme = conPostgreSQL.getCampo("id_nota_debito_venta_mipyme")
    End Function

    Public Function getfk_id_comprobante_venta() As Long
        getfk_id_comprobante_venta = conPostgreSQL.getCampo("fk_id_comprobante_venta")
    End Function

    Public Function getfk_id_comprobante_nota_debito_venta() As Long
        getfk_id_comprobante_nota_debito_venta = conPostgreSQL.getCampo("fk_id_comprobante_nota_debito_venta")
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
