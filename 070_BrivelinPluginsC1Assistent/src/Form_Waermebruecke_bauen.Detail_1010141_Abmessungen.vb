Imports Torvolio.CyMath
Imports Torvolio.CyGUI
Imports System.Media
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Punkt with the corner and label coordinates of this detail and Wirkungslaenge with its
    ''' two spans. Punkt(1) at (0,0) is the origin; layers e to h go to negative x and layers b to d
    ''' go to negative y.
    ''' </summary>
    Private Sub Detail_1010141_Abmessungen()
        ' Each value is converted through Single before widening to Double, so it keeps only
        ' single precision. Empty or non-numeric text makes the conversion throw before any point
        ' is set.
        Dim b As Double = CSng(Dicke_Material_1.Text)
        Dim c As Double = CSng(Dicke_Material_2.Text)
        Dim d As Double = CSng(Dicke_Material_3.Text)
        Dim e As Double = CSng(Dicke_Material_4.Text)
        Dim f As Double = CSng(Dicke_Material_5.Text)
        Dim g As Double = CSng(Dicke_Material_6.Text)
        Dim h As Double = CSng(Dicke_Material_7.Text)
        Dim i As Double = CSng(Dicke_Material_8.Text)

        ' These fixed sizes are not read from the form. They are added to the entered thicknesses,
        ' so they must be in the same unit.
        Dim j As Double = 0.05              ' Abstand oberer Auflagerrand Zwischendachpfette und Draufsicht Windsperre
        Dim k As Double = 0.07              ' Breite Dachlattung
        Dim l As Double = 0.125             ' Dicke Dachlattung
        Dim m As Double = 0.5               ' Luftschichthöhe hinterlüftete Fassadenbekleidung
        Dim n As Double = 0.07              ' Breite Lattung Sparrenfassaden
        Dim o As Double = 0.1               ' Breite Vertikallattung
        Dim p As Double = 0.02              ' Dicke Lattung horizontal hinterlüftete Fassadenbekleidung

        Dim range As Double
        ' Range is the model extent beyond the junction in both directions: three times the layer
        ' sum e+f+g+h, but never below 1. Example: a sum of 0.4 gives 1.2, while a sum of 0.2
        ' gives 0.6 and so falls back to 1. A zero sum also gives 1.
        If (e + f + g + h) * 3 > 1 Then
            range = (e + f + g + h) * 3
        Else
            range = 1
        End If

        ' ReDim drops all points from an earlier call. Only the indices assigned below are filled;
        ' index 0 and the gaps between groups keep their default value.
        ReDim Punkt(300), Wirkungslaenge(3)

        Punkt(1) = New Vector2(0, 0)                                                             '   oben Links
        Punkt(2) = New Vector2(0, -b - c)                                                               '   unten links
        Punkt(3) = New Vector2(range, 0)                                                      '   oben rechts
        Punkt(4) = New Vector2(range, -b - c)                                                  '   unten rechts
        Punkt(5) = New Vector2(0.02, 0)                                                    '   oben links
        Punkt(6) = New Vector2(0.02, -b)                                                   '   unten links
        Punkt(7) = New Vector2(0.02, -b - c / 2)                                           '   Mitte links
        Punkt(8) = New Vector2(0.02, -b - c)                                               '   unten links
        Punkt(9) = New Vector2(range, -b)                                              '   oben rechts
        Punkt(10) = New Vector2(range, -b - c / 2)                                     '   Mitte rechts

        ' Each group of ten starts on the last corner of the group before it, so adjoining layer
        ' outlines share their corner and meet without a gap.
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(-e, -b - c)                                                             '   unten Links
        Punkt(22) = New Vector2(-e, range)                                                   '   oben Links
        Punkt(23) = New Vector2(0, range)                                                   '   oben rechts

        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(-e - f, -b - c)                                                         '   unten Links
        Punkt(32) = New Vector2(-e - f, range)                                               '   oben links
        Punkt(33) = Punkt(22)

        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(-e - f - g, -b - c)                                                     '   unten Links
        Punkt(42) = New Vector2(-e - f - g, range)                                           '   oben links
        Punkt(43) = Punkt(32)
        Punkt(44) = New Vector2(-e - f, -b - c - d - l - p)                                             '   unten r. Innenkante Dachverlattung und Lattung horizontal
        Punkt(45) = New Vector2(-e - f - g, -b - c - d - l - p)                                             '   unten links

        Punkt(50) = Punkt(41)
        Punkt(51) = New Vector2(-e - f - g - h, -b - c)                                                 '   unten
        Punkt(52) = New Vector2(-e - f - g - h, range)                                       '   oben links
        Punkt(53) = Punkt(42)

        ' The terms -h + h and -g + g cancel, so this x equals -e - f + i. With e 0.1, f 0.05 and
        ' i 0.08 it is -0.07. Keeping the written form lets each x be read as a walk across the
        ' layers from the outer face.
        Punkt(56) = New Vector2(-e - f - g - h + h + g + i, -b - c - d - l)                             '   unten links Dachlattung
        Punkt(57) = New Vector2(-e - f - g - h + h + o + n, -b - c - d - l)                             '   unten rechts Dachlattung
        Punkt(58) = New Vector2(-e - f - g - h + h + o + n, -b - c - d - l - e)                             '   oben rechts Dachlattung
        Punkt(59) = New Vector2(-e - f - g - h + h + g + i + e, -b - c - d - l - e)                             '   oben links Dachlattung
        Punkt(60) = New Vector2(-e - f - g - h + h + g + i + e, -b - c - d)                             '   oben links Sparren Draufsicht
        Punkt(61) = New Vector2(-e - f - g - h + h + g + i, -b - c - d)                             '   unten links Sparren Draufsicht
        Punkt(62) = New Vector2(-e - f - g - h + h + g + i, -b - c - d - l - m - range)                             '   unten links vertik. Lattung
        Punkt(63) = New Vector2(-e - f - g - h + h + g + i + e, -b - c - d - l - m - range)                             '   unten rechts vertik. Lattung
        Punkt(64) = New Vector2(-e - f - g - h + h + g + i + e, -b - c - d - l - m + e)                             '   oben rechts vertik. Lattung
        Punkt(65) = New Vector2(-e - f - g - h + h + o + n, -b - c - d - l - m + e)                             '   oben links vertik. Lattung
        Punkt(66) = New Vector2(-e - f - g - h + h + o + n, -b - c - d - l - m)                             '   unten links vertik. Lattung
        Punkt(67) = New Vector2(-e - f - g - h + h + g + i, -b - c - d - l - m)                             '   unten rechts vertik. Lattung

        Punkt(70) = New Vector2(-e - f - g - h + h + g + i, -b - c - d)                             '   oben links Druckholz
        Punkt(71) = New Vector2(-e - f - g - h + h + g, -b - c - d)                             '   oben rechts Druckholz
        Punkt(72) = New Vector2(-e - f - g - h + h + g, -b - c - d - l - m - range)                             '   unten rechts Druckholz
        Punkt(73) = New Vector2(-e - f - g - h + h + g + i, -b - c - d - l - m - range)                             '   unten links Druckholz
        Punkt(74) = New Vector2(-e - f - g - h + h + g + i, -b - c - d - l)                             '   oben links Druckholz
        Punkt(75) = New Vector2(-e - f - g - h + h + g, -b - c - d - l)                             '   oben rechts Druckholz
        Punkt(76) = New Vector2(-e - f - g - h + h + g, -b - c - d - l - m)                             '   oben rechts Druckholz
        Punkt(77) = New Vector2(-e - f - g - h + h + g + i, -b - c - d - l - m)                             '   oben links Druckholz

        Punkt(80) = New Vector2(-e - f - g - h + h, -b - c - d)                             '   oben links Sparrenausschnitt
        Punkt(81) = New Vector2(-e - f - g - h, -b - c - d)                             '   oben rechts Sparrenausschnitt
        Punkt(82) = New Vector2(-e - f - g - h, -b - c - d - l - m - range)                             '   unten rechts Sparrenausschnitt
        Punkt(83) = New Vector2(-e - f - g - h + h, -b - c - d - l - m - range)                             '   unten links Sparrenausschnitt
        ' Punkt(111) and Punkt(112) reuse the counter-batten corners, so the purlin outline closes
        ' against the counter-batten edge.
        Punkt(84) = New Vector2(-e - f - g - h, -b - c - d - l - h - p)                             '   oben links unter Sparrenausschnitt
        Punkt(85) = New Vector2(-e - f - g - h + h + g, -b - c - d - l - h - p)                             '   oben rechts unter Sparrenausschnitt
        Punkt(86) = New Vector2(-e - f - g - h + h + g, -b - c - d - l - p)                             '   unten rechts unter Sparrenausschnitt
        Punkt(87) = New Vector2(-e - f - g - h + h, -b - c - d - l - p)                             '   unten links unter Sparrenausschnitt
        Punkt(88) = New Vector2(-e - f - g - h + h, -b - c - d - l - m + p)                             '   innennahen Rand horizontale Lattung links
        Punkt(89) = New Vector2(-e - f - g - h + h + g, -b - c - d - l - m + p)                             '   innennahen Rand horizontale Lattung rechts
        Punkt(90) = New Vector2(-e - f - g - h + h + g, -b - c - d - l - m + h + p)                             '   oben innennah
        Punkt(91) = New Vector2(-e - f - g - h, -b - c - d - l - m + h + p)                             '   oben links

        Punkt(95) = New Vector2(-e - f - g - h + h + o + n, -b - c - d - l)                             '   oben rechts Dachlattung Draufsicht Vertikal
        Punkt(96) = New Vector2(-e - f - g - h + h + o, -b - c - d - l)                             '   oben links Dachlattung Draufsicht Vertikal
        Punkt(97) = New Vector2(-e - f - g - h + h + o, -b - c - d - l - m)                             '   unten links Dachlattung Draufsicht Vertikal
        Punkt(98) = New Vector2(-e - f - g - h + h + o + n, -b - c - d - l - m)                             '   unten rechts Dachlattung Draufsicht Vertikal

        Punkt(100) = Punkt(4)
        Punkt(101) = New Vector2(-e - f - g - h + h + g + i - k, -b - c)                                                 '   unten links Konterlattung
        Punkt(102) = New Vector2(-e - f - g - h + h + g + i - k, -b - c - d)                                               '   oben links Konterlattung
        Punkt(103) = New Vector2(range, -b - c - d)                                              '   oben rechts Konterlattung

        Punkt(110) = New Vector2(-e - f + j, -b - c)                                         '   unten links Zwischendachpfette
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Vector2(-e - f + j, -b - c - d)                                         '   oben links Zwischendachpfette

        Punkt(130) = New Vector2(-e - f, -b - c)                                    '   unten links Vordachprofil
        Punkt(131) = New Vector2(-e - f + j, -b - c)                           '   unten rechts Vordachprofil
        Punkt(132) = New Vector2(-e - f + j, -b - c - d)                             '   oben rechts Vordachprofil
        Punkt(133) = New Vector2(-e - f, -b - c - d)                                ' oben links Vordachprofil

        Punkt(140) = New Vector2(-e - f - g - h, -b - c)                                    '   unten links Dampfdruckausgleichsband
        Punkt(141) = New Vector2(-e - f - g, -b - c)                           '   unten rechts Dampfdruckausgleichsband
        Punkt(142) = New Vector2(-e - f - g, -b - c - d)                             '   oben rechts Dampfdruckausgleichsband
        Punkt(143) = New Vector2(-e - f - g - h, -b - c - d)                                ' oben links Dampfdruckausgleichsband

        Punkt(150) = New Vector2(-e - f - g - h, -b - c)                                ' Bodenplatte limitierte untere Wärmestromschicht
        Punkt(151) = New Vector2(-e - f - g - h, -b - c - d - l - m - range)                         ' Bodenplatte limitierte untere Wärmestromschicht
        ' This strip is a fixed 1 wide, outside the outermost layer at x = -(e+f+g+h), whatever
        ' the thicknesses are.
        Punkt(152) = New Vector2(-e - f - g - h - 1, -b - c - d - l - m - range)                         ' Bodenplatte limitierte untere Wärmestromschicht
        Punkt(153) = New Vector2(-e - f - g - h - 1, -b - c)                                ' Bodenplatte limitierte untere Wärmestromschicht

        ' These are the midpoints at range/2 along both legs, where the model is halved.
        Punkt(200) = New Vector2(0, range / 2)                                                                 '   Halbiert einfachste Bauweise
        Punkt(201) = New Vector2(-e - f - g - h, range / 2)
        Punkt(202) = New Vector2(range / 2, 0)
        Punkt(203) = New Vector2(range / 2, -b - c - d)
        Punkt(210) = New Vector2(range / 2, range / 2)
        Punkt(211) = New Vector2(range / 2, -b - c - d - range / 2)

        ' The heading is centred between the outer face and the right end, 0.3 above the top of
        ' the wall leg.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)                               ' Überschrift Wandaufbau

        ' These rectangle corners take the x of the outer face of layer g from Punkt(41).
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(41).y)                               ' Rechteck unter Wand P0 und P3
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(42).y)                               ' Rechteck unter Wand P0 und P3

        ' The bottom edge reuses the lowest y of the rafter cut-out, so both rectangles end level
        ' with it.
        Punkt(222) = New Vector2(Punkt(51).x, Punkt(82).y)                               ' Rechteck unter Sparren Daemmung
        Punkt(223) = New Vector2(Punkt(103).x, Punkt(82).y)                               ' Rechteck unter Konterlattung

        ' Each label pair joins a point in the middle of a layer to a point outside the model. The
        ' offsets 0.1, 0.18 and 0.26 step by 0.08 so the leader lines do not overlap.
        Punkt(240) = New Vector2(range / 2 + 0.1, Punkt(3).y - b / 2)
        Punkt(241) = New Vector2(range / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(range / 2 + 0.18, Punkt(3).y - b - c / 2)
        Punkt(243) = New Vector2(range / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(range / 2 + 0.26, Punkt(3).y - b - c - d / 2)
        Punkt(245) = New Vector2(range / 2 + 0.26, Punkt(3).y + 0.2)

        ' These are the same label pairs for the wall layers e to h, stepped by 0.08 up to 0.34.
        Punkt(246) = New Vector2(Punkt(1).x - e / 2, range / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, range / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - e - f / 2, range / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, range / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - e - f - g / 2, range / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, range / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - e - f - g - h / 2, range / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, range / 2 + 0.34)

        Punkt(254) = New Vector2(Punkt(1).x - e - f - g - h + h + o + n / 2, -b - c - d - l - m / 2)
        Punkt(255) = New Vector2(Punkt(63).x + 0.1, -b - c - d - l - m / 2)
        Punkt(256) = New Vector2(Punkt(1).x - e - f - g - h + h + g + i / 2, -b - c - d - l - m - range / 2)
        Punkt(257) = New Vector2(Punkt(63).x + 0.1, -b - c - d - l - m - range / 2)
        Punkt(258) = New Vector2(Punkt(1).x - e - f - g - h + h + g / 2, -b - c - d - l - m - range / 2 + 0.08)
        Punkt(259) = New Vector2(Punkt(63).x + 0.1, -b - c - d - l - m - range / 2 + 0.08)

        ' These are the two spans of the model. (1) runs vertically from y = -b-c up to y = range;
        ' with range 1, b 0.2 and c 0.1 it is 1.3. (2) runs horizontally from x = -(e+f+g+h) to x
        ' = range. Index 0 and 3 are never set.
        Wirkungslaenge(1) = range + b + c
        Wirkungslaenge(2) = e + f + g + h + range

    End Sub

End Class
