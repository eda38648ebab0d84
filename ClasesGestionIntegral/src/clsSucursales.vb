' Lists branches from the sucursales table as a DataSet, filtered by optional flag arguments. The
' navigation helpers below act on whatever object conPostgreSQL refers to when they are called,
' which is the connection getSucursales_DataSet last assigned and closed, unless other code has
' reassigned the name since.
Imports ClasesConexionGestionIntegral

Public Class clsSucursales
    Private query As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each filter is a string. An empty string skips the filter, and any other value goes through
    ''' CBool, which throws on text it cannot read as a Boolean.
    ''' </summary>
    Public Function getSucursales_DataSet(Optional ByVal esFiscal As String = "", Optional ByVal esCAI As String = "", Optional ByVal esFactLinea As String = "", _
                                          Optional ByVal esFactWebServices As String = "", Optional ByVal esBonoElectronico As String = "", Optional ByVal esNoElectronicos As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim dset As DataSet
        Try

        query = "SELECT s.id_sucursal AS ""ID"", "
        query = query & "s.nro_sucursal AS ""Número"", "
        query = query & "s.es_fiscal AS ""Impresora Fiscal"", "
        query = query & "s.es_factura_electronica AS ""Web Services"", "
        query = query & "s.es_cai AS ""CAI"", "
        query = query & "s.es_factura_linea AS ""Factura Línea"", "
        query = query & "s.es_bono_fiscal AS ""Bono Electrónico"", "
        query = query & "s.impresora_sucursal AS ""Impresora"", "

        query = query & "s.obs_sucursal AS ""Observaciones"" "
        query = query & "FROM sucursales AS s "
        ' The always-true condition lets every optional filter begin with AND.
        query = query & "WHERE 1=1 "
        If esFiscal <> "" Then
            ' CBool gives True or False, and concatenation writes it as that word, which
            ' PostgreSQL accepts as a boolean literal.
            query = query & "AND s.es_fiscal = " & CBool(esFiscal) & " "
        End If
        If esCAI <> "" Then
            query = query & "AND s.es_cai = " & CBool(esCAI) & " "
        End If
        If esFactLinea <> "" Then
            query = query & "AND s.es_factura_linea = " & CBool(esFactLinea) & " "
        End If
        If esFactWebServices <> "" Then
            query = query & "AND s.es_factura_electronica = " & CBool(esFactWebServices) & " "
        End If
        If esBonoElectronico <> "" Then
            query = query & "AND s.es_bono_fiscal = " & CBool(esBonoElectronico) & " "
        End If
        If esNoElectronicos <> "" Then
            ' Only a true value adds a condition, keeping branches with CAI or a fiscal printer.
            ' "False" filters nothing.
            If CBool(esNoElectronicos) Then
                query = query & "AND (s.es_cai = True OR s.es_fiscal = True) "
            End If
        End If

        query = query & "ORDER BY s.nro_sucursal "

        dset = conPostgreSQL.consultas_DataSet(query)

        Finally
            ' Closes the connection even if the query or a CBool conversion throws. The DataSet is
            ' returned after the close.
            conPostgreSQL.closeConection()
        End Try
        Return dset
    End Function
    ''' <summary>
    ''' Delegates to the shared conPostgreSQL, so it moves through whatever result that object
    ''' holds.
    ''' </summary>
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
        Return conPostgreSQL.TotalFilas
    End Function
End Class
