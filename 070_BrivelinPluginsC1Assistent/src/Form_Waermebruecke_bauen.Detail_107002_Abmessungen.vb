' Builds the numbered 2D outline points for one construction detail from sizes typed into the
' form, and derives four lengths from pairs of those points. Layer thicknesses, an offset and an
' angle are read from text boxes. These values, together with fixed constants, fill the shared
' Punkt array, and four lengths are then written to Wirkungslaenge. Horizontal layers hang
' downward from y = 0, vertical strips start at x = -dist, and one inclined outline is traced
' point by point with the angle. Both arrays are re-created on every call, so this must run before
' anything reads these indices, and again whenever an input changes.
Imports Microsoft.VisualBasic.Compatibility
Imports Brivelin.ZenlaFen
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '__________________________________________________________________________________________________________
    '
    Private Sub Detail_107002_Abmessungen()
        ' Each value passes through CSng before it is stored as Double, so it keeps only single
        ' precision (0.1 becomes about 0.100000001490116). Text that cannot be converted to a
        ' number raises an exception here, before any point is built.
        Dim delta_react_1 As Double = CSng(Dicke_Material_1.Text)
        Dim delta_react_2 As Double = CSng(Dicke_Material_2.Text)
        Dim delta_react_3 As Double = CSng(Dicke_Material_3.Text)
        Dim delta_iso_1 As Double = CSng(Dicke_Material_4.Text)
        Dim delta_iso_2 As Double = CSng(Dicke_Material_5.Text)
        Dim delta_iso_3 As Double = CSng(Dicke_Material_6.Text)
        Dim delta_iso_4 As Double = CSng(Dicke_Material_7.Text)
        Dim delta_holz_1 As Double = CSng(Dicke_Material_8.Text)
        Dim delta_holz_2 As Double = CSng(Dicke_Material_9.Text)
        Dim delta_trenn As Double = CSng(Dicke_Material_10.Text)
        ' dist moves every vertical strip, and the left end of band 20–23, to the left of x = 0.
        Dim dist As Double = CSng(Wert_Abseite.Text)

        ' These sizes are constants in the same unit as the typed thicknesses and are not read
        ' from the form.
        Dim b_stahl As Double = 0.1
        Dim l_stahl_1 As Double = 0.12
        Dim l_stahl_2 As Double = 0.12
        Dim l_stahl_3 As Double = 0.12
        Dim delta_iso_stahl_1 As Double = 0.035
        Dim b_suelle As Double = 0.06
        Dim delta_gelenk As Double = 0.02
        Dim strecke_13 As Double = 0.4
        '------------------------------------
        Dim angle As Double = CSng(Wert_Neigung.Text)
        Dim L As Double

        ' L is three times the summed delta_iso values, but never below 1.0. Example: 0.1 + 0.1 +
        ' 0.05 + 0.05 = 0.3 gives 0.9, so L = 1.0, while a sum of 0.4 gives L = 1.2.
        If (delta_iso_1 + delta_iso_2 + delta_iso_3 + delta_iso_4) * 3 > 1.0 Then
            L = (delta_iso_1 + delta_iso_2 + delta_iso_3 + delta_iso_4) * 3
        Else
            L = 1.0
        End If
        '------------------------------
        ReDim Punkt(300)
        ' Punkt was just re-created with indices 0..300 without Preserve, so points from an
        ' earlier call are gone. Wirkungslaenge gets indices 0..4, of which only 1..4 are filled
        ' below.
        ReDim Wirkungslaenge(4)

        ' Points 1–4 span x 0..L over delta_react_1 + delta_react_2 below y = 0. Points 5–10 mark
        ' the boundary at delta_react_1 and the mid-depth of delta_react_2 at x = 0.02 and x = L.
        Punkt(1) = New CyMath.Vector2(0, 0)
        Punkt(2) = New CyMath.Vector2(0, 0 - delta_react_1 - delta_react_2)
        Punkt(3) = New CyMath.Vector2(L, 0)
        Punkt(4) = New CyMath.Vector2(L, 0 - delta_react_1 - delta_react_2)
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, 0 - delta_react_1)
        Punkt(7) = New CyMath.Vector2(0.02, 0 - delta_react_1 - delta_react_2 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, 0 - delta_react_1 - delta_react_2)
        Punkt(9) = New CyMath.Vector2(L, 0 - delta_react_1)
        Punkt(10) = New CyMath.Vector2(L, 0 - delta_react_1 - delta_react_2 / 2)

        ' Point 20 equals point 4. Band 20–23 of thickness delta_react_3 lies directly under the
        ' top layers and starts at x = -dist + delta_iso_4 + delta_iso_3.
        Punkt(20) = New CyMath.Vector2(0 + L, 0 - delta_react_1 - delta_react_2)
        Punkt(21) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3, 0 - delta_react_1 - delta_react_2)
        Punkt(22) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        Punkt(23) = New CyMath.Vector2(0 + L, 0 - delta_react_1 - delta_react_2 - delta_react_3)

        ' This rectangle is centred on x = -dist + delta_iso_4 + delta_iso_3 + b_suelle with width
        ' l_stahl_2, and it starts delta_iso_stahl_1 above the base line y = -(delta_react_1 +
        ' delta_react_2). Example: dist 0.5, delta_iso_4 0.1 and delta_iso_3 0.05 give a centre of
        ' -0.29, so x runs from -0.35 to -0.23.
        Punkt(30) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle - l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1 + l_stahl_3)
        Punkt(31) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle + l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1 + l_stahl_3)
        Punkt(32) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle + l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1)
        Punkt(33) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle - l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1)

        ' Rectangle 35–38 fills the gap of height delta_iso_stahl_1 under 30–33. Points 35 and 36
        ' equal 33 and 32, so the two rectangles share an edge.
        Punkt(35) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle - l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1)
        Punkt(36) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle + l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1)
        Punkt(37) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle + l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2)
        Punkt(38) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle - l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2)

        '---Stahlträger
        Punkt(40) = Punkt(30)
        ' From here on, each point is derived from an earlier one through the angle helpers,
        ' starting at the upper left corner of 30–33. Changing any of 40–52 therefore moves every
        ' point built after it.
        Punkt(41) = New CyMath.Vector2(Punkt_Polar(angle + 270, delta_gelenk, Punkt(40)))
        Punkt(42) = New CyMath.Vector2(Punkt_YWert_Winkel(angle, Punkt(40).y - Punkt(41).y, Punkt(41)))
        ' The x arguments for 43, 47 and 52 are computed as the gap between the current x and a
        ' fixed x (-b_stahl, Punkt(1).x - b_stahl, Punkt(49).x), not as constant lengths.
        Punkt(43) = New CyMath.Vector2(Punkt_XWert_Winkel(angle, 0 - b_stahl - Punkt(42).x, Punkt(42)))
        Punkt(44) = New CyMath.Vector2(Punkt_XWert_Winkel(angle, b_stahl, Punkt(43)))
        Punkt(45) = New CyMath.Vector2(Punkt_Polar(angle, L, Punkt(44)))
        Punkt(46) = New CyMath.Vector2(Punkt_Polar(angle + 90, delta_trenn, Punkt(45)))
        Punkt(47) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, Punkt(46).x - (Punkt(1).x - b_stahl), Punkt(46)))
        Punkt(48) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, l_stahl_1, Punkt(47)))
        Punkt(49) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, dist - l_stahl_1 - b_stahl, Punkt(48)))
        Punkt(50) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, strecke_13, Punkt(49)))
        Punkt(51) = New CyMath.Vector2(Punkt_Polar(angle + 270, delta_trenn, Punkt(50)))
        Punkt(52) = New CyMath.Vector2(Punkt_XWert_Winkel(angle, Punkt(49).x - Punkt(51).x, Punkt(51)))
        ' Point 53 takes its x from 52 and its y from 40 directly, without using the angle.
        Punkt(53) = New CyMath.Vector2(Punkt(52).x, Punkt(40).y)

        ' Points 55 and 56 step off point 45 by delta_holz_1 and then by delta_holz_2 along angle
        ' + 270. Points 57 and 58 carry those two lines back by their x gap to Punkt(1).x, which
        ' is 0.
        Punkt(54) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, l_stahl_1, Punkt(43)))
        Punkt(55) = New CyMath.Vector2(Punkt_Polar(angle + 270, delta_holz_1, Punkt(45)))
        Punkt(56) = New CyMath.Vector2(Punkt_Polar(angle + 270, delta_holz_2, Punkt(55)))
        Punkt(57) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, Punkt(55).x - Punkt(1).x, Punkt(55)))
        Punkt(58) = New CyMath.Vector2(Punkt_XWert_Winkel(angle + 180, Punkt(56).x - Punkt(1).x, Punkt(56)))

        '------------------Dachdeckung
        Punkt(70) = Punkt(2)
        ' Points 70–85 mostly reuse earlier entries (70 = 2, 72 = 43, 73 = 44, 80 = 71, 82 = 48,
        ' 83 = 47, 85 = 81), so these outlines share corners with the top layers and the chained
        ' outline. Points 71 and 81 sit on the base line at x = -b_stahl and x = -b_stahl -
        ' l_stahl_1.
        Punkt(71) = New CyMath.Vector2(0 - b_stahl, 0 - delta_react_1 - delta_react_2)
        Punkt(72) = Punkt(43)
        Punkt(73) = Punkt(44)

        Punkt(80) = Punkt(71)
        Punkt(81) = New CyMath.Vector2(0 - b_stahl - l_stahl_1, 0 - delta_react_1 - delta_react_2)
        Punkt(82) = Punkt(48)
        Punkt(83) = Punkt(47)

        Punkt(85) = Punkt(81)
        ' Points 86–88 close a rectangle of height l_stahl_1 above the base line, reaching to the
        ' right edge of rectangle 30–33.
        Punkt(86) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle + l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2)
        Punkt(87) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + b_suelle + l_stahl_2 / 2, 0 - delta_react_1 - delta_react_2 + l_stahl_1)
        Punkt(88) = New CyMath.Vector2(0 - b_stahl - l_stahl_1, 0 - delta_react_1 - delta_react_2 + l_stahl_1)

        '---- Unterkonstruktion
        Punkt(130) = New CyMath.Vector2(0 - dist, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1 + l_stahl_3)
        ' Strip 130–133 has width delta_iso_4 from x = -dist and runs from the top of rectangle
        ' 30–33 down to the underside of band 20–23.
        Punkt(131) = New CyMath.Vector2(0 - dist + delta_iso_4, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1 + l_stahl_3)
        Punkt(132) = New CyMath.Vector2(0 - dist + delta_iso_4, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        Punkt(133) = New CyMath.Vector2(0 - dist, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        '------------------Deckenplatte
        Punkt(150) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        ' Strips 170, 180, 160 and 150 sit side by side from x = -dist with widths delta_iso_4,
        ' delta_iso_3, delta_iso_2 and delta_iso_1. Each reaches L below the band underside at
        ' -(delta_react_1 + delta_react_2 + delta_react_3).
        Punkt(151) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2 + delta_iso_1, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(152) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2 + delta_iso_1, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        Punkt(153) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2, 0 - delta_react_1 - delta_react_2 - delta_react_3)


        Punkt(160) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(161) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(162) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        Punkt(163) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3, 0 - delta_react_1 - delta_react_2 - delta_react_3)


        Punkt(170) = New CyMath.Vector2(0 - dist, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(171) = New CyMath.Vector2(0 - dist + delta_iso_4, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(172) = New CyMath.Vector2(0 - dist + delta_iso_4, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        Punkt(173) = New CyMath.Vector2(0 - dist, 0 - delta_react_1 - delta_react_2 - delta_react_3)


        ' Unlike the other three strips, strip 180–183 rises to the top of rectangle 30–33, level
        ' with 130–133 beside it.
        Punkt(180) = New CyMath.Vector2(0 - dist + delta_iso_4, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(181) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L)
        Punkt(182) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1 + l_stahl_3)
        Punkt(183) = New CyMath.Vector2(0 - dist + delta_iso_4, 0 - delta_react_1 - delta_react_2 + delta_iso_stahl_1 + l_stahl_3)

        ' Point 200 lies on the right edge of strip 150–153 and point 201 at x = -dist, both half
        ' of L down the strips. Points 202 and 203 take the x midpoint of 85 and 86, points 204
        ' and 205 lie halfway between the y of 1 and 58, and 206 and 207 lie half of L back along
        ' the angle from 56 and 46.
        Punkt(200) = New CyMath.Vector2(0 - dist + delta_iso_4 + delta_iso_3 + delta_iso_2 + delta_iso_1, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2)
        Punkt(201) = New CyMath.Vector2(0 - dist, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2)
        Punkt(202) = New CyMath.Vector2((Punkt(85).x + Punkt(86).x) / 2, 0 - delta_react_1 - delta_react_2 - delta_react_3)
        Punkt(203) = New CyMath.Vector2((Punkt(85).x + Punkt(86).x) / 2, 0 - delta_react_1 - delta_react_2 + l_stahl_1)
        Punkt(204) = New CyMath.Vector2(0, (Punkt(1).y + Punkt(58).y) / 2)
        Punkt(205) = New CyMath.Vector2(0 - l_stahl_1 - b_stahl, (Punkt(1).y + Punkt(58).y) / 2)
        Punkt(206) = New CyMath.Vector2(Punkt_Polar(angle + 180, L / 2, Punkt(56)))
        Punkt(207) = New CyMath.Vector2(Punkt_Polar(angle + 180, L / 2, Punkt(46)))

        ' Points 210 and 212 use fixed offsets of 0.4 and 0.3 rather than layer sizes.
        Punkt(210) = New CyMath.Vector2(L / 2, 0.4)
        Punkt(211) = New CyMath.Vector2((Punkt(151).x + Punkt(23).x) / 2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2)
        Punkt(212) = New CyMath.Vector2((Punkt(49).x + Punkt(23).x) / 2, Punkt(46).y + 0.3)

        ' The pairs join end to end, because 221 = 224, 225 = 222 and 223 = 226. They form one
        ' path: up from Punkt(170) to the y of 87, then to the y of 82, across to Punkt(82), then
        ' on to Punkt(46).
        Punkt(220) = New CyMath.Vector2(Punkt(170).x, Punkt(170).y)
        Punkt(221) = New CyMath.Vector2(Punkt(170).x, Punkt(87).y)
        Punkt(222) = New CyMath.Vector2(Punkt(170).x, Punkt(82).y)
        Punkt(223) = New CyMath.Vector2(Punkt(82).x, Punkt(82).y)

        Punkt(224) = New CyMath.Vector2(Punkt(170).x, Punkt(87).y)
        Punkt(225) = New CyMath.Vector2(Punkt(170).x, Punkt(82).y)
        Punkt(226) = New CyMath.Vector2(Punkt(82).x, Punkt(82).y)
        Punkt(227) = New CyMath.Vector2(Punkt(46).x, Punkt(46).y)

        ' Points 240, 242 and 244 sit halfway through delta_react_1, delta_react_2 and
        ' delta_react_3 below Punkt(3).y, and each partner sits 0.2 above that level. Their x
        ' steps by 0.08 from L/2 + 0.1, so the pairs stay apart.
        Punkt(240) = New CyMath.Vector2(L / 2 + 0.1, Punkt(3).y - delta_react_1 / 2)
        Punkt(241) = New CyMath.Vector2(L / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New CyMath.Vector2(L / 2 + 0.18, Punkt(3).y - delta_react_1 - delta_react_2 / 2)
        Punkt(243) = New CyMath.Vector2(L / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New CyMath.Vector2(L / 2 + 0.26, Punkt(3).y - delta_react_1 - delta_react_2 - delta_react_3 / 2)
        Punkt(245) = New CyMath.Vector2(L / 2 + 0.26, Punkt(3).y + 0.2)
        ' Points 246–253 take the horizontal middle of each strip, counted leftward from
        ' Punkt(151).x. Each partner lies 0.125 to the right, and heights step by 0.08 above half
        ' of L. Example: delta_iso_1 = 0.1 puts 246 at Punkt(151).x - 0.05.
        Punkt(246) = New CyMath.Vector2(Punkt(151).x - delta_iso_1 / 2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.1)
        Punkt(247) = New CyMath.Vector2(Punkt(151).x + 0.125, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.1)
        Punkt(248) = New CyMath.Vector2(Punkt(151).x - delta_iso_1 - delta_iso_2 / 2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.18)
        Punkt(249) = New CyMath.Vector2(Punkt(151).x + 0.125, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.18)
        Punkt(250) = New CyMath.Vector2(Punkt(151).x - delta_iso_1 - delta_iso_2 - delta_iso_3 / 2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.26)
        Punkt(251) = New CyMath.Vector2(Punkt(151).x + 0.125, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.26)
        Punkt(252) = New CyMath.Vector2(Punkt(151).x - delta_iso_1 - delta_iso_3 - delta_iso_2 - delta_iso_4 / 2, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.34)
        Punkt(253) = New CyMath.Vector2(Punkt(151).x + 0.125, 0 - delta_react_1 - delta_react_2 - delta_react_3 - L / 2 + 0.34)
        ' Points 254–259 repeat this pattern for delta_holz_1, delta_holz_2 and delta_trenn,
        ' measured downward from Punkt(170).y, the lower end of the strips.
        Punkt(254) = New CyMath.Vector2(L / 2 + 0.1, Punkt(170).y - delta_holz_1 / 2)
        Punkt(255) = New CyMath.Vector2(L / 2 + 0.1, Punkt(170).y + 0.2)
        Punkt(256) = New CyMath.Vector2(L / 2 + 0.18, Punkt(170).y - delta_holz_1 - delta_holz_2 / 2)
        Punkt(257) = New CyMath.Vector2(L / 2 + 0.18, Punkt(170).y + 0.2)
        Punkt(258) = New CyMath.Vector2(L / 2 + 0.26, Punkt(170).y - delta_holz_1 - delta_holz_2 - delta_trenn / 2)
        Punkt(259) = New CyMath.Vector2(L / 2 + 0.26, Punkt(170).y + 0.2)

        ' Each length comes from Punkt_Abstand on one pair. Pairs 1 and 3 differ only in y and
        ' pair 2 only in x, while pair 4 runs from Punkt(82) to Punkt(46).
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
        Wirkungslaenge(3) = Punkt_Abstand(Punkt(224), Punkt(225))
        Wirkungslaenge(4) = Punkt_Abstand(Punkt(226), Punkt(227))
    End Sub

End Class
