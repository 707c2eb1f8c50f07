' Builds the corner coordinates of a layered cross-section from eight thickness values typed into
' the form and stores them in the form's shared Punkt array, along with three lengths in
' Wirkungslaenge. The thicknesses are read first, then the overall width Breite is derived from
' them, and every point is placed from those thicknesses, Breite and four fixed probe dimensions.
' Both arrays are re-created at the start of each call. Anything that reads them afterwards sees
' only the entries set here.
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyPlugIn


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Details Darstellung"
    ''' <summary>
    ''' Works in one coordinate frame with the origin at Punkt(1). The layers d5, d11 and d4 are
    ''' stacked downward as negative y, and the layers d1, d2 and d3 are stacked leftward as
    ''' negative x. Breite extends rightward along x and upward along y.
    ''' </summary>
    Private Sub Detail_101012_Abmessungen()
        ' CSng parses each text box with the current culture and throws on text that is not a
        ' number. The value passes through Single precision before widening, so 0.1 is held as
        ' about 0.10000000149.
        Dim d5 As Double = CSng(Dicke_Material_1.Text)
        Dim d11 As Double = CSng(Dicke_Material_2.Text)
        Dim d4 As Double = CSng(Dicke_Material_3.Text)
        Dim d1 As Double = CSng(Dicke_Material_4.Text)
        Dim d2 As Double = CSng(Dicke_Material_5.Text)
        Dim d3 As Double = CSng(Dicke_Material_6.Text)
        Dim d6 As Double = CSng(Dicke_Material_7.Text)
        Dim d10 As Double = CSng(Dicke_Material_8.Text)
        ' These fixed probe sizes are in the same units as the typed thicknesses. They are not
        ' read from the form.
        Dim Prüfstab_Abstand As Double = 0.125
        Dim Prüfstab_Steghöhe As Double = 0.5
        Dim Prüfstab_Schenkelfüße As Double = 0.07
        Dim Prüfstab_Schenkel As Double = 0.1

        Dim Breite As Double
        ' Breite is three times the sum of d1, d2 and d3, but never below 1. For example, 0.2 +
        ' 0.1 + 0.05 = 0.35 gives 1.05, while a sum of 0.3 gives 0.9, so 1 is used. A sum of
        ' exactly 1/3 takes the Else branch, which gives the same value of 1.
        If (d1 + d2 + d3) * 3 > 1 Then
            Breite = (d1 + d2 + d3) * 3
        Else
            Breite = 1
        End If

        ' ReDim without Preserve discards the previous contents. Indices not assigned below, such
        ' as 11 to 19 or 24 to 29, keep their default value. Punkt allows indices 0 to 300, and
        ' index 0 is never set here.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(3)
        Punkt(1) = New Vector2(0, 0) 'Grundpunkt
        Punkt(2) = New Vector2(0, 0 - d5 - d11)
        Punkt(3) = New Vector2(Breite, 0) ' Fuß
        Punkt(4) = New Vector2(Breite, 0 - d5 - d11) ' Fuß
        Punkt(5) = New Vector2(0 + 0.02, 0) ' Isolierung
        Punkt(6) = New Vector2(0 + 0.02, 0 - d5)
        Punkt(7) = New Vector2(0 + 0.02, 0 - d5 - d11 / 2)
        Punkt(8) = New Vector2(0 + 0.02, 0 - d5 - d11)
        Punkt(9) = New Vector2(Breite, 0 - d5) ' Fuß
        Punkt(10) = New Vector2(Breite, 0 - d5 - d11 / 2) ' Fuß
        ' Each group of four starts with the previous group's corner, so neighbouring outlines
        ' reuse the same coordinates. The strips d1, d2 and d3 reach from y = -(d5+d11) up to y =
        ' Breite.
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(0 - d1, 0 - d5 - d11) 'Steg
        Punkt(22) = New Vector2(0 - d1, Breite) 'Steg
        Punkt(23) = New Vector2(0, Breite)
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(0 - d1 - d2, 0 - d5 - d11) 'Beton
        Punkt(32) = New Vector2(0 - d1 - d2, Breite) 'Beton
        Punkt(33) = Punkt(22)
        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11) 'Dämmung
        Punkt(42) = New Vector2(0 - d1 - d2 - d3, Breite) 'Dämmung
        Punkt(43) = Punkt(32)
        ' The expression 0 - d1 - d2 - d3 + d3 reduces to -(d1+d2), and this repeats through the
        ' points below. With d1 = 0.2 and d2 = 0.1, this x becomes -0.3 + 0.1 + 0.07 = -0.13.
        ' Points 50 to 53 form a rectangle 0.07 wide and 0.5 high, starting 0.125 below the d4
        ' layer.
        Punkt(50) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' außenfühler fußunten kleiner
        Punkt(51) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' außenfühler fussunten links
        Punkt(52) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' außenfühler steghoch
        Punkt(53) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' außenfühler fußoben kleiner
        ' Points 56 to 77 use d6 as a width measured from x = -(d1+d2), and d1 as an extra offset.
        ' Several of these points coincide, for example 57 with 50 and 66 with 53.
        Punkt(56) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' Innenfühler oben links
        Punkt(57) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' Innenfühler oben Rechts
        Punkt(58) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand - d1) ' Innenfühler unten links
        Punkt(59) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 + d1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - d1) ' Innenfühler unten rechts
        Punkt(60) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 + d1, 0 - d5 - d11 - d4) ' Innenfühler rechts
        Punkt(61) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4) ' Innenfühler steghochunten rechts
        Punkt(62) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) ' Innenfühler steghochunten rechts
        Punkt(63) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 + d1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) ' Innenfühler steghochunten rechts
        Punkt(64) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 + d1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe + d1) ' Innenfühler steghochunten rechts
        Punkt(65) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe + d1) ' Innenfühler steghochunten rechts
        Punkt(66) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' Innenfühler steghochunten rechts
        Punkt(67) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' Innenfühler steghochunten rechts
        Punkt(70) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4) ' Innenfühler steghochunten rechts
        Punkt(71) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4) ' Innenfühler steghochunten rechts
        Punkt(72) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) ' Innenfühler steghochunten rechts
        Punkt(73) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) ' Innenfühler steghochunten rechts
        Punkt(74) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' Innenfühler steghochunten rechts y unten
        Punkt(75) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' Innenfühler steghochunten rechts y unten
        Punkt(76) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' Innenfühler steghochunten rechts y unten
        Punkt(77) = New Vector2(0 - d1 - d2 - d3 + d3 + d6, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' Innenfühler steghochunten rechts y unten
        Punkt(80) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4) ' Innenfühler steghochunten rechts 
        ' Points 81 to 83 take the x of the outer d3 edge and the x of -(d1+d2). The lower points
        ' reach Breite below the bottom of the probe region.
        Punkt(81) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4) ' Innenfühler steghochunten rechts   ' STEG-Oberkante
        Punkt(82) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) ' Innenfühler steghochunten rechts     ' STEG-Unterkante inkl. Fußanschnitt
        Punkt(83) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) ' Innenfühler steghochunten rechts      ' STEG-Unterkante exkl. Fußanschnitt
        Punkt(84) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - d3) ' Innenfühler steghochunten rechts   'Bock-Oberkante Innenfühler
        Punkt(85) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand - d3) ' Innenfühler steghochunten rechts          'Bock-Oberkante Innenfühler
        Punkt(86) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' Innenfühler steghochunten rechts      'Bock-Unterkante Innenfühler       
        Punkt(87) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand) ' Innenfühler steghochunten rechts           'Bock-Unterkante Innenfühler
        Punkt(88) = New Vector2(0 - d1 - d2 - d3 + d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' Innenfühler steghochunten rechts         'Bock-Unterkante Innenfühler                     
        Punkt(89) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe) ' Innenfühler steghochunten rechts      'Bock-Unterkante Innenfühler + Seitenversatz
        Punkt(90) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe + d3) ' Innenfühler steghochunten rechts      'Bock-Unterkante Innenfühler + Seitenversatz
        Punkt(91) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe + d3) ' Innenfühler steghochunten rechts      'Bock-Unterkante Innenfühler + Seitenversatz       
        Punkt(100) = Punkt(4)
        ' In the d4 band, the strip starting at x = -(d1+d2) is split into 0.07 (points 130-133),
        ' then 0.03 (points 120-123), then up to d6 - 0.07 (points 110-113). Points 100 to 103
        ' continue from there to x = Breite. The split only works as intended when d6 exceeds
        ' 0.17.
        Punkt(101) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 - 0.07, 0 - d5 - d11) 'Verrohrung
        Punkt(102) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 - 0.07, 0 - d5 - d11 - d4) 'Verrohrung
        Punkt(103) = New Vector2(Breite, 0 - d5 - d11 - d4) 'Verrohrung
        Punkt(110) = New Vector2(0 - d1 - d2 + 0.07 + 0.03, 0 - d5 - d11) 'Druckausgleich
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Vector2(0 - d1 - d2 + 0.07 + 0.03, 0 - d5 - d11 - d4) 'Druckausgleich
        Punkt(120) = New Vector2(0 - d1 - d2 + 0.07, 0 - d5 - d11) ' Dämmung
        Punkt(121) = New Vector2(0 - d1 - d2 + 0.07 + 0.03, 0 - d5 - d11) ' Dämmung
        Punkt(122) = New Vector2(0 - d1 - d2 + 0.07 + 0.03, 0 - d5 - d11 - d4) ' Dämmung
        Punkt(123) = New Vector2(0 - d1 - d2 + 0.07, 0 - d5 - d11 - d4) ' Dämmung
        Punkt(130) = New Vector2(0 - d1 - d2, 0 - d5 - d11) 'Luftschicht
        Punkt(131) = New Vector2(0 - d1 - d2 + 0.07, 0 - d5 - d11) 'Luftschicht
        Punkt(132) = New Vector2(0 - d1 - d2 + 0.07, 0 - d5 - d11 - d4) 'Luftschicht
        Punkt(133) = New Vector2(0 - d1 - d2, 0 - d5 - d11 - d4) 'Luftschicht
        ' This rectangle spans the full d3 width in the d4 band, from x = -(d1+d2+d3) to -(d1+d2).
        Punkt(140) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11) 'Unterlegplatten
        Punkt(141) = New Vector2(0 - d1 - d2, 0 - d5 - d11) 'Unterlegplatten
        Punkt(142) = New Vector2(0 - d1 - d2, 0 - d5 - d11 - d4) 'Unterlegplatten
        Punkt(143) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4) 'Unterlegplatten
        ' A rectangle exactly 1 unit wide lies left of the outer d3 edge. It runs from the top of
        ' d4 down to the lowest y used by points 82 and 83.
        Punkt(150) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11) 'Alubauistoff
        Punkt(151) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) 'Alubauistoff
        Punkt(152) = New Vector2(0 - d1 - d2 - d3 - 1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite) 'Alubauistoff
        Punkt(153) = New Vector2(0 - d1 - d2 - d3 - 1, 0 - d5 - d11) 'Alubauistoff

        ' Points 200 to 205 are midpoints along edges built above. Each one halves either Breite
        ' or the 0.5 probe height.
        Punkt(200) = New Vector2(0, Breite / 2)
        Punkt(201) = New Vector2(0 - d1 - d2 - d3, Breite / 2)
        Punkt(202) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe / 2)
        Punkt(203) = New Vector2(0 - d1 - d2 - d3 + d3 + Prüfstab_Schenkel, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe / 2)
        Punkt(204) = New Vector2(0 - d1 - d2 - d3 + d3 + d6 + d1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite / 2)
        Punkt(205) = New Vector2(0 - d1 - d2 - d3, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite / 2)


        ' Point 210 is the centre of the upper area, at (Breite/2, Breite/2). Point 211 sits
        ' Breite/2 below the bottom of d4.
        Punkt(210) = New Vector2(Breite / 2, Breite / 2)
        Punkt(211) = New Vector2(Breite / 2, 0 - d5 - d11 - d4 - Breite / 2)

        ' Point 212 is centred horizontally between the outer d3 edge and x = Breite, and lies 0.3
        ' above the top of the vertical strips.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)

        ' All of these points share the x of the outer d3 edge and copy their y from other points.
        ' Pairs 223/224 and 225/226 are identical, as are 220 and 227.
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(83).y)
        Punkt(223) = New Vector2(Punkt(41).x, Punkt(88).y)
        Punkt(224) = New Vector2(Punkt(41).x, Punkt(88).y)
        Punkt(225) = New Vector2(Punkt(41).x, Punkt(87).y)
        Punkt(226) = New Vector2(Punkt(41).x, Punkt(87).y)
        Punkt(227) = New Vector2(Punkt(41).x, Punkt(41).y)
        ' Each pair joins a point at mid-thickness of one layer to a point outside the section:
        ' 0.2 above y = 0 here, or 0.1 right of x = 0 from point 246. The steps 0.1, 0.18 and 0.26
        ' keep neighbouring pairs 0.08 apart.
        Punkt(240) = New Vector2(Breite / 2 + 0.1, Punkt(3).y - d5 / 2)
        Punkt(241) = New Vector2(Breite / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Breite / 2 + 0.18, Punkt(3).y - d5 - d11 / 2)
        Punkt(243) = New Vector2(Breite / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Breite / 2 + 0.26, Punkt(3).y - d5 - d11 - d4 / 2)
        Punkt(245) = New Vector2(Breite / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(246) = New Vector2(Punkt(1).x - d1 / 2, Breite / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Breite / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - d1 - d2 / 2, Breite / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Breite / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - d1 - d2 - d3 / 2, Breite / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Breite / 2 + 0.26)
        ' These two pairs follow the same pattern for the probe rectangle and the d6 column. Their
        ' outer ends lie 0.1 to the right of Point 63.
        Punkt(252) = New Vector2(Punkt(1).x - d1 - d2 - d3 + d3 + Prüfstab_Schenkel + Prüfstab_Schenkelfüße / 2, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe / 2)
        Punkt(253) = New Vector2(Punkt(63).x + 0.1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe / 2)
        Punkt(254) = New Vector2(Punkt(1).x - d1 - d2 - d3 + d3 + d6 / 2, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite / 2)
        Punkt(255) = New Vector2(Punkt(63).x + 0.1, 0 - d5 - d11 - d4 - Prüfstab_Abstand - Prüfstab_Steghöhe - Breite / 2)

        ' For example, Breite = 1.05, d5 = 0.1 and d11 = 0.2 give 1.35. Index 0 of Wirkungslaenge
        ' is left unset.
        Wirkungslaenge(1) = Breite + d5 + d11


        Wirkungslaenge(2) = Prüfstab_Steghöhe
        ' With Breite = 1.05 and d4 = 0.3, this gives 1.05 + 0.3 + 0.125 = 1.475.
        Wirkungslaenge(3) = Breite + d4 + Prüfstab_Abstand
    End Sub


#End Region
End Class
