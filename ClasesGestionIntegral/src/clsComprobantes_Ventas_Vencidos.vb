' Returns, as a DataSet for the Libro IVA, the voucher number ranges in
' Comprobantes_Ventas_Vencidos booked in a given month, limited to voucher types with
' se_incluye_en_libro_iva set.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral

Public Class clsComprobantes_Ventas_Vencidos

    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Mes and Anio are compared through date_part with fec_contab_comprobante_venta, so a voucher
    ''' dated in one month but booked in the next appears under the booking month. The columns come
    ''' back under the display names IDTipo, ID, Fecha, Contabilización, Tipo and Número.
    ''' </summary>
    Public Function getComprobantes_Ventas_Vencidos_LibroIVA_DataSet(ByVal Mes As Integer, ByVal Anio As Integer) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "tcv.id_tipo_comprobante_venta AS ""IDTipo"", "
        query = query & "cvv.id_comprobante_venta_vencido AS ""ID"", "
        query = query & "to_char(cvv.fec_comprobante_venta,'yyyy-MM-dd') AS ""Fecha"", "
        query = query & "to_char(cvv.fec_contab_comprobante_venta,'yyyy-MM-dd') AS ""Contabilización"", "
        ' Shortens type names to FC, NC or ND, and both spellings of Nota Débito map to ND.
        query = query & "replace(replace(replace(replace(tcv.des_tipo_comprobante_venta, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND'), 'Nota Débito', 'ND') "
        query = query & " AS ""Tipo"", "
        ' Zero-pads the branch to 4 digits and both range ends to 8, so branch 3 with range 125 to
        ' 130 gives 0003-00000125 a 00000130. Values already that long get no padding.
        query = query & "repeat('0', 4 - length(text(cvv.nro_suc_comprobante_venta))) || cvv.nro_suc_comprobante_venta || '-' || repeat('0', 8 - length(text(cvv.nro_comprobante_venta_desde))) || cvv.nro_comprobante_venta_desde || ' a ' || repeat('0', 8 - length(text(cvv.nro_comprobante_venta_hasta))) || cvv.nro_comprobante_venta_hasta AS ""Número"" "
        query = query & "FROM Comprobantes_Ventas_Vencidos AS cvv, "
        query = query & "Tipos_Comprobantes_Ventas AS tcv "
        query = query & "WHERE cvv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query & "AND tcv.se_incluye_en_libro_iva = True "
        query = query & "AND date_part('month', cvv.fec_contab_comprobante_venta) = " & Mes & " "
        query = query & "AND date_part('year', cvv.fec_contab_comprobante_venta) = " & Anio & " "
        ' The sort repeats the Fecha, Tipo and Número expressions, so rows are ordered by date
        ' text, then abbreviated type, then padded number string.
        query = query & "ORDER BY "
        query = query & "to_char(cvv.fec_comprobante_venta,'yyyy-MM-dd'), "
        query = query & "replace(replace(replace(replace(tcv.des_tipo_comprobante_venta, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND'), 'Nota Débito', 'ND'), "
        query = query & "repeat('0', 4 - length(text(cvv.nro_suc_comprobante_venta))) || cvv.nro_suc_comprobante_venta || '-' || repeat('0', 8 - length(text(cvv.nro_comprobante_venta_desde))) || cvv.nro_comprobante_venta_desde || ' a ' || repeat('0', 8 - length(text(cvv.nro_comprobante_venta_hasta))) || cvv.nro_comprobante_venta_hasta "

        getComprobantes_Ventas_Vencidos_LibroIVA_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

End Class
