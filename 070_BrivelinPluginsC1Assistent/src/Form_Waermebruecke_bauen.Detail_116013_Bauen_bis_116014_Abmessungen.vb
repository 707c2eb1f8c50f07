' Builds a two-dimensional thermal-bridge model in a PsiTherm detail view from a table of points
' and the materials picked on the form, and prepares the form inputs and point table for detail
' 116014. Detail_116014_Setzen fills the material selectors and thickness fields.
' Detail_116014_Abmessungen turns the entered thicknesses into coordinates in the shared Punkt
' array and two lengths in the shared Wirkungslaenge array. Detail_116013_Bauen first fills those
' arrays through its own dimension step. It then reads them to create heat areas, boundaries,
' U-value sections, dimension chains, texts and labels, and finally zooms, activates the view and
' closes the form. The dimension step must run before any point is read, because every geometry
' call indexes into Punkt.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyCore
Imports Brivelin.PlugIns
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '=== Materialauswahl ================================================================
    '=== Randbedingung =================================================================
    '=== Punktedefinition ==============================================================
    '=== Wirkungslänge =================================================================
    Private Sub Detail_116013_Bauen()
        ' The whole build runs in one Try. Any exception shows its message and stack trace and
        ' skips Close, so the form stays open. Areas already added to the detail view before the
        ' failure remain in it.
        Try
            ' Rechenart is the item data of the selected list entry, not its position, so
            ' reordering the list keeps its meaning as long as each entry keeps its data. It is
            ' read twice below: once for the calculation type and once to decide whether dimension
            ' chains are drawn.
            Dim Rechenart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Called before any Punkt or Wirkungslaenge lookup, so whatever it stores in those
            ' shared arrays is what every polygon, boundary and U-value section below uses.
            Call Detail_116013_Abmessungen()

            Dim view As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView()
            ' A new detail view is created on the currently active view. If that returns Nothing,
            ' the method leaves before adding any geometry and before Close, so the user's entries
            ' stay on the open form.
            Dim DetailView As IPsiDetailElement = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20.0)
            If DetailView Is Nothing Then Exit Sub


            ' All materials are read once, up front, from the selector controls by index. The
            ' shapes below refer only to these local variables, so a selector change after this
            ' point has no effect on this build.
            Dim AECMaterial_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial

            ' Selector 2 feeds three variables (masonry and both ceiling layers), so those always
            ' carry one and the same material.
            Dim AECMaterial_Mauerwerk As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim AECMaterial_Decke_untere_Lage As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim AECMaterial_Decke_obere_Lage As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim AECMaterial_Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial()
            Dim AECMaterial_Daemmung_Fuge As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial()

            Dim AECMaterial_Stahlbeton_Fuge As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim AECMaterial_Stahlbeton_obere_Lage As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim AECMaterial_Stahlbeton_untere_Lage As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim AECMaterial_Mauerwerk_Multipor_WA As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim AECMaterial_Mauerwerk_Multipor_WI As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim AECMaterial_Estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            ' This is the only material taken from the hidden selector list rather than the
            ' visible one.
            Dim AECMaterial_Daemmung_Fuge_transparent As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial

            '=== Putz unten ==============================================================================================================
            Dim Putz_1 As New Poly2
            ' A Poly2 outline is built by adding corners in sequence. The order defines the edges,
            ' so swapping two AddPoint calls changes which corners are joined.
            Call Putz_1.AddPoint(Punkt(5))
            Call Putz_1.AddPoint(Punkt(6))
            Call Putz_1.AddPoint(Punkt(9))
            Call Putz_1.AddPoint(Punkt(3))
            ' Filled with the material from selector 1 at normal mesh density.
            Call DetailView.CreateHeatArea(Putz_1, AECMaterial_Putz, False, eMeshDensity.eNormal, False)
            '===========================================================================================================================
            '=== Mauerwerk oben ========================================================================================================
            Dim Mauerwerk_1 As New Poly2
            Call Mauerwerk_1.AddPoint(Punkt(1))
            Call Mauerwerk_1.AddPoint(Punkt(2))
            Call Mauerwerk_1.AddPoint(Punkt(8))
            Call Mauerwerk_1.AddPoint(Punkt(5))
            ' Filled with selector 2 at very low mesh density.
            Call DetailView.CreateHeatArea(Mauerwerk_1, AECMaterial_Mauerwerk, False, eMeshDensity.eVeryLow, False)
            ' Called right after the area it belongs to, with points 1, 2 and 5, which Mauerwerk_1
            ' also uses as corners.
            Call Daemmung_einfuegen(DetailView, Punkt(1), Punkt(2), Punkt(5))
            '===========================================================================================================================
            '=== Decke =================================================================================================================
            Dim Decke_1 As New Poly2
            Call Decke_1.AddPoint(Punkt(6))
            Call Decke_1.AddPoint(Punkt(8))
            Call Decke_1.AddPoint(Punkt(4))
            Call Decke_1.AddPoint(Punkt(9))
            ' Uses AECMaterial_Decke_untere_Lage, which is selector 2, the same material as
            ' Mauerwerk_1.
            Call DetailView.CreateHeatArea(Decke_1, AECMaterial_Decke_untere_Lage, False, eMeshDensity.eNormal, False)
            Call Daemmung_einfuegen(DetailView, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(DetailView, Punkt(7), Punkt(10), Punkt(9))
            '===========================================================================================================================
            '=== Stahlbeton oben =======================================================================================================
            Dim Stahlbeton_1 As New Poly2
            Call Stahlbeton_1.AddPoint(Punkt(100))
            Call Stahlbeton_1.AddPoint(Punkt(101))
            Call Stahlbeton_1.AddPoint(Punkt(102))
            Call Stahlbeton_1.AddPoint(Punkt(103))
            ' Filled with the material from selector 3 at high mesh density.
            Call DetailView.CreateHeatArea(Stahlbeton_1, AECMaterial_Daemmung, False, eMeshDensity.eHigh, False)
            '===========================================================================================================================
            '=== Stahlbeton unten ======================================================================================================
            Dim Stahlbeton_2 As New Poly2
            Call Stahlbeton_2.AddPoint(Punkt(20))
            Call Stahlbeton_2.AddPoint(Punkt(21))
            Call Stahlbeton_2.AddPoint(Punkt(22))
            Call Stahlbeton_2.AddPoint(Punkt(23))
            ' Selector 5 material at high mesh density.
            Call DetailView.CreateHeatArea(Stahlbeton_2, AECMaterial_Stahlbeton_Fuge, False, eMeshDensity.eHigh, False)
            '===========================================================================================================================
            Dim Stahlbeton_3 As New Poly2
            Call Stahlbeton_3.AddPoint(Punkt(40))
            Call Stahlbeton_3.AddPoint(Punkt(41))
            Call Stahlbeton_3.AddPoint(Punkt(42))
            Call Stahlbeton_3.AddPoint(Punkt(43))
            ' Same selector 5 material as Stahlbeton_2, but at normal mesh density.
            Call DetailView.CreateHeatArea(Stahlbeton_3, AECMaterial_Stahlbeton_Fuge, False, eMeshDensity.eNormal, False)
            '===========================================================================================================================
            Dim Stahlbeton_4 As New Poly2
            Call Stahlbeton_4.AddPoint(Punkt(30))
            Call Stahlbeton_4.AddPoint(Punkt(31))
            Call Stahlbeton_4.AddPoint(Punkt(32))
            Call Stahlbeton_4.AddPoint(Punkt(33))
            ' Selector 6 material at very low mesh density.
            Call DetailView.CreateHeatArea(Stahlbeton_4, AECMaterial_Stahlbeton_obere_Lage, False, eMeshDensity.eVeryLow, False)
            '=== Mauerwerk innen =======================================================================================================
            Dim Mauerwerk_3 As New Poly2
            Call Mauerwerk_3.AddPoint(Punkt(50))
            Call Mauerwerk_3.AddPoint(Punkt(51))
            Call Mauerwerk_3.AddPoint(Punkt(52))
            Call Mauerwerk_3.AddPoint(Punkt(53))
            ' Selector 2 again, via AECMaterial_Decke_untere_Lage. The following call reuses
            ' corners 50, 53 and 51 of this area.
            Call DetailView.CreateHeatArea(Mauerwerk_3, AECMaterial_Decke_untere_Lage, False, eMeshDensity.eNormal, False)
            Call Daemmung_einfuegen(DetailView, Punkt(50), Punkt(53), Punkt(51))
            '===========================================================================================================================
            '=== Putz innen ============================================================================================================
            Dim Putz_2 As New Poly2
            ' This outline has six corners, 60 to 65, while most areas here use four.
            Call Putz_2.AddPoint(Punkt(60))
            Call Putz_2.AddPoint(Punkt(61))
            Call Putz_2.AddPoint(Punkt(62))
            Call Putz_2.AddPoint(Punkt(63))
            Call Putz_2.AddPoint(Punkt(64))
            Call Putz_2.AddPoint(Punkt(65))
            ' Selector 4 material at very low mesh density.
            Call DetailView.CreateHeatArea(Putz_2, AECMaterial_Daemmung_Fuge, False, eMeshDensity.eVeryLow, False)
            '===========================================================================================================================
            '=== Gipskarton unten ======================================================================================================
            Dim Gipskarton_1 As New Poly2
            Call Gipskarton_1.AddPoint(Punkt(80))
            Call Gipskarton_1.AddPoint(Punkt(81))
            Call Gipskarton_1.AddPoint(Punkt(82))
            Call Gipskarton_1.AddPoint(Punkt(83))
            ' Selector 8 material at very low mesh density.
            Call DetailView.CreateHeatArea(Gipskarton_1, AECMaterial_Mauerwerk_Multipor_WA, False, eMeshDensity.eVeryLow, False)
            '===========================================================================================================================
            '=== Mauerwerk außen =======================================================================================================
            Dim Mauerwerk_2 As New Poly2
            Call Mauerwerk_2.AddPoint(Punkt(70))
            Call Mauerwerk_2.AddPoint(Punkt(71))
            Call Mauerwerk_2.AddPoint(Punkt(72))
            Call Mauerwerk_2.AddPoint(Punkt(73))
            ' The only area filled with the hidden selector's material.
            Call DetailView.CreateHeatArea(Mauerwerk_2, AECMaterial_Daemmung_Fuge_transparent, False, eMeshDensity.eNormal, False)
            '===========================================================================================================================
            '=== Daemmung außen ========================================================================================================
            Dim Daemmung_2 As New Poly2
            ' Another six-corner outline, 90 to 95.
            Call Daemmung_2.AddPoint(Punkt(90))
            Call Daemmung_2.AddPoint(Punkt(91))
            Call Daemmung_2.AddPoint(Punkt(92))
            Call Daemmung_2.AddPoint(Punkt(93))
            Call Daemmung_2.AddPoint(Punkt(94))
            Call Daemmung_2.AddPoint(Punkt(95))
            ' Selector 9 material. The call below reuses three of these corners (95, 90, 91).
            Call DetailView.CreateHeatArea(Daemmung_2, AECMaterial_Mauerwerk_Multipor_WI, False, eMeshDensity.eNormal, False)
            Call Daemmung_einfuegen(DetailView, Punkt(95), Punkt(90), Punkt(91))
            '===========================================================================================================================

           
            '=== Estrich ======================================================================================================
            Dim Estrich_1 As New Poly2
            Call Estrich_1.AddPoint(Punkt(180))
            Call Estrich_1.AddPoint(Punkt(181))
            Call Estrich_1.AddPoint(Punkt(182))
            Call Estrich_1.AddPoint(Punkt(183))
            ' Selector 7 material at normal mesh density.
            Call DetailView.CreateHeatArea(Estrich_1, AECMaterial_Stahlbeton_untere_Lage, False, eMeshDensity.eNormal, False)
            ' This is the only Daemmung_einfuegen call given four points rather than three.
            Call Daemmung_einfuegen(DetailView, Punkt(180), Punkt(181), Punkt(183), Punkt(182))
            '===========================================================================================================================

            '=== Gipskarton ======================================================================================================
            Dim Gipskarton_2 As New Poly2
            Call Gipskarton_2.AddPoint(Punkt(190))
            Call Gipskarton_2.AddPoint(Punkt(191))
            Call Gipskarton_2.AddPoint(Punkt(192))
            Call Gipskarton_2.AddPoint(Punkt(193))
            ' Selector 4 material, the same one used by Putz_2 and Daemmung_3.
            Call DetailView.CreateHeatArea(Gipskarton_2, AECMaterial_Daemmung_Fuge, False, eMeshDensity.eVeryLow, False)
            '===========================================================================================================================

            '=== Mauerwerk unten ======================================================================================================
            Dim Mauerwerk_5 As New Poly2
            Call Mauerwerk_5.AddPoint(Punkt(110))
            Call Mauerwerk_5.AddPoint(Punkt(111))
            Call Mauerwerk_5.AddPoint(Punkt(112))
            Call Mauerwerk_5.AddPoint(Punkt(113))
            ' Selector 2 material. Corners 110, 113 and 111 are passed on to the insulation
            ' helper.
            Call DetailView.CreateHeatArea(Mauerwerk_5, AECMaterial_Decke_untere_Lage, False, eMeshDensity.eNormal, False)
            Call Daemmung_einfuegen(DetailView, Punkt(110), Punkt(113), Punkt(111))
            '===========================================================================================================================

            '=== Kragplatte innen ======================================================================================================
            Dim Beton_3 As New Poly2
            Call Beton_3.AddPoint(Punkt(120))
            Call Beton_3.AddPoint(Punkt(121))
            Call Beton_3.AddPoint(Punkt(122))
            Call Beton_3.AddPoint(Punkt(123))
            ' Selector 5 material, shared with Stahlbeton_2, Stahlbeton_3 and Putz_3.
            Call DetailView.CreateHeatArea(Beton_3, AECMaterial_Stahlbeton_Fuge, False, eMeshDensity.eNormal, False)
            '===========================================================================================================================

            '=== Mauerwerk Übergang ======================================================================================================
            Dim MauerwerkUE_1 As New Poly2
            Call MauerwerkUE_1.AddPoint(Punkt(130))
            Call MauerwerkUE_1.AddPoint(Punkt(131))
            Call MauerwerkUE_1.AddPoint(Punkt(132))
            Call MauerwerkUE_1.AddPoint(Punkt(133))
            ' Selector 6 material, shared with Stahlbeton_4 and MauerwerkUE_2.
            Call DetailView.CreateHeatArea(MauerwerkUE_1, AECMaterial_Stahlbeton_obere_Lage, False, eMeshDensity.eVeryLow, False)
            '===========================================================================================================================

            '=== Daemmung oben ======================================================================================================
            Dim Daemmung_3 As New Poly2
            Call Daemmung_3.AddPoint(Punkt(150))
            Call Daemmung_3.AddPoint(Punkt(151))
            Call Daemmung_3.AddPoint(Punkt(152))
            Call Daemmung_3.AddPoint(Punkt(153))
            ' Selector 4 material at very low mesh density.
            Call DetailView.CreateHeatArea(Daemmung_3, AECMaterial_Daemmung_Fuge, False, eMeshDensity.eVeryLow, False)
            '===========================================================================================================================

            '=== Putz oben ======================================================================================================
            Dim Putz_3 As New Poly2
            Call Putz_3.AddPoint(Punkt(160))
            Call Putz_3.AddPoint(Punkt(161))
            Call Putz_3.AddPoint(Punkt(162))
            Call Putz_3.AddPoint(Punkt(163))
            ' Selector 5 material at high mesh density.
            Call DetailView.CreateHeatArea(Putz_3, AECMaterial_Stahlbeton_Fuge, False, eMeshDensity.eHigh, False)
            '===========================================================================================================================

            '=== Mauerwerk Übergang oben ======================================================================================================
            Dim MauerwerkUE_2 As New Poly2
            Call MauerwerkUE_2.AddPoint(Punkt(170))
            Call MauerwerkUE_2.AddPoint(Punkt(171))
            Call MauerwerkUE_2.AddPoint(Punkt(172))
            Call MauerwerkUE_2.AddPoint(Punkt(173))
            ' Selector 6 material at very low mesh density.
            Call DetailView.CreateHeatArea(MauerwerkUE_2, AECMaterial_Stahlbeton_obere_Lage, False, eMeshDensity.eVeryLow, False)
            '===========================================================================================================================

            '=== Randbedingung außen ==========================================================================================
            Dim AR_Seite_1 As New Poly2
            ' Boundaries are open polylines, not closed areas. AR_Seite_2 starts at Punkt(32),
            ' where AR_Seite_1 ends, so the outside boundary runs as one chain 171 → 32 → 93 → 92
            ' → 91. Each piece carries its own RB_Aussen settings.
            Call AR_Seite_1.AddPoint(Punkt(171))
            Call AR_Seite_1.AddPoint(Punkt(32))
            Call DetailView.CreateHeatBoundary(BoundaryType.Outside, AR_Seite_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            Dim AR_Seite_2 As New Poly2
            Call AR_Seite_2.AddPoint(Punkt(32))
            Call AR_Seite_2.AddPoint(Punkt(93))
            Call AR_Seite_2.AddPoint(Punkt(92))
            Call AR_Seite_2.AddPoint(Punkt(91))
            Call DetailView.CreateHeatBoundary(BoundaryType.Outside, AR_Seite_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)
            '==================================================================================================================

            '=== Randbedingung innen =========================================================================================
            Dim IR_Seite_1 As New Poly2
            ' IR_Seite_1 and IR_Seite_2 both start at Punkt(1) and branch from there, each with
            ' its own set of inside settings.
            Call IR_Seite_1.AddPoint(Punkt(1))
            Call IR_Seite_1.AddPoint(Punkt(192))
            Call IR_Seite_1.AddPoint(Punkt(193))
            Call DetailView.CreateHeatBoundary(BoundaryType.Inside, IR_Seite_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            Dim IR_Seite_2 As New Poly2
            Call IR_Seite_2.AddPoint(Punkt(1))
            Call IR_Seite_2.AddPoint(Punkt(3))
            Call DetailView.CreateHeatBoundary(BoundaryType.Inside, IR_Seite_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim IR_Seite_3 As New Poly2
            ' IR_Seite_3 reuses the RB_Innen_2 settings, so it always has the same colour, text
            ' and values as IR_Seite_2. Changing those fields changes both boundaries.
            Call IR_Seite_3.AddPoint(Punkt(150))
            Call IR_Seite_3.AddPoint(Punkt(153))
            Call IR_Seite_3.AddPoint(Punkt(103))
            Call DetailView.CreateHeatBoundary(BoundaryType.Inside, IR_Seite_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            '=================================================================================================================

            '=== Vergleichsmaterial =====================================================================================================
            Dim U_Wert_Seite_1_Start As Vector2 = Punkt(200)
            Dim U_Wert_Seite_1_Ende As Vector2 = Punkt(201)
            Call DetailView.CreateUValueSection(U_Wert_Seite_1_Start, U_Wert_Seite_1_Ende, "U1", Wirkungslaenge(1), 1.0)
            Dim U_Wert_Seite_2_Start As Vector2 = Punkt(202)
            Dim U_Wert_Seite_2_Ende As Vector2 = Punkt(203)
            Call DetailView.CreateUValueSection(U_Wert_Seite_2_Start, U_Wert_Seite_2_Ende, "U2", Wirkungslaenge(2), 1.0)
            '===========================================================================================================================

            '===Berechnungsart bestimmen=================================================================================================
            Select Case Rechenart
                Case 0, 1
                    DetailView.CalculationType = eCalculationType.eNormUCalculation
                Case 2
                    DetailView.CalculationType = eCalculationType.eCorrectSimplifiedUPsiCalculation
                Case Else
            End Select
            '=====================================================================================================================
            '=== Masskette =============================================================
            If Rechenart = 0 Or Rechenart = 1 Then
                Call Masskette_einfuegen(DetailView, Punkt(220), Punkt(221), -0.3, "AAW") 'unten
                Call Masskette_einfuegen(DetailView, Punkt(222), Punkt(223), -0.3, "AD") 'unten
            End If
            '===========================================================================
            '=== Text ============================================================================================================================
            Call Text_einfuegen(DetailView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.eCenter)
            Call Text_einfuegen(DetailView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.eCenter)
            Call Text_einfuegen(DetailView, Punkt(212), My.Resources.Name_Auswahl_116_013, HAlignment.eCenter)

            '=== Fahne einfügen =============================================================================================================
            If Beschriftung = True Then
                Call Fahne_einfuegen(DetailView, Punkt(240), Punkt(241), "1", "SN")
                Call Fahne_einfuegen(DetailView, Punkt(242), Punkt(243), "2", "SN")
                Call Fahne_einfuegen(DetailView, Punkt(244), Punkt(245), "3", "SN")
                Call Fahne_einfuegen(DetailView, Punkt(246), Punkt(247), "4", "WO")
                Call Fahne_einfuegen(DetailView, Punkt(248), Punkt(249), "5", "WO")
                Call Fahne_einfuegen(DetailView, Punkt(250), Punkt(251), "6", "WO")
            End If
            '=== Form Zoomen und Activieren ===========================
            Call DetailView.ZoomAll()
            Call Torvolio.CyCore.Application.OnMdiChildActivate(DetailView.ParentView)
            Call Close()
        Catch ex As Exception
            ' The stack trace is appended to the message in the same dialog.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the form for detail 116014. Materialauswahl has slots 0 to 10, but only 1 to 7 are
    ''' filled and passed on. Slot 0 and slots 8 to 10 stay Nothing and are never used here.
    ''' </summary>
    Private Sub Detail_116014_Setzen()
        Dim Anzahl_Materialien As Integer
        Dim Materialauswahl(10) As IAECMaterial

        ' Passes 1 and six False flags to the calculation-type setup for this detail.
        Call Berechungsart_Setzen(1, False, False, False, False, False, False)
        ' This one count drives how many selectors are activated, how many thickness fields are
        ' activated, and the range of the initialisation loop. Changing it changes all three
        ' together.
        Anzahl_Materialien = 7
        Call Materialauswahl_aktivieren(Anzahl_Materialien)
        Call Materialdicke_aktivieren(Anzahl_Materialien)

        '== Materialauswahl =================================================================
        Materialauswahl(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz) 'Putz
        Materialauswahl(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM) 'Mauerwerk
        Materialauswahl(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz) 'Decke
        Materialauswahl(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz) 'Decke
        Materialauswahl(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI) 'Stahlbeton
        Materialauswahl(6) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG) 'Estrich
        Materialauswahl(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA) 'Dämmung
        '====================================================================================

        For i As Integer = 1 To Anzahl_Materialien
            ' Selector i is initialised with slot i, so the index order above is the selector
            ' order on the form.
            Call Auswahl_Material(i).InitMaterialSelector(Materialauswahl(i))
        Next
        '== Materialdicke: Mauerwerk Decke WDVS Putz Stahlbeton Dämmung Fuge =====================================
        Call Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_2_setzen(0.3, 0.175, 0.6)
        Call Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_5_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_6_setzen(0.2, 0.15, 0.3)
        Call Materialdicke_7_setzen(0.1, 0.05, 0.3)
        '============================================================================================================

        Call Vorlage_Vorschau(116014)

    End Sub
    Private Sub Detail_116014_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator, so
        ' the same string works where the separator is '/'. Image.FromFile throws if the file is
        ' absent or not an image, and GDI+ keeps the file locked while the image is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116014.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Reads seven thickness fields and turns them into the coordinates in Punkt and the two
    ''' lengths in Wirkungslaenge. There is no Try here, so a conversion error reaches the caller.
    ''' </summary>
    Private Sub Detail_116014_Abmessungen()
        '=== Werte einlesen =================================================================
        Dim Dicke_Putz_unten As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_Mauerwerk As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_Putz_Decke As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_Putz_unten_1 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_Stahlbeton_2 As Double = CSng(Dicke_Material_5.Text)
        Dim Dicke_Stahlbeton_1 As Double = CSng(Dicke_Material_6.Text)
        Dim Dicke_Daemmung_der_Fuge As Double = CSng(Dicke_Material_7.Text)
        '=====================================================================================

        Dim zusatz_kragplatte As Double = 0.07
        Dim zusatz_daemmung As Double = 0.08
        Dim zusatz_sb As Double = 0.07
        Dim zusatz_gi As Double = 0.03
        Dim x_zusatz As Double

        ' x_zusatz is three times the sum of the first three thicknesses, but never below 1.0. For
        ' example, 0.01 + 0.3 + 0.015 = 0.325, and ×3 = 0.975, so it becomes 1.0. With masonry 0.6
        ' the sum is 0.625, giving 1.875. It sets the free lengths: the x of points 1, 2, 51, 52,
        ' 70, 73 and 151 to 162, and the lower y of 4, 5, 12, 13, 32 and 33.
        If (Dicke_Putz_unten + Dicke_Mauerwerk + Dicke_Putz_Decke) * 3 > 1 Then
            x_zusatz = (Dicke_Putz_unten + Dicke_Mauerwerk + Dicke_Putz_Decke) * 3
        Else
            x_zusatz = 1.0

        End If

        '=== Punkte definieren ==============================================================================
        ReDim Punkt(300)
        '=== Wirkungslänge Definieren ==========================================================================
        ReDim Wirkungslaenge(2)

        ' The origin. Its x is used later as the reference for the left-hand label points.
        Punkt(0) = New Vector2(0.0, 0.0)
        '=== Punkte definieren ===============================================================================
        Punkt(1) = New Vector2(0.0 + x_zusatz, 0.0)
        Punkt(2) = New Vector2(0.0 + x_zusatz, 0.0 + Dicke_Putz_unten)
        Punkt(3) = New Vector2(0.0 - Dicke_Putz_unten, 0.0 + Dicke_Putz_unten)
        Punkt(4) = New Vector2(0.0 - Dicke_Putz_unten, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz)
        Punkt(5) = New Vector2(0.0, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz)
        ''=== Punkte Stahlbetonwand =========================================================================
        Punkt(10) = New Vector2(0.0 - Dicke_Putz_unten, 0.0 + Dicke_Putz_unten)
        Punkt(11) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk, 0.0 + Dicke_Putz_unten)
        Punkt(12) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz)
        Punkt(13) = New Vector2(0.0 - Dicke_Putz_unten, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz)
        ''=====================================================================================================
        Punkt(30) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(31) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk - Dicke_Putz_Decke, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(32) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk - Dicke_Putz_Decke, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz)
        Punkt(33) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz)
        '== Mauerwerk unten =============================================================================== 
        Punkt(50) = New Vector2(0.0 - Dicke_Putz_unten - zusatz_kragplatte, 0.0 + Dicke_Putz_unten)
        Punkt(51) = New Vector2(0.0 + x_zusatz, 0.0 + Dicke_Putz_unten)
        Punkt(52) = New Vector2(0.0 + x_zusatz, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(53) = New Vector2(0.0 - Dicke_Putz_unten - zusatz_kragplatte, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        '== Putz innen ==============================================================================
        Punkt(60) = New Vector2(0.0 - Dicke_Putz_unten - zusatz_kragplatte, 0.0 + Dicke_Putz_unten)
        Punkt(61) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi, 0.0 + Dicke_Putz_unten)
        Punkt(62) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(63) = New Vector2(0.0 - Dicke_Putz_unten - zusatz_kragplatte, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        '== Gipskarton unten ==============================================================================
        Punkt(70) = New Vector2(0.0 + x_zusatz, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(71) = New Vector2(0.0 + x_zusatz - 0.2, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(72) = New Vector2(0.0 + x_zusatz - 0.2, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(73) = New Vector2(0.0 + x_zusatz, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(80) = New Vector2(0.0 + x_zusatz - 0.2 - zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(81) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi + zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(82) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi + zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(83) = New Vector2(0.0 + x_zusatz - 0.2 - zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        ''== Daemmung unten ==============================================================================
        Punkt(90) = New Vector2(0.0 + x_zusatz - 0.2, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(91) = New Vector2(0.0 + x_zusatz - 0.2 - zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(92) = New Vector2(0.0 + x_zusatz - 0.2 - zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(93) = New Vector2(0.0 + x_zusatz - 0.2, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        '== Gipskarton unten ================================================================
        Punkt(100) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi + zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(101) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1)
        Punkt(102) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(103) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi + zusatz_daemmung, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        '== Mauerwerk unbeheizt =============================================================
        Punkt(110) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi, 0.0 + Dicke_Putz_unten)
        Punkt(111) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb, 0.0 + Dicke_Putz_unten)
        Punkt(112) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(113) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb + zusatz_gi, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        '== Kragplatte innen =================================================================
        Punkt(120) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb, 0.0 + Dicke_Putz_unten)
        Punkt(121) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk, 0.0 + Dicke_Putz_unten)
        Punkt(122) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)
        Punkt(123) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk + zusatz_sb, 0.0 + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge)

        '== Daemmung oben ===========================================================
        Punkt(150) = New Vector2(0.0, 0.0 - Dicke_Stahlbeton_2)
        Punkt(151) = New Vector2(0.0 + x_zusatz, 0.0 - Dicke_Stahlbeton_2)
        Punkt(152) = New Vector2(0.0 + x_zusatz, 0.0)
        Punkt(153) = New Vector2(0.0, 0.0)

        '== Putz oben ===========================================================
        Punkt(160) = New Vector2(0.0, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1)
        Punkt(161) = New Vector2(0.0 + x_zusatz, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1)
        Punkt(162) = New Vector2(0.0 + x_zusatz, 0.0 - Dicke_Stahlbeton_2)
        Punkt(163) = New Vector2(0.0, 0.0 - Dicke_Stahlbeton_2)

        '=== Text ====================================================================================
        Punkt(200) = New Vector2(0.0, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2) 'U1 links
        Punkt(201) = New Vector2(0.0 - Dicke_Putz_unten - Dicke_Mauerwerk - Dicke_Putz_Decke, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2) 'U2 rechts
        Punkt(202) = New Vector2(0.0 + x_zusatz / 2, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1)  'U3 oben
        Punkt(203) = New Vector2(0.0 + x_zusatz / 2, 0.0 + (Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge))  'U 4 unten
        Punkt(210) = New Vector2(x_zusatz / 2, 0.0 - x_zusatz / 2) 'Beheizt
        ' Centred between the x of points 31 and 70 and placed 0.5 above point 73. In the example
        ' that is (0.3375, 0.81).
        Punkt(212) = New Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(73).y + 0.5)  'Beheizt
        ' These points are built fresh from the coordinates of 32, 31, 31 and 73. In the example,
        ' 220–221 is vertical at x −0.325 from −1.11 to 0.31, and 222–223 is horizontal at y 0.31
        ' from −0.325 to 1.0.
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y) 'AAW
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(31).y) 'AAW
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y) 'Ad
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(73).y) 'Ad

        ' Each left label pair shares one y. The first x is the middle of a layer and the second
        ' is fixed at 0.125. The rows step by 0.08, at 0.1, 0.18 and 0.26 above the U1 line. In
        ' the example: 240 = (−0.005, −0.51), 242 = (−0.16, −0.43), 244 = (−0.3175, −0.35).
        Punkt(240) = New Vector2(Punkt(0).x - Dicke_Putz_unten / 2, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2 + 0.1) ' Putz unten 1
        Punkt(241) = New Vector2(Punkt(0).x + 0.125, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(0).x - Dicke_Putz_unten - Dicke_Mauerwerk / 2, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2 + 0.18) ' Mauerwerk 1
        Punkt(243) = New Vector2(Punkt(0).x + 0.125, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(0).x - Dicke_Putz_unten - Dicke_Mauerwerk - Dicke_Putz_Decke / 2, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2 + 0.26) ' Putz/Decke/Estrich 1
        Punkt(245) = New Vector2(Punkt(0).x + 0.125, 0.0 - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 - x_zusatz / 2 + 0.26)
        ' The right labels step by 0.08 in x from x_zusatz/2 + 0.1. The first point lies mid-layer
        ' and the second at a fixed 0.2 below Punkt(1). In the example: 246 = (0.6, −0.105), 248 =
        ' (0.68, −0.05), 250 = (0.76, 0.11), 252 = (0.84, 0.26).
        Punkt(246) = New Vector2(x_zusatz / 2 + 0.1, Punkt(1).y - Dicke_Stahlbeton_2 - Dicke_Putz_unten_1 / 2) ' Putz oben 1: Fahnen rechts
        Punkt(247) = New Vector2(x_zusatz / 2 + 0.1, Punkt(1).y - 0.2) ' Putz oben 1: Anzeigebalken rechts
        Punkt(248) = New Vector2(x_zusatz / 2 + 0.18, Punkt(1).y - Dicke_Stahlbeton_2 / 2) ' Daemmung: Fahnen rechts
        Punkt(249) = New Vector2(x_zusatz / 2 + 0.18, Punkt(1).y - 0.2) ' Daemmung: Anzeigebalken rechts
        Punkt(250) = New Vector2(x_zusatz / 2 + 0.26, Punkt(1).y + Dicke_Putz_unten + Dicke_Stahlbeton_1 / 2) ' Mauerwerk: Fahnen rechts
        Punkt(251) = New Vector2(x_zusatz / 2 + 0.26, Punkt(1).y - 0.2) ' Mauerwerk: Anzeigebalken rechts
        Punkt(252) = New Vector2(x_zusatz / 2 + 0.34, Punkt(1).y + Dicke_Putz_unten + Dicke_Stahlbeton_1 + Dicke_Daemmung_der_Fuge / 2) ' Fuge: Fahnen rechts
        Punkt(253) = New Vector2(x_zusatz / 2 + 0.34, Punkt(1).y - 0.2) ' Fuge: Anzeigebalken rechts

        '=== Wirkungslänge 1 Ermitteln der Punkte für die Wirkungslänge physikalisch =================
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class
