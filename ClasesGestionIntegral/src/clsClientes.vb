''' <summary>
''' Reads client data from PostgreSQL for lists, combos, reports and counts. Each query method puts
''' a new ClasesConexionGestionIntegral.clsConectarPostgreSQL into conPostgreSQL, opens it, builds
''' SQL text in the shared query field by concatenation, runs it and closes the connection. DataSet
''' methods return what consultas_DataSet gives back, while MaximoValor and the counting methods run
''' consultas and read one named field from the connection object. Optional filters follow one
''' convention: 0 or an empty string leaves the condition out, so in those methods id 0 can never be
''' used as a filter value. The cursor helpers near the end act on whichever instance the last query
''' method left in conPostgreSQL, so they only make sense after one of those calls.
''' </summary>
Public Class clsClientes
    ''' <summary>
    ''' Holds only the SQL of the latest call, since every query method starts it with query = and
    ''' then appends to it.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Used by the counting methods to turn the Cantidad field of the single result row into a
    ''' number through obtenerNumeroNoNulo.
    ''' </summary>
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest id_cliente as a string, reading it with getCampo from the same
    ''' conPostgreSQL instance that ran consultas, after closeConection. On an empty Clientes table
    ''' MAX still returns one row, whose idCliente is NULL.
    ''' </summary>
    Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_cliente) AS idCliente FROM Clientes"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCliente")
    End Function

    ''' <summary>
    ''' Returns every column and row of the table temp as they stand, so the DataSet's shape is
    ''' whatever temp holds at call time. There is no ORDER BY, so row order is not guaranteed.
    ''' </summary>
    Function getClientesImportar_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM temp "

        getClientesImportar_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Builds a two-column ID and Descripción list of active clients only. boolPorNombreFantasia
    ''' picks nom_fan_cliente when True or raz_soc_cliente when False. The same choice drives both
    ''' the shown value and the ORDER BY, so the list is always sorted by the text it displays.
    ''' IDTipoCliente 0 leaves the client type filter out.
    ''' </summary>
    Function getClientes_Combo_DataSet(ByVal boolPorNombreFantasia As Boolean, Optional ByVal Filtro As String = "", Optional ByVal BoolBusquedaClientesProveedoresPorRazonSocial As Boolean = False, Optional ByVal IDTipoCliente As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ""ID"", "
        If boolPorNombreFantasia = False Then
            query += "c.raz_soc_cliente "
        Else
            query += "c.nom_fan_cliente "
        End If
        query += "AS ""Descripción"" "
        query += "FROM clientes AS c "
        query += "WHERE c.es_activo = True "
        If IDTipoCliente <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " & IDTipoCliente & " "
        End If

        If Filtro <> "" Then
            ' Wraps the text in % for a substring match and doubles single quotes so they stay
            ' inside the SQL literal: O'Hara becomes %O''Hara%, which ILIKE matches
            ' case-insensitively anywhere in a column. A % or _ typed by the user still acts as a
            ' LIKE wildcard. Filtro is ByVal, so the caller's string is unchanged.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"

            ' With the flag True only raz_soc_cliente is searched; otherwise a row matches when at
            ' least one of the listed text columns contains the filter. The outer parentheses keep
            ' the whole OR group under the preceding AND conditions.
            If BoolBusquedaClientesProveedoresPorRazonSocial = True Then
                query += "AND (c.raz_soc_cliente ILIKE '" & Filtro & "') "
            Else
                query += "AND ((c.raz_soc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.nom_fan_cliente ILIKE '" & Filtro & "') "
                query += "or (c.calle_cliente ILIKE '" & Filtro & "') "
                query += "or (c.nro_casa_cliente ILIKE '" & Filtro & "') "
                query += "or (c.barrio_cliente ILIKE '" & Filtro & "') "
                query += "or (c.tel_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cel_cliente ILIKE '" & Filtro & "') "
                query += "or (c.fax_cliente ILIKE '" & Filtro & "') "
                query += "or (c.mail1_cliente ILIKE '" & Filtro & "') "
                query += "or (c.mail2_cliente ILIKE '" & Filtro & "') "
                query += "or (c.loc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cp_cliente ILIKE '" & Filtro & "') "
                query += "or (c.obs_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cont_cliente ILIKE '" & Filtro & "') "
                query += "or (c.doc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.pais_cliente ILIKE '" & Filtro & "') "
                query += "or (c.ib_cliente ILIKE '" & Filtro & "') "
                query += "or (c.red_social_cliente ILIKE '" & Filtro & "')) "
            End If
        End If

        query += "ORDER BY "
        If boolPorNombreFantasia = False Then
            query += "c.raz_soc_cliente "
        Else
            query += "c.nom_fan_cliente "
        End If

        getClientes_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Uses the same active-only and text filter logic as getClientes_Combo_DataSet, but has no
    ''' client type filter. It returns ID, Cliente and a constant Incluir column.
    ''' boolPorNombreFantasia chooses both the Cliente column and the sort column.
    ''' </summary>
    Function getClientes_Incluir_DataSet(ByVal boolPorNombreFantasia As Boolean, Optional ByVal Filtro As String = "", Optional ByVal BoolBusquedaClientesProveedoresPorRazonSocial As Boolean = False) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ""ID"", "
        If boolPorNombreFantasia = False Then
            query += "c.raz_soc_cliente "
        Else
            query += "c.nom_fan_cliente "
        End If
        query += "AS ""Cliente"", "
        ' The literal false is typed boolean by PostgreSQL and gives every row the same starting
        ' value in the Incluir column.
        query += "false AS ""Incluir"" "
        query += "FROM clientes AS c "
        query += "WHERE c.es_activo = True "

        If Filtro <> "" Then
            ' Uses the same quote doubling and % wrapping as the combo query; the reassignment
            ' only changes the local ByVal copy.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"

            If BoolBusquedaClientesProveedoresPorRazonSocial = True Then
                query += "AND (c.raz_soc_cliente ILIKE '" & Filtro & "') "
            Else
                query += "AND ((c.raz_soc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.nom_fan_cliente ILIKE '" & Filtro & "') "
                query += "or (c.calle_cliente ILIKE '" & Filtro & "') "
                query += "or (c.nro_casa_cliente ILIKE '" & Filtro & "') "
                query += "or (c.barrio_cliente ILIKE '" & Filtro & "') "
                query += "or (c.tel_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cel_cliente ILIKE '" & Filtro & "') "
                query += "or (c.fax_cliente ILIKE '" & Filtro & "') "
                query += "or (c.mail1_cliente ILIKE '" & Filtro & "') "
                query += "or (c.mail2_cliente ILIKE '" & Filtro & "') "
                query += "or (c.loc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cp_cliente ILIKE '" & Filtro & "') "
                query += "or (c.obs_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cont_cliente ILIKE '" & Filtro & "') "
                query += "or (c.doc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.pais_cliente ILIKE '" & Filtro & "') "
                query += "or (c.ib_cliente ILIKE '" & Filtro & "') "
                query += "or (c.red_social_cliente ILIKE '" & Filtro & "')) "
            End If
        End If


        query += "ORDER BY "
        If boolPorNombreFantasia = False Then
            query += "c.raz_soc_cliente "
        Else
            query += "c.nom_fan_cliente "
        End If

        getClientes_Incluir_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Full client listing with the descriptions from nine lookup tables. Each optional argument
    ''' adds one AND condition only when it differs from 0 or an empty string, and idCliente narrows
    ''' the result to a single client. The result is always ordered by raz_soc_cliente, whatever
    ''' column layout boolMostrarColNomFanPrimeroClientes picks.
    ''' </summary>
    Function getClientes_DataSet(Optional ByVal Filtro As String = "", Optional ByVal idZona As Long = 0, Optional ByVal idUsuario As Long = 0, Optional ByVal idTipo As Long = 0, Optional ByVal idTipoContribuyenteMuni As Long = 0, Optional ByVal strEsClienteActivo As String = "", Optional ByVal idListaPrecio As Long = 0, Optional ByVal idCliente As Long = 0, Optional ByVal BoolBusquedaClientesProveedoresPorRazonSocial As Boolean = False, Optional ByVal strNoInlcuirReportesDeudas As String = "", Optional ByVal strFechaDesdeVentas As String = "", Optional ByVal boolMostrarColNomFanPrimeroClientes As Boolean = False) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ""ID"", "

        'Si el usuario lo elige muestra Nombre de Fantasía
        If boolMostrarColNomFanPrimeroClientes = True Then
            query += "c.nom_fan_cliente AS ""Nombre Fantasía"", "
        End If

        query += "c.raz_soc_cliente AS ""Razón Social"", "
        query += "ti.des_tipo_iva AS ""sit. IVA"", "
        query += "td.des_tipo_documento AS ""Tipo Doc."", "
        query += "c.doc_cliente AS ""Documento"", "
        query += "c.calle_cliente AS ""Calle"", "
        query += "c.nro_casa_cliente AS ""Nro."", "
        query += "c.piso_cliente AS ""Piso"", "
        query += "c.dpto_cliente AS ""Dpto."", "
        query += "c.barrio_cliente AS ""Barrio"", "
        query += "c.tel_cliente AS ""Telefono"", "
        query += "c.cel_cliente AS ""Celular"", "
        query += "c.fax_cliente AS ""Fax"", "
        query += "c.mail1_cliente AS ""Mail1"", "
        query += "c.mail2_cliente AS ""Mail2"", "
        query += "c.cp_cliente AS ""C.P."", "
        query += "c.loc_cliente AS ""Localidad"", "
        query += "p.des_provincia AS ""Provincia"", "
        query += "c.pais_cliente AS ""Pais"", "

        ' Together with the check before Razón Social, exactly one branch adds Nombre Fantasía.
        ' The column therefore appears once, either right after ID or right after Pais.
        If boolMostrarColNomFanPrimeroClientes = False Then
            query += "c.nom_fan_cliente AS ""Nombre Fantasía"", "
        End If

        query += "c.ib_cliente AS ""Ing. brutos"", "
        query += "c.fec_ing_cliente AS ""Ingreso"", "
        query += "c.cont_cliente AS ""Contacto"", "
        query += "c.web_cliente AS ""Web"", "
        query += "c.red_social_cliente AS ""Red Social"", "
        query += "c.fec_nac_cliente AS ""Nacimiento"", "
        query += "c.horario_cliente AS ""Horario"", "
        query += "c.obs_cliente AS ""Observaciones"", "
        query += "cz.des_cliente_zona AS ""Zona"", "
        query += "ct.des_cliente_tipo AS ""Tipo"", "
        query += "cv.des_condicion_venta AS ""Cond. Venta"", "
        query += "c.porcentaje_descuento AS ""% Descuento"", "
        query += "lp.des_lista_precio AS ""Lista Precio"", "
        query += "t.des_transporte AS ""Transporte"", "
        ' This correlated subquery gives the operario's name per client. A client with no matching
        ' operario gets NULL and is not dropped. It relies on id_operario matching at most one
        ' row, since PostgreSQL raises an error when a scalar subquery returns more than one.
        query += "(SELECT o.des_operario FROM Operarios AS o WHERE o.id_operario = c.fk_id_operario) AS ""Vendedor"", "
        query += "c.primer_control_dias_credito AS ""Días 1 Control Crédito"", "
        query += "c.segundo_control_dias_credito AS ""Días 2 Control Crédito"", "
        query += "c.limite_credito AS ""Límite Crédito"", "
        ' Left-pads orden_cliente with zeros to five characters so text sorting follows numeric
        ' order: '42' has length 2, repeat adds '000' and the result is '00042'. At five or more
        ' characters repeat gets zero or a negative count and returns an empty string, so the
        ' value stays unchanged. A NULL orden yields NULL.
        query += "repeat('0', 5 - length(c.orden_cliente)) || c.orden_cliente AS ""Orden"", "
        query += "c.es_activo AS ""Activo"" "
        ' The comma-separated FROM with equality conditions in WHERE acts as inner joins. A client
        ' whose foreign key finds no row in any one of these lookup tables is left out of the
        ' result. ctcm is joined only for that restriction and for the text search; none of its
        ' columns is selected.
        query += "FROM clientes AS c, "
        query += "clientes_zonas AS cz, "
        query += "clientes_tipos AS ct, "
        query += "clientes_tipos_contribuyentes_muni AS ctcm, "
        query += "transportes AS t, "
        query += "listas_precios AS lp, "
        query += "condiciones_venta AS cv, "
        query += "tipos_documentos AS td, "
        query += "tipos_iva AS ti, "
        query += "Provincias AS p "
        query += "WHERE c.fk_id_tipo_documento = td.id_tipo_documento "
        query += "AND c.fk_id_condicion_venta = cv.id_condicion_venta "
        query += "AND c.fk_id_transporte = t.id_transporte "
        query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query += "AND c.fk_id_lista_precio = lp.id_lista_precio "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND c.fk_id_cliente_tipo_contribuyente_muni = ctcm.id_cliente_tipo_contribuyente_muni "
        query += "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        query += "AND c.fk_id_provincia = p.id_provincia "

        If strFechaDesdeVentas <> "" Then
            ' CDate parses the text with the current culture and throws on text it cannot read.
            ' The date is rewritten as yyyy-MM-dd 00:00:00 so PostgreSQL reads it the same way
            ' regardless of culture. The comparison below is strict, so a sale stamped exactly at
            ' that midnight does not count.
            strFechaDesdeVentas = Format(CDate(strFechaDesdeVentas), "yyyy-MM-dd") & " 00:00:00"
            query += "AND c.id_cliente IN  "
            ' Inside this subquery the alias cv names Comprobantes_Ventas, shadowing the outer cv
            ' of condiciones_venta. IN keeps clients with at least one sale after the date, and
            ' each such client is listed once however many sales it has.
            query += "(SELECT cv.fk_id_cliente FROM Comprobantes_Ventas AS cv "
            query += "WHERE cv.fec_comprobante_venta > '" & strFechaDesdeVentas & "') "
        End If

        If idCliente <> 0 Then
            query += "AND c.id_cliente = " & idCliente & " "
        End If
        If strEsClienteActivo <> "" Then
            ' CBool accepts text such as True, False or a number and throws InvalidCastException
            ' on anything else. The Boolean is concatenated as True or False, which PostgreSQL
            ' reads as a boolean literal.
            query += "AND c.es_activo = " & CBool(strEsClienteActivo) & " "
        End If
        If strNoInlcuirReportesDeudas <> "" Then
            ' Applies the same CBool conversion as the active flag, here to the
            ' no_inlcuir_reportes_deudas column.
            query += "AND c.no_inlcuir_reportes_deudas = " & CBool(strNoInlcuirReportesDeudas) & " "
        End If

        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        If idListaPrecio <> 0 Then
            query += "AND c.fk_id_lista_precio = " & idListaPrecio & " "
        End If

        If idTipoContribuyenteMuni <> 0 Then
            query += "AND c.fk_id_cliente_tipo_contribuyente_muni = " & idTipoContribuyenteMuni & " "
        End If

        If idTipo <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " & idTipo & " "
        End If

        ' idUsuario filters on fk_id_operario, the same column the Vendedor subquery reads.
        If idUsuario <> 0 Then
            query += "AND c.fk_id_operario = " & idUsuario & " "
        End If

        If Filtro <> "" Then
            ' Uses the same quote doubling and % wrapping as the other search methods. This search
            ' also covers the lookup descriptions reached through the joins, such as transport,
            ' province, document type, zone, client type, price list, municipal contributor type
            ' and IVA type.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"

            If BoolBusquedaClientesProveedoresPorRazonSocial = True Then
                query += "AND (c.raz_soc_cliente ILIKE '" & Filtro & "') "
            Else
                query += "AND ((c.raz_soc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.nom_fan_cliente ILIKE '" & Filtro & "') "
                query += "or (c.calle_cliente ILIKE '" & Filtro & "') "
                query += "or (c.nro_casa_cliente ILIKE '" & Filtro & "') "
                query += "or (c.barrio_cliente ILIKE '" & Filtro & "') "
                query += "or (c.tel_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cel_cliente ILIKE '" & Filtro & "') "
                query += "or (c.fax_cliente ILIKE '" & Filtro & "') "
                query += "or (c.mail1_cliente ILIKE '" & Filtro & "') "
                query += "or (c.mail2_cliente ILIKE '" & Filtro & "') "
                query += "or (t.des_transporte ILIKE '" & Filtro & "') "
                query += "or (c.loc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cp_cliente ILIKE '" & Filtro & "') "
                query += "or (p.des_provincia ILIKE '" & Filtro & "') "
                query += "or (c.obs_cliente ILIKE '" & Filtro & "') "
                query += "or (c.cont_cliente ILIKE '" & Filtro & "') "
                query += "or (c.doc_cliente ILIKE '" & Filtro & "') "
                query += "or (c.pais_cliente ILIKE '" & Filtro & "') "
                query += "or (td.des_tipo_documento ILIKE '" & Filtro & "') "
                query += "or (c.ib_cliente ILIKE '" & Filtro & "') "
                query += "or (cz.des_cliente_zona ILIKE '" & Filtro & "') "
                query += "or (ct.des_cliente_tipo ILIKE '" & Filtro & "') "
                query += "or (c.red_social_cliente ILIKE '" & Filtro & "') "
                query += "or (lp.des_lista_precio ILIKE '" & Filtro & "') "
                query += "or (c.horario_cliente ILIKE '" & Filtro & "') "
                query += "or (ctcm.des_cliente_tipo_contribuyente_muni ILIKE '" & Filtro & "') "
                query += "or (ti.des_tipo_iva ILIKE '" & Filtro & "')) "
            End If
        End If

        query += "ORDER BY c.raz_soc_cliente "

        getClientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Lists clients with no sale between fechaDesde and fechaHasta inclusive. The columns match
    ''' getClientes_DataSet, with Nombre Fantasía always placed after Pais. Both dates are required,
    ''' since CDate throws on empty or unreadable text. The text filter here searches only
    ''' raz_soc_cliente.
    ''' </summary>
    Function getClientesSinVentas_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal Filtro As String = "", Optional ByVal idZona As Long = 0, Optional ByVal idUsuario As Long = 0, Optional ByVal idTipo As Long = 0, Optional ByVal strEsClienteActivo As String = "", Optional ByVal idListaPrecio As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ""ID"", "
        query += "c.raz_soc_cliente AS ""Razón Social"", "
        query += "ti.des_tipo_iva AS ""sit. IVA"", "
        query += "td.des_tipo_documento AS ""Tipo Doc."", "
        query += "c.doc_cliente AS ""Documento"", "
        query += "c.calle_cliente AS ""Calle"", "
        query += "c.nro_casa_cliente AS ""Nro."", "
        query += "c.piso_cliente AS ""Piso"", "
        query += "c.dpto_cliente AS ""Dpto."", "
        query += "c.barrio_cliente AS ""Barrio"", "
        query += "c.tel_cliente AS ""Telefono"", "
        query += "c.cel_cliente AS ""Celular"", "
        query += "c.fax_cliente AS ""Fax"", "
        query += "c.mail1_cliente AS ""Mail1"", "
        query += "c.mail2_cliente AS ""Mail2"", "
        query += "c.cp_cliente AS ""C.P."", "
        query += "c.loc_cliente AS ""Localidad"", "
        query += "prov.des_provincia AS ""Provincia"", "
        query += "c.pais_cliente AS ""Pais"", "
        query += "c.nom_fan_cliente AS ""Nombre Fantasía"", "
        query += "c.ib_cliente AS ""Ing. brutos"", "
        query += "c.fec_ing_cliente AS ""Ingreso"", "
        query += "c.cont_cliente AS ""Contacto"", "
        query += "c.web_cliente AS ""Web"", "
        query += "c.red_social_cliente AS ""Red Social"", "
        query += "c.fec_nac_cliente AS ""Nacimiento"", "
        query += "c.horario_cliente AS ""Horario"", "
        query += "c.obs_cliente AS ""Observaciones"", "
        query += "cz.des_cliente_zona AS ""Zona"", "
        query += "ct.des_cliente_tipo AS ""Tipo"", "
        query += "cv.des_condicion_venta AS ""Cond. Venta"", "
        query += "c.porcentaje_descuento AS ""% Descuento"", "
        query += "lp.des_lista_precio AS ""Lista Precio"", "
        query += "t.des_transporte AS ""Transporte"", "
        query += "(SELECT o.des_operario FROM Operarios AS o WHERE o.id_operario = c.fk_id_operario) AS ""Vendedor"", "
        query += "c.primer_control_dias_credito AS ""Días 1 Control Crédito"", "
        query += "c.segundo_control_dias_credito AS ""Días 2 Control Crédito"", "
        query += "c.limite_credito AS ""Límite Crédito"", "
        ' Uses the same five-character zero padding as in getClientes_DataSet.
        query += "repeat('0', 5 - length(c.orden_cliente)) || c.orden_cliente AS ""Orden"", "
        query += "c.es_activo AS ""Activo"" "
        query += "FROM clientes AS c, "
        query += "clientes_zonas AS cz, "
        query += "clientes_tipos AS ct, "
        query += "clientes_tipos_contribuyentes_muni AS ctcm, "
        query += "transportes AS t, "
        query += "listas_precios AS lp, "
        query += "provincias AS prov, "
        query += "condiciones_venta AS cv, "
        query += "tipos_documentos AS td, "
        query += "tipos_iva AS ti "
        query += "WHERE c.fk_id_tipo_documento = td.id_tipo_documento "
        query += "AND c.fk_id_condicion_venta = cv.id_condicion_venta "
        query += "AND c.fk_id_transporte = t.id_transporte "
        query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query += "AND c.fk_id_provincia = prov.id_provincia "
        query += "AND c.fk_id_lista_precio = lp.id_lista_precio "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND c.fk_id_cliente_tipo_contribuyente_muni = ctcm.id_cliente_tipo_contribuyente_muni "
        query += "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "

        If strEsClienteActivo <> "" Then
            query += "AND c.es_activo = " & CBool(strEsClienteActivo) & " "
        End If

        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        If idListaPrecio <> 0 Then
            query += "AND c.fk_id_lista_precio = " & idListaPrecio & " "
        End If

        If idTipo <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " & idTipo & " "
        End If

        If idUsuario <> 0 Then
            query += "AND c.fk_id_operario = " & idUsuario & " "
        End If

        If Filtro <> "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query += "AND (c.raz_soc_cliente ILIKE '" & Filtro & "') "
        End If

        ' Widens the range to whole days: fechaDesde becomes 00:00:00 and fechaHasta 23:59:59 of
        ' their days, and BETWEEN includes both ends. A sale timestamp with fractional seconds
        ' after 23:59:59 falls outside the range.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        ' NOT IN drops every client with at least one sale in the range. If the subquery yields a
        ' NULL fk_id_cliente, NOT IN evaluates to unknown for every client and no rows come back.
        query += "AND c.id_cliente NOT IN "

        query += "(SELECT cv.fk_id_cliente FROM Comprobantes_Ventas AS cv "
        query += "WHERE cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        query += "ORDER BY "
        query += "c.raz_soc_cliente "

        getClientesSinVentas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Counts every client whose zone equals IDZona, active or not. Unlike the optional filters
    ''' elsewhere, 0 is applied as a value here, so it counts clients with zone id 0. COUNT without
    ''' GROUP BY returns one row, giving 0 for a zone with no clients.
    ''' </summary>
    Function traerCantidadClientes(ByVal IDZona As Long) As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT COUNT(c.id_cliente) AS ""Cantidad"" "
        query += "FROM clientes AS c "
        query += "WHERE c.fk_id_cliente_zona = " & IDZona & " "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerCantidadClientes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidadClientes = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Counts active clients. It can be narrowed by zone and by vendedor, each skipped at 0, and by
    ''' entry date, skipped when empty.
    ''' </summary>
    Function traerCantidadClientesActivos(Optional ByVal IDZona As Long = 0, Optional ByVal IDVendedor As Long = 0, Optional ByVal fechaHasta As String = "") As Long
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT COUNT(c.id_cliente) AS ""Cantidad"" "
        query += "FROM clientes AS c "
        query += "WHERE c.es_activo = True "

        If IDZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & IDZona & " "
        End If
        If IDVendedor <> 0 Then
            query += "AND c.fk_id_operario = " & IDVendedor & " "
        End If
        If fechaHasta <> "" Then
            ' fechaHasta becomes 23:59:59 of its day and the comparison is strict, so clients
            ' entered on that day count up to just before that second. CDate throws on text it
            ' cannot parse.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND c.fec_ing_cliente < '" & fechaHasta & "' "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerCantidadClientesActivos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidadClientesActivos = 0
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Builds a contact list of birth date, name, social network, phones and first mail, with no
    ''' active filter, so inactive clients are included. The joins to zones, sale conditions,
    ''' document types and IVA types drop clients with no matching row there. They also let the text
    ''' search reach those descriptions.
    ''' </summary>
    Function getClientesViasComunicacion_DataSet(Optional ByVal Filtro As String = "", Optional ByVal idZona As Long = 0, Optional ByVal intMesNacimiento As Integer = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ""ID"", "
        query += "c.fec_nac_cliente AS ""Nacimiento"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "c.red_social_cliente AS ""Red Social"", "
        query += "c.tel_cliente AS ""Telefono"", "
        query += "c.cel_cliente AS ""Celular"", "
        query += "c.mail1_cliente AS ""Mail"" "
        query += "FROM clientes AS c, "
        query += "clientes_zonas AS cz, "
        query += "condiciones_venta AS cv, "
        query += "tipos_documentos AS td, "
        query += "tipos_iva AS ti "
        query += "WHERE c.fk_id_tipo_documento = td.id_tipo_documento "
        query += "AND c.fk_id_condicion_venta = cv.id_condicion_venta "
        query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "

        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        If intMesNacimiento <> 0 Then
            ' date_part returns the month as 1 to 12, so intMesNacimiento selects clients born in
            ' that month of any year. Clients with no birth date give NULL and are left out
            ' whenever the month filter is set.
            query += "AND date_part('month', c.fec_nac_cliente) = " & intMesNacimiento & " "
        End If


        If Filtro <> "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & Filtro & "') "
            query += "or (c.calle_cliente ILIKE '" & Filtro & "') "
            query += "or (c.nro_casa_cliente ILIKE '" & Filtro & "') "
            query += "or (c.barrio_cliente ILIKE '" & Filtro & "') "
            query += "or (c.tel_cliente ILIKE '" & Filtro & "') "
            query += "or (c.cel_cliente ILIKE '" & Filtro & "') "
            query += "or (c.fax_cliente ILIKE '" & Filtro & "') "
            query += "or (c.mail1_cliente ILIKE '" & Filtro & "') "
            query += "or (c.mail2_cliente ILIKE '" & Filtro & "') "
            query += "or (c.loc_cliente ILIKE '" & Filtro & "') "
            query += "or (c.cp_cliente ILIKE '" & Filtro & "') "
            query += "or (c.obs_cliente ILIKE '" & Filtro & "') "
            query += "or (c.cont_cliente ILIKE '" & Filtro & "') "
            query += "or (c.doc_cliente ILIKE '" & Filtro & "') "
            query += "or (c.pais_cliente ILIKE '" & Filtro & "') "
            query += "or (td.des_tipo_documento ILIKE '" & Filtro & "') "
            query += "or (c.ib_cliente ILIKE '" & Filtro & "') "
            query += "or (cz.des_cliente_zona ILIKE '" & Filtro & "') "
            query += "or (c.red_social_cliente ILIKE '" & Filtro & "') "
            query += "or (ti.des_tipo_iva ILIKE '" & Filtro & "')) "
        End If

        ' Sorting on the full birth date orders by year first, so under a month filter earlier
        ' birth years come first rather than earlier days of the month. In ascending order NULL
        ' dates sort last.
        query += "ORDER BY "
        query += "c.fec_nac_cliente "

        getClientesViasComunicacion_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Lists ID and nom_fan_cliente for every client, active or not. The ID alias is unquoted, so
    ''' PostgreSQL folds it to lowercase id, unlike the quoted ID alias in the other methods.
    ''' </summary>
    Function getNombreFantasia_Clientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ID, "
        query += "c.nom_fan_cliente AS ""Nombre Fantasia"" "
        query += "FROM clientes AS c "
        query += "ORDER BY c.nom_fan_cliente "

        getNombreFantasia_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the distinct values of porcentaje_descuento_items, a different column from the
    ''' porcentaje_descuento shown in the listings. DISTINCT keeps a single NULL if any client has
    ''' none, and ascending order puts it last.
    ''' </summary>
    Function getDescuentos_de_Clientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT c.porcentaje_descuento_items AS ""Descuento"" "
        query += "FROM clientes c "
        query += "ORDER BY c.porcentaje_descuento_items "

        getDescuentos_de_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The unquoted alias Barrio reaches the DataSet as lowercase barrio, and Pais in the countries
    ''' query behaves the same way. Localidad keeps its case because it is quoted.
    ''' </summary>
    Function getBarrios_de_Clientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT c.barrio_cliente AS Barrio "
        query += "FROM clientes c "
        query += "ORDER BY c.barrio_cliente "
        getBarrios_de_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Function getLocalidades_de_Clientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT c.loc_cliente AS ""Localidad"" "
        query += "FROM clientes c "
        query += "ORDER BY c.loc_cliente "

        getLocalidades_de_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Function getPaises_de_Clientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT c.pais_cliente AS Pais "
        query += "FROM clientes c "
        query += "ORDER BY c.pais_cliente "

        getPaises_de_Clientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Advances the row cursor of the result held by conPostgreSQL. This helper and the three below
    ''' work on whatever instance the latest query method created, so they belong after such a call.
    ''' </summary>
    Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Reports TotalFilas of the latest result, for example the single row left by a count or MAX
    ''' query.
    ''' </summary>
    Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Lists active clients that have at least one current item in
    ''' items_clientes_comprobantes_ventas, with three per-client aggregates over those items. Items
    ''' counts them, Neto sums quantity times net price, and Total adds IVA on top. The same expiry
    ''' condition appears in each subquery and in the final IN filter, so a change to it has to be
    ''' made in all four places. Comprobante is an empty text column on every row.
    ''' </summary>
    Function getClientesConFacturacionMensualActiva_DataSet(Optional ByVal Filtro As String = "", Optional ByVal idZona As Long = 0, Optional ByVal idUsuario As Long = 0, Optional ByVal idTipo As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_cliente AS ""ID"", "
        query += "c.raz_soc_cliente AS ""Razón Social"", "
        query += "'' AS ""Comprobante"", "
        query += "ti.des_tipo_iva AS ""sit. IVA"", "
        query += "td.des_tipo_documento AS ""Tipo Doc."", "
        query += "c.doc_cliente AS ""Documento"", "
        ' || yields NULL when either calle_cliente or nro_casa_cliente is NULL, so Domicilio is
        ' NULL for a client missing either part.
        query += "c.calle_cliente || ' ' || c.nro_casa_cliente AS ""Domicilio"", "
        query += "c.loc_cliente AS ""Localidad"", "
        query += "prov.des_provincia AS ""Provincia"", "
        query += "c.nom_fan_cliente AS ""Nombre Fantasía"", "

        query += "(SELECT "
        query += "COUNT(iccv.id_item_cliente_comprobante_venta) "
        query += "FROM items_clientes_comprobantes_ventas AS iccv "
        query += "WHERE iccv.fk_id_cliente = c.id_cliente "
        ' An item counts as current when its expiry year is after the current year, or when its
        ' month is at least the current month and its year is at least the current one, or when it
        ' has no expiry date. With current month 3 of year Y, month 5 of Y passes the second test,
        ' month 1 of Y+1 passes the first, and month 2 of Y fails both. Only month and year are
        ' compared, so an item expiring earlier in the current month still counts.
        query += "AND (((date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >  " & Date.Now.Year & ") "
        query += "OR (date_part('month', iccv.fec_caducidad_item_cliente_comprobante_venta) >=  " & Date.Now.Month & "  "
        query += "AND date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >=  " & Date.Now.Year & ")) "
        query += "OR iccv.fec_caducidad_item_cliente_comprobante_venta isnull)"
        query += ") AS ""Items"", "

        query += "(SELECT "
        ' SUM over no rows is NULL. The IN filter below keeps only clients with at least one
        ' current item, so the sum always has rows to add.
        query += "SUM "
        query += "(iccv.can_item_cliente_comprobante_venta * iccv.imp_neto_item_cliente_comprobante_venta) "
        query += "FROM items_clientes_comprobantes_ventas AS iccv "
        query += "WHERE iccv.fk_id_cliente = c.id_cliente "
        query += "AND (((date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >  " & Date.Now.Year & ") "
        query += "OR (date_part('month', iccv.fec_caducidad_item_cliente_comprobante_venta) >=  " & Date.Now.Month & "  "
        query += "AND date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >=  " & Date.Now.Year & "))"
        query += "OR iccv.fec_caducidad_item_cliente_comprobante_venta isnull)"
        query += ") AS ""Neto"", "

        query += "(SELECT "
        ' Adds IVA to each item's net amount: quantity 2, net 100 and porc_iva 21 give 200 + 200 *
        ' 21 / 100 = 242.
        query += "SUM( "
        query += "(iccv.can_item_cliente_comprobante_venta * iccv.imp_neto_item_cliente_comprobante_venta) "
        query += "+ (iccv.can_item_cliente_comprobante_venta * iccv.imp_neto_item_cliente_comprobante_venta) * iccv.porc_iva_item_cliente_comprobante_venta / 100) "
        query += "FROM items_clientes_comprobantes_ventas AS iccv "
        query += "WHERE iccv.fk_id_cliente = c.id_cliente "
        query += "AND (((date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >  " & Date.Now.Year & ") "
        query += "OR (date_part('month', iccv.fec_caducidad_item_cliente_comprobante_venta) >=  " & Date.Now.Month & "  "
        query += "AND date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >=  " & Date.Now.Year & "))"
        query += "OR iccv.fec_caducidad_item_cliente_comprobante_venta isnull)"
        query += ") AS ""Total"" "

        query += "FROM clientes AS c, "
        query += "clientes_zonas AS cz, "
        query += "clientes_tipos AS ct, "
        query += "clientes_tipos_contribuyentes_muni AS ctcm, "
        query += "provincias AS prov, "
        query += "transportes AS t, "
        query += "listas_precios AS lp, "
        query += "condiciones_venta AS cv, "
        query += "tipos_documentos AS td, "
        query += "tipos_iva AS ti "
        query += "WHERE c.fk_id_tipo_documento = td.id_tipo_documento "
        query += "AND c.fk_id_condicion_venta = cv.id_condicion_venta "
        query += "AND c.fk_id_transporte = t.id_transporte "
        query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query += "AND c.fk_id_lista_precio = lp.id_lista_precio "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND c.fk_id_provincia = prov.id_provincia "
        query += "AND c.fk_id_cliente_tipo_contribuyente_muni = ctcm.id_cliente_tipo_contribuyente_muni "
        query += "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        ' Only active clients are listed, on top of the requirement of having a current item.
        query += "AND c.es_activo = True "
        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If

        If idTipo <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " & idTipo & " "
        End If

        If idUsuario <> 0 Then
            query += "AND c.fk_id_operario = " & idUsuario & " "
        End If

        If Filtro <> "" Then
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & Filtro & "') "
            query += "or (c.calle_cliente ILIKE '" & Filtro & "') "
            query += "or (c.nro_casa_cliente ILIKE '" & Filtro & "') "
            query += "or (c.barrio_cliente ILIKE '" & Filtro & "') "
            query += "or (c.loc_cliente ILIKE '" & Filtro & "') "
            query += "or (c.cp_cliente ILIKE '" & Filtro & "') "
            query += "or (c.obs_cliente ILIKE '" & Filtro & "') "
            query += "or (c.doc_cliente ILIKE '" & Filtro & "') "
            query += "or (cz.des_cliente_zona ILIKE '" & Filtro & "') "
            query += "or (ct.des_cliente_tipo ILIKE '" & Filtro & "') "
            query += "or (c.red_social_cliente ILIKE '" & Filtro & "') "
            query += "or (ti.des_tipo_iva ILIKE '" & Filtro & "')) "
        End If

        ' Keeps clients with at least one current item, which is what gives every listed row a
        ' non-zero Items count. Date.Now is read at each use while the SQL is built, so the month
        ' and year compared are those of that moment.
        query += "AND c.id_cliente IN "
        query += "(SELECT iccv.fk_id_cliente FROM items_clientes_comprobantes_ventas AS iccv "
        query += "WHERE (((date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) > " & Date.Now.Year & ") "
        query += "OR (date_part('month', iccv.fec_caducidad_item_cliente_comprobante_venta) >= " & Date.Now.Month & " "
        query += "AND date_part('year', iccv.fec_caducidad_item_cliente_comprobante_venta) >= " & Date.Now.Year & ")) "
        query += "OR iccv.fec_caducidad_item_cliente_comprobante_venta isnull))  "

        query += "ORDER BY c.raz_soc_cliente "

        getClientesConFacturacionMensualActiva_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Counts clients assigned to idVendedor that have at least one comprobante in estado 'activo'
    ''' whose fec_contab falls in intMes of intAnio. The IN subquery makes a client with several
    ''' such comprobantes count once. idVendedor is always applied, so 0 counts clients with
    ''' operario 0, while IDZona 0 leaves the zone filter out.
    ''' </summary>
    Function traerCantidadClientesConVentaPorPeriodo(ByVal idVendedor As Long, ByVal intMes As Integer, ByVal intAnio As Integer, Optional ByVal IDZona As Long = 0) As Integer
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "COUNT(c.id_cliente) AS ""Cantidad"" "
        query += "FROM Clientes AS c "
        query += "WHERE c.fk_id_operario = " & idVendedor & " "
        query += "AND c.id_cliente IN (SELECT cv.fk_id_cliente "
        query += "FROM Comprobantes_Ventas AS cv "
        query += "WHERE cv.estado_comprobante_venta = 'activo' "
        ' Both date_part tests use the accounting date fec_contab, not fec_comprobante_venta,
        ' which the sales filters in the other methods compare.
        query += "AND date_part('month', cv.fec_contab_comprobante_venta) = " & intMes & " "
        query += "AND date_part('year', cv.fec_contab_comprobante_venta) = " & intAnio & ") "
        If IDZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & IDZona & " "
        End If

        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerCantidadClientesConVentaPorPeriodo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidadClientesConVentaPorPeriodo = 0
        End If
        conPostgreSQL.closeConection()

    End Function

End Class
