' Builds thermal-bridge detail 11 in a new PsiTherm view, and prepares the form settings and
' preview image for detail 20. Detail_11_Bauen first calls Detail_11_Abmessungen, which fills the
' shared Punkt and Wirkungslaenge arrays. It then draws material areas, air and ground boundaries,
' U-value sections, dimension chains, labels and insulation hatches from those points, with some
' parts chosen by the calculation-type selection. Finally it zooms, activates the new view and
' closes the form. Detail_20_Setzen configures options, eight material selectors and thickness
' ranges before calling Vorlage_Vorschau(20), and Detail_20_Vorschau loads that detail's picture
' from the application folder.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    Private Sub Detail_11_Bauen()
        Dim Auswahl As Integer
        ' Auswahl is the item data of the chosen calculation type, not the list index; the code
        ' below branches on the values 0, 1 and 2.
        Auswahl = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        'Berechnet Punkte und Wirkungslängen
        Detail_11_Abmessungen()

        'Neues PsiThermDetailFenster anlegen
        Dim ZielFenster As CyCore.IView
        ' All geometry below reads Punkt, so Detail_11_Abmessungen must already have run;
        ' otherwise every polygon uses stale or empty coordinates.
        Dim PsiThermDetail As PlugIns.PsiTherm.IPsiDetailElement
        ZielFenster = CyCore.Application.ActiveView
        ' When no view is returned, the whole block is skipped, nothing is drawn and the form
        ' stays open.
        PsiThermDetail = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ZielFenster, 20.0)
        If Not (PsiThermDetail Is Nothing) Then

            'Fläche: Boden
            Dim Boden As New CyMath.Geo2D.Poly2
            ' Corners are added in ring order around the area, so neighbouring areas share edges;
            ' for example, edge 02–09 is also an edge of the Estrich_Mauerwerk polygon.
            Boden.AddPoint(Punkt(01))
            Boden.AddPoint(Punkt(02))
            Boden.AddPoint(Punkt(09))
            Boden.AddPoint(Punkt(08))
            Dim BodenMaterial As IAECMaterial = Auswahl_Material(1).AecMaterial
            PsiThermDetail.CreateHeatArea(Boden, BodenMaterial, False, PlugIns.PsiTherm.eMeshDensity.VeryFine, False)

            'Fläche: Estrich + Mauerwerk
            Dim Estrich_Mauerwerk As New CyMath.Geo2D.Poly2
            Estrich_Mauerwerk.AddPoint(Punkt(02))
            Estrich_Mauerwerk.AddPoint(Punkt(03))
            Estrich_Mauerwerk.AddPoint(Punkt(10))
            Estrich_Mauerwerk.AddPoint(Punkt(09))
            Dim Estrich_MauerwerkMaterial As IAECMaterial = Auswahl_Material(2).AecMaterial
            PsiThermDetail.CreateHeatArea(Estrich_Mauerwerk, Estrich_MauerwerkMaterial, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            'Fläche: Sperrschicht
            Dim Sperrschicht As New CyMath.Geo2D.Poly2
            Sperrschicht.AddPoint(Punkt(03))
            Sperrschicht.AddPoint(Punkt(04))
            Sperrschicht.AddPoint(Punkt(07))
            Sperrschicht.AddPoint(Punkt(05))
            Dim SperrschichtMaterial As IAECMaterial = Auswahl_Material(3).AecMaterial
            PsiThermDetail.CreateHeatArea(Sperrschicht, SperrschichtMaterial, False, PlugIns.PsiTherm.eMeshDensity.VeryFine, False)

            'Fläche: Sperrschicht
            Dim Sperrschicht_U_Wert As New CyMath.Geo2D.Poly2
            ' The second barrier-layer polygon reuses material slot 3, so changing that selector
            ' changes both barrier areas at once.
            Sperrschicht_U_Wert.AddPoint(Punkt(05))
            Sperrschicht_U_Wert.AddPoint(Punkt(06))
            Sperrschicht_U_Wert.AddPoint(Punkt(12))
            Sperrschicht_U_Wert.AddPoint(Punkt(11))
            Dim Sperrschicht_U_WertMaterial As IAECMaterial = Auswahl_Material(3).AecMaterial
            PsiThermDetail.CreateHeatArea(Sperrschicht_U_Wert, Sperrschicht_U_WertMaterial, False, PlugIns.PsiTherm.eMeshDensity.VeryFine, False)

            'Fläche: Material 5
            Dim Flaeche_Material_5 As New CyMath.Geo2D.Poly2
            ' Material slot 5 also feeds the Sockeldämmung and Perimeterdämmung areas below, so
            ' all three insulation areas always share one material.
            Flaeche_Material_5.AddPoint(Punkt(10))
            Flaeche_Material_5.AddPoint(Punkt(18))
            Flaeche_Material_5.AddPoint(Punkt(19))
            Flaeche_Material_5.AddPoint(Punkt(36))
            Dim Flaeche_Material_5Material As IAECMaterial = Auswahl_Material(5).AecMaterial
            PsiThermDetail.CreateHeatArea(Flaeche_Material_5, Flaeche_Material_5Material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            'Fläche: Material 6
            Dim Flaeche_Material_6_a As New CyMath.Geo2D.Poly2
            Flaeche_Material_6_a.AddPoint(Punkt(36))
            Flaeche_Material_6_a.AddPoint(Punkt(14))
            Flaeche_Material_6_a.AddPoint(Punkt(17))
            Flaeche_Material_6_a.AddPoint(Punkt(31))
            Dim Flaeche_Material_6_aMaterial As IAECMaterial = Auswahl_Material(6).AecMaterial
            PsiThermDetail.CreateHeatArea(Flaeche_Material_6_a, Flaeche_Material_6_aMaterial, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            'Fläche: Material 6
            Dim Flaeche_Material_6_b As New CyMath.Geo2D.Poly2
            ' This six-point outline shares corner 14 with area 6_a and edge 18–19 with the
            ' material 5 area; together the two polygons cover the L-shaped slot 6 region.
            Flaeche_Material_6_b.AddPoint(Punkt(14))
            Flaeche_Material_6_b.AddPoint(Punkt(16))
            Flaeche_Material_6_b.AddPoint(Punkt(22))
            Flaeche_Material_6_b.AddPoint(Punkt(20))
            Flaeche_Material_6_b.AddPoint(Punkt(18))
            Flaeche_Material_6_b.AddPoint(Punkt(19))
            Dim Flaeche_Material_6_bMaterial As IAECMaterial = Auswahl_Material(6).AecMaterial
            PsiThermDetail.CreateHeatArea(Flaeche_Material_6_b, Flaeche_Material_6_bMaterial, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            'Fläche: Material 7
            Dim Flaeche_Material_7 As New CyMath.Geo2D.Poly2
            Flaeche_Material_7.AddPoint(Punkt(16))
            Flaeche_Material_7.AddPoint(Punkt(17))
            Flaeche_Material_7.AddPoint(Punkt(38))
            Flaeche_Material_7.AddPoint(Punkt(37))
            Dim Flaeche_Material_7Material As IAECMaterial = Auswahl_Material(7).AecMaterial
            PsiThermDetail.CreateHeatArea(Flaeche_Material_7, Flaeche_Material_7Material, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            ' Auswahl 0 and 2 build the same eight-point slab outline but differ in material slot
            ' (0 versus 8) and in the third argument, which is True only here; Auswahl 1 builds no
            ' slab area at all.
            If Auswahl = 0 Then

                'Fläche: Kellerrohdecke
                Dim KellerRohDecke As New CyMath.Geo2D.Poly2
                KellerRohDecke.AddPoint(Punkt(13))
                KellerRohDecke.AddPoint(Punkt(11))
                KellerRohDecke.AddPoint(Punkt(20))
                KellerRohDecke.AddPoint(Punkt(22))
                KellerRohDecke.AddPoint(Punkt(37))
                KellerRohDecke.AddPoint(Punkt(38))
                KellerRohDecke.AddPoint(Punkt(24))
                KellerRohDecke.AddPoint(Punkt(23))
                Dim KellerDeckeMaterial As IAECMaterial = Auswahl_Material(0).AecMaterial
                PsiThermDetail.CreateHeatArea(KellerRohDecke, KellerDeckeMaterial, True, PlugIns.PsiTherm.eMeshDensity.Coarse, False)

            End If
            If Auswahl = 2 Then

                'Fläche: Kellerrohdecke
                Dim KellerRohDecke As New CyMath.Geo2D.Poly2
                KellerRohDecke.AddPoint(Punkt(13))
                KellerRohDecke.AddPoint(Punkt(11))
                KellerRohDecke.AddPoint(Punkt(20))
                KellerRohDecke.AddPoint(Punkt(22))
                KellerRohDecke.AddPoint(Punkt(37))
                KellerRohDecke.AddPoint(Punkt(38))
                KellerRohDecke.AddPoint(Punkt(24))
                KellerRohDecke.AddPoint(Punkt(23))
                ' The material comes from slot 8 here, unlike the Auswahl 0 branch, which uses
                ' slot 0.
                Dim KellerDeckeMaterial As IAECMaterial = Auswahl_Material(8).AecMaterial
                PsiThermDetail.CreateHeatArea(KellerRohDecke, KellerDeckeMaterial, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)

            End If

            'Fläche: Sockeldämmung
            Dim Sockeldämmung As New CyMath.Geo2D.Poly2
            Sockeldämmung.AddPoint(Punkt(25))
            Sockeldämmung.AddPoint(Punkt(26))
            Sockeldämmung.AddPoint(Punkt(28))
            Sockeldämmung.AddPoint(Punkt(27))
            Dim SockeldämmungMaterial = Auswahl_Material(5).AecMaterial
            PsiThermDetail.CreateHeatArea(Sockeldämmung, SockeldämmungMaterial, False, PlugIns.PsiTherm.eMeshDensity.VeryFine, False)

            'Fläche: Perimeterdämmung
            Dim Perimeterdämmung As New CyMath.Geo2D.Poly2
            Perimeterdämmung.AddPoint(Punkt(27))
            Perimeterdämmung.AddPoint(Punkt(08))
            Perimeterdämmung.AddPoint(Punkt(31))
            Perimeterdämmung.AddPoint(Punkt(30))
            Dim PerimeterdämmungMaterial = Auswahl_Material(5).AecMaterial
            PsiThermDetail.CreateHeatArea(Perimeterdämmung, PerimeterdämmungMaterial, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            'Fläche: Stahlbeton-rahmen
            Dim Stahlbetonrahmen As New CyMath.Geo2D.Poly2
            Stahlbetonrahmen.AddPoint(Punkt(26))
            Stahlbetonrahmen.AddPoint(Punkt(28))
            Stahlbetonrahmen.AddPoint(Punkt(30))
            Stahlbetonrahmen.AddPoint(Punkt(29))
            Dim Stahlbeton_rahmenMaterial = Auswahl_Material(4).AecMaterial
            PsiThermDetail.CreateHeatArea(Stahlbetonrahmen, Stahlbeton_rahmenMaterial, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            'Raumluftgrenze: Innen (senkrecht)
            Dim RLG_Senkrecht As New CyMath.Geo2D.Poly2
            RLG_Senkrecht.AddPoint(Punkt(01))
            RLG_Senkrecht.AddPoint(Punkt(25))
            ' The two inside boundaries form a chain 01→25→29 along the heated side, using the
            ' RB_Innen_2 and RB_Innen_3 settings.
            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, RLG_Senkrecht, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Raumluftgrenze: Untere Kante Wärmedämmung
            Dim RLG_Waagerecht As New CyMath.Geo2D.Poly2
            RLG_Waagerecht.AddPoint(Punkt(25))
            RLG_Waagerecht.AddPoint(Punkt(29))
            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, RLG_Waagerecht, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            ' For Auswahl 0, the outside boundary runs on to point 20, and the ground boundary
            ' covers the slab edge 20–22–37–38. For Auswahl 1, no outside or ground boundary and
            ' no U-value section are created.
            If Auswahl = 0 Then

                'Raumluftgrenze: Aussen
                Dim Aussen_1 As New CyMath.Geo2D.Poly2
                Aussen_1.AddPoint(Punkt(04))
                Aussen_1.AddPoint(Punkt(07))
                Aussen_1.AddPoint(Punkt(06))
                Aussen_1.AddPoint(Punkt(12))
                Aussen_1.AddPoint(Punkt(11))
                Aussen_1.AddPoint(Punkt(20))
                PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                'Raumluftgrenze: Erdreich
                Dim Erdreich_1 As New CyMath.Geo2D.Poly2
                ' The ground edge lists the slab's points 20, 22, 37 and 38 in reverse order, so
                ' it lies exactly on the slab outline built above.
                Erdreich_1.AddPoint(Punkt(38))
                Erdreich_1.AddPoint(Punkt(37))
                Erdreich_1.AddPoint(Punkt(22))
                Erdreich_1.AddPoint(Punkt(20))
                PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Ground, Erdreich_1, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                'U-Wert-Schnitt: 1
                PsiThermDetail.CreateUValueSection(Punkt(32), Punkt(33), "U1", Wirkungslaenge(1), 1.0)

                'U-Wert-Schnitt: 2
                PsiThermDetail.CreateUValueSection(Punkt(34), Punkt(35), "U2", Wirkungslaenge(2), 0.6)

            End If

            If Auswahl = 2 Then
                'Raumluftgrenze: Aussen
                Dim Aussen_1 As New CyMath.Geo2D.Poly2
                ' For Auswahl 2, the outside boundary ends at point 13 instead of continuing to
                ' 20, and no U-value sections are created.
                Aussen_1.AddPoint(Punkt(04))
                Aussen_1.AddPoint(Punkt(07))
                Aussen_1.AddPoint(Punkt(06))
                Aussen_1.AddPoint(Punkt(12))
                Aussen_1.AddPoint(Punkt(13))
                PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                'Raumluftgrenze: Erdreich
                Dim Erdreich_1 As New CyMath.Geo2D.Poly2
                ' The ground boundary is the single edge 23–24, which is the slab polygon's
                ' closing side (…24, 23, back to 13).
                Erdreich_1.AddPoint(Punkt(23))
                Erdreich_1.AddPoint(Punkt(24))
                PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Ground, Erdreich_1, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            End If

            ' Auswahl 0 and 1 both map to AxiPlanar, and 2 maps to Axisymmetric; any other value
            ' leaves CalculationType at whatever the new view had.
            Select Case Auswahl

                Case 0, 1

                    'Berechnungsart
                    PsiThermDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.AxiPlanar

                Case 2

                    PsiThermDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.Axisymmetric

            End Select

            ' Dimension chains are added only for the non-axisymmetric types; the two offsets have
            ' opposite signs.
            Select Case Auswahl

                Case 0, 1

                    'Abstandsmaße
                    Masskette_einfuegen(PsiThermDetail, Punkt(40), Punkt(41), -0.2, "AAW")
                    Masskette_einfuegen(PsiThermDetail, Punkt(42), Punkt(43), 0.2, "Abf")

            End Select

            'Beschriftung
            Text_einfuegen(PsiThermDetail, Punkt(44), My.Resources.Text_Beheizt)

            'Name Detailschnitt
            Text_einfuegen(PsiThermDetail, Punkt(100), My.Resources.Name_Auswahl_11, Torvolio.CyGUI.Drawing.HAlignment.Right)

            'Wärmedämmung setzen
            Daemmung_einfuegen(PsiThermDetail, Punkt(25), Punkt(27), Punkt(26))
            ' Each hatch takes three corners of an area built above with material slot 5
            ' (perimeter 08/31/30 and the material 5 area 10/18/19); the last call uses corners of
            ' the material 7 area.
            Daemmung_einfuegen(PsiThermDetail, Punkt(08), Punkt(31), Punkt(30))
            Daemmung_einfuegen(PsiThermDetail, Punkt(10), Punkt(18), Punkt(19))
            Daemmung_einfuegen(PsiThermDetail, Punkt(37), Punkt(38), Punkt(17))

            'Ansicht vergrößern
            PsiThermDetail.ZoomAll()
            ' The new view's parent is activated before the form closes, so the user lands on the
            ' finished detail.
            CyCore.Application.OnMdiChildActivate(PsiThermDetail.ParentView)
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Following the parameter order given in the comment, this preselects entry 1 and passes True
    ''' only for WindNormal.
    ''' </summary>
    Private Sub Detail_20_Setzen()

        'Einstellungen zum Form hinzufügen
        ' Berechnungsart_Setzen(Auswahl, Axialsymmetrisch, AxiPlanar, Planar, WindNormal, WindHorizontal, WindMinimal)
        Berechungsart_Setzen(1, False, False, False, True, False, False)


        'Materialauswahl_ein_aus
        Dim Anzahl As Integer
        ' Anzahl controls the enable calls and the initialisation loop alike, so selectors beyond
        ' 8 are neither enabled nor initialised.
        Anzahl = 8
        Materialauswahl_aktivieren(Anzahl)

        'Materialdicke_aktivieren
        Materialdicke_aktivieren(Anzahl)

        ' The array has slots 0 to 10; slot 0 is never filled, and the loop starts at 1.
        Dim Material_Name(10) As IAECMaterial
        Material_Name(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Name(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        ' Slots 1 and 3 both look up the same plaster material name, so both selectors start with
        ' the same material.
        Material_Name(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Name(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material_Name(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Name(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material_Name(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        ' FindMaterial's result is passed straight to the selector; a name that is not found
        ' reaches InitMaterialSelector unchanged.
        Material_Name(8) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        'Materialauswahl
        Dim i As Integer
        ' Auswahl_Material(0) is not touched here, so it keeps whatever state it had before this
        ' call.
        For i = 1 To Anzahl
            Auswahl_Material(i).InitMaterialSelector(Material_Name(i))
        Next

        'Materialdicke: Wert(Normal, Min, Max)
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        ' Each call passes default, minimum and maximum thickness in metres, e.g. 0.3 with a range
        ' from 0.24 to 0.6 for the masonry layer.
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        Materialdicke_4_setzen(0.05, 0.03, 0.1)
        Materialdicke_5_setzen(0.05, 0.03, 0.2)
        ' Layer 6 passes two extra arguments, 2 and 0.01, after the usual three values.
        Materialdicke_6_setzen(0.18, 0.14, 0.3, 2, 0.01)
        ' Minimum and default are both 0.3 here, so this layer can only get thicker.
        Materialdicke_7_setzen(0.3, 0.3, 0.5)

        'Materialdicke_8_setzen: Materialschicht_setzen(Wert Normal, Wert Min, Wert Max, Caption, Text)
        'Material_ohne
        Materialdicke_8_setzen(0.0, 0.0, 0.0)


        ' The preview is chosen only after all settings are applied, by passing the detail number
        ' 20.
        Vorlage_Vorschau(20)

    End Sub

    Private Sub Detail_20_Vorschau()

        ' The path is written with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if Bild_20.png is missing and keeps the file open while the image
        ' is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_20.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

End Class
