' Builds thermal-bridge detail 85 as a PsiTherm view, and prepares the form's inputs and preview
' picture for detail 90. Detail_85_Bauen reads the chosen calculation type and runs
' Detail_85_Abmessungen. It then creates a detail node in the active view and fills it from the
' shared Punkt points and Auswahl_Material selectors: twenty quadrilateral heat areas, three
' boundary polylines driven by the RB_ fields, a U-value section, labels, a dimension chain and
' insulation rectangles. Finally it zooms, activates the view and closes the form.
' Detail_90_Setzen sets the calculation options, initialises seven material selectors and
' thickness inputs and calls the preview template, while Detail_90_Vorschau loads the detail's
' picture into the preview box.
Imports DevComponents.DotNetBar
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Controls
Imports Torvolio.CyGUI.Drawing

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Materialauswahlboxen

    '****************************
    'Variablen
    ' Materialien

    ' Randbedingungen

#Region "Detail85"

    '*************************************************
    'Bauablauf für Detail 85

    Private Sub Detail_85_Bauen()
        '*************************************************
        'Variablen...
        Dim Art As Integer

        ' Art der Detailberechnung ermitteln
        Art = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        '************************************************************
        ' Detailabmessungen setzen
        Detail_85_Abmessungen()

        '*************************************************************
        ' Neues Detail anlegen
        Dim AktAnsicht As IView = CyCore.Application.ActiveView
        ' Creates the detail node inside the currently active view; every area, boundary, section
        ' and annotation below is added to this node.
        Dim NeuerNode As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(AktAnsicht, 20)

        ' When no node comes back, nothing is built and the form stays open, because Close is only
        ' reached inside this block.
        If Not NeuerNode Is Nothing Then
            '*************************************************************
            ' Inneres Eck
            Dim SPoly As New Poly2
            ' Each area is a quadrilateral from four consecutive Punkt entries, so area k uses
            ' Punkt(4k-3) to Punkt(4k): this first one uses 1 to 4 and the lower-corner insulation
            ' uses 77 to 80, twenty areas in all. Detail_85_Abmessungen has already run before any
            ' Punkt value is read here.
            SPoly.AddPoint(Punkt(1))
            SPoly.AddPoint(Punkt(2))
            SPoly.AddPoint(Punkt(3))
            SPoly.AddPoint(Punkt(4))

            ' Materialeigenschaften zuweisen
            Dim Material As IAECMaterial
            ' The selector index is chosen per area, not by position: selector 8 serves five
            ' areas, 7 four, 6 three, 4, 2 and 1 two each, and 5 and 3 one each.
            Material = Auswahl_Material(3).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Aussenes Eck linke Hälfte
            SPoly = New Poly2
            ' The outer corner is split into two areas so each half takes its own selector, 6 here
            ' and 4 for points 9 to 12; both use the finest mesh.
            SPoly.AddPoint(Punkt(5))
            SPoly.AddPoint(Punkt(6))
            SPoly.AddPoint(Punkt(7))
            SPoly.AddPoint(Punkt(8))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(6).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            ' Aussenes Eck rechte Hälfte
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(9))
            SPoly.AddPoint(Punkt(10))
            SPoly.AddPoint(Punkt(11))
            SPoly.AddPoint(Punkt(12))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(4).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Aussenes Fensterbankeck
            SPoly = New Poly2
            ' Points 15 and 16 of this area are reused further down as the outside boundary edge,
            ' so moving them moves that boundary as well.
            SPoly.AddPoint(Punkt(13))
            SPoly.AddPoint(Punkt(14))
            SPoly.AddPoint(Punkt(15))
            SPoly.AddPoint(Punkt(16))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(5).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Aussenes Fensterstockeck
            SPoly = New Poly2
            ' Selector 8 with standard mesh; the same pairing recurs for points 25 to 32 and 57 to
            ' 64.
            SPoly.AddPoint(Punkt(17))
            SPoly.AddPoint(Punkt(18))
            SPoly.AddPoint(Punkt(19))
            SPoly.AddPoint(Punkt(20))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(8).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Aussenes Fensterstocksohleck
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(21))
            SPoly.AddPoint(Punkt(22))
            SPoly.AddPoint(Punkt(23))
            SPoly.AddPoint(Punkt(24))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(7).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Aussenes Fensterkerneck
            SPoly = New Poly2
            ' Points 27 and 28 of this area also end the second inside boundary further down.
            SPoly.AddPoint(Punkt(25))
            SPoly.AddPoint(Punkt(26))
            SPoly.AddPoint(Punkt(27))
            SPoly.AddPoint(Punkt(28))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(8).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Aussenes Fensteraufsatzeck
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(29))
            SPoly.AddPoint(Punkt(30))
            SPoly.AddPoint(Punkt(31))
            SPoly.AddPoint(Punkt(32))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(8).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Aussenes Fenstersohleck
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(33))
            SPoly.AddPoint(Punkt(34))
            SPoly.AddPoint(Punkt(35))
            SPoly.AddPoint(Punkt(36))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(7).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Inneres Sohleck
            SPoly = New Poly2
            ' Finest mesh is used on eleven of the twenty areas, including this one; the other
            ' nine use standard density.
            SPoly.AddPoint(Punkt(37))
            SPoly.AddPoint(Punkt(38))
            SPoly.AddPoint(Punkt(39))
            SPoly.AddPoint(Punkt(40))


            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(7).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Innerer Anschlussestrich
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(41))
            SPoly.AddPoint(Punkt(42))
            SPoly.AddPoint(Punkt(43))
            SPoly.AddPoint(Punkt(44))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(6).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Lambdaübergang am oberen Sturzbauteilende
            SPoly = New Poly2
            ' The upper and lower lintel transitions, points 45 to 52, take different selectors, 7
            ' and 6, both on the finest mesh.
            SPoly.AddPoint(Punkt(45))
            SPoly.AddPoint(Punkt(46))
            SPoly.AddPoint(Punkt(47))
            SPoly.AddPoint(Punkt(48))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(7).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Lambdaübergang am unteren Sturzbauteilende
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(49))
            SPoly.AddPoint(Punkt(50))
            SPoly.AddPoint(Punkt(51))
            SPoly.AddPoint(Punkt(52))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(6).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Lambdaübergang am oberen Fensterbankbauteilende
            SPoly = New Poly2
            ' The four points of this area reappear in its insulation rectangle in the order 54,
            ' 55, 53, 56.
            SPoly.AddPoint(Punkt(53))
            SPoly.AddPoint(Punkt(54))
            SPoly.AddPoint(Punkt(55))
            SPoly.AddPoint(Punkt(56))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(4).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' Lambdaübergang am unteren Fensterbankbauteilende
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(57))
            SPoly.AddPoint(Punkt(58))
            SPoly.AddPoint(Punkt(59))
            SPoly.AddPoint(Punkt(60))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(8).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Lambdaübergang am unteren Fensterstockbauteilende
            SPoly = New Poly2
            ' Points 61 and 62 here, together with point 66 of the next area, form the third
            ' inside boundary.
            SPoly.AddPoint(Punkt(61))
            SPoly.AddPoint(Punkt(62))
            SPoly.AddPoint(Punkt(63))
            SPoly.AddPoint(Punkt(64))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(8).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' Lambdaübergang am oberen Fensterstockbauteilende
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(65))
            SPoly.AddPoint(Punkt(66))
            SPoly.AddPoint(Punkt(67))
            SPoly.AddPoint(Punkt(68))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(1).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*************************************************************
            ' oberer Mauerwerksklotz
            SPoly = New Poly2
            ' Both masonry blocks, points 69 to 76, take selector 2 and the finest mesh, and both
            ' are drawn over again as insulation rectangles below.
            SPoly.AddPoint(Punkt(69))
            SPoly.AddPoint(Punkt(70))
            SPoly.AddPoint(Punkt(71))
            SPoly.AddPoint(Punkt(72))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(2).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            ' unterer Mauerwerksklotz
            SPoly = New Poly2
            SPoly.AddPoint(Punkt(73))
            SPoly.AddPoint(Punkt(74))
            SPoly.AddPoint(Punkt(75))
            SPoly.AddPoint(Punkt(76))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(2).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Feinstnetz, False)

            '*************************************************************
            'Dämmung am unteren Eck
            SPoly = New Poly2
            ' Point 79 of this area is the start of the second inside boundary.
            SPoly.AddPoint(Punkt(77))
            SPoly.AddPoint(Punkt(78))
            SPoly.AddPoint(Punkt(79))
            SPoly.AddPoint(Punkt(80))

            ' Materialeigenschaften zuweisen
            Material = Auswahl_Material(1).AecMaterial

            ' Fläche erzeugen
            NeuerNode.CreateHeatArea(SPoly, Material, False, eMeshDensity.Standard, False)

            '*******************************************************************
            'Bauteilanschlüsse einfügen
            ' Sturzbauteilende innen
            Dim Rand As New Poly2
            ' Boundaries are open polylines over vertices the areas already use. This two-point
            ' edge takes the RB_Aussen_1 set of colour, text and Psi and f values with
            ' BoundaryType.outside.
            Rand.AddPoint(Punkt(15))
            Rand.AddPoint(Punkt(16))

            ' Randbedingung erzeugen
            NeuerNode.CreateHeatBoundary(BoundaryType.outside, Rand, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' Sohlbauteilende innen
            Rand = New Poly2
            ' Three points give two segments, 79 to 28 and then 28 to 27, the second being an edge
            ' of the window core area. This boundary uses the inside set RB_Innen_2.
            Rand.AddPoint(Punkt(79))
            Rand.AddPoint(Punkt(28))
            Rand.AddPoint(Punkt(27))

            ' Randbedingung erzeugen
            NeuerNode.CreateHeatBoundary(BoundaryType.inside, Rand, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Fensterbankbauteilende innen
            Rand = New Poly2
            ' Again three points, 62 to 61 then 61 to 66, joining the lower and upper window-frame
            ' transition areas. It reuses the same RB_Innen_2 set as the previous boundary.
            Rand.AddPoint(Punkt(62))
            Rand.AddPoint(Punkt(61))
            Rand.AddPoint(Punkt(66))

            ' Randbedingung erzeugen
            NeuerNode.CreateHeatBoundary(BoundaryType.inside, Rand, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '*******************************************************************
            ' U-Wert Schnitt für 3D-Berechnung
            NeuerNode.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1), 1)

            '**********************************************************************
            'Zuweisen der gewünschten Berechnungsart
            Select Case Art
                ' Art is the item data of the selected calculation-type entry; values 0 and 1 both
                ' map to the 2D lambda-transition calculation.
                Case 0, 1
                    ' oc = 1 (nur Lambdaübergang 2D)
                    NeuerNode.CalculationType = eCalculationType.Psi_Lambda_2D
                ' Value 2 selects the 3D type, which uses the U-value section created above; any
                ' other value matches no case and leaves CalculationType unchanged.
                Case 2
                    ' oc = 3 (Lambdaübergang 2D und Wärmbrückenverlustkoeffizient 3D)
                    NeuerNode.CalculationType = eCalculationType.Psi_U_3D
            End Select

            '**********************************************************************
            ' Akstreifen
            Masskette_einfuegen(NeuerNode, Punkt(93), Punkt(92), -0.2, "AAW") 'Wandstärke (gedämmt)

            '**********************************************************************
            ' Beheizt
            Text_einfuegen(NeuerNode, Punkt(90), My.Resources.Text_Beheizt)
            ' Both labels use the same resource text but sit at two positions, Punkt(90) and
            ' Punkt(91). The dimension chain above runs from Punkt(93) to Punkt(92) with an offset
            ' of -0.2.
            Text_einfuegen(NeuerNode, Punkt(91), My.Resources.Text_Beheizt)

            '**********************************************************************
            ' Name Detail 85
            Text_einfuegen(NeuerNode, Punkt(100), My.Resources.Name_Auswahl_85, HAlignment.Center)

            '*************************************************************
            ' Dämmungen über die Ow-Polys als Rechtecke darstellen
            Daemmung_einfuegen(NeuerNode, Punkt(9), Punkt(10), Punkt(12), Punkt(11))
            ' Each call draws a rectangle over an area already created: points 9–12, 21–24, 33–40,
            ' 45–48, 53–56 and the two masonry blocks. The corner order differs between calls, for
            ' example 9, 10, 12, 11 here against 54, 55, 53, 56 or 70, 71, 69, 72. Keep each tuple
            ' exactly as written when renumbering points.
            Daemmung_einfuegen(NeuerNode, Punkt(21), Punkt(22), Punkt(24), Punkt(23))
            Daemmung_einfuegen(NeuerNode, Punkt(33), Punkt(34), Punkt(36), Punkt(35))
            Daemmung_einfuegen(NeuerNode, Punkt(37), Punkt(38), Punkt(40), Punkt(39))
            Daemmung_einfuegen(NeuerNode, Punkt(45), Punkt(46), Punkt(48), Punkt(47))
            Daemmung_einfuegen(NeuerNode, Punkt(54), Punkt(55), Punkt(53), Punkt(56))
            Daemmung_einfuegen(NeuerNode, Punkt(70), Punkt(71), Punkt(69), Punkt(72))
            Daemmung_einfuegen(NeuerNode, Punkt(74), Punkt(75), Punkt(73), Punkt(76))

            '*************************************************************
            'Schließen des Formulars
            NeuerNode.ZoomAll()
            ' Zoom fits the whole detail, then its parent view is activated as MDI child, and the
            ' form closes last. All three run only when a node was created.
            CyCore.Application.OnMdiChildActivate(NeuerNode.ParentView)
            Close()
        End If
    End Sub

#End Region
#Region "Detail90"

    '*************************************************
    'Bauablauf für Detail 90

    Private Sub Detail_90_Setzen()
        '*************************************************
        'Variablen
        Dim i As Integer
        ' A bound of 10 gives slots 0 to 10, but only 1 to 7 are filled below; the others stay
        ' Nothing and the init loop never reads them.
        Dim Material(10) As IAECMaterial

        'Einstellungen im Form
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Anzahl offener Optionen und Materialdicken
        i = 7
        ' The same count i = 7 sets how many selectors and thickness inputs are activated and how
        ' far the init loop runs, so changing it affects all three.
        Materialauswahl_aktivieren(i)
        Materialdicke_aktivieren(i)

        'Einstellung der Materialien
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        ' Slots 4 and 6 look up the same plaster name, so those two selectors start on the same
        ' material.
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        ' Ib runs from 1 to 7, matching the filled slots; slot 0 is never passed to a selector.
        For Ib As Integer = 1 To i
            Auswahl_Material(Ib).InitMaterialSelector(Material(Ib))
        Next

        'Einstellung der Materialdicken
        Materialdicke_1_setzen(0.05, 0.03, 0.1)
        ' In every setter call the first value lies between the second and third, for example 0.05
        ' within 0.03 and 0.2 here.
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        ' Thickness 3 is the only setter given two further arguments, 2 and 0.01.
        Materialdicke_3_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_4_setzen(0.01, 0.005, 0.03)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.005, 0.03)
        ' Thickness 7 gets zero for all three values.
        Materialdicke_7_setzen(0, 0, 0)

        ' Called last, once selectors and thickness inputs are configured.
        Vorlage_Vorschau(90)
    End Sub

    '**********************************************************
    'Vorschaufunktionen
    'Detail 90
    Private Sub Detail_90_Vorschau()
        ' The path literal uses backslashes, and every one is replaced by the platform's directory
        ' separator, so the same literal resolves on file systems with a different separator.
        ' Image.FromFile throws if the file is missing and keeps the file open while the image is
        ' in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_90.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region


End Class
