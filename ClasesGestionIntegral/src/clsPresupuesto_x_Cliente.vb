' Reads and writes rows of the presupuestos_x_clientes table, which links a client to a budget,
' and keeps one row's values in private String fields. Each database method creates a new
' connection object in conPostgreSQL, which is not declared in this class. It builds the SQL by
' concatenation, runs it and closes the connection, and lookups then copy columns into the fields,
' so the getters only reflect the last load. Set both foreign keys before saving. Call
' existePresupuesto_x_Cliente_x_idPresupuesto and get True before reading the client name, mail or
' letter getters.
Option Strict Off

Public Class clsPresupuesto_x_Cliente

    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Key values are kept as strings; guardarPresupuesto_x_Cliente converts the two foreign keys
    ''' with CLng, so they must hold whole numbers when saving.
    ''' </summary>
    Private v_id_presupuesto_x_cliente As String
    Private v_fk_id_cliente As String
    Private v_fk_id_presupuesto As String
    ''' <summary>
    ''' These five fields are filled only by existePresupuesto_x_Cliente_x_idPresupuesto from the
    ''' joined clientes and tipos_iva rows; nuevoPresupuesto_x_Cliente does not reset them.
    ''' </summary>
    Private v_nom_fan_cliente As String
    Private v_raz_soc_cliente As String
    Private v_mail1_cliente As String
    Private v_mail2_cliente As String
    Private v_letra_comprobante_venta As String

    Private util As clsUtilidades = New clsUtilidades

    ''' <summary>
    ''' Prepara el objeto para su uso
    ''' </summary>
    Public Sub nuevoPresupuesto_x_Cliente()

        ' Only the three key fields are reset; the client detail fields keep whatever the last
        ' lookup stored.
        v_id_presupuesto_x_cliente = ""

        v_fk_id_cliente = ""
        v_fk_id_presupuesto = ""
    End Sub

    ''' <summary>
    ''' Guarda un registro de Presupuesto_x_Cliente
    ''' </summary>
    Public Function guardarPresupuesto_x_Cliente() As Boolean

        ' A fresh connection object replaces conPostgreSQL on every call, so any result another
        ' object left in it is no longer reachable through that variable.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Try/Finally closes the connection even when CLng throws, for example on an empty or
        ' non-numeric key string.
        Try

        query = "INSERT INTO presupuestos_x_clientes "
        query = query & "(fk_id_cliente, "
        query = query & "fk_id_presupuesto) "
        ' CLng turns "15" into 15, so the value goes into the SQL unquoted; an empty string raises
        ' InvalidCastException before any insert runs.
        query = query & "VALUES (" & CLng(v_fk_id_cliente) & ", "
        query = query & CLng(v_fk_id_presupuesto) & ") "


        ' The result of insercion is returned as is; the generated id_presupuesto_x_cliente is not
        ' read back into the object.
        guardarPresupuesto_x_Cliente = conPostgreSQL.insercion(query)

        Finally
        conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Retorna el Mensaje de Error almacenado
    ''' </summary>
    ''' <returns>cadena de caracteres con el mensaje de error</returns>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    ''' <summary>
    ''' Permite limpiar los errores del objeto
    ''' </summary>
    Public Sub limpiarMensajedeError()

        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Asigna el Codigo del Cliente en el Presupuesto
    ''' </summary>
    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub

    ''' <summary>
    ''' Asigna el Codigo del Presupuesto
    ''' </summary>
    Public Sub setfk_id_presupuesto(ByVal fk_id_presupuesto As String)
        v_fk_id_presupuesto = fk_id_presupuesto
    End Sub


    Public Function getid_presupuesto_x_cliente() As String
        getid_presupuesto_x_cliente = v_id_presupuesto_x_cliente
    End Function
    Public Function getfk_id_cliente() As String
        getfk_id_cliente = v_fk_id_cliente
    End Function

    Public Function getfk_id_presupuesto() As String
        getfk_id_presupuesto = v_fk_id_presupuesto
    End Function

    Public Function getnom_fan_cliente() As String
        ' Trim is called on the field, so this raises NullReferenceException if no lookup has set
        ' it yet; the same holds for the business name getter below.
        getnom_fan_cliente = v_nom_fan_cliente.Trim()
    End Function

    Public Function getraz_soc_cliente() As String
        getraz_soc_cliente = v_raz_soc_cliente.Trim()
    End Function

    Public Function getmail1_cliente() As String
        getmail1_cliente = v_mail1_cliente
    End Function


    Public Function getmail2_cliente() As String
        getmail2_cliente = v_mail2_cliente
    End Function

    Public Function getletra_comprobante_venta() As String
        getletra_comprobante_venta = v_letra_comprobante_venta
    End Function

    ''' <summary>
    '''  Obtiene el Presupuesto_x_Cliente con el identificador
    ''' </summary>
    ''' <param name="idPresupuesto_x_Cliente">identificador</param>
    Public Sub getPresupuesto_x_Cliente(ByVal idPresupuesto_x_Cliente As Long)


        ' Loads the link row with the given primary key into the three key fields; the row is not
        ' checked for existence before its columns are copied.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_presupuesto_x_cliente, "
        query = query & "pc.fk_id_cliente, "
        query = query & "pc.fk_id_presupuesto "
        query = query & "FROM presupuestos_x_clientes AS pc "
        query = query & "WHERE pc.id_presupuesto_x_cliente = " & idPresupuesto_x_Cliente & " "

        conPostgreSQL.consultas(query)

        ' The connection is closed before getCampo is read, so the copies below rely on the
        ' connection object keeping the fetched rows after closing.
        conPostgreSQL.closeConection()


        v_id_presupuesto_x_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_presupuesto_x_cliente"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_fk_id_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_presupuesto"))

    End Sub

    ''' <summary>
    ''' Permite saber si existe un cliente en algún presupuesto
    ''' </summary>
    ''' <param name="idCliente">identificador único</param>
    ''' <returns>Devuelve un valor bool con el resultado de la operación</returns>
    Public Function existeCliente_en_Presupuestos(ByVal idCliente As Long) As Boolean

        ' True when at least one link row references idCliente; only the emptiness of the result
        ' is checked and no field is loaded.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM presupuestos_x_clientes "
        query = query & "WHERE (fk_id_cliente = " & idCliente & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCliente_en_Presupuestos = False
        Else
            existeCliente_en_Presupuestos = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Permite saber si existe un presupuesto en algún cliente
    ''' </summary>
    ''' <param name="idPresupuesto">identificador</param>
    ''' <returns>Devuelve un valor bool con el resultado de la operación</returns>
    Public Function existePresupuesto_x_Cliente_x_idPresupuesto(ByVal idPresupuesto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_presupuesto_x_cliente, "
        query = query & "pc.fk_id_cliente, "
        query = query & "c.nom_fan_cliente, "
        query = query & "c.raz_soc_cliente, "
        query = query & "c.mail1_cliente, "
        query = query & "c.mail2_cliente, "
        query = query & "ti.letra_comprobante_venta, "
        query = query & "pc.fk_id_presupuesto "
        ' Comma joins filtered in WHERE act as inner joins, so a link whose client has no matching
        ' tipos_iva row is not returned and the method then reports False.
        query = query & "FROM presupuestos_x_clientes AS pc, "
        query = query & "clientes AS c, "
        query = query & "tipos_iva AS ti "
        query = query & "WHERE pc.fk_id_cliente = c.id_cliente "
        query = query & "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query = query & "AND pc.fk_id_presupuesto = " & idPresupuesto & " "

        ' When several clients share the budget there is no ORDER BY, so the query does not fix
        ' which row's values are copied.
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existePresupuesto_x_Cliente_x_idPresupuesto = False
        Else

            ' Only on a match are all eight fields loaded; on False the fields keep their previous
            ' values.
            v_id_presupuesto_x_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_presupuesto_x_cliente"))
            v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
            v_fk_id_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_presupuesto"))

            v_nom_fan_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nom_fan_cliente"))
            v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
            v_mail1_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_cliente"))
            v_mail2_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail2_cliente"))
            v_letra_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra_comprobante_venta"))

            existePresupuesto_x_Cliente_x_idPresupuesto = True
        End If

        conPostgreSQL.closeConection()


    End Function
    ''' <summary>
    ''' Permite la eliminación de un registro
    ''' </summary>
    Public Function eliminarPresupuesto_x_Cliente(ByVal idPresupuesto As Long) As Boolean


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Deletes every link of the given budget rather than a single row by
        ' id_presupuesto_x_cliente; the result of eliminacion is returned.
        query = "DELETE "
        query = query & "FROM presupuestos_x_clientes  "
        query = query & "WHERE (fk_id_presupuesto = " & idPresupuesto & ")"

        eliminarPresupuesto_x_Cliente = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()


    End Function

End Class
