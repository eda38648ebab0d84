''' <summary>
''' Esta clase gestiona el Concepto de Orden de Compra del Proveedor de la aplicación
''' </summary>
Public Class clsConcepto_Orden_de_Compra_Proveedor

    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_id_concepto_orden_de_compra_proveedor As String
    Private v_des_concepto_orden_de_compra_proveedor As String

    ''' <summary>
    ''' Instancia la gestion de Conceptos de Ordenes de Compras del Proveedor
    ''' </summary>
    Public Sub New()
        util = New clsUtilidades
    End Sub


    ''' <summary>
    ''' Prepara los Atributos para crear un Nuevo Concepto de Orden de Compra del Proveedor a guardar
    ''' </summary>
    Public Sub nuevoConcepto_Orden_de_compra_proveedor()
        v_id_concepto_orden_de_compra_proveedor = ""
        v_des_concepto_orden_de_compra_proveedor = ""
    End Sub

    ''' <summary>
    ''' Guarda el Item de Concepto de Orden de Compra del Proveedor de la Aplicación
    ''' </summary>
    Public Function guardarConcepto_Orden_de_Compra_Proveedor() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO conceptos_ordenes_de_compras_proveedores " &
                "(des_concepto_orden_de_compra_proveedor) "
        ' Doubling each single quote keeps the SQL literal closed: Caja 'A' is sent as 'Caja
        ' ''A'''.
        query = query & "VALUES ('" & Replace(v_des_concepto_orden_de_compra_proveedor, "'", "''") & "') "
        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Devuelve el Mensaje de Error del Proceso de Gestion de Conceptos de Compra
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function


    ''' <summary>
    ''' Limpia el Mensaje de Error del Proceso de Gestion de Conceptos de Compra
    ''' </summary>
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Asigna el Concepto de Orden de Compra del Proveedor
    ''' </summary>
    Public Sub setdes_Concepto_Orden_de_Compra_Proveedor(ByVal des_Concepto_Orden_de_compra_proveedor As String)
        v_des_concepto_orden_de_compra_proveedor = des_Concepto_Orden_de_compra_proveedor
    End Sub

    ''' <summary>
    ''' Elimina el Concepto de Orden de Compra del Proveedor
    ''' </summary>
    ''' <param name="id_Concepto_Orden_de_compra_proveedor">NO PUEDEN EXISTIR PAGOS A ESTE CONCEPTO</param>
    Public Function eliminarConcepto_Orden_de_Compra_Proveedor(ByVal id_Concepto_Orden_de_compra_proveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM conceptos_ordenes_de_compras_proveedores "
        ' The id is a Long, so only digits and a sign reach the SQL text; for example, 42
        ' gives (id_Concepto_Orden_de_compra_proveedor = 42). PostgreSQL folds the unquoted
        ' mixed-case column name to lowercase, so it matches the column used by the other
        ' queries.
        query = query & "WHERE (id_Concepto_Orden_de_compra_proveedor = " & id_Concepto_Orden_de_compra_proveedor & ") "
        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Devuelve la Descripcion de un Concepto de Orden de Compra del Proveedor
    ''' </summary>
    Public Function getdes_concepto(ByVal id_Concepto_Orden_de_Compra_Proveedor As Long) As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT des_concepto_orden_de_compra_proveedor "
        query = query & "FROM conceptos_ordenes_de_compras_proveedores "
        query = query & "WHERE (id_concepto_orden_de_compra_proveedor = " & id_Concepto_Orden_de_Compra_Proveedor & ") "
        conPostgreSQL.consultas(query)
        ' The field is read before closeConection. A NULL description passes through
        ' obtenerValorNoNulo before CStr.
        Dim des_Concepto_Orden_de_compra_proveedor As String = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_Concepto_Orden_de_compra_proveedor")))
        conPostgreSQL.closeConection()
        Return des_Concepto_Orden_de_compra_proveedor
    End Function

    ''' <summary>
    ''' Determina si Existe o no el Concepto de Orden de Compra del Proveedor a Buscar
    ''' </summary>
    Public Function existeConcepto_Orden_de_Compra_Proveedor(ByVal id_Concepto_Orden_de_Compra_Proveedor As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_concepto_orden_de_compra_proveedor, "
        query = query & "des_concepto_orden_de_compra_proveedor "
        query = query & "FROM conceptos_ordenes_de_compras_proveedores "
        query = query & "WHERE (id_concepto_orden_de_compra_proveedor = " & id_Concepto_Orden_de_Compra_Proveedor & ") "
        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        ' Emptiness is tested before the connection is closed.
        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            resultado = True
            v_des_concepto_orden_de_compra_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_orden_de_compra_proveedor")))
        End If
        conPostgreSQL.closeConection()
        Return resultado
    End Function
End Class
