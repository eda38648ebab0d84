' Keeps one link between a receipt and a sales-item imputation account, with its amount, and holds
' every value as a string until SQL is built. Callers reset the fields with
' nuevaCuentaImputacionRecibo_x_Recibo, fill them through the setters and then insert. Callers can
' also load a row by its own id and read it back through the getters. Each database method puts a
' new clsConectarPostgreSQL in the shared conPostgreSQL variable, opens it, runs one statement and
' closes it. Deletion and the existence check work on all links of a receipt, not on a single
' link.
Imports ClasesConexionGestionIntegral

Public Class clsCuenta_Imputacion_Recibo_x_Recibo
    'Propiedades Privadas
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' The four values are kept as strings and converted with CLng or CDbl only in the insert and
    ''' the id getters, so an empty or non-numeric value throws InvalidCastException at that point.
    ''' </summary>
    Private v_id_cuenta_imputacion_recibo_x_recibo As String
    Private v_imp_cuenta_imputacion_recibo_x_recibo As String
    Private v_fk_id_cuenta_imputacion_item_venta As String
    Private v_fk_id_recibo As String
    'Propiedades Publicas
    'Metodos Privados

    'Metodos Publicos
    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Blanks every field, so the insert cannot run until the amount and both keys are set again,
    ''' because CDbl and CLng reject an empty string.
    ''' </summary>
    Public Sub nuevaCuentaImputacionRecibo_x_Recibo()
        v_id_cuenta_imputacion_recibo_x_recibo = ""
        v_fk_id_cuenta_imputacion_item_venta = ""
        v_fk_id_recibo = ""
        v_imp_cuenta_imputacion_recibo_x_recibo = ""
    End Sub

    Public Function guardarCuentaImputacionRecibo_x_Recibo() As Boolean
        'Consulta de inserción a la base
        query = "INSERT INTO cuentas_imputacion_recibos_x_recibos "
        query &= "(imp_cuenta_imputacion_recibo_x_recibo, "
        query &= "fk_id_cuenta_imputacion_item_venta, "
        query &= "fk_id_recibo) "
        ' InvariantCulture writes the decimal separator as a period whatever the machine culture
        ' is; an amount set as "1500,5" on a comma-decimal machine reaches the SQL as 1500.5.
        query &= "VALUES (" & CDbl(v_imp_cuenta_imputacion_recibo_x_recibo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Both keys are converted while the text is built, before the connection is opened, so a
        ' bad value throws before any database work starts.
        query &= CStr(CLng(v_fk_id_cuenta_imputacion_item_venta)) & ", "
        query &= CStr(CLng(v_fk_id_recibo)) & ") "

        'Establece la conexión con la base
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The result of insercion is kept in a local so the connection can be closed before it is
        ' returned.
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_cuenta_imputacion_item_venta(ByVal fk_id_cuenta_imputacion_item_venta As String)
        v_fk_id_cuenta_imputacion_item_venta = fk_id_cuenta_imputacion_item_venta
    End Sub

    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    Public Sub setimp_cuenta_imputacion_recibo_x_recibo(ByVal imp_cuenta_imputacion_recibo_x_recibo As String)
        v_imp_cuenta_imputacion_recibo_x_recibo = imp_cuenta_imputacion_recibo_x_recibo
    End Sub

    ''' <summary>
    ''' Loads one link by its own primary key and overwrites whatever the fields held before.
    ''' </summary>
    Public Sub getCuentaImputacionRecibo_x_Recibo(ByVal idCuentaImputacionRecibo_x_Recibo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cirr.id_cuenta_imputacion_recibo_x_recibo, "
        query &= "cirr.imp_cuenta_imputacion_recibo_x_recibo, "
        query &= "cirr.fk_id_cuenta_imputacion_item_venta, "
        query &= "cirr.fk_id_recibo, "
        query &= "r.fec_recibo, "
        query &= "r.nro_recibo, "
        query &= "ciiv.des_cuenta_imputacion_item_venta "
        ' These are inner joins, so a link whose receipt or account row does not exist returns no
        ' row.
        query &= "FROM cuentas_imputacion_recibos_x_recibos AS cirr, "
        query &= "recibos AS r, "
        query &= "cuentas_imputacion_items_ventas AS ciiv "
        query &= "WHERE cirr.fk_id_recibo = r.id_recibo "
        query &= "AND cirr.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        query &= "AND cirr.id_cuenta_imputacion_recibo_x_recibo = " & CStr(idCuentaImputacionRecibo_x_Recibo) & " "

        conPostgreSQL.consultas(query)

        ' The connection is closed before the fields are read, so getCampo reads the result that
        ' conPostgreSQL kept from consultas.
        conPostgreSQL.closeConection()

        ' The id and the amount pass through obtenerNumeroNoNulo and the two keys through
        ' obtenerValorNoNulo before they are stored.
        v_id_cuenta_imputacion_recibo_x_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cuenta_imputacion_recibo_x_recibo"))
        v_fk_id_cuenta_imputacion_item_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_imputacion_item_venta"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_imp_cuenta_imputacion_recibo_x_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_cuenta_imputacion_recibo_x_recibo"))

    End Sub

    ''' <summary>
    ''' This applies CLng to the stored string, so it throws if no row was loaded and no id was set.
    ''' </summary>
    Public Function getid_cuenta_imputacion_recibo_x_recibo() As Long
        Return CLng(v_id_cuenta_imputacion_recibo_x_recibo)
    End Function

    Public Function getfk_id_cuenta_imputacion_item_venta() As String
        Return v_fk_id_cuenta_imputacion_item_venta
    End Function

    Public Function getfk_id_recibo() As Long
        Return CLng(v_fk_id_recibo)
    End Function

    Public Function getimp_cuenta_imputacion_recibo_x_recibo() As String
        Return v_imp_cuenta_imputacion_recibo_x_recibo
    End Function

    ''' <summary>
    ''' The argument is a receipt id, so every link of that receipt is removed, not one link by its
    ''' own id.
    ''' </summary>
    Public Function eliminarCuentaImputacionRecibo_x_Recibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM cuentas_imputacion_recibos_x_recibos "
        query &= "WHERE (fk_id_recibo = " & CStr(idRecibo) & ") "

        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Returns True when the receipt has at least one link; the result is assigned through the
    ''' function name so the connection can still be closed after the If.
    ''' </summary>
    Public Function existeCuentaImputacionRecibo_x_Recibo(ByVal idRecibo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM cuentas_imputacion_recibos_x_recibos "
        query &= "WHERE (fk_id_recibo = " & CStr(idRecibo) & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCuentaImputacionRecibo_x_Recibo = False
        Else
            existeCuentaImputacionRecibo_x_Recibo = True
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
