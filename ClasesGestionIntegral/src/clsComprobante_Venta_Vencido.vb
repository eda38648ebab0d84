''' <summary>
''' Keeps one row of Comprobantes_Ventas_Vencidos in memory as string fields and moves it to and
''' from PostgreSQL. Each database method first puts a new
''' ClasesConexionGestionIntegral.clsConectarPostgreSQL object in conPostgreSQL and closes it before
''' returning. The set methods fill the row, and guardarComprobante_Venta_Vencido converts the
''' numeric fields with CLng and sends an INSERT. getComprobante_Venta_Vencido reloads the same
''' fields from a join with Operarios and Tipos_Comprobantes_Ventas, and the get methods return
''' them. existeComprobante_Venta_Vencido checks a number against the stored desde–hasta ranges; on
''' a hit it leaves an error text for getMensajedeError and the clashing id in the object. The other
''' queries answer yes or no by whether a SELECT returns rows, or delete by id.
''' </summary>
Public Class clsComprobante_Venta_Vencido

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Declaracion de Variables y Objetos
    Private util As clsUtilidades
    ''' <summary>
    ''' Only existeComprobante_Venta_Vencido sets this text, when it finds a stored range that
    ''' covers the number. The text stays until limpiarMensajedeError empties it.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL of the latest database call. Every database method starts it again with = and
    ''' then appends with &amp;=.
    ''' </summary>
    Private query As String

    'Valores
    Private v_id_comprobante_venta_vencido As String
    ''' <summary>
    ''' Every value is kept as a string. The date setters store dates as yyyy-MM-dd HH:mm:ss text.
    ''' Numeric values stay as digits until guardar or a Long getter applies CLng.
    ''' </summary>
    Private v_fec_comprobante_venta As String
    Private v_fec_contab_comprobante_venta As String
    Private v_nro_suc_comprobante_venta As String
    ''' <summary>
    ''' The desde and hasta numbers bound an inclusive range of numbers recorded as one row, and
    ''' existeComprobante_Venta_Vencido tests numbers against that range.
    ''' </summary>
    Private v_nro_comprobante_venta_desde As String
    Private v_nro_comprobante_venta_hasta As String
    Private v_fk_id_tipo_comprobante_venta As String
    ''' <summary>
    ''' Only getComprobante_Venta_Vencido fills this description and v_des_operario, from the joined
    ''' tables. guardar never writes either of them.
    ''' </summary>
    Private v_des_tipo_comprobante_venta As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Constructor
    Public Sub New()
        util = New clsUtilidades
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Nuevo Registro
    Public Sub nuevoComprobante_Venta_Vencido()
        ' Sets the listed fields to empty strings. Any numeric field emptied here must be set
        ' again before guardar, because CLng of an empty string throws InvalidCastException.
        v_id_comprobante_venta_vencido = ""
        v_fec_comprobante_venta = ""
        v_nro_suc_comprobante_venta = ""
        v_des_tipo_comprobante_venta = ""
        v_fk_id_operario = ""
        v_fk_id_tipo_comprobante_venta = ""
        v_fec_contab_comprobante_venta = ""
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Guardar Registro
    Public Function guardarComprobante_Venta_Vencido() As Boolean
        ' conPostgreSQL is not a field of this class. Assigning it here replaces whatever
        ' connection object it held before.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "INSERT INTO Comprobantes_Ventas_Vencidos "
        query &= "(fec_comprobante_venta, "
        query &= "fec_contab_comprobante_venta, "
        query &= "nro_comprobante_venta_desde, "
        query &= "nro_comprobante_venta_hasta, "
        query &= "nro_suc_comprobante_venta, "
        query &= "fk_id_operario, "
        query &= "fk_id_tipo_comprobante_venta) "
        ' id_comprobante_venta_vencido is not in the column list, so the new row takes that value
        ' from the table's default. Dates go in quoted, in the form the date setters produced.
        query &= "VALUES ('" & v_fec_comprobante_venta & "', "
        query &= "'" & v_fec_contab_comprobante_venta & "', "
        ' CLng turns each numeric string into a Long, which is written unquoted; for example
        ' "0042" becomes 42. An empty or non-numeric string throws here, before openConection
        ' runs, so no statement is sent.
        query &= CLng(v_nro_comprobante_venta_desde) & ", "
        query &= CLng(v_nro_comprobante_venta_hasta) & ", "
        query &= CLng(v_nro_suc_comprobante_venta) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_tipo_comprobante_venta) & ") "
        conPostgreSQL.openConection("")
        ' The Boolean from insercion becomes the result. The connection is closed only after
        ' insercion has returned.
        guardarComprobante_Venta_Vencido = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Retorna MensajedeError
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    ''' <summary>
    ''' Clears the duplicate text, so getMensajedeError returns an empty string until another
    ''' duplicate is found.
    ''' </summary>
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Setea Variables
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setnro_suc_comprobante_venta(ByVal nro_suc_comprobante_venta As String)
        v_nro_suc_comprobante_venta = nro_suc_comprobante_venta
    End Sub

    Public Sub setnro_comprobante_venta_desde(ByVal nro_comprobante_venta_desde As String)
        v_nro_comprobante_venta_desde = nro_comprobante_venta_desde
    End Sub

    Public Sub setnro_comprobante_venta_hasta(ByVal nro_comprobante_venta_hasta As String)
        v_nro_comprobante_venta_hasta = nro_comprobante_venta_hasta
    End Sub

    Public Sub setfec_comprobante_venta(ByVal fec_comprobante_venta As String)
        ' CDate parses the text under the current culture, and Format rewrites it as yyyy-MM-dd
        ' HH:mm:ss for guardar to quote into the INSERT. A value without a time part comes out as
        ' 00:00:00, and text CDate cannot parse throws InvalidCastException.
        v_fec_comprobante_venta = Format(CDate(fec_comprobante_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfec_contab_comprobante_venta(ByVal fec_contab_comprobante_venta As String)
        ' Converts the accounting date the same way as the other date.
        v_fec_contab_comprobante_venta = Format(CDate(fec_contab_comprobante_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_tipo_comprobante_venta(ByVal fk_id_tipo_comprobante_venta As String)
        v_fk_id_tipo_comprobante_venta = fk_id_tipo_comprobante_venta
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Obtiene Datos de un Registro
    Public Sub getComprobante_Venta_Vencido(ByVal id_comprobante_venta_vencido As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' The connection is opened before the query text is built. The getCampo calls below run
        ' after closeConection, so they depend on consultas having kept the result inside
        ' conPostgreSQL.
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "cvv.id_comprobante_venta_vencido, "
        query &= "cvv.fec_comprobante_venta, "
        query &= "cvv.fec_contab_comprobante_venta, "
        query &= "cvv.nro_comprobante_venta_desde, "
        query &= "cvv.nro_comprobante_venta_hasta, "
        query &= "cvv.nro_suc_comprobante_venta, "
        query &= "cvv.fk_id_tipo_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta, "
        query &= "cvv.fk_id_operario, "
        query &= "o.des_operario "
        ' Listing three tables and linking them in WHERE is an inner join. If the row's operario
        ' or type has no match in its table, no row comes back at all.
        query &= "FROM Comprobantes_Ventas_Vencidos AS cvv, "
        query &= "Operarios AS o, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE cvv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cvv.fk_id_operario = o.id_operario "
        query &= "AND cvv.id_comprobante_venta_vencido = " & id_comprobante_venta_vencido & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' Only the id goes through obtenerNumeroNoNulo; the other fields use obtenerValorNoNulo.
        ' getid_comprobante_venta_vencido later applies CLng to the stored id.
        v_id_comprobante_venta_vencido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_vencido"))
        v_fec_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_venta"))
        v_fec_contab_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_contab_comprobante_venta"))
        v_nro_suc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_comprobante_venta"))
        v_nro_comprobante_venta_desde = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_venta_desde"))
        v_nro_comprobante_venta_hasta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_venta_hasta"))
        v_fk_id_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
    End Sub

    Public Function esNC(ByVal id_comprobante_venta_vencido As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Returns True only when the row exists and its type has es_nc true. False covers two
        ' cases: the type is not flagged, or there is no row with that id.
        query = "SELECT cvv.id_comprobante_venta_vencido "
        query &= "FROM Comprobantes_Ventas_Vencidos AS cvv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE cvv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cvv.id_comprobante_venta_vencido = " & id_comprobante_venta_vencido & " "
        query &= "AND tcv.es_nc = 'true' "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        If conPostgreSQL.estaVacio() Then
            esNC = False
        Else
            esNC = True
        End If
    End Function

    Public Function getid_comprobante_venta_vencido() As Long
        ' CLng throws InvalidCastException while the id is still the empty string left by
        ' nuevoComprobante_Venta_Vencido.
        getid_comprobante_venta_vencido = CLng(v_id_comprobante_venta_vencido)
    End Function

    Public Function getnro_comprobante_venta_desde() As String
        ' The desde and hasta getters return the stored text without CLng, unlike the branch
        ' number, type and id getters.
        getnro_comprobante_venta_desde = v_nro_comprobante_venta_desde
    End Function

    Public Function getnro_comprobante_venta_hasta() As String
        getnro_comprobante_venta_hasta = v_nro_comprobante_venta_hasta
    End Function

    Public Function getnro_suc_comprobante_venta() As Long
        ' CLng turns the stored branch number into a Long. It throws if the text is empty or not
        ' numeric.
        getnro_suc_comprobante_venta = CLng(v_nro_suc_comprobante_venta)
    End Function

    Public Function getfec_comprobante_venta() As String
        getfec_comprobante_venta = v_fec_comprobante_venta
    End Function

    Public Function getfec_contab_comprobante_venta() As String
        getfec_contab_comprobante_venta = v_fec_contab_comprobante_venta
    End Function

    Public Function getfk_id_tipo_comprobante_venta() As Long
        ' Converts the type id with CLng, which throws on empty or non-numeric text.
        getfk_id_tipo_comprobante_venta = CLng(v_fk_id_tipo_comprobante_venta)
    End Function

    Public Function getdes_tipo_comprobante_venta() As String
        getdes_tipo_comprobante_venta = v_des_tipo_comprobante_venta
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Verifica si el registro existe
    Public Function existeComprobante_Venta_Vencido(ByVal nro_suc As Long, ByVal nro As Long, ByVal idTCV As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cvv.id_comprobante_venta_vencido "
        query &= "FROM Comprobantes_Ventas_Vencidos AS cvv "
        ' A stored row matches when nro lies inside its range, counting both ends, and the branch
        ' and type also match. For example, with desde 100 and hasta 150, nro 100, 120 and 150 all
        ' match, but 151 does not.
        query &= "WHERE ((cvv.nro_comprobante_venta_desde <= " & nro & ") AND (cvv.nro_comprobante_venta_hasta >= " & nro & ")) "
        query &= "AND (cvv.nro_suc_comprobante_venta = " & nro_suc & ") "
        query &= "AND (cvv.fk_id_tipo_comprobante_venta = " & idTCV & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeComprobante_Venta_Vencido = False
        Else
            ' On a match, the error text is set and the id read by getCampo is kept, so
            ' getid_comprobante_venta_vencido then returns the clashing record. When nothing
            ' matches, neither value is touched.
            MensajedeError = "El comprobante con este número ya ha sido cargado !"
            v_id_comprobante_venta_vencido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_vencido"))
            existeComprobante_Venta_Vencido = True
        End If
        ' This method reads getCampo before closing the connection. getComprobante_Venta_Vencido
        ' and esNC close it first.
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Elimina un Registro
    Public Function eliminarComprobante_Venta_Vencido(ByVal id_comprobante_venta_vencido As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Comprobantes_Ventas_Vencidos "
        query &= "WHERE (id_comprobante_venta_vencido = " & id_comprobante_venta_vencido & ") "
        ' The Boolean from eliminacion is passed straight back to the caller.
        eliminarComprobante_Venta_Vencido = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Funcion que verifica si existe el Operario asociado a uno o mas Comprobante_Venta_Vencido
    '########################################################################################
    '########################################################################################
    '########################################################################################
    Public Function existeOperario_en_Comprobantes_Ventas_Vencidos(ByVal idOperario As Long) As Boolean

        'Conexión con la Base
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The selected columns are never read. Only whether any row has this fk_id_operario
        ' decides the result.
        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas_Vencidos "
        query &= "WHERE fk_id_operario = " & idOperario & " "
        'Valida Registro
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            'No hay registros
            existeOperario_en_Comprobantes_Ventas_Vencidos = False
        Else
            'Si hay registros
            existeOperario_en_Comprobantes_Ventas_Vencidos = True
        End If
        ' The connection is closed after estaVacio has been checked.
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################

End Class
