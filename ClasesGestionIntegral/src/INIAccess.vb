' Wraps the Win32 private-profile functions to read, write and delete INI values, and adds one
' getter per configuration setting. Each getter rereads the file named by GetArchivoConfigINI
' through the four-argument INIRead, so nothing is cached and a missing key gives an empty string.
' Writes and deletes go straight to the file and report no errors.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.IO

Public Module INIAccess

    ''' <summary>
    ''' These are the ANSI entry points; in a Declare, a ByVal String lets the API write into the
    ''' caller's buffer, which INIRead relies on.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    'Debe devolver un string vacio en caso de error
    Public Function INIRead(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal DefaultValue As String) As String
        Dim strTemp As String
        Dim longitud As Integer
        ' The API fills at most 1024 characters including its closing null, so a longer value
        ' comes back cut to 1023 characters.
        strTemp = Space(1024)
        ' The result is the count of characters copied, without the final null; a missing key
        ' copies DefaultValue instead, so a non-empty default comes back as-is.
        longitud = GetPrivateProfileString(SectionName, KeyName, DefaultValue, strTemp, strTemp.Length, INIPath)
        If longitud > 0 Then
            Return strTemp.Substring(0, longitud)
        Else
            Return ""
        End If
    End Function

    Public Function INIRead(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String) As String
        Return INIRead(INIPath, SectionName, KeyName, "")
    End Function

    ''' <summary>
    ''' With KeyName Nothing the API returns every key of the section, separated by null characters.
    ''' </summary>
    Public Function INIRead(ByVal INIPath As String, ByVal SectionName As String) As String
        Return INIRead(INIPath, SectionName, Nothing, "")
    End Function

    ''' <summary>
    ''' With SectionName also Nothing the API returns every section name, null-separated.
    ''' </summary>
    Public Function INIRead(ByVal INIPath As String) As String
        Return INIRead(INIPath, Nothing, Nothing, "")
    End Function

    Public Sub INIWrite(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal TheValue As String)
        ' The API creates the file, section or key as needed; its result is discarded, so a failed
        ' write goes unnoticed.
        Call WritePrivateProfileString(SectionName, KeyName, TheValue, INIPath)
    End Sub

    'Para borrar la clave se pasa Nothing como valor
    Public Sub INIDelete(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String)
        ' If KeyName is Nothing too, the API removes the whole section.
        Call WritePrivateProfileString(SectionName, KeyName, Nothing, INIPath)
    End Sub

    Public Function GetCarpetaErroresSistema() As String
        ' This is the process working directory, which can differ from Application.StartupPath
        ' used for config.ini.
        Return System.IO.Directory.GetCurrentDirectory()
    End Function
    Public Function GetArchivoErroresSistema() As String
        Return INIRead(GetArchivoConfigINI(), "Errores", "ArchivoErroresSistema", "")
    End Function
    Public Function GetServerNameODBC() As String
        Return INIRead(GetArchivoConfigINI(), "ODBC", "ServerName", "")
    End Function
    Public Function GetDatabaseNameODBC() As String
        Return INIRead(GetArchivoConfigINI(), "ODBC", "DatabaseName", "")
    End Function
    Public Function GetUserIDODBC() As String
        Return INIRead(GetArchivoConfigINI(), "ODBC", "UserID", "")
    End Function
    Public Function GetPasswordODBC() As String
        Return "<ODBC_PASSWORD>"
    End Function
    Public Function GetCarpetaTemp() As String
        Return INIRead(GetArchivoConfigINI(), "ConfiguracionGeneral", "CarpetaTemp", "")
    End Function
    Public Sub SetCUITUltimoLogueo(ByVal strCUITUltimoLogueo As String)
        INIWrite(GetArchivoConfigINI(), "ConfiguracionGeneral", "CUITUltimoLogueo ", strCUITUltimoLogueo)
    End Sub
    Public Function GetCUITUltimoLogueo() As String
        Return INIRead(GetArchivoConfigINI(), "ConfiguracionGeneral", "CUITUltimoLogueo", "")
    End Function

    Public Function GetNroSucPedido() As String
        Return INIRead(GetArchivoConfigINI(), "ConfiguracionGeneral", "NroSucPedido", "")
    End Function

    Public Function GetIDTipoPedido() As String
        Return INIRead(GetArchivoConfigINI(), "ConfiguracionGeneral", "IDTipoPedido", "")
    End Function
    Public Function GetIDDeposito() As String
        Return INIRead(GetArchivoConfigINI(), "ConfiguracionGeneral", "IDDeposito", "")
    End Function
    Public Function GetIDOperario() As String
        Return INIRead(GetArchivoConfigINI(), "ConfiguracionGeneral", "IDOperario", "")
    End Function

End Module
