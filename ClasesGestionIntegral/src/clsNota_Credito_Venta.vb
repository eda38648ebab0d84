Imports ClasesConexionGestionIntegral

''' <summary>
''' Each row links a sales comprobante to the comprobante of its credit note, and en_recibo records
''' whether that note is counted in a receipt. Every method assigns a new clsConectarPostgreSQL to
''' conPostgreSQL, then opens and closes it.
''' </summary>
Public Class clsNota_Credito_Venta


#Region "Atributos"

    Private util As clsUtilidades
    ''' <summary>
    ''' Only the existence checks set this, and nothing here clears it, so after a False result
    ''' getMensajedeError still returns the last message set.
    ''' </summary>
    Private MensajedeError As String
    ' Datos de clase
    Private query As String
    ''' <summary>
    ''' The setters run CLng before assigning, so these hold the text of a Long once set.
    ''' </summary>
    Private v_id_nota_credito_venta As String
    Private v_fk_id_comprobante_venta As String
    Private v_fk_id_comprobante_nota_credito_venta As String

#End Region


#Region "Constructor"

    Public Sub New()
        util = New clsUtilidades
    End Sub

#End Region


#Region "Funciones Generales"

    Public Sub nuevaNota_Credito_Venta()
        v_fk_id_comprobante_nota_credito_venta = ""
        v_fk_id_comprobante_venta = ""
        v_id_nota_credito_venta = ""
    End Sub


    ''' <summary>
    ''' Inserta la instancia actual de clsNota_Credito_Venta en la base de datos.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso de éxito, FALSE en caso de error.</returns>
    Public Function guardarNota_Credito_Venta() As Boolean
        ' Both setters must have run since nuevaNota_Credito_Venta, because CLng of an empty or
        ' non-numeric string throws InvalidCastException before the insert is sent.
        query = "INSERT INTO Notas_Creditos_Ventas "
        query += "(fk_id_comprobante_venta, "
        query += "fk_id_comprobante_nota_credito_venta, "
        query += "en_recibo)"
        query += "VALUES (" & CLng(v_fk_id_comprobante_venta) & ", "
        query += CLng(v_fk_id_comprobante_nota_credito_venta) & ", "
        ' A new note starts outside any receipt, and actualizarNotaCreditoVenta_en_Recibo_TRUE
        ' marks it as used.
        query += "False) "
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarNota_Credito_Venta = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Asigna el valor del identificador del Comprobante.
    ''' </summary>
    ''' <param name="fk_id_comprobante_venta">Nuevo valor de fk_id_comprobante.</param>
    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        ' A non-numeric value throws here at set time, and the field keeps its previous value.
        v_fk_id_comprobante_venta = CLng(fk_id_comprobante_venta)
    End Sub

    ''' <summary>
    ''' Asigna el valor del identificador de la Nota de Crédito.
    ''' </summary>
    ''' <param name="fk_id_comprobante_nota_credito_venta">Nuevo valor de fk_id_nota_credito.</param>
    Public Sub setfk_id_comprobante_nota_credito_venta(ByVal fk_id_comprobante_nota_credito_venta As String)
        v_fk_id_comprobante_nota_credito_venta = CLng(fk_id_comprobante_nota_credito_venta)
    End Sub

    ''' <summary>
    ''' Elimina de la base de datos el regjstro cuyo identificador de Comprobante de Venta
    ''' y Nota de Crédito coincida con el que se pasa por parámetro.
    ''' </summary>
    ''' <param name="fk_id_comprobante_nota_credito_venta">Identificador del Comprobante de la Nota
    ''' de Crédito utilizadoc.</param>
    ''' <returns>Retorna TRUE en caso de éxito, FALSE en caso de error.</returns>
    Public Function eliminarNota_Credito_Venta(ByVal fk_id_comprobante_nota_credito_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Notas_Creditos_Ventas "
        ' The match is on the note's comprobante id, so every row for that comprobante is removed,
        ' not just one.
        query += "WHERE (fk_id_comprobante_nota_credito_venta = " & fk_id_comprobante_nota_credito_venta & ") "

        eliminarNota_Credito_Venta = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Carga en memoria los datos correspondientes a un identificador de Nota de Crédito.
    ''' </summary>
    ''' <param name="id_nota_credito_venta">Identificador de la Nota de Crédito Utilizada.</param>
    ''' <returns>Existe(TRUE), No Existe(FALSE).</returns>
    Public Function existeNota_Credito_Venta(ByVal id_nota_credito_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_nota_credito_venta, "
        query += "fk_id_comprobante_venta, "
        query += "fk_id_comprobante_nota_credito_venta "
        query += "FROM Notas_Creditos_Ventas "
        query += "WHERE (id_nota_credito_venta = " & id_nota_credito_venta & ") "

        conPostgreSQL.consultas(query)
        ' When nothing matches, the fields keep whatever they held before the call.
        If conPostgreSQL.estaVacio() Then
            existeNota_Credito_Venta = False
        Else
            existeNota_Credito_Venta = True
            ' The id and the two foreign keys that were selected are copied from the row.
            v_id_nota_credito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_nota_credito_venta"))
            v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
            v_fk_id_comprobante_nota_credito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_nota_credito_venta"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Obtiene el identificador del Comprobante de Venta original
    ''' relacionado con un Comprobante de Nota de Crédito.
    ''' </summary>
    ''' <param name="id_comprobante_nota_credito">Identificador de la Nota de Crédito Utilizada.</param>
    ''' <returns>Identificador del Comprobante de Venta original.</returns>
    Public Function traer_idComprobanteOriginal_x_id_comprobante_nota_credito(ByVal id_comprobante_nota_credito As Long) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT fk_id_comprobante_venta "
        query += "FROM Notas_Creditos_Ventas "
        query += "WHERE (fk_id_comprobante_nota_credito_venta = " & id_comprobante_nota_credito & ") "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        traer_idComprobanteOriginal_x_id_comprobante_nota_credito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
    End Function

    ''' <summary>
    ''' Verifica que la Nota de Crédito relacionada con un identidicador de 
    ''' Comprobante de Ventas. 
    ''' </summary>
    ''' <param name="idComprobanteVenta">Identificador del Comprobante de Ventas.</param>
    ''' <returns>Existe(True), No Existe(False).</returns>
    Public Function existeNotaCredito_x_Comprobante_Ventas(ByVal idComprobanteVenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncv.id_nota_credito_venta "
        query += "FROM Notas_Creditos_Ventas AS ncv, "
        query += "Comprobantes_Ventas AS cv "
        ' The join keeps only notes whose own comprobante still exists in Comprobantes_Ventas,
        ' whatever its estado.
        query += "WHERE ncv.fk_id_comprobante_nota_credito_venta = cv.id_comprobante_venta "
        query += "AND ncv.fk_id_comprobante_venta = " & idComprobanteVenta & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio() Then
            existeNotaCredito_x_Comprobante_Ventas = False
        Else
            existeNotaCredito_x_Comprobante_Ventas = True
            MensajedeError = "Existen Notas de Crédito de este comprobante.!"
        End If
    End Function

    ''' <summary>
    ''' Verifica que la Nota de Crédito activa relacionada con un identidicador de 
    ''' Comprobante de Ventas. 
    ''' </summary>
    ''' <param name="idComprobanteVenta">Identificador del Comprobante de Ventas.</param>
    ''' <returns>Existe(True), No Existe(False).</returns>
    Public Function existeNota_Credito_Activa_x_Comprobante_Ventas(ByVal idComprobanteVenta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncv.id_nota_credito_venta "
        query += "FROM Notas_Creditos_Ventas AS ncv, "
        query += "Comprobantes_Ventas AS cv "
        query += "WHERE ncv.fk_id_comprobante_nota_credito_venta = cv.id_comprobante_venta "
        query += "AND ncv.fk_id_comprobante_venta = " & idComprobanteVenta & " "
        ' The comparison is exact, so only the lowercase value 'activo' counts.
        query += "AND cv.estado_comprobante_venta = 'activo' "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio() Then
            existeNota_Credito_Activa_x_Comprobante_Ventas = False
        Else
            existeNota_Credito_Activa_x_Comprobante_Ventas = True
            MensajedeError = "Existen Notas de Crédito de este comprobante.!"
        End If
    End Function
    ''' <summary>
    ''' Funcion que setea el campo en_recibo en la tabla Notas_Creditos_Ventas en TRUE
    ''' </summary>
    ''' <param name="idNC">Identificador de la nota de credito de ventas</param>
    ''' <returns>Retorna TRUE en caso de exito, FALSE en caso de error</returns>
    Public Function actualizarNotaCreditoVenta_en_Recibo_TRUE(ByVal idNC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Ventas "
        query += "SET en_recibo = True "
        ' idNC is compared with fk_id_comprobante_nota_credito_venta, the note's comprobante id,
        ' not with id_nota_credito_venta. Every matching row is flagged.
        query += "WHERE (fk_id_comprobante_nota_credito_venta = " & idNC & ") "
        actualizarNotaCreditoVenta_en_Recibo_TRUE = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Verifica la existencia de notas de credito de ventas no incluidas en recibos, que correspondan a comprobantes NO impagos,
    ''' para un cliente dado.
    ''' </summary>
    ''' <param name="idCliente">Identificador del Cliente.</param>
    ''' <returns>True en caso de existencia, False en caso de no existir.</returns>
    Public Function existeNota_Credito_Sin_Incluir_En_recibo_x_IDCliente(ByVal idCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncv.id_nota_credito_venta "
        query += "FROM Notas_Creditos_Ventas AS ncv, "
        query += "Comprobantes_Ventas AS cv "
        ' cv here is the note's own comprobante, not the original sale, so the client and
        ' genera_cta_cte checked below are taken from the note's comprobante.
        query += "WHERE ncv.fk_id_comprobante_nota_credito_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_cliente = " & idCliente & " "
        ' A note counts only while it is not yet in a receipt and its comprobante has
        ' genera_cta_cte = True.
        query += "AND  ncv.en_recibo = False "
        query += "AND cv.genera_cta_cte = True "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio() Then
            existeNota_Credito_Sin_Incluir_En_recibo_x_IDCliente = False
        Else
            existeNota_Credito_Sin_Incluir_En_recibo_x_IDCliente = True
        End If
    End Function
    ''' <summary>
    ''' Funcion que setea el campo en_recibo en la tabla Notas_Creditos_Ventas en FALSE
    ''' </summary>
    ''' <param name="idNC">Identificador de la nota de credito de ventas</param>
    ''' <returns>Retorna TRUE en caso de exito, FALSE en caso de error</returns>
    Public Function actualizarNotaCreditoVenta_en_Recibo_FALSE(ByVal idNC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Ventas "
        query += "SET en_recibo = False "
        query += "WHERE (fk_id_comprobante_nota_credito_venta = " & idNC & ") "
        actualizarNotaCreditoVenta_en_Recibo_FALSE = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Funcion que realiza la actualizacion del campo en_recibo en la tabla Notas_Creditos_Ventas
    ''' en el caso en que se elimine un comprobante de cobranzas y esta no posea notas de credito sueltas.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso de exito, FALSE en caso de error</returns>
    Public Function eliminarNota_Credito_Venta_enRecibosSinRecibos() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Ventas "
        query += "SET en_recibo = False "
        ' Only rows still flagged are touched. If the subquery returns no rows, every flagged row
        ' is reset. If it returns a NULL, NOT IN is never true and nothing changes.
        query += "WHERE en_recibo = True "
        query += "AND fk_id_comprobante_nota_credito_venta NOT IN  "
        query += "(SELECT fk_id_comprobante_venta  FROM notas_creditos_ventas_en_recibos) "

        eliminarNota_Credito_Venta_enRecibosSinRecibos = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Devuelve el mensaje de Error.
    ''' </summary>
    ''' <returns>Mensaje de Error.</returns>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

#End Region

End Class
