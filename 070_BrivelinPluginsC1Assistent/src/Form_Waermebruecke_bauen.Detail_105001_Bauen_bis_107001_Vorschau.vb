' Turns the form's inputs into a thermal-bridge model in the PsiTherm plug-in and prepares the
' form for detail 107001. Detail_105001_Bauen first calls Detail_105001_Abmessungen, then reads
' the point table Punkt, the material selectors Auswahl_Material and the RB_* boundary settings.
' From these it creates a new PsiTherm view with heat areas, insulation, boundaries, a U-value
' section, climate data and labels, and then closes the form. Detail_107001_Setzen enables nine
' material selectors, preloads their materials and thickness limits, and calls Vorlage_Vorschau.
' Detail_107001_Vorschau loads the detail's preview picture from the plug-in folder.
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Builds the complete model for detail 105001 in a new PsiTherm view. Any exception from the
    ''' steps below lands in the single Catch and is shown to the user, and the form then stays
    ''' open.
    ''' </summary>
    Private Sub Detail_105001_Bauen()

        Try

            ' Fixed outside temperature passed to SetClimateData further down; the user cannot
            ' change it on this form.
            Const Aussentemperatur As Double = 7.5

            Dim Berechnungsart As Integer

            ' The calculation type comes from the ItemData of the selected combo entry, not from
            ' the list position. It decides both CalculationType and whether the dimension chain
            ' is drawn.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt lookup, because every polygon, boundary, label and flag
            ' below takes its coordinates from Punkt.
            Detail_105001_Abmessungen()

            Dim Active_View As IView
            Active_View = Application.ActiveView

            Dim PsiTherm_View As Brivelin.PlugIns.PsiTherm.IPsiDetailElement

            ' If no view can be created, the method returns quietly: no message is shown and the
            ' form is not closed.
            PsiTherm_View = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Active_View, 20)
            If PsiTherm_View Is Nothing = True Then Exit Sub

            Dim Material_1 As IAECMaterial
            Dim Material_2 As IAECMaterial
            Dim Material_3 As IAECMaterial
            Dim Material_4 As IAECMaterial
            Dim Material_5 As IAECMaterial
            Dim Material_6 As IAECMaterial

            ' Only the first six selectors are used for this detail, and each one is read once so
            ' it can be reused for several areas.
            Material_1 = Auswahl_Material(1).AecMaterial
            Material_2 = Auswahl_Material(2).AecMaterial
            Material_3 = Auswahl_Material(3).AecMaterial
            Material_4 = Auswahl_Material(4).AecMaterial
            Material_5 = Auswahl_Material(5).AecMaterial
            Material_6 = Auswahl_Material(6).AecMaterial


            ' Heat areas are given as point indices into Punkt. Points 1 to 10 form one part of
            ' the detail, and 101 to 110 repeat the same layout, materials and mesh densities one
            ' hundred indices higher.
            Dim Polygon_1 As New CyMath.Geo2D.Poly2
            Polygon_1.AddPoint(Punkt(5))
            Polygon_1.AddPoint(Punkt(6))
            Polygon_1.AddPoint(Punkt(9))
            Polygon_1.AddPoint(Punkt(3))
            PsiTherm_View.CreateHeatArea(Polygon_1, Material_1, False, PsiTherm.eMeshDensity.FineMesh, False)

            Dim Polygon_2 As New CyMath.Geo2D.Poly2
            Polygon_2.AddPoint(Punkt(1))
            Polygon_2.AddPoint(Punkt(2))
            Polygon_2.AddPoint(Punkt(8))
            Polygon_2.AddPoint(Punkt(5))
            ' Material 2 gets a coarse mesh here, while the neighbouring Polygon_1 and Polygon_3
            ' get a fine one.
            PsiTherm_View.CreateHeatArea(Polygon_2, Material_2, False, PsiTherm.eMeshDensity.CoarseMesh, False)

            ' Adds insulation between three points of the first group; the same pattern is
            ' repeated below for points 8/4/10 and 7/10/9.
            Daemmung_einfuegen(PsiTherm_View, Punkt(1),
                                              Punkt(2),
                                              Punkt(5)
                           )                                                                                        'Dämmung

            Dim Polygon_3 As New CyMath.Geo2D.Poly2
            Polygon_3.AddPoint(Punkt(6))
            Polygon_3.AddPoint(Punkt(8))
            Polygon_3.AddPoint(Punkt(4))
            Polygon_3.AddPoint(Punkt(9))
            PsiTherm_View.CreateHeatArea(Polygon_3, Material_2, False, PsiTherm.eMeshDensity.FineMesh, False)


            Daemmung_einfuegen(PsiTherm_View, Punkt(8),
                                              Punkt(4),
                                              Punkt(10)
                           )                                                                                        'Dämmung
            Daemmung_einfuegen(PsiTherm_View, Punkt(7),
                                              Punkt(10),
                                              Punkt(9)
                           )                                                                                        'Dämmung

            '---------------------------------------------------------------------------------------------------------------------------
            Dim Polygon_4 As New CyMath.Geo2D.Poly2
            ' Second group: the same four-point pattern as Polygon_1, shifted by 100 (5→105,
            ' 6→106, 9→109, 3→103).
            Polygon_4.AddPoint(Punkt(105))
            Polygon_4.AddPoint(Punkt(106))
            Polygon_4.AddPoint(Punkt(109))
            Polygon_4.AddPoint(Punkt(103))
            PsiTherm_View.CreateHeatArea(Polygon_4, Material_1, False, PsiTherm.eMeshDensity.FineMesh, False)

            Dim Polygon_5 As New CyMath.Geo2D.Poly2
            Polygon_5.AddPoint(Punkt(101))
            Polygon_5.AddPoint(Punkt(102))
            Polygon_5.AddPoint(Punkt(108))
            Polygon_5.AddPoint(Punkt(105))
            PsiTherm_View.CreateHeatArea(Polygon_5, Material_2, False, PsiTherm.eMeshDensity.CoarseMesh, False)

            Daemmung_einfuegen(PsiTherm_View, Punkt(101),
                                              Punkt(102),
                                              Punkt(105)
                           )                                                                                        'Dämmung

            Dim Polygon_6 As New CyMath.Geo2D.Poly2
            Polygon_6.AddPoint(Punkt(106))
            Polygon_6.AddPoint(Punkt(108))
            Polygon_6.AddPoint(Punkt(104))
            Polygon_6.AddPoint(Punkt(109))
            PsiTherm_View.CreateHeatArea(Polygon_6, Material_2, False, PsiTherm.eMeshDensity.FineMesh, False)


            Daemmung_einfuegen(PsiTherm_View, Punkt(108),
                                              Punkt(104),
                                              Punkt(110)
                           )                                                                                        'Dämmung
            Daemmung_einfuegen(PsiTherm_View, Punkt(107),
                                              Punkt(110),
                                              Punkt(109)
                           )                                                                                        'Dämmung

            '---------------------------------------------------------------------------------------------------------------------------
            Dim Polygon_7 As New CyMath.Geo2D.Poly2
            ' Eight-point outline made from points 11 to 18 for Material 3, meshed very fine. Its
            ' corners 15 and 18 are reused as the soil boundary, and 16 and 17 are reused by
            ' Polygon_9.
            Polygon_7.AddPoint(Punkt(11))
            Polygon_7.AddPoint(Punkt(12))
            Polygon_7.AddPoint(Punkt(13))
            Polygon_7.AddPoint(Punkt(14))
            Polygon_7.AddPoint(Punkt(15))
            Polygon_7.AddPoint(Punkt(16))
            Polygon_7.AddPoint(Punkt(17))
            Polygon_7.AddPoint(Punkt(18))
            PsiTherm_View.CreateHeatArea(Polygon_7, Material_3, False, PsiTherm.eMeshDensity.VeryFineMesh, False)

            ' The two rectangles (20–23 and 60–63) both use Material 4 with a coarse mesh. Their
            ' corners 23 and 62 end the inside boundaries Boundary_5 and Boundary_4.
            Dim Polygon_Rechteck_1 As New CyMath.Geo2D.Poly2
            Polygon_Rechteck_1.AddPoint(Punkt(20))
            Polygon_Rechteck_1.AddPoint(Punkt(21))
            Polygon_Rechteck_1.AddPoint(Punkt(22))
            Polygon_Rechteck_1.AddPoint(Punkt(23))
            PsiTherm_View.CreateHeatArea(Polygon_Rechteck_1, Material_4, False, PsiTherm.eMeshDensity.CoarseMesh, False)

            Dim Polygon_Rechteck_2 As New CyMath.Geo2D.Poly2
            Polygon_Rechteck_2.AddPoint(Punkt(60))
            Polygon_Rechteck_2.AddPoint(Punkt(61))
            Polygon_Rechteck_2.AddPoint(Punkt(62))
            Polygon_Rechteck_2.AddPoint(Punkt(63))
            PsiTherm_View.CreateHeatArea(Polygon_Rechteck_2, Material_4, False, PsiTherm.eMeshDensity.CoarseMesh, False)

            ' Polygon_8 and Polygon_8_unten both use Material 5 with a very fine mesh, built from
            ' points 30–33 and 50–53.
            Dim Polygon_8 As New CyMath.Geo2D.Poly2
            Polygon_8.AddPoint(Punkt(30))
            Polygon_8.AddPoint(Punkt(31))
            Polygon_8.AddPoint(Punkt(32))
            Polygon_8.AddPoint(Punkt(33))
            PsiTherm_View.CreateHeatArea(Polygon_8, Material_5, False, PsiTherm.eMeshDensity.VeryFineMesh, False)

            Dim Polygon_8_unten As New CyMath.Geo2D.Poly2
            Polygon_8_unten.AddPoint(Punkt(50))
            Polygon_8_unten.AddPoint(Punkt(51))
            Polygon_8_unten.AddPoint(Punkt(52))
            Polygon_8_unten.AddPoint(Punkt(53))
            PsiTherm_View.CreateHeatArea(Polygon_8_unten, Material_5, False, PsiTherm.eMeshDensity.VeryFineMesh, False)

            ' Shares the edge 16–17 with Polygon_7 so the two areas meet along it.
            Dim Polygon_9 As New CyMath.Geo2D.Poly2
            Polygon_9.AddPoint(Punkt(16))
            Polygon_9.AddPoint(Punkt(17))
            Polygon_9.AddPoint(Punkt(43))
            Polygon_9.AddPoint(Punkt(42))
            PsiTherm_View.CreateHeatArea(Polygon_9, Material_6, False, PsiTherm.eMeshDensity.VeryFineMesh, False)

            ' This call passes four points, unlike the three-point calls above.
            Daemmung_einfuegen(PsiTherm_View, Punkt(17),
                                              Punkt(43),
                                              Punkt(16),
                                              Punkt(42)
                           )                                                                                        'Dämmung

            ' Boundaries are two-point segments. Each takes its colour, text and the Psi and f
            ' temperature and surface resistance values from the matching RB_* settings set 3 or
            ' set 2.
            Dim Boundary_1 As New CyMath.Geo2D.Poly2
            Boundary_1.AddPoint(Punkt(15))
            Boundary_1.AddPoint(Punkt(18))
            PsiTherm_View.CreateHeatBoundary(PsiTherm.BoundaryType.Erdreich, Boundary_1, RB_Erdreich_3_Farbe, RB_Erdreich_3_Text, RB_Erdreich_3_Psi_Temp, RB_Erdreich_3_Psi_Rs, RB_Erdreich_3_f_Temp, RB_Erdreich_3_f_Rs)

            Dim Boundary_2 As New CyMath.Geo2D.Poly2
            Boundary_2.AddPoint(Punkt(103))
            Boundary_2.AddPoint(Punkt(101))
            ' Boundary_2 and Boundary_3 are the same inside boundary (set 3) placed on each group,
            ' from 103 to 101 and from 3 to 1.
            PsiTherm_View.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Boundary_2, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Dim Boundary_3 As New CyMath.Geo2D.Poly2
            Boundary_3.AddPoint(Punkt(1))
            Boundary_3.AddPoint(Punkt(3))
            PsiTherm_View.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Boundary_3, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Dim Boundary_4 As New CyMath.Geo2D.Poly2
            Boundary_4.AddPoint(Punkt(101))
            Boundary_4.AddPoint(Punkt(62))
            ' Boundary_4 and Boundary_5 use inside set 2. They run from the start points 101 and 1
            ' of the two groups to rectangle corners 62 and 23.
            PsiTherm_View.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Boundary_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Boundary_5 As New CyMath.Geo2D.Poly2
            Boundary_5.AddPoint(Punkt(1))
            Boundary_5.AddPoint(Punkt(23))
            PsiTherm_View.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Boundary_5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim U1_Section_1 As Vector2
            Dim U1_Section_2 As Vector2

            U1_Section_1 = Punkt(200)
            U1_Section_2 = Punkt(201)

            ' The U-value section runs between points 200 and 201 and takes its length from
            ' Wirkungslaenge(1).
            PsiTherm_View.CreateUValueSection(U1_Section_1, U1_Section_2, "U1", Wirkungslaenge(1), 1.0)

            ' ItemData 0 and 1 select an annual calculation and 2 a steady one. Any other value
            ' leaves CalculationType as the view created it.
            Select Case Berechnungsart

                Case 0, 1
                    PsiTherm_View.CalculationType = PsiTherm.eCalculationType.Annual
                Case 2
                    PsiTherm_View.CalculationType = PsiTherm.eCalculationType.Steady

            End Select

            ' Sets Celsius climate data with the 7.5 constant and 20.0.
            PsiTherm_View.SetClimateData(PsiTherm.eTypeOfClimateData.Celsius, Aussentemperatur, 20.0)

            ' The dimension chain is added only for the annual types 0 and 1, so a steady
            ' calculation (2) gets no chain.
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then Masskette_einfuegen(PsiTherm_View, Punkt(220), Punkt(221), 0.3)

            ' Points 210 and 211 get the same heated label, and point 212 gets the detail name.
            ' All three are right-aligned.
            Text_einfuegen(PsiTherm_View, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Right)
            Text_einfuegen(PsiTherm_View, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Right)
            Text_einfuegen(PsiTherm_View, Punkt(212), My.Resources.Name_Auswahl_105_001, HAlignment.Right)
            ' Numbered flags 1 to 6 are drawn only when Beschriftung is set. Each uses a point
            ' pair from 240 to 251, and 1–3 get "SN" while 4–6 get "WO".
            If Beschriftung Then
                Fahne_einfuegen(PsiTherm_View, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(PsiTherm_View, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(PsiTherm_View, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(PsiTherm_View, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiTherm_View, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(PsiTherm_View, Punkt(250), Punkt(251), "6", "WO")
            End If
            ' Zooming and activating the view come after every element has been added, so the view
            ' opens showing the whole model.
            PsiTherm_View.ZoomAll()
            Application.OnMdiChildActivate(PsiTherm_View.ParentView)

            ' The form is closed only after the view has been built without an exception.
            Me.Close()

        Catch ex As Exception
            ' Shows the message and the stack trace together in one box; nothing is rethrown.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try

    End Sub

    '*********************************************************************************************************************************************************************

    Private Sub Detail_107001_Setzen()

        Dim Anzahl_Materialien As Integer
        Dim Material_Array() As IAECMaterial

        ' ReDim to 10 gives indices 0 through 10. Index 0 is never filled or read, and index 10 is
        ' not filled in this method.
        ReDim Material_Array(10)

        ' Formular Angepasst Setzen
        Berechungsart_Setzen(1, True, True, False, False, False, False, 45.0, 35.0, 55.0, 0.8, 0.6, 1.2)

        ' Nine material slots are active for this detail. The loop below and the two activation
        ' calls all rely on this count.
        Anzahl_Materialien = 9

        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Slot numbers follow the selector indices. Putz is looked up twice (slots 4 and 6) and
        ' Daemmung twice (slots 2 and 9), so those selectors start with the same material.
        Material_Array(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material_Array(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Array(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material_Array(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Array(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material_Array(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Array(7) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material_Array(8) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material_Array(9) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)


        ' Gives selector i the material in Material_Array(i), for i = 1 to 9.
        For Vorgabe_Schleife As Integer = 1 To Anzahl_Materialien

            Auswahl_Material(Vorgabe_Schleife).InitMaterialSelector(Material_Array(Vorgabe_Schleife))

        Next

        ' Matrialdicke(Standard/Min/Max)setzen ' Bezugsmaterial Estrich
        Materialdicke_1_setzen(0.05, 0.03, 0.15)    'Estrich
        ' Each call takes default, minimum and maximum in that order. For example, Dämmung starts
        ' at 0.05 and may range from 0.03 to 0.2.
        Materialdicke_2_setzen(0.05, 0.03, 0.2)     'Dämmung
        Materialdicke_3_setzen(0.2, 0.1, 0.3)       'Beton
        Materialdicke_4_setzen(0.01, 0.002, 0.05)   'Putz
        ' Mauerwerk has the widest range, with a default of 0.3 inside 0.24 to 0.6.
        Materialdicke_5_setzen(0.3, 0.24, 0.6)      'Mauerwerk
        Materialdicke_6_setzen(0.015, 0.002, 0.05)  'Putz
        Materialdicke_7_setzen(0.015, 0.01, 0.03)   'Gipskarton
        Materialdicke_8_setzen(0.02, 0.01, 0.05)    'Holz
        Materialdicke_9_setzen(0.2, 0.1, 0.3)       'Dämmung


        ' Bild in die Picturebox laden und Skalieren()
        Vorlage_Vorschau(107001)

    End Sub

    ''' <summary>
    ''' Shows the fixed preview picture for detail 107001 in the form's picture box.
    ''' </summary>
    Private Sub Detail_107001_Vorschau()

        ' Builds the path under the application's folder with backslashes, then swaps each
        ' backslash for the platform's separator character. Image.FromFile throws if the file is
        ' missing, and there is no Try here to catch it.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_107001.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

End Class
