' Reads client addresses: the highest address id, a full grid of address columns with the province
' name, and a one-column list for a delivery-address combo. Each query method builds SQL into the
' query field, opens a new conPostgreSQL connection, runs it and closes it. siguiente, estaVacio,
' primero and CantidadRegistros only forward to conPostgreSQL, so they act on whatever the last
' query method left there.
Imports ClasesConexionGestionIntegral
Public Class clsClientes_Domicilios
    Private query As String

    ''' <summary>
    ''' <para>Trae el último id de Domicilio</para>
    ''' </summary>
    Public Function MaximoValor() As String
        Dim idClienteDomicilio As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is double-quoted so that PostgreSQL keeps its mixed case, matching the name
        ' getCampo reads after the connection closes.
        query = "SELECT MAX(id_cliente_domicilio) AS ""idClienteDomicilio"" FROM clientes_domicilios"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        idClienteDomicilio = conPostgreSQL.getCampo("idClienteDomicilio")

        Return idClienteDomicilio

    End Function
    ''' <summary>
    ''' Trae los domicilios de un cliente
    ''' </summary>
    Public Function getClientesDomicilios_DataSet(ByVal IDCliente As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio AS ""ID"", "
        query &= "cd.des_cliente_domicilio AS ""Denominación"", "
        query &= "cd.calle_cliente AS ""Calle"", "
        query &= "cd.nro_casa_cliente AS ""Nro."", "
        query &= "cd.piso_cliente AS ""Piso"", "
        query &= "cd.dpto_cliente AS ""Dpto."", "
        query &= "cd.barrio_cliente AS ""Barrio"", "
        query &= "cd.tel_cliente AS ""Telefono"", "
        query &= "cd.cel_cliente AS ""Celular"", "
        query &= "cd.mail1_cliente AS ""Mail"", "
        query &= "cd.cp_cliente AS ""C.P."", "
        query &= "cd.loc_cliente AS ""Localidad"", "
        query &= "p.des_provincia AS ""Provincia"", "
        query &= "cd.predeterminado AS ""Pred. Factura"", "
        query &= "cd.predeterminado_remitos AS ""Pred. Remito"" "
        ' The comma join plus the WHERE condition acts as an inner join, so an address whose
        ' fk_id_provincia has no matching province is not listed.
        query &= "FROM clientes_domicilios AS cd, "
        query &= "Provincias AS p "
        query &= "WHERE cd.fk_id_provincia = p.id_provincia "
        query &= "AND cd.fk_id_cliente = " & IDCliente & " "
        query &= "ORDER BY cd.predeterminado "

        getClientesDomicilios_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Trae un Data Set específicamente para el combo "Domicilio de Entrega" de la Factura.
    ''' </summary>
    ''' <param name="strOrdenPredetRemitoFactura">Parámetro que define si el domicilio predeterminado será para el Remito o la Factura cuando se realice el orden descendente por predeterminado </param>
    Public Function getClientesDomicilios_Combo_DataSet(ByVal IDCliente As Long, ByRef strOrdenPredetRemitoFactura As String) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cd.id_cliente_domicilio AS ""ID"", "
        query &= "cd.des_cliente_domicilio "
        ' The parts are joined with single spaces. In PostgreSQL a NULL in any part, such as a
        ' missing house number, makes the whole Domicilio NULL.
        query &= "|| ' ' ||  "
        query &= "cd.calle_cliente  "
        query &= "|| ' ' ||  "
        query &= "cd.nro_casa_cliente "
        query &= "|| ' ' ||  "
        query &= "cd.loc_cliente "
        query &= "|| ' ' ||  "
        query &= "p.des_provincia AS ""Domicilio"" "
        query &= "FROM clientes_domicilios AS cd, "
        query &= "provincias AS p "
        query &= "WHERE cd.fk_id_cliente = " & IDCliente & " "
        query &= "AND cd.fk_id_provincia = p.id_provincia "
        ' The comparison is exact and case-sensitive: only Remito orders by the delivery-note
        ' flag, and any other value orders by the invoice flag. The ByRef argument is never
        ' changed.
        If strOrdenPredetRemitoFactura = "Remito" Then
            query &= "ORDER BY cd.predeterminado_remitos DESC "
        Else
            query &= "ORDER BY cd.predeterminado DESC "
        End If

        getClientesDomicilios_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' These cursor helpers share conPostgreSQL with the query methods and need one of them to have
    ''' run first.
    ''' </summary>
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

End Class
