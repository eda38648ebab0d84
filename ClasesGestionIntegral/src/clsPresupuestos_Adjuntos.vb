' Reads the attachments of one presupuesto as a set rather than as a single row.
' getPresupuestosAdjuntos returns them as a DataSet, and existenAdjuntosEnPresupuesto only tells
' whether any exist. Each call opens its own connection through conPostgreSQL and closes it before
' returning.
Imports ClasesConexionGestionIntegral

Public Class clsPresupuestos_Adjuntos

#Region "VARIABLES PRIVADAS"
    Private query As String
#End Region

#Region "CONSTRUCTOR"

    Sub New()

    End Sub

#End Region

#Region "METODOS PUBLICOS"

    Public Function getPresupuestosAdjuntos(ByVal IDPresup As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The aliases ID, Archivo and IDPresupuesto are double-quoted so PostgreSQL keeps their
        ' capitals, and they become the DataSet's column names.
        query = "SELECT id_presupuesto_adjunto AS ""ID"", "
        query += "path_presupuesto_adjunto AS ""Archivo"", "
        query += "fk_id_presupuesto AS ""IDPresupuesto"" "
        query += "FROM presupuestos_adjuntos "
        query += "WHERE fk_id_presupuesto = " & IDPresup & " "
        getPresupuestosAdjuntos = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function existenAdjuntosEnPresupuesto(ByVal idPresupuesto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM presupuestos_adjuntos "
        query += "WHERE fk_id_presupuesto = " & idPresupuesto & " "
        conPostgreSQL.consultas(query)
        ' SELECT * is used only to learn whether the result is empty, and no column is read.
        If conPostgreSQL.estaVacio = True Then
            existenAdjuntosEnPresupuesto = False
        Else
            existenAdjuntosEnPresupuesto = True
        End If
        conPostgreSQL.closeConection()
    End Function

#End Region

End Class
