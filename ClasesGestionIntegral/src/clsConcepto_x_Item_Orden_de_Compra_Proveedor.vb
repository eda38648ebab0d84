''' <summary>
''' Esta clase gestiona los conceptos de los items necesarios en una orden de compra de proveedores por el negocio
''' </summary>
Public Class clsConcepto_x_Item_Orden_de_Compra_Proveedor
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_id_concepto_x_item_orden_de_compra_proveedor As String
    Private v_fk_id_item_orden_de_compra_proveedor As String
    Private v_fk_id_concepto_orden_de_compra_proveedor As String
    Private v_des_concepto_orden_de_compra_proveedor As String

    ''' <summary>
    ''' Instancia la Gestion de Concepto del Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Prepara los Atributos para gestionar un Nuevo Concepto de Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Sub nuevoConcepto_x_Item_orden_de_compra_proveedor()
        v_id_concepto_x_item_orden_de_compra_proveedor = ""
        v_des_concepto_orden_de_compra_proveedor = ""
        v_fk_id_concepto_orden_de_compra_proveedor = ""
        v_fk_id_item_orden_de_compra_proveedor = ""
    End Sub

    ''' <summary>
    ''' Guarda el Concepto del Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Function guardarConcepto_x_Item_orden_de_compra_proveedor() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Conceptos_x_Items_Ordenes_de_Compras_Proveedores "
        query = query & "(fk_id_concepto_orden_de_compra_proveedor, "
        query = query & "fk_id_item_orden_de_compra_proveedor) "
        ' CLng again ensures that only digits and a sign are concatenated into the statement.
        query = query & "VALUES (" & CLng(v_fk_id_concepto_orden_de_compra_proveedor) & ", "
        query = query & CLng(v_fk_id_item_orden_de_compra_proveedor) & ") "
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Devuelve el Mensaje de Error del Proceso de Gestion del Concepto de Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    ''' <summary>
    ''' Limpia el Mensaje de Error de la Gestion del Concepto del Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Asigna el Campo Foraneo a la Tabla de Concepto de Orden de Compra del Proveedor
    ''' </summary>
    Public Sub setfk_id_concepto_orden_de_compra_proveedor(ByVal fk_id_concepto_orden_de_compra_proveedor As String)
        ' CStr(CLng(...)) normalises the text and fails early: "0042" is stored as "42",
        ' "12.6" is rounded to "13", and non-numeric text throws here rather than at save
        ' time.
        v_fk_id_concepto_orden_de_compra_proveedor = CStr(CLng(fk_id_concepto_orden_de_compra_proveedor))
    End Sub

    ''' <summary>
    ''' Asigna el Campo Foraneo del Identificador del Item de Orden de Compra del proveedor
    ''' </summary>
    Public Sub setfk_id_item_orden_de_compra_proveedor(ByVal fk_id_item_orden_de_compra_proveedor As String)
        v_fk_id_item_orden_de_compra_proveedor = CStr(CLng(fk_id_item_orden_de_compra_proveedor))
    End Sub

    ''' <summary>
    ''' Toma el Identificador del Concepto del Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Sub getConcepto_x_Item_Orden_de_Compra_Proveedor(ByVal id_concepto_x_item_orden_de_compra_proveedor As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cioc.id_concepto_x_item_orden_de_compra_proveedor, "
        query = query & "cioc.fk_id_concepto_orden_de_compra_proveedor, "
        query = query & "cioc.fk_id_item_orden_de_compra_proveedor, "
        query = query & "coc.des_concepto_orden_de_compra_proveedor "
        query = query & "FROM Conceptos_x_Items_Ordenes_de_Compras_Proveedores AS cioc, "
        query = query & "Conceptos_Ordenes_de_Compras_Proveedores AS coc "
        query = query & "WHERE cioc.fk_id_concepto_orden_de_compra_proveedor = coc.id_concepto_orden_de_compra_proveedor "
        query = query & "AND cioc.id_concepto_x_item_orden_de_compra_proveedor = " & id_concepto_x_item_orden_de_compra_proveedor & " "
        conPostgreSQL.consultas(query)
        ' The connection is closed before the fields are read, so the values come from the
        ' result kept inside conPostgreSQL.
        conPostgreSQL.closeConection()
        v_id_concepto_x_item_orden_de_compra_proveedor = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_concepto_x_item_orden_de_compra_proveedor")))
        v_fk_id_concepto_orden_de_compra_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_orden_de_compra_proveedor")))
        v_fk_id_item_orden_de_compra_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_orden_de_compra_proveedor")))
        v_des_concepto_orden_de_compra_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_orden_de_compra_proveedor")))
    End Sub

    ''' <summary>
    ''' Existe o no el Concepto del Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Function existeConcepto_x_Item_orden_de_compra_proveedor(ByVal id_item_orden_de_compra_proveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cioc.id_concepto_x_item_orden_de_compra_proveedor, "
        query = query & "cioc.fk_id_concepto_orden_de_compra_proveedor, "
        query = query & "coc.des_concepto_orden_de_compra_proveedor "
        query = query & "FROM Conceptos_x_Items_Ordenes_de_Compras_Proveedores AS cioc, "
        query = query & "Conceptos_Ordenes_de_Compras_Proveedores AS coc "
        query = query & "WHERE cioc.fk_id_concepto_orden_de_compra_proveedor = coc.id_concepto_orden_de_compra_proveedor "
        query = query & "AND cioc.fk_id_item_orden_de_compra_proveedor = " & id_item_orden_de_compra_proveedor & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' Emptiness is read from the kept result after the connection has closed.
        If conPostgreSQL.estaVacio() Then
            Return False
        Else
            v_fk_id_concepto_orden_de_compra_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_orden_de_compra_proveedor")))
            v_des_concepto_orden_de_compra_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_orden_de_compra_proveedor")))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Devuelve el idcentificador del Concepto de Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Function getid_concepto_x_item_orden_de_compra_proveedor() As Long
        Return CLng(v_id_concepto_x_item_orden_de_compra_proveedor)
    End Function

    ''' <summary>
    ''' Devuelve la Descripcion del Concepto de Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Function getdes_concepto_orden_de_compra_proveedor() As String
        Return v_des_concepto_orden_de_compra_proveedor
    End Function

    ''' <summary>
    ''' Devuelve el identificador del Concepto de Orden de Compra del Proveedor
    ''' </summary>
    Public Function getfk_id_concepto_orden_de_compra_proveedor() As Long
        Return CLng(v_fk_id_concepto_orden_de_compra_proveedor)
    End Function

    ''' <summary>
    ''' Devuelve el identificador del Item de Orden de Compra del Proveedor
    ''' </summary>
    Public Function getfk_id_item_orden_de_compra_proveedor() As Long
        Return CLng(v_fk_id_item_orden_de_compra_proveedor)
    End Function

    ''' <summary>
    ''' Elimina el Concepto relacionado con un item de orden de Compra del proveedor
    ''' </summary>
    ''' <param name="iditem_orden_de_compra_proveedor">PUEDEN EXISTIR PAGOS PARCIALES PARA ESTA FACTURA, DEPURE ESTOS ANTES DE ELIMINAR</param>
    Public Function eliminarConcepto_x_Item_orden_de_compra_proveedor(ByVal iditem_orden_de_compra_proveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Conceptos_x_Items_Ordenes_de_Compras_Proveedores "
        ' The Long argument turns into plain digits in the WHERE clause; for example, 7 gives
        ' (fk_id_item_orden_de_compra_proveedor = 7).
        query = query & "WHERE (fk_id_item_orden_de_compra_proveedor = " & iditem_orden_de_compra_proveedor & ") "
        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

End Class
