''' <summary>
''' Wraps one row of cheques_en_movimientos_caja, which links a cheque to a cash movement. The ids
''' are kept as strings. The setters or one of the three lookups fill them,
''' guardarCheque_en_MovimientoCaja writes the two foreign keys, and the getters turn them back into
''' Long. Every database method puts a new connection object into the shared conPostgreSQL, opens
''' it, runs one statement and closes it. So a caller must set both keys before saving, and must
''' load a row before using the getters.
''' </summary>
Public Class clsCheque_en_Movimiento_Caja
    Private util As clsUtilidades
    'aqui declaro las variables generales de la clase
    Private MensajedeError As String
    Private query As String
    'variables que tendran las propiedades del objeto clsCheque_en_Movimiento_Caja
    Private v_id_cheque_en_movimiento_caja As String 'pk
    Private v_fk_id_cheque As String
    Private v_fk_id_movimiento_caja As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    Public Sub nuevoCheque_en_MovimientoCaja()
        v_id_cheque_en_movimiento_caja = ""
        v_fk_id_movimiento_caja = ""
        v_fk_id_cheque = ""
    End Sub

    Public Function guardarCheque_en_MovimientoCaja() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO cheques_en_movimientos_caja "
        query &= "(fk_id_movimiento_caja, "
        query &= "fk_id_cheque) "
        ' CLng raises an exception before the statement is sent if either key is empty or not
        ' numeric text. The method returns whatever conPostgreSQL.insercion reports.
        query &= "VALUES (" & CLng(v_fk_id_movimiento_caja) & ", "
        query &= CLng(v_fk_id_cheque) & ") "
        guardarCheque_en_MovimientoCaja = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    'propiedades
    Public Sub setfk_id_movimiento_caja(ByVal fk_id_movimiento_caja As String)
        v_fk_id_movimiento_caja = fk_id_movimiento_caja
    End Sub

    Public Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
    End Sub

    ''' <summary>
    ''' Loads by primary key without checking for an empty result. The fields are read after
    ''' closeConection, from the result conPostgreSQL still holds. Whatever the util helpers give
    ''' for a missing row ends up in the fields.
    ''' </summary>
    Public Sub getCheque_en_MovimientoCaja(ByVal id_cheque_en_movimiento_caja As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cmc.id_cheque_en_movimiento_caja, "
        query &= "cmc.fk_id_movimiento_caja, "
        query &= "cmc.fk_id_cheque "
        query &= "FROM cheques_en_movimientos_caja AS cmc "
        query &= "WHERE cmc.id_cheque_en_movimiento_caja = " & id_cheque_en_movimiento_caja & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_cheque_en_movimiento_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_movimiento_caja"))
        v_fk_id_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_caja"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
    End Sub

    ''' <summary>
    ''' Fills the fields from the row conPostgreSQL is positioned on. It returns False and leaves
    ''' the fields untouched when the cheque has no link.
    ''' </summary>
    Public Function getCheque_en_MovimientoCaja_x_idCheque(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cmc.id_cheque_en_movimiento_caja, "
        query &= "cmc.fk_id_movimiento_caja, "
        query &= "cmc.fk_id_cheque "
        query &= "FROM cheques_en_movimientos_caja AS cmc "
        query &= "WHERE cmc.fk_id_cheque = " & idCheque & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getCheque_en_MovimientoCaja_x_idCheque = False
        Else
            getCheque_en_MovimientoCaja_x_idCheque = True
            ' The id field is loaded here as well, so getid_cheque_en_movimiento_caja returns
            ' the id of this link.
            v_id_cheque_en_movimiento_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_movimiento_caja"))
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            v_fk_id_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_caja"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' CLng of the stored string raises InvalidCastException while the field is empty, as after
    ''' nuevoCheque_en_MovimientoCaja or before any load.
    ''' </summary>
    Public Function getid_cheque_en_movimiento_caja() As Long
        Return CLng(v_id_cheque_en_movimiento_caja)
    End Function

    Public Function getfk_id_movimiento_caja() As Long
        Return CLng(v_fk_id_movimiento_caja)
    End Function

    Public Function getfk_id_cheque() As Long
        Return CLng(v_fk_id_cheque)
    End Function

    'elimina un registro de la tabla cheques_en_movimientos_caja para un cheque dado
    Public Function eliminarCheque_en_MovimientoCaja(ByVal idCheque As Long) As Boolean
        ' Removes every link row carrying this cheque id, not only the first. It returns what
        ' eliminacion reports.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM cheques_en_movimientos_caja "
        query &= "WHERE (fk_id_cheque = " & idCheque & ") "
        eliminarCheque_en_MovimientoCaja = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    'verifica si existe un registro en la tabla cheques_en_movimientos_caja para un movimiento de caja dado
    Public Function existeCheque_en_MovimientoCaja(ByVal idMovimientoCaja As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cmc.id_cheque_en_movimiento_caja, "
        query &= "cmc.fk_id_movimiento_caja, "
        query &= "cmc.fk_id_cheque "
        query &= "FROM cheques_en_movimientos_caja AS cmc "
        query &= "WHERE (cmc.fk_id_movimiento_caja = " & idMovimientoCaja & ") "
        conPostgreSQL.consultas(query)
        ' Works like the lookup by cheque but is keyed on the cash movement. On a match it
        ' overwrites the fields, so this check also acts as a load. With no match, the fields keep
        ' their earlier values.
        If conPostgreSQL.estaVacio() Then
            existeCheque_en_MovimientoCaja = False
        Else
            v_id_cheque_en_movimiento_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_movimiento_caja"))
            v_fk_id_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_caja"))
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            existeCheque_en_MovimientoCaja = True
        End If
        conPostgreSQL.closeConection()
    End Function
End Class
