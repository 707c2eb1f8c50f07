' Redraws the evaporation-period diffusion chart of a layered component into a new bitmap on
' Grafik_Dunst, and computes the component's U-value and a condensate/evaporation verdict along
' the way. The one method lays out up to 15 layers on an x-axis proportional to each layer's Dicke
' times Mue_Min. It then draws a pressure scale, the saturation-pressure curve from the layer
' boundary temperatures, and the vapour partial-pressure line. It reads the shared Bauteil record
' and the Dampf_Fehler entries, writes Bauteil.UWert, the Bauteilauswertung arrays and the
' Ergebnis fields, and may overwrite Bauteil.Dunst_Temp_Aussen. How many Dampf_Fehler entries are
' set, and whether they form one group or several, decides which solution line is drawn and which
' calculation runs.
#Region "Imports"

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

#End Region  ' Imports

Partial Public Class GlaserControl
    Inherits UserControl

#Region "Grafik Verdunstungsperiode"


    ''' <summary>
    ''' Rebuilds the picture from scratch on each call and reuses nothing drawn earlier. All layout
    ''' follows from the control's current Width and Height and from the Bauteil data, so the method
    ''' can simply be called again after any change to either.
    ''' </summary>
    Private Sub Grafik_Verdunstungsperiode_Aktualisieren()
        ' The Catch below is empty, so any exception ends the method silently. The Dispose calls
        ' at the end are then skipped, and the bitmap attached near the start keeps whatever had
        ' been drawn into it up to that point.
        Try
            ' The picture area is 20 px narrower and 38 px lower than the control. A 900 x 500
            ' control gives an 880 x 462 bitmap, and the worked numbers in the comments below use
            ' that size.
            Grafik_Dunst.Width = Width - 20
            Grafik_Dunst.Height = Height - 38

            'Bitmap für Grafik_Dunst neu initialisieren
            Dim bm_Dunst As New Bitmap(Grafik_Dunst.Width, Grafik_Dunst.Height, PixelFormat.Format32bppArgb)

            'Grafikobjekt aus Bitmap erzeugen
            Dim Grafik As Graphics = Graphics.FromImage(bm_Dunst)
            ' Starts from an opaque white background; a new 32-bit ARGB bitmap is otherwise fully
            ' transparent.
            Grafik.Clear(Color.White)

            'Bitmap der PictureBox zuweisen
            Dim Altes_Bild As Image = Grafik_Dunst.Image
            ' The new bitmap is attached before any drawing happens, and everything drawn later
            ' goes straight into it through Grafik.
            Grafik_Dunst.Image = bm_Dunst
            ' Disposes the replaced image so repeated redraws do not pile up old bitmaps. The
            ' identity check protects the bitmap just assigned. The current bm_Dunst is in turn
            ' disposed by the next call when it is replaced.
            If Altes_Bild IsNot Nothing AndAlso Altes_Bild IsNot bm_Dunst Then Altes_Bild.Dispose()

            'Glättung festlegen
            Select Case VB_Grafik_Qualitaet
                ' Quality 0 favours speed: lines are not antialiased and text is drawn one bit per
                ' pixel. Any value other than 0 or 1 leaves the Graphics defaults as they are.
                Case 0
                    Grafik.CompositingQuality = CompositingQuality.HighSpeed
                    Grafik.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel
                    Grafik.SmoothingMode = SmoothingMode.HighSpeed

                ' Quality 1 switches on antialiased lines, high-quality compositing and
                ' grid-fitted ClearType text.
                Case 1
                    Grafik.CompositingQuality = CompositingQuality.HighQuality
                    Grafik.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                    Grafik.SmoothingMode = SmoothingMode.HighQuality
            End Select

            ' i is a Single but also serves as an array index further down; Visual Basic converts
            ' it to Integer when indexing.
            Dim i As Single
            Dim Dicke_Min As Single
            Dim Druck_Verlust_Min As Single
            Dim Pixel_je_cm As Single
            Dim Rand_Oben As Single
            Dim Rand_Links As Single
            ' Declared Integer, so the midpoint stored in it is rounded to whole pixels. The layer
            ' numbers and both rotated side captions share this vertical position.
            Dim Pixel_Schichten As Integer
            Dim Pixel_Druck_Keller As Single

            ' Captions come from the project resources; only the unit suffixes are literal
            ' strings.
            Dim Beschriftung_Titel As String = My.Resources.Beschriftung_Diffusionsdiagramm_Verdunstungsperiode
            Dim Beschriftung_Dicke As String = My.Resources.Beschriftung_Dicke & ": "
            Dim Beschriftung_Dicke_Einheit As String = " [cm]"
            Dim Beschriftung_U_Wert As String = My.Resources.Beschriftung_U_Wert & ": "
            Dim Beschriftung_U_Wert_Einheit As String = " [W/(m²*K)]"
            Dim Beschriftung_Legende_Saettigung As String = My.Resources.Beschriftung_Saettigungskurve
            Dim Beschriftung_Legende_Dampf As String = My.Resources.Beschriftung_Dampfteildruckkurve

            ' Fonts and pens are created fresh on every call and released together near the end of
            ' the Try block.
            Dim Schrift_Titel As Font = New Font("Arial", 12, FontStyle.Bold)
            Dim Schrift_Schichtdicke As Font = New Font("Arial", 9, FontStyle.Bold)
            Dim Schrift_Legende As Font = New Font("Arial Narrow", 8)
            Dim Schrift_Massstab As Font = New Font("Arial", 7)
            Dim Schrift_Schichten_Nummerierung As Font = New Font("Arial", 7, FontStyle.Bold)
            Dim Schrift_U_Wert As Font = New Font("Arial Narrow", 6)

            'Pens definieren
            Dim Pen_Begrenzungslinie As Pen = New Pen(Color.Gray, 1)
            ' The red 2 px pen draws the saturation-pressure curve and the first legend sample.
            ' The green 2 px pen draws the chosen solution line and the second legend sample.
            Dim Pen_Kondensatloesung As Pen = New Pen(Color.Red, 2)
            Dim Pen_Kante_Rot As Pen = New Pen(Color.Red, 1)
            Dim Pen_Verdunstungsloesung As Pen = New Pen(Color.Green, 2)
            Dim Pen_Kante_Gruen As Pen = New Pen(Color.Green, 1)
            Dim Pen_Dampf_Druck_Rot As Pen = New Pen(Color.Red, 1)
            Dim Pen_Dampf_Druck_Gruen As Pen = New Pen(Color.Green, 1)
            Dim Pen_Saettigungsdruck_Schwarz As Pen = New Pen(Color.Black, 2)
            ' The dotted green pen draws the straight partial-pressure line between inner and
            ' outer air, underneath the solid solution line.
            Pen_Dampf_Druck_Rot.DashStyle = Drawing2D.DashStyle.Dot
            Pen_Dampf_Druck_Gruen.DashStyle = Drawing2D.DashStyle.Dot

            ' The arrays are used from index 1, and index 0 stays unused. Entry k of the x array
            ' is the left edge of layer k, and entry 16 is the right edge of layer 15, so 16
            ' boundaries enclose 15 layers.
            Dim Punkt_Bauteil_Schicht_x(16) As Single      'x Koordinaten der Punkte der Begrengzungen des Bauteils
            Dim Punkt_Schicht_Text_X(16) As Single         'x Koordinaten der Textpositionen Schichtnummer
            Dim Punkt_Bauteil_Schicht_y(2) As Single       'y Koordinaten der Punkte der Begrengzungen des Bauteils

            'Berechnen der Werte
            Pixel_je_cm = 0
            Dicke_Min = 0
            Druck_Verlust_Min = 0
            Rand_Oben = 0
            Rand_Links = 0
            ' Dicke_Min sums the raw thicknesses, and Druck_Verlust_Min sums Dicke times Mue_Min
            ' over all 15 layers. The labels below divide Dicke by 100 for cm and by 10000 for
            ' metres. So Druck_Verlust_Min / 10000 is the x-axis total in metres. Example: layers
            ' of 2000 with Mue_Min 10 and 500 with Mue_Min 100 give 20000 + 50000 = 70000, shown
            ' as 7.0 m.
            For i = 1 To 15
                Dicke_Min = Dicke_Min + Bauteil.Dicke(i)
                Druck_Verlust_Min = Druck_Verlust_Min + (Bauteil.Dicke(i) * Bauteil.Mue_Min(i))
            Next

            'Speichern der Werte
            Dim G_Hoehe_Min As Single = Grafik_Dunst.Height - 80
            ' 300 px on the right are reserved for the legend and result text. A further 35 px
            ' (Rand_Links) are subtracted when the horizontal scale is computed.
            Dim G_Breite_Min As Single = 300
            Rand_Links = 35
            ' Pixels per unit of Dicke times Mue_Min, chosen so the whole component fills the
            ' remaining width. For 880 px and Druck_Verlust_Min 70000 this is (880 - 35 - 300) /
            ' 70000 ≈ 0.00779, so the component spans 545 px. If every layer is empty the divisor
            ' is 0, and the Single division yields a non-finite value instead of raising an error.
            Pixel_je_cm = (Grafik_Dunst.Width - Rand_Links - G_Breite_Min) / Druck_Verlust_Min
            Rand_Oben = 60
            ' Left edge of the legend column at width minus 255. The component ends at 60 + (width
            ' - 335) = width - 275, so the legend starts 20 px to its right. For 880 px that is
            ' 625, against a component edge at 605.
            Pixel_Druck_Keller = Grafik_Dunst.Width - (G_Breite_Min - 45)


            'X-Koordinaten der Punkte der Begrengzungen des Bauteils
            Punkt_Bauteil_Schicht_x(1) = 0 + Rand_Oben
            ' Each boundary is the previous one plus that layer's Dicke times Mue_Min in pixels,
            ' so the widths show diffusion resistance, not geometric thickness. A layer with Dicke
            ' 0 has zero width, and its two boundaries coincide. The chain starts at x = 60, the
            ' value held in Rand_Oben.
            Punkt_Bauteil_Schicht_x(2) = Punkt_Bauteil_Schicht_x(1) + (Bauteil.Dicke(1) * Bauteil.Mue_Min(1)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(3) = Punkt_Bauteil_Schicht_x(2) + (Bauteil.Dicke(2) * Bauteil.Mue_Min(2)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(4) = Punkt_Bauteil_Schicht_x(3) + (Bauteil.Dicke(3) * Bauteil.Mue_Min(3)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(5) = Punkt_Bauteil_Schicht_x(4) + (Bauteil.Dicke(4) * Bauteil.Mue_Min(4)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(6) = Punkt_Bauteil_Schicht_x(5) + (Bauteil.Dicke(5) * Bauteil.Mue_Min(5)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(7) = Punkt_Bauteil_Schicht_x(6) + (Bauteil.Dicke(6) * Bauteil.Mue_Min(6)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(8) = Punkt_Bauteil_Schicht_x(7) + (Bauteil.Dicke(7) * Bauteil.Mue_Min(7)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(9) = Punkt_Bauteil_Schicht_x(8) + (Bauteil.Dicke(8) * Bauteil.Mue_Min(8)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(10) = Punkt_Bauteil_Schicht_x(9) + (Bauteil.Dicke(9) * Bauteil.Mue_Min(9)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(11) = Punkt_Bauteil_Schicht_x(10) + (Bauteil.Dicke(10) * Bauteil.Mue_Min(10)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(12) = Punkt_Bauteil_Schicht_x(11) + (Bauteil.Dicke(11) * Bauteil.Mue_Min(11)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(13) = Punkt_Bauteil_Schicht_x(12) + (Bauteil.Dicke(12) * Bauteil.Mue_Min(12)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(14) = Punkt_Bauteil_Schicht_x(13) + (Bauteil.Dicke(13) * Bauteil.Mue_Min(13)) * Pixel_je_cm
            Punkt_Bauteil_Schicht_x(15) = Punkt_Bauteil_Schicht_x(14) + (Bauteil.Dicke(14) * Bauteil.Mue_Min(14)) * Pixel_je_cm
            ' x(16) ends at 60 plus Druck_Verlust_Min times Pixel_je_cm, the full scaled width.
            ' The axis, the border rectangle, the outer side caption and the outer end of every
            ' pressure line all use this edge.
            Punkt_Bauteil_Schicht_x(16) = Punkt_Bauteil_Schicht_x(15) + (Bauteil.Dicke(15) * Bauteil.Mue_Min(15)) * Pixel_je_cm

            'X-Koordinaten der Text-Positionen der Schicht-Nummerierung
            Punkt_Schicht_Text_X(1) = (Punkt_Bauteil_Schicht_x(1) + Punkt_Bauteil_Schicht_x(2)) / 2
            ' Each layer number is centred horizontally in its layer. Example: boundaries at 60
            ' and 216 give a text position of 138.
            Punkt_Schicht_Text_X(2) = (Punkt_Bauteil_Schicht_x(2) + Punkt_Bauteil_Schicht_x(3)) / 2
            Punkt_Schicht_Text_X(3) = (Punkt_Bauteil_Schicht_x(3) + Punkt_Bauteil_Schicht_x(4)) / 2
            Punkt_Schicht_Text_X(4) = (Punkt_Bauteil_Schicht_x(4) + Punkt_Bauteil_Schicht_x(5)) / 2
            Punkt_Schicht_Text_X(5) = (Punkt_Bauteil_Schicht_x(5) + Punkt_Bauteil_Schicht_x(6)) / 2
            Punkt_Schicht_Text_X(6) = (Punkt_Bauteil_Schicht_x(6) + Punkt_Bauteil_Schicht_x(7)) / 2
            Punkt_Schicht_Text_X(7) = (Punkt_Bauteil_Schicht_x(7) + Punkt_Bauteil_Schicht_x(8)) / 2
            Punkt_Schicht_Text_X(8) = (Punkt_Bauteil_Schicht_x(8) + Punkt_Bauteil_Schicht_x(9)) / 2
            Punkt_Schicht_Text_X(9) = (Punkt_Bauteil_Schicht_x(9) + Punkt_Bauteil_Schicht_x(10)) / 2
            Punkt_Schicht_Text_X(10) = (Punkt_Bauteil_Schicht_x(10) + Punkt_Bauteil_Schicht_x(11)) / 2
            Punkt_Schicht_Text_X(11) = (Punkt_Bauteil_Schicht_x(11) + Punkt_Bauteil_Schicht_x(12)) / 2
            Punkt_Schicht_Text_X(12) = (Punkt_Bauteil_Schicht_x(12) + Punkt_Bauteil_Schicht_x(13)) / 2
            Punkt_Schicht_Text_X(13) = (Punkt_Bauteil_Schicht_x(13) + Punkt_Bauteil_Schicht_x(14)) / 2
            Punkt_Schicht_Text_X(14) = (Punkt_Bauteil_Schicht_x(14) + Punkt_Bauteil_Schicht_x(15)) / 2
            Punkt_Schicht_Text_X(15) = (Punkt_Bauteil_Schicht_x(15) + Punkt_Bauteil_Schicht_x(16)) / 2

            'Y-Koordinaten der Punkte der Begrengzungen des Bauteils
            Punkt_Bauteil_Schicht_y(1) = 0 + Rand_Links
            ' The top edge is at y = 35 (Rand_Links) and the bottom edge is 35 plus G_Hoehe_Min.
            ' With a 462 px high picture, G_Hoehe_Min is 382 and the bottom lies at 417. All
            ' pressures are later plotted upward from this bottom edge.
            Punkt_Bauteil_Schicht_y(2) = 0 + Rand_Links + G_Hoehe_Min

            'Y-Koordinaten der Text-Positionen der Schicht-Nummerierung
            Pixel_Schichten = (Punkt_Bauteil_Schicht_y(1) + Punkt_Bauteil_Schicht_y(2)) / 2

            'Rechteck aus Koordinaten erzeugen
            Dim Rechteck_Schicht_1 As New Rectangle(Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(1) * Bauteil.Mue_Min(1) * Pixel_je_cm, G_Hoehe_Min)
            ' Rectangle takes Integer arguments, so the Single positions and widths are converted
            ' implicitly and rounded to whole pixels. A very thin layer can therefore end up with
            ' a width of 0.
            Dim Rechteck_Schicht_2 As New Rectangle(Punkt_Bauteil_Schicht_x(2), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(2) * Bauteil.Mue_Min(2) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_3 As New Rectangle(Punkt_Bauteil_Schicht_x(3), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(3) * Bauteil.Mue_Min(3) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_4 As New Rectangle(Punkt_Bauteil_Schicht_x(4), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(4) * Bauteil.Mue_Min(4) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_5 As New Rectangle(Punkt_Bauteil_Schicht_x(5), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(5) * Bauteil.Mue_Min(5) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_6 As New Rectangle(Punkt_Bauteil_Schicht_x(6), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(6) * Bauteil.Mue_Min(6) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_7 As New Rectangle(Punkt_Bauteil_Schicht_x(7), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(7) * Bauteil.Mue_Min(7) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_8 As New Rectangle(Punkt_Bauteil_Schicht_x(8), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(8) * Bauteil.Mue_Min(8) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_9 As New Rectangle(Punkt_Bauteil_Schicht_x(9), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(9) * Bauteil.Mue_Min(9) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_10 As New Rectangle(Punkt_Bauteil_Schicht_x(10), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(10) * Bauteil.Mue_Min(10) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_11 As New Rectangle(Punkt_Bauteil_Schicht_x(11), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(11) * Bauteil.Mue_Min(11) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_12 As New Rectangle(Punkt_Bauteil_Schicht_x(12), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(12) * Bauteil.Mue_Min(12) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_13 As New Rectangle(Punkt_Bauteil_Schicht_x(13), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(13) * Bauteil.Mue_Min(13) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_14 As New Rectangle(Punkt_Bauteil_Schicht_x(14), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(14) * Bauteil.Mue_Min(14) * Pixel_je_cm, G_Hoehe_Min)
            Dim Rechteck_Schicht_15 As New Rectangle(Punkt_Bauteil_Schicht_x(15), Punkt_Bauteil_Schicht_y(1), Bauteil.Dicke(15) * Bauteil.Mue_Min(15) * Pixel_je_cm, G_Hoehe_Min)

            ' Outline of the whole component, spanning the same scaled width as all layer
            ' rectangles together.
            Dim Rechteck_Begrenzung As New Rectangle(Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(1), Druck_Verlust_Min * Pixel_je_cm, G_Hoehe_Min)


            'Diagramm zeichnen
            If Dicke_Min > 0 Then
                'Diagrammtitel schreiben
                Grafik.DrawString(Beschriftung_Titel.ToString, Schrift_Titel, Brushes.Black, Punkt_Bauteil_Schicht_x(1), 10)

                'Maßstab darstellen
                Grafik.DrawString("[m] 0", Schrift_Massstab, Brushes.Black, Punkt_Bauteil_Schicht_x(1) - 30, Punkt_Bauteil_Schicht_y(2) + 15)
                Grafik.DrawLine(Pen_Begrenzungslinie, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) + 10, Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) + 10)
                Grafik.DrawLine(Pen_Begrenzungslinie, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) + 5, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) + 15)
                Grafik.DrawLine(Pen_Begrenzungslinie, Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) + 5, Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) + 15)
                ' The right-end label is the total in metres with one decimal; for example, 70000
                ' / 10000 gives 7.0.
                Grafik.DrawString(FormatNumber(Druck_Verlust_Min / 10000, 1), Schrift_Massstab, Brushes.Black, Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) + 15)
                ' The axis caption sits 23 px below the component, under the tick labels.
                Grafik.DrawString(My.Resources.Beschriftung_aequiv_Luftschichtdicke, Schrift_Legende, Brushes.Black, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) + 23)

                'Maßstab intervall
                Dim Mass_Start As Single
                Dim MassEinheit As Single
                Dim LoopTeil As Single

                ' The tick step grows with the total length. Each unit of MassEinheit is half a
                ' metre, so the steps are: 0.5 m up to 10 m, 1 m above 10, 2 m above 20, 5 m above
                ' 30, 10 m above 60, 15 m above 100, 25 m above 150 and 37.5 m above 200. The
                ' checks run in rising order, so the last match wins.
                If Druck_Verlust_Min / 10000 <= 10 Then
                    Mass_Start = 1
                    MassEinheit = 1
                End If
                If Druck_Verlust_Min / 10000 > 10 Then
                    Mass_Start = 2
                    MassEinheit = 2
                End If
                If Druck_Verlust_Min / 10000 > 20 Then
                    Mass_Start = 4
                    MassEinheit = 4
                End If
                If Druck_Verlust_Min / 10000 > 30 Then
                    Mass_Start = 10
                    MassEinheit = 10
                End If
                If Druck_Verlust_Min / 10000 > 60 Then
                    Mass_Start = 20
                    MassEinheit = 20
                End If
                If Druck_Verlust_Min / 10000 > 100 Then
                    Mass_Start = 30
                    MassEinheit = 30
                End If
                If Druck_Verlust_Min / 10000 > 150 Then
                    Mass_Start = 50
                    MassEinheit = 50
                End If
                If Druck_Verlust_Min / 10000 > 200 Then
                    Mass_Start = 75
                    MassEinheit = 75
                End If
                ' Intermediate ticks sit at LoopTeil * 5000 units, which is LoopTeil / 2 metres.
                ' Example: with a 7.0 m total (70000) and step 1, ticks appear at 0.5, 1.0 … 6.5
                ' m. At LoopTeil 14 the total is reached and the loop stops, because the end is
                ' already labelled. The loop limit of 500 caps the ticks at 250 m.
                For LoopTeil = Mass_Start To 500 Step MassEinheit
                    If LoopTeil * 5000 >= Druck_Verlust_Min Then
                        Exit For
                    End If
                    Grafik.DrawLine(Pen_Begrenzungslinie, Punkt_Bauteil_Schicht_x(1) + LoopTeil * 5000 * Pixel_je_cm, Punkt_Bauteil_Schicht_y(2) + 5, Punkt_Bauteil_Schicht_x(1) + LoopTeil * 5000 * Pixel_je_cm, Punkt_Bauteil_Schicht_y(2) + 15)
                    ' The label is the tick's value in metres with one decimal. Its x position is
                    ' x(1) plus the tick's Dicke-times-Mue value times Pixel_je_cm, the same
                    ' mapping used for the layer boundaries.
                    Grafik.DrawString(FormatNumber(LoopTeil * 5000 / 10000, 1), Schrift_Massstab, Brushes.Black, Punkt_Bauteil_Schicht_x(1) + LoopTeil * 5000 * Pixel_je_cm, Punkt_Bauteil_Schicht_y(2) + 15)
                Next

                'Bauteilschichten zeichnen
                If Bauteil.Dicke(1) > 0 Then
                    ' A layer is filled, outlined, numbered and listed only when its Dicke is
                    ' above 0. Empty layers draw nothing, but their legend row stays reserved,
                    ' because each layer index has a fixed row.
                    Dim TextureBrush_f1 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f1, Rechteck_Schicht_1)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_1)
                    ' The -3 offset roughly centres a one-digit number on the layer midpoint; from
                    ' layer 10 on, two-digit numbers use -7.
                    Grafik.DrawString("1", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(1) - 3, Pixel_Schichten)
                    ' With VB_Legende = 1, the layer's Bezeichnung is listed in the legend column
                    ' 12 * (k - 1) px below the top edge: layer 1 at +0 and layer 15 at +168.
                    If VB_Legende = 1 Then Grafik.DrawString("1) " & Bauteil.Bezeichnung(1), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 0)
                End If
                ' Layers 2 to 15 repeat the same pattern, each with its own rectangle, text
                ' position and legend row.
                If Bauteil.Dicke(2) > 0 Then
                    Dim TextureBrush_f2 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f2, Rechteck_Schicht_2)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_2)
                    Grafik.DrawString("2", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(2) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("2) " & Bauteil.Bezeichnung(2), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 12)
                End If
                If Bauteil.Dicke(3) > 0 Then
                    Dim TextureBrush_f3 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f3, Rechteck_Schicht_3)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_3)
                    Grafik.DrawString("3", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(3) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("3) " & Bauteil.Bezeichnung(3), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 24)
                End If
                If Bauteil.Dicke(4) > 0 Then
                    Dim TextureBrush_f4 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f4, Rechteck_Schicht_4)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_4)
                    Grafik.DrawString("4", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(4) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("4) " & Bauteil.Bezeichnung(4), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 36)
                End If
                If Bauteil.Dicke(5) > 0 Then
                    Dim TextureBrush_f5 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f5, Rechteck_Schicht_5)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_5)
                    Grafik.DrawString("5", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(5) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("5) " & Bauteil.Bezeichnung(5), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 48)
                End If
                If Bauteil.Dicke(6) > 0 Then
                    Dim TextureBrush_f6 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f6, Rechteck_Schicht_6)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_6)
                    Grafik.DrawString("6", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(6) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("6) " & Bauteil.Bezeichnung(6), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 60)
                End If
                If Bauteil.Dicke(7) > 0 Then
                    Dim TextureBrush_f7 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f7, Rechteck_Schicht_7)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_7)
                    Grafik.DrawString("7", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(7) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("7) " & Bauteil.Bezeichnung(7), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 72)
                End If
                If Bauteil.Dicke(8) > 0 Then
                    Dim TextureBrush_f8 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f8, Rechteck_Schicht_8)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_8)
                    Grafik.DrawString("8", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(8) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("8) " & Bauteil.Bezeichnung(8), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 84)
                End If
                If Bauteil.Dicke(9) > 0 Then
                    Dim TextureBrush_f9 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f9, Rechteck_Schicht_9)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_9)
                    Grafik.DrawString("9", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(9) - 3, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("9) " & Bauteil.Bezeichnung(9), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 96)
                End If
                If Bauteil.Dicke(10) > 0 Then
                    Dim TextureBrush_f10 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f10, Rechteck_Schicht_10)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_10)
                    ' Wider offset for the two-digit numbers 10 to 15.
                    Grafik.DrawString("10", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(10) - 7, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("10) " & Bauteil.Bezeichnung(10), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 108)
                End If
                If Bauteil.Dicke(11) > 0 Then
                    Dim TextureBrush_f11 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f11, Rechteck_Schicht_11)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_11)
                    Grafik.DrawString("11", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(11) - 7, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("11) " & Bauteil.Bezeichnung(11), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 120)
                End If
                If Bauteil.Dicke(12) > 0 Then
                    Dim TextureBrush_f12 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f12, Rechteck_Schicht_12)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_12)
                    Grafik.DrawString("12", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(12) - 7, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("12) " & Bauteil.Bezeichnung(12), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 132)
                End If
                If Bauteil.Dicke(13) > 0 Then
                    Dim TextureBrush_f13 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f13, Rechteck_Schicht_13)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_13)
                    Grafik.DrawString("13", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(13) - 7, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("13) " & Bauteil.Bezeichnung(13), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 144)
                End If
                If Bauteil.Dicke(14) > 0 Then
                    Dim TextureBrush_f14 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f14, Rechteck_Schicht_14)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_14)
                    Grafik.DrawString("14", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(14) - 7, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("14) " & Bauteil.Bezeichnung(14), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 156)
                End If
                If Bauteil.Dicke(15) > 0 Then
                    Dim TextureBrush_f15 = FunktionHatch(101)
                    Grafik.FillRectangle(TextureBrush_f15, Rechteck_Schicht_15)
                    Grafik.DrawRectangle(Pen_Begrenzungslinie, Rechteck_Schicht_15)
                    Grafik.DrawString("15", Schrift_Schichten_Nummerierung, Brushes.Black, Punkt_Schicht_Text_X(15) - 7, Pixel_Schichten)
                    If VB_Legende = 1 Then Grafik.DrawString("15) " & Bauteil.Bezeichnung(15), Schrift_Legende, Brushes.Black, Pixel_Druck_Keller, Punkt_Bauteil_Schicht_y(1) + 168)
                End If

                'Begrenzungslinie Bauteil zeichnen
                Grafik.DrawRectangle(Pen_Saettigungsdruck_Schwarz, Rechteck_Begrenzung)

                'Symbole für Aussenseite und Innenseite
                Dim Beschriftung_Seite As String = My.Resources.Beschriftung_Innenseite
                ' Both side captions are drawn in gray, turned by 270 degrees and centred 7 px
                ' outside the component at the height of the layer numbers. The inner side is on
                ' the left and the outer side on the right.
                DrawRotatedString(Beschriftung_Seite, Grafik, Schrift_Schichten_Nummerierung, Brushes.DarkGray, Punkt_Bauteil_Schicht_x(1) - 7, Pixel_Schichten, 270, XYPosition.CenterMiddle)
                Beschriftung_Seite = My.Resources.Beschriftung_Aussenseite
                DrawRotatedString(Beschriftung_Seite, Grafik, Schrift_Schichten_Nummerierung, Brushes.DarkGray, Punkt_Bauteil_Schicht_x(16) + 7, Pixel_Schichten, 270, XYPosition.CenterMiddle)

                'U-Wert berechnen
                Bauteil.UWert = 0
                ' U-value = 1 / (RSI + RSE + sum of d / Lambda), with d = Dicke / 10000 in metres.
                ' Layers with Lambda of 0 or less add no resistance. Example: RSI 0.13, RSE 0.04
                ' and one layer of Dicke 2000 (0.2 m) with Lambda 0.04 give 0.13 + 0.04 + 5 =
                ' 5.17, so U ≈ 0.193. The stored value also drives the temperature profile further
                ' down.
                Bauteil.UWert = Bauteil.RSI + Bauteil.RSE
                For i = 1 To 15
                    If Bauteil.Lambda(i) > 0 Then
                        ' Each layer's thermal resistance in m²K/W.
                        Dim UWert_Eintrag As Single = (Bauteil.Dicke(i) / 10000) / Bauteil.Lambda(i)
                        Bauteil.UWert = Bauteil.UWert + UWert_Eintrag
                    End If
                Next
                ' The result text below prints the U-value with three decimals at 192 px below the
                ' top. The total thickness follows as Dicke_Min / 100 in cm, at 12 * 17.3 ≈ 207.6
                ' px below the top; for example, 2500 is shown as 25.0.
                Bauteil.UWert = 1 / Bauteil.UWert

                'U_Wert Beschriftung
                Grafik.DrawString(Beschriftung_U_Wert & FormatNumber(Bauteil.UWert, 3) & Beschriftung_U_Wert_Einheit, Schrift_Schichtdicke, Brushes.Black, Pixel_Druck_Keller + 10, Punkt_Bauteil_Schicht_y(1) + 192)
                'Dickenberechnung
                Grafik.DrawString(Beschriftung_Dicke & FormatNumber(Dicke_Min / 100, 1) & " [cm]", Schrift_Schichtdicke, Brushes.Black, Pixel_Druck_Keller + 10, Punkt_Bauteil_Schicht_y(1) + 12 * 17.3)

                'Legende zeichnen
                Grafik.DrawLine(Pen_Kondensatloesung, Pixel_Druck_Keller + 10, Punkt_Bauteil_Schicht_y(1) + 6 + 228, Pixel_Druck_Keller + 18, Punkt_Bauteil_Schicht_y(1) + 6 + 228)
                Grafik.DrawString(Beschriftung_Legende_Saettigung, Schrift_Legende, Brushes.Black, Pixel_Druck_Keller + 20, Punkt_Bauteil_Schicht_y(1) + 228)
                ' The legend samples are 8 px line stubs placed 6 px below each caption's top, so
                ' they sit at mid-height. Red, for the saturation curve, comes first; green, for
                ' the solution line, comes 12 px lower.
                Grafik.DrawLine(Pen_Verdunstungsloesung, Pixel_Druck_Keller + 10, Punkt_Bauteil_Schicht_y(1) + 6 + 240, Pixel_Druck_Keller + 18, Punkt_Bauteil_Schicht_y(1) + 6 + 240)
                Grafik.DrawString(Beschriftung_Legende_Dampf, Schrift_Legende, Brushes.Black, Pixel_Druck_Keller + 20, Punkt_Bauteil_Schicht_y(1) + 240)

                'Drucklänge und Skalierung bei Funktion ==0 (100Pa-Schritt)
                Dim DruckHoeheMax As Single
                Dim DruckHoeheMin As Single
                Dim Druck_Laenge As Single
                Dim DruckHoeheMass As Single
                Dim Druck_Einheit As Single
                ' Scale type 0 spans 0 to 2500 Pa, and types 1 and 2 span 0 to 4500 Pa, both over
                ' the full component height. Druck_Einheit is pixels per 100 Pa: with G_Hoehe_Min
                ' 382, type 0 gives 15.28 and type 1 gives ≈ 8.49. Any other type leaves both
                ' values at 0, so one tick is drawn, no labels appear and every pressure lands on
                ' the bottom edge.
                If VB_Skalentyp = 0 Then
                    DruckHoeheMax = 2500
                    DruckHoeheMin = 0
                    Druck_Laenge = DruckHoeheMax - DruckHoeheMin
                    DruckHoeheMass = G_Hoehe_Min
                    Druck_Einheit = DruckHoeheMass / 25
                ElseIf VB_Skalentyp = 1 OrElse VB_Skalentyp = 2 Then
                    'Drucklänge und Skalierung bei Funktion ==1 (500Pa-Schritt)
                    DruckHoeheMax = 4500
                    DruckHoeheMin = 0
                    Druck_Laenge = DruckHoeheMax - DruckHoeheMin
                    DruckHoeheMass = G_Hoehe_Min
                    Druck_Einheit = DruckHoeheMass / 45
                End If

                'Sättigungsdruckskala zeichnen
                Grafik.DrawLine(Pen_Kante_Rot, Punkt_Bauteil_Schicht_x(1) - 20, Punkt_Bauteil_Schicht_y(1), Punkt_Bauteil_Schicht_x(1) - 20, Punkt_Bauteil_Schicht_y(2))
                ' A red axis 20 px left of the component gets a tick every 100 Pa, counted
                ' downward from the top edge. i = 0 is the maximum at the top, and i =
                ' Druck_Laenge lands on the bottom edge at 0 Pa. Type 0 gives 26 ticks and types 1
                ' and 2 give 46.
                For i = 0 To Druck_Laenge Step 100
                    Grafik.DrawLine(Pen_Kante_Rot, Punkt_Bauteil_Schicht_x(1) - 22, Punkt_Bauteil_Schicht_y(1) + Druck_Einheit * i / 100, Punkt_Bauteil_Schicht_x(1) - 18, Punkt_Bauteil_Schicht_y(1) + Druck_Einheit * i / 100)
                Next
                If VB_Skalentyp = 0 Then
                    'Sättigungsdruck Beschriftung bei Funktion ==0 (-500Pa)
                    Dim Druck_Beschriftung As String = "[Pa]"
                    ' MeasureString returns each label's width so the label can end 25 px left of
                    ' the component, right-aligned 5 px left of the red axis. The -6 vertical
                    ' offset centres the 7 pt text on its tick, and the unit caption sits 20 px
                    ' above the top edge.
                    Dim Druck_Beschriftung_Platz As SizeF = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 20)
                    Druck_Beschriftung = "2500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6)
                    Druck_Beschriftung = "2000"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    ' Each 500 Pa step spans five 100 Pa units, hence Druck_Einheit * 5, * 10 and
                    ' so on. With 382 px and type 0, the 2000 label sits 76.4 px below the 2500
                    ' label.
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 5)
                    Druck_Beschriftung = "1500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 10)
                    Druck_Beschriftung = "1000"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 15)
                    Druck_Beschriftung = "500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 20)
                    Druck_Beschriftung = "0"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 25)

                ElseIf VB_Skalentyp = 1 OrElse VB_Skalentyp = 2 Then
                    'Sättigungsdruck Beschriftung bei Funktion ==1 (-500Pa)
                    Dim Druck_Beschriftung As String = "[Pa]"
                    Dim Druck_Beschriftung_Platz As SizeF = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 20)
                    ' Same layout as for type 0, with ten labels from 4500 down to 0 in steps of
                    ' 500 Pa.
                    Druck_Beschriftung = "4500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6)
                    Druck_Beschriftung = "4000"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 5)
                    Druck_Beschriftung = "3500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 10)
                    Druck_Beschriftung = "3000"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 15)
                    Druck_Beschriftung = "2500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 20)
                    Druck_Beschriftung = "2000"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 25)
                    Druck_Beschriftung = "1500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 30)
                    Druck_Beschriftung = "1000"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 35)
                    Druck_Beschriftung = "500"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 40)
                    Druck_Beschriftung = "0"
                    Druck_Beschriftung_Platz = Grafik.MeasureString(Druck_Beschriftung, Schrift_Schichten_Nummerierung)
                    Grafik.DrawString(Druck_Beschriftung, Schrift_Schichten_Nummerierung, Brushes.Red, Punkt_Bauteil_Schicht_x(1) - 25 - Druck_Beschriftung_Platz.Width, Punkt_Bauteil_Schicht_y(1) - 6 + Druck_Einheit * 45)
                End If

                '-------------------------------------------------------------------------
                'Drücke und Temperaturen
                '-------------------------------------------------------------------------

                Dim A(15), B(15) As Single
                ' From here on Druck_Einheit is pixels per Pa; for type 0 at 382 px that is
                ' 0.1528. A pressure p is plotted at y(2) - p * Druck_Einheit, so 1000 Pa lies
                ' 152.8 px above the bottom edge. This division must stay after the scale drawing,
                ' which works in 100 Pa steps.
                Druck_Einheit /= 100
                Dim Temp_Druck_Dach As Single         'Druck außen       [Pa]
                ' Outer partial pressure: the outer relative humidity in percent times
                ' Wert_DampfDruck at the outer temperature as it stands on entry, before the
                ' possible replacement just below. It later serves as pw_e, the outer vapour
                ' pressure for the evaporation flows.
                Temp_Druck_Dach = Bauteil.Dunst_Feucht_Aussen / 100 * Wert_DampfDruck(Bauteil.Dunst_Temp_Aussen)
                ' When Dunst_Temp_Dach_Ja is -1 or 1, the outer temperature in Bauteil is
                ' overwritten with Dunst_Temp_Dach. The change stays in the shared record, so
                ' every later step, and any later call, sees the replaced value. Temp_Druck_Dach
                ' above therefore has to be computed before this assignment.
                If Bauteil.Dunst_Temp_Dach_Ja = -1 Or Bauteil.Dunst_Temp_Dach_Ja = 1 Then
                    Bauteil.Dunst_Temp_Aussen = Bauteil.Dunst_Temp_Dach
                End If
                Dim Druck_Aussen As Single         'Druck außen       [Pa]
                ' Uses the possibly replaced outer temperature, so with the substitution active
                ' this value can differ from Temp_Druck_Dach, although both use
                ' Dunst_Feucht_Aussen.
                Druck_Aussen = Bauteil.Dunst_Feucht_Aussen / 100 * Wert_DampfDruck(Bauteil.Dunst_Temp_Aussen)
                Dim Druck_Innen As Single          'Druck innen       [Pa]
                ' Inner partial pressure; for example, 50 % of a Wert_DampfDruck result of 2340
                ' gives 1170 Pa. Druck_Innen and Druck_Aussen are the end points of the dotted
                ' line drawn next. That line is straight because the x-axis is scaled by diffusion
                ' resistance.
                Druck_Innen = Bauteil.Dunst_Feucht_Innen / 100 * Wert_DampfDruck(Bauteil.Dunst_Temp_Innen)

                B(1) = Bauteil.Dicke(1) * Bauteil.Mue_Min(1) / 10000
                B(2) = Bauteil.Dicke(2) * Bauteil.Mue_Min(2) / 10000
                B(3) = Bauteil.Dicke(3) * Bauteil.Mue_Min(3) / 10000
                B(4) = Bauteil.Dicke(4) * Bauteil.Mue_Min(4) / 10000
                B(5) = Bauteil.Dicke(5) * Bauteil.Mue_Min(5) / 10000
                B(6) = Bauteil.Dicke(6) * Bauteil.Mue_Min(6) / 10000
                B(7) = Bauteil.Dicke(7) * Bauteil.Mue_Min(7) / 10000
                B(8) = Bauteil.Dicke(8) * Bauteil.Mue_Min(8) / 10000
                B(9) = Bauteil.Dicke(9) * Bauteil.Mue_Min(9) / 10000
                B(10) = Bauteil.Dicke(10) * Bauteil.Mue_Min(10) / 10000
                B(11) = Bauteil.Dicke(11) * Bauteil.Mue_Min(11) / 10000
                B(12) = Bauteil.Dicke(12) * Bauteil.Mue_Min(12) / 10000
                B(13) = Bauteil.Dicke(13) * Bauteil.Mue_Min(13) / 10000
                B(14) = Bauteil.Dicke(14) * Bauteil.Mue_Min(14) / 10000
                B(15) = Bauteil.Dicke(15) * Bauteil.Mue_Min(15) / 10000

                B(0) = B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9) + B(10) + B(11) + B(12) + B(13) + B(14) + B(15)
                A(1) = B(0) - B(1)
                A(2) = B(0) - (B(1) + B(2))
                A(3) = B(0) - (B(1) + B(2) + B(3))
                A(4) = B(0) - (B(1) + B(2) + B(3) + B(4))
                A(5) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5))
                A(6) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5))
                A(7) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6))
                A(8) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7))
                A(9) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8))
                A(10) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9))
                A(11) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9) + B(10))
                A(12) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9) + B(10) + B(11))
                A(13) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9) + B(10) + B(11) + B(12))
                A(14) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9) + B(10) + B(11) + B(12) + B(13))
                A(15) = B(0) - (B(1) + B(2) + B(3) + B(4) + B(5) + B(6) + B(7) + B(8) + B(9) + B(10) + B(11) + B(12) + B(13) + B(14))

                'Druckverlaufskala zeichnen
                Grafik.DrawLine(Pen_Dampf_Druck_Gruen, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) - (Druck_Innen * Druck_Einheit), Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) - (Druck_Aussen * Druck_Einheit))

                Dim Temp_Diff As Single               'Temperaturunterschied [K]
                ' Difference between the inner air temperature and the possibly replaced outer
                ' one.
                Temp_Diff = Bauteil.Dunst_Temp_Innen - Bauteil.Dunst_Temp_Aussen
                Dim Temp_Differenz As Single           'Temperaturdifferenz
                ' Heat flux q = U * ΔT; for example, 0.193 * (20 - (-10)) ≈ 5.79. Subtracting q
                ' times the resistances passed so far from the inner temperature gives the
                ' temperature at any boundary.
                Temp_Differenz = Bauteil.UWert * Temp_Diff


                'Dampfdruck innen berechnen
                Bauteilauswertung.Dampf_Dunst(0) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen)
                Bauteilauswertung.Dampf_Dunst(17) = Wert_DampfDruck(Bauteil.Dunst_Temp_Aussen)
                ' Inner surface temperature Ti - q * RSI; for example, 20 - 5.79 * 0.13 ≈ 19.25.
                Bauteilauswertung.Dampf_Dunst(1) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * Bauteil.RSI))

                ' Each layer block stores its resistance Dicke / 10000 / Lambda in
                ' Bauteilauswertung.Lambda(k). It then finds the temperature at the layer's outer
                ' boundary from RSI plus all resistances up to k, and draws the red curve segment
                ' across the layer. The blocks must run in order from 1 to 15, because each sum
                ' reads entries written by the earlier blocks.
                If Bauteil.Dicke(1) > 0 Then
                    'Lambda(1) berechnen
                    Bauteilauswertung.Lambda(1) = Bauteil.Dicke(1) / 10000 / Bauteil.Lambda(1)
                    'Temperatur_K_Druck(2) berechnen
                    Bauteilauswertung.Dampf_Dunst(2) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(1) * Druck_Einheit), Punkt_Bauteil_Schicht_x(2), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(2) * Druck_Einheit))
                    'Sättingungsdruckkurve zeichnen
                    Dim Druck_S_y(4) As Single
                    ' The bend in the 20 px margin left of the component shows the drop from the
                    ' value at the inner air temperature to that at the inner surface. The middle
                    ' points lie at 3/6 and 5/6 of the vertical drop, at x - 14 and x - 8.
                    ' Example: 100 at the air and 160 at the surface give 130 and 150, so the
                    ' curve falls steeply first and then flattens.
                    Druck_S_y(1) = Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(0) * Druck_Einheit)
                    Druck_S_y(4) = Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(1) * Druck_Einheit)
                    Druck_S_y(2) = Druck_S_y(1) + ((Druck_S_y(4) - Druck_S_y(1)) / 6 * 3)
                    Druck_S_y(3) = Druck_S_y(1) + ((Druck_S_y(4) - Druck_S_y(1)) / 6 * 5)
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(1) - 20, Druck_S_y(1), Punkt_Bauteil_Schicht_x(1) - 14, Druck_S_y(2))
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(1) - 14, Druck_S_y(2), Punkt_Bauteil_Schicht_x(1) - 8, Druck_S_y(3))
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(1) - 8, Druck_S_y(3), Punkt_Bauteil_Schicht_x(1), Druck_S_y(4))
                Else
                    ' An empty layer passes the previous boundary value on and adds zero
                    ' resistance, so the later sums continue as if the layer were absent. For
                    ' layer 1 this also leaves out the margin bend.
                    Bauteilauswertung.Dampf_Dunst(2) = Bauteilauswertung.Dampf_Dunst(1)
                    Bauteilauswertung.Lambda(1) = 0
                End If

                If Bauteil.Dicke(2) > 0 Then
                    'Lambda(2) berechnen
                    Bauteilauswertung.Lambda(2) = Bauteil.Dicke(2) / 10000 / Bauteil.Lambda(2)
                    'Temperatur_K_Druck(3) berechnen
                    Bauteilauswertung.Dampf_Dunst(3) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(2), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(2) * Druck_Einheit), Punkt_Bauteil_Schicht_x(3), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(3) * Druck_Einheit))
                Else
                    ' Same pass-through for an empty second layer; no segment is needed because
                    ' the layer has zero width.
                    Bauteilauswertung.Dampf_Dunst(3) = Bauteilauswertung.Dampf_Dunst(2)
                    Bauteilauswertung.Lambda(2) = 0
                End If
                If Bauteil.Dicke(3) > 0 Then
                    'Lambda(3) berechnen
                    Bauteilauswertung.Lambda(3) = Bauteil.Dicke(3) / 10000 / Bauteil.Lambda(3)
                    'Temperatur_K_Druck(4) berechnen
                    Bauteilauswertung.Dampf_Dunst(4) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(3), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(3) * Druck_Einheit), Punkt_Bauteil_Schicht_x(4), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(4) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(4) = Bauteilauswertung.Dampf_Dunst(3)
                    Bauteilauswertung.Lambda(3) = 0
                End If
                If Bauteil.Dicke(4) > 0 Then
                    'Lambda(4) berechnen
                    Bauteilauswertung.Lambda(4) = Bauteil.Dicke(4) / 10000 / Bauteil.Lambda(4)
                    'Temperatur_K_Druck(5) berechnen
                    Bauteilauswertung.Dampf_Dunst(5) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(4), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(4) * Druck_Einheit), Punkt_Bauteil_Schicht_x(5), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(5) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(5) = Bauteilauswertung.Dampf_Dunst(4)
                    Bauteilauswertung.Lambda(4) = 0
                End If
                If Bauteil.Dicke(5) > 0 Then
                    'Lambda(5) berechnen
                    Bauteilauswertung.Lambda(5) = Bauteil.Dicke(5) / 10000 / Bauteil.Lambda(5)
                    'Temperatur_K_Druck(6) berechnen
                    Bauteilauswertung.Dampf_Dunst(6) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(5), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(5) * Druck_Einheit), Punkt_Bauteil_Schicht_x(6), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(6) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(6) = Bauteilauswertung.Dampf_Dunst(5)
                    Bauteilauswertung.Lambda(5) = 0
                End If
                If Bauteil.Dicke(6) > 0 Then
                    'Lambda(6) berechnen
                    Bauteilauswertung.Lambda(6) = Bauteil.Dicke(6) / 10000 / Bauteil.Lambda(6)
                    'Temperatur_K_Druck(7) berechnen
                    Bauteilauswertung.Dampf_Dunst(7) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(6), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(6) * Druck_Einheit), Punkt_Bauteil_Schicht_x(7), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(7) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(7) = Bauteilauswertung.Dampf_Dunst(6)
                    Bauteilauswertung.Lambda(6) = 0
                End If
                If Bauteil.Dicke(7) > 0 Then
                    'Lambda(7) berechnen
                    Bauteilauswertung.Lambda(7) = Bauteil.Dicke(7) / 10000 / Bauteil.Lambda(7)
                    'Temperatur_K_Druck(8) berechnen
                    Bauteilauswertung.Dampf_Dunst(8) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(7), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(7) * Druck_Einheit), Punkt_Bauteil_Schicht_x(8), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(8) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(8) = Bauteilauswertung.Dampf_Dunst(7)
                    Bauteilauswertung.Lambda(7) = 0
                End If
                If Bauteil.Dicke(8) > 0 Then
                    'Lambda(8) berechnen
                    Bauteilauswertung.Lambda(8) = Bauteil.Dicke(8) / 10000 / Bauteil.Lambda(8)
                    'Temperatur_K_Druck(9) berechnen
                    Bauteilauswertung.Dampf_Dunst(9) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(8), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(8) * Druck_Einheit), Punkt_Bauteil_Schicht_x(9), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(9) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(9) = Bauteilauswertung.Dampf_Dunst(8)
                    Bauteilauswertung.Lambda(8) = 0
                End If
                If Bauteil.Dicke(9) > 0 Then
                    'Lambda(9) berechnen
                    Bauteilauswertung.Lambda(9) = Bauteil.Dicke(9) / 10000 / Bauteil.Lambda(9)
                    'Temperatur_K_Druck(10) berechnen
                    Bauteilauswertung.Dampf_Dunst(10) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(9), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(9) * Druck_Einheit), Punkt_Bauteil_Schicht_x(10), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(10) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(10) = Bauteilauswertung.Dampf_Dunst(9)
                    Bauteilauswertung.Lambda(9) = 0
                End If
                If Bauteil.Dicke(10) > 0 Then
                    'Lambda(10) berechnen
                    Bauteilauswertung.Lambda(10) = Bauteil.Dicke(10) / 10000 / Bauteil.Lambda(10)
                    'Temperatur_K_Druck(11) berechnen
                    Bauteilauswertung.Dampf_Dunst(11) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(10), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(10) * Druck_Einheit), Punkt_Bauteil_Schicht_x(11), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(11) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(11) = Bauteilauswertung.Dampf_Dunst(10)
                    Bauteilauswertung.Lambda(10) = 0
                End If
                If Bauteil.Dicke(11) > 0 Then
                    'Lambda(11) berechnen
                    Bauteilauswertung.Lambda(11) = Bauteil.Dicke(11) / 10000 / Bauteil.Lambda(11)
                    'Temperatur_K_Druck(12) berechnen
                    Bauteilauswertung.Dampf_Dunst(12) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(11), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(11) * Druck_Einheit), Punkt_Bauteil_Schicht_x(12), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(12) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(12) = Bauteilauswertung.Dampf_Dunst(11)
                    Bauteilauswertung.Lambda(11) = 0
                End If
                If Bauteil.Dicke(12) > 0 Then
                    'Lambda(12) berechnen
                    Bauteilauswertung.Lambda(12) = Bauteil.Dicke(12) / 10000 / Bauteil.Lambda(12)
                    'Temperatur_K_Druck(13) berechnen
                    Bauteilauswertung.Dampf_Dunst(13) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(12), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(12) * Druck_Einheit), Punkt_Bauteil_Schicht_x(13), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(13) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(13) = Bauteilauswertung.Dampf_Dunst(12)
                    Bauteilauswertung.Lambda(12) = 0
                End If
                If Bauteil.Dicke(13) > 0 Then
                    'Lambda(13) berechnen
                    Bauteilauswertung.Lambda(13) = Bauteil.Dicke(13) / 10000 / Bauteil.Lambda(13)
                    'Temperatur_K_Druck(14) berechnen
                    Bauteilauswertung.Dampf_Dunst(14) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(13), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(13) * Druck_Einheit), Punkt_Bauteil_Schicht_x(14), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(14) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(14) = Bauteilauswertung.Dampf_Dunst(13)
                    Bauteilauswertung.Lambda(13) = 0
                End If
                If Bauteil.Dicke(14) > 0 Then
                    'Lambda(14) berechnen
                    Bauteilauswertung.Lambda(14) = Bauteil.Dicke(14) / 10000 / Bauteil.Lambda(14)
                    'Temperatur_K_Druck(15) berechnen
                    Bauteilauswertung.Dampf_Dunst(15) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13) + Bauteilauswertung.Lambda(14))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(14), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(14) * Druck_Einheit), Punkt_Bauteil_Schicht_x(15), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(15) * Druck_Einheit))
                Else
                    Bauteilauswertung.Dampf_Dunst(15) = Bauteilauswertung.Dampf_Dunst(14)
                    Bauteilauswertung.Lambda(14) = 0
                End If
                If Bauteil.Dicke(15) > 0 Then
                    'Lambda(15) berechnen
                    Bauteilauswertung.Lambda(15) = Bauteil.Dicke(15) / 10000 / Bauteil.Lambda(15)
                    'Temperatur_K_Druck(16) berechnen
                    Bauteilauswertung.Dampf_Dunst(16) = Wert_DampfDruck(Bauteil.Dunst_Temp_Innen - (Temp_Differenz * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13) + Bauteilauswertung.Lambda(14) + Bauteilauswertung.Lambda(15))))
                    'DampfDruck Strich zeichnen
                    Grafik.DrawLine(Pen_Kondensatloesung, Punkt_Bauteil_Schicht_x(15), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(15) * Druck_Einheit), Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(16) * Druck_Einheit))
                Else
                    ' For an empty last layer, Dampf_Dunst(16), the outer surface value, equals
                    ' the previous boundary.
                    Bauteilauswertung.Dampf_Dunst(16) = Bauteilauswertung.Dampf_Dunst(15)
                    Bauteilauswertung.Lambda(15) = 0
                End If

                'Summenabfrage gibt aus, ob Kondensat vorhanden ist oder nicht, 0=kein, 1=Kondensat
                Dim Summe_Fehler As Single = 0
                ' Dampf_Fehler(0..15) is read as one entry per boundary. Entry i refers to the
                ' boundary at x(i + 1) and to Dampf_Dunst(i + 1), and a value of 1 marks a plane
                ' that the solution treats as saturated. The sum selects the case below.
                For i = 0 To 15
                    Summe_Fehler = Summe_Fehler + Dampf_Fehler(i)
                Next

                'Funktion richtet sich nach Summe_Fehler aus (Kondensat vorhanden ja/nein und Kondensatmenge gibt aus ganz spezifischen Fall)
                Select Case Summe_Fehler

                    ' No flagged plane (case a): the solution is the straight line from inner to
                    ' outer partial pressure, drawn solid over the dotted one. A sum that fits
                    ' none of the cases, such as a value between 0 and 1 or below 0, draws no
                    ' solution line and leaves Ergebnis unchanged.
                    Case 0
                        '0------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        'Grenzfall, es fällt kein Kondensat aus, die gesamte Konstruktion ist frei von Kondensat -------------------------------------------------------------------------------
                        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        'Kondensatlösung zeichnen
                        Grafik.DrawLine(Pen_Verdunstungsloesung, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) - (Druck_Innen * Druck_Einheit), Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) - (Druck_Aussen * Druck_Einheit))

                        Ergebnis.Fall = My.Resources.Beschriftung_Fall_a

                        ' All six amounts are reset to 0, so values from an earlier call that had
                        ' condensate do not remain.
                        Ergebnis.Tauwasser_gi = 0
                        Ergebnis.Tauwasser_ge = 0
                        Ergebnis.Tauwasser_m_W_T = 0

                        Ergebnis.Verdunstung_gi = 0
                        Ergebnis.Verdunstung_ge = 0
                        Ergebnis.Verdunstung_m_W_V = 0

                        Ergebnis.Ergebnis = My.Resources.Beschriftung_Erfuellt

                    ' Exactly one flagged plane (case b): the solution bends at that plane's
                    ' saturation value. The amounts follow from the flows into and out of the
                    ' plane and are judged by the same rule used in the later cases.
                    Case 1
                        '1------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        'es fällt 1 nicht verdampfbares Tauwasserereignis aus ------------------------------------------------------
                        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        'Position von Fehler herausfinden und Position speichern
                        Dim Drucklinie_k As Single
                        Dim K_Position As Single
                        Dim Drucklinie_h As Single
                        ' Without Exit For, the loop keeps the last index whose entry equals 1;
                        ' with a single such entry, that is the plane.
                        For i = 0 To 15
                            If (Dampf_Fehler(i) = 1) Then
                                K_Position = Punkt_Bauteil_Schicht_x(i + 1)
                                Drucklinie_k = i
                                Drucklinie_h = i
                            End If
                        Next

                        'Drücke in Sättigung / Kondensatlösungen zeichnen
                        Grafik.DrawLine(Pen_Verdunstungsloesung, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) - (Druck_Innen * Druck_Einheit), K_Position, Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1) * Druck_Einheit))
                        Grafik.DrawLine(Pen_Verdunstungsloesung, K_Position, Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1) * Druck_Einheit), Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) - (Druck_Aussen * Druck_Einheit))

                        'Schatten Sättigungszone zeichnen          
                        Dim Rechteck_Saettigung_1 As New Rectangle(K_Position, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                        ' Two 20 px strips on either side of the plane are filled with the brushes
                        ' FunktionHatch returns for 102 (right of the plane) and 103 (left of it).
                        Dim SaettigungTextureBrush_S1 = FunktionHatch(102)
                        Grafik.FillRectangle(SaettigungTextureBrush_S1, Rechteck_Saettigung_1)
                        Dim Rechteck_Saettigung_2 As New Rectangle(K_Position - 20, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                        Dim SaettigungTextureBrush_S2 = FunktionHatch(103)
                        Grafik.FillRectangle(SaettigungTextureBrush_S2, Rechteck_Saettigung_2)

                        'Bestimmung der relevanten Parameter
                        Dim pi, pe, psw_k, p_k, pw, pw_e As Single 'Drücke innen, aussen, Sättigung
                        ' pi, pe and psw_k come from the Berechnung_Druck_* members and feed the
                        ' condensation-period flows. p_k, pw and pw_e were computed above and feed
                        ' the evaporation flows: the saturation value at the plane, the inner
                        ' partial pressure, and the outer partial pressure at the entry outer
                        ' temperature.
                        pi = Berechnung_Druck_Pi
                        pe = Berechnung_Druck_Pe
                        psw_k = Berechnung_Druck_Psw(Drucklinie_k)
                        p_k = Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1)
                        pw = Druck_Innen
                        pw_e = Temp_Druck_Dach

                        'Berechnung s_d1
                        Dim s_d1, s_d2 As Single
                        ' s_d1 sums Dicke / 10000 * Mue_Min over layers 1 to k, which lie inside
                        ' the plane at x(k + 1). s_d2 sums Dicke / 10000 * Mue_Max over layers k +
                        ' 1 to 15. If k = 0, the first loop does not run, s_d1 stays 0, and the
                        ' Single divisions below give non-finite values.
                        s_d1 = 0
                        Dim Loop_1 As Single
                        For Loop_1 = 1 To Drucklinie_k
                            s_d1 = s_d1 + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Min(Loop_1))
                        Next
                        s_d2 = 0
                        For Loop_1 = Drucklinie_k + 1 To 15
                            s_d2 = s_d2 + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Max(Loop_1))
                        Next

                        'Umrechnung s_d
                        Dim s_d1r, s_d2r As Single
                        ' Both sums are scaled by the same factor of 1500000 before they divide
                        ' the pressure differences.
                        s_d1r = s_d1 * 1500000.0
                        s_d2r = s_d2 * 1500000.0

                        'Massenstromstärken Tauperiode
                        Dim gi, ge As Single
                        ' gi is the flow from the inner side to the plane: the pressure difference
                        ' over its scaled resistance, times 1000. Example: pi 1170, psw_k 400 and
                        ' s_d1 0.5 give 770 / 750000 * 1000 ≈ 1.027.
                        gi = (pi - psw_k) / s_d1r * 1000
                        ' ge is the flow from the plane to the outside. Example: psw_k 400, pe 300
                        ' and s_d2 2 give 100 / 3000000 * 1000 ≈ 0.033.
                        ge = (psw_k - pe) / s_d2r * 1000

                        'Berechnung der Tauwassermenge
                        Dim g_T, m_W_T As Single
                        ' Condensate collects as inflow minus outflow over Tau_Dauer. With the
                        ' example values and Tau_Dauer 1440, this gives 1440 * 0.994 ≈ 1430, so
                        ' m_W_T ≈ 1.43. If the outflow exceeds the inflow, the amount is negative.
                        g_T = Bauteil.Tau_Dauer * (gi - ge)
                        m_W_T = g_T / 1000

                        'Berechnung der Massenstromstärken für Verdunstung
                        Dim s_d1v, s_d2v, gv_i, gv_e As Single
                        s_d1v = s_d1 * 1500000.0
                        s_d2v = s_d2 * 1500000.0
                        ' Evaporation leaves the plane in both directions: inward with p_k - pw
                        ' over s_d1v, and outward with p_k - pw_e over s_d2v. s_d1v and s_d2v
                        ' equal s_d1r and s_d2r.
                        gv_i = (p_k - pw) / s_d1v * 1000
                        gv_e = (p_k - pw_e) / s_d2v * 1000

                        'Verdunstungsmenge
                        Dim g_V, m_W_V As Single
                        ' The two rates add up over Dunst_Dauer; for example, gv_i 0.2 and gv_e
                        ' 0.3 with Dunst_Dauer 2160 give g_V = 1080 and m_W_V = 1.08.
                        g_V = Bauteil.Dunst_Dauer * (gv_i + gv_e)
                        m_W_V = g_V / 1000

                        Ergebnis.Fall = My.Resources.Beschriftung_Fall_b

                        ' Ergebnis keeps the individual condensation flows gi and ge, not their
                        ' difference, next to both evaporation rates and the two amounts.
                        Ergebnis.Tauwasser_gi = gi
                        Ergebnis.Tauwasser_ge = ge
                        Ergebnis.Tauwasser_m_W_T = m_W_T

                        Ergebnis.Verdunstung_gi = gv_i
                        Ergebnis.Verdunstung_ge = gv_e
                        Ergebnis.Verdunstung_m_W_V = m_W_V

                        'Bewertung der anfallenden Kondensatmengen
                        If Ergebnis.Tauwasser_m_W_T > 0.5 Or Ergebnis.Tauwasser_m_W_T > Ergebnis.Verdunstung_m_W_V Then
                            ' The verdict is "not met" when the condensate exceeds 0.5 or exceeds
                            ' what can evaporate. With the example, 1.43 fails on the first test
                            ' whatever m_W_V is.
                            Ergebnis.Ergebnis = My.Resources.Beschriftung_Nicht_Erfuellt
                        Else
                            Ergebnis.Ergebnis = My.Resources.Beschriftung_Erfuellt
                        End If


                    ' Two or more flagged planes: K is the first flagged index and H the last. The
                    ' number of separate groups of flags decides between case d (one group) and
                    ' case c (several).
                    Case Is > 1
                        '2------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        'es fällt mehr als 1 nicht verdampfbares Tauwasserereignis in Variante Schicht LS immer vorhanden in der ersten Schicht ----------
                        '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------
                        'Position von Fehler herausfinden und Position speichern
                        Dim Drucklinie_k As Single
                        Dim K_Position As Single
                        For i = 0 To 15
                            If (Dampf_Fehler(i) = 1) Then
                                K_Position = Punkt_Bauteil_Schicht_x(i + 1)
                                Drucklinie_k = i
                                ' Leaving at the first hit makes K the innermost flagged plane.
                                ' The next loop runs to the end, so H becomes the outermost.
                                Exit For
                            End If
                        Next
                        Dim Drucklinie_h As Single
                        Dim H_Position As Single
                        For i = 0 To 15
                            If (Dampf_Fehler(i) = 1) Then
                                H_Position = Punkt_Bauteil_Schicht_x(i + 1)
                                Drucklinie_h = i

                            End If
                        Next

                        'Überprüfung der Anzahl von Sättigungssegmenten
                        'anzssaett=1 ... Fehler in der ersten Schicht und ein Fehler dahinter (2 Fehler sind nicht möglich, da z Bsp. 3 => verdampfbar wird), eigentlich 3 und mehr möglich
                        Dim anzssaett As Single = 0

                        ' anzssaett counts groups of consecutive flags. Each index from 1 to 15
                        ' that is set while its predecessor is clear starts a group; a group at
                        ' index 0 counts only if index 1 is also set. Examples: flags 3 and 4 give
                        ' 1; 0 and 5 give 1; 3, 4 and 8 give 2; 0, 1 and 8 give 2. A count of 0
                        ' matches no case, and then nothing is drawn or stored.
                        If Dampf_Fehler(0) = 1 And Dampf_Fehler(1) = 1 Then
                            anzssaett = anzssaett + 1
                        End If

                        For i = 1 To 15
                            If Dampf_Fehler(i) = 1 And Dampf_Fehler(i - 1) = 0 Then
                                anzssaett = anzssaett + 1
                            End If
                        Next

                        Select Case anzssaett

                            ' One group (case d): the solution line passes through a single point
                            ' midway between the first and last flagged planes, in both position
                            ' and saturation value. Both planes get the hatched strips.
                            Case 1
                                'Position zw richtet ein die Sättigungszone auf Werte aus
                                Dim pos_zwx As Single
                                Dim druckpkt_zw As Single

                                pos_zwx = K_Position + ((H_Position - K_Position) / 2)
                                ' Example: planes at x 200 and 260 with saturation values of 600
                                ' and 500 Pa give the point (230, 550 Pa).
                                druckpkt_zw = Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1) + ((Bauteilauswertung.Dampf_Dunst(Drucklinie_h + 1) - Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1)) / 2)
                                Grafik.DrawLine(Pen_Verdunstungsloesung, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) - (Druck_Innen * Druck_Einheit), pos_zwx, Punkt_Bauteil_Schicht_y(2) - (druckpkt_zw * Druck_Einheit))
                                Grafik.DrawLine(Pen_Verdunstungsloesung, pos_zwx, Punkt_Bauteil_Schicht_y(2) - (druckpkt_zw * Druck_Einheit), Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) - (Druck_Aussen * Druck_Einheit))

                                'Schatten Sättigungszone zeichnen          
                                Dim Rechteck_Saettigung_1 As New Rectangle(K_Position, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_S1 = FunktionHatch(102)
                                Grafik.FillRectangle(SaettigungTextureBrush_S1, Rechteck_Saettigung_1)
                                Dim Rechteck_Saettigung_2 As New Rectangle(K_Position - 20, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_S2 = FunktionHatch(103)
                                Grafik.FillRectangle(SaettigungTextureBrush_S2, Rechteck_Saettigung_2)
                                'Schatten Sättigungszone zeichnen          
                                Dim Rechteck_Saettigung_zw1 As New Rectangle(H_Position, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_zw1 = FunktionHatch(102)
                                Grafik.FillRectangle(SaettigungTextureBrush_zw1, Rechteck_Saettigung_zw1)
                                Dim Rechteck_Saettigung_zw2 As New Rectangle(H_Position - 20, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_zw2 = FunktionHatch(103)
                                Grafik.FillRectangle(SaettigungTextureBrush_zw2, Rechteck_Saettigung_zw2)


                                'Bestimmung der relevanten Parameter
                                Dim pi, pe, psw_k, psw_h, p_k, pw, pw_e As Single 'Drücke innen, aussen, Sättigung
                                pi = Berechnung_Druck_Pi
                                pe = Berechnung_Druck_Pe
                                psw_k = Berechnung_Druck_Psw(Drucklinie_k)
                                ' psw_h at the last plane drives the outward flow, while p_k and
                                ' the resistance split stay at the first plane K, so s_d2 below
                                ' still starts after layer K.
                                psw_h = Berechnung_Druck_Psw(Drucklinie_h)
                                p_k = Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1)
                                pw = Druck_Innen
                                pw_e = Temp_Druck_Dach

                                'Berechnung s_d1
                                Dim s_d1, s_d2 As Single
                                s_d1 = 0
                                Dim Loop_1 As Single
                                For Loop_1 = 1 To Drucklinie_k
                                    s_d1 = s_d1 + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Min(Loop_1))
                                Next

                                s_d2 = 0
                                For Loop_1 = Drucklinie_k + 1 To 15
                                    s_d2 = s_d2 + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Max(Loop_1))
                                Next

                                'Umrechnung s_d
                                Dim s_d1r, s_d2r As Single
                                s_d1r = s_d1 * 1500000.0
                                s_d2r = s_d2 * 1500000.0

                                'Massenstromstärken Tauperiode
                                Dim gi, ge As Single
                                ' The inflow uses the first plane's psw_k and the outflow the last
                                ' plane's psw_h, both over the resistances split at K. The amount
                                ' and the evaporation then follow the single-plane formulas.
                                gi = (pi - psw_k) / s_d1r * 1000
                                ge = (psw_h - pe) / s_d2r * 1000

                                'Berechnung der Tauwassermenge
                                Dim g_T, m_W_T As Single
                                g_T = Bauteil.Tau_Dauer * (gi - ge)
                                m_W_T = g_T / 1000

                                'Berechnung der Massenstromstärken für Verdunstung
                                Dim s_d1v, s_d2v, gv_i, gv_e As Single
                                s_d1v = s_d1 * 1500000.0
                                s_d2v = s_d2 * 1500000.0
                                gv_i = (p_k - pw) / s_d1v * 1000
                                gv_e = (p_k - pw_e) / s_d2v * 1000

                                'Verdunstungsmenge
                                Dim g_V, m_W_V As Single
                                g_V = Bauteil.Dunst_Dauer * (gv_i + gv_e)
                                m_W_V = g_V / 1000

                                ' Case d stores the same fields as case b and uses the same
                                ' verdict rule.
                                Ergebnis.Fall = My.Resources.Beschriftung_Fall_d

                                Ergebnis.Tauwasser_gi = gi
                                Ergebnis.Tauwasser_ge = ge
                                Ergebnis.Tauwasser_m_W_T = m_W_T

                                Ergebnis.Verdunstung_gi = gv_i
                                Ergebnis.Verdunstung_ge = gv_e
                                Ergebnis.Verdunstung_m_W_V = m_W_V

                                'Bewertung der anfallenden Kondensatmengen
                                If Ergebnis.Tauwasser_m_W_T > 0.5 Or Ergebnis.Tauwasser_m_W_T > Ergebnis.Verdunstung_m_W_V Then
                                    Ergebnis.Ergebnis = My.Resources.Beschriftung_Nicht_Erfuellt
                                Else
                                    Ergebnis.Ergebnis = My.Resources.Beschriftung_Erfuellt
                                End If

                            ' Several groups (case c): the solution follows the saturation curve
                            ' between the first and last flagged planes. The calculation uses two
                            ' condensation planes and the layers between them.
                            Case Is > 1
                                'mehr als 1 Tauwasserausfall nach Fall c
                                'Sättigungszone zeichnen
                                Grafik.DrawLine(Pen_Verdunstungsloesung, Punkt_Bauteil_Schicht_x(1), Punkt_Bauteil_Schicht_y(2) - (Druck_Innen * Druck_Einheit), K_Position, Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1) * Druck_Einheit))
                                ' Segments from x(i) to x(i + 1), for i from K + 1 to H, retrace
                                ' Dampf_Dunst(i) to Dampf_Dunst(i + 1). The green line therefore
                                ' runs from K_Position, which is x(K + 1), to H_Position, which is
                                ' x(H + 1), along the red curve.
                                For i = (Drucklinie_k + 1) To (Drucklinie_h) Step 1
                                    Grafik.DrawLine(Pen_Verdunstungsloesung, Punkt_Bauteil_Schicht_x(i), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(i) * Druck_Einheit), Punkt_Bauteil_Schicht_x(i + 1), Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(i + 1) * Druck_Einheit))
                                Next
                                ' The last segment leaves the outer plane at its saturation value
                                ' and ends at the outer partial pressure.
                                Grafik.DrawLine(Pen_Verdunstungsloesung, H_Position, Punkt_Bauteil_Schicht_y(2) - (Bauteilauswertung.Dampf_Dunst(Drucklinie_h + 1) * Druck_Einheit), Punkt_Bauteil_Schicht_x(16), Punkt_Bauteil_Schicht_y(2) - (Druck_Aussen * Druck_Einheit))

                                'Schatten Sättigungszone zeichnen          
                                Dim Rechteck_Saettigung_1 As New Rectangle(K_Position, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_S1 = FunktionHatch(102)
                                Grafik.FillRectangle(SaettigungTextureBrush_S1, Rechteck_Saettigung_1)
                                Dim Rechteck_Saettigung_2 As New Rectangle(K_Position - 20, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_S2 = FunktionHatch(103)
                                Grafik.FillRectangle(SaettigungTextureBrush_S2, Rechteck_Saettigung_2)
                                'Schatten Sättigungszone zeichnen          
                                Dim Rechteck_Saettigung_zw1 As New Rectangle(H_Position, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_zw1 = FunktionHatch(102)
                                Grafik.FillRectangle(SaettigungTextureBrush_zw1, Rechteck_Saettigung_zw1)
                                Dim Rechteck_Saettigung_zw2 As New Rectangle(H_Position - 20, Punkt_Bauteil_Schicht_y(1), 20, G_Hoehe_Min)
                                Dim SaettigungTextureBrush_zw2 = FunktionHatch(103)
                                Grafik.FillRectangle(SaettigungTextureBrush_zw2, Rechteck_Saettigung_zw2)

                                'Bestimmung der relevanten Parameter
                                Dim pi, pe, psw_k1, psw_k2, pw, pw_e, p_k1, p_k2 As Single 'Drücke innen, aussen, Sättigung
                                pi = Berechnung_Druck_Pi
                                pe = Berechnung_Druck_Pe
                                psw_k1 = Berechnung_Druck_Psw(Drucklinie_k)
                                psw_k2 = Berechnung_Druck_Psw(Drucklinie_h)
                                pw = Druck_Innen
                                pw_e = Temp_Druck_Dach
                                ' p_k1 and p_k2 are the evaporation-period saturation values at
                                ' the inner and outer plane.
                                p_k1 = Bauteilauswertung.Dampf_Dunst(Drucklinie_k + 1)
                                p_k2 = Bauteilauswertung.Dampf_Dunst(Drucklinie_h + 1)

                                'Berechnung s_d1
                                Dim s_d1, s_d2zw, s_d2 As Single
                                Dim Loop_1 As Single
                                ' Three resistances are used. s_d1 covers layers 1 to K with
                                ' Mue_Min. s_d2zw covers layers K + 1 to H, between the planes,
                                ' and s_d2 covers layers H + 1 to 15, both with Mue_Max.
                                s_d1 = 0
                                For Loop_1 = 1 To Drucklinie_k
                                    s_d1 = s_d1 + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Min(Loop_1))
                                Next

                                s_d2 = 0
                                For Loop_1 = (Drucklinie_h + 1) To 15
                                    s_d2 = s_d2 + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Max(Loop_1))
                                Next
                                's_d2zw -> zwischen den Sättigungsebenen
                                s_d2zw = 0
                                For Loop_1 = (Drucklinie_k + 1) To Drucklinie_h
                                    s_d2zw = s_d2zw + (Bauteil.Dicke(Loop_1) / 10000 * Bauteil.Mue_Max(Loop_1))
                                Next

                                'Umrechnung s_d
                                Dim s_d1r, s_d2zwr, s_d2r As Single
                                s_d1r = s_d1 * 1500000.0
                                s_d2r = s_d2 * 1500000.0
                                s_d2zwr = s_d2zw * 1500000.0

                                'Massenstromstärken Tauperiode
                                Dim gi, ge, g_zw As Single
                                ' gi feeds the first plane from the inside, and ge drains the
                                ' second plane to the outside.
                                gi = (pi - psw_k1) / s_d1r * 1000
                                ge = (psw_k2 - pe) / s_d2r * 1000
                                ' g_zw is the flow from the first plane to the second through the
                                ' layers between them; for example, 800 and 500 Pa over s_d2zw 1 m
                                ' give 300 / 1500000 * 1000 = 0.2.
                                g_zw = (psw_k1 - psw_k2) / s_d2zwr * 1000

                                'Tauwassermengen in den Sättigungsebenen
                                Dim g_T_k, g_T_h, m_W_T As Single
                                ' Each plane gains its inflow minus its outflow: plane K gets gi -
                                ' g_zw and plane H gets g_zw - ge. Their sum is Tau_Dauer * (gi -
                                ' ge), so g_zw only splits the total between the planes and does
                                ' not change m_W_T.
                                g_T_k = Bauteil.Tau_Dauer * (gi - g_zw)
                                g_T_h = Bauteil.Tau_Dauer * (g_zw - ge)
                                m_W_T = (g_T_k + g_T_h) / 1000

                                'Berechnung der Massenstromstärken für Verdunstung
                                Dim s_d1v, s_d2zwv, s_d2v, gv_i, gv_e As Single
                                s_d1v = s_d1 * 1500000.0
                                s_d2v = s_d2 * 1500000.0
                                s_d2zwv = s_d2zw * 1500000.0
                                ' gv_i evaporates the first plane toward the inner air, and gv_e
                                ' evaporates the second plane toward the outside.
                                gv_i = (p_k1 - pw) / s_d1v * 1000
                                gv_e = (p_k2 - pw_e) / s_d2v * 1000

                                'zusätzlicher Term für Berechnung der Verdunstung
                                Dim m_W_V As Single          'gesamte Verdunstungsmenge
                                Dim gv As Single
                                Dim x, y As Single
                                ' x and y are the times each plane needs to dry at its own rate,
                                ' in Dunst_Dauer's units. Until the smaller time both rates act.
                                ' After it, the dried side's rate is replaced: when x < y, by
                                ' (p_k1 - pw) over s_d1v + s_d2zwv; otherwise, by (p_k1 - pw_e)
                                ' over s_d2v + s_d2zwv, each times 1000.
                                x = g_T_k / gv_i
                                ' Example: g_T_k 300 with gv_i 10 gives x = 30, and g_T_h 500 with
                                ' gv_e 5 gives y = 100. With Dunst_Dauer 90 and a replacement rate
                                ' of 4, gv = 30 * 15 + 60 * (4 + 5) = 990.
                                y = g_T_h / gv_e

                                'Entscheidung welche Seite später austrocknet
                                If x < y Then
                                    'Berechnung der max. Verdunstungsmenge
                                    gv = (x * (gv_i + gv_e)) + ((Bauteil.Dunst_Dauer - x) * ((p_k1 - pw) / (s_d1v + s_d2zwv) * 1000 + gv_e))
                                Else
                                    'Berechnung der max Verdunstungsmenge
                                    gv = (y * (gv_i + gv_e)) + ((Bauteil.Dunst_Dauer - y) * (gv_i + (p_k1 - pw_e) / (s_d2v + s_d2zwv) * 1000))
                                End If
                                ' Scaled by 1000 like m_W_T, so both sides of the verdict compare
                                ' in the same unit; the example gives 0.99.
                                m_W_V = gv / 1000

                                ' Case c stores the summed condensate of both planes and the
                                ' combined evaporation in the same fields as cases b and d.
                                Ergebnis.Fall = My.Resources.Beschriftung_Fall_c

                                Ergebnis.Tauwasser_gi = gi
                                Ergebnis.Tauwasser_ge = ge
                                Ergebnis.Tauwasser_m_W_T = m_W_T

                                Ergebnis.Verdunstung_gi = gv_i
                                Ergebnis.Verdunstung_ge = gv_e
                                Ergebnis.Verdunstung_m_W_V = m_W_V

                                'Bewertung der anfallenden Kondensatmengen
                                If Ergebnis.Tauwasser_m_W_T > 0.5 Or Ergebnis.Tauwasser_m_W_T > Ergebnis.Verdunstung_m_W_V Then
                                    ' Same criterion as the other cases, applied to the summed
                                    ' amount of both planes.
                                    Ergebnis.Ergebnis = My.Resources.Beschriftung_Nicht_Erfuellt
                                Else
                                    Ergebnis.Ergebnis = My.Resources.Beschriftung_Erfuellt
                                End If
                        End Select


                End Select



            End If

            ' Graphics, fonts and pens are released here on the normal path. The bitmap is not
            ' released, because the control now holds it and the next call disposes it when
            ' replacing it.
            Grafik.Dispose()
            Schrift_Titel.Dispose()
            Schrift_Schichtdicke.Dispose()
            Schrift_Legende.Dispose()
            Schrift_Massstab.Dispose()
            Schrift_Schichten_Nummerierung.Dispose()
            Schrift_U_Wert.Dispose()
            ' The pens are released after the fonts; the order does not matter, because nothing
            ' draws with them after this point.
            Pen_Begrenzungslinie.Dispose()
            Pen_Kondensatloesung.Dispose()
            Pen_Kante_Rot.Dispose()
            Pen_Verdunstungsloesung.Dispose()
            Pen_Kante_Gruen.Dispose()
            Pen_Dampf_Druck_Rot.Dispose()
            Pen_Dampf_Druck_Gruen.Dispose()
            Pen_Saettigungsdruck_Schwarz.Dispose()

            'Grafik in Bitmap einfügen
            Grafik_Dunst.Image = bm_Dunst

        Catch ex As Exception

        End Try


    End Sub

#End Region  ' Grafik Verdunstungsperiode

End Class
