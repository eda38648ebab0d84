' Stand-in for the "Excel.Application" automation object of the spreadsheet host program, which is
' not on this machine. It has only what frmMenuPrincipal.exportarExcel calls: Workbooks.Add,
' Worksheets.Add, Cells(fila, columna).Value, UserControl, DisplayAlerts, SaveAs, Application and
' Quit.
' CreateObject("Excel.Application") finds it by its ProgId among the assemblies beside the program.
' SaveAs writes the cells that were set to a real .xls workbook (BIFF8) through NPOI.
Imports System.Runtime.InteropServices
Imports NPOI.HSSF.UserModel

<ProgId("Excel.Application")>
Public Class Application
    Public Property UserControl As Boolean
    Public Property DisplayAlerts As Boolean
    Public ReadOnly Property Workbooks As Workbooks

    Public Sub New()
        Workbooks = New Workbooks(Me)
    End Sub

    ''' <summary>Nothing to close: the workbook was written by SaveAs.</summary>
    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Private ReadOnly aplicacion As Application

    Friend Sub New(ByVal aplicacion As Application)
        Me.aplicacion = aplicacion
    End Sub

    Public Function Add() As Workbook
        Return New Workbook(aplicacion)
    End Function
End Class

Public Class Workbook
    Public ReadOnly Property Application As Application
    Public ReadOnly Property Worksheets As New Worksheets

    Friend Sub New(ByVal aplicacion As Application)
        Application = aplicacion
    End Sub

    ''' <summary>Writes every sheet with the cells set so far to ruta as an .xls workbook.</summary>
    Public Sub SaveAs(ByVal ruta As String)
        Dim libro As New HSSFWorkbook
        For Each hoja As Worksheet In Worksheets.Hojas
            Dim hojaXls = libro.CreateSheet(hoja.Name)
            For Each celda As KeyValuePair(Of Tuple(Of Integer, Integer), Range) In hoja.Celdas
                Dim valor As Object = celda.Value.Value
                If valor Is Nothing OrElse IsDBNull(valor) Then Continue For
                Dim fila = If(hojaXls.GetRow(celda.Key.Item1 - 1), hojaXls.CreateRow(celda.Key.Item1 - 1))
                Dim celdaXls = fila.CreateCell(celda.Key.Item2 - 1)
                If TypeOf valor Is String OrElse Not IsNumeric(valor) Then
                    celdaXls.SetCellValue(valor.ToString)
                Else
                    celdaXls.SetCellValue(CDbl(valor))
                End If
            Next
        Next
        Using archivo As IO.FileStream = IO.File.Create(ruta)
            libro.Write(archivo)
        End Using
    End Sub
End Class

Public Class Worksheets
    Friend ReadOnly Hojas As New List(Of Worksheet)

    Public Function Add() As Worksheet
        Dim hoja As New Worksheet("Hoja" & (Hojas.Count + 1))
        Hojas.Add(hoja)
        Return hoja
    End Function
End Class

Public Class Worksheet
    Public ReadOnly Property Name As String
    Friend ReadOnly Celdas As New SortedDictionary(Of Tuple(Of Integer, Integer), Range)

    Friend Sub New(ByVal nombre As String)
        Name = nombre
    End Sub

    ''' <summary>The cell at fila, columna (both from 1), made on first use.</summary>
    Public Function Cells(ByVal fila As Integer, ByVal columna As Integer) As Range
        Dim clave = Tuple.Create(fila, columna)
        If Not Celdas.ContainsKey(clave) Then Celdas(clave) = New Range
        Return Celdas(clave)
    End Function
End Class

Public Class Range
    Public Property Value As Object
End Class
