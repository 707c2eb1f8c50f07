' Builds the geometry for two window-sill thermal-bridge details of this wizard form. For detail
' 4.1, Detail_41_Abmessungen reads four layer thicknesses from the Dicke_Material text boxes and
' fills the form-level Punkt and Wirkungslaenge arrays. Detail_41_Bauen calls it first, then turns
' those points into heat areas, boundaries, U-value sections, dimension chains and labels in a new
' PsiTherm view, and closes the form. For detail 4.2, Detail_42_Setzen configures the seven
' material selectors, thickness ranges and preview, and Detail_42_Vorschau loads the preview
' picture. Detail_42_Abmessungen fills the same shared arrays and adds an angled reveal contour.
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


#Region "Detail 4.1"

    ''' <summary>
    ''' Fills Punkt with every coordinate of detail 4.1. The wall layers lie side by side along x,
    ''' material 1 on the right and material 4 on the far left, running from y = -Aufmass up to just
    ''' below the window line y = 0. A band of width distance, between x = -distance and 0, rises
    ''' from there to y = +Aufmass.
    ''' </summary>
    Private Sub Detail_41_Abmessungen()

        ' Aufmass is three times the total layer thickness, but at least 1. Example:
        ' 0.015+0.175+0.1+0.115 = 0.405 gives 1.215; a total of 0.3 gives 0.9, so 1 is used. CSng
        ' throws on an empty or non-numeric text box.
        Dim Aufmass As Double

        'Aufmass
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3 > 1 Then
            Aufmass = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3
        Else : Aufmass = 1
        End If


        ' Punkteschicht alloziieren
        Punkt = New Vector2(100) {}
        ' Both arrays are replaced on each call, so points from an earlier detail cannot carry
        ' over. Punkt has slots 0 to 100; only the indices assigned below are set. Wirkungslaenge
        ' has slots 0 to 2 and uses only 1 and 2.
        Wirkungslaenge = New Double(2) {}

        Dim distance As Double   'Dicke des Warmedämmputzes
        ' Width of the band above the wall (areas 77 and 16). The outside boundary runs down x =
        ' -distance.
        distance = 0.07

        Dim W_Mauer_Aussen As Double  'Dicke Mauer Außen
        ' Subtracting d3+d4 here cancels them in the sums below. So Punkt(1).x = -distance+d1+d2
        ' and Punkt(4).x = -distance-d3-d4. The border between materials 2 and 3 (Punkt 23/24)
        ' therefore always falls on x = -distance.
        W_Mauer_Aussen = CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)

        Dim y_Fensterkontakt As Double  ' Oberkante durchgehendes Mauerwerk (Ziegel und Kalksandstein)
        ' The top of material 1 sits at y = -0.02. The other layers stop d1 lower, at -0.02-d1.
        y_Fensterkontakt = 0.02

        Dim y_Fenstermitte As Double ' Höhe der Fensterbank
        ' Used only as an x offset. It makes Punkt(13)/(14), and with them area 6, reach 0.03 past
        ' the wall's right face Punkt(5).
        y_Fenstermitte = 0.03

        'Abmessungen und Koordinaten
        ' Aussenseite
        '
        Punkt(1) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass)
        ' Example with d = 0.015, 0.175, 0.1, 0.115: x = 0.12, 0.105, -0.17, -0.285. The gaps are
        ' d1, d2+d3 (split at Punkt(23).x = -0.07) and d4.
        Punkt(2) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(3) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(4) = New Vector2(-distance - W_Mauer_Aussen, -Aufmass)
        '
        Punkt(5) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -y_Fensterkontakt)
        ' Punkt(6) is inset by d1 both across and down from Punkt(5). With Punkt(9)/(11) this
        ' makes area 1 an L that covers the top of material 2 as far as x = 0.
        Punkt(6) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(7) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_4.Text), -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(8) = New Vector2(-distance - W_Mauer_Aussen, -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        '
        ' Fenster
        Punkt(9) = New Vector2(0, -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        ' Corner where the outside boundary turns from the band's left edge onto the wall top.
        Punkt(10) = New Vector2(-distance, -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(11) = New Vector2(0, -y_Fensterkontakt)
        Punkt(12) = New Vector2(0, 0)
        '
        Punkt(13) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + y_Fenstermitte, 0)
        Punkt(14) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + y_Fenstermitte, -y_Fensterkontakt)
        ' Exactly 0.01 above Punkt(9)/(10). This bounds the thin area 77, and the band area 16
        ' starts here.
        Punkt(15) = New Vector2(0, -y_Fensterkontakt - CSng(Dicke_Material_1.Text) + 0.01)
        Punkt(16) = New Vector2(-distance, -y_Fensterkontakt - CSng(Dicke_Material_1.Text) + 0.01)
        ' Top edge at +Aufmass, so the model spans 2·Aufmass vertically, about -1.215 to 1.215 in
        ' the example.
        Punkt(17) = New Vector2(0, Aufmass)
        Punkt(18) = New Vector2(-distance, Aufmass)

        ' Half way down the wall, spanning its full thickness from the right to the left face.
        ' Used as the U2 section line.
        Punkt(19) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass / 2)
        Punkt(20) = New Vector2(-distance - W_Mauer_Aussen, -Aufmass / 2)

        ' Half way up the band, across its width. Used as the U1 section line.
        Punkt(21) = New Vector2(0, Aufmass / 2)
        Punkt(22) = New Vector2(-distance, Aufmass / 2)

        ' Lower and upper ends of the border between materials 2 and 3, at x = -distance.
        Punkt(23) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(24) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -y_Fensterkontakt - CSng(Dicke_Material_1.Text))

        ' Ableitungspunkte für Masse:
        Punkt(30) = New Vector2(Punkt(4).x, Punkt(12).y)                'U
        ' Punkt(30) and Punkt(33) are the same point (P4.x, 0). Chain 30→31 covers y 0..Aufmass
        ' and chain 32→33 covers -Aufmass..0, both on the line of the wall's left face.
        Punkt(31) = New Vector2(Punkt(4).x, Punkt(18).y)                'O
        Punkt(32) = New Vector2(Punkt(4).x, Punkt(4).y)                 'U AW
        Punkt(33) = New Vector2(Punkt(4).x, Punkt(12).y)                'O AW
        ' Right of the model on the window line; x = 0.6075 when Aufmass = 1.215.
        Punkt(34) = New Vector2(Aufmass / 2, Punkt(12).y)               'Beheizt


        'Textpositionen
        Punkt(100) = New Vector2(Punkt(17).x, Punkt(17).y + 0.3)
        '

        Wirkungslaenge(1) = Aufmass
        ' Each section's effective length equals Aufmass. That matches the length of the wall part
        ' or the band part it cuts, apart from the few centimetres around the window line.
        Wirkungslaenge(2) = Aufmass

    End Sub

    ''' <summary>
    ''' Reads the calculation type and computes the geometry. If a PsiTherm view can be created, it
    ''' adds seven material areas, an outside and an inside boundary, two U-value sections,
    ''' dimensions, labels and insulation, then zooms and activates the view. The point numbering is
    ''' fixed by Detail_41_Abmessungen, so changing an index there must be matched here.
    ''' </summary>
    Private Sub Detail_41_Bauen()

        'Beginn Daten übernehmen
        Dim Berechnungsart As Integer : Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        'Ende  Daten übernehmen

        'Geometrie bestimmen
        Detail_41_Abmessungen()

        ' The 20 is passed through unchanged to CreatePsiThermView.
        Dim VIEW As IView : VIEW = CyCore.Application.ActiveView
        Dim PSI_detail As IPsiDetailElement
        PSI_detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(VIEW, 20)

        ' If no view comes back, nothing is built and the form stays open, because Me.Close is
        ' only reached inside this block.
        If PSI_detail IsNot Nothing Then

            ' Außenhaut Nord

            Dim Polygon_Geometry_Quelle As New Geo2D.Poly2
            ' Area 1 is the L-shaped right layer. It runs up the right face (1→5), across under
            ' area 6 (11), left along the wall top to x = 0 (9), and down at the inset (6→2).
            Polygon_Geometry_Quelle.AddPoint(Punkt(1))
            Polygon_Geometry_Quelle.AddPoint(Punkt(2))
            Polygon_Geometry_Quelle.AddPoint(Punkt(6))
            Polygon_Geometry_Quelle.AddPoint(Punkt(9))
            Polygon_Geometry_Quelle.AddPoint(Punkt(11))
            Polygon_Geometry_Quelle.AddPoint(Punkt(5))
            Dim QuellMat As IAECMaterial = Me.Auswahl_Material(1).AecMaterial()
            ' Mesh densities differ per area: one element per thickness for materials 1, 4, 6 and
            ' 7, five for material 2, and three for material 3 and the band.
            Dim MeshDensity As eMeshDensity = PsiTherm.eMeshDensity.e0_Mesh_1_Element_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle, QuellMat, False, MeshDensity, False)

            ' innnere Außenhaut Nord-West

            Dim Polygon_Geometry_Quelle21 As New Geo2D.Poly2
            ' Area 2 lies between Punkt(2).x and x = -distance, from the wall bottom to
            ' -y_Fensterkontakt-d1.
            Polygon_Geometry_Quelle21.AddPoint(Punkt(2))
            Polygon_Geometry_Quelle21.AddPoint(Punkt(23))
            Polygon_Geometry_Quelle21.AddPoint(Punkt(24))
            Polygon_Geometry_Quelle21.AddPoint(Punkt(6))
            Dim QuellMat21 As IAECMaterial = Me.Auswahl_Material(2).AecMaterial()
            Dim MeshDensity21 As eMeshDensity = PsiTherm.eMeshDensity.e2_Mesh_5_Elements_Per_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle21, QuellMat21, False, MeshDensity21, False)

            ' Außenhaut innen Nord-Ost

            Dim Polygon_Geometry_Quelle22 As New Geo2D.Poly2
            ' Area 3 lies between Punkt(3).x and the material-2 border at x = -distance.
            Polygon_Geometry_Quelle22.AddPoint(Punkt(3))
            Polygon_Geometry_Quelle22.AddPoint(Punkt(7))
            Polygon_Geometry_Quelle22.AddPoint(Punkt(24))
            Polygon_Geometry_Quelle22.AddPoint(Punkt(23))
            Dim QuellMat22 As IAECMaterial = Me.Auswahl_Material(3).AecMaterial()
            Dim MeshDensity22 As eMeshDensity = PsiTherm.eMeshDensity.e1_Mesh_3_Elements_Per_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle22, QuellMat22, False, MeshDensity22, False)

            ' Außenhaut Nord-Ost (innenliegend)

            Dim Polygon_Geometry_Quelle4 As New Geo2D.Poly2
            ' Area 4 is the outermost layer, from Punkt(4).x to Punkt(3).x, with the same height
            ' as areas 2 and 3.
            Polygon_Geometry_Quelle4.AddPoint(Punkt(3))
            Polygon_Geometry_Quelle4.AddPoint(Punkt(4))
            Polygon_Geometry_Quelle4.AddPoint(Punkt(8))
            Polygon_Geometry_Quelle4.AddPoint(Punkt(7))
            Dim QuellMat4 As IAECMaterial = Me.Auswahl_Material(4).AecMaterial()
            Dim MeshDensity4 As eMeshDensity = PsiTherm.eMeshDensity.e0_Mesh_1_Element_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle4, QuellMat4, False, MeshDensity4, False)

            ' Ebene Fürsprung
            Dim Polygon_Geometry_Quelle77 As New Geo2D.Poly2
            ' 0.01-high strip under the band, across x -distance..0, using selector 7.
            Polygon_Geometry_Quelle77.AddPoint(Punkt(9))
            Polygon_Geometry_Quelle77.AddPoint(Punkt(10))
            Polygon_Geometry_Quelle77.AddPoint(Punkt(16))
            Polygon_Geometry_Quelle77.AddPoint(Punkt(15))
            Dim QuellMat77 As IAECMaterial = Me.Auswahl_Material(7).AecMaterial()
            Dim MeshDensity77 As eMeshDensity = PsiTherm.eMeshDensity.e0_Mesh_1_Element_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle77, QuellMat77, False, MeshDensity77, False)

            ' Fensterpolygon
            Dim Polygon_Geometry_Quelle76 As New Geo2D.Poly2
            ' Strip between y = -y_Fensterkontakt and 0, from x = 0 to 0.03 past the wall's right
            ' face, using selector 6.
            Polygon_Geometry_Quelle76.AddPoint(Punkt(11))
            Polygon_Geometry_Quelle76.AddPoint(Punkt(12))
            Polygon_Geometry_Quelle76.AddPoint(Punkt(13))
            Polygon_Geometry_Quelle76.AddPoint(Punkt(14))
            Dim QuellMat76 As IAECMaterial = Me.Auswahl_Material(6).AecMaterial()
            Dim MeshDensity76 As eMeshDensity = PsiTherm.eMeshDensity.e0_Mesh_1_Element_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle76, QuellMat76, False, MeshDensity76, False)

            ' Stahlbeton-Poly
            Dim Polygon_Geometry_Quelle16 As New Geo2D.Poly2
            ' Band from Punkt(15).y up to +Aufmass using selector 5. It is the only area created
            ' with True as the last argument.
            Polygon_Geometry_Quelle16.AddPoint(Punkt(15))
            Polygon_Geometry_Quelle16.AddPoint(Punkt(16))
            Polygon_Geometry_Quelle16.AddPoint(Punkt(18))
            Polygon_Geometry_Quelle16.AddPoint(Punkt(17))
            Dim QuellMat16 As IAECMaterial = Me.Auswahl_Material(5).AecMaterial()
            Dim MeshDensity16 As eMeshDensity = PsiTherm.eMeshDensity.e1_Mesh_3_Elements_Per_Thickness
            PSI_detail.CreateHeatArea(Polygon_Geometry_Quelle16, QuellMat16, False, MeshDensity16, True)


            ' Randbedingungen

            ' Rand Außen (Nord)
            Dim Polygon_Geometry_RB_11 As New Geo2D.Poly2
            ' Open outside polyline: down the band's left edge (18→10), across the wall top (→8),
            ' then down the wall's left face (→4).
            Polygon_Geometry_RB_11.AddPoint(Punkt(18))
            Polygon_Geometry_RB_11.AddPoint(Punkt(10))
            Polygon_Geometry_RB_11.AddPoint(Punkt(8))
            Polygon_Geometry_RB_11.AddPoint(Punkt(4))
            Dim Waermeuebergang As BoundaryType = PsiTherm.BoundaryType.outside
            PSI_detail.CreateHeatBoundary(Waermeuebergang, Polygon_Geometry_RB_11, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Polygon_Geometry_RB_21 As New Geo2D.Poly2
            ' Open inside polyline: down x = 0 (17→12), along the top of area 6 (→13→14), back to
            ' the wall face (→5), and down it (→1).
            Polygon_Geometry_RB_21.AddPoint(Punkt(17))
            Polygon_Geometry_RB_21.AddPoint(Punkt(12))
            Polygon_Geometry_RB_21.AddPoint(Punkt(13))
            Polygon_Geometry_RB_21.AddPoint(Punkt(14))
            Polygon_Geometry_RB_21.AddPoint(Punkt(5))
            Polygon_Geometry_RB_21.AddPoint(Punkt(1))
            Dim Waermeuebergang21 As BoundaryType = PsiTherm.BoundaryType.inside
            PSI_detail.CreateHeatBoundary(Waermeuebergang21, Polygon_Geometry_RB_21, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            ' U-Wert-Sektionen
            Dim rechts As Vector2
            Dim links As Vector2
            Dim Dicke As String
            Dim Wirkungslaenge_hier As Double
            Dim i_Schritt As Double


            ' U-Wert-Sektion rechts
            links = Punkt(21)
            rechts = Punkt(22)
            Dicke = "U1"
            Wirkungslaenge_hier = Wirkungslaenge(1)
            i_Schritt = 1.0
            PSI_detail.CreateUValueSection(links, rechts, Dicke, Wirkungslaenge_hier, i_Schritt)

            ' U-Wert-Sektion links
            links = Punkt(19)
            rechts = Punkt(20)
            Dicke = "U2"
            Wirkungslaenge_hier = Wirkungslaenge(2)
            i_Schritt = 1.0
            PSI_detail.CreateUValueSection(links, rechts, Dicke, Wirkungslaenge_hier, i_Schritt)

            ' Item data 0 and 1 both select the detailed calculation, and 2 selects the U-value
            ' calculation. Any other value leaves CalculationType as the new view set it.
            Select Case Berechnungsart
                Case 0, 1 : PSI_detail.CalculationType = PsiTherm.eCalculationType.e1_ContinueDetailedCalculation
                Case Is = 2 : PSI_detail.CalculationType = PsiTherm.eCalculationType.e3_UValueCalculation
            End Select


            'Masseinheiten am Rand der Geometrie eintragen: (x1,y1,x2,y2,zahl X)
            Masskette_einfuegen(PSI_detail, Punkt(30), Punkt(31), -0.2, "AW")                                                'Masskette U,Ous AW
            Masskette_einfuegen(PSI_detail, Punkt(32), Punkt(33), -0.2, "AAW")                                                'Masskette U,Ous AW

            'TEXTE
            Text_einfuegen(PSI_detail, Punkt(34), My.Resources.Text_Beheizt)                                                      'Beheizt Aussen

            'Text
            Text_einfuegen(PSI_detail, Punkt(100), My.Resources.Name_Auswahl_41, CyGUI.Drawing.HAlignment.e1_HAlignCenter)        'Titel

            'Diese Koordinaten werden an die Wärmedämm-Funktion übergeben
            Daemmung_einfuegen(PSI_detail, Punkt(10), Punkt(9), Punkt(15))                                                      'Wärmedämmung am Fensterpolygon (eckige Ecke 2 Teile)
            Daemmung_einfuegen(PSI_detail, Punkt(23), Punkt(24), Punkt(3))                                                      'Wärmedämmung unterm Fach

            ' Aktuelle Bildschirmanzeige vergrößern.
            PSI_detail.ZoomAll()

            'outer Symbolleiste aufschalten
            CyCore.Application.OnMdiChildActivate(PSI_detail.ParentView)

            ' Runs only after the view is built and activated. Until this point the form's text
            ' boxes and selectors are still read.
            Me.Close()

        End If

    End Sub

#End Region

#Region "Detail 4.2"

    ''' <summary>
    ''' Prepares the form for detail 4.2. It enables seven material rows, preselects database
    ''' materials for each row, sets the thickness ranges, and shows the preview.
    ''' </summary>
    Private Sub Detail_42_Setzen()

        ' ReDim(10) gives slots 0 to 10. Slots 1 to 7 are filled, so each index matches
        ' Auswahl_Material(i).
        Dim Material_Auswahl() As IAECMaterial : ReDim Material_Auswahl(10)
        Dim Anzahl_Materialien As Integer

        Berechungsart_Setzen(1, False, False, False, False, False, False)                                                    'C-Wert-Berechnung (A, L, I, Ord.Nr.1-7)
        Anzahl_Materialien = 7
        Materialauswahl_aktivieren(Anzahl_Materialien)                                                                        'Materialauswahl (A, L, I, Ord.Nr.1-7)
        Materialdicke_aktivieren(Anzahl_Materialien)                                                                          'Materialdicken (A, L, I, Ord.Nr.1-7)

        Material_Auswahl(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)                                    'Material_1
        Material_Auswahl(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)                                    'Material_2
        ' Rows 3 and 7 both start with Material_Daemmung.
        Material_Auswahl(3) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Auswahl(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_3)
        Material_Auswahl(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material_Auswahl(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fensterbank)
        Material_Auswahl(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        ' The bound must equal the number of filled slots. A Nothing entry would be passed to
        ' InitMaterialSelector as it is.
        For i As Integer = 1 To Anzahl_Materialien
            Me.Auswahl_Material(i).InitMaterialSelector(Material_Auswahl(i))
        Next i

        '                             (d_1, d_2, d_3)
        Materialdicke_1_setzen(0.01, 0.005, 0.03)                                                                            'Materialdicke_1 (Min, Vorschlag, Max)
        Materialdicke_2_setzen(0.175, 0.15, 0.6)                                                                            'Materialdicke_2 (Min, Vorschlag, Max)
        Materialdicke_3_setzen(0.1, 0.04, 0.2)                                                                            'Materialdicke_3 (Min, Vorschlag, Max)
        Materialdicke_4_setzen(0.115, 0.05, 0.2)                                                                                'Materialdicke_4 (Min, Vorschlag, Max)
        Materialdicke_5_setzen(0, 0, 0)                                                                                          'Materialdicke_5 (Min, Vorschlag, Max)
        Materialdicke_6_setzen(0, 0, 0)                                                                                          'Materialdicke_6 (Min, Vorschlag, Max)
        Materialdicke_7_setzen(0, 0, 0)                                                                                          'Materialdicke_7 (Min, Vorschlag, Max)

        ' 42 selects the preview of this detail.
        Vorlage_Vorschau(42)                                                                                              'Vorschaubild

    End Sub

    Private Sub Detail_42_Vorschau()

        ' Builds the path under the application folder with backslashes, then swaps them for the
        ' platform separator. Image.FromFile throws if Bild_42.png is absent.
        Me.PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_42.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Same layout as Detail_41_Abmessungen, with two changes. The wall is shifted right by
    ''' distance. The outer corner points 7 and 8 are recomputed along a reveal tilted by
    ''' Winkel_Laibung.
    ''' </summary>
    Private Sub Detail_42_Abmessungen()

        'Berechungsparameter
        Dim Aufmass As Double
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3 > 1 Then
            Aufmass = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3
        Else : Aufmass = 1
        End If


        ' Punkteschicht alloziieren
        Punkt = New Vector2(100) {}
        Wirkungslaenge = New Double(2) {}


        'Abmessungen und Koordinaten

        Dim distance As Double      'Abstand zum Fenster
        distance = 0.07

        Dim W_Mauer_Aussen As Double  'Dicke Mauer Außen
        ' Minus distance changes the offsets. Example d = 0.015, 0.175, 0.1, 0.115 gives W =
        ' 0.145, Punkt(1).x = 0.19, Punkt(4).x = -0.215, and Punkt(23).x = 0 instead of -distance
        ' as in 4.1.
        W_Mauer_Aussen = CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) - distance

        Dim y_Fensterkontakt As Double  ' Lage der Materialauskreuzung 1 zu 2.
        y_Fensterkontakt = 0.02

        Dim y_Fenstermitte As Double ' Höhe der Fensterbank
        y_Fenstermitte = 0.03

        Dim delta_Winkel As Double 'Winkel zur Fensteröffnung für Mauerkontur
        ' Extra length added to W_Mauer_Aussen for the Punkt(26) step.
        delta_Winkel = 0.06

        Dim Winkel_Laibung As Double 'Winkel der Fensternischenwand zur AW
        ' Added to the 180 and 270 direction arguments, and used alone, for Punkt(26) to (28) and
        ' the new Punkt(7)/(8).
        Winkel_Laibung = 10

        ' Aussenseite
        '
        Punkt(1) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(2) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(3) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(4) = New Vector2(-distance - W_Mauer_Aussen, -Aufmass)

        '
        Punkt(5) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -y_Fensterkontakt)
        Punkt(6) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(7) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_4.Text), -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(8) = New Vector2(-distance - W_Mauer_Aussen, -y_Fensterkontakt - CSng(Dicke_Material_1.Text))

        ' Fenster
        Punkt(9) = New Vector2(0, -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(10) = New Vector2(-distance, -y_Fensterkontakt - CSng(Dicke_Material_1.Text))
        Punkt(11) = New Vector2(0, -y_Fensterkontakt)
        Punkt(12) = New Vector2(0, 0)

        Punkt(13) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + y_Fenstermitte, 0)
        Punkt(14) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + y_Fenstermitte, -y_Fensterkontakt)
        Punkt(15) = New Vector2(0, -y_Fensterkontakt - CSng(Dicke_Material_1.Text) + 0.01)
        Punkt(16) = New Vector2(-distance, -y_Fensterkontakt - CSng(Dicke_Material_1.Text) + 0.01)

        Punkt(17) = New Vector2(0, Aufmass)
        Punkt(18) = New Vector2(-distance, Aufmass)

        Punkt(19) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass / 2)
        Punkt(20) = New Vector2(-distance - W_Mauer_Aussen, -Aufmass / 2)

        Punkt(21) = New Vector2(0, Aufmass / 2)
        Punkt(22) = New Vector2(-distance, Aufmass / 2)

        Punkt(23) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -Aufmass)
        Punkt(24) = New Vector2(-distance - W_Mauer_Aussen + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text), -y_Fensterkontakt - CSng(Dicke_Material_1.Text))

        ' Lower left corner of the band at the window line; the angled construction starts from
        ' here.
        Punkt(25) = New Vector2(-distance, 0)
        ' Each point in the chain is derived from the one before: 25 → 26 (direction
        ' 180+Winkel_Laibung, length W+delta_Winkel) → 27 (direction 270+Winkel_Laibung, length
        ' d4) → 28. So they must be set in this order.
        Punkt(26) = New Vector2(Punkt_XWert_Winkel(180 + Winkel_Laibung, W_Mauer_Aussen + delta_Winkel, Punkt(25)))           'Schnittpunkt Fenster mit Mauerkante
        Punkt(27) = New Vector2(Punkt_Polar(270 + Winkel_Laibung, CSng(Dicke_Material_4.Text), Punkt(26)))                  'Schnttpunkt des Schnittes der Verlängerung der Verputzkante zur Südaußenkante um c° (270 Grad)
        Punkt(28) = New Vector2(Punkt_XWert_Winkel(Winkel_Laibung, Punkt(25).x - Punkt(27).x, Punkt(27)))                  'Schnittpunkt Nordinnenkante um c° mit Parallen zur Fensterbank

        ' Overwrites the Punkt(7)/(8) set above. It must follow Punkt(27) and also Punkt(3)/(4),
        ' whose x values give the horizontal distance from Punkt(27). Punkt(24), set earlier from
        ' the old layout, is not updated.
        Punkt(7) = New Vector2(Punkt_XWert_Winkel(Winkel_Laibung, Punkt(3).x - Punkt(27).x, Punkt(27)))                        'Punkt 7  Achtung! bezogen auf Punkt(27), also i.Vgl. zu oben anders!
        Punkt(8) = New Vector2(Punkt_XWert_Winkel(Winkel_Laibung, Punkt(4).x - Punkt(27).x, Punkt(27)))                        'Punkt 8  Achtung! bezogen auf Punkt(27), also i.Vgl. zu oben anders!

        ' Ableitungspunkte für Masse:
        Punkt(30) = New Vector2(Punkt(4).x, Punkt(12).y)                'U
        Punkt(31) = New Vector2(Punkt(4).x, Punkt(18).y)                'O
        Punkt(32) = New Vector2(Punkt(4).x, Punkt(4).y)                 'U AW
        Punkt(33) = New Vector2(Punkt(4).x, Punkt(12).y)                'O AW
        Punkt(34) = New Vector2(Aufmass / 2, Punkt(12).y)               'Beheizt

        'Textpositionen
        Punkt(100) = New Vector2(Punkt(17).x, Punkt(17).y + 0.3)

        ' As in 4.1, both effective lengths equal Aufmass.
        Wirkungslaenge(1) = Aufmass
        Wirkungslaenge(2) = Aufmass

    End Sub

#End Region


End Class
