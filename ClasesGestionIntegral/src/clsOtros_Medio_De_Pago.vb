Imports ClasesConexionGestionIntegral


''' <summary>
''' Besides its queries, this class exposes a cursor over the rows the last query left in
''' conPostgreSQL. Any later call here that assigns conPostgreSQL replaces those rows.
''' </summary>
Public Class clsOtros_Medio_De_Pago


#Region "Atributos"

    ' Datos de clase
    Private query As String

#End Region


#Region "Constructor"

    Public Sub New()
    End Sub
#End Region

#Region "Funciones Generales"

    ''' <summary>
    ''' Devuelve el maximo valor del identificador de otros medios de pago.
    ''' </summary>
    ''' <returns>Valor maximo de Identificador.</returns>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' MAX over an empty table still returns one row holding NULL, and that value is returned
        ' as read.
        query = "SELECT MAX(id_otro_medio_de_pago) AS idOtro_medio_de_pago FROM Otro_Medio_de_Pago"

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idOtro_medio_de_pago")
    End Function

    ''' <summary>
    ''' Obtiene los datos de Otro_medio_de_Pagos.
    ''' </summary>
    ''' <param name="Filtro">Filtro a aplicar (Opcional, por omisión "").</param>
    Public Sub getOtro_Medio_de_Pagos(Optional ByVal Filtro As String = "")
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_otro_medio_de_pago, "
        query += "des_otro_medio_de_pago, "
        query += "imp_otro_medio_de_pago "
        query += "FROM Otro_Medio_de_Pago "
        If Filtro <> "" Then
            ' Doubling single quotes keeps the filter inside the string literal, while % and _
            ' typed by the user still act as ILIKE wildcards. For example, it's becomes %it''s%.
            Filtro = "%" + Filtro.Replace("'", "''") + "%"
            query += "WHERE ((des_otro_medio_de_pago ILIKE '" & Filtro & "') "
            ' Casting the amount to text turns this into a substring match on its printed form, so
            ' filter 150 matches an amount printed as 150.00 and also one printed as 1500.
            query += "or (text(imp_otro_medio_de_pago) ILIKE '" & Filtro & "')) "
        End If
        query += "ORDER BY des_otro_medio_de_pago"
        conPostgreSQL.consultas(query)
        ' The rows stay in conPostgreSQL for siguiente, primero, CantidadRegistros and the get
        ' accessors.
        conPostgreSQL.closeConection()
    End Sub
    ''' <summary>
    ''' Elimina de la base de datos los registros que adquieren valores nulos al 
    ''' eliminar de recibos o pagos.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso de éxito, FALSE en caso de error.</returns>
    Public Function eliminarOtros_Medio_de_Pago_sin_enlazar() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Otro_Medio_de_Pago  "
        query += "WHERE id_otro_medio_de_pago  "
        ' A row is deleted only when none of the three link tables references it. A NULL in any of
        ' those columns makes its NOT IN never true, and then nothing is deleted.
        query += "NOT IN (SELECT fk_id_otro_medio_de_pago FROM Otro_Medio_de_Pago_en_Recibos) "
        query += "AND id_otro_medio_de_pago  "
        query += "NOT IN (SELECT fk_id_otro_medio_de_pago FROM Otro_Medio_de_Pago_en_Pagos) "
        query += "AND id_otro_medio_de_pago  "
        query += "NOT IN (SELECT fk_id_otro_medio_de_pago FROM Otro_Medio_de_Pago_en_Movimientos_Fondos) "
        eliminarOtros_Medio_de_Pago_sin_enlazar = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Devuelve una colección DataSet con los Detalles Distintos de Otros Medios de Pago ordenados ascendentemente.
    ''' </summary>
    ''' <returns>Retorna un DataSet</returns>
    Public Function getDetalles_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The doubled quotes put Otros inside double quotes in the SQL, so PostgreSQL keeps the
        ' capital O instead of folding the alias to lowercase.
        query = "SELECT DISTINCT des_otro_medio_de_pago AS ""Otros"" "
        query += "FROM Otro_Medio_de_Pago "
        query += "ORDER BY des_otro_medio_de_pago "
        getDetalles_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Retorna el id del Medio de Pago
    ''' </summary>
    ''' <returns>El identificador del Medio de Pago.</returns>
    Public Function getid_otro_medio_de_pago() As Long
        ' This reads the current row of the last query, so getOtro_Medio_de_Pagos must have run
        ' first. The field is converted to Long on return.
        getid_otro_medio_de_pago = conPostgreSQL.getCampo("id_otro_medio_de_pago")
    End Function

    ''' <summary>
    ''' Retorna la descripcion del medio de Pago.
    ''' </summary>
    ''' <returns>Retorna la descripcion del Medio de Pago.</returns>
    Public Function getdes_otro_medio_de_pago() As String
        getdes_otro_medio_de_pago = conPostgreSQL.getCampo("des_otro_medio_de_pago")
    End Function

    ''' <summary>
    ''' Método que permite desplazar el puntero al siguiente elemento del conjunto resultante
    ''' de una consulta.
    ''' </summary>
    ''' <returns>Retorna TRUE si es posible desplazar el puntero.</returns>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Método que permite conocer si el conjunto resultante de una consulta está vacío
    ''' o contiene elementos.
    ''' </summary>
    ''' <returns>Retorna TRUE en caso que el conjunto resultante esté vacío.</returns>
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Método que permite desplazar el puntero del conjunto resultante de una consulta al primer lugar.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Devuelve la cantidad de registros de la última consulta.
    ''' </summary>
    ''' <returns>Cantidad de registros.</returns>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
