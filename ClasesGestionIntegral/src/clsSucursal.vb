' Holds one branch row of the Sucursales table as string fields and moves it to and from
' PostgreSQL through clsConectarPostgreSQL. A caller fills the fields in one of two ways: with
' nuevoSucursal plus the set methods, or by loading a row with getSucursal or
' getSucursal_x_NroSucursal. It then reads them through the get methods or writes them with
' guardarSucursal or actualizarSucursal. Every database method creates a new conPostgreSQL, opens
' it, runs one SQL string built in the shared query field and closes it. esSucursalRepetida and
' esSucursalRepetidaActualizar let a caller check that a branch number is unused before saving,
' and eliminarSucursal deletes by id.
Imports ClasesConexionGestionIntegral
Public Class clsSucursal
    ''' <summary>
    ''' Used only by the two load methods, to turn column values into the strings kept in the fields
    ''' below.
    ''' </summary>
    Dim util As clsUtilidades = New clsUtilidades
    ''' <summary>
    ''' Buffer for the SQL text; each database method rebuilds it from the start, so after a call it
    ''' holds the last statement sent.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' All branch data, numbers and flags included, is kept as strings. Conversion to Integer or
    ''' Boolean happens only when guardarSucursal or actualizarSucursal builds a statement, so
    ''' unconvertible text is accepted here and throws there.
    ''' </summary>
    Dim v_id_sucursal As String
    Dim v_obs_sucursal As String
    Dim v_es_fiscal As String
    Dim v_nro_sucursal As String
    Dim v_es_factura_electronica As String
    Dim v_es_bono_fiscal As String
    Dim v_es_cai As String
    Dim v_es_factura_linea As String
    Dim v_impresora_sucursal As String
    Dim v_reporte_a_sucursal As String
    Dim v_reporte_b_sucursal As String
    Dim v_reporte_m_sucursal As String
    Dim v_reporte_c_sucursal As String
    Dim v_reporte_x_sucursal As String

    Sub New()
    End Sub

    ''' <summary>
    ''' Clears the fields before a new branch is entered. v_id_sucursal, v_es_cai and
    ''' v_es_factura_linea keep their previous values, so the caller must set the last two before
    ''' guardarSucursal converts them with CBool.
    ''' </summary>
    Public Sub nuevoSucursal()
        v_nro_sucursal = ""
        v_es_factura_electronica = ""
        v_es_fiscal = ""
        v_obs_sucursal = ""
        v_es_bono_fiscal = ""
        v_impresora_sucursal = ""
        v_reporte_a_sucursal = ""
        v_reporte_b_sucursal = ""
        v_reporte_c_sucursal = ""
        v_reporte_m_sucursal = ""
        v_reporte_x_sucursal = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns the result of insercion. id_sucursal is
    ''' not listed, so the table supplies it. Preconditions: nro_sucursal must convert with CInt and
    ''' every flag with CBool. An empty string, such as the one left by nuevoSucursal, throws before
    ''' the connection is opened.
    ''' </summary>
    Public Function guardarSucursal() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        query = "INSERT INTO Sucursales "
        query = query + "(nro_sucursal, "
        query = query + "obs_sucursal, "
        query = query + "impresora_sucursal, "
        query = query + "reporte_a_sucursal, "
        query = query + "reporte_b_sucursal, "
        query = query + "reporte_m_sucursal, "
        query = query + "reporte_c_sucursal, "
        query = query + "reporte_x_sucursal, "
        query = query + "es_bono_fiscal, "
        query = query + "es_cai , "
        query = query + "es_factura_linea, "
        query = query + "es_factura_electronica, "
        query = query + "es_fiscal) "
        ' The branch number is written without quotes; "3" gives "VALUES (3, ".
        query = query + "VALUES (" & CInt(v_nro_sucursal) & ", "
        ' Doubling each single quote keeps the text inside the SQL literal: a note reading
        ' Depósito 'Norte' is sent as 'Depósito ''Norte'''.
        query = query + "'" & Replace(v_obs_sucursal, "'", "''") & "', "
        query = query + "'" & Replace(v_impresora_sucursal, "'", "''") & "', "
        query = query + "'" & Replace(v_reporte_a_sucursal, "'", "''") & "', "
        query = query + "'" & Replace(v_reporte_b_sucursal, "'", "''") & "', "
        query = query + "'" & Replace(v_reporte_m_sucursal, "'", "''") & "', "
        query = query + "'" & Replace(v_reporte_c_sucursal, "'", "''") & "', "
        query = query + "'" & Replace(v_reporte_x_sucursal, "'", "''") & "', "
        ' CBool accepts "True"/"False" and numeric text, where "0" is False and any other number
        ' True. Concatenation writes the result as True or False, which PostgreSQL reads as a
        ' boolean whether quoted, as in these four lines, or bare, as for es_fiscal below.
        query = query + "'" & CBool(v_es_bono_fiscal) & "', "
        query = query + "'" & CBool(v_es_cai) & "', "
        query = query + "'" & CBool(v_es_factura_linea) & "', "
        query = query + "'" & CBool(v_es_factura_electronica) & "', "
        query = query + "" & CBool(v_es_fiscal) & ") "

        ' Opening only after the whole string is built means a conversion failure above never
        ' reaches openConection.
        conPostgreSQL.openConection("")
        guardarSucursal = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The setters store text unchecked; the only validation is the CInt and CBool conversions done
    ''' when saving.
    ''' </summary>
    Public Sub setes_factura_electronica(strValor As String)
        v_es_factura_electronica = strValor
    End Sub

    Public Sub setobs_sucursal(strValor As String)
        v_obs_sucursal = strValor
    End Sub

    Public Sub setimpresora_sucursal(strValor As String)
        v_impresora_sucursal = strValor
    End Sub

    Public Sub setreporte_a_sucursal(strValor As String)
        v_reporte_a_sucursal = strValor
    End Sub

    Public Sub setreporte_b_sucursal(strValor As String)
        v_reporte_b_sucursal = strValor
    End Sub
    Public Sub setreporte_c_sucursal(strValor As String)
        v_reporte_c_sucursal = strValor
    End Sub
    Public Sub setreporte_x_sucursal(strValor As String)
        v_reporte_x_sucursal = strValor
    End Sub

    Public Sub setreporte_m_sucursal(strValor As String)
        v_reporte_m_sucursal = strValor
    End Sub
    ''' <summary>
    ''' Must hold integer text, for example "12", before saving. Uniqueness of the number is not
    ''' checked here but through esSucursalRepetida or esSucursalRepetidaActualizar.
    ''' </summary>
    Public Sub setnro_sucursal(strValor As String)
        v_nro_sucursal = strValor
    End Sub
    Public Sub setes_fiscal(strValor As String)
        v_es_fiscal = strValor
    End Sub
    Public Sub setes_bono_fiscal(strValor As String)
        v_es_bono_fiscal = strValor
    End Sub
    Public Sub setes_factura_linea(strValor As String)
        v_es_factura_linea = strValor
    End Sub
    Public Sub setes_cai(strValor As String)
        v_es_cai = strValor
    End Sub

    ''' <summary>
    ''' Overwrites every column of the row whose id_sucursal equals idSuc with the current fields
    ''' and returns the result of actualizacion. The target id comes from the argument, not from
    ''' v_id_sucursal. The same CInt and CBool preconditions as guardarSucursal apply.
    ''' </summary>
    Public Function actualizarSucursal(idSuc As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        query = "UPDATE Sucursales "
        query = query + "SET obs_sucursal = '" & Replace(v_obs_sucursal, "'", "''") & "', "
        query = query + "reporte_a_sucursal = '" & Replace(v_reporte_a_sucursal, "'", "''") & "', "
        query = query + "reporte_b_sucursal = '" & Replace(v_reporte_b_sucursal, "'", "''") & "', "
        query = query + "reporte_c_sucursal = '" & Replace(v_reporte_c_sucursal, "'", "''") & "', "
        query = query + "reporte_m_sucursal = '" & Replace(v_reporte_m_sucursal, "'", "''") & "', "
        query = query + "reporte_x_sucursal = '" & Replace(v_reporte_x_sucursal, "'", "''") & "', "
        query = query + "impresora_sucursal = '" & Replace(v_impresora_sucursal, "'", "''") & "', "
        query = query + "nro_sucursal = " & CInt(v_nro_sucursal) & ", "
        ' Unlike the insert, every flag here is unquoted; both forms give PostgreSQL a boolean.
        query = query + "es_factura_electronica = " & CBool(v_es_factura_electronica) & ", "
        query = query + "es_fiscal = " & CBool(v_es_fiscal) & ", "
        query = query + "es_cai = " & CBool(v_es_cai) & ", "
        query = query + "es_factura_linea = " & CBool(v_es_factura_linea) & ", "
        query = query + "es_bono_fiscal = " & CBool(v_es_bono_fiscal) & " "
        ' The Long is concatenated as plain digits, so idSuc 7 yields WHERE (id_sucursal = 7).
        query = query + "WHERE (id_sucursal = " & idSuc & ")"

        conPostgreSQL.openConection("")
        actualizarSucursal = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Loads one branch by primary key into the fields, replacing v_id_sucursal as well. After
    ''' this, the get methods and a later actualizarSucursal work on that row.
    ''' </summary>
    Public Sub getSucursal(id_sucursal As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT s.id_sucursal, "
        query = query + "s.obs_sucursal, "
        query = query + "s.reporte_a_sucursal, "
        query = query + "s.reporte_b_sucursal, "
        query = query + "s.reporte_m_sucursal, "
        query = query + "s.reporte_c_sucursal, "
        query = query + "s.reporte_x_sucursal, "
        query = query + "s.impresora_sucursal, "
        query = query + "s.nro_sucursal, "
        query = query + "s.es_bono_fiscal, "
        query = query + "s.es_factura_electronica, "
        ' es_cai and es_factura_linea lack the s prefix, which resolves to the same table since
        ' sucursales is the only one in FROM.
        query = query + "es_cai, "
        query = query + "es_factura_linea, "
        query = query + "s.es_fiscal "
        query = query + "FROM sucursales AS s "
        query = query + "WHERE s.id_sucursal = " & id_sucursal & " "
        conPostgreSQL.consultas(query)

        ' Columns are read only after closeConection, so the reads below rely on the result
        ' consultas already retrieved rather than on an open connection.
        conPostgreSQL.closeConection()
        ' The id and the branch number go through obtenerNumeroNoNulo, and the text columns and
        ' flags through obtenerValorNoNulo. The flags therefore stay as text and are converted
        ' again only when saving.
        v_id_sucursal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_sucursal"))
        v_obs_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_sucursal"))
        v_reporte_a_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_a_sucursal"))
        v_reporte_b_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_b_sucursal"))
        v_reporte_c_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_c_sucursal"))
        v_reporte_m_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_m_sucursal"))
        v_reporte_x_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_x_sucursal"))

        v_impresora_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("impresora_sucursal"))
        v_es_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fiscal"))
        v_nro_sucursal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_sucursal"))
        v_es_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fiscal"))
        v_es_factura_electronica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_factura_electronica"))
        v_es_factura_linea = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_factura_linea"))
        v_es_cai = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_cai"))
        v_es_bono_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_bono_fiscal"))
    End Sub

    ''' <summary>
    ''' Same load as getSucursal, with the same columns and field mapping, but filtered on
    ''' nro_sucursal instead of the primary key.
    ''' </summary>
    Public Sub getSucursal_x_NroSucursal(NroSuc As Integer)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT s.id_sucursal, "
        query = query + "s.obs_sucursal, "
        query = query + "s.reporte_a_sucursal, "
        query = query + "s.reporte_b_sucursal, "
        query = query + "s.reporte_m_sucursal, "
        query = query + "s.reporte_c_sucursal, "
        query = query + "s.reporte_x_sucursal, "
        query = query + "s.impresora_sucursal, "
        query = query + "s.nro_sucursal, "
        query = query + "s.es_bono_fiscal, "
        query = query + "es_cai, "
        query = query + "es_factura_linea, "
        query = query + "s.es_factura_electronica, "
        query = query + "s.es_fiscal "
        query = query + "FROM sucursales AS s "
        query = query + "WHERE s.nro_sucursal = " & NroSuc & " "
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        v_id_sucursal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_sucursal"))
        v_obs_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_sucursal"))
        v_reporte_a_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_a_sucursal"))
        v_reporte_b_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_b_sucursal"))
        v_reporte_c_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_c_sucursal"))
        v_reporte_m_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_m_sucursal"))
        v_reporte_x_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("reporte_x_sucursal"))
        v_impresora_sucursal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("impresora_sucursal"))
        v_es_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fiscal"))
        v_nro_sucursal = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_sucursal"))
        v_es_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fiscal"))
        v_es_factura_electronica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_factura_electronica"))
        v_es_factura_linea = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_factura_linea"))
        v_es_cai = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_cai"))
        v_es_bono_fiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_bono_fiscal"))
    End Sub
    ''' <summary>
    ''' CLng converts the stored text, so the id loaded by getSucursal is returned as a Long.
    ''' </summary>
    Public Function getid_sucursal() As Long
        getid_sucursal = CLng(v_id_sucursal)
    End Function

    Public Function getobs_sucursal() As String
        getobs_sucursal = v_obs_sucursal
    End Function

    Public Function getes_fiscal() As String
        getes_fiscal = v_es_fiscal
    End Function

    ''' <summary>
    ''' Returned as text even though it is saved as an integer.
    ''' </summary>
    Public Function getnro_sucursal() As String
        getnro_sucursal = v_nro_sucursal
    End Function

    Public Function getes_factura_electronica() As String
        getes_factura_electronica = v_es_factura_electronica
    End Function

    Public Function getes_bono_fiscal() As String
        getes_bono_fiscal = v_es_bono_fiscal
    End Function

    Public Function getes_factura_linea() As String
        getes_factura_linea = v_es_factura_linea
    End Function

    Public Function getes_cai() As String
        getes_cai = v_es_cai
    End Function

    Public Function getreporte_a_sucursal() As String
        getreporte_a_sucursal = v_reporte_a_sucursal
    End Function

    Public Function getreporte_b_sucursal() As String
        getreporte_b_sucursal = v_reporte_b_sucursal
    End Function
    Public Function getreporte_c_sucursal() As String
        getreporte_c_sucursal = v_reporte_c_sucursal
    End Function

    Public Function getreporte_m_sucursal() As String
        getreporte_m_sucursal = v_reporte_m_sucursal
    End Function
    Public Function getreporte_x_sucursal() As String
        getreporte_x_sucursal = v_reporte_x_sucursal
    End Function
    Public Function getimpresora_sucursal() As String
        getimpresora_sucursal = v_impresora_sucursal
    End Function

    ''' <summary>
    ''' Returns True when any row already has this branch number, as a check before guardarSucursal.
    ''' SELECT * matters only for whether the result is empty.
    ''' </summary>
    Public Function esSucursalRepetida(intNumero As Integer) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query + "FROM sucursales "
        query = query + "WHERE (nro_sucursal = " & intNumero & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esSucursalRepetida = False
        Else
            esSucursalRepetida = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Like esSucursalRepetida but ignores the row being edited. If branch id 5 has number 3 and is
    ''' saved again with number 3, the id_sucursal &lt;&gt; 5 condition removes it, the result is
    ''' empty and the method returns False; if another row also has number 3, it returns True.
    ''' </summary>
    Public Function esSucursalRepetidaActualizar(intNumero As Integer, idSuc As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query + "FROM sucursales "
        query = query + "WHERE (nro_sucursal = " & intNumero & ") "
        query = query + "AND (id_sucursal <> " & idSuc & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            esSucursalRepetidaActualizar = False
        Else
            esSucursalRepetidaActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes the row with id idSuc and returns the result of eliminacion; the fields of this
    ''' object are left unchanged.
    ''' </summary>
    Public Function eliminarSucursal(idSuc As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query + "FROM sucursales "
        query = query + "WHERE (id_sucursal = " & idSuc & ") "
        eliminarSucursal = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
End Class
