' Builds the heat-flow model for detail 61 and shows the preview for detail 62.
' Detail_61_Abmessungen reads layer thicknesses from the form's text boxes and writes corner
' coordinates into the shared Punkt array. Detail_61_Bauen calls it first, then groups those
' points into material areas, boundary lines, a U-value section, a dimension chain, labels and
' Daemmung_einfuegen calls on a new PsiTherm view. The Punkt indices are a fixed contract between
' the two methods: each polygon, boundary and label reads specific slots, so renumbering a point
' means changing both places.
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Details"
#Region "61 Holzständerwand zu Holzbalkendecke"

    ''' <summary>
    ''' Axes used throughout: material 2 runs left from x=0 and material 3 lies further left,
    ''' material 1 runs right from x=0, material 6 runs down from y=0, and materials 4 and 5 stack
    ''' upward. Every coordinate re-parses a text box with CSng, so non-numeric text throws
    ''' InvalidCastException and a decimal separator is read by the current culture.
    ''' </summary>
    Private Sub Detail_61_Abmessungen()

        Dim h As Double

        ' h is the outer extent of the model: three times the combined thickness of materials 1 to
        ' 3, but at least 1. Example: 0.10+0.20+0.05=0.35 gives h=1.05; 0.05+0.10+0.05=0.20 gives
        ' 0.60, so h stays 1.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
            h = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            h = 1
        End If

        ' ReDim without Preserve drops points left by any earlier detail. Slots 61 to 89 and 94 to
        ' 97 are not assigned here, and Detail_61_Bauen reads none of them.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(1)

        ' Fixed widths that ignore user input. Many points add the same constants, which keeps
        ' polygons that share an edge aligned; changing one constant moves all of them together.
        Dim Deckenuntersicht_Breite As Double = 0.07
        Dim Ständer_Abstand As Double = 0.01
        Dim Zielfeld_4 As Double = 0.01
        Dim Dippel As Double = 0.08
        Dim Dippel_Versatz As Double = 0.02
        Dim Zielfeld_1 As Double = 0.01

        ' Dämmung 
        Punkt(1) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz, -h)
        ' Punkt(1) to (4) form a strip Deckenuntersicht_Breite wide that runs from y=-h up to just
        ' below the Dippel layer. Example with d2=0.20 and d6=0.30: x runs from
        ' -0.20+0.01+0.02=-0.17 to -0.10, and the top edge is at y=-0.30-0.08-0.01=-0.39.
        Punkt(2) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz + Deckenuntersicht_Breite, -h)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz + Deckenuntersicht_Breite, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand)
        ' Punkt(5) to (8) trace a 0.02 by 0.02 square against the left edge of that strip.
        ' Punkt(7) coincides with Punkt(4), so the two areas share an edge.
        Punkt(5) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz)
        Punkt(6) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz)
        Punkt(7) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand)
        Punkt(8) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand)

        ' Untersicht Dämmung 
        Punkt(9) = New Vector2(-CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz)
        ' A band Zielfeld_1 (0.01) high that spans the full thickness of material 3 and ends at
        ' x=-d2+0.01. Its bottom edge is the lowest y of the left-hand part.
        Punkt(10) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz)
        Punkt(11) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz + Zielfeld_1)
        Punkt(12) = New Vector2(-CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz + Zielfeld_1)

        ' Punkt(13) repeats Punkt(12), so the material 3 column starts exactly on the band and
        ' rises to y=h.
        Punkt(13) = New Vector2(-CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz + Zielfeld_1)
        Punkt(14) = New Vector2(-CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz + Zielfeld_1)
        Punkt(15) = New Vector2(-CSng(Dicke_Material_2.Text), h)
        Punkt(16) = New Vector2(-CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), h)

        ' Untersicht Dippel
        Punkt(17) = New Vector2(-CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz + Zielfeld_1)
        ' A 0.01-wide column at the inner face of material 3, running from the band's top up to
        ' the underside of the Dippel layer at y=-d6-0.08.
        Punkt(18) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand - Dippel_Versatz + Zielfeld_1)
        Punkt(19) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel)
        Punkt(20) = New Vector2(-CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_6.Text) - Dippel)

        ' A 0.01-high strip from x=-d2+0.01 across to the right end of the Punkt(1) to (4) strip,
        ' directly under the Dippel layer.
        Punkt(21) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand)
        Punkt(22) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz + Deckenuntersicht_Breite, -CSng(Dicke_Material_6.Text) - Dippel - Ständer_Abstand)
        Punkt(23) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz + Deckenuntersicht_Breite, -CSng(Dicke_Material_6.Text) - Dippel)
        Punkt(24) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand, -CSng(Dicke_Material_6.Text) - Dippel)
        Punkt(25) = New Vector2(-CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_6.Text) - Dippel)

        'Fenster
        Punkt(26) = New Vector2(0, -CSng(Dicke_Material_6.Text) - Dippel)
        ' Punkt(25) to (28) make the Dippel layer: 0.08 high under material 6 and as wide as
        ' material 2. Punkt(29) duplicates Punkt(28) and starts the material 6 slab, which runs
        ' from x=-d2 to x=h between y=-d6 and y=0.
        Punkt(27) = New Vector2(0, -CSng(Dicke_Material_6.Text))
        Punkt(28) = New Vector2(-CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_6.Text))
        Punkt(29) = New Vector2(-CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_6.Text))
        Punkt(30) = New Vector2(h, -CSng(Dicke_Material_6.Text))
        Punkt(31) = New Vector2(h, 0)
        Punkt(32) = New Vector2(-CSng(Dicke_Material_2.Text), 0)

        ' Eight corners, each d1 deep: the top edge steps up at x=0 from the Dippel underside to
        ' the material 6 underside, and the bottom edge steps up at x=d1 by the same Dippel
        ' height.
        Punkt(33) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz + Deckenuntersicht_Breite, -CSng(Dicke_Material_6.Text) - Dippel - CSng(Dicke_Material_1.Text))
        Punkt(34) = New Vector2(+CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_6.Text) - Dippel - CSng(Dicke_Material_1.Text))
        Punkt(35) = New Vector2(+CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_1.Text))
        Punkt(36) = New Vector2(h, -CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_1.Text))
        Punkt(37) = New Vector2(h, -CSng(Dicke_Material_6.Text))
        Punkt(38) = New Vector2(0, -CSng(Dicke_Material_6.Text))
        Punkt(39) = New Vector2(0, -CSng(Dicke_Material_6.Text) - Dippel)
        Punkt(40) = New Vector2(-CSng(Dicke_Material_2.Text) + Ständer_Abstand + Dippel_Versatz + Deckenuntersicht_Breite, -CSng(Dicke_Material_6.Text) - Dippel)

        ' Material 2 column from y=0 to y=h.
        Punkt(41) = New Vector2(-CSng(Dicke_Material_2.Text), 0)
        Punkt(42) = New Vector2(0, 0)
        Punkt(43) = New Vector2(0, h)
        Punkt(44) = New Vector2(-CSng(Dicke_Material_2.Text), h)

        ' Material 1 column from x=0 to x=d1, y=0 to h.
        Punkt(45) = New Vector2(0, 0)
        Punkt(46) = New Vector2(+CSng(Dicke_Material_1.Text), 0)
        Punkt(47) = New Vector2(+CSng(Dicke_Material_1.Text), h)
        Punkt(48) = New Vector2(0, h)

        ' Attika 

        Punkt(49) = New Vector2(+CSng(Dicke_Material_1.Text), 0)
        ' A Zielfeld_4 (0.01) wide strip against material 1, as tall as layers 4 and 5 together.
        Punkt(50) = New Vector2(+CSng(Dicke_Material_1.Text) + Zielfeld_4, 0)
        Punkt(51) = New Vector2(+CSng(Dicke_Material_1.Text) + Zielfeld_4, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
        Punkt(52) = New Vector2(+CSng(Dicke_Material_1.Text), +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))

        ' Bekiesung 
        Punkt(53) = New Vector2(+CSng(Dicke_Material_1.Text) + Zielfeld_4, 0)
        ' Layer 5 from the strip to x=h, resting on y=0; Punkt(57) to (60) stack layer 4 on top of
        ' it.
        Punkt(54) = New Vector2(h, 0)
        Punkt(55) = New Vector2(h, +CSng(Dicke_Material_5.Text))
        Punkt(56) = New Vector2(+CSng(Dicke_Material_1.Text) + Zielfeld_4, +CSng(Dicke_Material_5.Text))

        Punkt(57) = New Vector2(+CSng(Dicke_Material_1.Text) + Zielfeld_4, +CSng(Dicke_Material_5.Text))
        Punkt(58) = New Vector2(h, +CSng(Dicke_Material_5.Text))
        Punkt(59) = New Vector2(h, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))

        Punkt(60) = New Vector2(+CSng(Dicke_Material_1.Text) + Zielfeld_4, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))

        ' Randbedingung Beschriftung
        Punkt(90) = New Vector2(Punkt(59).x - 0.1, Punkt(47).y - 0.2)
        ' Label anchors sit 0.1 inside the right edge (Punkt(59).x is h) and 0.2 below the top
        ' (y=h) and 0.2 below the lowest right-hand edge. They read already set points, so they
        ' must stay after Punkt(36), (47) and (59).
        Punkt(91) = New Vector2(Punkt(59).x - 0.1, Punkt(36).y - 0.2)

        ' Masskette 
        Punkt(92) = New Vector2(Punkt(16).x, Punkt(16).y)
        ' Dimension chain along the outer face of material 3, from y=h down to y=-h.
        Punkt(93) = New Vector2(Punkt(16).x, Punkt(1).y)

        ' Wandästhetik 
        Punkt(98) = New Vector2(+CSng(Dicke_Material_1.Text), h / 2)
        ' U-value cut at half height, from the right face of material 1 to the outer face of
        ' material 3. Punkt(100) centres the title 0.3 above the top edge.
        Punkt(99) = New Vector2(Punkt(16).x, h / 2)
        Punkt(100) = New Vector2(0, Punkt(48).y + 0.3)

    End Sub

    ''' <summary>
    ''' The model is built only when CreatePsiThermView returns a view. Otherwise nothing is created
    ''' and the form stays open.
    ''' </summary>
    Private Sub Detail_61_Bauen()

        Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' Must run before any Punkt read below, because it resets and refills the array.
        Detail_61_Abmessungen()

        ' Psi-Wert Eingabe 
        Dim view As IView = CyCore.Application.ActiveView
        Dim psi As PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
        If psi IsNot Nothing Then

            Dim k1Poly As New Poly2
            Dim material As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim k2Poly As New Poly2
            Dim k3Poly As New Poly2
            Dim k4Poly As New Poly2
            Dim k5Poly As New Poly2
            Dim k6Poly As New Poly2
            Dim k7Poly As New Poly2
            Dim k8Poly As New Poly2
            Dim k9Poly As New Poly2
            Dim k10Poly As New Poly2
            Dim k11Poly As New Poly2
            Dim k12Poly As New Poly2
            Dim k13Poly As New Poly2
            Dim k14Poly As New Poly2

            ' Positionierung der Geometrie 
            k1Poly.AddPoint(Punkt(1))
            k1Poly.AddPoint(Punkt(2))
            k1Poly.AddPoint(Punkt(3))
            k1Poly.AddPoint(Punkt(4))
            ' material is one variable reused for every area: each assignment is consumed by the
            ' CreateHeatArea right after it. Several areas share an Auswahl_Material index, e.g.
            ' index 1 for k3, k9 and k11, and index 8 for k2, k6 and k12.
            material = Auswahl_Material(7).AecMaterial
            ' Only this area passes True as the last argument; all others pass False.
            psi.CreateHeatArea(k1Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Fine, True)

            k2Poly.AddPoint(Punkt(5))
            k2Poly.AddPoint(Punkt(6))
            k2Poly.AddPoint(Punkt(7))
            k2Poly.AddPoint(Punkt(8))
            material = Auswahl_Material(8).AecMaterial
            psi.CreateHeatArea(k2Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k3Poly.AddPoint(Punkt(9)) ' Untersicht Dämmung 
            k3Poly.AddPoint(Punkt(10))
            k3Poly.AddPoint(Punkt(11))
            k3Poly.AddPoint(Punkt(12))
            material = Auswahl_Material(1).AecMaterial 'Luftdurchlässig erst einmal Beton
            psi.CreateHeatArea(k3Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k4Poly.AddPoint(Punkt(13)) ' Untersicht Dämmung 
            k4Poly.AddPoint(Punkt(14))
            k4Poly.AddPoint(Punkt(15))
            k4Poly.AddPoint(Punkt(16))
            material = Auswahl_Material(3).AecMaterial
            psi.CreateHeatArea(k4Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            k5Poly.AddPoint(Punkt(17)) ' Ständer 
            k5Poly.AddPoint(Punkt(18))
            k5Poly.AddPoint(Punkt(19))
            k5Poly.AddPoint(Punkt(20))
            material = Auswahl_Material(5).AecMaterial
            psi.CreateHeatArea(k5Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k6Poly.AddPoint(Punkt(21)) ' Wandfach 
            k6Poly.AddPoint(Punkt(22))
            k6Poly.AddPoint(Punkt(23))
            k6Poly.AddPoint(Punkt(24))
            material = Auswahl_Material(8).AecMaterial
            psi.CreateHeatArea(k6Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k7Poly.AddPoint(Punkt(25)) ' Dippel
            k7Poly.AddPoint(Punkt(26))
            k7Poly.AddPoint(Punkt(27))
            k7Poly.AddPoint(Punkt(28))
            material = Auswahl_Material(9).AecMaterial
            ' Superfine meshing is used only for k7, k8 and k10 (the Dippel layer, the material 6
            ' slab and the material 2 column).
            psi.CreateHeatArea(k7Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Superfine, False)

            k8Poly.AddPoint(Punkt(29)) ' Innerer Rahmen 
            k8Poly.AddPoint(Punkt(30))
            k8Poly.AddPoint(Punkt(31))
            k8Poly.AddPoint(Punkt(32))
            material = Auswahl_Material(6).AecMaterial
            psi.CreateHeatArea(k8Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Superfine, False)

            ' The only area with eight corners; its points are added in outline order so the step
            ' shape is kept.
            k9Poly.AddPoint(Punkt(33)) ' Plana Decke
            k9Poly.AddPoint(Punkt(34))
            k9Poly.AddPoint(Punkt(35))
            k9Poly.AddPoint(Punkt(36))
            k9Poly.AddPoint(Punkt(37))
            k9Poly.AddPoint(Punkt(38))
            k9Poly.AddPoint(Punkt(39))
            k9Poly.AddPoint(Punkt(40))
            material = Auswahl_Material(1).AecMaterial
            psi.CreateHeatArea(k9Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k10Poly.AddPoint(Punkt(41)) ' Decke 
            k10Poly.AddPoint(Punkt(42))
            k10Poly.AddPoint(Punkt(43))
            k10Poly.AddPoint(Punkt(44))
            material = Auswahl_Material(2).AecMaterial
            psi.CreateHeatArea(k10Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Superfine, False)

            k11Poly.AddPoint(Punkt(45)) 'Bekiesung 
            k11Poly.AddPoint(Punkt(46))
            k11Poly.AddPoint(Punkt(47))
            k11Poly.AddPoint(Punkt(48))
            material = Auswahl_Material(1).AecMaterial
            psi.CreateHeatArea(k11Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k12Poly.AddPoint(Punkt(49)) ' Attika 
            k12Poly.AddPoint(Punkt(50))
            k12Poly.AddPoint(Punkt(51))
            k12Poly.AddPoint(Punkt(52))
            material = Auswahl_Material(8).AecMaterial
            psi.CreateHeatArea(k12Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            k13Poly.AddPoint(Punkt(53)) ' Bekiesung
            k13Poly.AddPoint(Punkt(54))
            k13Poly.AddPoint(Punkt(55))
            k13Poly.AddPoint(Punkt(56))
            material = Auswahl_Material(5).AecMaterial
            psi.CreateHeatArea(k13Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            k14Poly.AddPoint(Punkt(57)) ' Antlitz 
            k14Poly.AddPoint(Punkt(58))
            k14Poly.AddPoint(Punkt(59))
            k14Poly.AddPoint(Punkt(60))
            material = Auswahl_Material(4).AecMaterial
            psi.CreateHeatArea(k14Poly, material, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            ' Definition der Randbedingung 
            Dim RBCP1 As New Poly2
            ' Outside boundary: down the outer face of material 3 to y=-d6-0.11, along the bottom
            ' of the band and square, then down the left edge of the Punkt(1) strip to y=-h.
            RBCP1.AddPoint(Punkt(16))
            RBCP1.AddPoint(Punkt(9))
            RBCP1.AddPoint(Punkt(6))
            RBCP1.AddPoint(Punkt(1))
            psi.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Outside, RBCP1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim RBCP2 As New Poly2
            ' Inside boundary down the right face of material 1 to the top of layers 4 and 5, then
            ' across to x=h.
            RBCP2.AddPoint(Punkt(47))
            RBCP2.AddPoint(Punkt(52))
            RBCP2.AddPoint(Punkt(59))
            psi.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Inside, RBCP2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RBCP3 As New Poly2
            ' Second inside boundary up the right edge of the Punkt(1) strip and along the
            ' underside of the k9 outline to x=h. It reuses the RB_Innen_2 settings.
            RBCP3.AddPoint(Punkt(2))
            RBCP3.AddPoint(Punkt(33))
            RBCP3.AddPoint(Punkt(34))
            RBCP3.AddPoint(Punkt(35))
            RBCP3.AddPoint(Punkt(36))
            psi.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Inside, RBCP3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Abschnitt zur Berechnung des U-Wertes 
            Dim P1 As Vector2 = Punkt(98)
            Dim P2 As Vector2 = Punkt(99)
            ' The U-value section is labelled "U1" and receives Wirkungslaenge(1).
            psi.CreateUValueSection(P1, P2, "U1", Wirkungslaenge(1), 1)

            ' Any other Berechnungsart leaves CalculationType as the new view set it.
            Select Case Berechnungsart
                Case 0, 1
                    psi.CalculationType = PlugIns.PsiTherm.eCalculationType.ThermicCalculation
                Case 2
                    psi.CalculationType = PlugIns.PsiTherm.eCalculationType.Both
            End Select

            ' Masskette 
            Masskette_einfuegen(psi, Punkt(92), Punkt(93), -0.2, "AW")

            ' Beschriftung
            Text_einfuegen(psi, Punkt(90), My.Resources.Text_Beheizt)
            ' Both boundary regions get the same heated-side label.
            Text_einfuegen(psi, Punkt(91), My.Resources.Text_Beheizt)
            Text_einfuegen(psi, Punkt(100), My.Resources.Name_Auswahl_61, CyGUI.Drawing.HAlignment.Center)

            ' Dämmung einfügen 
            Daemmung_einfuegen(psi, Punkt(14), Punkt(15), Punkt(13), Punkt(16))

            ' Dipbabdichtung einfügen 
            Daemmung_einfuegen(psi, Punkt(21), Punkt(22), Punkt(24), Punkt(23))

            ' Kerndämmung einfügen 
            Daemmung_einfuegen(psi, Punkt(17), Punkt(18), Punkt(20), Punkt(19))

            ' Deckenputz einfügen 
            Daemmung_einfuegen(psi, Punkt(5), Punkt(6), Punkt(8), Punkt(7))

            ' Bekiesung einfügen 
            Daemmung_einfuegen(psi, Punkt(53), Punkt(54), Punkt(56), Punkt(55))

            'Ansicht an Zeichnungsgröße anpassen
            psi.ZoomAll()

            ' Hands the new view's parent to the application as the active MDI child.
            CyCore.Application.OnMdiChildActivate(psi.ParentView)

            ' The form closes only after the model is complete.
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Detail 62 passes its template number to Vorlage_Vorschau.
    ''' </summary>
    Private Sub Detail_62_Setzen()
        Vorlage_Vorschau(62)
    End Sub

    Private Sub Detail_62_Vorschau()
        ' The path is written with backslashes and converted to the platform separator.
        ' Image.FromFile throws if the file is missing and keeps the file open until the image is
        ' disposed.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_62.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_62_Abmessungen()

    End Sub

#End Region

#End Region

End Class
