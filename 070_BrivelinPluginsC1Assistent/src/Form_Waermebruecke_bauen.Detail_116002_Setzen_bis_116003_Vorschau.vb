' Provides the setup, preview picture and geometry build for two thermal bridge templates, 116002
' and 116003, on the shared assistant form. Each Setzen method enables a fixed number of material
' selectors and thickness fields, preloads default materials and thickness values, then asks
' Vorlage_Vorschau for the template preview. For 116002, Bauen first calls Abmessungen, which
' reads the layer thicknesses back from the form and fills the form-wide Punkt and Wirkungslaenge
' arrays. Bauen then turns those points into heat areas, insulation, boundaries, U-value sections,
' dimension chains, texts and flags in a new PsiTherm view. Bauen depends on the exact point
' indices Abmessungen writes, so the two methods must change together.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.Plugins.C1Assistent.My.Resources

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Hauptgeometriepunkte, häufig werden Punkte doppelt verwendet.

    Private Sub Detail_116002_Setzen()
        Dim Anzahl_Material As Integer
        ' Indexed from 1 so each slot number matches its selector number; slot 0 and slots above
        ' Anzahl_Material stay Nothing.
        Dim Material_vorbelegung(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, True, False, False)

        ' Anzahl_Material bounds the enabled controls and the initialisation loop below, so it
        ' must equal the number of filled Material_vorbelegung slots.
        Anzahl_Material = 5
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        Material_vorbelegung(1) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Material_vorbelegung(2) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_vorbelegung(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        Material_vorbelegung(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_vorbelegung(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        ' Runs from 1, so selector 0 is not initialised here.
        For Materialnummer = 1 To Anzahl_Material
            Auswahl_Material(Materialnummer).InitMaterialSelector(Material_vorbelegung(Materialnummer))
        Next

        ' Layers 1 to 4 become b, c, d and e in Detail_116002_Abmessungen. Layer 5 gets zeros
        ' because the window size there comes from the constants g and j, not from a thickness
        ' field.
        Materialdicke_1_setzen(0.2, 0.1, 0.5)
        Materialdicke_2_setzen(0.01, 0.002, 0.05)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.0, 0.0, 0.0)

        Vorlage_Vorschau(116002)
    End Sub
    Private Sub Detail_116002_Vorschau()

        ' The path is written with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if the PNG is missing, and it keeps the file open while the image
        ' is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116002.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
    Private Sub Detail_116002_Abmessungen()

        ' CType parses the text with the current culture and throws on empty or non-numeric input.
        ' The Single step rounds the value to single precision before it is widened to Double.
        ' Bauen calls this method inside its Try, so such errors reach its message box.
        Dim b As Double = CType(Dicke_Material_1.Text, Single)
        Dim c As Double = CType(Dicke_Material_2.Text, Single)
        Dim d As Double = CType(Dicke_Material_3.Text, Single)
        Dim e As Double = CType(Dicke_Material_4.Text, Single)
        ' These values are fixed, not read from the form. g is the drop from y=f to the window
        ' top, h is the width of the lintel strip right of x=b/2, and i is the height of the thin
        ' strips above the window top.
        Dim f As Double = 0.04
        Dim g As Double = 1.0
        Dim h As Double = 0.07
        Dim i As Double = 0.02
        Dim j As Double

        ' j is the modelled height, at least 1.0. With the defaults, (0.2+0.01+0.1+0.01)*3 = 0.96,
        ' so j = 1.0. With the maximum thicknesses, (0.5+0.05+0.3+0.05)*3 = 2.7, so j = 2.7.
        If (b + c + d + e) * 3.0 > 1.0 Then
            j = (b + c + d + e) * 3.0
        Else
            j = 1.0
        End If

        ' ReDim without Preserve discards the previous points, so every build recomputes them.
        ' Only the listed indices up to 249 are used; the others keep their default value.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(3)

        'Mauerwerk extern
        Punkt(1) = New Vector2(0.0, 0.0)
        ' L-shaped outer masonry of width b from y=0 up to f+j/2, notched at half width down to
        ' y=f.
        Punkt(2) = New Vector2(0.0, 0.0 + f + j / 2)
        Punkt(3) = New Vector2(0.0 + b, 0.0 + f + j / 2)
        Punkt(4) = New Vector2(0.0 + b, 0.0 + f)
        Punkt(5) = New Vector2(0.0 + b / 2, 0.0 + f)
        Punkt(6) = New Vector2(0.0 + b / 2, 0.0)

        'Fenster
        Punkt(10) = New Vector2(0.0, 0.0 + f - g)
        ' Window rectangle of width b, hanging j downward from y=f-g.
        Punkt(11) = New Vector2(0.0, 0.0 + f - g - j)
        Punkt(12) = New Vector2(0.0 + b, 0.0 + f - g - j)
        Punkt(13) = New Vector2(0.0 + b, 0.0 + f - g)

        'Mauerwerk innen
        Punkt(20) = Punkt(5)
        ' Corners are reused so that adjoining polygons share identical vertices and leave no gap
        ' between areas.
        Punkt(21) = Punkt(4)
        Punkt(22) = Punkt(3)
        Punkt(23) = New Vector2(0.0 + b + c, 0.0 + f + j / 2)
        Punkt(24) = New Vector2(0.0 + b + c, 0.0 + f - c)
        Punkt(25) = New Vector2(0.0 + b / 2, 0.0 + f - c)

        'Decke
        Punkt(30) = Punkt(13)
        Punkt(31) = Punkt(12)
        ' Layer c continues beside the window as a rectangle from x=b to b+c.
        Punkt(32) = New Vector2(0.0 + b + c, 0.0 + f - g - j)
        Punkt(33) = New Vector2(0.0 + b + c, 0.0 + f - g)

        'Decke innen
        Punkt(40) = Punkt(23)
        ' Layer d runs from the top down to y=0, with a step inward to x=b/2+h below y=f-c.
        Punkt(41) = New Vector2(0.0 + b + c + d, 0.0 + f + j / 2)
        Punkt(42) = New Vector2(0.0 + b + c + d, 0.0 + f - c)
        Punkt(43) = New Vector2(0.0 + b + c, 0.0 + f - c)
        Punkt(44) = New Vector2(0.0 + b / 2 + h, 0.0 + f - c)
        Punkt(45) = New Vector2(0.0 + b / 2 + h, 0.0)
        Punkt(46) = New Vector2(0.0 + b + c + d, 0.0)

        'Dämmung innen
        Punkt(50) = New Vector2(Punkt(44).x, 0.0 + f - g + i)
        ' Strip of height i between x=b/2+h and b+c, directly on the window top. Bauen meshes it
        ' with the invisible material.
        Punkt(51) = New Vector2(0.0 + b + c, 0.0 + f - g + i)
        Punkt(52) = New Vector2(0.0 + b + c, 0.0 + f - g)
        Punkt(53) = New Vector2(Punkt(44).x, 0.0 + f - g)

        ' Layer d beside the window, from i above the window top down to the window bottom.
        Punkt(60) = New Vector2(0.0 + b + c, 0.0 + f - g + i)
        Punkt(61) = New Vector2(0.0 + b + c + d, 0.0 + f - g + i)
        Punkt(62) = New Vector2(0.0 + b + c + d, 0.0 + f - g - j)
        Punkt(63) = New Vector2(0.0 + b + c, 0.0 + f - g - j)

        'Dämmung Sturz
        Punkt(70) = Punkt(25)
        ' Lintel piece between x=b/2 and b/2+h, from y=f-c down to the window top. Bauen fills it
        ' with Material(5).
        Punkt(71) = Punkt(44)
        Punkt(72) = New Vector2(Punkt(44).x, 0.0 + f - g)
        Punkt(73) = New Vector2(Punkt(6).x, 0.0 + f - g)

        'Dämmung Attika
        Punkt(80) = New Vector2(0.0, 0.0 + f - g + 0.01)
        Punkt(81) = New Vector2(Punkt(6).x, 0.0 + f - g + i)
        Punkt(82) = New Vector2(Punkt(6).x, 0.0 + f - g)
        Punkt(83) = New Vector2(0.0, 0.0 + f - g)


        'Mauerwerk außen
        Punkt(90) = New Vector2(0.0 + b / 2 + h, 0.0 - e)
        ' Layer e wraps around the right side of layer d and under y=0, reaching from x=b/2+h out
        ' to b+c+d+e.
        Punkt(91) = New Vector2(0.0 + b + c + d + e, 0.0 - e)
        Punkt(92) = New Vector2(0.0 + b + c + d + e, 0.0 + f + j / 2)
        Punkt(93) = Punkt(41)
        Punkt(94) = Punkt(46)
        Punkt(95) = Punkt(45)

        'Putz hinter Fenster außen
        Punkt(100) = New Vector2(Punkt(44).x, Punkt(50).y + e)
        ' Layer e beside the window. Its top lies e above Punkt(50), and it reaches down to the
        ' window bottom.
        Punkt(101) = New Vector2(Punkt(91).x, Punkt(50).y + e)
        Punkt(102) = New Vector2(Punkt(91).x, 0.0 + f - g - j)
        Punkt(103) = Punkt(62)
        Punkt(104) = Punkt(61)
        Punkt(105) = Punkt(50)

        '**********************************
        ' Punkte für U-Wert-Rechtecke
        '**********************************
        Punkt(200) = New Vector2(0.0 + b + c + d + e, 0.0 + f - g - (j / 2))
        Punkt(201) = New Vector2(0.0, 0.0 + f - g - (j / 2))

        Punkt(202) = New Vector2(Punkt(71).x, 0.0 + f - (g / 2))
        Punkt(203) = New Vector2(Punkt(70).x, 0.0 + f - (g / 2))

        Punkt(204) = New Vector2(0.0 + b + c + d + e, 0.0 + f + (j / 4))
        Punkt(205) = New Vector2(0.0, 0.0 + f + (j / 4))

        'Text-Beheizt
        Punkt(210) = New Vector2(0.0 + (j / 2), 0.0 + f - (g / 2))

        'Text für Auswahlnamen
        Punkt(212) = New Vector2((Punkt(2).x + Punkt(92).x) / 2, Punkt(3).y + 0.3)

        'Masskettenpunkte
        Punkt(220) = New Vector2(Punkt(2).x, Punkt(11).y)
        ' All chain points lie on x=0. 221/222 and 223/224 coincide, so the three segments join
        ' end to end.
        Punkt(221) = New Vector2(Punkt(2).x, Punkt(10).y)
        Punkt(222) = New Vector2(Punkt(2).x, Punkt(10).y)
        Punkt(223) = New Vector2(Punkt(2).x, Punkt(4).y)
        Punkt(224) = New Vector2(Punkt(2).x, Punkt(4).y)
        Punkt(225) = New Vector2(Punkt(2).x, Punkt(3).y)

        'Fähnchenpunkte
        Punkt(240) = New Vector2(Punkt(92).x - (e / 2), 0.0 + f - g - (j / 2) + 0.1)
        Punkt(241) = New Vector2(Punkt(92).x + 0.2, 0.0 + f - g - (j / 2) + 0.1)
        Punkt(242) = New Vector2(Punkt(92).x - e - (d / 2), 0.0 + f - g - (j / 2) + 0.18)
        Punkt(243) = New Vector2(Punkt(92).x + 0.2, 0.0 + f - g - (j / 2) + 0.18)
        Punkt(244) = New Vector2(Punkt(92).x - e - d - (c / 2), 0.0 + f - g - (j / 2) + 0.26)
        Punkt(245) = New Vector2(Punkt(92).x + 0.2, 0.0 + f - g - (j / 2) + 0.26)
        Punkt(246) = New Vector2(Punkt(92).x - e - d - c - (b / 2), 0.0 + f - g - (j / 2) + 0.34)
        Punkt(247) = New Vector2(Punkt(92).x + 0.2, 0.0 + f - g - (j / 2) + 0.34)

        ' Anchor in the middle of the h-wide lintel strip.
        Punkt(248) = New Vector2(Punkt(71).x - (h / 2), 0.0 + f - (g / 2) + 0.1)
        Punkt(249) = New Vector2(Punkt(71).x + 0.2, 0.0 + f - (g / 2) + 0.1)

        'Vektoren aus der Konstruktion "abgreifen"
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
        Wirkungslaenge(3) = Punkt_Abstand(Punkt(224), Punkt(225))
    End Sub

    Private Sub Detail_116002_Bauen()
        Try
            Dim Auswahl As Integer
            Dim Material(6) As IAECMaterial
            Dim Material_unsichtbar(3) As IAECMaterial

            ' Reads the item data of the selected entry, not its position; the Select Case below
            ' branches on this value.
            Auswahl = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt access below, because it also re-creates the arrays.
            Detail_116002_Abmessungen()

            Dim view As IView = Application.ActiveView
            Dim detail As IPsiDetailElement

            detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20.0)
            ' If no view is created, the method returns without closing the form.
            If detail Is Nothing Then Return

            'Material versorgen
            Material(1) = Auswahl_Material(1).AecMaterial
            Material(2) = Auswahl_Material(2).AecMaterial
            Material(3) = Auswahl_Material(3).AecMaterial
            Material(4) = Auswahl_Material(4).AecMaterial
            Material(5) = Auswahl_Material(5).AecMaterial
            ' Material(6) is taken from selector 0, which Detail_116002_Setzen does not
            ' initialise.
            Material(6) = Auswahl_Material(0).AecMaterial

            ' Only slot 3 is filled; it is used for the two thin strips, areas 7 and 8.
            Material_unsichtbar(3) = Auswahl_Material_unsichtbar(3).AecMaterial


            'Bereich 1 mit Materialstärke MATERIAL1
            Dim Polygon_1 As New Poly2
            Polygon_1.AddPoint(Punkt(1))
            Polygon_1.AddPoint(Punkt(2))
            Polygon_1.AddPoint(Punkt(3))
            Polygon_1.AddPoint(Punkt(4))
            Polygon_1.AddPoint(Punkt(5))
            Polygon_1.AddPoint(Punkt(6))
            ' Only the outer masonry uses the fine mesh; the other areas use coarser densities.
            detail.CreateHeatArea(Polygon_1, Material(1), False, eMeshDensity.Fine, False)

            'Bereich 2 mit Materialstärke MATERIAL1
            Dim Polygon_2 As New Poly2
            Polygon_2.AddPoint(Punkt(10))
            Polygon_2.AddPoint(Punkt(11))
            Polygon_2.AddPoint(Punkt(12))
            Polygon_2.AddPoint(Punkt(13))
            detail.CreateHeatArea(Polygon_2, Material(1), False, eMeshDensity.Fine, False)

            'Bereich 3 mit Materialstärke MATERIAL2
            Dim Polygon_3 As New Poly2
            Polygon_3.AddPoint(Punkt(20))
            Polygon_3.AddPoint(Punkt(21))
            Polygon_3.AddPoint(Punkt(22))
            Polygon_3.AddPoint(Punkt(23))
            Polygon_3.AddPoint(Punkt(24))
            Polygon_3.AddPoint(Punkt(25))
            detail.CreateHeatArea(Polygon_3, Material(2), False, eMeshDensity.VeryCoarse, False)

            'Bereich 4 mit Materialstärke MATERIAL2
            Dim Polygon_4 As New Poly2
            Polygon_4.AddPoint(Punkt(30))
            Polygon_4.AddPoint(Punkt(31))
            Polygon_4.AddPoint(Punkt(32))
            Polygon_4.AddPoint(Punkt(33))
            detail.CreateHeatArea(Polygon_4, Material(2), False, eMeshDensity.VeryCoarse, False)

            'Bereich 5 mit Materialstärke MATERIAL3
            Dim Polygon_5 As New Poly2
            Polygon_5.AddPoint(Punkt(40))
            Polygon_5.AddPoint(Punkt(41))
            Polygon_5.AddPoint(Punkt(42))
            Polygon_5.AddPoint(Punkt(46))
            Polygon_5.AddPoint(Punkt(45))
            Polygon_5.AddPoint(Punkt(44))
            Polygon_5.AddPoint(Punkt(43))
            detail.CreateHeatArea(Polygon_5, Material(3), False, eMeshDensity.Coarse, False)

            'Dämmung innen 1
            Daemmung_einfuegen(detail, Punkt(40), Punkt(43), Punkt(41))

            'Dämmung innen 2
            Daemmung_einfuegen(detail, Punkt(42), Punkt(44), Punkt(45))


            'Bereich 6 mit Materialstärke MATERIAL3
            Dim Polygon_6 As New Poly2
            Polygon_6.AddPoint(Punkt(60))
            Polygon_6.AddPoint(Punkt(61))
            Polygon_6.AddPoint(Punkt(62))
            Polygon_6.AddPoint(Punkt(63))
            detail.CreateHeatArea(Polygon_6, Material(3), False, eMeshDensity.Coarse, False)

            'Dämmung innen Sturz
            Daemmung_einfuegen(detail, Punkt(60), Punkt(63), Punkt(61))

            'Bereich 7 mit unsichtbarem MATERIAL3
            Dim Polygon_7 As New Poly2
            Polygon_7.AddPoint(Punkt(50))
            Polygon_7.AddPoint(Punkt(51))
            Polygon_7.AddPoint(Punkt(52))
            Polygon_7.AddPoint(Punkt(53))
            detail.CreateHeatArea(Polygon_7, Material_unsichtbar(3), False, eMeshDensity.VeryCoarse, False)

            'Dämmung innen Fenster
            Daemmung_einfuegen(detail, Punkt(50), Punkt(51), Punkt(53), Punkt(52))

            'Bereich 8 mit unsichtbarem MATERIAL3
            Dim Polygon_8 As New Poly2
            Polygon_8.AddPoint(Punkt(80))
            Polygon_8.AddPoint(Punkt(81))
            Polygon_8.AddPoint(Punkt(82))
            Polygon_8.AddPoint(Punkt(83))
            detail.CreateHeatArea(Polygon_8, Material_unsichtbar(3), False, eMeshDensity.VeryCoarse, False)

            'Dämmung innen Attika
            Daemmung_einfuegen(detail, Punkt(83), Punkt(82), Punkt(80), Punkt(81))

            'Bereich 9 mit Materialstärke MATERIAL5
            Dim Polygon_9 As New Poly2
            Polygon_9.AddPoint(Punkt(70))
            Polygon_9.AddPoint(Punkt(71))
            Polygon_9.AddPoint(Punkt(72))
            Polygon_9.AddPoint(Punkt(73))
            ' This is the only heat area created with the last argument set to True.
            detail.CreateHeatArea(Polygon_9, Material(5), False, eMeshDensity.Coarse, True)

            'Bereich 10 mit Materialstärke MATERIAL4
            Dim Polygon_10 As New Poly2
            Polygon_10.AddPoint(Punkt(90))
            Polygon_10.AddPoint(Punkt(91))
            Polygon_10.AddPoint(Punkt(92))
            Polygon_10.AddPoint(Punkt(93))
            Polygon_10.AddPoint(Punkt(94))
            Polygon_10.AddPoint(Punkt(95))
            detail.CreateHeatArea(Polygon_10, Material(4), False, eMeshDensity.VeryCoarse, False)

            'Bereich 11 mit Materialstärke MATERIAL4
            Dim Polygon_11 As New Poly2
            Polygon_11.AddPoint(Punkt(100))
            Polygon_11.AddPoint(Punkt(101))
            Polygon_11.AddPoint(Punkt(102))
            Polygon_11.AddPoint(Punkt(103))
            Polygon_11.AddPoint(Punkt(104))
            Polygon_11.AddPoint(Punkt(105))
            detail.CreateHeatArea(Polygon_11, Material(4), False, eMeshDensity.VeryCoarse, False)


            '**********************************
            ' Abmessungen DIN (extern)
            '**********************************
            Dim Abmessung_poly_aussen As New Poly2
            Abmessung_poly_aussen.AddPoint(Punkt(2))
            Abmessung_poly_aussen.AddPoint(Punkt(1))
            Abmessung_poly_aussen.AddPoint(Punkt(6))
            ' The outer boundary follows x=0 and the bottom of the outer masonry, steps around the
            ' attic strip, and ends at the window bottom.
            Abmessung_poly_aussen.AddPoint(Punkt(81))
            Abmessung_poly_aussen.AddPoint(Punkt(80))
            Abmessung_poly_aussen.AddPoint(Punkt(11))

            detail.CreateHeatBoundary(BoundaryType.Outside, Abmessung_poly_aussen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)


            '**********************************
            ' Abmessungen DIN (innen)
            '**********************************
            Dim Abmessung_poly_innen As New Poly2
            ' The inner boundary follows the outer face of layer e, its underside and the face
            ' above the window strip.
            Abmessung_poly_innen.AddPoint(Punkt(92))
            Abmessung_poly_innen.AddPoint(Punkt(91))
            Abmessung_poly_innen.AddPoint(Punkt(90))
            Abmessung_poly_innen.AddPoint(Punkt(100))
            Abmessung_poly_innen.AddPoint(Punkt(101))
            Abmessung_poly_innen.AddPoint(Punkt(102))

            detail.CreateHeatBoundary(BoundaryType.inside, Abmessung_poly_innen, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '**********************************
            ' U-Wert-Rechtecke
            '**********************************
            detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)
            detail.CreateUValueSection(Punkt(204), Punkt(205), "U3", Wirkungslaenge(3), 1.0)


            'Berechnungsart auswählen
            Select Case Auswahl
                ' Any other value leaves CalculationType unchanged.
                Case 0, 1
                    detail.CalculationType = eCalculationType.Temperature
                Case 2
                    detail.CalculationType = eCalculationType.THI_Value
            End Select

            'Maßkette
            If Auswahl >= 0 AndAlso Auswahl <= 1 Then
                Masskette_einfuegen(detail, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(detail, Punkt(222), Punkt(223), -0.3, "AW")
                Masskette_einfuegen(detail, Punkt(224), Punkt(225), -0.3, "AAW")
            End If

            'Text für Beheizt
            Text_einfuegen(detail, Punkt(210), Text_Beheizt, HAlignment.Center)

            'Text für Namen
            Text_einfuegen(detail, Punkt(212), Name_Auswahl_116_002, HAlignment.Center)

            ' Flag 5 marks the lintel material; flags 1 to 4 mark layers e, d, c and b in that
            ' order.
            If Beschriftung = True Then
                Fahne_einfuegen(detail, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(detail, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(detail, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(detail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(detail, Punkt(248), Punkt(249), "5", "WO")
            End If

            'View "angenehm" aufziehen
            detail.ZoomAll()

            'InfoPanel aufrufen
            Application.OnMdiChildActivate(detail.ParentView)

            ' Reached only on success; after an exception the form stays open.
            Me.Close()

        Catch ex As Exception
            ' Parse errors from Abmessungen also end up here.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub
    Private Sub Detail_116003_Setzen()
        Dim Anzahl_Material As Integer
        Dim Material_vorbelegung(10) As IAECMaterial

        ' Seven selectors are enabled here, against five for 116002.
        Berechungsart_Setzen(2, False, False, False, True, False, False)

        Anzahl_Material = 7
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        Material_vorbelegung(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material_vorbelegung(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_vorbelegung(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material_vorbelegung(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_vorbelegung(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        Material_vorbelegung(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_vorbelegung(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)

        For Materialnummer = 1 To Anzahl_Material
            Auswahl_Material(Materialnummer).InitMaterialSelector(Material_vorbelegung(Materialnummer))
        Next

        ' The seven thickness calls match Anzahl_Material; each layer gets three values, as in
        ' Detail_116002_Setzen.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.18, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.005, 0.05)
        Materialdicke_5_setzen(0.1, 0.05, 0.2)
        Materialdicke_6_setzen(0.01, 0.005, 0.05)
        Materialdicke_7_setzen(0.24, 0.15, 0.6)

        Vorlage_Vorschau(116003)
    End Sub
    Private Sub Detail_116003_Vorschau()

        ' Same loading rule as Detail_116002_Vorschau, for the 116003 image.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116003.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
End Class
