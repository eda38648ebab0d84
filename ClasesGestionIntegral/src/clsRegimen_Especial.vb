' Loads, saves, updates and deletes one row of regimenes_especiales, which ties a code and a
' description to a plan de cuenta, an impuesto de compra and a tipo de régimen de compra by their
' ids. A caller either fills the values with the set methods and calls guardarRegimenEspecial or
' actualizarRegimenEspecial, or loads a row with getRegimen_Especial and reads it through the get
' methods. The existe methods answer duplicate and usage questions as separate queries. Every
' database method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it, runs one
' statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsRegimen_Especial

#Region "VARIABLES PRIVADAS"
    Private util As clsUtilidades
    Private MensajedeError, query As String
    ''' <summary>
    ''' Ids are stored as strings and converted with CLng when a query is built or a getter returns
    ''' them. The des_ values and v_cod_plan_de_cuenta are filled only by getRegimen_Especial.
    ''' </summary>
    Private v_id_regimen_especial, v_cod_regimen_especial, v_des_regimen_especial As String
    Private v_fk_id_impuesto_compra, v_des_impuesto_compra As String
    Private v_fk_id_tipo_regimen_compra, v_des_tipo_regimen_compra As String
    Private v_fk_id_plan_de_cuenta As String
    Private v_des_plan_de_cuenta As String
    Private v_cod_plan_de_cuenta As String
#End Region

#Region "CONSTRUCTOR"
    Sub New()
        util = New clsUtilidades
    End Sub
#End Region

