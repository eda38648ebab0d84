' Data access for three tables: sales-item imputation accounts, cash payment entries, and the cash
' entries linked to payments. Each query method builds a SQL string, assigns a new
' clsConectarPostgreSQL to the conPostgreSQL object that none of these classes declares, opens it,
' runs the query and closes it. Methods that return a DataSet or a single value are
' self-contained. The row accessors (getters, siguiente, primero, estaVacio, CantidadRegistros)
' read conPostgreSQL's current result, so they only make sense after a query has filled it. The
' account class also keeps one record's fields in memory between calls: set or load them, then
' save or update.
Imports ClasesConexionGestionIntegral

''' <summary>
''' Holds one account's description and id in memory and persists them. A typical save checks the
''' text with setdes_cuenta_imputacion_item_venta and the duplicate checks, then calls guardar or
''' actualizar, which write whatever description is currently held.
''' </summary>
Public Class clsCuenta_Imputacion_Items_Ventas

  Private util As New clsUtilidades
  ''' <summary>
  ''' Set by the setter and by the existence and duplicate checks, and read by callers through
  ''' getMensajedeError. The setter only fills it when it is empty, so call limpiarMensajedeError
  ''' before a new round of validation.
  ''' </summary>
  Private MensajedeError As String
  Private query As String
  ''' <summary>
  ''' Filled only by getCuenta_Imputacion_Item_Venta. Inserting a record does not set it.
  ''' </summary>
  Private v_id_cuenta_imputacion_item_venta As String
  Private v_des_cuenta_imputacion_item_venta As String

  ''' <summary>
  ''' Resets the held fields so the next save does not reuse a previous record's description.
  ''' </summary>
  Public Sub nuevaCuenta_Imputacion_Item_Venta()
    v_id_cuenta_imputacion_item_venta = ""
    v_des_cuenta_imputacion_item_venta = ""
  End Sub

  ''' <summary>
  ''' Inserts only the description. The id is not part of the INSERT, so it is left for the database
  ''' to supply.
  ''' </summary>
  Public Sub guardarCuenta_Imputacion_Item_Venta()
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")

    query = "INSERT INTO Cuentas_Imputacion_Items_Ventas "
    query = query & "(des_cuenta_imputacion_item_venta) "
    ' Single quotes are doubled so the text stays inside the SQL literal. For example, D'Ana
    ' becomes 'D''Ana'.
    query = query & "VALUES ('" & Replace(v_des_cuenta_imputacion_item_venta, "'", "''") & "') "

    conPostgreSQL.insercion(query)

    conPostgreSQL.closeConection()
  End Sub

  Public Function getMensajedeError() As String
    Return MensajedeError
  End Function

  Public Sub limpiarMensajedeError()
    MensajedeError = ""
  End Sub

  ''' <summary>
  ''' Rejects an empty string. The function then ends without a Return, so it yields False, the
  ''' Boolean default, and the held description is left unchanged.
  ''' </summary>
  Public Function setdes_cuenta_imputacion_item_venta(ByVal des_cuenta_imputacion_item_venta As String) As Boolean
    If (des_cuenta_imputacion_item_venta = "") Then
      ' Keeps any earlier message rather than replacing it, so the first validation error reported
      ' is the one the caller sees.
      If (MensajedeError = "") Then MensajedeError = "Debe ingresar una Descripción !!"
    Else
      v_des_cuenta_imputacion_item_venta = des_cuenta_imputacion_item_venta
      Return True
    End If
  End Function

  ''' <summary>
  ''' Writes the held description over the row with the given id. Load or set the description first;
  ''' otherwise a blank or stale value is saved.
  ''' </summary>
  Public Sub actualizarCuenta_Imputacion_Item_Venta(ByVal id_cuenta_imputacion_item_venta As Long)
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "UPDATE Cuentas_Imputacion_Items_Ventas "
    query = query & "SET des_cuenta_imputacion_item_venta = '" & Replace(v_des_cuenta_imputacion_item_venta, "'", "''") & "' "
    query = query & "WHERE (id_cuenta_imputacion_item_venta = " & id_cuenta_imputacion_item_venta & ")"
    conPostgreSQL.actualizacion(query)
    conPostgreSQL.closeConection()
  End Sub

  ''' <summary>
  ''' Loads one account into the held fields. The fields are read through getCampo after the query
  ''' has run.
  ''' </summary>
  Public Sub getCuenta_Imputacion_Item_Venta(ByVal id_cuenta_imputacion_item_venta As Long)
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT ciiv.id_cuenta_imputacion_item_venta, "
    query = query & "ciiv.des_cuenta_imputacion_item_venta "
    query = query & "FROM Cuentas_Imputacion_Items_Ventas AS ciiv "
    query = query & "WHERE ciiv.id_cuenta_imputacion_item_venta = " & id_cuenta_imputacion_item_venta & " "
    conPostgreSQL.consultas(query)
    conPostgreSQL.closeConection()
    v_id_cuenta_imputacion_item_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cuenta_imputacion_item_venta"))
    v_des_cuenta_imputacion_item_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_venta"))
  End Sub

  ''' <summary>
  ''' Returns the id of the account flagged es_predeterminada, or 0 when none is flagged. If several
  ''' rows are flagged, the id comes from the row the cursor is on after the query.
  ''' </summary>
  Public Function getIDCuentaImputacionPredeterminada() As Long
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT * "
    query = query & "FROM Cuentas_Imputacion_Items_Ventas "
    query = query & "WHERE (es_predeterminada = True)"
    conPostgreSQL.consultas(query)
    Dim id_cuenta_imputacion_item_venta As Long
    If conPostgreSQL.estaVacio = True Then
      id_cuenta_imputacion_item_venta = 0
    Else
      id_cuenta_imputacion_item_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cuenta_imputacion_item_venta"))
    End If
    conPostgreSQL.closeConection()
    Return id_cuenta_imputacion_item_venta
  End Function

  Public Function getid_cuenta_imputacion_item_venta() As Long
    Return v_id_cuenta_imputacion_item_venta
  End Function

  Public Function getdes_cuenta_imputacion_item_venta() As String
    Return v_des_cuenta_imputacion_item_venta
  End Function

  ''' <summary>
  ''' True when another row already has exactly this description. A match also overwrites
  ''' MensajedeError, unlike the setter, which keeps an earlier message.
  ''' </summary>
  Public Function esCuenta_Imputacion_Item_VentaRepetida(ByVal des_cuenta_imputacion_item_venta As String) As Boolean
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT * "
    query = query & "FROM Cuentas_Imputacion_Items_Ventas "
    query = query & "WHERE (des_cuenta_imputacion_item_venta = '" & Replace(des_cuenta_imputacion_item_venta, "'", "''") & "')"
    conPostgreSQL.consultas(query)
    Dim esRepetida As Boolean
    If conPostgreSQL.estaVacio = True Then
      esRepetida = False
    Else
      MensajedeError = "La Cuenta ya está cargada !!"
      esRepetida = True
    End If
    conPostgreSQL.closeConection()
    Return esRepetida
  End Function

  ''' <summary>
  ''' The update variant excludes the record being edited. For example, saving id 5 with its own
  ''' unchanged description finds no row other than 5 and returns False. Another row with that text
  ''' returns True.
  ''' </summary>
  Public Function esCuenta_Imputacion_Item_VentaRepetidaActualizar(ByVal des_cuenta_imputacion_item_venta As String, ByVal id_cuenta_imputacion_item_venta As Long) As Boolean
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT * "
    query = query & "FROM Cuentas_Imputacion_Items_Ventas "
    query = query & "WHERE (des_cuenta_imputacion_item_venta = '" & Replace(des_cuenta_imputacion_item_venta, "'", "''") & "') "
    query = query & "AND (id_cuenta_imputacion_item_venta <> " & id_cuenta_imputacion_item_venta & ") "
    conPostgreSQL.consultas(query)
    Dim esRepetida As Boolean
    If conPostgreSQL.estaVacio = True Then
      esRepetida = False
    Else
      MensajedeError = "La Cuenta ya está cargada !!"
      esRepetida = True
    End If
    conPostgreSQL.closeConection()
    Return esRepetida
  End Function

  ''' <summary>
  ''' Deletes without checking for references. Run existeItem_en_Cuenta_Imputacion_Item_Venta first.
  ''' </summary>
  Public Sub eliminarCuenta_Imputacion_Item_Venta(ByVal id_cuenta_imputacion_item_venta As Long)
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "DELETE "
    query = query & "FROM Cuentas_Imputacion_Items_Ventas "
    query = query & "WHERE (id_cuenta_imputacion_item_venta = " & id_cuenta_imputacion_item_venta & ") "
    conPostgreSQL.eliminacion(query)
    conPostgreSQL.closeConection()
  End Sub

  ''' <summary>
  ''' Reports whether any Items_Comprobantes_Ventas row references this account. The delete method does
  ''' not check this itself, so callers should run this check first.
  ''' </summary>
  Public Function existeItem_en_Cuenta_Imputacion_Item_Venta(ByVal fk_id_cuenta_imputacion_item_venta As Long) As Boolean
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT * "
    query = query & "FROM Items_Comprobantes_Ventas "
    query = query & "WHERE (fk_id_cuenta_imputacion_item_venta = " & fk_id_cuenta_imputacion_item_venta & ") "
    conPostgreSQL.consultas(query)
    Dim existe As Boolean
    If conPostgreSQL.estaVacio = True Then
      existe = False
    Else
      MensajedeError = "Existen Items asociados a esta Cuenta !!"
      existe = True
    End If
    conPostgreSQL.closeConection()
    Return existe
  End Function

  ''' <summary>
  ''' Returns whether the id exists. On success it also loads the description into the held field,
  ''' but the id field is left as it was.
  ''' </summary>
  Public Function existeCuenta_Imputacion_Item_Venta(ByVal id_cuenta_imputacion_item_venta As Long) As Boolean
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT id_cuenta_imputacion_item_venta, "
    query = query & "des_cuenta_imputacion_item_venta "
    query = query & "FROM Cuentas_Imputacion_Items_Ventas "
    query = query & "WHERE (id_cuenta_imputacion_item_venta = " & id_cuenta_imputacion_item_venta & ") "
    conPostgreSQL.consultas(query)
    Dim existe As Boolean
    If conPostgreSQL.estaVacio = True Then
      MensajedeError = "La zona seleccionada no existe !!"
      existe = False
    Else
      existe = True
      v_des_cuenta_imputacion_item_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_venta"))
    End If
    conPostgreSQL.closeConection()
    Return existe
  End Function

