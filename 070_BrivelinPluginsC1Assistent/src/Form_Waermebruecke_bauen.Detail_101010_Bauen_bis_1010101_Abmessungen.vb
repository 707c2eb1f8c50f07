' Builds a two-dimensional thermal model of a junction between upper wall layers, floor bands and
' a lower wall in a PsiTherm detail view, from layer thicknesses typed into the form.
' Detail_1010101_Setzen fills the material selectors and thickness fields, and
' Detail_1010101_Vorschau shows the preview image. Detail_1010101_Abmessungen turns the
' thicknesses into the form-level Punkt and Wirkungslaenge tables. Detail_101010_Bauen reads those
' tables by fixed index to create heat areas, boundaries, U-value sections, dimensions, texts and
' flags. Every index the build step reads must therefore be assigned before it runs, and selector
' slots are matched to areas only by number.
Imports Torvolio.CyGUI
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.PrilaZo
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "definition 101010"
    ''' <summary>
    ''' Works in a fixed order. It fills the point table, creates the PsiTherm view, adds each area
    ''' as a four-corner Poly2 with the material of one selector slot, then adds boundaries, U-value
    ''' sections and the calculation type. Labels come next, and only then does it zoom, activate
    ''' the view and close the form. Slots are picked by number, so one slot can feed several areas.
    ''' </summary>
    Private Sub Detail_101010_Bauen()
        Try

            Dim Berechnungsart As Integer
            ' Uses the ItemData stored with the selected combo entry, not its list position; the
            ' Select Case below treats 0 and 1 as temperature field and 2 as heat flow.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Called before anything reads Punkt or Wirkungslaenge, so that every corner and
            ' length used below is already filled.
            Detail_101010_Abmessungen()

            ' thermisches Detail erzeugen
            ' ---------------------------
            Dim view As IView
            Dim psitherm_detail As IPsiDetailElement

            ' The detail is attached to whichever view is active when the build runs.
            view = CyCore.Application.ActiveView
            ' If creation returns Nothing, the next line leaves the method without a message and
            ' without closing the form.
            psitherm_detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

            '----wärmetechnische Schichtung festlegen-----------------------------------------------------------------------
            If psitherm_detail Is Nothing Then Exit Sub

            '  wärmetechnische Flächen bestimmen

            Dim matEstrich As IAECMaterial
            Dim matDaemmung As IAECMaterial
            Dim matDeckeYTONG As IAECMaterial
            Dim matPutz As IAECMaterial
            Dim matPutz_Aussenwand_A As IAECMaterial
            Dim matPutz_Aussenwand_S As IAECMaterial
            Dim matMauerwerkYTONG_WD As IAECMaterial
            Dim matMauerwerkYTONG_WA As IAECMaterial
            Dim matMauerwerk_Multipor_WA As IAECMaterial
            Dim matMauerwerkYTONG_WD_2 As IAECMaterial
            Dim matStahlbeton As IAECMaterial

            ' Slot 2 feeds three variables here. Slot 7 later outlines three areas, and slots 4
            ' and 5 two areas each, so changing one selector changes all of those areas together.
            matEstrich = Auswahl_Material(1).AecMaterial
            matDaemmung = Auswahl_Material(2).AecMaterial
            matDeckeYTONG = Auswahl_Material(2).AecMaterial
            matPutz_Aussenwand_A = Auswahl_Material(2).AecMaterial
            matPutz = Auswahl_Material(3).AecMaterial
            matMauerwerkYTONG_WD = Auswahl_Material(4).AecMaterial
            matMauerwerkYTONG_WA = Auswahl_Material(5).AecMaterial
            matMauerwerk_Multipor_WA = Auswahl_Material(6).AecMaterial
            matPutz_Aussenwand_S = Auswahl_Material(7).AecMaterial
            matMauerwerkYTONG_WD_2 = Auswahl_Material(8).AecMaterial
            matStahlbeton = Auswahl_Material(9).AecMaterial

            '  Estrich
            '---------
            Dim PolyEstrich As Poly2
            PolyEstrich = New Poly2
            ' Corners 5, 6, 9, 3 give the top band from x = 0.02 to the model width and from y = 0
            ' down to minus Putz_Aussenwand_dick. The corners are added around the outline;
            ' swapping two would make the polygon cross itself.
            PolyEstrich.AddPoint(Punkt(5))
            PolyEstrich.AddPoint(Punkt(6))
            PolyEstrich.AddPoint(Punkt(9))
            PolyEstrich.AddPoint(Punkt(3))
            psitherm_detail.CreateHeatArea(PolyEstrich, matEstrich, False, eMeshDensity.Normal, False)
            '  Polybetondecke und Innenwand
            '-----------------------------
            'Polybetondecke
            Dim PolyPBDecke As Poly2
            PolyPBDecke = New Poly2
            ' Corners 1, 2, 8, 5 give a strip of fixed width 0.02 at the left end of the two upper
            ' bands. With 0.05 and 0.05 thickness it measures 0.02 by 0.10.
            PolyPBDecke.AddPoint(Punkt(1))
            PolyPBDecke.AddPoint(Punkt(2))
            PolyPBDecke.AddPoint(Punkt(8))
            PolyPBDecke.AddPoint(Punkt(5))
            psitherm_detail.CreateHeatArea(PolyPBDecke, matDaemmung, False, eMeshDensity.Low, False)
            ' Daemmung_einfuegen receives three corners of the strip that was just added.
            Daemmung_einfuegen(psitherm_detail, Punkt(1), Punkt(2), Punkt(5))
            ' Ytongwand und Aussenwand
            ' -----------------------------
            ' Aussenwand
            Dim PolyAussenwand_unten As Poly2
            PolyAussenwand_unten = New Poly2
            ' Corners 6, 8, 4, 9 give the second band, from y = minus Putz_Aussenwand_dick down by
            ' Dämmung_dick, again from x = 0.02 to the model width.
            PolyAussenwand_unten.AddPoint(Punkt(6))
            PolyAussenwand_unten.AddPoint(Punkt(8))
            PolyAussenwand_unten.AddPoint(Punkt(4))
            PolyAussenwand_unten.AddPoint(Punkt(9))
            psitherm_detail.CreateHeatArea(PolyAussenwand_unten, matDeckeYTONG, False, eMeshDensity.Normal, False)
            ' Dämmung in Polybetondecke und Ytongwand
            Daemmung_einfuegen(psitherm_detail, Punkt(8), Punkt(4), Punkt(10))
            ' Points 7 and 10 lie at half the Dämmung depth. So the call before this one passes
            ' the lower half of the second band (8, 4, 10) and this one passes its upper half (7,
            ' 10, 9).
            Daemmung_einfuegen(psitherm_detail, Punkt(7), Punkt(10), Punkt(9))
            ' ---- oberer Teil der Aussenwand
            ' 1. Estrich
            Dim PolyPutz_1 As Poly2
            PolyPutz_1 = New Poly2
            ' Corners 20 to 23 give the innermost vertical strip, from x = minus Putz_Dämmung_dick
            ' to 0. It runs from the underside of the second band up to the model height.
            PolyPutz_1.AddPoint(Punkt(20))
            PolyPutz_1.AddPoint(Punkt(21))
            PolyPutz_1.AddPoint(Punkt(22))
            PolyPutz_1.AddPoint(Punkt(23))
            psitherm_detail.CreateHeatArea(PolyPutz_1, matMauerwerkYTONG_WD, False, eMeshDensity.Low, False)
            '2. Putz
            Dim PolyPutz_2 As Poly2
            PolyPutz_2 = New Poly2
            ' The next strip to the left, KS_Boden_dick wide. Points 30 and 33 are copies of 21
            ' and 22, so both strips share one edge exactly.
            PolyPutz_2.AddPoint(Punkt(30))
            PolyPutz_2.AddPoint(Punkt(31))
            PolyPutz_2.AddPoint(Punkt(32))
            PolyPutz_2.AddPoint(Punkt(33))
            psitherm_detail.CreateHeatArea(PolyPutz_2, matMauerwerkYTONG_WA, False, eMeshDensity.High, False)
            '3. PorenbetonYTONGWD
            Dim PolyPW_1 As Poly2
            PolyPW_1 = New Poly2
            ' This KS_Wand_flanken_dick strip runs from the model top down to the bottom edge,
            ' passing the lower bands as well. The Daemmung_einfuegen call after it receives three
            ' of its corners.
            PolyPW_1.AddPoint(Punkt(43))
            PolyPW_1.AddPoint(Punkt(42))
            PolyPW_1.AddPoint(Punkt(45))
            PolyPW_1.AddPoint(Punkt(44))
            psitherm_detail.CreateHeatArea(PolyPW_1, matMauerwerk_Multipor_WA, False, eMeshDensity.Normal, False)
            ' Dämmung oberer Teil der Aussenwand
            Daemmung_einfuegen(psitherm_detail, Punkt(44), Punkt(43), Punkt(45))

            ' Innenwand oberer Teil
            ' --------------------
            ' 1. KalksandsteinInnenwand
            Dim Estrich_oben_rechts As Poly2
            Estrich_oben_rechts = New Poly2
            ' The outermost upper strip, KS_Wand_dick wide. Its left edge lies on the line where
            ' the outside boundary is placed.
            Estrich_oben_rechts.AddPoint(Punkt(50))
            Estrich_oben_rechts.AddPoint(Punkt(51))
            Estrich_oben_rechts.AddPoint(Punkt(52))
            Estrich_oben_rechts.AddPoint(Punkt(53))
            psitherm_detail.CreateHeatArea(Estrich_oben_rechts, matPutz_Aussenwand_S, False, eMeshDensity.Low, False)
            ' Innenwand unten
            ' ---------------
            ' Porenbetonplatte unten links wasserabweisend,
            Dim Innenwand_1 As Poly2
            Innenwand_1 = New Poly2
            ' Corners 100 to 103 span the depth band from y = -a-d to -a-d-y. Here a, d and y
            ' stand for the Putz_Aussenwand, Dämmung and Ytong thicknesses. The band starts at x =
            ' point 61 minus 0.07 and runs to the model width.
            Innenwand_1.AddPoint(Punkt(100))
            Innenwand_1.AddPoint(Punkt(101))
            Innenwand_1.AddPoint(Punkt(102))
            Innenwand_1.AddPoint(Punkt(103))
            psitherm_detail.CreateHeatArea(Innenwand_1, matPutz, False, eMeshDensity.High, False)
            ' Kalk
            Dim Innenwand_2 As Poly2
            Innenwand_2 = New Poly2
            ' Fills the KS_Wand_dick column inside that same depth band, directly under the
            ' outermost upper strip.
            Innenwand_2.AddPoint(Punkt(140))
            Innenwand_2.AddPoint(Punkt(141))
            Innenwand_2.AddPoint(Punkt(142))
            Innenwand_2.AddPoint(Punkt(143))
            psitherm_detail.CreateHeatArea(Innenwand_2, matPutz_Aussenwand_S, False, eMeshDensity.Low, False)
            Dim Innenwand_3 As Poly2
            Innenwand_3 = New Poly2
            ' Column of fixed width 0.05 that starts at the inner face of the flanken strip.
            Innenwand_3.AddPoint(Punkt(130))
            Innenwand_3.AddPoint(Punkt(131))
            Innenwand_3.AddPoint(Punkt(132))
            Innenwand_3.AddPoint(Punkt(133))
            psitherm_detail.CreateHeatArea(Innenwand_3, matMauerwerkYTONG_WA, False, eMeshDensity.Normal, False)
            Dim Innenwand_4 As Poly2
            Innenwand_4 = New Poly2
            ' Closes the gap between the 0.05 column and point 101, and reuses 101 and 102 so it
            ' meets area 100 to 103 exactly. Its width is Aussensockel_dick minus 0.12, so 0.24
            ' gives 0.12.
            Innenwand_4.AddPoint(Punkt(110))
            Innenwand_4.AddPoint(Punkt(111))
            Innenwand_4.AddPoint(Punkt(112))
            Innenwand_4.AddPoint(Punkt(113))
            psitherm_detail.CreateHeatArea(Innenwand_4, matStahlbeton, False, eMeshDensity.Low, False)
            ' ----Boden----
            Dim Boden_oben_mitte As Poly2
            Boden_oben_mitte = New Poly2
            ' Start of the bottom band below y = -a-d-y, which is Max_von_allen_dicken deep. This
            ' column is Putz_Dämmung_dick wide. Its right edge becomes an inside boundary.
            Boden_oben_mitte.AddPoint(Punkt(60))
            Boden_oben_mitte.AddPoint(Punkt(61))
            Boden_oben_mitte.AddPoint(Punkt(62))
            Boden_oben_mitte.AddPoint(Punkt(63))
            psitherm_detail.CreateHeatArea(Boden_oben_mitte, matMauerwerkYTONG_WD, False, eMeshDensity.Low, False)
            Dim Boden_oben_mitte_Daemm_links As Poly2
            Boden_oben_mitte_Daemm_links = New Poly2
            ' Column of width Aussensockel_dick that starts at x = -Putz_Dämmung_dick -
            ' KS_Boden_dick. It reuses points 61 and 62 of the neighbouring column.
            Boden_oben_mitte_Daemm_links.AddPoint(Punkt(70))
            Boden_oben_mitte_Daemm_links.AddPoint(Punkt(71))
            Boden_oben_mitte_Daemm_links.AddPoint(Punkt(72))
            Boden_oben_mitte_Daemm_links.AddPoint(Punkt(73))
            psitherm_detail.CreateHeatArea(Boden_oben_mitte_Daemm_links, matMauerwerkYTONG_WD_2, False, eMeshDensity.High, False)
            Dim Boden_unten_mitte_Kalk_links As Poly2
            Boden_unten_mitte_Kalk_links = New Poly2
            ' KS_Wand_dick column in the bottom band, directly below area 140 to 143.
            Boden_unten_mitte_Kalk_links.AddPoint(Punkt(80))
            Boden_unten_mitte_Kalk_links.AddPoint(Punkt(81))
            Boden_unten_mitte_Kalk_links.AddPoint(Punkt(82))
            Boden_unten_mitte_Kalk_links.AddPoint(Punkt(83))
            psitherm_detail.CreateHeatArea(Boden_unten_mitte_Kalk_links, matPutz_Aussenwand_S, False, eMeshDensity.Low, False)
            ' ----------- Wand Holzständerbau ohne dämmung
            ' 1. Putz innen
            Dim WP5 As Poly2
            WP5 = New Poly2
            ' Band of fixed width 1.0 on the far side of the outermost wall face. It runs from y =
            ' -a-d down to the model bottom.
            WP5.AddPoint(Punkt(150))
            WP5.AddPoint(Punkt(151))
            WP5.AddPoint(Punkt(152))
            WP5.AddPoint(Punkt(153))
            Dim Beplankung_innen As IAECMaterial
            Beplankung_innen = Auswahl_Material(0).AecMaterial
            ' Only this area is created with True as the third argument. Slot 0 lies outside the
            ' range 1 to 9 that Detail_1010101_Setzen initialises.
            psitherm_detail.CreateHeatArea(WP5, Beplankung_innen, True, eMeshDensity.High, False)
            ' Einfügen der Randbedingungen
            ' ---------------------------------
            ' 1. Aussenrandbedingungen
            Dim Bound_Aussen As Poly2
            Bound_Aussen = New Poly2
            ' The outside boundary runs along the outermost wall face, from the model bottom at
            ' point 82 up to the model top at point 52.
            Bound_Aussen.AddPoint(Punkt(82))
            Bound_Aussen.AddPoint(Punkt(52))
            psitherm_detail.CreateHeatBoundary(BoundaryType.Outside, Bound_Aussen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            '2. Innenrandbedingungen
            Dim Bound_Innen_oben As Poly2
            Bound_Innen_oben = New Poly2
            ' The upper inside chain has two segments. The first runs down the right face of the
            ' innermost strip, from 23 to 1. The second runs along the top of the upper band, from
            ' 1 to 3. Each segment is its own two-point Poly2 with the same RB_Innen_2 values.
            Bound_Innen_oben.AddPoint(Punkt(23))
            Bound_Innen_oben.AddPoint(Punkt(1))
            psitherm_detail.CreateHeatBoundary(BoundaryType.Inside, Bound_Innen_oben, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim Bound_Innen_mitte As Poly2
            Bound_Innen_mitte = New Poly2
            Bound_Innen_mitte.AddPoint(Punkt(1))
            Bound_Innen_mitte.AddPoint(Punkt(3))
            psitherm_detail.CreateHeatBoundary(BoundaryType.Inside, Bound_Innen_mitte, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim Bound_Innen_unten_1 As Poly2
            Bound_Innen_unten_1 = New Poly2
            ' The lower inside chain runs from the model width along y = -a-d-y to point 60. It
            ' then runs down the face x = Aussensockel_dick - KS_Boden_dick to point 63. Both
            ' segments share point 60, so the chain has no gap.
            Bound_Innen_unten_1.AddPoint(Punkt(103))
            Bound_Innen_unten_1.AddPoint(Punkt(60))
            psitherm_detail.CreateHeatBoundary(BoundaryType.Inside, Bound_Innen_unten_1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim Bound_Innen_unten_2 As Poly2
            Bound_Innen_unten_2 = New Poly2
            Bound_Innen_unten_2.AddPoint(Punkt(60))
            Bound_Innen_unten_2.AddPoint(Punkt(63))
            psitherm_detail.CreateHeatBoundary(BoundaryType.Inside, Bound_Innen_unten_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'Einfügen UValueSection
            'Innen oben
            Dim U_Punkt_von As Vector2
            Dim U_Punkt_bis As Vector2
            ' U1 is horizontal at half the model height, from x = 0 across all upper strips to the
            ' outer face. Its length value is Wirkungslaenge(1).
            U_Punkt_von = Punkt(200)
            U_Punkt_bis = Punkt(201)
            psitherm_detail.CreateUValueSection(U_Punkt_von, U_Punkt_bis, "U1", Wirkungslaenge(1), 1)
            'Innen unten
            Dim U_Punkt_vonI As Vector2
            Dim U_Punkt_bisI As Vector2
            ' U2 is vertical at half the model width, from y = 0 down through the three upper
            ' bands.
            U_Punkt_vonI = Punkt(202)
            U_Punkt_bisI = Punkt(203)
            psitherm_detail.CreateUValueSection(U_Punkt_vonI, U_Punkt_bisI, "U2", Wirkungslaenge(2), 1)
            ' For values other than 0, 1 and 2, CalculationType is left as the view was created.
            Select Case Berechnungsart
                Case 0, 1
                    psitherm_detail.CalculationType = eCalculationType.TemperatureField
                Case 2
                    psitherm_detail.CalculationType = eCalculationType.HeatFlow
            End Select
            '----------------------------------------------------------------------------------------------------------------------
            '   Beschriftung---------------------------------------------------------------------------------------------------
            If Berechnungsart = 1 Or Berechnungsart = 0 Then
                ' Innenbemaßung
                Masskette_einfuegen(psitherm_detail, Punkt(220), Punkt(221), -0.3, "AAW1")
                ' Dimension chains are added only for types 0 and 1. AAW1 runs up the outer face
                ' from y = -a-d to the model top. AAW2 runs along the bottom edge from the outer
                ' face to the model width. Both are drawn at offset -0.3.
                Masskette_einfuegen(psitherm_detail, Punkt(222), Punkt(223), -0.3, "AAW2")
            End If
            ' Text einfügen
            ' -------------
            Text_einfuegen(psitherm_detail, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            ' The two Text_Beheizt labels sit at the centres of the upper-right and lower-right
            ' open regions; the name label is centred above the model.
            Text_einfuegen(psitherm_detail, Punkt(211), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(psitherm_detail, Punkt(212), My.Resources.Name_Auswahl_101_010, CyGUI.Drawing.HAlignment.Center)
            '-----Fahnen bei "Grobmodell"
            If Beschriftung = True Then
                ' Flags 1 to 3 use "SN" and point at the three horizontal bands. Flags 4 to 8 use
                ' "WO" and point at the four upper columns and the Aussensockel column.
                Fahne_einfuegen(psitherm_detail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(psitherm_detail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(psitherm_detail, Punkt(244), Punkt(245), "3", "SN")

                Fahne_einfuegen(psitherm_detail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(psitherm_detail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(psitherm_detail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(psitherm_detail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(psitherm_detail, Punkt(254), Punkt(255), "8", "WO")
            End If
            '----------------------------------------------------------------------------------------------------------------------------
            'Detail einzoomen und formular schließen/////////////////////////////////////////////////////////////////////////////

            psitherm_detail.ZoomAll()
            ' The new detail's parent view is activated as the MDI child before the form closes.
            ' Close runs last, so the form stays open if any earlier step throws.
            CyCore.Application.OnMdiChildActivate(psitherm_detail.ParentView)
            Close()
        Catch ex As Exception
            ' Any exception raised in the Try is shown as a message, and Close is skipped. This
            ' includes a text-to-number conversion failing while the point table is filled.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the form for this detail: it sets the calculation options, enables nine selectors
    ''' and thickness fields, loads the default materials and sets the thickness triples. The array
    ''' has bound 10, but only indices 1 to 9 are filled and passed on.
    ''' </summary>
    Private Sub Detail_1010101_Setzen()
        Dim material10101(10) As IAECMaterial
        Dim Anzahl_Material As Integer

        ' --- Berechnungsart einstellen --- '
        Berechungsart_Setzen(2, False, False, False, True, False, False)
        ' --- Materialauswahl aktivieren ---'

        Anzahl_Material = 9
        ' Both calls get the same count, so enabled selectors and thickness fields match one to
        ' one.
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)
        ' --- Material-Datenbank --- '
        material10101(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Each material is found by its name constant. Material_Putz and
        ' Material_Mauerwerk_YTONG_WD are looked up twice, so slots 4 and 7, and slots 5 and 8,
        ' start with the same material.
        material10101(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        material10101(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        material10101(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        material10101(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        material10101(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        material10101(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        material10101(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        material10101(9) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        ' --- Material setzen --- '
        For i = 1 To Anzahl_Material
            ' Slot i gets array entry i, so the order of lookups above is the slot order that the
            ' build step reads.
            Auswahl_Material(i).InitMaterialSelector(material10101(i))
        Next
        '  --- Materialdicke --- '
        Materialdicke_1_setzen(0.05, 0.03, 0.15) 'Estrich
        ' In every call the first value lies between the second and the third, for example 0.05
        ' between 0.03 and 0.2; slot 9 gets zero for all three.
        Materialdicke_2_setzen(0.05, 0.03, 0.2) 'Polyurethandämmung
        Materialdicke_3_setzen(0.2, 0.1, 0.3) 'Porenbeton
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.24, 0.175, 0.6)
        Materialdicke_9_setzen(0, 0, 0)
        ' --- Vorschaubild einfügen --- '
        Vorlage_Vorschau(1010101)

    End Sub
    Private Sub Detail_1010101_Vorschau()
        ' Builds the path under the application directory. Each backslash is replaced with the
        ' platform separator, so the same literal also works where the separator is "/".
        ' Image.FromFile throws if the file is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101010-unbeheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Converts the eight thickness fields into corner points. Punkt(1) is the origin. Positive x
    ''' runs toward the heated side up to the model width. Layers a, d and y stack downward from y =
    ''' 0, and layers p, kb, kf and kw stack to the left of x = 0.
    ''' </summary>
    Private Sub Detail_1010101_Abmessungen()
        Dim Putz_Aussenwand_dick As Double
        Dim Dämmung_dick As Double
        Dim Ytong_dick As Double
        Dim Putz_Dämmung_dick As Double
        Dim KS_Boden_dick As Double
        Dim KS_Wand_flanken_dick As Double
        Dim KS_Wand_dick As Double
        Dim Aussensockel_dick As Double
        Dim Max_von_allen_dicken As Double
        Dim Abzug_Dämmung_hinter_KS_Für_Qualitätssicherung As Double
        Dim xy_KS_Schwelle As Double
        ' CSng parses with the current culture and throws on empty or non-numeric text. The value
        ' passes through Single first, so typing 0.1 stores 0.100000001490116 in the Double.
        Putz_Aussenwand_dick = CSng(Dicke_Material_1.Text)
        Dämmung_dick = CSng(Dicke_Material_2.Text)
        Ytong_dick = CSng(Dicke_Material_3.Text)
        Putz_Dämmung_dick = CSng(Dicke_Material_4.Text)
        KS_Boden_dick = CSng(Dicke_Material_5.Text)
        KS_Wand_flanken_dick = CSng(Dicke_Material_6.Text)
        KS_Wand_dick = CSng(Dicke_Material_7.Text)
        Aussensockel_dick = CSng(Dicke_Material_8.Text)

        ' Constants used below. 0.05 is the width of column 130 to 133, and 0.07 moves the left
        ' edge of area 100 to 103 left of point 61.
        Abzug_Dämmung_hinter_KS_Für_Qualitätssicherung = 0.05
        xy_KS_Schwelle = 0.07

        ' Model width and depth are three times the sum of the four left-stacked layers, with a
        ' floor of 1.0. For example, 0.01 + 0.175 + 0.1 + 0.015 = 0.3 gives 0.9, so 1.0 is used. A
        ' sum of 0.6 gives 1.8.
        If (Putz_Dämmung_dick + KS_Boden_dick + KS_Wand_flanken_dick + KS_Wand_dick) * 3.0 > 1.0 Then
            Max_von_allen_dicken = (Putz_Dämmung_dick + KS_Boden_dick + KS_Wand_flanken_dick + KS_Wand_dick) * 3.0
        Else
            Max_von_allen_dicken = 1.0
        End If

        ' ReDim without Preserve drops all earlier points. Punkt gets indices 0 to 300 and
        ' Wirkungslaenge 0 to 2, and each index read later must be reassigned here.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        ' The top band starts at a fixed x offset of 0.02 (points 5 to 8). Points 7 and 10 lie at
        ' half the Dämmung depth.
        Punkt(1) = New Vector2(0.0, 0.0)
        Punkt(2) = New Vector2(0.0, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(3) = New Vector2(Max_von_allen_dicken, 0.0)
        Punkt(4) = New Vector2(Max_von_allen_dicken, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(5) = New Vector2(0.02, 0.0) 'Höhe Estrich
        Punkt(6) = New Vector2(0.02, -Putz_Aussenwand_dick)
        Punkt(7) = New Vector2(0.02, -Putz_Aussenwand_dick - Dämmung_dick / 2.0)
        Punkt(8) = New Vector2(0.02, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(9) = New Vector2(Max_von_allen_dicken, -Putz_Aussenwand_dick)
        Punkt(10) = New Vector2(Max_von_allen_dicken, -Putz_Aussenwand_dick - Dämmung_dick / 2.0)
        ' der obere Teil der Dämmung und der Aussenwand
        Punkt(20) = Punkt(2)
        ' Each upper strip reuses the inner corners of its neighbour (30 = 21, 33 = 22, and so
        ' on), so adjacent areas share exact coordinates.
        Punkt(21) = New Vector2(-Putz_Dämmung_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(22) = New Vector2(-Putz_Dämmung_dick, Max_von_allen_dicken)
        Punkt(23) = New Vector2(0.0, Max_von_allen_dicken)
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(32) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick, Max_von_allen_dicken)
        Punkt(33) = Punkt(22)

        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(42) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick, Max_von_allen_dicken)
        Punkt(43) = Punkt(32)
        ' Points 44 and 45 extend the flanken strip down to the model bottom at -a-d-y-M.
        Punkt(44) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        Punkt(45) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        Punkt(50) = Punkt(41)
        Punkt(51) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(52) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, Max_von_allen_dicken)
        Punkt(53) = Punkt(42)

        ' Boden und Decke
        Punkt(60) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick + Putz_Dämmung_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(61) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(62) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        Punkt(63) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick + Putz_Dämmung_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)

        Punkt(70) = Punkt(61)
        Punkt(71) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(72) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        Punkt(73) = Punkt(62)

        Punkt(80) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(81) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(82) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        Punkt(83) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)

        Punkt(100) = Punkt(4)
        ' 101.x is 61.x minus xy_KS_Schwelle, so with the numbers above it is 0.055 - 0.07 =
        ' -0.015.
        Punkt(101) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick - xy_KS_Schwelle, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(102) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick - xy_KS_Schwelle, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(103) = New Vector2(Max_von_allen_dicken, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        ' 110.x lies 0.05 to the right of the flanken strip's inner face. With the numbers above
        ' it is -0.185 + 0.05 = -0.135.
        Punkt(110) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick + Abzug_Dämmung_hinter_KS_Für_Qualitätssicherung, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick + Abzug_Dämmung_hinter_KS_Für_Qualitätssicherung, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(130) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(131) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick + Abzug_Dämmung_hinter_KS_Für_Qualitätssicherung, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(132) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick + Abzug_Dämmung_hinter_KS_Für_Qualitätssicherung, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(133) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)

        Punkt(140) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(141) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(142) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)
        Punkt(143) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)

        Punkt(150) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick)
        Punkt(151) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        ' The band left of the outermost wall face has a fixed width of 1.0, whatever thicknesses
        ' are entered.
        Punkt(152) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick - 1.0, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken)
        Punkt(153) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick - 1.0, -Putz_Aussenwand_dick - Dämmung_dick)

        ' U1 runs horizontally at height M/2 from x = 0 to the outer face. U2 runs vertically at x
        ' = M/2 from y = 0 to -a-d-y.
        Punkt(200) = New Vector2(0.0, Max_von_allen_dicken / 2.0)
        Punkt(201) = New Vector2(-Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick, Max_von_allen_dicken / 2.0)
        Punkt(202) = New Vector2(Max_von_allen_dicken / 2.0, 0.0)
        Punkt(203) = New Vector2(Max_von_allen_dicken / 2.0, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick)


        ' Einfügepunkt für Text
        ' ---------------------
        Punkt(210) = New Vector2(Max_von_allen_dicken / 2.0, Max_von_allen_dicken / 2.0)
        ' Text points lie at the centres of the two open regions. Point 212 sits midway between
        ' the flanken strip's outer face and the model width, 0.3 above the model top.
        Punkt(211) = New Vector2(Max_von_allen_dicken / 2.0, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken / 2.0)
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2.0, Punkt(42).y + 0.3)

        ' Außenbermaßung rechts und links und oben
        ' ----------------------------------------
        Punkt(220) = New Vector2(Punkt(51).x, Punkt(41).y)
        ' AAW1 runs along the outer face from y = -a-d to the model top. AAW2 runs along the model
        ' bottom from the outer face to the model width.
        Punkt(221) = New Vector2(Punkt(51).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(51).x, Punkt(82).y)
        Punkt(223) = New Vector2(Punkt(103).x, Punkt(82).y)

        ' Beschriftungstext Fenster für Grobmodell
        ' -------------------
        Punkt(240) = New Vector2(Max_von_allen_dicken / 2.0 + 0.1, Punkt(3).y - Putz_Aussenwand_dick / 2.0)
        ' The SN flag starts sit at the mid-depth of bands a, d and y. Their x is spaced 0.08
        ' apart so the leader lines do not overlap, and each ends 0.2 above the top edge at y = 0.
        Punkt(241) = New Vector2(Max_von_allen_dicken / 2.0 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Max_von_allen_dicken / 2.0 + 0.18, Punkt(3).y - Putz_Aussenwand_dick - Dämmung_dick / 2.0)
        Punkt(243) = New Vector2(Max_von_allen_dicken / 2.0 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Max_von_allen_dicken / 2.0 + 0.26, Punkt(3).y - Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick / 2.0)
        Punkt(245) = New Vector2(Max_von_allen_dicken / 2.0 + 0.26, Punkt(3).y + 0.2)

        Punkt(246) = New Vector2(Punkt(1).x - Putz_Dämmung_dick / 2.0, Max_von_allen_dicken / 2.0 + 0.1)
        ' Each WO flag starts at the middle of its column and ends at x = 0.1. The end heights are
        ' M/2 plus 0.1, 0.18, 0.26 and 0.34, so the flags are spaced 0.08 apart.
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Max_von_allen_dicken / 2.0 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Putz_Dämmung_dick - KS_Boden_dick / 2.0, Max_von_allen_dicken / 2.0 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Max_von_allen_dicken / 2.0 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick / 2.0, Max_von_allen_dicken / 2.0 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Max_von_allen_dicken / 2.0 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick / 2.0, Max_von_allen_dicken / 2.0 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, Max_von_allen_dicken / 2.0 + 0.34)
        ' 254.x cancels to -p-kb plus half of Aussensockel_dick, the centre of column 70 to 73;
        ' the flag ends 0.1 right of the heated face.
        Punkt(254) = New Vector2(Punkt(1).x - Putz_Dämmung_dick - KS_Boden_dick - KS_Wand_flanken_dick - KS_Wand_dick + KS_Wand_dick + KS_Wand_flanken_dick + Aussensockel_dick / 2.0, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken / 2.0 - 0.2)
        Punkt(255) = New Vector2(Punkt(63).x + 0.1, -Putz_Aussenwand_dick - Dämmung_dick - Ytong_dick - Max_von_allen_dicken / 2.0 - 0.2)

        'Lage des U-Wertes
        Wirkungslaenge(1) = Max_von_allen_dicken + Putz_Aussenwand_dick + Dämmung_dick
        ' Wirkungslaenge(1) = M + a + d is the full height of the upper strips that U1 crosses, so
        ' 1.0 + 0.05 + 0.05 = 1.1. Wirkungslaenge(2) is the top band's width from the outer face
        ' to M, so a layer sum of 0.3 gives 1.3.
        Wirkungslaenge(2) = Putz_Dämmung_dick + KS_Boden_dick + KS_Wand_flanken_dick + KS_Wand_dick + Max_von_allen_dicken
    End Sub

#End Region '101010

End Class
