''' <summary>
''' Holds one row of Tipos_Comprobantes_Retenciones as string fields and moves it to and from
''' PostgreSQL. Each database method opens a new connection in conPostgreSQL and closes it at the
''' end. The set methods fill the abbreviation, description, account id and the
''' se_incluye_en_libro_iva_ventas flag. guardarTipo_Comprobante_Retencion inserts these as a new
''' row, and actualizarTipo_Comprobante_Retencion writes them over the row whose id the caller
''' passes. getTipo_Comprobante_Retencion loads a row back into the same fields for the get methods.
''' The two Repetido functions report whether a description is already in the table; the update
''' variant ignores the row being edited.
''' </summary>
Public Class clsTipo_Comprobante_Retencion

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Declaracion de Variables y Objetos
    Private util As clsUtilidades
    ''' <summary>
    ''' Holds the SQL of the latest call. Each database method rebuilds it from the start.
    ''' </summary>
    Private query As String

    'Valores
    Private v_id_tipo_comprobante_retencion As String
    Private v_des_tipo_comprobante_retencion As String
    ''' <summary>
    ''' This flag is stored as text. guardar and actualizar pass it through CBool, so it must read
    ''' as a Boolean such as True or False; an empty string throws InvalidCastException.
    ''' </summary>
    Private v_se_incluye_en_libro_iva_ventas As String
    Private v_abrev_tipo_comprobante_retencion As String
    ''' <summary>
    ''' This must be numeric text, because guardar and actualizar apply CLng before writing it
    ''' unquoted.
    ''' </summary>
    Private v_fk_id_plan_de_cuenta As String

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
    Public Sub nuevoTipo_Comprobante_Retencion()
        ' Empties the four editable fields but leaves v_id_tipo_comprobante_retencion as it was. A
        ' guardar call before the setters run again throws on CLng or CBool of the empty strings.
        v_abrev_tipo_comprobante_retencion = ""
        v_des_tipo_comprobante_retencion = ""
        v_se_incluye_en_libro_iva_ventas = ""
        v_fk_id_plan_de_cuenta = ""
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Guardar Registro
    Public Function guardarTipo_Comprobante_Retencion() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' In this class, the connection is opened before the query text is built.
        conPostgreSQL.openConection("")
        query = "INSERT INTO Tipos_Comprobantes_Retenciones "
        query &= "(abrev_tipo_comprobante_retencion, "
        query &= "des_tipo_comprobante_retencion, "
        query &= "fk_id_plan_de_cuenta, "
        query &= "se_incluye_en_libro_iva_ventas) "
        ' Each single quote in the text is doubled, so the value stays one SQL string literal. For
        ' example, A'B is written as 'A''B'.
        query &= "VALUES ('" & Replace(v_abrev_tipo_comprobante_retencion, "'", "''") & "', "
        query &= "'" & Replace(v_des_tipo_comprobante_retencion, "'", "''") & "', "
        ' CLng writes the account id as a whole number without quotes. For example, "015" becomes
        ' 15.
        query &= CLng(v_fk_id_plan_de_cuenta) & ", "
        ' Concatenating the Boolean from CBool gives True or False. Inside quotes, PostgreSQL
        ' reads either word as a boolean literal.
        query &= "'" & CBool(v_se_incluye_en_libro_iva_ventas) & "') "
        ' The Boolean from insercion becomes the result.
        guardarTipo_Comprobante_Retencion = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Setea Variables
    Public Sub setabrev_tipo_comprobante_retencion(ByVal abrev_tipo_comprobante_retencion As String)
        v_abrev_tipo_comprobante_retencion = abrev_tipo_comprobante_retencion
    End Sub

    Public Sub setdes_tipo_comprobante_retencion(ByVal des_tipo_comprobante_retencion As String)
        v_des_tipo_comprobante_retencion = des_tipo_comprobante_retencion
    End Sub

    Public Sub setse_incluye_en_libro_iva_ventas(ByVal se_incluye_en_libro_iva_ventas As String)
        v_se_incluye_en_libro_iva_ventas = se_incluye_en_libro_iva_ventas
    End Sub

    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Actualizar Registro
    Public Sub actualizarTipo_Comprobante_Retencion(ByVal idTipoComprobanteRetencion As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' All four editable columns are overwritten with the current field values, so every setter
        ' value must be valid, not just the changed ones. The row is chosen by the id argument,
        ' not by v_id_tipo_comprobante_retencion.
        query = "UPDATE Tipos_Comprobantes_Retenciones "
        query &= "SET des_tipo_comprobante_retencion = '" & Replace(v_des_tipo_comprobante_retencion, "'", "''") & "', "
        query &= "abrev_tipo_comprobante_retencion = '" & Replace(v_abrev_tipo_comprobante_retencion, "'", "''") & "', "
        query &= "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= "se_incluye_en_libro_iva_ventas = '" & CBool(v_se_incluye_en_libro_iva_ventas) & "' "
        ' Only the row with this id changes; an id that matches nothing changes no row. This Sub
        ' does not return actualizacion's result.
        query &= "WHERE (id_tipo_comprobante_retencion = " & idTipoComprobanteRetencion & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Obtiene Datos de un Registro
    Public Sub getTipo_Comprobante_Retencion(ByVal id_tipo_comprobante_retencion As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcr.id_tipo_comprobante_retencion, "
        query &= "tcr.des_tipo_comprobante_retencion, "
        query &= "tcr.se_incluye_en_libro_iva_ventas, "
        query &= "tcr.fk_id_plan_de_cuenta, "
        query &= "tcr.abrev_tipo_comprobante_retencion "
        query &= "FROM Tipos_Comprobantes_Retenciones AS tcr "
        query &= "WHERE tcr.id_tipo_comprobante_retencion = " & id_tipo_comprobante_retencion & " "
        conPostgreSQL.consultas(query)
        ' The fields below are read after closeConection, so this depends on consultas having kept
        ' the result in conPostgreSQL.
        conPostgreSQL.closeConection()
        ' Both ids go through obtenerNumeroNoNulo, and the text fields and the flag go through
        ' obtenerValorNoNulo. Every result is stored as a string.
        v_id_tipo_comprobante_retencion = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_comprobante_retencion"))
        v_des_tipo_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_retencion"))
        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_se_incluye_en_libro_iva_ventas = util.obtenerValorNoNulo(conPostgreSQL.getCampo("se_incluye_en_libro_iva_ventas"))
        v_abrev_tipo_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("abrev_tipo_comprobante_retencion"))
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Verifica si el registro existe
    Public Function esTipo_Comprobante_Retencion_Repetido(ByVal des As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Tipos_Comprobantes_Retenciones "
        ' Compares the whole description exactly, with quotes doubled as in guardar. Any returned
        ' row means the description is already in use.
        query &= "WHERE (des_tipo_comprobante_retencion = '" & Replace(des, "'", "''") & "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esTipo_Comprobante_Retencion_Repetido = False
        Else
            esTipo_Comprobante_Retencion_Repetido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function esTipo_Comprobante_Retencion_RepetidoActualizar(ByVal des As String, ByVal idTipo_Comprobante_Retencion As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Tipos_Comprobantes_Retenciones "
        query &= "WHERE (des_tipo_comprobante_retencion = '" & Replace(des, "'", "''") & "') "
        ' Leaves out the row being edited, so keeping a record's own description is not a repeat.
        ' For example, editing id 5 when only id 5 holds the text gives False; if id 7 holds it
        ' too, the result is True.
        query &= "AND (id_tipo_comprobante_retencion <> " & idTipo_Comprobante_Retencion & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esTipo_Comprobante_Retencion_RepetidoActualizar = False
        Else
            esTipo_Comprobante_Retencion_RepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function
    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Get de Variables
    Public Function getid_tipo_comprobante_retencion() As String
        ' The get methods return the stored strings as they are, including both ids, with no
        ' conversion.
        getid_tipo_comprobante_retencion = v_id_tipo_comprobante_retencion
    End Function
    Public Function getdes_tipo_comprobante_retencion() As String
        getdes_tipo_comprobante_retencion = v_des_tipo_comprobante_retencion
    End Function

    Public Function getse_incluye_en_libro_iva_ventas() As String
        getse_incluye_en_libro_iva_ventas = v_se_incluye_en_libro_iva_ventas
    End Function

    Public Function getabrev_tipo_comprobante_retencion() As String
        getabrev_tipo_comprobante_retencion = v_abrev_tipo_comprobante_retencion
    End Function

    Public Function getfk_id_plan_de_cuenta() As String
        getfk_id_plan_de_cuenta = v_fk_id_plan_de_cuenta
    End Function
    '########################################################################################
    '########################################################################################
    '########################################################################################
End Class
