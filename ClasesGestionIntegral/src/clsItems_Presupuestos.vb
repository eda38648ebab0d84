' Runs queries over all lines of a budget: the highest line id, a DataSet of the lines with their
' currency id and rate, and the budget's grand total computed in SQL. The cursor methods read
' whatever result conPostgreSQL last received, from this class or any other that assigned it.
Imports ClasesConexionGestionIntegral
Public Class clsItems_Presupuestos
    Private query As String
    Private util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_item_presupuesto) AS id_item_presupuesto FROM Items_Presupuesto"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_item_presupuesto")
    End Function

    Public Function getItems_Presupuestos_DataSet(ByVal idPresupuesto As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ip.id_item_presupuesto AS ""ID"", "
        query += "ip.can_item_presupuesto AS ""Cantidad"", "
        query += "ip.porc_iva_item_presupuesto AS ""IVA"", "
        query += "ip.imp_neto_item_presupuesto AS ""Neto"", "
        query += "ip.imp_int_item_presupuesto AS ""ImpInt"", "
        query += "ip.porc_desc_item_presupuesto AS ""DescRec"", "
        query += "p.fk_id_moneda AS ""IDMoneda"", "
        query += "m.imp_moneda AS ""CotMoneda"" "
        ' Joining Presupuestos and monedas attaches the budget's currency id and its imp_moneda
        ' value to each line; a line whose budget has no matching currency row is left out.
        query += "FROM Items_Presupuesto AS ip, "
        query += "Presupuestos AS p, "
        query += "monedas AS m "
        query += "WHERE ip.fk_id_presupuesto = p.id_presupuesto "
        query += "AND p.fk_id_moneda = m.id_moneda "
        query += "AND ip.fk_id_presupuesto = " & idPresupuesto & " "

        getItems_Presupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getImporteTotalPresupuesto(ByVal idPresupuesto As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' For each line this adds the base, the discount or surcharge on it, VAT on the adjusted
        ' amount, and quantity times internal tax; for example 2 units at 100, 10%, 21% VAT and 5
        ' internal tax give 200 + 20 + 46.2 + 10 = 276.2. COALESCE makes the total 0 instead of
        ' NULL for a budget with no lines.
        query = "SELECT COALESCE(SUM( "
        query += "(ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) "
        query += "+ "
        query += "((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100) "
        query += "+ "
        query += "((ip.porc_iva_item_presupuesto * ((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)+((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100))) / 100) "
        query += "+ "
        query += "(ip.can_item_presupuesto * ip.imp_int_item_presupuesto) "
        query += "), 0) AS ""Importe"" "
        query += "FROM Items_Presupuesto AS ip, "
        query += "Presupuestos AS p "
        query += "WHERE ip.fk_id_presupuesto = p.id_presupuesto "
        query += "AND ip.fk_id_presupuesto = " & idPresupuesto & " "

        ' The query runs inside Try, so the connection is closed even when consultas fails or the
        ' Importe field cannot be converted to Double.
        Try
            conPostgreSQL.consultas(query)

            getImporteTotalPresupuesto = conPostgreSQL.getCampo("Importe")
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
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
