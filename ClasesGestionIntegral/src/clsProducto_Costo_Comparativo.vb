' Stores one product comparative-cost record as text fields, and reads and writes it in the
' productos_costos_comparativos table through a PostgreSQL connection object. Each database method
' creates its own conPostgreSQL connection, opens it and closes it before returning. The setters
' must run before guardarProductoCostoComparativo, because that method converts the amount and
' both keys with CDbl and CLng, and these throw on empty text. getProductoCostoComparativo fills
' every field, including the product and operator descriptions, which no setter provides.
Imports System
Imports ClasesConexionGestionIntegral

Public Class clsProducto_Costo_Comparativo

    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All values are kept as strings; once its setter has run, the date holds text in yyyy-MM-dd
    ''' HH:mm:ss form.
    ''' </summary>
    Private v_fec_producto_costo_comparativo As String
    Private v_imp_producto_costo_comparativo As String
    Private v_id_producto_costo_comparativo As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    Private v_fk_id_operario As String
    Private v_des_operario As String

    Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Clears the id, amount, date and both keys but leaves the two descriptions as they were.
    ''' Saving right after this, without calling the setters, throws when CDbl("") runs.
    ''' </summary>
    Public Sub nuevaProductoCostoComparativo()
        v_id_producto_costo_comparativo = ""
        v_imp_producto_costo_comparativo = ""
        v_fec_producto_costo_comparativo = ""
        v_fk_id_producto = ""
        v_fk_id_operario = ""
    End Sub

    ''' <summary>
    ''' Inserts the record, then stamps the product's last comparison date, using one connection for
    ''' both statements. If the insert fails, the connection is closed and False is returned without
    ''' touching productos. The result is the update's status, so a row can be inserted while the
    ''' method still returns False.
    ''' </summary>
    Public Function guardarProductoCostoComparativo() As Boolean
        query = "INSERT INTO productos_costos_comparativos "
        query = query & "(fec_producto_costo_comparativo, "
        query = query & "imp_producto_costo_comparativo, "
        query = query & "fk_id_operario, "
        query = query & "fk_id_producto) "
        query = query & "VALUES ('" & v_fec_producto_costo_comparativo & "', "
        ' Formats the amount with the invariant culture so the SQL always uses a dot as the
        ' decimal separator. For example, "12,5" parsed under a comma-decimal culture becomes 12.5
        ' and is written as "12.5".
        query = query & CDbl(v_imp_producto_costo_comparativo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_operario) & ", "
        query = query & CLng(v_fk_id_producto) & ") "

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim status As Boolean = conPostgreSQL.insercion(query)
        If Not status Then
            conPostgreSQL.closeConection()
            Return False
        End If

        ' Uses the local clock at save time, not the record's own date, so the two dates can
        ' differ.
        Dim fec_ult As String = Format(Now, "yyyy-MM-dd HH:mm:ss")

        query = "UPDATE productos "
        query = query & "SET fec_ult_producto_costo_comparativa = '" & fec_ult & "' "
        query = query & "WHERE (id_producto = " & CLng(v_fk_id_producto) & ")"

        status = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return status
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setimp_producto_costo_comparativo(ByVal imp_producto_costo_comparativo As String)
        v_imp_producto_costo_comparativo = imp_producto_costo_comparativo
    End Sub

    Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Sub setfec_producto_costo_comparativo(ByVal fec_producto_costo_comparativo As String)
        ' CDate parses with the current culture and throws on text that is not a date. The value
        ' is then reformatted so the insert always receives the same layout.
        v_fec_producto_costo_comparativo = Format(CDate(fec_producto_costo_comparativo), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Function getid_producto_costo_comparativo() As String
        Return v_id_producto_costo_comparativo
    End Function

    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    Public Function getimp_producto_costo_comparativo() As String
        Return v_imp_producto_costo_comparativo
    End Function

    Public Function getfec_producto_costo_comparativo() As String
        Return v_fec_producto_costo_comparativo
    End Function

    Public Function getfk_id_producto() As String
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        Return v_des_operario
    End Function

    ''' <summary>
    ''' Loads one record by id through an inner join with operarios and productos. A record whose
    ''' product or operator row is missing yields no result. The connection is closed before the
    ''' fields are read, so getCampo serves values the connection object kept from consultas.
    ''' </summary>
    Public Sub getProductoCostoComparativo(ByVal idPCC As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pcc.id_producto_costo_comparativo, "
        query = query & "p.des_producto, "
        query = query & "pcc.fk_id_producto, "
        query = query & "pcc.imp_producto_costo_comparativo, "
        query = query & "pcc.fec_producto_costo_comparativo, "
        query = query & "pcc.fk_id_operario, "
        query = query & "o.des_operario "
        query = query & "FROM productos_costos_comparativos pcc, "
        query = query & "operarios o, "
        query = query & "productos p "
        query = query & "WHERE pcc.fk_id_producto = p.id_producto "
        query = query & "AND pcc.fk_id_operario = o.id_operario "
        query = query & "AND pcc.id_producto_costo_comparativo = " & idPCC & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_producto_costo_comparativo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto_costo_comparativo"))
        ' The amount goes through the number helper while the other columns go through the text
        ' helper, so a null amount and a null text field may come back as different defaults.
        v_imp_producto_costo_comparativo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_producto_costo_comparativo"))
        v_fec_producto_costo_comparativo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_producto_costo_comparativo"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
    End Sub

    ''' <summary>
    ''' Deletes a single record by its id and passes back the status from eliminacion.
    ''' </summary>
    Public Function eliminarProductoCostoComparativo(ByVal idICC As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM productos_costos_comparativos "
        query = query & "WHERE (id_producto_costo_comparativo = " & idICC & ") "
        Dim status As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return status
    End Function


    ''' <summary>
    ''' Deletes every comparison row for the given product, whatever its date or operator.
    ''' </summary>
    Public Function eliminarProductoCostoComparativo_xIDProducto(ByVal idP As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM productos_costos_comparativos "
        query = query & "WHERE (fk_id_producto = " & idP & ") "
        Dim status As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return status
    End Function

    ''' <summary>
    ''' Returns True when at least one comparison row references the product. The result is assigned
    ''' to the function name, which is why the connection can still be closed afterwards.
    ''' </summary>
    Public Function existeProducto_enProductoCostoComparativo(ByVal idP As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM productos_costos_comparativos "
        query = query & "WHERE (fk_id_producto = " & idP & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_enProductoCostoComparativo = False
        Else
            existeProducto_enProductoCostoComparativo = True
        End If

        conPostgreSQL.closeConection()
    End Function

End Class
