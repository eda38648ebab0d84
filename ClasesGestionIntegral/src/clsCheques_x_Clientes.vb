''' <summary>
''' Reads the Cheques_x_Clientes table, which links cheques to clients. getCheques_x_Clientes runs
''' an unfiltered query on conPostgreSQL for the cursor methods below to walk, and
''' getCheques_x_Clientes_DataSet returns the same three columns as a DataSet. MaximoValor returns
''' the highest link id, which is a single NULL row on an empty table.
''' </summary>
Public Class clsCheques_x_Clientes
    Private query As String
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cheque_x_cliente) AS idCheque_x_Cliente FROM Cheques_x_Clientes"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idCheque_x_Cliente")
    End Function
    ''' <summary>
    ''' Has no WHERE clause, so every link row is selected. It must run before siguiente, estaVacio,
    ''' primero or getid_cheque_x_cliente.
    ''' </summary>
    Public Sub getCheques_x_Clientes()
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cxc.id_cheque_x_cliente, "
        query = query & "cxc.fk_id_cheque, "
        query = query & "cxc.fk_id_cliente "
        query = query & "FROM Cheques_x_Clientes AS cxc "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub
    Public Function getCheques_x_Clientes_DataSet() As DataSet
        Dim ds As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cxc.id_cheque_x_cliente, "
        query = query & "cxc.fk_id_cheque, "
        query = query & "cxc.fk_id_cliente "
        query = query & "FROM Cheques_x_Clientes AS cxc "
        ds = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        getCheques_x_Clientes_DataSet = ds
    End Function
    ''' <summary>
    ''' Reads from the current row of the last query run through conPostgreSQL, so any query run in
    ''' between through that variable changes what it returns.
    ''' </summary>
    Public Function getid_cheque_x_cliente() As Long
        getid_cheque_x_cliente = (conPostgreSQL.getCampo("id_cheque_x_cliente"))
    End Function
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function
    Public Sub primero()
        conPostgreSQL.primero()
    End Sub
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas()
    End Function
End Class
