''' <summary>
''' Builds PostgreSQL queries over the Cheques table and the tables that link each cheque to
''' receipts, payments, fund movements, bank accounts, cash movements and box transfers, then runs
''' them and returns either a DataSet for a listing or a single total or count. Every query method
''' assigns a new connection object to conPostgreSQL and opens it, assembles SQL in the query field
''' from fixed fragments plus filter values, runs it and closes the connection; most of them do the
''' closing in a Finally block. Optional filters are appended only when their argument is non-empty
''' or non-zero, and date arguments are parsed with CDate and rewritten as 'yyyy-MM-dd hh:mm:ss'
''' literals. A group of small cursor methods (getid_cheque, siguiente, estaVacio, primero,
''' CantidadRegistros) runs no query of its own and reads whatever result the last query left in
''' conPostgreSQL, so those methods only make sense after a query method has run.
''' </summary>
Public Class clsCheques
    ''' <summary>
    ''' SQL text under construction; each query method starts it with a plain assignment and then
    ''' appends with +=, so text from an earlier call never carries into the next one. Because one
    ''' instance shares this field, two calls on the same instance must not build queries at the
    ''' same time.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Used only by the methods that return one number: the aggregate read back from the connection
    ''' goes through util.obtenerNumeroNoNulo before it is returned.
    ''' </summary>
    Private util As clsUtilidades

    '//////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////
    ' FUNCIONES
    '//////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////

    '//////////////////////////////////////////////////////////////////////////////////
    'CONSTRUCTOR VACIO
    '//////////////////////////////////////////////////////////////////////////////////
    Public Sub New()
        ' Creates the helper that the total and count methods call; those methods use util without
        ' checking it, so it has to exist from construction on.
        util = New clsUtilidades
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////
    'MAXIMO VALOR
    '//////////////////////////////////////////////////////////////////////////////////
    'La función obtiene el valor máximo del campo primario y así poder ingresar un
    'nuevo campo con id consecutivo.
    Public Function MaximoValor() As String
        ' The result stays as the String read from the connection, with no arithmetic here;
        ' turning it into the next consecutive id is left to whoever calls this.
        Dim maxCampoPrimario As String

        ' Assigning a new connection object replaces whatever conPostgreSQL held before, so after
        ' this call the cursor methods lower in the class see this query's result.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX over the whole table always produces exactly one row; when Cheques has no rows, that
        ' row holds NULL rather than a number.
        query = "SELECT MAX(id_cheque) AS idCheque FROM Cheques"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The value is read by the alias idCheque given in the SELECT above, after closeConection
        ' has been called.
        maxCampoPrimario = conPostgreSQL.getCampo("idCheque")

        Return maxCampoPrimario
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES EN CARTERA HASTA FECHA
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getChequesEnCarteraHastaFecha_DataSet(ByVal esCtaCte As String, ByVal fechaHasta As String) As DataSet
        ' Returns the cheques that were in hand at the end of the day fechaHasta: they came in
        ' before that moment and had not gone out by then. The connection is opened before Try, so
        ' a failure while opening skips the Finally. Any failure after that, including CDate
        ' rejecting the date or an error in the query, still reaches closeConection.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        ' Double-quoted aliases keep their exact case, accents, spaces and dots, such as "Número"
        ' and "Nro. Operación", and these become the column names of the returned result.
        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.tipo_cheque AS ""Tipo"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'ORIGEN:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Recibos:
        query += "(SELECT to_char(r.fec_recibo,'dd/mm/yyyy') || ' - '  || cl.raz_soc_cliente "
        query += "FROM Clientes AS cl, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        ' The subquery is correlated through c.id_cheque, so it is evaluated for each cheque row.
        ' It must yield at most one row per cheque; if a cheque were linked to two receipts,
        ' PostgreSQL would abort the whole query with a more-than-one-row error.
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente) "
        ' Coalesce turns a missing receipt into an empty string. In PostgreSQL, text || NULL is
        ' NULL, so without it a cheque that came in through a fund movement would get a NULL
        ' Origen instead of the movement text.
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' - '  || mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        ' Only movements flagged es_ingreso count as an origin. The same link table is read again
        ' below with es_egreso for the destination, so one link table can feed both columns for
        ' the same cheque.
        query += "AND mf.es_ingreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "AS ""Origen"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'DESTINO:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Pagos:
        query += "(SELECT to_char(p.fec_pago,'dd/mm/yyyy') || ' - '  || pro.raz_soc_proveedor "
        ' Destino concatenates up to three exits: a payment to a supplier, an outgoing fund
        ' movement and a deposit to a bank account. Each piece is joined with || and no separator,
        ' so a cheque with two exits shows both texts run together.
        query += "FROM Proveedores AS pro, "
        query += "Cheques_en_Pagos AS cp, "
        query += "Pagos AS p "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' - '  ||  mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "|| "
        'Cheques Depositados
        query += "Coalesce("
        ' Inside this subquery the alias b is declared again as bancos, which hides the outer
        ' Bancos b. So des_banco here is the bank of the deposit account, not the issuing bank
        ' shown in the Banco column. c.fec_dep_cheque still comes from the outer cheque; the joins
        ' only decide whether a bank-account link exists.
        query += "(SELECT to_char(c.fec_dep_cheque,'dd/mm/yyyy') || ' - ' || b.des_banco || ' - ' || cb.tipo_cuenta_bancaria || ' - ' || cb.nro_cuenta_bancaria "
        query += "FROM cuentas_bancarias AS cb, "
        query += "cheques_a_cuentas_bancarias AS ccb, "
        query += "bancos AS b "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND ccb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += ", '') "
        query += "AS ""Destino"", "
        query += "c.estado_cheque AS ""Estado"", "
        query += "c.nro_operacion_deposito_cheque AS ""Nro. Operación"" "
        ' Cheques and Bancos are joined through the WHERE clause, so a cheque whose fk_id_banco
        ' has no matching bank row does not appear at all.
        query += "FROM Cheques AS c, "
        query += "Bancos AS b "
        query += "WHERE c.fk_id_banco = b.id_banco "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            ' Added only when esCtaCte is non-empty. CBool converts the string, and the Boolean is
            ' concatenated as the text True or False, which PostgreSQL accepts as a boolean
            ' literal; for example "False" or "0" produces "tr.es_ctacte = False". Text that CBool
            ' cannot convert throws InvalidCastException before any SQL runs. A cheque passes if
            ' it came in through a receipt whose type has that es_ctacte value, or through an
            ' incoming fund movement with it.
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            ' The three closing parentheses end the IN subquery, the OR branch and the outer AND
            ' group, in that order. Without the outer group, the OR would bind against the AND
            ' conditions around it and widen the result.
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Fecha Hasta:
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        ' fechaHasta was turned into 'yyyy-MM-dd 23:59:59' just above, which is the last second of
        ' the given day; CDate reads the input using the current culture's date format. The entry
        ' test keeps a cheque whose receipt date or incoming movement date is before that moment.
        ' A cheque with neither link yields NULL on both sides of the OR, which is never true, so
        ' it is left out.
        query += "AND ("
        'Ingresó como recibo
        query += "(SELECT r.fec_recibo "
        query += "FROM Clientes AS cl, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente) "
        query += "< '" & fechaHasta & "' "
        query += "OR "
        'Ingresó como movimiento de fondos: 
        query += "(SELECT mf.fec_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_ingreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += "< '" & fechaHasta & "' ) "
        ' The exit group keeps a cheque if any exit is dated after the cutoff. A missing exit
        ' makes its comparison NULL rather than false, so a cheque with no recorded exit passes
        ' only through the estado alternative at the end of this group.
        query += "AND ( "
        'Egresó como pago:
        query += "(SELECT p.fec_pago "
        query += "FROM Proveedores AS pro, "
        query += "Cheques_en_Pagos AS cp, "
        query += "Pagos AS p "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor) "
        query += "> '" & fechaHasta & "'  "
        query += "OR "
        'Egresó como movimiento de fondos:
        query += "(SELECT mf.fec_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += "> '" & fechaHasta & "'  "
        query += "OR "
        'Egresó como cheque depositado
        query += "(SELECT c.fec_dep_cheque "
        query += "FROM cuentas_bancarias AS cb, "
        query += "cheques_a_cuentas_bancarias AS ccb, "
        query += "bancos AS b "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND ccb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "> '" & fechaHasta & "'  "
        query += "OR "
        'Egresó como movimiento de caja
        query += "(SELECT mc.fec_movimiento_caja "
        query += "FROM movimientos_caja AS mc, "
        query += "cheques_en_movimientos_caja AS cmc "
        query += "WHERE cmc.fk_id_cheque = c.id_cheque "
        query += "AND cmc.fk_id_movimiento_caja = mc.id_movimiento_caja) "
        query += "> '" & fechaHasta & "'  "
        'O está activo o fue rechazado y la fecha de rechazo es mayor a la fecha "hasta"
        query += "OR ((c.estado_cheque = 'Activo') or (c.estado_cheque = 'Rechazado' AND c.fec_rech_cheque > '" & fechaHasta & "')) "
        ' Closes the exit group opened by "AND ( ". In the last alternative, every 'Activo' cheque
        ' is kept regardless of dates, and a 'Rechazado' one only if its rejection date is after
        ' the cutoff. For example, a cheque rejected the day after the cutoff still counts as in
        ' hand on the cutoff day.
        query += ") "
        query += "ORDER BY c.fec_ven_cheque "
        ' The DataSet is assigned to the function name, and the Finally below still runs before
        ' the value reaches the caller.
        getChequesEnCarteraHastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            ' Runs on success and on any exception thrown inside Try, so the connection opened at
            ' the top is closed on every path past that point.
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES POR ESTADO
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getCheques_x_Estado_DataSet( _
        ByVal esCtaCte As String, _
        Optional ByVal fechaDesde As String = "", _
        Optional ByVal fechaHasta As String = "", _
        Optional ByVal FiltroNro As String = "", _
        Optional ByVal FiltroCliente As String = "", _
        Optional ByVal strEstado As String = "", _
        Optional ByVal FiltroNroOperacion As String = "", _
        Optional ByVal strTipo As String = "") As DataSet
        ' A general listing of cheques. Each optional filter is appended only when its argument is
        ' non-empty, so with every argument empty it returns each cheque that has a matching bank,
        ' ordered by expiry. The date range applies to the expiry date and only when both bounds
        ' are given.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.tipo_cheque AS ""Tipo"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'ORIGEN:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Recibos:
        query += "(SELECT to_char(r.fec_recibo,'dd/mm/yyyy') "
        query += "|| ' ' || "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        ' Pads the branch number and the receipt number with leading zeros to 4 and 8 digits.
        ' Branch 12 gives repeat('0', 4 - 2), which is '00', so it becomes '0012'; receipt 345
        ' becomes '00000345'. The printed part is then '0012-00000345'. repeat with a zero or
        ' negative count returns '', so longer numbers appear without padding.
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-' ||"
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo) "
        query += "|| ': '  ||  cl.raz_soc_cliente "
        query += "FROM Clientes AS cl, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Tipos_Recibos AS tr, "
        query += "Recibos AS r "
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        ' Tipos_Recibos adds the receipt type description. If any joined row is missing, the whole
        ' receipt subquery yields NULL and Coalesce leaves that part of Origen empty.
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        ' The literal ' M.F.: ' marks a fund movement in the text, so it can be told apart from a
        ' receipt entry, which uses ': ' before the client name.
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' M.F.: '  || mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_ingreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "AS ""Origen"", "
        'Caja de origen:
        'Si ingreso como recibo
        query += "Coalesce("
        ' Caja Origen reads the box stored on the link row itself (cr.fk_id_caja or
        ' cmf.fk_id_caja), not on the receipt or the movement. Its two parts are concatenated the
        ' same way as Origen, with each missing part becoming ''.
        query += "(SELECT ca.des_caja "
        query += "FROM Cajas AS ca, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_caja = ca.id_caja) "
        query += ", '') "
        'Si ingreso como movimiento de fondos:
        query += "|| "
        query += "Coalesce("
        query += "(SELECT ca.des_caja "
        query += "FROM Cajas AS ca, "
        query += "Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND mf.es_ingreso = True "
        query += "AND cmf.fk_id_caja = ca.id_caja) "
        query += ", '') "
        query += "AS ""Caja Origen"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'DESTINO:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Pagos:
        query += "(SELECT to_char(p.fec_pago,'dd/mm/yyyy') "
        query += "|| ' ' || "
        query += "tp.des_tipo_pago "
        query += "|| ' ' || "
        ' The same zero padding as the receipt number, applied here to the payment branch and
        ' payment number.
        query += "(((repeat('0', 4 - length(text(p.nro_suc_pago))) || p.nro_suc_pago) "
        query += "|| '-' ||"
        query += "repeat('0', 8 - length(text(p.nro_pago)))) || p.nro_pago) "
        query += "|| ': '  || pro.raz_soc_proveedor "
        query += "FROM Proveedores AS pro, "
        query += "Cheques_en_Pagos AS cp, "
        query += "Tipos_Pagos AS tp, "
        query += "Pagos AS p "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor) "
        query += ", '') "
        'Movimientos de Fondos:
        query += "|| "
        query += "Coalesce("
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' M.F.: '  || mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "|| "
        'Cheques Depositados
        query += "Coalesce("
        query += "(SELECT to_char(c.fec_dep_cheque,'dd/mm/yyyy') || ' ' || b.des_banco || ' - ' || cb.tipo_cuenta_bancaria || ' - ' || cb.nro_cuenta_bancaria "
        query += "FROM cuentas_bancarias AS cb, "
        query += "cheques_a_cuentas_bancarias AS ccb, "
        query += "bancos AS b "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND ccb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += ", '') "
        query += "AS ""Destino"", "
        'Caja de destino:
        'Si egreso como pago:
        query += "Coalesce("
        ' Caja Destino takes the box from the payment link or from an outgoing fund-movement link.
        ' A deposit to a bank account adds nothing here, so deposited cheques show an empty Caja
        ' Destino unless another link supplies one.
        query += "(SELECT ca.des_caja "
        query += "FROM Cajas AS ca, "
        query += "Cheques_en_Pagos AS cp "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_caja = ca.id_caja) "
        query += ", '') "
        'Si egreso como movimiento de fondos:
        query += "|| "
        query += "Coalesce("
        query += "(SELECT ca.des_caja "
        query += "FROM Cajas AS ca, "
        query += "Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_caja = ca.id_caja) "
        query += ", '') "
        query += "AS ""Caja Destino"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "c.loc_cheque AS ""Localidad"", "
        query += "c.estado_cheque AS ""Estado"", "
        query += "c.fec_ent_cheque AS ""Fecha Entrega"", "
        query += "c.fec_dep_cheque AS ""Fecha Depósito"", "
        query += "c.nro_operacion_deposito_cheque AS ""Nro. Operación"", "
        query += "c.fec_rech_cheque AS ""Fecha Rechazo"", "
        query += "Coalesce("
        ' Tercero, CUIT and Cuenta come from three separate lookups in Cheques_De_Terceros, each
        ' expecting at most one row per cheque. A cheque with no row there gets '' in all three
        ' columns.
        query += "(SELECT ct.des_cheque_de_tercero FROM Cheques_De_Terceros AS ct "
        query += "WHERE ct.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += "AS ""Tercero"", "
        query += "Coalesce("
        query += "(SELECT ct.cuit_cheque_de_tercero FROM Cheques_De_Terceros AS ct "
        query += "WHERE ct.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += "AS ""CUIT"", "
        query += "Coalesce("
        query += "(SELECT ct.cp_cheque_de_tercero FROM Cheques_De_Terceros AS ct "
        query += "WHERE ct.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += "AS ""Cuenta"" "
        query += "FROM Cheques AS c, "
        query += "Bancos AS b "
        query += "WHERE c.fk_id_banco = b.id_banco "
        'Filtro Tipo
        If strTipo <> "" Then
            ' Replace doubles each single quote so the value stays one SQL string literal: a'b is
            ' written as 'a''b'. Tipo is compared for exact equality, so case and spacing must
            ' match what is stored.
            query += "AND c.tipo_cheque = '" & Replace(strTipo, "'", "''") & "' "
        End If
        'Filtro Cliente
        If FiltroCliente <> "" Then
            ' The filter text is wrapped in % on both sides and matched with ILIKE, which makes it
            ' a case-insensitive contains test against the client of the cheque's receipt. A
            ' cheque that came in through a fund movement has no receipt client, so its subquery
            ' yields NULL and it drops out whenever this filter is set.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND (SELECT cl.raz_soc_cliente "
            query += "FROM Clientes AS cl, "
            query += "Cheques_en_Recibos AS cr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND cr.fk_id_recibo = r.id_recibo "
            query += "AND r.fk_id_cliente = cl.id_cliente) ILIKE '" & FiltroCliente & "' "
        End If
        'Filtro Estado
        If strEstado <> "" Then
            query += "AND (c.estado_cheque = '" & Replace(strEstado, "'", "''") & "') "
        End If
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            ' The same current-account test as in getChequesEnCarteraHastaFecha_DataSet. It is
            ' appended after the other filters, which changes nothing in the result because all of
            ' them are joined with AND.
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Número:
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query += "AND (c.nro_cheque ILIKE '" & FiltroNro & "') "
        End If
        'Filtro Número de Operación:
        If FiltroNroOperacion <> "" Then
            ' The value is matched as a case-insensitive substring of the deposit operation
            ' number. A cheque whose nro_operacion_deposito_cheque is NULL never satisfies ILIKE,
            ' so cheques without that number are dropped when this filter is set.
            FiltroNroOperacion = "%" & Replace(FiltroNroOperacion, "'", "''") & "%"
            query += "AND (c.nro_operacion_deposito_cheque ILIKE '" & FiltroNroOperacion & "') "
        End If
        'Filtro Fechas:
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Both bounds are required; if only one is given, no date filter is added at all.
            ' fechaDesde becomes 00:00:00 and fechaHasta 23:59:59 of their days, and BETWEEN
            ' includes both ends, so every moment of both days is covered.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (c.fec_ven_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY c.fec_ven_cheque "

        getCheques_x_Estado_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'ELIMINAR CHEQUES SIN ENLAZAR
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function eliminarCheques_sin_enlazar() As Boolean
        ' Deletes every cheque that no row in any of the five link tables refers to: receipts,
        ' fund movements, payments, bank accounts and cash movements. A cheque still referenced by
        ' even one of them is kept. The function returns whatever eliminacion reports for the
        ' DELETE.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Cheques "
        query += "WHERE id_cheque "
        query += "NOT IN (SELECT fk_id_cheque FROM Cheques_en_Recibos) "
        query += "AND id_cheque NOT IN (SELECT fk_id_cheque FROM Cheques_en_Movimientos_Fondos) "
        query += "AND id_cheque NOT IN (SELECT fk_id_cheque FROM Cheques_en_Pagos) "
        query += "AND id_cheque NOT IN (SELECT fk_id_cheque FROM Cheques_a_Cuentas_Bancarias) "
        query += "AND id_cheque NOT IN (SELECT fk_id_cheque FROM cheques_en_movimientos_caja) "

        eliminarCheques_sin_enlazar = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'OBTENER ID CHEQUES
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getid_cheque() As Int64
        ' Runs no query: it reads column id_cheque from the current row of the result last left in
        ' conPostgreSQL, and the value is converted to Int64 on return. It is meaningful only
        ' after some query has run through that object and before another query replaces it.
        Return conPostgreSQL.getCampo("id_cheque")
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'SIGUIENTE CHEQUES
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function siguiente() As Boolean
        ' Moves to the next row of the last result; the Boolean is whatever the connection's
        ' Siguiente reports.
        Return conPostgreSQL.Siguiente
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'ESTA VACIO
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function estaVacio() As Boolean
        ' Reports whether the last result held no rows. The total and count methods below make the
        ' same check before reading their value.
        Return conPostgreSQL.estaVacio
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'PRIMERO
    '//////////////////////////////////////////////////////////////////////////////////
    Public Sub primero()
        ' Goes back to the first row of the last result, so the rows can be walked again with
        ' siguiente.
        conPostgreSQL.Primero()
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////
    'CANTIDAD DE REGISTROS
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function CantidadRegistros() As Int64
        ' Row count of the last result held by conPostgreSQL, returned as Int64.
        Return conPostgreSQL.TotalFilas
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'TRAER IMPORTE CHEQUES DEPOSITADOS POR ID DE CUENTA BANCARIA HASTA FECHA
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha( _
        ByVal esCtaCte As String, _
        ByVal idCuentaBancaria As Int64, _
        Optional ByVal fechaHasta As String = "", _
        Optional ByVal strVisado As String = "") As Double
        ' Sums imp_cheque over cheques linked to bank accounts, with optional filters. An
        ' idCuentaBancaria of 0 means all accounts here, while the DataSet methods for a single
        ' account always apply the account condition.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' SUM always returns one row. When no cheque matches, that row holds NULL, so estaVacio is
        ' still False; the NULL then goes through util.obtenerNumeroNoNulo instead of reaching the
        ' Else branch.
        query += "SUM(c.imp_cheque) AS Importe "
        query += "FROM Cheques AS c, "
        query += "Cheques_a_Cuentas_Bancarias ccb "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Visado:
        Select Case strVisado
            Case "VISADOS"
                query += "AND (c.fec_visado_cheque IS NOT NULL) "
            Case "NO VISADOS"
                query += "AND (c.fec_visado_cheque IS NULL) "
            Case Else 'Si es ""
        End Select
        'Filtro Cuenta Bancaria:
        If idCuentaBancaria <> 0 Then
            query += "AND ccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If
        'Filtro Fecha Hasta:
        If fechaHasta <> "" Then
            ' The cutoff is the start of the given day with a strict <, so deposits on that day
            ' are not counted: for day D, only deposits before 'D 00:00:00' are summed. The
            ' conciliation variant at the end of the class uses 23:59:59 with <= instead, so it
            ' includes day D.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (c.fec_dep_cheque < '" & fechaHasta & "') "
        End If

        ' consultas leaves the single result row in conPostgreSQL, where estaVacio and getCampo
        ' read it just below.
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = False Then
            traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES POR ID DE CUENTA BANCARIA DESDE FECHA:
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getCheques_x_idCuentaBancaria_DesdeFecha_DataSet( _
        ByVal esCtaCte As String, _
        ByVal idCuentaBancaria As Int64, _
        ByVal fechaDesde As String, _
        ByVal strVisado As String) As DataSet
        ' Lists the cheques deposited to one account from fechaDesde onward, with the same visado
        ' and current-account filters as the totals method above. The account condition is always
        ' added here, so passing 0 matches only links stored with account 0.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "c.fec_dep_cheque AS ""Depósito"", "
        ' Visado is returned as text in 'dd/MM/yyyy', where MM is the month in to_char, while the
        ' other date columns keep their database type. A cheque that was never visaded gets NULL
        ' in this column.
        query += "to_char(c.fec_visado_cheque,'dd/MM/yyyy') AS ""Visado"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.tipo_cheque AS ""Tipo"" "
        query += "FROM Cheques AS c, "
        query += "Bancos AS b, "
        query += "Cheques_a_Cuentas_Bancarias ccb "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND c.fk_id_banco = b.id_banco "
        'Filtro Cuenta Bancaria:
        query += "AND ccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        'Filtro Visado:
        Select Case strVisado
            Case "VISADOS"
                query += "AND (c.fec_visado_cheque IS NOT NULL) "
            Case "NO VISADOS"
                query += "AND (c.fec_visado_cheque IS NULL) "
            Case Else 'si es "" no pone nada.
        End Select
        'Filtro Fecha Desde:
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' Uses >= the start of the day, so deposits on fechaDesde itself are included. This is
            ' the exact complement of the strict < used by
            ' traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha: for the same day, the
            ' total covers what came before and this list covers the rest.
            query += "AND (c.fec_dep_cheque >= '" & fechaDesde & "') "
        End If
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        query += "ORDER BY c.fec_dep_cheque "

        getCheques_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET NÚMEROS DE CHEQUES
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getNumeros_de_Cheques_DataSet() As DataSet
        ' Returns each distinct nro_cheque once, in ascending order; a NULL number, if any, forms
        ' one row and PostgreSQL places it last in ascending order. This method has no Try block:
        ' the connection is closed right after the DataSet is obtained.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT nro_cheque AS ""Numero"" "
        query += "FROM Cheques "
        query += "ORDER BY nro_cheque "

        getNumeros_de_Cheques_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET LOCALIDADES DE CHEQUES
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getLocalidades_de_Cheques_DataSet() As DataSet
        ' The same pattern as getNumeros_de_Cheques_DataSet, applied to loc_cheque: each distinct
        ' locality once, sorted.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT loc_cheque AS ""Localidad"" "
        query += "FROM Cheques "
        query += "ORDER BY loc_cheque "

        getLocalidades_de_Cheques_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES DEPOSITADOS
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getCheques_Depositados_DataSet( _
        ByVal esCtaCte As String, _
        Optional ByVal fechaDesde As String = "", _
        Optional ByVal fechaHasta As String = "", _
        Optional ByVal FiltroNro As String = "", _
        Optional ByVal FiltroCliente As String = "", _
        Optional ByVal IDCaja As Int64 = 0) As DataSet
        ' Lists the cheques whose estado_cheque is exactly 'Depositado', with optional filters for
        ' client, box, current account, number and deposit date. The date range and the ordering
        ' both use fec_dep_cheque.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.fec_dep_cheque AS ""Depósito"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.tipo_cheque AS ""Tipo"", "
        query += "Coalesce("
        ' The Caja column concatenates the box from a fund-movement link with the box from a
        ' receipt link. Each part becomes '' when absent, so the column shows whichever of the two
        ' exists.
        query += "(SELECT ca.des_caja "
        query += "FROM cheques_en_movimientos_fondos AS cmf, cajas AS ca "
        query += "WHERE cmf.fk_id_caja = ca.id_caja "
        query += "AND cmf.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += "||"
        query += "Coalesce("
        query += "(SELECT ca.des_caja "
        query += "FROM Cheques_en_Recibos AS cr, cajas AS ca "
        query += "WHERE cr.fk_id_caja = ca.id_caja "
        query += "AND cr.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += " AS ""Caja"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'ORIGEN:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Recibos:
        query += "(SELECT cl.raz_soc_cliente "
        query += "FROM Clientes AS cl, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        ' Here the fund-movement part of Origen is just the movement description, with no date and
        ' no es_ingreso condition.
        query += "(SELECT mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "AS ""Origen"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'DESTINO:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Pagos:
        query += "(SELECT to_char(p.fec_pago,'dd/mm/yyyy') || ' - '  || pro.raz_soc_proveedor "
        query += "FROM Proveedores AS pro, "
        query += "Cheques_en_Pagos AS cp, "
        query += "Pagos AS p "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' - '  ||  mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "|| "
        'Cheques Depositados
        query += "Coalesce("
        query += "(SELECT to_char(c.fec_dep_cheque,'dd/mm/yyyy') || ' - ' || b.des_banco || ' - ' || cb.tipo_cuenta_bancaria || ' - ' || cb.nro_cuenta_bancaria "
        query += "FROM cuentas_bancarias AS cb, "
        query += "cheques_a_cuentas_bancarias AS ccb, "
        query += "bancos AS b "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND ccb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += ", '') "
        query += "AS ""Destino"" "
        query += "FROM Cheques AS c, "
        query += "Bancos AS b "
        query += "WHERE c.fk_id_banco = b.id_banco "
        query += "AND c.estado_cheque = 'Depositado' "
        'Filtro Cliente
        If FiltroCliente <> "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND (SELECT cl.raz_soc_cliente "
            query += "FROM Clientes AS cl, "
            query += "Cheques_en_Recibos AS cr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND cr.fk_id_recibo = r.id_recibo "
            query += "AND r.fk_id_cliente = cl.id_cliente) ILIKE '" & FiltroCliente & "' "
        End If
        'Filtro ID caja:
        If IDCaja <> 0 Then
            ' Keeps cheques whose receipt link or fund-movement link carries box IDCaja. Each side
            ' compares c.id_cheque with a subquery that returns the cheque's own id when the link
            ' has that box and NULL otherwise, so the = is true only on a match. Zero skips the
            ' filter.
            query += "AND ((c.id_cheque = (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr "
            query += "WHERE cr.fk_id_cheque = c.id_cheque AND cr.fk_id_caja = " & IDCaja & ")) "
            query += "OR (c.id_cheque = (SELECT cmf.fk_id_cheque "
            query += "FROM cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque AND cmf.fk_id_caja = " & IDCaja & "))) "
        End If
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Número:
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query += "AND (c.nro_cheque ILIKE '" & FiltroNro & "') "
        End If
        'Filtro Fechas:
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Same both-bounds rule as in getCheques_x_Estado_DataSet, applied to the deposit date
            ' instead of the expiry.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (c.fec_dep_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY c.fec_dep_cheque "

        getCheques_Depositados_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES TRANSFERIDOS
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getCheques_Transferidos_DataSet( _
        ByVal esCtaCte As String, _
        Optional ByVal fechaDesde As String = "", _
        Optional ByVal fechaHasta As String = "", _
        Optional ByVal FiltroNro As String = "", _
        Optional ByVal FiltroCliente As String = "", _
        Optional ByVal IDCajaOrigen As Int64 = 0, _
        Optional ByVal IDCajaDestino As Int64 = 0, _
        Optional ByVal strEstado As String = "", _
        Optional ByVal strTipo As String = "") As DataSet
        ' Lists transfers of cheques between boxes, one row per cajas_transferencias_cheques
        ' record. A cheque moved twice therefore appears twice, and IDCTC identifies which
        ' transfer each row belongs to. Dates filter and sort by the transfer date, not by expiry.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "ctc.id_caja_transferencia_cheque AS ""IDCTC"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "ctc.fec_caja_transferencia_cheque AS ""Transferencia"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.estado_cheque AS ""Estado"", "
        query += "c.tipo_cheque AS ""Tipo"", "
        ' Inside these two subqueries the alias c is declared again as cajas, which hides the
        ' outer Cheques c. The conditions use ctc's origin and destination box ids, and des_caja
        ' is the name of that box.
        query += "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_origen = c.id_caja) AS ""Caja Origen"", "
        query += "(SELECT c.des_caja FROM cajas AS c WHERE ctc.fk_id_caja_destino = c.id_caja) AS ""Caja Destino"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'ORIGEN:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Recibos:
        query += "(SELECT cl.raz_soc_cliente "
        query += "FROM Clientes AS cl, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "AS ""Origen Cheque"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'DESTINO:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Pagos:
        query += "(SELECT to_char(p.fec_pago,'dd/mm/yyyy') || ' - '  || pro.raz_soc_proveedor "
        query += "FROM Proveedores AS pro, "
        query += "Cheques_en_Pagos AS cp, "
        query += "Pagos AS p "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' - '  ||  mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "|| "
        'Transferido a Cuenta Bancaria
        query += "Coalesce("
        query += "(SELECT to_char(c.fec_dep_cheque,'dd/mm/yyyy') || ' - ' || b.des_banco || ' - ' || cb.tipo_cuenta_bancaria || ' - ' || cb.nro_cuenta_bancaria "
        query += "FROM cuentas_bancarias AS cb, "
        query += "cheques_a_cuentas_bancarias AS ccb, "
        query += "bancos AS b "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND ccb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += ", '') "
        query += "AS ""Destino Cheque"" "
        query += "FROM Cheques AS c, "
        query += "cajas_transferencias_cheques AS ctc, "
        query += "Bancos AS b "
        ' The transfer table is joined directly, so a cheque with no transfer record does not
        ' appear, whatever its state.
        query += "WHERE ctc.fk_id_cheque = c.id_cheque "
        query += "AND c.fk_id_banco = b.id_banco "
        'Filtro Estado
        If strEstado <> "" Then
            query += "AND (c.estado_cheque = '" & Replace(strEstado, "'", "''") & "') "
        End If
        'Filtro Tipo
        If strTipo <> "" Then
            query += "AND c.tipo_cheque = '" & Replace(strTipo, "'", "''") & "' "
        End If
        'Filtro Cliente
        If FiltroCliente <> "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND (SELECT cl.raz_soc_cliente "
            query += "FROM Clientes AS cl, "
            query += "Cheques_en_Recibos AS cr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND cr.fk_id_recibo = r.id_recibo "
            query += "AND r.fk_id_cliente = cl.id_cliente) ILIKE '" & FiltroCliente & "' "
        End If
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Caja Origen:
        If IDCajaOrigen <> 0 Then
            ' The origin and destination box filters work independently; a value of 0 leaves that
            ' side unfiltered, so both can be combined or omitted.
            query += "AND ctc.fk_id_caja_origen = " & IDCajaOrigen & " "
        End If
        'Filtro Caja Destino:
        If IDCajaDestino <> 0 Then
            query += "AND ctc.fk_id_caja_destino = " & IDCajaDestino & " "
        End If
        'Filtro Número:
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query += "AND (c.nro_cheque ILIKE '" & FiltroNro & "') "
        End If
        'Filtro Fechas:
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' The both-bounds rule again, here applied to the transfer date
            ' ctc.fec_caja_transferencia_cheque.
            query += "AND (ctc.fec_caja_transferencia_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY ctc.fec_caja_transferencia_cheque "

        getCheques_Transferidos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES ACTIVOS PARA TRANSFERENCIA DE CAJA
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getChequesActivosParaTransferenciaDeCaja_DataSet( _
        ByVal esCtaCte As String, _
        Optional ByVal fechaDesde As String = "", _
        Optional ByVal fechaHasta As String = "", _
        Optional ByVal FiltroNro As String = "", _
        Optional ByVal FiltroCliente As String = "", _
        Optional ByVal IDCaja As Int64 = 0) As DataSet
        ' Lists 'Activo' cheques that can still be moved to another box. The NOT IN further down
        ' excludes any cheque already present in cajas_transferencias_cheques, whatever the date
        ' of that transfer. The optional date range filters by expiry.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.tipo_cheque AS ""Tipo"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'ORIGEN:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Recibos:
        query += "(SELECT cl.raz_soc_cliente "
        query += "FROM Clientes AS cl, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        query += "WHERE cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_cliente = cl.id_cliente) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_ingreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "AS ""Origen"", "
        '//////////////////////////////////////////////////////////////////////////////////////
        'DESTINO:
        '//////////////////////////////////////////////////////////////////////////////////////
        query += "Coalesce("
        'Pagos:
        query += "(SELECT to_char(p.fec_pago,'dd/mm/yyyy') || ' - '  || pro.raz_soc_proveedor "
        query += "FROM Proveedores AS pro, "
        query += "Cheques_en_Pagos AS cp, "
        query += "Pagos AS p "
        query += "WHERE cp.fk_id_cheque = c.id_cheque "
        query += "AND cp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor) "
        query += ", '') "
        query += "|| "
        'Movimientos de Fondos:
        query += "Coalesce("
        query += "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' - '  ||  mf.des_movimiento_fondo "
        query += "FROM Movimientos_Fondos AS mf, "
        query += "cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.fk_id_cheque = c.id_cheque "
        query += "AND mf.es_egreso = True "
        query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        query += ", '') "
        query += "|| "
        'Cheques Depositados
        query += "Coalesce("
        query += "(SELECT to_char(c.fec_dep_cheque,'dd/mm/yyyy') || ' - ' || b.des_banco || ' - ' || cb.tipo_cuenta_bancaria || ' - ' || cb.nro_cuenta_bancaria "
        query += "FROM cuentas_bancarias AS cb, "
        query += "cheques_a_cuentas_bancarias AS ccb, "
        query += "bancos AS b "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND ccb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += ", '') "
        query += "AS ""Destino"", "
        query += "c.loc_cheque AS ""Localidad"", "
        query += "Coalesce("
        query += "(SELECT ct.des_cheque_de_tercero FROM Cheques_De_Terceros AS ct "
        query += "WHERE ct.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += "AS ""Tercero"", "
        query += "Coalesce("
        query += "(SELECT ct.cuit_cheque_de_tercero FROM Cheques_De_Terceros AS ct "
        query += "WHERE ct.fk_id_cheque = c.id_cheque) "
        query += ", '') "
        query += "AS ""CUIT"", "
        ' Adds a constant boolean column set to true on every row; it is not read from any table.
        query += "True AS ""Transferir"" "
        query += "FROM Cheques AS c, "
        query += "Bancos AS b "
        query += "WHERE c.fk_id_banco = b.id_banco "
        query += "AND c.estado_cheque = 'Activo' "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Caja:
        If IDCaja <> 0 Then
            ' IDCaja matches the origin box recorded on the receipt link or on an incoming
            ' fund-movement link, comparing each scalar subquery with the id that CStr writes as
            ' digits. A cheque with neither link yields NULL on both sides and is excluded.
            query += "AND ("
            'Caja de origen:
            'en Recibos
            query += "(SELECT cr.fk_id_caja "
            query += "FROM Cheques_en_Recibos AS cr "
            query += "WHERE cr.fk_id_cheque = c.id_cheque" & ") = " & CStr(IDCaja) & " "
            'en Movimientos de Fondos:
            query += "OR "
            query += "(SELECT cmf.fk_id_caja "
            query += "FROM cheques_en_movimientos_fondos AS cmf, "
            query += "movimientos_fondos AS mf "
            query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
            query += "AND mf.es_ingreso = True "
            query += "AND cmf.fk_id_cheque = c.id_cheque" & ") = " & CStr(IDCaja) & ") "
        End If
        'No debe estar contenido en la Transferencia:
        query += "AND c.id_cheque NOT IN (SELECT ctc.fk_id_cheque "
        query += "FROM cajas_transferencias_cheques AS ctc) "
        'Filtro Cliente
        If FiltroCliente <> "" Then
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"
            query += "AND (SELECT cl.raz_soc_cliente "
            query += "FROM Clientes AS cl, "
            query += "Cheques_en_Recibos AS cr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND cr.fk_id_recibo = r.id_recibo "
            query += "AND r.fk_id_cliente = cl.id_cliente) ILIKE '" & FiltroCliente & "' "
        End If
        'Filtro Número:
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query += "AND (c.nro_cheque ILIKE '" & FiltroNro & "') "
        End If
        'Filtro Fechas:
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (c.fec_ven_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY c.fec_ven_cheque "

        getChequesActivosParaTransferenciaDeCaja_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'TRAER CANTIDAD DE CHEQUES ACTIVOS PARA TRANSFERENCIA DE CAJA
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function traerCantidadChequesActivosParaTransferenciaDeCaja( _
        ByVal esCtaCte As String, _
        ByVal fechaDesde As String, _
        ByVal fechaHasta As String, _
        ByVal IDCaja As Int64) As Integer
        ' Counts cheques of the same kind as the transfer listing, but under different rules. Both
        ' dates and IDCaja are required, and the box condition is always applied. The date range
        ' tests the date of the origin receipt or fund movement, not the expiry. An empty date
        ' makes CDate throw, and the Finally still closes the connection.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        ' COUNT always returns one row, holding 0 when nothing matches, so the Else branch below
        ' is only a fallback.
        query = "SELECT COUNT(c.id_cheque) AS ""Cantidad"" "
        query += "FROM Cheques AS c, "
        query += "Bancos AS b "
        query += "WHERE c.fk_id_banco = b.id_banco "
        query += "AND c.estado_cheque = 'Activo' "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Caja:
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        query += "AND ("
        'Caja de origen:
        'en Recibos
        query += "(SELECT cr.fk_id_caja "
        query += "FROM Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        query += "WHERE cr.fk_id_recibo = r.id_recibo "
        ' The date range sits inside the subquery. A receipt outside the range therefore makes the
        ' subquery return NULL, and the cheque fails this branch even when its box matches.
        query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query += "AND cr.fk_id_cheque = c.id_cheque" & ") = " & CStr(IDCaja) & " "
        'Caja de origen:
        'en Movimientos de Fondos:
        query += "OR "
        query += "(SELECT cmf.fk_id_caja "
        query += "FROM cheques_en_movimientos_fondos AS cmf, "
        query += "movimientos_fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND (mf.fec_movimiento_fondo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        query += "AND mf.es_ingreso = True "
        query += "AND cmf.fk_id_cheque = c.id_cheque" & ") = " & CStr(IDCaja) & ") "
        'No debe estar contenido en la Transferencia:
        query += "AND c.id_cheque NOT IN (SELECT ctc.fk_id_cheque "
        query += "FROM cajas_transferencias_cheques AS ctc) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = False Then
            ' The value read from the result goes through util.obtenerNumeroNoNulo and is then
            ' converted implicitly to the Integer return type.
            traerCantidadChequesActivosParaTransferenciaDeCaja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidadChequesActivosParaTransferenciaDeCaja = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'TRAER IMPORTE CHEQUES ACTIVOS
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function traerImporte_Cheques_Activos( _
            ByVal esCtaCte As String, _
            Optional ByVal fechaDesde As String = "", _
            Optional ByVal fechaHasta As String = "") As Double
        ' Sums imp_cheque over 'Activo' cheques, with an optional range on the expiry date. Unlike
        ' the listings, Bancos is not joined here, so cheques are summed whether or not their bank
        ' row exists.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT SUM(c.imp_cheque) AS ""Importe"" "
        query += "FROM Cheques AS c "
        query += "WHERE c.estado_cheque = 'Activo' "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Fecha Desde-Hasta:
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (c.fec_ven_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = False Then
            traerImporte_Cheques_Activos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Cheques_Activos = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES POR ID DE CUENTA BANCARIA ENTRE FECHAS
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getCheques_x_idCuentaBancaria_EntreFecha_DataSet( _
        ByVal esCtaCte As String, _
        ByVal idCuentaBancaria As Int64, _
        ByVal fechaDesde As String, _
        ByVal fechaHasta As String) As DataSet
        ' Lists the cheques deposited to one account between two dates. Unlike the other account
        ' listings, it also joins Cheques_en_Recibos and Recibos directly, so only cheques that
        ' came in through a receipt appear, once for each receipt link. Both Fecha and Depósito
        ' hold fec_dep_cheque.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.fec_dep_cheque AS ""Fecha"", "
        query += "c.fec_dep_cheque AS ""Depósito"", "
        query += "to_char(c.fec_visado_cheque,'dd/MM/yyyy') AS ""Visado"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.tipo_cheque AS ""Tipo"" "
        query += "FROM Cheques AS c, "
        query += "Bancos b, "
        query += "Cheques_a_Cuentas_Bancarias ccb, "
        query += "Cheques_en_Recibos AS cr, "
        query += "Recibos AS r "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND c.fk_id_banco = b.id_banco "
        query += "AND cr.fk_id_cheque = c.id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo "
        'Filtro Cuenta Bancaria
        query += "AND ccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            ' This subquery declares cr and r again, which hides the outer joined aliases inside
            ' it; its cr.fk_id_cheque = c.id_cheque still refers to the outer cheque row.
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Fecha Desde-Hasta:
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (c.fec_dep_cheque BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query += "ORDER BY c.fec_dep_cheque "

        getCheques_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'GET CHEQUES POR ID DE CUENTA BANCARIA HASTA FECHA
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function getCheques_x_idCuentaBancaria_HastaFecha_DataSet( _
        ByVal esCtaCte As String, _
        ByVal idCuentaBancaria As Int64, _
        ByVal fechaHasta As String, _
        ByVal strVisado As String) As DataSet
        ' Lists the cheques deposited to one account up to the end of fechaHasta, using 23:59:59
        ' with <=, so that whole day is included. An empty fechaHasta lists every deposit to the
        ' account. The visado and current-account filters behave as in the totals method above.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "c.id_cheque AS ""ID"", "
        query += "c.nro_cheque AS ""Número"", "
        query += "c.fec_ven_cheque AS ""Vencimiento"", "
        query += "c.fec_dep_cheque AS ""Depósito"", "
        query += "to_char(c.fec_visado_cheque,'dd/MM/yyyy') AS ""Visado"", "
        query += "b.des_banco AS ""Banco"", "
        query += "c.imp_cheque AS ""Importe"", "
        query += "c.tipo_cheque AS ""Tipo"" "
        query += "FROM Cheques AS c, "
        query += "Bancos AS b, "
        query += "Cheques_a_Cuentas_Bancarias ccb "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        query += "AND c.fk_id_banco = b.id_banco "
        'Filtro Cuenta Bancaria:
        query += "AND ccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Visado:
        Select Case strVisado
            Case "VISADOS"
                query += "AND (c.fec_visado_cheque IS NOT NULL) "
            Case "NO VISADOS"
                query += "AND (c.fec_visado_cheque IS NULL) "
            Case Else 'Si es ""
        End Select
        'Filtro Fecha Hasta:
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' <= against 'D 23:59:59' includes every deposit dated D, in contrast with the strict
            ' < at 'D 00:00:00' used by
            ' traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha.
            query += "AND (c.fec_dep_cheque <= '" & fechaHasta & "') "
        End If
        query += "ORDER BY c.fec_dep_cheque "

        getCheques_x_idCuentaBancaria_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    'TRAER IMPORTE CHEQUES DEPOSITADOS POR ID DE CUENTA BANCARIA HASTA FECHA
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function traerImporteChequesDepositados_x_idCuentaBancaria_ConciliacionBancaria_HastaFecha( _
        ByVal esCtaCte As String, _
        ByVal idCuentaBancaria As Int64, _
        Optional ByVal fechaHasta As String = "") As Double
        ' Sums imp_cheque deposited to one account up to and including the given day. It differs
        ' from traerImporteChequesDepositados_x_idCuentaBancaria_HastaFecha in three ways: that
        ' one stops before the day and treats account 0 as all accounts, while here the account
        ' condition is always added and there is no visado filter.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "SUM(c.imp_cheque) AS Importe "
        query += "FROM Cheques AS c, "
        query += "Cheques_a_Cuentas_Bancarias ccb "
        query += "WHERE ccb.fk_id_cheque = c.id_cheque "
        'Filtro Cuenta Bancaria:
        query += "AND ccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        'Filtro Cta. Cte.
        If esCtaCte <> "" Then
            query += "AND ((c.id_cheque IN (SELECT cr.fk_id_cheque "
            query += "FROM Cheques_en_Recibos AS cr, "
            query += "Tipos_Recibos AS tr, "
            query += "Recibos AS r "
            query += "WHERE cr.fk_id_cheque = c.id_cheque "
            query += "AND r.id_recibo = cr.fk_id_recibo "
            query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & ")) "
            query += "OR (c.id_cheque IN (SELECT cmf.fk_id_cheque "
            query += "FROM Movimientos_Fondos AS mf, "
            query += "cheques_en_movimientos_fondos AS cmf "
            query += "WHERE cmf.fk_id_cheque = c.id_cheque "
            query += "AND mf.es_ingreso = True "
            query += "AND mf.es_ctacte = " & CBool(esCtaCte) & " "
            query += "AND cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo))) "
        End If
        'Filtro Fecha Hasta:
        If fechaHasta <> "" Then
            ' Day D becomes 'D 23:59:59' and the test is <=, so a deposit dated D is summed. An
            ' empty fechaHasta sums every deposit ever made to the account.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (c.fec_dep_cheque <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' SUM returns a row even when nothing matches, so a NULL total normally reaches
        ' util.obtenerNumeroNoNulo rather than the 0 in the Else branch.
        If conPostgreSQL.estaVacio = False Then
            traerImporteChequesDepositados_x_idCuentaBancaria_ConciliacionBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteChequesDepositados_x_idCuentaBancaria_ConciliacionBancaria_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

End Class
