' Creates a thermal model in the active drawing for detail 1 and prepares the form for detail 2.
' Detail_1_Bauen reads the chosen calculation variant and lets Detail_1_Abmessungen run. It then
' turns numbered entries of Punkt into polygons and makes them heat areas, using materials from
' Auswahl_Material. After that it adds boundaries, U-value sections, dimension chains, texts and
' insulation marks, and closes the form. Detail_2_Setzen sets up the seven material selectors with
' start materials and thickness values, and Detail_2_Vorschau loads the preview picture for detail
' 2.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing

Partial Public Class Form_Waermebruecke_bauen
    Inherits Form

    ''' <summary>
    ''' All geometry comes from Punkt by index. The variant decides which inner areas, boundaries
    ''' and U-value sections are created and which calculation type is set.
    ''' </summary>
    Private Sub Detail_1_Bauen()

        Dim Detail_1_Ausfuehrung As Integer

        ' The variant comes from the item data of the selected entry, not its position in the
        ' list. Values 0, 1 and 2 are handled below. Any other value still gets the shared areas,
        ' dimension chains, texts and insulation marks, but no variant areas, boundaries or
        ' calculation type.
        Detail_1_Ausfuehrung = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' Runs before any Punkt entry is read, so whatever it sets up is in place before the
        ' polygons below are built.
        Detail_1_Abmessungen()


        'Thermisches Modell erzeugen:
        Dim Neue_Zeichnung As IView = Application.ActiveView
        ' The new view is created on the currently active view, with 20 passed as the second
        ' argument.
        Dim Neues_Therm_Modell As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Neue_Zeichnung, 20)

        ' If creation returns Nothing the whole build is skipped, including Me.Close, so the form
        ' stays open.
        If Not (Neues_Therm_Modell Is Nothing) Then

            With Neues_Therm_Modell

                ' BW_1 and BW_2 are built for every variant and share the edge between Punkt(2)
                ' and Punkt(5).
                Dim BW_1 As Poly2 = New Poly2
                With BW_1
                    .AddPoint(Punkt(1))
                    .AddPoint(Punkt(2))
                    .AddPoint(Punkt(5))
                    .AddPoint(Punkt(4))
                End With
                Dim Material_BW_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
                ' Points are added in ring order. BW_1 and BW_10 are the only areas meshed with
                ' low density.
                .CreateHeatArea(BW_1, Material_BW_1, False, eMeshDensity.Low, False)

                Dim BW_2 As Poly2 = New Poly2
                With BW_2
                    .AddPoint(Punkt(2))
                    .AddPoint(Punkt(3))
                    .AddPoint(Punkt(6))
                    .AddPoint(Punkt(5))
                End With
                Dim Material_BW_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
                .CreateHeatArea(BW_2, Material_BW_2, False, eMeshDensity.Medium, False)

                ' Variants 0 and 1 get identical heat areas here. Within this method they differ
                ' only in the boundary block below, which has no branch for variant 1.
                Select Case Detail_1_Ausfuehrung
                    Case 0, 1

                        ' BW_3 (6, 8, 11, 4) and BW_4 (4, 11, 16, 19) share the edge between
                        ' Punkt(4) and Punkt(11).
                        Dim BW_3 As Poly2 = New Poly2
                        With BW_3
                            .AddPoint(Punkt(6))
                            .AddPoint(Punkt(8))
                            .AddPoint(Punkt(11))
                            .AddPoint(Punkt(4))
                        End With
                        ' BW_3, BW_5 and BW_7 all take their material from slot 5, in both variant
                        ' branches.
                        Dim Material_BW_3 As IAECMaterial = Auswahl_Material(5).AecMaterial
                        .CreateHeatArea(BW_3, Material_BW_3, False, eMeshDensity.Medium, False)

                        Dim BW_4 As Poly2 = New Poly2
                        With BW_4
                            .AddPoint(Punkt(4))
                            .AddPoint(Punkt(11))
                            .AddPoint(Punkt(16))
                            .AddPoint(Punkt(19))
                        End With
                        Dim Material_BW_4 As IAECMaterial = Auswahl_Material(0).AecMaterial
                        ' Every area built from Auswahl_Material(0) passes True as the third
                        ' argument, and no other area does. Keep that pairing if a material slot
                        ' changes.
                        .CreateHeatArea(BW_4, Material_BW_4, True, eMeshDensity.Medium, False)

                        ' BW_5 (9, 10, 12, 11) and BW_6 (11, 12, 14, 13) meet along the edge from
                        ' Punkt(11) to Punkt(12). Variant 2 replaces both with a single area from
                        ' 9, 10, 14, 13.
                        Dim BW_5 As Poly2 = New Poly2
                        With BW_5
                            .AddPoint(Punkt(9))
                            .AddPoint(Punkt(10))
                            .AddPoint(Punkt(12))
                            .AddPoint(Punkt(11))
                        End With
                        Dim Material_BW_5 As IAECMaterial = Auswahl_Material(5).AecMaterial
                        .CreateHeatArea(BW_5, Material_BW_5, False, eMeshDensity.Medium, False)

                        Dim BW_6 As Poly2 = New Poly2
                        With BW_6
                            .AddPoint(Punkt(11))
                            .AddPoint(Punkt(12))
                            .AddPoint(Punkt(14))
                            .AddPoint(Punkt(13))
                        End With
                        Dim Material_BW_6 As IAECMaterial = Auswahl_Material(0).AecMaterial
                        .CreateHeatArea(BW_6, Material_BW_6, True, eMeshDensity.Medium, False)

                        ' BW_7 is the only three-point area, a triangle from Punkt(7), Punkt(8)
                        ' and Punkt(9), built the same way in both variant branches.
                        Dim BW_7 As Poly2 = New Poly2
                        With BW_7
                            .AddPoint(Punkt(7))
                            .AddPoint(Punkt(8))
                            .AddPoint(Punkt(9))
                        End With
                        Dim Material_BW_7 As IAECMaterial = Auswahl_Material(5).AecMaterial
                        .CreateHeatArea(BW_7, Material_BW_7, False, eMeshDensity.Medium, False)

                        ' BW_8 is a ten-point ring meshed densely. It reuses points 7, 9, 10, 13,
                        ' 14 and 16 from the neighbouring areas, so moving one of those points
                        ' changes several areas together.
                        Dim BW_8 As Poly2 = New Poly2
                        With BW_8
                            .AddPoint(Punkt(15))
                            .AddPoint(Punkt(20))
                            .AddPoint(Punkt(22))
                            .AddPoint(Punkt(23))
                            .AddPoint(Punkt(16))
                            .AddPoint(Punkt(13))
                            .AddPoint(Punkt(14))
                            .AddPoint(Punkt(10))
                            .AddPoint(Punkt(9))
                            .AddPoint(Punkt(7))
                        End With
                        Dim Material_BW_8 As IAECMaterial = Auswahl_Material(0).AecMaterial
                        .CreateHeatArea(BW_8, Material_BW_8, True, eMeshDensity.Dense, False)

                    ' Variant 2 covers the points of BW_3 and BW_4 with one area from Punkt(6),
                    ' Punkt(8), Punkt(16) and Punkt(19) using slot 5, and builds no BW_4 or BW_6.
                    Case 2

                        Dim BW_3 As Poly2 = New Poly2
                        With BW_3
                            .AddPoint(Punkt(6))
                            .AddPoint(Punkt(8))
                            .AddPoint(Punkt(16))
                            .AddPoint(Punkt(19))
                        End With
                        Dim Material_BW_3 As IAECMaterial = Auswahl_Material(5).AecMaterial
                        .CreateHeatArea(BW_3, Material_BW_3, False, eMeshDensity.Medium, False)

                        Dim BW_5 As Poly2 = New Poly2
                        With BW_5
                            .AddPoint(Punkt(9))
                            .AddPoint(Punkt(10))
                            .AddPoint(Punkt(14))
                            .AddPoint(Punkt(13))
                        End With
                        Dim Material_BW_5 As IAECMaterial = Auswahl_Material(5).AecMaterial
                        .CreateHeatArea(BW_5, Material_BW_5, False, eMeshDensity.Medium, False)

                        Dim BW_7 As Poly2 = New Poly2
                        With BW_7
                            .AddPoint(Punkt(7))
                            .AddPoint(Punkt(8))
                            .AddPoint(Punkt(9))
                        End With
                        Dim Material_BW_7 As IAECMaterial = Auswahl_Material(5).AecMaterial
                        .CreateHeatArea(BW_7, Material_BW_7, False, eMeshDensity.Medium, False)

                        ' Unlike variants 0 and 1, this BW_8 starts at Punkt(6) and Punkt(21),
                        ' uses slot 6 and passes False. The part around Punkt(15) and Punkt(20)
                        ' becomes the separate area BW_9, which takes slot 0 and True.
                        Dim BW_8 As Poly2 = New Poly2
                        With BW_8
                            .AddPoint(Punkt(6))
                            .AddPoint(Punkt(21))
                            .AddPoint(Punkt(22))
                            .AddPoint(Punkt(23))
                            .AddPoint(Punkt(16))
                            .AddPoint(Punkt(13))
                            .AddPoint(Punkt(14))
                            .AddPoint(Punkt(10))
                            .AddPoint(Punkt(9))
                            .AddPoint(Punkt(7))
                        End With
                        Dim Material_BW_8 As IAECMaterial = Auswahl_Material(6).AecMaterial
                        .CreateHeatArea(BW_8, Material_BW_8, False, eMeshDensity.Dense, False)

                        Dim BW_9 As Poly2 = New Poly2
                        With BW_9
                            .AddPoint(Punkt(15))
                            .AddPoint(Punkt(20))
                            .AddPoint(Punkt(21))
                            .AddPoint(Punkt(6))
                        End With
                        Dim Material_BW_9 As IAECMaterial = Auswahl_Material(0).AecMaterial
                        .CreateHeatArea(BW_9, Material_BW_9, True, eMeshDensity.Dense, False)

                End Select

                ' BW_10 to BW_12 are added for every variant after the variant-specific areas.
                ' BW_10 and BW_11 both use slot 4 but with different mesh densities.
                Dim BW_10 As Poly2 = New Poly2
                With BW_10
                    .AddPoint(Punkt(24))
                    .AddPoint(Punkt(25))
                    .AddPoint(Punkt(27))
                    .AddPoint(Punkt(26))
                End With
                Dim Material_BW_10 As IAECMaterial = Auswahl_Material(4).AecMaterial
                .CreateHeatArea(BW_10, Material_BW_10, False, eMeshDensity.Low, False)

                Dim BW_11 As Poly2 = New Poly2
                With BW_11
                    .AddPoint(Punkt(4))
                    .AddPoint(Punkt(26))
                    .AddPoint(Punkt(28))
                    .AddPoint(Punkt(19))
                End With
                Dim Material_BW_11 As IAECMaterial = Auswahl_Material(4).AecMaterial
                .CreateHeatArea(BW_11, Material_BW_11, False, eMeshDensity.Medium, False)

                Dim BW_12 As Poly2 = New Poly2
                With BW_12
                    .AddPoint(Punkt(25))
                    .AddPoint(Punkt(27))
                    .AddPoint(Punkt(28))
                    .AddPoint(Punkt(29))
                End With
                Dim Material_BW_12 As IAECMaterial = Auswahl_Material(3).AecMaterial
                .CreateHeatArea(BW_12, Material_BW_12, False, eMeshDensity.Medium, False)


                ' Boundaries and U-value sections are created only for variants 0 and 2; variant 1
                ' gets neither.
                Select Case Detail_1_Ausfuehrung

                    Case 0

                        Dim RB_1 As Poly2 = New Poly2
                        RB_1.AddPoint(Punkt(3))
                        RB_1.AddPoint(Punkt(7))
                        RB_1.AddPoint(Punkt(9))
                        RB_1.AddPoint(Punkt(10))
                        ' Each boundary gets a type, its polyline and six form values. Both
                        ' variants use the same RB_Aussen_1 values; only the polyline differs: 3,
                        ' 7, 9, 10 here and 3, 6, 21 for variant 2.
                        .CreateHeatBoundary(PsiTherm.BoundaryType.outside, RB_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                        Dim RB_2 As Poly2 = New Poly2
                        RB_2.AddPoint(Punkt(1))
                        RB_2.AddPoint(Punkt(24))
                        ' RB_2 and RB_3 are the same two-point lines, 1 to 24 and 24 to 29, in
                        ' variants 0 and 2.
                        .CreateHeatBoundary(PsiTherm.BoundaryType.inside, RB_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                        Dim RB_3 As Poly2 = New Poly2
                        RB_3.AddPoint(Punkt(24))
                        RB_3.AddPoint(Punkt(29))
                        .CreateHeatBoundary(PsiTherm.BoundaryType.inside, RB_3, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                        Dim RB_4 As Poly2 = New Poly2
                        RB_4.AddPoint(Punkt(10))
                        RB_4.AddPoint(Punkt(12))
                        RB_4.AddPoint(Punkt(4))
                        RB_4.AddPoint(Punkt(19))
                        ' The ground boundary in variant 0 follows four points ending at
                        ' Punkt(19). Variant 2 uses only the line from Punkt(22) to Punkt(23).
                        .CreateHeatBoundary(PsiTherm.BoundaryType.Erdreich, RB_4, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                        'U-Wert-Schnitte einfügen 
                        .CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1.0)

                        ' Together with U1 above, this gives variant 0 two U-value sections: U1
                        ' across Punkt(30)–Punkt(31) with Wirkungslaenge(1) and 1.0, and U2 across
                        ' Punkt(32)–Punkt(33) with Wirkungslaenge(2) and 0.6. Variant 2 adds none.
                        .CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 0.6)

                    Case 2

                        Dim RB_1 As Poly2 = New Poly2
                        RB_1.AddPoint(Punkt(3))
                        RB_1.AddPoint(Punkt(6))
                        RB_1.AddPoint(Punkt(21))
                        .CreateHeatBoundary(PsiTherm.BoundaryType.outside, RB_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                        Dim RB_2 As Poly2 = New Poly2
                        RB_2.AddPoint(Punkt(1))
                        RB_2.AddPoint(Punkt(24))
                        .CreateHeatBoundary(PsiTherm.BoundaryType.inside, RB_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                        Dim RB_3 As Poly2 = New Poly2
                        RB_3.AddPoint(Punkt(24))
                        RB_3.AddPoint(Punkt(29))
                        .CreateHeatBoundary(PsiTherm.BoundaryType.inside, RB_3, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                        Dim RB_4 As Poly2 = New Poly2
                        RB_4.AddPoint(Punkt(22))
                        RB_4.AddPoint(Punkt(23))
                        .CreateHeatBoundary(PsiTherm.BoundaryType.Erdreich, RB_4, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                End Select

                ' Variants 0 and 1 are set to linear, variant 2 to radial-axial. Other values
                ' leave the calculation type as the new model has it.
                Select Case Detail_1_Ausfuehrung
                    Case 0, 1
                        .CalculationType = eCalculationType.Linear
                    Case 2
                        .CalculationType = eCalculationType.RadialAxial
                End Select


                'Abmessungen einfügen 
                If Detail_1_Ausfuehrung = 0 Or Detail_1_Ausfuehrung = 1 Then

                    ' The two labelled chains AAW and Abf use Punkt(34) to Punkt(37) and are added
                    ' only for variants 0 and 1.
                    Masskette_einfuegen(Neues_Therm_Modell, Punkt(34), Punkt(35), -0.3, "AAW")
                    Masskette_einfuegen(Neues_Therm_Modell, Punkt(36), Punkt(37), 0.2, "Abf")

                End If

                ' The five unlabelled chains are added for every variant. They run 3 to 2 to 1 and
                ' 16 to 19 to 28 to 29, so consecutive chains share their end points.
                Masskette_einfuegen(Neues_Therm_Modell, Punkt(3), Punkt(2), -0.15)
                Masskette_einfuegen(Neues_Therm_Modell, Punkt(2), Punkt(1), -0.15)
                Masskette_einfuegen(Neues_Therm_Modell, Punkt(16), Punkt(19), 0.2)
                Masskette_einfuegen(Neues_Therm_Modell, Punkt(19), Punkt(28), 0.2)
                Masskette_einfuegen(Neues_Therm_Modell, Punkt(28), Punkt(29), 0.2)


                'Text einfügen
                Text_einfuegen(Neues_Therm_Modell, Punkt(38), My.Resources.Resources.Text_Beheizt)
                ' Punkt(100) is read here as a text position next to the construction points. This
                ' text is centred, while the previous call passes no alignment.
                Text_einfuegen(Neues_Therm_Modell, Punkt(100), My.Resources.Resources.Name_Auswahl_1, HAlignment.Center)

                'Dämmung einfügen
                Daemmung_einfuegen(Neues_Therm_Modell, Punkt(27), Punkt(25), Punkt(26))
                ' Both insulation marks take Punkt(26) as their third point.
                Daemmung_einfuegen(Neues_Therm_Modell, Punkt(4), Punkt(19), Punkt(26))


                'In Gesamtansicht zoomen
                Neues_Therm_Modell.ZoomAll()

                ' The model's ParentView is handed to the application's MDI activation before the
                ' form closes. Me.Close comes last, so it runs only after the model is complete.
                Application.OnMdiChildActivate(.ParentView)

                Me.Close()

            End With

        End If

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 2: it sets the calculation choices, activates seven material
    ''' selectors with their start materials, sets the thickness values, and calls Vorlage_Vorschau
    ''' with 2.
    ''' </summary>
    Private Sub Detail_2_Setzen()

        ' The array holds slots 0 to 10, but only slots 1 to 7 are filled and read; slot 0 stays
        ' Nothing.
        Dim Neues_Material(10) As IAECMaterial
        Dim Anzahl_Materialien As Integer

        ' Berechnungsart
        Berechungsart_Setzen(0, False, False, False, True, True, False)

        ' Auswahlfenster
        Anzahl_Materialien = 7
        ' The same count of 7 drives both activations and the loop below. Adding a material means
        ' raising it and filling the matching slot.
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        Neues_Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Neues_Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Neues_Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Neues_Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Neues_Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        ' Slots 4 and 6 both start from Material_Daemmung, but each selector is initialised
        ' separately.
        Neues_Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Neues_Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        ' Material
        For Material As Integer = 1 To Anzahl_Materialien
            ' Selector n receives Neues_Material(n), so the slot numbers above are the selector
            ' numbers.
            Auswahl_Material(Material).InitMaterialSelector(Neues_Material(Material))
        Next Material

        ' Abmessungen
        Materialdicke_1_setzen(0.01, 0.005, 0.03)   'Putz
        Materialdicke_2_setzen(0.3, 0.175, 0.6)     'Mauerwerk 1
        Materialdicke_3_setzen(0.05, 0.03, 0.15)    'Estrich
        Materialdicke_4_setzen(0.05, 0.03, 0.15)    'Dämmung
        Materialdicke_5_setzen(0.25, 0.15, 0.35, 2, 0.01)    'Stahlbeton
        Materialdicke_6_setzen(0.06, 0.03, 0.15)     'Dämmung
        Materialdicke_7_setzen(0.0, 0.0, 0.0)       'Erdreich

        ' Randbedingungen
        Vorlage_Vorschau(2)

    End Sub

    ''' <summary>
    ''' Loads the detail 2 preview from the PlugIns\C1Assistent folder below the application
    ''' directory. The path is written with backslashes, and each one is replaced by the platform
    ''' separator, so it is unchanged on Windows. Image.FromFile throws FileNotFoundException if the
    ''' picture is missing.
    ''' </summary>
    Private Sub Detail_2_Vorschau()

        'Bild einfügen
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\" & "Bild_2.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

End Class
