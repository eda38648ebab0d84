''' <summary>
''' Builds and runs PostgreSQL queries over fund movements (movimientos_fondos) and returns
''' DataSets, the highest movement ID, or a monthly total as a Double. Each query method puts a new
''' clsConectarPostgreSQL into conPostgreSQL, which is declared outside this class. It opens the
''' connection, runs the SQL assembled in the query field, and closes it again. The cursor helpers
''' siguiente, estaVacio, primero and CantidadRegistros read whatever connection object the most
''' recent query left there. No stored amount column is read: every amount is recomputed from
''' correlated subqueries, one per payment table linked to the movement, each defaulting to zero.
''' </summary>
Public Class clsMovimientos_Fondos

    ''' <summary>
    ''' SQL text buffer shared by all methods. Each method resets it with a plain assignment before
    ''' appending, so no text carries over between calls, but two overlapping calls on one instance
    ''' would write into the same buffer.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Used only by getImporte_MovimientosFondosPorMes, to turn the aggregated Importe field into a
    ''' number.
    ''' </summary>
    Dim util As clsUtilidades

    ''' <summary>
    ''' Only util is prepared here. The database connection is created fresh inside each query
    ''' method rather than once per instance.
    ''' </summary>
    Public Sub New()

        util = New clsUtilidades()

    End Sub

    ''' <summary>
    ''' Returns the largest id_movimiento_fondo as a string. On an empty table, MAX still returns
    ''' one row, but its value is SQL NULL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_movimiento_fondo) AS idmovimiento_fondo FROM movimientos_fondos"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' getCampo is read after closeConection, so it relies on the result that consultas left in
        ' conPostgreSQL. Keep it after consultas.
        Return conPostgreSQL.getCampo("idmovimiento_fondo")

    End Function

    ''' <summary>
    ''' Lists movements with a computed Importe plus type, category, user and cash box. Empty
    ''' strings and zero IDs mean "no filter" for the optional parameters. Filters are appended in
    ''' order after the fixed join conditions, each beginning with AND so the WHERE clause stays
    ''' valid.
    ''' </summary>
    Public Function getMovimientosFondos_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", _
                                                 Optional ByVal FiltroDetalle As String = "", Optional ByVal FiltroIDTipo As Long = 0, Optional ByVal FiltroIDCategoria As Long = 0, _
                                                 Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As DataSet


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally block closes the connection even when building the SQL throws, for example
        ' if CBool or CDate cannot convert their input. The open call sits before the Try, so it
        ' is outside that protection.
        Try

        query = "SELECT "
        query += "mf.id_movimiento_fondo AS ""ID"", "
        query += "mf.fec_movimiento_fondo AS ""Fecha"", "
        query += "mf.des_movimiento_fondo AS ""Detalle"", "

        'EFECTIVO
        query += "Coalesce("
        ' Each payment term is a correlated subquery keyed on mf.id_movimiento_fondo and wrapped
        ' in Coalesce(...,0). Without that wrapper, a movement with no rows in one payment table
        ' would make the whole addition NULL. Cash rows are multiplied by imp_equivalente_peso
        ' before summing; for example, 50 × 20 gives 1000.
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Movimientos_Fondos AS empmf "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empmf.fk_id_efectivo_medio_de_pago "

        ' A non-zero caja restricts this term to payment lines tagged with that box. The same
        ' condition is repeated in every term and again on mf.fk_id_caja in the outer WHERE.
        If FiltroIDCaja <> 0 Then
            query += "AND empmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'OTRO MEDIO
        query += "Coalesce("
        ' Other payment means are summed at face value, with no conversion factor.
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Movimientos_Fondos AS ompmf "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompmf.fk_id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query += "AND ompmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CUENTA BANCARIA
        query += "Coalesce("
        ' Bank account movements linked to the movement are summed as stored, so their sign passes
        ' straight into Importe.
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbmf.fk_id_movimiento_cuenta_bancaria "

        If FiltroIDCaja <> 0 Then
            query += "AND mcbmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "

        query += ",0)"
        query += " + "

        'tarjetas_creditos_propias_en_Movimientos_Fondos 
        query += "Coalesce("
        ' This term reads a single table with no join, because the amount lives on the link row
        ' itself.
        query += "(SELECT SUM(tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo) "
        query += "FROM "
        query += "tarjetas_creditos_propias_en_Movimientos_Fondos AS tcpmf "
        query += "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        If FiltroIDCaja <> 0 Then
            query += "AND tcpmf.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' The closing parenthesis comes after the optional caja condition, because here the
        ' movement key is the first WHERE condition rather than the last.
        query += ") "
        query += ",0)"
        query += " + "

        'CHEQUES
        query += "Coalesce("
        ' Third-party cheques linked to the movement, summed as stored.
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Movimientos_Fondos AS cmf "
        query += "WHERE "
        query += "c.id_cheque = cmf.fk_id_cheque "

        If FiltroIDCaja <> 0 Then
            query += "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'TARJETA CREDITO
        query += "Coalesce("
        ' Credit card movements linked through their link table, summed as stored.
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Movimientos_Fondos AS mtcmf "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcmf.fk_id_movimiento_tarjeta_credito "

        If FiltroIDCaja <> 0 Then
            query += "AND mtcmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CHEQUES_PROPIOS
        query += "ABS("
        ' Own cheques are added as the absolute value of their sum. For example, with cash 100,
        ' every other term 0, and an own-cheque sum of -250, Importe is 100 + 250 = 350.
        query += "Coalesce("
        query += "(SELECT SUM(chp.imp_cheque_propio) "
        query += "FROM "
        query += "Cheques_Propios AS chp, "
        query += "Cheques_Propios_en_Movimientos_Fondos AS cpmf "
        query += "WHERE "
        query += "chp.id_cheque_propio = cpmf.fk_id_cheque_propio "

        If FiltroIDCaja <> 0 Then
            query += "AND cpmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += ")"

        ' The alias is quoted so the DataSet column keeps its capital letter.
        query += " As ""Importe"", "

        query += "mf.es_ctacte AS ""CtaCte"", "
        query += "mft.des_movimiento_fondo_tipo AS ""Tipo"", "
        query += "mfc.des_movimiento_fondo_categoria AS ""Categoría"", "
        query += "o.des_operario AS ""Usuario"", "
        query += "c.des_caja AS ""Caja"", "
        query += "mf.es_ingreso AS ""Ingreso"", "
        query += "mf.es_egreso AS ""Egreso"", "
        query += "mf.obs_movimiento_fondo AS ""Observaciones"" "
        ' The comma-separated FROM list plus the WHERE equalities act as inner joins. A movement
        ' with no matching operario, caja, tipo or categoria row does not appear.
        query += "FROM movimientos_fondos AS mf, "
        query += "operarios AS o, "
        query += "movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc, "
        query += "cajas AS c "
        query += "WHERE mf.fk_id_operario = o.id_operario "
        query += "AND mf.fk_id_caja = c.id_caja "
        query += "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query += "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "

        If esCtaCte <> "" Then
            ' CBool accepts strings such as "True", "False" or numeric text, and CStr turns the
            ' result back into True/False, which PostgreSQL reads as a boolean literal. Any other
            ' non-empty text makes CBool throw.
            query += "AND mf.es_ctacte = " & CStr(CBool(esCtaCte)) & " "
        End If

        ' Only the exact strings "Ingreso" and "Egreso" add a condition. Any other value,
        ' including empty, leaves both kinds in the result.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
        End Select

        If FiltroDetalle <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal. The text is then
            ' wrapped in % for a case-insensitive substring match, so "caja" becomes '%caja%'. Any
            ' % or _ typed by the user still act as wildcards.
            FiltroDetalle = "%" & Replace(FiltroDetalle, "'", "''") & "%"
            query += "AND (mf.des_movimiento_fondo ILIKE '" + FiltroDetalle + "') "
        End If

        ' This outer filter keeps only movements owned by the box. The per-term conditions above
        ' separately limit which payment lines are counted.
        If FiltroIDCaja <> 0 Then
            query += "AND (mf.fk_id_caja = " + CStr(FiltroIDCaja) + ") "
        End If

        If FiltroIDTipo <> 0 Then
            query += "AND (mf.fk_id_movimiento_fondo_tipo = " + CStr(FiltroIDTipo) + ") "
        End If

        If FiltroIDCategoria <> 0 Then
            ' Category is filtered through the type's category join, not through a column on the
            ' movement itself.
            query += "AND (mfc.id_movimiento_fondo_categoria = " + CStr(FiltroIDCategoria) + ") "
        End If

        ' Both bounds must be non-empty, otherwise no date condition is added at all. A single
        ' bound is ignored.
        If fechaDesde <> "" And fechaHasta <> "" Then

            ' CDate parses the input using the current culture. The result is rewritten in ISO
            ' form and padded to cover the whole first and last day, so passing the same day as
            ' both bounds returns that entire day.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (mf.fec_movimiento_fondo BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "

        End If

        query += "ORDER BY mf.fec_movimiento_fondo"

        ' Assigning to the function name sets the return value. The Finally block still runs
        ' afterwards to close the connection.
        getMovimientosFondos_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
        conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Returns each distinct movement description once, sorted. This is suitable for filling a pick
    ''' list that feeds FiltroDetalle.
    ''' </summary>
    Public Function getDescripciones_de_MovimientosFondos_DataSet() As DataSet


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT des_movimiento_fondo AS ""Descripción"" "
        query += "FROM movimientos_fondos "
        query += "ORDER BY des_movimiento_fondo "


        getDescripciones_de_MovimientosFondos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The cursor helpers below do not run a query of their own. They act on conPostgreSQL as left
    ''' by the last query method, so call one of those first.
    ''' </summary>
    Public Function siguiente() As Boolean

        siguiente = conPostgreSQL.Siguiente

    End Function

    Public Function estaVacio() As Boolean

        estaVacio = conPostgreSQL.estaVacio

    End Function

    Public Sub primero()

        conPostgreSQL.Primero()

    End Sub

    ''' <summary>
    ''' Reports the row count of the last query run through conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Long

        CantidadRegistros = conPostgreSQL.TotalFilas

    End Function

    ''' <summary>
    ''' Variant of getMovimientosFondos_DataSet for a cash-box view. It has no CtaCte or Caja
    ''' columns, applies no outer mf.fk_id_caja condition, and drops rows whose computed Importe is
    ''' zero. Its parameters behave the same as in that method.
    ''' </summary>
    Public Function getMovimientosFondosCaja_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", _
                                                 Optional ByVal FiltroDetalle As String = "", Optional ByVal FiltroIDTipo As Long = 0, Optional ByVal FiltroIDCategoria As Long = 0, _
                                                 Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal strIngresoEgreso As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "mf.id_movimiento_fondo AS ""ID"", "
        query += "mf.fec_movimiento_fondo AS ""Fecha"", "
        query += "mf.des_movimiento_fondo AS ""Detalle"", "
        'EFECTIVO
        query += "Coalesce("
        ' Unlike the other listing queries, this sum has six terms. There is no term for
        ' tarjetas_creditos_propias_en_Movimientos_Fondos.
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Movimientos_Fondos AS empmf "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empmf.fk_id_efectivo_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query += "AND empmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "
        'OTRO MEDIO
        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Movimientos_Fondos AS ompmf "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompmf.fk_id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query += "AND ompmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "
        'CUENTA BANCARIA
        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbmf.fk_id_movimiento_cuenta_bancaria "

        If FiltroIDCaja <> 0 Then
            query += "AND mcbmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "

        query += ",0)"
        query += " + "
        'CHEQUES
        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Movimientos_Fondos AS cmf "
        query += "WHERE "
        query += "c.id_cheque = cmf.fk_id_cheque "

        If FiltroIDCaja <> 0 Then
            query += "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "
        'TARJETA CREDITO
        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Movimientos_Fondos AS mtcmf "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcmf.fk_id_movimiento_tarjeta_credito "

        If FiltroIDCaja <> 0 Then
            query += "AND mtcmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CHEQUES_PROPIOS
        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(chp.imp_cheque_propio) "
        query += "FROM "
        query += "Cheques_Propios AS chp, "
        query += "Cheques_Propios_en_Movimientos_Fondos AS cpmf "
        query += "WHERE "
        query += "chp.id_cheque_propio = cpmf.fk_id_cheque_propio "

        If FiltroIDCaja <> 0 Then
            query += "AND cpmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += ")"

        query += " As ""Importe"", "

        query += "mft.des_movimiento_fondo_tipo AS ""Tipo"", "
        query += "mfc.des_movimiento_fondo_categoria AS ""Categoría"", "
        query += "o.des_operario AS ""Usuario"", "
        query += "mf.es_ingreso AS ""Ingreso"", "
        query += "mf.es_egreso AS ""Egreso"", "
        query += "mf.obs_movimiento_fondo AS ""Observaciones"" "
        ' Cajas is not joined here, so movements are not limited to one owning box. Box selection
        ' happens only through the payment-line conditions.
        query += "FROM movimientos_fondos AS mf, "
        query += "operarios AS o, "
        query += "movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc "
        query += "WHERE mf.fk_id_operario = o.id_operario "
        query += "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query += "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "

        If esCtaCte <> "" Then
            ' Same boolean conversion as in getMovimientosFondos_DataSet. Text that cannot be
            ' converted throws before any query is run.
            query += "AND mf.es_ctacte = " & CStr(CBool(esCtaCte)) & " "
        End If

        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
        End Select

        If FiltroDetalle <> "" Then
            FiltroDetalle = "%" & Replace(FiltroDetalle, "'", "''") & "%"
            query += "AND (mf.des_movimiento_fondo ILIKE '" + FiltroDetalle + "') "
        End If

        If FiltroIDTipo <> 0 Then
            query += "AND (mf.fk_id_movimiento_fondo_tipo = " + CStr(FiltroIDTipo) + ") "
        End If

        If FiltroIDCategoria <> 0 Then
            query += "AND (mfc.id_movimiento_fondo_categoria = " + CStr(FiltroIDCategoria) + ") "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (mf.fec_movimiento_fondo BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "

        End If

        ' The full Importe expression is repeated because PostgreSQL cannot refer to an output
        ' alias in WHERE. Any change to the SELECT terms must be copied here, or the listed amount
        ' and the filter will disagree.
        query += "AND ("

        'EFECTIVO
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Movimientos_Fondos AS empmf "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empmf.fk_id_efectivo_medio_de_pago "

        ' With a box filter, a movement survives only if some payment line carries that box. Take
        ' a movement paid with 100 cash in box A and a 200 cheque in box B: filtering on B gives
        ' Importe 200 and the row is kept, while filtering on C gives 0 and the row is dropped.
        If FiltroIDCaja <> 0 Then
            query += "AND empmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'OTRO MEDIO
        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Movimientos_Fondos AS ompmf "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompmf.fk_id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query += "AND ompmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CUENTA BANCARIA
        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbmf.fk_id_movimiento_cuenta_bancaria "

        If FiltroIDCaja <> 0 Then
            query += "AND mcbmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "

        query += ",0)"
        query += " + "

        'CHEQUES
        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Movimientos_Fondos AS cmf "
        query += "WHERE "
        query += "c.id_cheque = cmf.fk_id_cheque "

        If FiltroIDCaja <> 0 Then
            query += "AND cmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'TARJETA CREDITO
        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Movimientos_Fondos AS mtcmf "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcmf.fk_id_movimiento_tarjeta_credito "

        If FiltroIDCaja <> 0 Then
            query += "AND mtcmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CHEQUES_PROPIOS
        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(chp.imp_cheque_propio) "
        query += "FROM "
        query += "Cheques_Propios AS chp, "
        query += "Cheques_Propios_en_Movimientos_Fondos AS cpmf "
        query += "WHERE "
        query += "chp.id_cheque_propio = cpmf.fk_id_cheque_propio "

        If FiltroIDCaja <> 0 Then
            query += "AND cpmf.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query += "AND cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += ")"

        query += ") "
        ' Without a box filter, this still removes movements whose terms add up to zero.
        query += " <> 0 "


        query += "ORDER BY mf.fec_movimiento_fondo"

        getMovimientosFondosCaja_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
        conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists movements in a range of whole months, taking only the year and month from the two
    ''' dates. There is no box, detail, type or category filter, and no Try/Finally around the work.
    ''' </summary>
    Public Function getMovimientosFondosEntreFecha_DataSet(ByVal esCtaCte As String, ByVal desdeFecha As DateTime, ByVal hastaFecha As DateTime, _
                                                 Optional ByVal strIngresoEgreso As String = "") As DataSet


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "mf.id_movimiento_fondo AS ""ID"", "
        query += "mf.fec_movimiento_fondo AS ""Fecha"", "
        query += "mf.des_movimiento_fondo AS ""Detalle"", "

        'EFECTIVO
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Movimientos_Fondos AS empmf "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empmf.fk_id_efectivo_medio_de_pago "
        ' No caja condition exists in these terms, so every linked payment line counts.
        query += "AND empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'OTRO MEDIO
        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Movimientos_Fondos AS ompmf "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompmf.fk_id_otro_medio_de_pago "
        query += "AND ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CUENTA BANCARIA
        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbmf.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CHEQUES
        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Movimientos_Fondos AS cmf "
        query += "WHERE "
        query += "c.id_cheque = cmf.fk_id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'TARJETA CREDITO
        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Movimientos_Fondos AS mtcmf "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcmf.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'tarjetas_creditos_propias_en_Movimientos_Fondos 
        query += "Coalesce("
        ' This listing includes the own-credit-card term, giving seven terms as in
        ' getMovimientosFondos_DataSet.
        query += "(SELECT SUM(tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo) "
        query += "FROM "
        query += "tarjetas_creditos_propias_en_Movimientos_Fondos AS tcpmf "
        query += "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += ") "
        query += ",0)"
        query += " + "

        'CHEQUES_PROPIOS
        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(chp.imp_cheque_propio) "
        query += "FROM "
        query += "Cheques_Propios AS chp, "
        query += "Cheques_Propios_en_Movimientos_Fondos AS cpmf "
        query += "WHERE "
        query += "chp.id_cheque_propio = cpmf.fk_id_cheque_propio "
        query += "AND cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += ")"

        query += " As ""Importe"", "

        query += "mft.des_movimiento_fondo_tipo AS ""Tipo"", "
        query += "mfc.des_movimiento_fondo_categoria AS ""Categoría"", "
        query += "o.des_operario AS ""Usuario"", "
        query += "c.des_caja AS ""Caja"", "
        query += "mf.es_ingreso AS ""Ingreso"", "
        query += "mf.es_egreso AS ""Egreso"", "
        query += "mf.obs_movimiento_fondo AS ""Observaciones"" "
        query += "FROM movimientos_fondos AS mf, "
        query += "operarios AS o, "
        query += "movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc, "
        query += "cajas AS c "
        query += "WHERE mf.fk_id_operario = o.id_operario "
        ' Cajas is joined here to supply the Caja column. Movements without a matching box
        ' therefore drop out.
        query += "AND mf.fk_id_caja = c.id_caja "
        query += "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query += "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "

        If esCtaCte <> "" Then
            query += "AND mf.es_ctacte = " & CStr(CBool(esCtaCte)) & " "
        End If

        ' The outer emptiness check does not change anything: the Select Case alone already
        ' ignores any value other than "Ingreso" and "Egreso".
        If strIngresoEgreso <> "" Then

            Select Case strIngresoEgreso
                Case "Ingreso"
                    query += "AND (mf.es_ingreso = True) "
                Case "Egreso"
                    query += "AND (mf.es_egreso = True) "
            End Select
        End If

        ' Lower bound at month granularity: a row passes if its year is later, or if both its
        ' month and its year are at or past the start. Take a start of month 11 of year Y: a row
        ' in month 12 of Y passes the second branch, while a row in month 12 of Y-1 fails both
        ' branches.
        query += "AND ((date_part('year', mf.fec_movimiento_fondo) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', mf.fec_movimiento_fondo) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', mf.fec_movimiento_fondo) >= " & desdeFecha.Year & ")) "

        ' Upper bound, mirrored. Take an end of month 2 of year Y+1: month 1 of Y+1 passes the
        ' second branch, month 12 of Y passes the first (Y < Y+1), and month 3 of Y+1 fails both.
        query += "AND ((date_part('year', mf.fec_movimiento_fondo) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', mf.fec_movimiento_fondo) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', mf.fec_movimiento_fondo) <= " & hastaFecha.Year & ")) "

        query += "ORDER BY mf.fec_movimiento_fondo"

        getMovimientosFondosEntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns the total Importe of all movements in one calendar month. intMes is compared
    ''' directly with date_part, so only 1–12 can match anything. No joins restrict the movements,
    ''' so type, category, box and user play no part.
    ''' </summary>
    Public Function getImporte_MovimientosFondosPorMes(ByVal esCtaCte As String, ByVal intMes As Integer, ByVal intAnio As Integer, ByVal strIngresoEgreso As String) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' The outer SUM adds up the per-movement totals built from the seven Coalesce terms inside
        ' it.
        query += "SUM( "

        'EFECTIVO
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Movimientos_Fondos AS empmf "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empmf.fk_id_efectivo_medio_de_pago "
        query += "AND empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'OTRO MEDIO
        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Movimientos_Fondos AS ompmf "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompmf.fk_id_otro_medio_de_pago "
        query += "AND ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CUENTA BANCARIA
        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbmf.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CHEQUES
        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Movimientos_Fondos AS cmf "
        query += "WHERE "
        query += "c.id_cheque = cmf.fk_id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'TARJETA CREDITO
        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Movimientos_Fondos AS mtcmf "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcmf.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'tarjetas_creditos_propias_en_Movimientos_Fondos 
        query += "Coalesce("
        query += "(SELECT SUM(tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo) "
        query += "FROM "
        query += "tarjetas_creditos_propias_en_Movimientos_Fondos AS tcpmf "
        query += "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += ") "
        query += ",0)"
        query += " + "

        'CHEQUES_PROPIOS
        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(chp.imp_cheque_propio) "
        query += "FROM "
        query += "Cheques_Propios AS chp, "
        query += "Cheques_Propios_en_Movimientos_Fondos AS cpmf "
        query += "WHERE "
        query += "chp.id_cheque_propio = cpmf.fk_id_cheque_propio "
        query += "AND cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += ")"
        query += ") "

        query += " As ""Importe"" "

        query += "FROM movimientos_fondos AS mf "
        ' WHERE 1 = 1 lets every optional condition below begin with AND, whichever of them are
        ' present.
        query += "WHERE 1 = 1 "

        If esCtaCte <> "" Then
            query += "AND mf.es_ctacte = " & CStr(CBool(esCtaCte)) & " "
        End If

        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
        End Select

        query += "AND (date_part('year', mf.fec_movimiento_fondo) = " & intAnio & ") "
        query += "AND (date_part('month', mf.fec_movimiento_fondo) = " & intMes & ") "

        ' consultas is used instead of consultas_DataSet because only one aggregated field is
        ' needed. Without GROUP BY, the aggregate returns exactly one row, and that row holds NULL
        ' when no movement matches.
        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio = False) Then
            ' A month with no movements reaches this branch with a NULL Importe, which passes
            ' through util.obtenerNumeroNoNulo before being returned as a Double.
            getImporte_MovimientosFondosPorMes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            getImporte_MovimientosFondosPorMes = 0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Totals movements between two dates, grouped by the category's des_grupo_estado_resultado.
    ''' The three string parameters choose which groups appear. Both dates are required, because
    ''' CDate fails on empty text; Try/Finally still closes the connection when that happens.
    ''' </summary>
    Public Function getMovimientosFondos_EntreFecha_Dataset(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strIngresoEgreso As String, _
                                                    ByVal strIgualA As String, ByVal strDistintoA1 As String, ByVal strDistintoA2 As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' One output row per group name. Each row's Total is the sum of every matching movement's
        ' computed amount.
        query += "mfc.des_grupo_estado_resultado AS ""Grupo"", "

        query += "SUM( "

        'EFECTIVO
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Movimientos_Fondos AS empmf "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empmf.fk_id_efectivo_medio_de_pago "
        query += "AND empmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'OTRO MEDIO
        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Movimientos_Fondos AS ompmf "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompmf.fk_id_otro_medio_de_pago "
        query += "AND ompmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CUENTA BANCARIA
        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbmf.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'CHEQUES
        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Movimientos_Fondos AS cmf "
        query += "WHERE "
        query += "c.id_cheque = cmf.fk_id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'TARJETA CREDITO
        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Movimientos_Fondos AS mtcmf "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcmf.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += " + "

        'tarjetas_creditos_propias_en_Movimientos_Fondos 
        query += "Coalesce("
        query += "(SELECT SUM(tcpmf.imp_tarjeta_credito_propia_en_movimiento_fondo) "
        query += "FROM "
        query += "tarjetas_creditos_propias_en_Movimientos_Fondos AS tcpmf "
        query += "WHERE tcpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += ") "
        query += ",0)"
        query += " + "

        'CHEQUES_PROPIOS
        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(chp.imp_cheque_propio) "
        query += "FROM "
        query += "Cheques_Propios AS chp, "
        query += "Cheques_Propios_en_Movimientos_Fondos AS cpmf "
        query += "WHERE "
        query += "chp.id_cheque_propio = cpmf.fk_id_cheque_propio "
        query += "AND cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ",0)"
        query += ")"

        query += ") "

        query += " As ""Total"" "
        ' Tipos and categorias are joined only to reach the group name. Operarios and cajas are
        ' not joined, so they do not restrict the rows.
        query += "FROM movimientos_fondos AS mf, "
        query += "movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc "
        query += "WHERE mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query += "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "

        Select Case strIngresoEgreso
            Case "Ingreso"
                query += "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query += "AND (mf.es_egreso = True) "
        End Select

        ' Keeps a single named group. The <> '' guard also means an empty group name can never
        ' match, even when other conditions are combined with it.
        If strIgualA <> "" Then
            query += "AND (mfc.des_grupo_estado_resultado <> '' "
            query += "AND mfc.des_grupo_estado_resultado = '" & Replace(strIgualA, "'", "''") & "') "
        End If

        ' Excludes empty group names, the first named group, and the second one if given.
        ' strDistintoA2 has no effect unless strDistintoA1 is also set.
        If strDistintoA1 <> "" Then
            query += "AND (mfc.des_grupo_estado_resultado <> '' "
            query += "AND mfc.des_grupo_estado_resultado <> '" & Replace(strDistintoA1, "'", "''") & "' "
            If strDistintoA2 <> "" Then
                query += "AND mfc.des_grupo_estado_resultado <> '" & Replace(strDistintoA2, "'", "''") & "') "
            Else
                ' Closes the parenthesis that was opened before strDistintoA1 when no second
                ' exclusion follows.
                query += ") "
            End If
        End If

        ' When neither strIgualA nor strDistintoA2 is set, empty group names are still excluded.
        ' With only strDistintoA1 set, the <> '' check then appears twice, which leaves the result
        ' unchanged. NULL group names never pass a <> comparison in SQL, so they are excluded
        ' whenever any of these conditions is present.
        If strIgualA = "" And strDistintoA2 = "" Then
            query += "AND (mfc.des_grupo_estado_resultado <> '') "
        End If

        ' Same whole-day expansion as in the listing query: CDate parses each bound, which is then
        ' padded to 00:00:00 and 23:59:59 and compared with BETWEEN.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query += "AND (mf.fec_movimiento_fondo BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "

        ' There is no ORDER BY, so PostgreSQL may return the groups in any order. Callers that
        ' need a fixed order must sort the DataSet themselves.
        query += "GROUP BY mfc.des_grupo_estado_resultado "

        getMovimientosFondos_EntreFecha_Dataset = conPostgreSQL.consultas_DataSet(query)

        Finally
        conPostgreSQL.closeConection()
        End Try

    End Function

End Class
