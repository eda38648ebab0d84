' Wraps the conceptos_incluidos table for list screens and combo boxes by building read-only
' SELECT queries on the shared conPostgreSQL object, which is not a field of this class. Each
' query method replaces that object with a new connection, opens it, fills a DataSet and closes
' it. The cursor helpers at the end only delegate to whichever object was assigned last, so a
' query must run first.
Imports ClasesConexionGestionIntegral
Public Class clsConceptos_Incluidos
    Dim query As String
    Dim util As clsUtilidades

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns all concepts ordered by description. An empty strBoolHabilitado adds no filter. Any
    ''' other value goes through CBool, so "1" yields "AND ci.habilitado = True", and a string CBool
    ''' cannot read throws before any SQL is sent.
    ''' </summary>
    Public Function getConceptosIncluidos_DataSet(Optional ByVal strBoolHabilitado As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ci.id_concepto_incluido AS ""ID"", "
        query &= "ci.cod_concepto_incluido AS ""Código"", "
        query &= "ci.des_concepto_incluido AS ""Descripción"", "
        query &= "ci.dias_vencimiento_servicio AS ""Dias Vencimiento"", "
        query &= "ci.habilitado AS ""Habilitado"" "
        query &= "FROM conceptos_incluidos ci "
        ' "WHERE 1=1" lets the optional filter always start with AND.
        query &= "WHERE 1=1 "
        If strBoolHabilitado <> "" Then
            query &= "AND ci.habilitado = " & CBool(strBoolHabilitado) & " "
        End If
        query &= "ORDER BY ci.des_concepto_incluido "

        getConceptosIncluidos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Combo variant: code and description are joined with a space into one "Descripción" column,
    ''' ordered by code. Under PostgreSQL's || rules, a NULL in either column makes the joined value
    ''' NULL.
    ''' </summary>
    Public Function getConceptosIncluidos_Combo_DataSet(Optional ByVal strBoolHabilitado As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ci.id_concepto_incluido AS ""ID"", "
        query &= "ci.cod_concepto_incluido "
        query &= "|| ' ' || "
        query &= "ci.des_concepto_incluido AS ""Descripción"", "
        query &= "ci.dias_vencimiento_servicio AS ""Dias Vencimiento"", "
        query &= "ci.habilitado AS ""Habilitado"" "
        query &= "FROM conceptos_incluidos ci "
        query &= "WHERE 1=1 "
        If strBoolHabilitado <> "" Then
            query &= "AND ci.habilitado = " & CBool(strBoolHabilitado) & " "
        End If
        query &= "ORDER BY ci.cod_concepto_incluido "

        getConceptosIncluidos_Combo_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Acts on the last conPostgreSQL assigned, which may come from a query made by another class.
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

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
