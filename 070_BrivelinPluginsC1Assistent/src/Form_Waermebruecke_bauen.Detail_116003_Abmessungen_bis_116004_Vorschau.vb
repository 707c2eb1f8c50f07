' Builds a two-dimensional thermal model of a floor-to-wall junction for detail 116003, and
' prepares the input form and preview picture for detail 116004. Detail_116003_Bauen reads the
' calculation mode and calls Detail_116003_Abmessungen, which fills the shared Punkt and
' Wirkungslaenge arrays from the thickness text boxes. It then turns those points into heat areas,
' boundaries, U-value sections, dimension chains, text and flags in a new PsiTherm view, and
' closes the form. Detail_116004_Setzen fills the material selectors and thickness ranges and
' hands the detail number to Vorlage_Vorschau. Detail_116004_Vorschau loads the matching picture.
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    Private Sub Detail_116003_Abmessungen()
        '****************************************************' 
        Dim Breite_Material_1 As Double = CSng(Dicke_Material_1.Text)
        Dim Breite_Material_2 As Double = CSng(Dicke_Material_2.Text)
        Dim Breite_Material_3 As Double = CSng(Dicke_Material_3.Text)
        Dim Breite_Material_4 As Double = CSng(Dicke_Material_4.Text)
        Dim Breite_Material_5 As Double = CSng(Dicke_Material_5.Text)
        Dim Breite_Material_6 As Double = CSng(Dicke_Material_6.Text)
        Dim Breite_Material_7 As Double = CSng(Dicke_Material_7.Text)

        Dim Breite_Zeichnung As Double
        ' Makes the drawing three times the total thickness of wall layers 4 to 7, but at least 1.
        ' For example, 0.2+0.01+0.1+0.015 = 0.325, and 0.975 is not over 1, so the width is 1. A
        ' total of 0.7 gives 2.1.
        If (Breite_Material_4 + Breite_Material_5 + Breite_Material_6 + Breite_Material_7) * 3 > 1 Then
            Breite_Zeichnung = (Breite_Material_4 + Breite_Material_5 + Breite_Material_6 + Breite_Material_7) * 3
        Else
            Breite_Zeichnung = 1
        End If

        ' ReDim without Preserve throws away every point from an earlier run. Indices that are
        ' never assigned stay Nothing, and index 0 of Wirkungslaenge is never used.
        ReDim Punkt(200)
        ReDim Wirkungslaenge(2)
        '****************************************************' 
        Punkt(1) = New CyMath.Vector2(-0, -0)
        Punkt(2) = New CyMath.Vector2(-0, -Breite_Material_1 - Breite_Material_2)
        Punkt(3) = New CyMath.Vector2(Breite_Zeichnung, -0)
        Punkt(4) = New CyMath.Vector2(Breite_Zeichnung, -Breite_Material_1 - Breite_Material_2)

        ' Points 5 to 8 lie 0.02 right of the wall face, splitting off a narrow strip that spans
        ' layers 1 and 2 next to the wall.
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, -Breite_Material_1)
        ' Points 7 and 10 sit at half the depth of layer 2, where that layer's region is split
        ' into two halves further down.
        Punkt(7) = New CyMath.Vector2(0.02, -Breite_Material_1 - Breite_Material_2 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, -Breite_Material_1 - Breite_Material_2)
        Punkt(9) = New CyMath.Vector2(Breite_Zeichnung, -Breite_Material_1)
        Punkt(10) = New CyMath.Vector2(Breite_Zeichnung, -Breite_Material_1 - Breite_Material_2 / 2)

        ' Each group of four is one wall-layer rectangle from the underside of layer 2 up to the
        ' top of the drawing. Group 35 is layer 4, 40 is layer 5, 30 is layer 6 and 20 is layer 7,
        ' each one further left.
        Punkt(20) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6, -Breite_Material_1 - Breite_Material_2)
        Punkt(21) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7, -Breite_Material_1 - Breite_Material_2)
        Punkt(22) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7, Breite_Zeichnung)
        Punkt(23) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6, Breite_Zeichnung)

        Punkt(30) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5, -Breite_Material_1 - Breite_Material_2)
        Punkt(31) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6, -Breite_Material_1 - Breite_Material_2)
        Punkt(32) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6, Breite_Zeichnung)
        Punkt(33) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5, Breite_Zeichnung)

        Punkt(35) = New CyMath.Vector2(-0, -Breite_Material_1 - Breite_Material_2)
        Punkt(36) = New CyMath.Vector2(-Breite_Material_4, -Breite_Material_1 - Breite_Material_2)
        Punkt(37) = New CyMath.Vector2(-Breite_Material_4, Breite_Zeichnung)
        Punkt(38) = New CyMath.Vector2(-0, Breite_Zeichnung)

        Punkt(40) = New CyMath.Vector2(-Breite_Material_4, -Breite_Material_1 - Breite_Material_2)
        Punkt(41) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5, -Breite_Material_1 - Breite_Material_2)
        Punkt(42) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5, Breite_Zeichnung)
        Punkt(43) = New CyMath.Vector2(-Breite_Material_4, Breite_Zeichnung)

        ' Punkt(50) and Punkt(51) reuse the vectors of Punkt(4) and Punkt(2). Punkt(52) has the
        ' same coordinates as Punkt(21).
        Punkt(50) = Punkt(4)
        Punkt(51) = Punkt(2)
        Punkt(52) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7, -Breite_Material_1 - Breite_Material_2)
        ' The block under the wall reaches 0.05 past the outer face and 0.8 below layer 3. With
        ' layers 1, 2 and 3 at 0.05, 0.05 and 0.02, Punkt(54).y is -0.92.
        Punkt(53) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7 - 0.05, -Breite_Material_1 - Breite_Material_2 - 0.05)
        Punkt(54) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7 - 0.05, -Breite_Material_1 - Breite_Material_2 - Breite_Material_3 - 0.8)
        Punkt(55) = New CyMath.Vector2(-0, -Breite_Material_1 - Breite_Material_2 - Breite_Material_3 - 0.8)
        Punkt(56) = New CyMath.Vector2(+0.05, -Breite_Material_1 - Breite_Material_2 - Breite_Material_3 - 0.8)
        ' Points 57 and 58 cut a 0.1 by 0.1 diagonal where the 0.05-wide strip below the floor
        ' meets the underside of layer 3.
        Punkt(57) = New CyMath.Vector2(+0.05, -Breite_Material_1 - Breite_Material_2 - Breite_Material_3 - 0.1)
        Punkt(58) = New CyMath.Vector2(+0.05 + 0.1, -Breite_Material_1 - Breite_Material_2 - Breite_Material_3)
        Punkt(59) = New CyMath.Vector2(Breite_Zeichnung, -Breite_Material_1 - Breite_Material_2 - Breite_Material_3)

        ' Points 100 to 103 are the mid-height line across the wall and the mid-width line through
        ' floor layers 1 and 2, used for the U-value sections.
        Punkt(100) = New CyMath.Vector2(-0, Breite_Zeichnung / 2)
        Punkt(101) = New CyMath.Vector2(-Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7, Breite_Zeichnung / 2)
        Punkt(102) = New CyMath.Vector2(Breite_Zeichnung / 2, -0)
        Punkt(103) = New CyMath.Vector2(Breite_Zeichnung / 2, -Breite_Material_1 - Breite_Material_2)
        Punkt(110) = New CyMath.Vector2(Breite_Zeichnung / 2, Breite_Zeichnung / 2)
        ' The title point is centred between the outer wall face and the right edge, 0.3 above the
        ' top of the drawing.
        Punkt(111) = New CyMath.Vector2((Punkt(22).x + Punkt(50).x) / 2, Punkt(22).y + 0.3)

        ' Points 120 to 123 give one vertical segment along the outer wall face, from the
        ' underside of layer 2 to the top, and one horizontal segment at the bottom depth, from
        ' the outer face to the right edge.
        Punkt(120) = New CyMath.Vector2(Punkt(22).x, Punkt(21).y)
        Punkt(121) = New CyMath.Vector2(Punkt(22).x, Punkt(22).y)
        Punkt(122) = New CyMath.Vector2(Punkt(21).x, Punkt(54).y)
        Punkt(123) = New CyMath.Vector2(Punkt(50).x, Punkt(54).y)


        ' Flag anchors sit at the mid-depth of floor layers 1 to 3, with end points 0.2 above the
        ' top. Their x offsets step by 0.08, so the flags do not overlap.
        Punkt(140) = New CyMath.Vector2(Breite_Zeichnung / 2 + 0.1, Punkt(3).y - Breite_Material_1 / 2)
        Punkt(141) = New CyMath.Vector2(Breite_Zeichnung / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(142) = New CyMath.Vector2(Breite_Zeichnung / 2 + 0.18, Punkt(3).y - Breite_Material_1 - Breite_Material_2 / 2)
        Punkt(143) = New CyMath.Vector2(Breite_Zeichnung / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(144) = New CyMath.Vector2(Breite_Zeichnung / 2 + 0.26, Punkt(3).y - Breite_Material_1 - Breite_Material_2 - Breite_Material_3 / 2)
        Punkt(145) = New CyMath.Vector2(Breite_Zeichnung / 2 + 0.26, Punkt(3).y + 0.2)

        ' Wall-layer flag anchors sit at the middle of layers 4 to 7, each 0.08 higher than the
        ' one before.
        Punkt(148) = New CyMath.Vector2(Punkt(38).x - Breite_Material_4 / 2, Breite_Zeichnung / 2 + 0.1)
        Punkt(149) = New CyMath.Vector2(Punkt(38).x + 0.1, Breite_Zeichnung / 2 + 0.1)
        Punkt(150) = New CyMath.Vector2(Punkt(38).x - Breite_Material_4 - Breite_Material_5 / 2, Breite_Zeichnung / 2 + 0.18)
        Punkt(151) = New CyMath.Vector2(Punkt(38).x + 0.1, Breite_Zeichnung / 2 + 0.18)
        Punkt(152) = New CyMath.Vector2(Punkt(38).x - Breite_Material_4 - Breite_Material_5 - Breite_Material_6 / 2, Breite_Zeichnung / 2 + 0.26)
        Punkt(153) = New CyMath.Vector2(Punkt(38).x + 0.1, Breite_Zeichnung / 2 + 0.26)
        Punkt(154) = New CyMath.Vector2(Punkt(38).x - Breite_Material_4 - Breite_Material_5 - Breite_Material_6 - Breite_Material_7 / 2, Breite_Zeichnung / 2 + 0.34)
        Punkt(155) = New CyMath.Vector2(Punkt(38).x + 0.1, Breite_Zeichnung / 2 + 0.34)


        ' The effective lengths come from the two dimension segments. With a width of 1 and layers
        ' 1 and 2 at 0.05, segment 120 to 121 spans 1.1. With wall layers totalling 0.325, segment
        ' 122 to 123 spans 1.325.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(120), Punkt(121))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(122), Punkt(123))
        '****************************************************'
    End Sub

    Private Sub Detail_116003_Bauen()
        Try
            ' The item data of the selected entry, not its index, picks the calculation mode used
            ' in both Select and If below.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' This call must come first, because every Punkt and Wirkungslaenge read below is
            ' filled here.
            Detail_116003_Abmessungen()

            '****************************************************'
            Dim View As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView

            ' If no view is created, the sub returns silently and the form stays open.
            Dim detail As Brivelin.PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20.0)
            If detail Is Nothing Then Exit Sub
            '****************************************************'

            Dim Material_1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material_2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_4 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_5 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_6 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_7 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_8 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            ' Material_9 comes from selector slot 0, which Detail_116004_Setzen does not
            ' initialise; the other slots are read from index 1 upward.
            Dim Material_9 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial

            Dim Poly2_Material_1 As New CyMath.Geo2D.Poly2
            With Poly2_Material_1
                .AddPoint(Punkt(5))
                .AddPoint(Punkt(6))
                .AddPoint(Punkt(9))
                .AddPoint(Punkt(3))
            End With
            ' Layer 1 from x = 0.02 to the right edge; the strip left of 0.02 is handled
            ' separately.
            detail.CreateHeatArea(Poly2_Material_1, Material_1, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            ' The 0.02-wide strip against the wall spans the full depth of layers 1 and 2.
            Dim Poly2_Material_2 As New CyMath.Geo2D.Poly2
            With Poly2_Material_2
                .AddPoint(Punkt(1))
                .AddPoint(Punkt(2))
                .AddPoint(Punkt(8))
                .AddPoint(Punkt(5))
            End With
            detail.CreateHeatArea(Poly2_Material_2, Material_2, False, PlugIns.PsiTherm.eMeshDensity.Sparse, False)
            ' Daemmung_einfuegen gets three corner points of the region just created.
            Daemmung_einfuegen(detail, Punkt(1), Punkt(2), Punkt(5))

            Dim Poly2_Material_3 As New CyMath.Geo2D.Poly2
            With Poly2_Material_3
                .AddPoint(Punkt(6))
                .AddPoint(Punkt(8))
                .AddPoint(Punkt(4))
                .AddPoint(Punkt(9))
            End With
            ' Layer 2, from x = 0.02 to the right edge.
            detail.CreateHeatArea(Poly2_Material_3, Material_3, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)
            ' Layer 2 gets two Daemmung_einfuegen calls, one for its lower half and one for its
            ' upper half, split at points 7 and 10.
            Daemmung_einfuegen(detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(detail, Punkt(7), Punkt(10), Punkt(9))

            Dim Poly2_Material_4 As New CyMath.Geo2D.Poly2
            With Poly2_Material_4
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(52))
                .AddPoint(Punkt(53))
                .AddPoint(Punkt(54))
                .AddPoint(Punkt(55))
            End With
            ' The block beneath the wall, bounded by points 51 to 55, is the only region with five
            ' corners.
            detail.CreateHeatArea(Poly2_Material_4, Material_4, False, PlugIns.PsiTherm.eMeshDensity.Dense, False)

            Dim Poly2_Material_9 As New CyMath.Geo2D.Poly2
            With Poly2_Material_9
                .AddPoint(Punkt(50))
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(55))
                .AddPoint(Punkt(56))
                .AddPoint(Punkt(57))
                .AddPoint(Punkt(58))
                .AddPoint(Punkt(59))
            End With
            ' Layer 3 plus the strip and diagonal beneath it. This is the only heat area created
            ' with the third argument True.
            detail.CreateHeatArea(Poly2_Material_9, Material_9, True, PlugIns.PsiTherm.eMeshDensity.Dense, False)

            Dim Poly2_Material_5 As New CyMath.Geo2D.Poly2
            With Poly2_Material_5
                .AddPoint(Punkt(30))
                .AddPoint(Punkt(31))
                .AddPoint(Punkt(32))
                .AddPoint(Punkt(33))
            End With
            ' The region variable numbers do not match the materials passed. Layer 6 (points 30 to
            ' 33) takes Material_7, from selector slot 6.
            detail.CreateHeatArea(Poly2_Material_5, Material_7, False, PlugIns.PsiTherm.eMeshDensity.Sparse, False)

            Dim Poly2_Material_7 As New CyMath.Geo2D.Poly2
            With Poly2_Material_7
                .AddPoint(Punkt(35))
                .AddPoint(Punkt(36))
                .AddPoint(Punkt(37))
                .AddPoint(Punkt(38))
            End With
            ' Layer 4, next to the origin, takes Material_5 from selector slot 4.
            detail.CreateHeatArea(Poly2_Material_7, Material_5, False, PlugIns.PsiTherm.eMeshDensity.Sparse, False)

            Dim Poly2_Material_6 As New CyMath.Geo2D.Poly2
            With Poly2_Material_6
                .AddPoint(Punkt(20))
                .AddPoint(Punkt(21))
                .AddPoint(Punkt(22))
                .AddPoint(Punkt(23))
            End With
            ' Layer 7, the outermost, takes Material_8 from selector slot 7.
            detail.CreateHeatArea(Poly2_Material_6, Material_8, False, PlugIns.PsiTherm.eMeshDensity.Dense, False)

            Dim Poly2_Material_8 As New CyMath.Geo2D.Poly2
            With Poly2_Material_8
                .AddPoint(Punkt(40))
                .AddPoint(Punkt(41))
                .AddPoint(Punkt(42))
                .AddPoint(Punkt(43))
            End With
            ' Layer 5 takes Material_6 from selector slot 5 and is the only wall layer given a
            ' Daemmung_einfuegen call.
            detail.CreateHeatArea(Poly2_Material_8, Material_6, False, PlugIns.PsiTherm.eMeshDensity.Dense, False)
            Daemmung_einfuegen(detail, Punkt(40), Punkt(43), Punkt(41))

            '****************************************************' 
            'Opake Hülle
            Dim Poly2_Boundary_1 As New CyMath.Geo2D.Poly2
            ' The outside boundary runs from the bottom of the block under the wall, around the
            ' 0.05 offset, and up the outer wall face to the top of the drawing.
            With Poly2_Boundary_1
                .AddPoint(Punkt(54))
                .AddPoint(Punkt(53))
                .AddPoint(Punkt(52))
                .AddPoint(Punkt(22))
            End With
            detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Poly2_Boundary_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Poly2_Boundary_2 As New CyMath.Geo2D.Poly2
            With Poly2_Boundary_2
                ' The inside boundaries are the wall face from the top down to the origin, and
                ' then the upper surface of layer 1 to the right edge.
                .AddPoint(Punkt(38))
                .AddPoint(Punkt(1))
            End With
            detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Poly2_Boundary_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Poly2_Boundary_3 As New CyMath.Geo2D.Poly2
            With Poly2_Boundary_3
                .AddPoint(Punkt(1))
                .AddPoint(Punkt(3))
            End With
            detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Poly2_Boundary_3, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Dim Poly2_Boundary_4 As New CyMath.Geo2D.Poly2
            With Poly2_Boundary_4
                ' The contact boundary runs along the bottom of the block, up the line x = 0 to
                ' the underside of layer 2, and across to the right edge.
                .AddPoint(Punkt(54))
                .AddPoint(Punkt(55))
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(50))
            End With
            detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Contact, Poly2_Boundary_4, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)
            '****************************************************'

            detail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1)
            ' U1 spans the wall at mid-height and U2 spans floor layers 1 and 2 at mid-width, each
            ' with its effective length and its own last argument (1 and 0.6).
            detail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6)

            'Berechnungsart setzen
            Select Case Berechnungsart
                ' Modes 0 and 1 both select a temperature calculation. Any value other than 0, 1
                ' or 2 leaves the view's calculation type unchanged.
                Case 0, 1
                    detail.CalculationType = PlugIns.PsiTherm.eCalculationType.Temperature
                Case 2
                    detail.CalculationType = PlugIns.PsiTherm.eCalculationType.PsiSL
            End Select


            '****************************************************'
            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then
                ' Dimension chains are drawn only in modes 0 and 1, offset 0.3 to either side of
                ' their segments.
                Masskette_einfuegen(detail, Punkt(120), Punkt(121), -0.3, "AAW")
                Masskette_einfuegen(detail, Punkt(122), Punkt(123), +0.3, "Abf")
            End If

            ' One label is centred in the floor area and the title is centred above the drawing.
            Text_einfuegen(detail, Punkt(110), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(detail, Punkt(111), My.Resources.Name_Auswahl_116_003, CyGUI.Drawing.HAlignment.Center)

            If Beschriftung = True Then
                ' Flags 1 to 3 mark floor layers 1 to 3 and use "SN"; flags 4 to 7 mark wall
                ' layers 4 to 7 and use "WO".
                Fahne_einfuegen(detail, Punkt(140), Punkt(141), "1", "SN")
                Fahne_einfuegen(detail, Punkt(142), Punkt(143), "2", "SN")
                Fahne_einfuegen(detail, Punkt(144), Punkt(145), "3", "SN")

                Fahne_einfuegen(detail, Punkt(148), Punkt(149), "4", "WO")
                Fahne_einfuegen(detail, Punkt(150), Punkt(151), "5", "WO")
                Fahne_einfuegen(detail, Punkt(152), Punkt(153), "6", "WO")
                Fahne_einfuegen(detail, Punkt(154), Punkt(155), "7", "WO")
            End If

            ' Me.Close is reached only when every step succeeds.
            detail.ZoomAll()
            Torvolio.CyCore.Application.OnMdiChildActivate(detail.ParentView)
            Me.Close()

        Catch ex As Exception
            ' After an exception the form stays open, and a partly built view may remain.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try


    End Sub


    Private Sub Detail_116004_Setzen()
        Dim Anzahl_Material As Integer
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' Detail_116004_Setzen sets up the form for detail 116004 and must run before the form is
        ' used to build it.
        Berechungsart_Setzen(1, False, False, False, True, False, False)

        ' Eight selectors and eight thickness inputs are enabled for this detail.
        Anzahl_Material = 8
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Each selector gets its default material by looking up the material name in the material
        ' database.
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        ' Slots 5 and 7 both default to the same plaster material.
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)


        ' Only slots 1 to 8 are initialised, so slot 0 and array slots 9 and 10 are left
        ' untouched.
        For i As Integer = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In every call the first value lies between the second and the third.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.02, 0.01, 0.05)
        Materialdicke_4_setzen(0.2, 0.1, 0.3)
        Materialdicke_5_setzen(0.01, 0.002, 0.05)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.24, 0.15, 0.6)
 
        ' The detail number is passed on so that the preview shown matches this detail.
        Vorlage_Vorschau(116004)

    End Sub

    Private Sub Detail_116004_Vorschau()
        ' Backslashes in the path are replaced with the platform's separator. Image.FromFile
        ' throws if the picture is missing from the PlugIns\C1Assistent folder under the
        ' application directory.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116004.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

End Class
