<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: raw SQL against the test database (config.ini, gestion_test) to set up rows
''' and read back what the library wrote. The library shares one connection variable, so tests
''' never run in parallel.
''' </summary>
Public Module BaseDatos

    Public Function Ejecutar(ByVal sql As String, ByVal ParamArray parametros() As Object) As Boolean
        Dim con As New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        con.openConection()
        Ejecutar = con.insercion(sql, parametros)
        con.closeConection()
    End Function

    ''' <summary>The column named valor of the first row, "" when there is none.</summary>
    Public Function Valor(ByVal sql As String, ByVal ParamArray parametros() As Object) As String
        Dim con As New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        con.openConection()
        con.consultas(sql, parametros)
        con.closeConection()
        Return con.getCampo("valor")
    End Function

End Module
