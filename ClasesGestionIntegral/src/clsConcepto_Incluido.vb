' Reads one row of conceptos_incluidos by id into private fields, which the get methods return as
' strings.
Option Strict Off
Option Explicit On

Imports ClasesConexionGestionIntegral

Public Class clsConcepto_Incluido

    Dim util As clsUtilidades

    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' These fields cache the last concept loaded and keep their values until getConceptoIncluido
    ''' runs again.
    ''' </summary>
    Private v_id_concepto_incluido As String
    Private v_cod_concepto_incluido As String
    Private v_des_concepto_incluido As String
    Private v_dias_vencimiento_servicio As String
    Private v_habilitado As String
    Private v_es_servicio As String


    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Loads the concept for idCI and reads its columns before the connection is closed.
    ''' dias_vencimiento_servicio goes through obtenerNumeroNoNulo, and the other columns go through
    ''' obtenerValorNoNulo.
    ''' </summary>
    Sub getConceptoIncluido(ByVal idCI As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ci.id_concepto_incluido, "
        query = query & "ci.cod_concepto_incluido, "
        query = query & "ci.des_concepto_incluido, "
        query = query & "ci.dias_vencimiento_servicio, "
        query = query & "ci.habilitado, "
        query = query & "ci.es_servicio "
        query = query & "FROM conceptos_incluidos ci "
        query = query & "WHERE ci.id_concepto_incluido = " & idCI & " "

        conPostgreSQL.consultas(query)

        v_cod_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_concepto_incluido"))
        v_des_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_incluido"))
        ' The numeric day count is kept in a String field, and getdias_vencimiento_servicio
        ' returns it as text.
        v_dias_vencimiento_servicio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("dias_vencimiento_servicio"))
        v_habilitado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("habilitado"))
        v_es_servicio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_servicio"))

        conPostgreSQL.closeConection()

    End Sub

    Function getcod_concepto_incluido() As String
        getcod_concepto_incluido = v_cod_concepto_incluido
    End Function

    Function getdes_concepto_incluido() As String
        getdes_concepto_incluido = v_des_concepto_incluido
    End Function

    Function getdias_vencimiento_servicio() As String
        getdias_vencimiento_servicio = v_dias_vencimiento_servicio
    End Function
    Function gethabilitado() As String
        gethabilitado = v_habilitado
    End Function

    Function getes_servicio() As String
        getes_servicio = v_es_servicio
    End Function

End Class
