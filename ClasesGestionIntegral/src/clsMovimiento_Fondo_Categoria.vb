' Keeps one movement-of-funds category, made of its description, its estado de resultado group and
' that group's order, in string fields and writes it to movimientos_fondos_categorias. The usual
' order is: call nuevo, fill the setters, and run esMovimientoFondoCategoriaRepetida, or the
' Actualizar variant when editing. On True, read getMensajedeError; otherwise call guardar or
' actualizar. getMovimientoFondoCategoria fills the fields from one row for the getters. Each
' database method puts a new clsConectarPostgreSQL in the outside variable conPostgreSQL and opens
' and closes it around one concatenated SQL statement.
Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Fondo_Categoria

    Private util As New clsUtilidades

    ''' <summary>
    ''' Set only by the two duplicate checks and emptied by limpiarMensajedeError, so a message
    ''' stays until the caller clears it.
    ''' </summary>
    Private MensajedeError As String
    Private query As String
    Dim v_id_movimiento_fondo_categoria As String
    Dim v_des_movimiento_fondo_categoria As String
    Dim v_des_grupo_estado_resultado As String
    Dim v_orden_grupo_estado_resultado As String

    ' ################################################################
    'Inicializar Variables a nuevoMovimientoFondoCategoria()
    ' ################################################################    
    Public Sub nuevoMovimientoFondoCategoria()
        v_id_movimiento_fondo_categoria = ""
        v_des_movimiento_fondo_categoria = ""
        v_des_grupo_estado_resultado = ""
        ' Orden starts as "0" rather than empty, so CLng in guardar and actualizar succeeds even
        ' if its setter is never called; the two descriptions start empty and are stored as ''.
        v_orden_grupo_estado_resultado = "0"
    End Sub

    ' ################################################################
    'guardarMovimientoFondoCategoria
    ' ################################################################    
    Public Function guardarMovimientoFondoCategoria() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO movimientos_fondos_categorias "
        query = query + "(des_movimiento_fondo_categoria, "
        query = query + "des_grupo_estado_resultado, "
        query = query + "orden_grupo_estado_resultado) "
        ' Replace doubles every single quote so the text stays inside its SQL literal: Caja 'A'
        ' becomes 'Caja ''A'''. This description is not trimmed, unlike the group.
        query = query + "VALUES ('" + Replace(v_des_movimiento_fondo_categoria, "'", "''") + "', "
        query = query + "'" + Replace(v_des_grupo_estado_resultado, "'", "''") + "', "
        ' Orden goes through CLng, so it must be numeric text: "3" is written as 3, while "" or
        ' "x" raises an exception before the connection is opened.
        query = query + CStr(CLng(v_orden_grupo_estado_resultado)) + ") "

        conPostgreSQL.openConection("")
        guardarMovimientoFondoCategoria = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    ' ################################################################
    'actualizarMovimientoFondoCategoria
    ' ################################################################    
    Public Function actualizarMovimientoFondoCategoria(ByVal idMovimientoFondoCategoria As Long) As Boolean

        ' The row is chosen by the parameter, not by v_id_movimiento_fondo_categoria, so the
        ' caller must pass the id of the record being edited; all three columns are overwritten.
        conPostgreSQL = New clsConectarPostgreSQL
        query = "UPDATE movimientos_fondos_categorias "
        query = query + "SET des_movimiento_fondo_categoria = '" + Replace(v_des_movimiento_fondo_categoria, "'", "''") + "', "
        query = query + "des_grupo_estado_resultado = '" + Replace(v_des_grupo_estado_resultado, "'", "''") + "', "
        query = query + "orden_grupo_estado_resultado = " + CStr(CLng(v_orden_grupo_estado_resultado)) + " "
        query = query + "WHERE (id_movimiento_fondo_categoria = " + CStr(idMovimientoFondoCategoria) + ")"

        conPostgreSQL.openConection("")
        actualizarMovimientoFondoCategoria = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ' ################################################################
    ' Obtine la descripcion del mensaje de error
    ' ################################################################
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    ' ################################################################

    ' ################################################################
    ' Limpiar Mensaje de Error
    ' ################################################################
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ' ################################################################

    'setdes_movimiento_fondo_categoria
    Public Sub setdes_movimiento_fondo_categoria(ByVal des_movimiento_fondo_categoria As String)
        v_des_movimiento_fondo_categoria = des_movimiento_fondo_categoria
    End Sub


    'setdes_grupo_estado_resultado
    Public Sub setdes_grupo_estado_resultado(ByVal des_grupo_estado_resultado As String)
        ' Trimmed here and again in the getter, so leading or trailing spaces never reach the
        ' database or the caller through this class.
        v_des_grupo_estado_resultado = des_grupo_estado_resultado.Trim()
    End Sub


    'setorden_grupo_estado_resultado
    Public Sub setorden_grupo_estado_resultado(ByVal orden_grupo_estado_resultado As String)
        v_orden_grupo_estado_resultado = orden_grupo_estado_resultado
    End Sub


    ''' <summary>
    ''' Fills every field from the row with the given id. getCampo runs after closeConection, so the
    ''' values come from the result consultas left on the connection object.
    ''' </summary>
    Public Sub getMovimientoFondoCategoria(ByVal idMovimientoFondoCategoria As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query + "mfc.id_movimiento_fondo_categoria, "
        query = query + "mfc.des_movimiento_fondo_categoria, "
        query = query + "mfc.des_grupo_estado_resultado, "
        query = query + "mfc.orden_grupo_estado_resultado  "
        query = query + "FROM movimientos_fondos_categorias AS mfc "
        query = query + "WHERE mfc.id_movimiento_fondo_categoria = " + CStr(idMovimientoFondoCategoria) + " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_movimiento_fondo_categoria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_fondo_categoria"))
        v_des_movimiento_fondo_categoria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_fondo_categoria"))
        v_des_grupo_estado_resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_grupo_estado_resultado"))
        v_orden_grupo_estado_resultado = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("orden_grupo_estado_resultado"))
    End Sub


    'esMovimientoFondoCategoriaRepetida
    Public Function esMovimientoFondoCategoriaRepetida(ByVal des As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM movimientos_fondos_categorias "
        ' The exact match with = is case-sensitive in PostgreSQL, so "Caja" and "caja" count as
        ' different names; any matching row sets MensajedeError and returns True.
        query = query + "WHERE (des_movimiento_fondo_categoria = '" + Replace(des, "'", "''") + "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esMovimientoFondoCategoriaRepetida = False
        Else
            MensajedeError = "Ya hay una categoria cargada con ese nombre !!"
            esMovimientoFondoCategoriaRepetida = True
        End If
        conPostgreSQL.closeConection()
    End Function


    'esMovimientoFondoCategoriaRepetidaActualizar
    Public Function esMovimientoFondoCategoriaRepetidaActualizar(ByVal des As String, ByVal idMovimientoFondoCategoria As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM movimientos_fondos_categorias "
        query = query + "WHERE (des_movimiento_fondo_categoria = '" + Replace(des, "'", "''") + "') "
        ' Excluding the record's own id lets an edit keep its current name without being reported
        ' as a duplicate of itself.
        query = query + "AND (id_movimiento_fondo_categoria <> " + CStr(idMovimientoFondoCategoria) + ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esMovimientoFondoCategoriaRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay una categoria cargada con ese nombre !!"
            esMovimientoFondoCategoriaRepetidaActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function


    'id_movimiento_fondo_categoria
    Public Function getid_movimiento_fondo_categoria() As Long
        getid_movimiento_fondo_categoria = CLng(v_id_movimiento_fondo_categoria)
    End Function

    'des_movimiento_fondo_categoria
    Public Function getdes_movimiento_fondo_categoria() As String
        getdes_movimiento_fondo_categoria = v_des_movimiento_fondo_categoria
    End Function

    'getorden_grupo_estado_resultado
    Public Function getorden_grupo_estado_resultado() As String
        ' Orden is returned as the stored text; after getMovimientoFondoCategoria it holds
        ' whatever obtenerNumeroNoNulo returned.
        getorden_grupo_estado_resultado = v_orden_grupo_estado_resultado
    End Function

    'getdes_grupo_estado_resultado
    Public Function getdes_grupo_estado_resultado() As String
        getdes_grupo_estado_resultado = v_des_grupo_estado_resultado.Trim
    End Function

    'eliminarMovimientoFondoCategoria
    Public Function eliminarMovimientoFondoCategoria(ByVal idMovimientoFondoCategoria As Long) As Boolean

        ' Deletes the rows whose id matches, and the Boolean from eliminacion is returned
        ' unchanged.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM movimientos_fondos_categorias "
        query = query + "WHERE (id_movimiento_fondo_categoria = " + CStr(idMovimientoFondoCategoria) + ") "

        eliminarMovimientoFondoCategoria = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
