Imports System.IO

Public Partial Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent creates the dialog, text boxes and combo box that both click handlers
    ''' read, so it has to run first.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region "Datei auswählen"

    ''' <summary>
    ''' Only an OK result replaces the path; cancelling keeps whatever text was there.
    ''' </summary>
    Public Sub ButtonDateiClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If openFileDialog1.ShowDialog = DialogResult.OK Then
            textBoxDatei.Text = openFileDialog1.FileName
        End If
    End Sub

#End Region
#Region "Profil erstellen - Eingaben übergeben, Profil öffnen"

    ''' <summary>
    ''' The chosen file, interval and heading go into shared fields that the Profil form reads; an
    ''' empty path stops with a warning before any of them change.
    ''' </summary>
    Public Sub ButtonProfilClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If textBoxDatei.Text = "" Then
            MsgBox("Bitte zuerst eine GPX-Datei oder Excel-Tabelle auswählen.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        datei = textBoxDatei.Text
        intervall = CInt(comboBoxIntervall.Text)
        ueberschrift = textBoxUeberschrift.Text
        ' Profil's Paint needs the rows past the new profile to be 0.
        ReDim werte(1000, 6)

        ' Only these two spellings count as GPX, so any other file, such as one ending in .Gpx, is
        ' opened as an Excel table.
        If datei.EndsWith(".gpx") Or datei.EndsWith(".GPX") Then
            anzahlpt = 0
            For Each ln As String In File.ReadAllLines(datei)
                ln = LTrim(ln)
                ' Points are counted per line, so each trkpt or rtept tag must start its own line;
                ' the test tracks write ten such lines and get anzahlpt 10.
                If ln.StartsWith("<trkpt") Or ln.StartsWith("<rtept") Then
                    anzahlpt = anzahlpt + 1
                End If
            Next
        Else
            ' Row 1 is the header; distance and height follow from row 2 up to the first empty row.
            ' xlapp stays open for Profil, which quits it.
            ReDim xlswerte(10000, 2)
            xlapp = CreateObject("Excel.Application")
            xlapp.Workbooks.Open(datei)
            ' Column A of the next row is checked before stepping, so endetabelle ends on the last
            ' filled row; eight data rows under the header give 9.
            endetabelle = 1
            While Not IsNothing(xlapp.Cells(endetabelle + 1, 1).value)
                endetabelle = endetabelle + 1
                xlswerte(endetabelle, 1) = xlapp.Cells(endetabelle, 1).value
                xlswerte(endetabelle, 2) = xlapp.Cells(endetabelle, 2).value
            End While
        End If

        Dim Profil As New Profil
        Profil.Show()
        Me.Close()
    End Sub

#End Region
End Class
