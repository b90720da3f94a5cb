' Turns a route file into an elevation profile window. On first activation the distance and
' elevation samples from a spreadsheet (xlswerte, plus the live Excel object xlapp) or from GPX
' track or route points are resampled every intervall metres into the shared werte table. The same
' pass computes gradients, summed elevation changes and a difficulty score. The Paint handler then
' scales that table to the screen and draws one filled polygon per interval, coloured by gradient
' band, with distance, gradient and elevation labels. Painting goes either to the form or, when
' the save button sets speichern, to a bitmap that is written to datei2 before the form repaints
' itself; ProfilActivated must run before any drawing, and zeichnen2 makes it run once, whichever
' of Activated or the first Paint comes first.
#Region " Importierte Namespaces "

Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices

#End Region

Public Partial Class Profil
    Inherits System.Windows.Forms.Form
#Region "Variablen"

    Public objDateiLeser As StreamReader
    Public zähler As Integer
    ''' <summary>
    ''' Running difficulty total: each interval with a non-negative gradient g adds
    ''' g*g*intervall/1000, so a 5 % interval of 1000 m adds 25; the heading shows it rounded to a
    ''' whole number.
    ''' </summary>
    Public schwierigkeit As Double
    ''' <summary>
    ''' Contribution of the most recent full interval, kept so the end-of-route step can take it
    ''' back out when the final short stretch is merged into that interval.
    ''' </summary>
    Public schwierigkeit1 As Double
    ''' <summary>
    ''' Drawing target shared within Paint: the bitmap's Graphics while saving, otherwise the
    ''' Graphics of the paint event.
    ''' </summary>
    Public z As System.Drawing.Graphics
    ''' <summary>
    ''' Set by Button1Click; it makes the next Paint draw into the bitmap, save it to datei2 and
    ''' clear the flag again.
    ''' </summary>
    Public speichern As Boolean = False
    ''' <summary>
    ''' True until the profile data has been computed; ProfilActivated clears it at its start so the
    ''' data is built only once.
    ''' </summary>
    Public zeichnen2 As Boolean = True
    ''' <summary>
    ''' Highest elevation seen while reading, used as the top of the vertical scale. It starts at 0,
    ''' so a route lying entirely below 0 keeps 0 here.
    ''' </summary>
    Public maxy As Integer
    Private Const X_RESOLUTION As Short = 1280
    Private Const Y_RESOLUTION As Short = 1024

#End Region

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region "DrawTextV - Text senkrecht zeichnen"

    ''' <summary>
    ''' Draws text whose lines run vertically by setting DirectionVertical on a new StringFormat, in
    ''' the given colour and font at (x, y).
    ''' </summary>
    Private Sub DrawTextV(ByVal sText As String, ByVal g As System.Drawing.Graphics, ByVal ForeColor As System.Drawing.Color, ByVal oFont As System.Drawing.Font, ByVal x As Single, ByVal y As Single) 'Text senkrecht zeichnen
        Dim myStringformat As New System.Drawing.StringFormat
        myStringformat.FormatFlags = System.Drawing.StringFormatFlags.DirectionVertical
        g.DrawString(sText, oFont, New System.Drawing.SolidBrush(ForeColor), x, y, myStringformat)
    End Sub

#End Region
#Region "Profil Load - Fenster laden"

    ''' <summary>
    ''' Applies ScreenScale to the form and builds the window icon from the picture box image scaled
    ''' to 32 by 32 pixels.
    ''' </summary>
    Public Sub ProfilLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SC As New ScreenScale
        SC.SetDeviceIndependentWindow(Me)

        Me.Icon = convBMPtoICO(pictureBox1.Image, New System.Drawing.Size(32, 32))
    End Sub

#End Region
#Region "Profil Activate - Fenster aktivieren, Koordinaten auswerten"

    ''' <summary>
    ''' Builds the werte table once. Columns: 1 elevation, 2 distance in metres from the start, 3
    ''' gradient in percent to the previous row, 4 running sum of elevation changes, 5 distance to
    ''' the previous row, 6 (last row only) average gradient of the whole route. Row 1 is the start,
    ''' and zähler ends as the index of the last row; Paint treats zähler = 1 as no data.
    ''' </summary>
    Public Sub ProfilActivated(ByVal sender As Object, ByVal e As System.EventArgs) 'Activate nur beim ersten Aufruf (beim Programmstart) berücksichtigen

        If zeichnen2 = True Then
            Dim lat1() As Double 'Breitengrade nach dem Einlesen der GPX-Datei
            Dim long1() As Double 'Längengrade nach dem Einlesen der GPX-Datei
            Dim ele1() As Double
            Dim lat1rad As Double
            Dim long1rad As Double
            Dim lat2rad As Double
            Dim long2rad As Double
            Dim winkel As Double
            Dim i As Integer
            Dim dateiLeser As StreamReader

            Dim uwerte(1, 1) As Integer
            Dim errech As Double
            Dim ln As String
            ' Cleared before the work so that a later Activated event, or the Paint handler, does
            ' not rebuild the table and add to the difficulty total a second time.
            zeichnen2 = False
            Dim k As Double

            If datei.EndsWith(".xls") Or datei.EndsWith(".XLS") Or datei.EndsWith(".xlsx") Or datei.EndsWith(".XLSX") Then
                ' Guesses the distance unit from the first ten rows. Summing rows 2 to 11,
                ' removing ten times row 2 and dividing by 10 gives the offsets of rows 3 to 11
                ' from the first row, divided by 10. For distances 0, 0.1 … 0.9 this is 0.45,
                ' below 5, so the values are taken as kilometres and scaled by 1000; for 0, 100 …
                ' 900 it is 450 and the factor stays 1.
                masseinheit = xlswerte(2, 1) + xlswerte(3, 1) + xlswerte(4, 1) + xlswerte(5, 1) + xlswerte(6, 1) + xlswerte(7, 1) + xlswerte(8, 1) + xlswerte(9, 1) + xlswerte(10, 1) + xlswerte(11, 1)
                masseinheit = masseinheit - (10 * xlswerte(2, 1))
                masseinheit = masseinheit / 10
                If masseinheit < 5 Then
                    masseinheit = 1000
                Else
                    masseinheit = 1
                End If
                ' vergleich is the next target distance in metres; it starts one interval in and
                ' moves up by intervall each time a resampled row is written.
                vergleich = intervall
                zähler = 1
                werte(1, 1) = xlswerte(2, 2)
                k = werte(1, 1)
                abzug = xlswerte(2, 1)
                ' Distances are made relative to the first data row (row 2), so row 1 of werte
                ' sits at 0 m.
                werte(1, 2) = (xlswerte(2, 1) - CSng(abzug)) * masseinheit
                For i = 1 To endetabelle

                    ' A target has been passed once a row's distance exceeds vergleich; the rows
                    ' i-1 and i then bracket it.
                    If (xlswerte(i, 1) - CSng(abzug)) * masseinheit > vergleich Then

                        ' If the previous row is also beyond the target, a single long gap spans
                        ' several intervals. Stepping i back interpolates between rows i-2 and
                        ' i-1, and the loop's Next returns to row i for the following target, so
                        ' each interval inside the gap gets its own row.
                        If i > 3 Then
                            If (xlswerte(i - 1, 1) - CSng(abzug)) * masseinheit > vergleich Then
                                i = i - 1
                            End If
                        End If
                        zähler = zähler + 1
                        höhe1 = xlswerte(i - 1, 2)
                        höhe2 = xlswerte(i, 2)
                        höhedif = höhe2 - höhe1
                        ' Only the lower row of each bracketing pair is checked for maxy here; the
                        ' end row is checked after the loop.
                        If höhe1 > maxy Then
                            maxy = höhe1
                        End If
                        ' Linear interpolation between the bracketing rows: with km1 = 900, km2 =
                        ' 1100, elevations 400 and 420 and target 1000, the new row gets 400 +
                        ' (100/200)·20 = 410 m at exactly 1000 m.
                        km1 = (xlswerte(i - 1, 1) - CSng(abzug)) * masseinheit
                        km2 = (xlswerte(i, 1) - CSng(abzug)) * masseinheit
                        kmdif = km2 - km1
                        'linear geschätzte Höhe und kilometer berechnen
                        werte(zähler, 1) = CSng(Math.Round((((vergleich - km1) / kmdif) * höhedif) + höhe1, 0))
                        werte(zähler, 2) = vergleich
                        ' k follows the lowest interpolated elevation.
                        If k = 0 Or k > werte(zähler, 1) Then
                            k = werte(zähler, 1)
                        End If

                        ' Gradient, elevation sum and step length are filled only from the fourth
                        ' source row on; earlier rows keep whatever werte already holds in those
                        ' columns.
                        If i > 3 Then
                            'Durchschnittliche Steigung einsetzen
                            werte(zähler, 3) = Math.Round((werte(zähler, 1) - werte(zähler - 1, 1)) / (werte(zähler, 2) - werte(zähler - 1, 2)) * 100, 1)
                            'Schwierigkeiten berechnen
                            If werte(zähler, 3) >= 0 Then
                                ' Only climbs add difficulty, and they add it quadratically in the
                                ' gradient: 8 % over an intervall of 500 gives 8·8·500/1000 = 32.
                                schwierigkeit1 = werte(zähler, 3) * werte(zähler, 3) * intervall / 1000
                            Else
                                schwierigkeit1 = 0
                            End If
                            schwierigkeit = schwierigkeit + schwierigkeit1
                            'Geschätzte Höhenmeter gesamt einsetzen
                            werte(zähler, 4) = werte(zähler - 1, 4) + werte(zähler, 1) - werte(zähler - 1, 1)
                            'km zwischen intervallen berechnen
                            werte(zähler, 5) = werte(zähler, 2) - werte(zähler - 1, 2)
                            'tiefsten Punkt ermitteln
                            If k = 0 Or k > werte(zähler, 1) Then
                                k = werte(zähler, 1)
                            End If
                        End If
                        vergleich = vergleich + intervall
                    End If
                Next

                'Höhe 1 dem Feld "Höhe" zuordnen
                höhe1 = xlapp.Cells(i - 1, 2).value
                'Höhe1 einsetzen
                If höhe1 > maxy Then
                    maxy = höhe1
                End If
                'Kilometer
                km1 = (xlapp.Cells(i - 1, 1).value - abzug) * masseinheit

                ' Closing the route: the leftover stretch from the last target (vergleich −
                ' intervall) to the true end km1 becomes its own row only if it exceeds 65 % of an
                ' interval. With intervall 1000 and the last row at 5000 m, an end at 5800 m (800
                ' > 650) adds a row. An end at 5400 m overwrites the 5000 m row with the end
                ' point, so the last row spans 1400 m.
                If (km1 - (vergleich - intervall)) > intervall * 0.65 Then
                    zähler = zähler + 1
                End If
                'Höhe des letzten Kontrollpunktes
                werte(zähler, 1) = höhe1
                'km des letzten Kontrollpunktes
                werte(zähler, 2) = CSng(km1)
                'Durchschnittliche Steigung des letzten Kontrollpunktes einsetzen
                werte(zähler, 3) = Math.Round((werte(zähler, 1) - werte(zähler - 1, 1)) / (werte(zähler, 2) - werte(zähler - 1, 2)) * 100, 1)
                'Geschätzte Höhenmeter gesamt
                werte(zähler, 4) = werte(zähler - 1, 4) + (werte(zähler, 1) - werte(zähler - 1, 1))
                'km zwischen intervallen berechnen
                werte(zähler, 5) = werte(zähler, 2) - werte(zähler - 1, 2)
                'Schwierigkeiten berechnen

                If (km1 - (vergleich - intervall)) > intervall * 0.65 Then
                    ' A new row adds its own difficulty over the leftover length only, e.g. 6 %
                    ' over 800 m gives 6·6·800/1000 = 28.8.
                    If werte(zähler, 3) >= 0 Then
                        schwierigkeit = schwierigkeit + (werte(zähler, 3) * werte(zähler, 3) * CSng(km1 - (vergleich - intervall)) / 1000)
                    End If
                Else
                    If werte(zähler, 3) >= 0 Then
                        ' The merged row replaces the last interval's share schwierigkeit1 with
                        ' one over the leftover plus a full interval: 6 % over 400 + 1000 m gives
                        ' 6·6·1400/1000 = 50.4.
                        schwierigkeit = schwierigkeit - schwierigkeit1 + (werte(zähler, 3) * werte(zähler, 3) * CSng((km1 - (vergleich - intervall)) + intervall) / 1000)
                    Else
                        schwierigkeit = schwierigkeit - schwierigkeit1
                    End If
                End If
                'durchschn. Steigung berechnen
                werte(zähler, 6) = Math.Round((werte(zähler, 1) - werte(1, 1)) / werte(zähler, 2) * 100, 1)
                ' Closes the Excel instance behind xlapp now that the last row has been read from
                ' it.
                xlapp.application.quit()
                xlapp = Nothing
            ElseIf datei.EndsWith(".gpx") Or datei.EndsWith(".GPX") Then
                ' GPX branch: reads points into 1-based arrays, builds cumulative distances in
                ' uwerte, then resamples the same way as the spreadsheet branch.
                vergleich = intervall
                zähler = 1
                ' anzahlpt must be at least the number of point lines in the file, since the point
                ' index zähler runs up to that count.
                ReDim lat1(anzahlpt + 1)
                ReDim long1(anzahlpt + 1)
                ReDim ele1(anzahlpt + 1)
                ReDim uwerte(anzahlpt + 1, 2)
                dateiLeser = New StreamReader(datei)
                zähler = 1
                dateiLeser.BaseStream.Seek(0, SeekOrigin.Begin)

                While dateiLeser.Peek() <> -1
                    ln = LTrim(dateiLeser.ReadLine())
                    ' Reading stops at the first blank line, so everything after it is ignored.
                    If ln = "" Then Exit While
                    ' Quotes are stripped so attribute values can be cut out by position: <trkpt
                    ' lat="47.1" lon="8.2"> becomes <trkpt lat=47.1 lon=8.2>.
                    ln = Replace(ln, """", "")

                    If ln.Length >= 6 Then
                        ' Only lines that begin, after left trimming, with a trkpt or rtept tag
                        ' count as points; each one advances zähler, so zähler ends one past the
                        ' point count.
                        If ln.Substring(0, 6) = "<trkpt" Or ln.Substring(0, 6) = "<rtept" Then 'Breiten- und Längengrad auslesen
                            ' Either attribute order is accepted. IndexOf is 0-based and Mid is
                            ' 1-based, so Mid(ln, p + 5) starts right after the four characters of
                            ' lat=; the value runs up to the space before lon, and Val reads the
                            ' leading number.
                            If ln.IndexOf("lat") < ln.IndexOf("lon") Then
                                ln = Mid(ln, ln.IndexOf("lat=", 1) + 5)
                                lat1(zähler) = Val(ln.Substring(0, ln.IndexOf("lon") - 1))
                                ln = Mid(ln, ln.IndexOf("lon=") + 5)
                                ' The last attribute ends at >; Val ignores anything after the
                                ' number, such as the slash of a self-closing tag.
                                long1(zähler) = Val(ln.Substring(0, ln.IndexOf(">")))
                                zähler = zähler + 1
                            Else
                                ln = Mid(ln, ln.IndexOf("lon=", 1) + 5)
                                long1(zähler) = Val(ln.Substring(0, ln.IndexOf("lat") - 1))
                                ln = Mid(ln, ln.IndexOf("lat=") + 5)
                                lat1(zähler) = Val(ln.Substring(0, ln.IndexOf(">")))
                                zähler = zähler + 1
                            End If
                        ElseIf ln.Substring(0, 5) = "<ele>" Then 'Höhe auslesen
                            ' Cuts off <ele>, then takes the text up to the next >, e.g.
                            ' 512.6</ele; Val reads 512.6, which is rounded to whole metres.
                            ln = Mid(ln, ln.IndexOf(">") + 2)
                            ele1(zähler - 1) = Math.Round(Val(ln.Substring(0, ln.IndexOf(">"))))
                            If k = 0 Or k > ele1(zähler - 1) Then
                                k = ele1(zähler - 1)
                            End If
                        End If
                    End If
                End While

                dateiLeser.Close()
                dateiLeser = Nothing ' >Memory "freigeben".


                'Höhe zur letzten Strecke berechnen
                uwerte(1, 1) = ele1(1)
                ' uwerte holds elevation (column 1) and cumulative distance in metres (column 2)
                ' for each point; the first point is at 0.
                uwerte(1, 2) = 0
                ' Steps over consecutive point pairs; with n points zähler is n + 1, so i runs to
                ' n − 1 and is n after the loop, the index of the last point.
                For i = 1 To zähler - 2

                    lat1rad = (lat1(i) / 180) * Math.PI
                    long1rad = (long1(i) / 180) * Math.PI
                    lat2rad = (lat1(i + 1) / 180) * Math.PI
                    long2rad = (long1(i + 1) / 180) * Math.PI
                    ' Identical positions add no distance and skip ACos, whose argument would be 1
                    ' up to rounding. The running distance is carried over, and maxy is not
                    ' updated for that point.
                    If lat1rad = lat2rad And long1rad = long2rad Then
                        uwerte(i + 1, 1) = ele1(i + 1)
                        uwerte(i + 1, 2) = Math.Round(errech)
                    Else
                        ' Central angle between the two points by the spherical law of cosines, in
                        ' radians.
                        winkel = ACos(Sin(lat1rad) * Sin(lat2rad) + Cos(lat1rad) * Cos(lat2rad) * Cos(long2rad - long1rad))
                        ' Multiplying by 6378137 m, the WGS84 equatorial radius, turns the angle
                        ' into arc length; errech accumulates the route length.
                        errech = errech + winkel * 6378137.0 'hochrechnen
                        uwerte(i + 1, 1) = ele1(i + 1)
                        If ele1(i + 1) > maxy Then
                            maxy = ele1(i + 1)
                        End If
                        uwerte(i + 1, 2) = Math.Round(errech)
                    End If
                Next

                ' Resampling as in the spreadsheet branch, over uwerte rows 2 to i (the last
                ' point); zähler is reused as the werte row index.
                werte(1, 1) = uwerte(1, 1)
                zähler = 1
                Dim b As Integer
                For b = 2 To i
                    If uwerte(b, 2) > vergleich Then
                        ' Steps b back when the previous point is also past the target, so a long
                        ' gap yields one row per interval it spans.
                        If uwerte(b - 1, 2) > vergleich Then
                            b = b - 1
                        End If
                        zähler = zähler + 1
                        höhe1 = uwerte(b - 1, 1)
                        höhe2 = uwerte(b, 1)
                        höhedif = höhe2 - höhe1
                        km1 = uwerte(b - 1, 2)
                        km2 = uwerte(b, 2)
                        kmdif = km2 - km1

                        werte(zähler, 1) = CSng(Math.Round((((vergleich - km1) / kmdif) * höhedif) + höhe1))
                        werte(zähler, 2) = vergleich

                        ' As in the spreadsheet branch, columns 3 to 5 and the difficulty are
                        ' filled only from the fourth point on.
                        If b > 3 Then
                            'Durchschnittliche Steigung einsetzen
                            werte(zähler, 3) = Math.Round((werte(zähler, 1) - werte(zähler - 1, 1)) / (werte(zähler, 2) - werte(zähler - 1, 2)) * 100, 1)
                            'Schwierigkeiten berechnen
                            If werte(zähler, 3) >= 0 Then
                                schwierigkeit1 = werte(zähler, 3) * werte(zähler, 3) * intervall / 1000
                            Else
                                schwierigkeit1 = 0
                            End If
                            schwierigkeit = schwierigkeit + schwierigkeit1
                            'Geschätzte Höhenmeter gesamt einsetzen
                            werte(zähler, 4) = werte(zähler - 1, 4) + werte(zähler, 1) - werte(zähler - 1, 1)
                            'km zwischen intervallen berechnen
                            werte(zähler, 5) = werte(zähler, 2) - werte(zähler - 1, 2)
                        End If

                        vergleich = vergleich + intervall
                    End If
                Next

                'Höhe 1 dem Feld "Höhe" zuordnen
                höhe1 = uwerte(i, 1)
                'Höhe1 einsetzen
                If höhe1 > maxy Then
                    maxy = höhe1
                End If
                'Kilometer
                km1 = uwerte(i, 2)
                ' Same end rule as for spreadsheets: the leftover stretch becomes a row only above
                ' 65 % of an interval; otherwise it replaces the last row and that row's
                ' difficulty share.
                If (km1 - (vergleich - intervall)) > intervall * 0.65 Then
                    zähler = zähler + 1
                End If
                'Höhe des letzten Kontrollpunktes
                werte(zähler, 1) = höhe1
                'km des letzten Kontrollpunktes
                werte(zähler, 2) = CSng(km1)
                'Durchschnittliche Steigung des letzten Kontrollpunktes einsetzen
                werte(zähler, 3) = Math.Round((werte(zähler, 1) - werte(zähler - 1, 1)) / (werte(zähler, 2) - werte(zähler - 1, 2)) * 100, 1)
                'Geschätzte Höhenmeter gesamt
                werte(zähler, 4) = werte(zähler - 1, 4) + (werte(zähler, 1) - werte(zähler - 1, 1))
                'km zwischen intervallen berechnen
                werte(zähler, 5) = werte(zähler, 2) - werte(zähler - 1, 2)
                'Schwierigkeiten berechnen

                If (km1 - (vergleich - intervall)) > intervall * 0.65 Then
                    If werte(zähler, 3) >= 0 Then
                        schwierigkeit = schwierigkeit + (werte(zähler, 3) * werte(zähler, 3) * CSng(km1 - (vergleich - intervall)) / 1000)
                    End If
                Else
                    If werte(zähler, 3) >= 0 Then
                        schwierigkeit = schwierigkeit - schwierigkeit1 + (werte(zähler, 3) * werte(zähler, 3) * CSng((km1 - (vergleich - intervall)) + intervall) / 1000)
                    Else
                        schwierigkeit = schwierigkeit - schwierigkeit1
                    End If
                End If
                'durchschn. Steigung berechnen
                werte(zähler, 6) = Math.Round((werte(zähler, 1) - werte(1, 1)) / werte(zähler, 2) * 100, 1)
            End If
            ' Runs full collections and waits for finalizers twice, so the objects dropped above,
            ' including the Excel automation reference, are finalized before drawing starts.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End If
    End Sub

#End Region
#Region "Profil Paint - Alles zeichnen"

    ''' <summary>
    ''' Draws the whole profile from werte. The horizontal scale fits the route length into 90 % of
    ''' 95 % of the primary screen width, and the vertical scale maps maxy − miny onto 70 % of 95 %
    ''' of its height. Each interval becomes a quadrilateral from the baseline up to its two end
    ''' elevations, filled by gradient band. Labels and dividers are drawn only when a font size
    ''' above 3 fits an interval.
    ''' </summary>
    Private Sub Profil_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Dim punkt1 As New Point
        Dim punkt2 As New Point
        Dim i As Integer
        'Stift
        Dim stift As New Pen(Color.Black, 2) 'Stift "Black" zuweisen
        Dim farbe As New SolidBrush(Color.Black) 'Farbe "Schwarz" zuweisen
        'Schriftart-Beschreibungen
        Dim schrift_b_s As New SolidBrush(Color.Black)
        Dim steigung1 As Double
        Dim l As Integer
        Dim schriftgroesse As Integer = 0
        Dim weitegrad As Double
        Dim bildbreite As Integer
        Dim rundung As Integer = 20
        'Bild
        Dim zoomfaktorbreite As Single
        Dim höhenfaktor As Single
        Dim bild As Bitmap
        Dim zoomfaktorlaenge As Double
        Dim bildhoehe As Integer
        Dim minx As Single
        Dim y3 As Single


        l = 1
        ' The bitmap is 95 % of the form size; it stays the drawing target only when saving.
        bildbreite = Me.Width * 0.95
        bildhoehe = Me.Height * 0.95
        bild = New Bitmap(CInt(bildbreite), CInt(bildhoehe)) 'Bildbreite und -höhe festlegen

        ' Under Mono the first Paint comes before Activated, so the values are read here then.
        If zeichnen2 Then ProfilActivated(sender, e)
        ' zähler = 1 means only the start row exists, so there is nothing to draw.
        If zähler = 1 Then
            bild.Dispose()
            Exit Sub
        End If

        weitegrad = Screen.PrimaryScreen.Bounds.Width * 0.95

        zoomfaktorlaenge = Screen.PrimaryScreen.Bounds.Height * 0.95

        ' When not saving, the bitmap's Graphics is discarded at once and drawing goes straight to
        ' the form.
        z = Graphics.FromImage(bild)
        If Not speichern Then
            z.Dispose()
            z = e.Graphics
        End If

        zoomfaktorbreite = werte(zähler, 2)
        Dim miny As Integer

        miny = CInt(werte(1, 1))

        ' Finds the lowest elevation by scanning column 1 until the first 0, so a row whose
        ' elevation is exactly 0 ends the scan and no later row is considered.
        While werte(l, 1) <> 0
            If werte(l, 1) < miny Then
                miny = CInt(werte(l, 1))
            End If
            l = l + 1
        End While

        'Die Kilometerleiste wird ausschlaggebend für den Zoomfaktor. Die Länge wird so skaliert, dass sie die ganze X-Achse ausfüllt
        'Die Höhe verändert sich je nach Seitenverhältnis und den Höhenmetern im Höhenprofil
        zoomfaktorbreite = weitegrad * 0.9 / werte(zähler, 2)
        höhenfaktor = zoomfaktorlaenge * 0.7 / (maxy - werte(1, 1))
        ' Pixels per metre of elevation: 70 % of the scaled screen height divided by the elevation
        ' range.
        höhenfaktor = zoomfaktorlaenge * 0.7 / (maxy - miny)
        ' rundung is a vertical pixel offset. It stays 20 when the start is the lowest point;
        ' otherwise it is the start's height above miny in pixels, which places the lowest point
        ' exactly on the baseline.
        If werte(1, 1) <> miny Then 'Hier wird das Profil verschoben, wenn es im negativen bereich liegt.
            rundung = CInt((werte(1, 1) - miny) * höhenfaktor)
        End If
        ' y3 is the reference from which elevations are subtracted: the baseline is y3 −
        ' start·höhenfaktor, and a point's top is y3 − elevation·höhenfaktor − rundung. With maxy
        ' 600, miny 200, start 300 and höhenfaktor 2, rundung is 200 and y3 is 1650. The baseline
        ' is then 1050, the 600 m point sits at 250 and the 200 m point on the baseline.
        y3 = (maxy + werte(1, 1) - miny) * höhenfaktor + rundung + 50
        ' Left margin in pixels for distance 0.
        minx = 50


        'Überschrift: Gruppe | Veranstatlung
        Dim headline As New Font("Arial", 13.5)
        Dim schriftunten As New Font("Arial", 12)
        z.DrawString(ueberschrift, headline, schrift_b_s, 15, 15)

        ' Average gradient of the whole route from the start and end rows, the same value as
        ' column 6.
        steigung1 = ((werte(zähler, 1) - werte(1, 1)) / werte(zähler, 2) * 100)
        'Durchschnittliche Steigung
        z.DrawString("durchschnittl. Steigung: " & steigung1.ToString("N1") & " %", headline, schrift_b_s, 15, 40)
        'Geschätzte Schwierigkeit gesamt
        z.DrawString("Schwierigkeit: " & schwierigkeit.ToString("N0"), headline, schrift_b_s, 15, 60)
        z.DrawString("erstellt mit Profil-Ersteller.exe ->www.profilbeispiel.example", schriftunten, schrift_b_s, 15, 100)


        'Kilometer auf Blättern berechnen
        Dim kilometerschritte As Integer
        ' Pixel width of one interval minus 2; the font loops below grow a size until the sample
        ' text no longer fits inside it.
        kilometerschritte = CInt(intervall * zoomfaktorbreite)
        kilometerschritte = kilometerschritte - 2

        'Schriftgröße Kilometerleiste
        Dim schrift_a_s2 As New Font("Arial", 2, FontStyle.Bold)
        Dim vergleich As System.Drawing.SizeF = z.MeasureString("10,5", schrift_a_s2)
        Dim vergleich_h As Single = vergleich.Height
        ' Grows the size by 1 until the sample text is wider than kilometerschritte − 2, i.e. the
        ' first size that no longer fits. The result is clamped to 1 to 12 and used one point
        ' larger in Arial for the elevation labels.
        While vergleich_h <= kilometerschritte - 2
            schriftgroesse = schriftgroesse + 1
            schrift_a_s2 = New Font("Verdana", schriftgroesse, FontStyle.Bold)
            vergleich = z.MeasureString("10,5", schrift_a_s2)
            vergleich_h = vergleich.Width
        End While
        If schriftgroesse > 12 Then
            schriftgroesse = 12
        End If
        If schriftgroesse = 0 Then
            schriftgroesse = 1
        End If
        schrift_a_s2 = New Font("Arial", schriftgroesse + 1, FontStyle.Bold)

        'Schriftgröße h-Bezeiungen
        schriftgroesse = 0
        Dim schrift_b_h As New Font("Verdana", 2, FontStyle.Bold)
        Dim vergleich2 As System.Drawing.SizeF
        ' Intervals of 100, 200, 500 and 1500 m fall on fractional kilometres, so their labels are
        ' sized and printed with one decimal; other intervals use whole kilometres.
        If intervall = 500 Or intervall = 1500 Or intervall = 100 Or intervall = 200 Then
            vergleich2 = z.MeasureString("10,5", schrift_b_h)
        Else
            vergleich2 = z.MeasureString("10", schrift_b_h)
        End If
        Dim vergleich_h2 As Single = vergleich2.Width
        While vergleich_h2 <= kilometerschritte - 2
            schriftgroesse = schriftgroesse + 1
            schrift_b_h = New Font("Verdana", schriftgroesse, FontStyle.Bold)
            If intervall = 500 Or intervall = 1500 Or intervall = 100 Or intervall = 200 Then
                vergleich2 = z.MeasureString("10,5", schrift_b_h)
            Else
                vergleich2 = z.MeasureString("10", schrift_b_h)
            End If
            vergleich_h2 = vergleich2.Width
        End While

        If schriftgroesse > 12 Then
            schriftgroesse = 12
        End If
        If schriftgroesse = 0 Then
            schriftgroesse = 1
        End If
        schrift_b_h = New Font("Verdana", schriftgroesse, FontStyle.Bold)

        'Schriftgröße Steigungswerte
        schriftgroesse = 0
        Dim schrift_c_s2 As New Font("Verdana", 2, FontStyle.Bold)
        Dim vergleich3 As System.Drawing.SizeF = z.MeasureString("10,5", schrift_c_s2)
        Dim vergleich_h3 As Single = vergleich3.Width
        While vergleich_h3 <= kilometerschritte - 2
            schriftgroesse = schriftgroesse + 1
            schrift_c_s2 = New Font("Verdana", schriftgroesse, FontStyle.Bold)
            vergleich3 = z.MeasureString("10,5", schrift_c_s2)
            vergleich_h3 = vergleich3.Width
        End While
        If schriftgroesse > 12 Then
            schriftgroesse = 12
        End If
        If schriftgroesse = 0 Then
            schriftgroesse = 1
        End If
        schrift_c_s2 = New Font("Verdana", schriftgroesse, FontStyle.Bold)

        ' One flag per row: True when the fill colour is dark, so the gradient label on it is
        ' drawn white.
        Dim schattierung(zähler) As Boolean
        For i = 2 To zähler
            ' Corners in order: baseline at start, baseline at end, top at end, top at start; x is
            ' distance·zoomfaktorbreite + minx.
            punkt1 = New Point(CInt(werte(i - 1, 2) * zoomfaktorbreite + minx), CInt(y3 - werte(1, 1) * höhenfaktor)) 'Anfangspunkt, welcher bei 2mal gleicher Höhe auch als Ende angenommen wird
            punkt2 = New Point(CInt(werte(i, 2) * zoomfaktorbreite + minx), CInt(y3 - werte(1, 1) * höhenfaktor)) 'Endpunkt, da wo sich die Schrägen treffen oder 2mal die gleiche Höhe auftritt
            Dim punkt3 As New Point(CInt(werte(i, 2) * zoomfaktorbreite + minx), CInt(y3 - werte(i, 1) * höhenfaktor - rundung))
            Dim punkt4 As New Point(CInt(werte(i - 1, 2) * zoomfaktorbreite + minx), CInt(y3 - werte(i - 1, 1) * höhenfaktor - rundung))
            Dim punkteSchraege As Point() = {punkt1, punkt2, punkt3, punkt4}
            ' Picks the fill from the gradient band. Cases are tested in order and the first match
            ' wins. Adding 0.99999 lets an integer upper bound cover the following tenths, e.g.
            ' grenze1b = 3 covers gradients up to 3.9. A gradient in none of the bands keeps the
            ' previous segment's colour, which is black for the first segment.
            Select Case CDbl(werte(i, 3))

                Case Is <= grenze1b + 0.99999

                    If grenze1farbe = "Blue" Or grenze1farbe = "DarkGreen" _
                    Or grenze1farbe = "DarkRed" Or grenze1farbe = "Purple" _
                    Or grenze1farbe = "BlueViolet" Or grenze1farbe = "Brown" _
                    Or grenze1farbe = "DarkMagenta" Or grenze1farbe = "DarkViolet" _
                    Or grenze1farbe = "Green" Then
                        schattierung(i) = True
                    Else
                        schattierung(i) = False
                    End If

                    ' In every band, Keine gives a white fill; any other entry is looked up as a
                    ' known colour name.
                    If grenze1farbe = "Keine" Then
                        farbe.Color = Color.White
                    Else
                        farbe.Color = Color.FromName(grenze1farbe)
                    End If

                Case grenze2a To grenze2b + 0.99999

                    If grenze2farbe = "Blue" Or grenze2farbe = "DarkGreen" Or grenze2farbe = "DarkRed" _
                    Or grenze2farbe = "Purple" Or grenze2farbe = "BlueViolet" Or grenze2farbe = "Brown" _
                    Or grenze2farbe = "DarkMagenta" Or grenze2farbe = "DarkViolet" Or grenze2farbe = "Green" Then
                        schattierung(i) = True
                    Else
                        schattierung(i) = False
                    End If

                    If grenze2farbe = "Keine" Then
                        farbe.Color = Color.White
                    Else
                        farbe.Color = Color.FromName(grenze2farbe)
                    End If

                Case grenze3a To grenze3b + 0.99999

                    If grenze3farbe = "Blue" Or grenze3farbe = "DarkGreen" Or grenze3farbe = "DarkRed" _
                    Or grenze3farbe = "Purple" Or grenze3farbe = "BlueViolet" Or grenze3farbe = "Brown" _
                    Or grenze3farbe = "DarkMagenta" Or grenze3farbe = "DarkViolet" Or grenze3farbe = "Green" Then
                        schattierung(i) = True
                    Else
                        schattierung(i) = False
                    End If

                    If grenze3farbe = "Keine" Then
                        farbe.Color = Color.White
                    Else
                        farbe.Color = Color.FromName(grenze3farbe)
                    End If
                Case grenze4a To grenze4b + 0.99999
                    If grenze4farbe = "Blue" Or grenze4farbe = "DarkGreen" Or grenze4farbe = "DarkRed" _
                    Or grenze4farbe = "Purple" Or grenze4farbe = "BlueViolet" Or grenze4farbe = "Brown" _
                    Or grenze4farbe = "DarkMagenta" Or grenze4farbe = "DarkViolet" Or grenze4farbe = "Green" Then
                        schattierung(i) = True
                    Else
                        schattierung(i) = False
                    End If

                    If grenze4farbe = "Keine" Then
                        farbe.Color = Color.White
                    Else
                        farbe.Color = Color.FromName(grenze4farbe)
                    End If
                Case grenze5a To grenze5b + 0.99999

                    If grenze5farbe = "Blue" Or grenze5farbe = "DarkGreen" Or grenze5farbe = "DarkRed" _
                    Or grenze5farbe = "Purple" Or grenze5farbe = "BlueViolet" Or grenze5farbe = "Brown" _
                    Or grenze5farbe = "DarkMagenta" Or grenze5farbe = "DarkViolet" Or grenze5farbe = "Green" Then
                        schattierung(i) = True
                    Else
                        schattierung(i) = False
                    End If

                    If grenze5farbe = "Keine" Then
                        farbe.Color = Color.White
                    Else
                        farbe.Color = Color.FromName(grenze5farbe)
                    End If
                Case Is > grenze6a

                    If grenze6farbe = "Blue" Or grenze6farbe = "DarkGreen" Or grenze6farbe = "DarkRed" _
                    Or grenze6farbe = "Purple" Or grenze6farbe = "BlueViolet" Or grenze6farbe = "Brown" _
                    Or grenze6farbe = "DarkMagenta" Or grenze6farbe = "DarkViolet" Or grenze6farbe = "Green" Then
                        schattierung(i) = True
                    Else
                        schattierung(i) = False
                    End If

                    If grenze6farbe = "Keine" Then
                        farbe.Color = Color.White
                    Else
                        farbe.Color = Color.FromName(grenze6farbe)
                    End If
            End Select
            z.FillPolygon(farbe, punkteSchraege)
            ' schriftgroesse now holds the gradient label size. All labels and divider lines are
            ' drawn only when it is above 3, i.e. when the segments are wide enough.
            If schriftgroesse > 3 Then
                ' Distance label in kilometres for the start of this segment, centred under its
                ' left edge just below the baseline.
                If intervall = 500 Or intervall = 1500 Or intervall = 100 Or intervall = 200 Then
                    vergleich2 = z.MeasureString((werte(i - 1, 2) / 1000).ToString("N1"), schrift_b_h)
                Else
                    vergleich2 = z.MeasureString((werte(i - 1, 2) / 1000).ToString("N0"), schrift_b_h)
                End If

                vergleich_h2 = vergleich2.Width
                If intervall = 500 Or intervall = 1500 Or intervall = 100 Or intervall = 200 Then
                    z.DrawString((werte(i - 1, 2) / 1000).ToString("N1"), schrift_b_h, schrift_b_s, (werte(i - 1, 2) * zoomfaktorbreite) - vergleich_h2 / 2 + minx, y3 - werte(1, 1) * höhenfaktor + 6)
                Else
                    z.DrawString((werte(i - 1, 2) / 1000).ToString("N0"), schrift_b_h, schrift_b_s, (werte(i - 1, 2) * zoomfaktorbreite) - vergleich_h2 / 2 + minx, y3 - werte(1, 1) * höhenfaktor + 6)
                End If
            End If
        Next
        ' The end distance is labelled after the loop, always with one decimal.
        If schriftgroesse > 3 Then
            vergleich2 = z.MeasureString((werte(zähler, 2) / 1000).ToString("N1"), schrift_b_h)
            vergleich_h2 = vergleich2.Width
            z.DrawString((werte(zähler, 2) / 1000).ToString("N1"), schrift_b_h, schrift_b_s, (werte(zähler, 2) * zoomfaktorbreite) - vergleich_h2 / 2 + minx, y3 - werte(1, 1) * höhenfaktor + 6)
        End If

        ' Vertical divider from the baseline up to the top at the right end of each segment.
        If schriftgroesse > 3 Then
            For i = 2 To zähler
                z.DrawLine(stift, werte(i, 2) * zoomfaktorbreite + minx, y3 - werte(1, 1) * höhenfaktor, werte(i, 2) * zoomfaktorbreite + minx, y3 - werte(i, 1) * höhenfaktor - rundung)
            Next
        End If

        If schriftgroesse > 3 Then
            For i = 2 To zähler
                ' kilometerschritte is reused as this segment's pixel width, so the gradient label
                ' can be centred horizontally just above the baseline.
                kilometerschritte = CInt((werte(i, 2) * zoomfaktorbreite) - (werte(i - 1, 2) * zoomfaktorbreite))
                vergleich2 = z.MeasureString(werte(i, 3).ToString("N1"), schrift_c_s2)
                vergleich_h2 = vergleich2.Width
                Dim vergleich_h4 As Single = vergleich2.Height
                ' White text goes on dark fills and black otherwise; the brush colour carries over
                ' to later draw calls, so it is set for every label.
                If schattierung(i) Then
                    schrift_b_s.Color = Color.White
                Else
                    schrift_b_s.Color = Color.Black
                End If
                z.DrawString(werte(i, 3).ToString("N1"), schrift_c_s2, schrift_b_s, (werte(i - 1, 2) * zoomfaktorbreite + minx) + ((kilometerschritte - vergleich_h2) / 2), y3 - werte(1, 1) * höhenfaktor - vergleich_h4 - 5)
            Next
        End If


        If schriftgroesse > 3 Then

            ' After a −90° rotation a point (x, y) lands on screen at (y, −x). Passing −(top − 10)
            ' and the point's x − 10 therefore writes each elevation upward, starting 10 pixels
            ' above the profile at that row.
            z.RotateTransform(-90)
            schrift_b_s.Color = Color.Black
            For i = 1 To zähler
                z.DrawString(CStr(werte(i, 1)), schrift_a_s2, schrift_b_s, -(y3 - werte(i, 1) * höhenfaktor - 10 - rundung), werte(i, 2) * zoomfaktorbreite - 10 + minx)
            Next
        End If

        ' Save pass: writes the bitmap to datei2, clears the flag and repaints so the form shows
        ' the profile again.
        If speichern Then
            bild.Save(datei2)
            speichern = False
            ' Refresh paints again at once and replaces z, so the bitmap's graphics go first.
            z.Dispose()
            Me.Refresh()
        End If

        z.Dispose()
        bild.Dispose()
    End Sub

#End Region
#Region "Button1 - Höhenprofil als JPEG speichern"

    ''' <summary>
    ''' Asks for a target path. On OK it stores the path in datei2, sets speichern and forces a
    ''' repaint; Profil_Paint then does the actual drawing and saving.
    ''' </summary>
    Public Sub Button1Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sfd As SaveFileDialog = saveFileDialog1
        sfd.Filter = "JPEG (*.jpg)|*.jpg|Alle Dateien (*.*)|*.*"
        sfd.InitialDirectory = datei
        sfd.Title = "Bitte Speicherort des Höhenprofils angeben."
        sfd.FileName = ""

        If sfd.ShowDialog = DialogResult.OK Then
            datei2 = sfd.FileName
        Else
            ' Cancel leaves speichern unset, so nothing is saved.
            zeichnen2 = False
            Exit Sub
        End If
        sfd = Nothing
        speichern = True
        Me.Refresh()
    End Sub

#End Region
#Region "Profil Close - Schliessen vom Höhenprofil"

    ''' <summary>
    ''' Hides this window and shows a newly created MainForm.
    ''' </summary>
    Public Sub Profilclose(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Form1 As New MainForm
        Me.Hide()
        Form1.Show()
    End Sub

#End Region
End Class
