' Builds two thermal-bridge details (81 and 82) as 2D PsiTherm models from the layer thicknesses
' typed into the form, and prepares the form's inputs for detail 82. Detail_82_Setzen loads the
' seven material selectors and thickness settings. Each Bauen method first calls its Abmessungen
' method, which fills the shared Punkt and Wirkungslaenge arrays. It then turns fixed Punkt
' indices into material areas, boundaries, a U-value section, a dimension, labels and insulation
' hatching in a new PsiTherm view, and closes the form. Those indices are only meaningful for the
' layout the matching Abmessungen method wrote.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the calculation mode and rebuilds the point table before any drawing, so every Punkt
    ''' index used below comes from Detail_81_Abmessungen.
    ''' </summary>
    Private Sub Detail_81_Bauen()
        ' The ItemData stored with the selected entry, not its list position, picks the
        ' calculation type near the end of the method.
        Dim ArtBerechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_81_Abmessungen()
        Dim view = CyCore.Application.ActiveView
        ' When no view is created, the method returns before drawing anything and the form stays
        ' open.
        Dim psiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20.0)
        If psiDetailElement Is Nothing Then Return

        'Materialflächen erstellen
        Dim Poly2_Flaeche As Geo2D.Poly2
        Dim Material As IAECMaterial

        ' A fresh Poly2 for each area keeps the corners of earlier areas out of the next polygon;
        ' the four points go around the rectangle corner by corner.
        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(1))
        Poly2_Flaeche.AddPoint(Punkt(2))
        Poly2_Flaeche.AddPoint(Punkt(7))
        Poly2_Flaeche.AddPoint(Punkt(6))
        ' Material selectors are read at build time, so whatever the user picked in the form after
        ' the defaults were set is what gets drawn.
        Material = Auswahl_Material(7).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 0, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(2))
        Poly2_Flaeche.AddPoint(Punkt(3))
        Poly2_Flaeche.AddPoint(Punkt(8))
        Poly2_Flaeche.AddPoint(Punkt(7))
        Material = Auswahl_Material(6).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(3))
        Poly2_Flaeche.AddPoint(Punkt(4))
        Poly2_Flaeche.AddPoint(Punkt(9))
        Poly2_Flaeche.AddPoint(Punkt(8))
        Material = Auswahl_Material(5).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(4))
        Poly2_Flaeche.AddPoint(Punkt(5))
        Poly2_Flaeche.AddPoint(Punkt(10))
        Poly2_Flaeche.AddPoint(Punkt(9))
        Material = Auswahl_Material(4).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 0, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(11))
        Poly2_Flaeche.AddPoint(Punkt(12))
        Poly2_Flaeche.AddPoint(Punkt(14))
        Poly2_Flaeche.AddPoint(Punkt(13))
        Material = Auswahl_Material(3).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(16))
        Poly2_Flaeche.AddPoint(Punkt(17))
        Poly2_Flaeche.AddPoint(Punkt(18))
        Poly2_Flaeche.AddPoint(Punkt(21))
        ' Selector 2 supplies two separate areas here and below, each with its own corners and its
        ' own fourth CreateHeatArea argument (0 and 1).
        Material = Auswahl_Material(2).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 0, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(15))
        Poly2_Flaeche.AddPoint(Punkt(21))
        Poly2_Flaeche.AddPoint(Punkt(19))
        Poly2_Flaeche.AddPoint(Punkt(13))
        Material = Auswahl_Material(2).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 1, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(17))
        Poly2_Flaeche.AddPoint(Punkt(18))
        Poly2_Flaeche.AddPoint(Punkt(19))
        Poly2_Flaeche.AddPoint(Punkt(20))
        Material = Auswahl_Material(1).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 1, False)

        Dim Polyline As Geo2D.Poly2
        Polyline = New Poly2
        Polyline.AddPoint(Punkt(1))
        Polyline.AddPoint(Punkt(6))
        ' The outside boundary follows the single edge from Punkt 1 to 6 and takes its colour,
        ' label and four values from the RB_Aussen_1 fields.
        psiDetailElement.CreateHeatBoundary(BoundaryType.outside, Polyline,
                RB_Aussen_1_Farbe, RB_Aussen_1_Text,
                RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        Polyline = New Poly2
        Polyline.AddPoint(Punkt(5))
        Polyline.AddPoint(Punkt(16))
        Polyline.AddPoint(Punkt(20))
        ' Both inside boundaries reuse the same RB_Innen_2 settings, so they differ only in their
        ' polylines.
        psiDetailElement.CreateHeatBoundary(BoundaryType.inside, Polyline,
                RB_Innen_2_Farbe, RB_Innen_2_Text,
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
        Polyline = New Poly2
        Polyline.AddPoint(Punkt(14))
        Polyline.AddPoint(Punkt(24))
        Polyline.AddPoint(Punkt(10))
        psiDetailElement.CreateHeatBoundary(BoundaryType.inside, Polyline,
                RB_Innen_2_Farbe, RB_Innen_2_Text,
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' The U-value section length comes from Wirkungslaenge(1), which the Abmessungen method
        ' computes together with the points.
        psiDetailElement.CreateUValueSection(Punkt(22), Punkt(23), "U1", Wirkungslaenge(1), 1)

        ' Values 0 and 1 both select the temperature-based psi calculation and 2 selects the Rsi
        ' one; any other value leaves CalculationType as the view was created.
        Select Case ArtBerechnung
            Case 0, 1
                psiDetailElement.CalculationType = eCalculationType.CalcType_psi_Temp
            Case 2
                psiDetailElement.CalculationType = eCalculationType.CalcType_psi_Rsi
        End Select

        ' Bemaßung einfügen

        Masskette_einfuegen(psiDetailElement, Punkt(50), Punkt(51), (-0.2), "AAW")

        ' Text einfügen
        Text_einfuegen(psiDetailElement, Punkt(54), My.Resources.Resources.Text_Beheizt)
        Text_einfuegen(psiDetailElement, Punkt(55), My.Resources.Resources.Text_Beheizt)
        ' The detail's title is centred on Punkt(100) rather than left-aligned like the two room
        ' labels.
        Text_einfuegen(psiDetailElement, Punkt(100), My.Resources.Resources.Name_Auswahl_81, HAlignment.Middle)

        ' Dämmung einfügen
        Daemmung_einfuegen(psiDetailElement, Punkt(16), Punkt(21), Punkt(17))
        Daemmung_einfuegen(psiDetailElement, Punkt(15), Punkt(13), Punkt(21))
        Daemmung_einfuegen(psiDetailElement, Punkt(2), Punkt(7), Punkt(3))

        ' Close comes last, so every step above still reads the form's Punkt array, selectors and
        ' RB_ fields while they exist.
        psiDetailElement.ZoomAll()

        CyCore.Application.OnMdiChildActivate(psiDetailElement.ParentView)
        Me.Close()

    End Sub
    ''' <summary>
    ''' Sets detail 82 up for input: calculation options, seven enabled material and thickness
    ''' inputs, a database material preselected in each, then preview 82.
    ''' </summary>
    Private Sub Detail_82_Setzen()

        Dim Anzahl_Materialien As Integer
        ' Only slots 1 to 7 are filled; index 0 and 8 to 10 are never assigned.
        Dim AecMaterial(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Materialien = 7
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Slots 2 and 6 are looked up with the same Material_Daemmung name, so both selectors
        ' start on the same material.
        AecMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        AecMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AecMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        AecMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AecMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        AecMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AecMaterial(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_3)

        ' The loop bound is Anzahl_Materialien, so exactly the selectors enabled above get a
        ' starting material.
        For ProgIndex = 1 To Anzahl_Materialien
            Auswahl_Material(ProgIndex).InitMaterialSelector(AecMaterial(ProgIndex))
        Next

        ' In each call the first value lies between the second and third, e.g. 0.05 between 0.03
        ' and 0.1 here. Material 3 alone passes two extra arguments.
        Materialdicke_1_setzen(0.05, 0.03, 0.1) 'Estrich
        Materialdicke_2_setzen(0.03, 0.03, 0.1) 'Dämmung
        Materialdicke_3_setzen(0.18, 0.14, 0.3, 2, 0.01) 'Beton
        Materialdicke_4_setzen(0.01, 0.005, 0.03) 'Putz
        Materialdicke_5_setzen(0.175, 0.15, 0.6) 'Ziegel 1
        Materialdicke_6_setzen(0.08, 0.04, 0.2) 'Dämmung 2
        Materialdicke_7_setzen(0.115, 0.05, 0.2) 'Ziegel 2

        'Vorschaubild aufrufen
        Vorlage_Vorschau(82)
    End Sub
    Private Sub Detail_82_Vorschau()
        ' Backslashes in the built path are swapped for the platform's separator, so one literal
        ' serves both separator styles. Image.FromFile throws if Bild_82.png is not found there.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath _
            & "\PlugIns\C1Assistent\Bild_82.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Converts the thickness text boxes into the point table. The origin sits where the inner wall
    ''' face meets the top of the floor. Negative x runs outward through wall layers 4, 5, 6 and 7
    ''' in that order. Positive y runs upward, and the floor layers 1, 2 and 3 stack downward from y
    ''' = 0.
    ''' </summary>
    Private Sub Detail_82_Abmessungen()
        Dim Punkt_min As Double

        ' Punkt_min is three times the total wall thickness, but never less than 1. Example: 0.01
        ' + 0.175 + 0.08 + 0.115 = 0.38, times 3 = 1.14, so Punkt_min = 1.14. A total of 0.30
        ' gives 0.9, so Punkt_min falls back to 1.
        If ((CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) + CSng(Dicke_Material_7.Text)) * 3 > 1) Then
            Punkt_min = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) + CSng(Dicke_Material_7.Text)) * 3
        Else
            Punkt_min = 1
        End If

        ' ReDim without Preserve drops any points left over from another detail; the highest index
        ' used below is 100.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(1)

        ' Punkt 1 to 5 mark the top edge of the wall at y = Punkt_min, from the outer face to the
        ' inner face at x = 0, one point per layer boundary.
        Punkt(1) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text), Punkt_min)
        Punkt(2) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text), Punkt_min)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text), Punkt_min)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_4.Text), Punkt_min)
        Punkt(5) = New Vector2(0, Punkt_min)
        ' Punkt 6 to 10 repeat those x values at the bottom edge, y = -(d1 + d2 + d3) - Punkt_min;
        ' with the example thicknesses that is -0.26 - 1.14 = -1.40.
        Punkt(6) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Punkt_min)
        Punkt(7) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Punkt_min)
        Punkt(8) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Punkt_min)
        Punkt(9) = New Vector2(-CSng(Dicke_Material_4.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Punkt_min)
        Punkt(10) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Punkt_min)
        ' The slab rectangle (11, 12, 14, 13) runs from the outer face of layer 5 to x =
        ' Punkt_min, so it crosses wall layers 4 and 5.
        Punkt(11) = New Vector2(0 - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(12) = New Vector2(0 + Punkt_min, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(13) = New Vector2(0 - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(14) = New Vector2(0 + Punkt_min, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        ' Punkt 15, 16, 17 and 21 bound the floor layers between y = 0, -d1 and -(d1 + d2), from
        ' the wall face out to x = Punkt_min.
        Punkt(15) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(16) = New Vector2(0 + Punkt_min, 0 - CSng(Dicke_Material_1.Text))
        Punkt(17) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text))
        ' Punkt 18 and 20 at x = 0.02 split off a narrow strip against the wall face over the
        ' depth of layer 1; Detail_82_Bauen fills that strip with selector 2.
        Punkt(18) = New Vector2(0.02, 0 - CSng(Dicke_Material_1.Text))
        Punkt(19) = New Vector2(0 + Punkt_min, 0)
        Punkt(20) = New Vector2(0.02, 0)
        Punkt(21) = New Vector2(0, 0)
        ' Punkt 22 lies on the inner wall face at the slab underside, where the lower inside
        ' boundary turns from the ceiling down the wall.
        Punkt(22) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        ' Punkt 23 and 24 form a horizontal cut across the whole wall at half of Punkt_min, clear
        ' of the slab, for the U-value section.
        Punkt(23) = New Vector2(0, Punkt_min / 2)
        Punkt(24) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text), Punkt_min / 2)

        ' The dimension runs along the outer face from the bottom (Punkt 6's y) to the top (Punkt
        ' 1's y).
        Punkt(50) = New Vector2(Punkt(1).x, Punkt(6).y)
        Punkt(51) = New Vector2(Punkt(1).x, Punkt(1).y)

        ' Room labels sit at x = Punkt_min / 2. One is level with Punkt 23 above the floor; the
        ' other is Punkt_min / 2 below the slab underside.
        Punkt(54) = New Vector2(Punkt_min / 2, Punkt(23).y)
        Punkt(55) = New Vector2(Punkt_min / 2, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Punkt_min / 2)
        ' The title point is 0.3 above the top of the inner wall face.
        Punkt(100) = New Vector2(Punkt(5).x, Punkt(5).y + 0.3)

        ' Equals the full wall height from Punkt 5 to Punkt 10: 2 × Punkt_min + d1 + d2 + d3.
        ' Example: 1.14 + 1.14 + 0.05 + 0.03 + 0.18 = 2.54.
        Wirkungslaenge(1) = Punkt_min + Punkt_min + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)

    End Sub
    ''' <summary>
    ''' Follows the same order as Detail_81_Bauen, but on the point layout from
    ''' Detail_82_Abmessungen: mode, points, view, areas, boundaries, U section, annotations, close.
    ''' </summary>
    Private Sub Detail_82_Bauen()

        Dim ArtBerechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_82_Abmessungen()
        Dim view = CyCore.Application.ActiveView
        Dim psiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20.0)
        If psiDetailElement Is Nothing Then Return

        'Materialflächen erstellen
        Dim Poly2_Flaeche As Geo2D.Poly2
        Dim Material As IAECMaterial

        ' Layer 4 spans the full wall height from Punkt 4/5 down to 9/10, including the height
        ' where the slab bears into the wall.
        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(4))
        Poly2_Flaeche.AddPoint(Punkt(5))
        Poly2_Flaeche.AddPoint(Punkt(10))
        Poly2_Flaeche.AddPoint(Punkt(9))
        Material = Auswahl_Material(4).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 0, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(3))
        Poly2_Flaeche.AddPoint(Punkt(4))
        Poly2_Flaeche.AddPoint(Punkt(9))
        Poly2_Flaeche.AddPoint(Punkt(8))
        Material = Auswahl_Material(5).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(2))
        Poly2_Flaeche.AddPoint(Punkt(3))
        Poly2_Flaeche.AddPoint(Punkt(8))
        Poly2_Flaeche.AddPoint(Punkt(7))
        Material = Auswahl_Material(6).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(1))
        Poly2_Flaeche.AddPoint(Punkt(2))
        Poly2_Flaeche.AddPoint(Punkt(7))
        Poly2_Flaeche.AddPoint(Punkt(6))
        Material = Auswahl_Material(7).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(11))
        Poly2_Flaeche.AddPoint(Punkt(13))
        Poly2_Flaeche.AddPoint(Punkt(14))
        Poly2_Flaeche.AddPoint(Punkt(12))
        Material = Auswahl_Material(3).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 2, False)

        ' The 0.02-wide edge strip between wall face and layer 1 uses selector 2, the same
        ' selector as the layer under the screed.
        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(21))
        Poly2_Flaeche.AddPoint(Punkt(20))
        Poly2_Flaeche.AddPoint(Punkt(18))
        Poly2_Flaeche.AddPoint(Punkt(17))
        Material = Auswahl_Material(2).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 0, False)

        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(17))
        Poly2_Flaeche.AddPoint(Punkt(15))
        Poly2_Flaeche.AddPoint(Punkt(14))
        Poly2_Flaeche.AddPoint(Punkt(16))
        Material = Auswahl_Material(2).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 1, False)

        ' Layer 1 starts at x = 0.02, after the edge strip, and reaches out to Punkt_min.
        Poly2_Flaeche = New Poly2
        Poly2_Flaeche.AddPoint(Punkt(18))
        Poly2_Flaeche.AddPoint(Punkt(20))
        Poly2_Flaeche.AddPoint(Punkt(19))
        Poly2_Flaeche.AddPoint(Punkt(16))
        Material = Auswahl_Material(1).AecMaterial
        psiDetailElement.CreateHeatArea(Poly2_Flaeche, Material, False, 1, False)

        Dim Polyline As Geo2D.Poly2
        Polyline = New Poly2
        Polyline.AddPoint(Punkt(1))
        Polyline.AddPoint(Punkt(6))
        psiDetailElement.CreateHeatBoundary(BoundaryType.outside, Polyline,
                RB_Aussen_1_Farbe, RB_Aussen_1_Text,
                RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        ' Runs down the inner wall face from the top to the floor surface at the origin, then
        ' along the floor top to x = Punkt_min.
        Polyline = New Poly2
        Polyline.AddPoint(Punkt(5))
        Polyline.AddPoint(Punkt(21))
        Polyline.AddPoint(Punkt(19))
        psiDetailElement.CreateHeatBoundary(BoundaryType.inside, Polyline,
                RB_Innen_2_Farbe, RB_Innen_2_Text,
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
        ' Runs along the slab underside from x = Punkt_min back to the wall at Punkt 22, then down
        ' the inner face to the bottom corner Punkt 10.
        Polyline = New Poly2
        Polyline.AddPoint(Punkt(12))
        Polyline.AddPoint(Punkt(22))
        Polyline.AddPoint(Punkt(10))
        psiDetailElement.CreateHeatBoundary(BoundaryType.inside, Polyline,
                RB_Innen_2_Farbe, RB_Innen_2_Text,
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' The section uses the cut from Punkt 23 to 24 and the full-height length from
        ' Wirkungslaenge(1).
        psiDetailElement.CreateUValueSection(Punkt(23), Punkt(24), "U1", Wirkungslaenge(1), 1)

        Select Case ArtBerechnung
            Case 0, 1
                psiDetailElement.CalculationType = eCalculationType.CalcType_psi_Temp
            Case 2
                psiDetailElement.CalculationType = eCalculationType.CalcType_psi_Rsi
        End Select

        ' Bemaßung einfügen

        Masskette_einfuegen(psiDetailElement, Punkt(50), Punkt(51), (-0.2), "AAW")

        ' Text einfügen
        Text_einfuegen(psiDetailElement, Punkt(54), My.Resources.Resources.Text_Beheizt)
        Text_einfuegen(psiDetailElement, Punkt(55), My.Resources.Resources.Text_Beheizt)
        Text_einfuegen(psiDetailElement, Punkt(100), My.Resources.Resources.Name_Auswahl_82, HAlignment.Middle)

        ' Dämmung einfügen
        Daemmung_einfuegen(psiDetailElement, Punkt(21), Punkt(17), Punkt(20))
        Daemmung_einfuegen(psiDetailElement, Punkt(15), Punkt(14), Punkt(17))
        Daemmung_einfuegen(psiDetailElement, Punkt(2), Punkt(7), Punkt(3))

        psiDetailElement.ZoomAll()
        CyCore.Application.OnMdiChildActivate(psiDetailElement.ParentView)
        Me.Close()

    End Sub

End Class
