' Reads special regimes as DataSets for display. One listing joins each regime with its tax,
' regime type and account, and two shorter lists pair the id with either the code or the
' description. Each reader assigns a new clsConectarPostgreSQL to the shared conPostgreSQL
' variable and closes it before returning. The navigation helpers then act on that same shared
' object, so their result depends on which reader ran last.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsRegimenes_Especiales

    Private query As String

    Public Function getRegimenes_Especiales_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "re.id_regimen_especial AS ""ID"", "
        query += "re.cod_regimen_especial AS ""Código"", "
        query += "re.des_regimen_especial AS ""Detalle"", "
        query += "ic.des_impuesto_compra AS ""Impuesto"", "
        query += "trc.des_tipo_regimen_compra AS ""Tipo"", "
        query += "pc.des_plan_de_cuenta "
        query += "|| ' - ' || "
        ' Cuenta joins the description and the code, so Caja and 1.1.01 give Caja - 1.1.01; in
        ' PostgreSQL a NULL on either side makes the whole value NULL.
        query += "pc.cod_plan_de_cuenta AS ""Cuenta"" "

        ' The joins are written as WHERE equalities, which makes them inner joins: a regime
        ' without a matching tax, account or regime type is left out of the listing.
        query += "FROM regimenes_especiales AS re, "
        query += "planes_de_cuentas AS pc, "
        query += "impuestos_compras AS ic, "
        query += "tipos_regimenes_compras AS trc "
        query += "WHERE re.fk_id_impuesto_compra = ic.id_impuesto_compra "
        query += "AND re.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND re.fk_id_tipo_regimen_compra = trc.id_tipo_regimen_compra "

        query += "ORDER BY cod_regimen_especial "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function getRegimenes_Especiales_Codigos_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "re.id_regimen_especial AS ""ID"", "
        query += "re.cod_regimen_especial AS ""Código"" "

        query += "FROM regimenes_especiales AS re "
        ' The codes list is sorted by code, while the details list below is sorted by description.
        query += "ORDER BY re.cod_regimen_especial "

        conPostgreSQL.consultas(query)

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function getRegimenes_Especiales_Detalles_DataSet() As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "re.id_regimen_especial AS ""ID"", "
        query += "re.des_regimen_especial AS ""Detalle"" "

        query += "FROM regimenes_especiales AS re "
        query += "ORDER BY re.des_regimen_especial "

        conPostgreSQL.consultas(query)

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Because conPostgreSQL is shared, this reports on the object most recently assigned by any
    ''' code that sets that variable.
    ''' </summary>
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

    ''' <summary>
    ''' This returns TotalFilas of the current shared object as a Long.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
