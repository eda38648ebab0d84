''' <summary>
''' Reads and prunes the Cheques_De_Terceros table through conPostgreSQL, which is not a member of
''' this class and gets a new instance at the start of every query method. The lookup methods return
''' sorted distinct column values as DataSets, or a joined listing that can be filtered. MaximoValor
''' and the deletion run plain commands. The cursor helpers at the end (siguiente, primero,
''' estaVacio, CantidadRegistros and the two getters) read whatever result the latest query left in
''' conPostgreSQL. So they must come after such a query, and they share that object with anything
''' else that assigns it.
''' </summary>
Public Class clsCheques_De_Terceros
    Dim query As String

    ''' <summary>
    ''' Returns the highest id as text. It is read after closeConection, from the result that
    ''' consultas loaded. On an empty table, MAX yields one NULL row, so the value is then whatever
    ''' getCampo gives for a null.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_cheque_de_tercero) AS idCheque_De_Tercero FROM Cheques_De_Terceros"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCheque_De_Tercero")
    End Function

    Public Function getDomicilios_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' DISTINCT plus ORDER BY gives each address once, in sorted order, as a pick list. The
        ' CUIT, postcode, locality and business-name methods below repeat the same pattern.
        query = "SELECT DISTINCT dir_cheque_de_tercero AS ""Domicilio"" "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "ORDER BY dir_cheque_de_tercero "

        getDomicilios_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getCUIT_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT cuit_cheque_de_tercero AS ""CUIT"" "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "ORDER BY cuit_cheque_de_tercero "

        getCUIT_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getCP_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT cp_cheque_de_tercero AS ""CP"" "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "ORDER BY cp_cheque_de_tercero "

        getCP_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getLocalidades_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT loc_cheque_de_tercero AS ""Localidad"" "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "ORDER BY loc_cheque_de_tercero "

        getLocalidades_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getRazonSocial_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT des_cheque_de_tercero AS ""Razon Social"" "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "ORDER BY des_cheque_de_tercero "

        getRazonSocial_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Lists third-party cheques with their cheque number, due date and bank name. The comma joins
    ''' in FROM are inner joins, so a row with no matching cheque or bank is left out.
    ''' </summary>
    Public Function getCheques_De_Terceros_DataSet(Optional ByVal Filtro As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ct.id_cheque_de_tercero AS ""ID"", "
        query = query & "ct.des_cheque_de_tercero AS ""Razon Social"", "
        query = query & "ct.dir_cheque_de_tercero AS ""Domicilio"", "
        query = query & "ct.loc_cheque_de_tercero AS ""Localidad"", "
        query = query & "ct.cp_cheque_de_tercero AS ""C.P."", "
        query = query & "ct.cuit_cheque_de_tercero AS ""CUIT"", "
        query = query & "c.nro_cheque AS ""Cheque"", "
        query = query & "c.fec_ven_cheque AS ""Vencimiento"", "
        query = query & "b.des_banco AS ""Banco"" "
        query = query & "FROM Cheques_De_Terceros ct, "
        query = query & "Cheques AS c, "
        query = query & "Bancos as b "
        query = query & "WHERE ct.fk_id_cheque = c.id_cheque "
        query = query & "AND c.fk_id_banco = b.id_banco "
        ' An empty Filtro skips the whole OR block and returns every joined row.
        If Filtro <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, then the text is
            ' wrapped in % for a substring match: O'Hara becomes %O''Hara%. Any % or _ the user
            ' types still acts as a wildcard.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            ' ILIKE ignores case. The id and the due date are cast to text so the same pattern can
            ' match them; for example, filter 12 matches IDs 12, 112 and 120.
            query = query & "AND ((ct.id_cheque_de_tercero::text ILIKE '" & Filtro & "') "
            query = query & "or (ct.des_cheque_de_tercero ILIKE '" & Filtro & "') "
            query = query & "or (ct.dir_cheque_de_tercero ILIKE '" & Filtro & "') "
            query = query & "or (ct.loc_cheque_de_tercero ILIKE '" & Filtro & "') "
            query = query & "or (ct.cp_cheque_de_tercero ILIKE '" & Filtro & "') "
            query = query & "or (ct.cuit_cheque_de_tercero ILIKE '" & Filtro & "') "
            query = query & "or (c.nro_cheque ILIKE '" & Filtro & "') "
            query = query & "or (c.fec_ven_cheque::text ILIKE '" & Filtro & "') "
            query = query & "or (b.des_banco ILIKE '" & Filtro & "')) "
        End If
        query = query & "ORDER BY ct.des_cheque_de_tercero "

        getCheques_De_Terceros_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes third-party cheque rows whose fk_id_cheque is not listed in any of the five link
    ''' tables: receipts, fund movements, payments, bank deposits and cash movements. It returns the
    ''' Boolean from eliminacion.
    ''' </summary>
    Public Function eliminarCheques_De_Terceros_sin_enlazar() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Cheques_De_Terceros "
        query = query & "WHERE fk_id_cheque "
        query = query & "NOT IN (SELECT fk_id_cheque FROM Cheques_en_Recibos) "
        query = query & "AND fk_id_cheque NOT IN (SELECT fk_id_cheque FROM Cheques_en_Movimientos_Fondos) "
        query = query & "AND fk_id_cheque NOT IN (SELECT fk_id_cheque FROM Cheques_en_Pagos) "
        query = query & "AND fk_id_cheque NOT IN (SELECT fk_id_cheque FROM Cheques_a_Cuentas_Bancarias) "
        query = query & "AND fk_id_cheque NOT IN (SELECT fk_id_cheque FROM cheques_en_movimientos_caja) "

        eliminarCheques_De_Terceros_sin_enlazar = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads this column from the current row of the last result loaded into conPostgreSQL. A query
    ''' exposing a column with exactly this name must have run first.
    ''' </summary>
    Public Function getdes_cheque_de_tercero() As String
        getdes_cheque_de_tercero = conPostgreSQL.getCampo("des_cheque_de_tercero")
    End Function

    Public Function getid_cheque_de_tercero() As Long
        getid_cheque_de_tercero = conPostgreSQL.getCampo("id_cheque_de_tercero")
    End Function

    ''' <summary>
    ''' Moves the shared cursor forward and passes through the Boolean from conPostgreSQL.Siguiente
    ''' unchanged.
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

    ''' <summary>
    ''' Row count of the last loaded result, taken from TotalFilas.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
End Class
