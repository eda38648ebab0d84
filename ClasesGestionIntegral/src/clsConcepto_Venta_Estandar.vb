' Holds one standard sales concept, made of a description and an IVA-included flag, and writes it
' to conceptos_ventas_estandares. The setters and nuevoConceptoVentaEstandar fill string fields,
' which guardar and actualizar turn into an INSERT or an UPDATE. getConceptoVentaEstandar fills
' those fields back from a stored row. Callers can run the two duplicate-name checks before
' saving; both set MensajedeError on a hit, and limpiarMensajedeError clears it. Each database
' method opens its own connection in conPostgreSQL and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsConcepto_Venta_Estandar

    Private util As clsUtilidades
    Private MensajedeError, query As String
    Private v_id_concepto_venta_estandar As String
    Private v_des_concepto_venta_estandar As String
    ''' <summary>
    ''' Held as text ("False" after nuevoConceptoVentaEstandar) and converted with CBool only when
    ''' the SQL is built.
    ''' </summary>
    Private v_iva_inluido As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Resets the description and the flag but not v_id_concepto_venta_estandar, so the id from an
    ''' earlier load remains.
    ''' </summary>
    Public Sub nuevoConceptoVentaEstandar()
        v_des_concepto_venta_estandar = ""
        v_iva_inluido = False
    End Sub

    Public Sub guardarConceptoVentaEstandar()

        query = "INSERT INTO conceptos_ventas_estandares "
        query &= "(des_concepto_venta_estandar, "
        query &= "iva_inluido)"
        ' Doubling single quotes keeps the description inside the string literal: a'b is sent as
        ' 'a''b'.
        query &= "VALUES ('" & Replace(v_des_concepto_venta_estandar, "'", "''") & "', "
        ' CBool renders True or False, which PostgreSQL reads as a boolean. Text that CBool cannot
        ' parse, such as "", throws InvalidCastException.
        query &= CBool(v_iva_inluido) & ") "

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Sub

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_concepto_venta_estandar(ByVal des_concepto_venta_estandar As String)
        v_des_concepto_venta_estandar = des_concepto_venta_estandar
    End Sub

    ''' <summary>
    ''' Stores the text without checking it; whether it is a valid flag is only tested by CBool at
    ''' save or update time.
    ''' </summary>
    Public Sub setiva_inluido(ByVal iva_inluido As String)
        v_iva_inluido = iva_inluido
    End Sub

    ''' <summary>
    ''' Overwrites the row with this id using the current fields. Name uniqueness is checked only by
    ''' esConceptoVentaEstandarRepetidoActualizar, not here.
    ''' </summary>
    Public Sub actualizarConceptoVentaEstandar(idConceptoVentaEstandar As Long)

        query = "UPDATE conceptos_ventas_estandares "
        query &= "SET des_concepto_venta_estandar = '" & Replace(v_des_concepto_venta_estandar, "'", "''") & "', "
        query &= "iva_inluido = " & CBool(v_iva_inluido) & " "
        query &= "WHERE (id_concepto_venta_estandar = " & idConceptoVentaEstandar & ")"

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    Public Function getid_concepto_venta_estandar() As String
        getid_concepto_venta_estandar = v_id_concepto_venta_estandar
    End Function

    Public Function getdes_concepto_venta_estandar() As String
        getdes_concepto_venta_estandar = v_des_concepto_venta_estandar
    End Function

    Public Function getiva_inluido() As String
        getiva_inluido = v_iva_inluido
    End Function

    Public Sub getConceptoVentaEstandar(idConceptoVentaEstandar As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_concepto_venta_estandar, "
        query &= "des_concepto_venta_estandar, "
        query &= "iva_inluido "
        query &= "FROM conceptos_ventas_estandares "
        query &= "WHERE id_concepto_venta_estandar = " & idConceptoVentaEstandar & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_concepto_venta_estandar = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_concepto_venta_estandar"))
        v_des_concepto_venta_estandar = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_venta_estandar"))
        v_iva_inluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("iva_inluido"))

    End Sub

    ''' <summary>
    ''' Requires an exact match on the whole description. The message is set only when a row is
    ''' found.
    ''' </summary>
    Public Function esConceptoVentaEstandarRepetido(ByVal des_concepto_venta_estandar As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM conceptos_ventas_estandares "
        query &= "WHERE (des_concepto_venta_estandar = '" & Replace(des_concepto_venta_estandar, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            esConceptoVentaEstandarRepetido = False

        Else

            MensajedeError = "Ya hay un Concepto con ese nombre !!"
            esConceptoVentaEstandarRepetido = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Leaves out the concept's own row, so saving it under its unchanged name is not reported as a
    ''' duplicate.
    ''' </summary>
    Public Function esConceptoVentaEstandarRepetidoActualizar(ByVal des_concepto_venta_estandar As String, ByVal id_concepto_venta_estandar As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM conceptos_ventas_estandares "
        query &= "WHERE (des_concepto_venta_estandar = '" & Replace(des_concepto_venta_estandar, "'", "''") & "')"
        query &= "AND (id_concepto_venta_estandar <> " & id_concepto_venta_estandar & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            esConceptoVentaEstandarRepetidoActualizar = False

        Else

            MensajedeError = "Ya hay un Concepto con ese nombre !!"
            esConceptoVentaEstandarRepetidoActualizar = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes the row by id, and the result of eliminacion is ignored.
    ''' </summary>
    Public Sub eliminarConceptoVentaEstandar(ByVal idConceptoVentaEstandar As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM conceptos_ventas_estandares "
        query &= "WHERE (id_concepto_venta_estandar = " & idConceptoVentaEstandar & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

End Class
