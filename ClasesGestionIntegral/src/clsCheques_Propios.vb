' Reads cheques from the Cheques_Propios table in PostgreSQL and returns them either as DataSets
' for grids or as summed amounts. Every query method follows the same path. It replaces the shared
' conPostgreSQL object with a new connection and builds SQL text in the query field by
' concatenation. Most then append optional WHERE clauses from their arguments. The method runs the
' query and closes the connection in a Finally block. The small cursor helpers act on whatever
' result that shared object holds, so they reflect only the query that ran last.
Imports System.Data.Odbc
Public Class clsCheques_Propios

    ''' <summary>
    ''' Used only by the three importe methods, to turn the summed Importe field into a Double.
    ''' </summary>
    Private util As clsUtilidades
    ''' <summary>
    ''' Holds the SQL text for the current call. Every query method starts it with a plain
    ''' assignment before appending, so text from an earlier call never carries over.
    ''' </summary>
    Private query As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns the highest id_cheque_propio as text. MAX yields exactly one row even for an empty
    ''' table, with a null value in that case.
    ''' </summary>
    Public Function MaximoValor() As String

        ' Each query method builds a fresh connection object and assigns it to the shared
        ' variable. This discards whatever result the cursor helpers were reading.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_cheque_propio) AS idChequePropio "
        query &= "FROM Cheques_Propios"

        Try
            conPostgreSQL.consultas(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

        ' Reads the idChequePropio alias defined in the SELECT above. The alias and the field name
        ' must be kept in step.
        Return conPostgreSQL.getCampo("idChequePropio")

    End Function

    'TRAE TODOS LOS CHEQUES PROPIOS DE UNA CUENTA BANCARIA ENTRE LAS FECHAS DADAS.
    Public Function getCheques_Propios_Completo_DataSet(ByVal idCuentaBancaria As Long, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroTipoFecha As String = "", Optional ByVal FiltroNro As String = "", Optional ByVal FiltroProveedor As String = "", Optional ByVal strTipo As String = "") As DataSet

        ' Unlike the other lists, this one has no ACTIVO condition, so cheques in every state
        ' appear, along with an Estado column. An idCuentaBancaria of 0 lists every account. Each
        ' optional text filter is skipped when it is empty.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_propio AS ""ID"", "
        query &= "cp.fec_ven_cheque_propio AS ""Vencimiento"", "
        query &= "cp.nro_cheque_propio AS ""Número"", "
        query &= "cp.tipo_cheque_propio AS ""Tipo"", "
        query &= "cp.fec_ent_cheque_propio AS ""Entregado"", "
        query &= "cb.nro_cuenta_bancaria "
        query &= "|| ' - ' || "
        query &= "b.des_banco AS ""Cuenta"", "
        query &= "cp.imp_cheque_propio AS ""Importe"", "

        ' Destinatario is not wrapped in Coalesce here, so it is null for a cheque that is not in
        ' any payment. Because it is a scalar subquery, PostgreSQL raises an error if one cheque
        ' links to more than one payment row.
        query &= "(SELECT "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Proveedores as pro, "
        query &= "Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) AS ""Destinatario"", "

        ' Medio joins two Coalesce pieces. A cheque in payment branch 2, number 15 gives 'Pago
        ' 2-15', a cheque in a fund movement gives 'Movimiento Fondo' plus its description, type
        ' and category, and a cheque with neither gives an empty string. Coalesce is needed
        ' because || with a NULL yields NULL in PostgreSQL, which would blank the column whenever
        ' either side is missing.
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "'Pago ' || p.nro_suc_pago || '-' || p.nro_pago "
        query &= "FROM Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"
        query &= "Coalesce("
        query &= "(SELECT 'Movimiento Fondo ' || "
        query &= "mf.des_movimiento_fondo "
        query &= "|| ' ' || "
        query &= "mft.des_movimiento_fondo_tipo "
        query &= "|| ' ' || "
        query &= "mfc.des_movimiento_fondo_categoria "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "movimientos_fondos_tipos AS mft, "
        query &= "movimientos_fondos_categorias AS mfc, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "AS ""Medio"",  "
        query &= "cp.estado_cheque_propio AS ""Estado"" "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb, "
        query &= "Bancos AS b "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "

        ' Doubling single quotes keeps a value such as O'Brien inside the SQL string literal.
        If strTipo <> "" Then
            query &= "AND cp.tipo_cheque_propio = '" & Replace(strTipo, "'", "''") & "' "
        End If

        ' Zero means no account filter.
        If idCuentaBancaria <> 0 Then
            query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' The Destinatario subquery is repeated because PostgreSQL cannot reference a SELECT alias
        ' in WHERE. A cheque with no payment makes the subquery null, so the ILIKE comparison is
        ' not true and the cheque is dropped whenever this filter is set. The % wrapping gives a
        ' case-insensitive substring match: 'sur' becomes '%sur%'.
        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query &= "AND "
            query &= "(SELECT "
            query &= "pro.raz_soc_proveedor "
            query &= "FROM Proveedores as pro, "
            query &= "Pagos as p, "
            query &= "Cheques_Propios_en_Pagos as cpp "
            query &= "WHERE p.fk_id_proveedor = pro.id_proveedor "
            query &= "AND p.id_pago = cpp.fk_id_pago "
            query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
            query &= "ILIKE '" & FiltroProveedor & "' "
        End If
        ' Substring match on the cheque number, so '12' matches any number containing those two
        ' digits.
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query &= "AND (cp.nro_cheque_propio ILIKE '" & FiltroNro & "') "
        End If
        ' Both bounds must be given. With only one, no date condition is added at all. CDate
        ' parses using the current culture. Text that is not a date throws here, inside the Try,
        ' so the Finally still closes the connection.
        If fechaDesde <> "" And fechaHasta <> "" Then

            ' The times make BETWEEN cover the whole first and last day. Without 23:59:59, a
            ' timestamp later than midnight on the last day would fall outside the range.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            ' The match is exact, including the accent in "Emisión". Any other FiltroTipoFecha
            ' value adds no date condition even when both dates are set.
            Select Case FiltroTipoFecha
                Case "Emisión"
                    query &= "AND (cp.fec_ent_cheque_propio BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "Vencimiento"
                    query &= "AND (cp.fec_ven_cheque_propio BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select

        End If

        ' Rows come back by due date, earliest first.
        query &= "ORDER BY cp.fec_ven_cheque_propio "

        getCheques_Propios_Completo_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function
    ''' <summary>
    ''' Lists only ACTIVO cheques of one account whose due date is on or after fechaDesde. The
    ''' account condition is always added, with no special meaning for 0. Visado is returned as
    ''' dd/MM/yyyy text and stays null for cheques that are not visado.
    ''' </summary>
    Public Function getCheques_Propios_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Long, ByVal fechaDesde As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_propio AS ""ID"", "
        query &= "cp.nro_cheque_propio AS ""Número"", "
        query &= "cp.tipo_cheque_propio AS ""Tipo"", "
        query &= "cp.fec_ent_cheque_propio AS ""Entregado"", "

        query &= "to_char(cp.fec_visado_cheque_propio,'dd/MM/yyyy') AS ""Visado"", "
        query &= "cp.fec_ven_cheque_propio AS ""Vencimiento"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "cp.imp_cheque_propio AS ""Importe"", "

        ' In this list Destinatario is the supplier name from the payment, followed by 'Movimiento
        ' Fondo' and the movement description, type and category. Either part becomes an empty
        ' string when the link is missing, so a cheque with neither shows an empty string rather
        ' than null.
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "pro.raz_soc_proveedor "
        query &= "From Proveedores As pro, "
        query &= "Pagos As p, "
        query &= "Cheques_Propios_en_Pagos As cpp "
        query &= "Where p.fk_id_proveedor = pro.id_proveedor "
        query &= " And p.id_pago = cpp.fk_id_pago "
        query &= "And cpp.fk_id_cheque_propio = cp.id_cheque_propio)  "
        query &= ",'') "
        query &= "|| "

        query &= "Coalesce( "
        query &= "(SELECT 'Movimiento Fondo ' || "
        query &= "mf.des_movimiento_fondo "
        query &= "|| ' ' || "
        query &= "mft.des_movimiento_fondo_tipo "
        query &= "|| ' ' ||  "
        query &= "mfc.des_movimiento_fondo_categoria "
        query &= "From movimientos_fondos As mf, "
        query &= "movimientos_fondos_tipos As mft, "
        query &= "movimientos_fondos_categorias As mfc, "
        query &= "cheques_propios_en_movimientos_fondos As cpmf "
        query &= "Where mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= " And mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "And mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= " And cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "As ""Destinatario"", "

        ' Same Medio expression as in the full list: 'Pago branch-number' and/or the fund movement
        ' text, concatenated without a separator.
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "'Pago ' || p.nro_suc_pago || '-' || p.nro_pago "
        query &= "FROM Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"
        query &= "Coalesce("
        query &= "(SELECT 'Movimiento Fondo ' || "
        query &= "mf.des_movimiento_fondo "
        query &= "|| ' ' || "
        query &= "mft.des_movimiento_fondo_tipo "
        query &= "|| ' ' || "
        query &= "mfc.des_movimiento_fondo_categoria "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "movimientos_fondos_tipos AS mft, "
        query &= "movimientos_fondos_categorias AS mfc, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "AS ""Medio""  "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        ' "VISADOS" keeps cheques that have a visado date and "NO VISADOS" keeps those without
        ' one. Any other non-empty value adds no condition.
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NULL) "
            End Select
        End If
        ' Only a lower bound is applied. The date is widened to midnight, so cheques due at any
        ' time on that day are included.
        If fechaDesde <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (cp.fec_ven_cheque_propio >= '" & fechaDesde & "') "
        End If
        query &= "ORDER BY cp.fec_ven_cheque_propio"

        getCheques_Propios_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Sums the Importe of ACTIVO cheques. An idCuentaBancaria of 0 sums over every account, and
    ''' visado and date filters work as in the lists. The date bound uses a strict less-than against
    ''' 23:59:59 of fechaHasta, while the conciliation total uses less-or-equal.
    ''' </summary>
    Public Function traerImporteChequesPropios_HastaFecha(ByVal idCuentaBancaria As Long, Optional ByVal fechaHasta As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' SUM returns one row even when no cheque matches, with a null Importe. That null goes
        ' through util.obtenerNumeroNoNulo rather than the Else branch.
        query &= "SUM(cp.imp_cheque_propio) "
        query &= "AS Importe "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        If idCuentaBancaria <> 0 Then
            query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NULL) "
            End Select
        End If
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ven_cheque_propio < '" & fechaHasta & "') "
        End If

        ' consultas loads the result into the shared connection object. estaVacio and getCampo
        ' below read from it.
        conPostgreSQL.consultas(query)

        ' An empty result returns 0. Otherwise the Importe alias from the SELECT is read.
        If Not conPostgreSQL.estaVacio Then
            traerImporteChequesPropios_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteChequesPropios_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function


    ''' <summary>
    ''' Reads the id_cheque field from the current row of whatever result the shared connection
    ''' object last loaded.
    ''' </summary>
    Public Function getid_cheque() As Long
        Return conPostgreSQL.getCampo("id_cheque")
    End Function


    ''' <summary>
    ''' Moves the shared result to its next row. The return value comes straight from the connection
    ''' object.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports whether the result the shared connection object holds has no rows.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    ''' <summary>
    ''' Moves the shared result back to its first row.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the result the shared connection object holds.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
    ''' <summary>
    ''' Lists ACTIVO cheques due within a date range, with the bank name, day of month and week
    ''' number. It is grouped by week for a calendar-style view. An IDCuentaBancaria of 0 covers
    ''' every account. The strVisado argument adds no condition in this method.
    ''' </summary>
    Public Function getCheques_Propios_EntreFecha_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String, Optional ByVal IDCuentaBancaria As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_propio AS ""ID"", "
        query &= "cp.nro_cheque_propio AS ""Número"", "
        query &= "cp.tipo_cheque_propio AS ""Tipo"", "
        query &= "cp.fec_ent_cheque_propio AS ""Entregado"", "

        ' Dia is the day of the month of the due date. Semana is the week number formatted with
        ' '00'. In PostgreSQL that format zero-pads to two digits after a space reserved for the
        ' sign, so week 7 becomes ' 07'.
        query &= "date_part('day'::text, cp.fec_ven_cheque_propio) AS ""Dia"", "
        query &= "to_char(date_part('WEEK'::text, cp.fec_ven_cheque_propio),'00') AS ""Semana"", "

        query &= "cp.fec_ven_cheque_propio AS ""Vencimiento"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "cp.imp_cheque_propio AS ""Importe"", "
        query &= "b.des_banco AS ""Banco"", "

        ' Destino is the supplier name from the payment followed by the fund movement description.
        ' The middle '' adds nothing, so when both exist they run together. When neither exists
        ' the result is an empty string.
        query &= "Coalesce("
        query &= "(select pro.raz_soc_proveedor FROM cheques_propios_en_pagos as cpp, "
        query &= "pagos as p, proveedores as pro "
        query &= "where cpp.fk_id_cheque_propio = cp.id_cheque_propio "
        query &= "and cpp.fk_id_pago = p.id_pago "
        query &= "and p.fk_id_proveedor = pro.id_proveedor) "
        query &= ",'') "
        query &= "|| '' || "

        query &= "Coalesce( "
        query &= "(select mf.des_movimiento_fondo FROM cheques_propios_en_movimientos_fondos as cpmf,  "
        query &= "movimientos_fondos as mf "
        query &= "where cpmf.fk_id_cheque_propio = cp.id_cheque_propio "
        query &= "and cpmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query &= ",'') AS ""Destino"" "

        query &= "FROM Cheques_Propios AS cp, "
        query &= "Bancos AS b, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "

        ' The account filter is applied on the Cuentas_Bancarias side of the join, which matches
        ' cp.fk_id_cuenta_bancaria through the join condition.
        If IDCuentaBancaria <> 0 Then
            query &= "AND cb.id_cuenta_bancaria = " & IDCuentaBancaria & " "
        End If

        ' Both bounds are needed, and each is widened to whole days as in the other lists. With
        ' one bound missing, every ACTIVO cheque is listed.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ven_cheque_propio BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY "
        ' The sort key is the year digits followed by the padded week text, and it is compared as
        ' text. Row order within one week is not fixed. The year is the ISO year of that week, so
        ' days at the turn of the year sort together with the rest of their week.
        query &= "date_part('isoyear'::text, cp.fec_ven_cheque_propio) || to_char(date_part('WEEK'::text, cp.fec_ven_cheque_propio),'00') "

        getCheques_Propios_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists ACTIVO cheques of one account by delivery date, fec_ent_cheque_propio, rather than by
    ''' due date. That column appears twice, as Entregado and as Fecha, and it drives both the range
    ''' filter and the sort.
    ''' </summary>
    Public Function getCheques_Propios_x_idCuentaBancaria_EntreFecha_DataSet_OrdenPago(ByVal idCuentaBancaria As Long, ByVal fechaDesde As String, ByVal fechaHasta As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_propio AS ""ID"", "
        query &= "cp.nro_cheque_propio AS ""Número"", "
        query &= "cp.tipo_cheque_propio AS ""Tipo"", "
        query &= "cp.fec_ent_cheque_propio AS ""Entregado"", "
        query &= "cp.fec_ent_cheque_propio AS ""Fecha"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "cp.imp_cheque_propio AS ""Importe"", "

        ' Not wrapped in Coalesce, so Destinatario is null for cheques without a payment. More
        ' than one payment row for a cheque raises an error, because this is a scalar subquery.
        query &= "(SELECT "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Proveedores as pro, "
        query &= "Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) AS ""Destinatario"", "

        query &= "Coalesce("
        query &= "(SELECT "
        query &= "'Pago ' || p.nro_suc_pago || '-' || p.nro_pago "
        query &= "FROM Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"
        query &= "Coalesce("
        query &= "(SELECT 'Movimiento Fondo ' || "
        query &= "mf.des_movimiento_fondo "
        query &= "|| ' ' || "
        query &= "mft.des_movimiento_fondo_tipo "
        query &= "|| ' ' || "
        query &= "mfc.des_movimiento_fondo_categoria "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "movimientos_fondos_tipos AS mft, "
        query &= "movimientos_fondos_categorias AS mfc, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "AS ""Medio""  "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' The range applies only when both dates are given, and it runs from the start of the
        ' first day to the end of the last day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ent_cheque_propio BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY cp.fec_ent_cheque_propio"

        getCheques_Propios_x_idCuentaBancaria_EntreFecha_DataSet_OrdenPago = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists ACTIVO cheques of one account due up to and including the end of fechaHasta, with the
    ''' same visado filter and Visado text column as the lower-bound list.
    ''' </summary>
    Public Function getCheques_Propios_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Long, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_propio AS ""ID"", "
        query &= "cp.nro_cheque_propio AS ""Número"", "
        query &= "cp.tipo_cheque_propio AS ""Tipo"", "
        query &= "cp.fec_ent_cheque_propio AS ""Entregado"", "
        query &= "to_char(cp.fec_visado_cheque_propio,'dd/MM/yyyy') AS ""Visado"", "
        query &= "cp.fec_ven_cheque_propio AS ""Vencimiento"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "cp.imp_cheque_propio AS ""Importe"", "

        ' Destinatario here is the supplier name followed by the bare movement description, with
        ' no 'Movimiento Fondo' prefix and no type or category. Each part falls back to an empty
        ' string.
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Proveedores as pro, "
        query &= "Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"


        query &= "Coalesce("
        query &= "(SELECT mf.des_movimiento_fondo "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= " AS ""Destinatario"", "
        ' Medio again joins the payment text and the full fund movement text. Each side becomes an
        ' empty string when the cheque has no such link.
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "'Pago ' || p.nro_suc_pago || '-' || p.nro_pago "
        query &= "FROM Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"
        query &= "Coalesce("
        query &= "(SELECT 'Movimiento Fondo ' || "
        query &= "mf.des_movimiento_fondo "
        query &= "|| ' ' || "
        query &= "mft.des_movimiento_fondo_tipo "
        query &= "|| ' ' || "
        query &= "mfc.des_movimiento_fondo_categoria "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "movimientos_fondos_tipos AS mft, "
        query &= "movimientos_fondos_categorias AS mfc, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "AS ""Medio""  "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        ' The visado filter follows the same rules as the other lists.
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NULL) "
            End Select
        End If
        ' Less-or-equal against 23:59:59 keeps cheques due at any time on the last day. An empty
        ' fechaHasta leaves the upper bound open.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ven_cheque_propio <= '" & fechaHasta & "') "
        End If
        query &= "ORDER BY cp.fec_ven_cheque_propio"

        getCheques_Propios_x_idCuentaBancaria_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Same columns and visado filter as the up-to-date list, but bounded on both sides of the due
    ''' date. The account condition is always added.
    ''' </summary>
    Public Function getCheques_Propios_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Long, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "cp.id_cheque_propio AS ""ID"", "
        query &= "cp.nro_cheque_propio AS ""Número"", "
        query &= "cp.tipo_cheque_propio AS ""Tipo"", "
        query &= "cp.fec_ent_cheque_propio AS ""Entregado"", "
        query &= "to_char(cp.fec_visado_cheque_propio,'dd/MM/yyyy') AS ""Visado"", "
        query &= "cp.fec_ven_cheque_propio AS ""Vencimiento"", "
        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "cp.imp_cheque_propio AS ""Importe"", "
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Proveedores as pro, "
        query &= "Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"


        ' Movement description without prefix, type or category. This matches the up-to-date list
        ' rather than the lower-bound one.
        query &= "Coalesce("
        query &= "(SELECT mf.des_movimiento_fondo "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "

        query &= " AS ""Destinatario"", "
        query &= "Coalesce("
        query &= "(SELECT "
        query &= "'Pago ' || p.nro_suc_pago || '-' || p.nro_pago "
        query &= "FROM Pagos as p, "
        query &= "Cheques_Propios_en_Pagos as cpp "
        query &= "WHERE p.id_pago = cpp.fk_id_pago "
        query &= "AND cpp.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "||"
        query &= "Coalesce("
        query &= "(SELECT 'Movimiento Fondo ' || "
        query &= "mf.des_movimiento_fondo "
        query &= "|| ' ' || "
        query &= "mft.des_movimiento_fondo_tipo "
        query &= "|| ' ' || "
        query &= "mfc.des_movimiento_fondo_categoria "
        query &= "FROM movimientos_fondos AS mf, "
        query &= "movimientos_fondos_tipos AS mft, "
        query &= "movimientos_fondos_categorias AS mfc, "
        query &= "cheques_propios_en_movimientos_fondos AS cpmf "
        query &= "WHERE mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mf.id_movimiento_fondo = cpmf.fk_id_movimiento_fondo "
        query &= "AND cpmf.fk_id_cheque_propio = cp.id_cheque_propio) "
        query &= ",'') "
        query &= "AS ""Medio""  "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' "VISADOS" and "NO VISADOS" are the only values that add a condition.
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (cp.fec_visado_cheque_propio IS NULL) "
            End Select
        End If
        ' With one date missing there is no date condition, so every ACTIVO cheque of the account
        ' is returned.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ven_cheque_propio BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY cp.fec_ven_cheque_propio"

        getCheques_Propios_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' The total used for conciliation always filters by the given account, has no visado filter,
    ''' and includes cheques due at any time on fechaHasta through less-or-equal. An empty
    ''' fechaHasta sums every ACTIVO cheque of the account.
    ''' </summary>
    Public Function traerImporteChequesPropios_HastaFechaConciliacionBancaria(ByVal idCuentaBancaria As Long, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "SUM(cp.imp_cheque_propio) "
        query &= "AS Importe "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ven_cheque_propio <= '" & fechaHasta & "') "
        End If

        ' A null sum from no matching cheques is handled by util.obtenerNumeroNoNulo. The Else
        ' branch covers only an empty result.
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteChequesPropios_HastaFechaConciliacionBancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteChequesPropios_HastaFechaConciliacionBancaria = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function
    ''' <summary>
    ''' Sums ACTIVO cheques due between two dates. An account of 0 means every account, and the
    ''' range is skipped unless both dates are given.
    ''' </summary>
    Public Function traerImporteChequesPropios_EntreFecha(ByVal idCuentaBancaria As Long, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query &= "SUM(cp.imp_cheque_propio) "
        query &= "AS Importe "
        query &= "FROM Cheques_Propios AS cp, "
        query &= "Cuentas_Bancarias AS cb "
        query &= "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cp.estado_cheque_propio = 'ACTIVO' "
        If idCuentaBancaria <> 0 Then
            query &= "AND cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' Each bound is widened to whole days, so the range from day A to day B includes every
        ' cheque due on A or B at any time.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cp.fec_ven_cheque_propio BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Runs through consultas, not consultas_DataSet, because the single Importe field is read
        ' back from the shared connection object.
        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteChequesPropios_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteChequesPropios_EntreFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

End Class
