' Works with the presupuestos_x_clientes link table as a whole. One method runs a query whose rows
' stay in conPostgreSQL, and siguiente, estaVacio, primero and CantidadRegistros then step through
' or measure that same result. conPostgreSQL is declared outside this class and every query method
' replaces it. Navigation therefore acts on the most recent query run through it, so run
' getPresupuestos_x_Clientes or an existe method right before iterating.
Option Strict Off

Public Class clsPresupuestos_x_Clientes

    Private query As String

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Selects every link row with no filter or ORDER BY; the rows are read afterwards through the
    ''' navigation methods, which rely on the closed connection object still holding them.
    ''' </summary>
    Public Sub getPresupuestos_x_Clientes()

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_presupuesto_x_cliente, "
        query = query & "pc.fk_id_cliente, "
        query = query & "pc.fk_id_presupuesto "
        query = query & "FROM presupuestos_x_clientes AS pc "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()


    End Sub

    ''' <summary>
    ''' Same query, but the rows come back as a DataSet from consultas_DataSet instead of being
    ''' walked with the navigation methods.
    ''' </summary>
    Public Function getPresupuestos_x_Clientes_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_presupuesto_x_cliente, "
        query = query & "pc.fk_id_cliente, "
        query = query & "pc.fk_id_presupuesto "
        query = query & "FROM presupuestos_x_clientes AS pc "

        getPresupuestos_x_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function siguiente() As Boolean

        siguiente = conPostgreSQL.Siguiente()

    End Function

    Public Function estaVacio() As Boolean

        estaVacio = conPostgreSQL.estaVacio()

    End Function

    Public Sub primero()

        conPostgreSQL.Primero()

    End Sub

    ''' <summary>
    ''' Counts the rows of whichever result conPostgreSQL holds last, not necessarily the full
    ''' table.
    ''' </summary>
    Public Function CantidadRegistros() As Long

        CantidadRegistros = conPostgreSQL.TotalFilas

    End Function


    Public Function existeCliente_en_Presupuestos(ByVal idCliente As Long) As Boolean


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_presupuesto_x_cliente, "
        query = query & "pc.fk_id_cliente, "
        query = query & "pc.fk_id_presupuesto "
        query = query & "FROM presupuestos_x_clientes AS pc "
        query = query & "WHERE (pc.fk_id_cliente = " & idCliente & ")"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCliente_en_Presupuestos = False
        Else
            existeCliente_en_Presupuestos = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' True when any client is linked to idPresupuesto; unlike the single-row class it does not
    ''' join clientes or tipos_iva, so every link counts.
    ''' </summary>
    Public Function existePresupuesto_en_Cliente(ByVal idPresupuesto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_presupuesto_x_cliente, "
        query = query & "pc.fk_id_cliente, "
        query = query & "pc.fk_id_presupuesto "
        query = query & "FROM presupuestos_x_clientes AS pc "
        query = query & "WHERE (pc.fk_id_presupuesto = " & idPresupuesto & ")"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existePresupuesto_en_Cliente = False
        Else
            existePresupuesto_en_Cliente = True
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
