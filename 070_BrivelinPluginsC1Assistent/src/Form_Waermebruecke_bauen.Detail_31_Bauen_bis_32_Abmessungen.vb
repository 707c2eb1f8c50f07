' Builds and sizes thermal-bridge details 31 and 32 inside Form_Waermebruecke_bauen.
' Detail_31_Bauen first calls Detail_31_Abmessungen to lay out the form-level Punkt and
' Wirkungslaenge arrays. It then turns those indexed points into heat areas, boundary conditions,
' U-value sections, dimension chains, labels and insulation in a new PsiTherm view.
' Detail_32_Setzen presets the form for detail 32, and Detail_32_Abmessungen recomputes Punkt and
' Wirkungslaenge from the thickness text boxes. Because the point arrays are shared form state, a
' build step depends on the matching dimension step having just run with the same index layout.
Imports Torvolio.CaltaRa
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the calculation mode and lets Detail_31_Abmessungen lay out the points. It then builds
    ''' detail 31 in a PsiTherm view created from the active view and closes the form.
    ''' </summary>
    Private Sub Detail_31_Bauen()
        '-------------------------------------------------------------
        ' DETAIL 31 in PSI-Therm erzeugen
        '-------------------------------------------------------------

        Dim aktive_Berechnungsart As Integer

        '-------------------------------------------------------------
        ' Punkte & Wirkungslängen definieren
        '-------------------------------------------------------------

        aktive_Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)    ' Auswahl der Berechnungsart
        ' Has to run before any Punkt or Wirkungslaenge index below is read, so that the geometry
        ' reflects the current form inputs.
        Detail_31_Abmessungen()

        '-------------------------------------------------------------
        ' Detail aufbauen
        '-------------------------------------------------------------

        Dim View As CyCore.IView = CyCore.Application.ActiveView

        Dim NewView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

        ' If the PsiTherm view cannot be created, the whole build is skipped and the form stays
        ' open, since Me.Close sits inside this If.
        If Not NewView Is Nothing Then

            '-------------------------------------------------------------
            ' Detaildefinition
            '-------------------------------------------------------------

            Dim Polygon As Poly2
            Dim Material As IAECMaterial

            ' Each heat area gets a fresh Poly2 whose corners are added in ring order; reusing one
            ' instance would append to the previous outline. Materials come from the
            ' Auswahl_Material selectors by index, so selector 6 feeds two areas and selector 2
            ' feeds two others.
            Polygon = New Poly2

            Polygon.AddPoint(Punkt(2))
            Polygon.AddPoint(Punkt(3))
            Polygon.AddPoint(Punkt(7))
            Polygon.AddPoint(Punkt(9))
            Polygon.AddPoint(Punkt(8))
            Polygon.AddPoint(Punkt(6))
            Material = Auswahl_Material(5).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Coarse, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(12))
            Polygon.AddPoint(Punkt(14))
            Polygon.AddPoint(Punkt(16))
            Polygon.AddPoint(Punkt(15))
            Material = Auswahl_Material(6).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Fine, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(15))
            Polygon.AddPoint(Punkt(16))
            Polygon.AddPoint(Punkt(18))
            Polygon.AddPoint(Punkt(17))
            Material = Auswahl_Material(7).AecMaterial
            ' This area is the only one created with the last flag set to True.
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Normal, True)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(7))
            Polygon.AddPoint(Punkt(10))
            Polygon.AddPoint(Punkt(12))
            Polygon.AddPoint(Punkt(13))
            Polygon.AddPoint(Punkt(11))
            Polygon.AddPoint(Punkt(9))
            Material = Auswahl_Material(6).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Normal, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(10))
            Polygon.AddPoint(Punkt(3))
            Polygon.AddPoint(Punkt(22))
            Polygon.AddPoint(Punkt(23))
            Material = Auswahl_Material(3).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Coarse, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(1))
            Polygon.AddPoint(Punkt(2))
            Polygon.AddPoint(Punkt(22))
            Polygon.AddPoint(Punkt(5))
            Material = Auswahl_Material(4).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Fine, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(24))
            Polygon.AddPoint(Punkt(25))
            Polygon.AddPoint(Punkt(27))
            Polygon.AddPoint(Punkt(26))
            Material = Auswahl_Material(2).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Fine, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(14))
            Polygon.AddPoint(Punkt(23))
            Polygon.AddPoint(Punkt(28))
            Polygon.AddPoint(Punkt(26))
            Material = Auswahl_Material(2).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Normal, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(25))
            Polygon.AddPoint(Punkt(27))
            Polygon.AddPoint(Punkt(28))
            Polygon.AddPoint(Punkt(29))
            Material = Auswahl_Material(1).AecMaterial
            NewView.CreateHeatArea(Polygon, Material, False, eMeshDensity.Normal, False)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(20))
            Polygon.AddPoint(Punkt(21))
            Polygon.AddPoint(Punkt(8))
            Polygon.AddPoint(Punkt(19))
            Material = Auswahl_Material(0).AecMaterial
            ' Only this area passes True as the third flag; it uses selector 0 and the finest mesh
            ' density.
            NewView.CreateHeatArea(Polygon, Material, True, eMeshDensity.VeryFine, False)

            '-------------------------------------------------------------
            ' Wärmedurchgangszahlrandbedingungen hinzufügen
            '-------------------------------------------------------------

            Polygon = New Poly2

            ' The outside boundary is an open polyline through four points, while the inside and
            ' free boundaries below are two-point segments. Each call takes its colour, text and
            ' the Psi and f temperature and surface-resistance values from the matching RB_
            ' fields.
            Polygon.AddPoint(Punkt(17))
            Polygon.AddPoint(Punkt(13))
            Polygon.AddPoint(Punkt(11))
            Polygon.AddPoint(Punkt(8))
            NewView.CreateHeatBoundary(BoundaryType.outside, Polygon, RB_Aussen_1_Farbe, RB_Aussen_1_Text, _
                                       RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(18))
            Polygon.AddPoint(Punkt(24))
            NewView.CreateHeatBoundary(BoundaryType.inside, Polygon, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                                       RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(24))
            Polygon.AddPoint(Punkt(29))
            NewView.CreateHeatBoundary(BoundaryType.inside, Polygon, RB_Innen_3_Farbe, RB_Innen_3_Text, _
                                       RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(5))
            Polygon.AddPoint(Punkt(1))
            NewView.CreateHeatBoundary(BoundaryType.free, Polygon, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, _
                                       RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

            Polygon = New Poly2

            Polygon.AddPoint(Punkt(1))
            Polygon.AddPoint(Punkt(6))
            NewView.CreateHeatBoundary(BoundaryType.free, Polygon, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, _
                                       RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

            '-------------------------------------------------------------
            ' Temperaturen einstellen
            '-------------------------------------------------------------

            Dim Temperaturpunkt_1 As Vector2
            Dim Temperaturpunkt_2 As Vector2

            ' U1 spans Punkt 30 to 31 with Wirkungslaenge(1) and U2 spans Punkt 32 to 33 with
            ' Wirkungslaenge(2); the two sections differ in their last argument, 1 versus 0.6.
            Temperaturpunkt_1 = Punkt(30)
            Temperaturpunkt_2 = Punkt(31)
            NewView.CreateUValueSection(Temperaturpunkt_1, Temperaturpunkt_2, "U1", Wirkungslaenge(1), 1)

            Temperaturpunkt_1 = Punkt(32)
            Temperaturpunkt_2 = Punkt(33)
            NewView.CreateUValueSection(Temperaturpunkt_1, Temperaturpunkt_2, "U2", Wirkungslaenge(2), 0.6)

            ' Item data 0 and 1 both give a plain Ra calculation, and 2 combines the Ra and U
            ' flags with a bitwise Or. Any other value leaves CalculationType as the view was
            ' created.
            Select Case aktive_Berechnungsart
                Case 0, 1
                    NewView.CalculationType = eCalculationType.Ra

                Case 2
                    NewView.CalculationType = eCalculationType.Ra Or eCalculationType.U
            End Select

            '-------------------------------------------------------------
            ' Abmessungen einfügen
            '-------------------------------------------------------------
            Masskette_einfuegen(NewView, Punkt(40), Punkt(41), -0.2, "AW")
            ' The two dimension chains use the index pairs 40/41 and 42/43 and offsets of opposite
            ' sign.
            Masskette_einfuegen(NewView, Punkt(42), Punkt(43), 0.2, "AG")

            '-------------------------------------------------------------
            ' Beschriftung einfügen
            '-------------------------------------------------------------

            Text_einfuegen(NewView, Punkt(45), My.Resources.Text_Beheizt)
            Text_einfuegen(NewView, Punkt(46), My.Resources.Text_Unbeheizt)
            ' The title is centred at Punkt(100); the two labels above use Text_einfuegen's
            ' default alignment.
            Text_einfuegen(NewView, Punkt(100), My.Resources.Name_Auswahl_31, HAlignment.Center)

            '-------------------------------------------------------------
            ' Dämmung verstärken
            '-------------------------------------------------------------
            Daemmung_einfuegen(NewView, Punkt(24), Punkt(26), Punkt(25))
            ' Insulation reinforcement is added only after all heat areas and boundaries exist,
            ' each call taking three points of the geometry already built.
            Daemmung_einfuegen(NewView, Punkt(14), Punkt(23), Punkt(26))

            Daemmung_einfuegen(NewView, Punkt(7), Punkt(10), Punkt(9))
            Daemmung_einfuegen(NewView, Punkt(13), Punkt(11), Punkt(12))

            Daemmung_einfuegen(NewView, Punkt(12), Punkt(14), Punkt(15))
            Daemmung_einfuegen(NewView, Punkt(1), Punkt(5), Punkt(2))

            '-------------------------------------------------------------
            ' ZoomAll und aktualisieren
            '-------------------------------------------------------------

            NewView.ZoomAll()
            ' Zooming first and then activating the parent view brings the finished detail up in
            ' the host; the dialog closes only after that.
            CyCore.Application.OnMdiChildActivate(NewView.ParentView)

            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Presets the form for detail 32: calculation options, seven material selectors with default
    ''' materials, thickness values per field, and the preview for template 32.
    ''' </summary>
    Private Sub Detail_32_Setzen()
        '-------------------------------------------------------------
        ' DETAIL 32 - Vorbelegungen
        '-------------------------------------------------------------

        Dim AktiveAuswahl As Integer
        ' Indexed from 1 to match the selector numbers; entries 0 and 8 to 10 stay unset and the
        ' loop below never reads them.
        Dim MatNewVorlage(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        '-------------------------------------------------------------
        ' Materialauswahl
        '-------------------------------------------------------------

        AktiveAuswahl = 7
        ' Enables seven material selectors and thickness fields, the same count the loop below
        ' initialises.
        Materialauswahl_aktivieren(AktiveAuswahl)
        Materialdicke_aktivieren(AktiveAuswahl)

        ' Each preset is looked up by the name held in a Material_ field; selectors 2 and 6 both
        ' start on the same insulation material.
        MatNewVorlage(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        MatNewVorlage(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        MatNewVorlage(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        MatNewVorlage(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        MatNewVorlage(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        MatNewVorlage(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        MatNewVorlage(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        For i = 1 To AktiveAuswahl

            Auswahl_Material(i).InitMaterialSelector(MatNewVorlage(i))

        Next i

        '-------------------------------------------------------------
        ' Materialdicken setzen
        '-------------------------------------------------------------

        Materialdicke_1_setzen(5 / 100, 3 / 100, 10 / 100)
        ' Values are written as hundredths, e.g. 5 / 100 = 0.05. Materialdicke_3 takes two extra
        ' arguments and material 7 gets all zeros.
        Materialdicke_2_setzen(5 / 100, 3 / 100, 20 / 100)
        Materialdicke_3_setzen(20 / 100, 14 / 100, 30 / 100, 2, 1 / 100)
        Materialdicke_4_setzen(1 / 100, 0.5 / 100, 3 / 100)
        Materialdicke_5_setzen(30 / 100, 24 / 100, 60 / 100)
        Materialdicke_6_setzen(5 / 100, 3 / 100, 10 / 100)
        Materialdicke_7_setzen(0, 0, 0)

        '-------------------------------------------------------------
        ' Vorlage Aktualisieren
        '-------------------------------------------------------------

        Vorlage_Vorschau(32)

    End Sub

    Private Sub Detail_32_Vorschau()
        ' Builds the path with backslashes and then swaps them for the platform separator, so it
        ' also resolves where the separator is '/'. Image.FromFile throws if the picture is
        ' missing.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_32.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Recomputes the detail-32 points and both effective lengths from the text boxes
    ''' Dicke_Material_1 to Dicke_Material_6 (d1 to d6 below). Layers 1 to 3 are stacked downward
    ''' from y = 0, and the wall of thickness d4 + d5 is centred on x = -0.035, the middle of the
    ''' 0.07-wide strip between x = -0.07 and 0.
    ''' </summary>
    Private Sub Detail_32_Abmessungen()
        '-------------------------------------------------------------
        ' DETAIL 32 - Punkte & Wirkungslängen
        '-------------------------------------------------------------

        Dim DachTiefe_W_Leitung As Double    'Punkte
        Dim Abstand_Punkte_x As Double
        Dim Abstand_Punkte_y As Double
        Dim Dachtiefe As Double

        '-------------------------------------------------------------
        ' Ermittlung der Wirkungslängen
        '-------------------------------------------------------------

        If (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
            DachTiefe_W_Leitung = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
        Else
            DachTiefe_W_Leitung = 1
        End If

        ' ReDim without Preserve drops the previous points, so indices not assigned below (0, 36
        ' to 39, 44 and 47 to 99) hold only default values afterward.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        '-------------------------------------------------------------
        ' Detailpunkte setzen
        '-------------------------------------------------------------

        Abstand_Punkte_x = 0.07
        ' Centres the wall: with d4 + d5 = 0.31 this is 0.155 - 0.035 = 0.12. That puts the left
        ' face at -0.07 - 0.12 = -0.19 (Punkt 4), the right face at -0.19 + 0.31 = 0.12 (Punkt 1),
        ' and the centre at -0.035.
        Abstand_Punkte_y = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) / 2 - Abstand_Punkte_x / 2
        ' This fixed depth is used only for Punkt(7) and Punkt(9); the other lower points use d3
        ' and DachTiefe_W_Leitung instead.
        Dachtiefe = 0.5

        ' Points 1 to 4 share the bottom of layer 3, y = -(d1 + d2 + d3). Their x values step in
        ' from the wall's left face by d4 + d5, d5, d6 and 0.
        Punkt(1) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(2) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(3) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_6.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))

        Punkt(4) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))

        ' Points 5, 6 and 8 lie a further DachTiefe_W_Leitung below that line.
        Punkt(5) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung)
        Punkt(6) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung)

        Punkt(7) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_6.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - Dachtiefe)

        Punkt(8) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung)
        Punkt(9) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - Dachtiefe)

        ' Points 10 to 16 sit on the underside of layers 1 and 2, y = -(d1 + d2). Points 11 and 13
        ' are raised by d6, and 15 and 16 by a fixed 0.01, giving a thin band across the strip
        ' from x = -0.07 to 0.
        Punkt(10) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_6.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))

        Punkt(11) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text))

        Punkt(12) = New Vector2(0 - Abstand_Punkte_x, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(13) = New Vector2(0 - Abstand_Punkte_x, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text))

        Punkt(14) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(15) = New Vector2(0 - Abstand_Punkte_x, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.01)
        Punkt(16) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.01)

        ' Points 17 and 18 end the strip DachTiefe_W_Leitung above the origin. Points 19 to 21
        ' extend a block 1 to the left of the wall, from 0.2 below the d6 level down to the wall
        ' bottom. Points 22, 23, 28 and 29 place the right edge DachTiefe_W_Leitung beyond the
        ' wall's right face.
        Punkt(17) = New Vector2(0 - Abstand_Punkte_x, 0 + DachTiefe_W_Leitung)
        Punkt(18) = New Vector2(0, 0 + DachTiefe_W_Leitung)
        Punkt(19) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text) - 0.2)
        Punkt(20) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y - 1, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text) - 0.2)
        Punkt(21) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y - 1, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung)
        Punkt(22) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + DachTiefe_W_Leitung, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(23) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + DachTiefe_W_Leitung, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))

        ' Points 24 to 27 outline a 0.02-wide band over the depth of layer 1, starting at the
        ' origin.
        Punkt(24) = New Vector2(0, 0)
        Punkt(25) = New Vector2(0 + 0.02, 0)
        Punkt(26) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text))
        Punkt(27) = New Vector2(0 + 0.02, 0 - CSng(Dicke_Material_1.Text))
        Punkt(28) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + DachTiefe_W_Leitung, 0 - CSng(Dicke_Material_1.Text))
        Punkt(29) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + DachTiefe_W_Leitung, 0)

        ' Section points lie at half of DachTiefe_W_Leitung: 30 and 31 across the strip above the
        ' origin, and 32 to 34 across the wall below layer 3. Punkt 35 and the label points 45 and
        ' 46 are shifted the same half distance to the right.
        Punkt(30) = New Vector2(0, 0 + DachTiefe_W_Leitung / 2)
        Punkt(31) = New Vector2(0 - Abstand_Punkte_x, 0 + DachTiefe_W_Leitung / 2)
        Punkt(32) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung / 2)
        Punkt(33) = New Vector2(0 - Abstand_Punkte_x - Abstand_Punkte_y, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung / 2)
        Punkt(34) = New Vector2(0, 0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - DachTiefe_W_Leitung / 2)

        Punkt(35) = New Vector2(0 + DachTiefe_W_Leitung / 2, 0)

        ' Dimension points share Punkt(8)'s x, the wall's left face. Points 40 to 41 run from the
        ' layer 1+2 underside up to the strip top, and 42 to 43 run from the wall bottom up to
        ' that underside, matching the index pairs Detail_31_Bauen passes to Masskette_einfuegen.
        Punkt(40) = New Vector2(Punkt(8).x, Punkt(10).y)
        Punkt(41) = New Vector2(Punkt(8).x, Punkt(17).y)
        Punkt(42) = New Vector2(Punkt(8).x, Punkt(8).y)
        Punkt(43) = New Vector2(Punkt(8).x, Punkt(10).y)

        Punkt(45) = New Vector2(Punkt(35).x, Punkt(30).y)
        Punkt(46) = New Vector2(Punkt(35).x, Punkt(34).y)

        ' The title anchor sits 0.3 above the top of the strip.
        Punkt(100) = New Vector2(Punkt(18).x, Punkt(18).y + 0.3)

        ' With DachTiefe_W_Leitung = 1, d1 = 0.05, d2 = 0.05 and d3 = 0.20, Wirkungslaenge(1) =
        ' 1.10 and Wirkungslaenge(2) = 1.20. Index 0 is left unset.
        Wirkungslaenge(1) = DachTiefe_W_Leitung + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)
        Wirkungslaenge(2) = DachTiefe_W_Leitung + CSng(Dicke_Material_3.Text)

    End Sub

End Class
