''' <summary>
''' Reads the sales conditions from Condiciones_Venta into a DataSet for display. It also passes the
''' cursor calls of the shared mdlClasesSistema.conPostgreSQL object straight through to its
''' callers.
''' </summary>
Public Class clsCondiciones_Venta
    Private query As String

    Public Function getCondiciones_Venta_DataSet() As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        ' The quoted aliases become the DataSet column names. Rows flagged as default come first,
        ' then the rest in description order.
        query = "SELECT cv.id_condicion_venta AS ""ID"", "
        query &= "cv.des_condicion_venta AS ""Descripción"", "
        query &= "cv.dias_condicion_venta AS ""Días"", "
        query &= "cv.ctacte AS ""Cta. Cte."", "
        query &= "cv.predeterminado AS ""Predeterminado"" "
        query &= "FROM Condiciones_Venta AS cv "
        query &= "ORDER BY "
        query &= "cv.predeterminado DESC, "
        query &= "cv.des_condicion_venta ASC"
        Dim dataSet As DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return dataSet
    End Function

    Public Function getid_condicion_venta() As Long
        ' Reads the current row of whatever result the shared connection object holds, not the
        ' DataSet returned above.
        Return mdlClasesSistema.conPostgreSQL.getCampo("id_condicion_venta")
    End Function

    Public Function getdes_condicion_venta() As String
        Return mdlClasesSistema.conPostgreSQL.getCampo("des_condicion_venta")
    End Function

    Public Function siguiente() As Boolean
        Return mdlClasesSistema.conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return mdlClasesSistema.conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        mdlClasesSistema.conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return mdlClasesSistema.conPostgreSQL.TotalFilas
    End Function
End Class
