Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Cuenta_Bancaria_en_Pago

    ''' <summary>
    ''' Helper used to read every column value back from the database in this class.
    ''' </summary>
    Private util As clsUtilidades = New clsUtilidades

#Region "Atributos"

    Private MensajedeError As String
    Private query As String
    
    '      /////////////////////////////   CAMPOS DE LA TABLA Movimientos_Cuenta_Bancaria_en_Pagos ///////////////////////

    Private v_id_movimiento_cuenta_bancaria_en_pago As String
    Private v_fk_id_pago As String
    Private v_fk_id_movimiento_cuenta_bancaria As String
    ''' <summary>
    ''' Each link row ties one bank movement to one pago and one caja.
    ''' </summary>
    Private v_fk_id_caja As String

    '       ////////////////////////    Campos extra para el select //////////////////////////////////
    Private v_des_caja As String

    ''' <summary>
    ''' Fecha, detalle and des_caja are filled only by existeMCB_en_Pago, from the joined pago,
    ''' proveedor and caja rows.
    ''' </summary>
    Private v_fecha As String
    Private v_detalle As String

#End Region

#Region "Metodos Publicos Modificadores"

    ''' <summary>
    ''' Clears the three foreign keys to ""; all three setters must run before
    ''' guardarMovimiento_Cuenta_Bancaria_en_Pago, because CLng("") throws while the INSERT is
    ''' built.
    ''' </summary>
    Public Sub nuevoMovimiento_Cuenta_Bancaria_en_Pago()
        Me.v_id_movimiento_cuenta_bancaria_en_pago = "" 
        Me.v_fk_id_movimiento_cuenta_bancaria = "" 
        Me.v_fk_id_pago = "" 
        Me.v_fk_id_caja = "" 
    End Sub
   
    Public Function guardarMovimiento_Cuenta_Bancaria_en_Pago() As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "INSERT INTO Movimientos_Cuenta_Bancaria_en_Pagos "
        query &= "(fk_id_pago, "
        query &= "fk_id_caja, "
        query &= "fk_id_movimiento_cuenta_bancaria) "
        ' The id column is omitted, so the table assigns it; the new id is not read back.
        query &= "VALUES (" & CLng(v_fk_id_pago) & ", "
        query &= CLng(v_fk_id_caja) & ", "
        query &= CLng(v_fk_id_movimiento_cuenta_bancaria) & ") "

        resultado = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getMensajedeError() As String

        Return MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    Public Sub setfk_id_movimiento_cuenta_bancaria(ByVal fk_id_movimiento_cuenta_bancaria As String)

        Me.v_fk_id_movimiento_cuenta_bancaria = fk_id_movimiento_cuenta_bancaria

    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)

        Me.v_fk_id_pago = fk_id_pago

    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)

        Me.v_fk_id_caja = fk_id_caja

    End Sub

    Public Function getfk_id_caja() As Long
        Return CLng(v_fk_id_caja)
    End Function

#End Region

#Region "Métodos Públicos Accesores"

    ''' <summary>
    ''' Loads one link row by its own id. Only the four key fields are filled; fecha, detalle and
    ''' caja description keep their previous values.
    ''' </summary>
    Public Sub getMovimiento_Cuenta_Bancaria_en_Pago(ByVal id_movimiento_cuenta_bancaria_en_pago As Long)


        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT mcbp.id_movimiento_cuenta_bancaria_en_pago, "
        query &= "mcbp.fk_id_pago, "
        query &= "mcbp.fk_id_caja, "
        query &= "mcbp.fk_id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query &= "WHERE mcbp.id_movimiento_cuenta_bancaria_en_pago = " & id_movimiento_cuenta_bancaria_en_pago & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        
        Me.v_id_movimiento_cuenta_bancaria_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria_en_pago"))
        Me.v_fk_id_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_cuenta_bancaria"))
        Me.v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        Me.v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ''' <summary>
    ''' The String field is converted to Long implicitly on return.
    ''' </summary>
    Public Function getfk_id_movimiento_cuenta_bancaria() As Long
        Return v_fk_id_movimiento_cuenta_bancaria
    End Function

    Public Function getid_movimiento_cuenta_bancaria_en_pago() As Long
        Return CLng(v_id_movimiento_cuenta_bancaria_en_pago)
    End Function

    Public Function getfk_id_pago() As Long
        Return CLng(Me.v_fk_id_pago)
    End Function
