' Builds a 2D thermal-bridge model in a PsiTherm view from the layer thicknesses typed into the
' form; below, dN stands for the parsed value of Dicke_Material_N. Detail_21_Abmessungen fills the
' form's shared Punkt and Wirkungslaenge arrays with corner points and section lengths.
' Detail_21_Bauen calls it first, then turns those points into material areas, boundary chains,
' U-value sections, dimension chains, labels and insulation symbols. Both methods address the
' arrays by fixed index, so renumbering a point in one means renumbering it in the other.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo3D
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CaltaRa
Imports Torvolio.CyGUI
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Datenkopie für das Bauen der Wärmebrücke

    Sub Detail_21_Abmessungen()
        ' h sets how far the model reaches beyond the layers: three times d1 + d2 + d3, but at
        ' least 1. For example, 0.2 + 0.1 + 0.05 = 0.35 gives 1.05, while a sum of 0.3 gives 0.9
        ' and so h = 1. Every thickness is read with CSng, which parses by the current culture and
        ' throws on text that is not a number.
        Dim h As Double

        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
            h = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            h = 1
        End If

        'Ermittlung Bauelementgrösse und Punkte
        ReDim Punkt(100)

        ' ReDim without Preserve drops values from an earlier run; Wirkungslaenge gets indices 0
        ' to 2, of which only 1 and 2 are set below.
        ReDim Wirkungslaenge(2)
        ' x = 0 is the inner face of layer 1, and layers 1, 2 and 3 follow in negative x; points 1
        ' to 4 mark their boundaries at the top edge y = h.
        Punkt(1) = New Vector2(0, h)
        Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), h)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), h)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), h)


        ' Points 5 to 8 repeat those x positions at y = -(d4 + d5), the underside of layers 4 and
        ' 5, so each of layers 1 to 3 becomes a rectangle h + d4 + d5 tall.
        Punkt(5) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

        ' Points 9 to 13 outline a 0.4 deep band below y = -(d4 + d5): rectangle 7, 9, 21, 12 runs
        ' from 0.005 inside the outer face of layer 3 to the layer 2/3 boundary, and rectangle 7,
        ' 10, 13, 12 runs 0.06 from that boundary toward x = 0. Point 11 sits d6 lower at that
        ' 0.06 offset.
        Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + 0.005, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.06, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.06, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(12) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)

        Punkt(13) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.06, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(14) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + 0.005, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.2)
        ' Points 14 to 16 reach 1 beyond the layer 2/3 boundary in negative x, from 0.2 below y =
        ' -(d4 + d5) down to the model bottom at -(d4 + d5 + d6 + d7) - h.
        Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.2)
        Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text) - h)
        Punkt(17) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text) - h)
        Punkt(18) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_8.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text) - h)
        Punkt(19) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_8.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        ' Points 20, 23, 28, 29 and 35 give every horizontal layer the same far end at x = h.
        Punkt(20) = New Vector2(h, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))

        Punkt(21) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + 0.005, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(23) = New Vector2(h, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        ' Points 24 to 29 split layer 4 (y from 0 to -d4) into a 0.02 wide piece at x = 0 and the
        ' rest up to x = h; layer 5 lies below it, down to -(d4 + d5).
        Punkt(24) = New Vector2(0, 0)
        Punkt(25) = New Vector2(0.02, 0)
        Punkt(26) = New Vector2(0, -CSng(Dicke_Material_4.Text))
        Punkt(27) = New Vector2(0.02, -CSng(Dicke_Material_4.Text))
        Punkt(28) = New Vector2(h, -CSng(Dicke_Material_4.Text))
        Punkt(29) = New Vector2(h, 0)
        ' Points 30 to 33 end the two U-value cuts: 30 to 31 crosses layers 1 to 3 horizontally at
        ' y = h/2, and 32 to 33 crosses layers 4 to 7 vertically at x = h/2.
        Punkt(30) = New Vector2(0, h / 2)
        Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), h / 2)
        Punkt(32) = New Vector2(h / 2, 0)
        Punkt(33) = New Vector2(h / 2, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text))
        Punkt(34) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_8.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text))
        Punkt(35) = New Vector2(h, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text))
        Punkt(36) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text) - h / 2)

        ' Points 40 to 45 and 100 are derived from points set above, so they must come after them:
        ' 40 to 41 span the outer face of layer 3 from y = -(d4 + d5) up to h.
        Punkt(40) = New Vector2(Punkt(4).x, Punkt(10).y)
        Punkt(41) = New Vector2(Punkt(4).x, Punkt(4).y)

        ' 42 to 43 run along the model bottom from the outer face of layer 3 to x = h.
        Punkt(42) = New Vector2(Punkt(4).x, Punkt(17).y)
        Punkt(43) = New Vector2(Punkt(35).x, Punkt(17).y)

        ' Point 44 lies at (h/2, h/2) above the layers 4 to 7, and point 45 at x = h/2 halfway
        ' between the underside of layer 7 and the model bottom.
        Punkt(44) = New Vector2(Punkt(32).x, Punkt(30).y)
        Punkt(45) = New Vector2(Punkt(32).x, Punkt(36).y)

        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)


        ' Wirkungslaenge(1) equals the height of the layer 1 to 3 rectangles and Wirkungslaenge(2)
        ' the distance from the outer face of layer 3 to x = h. With h = 1.05, d4 = 0.05 and d5 =
        ' 0.2, Wirkungslaenge(1) = 1.3.
        Wirkungslaenge(1) = h + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)
        Wirkungslaenge(2) = h + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)

    End Sub


    ''' <summary>
    ''' Reads the calculation type, rebuilds all points, then creates the model; if
    ''' CreatePsiThermView returns Nothing, nothing is drawn and the form stays open.
    ''' </summary>
    Sub Detail_21_Bauen()

        'Detail erstellen
        Dim Art_der_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        'Ermittlung Bauelementgrösse und Punkte
        Call Detail_21_Abmessungen()

        'Detail in PsiTherm aufbauen
        Dim view As IView = Application.ActiveView
        Dim psi As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

        If psi Is Nothing = False Then

            'Materialflächenen definieren
            Dim poly As New Poly2
            ' Each heat area is a polygon through shared Punkt entries, so neighbouring areas meet
            ' on identical edges; each takes the AecMaterial of one Auswahl_Material entry and its
            ' own mesh density.
            poly.AddPoint(Punkt(1))
            poly.AddPoint(Punkt(2))
            poly.AddPoint(Punkt(6))
            poly.AddPoint(Punkt(5))
            Dim material As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Middle, False)

            poly = New Poly2
            poly.AddPoint(Punkt(2))
            poly.AddPoint(Punkt(3))
            poly.AddPoint(Punkt(7))
            poly.AddPoint(Punkt(6))
            material = Auswahl_Material(2).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.High, False)

            poly = New Poly2
            poly.AddPoint(Punkt(3))
            poly.AddPoint(Punkt(4))
            poly.AddPoint(Punkt(8))
            poly.AddPoint(Punkt(7))
            material = Auswahl_Material(3).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Middle, False)

            ' This rectangle below layer 3 also uses material 3, carrying that material into the
            ' 0.4 deep band.
            poly = New Poly2
            poly.AddPoint(Punkt(7))
            poly.AddPoint(Punkt(9))
            poly.AddPoint(Punkt(21))
            poly.AddPoint(Punkt(12))
            material = Auswahl_Material(3).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Middle, False)

            ' The 0.06 wide strip next to it uses material 5, the same as layer 5 and the 0.02
            ' piece of layer 4.
            poly = New Poly2
            poly.AddPoint(Punkt(7))
            poly.AddPoint(Punkt(10))
            poly.AddPoint(Punkt(13))
            poly.AddPoint(Punkt(12))
            material = Auswahl_Material(5).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Low, False)

            ' Layer 6 runs from the strip's edge at points 10 and 11 to x = h, between -(d4 + d5)
            ' and -(d4 + d5 + d6).
            poly = New Poly2
            poly.AddPoint(Punkt(10))
            poly.AddPoint(Punkt(11))
            poly.AddPoint(Punkt(20))
            poly.AddPoint(Punkt(23))
            material = Auswahl_Material(6).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.High, False)


            ' Layer 7 starts at x = -(d1 + d2) + d8 and runs to x = h.
            poly = New Poly2
            poly.AddPoint(Punkt(19))
            poly.AddPoint(Punkt(20))
            poly.AddPoint(Punkt(35))
            poly.AddPoint(Punkt(34))
            material = Auswahl_Material(7).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Low, False)

            ' This six-point area fills from the bottoms of the band down to the model bottom
            ' between the layer 2/3 boundary and x = -(d1 + d2) + d8, rising at points 19 and 11
            ' to the underside of layer 6.
            poly = New Poly2
            poly.AddPoint(Punkt(19))
            poly.AddPoint(Punkt(11))
            poly.AddPoint(Punkt(13))
            poly.AddPoint(Punkt(12))
            poly.AddPoint(Punkt(17))
            poly.AddPoint(Punkt(18))
            material = Auswahl_Material(8).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.High, False)

            ' This is the only area created with True as third argument and ExtraStrong mesh, and
            ' the only one using Auswahl_Material(0); it wraps the band's outer side from 0.2
            ' below y = -(d4 + d5) to the bottom.
            poly = New Poly2
            poly.AddPoint(Punkt(14))
            poly.AddPoint(Punkt(15))
            poly.AddPoint(Punkt(16))
            poly.AddPoint(Punkt(17))
            poly.AddPoint(Punkt(12))
            poly.AddPoint(Punkt(21))
            material = Auswahl_Material(0).AecMaterial
            psi.CreateHeatArea(poly, material, True, PsiTherm.eMeshDensity.ExtraStrong, False)

            ' The remainder of layer 4 beyond this 0.02 piece gets material 4.
            poly = New Poly2
            poly.AddPoint(Punkt(24))
            poly.AddPoint(Punkt(25))
            poly.AddPoint(Punkt(27))
            poly.AddPoint(Punkt(26))
            material = Auswahl_Material(5).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Middle, False)

            poly = New Poly2
            poly.AddPoint(Punkt(5))
            poly.AddPoint(Punkt(26))
            poly.AddPoint(Punkt(28))
            poly.AddPoint(Punkt(23))
            material = Auswahl_Material(5).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Low, False)

            poly = New Poly2
            poly.AddPoint(Punkt(25))
            poly.AddPoint(Punkt(27))
            poly.AddPoint(Punkt(28))
            poly.AddPoint(Punkt(29))
            material = Auswahl_Material(4).AecMaterial
            psi.CreateHeatArea(poly, material, False, PsiTherm.eMeshDensity.Low, False)


            'Randbedingung definieren
            poly = New Poly2
            ' The surface boundary is one open chain along the outer side, from the wall top,
            ' down the strip's exposed face and along the soil's top to its far end at Punkt(15).
            poly.AddPoint(Punkt(4))
            poly.AddPoint(Punkt(8))
            poly.AddPoint(Punkt(9))
            poly.AddPoint(Punkt(14))
            poly.AddPoint(Punkt(15))
            psi.CreateHeatBoundary(PsiTherm.BoundaryType.outside, poly, Me.RB_Aussen_1_Farbe, Me.RB_Aussen_1_Text, Me.RB_Aussen_1_Psi_Temp, Me.RB_Aussen_1_Psi_Rs, Me.RB_Aussen_1_f_Temp, Me.RB_Aussen_1_f_Rs)

            ' This inside segment runs down the inner wall face from the top to the floor
            ' surface.
            poly = New Poly2
            poly.AddPoint(Punkt(1))
            poly.AddPoint(Punkt(24))
            psi.CreateHeatBoundary(PsiTherm.BoundaryType.inside, poly, Me.RB_Innen_2_Farbe, Me.RB_Innen_2_Text, Me.RB_Innen_2_Psi_Temp, Me.RB_Innen_2_Psi_Rs, Me.RB_Innen_2_f_Temp, Me.RB_Innen_2_f_Rs)

            ' This inside segment runs along the floor top from the wall to x = h.
            poly = New Poly2
            poly.AddPoint(Punkt(24))
            poly.AddPoint(Punkt(29))
            psi.CreateHeatBoundary(PsiTherm.BoundaryType.inside, poly, Me.RB_Innen_3_Farbe, Me.RB_Innen_3_Text, Me.RB_Innen_3_Psi_Temp, Me.RB_Innen_3_Psi_Rs, Me.RB_Innen_3_f_Temp, Me.RB_Innen_3_f_Rs)

            ' The convection boundaries follow the underside of layer 7 from point 34 to x = h,
            ' then the vertical edge at point 34's x down to the model bottom.
            poly = New Poly2
            poly.AddPoint(Punkt(34))
            poly.AddPoint(Punkt(35))
            psi.CreateHeatBoundary(PsiTherm.BoundaryType.Convection, poly, Me.RB_Unbeheizt_3_Farbe, Me.RB_Unbeheizt_3_Text, Me.RB_Unbeheizt_3_Psi_Temp, Me.RB_Unbeheizt_3_Psi_Rs, Me.RB_Unbeheizt_3_f_Temp, Me.RB_Unbeheizt_3_f_Rs)

            poly = New Poly2
            poly.AddPoint(Punkt(34))
            poly.AddPoint(Punkt(18))
            psi.CreateHeatBoundary(PsiTherm.BoundaryType.Convection, poly, Me.RB_Unbeheizt_2_Farbe, Me.RB_Unbeheizt_2_Text, Me.RB_Unbeheizt_2_Psi_Temp, Me.RB_Unbeheizt_2_Psi_Rs, Me.RB_Unbeheizt_2_f_Temp, Me.RB_Unbeheizt_2_f_Rs)

            'U-Werte-Ermittlung
            psi.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1)
            ' Both sections use the cuts at half of h and the lengths from Detail_21_Abmessungen;
            ' the last argument is 1 for U1 and 0.6 for U2.
            psi.CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 0.6)


            'Art der Berechnung
            Select Case Art_der_Berechnung
                ' Item data 0 and 1 both give CalculationType 1 and 2 gives 3; any other value
                ' leaves CalculationType as the view was created.
                Case 0, 1
                    psi.CalculationType = 1

                Case 2
                    psi.CalculationType = 3

            End Select

            'Masskette einfügen
            If Art_der_Berechnung = 0 Or Art_der_Berechnung = 1 Then
                ' The vertical chain sits at offset -0.2 along the outer face of layer 3, the
                ' horizontal one at offset 0.2 along the model bottom.
                Call Masskette_einfuegen(psi, Punkt(40), Punkt(41), -0.2, "AAW")
                Call Masskette_einfuegen(psi, Punkt(42), Punkt(43), 0.2, "AG")
            End If

            'Text einfügen
            Call Text_einfuegen(psi, Punkt(44), My.Resources.Text_Beheizt)
            Call Text_einfuegen(psi, Punkt(45), My.Resources.Text_Unbeheizt)
            ' The title is centred 0.3 above point 1.
            Call Text_einfuegen(psi, Punkt(100), My.Resources.Name_Auswahl_21, CyGUI.Drawing.HAlignment.Center)

            'Dämmung einfügen
            Call Daemmung_einfuegen(psi, Punkt(24), Punkt(26), Punkt(25))
            ' Each insulation symbol is placed by three corners of a rectangle already built as a
            ' heat area: the 0.02 piece of layer 4, layer 5, the 0.06 strip and layer 7.
            Call Daemmung_einfuegen(psi, Punkt(5), Punkt(23), Punkt(28))
            Call Daemmung_einfuegen(psi, Punkt(7), Punkt(12), Punkt(13))
            Call Daemmung_einfuegen(psi, Punkt(34), Punkt(35), Punkt(20))

            ' The view is zoomed and activated before the form closes, and the form closes only on
            ' this path.
            psi.ZoomAll()

            Application.OnMdiChildActivate(psi.ParentView)

            Me.Close()
        End If
    End Sub

End Class
