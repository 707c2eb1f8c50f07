' Sets the form up for detail variant 1010121 and turns the user's choices into a thermal-bridge
' model of detail 101012 in a new PsiTherm view. Detail_1010121_Setzen prepares the inputs: it
' fixes the calculation-mode options, seeds material selectors 1 to 8 from the material database,
' fills three thickness values per row and requests the matching preview. Detail_1010121_Vorschau
' loads that preview picture from disk. Detail_101012_Bauen later reads the same Auswahl_Material
' selectors, along with the form's Punkt coordinates, RB_* boundary fields, Wirkungslaenge values
' and Beschriftung flag. It then emits heat areas, boundaries, U-value sections, dimension chains,
' texts and flags in a fixed order, shows the view and closes the form.
Option Explicit On

Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyCore
Imports Torvolio.CyCore.Application
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' ########## Randbedingungen definieren ##########

    ' ########## Geometrie definieren ##########

    Private Sub Detail_101012_Bauen()
        ' Builds the whole model in one pass. Every exception below lands in the single Catch, and
        ' nothing there removes what PsiThermObject already holds. A failure part way through
        ' therefore leaves the elements created so far and keeps the form open.
        Try
            Dim Berechnungsart As Int32
            ' The combo's item data is read rather than its list position. This one value later
            ' decides both the CalculationType and whether dimension chains are added.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs before the first Punkt(...) lookup. Moving it below the area code would make
            ' every polygon read Punkt before this call has run.
            Detail_101012_Abmessungen()

            Dim PsiThermDetail As IView = CyCore.Application.ActiveView
            ' Everything created below goes into this object, which is built on top of the
            ' currently active view.
            Dim PsiThermObject As IPsiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(PsiThermDetail, 20)

            ' A Nothing result ends the method silently: no message is shown and Me.Close is never
            ' reached, so the form stays open.
            If PsiThermObject Is Nothing Then Exit Sub
            ' -----------------------
            Dim MA_Estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Selector 2 feeds three variables. The areas at points 1-2-8-5, 6-8-4-9 and 120-123
            ' therefore all get whatever material is chosen in that one row.
            Dim MA_Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim MA_Daemmung_EPS_037_Input As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim MA_Daemmung_Laibung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial

            Dim MA_Fenster As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim MA_Decke_YTONG As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim MA_Mauerwerk_YTONG_WM As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim MA_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim MA_Mauerwerk_YTONG As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim MA_Ring_Anker_WDVS As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial

            ' These two come from the separate Auswahl_Material_unsichtbar array. They are used
            ' only for the polygons 110-113 and 70-71-75-74 further down.
            Dim MA_Mauerwerk_YTONG_WM_EPS037_Rechts_UNSICHTBAR As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim MA_Mauerwerk_YTONG_WM_EPS037_Links_UNSICHTBAR As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(1).AecMaterial
            ' -----------------------
            Dim Fl_Estrich As New Poly2
            ' The order of the AddPoint calls defines the outline, so indices are not always
            ' ascending; here the corners go 5, 6, 9, 3.
            Fl_Estrich.AddPoint(Punkt(5))
            Fl_Estrich.AddPoint(Punkt(6))
            Fl_Estrich.AddPoint(Punkt(9))
            Fl_Estrich.AddPoint(Punkt(3))
            ' Every CreateHeatArea call takes the polygon, a material, a flag, a mesh density and
            ' a second flag. In this method the first flag is True only for the opening area, and
            ' the last flag only for Fl_Fenster.
            PsiThermObject.CreateHeatArea(Fl_Estrich, MA_Estrich, False, eMeshDensity.middle, False)
            '______________________________________
            Dim Fl_Daemmung As New Poly2
            Fl_Daemmung.AddPoint(Punkt(1))
            Fl_Daemmung.AddPoint(Punkt(2))
            Fl_Daemmung.AddPoint(Punkt(8))
            Fl_Daemmung.AddPoint(Punkt(5))
            PsiThermObject.CreateHeatArea(Fl_Daemmung, MA_Daemmung, False, eMeshDensity.coarse, False)
            ' Gets three corners of the area just created. The same helper is called three more
            ' times below, each time with three Punkt entries.
            Daemmung_einfuegen(PsiThermObject, Punkt(1), Punkt(2), Punkt(5))
            '________________________________
            Dim Fl_Wirkungslaenge_Dach As New Poly2
            Fl_Wirkungslaenge_Dach.AddPoint(Punkt(6))
            Fl_Wirkungslaenge_Dach.AddPoint(Punkt(8))
            Fl_Wirkungslaenge_Dach.AddPoint(Punkt(4))
            Fl_Wirkungslaenge_Dach.AddPoint(Punkt(9))
            PsiThermObject.CreateHeatArea(Fl_Wirkungslaenge_Dach, MA_Daemmung_EPS_037_Input, False, eMeshDensity.middle, False)
            '______
            Daemmung_einfuegen(PsiThermObject, Punkt(8), Punkt(4), Punkt(10))
            ' Both calls share Punkt(10). The first also uses corners 8 and 4 of the area at
            ' 6-8-4-9, and the second uses corner 9 plus Punkt(7).
            Daemmung_einfuegen(PsiThermObject, Punkt(7), Punkt(10), Punkt(9))
            '_______________________________________
            Dim Fl_AW_EPS As New Poly2
            Fl_AW_EPS.AddPoint(Punkt(20))
            Fl_AW_EPS.AddPoint(Punkt(21))
            Fl_AW_EPS.AddPoint(Punkt(22))
            Fl_AW_EPS.AddPoint(Punkt(23))
            PsiThermObject.CreateHeatArea(Fl_AW_EPS, MA_Decke_YTONG, False, eMeshDensity.coarse, False)
            '_______________________________________
            Dim Fl_Ring_Anker As New Poly2
            Fl_Ring_Anker.AddPoint(Punkt(30))
            Fl_Ring_Anker.AddPoint(Punkt(31))
            Fl_Ring_Anker.AddPoint(Punkt(32))
            Fl_Ring_Anker.AddPoint(Punkt(33))
            PsiThermObject.CreateHeatArea(Fl_Ring_Anker, MA_Mauerwerk_YTONG_WM, False, eMeshDensity.maximum, False)

            Dim Fl_Mauerwerk_Yton_WM_EPS_037_Links As New Poly2
            Fl_Mauerwerk_Yton_WM_EPS_037_Links.AddPoint(Punkt(40))
            Fl_Mauerwerk_Yton_WM_EPS_037_Links.AddPoint(Punkt(41))
            Fl_Mauerwerk_Yton_WM_EPS_037_Links.AddPoint(Punkt(42))
            Fl_Mauerwerk_Yton_WM_EPS_037_Links.AddPoint(Punkt(43))
            PsiThermObject.CreateHeatArea(Fl_Mauerwerk_Yton_WM_EPS_037_Links, MA_Putz, False, eMeshDensity.coarse, False)
            '________________________
            Dim Fl_Mauerwerk_Yton_WM_EPS_037_Rechts As New Poly2
            Fl_Mauerwerk_Yton_WM_EPS_037_Rechts.AddPoint(Punkt(100))
            Fl_Mauerwerk_Yton_WM_EPS_037_Rechts.AddPoint(Punkt(101))
            Fl_Mauerwerk_Yton_WM_EPS_037_Rechts.AddPoint(Punkt(102))
            Fl_Mauerwerk_Yton_WM_EPS_037_Rechts.AddPoint(Punkt(103))
            PsiThermObject.CreateHeatArea(Fl_Mauerwerk_Yton_WM_EPS_037_Rechts, MA_Fenster, False, eMeshDensity.maximum, False)
            '___________________

            Dim Fl_Mauerwerk_Yton_WM_EPS_037_Verlauf As New Poly2
            Fl_Mauerwerk_Yton_WM_EPS_037_Verlauf.AddPoint(Punkt(140))
            Fl_Mauerwerk_Yton_WM_EPS_037_Verlauf.AddPoint(Punkt(141))
            Fl_Mauerwerk_Yton_WM_EPS_037_Verlauf.AddPoint(Punkt(142))
            Fl_Mauerwerk_Yton_WM_EPS_037_Verlauf.AddPoint(Punkt(143))
            PsiThermObject.CreateHeatArea(Fl_Mauerwerk_Yton_WM_EPS_037_Verlauf, MA_Putz, False, eMeshDensity.coarse, False)
            '______________________________
            Dim Fl_Daemmung_Fenster_Sturz As New Poly2
            Fl_Daemmung_Fenster_Sturz.AddPoint(Punkt(130))
            Fl_Daemmung_Fenster_Sturz.AddPoint(Punkt(131))
            Fl_Daemmung_Fenster_Sturz.AddPoint(Punkt(132))
            Fl_Daemmung_Fenster_Sturz.AddPoint(Punkt(133))
            PsiThermObject.CreateHeatArea(Fl_Daemmung_Fenster_Sturz, MA_Mauerwerk_YTONG_WM, False, eMeshDensity.middle, False)

            Dim Fl_Mauerwerk_Yton_WM_EPS_037_Kuehlwand As New Poly2
            Fl_Mauerwerk_Yton_WM_EPS_037_Kuehlwand.AddPoint(Punkt(120))
            Fl_Mauerwerk_Yton_WM_EPS_037_Kuehlwand.AddPoint(Punkt(121))
            Fl_Mauerwerk_Yton_WM_EPS_037_Kuehlwand.AddPoint(Punkt(122))
            Fl_Mauerwerk_Yton_WM_EPS_037_Kuehlwand.AddPoint(Punkt(123))
            ' The three points passed to Daemmung_einfuegen right after this call (120, 123, 121)
            ' are corners of this outline, given in a different order from how they were added.
            PsiThermObject.CreateHeatArea(Fl_Mauerwerk_Yton_WM_EPS_037_Kuehlwand, MA_Daemmung_Laibung, False, eMeshDensity.coarse, False)
            '_____________
            Daemmung_einfuegen(PsiThermObject, Punkt(120), Punkt(123), Punkt(121))
            '_______________________________
            Dim Fl_Fenster_Aussen_Verlauf As New Poly2
            Fl_Fenster_Aussen_Verlauf.AddPoint(Punkt(110))
            Fl_Fenster_Aussen_Verlauf.AddPoint(Punkt(111))
            Fl_Fenster_Aussen_Verlauf.AddPoint(Punkt(112))
            Fl_Fenster_Aussen_Verlauf.AddPoint(Punkt(113))
            PsiThermObject.CreateHeatArea(Fl_Fenster_Aussen_Verlauf, MA_Mauerwerk_YTONG_WM_EPS037_Rechts_UNSICHTBAR, False, eMeshDensity.coarse, False)

            Dim Fl_Daemmung_Fenster_Laibung_OG_Oben As New Poly2
            ' A six-point outline: indices go 60, 61, then 56 to 59. The inside boundary
            ' RB_Innen_Laibung later follows 60-59-58 of this outline and 65-64-63 of the next
            ' one, so changing these indices moves that boundary too.
            Fl_Daemmung_Fenster_Laibung_OG_Oben.AddPoint(Punkt(60))
            Fl_Daemmung_Fenster_Laibung_OG_Oben.AddPoint(Punkt(61))
            Fl_Daemmung_Fenster_Laibung_OG_Oben.AddPoint(Punkt(56))
            Fl_Daemmung_Fenster_Laibung_OG_Oben.AddPoint(Punkt(57))
            Fl_Daemmung_Fenster_Laibung_OG_Oben.AddPoint(Punkt(58))
            Fl_Daemmung_Fenster_Laibung_OG_Oben.AddPoint(Punkt(59))
            PsiThermObject.CreateHeatArea(Fl_Daemmung_Fenster_Laibung_OG_Oben, MA_Decke_YTONG, False, eMeshDensity.coarse, False)

            Dim Fl_Daemmung_Fenster_Laibung_OG_Unten As New Poly2
            Fl_Daemmung_Fenster_Laibung_OG_Unten.AddPoint(Punkt(62))
            Fl_Daemmung_Fenster_Laibung_OG_Unten.AddPoint(Punkt(63))
            Fl_Daemmung_Fenster_Laibung_OG_Unten.AddPoint(Punkt(64))
            Fl_Daemmung_Fenster_Laibung_OG_Unten.AddPoint(Punkt(65))
            Fl_Daemmung_Fenster_Laibung_OG_Unten.AddPoint(Punkt(66))
            Fl_Daemmung_Fenster_Laibung_OG_Unten.AddPoint(Punkt(67))
            PsiThermObject.CreateHeatArea(Fl_Daemmung_Fenster_Laibung_OG_Unten, MA_Decke_YTONG, False, eMeshDensity.coarse, False)

            Dim Fl_WAW_Estrich_EG As New Poly2
            Fl_WAW_Estrich_EG.AddPoint(Punkt(70))
            Fl_WAW_Estrich_EG.AddPoint(Punkt(71))
            Fl_WAW_Estrich_EG.AddPoint(Punkt(75))
            Fl_WAW_Estrich_EG.AddPoint(Punkt(74))
            PsiThermObject.CreateHeatArea(Fl_WAW_Estrich_EG, MA_Mauerwerk_YTONG_WM_EPS037_Links_UNSICHTBAR, False, eMeshDensity.maximum, False)

            Dim Fl_Mauerwerk_Yton_WM_EPS_037_Aussenbreite As New Poly2
            Fl_Mauerwerk_Yton_WM_EPS_037_Aussenbreite.AddPoint(Punkt(72))
            Fl_Mauerwerk_Yton_WM_EPS_037_Aussenbreite.AddPoint(Punkt(73))
            Fl_Mauerwerk_Yton_WM_EPS_037_Aussenbreite.AddPoint(Punkt(77))
            Fl_Mauerwerk_Yton_WM_EPS_037_Aussenbreite.AddPoint(Punkt(76))
            PsiThermObject.CreateHeatArea(Fl_Mauerwerk_Yton_WM_EPS_037_Aussenbreite, MA_Mauerwerk_YTONG, False, eMeshDensity.maximum, False)
            '__________________________
            Dim Fl_Dach_Decke As New Poly2
            Fl_Dach_Decke.AddPoint(Punkt(80))
            Fl_Dach_Decke.AddPoint(Punkt(81))
            Fl_Dach_Decke.AddPoint(Punkt(84))
            Fl_Dach_Decke.AddPoint(Punkt(85))
            Fl_Dach_Decke.AddPoint(Punkt(86))
            Fl_Dach_Decke.AddPoint(Punkt(87))
            PsiThermObject.CreateHeatArea(Fl_Dach_Decke, MA_Putz, False, eMeshDensity.coarse, False)

            Dim Fl_Mauerwerk As New Poly2
            Fl_Mauerwerk.AddPoint(Punkt(90))
            Fl_Mauerwerk.AddPoint(Punkt(91))
            Fl_Mauerwerk.AddPoint(Punkt(82))
            Fl_Mauerwerk.AddPoint(Punkt(83))
            Fl_Mauerwerk.AddPoint(Punkt(88))
            Fl_Mauerwerk.AddPoint(Punkt(89))
            PsiThermObject.CreateHeatArea(Fl_Mauerwerk, MA_Putz, False, eMeshDensity.coarse, False)

            Dim Fl_Fenster As New Poly2
            Fl_Fenster.AddPoint(Punkt(50))
            Fl_Fenster.AddPoint(Punkt(51))
            Fl_Fenster.AddPoint(Punkt(52))
            Fl_Fenster.AddPoint(Punkt(53))

            ' Fl_Fenster is the only area created with its last flag set to True.
            PsiThermObject.CreateHeatArea(Fl_Fenster, MA_Ring_Anker_WDVS, False, eMeshDensity.coarse, True)
            '______________________________
            Dim Fl_Oeffnung_Aussenluftschiht As New Poly2
            Fl_Oeffnung_Aussenluftschiht.AddPoint(Punkt(150))
            Fl_Oeffnung_Aussenluftschiht.AddPoint(Punkt(151))
            Fl_Oeffnung_Aussenluftschiht.AddPoint(Punkt(152))
            Fl_Oeffnung_Aussenluftschiht.AddPoint(Punkt(153))

            ' The opening material comes from selector 0. The loop in Detail_1010121_Setzen starts
            ' at 1 and never initializes this row, so it keeps whatever the selector held before.
            Dim MA_Oeffnung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial

            ' The only area created with the first flag set to True, and it uses maximum mesh
            ' density.
            PsiThermObject.CreateHeatArea(Fl_Oeffnung_Aussenluftschiht, MA_Oeffnung, True, eMeshDensity.maximum, False)

            ' ########## Randbedingungen erzeugen ##########
            Dim RB_Aussen As New Poly2
            ' The outside boundary is one six-point polyline. It reuses corners of Fl_Mauerwerk
            ' (82, 91, 90), Fl_Dach_Decke (85, 84) and the 40-43 area (42), so it runs along
            ' points that already exist in the model.
            RB_Aussen.AddPoint(Punkt(82))
            RB_Aussen.AddPoint(Punkt(91))
            RB_Aussen.AddPoint(Punkt(90))
            RB_Aussen.AddPoint(Punkt(85))
            RB_Aussen.AddPoint(Punkt(84))
            RB_Aussen.AddPoint(Punkt(42))
            ' Colour, text and four parameters for each boundary come from the form's RB_* fields.
            ' All four inside polylines below reuse the same RB_Innen_2_* set, so changing that
            ' one set changes every inside segment.
            PsiThermObject.CreateHeatBoundary(BoundaryType.outside, RB_Aussen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim RB_Innen As New Poly2
            ' The inside segments meet at shared points: 23-1, then 1-3, then 103-60, then
            ' 60-59-58-65-64-63. Punkt(1) and Punkt(60) each join two segments.
            RB_Innen.AddPoint(Punkt(23))
            RB_Innen.AddPoint(Punkt(1))
            PsiThermObject.CreateHeatBoundary(BoundaryType.inside, RB_Innen, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_Innen_Estrich As New Poly2
            RB_Innen_Estrich.AddPoint(Punkt(1))
            RB_Innen_Estrich.AddPoint(Punkt(3))
            PsiThermObject.CreateHeatBoundary(BoundaryType.inside, RB_Innen_Estrich, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_Innen_Sturz As New Poly2
            RB_Innen_Sturz.AddPoint(Punkt(103))
            RB_Innen_Sturz.AddPoint(Punkt(60))
            PsiThermObject.CreateHeatBoundary(BoundaryType.inside, RB_Innen_Sturz, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_Innen_Laibung As New Poly2
            RB_Innen_Laibung.AddPoint(Punkt(60))
            RB_Innen_Laibung.AddPoint(Punkt(59))
            RB_Innen_Laibung.AddPoint(Punkt(58))
            RB_Innen_Laibung.AddPoint(Punkt(65))
            RB_Innen_Laibung.AddPoint(Punkt(64))
            RB_Innen_Laibung.AddPoint(Punkt(63))
            PsiThermObject.CreateHeatBoundary(BoundaryType.inside, RB_Innen_Laibung, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' ########## Wirkungslinie definieren ##########
            ' U für links erzeugen

            Dim P1_WL = Punkt(200)
            Dim P2_WL = Punkt(201)
            ' Each U section gets two points, a label and a length from Wirkungslaenge. Indices 1
            ' to 3 pair with labels U1 to U3, and the trailing argument is 1 for all three.
            PsiThermObject.CreateUValueSection(P1_WL, P2_WL, "U1", Wirkungslaenge(1), 1)

            ' U für rechts erzeugen

            Dim P1_WL2 = Punkt(202)
            Dim P2_WL2 = Punkt(203)
            PsiThermObject.CreateUValueSection(P1_WL2, P2_WL2, "U2", Wirkungslaenge(2), 1)

            Dim P1_WL3 = Punkt(204)
            Dim P2_WL3 = Punkt(205)
            PsiThermObject.CreateUValueSection(P1_WL3, P2_WL3, "U3", Wirkungslaenge(3), 1)

            ' ########## Berechnungsgegenstand definieren ##########
            Select Case Berechnungsart
                ' There is no Case Else, so a Berechnungsart outside 0 to 2 leaves CalculationType
                ' at whatever the new object started with.
                Case 0, 1

                    PsiThermObject.CalculationType = eCalculationType.Isothermal
                Case 2
                    PsiThermObject.CalculationType = eCalculationType.Comparative
            End Select
            ' ########## Massketten definieren ##########
            If Berechnungsart = 0 Or Berechnungsart = 1 Then ' Isotherm
                ' Chains are drawn only for modes 0 and 1, each at offset -0.3. The label AAW2 is
                ' used for both the second and the fourth chain.
                Masskette_einfuegen(PsiThermObject, Punkt(220), Punkt(221), -0.3, "AAW1")
                Masskette_einfuegen(PsiThermObject, Punkt(222), Punkt(223), -0.3, "AAW2")
                Masskette_einfuegen(PsiThermObject, Punkt(224), Punkt(225), -0.3, "AW")
                Masskette_einfuegen(PsiThermObject, Punkt(226), Punkt(227), -0.3, "AAW2")

            End If

            ' ########## Texte einfügen ##########
            Text_einfuegen(PsiThermObject, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            ' Punkt(210) and Punkt(211) both get the Text_Beheizt resource, and Punkt(212) gets
            ' the detail's name resource. All three are centred.
            Text_einfuegen(PsiThermObject, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(PsiThermObject, Punkt(212), My.Resources.Name_Auswahl_101_012, HAlignment.Center)

            ' ########## Beschriftung einfügen ##########
            If Beschriftung Then
                ' Flags are added only when Beschriftung is True. Each flag takes a start point
                ' and an end point; the first three use style "SN" and the rest use "WO".
                Fahne_einfuegen(PsiThermObject, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(PsiThermObject, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(PsiThermObject, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(PsiThermObject, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiThermObject, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(PsiThermObject, Punkt(250), Punkt(251), "6", "WO")
                ' Flag "8" is created before flag "7", so "8" sits at points 252-253 and "7" at
                ' 254-255. The strings are captions, not a sequence.
                Fahne_einfuegen(PsiThermObject, Punkt(252), Punkt(253), "8", "WO")
                Fahne_einfuegen(PsiThermObject, Punkt(254), Punkt(255), "7", "WO")
            End If

            ' Runs after every element exists, so the zoom covers all of them. The view's parent
            ' is then activated as an MDI child.
            PsiThermObject.ZoomAll()
            ' ########## Fenster anzeigen ##########
            CyCore.Application.OnMdiChildActivate(PsiThermObject.ParentView)


            ' The form closes only after a complete build. On an exception the Catch runs instead
            ' and the form stays open.
            Me.Close()
        Catch ex As Exception
            ' Shows only the exception's message text, without its type or stack trace.
            MsgBox(ex.Message)
        End Try



    End Sub

    ''' <summary>
    ''' Prepares the form for variant 1010121. The local Berechnungsart here is not a calculation
    ''' mode: it is the count passed to the activation helpers and the upper bound of the selector
    ''' loop, unlike the variable of the same name in Detail_101012_Bauen.
    ''' </summary>
    Private Sub Detail_1010121_Setzen()
        Dim Berechnungsart As Integer
        ' Eleven slots, 0 to 10. Only slots 1 to 8 are filled, and only those are read by the
        ' loop.
        Dim Material As IAECMaterial() = New Torvolio.CaltaRa.Materials.IAECMaterial(10) {}

        Berechungsart_Setzen(2, False, False, False, True, False, False)
        '####################################
        Berechnungsart = 8

        ' The value 8 goes to both activation helpers and bounds the loop. Raising it without
        ' filling Material(9) onward would pass an empty slot to InitMaterialSelector.
        Materialauswahl_aktivieren(Berechnungsart)
        Materialdicke_aktivieren(Berechnungsart)
        '##############################
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Materials are looked up by name. Two pairs of slots repeat a material: 4 and 6 both use
        ' Material_Putz, and 5 and 7 both use Material_Mauerwerk_YTONG_WM.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        ' Seeds selectors 1 to 8 from the matching Material slots. Selector 0 is left unchanged.
        For i = 1 To Berechnungsart
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next
        '___________________________________________________________________________
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' For rows 1 to 7, the first value in each call lies between the other two; for example,
        ' row 5 sets 0.3 with 0.24 and 0.6. Row 8 gets zero in all three places.
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.3, 0.24, 0.6)
        Materialdicke_8_setzen(0, 0, 0)
        ' Requests the preview with 1010121, the same number used in this method's name and in
        ' Detail_1010121_Vorschau.
        Vorlage_Vorschau(1010121)

    End Sub
    '___________________________________________________________________________
    Private Sub Detail_1010121_Vorschau()
        ' The path is built from the application folder using backslashes, and each backslash is
        ' then swapped for the platform's separator character. Image.FromFile throws if the file
        ' is missing, and this method has no handler for that.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101012-unbeheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub



End Class
