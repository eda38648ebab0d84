' Reads bank accounts from PostgreSQL, joining Cuentas_Bancarias with Bancos and, for the full
' list, with Planes_de_Cuentas. The two DataSet methods return finished result sets for grids and
' combo boxes. MaximoValor and the small cursor methods at the end work on the result currently
' held by conPostgreSQL, so they reflect whichever query last ran on it.
Imports ClasesConexionGestionIntegral
Public Class clsCuentas_Bancarias

    Dim query As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the highest id_cuenta_bancaria, read through getCampo after the connection is
    ''' closed.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cuenta_bancaria) AS idCuentaBancaria FROM Cuentas_Bancarias"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCuentaBancaria")
    End Function

    ''' <summary>
    ''' Lists every account with its bank and a "description - code" ledger account label. A
    ''' non-empty Filtro is wrapped in % and matched with case-insensitive ILIKE against number,
    ''' bank, type and the date as text, e.g. "corr" becomes '%corr%'. A % or _ in Filtro still acts
    ''' as a wildcard.
    ''' </summary>
    Public Function getCuentas_Bancarias_DataSet(Optional ByVal Filtro As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cb.id_cuenta_bancaria AS ""ID"", "
        query = query & "cb.nro_cuenta_bancaria AS ""Número"", "
        query = query & "b.des_banco AS ""Banco"", "
        query = query & "cb.tipo_cuenta_bancaria AS ""Tipo"", "
        query = query & "cb.fec_cuenta_bancaria AS ""Fecha"", "
        query = query & "pc.des_plan_de_cuenta "
        query = query & "|| ' - ' ||"
        query = query & "pc.cod_plan_de_cuenta AS ""Cuenta"", "
        query = query & "cb.es_activa AS ""Activa"" "
        query = query & "FROM Cuentas_Bancarias AS cb, "
        query = query & "Planes_de_Cuentas AS pc, "
        query = query & "Bancos AS b "
        query = query & "WHERE cb.fk_id_banco = b.id_banco "
        query = query & "AND cb.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query = query & "AND ((cb.nro_cuenta_bancaria ILIKE '" & Filtro & "') "
            query = query & "or (b.des_banco ILIKE '" & Filtro & "') "
            query = query & "or (cb.tipo_cuenta_bancaria ILIKE '" & Filtro & "') "
            query = query & "or (cb.fec_cuenta_bancaria::text ILIKE '" & Filtro & "')) "
        End If
        query = query & "ORDER BY cb.id_cuenta_bancaria"
        getCuentas_Bancarias_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns only active accounts, as ID plus a "bank - type - number" label; in PostgreSQL ||
    ''' yields NULL if any of those three columns is NULL, so that row's label is NULL.
    ''' </summary>
    Public Function getCuentas_Bancarias_para_combo_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cb.id_cuenta_bancaria AS ""ID"", "
        query = query & "b.des_banco || ' - ' || "
        query = query & "cb.tipo_cuenta_bancaria || ' - ' || "
        query = query & "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query = query & "FROM Cuentas_Bancarias AS cb, "
        query = query & "Bancos AS b "
        query = query & "WHERE cb.fk_id_banco = b.id_banco "
        query = query & "AND cb.es_activa = True "
        query = query & "ORDER BY cb.id_cuenta_bancaria"
        getCuentas_Bancarias_para_combo_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This method and the ones below act on the current row of conPostgreSQL's last result, so a
    ''' query must have run first; this one needs a column named id_cuenta_bancaria in that result.
    ''' </summary>
    Public Function getid_cuenta_bancaria() As Long
        getid_cuenta_bancaria = conPostgreSQL.getCampo("id_cuenta_bancaria")
    End Function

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
