' Builds thermal-bridge details from form input: one method turns points in the shared Punkt array
' into a PsiTherm view, and the others prepare template 109008's material selectors, preview image
' and geometry. A Setzen method loads default materials into selectors 1 to 8 and sets the
' thickness fields. An Abmessungen method reads those thickness boxes and rebuilds Punkt and
' Wirkungslaenge. A Bauen method draws heat areas, insulation, boundaries, U-value sections and
' labels by fixed Punkt indices. Punkt and Wirkungslaenge are form-level state shared by these
' steps, so the matching Abmessungen has to run before any index is read, and Bauen calls it first
' for that reason.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    Private Sub Detail_109006_Bauen()

        Try
            ' The item data stored with the selected entry is read, not its list position, so the
            ' Select Case below depends on the values attached to the combo entries.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' Runs before anything reads Punkt or Wirkungslaenge, so every polygon, boundary,
            ' U-value section and label below uses the values it leaves in those arrays.
            Detail_109006_Abmessungen()

            Dim view = CyCore.Application.ActiveView
            Dim DetailView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

            ' Leaving here skips Me.Close at the end, so the dialog stays open when no view could
            ' be created.
            If DetailView Is Nothing Then Exit Sub

            'Material aufbau
            Dim Beton = Auswahl_Material(1).AecMaterial
            ' Each variable takes the material currently chosen in the selector with that index,
            ' so changing an index here changes which user choice fills which area below.
            Dim mauer_1 = Auswahl_Material(2).AecMaterial
            Dim mauer_2 = Auswahl_Material(2).AecMaterial
            Dim Dämmung = Auswahl_Material(3).AecMaterial
            Dim Putz_1 = Auswahl_Material(4).AecMaterial
            Dim Putz_2 = Auswahl_Material(5).AecMaterial
            Dim Estrich = Auswahl_Material(6).AecMaterial
            Dim Beton_2 = Auswahl_Material(7).AecMaterial
            Dim Unsichtbar = Auswahl_Material(0).AecMaterial


            Dim Luftschicht = Auswahl_Material_unsichtbar(3).AecMaterial                  'Materiale zeichner

            'Mauer 1 unten 
            Dim polyline As New Geo2D.Poly2
            polyline.AddPoint(Punkt(5))
            polyline.AddPoint(Punkt(6))
            polyline.AddPoint(Punkt(9))
            polyline.AddPoint(Punkt(3))

            ' The four corners are added in order around the outline, so each polygon is a closed
            ' area. Mesh density is chosen per area; this one uses Medium, and the side pieces use
            ' Low.
            DetailView.CreateHeatArea(polyline, Beton, False, eMeshDensity.Medium, False)
            'mauer 1 rechts
            Dim polyline_2 As New Geo2D.Poly2
            polyline_2.AddPoint(Punkt(1))
            polyline_2.AddPoint(Punkt(2))
            polyline_2.AddPoint(Punkt(8))
            polyline_2.AddPoint(Punkt(5))

            DetailView.CreateHeatArea(polyline_2, mauer_1, False, eMeshDensity.Low, False)

            ' The insulation helper takes three corner points here and four at the call for the
            ' upper right wall, so both point counts are accepted.
            Daemmung_einfuegen(DetailView, Punkt(1), Punkt(2), Punkt(5))
            'mauer 2 unten
            Dim polyline_4 As New Geo2D.Poly2
            polyline_4.AddPoint(Punkt(6))
            polyline_4.AddPoint(Punkt(8))
            polyline_4.AddPoint(Punkt(4))
            polyline_4.AddPoint(Punkt(9))

            ' Punkt(8) and Punkt(9) are also corners of the two areas above, so these areas share
            ' edges instead of overlapping or leaving gaps.
            DetailView.CreateHeatArea(polyline_4, mauer_2, False, eMeshDensity.Medium, False)
            Daemmung_einfuegen(DetailView, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(DetailView, Punkt(7), Punkt(10), Punkt(9))

            'Betom oben
            Dim polyline_3 As New Geo2D.Poly2
            polyline_3.AddPoint(Punkt(20))
            polyline_3.AddPoint(Punkt(21))
            polyline_3.AddPoint(Punkt(22))
            polyline_3.AddPoint(Punkt(23))
            polyline_3.AddPoint(Punkt(24))
            polyline_3.AddPoint(Punkt(25))

            ' Six points are added here, making the only non-rectangular outline in this method.
            DetailView.CreateHeatArea(polyline_3, Dämmung, False, eMeshDensity.High, False)
            'mauer links unten
            Dim polyline_6 As New Geo2D.Poly2
            polyline_6.AddPoint(Punkt(30))
            polyline_6.AddPoint(Punkt(37))
            polyline_6.AddPoint(Punkt(38))
            polyline_6.AddPoint(Punkt(35))

            DetailView.CreateHeatArea(polyline_6, Putz_1, False, eMeshDensity.Low, False)

            'mauer links oben
            Dim polyline_5 As New Geo2D.Poly2
            polyline_5.AddPoint(Punkt(40))
            polyline_5.AddPoint(Punkt(38))
            polyline_5.AddPoint(Punkt(68))
            polyline_5.AddPoint(Punkt(43))

            DetailView.CreateHeatArea(polyline_5, Putz_2, False, eMeshDensity.High, False)

            'mauer rechts unten
            Dim polyline_8 As New Geo2D.Poly2
            polyline_8.AddPoint(Punkt(60))
            polyline_8.AddPoint(Punkt(67))
            polyline_8.AddPoint(Punkt(68))
            polyline_8.AddPoint(Punkt(65))

            DetailView.CreateHeatArea(polyline_8, Estrich, False, eMeshDensity.Low, False)
            'mauer rechts oben
            Dim polyline_9 As New Geo2D.Poly2
            polyline_9.AddPoint(Punkt(70))
            polyline_9.AddPoint(Punkt(71))
            polyline_9.AddPoint(Punkt(72))
            polyline_9.AddPoint(Punkt(73))

            DetailView.CreateHeatArea(polyline_9, Beton_2, False, eMeshDensity.High, False)
            ' Insulation is added after the area with the same four corner points, so the
            ' insulation call always sees that area already in the view.
            Daemmung_einfuegen(DetailView, Punkt(72), Punkt(73), Punkt(71), Punkt(70))

            'Aussen 1
            Dim polyline_B_1_1 As New Geo2D.Poly2
            polyline_B_1_1.AddPoint(Punkt(71))
            polyline_B_1_1.AddPoint(Punkt(70))
            polyline_B_1_1.AddPoint(Punkt(67))


            ' The outside boundary follows the open polyline Punkt(71) to Punkt(70) to Punkt(67).
            ' Its colour, text and the temperature and surface-resistance values for Psi and f are
            ' read from the RB_Aussen_1 fields.
            DetailView.CreateHeatBoundary(BoundaryType.outside, polyline_B_1_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Innen 1
            Dim polyline_B_2_1 As New Geo2D.Poly2

            polyline_B_2_1.AddPoint(Punkt(24))
            polyline_B_2_1.AddPoint(Punkt(25))

            ' Inside boundaries are two-point lines; this one runs along the edge from Punkt(24)
            ' to Punkt(25).
            DetailView.CreateHeatBoundary(BoundaryType.inside, polyline_B_2_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            'Innen 2 links
            Dim polyline_B_2_2 As New Geo2D.Poly2
            polyline_B_2_2.AddPoint(Punkt(1))
            polyline_B_2_2.AddPoint(Punkt(3))

            ' The left and right parts of the second inside boundary both start at Punkt(1) and
            ' pass the same RB_Innen_2 settings, so they form one boundary condition split into
            ' two lines.
            DetailView.CreateHeatBoundary(BoundaryType.inside, polyline_B_2_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Innen 2 Rechts
            Dim polyline_B_2_3 As New Geo2D.Poly2
            polyline_B_2_3.AddPoint(Punkt(1))
            polyline_B_2_3.AddPoint(Punkt(37))

            DetailView.CreateHeatBoundary(BoundaryType.inside, polyline_B_2_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' U-Wert Abschnitt 
            Dim V2Z1, V2Z2 As Vector2
            V2Z1 = Punkt(200)
            V2Z2 = Punkt(201)
            ' Each U-value section is a line between two prepared points, labelled U1 or U2, and
            ' uses the Wirkungslaenge entry with the same number; those lengths must already be
            ' set when this runs.
            DetailView.CreateUValueSection(V2Z1, V2Z2, "U1", Wirkungslaenge(1), 1)

            V2Z1 = Punkt(202)
            V2Z2 = Punkt(203)
            DetailView.CreateUValueSection(V2Z1, V2Z2, "U2", Wirkungslaenge(2), 1)

            ' A value of 0 or 1 selects energy only and 2 selects energy plus moisture; any other
            ' value leaves CalculationType as the new view set it.
            Select Case Berechnungsart
                Case 0, 1
                    DetailView.CalculationType = eCalculationType.Energy
                Case 2
                    DetailView.CalculationType = eCalculationType.Energy_and_Mois
            End Select
            ' This matches the same values as Case 0, 1, so dimension chains appear only in
            ' energy-only mode. For example, Berechnungsart = 2 gives the moisture mode and no
            ' chains. Both chains are offset by -0.15.
            If Berechnungsart >= 0 AndAlso Berechnungsart < 2 Then
                Masskette_einfuegen(DetailView, Punkt(220), Punkt(221), -0.15)
                Masskette_einfuegen(DetailView, Punkt(222), Punkt(223), -0.15)
            End If
            'Normtexte
            Text_einfuegen(DetailView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(DetailView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(DetailView, Punkt(212), My.Resources.Name_Auswahl_109_006, HAlignment.Center)


            ' Each flag joins an anchor point with a label point, and the labels run from 1 to 7.
            If Beschriftung = True Then
                Fahne_einfuegen(DetailView, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(DetailView, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(DetailView, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(DetailView, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(DetailView, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(DetailView, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(DetailView, Punkt(252), Punkt(253), "7", "SN")
            End If

            ' The view is zoomed and activated before the form closes, so the user sees the
            ' finished detail.
            DetailView.ZoomAll()
            CyCore.Application.OnMdiChildActivate(DetailView.ParentView)
            Me.Close()
        Catch ex As Exception
            ' Any exception is shown with its stack trace and nothing is closed, so the user can
            ' correct the input and try again.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try

    End Sub


    Private Sub Detail_109008_Setzen()
        ' Material(10) has slots 0 to 10; only 1 to 8 are filled and handed to the selectors.
        Dim Material(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)                         ' nur Feuchte
        Dim _ComboAnzahlMaterialien As Integer = 8
        Materialauswahl_aktivieren(_ComboAnzahlMaterialien)
        Materialdicke_aktivieren(_ComboAnzahlMaterialien)
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)
        ' The loop bound is the same count passed to the activation calls above, so exactly the
        ' enabled selectors get a default material.
        For i = 1 To _ComboAnzahlMaterialien                                                                         ' i = 0 ist der Unsichtbare Material selector, 1 - 8 sind die sichtbaren 
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next
        ' In every call here, the first value lies between the other two; for example, 0.175 falls
        ' within 0.1 to 0.6 for masonry 1.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)                                                                      ' Estrich
        Materialdicke_2_setzen(0.05, 0.03, 0.2)                                                                       ' Dämmung
        Materialdicke_3_setzen(0.2, 0.1, 0.3)                                                                         ' Beton
        Materialdicke_4_setzen(0.01, 0.002, 0.05)                                                                     ' Putz
        Materialdicke_5_setzen(0.175, 0.1, 0.6)                                                                       ' Mauerwerk 1
        Materialdicke_6_setzen(0.1, 0.05, 0.3)                                                                        ' Mauerwerk 2
        Materialdicke_7_setzen(0.015, 0.002, 0.05)                                                                    ' Putz
        Materialdicke_8_setzen(0.12, 0.05, 0.3)                                                                       ' Dach
        Vorlage_Vorschau(109008)
    End Sub

    Private Sub Detail_109008_Vorschau()
        ' The path is written with backslashes and then switched to the platform separator.
        ' Image.FromFile throws if the file is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_109008.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_109008_Abmessungen()

        Dim Dicke_Mauer_Links As Double
        Dim Dicke_Mauer_1 As Double
        Dim Dicke_Mauer_2 As Double

        Dim Dicke_Mauer_4 As Double
        Dim Dicke_Mauer_5 As Double
        Dim Dicke_Mauer_6 As Double

        Dim Dicke_Mauer_7 As Double
        Dim Dicke_Mauer_8 As Double
        Dim gross_raum As Double

        ' CSng converts the box text to Single before it is widened to Double, so an empty or
        ' non-numeric entry throws here, before any point is built.
        Dicke_Mauer_1 = CSng(Dicke_Material_1.Text)
        Dicke_Mauer_2 = CSng(Dicke_Material_2.Text)
        ' Box 3 becomes the thickness of the lowest horizontal layer, which sits below layers 1
        ' and 2.
        Dicke_Mauer_Links = CSng(Dicke_Material_3.Text)
        Dicke_Mauer_4 = CSng(Dicke_Material_4.Text)
        Dicke_Mauer_5 = CSng(Dicke_Material_5.Text)
        Dicke_Mauer_6 = CSng(Dicke_Material_6.Text)
        Dicke_Mauer_7 = CSng(Dicke_Material_7.Text)
        Dicke_Mauer_8 = CSng(Dicke_Material_8.Text)


        ' Layers 4 to 7 lie side by side to the left of x = 0. With the defaults from Setzen
        ' (0.01, 0.175, 0.1 and 0.015), gesamt_Mauer is 0.3.
        Dim gesamt_Mauer As Double: gesamt_Mauer = Dicke_Mauer_4 + Dicke_Mauer_5 + Dicke_Mauer_6 + Dicke_Mauer_7

        Dim winkel As Double = 2

        ' gross_raum is three times the sum of layers 4, 5 and 7, but at least 1. With the
        ' defaults, 0.2 × 3 = 0.6, so gross_raum stays 1. With 0.05, 0.6 and 0.05, it becomes 2.1.
        If (Dicke_Mauer_4 + Dicke_Mauer_5 + Dicke_Mauer_7) * 3 > 1 Then gross_raum = (Dicke_Mauer_4 + Dicke_Mauer_5 + Dicke_Mauer_7) * 3 Else gross_raum = 1

        ' ReDim without Preserve discards points from any earlier detail, so every index read
        ' later must be assigned again below.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        'Raum
        Punkt(1) = New Vector2(0, 0)
        ' The origin is the inner corner; layers 1 and 2 stack downward along negative y from
        ' there.
        Punkt(2) = New Vector2(0, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(3) = New Vector2(gross_raum, 0)
        Punkt(4) = New Vector2(gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2)
        'mauer untenlinke
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Dicke_Mauer_1)
        ' Points 7 and 10 lie halfway through layer 2, splitting it into an upper and a lower
        ' half.
        Punkt(7) = New Vector2(0.02, -Dicke_Mauer_1 - Dicke_Mauer_2 / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(9) = New Vector2(gross_raum, -Dicke_Mauer_1)
        Punkt(10) = New Vector2(gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2 / 2)

        'Decke oben
        Punkt(20) = New Vector2(0 + gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(21) = New Vector2(0, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(22) = New Vector2(0 - gesamt_Mauer, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(23) = New Vector2(0 - gesamt_Mauer - gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2)
        ' Points 24 and 25 lie one layer-3 thickness lower and reach gross_raum past the walls on
        ' both sides.
        Punkt(24) = New Vector2(0 - gesamt_Mauer - gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2 - Dicke_Mauer_Links)
        Punkt(25) = New Vector2(0 + gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2 - Dicke_Mauer_Links)
        'Beton links untern
        Punkt(30) = New Vector2(0, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(35) = New Vector2(Punkt(30).x - Dicke_Mauer_4, Punkt(30).y)

        ' The walls start at y = -(d1 + d2) and rise by d8 + gross_raum, so they end where
        ' Punkt(37) and Punkt(38) sit.
        Punkt(37) = New Vector2(Punkt(30).x, Punkt(30).y + Dicke_Mauer_8 + gross_raum)
        Punkt(38) = New Vector2(Punkt(30).x - Dicke_Mauer_4, Punkt(30).y + Dicke_Mauer_8 + gross_raum)
        ' beton links oben
        Punkt(40) = New Vector2(Punkt(30).x - Dicke_Mauer_4, Punkt(30).y)
        Punkt(41) = New Vector2(Punkt(30).x - Dicke_Mauer_4, Punkt(30).y + Dicke_Mauer_8 + gross_raum)
        Punkt(42) = New Vector2(Punkt(30).x - Dicke_Mauer_4 - Dicke_Mauer_5, Punkt(41).y)
        Punkt(43) = New Vector2(Punkt(30).x - Dicke_Mauer_4 - Dicke_Mauer_5, Punkt(40).y)

        'linke mauern
        Punkt(60) = New Vector2(0 - gesamt_Mauer, -Dicke_Mauer_1 - Dicke_Mauer_2)
        ' Layer 7 is the outermost one at x = -gesamt_Mauer, and Punkt(65) sits d7 to its right.
        Punkt(65) = New Vector2(0 - gesamt_Mauer + Dicke_Mauer_7, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(67) = New Vector2(Punkt(60).x, Punkt(60).y + Dicke_Mauer_8 + gross_raum)
        Punkt(68) = New Vector2(Punkt(60).x + Dicke_Mauer_7, Punkt(60).y + Dicke_Mauer_8 + gross_raum)

        'oben
        Punkt(50) = Punkt(43)
        Punkt(51) = Punkt(42)
        Punkt(52) = Punkt(68)
        Punkt(53) = Punkt(65)
        ' Points 54 and 55 are placed 0.4 above Punkt(50) and Punkt(53).
        Punkt(54) = New Vector2(Punkt(50).x, Punkt(50).y + 0.4)
        Punkt(55) = New Vector2(Punkt(53).x, Punkt(53).y + 0.4)

        ' Between y = -(d1 + d2) and this point lies a band d8 thick at the outer side of the
        ' walls.
        Punkt(70) = New Vector2(0 - gesamt_Mauer, -Dicke_Mauer_1 - Dicke_Mauer_2 + Dicke_Mauer_8)
        ' The helper is given 182 (winkel + 180), the distance gross_raum and Punkt(70) as its
        ' base; Punkt(74) below uses half that distance.
        Punkt(71) = Punkt_XWert_Winkel(winkel + 180, gross_raum, Punkt(70))
        Punkt(72) = New Vector2(0 - gesamt_Mauer - gross_raum, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(73) = New Vector2(0 - gesamt_Mauer, -Dicke_Mauer_1 - Dicke_Mauer_2)
        Punkt(74) = Punkt_XWert_Winkel(winkel + 180, gross_raum / 2, Punkt(70))

        'wirkung länge
        Punkt(200) = punkt(74)
        ' The first U-value section runs straight down from Punkt(74) to the bottom of layer 3.
        Punkt(201) = New Vector2(Punkt(74).x, -Dicke_Mauer_1 - Dicke_Mauer_2 - Dicke_Mauer_Links)
        ' The second section crosses the full wall thickness at half of gross_raum, running from x
        ' = 0 (Punkt(37)) to x = -gesamt_Mauer (Punkt(67)).
        Punkt(202) = New Vector2(Punkt(37).x, gross_raum / 2)
        Punkt(203) = New Vector2(Punkt(67).x, gross_raum / 2)

        'Text 

        Punkt(210) = New Vector2(gross_raum / 2, gross_raum / 2)
        ' This text is centred under the walls at x = -gesamt_Mauer / 2 and sits half of
        ' gross_raum below layer 3.
        Punkt(211) = New Vector2((Punkt(60).x + Punkt(30).x) / 2, -Dicke_Mauer_1 - Dicke_Mauer_2 - Dicke_Mauer_Links - gross_raum / 2)
        Punkt(212) = New Vector2((Punkt(67).x + Punkt(37).x) / 2, Punkt(37).y + 0.3)

        ' maßkete 
        Punkt(220) = New Vector2(Punkt(71).x, Punkt(67).y)
        Punkt(221) = New Vector2(Punkt(70).x, Punkt(67).y)
        Punkt(222) = New Vector2(Punkt(71).x, Punkt(70).y)
        Punkt(223) = New Vector2(Punkt(71).x, Punkt(67).y)

        'Fahnen
        Punkt(240) = New Vector2(gross_raum / 2 + 0.1, Punkt(3).y - Dicke_Mauer_1 / 2)
        Punkt(241) = New Vector2(gross_raum / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(gross_raum / 2 + 0.18, Punkt(3).y - Dicke_Mauer_1 - Dicke_Mauer_2 / 2)
        Punkt(243) = New Vector2(gross_raum / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(gross_raum / 2 + 0.26, Punkt(3).y - Dicke_Mauer_1 - Dicke_Mauer_2 - Dicke_Mauer_Links / 2)
        Punkt(245) = New Vector2(gross_raum / 2 + 0.26, Punkt(3).y + 0.2)

        ' The wall flags anchor at the middle of layers 4 to 7 going left from x = 0. Their labels
        ' share x = 0.125, and their heights step from 0.1 to 0.34 above half of gross_raum.
        Punkt(246) = New Vector2(Punkt(30).x - Dicke_Mauer_4 / 2, gross_raum / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(30).x + 0.125, gross_raum / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(30).x - Dicke_Mauer_4 - Dicke_Mauer_5 / 2, gross_raum / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(30).x + 0.125, gross_raum / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(30).x - Dicke_Mauer_4 - Dicke_Mauer_5 - Dicke_Mauer_6 / 2, gross_raum / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(30).x + 0.125, gross_raum / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(30).x - Dicke_Mauer_4 - Dicke_Mauer_5 - Dicke_Mauer_6 - Dicke_Mauer_7 / 2, gross_raum / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(30).x + 0.125, gross_raum / 2 + 0.34)


        Punkt(254) = New Vector2(0 - gesamt_Mauer - gross_raum / 2 + 0.1, Punkt(3).y - Dicke_Mauer_8 / 2)
        Punkt(255) = New Vector2(0 - gesamt_Mauer - gross_raum / 2 + 0.1, Punkt(3).y + 0.2)

        ' Punkt(220) and Punkt(221) share the y of Punkt(67), so this length depends only on the x
        ' values of Punkt(71) and Punkt(70).
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        ' Punkt(222) and Punkt(223) share the x of Punkt(71), and their y values differ by exactly
        ' gross_raum (for example, 1 with the defaults).
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class
