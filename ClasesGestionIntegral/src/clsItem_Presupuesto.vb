' Holds one budget line (quantity, unit net amount, VAT percentage, internal-tax amount and
' discount or surcharge percentage) and saves, loads and deletes such lines in Items_Presupuesto.
' Values arrive as strings through the setters and become numbers only when
' guardarItem_Presupuesto builds the INSERT or when a getter returns them. getSumaItems computes
' totals for a whole budget in SQL and keeps them in the v_importe fields, which are separate from
' the single-line fields that getItem_Presupuesto fills. Every database method opens a fresh
' connection in conPostgreSQL and closes it.
Imports ClasesConexionGestionIntegral
Public Class clsItem_Presupuesto
    Private util As New clsUtilidades

    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Line values are kept as strings; the Double and Long getters convert them implicitly on
    ''' return, so they must hold numeric text when read.
    ''' </summary>
    Private v_id_item_presupuesto As String
    Private v_can_item_presupuesto As String
    Private v_imp_neto_item_presupuesto As String
    Private v_porc_iva_item_presupuesto As String
    Private v_imp_int_item_presupuesto As String
    Private v_porc_desc_item_presupuesto As String
    Private v_fk_id_presupuesto As String

    ''' <summary>
    ''' These budget-wide totals are written only by getSumaItems, and nuevoItem_Presupuesto leaves
    ''' them unchanged.
    ''' </summary>
    Private v_importeNeto As Double
    Private v_importeIVA As Double
    Private v_importeDescuentoRecargo As Double
    Private v_importeImpuestosInternos As Double
    Private v_importeTotal As Double


    Public Sub nuevoItem_Presupuesto()
        v_id_item_presupuesto = ""
        v_can_item_presupuesto = ""
        v_imp_neto_item_presupuesto = ""
        v_imp_int_item_presupuesto = ""
        v_fk_id_presupuesto = ""
        v_porc_iva_item_presupuesto = ""
        v_porc_desc_item_presupuesto = ""
    End Sub

    Public Function guardarItem_Presupuesto() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The conversions run inside Try, so the connection is still closed when CDbl or CLng
        ' throws on a non-numeric value.
        Try

        query = "INSERT INTO Items_Presupuesto "
        query += "(can_item_presupuesto, "
        query += "porc_iva_item_presupuesto, "
        query += "imp_neto_item_presupuesto, "
        query += "imp_int_item_presupuesto, "
        query += "porc_desc_item_presupuesto, "
        query += "fk_id_presupuesto) "
        ' CDbl parses in the current culture, and ToString with InvariantCulture then writes a dot
        ' as the decimal mark that SQL expects; for example "2,5" under a comma-decimal culture
        ' becomes 2.5 in the statement.
        query += "VALUES (" & CDbl(v_can_item_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CDbl(v_porc_iva_item_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CDbl(v_imp_neto_item_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CDbl(v_imp_int_item_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CDbl(v_porc_desc_item_presupuesto).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query += CLng(v_fk_id_presupuesto) & ") "

        guardarItem_Presupuesto = conPostgreSQL.insercion(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' The setters store the text as given; it is checked only when guardarItem_Presupuesto
    ''' converts it.
    ''' </summary>
    Public Sub setimp_neto_item_presupuesto(ByVal imp_neto_item_presupuesto As String)
        v_imp_neto_item_presupuesto = imp_neto_item_presupuesto
    End Sub

    Public Sub setimp_int_item_presupuesto(ByVal imp_int_item_presupuesto As String)
        v_imp_int_item_presupuesto = imp_int_item_presupuesto
    End Sub

    Public Sub setporc_desc_item_presupuesto(ByVal porc_desc_item_presupuesto As String)
        v_porc_desc_item_presupuesto = porc_desc_item_presupuesto
    End Sub

    Public Sub setcan_item_presupuesto(ByVal can_item_presupuesto As String)
        v_can_item_presupuesto = can_item_presupuesto
    End Sub

    Public Sub setfk_id_presupuesto(ByVal fk_id_presupuesto As String)
        v_fk_id_presupuesto = fk_id_presupuesto
    End Sub

    Public Sub setporc_iva_item_presupuesto(ByVal porc_iva_item_presupuesto As String)
        v_porc_iva_item_presupuesto = porc_iva_item_presupuesto
    End Sub

    Public Sub getItem_Presupuesto(ByVal id_item_presupuesto As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ip.id_item_presupuesto, "
        query += "ip.can_item_presupuesto, "
        query += "ip.porc_iva_item_presupuesto, "
        query += "ip.imp_neto_item_presupuesto, "
        query += "ip.imp_int_item_presupuesto, "
        query += "ip.porc_desc_item_presupuesto, "
        query += "ip.fk_id_presupuesto "
        query += "FROM Items_Presupuesto AS ip "
        query += "WHERE ip.id_item_presupuesto = " & id_item_presupuesto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_item_presupuesto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_presupuesto"))
        v_can_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_presupuesto"))
        v_imp_neto_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_item_presupuesto"))
        v_porc_iva_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_item_presupuesto"))
        v_imp_int_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_int_item_presupuesto"))
        v_porc_desc_item_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_desc_item_presupuesto"))
        v_fk_id_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_presupuesto"))
    End Sub

    Public Sub getSumaItems(ByVal idPresupuesto As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' For each line, the base is quantity times net, the discount or surcharge is porc_desc
        ' percent of that base, and importeNeto adds the two, so a negative porc_desc lowers it.
        ' Example: 2 units at 100 with 10% give a base of 200, an adjustment of 20 and an
        ' importeNeto of 220.
        query += "SUM(ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + SUM((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100) AS importeNeto, "
        query += "SUM((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100) AS importeDescuentoRecargo, "
        ' VAT is taken on the adjusted amount, not on the bare base: continuing the example with
        ' 21% gives 21 * 220 / 100 = 46.2. Internal taxes are quantity times imp_int for each
        ' line, for example 2 * 5 = 10, with no VAT or discount applied.
        query += "SUM((ip.porc_iva_item_presupuesto * ((ip.can_item_presupuesto * ip.imp_neto_item_presupuesto) + ((ip.porc_desc_item_presupuesto * (ip.can_item_presupuesto * ip.imp_neto_item_presupuesto)) / 100))) / 100) AS importeIVA, "
        query += "SUM(ip.can_item_presupuesto * ip.imp_int_item_presupuesto) AS importeImpuestosInternos "
        query += "FROM Items_Presupuesto AS ip, "
        query += "Presupuestos AS p "
        ' The join with Presupuestos limits the sums to lines whose budget row exists; with no
        ' matching lines every SUM is NULL, and the values then pass through obtenerNumeroNoNulo.
        query += "WHERE ip.fk_id_presupuesto = p.id_presupuesto "
        query += "AND ip.fk_id_presupuesto = " & idPresupuesto & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_importeNeto = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("importeNeto"))
        v_importeIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("importeIVA"))
        v_importeDescuentoRecargo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("importeDescuentoRecargo"))
        v_importeImpuestosInternos = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("importeImpuestosInternos"))

        ' The discount or surcharge is not added again because importeNeto already includes it;
        ' the example gives 220 + 46.2 + 10 = 276.2, the same figure as
        ' clsItems_Presupuestos.getImporteTotalPresupuesto for that budget.
        v_importeTotal = v_importeNeto + v_importeIVA + v_importeImpuestosInternos
    End Sub

    Public Function getid_item_presupuesto() As Long
        Return v_id_item_presupuesto
    End Function

    Public Function getimp_neto_item_presupuesto() As Double
        Return v_imp_neto_item_presupuesto
    End Function

    Public Function getcan_item_presupuesto() As Double
        Return v_can_item_presupuesto
    End Function

    Public Function getimp_int_item_presupuesto() As Double
        Return v_imp_int_item_presupuesto
    End Function

    Public Function getporc_desc_item_presupuesto() As Double
        Return v_porc_desc_item_presupuesto
    End Function

    Public Function getporc_iva_item_presupuesto() As Double
        Return v_porc_iva_item_presupuesto
    End Function

    Public Function getfk_id_presupuesto() As Long
        Return v_fk_id_presupuesto
    End Function

    Public Function getimporteNeto() As Double
        Return v_importeNeto
    End Function

    Public Function getimporteIVA() As Double
        Return v_importeIVA
    End Function

    Public Function getimporteDescuentoRecargo() As Double
        Return v_importeDescuentoRecargo
    End Function

    Public Function getimporteImpuestosInternos() As Double
        Return v_importeImpuestosInternos
    End Function

    Public Function getimporteTotal() As Double
        Return v_importeTotal
    End Function

    ''' <summary>
    ''' Deletes all lines of the given budget in one statement; for example, a budget with five
    ''' lines loses all five.
    ''' </summary>
    Public Function eliminarItem_Presupuesto_x_idPresupuesto(ByVal idPresupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Items_Presupuesto "
        query += "WHERE (fk_id_presupuesto = " & idPresupuesto & ") "

        eliminarItem_Presupuesto_x_idPresupuesto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
