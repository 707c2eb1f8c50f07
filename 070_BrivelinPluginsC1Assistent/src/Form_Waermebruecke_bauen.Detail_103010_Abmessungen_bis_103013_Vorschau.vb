' Builds a two-dimensional thermal-bridge detail as a PsiTherm view from the thickness boxes and
' material selectors on the form, and sets up the form's inputs and preview picture for a further
' detail. The geometry routine turns the thickness inputs into vertex coordinates in the shared
' Punkt array and two effective lengths in Wirkungslaenge. The build routine must call it first,
' then reads those fixed indices to assemble polygons into heat areas, boundary lines, U-value
' sections, dimension chains, texts and numbered labels. Materials are taken from the
' Auswahl_Material selectors by index, so the order in which selectors are filled decides which
' material fills which polygon. Any exception while building is shown in a message box, and the
' form then stays open.
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


#Region "103010 Wärmebrücke bauen"
    ''' <summary>
    ''' Computes all vertex coordinates for the detail from the seven thickness boxes, in metres.
    ''' Layers 1 to 3 are stacked downward from y = 0, and layers 4 to 7 are stacked leftward from x
    ''' = 0. The results go into the shared Punkt and Wirkungslaenge arrays, which the build routine
    ''' then reads by index.
    ''' </summary>
    Private Sub Detail_103010_Abmessungen()
        ' Each box is converted through CSng, so the value carries only Single precision before it
        ' is widened to Double, and the current culture decides the decimal separator. Text that
        ' cannot be converted throws, and the caller's Try block then reports it.
        Dim Dicke_Material_1 As Double = CSng(Me.Dicke_Material_1.Text) '5cm Estrich
        Dim Dicke_Material_2 As Double = CSng(Me.Dicke_Material_2.Text) '25cm Estrich
        Dim Dicke_Material_3 As Double = CSng(Me.Dicke_Material_3.Text)
        Dim Dicke_Material_4 As Double = CSng(Me.Dicke_Material_4.Text)
        Dim Dicke_Material_5 As Double = CSng(Me.Dicke_Material_5.Text)
        Dim Dicke_Material_6 As Double = CSng(Me.Dicke_Material_6.Text)
        Dim Dicke_Material_7 As Double = CSng(Me.Dicke_Material_7.Text)

        ' These dimensions are fixed in metres and are not read from the form; every
        ' window-related point below depends on Breite_Fenster.
        Dim Dicke_Fenster As Double = 0.05 'Fenster 5 cm dick
        Dim Breite_Fenster As Double = 0.25 'Fenster Breite
        Dim Daemmstreifen_Breite As Double = 0.035 'Dämmstreifen breite im Beton.
        Dim Daemmstreifen_Versatz As Double = 0.07 'Versatz
        Dim Daemmstreifen_Dicke As Double = 0.01 'Dämmstreifendicke
        ' Example: with layer 6 at 0.10 m, 0.10 - 0.035 - 0.01 - 0.02 = 0.035 m. A layer 6 thinner
        ' than 0.065 m makes this negative, which flips points 82, 83, 88 and 89 toward the
        ' outside.
        Dim Versatz_Putz_Daemmung As Double = Dicke_Material_6 - Daemmstreifen_Breite - Daemmstreifen_Dicke - 0.02 'Der innen verlegte Putz ist um 2 cm Versetzt.
        Dim Draufsich_Laenge As Double

        ' The modelled length is three times the total wall thickness, but at least 1 m. Example:
        ' 0.3 + 0 + 0.01 + 0.3 = 0.61, and 0.61 × 3 = 1.83 > 1, so the length is 1.83. A total of
        ' 0.3 gives 0.9, so the length falls back to 1.
        If ((Dicke_Material_4 + Dicke_Material_5 + Dicke_Material_6 + Dicke_Material_7) * 3) > 1 Then
            Draufsich_Laenge = (Dicke_Material_4 + Dicke_Material_5 + Dicke_Material_6 + Dicke_Material_7) * 3 'Draufsicht ist definiert als 3fache Wandstärke
        Else
            Draufsich_Laenge = 1
        End If

        ' ReDim clears whatever an earlier build left, so each build starts from fresh
        ' coordinates. Only selected indices up to 300 are filled; the gaps group points by
        ' region, and unassigned slots keep their default value.
        ReDim Punkt(300)
        ' Only indices 1 and 2 are used; they become the lengths passed to the two U-value
        ' sections.
        ReDim Wirkungslaenge(2) 'Nur für die Ud-Werte

        ' Points 1 to 4 span the combined thickness of layers 1 and 2, from x = 0 to the modelled
        ' length, with the origin at their top-left corner.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Dicke_Material_1 - Dicke_Material_2)
        Punkt(3) = New Vector2(Draufsich_Laenge, 0)
        Punkt(4) = New Vector2(Draufsich_Laenge, -Dicke_Material_1 - Dicke_Material_2)

        ' The 2 cm inset at x = 0.02 separates a narrow strip at the left end of the slab. Points
        ' 6 and 7 mark the bottom of layer 1 and the middle of layer 2 on that line.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Dicke_Material_1)
        Punkt(7) = New Vector2(0.02, -Dicke_Material_1 - Dicke_Material_2 / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_Material_1 - Dicke_Material_2)

        Punkt(9) = New Vector2(Draufsich_Laenge, -Dicke_Material_1)
        Punkt(10) = New Vector2(Draufsich_Laenge, -Dicke_Material_1 - Dicke_Material_2 / 2)

        ' This reuses the exact corner of the slab, so the wall polygon starts on the same
        ' coordinate and leaves no gap for the mesh.
        Punkt(20) = Punkt(2)
        ' Layer 4 runs as a vertical band from the underside of layer 2 up to y = length, one
        ' thickness to the left of x = 0.
        Punkt(21) = New Vector2(-Dicke_Material_4, -Dicke_Material_1 - Dicke_Material_2)
        Punkt(22) = New Vector2(-Dicke_Material_4, Draufsich_Laenge)
        Punkt(23) = New Vector2(0, Draufsich_Laenge)

        Punkt(30) = Punkt(21)
        ' If layer 5 is 0, these points coincide with 21 and 22, and the band has zero width.
        Punkt(31) = New Vector2(-Dicke_Material_4 - Dicke_Material_5, -Dicke_Material_1 - Dicke_Material_2)
        Punkt(32) = New Vector2(-Dicke_Material_4 - Dicke_Material_5, Draufsich_Laenge)
        Punkt(33) = Punkt(22)
        Punkt(34) = Punkt(32)
        ' Unlike layers 4 and 5, this band continues downward past layer 3 to its underside at
        ' point 36.
        Punkt(35) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, Draufsich_Laenge)
        Punkt(36) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3) 'Beton
        Punkt(37) = New Vector2(-Dicke_Material_4 - Dicke_Material_5, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        ' This six-point outline of layer 7 wraps under layer 6 and down past the window opening.
        ' Point 40 has the same coordinates as point 35, so the two outlines meet exactly.
        Punkt(40) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, Draufsich_Laenge) 'Fenster 3 Region tief
        Punkt(41) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, Draufsich_Laenge)
        ' y = -(D1 + D2 + D3 + 0.25 + D7), which is the lowest point of the outer layer below the
        ' window opening.
        Punkt(42) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster - Dicke_Material_7)
        Punkt(43) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite - Daemmstreifen_Dicke, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster - Dicke_Material_7)
        Punkt(44) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite - Daemmstreifen_Dicke, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(45) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)

        ' This region lies below layer 3 and is Breite_Fenster + D4 deep. Its step at points 63
        ' and 64 sits at x = -D4 - D5 + 0.035, because -0.035 + 0.07 = +0.035.
        Punkt(60) = New Vector2(0, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3) 'Fenster 1 Region hoch
        Punkt(61) = New Vector2(-Dicke_Material_4, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(62) = New Vector2(-Dicke_Material_4, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(63) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite + Daemmstreifen_Versatz, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(64) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite + Daemmstreifen_Versatz, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster - Dicke_Material_4)
        Punkt(65) = New Vector2(0, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster - Dicke_Material_4)

        ' This strip is 0.07 wide, from x = -D4 - D5 - 0.035 to -D4 - D5 + 0.035. It extends
        ' downward by the full modelled length below layer 3, and it shares its top edge with
        ' point 63.
        Punkt(70) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite + Daemmstreifen_Versatz, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster) 'Dämmstreifen_oben
        Punkt(71) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(72) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge)
        Punkt(73) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite + Daemmstreifen_Versatz, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge)

        ' This rectangle starts at the inner face of layer 6 and is Versatz_Putz_Daemmung wide and
        ' Breite_Fenster tall.
        Punkt(80) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3) 'Punkte Fenster zwei Region tief
        Punkt(81) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(82) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 + Versatz_Putz_Daemmung, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(83) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 + Versatz_Putz_Daemmung, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        ' This is a 3 cm wide strip directly left of x = -D4, Breite_Fenster tall.
        Punkt(84) = New Vector2(-Dicke_Material_4 - 0.03, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(85) = New Vector2(-Dicke_Material_4 - 0.03, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(86) = New Vector2(-Dicke_Material_4, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(87) = New Vector2(-Dicke_Material_4, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        ' Points 88 to 95 appear in both the twelve-point outline and the frame outline built
        ' later, so the two areas share these edges exactly. The 0.02 and 0.04 offsets cut corners
        ' of 2 cm.
        Punkt(88) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 + Versatz_Putz_Daemmung + 0.02, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(89) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 + Versatz_Putz_Daemmung + 0.02, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - 0.04)
        Punkt(90) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 + Versatz_Putz_Daemmung + 0.04, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - 0.02)
        Punkt(91) = New Vector2(-Dicke_Material_4 - 0.03 - 0.04, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - 0.02)
        Punkt(92) = New Vector2(-Dicke_Material_4 - 0.03 - 0.02, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - 0.04)
        Punkt(93) = New Vector2(-Dicke_Material_4 - 0.03 - 0.02, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster + 0.02)
        Punkt(94) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster + 0.02)
        Punkt(95) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster)
        Punkt(96) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster - Dicke_Material_7) 'Fenster
        Punkt(97) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite - Daemmstreifen_Dicke, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster - Dicke_Material_7) 'Fenster
        Punkt(98) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite - Daemmstreifen_Dicke, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Breite_Fenster) 'Fenster

        ' Layer 3 runs from 5 cm inside the face of layer 5 out to x = length, directly under
        ' layer 2.
        Punkt(100) = Punkt(4)
        Punkt(101) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 + Dicke_Fenster, -Dicke_Material_1 - Dicke_Material_2)
        Punkt(102) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 + Dicke_Fenster, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(103) = New Vector2(Draufsich_Laenge, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        ' This is a 5 cm wide block at the same x range as the left end of points 101 and 102,
        ' covering the depth of layer 3.
        Punkt(130) = New Vector2(-Dicke_Material_4 - Dicke_Material_5, -Dicke_Material_1 - Dicke_Material_2) 'Innenputz
        Punkt(131) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 + Dicke_Fenster, -Dicke_Material_1 - Dicke_Material_2)
        Punkt(132) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 + Dicke_Fenster, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(133) = New Vector2(-Dicke_Material_4 - Dicke_Material_5, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        Punkt(140) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, -Dicke_Material_1 - Dicke_Material_2) 'Innenputz
        Punkt(141) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, -Dicke_Material_1 - Dicke_Material_2)
        Punkt(142) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(143) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        ' These are the endpoints of the two U-value cut lines. The first pair crosses all wall
        ' layers at half the modelled length, and the second pair crosses the 7 cm strip at half
        ' the length below layer 3.
        Punkt(200) = New Vector2(0, Draufsich_Laenge / 2)
        Punkt(201) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, Draufsich_Laenge / 2)
        Punkt(202) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite + Daemmstreifen_Versatz, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge / 2)
        Punkt(203) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge / 2)

        ' These are anchors for the two texts, at half the length inside each region.
        Punkt(210) = New Vector2(Draufsich_Laenge / 2, Draufsich_Laenge / 2)
        Punkt(211) = New Vector2(Draufsich_Laenge / 2, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge / 2)
        ' The title sits horizontally midway between the outermost wall face and the slab end, 0.3
        ' above the top of the wall.
        Punkt(212) = New Vector2(((Punkt(41).x + Punkt(3).x) / 2), (Punkt(41).y + 0.3))


        ' These points all sit on the outermost wall face, so the dimension chains measure heights
        ' along that face. Points 220 and 223 are identical.
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(62).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(73).y)
        Punkt(223) = New Vector2(Punkt(41).x, Punkt(62).y)

        ' Each pair is a label leader. The first point lies at mid-thickness of layer 1, 2 or 3,
        ' and the second lies 0.2 above y = 0. The x positions step by 0.08 so the three leaders
        ' do not overlap.
        Punkt(240) = New Vector2(Draufsich_Laenge / 2 + 0.1, Punkt(3).y - Dicke_Material_1 / 2)
        Punkt(241) = New Vector2(Draufsich_Laenge / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Draufsich_Laenge / 2 + 0.18, Punkt(3).y - Dicke_Material_1 - Dicke_Material_2 / 2)
        Punkt(243) = New Vector2(Draufsich_Laenge / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Draufsich_Laenge / 2 + 0.26, Punkt(3).y - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 / 2)
        Punkt(245) = New Vector2(Draufsich_Laenge / 2 + 0.26, Punkt(3).y + 0.2)
        ' Wall layers 4 to 7 use the same pattern turned sideways. The first point is at
        ' mid-thickness of each layer, the second is 0.1 right of x = 0, and the y values step by
        ' 0.08.
        Punkt(246) = New Vector2(Punkt(1).x - Dicke_Material_4 / 2, Draufsich_Laenge / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Draufsich_Laenge / 2 + 0.1)

        Punkt(248) = New Vector2(Punkt(1).x - Dicke_Material_4 - Dicke_Material_5 / 2, Draufsich_Laenge / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Draufsich_Laenge / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 / 2, Draufsich_Laenge / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Draufsich_Laenge / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7 / 2, Draufsich_Laenge / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, Draufsich_Laenge / 2 + 0.34)
        Punkt(254) = New Vector2(-Dicke_Material_4 - Dicke_Material_5 - Daemmstreifen_Breite + Daemmstreifen_Versatz / 2, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge / 2 - 0.2)
        Punkt(255) = New Vector2(Punkt(73).x + 0.15, -Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Draufsich_Laenge / 2 - 0.2)

        ' Example: length 1.83, layers 1 to 3 at 0.05, 0.05 and 0.2 give 1.83 + 0.3 + 0.25 = 2.38.
        ' The second length is 1.83 - 0.25 = 1.58.
        Wirkungslaenge(1) = Draufsich_Laenge + Dicke_Material_1 + Dicke_Material_2 + Dicke_Material_3 + Breite_Fenster
        Wirkungslaenge(2) = Draufsich_Laenge - Breite_Fenster

    End Sub
    ''' <summary>
    ''' Creates the PsiTherm view and fills it from the Punkt coordinates. In order, it adds
    ''' material areas, temperature boundaries, U-value sections, the calculation type, dimension
    ''' chains, texts and labels, then shows the view and closes the form.
    ''' </summary>
    Private Sub Detail_103010_Bauen()

        Try ' Behandelt alle Fehler oder Ausnahmen, die während des Programmablaufs auftreten

            Dim Neues_Detail As IPsiDetailElement

            ' The item data of the selected entry, not its position in the list, chooses the
            ' calculation type and whether dimension chains are drawn.
            Dim Auswahl_Berechungsart As Integer = VB6.GetItemData(Me.Auswahl_Berechungsart, Me.Auswahl_Berechungsart.SelectedIndex)

            ' This must run before any Punkt index is read, because it rebuilds the array from the
            ' current thickness boxes.
            Detail_103010_Abmessungen()

            Dim Aktive_Ansicht As IView = Application.ActiveView

            ' If no view is created, the routine returns without a message and the form stays
            ' open.
            Neues_Detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Aktive_Ansicht, 20)

            If Neues_Detail Is Nothing Then
                Exit Sub
            End If

            ' Selector 2 feeds three variables, so those regions all get the same material. The
            ' local names do not decide anything; only the selector index does.
            Dim Stahlbeton As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial 'Poypropylenschaum
            Dim Daemmung_Naehfolie As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Daemmung_Rollprofil As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Estrich As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Fenster As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Innenputz As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Fenster_Montageschaum As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Mauerwerk As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Aussenputz As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Fensterstock As IAECMaterial = Auswahl_Material(9).AecMaterial


            'Estrich
            Dim p1 As New Poly2
            p1.AddPoint(Punkt(5))
            p1.AddPoint(Punkt(6))
            p1.AddPoint(Punkt(9))
            p1.AddPoint(Punkt(3))
            ' Each area is added as a closed polygon from its points in order. Omitting the mesh
            ' density leaves the default of CreateHeatArea, while High and VeryHigh are requested
            ' for thin layers.
            Neues_Detail.CreateHeatArea(p1, Stahlbeton, False, eMeshDensity.High)


            'Beton
            Dim p2 As New Poly2
            ' This polygon is the 2 cm strip at the left end of the slab, between x = 0 and x =
            ' 0.02.
            p2.AddPoint(Punkt(1))
            p2.AddPoint(Punkt(2))
            p2.AddPoint(Punkt(8))
            p2.AddPoint(Punkt(5))

            Neues_Detail.CreateHeatArea(p2, Daemmung)

            'Beton Daemmung
            Daemmung_einfuegen(Neues_Detail, Punkt(1), Punkt(2), Punkt(5))


            'Putz
            Dim ph As New Poly2
            ph.AddPoint(Punkt(6))
            ph.AddPoint(Punkt(8))
            ph.AddPoint(Punkt(4))
            ph.AddPoint(Punkt(9))

            Neues_Detail.CreateHeatArea(ph, Daemmung_Naehfolie, False, eMeshDensity.High)

            Daemmung_einfuegen(Neues_Detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Neues_Detail, Punkt(7), Punkt(10), Punkt(9))


            'Mauerwerk außen(-21)
            Dim p7 As New Poly2
            p7.AddPoint(Punkt(20))
            p7.AddPoint(Punkt(21))
            p7.AddPoint(Punkt(22))
            p7.AddPoint(Punkt(23))

            Neues_Detail.CreateHeatArea(p7, Fenster)

            'Fenster innen(-31)
            Dim p8 As New Poly2
            p8.AddPoint(Punkt(30))
            p8.AddPoint(Punkt(31))
            p8.AddPoint(Punkt(32))
            p8.AddPoint(Punkt(33))

            Neues_Detail.CreateHeatArea(p8, Innenputz, False, eMeshDensity.VeryHigh)

            'Fensterstock in der Mitte(-36)
            Dim p9 As New Poly2
            p9.AddPoint(Punkt(34))
            p9.AddPoint(Punkt(35))
            p9.AddPoint(Punkt(36))
            p9.AddPoint(Punkt(37))

            Neues_Detail.CreateHeatArea(p9, Fenster_Montageschaum, False, eMeshDensity.VeryHigh)

            'Dämmstreifen an der Attika über dem Fenster
            Daemmung_einfuegen(Neues_Detail, Punkt(34), Punkt(37), Punkt(35)) 'Attikadämmstreifen

            'Beton größer (-41)
            Dim p10 As New Poly2
            p10.AddPoint(Punkt(40))
            p10.AddPoint(Punkt(41))
            p10.AddPoint(Punkt(42))
            p10.AddPoint(Punkt(43))
            p10.AddPoint(Punkt(44))
            p10.AddPoint(Punkt(45))

            Neues_Detail.CreateHeatArea(p10, Mauerwerk)

            'Mauerwerk(66)
            Dim p11 As New Poly2
            p11.AddPoint(Punkt(60))
            p11.AddPoint(Punkt(61))
            p11.AddPoint(Punkt(62))
            p11.AddPoint(Punkt(63))
            p11.AddPoint(Punkt(64))
            p11.AddPoint(Punkt(65))

            Neues_Detail.CreateHeatArea(p11, Fenster)

            'Daemmstreifen(--71)
            Dim p12 As New Poly2
            p12.AddPoint(Punkt(70))
            p12.AddPoint(Punkt(71))
            p12.AddPoint(Punkt(72))
            p12.AddPoint(Punkt(73))

            ' This is the only area created with the extra final True argument.
            Neues_Detail.CreateHeatArea(p12, Aussenputz, False, eMeshDensity.High, True)

            'Beton größer (-81)
            Dim p13 As New Poly2
            p13.AddPoint(Punkt(80))
            p13.AddPoint(Punkt(81))
            p13.AddPoint(Punkt(82))
            p13.AddPoint(Punkt(83))

            Neues_Detail.CreateHeatArea(p13, Daemmung_Rollprofil, False, eMeshDensity.High)
            Daemmung_einfuegen(Neues_Detail, Punkt(80), Punkt(81), Punkt(83))

            'Mauerwerkdämmung
            p13 = New Poly2
            p13.AddPoint(Punkt(84))
            p13.AddPoint(Punkt(85))
            p13.AddPoint(Punkt(86))
            p13.AddPoint(Punkt(87))
            Neues_Detail.CreateHeatArea(p13, Daemmung_Rollprofil, False, eMeshDensity.High)
            Daemmung_einfuegen(Neues_Detail, Punkt(84), Punkt(85), Punkt(87))

            'Putz
            p13 = New Poly2
            ' This outline runs from the rectangle at 80 to 83 along the shared profile points 88
            ' to 95 and back through the 3 cm strip. As a result, its edges coincide with both
            ' neighbours.
            p13.AddPoint(Punkt(83))
            p13.AddPoint(Punkt(82))
            p13.AddPoint(Punkt(88))
            p13.AddPoint(Punkt(89))
            p13.AddPoint(Punkt(90))
            p13.AddPoint(Punkt(91))
            p13.AddPoint(Punkt(92))
            p13.AddPoint(Punkt(93))
            p13.AddPoint(Punkt(94))
            p13.AddPoint(Punkt(95))
            p13.AddPoint(Punkt(85))
            p13.AddPoint(Punkt(84))


            Neues_Detail.CreateHeatArea(p13, Daemmung_Rollprofil, False, eMeshDensity.High)

            'Fenster(123)
            Dim p14 As New Poly2
            p14.AddPoint(Punkt(88))
            p14.AddPoint(Punkt(89))
            p14.AddPoint(Punkt(90))
            p14.AddPoint(Punkt(91))
            p14.AddPoint(Punkt(92))
            p14.AddPoint(Punkt(93))
            p14.AddPoint(Punkt(94))
            p14.AddPoint(Punkt(95))
            p14.AddPoint(Punkt(96))
            p14.AddPoint(Punkt(97))
            p14.AddPoint(Punkt(98))
            Neues_Detail.CreateHeatArea(p14, Fensterstock, False, eMeshDensity.High)

            'Estrich 2
            Dim p3 As New Poly2()
            p3.AddPoint(Punkt(100))
            p3.AddPoint(Punkt(101))
            p3.AddPoint(Punkt(102))
            p3.AddPoint(Punkt(103))
            Neues_Detail.CreateHeatArea(p3, Estrich, False, eMeshDensity.VeryHigh)

            'Innenputz (-131)
            Dim p5 As New Poly2
            p5.AddPoint(Punkt(130))
            p5.AddPoint(Punkt(131))
            p5.AddPoint(Punkt(132))
            p5.AddPoint(Punkt(133))

            Neues_Detail.CreateHeatArea(p5, Innenputz, False, eMeshDensity.High)

            'Aussenputz (141)
            Dim p6 As New Poly2
            p6.AddPoint(Punkt(72))
            p6.AddPoint(Punkt(96))
            p6.AddPoint(Punkt(42))
            p6.AddPoint(Punkt(41))

            ' The outside boundary follows the lower end of the 7 cm strip, the underside of the
            ' outer layer and the outermost wall face, as points 72, 96, 42 and 41.
            Neues_Detail.CreateHeatBoundary(BoundaryType.outside, p6, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Wand links unten
            Dim p20 As New Poly2
            p20.AddPoint(Punkt(23))
            p20.AddPoint(Punkt(1))

            ' The inside boundaries use the same parameter set and trace the inner edges: the wall
            ' face at x = 0, the top of the slab, the underside of layer 3, and the stepped edge
            ' down to the strip.
            Neues_Detail.CreateHeatBoundary(BoundaryType.inside, p20, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Boden innen unten
            Dim p22 As New Poly2
            p22.AddPoint(Punkt(1))
            p22.AddPoint(Punkt(3))

            Neues_Detail.CreateHeatBoundary(BoundaryType.inside, p22, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Wand rechts oben
            Dim p24 As New Poly2
            p24.AddPoint(Punkt(103))
            p24.AddPoint(Punkt(60))

            Neues_Detail.CreateHeatBoundary(BoundaryType.inside, p24, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Wand links oben innen
            Dim p26 As New Poly2
            p26.AddPoint(Punkt(60))
            p26.AddPoint(Punkt(65))
            p26.AddPoint(Punkt(64))
            p26.AddPoint(Punkt(73))

            Neues_Detail.CreateHeatBoundary(BoundaryType.inside, p26, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim P1U1 As Vector2 = Punkt(200)
            Dim P2U1 As Vector2 = Punkt(201)
            ' Each U-value section is a cut between two points, labelled U1 or U2, and uses the
            ' effective length computed with the geometry.
            Neues_Detail.CreateUValueSection(P1U1, P2U1, "U1", Wirkungslaenge(1), 1)
            Dim P1U2 As Vector2 = Punkt(202)
            Dim P2U2 As Vector2 = Punkt(203)
            Neues_Detail.CreateUValueSection(P1U2, P2U2, "U2", Wirkungslaenge(2), 1)

            ' Values 0 and 1 select the temperature factor, and 2 selects the section profile. Any
            ' other value leaves CalculationType as the view created it.
            Select Case Auswahl_Berechungsart
                Case 0, 1 'PSI-Wert, Psi-Wert und Fpsi-Wert
                    Neues_Detail.CalculationType = eCalculationType.Temperature_Factor
                Case 2 'Psi-Wert und Temperaturverlauf am Schnitt 
                    Neues_Detail.CalculationType = eCalculationType.Temperature_Section
            End Select

            ' Dimension chains are drawn only for the temperature-factor case. Both measure along
            ' the outermost wall face, 0.3 to the left.
            If Auswahl_Berechungsart = 0 Or Auswahl_Berechungsart = 1 Then
                'AAW
                Masskette_einfuegen(Neues_Detail, Punkt(220), Punkt(221), -0.3, "AAW")

                'AW
                Masskette_einfuegen(Neues_Detail, Punkt(222), Punkt(223), -0.3, "AW")
            End If

            Text_einfuegen(Neues_Detail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)

            Text_einfuegen(Neues_Detail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)

            Text_einfuegen(Neues_Detail, Punkt(212), My.Resources.Name_Auswahl_103_010, HAlignment.Center)

            'Durchnummerierung
            If Beschriftung = True Then
                ' Labels 1 to 3 mark the slab layers, 4 to 7 mark the wall layers, and 8 marks the
                ' 7 cm strip. Each label uses the leader points prepared in the geometry routine.
                Fahne_einfuegen(Neues_Detail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(Neues_Detail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(Neues_Detail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(Neues_Detail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(Neues_Detail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(Neues_Detail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(Neues_Detail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(Neues_Detail, Punkt(254), Punkt(255), "8", "WO")
            End If

            ' The view is zoomed and activated before the form closes, so the new detail ends up
            ' as the visible window. The form closes only when every step above succeeded.
            Neues_Detail.ZoomAll()

            Application.OnMdiChildActivate(Neues_Detail.ParentView)

            Me.Close()

        Catch ex As Exception
            ' The stack trace is shown together with the message, and the form stays open for
            ' another attempt.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 103013. It sets the calculation options, enables eight material
    ''' selectors and thickness fields, and loads default materials, default thickness values and
    ''' the preview template.
    ''' </summary>
    Private Sub Detail_103013_Setzen()
        ' Only indices 1 to 8 are filled and read; index 0 and the spare slots stay empty.
        Dim Material(10) As IAECMaterial
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' This single count sets how many selectors and thickness fields are enabled and bounds
        ' the loop that initialises the selectors.
        Dim Anzahl_Material As Integer = 8
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Materials are looked up by name in the material database. Entries 4 and 7 use the same
        ' name, and so do entries 6 and 8.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        For I As Integer = 1 To Anzahl_Material
            Auswahl_Material(I).InitMaterialSelector(Material(I))
        Next

        ' Each call passes three values. In every call shown, the first value lies between the
        ' second and third, and the fifth field is set to zero for all three.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.3, 0.24, 0.6)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0.01, 0.002, 0.05)
        Materialdicke_7_setzen(0.3, 0.24, 0.6)
        Materialdicke_8_setzen(0.015, 0.002, 0.05)

        ' The detail number chooses the template used for the preview.
        Vorlage_Vorschau(103013)
    End Sub
    Private Sub Detail_103013_Vorschau()
        ' The image comes from a fixed subfolder under the application directory. Backslashes are
        ' replaced with the platform separator, and a missing file makes FromFile throw.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103013.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
#End Region

End Class
