' Builds DataSets over non-taxed purchase types: a sorted ID/Descripción list, and per-type totals
' for one month's purchase IVA book. siguiente, estaVacio, primero and CantidadRegistros pass
' through to the shared conPostgreSQL object, so they report on whatever result it last loaded.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsTipos_No_GraVados_Compras

    Private query As String

    Public Function getTipos_No_Gravados_Compras_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_tipo_no_gravado_compra AS ""ID"", "
        query += "des_tipo_no_gravado_compra AS ""Descripción"" "

        query += "FROM tipos_no_gravados_compras "
        query += "ORDER BY des_tipo_no_gravado_compra "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function getTotales_No_Gravados_LibroIVA_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "tngc.des_tipo_no_gravado_compra AS ""Tipo"", "
        ' Each item adds its amount times its quantity, so amounts of 100 × 3 and 50 × 2 under one
        ' type give a Total of 400.
        query += "SUM(icc.imp_int_item_comprobante_compra * icc.can_item_comprobante_compra) AS ""Total"" "
        query += "FROM tipos_no_gravados_compras AS tngc, "
        query += "items_comprobantes_compras AS icc, "
        query += "tipos_comprobantes_compras tcc, "
        query += "Comprobantes_Compras AS cc "
        query += "WHERE tngc.id_tipo_no_gravado_compra = icc.fk_id_tipo_no_gravado_compra "
        query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query += "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        ' Only vouchers whose status is 'activo' count, and only if their voucher type has
        ' se_incluye_en_libro_iva set to true.
        query += "AND cc.estado_comprobante_compra = 'activo' "

        query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
        ' date_part compares the month and year of the accounting date with Mes and Anio, so Mes =
        ' 3 keeps only March of year Anio.
        query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
        query += "AND tcc.se_incluye_en_libro_iva = True "

        query += "GROUP BY  "
        ' Grouping by description merges two types that share a description into one row, and a
        ' type with no qualifying items produces no row.
        query += "tngc.des_tipo_no_gravado_compra "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function siguiente() As Boolean

        If conPostgreSQL.Siguiente() Then
            Return True
        End If

        Return False

    End Function

    Public Function estaVacio() As Boolean
        If conPostgreSQL.estaVacio Then
            Return True
        End If
        Return False
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
