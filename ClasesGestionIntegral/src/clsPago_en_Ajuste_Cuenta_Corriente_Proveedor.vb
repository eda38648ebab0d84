' Holds one link row between a supplier payment and a supplier current-account adjustment: the
' part of the payment applied to that adjustment, plus a flag marking it as a previous payment
' balance. The values are kept as text in private fields. Callers reset them with
' nuevoPago_en_Ajuste_Cuenta_Corriente_Proveedor, fill them with the set methods and call
' guardarPago_en_Ajuste_Cuenta_Corriente_Proveedor, which converts them and runs an INSERT.
' getPago_en_Ajuste_Cuenta_Corriente_Proveedor loads one row by id into the same fields for the
' typed getters to convert. The delete and existence methods work straight on the table by
' payment, adjustment or supplier id, and each database method assigns a new clsConectarPostgreSQL
' to conPostgreSQL, opens it, runs one statement and closes it.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL

Public Class clsPago_en_Ajuste_Cuenta_Corriente_Proveedor
    Private util As ClasesGestionIntegral.clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All five values are stored as text and are converted only when a query is built or a typed
    ''' getter is called, so a bad value fails there rather than in its setter.
    ''' </summary>
    Private v_id_pago_en_ajuste_cuenta_corriente_proveedor As String
    Private v_fk_id_pago As String
    Private v_fk_id_ajuste_cuenta_corriente_proveedor As String
    Private v_imp_pago_en_ajuste_cuenta_corriente_proveedor As String
    Private v_es_saldo_pago_anterior As String

    Public Sub New()
        util = New ClasesGestionIntegral.clsUtilidades
    End Sub

    ''' <summary>
    ''' The flag starts as "False" because CBool throws on an empty string, both in the INSERT and
    ''' in getes_saldo_pago_anterior. The ids and the amount are left empty, so their setters must
    ''' be called before saving, or CLng and CDbl will throw.
    ''' </summary>
    Public Sub nuevoPago_en_Ajuste_Cuenta_Corriente_Proveedor()
        v_es_saldo_pago_anterior = "False"
        v_id_pago_en_ajuste_cuenta_corriente_proveedor = ""
        v_fk_id_ajuste_cuenta_corriente_proveedor = ""
        v_fk_id_pago = ""
        v_imp_pago_en_ajuste_cuenta_corriente_proveedor = ""
    End Sub

    Public Function guardarPago_en_Ajuste_Cuenta_Corriente_Proveedor() As Boolean
        ' The connection is opened before the Try, so if opening throws, Finally is not reached.
        ' Once it is open, Finally closes it even when a conversion below throws.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")
        Try

        query = "INSERT INTO pagos_en_ajustes_cuenta_corriente_proveedores "
        query = query & "(fk_id_pago, "
        query = query & "imp_pago_en_ajuste_cuenta_corriente_proveedor, "
        query = query & "es_saldo_pago_anterior, "
        query = query & "fk_id_ajuste_cuenta_corriente_proveedor) "

        ' The id column is left out of the column list, so the database assigns it, and the new id
        ' is not read back into v_id_pago_en_ajuste_cuenta_corriente_proveedor.
        query = query & "VALUES (" & CLng(v_fk_id_pago) & ", "
        ' CDbl parses with the current culture, while ToString(InvariantCulture) always writes a
        ' dot as the decimal separator. Under a comma-decimal culture, "1234,5" therefore reaches
        ' the SQL as 1234.5; a comma there would split the value into two list items.
        query = query & CDbl(v_imp_pago_en_ajuste_cuenta_corriente_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' A Boolean concatenated into a string gives True or False, which PostgreSQL reads as a
        ' boolean literal.
        query = query & CBool(v_es_saldo_pago_anterior) & ", "
        query = query & CLng(v_fk_id_ajuste_cuenta_corriente_proveedor) & ") "

        guardarPago_en_Ajuste_Cuenta_Corriente_Proveedor = conPostgreSQL.insercion(query)

        Finally
            Call conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_ajuste_cuenta_corriente_proveedor(ByVal fk_id_ajuste_cuenta_corriente_proveedor As String)
        v_fk_id_ajuste_cuenta_corriente_proveedor = fk_id_ajuste_cuenta_corriente_proveedor
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setimp_pago_en_ajuste_cuenta_corriente_proveedor(ByVal imp_pago_en_ajuste_cuenta_corriente_proveedor As String)
        v_imp_pago_en_ajuste_cuenta_corriente_proveedor = imp_pago_en_ajuste_cuenta_corriente_proveedor
    End Sub

    Public Sub setes_saldo_pago_anterior(ByVal es_saldo_pago_anterior As String)
        v_es_saldo_pago_anterior = es_saldo_pago_anterior
    End Sub

    Public Function getimp_pago_en_ajuste_cuenta_corriente_proveedor() As String
        getimp_pago_en_ajuste_cuenta_corriente_proveedor = v_imp_pago_en_ajuste_cuenta_corriente_proveedor
    End Function

    ''' <summary>
    ''' The Long id is concatenated as plain digits. Each column then goes through
    ''' util.obtenerNumeroNoNulo (the id and the amount) or util.obtenerValorNoNulo (the foreign
    ''' keys and the flag), and CStr stores the result in the fields.
    ''' </summary>
    Public Sub getPago_en_Ajuste_Cuenta_Corriente_Proveedor(ByVal id_pago_en_ajuste_cuenta_corriente_proveedor As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT paccp.id_pago_en_ajuste_cuenta_corriente_proveedor, "
        query = query & "paccp.fk_id_pago, "
        query = query & "paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor, "
        query = query & "paccp.es_saldo_pago_anterior, "
        query = query & "paccp.fk_id_ajuste_cuenta_corriente_proveedor "
        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query & "WHERE paccp.id_pago_en_ajuste_cuenta_corriente_proveedor = " & id_pago_en_ajuste_cuenta_corriente_proveedor & " "

        Call conPostgreSQL.consultas(query)

        Call conPostgreSQL.closeConection()

        v_id_pago_en_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pago_en_ajuste_cuenta_corriente_proveedor")))
        v_fk_id_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_ajuste_cuenta_corriente_proveedor")))
        v_fk_id_pago = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago")))
        v_imp_pago_en_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_pago_en_ajuste_cuenta_corriente_proveedor")))
        v_es_saldo_pago_anterior = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_saldo_pago_anterior")))
    End Sub

    ''' <summary>
    ''' CLng of a Boolean gives -1 for True and 0 for False, so a row whose flag is true returns -1,
    ''' not 1.
    ''' </summary>
    Public Function getes_saldo_pago_anterior() As Long
        getes_saldo_pago_anterior = CLng(CBool(v_es_saldo_pago_anterior))
    End Function

    ''' <summary>
    ''' The id getters run CLng on the stored text, so they throw while the field is still empty,
    ''' for example right after nuevoPago_en_Ajuste_Cuenta_Corriente_Proveedor.
    ''' </summary>
    Public Function getfk_id_ajuste_cuenta_corriente_proveedor() As Long
        getfk_id_ajuste_cuenta_corriente_proveedor = CLng(v_fk_id_ajuste_cuenta_corriente_proveedor)
    End Function

    Public Function getid_pago_en_ajuste_cuenta_corriente_proveedor() As Long
        getid_pago_en_ajuste_cuenta_corriente_proveedor = CLng(v_id_pago_en_ajuste_cuenta_corriente_proveedor)
    End Function

    Public Function getfk_id_pago() As Long
        getfk_id_pago = CLng(v_fk_id_pago)
    End Function

    ''' <summary>
    ''' Removes every link row for this payment, across all the adjustments it was applied to, and
    ''' returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarPago_en_Ajuste_Cuenta_Corriente_proveedor_x_idPago(ByVal idpago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores "
        query = query & "WHERE (fk_id_pago = " & idpago & ") "

        eliminarPago_en_Ajuste_Cuenta_Corriente_proveedor_x_idPago = conPostgreSQL.eliminacion(query)

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Removes every link row for this adjustment, whichever payments were applied to it.
    ''' </summary>
    Public Function eliminarPago_en_Ajuste_Cuenta_Corriente_Proveedor_x_idACCP(ByVal idACCP As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores "
        query = query & "WHERE (fk_id_ajuste_cuenta_corriente_proveedor = " & idACCP & ") "

        eliminarPago_en_Ajuste_Cuenta_Corriente_Proveedor_x_idACCP = conPostgreSQL.eliminacion(query)

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Finds the supplier's payments through the fk_id_proveedor column of pagos and removes all
    ''' their link rows. The payments and adjustments themselves are untouched, since only this
    ''' table is deleted from.
    ''' </summary>
    Public Function eliminarPago_en_Ajuste_Cuenta_Corriente_Proveedor_x_idProveedor(ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores "
        query = query & "WHERE fk_id_pago IN "
        query = query & "(SELECT p.id_pago FROM pagos AS p "
        query = query & "WHERE p.fk_id_proveedor = " & idProveedor & ") "

        eliminarPago_en_Ajuste_Cuenta_Corriente_Proveedor_x_idProveedor = conPostgreSQL.eliminacion(query)

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when at least one link row has this payment, and False when the query returns
    ''' no rows.
    ''' </summary>
    Public Function existeImputaciones_en_pago(ByVal idpago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores "
        query = query & "WHERE (fk_id_pago = " & idpago & ") "

        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeImputaciones_en_pago = False
        Else
            existeImputaciones_en_pago = True
        End If

        Call conPostgreSQL.closeConection()
    End Function

    Public Function existeImputaciones_en_Ajuste(ByVal idAjuste As Long) As Boolean
        'devuelve true o false si el Ajuste  de CCCP se encuentra presente en la tabla pagos_en_ajustes_cuenta_corriente_proveedores
        'para determinar que se pueda o no eliminar un pago.
        'v_fk_id_pago = Al encontrar el idAjuste se guarda el pago al que corresponde.

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM pagos_en_ajustes_cuenta_corriente_proveedores "
        query = query & "WHERE (fk_id_ajuste_cuenta_corriente_proveedor = " & idAjuste & ") "

        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeImputaciones_en_Ajuste = False
        Else
            ' getCampo yields one value, so when several link rows match only one fk_id_pago is
            ' kept.
            v_fk_id_pago = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago")))
            existeImputaciones_en_Ajuste = True
        End If

        Call conPostgreSQL.closeConection()
    End Function
End Class
