' Computes corner coordinates for a two-dimensional layered cross-section and stores them in the
' shared Punkt array, along with one length in Wirkungslaenge. The five Dicke_Material text fields
' are parsed with CSng and provide the layer widths. Layers 3, 4 and 5 are placed towards negative
' x, and layers 1 and 2 towards positive x. Fixed strip heights describe the thin horizontal bands
' around y = 0. Most points come in consecutive groups of four that trace one rectangle. A few
' marker points near the end are derived from earlier points, so they must be set after those
' points.
Imports Torvolio.CyGUI
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports System.Math
Imports DevComponents.AdvTree
Imports Torvolio.CyPlugIn
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and rebuilds the Punkt and Wirkungslaenge arrays, which are declared
    ''' outside this method, on every call. Any text field that CSng cannot convert raises an
    ''' exception before anything is stored.
    ''' </summary>
    Private Sub Detail_85_Abmessungen()

        ' The extent is three times the summed thicknesses, with a floor of 1. For example,
        ' thicknesses 0.2, 0.1, 0.15, 0.1 and 0.05 sum to 0.6, giving 1.8. A sum of 0.3 gives 0.9,
        ' which is not greater than 1, so the value becomes 1.
        Dim Detailhoehe As Double
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
            Detailhoehe = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
        Else
            Detailhoehe = 1
        End If
        ' ReDim without Preserve drops every earlier point. Indices 0, 81 to 89, 94, 95, 98 and 99
        ' are never assigned below and stay at their default.
        ReDim Punkt(100)
        ' Only index 1 of this two-slot array is filled, at the end of the method.
        ReDim Wirkungslaenge(1)
        Dim dicke_daemmung As Double
        Dim dicke_fenster As Double
        Dim dicke_fachwerk As Double
        Dim dicke_detail As Double
        ' These fixed heights are added to and subtracted from the text-field thicknesses, so they
        ' are in the same unit. The bands below y = 0 stack one 0.0125 strip, two 0.08 strips and
        ' then a further 0.08 strip, reaching 0.2525.
        dicke_daemmung = 0.05
        dicke_fenster = 0.08
        dicke_fachwerk = 0.08
        dicke_detail = 0.0125
        ' Points 1 to 4 form the layer-3 rectangle, from x = -d3 to 0 and y = 0 to Detailhoehe.
        ' Each following group of four is another rectangle, listed in the same corner order.
        Punkt(1) = New Vector2(0 + 0, 0 + 0)
        Punkt(2) = New Vector2(0 + 0, 0 + Detailhoehe)
        Punkt(3) = New Vector2(0 + -CSng(Dicke_Material_3.Text), 0 + Detailhoehe)
        Punkt(4) = New Vector2(0 + -CSng(Dicke_Material_3.Text), 0 + 0)
        Punkt(5) = New Vector2(0 + -CSng(Dicke_Material_3.Text), 0 + 0)
        Punkt(6) = New Vector2(0 + -CSng(Dicke_Material_3.Text), 0 + dicke_fachwerk)
        Punkt(7) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 + dicke_fachwerk)
        Punkt(8) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 + 0)
        Punkt(9) = New Vector2(0 + -CSng(Dicke_Material_3.Text), 0 + dicke_fachwerk)
        Punkt(10) = New Vector2(0 + -CSng(Dicke_Material_3.Text), 0 + Detailhoehe)
        Punkt(11) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 + Detailhoehe)
        Punkt(12) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 + dicke_fachwerk)
        ' Points 13 to 16 form the outermost layer-5 rectangle, the only one spanning the full
        ' height from -Detailhoehe to +Detailhoehe. Its left edge, -(d3+d4+d5), is reused by
        ' points 92, 93 and 97.
        Punkt(13) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - Detailhoehe)
        Punkt(14) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 + Detailhoehe)
        Punkt(15) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text), 0 + Detailhoehe)
        Punkt(16) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text), 0 - Detailhoehe)
        Punkt(17) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - dicke_detail)
        Punkt(18) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail)
        Punkt(19) = New Vector2(0 + +Detailhoehe, 0 + 0)
        Punkt(20) = New Vector2(0 + -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 + 0)
        Punkt(21) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 + 0)
        Punkt(22) = New Vector2(0 + +Detailhoehe, 0 + 0)
        Punkt(23) = New Vector2(0 + +Detailhoehe, 0 + dicke_daemmung)
        Punkt(24) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 + dicke_daemmung)
        Punkt(25) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 + dicke_daemmung)
        Punkt(26) = New Vector2(0 + +Detailhoehe, 0 + dicke_daemmung)
        Punkt(27) = New Vector2(0 + +Detailhoehe, 0 + dicke_daemmung + dicke_detail)
        Punkt(28) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 + dicke_daemmung + dicke_detail)
        ' Points 29 to 48 build the two stacked bands below the 0.0125 strip. For example, with d3
        ' = 0.15 and d4 = 0.1, point 29 lies at x = -0.25 and y = -0.0125 - 0.16 = -0.1725. Points
        ' 30 and 31 are 0.0125 further right.
        Punkt(29) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(30) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + dicke_detail, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(31) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + dicke_detail, 0 - dicke_detail)
        Punkt(32) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - dicke_detail)
        Punkt(33) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + dicke_detail, 0 - dicke_detail - dicke_fenster)
        Punkt(34) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster)
        Punkt(35) = New Vector2(0 + 0, 0 - dicke_detail)
        Punkt(36) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + dicke_detail, 0 - dicke_detail)
        Punkt(37) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + dicke_detail, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(38) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(39) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster)
        Punkt(40) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + dicke_detail, 0 - dicke_detail - dicke_fenster)
        Punkt(41) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster)
        Punkt(42) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail - dicke_fenster)
        Punkt(43) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail)
        Punkt(44) = New Vector2(0 + 0, 0 - dicke_detail)
        Punkt(45) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(46) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(47) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail - dicke_fenster)
        Punkt(48) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster)
        ' Points 49 to 60 continue below the bands. Layer 4 gets an 0.08 block followed by a block
        ' down to -Detailhoehe, and layer 3 runs from -Detailhoehe up to -0.1725.
        Punkt(49) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - dicke_detail - dicke_fenster * 2 - dicke_fachwerk)
        Punkt(50) = New Vector2(0 - CSng(Dicke_Material_3.Text), 0 - dicke_detail - dicke_fenster * 2 - dicke_fachwerk)
        Punkt(51) = New Vector2(0 - CSng(Dicke_Material_3.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(52) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(53) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - Detailhoehe)
        Punkt(54) = New Vector2(0 - CSng(Dicke_Material_3.Text), 0 - Detailhoehe)
        Punkt(55) = New Vector2(0 - CSng(Dicke_Material_3.Text), 0 - dicke_detail - dicke_fenster * 2 - dicke_fachwerk)
        Punkt(56) = New Vector2(0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), 0 - dicke_detail - dicke_fenster * 2 - dicke_fachwerk)
        Punkt(57) = New Vector2(0 - CSng(Dicke_Material_3.Text), 0 - Detailhoehe)
        Punkt(58) = New Vector2(0 + 0, 0 - Detailhoehe)
        Punkt(59) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(60) = New Vector2(0 - CSng(Dicke_Material_3.Text), 0 - dicke_detail - dicke_fenster * 2)
        ' Points 61 to 64 repeat the 0.0125 strip beneath the lower band, from x = d1+d2 to
        ' Detailhoehe. Points 65 to 80 are the layer-1 and layer-2 rectangles above and below the
        ' bands.
        Punkt(61) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 - dicke_detail - dicke_fenster * 2 - dicke_detail)
        Punkt(62) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail - dicke_fenster * 2 - dicke_detail)
        Punkt(63) = New Vector2(0 + +Detailhoehe, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(64) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(65) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 - Detailhoehe)
        Punkt(66) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 - Detailhoehe)
        Punkt(67) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(68) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(69) = New Vector2(0 + 0, 0 - Detailhoehe)
        Punkt(70) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 - Detailhoehe)
        Punkt(71) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 - dicke_detail - dicke_fenster * 2)
        Punkt(72) = New Vector2(0 + 0, 0 - dicke_detail - dicke_fenster * 2)
        Punkt(73) = New Vector2(0 + 0, 0 + 0)
        Punkt(74) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 + 0)
        Punkt(75) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 + Detailhoehe)
        Punkt(76) = New Vector2(0 + 0, 0 + Detailhoehe)
        Punkt(77) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 + 0)
        Punkt(78) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 + 0)
        Punkt(79) = New Vector2(0 + +CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text), 0 + Detailhoehe)
        Punkt(80) = New Vector2(0 + +CSng(Dicke_Material_2.Text), 0 + Detailhoehe)

        ' Points 90 and 91 are placed relative to points 27, 2 and 62, so they must stay after
        ' those assignments. With Detailhoehe = 1.8, point 90 is (1.7, 1.6) and point 91 is (1.7,
        ' -0.385).
        Punkt(90) = New Vector2(Punkt(27).x - 0.1, Punkt(2).y - 0.2)
        Punkt(91) = New Vector2(Punkt(27).x - 0.1, Punkt(62).y - 0.2)

        ' Points 92 and 93 sit 0.05 left of the top and bottom corners of the layer-5 rectangle.
        ' They share one x value and are 2 × Detailhoehe apart vertically.
        Punkt(92) = New Vector2(Punkt(15).x - 0.05, Punkt(15).y)
        Punkt(93) = New Vector2(Punkt(16).x - 0.05, Punkt(16).y)

        ' Points 96 and 97 sit at half the extent on the outer right edge of layer 1 and the outer
        ' left edge of layer 5.
        Punkt(96) = New Vector2(Punkt(79).x, 0 + Detailhoehe / 2)
        Punkt(97) = New Vector2(Punkt(15).x, 0 + Detailhoehe / 2)

        ' Point 100 is 0.3 above the top of the layer-5 rectangle, on the x = 0 line.
        Punkt(100) = New Vector2(0, Punkt(15).y + 0.3)


        ' Stores the value Punkt_Abstand returns for points 92 and 93. This requires both the
        ' preceding assignments and the ReDim that created index 1.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(92), Punkt(93))


    End Sub
End Class
