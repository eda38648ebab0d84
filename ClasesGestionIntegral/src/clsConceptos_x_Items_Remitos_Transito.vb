''' <summary>
''' Gives table-wide reads of Conceptos_x_Items_Remitos_Transito: the highest link id, a DataSet of
''' every link joined to its concept description, and a cursor over the shared conPostgreSQL object.
''' siguiente, estaVacio, primero, CantidadRegistros and getid_concepto_x_item_remito_transito read
''' whatever result that shared object currently holds. They therefore depend on the last query run
''' by any class that reassigns it.
''' </summary>
Public Class clsConceptos_x_Items_Remitos_Transito

    Private query As String

#Region "MaximoValor"
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The AS alias idConcepto_x_item_remito_transito is the name getCampo reads back below, so
        ' the two must change together; on an empty table MAX returns one row holding NULL.
        Me.query = "SELECT MAX(id_concepto_x_item_remito_transito) AS idConcepto_x_item_remito_transito FROM Conceptos_x_Items_Remitos_Transito"
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idConcepto_x_item_remito_transito")
    End Function
#End Region

#Region "Listado"
    Public Function getConceptos_x_Items_Remitos_Transito_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT cirt.id_concepto_x_item_remito_transito, "
        Me.query += "cirt.fk_id_concepto_remito_transito, "
        Me.query += "cirt.fk_id_item_remito_transito, "
        Me.query += "crt.des_concepto_remito_transito "
        Me.query += "FROM Conceptos_x_Items_Remitos_Transito AS cirt, "
        Me.query += "Conceptos_Remitos_Transito AS crt "
        Me.query += "WHERE cirt.fk_id_concepto_remito_transito = crt.id_concepto_remito_transito "
        getConceptos_x_Items_Remitos_Transito_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "getter"
    Public Function getid_concepto_x_item_remito_transito() As Long
        ' Reads the column from the current row of the shared result and converts it implicitly to
        ' Long.
        getid_concepto_x_item_remito_transito = conPostgreSQL.getCampo("id_concepto_x_item_remito_transito")
    End Function
#End Region

#Region "Funciones de navegacion"
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
#End Region

End Class
