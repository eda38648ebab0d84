' Keeps one link between a cash means of payment, a fund movement and a cash box in string fields,
' and saves, loads or deletes it in PostgreSQL. Each database method puts a new object in
' conPostgreSQL, a connection variable declared outside this class, opens it, runs one built SQL
' string and closes it. A link is created with nuevoEfectivo_Medio_de_Pago_en_Movimiento_Fondo,
' the three setters and the save method, or loaded by its id and read through the Long getters.
' existeEMP_en_Movimiento_Fondo is a separate lookup: it tells whether a cash payment appears in a
' fund movement and, if so, fills the box, date, detail and income/expense fields that the String
' getters at the end return.
Imports System.Data.OleDb

Public Class clsEfectivo_Medio_De_Pago_en_Movimiento_Fondo
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' The ids are strings that CLng converts when saving and that the Long getters convert
    ''' implicitly, so an empty value makes either raise an InvalidCastException.
    ''' </summary>
    Private v_id_efectivo_medio_de_pago_en_movimiento_fondo,
                v_fk_id_movimiento_fondo, v_fk_id_efectivo_medio_de_pago, v_fk_id_caja As String
    ''' <summary>
    ''' Only existeEMP_en_Movimiento_Fondo fills these;
    ''' nuevoEfectivo_Medio_de_Pago_en_Movimiento_Fondo does not clear them, and a lookup that finds
    ''' nothing leaves their previous values.
    ''' </summary>
    Private v_des_caja, v_fecha, v_detalle, v_es_ingreso, v_es_egreso As String

    Public Sub nuevoEfectivo_Medio_de_Pago_en_Movimiento_Fondo()
        v_id_efectivo_medio_de_pago_en_movimiento_fondo = ""
        v_fk_id_efectivo_medio_de_pago = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""
    End Sub

    Public Function guardarEfectivo_Medio_de_Pago_en_Movimiento_Fondo() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Only the three foreign keys are inserted; the id column is left to the database.
        query = "INSERT INTO Efectivo_Medio_de_Pago_en_movimientos_fondos "
        query = query & "(fk_id_movimiento_fondo, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_efectivo_medio_de_pago) "
        query = query & "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_efectivo_medio_de_pago) & ") "

        guardarEfectivo_Medio_de_Pago_en_Movimiento_Fondo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setfk_id_efectivo_medio_de_pago(fk_id_efectivo_medio_de_pago As String)
        v_fk_id_efectivo_medio_de_pago = fk_id_efectivo_medio_de_pago
    End Sub
    Public Sub setfk_id_movimiento_fondo(fk_id_movimiento_fondo As String)
        v_fk_id_movimiento_fondo = fk_id_movimiento_fondo
    End Sub
    Public Sub setfk_id_caja(fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Function getfk_id_caja() As Long
        Return v_fk_id_caja
    End Function

    ''' <summary>
    ''' Loads one row by its own id; the id passes through obtenerNumeroNoNulo and the foreign keys
    ''' through obtenerValorNoNulo before being stored as strings.
    ''' </summary>
    Public Sub getEfectivo_Medio_de_Pago_en_Movimiento_Fondo(id_efectivo_medio_de_pago_en_movimiento_fondo As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT empmf.id_efectivo_medio_de_pago_en_movimiento_fondo, "
        query = query & "empmf.fk_id_movimiento_fondo, "
        query = query & "empmf.fk_id_caja, "
        query = query & "empmf.fk_id_efectivo_medio_de_pago "
        query = query & "FROM Efectivo_Medio_de_Pago_en_Movimientos_Fondos AS empmf "
        query = query & "WHERE empmf.id_efectivo_medio_de_pago_en_movimiento_fondo = " & id_efectivo_medio_de_pago_en_movimiento_fondo & " "

        conPostgreSQL.consultas(query)

        ' getCampo is called after closeConection, so these reads depend on conPostgreSQL still
        ' holding the row of the last query once it is closed.
        conPostgreSQL.closeConection()

        v_id_efectivo_medio_de_pago_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_efectivo_medio_de_pago_en_movimiento_fondo"))
        v_fk_id_efectivo_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_efectivo_medio_de_pago"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub
    'Se utiliza después de cargar un Efectivo_Medio_de_Pago_en_Movimiento_Fondo
    Public Function getfk_id_efectivo_medio_de_pago() As Long
        Return v_fk_id_efectivo_medio_de_pago
    End Function
    Public Function getid_efectivo_medio_de_pago_en_movimiento_fondo() As Long
        Return v_id_efectivo_medio_de_pago_en_movimiento_fondo
    End Function
    Public Function getfk_id_movimiento_fondo() As Long
        Return v_fk_id_movimiento_fondo
    End Function

    ''' <summary>
    ''' Deletes every link of the given cash means of payment, whatever movement or box it belongs
    ''' to.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago_en_Movimiento_Fondo(fk_id_efectivo_medio_de_pago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Efectivo_Medio_de_Pago_en_movimientos_fondos "
        query = query & "WHERE (fk_id_efectivo_medio_de_pago = " & fk_id_efectivo_medio_de_pago & ") "

        eliminarEfectivo_Medio_de_Pago_en_Movimiento_Fondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes every cash link of one fund movement, keyed on the movement rather than on the
    ''' payment as in the previous method.
    ''' </summary>
    Public Function eliminarEfectivo_Medio_de_Pago_en_Movimiento_Fondo_x_idMovimientoFondo(idMovimientoFondo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Efectivo_Medio_de_Pago_en_movimientos_fondos "
        query = query & "WHERE (fk_id_movimiento_fondo = " & idMovimientoFondo & ") "

        eliminarEfectivo_Medio_de_Pago_en_Movimiento_Fondo_x_idMovimientoFondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Inner joins to cajas, Movimientos_Fondos and movimientos_fondos_tipos mean a link whose box,
    ''' movement or movement type row is missing counts as not existing.
    ''' </summary>
    Public Function existeEMP_en_Movimiento_Fondo(idEMP As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.des_caja AS ""Caja"", "
        query = query & "mf.fec_Movimiento_Fondo AS ""Fecha"", "
        query = query & "mf.es_ingreso,  "
        query = query & "mf.es_egreso,  "
        query = query & "mft.des_movimiento_fondo_tipo "
        ' The PostgreSQL || operator builds Detalle as type, colon and description, so type A and
        ' description B give "A: B"; if either is NULL the whole Detalle is NULL.
        query = query & "|| ': ' || "
        query = query & "mf.des_movimiento_fondo "
        query = query & "AS ""Detalle"" "
        query = query & "FROM efectivo_medio_de_pago_en_movimientos_fondos AS empmf, "
        query = query & "cajas AS c, "
        query = query & "movimientos_fondos_tipos AS mft, "
        query = query & "Movimientos_Fondos AS mf "
        query = query & "WHERE empmf.fk_id_efectivo_medio_de_pago = " & idEMP & " "
        query = query & "AND empmf.fk_id_Movimiento_Fondo = mf.id_Movimiento_Fondo "
        query = query & "AND empmf.fk_id_caja = c.id_caja "
        query = query & "AND mf.fk_id_Movimiento_Fondo_tipo = mft.id_Movimiento_Fondo_tipo "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeEMP_en_Movimiento_Fondo = False
        Else
            ' Only one set of values is kept even when several movements use the same payment; the
            ' getters below return that set.
            v_es_egreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_egreso"))
            v_es_ingreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ingreso"))
            v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Caja"))
            v_fecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))
            existeEMP_en_Movimiento_Fondo = True
        End If

        conPostgreSQL.closeConection()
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
    Public Function getes_ingreso() As String
        Return v_es_ingreso
    End Function
    Public Function getes_egreso() As String
        Return v_es_egreso
    End Function
End Class
