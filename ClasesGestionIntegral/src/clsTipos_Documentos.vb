Imports ClasesConexionGestionIntegral

Public Class clsTipos_Documentos

    Dim query As String

    ''' <summary>
    ''' An empty enUso returns every type. Otherwise it is lowercased and compared as text, so
    ''' "True" matches 'true'. Quotes are doubled to keep it inside the literal.
    ''' </summary>
    Function getTipos_Documentos_Dataset(Optional ByVal enUso As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT td.id_tipo_documento AS ""ID"", "
        query += "td.des_tipo_documento AS ""Descripción"", "
        query += "td.cod_tipo_documento AS ""Código"", "
        query += "td.can_caracteres_tipo_documento AS ""CantCaracteres"" "
        query += "FROM Tipos_Documentos AS td "

        If enUso <> "" Then
            query += "WHERE td.en_uso = '" & Replace(enUso.ToLower, "'", "''") & "' "
        End If
        ' Rows are always ordered by id, whether or not the filter is applied.
        query += "ORDER BY td.id_tipo_documento "

        getTipos_Documentos_Dataset = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

#Region "Funciones Estándar Dataset"

    ''' <summary>
    ''' Ir al siguiente registro dentro del Dataset
    ''' </summary>
    ''' <returns>Boolean, usualmente sirve para validar un While en el Formulario recorrer los datos de la tabla</returns>
    ''' <remarks>Usar siempre luego que la función Buscar llenó el dataset con información</remarks>
    Function siguiente() As Boolean
        ' Reads the result left by getTipos_Documentos_Dataset, so it must be called after it.
        siguiente = conPostgreSQL.Siguiente()
    End Function

    Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region


End Class
