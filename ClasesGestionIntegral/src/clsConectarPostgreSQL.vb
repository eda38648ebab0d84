Imports Npgsql

Namespace Global.ClasesConexionGestionIntegral

    ''' <summary>
    ''' Connection to PostgreSQL used by every class of the library. The connection string is
    ''' read from config.ini, [BaseDeDatos], keys strConexion1, strConexion2, ... joined in
    ''' order. consultas keeps its rows in memory, so they can be read after closeConection.
    ''' While a transaction is open (Begin), every instance works on that one connection and
    ''' closeConection leaves it open until Commint or Rollback.
    ''' </summary>
    Public Class clsConectarPostgreSQL
        ''' <summary>
        ''' Shared by every instance: Begin sets both fields, and terminarTransaccion clears them.
        ''' While transaccion is set, openConection hands out this connection instead of opening a
        ''' new one.
        ''' </summary>
        Private Shared conexionTransaccion As NpgsqlConnection
        Private Shared transaccion As NpgsqlTransaction
        Private conexion As NpgsqlConnection
        ''' <summary>
        ''' tabla holds the rows of the last consultas, and fila is the cursor that getCampo reads
        ''' and Primero, Siguiente and Ultimo move.
        ''' </summary>
        Private tabla As New DataTable
        Private fila As Integer = 0

        Public Function getStringConection() As String
            Dim strConexion As String = ""
            Dim strParte As String
            Dim i As Integer = 1
            ' Parts are read from key 1 upward, and the first empty part ends the loop. For
            ' example, if strConexion1 and strConexion3 are set but strConexion2 is missing, only
            ' part 1 is used.
            Do
                strParte = ClasesGestionIntegral.INIAccess.INIRead(ClasesGestionIntegral.mdlClasesSistema.GetArchivoConfigINI(), "BaseDeDatos", "strConexion" & i, "")
                strConexion &= strParte
                i += 1
            Loop While strParte <> ""
            Return strConexion
        End Function

        Public Function openConection(Optional ByVal strConnectionString As String = "") As Boolean
            Try
                ' During a transaction the connection string argument is ignored.
                If transaccion IsNot Nothing Then
                    conexion = conexionTransaccion
                    Return True
                End If
                If strConnectionString = "" Then strConnectionString = getStringConection()
                conexion = New NpgsqlConnection(strConnectionString)
                conexion.Open()
                Return True
            Catch ex As Exception
                ' A failure is logged and reported as False rather than thrown. conexion becomes
                ' Nothing, so a later comando call tries to open again.
                conexion = Nothing
                ClasesGestionIntegral.TXTAccess.escribirLineaError(ex.Message & Space(1) & "clsConectarPostgreSQL" & Space(1) & "openConection")
                Return False
            End Try
        End Function

        Public Sub closeConection()
            ' Only Commint or Rollback may close the shared transaction connection.
            If conexion IsNot Nothing AndAlso conexion IsNot conexionTransaccion Then conexion.Close()
        End Sub

        ''' <summary>
        ''' The values in parametros are bound in order to @p0, @p1, ... of the query. A query on
        ''' an instance that is not open (never opened, or closed by an earlier call) opens it.
        ''' </summary>
        Private Function comando(ByVal query As String, ByVal parametros() As Object) As NpgsqlCommand
            ' A closed connection is reopened from the config.ini string, not from any string
            ' passed to an earlier openConection.
            If conexion Is Nothing OrElse conexion.State = ConnectionState.Closed Then openConection()
            ' The transaction is attached only when this instance holds the shared connection. An
            ' instance that opened its own connection before Begin keeps running outside the
            ' transaction.
            Dim cmd As New NpgsqlCommand(query, conexion, If(conexion Is conexionTransaccion, transaccion, Nothing))
            For i As Integer = 0 To parametros.Length - 1
                cmd.Parameters.AddWithValue("p" & i, parametros(i))
            Next
            Return cmd
        End Function

        Public Sub consultas(ByVal query As String, ByVal ParamArray parametros() As Object)
            ' A fresh table drops the columns and rows of the previous query, and resetting fila
            ' makes getCampo read the first row.
            tabla = New DataTable
            Using adaptador As New NpgsqlDataAdapter(comando(query, parametros))
                adaptador.Fill(tabla)
            End Using
            fila = 0
        End Sub

        Public Function consultas_DataSet(ByVal query As String, ByVal ParamArray parametros() As Object) As DataSet
            Dim dts As New DataSet
            Using adaptador As New NpgsqlDataAdapter(comando(query, parametros))
                ' DbDataAdapter names the result sets TablaMultiple, TablaMultiple1,
                ' TablaMultiple2 and so on.
                adaptador.Fill(dts, "TablaMultiple")
            End Using
            Return dts
        End Function

        Public Function insercion(ByVal query As String, ByVal ParamArray parametros() As Object) As Boolean
            ' Always returns True; errors arrive as exceptions. The affected row count is
            ' discarded, so an UPDATE that matches no row still returns True.
            comando(query, parametros).ExecuteNonQuery()
            Return True
        End Function

        Public Function actualizacion(ByVal query As String, ByVal ParamArray parametros() As Object) As Boolean
            Return insercion(query, parametros)
        End Function

        Public Function eliminacion(ByVal query As String, ByVal ParamArray parametros() As Object) As Boolean
            Return insercion(query, parametros)
        End Function

        Public Function estaVacio() As Boolean
            Return tabla.Rows.Count = 0
        End Function

        Public Function getCampo(ByVal nombreColumna As String) As String
            ' Past the last row, or on an empty result, this gives "" instead of throwing. An
            ' unknown column name still throws.
            If fila >= tabla.Rows.Count Then Return ""
            Return tabla.Rows(fila).Item(nombreColumna).ToString()
        End Function

        Public Sub Primero()
            fila = 0
        End Sub

        Public Function Siguiente() As Boolean
            ' The cursor stops one past the last row. With 2 rows, the first call moves fila to 1
            ' and returns True; the second moves it to 2 and returns False, and getCampo then
            ' yields "".
            If fila < tabla.Rows.Count Then fila += 1
            Return fila < tabla.Rows.Count
        End Function

        Public Sub Ultimo()
            ' On an empty table this gives 0.
            fila = Math.Max(tabla.Rows.Count - 1, 0)
        End Sub

        Public Function TotalFilas() As Integer
            Return tabla.Rows.Count
        End Function

        Public Sub Begin()
            If conexion Is Nothing OrElse conexion.State <> ConnectionState.Open Then openConection()
            conexionTransaccion = conexion
            ' From here, every instance's openConection returns this same connection.
            transaccion = conexion.BeginTransaction()
        End Sub

        Public Sub Commint()
            ' Requires a transaction started by Begin. Rollback, by contrast, does nothing when
            ' none is open.
            transaccion.Commit()
            terminarTransaccion()
        End Sub

        Public Sub Rollback()
            If transaccion IsNot Nothing Then
                transaccion.Rollback()
                terminarTransaccion()
            End If
        End Sub

        Private Sub terminarTransaccion()
            ' After this, openConection calls open their own connections again.
            transaccion = Nothing
            conexionTransaccion.Close()
            conexionTransaccion = Nothing
        End Sub
    End Class

End Namespace
