' Keeps one production order in string fields and moves it to and from the Ordenes_Produccion
' table, creating a new PostgreSQL connection object for each call. Callers clear it with
' nuevoOrden_Produccion, fill it with the set methods, then call guardarOrden_Produccion or
' actualizarOrden_Produccion. Those two convert the strings to numbers, booleans and quoted text
' only while building the SQL. getOrdenProduccion loads one order joined with its product, unit of
' measure, deposit and operator, and the get methods then return what was loaded. existeOP,
' getMayor_Nro_OCP and eliminarOrden_Produccion each run a single query against the same table.
Imports System.Data.OleDb

Public Class clsOrden_Produccion

    ''' <summary>
    ''' Helper used to turn values read through getCampo into non-null values; the constructor
    ''' creates it once per instance.
    ''' </summary>
    Dim util As clsUtilidades
    ''' <summary>
    ''' In this class only existeOP writes a message here; limpiarMensajedeError empties it.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text being built; each database method starts it again from scratch, so
    ''' nothing carries over between calls.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Every order value is kept as a string, including ids, quantities, dates and the
    ''' current-account flag. Types are checked only when a method converts them, so a bad value set
    ''' earlier fails later, at save or read time.
    ''' </summary>
    Dim v_id_orden_produccion As String
    Dim v_fec_orden_produccion As String
    Dim v_fec_carga_orden_produccion As String
    Dim v_estado_orden_produccion As String
    Dim v_nro_orden_produccion As String
    Dim v_fec_cambio_estado_orden_produccion As String
    Dim v_fk_id_operario As String
    Dim v_fk_id_producto As String
    Dim v_can_producto_formula As String
    Dim v_obs_orden_produccion As String
    Dim v_can_orden_produccion As String
    Dim v_fk_id_producto_deposito As String

    ''' <summary>
    ''' These descriptions are filled only by getOrdenProduccion from the joined tables and are
    ''' never written back to the database.
    ''' </summary>
    Dim v_des_producto_deposito As String
    Dim v_des_operario As String
    Dim v_cod_producto As String
    Dim v_des_producto As String
    Dim v_des_producto_unidad_de_medida As String
    Dim v_es_ctacte As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    '-------------------------------------------------------------------------------------------------------------------------------
    ' Limpia las variables de la clase
    '-------------------------------------------------------------------------------------------------------------------------------
    Public Sub nuevoOrden_Produccion()

        ' Resets the editable fields, and the id, to empty strings before a new order is filled
        ' in. The description fields and v_cod_producto keep whatever the last getOrdenProduccion
        ' loaded. Saving right after this without calling the set methods fails, because CInt,
        ' CDbl, CLng and CBool cannot convert an empty string.
        v_can_orden_produccion = ""
        v_nro_orden_produccion = ""

        v_id_orden_produccion = ""
        v_fec_orden_produccion = ""
        v_fec_carga_orden_produccion = ""
        v_estado_orden_produccion = ""

        v_fk_id_producto = ""
        v_can_producto_formula = ""

        ' An empty change-of-state date makes actualizarOrden_Produccion leave that column out of
        ' its SET list, so the stored value is kept.
        v_fec_cambio_estado_orden_produccion = ""
        v_obs_orden_produccion = ""

        v_fk_id_operario = ""

        v_fk_id_producto_deposito = ""
        v_es_ctacte = ""

    End Sub
    '-------------------------------------------------------------------------------------
    Public Function guardarOrden_Produccion() As Boolean

        ' The whole INSERT is built before any connection is created, so a conversion error from
        ' CInt, CDbl, CLng or CBool stops the method with no connection open. id_orden_produccion
        ' is not in the column list, so its value comes from the database side.
        query = "INSERT INTO Ordenes_Produccion "
        query = query & "("
        query = query & "fec_orden_produccion, "
        query = query & "fec_carga_orden_produccion, "
        query = query & "fec_cambio_estado_orden_produccion, "
        query = query & "nro_orden_produccion, "
        query = query & "can_orden_produccion, "
        query = query & "estado_orden_produccion, "
        query = query & "es_ctacte, "
        query = query & "obs_orden_produccion, "
        query = query & "fk_id_producto_deposito, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_producto, "
        query = query & "can_producto_formula"
        query = query & ") "
        query = query & "VALUES ("
        ' Dates are quoted without escaping. The set methods store them already formatted as
        ' yyyy-MM-dd or yyyy-MM-dd HH:mm:ss, and those shapes contain no quote characters.
        query = query & "'" & v_fec_orden_produccion & "', "
        query = query & "'" & v_fec_carga_orden_produccion & "', "
        query = query & "'" & v_fec_cambio_estado_orden_produccion & "', "
        query = query & CInt(v_nro_orden_produccion) & ", "
        ' CDbl parses with the current culture, and ToString with InvariantCulture always writes a
        ' dot as the decimal separator. For example, a quantity of 2,5 on a comma-decimal culture
        ' reaches the SQL as 2.5.
        query = query & CDbl(v_can_orden_produccion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Doubling single quotes keeps the text inside its SQL literal; a value a'b is written as
        ' 'a''b'.
        query = query & "'" & Replace(v_estado_orden_produccion, "'", "''") & "', "
        ' CBool accepts True/False text or a numeric string, where 0 gives False and any other
        ' number gives True. The concatenation then writes True or False unquoted, which
        ' PostgreSQL reads as a boolean literal.
        query = query & CBool(v_es_ctacte) & ", "
        query = query & "'" & Replace(v_obs_orden_produccion, "'", "''") & "', "
        query = query & CLng(v_fk_id_producto_deposito) & ", "
        query = query & CLng(v_fk_id_operario) & ", "
        query = query & CLng(v_fk_id_producto) & ", "
        query = query & CDbl(v_can_producto_formula).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "


        ' The connection is opened, used for this single statement and then closed. The Boolean
        ' from insercion becomes the method result.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarOrden_Produccion = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function
    '-------------------------------------------------------------------------------------
    Public Function actualizarOrden_Produccion(idOP As Long) As Boolean

        ' Only the columns listed here are changed, so fec_carga_orden_produccion,
        ' nro_orden_produccion and fk_id_producto keep their stored values. The row is chosen by
        ' the idOP argument, not by v_id_orden_produccion.
        query = "UPDATE Ordenes_Produccion "
        query = query & "SET fec_orden_produccion = '" & v_fec_orden_produccion & "', "
        ' If setfec_cambio_estado_orden_produccion was not called after nuevoOrden_Produccion, the
        ' SET list goes straight from fec_orden_produccion to es_ctacte.
        If v_fec_cambio_estado_orden_produccion <> "" Then
            query = query & "fec_cambio_estado_orden_produccion = '" & v_fec_cambio_estado_orden_produccion & "', "
        End If
        query = query & "es_ctacte = " & CBool(v_es_ctacte) & ", "
        query = query & "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query = query & "estado_orden_produccion = '" & Replace(v_estado_orden_produccion, "'", "''") & "', "
        query = query & "can_orden_produccion = " & CDbl(v_can_orden_produccion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "obs_orden_produccion = '" & Replace(v_obs_orden_produccion, "'", "''") & "', "
        query = query & "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        ' This last assignment has no trailing comma because the WHERE clause follows directly.
        query = query & "can_producto_formula  = " & CDbl(v_can_producto_formula).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query = query & "WHERE (id_orden_produccion = " & idOP & ")"

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        actualizarOrden_Produccion = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function
    '-------------------------------------------------------------------------------------
    Public Function getMayor_Nro_OCP() As Long

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The alias is double-quoted so PostgreSQL keeps the capital N that getCampo("Nro") asks
        ' for; unquoted, it would be folded to lower case. On an empty table MAX yields NULL, and
        ' that value goes through util.obtenerNumeroNoNulo before being returned as Long.
        query = "SELECT MAX(nro_orden_produccion) AS ""Nro"" "
        query = query & "FROM Ordenes_Produccion "

        conPostgreSQL.consultas(query)
        getMayor_Nro_OCP = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Nro"))
        conPostgreSQL.closeConection()

    End Function
    '-------------------------------------------------------------------------------------------------------------------------------
    ' Funciones para limpiar y obtener el mensaje de error
    '-------------------------------------------------------------------------------------------------------------------------------
    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub
    'SETEOS
    Public Sub setes_ctacte(es_ctacte As String)
        ' The flag is stored as given and must be text CBool can convert when the order is saved
        ' or updated.
        v_es_ctacte = es_ctacte
    End Sub

    Public Sub setfk_id_operario(fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setestado_orden_produccion(strEstado As String)
        v_estado_orden_produccion = strEstado
    End Sub

    Public Sub setfk_id_producto_deposito(fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub

    Public Sub setobs_orden_produccion(obs_orden_produccion As String)
        v_obs_orden_produccion = obs_orden_produccion
    End Sub

    Public Sub setfec_cambio_estado_orden_produccion(fec_cambio_estado_orden_produccion As String)
        ' CDate parses the text with the current culture, and the result is kept in 24-hour
        ' yyyy-MM-dd HH:mm:ss form. Input without a time becomes 00:00:00. Text CDate cannot parse
        ' raises an exception here rather than at save time.
        v_fec_cambio_estado_orden_produccion = Format(CDate(fec_cambio_estado_orden_produccion), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfec_orden_produccion(fec_orden_produccion As String)
        ' Only the date part is kept; any time in the input is dropped by the yyyy-MM-dd format.
        v_fec_orden_produccion = Format(CDate(fec_orden_produccion), "yyyy-MM-dd")
    End Sub

    Public Sub setfec_carga_orden_produccion(fec_carga_orden_produccion As String)
        v_fec_carga_orden_produccion = Format(CDate(fec_carga_orden_produccion), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setnro_orden_produccion(nro_orden_produccion As String)
        ' The number is stored unchecked. It must fit in an Integer for the CInt in
        ' guardarOrden_Produccion; anything above 2147483647 raises OverflowException there.
        v_nro_orden_produccion = nro_orden_produccion
    End Sub

    Public Sub setcan_producto_formula(can_producto_formula As String)
        v_can_producto_formula = can_producto_formula
    End Sub

    Public Sub setfk_id_producto(fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setcan_orden_produccion(can_orden_produccion As String)
        v_can_orden_produccion = can_orden_produccion
    End Sub

    '---------------------------------------------------------------------------------------------------------
    ' Funciones para obtener los datos
    '---------------------------------------------------------------------------------------------------------
    Public Sub getOrdenProduccion(id_orden_produccion As Long)

        ' Loads the order with the given id. The joins are written as WHERE conditions, so a row
        ' comes back only when the order's product, that product's unit of measure, the deposit
        ' and the operator all exist.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "op.id_orden_produccion, "
        query = query & "op.fec_orden_produccion, "
        query = query & "op.fec_carga_orden_produccion, "
        query = query & "op.fec_cambio_estado_orden_produccion, "
        query = query & "op.nro_orden_produccion, "
        query = query & "op.can_orden_produccion, "
        query = query & "op.can_producto_formula, "
        query = query & "op.estado_orden_produccion, "
        query = query & "op.es_ctacte, "
        query = query & "op.obs_orden_produccion, "
        query = query & "op.fk_id_producto, "
        query = query & "op.fk_id_producto_deposito, "
        query = query & "pd.des_producto_deposito, "
        query = query & "p.cod_producto, "
        query = query & "p.des_producto, "
        query = query & "pum.des_producto_unidad_de_medida, "

        query = query & "op.fk_id_operario, "
        query = query & "o.des_operario "

        query = query & "FROM Ordenes_Produccion AS op, "
        query = query & "Productos_Depositos AS pd, "
        query = query & "Operarios AS o, "
        query = query & "Productos AS p, "
        query = query & "productos_unidades_de_medidas AS pum "
        query = query & "WHERE op.fk_id_producto = p.id_producto "
        query = query & "AND op.fk_id_producto_deposito = pd.id_producto_deposito "
        query = query & "AND p.fk_id_producto_unidad_de_medida = pum.id_producto_unidad_de_medida "
        query = query & "AND op.fk_id_operario = o.id_operario "
        query = query & "AND op.id_orden_produccion = " & id_orden_produccion & " "
        conPostgreSQL.consultas(query)
        ' The connection is closed before any getCampo call, so the reads below rely on the row
        ' consultas already retrieved.
        conPostgreSQL.closeConection()

        v_id_orden_produccion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_orden_produccion"))
        ' Dates loaded here are stored as obtenerValorNoNulo returns them, without the Format used
        ' by the set methods. Calling actualizarOrden_Produccion right after a load embeds them in
        ' that form unless the date setters are called again.
        v_fec_orden_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_orden_produccion"))
        v_fec_carga_orden_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_carga_orden_produccion"))
        v_fec_cambio_estado_orden_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cambio_estado_orden_produccion"))

        v_nro_orden_produccion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_orden_produccion"))
        v_estado_orden_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_orden_produccion"))
        v_obs_orden_produccion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_orden_produccion"))
        v_can_orden_produccion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_orden_produccion"))

        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_cod_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        ' Unlike the order quantity, this column goes through obtenerValorNoNulo, and
        ' getcan_producto_formula converts it later.
        v_can_producto_formula = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_producto_formula"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))

        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        v_des_producto_unidad_de_medida = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_unidad_de_medida"))

    End Sub

    Public Function getes_ctacte() As String
        getes_ctacte = v_es_ctacte
    End Function
    Public Function getdes_producto_unidad_de_medida() As String
        getdes_producto_unidad_de_medida = v_des_producto_unidad_de_medida
    End Function
    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function
    Public Function getfk_id_operario() As String
        getfk_id_operario = v_fk_id_operario
    End Function
    Public Function getid_orden_produccion() As Long
        ' CLng of the stored id. After nuevoOrden_Produccion the id is empty and CLng raises
        ' InvalidCastException, so getOrdenProduccion or an existeOP that finds a row must come
        ' first.
        getid_orden_produccion = CLng(v_id_orden_produccion)
    End Function

    Public Function getfec_orden_produccion() As String
        getfec_orden_produccion = v_fec_orden_produccion
    End Function

    Public Function getnro_orden_produccion() As String
        getnro_orden_produccion = v_nro_orden_produccion
    End Function

    Public Function getfec_carga_orden_produccion() As String
        getfec_carga_orden_produccion = v_fec_carga_orden_produccion
    End Function

    Public Function getestado_orden_produccion() As String
        getestado_orden_produccion = v_estado_orden_produccion
    End Function

    Public Function getobs_orden_produccion() As String
        getobs_orden_produccion = v_obs_orden_produccion
    End Function

    Public Function getfec_cambio_estado_orden_produccion() As String
        getfec_cambio_estado_orden_produccion = v_fec_cambio_estado_orden_produccion
    End Function

    Public Function getdes_producto() As String
        ' Only this description is trimmed; the other text values are returned exactly as loaded.
        getdes_producto = v_des_producto.Trim
    End Function

    Public Function getfk_id_producto() As Long
        getfk_id_producto = CLng(v_fk_id_producto)
    End Function

    Public Function getcod_producto() As String
        getcod_producto = v_cod_producto
    End Function

    Public Function getcan_producto_formula() As Long
        ' CLng rounds to the nearest whole number with ties to even, so a formula quantity of 2.5
        ' returns 2 and 3.5 returns 4. The fraction written by guardarOrden_Produccion is lost
        ' here.
        getcan_producto_formula = CLng(v_can_producto_formula)
    End Function

    Public Function getcan_orden_produccion() As String
        getcan_orden_produccion = v_can_orden_produccion
    End Function

    Public Function getdes_producto_deposito() As String
        getdes_producto_deposito = v_des_producto_deposito
    End Function

    Public Function getfk_id_producto_deposito() As String
        getfk_id_producto_deposito = v_fk_id_producto_deposito
    End Function
    '---------------------------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------------------------
    ' Funciones para validar existencia de valores
    '---------------------------------------------------------------------------------------------------------
    Public Function existeOP(nro As Integer) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Searches by order number, not id. When a row is found, it also sets the duplicate-number
        ' message and stores the found id, so getid_orden_produccion returns it. When none is
        ' found neither is touched, and an earlier message stays until limpiarMensajedeError.
        query = "SELECT id_orden_produccion "
        query = query & "FROM Ordenes_Produccion "
        query = query & "WHERE nro_orden_produccion = " & nro & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeOP = False
        Else
            MensajedeError = "La Orden de Producción con ese número ya ha sido cargada !"
            v_id_orden_produccion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_orden_produccion"))
            existeOP = True
        End If
        conPostgreSQL.closeConection()

    End Function
    '---------------------------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------------------------
    ' ****************************** ELIMINAR ORDEN PRODUCCION *********************************
    '---------------------------------------------------------------------------------------------------------
    Public Function eliminarOrden_Produccion(id_orden_produccion As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Deletes the order row by id and returns the Boolean from eliminacion. Item rows linked
        ' through fk_id_orden_produccion are removed by a separate call,
        ' eliminarOrdenProduccionItem_x_idOrdenProduccion in clsOrden_Produccion_Item.
        query = "DELETE "
        query = query & "FROM Ordenes_Produccion "
        query = query & "WHERE (id_orden_produccion = " & id_orden_produccion & ") "

        eliminarOrden_Produccion = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function
    '---------------------------------------------------------------------------------------------------------

End Class
