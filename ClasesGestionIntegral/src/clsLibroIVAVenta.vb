' Works on the Libros_IVA_Venta table through two classes. clsLibroIVAVenta handles one book: its
' setters store text, saving and updating convert that text to numbers while building SQL, loading
' fills the fields from a row, and a month/year check reports whether a period already exists.
' clsLibrosIVAVenta runs listing queries, then reads, counts and moves through the rows left in
' conPostgreSQL. Neither class declares conPostgreSQL, and each database method assigns a new one
' to it. Because of that, the row getters see the result of the last query run through that
' variable, whichever class ran it.
Imports ClasesConexionGestionIntegral
Public Class clsLibroIVAVenta
    Private util As New clsUtilidades()
    Private MensajedeError, query As String

    Private v_id_libro_iva_venta As String
    Private v_fec_libro_iva_venta As String
    Private v_primer_nro_libro_iva_venta As String
    Private v_mes_libro_iva_venta As String
    Private v_ano_libro_iva_venta As String
    Private v_cant_hojas_libro_iva_venta As String

    ''' <summary>
    ''' Clears every field to empty text. Saving, updating and getid_libro_iva_venta convert these
    ''' strings to numbers and throw on empty ones, so each setter must run, or a row must be
    ''' loaded, first.
    ''' </summary>
    Public Sub nuevoLibroIVAVenta()
        v_id_libro_iva_venta = ""
        v_fec_libro_iva_venta = ""
        v_primer_nro_libro_iva_venta = ""
        v_mes_libro_iva_venta = ""
        v_ano_libro_iva_venta = ""
        v_cant_hojas_libro_iva_venta = ""

    End Sub

    Public Sub guardarLibroIVAVenta()
        conPostgreSQL = New clsConectarPostgreSQL()

        ' The id column is not listed, so the new row's id is left for the database to supply.
        query = "INSERT INTO Libros_IVA_Venta "
        query &= "(fec_libro_iva_venta, "
        query &= "primer_nro_libro_iva_venta, "
        query &= "mes_libro_iva_venta, "
        query &= "ano_libro_iva_venta, "
        query &= "cant_hojas_libro_iva_venta) "

        query &= "VALUES ('" & v_fec_libro_iva_venta & "', "
        ' CLng and CInt reject empty or non-numeric text while the query is built, before the
        ' connection is opened below.
        query &= CLng(v_primer_nro_libro_iva_venta) & ", "
        query &= CInt(v_mes_libro_iva_venta) & ", "
        query &= CInt(v_ano_libro_iva_venta) & ", "
        query &= CInt(v_cant_hojas_libro_iva_venta) & ") "

        conPostgreSQL.openConection("")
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
    ''' Keeps the time of day as well as the date, in 24-hour form. CDate throws on text that is not
    ''' a date.
    ''' </summary>
    Public Sub setfec_libro_iva_venta(ByVal fec_libro_iva_venta As String)
        v_fec_libro_iva_venta = Format(CDate(fec_libro_iva_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setprimer_nro_libro_iva_venta(ByVal primer_nro_libro_iva_venta As String)
        v_primer_nro_libro_iva_venta = primer_nro_libro_iva_venta
    End Sub
    Public Sub setmes_libro_iva_venta(ByVal mes_libro_iva_venta As String)
        v_mes_libro_iva_venta = mes_libro_iva_venta
    End Sub
    Public Sub setano_libro_iva_venta(ByVal ano_libro_iva_venta As String)
        v_ano_libro_iva_venta = ano_libro_iva_venta
    End Sub
    Public Sub setcant_hojas_libro_iva_venta(ByVal cant_hojas_libro_iva_venta As String)
        v_cant_hojas_libro_iva_venta = cant_hojas_libro_iva_venta
    End Sub
    ''' <summary>
    ''' Overwrites every column of the row with this id using the current fields. A field left empty
    ''' since nuevoLibroIVAVenta makes its conversion throw before anything is sent. An id with no
    ''' row changes nothing.
    ''' </summary>
    Public Sub actualizarLibroIVAVenta(ByVal id_libro_iva_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL()

        query = "UPDATE Libros_IVA_Venta "
        query &= "SET fec_libro_iva_venta = '" & v_fec_libro_iva_venta & "', "
        query &= "primer_nro_libro_iva_venta = " & CStr(CLng(v_primer_nro_libro_iva_venta)) & ", "
        query &= "mes_libro_iva_venta = " & CStr(CInt(v_mes_libro_iva_venta)) & ", "
        query &= "ano_libro_iva_venta = " & CStr(CInt(v_ano_libro_iva_venta)) & ", "
        query &= "cant_hojas_libro_iva_venta = " & CStr(CInt(v_cant_hojas_libro_iva_venta)) & " "
        query &= "WHERE (id_libro_iva_venta = " & CStr(id_libro_iva_venta) & ")"

        conPostgreSQL.openConection("")
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Sub
    Public Sub getLibroIVAVenta(ByVal id_libro_iva_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "id_libro_iva_venta, "
        query &= "fec_libro_iva_venta, "
        query &= "primer_nro_libro_iva_venta, "
        query &= "mes_libro_iva_venta, "
        query &= "ano_libro_iva_venta, "
        query &= "cant_hojas_libro_iva_venta "
        query &= "FROM Libros_IVA_Venta "
        query &= "WHERE id_libro_iva_venta = " & CStr(id_libro_iva_venta) & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The connection is already closed, so these values come from the results kept in
        ' conPostgreSQL. The id passes through obtenerNumeroNoNulo, and every other column passes
        ' through obtenerValorNoNulo.
        v_id_libro_iva_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_libro_iva_venta"))
        v_fec_libro_iva_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_libro_iva_venta"))
        v_primer_nro_libro_iva_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("primer_nro_libro_iva_venta"))
        v_mes_libro_iva_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mes_libro_iva_venta"))
        v_ano_libro_iva_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ano_libro_iva_venta"))
        v_cant_hojas_libro_iva_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cant_hojas_libro_iva_venta"))

    End Sub
    ''' <summary>
    ''' The field is text, so Return converts it implicitly to Long. It throws when the field is
    ''' empty, for example right after nuevoLibroIVAVenta.
    ''' </summary>
    Public Function getid_libro_iva_venta() As Long
        Return v_id_libro_iva_venta
    End Function
    Public Function getfec_libro_iva_venta() As String
        Return v_fec_libro_iva_venta
    End Function
    Public Function getprimer_nro_libro_iva_venta() As String
        Return v_primer_nro_libro_iva_venta
    End Function
    Public Function getmes_libro_iva_venta() As String
        Return v_mes_libro_iva_venta
    End Function
    Public Function getano_libro_iva_venta() As String
        Return v_ano_libro_iva_venta
    End Function
    Public Function getcant_hojas_libro_iva_venta() As String
        Return v_cant_hojas_libro_iva_venta
    End Function
    ''' <summary>
    ''' Any existing row with the same month and year counts as a repeat. MensajedeError is set only
    ''' in that case, and a False result leaves an older message in place, so callers clear it with
    ''' limpiarMensajedeError between checks.
    ''' </summary>
    Public Function esLibroIVAVentaRepetido(ByVal mes As Integer, ByVal ano As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Libros_IVA_Venta "
        query &= "WHERE (mes_libro_iva_venta = " & CStr(mes) & ")"
        query &= "AND (ano_libro_iva_venta = " & CStr(ano) & ")"
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esLibroIVAVentaRepetido = False
        Else
            MensajedeError = "Este libro de IVA Venta ya esta impreso !!"
            esLibroIVAVentaRepetido = True
        End If

        conPostgreSQL.closeConection()
    End Function
    Public Sub eliminarlibro_iva_venta(ByVal id_libro_iva_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Libros_IVA_Venta "
        ' Only the row with this id is deleted.
        query &= "WHERE (id_libro_iva_venta = " & CStr(id_libro_iva_venta) & ") "
        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Sub
End Class

''' <summary>
''' The query methods leave their rows in conPostgreSQL, and the remaining members read, count and
''' move through those rows. A query method must run before any of them.
''' </summary>
Public Class clsLibrosIVAVenta
    Private query As String
    ''' <summary>
    ''' The aggregate is aliased idLibro_iva_venta and read by that name after the connection
    ''' closes. On an empty table MAX still returns one row, holding NULL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_libro_iva_venta) AS idLibro_iva_venta FROM Libros_IVA_Venta"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idLibro_iva_venta")

    End Function
    ''' <summary>
    ''' Loads every book ordered by fec_libro_iva_venta, earliest first, for the getters and
    ''' navigation below. The DataSet version runs the same query but returns the rows instead of
    ''' keeping them for navigation.
    ''' </summary>
    Public Sub getLibros_IVA_Venta()
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "id_libro_iva_venta, "
        query &= "fec_libro_iva_venta, "
        query &= "primer_nro_libro_iva_venta, "
        query &= "mes_libro_iva_venta, "
        query &= "ano_libro_iva_venta, "
        query &= "cant_hojas_libro_iva_venta "
        query &= "FROM Libros_IVA_Venta "
        query &= "ORDER BY fec_libro_iva_venta"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub
    Public Function getLibros_IVA_Venta_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "id_libro_iva_venta, "
        query &= "fec_libro_iva_venta, "
        query &= "primer_nro_libro_iva_venta, "
        query &= "mes_libro_iva_venta, "
        query &= "ano_libro_iva_venta, "
        query &= "cant_hojas_libro_iva_venta "
        query &= "FROM Libros_IVA_Venta "
        query &= "ORDER BY fec_libro_iva_venta"

        getLibros_IVA_Venta_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Periodo joins year and month as text with no zero padding, so month 7 shows as /7, not /07.
    ''' Rows sort numerically by year, then month, newest first, and LIMIT keeps the 24 latest
    ''' periods regardless of fec_libro_iva_venta.
    ''' </summary>
    Public Function getTOP24_Libros_IVA_Venta_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "id_libro_iva_venta AS ID, "
        query &= "CAST(ano_libro_iva_venta AS VARCHAR(4)) || '/' || CAST(mes_libro_iva_venta AS VARCHAR(2)) AS Periodo, "
        query &= "primer_nro_libro_iva_venta AS PrimerNro, "
        query &= "cant_hojas_libro_iva_venta AS CantHojas "
        query &= "FROM Libros_IVA_Venta "
        query &= "ORDER BY ano_libro_iva_venta DESC, "
        query &= "mes_libro_iva_venta DESC "
        query &= "LIMIT 24 "

        getTOP24_Libros_IVA_Venta_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Each getter reads the named column of the current row and converts it implicitly to the
    ''' declared type. These columns exist only after getLibros_IVA_Venta; after MaximoValor the
    ''' result holds idLibro_iva_venta alone.
    ''' </summary>
    Public Function getid_libro_iva_venta() As Long
        getid_libro_iva_venta = conPostgreSQL.getCampo("id_libro_iva_venta")
    End Function
    Public Function getfec_libro_iva_venta() As String
        getfec_libro_iva_venta = conPostgreSQL.getCampo("fec_libro_iva_venta")
    End Function
    Public Function getprimer_nro_libro_iva_venta() As Integer
        getprimer_nro_libro_iva_venta = conPostgreSQL.getCampo("primer_nro_libro_iva_venta")
    End Function
    Public Function getmes_libro_iva_venta() As Integer
        getmes_libro_iva_venta = conPostgreSQL.getCampo("mes_libro_iva_venta")
    End Function
    Public Function getano_libro_iva_venta() As Integer
        getano_libro_iva_venta = conPostgreSQL.getCampo("ano_libro_iva_venta")
    End Function
    Public Function getcant_hojas_libro_iva_venta() As Integer
        getcant_hojas_libro_iva_venta = conPostgreSQL.getCampo("cant_hojas_libro_iva_venta")
    End Function
    ''' <summary>
    ''' Advances to the next row of the last query and returns the Boolean from
    ''' conPostgreSQL.Siguiente.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Sub utlimo()
        conPostgreSQL.Ultimo()
    End Sub
    ''' <summary>
    ''' Gives the row count of the last query, taken from TotalFilas.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
