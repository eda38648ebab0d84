' Reads and writes rows of productos_x_promociones, each linking a product id and a promotion id
' with a quantity, a net amount and an observation. The values are held as strings in private
' fields. Callers fill them through the set methods and then call guardarProducto_x_Promocion or
' actualizarProducto_x_Promocion, which turn them into literals of one SQL statement.
' getProducto_x_Promocion and the two existe methods work the other way and overwrite the fields
' from a query result. Every database method assigns a new clsConectarPostgreSQL to conPostgreSQL,
' a variable not declared in this class, opens it, runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsProducto_x_Promocion

#Region "Atributos"

    ''' <summary>
    ''' Every column read from a query passes through its obtenerValorNoNulo or obtenerNumeroNoNulo
    ''' before the result is stored in a field.
    ''' </summary>
    Private util As clsUtilidades

    ''' <summary>
    ''' getMensajedeError reads it and limpiarMensajedeError empties it; no other method in this
    ''' class writes it.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Each method rebuilds it from its first assignment, so it carries nothing from one call to
    ''' the next.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Row values are kept as text and converted to numbers only when a statement is built.
    ''' v_des_producto and v_des_promocion are filled only by queries, never by a setter.
    ''' </summary>
    Private v_obs_producto_x_promocion As String
    Private v_can_producto_x_promocion As String
    Private v_imp_neto_producto_x_promocion As String
    Private v_id_producto_x_promocion As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_fk_id_promocion As String
    Private v_des_promocion As String

#End Region

#Region "Constructores"

    Sub New()

        util = New clsUtilidades

    End Sub

#End Region

#Region "Metodos Sobrecargados"
    'Metodos Sobrecargados
    Public Sub nuevaProducto_x_Promocion()

        ' Clears the values that the insert and update write, but leaves both description fields
        ' as they were.
        v_id_producto_x_promocion = ""
        v_imp_neto_producto_x_promocion = ""
        v_can_producto_x_promocion = ""
        v_fk_id_producto = ""
        v_fk_id_promocion = ""
        v_obs_producto_x_promocion = ""

    End Sub

#End Region

