' Reads Otro_Medio_de_Pago_en_Pagos as a set. One method returns the largest link id, and two
' build DataSets: the links of one payment, or a dated listing with supplier, detail and amount.
' Two more sum the amounts of the linked Otro_Medio_de_Pago rows, one for a period and one before
' a cutoff. The methods at the end (siguiente, primero, estaVacio, CantidadRegistros and the field
' getters) run no query. They act on whatever result conPostgreSQL holds, and every query method
' here reassigns that object, so the trailing methods only make sense right after a query.
Imports System.Data.OleDb

Public Class clsOtros_Medio_De_Pago_en_Pagos

    Dim query As String
    Dim util As New clsUtilidades

    Public Function MaximoValor() As String

        '
        'Retorna el maximo idOtro_medio_de_pago_en_pago de la tabla Otro_Medio_de_Pago_en_Pagos
        '
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX over an empty table gives one row holding NULL, and getCampo's value is returned
        ' unconverted.
        query = "SELECT MAX(id_otro_medio_de_pago_en_pago) AS idOtro_medio_de_pago_en_pago FROM Otro_Medio_de_Pago_en_Pagos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idOtro_medio_de_pago_en_pago")

    End Function

    Public Function getOtro_Medio_de_Pago_en_Pagos_x_idPago_Dataset(ByVal idPago As Int64) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO UN DATASET CON LOS DATOS DE OTRO MDP EN PAGO DE LA BASE DE DATOS, SEGUN EL CODIGO DE PAGO
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Pagos
        '
        query = "SELECT ompp.id_otro_medio_de_pago_en_pago, "
        query += "ompp.fk_id_pago, "
        query += "ompp.fk_id_caja, "
        query += "ompp.fk_id_otro_medio_de_pago "
        query += "FROM Otro_Medio_de_Pago_en_Pagos AS ompp "
        query += "WHERE ompp.fk_id_pago = " & idPago & " "

        Dim dtsOtro_Medio_de_Pago_en_Pago As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dtsOtro_Medio_de_Pago_en_Pago

    End Function

    Public Function traerImporte_Otro_Medio_de_Pago_en_Pagos(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Int64 = 0) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO UN DATASET CON LOS DATOS DE OTRO MEDIO DE PAGO EN PAGO DE LA BASE DE DATOS
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Pagos, Otro_Medio_de_Pago, Pagos, Tipos_Pagos
        '
        query = "SELECT SUM(omp.imp_otro_medio_de_pago) AS ""Importe"" "
        query += "FROM Otro_Medio_de_Pago_en_Pagos AS ompp, "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Tipos_Pagos AS tp, "
        query += "Pagos AS p "
        query += "WHERE ompp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' An empty esCtaCte keeps every payment type. Any other value is converted with CBool and
        ' appended as True or False, and text CBool cannot read throws.
        If esCtaCte <> "" Then
            query += "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query += "AND ompp.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "

        ' Zero means no caja filter.
        If FiltroIDCaja <> 0 Then
            query += "AND ompp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' Both bounds are needed for the date filter; if either is empty, all dates are summed.
        ' The end is set to 23:59:59 so that a payment at 18:30 on the fechaHasta day still
        ' counts.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)
        Dim Importe As Double

        ' An aggregate without GROUP BY returns one row even when nothing matches, and that row
        ' holds NULL, which goes to obtenerNumeroNoNulo. The 0 branch only covers a result with no
        ' rows at all.
        If Not (conPostgreSQL.estaVacio) Then
            Importe = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            Importe = 0
        End If

        conPostgreSQL.closeConection()
        Return Importe

    End Function

    Public Function traerImporte_Otros_en_Pagos_FechaHasta(Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Int64 = 0) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        '
        ' CARGO UN DATASET CON LOS DATOS DE OTRO MEDIO DE PAGO EN PAGO DE LA BASE DE DATOS
        '
        ' TABLA EN LA BASE DE DATOS: Otro_Medio_de_Pago_en_Pagos, Otro_Medio_de_Pago, Pagos
        '
        query = "SELECT SUM(omp.imp_otro_medio_de_pago) AS ""Importe"" "
        query += "FROM Otro_Medio_de_Pago_en_Pagos AS ompp, "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Pagos AS p "
        query += "WHERE ompp.fk_id_pago = p.id_pago "
        query += "AND ompp.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "
        ' The caja filter is always applied here, including when IDCaja keeps its default of 0.
        query += "AND ompp.fk_id_caja = " & IDCaja & " "
        ' The cutoff is midnight at the start of the fechaHasta day and the comparison is strict,
        ' so only payments on earlier days are summed. A payment at 00:00:00 on fechaHasta is
        ' excluded. fechaHasta must be text that CDate accepts.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"
        query += "AND (p.fec_pago < '" & fechaHasta & "') "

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

    Public Function getOtros_Medio_de_Pago_en_Pagos_Dataset(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Int64 = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ompp.id_otro_medio_de_pago_en_pago AS ""ID"", "
        query += "p.fec_pago AS ""Fecha"", "
        query += "pro.raz_soc_proveedor AS ""Proveedor"", "
        query += "omp.des_otro_medio_de_pago AS ""Detalle"", "
        query += "omp.imp_otro_medio_de_pago AS ""Importe"", "
        ' Every row carries a constant False column named Transferir alongside the payment data.
        query += "False AS ""Transferir"" "
        query += "FROM Otro_Medio_de_Pago_en_Pagos AS ompp, "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Pagos AS p, "
        query += "Proveedores AS pro "
        ' Because these are inner joins, a payment without a matching supplier row is left out of
        ' the listing.
        query += "WHERE ompp.fk_id_pago = p.id_pago "
        query += "AND p.fk_id_proveedor = pro.id_proveedor "
        query += "AND ompp.fk_id_otro_medio_de_pago = omp.id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query += "AND ompp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Rows are ordered by payment date only, so rows with equal dates have no fixed order
        ' among themselves.
        query += "ORDER BY p.fec_pago "

        Dim dtsOtro_medio_de_pago As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dtsOtro_medio_de_pago

    End Function


    ''' <summary>
    ''' Reads the named column from the current row of the latest conPostgreSQL result and converts
    ''' it to Int64.
    ''' </summary>
    Public Function getfk_id_pago() As Int64
        Return conPostgreSQL.getCampo("fk_id_pago")
    End Function

    Public Function getfk_id_otro_medio_de_pago() As Int64
        Return conPostgreSQL.getCampo("fk_id_otro_medio_de_pago")
    End Function

    Public Function getid_otro_medio_de_pago_en_pago() As Int64
        Return conPostgreSQL.getCampo("id_otro_medio_de_pago_en_pago")
    End Function

    ''' <summary>
    ''' Moves the latest conPostgreSQL result to its next row; the Boolean comes straight from
    ''' conPostgreSQL.Siguiente.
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

    Public Function CantidadRegistros() As Int64
        Return conPostgreSQL.TotalFilas
    End Function

End Class
