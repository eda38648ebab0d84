''' <summary>
''' Runs table-wide operations on Efectivo_Deposito_Bancario: reading the highest id and deleting
''' deposits that no link row refers to. The navigation methods run no query of their own. They only
''' forward to whatever result conPostgreSQL holds from the last query run through it, so they
''' depend on which method ran before them.
''' </summary>
Public Class clsEfectivos_Deposito_Bancario

    Dim query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT MAX(id_efectivo_deposito_bancario) AS ""idEfectivoDepositoBancario"" FROM Efectivo_Deposito_Bancario"
        'establezo la consulta
        Call conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idEfectivoDepositoBancario")
    End Function

    Function eliminarEfectivos_Deposito_Bancario_sin_enlazar() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "DELETE "
        query = query & "FROM Efectivo_Deposito_Bancario  "
        query = query & "WHERE id_efectivo_deposito_bancario "
        ' If any link row has a NULL fk_id_efectivo_deposito_bancario, NOT IN evaluates to unknown
        ' for every row and nothing is deleted.
        query = query & "NOT IN (SELECT fk_id_efectivo_deposito_bancario FROM efectivo_deposito_bancario_en_pagos) "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
