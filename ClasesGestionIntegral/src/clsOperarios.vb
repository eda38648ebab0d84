''' <summary>
''' Reads operator records from the operarios table through the conPostgreSQL object. Each query
''' method assigns a new connection object to it, opens it, runs its SQL, and closes it. The cursor
''' methods at the end (siguiente, estaVacio, primero, CantidadRegistros) call whatever object
''' conPostgreSQL last held, so they act on the results of the most recent query method.
''' </summary>
Public Class clsOperarios
    ''' <summary>
    ''' Shared SQL buffer that each method overwrites from the start before running it.
    ''' </summary>
    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX returns exactly one row, which is NULL when the table has no operators.
        query = "SELECT MAX(id_operario) AS idOperario FROM operarios"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        ' The field is read from the object after closeConection has already run.
        Return conPostgreSQL.getCampo("idOperario")
    End Function

    Public Function getOperarios_DataSet(ByVal boolHabilitado As String, _
                                         Optional ByVal strBoolAgregarListaUsuariosEnFacturador As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT o.id_operario AS ""ID"", "
        query &= "o.des_operario AS ""Descripción"", "
        query &= "o.nombre_usuario AS ""Usuario"", "
        query &= "o.habilitado AS ""Habilitado"" "
        query &= "FROM operarios AS o "
        ' 1=1 lets each optional filter below be appended with AND, whether or not another filter
        ' precedes it.
        query &= "WHERE 1=1 "
        ' An empty string skips the filter. Otherwise CBool converts the text, so "true" appends
        ' "AND o.habilitado = True ". Text CBool cannot convert throws before any query runs.
        If boolHabilitado <> "" Then
            query &= "AND o.habilitado = " & CBool(boolHabilitado) & " "
        End If
        ' Works the same way as the habilitado filter, and the two combine with AND when both are
        ' given.
        If strBoolAgregarListaUsuariosEnFacturador <> "" Then
            query &= "AND o.agregar_lista_usuarios_en_facturador = " & CBool(strBoolAgregarListaUsuariosEnFacturador) & " "
        End If
        query &= "ORDER BY o.des_operario"

        getOperarios_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getOperariosConRelacionComisiones_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT o.id_operario AS ""ID"", "
        query &= "o.des_operario AS ""Descripción"", "
        query &= "o.nombre_usuario AS ""Usuario"" "
        query &= "FROM operarios AS o "
        query &= "WHERE o.id_operario IN "
        ' With IN, an operator appears once no matter how many comprobantes_ventas rows name it as
        ' fk_id_vendedor.
        query &= "(SELECT cv.fk_id_vendedor FROM comprobantes_ventas AS cv) "
        query &= "ORDER BY o.des_operario"

        getOperariosConRelacionComisiones_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getOperariosConRelacionClientes_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT o.id_operario AS ""ID"", "
        query &= "o.des_operario AS ""Descripción"", "
        query &= "o.nombre_usuario AS ""Usuario"" "
        query &= "FROM operarios AS o "
        query &= "WHERE o.id_operario IN "
        ' Keeps only operators that at least one cliente references.
        query &= "(SELECT c.fk_id_operario FROM clientes AS c) "
        query &= "ORDER BY o.des_operario"

        getOperariosConRelacionClientes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getOperariosConRelacionPresupuestos_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT o.id_operario AS ""ID"", "
        query &= "o.des_operario AS ""Descripción"", "
        query &= "o.nombre_usuario AS ""Usuario"" "
        query &= "FROM operarios AS o "
        query &= "WHERE o.id_operario IN "
        ' Keeps only operators that at least one presupuesto references.
        query &= "(SELECT p.fk_id_operario FROM presupuestos AS p) "
        query &= "ORDER BY o.des_operario"

        getOperariosConRelacionPresupuestos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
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

    ''' <summary>
    ''' Counts the rows of the last query run through conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
