''' <summary>
''' Reads supplier current-account adjustments from Ajustes_Cuenta_Corriente_Proveedores in three
''' forms: as a cursor held in the shared conPostgreSQL object, as DataSets for display, or as one
''' summed amount. Each query method replaces conPostgreSQL with a new connection, runs its SQL and
''' closes it. The cursor helpers (siguiente, primero, estaVacio, CantidadRegistros and the id
''' getter) then act on whatever result the last query method left, so a query method must run
''' first. Payments recorded in Pagos_en_Ajustes_Cuenta_Corriente_Proveedores are summed per
''' adjustment to show amounts paid and outstanding balances.
''' </summary>
Public Class clsAjustes_Cuenta_Corriente_Proveedores

    Dim query As String
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest adjustment id as the raw field value. On an empty table MAX yields NULL,
    ''' and that value is passed back without conversion.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_ajuste_cuenta_corriente_proveedor) AS idAjuste_Cuenta_Corriente_Proveedor FROM Ajustes_Cuenta_Corriente_Proveedores"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idAjuste_Cuenta_Corriente_Proveedor")

    End Function

    ''' <summary>
    ''' Runs the per-supplier query only to position the shared cursor and returns nothing, so
    ''' callers walk the rows, in date order, with siguiente and the getters.
    ''' </summary>
    Public Sub getAjustes_Cuenta_Corriente_Proveedores(ByVal idProveedor As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accp.id_ajuste_cuenta_corriente_proveedor, "
        query &= "accp.des_ajuste_cuenta_corriente_proveedor, "
        query &= "accp.fec_ajuste_cuenta_corriente_proveedor, "
        query &= "accp.fk_id_proveedor, "
        query &= "accp.imp_ajuste_cuenta_corriente_proveedor "
        query &= "FROM Ajustes_Cuenta_Corriente_Proveedores AS accp "
        query &= "WHERE accp.fk_id_proveedor = " & idProveedor & " "
        query &= "ORDER BY accp.fec_ajuste_cuenta_corriente_proveedor "
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Returns the same rows as the cursor version in a DataSet. Its aliases are unquoted, so
    ''' PostgreSQL returns them in lowercase, unlike the quoted aliases in the methods below.
    ''' </summary>
    Public Function getAjustes_Cuenta_Corriente_Proveedores_DataSet(ByVal idProveedor As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accp.id_ajuste_cuenta_corriente_proveedor AS ID, "
        query &= "accp.des_ajuste_cuenta_corriente_proveedor AS Detalle, "
        query &= "accp.fec_ajuste_cuenta_corriente_proveedor AS Fecha, "
        query &= "accp.fk_id_proveedor, "
        query &= "accp.imp_ajuste_cuenta_corriente_proveedor AS Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Proveedores AS accp "
        query &= "WHERE accp.fk_id_proveedor = " & idProveedor & " "
        query &= "ORDER BY accp.fec_ajuste_cuenta_corriente_proveedor "

        getAjustes_Cuenta_Corriente_Proveedores_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums adjustment amounts, with every filter optional: an empty esCtaCte takes both flag
    ''' values, idProveedor 0 takes every supplier, and an empty fechaHasta takes all dates.
    ''' Coalesce turns the NULL sum over no matching rows into 0.
    ''' </summary>
    Public Function traerImporteAjustes_Cuenta_Corriente_Proveedores_x_Proveedor_HastaFecha(ByVal esCtaCte As String, ByVal idProveedor As Long, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "Coalesce( "
        query &= "SUM("
        query &= "accp.imp_ajuste_cuenta_corriente_proveedor "
        query &= ")"
        query &= ",0)"
        query &= " As Importe "
        query &= "FROM Ajustes_Cuenta_Corriente_Proveedores AS accp "
        ' WHERE 1=1 lets each optional filter begin with AND, whether or not another filter comes
        ' before it.
        query &= "WHERE 1=1 "

        If esCtaCte <> "" Then
            query &= "AND accp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If idProveedor <> 0 Then
            query &= "AND accp.fk_id_proveedor = " & idProveedor & " "
        End If

        If fechaHasta <> "" Then
            ' Extends the cut-off to the last second of that day, so adjustments timed later on
            ' fechaHasta still count.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (accp.fec_ajuste_cuenta_corriente_proveedor <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteAjustes_Cuenta_Corriente_Proveedores_x_Proveedor_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteAjustes_Cuenta_Corriente_Proveedores_x_Proveedor_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Lists one supplier's adjustments after fechaDesde, adding a Pago column that holds the
    ''' negated total paid against each adjustment. For example, payments of 30 and 20 give a Pago
    ''' of -50, and no payments give 0.
    ''' </summary>
    Public Function getAjustes_Cuenta_Corriente_Proveedores_x_idProveedor_DesdeFecha_DataSet(ByVal idProveedor As Long, ByVal fechaDesde As String, ByVal esCtaCte As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accp.id_ajuste_cuenta_corriente_proveedor AS ""ID"", "
        ' Concatenating with || yields NULL for Detalle when the description is NULL.
        query &= "'Ajuste ' || accp.des_ajuste_cuenta_corriente_proveedor AS ""Detalle"", "
        query &= "accp.fec_ajuste_cuenta_corriente_proveedor AS ""Fecha"", "
        query &= "accp.fk_id_proveedor, "
        query &= "accp.imp_ajuste_cuenta_corriente_proveedor AS ""Importe"", "
        'Pagos en Ajuste
        query &= "("
        query &= "Coalesce( "
        query &= "(SELECT SUM(paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query &= "FROM Pagos_en_Ajustes_Cuenta_Corriente_Proveedores AS paccp "
        query &= "WHERE paccp.fk_id_ajuste_cuenta_corriente_proveedor = accp.id_ajuste_cuenta_corriente_proveedor)"
        query &= ",0)"
        query &= "* -1) "
        query &= "AS ""Pago"" "
        query &= "FROM Ajustes_Cuenta_Corriente_Proveedores AS accp "
        query &= "WHERE accp.fk_id_proveedor = " & idProveedor & " "

        If esCtaCte <> "" Then
            query &= "AND accp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If fechaDesde <> "" Then
            ' The comparison is strict, so an adjustment stamped exactly at midnight of fechaDesde
            ' is left out, while later times that day are included.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (accp.fec_ajuste_cuenta_corriente_proveedor > '" & fechaDesde & "') "
        End If

        query &= "ORDER BY accp.fec_ajuste_cuenta_corriente_proveedor "

        getAjustes_Cuenta_Corriente_Proveedores_x_idProveedor_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads the id from the current row of the shared cursor left by the last query method.
    ''' </summary>
    Public Function getid_ajuste_cuenta_corriente_proveedor() As Long

        Return conPostgreSQL.getCampo("id_ajuste_cuenta_corriente_proveedor")

    End Function

    Public Function siguiente() As Boolean

        Return conPostgreSQL.Siguiente()

    End Function

    Public Function estaVacio() As Boolean

        Return conPostgreSQL.estaVacio()

    End Function

    Public Sub primero()

        conPostgreSQL.Primero()

    End Sub

    ''' <summary>
    ''' Returns the row count of the last result held by the shared connection object.
    ''' </summary>
    Public Function CantidadRegistros() As Long

        Return conPostgreSQL.TotalFilas

    End Function


    ''' <summary>
    ''' Returns adjustments whose Saldo, the amount minus all payments against it, is still
    ''' outstanding. The same correlated subquery is written twice because a select alias cannot be
    ''' referenced in WHERE.
    ''' </summary>
    Public Function getAjustes_Cuenta_Corrientes_Proveedores_Impagos_DataSet(ByVal esCtaCte As String, ByVal idProveedor As Long,
                                                                             Optional ByVal fechaDesde As String = "",
                                                                             Optional ByVal fechaHasta As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accp.id_ajuste_cuenta_corriente_proveedor AS ""ID"", "
        query &= "'Ajuste ' || accp.des_ajuste_cuenta_corriente_proveedor AS ""Detalle"", "
        query &= "accp.fec_ajuste_cuenta_corriente_proveedor AS ""Fecha"", "
        query &= "accp.fk_id_proveedor, "
        query &= "accp.imp_ajuste_cuenta_corriente_proveedor "
        'Pagos en Ajuste
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query &= "FROM Pagos_en_Ajustes_Cuenta_Corriente_Proveedores AS paccp "
        query &= "WHERE paccp.fk_id_ajuste_cuenta_corriente_proveedor = accp.id_ajuste_cuenta_corriente_proveedor)"
        query &= ",0) "
        query &= "AS ""Saldo"" "
        query &= "FROM Ajustes_Cuenta_Corriente_Proveedores AS accp "
        query &= "WHERE accp.fk_id_proveedor = " & idProveedor & " "

        If esCtaCte <> "" Then
            query &= "AND accp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' The date range applies only when both bounds are given; a single bound on its own is
        ' ignored.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (accp.fec_ajuste_cuenta_corriente_proveedor BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If


        ' ABS keeps negative balances as well, while the Global_dblRedondeo threshold drops
        ' leftover fractions. For example, with a threshold of 0.01, an adjustment of 100 with
        ' 99.995 paid leaves 0.005 and is excluded.
        query &= "AND ("
        query &= "ABS ("
        query &= "accp.imp_ajuste_cuenta_corriente_proveedor "
        'Pagos en Ajuste
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query &= "FROM Pagos_en_Ajustes_Cuenta_Corriente_Proveedores AS paccp "
        query &= "WHERE paccp.fk_id_ajuste_cuenta_corriente_proveedor = accp.id_ajuste_cuenta_corriente_proveedor)"
        query &= ",0) "
        query &= ") "
        query &= " > " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")  "

        query &= "ORDER BY accp.fec_ajuste_cuenta_corriente_proveedor "

        getAjustes_Cuenta_Corrientes_Proveedores_Impagos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

End Class
