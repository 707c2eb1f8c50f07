' Builds the geometry for detail 107001. It reads nine layer thicknesses, an overhang value and a
' slope angle from the form's text boxes. From these it fills the shared Punkt array with the
' corner, hatch, dimension and label points of the section, then stores four segment lengths in
' Wirkungslaenge. Layers 1 to 3 are stacked downward from the origin, layers 4 to 6 form a
' vertical band starting at x = -vor_1, and layers 7 to 9 follow the slope alpha. Many points are
' derived from earlier ones, so the order of the assignments matters, and code that reads Punkt or
' Wirkungslaenge must run after this method.
Imports System.Math
Imports System.Drawing.Drawing2D

Imports DevComponents.DotNetBar

Imports Torvolio.CyMath


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Detail 107001 (Stuerzschalung)"

    Private Sub Detail_107001_Abmessungen()

        ' Each text box goes through CSng, so non-numeric text raises an InvalidCastException, and
        ' the value is rounded to single precision before being widened to Double.
        Dim dicke_lage_1 As Double = CSng(Dicke_Material_1.Text)
        Dim dicke_lage_2 As Double = CSng(Dicke_Material_2.Text)
        Dim dicke_lage_3 As Double = CSng(Dicke_Material_3.Text)
        Dim dicke_lage_4 As Double = CSng(Dicke_Material_4.Text)
        Dim dicke_lage_5 As Double = CSng(Dicke_Material_5.Text)
        Dim dicke_lage_6 As Double = CSng(Dicke_Material_6.Text)
        Dim dicke_lage_7 As Double = CSng(Dicke_Material_7.Text)
        Dim dicke_lage_8 As Double = CSng(Dicke_Material_8.Text)
        Dim dicke_lage_9 As Double = CSng(Dicke_Material_9.Text)
        ' vor_1 is the x distance from the origin to the outer face of the vertical band; the
        ' band, the columns at points 110 to 133 and the rafter are all placed relative to -vor_1.
        Dim vor_1 As Double = CSng(Wert_Abseite.Text)

        ' Fixed offsets that are not read from the form, so changing the proportions of this
        ' detail means editing these values.
        Dim wert_1 As Double = 0.1
        Dim wert_2 As Double = 0.12
        Dim wert_3 As Double = 0.07
        Dim wert_4 As Double = 0.05
        Dim wert_5 As Double = 0.12
        Dim wert_6 As Double = 0.12
        Dim wert_9 As Double = 0.035
        Dim wert_c As Double = 0.06
        Dim wert_e As Double = 0.02
        Dim wert_f As Double = 0.4

        ' alpha is passed to Punkt_Polar and the Punkt_..._Winkel helpers, alone or plus 90, 180
        ' or 270, to build the sloped points from 41 onward.
        Dim alpha As Double = CSng(Wert_Neigung.Text)

        Dim breite_d As Double
        ' Sets the width of the horizontal strip and the height of the vertical band: three times
        ' the combined thickness of layers 4 to 6, but never less than 1. Example: 0.1 + 0.05 +
        ' 0.2 = 0.35 gives 1.05, while a total of 0.2 would give 0.6, so 1 is used.
        If (dicke_lage_4 + dicke_lage_5 + dicke_lage_6) * 3 > 1 Then
            breite_d = (dicke_lage_4 + dicke_lage_5 + dicke_lage_6) * 3
        Else
            breite_d = 1
        End If

        ' ReDim without Preserve discards the points of any earlier detail, and indices not
        ' assigned below keep their default value; the highest index used here, 257, is within the
        ' bound of 300.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(4)

        ' y = 0 is the top face and each layer lies below the previous one, so y falls by each
        ' thickness; points 7 and 10 mark the middle of layer 2 at both ends.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(3) = New Vector2(breite_d, 0)
        Punkt(4) = New Vector2(breite_d, 0 - dicke_lage_1 - dicke_lage_2)
        ' Points 5 to 8 repeat the left edge 0.02 to the right of the origin, at the top, the
        ' layer 1/2 boundary, mid layer 2 and the underside.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - dicke_lage_1)
        Punkt(7) = New Vector2(0.02, 0 - dicke_lage_1 - dicke_lage_2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(9) = New Vector2(breite_d, 0 - dicke_lage_1)
        Punkt(10) = New Vector2(breite_d, 0 - dicke_lage_1 - dicke_lage_2 / 2)

        ' Layer 3 ends at breite_d on the right like the layers above, and on the left starts at
        ' -vor_1 + d6 + wert_3 + wert_4, which is also the inner edge of the column at points 110
        ' to 113.
        Punkt(20) = New Vector2(0 + breite_d, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(21) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(22) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(23) = New Vector2(0 + breite_d, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        'Sparren
        Punkt(30) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c - wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(31) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c + wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(32) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c + wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_9)
        Punkt(33) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c - wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_9)

        ' This second rectangle has the same width wert_5 and fills the height wert_9 between the
        ' underside of layer 2 and the rafter rectangle above it.
        Punkt(35) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c - wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_9)
        Punkt(36) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c + wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_9)
        Punkt(37) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c + wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(38) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c - wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2)


        'Hilfslinien Neigung
        Punkt(40) = Punkt(30)
        ' The slope construction starts at the rafter's top left corner Punkt(40), steps wert_e
        ' away at alpha + 270 and then works along alpha; each step uses the previous point as its
        ' origin, so reordering these lines changes every later point.
        Punkt(41) = New Vector2(Punkt_Polar(alpha + 270, wert_e, Punkt(40)))
        Punkt(42) = New Vector2(Punkt_YWert_Winkel(alpha, Punkt(40).y - Punkt(41).y, Punkt(41)))
        ' The amount passed here is the x gap from Punkt(42) to x = -wert_1, and Punkt(44) then
        ' moves on by wert_1, the same offset used for the hatch corner Punkt(71).
        Punkt(43) = New Vector2(Punkt_XWert_Winkel(alpha, 0 - wert_1 - Punkt(42).x, Punkt(42)))
        Punkt(44) = New Vector2(Punkt_XWert_Winkel(alpha, wert_1, Punkt(43)))
        ' Punkt(45) lies breite_d further along the slope and Punkt(46) lies dicke_lage_9 off it
        ' at alpha + 90, so layer 9 is on the opposite side of the 44-45 line from layers 7 and 8,
        ' which are built at alpha + 270.
        Punkt(45) = New Vector2(Punkt_Polar(alpha, breite_d, Punkt(44)))
        Punkt(46) = New Vector2(Punkt_Polar(alpha + 90, dicke_lage_9, Punkt(45)))
        ' Walking back at alpha + 180, the first amount is the x gap to Punkt(1).x - wert_1; the
        ' following amounts wert_2 and vor_1 - wert_2 - wert_1 add up with wert_1 to exactly
        ' vor_1.
        Punkt(47) = New Vector2(Punkt_XWert_Winkel(alpha + 180, Punkt(46).x - (Punkt(1).x - wert_1), Punkt(46)))
        Punkt(48) = New Vector2(Punkt_XWert_Winkel(alpha + 180, wert_2, Punkt(47)))
        Punkt(49) = New Vector2(Punkt_XWert_Winkel(alpha + 180, vor_1 - wert_2 - wert_1, Punkt(48)))
        Punkt(50) = New Vector2(Punkt_XWert_Winkel(alpha + 180, wert_f, Punkt(49)))
        Punkt(51) = New Vector2(Punkt_Polar(alpha + 270, dicke_lage_9, Punkt(50)))
        Punkt(52) = New Vector2(Punkt_XWert_Winkel(alpha, Punkt(49).x - Punkt(51).x, Punkt(51)))
        ' Punkt(53) keeps the x of Punkt(52) and takes the height of the rafter top Punkt(40).
        Punkt(53) = New Vector2(Punkt(52).x, Punkt(40).y)

        Punkt(54) = New Vector2(Punkt_XWert_Winkel(alpha + 180, wert_2, Punkt(43)))

        'Isolation
        Punkt(55) = New Vector2(Punkt_Polar(alpha + 270, dicke_lage_7, Punkt(45)))
        ' Layers 7 and 8 are offset from Punkt(45) one after the other at alpha + 270; points 57
        ' and 58 carry them back along the slope using the x gap to Punkt(1).x.
        Punkt(56) = New Vector2(Punkt_Polar(alpha + 270, dicke_lage_8, Punkt(55)))
        Punkt(57) = New Vector2(Punkt_XWert_Winkel(alpha + 180, Punkt(55).x - Punkt(1).x, Punkt(55)))
        Punkt(58) = New Vector2(Punkt_XWert_Winkel(alpha + 180, Punkt(56).x - Punkt(1).x, Punkt(56)))

        'Schraffur
        Punkt(70) = Punkt(2)
        ' The hatch areas reuse points of the slope construction: 70 to 73 run from the underside
        ' of layer 2 to the segment 43-44, and 80 to 83 form the next strip of width wert_2.
        Punkt(71) = New Vector2(0 - wert_1, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(72) = Punkt(43)
        Punkt(73) = Punkt(44)

        Punkt(80) = Punkt(71)
        Punkt(81) = New Vector2(0 - wert_1 - wert_2, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(82) = Punkt(48)
        Punkt(83) = Punkt(47)

        Punkt(85) = Punkt(81)
        ' Points 85 to 88 close a rectangle of height wert_2 from x = -wert_1 - wert_2 to the
        ' rafter's right edge, the same x as Punkt(31).
        Punkt(86) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c + wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2)
        Punkt(87) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4 + wert_c + wert_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_2)
        Punkt(88) = New Vector2(0 - wert_1 - wert_2, 0 - dicke_lage_1 - dicke_lage_2 + wert_2)

        'Bemassung
        Punkt(110) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(111) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(112) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3 + wert_4, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(113) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        Punkt(120) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(121) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(122) = New Vector2(0 - vor_1 + dicke_lage_6 + wert_3, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(123) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        ' Together with groups 120 and 110, these form three columns side by side with widths
        ' dicke_lage_6, wert_3 and wert_4; each reaches from the underside of layer 3 up to the
        ' rafter top, so Punkt(112) coincides with Punkt(22).
        Punkt(130) = New Vector2(0 - vor_1, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(131) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 + wert_9 + wert_6)
        Punkt(132) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(133) = New Vector2(0 - vor_1, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        ' Layers 4, 5 and 6 hang below layer 3 as a band of height breite_d, ordered from the
        ' outer face x = -vor_1 as layer 6, then 5, then 4 in groups 170, 160 and 150.
        Punkt(150) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d)
        Punkt(151) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5 + dicke_lage_4, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d)
        Punkt(152) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5 + dicke_lage_4, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(153) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        Punkt(160) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d)
        Punkt(161) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d)
        Punkt(162) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(163) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        Punkt(170) = New Vector2(0 - vor_1, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d)
        Punkt(171) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d)
        Punkt(172) = New Vector2(0 - vor_1 + dicke_lage_6, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(173) = New Vector2(0 - vor_1, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)

        ' Points 200 and 201 mark mid-height of the band on its inner and outer faces; 202 and 203
        ' lie on the vertical through the middle of the 85-86 rectangle.
        Punkt(200) = New Vector2(0 - vor_1 + dicke_lage_6 + dicke_lage_5 + dicke_lage_4, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2)
        Punkt(201) = New Vector2(0 - vor_1, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2)
        Punkt(202) = New Vector2((Punkt(85).x + Punkt(86).x) / 2, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3)
        Punkt(203) = New Vector2((Punkt(85).x + Punkt(86).x) / 2, 0 - dicke_lage_1 - dicke_lage_2 + wert_2)

        ' Points 204 and 205 sit at mid-height between the origin and Punkt(58); 206 and 207 lie
        ' half of breite_d back along the slope from Punkt(56) and Punkt(46).
        Punkt(204) = New Vector2(0, (Punkt(1).y + Punkt(58).y) / 2)
        Punkt(205) = New Vector2(0 - wert_2 - wert_1, (Punkt(1).y + Punkt(58).y) / 2)

        Punkt(206) = New Vector2(Punkt_Polar(alpha + 180, breite_d / 2, Punkt(56)))
        Punkt(207) = New Vector2(Punkt_Polar(alpha + 180, breite_d / 2, Punkt(46)))

        'Bemaßung Dicken
        Punkt(210) = New Vector2(breite_d / 2, 0.4)
        ' Label anchors: 210 is 0.4 above the middle of the strip, 211 is halfway between the
        ' band's inner face and the right end of layer 3 at mid-band height, and 212 is 0.3 above
        ' Punkt(46), halfway between Punkt(49) and Punkt(23).
        Punkt(211) = New Vector2((Punkt(151).x + Punkt(23).x) / 2, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2)
        Punkt(212) = New Vector2((Punkt(49).x + Punkt(23).x) / 2, Punkt(46).y + 0.3)

        'Linien mit Weißanteil
        Punkt(220) = New Vector2(Punkt(170).x, Punkt(170).y)
        ' Points 220 to 227 trace one path from the bottom of the outer face Punkt(170), up to the
        ' height of Punkt(87), on to the height of Punkt(82), across to Punkt(82) and then to
        ' Punkt(46); points 224 to 226 repeat 221 to 223 as the start points of the next segments.
        Punkt(221) = New Vector2(Punkt(170).x, Punkt(87).y)
        Punkt(222) = New Vector2(Punkt(170).x, Punkt(82).y)
        Punkt(223) = New Vector2(Punkt(82).x, Punkt(82).y)

        Punkt(224) = New Vector2(Punkt(170).x, Punkt(87).y)
        Punkt(225) = New Vector2(Punkt(170).x, Punkt(82).y)
        Punkt(226) = New Vector2(Punkt(82).x, Punkt(82).y)
        Punkt(227) = New Vector2(Punkt(46).x, Punkt(46).y)

        'Schraffurbemaßung
        Punkt(240) = New Vector2((breite_d / 2) + 0.1, Punkt(3).y - dicke_lage_1 / 2)
        ' Each leader starts at the middle of its layer and ends 0.2 above the top face, with x
        ' stepping 0.1, 0.18 and 0.26 right of the strip's centre so the three leaders stay apart.
        Punkt(241) = New Vector2((breite_d / 2) + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2((breite_d / 2) + 0.18, Punkt(3).y - dicke_lage_1 - dicke_lage_2 / 2)
        Punkt(243) = New Vector2((breite_d / 2) + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2((breite_d / 2) + 0.26, Punkt(3).y - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 / 2)
        Punkt(245) = New Vector2((breite_d / 2) + 0.26, Punkt(3).y + 0.2)

        ' Layers 4 to 6 follow the same pattern: the start points step inward from the inner face
        ' Punkt(151).x by half of each layer, the end points lie 0.125 past that face, and the
        ' heights step 0.1, 0.18 and 0.26 above mid-band.
        Punkt(246) = New Vector2(Punkt(151).x - dicke_lage_4 / 2, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(151).x + 0.125, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(151).x - dicke_lage_4 - dicke_lage_5 / 2, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(151).x + 0.125, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(151).x - dicke_lage_4 - dicke_lage_5 - dicke_lage_6 / 2, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(151).x + 0.125, 0 - dicke_lage_1 - dicke_lage_2 - dicke_lage_3 - breite_d / 2 + 0.26)

        ' Layers 7 to 9 use the same x steps as layers 1 to 3, but their y values are measured
        ' from the bottom of the band, Punkt(170).y, with 0.2 added for the end points.
        Punkt(252) = New Vector2((breite_d / 2) + 0.1, Punkt(170).y - dicke_lage_7 / 2)
        Punkt(253) = New Vector2((breite_d / 2) + 0.1, Punkt(170).y + 0.2)
        Punkt(254) = New Vector2((breite_d / 2) + 0.18, Punkt(170).y - dicke_lage_7 - dicke_lage_8 / 2)
        Punkt(255) = New Vector2((breite_d / 2) + 0.18, Punkt(170).y + 0.2)

        Punkt(256) = New Vector2((breite_d / 2) + 0.26, Punkt(170).y - dicke_lage_7 - dicke_lage_8 - dicke_lage_9 / 2)
        Punkt(257) = New Vector2((breite_d / 2) + 0.26, Punkt(170).y + 0.2)

        ' Each entry is the Punkt_Abstand of one segment of the 220 to 227 path, and entries 1 to
        ' 4 follow the path in order; index 0 is left unassigned.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), (Punkt(221)))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), (Punkt(223)))
        Wirkungslaenge(3) = Punkt_Abstand(Punkt(224), (Punkt(225)))
        Wirkungslaenge(4) = Punkt_Abstand(Punkt(226), (Punkt(227)))

    End Sub

#End Region

End Class
