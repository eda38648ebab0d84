' Lists product formulas. It can return the highest formula id, or one of two filtered DataSets
' that join each formula to its product, operator and the product's tipo, rubro and marca. Both
' listings build the same conditions: zero ids and empty strings add no filter, the discontinued
' option picks a condition, and free text is matched with ILIKE across several text columns. The
' cursor helpers at the end act on whatever result the shared conPostgreSQL object holds from its
' last query, which any class may have run.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_Formulas

    Private query As String

    ''' <summary>
    ''' Reads column idIF after the connection is closed; with no formulas, MAX returns NULL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_formula) AS ""idIF"" FROM productos_formulas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idIF")

    End Function

    ''' <summary>
    ''' Each row gives the product id and two display strings, description - code and code -
    ''' description, ordered by description. A product with several formulas appears once per
    ''' formula.
    ''' </summary>
    Public Function getProductosFormulasCombo_DataSet(Optional ByVal strFiltro As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, _
                                                       Optional ByVal idTipo As Long = 0, Optional ByVal discontinuadoOtro As String = "") As DataSet

        Dim dataS As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "
        query += "p.des_producto "
        query += " || " & "' - '" & " || "
        query += "p.cod_producto "
        query += "AS ""Detalle"", "
        query += "p.cod_producto "
        query += " || " & "' - '" & " || "
        query += "p.des_producto "
        query += "AS ""Código"" "
        ' These are inner joins, so a formula is dropped when its operator, product, or the
        ' product's tipo, rubro or marca has no matching row.
        query += "FROM productos_formulas pf, "
        query += "operarios o, "
        query += "productos p, "
        query += "Productos_Tipos AS pt, "
        query += "Productos_Rubros AS pr, "
        query += "productos_marcas AS pm "
        query += "WHERE pf.fk_id_producto = p.id_producto "
        query += "AND pf.fk_id_operario = o.id_operario "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If
        If discontinuadoOtro <> "" Then
            Select Case discontinuadoOtro
                Case "No Mostrar Discontinuados"
                    query += "AND p.discontinuado = False "
                Case "Mostrar Solo Discontinuados"
                    query += "AND p.discontinuado = True "
                Case "Mostrar Todos"
                Case ""
            End Select
        End If
        If strFiltro <> "" Then
            ' Single quotes are doubled and the text is wrapped in %, so "ab" matches any value
            ' containing ab, case-insensitively. A % or _ typed by the user still acts as a
            ' wildcard.
            strFiltro = "%" & strFiltro.Replace("'", "''") & "%"
            query += "AND ((p.cod_producto ILIKE '" & strFiltro & "') "
            query += "or (p.des_producto ILIKE '" & strFiltro & "') "
            query += "or (pt.des_producto_tipo ILIKE '" & strFiltro & "') "
            query += "or (pm.des_producto_marca ILIKE '" & strFiltro & "') "
            query += "or (pr.des_producto_rubro ILIKE '" & strFiltro & "') "
            query += "or (pf.obs_producto_formula ILIKE '" & strFiltro & "')) "
        End If

        query += "ORDER BY "
        query += "p.des_producto "

        dataS = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return dataS


    End Function

    ''' <summary>
    ''' Adds, per formula, Items as the count of its items and Total Neto as the sum of quantity
    ''' times net price. A formula with no items gets Items 0 and a NULL Total Neto, because SUM
    ''' over no rows is NULL. A non-zero idProducto limits the list to that product's formulas. Rows
    ''' are sorted by code, then description.
    ''' </summary>
    Public Function getProductosFormulas_DataSet(Optional ByVal strFiltro As String = "", Optional ByVal idRubro As Long = 0, Optional ByVal idMarca As Long = 0, _
                                                       Optional ByVal idTipo As Long = 0, Optional ByVal discontinuadoOtro As String = "", Optional ByVal idProducto As Long = 0) As DataSet

        Dim dataS As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pf.id_producto_formula AS ""ID"", "
        query += "p.id_producto AS ""IDproducto"", "
        query += "p.cod_producto AS ""Código"", "
        query += "p.des_producto AS ""Detalle"", "
        query += "pr.des_producto_rubro AS ""Rubro"", "
        query += "pm.des_producto_marca AS ""Marca"", "
        query += "pt.des_producto_tipo AS ""Tipo"", "
        query += "pf.can_producto_formula AS ""Cantidad"", "
        query += "(SELECT COUNT(pfi.id_producto_formula_item) FROM productos_formulas_items AS pfi WHERE pfi.fk_id_producto_formula = pf.id_producto_formula) "
        query += "AS ""Items"", "
        query += "(SELECT SUM(pfi.can_producto_formula_item * pfi.imp_neto_producto_formula_item) FROM productos_formulas_items AS pfi WHERE pfi.fk_id_producto_formula = pf.id_producto_formula) "
        query += "AS ""Total Neto"", "
        query += "pf.fec_ult_act_producto_formula AS ""Ultima Act."", "
        query += "pf.obs_producto_formula AS ""Obs."", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM productos_formulas pf, "
        query += "operarios o, "
        query += "productos p, "
        query += "Productos_Tipos AS pt, "
        query += "Productos_Rubros AS pr, "
        query += "productos_marcas AS pm "
        query += "WHERE pf.fk_id_producto = p.id_producto "
        query += "AND pf.fk_id_operario = o.id_operario "
        query += "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query += "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query += "AND p.fk_id_producto_tipo = pt.id_producto_tipo "
        If idRubro <> 0 Then
            query += "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query += "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idTipo <> 0 Then
            query += "AND p.fk_id_producto_tipo = " & idTipo & " "
        End If
        If discontinuadoOtro <> "" Then
            Select Case discontinuadoOtro
                Case "No Mostrar Discontinuados"
                    query += "AND p.discontinuado = False "
                Case "Mostrar Solo Discontinuados"
                    query += "AND p.discontinuado = True "
                Case "Mostrar Todos"
                Case ""
            End Select
        End If
        If strFiltro <> "" Then
            strFiltro = "%" & strFiltro.Replace("'", "''") & "%"
            query += "AND ((p.cod_producto ILIKE '" & strFiltro & "') "
            query += "or (p.des_producto ILIKE '" & strFiltro & "') "
            query += "or (pt.des_producto_tipo ILIKE '" & strFiltro & "') "
            query += "or (pm.des_producto_marca ILIKE '" & strFiltro & "') "
            query += "or (pr.des_producto_rubro ILIKE '" & strFiltro & "') "
            query += "or (pf.obs_producto_formula ILIKE '" & strFiltro & "')) "
        End If

        If idProducto <> 0 Then
            query += "AND pf.fk_id_producto = " & idProducto & " "
        End If

        query += "ORDER BY "
        query += "p.cod_producto, "
        query += "p.des_producto "

        dataS = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return dataS


    End Function

    ''' <summary>
    ''' Moves the cursor of the result currently held by conPostgreSQL; results from the DataSet
    ''' methods above come back as DataSets and are not read through these helpers.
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
