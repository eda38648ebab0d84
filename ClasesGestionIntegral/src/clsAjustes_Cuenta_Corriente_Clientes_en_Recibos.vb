''' <summary>
''' Reads groups of rows from ajustes_cuenta_corriente_clientes_en_recibos: the highest id, and
''' every adjustment of one recibo as a DataSet. The small cursor methods act on whatever object
''' conPostgreSQL holds when they are called. That variable is not a field here, and the other
''' classes in this document reassign it too, so the cursor methods reflect the last query run
''' through it.
''' </summary>
Public Class clsAjustes_Cuenta_Corriente_Clientes_en_Recibos

    Dim query As String
    Dim util As New clsUtilidades

    'MaximoValor
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_ajuste_cuenta_corriente_cliente_en_recibo) AS idACCCR FROM ajustes_cuenta_corriente_clientes_en_recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' SQL MAX over an empty table yields one row holding NULL; the value is read after
        ' closeConection from the result consultas left on the object.
        MaximoValor = conPostgreSQL.getCampo("idACCCR")
    End Function

    ' ################################################################
    'getAjustes_Cuenta_Corriente_Clientes_en_Recibos_idRecibo_Dataset
    ' ################################################################    
    Public Function getAjustes_Cuenta_Corriente_Clientes_en_Recibos_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT acccr.id_ajuste_cuenta_corriente_cliente_en_recibo, "
        query = query + "acccr.fk_id_recibo, "
        query = query + "acccr.fk_id_caja, "
        query = query + "acccr.fk_id_comprobante_venta "
        query = query + "FROM ajustes_cuenta_corriente_clientes_en_recibos AS acccr "
        query = query + "WHERE acccr.fk_id_recibo = " + CStr(idRecibo) + " "
        ' The DataSet keeps the table's own column names, since none are aliased, and it is
        ' filtered to the single recibo given.
        getAjustes_Cuenta_Corriente_Clientes_en_Recibos_idRecibo_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getid_ajuste_cuenta_corriente_cliente_en_recibo() As Long
        ' The field comes from the current row of conPostgreSQL and is converted implicitly to
        ' Long, so it only makes sense after a query that returned that column.
        getid_ajuste_cuenta_corriente_cliente_en_recibo = conPostgreSQL.getCampo("id_ajuste_cuenta_corriente_cliente_en_recibo")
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
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
