<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The jobs run as the program joins them: MainForm takes the input and opens a Profil, whose first
' Paint reads the file into werte.
Public Class ProfilTests

    ''' <summary>
    ''' Disposing every open form gives each test an empty Application.OpenForms, which Erstelle and
    ''' the form counts below rely on.
    ''' </summary>
    Public Sub New()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub

    ' Points 300 m apart along the equator; lonVorLat writes lon before lat.
    Private Shared Function Gpx(ByVal tag As String, ByVal lonVorLat As Boolean, ParamArray hoehen() As Integer) As String
        Dim datei As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".gpx")
        Dim zeilen As New List(Of String) From {"<gpx><trk><trkseg>"}
        For k As Integer = 0 To hoehen.Length - 1
            Dim lat As String = "lat=""0.0000000"""
            ' 300 m divided by the radius 6378137 m, turned into degrees, puts point k at k × 300
            ' m; invariant culture keeps the decimal point.
            Dim lon As String = "lon=""" & (k * 300 / 6378137.0 * 180 / Math.PI).ToString("F10", Globalization.CultureInfo.InvariantCulture) & """"
            zeilen.Add("  <" & tag & " " & If(lonVorLat, lon & " " & lat, lat & " " & lon) & ">")
            zeilen.Add("    <ele>" & hoehen(k) & "</ele>")
            zeilen.Add("  </" & tag & ">")
        Next
        zeilen.Add("</trkseg></trk></gpx>")
        File.WriteAllLines(datei, zeilen)
        Return datei
    End Function

    ''' <summary>
    ''' Refresh paints the new Profil at once, so werte is filled before the caller asserts; the
    ''' interval keeps the combo box's designer value.
    ''' </summary>
    Private Shared Function Erstelle(ByVal f As MainForm, ByVal datei As String) As Profil
        f.Controls("textBoxDatei").Text = datei
        f.Controls("textBoxUeberschrift").Text = "Testtour"
        f.ButtonProfilClick(Nothing, Nothing)
        Dim p As Profil = Application.OpenForms.OfType(Of Profil)().Last()
        p.Refresh()
        Return p
    End Function

    Private Shared Sub Zeile(ByVal r As Integer, ByVal hoehe As Single, ByVal km As Single, ByVal steigung As Single, ByVal hm As Single, ByVal laenge As Single)
        Assert.Equal({hoehe, km, steigung, hm, laenge}, {werte(r, 1), werte(r, 2), werte(r, 3), werte(r, 4), werte(r, 5)})
    End Sub

    Private Shared ReadOnly Tour As Integer() = {100, 112, 124, 130, 160, 170, 175, 200, 210, 190}

    <Theory>
    <InlineData("trkpt", False)>
    <InlineData("rtept", True)>
    Public Sub GpxGivesResampledProfile(ByVal tag As String, ByVal lonVorLat As Boolean)
        ' Samples fall at 0, 1000, 2000 and 2700 m; at 1000 m the height lies between 130 at 900 m
        ' and 160 at 1200 m: 130 + 30 × 100/300 = 140, gradient 4 %.
        Dim p As Profil = Erstelle(New MainForm, Gpx(tag, lonVorLat, Tour))
        Assert.Equal(10, anzahlpt)
        Assert.Equal("Testtour", ueberschrift)
        Assert.Equal(4, p.zähler)
        Zeile(1, 100, 0, 0, 0, 0)
        Zeile(2, 140, 1000, 4, 40, 1000)
        Zeile(3, 192, 2000, 5.2, 92, 1000)
        ' 700 m left over is more than 65 % of 1000 m: an own sample; its descent adds nothing.
        Zeile(4, 190, 2700, -0.3, 90, 700)
        Assert.Equal(3.3!, werte(4, 6))
        ' Only climbs count here: 4² + 5.2² = 16 + 27.04.
        Assert.Equal(16 + 5.2 * 5.2, p.schwierigkeit, 3)
    End Sub

    <Theory>
    <InlineData(210, 5.0!, 16 + 25 * 1.4)>
    <InlineData(120, -1.4!, 16)>
    Public Sub ShortRemainderIsMergedIntoLastSample(ByVal letzte As Integer, ByVal steigung As Single, ByVal schwierigkeit As Double)
        ' Nine points end at 2400 m; the 400 m after 2000 m is below 65 % of 1000 m, so it joins
        ' the last sample, 1400 m long.
        Dim p As Profil = Erstelle(New MainForm, Gpx("trkpt", False, Tour.Take(8).Concat({letzte}).ToArray()))
        Assert.Equal(3, p.zähler)
        Zeile(3, letzte, 2400, steigung, letzte - 100, 1400)
        ' With 210 the gradient is (210 − 140)/1400 = 5 %, its square weighted by 1.4 for 1400 m;
        ' with 120 the section falls and only 16 remains.
        Assert.Equal(schwierigkeit, p.schwierigkeit, 3)
    End Sub

    <Fact>
    Public Sub SavingWritesPicture()
        Dim p As Profil = Erstelle(New MainForm, Gpx("trkpt", False, Tour))
        datei2 = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".jpg")
        ' Setting speichern makes the next paint write the picture to datei2 and clear the flag.
        p.speichern = True
        p.Refresh()
        Using bild As Drawing.Image = Drawing.Image.FromFile(datei2)
            Assert.True(bild.Width > 0)
        End Using
        Assert.False(p.speichern)
    End Sub

    <Fact>
    Public Sub ClosingProfileBringsBackMainFormForShorterProfile()
        ' Closing the Profil brings back the same MainForm, which is then reused for a shorter
        ' track.
        Erstelle(New MainForm, Gpx("trkpt", False, Tour)).Close()
        Dim f As MainForm = Application.OpenForms.OfType(Of MainForm)().Single()
        Assert.True(f.Visible)
        Dim p As Profil = Erstelle(f, Gpx("trkpt", False, 100, 112, 124, 130, 160))
        Assert.Equal(2, p.zähler)
        ' Five points span 1200 m; the 200 m remainder merges into one sample at 60/1200 = 5 %,
        ' and row 3 is 0 because werte was redimensioned.
        Zeile(2, 160, 1200, 5, 60, 1200)
        Assert.Equal(0!, werte(3, 1))
    End Sub

    <Fact>
    Public Sub ScalingGivesInheritedFontOnce()
        Dim sc As New ScreenScale With {.X = 1.5, .Y = 1}
        Dim gruppe As New Panel With {.Font = New Drawing.Font("Arial", 10)}
        Dim beschriftung As New Label
        gruppe.Controls.Add(beschriftung)
        sc.CtlLoop(gruppe)
        ' The label inherits 10 pt from the panel; 1.5 × 10 = 15 shows it is scaled once, not
        ' 22.5.
        Assert.Equal(15, beschriftung.Font.Size)
    End Sub

    <Fact>
    Public Sub NoFileOpensNoProfile()
        Dim f As New MainForm
        f.Show()
        Dim meldungen As Integer = 0
        ' The warning box blocks ButtonProfilClick, so the timer closes every other form from the
        ' message loop and counts them.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each m As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot f).ToList()
                                   meldungen += 1
                                   m.Close()
                               Next
                           End Sub
        t.Start()
        f.ButtonProfilClick(Nothing, Nothing)
        t.Stop()
        Assert.Equal(1, meldungen)
        Assert.Empty(Application.OpenForms.OfType(Of Profil)())
    End Sub

    <Theory>
    <InlineData("tabelle_km.xlsx")>
    <InlineData("tabelle_m.xlsx")>
    Public Sub ExcelTableGivesProfileInMetres(ByVal tabelle As String)
        ' A table in kilometres and one in metres must give the same metre rows; afterwards xlapp
        ' is Nothing because Profil quits it.
        Dim p As Profil = Erstelle(New MainForm, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", tabelle))
        Assert.Equal(9, endetabelle)
        Assert.Equal(4, p.zähler)
        Zeile(2, 120, 1000, 2, 20, 1000)
        Zeile(3, 160, 2000, 4, 60, 1000)
        Zeile(4, 131, 3300, -2.2, 31, 1300)
        Assert.Equal(20, p.schwierigkeit, 3)
        Assert.Null(xlapp)
    End Sub
End Class