#End Region

#Region "Metodos Públicos Aplicacion"

    ''' <summary>
    ''' Removes every link row of the given pago, which may be several bank movements at once.
    ''' </summary>
    Public Function eliminarMovimiento_Cuenta_Bancaria_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos "
        query &= "WHERE (fk_id_pago = " & fk_id_pago & ") "

        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function   

    ''' <summary>
    ''' Removes every link row that points to the given bank movement, whatever pago or caja it
    ''' belongs to.
    ''' </summary>
    Public Function eliminarMovimiento_Cuenta_Bancaria_en_Pago(ByVal fk_id_movimiento_cuenta_bancaria As Long) As Boolean

        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos "
        query &= "WHERE (fk_id_movimiento_cuenta_bancaria = " & fk_id_movimiento_cuenta_bancaria & ") "

        resultado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Finds the pago a bank movement was used in, joining the link to the pago, its type, the
    ''' proveedor and the caja. On a match it fills fecha, detalle, caja description and fk_id_pago
    ''' for the getters below; when there is no match those fields keep their earlier values.
    ''' </summary>
    Public Function existeMCB_en_Pago(ByVal idMCB As Long) As Boolean
        
        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT mcbp.id_movimiento_cuenta_bancaria_en_pago, "
        query &= "mcbp.fk_id_pago, "
        query &= "mcbp.fk_id_caja, "
        query &= "mcbp.fk_id_movimiento_cuenta_bancaria, "
        ' The aliases are double-quoted so PostgreSQL keeps their capital letters, which the
        ' getCampo("Fecha"), ("Detalle") and ("Caja") reads depend on.
        query &= "p.fec_pago AS ""Fecha"", "
        query &= "tp.des_tipo_pago "
        query &= "|| ' ' || "
        ' Left-pads the branch number to 4 digits and the pago number to 8, e.g. branch 3 and
        ' number 1234 give "0003-00001234". The detail reads type name, space, that code, " | ",
        ' supplier name. A number already longer than its width is kept whole, because repeat with
        ' a negative count yields an empty string.
        query &= "(((repeat('0', 4 - length(text(p.nro_suc_pago))) || p.nro_suc_pago) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(p.nro_pago)))) || p.nro_pago "
        query &= "|| ' | '  ||  pro.raz_soc_proveedor AS ""Detalle"", "
        query &= "c.des_caja AS ""Caja"" "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp, "
        query &= "Proveedores AS pro, "
        query &= "cajas AS c, "
        query &= "Tipos_Pagos AS tp, "
        query &= "Pagos AS p "
        ' The movement id is the only filter; the other conditions are join keys, so a link whose
        ' pago, caja, type or supplier row is missing yields no row.
        query &= "WHERE mcbp.fk_id_movimiento_cuenta_bancaria = " & idMCB & " "
        query &= "AND mcbp.fk_id_pago = p.id_pago "
        query &= "AND mcbp.fk_id_caja = c.id_caja "
        query &= "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        query &= "AND p.fk_id_proveedor = pro.id_proveedor "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            resultado = False
        Else
            v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Caja"))
            v_fecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))
            ' Overwrites the pago id held by this instance, so a later
            ' guardarMovimiento_Cuenta_Bancaria_en_Pago would use this pago unless setfk_id_pago
            ' is called again.
            v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
            resultado = True
        End If

        conPostgreSQL.closeConection()

        Return resultado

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

#End Region

End Class
