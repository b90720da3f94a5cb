' Holds program-wide state as Public module fields that code anywhere in the project can read and
' change. These include a 1001×7 value table, a 10001×3 table, file names, counters and height/km
' pairs with their differences. Six numbered limit pairs come with a colour name for each. A
' helper turns a bitmap into an icon.
Option Strict On
Option Explicit On
Module Module1
    Public zähler As Int32

    '------------------------------------------------------------
    Public werte(1000, 6) As Single
    '------------------------------------------------------------
    Public datei As String = ""
    '------------------------------------------------------------
    Public intervall As Int32
    ''' <summary>
    ''' Dim at module level makes i private to this module, unlike the Public fields around it.
    ''' </summary>
    Dim i As Int32
    '----------------------------------------------------------
    Public anzahlpt As Int32
    '------------------------------------------------------------
    Public höhe1 As Int32
    Public höhe2 As Int32
    Public höhedif As Decimal
    Public km1 As Decimal
    Public km2 As Decimal
    Public kmdif As Decimal
    Public vergleich As Int32
    Public wert As String
    Public abzug As Decimal
    '-------------------------------------------------------------------
    '               Variablen - Formatierung
    '-------------------------------------------------------------------
    Public masseinheit As Single
    Public ueberschrift As String
    '--------------------------------------------------------------------
    '                    Grenzwerte
    '-------------------------------------------------------------------
    Public grenze1a As Int32 = 0 'oberer Wert von...
    Public grenze1b As Int32 = 3 'bis
    ''' <summary>
    ''' The first four pairs run 0–3, 4–6, 7–9 and 10–99, each lower value one above the previous
    ''' upper value, so the integers 0 to 99 are covered without gaps.
    ''' </summary>
    Public grenze2a As Int32 = 4 'oberer Wert von...
    Public grenze2b As Int32 = 6 'bis
    Public grenze3a As Int32 = 7 'oberer Wert von...
    Public grenze3b As Int32 = 9
    Public grenze4a As Int32 = 10 'oberer Wert von...
    Public grenze4b As Int32 = 99
    ''' <summary>
    ''' Pairs 5 and 6 both sit at 99 to 99 and carry the colour "Keine".
    ''' </summary>
    Public grenze5a As Int32 = 99
    Public grenze5b As Int32 = 99
    Public grenze6a As Int32 = 99
    Public grenze6b As Int32 = 99

    ''' <summary>
    ''' Each colour name belongs to the limit pair with the same number.
    ''' </summary>
    Public grenze1farbe As String = "Green"
    Public grenze2farbe As String = "Blue"
    Public grenze3farbe As String = "Yellow"
    Public grenze4farbe As String = "Red"
    Public grenze5farbe As String = "Keine"
    Public grenze6farbe As String = "Keine"
    '-------------------------------------------------------------------------
    Public datei2 As String
    Public farbverlauf As Boolean = False
    Public kmintervall As Int32 = 3
    Public namesteigung As String = ""
    '-----------------------------------------------------------------------
    Public xlswerte(10000, 2) As Single
    ''' <summary>
    ''' With Option Strict On, members cannot be called late-bound on this Object, so it must be
    ''' cast first.
    ''' </summary>
    Public xlapp As Object
    Public endetabelle As Int32
    ''' <summary>
    ''' theBMP must be a Bitmap, or the cast below throws InvalidCastException. The icon takes
    ''' theBMP's own size; newSize is not used.
    ''' </summary>
    Public Function convBMPtoICO(ByVal theBMP As System.Drawing.Image, ByVal newSize As System.Drawing.Size) As System.Drawing.Icon
        Dim retIcon As System.Drawing.Bitmap = CType(theBMP, System.Drawing.Bitmap)
        ' GetHicon creates an unmanaged icon handle, and the Icon returned by FromHandle does not
        ' own it, so disposing the Icon leaves the handle in place.
        Return (System.Drawing.Icon.FromHandle(retIcon.GetHicon))
    End Function
End Module
