' Reads the table that links a sales voucher to other vouchers. MaximoValor returns the highest
' link id, and getComprobantes_Ventas_Relacionados returns a DataSet of the links whose
' fk_id_comprobante_venta matches. Each query method creates a new conPostgreSQL, opens it, runs
' the SQL and closes it. The getters and cursor methods then read whatever result conPostgreSQL
' holds from the most recent query.
Imports ClasesConexionGestionIntegral
Public Class clsComprobantes_Ventas_Relacionados

    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' MAX gives back a single row even when the table is empty, with NULL as its value, so the
        ' field read below exists in either case.
        query = "SELECT MAX(id_comprobante_venta_relacionado) AS id_comprobante_venta_relacionado FROM Comprobantes_Ventas_Relacionados"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("id_comprobante_venta_relacionado")
    End Function

    Public Function getComprobantes_Ventas_Relacionados(ByVal idComprobante As Int64) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_comprobante_venta_relacionado, "
        query &= "fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_relacionado "
        query &= "FROM Comprobantes_Ventas_Relacionados "
        query &= "WHERE fk_id_comprobante_venta = " & idComprobante & " "
        getComprobantes_Ventas_Relacionados = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads the current row of the latest query, so a query method has to run before this or the
    ''' other getters.
    ''' </summary>
    Public Function getid_comprobante_venta_relacionado() As Int64
        getid_comprobante_venta_relacionado = CLng(conPostgreSQL.getCampo("id_comprobante_venta_relacionado"))
    End Function
    Public Function getfk_id_comprobante_venta() As Int64
        getfk_id_comprobante_venta = CLng(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
    End Function
    Public Function getfk_id_comprobante_relacionado() As Int64
        getfk_id_comprobante_relacionado = CLng(conPostgreSQL.getCampo("fk_id_comprobante_relacionado"))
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
    Public Function CantidadRegistros() As Int64
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
