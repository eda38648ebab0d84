' Reads cash and bank-deposit lines attached to payments, joining the link table to deposit rows,
' currencies, payments and payment types. Each query method replaces conPostgreSQL, opens it, runs
' its SQL and closes it. The scalar methods read their value from that object after closing, and
' the DataSet methods return the loaded set. The cursor helpers at the end act on whatever
' conPostgreSQL the latest query left, so a query method has to run before them.
Imports ClasesConexionGestionIntegral

Public Class clsEfectivos_Deposito_Bancario_en_Pagos

    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest link id as text. The column is read after closeConection, so the value
    ''' comes from the result kept in conPostgreSQL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_Efectivo_Deposito_Bancario_en_Pago) AS ""idEfectivo_Deposito_Bancario_en_Pago"" " & _
                "FROM Efectivo_Deposito_Bancario_en_Pagos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idEfectivo_Deposito_Bancario_en_Pago")

    End Function

#Region "Etapas para el proceso de Pago"

    ''' <summary>
    ''' Lists the raw link rows of one payment. idPago is a Long, so only digits reach the SQL text.
    ''' </summary>
    Public Function getEfectivo_Deposito_Bancario_en_Pagos_x_idPago_Dataset(ByVal idPago As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT edbp.id_efectivo_deposito_bancario_en_pago, " & _
                "edbp.fk_id_pago, " & _
                "edbp.fk_id_caja, " & _
                "edbp.fk_id_efectivo_deposito_bancario " & _
                "FROM Efectivo_Deposito_Bancario_en_Pagos AS edbp " & _
                "WHERE edbp.fk_id_pago = " & idPago & " "
        getEfectivo_Deposito_Bancario_en_Pagos_x_idPago_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Per-currency totals for one cash box, from payments dated strictly before fechaHasta. Pesos
    ''' multiplies each line by its own rate before summing: lines of 100 at 350 and 50 at 360 give
    ''' Importe 150 and Pesos 53000.
    ''' </summary>
    Public Function getEfectivo_Deposito_Bancario_en_Pagos_HastaFecha_Dataset(ByVal fechaHasta As String, _
                                                                              ByVal idCaja As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda AS ""ID"", " & _
                "m.des_moneda AS ""Moneda"", " & _
                "SUM(edb.imp_efectivo_deposito_bancario) AS ""Importe"", " & _
                "SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) AS ""Pesos"" " & _
                "FROM Efectivo_Deposito_Bancario_en_Pagos AS edbp, " & _
                "Efectivo_Deposito_Bancario AS edb, " & _
                "monedas as m, " & _
                "Pagos AS p " & _
                "WHERE edbp.fk_id_pago = p.id_pago " & _
                "AND edbp.fk_id_efectivo_deposito_bancario = edb.id_efectivo_deposito_bancario " & _
                "AND edbp.fk_id_caja = " & idCaja & " " & _
                "AND edb.fk_id_moneda = m.id_moneda "

        ' fechaHasta must parse with CDate in the current culture. Only the day is kept, set to
        ' midnight, so with "<" a payment at 09:00 on that day is left out and one at 23:59 the
        ' day before is kept.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (p.fec_pago < '" & fechaHasta & "') "
        query &= "GROUP BY " & _
                "m.id_moneda, " & _
                "m.des_moneda "

        getEfectivo_Deposito_Bancario_en_Pagos_HastaFecha_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Each filter is dropped when left at its default. With IDMoneda 0, amounts of every currency
    ''' are added as they are, with no peso conversion.
    ''' </summary>
    Public Function traerImporte_Efectivo_enPagos(Optional ByVal fechaDesde As String = "", _
                                                  Optional ByVal fechaHasta As String = "", _
                                                  Optional ByVal FiltroIDCaja As Long = 0, _
                                                  Optional ByVal IDMoneda As Long = 0) As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT SUM(edb.imp_efectivo_deposito_bancario) AS ""Importe"" " & _
                "FROM Efectivo_Deposito_Bancario_en_Pagos AS edbp, " & _
                "Pagos AS p, " & _
                "Efectivo_Deposito_Bancario AS edb " & _
                "WHERE edbp.fk_id_efectivo_deposito_bancario = edb.id_efectivo_deposito_bancario " & _
                "AND edbp.fk_id_pago = p.id_pago "

        If IDMoneda <> 0 Then query &= "AND edb.fk_id_moneda = " & IDMoneda & " "
        If FiltroIDCaja <> 0 Then query &= "AND edbp.fk_id_caja = " & FiltroIDCaja & " "
        ' Dates apply only when both are given. The range then covers whole days, from 00:00:00 of
        ' fechaDesde to 23:59:59 of fechaHasta, both inclusive.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        ' A SUM without GROUP BY yields one row even when nothing matches, with a NULL total, so
        ' the value normally goes through obtenerNumeroNoNulo. The else branch covers an empty
        ' result.
        If Not conPostgreSQL.estaVacio Then
            traerImporte_Efectivo_enPagos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporte_Efectivo_enPagos = 0
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Tipos_Pagos is joined for the account-type filter, so payments whose type row is missing are
    ''' never counted, even when esCtaCte is empty.
    ''' </summary>
    Public Function getEfectivo_Deposito_Bancario_en_Pagos_Dataset(ByVal esCtaCte As String, _
                                                                   Optional ByVal fechaDesde As String = "", _
                                                                   Optional ByVal fechaHasta As String = "", _
                                                                   Optional ByVal FiltroIDCaja As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT m.id_moneda AS ""ID"", " & _
                "m.des_moneda AS ""Moneda"", " & _
                "SUM(edb.imp_efectivo_deposito_bancario) AS ""Importe"", " & _
                "SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) AS ""Pesos"" " & _
                "FROM Efectivo_Deposito_Bancario_en_Pagos AS edbp, " & _
                "Efectivo_Deposito_Bancario AS edb, " & _
                "monedas as m, " & _
                "Tipos_Pagos AS tp, " & _
                "Pagos AS p " & _
                "WHERE edbp.fk_id_pago = p.id_pago " & _
                "AND edbp.fk_id_efectivo_deposito_bancario = edb.id_efectivo_deposito_bancario " & _
                "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        If FiltroIDCaja <> 0 Then query &= "AND edbp.fk_id_caja = " & FiltroIDCaja & " "
        ' An empty esCtaCte keeps both kinds. Otherwise CBool makes it a Boolean, whose text True
        ' or False PostgreSQL reads as a literal: "1" or "True" adds "tp.es_ctacte = True". Text
        ' CBool cannot read throws before the query runs.
        If Not esCtaCte = "" Then query &= "AND tp.es_ctacte = " & CBool(esCtaCte) & " "

        query &= "AND edb.fk_id_moneda = m.id_moneda "

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "GROUP BY " & _
                "m.id_moneda, " & _
                "m.des_moneda "

        getEfectivo_Deposito_Bancario_en_Pagos_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Moves to the next row of the last result loaded into conPostgreSQL.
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

#End Region

End Class