#Region "Metodos Generales"

    ''' <summary>
    ''' Inserts one row without id_producto_x_promocion in the column list, leaving that column to
    ''' the database. The Boolean is whatever insercion returns.
    ''' </summary>
    Public Function guardarProducto_x_Promocion() As Boolean

        query = "INSERT INTO productos_x_promociones "

        query &= "(can_producto_x_promocion, "
        query &= "obs_producto_x_promocion, "
        query &= "imp_neto_producto_x_promocion, "
        query &= "fk_id_promocion, "
        query &= "fk_id_producto) "

        ' CDbl and CLng throw on empty or non-numeric text, so all four numeric setters must be
        ' called after nuevaProducto_x_Promocion. The numbers are written with a dot as decimal
        ' separator, whatever the current culture.
        query &= "VALUES (" & CDbl(v_can_producto_x_promocion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Doubling each single quote keeps the observation inside the SQL literal, for example
        ' it's becomes 'it''s'.
        query &= "'" & Replace(v_obs_producto_x_promocion, "'", "''") & "', "
        query &= CDbl(v_imp_neto_producto_x_promocion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' CLng accepts numeric text and rounds fractions, so "12.7" is written as 13; text that is
        ' not a number throws here.
        query &= CStr(CLng(v_fk_id_promocion)) & ", "
        query &= CStr(CLng(v_fk_id_producto)) & ") "

        ' The connection is opened only after the whole statement has been built, so a conversion
        ' error above happens before any connection exists.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        guardarProducto_x_Promocion = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Rewrites every editable column of the row with the given id from the fields. The fields must
    ''' therefore hold the complete wanted row, not only the changed values.
    ''' </summary>
    Public Function actualizarProducto_x_Promocion(ByVal idProducto_x_Promocion As Long) As Boolean

        query = "UPDATE productos_x_promociones "

        query &= "SET can_producto_x_promocion = " & CDbl(v_can_producto_x_promocion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "imp_neto_producto_x_promocion = " & CDbl(v_imp_neto_producto_x_promocion).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "obs_producto_x_promocion = '" & Replace(v_obs_producto_x_promocion, "'", "''") & "', "
        query &= "fk_id_producto = " & CStr(CLng(v_fk_id_producto)) & ", "
        query &= "fk_id_promocion = " & CStr(CLng(v_fk_id_promocion)) & " "

        query &= "WHERE (id_producto_x_promocion  = " & CStr(idProducto_x_Promocion) & ")"

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        actualizarProducto_x_Promocion = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

#End Region

#Region "Setter"

    Public Sub setimp_neto_producto_x_promocion(ByVal imp_neto_producto_x_promocion As String)

        v_imp_neto_producto_x_promocion = imp_neto_producto_x_promocion

    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)

        v_fk_id_producto = fk_id_producto

    End Sub

    Public Sub setcan_producto_x_promocion(ByVal can_producto_x_promocion As String)

        v_can_producto_x_promocion = can_producto_x_promocion

    End Sub

    Public Sub setfk_id_promocion(ByVal fk_id_promocion As String)

        v_fk_id_promocion = fk_id_promocion

    End Sub

    Public Sub setobs_producto_x_promocion(ByVal obs_producto_x_promocion As String)

        v_obs_producto_x_promocion = obs_producto_x_promocion

    End Sub

    Public Function getid_producto_x_promocion() As String

        getid_producto_x_promocion = v_id_producto_x_promocion

    End Function

    Public Function getdes_producto() As String

        getdes_producto = v_des_producto

    End Function

    Public Function getimp_neto_producto_x_promocion() As String

        getimp_neto_producto_x_promocion = v_imp_neto_producto_x_promocion

    End Function

    Public Function getcan_producto_x_promocion() As String

        getcan_producto_x_promocion = v_can_producto_x_promocion

    End Function

    Public Function getfk_id_producto() As String

        getfk_id_producto = v_fk_id_producto

    End Function

    Public Function getfk_id_promocion() As String

        getfk_id_promocion = v_fk_id_promocion

    End Function

    Public Function getdes_promocion() As String

        getdes_promocion = v_des_promocion

    End Function

    Public Function getobs_producto_x_promocion() As String

        getobs_producto_x_promocion = v_obs_producto_x_promocion

    End Function

    ''' <summary>
    ''' Inner joins with productos and promociones, so a link row whose product or promotion row is
    ''' absent returns nothing.
    ''' </summary>
    Public Sub getProducto_x_Promocion(idPP As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pp.id_producto_x_promocion, "
        query &= "p.des_producto, "
        query &= "pp.fk_id_producto, "
        query &= "pp.imp_neto_producto_x_promocion, "
        query &= "pp.can_producto_x_promocion, "
        query &= "pp.obs_producto_x_promocion, "
        query &= "pp.fk_id_promocion, "
        query &= "pro.des_promocion "
        query &= "FROM productos_x_promociones pp, "
        query &= "promociones pro, "
        query &= "productos p "
        query &= "WHERE pp.fk_id_producto = p.id_producto "
        query &= "And pp.fk_id_promocion = pro.id_promocion "
        query &= "And pp.id_producto_x_promocion = " & CStr(idPP) & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The columns are read after closeConection. Every field is replaced, including both
        ' descriptions, and the net amount goes through obtenerNumeroNoNulo instead of
        ' obtenerValorNoNulo.
        v_id_producto_x_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_x_promocion")))
        ' If a number comes back, CStr formats it in the current culture, so 1.5 is stored as
        ' "1,5" under a comma-decimal culture. CDbl reads it back with the same culture, and the
        ' InvariantCulture output writes 1.5 again.
        v_imp_neto_producto_x_promocion = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_producto_x_promocion")))
        v_can_producto_x_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_producto_x_promocion")))
        v_fk_id_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto")))
        v_fk_id_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_promocion")))
        v_des_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto")))
        v_des_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_promocion")))
        v_obs_producto_x_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_x_promocion")))

    End Sub

    Public Function eliminarProducto_x_Promocion(idPP As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_x_promociones "

        query &= "WHERE (id_producto_x_promocion = " & CStr(idPP) & ") "

        eliminarProducto_x_Promocion = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes every product link of one promotion in a single statement, matching on
    ''' fk_id_promocion instead of the row id.
    ''' </summary>
    Public Function eliminarProducto_x_Promocion_xIDPromocion(idProm As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM productos_x_promociones "

        query &= "WHERE (fk_id_promocion = " & CStr(idProm) & ") "

        eliminarProducto_x_Promocion_xIDPromocion = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Each argument left at 0 adds no condition, so with all three at 0 any row in the table gives
    ''' True. idProd and idProm must match, while idPP excludes that row. For example, idProd 5,
    ''' idProm 2 and idPP 9 ask whether product 5 is in promotion 2 in any row other than 9.
    ''' </summary>
    Public Function existeProducto_enProducto_x_Promocion(Optional idProd As Long = 0, Optional idProm As Long = 0, Optional idPP As Long = 0) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select "
        query &= "pp.imp_neto_producto_x_promocion, "
        query &= "pp.can_producto_x_promocion, "
        query &= "pp.fk_id_promocion "
        query &= "FROM productos_x_promociones pp "
        ' WHERE 1 = 1 lets each optional condition begin with And, whether or not an earlier one
        ' was added.
        query &= "WHERE 1 = 1  "

        If idProd <> 0 Then
            query &= "And (pp.fk_id_producto = " & CStr(idProd) & ") "
        End If

        If idProm <> 0 Then
            query &= "And (pp.fk_id_promocion = " & CStr(idProm) & ") "
        End If

        If idPP <> 0 Then
            query &= "And (pp.id_producto_x_promocion <> " & CStr(idPP) & ") "
        End If

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_enProducto_x_Promocion = False
        Else
            ' On a match, the promotion id, quantity and amount of the returned row overwrite the
            ' fields, and a later guardar or actualizar call will write them.
            v_fk_id_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_promocion")))
            v_can_producto_x_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_producto_x_promocion")))
            v_imp_neto_producto_x_promocion = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_producto_x_promocion")))
            existeProducto_enProducto_x_Promocion = True
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Looks for the product in any promotion whose date range touches today. A nonzero IDPromocion
    ''' leaves that promotion out of the search.
    ''' </summary>
    Public Function existeProducto_enPromocionVigente(ByVal IDProducto As Long, Optional ByVal IDPromocion As Long = 0) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select  "
        query &= "pp.fk_id_producto, "
        query &= "pp.imp_neto_producto_x_promocion, "
        query &= "pp.can_producto_x_promocion, "
        query &= "pro.des_promocion, "
        query &= "pp.obs_producto_x_promocion, "
        query &= "pp.fk_id_promocion "
        query &= "FROM productos_x_promociones pp, "
        query &= "promociones pro "
        query &= "WHERE pp.fk_id_promocion = pro.id_promocion "
        query &= "AND pp.fk_id_producto = " & CStr(IDProducto) & " "

        If IDPromocion <> 0 Then
            query &= "AND pp.fk_id_promocion <> " & CStr(IDPromocion) & " "
        End If

        ' A promotion overlaps today when it starts no later than 23:59:59 today and ends no
        ' earlier than 00:00:00 today. One that ended yesterday at 23:59:59 fails the second test,
        ' and one starting today at noon passes the first.
        Dim FehaHoraDesde As String = Format(DateTime.Now, "yyyy-MM-dd") & " 00:00:00"
        Dim FechaHoraHasta As String = Format(DateTime.Now, "yyyy-MM-dd") & " 23:59:59"

        query &= "And ((pro.ini_promocion <= '" & FechaHoraHasta & "') AND (pro.fin_promocion >= '" & FehaHoraDesde & "')) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_enPromocionVigente = False
        Else
            ' On a match these fields are overwritten. v_id_producto_x_promocion and
            ' v_des_producto keep their earlier values because the query does not return them.
            v_imp_neto_producto_x_promocion = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_neto_producto_x_promocion")))
            v_can_producto_x_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_producto_x_promocion")))
            v_fk_id_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto")))
            v_fk_id_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_promocion")))
            v_des_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_promocion")))
            v_obs_producto_x_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_producto_x_promocion")))
            existeProducto_enPromocionVigente = True
        End If

        conPostgreSQL.closeConection()

    End Function

#End Region

End Class
