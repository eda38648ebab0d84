' Reads customer zones from PostgreSQL. Each query method puts a new connection object into the
' shared mdlClasesSistema.conPostgreSQL, opens it, runs one statement and closes it. The
' siguiente, estaVacio, primero and CantidadRegistros methods then work on that same shared
' object, so they always refer to whichever query ran last.
Option Strict Off
Option Explicit On
Imports System.Data

Public Class clsClientes_Zonas
    Dim query As String

    ''' <summary>
    ''' Returns the highest id_cliente_zona as a string. The value is fetched by the alias
    ''' idClienteZona, so the AS name in the query and the getCampo argument must stay identical.
    ''' </summary>
    Function MaximoValor() As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT MAX(id_cliente_zona) AS idClienteZona FROM clientes_zonas"
        mdlClasesSistema.conPostgreSQL.consultas(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

        Return mdlClasesSistema.conPostgreSQL.getCampo("idClienteZona")

    End Function

    Function getZonas_DataSet() As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cz.id_cliente_zona AS ""ID"", "
        query += "cz.des_cliente_zona AS ""Zona"" "
        query += "FROM clientes_zonas AS cz "
        query += "ORDER BY cz.des_cliente_zona"
        getZonas_DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists only zones that hold at least one client whose fk_id_operario equals IDVendedor.
    ''' Because of the IN subquery, each zone row appears at most once however many clients match,
    ''' and an operator with no clients gives an empty DataSet.
    ''' </summary>
    Function getZonasPorVendedor_DataSet(ByVal IDVendedor As Long) As DataSet
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT cz.id_cliente_zona AS ""ID"", "
        query += "cz.des_cliente_zona AS ""Zona"" "
        query += "FROM clientes_zonas AS cz "
        query += "WHERE cz.id_cliente_zona IN "
        query += "(SELECT c.fk_id_cliente_zona "
        query += "FROM Clientes AS c "
        query += "WHERE c.fk_id_operario = " & IDVendedor & ") "
        query += "ORDER BY cz.des_cliente_zona"
        getZonasPorVendedor_DataSet = mdlClasesSistema.conPostgreSQL.consultas_DataSet(query)
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Delegates to the shared connection object, so it must follow a call that set that object.
    ''' </summary>
    Function siguiente() As Boolean
        siguiente = mdlClasesSistema.conPostgreSQL.Siguiente
    End Function

    Function estaVacio() As Boolean
        estaVacio = mdlClasesSistema.conPostgreSQL.estaVacio
    End Function

    Sub primero()
        mdlClasesSistema.conPostgreSQL.Primero()
    End Sub
    Function CantidadRegistros() As Long
        Return mdlClasesSistema.conPostgreSQL.TotalFilas
    End Function
End Class
