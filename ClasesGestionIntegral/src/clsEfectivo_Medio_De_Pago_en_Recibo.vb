''' <summary>
''' Records and looks up which cash payment item is linked to which receipt and cash box, in the
''' Efectivo_Medio_de_Pago_en_Recibos table of a PostgreSQL database. Callers clear the keys with
''' nuevoEfectivo_Medio_de_Pago_en_Recibo, set them through the set methods and then insert them.
''' Callers can also load one row by its id, or check whether a payment item or a receipt already
''' has links. Each database method puts a new clsConectarPostgreSQL in conPostgreSQL, opens it,
''' builds SQL by joining the numeric arguments into the text, runs it and closes it. Results are
''' read back through the get methods.
''' </summary>
Public Class clsEfectivo_Medio_De_Pago_en_Recibo
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    'atributos de Efectivo_Medio_de_Pago_en_Recibos
    Private v_id_efectivo_medio_de_pago_en_recibo As String
    Private v_fk_id_recibo As String
    Private v_fk_id_efectivo_medio_de_pago As String
    Private v_fk_id_caja As String

    'atributos auxiliares
    Private v_des_caja As String
    Private v_fecha As String
    Private v_detalle As String


    ''' <summary>
    ''' v_des_caja, v_fecha and v_detalle are not reset here.
    ''' </summary>
    Public Sub nuevoEfectivo_Medio_de_Pago_en_Recibo()
        v_id_efectivo_medio_de_pago_en_recibo = ""
        v_fk_id_efectivo_medio_de_pago = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The three keys must be set before this call. CLng throws on an empty string, so calling this
    ''' straight after a reset fails before any SQL runs. The row id is not supplied by the insert.
    ''' </summary>
    Public Function guardarEfectivo_Medio_de_Pago_en_Recibo() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Efectivo_Medio_de_Pago_en_Recibos "
        query += "(fk_id_recibo, "
        query += "fk_id_caja, "
        query += "fk_id_efectivo_medio_de_pago) "
        query += "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query += "" & CLng(v_fk_id_caja) & ", "
        query += "" & CLng(v_fk_id_efectivo_medio_de_pago) & ") "

        Dim res As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return res
    End Function

    ''' <summary>
    ''' Moves every row of the receipt to the new cash box, not just one row. The result is whatever
    ''' actualizacion reports.
    ''' </summary>
    Public Function actualizarCaja(ByVal idRecibo As Long, ByVal IDcaja As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Efectivo_Medio_de_Pago_en_Recibos "
        query += "SET fk_id_caja = " & IDcaja & " "
        query += "WHERE (fk_id_recibo = " & idRecibo & ")"

        Dim res As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return res
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_efectivo_medio_de_pago(ByVal fk_id_efectivo_medio_de_pago As String)
        v_fk_id_efectivo_medio_de_pago = fk_id_efectivo_medio_de_pago
    End Sub
    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    ''' <summary>
    ''' The string key is converted to Long on return, so an empty value throws here.
    ''' </summary>
    Public Function getfk_id_caja() As Long
        Return v_fk_id_caja
    End Function

    ''' <summary>
    ''' The connection is closed before the fields are read. The values come from the result that
    ''' conPostgreSQL kept from consultas. The id goes through obtenerNumeroNoNulo, while the
    ''' foreign keys go through obtenerValorNoNulo.
    ''' </summary>
    Public Sub getEfectivo_Medio_de_Pago_en_Recibo(ByVal id_efectivo_medio_de_pago_en_recibo As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT empr.id_efectivo_medio_de_pago_en_recibo, "
        query += "empr.fk_id_recibo, "
        query += "empr.fk_id_caja, "
        query += "empr.fk_id_efectivo_medio_de_pago "
        query += "FROM Efectivo_Medio_de_Pago_en_Recibos AS empr "
        query += "WHERE empr.id_efectivo_medio_de_pago_en_recibo = " & id_efectivo_medio_de_pago_en_recibo & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_efectivo_medio_de_pago_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_efectivo_medio_de_pago_en_recibo"))
        v_fk_id_efectivo_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_efectivo_medio_de_pago"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    ''' <summary>
    ''' Joins the link to its receipt, cash box, receipt type and client. The result is True when at
    ''' least one row matches, and the Caja, Fecha and Detalle columns are then copied into the
    ''' auxiliary fields.
    ''' </summary>
    Public Function existeEMP_en_Recibo(ByVal idEMP As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.des_caja AS ""Caja"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        ' repeat pads the branch number to 4 digits and the receipt number to 8. For example, type
        ' "RC", branch 3, number 152 and client "ACME" give "RC 0003-00000152: ACME". A value
        ' longer than the width gets no padding.
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo "
        query += "|| ': '  ||  cl.raz_soc_cliente AS ""Detalle"" "
        query += "FROM Clientes AS cl, "
        query += "efectivo_medio_de_pago_en_recibos AS empr, "
        query += "cajas AS c, "
        query += "Tipos_Recibos AS tr, "
        query += "Recibos AS r "
        query += "WHERE empr.fk_id_efectivo_medio_de_pago = " & idEMP & " "
        query += "AND empr.fk_id_recibo = r.id_recibo "
        query += "AND empr.fk_id_caja = c.id_caja "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente "


        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeEMP_en_Recibo = False
        Else
            v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Caja"))
            v_fecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))
            existeEMP_en_Recibo = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Only reports whether the receipt has any link. No fields are filled.
    ''' </summary>
    Public Function existeEMP_en_Recibo_x_IDRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM efectivo_medio_de_pago_en_recibos AS empr "
        query += "WHERE empr.fk_id_recibo = " & idRecibo & " "


        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeEMP_en_Recibo_x_IDRecibo = False
        Else
            existeEMP_en_Recibo_x_IDRecibo = True
        End If
        conPostgreSQL.closeConection()

    End Function


    Public Function getfk_id_efectivo_medio_de_pago() As Long
        Return v_fk_id_efectivo_medio_de_pago
    End Function
    Public Function getid_efectivo_medio_de_pago_en_recibo() As Long
        Return v_id_efectivo_medio_de_pago_en_recibo
    End Function
    Public Function getfk_id_recibo() As Long
        Return v_fk_id_recibo
    End Function

    Public Function getfecha() As String
        Return v_fecha
    End Function
    Public Function getdes_caja() As String
        Return v_des_caja
    End Function
    Public Function getdetalle() As String
        Return v_detalle
    End Function

    ''' <summary>
    ''' Removes every link of the payment item, whichever receipts they belong to.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago_en_Recibo(ByVal fk_id_efectivo_medio_de_pago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Efectivo_Medio_de_Pago_en_Recibos "
        query += "WHERE (fk_id_efectivo_medio_de_pago = " & fk_id_efectivo_medio_de_pago & ") "

        Dim res As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return res
    End Function

    ''' <summary>
    ''' Removes every link of the receipt, for all of its payment items.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Efectivo_Medio_de_Pago_en_Recibos "
        query += "WHERE (fk_id_recibo = " & fk_id_recibo & ") "

        Dim res As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return res
    End Function

End Class
