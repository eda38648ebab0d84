''' <summary>
''' Lists units of measure as DataSets, one shaped for a grid and one with code and description
''' merged into a single column for combo boxes. Each method assigns a new conPostgreSQL, runs one
''' SELECT and closes it, and the cursor helpers act on whichever query that object last ran.
''' </summary>
Public Class clsProductos_Unidades_de_Medidas

    Private query As String
    Private util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades()
    End Sub
    Public Function getProductosUnidadesDeMedidas_DataSet(Optional ByVal strBoolHabilitado As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pum.id_producto_unidad_de_medida AS ""ID"", "
        query += "pum.cod_producto_unidad_de_medida AS ""Código"", "
        query += "pum.des_producto_unidad_de_medida AS ""Descripción"", "
        query += "pum.habilitado AS ""Habilitado"" "
        query += "FROM productos_unidades_de_medidas pum "
        ' 1=1 lets the optional filter below always start with AND.
        query += "WHERE 1=1 "

        ' An empty argument returns enabled and disabled units alike; "True" or "False" keeps only
        ' one kind.
        If strBoolHabilitado <> "" Then
            query += "AND pum.habilitado = " + CStr(CBool(strBoolHabilitado)) + " "
        End If

        query += "ORDER BY pum.des_producto_unidad_de_medida "

        getProductosUnidadesDeMedidas_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function
    Public Function getProductosUnidadesDeMedidas_Combo_DataSet(Optional ByVal strBoolHabilitado As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pum.id_producto_unidad_de_medida AS ""ID"", "
        ' PostgreSQL || yields NULL if either part is NULL, so a unit missing its code or
        ' description shows an empty combo text.
        query += "pum.cod_producto_unidad_de_medida "
        query += "|| ' ' || "
        query += "pum.des_producto_unidad_de_medida AS ""Descripción"", "
        query += "pum.habilitado AS ""Habilitado"" "
        query += "FROM productos_unidades_de_medidas pum "
        query += "WHERE 1=1 "

        If strBoolHabilitado <> "" Then
            query += "AND pum.habilitado = " + CStr(CBool(strBoolHabilitado)) + " "
        End If

        ' The combo list is sorted by code, while the grid list is sorted by description.
        query += "ORDER BY pum.cod_producto_unidad_de_medida "

        getProductosUnidadesDeMedidas_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Acts on whatever query conPostgreSQL last ran, not necessarily one from this class.
    ''' </summary>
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
