' Queries Proveedores for a filtered supplier grid and for small lookup lists.
' getProveedores_DataSet builds one joined SELECT, adds an AND clause for each filter argument not
' at its default of 0 or empty string, and returns a DataSet ordered by raz_soc_proveedor. The
' other query methods return id and name pairs or the distinct barrio, locality or province
' values, and the navigation methods delegate to conPostgreSQL. Each query method replaces
' conPostgreSQL with a new connection and closes it before returning.
Imports ClasesConexionGestionIntegral

Public Class clsProveedores

    Dim query As String

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_proveedor) AS idProveedor FROM Proveedores"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProveedor")

    End Function

    Public Function getProveedores_DataSet(Optional Filtro As String = "", Optional idProveedor As Long = 0, Optional strEsProveedorActivo As String = "", Optional BoolBusquedaClientesProveedoresPorRazonSocial As Boolean = False, Optional idViajante As Long = 0, Optional strIncluirDeudaEnSituacion As String = "", Optional strIncluirEnReportesDeDeuda As String = "", Optional idPlanCuenta As Long = 0, Optional idCuenta As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' Finally closes the connection even when building or running the query throws, such as a
        ' CBool on bad text; the Return value is computed first, then Finally runs before the
        ' caller gets it.
        Try
        query = "SELECT p.id_proveedor AS ""ID"", "
        query += "p.nom_fan_proveedor AS ""Nombre Fantasia"", "
        query += "ti.des_tipo_iva AS ""Sit. IVA"", "
        query += "p.cuit_proveedor AS ""CUIT"", "
        query += "p.raz_soc_proveedor AS ""Razón Social"", "
        query += "p.calle_proveedor AS ""Calle"", "
        query += "p.nro_casa_proveedor AS ""Nro."", "
        query += "p.piso_proveedor AS ""Piso"", "
        query += "p.dpto_proveedor AS ""Dpto."", "
        query += "p.barrio_proveedor AS ""Barrio"", "
        query += "p.tel_proveedor AS ""Telefono"", "
        query += "p.cel_proveedor AS ""Celular"", "
        query += "p.fax_proveedor AS ""Fax"", "
        query += "p.mail1_proveedor AS ""Mail1"", "
        query += "p.mail2_proveedor AS ""Mail2"", "
        query += "p.cp_proveedor AS ""C.P."", "
        query += "p.loc_proveedor AS ""Localidad"", "
        query += "p.prov_proveedor AS ""Provincia"", "
        query += "p.ib_proveedor AS ""Ing. Brutos"", "
        query += "p.fec_ing_proveedor AS ""Ingreso"", "
        query += "p.cont1_proveedor AS ""Contacto1"", "
        query += "p.cont2_proveedor AS ""Contacto2"", "
        query += "p.web_proveedor AS ""Web"", "
        query += "p.obs_proveedor AS ""Observaciones"", "
        query += "pv.des_proveedor_viajante AS ""Viajante"", "
        query += "cc.des_condicion_compra AS ""Cond. Compra"", "
        query += "p.porc_bon_total_escalonado_proveedor AS ""% Bonif. Escalonada"", "
        query += "ciic.des_cuenta_imputacion_item_compra AS ""Cuenta Imputación"", "
        query += "pc.des_plan_de_cuenta AS ""Cuenta Contable"", "
        query += "p.es_activo AS ""Activo"" "
        ' The comma-separated FROM with equality conditions is an inner join, so a supplier
        ' appears only with a matching row in all five related tables; a fk_id_proveedor_viajante
        ' missing from proveedores_viajantes drops that supplier from every result.
        query += "FROM Proveedores AS p, "
        query += "condiciones_compra AS cc, "
        query += "proveedores_viajantes AS pv, "
        query += "planes_de_cuentas AS pc, "
        query += "cuentas_imputacion_items_compras AS ciic, "
        query += "tipos_iva As ti "
        query += "WHERE p.fk_id_tipo_iva = ti.id_tipo_iva "
        query += "And p.fk_id_condicion_compra = cc.id_condicion_compra "
        query += "And p.fk_id_proveedor_viajante = pv.id_proveedor_viajante "
        query += "AND p.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query += "AND p.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "

        ' For each id argument 0 means no filter; any other value narrows to that exact id.
        If idPlanCuenta <> 0 Then
            query &= "And pc.id_plan_de_cuenta = " & idPlanCuenta & " "
        End If

        If idCuenta <> 0 Then
            query &= "And ciic.id_cuenta_imputacion_item_compra = " & idCuenta & " "
        End If

        ' An empty string skips the filter; otherwise CBool converts the text and VB concatenates
        ' the Boolean as True or False, which PostgreSQL reads as a boolean literal. "true",
        ' "False" or a numeric string such as "1" work; other text throws InvalidCastException,
        ' which propagates after Finally closes the connection.
        If strIncluirEnReportesDeDeuda <> "" Then
            query &= " And p.incluir_en_reportes_de_deudas = " & CBool(strIncluirEnReportesDeDeuda) & " "
        End If

        If strIncluirDeudaEnSituacion <> "" Then
            query &= "And p.incluir_deuda_en_situacion = " & CBool(strIncluirDeudaEnSituacion) & " "
        End If

        If strEsProveedorActivo <> "" Then
            query &= "And p.es_activo = " & CBool(strEsProveedorActivo) & " "
        End If

        If idProveedor <> 0 Then
            query &= "And p.id_proveedor = " & idProveedor & " "
        End If

        If idViajante <> 0 Then
            query += "And p.fk_id_proveedor_viajante = " & idViajante & " "
        End If

        ' The filter is quote-escaped and wrapped in %, so "ana" becomes '%ana%' and ILIKE matches
        ' it anywhere in the column, ignoring case.
        If Filtro <> "" Then

            Filtro = "%" & Replace(Filtro, "'", "''") & "%"

            ' With BoolBusquedaClientesProveedoresPorRazonSocial only raz_soc_proveedor is
            ' searched; otherwise a match in any listed supplier column, or in the viajante or IVA
            ' description, is enough. The outer parentheses make the OR group bind as one
            ' condition after the preceding ANDs.
            If BoolBusquedaClientesProveedoresPorRazonSocial Then
                query += "And (p.raz_soc_proveedor ILIKE '" & Filtro & "') "
            Else
                query += "AND ((p.raz_soc_proveedor ILIKE '" & Filtro & "') "
                query += "OR (p.nom_fan_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.calle_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.nro_casa_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.barrio_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.tel_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.cel_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.mail1_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.mail2_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.loc_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.cp_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.prov_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.cont1_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.cont2_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.cuit_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.ib_proveedor ILIKE '" & Filtro & "') "
                query += "or (p.obs_proveedor ILIKE '" & Filtro & "') "
                query += "or (pv.des_proveedor_viajante ILIKE '" & Filtro & "') "
                query += "or (ti.des_tipo_iva ILIKE '" & Filtro & "')) "
            End If

        End If

        query += "ORDER BY p.raz_soc_proveedor "

        Dim DSProveedores As DataSet
        DSProveedores = conPostgreSQL.consultas_DataSet(query)

        Return DSProveedores
        Finally
        conPostgreSQL.closeConection()
        End Try

    End Function

    Public Function getNombreFantasia_Proveedores_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' The unquoted alias ID comes back as id because PostgreSQL lowercases unquoted
        ' identifiers, while "Nombre Fantasia" keeps its case and space.
        query = "SELECT p.id_proveedor AS ID, "
        query += "p.nom_fan_proveedor AS ""Nombre Fantasia"" "
        query += "FROM Proveedores AS p "
        query += "ORDER BY p.nom_fan_proveedor "

        Dim DSProveedores As DataSet

        DSProveedores = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DSProveedores

    End Function

    Public Function getBarrios_de_Proveedores_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' DISTINCT returns each barrio once, with one row for NULL if any supplier has none; the
        ' next two methods follow the same pattern for locality and province.
        query = "SELECT DISTINCT p.barrio_proveedor AS Barrio "
        query += "FROM Proveedores p "
        query += "ORDER BY p.barrio_proveedor "

        Dim DSProveedores As DataSet

        DSProveedores = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DSProveedores

    End Function

    Public Function getLocalidades_de_Proveedores_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.loc_proveedor AS Localidad "
        query += "FROM Proveedores p "
        query += "ORDER BY p.loc_proveedor "

        Dim DSProveedores As DataSet

        DSProveedores = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DSProveedores

    End Function

    Public Function getProvincias_de_Proveedores_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.prov_proveedor AS Provincia "
        query += "FROM Proveedores p "
        query += "ORDER BY p.prov_proveedor "

        Dim DSProveedores As DataSet

        DSProveedores = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return DSProveedores

    End Function

    ''' <summary>
    ''' These act on whatever connection conPostgreSQL last held, so they reflect the latest query
    ''' run through it.
    ''' </summary>
    Public Function siguiente() As Boolean

        Return conPostgreSQL.Siguiente

    End Function

    Public Function estaVacio() As Boolean

        Return conPostgreSQL.estaVacio

    End Function

    Public Sub primero()

        conPostgreSQL.Primero()

    End Sub

    Public Function CantidadRegistros() As Long

        Return conPostgreSQL.TotalFilas

    End Function

End Class
