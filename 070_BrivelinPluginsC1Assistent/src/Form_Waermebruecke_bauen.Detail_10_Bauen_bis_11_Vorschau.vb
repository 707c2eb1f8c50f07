' Turns the form's computed points and material selections into a thermal-bridge model in a new
' PsiTherm view, presets the form's inputs for this detail, and shows its preview picture.
' Detail_10_Bauen reads the mode from the selected entry's ItemData and has Detail_10_Abmessungen
' fill the shared Punkt array. It then adds heat areas, boundaries, U-value sections, dimension
' chains, texts and insulation hatches, and closes the form. Detail_11_Setzen enables eight
' material rows, fills them with default materials and thickness limits, and calls
' Vorlage_Vorschau(11). Detail_11_Vorschau loads a picture from the plugin folder into the preview
' box.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Routine_Bauen"
    ''' <summary>
    ''' The mode is read before Detail_10_Abmessungen runs, and that call must come before any
    ''' polygon is built, because every AddPoint below reads Punkt entries it fills; reordering
    ''' would build shapes from old or empty points.
    ''' </summary>
    Private Sub Detail_10_Bauen()
        'Auswahl der Berechnungsvariante
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        'Abmessungen wurden über eine Routine eingetragen und werden an dieser Stelle abgerufen.
        Detail_10_Abmessungen()

        'Erstellung der PsiTherm-Datei
        Dim CView As IView = CyCore.Application.ActiveView
        ' The model is built in a new view derived from the active view; every later call goes
        ' through PsiThermView, so nothing is drawn without it.
        Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(CView, 20)

        ' When no view is returned, the whole body is skipped, including Me.Close, so the form
        ' stays open and nothing is built.
        If Not PsiThermView Is Nothing Then

            'Erstellung der Polygone
            ' Bauwerksaussenseite
            '---------------------

            Dim Bauwerksaussenseite_Obergescoss As New Poly2
            ' Each area is a closed outline of Punkt entries taken in the order added;
            ' neighbouring areas share edges, e.g. this one and the next share points 2 and 9, so
            ' changing one index can open a gap or an overlap.
            Bauwerksaussenseite_Obergescoss.AddPoint(Punkt(1))
            Bauwerksaussenseite_Obergescoss.AddPoint(Punkt(2))
            Bauwerksaussenseite_Obergescoss.AddPoint(Punkt(9))
            Bauwerksaussenseite_Obergescoss.AddPoint(Punkt(8))
            ' The third argument of CreateHeatArea is False for all solid layers and True only for
            ' the areas named Luftschicht below.
            PsiThermView.CreateHeatArea(Bauwerksaussenseite_Obergescoss, Auswahl_Material(1).AecMaterial, False, eMeshDensity.Standard, False)

            Dim Bauwerksaussenseite_Zwischelage As New Poly2
            Bauwerksaussenseite_Zwischelage.AddPoint(Punkt(2))
            Bauwerksaussenseite_Zwischelage.AddPoint(Punkt(3))
            Bauwerksaussenseite_Zwischelage.AddPoint(Punkt(10))
            Bauwerksaussenseite_Zwischelage.AddPoint(Punkt(9))
            ' The layer between points 2, 3, 10 and 9 gets a Fine mesh, while the layers above and
            ' below it use Standard.
            PsiThermView.CreateHeatArea(Bauwerksaussenseite_Zwischelage, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Fine, False)

            Dim Bauwerksaussenseite_Untergeschoss As New Poly2
            Bauwerksaussenseite_Untergeschoss.AddPoint(Punkt(3))
            Bauwerksaussenseite_Untergeschoss.AddPoint(Punkt(4))
            Bauwerksaussenseite_Untergeschoss.AddPoint(Punkt(7))
            Bauwerksaussenseite_Untergeschoss.AddPoint(Punkt(5))
            PsiThermView.CreateHeatArea(Bauwerksaussenseite_Untergeschoss, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Standard, False)

            Dim Bauwerksaussenseite_Decke As New Poly2
            Bauwerksaussenseite_Decke.AddPoint(Punkt(5))
            Bauwerksaussenseite_Decke.AddPoint(Punkt(6))
            Bauwerksaussenseite_Decke.AddPoint(Punkt(12))
            Bauwerksaussenseite_Decke.AddPoint(Punkt(11))
            ' The ceiling reuses selector 3, the same material as the lower storey, so changing
            ' that selector changes both areas.
            PsiThermView.CreateHeatArea(Bauwerksaussenseite_Decke, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Standard, False)

            Dim Bauwerksaussenseite_Dachlatte As New Poly2
            Bauwerksaussenseite_Dachlatte.AddPoint(Punkt(10))
            Bauwerksaussenseite_Dachlatte.AddPoint(Punkt(18))
            Bauwerksaussenseite_Dachlatte.AddPoint(Punkt(19))
            Bauwerksaussenseite_Dachlatte.AddPoint(Punkt(36))
            ' This area takes selector 5, the same material as the first two inside insulation
            ' areas further down.
            PsiThermView.CreateHeatArea(Bauwerksaussenseite_Dachlatte, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Fine, False)


            ' Berechnungsart comes from the ItemData of the selected entry, not from SelectedIndex. A
            ' value other than 0, 1 or 2 skips every mode-specific area, boundary and calculation
            ' type below.
            Select Case Berechnungsart
                ' Modes 0 and 1 share one geometry: concrete, screed and three air layers, all air
                ' layers using selector 0 with the third argument True.
                Case 0, 1
                    'Modus 0 und 1
                    'Der Rohrquerschnitt der Oberen Installationsebene muss gezeichnet werden
                    Dim Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton As New Poly2
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(36))
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(14))
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(15))
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(8))
                    PsiThermView.CreateHeatArea(Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Fine, False)

                    Dim Luftschicht_Obere_Installationsebene_1 As New Poly2
                    Luftschicht_Obere_Installationsebene_1.AddPoint(Punkt(8))
                    Luftschicht_Obere_Installationsebene_1.AddPoint(Punkt(15))
                    Luftschicht_Obere_Installationsebene_1.AddPoint(Punkt(17))
                    Luftschicht_Obere_Installationsebene_1.AddPoint(Punkt(31))
                    ' Selector 0 is used for every air layer, but Detail_11_Setzen initialises
                    ' only selectors 1 to 8, so its material comes from elsewhere.
                    PsiThermView.CreateHeatArea(Luftschicht_Obere_Installationsebene_1, Auswahl_Material(0).AecMaterial, True, eMeshDensity.Fine, False)

                    Dim Bauwerksaussenseite_Obere_Installationsebene_Estrich As New Poly2
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(14))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(15))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(21))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(20))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(18))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(19))
                    ' The screed outline has six points and shares edge 14–15 with the concrete
                    ' area and edge 15–21 with the second air layer.
                    PsiThermView.CreateHeatArea(Bauwerksaussenseite_Obere_Installationsebene_Estrich, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Fine, False)

                    Dim Luftschicht_Obere_Installationsebene_2 As New Poly2
                    Luftschicht_Obere_Installationsebene_2.AddPoint(Punkt(15))
                    Luftschicht_Obere_Installationsebene_2.AddPoint(Punkt(16))
                    Luftschicht_Obere_Installationsebene_2.AddPoint(Punkt(22))
                    Luftschicht_Obere_Installationsebene_2.AddPoint(Punkt(21))
                    PsiThermView.CreateHeatArea(Luftschicht_Obere_Installationsebene_2, Auswahl_Material(0).AecMaterial, True, eMeshDensity.Fine, False)

                    Dim Luftschicht_Untere_Installationsebene As New Poly2
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(13))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(11))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(20))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(22))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(16))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(17))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(24))
                    Luftschicht_Untere_Installationsebene.AddPoint(Punkt(23))
                    ' The eight-point lower air layer is the only area in modes 0 and 1 with
                    ' Superfine meshing; it shares points 20, 22, 16 and 17 with the areas above.
                    PsiThermView.CreateHeatArea(Luftschicht_Untere_Installationsebene, Auswahl_Material(0).AecMaterial, True, eMeshDensity.Superfine, False)

                ' Mode 2 has no air layers: the concrete now runs to 17 and 31 instead of 15 and
                ' 8, and the screed to 16 and 22, so spaces that were air become solid.
                Case 2
                    'Modus 2
                    Dim Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton As New Poly2
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(36))
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(14))
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(17))
                    Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton.AddPoint(Punkt(31))
                    PsiThermView.CreateHeatArea(Bauwerksaussenseite_Obere_Installationsebene_Stahlbeton, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Fine, False)

                    Dim Bauwerksaussenseite_Obere_Installationsebene_Estrich As New Poly2
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(14))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(16))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(22))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(20))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(18))
                    Bauwerksaussenseite_Obere_Installationsebene_Estrich.AddPoint(Punkt(19))
                    PsiThermView.CreateHeatArea(Bauwerksaussenseite_Obere_Installationsebene_Estrich, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Fine, False)

                    Dim Bauwerksaussenseite_Untere_Installationsebene As New Poly2
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(13))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(11))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(20))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(22))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(16))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(17))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(24))
                    Bauwerksaussenseite_Untere_Installationsebene.AddPoint(Punkt(23))
                    ' The same eight-point outline that is air in modes 0 and 1 is built here as a
                    ' solid area with selector 7 and the third argument False.
                    PsiThermView.CreateHeatArea(Bauwerksaussenseite_Untere_Installationsebene, Auswahl_Material(7).AecMaterial, False, eMeshDensity.Superfine, False)

            End Select

            ' Bauwerksinnenseite
            '--------------------

            Dim Bauwerksinnenseite_Dämmung_1 As New Poly2
            Bauwerksinnenseite_Dämmung_1.AddPoint(Punkt(25))
            Bauwerksinnenseite_Dämmung_1.AddPoint(Punkt(26))
            Bauwerksinnenseite_Dämmung_1.AddPoint(Punkt(28))
            Bauwerksinnenseite_Dämmung_1.AddPoint(Punkt(27))
            ' Insulation areas 1 and 2 share edge 27 to 30 in order, and area 3 shares edge 28 to
            ' 30 with both of them.
            PsiThermView.CreateHeatArea(Bauwerksinnenseite_Dämmung_1, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Standard, False)
            Dim Bauwerksinnenseite_Dämmung_2 As New Poly2
            Bauwerksinnenseite_Dämmung_2.AddPoint(Punkt(27))
            Bauwerksinnenseite_Dämmung_2.AddPoint(Punkt(8))
            Bauwerksinnenseite_Dämmung_2.AddPoint(Punkt(31))
            Bauwerksinnenseite_Dämmung_2.AddPoint(Punkt(30))
            ' Unlike every other area, the last two inside areas use Coarse meshing.
            PsiThermView.CreateHeatArea(Bauwerksinnenseite_Dämmung_2, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Coarse, False)
            Dim Bauwerksinnenseite_Dämmung_3 As New Poly2
            Bauwerksinnenseite_Dämmung_3.AddPoint(Punkt(26))
            Bauwerksinnenseite_Dämmung_3.AddPoint(Punkt(28))
            Bauwerksinnenseite_Dämmung_3.AddPoint(Punkt(30))
            Bauwerksinnenseite_Dämmung_3.AddPoint(Punkt(29))
            ' This area takes selector 4, which Detail_11_Setzen presets with the screed material,
            ' not insulation.
            PsiThermView.CreateHeatArea(Bauwerksinnenseite_Dämmung_3, Auswahl_Material(4).AecMaterial, False, eMeshDensity.Coarse, False)

            ' Boden außerhalb
            '-----------------
            Select Case Berechnungsart
                ' Only modes 0 and 2 get boundaries; mode 1 gets areas, a calculation type and
                ' dimension chains, but no boundary or U-value section.
                Case 0

                    Dim Bauwerksaussenseite_Dämmung_4 As Poly2
                    Bauwerksaussenseite_Dämmung_4 = New Poly2
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(4))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(7))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(6))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(12))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(11))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(20))
                    ' The outside boundary is an open polyline of six points ending at 20; in mode
                    ' 2 it ends at 13 instead.
                    PsiThermView.CreateHeatBoundary(BoundaryType.Outside, Bauwerksaussenseite_Dämmung_4, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                    Dim Bauwerksinnenseite_Boden_Deckenelement As Poly2
                    Bauwerksinnenseite_Boden_Deckenelement = New Poly2
                    Bauwerksinnenseite_Boden_Deckenelement.AddPoint(Punkt(1))
                    Bauwerksinnenseite_Boden_Deckenelement.AddPoint(Punkt(25))
                    ' Both inside boundaries are two-point lines starting at 25, one to 1 and one
                    ' to 29, with separate RB_Innen_2 and RB_Innen_3 settings.
                    PsiThermView.CreateHeatBoundary(BoundaryType.Inside, Bauwerksinnenseite_Boden_Deckenelement, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                    Dim Bauwerksinnenseite_Dämmung As Poly2
                    Bauwerksinnenseite_Dämmung = New Poly2
                    Bauwerksinnenseite_Dämmung.AddPoint(Punkt(25))
                    Bauwerksinnenseite_Dämmung.AddPoint(Punkt(29))
                    PsiThermView.CreateHeatBoundary(BoundaryType.Inside, Bauwerksinnenseite_Dämmung, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                    Dim Erde As Poly2
                    Erde = New Poly2
                    Erde.AddPoint(Punkt(31))
                    Erde.AddPoint(Punkt(8))
                    Erde.AddPoint(Punkt(21))
                    Erde.AddPoint(Punkt(20))
                    ' The ground boundary follows four points, 31, 8, 21 and 20, in mode 0.
                    PsiThermView.CreateHeatBoundary(BoundaryType.Ground, Erde, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                    ' The two U-value sections exist only in mode 0; each takes a point pair, a
                    ' label, its Wirkungslaenge entry and a last value of 1 or 0.6.
                    PsiThermView.CreateUValueSection(Punkt(32), Punkt(33), "U1", Wirkungslaenge(1), 1)
                    PsiThermView.CreateUValueSection(Punkt(34), Punkt(35), "U2", Wirkungslaenge(2), 0.6)

                ' Mode 2 shares the inside boundaries with mode 0, but the outside polyline closes
                ' at 13 and the ground boundary shrinks to the single edge 23–24.
                Case 2

                    Dim Bauwerksaussenseite_Dämmung_4 As Poly2
                    Bauwerksaussenseite_Dämmung_4 = New Poly2
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(4))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(7))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(6))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(12))
                    Bauwerksaussenseite_Dämmung_4.AddPoint(Punkt(13))
                    PsiThermView.CreateHeatBoundary(BoundaryType.Outside, Bauwerksaussenseite_Dämmung_4, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                    Dim Bauwerksinnenseite_Boden_Deckenelement As Poly2
                    Bauwerksinnenseite_Boden_Deckenelement = New Poly2
                    Bauwerksinnenseite_Boden_Deckenelement.AddPoint(Punkt(1))
                    Bauwerksinnenseite_Boden_Deckenelement.AddPoint(Punkt(25))
                    PsiThermView.CreateHeatBoundary(BoundaryType.Inside, Bauwerksinnenseite_Boden_Deckenelement, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                    Dim Bauwerksinnenseite_Dämmung As Poly2
                    Bauwerksinnenseite_Dämmung = New Poly2
                    Bauwerksinnenseite_Dämmung.AddPoint(Punkt(25))
                    Bauwerksinnenseite_Dämmung.AddPoint(Punkt(29))
                    PsiThermView.CreateHeatBoundary(BoundaryType.Inside, Bauwerksinnenseite_Dämmung, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                    Dim Erde As Poly2
                    Erde = New Poly2
                    Erde.AddPoint(Punkt(23))
                    Erde.AddPoint(Punkt(24))
                    PsiThermView.CreateHeatBoundary(BoundaryType.Ground, Erde, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            End Select

            ' Modes 0 and 1 set a temperature calculation and mode 2 a U-value calculation.
            Select Case Berechnungsart
                Case 0, 1
                    PsiThermView.CalculationType = eCalculationType.Temperature
                Case 2
                    PsiThermView.CalculationType = eCalculationType.UValue
            End Select

            Select Case Berechnungsart
                Case 0, 1
                    ' The two dimension chains are added only in modes 0 and 1, with offsets of
                    ' opposite sign, -0.2 and 0.2.
                    Masskette_einfuegen(PsiThermView, Punkt(40), Punkt(41), -0.2, "AAW")
                    Masskette_einfuegen(PsiThermView, Punkt(42), Punkt(43), 0.2, "Abf")
            End Select


            ' The label and title are added in every mode, the title centred at Punkt(100), so the
            ' point array must reach at least index 100.
            Text_einfuegen(PsiThermView, Punkt(44), My.Resources.Text_Beheizt)
            Text_einfuegen(PsiThermView, Punkt(100), My.Resources.Name_Auswahl_10, HAlignment.Center)
            ' Each hatch gets three corners of an insulation area built above: 25, 27 and 26 from
            ' the first inside area, 8, 31 and 30 from the second, and 10, 18 and 19 from the
            ' Dachlatte area.
            Daemmung_einfuegen(PsiThermView, Punkt(25), Punkt(27), Punkt(26))
            Daemmung_einfuegen(PsiThermView, Punkt(8), Punkt(31), Punkt(30))
            Daemmung_einfuegen(PsiThermView, Punkt(10), Punkt(18), Punkt(19))

            'Schließen
            PsiThermView.ZoomAll()
            ' The new view's parent is activated before the form closes, so focus moves to the
            ' finished model.
            CyCore.Application.OnMdiChildActivate(PsiThermView.ParentView)
            Me.Close()

        End If

    End Sub
#End Region

#Region "Routine_Setzen"
    ''' <summary>
    ''' Prepares the form for detail 11; the Material array has slots 0 to 10, but only 1 to 8 are
    ''' filled and passed on.
    ''' </summary>
    Private Sub Detail_11_Setzen()
        Dim Material(10) As IAECMaterial

        'Berechnungsart
        Berechungsart_Setzen(0, False, False, False, True, True, False)

        'Auswahl der Materialien und Eingabe der Dicken
        Dim Index_Ende_1 As Integer
        ' This value limits the rows that are enabled and initialised; raising it above 8 hands
        ' Nothing to extra selectors, and above 10 the loop would index past Material.
        Index_Ende_1 = 8

        'Komponentenshichtauswahl freigeben
        Materialauswahl_aktivieren(Index_Ende_1)
        Materialdicke_aktivieren(Index_Ende_1)
        ' Slots 1 and 3 both get Material_Putz, and slots 5 and 7 both get Material_Daemmung, so
        ' two selector pairs start out equal.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich) 'Estrich
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        'Materialschicht
        For i = 1 To Index_Ende_1
            ' Selector i receives Material(i), whose index matches the Auswahl_Material indices
            ' that Detail_10_Bauen reads.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In each call the first value lies between the next two, e.g. 0.3 between 0.24 and 0.55
        ' for row 2.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.55)
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Materialdicke_5_setzen(0.05, 0.03, 0.15)
        ' Row 6 is the only one given two extra arguments, 2 and 0.01.
        Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_7_setzen(0.05, 0.03, 0.15)
        ' The last row gets 0 for all three values, unlike every other row.
        Materialdicke_8_setzen(0, 0, 0)

        ' Detail number 11 is passed on so the preview step is handled for this detail.
        Vorlage_Vorschau(11)

    End Sub
#End Region

#Region "Vorschau"
    Private Sub Detail_11_Vorschau()
        ' The path is built with backslashes and then switched to the platform separator; if the
        ' file is absent, Image.FromFile raises FileNotFoundException and it propagates to the
        ' caller.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_11.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
#End Region

End Class
