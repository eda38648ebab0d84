' Reads funds-movement tipos from PostgreSQL: the highest tipo id, the distinct tipo descriptions,
' and a list of tipos joined to their categoria with optional category and text filters, returned
' as DataSets. Each query method opens a new connection in the shared conPostgreSQL, runs the SQL
' built in query, and closes it. The remaining methods pass cursor and count calls through to that
' same object, so they act on whatever query last set it up.
Imports ClasesConexionGestionIntegral

Public Class clsMovimientos_Fondos_Tipos
    Private query         As String
    Private util            As New clsUtilidades


    ''' <summary>
    ''' Returns the highest id_movimiento_fondo_tipo, read from the idMFT column after the
    ''' connection is closed.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_movimiento_fondo_tipo) AS idMFT FROM movimientos_fondos_tipos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        MaximoValor = conPostgreSQL.getCampo("idMFT")
    End Function

    Public Function getDetalles_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' DISTINCT merges repeated descriptions, and the quoted alias keeps Detalle capitalised as
        ' the DataSet column name instead of being folded to lower case.
        query = "SELECT DISTINCT des_movimiento_fondo_tipo AS ""Detalle"" "
        query += "FROM movimientos_fondos_tipos "
        query += "ORDER BY des_movimiento_fondo_tipo "

        getDetalles_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    Public Function getMovimientosFondosTipos_DataSet(Optional ByVal Filtro As String = "", Optional ByVal IDCategoria As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query  = "SELECT "
        query += "mft.id_movimiento_fondo_tipo AS ""ID"", "
        query += "mft.des_movimiento_fondo_tipo AS ""Detalle"", "
        query += "mft.obs_movimiento_fondo_tipo AS ""Observaciones"", "
        query += "mft.es_ingreso AS ""Ingreso"", "
        query += "mft.es_egreso AS ""Egreso"", "
        query += "mfc.des_movimiento_fondo_categoria AS ""Categoría"" "
        query += "FROM movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc "
        query += "WHERE mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        ' A category id of 0, the default, skips this condition and lists tipos from every
        ' categoria.
        If IDCategoria <> 0 Then
            query += "AND mfc.id_movimiento_fondo_categoria = " & IDCategoria & " "
        End If
        If Filtro <> "" Then
            ' The filter has its quotes doubled and is wrapped in %, so ILIKE matches it anywhere,
            ' ignoring case; for example, "luz" becomes '%luz%' and matches "Pago LUZ" in the
            ' description or the observations.
            Filtro  = "%" & Replace(Filtro, "'", "''") & "%"
            query += "AND ((mft.des_movimiento_fondo_tipo ILIKE '" & Filtro & "') "
            query += "OR (mft.obs_movimiento_fondo_tipo ILIKE '" & Filtro & "')) "
        End If
        query += "ORDER BY mft.des_movimiento_fondo_tipo"
        getMovimientosFondosTipos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' These delegate to conPostgreSQL, which every query method here and in clsMovimiento_Fondo
    ''' reassigns, so call them right after the query whose rows they should walk.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
       estaVacio = conPostgreSQL.estaVacio
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
