' Builds thermal-bridge details for this form. One routine turns point coordinates and the chosen
' materials into a PsiTherm model. Three others preset the inputs, show a preview and compute the
' coordinates for a second detail. The dimension routines fill the shared Punkt and Wirkungslaenge
' arrays, and the build routine reads them by index, so a dimension routine must run before any
' area, boundary or label is created from those indices. Materials come from the Auswahl_Material
' selectors, whose defaults the preset routine loads from the material database, while the
' thickness text boxes feed the coordinate math.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CaltaRa
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.Plugins.C1Assistent.My.Resources

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates the model for detail 103004 in a fixed order: coordinates, material areas,
    ''' insulation inserts, boundary lines, U-value sections, calculation type, dimensions, texts
    ''' and optional labels. All of it sits in one Try, so a failure part way leaves the view as
    ''' built so far and keeps the form open.
    ''' </summary>
    Private Sub Detail_103004_Bauen()
        Try
            ' The item data of the selected entry, not its position in the list, drives both
            ' Select Case blocks below: 0 and 1 mean temperature only with dimension chains, and 2
            ' means temperature plus U-value.
            Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs first so that Punkt and Wirkungslaenge hold this detail's coordinates before
            ' they are read by index below; any exception it raises reaches the Catch before a
            ' view exists.
            Detail_103004_Abmessungen()

            Dim Ansicht As IView = Application.ActiveView
            ' When no view comes back, the routine exits without a message and the form stays
            ' open.
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Ansicht, 20)
            If Detail Is Nothing Then Exit Sub

            Dim Dammung As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Estrich As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Stahlbeton As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Sand As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Putz As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Mauerwerk_YTONG_WM As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Fenster_Flaeche As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim unbekannt As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Stahlbeton_2 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim unbekannt_2 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Putz_2 As Torvolio.CaltaRa.Materials.IAECMaterial

            ' The areas below use these locals, so which selector row feeds which area is set here
            ' and in the CreateHeatArea calls, not by the local names; row 2 feeds three locals.
            Estrich = Auswahl_Material(1).AecMaterial
            Dammung = Auswahl_Material(2).AecMaterial
            Stahlbeton = Auswahl_Material(2).AecMaterial
            Sand = Auswahl_Material(2).AecMaterial
            Putz = Auswahl_Material(3).AecMaterial
            Mauerwerk_YTONG_WM = Auswahl_Material(4).AecMaterial
            Fenster_Flaeche = Auswahl_Material(5).AecMaterial
            unbekannt = Auswahl_Material(6).AecMaterial
            Stahlbeton_2 = Auswahl_Material(7).AecMaterial
            unbekannt_2 = Auswahl_Material(8).AecMaterial
            Putz_2 = Auswahl_Material(9).AecMaterial

            'Materialflächen
            Dim polyEstrich As New Poly2
            polyEstrich.AddPoint(Punkt(5))
            polyEstrich.AddPoint(Punkt(6))
            polyEstrich.AddPoint(Punkt(9))
            polyEstrich.AddPoint(Punkt(3))
            ' Each heat area is a closed polygon of Punkt entries given in corner order, with its
            ' own material and mesh density.
            Detail.CreateHeatArea(polyEstrich, Estrich, False, eMeshDensity.COARSE, False)

            Dim polyStahlbeton1 As New Poly2
            polyStahlbeton1.AddPoint(Punkt(1))
            polyStahlbeton1.AddPoint(Punkt(2))
            polyStahlbeton1.AddPoint(Punkt(8))
            polyStahlbeton1.AddPoint(Punkt(5))
            Detail.CreateHeatArea(polyStahlbeton1, Dammung, False, eMeshDensity.AUTO, False)

            ' Takes three of the four corners of the polygon just created: Punkt(1), Punkt(2) and
            ' Punkt(5).
            Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            Dim polyStahlbeton2 As New Poly2
            polyStahlbeton2.AddPoint(Punkt(6))
            polyStahlbeton2.AddPoint(Punkt(8))
            polyStahlbeton2.AddPoint(Punkt(4))
            polyStahlbeton2.AddPoint(Punkt(9))
            Detail.CreateHeatArea(polyStahlbeton2, Stahlbeton, False, eMeshDensity.COARSE, False)

            ' These two inserts share Punkt(10), so they meet at that point.
            Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))

            Dim polyStahlbeton As New Poly2
            polyStahlbeton.AddPoint(Punkt(20))
            polyStahlbeton.AddPoint(Punkt(21))
            polyStahlbeton.AddPoint(Punkt(22))
            polyStahlbeton.AddPoint(Punkt(23))
            Detail.CreateHeatArea(polyStahlbeton, Mauerwerk_YTONG_WM, False, eMeshDensity.AUTO, False)

            Dim polyFenster As New Poly2
            polyFenster.AddPoint(Punkt(30))
            polyFenster.AddPoint(Punkt(31))
            polyFenster.AddPoint(Punkt(32))
            polyFenster.AddPoint(Punkt(33))
            Detail.CreateHeatArea(polyFenster, Fenster_Flaeche, False, eMeshDensity.SUPERFINE, False)

            Dim polyMauerwerk_Dicke_30 As New Poly2
            polyMauerwerk_Dicke_30.AddPoint(Punkt(34))
            polyMauerwerk_Dicke_30.AddPoint(Punkt(35))
            polyMauerwerk_Dicke_30.AddPoint(Punkt(36))
            polyMauerwerk_Dicke_30.AddPoint(Punkt(37))
            polyMauerwerk_Dicke_30.AddPoint(Punkt(38))
            polyMauerwerk_Dicke_30.AddPoint(Punkt(39))
            Detail.CreateHeatArea(polyMauerwerk_Dicke_30, unbekannt, False, eMeshDensity.SUPERFINE, False)
            ' Both inserts reuse corners of the six-point polygon above, 36 to 38 and 34, 35 and
            ' 39.
            Daemmung_einfuegen(Detail, Punkt(37), Punkt(38), Punkt(36))
            Daemmung_einfuegen(Detail, Punkt(39), Punkt(34), Punkt(35))

            Dim polyDaemmung As New Poly2
            polyDaemmung.AddPoint(Punkt(40))
            polyDaemmung.AddPoint(Punkt(41))
            polyDaemmung.AddPoint(Punkt(42))
            polyDaemmung.AddPoint(Punkt(43))
            polyDaemmung.AddPoint(Punkt(44))
            polyDaemmung.AddPoint(Punkt(45))
            Detail.CreateHeatArea(polyDaemmung, Stahlbeton_2, False, eMeshDensity.AUTO, False)

            Dim polyLuft_Dicke_30 As New poly2
            polyLuft_Dicke_30.AddPoint(Punkt(60))
            polyLuft_Dicke_30.AddPoint(Punkt(61))
            polyLuft_Dicke_30.AddPoint(Punkt(62))
            polyLuft_Dicke_30.AddPoint(Punkt(63))
            polyLuft_Dicke_30.AddPoint(Punkt(64))
            polyLuft_Dicke_30.AddPoint(Punkt(65))
            Detail.CreateHeatArea(polyLuft_Dicke_30, Mauerwerk_YTONG_WM, False, eMeshDensity.AUTO, False)

            Dim polyKlinker As New Poly2
            polyKlinker.AddPoint(Punkt(70))
            polyKlinker.AddPoint(Punkt(71))
            polyKlinker.AddPoint(Punkt(72))
            polyKlinker.AddPoint(Punkt(73))
            ' This is the only area created with True as its last argument.
            Detail.CreateHeatArea(polyKlinker, unbekannt_2, False, eMeshDensity.COARSE, True)

            Dim polyDaemmung1 As New Poly2
            polyDaemmung1.AddPoint(Punkt(80))
            polyDaemmung1.AddPoint(Punkt(81))
            polyDaemmung1.AddPoint(Punkt(84))
            polyDaemmung1.AddPoint(Punkt(85))
            ' polyDaemmung1 and polyDaemmung2 share the edge from Punkt(81) to Punkt(84), so the
            ' two areas border each other exactly.
            Detail.CreateHeatArea(polyDaemmung1, Fenster_Flaeche, False, eMeshDensity.COARSE, False)

            Dim polyDaemmung2 As New Poly2
            polyDaemmung2.AddPoint(Punkt(81))
            polyDaemmung2.AddPoint(Punkt(82))
            polyDaemmung2.AddPoint(Punkt(83))
            polyDaemmung2.AddPoint(Punkt(84))
            Detail.CreateHeatArea(polyDaemmung2, Putz_2, False, eMeshDensity.COARSE, False)

            Dim polyMauerwerk_Dicke_24 As New Poly2
            polyMauerwerk_Dicke_24.AddPoint(Punkt(100))
            polyMauerwerk_Dicke_24.AddPoint(Punkt(101))
            polyMauerwerk_Dicke_24.AddPoint(Punkt(102))
            polyMauerwerk_Dicke_24.AddPoint(Punkt(103))
            Detail.CreateHeatArea(polyMauerwerk_Dicke_24, Putz, False, eMeshDensity.SUPERFINE, False)

            Dim polyLuft_Dicke_24 As New poly2
            polyLuft_Dicke_24.AddPoint(Punkt(130))
            polyLuft_Dicke_24.AddPoint(Punkt(131))
            polyLuft_Dicke_24.AddPoint(Punkt(132))
            polyLuft_Dicke_24.AddPoint(Punkt(133))
            Detail.CreateHeatArea(polyLuft_Dicke_24, Fenster_Flaeche, False, eMeshDensity.COARSE, False)


            'Linien
            Dim Aussen1 As New Poly2
            Aussen1.AddPoint(Punkt(72))
            Aussen1.AddPoint(Punkt(43))
            Aussen1.AddPoint(Punkt(42))
            Aussen1.AddPoint(Punkt(41))
            ' Boundary lines are open polylines; their colour, text and the four Psi and f values
            ' come from the form properties named after that boundary.
            Detail.CreateHeatBoundary(BoundaryType.outside, Aussen1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, _
                    RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, _
                    RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Innen2 As New Poly2
            Innen2.AddPoint(Punkt(23))
            Innen2.AddPoint(Punkt(1))
            ' Innen2 and Innen2_1 meet at Punkt(1) and use the same RB_Innen_2 settings, so they
            ' form one continuous inner boundary in two pieces.
            Detail.CreateHeatBoundary(BoundaryType.inside, Innen2, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                    RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, _
                    RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen2_1 As New Poly2
            Innen2_1.AddPoint(Punkt(1))
            Innen2_1.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(BoundaryType.inside, Innen2_1, RB_Innen_2_Farbe, RB_Innen_2_Text, _
            RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, _
            RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen3 As New Poly2
            Innen3.AddPoint(Punkt(103))
            Innen3.AddPoint(Punkt(60))
            ' Innen3 and Innen3_2 also reuse the RB_Innen_2 settings and join at Punkt(60).
            Detail.CreateHeatBoundary(BoundaryType.inside, Innen3, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, _
                RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen3_2 As New Poly2
            Innen3_2.AddPoint(Punkt(60))
            Innen3_2.AddPoint(Punkt(65))
            Innen3_2.AddPoint(Punkt(64))
            Innen3_2.AddPoint(Punkt(73))
            Detail.CreateHeatBoundary(BoundaryType.inside, Innen3_2, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                    RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, _
                    RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Each U-value section runs between two points and carries a label and an effective
            ' length from Wirkungslaenge(1) or (2).
            Detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            Detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            ' Any other value leaves CalculationType as the new view set it.
            Select Case Berechnungsart

                Case 0, 1
                    Detail.CalculationType = eCalculationType.TemperaturOnly

                Case 2
                    Detail.CalculationType = eCalculationType.TemperaturAndUValue

            End Select


            Select Case Berechnungsart
                Case 0, 1
                    ' Dimension chains are added only for values 0 and 1, both with the same -0.3
                    ' argument.
                    Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW")
                    Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AW")
            End Select

            ' Two texts show Text_Beheizt at Punkt(210) and Punkt(211); the third shows the detail
            ' name.
            Text_einfuegen(Detail, Punkt(210), Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(Detail, Punkt(211), Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(Detail, Punkt(212), Name_Auswahl_103_004, CyGUI.Drawing.HAlignment.Center)

            If Beschriftung = True Then
                ' Each flag takes a consecutive Punkt pair from 240 to 255, a number and the code
                ' "SN" or "WO".
                Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(Detail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(Detail, Punkt(254), Punkt(255), "8", "WO")
            End If

            ' Zooming, activating the parent view and closing the form happen only after every
            ' element exists; an earlier exception skips all three.
            Detail.ZoomAll()
            Application.OnMdiChildActivate(Detail.ParentView)
            Me.Close()
        Catch ex As Exception
            ' Message and stack trace go to the user, and the form stays open so the inputs can be
            ' changed and the build retried.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Presets the form for detail 103007: calculation mode, eight active material and thickness
    ''' rows, default materials, thickness values and the preview image.
    ''' </summary>
    Private Sub Detail_103007_Setzen()

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        Dim Anzahl_Zeilen As Integer = 8

        Materialauswahl_aktivieren(Anzahl_Zeilen)
        Materialdicke_aktivieren(Anzahl_Zeilen)

        ' Indices 1 to 8 are filled and read; 0, 9 and 10 stay unset. Rows 4 and 6 both get Putz,
        ' and rows 3 and 8 both get Stahlbeton.
        Dim Standart_Materialien(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Standart_Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Standart_Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Standart_Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Standart_Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Standart_Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Standart_Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Standart_Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Standart_Materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)


        ' The loop bound equals the number of filled entries, so each active row gets its default
        ' material.
        For i As Integer = 1 To Anzahl_Zeilen
            Auswahl_Material(i).InitMaterialSelector(Standart_Materialien(i))
        Next

        ' Each row gets three numbers. In rows 1 to 6 the first lies between the other two, for
        ' example row 5 with 0.3 between 0.24 and 0.6. Rows 7 and 8 get zeros.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)

        Vorlage_Vorschau(103007)

    End Sub

    Private Sub Detail_103007_Vorschau()
        ' Loads Bild_103007.png from PlugIns\C1Assistent under the application directory.
        ' Backslashes are swapped for the platform separator so the path also resolves where the
        ' separator is '/'. Image.FromFile throws if the file is missing and keeps the file open
        ' while the image lives.
        PictureBox_Vorschau.Image = Bitmap.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_103007.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_103007_Abmessungen()

        ' Each text is converted to Single using the current culture and then widened to Double.
        ' Empty or non-numeric text throws InvalidCastException, which this routine does not
        ' catch.
        Dim Estrich_Dicke As Double = CType(Dicke_Material_1.Text, Single)
        Dim Daemmung_Dicke As Double = CType(Dicke_Material_2.Text, Single)
        Dim Stahlbeton_Dicke As Double = CType(Dicke_Material_3.Text, Single)
        Dim Putz_Dicke As Double = CType(Dicke_Material_4.Text, Single)
        Dim Mauerwerk_Dicke As Double = CType(Dicke_Material_5.Text, Single)
        Dim Putzsand_Dicke As Double = CType(Dicke_Material_6.Text, Single)

        ' These offsets are fixed here and not taken from the form; they size the parts below the
        ' slab and the small steps in the 80 to 89 points.
        Dim Klinker_Estrich As Double = 0.07
        Dim Klinker_Daemmung As Double = 0.03
        Dim Klinker_Stahlbeton As Double = 0.25
        Dim Klinker_Putz As Double = 0.11
        Dim Klinker_Mauerwerk As Double = 0.07

        Dim Daemmung_Putz As Double = 0.05
        Dim Daemmung_Putzsand As Double = 0.05

        Dim Gleich As Double

        ' Gleich is the length of the drawn floor and wall arms: three times the total wall
        ' thickness, but at least 1. With defaults 0.01 + 0.3 + 0.015 = 0.325, times 3 gives
        ' 0.975, so Gleich = 1. With masonry at 0.6 it gives 0.625 × 3 = 1.875.
        If (((Putz_Dicke + Mauerwerk_Dicke + Putzsand_Dicke) * 3) > 1) Then
            Gleich = ((Putz_Dicke + Mauerwerk_Dicke + Putzsand_Dicke) * 3)
        Else
            Gleich = 1
        End If

        'Punkte
        ReDim Punkt(300)
        ' Indices 0 to 2 exist, and only 1 and 2 are set below.
        ReDim Wirkungslaenge(2)

        ' The origin is the inner corner. Positive x runs along the floor top, negative x runs
        ' through the wall layers, and negative y runs down through the floor layers. With Estrich
        ' 0.05 and Daemmung 0.05, Punkt(2) = (0, -0.1) and Punkt(4) = (Gleich, -0.1).
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(3) = New Vector2(Gleich, 0)
        Punkt(4) = New Vector2(Gleich, 0 - Estrich_Dicke - Daemmung_Dicke)

        ' Points 5 to 10 start 0.02 right of the origin. Points 7 and 10 sit halfway down the
        ' insulation, so with defaults y = -0.05 - 0.025 = -0.075.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Estrich_Dicke)
        Punkt(7) = New Vector2(0.02, 0 - Estrich_Dicke - (Daemmung_Dicke / 2))
        Punkt(8) = New Vector2(0.02, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(9) = New Vector2(Gleich, 0 - Estrich_Dicke)
        Punkt(10) = New Vector2(Gleich, 0 - Estrich_Dicke - (Daemmung_Dicke / 2))

        ' Points 20 to 23 bound the inner plaster strip from x = -Putz to 0, running from the
        ' insulation underside up to Gleich. Points 30 to 33 and 40 to 43 repeat this for masonry
        ' and the outer layer, each reusing the previous strip's outer corners so neighbouring
        ' strips share corners exactly.
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(0 - Putz_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(22) = New Vector2(0 - Putz_Dicke, Gleich)
        Punkt(23) = New Vector2(0, Gleich)

        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(32) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, Gleich)
        Punkt(33) = Punkt(22)

        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(42) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, Gleich)
        Punkt(43) = Punkt(32)

        ' Points 50 to 55 place corners below the slab bottom at y = -(Estrich + Daemmung +
        ' Stahlbeton), stepped down by the fixed 0.25 Klinker_Stahlbeton and shifted by
        ' Klinker_Putz 0.11 from the outer face.
        Punkt(50) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(51) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(52) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton - Putzsand_Dicke)
        Punkt(53) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton - Putzsand_Dicke)
        Punkt(54) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(55) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)

        ' Points 60 to 65 run from the inner face at x = 0 along the slab bottom. They are shifted
        ' by the fixed offsets and by Putz_Dicke below that.
        Punkt(60) = New Vector2(0, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(61) = New Vector2(0 - Putz_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(62) = New Vector2(0 - Putz_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(63) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz + Klinker_Mauerwerk, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(64) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz + Klinker_Mauerwerk, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton - Putz_Dicke)
        Punkt(65) = New Vector2(0, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton - Putz_Dicke)

        ' Points 70 to 73 bound a strip 0.07 wide that begins 0.11 right of the outer face. It
        ' runs from 0.25 below the slab bottom down to Gleich below it.
        Punkt(70) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz + Klinker_Mauerwerk, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(71) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(72) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich)
        Punkt(73) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz + Klinker_Mauerwerk, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich)

        ' Points 80 to 89 use the fixed Daemmung_Putz and Daemmung_Putzsand steps of 0.05. For
        ' example, 84 and 85 lie 0.05 left of x = -Putz.
        Punkt(80) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(81) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(82) = New Vector2(0 - Putz_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton)
        Punkt(83) = New Vector2(0 - Putz_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(84) = New Vector2(0 - Putz_Dicke - Daemmung_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(85) = New Vector2(0 - Putz_Dicke - Daemmung_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton + Daemmung_Putz)
        Punkt(86) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Daemmung_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton + Daemmung_Putz)
        Punkt(87) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Daemmung_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(88) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Daemmung_Putz + Daemmung_Putzsand, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(89) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Daemmung_Putz + Daemmung_Putzsand, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Klinker_Stahlbeton + Daemmung_Putz)

        ' Punkt(100) reuses Punkt(4). Points 101 and 102 sit at x = -(Putz + Mauerwerk) + 0.07 +
        ' 0.03, which is -0.31 + 0.1 = -0.21 with defaults, and 103 sits at x = Gleich.
        Punkt(100) = Punkt(4)
        Punkt(101) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich + Klinker_Daemmung, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(102) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich + Klinker_Daemmung, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(103) = New Vector2(Gleich, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)

        ' Points 120 to 143 describe further rectangles, each spanning the slab depth from the
        ' insulation underside to the slab bottom, placed by the fixed Klinker offsets.
        Punkt(120) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(121) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich + Klinker_Daemmung, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(122) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich + Klinker_Daemmung, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(123) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)

        Punkt(130) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(131) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(132) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke + Klinker_Estrich, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(133) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)

        Punkt(140) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(141) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke)
        Punkt(142) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)
        Punkt(143) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke)

        'U-Wert
        Punkt(200) = New Vector2(0, Gleich / 2)
        ' The first U-value section cuts the whole wall at half height, from the inner face x = 0
        ' to the outer face. The second cuts across the 70 to 73 strip halfway down its length.
        Punkt(201) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke, Gleich / 2)
        Punkt(202) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz + Klinker_Mauerwerk, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich / 2)
        Punkt(203) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich / 2)

        'Bemaßung und Text
        Punkt(210) = New Vector2(Gleich / 2, Gleich / 2)
        Punkt(211) = New Vector2(Gleich / 2, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich / 2)
        ' The title is centred between the outer face Punkt(41) and the floor end Punkt(3), 0.3
        ' above the top of the wall arm at Gleich.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)

        ' All four dimension points share the x of Punkt(51), the outer face. 220 and 221 span
        ' from Punkt(62).y to the top, and 222 and 223 span from Punkt(73).y to Punkt(62).y, so
        ' the two chains meet at Punkt(62).y.
        Punkt(220) = New Vector2(Punkt(51).x, Punkt(62).y)
        Punkt(221) = New Vector2(Punkt(51).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(51).x, Punkt(73).y)
        Punkt(223) = New Vector2(Punkt(51).x, Punkt(62).y)

        ' In each flag pair the first point sits mid-layer and the second sits 0.2 above the floor
        ' top. The x offsets of 0.1, 0.18 and 0.26 from Gleich/2 keep the three flags apart. With
        ' defaults, Punkt(244).y = -0.05 - 0.05 - 0.1 = -0.2.
        Punkt(240) = New Vector2(Gleich / 2 + 0.1, Punkt(3).y - (Estrich_Dicke / 2))
        Punkt(241) = New Vector2(Gleich / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Gleich / 2 + 0.18, Punkt(3).y - Estrich_Dicke - (Daemmung_Dicke / 2))
        Punkt(243) = New Vector2(Gleich / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Gleich / 2 + 0.26, Punkt(3).y - Estrich_Dicke - Daemmung_Dicke - (Stahlbeton_Dicke / 2))
        Punkt(245) = New Vector2(Gleich / 2 + 0.26, Punkt(3).y + 0.2)

        ' The wall flags mirror this. Each first point is mid-layer in x, each second point is 0.1
        ' right of the inner face, and the heights step by the same 0.1, 0.18 and 0.26.
        Punkt(246) = New Vector2(Punkt(1).x - (Putz_Dicke / 2), Gleich / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Gleich / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Putz_Dicke - (Mauerwerk_Dicke / 2), Gleich / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Gleich / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Putz_Dicke - Mauerwerk_Dicke - (Putzsand_Dicke / 2), Gleich / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Gleich / 2 + 0.26)
        ' This pair labels the lower strip 0.2 below its mid-length, ending 0.15 right of
        ' Punkt(73).
        Punkt(252) = New Vector2(0 - Putz_Dicke - Mauerwerk_Dicke - Putzsand_Dicke + Klinker_Putz + (Klinker_Mauerwerk / 2), 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich / 2 - 0.2)
        Punkt(253) = New Vector2(Punkt(73).x + 0.15, 0 - Estrich_Dicke - Daemmung_Dicke - Stahlbeton_Dicke - Gleich / 2 - 0.2)

        ' With Gleich 1, Estrich 0.05, Daemmung 0.05 and Stahlbeton 0.2: Wirkungslaenge(1) = 1 +
        ' 0.05 + 0.05 + 0.2 + 0.25 = 1.55, and Wirkungslaenge(2) = 1 - 0.25 = 0.75. These feed the
        ' U-value sections, so this routine must run before they are created.
        Wirkungslaenge(1) = Gleich + Estrich_Dicke + Daemmung_Dicke + Stahlbeton_Dicke + Klinker_Stahlbeton
        Wirkungslaenge(2) = Gleich - Klinker_Stahlbeton

    End Sub

End Class
