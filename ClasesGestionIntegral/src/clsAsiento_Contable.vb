' Reads and writes rows of the PostgreSQL table asientos_contables, where each row is one
' accounting entry, and opens and closes a new clsConectarPostgreSQL connection inside every
' method that touches the database. To create a row, a caller resets the in-memory entry with
' nuevoAsientoContable, fills it through the set methods, then calls the guardar variant that
' links the row to its source record through one fk_id_ column. Lookups (getAsientoContable and
' the existe methods) copy the matched row back into the same fields, and the get methods return
' them. Debit and credit totals come from asientos_contables_movimientos through correlated
' subqueries, and the actualizarModulo methods label the non-manual rows of one month by the
' foreign keys they carry.
Imports ClasesConexionGestionIntegral
Public Class clsAsiento_Contable
    ''' <summary>
    ''' util supplies obtenerValorNoNulo and obtenerNumeroNoNulo. Every value read back from a query
    ''' result passes through one of these before it is stored in a field of this class.
    ''' </summary>
    Dim util As New clsUtilidades : Dim MensajedeError As String
    ''' <summary>
    ''' The instance shares one query field. Every database method starts it again with query =
    ''' before appending, so the text of one call does not carry into the next.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' getAsientoContable and the existe methods fill this from the matched row. The guardar
    ''' methods do not set it, so after an insert it still holds whatever nuevoAsientoContable or an
    ''' earlier lookup left there.
    ''' </summary>
    Dim v_id_asiento_contable As String
    ''' <summary>
    ''' When set through setfec_asiento_contable, this holds text in the form yyyy-MM-dd HH:mm:ss,
    ''' and INSERT and UPDATE statements paste it between quotes unchanged. After a lookup it holds
    ''' whatever obtenerValorNoNulo made of the database column.
    ''' </summary>
    Dim v_fec_asiento_contable As String
    Dim v_des_asiento_contable As String
    ''' <summary>
    ''' This is stored as text, but every guardar method passes it through CInt before it goes into
    ''' SQL, so it must hold an integer string such as "3". The empty string left by
    ''' nuevoAsientoContable makes CInt throw InvalidCastException.
    ''' </summary>
    Dim v_nro_grupo_asiento_contable As String
    ''' <summary>
    ''' Only guardarAsientoContable_Manual and guardarAsientoContable_Manual_conCheque read this,
    ''' and they apply CInt to it just as they do to the group number. The other inserts leave the
    ''' column out of their column lists.
    ''' </summary>
    Dim v_nro_orden_manual_asiento_contable As String
    ''' <summary>
    ''' Every insert passes this through CLng, so it must be a numeric string. Every lookup
    ''' inner-joins on it against operarios.id_operario, so an entry whose operario row does not
    ''' exist is not found by any of them.
    ''' </summary>
    Dim v_fk_id_operario As String
    ''' <summary>
    ''' Each fk_id_ field names one possible source record of the entry. Each guardar..._de_ method
    ''' writes exactly one of these columns next to fk_id_operario and leaves the others out of the
    ''' INSERT. The matching existe..._x_ and eliminar..._x_ methods later find or delete rows by
    ''' that same column.
    ''' </summary>
    Dim v_fk_id_comprobante_venta As String
    Dim v_fk_id_cheque_propio As String
    Dim v_fk_id_asiento_contable As String
    Dim v_fk_id_recibo As String
    Dim v_fk_id_pago As String
    Dim v_fk_id_ajuste_cuenta_corriente_cliente As String
    Dim v_fk_id_ajuste_cuenta_corriente_proveedor As String
    Dim v_fk_id_movimiento_fondo As String
    Dim v_fk_id_comprobante_compra As String
    Dim v_fk_id_cheque As String
    Dim v_fk_id_movimiento_cuenta_bancaria As String
    Dim v_fk_id_deposito_efectivo_a_cuenta_bancaria As String
    Dim v_fk_id_extraccion_efectivo_de_cuenta_bancaria As String
    Dim v_fk_id_plazo_fijo As String
    Dim v_fk_id_movimiento_caja As String
    Dim v_fk_id_transferencia_entre_cuenta_bancaria As String
    ''' <summary>
    ''' These flags are held as the strings "True" or "False". The inserts turn them into SQL
    ''' boolean literals with CBool, so text that CBool cannot parse throws when the entry is saved.
    ''' </summary>
    Dim v_visado As String
    Dim v_manual As String
    ''' <summary>
    ''' Only lookups fill this, from the joined operarios row. No insert or update writes it, and it
    ''' has no setter.
    ''' </summary>
    Dim v_des_operario As String
    ''' <summary>
    ''' These hold the totals of movement amounts flagged es_debe and es_haber. getAsientoContable
    ''' fills them for one entry and getSumasDebeHaber fills them for a filtered set, and whichever
    ''' of the two ran last decides what they hold.
    ''' </summary>
    Dim v_importe_debe As String
    Dim v_importe_haber As String
    ''' <summary>
    ''' Only esAsientoBalanceado writes this, and only when the entry is unbalanced. A balanced
    ''' result leaves the previous value in place.
    ''' </summary>
    Dim v_diferencia As String
    ''' <summary>
    ''' Both cierre flags start as "False" after nuevoAsientoContable. Their set methods can only
    ''' raise them to "True"; they return to "False" only through another reset or through a lookup
    ''' that reads them.
    ''' </summary>
    Dim v_es_cierre_resultado As String
    Dim v_es_cierre_patrimonial As String
    ''' <summary>
    ''' guardarAsientoContable_Manual and actualizarAsientoManual write this text label with single
    ''' quotes doubled. The actualizarModulo methods overwrite the column in the table with VENTAS,
    ''' COMPRAS or FONDOS, but only for rows where manual is false.
    ''' </summary>
    Dim v_modulo As String
    ''' <summary>
    ''' nuevoAsientoContable sets this to "True", unlike the other flags. setes_ctacte accepts any
    ''' string, so callers must pass text that CBool can read.
    ''' </summary>
    Dim v_es_ctacte As String
    ''' <summary>
    ''' Resets the in-memory entry before a new one is built: the id and text fields become empty
    ''' strings and the flags get their defaults. v_fk_id_plazo_fijo, the operario name, the debit
    ''' and credit totals and the difference are not reset. Because CInt and CLng reject empty
    ''' strings, a guardar call must come after setters for the group number, the operario and the
    ''' source id; setfec_asiento_contable supplies the date in the form the statements expect.
    ''' </summary>
    Public Sub nuevoAsientoContable()
        v_fk_id_comprobante_venta = ""
        v_fk_id_comprobante_compra = ""
        v_id_asiento_contable = ""
        v_fk_id_asiento_contable = ""
        v_des_asiento_contable = ""
        v_fec_asiento_contable = ""
        v_nro_grupo_asiento_contable = ""
        v_fk_id_operario = ""
        v_fk_id_cheque_propio = ""
        v_fk_id_recibo = ""
        v_fk_id_pago = ""
        v_fk_id_ajuste_cuenta_corriente_cliente = ""
        v_fk_id_ajuste_cuenta_corriente_proveedor = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_cheque = ""
        v_fk_id_movimiento_caja = ""
        v_fk_id_movimiento_cuenta_bancaria = ""
        v_es_ctacte = "True"
        ' visado, manual and both cierre flags start false. A manual entry is stored with manual =
        ' true only if setmanual_aTrue runs before the insert.
        v_visado = "False"
        v_manual = "False"
        v_es_cierre_patrimonial = "False"
        v_es_cierre_resultado = "False"
        v_nro_orden_manual_asiento_contable = ""
        v_modulo = ""
        v_fk_id_extraccion_efectivo_de_cuenta_bancaria = ""
        v_fk_id_deposito_efectivo_a_cuenta_bancaria = ""
        v_fk_id_transferencia_entre_cuenta_bancaria = ""
    End Sub
    ''' <summary>
    ''' Inserts one entry linked to a transfer between bank accounts through
    ''' fk_id_transferencia_entre_cuenta_bancaria, which
    ''' setfk_id_transferencia_entre_cuenta_bancaria sets.
    ''' existeAsientoContable_x_idTransferenciaEntreCuentaBancaria finds the row and
    ''' eliminarAsientoContable_x_idTransferenciaEntreCuentaBancaria removes it by the same id. The
    ''' method returns what insercion reports for the statement.
    ''' </summary>
    Public Function guardarAsientoContable_de_TransferenciaEntreCuentasBancarias() As Boolean
        ' Each call creates a new connection object, opens it and puts it in conPostgreSQL,
        ' replacing the one held before. Every database method in this class starts the same way.
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_transferencia_entre_cuenta_bancaria, "
        query &= "fk_id_operario) "
        ' Values are matched to columns by position, so the column list and the VALUES list must
        ' change together. The date goes in as a quoted literal, exactly as the setter formatted
        ' it.
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        ' ToUpper is called on the description, so the field must have been set, either by
        ' nuevoAsientoContable or by setdes_asiento_contable, and must not be Nothing. Replace
        ' doubles single quotes so the text stays one SQL string literal: CTA 'A' becomes 'CTA
        ' ''A'''.
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        ' CInt and CLng turn the text fields into numbers before concatenation. A non-numeric or
        ' empty value throws InvalidCastException here, before insercion is called; the text "12"
        ' becomes the bare number 12 in the statement.
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        ' A VB Boolean concatenated with a string yields the word True or False, which PostgreSQL
        ' reads as a boolean literal. The stored text "True" therefore ends up as the unquoted
        ' keyword True.
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_transferencia_entre_cuenta_bancaria) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ' insercion runs the statement. The method returns its Boolean result unchanged, after
        ' closing the connection.
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Same statement as the transfer insert, but the source column is fk_id_movimiento_caja, set
    ''' through setfk_id_movimiento_caja. existeAsientoContable_x_idMovimientoCaja and
    ''' eliminarAsientoContable_x_idMovimientoCaja reach the row by that id.
    ''' </summary>
    Public Function guardarAsientoContable_de_MovimientoCaja() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_movimiento_caja, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_movimiento_caja) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Links the entry to a cash deposit into a bank account through
    ''' fk_id_deposito_efectivo_a_cuenta_bancaria. nuevoAsientoContable clears that field, so
    ''' setfk_id_deposito_efectivo_a_cuenta_bancaria must run after the reset, or CLng throws.
    ''' </summary>
    Public Function guardarAsientoContable_de_DepositoEfectivo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_deposito_efectivo_a_cuenta_bancaria, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_deposito_efectivo_a_cuenta_bancaria) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Links the entry to a cash withdrawal from a bank account through
    ''' fk_id_extraccion_efectivo_de_cuenta_bancaria. Apart from that column, the statement is
    ''' identical to the deposit insert above.
    ''' </summary>
    Public Function guardarAsientoContable_de_ExtraccionEfectivo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_extraccion_efectivo_de_cuenta_bancaria, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_extraccion_efectivo_de_cuenta_bancaria) & ", "
        query &= CLng(v_fk_id_operario) & ") "

        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_movimiento_cuenta_bancaria. Rows written here are later found and
    ''' deleted through the matching _x_idMovimientoCuentaBancaria methods.
    ''' </summary>
    Public Function guardarAsientoContable_de_MovimientoCuentaBancaria() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_movimiento_cuenta_bancaria, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_movimiento_cuenta_bancaria) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_ajuste_cuenta_corriente_cliente. Its supplier counterpart below uses
    ''' fk_id_ajuste_cuenta_corriente_proveedor, and each has its own existe and eliminar pair.
    ''' </summary>
    Public Function guardarAsientoContable_de_AjusteCtaCteCliente() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_ajuste_cuenta_corriente_cliente, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_ajuste_cuenta_corriente_cliente) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_movimiento_fondo. Such a row has no comprobante or parent-entry key,
    ''' so actualizarModulo_Fondos labels it FONDOS while manual is false.
    ''' </summary>
    Public Function guardarAsientoContable_de_MovimientoFondo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_movimiento_fondo, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_movimiento_fondo) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_ajuste_cuenta_corriente_proveedor, set through
    ''' setfk_id_ajuste_cuenta_corriente_proveedor.
    ''' </summary>
    Public Function guardarAsientoContable_de_AjusteCtaCteProveedor() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_ajuste_cuenta_corriente_proveedor, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_ajuste_cuenta_corriente_proveedor) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_recibo. existeAsientoContable_x_idRecibo is the one simple lookup
    ''' that also copies this key back into its field.
    ''' </summary>
    Public Function guardarAsientoContable_de_Recibo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_recibo, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_recibo) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_pago. actualizarAsientoContable_porChequeAnulado can later move such
    ''' a row onto a cheque propio and clear fk_id_pago. After that, the lookup and the delete by
    ''' pago no longer reach the row.
    ''' </summary>
    Public Function guardarAsientoContable_de_Pago() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_pago, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_pago) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_plazo_fijo. nuevoAsientoContable does not clear v_fk_id_plazo_fijo,
    ''' so the id from an earlier use of the same instance stays in place until setfk_id_plazo_fijo
    ''' is called again.
    ''' </summary>
    Public Function guardarAsientoContable_de_PlazoFijo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_plazo_fijo, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_plazo_fijo) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_comprobante_venta. actualizarModulo_Ventas labels the rows written
    ''' here VENTAS when manual is false.
    ''' </summary>
    Public Function guardarAsientoContable_de_ComprobanteVenta() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_comprobante_venta, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_comprobante_venta) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Source column is fk_id_comprobante_compra. actualizarModulo_Compras labels the rows written
    ''' here COMPRAS when manual is false.
    ''' </summary>
    Public Function guardarAsientoContable_de_ComprobanteCompra() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_comprobante_compra, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_comprobante_compra) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Writes fk_id_cheque, which is a different column from fk_id_cheque_propio used by the cheque
    ''' propio inserts. existeAsientoContable_x_idCheque and eliminarAsientoContable_x_idCheque
    ''' match only this column.
    ''' </summary>
    Public Function guardarAsientoContable_de_ChequeTercero() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_cheque, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_cheque) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Inserts a hand-made entry with no source foreign key and stores the manual order number and
    ''' the modulo text. The manual column still comes from v_manual, so setmanual_aTrue must have
    ''' run. Otherwise the row gets manual = false and carries no source links, which are exactly
    ''' the rows actualizarModulo_Fondos relabels FONDOS.
    ''' </summary>
    Public Function guardarAsientoContable_Manual() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_orden_manual_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "modulo, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        ' v_nro_orden_manual_asiento_contable must hold an integer string here, because CInt
        ' throws on empty text. The inserts that do not name this column ignore the field.
        query &= CInt(v_nro_orden_manual_asiento_contable) & ", "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        ' modulo is quoted with its single quotes doubled but without upper-casing, so its case is
        ' stored as the caller set it.
        query &= "'" & v_modulo.Replace("'", "''") & "', "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' A manual entry tied to a cheque propio: it stores the manual order number and
    ''' fk_id_cheque_propio, but not modulo. existeAsientoContable_x_idChequePropio finds the row.
    ''' This class has no delete keyed on cheque propio, so the row is removed by entry id through
    ''' eliminarAsientoContable.
    ''' </summary>
    Public Function guardarAsientoContable_Manual_conCheque() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_orden_manual_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_cheque_propio, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_orden_manual_asiento_contable) & ", "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_cheque_propio) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Rewrites the date, description, es_ctacte, modulo and operario of one entry from the current
    ''' fields. The group number, order number, other flags and source links stay as they are. The
    ''' UPDATE writes all five columns, so each field must be set first; CBool and CLng throw on
    ''' empty text.
    ''' </summary>
    Public Function actualizarAsientoManual(ByVal idAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET fec_asiento_contable = '" & v_fec_asiento_contable & "', "
        query &= "des_asiento_contable = '" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= "es_ctacte = " & CBool(v_es_ctacte) & ", "
        query &= "modulo = '" & v_modulo.Replace("'", "''") & "', "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & " "
        ' idAsientoContable is a Long, so it concatenates as plain digits. An id that matches no
        ' row changes nothing in the table.
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' A narrower update that touches only the date and the description. It reads no numeric or
    ''' boolean field, so it has no CInt, CLng or CBool conversion that could fail.
    ''' </summary>
    Public Function actualizarAsientoContable(ByVal idAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET fec_asiento_contable = '" & v_fec_asiento_contable & "', "
        query &= "des_asiento_contable = '" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "' "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Takes the date as text, updates one entry's date and leaves v_fec_asiento_contable in memory
    ''' unchanged.
    ''' </summary>
    Public Function actualizarFechaAsientoContable(ByVal idAsientoContable As Long, _
                                                   ByVal strFecha As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        ' CDate parses the text under the current culture, and the result is written back in the
        ' same yyyy-MM-dd HH:mm:ss shape that setfec_asiento_contable produces. A date with no
        ' time part gets 00:00:00, and text CDate cannot parse throws here.
        strFecha = Format(CDate(strFecha), "yyyy-MM-dd HH:mm:ss")
        query = "UPDATE asientos_contables "
        query &= "SET fec_asiento_contable = '" & strFecha & "' "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Writes a new description straight from the argument. It is upper-cased and its single quotes
    ''' are doubled, but the accent replacements of setdes_asiento_contable are not applied, and
    ''' v_des_asiento_contable is not updated.
    ''' </summary>
    Public Function actualizarDetalleAsientoContable(ByVal idAsientoContable As Long, _
                                                     ByVal strDetalle As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET des_asiento_contable = '" & strDetalle.ToUpper.Replace("'", "''") & "' "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' CInt parses the group number text, so non-numeric or empty text throws. Only the row with
    ''' the given id changes.
    ''' </summary>
    Public Function actualizarNroGrupoAsientoContable(ByVal idAsientoContable As Long, _
                                                      ByVal strNro As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET nro_grupo_asiento_contable = " & CInt(strNro) & " "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Same shape as actualizarNroGrupoAsientoContable, but for the manual order number column. The
    ''' WHERE clause checks only the id, so it also applies to entries that are not manual.
    ''' </summary>
    Public Function actualizarNroOrdenManualAsientoContable(ByVal idAsientoContable As Long, _
                                                            ByVal strNro As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET nro_orden_manual_asiento_contable = " & CInt(strNro) & " "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Moves an entry from a payment onto the cheque propio given as idChequeAnulado: in one
    ''' statement it sets fk_id_cheque_propio and clears fk_id_pago. Afterwards
    ''' existeAsientoContable_x_idPago and eliminarAsientoContable_x_idPago no longer match the row,
    ''' while existeAsientoContable_x_idChequePropio does.
    ''' </summary>
    Public Function actualizarAsientoContable_porChequeAnulado(ByVal idAsientoContable As Long, ByVal idChequeAnulado As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET fk_id_cheque_propio = " & idChequeAnulado & ", "
        query &= "fk_id_pago = Null "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Links the entry to a cheque propio. Here the column list puts visado before es_ctacte, and
    ''' the VALUES list follows the same order, so the two lists must be edited together.
    ''' </summary>
    Public Function guardarAsientoContable_de_ChequePropio() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "visado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "fk_id_cheque_propio, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_visado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CLng(v_fk_id_cheque_propio) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Creates an entry derived from another entry through fk_id_asiento_contable.
    ''' existeAsientoContable_x_fkidAsientoContable and
    ''' eliminarAsientoContable_x_fkidAsientoContable reach it by the parent's id, and
    ''' actualizarModulo_Ventas counts such rows as VENTAS.
    ''' </summary>
    Public Function guardarAsientoContable_de_OtroAsientoContable() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "visado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "fk_id_asiento_contable, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_visado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CLng(v_fk_id_asiento_contable) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Sets visado to true in the table for one entry. The in-memory v_visado does not change, so
    ''' getvisado shows the new value only after the row is read again with getAsientoContable.
    ''' </summary>
    Public Function visarAsiento(ByVal idAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET visado = True "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Inverse of visarAsiento. Rows in this state are the ones getSumasDebeHaber selects when
    ''' FiltroSoloVisados is non-empty and not "Si".
    ''' </summary>
    Public Function desvisarAsiento(ByVal idAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET visado = False "
        query &= "WHERE id_asiento_contable = " & idAsientoContable & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Stores the text as given. When the entry is written, only single quotes are doubled, so its
    ''' case is kept.
    ''' </summary>
    Public Sub setmodulo(ByVal modulo As String)
        v_modulo = modulo
    End Sub
    ''' <summary>
    ''' No check happens here. The text is parsed with CInt only when a guardar method builds its
    ''' statement, so bad input surfaces at that point.
    ''' </summary>
    Public Sub setnro_grupo_asiento_contable(ByVal nro_grupo_asiento_contable As String)
        v_nro_grupo_asiento_contable = nro_grupo_asiento_contable
    End Sub
    Public Sub setnro_orden_manual_asiento_contable(ByVal nro_orden_manual_asiento_contable As String)
        v_nro_orden_manual_asiento_contable = nro_orden_manual_asiento_contable
    End Sub
    ''' <summary>
    ''' Turns the description into upper case without the five accented vowels: "Depósito en caja"
    ''' becomes "DEPOSITO EN CAJA".
    ''' </summary>
    Public Sub setdes_asiento_contable(ByVal des_asiento_contable As String)
        v_des_asiento_contable = des_asiento_contable.ToUpper
        ' Replaces the upper-case accented vowels with plain ones. Ñ and Ü are not in the list and
        ' stay unchanged.
        v_des_asiento_contable = v_des_asiento_contable.Replace("Á", "A").Replace("É", "E").Replace("Í", "I").Replace("Ó", "O").Replace("Ú", "U")
        v_des_asiento_contable = v_des_asiento_contable.Replace("á", "A").Replace("é", "E").Replace("í", "I").Replace("ó", "O").Replace("ú", "U")
    End Sub
    ''' <summary>
    ''' CDate parses the text under the current culture, and the result is rendered as yyyy-MM-dd
    ''' HH:mm:ss, the form the SQL statements quote verbatim. Text CDate cannot parse throws
    ''' InvalidCastException here, not at insert time.
    ''' </summary>
    Public Sub setfec_asiento_contable(ByVal fec_asiento_contable As String)
        v_fec_asiento_contable = Format(CDate(fec_asiento_contable), "yyyy-MM-dd HH:mm:ss")
    End Sub
    ''' <summary>
    ''' manual has setters in both directions, unlike visado and the two cierre flags, which this
    ''' class can only raise.
    ''' </summary>
    Public Sub setmanual_aFalse()
        v_manual = "False"
    End Sub
    Public Sub setmanual_aTrue()
        v_manual = "True"
    End Sub
    ''' <summary>
    ''' Raises visado in memory only. The table changes when a guardar method writes the entry, or
    ''' through visarAsiento for a row that already exists.
    ''' </summary>
    Public Sub setvisado_aTrue()
        v_visado = "True"
    End Sub
    ''' <summary>
    ''' Flags the entry as a results-closing entry. existeAsientoContable_DeCierreResultado later
    ''' searches for rows with this flag within a date range.
    ''' </summary>
    Public Sub setEsCierreResultado_aTrue()
        v_es_cierre_resultado = "True"
    End Sub
    ''' <summary>
    ''' Flags the entry as a patrimonial-closing entry. existeAsientoContable_DeCierrePatrimonial
    ''' searches for rows with this flag.
    ''' </summary>
    Public Sub setEsCierrePatrimonial_aTrue()
        v_es_cierre_patrimonial = "True"
    End Sub
    ''' <summary>
    ''' Receives the flag as text. CBool accepts "True" or "False" in any letter case as well as
    ''' numeric strings, and throws on anything else when the entry is saved or updated.
    ''' </summary>
    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub
    ''' <summary>
    ''' The fk setters store the text as given. Only the guardar method that uses a column converts
    ''' its value with CLng, so a value set for one source is ignored by the inserts for the other
    ''' sources.
    ''' </summary>
    Public Sub setfk_id_comprobante_compra(ByVal fk_id_comprobante_compra As String)
        v_fk_id_comprobante_compra = fk_id_comprobante_compra
    End Sub
    Public Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
    End Sub
    Public Sub setfk_id_movimiento_fondo(ByVal fk_id_movimiento_fondo As String)
        v_fk_id_movimiento_fondo = fk_id_movimiento_fondo
    End Sub
    Public Sub setfk_id_cheque_propio(ByVal fk_id_cheque_propio As String)
        v_fk_id_cheque_propio = fk_id_cheque_propio
    End Sub
    Public Sub setfk_id_asiento_contable(ByVal fk_id_asiento_contable As String)
        v_fk_id_asiento_contable = fk_id_asiento_contable
    End Sub
    ''' <summary>
    ''' Every insert and actualizarAsientoManual read this value. It must be the numeric id of a row
    ''' in operarios, or the lookups, which inner-join on it, will not find the entry.
    ''' </summary>
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub
    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub
    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        v_fk_id_comprobante_venta = fk_id_comprobante_venta
    End Sub
    Public Sub setfk_id_ajuste_cuenta_corriente_cliente(ByVal fk_id_ajuste_cuenta_corriente_cliente As String)
        v_fk_id_ajuste_cuenta_corriente_cliente = fk_id_ajuste_cuenta_corriente_cliente
    End Sub
    Public Sub setfk_id_ajuste_cuenta_corriente_proveedor(ByVal fk_id_ajuste_cuenta_corriente_proveedor As String)
        v_fk_id_ajuste_cuenta_corriente_proveedor = fk_id_ajuste_cuenta_corriente_proveedor
    End Sub
    Public Sub setfk_id_movimiento_cuenta_bancaria(ByVal fk_id_movimiento_cuenta_bancaria As String)
        v_fk_id_movimiento_cuenta_bancaria = fk_id_movimiento_cuenta_bancaria
    End Sub
    Public Sub setfk_id_movimiento_caja(ByVal fk_id_movimiento_caja As String)
        v_fk_id_movimiento_caja = fk_id_movimiento_caja
    End Sub
    Public Sub setfk_id_deposito_efectivo_a_cuenta_bancaria(ByVal fk_id_deposito_efectivo_a_cuenta_bancaria As String)
        v_fk_id_deposito_efectivo_a_cuenta_bancaria = fk_id_deposito_efectivo_a_cuenta_bancaria
    End Sub
    Public Sub setfk_id_transferencia_entre_cuenta_bancaria(ByVal fk_id_transferencia_entre_cuenta_bancaria As String)
        v_fk_id_transferencia_entre_cuenta_bancaria = fk_id_transferencia_entre_cuenta_bancaria
    End Sub
    Public Sub setfk_id_extraccion_efectivo_de_cuenta_bancaria(ByVal fk_id_extraccion_efectivo_de_cuenta_bancaria As String)
        v_fk_id_extraccion_efectivo_de_cuenta_bancaria = fk_id_extraccion_efectivo_de_cuenta_bancaria
    End Sub
    Public Sub setfk_id_plazo_fijo(ByVal fk_id_plazo_fijo As String)
        v_fk_id_plazo_fijo = fk_id_plazo_fijo
    End Sub
    ''' <summary>
    ''' Getters return the stored text with no conversion. After nuevoAsientoContable the flag
    ''' getters return "True" or "False"; after a lookup they return what the util helpers produced
    ''' from the database value.
    ''' </summary>
    Public Function getmodulo() As String
        Return v_modulo
    End Function
    Public Function getmanual() As String
        Return v_manual
    End Function
    Public Function getvisado() As String
        Return v_visado
    End Function
    Public Function getes_cierre_resultado() As String
        Return v_es_cierre_resultado
    End Function
    Public Function getes_cierre_patrimonial() As String
        Return v_es_cierre_patrimonial
    End Function
    ''' <summary>
    ''' Stays as nuevoAsientoContable left it until getAsientoContable or an existe method finds a
    ''' row. The inserts do not fill it.
    ''' </summary>
    Public Function getid_asiento_contable() As String
        Return v_id_asiento_contable
    End Function
    Public Function getfec_asiento_contable() As String
        Return v_fec_asiento_contable
    End Function
    Public Function getdes_asiento_contable() As String
        Return v_des_asiento_contable
    End Function
    Public Function getnro_grupo_asiento_contable() As String
        Return v_nro_grupo_asiento_contable
    End Function
    Public Function getnro_orden_manual_asiento_contable() As String
        Return v_nro_orden_manual_asiento_contable
    End Function
    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function
    ''' <summary>
    ''' Meaningful only after a lookup, because no setter or insert writes this field.
    ''' </summary>
    Public Function getdes_operario() As String
        Return v_des_operario
    End Function
    Public Function getfk_id_cheque_propio() As String
        Return v_fk_id_cheque_propio
    End Function
    Public Function getfk_id_comprobante_compra() As String
        Return v_fk_id_comprobante_compra
    End Function
    Public Function getfk_id_cheque() As String
        Return v_fk_id_cheque
    End Function
    Public Function getfk_id_asiento_contable() As String
        Return v_fk_id_asiento_contable
    End Function
    Public Function getfk_id_recibo() As String
        Return v_fk_id_recibo
    End Function
    Public Function getfk_id_comprobante_venta() As String
        Return v_fk_id_comprobante_venta
    End Function
    Public Function getfk_id_ajuste_cuenta_corriente_cliente() As String
        Return v_fk_id_ajuste_cuenta_corriente_cliente
    End Function
    Public Function getfk_id_ajuste_cuenta_corriente_proveedor() As String
        Return v_fk_id_ajuste_cuenta_corriente_proveedor
    End Function
    Public Function getfk_id_movimiento_cuenta_bancaria() As String
        Return v_fk_id_movimiento_cuenta_bancaria
    End Function
    Public Function getfk_id_deposito_efectivo_a_cuenta_bancaria() As String
        Return v_fk_id_deposito_efectivo_a_cuenta_bancaria
    End Function
    Public Function getfk_id_extraccion_efectivo_de_cuenta_bancaria() As String
        Return v_fk_id_extraccion_efectivo_de_cuenta_bancaria
    End Function
    Public Function getfk_id_plazo_fijo() As String
        Return v_fk_id_plazo_fijo
    End Function
    Public Function getfk_id_transferencia_entre_cuenta_bancaria() As String
        Return v_fk_id_transferencia_entre_cuenta_bancaria
    End Function
    Public Function getfk_id_movimiento_fondo() As String
        Return v_fk_id_movimiento_fondo
    End Function
    Public Function getfk_id_movimiento_caja() As String
        Return v_fk_id_movimiento_caja
    End Function
    Public Function getfk_id_pago() As String
        Return v_fk_id_pago
    End Function
    ''' <summary>
    ''' Return the totals left by the last call to getAsientoContable or getSumasDebeHaber.
    ''' </summary>
    Public Function getimporte_haber() As String
        Return v_importe_haber
    End Function
    Public Function getimporte_debe() As String
        Return v_importe_debe
    End Function
    ''' <summary>
    ''' Meaningful only after esAsientoBalanceado has returned False. When that method returns True,
    ''' this keeps the difference from an earlier call.
    ''' </summary>
    Public Function getdiferencia() As String
        Return v_diferencia
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function
    ''' <summary>
    ''' Loads one entry by id into the instance fields, including the operario name and the entry's
    ''' debit and credit totals, so the getters describe that row afterwards. The inner join with
    ''' operarios means an entry whose fk_id_operario has no matching operario returns no row.
    ''' </summary>
    Public Sub getAsientoContable(ByVal idAsientoContable As Long)
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.nro_orden_manual_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "ac.fk_id_recibo, "
        query &= "ac.fk_id_cheque, "
        query &= "ac.fk_id_pago, "
        query &= "ac.fk_id_movimiento_cuenta_bancaria, "
        query &= "ac.fk_id_deposito_efectivo_a_cuenta_bancaria, "
        query &= "ac.fk_id_extraccion_efectivo_de_cuenta_bancaria, "
        query &= "ac.fk_id_plazo_fijo, "
        query &= "ac.fk_id_comprobante_venta, "
        query &= "ac.fk_id_comprobante_compra, "
        query &= "ac.fk_id_cheque_propio, "
        query &= "ac.fk_id_movimiento_fondo, "
        query &= "ac.fk_id_asiento_contable, "
        query &= "ac.fk_id_ajuste_cuenta_corriente_cliente, "
        query &= "ac.fk_id_ajuste_cuenta_corriente_proveedor, "
        query &= "ac.fk_id_transferencia_entre_cuenta_bancaria, "
        query &= "ac.fk_id_movimiento_caja, "
        query &= "ac.es_cierre_patrimonial, "
        query &= "ac.es_cierre_resultado, "
        query &= "ac.es_ctacte, "
        query &= "ac.visado, "
        query &= "ac.manual, "
        query &= "ac.modulo, "
        query &= "o.des_operario, "
        ' Correlated subquery: for the selected entry it sums imp_asiento_contable_movimiento over
        ' the movements flagged es_debe. With debit movements of 100 and 50, Debe is 150. SUM over
        ' no rows yields NULL, so an entry without debit movements returns NULL for Debe before
        ' obtenerNumeroNoNulo reads it.
        query &= "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query &= "FROM asientos_contables_movimientos AS acm "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.es_debe = True) "
        ' The double quotes make PostgreSQL keep the alias case exactly; unquoted names would be
        ' folded to lower case and would no longer match the "Debe" and "Haber" names passed to
        ' getCampo.
        query &= "AS ""Debe"", "
        query &= "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query &= "FROM asientos_contables_movimientos AS acm "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.es_haber = True) "
        query &= "AS ""Haber"" "
        ' The comma join combined with the WHERE condition below acts as an inner join, not an
        ' outer join.
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.id_asiento_contable = " & idAsientoContable & " "
        ' The connection is closed before the fields are read. The fields are then copied from the
        ' row returned for the id.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
        v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        ' Foreign keys and the totals go through obtenerNumeroNoNulo, while text, date, flag and
        ' group columns go through obtenerValorNoNulo. The existe methods below follow the same
        ' split.
        v_fk_id_asiento_contable = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_asiento_contable"))
        v_fk_id_cheque_propio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
        v_fk_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_fk_id_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
        v_fk_id_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_ajuste_cuenta_corriente_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_ajuste_cuenta_corriente_cliente"))
        v_fk_id_ajuste_cuenta_corriente_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_ajuste_cuenta_corriente_proveedor"))
        v_fk_id_cheque = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_fk_id_movimiento_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_cuenta_bancaria"))
        v_fk_id_deposito_efectivo_a_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_deposito_efectivo_a_cuenta_bancaria"))
        v_fk_id_extraccion_efectivo_de_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_extraccion_efectivo_de_cuenta_bancaria"))
        v_fk_id_plazo_fijo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plazo_fijo"))
        v_fk_id_movimiento_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_caja"))
        v_fk_id_transferencia_entre_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_transferencia_entre_cuenta_bancaria"))
        v_es_cierre_patrimonial = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_cierre_patrimonial"))
        v_es_cierre_resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_cierre_resultado"))
        v_visado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("visado"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_manual = util.obtenerValorNoNulo(conPostgreSQL.getCampo("manual"))
        v_modulo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("modulo"))
        v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
        v_nro_orden_manual_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_orden_manual_asiento_contable"))
        v_importe_debe = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Debe"))
        v_importe_haber = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Haber"))
    End Sub
    ''' <summary>
    ''' Sums debit and credit movement amounts across the entries that pass the optional filters and
    ''' stores the two totals in v_importe_debe and v_importe_haber. Called with no arguments, it
    ''' totals every entry that has a matching operario. Because SUM skips NULLs, the gap between
    ''' the two totals equals the sum of the per-entry differences, and balanced entries add nothing
    ''' to it.
    ''' </summary>
    Public Sub getSumasDebeHaber(Optional ByVal fechaDesde As String = "",
                                 Optional ByVal fechaHasta As String = "",
                                 Optional ByVal FiltroDetalle As String = "",
                                 Optional ByVal FiltroSoloVisados As String = "")
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT "
        ' Each subquery is evaluated per entry in the outer FROM, and the outer SUM adds them up
        ' over every matching entry into one row.
        query &= "SUM((SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query &= "FROM asientos_contables_movimientos AS acm "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.es_debe = True)) "
        query &= "AS ""Debe"", "
        query &= "SUM((SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query &= "FROM asientos_contables_movimientos AS acm "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.es_haber = True)) "
        query &= "AS ""Haber"" "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        ' The detail filter becomes a case-insensitive ILIKE with % on both sides, so "caja"
        ' matches "MOVIMIENTO DE CAJA". A % or _ typed by the user also acts as a wildcard. Single
        ' quotes are doubled after the % signs are added.
        If FiltroDetalle <> "" Then
            FiltroDetalle = "%" & FiltroDetalle & "%"
            query &= "AND (ac.des_asiento_contable ILIKE '" & FiltroDetalle.Replace("'", "''") & "') "
        End If
        ' "Si" keeps only rows with visado true. Any other non-empty value, such as "No", keeps
        ' only rows with visado false, and an empty value adds no visado filter.
        If FiltroSoloVisados <> "" Then
            If FiltroSoloVisados = "Si" Then
                query &= "AND (ac.visado = True) "
            Else
                query &= "AND (ac.visado = False) "
            End If
        End If
        ' The range applies only when both dates are given; with one of them missing, no date
        ' filter is added. It runs from 00:00:00 on the first day to 23:59:59 on the last, so
        ' entries made during the final day are included.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (ac.fec_asiento_contable BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' An aggregate query with no GROUP BY returns exactly one row even when no entry matches,
        ' with NULL in both sums, and the util helper reads those NULLs.
        v_importe_debe = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Debe"))
        v_importe_haber = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Haber"))
    End Sub
    ''' <summary>
    ''' Computes debit minus credit for one entry. Debits of 1000 and credits of 950 give a
    ''' difference of 50, so the method stores that difference in v_diferencia and returns False. An
    ''' entry with no movements gives 0 - 0 and counts as balanced.
    ''' </summary>
    Public Function esAsientoBalanceado(ByVal idAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT "
        ' Coalesce is needed because a subquery's SUM is NULL when that side has no movements, and
        ' NULL minus a number would make the whole difference NULL.
        query &= "Coalesce( "
        query &= "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query &= "FROM asientos_contables_movimientos AS acm "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.es_debe = True) "
        query &= ",0) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query &= "FROM asientos_contables_movimientos AS acm "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.es_haber = True) "
        query &= ",0) "
        query &= "AS ""Diferencia"" "
        query &= "FROM asientos_contables AS ac "
        query &= "WHERE ac.id_asiento_contable = " & idAsientoContable & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The difference is compared with zero exactly, so any non-zero value, however small,
        ' marks the entry as unbalanced.
        If CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Diferencia"))) <> 0 Then
            ' v_diferencia gets the text form of the difference through obtenerValorNoNulo, while
            ' the test above parses the same value through obtenerNumeroNoNulo and CDbl.
            v_diferencia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Diferencia"))
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Looks up the entry linked to a transfer. On no match it returns False. Otherwise it copies
    ''' the id, description, operario name, date, operario id and group number into the fields and
    ''' returns True; the other fields keep their previous values.
    ''' </summary>
    Public Function existeAsientoContable_x_idTransferenciaEntreCuentaBancaria(ByVal idTransferenciaEntreCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        ' The query has no ORDER BY or LIMIT, so when several entries share the source id, it does
        ' not decide which matching row gets copied.
        query &= "AND ac.fk_id_transferencia_entre_cuenta_bancaria = " & idTransferenciaEntreCuentaBancaria & " "
        conPostgreSQL.consultas(query)
        ' estaVacio is checked before any field is read, so on a miss the instance keeps its
        ' earlier state.
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            ' Only these six fields are refreshed. A caller that needs flags, modulo or totals
            ' must follow up with getAsientoContable on the id stored here.
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Same lookup keyed on fk_id_movimiento_caja. The v_id_asiento_contable it fills is the id
    ''' that the update, visar and eliminarAsientoContable methods take.
    ''' </summary>
    Public Function existeAsientoContable_x_idMovimientoCaja(ByVal idMovimientoCaja As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_movimiento_caja = " & idMovimientoCaja & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_deposito_efectivo_a_cuenta_bancaria, the column that
    ''' guardarAsientoContable_de_DepositoEfectivo writes and that
    ''' eliminarAsientoContable_x_idDepositoEfectivo deletes by.
    ''' </summary>
    Public Function existeAsientoContable_x_idDepositoEfectivo(ByVal idDepositoEfectivo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_deposito_efectivo_a_cuenta_bancaria = " & idDepositoEfectivo & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_extraccion_efectivo_de_cuenta_bancaria; it copies the same six fields as the
    ''' deposit lookup.
    ''' </summary>
    Public Function existeAsientoContable_x_idExtraccionEfectivo(ByVal idExtraccionEfectivo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccionEfectivo & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_plazo_fijo. It does not copy that key back into v_fk_id_plazo_fijo, so the
    ''' field still holds whatever the caller set.
    ''' </summary>
    Public Function existeAsientoContable_x_idPlazoFijo(ByVal idPlazoFijo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_plazo_fijo = " & idPlazoFijo & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_movimiento_cuenta_bancaria. A False result leaves the fields of a previous
    ''' lookup untouched.
    ''' </summary>
    Public Function existeAsientoContable_x_idMovimientoCuentaBancaria(ByVal idMovimientoCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_movimiento_cuenta_bancaria = " & idMovimientoCuentaBancaria & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_movimiento_fondo. The entries it finds are the ones that
    ''' actualizarModulo_Fondos labels, unless they are manual.
    ''' </summary>
    Public Function existeAsientoContable_x_idMovimientoFondo(ByVal idMovimientoFondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_movimiento_fondo = " & idMovimientoFondo & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_ajuste_cuenta_corriente_cliente, the column written by
    ''' guardarAsientoContable_de_AjusteCtaCteCliente.
    ''' </summary>
    Public Function existeAsientoContable_x_idAjusteCtaCteCliente(ByVal idAjusteCtaCteCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_ajuste_cuenta_corriente_cliente = " & idAjusteCtaCteCliente & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Matches fk_id_cheque only, the column written by guardarAsientoContable_de_ChequeTercero.
    ''' Entries on a cheque propio are found with existeAsientoContable_x_idChequePropio.
    ''' </summary>
    Public Function existeAsientoContable_x_idCheque(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_cheque = " & idCheque & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Keyed on fk_id_ajuste_cuenta_corriente_proveedor; the parameter name is used as it stands.
    ''' </summary>
    Public Function existeAsientoContable_x_idAjusteCtaCteProveedor(ByVal idAjusteCtaCtePrroveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_ajuste_cuenta_corriente_proveedor = " & idAjusteCtaCtePrroveedor & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function

    ''' <summary>
    ''' idCC is compared with fk_id_comprobante_compra. A match means the purchase comprobante
    ''' already has an entry.
    ''' </summary>
    Public Function existeAsientoContable_x_idComprobanteCompra(ByVal idCC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_comprobante_compra = " & idCC & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' idCV is compared with fk_id_comprobante_venta, the column that actualizarModulo_Ventas also
    ''' tests.
    ''' </summary>
    Public Function existeAsientoContable_x_idComprobanteVenta(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_comprobante_venta = " & idCV & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Entries moved onto a cheque by actualizarAsientoContable_porChequeAnulado have fk_id_pago
    ''' cleared, so this lookup no longer finds them.
    ''' </summary>
    Public Function existeAsientoContable_x_idPago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_pago = " & idPago & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Also selects fk_id_recibo and copies it into v_fk_id_recibo, which the simpler lookups above
    ''' do not do for their own key.
    ''' </summary>
    Public Function existeAsientoContable_x_idRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "ac.fk_id_recibo, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_recibo = " & idRecibo & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_fk_id_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Besides the common fields, it copies fk_id_cheque_propio and fk_id_asiento_contable, so
    ''' getfk_id_asiento_contable then shows whether the matched entry points to a parent entry.
    ''' </summary>
    Public Function existeAsientoContable_x_idChequePropio(ByVal idChequePropio As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "ac.fk_id_cheque_propio, "
        query &= "ac.fk_id_asiento_contable, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_cheque_propio = " & idChequePropio & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_fk_id_asiento_contable = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_asiento_contable"))
            v_fk_id_cheque_propio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Finds an entry derived from the given parent entry, as inserted by
    ''' guardarAsientoContable_de_OtroAsientoContable. It copies the same extra keys as the cheque
    ''' propio lookup.
    ''' </summary>
    Public Function existeAsientoContable_x_fkidAsientoContable(ByVal fkidAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.des_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.fk_id_operario, "
        query &= "ac.fk_id_cheque_propio, "
        query &= "ac.fk_id_asiento_contable, "
        query &= "o.des_operario "
        query &= "FROM asientos_contables AS ac, "
        query &= "operarios AS o "
        query &= "WHERE ac.fk_id_operario = o.id_operario "
        query &= "AND ac.fk_id_asiento_contable = " & fkidAsientoContable & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
            v_fk_id_asiento_contable = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_asiento_contable"))
            v_fk_id_cheque_propio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Checks whether an entry flagged es_cierre_resultado falls within the date range. The range
    ''' is widened to whole days as in getSumasDebeHaber, but here both dates are required, and
    ''' CDate throws on text it cannot parse. Only the id of the match is copied.
    ''' </summary>
    Public Function existeAsientoContable_DeCierreResultado(ByVal fechaDesde As String, ByVal fechaHasta As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable "
        query &= "FROM asientos_contables AS ac "
        query &= "WHERE ac.es_cierre_resultado = True "
        ' The dates are normalised after the start of the query text is built; the range clause is
        ' appended only after both are formatted.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (ac.fec_asiento_contable BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Mirror of the results-closing check, for es_cierre_patrimonial. When several closing entries
    ''' fall in the range, the query does not decide which id is kept.
    ''' </summary>
    Public Function existeAsientoContable_DeCierrePatrimonial(ByVal fechaDesde As String, _
                                                              ByVal fechaHasta As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "SELECT ac.id_asiento_contable "
        query &= "FROM asientos_contables AS ac "
        query &= "WHERE ac.es_cierre_patrimonial = True "
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (ac.fec_asiento_contable BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable"))
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Deletes one entry by its id and returns what eliminacion reports. The statement deletes from
    ''' asientos_contables only.
    ''' </summary>
    Public Function eliminarAsientoContable(ByVal idAsientoContable As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (id_asiento_contable = " & idAsientoContable & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes every entry whose fk_id_deposito_efectivo_a_cuenta_bancaria matches, not just one,
    ''' because the WHERE clause tests the foreign key rather than the entry id.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idDepositoEfectivo(ByVal idDepositoEfectivo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_deposito_efectivo_a_cuenta_bancaria = " & idDepositoEfectivo & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes every entry linked to the given cash withdrawal through
    ''' fk_id_extraccion_efectivo_de_cuenta_bancaria.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idExtraccionEfectivo(ByVal idExtraccionEfectivo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_extraccion_efectivo_de_cuenta_bancaria = " & idExtraccionEfectivo & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_plazo_fijo. The in-memory v_fk_id_plazo_fijo is not
    ''' affected.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idPlazoFijo(ByVal idPlazoFijo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_plazo_fijo = " & idPlazoFijo & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_recibo. An id with no entry deletes nothing.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idRecibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_recibo = " & idRecibo & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_ajuste_cuenta_corriente_cliente.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idAjusteCtaCteCliente(ByVal idAjusteCtaCteCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_ajuste_cuenta_corriente_cliente = " & idAjusteCtaCteCliente & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes only entries on fk_id_cheque. Rows tied to a cheque propio are not matched here.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idCheque(ByVal idCheque As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_cheque = " & idCheque & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_movimiento_caja, the column written by
    ''' guardarAsientoContable_de_MovimientoCaja.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idMovimientoCaja(ByVal idMovimientoCaja As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_movimiento_caja = " & idMovimientoCaja & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_ajuste_cuenta_corriente_proveedor.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idAjusteCtaCteProveedor(ByVal idAjusteCtaCteProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_ajuste_cuenta_corriente_proveedor = " & idAjusteCtaCteProveedor & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries of one sale comprobante. Entries derived from them through
    ''' fk_id_asiento_contable stay until eliminarAsientoContable_x_fkidAsientoContable removes
    ''' them.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idComprobanteVenta(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE fk_id_comprobante_venta = " & idCV & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_comprobante_compra.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idComprobanteCompra(ByVal idCC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE fk_id_comprobante_compra = " & idCC & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries derived from the given parent entry but not the parent row itself.
    ''' Deleting a parent together with its children takes this call plus eliminarAsientoContable.
    ''' </summary>
    Public Function eliminarAsientoContable_x_fkidAsientoContable(ByVal fkidAC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE fk_id_asiento_contable = " & fkidAC & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Entries already moved onto a cheque by actualizarAsientoContable_porChequeAnulado no longer
    ''' carry fk_id_pago, so this delete does not reach them.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idPago(ByVal idPago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_pago = " & idPago & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_movimiento_fondo.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idMovimientoFondo(ByVal idMovimientoFondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_movimiento_fondo = " & idMovimientoFondo & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_movimiento_cuenta_bancaria.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idMovimientoCuentaBancaria(ByVal idMovimientoCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE (fk_id_movimiento_cuenta_bancaria = " & idMovimientoCuentaBancaria & ")"
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Removes the entries keyed on fk_id_transferencia_entre_cuenta_bancaria.
    ''' </summary>
    Public Function eliminarAsientoContable_x_idTransferenciaEntreCuentaBancaria(ByVal idTransferenciaEntreCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM asientos_contables "
        query &= "WHERE fk_id_transferencia_entre_cuenta_bancaria = " & idTransferenciaEntreCuentaBancaria & " "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' Labels as VENTAS the non-manual entries of one month and year that carry a sale comprobante
    ''' or a parent entry. Like the other updates in this class, it runs through insercion.
    ''' </summary>
    Public Function actualizarModulo_Ventas(ByVal mes As Integer, ByVal anio As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET modulo = 'VENTAS' "
        ' The OR is wrapped in parentheses so the month, year and manual conditions apply to both
        ' branches. Without them, AND would bind tighter, and entries with a sale comprobante from
        ' any month, manual or not, would be relabelled.
        query &= "WHERE (NOT fk_id_comprobante_venta IS NULL "
        query &= "OR NOT fk_id_asiento_contable IS NULL) "
        ' date_part returns the month as 1 to 12 and the full year from the timestamp, so mes = 3
        ' selects the third month of the year passed as anio.
        query &= "AND date_part('month', fec_asiento_contable) = " & mes & " "
        query &= "AND date_part('year', fec_asiento_contable) = " & anio & " "
        ' manual = false keeps hand-made entries out of the relabelling; their modulo comes from
        ' guardarAsientoContable_Manual or actualizarAsientoManual.
        query &= "AND manual = false "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' An entry that carries both a purchase comprobante and a parent entry matches both this
    ''' method and actualizarModulo_Ventas, so the label it ends with depends on which of the two
    ''' runs last.
    ''' </summary>
    Public Function actualizarModulo_Compras(ByVal mes As Integer, ByVal anio As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET modulo = 'COMPRAS' "
        query &= "WHERE NOT fk_id_comprobante_compra IS NULL "
        query &= "AND date_part('month', fec_asiento_contable) = " & mes & " "
        query &= "AND date_part('year', fec_asiento_contable) = " & anio & " "
        query &= "AND manual = false "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' FONDOS goes to the non-manual entries of the month that carry none of the three keys tested
    ''' by the other two methods, so it does not overlap with them. Rows from the caja, bank,
    ''' recibo, pago, cheque and adjustment inserts, and from guardarAsientoContable, fall here.
    ''' </summary>
    Public Function actualizarModulo_Fondos(ByVal mes As Integer, ByVal anio As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "UPDATE asientos_contables "
        query &= "SET modulo = 'FONDOS' "
        query &= "WHERE fk_id_comprobante_compra IS NULL "
        query &= "AND fk_id_comprobante_venta IS NULL "
        query &= "AND fk_id_asiento_contable IS NULL "
        query &= "AND date_part('month', fec_asiento_contable) = " & mes & " "
        query &= "AND date_part('year', fec_asiento_contable) = " & anio & " "
        query &= "AND manual = false "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function
    ''' <summary>
    ''' A plain insert with no source link, no manual order number and no modulo. It needs the same
    ''' date, description, group number, flags and operario as the other inserts, and while manual
    ''' stays false, actualizarModulo_Fondos later labels the row FONDOS.
    ''' </summary>
    Public Function guardarAsientoContable() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
        query = "INSERT INTO asientos_contables "
        query &= "(fec_asiento_contable, "
        query &= "des_asiento_contable, "
        query &= "nro_grupo_asiento_contable, "
        query &= "es_cierre_patrimonial, "
        query &= "es_cierre_resultado, "
        query &= "es_ctacte, "
        query &= "manual, "
        query &= "visado, "
        query &= "fk_id_operario) "
        query &= "VALUES ('" & v_fec_asiento_contable & "', "
        query &= "'" & v_des_asiento_contable.ToUpper.Replace("'", "''") & "', "
        query &= CInt(v_nro_grupo_asiento_contable) & ", "
        query &= CBool(v_es_cierre_patrimonial) & ", "
        query &= CBool(v_es_cierre_resultado) & ", "
        query &= CBool(v_es_ctacte) & ", "
        query &= CBool(v_manual) & ", "
        query &= CBool(v_visado) & ", "
        query &= CLng(v_fk_id_operario) & ") "
        Dim ejecuto As Boolean
        ejecuto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return ejecuto
    End Function


End Class
