''' <summary>
''' Holds one purchase-item imputation account (a description plus a group description and an order
''' number) and stores it in the Cuentas_Imputacion_Items_Compras table. Values are set through the
''' set methods, written by guardarCuenta_Imputacion_Item_Compra or
''' actualizarCuenta_Imputacion_Item_Compra, and read back by getCuenta_Imputacion_Item_Compra. The
''' Repetida checks compare descriptions, while the existe checks look up a row by id or look for
''' its use in Items_Comprobantes_Compras, and each of them writes MensajedeError for the caller to
''' show. Every database method opens and closes its own connection.
''' </summary>
Public Class clsCuenta_Imputacion_Items_Compras


    '-----------------------------------
    ' Atributos Privados.
    '-----------------------------------
    Private util As clsUtilidades
    ''' <summary>
    ''' setdes_cuenta_imputacion_item_compra writes this only when it is empty, so the first
    ''' validation message survives, while the lookup methods overwrite it.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Kept as strings: the order is converted with CLng when saving, and the id is converted to
    ''' Long when it is returned.
    ''' </summary>
    Private v_id_cuenta_imputacion_item_compra As String
    Private v_des_cuenta_imputacion_item_compra As String
    Private v_des_grupo_estado_resultado As String
    Private v_orden_grupo_estado_resultado As String

    '-----------------------------------
    ' Constructor de la Clase.
    '-----------------------------------
    Public Sub New()

        ' clases utilizadas
        util = New clsUtilidades()

    End Sub

    ''' <summary>
    ''' Resets every field; the order starts as "0" so that CLng in the save methods has a number
    ''' even when setorden_grupo_estado_resultado is never called.
    ''' </summary>
    Public Sub nuevaCuenta_Imputacion_Item_Compra()

        v_id_cuenta_imputacion_item_compra = ""
        v_des_cuenta_imputacion_item_compra = ""
        v_des_grupo_estado_resultado = ""
        v_orden_grupo_estado_resultado = "0"

    End Sub

    ''' <summary>
    ''' Inserts the current fields; the id column is not in the list, so this class supplies no id
    ''' for the new row.
    ''' </summary>
    Public Sub guardarCuenta_Imputacion_Item_Compra()

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

       ' Aca la conexion
        conPostgreSQL.openConection("")
        Try

        ' Armado del query de ingreso
        query = "INSERT INTO Cuentas_Imputacion_Items_Compras "
        query &= "(des_cuenta_imputacion_item_compra, "
        query &= "des_grupo_estado_resultado, "
        query &= "orden_grupo_estado_resultado) "
        ' Quotes are doubled inside each text value, so a description like O'Neil is written as
        ' 'O''Neil' and stays one literal.
        query &= "VALUES ('" & Replace(v_des_cuenta_imputacion_item_compra, "'", "''") & "', "
        query &= "'" & Replace(v_des_grupo_estado_resultado, "'", "''") & "', "
        ' CLng turns the order text into an integer literal, so "3" becomes 3; an empty or
        ' non-numeric value throws before the insert, and Finally still closes the connection.
        query &= CLng(v_orden_grupo_estado_resultado) & ") "

        ' Ejecucion del query de ingreso
        conPostgreSQL.insercion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Sub

    ' Manejo de errores
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    '--------------------------------------------------
    ' Set de atributos
    '--------------------------------------------------

    Public Function setdes_cuenta_imputacion_item_compra(des_cuenta_imputacion_item_compra As String) As Boolean

        ' An empty description is rejected: the stored value stays as it was, a message is set
        ' only if none is pending, and Exit Function returns the Boolean default, False. Any other
        ' text, even blanks only, is stored and returns True.
        If des_cuenta_imputacion_item_compra = "" Then
            If MensajedeError = "" Then MensajedeError = "Debe ingresar una Descripción !!"
            Exit Function

        Else
            v_des_cuenta_imputacion_item_compra = des_cuenta_imputacion_item_compra
        End If

        Return True

    End Function

    Public Sub setdes_grupo_estado_resultado(des_grupo_estado_resultado As String)

        v_des_grupo_estado_resultado = des_grupo_estado_resultado

    End Sub

    Public Sub setorden_grupo_estado_resultado(orden_grupo_estado_resultado As String)

        v_orden_grupo_estado_resultado = orden_grupo_estado_resultado

    End Sub

    ''' <summary>
    ''' Writes all three columns of the row given by the argument, using the same quoting and CLng
    ''' rules as the insert; the id field of the object is not used.
    ''' </summary>
    Public Sub actualizarCuenta_Imputacion_Item_Compra(id_cuenta_imputacion_item_compra As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' aca la conexion
        conPostgreSQL.openConection("")
        Try

        ' Armado del query de actualizacion
        query = "UPDATE Cuentas_Imputacion_Items_Compras "
        query &= "SET des_cuenta_imputacion_item_compra = '" & Replace(v_des_cuenta_imputacion_item_compra, "'", "''") & "', "
        query &= "des_grupo_estado_resultado = '" & Replace(v_des_grupo_estado_resultado, "'", "''") & "', "
        query &= "orden_grupo_estado_resultado = " & CLng(v_orden_grupo_estado_resultado) & " "
        query &= "WHERE (id_cuenta_imputacion_item_compra = " & id_cuenta_imputacion_item_compra & ")"

        ' Ejecucion del query de actualizacion
        conPostgreSQL.actualizacion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the row with the given id into the fields; the id and the order go through
    ''' obtenerNumeroNoNulo, the two texts through obtenerValorNoNulo.
    ''' </summary>
    Public Sub getCuenta_Imputacion_Item_Compra(id_cuenta_imputacion_item_compra As Long)


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' aca la conexion
        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT ciic.id_cuenta_imputacion_item_compra, "
        query &= "ciic.des_cuenta_imputacion_item_compra, "
        query &= "ciic.des_grupo_estado_resultado, "
        query &= "ciic.orden_grupo_estado_resultado  "
        query &= "FROM Cuentas_Imputacion_Items_Compras AS ciic "
        query &= "WHERE ciic.id_cuenta_imputacion_item_compra = " & id_cuenta_imputacion_item_compra & " "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_cuenta_imputacion_item_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cuenta_imputacion_item_compra"))

        v_des_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_compra"))

        v_des_grupo_estado_resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_grupo_estado_resultado"))

        v_orden_grupo_estado_resultado = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("orden_grupo_estado_resultado"))
    
    End Sub

    ''' <summary>
    ''' The string id is converted to Long on return, so it needs a numeric id loaded by
    ''' getCuenta_Imputacion_Item_Compra first.
    ''' </summary>
    Public Function getid_cuenta_imputacion_item_compra() As Long

        Return v_id_cuenta_imputacion_item_compra

    End Function

    Public Function getdes_cuenta_imputacion_item_compra() As String

        Return v_des_cuenta_imputacion_item_compra

    End Function

    Public Function getorden_grupo_estado_resultado() As String

        Return v_orden_grupo_estado_resultado

    End Function

    Public Function getdes_grupo_estado_resultado() As String

        Return v_des_grupo_estado_resultado

    End Function

    ''' <summary>
    ''' Matches with SQL = on the text exactly as passed in, with no trimming here. On a hit the
    ''' message is set; on a miss it is left alone.
    ''' </summary>
    Public Function esCuenta_Imputacion_Item_CompraRepetida(des_cuenta_imputacion_item_compra As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' aca la conexion
        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT * "
        query &= "FROM Cuentas_Imputacion_Items_Compras "
        query &= "WHERE (des_cuenta_imputacion_item_compra = '" & Replace(des_cuenta_imputacion_item_compra, "'", "''") & "')"

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)


        If conPostgreSQL.estaVacio() Then

            esCuenta_Imputacion_Item_CompraRepetida = False

        Else

            MensajedeError = "La Cuenta ya está cargada !!"

            esCuenta_Imputacion_Item_CompraRepetida = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The edit variant counts rows with the same description only when their id differs, so
    ''' renaming account 4 to its own current description returns False.
    ''' </summary>
    Public Function esCuenta_Imputacion_Item_CompraRepetidaActualizar(des_cuenta_imputacion_item_compra As String, id_cuenta_imputacion_item_compra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' aca la conexion
        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT * "
        query &= "FROM Cuentas_Imputacion_Items_Compras "
        query &= "WHERE (des_cuenta_imputacion_item_compra = '" & Replace(des_cuenta_imputacion_item_compra, "'", "''") & "') "
        query &= "AND (id_cuenta_imputacion_item_compra <> " & id_cuenta_imputacion_item_compra & ") "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)


        If conPostgreSQL.estaVacio() Then

            esCuenta_Imputacion_Item_CompraRepetidaActualizar = False

        Else

            MensajedeError = "La Cuenta ya está cargada !!"

            esCuenta_Imputacion_Item_CompraRepetidaActualizar = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes without looking at Items_Comprobantes_Compras. existeItem_en_Cuenta_Imputacion_Item_Compra
    ''' reports whether rows there still use this account.
    ''' </summary>
    Public Sub eliminarCuenta_Imputacion_Item_Compra(id_cuenta_imputacion_item_compra As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        ' aca la conexion
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Cuentas_Imputacion_Items_Compras "
        query &= "WHERE (id_cuenta_imputacion_item_compra = " & id_cuenta_imputacion_item_compra & ") "

        ' Ejecucion del query de eliminacion
        conPostgreSQL.eliminacion(query)


        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' True when any Items_Comprobantes_Compras row still points to this account. The error message is set
    ''' only in that case.
    ''' </summary>
    Public Function existeItem_en_Cuenta_Imputacion_Item_Compra(fk_id_cuenta_imputacion_item_compra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        ' aca la conexion
        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT * "
        query &= "FROM Items_Comprobantes_Compras "
        query &= "WHERE (fk_id_cuenta_imputacion_item_compra = " & fk_id_cuenta_imputacion_item_compra & ") "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then

            existeItem_en_Cuenta_Imputacion_Item_Compra = False

        Else

            MensajedeError = "Existen Items asociados a esta Cuenta !!"

            existeItem_en_Cuenta_Imputacion_Item_Compra = True

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Unlike the other checks, this one sets the message on a miss. On a hit only the description
    ''' field is refreshed; the id, group and order keep their previous values.
    ''' </summary>
    Public Function existeCuenta_Imputacion_Item_Compra(id_cuenta_imputacion_item_compra As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        ' aca la conexion
        conPostgreSQL.openConection("")

        ' Armado del query de busqueda
        query = "SELECT id_cuenta_imputacion_item_compra, "
        query &= "des_cuenta_imputacion_item_compra "
        query &= "FROM Cuentas_Imputacion_Items_Compras "
        query &= "WHERE (id_cuenta_imputacion_item_compra = " & id_cuenta_imputacion_item_compra & ") "

        ' Ejecucion del query de busqueda
        conPostgreSQL.consultas(query)


        If conPostgreSQL.estaVacio() Then
            ' Asigno el mensaje de error
            MensajedeError = "La zona seleccionada no existe !!"

            existeCuenta_Imputacion_Item_Compra = False

        Else

            existeCuenta_Imputacion_Item_Compra = True

            ' SETs de la clase q utiliza.
            v_des_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_compra"))

        End If

        conPostgreSQL.closeConection()

    End Function

End Class
