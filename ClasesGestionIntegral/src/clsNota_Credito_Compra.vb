Imports ClasesConexionGestionIntegral

''' <summary>
''' Each row links a purchase comprobante to the comprobante of its credit note, and en_pago records
''' whether that note is counted in a payment. Every method assigns a new clsConectarPostgreSQL to
''' conPostgreSQL, then opens and closes it.
''' </summary>
Public Class clsNota_Credito_Compra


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
    Private v_id_nota_credito_compra As String
    Private v_fk_id_comprobante_compra As String
    Private v_fk_id_comprobante_nota_credito_compra As String

#End Region


#Region "Constructor"

    Public Sub New()
        util = New clsUtilidades
    End Sub

#End Region


#Region "Funciones Generales"

    Public Sub nuevaNota_Credito_Compra()
        v_fk_id_comprobante_nota_credito_compra = ""
        v_fk_id_comprobante_compra = ""
        v_id_nota_credito_compra = ""
    End Sub


    ''' <summary>
    ''' Inserta la instancia actual de clsNota_Credito_Compra en la base de datos.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso de éxito, FALSE en caso de error.</returns>
    Public Function guardarNota_Credito_Compra() As Boolean
        ' Both setters must have run since nuevaNota_Credito_Compra, because CLng of an empty or
        ' non-numeric string throws InvalidCastException before the insert is sent.
        query = "INSERT INTO Notas_Creditos_Compras "
        query += "(fk_id_comprobante_compra, "
        query += "fk_id_comprobante_nota_credito_compra, "
        query += "en_pago)"
        query += "VALUES (" & CLng(v_fk_id_comprobante_compra) & ", "
        query += CLng(v_fk_id_comprobante_nota_credito_compra) & ", "
        ' A new note starts outside any payment, and actualizarNotaCreditoCompra_en_Pago_TRUE
        ' marks it as used.
        query += "False) "
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarNota_Credito_Compra = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Asigna el valor del identificador del Comprobante.
    ''' </summary>
    ''' <param name="fk_id_comprobante_compra">Nuevo valor de fk_id_comprobante.</param>
    Public Sub setfk_id_comprobante_compra(ByVal fk_id_comprobante_compra As String)
        ' A non-numeric value throws here at set time, and the field keeps its previous value.
        v_fk_id_comprobante_compra = CLng(fk_id_comprobante_compra)
    End Sub

    ''' <summary>
    ''' Asigna el valor del identificador de la Nota de Crédito.
    ''' </summary>
    ''' <param name="fk_id_comprobante_nota_credito_compra">Nuevo valor de fk_id_nota_credito.</param>
    Public Sub setfk_id_comprobante_nota_credito_compra(ByVal fk_id_comprobante_nota_credito_compra As String)
        v_fk_id_comprobante_nota_credito_compra = CLng(fk_id_comprobante_nota_credito_compra)
    End Sub

    ''' <summary>
    ''' Elimina de la base de datos el regjstro cuyo identificador de Comprobante de Compra
    ''' y Nota de Crédito coincida con el que se pasa por parámetro.
    ''' </summary>
    ''' <param name="fk_id_comprobante_nota_credito_compra">Identificador del Comprobante de la Nota
    ''' de Crédito utilizadoc.</param>
    ''' <returns>Retorna TRUE en caso de éxito, FALSE en caso de error.</returns>
    Public Function eliminarNota_Credito_Compra(ByVal fk_id_comprobante_nota_credito_compra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Notas_Creditos_Compras "
        ' The match is on the note's comprobante id, so every row for that comprobante is removed,
        ' not just one.
        query += "WHERE (fk_id_comprobante_nota_credito_compra = " & fk_id_comprobante_nota_credito_compra & ") "

        eliminarNota_Credito_Compra = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Marca como no incluidas en pagos las Notas de Crédito que figuran en pago
    ''' pero ya no están asociadas a ningún pago.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso de éxito, FALSE en caso de error.</returns>
    Public Function eliminarNota_Credito_Compra_enPagosSinPagos() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Compras "
        query += "SET en_pago = False "
        ' Only rows still flagged are touched. If the subquery returns no rows, every flagged row
        ' is reset. If it returns a NULL, NOT IN is never true and nothing changes.
        query += "WHERE en_pago = True "
        query += "AND fk_id_comprobante_nota_credito_compra NOT IN  "
        query += "(SELECT fk_id_comprobante_compra  FROM notas_creditos_compras_en_pagos) "
        eliminarNota_Credito_Compra_enPagosSinPagos = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Carga en memoria los datos correspondientes a un identificador de Nota de Crédito.
    ''' </summary>
    ''' <param name="id_nota_credito_compra">Identificador de la Nota de Crédito Utilizada.</param>
    ''' <returns>Existe(TRUE), No Existe(FALSE).</returns>
    Public Function existeNota_Credito_Compra(ByVal id_nota_credito_compra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_nota_credito_compra, "
        query += "fk_id_comprobante_compra, "
        query += "fk_id_comprobante_nota_credito_compra "
        query += "FROM Notas_Creditos_Compras "
        query += "WHERE (id_nota_credito_compra = " & id_nota_credito_compra & ") "

        conPostgreSQL.consultas(query)
        ' When nothing matches, the fields keep whatever they held before the call.
        If conPostgreSQL.estaVacio() Then
            existeNota_Credito_Compra = False
        Else
            existeNota_Credito_Compra = True
            ' The id and both selected foreign keys are copied from the row.
            v_id_nota_credito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_nota_credito_compra"))
            v_fk_id_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
            v_fk_id_comprobante_nota_credito_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_nota_credito_compra"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Obtiene el identificador del Comprobante de Compra original
    ''' relacionado con un Comprobante de Nota de Crédito.
    ''' </summary>
    ''' <param name="id_comprobante_nota_credito">Identificador de la Nota de Crédito Utilizada.</param>
    ''' <returns>Identificador del Comprobante de Compra original.</returns>
    Public Function traer_idComprobanteOriginal_x_id_comprobante_nota_credito(ByVal id_comprobante_nota_credito As Long) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT fk_id_comprobante_compra "
        query += "FROM Notas_Creditos_Compras "
        query += "WHERE (fk_id_comprobante_nota_credito_compra = " & id_comprobante_nota_credito & ") "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        traer_idComprobanteOriginal_x_id_comprobante_nota_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
    End Function

    ''' <summary>
    ''' Verifica que la Nota de Crédito relacionada con un identidicador de 
    ''' Comprobante de Compras. 
    ''' </summary>
    ''' <param name="idComprobanteCompra">Identificador del Comprobante de Compras.</param>
    ''' <returns>Existe(True), No Existe(False).</returns>
    Public Function existeNotaCredito_x_Comprobante_Compras(ByVal idComprobanteCompra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncc.id_nota_credito_compra "
        query += "FROM Notas_Creditos_Compras AS ncc, "
        query += "Comprobantes_Compras AS cc "
        ' The join keeps only notes whose own comprobante still exists in Comprobantes_Compras,
        ' whatever its estado.
        query += "WHERE ncc.fk_id_comprobante_nota_credito_compra = cc.id_comprobante_compra "
        query += "AND ncc.fk_id_comprobante_compra = " & idComprobanteCompra & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio() Then
            existeNotaCredito_x_Comprobante_Compras = False
        Else
            existeNotaCredito_x_Comprobante_Compras = True
            MensajedeError = "Existen Notas de Crédito de este comprobante.!"
        End If
    End Function

    ''' <summary>
    ''' Verifica que la Nota de Crédito relacionada con un identidicador de 
    ''' Comprobante de Compras. 
    ''' </summary>
    ''' <param name="idComprobanteCompra">Identificador del Comprobante de Compras.</param>
    ''' <returns>Existe(True), No Existe(False).</returns>
    Public Function existeNota_Credito_Activa_x_Comprobante_Compras(ByVal idComprobanteCompra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncc.id_nota_credito_compra "
        query += "FROM Notas_Creditos_Compras AS ncc, "
        query += "Comprobantes_Compras AS cc "
        query += "WHERE ncc.fk_id_comprobante_nota_credito_compra = cc.id_comprobante_compra "
        query += "AND ncc.fk_id_comprobante_compra = " & idComprobanteCompra & " "
        ' The comparison is exact, so only the lowercase value 'activo' counts.
        query += "AND cc.estado_comprobante_compra = 'activo' "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio() Then
            existeNota_Credito_Activa_x_Comprobante_Compras = False
        Else
            existeNota_Credito_Activa_x_Comprobante_Compras = True
            MensajedeError = "Existen Notas de Crédito de este comprobante.!"
        End If
    End Function


    ''' <summary>
    ''' Devuelve el mensaje de Error.
    ''' </summary>
    ''' <returns>Mensaje de Error.</returns>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    ''' <summary>
    ''' Funcion que setea el campo en_pago de la tabla Notas_Creditos_Compra en TRUE
    ''' </summary>
    ''' <param name="idNC">Identificador de la nota de credito de compras</param>
    ''' <returns>Retorna TRUE en caso de exito, FALSE en caso de error</returns>
    Public Function actualizarNotaCreditoCompra_en_Pago_TRUE(ByVal idNC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Compras "
        query += "SET en_pago = True "
        ' idNC is compared with fk_id_comprobante_nota_credito_compra, the note's comprobante id,
        ' not with id_nota_credito_compra. Every matching row is flagged.
        query += "WHERE (fk_id_comprobante_nota_credito_compra = " & idNC & ") "
        actualizarNotaCreditoCompra_en_Pago_TRUE = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Funcion que setea el campo en_pago de la tabla Notas_Creditos_Compra en FALSE
    ''' </summary>
    ''' <param name="idNC">Identificador de la nota de credito de compras</param>
    ''' <returns>Retorna TRUE en caso de exito, FALSE en caso de error</returns>
    Public Function actualizarNotaCreditoCompra_en_Pago_FALSE(ByVal idNC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Compras "
        query += "SET en_pago = False "
        query += "WHERE (fk_id_comprobante_nota_credito_compra = " & idNC & ") "
        actualizarNotaCreditoCompra_en_Pago_FALSE = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Funcion que realiza la actualizacion del campo en_pago en la tabla Notas_Creditos_Compras
    ''' en el caso en que se elimine un comprobante de pagos y esta no posea notas de credito sueltas.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso de exito, FALSE en caso de error</returns>
    Public Function actualizarNotasCreditosCompras_Sueltas() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Two passes bring en_pago into line with notas_creditos_compras_en_pagos. The first
        ' clears flags no longer referenced and the second sets flags that are referenced. They
        ' touch disjoint rows (True versus False), so swapping them gives the same outcome.
        query = "UPDATE Notas_Creditos_Compras "
        query += "SET en_pago = False "
        query += "WHERE en_pago = True "
        query += "AND fk_id_comprobante_nota_credito_compra NOT IN (SELECT fk_id_comprobante_compra FROM notas_creditos_compras_en_pagos) "
        actualizarNotasCreditosCompras_Sueltas = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Compras "
        query += "SET en_pago = True "
        query += "WHERE en_pago = False "
        query += "AND fk_id_comprobante_nota_credito_compra IN (SELECT fk_id_comprobante_compra FROM notas_creditos_compras_en_pagos) "
        ' This result is combined with the first update's, so the return value reports both updates.
        actualizarNotasCreditosCompras_Sueltas = conPostgreSQL.actualizacion(query) And actualizarNotasCreditosCompras_Sueltas
        conPostgreSQL.closeConection()
    End Function

#End Region

End Class