#Region "METODOS PUBLICOS"
    ''' <summary>
    ''' Resets the six values that guardarRegimenEspecial and actualizarRegimenEspecial write. The
    ''' descriptive values filled by getRegimen_Especial keep whatever they held before.
    ''' </summary>
    Public Sub nuevoRegimenEspecial()
        v_id_regimen_especial = ""
        v_cod_regimen_especial = ""
        v_fk_id_impuesto_compra = ""
        v_fk_id_tipo_regimen_compra = ""
        v_des_regimen_especial = ""
        v_fk_id_plan_de_cuenta = ""
    End Sub

    ''' <summary>
    ''' Duplicates are not checked here, since existeRegimen_Especial answers that separately.
    ''' Nothing is returned to the caller.
    ''' </summary>
    Public Sub guardarRegimenEspecial()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO regimenes_especiales "
        query += "(cod_regimen_especial, "
        query += "des_regimen_especial, "
        query += "fk_id_plan_de_cuenta, "
        query += "fk_id_impuesto_compra, "
        query += "fk_id_tipo_regimen_compra) "
        ' Text values get their single quotes doubled. For example, the description Ley 'A'
        ' becomes the literal 'Ley ''A'''.
        query += "VALUES ('" & Replace(v_cod_regimen_especial, "'", "''") & "', "
        query += "'" & Replace(v_des_regimen_especial, "'", "''") & "', "
        ' All three ids must have been set to numeric strings. After nuevoRegimenEspecial they are
        ' empty, and CLng raises InvalidCastException.
        query += CLng(v_fk_id_plan_de_cuenta) & ", "
        query += CLng(v_fk_id_impuesto_compra) & ", "
        query += CLng(v_fk_id_tipo_regimen_compra) & ") "
        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' Rewrites every editable column of the row with the given id. The id comes from the argument,
    ''' not from v_id_regimen_especial.
    ''' </summary>
    Public Sub actualizarRegimenEspecial(ByVal idRegimenEspecial As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE regimenes_especiales "
        query += "SET cod_regimen_especial = '" & Replace(v_cod_regimen_especial, "'", "''") & "', "
        query += "des_regimen_especial = '" & Replace(v_des_regimen_especial, "'", "''") & "', "
        query += "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        query += "fk_id_tipo_regimen_compra = " & CLng(v_fk_id_tipo_regimen_compra) & ", "
        query += "fk_id_impuesto_compra = " & CLng(v_fk_id_impuesto_compra) & " "
        query += "WHERE (id_regimen_especial = " & idRegimenEspecial & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_regimen_especial(ByVal des_regimen_especial As String)
        v_des_regimen_especial = des_regimen_especial
    End Sub

    Public Sub setcod_regimen_especial(ByVal cod_regimen_especial As String)
        v_cod_regimen_especial = cod_regimen_especial
    End Sub

    Public Sub setfk_id_impuesto_compra(ByVal fk_id_impuesto_compra As String)
        v_fk_id_impuesto_compra = fk_id_impuesto_compra
    End Sub

    Public Sub setfk_id_tipo_regimen_compra(ByVal fk_id_tipo_regimen_compra As String)
        v_fk_id_tipo_regimen_compra = fk_id_tipo_regimen_compra
    End Sub

    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    Public Sub getRegimen_Especial(ByVal idRegimen_Especial As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "re.id_regimen_especial, "
        query += "re.cod_regimen_especial, "
        query += "re.des_regimen_especial, "
        query += "re.fk_id_impuesto_compra, "
        query += "ic.des_impuesto_compra, "
        query += "re.fk_id_tipo_regimen_compra, "
        query += "trc.des_tipo_regimen_compra, "
        query += "re.fk_id_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta, "
        query += "pc.cod_plan_de_cuenta  "
        ' The tables are joined in the WHERE clause, which acts as an inner join. If the row's
        ' plan de cuenta, impuesto or tipo de régimen has no matching row, the query returns
        ' nothing.
        query += "FROM regimenes_especiales AS re, "
        query += "planes_de_cuentas AS pc, "
        query += "impuestos_compras AS ic, "
        query += "tipos_regimenes_compras AS trc "
        query += "WHERE re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND re.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND re.fk_id_tipo_regimen_compra = trc.id_tipo_regimen_compra "
        query += "AND re.id_regimen_especial = " & idRegimen_Especial & " "
        conPostgreSQL.consultas(query)
        ' The values are read after closeConection, so this relies on consultas keeping the
        ' fetched row available.
        conPostgreSQL.closeConection()
        ' Only the id goes through obtenerNumeroNoNulo. The foreign keys keep whatever
        ' obtenerValorNoNulo returns and are converted later by CLng in the getters.
        v_id_regimen_especial = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_regimen_especial"))
        v_cod_regimen_especial = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_regimen_especial"))
        v_des_regimen_especial = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_regimen_especial"))
        v_fk_id_impuesto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_impuesto_compra"))
        v_des_impuesto_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_impuesto_compra"))
        v_fk_id_tipo_regimen_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_regimen_compra"))
        v_des_tipo_regimen_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_regimen_compra"))
        v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))
    End Sub

    ''' <summary>
    ''' CLng raises InvalidCastException if the value is empty, as it is after nuevoRegimenEspecial
    ''' and before any load or set. The same holds for the other getters that return Long.
    ''' </summary>
    Public Function getfk_id_plan_de_cuenta() As Long
        Return CLng(v_fk_id_plan_de_cuenta)
    End Function

    Public Function getcod_plan_de_cuenta() As String
        Return v_cod_plan_de_cuenta
    End Function

    Public Function getdes_plan_de_cuenta() As String
        Return v_des_plan_de_cuenta
    End Function

    Public Function getid_regimen_especial() As Long
        Return CLng(v_id_regimen_especial)
    End Function

    Public Function getcod_regimen_especial() As String
        Return v_cod_regimen_especial
    End Function

    Public Function getfk_id_impuesto_compra() As Long
        Return CLng(v_fk_id_impuesto_compra)
    End Function

    Public Function getdes_impuesto_compra() As String
        Return v_des_impuesto_compra
    End Function

    Public Function getfk_id_tipo_regimen_compra() As Long
        Return CLng(v_fk_id_tipo_regimen_compra)
    End Function

    Public Function getdes_tipo_regimen_compra() As String
        Return v_des_tipo_regimen_compra
    End Function

    Public Function getdes_regimen_especial() As String
        Return v_des_regimen_especial
    End Function

    ''' <summary>
    ''' Returns True when any row already has this code or this description, so a repeat of either
    ''' one counts as a duplicate.
    ''' </summary>
    Public Function existeRegimen_Especial(ByVal cod As String, ByVal des As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT re.id_regimen_especial "
        query += "FROM regimenes_especiales AS re "
        query += "WHERE (re.cod_regimen_especial = '" & Replace(cod, "'", "''") & "') "
        query += "OR (re.des_regimen_especial = '" & Replace(des, "'", "''") & "') "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            existeRegimen_Especial = False
        Else
            existeRegimen_Especial = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Runs the same test as existeRegimen_Especial but leaves out the row being edited. If row 5
    ''' keeps its own code A, row 5 is skipped and the answer is False, while another row with code
    ''' A gives True. The inner parentheses group the OR before the AND.
    ''' </summary>
    Public Function existeRegimen_Especial_Actualizar(ByVal cod As String, ByVal des As String, ByVal idRegEsp As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT re.id_regimen_especial "
        query += "FROM regimenes_especiales AS re "
        query += "WHERE ((re.cod_regimen_especial = '" & Replace(cod, "'", "''") & "') "
        query += "OR (re.des_regimen_especial = '" & Replace(des, "'", "''") & "')) "
        query += "AND (re.id_regimen_especial <> " & idRegEsp & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            existeRegimen_Especial_Actualizar = False
        Else
            existeRegimen_Especial_Actualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    Public Function eliminarRegimenEspecial(ByVal idRegimenEspecial As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM regimenes_especiales "
        query += "WHERE (id_regimen_especial = " & idRegimenEspecial & ") "
        eliminarRegimenEspecial = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when at least one régimen especial points to this impuesto de compra. SELECT *
    ''' is used only to see whether the result is empty.
    ''' </summary>
    Public Function existeImpuesto_en_RegimenEspecial(ByVal idImpuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM regimenes_especiales "
        query += "WHERE (fk_id_impuesto_compra = " & idImpuesto & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            existeImpuesto_en_RegimenEspecial = False
        Else
            existeImpuesto_en_RegimenEspecial = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Runs the same test for a tipo de régimen de compra, telling whether any régimen especial
    ''' still refers to it.
    ''' </summary>
    Public Function existeTipoRegimenCompra_en_RegimenEspecial(ByVal idTipoRegimenCompra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM regimenes_especiales "
        query += "WHERE (fk_id_tipo_regimen_compra = " & idTipoRegimenCompra & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = True Then
            existeTipoRegimenCompra_en_RegimenEspecial = False
        Else
            existeTipoRegimenCompra_en_RegimenEspecial = True
        End If
        conPostgreSQL.closeConection()
    End Function
#End Region

End Class
