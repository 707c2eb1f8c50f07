' Builds two-dimensional thermal-bridge details for the PsiTherm plug-in from the materials and
' thicknesses entered on this form. A Setzen routine prepares the material selectors, thickness
' fields and preview image. An Abmessungen routine reads the thickness texts and fills the
' form-level arrays Punkt and Wirkungslaenge. A Bauen routine then turns those points into heat
' areas, boundary conditions, U-value sections, labels and flags in a new PsiTherm view. Because
' Punkt and Wirkungslaenge are shared state, they must be filled before any polygon is built from
' them, and Bauen closes the form only after the whole view is built.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.PrilaZo
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '***********************************************************************************



    '-----------------------------------------------------------------------------------
    Private Sub Detail_103003_Bauen()
        ' Holds the item data of the chosen calculation-type entry, not its list position. Further
        ' down it decides both the calculation type and whether dimension chains are drawn.
        Dim Berechnungsart As Integer
        Try
            ' Reading item data rather than SelectedIndex keeps the mapping in the Select Case
            ' below independent of the order of the list entries.
            Berechnungsart = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must come before everything below, because every polygon, boundary, section, text
            ' and flag in this routine takes its coordinates from Punkt and the section lengths
            ' from Wirkungslaenge.
            Detail_103003_Abmessungen() 'Maße übernehmen

            Dim View As IView = CyCore.Application.ActiveView
            ' If no detail can be created, the routine leaves without a message and the form stays
            ' open. Nothing has been drawn at that point.
            Dim PsiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If PsiDetail Is Nothing Then Exit Sub
            'Materialen zuweisen
            Dim Mat_Estrich As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Mat_Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_Stahlbeton As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_Putz_Decke As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_Putz_Boden As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Mat_Mauerwerk_YTONG_WM As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Mat_Mauerwerk_Multipor_WA As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Mat_Putz_Bogen As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Mat_Fenster As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Mat_Mauerwerk_YTONG_FS As IAECMaterial = Auswahl_Material(8).AecMaterial


            '---------------------------------------------------------------

            'Beheizter Raum
            Dim Beheizt As Poly2 = New Poly2
            ' Each AddPoint appends the next vertex in order, so reordering these calls changes
            ' the outline of the area.
            Beheizt.AddPoint(Punkt(5))
            Beheizt.AddPoint(Punkt(6))
            Beheizt.AddPoint(Punkt(9))
            Beheizt.AddPoint(Punkt(3))
            PsiDetail.CreateHeatArea(Beheizt, Mat_Estrich, False, 1, False)

            Dim Beheizt_Daemmung_1 As Poly2 = New Poly2
            Beheizt_Daemmung_1.AddPoint(Punkt(1))
            Beheizt_Daemmung_1.AddPoint(Punkt(2))
            Beheizt_Daemmung_1.AddPoint(Punkt(8))
            Beheizt_Daemmung_1.AddPoint(Punkt(5))
            PsiDetail.CreateHeatArea(Beheizt_Daemmung_1, Mat_Daemmung, False, 0, False)
            ' The three points passed here are corners of the polygon just added (Punkt(1),
            ' Punkt(2), Punkt(5)), so the inserted insulation lines up with that area.
            Call Daemmung_einfuegen(PsiDetail, Punkt(1), Punkt(2), Punkt(5))

            Dim Beheizt_Daemmung_2 As Poly2 = New Poly2
            Beheizt_Daemmung_2.AddPoint(Punkt(6))
            Beheizt_Daemmung_2.AddPoint(Punkt(8))
            Beheizt_Daemmung_2.AddPoint(Punkt(4))
            Beheizt_Daemmung_2.AddPoint(Punkt(9))
            PsiDetail.CreateHeatArea(Beheizt_Daemmung_2, Mat_Stahlbeton, False, 1, False)
            ' Two insertions share Punkt(10): the first uses Punkt(8), Punkt(4) and Punkt(10), the
            ' second Punkt(7), Punkt(10) and Punkt(9).
            Call Daemmung_einfuegen(PsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(PsiDetail, Punkt(7), Punkt(10), Punkt(9))

            'Decke
            Dim Decke As Poly2 = New Poly2
            Decke.AddPoint(Punkt(20))
            Decke.AddPoint(Punkt(21))
            Decke.AddPoint(Punkt(22))
            Decke.AddPoint(Punkt(23))
            PsiDetail.CreateHeatArea(Decke, Mat_Mauerwerk_YTONG_WM, False, 0, False)

            'Bauteil unten links
            Dim SchnittpktUr As Poly2 = New Poly2
            SchnittpktUr.AddPoint(Punkt(30))
            SchnittpktUr.AddPoint(Punkt(31))
            SchnittpktUr.AddPoint(Punkt(32))
            SchnittpktUr.AddPoint(Punkt(33))
            PsiDetail.CreateHeatArea(SchnittpktUr, Mat_Mauerwerk_Multipor_WA, False, 2, False)

            'Boden
            Dim Boden As Poly2 = New Poly2
            Boden.AddPoint(Punkt(40))
            Boden.AddPoint(Punkt(41))
            Boden.AddPoint(Punkt(42))
            Boden.AddPoint(Punkt(43))
            PsiDetail.CreateHeatArea(Boden, Mat_Putz_Bogen, False, 0, False)

            'Schnittpunkt unten 
            Dim SchnittpktU As Poly2 = New Poly2
            SchnittpktU.AddPoint(Punkt(50))
            SchnittpktU.AddPoint(Punkt(51))
            SchnittpktU.AddPoint(Punkt(52))
            SchnittpktU.AddPoint(Punkt(53))
            SchnittpktU.AddPoint(Punkt(54))
            SchnittpktU.AddPoint(Punkt(55))
            PsiDetail.CreateHeatArea(SchnittpktU, Mat_Putz_Bogen, False, 0, False)

            'Schnittpunkt rechts 
            Dim SchnittpktR As Poly2 = New Poly2
            SchnittpktR.AddPoint(Punkt(60))
            SchnittpktR.AddPoint(Punkt(61))
            SchnittpktR.AddPoint(Punkt(62))
            SchnittpktR.AddPoint(Punkt(63))
            SchnittpktR.AddPoint(Punkt(64))
            SchnittpktR.AddPoint(Punkt(65))
            PsiDetail.CreateHeatArea(SchnittpktR, Mat_Mauerwerk_YTONG_WM, False, 0, False)

            'Bauteil unten rechts
            Dim SchnittpktOl As Poly2 = New Poly2
            SchnittpktOl.AddPoint(Punkt(70))
            SchnittpktOl.AddPoint(Punkt(71))
            SchnittpktOl.AddPoint(Punkt(72))
            SchnittpktOl.AddPoint(Punkt(73))
            ' This is the only area that passes True as the last argument of CreateHeatArea. Every
            ' other area in this routine passes False.
            PsiDetail.CreateHeatArea(SchnittpktOl, Mat_Fenster, False, 1, True)

            'Mauerwerk
            Dim SchnittpktUW As Poly2 = New Poly2
            SchnittpktUW.AddPoint(Punkt(80))
            SchnittpktUW.AddPoint(Punkt(81))
            SchnittpktUW.AddPoint(Punkt(85))
            SchnittpktUW.AddPoint(Punkt(86))
            PsiDetail.CreateHeatArea(SchnittpktUW, Mat_Mauerwerk_Multipor_WA, False, 1, False)

            'Flachsturz
            Dim SchnittpktUE As Poly2 = New Poly2
            ' This polygon and the next one share the edge from Punkt(87) to Punkt(83). Together
            ' they cover one region, split in two but using the same material.
            SchnittpktUE.AddPoint(Punkt(81))
            SchnittpktUE.AddPoint(Punkt(82))
            SchnittpktUE.AddPoint(Punkt(83))
            SchnittpktUE.AddPoint(Punkt(87))
            PsiDetail.CreateHeatArea(SchnittpktUE, Mat_Mauerwerk_YTONG_FS, False, 1, False)

            'Flachsturz
            Dim SchnittpktUE2 As Poly2 = New Poly2
            SchnittpktUE2.AddPoint(Punkt(87))
            SchnittpktUE2.AddPoint(Punkt(83))
            SchnittpktUE2.AddPoint(Punkt(84))
            SchnittpktUE2.AddPoint(Punkt(85))
            PsiDetail.CreateHeatArea(SchnittpktUE2, Mat_Mauerwerk_YTONG_FS, False, 1, False)

            'Stehwand unterer Bereich
            Dim Stehwand_Unterteil As Poly2 = New Poly2
            Stehwand_Unterteil.AddPoint(Punkt(100))
            Stehwand_Unterteil.AddPoint(Punkt(101))
            Stehwand_Unterteil.AddPoint(Punkt(102))
            Stehwand_Unterteil.AddPoint(Punkt(103))
            PsiDetail.CreateHeatArea(Stehwand_Unterteil, Mat_Putz_Boden, False, 2, False)

            'Mitte Unterer Bereich
            Dim Schnittpunkt_Mitte As Poly2 = New Poly2
            Schnittpunkt_Mitte.AddPoint(Punkt(140))
            Schnittpunkt_Mitte.AddPoint(Punkt(141))
            Schnittpunkt_Mitte.AddPoint(Punkt(142))
            Schnittpunkt_Mitte.AddPoint(Punkt(143))
            PsiDetail.CreateHeatArea(Schnittpunkt_Mitte, Mat_Putz_Bogen, False, 0, False)

            'Mitte Oberer Bereich
            Dim Sturz_Estrich As Poly2 = New Poly2
            Sturz_Estrich.AddPoint(Punkt(130))
            Sturz_Estrich.AddPoint(Punkt(131))
            Sturz_Estrich.AddPoint(Punkt(132))
            Sturz_Estrich.AddPoint(Punkt(133))
            PsiDetail.CreateHeatArea(Sturz_Estrich, Mat_Mauerwerk_Multipor_WA, False, 1, False)

            'Mitte Oberer Bereich
            Dim Sturz_Daemmung As Poly2 = New Poly2
            Sturz_Daemmung.AddPoint(Punkt(120))
            Sturz_Daemmung.AddPoint(Punkt(121))
            Sturz_Daemmung.AddPoint(Punkt(122))
            Sturz_Daemmung.AddPoint(Punkt(123))
            PsiDetail.CreateHeatArea(Sturz_Daemmung, Mat_Putz_Decke, False, 0, False)
            Call Daemmung_einfuegen(PsiDetail, Punkt(120), Punkt(123), Punkt(121))


            '-----------------------------------------------------------------------------------
            'Randbedingungen
            '-----------------------------------------------------------------------------------

            'Aussenluft, Aussenseite
            Dim RB_Aussen_1 As Poly2 = New Poly2
            ' The outside boundary is a single open polyline through four points that are also
            ' corners of the heat areas above.
            RB_Aussen_1.AddPoint(Punkt(72))
            RB_Aussen_1.AddPoint(Punkt(53))
            RB_Aussen_1.AddPoint(Punkt(52))
            RB_Aussen_1.AddPoint(Punkt(42))
            ' Colour, label and the four numeric settings all come from the form-level RB_Aussen_1
            ' fields.
            PsiDetail.CreateHeatBoundary(BoundaryType.outside, RB_Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Raumluft, Innnseite Decke
            Dim RB_Innen_2_1 As Poly2 = New Poly2
            RB_Innen_2_1.AddPoint(Punkt(23))
            RB_Innen_2_1.AddPoint(Punkt(1))
            ' All four inside pieces pass the same RB_Innen_2 settings. The pieces join end to
            ' end: 2_1 and 2_2 meet at Punkt(1), and 2_3 and 2_4 meet at Punkt(60).
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_2_1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Raumluft, Innenseite Boden
            Dim RB_Innen_2_2 As Poly2 = New Poly2
            RB_Innen_2_2.AddPoint(Punkt(1))
            RB_Innen_2_2.AddPoint(Punkt(3))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_2_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_Innen_2_3 As Poly2 = New Poly2
            RB_Innen_2_3.AddPoint(Punkt(103))
            RB_Innen_2_3.AddPoint(Punkt(60))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_2_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_Innen_2_4 As Poly2 = New Poly2
            RB_Innen_2_4.AddPoint(Punkt(60))
            RB_Innen_2_4.AddPoint(Punkt(65))
            RB_Innen_2_4.AddPoint(Punkt(64))
            RB_Innen_2_4.AddPoint(Punkt(73))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_2_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '--------------------------------------------------------------------
            '-Auswertebereiche

            Dim Auswertepunkt_1 As Vector2 = Punkt(200)
            Dim Auswertepunkt_2 As Vector2 = Punkt(201)
            ' Each U-value section runs between two points and carries its name and its effective
            ' length from Wirkungslaenge. Both sections pass 1.0 as the last argument.
            Call PsiDetail.CreateUValueSection(Auswertepunkt_1, Auswertepunkt_2, "U1", Wirkungslaenge(1), 1.0)

            Dim Auswertepunkt_1_2 As Vector2 = Punkt(202)
            Dim Auswertepunkt_2_2 As Vector2 = Punkt(203)
            Call PsiDetail.CreateUValueSection(Auswertepunkt_1_2, Auswertepunkt_2_2, "U2", Wirkungslaenge(2), 1.0)
            '------------------------------------------------------------------------------------------------------------
            'Berechnungsart auswählen
            Select Case Berechnungsart
                ' Item data 0 and 1 both select the temperature-factor calculation, and 2 selects
                ' Cobond2. Any other value leaves CalculationType as the new detail had it.
                Case 0, 1
                    PsiDetail.CalculationType = eCalculationType.kTemperaturefactor
                Case 2
                    PsiDetail.CalculationType = eCalculationType.kCobond2
            End Select
            '-------------------------------------------------------------------------------------------------------------
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                'Maskettenposition
                Call Masskette_einfuegen(PsiDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                ' Dimension chains are only drawn for calculation types 0 and 1, and both chains
                ' use the same offset of -0.3.
                Call Masskette_einfuegen(PsiDetail, Punkt(222), Punkt(223), -0.3, "AW")
            End If
            ' The first two texts reuse the same resource string for the two heated regions. The
            ' third places the detail's name.
            Call Text_einfuegen(PsiDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Call Text_einfuegen(PsiDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Call Text_einfuegen(PsiDetail, Punkt(212), My.Resources.Name_Auswahl_103_003, HAlignment.Center)
            ' Flags 1 to 3 are tagged SN and 4 to 7 WO. Each flag takes a pair of consecutive
            ' Punkt entries starting at 240, so the point layout must keep that pairing.
            If Beschriftung = True Then
                'Fahnen setzen
                Call Fahne_einfuegen(PsiDetail, Punkt(240), Punkt(241), "1", "SN")
                Call Fahne_einfuegen(PsiDetail, Punkt(242), Punkt(243), "2", "SN")
                Call Fahne_einfuegen(PsiDetail, Punkt(244), Punkt(245), "3", "SN")
                Call Fahne_einfuegen(PsiDetail, Punkt(246), Punkt(247), "4", "WO")
                Call Fahne_einfuegen(PsiDetail, Punkt(248), Punkt(249), "5", "WO")
                Call Fahne_einfuegen(PsiDetail, Punkt(250), Punkt(251), "6", "WO")
                Call Fahne_einfuegen(PsiDetail, Punkt(252), Punkt(253), "7", "WO")
            End If

            ' Zooming and activating come after all elements are added, so the view frames the
            ' finished detail. Me.Close is the last step, so any exception above leaves the form
            ' open.
            PsiDetail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(PsiDetail.ParentView)
            Me.Close()
        Catch ex As System.Exception
            ' Any exception from the steps above ends here with only its message shown. Elements
            ' already added to the new detail are not removed by this handler.
            MsgBox(ex.Message)
        End Try
    End Sub

    '********************************************************************************************************************************
    ' Detail
    '********************************************************************************************************************************

    Private Sub Detail_103004_Setzen()
        Dim Index As Integer
        Dim Anzahl_Material As Integer
        ' Slots 1 to 9 line up with selector numbers 1 to 9. Material(0) and Material(10) are
        ' never assigned.
        Dim Material(10) As IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' Index is both the number of selectors and thickness fields enabled and the upper bound
        ' of the loop below. It must therefore equal the highest filled Material slot, which is 9.
        Index = 7 + 2 'Anzahl Materialien +2 für Fenster und Fenstersturz
        Call Materialauswahl_aktivieren(Index)
        Call Materialdicke_aktivieren(Index)

        ' Each preset is looked up by name in the material database, and the result goes straight
        ' to the selector loop below.
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        ' Slots 4 and 7 both look up Material_Putz, so those two selectors start with the same
        ' material.
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(9) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_Flachsturz)

        For Anzahl_Material = 1 To Index
            ' The loop runs from 1, matching the slot numbering; slot 0 is never passed to a
            ' selector.
            Call Auswahl_Material(Anzahl_Material).InitMaterialSelector(Material(Anzahl_Material))
        Next

        ' For slots 1 to 7, the first value of each call lies between the second and the third.
        ' Slots 8 and 9, the window and lintel slots, get zero for all three values.
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Call Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_8_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_9_setzen(0.0, 0.0, 0.0)
        Call Vorlage_Vorschau(103004)
    End Sub

    Private Sub Detail_103004_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator, so
        ' the same literal also works where the separator is '/'. Image.FromFile throws if the
        ' file is missing and keeps the file open while the image is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103004.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ' Abmessungen übernehmen
    Private Sub Detail_103004_Abmessungen()
        Dim Dicke_Estrich As Double
        Dim Dicke_Daemmung As Double
        Dim Dicke_Stahlbeton As Double
        Dim Dicke_Putz_Decke As Double
        Dim Dicke_Putz_Boden As Double
        Dim Dicke_Mauerwerk_YTONG_WM As Double
        Dim Dicke_Mauerwerk_Multipor_WA As Double

        Dim HoeheBauteil As Double

        ' CSng parses with the current culture's decimal separator and throws InvalidCastException
        ' on non-numeric text. The value passes through Single before widening to Double, so text
        ' 0.175 arrives as about 0.17499999701977. Text boxes 1 to 7 are read in order, and boxes
        ' 8 and 9 are not read here.
        Dicke_Estrich = CSng(Dicke_Material_1.Text)
        Dicke_Daemmung = CSng(Dicke_Material_2.Text)
        Dicke_Stahlbeton = CSng(Dicke_Material_3.Text)
        Dicke_Putz_Decke = CSng(Dicke_Material_4.Text)
        Dicke_Putz_Boden = CSng(Dicke_Material_5.Text)
        Dicke_Mauerwerk_YTONG_WM = CSng(Dicke_Material_6.Text)
        Dicke_Mauerwerk_Multipor_WA = CSng(Dicke_Material_7.Text)

        ' These fixed values do not come from the form. Each one feeds many of the points below,
        ' so changing one moves every point that uses it.
        Dim Hoehe_Schnitt_WM As Double = 0.05
        Dim Hoehe_Überdeckung As Double = 0.25
        Dim Dicke_Sturzdaemmung As Double = 0.035
        Dim Versatz_Daemmung As Double = 0.07

        ' HoeheBauteil is three times the sum of the four wall-layer thicknesses, but never less
        ' than 1.0. For 0.01, 0.175, 0.1 and 0.015 the sum is 0.3 and the tripled value 0.9, so
        ' 1.0 is used; a sum of 0.4 gives 1.2. A product of exactly 1.0 takes the Else branch and
        ' still yields 1.0.
        If (Dicke_Putz_Decke + Dicke_Putz_Boden + Dicke_Mauerwerk_YTONG_WM + Dicke_Mauerwerk_Multipor_WA) * 3 > 1.0 Then
            HoeheBauteil = (Dicke_Putz_Decke + Dicke_Putz_Boden + Dicke_Mauerwerk_YTONG_WM + Dicke_Mauerwerk_Multipor_WA) * 3
        Else : HoeheBauteil = 1.0
        End If


        ' ReDim without Preserve discards all earlier points, so indices not assigned below hold
        ' the element type's default value. Valid indices are 0 to 300 for Punkt and 0 to 2 for
        ' Wirkungslaenge, where only 1 and 2 are set.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' The x = 0 line runs through Punkt(1): wall layers extend to negative x and the slab
        ' extends to positive x, up to HoeheBauteil. y = 0 is the top of the slab stack, with
        ' Estrich, Daemmung and Stahlbeton following downward in that order.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(3) = New Vector2(HoeheBauteil, 0)
        Punkt(4) = New Vector2(HoeheBauteil, 0 - Dicke_Estrich - Dicke_Daemmung)

        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke_Estrich)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_Estrich - Dicke_Daemmung / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(9) = New Vector2(HoeheBauteil, 0 - Dicke_Estrich)
        Punkt(10) = New Vector2(HoeheBauteil, 0 - Dicke_Estrich - Dicke_Daemmung / 2)

        ' Each wall strip starts from the previous strip's outer corner, so neighbouring strips
        ' share edges. Punkt(20) reuses Punkt(2), Punkt(30) reuses Punkt(21), Punkt(33) reuses
        ' Punkt(22), and Punkt(34) reuses Punkt(32).
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(0 - Dicke_Putz_Decke, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(22) = New Vector2(0 - Dicke_Putz_Decke, HoeheBauteil)
        Punkt(23) = New Vector2(0, HoeheBauteil)

        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(32) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, HoeheBauteil)
        Punkt(33) = Punkt(22)

        Punkt(34) = Punkt(32)
        Punkt(35) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM, HoeheBauteil)
        ' Punkt(36) and Punkt(37) sit 0.02 below the cover line, which lies Hoehe_Überdeckung
        ' below the Stahlbeton bottom.
        Punkt(36) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - 0.02)
        Punkt(37) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - 0.02)
        Punkt(38) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        Punkt(39) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)

        Punkt(40) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM, HoeheBauteil)
        Punkt(41) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM - Dicke_Mauerwerk_Multipor_WA, HoeheBauteil)
        ' Punkt(42) and Punkt(43) lie one further Dicke_Mauerwerk_Multipor_WA below Punkt(45) and
        ' Punkt(44), so the outermost strip reaches lower than the strip inside it.
        Punkt(42) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM - Dicke_Mauerwerk_Multipor_WA, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - Dicke_Mauerwerk_Multipor_WA - 0.02)
        Punkt(43) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - Dicke_Mauerwerk_Multipor_WA - 0.02)
        Punkt(44) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - 0.02)
        Punkt(45) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - 0.02)

        Punkt(60) = New Vector2(0, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(61) = New Vector2(0 - Dicke_Putz_Decke, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(62) = New Vector2(0 - Dicke_Putz_Decke, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        ' Versatz_Daemmung shifts x by 0.07 to the right of -(Putz_Decke + Putz_Boden +
        ' Sturzdaemmung). Window points 70 and 73 and section point 202 use the same shifted x.
        Punkt(63) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung + Versatz_Daemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        ' Punkt(64) and Punkt(65) lie one Dicke_Putz_Decke below the cover line.
        Punkt(64) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung + Versatz_Daemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - Dicke_Putz_Decke)
        Punkt(65) = New Vector2(0, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung - Dicke_Putz_Decke)

        Punkt(70) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung + Versatz_Daemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        Punkt(71) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        ' Punkt(72) and Punkt(73) lie HoeheBauteil below the Stahlbeton bottom. The lower part
        ' therefore has the same height as the part above y = 0.
        Punkt(72) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil)

        Punkt(73) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung + Versatz_Daemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil)

        'Fenster
        Punkt(80) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        ' Punkt(81) and Punkt(84) split the cover height in half, which puts them 0.125 below the
        ' Stahlbeton bottom.
        Punkt(81) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung / 2)
        Punkt(82) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        Punkt(83) = New Vector2(0 - Dicke_Putz_Decke, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung)
        Punkt(84) = New Vector2(0 - Dicke_Putz_Decke, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Hoehe_Überdeckung / 2)
        Punkt(85) = New Vector2(0 - Dicke_Putz_Decke, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        'Stehwand unten
        Punkt(100) = Punkt(4)
        ' Hoehe_Schnitt_WM moves these points 0.05 right of x = -(Putz_Decke + Putz_Boden), the
        ' same x as Punkt(131) and Punkt(132).
        Punkt(101) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden + Hoehe_Schnitt_WM, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(102) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden + Hoehe_Schnitt_WM, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(103) = New Vector2(HoeheBauteil, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        ' Points 130 to 133 form a 0.05-wide rectangle through the Stahlbeton layer, directly
        ' right of x = -(Putz_Decke + Putz_Boden).
        Punkt(130) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(131) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden + Hoehe_Schnitt_WM, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(132) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden + Hoehe_Schnitt_WM, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(133) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        ' Points 140 to 143 span the Stahlbeton layer's height, but only across the outermost
        ' strip.
        Punkt(140) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM - Dicke_Mauerwerk_Multipor_WA, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(141) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(142) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(143) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM - Dicke_Mauerwerk_Multipor_WA, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        'Wirkungslängen
        Punkt(200) = New Vector2(0, HoeheBauteil / 2)
        ' Together with Punkt(200), this gives the U1 line: horizontal at half of HoeheBauteil,
        ' from x = 0 to the outermost face (for example at y = 0.5 when the height is 1.0).
        Punkt(201) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM - Dicke_Mauerwerk_Multipor_WA, HoeheBauteil / 2)

        ' The U2 line spans only the 0.07 offset width, at half of HoeheBauteil below the
        ' Stahlbeton bottom.
        Punkt(202) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung + Versatz_Daemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil / 2)
        Punkt(203) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil / 2)

        'Beschriftung_Massketten
        Punkt(210) = New Vector2(HoeheBauteil / 2, HoeheBauteil / 2)
        Punkt(211) = New Vector2(HoeheBauteil / 2, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil / 2)
        ' The title sits midway in x between the outermost face and the slab end, 0.3 above the
        ' top edge at HoeheBauteil.
        Punkt(212) = New Vector2(((Punkt(41).x + Punkt(3).x) / 2), Punkt(41).y + 0.3)

        ' Both dimension chains run along the x of Punkt(41). The upper chain goes from
        ' Punkt(39).y to the top edge, the lower one from Punkt(73).y to Punkt(39).y, so the two
        ' meet at the cover line.
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(39).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(73).y)
        Punkt(223) = New Vector2(Punkt(41).x, Punkt(39).y)

        'Fahnen
        Punkt(240) = New Vector2(HoeheBauteil / 2 + 0.1, Punkt(3).y - Dicke_Estrich / 2)
        ' For flags 1 to 3, the first point of each pair sits at mid-depth of Estrich, Daemmung or
        ' Stahlbeton, and the second sits 0.2 above y = 0. x steps by 0.08 from one flag to the
        ' next.
        Punkt(241) = New Vector2(HoeheBauteil / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(HoeheBauteil / 2 + 0.18, Punkt(3).y - Dicke_Estrich - Dicke_Daemmung / 2)
        Punkt(243) = New Vector2(HoeheBauteil / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(HoeheBauteil / 2 + 0.26, Punkt(3).y - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton / 2)
        Punkt(245) = New Vector2(HoeheBauteil / 2 + 0.26, Punkt(3).y + 0.2)

        Punkt(246) = New Vector2(Punkt(1).x - Dicke_Putz_Decke / 2, HoeheBauteil / 2 + 0.1)
        ' For flags 4 to 7, the anchor sits in the middle of each wall strip and the label end 0.1
        ' right of x = 0. y rises by 0.08 per flag, starting at HoeheBauteil/2 + 0.1.
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, HoeheBauteil / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Dicke_Putz_Decke - Dicke_Putz_Boden / 2, HoeheBauteil / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, HoeheBauteil / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM / 2, HoeheBauteil / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, HoeheBauteil / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Mauerwerk_YTONG_WM - Dicke_Mauerwerk_Multipor_WA / 2, HoeheBauteil / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, HoeheBauteil / 2 + 0.34)

        ' Punkt(254) lies halfway across the 0.07 offset, 0.2 below the U2 line. Punkt(255) lies
        ' at the same y, 0.15 right of Punkt(73).
        Punkt(254) = New Vector2(0 - Dicke_Putz_Decke - Dicke_Putz_Boden - Dicke_Sturzdaemmung + Versatz_Daemmung / 2, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil / 2 - 0.2)
        Punkt(255) = New Vector2(Punkt(73).x + 0.15, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - HoeheBauteil / 2 - 0.2)

        ' Each effective length equals the span of one dimension chain: Wirkungslaenge(1) is
        ' Punkt(41).y minus Punkt(39).y, and Wirkungslaenge(2) is Punkt(39).y minus Punkt(73).y.
        ' With height 1.0, layers 0.05, 0.05 and 0.2 and cover 0.25, they come to 1.55 and 0.75.
        Wirkungslaenge(1) = (HoeheBauteil + Dicke_Estrich + Dicke_Daemmung + Dicke_Stahlbeton + Hoehe_Überdeckung)
        Wirkungslaenge(2) = (HoeheBauteil - Hoehe_Überdeckung)

    End Sub


End Class
