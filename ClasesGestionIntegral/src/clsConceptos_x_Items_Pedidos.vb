' Reads sales-concept links of order items as a whole and exposes a cursor over the shared
' conPostgreSQL result. MaximoValor and the DataSet method each reassign and reopen that object.
' The cursor methods only delegate to it, so they act on whatever query last ran on it, which may
' have been issued by another class.
Imports ClasesConexionGestionIntegral

Public Class clsConceptos_x_Items_Pedidos

    Private query As String

    Sub New()
    End Sub

    Public Function MaximoValor() As String
        Dim idConcepto As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is double-quoted so PostgreSQL keeps its mixed case, and the key passed to
        ' getCampo must match it exactly. On an empty table MAX still returns one row, holding
        ' NULL.
        query = "SELECT MAX(id_concepto_x_item_pedido) AS ""idCconcepto"" FROM Conceptos_x_Items_Pedidos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        idConcepto = conPostgreSQL.getCampo("idCconcepto")

        Return idConcepto
    End Function

    Public Function getConceptos_x_Items_Pedidos_DataSet() As DataSet
        Dim ds As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cicv.id_concepto_x_item_pedido, "
        query &= "cicv.fk_id_concepto_venta, "
        query &= "cicv.fk_id_item_pedido, "
        query &= "cv.des_concepto_venta "
        query &= "FROM Conceptos_x_Items_Pedidos AS cicv, "
        query &= "Conceptos_Ventas AS cv "
        query &= "WHERE cicv.fk_id_concepto_venta = cv.id_concepto_venta "

        ds = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds
    End Function

    ''' <summary>
    ''' Reads the column from the current row of conPostgreSQL, so the last query run on it must
    ''' have selected id_concepto_x_item_pedido.
    ''' </summary>
    Public Function getid_concepto_x_item_pedido() As Long
        Return CLng(conPostgreSQL.getCampo("id_concepto_x_item_pedido"))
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
