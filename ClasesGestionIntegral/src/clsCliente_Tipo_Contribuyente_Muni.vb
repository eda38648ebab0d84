' Loads, inserts, updates, deletes and checks for duplicates of single rows of
' clientes_tipos_contribuyentes_muni, keeping the columns as strings in private fields between
' calls. Setters or getCliente_Tipo_Contribuyente_Muni fill the fields. guardar and actualizar
' then turn them into SQL text, converting to Boolean and Double only at that moment. Each
' database method puts a new connection object in the shared conPostgreSQL, runs one statement and
' closes it, so no connection outlives a call. The two existe functions check for a duplicate
' description before an insert or an edit.
Imports System.Data.OleDb

Public Class clsCliente_Tipo_Contribuyente_Muni
    Private util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    '//////////////////////////////////////////////////////////////////////////////////////VARIABLES///////////////////////////////////////////////////////////////////////////////////////////////////////
    Private v_id_cliente_tipo_contribuyente_muni As String
    Private v_des_cliente_tipo_contribuyente_muni As String
    Private v_porc_alicuota_retencion As String
    Private v_porc_alicuota_percepcion As String
    Private v_predeterminado As String

    ''' <summary>
    ''' Clears the id, the description and both percentages before a new record is entered.
    ''' v_predeterminado is not touched here and keeps its previous value.
    ''' </summary>
    Sub nuevoCliente_Tipo_Contribuyente_Muni()
        v_id_cliente_tipo_contribuyente_muni = ""
        v_porc_alicuota_retencion = ""
        v_porc_alicuota_percepcion = ""
        v_des_cliente_tipo_contribuyente_muni = ""

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////GUARDAR//////////////////////////////////////////////////////////////////////////////////////////////////////
    Sub guardarCliente_Tipo_Contribuyente_Muni()

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' The id column is left out of the column list, so the database supplies it.
        ' v_id_cliente_tipo_contribuyente_muni plays no part in an insert.
        query = "INSERT INTO clientes_tipos_contribuyentes_muni "
        query = query & "(" & _
            "predeterminado, " & _
            "des_cliente_tipo_contribuyente_muni, " & _
            "porc_alicuota_retencion, " & _
            "porc_alicuota_percepcion" & _
            ") "

        ' CBool then CStr writes True or False, which PostgreSQL accepts as boolean literals.
        ' v_predeterminado must hold a string that CBool accepts, such as "True" or "0", or this
        ' line throws before anything is sent. Single quotes in the description are doubled, so
        ' Tasa 'B' becomes 'Tasa ''B'''. CDbl parses each percentage with the current culture, and
        ' ToString with InvariantCulture writes a dot. Under a comma-decimal culture, "2,5" is
        ' therefore sent as 2.5, and the comma cannot split the VALUES list.
        query = query & "VALUES (" & _
                CStr(CBool(v_predeterminado)) & ", " & _
                "'" & Replace(v_des_cliente_tipo_contribuyente_muni, "'", "''") & "', " & _
                CDbl(v_porc_alicuota_retencion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & _
                CDbl(v_porc_alicuota_percepcion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        ' The connection is opened only after the query text has been built, so a conversion
        ' failure above throws before any connection is opened.
        conPostgreSQL.openConection("")
        conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////ACTUALIZAR////////////////////////////////////////////////////////////////////////////////////////////////////
    Sub actualizarCliente_Tipo_Contribuyente_Muni(ByVal idCliente_Tipo_Contribuyente_Muni As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "UPDATE clientes_tipos_contribuyentes_muni "
        ' Uses the same Boolean, quoting and invariant-decimal rules as guardar. All four columns
        ' are rewritten from the current fields, so values not set or loaded beforehand overwrite
        ' the stored ones. The id is concatenated from a Long, so it always appears as plain
        ' digits.
        query = query & "SET predeterminado = " & CStr(CBool(v_predeterminado)) & ", " & _
            "des_cliente_tipo_contribuyente_muni = '" & Replace(v_des_cliente_tipo_contribuyente_muni, "'", "''") & "', " & _
            "porc_alicuota_percepcion = " & CDbl(v_porc_alicuota_percepcion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", " & _
            "porc_alicuota_retencion = " & CDbl(v_porc_alicuota_retencion).ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & _
            "WHERE (id_cliente_tipo_contribuyente_muni = " & idCliente_Tipo_Contribuyente_Muni & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    Function getMensajedeError() As String

        Return MensajedeError

    End Function

    Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub
    '//////////////////////////////////////////////////////////////////////////////////////SETTINGS/////////////////////////////////////////////////////////////////////////////////////////////////
    Sub setdes_cliente_tipo_contribuyente_muni(ByVal des_cliente_tipo_contribuyente_muni As String)

        v_des_cliente_tipo_contribuyente_muni = des_cliente_tipo_contribuyente_muni

    End Sub
    Sub setpredeterminado(ByVal predeterminado As String)

        v_predeterminado = predeterminado

    End Sub
    Sub setporc_alicuota_retencion(ByVal porc_alicuota_retencion As String)
        v_porc_alicuota_retencion = porc_alicuota_retencion
    End Sub
    Sub setporc_alicuota_percepcion(ByVal porc_alicuota_percepcion As String)
        v_porc_alicuota_percepcion = porc_alicuota_percepcion
    End Sub

    ''' <summary>
    ''' Loads the row with this id into the fields, replacing anything set before. The columns are
    ''' read with getCampo after closeConection, from the result that consultas produced. The id
    ''' passes through obtenerNumeroNoNulo and the other columns through obtenerValorNoNulo.
    ''' </summary>
    Sub getCliente_Tipo_Contribuyente_Muni(ByVal idCliente_Tipo_Contribuyente_Muni As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & _
        "id_cliente_tipo_contribuyente_muni, " & _
        "predeterminado, " & _
        "des_cliente_tipo_contribuyente_muni, " & _
        "porc_alicuota_retencion, " & _
        "porc_alicuota_percepcion " & _
        "FROM clientes_tipos_contribuyentes_muni "
        query = query & "WHERE id_cliente_tipo_contribuyente_muni = " & idCliente_Tipo_Contribuyente_Muni & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_cliente_tipo_contribuyente_muni = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cliente_tipo_contribuyente_muni"))
        v_predeterminado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminado"))
        v_des_cliente_tipo_contribuyente_muni = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_tipo_contribuyente_muni"))
        v_porc_alicuota_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_alicuota_retencion"))
        v_porc_alicuota_percepcion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_alicuota_percepcion"))

    End Sub


    '//////////////////////////////////////////////////////////////////////////////////////GETTINGS/////////////////////////////////////////////////////////////////////////////////////////////////
    Function getid_cliente_tipo_contribuyente_muni() As Long

        ' The string field is converted to Long implicitly. After
        ' nuevoCliente_Tipo_Contribuyente_Muni it holds an empty string, and the conversion
        ' throws, so call this only after a successful load.
        Return v_id_cliente_tipo_contribuyente_muni

    End Function
    Function getporc_alicuota_retencion() As String

        Return v_porc_alicuota_retencion

    End Function
    Function getporc_alicuota_percepcion() As String

        Return v_porc_alicuota_percepcion

    End Function
    Function getpredeterminado() As String

        Return v_predeterminado

    End Function
    Function getdes_cliente_tipo_contribuyente_muni() As String

        Return v_des_cliente_tipo_contribuyente_muni

    End Function

    '//////////////////////////////////////////////////////////////////////////////////////EXISTE?//////////////////////////////////////////////////////////////////////////////////////////////////////
    Function existeCliente_Tipo_Contribuyente_Muni(ByVal des As String) As Boolean

        ' Returns True when any row already has exactly this description. The text is quoted the
        ' same way as on save, so Tasa 'B' is searched as 'Tasa ''B''' and matches what guardar
        ' stored. estaVacio is read before the connection is closed.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_cliente_tipo_contribuyente_muni "
        query = query & "FROM clientes_tipos_contribuyentes_muni "
        query = query & "WHERE (des_cliente_tipo_contribuyente_muni = '" & Replace(des, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            existeCliente_Tipo_Contribuyente_Muni = False

        Else

            existeCliente_Tipo_Contribuyente_Muni = True

        End If

        conPostgreSQL.closeConection()

    End Function


    '//////////////////////////////////////////////////////////////////////////////////////EXISTE? - ACTUALIZACION//////////////////////////////////////////////////////////////////////////////////////
    Function existeCliente_Tipo_Contribuyente_Muni_Actualizar(ByVal des As String, ByVal idCliente_Tipo_Contribuyente_Muni As Long) As Boolean

        ' Does the same check, but ignores the row with the given id, so a record being edited
        ' does not clash with its own description. If row 7 holds "General",
        ' existeCliente_Tipo_Contribuyente_Muni("General") is True, while this call with id 7 is
        ' False. It becomes True only when another row also holds "General".
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_cliente_tipo_contribuyente_muni "
        query = query & "FROM clientes_tipos_contribuyentes_muni "
        query = query & "WHERE (des_cliente_tipo_contribuyente_muni = '" & Replace(des, "'", "''") & "') "
        query = query & "AND (id_cliente_tipo_contribuyente_muni <> " & idCliente_Tipo_Contribuyente_Muni & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            existeCliente_Tipo_Contribuyente_Muni_Actualizar = False

        Else

            existeCliente_Tipo_Contribuyente_Muni_Actualizar = True

        End If

        conPostgreSQL.closeConection()

    End Function

    '/////////////////////////////////////////////////////////////////////////////////////B-A-J-A///////////////////////////////////////////////////////////////////////////////////////////////////////
    Function eliminarCliente_Tipo_Contribuyente_Muni(ByVal idCliente_Tipo_Contribuyente_Muni As Long) As Boolean
        ' Deletes the row with this id and returns whatever eliminacion reports. That result is
        ' taken before the connection is closed.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM clientes_tipos_contribuyentes_muni "
        query = query & "WHERE (id_cliente_tipo_contribuyente_muni = " & idCliente_Tipo_Contribuyente_Muni & ") "

        eliminarCliente_Tipo_Contribuyente_Muni = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

End Class
