' Computes the corner coordinates of a layered section drawing from nine thicknesses typed into
' the form, a slope angle and a set of fixed dimensions. The points go into the shared Punkt
' array, and two measured lengths go into Wirkungslaenge. Layers Dicke_1 to Dicke_3 are stacked
' downward from y = 0, and strips Dicke_4 to Dicke_6 hang below them on the left of x = 0. A chain
' of points tilted by the angle is built step by step, each step from an earlier point. Many later
' groups reuse chain points, so the order of the assignments matters.
Imports System.Math
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.PrilaZo
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports Torvolio.CyCore

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills Punkt only at fixed indices grouped in tens, and the gaps between groups are never
    ''' assigned, so code reading the array must use exactly these indices.
    ''' </summary>
    Private Sub Detail_107003_Abmessungen()

        'VARIABLEN
        Dim Dicke_1 As Double = CSng(Dicke_Material_1.Text)     'Dicke der Stütze
        ' CSng parses with the current culture and throws on non-numeric text, and its Single
        ' result is widened to Double, so an input is held only to Single precision.
        Dim Dicke_2 As Double = CSng(Dicke_Material_2.Text)     'Dicke des U-Profils
        Dim Dicke_3 As Double = CSng(Dicke_Material_3.Text)     'Dicke des Fassade
        Dim Dicke_4 As Double = CSng(Dicke_Material_4.Text)     'Dicke des 4. Material
        Dim Dicke_5 As Double = CSng(Dicke_Material_5.Text)     'Dicke des 5. Material
        Dim Dicke_6 As Double = CSng(Dicke_Material_6.Text)     'Dicke des 6. Material
        Dim Dicke_7 As Double = CSng(Dicke_Material_7.Text)     'Dicke des 7. Material
        Dim Dicke_8 As Double = CSng(Dicke_Material_8.Text)     'Dicke des 8. Material
        Dim Dicke_9 As Double = CSng(Dicke_Material_9.Text)     'Dicke des 9. Material

        ' Because Breite_2 is the sum of the three strip widths, the expression 0 - Breite_2 +
        ' Dicke_6 + Dicke_5 + Dicke_4 used below is exactly 0, and 0 - Breite_2 + Dicke_6 +
        ' Dicke_5 is -Dicke_4.
        Dim Breite_2 As Double = Dicke_4 + Dicke_5 + Dicke_6        'Breite des U-Profils
        ' Fixed dimensions. Breite_3 and Breite_4 set the x steps right of the strips, Breite_5 to
        ' Breite_8 set the size and offset of the rectangle Punkt(30) to Punkt(33), Breite_9 is
        ' the first chain step and Breite_10 a later one.
        Dim Breite_3 As Double = 0.07                               'Höhe des Sturzes
        Dim Breite_4 As Double = 0.05                               'Überstand Beschichtung/Klinker innen
        Dim Breite_5 As Double = 0.12                               'Breite des Hinterstrichs
        Dim Breite_6 As Double = 0.12                               'Breite des Dübels
        Dim Breite_7 As Double = 0.395                              'Länge des Dübels
        Dim Breite_8 As Double = 0.06                               'Überdeckung des Dübels
        Dim Breite_9 As Double = 0.02                               'Länge Hinterstrich
        Dim Breite_10 As Double = 0.4                               'Breite des Fenstersturzes

        ' Winkel is passed unchanged to the Punkt_* helpers, and 90, 180 or 270 is added to it to
        ' turn the step direction.
        Dim Winkel As Double = CSng(Wert_Neigung.Text)          'Neigungswinkel der äußeren Umhüllung
        Dim Breite_Hoehe As Double

        ' Sets a length of three times the strip width, but at least 1; for example, strips 0.1 +
        ' 0.05 + 0.2 = 0.35 give 1.05, while a total of 0.2 gives 0.6 and so falls back to 1.
        If (Dicke_4 + Dicke_5 + Dicke_6) * 3 > 1 Then
            Breite_Hoehe = (Dicke_4 + Dicke_5 + Dicke_6) * 3
        Else
            Breite_Hoehe = 1
        End If

        ' ReDim without Preserve throws away the previous contents on every call, and only entries
        ' 1 and 2 of Wirkungslaenge are set again here.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(4)

        'PUNKTE
        Punkt(1) = New Vector2(0, 0)
        ' Points 1 to 10 form a band from x = 0 to Breite_Hoehe covering Dicke_1 and Dicke_2, with
        ' extra points at x = 0.02 and at Breite_Hoehe on the layer boundary and at mid Dicke_2.
        Punkt(2) = New Vector2(0, 0 - Dicke_1 - Dicke_2)
        Punkt(3) = New Vector2(Breite_Hoehe, 0)
        Punkt(4) = New Vector2(Breite_Hoehe, 0 - Dicke_1 - Dicke_2)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke_1)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_1 - Dicke_2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_1 - Dicke_2)
        Punkt(9) = New Vector2(Breite_Hoehe, 0 - Dicke_1)
        Punkt(10) = New Vector2(Breite_Hoehe, 0 - Dicke_1 - Dicke_2 / 2)

        ' This band, Dicke_3 thick, lies right under Dicke_2 and starts at x = -Breite_2 + Dicke_6
        ' + Breite_3 + Breite_4, which with the fixed values is -Dicke_4 - Dicke_5 + 0.12.
        Punkt(20) = New Vector2(Breite_Hoehe, 0 - Dicke_1 - Dicke_2)
        Punkt(21) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2)
        Punkt(22) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(23) = New Vector2(Breite_Hoehe, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        ' The rectangle is Breite_5 wide and centred Breite_8 right of the band start, spanning
        ' Breite_7 to Breite_7 + Breite_6 above y = -Dicke_1 - Dicke_2; for example, with Dicke_1
        ' = 0.2 and Dicke_2 = 0.1 it runs from y = 0.095 to 0.215.
        Punkt(30) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 - Breite_5 / 2, 0 - Dicke_1 - Dicke_2 + Breite_7 + Breite_6)
        Punkt(31) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2, 0 - Dicke_1 - Dicke_2 + Breite_7 + Breite_6)
        Punkt(32) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(33) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 - Breite_5 / 2, 0 - Dicke_1 - Dicke_2 + Breite_7)

        ' The chain starts at the rectangle corner, and each point is passed to the helper that
        ' builds the next, so changing one step moves every later point. For Punkt(43) to
        ' Punkt(45) the second argument is a target x (the rectangle's right edge, then -Dicke_4,
        ' then 0) minus the previous point's X.
        Punkt(40) = Punkt(30)
        Punkt(41) = New Vector2(Punkt_Polar(Winkel + 270, Breite_9, Punkt(40)))
        Punkt(42) = New Vector2(Punkt_YWert_Winkel(Winkel, Punkt(40).Y - Punkt(41).Y, Punkt(41)))
        Punkt(43) = New Vector2(Punkt_XWert_Winkel(Winkel, 0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2 - Punkt(42).X, Punkt(42)))
        Punkt(44) = New Vector2(Punkt_XWert_Winkel(Winkel, 0 - Dicke_4 - Punkt(43).X, Punkt(43)))
        Punkt(45) = New Vector2(Punkt_XWert_Winkel(Winkel, 0 - Punkt(44).X, Punkt(44)))
        ' From Punkt(45) the chain goes Breite_Hoehe along Winkel and Dicke_9 at Winkel + 90, then
        ' back along Winkel + 180 by the X distance to Punkt(40), and then by Breite_4, Breite_3,
        ' Dicke_6 and Breite_10.
        Punkt(46) = New Vector2(Punkt_Polar(Winkel, Breite_Hoehe, Punkt(45)))
        Punkt(47) = New Vector2(Punkt_Polar(Winkel + 90, Dicke_9, Punkt(46)))
        Punkt(48) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, (Punkt(47).X - Punkt(40).X), Punkt(47)))
        Punkt(49) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Breite_4, Punkt(48)))
        Punkt(50) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Breite_3, Punkt(49)))
        Punkt(51) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Dicke_6, Punkt(50)))
        Punkt(52) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Breite_10, Punkt(51)))
        Punkt(53) = New Vector2(Punkt_Polar(Winkel + 270, Dicke_9, Punkt(52)))
        Punkt(54) = New Vector2(Punkt_XWert_Winkel(Winkel, Punkt(51).X - Punkt(53).X, Punkt(53)))
        ' Points 55 and 56 step Dicke_7 and then Dicke_8 at Winkel + 270 from Punkt(46), and
        ' Punkt(57) and Punkt(58) go back along Winkel + 180 by their X distance to Punkt(1).
        Punkt(55) = New Vector2(Punkt_Polar(Winkel + 270, Dicke_7, Punkt(46)))
        Punkt(56) = New Vector2(Punkt_Polar(Winkel + 270, Dicke_8, Punkt(55)))
        Punkt(57) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, (Punkt(55).X - Punkt(1).X), Punkt(55)))
        Punkt(58) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, (Punkt(56).X - Punkt(1).X), Punkt(56)))

        Punkt(70) = Punkt(44)
        Punkt(71) = Punkt(45)
        ' With the identity noted at Breite_2, these two points lie at x = 0 and x = -Dicke_4 on
        ' the underside of Dicke_2, and they close a region with chain points 44 and 45.
        Punkt(72) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5 + Dicke_4, 0 - Dicke_1 - Dicke_2)
        Punkt(73) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2)

        ' Three rectangles of height Breite_7 sit above y = -Dicke_1 - Dicke_2: 80 to 83 span from
        ' x = -Dicke_4 to the right edge of the small rectangle, 85 to 88 from -Dicke_4 - Dicke_5
        ' to the start of the Dicke_3 band, and 90 to 93 from that start to the same right edge.
        Punkt(80) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(81) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(82) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2)
        Punkt(83) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2, 0 - Dicke_1 - Dicke_2)

        Punkt(85) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(86) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(87) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2)
        Punkt(88) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2)

        Punkt(90) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(91) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(92) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4 + Breite_8 + Breite_5 / 2, 0 - Dicke_1 - Dicke_2)
        Punkt(93) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2)

        ' Groups 110, 120 and 130 each pair two chain points from 48 to 51 with two points below
        ' them, so these regions follow the tilted edge. Groups 115 and 125 are rectangles
        ' Breite_4 and Breite_3 wide through the Dicke_3 band.
        Punkt(110) = Punkt(49)
        Punkt(111) = Punkt(48)
        Punkt(112) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(113) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3, 0 - Dicke_1 - Dicke_2 + Breite_7)

        Punkt(115) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3, 0 - Dicke_1 - Dicke_2)
        Punkt(116) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2)
        Punkt(117) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3 + Breite_4, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(118) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        Punkt(120) = Punkt(50)
        Punkt(121) = Punkt(49)
        Punkt(122) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3, 0 - Dicke_1 - Dicke_2 + Breite_7)
        Punkt(123) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 + Breite_7)

        Punkt(125) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2)
        Punkt(126) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3, 0 - Dicke_1 - Dicke_2)
        Punkt(127) = New Vector2(0 - Breite_2 + Dicke_6 + Breite_3, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(128) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        Punkt(130) = Punkt(51)
        Punkt(131) = Punkt(50)
        Punkt(132) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(133) = New Vector2(0 - Breite_2, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        ' Three vertical strips of height Breite_Hoehe lie below the Dicke_3 band: 150 to 153 span
        ' x from -Dicke_4 to 0, 160 to 163 from -Dicke_4 - Dicke_5 to -Dicke_4, and 170 to 173
        ' from -Breite_2 to -Breite_2 + Dicke_6.
        Punkt(150) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe)
        Punkt(151) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5 + Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe)
        Punkt(152) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5 + Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(153) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        Punkt(160) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe)
        Punkt(161) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe)
        Punkt(162) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(163) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        Punkt(170) = New Vector2(0 - Breite_2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe)
        Punkt(171) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe)
        Punkt(172) = New Vector2(0 - Breite_2 + Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(173) = New Vector2(0 - Breite_2, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        ' A horizontal line at half the strip height runs across all three strips, from x = 0 to x
        ' = -Breite_2.
        Punkt(200) = New Vector2(0 - Breite_2 + Dicke_6 + Dicke_5 + Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2)
        Punkt(201) = New Vector2(0 - Breite_2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2)

        ' These two points lie Breite_Hoehe / 2 back along Winkel + 180 from chain points 56 and
        ' 47.
        Punkt(202) = New Vector2(Punkt_Polar(Winkel + 180, Breite_Hoehe / 2, Punkt(56)))
        Punkt(203) = New Vector2(Punkt_Polar(Winkel + 180, Breite_Hoehe / 2, Punkt(47)))

        Punkt(210) = New Vector2(Breite_Hoehe / 2, 0.4)
        Punkt(211) = New Vector2(Breite_Hoehe / 2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2)
        ' The x value is centred between the left edge -Breite_2 and Punkt(23).X, which is
        ' Breite_Hoehe, and the point sits 0.3 above Punkt(47).
        Punkt(212) = New Vector2((Punkt(170).X + Punkt(23).X) / 2, Punkt(47).Y + 0.3)

        ' These four points only name the endpoints whose distances are stored in Wirkungslaenge
        ' below.
        Punkt(220) = Punkt(170)
        Punkt(221) = Punkt(51)
        Punkt(222) = Punkt(51)
        Punkt(223) = Punkt(47)

        ' Each pair runs from the middle of Dicke_1, Dicke_2 or Dicke_3 up to 0.2 above y = 0, in
        ' columns 0.1, 0.18 and 0.26 right of Breite_Hoehe / 2.
        Punkt(240) = New Vector2(Breite_Hoehe / 2 + 0.1, Punkt(3).Y - Dicke_1 / 2)
        Punkt(241) = New Vector2(Breite_Hoehe / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(242) = New Vector2(Breite_Hoehe / 2 + 0.18, Punkt(3).Y - Dicke_1 - Dicke_2 / 2)
        Punkt(243) = New Vector2(Breite_Hoehe / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(244) = New Vector2(Breite_Hoehe / 2 + 0.26, Punkt(3).Y - Dicke_1 - Dicke_2 - Dicke_3 / 2)
        Punkt(245) = New Vector2(Breite_Hoehe / 2 + 0.26, Punkt(3).Y + 0.2)

        ' Punkt(151).X is 0, so these pairs run from the middle of the Dicke_4, Dicke_5 and
        ' Dicke_6 strips to x = 0.125, at heights 0.1, 0.18 and 0.26 above the strips' mid-height.
        Punkt(246) = New Vector2(Punkt(151).X - Dicke_4 / 2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(151).X + 0.125, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(151).X - Dicke_4 - Dicke_5 / 2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(151).X + 0.125, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(151).X - Dicke_4 - Dicke_5 - Dicke_6 / 2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(151).X + 0.125, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Breite_Hoehe / 2 + 0.26)

        ' These use the same columns as 240 to 245, but they start from Punkt(170).Y, the bottom
        ' of the strips, and step down by Dicke_7, Dicke_8 and Dicke_9, each ending 0.2 above that
        ' bottom.
        Punkt(252) = New Vector2(Breite_Hoehe / 2 + 0.1, Punkt(170).Y - Dicke_7 / 2)
        Punkt(253) = New Vector2(Breite_Hoehe / 2 + 0.1, Punkt(170).Y + 0.2)
        Punkt(254) = New Vector2(Breite_Hoehe / 2 + 0.18, Punkt(170).Y - Dicke_7 - Dicke_8 / 2)
        Punkt(255) = New Vector2(Breite_Hoehe / 2 + 0.18, Punkt(170).Y + 0.2)
        Punkt(256) = New Vector2(Breite_Hoehe / 2 + 0.26, Punkt(170).Y - Dicke_7 - Dicke_8 - Dicke_9 / 2)
        Punkt(257) = New Vector2(Breite_Hoehe / 2 + 0.26, Punkt(170).Y + 0.2)

        ' These are the Punkt_Abstand results for Punkt(170) to Punkt(51) and for Punkt(51) to
        ' Punkt(47), while entries 0, 3 and 4 keep their default values after the ReDim.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub


End Class
