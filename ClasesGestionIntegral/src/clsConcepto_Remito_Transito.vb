''' <summary>
''' Keeps one concept description in memory and moves it to and from the Conceptos_Remitos_Transito
''' table through the shared conPostgreSQL object. Each database method replaces conPostgreSQL with
''' a new connection object, opens it, runs one SQL string built in the query field, and closes it
''' before returning. nuevoConcepto_Venta clears the fields, setdes_concepto_remito_transito fills
''' the description, and guardarConcepto_Venta inserts it. existeConcepto_Venta and getdes_concepto
''' look a row up by its numeric id.
''' </summary>
Public Class clsConcepto_Remito_Transito


#Region "Variables Locales"
    'Controladores
    Private util As clsUtilidades 'objeto para obtener valores no nulos

    'Datos de Errores
    Private MensajedeError As String

    'Datos
    Private query As String

    'Datos de Concepto
    Private v_id_concepto_remito_transito As String
    Private v_des_concepto_remito_transito As String
#End Region

#Region "Constructor"
    Public Sub New()
        Me.util = New clsUtilidades
    End Sub
#End Region

#Region "Creacion y persistencia"
    ''' <summary>
    ''' Resets both fields to empty strings, so a save that follows without the setter inserts an
    ''' empty description.
    ''' </summary>
    Public Sub nuevoConcepto_Venta()
        Me.v_id_concepto_remito_transito = ""
        Me.v_des_concepto_remito_transito = ""
    End Sub
    Public Function guardarConcepto_Venta() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "INSERT INTO Conceptos_Remitos_Transito "
        Me.query += "(des_concepto_remito_transito) "
        ' Single quotes in the description are doubled so they stay inside the SQL literal, e.g.
        ' d'oro is written as 'd''oro'. The id column is not listed, so its value is left to the
        ' database.
        Me.query += "VALUES ('" & Replace(Me.v_des_concepto_remito_transito, "'", "''") & "') "
        ' Returns whatever insercion reports; the connection is closed after that result is taken.
        guardarConcepto_Venta = conPostgreSQL.insercion(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Manejo de Errores"
    Public Function getMensajedeError() As String
        getMensajedeError = Me.MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub
#End Region

#Region "Seters"
    Public Sub setdes_concepto_remito_transito(ByVal des_concepto_remito_transito As String)
        Me.v_des_concepto_remito_transito = des_concepto_remito_transito
    End Sub
#End Region

#Region "Eliminacion"
    Public Function eliminarConcepto_Venta(ByVal id_concepto_remito_transito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query += "FROM Conceptos_Remitos_Transito "
        ' The id is a Long, so concatenation adds only its decimal form, e.g. 15 gives WHERE
        ' (id_concepto_remito_transito = 15).
        Me.query += "WHERE (id_concepto_remito_transito = " & id_concepto_remito_transito & ") "
        eliminarConcepto_Venta = conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Existencia"
    Public Function existeConcepto_Venta(ByVal id_concepto_remito_transito As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT id_concepto_remito_transito, "
        Me.query += "des_concepto_remito_transito "
        Me.query += "FROM Conceptos_Remitos_Transito "
        Me.query += "WHERE (id_concepto_remito_transito = " & id_concepto_remito_transito & ") "
        conPostgreSQL.consultas(Me.query)
        If conPostgreSQL.estaVacio Then
            existeConcepto_Venta = False
        Else
            existeConcepto_Venta = True
            ' On a match the stored description replaces any value set through the setter, so a
            ' later guardarConcepto_Venta would insert that text.
            Me.v_des_concepto_remito_transito = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_remito_transito"))
        End If
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "Getter"
    Public Function getdes_concepto(ByVal id_concepto_remito_transito As Long) As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT des_concepto_remito_transito "
        Me.query += "FROM Conceptos_Remitos_Transito "
        Me.query += "WHERE (id_concepto_remito_transito = " & id_concepto_remito_transito & ") "
        conPostgreSQL.consultas(Me.query)
        ' Returns the description of the row found, passed through obtenerValorNoNulo; unlike
        ' existeConcepto_Venta it leaves the in-memory description untouched.
        getdes_concepto = Me.util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_remito_transito"))
        conPostgreSQL.closeConection()
    End Function
#End Region

End Class
