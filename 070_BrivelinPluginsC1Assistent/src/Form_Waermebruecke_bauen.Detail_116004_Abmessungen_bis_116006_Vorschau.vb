' Builds one thermal-bridge model, detail 116004, from the form's inputs, and prepares detail
' 116006 (selectors, thicknesses and preview picture). Detail_116004_Abmessungen reads eight layer
' thicknesses from the text boxes and fills the shared arrays Punkt and Wirkungslaenge with
' coordinates. Detail_116004_Bauen calls it first, then reads those fixed point indices to turn
' them into material areas, boundary edges, a U-value section, a dimension chain and labels in a
' new detail view. Because Bauen only reads the points, any index renamed or moved in the geometry
' routine must be changed in both methods.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports Brivelin

Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Verwendete Variablen"

    'Beschriftung

    'Material

    'Randbedingungen

    'Abmessungen
#End Region

#Region "Details"
    ''' <summary>
    ''' Converts each thickness text with CSng, so values are rounded to single precision before
    ''' widening to Double, and text that is blank or not a number throws InvalidCastException. When
    ''' called from Detail_116004_Bauen, that exception lands in its Catch block.
    ''' </summary>
    Private Sub Detail_116004_Abmessungen()
        'Abmessungen lesen
        Dim d1 As Double = CSng(Dicke_Material_1.Text)
        Dim d2 As Double = CSng(Dicke_Material_2.Text)
        Dim d3 As Double = CSng(Dicke_Material_3.Text)
        Dim d4 As Double = CSng(Dicke_Material_4.Text)
        Dim d5 As Double = CSng(Dicke_Material_5.Text)
        Dim d6 As Double = CSng(Dicke_Material_6.Text)
        Dim d7 As Double = CSng(Dicke_Material_7.Text)
        Dim d8 As Double = CSng(Dicke_Material_8.Text)


        Dim breite As Double
        ' The model's extent is three times the total thickness of layers 5 to 8, with a floor of
        ' 1. For example, 0.015 + 0.24 + 0.1 + 0.015 = 0.37 gives 1.11, while a sum of 0.3 gives
        ' 0.9 and so falls back to 1.
        If (d5 + d6 + d7 + d8) * 3 > 1 Then
            breite = (d5 + d6 + d7 + d8) * 3
        Else
            breite = 1
        End If


        'Hier wird die Array welches die Punkte enthält erstellt

        ReDim Punkt(300)
        ' Both shared arrays are recreated empty on every call, so no point survives from an
        ' earlier build. Only Wirkungslaenge(1) is filled here.
        ReDim Wirkungslaenge(2)

        'Polygonpunkte mit Koordinaten

        Punkt(1) = New Vector2(0, 0)
        ' Layers 1 to 3 are stacked downward from y = 0, and layers 5 to 8 run to the left from x
        ' = 0 into negative x. Layer 4 lies below layer 3. The same thickness sums are recomputed
        ' for every corner, so neighbouring polygons share edges exactly.
        Punkt(2) = New Vector2(0, 0 - d1 - d2)
        Punkt(3) = New Vector2(breite, 0)
        Punkt(4) = New Vector2(breite, 0 - d1 - d2)

        ' x = 0.02 splits off a narrow strip at the left of layers 1 and 2. That strip becomes its
        ' own area (a2), and layers 1 and 2 start at x = 0.02 instead of 0.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - d1)
        ' Points 7 and 10 sit at the mid-depth of layer 2 on the left and right sides. They are
        ' used only as arguments to Daemmung_einfuegen.
        Punkt(7) = New Vector2(0.02, 0 - d1 - d2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - d1 - d2)
        Punkt(9) = New Vector2(breite, 0 - d1)
        Punkt(10) = New Vector2(breite, 0 - d1 - d2 / 2)
        Punkt(11) = New Vector2(breite, 0 - d1 - d2)

        ' Layer 3 runs the full width from x = 0 to breite. Its top corners repeat the bottom of
        ' layer 2.
        Punkt(12) = New Vector2(0, 0 - d1 - d2)
        Punkt(13) = New Vector2(0, 0 - d1 - d2 - d3)
        Punkt(14) = New Vector2(breite, 0 - d1 - d2 - d3)

        ' Columns for layers 5 to 8 rise from the underside of layer 3 up to y = breite. Each
        ' group of four corners is one rectangle, and each group starts where the previous one
        ' ended.
        Punkt(20) = New Vector2(0, 0 - d1 - d2 - d3)
        Punkt(21) = New Vector2(0 - d5, 0 - d1 - d2 - d3)
        Punkt(22) = New Vector2(0 - d5, breite)
        Punkt(23) = New Vector2(0, breite)

        Punkt(30) = New Vector2(0 - d5, 0 - d1 - d2 - d3)
        Punkt(31) = New Vector2(0 - d5 - d6, 0 - d1 - d2 - d3)
        Punkt(32) = New Vector2(0 - d5 - d6, breite)
        Punkt(33) = New Vector2(0 - d5, breite)

        Punkt(40) = New Vector2(0 - d5 - d6, 0 - d1 - d2 - d3)
        Punkt(41) = New Vector2(0 - d5 - d6 - d7, 0 - d1 - d2 - d3)
        Punkt(42) = New Vector2(0 - d5 - d6 - d7, breite)
        Punkt(43) = New Vector2(0 - d5 - d6, breite)

        Punkt(50) = New Vector2(0 - d5 - d6 - d7, 0 - d1 - d2 - d3)
        Punkt(51) = New Vector2(0 - d5 - d6 - d7 - d8, 0 - d1 - d2 - d3)
        Punkt(52) = New Vector2(0 - d5 - d6 - d7 - d8, breite)
        Punkt(53) = New Vector2(0 - d5 - d6 - d7, breite)

        ' The layer 4 band runs from x = breite leftward only to the middle of the layer 8 column.
        Punkt(100) = New Vector2(breite, 0 - d1 - d2 - d3)
        Punkt(101) = New Vector2(0 - d5 - d6 - d7 - d8 / 2, 0 - d1 - d2 - d3)
        Punkt(102) = New Vector2(0 - d5 - d6 - d7 - d8 / 2, 0 - d1 - d2 - d3 - d4)
        Punkt(103) = New Vector2(breite, 0 - d1 - d2 - d3 - d4)

        ' The remaining half of the layer 8 column inside the layer 4 band is its own rectangle
        ' (a10).
        Punkt(110) = New Vector2(0 - d5 - d6 - d7 - d8 / 2, 0 - d1 - d2 - d3)
        Punkt(111) = New Vector2(0 - d5 - d6 - d7 - d8, 0 - d1 - d2 - d3)
        Punkt(112) = New Vector2(0 - d5 - d6 - d7 - d8, 0 - d1 - d2 - d3 - d4)
        Punkt(113) = New Vector2(0 - d5 - d6 - d7 - d8 / 2, 0 - d1 - d2 - d3 - d4)

        ' Columns for layers 5 to 8 below layer 4 mirror the upper ones and extend a further
        ' breite downward.
        Punkt(150) = New Vector2(0, 0 - d1 - d2 - d3 - d4)
        Punkt(151) = New Vector2(0 - d5, 0 - d1 - d2 - d3 - d4)
        Punkt(152) = New Vector2(0 - d5, 0 - d1 - d2 - d3 - d4 - breite)
        Punkt(153) = New Vector2(0, 0 - d1 - d2 - d3 - d4 - breite)

        Punkt(160) = New Vector2(0 - d5, 0 - d1 - d2 - d3 - d4)
        Punkt(161) = New Vector2(0 - d5 - d6, 0 - d1 - d2 - d3 - d4)
        Punkt(162) = New Vector2(0 - d5 - d6, 0 - d1 - d2 - d3 - d4 - breite)
        Punkt(163) = New Vector2(0 - d5, 0 - d1 - d2 - d3 - d4 - breite)

        Punkt(170) = New Vector2(0 - d5 - d6, 0 - d1 - d2 - d3 - d4)
        Punkt(171) = New Vector2(0 - d5 - d6 - d7, 0 - d1 - d2 - d3 - d4)
        Punkt(172) = New Vector2(0 - d5 - d6 - d7, 0 - d1 - d2 - d3 - d4 - breite)
        Punkt(173) = New Vector2(0 - d5 - d6, 0 - d1 - d2 - d3 - d4 - breite)

        Punkt(180) = New Vector2(0 - d5 - d6 - d7, 0 - d1 - d2 - d3 - d4)
        Punkt(181) = New Vector2(0 - d5 - d6 - d7 - d8, 0 - d1 - d2 - d3 - d4)
        Punkt(182) = New Vector2(0 - d5 - d6 - d7 - d8, 0 - d1 - d2 - d3 - d4 - breite)
        Punkt(183) = New Vector2(0 - d5 - d6 - d7, 0 - d1 - d2 - d3 - d4 - breite)

        ' Points 200 and 201 span the upper wall horizontally at mid-height. Points 210 and 211
        ' lie inside the region above and the region below.
        Punkt(200) = New Vector2(0, breite / 2)
        Punkt(201) = New Vector2(0 - d5 - d6 - d7 - d8, breite / 2)
        Punkt(210) = New Vector2(breite / 2, breite / 2)
        Punkt(211) = New Vector2(breite / 2, 0 - d1 - d2 - d3 - d4 - breite / 2)
        ' The title point is centred between the outer face and x = breite, 0.3 above the top of
        ' the wall.
        Punkt(212) = New Vector2((Punkt(52).x + Punkt(3).x) / 2, Punkt(52).y + 0.3)

        ' These endpoints run along the whole outer face, from the bottom of the lower columns to
        ' the top of the upper ones.
        Punkt(220) = New Vector2(Punkt(182).x, Punkt(182).y)
        Punkt(221) = New Vector2(Punkt(182).x, Punkt(52).y)

        ' Each pair is a marker at mid-depth of layers 1 to 4 and an end 0.2 above y = 0. The x
        ' positions are staggered by 0.08 so the flags do not overlap. Punkt(3).y is 0.
        Punkt(240) = New Vector2(breite / 2 + 0.1, Punkt(3).y - (d1) / 2)
        Punkt(241) = New Vector2(breite / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(breite / 2 + 0.18, Punkt(3).y - d1 - d2 / 2)
        Punkt(243) = New Vector2(breite / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(breite / 2 + 0.26, Punkt(3).y - d1 - d2 - d3 / 2)
        Punkt(245) = New Vector2(breite / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(246) = New Vector2(breite / 2 + 0.34, Punkt(3).y - d1 - d2 - d3 - d4 / 2)
        Punkt(247) = New Vector2(breite / 2 + 0.34, Punkt(3).y + 0.2)
        ' The same stagger is applied to the mid-width of columns 5 to 8, with the ends at x = 0.1
        ' inside the heated side.
        Punkt(248) = New Vector2(Punkt(1).x - (d5) / 2, breite / 2 + 0.1)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, breite / 2 + 0.1)
        Punkt(250) = New Vector2(Punkt(1).x - d5 - d6 / 2, breite / 2 + 0.18)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, breite / 2 + 0.18)
        Punkt(252) = New Vector2(Punkt(1).x - d5 - d6 - d7 / 2, breite / 2 + 0.26)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, breite / 2 + 0.26)
        Punkt(254) = New Vector2(Punkt(1).x - d5 - d6 - d7 - d8 / 2, breite / 2 + 0.34)
        Punkt(255) = New Vector2(Punkt(1).x + 0.1, breite / 2 + 0.34)

        ' The total height of the model is the upper column height plus all four horizontal layers
        ' plus the lower column height. For example, breite 1.11 with d1..d4 = 0.05, 0.05, 0.2,
        ' 0.01 gives 1.11 + 0.31 + 1.11 = 2.53.
        Wirkungslaenge(1) = breite + d1 + d2 + d3 + d4 + breite

    End Sub

    ''' <summary>
    ''' Creates the detail view and feeds it polygons built from Punkt. On success it activates the
    ''' view and closes the form; any exception is shown in a message box and the form stays open.
    ''' </summary>
    Private Sub Detail_116004_Bauen()
        Try

            ' The calculation type comes from the item data of the selected entry, not from its
            ' list position.
            Dim berechnugsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)


            ' This call must run before any Punkt index is read below, because it recreates and
            ' fills the array.
            Detail_116004_Abmessungen()


            Dim activeView As CyCore.IView = CyCore.Application.ActiveView
            Dim detailElement As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(activeView, 20) 'Hier wird die details element deklariert, es wird durch diese variable angesprochen
            Dim testMaterial As Torvolio.CaltaRa.Materials.IAECMaterial

            ' A failed creation returns silently, without a message and without closing the form.
            If detailElement Is Nothing Then Exit Sub '-> Exit Sub im fall das etwas falsch gelaufen ist

            ' Selector n supplies the material for layer n, except selector 2, which feeds the
            ' strip area a2 and layer 2 alike.
            testMaterial = Auswahl_Material(1).AecMaterial
            Dim estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim stahlbeton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim ungenutzt As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim putz_aussen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim putz_innen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim mauerwerk_aussen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim beton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim mauerwerk_innen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial


            'Polygon bestimmen und Materialbereiche einfügen
            'Hier werden die Materialbereiche an die Schnittdatei weitergegeben


            Dim a1 As New Poly2
            a1.AddPoint(Punkt(5))
            a1.AddPoint(Punkt(6))
            a1.AddPoint(Punkt(9))
            a1.AddPoint(Punkt(3))
            ' Layer 1 to the right of the strip uses a fine mesh.
            detailElement.CreateHeatArea(a1, testMaterial, False, eMeshDensity.Fine, False)

            Dim a2 As New Poly2
            a2.AddPoint(Punkt(1))
            a2.AddPoint(Punkt(2))
            a2.AddPoint(Punkt(8))
            a2.AddPoint(Punkt(5))
            ' This area is the 0.02-wide strip through the full depth of layers 1 and 2.
            detailElement.CreateHeatArea(a2, estrich, False, eMeshDensity.Medium, False)
            ' Each Daemmung_einfuegen call receives three corner or mid points of the area just
            ' created.
            Daemmung_einfuegen(detailElement, Punkt(1), Punkt(2), Punkt(5))

            Dim a3 As New Poly2
            a3.AddPoint(Punkt(6))
            a3.AddPoint(Punkt(8))
            a3.AddPoint(Punkt(4))
            a3.AddPoint(Punkt(9))
            detailElement.CreateHeatArea(a3, stahlbeton, False, eMeshDensity.Fine, False)
            Daemmung_einfuegen(detailElement, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(detailElement, Punkt(7), Punkt(10), Punkt(9))

            Dim a4 As New Poly2
            a4.AddPoint(Punkt(11))
            a4.AddPoint(Punkt(12))
            a4.AddPoint(Punkt(13))
            a4.AddPoint(Punkt(14))
            ' Layer 3 runs across the full width, from the wall face at x = 0 to breite.
            detailElement.CreateHeatArea(a4, daemmung, False, eMeshDensity.Medium, False)

            ' Areas a5 to a8 are the upper columns of layers 5 to 8. The masonry layers 6 and 8
            ' use the maximum mesh density.
            Dim a5 As New Poly2
            a5.AddPoint(Punkt(20))
            a5.AddPoint(Punkt(21))
            a5.AddPoint(Punkt(22))
            a5.AddPoint(Punkt(23))
            detailElement.CreateHeatArea(a5, putz_innen, False, eMeshDensity.Medium, False)

            Dim a6 As New Poly2
            a6.AddPoint(Punkt(30))
            a6.AddPoint(Punkt(31))
            a6.AddPoint(Punkt(32))
            a6.AddPoint(Punkt(33))
            detailElement.CreateHeatArea(a6, mauerwerk_aussen, False, eMeshDensity.Maximum, False)
            Daemmung_einfuegen(detailElement, Punkt(30), Punkt(33), Punkt(31))

            Dim a7 As New Poly2
            a7.AddPoint(Punkt(40))
            a7.AddPoint(Punkt(41))
            a7.AddPoint(Punkt(42))
            a7.AddPoint(Punkt(43))
            detailElement.CreateHeatArea(a7, beton, False, eMeshDensity.Medium, False)

            Dim a8 As New Poly2
            a8.AddPoint(Punkt(50))
            a8.AddPoint(Punkt(51))
            a8.AddPoint(Punkt(52))
            a8.AddPoint(Punkt(53))
            detailElement.CreateHeatArea(a8, mauerwerk_innen, False, eMeshDensity.Maximum, False)

            ' Layer 4 reaches into half of the layer 8 column. The other half (a10) takes selector
            ' 8's material with a fine mesh, so the column stays continuous through the band.
            Dim a9 As New Poly2
            a9.AddPoint(Punkt(100))
            a9.AddPoint(Punkt(101))
            a9.AddPoint(Punkt(102))
            a9.AddPoint(Punkt(103))
            detailElement.CreateHeatArea(a9, putz_aussen, False, eMeshDensity.Maximum, False)

            Dim a10 As New Poly2
            a10.AddPoint(Punkt(110))
            a10.AddPoint(Punkt(111))
            a10.AddPoint(Punkt(112))
            a10.AddPoint(Punkt(113))
            detailElement.CreateHeatArea(a10, mauerwerk_innen, False, eMeshDensity.Fine, False)

            ' Areas a11 to a14 repeat the upper column materials and mesh settings below layer 4.
            Dim a11 As New Poly2
            a11.AddPoint(Punkt(150))
            a11.AddPoint(Punkt(151))
            a11.AddPoint(Punkt(152))
            a11.AddPoint(Punkt(153))
            detailElement.CreateHeatArea(a11, putz_innen, False, eMeshDensity.Medium, False)

            Dim a12 As New Poly2
            a12.AddPoint(Punkt(160))
            a12.AddPoint(Punkt(161))
            a12.AddPoint(Punkt(162))
            a12.AddPoint(Punkt(163))
            detailElement.CreateHeatArea(a12, mauerwerk_aussen, False, eMeshDensity.Maximum, False)
            Daemmung_einfuegen(detailElement, Punkt(160), Punkt(163), Punkt(161))

            Dim a13 As New Poly2
            a13.AddPoint(Punkt(170))
            a13.AddPoint(Punkt(171))
            a13.AddPoint(Punkt(172))
            a13.AddPoint(Punkt(173))
            detailElement.CreateHeatArea(a13, beton, False, eMeshDensity.Medium, False)

            Dim a14 As New Poly2
            a14.AddPoint(Punkt(180))
            a14.AddPoint(Punkt(181))
            a14.AddPoint(Punkt(182))
            a14.AddPoint(Punkt(183))
            detailElement.CreateHeatArea(a14, mauerwerk_innen, False, eMeshDensity.Maximum, False)

            'Randbedingungen
            Dim a15 As New Poly2
            ' The single outside edge covers the entire outer face. That includes the part beside
            ' the layer 4 band, because both endpoints lie at x = -(d5+d6+d7+d8).
            a15.AddPoint(Punkt(182)) ' Aussenluft
            a15.AddPoint(Punkt(52))
            detailElement.CreateHeatBoundary(BoundaryType.outside, a15, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim a16 As New Poly2
            ' The four inside edges are the upper wall face, the top of layer 1, the underside of
            ' layer 4 and the lower wall face. All four share the same boundary settings.
            a16.AddPoint(Punkt(23))
            a16.AddPoint(Punkt(1))
            detailElement.CreateHeatBoundary(BoundaryType.inside, a16, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim a17 As New Poly2
            a17.AddPoint(Punkt(1))
            a17.AddPoint(Punkt(3))
            detailElement.CreateHeatBoundary(BoundaryType.inside, a17, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim a18 As New Poly2
            a18.AddPoint(Punkt(103))
            a18.AddPoint(Punkt(150))
            detailElement.CreateHeatBoundary(BoundaryType.inside, a18, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim a19 As New Poly2
            a19.AddPoint(Punkt(150))
            a19.AddPoint(Punkt(153))
            detailElement.CreateHeatBoundary(BoundaryType.inside, a19, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'U-Bereiche
            Dim b1 As Vector2 = Punkt(200)
            Dim b2 As Vector2 = Punkt(201)
            ' The U-value section cuts the upper wall between points 200 and 201, using the total
            ' height from Wirkungslaenge(1).
            detailElement.CreateUValueSection(b1, b2, "U1", Wirkungslaenge(1), 1)

            'Berechnungsart setzen
            Select Case berechnugsart
                ' Item data 0 and 1 both select internal temperature. Any value other than 0, 1 or
                ' 2 leaves the calculation type unchanged.
                Case 0, 1
                    detailElement.CalculationType = eCalculationType.InternalTemperature

                Case 2
                    detailElement.CalculationType = eCalculationType.SurfaceTemperature

            End Select

            'Masskette
            If berechnugsart >= 0 AndAlso berechnugsart <= 1 Then
                ' The dimension chain is drawn only for the internal-temperature types. It sits
                ' 0.3 away from the outer face.
                Masskette_einfuegen(detailElement, Punkt(220), Punkt(221), -0.3, "AAW")
            End If

            'Innenbereiche beschriften
            Text_einfuegen(detailElement, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(detailElement, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            ' The two heated-room labels and the detail title are all centred on their points.
            Text_einfuegen(detailElement, Punkt(212), My.Resources.Name_Auswahl_116_004, HAlignment.Center)

            'Punkte wenn gewünscht beschriften
            If Beschriftung = True Then
                ' Flags 1 to 4 mark layers 1 to 4 and use "SN"; flags 5 to 8 mark the wall columns
                ' and use "WO".
                Fahne_einfuegen(detailElement, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(detailElement, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(detailElement, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(detailElement, Punkt(246), Punkt(247), "4", "SN")
                Fahne_einfuegen(detailElement, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(detailElement, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(detailElement, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(detailElement, Punkt(254), Punkt(255), "8", "WO")
            End If


            ' Zooming and activating the new view happen before Close. An exception in either one
            ' skips Close and is reported by the Catch below.
            detailElement.ZoomAll()
            CyCore.Application.OnMdiChildActivate(detailElement.ParentView)
            Close()

        Catch ex As Exception
            ' The stack trace is appended to the message, separated by a slash.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 116006. It sets the calculation options, enables seven material
    ''' selectors and thickness inputs, preloads materials and thicknesses, and then shows the
    ''' preview.
    ''' </summary>
    Private Sub Detail_116006_Setzen()
        Dim MaterialEinstellung As Integer
        ' The array is sized 0 to 10 but only indices 1 to 7 are filled, matching
        ' MaterialEinstellung.
        Dim aecMaterial(10) As IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, True, False, False)

        MaterialEinstellung = 7
        Call Materialauswahl_aktivieren(MaterialEinstellung)
        Call Materialdicke_aktivieren(MaterialEinstellung)
        ' The comments name the intended material; the lookup itself uses the constant passed in.
        ' Putz is looked up twice, for indices 4 and 6.
        aecMaterial(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich) 'Estrich
        aecMaterial(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung) 'Daemmung
        aecMaterial(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton) 'Beton
        aecMaterial(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        aecMaterial(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        aecMaterial(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        aecMaterial(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)

        ' Selector i receives the material found for index i, so the order of the lookups above
        ' decides which selector gets which material.
        For i As Integer = 1 To MaterialEinstellung
            Auswahl_Material(i).InitMaterialSelector(aecMaterial(i))
        Next

        ' In every call the first value lies between the second and third.
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_5_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_7_setzen(0.24, 0.15, 0.6)

        ' The detail number passed here is the same one used in the preview image file name.
        Call Vorlage_Vorschau(116006)
    End Sub

    Private Sub Detail_116006_Vorschau()
        ' The path is built with backslashes and then converted to the platform's separator.
        ' Image.FromFile throws if the file is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116006" & ".png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
#End Region

End Class
