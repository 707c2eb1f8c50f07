' Builds thermal-bridge template 84 as a new PsiTherm view, and prepares and previews template 85
' inside the form. Detail_84_Bauen reads the calculation mode and calls Detail_84_Abmessungen. It
' then turns groups of Punkt coordinates into material areas, boundary edges, a U-value section
' and annotations, and finally shows the view and closes the form. Detail_85_Setzen sets the
' calculation options, eight material selectors and the thickness ranges, then calls
' Vorlage_Vorschau(85). Detail_85_Vorschau loads the template's preview picture from the plug-in
' folder.
Imports Torvolio.CyCore
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '----------------------------------------------Deklarationen---------------------------------------------
    'Allgemeine Deklarationen

    'Detail_84_Bauen


    '--------------------------------------------------------------------------------------------------------

    '-----------------Vorlage 84 visualisieren-----------------

#Region "Vorlage 84"

    Private Sub Detail_84_Bauen()

        #Region "Deklarationen"

        ' The value is the item data stored with the selected entry, not its position in the list.
        ' It is mapped further down: 0 or 1 selects a uniform calculation, 2 selects a
        ' two-dimensional one, and any other value leaves CalculationType as the new view set it.
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)


        #End Region
        #Region "PsiDetail Element erstellen"

        ' Must run before anything reads Punkt, because every polygon, boundary, section and label
        ' below takes its coordinates from Punkt.
        Detail_84_Abmessungen()

        Dim CYC As IView = CyCore.Application.ActiveView
        Dim psi_View As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(CYC, 20)

        ' If no view could be created, the method stops here. Nothing is built and the form stays
        ' open, because Close is only reached at the end.
        If psi_View Is Nothing Then Return

        #End Region
        #Region "Heat Area erstellen"

        #Region "außenliegendes Material"

        'Hinterlüftungsebene
        'oben
        Dim Poly_1 As New Poly2
        ' Each heat area is a quadrilateral made of four consecutive Punkt entries (1–4, 5–8, … up
        ' to 65–68), added in order so they trace the outline. Selectors 1, 3 and 7 are meshed
        ' Normal and selectors 2, 4, 5 and 6 Coarse throughout this method.
        Poly_1.AddPoint(Punkt(1))
        Poly_1.AddPoint(Punkt(2))
        Poly_1.AddPoint(Punkt(3))
        Poly_1.AddPoint(Punkt(4))
        Dim Mat_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
        psi_View.CreateHeatArea(Poly_1, Mat_1, False, eMeshDensity.Normal, False)


        'Dämmung oben
        'ObenS0
        Dim Poly_3 As New Poly2
        Poly_3.AddPoint(Punkt(5))
        Poly_3.AddPoint(Punkt(6))
        Poly_3.AddPoint(Punkt(7))
        Poly_3.AddPoint(Punkt(8))
        Dim Mat_3 As IAECMaterial = Auswahl_Material(5).AecMaterial
        psi_View.CreateHeatArea(Poly_3, Mat_3, False, eMeshDensity.Coarse, False)
        'Oben 1S01
        Dim Poly_5 As New Poly2
        Poly_5.AddPoint(Punkt(9))
        Poly_5.AddPoint(Punkt(10))
        Poly_5.AddPoint(Punkt(11))
        Poly_5.AddPoint(Punkt(12))
        Dim Mat_5 As IAECMaterial = Auswahl_Material(2).AecMaterial
        psi_View.CreateHeatArea(Poly_5, Mat_5, False, eMeshDensity.Coarse, False)
        'oben links
        Dim Poly_99 As New Poly2
        Poly_99.AddPoint(Punkt(13))
        Poly_99.AddPoint(Punkt(14))
        Poly_99.AddPoint(Punkt(15))
        Poly_99.AddPoint(Punkt(16))
        Dim Mat_99 As IAECMaterial = Auswahl_Material(3).AecMaterial
        psi_View.CreateHeatArea(Poly_99, Mat_99, False, eMeshDensity.Normal, False)

        ' linke Anschlußschicht
        Dim Poly_6 As New Poly2
        Poly_6.AddPoint(Punkt(17))
        Poly_6.AddPoint(Punkt(18))
        Poly_6.AddPoint(Punkt(19))
        Poly_6.AddPoint(Punkt(20))
        Dim Mat_6 As IAECMaterial = Auswahl_Material(7).AecMaterial
        ' Selector 7 is shared by several areas (17–20, 25–28, 29–32, 57–60, 61–64), so one
        ' material choice changes all of them together.
        psi_View.CreateHeatArea(Poly_6, Mat_6, False, eMeshDensity.Normal, False)

        'rechts oben 1S01
        Dim Poly_7 As New Poly2
        Poly_7.AddPoint(Punkt(21))
        Poly_7.AddPoint(Punkt(22))
        Poly_7.AddPoint(Punkt(23))
        Poly_7.AddPoint(Punkt(24))
        Dim Mat_7 As IAECMaterial = Auswahl_Material(6).AecMaterial
        psi_View.CreateHeatArea(Poly_7, Mat_7, False, eMeshDensity.Coarse, False)
        ' Anschlußebene rechts "1S01
        Dim Poly_8 As New Poly2
        Poly_8.AddPoint(Punkt(25))
        Poly_8.AddPoint(Punkt(26))
        Poly_8.AddPoint(Punkt(27))
        Poly_8.AddPoint(Punkt(28))
        Dim Mat_8 As IAECMaterial = Auswahl_Material(7).AecMaterial
        psi_View.CreateHeatArea(Poly_8, Mat_8, False, eMeshDensity.Normal, False)
        'Dämmung Links
        Dim Poly_10 As New Poly2
        Poly_10.AddPoint(Punkt(29))
        Poly_10.AddPoint(Punkt(30))
        Poly_10.AddPoint(Punkt(31))
        Poly_10.AddPoint(Punkt(32))
        Dim Mat_10 As IAECMaterial = Auswahl_Material(7).AecMaterial
        psi_View.CreateHeatArea(Poly_10, Mat_10, False, eMeshDensity.Normal, False)
        '1S Holzfaser rechts
        Dim Poly_11 As New Poly2
        Poly_11.AddPoint(Punkt(33))
        Poly_11.AddPoint(Punkt(34))
        Poly_11.AddPoint(Punkt(35))
        Poly_11.AddPoint(Punkt(36))
        Dim Mat_11 As IAECMaterial = Auswahl_Material(6).AecMaterial
        psi_View.CreateHeatArea(Poly_11, Mat_11, False, eMeshDensity.Coarse, False)
        '1S Holzfaser unten
        Dim Poly_12 As New Poly2
        Poly_12.AddPoint(Punkt(37))
        Poly_12.AddPoint(Punkt(38))
        Poly_12.AddPoint(Punkt(39))
        Poly_12.AddPoint(Punkt(40))
        Dim Mat_12 As IAECMaterial = Auswahl_Material(6).AecMaterial
        psi_View.CreateHeatArea(Poly_12, Mat_12, False, eMeshDensity.Coarse, False)
        'Dämmung unten
        Dim Poly_13 As New Poly2
        Poly_13.AddPoint(Punkt(41))
        Poly_13.AddPoint(Punkt(42))
        Poly_13.AddPoint(Punkt(43))
        Poly_13.AddPoint(Punkt(44))
        Dim Mat_13 As IAECMaterial = Auswahl_Material(5).AecMaterial
        psi_View.CreateHeatArea(Poly_13, Mat_13, False, eMeshDensity.Coarse, False)
        '1S Holzfaser unten
        Dim Poly_14 As New Poly2
        Poly_14.AddPoint(Punkt(45))
        Poly_14.AddPoint(Punkt(46))
        Poly_14.AddPoint(Punkt(47))
        Poly_14.AddPoint(Punkt(48))
        Dim Mat_14 As IAECMaterial = Auswahl_Material(6).AecMaterial
        psi_View.CreateHeatArea(Poly_14, Mat_14, False, eMeshDensity.Coarse, False)
        'Dämmung Mitte oben
        Dim Poly_9 As New Poly2
        Poly_9.AddPoint(Punkt(49))
        Poly_9.AddPoint(Punkt(50))
        Poly_9.AddPoint(Punkt(51))
        Poly_9.AddPoint(Punkt(52))
        Dim Mat_9 As IAECMaterial = Auswahl_Material(5).AecMaterial
        psi_View.CreateHeatArea(Poly_9, Mat_9, False, eMeshDensity.Coarse, False)

        'Oben 1S01
        Dim Poly_4 As New Poly2
        ' The variable numbers do not follow point order: Poly_4 uses points 53–56 and Poly_9 uses
        ' 49–52.
        Poly_4.AddPoint(Punkt(53))
        Poly_4.AddPoint(Punkt(54))
        Poly_4.AddPoint(Punkt(55))
        Poly_4.AddPoint(Punkt(56))
        Dim Mat_4 As IAECMaterial = Auswahl_Material(2).AecMaterial
        psi_View.CreateHeatArea(Poly_4, Mat_4, False, eMeshDensity.Coarse, False)
        'Dämmung Mitte oben
        Dim Poly_15 As New Poly2
        Poly_15.AddPoint(Punkt(57))
        Poly_15.AddPoint(Punkt(58))
        Poly_15.AddPoint(Punkt(59))
        Poly_15.AddPoint(Punkt(60))
        Dim Mat_15 As IAECMaterial = Auswahl_Material(7).AecMaterial
        psi_View.CreateHeatArea(Poly_15, Mat_15, False, eMeshDensity.Normal, False)
        'Dämmung Mitte oben
        Dim Poly_17 As New Poly2
        Poly_17.AddPoint(Punkt(61))
        Poly_17.AddPoint(Punkt(62))
        Poly_17.AddPoint(Punkt(63))
        Poly_17.AddPoint(Punkt(64))
        Dim Mat_17 As IAECMaterial = Auswahl_Material(7).AecMaterial
        psi_View.CreateHeatArea(Poly_17, Mat_17, False, eMeshDensity.Normal, False)
        ' Holzfaserplatte unten
        Dim Poly_18 As New Poly2
        Poly_18.AddPoint(Punkt(65))
        Poly_18.AddPoint(Punkt(66))
        Poly_18.AddPoint(Punkt(67))
        Poly_18.AddPoint(Punkt(68))
        Dim Mat_18 As IAECMaterial = Auswahl_Material(4).AecMaterial
        psi_View.CreateHeatArea(Poly_18, Mat_18, False, eMeshDensity.Coarse, False)

        #End Region
        #End Region
        #Region "Heat Boundary erstellen"

        'außen liegende Rand
        Dim Poly_1_Rand As New Poly2
        ' The outside edge runs from point 68 back to 65, so it lies on a side of the last heat
        ' area (65–68).
        Poly_1_Rand.AddPoint(Punkt(68))
        Poly_1_Rand.AddPoint(Punkt(65))
        psi_View.CreateHeatBoundary(BoundaryType.Outside, Poly_1_Rand, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        Dim Poly_4_Rand As New Poly2
        ' This inside boundary is a three-point polyline that starts at the first area's point 2
        ' and continues along points 28 and 27 of the area 25–28.
        Poly_4_Rand.AddPoint(Punkt(2))
        Poly_4_Rand.AddPoint(Punkt(28))
        Poly_4_Rand.AddPoint(Punkt(27))

        psi_View.CreateHeatBoundary(BoundaryType.Inside, Poly_4_Rand, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim Poly_20_Rand As New Poly2
        ' The second inside boundary reuses the same RB_Innen_2 settings as the first. It runs
        ' over points 62 and 61 of area 61–64 and ends at point 58 of area 57–60.
        Poly_20_Rand.AddPoint(Punkt(62))
        Poly_20_Rand.AddPoint(Punkt(61))
        Poly_20_Rand.AddPoint(Punkt(58))
        psi_View.CreateHeatBoundary(BoundaryType.Inside, Poly_20_Rand, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        #End Region
        #Region "U Wert bei der Mitte erzeugen"

        ' The section endpoints 96 and 97 lie outside the area point range 1–68. The section is
        ' labelled "U1" and takes its effective length from Wirkungslaenge(1).
        Dim Wertschnitt_Anfang As Vector2 = Punkt(96)
        Dim Wertschnitt_Ende As Vector2 = Punkt(97)
        psi_View.CreateUValueSection(Wertschnitt_Anfang, Wertschnitt_Ende, "U1", Wirkungslaenge(1), 1)

        Select Case (Berechnungsart)
            Case 0, 1
                psi_View.CalculationType = eCalculationType.Uniform
            Case 2
                psi_View.CalculationType = eCalculationType.TwoDim
        End Select

        #End Region
        #Region "Bezüge erstellen"

        ' Adds a dimension chain between points 93 and 92, offset by -0.2, with the label text
        ' "AAW".
        Masskette_einfuegen(psi_View, Punkt(93), Punkt(92), -0.2, "AAW")
        ' The same heated-side resource text is placed twice, at points 90 and 91.
        Text_einfuegen(psi_View, Punkt(90), My.Resources.Text_Beheizt)
        Text_einfuegen(psi_View, Punkt(91), My.Resources.Text_Beheizt)

        ' The template title is placed left-aligned at point 100.
        Text_einfuegen(psi_View, Punkt(100), My.Resources.Name_Auswahl_84, HAlignment.Left)

        ' Hatching is added to the areas that use selectors 2, 4 and 6, not to those that use 5.
        ' The first five calls pass the area's points in the order 1st, 2nd, 4th, 3rd. The last
        ' two use other orders (2nd, 3rd, 1st, 4th).
        Daemmung_einfuegen(psi_View, Punkt(9), Punkt(10), Punkt(12), Punkt(11))
        Daemmung_einfuegen(psi_View, Punkt(21), Punkt(22), Punkt(24), Punkt(23))
        Daemmung_einfuegen(psi_View, Punkt(33), Punkt(34), Punkt(36), Punkt(35))
        Daemmung_einfuegen(psi_View, Punkt(37), Punkt(38), Punkt(40), Punkt(39))
        Daemmung_einfuegen(psi_View, Punkt(45), Punkt(46), Punkt(48), Punkt(47))
        Daemmung_einfuegen(psi_View, Punkt(54), Punkt(55), Punkt(53), Punkt(56))
        Daemmung_einfuegen(psi_View, Punkt(66), Punkt(67), Punkt(65), Punkt(68))

        #End Region
        #Region "Vorgang abschließen"

        ' The view is zoomed and brought to the front before the form closes, so the user sees the
        ' finished detail.
        psi_View.ZoomAll()
        CyCore.Application.OnMdiChildActivate(psi_View.ParentView)
        Close()

        #End Region

    End Sub

    Private Sub Detail_85_Setzen()

        ' Anz is set to 8 and then controls how many material and thickness fields are enabled and
        ' how many selectors the loop initialises.
        Dim Anz As Integer
        ' The array has slots 0–10, but only slots 1–8 are filled, matching the 1-based selector
        ' loop below.
        Dim Materialien(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anz = 8
        Materialauswahl_aktivieren(Anz)
        Materialdicke_aktivieren(Anz)

        ' The list alternates board, insulation and wood materials. Board and insulation are each
        ' looked up several times, so several selectors start with the same material.
        Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)


        ' Selector i receives Materialien(i) for i = 1 to 8. Raising Anz past 10 would index
        ' beyond the array.
        For Teil_i = 1 To Anz Step 1
            Auswahl_Material(Teil_i).InitMaterialSelector(Materialien(Teil_i))
        Next

        'Deckschicht Außen
        Materialdicke_1_setzen(0.0125, 0.005, 0.05)

        'Dämmung Außen
        Materialdicke_2_setzen(0.04, 0.04, 0.1)

        'Deckschicht Mitte unten
        Materialdicke_3_setzen(0.0125, 0.005, 0.05)

        'Dämmung Mitte
        Materialdicke_4_setzen(0.12, 0.05, 0.2)

        'Deckschicht Mitte oben
        Materialdicke_5_setzen(0.0125, 0.005, 0.05)

        'Anschlußschicht 
        Materialdicke_6_setzen(0, 0, 0)

        'Dämmung links
        Materialdicke_7_setzen(0, 0, 0)

        'Deckschicht links
        Materialdicke_8_setzen(0, 0, 0)

        ' Runs only after every selector and thickness has been set for template 85.
        Vorlage_Vorschau(85)

    End Sub
    Private Sub Detail_85_Vorschau()

        ' The path is written with backslashes and then converted to the platform's separator
        ' character. Image.FromFile throws if Bild_85.png is missing from the PlugIns\C1Assistent
        ' folder.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_85.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

#End Region


End Class
