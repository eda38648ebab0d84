''' <summary>
''' Lists movement-of-funds categories for display: the highest id, the distinct descriptions, and
''' an id/description DataSet with an optional text filter. Column aliases are written with doubled
''' quotes in the VB literal, so the SQL receives "ID" and "Detalle" as quoted names whose case is
''' kept. The cursor helpers act on the conPostgreSQL variable that every class here reassigns, so
''' they see the last query run through it.
''' </summary>
Public Class clsMovimientos_Fondos_Categorias

    Dim query As String
    Dim util As New clsUtilidades

    'MaximoValor
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_movimiento_fondo_categoria) AS idMFC FROM movimientos_fondos_categorias"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The value is read after closeConection from the result consultas left behind; an empty
        ' table gives the NULL that SQL MAX returns.
        MaximoValor = conPostgreSQL.getCampo("idMFC")
    End Function

    ' ################################################################
    'getDetalles_DataSet 
    ' ################################################################    
    Public Function getDetalles_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' DISTINCT collapses repeated descriptions, so two categories with the same name show
        ' once, sorted alphabetically.
        query = "SELECT DISTINCT des_movimiento_fondo_categoria AS ""Detalle"" "
        query = query + "FROM movimientos_fondos_categorias "
        query = query + "ORDER BY des_movimiento_fondo_categoria "

        getDetalles_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function
    ' ################################################################


    ' ################################################################
    'getMovimientosFondosCategorias_DataSet 
    ' ################################################################    
    Public Function getMovimientosFondosCategorias_DataSet(Optional ByVal Filtro As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query + "mfc.id_movimiento_fondo_categoria AS ""ID"", "
        query = query + "mfc.des_movimiento_fondo_categoria AS ""Detalle"" "
        query = query + "FROM movimientos_fondos_categorias AS mfc "
        ' An empty Filtro skips the WHERE and lists every category. Otherwise ILIKE matches
        ' case-insensitively anywhere in the text, so "caja" becomes '%caja%' and matches "Gastos
        ' de Caja". A % or _ typed by the user also acts as a wildcard.
        If Filtro <> "" Then
            Filtro = "%" + Replace(Filtro, "'", "''") + "%"
            query = query + "WHERE (mfc.des_movimiento_fondo_categoria ILIKE '" + Filtro + "') "
        End If

        query = query + "ORDER BY mfc.des_movimiento_fondo_categoria"
        getMovimientosFondosCategorias_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function
    ' ################################################################

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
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
