Option Explicit On
Option Strict On

Imports Torvolio.CyMath

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


#Region "Detail 116013: Massanfügung"

    ''' <summary>
    ''' Fills Punkt and Wirkungslaenge(1..2) for this detail. y = 0 is the top of layer 1, and
    ''' layers 1 to 3 stack downward. Layers 4 to 6 stack toward negative x from x = 0.
    ''' </summary>
    Private Sub Detail_116013_Abmessungen()
        ' CSng parses the text with the current culture's number format. It throws
        ' InvalidCastException on empty or non-numeric text, and the value keeps only Single
        ' precision when widened to Double.
        Dim DickeMaterial1 As Double = CSng(Dicke_Material_1.Text)
        Dim DickeMaterial2 As Double = CSng(Dicke_Material_2.Text)
        Dim DickeMaterial3 As Double = CSng(Dicke_Material_3.Text)
        Dim DickeMaterial4 As Double = CSng(Dicke_Material_4.Text)
        Dim DickeMaterial5 As Double = CSng(Dicke_Material_5.Text)
        Dim DickeMaterial6 As Double = CSng(Dicke_Material_6.Text)
        Dim DickeMaterial7 As Double = CSng(Dicke_Material_7.Text)
        Dim DickeMaterial8 As Double = CSng(Dicke_Material_8.Text)
        Dim DickeMaterial9 As Double = CSng(Dicke_Material_9.Text)

        Dim Abstand_Parallel_Decklage As Double = 0.07
        Dim Laenge_Herzstueck As Double = 0.1
        Dim AbstandHerzstueck As Double = 0.03
        Dim Abstand_CutLine As Double = 0.5

        ' The slope is combined with offsets of 90, 180 and 270, so it is handled as degrees.
        Dim Winkel_Neigung As Double = CSng(Wert_Neigung.Text)
        Dim Laenge_Neigung As Double

        'Laenge des Detailkastens
        If ((DickeMaterial4 + DickeMaterial5 + DickeMaterial6) * 3) > 1 Then
            Laenge_Neigung = ((DickeMaterial4 + DickeMaterial5 + DickeMaterial6) * 3)
        Else
            Laenge_Neigung = 1
        End If

        ' ReDim without Preserve discards the previous call's points, so each call rebuilds the
        ' whole detail. Only the listed indices are set, and the rest keep their default.
        ReDim Punkt(300)    ' Startwert entspricht 0
        ReDim Wirkungslaenge(2) ' Startwert entspricht 0


        ' The box spans x from 0 to the detail length and y from 0 down to the combined thickness
        ' of layers 1 and 2.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -DickeMaterial1 - DickeMaterial2)
        Punkt(3) = New Vector2(Laenge_Neigung, 0)
        Punkt(4) = New Vector2(Laenge_Neigung, -DickeMaterial1 - DickeMaterial2)

        Punkt(5) = New Vector2(0.02, 0)                                                      'Endpunkt der Massanfügung von innen
        Punkt(6) = New Vector2(0.02, -DickeMaterial1)                                                   'Ende Schicht1
        Punkt(7) = New Vector2(0.02, -(DickeMaterial1 + (DickeMaterial2 / 2)))                                                   'Ende Schicht1
        Punkt(8) = New Vector2(0.02, -DickeMaterial1 - DickeMaterial2)                                      'Ende Wärmebrücke2

        Punkt(9) = New Vector2(Laenge_Neigung, -DickeMaterial1)                                                   'Ende Schicht1 am Rand
        Punkt(10) = New Vector2(Laenge_Neigung, -(DickeMaterial1 + (DickeMaterial2 / 2)))                                                   'Ende Schicht1 am Rand

        ' These rectangles rise from the underside of layer 2 by the cut-line distance. Points 62,
        ' 70 and 80 all land on the same corner.
        Punkt(20) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2)                       'Detail 713 unten
        Punkt(21) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2)
        Punkt(22) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'Detail 713 schraffur oben
        Punkt(23) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'Detail 713 schraffur oben

        Punkt(30) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2)                       'Detail 711 unten und ein wenig schraffur
        Punkt(31) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2)
        Punkt(32) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine + Laenge_Herzstueck)                       'Detail 711 schraffur oben
        Punkt(33) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine + Laenge_Herzstueck)                       'Detail 711 schraffur oben

        Punkt(40) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'Detail 711 Schraffur Fläche oben
        Punkt(41) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'Detail 711 Kantschraffur Oben
        Punkt(42) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine + Laenge_Herzstueck)                       'Detail 711 Kantschraffur Oben
        Punkt(43) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine + Laenge_Herzstueck)                       'Detail 711 Schraffur Fläche oben

        Punkt(50) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'Detail 711 Schraffur Fläche unten
        Punkt(51) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'Detail 711 Kantschraffur Unten
        Punkt(52) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine + Laenge_Herzstueck)                       'Detail 711 Kantschraffur Unten
        Punkt(53) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine + Laenge_Herzstueck)                       'Detail 711 Schraffur Fläche unten

        Punkt(60) = New Vector2(0, -DickeMaterial1 - DickeMaterial2)                             'WLG  Herzstück Außen  Eck unten links
        Punkt(61) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2)                       'WLG  Herzstück Außen  Eck unten rechts
        Punkt(62) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'WLG  Herzstück Außen Eck oben rechts
        ' The sloped points form a chain, 62 to 63 to 64 to 65. Each one reads the one before it,
        ' so they cannot be reordered.
        Punkt(63) = New Vector2(Punkt_Polar(Winkel_Neigung, Laenge_Neigung, Punkt(62)))                       'WLG  Herzstück Außen Eck oben Links
        Punkt(64) = New Vector2(Punkt_Polar(Winkel_Neigung + 270, DickeMaterial4, Punkt(63)))                       'WLG  Herzstück Außen Eck aufen Links
        ' Punkt(60).x is always 0, so the x-span passed here equals Punkt(64).x.
        Punkt(65) = New Vector2(Punkt_XWert_Winkel(Winkel_Neigung + 180, ((Punkt(64).x - Punkt(60).x)), Punkt(64)))                       'WLG  Herzstück Außen Eck aufen Rechts

        Punkt(80) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'W D oben Rechts
        Punkt(81) = New Vector2(Punkt_Polar(Winkel_Neigung, Laenge_Neigung, Punkt(80)))                       'W D Oben Links
        Punkt(82) = New Vector2(Punkt_Polar(Winkel_Neigung + 90, DickeMaterial8, Punkt(81)))                       'W D Unten links
        Punkt(83) = New Vector2(Punkt_Polar(Winkel_Neigung + 180, Laenge_Neigung, Punkt(82)))                       'W D Unten Rechts

        Punkt(70) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'W D innen oben rechts
        ' Punkt(71) takes the value of Punkt(83), so it must come after the cover-layer block
        ' above.
        Punkt(71) = Punkt(83)                       'W D innen oben links
        ' This reads Punkt(50).x, so the hatch points at index 50 must already be set.
        Punkt(72) = New Vector2(Punkt_XWert_Winkel(Winkel_Neigung + 180, ((Punkt(71).x - Punkt(50).x)), Punkt(71)))                       'W D innen oben rechts
        Punkt(73) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2 + Abstand_CutLine)                       'W D innen unten rechts

        Punkt(90) = Punkt(82)                      'WLG  W D Decklage Unten oben Links
        Punkt(91) = New Vector2(Punkt_Polar(Winkel_Neigung + 90, DickeMaterial9, Punkt(90)))                       'WLG  W D Decklage Eck Links unten
        Punkt(92) = New Vector2(Punkt_XWert_Winkel(Winkel_Neigung + 180, ((Punkt(91).x - Punkt(41).x)), Punkt(91)))                       'WLG  W D Decklage Eck Links unten
        Punkt(93) = Punkt(42)                       'WLG  W D Decklage Eck Links unten
        ' Punkt(93) defaults to Punkt(42) before this test. If the first result for Punkt(92) lies
        ' below Punkt(42), Punkt(92) is rebuilt from the y-gap to Punkt(42), and Punkt(93) then
        ' takes the rebuilt point instead.
        If Punkt(92).y < Punkt(42).y Then
            Punkt(92) = New Vector2(Punkt_YWert_Winkel(Winkel_Neigung + 180, Punkt(91).y - Punkt(42).y, Punkt(91)))
            Punkt(93) = Punkt(92)
        End If

        Punkt(94) = Punkt(53)                       'WLG  W D Decklage Eck Links rechts
        Punkt(95) = Punkt(72)                       'WLG  innere Schicht enke Oben rechts

        'Ausweitung mit Deckschicht

        Punkt(100) = New Vector2(0 + Laenge_Neigung, -DickeMaterial1 - DickeMaterial2)        'Detail 712 unten rechts
        ' The layer 3 strip lies below layer 2 and starts at the right edge of the 711 hatch.
        ' Points 101 and 110, 111 and 120, and 121 and 130 coincide.
        Punkt(101) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2)        'Detail 712 Unten Links
        Punkt(102) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 712 Kante Links
        Punkt(103) = New Vector2(0 + Laenge_Neigung, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 712 Kante rechts

        Punkt(110) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2)        'Detail 711 Eck unten rechts
        Punkt(111) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2)        'Detail 711 Eck oben rechts
        Punkt(112) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 711 Eck oben links
        Punkt(113) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage + AbstandHerzstueck, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 711 Eck unten links

        Punkt(120) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2)        'Detail 713 Eck unten rechts
        Punkt(121) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2)        'Detail 713 Eck oben rechts
        Punkt(122) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 713 Eck oben links
        Punkt(123) = New Vector2(-DickeMaterial4 - DickeMaterial5 + Abstand_Parallel_Decklage, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 713 Eck unten links

        Punkt(130) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2)        'Detail 711 Eck unten rechts
        Punkt(131) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2)        'Detail 711 Eck oben rechts
        Punkt(132) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 711 Eck oben links
        Punkt(133) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)        'Detail 711 Eck unten links

        ' Below layer 3, each column 4, 5 and 6 extends downward by the detail length.
        Punkt(150) = New Vector2(0, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung)           'WLG Decklage Außen Eck Unten rechts
        Punkt(151) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung)           'WLG Decklage Außen Eck Unten links
        Punkt(152) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)           'WLG Decklage Außen Eck oben links
        Punkt(153) = New Vector2(0, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)           'WLG Decklage Außen Eck innen rechts

        Punkt(160) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung)           'WLG Detail 713 Eck Unten rechts
        Punkt(161) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung)           'WLG Detail 713 Eck Unten links
        Punkt(162) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)           'WLG Detail 713 Eck oben links
        Punkt(163) = New Vector2(-DickeMaterial4, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)           'WLG Detail 713 Eck innen rechts

        Punkt(170) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung)           'WLG Detail 711 Eck Unten rechts
        Punkt(171) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung)           'WLG Detail 711 Eck Unten links
        Punkt(172) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)           'WLG Detail 711 Eck oben links
        Punkt(173) = New Vector2(-DickeMaterial4 - DickeMaterial5, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3)           'WLG Detail 711 Eck innen rechts

        ' Punkt(180) and Punkt(181) repeat the exact expressions used for Punkt(64) and Punkt(65).
        ' If you change one pair without the other, the outlines that should coincide will split
        ' apart.
        Punkt(180) = New Vector2(Punkt_Polar(Winkel_Neigung + 270, DickeMaterial4, Punkt(63)))                       'WLG HerzstuEck Eck Aussen rechts
        Punkt(181) = New Vector2(Punkt_XWert_Winkel(Winkel_Neigung + 180, ((Punkt(64).x - Punkt(60).x)), Punkt(64)))                       'WLG HerzstuEck Eck Aussen links
        Punkt(183) = New Vector2(Punkt_Polar(Winkel_Neigung + 270, DickeMaterial7, Punkt(180)))                       'WLG HerzstuEck Eck innen rechts
        ' Punkt(183) is set before Punkt(182) because Punkt(182) reads Punkt(183). Keep this order
        ' even though the indices run the other way.
        Punkt(182) = New Vector2(Punkt_XWert_Winkel(Winkel_Neigung + 180, ((Punkt(183).x - Punkt(181).x)), Punkt(183)))                       'WLG HerzstuEck Eck innen links

        Punkt(190) = Punkt(183)                       'WLG HerzstuEck oben links
        Punkt(191) = Punkt(182)                       'WLG HerzstuEck oben recht
        Punkt(193) = New Vector2(Punkt_Polar(Winkel_Neigung + 270, DickeMaterial4, Punkt(190)))                       'WLG HerzstuEck unten links
        ' Same rule as above: Punkt(193) is set before Punkt(192), and Punkt(193) needs
        ' Punkt(190), which is Punkt(183).
        Punkt(192) = New Vector2(Punkt_XWert_Winkel(Winkel_Neigung + 180, ((Punkt(193).x - Punkt(191).x)), Punkt(193)))                       'WLG HerzstuEck unten rechts

        Punkt(200) = New Vector2(0, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung / 2)       'Punkt( 313 oben links
        Punkt(201) = New Vector2(-DickeMaterial4 - DickeMaterial5 - DickeMaterial6, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung / 2)       'Punkt( 313 oben rechts
        ' Punkt(202) depends on Punkt(193) and Punkt(203) on Punkt(91), so both must follow those
        ' blocks.
        Punkt(202) = New Vector2(Punkt_Polar(Winkel_Neigung + 180, Laenge_Neigung / 2, Punkt(193)))                       'Punkt( 313 unten rechts
        Punkt(203) = New Vector2(Punkt_Polar(Winkel_Neigung + 180, Laenge_Neigung / 2, Punkt(91)))                       'Punkt( 313 unten links

        ' The top label point is fixed at y = 0.4 above the layer tops.
        Punkt(210) = New Vector2(Laenge_Neigung / 2, 0.4)         'Punkt( 314 oben
        Punkt(211) = New Vector2(Laenge_Neigung / 2, -DickeMaterial1 - DickeMaterial2 - DickeMaterial3 - Laenge_Neigung / 2)         'Punkt( 314 unten

        ' The label sits midway between the outer edge of layer 6 and the box end. Example:
        ' thicknesses 4 to 6 summing to 0.35 with length 1.05 give x = (-0.35 + 1.05) / 2 = 0.35.
        Punkt(212) = New Vector2((Punkt(171).x + Punkt(3).x) / 2, Punkt(91).y + 0.3)         'Punkt( 301

        Punkt(220) = New Vector2(Punkt(171).x, Punkt(171).y)         'Punkt( 313 unten
        Punkt(221) = New Vector2(Punkt(171).x, Punkt(92).y)         'Punkt( 313 unten
        Punkt(222) = New Vector2(Punkt(92).x, Punkt(92).y)         'Punkt( 313 unten
        Punkt(223) = New Vector2(Punkt(91).x, Punkt(91).y)         'Punkt( 313 unten

        ' The three leaders are spaced 0.08 apart in x (0.1, 0.18, 0.26) so their labels do not
        ' overlap. Each starts at mid-depth of layers 1, 2 and 3, and Punkt(3).y is always 0.
        Punkt(240) = New Vector2(Laenge_Neigung / 2 + 0.1, Punkt(3).y - DickeMaterial1 / 2)           'Punkt( 701 innen                ' Punkt oberen Schicht
        Punkt(241) = New Vector2(Laenge_Neigung / 2 + 0.1, Punkt(3).y + 0.2)           'Punkt( 701 innen
        Punkt(242) = New Vector2(Laenge_Neigung / 2 + 0.18, Punkt(3).y - DickeMaterial1 - DickeMaterial2 / 2)           'Punkt( 702 innen
        Punkt(243) = New Vector2(Laenge_Neigung / 2 + 0.18, Punkt(3).y + 0.2)           'Punkt( 702 innen
        Punkt(244) = New Vector2(Laenge_Neigung / 2 + 0.26, Punkt(3).y - DickeMaterial1 - DickeMaterial2 - DickeMaterial3 / 2)           'Punkt( 703 innen
        Punkt(245) = New Vector2(Laenge_Neigung / 2 + 0.26, Punkt(3).y + 0.2)           'Punkt( 703 innen

        ' The label heights 0.15, 0.23 and 0.31 keep the same 0.08 spacing. Each leader starts at
        ' mid-width of layers 4, 5 and 6, and Punkt(1).x is always 0.
        Punkt(246) = New Vector2(Punkt(1).x - DickeMaterial4 / 2, 0.15000000000000002)         'Punkt( 313 oben                  ' Punkt herzstueck Außen
        Punkt(247) = New Vector2(Punkt(1).x + 0.125, 0.15000000000000002)         'Punkt( 313 oben
        Punkt(248) = New Vector2(Punkt(1).x - DickeMaterial4 - DickeMaterial5 / 2, 0.22999999999999998)         'Punkt( 313 oben
        Punkt(249) = New Vector2(Punkt(1).x + 0.125, 0.22999999999999998)         'Punkt( 313 oben
        Punkt(250) = New Vector2(Punkt(1).x - DickeMaterial4 - DickeMaterial5 - DickeMaterial6 / 2, 0.31)         'Punkt( 313 oben
        Punkt(251) = New Vector2(Punkt(1).x + 0.125, 0.31)         'Punkt( 313 oben

        'Wirkungslänge
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub
#End Region

End Class
