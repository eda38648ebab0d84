' Stores one row of cuentas_imputacion_pagos_x_pagos, an amount linking a payment to a
' purchase-item imputation account, in string fields and moves it to and from PostgreSQL. A new
' row is built with nuevaCuentaImputacionPago_x_Pago, the three setters and
' guardarCuentaImputacionPago_x_Pago; an existing one is loaded by id and read through the
' getters. Each database method puts a new connection object in conPostgreSQL, a variable declared
' outside this class, then opens it, runs one built SQL string and closes it. Deletion and the
' existence check act on all rows of a payment, not on one row id.
Imports System.Data.OleDb

Public Class clsCuenta_Imputacion_Pago_x_Pago
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' All four values, the amount and the ids included, are held as strings; the insert converts
    ''' them with CDbl and CLng, and the Long getters convert them on return.
    ''' </summary>
    Private v_id_cuenta_imputacion_pago_x_pago, v_imp_cuenta_imputacion_pago_x_pago, v_fk_id_cuenta_imputacion_item_compra, v_fk_id_pago As String

    ''' <summary>
    ''' Leaves every field empty, and CDbl or CLng of an empty string raises an
    ''' InvalidCastException, so all three setters must be called before
    ''' guardarCuentaImputacionPago_x_Pago.
    ''' </summary>
    Public Sub nuevaCuentaImputacionPago_x_Pago()
        v_id_cuenta_imputacion_pago_x_pago = ""
        v_fk_id_cuenta_imputacion_item_compra = ""
        v_fk_id_pago = ""
        v_imp_cuenta_imputacion_pago_x_pago = ""
    End Sub

    ''' <summary>
    ''' Returns what insercion reports for the INSERT; no id is sent, so the database supplies it.
    ''' </summary>
    Public Function guardarCuentaImputacionPago_x_Pago() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO cuentas_imputacion_pagos_x_pagos "
        query = query & "(imp_cuenta_imputacion_pago_x_pago, "
        query = query & "fk_id_cuenta_imputacion_item_compra, "
        query = query & "fk_id_pago) "
        ' CDbl parses the text with the current culture and ToString with InvariantCulture writes
        ' a dot, so "12,5" under a comma-decimal culture reaches the SQL as 12.5.
        query = query & "VALUES (" & CDbl(v_imp_cuenta_imputacion_pago_x_pago).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_cuenta_imputacion_item_compra) & ", "
        query = query & CLng(v_fk_id_pago) & ") "

        conPostgreSQL.openConection("")
        guardarCuentaImputacionPago_x_Pago = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_cuenta_imputacion_item_compra(fk_id_cuenta_imputacion_item_compra As String)
        v_fk_id_cuenta_imputacion_item_compra = fk_id_cuenta_imputacion_item_compra
    End Sub
    Public Sub setfk_id_pago(fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub
    Public Sub setimp_cuenta_imputacion_pago_x_pago(imp_cuenta_imputacion_pago_x_pago As String)
        v_imp_cuenta_imputacion_pago_x_pago = imp_cuenta_imputacion_pago_x_pago
    End Sub

    ''' <summary>
    ''' Finds the row by its own id through inner joins to pagos and
    ''' cuentas_imputacion_items_compras, so a row whose payment or account row is missing is not
    ''' found; only the four own columns are kept.
    ''' </summary>
    Public Sub getCuentaImputacionPago_x_Pago(idCuentaImputacionPago_x_Pago As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "cipp.id_cuenta_imputacion_pago_x_pago, "
        query = query & "cipp.imp_cuenta_imputacion_pago_x_pago, "
        query = query & "cipp.fk_id_cuenta_imputacion_item_compra, "
        query = query & "cipp.fk_id_pago, "
        query = query & "p.fec_pago, "
        query = query & "p.nro_pago, "
        query = query & "ciic.des_cuenta_imputacion_item_compra "
        query = query & "FROM cuentas_imputacion_pagos_x_pagos AS cipp, "
        query = query & "pagos AS p, "
        query = query & "cuentas_imputacion_items_compras AS ciic "
        query = query & "WHERE cipp.fk_id_pago = p.id_pago "
        query = query & "AND cipp.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query = query & "AND cipp.id_cuenta_imputacion_pago_x_pago = " & idCuentaImputacionPago_x_Pago & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The id and amount pass through obtenerNumeroNoNulo and the foreign keys through
        ' obtenerValorNoNulo, all being read from conPostgreSQL after closeConection.
        v_id_cuenta_imputacion_pago_x_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cuenta_imputacion_pago_x_pago"))
        v_fk_id_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_imputacion_item_compra"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_imp_cuenta_imputacion_pago_x_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_cuenta_imputacion_pago_x_pago"))
    End Sub
    'Se utiliza después de cargar un CuentaImputacionPago_x_Pago
    Public Function getid_cuenta_imputacion_pago_x_pago() As Long
        ' The stored string is converted to Long here, so it must hold a number, as after
        ' getCuentaImputacionPago_x_Pago.
        Return v_id_cuenta_imputacion_pago_x_pago
    End Function
    Public Function getfk_id_cuenta_imputacion_item_compra() As String
        Return v_fk_id_cuenta_imputacion_item_compra
    End Function
    Public Function getfk_id_pago() As Long
        Return v_fk_id_pago
    End Function
    Public Function getimp_cuenta_imputacion_pago_x_pago() As String
        Return v_imp_cuenta_imputacion_pago_x_pago
    End Function

    ''' <summary>
    ''' Deletes every imputation row of the given payment, not a single row by its own id.
    ''' </summary>
    Public Function eliminarCuentaImputacionPago_x_Pago(idPago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM cuentas_imputacion_pagos_x_pagos "
        query = query & "WHERE (fk_id_pago = " & idPago & ") "

        eliminarCuentaImputacionPago_x_Pago = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one imputation row references the payment, as decided by estaVacio on the
    ''' query result.
    ''' </summary>
    Public Function existeCuentaImputacionPago_x_Pago(idPago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM cuentas_imputacion_pagos_x_pagos "
        query = query & "WHERE (fk_id_pago = " & idPago & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCuentaImputacionPago_x_Pago = False
        Else
            existeCuentaImputacionPago_x_Pago = True
        End If

        conPostgreSQL.closeConection()
    End Function
End Class
