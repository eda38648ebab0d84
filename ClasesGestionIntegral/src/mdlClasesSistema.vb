''' <summary>
''' Shares one PostgreSQL connection variable and a rounding step across the project, and reads
''' settings from config.ini in the process's current working directory.
''' </summary>
Module mdlClasesSistema

    Public conPostgreSQL As ClasesConexionGestionIntegral.clsConectarPostgreSQL
    'redondeo
    Public Global_dblRedondeo As Double = 0.01

    Public Function GetArchivoConfigINI() As String
        Return System.IO.Directory.GetCurrentDirectory() & "\" & "config.ini"
    End Function

    Public Function GetNombreBaseConexionDatos() As String
        GetNombreBaseConexionDatos = INIAccess.INIRead(GetArchivoConfigINI(), "BaseDeDatos", "strConexion2", "Unknown")
        ' Drops the first nine characters and the last character of strConexion2, so the stored
        ' value needs at least ten characters. The "Unknown" fallback is shorter than that and
        ' makes Substring throw.
        GetNombreBaseConexionDatos = GetNombreBaseConexionDatos.Substring(9)
        GetNombreBaseConexionDatos = GetNombreBaseConexionDatos.Substring(0, GetNombreBaseConexionDatos.Length - 1)
    End Function

    Public Function GetCarpetaErroresConexion() As String
        GetCarpetaErroresConexion = INIAccess.INIRead(GetArchivoConfigINI(), "Errores", "CarpetaErroresConexion", "")
    End Function

    Public Function GetArchivoErroresConexion() As String
        GetArchivoErroresConexion = INIAccess.INIRead(GetArchivoConfigINI(), "Errores", "ArchivoErroresConexion", "")

    End Function


End Module
