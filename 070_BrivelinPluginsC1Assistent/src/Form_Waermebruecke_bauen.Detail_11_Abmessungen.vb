' Builds the outline points and two lengths for a thermal-bridge detail from layer thicknesses
' typed into the form's Dicke_Material_1 to Dicke_Material_7 text boxes. Detail_11_Abmessungen
' converts each box with CType to Single wherever it needs it, derives a model extent Hoehe_oben,
' then fills the form's Punkt and Wirkungslaenge arrays. Layers 1 to 3 are stacked leftward from x
' = 0, and y = 0 is the reference height with layers 4 to 7 stacked downward. Some later points
' copy coordinates from earlier ones, so the order of assignments inside the method matters.
Imports Torvolio.CyMath
Imports System.Math

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Punkte"

    ''' <summary>
    ''' Every CType(...Text, Single) here throws InvalidCastException on empty or non-numeric text
    ''' and parses with the current culture, so a failing box aborts the method with Punkt only
    ''' partly filled.
    ''' </summary>
    Private Sub Detail_11_Abmessungen()

        'Gebäudehöhe festlegen
        Dim Hoehe_oben As Double
        ' Hoehe_oben is three times the total wall thickness, but at least 1; e.g. 0.2 + 0.1 +
        ' 0.05 = 0.35 gives 1.05, while a total of 0.3 gives 0.9 and falls back to 1.
        If (CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_3.Text, Single)) * 3 > 1 Then
            Hoehe_oben = (CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_3.Text, Single)) * 3
        Else
            Hoehe_oben = 1
        End If

        'Punkte festlegen
        ReDim Punkt(100)
        ' ReDim discards all previous points and lengths, so the arrays hold only this detail's
        ' values; indices 1 and 2 of Wirkungslaenge are used.
        ReDim Wirkungslaenge(2)

        'Referenzhoehe wärmebrücke 0.00 Oberkante Keller Wärmebrücke

        'Aussenwand
        Punkt(1) = New Vector2(0.00, Hoehe_oben)
        ' Points 1 to 4 lie on the top edge at y = Hoehe_oben, each further left by one wall
        ' layer, so Punkt(4).x is the outer face of the wall.
        Punkt(2) = New Vector2(-CType(Dicke_Material_1.Text, Single), Hoehe_oben)
        Punkt(3) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), Hoehe_oben)
        Punkt(4) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single), Hoehe_oben)
        ' Points 5 to 7 repeat the layer boundaries at the reference height y = 0; Punkt(6) sits
        ' 0.005 inside the outer face.
        Punkt(5) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), 0)
        Punkt(6) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) + 0.005, 0)
        Punkt(7) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single), 0)

        'Keller aussenkante
        Punkt(8) = New Vector2(0.0, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        ' Points 8 to 10 lie at depth d4 + d5 below the reference; points 11 to 13 are 0.05 lower
        ' still, and Punkt(13) extends Hoehe_oben beyond the outer face.
        Punkt(9) = New Vector2(-CType(Dicke_Material_1.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(10) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(11) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.05)
        Punkt(12) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) + 0.005, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.05)
        Punkt(13) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) - Hoehe_oben, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.05)
        Punkt(14) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.04, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))
        Punkt(15) = New Vector2(0.0, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))

        ' Points 16, 22 and 37 share this test: when layers 1 and 2 together are under 0.4 the
        ' offset from their inner edge is 0.4, otherwise 0.6; e.g. 0.3 gives x = 0.1 and 0.5 gives
        ' x = 0.1 as well.
        If CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) < 0.4 Then
            Punkt(16) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.4, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))
        Else
            Punkt(16) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.6, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))
        End If
        ' The right model edge sits at x = Hoehe_oben, matching the extent used on the left by
        ' points 13 and 23.
        Punkt(17) = New Vector2(0.0 + Hoehe_oben, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))

        Punkt(18) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.4)
        Punkt(19) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.04, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.4)
        ' Points 18 and 19 lie 0.4 below depth d4 + d5; points 20 to 22 lie 0.8 below depth d4 +
        ' d5 + d6.
        Punkt(20) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - 0.8)
        Punkt(21) = New Vector2(0.0, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - 0.8)

        If CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) < 0.4 Then
            Punkt(22) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.4, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - 0.8)
        Else
            Punkt(22) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.6, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - 0.8)
        End If
        ' Points 23 and 24 close the model 3 below the level of points 11 to 13, spanning from the
        ' left extent to the right extent.
        Punkt(23) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) - Hoehe_oben, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.05 - 3)
        Punkt(24) = New Vector2(0.0 + Hoehe_oben, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.05 - 3)

        'Bodenaufbau
        Punkt(25) = New Vector2(0.0, 0.0)
        ' Points 25 to 28 outline a 0.02 wide strip at x = 0 from the reference height down to
        ' depth d4.
        Punkt(26) = New Vector2(0.02, 0.0)
        Punkt(27) = New Vector2(0.0, -CType(Dicke_Material_4.Text, Single))
        Punkt(28) = New Vector2(0.02, -CType(Dicke_Material_4.Text, Single))

        ' Points 29 to 31 are the right-edge ends of the boundaries at depths 0, d4 and d4 + d5.
        Punkt(29) = New Vector2(0.0 + Hoehe_oben, 0.0)
        Punkt(30) = New Vector2(0.0 + Hoehe_oben, -CType(Dicke_Material_4.Text, Single))
        Punkt(31) = New Vector2(0.0 + Hoehe_oben, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))

        ' Points 32 to 34 are midpoints: half of Hoehe_oben up the inner and outer wall faces and
        ' half of it along the reference line.
        Punkt(32) = New Vector2(0.0, Hoehe_oben / 2)
        Punkt(33) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single), Hoehe_oben / 2)
        Punkt(34) = New Vector2(Hoehe_oben / 2, 0.0)

        ' Points 35, 37 and 38 lie at the full depth d4 + d5 + d6 + d7; Punkt(38) is the bottom
        ' right corner.
        Punkt(35) = New Vector2(Hoehe_oben / 2, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - CType(Dicke_Material_7.Text, Single))
        Punkt(36) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.04, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        If CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) < 0.4 Then
            Punkt(37) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.4, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - CType(Dicke_Material_7.Text, Single))
        Else
            Punkt(37) = New Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.6, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - CType(Dicke_Material_7.Text, Single))
        End If
        'slab_aussenkante
        Punkt(38) = New Vector2(0.0 + Hoehe_oben, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - CType(Dicke_Material_7.Text, Single))


        ' These points must follow points 4, 17, 20 and 38, because they combine those coordinates
        ' into corners on the outer face line and the right edge.
        Punkt(40) = New Vector2(Punkt(4).x, Punkt(38).y)
        Punkt(41) = New Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(42) = New Vector2(Punkt(4).x, Punkt(20).y)
        Punkt(43) = New Vector2(Punkt(17).x, Punkt(20).y)


        ' Punkt(44) uses the x of Punkt(34) and the y of Punkt(32), both Hoehe_oben / 2, so points
        ' 32 to 34 must already be set.
        Punkt(44) = New Vector2(Punkt(34).x, Punkt(32).y)
        ' Punkt(100) sits 0.3 above Punkt(1), above the top edge of the model.
        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)
        'Wirkungslaenge berechnen
        Wirkungslaenge(1) = Hoehe_oben + CType(Dicke_Material_4.Text, Single) + CType(Dicke_Material_5.Text, Single) + CType(Dicke_Material_6.Text, Single) + CType(Dicke_Material_7.Text, Single)
        ' Wirkungslaenge(1) equals Punkt(1).y minus Punkt(38).y, the vertical span, and
        ' Wirkungslaenge(2) equals Punkt(38).x minus Punkt(4).x, the horizontal span; e.g. wall
        ' total 0.35 gives Hoehe_oben 1.05 and Wirkungslaenge(2) = 1.4.
        Wirkungslaenge(2) = Hoehe_oben + CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_3.Text, Single)


    End Sub
#End Region

End Class
