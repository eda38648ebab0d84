' Reads the cajas table as a list. MaximoValor returns the highest id, and the two DataSet methods
' return rows under display column names. Those rows can be filtered to public or enabled cajas,
' or can exclude one caja. Each query replaces the shared conPostgreSQL object. Because of that,
' siguiente, estaVacio, primero and CantidadRegistros act on whatever query last ran through it,
' from this class or any other that assigns it.
Imports ClasesConexionGestionIntegral

Public Class clsCajas
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_caja) AS idMT FROM cajas"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idMT")
    End Function

    Public Function getCajas_DataSet(Optional ByVal traerSoloPublica As String = "", Optional ByVal traerSoloHabilitadas As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_caja AS ""ID"", "
        query = query & "c.des_caja AS ""Descripción"", "
        query = query & "c.es_publica AS ""Pública"", "
        query = query & "c.habilitada AS ""Habilitada"" "
        query = query & "FROM cajas AS c "
        ' WHERE 1=1 lets each optional filter start with AND, whatever combination of filters is
        ' chosen.
        query = query & "WHERE 1=1 "

        ' Any non-empty argument turns a filter on; the text itself is never used.
        If traerSoloPublica <> "" Then
            query = query & "AND c.es_publica = True "
        End If
        If traerSoloHabilitadas <> "" Then
            query = query & "AND c.habilitada = True "
        End If

        ' Sorting the boolean in descending order puts public cajas (true) before the rest.
        query = query & "ORDER BY c.es_publica DESC"

        getCajas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getCajas_SinIncluirA_DataSet(ByVal idCaja As Int64, Optional ByVal traerSoloHabilitadas As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT c.id_caja AS ""ID"", "
        query = query & "c.des_caja AS ""Descripción"", "
        query = query & "c.es_publica AS ""Pública"", "
        query = query & "c.habilitada AS ""Habilitada"" "
        query = query & "FROM cajas AS c "
        ' The excluded caja is given by id. Only the enabled filter is offered here, not the
        ' public one.
        query = query & "WHERE c.id_caja <> " & idCaja & " "
        If traerSoloHabilitadas <> "" Then
            query = query & "AND c.habilitada = True "
        End If
        query = query & "ORDER BY c.es_publica DESC"

        getCajas_SinIncluirA_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Int64
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
