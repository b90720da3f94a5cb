' Stand-in for Microsoft Excel, a host program that cannot run here. CreateObject("Excel.Application")
' finds this class by its ProgId. It holds only the members the program calls and reads the first
' sheet of a real .xls or .xlsx file through the ExcelDataReader package.
Imports System.IO
Imports ExcelDataReader

<System.Runtime.InteropServices.ProgId("Excel.Application")>
Public Class ExcelApplication
    Private zeilen As New List(Of Object())

    Public Class Zelle
        Public Value As Object
    End Class

    Public ReadOnly Property Application As ExcelApplication
        Get
            Return Me
        End Get
    End Property

    ' Workbooks.Open(datei) opens the file; this stand-in keeps one workbook.
    Public ReadOnly Property Workbooks As ExcelApplication
        Get
            Return Me
        End Get
    End Property

    Public Sub Open(ByVal datei As String)
        Using strom As FileStream = File.OpenRead(datei), leser As IExcelDataReader = ExcelReaderFactory.CreateReader(strom)
            While leser.Read()
                Dim zeile(leser.FieldCount - 1) As Object
                For s As Integer = 0 To leser.FieldCount - 1
                    zeile(s) = leser.GetValue(s)
                Next
                zeilen.Add(zeile)
            End While
        End Using
    End Sub

    ' Rows and columns count from 1; a cell outside the sheet is empty.
    Public Function Cells(ByVal zeile As Integer, ByVal spalte As Integer) As Zelle
        Dim z As New Zelle
        If zeile <= zeilen.Count AndAlso spalte <= zeilen(zeile - 1).Length Then
            z.Value = zeilen(zeile - 1)(spalte - 1)
        End If
        Return z
    End Function

    Public Sub Quit()
        zeilen.Clear()
    End Sub
End Class
