' Draws the dew-period diagram of a wall of up to fifteen layers into a new bitmap shown by
' Grafik_Tau: each layer is as wide as its Dicke times Mue_Min, and height stands for vapour
' pressure in Pa. One method runs a fixed sequence: bitmap and scales, hatched layers and legend,
' the U-value (written back to Bauteil.UWert), the pressure axis, the temperature-derived Dampf
' curve, then the partial-pressure line capped wherever it exceeds that curve. It reads Bauteil
' and the switches VB_Legende, VB_Skalentyp, VB_Schrift_Temp and VB_Grafik_Qualitaet, and leaves
' results in Bauteilauswertung, Dampf_Fehler and the Berechnung_Druck fields.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Partial Public Class GlaserControl
    Inherits System.Windows.Forms.UserControl

#Region " Grafik Tauperiode aktualisieren "

    ''' <summary>
    ''' Rebuilds the whole diagram from scratch on every call; nothing from the previous drawing is
    ''' reused except that the old bitmap is disposed. It takes no arguments and returns nothing:
    ''' its outputs are the picture in Grafik_Tau and the values it stores in Bauteil.UWert,
    ''' Bauteilauswertung.Dampf, Bauteilauswertung.Lambda, Dampf_Fehler, Berechnung_Druck_Pi,
    ''' Berechnung_Druck_Pe and Berechnung_Druck_Psw, so anything reading those fields sees the
    ''' state of the last call.
    ''' </summary>
    Private Sub Grafik_Tauperiode_Aktualisieren()
        ' The matching Catch is empty, so any exception ends drawing silently; because the new
        ' bitmap is assigned to the control before drawing starts, whatever was drawn up to that
        ' point remains visible.
        Try

            ' First tick index of the horizontal scale; it is set to the same value as
            ' VB_Skalen_Schrittweite by the threshold chain further down, so the first tick lands
            ' one step after zero.
            Dim VB_Dicke_Dochschon As Single
            Dim VB_Masseinheit_Dicke As String
            Dim VB_TauPeriode_Text As String
            Dim VB_Dicke As String
            Dim VB_Min_TauWasserausfallMenge As String
            Dim VB_S_Einheit As String
            Dim VB_Dampfdruck_Saettigung As String
            Dim VB_Dampfdruck_Temp As String

            '===================================================================================================================
            'Grafikdaten
            '===================================================================================================================

            Dim Font_Festformat_Arial_Beschriftung_Tau_12_Fett As Font
            Dim Font_Festformat_Arial_Beschriftung_Tau_9_Fett As Font
            Dim Font_Festformat_Arial_Beschriftung_Tau_8 As Font
            Dim Font_Festformat_Arial_Beschriftung_Tau_7Kursiv As Font
            Dim Font_Festformat_Arial_Beschriftung_Tau_7Fett As Font
            Dim Font_Festformat_Arial_Beschriftung_Tau_6 As Font

            Dim Stift_Tau_1_0_Grau As Pen
            Dim Stift_Tau_1_6 As Pen
            Dim Stift_Tau_1_0_Rot_Dash_Punkt As Pen
            Dim Stift_Tau_1_0_Rot_Linie As Pen
            Dim Stift_Tau_1_6_Sicke As Pen
            Dim Stift_Tau_1_0_Sicke_Dash_Punkt As Pen
            Dim Stift_Tau_1_0_Feuchte_Twunge_Dash As Pen

            ' Horizontal centre of each layer, indices 1 to 15, used to centre the layer number;
            ' index 0 is never written.
            Dim VB_x_Temp(16) As Single
            ' Index 1 holds the top edge of the plot area and index 2 its bottom edge in pixels;
            ' index 0 is unused. Vapour pressures are measured upward from index 2.
            Dim VB_y_Temp_Richtung(2) As Single

            '=======================================================================================
            'Erstellen des Bitmaps
            '=======================================================================================
            Grafik_Tau.Width = Me.Width - 20
            ' The bitmap follows the control size minus fixed margins of 20 px in width and 38 px
            ' in height, so a resize followed by another call produces a diagram that fills the
            ' new size.
            Grafik_Tau.Height = Me.Height - 38

            ' A new 32-bit ARGB bitmap is created on every call; its pixels start out transparent,
            ' which is why the next step clears it.
            Dim Grafikdaten_Tauperiode As New Bitmap(Grafik_Tau.Width, Grafik_Tau.Height, Imaging.PixelFormat.Format32bppArgb)
            Dim Grafikflaeche As Graphics = Graphics.FromImage(Grafikdaten_Tauperiode)

            ' Fills the background white so areas nothing is drawn on, including the space right
            ' of the legend, do not show through as transparent.
            Grafikflaeche.Clear(Color.White)

            ' The new bitmap is put on the control first and the old one disposed afterwards, so
            ' the control never holds a reference to a disposed image between the two steps.
            Dim Altes_Bild As Image = Grafik_Tau.Image
            Grafik_Tau.Image = Grafikdaten_Tauperiode
            ' The identity check keeps the freshly created bitmap from being disposed if the
            ' control already returned that same object.
            If Altes_Bild IsNot Nothing AndAlso Altes_Bild IsNot Grafikdaten_Tauperiode Then Altes_Bild.Dispose()

            'Festlegen von Qualitätseinstellungen
            Select Case VB_Grafik_Qualitaet
                ' Value 0 of VB_Grafik_Qualitaet chooses speed: no anti-aliasing and one-bit text.
                Case 0
                    Grafikflaeche.CompositingQuality = CompositingQuality.HighSpeed
                    Grafikflaeche.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixel
                    Grafikflaeche.SmoothingMode = SmoothingMode.HighSpeed
                ' Value 1 chooses anti-aliased lines and ClearType text; any other value leaves
                ' the Graphics defaults untouched.
                Case 1
                    Grafikflaeche.CompositingQuality = CompositingQuality.HighQuality
                    Grafikflaeche.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                    Grafikflaeche.SmoothingMode = SmoothingMode.HighQuality
            End Select

            '=======================================================================================
            'Laden der Sprachahängigen Daten 
            '=======================================================================================

            VB_TauPeriode_Text = My.Resources.Beschriftung_Diffusionsdiagramm_Tauperiode

            ' Label texts come from the resources with a colon and space appended, so the number
            ' formatted later follows directly after the label.
            VB_Dicke = My.Resources.Beschriftung_Dicke & ": "
            VB_Masseinheit_Dicke = " [cm]"

            ' Despite its name, VB_Min_TauWasserausfallMenge carries the U-value label, and
            ' VB_S_Einheit its unit; both are joined around the formatted Bauteil.UWert in the
            ' legend.
            VB_Min_TauWasserausfallMenge = My.Resources.Beschriftung_U_Wert & ": "
            VB_S_Einheit = " [W/(m²*K)]"

            VB_Dampfdruck_Saettigung = My.Resources.Beschriftung_Saettigungsdampfdruck
            VB_Dampfdruck_Temp = My.Resources.Beschriftung_Dampfdruck

            '=======================================================================================
            'Definieren der Schriftart und Schriftgroesse 
            '=======================================================================================

            Font_Festformat_Arial_Beschriftung_Tau_12_Fett = New Font("Arial", 12, FontStyle.Bold)
            Font_Festformat_Arial_Beschriftung_Tau_9_Fett = New Font("Arial", 9, FontStyle.Bold)
            ' Arial Narrow 8 is used for the layer names, the legend texts and the axis caption.
            Font_Festformat_Arial_Beschriftung_Tau_8 = New Font("Arial Narrow", 8)
            ' The font named Kursiv is created without an italic style, so it is plain Arial 7; it
            ' is used for the horizontal scale labels.
            Font_Festformat_Arial_Beschriftung_Tau_7Kursiv = New Font("Arial", 7)
            Font_Festformat_Arial_Beschriftung_Tau_7Fett = New Font("Arial", 7, FontStyle.Bold)
            ' The 6-point Arial Narrow font is used for the small pressure values written next to
            ' each curve point.
            Font_Festformat_Arial_Beschriftung_Tau_6 = New Font("Arial Narrow", 6)

            '=======================================================================================
            'Definieren der Stift 
            '=======================================================================================

            Stift_Tau_1_0_Grau = New Pen(System.Drawing.Color.Gray, 1)
            ' Red 2-pixel pen for the Dampf curve derived from the boundary temperatures; the
            ' legend shows a short stroke of it beside the saturation-pressure label.
            Stift_Tau_1_6 = New Pen(System.Drawing.Color.Red, 2)
            ' Solid red 1-pixel pen for the vertical pressure axis and its ticks; no dash style is
            ' set on it.
            Stift_Tau_1_0_Rot_Dash_Punkt = New Pen(System.Drawing.Color.Red, 1)
            ' Despite the _Rot_ in its name this pen is green and 2 pixels wide; it draws the
            ' partial-pressure polyline, the condensation triangles and the legend stroke beside
            ' the vapour-pressure label.
            Stift_Tau_1_0_Rot_Linie = New Pen(System.Drawing.Color.Green, 2)
            Stift_Tau_1_6_Sicke = New Pen(System.Drawing.Color.Green, 1)
            Stift_Tau_1_0_Sicke_Dash_Punkt = New Pen(System.Drawing.Color.Red, 1)
            ' Red dotted pen for the straight reference line between the inner and outer partial
            ' pressures.
            Stift_Tau_1_0_Sicke_Dash_Punkt.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            ' Black 2-pixel pen that outlines the full wall after the layers are filled.
            Stift_Tau_1_0_Feuchte_Twunge_Dash = New Pen(System.Drawing.Color.Black, 2)

            '================================================================================
            'Berechnen der Eckkoordinaten
            '================================================================================

            Dim VB_Gesamtdicke As Single
            ' Sum of Dicke times Mue_Min over all fifteen layers; this total fixes the horizontal
            ' scale, and divided by 10000 it is shown in metres at the right end of the axis.
            Dim VB_Tau_Dicke_Gesamt As Single
            ' Pixels per unit of Dicke times Mue_Min along the horizontal axis, despite the y in
            ' its name.
            Dim VB_Kurve_Periode_y_Skal_Temp_Vortschr As Single
            ' Height of the plot area in pixels, despite the Druck_Vortschr name; it is both the
            ' layer rectangle height and the span of the pressure scale.
            Dim VB_Kurve_Periode_y_Skal_Druck_Vortschr As Single
            Dim VB_Kurve_Periode_x_Skal_Temp_Start As Single
            Dim VB_Kurve_Periode_y_Skal_Temp_Start As Single
            Dim VB_Kurve_Periode_Rand_Rechts As Single
            ' Left edge of the legend column to the right of the diagram.
            Dim VB_Kurve_Periode_Kopf_Tabelle_Breite As Single

            Dim VB_y_Start_Druck As Single
            Dim VB_y_End_Druck_Temp As Single
            Dim VB_y_Start_Druck_Abs As Single
            Dim VB_Kurve_Periode_y_Skal_Druck_End_Temp As Single
            Dim VB_Kurve_Periode_y_Skal_Druck_Ausgabe As Single

            ' Boundary x positions: index 1 is the inner face, index n+1 the right edge of layer
            ' n, index 16 the outer face.
            Dim VB_Einheit_Temp(16) As Single

            ' Declared Integer, so the vertical middle computed into it is rounded to a whole
            ' pixel.
            Dim VB_y_Wasserausf As Integer
            Dim VB_Zaehl_Skalenstriche As Single
            Dim VB_Skalen_Schrittweite As Single
            Dim VB_Zaehl_Druckstriche As Single
            Dim VB_Bauteil_Hinweis_Innen As String
            Dim VB_Bauteil_Hinweis_Aussen As String

            '==================================================================================================
            'Bestimmung der Zählschleifen der Bauteile
            '==================================================================================================
            Dim VB_Zaehl_Bauteil_Schleife As Single
            Dim VB_Zaehl_UWert_Schleife As Single

            '==================================================================================================
            'Festlegen der Gesamtdicke
            '==================================================================================================

            VB_Kurve_Periode_y_Skal_Temp_Vortschr = 0
            VB_Gesamtdicke = 0
            VB_Tau_Dicke_Gesamt = 0
            VB_Kurve_Periode_x_Skal_Temp_Start = 0
            VB_Kurve_Periode_y_Skal_Temp_Start = 0

            ' All fifteen slots are summed; layers with zero Dicke contribute nothing, so unused
            ' slots need no special handling here.
            For VB_Zaehl_Bauteil_Schleife = 1 To 15
                VB_Gesamtdicke = VB_Gesamtdicke + Bauteil.Dicke(VB_Zaehl_Bauteil_Schleife)
                VB_Tau_Dicke_Gesamt = VB_Tau_Dicke_Gesamt + Bauteil.Dicke(VB_Zaehl_Bauteil_Schleife) * Bauteil.Mue_Min(VB_Zaehl_Bauteil_Schleife)
            Next

            '===================================================================================================================
            'Berechnung von weiteren notwendigen Parametern 
            '===================================================================================================================

            VB_Kurve_Periode_y_Skal_Druck_Vortschr = (Grafik_Tau.Height - 80)

            ' Vertical layout: the plot starts 35 px from the top and is Height minus 80 tall,
            ' e.g. a 500 px high bitmap gives a plot from y 35 to y 455, leaving room for the
            ' title above and the metre scale below.
            VB_Kurve_Periode_y_Skal_Temp_Start = 35
            VB_Kurve_Periode_Rand_Rechts = 300

            ' The width left after 35 px and a 300 px right margin is spread over the summed
            ' product. Example: width 1000, layer 1 with Dicke 2400 and Mue_Min 10, layer 2 with
            ' Dicke 500 and Mue_Min 100, total 74000, so 665/74000 ≈ 0.00899 px per unit. When the
            ' total is zero this quotient is not a finite number.
            VB_Kurve_Periode_y_Skal_Temp_Vortschr = (Grafik_Tau.Width - VB_Kurve_Periode_y_Skal_Temp_Start - VB_Kurve_Periode_Rand_Rechts) / VB_Tau_Dicke_Gesamt

            ' The wall itself starts at x 60, not at the 35 used in the width calculation, so with
            ' width 1000 it ends at x 725.
            VB_Kurve_Periode_x_Skal_Temp_Start = 60
            ' The legend column starts at Width minus 255; with width 1000 that is x 745, 20 px
            ' right of the wall's outer face.
            VB_Kurve_Periode_Kopf_Tabelle_Breite = Grafik_Tau.Width - (VB_Kurve_Periode_Rand_Rechts - 45)

            '===================================================================================================================
            'Berechnung der Einheiten in x - Richtung 
            '===================================================================================================================

            VB_Einheit_Temp(1) = 0 + VB_Kurve_Periode_x_Skal_Temp_Start
            ' Each boundary is the previous one plus the layer's own Dicke times Mue_Min scaled to
            ' pixels, so layers are drawn by their diffusion resistance, not their real thickness.
            ' In the example: 60, then 60 + 24000 × 0.00899 ≈ 275.7, then 725. A zero-thickness
            ' layer puts its two boundaries on the same x.
            VB_Einheit_Temp(2) = VB_Einheit_Temp(1) + Bauteil.Dicke(1) * Bauteil.Mue_Min(1) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(3) = VB_Einheit_Temp(2) + Bauteil.Dicke(2) * Bauteil.Mue_Min(2) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(4) = VB_Einheit_Temp(3) + Bauteil.Dicke(3) * Bauteil.Mue_Min(3) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(5) = VB_Einheit_Temp(4) + Bauteil.Dicke(4) * Bauteil.Mue_Min(4) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(6) = VB_Einheit_Temp(5) + Bauteil.Dicke(5) * Bauteil.Mue_Min(5) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(7) = VB_Einheit_Temp(6) + Bauteil.Dicke(6) * Bauteil.Mue_Min(6) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(8) = VB_Einheit_Temp(7) + Bauteil.Dicke(7) * Bauteil.Mue_Min(7) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(9) = VB_Einheit_Temp(8) + Bauteil.Dicke(8) * Bauteil.Mue_Min(8) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(10) = VB_Einheit_Temp(9) + Bauteil.Dicke(9) * Bauteil.Mue_Min(9) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(11) = VB_Einheit_Temp(10) + Bauteil.Dicke(10) * Bauteil.Mue_Min(10) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(12) = VB_Einheit_Temp(11) + Bauteil.Dicke(11) * Bauteil.Mue_Min(11) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(13) = VB_Einheit_Temp(12) + Bauteil.Dicke(12) * Bauteil.Mue_Min(12) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(14) = VB_Einheit_Temp(13) + Bauteil.Dicke(13) * Bauteil.Mue_Min(13) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(15) = VB_Einheit_Temp(14) + Bauteil.Dicke(14) * Bauteil.Mue_Min(14) * VB_Kurve_Periode_y_Skal_Temp_Vortschr
            VB_Einheit_Temp(16) = VB_Einheit_Temp(15) + Bauteil.Dicke(15) * Bauteil.Mue_Min(15) * VB_Kurve_Periode_y_Skal_Temp_Vortschr

            ' Midpoint of each layer between its two boundaries, e.g. (60 + 275.7) / 2 ≈ 167.8 for
            ' layer 1 of the example; empty layers get a midpoint on their collapsed boundary.
            VB_x_Temp(1) = (VB_Einheit_Temp(1) + VB_Einheit_Temp(2)) / 2
            VB_x_Temp(2) = (VB_Einheit_Temp(2) + VB_Einheit_Temp(3)) / 2
            VB_x_Temp(3) = (VB_Einheit_Temp(3) + VB_Einheit_Temp(4)) / 2
            VB_x_Temp(4) = (VB_Einheit_Temp(4) + VB_Einheit_Temp(5)) / 2
            VB_x_Temp(5) = (VB_Einheit_Temp(5) + VB_Einheit_Temp(6)) / 2
            VB_x_Temp(6) = (VB_Einheit_Temp(6) + VB_Einheit_Temp(7)) / 2
            VB_x_Temp(7) = (VB_Einheit_Temp(7) + VB_Einheit_Temp(8)) / 2
            VB_x_Temp(8) = (VB_Einheit_Temp(8) + VB_Einheit_Temp(9)) / 2
            VB_x_Temp(9) = (VB_Einheit_Temp(9) + VB_Einheit_Temp(10)) / 2
            VB_x_Temp(10) = (VB_Einheit_Temp(10) + VB_Einheit_Temp(11)) / 2
            VB_x_Temp(11) = (VB_Einheit_Temp(11) + VB_Einheit_Temp(12)) / 2
            VB_x_Temp(12) = (VB_Einheit_Temp(12) + VB_Einheit_Temp(13)) / 2
            VB_x_Temp(13) = (VB_Einheit_Temp(13) + VB_Einheit_Temp(14)) / 2
            VB_x_Temp(14) = (VB_Einheit_Temp(14) + VB_Einheit_Temp(15)) / 2
            VB_x_Temp(15) = (VB_Einheit_Temp(15) + VB_Einheit_Temp(16)) / 2

            '=========================================================================================================================================================================
            'Halfbasisdaten für die nummerierung der Bauteile und den nummerierten Knotenpunkten
            '=========================================================================================================================================================================

            VB_y_Temp_Richtung(1) = 0 + VB_Kurve_Periode_y_Skal_Temp_Start

            ' Bottom edge of the plot area, the line on which a pressure of 0 Pa sits.
            VB_y_Temp_Richtung(2) = 0 + VB_Kurve_Periode_y_Skal_Temp_Start + VB_Kurve_Periode_y_Skal_Druck_Vortschr


            ' Vertical middle where layer numbers and the rotated side labels are placed; with top
            ' 35 and bottom 455 it is 245.
            VB_y_Wasserausf = (VB_y_Temp_Richtung(1) + VB_y_Temp_Richtung(2)) / 2

            ' Rectangle takes integers, so with Option Strict Off the Single positions and widths
            ' are rounded to whole pixels here; adjacent layers can therefore be off by one pixel
            ' from the boundary values used for the curves.
            Dim Bauteil_Schicht_Eck_1 As New Rectangle(VB_Einheit_Temp(1), VB_y_Temp_Richtung(1), Bauteil.Dicke(1) * Bauteil.Mue_Min(1) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_2 As New Rectangle(VB_Einheit_Temp(2), VB_y_Temp_Richtung(1), Bauteil.Dicke(2) * Bauteil.Mue_Min(2) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_3 As New Rectangle(VB_Einheit_Temp(3), VB_y_Temp_Richtung(1), Bauteil.Dicke(3) * Bauteil.Mue_Min(3) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_4 As New Rectangle(VB_Einheit_Temp(4), VB_y_Temp_Richtung(1), Bauteil.Dicke(4) * Bauteil.Mue_Min(4) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_5 As New Rectangle(VB_Einheit_Temp(5), VB_y_Temp_Richtung(1), Bauteil.Dicke(5) * Bauteil.Mue_Min(5) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_6 As New Rectangle(VB_Einheit_Temp(6), VB_y_Temp_Richtung(1), Bauteil.Dicke(6) * Bauteil.Mue_Min(6) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_7 As New Rectangle(VB_Einheit_Temp(7), VB_y_Temp_Richtung(1), Bauteil.Dicke(7) * Bauteil.Mue_Min(7) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_8 As New Rectangle(VB_Einheit_Temp(8), VB_y_Temp_Richtung(1), Bauteil.Dicke(8) * Bauteil.Mue_Min(8) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_9 As New Rectangle(VB_Einheit_Temp(9), VB_y_Temp_Richtung(1), Bauteil.Dicke(9) * Bauteil.Mue_Min(9) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_10 As New Rectangle(VB_Einheit_Temp(10), VB_y_Temp_Richtung(1), Bauteil.Dicke(10) * Bauteil.Mue_Min(10) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_11 As New Rectangle(VB_Einheit_Temp(11), VB_y_Temp_Richtung(1), Bauteil.Dicke(11) * Bauteil.Mue_Min(11) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_12 As New Rectangle(VB_Einheit_Temp(12), VB_y_Temp_Richtung(1), Bauteil.Dicke(12) * Bauteil.Mue_Min(12) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_13 As New Rectangle(VB_Einheit_Temp(13), VB_y_Temp_Richtung(1), Bauteil.Dicke(13) * Bauteil.Mue_Min(13) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_14 As New Rectangle(VB_Einheit_Temp(14), VB_y_Temp_Richtung(1), Bauteil.Dicke(14) * Bauteil.Mue_Min(14) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)
            Dim Bauteil_Schicht_Eck_15 As New Rectangle(VB_Einheit_Temp(15), VB_y_Temp_Richtung(1), Bauteil.Dicke(15) * Bauteil.Mue_Min(15) * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)

            ' Frame around the whole wall, from the inner face over the total scaled width and the
            ' full plot height.
            Dim Bauteil_Dicke_Eck As New Rectangle(VB_Einheit_Temp(1), VB_y_Temp_Richtung(1), VB_Tau_Dicke_Gesamt * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_Kurve_Periode_y_Skal_Druck_Vortschr)


            '=========================================================================================================================================================================
            'Zeichnen des Bauteiles
            '=========================================================================================================================================================================

            If VB_Gesamtdicke > 0 Then

                ' Everything from here on, including the U-value and all pressure results, is
                ' produced only when the layers have a positive total Dicke; otherwise the call
                ' leaves the white bitmap.
                Grafikflaeche.DrawString(VB_TauPeriode_Text.ToString, Font_Festformat_Arial_Beschriftung_Tau_12_Fett, Brushes.Black, VB_Einheit_Temp(1), 10)

                Grafikflaeche.DrawString("[m] 0", Font_Festformat_Arial_Beschriftung_Tau_7Kursiv, Brushes.Black, VB_Einheit_Temp(1) - 30, VB_y_Temp_Richtung(2) + 15)
                Grafikflaeche.DrawLine(Stift_Tau_1_0_Grau, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) + 10, VB_Einheit_Temp(16), VB_y_Temp_Richtung(2) + 10)
                Grafikflaeche.DrawLine(Stift_Tau_1_0_Grau, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) + 5, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) + 15)
                ' End tick of the scale at the outer face; its label below shows the total
                ' diffusion thickness.
                Grafikflaeche.DrawLine(Stift_Tau_1_0_Grau, VB_Einheit_Temp(16), VB_y_Temp_Richtung(2) + 5, VB_Einheit_Temp(16), VB_y_Temp_Richtung(2) + 15)

                ' Total in metres with one decimal: the code treats 10000 units as one metre, so
                ' 74000 in the example prints as 7.4, formatted in the current culture.
                Grafikflaeche.DrawString(FormatNumber(VB_Tau_Dicke_Gesamt / 10000, 1), Font_Festformat_Arial_Beschriftung_Tau_7Kursiv, Brushes.Black, VB_Einheit_Temp(16), VB_y_Temp_Richtung(2) + 15)

                Grafikflaeche.DrawString(My.Resources.Beschriftung_aequiv_Luftschichtdicke, Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) + 23)

                ' Tick spacing from the total in metres. The tests are not exclusive and rise in
                ' order, so the last one that matches wins: 7.4 m stays at 1, 25 m passes three
                ' tests and ends at 4, 250 m ends at 75.
                If VB_Tau_Dicke_Gesamt / 10000 <= 10 Then
                    VB_Dicke_Dochschon = 1
                    VB_Skalen_Schrittweite = 1
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 10 Then
                    VB_Dicke_Dochschon = 2
                    VB_Skalen_Schrittweite = 2
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 20 Then
                    VB_Dicke_Dochschon = 4
                    VB_Skalen_Schrittweite = 4
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 30 Then
                    VB_Dicke_Dochschon = 10
                    VB_Skalen_Schrittweite = 10
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 60 Then
                    VB_Dicke_Dochschon = 20
                    VB_Skalen_Schrittweite = 20
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 100 Then
                    VB_Dicke_Dochschon = 30
                    VB_Skalen_Schrittweite = 30
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 150 Then
                    VB_Dicke_Dochschon = 50
                    VB_Skalen_Schrittweite = 50
                End If
                If VB_Tau_Dicke_Gesamt / 10000 > 200 Then
                    VB_Dicke_Dochschon = 75
                    VB_Skalen_Schrittweite = 75
                End If

                ' Tick k sits at k × 5000 units, i.e. k/2 metres. With step 1 and 74000 units,
                ' ticks are drawn for k 1 to 14 (0.5 to 7.0 m) and k 15 stops the loop because
                ' 75000 reaches the total; a tick equal to the total is skipped since the end tick
                ' already marks it. The loop bound of 500 limits ticks to 250 m.
                For VB_Zaehl_Skalenstriche = VB_Dicke_Dochschon To 500 Step VB_Skalen_Schrittweite
                    If VB_Zaehl_Skalenstriche * 5000 >= VB_Tau_Dicke_Gesamt Then
                        Exit For
                    End If

                    Grafikflaeche.DrawLine(Stift_Tau_1_0_Grau, VB_Einheit_Temp(1) + VB_Zaehl_Skalenstriche * 5000 * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_y_Temp_Richtung(2) + 5, VB_Einheit_Temp(1) + VB_Zaehl_Skalenstriche * 5000 * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_y_Temp_Richtung(2) + 15)
                    ' The label is the tick position converted to metres, k × 5000 / 10000, so k 3
                    ' prints 1.5.
                    Grafikflaeche.DrawString(FormatNumber(VB_Zaehl_Skalenstriche * 5000 / 10000, 1), Font_Festformat_Arial_Beschriftung_Tau_7Kursiv, Brushes.Black, VB_Einheit_Temp(1) + VB_Zaehl_Skalenstriche * 5000 * VB_Kurve_Periode_y_Skal_Temp_Vortschr, VB_y_Temp_Richtung(2) + 15)
                Next

                '==================================================================================
                'Bauteilbezeichnungen
                '==================================================================================

                If Bauteil.Dicke(1) > 0 Then
                    ' Only layers with positive Dicke are filled, outlined and numbered; layers
                    ' with Dicke zero are skipped entirely, yet later layers keep their own slot
                    ' number in label and legend.
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_1)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_1)
                    ' The single-digit number is shifted 3 px left of the layer midpoint to centre
                    ' it.
                    Grafikflaeche.DrawString("1", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(1) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        ' Legend rows are 12 px apart and fixed by layer index, so layer n always
                        ' appears at top plus 12 × (n − 1), from 0 for layer 1 to 168 for layer
                        ' 15; skipped layers leave a gap.
                        Grafikflaeche.DrawString("1) " & Bauteil.Bezeichnung(1), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 0)
                    End If

                End If

                If Bauteil.Dicke(2) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_2)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_2)
                    Grafikflaeche.DrawString("2", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(2) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("2) " & Bauteil.Bezeichnung(2), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 12)
                    End If

                End If

                If Bauteil.Dicke(3) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_3)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_3)
                    Grafikflaeche.DrawString("3", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(3) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("3) " & Bauteil.Bezeichnung(3), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 24)
                    End If

                End If

                If Bauteil.Dicke(4) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_4)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_4)
                    Grafikflaeche.DrawString("4", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(4) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("4) " & Bauteil.Bezeichnung(4), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 36)
                    End If

                End If

                If Bauteil.Dicke(5) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_5)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_5)
                    Grafikflaeche.DrawString("5", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(5) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("5) " & Bauteil.Bezeichnung(5), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 48)
                    End If

                End If

                If Bauteil.Dicke(6) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_6)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_6)
                    Grafikflaeche.DrawString("6", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(6) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("6) " & Bauteil.Bezeichnung(6), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 60)
                    End If

                End If

                If Bauteil.Dicke(7) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_7)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_7)
                    Grafikflaeche.DrawString("7", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(7) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("7) " & Bauteil.Bezeichnung(7), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 72)
                    End If

                End If

                If Bauteil.Dicke(8) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_8)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_8)
                    Grafikflaeche.DrawString("8", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(8) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("8) " & Bauteil.Bezeichnung(8), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 84)
                    End If

                End If

                If Bauteil.Dicke(9) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_9)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_9)
                    Grafikflaeche.DrawString("9", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(9) - 3, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("9) " & Bauteil.Bezeichnung(9), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 96)
                    End If

                End If


                If Bauteil.Dicke(10) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_10)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_10)
                    ' Two-digit numbers are shifted 7 px left instead of 3 to stay centred on the
                    ' midpoint.
                    Grafikflaeche.DrawString("10", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(10) - 7, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("10) " & Bauteil.Bezeichnung(10), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 108)
                    End If

                End If

                If Bauteil.Dicke(11) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_11)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_11)
                    Grafikflaeche.DrawString("11", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(11) - 7, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("11) " & Bauteil.Bezeichnung(11), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 120)
                    End If

                End If

                If Bauteil.Dicke(12) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_12)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_12)
                    Grafikflaeche.DrawString("12", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(12) - 7, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("12) " & Bauteil.Bezeichnung(12), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 132)
                    End If

                End If

                If Bauteil.Dicke(13) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_13)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_13)
                    Grafikflaeche.DrawString("13", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(13) - 7, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("13) " & Bauteil.Bezeichnung(13), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 144)
                    End If

                End If

                If Bauteil.Dicke(14) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_14)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_14)
                    Grafikflaeche.DrawString("14", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(14) - 7, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("14) " & Bauteil.Bezeichnung(14), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 156)
                    End If

                End If

                If Bauteil.Dicke(15) > 0 Then
                    Dim Grafikhighlight As Brush = FunktionHatch(101)

                    Grafikflaeche.FillRectangle(Grafikhighlight, Bauteil_Schicht_Eck_15)
                    Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Grau, Bauteil_Schicht_Eck_15)
                    Grafikflaeche.DrawString("15", Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Black, VB_x_Temp(15) - 7, VB_y_Wasserausf)

                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString("15) " & Bauteil.Bezeichnung(15), Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite, VB_y_Temp_Richtung(1) + 168)
                    End If

                End If

                ' The black frame is drawn after all fills so it stays visible on top of the
                ' hatching.
                Grafikflaeche.DrawRectangle(Stift_Tau_1_0_Feuchte_Twunge_Dash, Bauteil_Dicke_Eck)


                'Drehen des Textstrings
                VB_Bauteil_Hinweis_Innen = My.Resources.Beschriftung_Innenseite

                ' Inner side label placed 7 px left of the inner face at the vertical middle,
                ' turned by 270 degrees so it reads upward.
                DrawRotatedString(VB_Bauteil_Hinweis_Innen, Grafikflaeche, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.DarkGray, VB_Einheit_Temp(1) - 7, VB_y_Wasserausf, 270.0F, XYPosition.CenterMiddle)

                'Drehen des Textstrings
                VB_Bauteil_Hinweis_Aussen = My.Resources.Beschriftung_Aussenseite

                ' Outer side label mirrored 7 px right of the outer face, also turned by 270
                ' degrees.
                DrawRotatedString(VB_Bauteil_Hinweis_Aussen, Grafikflaeche, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.DarkGray, VB_Einheit_Temp(16) + 7, VB_y_Wasserausf, 270.0F, XYPosition.CenterMiddle)
                '==================================================================================
                ' Legende des IstU-Wertes eintragen
                '==================================================================================

                Dim VB_Dicke_Uwert As Single

                Bauteil.UWert = 0

                ' Total thermal resistance: both surface resistances plus, for each layer with
                ' positive Lambda, Dicke/10000 metres divided by Lambda. Example with RSI 0.13,
                ' RSE 0.04, 0.24 m at 0.8 and 0.05 m at 0.04: 0.13 + 0.04 + 0.3 + 1.25 = 1.72.
                ' Layers with Lambda zero or less add nothing.
                Bauteil.UWert = Bauteil.RSI + Bauteil.RSE

                For VB_Zaehl_UWert_Schleife = 1 To 15
                    If Bauteil.Lambda(VB_Zaehl_UWert_Schleife) > 0 Then
                        VB_Dicke_Uwert = Bauteil.Dicke(VB_Zaehl_UWert_Schleife) / 10000 / Bauteil.Lambda(VB_Zaehl_UWert_Schleife)
                        Bauteil.UWert = Bauteil.UWert + VB_Dicke_Uwert
                    End If
                Next

                ' The U-value is the reciprocal, 1 / 1.72 ≈ 0.581 in the example; it is written
                ' into the shared Bauteil.UWert and used below for the temperature profile, so
                ' this step must precede that calculation.
                Bauteil.UWert = 1 / Bauteil.UWert

                ' U-value and total thickness go 192 and 207.6 px below the plot top, under the 15
                ' layer rows; Dicke/100 gives centimetres, e.g. 2900 prints as 29.0.
                Grafikflaeche.DrawString(VB_Min_TauWasserausfallMenge & FormatNumber(Bauteil.UWert, 3) & VB_S_Einheit, Font_Festformat_Arial_Beschriftung_Tau_9_Fett, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + 192)
                Grafikflaeche.DrawString(VB_Dicke & FormatNumber(VB_Gesamtdicke / 100, 1) & VB_Masseinheit_Dicke, Font_Festformat_Arial_Beschriftung_Tau_9_Fett, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + 207.6)

                ' Legend strokes sit 6 px lower than their texts at 228 and 240 so they line up
                ' with the text middle; red is paired with the saturation label, green with the
                ' vapour-pressure label.
                Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + 6 + 228, VB_Kurve_Periode_Kopf_Tabelle_Breite + 18, VB_y_Temp_Richtung(1) + 6 + 228)
                Grafikflaeche.DrawString(VB_Dampfdruck_Saettigung, Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 20, VB_y_Temp_Richtung(1) + 228)
                Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + 6 + 240, VB_Kurve_Periode_Kopf_Tabelle_Breite + 18, VB_y_Temp_Richtung(1) + 6 + 240)
                Grafikflaeche.DrawString(VB_Dampfdruck_Temp, Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 20, VB_y_Temp_Richtung(1) + 240)

                '==================================================================================
                ' Bestimmung der Skalierung der Druck - Grafik 
                '==================================================================================

                Select Case VB_Skalentyp
                    ' Type 0 spans 0 to 2500 Pa; the stored factor is pixels per 100 Pa, e.g. 420
                    ' / 25 = 16.8 for a 420 px plot.
                    Case 0
                        VB_y_End_Druck_Temp = 2500
                        VB_y_Start_Druck = 0
                        VB_Kurve_Periode_y_Skal_Druck_End_Temp = VB_y_End_Druck_Temp - VB_y_Start_Druck
                        VB_y_Start_Druck_Abs = VB_Kurve_Periode_y_Skal_Druck_Vortschr
                        VB_Kurve_Periode_y_Skal_Druck_Ausgabe = VB_y_Start_Druck_Abs / 25
                    ' Types 1 and 2 span 0 to 4500 Pa with 45 steps, e.g. 420 / 45 ≈ 9.33 px per
                    ' 100 Pa. Any other type leaves the span and factor at zero, which puts every
                    ' pressure on the bottom line.
                    Case 1, 2
                        VB_y_End_Druck_Temp = 4500
                        VB_y_Start_Druck = 0
                        VB_Kurve_Periode_y_Skal_Druck_End_Temp = VB_y_End_Druck_Temp - VB_y_Start_Druck
                        VB_y_Start_Druck_Abs = VB_Kurve_Periode_y_Skal_Druck_Vortschr
                        VB_Kurve_Periode_y_Skal_Druck_Ausgabe = VB_y_Start_Druck_Abs / 45
                End Select

                Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Dash_Punkt, VB_Einheit_Temp(1) - 20, VB_y_Temp_Richtung(1), VB_Einheit_Temp(1) - 20, VB_y_Temp_Richtung(2))

                ' One short tick every 100 Pa counted down from the top edge, since the ticks are
                ' evenly spaced this matches the scale read from the bottom: 26 ticks for 2500 Pa,
                ' 46 for 4500 Pa.
                For VB_Zaehl_Druckstriche = 0 To VB_Kurve_Periode_y_Skal_Druck_End_Temp Step 100
                    Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Dash_Punkt, VB_Einheit_Temp(1) - 22, VB_y_Temp_Richtung(1) + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * VB_Zaehl_Druckstriche / 100, VB_Einheit_Temp(1) - 18, VB_y_Temp_Richtung(1) + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * VB_Zaehl_Druckstriche / 100)

                Next

                Dim VB_Maßeinheit_Druck_Beschr As String
                Dim VB_Maßeinheit_Druck_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_2500_Beschr As String
                Dim VB_Maßeinheit_Druck_2500_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_2000_Beschr As String
                Dim VB_Maßeinheit_Druck_2000_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_1500_Beschr As String
                Dim VB_Maßeinheit_Druck_1500_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_1000_Beschr As String
                Dim VB_Maßeinheit_Druck_1000_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_500_Beschr As String
                Dim VB_Maßeinheit_Druck_500_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_0_Beschr As String
                Dim VB_Maßeinheit_Druck_0_Werte_Beschr As SizeF

                'Beschriftungen auf 4500
                Dim VB_Maßeinheit_Druck_4500_Beschr As String
                Dim VB_Maßeinheit_Druck_4500_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_4000_Beschr As String
                Dim VB_Maßeinheit_Druck_4000_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_3500_Beschr As String
                Dim VB_Maßeinheit_Druck_3500_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_3000_Beschr As String
                Dim VB_Maßeinheit_Druck_3000_Werte_Beschr As SizeF

                Dim VB_Maßeinheit_Druck_2500_Beschr_4500 As String
                Dim VB_Maßeinheit_Druck_2500_Werte_Beschr_4500 As SizeF

                Dim VB_Maßeinheit_Druck_2000_Beschr_4500 As String
                Dim VB_Maßeinheit_Druck_2000_Werte_Beschr_4500 As SizeF

                Dim VB_Maßeinheit_Druck_1500_Beschr_4500 As String
                Dim VB_Maßeinheit_Druck_1500_Werte_Beschr_4500 As SizeF

                Dim VB_Maßeinheit_Druck_1000_Beschr_4500 As String
                Dim VB_Maßeinheit_Druck_1000_Werte_Beschr_4500 As SizeF

                Dim VB_Maßeinheit_Druck_500_Beschr_4500 As String
                Dim VB_Maßeinheit_Druck_500_Werte_Beschr_4500 As SizeF

                Dim VB_Maßeinheit_Druck_0_Beschr_4500 As String
                Dim VB_Maßeinheit_Druck_0_Werte_Beschr_4500 As SizeF

                Select Case VB_Skalentyp
                    Case 0


                        ' Each label is measured first so it can be right-aligned 25 px left of
                        ' the inner face, just left of the tick marks.
                        VB_Maßeinheit_Druck_Beschr = "[Pa]"
                        VB_Maßeinheit_Druck_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 20)

                        VB_Maßeinheit_Druck_2500_Beschr = "2500"
                        VB_Maßeinheit_Druck_2500_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_2500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        ' The top label sits 6 px above the top edge so the 7-point text is
                        ' centred on the highest tick.
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_2500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_2500_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6)

                        VB_Maßeinheit_Druck_2000_Beschr = "2000"
                        VB_Maßeinheit_Druck_2000_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_2000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        ' Labels step by 500 Pa, i.e. five 100-Pa factors apart: 84 px for the
                        ' 16.8 example.
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_2000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_2000_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 5)

                        VB_Maßeinheit_Druck_1500_Beschr = "1500"
                        VB_Maßeinheit_Druck_1500_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_1500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_1500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_1500_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 10)

                        VB_Maßeinheit_Druck_1000_Beschr = "1000"
                        VB_Maßeinheit_Druck_1000_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_1000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_1000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_1000_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 15)

                        VB_Maßeinheit_Druck_500_Beschr = "500"
                        VB_Maßeinheit_Druck_500_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_500_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 20)

                        VB_Maßeinheit_Druck_0_Beschr = "0"
                        VB_Maßeinheit_Druck_0_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_0_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        ' Twenty-five factors below the top is the bottom edge, where 0 Pa lies.
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_0_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_0_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 25)

                    Case 1, 2

                        VB_Maßeinheit_Druck_Beschr = "[Pa]"
                        VB_Maßeinheit_Druck_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 20)

                        ' Same layout for the 4500 Pa scale with nine labels, 4500 at the top down
                        ' to 0 at 45 factors below it.
                        VB_Maßeinheit_Druck_4500_Beschr = "4500"
                        VB_Maßeinheit_Druck_4500_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_4500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_4500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_4500_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6)

                        VB_Maßeinheit_Druck_4000_Beschr = "4000"
                        VB_Maßeinheit_Druck_4000_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_4000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_4000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_4000_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 5)

                        VB_Maßeinheit_Druck_3500_Beschr = "3500"
                        VB_Maßeinheit_Druck_3500_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_3500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_3500_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_3500_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 10)

                        VB_Maßeinheit_Druck_3000_Beschr = "3000"
                        VB_Maßeinheit_Druck_3000_Werte_Beschr = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_3000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_3000_Beschr, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_3000_Werte_Beschr.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 15)

                        VB_Maßeinheit_Druck_2500_Beschr_4500 = "2500"
                        VB_Maßeinheit_Druck_2500_Werte_Beschr_4500 = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_2500_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_2500_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_2500_Werte_Beschr_4500.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 20)

                        VB_Maßeinheit_Druck_2000_Beschr_4500 = "2000"
                        VB_Maßeinheit_Druck_2000_Werte_Beschr_4500 = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_2000_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_2000_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_2000_Werte_Beschr_4500.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 25)

                        VB_Maßeinheit_Druck_1500_Beschr_4500 = "1500"
                        VB_Maßeinheit_Druck_1500_Werte_Beschr_4500 = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_1500_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_1500_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_1500_Werte_Beschr_4500.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 30)

                        VB_Maßeinheit_Druck_1000_Beschr_4500 = "1000"
                        VB_Maßeinheit_Druck_1000_Werte_Beschr_4500 = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_1000_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_1000_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_1000_Werte_Beschr_4500.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 35)

                        VB_Maßeinheit_Druck_500_Beschr_4500 = "500"
                        VB_Maßeinheit_Druck_500_Werte_Beschr_4500 = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_500_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_500_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_500_Werte_Beschr_4500.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 40)

                        VB_Maßeinheit_Druck_0_Beschr_4500 = "0"
                        VB_Maßeinheit_Druck_0_Werte_Beschr_4500 = Grafikflaeche.MeasureString(VB_Maßeinheit_Druck_0_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett)
                        Grafikflaeche.DrawString(VB_Maßeinheit_Druck_0_Beschr_4500, Font_Festformat_Arial_Beschriftung_Tau_7Fett, Brushes.Red, VB_Einheit_Temp(1) - 25 - VB_Maßeinheit_Druck_0_Werte_Beschr_4500.Width, VB_y_Temp_Richtung(1) - 6 + VB_Kurve_Periode_y_Skal_Druck_Ausgabe * 45)

                End Select

                ' From here on the factor is pixels per Pa, so a pressure P is plotted at the
                ' bottom edge minus P times the factor, e.g. 1000 Pa at 455 − 0.168 × 1000 = 287.
                VB_Kurve_Periode_y_Skal_Druck_Ausgabe = VB_Kurve_Periode_y_Skal_Druck_Ausgabe / 100

                '==============================================================================================================
                'Berechnung des Dampfdruckes als Bestandteil der Kondensatberechnung
                '==============================================================================================================

                Dim Dampfdruck_Delta As Single
                Dim Temperatur_Delta As Single
                Dim Dampf_Fehlerkorr As Single

                ' Temperature difference between inside and outside, e.g. 20 − (−10) = 30.
                Temperatur_Delta = Bauteil.Tau_Temp_Innen - Bauteil.Tau_Temp_Aussen

                ' Although named as a pressure difference, the product of U and the temperature
                ' difference is used as a heat flux: multiplied by a sum of resistances below it
                ' gives the temperature drop to that point, e.g. 0.581 × 30 ≈ 17.4.
                Dampfdruck_Delta = Bauteil.UWert * Temperatur_Delta

                'Sättigungsdampfdrücke an den Oberflächen
                Bauteilauswertung.Dampf(0) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen)
                ' Dampf index layout: 0 inside air, 1 inner surface, n+1 the boundary after layer
                ' n, 16 the outer surface, 17 outside air; each holds what Wert_DampfDruck returns
                ' for that point's temperature.
                Bauteilauswertung.Dampf(17) = Wert_DampfDruck(Bauteil.Tau_Temp_Aussen)
                ' Inner surface temperature is the inside temperature minus flux times RSI, e.g.
                ' 20 − 17.4 × 0.13 ≈ 17.7.
                Bauteilauswertung.Dampf(1) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * Bauteil.RSI)
                ' With VB_Schrift_Temp 0 each curve point gets its value in Pa, 2 px right of the
                ' boundary and 10 px above the point.
                If VB_Schrift_Temp = 0 Then
                    Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(1), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(1) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(1) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                End If

                '==============================================================================================================
                'Sättigungsdampfdruck an den Schichtgrenzen berechnen und in die Grafik eintragen
                '==============================================================================================================

                If Bauteil.Dicke(1) > 0 Then
                    ' Bauteilauswertung.Lambda stores the layer's thermal resistance, not a
                    ' conductivity: 2400/10000/0.8 = 0.3 in the example.
                    Bauteilauswertung.Lambda(1) = Bauteil.Dicke(1) / 10000 / Bauteil.Lambda(1)
                    ' The boundary temperature uses the running sum of RSI and all resistances up
                    ' to this layer: 20 − 17.4 × 0.43 ≈ 12.5 after layer 1.
                    Bauteilauswertung.Dampf(2) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1)))
                    ' Segment of the red curve across the layer from the previous boundary value
                    ' to this one, both measured up from the bottom edge.
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(1) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(2), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(2) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)

                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(2), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(2) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(2) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If

                    ' Dampf_Fehlerkorr ends up holding the number of the last layer with positive
                    ' Dicke.
                    Dampf_Fehlerkorr = 1

                    'Sättigungsdruck einzeichnen
                    Dim SättigungVonS(4) As Single

                    ' Short curve through the inner surface zone, drawn left of the wall between
                    ' the pressure axis and the inner face: index 1 is the height of the
                    ' inside-air value, index 4 that of the surface value.
                    SättigungVonS(1) = VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(0) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe
                    SättigungVonS(4) = VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(1) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe

                    ' The middle points lie at 3/6 and 5/6 of the height change, e.g. from y 200
                    ' to 260 they are 230 and 250, so the curve falls steeply first and flattens
                    ' toward the wall; this short curve is drawn only when layer 1 has positive
                    ' Dicke.
                    SättigungVonS(2) = SättigungVonS(1) + (SättigungVonS(4) - SättigungVonS(1)) / 6 * 3
                    SättigungVonS(3) = SättigungVonS(1) + (SättigungVonS(4) - SättigungVonS(1)) / 6 * 5

                    ' The x steps are 6, 6 and 8 px from the axis at −20 to the inner face.
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(1) - 20, SättigungVonS(1), VB_Einheit_Temp(1) - 14, SättigungVonS(2))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(1) - 14, SättigungVonS(2), VB_Einheit_Temp(1) - 8, SättigungVonS(3))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(1) - 8, SättigungVonS(3), VB_Einheit_Temp(1), SättigungVonS(4))

                Else
                    ' A skipped layer passes the previous boundary value on and gets resistance 0,
                    ' so the running sums of later layers stay correct.
                    Bauteilauswertung.Dampf(2) = Bauteilauswertung.Dampf(1)
                    Bauteilauswertung.Lambda(1) = 0
                End If

                If Bauteil.Dicke(2) > 0 Then
                    Bauteilauswertung.Lambda(2) = Bauteil.Dicke(2) / 10000 / Bauteil.Lambda(2)
                    ' Same pattern for every following layer: add this layer's resistance to the
                    ' sum, derive the value at its right boundary, draw the segment and optionally
                    ' its label.
                    Bauteilauswertung.Dampf(3) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(2), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(2) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(3), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(3) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(3), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(3) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(3) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 2
                Else
                    Bauteilauswertung.Dampf(3) = Bauteilauswertung.Dampf(2)
                    Bauteilauswertung.Lambda(2) = 0
                End If

                If Bauteil.Dicke(3) > 0 Then
                    Bauteilauswertung.Lambda(3) = Bauteil.Dicke(3) / 10000 / Bauteil.Lambda(3)
                    Bauteilauswertung.Dampf(4) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(3), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(3) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(4), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(4) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(4), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(4) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(4) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 3
                Else
                    Bauteilauswertung.Dampf(4) = Bauteilauswertung.Dampf(3)
                    Bauteilauswertung.Lambda(3) = 0
                End If

                If Bauteil.Dicke(4) > 0 Then
                    Bauteilauswertung.Lambda(4) = Bauteil.Dicke(4) / 10000 / Bauteil.Lambda(4)
                    Bauteilauswertung.Dampf(5) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(4), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(4) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(5), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(5) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(5), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(5) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(5) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 4
                Else
                    Bauteilauswertung.Dampf(5) = Bauteilauswertung.Dampf(4)
                    Bauteilauswertung.Lambda(4) = 0
                End If

                If Bauteil.Dicke(5) > 0 Then
                    Bauteilauswertung.Lambda(5) = Bauteil.Dicke(5) / 10000 / Bauteil.Lambda(5)
                    Bauteilauswertung.Dampf(6) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(5), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(5) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(6), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(6) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(6), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(6) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(6) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 5
                Else
                    Bauteilauswertung.Dampf(6) = Bauteilauswertung.Dampf(5)
                    Bauteilauswertung.Lambda(5) = 0
                End If

                If Bauteil.Dicke(6) > 0 Then
                    Bauteilauswertung.Lambda(6) = Bauteil.Dicke(6) / 10000 / Bauteil.Lambda(6)
                    Bauteilauswertung.Dampf(7) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(6), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(6) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(7), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(7) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(7), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(7) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(7) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 6
                Else
                    Bauteilauswertung.Dampf(7) = Bauteilauswertung.Dampf(6)
                    Bauteilauswertung.Lambda(6) = 0
                End If

                If Bauteil.Dicke(7) > 0 Then
                    Bauteilauswertung.Lambda(7) = Bauteil.Dicke(7) / 10000 / Bauteil.Lambda(7)
                    Bauteilauswertung.Dampf(8) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(7), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(7) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(8), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(8) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(8), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(8) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(8) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 7
                Else
                    Bauteilauswertung.Dampf(8) = Bauteilauswertung.Dampf(7)
                    Bauteilauswertung.Lambda(7) = 0
                End If

                If Bauteil.Dicke(8) > 0 Then
                    Bauteilauswertung.Lambda(8) = Bauteil.Dicke(8) / 10000 / Bauteil.Lambda(8)
                    Bauteilauswertung.Dampf(9) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(8), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(8) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(9), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(9) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(9), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(9) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(9) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 8
                Else
                    Bauteilauswertung.Dampf(9) = Bauteilauswertung.Dampf(8)
                    Bauteilauswertung.Lambda(8) = 0
                End If


                If Bauteil.Dicke(9) > 0 Then
                    Bauteilauswertung.Lambda(9) = Bauteil.Dicke(9) / 10000 / Bauteil.Lambda(9)
                    Bauteilauswertung.Dampf(10) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(9), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(9) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(10), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(10) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(10), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(10) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(10) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If

                    Dampf_Fehlerkorr = 9
                Else
                    Bauteilauswertung.Dampf(10) = Bauteilauswertung.Dampf(9)
                    Bauteilauswertung.Lambda(9) = 0
                End If

                If Bauteil.Dicke(10) > 0 Then
                    Bauteilauswertung.Lambda(10) = Bauteil.Dicke(10) / 10000 / Bauteil.Lambda(10)
                    Bauteilauswertung.Dampf(11) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(10), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(10) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(11), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(11) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(11), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(11) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(11) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 10
                Else
                    Bauteilauswertung.Dampf(11) = Bauteilauswertung.Dampf(10)
                    Bauteilauswertung.Lambda(10) = 0
                End If

                If Bauteil.Dicke(11) > 0 Then
                    Bauteilauswertung.Lambda(11) = Bauteil.Dicke(11) / 10000 / Bauteil.Lambda(11)
                    Bauteilauswertung.Dampf(12) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(11), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(11) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(12), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(12) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(12), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(12) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(12) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 11
                Else
                    Bauteilauswertung.Dampf(12) = Bauteilauswertung.Dampf(11)
                    Bauteilauswertung.Lambda(11) = 0
                End If

                If Bauteil.Dicke(12) > 0 Then
                    Bauteilauswertung.Lambda(12) = Bauteil.Dicke(12) / 10000 / Bauteil.Lambda(12)
                    Bauteilauswertung.Dampf(13) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(12), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(12) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(13), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(13) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(13), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(13) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(13) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 12
                Else
                    Bauteilauswertung.Dampf(13) = Bauteilauswertung.Dampf(12)
                    Bauteilauswertung.Lambda(12) = 0
                End If

                If Bauteil.Dicke(13) > 0 Then
                    Bauteilauswertung.Lambda(13) = Bauteil.Dicke(13) / 10000 / Bauteil.Lambda(13)
                    Bauteilauswertung.Dampf(14) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(13), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(13) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(14), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(14) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(14), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(14) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(14) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 13
                Else
                    Bauteilauswertung.Dampf(14) = Bauteilauswertung.Dampf(13)
                    Bauteilauswertung.Lambda(13) = 0
                End If

                If Bauteil.Dicke(14) > 0 Then
                    Bauteilauswertung.Lambda(14) = Bauteil.Dicke(14) / 10000 / Bauteil.Lambda(14)
                    Bauteilauswertung.Dampf(15) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13) + Bauteilauswertung.Lambda(14)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(14), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(14) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(15), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(15) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(15), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(15) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(15) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 14
                Else
                    Bauteilauswertung.Dampf(15) = Bauteilauswertung.Dampf(14)
                    Bauteilauswertung.Lambda(14) = 0
                End If

                If Bauteil.Dicke(15) > 0 Then
                    Bauteilauswertung.Lambda(15) = Bauteil.Dicke(15) / 10000 / Bauteil.Lambda(15)
                    ' The last boundary is the outer surface; RSE is not part of this sum, so this
                    ' value differs from the outside-air value in Dampf(17). In the example it is
                    ' 20 − 17.4 × 1.68 ≈ −9.3 instead of −10.
                    Bauteilauswertung.Dampf(16) = Wert_DampfDruck(Bauteil.Tau_Temp_Innen - Dampfdruck_Delta * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13) + Bauteilauswertung.Lambda(14) + Bauteilauswertung.Lambda(15)))
                    Grafikflaeche.DrawLine(Stift_Tau_1_6, VB_Einheit_Temp(15), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(15) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(16), VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(16) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                    If VB_Schrift_Temp = 0 Then
                        Grafikflaeche.DrawString(FormatNumber(Bauteilauswertung.Dampf(16), 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Red, VB_Einheit_Temp(16) + 2, VB_y_Temp_Richtung(2) - Bauteilauswertung.Dampf(16) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                    End If
                    Dampf_Fehlerkorr = 15
                Else
                    Bauteilauswertung.Dampf(16) = Bauteilauswertung.Dampf(15)
                    Bauteilauswertung.Lambda(15) = 0
                End If

                ' Index n holds layer n's diffusion thickness in metres, index 0 their sum;
                ' DampfDelta_Sd(n) holds the thickness still ahead after layer n.
                Dim DampfSd(15) As Single
                Dim DampfDelta_Sd(15) As Single

                For VB_Zaehl_Bauteil_Schleife = 0 To 15
                    ' Condensation flags for the inner surface (0) and each layer boundary (1 to
                    ' 15) are cleared on every call, so only the current drawing sets them.
                    Dampf_Fehler(VB_Zaehl_Bauteil_Schleife) = 0
                Next

                Dim Dampf_Tau_Feucht_Aussen As Single
                Dim Dampf_Tau_Feucht_Innen As Single

                ' Partial vapour pressures of outside and inside air: relative humidity in percent
                ' over 100 times the value Wert_DampfDruck returns for the air temperature.
                Dampf_Tau_Feucht_Aussen = Bauteil.Tau_Feucht_Aussen / 100 * Wert_DampfDruck(Bauteil.Tau_Temp_Aussen)
                Dampf_Tau_Feucht_Innen = Bauteil.Tau_Feucht_Innen / 100 * Wert_DampfDruck(Bauteil.Tau_Temp_Innen)

                ' Dicke times Mue_Min in metres: 2400 × 10 / 10000 = 2.4 for layer 1 and 500 × 100
                ' / 10000 = 5.0 for layer 2 of the example; empty layers give 0.
                DampfSd(1) = Bauteil.Dicke(1) * Bauteil.Mue_Min(1) / 10000
                DampfSd(2) = Bauteil.Dicke(2) * Bauteil.Mue_Min(2) / 10000
                DampfSd(3) = Bauteil.Dicke(3) * Bauteil.Mue_Min(3) / 10000
                DampfSd(4) = Bauteil.Dicke(4) * Bauteil.Mue_Min(4) / 10000
                DampfSd(5) = Bauteil.Dicke(5) * Bauteil.Mue_Min(5) / 10000
                DampfSd(6) = Bauteil.Dicke(6) * Bauteil.Mue_Min(6) / 10000
                DampfSd(7) = Bauteil.Dicke(7) * Bauteil.Mue_Min(7) / 10000
                DampfSd(8) = Bauteil.Dicke(8) * Bauteil.Mue_Min(8) / 10000
                DampfSd(9) = Bauteil.Dicke(9) * Bauteil.Mue_Min(9) / 10000
                DampfSd(10) = Bauteil.Dicke(10) * Bauteil.Mue_Min(10) / 10000
                DampfSd(11) = Bauteil.Dicke(11) * Bauteil.Mue_Min(11) / 10000
                DampfSd(12) = Bauteil.Dicke(12) * Bauteil.Mue_Min(12) / 10000
                DampfSd(13) = Bauteil.Dicke(13) * Bauteil.Mue_Min(13) / 10000
                DampfSd(14) = Bauteil.Dicke(14) * Bauteil.Mue_Min(14) / 10000
                DampfSd(15) = Bauteil.Dicke(15) * Bauteil.Mue_Min(15) / 10000
                ' Total diffusion thickness, 7.4 m in the example, the same quantity as the
                ' horizontal scale total divided by 10000.
                DampfSd(0) = DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10) + DampfSd(11) + DampfSd(12) + DampfSd(13) + DampfSd(14) + DampfSd(15)

                ' Thickness remaining toward the outside after each layer: 7.4 − 2.4 = 5.0 after
                ' layer 1, 0 after layer 2; index 15 is always the total minus itself and is not
                ' used further.
                DampfDelta_Sd(1) = DampfSd(0) - DampfSd(1)
                DampfDelta_Sd(2) = DampfSd(0) - (DampfSd(1) + DampfSd(2))
                DampfDelta_Sd(3) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3))
                DampfDelta_Sd(4) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4))
                DampfDelta_Sd(5) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5))
                DampfDelta_Sd(6) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6))
                DampfDelta_Sd(7) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7))
                DampfDelta_Sd(8) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8))
                DampfDelta_Sd(9) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9))
                DampfDelta_Sd(10) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10))
                DampfDelta_Sd(11) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10) + DampfSd(11))
                DampfDelta_Sd(12) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10) + DampfSd(11) + DampfSd(12))
                DampfDelta_Sd(13) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10) + DampfSd(11) + DampfSd(12) + DampfSd(13))
                DampfDelta_Sd(14) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10) + DampfSd(11) + DampfSd(12) + DampfSd(13) + DampfSd(14))
                DampfDelta_Sd(15) = DampfSd(0) - (DampfSd(1) + DampfSd(2) + DampfSd(3) + DampfSd(4) + DampfSd(5) + DampfSd(6) + DampfSd(7) + DampfSd(8) + DampfSd(9) + DampfSd(10) + DampfSd(11) + DampfSd(12) + DampfSd(13) + DampfSd(14) + DampfSd(15))

                ' Because x is proportional to diffusion thickness, the straight dotted line
                ' between the inside and outside partial pressures is the pressure profile when
                ' nothing caps it; the green line is compared against it visually.
                Grafikflaeche.DrawLine(Stift_Tau_1_0_Sicke_Dash_Punkt, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) - Dampf_Tau_Feucht_Innen * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(16), VB_y_Temp_Richtung(2) - Dampf_Tau_Feucht_Aussen * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)


                ' Druck_PSw and erster_Punkt_X_Achse form the vertex list of the green polyline,
                ' pressure and x per vertex; VB_Niveau_Druck_Gradient counts the vertices written
                ' so far.
                Dim Druck_PSi(15) As Single
                Dim DruckDelta_Sd(15) As Single
                Dim erster_Punkt_X_Achse(15) As Single
                Dim Druck_PSw(15) As Single

                Dim VB_Zaehler_Koord As Single

                '==========================================================================================================================
                ' Festlegung y - Positionierung der Legende zur Dampfdruck Berechnung
                '==========================================================================================================================

                Dim VB_Legende_y_Poss As Single

                '==========================================================================================================================
                ' Bestimmen der Innenwanddrücke aus Berechnung und Sättigungsdruck
                '==========================================================================================================================

                Dim Druck_Temp As Single
                Dim VB_Niveau_Druck_Gradient As Single

                VB_Niveau_Druck_Gradient = 0

                ' Condensation legend starts at row 23, i.e. (23 − 1) × 12 = 264 px below the plot
                ' top, under the U-value block.
                VB_Legende_y_Poss = 23

                If VB_Legende = 1 Then
                    Grafikflaeche.DrawString(My.Resources.Beschriftung_Feuchtigkeit_am, Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                End If

                ' The row counter advances even when the legend is off, so the row positions below
                ' do not depend on VB_Legende.
                VB_Legende_y_Poss = VB_Legende_y_Poss + 1

                ' Green stub from the pressure axis to the inner face at the inside partial
                ' pressure, marking where the polyline starts.
                Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(1) - 20, VB_y_Temp_Richtung(2) - Dampf_Tau_Feucht_Innen * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, VB_Einheit_Temp(1), VB_y_Temp_Richtung(2) - Dampf_Tau_Feucht_Innen * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                If VB_Schrift_Temp = 0 Then
                    Grafikflaeche.DrawString(FormatNumber(Dampf_Tau_Feucht_Innen, 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Green, VB_Einheit_Temp(1) + 2, VB_y_Temp_Richtung(2) - Dampf_Tau_Feucht_Innen * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                End If

                ' Bestimmen der Niveaudrücke im Uebergang von Schicht zu Schicht
                Druck_Temp = Dampf_Tau_Feucht_Innen

                ' Inside partial pressure kept in a class-level field that outlives this call.
                Berechnung_Druck_Pi = Dampf_Tau_Feucht_Innen

                ' Vertex 0 is the inside partial pressure at the inner face.
                Druck_PSw(VB_Niveau_Druck_Gradient) = Druck_Temp

                erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(1)

                VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                ' When the inside partial pressure exceeds the inner-surface value, condensation
                ' at the inner surface is recorded and the line is capped there.
                If Dampf_Tau_Feucht_Innen > Bauteilauswertung.Dampf(1) Then
                    DruckDelta_Sd(0) = Bauteilauswertung.Dampf(1)

                    Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(0)

                    ' The capped vertex shares the inner-face x with vertex 0, so the polyline
                    ' drops vertically from the air pressure to the surface value.
                    erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(1)

                    VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                    ' Bestimmen Kondensationsart im Verlauf der Schichten
                    If VB_Legende = 1 Then
                        Grafikflaeche.DrawString(My.Resources.Beschriftung_An_der_Wandinnenseite, Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                    End If

                    ' Flag 0 marks condensation at the inner surface.
                    Dampf_Fehler(0) = 1

                    'Ersetzen der Senkrechten Beschriftung durch den Kopf eines Dreiecks
                    Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(1), VB_y_Temp_Richtung(1), VB_Einheit_Temp(1) - 10, VB_y_Temp_Richtung(1) - 6)
                    ' Each condensation point gets a downward-pointing triangle 20 px wide and 6
                    ' px high sitting on the plot top edge above that x.
                    Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(1), VB_y_Temp_Richtung(1), VB_Einheit_Temp(1) + 10, VB_y_Temp_Richtung(1) - 6)
                    Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(1) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(1) + 10, VB_y_Temp_Richtung(1) - 6)
                    VB_Legende_y_Poss = VB_Legende_y_Poss + 1

                    ' Stores the capped inner-surface pressure; without condensation the next
                    ' branch stores the uncapped inside pressure in the same slot.
                    Berechnung_Druck_Psw(0) = DruckDelta_Sd(0)
                Else
                    DruckDelta_Sd(0) = Dampf_Tau_Feucht_Innen
                    Berechnung_Druck_Psw(0) = Dampf_Tau_Feucht_Innen
                End If

                If Bauteil.Dicke(1) > 0 Then
                    ' Druck_Korr receives the pressure reached so far, the outside partial
                    ' pressure, the diffusion thickness still ahead and this layer's own
                    ' thickness; for layer 1 the thickness ahead is the total and the pressure is
                    ' the uncapped inside value.
                    DruckDelta_Sd(1) = Druck_Korr(Dampf_Tau_Feucht_Innen, Dampf_Tau_Feucht_Aussen, DampfSd(0), DampfSd(1))

                    ' If the result exceeds the boundary value at this layer's right edge, it is
                    ' capped to that value, and only then a vertex is added; uncapped boundaries
                    ' add none, so the polyline runs straight between capped points.
                    If DruckDelta_Sd(1) > Bauteilauswertung.Dampf(2) Then
                        DruckDelta_Sd(1) = Bauteilauswertung.Dampf(2)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(1)

                        ' The vertex x is the layer's right boundary, which is where the capped
                        ' boundary value belongs.
                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(2)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            ' Legend row naming the boundary, layer 1 to layer 2, on the next free
                            ' row.
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 1 " & My.Resources.Beschriftung_zu_Schicht & " 2", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If

                        ' Flag n marks condensation at the right boundary of layer n.
                        Dampf_Fehler(1) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(2), VB_y_Temp_Richtung(1), VB_Einheit_Temp(2) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(2), VB_y_Temp_Richtung(1), VB_Einheit_Temp(2) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(2) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(2) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(1) = DruckDelta_Sd(1)
                    ' Pressure after this layer, capped or not, kept in a class-level array
                    ' indexed by layer.
                    Berechnung_Druck_Psw(1) = DruckDelta_Sd(1)
                    Dampf_Fehlerkorr = 1
                Else
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    DruckDelta_Sd(1) = Dampf_Tau_Feucht_Innen
                    ' Slot 1 is filled even for an empty layer 1, because later layers read the
                    ' value from the previous slot.
                    Berechnung_Druck_Psw(1) = Dampf_Tau_Feucht_Innen
                End If

                If Bauteil.Dicke(2) > 0 Then
                    ' From layer 2 on, the pressure after the previous layer (possibly capped) and
                    ' the thickness still ahead of this layer, DampfDelta_Sd of the previous
                    ' index, are passed in. With the example, layer 2 starts from layer 1's result
                    ' with 5.0 m ahead.
                    DruckDelta_Sd(2) = Druck_Korr(DruckDelta_Sd(1), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(1), DampfSd(2))

                    If DruckDelta_Sd(2) > Bauteilauswertung.Dampf(3) Then
                        DruckDelta_Sd(2) = Bauteilauswertung.Dampf(3)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(2)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(3)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 2 " & My.Resources.Beschriftung_zu_Schicht & " 3", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(2) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(3), VB_y_Temp_Richtung(1), VB_Einheit_Temp(3) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(3), VB_y_Temp_Richtung(1), VB_Einheit_Temp(3) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(3) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(3) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(2) = DruckDelta_Sd(2)
                    Berechnung_Druck_Psw(2) = DruckDelta_Sd(2)
                    Dampf_Fehlerkorr = 2
                Else
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    DruckDelta_Sd(2) = DruckDelta_Sd(1)
                    ' An empty layer carries the previous pressure on unchanged into both arrays.
                    Berechnung_Druck_Psw(2) = DruckDelta_Sd(1)
                End If

                If Bauteil.Dicke(3) > 0 Then
                    DruckDelta_Sd(3) = Druck_Korr(DruckDelta_Sd(2), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(2), DampfSd(3))

                    If DruckDelta_Sd(3) > Bauteilauswertung.Dampf(4) Then
                        DruckDelta_Sd(3) = Bauteilauswertung.Dampf(4)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(3)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(4)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 3 " & My.Resources.Beschriftung_zu_Schicht & " 4", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(3) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(4), VB_y_Temp_Richtung(1), VB_Einheit_Temp(4) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(4), VB_y_Temp_Richtung(1), VB_Einheit_Temp(4) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(4) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(4) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(3) = DruckDelta_Sd(3)
                    Berechnung_Druck_Psw(3) = DruckDelta_Sd(3)
                    Dampf_Fehlerkorr = 3
                Else
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    DruckDelta_Sd(3) = DruckDelta_Sd(2)
                    Berechnung_Druck_Psw(3) = DruckDelta_Sd(2)
                End If

                If Bauteil.Dicke(4) > 0 Then
                    ' Layer 4 follows the same chain, starting from layer 3's result and capping
                    ' against the boundary value after layer 4.
                    DruckDelta_Sd(4) = Druck_Korr(DruckDelta_Sd(3), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(3), DampfSd(4))
                    If DruckDelta_Sd(4) > Bauteilauswertung.Dampf(5) Then
                        DruckDelta_Sd(4) = Bauteilauswertung.Dampf(5)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(4)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(5)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 4 " & My.Resources.Beschriftung_zu_Schicht & " 5", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(4) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(5), VB_y_Temp_Richtung(1), VB_Einheit_Temp(5) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(5), VB_y_Temp_Richtung(1), VB_Einheit_Temp(5) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(5) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(5) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(4) = DruckDelta_Sd(4)
                    Berechnung_Druck_Psw(4) = DruckDelta_Sd(4)
                    Dampf_Fehlerkorr = 4
                Else
                    DruckDelta_Sd(4) = DruckDelta_Sd(3)
                    Berechnung_Druck_Psw(4) = DruckDelta_Sd(3)
                End If

                If Bauteil.Dicke(5) > 0 Then
                    DruckDelta_Sd(5) = Druck_Korr(DruckDelta_Sd(4), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(4), DampfSd(5))

                    If DruckDelta_Sd(5) > Bauteilauswertung.Dampf(6) Then
                        DruckDelta_Sd(5) = Bauteilauswertung.Dampf(6)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(5)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(6)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 5 " & My.Resources.Beschriftung_zu_Schicht & " 6", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If

                        Dampf_Fehler(5) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(6), VB_y_Temp_Richtung(1), VB_Einheit_Temp(6) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(6), VB_y_Temp_Richtung(1), VB_Einheit_Temp(6) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(6) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(6) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(5) = DruckDelta_Sd(5)
                    Berechnung_Druck_Psw(5) = DruckDelta_Sd(5)
                    Dampf_Fehlerkorr = 5
                Else
                    DruckDelta_Sd(5) = DruckDelta_Sd(4)
                    Berechnung_Druck_Psw(5) = DruckDelta_Sd(4)
                End If

                If Bauteil.Dicke(6) > 0 Then
                    DruckDelta_Sd(6) = Druck_Korr(DruckDelta_Sd(5), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(5), DampfSd(6))

                    If DruckDelta_Sd(6) > Bauteilauswertung.Dampf(7) Then
                        DruckDelta_Sd(6) = Bauteilauswertung.Dampf(7)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(6)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(7)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 6 " & My.Resources.Beschriftung_zu_Schicht & " 7", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If

                        Dampf_Fehler(6) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(7), VB_y_Temp_Richtung(1), VB_Einheit_Temp(7) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(7), VB_y_Temp_Richtung(1), VB_Einheit_Temp(7) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(7) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(7) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(6) = DruckDelta_Sd(6)
                    Berechnung_Druck_Psw(6) = DruckDelta_Sd(6)
                    Dampf_Fehlerkorr = 6
                Else
                    DruckDelta_Sd(6) = DruckDelta_Sd(5)
                    Berechnung_Druck_Psw(6) = DruckDelta_Sd(5)
                End If

                If Bauteil.Dicke(7) > 0 Then
                    DruckDelta_Sd(7) = Druck_Korr(DruckDelta_Sd(6), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(6), DampfSd(7))

                    If DruckDelta_Sd(7) > Bauteilauswertung.Dampf(8) Then
                        DruckDelta_Sd(7) = Bauteilauswertung.Dampf(8)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(7)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(8)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 7 " & My.Resources.Beschriftung_zu_Schicht & " 8", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(7) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(8), VB_y_Temp_Richtung(1), VB_Einheit_Temp(8) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(8), VB_y_Temp_Richtung(1), VB_Einheit_Temp(8) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(8) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(8) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(7) = DruckDelta_Sd(7)
                    Berechnung_Druck_Psw(7) = DruckDelta_Sd(7)
                    Dampf_Fehlerkorr = 7
                Else
                    DruckDelta_Sd(7) = DruckDelta_Sd(6)
                    Berechnung_Druck_Psw(7) = DruckDelta_Sd(6)
                End If

                If Bauteil.Dicke(8) > 0 Then
                    ' Layer 8, same chain; its possible vertex lies at the boundary between layers
                    ' 8 and 9.
                    DruckDelta_Sd(8) = Druck_Korr(DruckDelta_Sd(7), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(7), DampfSd(8))

                    If DruckDelta_Sd(8) > Bauteilauswertung.Dampf(9) Then
                        DruckDelta_Sd(8) = Bauteilauswertung.Dampf(9)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(8)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(9)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 8 " & My.Resources.Beschriftung_zu_Schicht & " 9", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(8) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(9), VB_y_Temp_Richtung(1), VB_Einheit_Temp(9) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(9), VB_y_Temp_Richtung(1), VB_Einheit_Temp(9) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(9) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(9) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(8) = DruckDelta_Sd(8)
                    Berechnung_Druck_Psw(8) = DruckDelta_Sd(8)
                    Dampf_Fehlerkorr = 8
                Else
                    DruckDelta_Sd(8) = DruckDelta_Sd(7)
                    Berechnung_Druck_Psw(8) = DruckDelta_Sd(7)
                End If


                If Bauteil.Dicke(9) > 0 Then
                    DruckDelta_Sd(9) = Druck_Korr(DruckDelta_Sd(8), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(8), DampfSd(9))

                    If DruckDelta_Sd(9) > Bauteilauswertung.Dampf(10) Then
                        DruckDelta_Sd(9) = Bauteilauswertung.Dampf(10)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(9)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(10)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 9 " & My.Resources.Beschriftung_zu_Schicht & " 10", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(9) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(10), VB_y_Temp_Richtung(1), VB_Einheit_Temp(10) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(10), VB_y_Temp_Richtung(1), VB_Einheit_Temp(10) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(10) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(10) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(9) = DruckDelta_Sd(9)
                    Berechnung_Druck_Psw(9) = DruckDelta_Sd(9)
                    Dampf_Fehlerkorr = 9
                Else
                    DruckDelta_Sd(9) = DruckDelta_Sd(8)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(9) = DruckDelta_Sd(8)
                End If

                If Bauteil.Dicke(10) > 0 Then
                    ' Layer 10, same chain; the thickness ahead comes from DampfDelta_Sd(9).
                    DruckDelta_Sd(10) = Druck_Korr(DruckDelta_Sd(9), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(9), DampfSd(10))

                    If DruckDelta_Sd(10) > Bauteilauswertung.Dampf(11) Then
                        DruckDelta_Sd(10) = Bauteilauswertung.Dampf(11)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(10)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(11)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 10 " & My.Resources.Beschriftung_zu_Schicht & " 11", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If

                        Dampf_Fehler(10) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(11), VB_y_Temp_Richtung(1), VB_Einheit_Temp(11) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(11), VB_y_Temp_Richtung(1), VB_Einheit_Temp(11) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(11) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(11) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(10) = DruckDelta_Sd(10)
                    Berechnung_Druck_Psw(10) = DruckDelta_Sd(10)
                    Dampf_Fehlerkorr = 10
                Else
                    DruckDelta_Sd(10) = DruckDelta_Sd(9)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(10) = DruckDelta_Sd(9)
                End If

                If Bauteil.Dicke(11) > 0 Then
                    DruckDelta_Sd(11) = Druck_Korr(DruckDelta_Sd(10), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(10), DampfSd(11))

                    If DruckDelta_Sd(11) > Bauteilauswertung.Dampf(12) Then
                        DruckDelta_Sd(11) = Bauteilauswertung.Dampf(12)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(11)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(12)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 11 " & My.Resources.Beschriftung_zu_Schicht & " 12", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If

                        Dampf_Fehler(11) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(12), VB_y_Temp_Richtung(1), VB_Einheit_Temp(12) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(12), VB_y_Temp_Richtung(1), VB_Einheit_Temp(12) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(12) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(12) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(11) = DruckDelta_Sd(11)
                    Berechnung_Druck_Psw(11) = DruckDelta_Sd(11)
                    Dampf_Fehlerkorr = 11
                Else
                    DruckDelta_Sd(11) = DruckDelta_Sd(10)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(11) = DruckDelta_Sd(10)
                End If

                If Bauteil.Dicke(12) > 0 Then
                    DruckDelta_Sd(12) = Druck_Korr(DruckDelta_Sd(11), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(11), DampfSd(12))

                    If DruckDelta_Sd(12) > Bauteilauswertung.Dampf(13) Then
                        DruckDelta_Sd(12) = Bauteilauswertung.Dampf(13)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(12)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(13)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 12 " & My.Resources.Beschriftung_zu_Schicht & " 13", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If

                        Dampf_Fehler(12) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(13), VB_y_Temp_Richtung(1), VB_Einheit_Temp(13) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(13), VB_y_Temp_Richtung(1), VB_Einheit_Temp(13) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(13) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(13) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(12) = DruckDelta_Sd(12)
                    Berechnung_Druck_Psw(12) = DruckDelta_Sd(12)
                    Dampf_Fehlerkorr = 12
                Else
                    DruckDelta_Sd(12) = DruckDelta_Sd(11)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(12) = DruckDelta_Sd(11)
                End If

                If Bauteil.Dicke(13) > 0 Then
                    DruckDelta_Sd(13) = Druck_Korr(DruckDelta_Sd(12), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(12), DampfSd(13))

                    If DruckDelta_Sd(13) > Bauteilauswertung.Dampf(14) Then
                        DruckDelta_Sd(13) = Bauteilauswertung.Dampf(14)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(13)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(14)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 13 " & My.Resources.Beschriftung_zu_Schicht & " 14", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(13) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(14), VB_y_Temp_Richtung(1), VB_Einheit_Temp(14) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(14), VB_y_Temp_Richtung(1), VB_Einheit_Temp(14) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(14) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(14) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(13) = DruckDelta_Sd(13)
                    Berechnung_Druck_Psw(13) = DruckDelta_Sd(13)
                    Dampf_Fehlerkorr = 13
                Else
                    DruckDelta_Sd(13) = DruckDelta_Sd(12)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(13) = DruckDelta_Sd(12)
                End If

                If Bauteil.Dicke(14) > 0 Then
                    DruckDelta_Sd(14) = Druck_Korr(DruckDelta_Sd(13), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(13), DampfSd(14))

                    If DruckDelta_Sd(14) > Bauteilauswertung.Dampf(15) Then
                        DruckDelta_Sd(14) = Bauteilauswertung.Dampf(15)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(14)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(15)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1
                        If VB_Legende = 1 Then
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Uebergang_von_Schicht & " 14 " & My.Resources.Beschriftung_zu_Schicht & " 15", Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(14) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(15), VB_y_Temp_Richtung(1), VB_Einheit_Temp(15) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(15), VB_y_Temp_Richtung(1), VB_Einheit_Temp(15) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(15) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(15) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(14) = DruckDelta_Sd(14)
                    Berechnung_Druck_Psw(14) = DruckDelta_Sd(14)
                    Dampf_Fehlerkorr = 14
                Else
                    DruckDelta_Sd(14) = DruckDelta_Sd(13)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(14) = DruckDelta_Sd(13)
                End If

                If Bauteil.Dicke(15) > 0 Then
                    ' The last layer's boundary is the outer face, so a capped point here gets its
                    ' vertex at the right edge of the wall.
                    DruckDelta_Sd(15) = Druck_Korr(DruckDelta_Sd(14), Dampf_Tau_Feucht_Aussen, DampfDelta_Sd(14), DampfSd(15))

                    If DruckDelta_Sd(15) > Bauteilauswertung.Dampf(16) Then
                        DruckDelta_Sd(15) = Bauteilauswertung.Dampf(16)

                        Druck_PSw(VB_Niveau_Druck_Gradient) = DruckDelta_Sd(15)

                        erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(16)

                        VB_Niveau_Druck_Gradient = VB_Niveau_Druck_Gradient + 1

                        If VB_Legende = 1 Then
                            ' For the last layer the legend names the outer side instead of a
                            ' layer transition.
                            Grafikflaeche.DrawString(My.Resources.Beschriftung_Aussenseite, Font_Festformat_Arial_Beschriftung_Tau_8, Brushes.Black, VB_Kurve_Periode_Kopf_Tabelle_Breite + 10, VB_y_Temp_Richtung(1) + (VB_Legende_y_Poss - 1) * 12)
                        End If
                        Dampf_Fehler(15) = 1

                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(16), VB_y_Temp_Richtung(1), VB_Einheit_Temp(16) - 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(16), VB_y_Temp_Richtung(1), VB_Einheit_Temp(16) + 10, VB_y_Temp_Richtung(1) - 6)
                        Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, VB_Einheit_Temp(16) - 10, VB_y_Temp_Richtung(1) - 6, VB_Einheit_Temp(16) + 10, VB_y_Temp_Richtung(1) - 6)
                        VB_Legende_y_Poss = VB_Legende_y_Poss + 1
                    End If

                    Druck_PSi(15) = DruckDelta_Sd(15)
                    Berechnung_Druck_Psw(15) = DruckDelta_Sd(15)
                    Dampf_Fehlerkorr = 15
                Else
                    ' An empty layer 15 carries layer 14's pressure on as the final value.
                    DruckDelta_Sd(15) = DruckDelta_Sd(14)
                    'Selbe Berechnungsart wie oben und erhalten des selben xy-Achsenwertes wie bei einer neuen Schicht
                    Berechnung_Druck_Psw(15) = DruckDelta_Sd(14)
                End If

                Dim Druck_aussen As Single

                Druck_aussen = Dampf_Tau_Feucht_Aussen

                ' Outside partial pressure kept in a class-level field alongside the inside one.
                Berechnung_Druck_Pe = Dampf_Tau_Feucht_Aussen

                ' The outside partial pressure at the outer face is the final vertex; the counter
                ' is not advanced after it, so it is the end point of the last segment.
                Druck_PSw(VB_Niveau_Druck_Gradient) = Druck_aussen

                erster_Punkt_X_Achse(VB_Niveau_Druck_Gradient) = VB_Einheit_Temp(16)

                ' One green segment from each vertex to the next. With no condensation there are
                ' two vertices and a single straight line matching the dotted one; with one capped
                ' boundary there are three vertices and two segments meeting at the cap.
                For VB_Zaehler_Koord = 0 To VB_Niveau_Druck_Gradient - 1 Step 1
                    Grafikflaeche.DrawLine(Stift_Tau_1_0_Rot_Linie, erster_Punkt_X_Achse(VB_Zaehler_Koord), VB_y_Temp_Richtung(2) - Druck_PSw(VB_Zaehler_Koord) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe, erster_Punkt_X_Achse(VB_Zaehler_Koord + 1), VB_y_Temp_Richtung(2) - Druck_PSw(VB_Zaehler_Koord + 1) * VB_Kurve_Periode_y_Skal_Druck_Ausgabe)
                Next

                If VB_Schrift_Temp = 0 Then
                    ' Outside partial pressure value shown in green just right of the outer face,
                    ' like the inside value on the left.
                    Grafikflaeche.DrawString(FormatNumber(Druck_aussen, 0), Font_Festformat_Arial_Beschriftung_Tau_6, Brushes.Green, VB_Einheit_Temp(16) + 2, VB_y_Temp_Richtung(2) - Druck_aussen * VB_Kurve_Periode_y_Skal_Druck_Ausgabe - 10)
                End If

            End If

            ' Releases the Graphics object, fonts and pens created in this call once drawing is
            ' complete.
            Grafikflaeche.Dispose()
            Font_Festformat_Arial_Beschriftung_Tau_12_Fett.Dispose() : Font_Festformat_Arial_Beschriftung_Tau_9_Fett.Dispose() : Font_Festformat_Arial_Beschriftung_Tau_8.Dispose()
            Font_Festformat_Arial_Beschriftung_Tau_7Kursiv.Dispose() : Font_Festformat_Arial_Beschriftung_Tau_7Fett.Dispose() : Font_Festformat_Arial_Beschriftung_Tau_6.Dispose()
            Stift_Tau_1_0_Grau.Dispose() : Stift_Tau_1_6.Dispose() : Stift_Tau_1_0_Rot_Dash_Punkt.Dispose() : Stift_Tau_1_0_Rot_Linie.Dispose()
            Stift_Tau_1_6_Sicke.Dispose() : Stift_Tau_1_0_Sicke_Dash_Punkt.Dispose() : Stift_Tau_1_0_Feuchte_Twunge_Dash.Dispose()

            ' The bitmap has been the control's image since before drawing began; this assigns the
            ' same finished object once more.
            Grafik_Tau.Image = Grafikdaten_Tauperiode

            '=======================================================================================================================

        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
