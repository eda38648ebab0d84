' Mirrors the payments side for receipts by reading Otro_Medio_de_Pago_en_Recibos, which links a
' receipt, a caja and an Otro_Medio_de_Pago row. It returns the largest link id, a dated listing
' with client, detail and amount, and the links of one receipt. It also gives two sums of linked
' amounts, one for a period and one before a cutoff. Each query method assigns a new conPostgreSQL
' connection and closes it before returning. The trailing cursor and field methods only read the
' result left in conPostgreSQL by the latest query, so they must follow one.
Imports System.Data.OleDb

Public Class clsOtros_Medio_De_Pago_en_Recibos

    Dim query As String
    Dim util As New clsUtilidades

    Public Function MaximoValor() As String

        '
        'Retorna el maximo idOtro_medio_de_pago_en_recibo de la tabla Otro_Medio_de_Pago_en_Recibos
        '
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' An empty table yields one NULL row from MAX, which getCampo hands back unconverted.
        query = "SELECT MAX(id_otro_medio_de_pago_en_recibo) AS idOtro_medio_de_pago_en_recibo FROM Otro_Medio_de_Pago_en_Recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idOtro_medio_de_pago_en_recibo")

    End Function

    Public Function getOtros_Medio_de_Pago_en_Recibos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Int64 = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        '
        ' CARGO UN DATASET CON LOS OTROS MEDIOS DE PAGO EN RECIBOS DE LA BASE DE DATOS
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Recibos, Otro_Medio_de_Pago, Recibos, Clientes
        '
        query = "SELECT ompr.id_otro_medio_de_pago_en_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "omp.des_otro_medio_de_pago AS ""Detalle"", "
        query += "omp.imp_otro_medio_de_pago AS ""Importe"", "
        query += "False AS ""Transferir"" "
        query += "FROM Otro_Medio_de_Pago_en_Recibos AS ompr, "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Recibos AS r, "
        query += "Clientes AS c "
        ' Joins are inner joins in the WHERE clause, so a link whose receipt, client or method row
        ' is missing does not appear.
        query += "WHERE ompr.fk_id_recibo = r.id_recibo "
        query += "AND r.fk_id_cliente = c.id_cliente "
        query += "AND ompr.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' The date filter needs both bounds; if either is empty, all dates are listed. The end of
        ' the range is 23:59:59 so that receipts late on the fechaHasta day are included.
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' If CDate cannot read either text as a date, the connection is closed first and the
            ' same exception is then rethrown to the caller.
            Try
                fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            Catch
                conPostgreSQL.closeConection()
                Throw
            End Try
            query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Sorted by receipt date only, so rows with the same date have no fixed order among
        ' themselves.
        query += "ORDER BY r.fec_recibo "

        Dim dtsOtro_Medio_de_Pago_en_Recibos As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dtsOtro_Medio_de_Pago_en_Recibos

    End Function

    Public Function traerImporte_Otro_Medio_de_Pago_en_Recibos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Int64 = 0) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO UN DATASET CON LOS DATOS DE OTRO MEDIO DE PAGO EN RECIBO DE LA BASE DE DATOS
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Recibos, Otro_Medio_de_Pago, Recibos, Tipos_Recibos
        '
        query = "SELECT SUM(omp.imp_otro_medio_de_pago) AS ""Importe"" "
        query += "FROM Otro_Medio_de_Pago_en_Recibos AS ompr, "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Recibos AS r, "
        query += "Tipos_Recibos AS tr "
        query += "WHERE r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' An empty esCtaCte sums receipts of every receipt type. Otherwise CBool turns it into
        ' True or False, and text it cannot read throws before the query runs.
        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        query += "AND ompr.fk_id_recibo = r.id_recibo "
        query += "AND ompr.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "

        ' All filters are combined with AND, so their order does not change the sum. The date
        ' range needs both bounds, and its end at 23:59:59 includes the whole last day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            Try
                fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            Catch
                conPostgreSQL.closeConection()
                Throw
            End Try
            query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If

        conPostgreSQL.consultas(query)
        Dim Importe As Double

        ' The aggregate has no GROUP BY, so it returns one row holding NULL even when nothing
        ' matches, and that NULL goes to obtenerNumeroNoNulo. The 0 branch only covers a result
        ' with no rows.
        If Not (conPostgreSQL.estaVacio) Then
            Importe = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            Importe = 0
        End If

        conPostgreSQL.closeConection()
        Return Importe

    End Function

    Public Function traerImporte_Otros_en_Recibos_HastaFecha(Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Int64 = 0) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO UN DATASET CON LOS DATOS DE OTRO MEDIO DE PAGO EN RECIBO DE LA BASE DE DATOS
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Recibos, Otro_Medio_de_Pago, Recibos
        '
        query = "SELECT SUM(omp.imp_otro_medio_de_pago) AS ""Importe"" "
        query += "FROM Otro_Medio_de_Pago_en_Recibos AS ompr, "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Recibos AS r "
        query += "WHERE ompr.fk_id_recibo = r.id_recibo "
        query += "AND ompr.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        ' An empty fechaHasta applies no date bound.
        If fechaHasta <> "" Then
            Try
                ' The bound is midnight at the start of the fechaHasta day and the comparison is
                ' strict, so receipts dated on fechaHasta itself are left out. For a cutoff day D,
                ' only receipts up to 23:59:59 of the day before D count.
                fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"
            Catch
                conPostgreSQL.closeConection()
                Throw
            End Try
            query += "AND (r.fec_recibo < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        Dim Importe As Double

        If Not (conPostgreSQL.estaVacio) Then
            Importe = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            Importe = 0
        End If

        conPostgreSQL.closeConection()
        Return Importe

    End Function

    ''' <summary>
    ''' Returns every link row of one receipt in a DataSet, with unaliased column names.
    ''' </summary>
    Public Function getOtro_Medio_de_Pago_en_Recibos_x_idRecibo_Dataset(ByVal idRecibo As Int64) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO UN DATASET CON LOS DATOS DE OTRO MEDIO DE PAGO EN RECIBO DE LA BASE DE DATOS, SEGUN EL CODIGO DE RECIBO
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Recibos
        '
        query = "SELECT ompr.id_otro_medio_de_pago_en_recibo, "
        query += "ompr.fk_id_recibo, "
        query += "ompr.fk_id_caja, "
        query += "ompr.fk_id_otro_medio_de_pago "
        query += "FROM Otro_Medio_de_Pago_en_Recibos AS ompr "
        query += "WHERE ompr.fk_id_recibo = " & idRecibo & " "

        Dim dtsOtro_Medio_de_Pago_en_Recibo As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dtsOtro_Medio_de_Pago_en_Recibo

    End Function

    ''' <summary>
    ''' Reads the column from the current row of the latest conPostgreSQL result and converts it to
    ''' Int64; it runs no query of its own.
    ''' </summary>
    Public Function getfk_id_recibo() As Int64
        Return conPostgreSQL.getCampo("fk_id_recibo")
    End Function

    Public Function getfk_id_otro_medio_de_pago() As Int64
        Return conPostgreSQL.getCampo("fk_id_otro_medio_de_pago")
    End Function

    Public Function getid_otro_medio_de_pago_en_recibo() As Int64
        Return conPostgreSQL.getCampo("id_otro_medio_de_pago_en_recibo")
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the latest conPostgreSQL result, as reported by TotalFilas.
    ''' </summary>
    Public Function CantidadRegistros() As Int64
        Return conPostgreSQL.TotalFilas
    End Function


End Class
