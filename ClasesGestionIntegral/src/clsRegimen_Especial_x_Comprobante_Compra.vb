' Reads and writes rows of regimenes_especiales_x_comprobantes_compras, each of which ties a
' special regime and an amount to a purchase voucher. The values are held as strings in four
' fields. The setters or getregimen_especial_x_comprobante_compra fill them,
' guardarRegimen_Especial_x_Comprobante_Compra turns them into an INSERT, and the typed getters
' convert them back. Every database method assigns a new clsConectarPostgreSQL to conPostgreSQL, a
' variable declared outside this class, then opens it, runs one statement and closes it. Deletion
' works per voucher, and existeRegimenEspecial_en_Item checks whether any voucher references a
' regime.
Imports ClasesConexionGestionIntegral

Public Class clsRegimen_Especial_x_Comprobante_Compra

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' Kept as strings so that an empty value means unset; CLng and CDbl run only at insert time or
    ''' in the getters, where an empty string raises InvalidCastException.
    ''' </summary>
    Dim v_id_regimen_especial_x_comprobante_compra As String
    Dim v_imp_regimen_especial_x_comprobante_compra As String
    Dim v_fk_id_comprobante_compra As String
    Dim v_fk_id_regimen_especial As String

    ''' <summary>
    ''' Resets every field to empty, so an insert fails on conversion until the amount and both
    ''' foreign keys have been set again.
    ''' </summary>
    Sub nuevoregimen_especial_x_comprobante_compra()
        v_id_regimen_especial_x_comprobante_compra = ""
        v_fk_id_comprobante_compra = ""
        v_fk_id_regimen_especial = ""
        v_imp_regimen_especial_x_comprobante_compra = ""
    End Sub

    ''' <summary>
    ''' Inserts one row without listing the id column, so the id is left to the database and is
    ''' never written back into the id field.
    ''' </summary>
    Function guardarRegimen_Especial_x_Comprobante_Compra() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        Try
            query = "INSERT INTO regimenes_especiales_x_comprobantes_compras "
            query += "(imp_regimen_especial_x_comprobante_compra, "
            query += "fk_id_comprobante_compra, "
            query += "fk_id_regimen_especial) "
            ' CDbl parses with the current culture and ToString(InvariantCulture) always writes a
            ' dot, so under a comma-decimal culture "1234,5" becomes the SQL literal 1234.5 rather
            ' than two comma-separated values.
            query += "VALUES (" & CDbl(v_imp_regimen_especial_x_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
            ' Both keys pass through CLng, so only integers reach the SQL text; an empty or
            ' non-numeric key throws before insercion runs, and Finally still closes the
            ' connection.
            query += CLng(v_fk_id_comprobante_compra) & ", "
            query += CLng(v_fk_id_regimen_especial) & ") "
            guardarRegimen_Especial_x_Comprobante_Compra = conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_comprobante_compra(ByVal fk_id_comprobante_compra As String)
        v_fk_id_comprobante_compra = fk_id_comprobante_compra
    End Sub

    Public Sub setfk_id_regimen_especial(ByVal fk_id_regimen_especial As String)
        v_fk_id_regimen_especial = fk_id_regimen_especial
    End Sub

    Public Sub setimp_regimen_especial_x_comprobante_compra(ByVal imp_regimen_especial_x_comprobante_compra As String)
        v_imp_regimen_especial_x_comprobante_compra = imp_regimen_especial_x_comprobante_compra
    End Sub

    ''' <summary>
    ''' The argument is the link's own id, not the regime's. Inner joins drop
    ''' any row whose regime lacks a matching tax or regime type.
    ''' </summary>
    Sub getregimen_especial_x_comprobante_compra(ByVal idregimen_especial_x_comprobante_compra As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "rexcc.id_regimen_especial_x_comprobante_compra, "
        query += "rexcc.imp_regimen_especial_x_comprobante_compra, "
        query += "rexcc.fk_id_comprobante_compra, "
        query += "rexcc.fk_id_regimen_especial, "
        query += "re.cod_regimen_especial, "
        query += "re.des_regimen_especial, "
        query += "re.fk_id_impuesto_compra, "
        query += "ic.des_impuesto_compra, "
        query += "re.fk_id_tipo_regimen_compra, "
        query += "trc.des_tipo_regimen_compra "
        query += "FROM regimenes_especiales_x_comprobantes_compras AS rexcc, "
        query += "regimenes_especiales AS re, "
        query += "impuestos_compras AS ic, "
        query += "tipos_regimenes_compras AS trc "

        query += "WHERE rexcc.fk_id_regimen_especial = re.id_regimen_especial "
        query += "AND re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND re.fk_id_tipo_regimen_compra = trc.id_tipo_regimen_compra "
        ' Only this condition picks the row; the other three join the regime, its tax and its
        ' regime type, whose descriptive columns are selected but never stored in any field.
        query += "AND rexcc.id_regimen_especial_x_comprobante_compra = " & CStr(idregimen_especial_x_comprobante_compra) & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The id and the amount go through obtenerNumeroNoNulo, while the two keys go through
        ' obtenerValorNoNulo.
        v_id_regimen_especial_x_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_regimen_especial_x_comprobante_compra"))
        v_fk_id_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
        v_fk_id_regimen_especial = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_regimen_especial"))
        v_imp_regimen_especial_x_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_regimen_especial_x_comprobante_compra"))
    End Sub

    ''' <summary>
    ''' Applies CLng to the stored string, so it throws if no row was loaded; after guardar the id
    ''' is still empty because the insert does not record it.
    ''' </summary>
    Function getid_regimen_especial_x_comprobante_compra() As Long
        Return CLng(v_id_regimen_especial_x_comprobante_compra)
    End Function

    ''' <summary>
    ''' Returns the voucher key as the raw string, while the regime key getter below converts its
    ''' value to Long.
    ''' </summary>
    Function getfk_id_comprobante_compra() As String
        Return v_fk_id_comprobante_compra
    End Function

    Function getfk_id_regimen_especial() As Long
        Return CLng(v_fk_id_regimen_especial)
    End Function

    Function getimp_regimen_especial_x_comprobante_compra() As String
        Return v_imp_regimen_especial_x_comprobante_compra
    End Function

    ''' <summary>
    ''' The argument is a voucher id, not a link id: a single statement deletes every regime row of
    ''' that voucher, and the result is whatever eliminacion reports.
    ''' </summary>
    Function eliminarRegimen_Especial_x_Comprobante_Compra(ByVal idcomprobante_compra As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM regimenes_especiales_x_comprobantes_compras "
        query += "WHERE (fk_id_comprobante_compra = " & CStr(idcomprobante_compra) & ") "

        eliminarRegimen_Especial_x_Comprobante_Compra = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Verifica si el Régimen Especial se encuentra en algún Ítem de Comprobante de Compra
    ''' </summary>
    ''' <param name="idRegEsp">ID del Régimen Especial</param>
    ''' <returns>True si se encuentra, False si no se encuentra</returns>
    Function existeRegimenEspecial_en_Item(ByVal idRegEsp As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM regimenes_especiales_x_comprobantes_compras "
        query += "WHERE (fk_id_regimen_especial = " & CStr(idRegEsp) & ") "

        conPostgreSQL.consultas(query)

        ' Any matching row counts, whether there is one or many; SELECT * fetches whole rows only
        ' to test whether the result is empty.
        If conPostgreSQL.estaVacio Then
            existeRegimenEspecial_en_Item = False
        Else
            existeRegimenEspecial_en_Item = True
        End If

        conPostgreSQL.closeConection()

    End Function


End Class
