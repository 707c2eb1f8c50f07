' Builds the temperature view for a wall of up to 15 layers held in Bauteil. It refills ListView
' with one row per layer between two surface rows, then draws on a new bitmap that replaces
' Grafik_Temp's image. Layer thicknesses become pixel bands. The U-value is computed from the
' surface and layer resistances and written to Bauteil.UWert. Two temperature curves are drawn
' across the layers, one from the Tau_Temp pair and one from the Dunst_Temp pair, and their
' interface values are stored in Bauteilauswertung in hundredths of a degree. Settings named
' VB_... choose render quality, legend, scale range and numeric labels.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Partial Public Class GlaserControl
    Inherits UserControl

#Region "Temperatur"

#Region "Grafik Temperatur"
    ''' <summary>
    ''' Temperaturverlauf im Schichtaufbau erzeugen und anzeigen
    ''' </summary>
    Private Sub Grafik_Temp_Aktualisieren()
        ' The whole body sits in one Try whose Catch at the end is empty. Any exception, whether
        ' from a conversion, a division or a drawing call, ends the method without reaching the
        ' caller. ListView, Grafik_Temp and the Bauteil and Bauteilauswertung values are then left
        ' exactly as far as the code got before the exception.
        Try
            ' Grafik_Temp is resized from the control's own size on every call, leaving 20 px of
            ' width and 38 px of height for the rest of the control. Every later coordinate is
            ' derived from these two values, so the resize has to happen before the bitmap is
            ' created at Grafik_Temp's size.
            Grafik_Temp.Width = Me.Width - 20
            Grafik_Temp.Height = Me.Height - 38
            ' A fresh 32-bit ARGB bitmap of exactly Grafik_Temp's size is the only drawing target.
            ' myGraphics, created from it, is used for every drawing call below and is disposed
            ' near the end of the Try.
            Dim myBitmap As New Bitmap(Grafik_Temp.Width, Grafik_Temp.Height, PixelFormat.Format32bppArgb)
            Dim myGraphics As Graphics = Graphics.FromImage(myBitmap)
            '###################
            'ListView Temperatur
            ListView.Clear()
            ' ListView.Clear above removes the columns as well as the items, so all five columns
            ' are rebuilt on each call. The Material column takes whatever width is left after the
            ' fixed 30 + 100 + 100 + 100 px columns and a 5 px margin. For example, a 600 px wide
            ' ListView gives Material 600 − 335 = 265 px.
            ListView.Columns.Add("Nr", 30, HorizontalAlignment.Left)
            ListView.Columns.Add("Material", CInt(ListView.Width - 330 - 5), HorizontalAlignment.Left)
            ListView.Columns.Add("Dicke [mm]", 100, HorizontalAlignment.Right)
            ListView.Columns.Add("Lambda [W/mK]", 100, HorizontalAlignment.Right)
            ListView.Columns.Add("R [m²K/W]", 100, HorizontalAlignment.Right)

            'Oberfläche Innen
            ListView.Items.Add(ListViewItemWert("", "Wärmeübergang Innen", "", "", RSI, Color.LightGray))

            ' Steigerung von 1 bis 15
            Dim i As Integer
            ' Layer rows are added in index order 1 to 15, each only when its Bauteil.Dicke is
            ' greater than Null. Dicke is kept in tenths of a millimetre: the thickness column
            ' divides by 10 to show mm, and the R column divides Dicke/Lambda by 10000 to get
            ' m²K/W. Example: Dicke 2000 with Lambda 0.8 shows 200 mm and R = 2000 / 0.8 / 10000 =
            ' 0.250.
            i = 1
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            ' The Nr column carries the layer index itself, not a running count. If a layer such
            ' as index 2 is skipped, the list jumps from 1 to 3, and the numbers stay consistent
            ' with the numbers drawn inside the wall picture and in the legend.
            i = 2
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 3
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 4
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            ' FormatNumber rounds the thickness to whole millimetres, Lambda to four decimals and
            ' R to three decimals, using the current culture's number format. A 12.5 mm layer
            ' (Dicke 125) is therefore listed as 13 mm, although its exact value is still used in
            ' every calculation below.
            i = 5
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 6
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 7
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 8
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 9
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 10
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 11
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 12
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 13
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            i = 14
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If
            ' The fifteenth block is the last layer slot. Any change to the number of layers would
            ' have to touch this list, the X and XHatch arrays, the R_ rectangles, the drawing
            ' blocks and both temperature passes together, because each of them is written out
            ' once per index.
            i = 15
            If Bauteil.Dicke(i) > Null Then
                ListView.Items.Add(ListViewItemWert(i, Bauteil.Bezeichnung(i), FormatNumber(Bauteil.Dicke(i) / 10, 0), FormatNumber(Bauteil.Lambda(i), 4), FormatNumber((Bauteil.Dicke(i) / Bauteil.Lambda(i)) / 10000, 3), Color.White))
            End If

            'Oberfläche Außen
            ListView.Items.Add(ListViewItemWert("", "Wärmeübergang Außen", "", "", RSE, Color.LightGray))
            '###################

            myGraphics.Clear(Color.White)
            ' The previous image is captured before the new bitmap is attached and is disposed
            ' afterwards, but only when it is a different object. This keeps repeated calls from
            ' accumulating bitmaps, and the bitmap just attached is never disposed here. Drawing
            ' on myBitmap continues after this assignment.
            Dim Bild_Alt As Image = Grafik_Temp.Image
            Grafik_Temp.Image = myBitmap
            If Bild_Alt IsNot Nothing AndAlso Bild_Alt IsNot myBitmap Then Bild_Alt.Dispose()
            ' Only the values 0 and 1 change the rendering settings; any other value keeps the
            ' Graphics defaults. The settings must be set before drawing, because they affect only
            ' the drawing calls that come after them.
            Select Case VB_Grafik_Qualitaet
                Case 0 ' hohe Geschwindigkeit, geringe Qualität
                    myGraphics.CompositingQuality = CompositingQuality.HighSpeed
                    myGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixel
                    myGraphics.SmoothingMode = SmoothingMode.HighSpeed
                Case 1 ' hohe Qualität, geringe Geschwindigkeit
                    myGraphics.CompositingQuality = CompositingQuality.HighQuality
                    myGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
                    myGraphics.SmoothingMode = SmoothingMode.HighQuality
            End Select
            '############################
            '############################
            '############################
            Dim L_Temperaturverlauf_im_Schichtaufbau As String = My.Resources.Beschriftung_Temperaturverlauf_im_Schichtaufbau
            ' The caption texts come from the project resources, so they follow the resource
            ' culture. The unit suffixes are fixed strings appended to those captions.
            Dim L_Dicke As String = My.Resources.Beschriftung_Dicke & ": "
            Dim L_Einheit_Dicke As String = " [cm]"
            Dim L_U_Wert As String = My.Resources.Beschriftung_U_Wert & ": "
            Dim L_Einheit_U_Wert As String = " [W/(m²*K)]"
            Dim L_Temperaturverlauf As String = My.Resources.Beschriftung_Temperaturverlauf
            Dim L_Tauperiode As String = My.Resources.Beschriftung_Tauperiode
            Dim L_Verdunstungsperiode As String = My.Resources.Beschriftung_Verdunstungsperiode
            Dim L_Schichte As String = My.Resources.Beschriftung_Schichtbereich & " " & My.Resources.Beschriftung_Nr & ". " & Bauteil.Schichtbereich
            Dim L_Proz As String = "[" & My.Resources.Beschriftung_Anteil & " " & Bauteil.Prozent & " %]"
            Dim L_Typ As String = Bauteil.Typ & " (" & Bauteil.RSI & "/" & Bauteil.RSE & ")"
            '############################
            '############################
            '############################
            Dim F_Title As New Font("Arial", CSng(12), FontStyle.Bold)
            ' All fonts are created again on each call and released together at the end of the
            ' Try. Sizes are in points. F_Links_5_fett is used for the layer numbers, the scale
            ' labels and the side captions; F_Mitte_4 is used for the per-interface temperature
            ' values.
            Dim F_Title_2 As New Font("Arial", CSng(9), FontStyle.Bold)
            Dim F_Mitte_6 As New Font("Arial Narrow", CSng(8))
            Dim F_Mitte_5 As New Font("Arial", CSng(7))
            Dim F_Links_5_fett As New Font("Arial", CSng(7), FontStyle.Bold)
            Dim F_Mitte_4 As New Font("Arial", CSng(6))
            Dim F_Kennung As New Font("Arial Narrow", CSng(10), FontStyle.Bold)
            '############################
            Dim Line_Kontur As New Pen(Color.Gray, 1)
            ' Line_Dunst (blue, 2 px) draws the curve computed from the Tau_Temp values and the
            ' matching Tauperiode legend swatch. Line_Temp_3 (green, 2 px) draws the curve from
            ' the Dunst_Temp values and the Verdunstungsperiode swatch. Line_Temp (blue, 1 px)
            ' draws the temperature axis, Line_Kontur (grey) draws outlines and the ruler, and
            ' Line_Schicht frames the whole wall.
            Dim Line_Dunst As New Pen(Color.Blue, 2)
            Dim Line_Temp As New Pen(Color.Blue, 1)
            Dim Line_Schicht As New Pen(Color.Black, 2)
            Dim Line_Temp_3 As New Pen(Color.Green, 2)
            '############################
            Dim X(16) As Single
            ' X(1)..X(16) are the 16 layer faces from the inner side to the outer side, and
            ' XHatch(1)..XHatch(15) are the layer centres. YMitte(1) and YMitte(2) are the top and
            ' bottom of the wall band. Index 0 of all three arrays is not used.
            Dim XHatch(16) As Single
            Dim YMitte(2) As Single
            '############################
            Dim DickeGesamt As Single = 0.0
            Dim Multi As Single = 0.0
            Dim Mitte As Single = 0.0
            Dim dyn As Single = 0.0
            '############################
            For n As Single = 1 To 15
                ' All 15 thicknesses are summed with no Null test, so DickeGesamt is the full wall
                ' thickness in tenths of a mm. It sets the horizontal scale, the ruler length and
                ' the thickness caption. The Single loop counter is converted to an integer array
                ' index.
                DickeGesamt += Bauteil.Dicke(n)
            Next
            '############################
            Dim Bauteilhoehe As Single
            ' The wall band is the bitmap height minus 80 px. It starts dyn (35 px) below YMitte's
            ' base, which leaves room for the title above it and for the ruler and its labels
            ' below it.
            Bauteilhoehe = CSng(Grafik_Temp.Height - 80)
            '############################
            dyn = 35
            ' theWidthT reserves a 300 px strip on the right for the legend, the U-value and the
            ' curve key. dyn doubles as the extra horizontal margin subtracted in Multi.
            Dim theWidthT As Single = 300
            ' Multi is the number of pixels per tenth of a millimetre. The width minus 35 px and
            ' the 300 px legend strip is shared by the whole wall. Example: a width of 800 and
            ' DickeGesamt 3000 (300 mm) give Multi = 465 / 3000 = 0.155, so a 200 mm layer becomes
            ' 310 px wide. The drawing block further down runs only when DickeGesamt is greater
            ' than Null.
            Multi = CSng((Grafik_Temp.Width - dyn - theWidthT) / DickeGesamt)
            Mitte = 60
            ' The legend column starts 255 px from the right edge. The wall ends at X(1) + (Width
            ' − 335), so the legend sits to the right of the wall's outer face.
            Dim XLegende As Single = Grafik_Temp.Width - (theWidthT - 45)
            ' Each boundary adds one layer's thickness times Multi, including layers that the row
            ' and drawing blocks skip. As a result X(16) − X(1) = DickeGesamt × Multi = Width −
            ' 335 px. Continuing the example above, X(2) = X(1) + 2000 × 0.155 = X(1) + 310.
            X(1) = Null + Mitte
            X(2) = X(1) + (Bauteil.Dicke(1) * Multi)
            X(3) = X(2) + (Bauteil.Dicke(2) * Multi)
            X(4) = X(3) + (Bauteil.Dicke(3) * Multi)
            X(5) = X(4) + (Bauteil.Dicke(4) * Multi)
            X(6) = X(5) + (Bauteil.Dicke(5) * Multi)
            X(7) = X(6) + (Bauteil.Dicke(6) * Multi)
            X(8) = X(7) + (Bauteil.Dicke(7) * Multi)
            X(9) = X(8) + (Bauteil.Dicke(8) * Multi)
            X(10) = X(9) + (Bauteil.Dicke(9) * Multi)
            X(11) = X(10) + (Bauteil.Dicke(10) * Multi)
            X(12) = X(11) + (Bauteil.Dicke(11) * Multi)
            X(13) = X(12) + (Bauteil.Dicke(12) * Multi)
            X(14) = X(13) + (Bauteil.Dicke(13) * Multi)
            X(15) = X(14) + (Bauteil.Dicke(14) * Multi)
            X(16) = X(15) + (Bauteil.Dicke(15) * Multi)
            '#####################
            XHatch(1) = (X(1) + X(2)) / 2
            ' XHatch(n) is the midpoint between faces n and n+1, where the layer number is
            ' centred. In the example, XHatch(1) = X(1) + 155. A layer of zero width has its
            ' centre on its own face.
            XHatch(2) = (X(2) + X(3)) / 2
            XHatch(3) = (X(3) + X(4)) / 2
            XHatch(4) = (X(4) + X(5)) / 2
            XHatch(5) = (X(5) + X(6)) / 2
            XHatch(6) = (X(6) + X(7)) / 2
            XHatch(7) = (X(7) + X(8)) / 2
            XHatch(8) = (X(8) + X(9)) / 2
            XHatch(9) = (X(9) + X(10)) / 2
            XHatch(10) = (X(10) + X(11)) / 2
            XHatch(11) = (X(11) + X(12)) / 2
            XHatch(12) = (X(12) + X(13)) / 2
            XHatch(13) = (X(13) + X(14)) / 2
            XHatch(14) = (X(14) + X(15)) / 2
            XHatch(15) = (X(15) + X(16)) / 2
            '#####################
            YMitte(1) = Null + dyn
            ' BauteilMitte, halfway between the top and bottom of the band, is converted to an
            ' Integer. It sets the vertical position of the layer numbers and of the two rotated
            ' side captions.
            YMitte(2) = Null + dyn + Bauteilhoehe
            Dim BauteilMitte As Integer = CSng((YMitte(1) + YMitte(2)) / 2)
            '#######################
            Dim R_1 As Rectangle = New Rectangle(CInt(X(1)), CInt(YMitte(1)), CInt(Bauteil.Dicke(1) * Multi), CInt(Bauteilhoehe))
            ' Each layer rectangle spans the full band height. Its width is thickness × Multi
            ' converted with CInt, which rounds to the nearest integer, so a layer narrower than
            ' half a pixel gets width 0. Because of rounding, neighbouring rectangles can overlap
            ' or leave a gap of one pixel.
            Dim R_2 As Rectangle = New Rectangle(CInt(X(2)), CInt(YMitte(1)), CInt(Bauteil.Dicke(2) * Multi), CInt(Bauteilhoehe))
            Dim R_3 As Rectangle = New Rectangle(CInt(X(3)), CInt(YMitte(1)), CInt(Bauteil.Dicke(3) * Multi), CInt(Bauteilhoehe))
            Dim R_4 As Rectangle = New Rectangle(CInt(X(4)), CInt(YMitte(1)), CInt(Bauteil.Dicke(4) * Multi), CInt(Bauteilhoehe))
            Dim R_5 As Rectangle = New Rectangle(CInt(X(5)), CInt(YMitte(1)), CInt(Bauteil.Dicke(5) * Multi), CInt(Bauteilhoehe))
            Dim R_6 As Rectangle = New Rectangle(CInt(X(6)), CInt(YMitte(1)), CInt(Bauteil.Dicke(6) * Multi), CInt(Bauteilhoehe))
            Dim R_7 As Rectangle = New Rectangle(CInt(X(7)), CInt(YMitte(1)), CInt(Bauteil.Dicke(7) * Multi), CInt(Bauteilhoehe))
            Dim R_8 As Rectangle = New Rectangle(CInt(X(8)), CInt(YMitte(1)), CInt(Bauteil.Dicke(8) * Multi), CInt(Bauteilhoehe))
            Dim R_9 As Rectangle = New Rectangle(CInt(X(9)), CInt(YMitte(1)), CInt(Bauteil.Dicke(9) * Multi), CInt(Bauteilhoehe))
            Dim R_10 As Rectangle = New Rectangle(CInt(X(10)), CInt(YMitte(1)), CInt(Bauteil.Dicke(10) * Multi), CInt(Bauteilhoehe))
            Dim R_11 As Rectangle = New Rectangle(CInt(X(11)), CInt(YMitte(1)), CInt(Bauteil.Dicke(11) * Multi), CInt(Bauteilhoehe))
            Dim R_12 As Rectangle = New Rectangle(CInt(X(12)), CInt(YMitte(1)), CInt(Bauteil.Dicke(12) * Multi), CInt(Bauteilhoehe))
            Dim R_13 As Rectangle = New Rectangle(CInt(X(13)), CInt(YMitte(1)), CInt(Bauteil.Dicke(13) * Multi), CInt(Bauteilhoehe))
            Dim R_14 As Rectangle = New Rectangle(CInt(X(14)), CInt(YMitte(1)), CInt(Bauteil.Dicke(14) * Multi), CInt(Bauteilhoehe))
            Dim R_15 As Rectangle = New Rectangle(CInt(X(15)), CInt(YMitte(1)), CInt(Bauteil.Dicke(15) * Multi), CInt(Bauteilhoehe))
            '#######################
            Dim R_Gesamt As Rectangle = New Rectangle(CInt(X(1)), CInt(YMitte(1)), CInt(DickeGesamt * Multi), CInt(Bauteilhoehe))
            '#######################
            If DickeGesamt > Null Then
                ' Everything from here to the end of this If, including the U-value and every
                ' Bauteilauswertung value, is computed only when DickeGesamt is greater than Null.
                ' Otherwise the bitmap stays white, and Bauteil.UWert and the Bauteilauswertung
                ' arrays keep their earlier contents. The title is drawn aligned with the inner
                ' face, 10 px from the top.
                myGraphics.DrawString(L_Temperaturverlauf_im_Schichtaufbau.ToString, F_Title, Brushes.Black, X(1), 10)
                ' The ruler runs 10 px below the band. Its left end is labelled as millimetre
                ' zero, offset 30 px to the left so the text ends near the first tick.
                myGraphics.DrawString("[mm] 0", F_Mitte_5, Brushes.Black, X(1) - 30, YMitte(2) + 15)
                '#######################
                myGraphics.DrawLine(Line_Kontur, X(1), YMitte(2) + 10, X(16), YMitte(2) + 10)
                ' The end ticks at the inner and outer faces reach 5 px above and 5 px below the
                ' ruler line. The intermediate ticks in the loop below use the same extent.
                myGraphics.DrawLine(Line_Kontur, X(1), YMitte(2) + 5, X(1), YMitte(2) + 15)
                myGraphics.DrawLine(Line_Kontur, X(16), YMitte(2) + 5, X(16), YMitte(2) + 15)
                ' The right end of the ruler shows the total thickness in mm (DickeGesamt/10). The
                ' Single value is passed straight to DrawString and converted to text implicitly,
                ' so it is not rounded and follows the current culture.
                myGraphics.DrawString(DickeGesamt / 10, F_Mitte_5, Brushes.Black, X(16), YMitte(2) + 15)
                '#######################
                For b As Single = 1 To 500
                    ' Intermediate ticks are placed every 500 tenths of a mm, that is every 50 mm,
                    ' and labelled b × 50. The loop stops at the first b where b × 500 ≥
                    ' DickeGesamt, so no intermediate tick lands on or beyond the right end.
                    ' Example: DickeGesamt 3000 gives ticks at 50, 100, 150, 200 and 250 mm, and
                    ' the loop exits at b = 6. At most 500 ticks are drawn.
                    If b * 500 >= DickeGesamt Then Exit For
                    myGraphics.DrawLine(Line_Kontur, X(1) + (b * 500) * Multi, YMitte(2) + 5, X(1) + (b * 500) * Multi, YMitte(2) + 15)
                    myGraphics.DrawString(b * 50, F_Mitte_5, Brushes.Black, X(1) + (b * 500) * Multi, YMitte(2) + 15)
                Next
                '#######################
                '#######################
                If Bauteil.Dicke(1) > Null Then
                    ' A present layer is filled with the brush FunktionHatch returns for its
                    ' Schraffur code, then outlined, numbered at its centre and, when VB_Legende
                    ' is 1, listed in the legend. Only a HatchBrush is disposed after filling; any
                    ' other brush type returned is not disposed here.
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(1))
                    myGraphics.FillRectangle(BHatch, R_1) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_1)
                    myGraphics.DrawString("1", F_Links_5_fett, Brushes.Black, XHatch(1) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("1) " & Bauteil.Bezeichnung(1), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 00)
                    End If
                End If
                ' Legend rows are 12 px apart and tied to the index: layer n is at YMitte(1) + 12
                ' × (n − 1). Layer 2 is therefore always at +12, even when layer 1 is absent,
                ' which leaves that row empty.
                If Bauteil.Dicke(2) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(2))
                    myGraphics.FillRectangle(BHatch, R_2) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_2)
                    myGraphics.DrawString("2", F_Links_5_fett, Brushes.Black, XHatch(2) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("2) " & Bauteil.Bezeichnung(2), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 12)
                    End If
                End If
                ' The fill comes before the outline so the grey outline stays visible over the
                ' hatch pattern. Reversing the two calls would let the fill cover the left and top
                ' edges of the outline.
                If Bauteil.Dicke(3) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(3))
                    myGraphics.FillRectangle(BHatch, R_3) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_3)
                    myGraphics.DrawString("3", F_Links_5_fett, Brushes.Black, XHatch(3) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("3) " & Bauteil.Bezeichnung(3), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 24)
                    End If
                End If
                If Bauteil.Dicke(4) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(4))
                    myGraphics.FillRectangle(BHatch, R_4) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_4)
                    myGraphics.DrawString("4", F_Links_5_fett, Brushes.Black, XHatch(4) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("4) " & Bauteil.Bezeichnung(4), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 36)
                    End If
                End If
                If Bauteil.Dicke(5) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(5))
                    myGraphics.FillRectangle(BHatch, R_5) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_5)
                    myGraphics.DrawString("5", F_Links_5_fett, Brushes.Black, XHatch(5) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("5) " & Bauteil.Bezeichnung(5), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 48)
                    End If
                End If
                If Bauteil.Dicke(6) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(6))
                    myGraphics.FillRectangle(BHatch, R_6) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_6)
                    myGraphics.DrawString("6", F_Links_5_fett, Brushes.Black, XHatch(6) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("6) " & Bauteil.Bezeichnung(6), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 60)
                    End If
                End If
                If Bauteil.Dicke(7) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(7))
                    myGraphics.FillRectangle(BHatch, R_7) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_7)
                    myGraphics.DrawString("7", F_Links_5_fett, Brushes.Black, XHatch(7) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("7) " & Bauteil.Bezeichnung(7), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 72)
                    End If
                End If
                If Bauteil.Dicke(8) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(8))
                    myGraphics.FillRectangle(BHatch, R_8) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_8)
                    myGraphics.DrawString("8", F_Links_5_fett, Brushes.Black, XHatch(8) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("8) " & Bauteil.Bezeichnung(8), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 84)
                    End If
                End If
                If Bauteil.Dicke(9) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(9))
                    myGraphics.FillRectangle(BHatch, R_9) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_9)
                    myGraphics.DrawString("9", F_Links_5_fett, Brushes.Black, XHatch(9) - 3, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("9) " & Bauteil.Bezeichnung(9), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 96)
                    End If
                End If
                If Bauteil.Dicke(10) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(10))
                    myGraphics.FillRectangle(BHatch, R_10) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_10)
                    ' From layer 10 on, the number is shifted 7 px left instead of 3 px, so that
                    ' the two-digit label stays roughly centred on XHatch.
                    myGraphics.DrawString("10", F_Links_5_fett, Brushes.Black, XHatch(10) - 7, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("10) " & Bauteil.Bezeichnung(10), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 108)
                    End If
                End If
                If Bauteil.Dicke(11) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(11))
                    myGraphics.FillRectangle(BHatch, R_11) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_11)
                    myGraphics.DrawString("11", F_Links_5_fett, Brushes.Black, XHatch(11) - 7, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("11) " & Bauteil.Bezeichnung(11), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 120)
                    End If
                End If
                If Bauteil.Dicke(12) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(12))
                    myGraphics.FillRectangle(BHatch, R_12) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_12)
                    myGraphics.DrawString("12", F_Links_5_fett, Brushes.Black, XHatch(12) - 7, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("12) " & Bauteil.Bezeichnung(12), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 132)
                    End If
                End If
                If Bauteil.Dicke(13) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(13))
                    myGraphics.FillRectangle(BHatch, R_13) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_13)
                    myGraphics.DrawString("13", F_Links_5_fett, Brushes.Black, XHatch(13) - 7, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("13) " & Bauteil.Bezeichnung(13), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 144)
                    End If
                End If
                If Bauteil.Dicke(14) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(14))
                    myGraphics.FillRectangle(BHatch, R_14) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    myGraphics.DrawRectangle(Line_Kontur, R_14)
                    myGraphics.DrawString("14", F_Links_5_fett, Brushes.Black, XHatch(14) - 7, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("14) " & Bauteil.Bezeichnung(14), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 156)
                    End If
                End If
                ' Layer 15's legend row is at YMitte(1) + 168. The U-value text at +192 therefore
                ' leaves one blank row between the layer list and the results.
                If Bauteil.Dicke(15) > Null Then
                    Dim BHatch As Brush = FunktionHatch(Bauteil.Schraffur(15))
                    myGraphics.FillRectangle(BHatch, R_15) : If TypeOf BHatch Is HatchBrush Then BHatch.Dispose()
                    ' As with the other layers, the outline uses Line_Kontur. The final heavy
                    ' frame over all layers is drawn only after this last block.
                    myGraphics.DrawRectangle(Line_Kontur, R_15)
                    myGraphics.DrawString("15", F_Links_5_fett, Brushes.Black, XHatch(15) - 7, BauteilMitte)
                    If VB_Legende = 1 Then
                        myGraphics.DrawString("15) " & Bauteil.Bezeichnung(15), F_Mitte_6, Brushes.Black, XLegende, YMitte(1) + 168)
                    End If
                End If
                ' The frame is drawn after every layer fill so no hatch pattern can cover it.
                myGraphics.DrawRectangle(Line_Schicht, R_Gesamt)
                Dim T_1 As String = My.Resources.Beschriftung_Innenseite
                ' Innenseite is placed 7 px left of the inner face and Aussenseite 7 px right of
                ' the outer face, both at mid-height of the wall. DrawRotatedString receives an
                ' angle of 270 and the CenterMiddle anchor for both captions.
                DrawRotatedString(T_1, myGraphics, F_Links_5_fett, Brushes.DarkGray, X(1) - 7, BauteilMitte, 270, XYPosition.CenterMiddle)
                Dim T_2 As String = My.Resources.Beschriftung_Aussenseite
                DrawRotatedString(T_2, myGraphics, F_Links_5_fett, Brushes.DarkGray, X(16) + 7, BauteilMitte, 270, XYPosition.CenterMiddle)
                '######################################
                '######################################
                'U-Wert berechnen
                Bauteil.UWert = 0
                ' U = 1 / (RSI + RSE + Σ d/λ), with d converted to metres by dividing by 10000.
                ' Example: RSI 0.13, RSE 0.04 and one layer 2000 / 0.8 → 0.25 give a total of 0.42
                ' and U ≈ 2.381 W/(m²K). The result is stored in Bauteil.UWert, which both
                ' temperature passes below read, so this calculation must come first.
                Bauteil.UWert = Bauteil.RSI + Bauteil.RSE
                For n As Single = 1 To 15
                    ' Layers are counted here when Lambda is greater than Null, which is a
                    ' different test from the Dicke test used by the rows, the drawing and the
                    ' temperature passes.
                    If Bauteil.Lambda(n) > Null Then
                        Dim RX As Single = ((Bauteil.Dicke(n) / 10000) / Bauteil.Lambda(n))
                        Bauteil.UWert = Bauteil.UWert + RX
                    End If
                Next n
                Bauteil.UWert = 1 / Bauteil.UWert
                ' The U-value is shown with three decimals in the legend column. The total
                ' thickness is shown 15.6 px lower in cm, as DickeGesamt/100; for example 3000
                ' becomes 30.0 cm.
                myGraphics.DrawString(L_U_Wert & FormatNumber(Bauteil.UWert, 3) & L_Einheit_U_Wert, F_Title_2, Brushes.Black, XLegende + 10, YMitte(1) + 192)
                myGraphics.DrawString(L_Dicke & FormatNumber(DickeGesamt / 100, 1) & " [cm]", F_Title_2, Brushes.Black, XLegende + 10, YMitte(1) + 207.60000000000002)
                ' The curve key has a heading and then two rows 12 px apart. Each swatch is an 8
                ' px line drawn 6 px below its row's text position, so it sits level with the
                ' text.
                myGraphics.DrawString(L_Temperaturverlauf, F_Mitte_6, Brushes.Black, XLegende + 20, YMitte(1) + 192 + 36)
                myGraphics.DrawLine(Line_Dunst, XLegende + 10, YMitte(1) + 6 + 192 + 36 + 12, XLegende + 18, YMitte(1) + 6 + 192 + 36 + 12)
                myGraphics.DrawString(L_Tauperiode, F_Mitte_6, Brushes.Black, XLegende + 21, YMitte(1) + 192 + 36 + 12)
                myGraphics.DrawLine(Line_Temp_3, XLegende + 10, YMitte(1) + 6 + 192 + 36 + 24, XLegende + 18, YMitte(1) + 6 + 192 + 36 + 24)
                myGraphics.DrawString(L_Verdunstungsperiode, F_Mitte_6, Brushes.Black, XLegende + 22, YMitte(1) + 192 + 36 + 24)
                '######################################
                '######################################
                '1. Skalentyp
                Dim TempW As Single
                Dim TempD As Single
                ' VB_Skalentyp chooses the temperature range of the scale: 0 gives 20 to −10 °C, 1
                ' gives 30 to −10 °C, and 2 gives 30 to −20 °C. Only these three values set TempW
                ' and TempD; any other value leaves both at zero.
                Select Case VB_Skalentyp
                    Case 0
                        TempW = 20
                        TempD = -10
                    Case 1
                        TempW = 30
                        TempD = -10
                    Case 2
                        TempW = 30
                        TempD = -20
                End Select
                Dim TemperaturWert_neu As Single = Bauteilhoehe ' Bauteilhoehe
                ' TempW_D is the span of the scale in degrees; for type 0 that is 20 − (−10) = 30.
                ' TempWerte_dy is the number of pixels per degree over the full band height, for
                ' example a 400 px band gives 400 / 30 ≈ 13.33 px per °C.
                Dim TempW_D As Single = TempW + TempD * -1
                Dim TempWerte_dy As Single = TemperaturWert_neu / TempW_D
                '############################
                myGraphics.DrawLine(Line_Temp, X(1) - 20, YMitte(1), X(1) - 20, YMitte(2))
                ' The temperature axis runs 20 px left of the inner face over the full band
                ' height. Ticks 4 px wide are drawn at TempWerte_dy × n, for n stepping by 1 from
                ' Null up to TempW_D.
                For n As Single = Null To TempW_D
                    myGraphics.DrawLine(Line_Temp, X(1) - 22, YMitte(1) + (TempWerte_dy * n), X(1) - 18, YMitte(1) + (TempWerte_dy * n))
                Next
                ' Labels are placed every 5 degrees at TempWerte_dy × k. Each one is right-aligned
                ' by measuring its width, so it ends 25 px left of the inner face. The −6 px
                ' offset brings the text roughly level with its tick, and the °C unit sits 20 px
                ' above the band. The label strings are fixed and have to match the TempW and
                ' TempD values chosen above.
                Select Case VB_Skalentyp
                    Case 0
                        Dim S1 As String = "[°C]"
                        Dim z1 As SizeF
                        Dim z2 As SizeF
                        Dim z3 As SizeF
                        Dim z4 As SizeF
                        Dim z5 As SizeF
                        Dim z6 As SizeF
                        Dim z7 As SizeF
                        Dim z8 As SizeF
                        z1 = myGraphics.MeasureString(S1, F_Links_5_fett)
                        myGraphics.DrawString(S1, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z1.Width, YMitte(1) - 20)
                        Dim S2 As String = "20.0"
                        z2 = myGraphics.MeasureString(S2, F_Links_5_fett)
                        myGraphics.DrawString(S2, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z2.Width, YMitte(1) - 6)
                        Dim S3 As String = "15.0"
                        z3 = myGraphics.MeasureString(S3, F_Links_5_fett)
                        myGraphics.DrawString(S3, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z3.Width, YMitte(1) - 6 + (TempWerte_dy * 5))
                        Dim S4 As String = "10.0"
                        z4 = myGraphics.MeasureString(S4, F_Links_5_fett)
                        myGraphics.DrawString(S4, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z4.Width, YMitte(1) - 6 + (TempWerte_dy * 10))
                        Dim S5 As String = "5.0"
                        z5 = myGraphics.MeasureString(S5, F_Links_5_fett)
                        myGraphics.DrawString(S5, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z5.Width, YMitte(1) - 6 + (TempWerte_dy * 15))
                        Dim S6 As String = "0.0"
                        z6 = myGraphics.MeasureString(S6, F_Links_5_fett)
                        myGraphics.DrawString(S6, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z6.Width, YMitte(1) - 6 + (TempWerte_dy * 20))
                        Dim S7 As String = "-5.0"
                        z7 = myGraphics.MeasureString(S7, F_Links_5_fett)
                        myGraphics.DrawString(S7, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z7.Width, YMitte(1) - 6 + (TempWerte_dy * 25))
                        Dim S8 As String = "-10.0"
                        z8 = myGraphics.MeasureString(S8, F_Links_5_fett)
                        myGraphics.DrawString(S8, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z8.Width, YMitte(1) - 6 + (TempWerte_dy * 30))
                    ' Type 1 spans 40 degrees, so nine value labels are drawn. 0.0 lands at
                    ' TempWerte_dy × 30, three quarters of the way down, and −10.0 at × 40, the
                    ' bottom of the band.
                    Case 1
                        Dim S1 As String = "[°C]"
                        Dim z1 As SizeF
                        Dim z2 As SizeF
                        Dim z3 As SizeF
                        Dim z4 As SizeF
                        Dim z5 As SizeF
                        Dim z6 As SizeF
                        Dim z7 As SizeF
                        Dim z8 As SizeF
                        Dim z9 As SizeF
                        Dim z10 As SizeF
                        z1 = myGraphics.MeasureString(S1, F_Links_5_fett)
                        myGraphics.DrawString(S1, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z1.Width, YMitte(1) - 20)
                        Dim S2 As String = "30.0"
                        z2 = myGraphics.MeasureString(S2, F_Links_5_fett)
                        myGraphics.DrawString(S2, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z2.Width, YMitte(1) - 6)
                        Dim S3 As String = "25.0"
                        z3 = myGraphics.MeasureString(S3, F_Links_5_fett)
                        myGraphics.DrawString(S3, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z3.Width, YMitte(1) - 6 + (TempWerte_dy * 5))
                        Dim S4 As String = "20.0"
                        z4 = myGraphics.MeasureString(S4, F_Links_5_fett)
                        myGraphics.DrawString(S4, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z4.Width, YMitte(1) - 6 + (TempWerte_dy * 10))
                        Dim S5 As String = "15.0"
                        z5 = myGraphics.MeasureString(S5, F_Links_5_fett)
                        myGraphics.DrawString(S5, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z5.Width, YMitte(1) - 6 + (TempWerte_dy * 15))
                        Dim S6 As String = "10.0"
                        z6 = myGraphics.MeasureString(S6, F_Links_5_fett)
                        myGraphics.DrawString(S6, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z6.Width, YMitte(1) - 6 + (TempWerte_dy * 20))
                        Dim S7 As String = "5.0"
                        z7 = myGraphics.MeasureString(S7, F_Links_5_fett)
                        myGraphics.DrawString(S7, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z7.Width, YMitte(1) - 6 + (TempWerte_dy * 25))
                        Dim S8 As String = "0.0"
                        z8 = myGraphics.MeasureString(S8, F_Links_5_fett)
                        myGraphics.DrawString(S8, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z8.Width, YMitte(1) - 6 + (TempWerte_dy * 30))
                        Dim S9 As String = "-5.0"
                        z9 = myGraphics.MeasureString(S9, F_Links_5_fett)
                        myGraphics.DrawString(S9, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z9.Width, YMitte(1) - 6 + (TempWerte_dy * 35))
                        Dim S10 As String = "-10.0"
                        z10 = myGraphics.MeasureString(S10, F_Links_5_fett)
                        myGraphics.DrawString(S10, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z10.Width, YMitte(1) - 6 + (TempWerte_dy * 40))
                    ' Type 2 spans 50 degrees, with eleven value labels. 0.0 is at TempWerte_dy ×
                    ' 30, three fifths of the way down, and −20.0 at × 50, the bottom of the band.
                    Case 2
                        Dim S1 As String = "[°C]"
                        Dim z1 As SizeF
                        Dim z2 As SizeF
                        Dim z3 As SizeF
                        Dim z4 As SizeF
                        Dim z5 As SizeF
                        Dim z6 As SizeF
                        Dim z7 As SizeF
                        Dim z8 As SizeF
                        Dim z9 As SizeF
                        Dim z10 As SizeF
                        Dim z11 As SizeF
                        Dim z12 As SizeF
                        z1 = myGraphics.MeasureString(S1, F_Links_5_fett)
                        myGraphics.DrawString(S1, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z1.Width, YMitte(1) - 20)
                        Dim S2 As String = "30.0"
                        z2 = myGraphics.MeasureString(S2, F_Links_5_fett)
                        myGraphics.DrawString(S2, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z2.Width, YMitte(1) - 6)
                        Dim S3 As String = "25.0"
                        z3 = myGraphics.MeasureString(S3, F_Links_5_fett)
                        myGraphics.DrawString(S3, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z3.Width, YMitte(1) - 6 + (TempWerte_dy * 5))
                        Dim S4 As String = "20.0"
                        z4 = myGraphics.MeasureString(S4, F_Links_5_fett)
                        myGraphics.DrawString(S4, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z4.Width, YMitte(1) - 6 + (TempWerte_dy * 10))
                        Dim S5 As String = "15.0"
                        z5 = myGraphics.MeasureString(S5, F_Links_5_fett)
                        myGraphics.DrawString(S5, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z5.Width, YMitte(1) - 6 + (TempWerte_dy * 15))
                        Dim S6 As String = "10.0"
                        z6 = myGraphics.MeasureString(S6, F_Links_5_fett)
                        myGraphics.DrawString(S6, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z6.Width, YMitte(1) - 6 + (TempWerte_dy * 20))
                        Dim S7 As String = "5.0"
                        z7 = myGraphics.MeasureString(S7, F_Links_5_fett)
                        myGraphics.DrawString(S7, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z7.Width, YMitte(1) - 6 + (TempWerte_dy * 25))
                        Dim S8 As String = "0.0"
                        z8 = myGraphics.MeasureString(S8, F_Links_5_fett)
                        myGraphics.DrawString(S8, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z8.Width, YMitte(1) - 6 + (TempWerte_dy * 30))
                        Dim S9 As String = "-5.0"
                        z9 = myGraphics.MeasureString(S9, F_Links_5_fett)
                        myGraphics.DrawString(S9, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z9.Width, YMitte(1) - 6 + (TempWerte_dy * 35))
                        Dim S10 As String = "-10.0"
                        z10 = myGraphics.MeasureString(S10, F_Links_5_fett)
                        myGraphics.DrawString(S10, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z10.Width, YMitte(1) - 6 + (TempWerte_dy * 40))
                        Dim S11 As String = "-15.0"
                        z11 = myGraphics.MeasureString(S11, F_Links_5_fett)
                        myGraphics.DrawString(S11, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z11.Width, YMitte(1) - 6 + (TempWerte_dy * 45))
                        Dim S12 As String = "-20.0"
                        z12 = myGraphics.MeasureString(S12, F_Links_5_fett)
                        myGraphics.DrawString(S12, F_Links_5_fett, Brushes.Blue, X(1) - 25 - z12.Width, YMitte(1) - 6 + (TempWerte_dy * 50))
                End Select
                '######################################
                '######################################
                '2. Skalentyp
                Dim TempWerte_mitte As Single
                ' TempWerte_mitte is the distance from the top of the band to 0 °C: two thirds of
                ' the height for type 0 (20 of 30 degrees), three quarters for type 1 and three
                ' fifths for type 2. verschieben is the number of pixels per hundredth of a
                ' degree, that is height / (span × 100). A value T in hundredths is drawn at y =
                ' YMitte(1) + TempWerte_mitte − T × verschieben.
                Dim verschieben As Single
                Select Case VB_Skalentyp
                    Case 0
                        ' Example for a 400 px band with type 0: 0 °C lies 266.7 px below the top
                        ' and verschieben = 0.1333. A value of 1071 (10.71 °C) is then drawn 266.7
                        ' − 142.8 = 123.9 px below the top, which is 9.29 degrees below the 20 °C
                        ' mark at 13.33 px per degree.
                        TempWerte_mitte = ((TemperaturWert_neu / 3) * 2) 'mitte8
                        verschieben = (TemperaturWert_neu / 3000)
                    Case 1
                        TempWerte_mitte = ((TemperaturWert_neu / 4) * 3) 'mitte8
                        verschieben = (TemperaturWert_neu / 4000)
                    Case 2
                        TempWerte_mitte = ((TemperaturWert_neu / 5) * 3) 'mitte8
                        verschieben = (TemperaturWert_neu / 5000)
                End Select
                '######################################
                Dim AnzahlSchichten As Single
                ' Temp1 is the difference between inside and outside temperature, and Temp2 = U ×
                ' Temp1 is the heat flux through the wall. Each interface temperature is the
                ' inside temperature minus the flux times the resistance from the inside air to
                ' that interface, stored as hundredths. Example: 20 and −10 °C with U 2.381 give
                ' Temp2 = 71.43, so Temp(0) = (20 − 71.43 × 0.13) × 100 ≈ 1071, or 10.7 °C at the
                ' inner surface.
                Dim Temp1 As Single = (Bauteil.Tau_Temp_Innen - Bauteil.Tau_Temp_Aussen)
                Dim Temp2 As Single = (Bauteil.UWert * Temp1)
                Bauteilauswertung.Temp(0) = ((Bauteil.Tau_Temp_Innen - (Temp2 * Bauteil.RSI)) * 100)
                ' The Temperatur array is shifted by one against Temp. Entries 0 and 1 both hold
                ' the inner surface, entry n holds Temp(n − 1) for each present layer n, and entry
                ' 16 holds Temp(15). Entry 17 holds Tau_Temp_Aussen as given, not multiplied by
                ' 100.
                Bauteilauswertung.Temperatur(0) = Bauteilauswertung.Temp(0)
                '######################################
                If Bauteil.Dicke(1) > Null Then
                    ' Bauteilauswertung.Lambda(n) stores the layer's thermal resistance d/λ in
                    ' m²K/W. In the example, Temp(1) = (20 − 71.43 × (0.13 + 0.25)) × 100 ≈ −714,
                    ' or −7.1 °C. For a single layer this equals the outside temperature plus flux
                    ' × RSE (−10 + 2.86), which confirms that the calculation closes.
                    Bauteilauswertung.Lambda(1) = ((Bauteil.Dicke(1) / 10000) / Bauteil.Lambda(1))
                    Bauteilauswertung.Temp(1) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1)))) * 100)
                    ' Within a layer the temperature falls in a straight line, drawn from Temp(n −
                    ' 1) at the layer's inner face to Temp(n) at its outer face. Both values are
                    ' mapped to pixels with the same TempWerte_mitte and verschieben.
                    myGraphics.DrawLine(Line_Dunst, X(1), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(0) * verschieben, X(2), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(1) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        ' Each layer block labels only the temperature at its own inner face, 2 px
                        ' to the right and 10 px above the curve point. The value at the outermost
                        ' face is labelled once, after the last block.
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(0) / 100), 1), F_Mitte_4, Brushes.Black, X(1) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(0) * verschieben - 10)
                    End If
                    ' In the tau pass, AnzahlSchichten and Temperatur are updated alongside the
                    ' drawing; the dunst pass below writes neither of them.
                    Bauteilauswertung.Temperatur(1) = Bauteilauswertung.Temp(0)
                    AnzahlSchichten = 1
                    '#######################
                    Dim VP(4) As Single : VP(1) = YMitte(1) + TempWerte_mitte - Bauteil.Tau_Temp_Innen * 100 * verschieben
                    ' VP is a short polyline from the inside air temperature at the axis (20 px
                    ' left of the wall) down to the inner surface temperature at the wall face.
                    ' Its middle points lie at 3/6 and 5/6 of the drop, 6 px apart. Example: VP(1)
                    ' = 100 and VP(4) = 160 give VP(2) = 130 and VP(3) = 150. It is drawn only
                    ' when layer 1 is present.
                    VP(4) = YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(0) * verschieben
                    VP(2) = VP(1) + ((VP(4) - VP(1)) / 6 * 3)
                    VP(3) = VP(1) + ((VP(4) - VP(1)) / 6 * 5)
                    myGraphics.DrawLine(Line_Dunst, X(1) - 20, VP(1), X(1) - 14, VP(2))
                    myGraphics.DrawLine(Line_Dunst, X(1) - 14, VP(2), X(1) - 8, VP(3))
                    myGraphics.DrawLine(Line_Dunst, X(1) - 8, VP(3), X(1), VP(4))
                Else
                    ' For an absent layer, Temp carries the previous interface value forward. Its
                    ' Lambda entry is set to Nothing, which is the default value and zero for a
                    ' numeric array, so later cumulative sums add nothing for it. No line or label
                    ' is drawn, and the Temperatur entry is not written.
                    Bauteilauswertung.Temp(1) = Bauteilauswertung.Temp(0)
                    Bauteilauswertung.Lambda(1) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(2) > Null Then
                    Bauteilauswertung.Lambda(2) = ((Bauteil.Dicke(2) / 10000) / Bauteil.Lambda(2))
                    Bauteilauswertung.Temp(2) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2)))) * 100)
                    ' Layer 2's segment starts at Temp(1). If layer 1 was absent, Temp(1) is a
                    ' copy of Temp(0), so the curve stays continuous even though no segment was
                    ' drawn before it.
                    myGraphics.DrawLine(Line_Dunst, X(2), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(1) * verschieben, X(3), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(2) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(1) / 100), 1), F_Mitte_4, Brushes.Black, X(2) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(1) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(2) = Bauteilauswertung.Temp(1)
                    AnzahlSchichten = 2
                Else
                    ' Carrying the value forward also keeps the later DrawLine calls anchored. The
                    ' next present layer starts its segment at this copied Temp, which is the
                    ' temperature at the last real interface.
                    Bauteilauswertung.Temp(2) = Bauteilauswertung.Temp(1)
                    Bauteilauswertung.Lambda(2) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(3) > Null Then
                    Bauteilauswertung.Lambda(3) = ((Bauteil.Dicke(3) / 10000) / Bauteil.Lambda(3))
                    Bauteilauswertung.Temp(3) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3)))) * 100)
                    ' Layer 3's resistance sum includes Lambda(1) and Lambda(2) whether or not
                    ' those layers were present, because an absent layer's entry was reset to the
                    ' default just before.
                    myGraphics.DrawLine(Line_Dunst, X(3), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(2) * verschieben, X(4), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(3) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(2) / 100), 1), F_Mitte_4, Brushes.Black, X(3) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(2) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(3) = Bauteilauswertung.Temp(2)
                    AnzahlSchichten = 3
                Else
                    Bauteilauswertung.Temp(3) = Bauteilauswertung.Temp(2)
                    Bauteilauswertung.Lambda(3) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(4) > Null Then
                    Bauteilauswertung.Lambda(4) = ((Bauteil.Dicke(4) / 10000) / Bauteil.Lambda(4))
                    Bauteilauswertung.Temp(4) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(4), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(3) * verschieben, X(5), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(4) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(3) / 100), 1), F_Mitte_4, Brushes.Black, X(4) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(3) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(4) = Bauteilauswertung.Temp(3)
                    AnzahlSchichten = 4
                Else
                    Bauteilauswertung.Temp(4) = Bauteilauswertung.Temp(3)
                    Bauteilauswertung.Lambda(4) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(5) > Null Then
                    Bauteilauswertung.Lambda(5) = ((Bauteil.Dicke(5) / 10000) / Bauteil.Lambda(5))
                    Bauteilauswertung.Temp(5) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(5), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(4) * verschieben, X(6), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(5) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(4) / 100), 1), F_Mitte_4, Brushes.Black, X(5) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(4) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(5) = Bauteilauswertung.Temp(4)
                    AnzahlSchichten = 5
                Else
                    Bauteilauswertung.Temp(5) = Bauteilauswertung.Temp(4)
                    Bauteilauswertung.Lambda(5) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(6) > Null Then
                    Bauteilauswertung.Lambda(6) = ((Bauteil.Dicke(6) / 10000) / Bauteil.Lambda(6))
                    Bauteilauswertung.Temp(6) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(6), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(5) * verschieben, X(7), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(6) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(5) / 100), 1), F_Mitte_4, Brushes.Black, X(6) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(5) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(6) = Bauteilauswertung.Temp(5)
                    AnzahlSchichten = 6
                Else
                    Bauteilauswertung.Temp(6) = Bauteilauswertung.Temp(5)
                    Bauteilauswertung.Lambda(6) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(7) > Null Then
                    Bauteilauswertung.Lambda(7) = ((Bauteil.Dicke(7) / 10000) / Bauteil.Lambda(7))
                    Bauteilauswertung.Temp(7) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(7), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(6) * verschieben, X(8), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(7) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(6) / 100), 1), F_Mitte_4, Brushes.Black, X(7) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(6) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(7) = Bauteilauswertung.Temp(6)
                    AnzahlSchichten = 7
                Else
                    Bauteilauswertung.Temp(7) = Bauteilauswertung.Temp(6)
                    Bauteilauswertung.Lambda(7) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(8) > Null Then
                    Bauteilauswertung.Lambda(8) = ((Bauteil.Dicke(8) / 10000) / Bauteil.Lambda(8))
                    Bauteilauswertung.Temp(8) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(8), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(7) * verschieben, X(9), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(8) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(7) / 100), 1), F_Mitte_4, Brushes.Black, X(8) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(7) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(8) = Bauteilauswertung.Temp(7)
                    AnzahlSchichten = 8
                Else
                    Bauteilauswertung.Temp(8) = Bauteilauswertung.Temp(7)
                    Bauteilauswertung.Lambda(8) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(9) > Null Then
                    Bauteilauswertung.Lambda(9) = ((Bauteil.Dicke(9) / 10000) / Bauteil.Lambda(9))
                    Bauteilauswertung.Temp(9) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(9), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(8) * verschieben, X(10), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(9) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(8) / 100), 1), F_Mitte_4, Brushes.Black, X(9) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(8) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(9) = Bauteilauswertung.Temp(8)
                    AnzahlSchichten = 9
                Else
                    Bauteilauswertung.Temp(9) = Bauteilauswertung.Temp(8)
                    Bauteilauswertung.Lambda(9) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(10) > Null Then
                    Bauteilauswertung.Lambda(10) = ((Bauteil.Dicke(10) / 10000) / Bauteil.Lambda(10))
                    Bauteilauswertung.Temp(10) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(10), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(9) * verschieben, X(11), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(10) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(9) / 100), 1), F_Mitte_4, Brushes.Black, X(10) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(9) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(10) = Bauteilauswertung.Temp(9)
                    AnzahlSchichten = 10
                Else
                    Bauteilauswertung.Temp(10) = Bauteilauswertung.Temp(9)
                    Bauteilauswertung.Lambda(10) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(11) > Null Then
                    Bauteilauswertung.Lambda(11) = ((Bauteil.Dicke(11) / 10000) / Bauteil.Lambda(11))
                    Bauteilauswertung.Temp(11) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(11), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(10) * verschieben, X(12), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(11) * verschieben)
                    ' Labels share the 10 px offset, so with thin layers and similar temperatures
                    ' neighbouring labels can overlap. The label placement depends only on X(n)
                    ' and the temperature, not on the space available.
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(10) / 100), 1), F_Mitte_4, Brushes.Black, X(11) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(10) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(11) = Bauteilauswertung.Temp(10)
                    AnzahlSchichten = 11
                Else
                    Bauteilauswertung.Temp(11) = Bauteilauswertung.Temp(10)
                    Bauteilauswertung.Lambda(11) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(12) > Null Then
                    Bauteilauswertung.Lambda(12) = ((Bauteil.Dicke(12) / 10000) / Bauteil.Lambda(12))
                    Bauteilauswertung.Temp(12) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(12), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(11) * verschieben, X(13), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(12) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(11) / 100), 1), F_Mitte_4, Brushes.Black, X(12) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(11) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(12) = Bauteilauswertung.Temp(11)
                    AnzahlSchichten = 12
                Else
                    Bauteilauswertung.Temp(12) = Bauteilauswertung.Temp(11)
                    Bauteilauswertung.Lambda(12) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(13) > Null Then
                    Bauteilauswertung.Lambda(13) = ((Bauteil.Dicke(13) / 10000) / Bauteil.Lambda(13))
                    Bauteilauswertung.Temp(13) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(13), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(12) * verschieben, X(14), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(13) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(12) / 100), 1), F_Mitte_4, Brushes.Black, X(13) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(12) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(13) = Bauteilauswertung.Temp(12)
                    AnzahlSchichten = 13
                Else
                    Bauteilauswertung.Temp(13) = Bauteilauswertung.Temp(12)
                    Bauteilauswertung.Lambda(13) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(14) > Null Then
                    Bauteilauswertung.Lambda(14) = ((Bauteil.Dicke(14) / 10000) / Bauteil.Lambda(14))
                    Bauteilauswertung.Temp(14) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13) + Bauteilauswertung.Lambda(14)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(14), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(13) * verschieben, X(15), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(14) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(13) / 100), 1), F_Mitte_4, Brushes.Black, X(14) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(13) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(14) = Bauteilauswertung.Temp(13)
                    AnzahlSchichten = 14
                Else
                    Bauteilauswertung.Temp(14) = Bauteilauswertung.Temp(13)
                    Bauteilauswertung.Lambda(14) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(15) > Null Then
                    Bauteilauswertung.Lambda(15) = ((Bauteil.Dicke(15) / 10000) / Bauteil.Lambda(15))
                    ' The resistance sum for layer 15 runs through every stored entry. When all
                    ' layers are present its value equals the full wall resistance without RSE.
                    Bauteilauswertung.Temp(15) = ((Bauteil.Tau_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda(1) + Bauteilauswertung.Lambda(2) + Bauteilauswertung.Lambda(3) + Bauteilauswertung.Lambda(4) + Bauteilauswertung.Lambda(5) + Bauteilauswertung.Lambda(6) + Bauteilauswertung.Lambda(7) + Bauteilauswertung.Lambda(8) + Bauteilauswertung.Lambda(9) + Bauteilauswertung.Lambda(10) + Bauteilauswertung.Lambda(11) + Bauteilauswertung.Lambda(12) + Bauteilauswertung.Lambda(13) + Bauteilauswertung.Lambda(14) + Bauteilauswertung.Lambda(15)))) * 100)
                    myGraphics.DrawLine(Line_Dunst, X(15), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(14) * verschieben, X(16), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(15) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(14) / 100), 1), F_Mitte_4, Brushes.Black, X(15) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(14) * verschieben - 10)
                    End If
                    Bauteilauswertung.Temperatur(15) = Bauteilauswertung.Temp(14)
                    AnzahlSchichten = 15
                Else
                    Bauteilauswertung.Temp(15) = Bauteilauswertung.Temp(14)
                    Bauteilauswertung.Lambda(15) = Nothing
                End If
                '######################################
                If VB_Schrift_Temp = 0 Then
                    ' The last label is drawn at the outer face X(16) and shows Temp(15). After
                    ' the carry-forward steps, Temp(15) is the temperature at the outer face of
                    ' the last present layer.
                    myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp(15) / 100), 1), F_Mitte_4, Brushes.Black, X(16) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp(15) * verschieben - 10)
                End If
                ' Entry 16 mirrors Temp(15). Entry 17 stores the raw outside temperature in
                ' degrees rather than hundredths, as noted at the top of this pass.
                Bauteilauswertung.Temperatur(16) = Bauteilauswertung.Temp(15)
                Bauteilauswertung.Temperatur(17) = Bauteil.Tau_Temp_Aussen
                '######################################
                '######################################
                '######################################
                Temp1 = (Bauteil.Dunst_Temp_Innen - Bauteil.Dunst_Temp_Aussen)
                ' The second curve repeats the tau pass for the Dunst_Temp pair. It reuses
                ' Bauteil.UWert and the same pixel mapping, and overwrites Temp1 and Temp2.
                ' Example: 20 and 12 °C give a flux of 2.381 × 8 = 19.05, so the inner surface is
                ' (20 − 19.05 × 0.13) × 100 ≈ 1752, or 17.5 °C.
                Temp2 = (Bauteil.UWert * Temp1)
                Bauteilauswertung.Temp_Dunst(0) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * Bauteil.RSI)) * 100)
                '######################################
                If Bauteil.Dicke(1) > Null Then
                    ' Lambda_Dunst(n) is computed from the same thickness and λ as Lambda(n), so
                    ' the two arrays hold equal resistances, each in its own array. This curve is
                    ' drawn with the green pen that matches the Verdunstungsperiode swatch.
                    Bauteilauswertung.Lambda_Dunst(1) = ((Bauteil.Dicke(1) / 10000) / Bauteil.Lambda(1))
                    Bauteilauswertung.Temp_Dunst(1) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(1), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(0) * verschieben, X(2), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(1) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(0) / 100), 1), F_Mitte_4, Brushes.Black, X(1) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(0) * verschieben - 10)
                    End If
                    '#######################
                    Dim VP(4) As Single : VP(1) = YMitte(1) + TempWerte_mitte - Bauteil.Dunst_Temp_Innen * 100 * verschieben : VP(4) = YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(0) * verschieben
                    ' This is the same short approach line from the inside air temperature to the
                    ' inner surface as in the tau pass, drawn green. The middle points again lie
                    ' at 3/6 and 5/6 of the drop.
                    VP(2) = VP(1) + ((VP(4) - VP(1)) / 6 * 3)
                    VP(3) = VP(1) + ((VP(4) - VP(1)) / 6 * 5)
                    myGraphics.DrawLine(Line_Temp_3, X(1) - 20, VP(1), X(1) - 14, VP(2))
                    myGraphics.DrawLine(Line_Temp_3, X(1) - 14, VP(2), X(1) - 8, VP(3))
                    myGraphics.DrawLine(Line_Temp_3, X(1) - 8, VP(3), X(1), VP(4))
                Else
                    ' An absent layer carries Temp_Dunst forward and resets its Lambda_Dunst
                    ' entry, exactly as in the tau pass, so later sums and segments stay
                    ' continuous.
                    Bauteilauswertung.Temp_Dunst(1) = Bauteilauswertung.Temp_Dunst(0)
                    Bauteilauswertung.Lambda_Dunst(1) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(2) > Null Then
                    Bauteilauswertung.Lambda_Dunst(2) = ((Bauteil.Dicke(2) / 10000) / Bauteil.Lambda(2))
                    Bauteilauswertung.Temp_Dunst(2) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2)))) * 100)
                    ' With a smaller temperature difference the green line is flatter than the
                    ' blue one. Both use the same TempWerte_mitte, so at the same height both
                    ' curves show the same temperature on the shared scale.
                    myGraphics.DrawLine(Line_Temp_3, X(2), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(1) * verschieben, X(3), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(2) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(1) / 100), 1), F_Mitte_4, Brushes.Black, X(2) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(1) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(2) = Bauteilauswertung.Temp_Dunst(1)
                    Bauteilauswertung.Lambda_Dunst(2) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(3) > Null Then
                    Bauteilauswertung.Lambda_Dunst(3) = ((Bauteil.Dicke(3) / 10000) / Bauteil.Lambda(3))
                    Bauteilauswertung.Temp_Dunst(3) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(3), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(2) * verschieben, X(4), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(3) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(2) / 100), 1), F_Mitte_4, Brushes.Black, X(3) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(2) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(3) = Bauteilauswertung.Temp_Dunst(2)
                    Bauteilauswertung.Lambda_Dunst(3) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(4) > Null Then
                    Bauteilauswertung.Lambda_Dunst(4) = ((Bauteil.Dicke(4) / 10000) / Bauteil.Lambda(4))
                    Bauteilauswertung.Temp_Dunst(4) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(4), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(3) * verschieben, X(5), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(4) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(3) / 100), 1), F_Mitte_4, Brushes.Black, X(4) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(3) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(4) = Bauteilauswertung.Temp_Dunst(3)
                    Bauteilauswertung.Lambda_Dunst(4) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(5) > Null Then
                    Bauteilauswertung.Lambda_Dunst(5) = ((Bauteil.Dicke(5) / 10000) / Bauteil.Lambda(5))
                    Bauteilauswertung.Temp_Dunst(5) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(5), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(4) * verschieben, X(6), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(5) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(4) / 100), 1), F_Mitte_4, Brushes.Black, X(5) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(4) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(5) = Bauteilauswertung.Temp_Dunst(4)
                    Bauteilauswertung.Lambda_Dunst(5) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(6) > Null Then
                    Bauteilauswertung.Lambda_Dunst(6) = ((Bauteil.Dicke(6) / 10000) / Bauteil.Lambda(6))
                    Bauteilauswertung.Temp_Dunst(6) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(6), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(5) * verschieben, X(7), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(6) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(5) / 100), 1), F_Mitte_4, Brushes.Black, X(6) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(5) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(6) = Bauteilauswertung.Temp_Dunst(5)
                    Bauteilauswertung.Lambda_Dunst(6) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(7) > Null Then
                    Bauteilauswertung.Lambda_Dunst(7) = ((Bauteil.Dicke(7) / 10000) / Bauteil.Lambda(7))
                    Bauteilauswertung.Temp_Dunst(7) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(7), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(6) * verschieben, X(8), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(7) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(6) / 100), 1), F_Mitte_4, Brushes.Black, X(7) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(6) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(7) = Bauteilauswertung.Temp_Dunst(6)
                    Bauteilauswertung.Lambda_Dunst(7) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(8) > Null Then
                    Bauteilauswertung.Lambda_Dunst(8) = ((Bauteil.Dicke(8) / 10000) / Bauteil.Lambda(8))
                    Bauteilauswertung.Temp_Dunst(8) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(8), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(7) * verschieben, X(9), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(8) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(7) / 100), 1), F_Mitte_4, Brushes.Black, X(8) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(7) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(8) = Bauteilauswertung.Temp_Dunst(7)
                    Bauteilauswertung.Lambda_Dunst(8) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(9) > Null Then
                    Bauteilauswertung.Lambda_Dunst(9) = ((Bauteil.Dicke(9) / 10000) / Bauteil.Lambda(9))
                    Bauteilauswertung.Temp_Dunst(9) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(9), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(8) * verschieben, X(10), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(9) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(8) / 100), 1), F_Mitte_4, Brushes.Black, X(9) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(8) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(9) = Bauteilauswertung.Temp_Dunst(8)
                    Bauteilauswertung.Lambda_Dunst(9) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(10) > Null Then
                    Bauteilauswertung.Lambda_Dunst(10) = ((Bauteil.Dicke(10) / 10000) / Bauteil.Lambda(10))
                    Bauteilauswertung.Temp_Dunst(10) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9) + Bauteilauswertung.Lambda_Dunst(10)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(10), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(9) * verschieben, X(11), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(10) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(9) / 100), 1), F_Mitte_4, Brushes.Black, X(10) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(9) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(10) = Bauteilauswertung.Temp_Dunst(9)
                    Bauteilauswertung.Lambda_Dunst(10) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(11) > Null Then
                    Bauteilauswertung.Lambda_Dunst(11) = ((Bauteil.Dicke(11) / 10000) / Bauteil.Lambda(11))
                    Bauteilauswertung.Temp_Dunst(11) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9) + Bauteilauswertung.Lambda_Dunst(10) + Bauteilauswertung.Lambda_Dunst(11)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(11), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(10) * verschieben, X(12), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(11) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(10) / 100), 1), F_Mitte_4, Brushes.Black, X(11) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(10) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(11) = Bauteilauswertung.Temp_Dunst(10)
                    Bauteilauswertung.Lambda_Dunst(11) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(12) > Null Then
                    Bauteilauswertung.Lambda_Dunst(12) = ((Bauteil.Dicke(12) / 10000) / Bauteil.Lambda(12))
                    Bauteilauswertung.Temp_Dunst(12) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9) + Bauteilauswertung.Lambda_Dunst(10) + Bauteilauswertung.Lambda_Dunst(11) + Bauteilauswertung.Lambda_Dunst(12)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(12), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(11) * verschieben, X(13), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(12) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(11) / 100), 1), F_Mitte_4, Brushes.Black, X(12) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(11) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(12) = Bauteilauswertung.Temp_Dunst(11)
                    Bauteilauswertung.Lambda_Dunst(12) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(13) > Null Then
                    Bauteilauswertung.Lambda_Dunst(13) = ((Bauteil.Dicke(13) / 10000) / Bauteil.Lambda(13))
                    Bauteilauswertung.Temp_Dunst(13) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9) + Bauteilauswertung.Lambda_Dunst(10) + Bauteilauswertung.Lambda_Dunst(11) + Bauteilauswertung.Lambda_Dunst(12) + Bauteilauswertung.Lambda_Dunst(13)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(13), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(12) * verschieben, X(14), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(13) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(12) / 100), 1), F_Mitte_4, Brushes.Black, X(13) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(12) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(13) = Bauteilauswertung.Temp_Dunst(12)
                    Bauteilauswertung.Lambda_Dunst(13) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(14) > Null Then
                    Bauteilauswertung.Lambda_Dunst(14) = ((Bauteil.Dicke(14) / 10000) / Bauteil.Lambda(14))
                    Bauteilauswertung.Temp_Dunst(14) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9) + Bauteilauswertung.Lambda_Dunst(10) + Bauteilauswertung.Lambda_Dunst(11) + Bauteilauswertung.Lambda_Dunst(12) + Bauteilauswertung.Lambda_Dunst(13) + Bauteilauswertung.Lambda_Dunst(14)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(14), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(13) * verschieben, X(15), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(14) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(13) / 100), 1), F_Mitte_4, Brushes.Black, X(14) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(13) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(14) = Bauteilauswertung.Temp_Dunst(13)
                    Bauteilauswertung.Lambda_Dunst(14) = Nothing
                End If
                '######################################
                If Bauteil.Dicke(15) > Null Then
                    Bauteilauswertung.Lambda_Dunst(15) = ((Bauteil.Dicke(15) / 10000) / Bauteil.Lambda(15))
                    ' The layer 15 sum closes the dunst pass. Temp_Dunst(15) ends as the
                    ' outer-face temperature of the last present layer.
                    Bauteilauswertung.Temp_Dunst(15) = ((Bauteil.Dunst_Temp_Innen - (Temp2 * (Bauteil.RSI + Bauteilauswertung.Lambda_Dunst(1) + Bauteilauswertung.Lambda_Dunst(2) + Bauteilauswertung.Lambda_Dunst(3) + Bauteilauswertung.Lambda_Dunst(4) + Bauteilauswertung.Lambda_Dunst(5) + Bauteilauswertung.Lambda_Dunst(6) + Bauteilauswertung.Lambda_Dunst(7) + Bauteilauswertung.Lambda_Dunst(8) + Bauteilauswertung.Lambda_Dunst(9) + Bauteilauswertung.Lambda_Dunst(10) + Bauteilauswertung.Lambda_Dunst(11) + Bauteilauswertung.Lambda_Dunst(12) + Bauteilauswertung.Lambda_Dunst(13) + Bauteilauswertung.Lambda_Dunst(14) + Bauteilauswertung.Lambda_Dunst(15)))) * 100)
                    myGraphics.DrawLine(Line_Temp_3, X(15), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(14) * verschieben, X(16), YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(15) * verschieben)
                    If VB_Schrift_Temp = 0 Then
                        myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(14) / 100), 1), F_Mitte_4, Brushes.Black, X(15) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(14) * verschieben - 10)
                    End If
                Else
                    Bauteilauswertung.Temp_Dunst(15) = Bauteilauswertung.Temp_Dunst(14)
                    Bauteilauswertung.Lambda_Dunst(15) = Nothing
                End If
                '######################################
                If VB_Schrift_Temp = 0 Then
                    ' The final green label shows Temp_Dunst(15) at the outer face, 10 px above
                    ' the point. Like the other numeric labels, it is drawn only when
                    ' VB_Schrift_Temp is 0.
                    myGraphics.DrawString(FormatNumber((Bauteilauswertung.Temp_Dunst(15) / 100), 1), F_Mitte_4, Brushes.Black, X(16) + 2, YMitte(1) + TempWerte_mitte - Bauteilauswertung.Temp_Dunst(15) * verschieben - 10)
                End If
            End If
            '############################
            myGraphics.Dispose()
            ' The graphics context, fonts and pens are released here. They sit inside the Try, so
            ' an exception earlier in the method skips these calls.
            F_Title.Dispose() : F_Title_2.Dispose() : F_Mitte_6.Dispose() : F_Mitte_5.Dispose() : F_Links_5_fett.Dispose() : F_Mitte_4.Dispose() : F_Kennung.Dispose()
            Line_Kontur.Dispose() : Line_Dunst.Dispose() : Line_Temp.Dispose() : Line_Schicht.Dispose() : Line_Temp_3.Dispose()
            ' The finished bitmap is handed to Grafik_Temp once more, after all drawing on it is
            ' complete. It is the same object that was attached earlier.
            Grafik_Temp.Image = myBitmap
            '############################
        Catch er As Exception
        End Try
    End Sub
#End Region

#End Region

End Class
