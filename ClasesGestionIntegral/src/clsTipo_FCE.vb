' Loads one row of Tipos_FCE by id into String fields and exposes it through getters. getTipoFCE
' must run first, since the getters only return what it stored. The query goes through a new
' conPostgreSQL object declared outside the class, and the fields are read after the connection
' closes.
Option Strict Off

Public Class clsTipo_FCE

    Private query As String

    Private v_id_tipo_fce As String
    Private v_des_tipo_fce As String
    Private v_cod_tipo_fce As String
    Private v_en_uso As String


    Private util As clsUtilidades = New clsUtilidades

    ''' <summary>
    '''  Obtiene el Tipo_FCE con el identificador
    ''' </summary>
    ''' <param name="idTipoFCE">identificador</param>
    Public Sub getTipoFCE(ByVal idTipoFCE As Long)


        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_tipo_fce, "
        query = query & "des_tipo_fce, "
        query = query & "cod_tipo_fce, "
        query = query & "en_uso "
        query = query & "FROM Tipos_FCE "
        ' The Long id is concatenated as digits, for example 3 gives "WHERE id_tipo_fce = 3 ".
        query = query & "WHERE id_tipo_fce = " & idTipoFCE & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_tipo_fce = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_fce"))
        v_des_tipo_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_fce"))
        v_cod_tipo_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_tipo_fce"))
        v_en_uso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_uso"))

    End Sub

#Region "getters de Tipo_FCE"

    ''' <summary>
    ''' The String field is converted implicitly to Long on return.
    ''' </summary>
    Public Function getid_tipo_fce() As Long
        getid_tipo_fce = v_id_tipo_fce
    End Function

    Public Function getdes_tipo_fce() As String
        getdes_tipo_fce = v_des_tipo_fce
    End Function

    Public Function getcod_tipo_fce() As String
        getcod_tipo_fce = v_cod_tipo_fce
    End Function

    ''' <summary>
    ''' en_uso is returned as the text stored through obtenerValorNoNulo, not as a Boolean.
    ''' </summary>
    Public Function geten_uso() As String
        geten_uso = v_en_uso
    End Function

#End Region

End Class
