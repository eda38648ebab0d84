''' <summary>
''' Reads income-tax withholding records from PostgreSQL: the highest record ID, one provider's
''' total withheld in a month, and two DataSet listings joined with providers. One listing is
''' general; the other is limited to a month and adds rate and document-type columns. Each method
''' puts a new connection object in the conPostgreSQL variable, replacing whatever it held, then
''' opens it, builds SQL in the query field, runs it and closes it. Text filters go into the SQL as
''' literals with single quotes doubled, and numeric arguments are concatenated directly.
''' </summary>
Public Class clsRetenciones_Ganancias
    Private util As clsUtilidades = New clsUtilidades
    Private query As String

#Region "METODOS PUBLICOS"

    Public Function MaximoValor() As String
        ' Instanciamos la clase de conexión con PostgreSQL
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Abrimos con conexión
        conPostgreSQL.openConection("")

        ' On an empty table MAX still returns one row, holding NULL, so the caller gets whatever
        ' getCampo yields for NULL rather than a missing row.
        query = "SELECT MAX(id_retencion_ganancia) AS idRG FROM retenciones_ganancias"

        ' Ejecutamos la consulta
        conPostgreSQL.consultas(query)

        ' Cerramos la conexión.
        conPostgreSQL.closeConection()

        ' The field is read after closeConection, so the value comes from the result conPostgreSQL
        ' kept from consultas, and consultas must run before this read.
        MaximoValor = conPostgreSQL.getCampo("idRG")
    End Function

    Public Function traerImporteRetencionesGanancias_x_Proveedor_PorMes(ByVal idProveedor As Long, ByVal Mes As Integer, ByVal Anio As Integer) As Double
        ' Instanciamos la clase de conexión con PostgreSQL
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Abrimos con conexión
        conPostgreSQL.openConection("")

        ' SUM always returns exactly one row, and Importe is NULL when the provider has no
        ' retention in that month, which is why the value goes through util.obtenerNumeroNoNulo
        ' before CDbl.
        query = "SELECT SUM(rg.imp_retencion) "
        query &= " As ""Importe"" "
        query &= "FROM retenciones_ganancias AS rg "
        query &= "WHERE rg.fk_id_proveedor = " & idProveedor & " "

        ' Month and year are matched separately with date_part, so Mes = 3 keeps only retentions
        ' dated in March of Anio, and a Mes outside 1 to 12 matches no row.
        query &= "AND date_part('month', rg.fec_retencion_ganancia) = " & Mes & " "
        query &= "AND date_part('year', rg.fec_retencion_ganancia) = " & Anio & " "

        ' Ejecutamos la consulta
        conPostgreSQL.consultas(query)

        If Not (conPostgreSQL.estaVacio) Then
            traerImporteRetencionesGanancias_x_Proveedor_PorMes = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerImporteRetencionesGanancias_x_Proveedor_PorMes = 0
        End If

        ' Cerramos la conexión.
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Every filter is optional, and an empty string or 0 leaves it out, so a call with no
    ''' arguments returns every retention that has a matching provider, oldest first.
    ''' </summary>
    Public Function getComprobantes_Retenciones_Ganancias_DataSet(Optional ByVal fechaDesde As String = "",
                                                                  Optional ByVal fechaHasta As String = "",
                                                                  Optional ByVal FiltroNro As String = "",
                                                                  Optional ByVal FiltroProveedor As String = "",
                                                                  Optional ByVal idPago As Long = 0) As DataSet
        ' Instanciamos la clase de conexión con PostgreSQL
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Abrimos con conexión
        conPostgreSQL.openConection("")

        ' The Try begins after the connection is opened, so the Finally closes it even when CDate
        ' or the query throws.
        Try
        query = "SELECT "
        query &= "rg.id_retencion_ganancia AS ""ID"", "
        query &= "False AS ""Selec."", "
        query &= "rg.fec_retencion_ganancia AS ""Fecha"", "
        query &= "rg.nro_retencion_ganancia AS ""Número"", "
        query &= "rg.imp_retencion AS ""Importe"", "
        query &= "rg.imp_presente_pago AS ""Imp. Pago"", "
        query &= "p.raz_soc_proveedor AS ""Proveedor"", "
        query &= "p.cuit_proveedor AS ""CUIT"", "
        query &= "p.calle_proveedor "
        query &= "|| ' ' || "
        query &= "p.nro_casa_proveedor AS ""Domicilio"", "
        query &= "(SELECT "
        ' The scalar subquery formats the payment as a 4-digit branch, a dash and an 8-digit
        ' number, so branch 3 and number 152 give 0003-00000152; a longer value is not cut,
        ' because repeat with a negative count gives an empty string, and a missing payment gives
        ' NULL.
        query &= "(((repeat('0', 4 - length(text(pa.nro_suc_pago))) || pa.nro_suc_pago) "
        query &= "|| '-' ||"
        query &= "repeat('0', 8 - length(text(pa.nro_pago)))) || pa.nro_pago) "
        query &= "FROM Pagos AS pa "
        query &= "WHERE rg.fk_id_pago = pa.id_pago) "
        query &= "AS ""Pago"" "
        ' The comma join with the WHERE equality acts as an inner join, so retentions without a
        ' matching provider are dropped.
        query &= "FROM Retenciones_Ganancias AS rg, "
        query &= "Proveedores AS p "
        query &= "WHERE rg.fk_id_proveedor = p.id_proveedor "

        If FiltroProveedor <> "" Then
            ' The match is case-insensitive and finds the text anywhere in the name, with quotes
            ' doubled, so ab'c becomes %ab''c%; any % or _ in the input still works as a wildcard.
            FiltroProveedor = "%" & FiltroProveedor.Replace("'", "''") & "%"
            query &= "AND (p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
        End If

        If FiltroNro <> "" Then
            FiltroNro = If(FiltroNro, "")
            query &= "AND (rg.nro_retencion_ganancia = '" & FiltroNro.Replace("'", "''") & "') "
        End If

        If idPago <> 0 Then query &= "AND rg.fk_id_pago = " & idPago & " "

        ' Both dates are required, and if only one is given the range filter is skipped.
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' CDate parses with the current culture, and the times 00:00:00 and 23:59:59 make the
            ' whole last day fall inside the BETWEEN.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (rg.fec_retencion_ganancia BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY rg.fec_retencion_ganancia "

        ' Ejecutamos la consulta
        getComprobantes_Retenciones_Ganancias_DataSet = conPostgreSQL.consultas_DataSet(query)

        Finally
            ' Cerramos la conexión.
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Returns the same kind of listing, limited to one month and year, with the calculation
    ''' amounts, the provider's rate code and percentages, and the document type code added.
    ''' </summary>
    Public Function getComprobantes_Retenciones_Ganancias_SICORE_DataSet(ByVal Mes As Integer,
                                                                         ByVal Anio As Integer,
                                                                         Optional ByVal FiltroNro As String = "",
                                                                         Optional ByVal FiltroProveedor As String = "",
                                                                         Optional ByVal idPago As Long = 0) As DataSet
        ' Instanciamos la clase de conexión con PostgreSQL
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        ' Abrimos con conexión
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "rg.id_retencion_ganancia AS ""ID"", "
        query &= "rg.fec_retencion_ganancia AS ""Fecha"", "
        query &= "rg.nro_retencion_ganancia AS ""Número"", "
        query &= "rg.imp_retencion AS ""Importe"", "
        query &= "rg.imp_presente_pago AS ""Imp. Pago"", "
        query &= "rg.imp_pagos_anteriores AS ""Pagos Ant."", "
        query &= "rg.imp_minimo_imponible AS ""Mínimo Imponible"", "
        query &= "rg.porc_retencion_ganancia AS ""Porc. Retención"", "
        query &= "rg.imp_a_retener AS ""Imp. Retener"", "
        query &= "rg.imp_base_calculo AS ""Base Cálculo"", "
        query &= "p.raz_soc_proveedor AS ""Proveedor"", "
        query &= "p.cuit_proveedor AS ""CUIT"", "
        query &= "p.calle_proveedor "
        query &= "|| ' ' || "
        query &= "p.nro_casa_proveedor AS ""Domicilio"", "
        query &= "rga.cod_retencion_ganancia_alicuota AS ""Código"", "
        query &= "rga.des_retencion_ganancia_alicuota AS ""Descripción"", "
        query &= "rga.porc_insc_retencion_ganancia_alicuota AS ""PorcInsc"", "
        query &= "rga.porc_no_insc_retencion_ganancia_alicuota AS ""PorcNoInsc"", "
        query &= "rga.imp_minimo_retencion_ganancia_alicuota AS ""Mínimo"", "
        query &= "td.cod_tipo_documento AS ""Tipo Doc."", "
        query &= "(SELECT "
        query &= "(((repeat('0', 4 - length(text(pa.nro_suc_pago))) || pa.nro_suc_pago) "
        query &= "|| '-' ||"
        query &= "repeat('0', 8 - length(text(pa.nro_pago)))) || pa.nro_pago) "
        query &= "FROM Pagos AS pa "
        query &= "WHERE rg.fk_id_pago = pa.id_pago) "
        query &= "AS ""Pago"", "
        ' A second scalar subquery fetches the payment date, and both payment columns are NULL
        ' when fk_id_pago matches no payment.
        query &= "(SELECT "
        query &= "pa.fec_pago "
        query &= "FROM Pagos AS pa "
        query &= "WHERE rg.fk_id_pago = pa.id_pago) "
        query &= "AS ""Fec. Pago"" "
        query &= "FROM Retenciones_Ganancias AS rg, "
        query &= "Proveedores AS p, "
        query &= "tipos_documentos AS td, "
        query &= "retenciones_ganancias_alicuotas AS rga "
        ' The four tables are inner-joined, so a retention is dropped when its provider has no
        ' matching rate or document type.
        query &= "WHERE rg.fk_id_proveedor = p.id_proveedor "
        query &= "AND p.fk_id_retencion_ganancia_alicuota = rga.id_retencion_ganancia_alicuota "
        query &= "AND p.fk_id_tipo_documento = td.id_tipo_documento "

        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" & FiltroProveedor.Replace("'", "''") & "%"
            query &= "AND (p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
        End If

        If FiltroNro <> "" Then
            FiltroNro = If(FiltroNro, "")
            query &= "AND (rg.nro_retencion_ganancia = '" & FiltroNro.Replace("'", "''") & "') "
        End If

        If idPago <> 0 Then query &= "AND rg.fk_id_pago = " & idPago & " "

        ' Mes and Anio always filter here, unlike the optional date range of the general listing.
        query &= "AND date_part('month', rg.fec_retencion_ganancia) = " & Mes & " "
        query &= "AND date_part('year', rg.fec_retencion_ganancia) = " & Anio & " "
        query &= "ORDER BY rg.fec_retencion_ganancia "

        ' Ejecutamos la consulta
        getComprobantes_Retenciones_Ganancias_SICORE_DataSet = conPostgreSQL.consultas_DataSet(query)

        ' Cerramos la conexión.
        conPostgreSQL.closeConection()
    End Function


#End Region


End Class