End Class

''' <summary>
''' Queries cash payment entries. The row accessors read from the shared conPostgreSQL, so they
''' reflect whichever query ran last through it.
''' </summary>
Public Class clsEfectivos_Medio_De_Pago

  Private query As String

  ''' <summary>
  ''' Returns the highest id as text, read after the connection is closed. On an empty table MAX
  ''' yields a single NULL row.
  ''' </summary>
  Public Function MaximoValor() As String
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT MAX(id_efectivo_medio_de_pago) AS idEfectivo_medio_de_pago FROM Efectivo_Medio_de_Pago"
    conPostgreSQL.consultas(query)
    conPostgreSQL.closeConection()
    Return conPostgreSQL.getCampo("idEfectivo_medio_de_pago")
  End Function

  ''' <summary>
  ''' Lists cash movements joined to their currency and cash box, ordered by date. A zero id filter
  ''' or an empty date means that filter is not applied.
  ''' </summary>
  Public Function getMovimientosEfectivo_DataSet(ByVal esCtaCte As String,
                                                 Optional ByVal fechaDesde As String = "",
                                                 Optional ByVal fechaHasta As String = "",
                                                 Optional ByVal FiltroIDCaja As Long = 0,
                                                 Optional ByVal FiltroIDMoneda As Long = 0) As DataSet
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT "

    query = query & "emp.id_efectivo_medio_de_pago AS ""ID"", "
    query = query & "emp.fecha AS ""Fecha"", "
    query = query & "m.des_moneda AS ""Moneda"", "
    query = query & "emp.imp_efectivo_medio_de_pago As ""Importe"", "
    query = query & "emp.imp_equivalente_peso AS ""Cot."", "
    query = query & "c.des_caja AS ""Caja"", "
    ' Detalle is a constant empty text column present in every row.
    query = query & "'' AS ""Detalle"" "

    query = query & "FROM Efectivo_Medio_de_Pago AS emp, "
    query = query & "Cajas AS c, "
    query = query & "Monedas AS m "

    query = query & "WHERE emp.fk_id_moneda = m.id_moneda "
    query = query & "AND emp.fk_id_caja = c.id_caja "

    If FiltroIDMoneda <> 0 Then
      query = query & "AND m.id_moneda =" & FiltroIDMoneda & " "
    End If

    If FiltroIDCaja <> 0 Then
      query = query & "AND emp.fk_id_caja =" & FiltroIDCaja & " "
    End If

    ' The date filter is applied only when both ends are given. Each end is parsed with CDate
    ' under the current culture, and the range is widened to whole days: day D runs from D
    ' 00:00:00 to D 23:59:59, inclusive.
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query = query & "AND emp.fecha BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "' "
    End If

    ' CBool accepts text such as "True", "False" or a number; other text raises
    ' InvalidCastException. The Boolean is concatenated as True or False, which PostgreSQL reads
    ' as a boolean literal.
    If esCtaCte <> "" Then
      query = query & "AND emp.es_ctacte = " & CBool(esCtaCte) & " "
    End If

    query = query & "ORDER BY emp.fecha"

    Dim dts As DataSet = conPostgreSQL.consultas_DataSet(query)
    conPostgreSQL.closeConection()
    Return dts
  End Function

  ''' <summary>
  ''' These accessors read a column from the current row of conPostgreSQL, so the column must exist
  ''' in the last query's result.
  ''' </summary>
  Public Function getid_efectivo_medio_de_pago() As Long
    Return conPostgreSQL.getCampo("id_efectivo_medio_de_pago")
  End Function

  Public Function getimp_efectivo_medio_de_pago() As String
    Return conPostgreSQL.getCampo("imp_efectivo_medio_de_pago")
  End Function


  ''' <summary>
  ''' Moves conPostgreSQL's cursor forward and returns its result. Pair it with primero to walk the
  ''' rows.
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

''' <summary>
''' Queries the links between payments, cash boxes and cash entries, and totals cash per currency
''' over those payments. Like the previous class, its row accessors depend on the last query run
''' through the shared conPostgreSQL.
''' </summary>
Public Class clsEfectivos_Medio_De_Pago_en_Pagos

  Private query As String
  Private util As New clsUtilidades

  Public Function MaximoValor() As String
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT MAX(id_efectivo_medio_de_pago_en_pago) AS idEfectivo_medio_de_pago_en_pago FROM Efectivo_Medio_de_Pago_en_Pagos"
    conPostgreSQL.consultas(query)
    conPostgreSQL.closeConection()
    Return conPostgreSQL.getCampo("idEfectivo_medio_de_pago_en_pago")
  End Function

  ''' <summary>
  ''' Returns the link rows for one payment, with the ids of its cash box and its cash entry.
  ''' </summary>
  Public Function getEfectivo_Medio_de_Pago_en_Pagos_x_idPago_Dataset(ByVal idPago As Long) As DataSet
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT empp.id_efectivo_medio_de_pago_en_pago, "
    query = query & "empp.fk_id_pago, "
    query = query & "empp.fk_id_caja, "
    query = query & "empp.fk_id_efectivo_medio_de_pago "

    query = query & "FROM Efectivo_Medio_de_Pago_en_Pagos AS empp "
    query = query & "WHERE empp.fk_id_pago = " & idPago & " "

    Dim dts As DataSet = conPostgreSQL.consultas_DataSet(query)
    conPostgreSQL.closeConection()
    Return dts
  End Function

  ''' <summary>
  ''' Totals per currency for payments dated strictly before fechaHasta, which gives a running
  ''' balance up to that day. idCaja is always applied, so a value of 0 matches only a cash box
  ''' whose id is 0.
  ''' </summary>
  Public Function getEfectivo_Medio_de_Pago_en_Pagos_HastaFecha_Dataset(ByVal esCtaCte As String,
                                                                        ByVal fechaHasta As String,
                                                                        ByVal idCaja As Long) As DataSet
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT m.id_moneda AS ""ID"", "
    query = query & "m.des_moneda AS ""Moneda"", "
    query = query & "SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"", "
    ' Each row's amount is converted by its own rate before summing. For example, 100 at 2 and 50
    ' at 3 give Importe 150 and Pesos 350.
    query = query & "SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) AS ""Pesos"" "

    query = query & "FROM Efectivo_Medio_de_Pago_en_Pagos AS empr, "
    query = query & "Efectivo_Medio_de_Pago AS emp, "
    query = query & "monedas as m, "
    query = query & "Tipos_Pagos AS tp, "
    query = query & "Pagos AS r "

    query = query & "WHERE empr.fk_id_pago = r.id_pago "
    query = query & "AND empr.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
    query = query & "AND empr.fk_id_caja = " & idCaja & " "
    query = query & "AND r.fk_id_tipo_pago = tp.id_tipo_pago "
    query = query & "AND emp.fk_id_moneda = m.id_moneda "

    If esCtaCte <> "" Then
      query = query & "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
    End If

    ' The cut-off is the start of the given day, so payments made on that day are excluded. The
    ' range query further down includes the whole day.
    fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
    query = query & "AND (r.fec_pago < '" & fechaHasta & "') "

    query = query & "GROUP BY "
    query = query & "m.id_moneda, "
    query = query & "m.des_moneda "

    Dim dts As DataSet = conPostgreSQL.consultas_DataSet(query)
    conPostgreSQL.closeConection()
    Return dts
  End Function

  ''' <summary>
  ''' Totals cash amounts in payments with optional currency, cash box and date filters. Unlike the
  ''' DataSet methods, it does not join Tipos_Pagos, so there is no current-account filter.
  ''' </summary>
  Public Function traerImporte_Efectivo_enPagos(Optional ByVal fechaDesde As String = "",
                                                Optional ByVal fechaHasta As String = "",
                                                Optional ByVal FiltroIDCaja As Long = 0,
                                                Optional ByVal IDMoneda As Long = 0) As Double
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"" "
    query = query & "FROM Efectivo_Medio_de_Pago_en_Pagos AS empp, "
    query = query & "Pagos AS p, "
    query = query & "Efectivo_Medio_de_Pago AS emp "
    query = query & "WHERE empp.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
    query = query & "AND empp.fk_id_pago = p.id_pago "

    If IDMoneda <> 0 Then
      query = query & "AND emp.fk_id_moneda = " & IDMoneda & " "
    End If

    If FiltroIDCaja <> 0 Then
      query = query & "AND empp.fk_id_caja = " & FiltroIDCaja & " "
    End If

    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query = query & "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If

    ' SUM returns one row even when nothing matches, with a NULL value. That case reaches
    ' obtenerNumeroNoNulo rather than the estaVacio branch.
    conPostgreSQL.consultas(query)
    Dim impEfectivo As Double
    If conPostgreSQL.estaVacio = False Then
      impEfectivo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
    Else
      impEfectivo = 0
    End If
    conPostgreSQL.closeConection()
    Return impEfectivo
  End Function


  ''' <summary>
  ''' Same per-currency totals as the HastaFecha version, but over an inclusive whole-day range. The
  ''' cash box filter is optional here.
  ''' </summary>
  Public Function getEfectivo_Medio_de_Pago_en_Pagos_Dataset(ByVal esCtaCte As String,
                                                             Optional ByVal fechaDesde As String = "",
                                                             Optional ByVal fechaHasta As String = "",
                                                             Optional ByVal FiltroIDCaja As Long = 0) As DataSet
    conPostgreSQL = New clsConectarPostgreSQL : conPostgreSQL.openConection("")
    query = "SELECT m.id_moneda AS ""ID"", "
    query = query & "m.des_moneda AS ""Moneda"", "
    query = query & "SUM(emp.imp_efectivo_medio_de_pago) AS ""Importe"", "
    query = query & "SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) AS ""Pesos"" "

    query = query & "FROM Efectivo_Medio_de_Pago_en_Pagos AS empr, "
    query = query & "Efectivo_Medio_de_Pago AS emp, "
    query = query & "Monedas As m, "
    query = query & "Tipos_Pagos AS tp, "
    query = query & "Pagos AS p "

    query = query & "WHERE empr.fk_id_pago = p.id_pago "
    ' Adding this condition before the remaining joins still yields the same result, because every
    ' condition is combined with AND.
    If FiltroIDCaja <> 0 Then
      query = query & "AND empr.fk_id_caja = " & FiltroIDCaja & " "
    End If
    query = query & "AND empr.fk_id_efectivo_medio_de_pago = emp.id_efectivo_medio_de_pago "
    query = query & "AND emp.fk_id_moneda = m.id_moneda  "
    query = query & "AND p.fk_id_tipo_pago = tp.id_tipo_pago "

    If esCtaCte <> "" Then
      query = query & "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
    End If


    ' Both dates are required. If either is empty, all dates are included.
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query = query & "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If

    query = query & "GROUP BY "
    query = query & "m.id_moneda, "
    query = query & "m.des_moneda "

    Dim dts As DataSet = conPostgreSQL.consultas_DataSet(query)
    conPostgreSQL.closeConection()
    Return dts
  End Function

  ''' <summary>
  ''' Valid after getEfectivo_Medio_de_Pago_en_Pagos_x_idPago_Dataset only if conPostgreSQL exposes
  ''' that result. These columns are not in the totals queries.
  ''' </summary>
  Public Function getid_efectivo_medio_de_pago_en_pago() As Long
    Return conPostgreSQL.getCampo("id_efectivo_medio_de_pago_en_pago")
  End Function

  Public Function getfk_id_efectivo_medio_de_pago() As Long
    Return conPostgreSQL.getCampo("fk_id_efectivo_medio_de_pago")
  End Function

  Public Function getfk_id_pago() As Long
    Return conPostgreSQL.getCampo("fk_id_pago")
  End Function

  ''' <summary>
  ''' Cursor movement over conPostgreSQL's current result. Each method here delegates to
  ''' conPostgreSQL and has no state of its own.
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
