' Reads transit remito headers: the highest remito id, the distinct branch numbers in use, and a
' filtered listing joined to depots, operators and transport companies. MaximoValor and
' getPuntosDeTransito leave their result in conPostgreSQL. The accessors at the end read that
' result row by row with primero and siguiente, while getRemitos_Transito_DataSet returns its rows
' as a DataSet. Every query method replaces conPostgreSQL with a new connection object, so a call
' here discards any result another class was still reading.
Imports System.Data
Imports ClasesConexionGestionIntegral

Public Class clsRemitos_Transito
    Private query As String
    Private util As New clsUtilidades

    '############################################################
    '########## Retorna el maximo valor del sistema #############
    '############################################################
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The quoted alias keeps its capital letters, so it matches the name passed to getCampo
        ' below.
        query = "SELECT MAX(id_remito_transito) AS ""idRemitoTransito"" FROM Remitos_Transito"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idRemitoTransito")
    End Function

    ''' <summary>
    ''' Grouping by the branch number alone yields one row per distinct branch. Nothing is returned;
    ''' callers step through the rows with primero, siguiente and getnro_suc_remito_transito.
    ''' </summary>
    Public Sub getPuntosDeTransito()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "rt.nro_suc_remito_transito "
        query &= "FROM Remitos_Transito AS rt "
        query &= "GROUP BY "
        query &= "rt.nro_suc_remito_transito"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub

    Public Function getRemitos_Transito_DataSet(Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNroRemitoTransito As String = "", Optional ByVal FiltroDestinatario As String = "", Optional ByVal idDeposito As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Try/Finally closes the connection whether the query succeeds or throws. The Return
        ' inside Try still runs the Finally block before control leaves.
        Try
        query = "SELECT "
        query &= "rt.id_remito_transito AS ""ID"", "
        query &= "rt.fec_remito_transito AS ""Fecha"", "
        query &= "(((repeat('0', 4 - length(text(rt.nro_suc_remito_transito))) || rt.nro_suc_remito_transito) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(rt.nro_remito_transito)))) || rt.nro_remito_transito AS ""Remito"", "
        query &= "rt.des_destinatario_remito_transito AS ""Destinatario"", "
        query &= "rt.dir_destinatario_remito_transito AS ""Domicilio"", "
        query &= "rt.sit_iva_destinatario_remito_transito AS ""Sit. IVA"", "
        query &= "rt.doc_destinatario_remito_transito AS ""CUIT"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        query &= "rt.valor_declarado AS ""Valor Declarado"", "
        query &= "rt.cantidad_bultos AS ""Cant. Bultos"", "
        query &= "rt.tipo_bulto_remito_transito AS ""Tipo Bultos"", "
        ' Two scalar subqueries fetch the transport name and phone and join them with ' - '. If no
        ' transport matches fk_id_transporte, a subquery yields NULL, and PostgreSQL's || then
        ' makes the whole Transporte value NULL.
        query &= "(SELECT t.des_transporte "
        query &= "FROM Transportes AS t "
        query &= "WHERE t.id_transporte = rt.fk_id_transporte) "
        query &= "|| ' - ' || "
        query &= "(SELECT t.tel_transporte "
        query &= "FROM Transportes AS t "
        query &= "WHERE t.id_transporte = rt.fk_id_transporte) "
        query &= "AS ""Transporte"", "
        query &= "rt.orden_compra_remito_transito AS ""Orden Compra"", "
        query &= "rt.obs_remito_transito AS ""Observaciones"", "
        query &= "o.des_operario AS ""Usuario"" "
        query &= "FROM Remitos_Transito AS rt, "
        query &= "Productos_Depositos AS pd, "
        query &= "Operarios AS o "
        ' These equalities act as inner joins. A remito without a matching operator or depot row
        ' does not appear.
        query &= "WHERE rt.fk_id_operario = o.id_operario "
        query &= "AND rt.fk_id_producto_deposito = pd.id_producto_deposito "
        If idDeposito <> 0 Then
            query &= "AND rt.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If FiltroDestinatario <> "" Then
            ' One quoted, %-wrapped pattern is tested against name, address and document. A match
            ' in any of the three keeps the remito.
            FiltroDestinatario = "%" & FiltroDestinatario.Replace("'", "''") & "%"
            query &= "AND ((rt.des_destinatario_remito_transito ILIKE '" & FiltroDestinatario & "') "
            query &= "OR (rt.dir_destinatario_remito_transito ILIKE '" & FiltroDestinatario & "') "
            query &= "OR (rt.doc_destinatario_remito_transito ILIKE '" & FiltroDestinatario & "')) "
        End If
        If FiltroNroRemitoTransito <> "" Then
            If util.esNumero(FiltroNroRemitoTransito) Then
                query &= "AND (rt.nro_remito_transito = " & FiltroNroRemitoTransito & ") "
            End If
        End If
        ' As in the item listing, dates apply only when both are given, and they cover the whole
        ' first and last day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (rt.fec_remito_transito BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY rt.fec_remito_transito"
        Dim devolver As DataSet = conPostgreSQL.consultas_DataSet(query)
        Return devolver
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' These read the current row of the last consultas result held in conPostgreSQL, converting
    ''' the field to the declared return type.
    ''' </summary>
    Public Function getid_remito_transito() As Long
        Return conPostgreSQL.getCampo("id_remito_transito")
    End Function

    Public Function getnro_suc_remito_transito() As Integer
        Return conPostgreSQL.getCampo("nro_suc_remito_transito")
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas()
    End Function

End Class
