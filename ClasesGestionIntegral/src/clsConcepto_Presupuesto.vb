' Handles single rows of Conceptos_Presupuestos: it inserts a description held in the object,
' deletes by id, fetches a description, and checks whether an id exists. Each database method
' creates a fresh clsConectarPostgreSQL in conPostgreSQL, opens it, runs one built SQL string and
' closes it. Calls therefore need no fixed order, except that the description must be set before
' guardarConcepto_Presupuesto. The insert names only the description column, so the table supplies
' the id.
Imports ClasesConexionGestionIntegral
Public Class clsConcepto_Presupuesto
    Private util As New clsUtilidades

    Private MensajedeError As String
    Private query As String
    Private v_id_concepto_presupuesto As String
    Private v_des_concepto_presupuesto As String

    Public Sub nuevoConcepto_Presupuesto()

        v_id_concepto_presupuesto = ""
        v_des_concepto_presupuesto = ""

    End Sub

    Public Function guardarConcepto_Presupuesto() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Conceptos_Presupuestos "
        query += "(des_concepto_presupuesto) "
        ' Doubling each single quote keeps the description inside one SQL string literal; for
        ' example it's is sent as 'it''s'.
        query += "VALUES ('" & Replace(v_des_concepto_presupuesto, "'", "''") & "') "

        guardarConcepto_Presupuesto = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_concepto_presupuesto(ByVal des_concepto_presupuesto As String)
        v_des_concepto_presupuesto = des_concepto_presupuesto
    End Sub

    Public Function eliminarConcepto_Presupuesto(ByVal id_concepto_presupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Conceptos_Presupuestos "
        ' The id is a Long, so it is appended as plain digits and needs no quoting.
        query += "WHERE (id_concepto_presupuesto = " & id_concepto_presupuesto & ") "

        eliminarConcepto_Presupuesto = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getdes_concepto(ByVal id_concepto_presupuesto As Long) As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT des_concepto_presupuesto "
        query += "FROM Conceptos_Presupuestos "
        query += "WHERE (id_concepto_presupuesto = " & id_concepto_presupuesto & ") "

        conPostgreSQL.consultas(query)

        getdes_concepto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_presupuesto"))

        conPostgreSQL.closeConection()

    End Function

    Public Function existeConcepto_Presupuesto(ByVal id_concepto_presupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_concepto_presupuesto, "
        query += "des_concepto_presupuesto "
        query += "FROM Conceptos_Presupuestos "
        query += "WHERE (id_concepto_presupuesto = " & id_concepto_presupuesto & ") "

        conPostgreSQL.consultas(query)

        ' An empty result means no row has that id. When a row is found, its description is loaded
        ' into v_des_concepto_presupuesto, which overwrites any value given to
        ' setdes_concepto_presupuesto, so set the description after this check if it is to be
        ' saved.
        If conPostgreSQL.estaVacio Then
            existeConcepto_Presupuesto = False
        Else
            existeConcepto_Presupuesto = True
            v_des_concepto_presupuesto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_presupuesto"))
        End If

        conPostgreSQL.closeConection()
    End Function



End Class
