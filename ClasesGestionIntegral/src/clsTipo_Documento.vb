''' <summary>
''' Holds one row of Tipos_Documentos as string fields and moves it to and from PostgreSQL: a
''' description, a code, the en_uso flag and a character count. Each database method opens a new
''' connection in conPostgreSQL and closes it before returning. The set methods fill the fields;
''' guardarTipo_Documento inserts them, and actualizarTipoDocumento writes them over a row chosen by
''' id. getTipoDocumento reloads a row into the same fields for the get methods.
''' esTipoDocumentoRepetido and esTipoDocumentoRepetidaActualizar report whether a description is
''' already used, the second ignoring the row being edited; eliminarTipoDocumento deletes by id.
''' </summary>
Public Class clsTipo_Documento

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Declaracion de Variables y Objetos
    Private util As clsUtilidades
    ''' <summary>
    ''' Holds the SQL of the latest call. Each database method starts it again with =.
    ''' </summary>
    Private query As String

    'Valores
    Private v_id_tipo_documento As String
    Private v_des_tipo_documento As String
    Private v_cod_tipo_documento As String
    ''' <summary>
    ''' Text that guardar and actualizar pass through CBool, so it must read as a Boolean; an empty
    ''' string throws InvalidCastException.
    ''' </summary>
    Private v_en_uso As String
    ''' <summary>
    ''' Stored as text. guardar and actualizar convert it with CDbl rather than CLng and write the
    ''' Double unquoted, so "11" is written as 11.
    ''' </summary>
    Private v_can_caracteres_tipo_documento As String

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
    Public Sub nuevoTipo_Documento()
        ' Clears all five fields, including the id. getid_tipo_documento then throws on CLng of
        ' the empty string until getTipoDocumento loads a row.
        v_id_tipo_documento = ""
        v_can_caracteres_tipo_documento = ""
        v_cod_tipo_documento = ""
        v_des_tipo_documento = ""
        v_en_uso = ""
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Guardar Registro
    Public Function guardarTipo_Documento() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' The connection is opened before the query text is built, and it is closed after
        ' insercion returns.
        conPostgreSQL.openConection("")
        query = "INSERT INTO Tipos_Documentos "
        query &= "(des_tipo_documento, "
        query &= "cod_tipo_documento, "
        query &= "en_uso, "
        query &= "can_caracteres_tipo_documento) "
        ' Single quotes are doubled, so text such as A'B is written as 'A''B' and stays inside its
        ' literal.
        query &= "VALUES ('" & Replace(v_des_tipo_documento, "'", "''") & "', "
        query &= "'" & Replace(v_cod_tipo_documento, "'", "''") & "', "
        ' CBool concatenated into the text gives True or False. In quotes, PostgreSQL accepts
        ' either as a boolean.
        query &= "'" & CBool(v_en_uso) & "', "
        query &= CDbl(v_can_caracteres_tipo_documento) & ") "
        ' The Boolean from insercion becomes the result.
        guardarTipo_Documento = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Setea Variables
    Public Sub setcan_caracteres_tipo_documento(ByVal can_caracteres_tipo_documento As String)
        v_can_caracteres_tipo_documento = can_caracteres_tipo_documento
    End Sub

    Public Sub setcod_tipo_documento(ByVal cod_tipo_documento As String)
        v_cod_tipo_documento = cod_tipo_documento
    End Sub

    Public Sub setdes_tipo_documento(ByVal des_tipo_documento As String)
        v_des_tipo_documento = des_tipo_documento
    End Sub

    Public Sub seten_uso(ByVal en_uso As String)
        v_en_uso = en_uso
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Actualizar Registro
    Public Sub actualizarTipoDocumento(ByVal idTipoDocumento As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Tipos_Documentos "
        ' Every editable column is overwritten from the current fields, so all four setters'
        ' values must be valid. The target row comes from the idTipoDocumento argument.
        query &= "SET des_tipo_documento = '" & Replace(v_des_tipo_documento, "'", "''") & "', "
        query &= "cod_tipo_documento = '" & Replace(v_cod_tipo_documento, "'", "''") & "', "
        ' The count goes through CDbl here, the same as in guardar, and is written without quotes.
        query &= "can_caracteres_tipo_documento = " & CDbl(v_can_caracteres_tipo_documento) & ", "
        query &= "en_uso = '" & CBool(v_en_uso) & "' "
        query &= "WHERE (id_tipo_documento = " & idTipoDocumento & ")"
        ' This Sub does not return the result of actualizacion.
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Obtiene Datos de un Registro
    Public Sub getTipoDocumento(ByVal idTipoDocumento As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT td.id_tipo_documento, "
        query &= "td.des_tipo_documento, "
        query &= "td.cod_tipo_documento, "
        query &= "td.en_uso, "
        query &= "td.can_caracteres_tipo_documento "
        query &= "FROM Tipos_Documentos AS td "
        query &= "WHERE td.id_tipo_documento = " & idTipoDocumento & " "
        conPostgreSQL.consultas(query)
        ' The fields below are read after closeConection, so this depends on consultas having kept
        ' the result in conPostgreSQL.
        conPostgreSQL.closeConection()
        ' The id and the character count go through obtenerNumeroNoNulo; the text fields and
        ' en_uso go through obtenerValorNoNulo.
        v_id_tipo_documento = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_documento"))
        v_des_tipo_documento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_documento"))
        v_cod_tipo_documento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_tipo_documento"))
        v_en_uso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_uso"))
        v_can_caracteres_tipo_documento = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("can_caracteres_tipo_documento"))
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Get de Variables
    Public Function getid_tipo_documento() As Long
        ' CLng throws InvalidCastException if the id is still empty, as after nuevoTipo_Documento.
        getid_tipo_documento = CLng(v_id_tipo_documento)
    End Function

    Public Function getdes_tipo_documento() As String
        getdes_tipo_documento = v_des_tipo_documento
    End Function

    Public Function getcod_tipo_documento() As String
        getcod_tipo_documento = v_cod_tipo_documento
    End Function

    Public Function geten_uso() As String
        geten_uso = v_en_uso
    End Function

    Public Function getcan_caracteres_tipo_documento() As String
        ' Returns the count as text, without the CDbl that guardar applies.
        getcan_caracteres_tipo_documento = v_can_caracteres_tipo_documento
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Verifica si el registro existe
    Public Function esTipoDocumentoRepetido(ByVal des As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Tipos_Documentos "
        ' Any row with exactly this description makes the result True.
        query &= "WHERE (des_tipo_documento = '" & Replace(des, "'", "''") & "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esTipoDocumentoRepetido = False
        Else
            esTipoDocumentoRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function esTipoDocumentoRepetidaActualizar(ByVal des As String, ByVal id_tipo_documento As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Tipos_Documentos "
        query &= "WHERE (des_tipo_documento = '" & Replace(des, "'", "''") & "') "
        ' Leaves out the edited row itself. For example, saving id 3 with the description only id
        ' 3 holds gives False; if id 8 holds it too, the result is True.
        query &= "AND (id_tipo_documento <> " & id_tipo_documento & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esTipoDocumentoRepetidaActualizar = False
        Else
            esTipoDocumentoRepetidaActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    '########################################################################################
    '########################################################################################
    '########################################################################################
    'Elimina un Registro
    Public Sub eliminarTipoDocumento(ByVal id_tipo_documento As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        ' PostgreSQL folds unquoted identifiers to lower case, so tipos_documentos names the same
        ' table as Tipos_Documentos in the other queries.
        query &= "FROM tipos_documentos "
        query &= "WHERE (id_tipo_documento = " & id_tipo_documento & ") "
        ' The result of eliminacion is not passed back, because this method is a Sub.
        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub

    '########################################################################################
    '########################################################################################
    '########################################################################################
End Class
