' Builds predefined thermal-bridge details on a form, one group of methods per detail number. A
' *_Setzen method prepares the form: it picks the calculation choices, opens the needed number of
' material layers, preselects materials, sets thickness ranges and shows the preview template. A
' *_Abmessungen method reads the thickness text boxes and fills the shared Punkt and
' Wirkungslaenge arrays with node coordinates. A *_Bauen method calls its Abmessungen first,
' creates a PsiTherm view, and adds to it heat areas, boundaries, U-value sections, dimensions,
' texts and insulation hatching built from those points. The selectors must already have been
' initialised by the matching Setzen, because Bauen reads their AecMaterial values.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.PrilaZo
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds detail 42 into a new PsiTherm view and then closes the form; it does nothing visible
    ''' if the view cannot be created.
    ''' </summary>
    Private Sub Detail_42_Bauen()
        ' Abmessungen Knotenpunkte und vorhandene Materialien
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Must run before any Punkt or Wirkungslaenge entry is read below, because it refills
        ' those shared arrays for this detail.
        Detail_42_Abmessungen() '-----------> Build Measurement Sub
        ' Detail erzeugen
        Dim ActiveView As CyCore.IView = CyCore.Application.ActiveView
        ' If this returns Nothing, the whole block below is skipped and the form stays open, so
        ' the user can try again.
        Dim psiView As IPsiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ActiveView, 20)
        '-----------------
        If Not (psiView Is Nothing) Then
            ' Each heat area is a fresh Poly2 whose corners are added in order around its outline;
            ' reusing one Poly2 for several calls would join the outlines into a single area.
            Dim dieFlaeche As Poly2
            Dim dasMaterial As Torvolio.CaltaRa.Materials.IAECMaterial
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(1))
            dieFlaeche.AddPoint(Punkt(2))
            dieFlaeche.AddPoint(Punkt(6))
            dieFlaeche.AddPoint(Punkt(9))
            dieFlaeche.AddPoint(Punkt(11))
            dieFlaeche.AddPoint(Punkt(5))
            ' Auswahl_Material slots are numbered as in the matching Setzen method, so a slot
            ' number here picks whatever material the user left in that selector.
            dasMaterial = Auswahl_Material(1).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(2))
            dieFlaeche.AddPoint(Punkt(23))
            dieFlaeche.AddPoint(Punkt(24))
            dieFlaeche.AddPoint(Punkt(6))
            dasMaterial = Auswahl_Material(2).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity2, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(3))
            dieFlaeche.AddPoint(Punkt(7))
            dieFlaeche.AddPoint(Punkt(28))
            dieFlaeche.AddPoint(Punkt(10))
            dieFlaeche.AddPoint(Punkt(24))
            dieFlaeche.AddPoint(Punkt(23))
            dasMaterial = Auswahl_Material(3).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity1, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(3))
            dieFlaeche.AddPoint(Punkt(4))
            dieFlaeche.AddPoint(Punkt(8))
            dieFlaeche.AddPoint(Punkt(7))
            dasMaterial = Auswahl_Material(4).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(25))
            dieFlaeche.AddPoint(Punkt(26))
            dieFlaeche.AddPoint(Punkt(27))
            dieFlaeche.AddPoint(Punkt(28))
            ' Slot 4 is used a second time here, so two separate outlines get the same material.
            dasMaterial = Auswahl_Material(4).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(9))
            dieFlaeche.AddPoint(Punkt(10))
            dieFlaeche.AddPoint(Punkt(16))
            dieFlaeche.AddPoint(Punkt(15))
            dasMaterial = Auswahl_Material(7).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(11))
            dieFlaeche.AddPoint(Punkt(12))
            dieFlaeche.AddPoint(Punkt(13))
            dieFlaeche.AddPoint(Punkt(14))
            dasMaterial = Auswahl_Material(6).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(15))
            dieFlaeche.AddPoint(Punkt(16))
            dieFlaeche.AddPoint(Punkt(18))
            dieFlaeche.AddPoint(Punkt(17))
            dasMaterial = Auswahl_Material(5).AecMaterial
            ' Within this detail, only the area that uses slot 5 passes True as the last argument;
            ' all other areas pass False.
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity1, True)
            ' Randbedingungen
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(18))
            dieFlaeche.AddPoint(Punkt(25))
            dieFlaeche.AddPoint(Punkt(26))
            dieFlaeche.AddPoint(Punkt(27))
            dieFlaeche.AddPoint(Punkt(8))
            dieFlaeche.AddPoint(Punkt(4))
            ' Boundaries are open polylines along the outer edge of the areas, not closed areas;
            ' this one runs along the outside and uses the RB_Aussen_1 settings.
            psiView.CreateHeatBoundary(BoundaryType.outside, dieFlaeche, RB_Aussen_1_Farbe, RB_Aussen_1_Text,
                     RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(17))
            dieFlaeche.AddPoint(Punkt(12))
            dieFlaeche.AddPoint(Punkt(13))
            dieFlaeche.AddPoint(Punkt(14))
            dieFlaeche.AddPoint(Punkt(5))
            dieFlaeche.AddPoint(Punkt(1))
            ' The inside boundary uses the RB_Innen_2 settings and follows the opposite edge of
            ' the detail.
            psiView.CreateHeatBoundary(BoundaryType.inside, dieFlaeche, RB_Innen_2_Farbe, RB_Innen_2_Text,
                    RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            ' Each U-value section is a cut between two nodes, labelled U1 or U2, and uses the
            ' effective length computed by the Abmessungen method.
            psiView.CreateUValueSection(Punkt(21), Punkt(22), "U1", Wirkungslaenge(1), 1)
            psiView.CreateUValueSection(Punkt(19), Punkt(20), "U2", Wirkungslaenge(2), 1)
            ' The combo item data, not the visible index, decides the mode: 0 and 1 give a
            ' temperature calculation, 2 rates the whole detail, and any other value leaves
            ' CalculationType as the view created it.
            Select Case Berechnungsart
                Case 0, 1
                    psiView.CalculationType = eCalculationType.eTemperature
                Case 2
                    psiView.CalculationType = eCalculationType.eGanzesDetailBewerten
            End Select
            Masskette_einfuegen(psiView, Punkt(30), Punkt(31), -0.2, "AW")
            Masskette_einfuegen(psiView, Punkt(32), Punkt(33), -0.2, "AAW")
            Text_einfuegen(psiView, Punkt(34), My.Resources.Text_Beheizt)
            Text_einfuegen(psiView, Punkt(100), My.Resources.Name_Auswahl_42, HAlignment.Center)
            ' damit die Bemaßung mit erfasst wird bei der Dämmungstriche
            Daemmung_einfuegen(psiView, Punkt(10), Punkt(9), Punkt(15))
            Daemmung_einfuegen(psiView, Punkt(10), Punkt(28), Punkt(9))
            Daemmung_einfuegen(psiView, Punkt(7), Punkt(3), Punkt(23))
            ' Ansicht sinnvoll anpassen
            psiView.ZoomAll()
            ' The view is zoomed and handed on before the form is closed, so the user ends up
            ' looking at the finished detail.
            CyCore.Application.OnMdiChildActivate(psiView.ParentView)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 43 with seven material layers, preselected materials and
    ''' thickness limits, then shows its preview.
    ''' </summary>
    Private Sub Detail_43_Setzen()
        Dim Schichten_Anzahl As Integer
        ' Indices 0 to 10 exist, but only 1 to Schichten_Anzahl are filled and read, so up to ten
        ' layers would fit.
        Dim Material_Vorwahl(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Berechungsart_Setzen(1, False, False, False, False, False, False)
        ' This count controls how many selectors and thickness fields are opened and how many
        ' slots the loop below initialises; it must match the number of Material_Vorwahl entries
        ' set here.
        Schichten_Anzahl = 7 '=========> Anzahl Ebenen/Materialien
        ' Erforderliche Anzahl aufklappen
        Materialauswahl_aktivieren(Schichten_Anzahl)
        ' Materialdicke einstellen
        Materialdicke_aktivieren(Schichten_Anzahl)
        ' Materialien vorwählen
        Material_Vorwahl(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Material_Vorwahl(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Vorwahl(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Material_Vorwahl(4) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material_Vorwahl(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fensterbank)
        Material_Vorwahl(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Vorwahl(7) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        For M As Integer = 1 To Schichten_Anzahl
            Auswahl_Material(M).InitMaterialSelector(Material_Vorwahl(M))
        Next
        ' Dicke des Materials setzen. (Minimum, Standard, Maximum)
        Materialdicke_1_setzen(0.015, 0.01, 0.03)
        Materialdicke_2_setzen(0.12, 0.1, 0.4)
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        ' Layers 4 to 7 get zeros for all three values, because Detail_43_Abmessungen reads only
        ' thickness fields 1 to 3.
        Materialdicke_4_setzen(0, 0, 0)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)
        ' Shows the preview for detail number 43.
        Vorlage_Vorschau(43)
    End Sub

    Private Sub Detail_43_Vorschau()
        ' The path is built with backslashes and then converted to the platform separator, so the
        ' same string also works where the separator is '/'. Image.FromFile throws if the file is
        ' missing.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\" & "Bild_43.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes the node coordinates for detail 43. Only the thickness text boxes 1 to 3 come from
    ''' the user; the other sizes are fixed local values.
    ''' </summary>
    Private Sub Detail_43_Abmessungen()
        Dim Hoehe As Double
        ' Die Höhe hängt mit der Dicke der anderen Materialien zusammen.
        ' Es sollte wenigstens 3mal so hoch sein wie die Summe der anderen Materialien.
        If ((CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1.0!) Then
            Hoehe = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            Hoehe = 1.0!
        End If
        ' ReDim without Preserve clears every point from an earlier detail, so each index used by
        ' Detail_43_Bauen must be assigned below.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)
        ' These locals are fixed sizes in metres, independent of the form fields; Materialdicke_3
        ' here is not the same as the Dicke_Material_3 text box.
        Dim Materialdicke_3 = 0.07
        Dim Dicke_Daemmung = 0.02
        Dim Dicke_Holzwerkstoffplatte = 0.05
        Dim Dicke_Fenster = 0.01
        Dim Dicke_Fensterbank = 0.08
        ' Knotenpunkte und Abmessungen
        Punkt(1) = New Vector2(0.0!, 0.0!)
        ' With Dicke_Material_2 = 0.12 and Dicke_Material_3 = 0.015: x = -0.07 + 0.12 + 0.015 +
        ' 0.05 = 0.115, so the strip from Punkt(1) to Punkt(3) is 0.115 wide and 0.02 deep.
        Punkt(2) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + Dicke_Holzwerkstoffplatte, 0.0!)
        Punkt(3) = New Vector2(Punkt(2).x, -Dicke_Daemmung)
        Punkt(4) = New Vector2(Punkt(1).x, Punkt(3).y)
        Punkt(5) = New Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(6) = New Vector2(Punkt(4).x, Hoehe)
        Punkt(7) = New Vector2(Punkt(6).x - Materialdicke_3, Hoehe)
        Punkt(8) = New Vector2(Punkt(5).x - Materialdicke_3, Punkt(5).y)
        Punkt(9) = New Vector2(Punkt(8).x, Punkt(8).y)
        ' With Dicke_Material_2 = 0.12 this x is 0.05. Points 10 to 17, 23, 25 and 28 share it, so
        ' the areas for slots 2, 6 and 7 stack along y between x = -0.07 and x = 0.05.
        Punkt(10) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), -Dicke_Daemmung)
        Punkt(11) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), -Dicke_Daemmung - Dicke_Fenster)
        ' Several points repeat coordinates of others (12 and 13, 9 and 8, 25 and 10, 27 and 14,
        ' 28 and 16), so each area outline can use its own set of indices.
        Punkt(12) = New Vector2(-Materialdicke_3, -Dicke_Daemmung - Dicke_Fenster)
        Punkt(13) = New Vector2(-Materialdicke_3, -Dicke_Daemmung - Dicke_Fenster)
        Punkt(14) = New Vector2(-Materialdicke_3, -Dicke_Daemmung - Dicke_Fenster - Dicke_Fensterbank)
        Punkt(15) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), -Dicke_Daemmung - Dicke_Fenster)
        Punkt(16) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), -Dicke_Daemmung - Dicke_Fenster - Dicke_Fensterbank)
        Punkt(17) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), -Dicke_Daemmung - Hoehe)
        Punkt(18) = New Vector2(-Materialdicke_3, -Dicke_Daemmung - Hoehe)
        Punkt(19) = New Vector2(-Materialdicke_3, Punkt(18).y)
        ' Points 19 to 22 bound the layer for slot 3, which lies left of x = -0.07 and is
        ' Dicke_Material_3 wide, from y = -0.02 - Hoehe up to 0.03.
        Punkt(20) = New Vector2(-Materialdicke_3, 0.03)
        Punkt(21) = New Vector2(-Materialdicke_3 - CSng(Dicke_Material_3.Text), Punkt(19).y)
        Punkt(22) = New Vector2(-Materialdicke_3 - CSng(Dicke_Material_3.Text), Punkt(20).y)
        Punkt(23) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), Punkt(17).y)
        Punkt(24) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_1.Text), Punkt(18).y)
        Punkt(25) = New Vector2(Punkt(10).x, Punkt(10).y)
        Punkt(26) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_1.Text), Punkt(25).y)
        Punkt(27) = New Vector2(-Materialdicke_3, -Dicke_Daemmung - Dicke_Fenster - Dicke_Fensterbank)
        Punkt(28) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text), -Dicke_Daemmung - Dicke_Fenster - Dicke_Fensterbank)
        ' Erweiterung Texte und Bemaßung
        Punkt(90) = New Vector2(0.4, -0.3)
        Punkt(92) = New Vector2(-Materialdicke_3, 0.0 + Hoehe)
        Punkt(93) = New Vector2(-Materialdicke_3, 0.0!)
        Punkt(94) = New Vector2(-Materialdicke_3, 0.0!)
        Punkt(95) = New Vector2(-Materialdicke_3, 0 - Hoehe)
        ' Points 96 and 97 give a horizontal cut at half the height through the area between x =
        ' -0.07 and 0; points 98 and 99 give a cut at minus half the height across all layers.
        Punkt(96) = New Vector2(0.0!, 0.0 + Hoehe / 2)
        Punkt(97) = New Vector2(-Materialdicke_3, Hoehe / 2)
        Punkt(98) = New Vector2(-Materialdicke_3 + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text), -Hoehe / 2)
        Punkt(99) = New Vector2(-Materialdicke_3 - CSng(Dicke_Material_3.Text), -Hoehe / 2)
        Punkt(100) = New Vector2(Punkt(6).x, Punkt(6).y + 0.3)
        ' Erweiterte Parameter für die Berecnhung als Wärmebrücke
        Wirkungslaenge(1) = Hoehe
        Wirkungslaenge(2) = Hoehe
    End Sub

    ''' <summary>
    ''' Builds detail 43 the same way as detail 42, but with the node layout from
    ''' Detail_43_Abmessungen and a different assignment of slots to areas.
    ''' </summary>
    Private Sub Detail_43_Bauen()
        ' Abmessungen Knotenpunkte und vorhandene Materialien
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_43_Abmessungen() '-----------> Build Measurement Sub
        ' Detail erzeugen
        Dim ActiveView As CyCore.IView = CyCore.Application.ActiveView
        Dim psiView As IPsiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ActiveView, 20)
        '-----------------
        If Not (psiView Is Nothing) Then
            Dim dieFlaeche As Poly2
            Dim dasMaterial As Torvolio.CaltaRa.Materials.IAECMaterial
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(1))
            dieFlaeche.AddPoint(Punkt(2))
            dieFlaeche.AddPoint(Punkt(3))
            dieFlaeche.AddPoint(Punkt(4))
            dasMaterial = Auswahl_Material(5).AecMaterial
            ' Slot 5 fills the strip from x = 0 to 0.115 and y = -0.02 to 0, using the example
            ' sizes.
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(5))
            dieFlaeche.AddPoint(Punkt(6))
            dieFlaeche.AddPoint(Punkt(7))
            dieFlaeche.AddPoint(Punkt(8))
            dasMaterial = Auswahl_Material(4).AecMaterial
            ' Slot 4 fills the area from x = -0.07 to 0 between y = -0.02 and Hoehe; only this
            ' area passes True as the last argument in this detail.
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity1, True)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(13))
            dieFlaeche.AddPoint(Punkt(14))
            dieFlaeche.AddPoint(Punkt(16))
            dieFlaeche.AddPoint(Punkt(15))
            dasMaterial = Auswahl_Material(7).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity2, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(27))
            dieFlaeche.AddPoint(Punkt(18))
            dieFlaeche.AddPoint(Punkt(17))
            dieFlaeche.AddPoint(Punkt(28))
            dasMaterial = Auswahl_Material(2).AecMaterial
            ' Slot 2 fills the lowest strip between x = -0.07 and 0.05, from y = -0.02 - Hoehe up
            ' to -0.11; slot 6 above it covers -0.03 to -0.02, and slot 7 between them covers
            ' -0.11 to -0.03.
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity2, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(9))
            dieFlaeche.AddPoint(Punkt(10))
            dieFlaeche.AddPoint(Punkt(11))
            dieFlaeche.AddPoint(Punkt(12))
            dasMaterial = Auswahl_Material(6).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(22))
            dieFlaeche.AddPoint(Punkt(21))
            dieFlaeche.AddPoint(Punkt(19))
            dieFlaeche.AddPoint(Punkt(20))
            dasMaterial = Auswahl_Material(3).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            dieFlaeche = New Poly2
            dieFlaeche.AddPoint(Punkt(23))
            dieFlaeche.AddPoint(Punkt(24))
            dieFlaeche.AddPoint(Punkt(26))
            dieFlaeche.AddPoint(Punkt(25))
            dasMaterial = Auswahl_Material(1).AecMaterial
            psiView.CreateHeatArea(dieFlaeche, dasMaterial, False, eMeshDensity.eMeshDensity0, False)
            ' Randbedingungen --------------------------------------------------------------------------------------------
            dieFlaeche = New Poly2
            ' The outside boundary runs down the x = -0.07 edge to y = 0.03, then steps left by
            ' the slot 3 thickness and continues down to the bottom.
            dieFlaeche.AddPoint(Punkt(7))
            dieFlaeche.AddPoint(Punkt(20))
            dieFlaeche.AddPoint(Punkt(22))
            dieFlaeche.AddPoint(Punkt(21))
            psiView.CreateHeatBoundary(BoundaryType.outside, dieFlaeche, RB_Aussen_1_Farbe, RB_Aussen_1_Text,
                               RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            ' --------------------------------------------------------------------------------------------
            dieFlaeche = New Poly2
            ' The inside boundary starts at the top of the slot 4 area, follows the top and right
            ' of the slot 5 strip, then follows the right edge of the slot 1 area down to the
            ' bottom.
            dieFlaeche.AddPoint(Punkt(6))
            dieFlaeche.AddPoint(Punkt(1))
            dieFlaeche.AddPoint(Punkt(2))
            dieFlaeche.AddPoint(Punkt(3))
            dieFlaeche.AddPoint(Punkt(26))
            dieFlaeche.AddPoint(Punkt(24))
            psiView.CreateHeatBoundary(BoundaryType.inside, dieFlaeche, RB_Innen_2_Farbe, RB_Innen_2_Text,
                               RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            psiView.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1), 1)
            psiView.CreateUValueSection(Punkt(98), Punkt(99), "U2", Wirkungslaenge(2), 1)
            Select Case Berechnungsart
                Case 0, 1
                    psiView.CalculationType = eCalculationType.eTemperature
                Case 2
                    psiView.CalculationType = eCalculationType.eGanzesDetailBewerten
            End Select
            ' Both chains sit on x = -0.07: one spans 0 to Hoehe and the other spans -Hoehe to 0.
            Masskette_einfuegen(psiView, Punkt(93), Punkt(92), -0.2, "AW")
            Masskette_einfuegen(psiView, Punkt(95), Punkt(94), -0.2, "AAW")
            Text_einfuegen(psiView, Punkt(90), My.Resources.Text_Beheizt)
            Text_einfuegen(psiView, Punkt(100), My.Resources.Name_Auswahl_43, HAlignment.Center)
            ' damit die Bemaßung mit erfasst wird bei den Dämmungstrichen
            Daemmung_einfuegen(psiView, Punkt(17), Punkt(28), Punkt(18), Punkt(27))
            Daemmung_einfuegen(psiView, Punkt(12), Punkt(11), Punkt(9), Punkt(10))
            ' Ansicht sinnvoll anpassen
            psiView.ZoomAll()
            CyCore.Application.OnMdiChildActivate(psiView.ParentView)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 44 with eight material layers, which also fits the ten usable
    ''' Material_Vorwahl slots.
    ''' </summary>
    Private Sub Detail_44_Setzen()
        Dim Schichten_Anzahl As Integer
        Dim Material_Vorwahl(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Berechungsart_Setzen(1, False, False, False, False, False, False)
        ' Eight layers means Materialdicke_8_setzen must also be called, as it is below, so every
        ' opened thickness field gets values.
        Schichten_Anzahl = 8 '=========> Anzahl Ebenen/Materialien
        ' Erforderliche Anzahl aufklappen
        Materialauswahl_aktivieren(Schichten_Anzahl)
        ' Materialdicke einstellen
        Materialdicke_aktivieren(Schichten_Anzahl)
        ' Materialien vorwählen
        Material_Vorwahl(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Material_Vorwahl(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Vorwahl(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Material_Vorwahl(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Vorwahl(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material_Vorwahl(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fensterbank)
        Material_Vorwahl(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Vorwahl(8) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        For M As Integer = 1 To Schichten_Anzahl
            Auswahl_Material(M).InitMaterialSelector(Material_Vorwahl(M))
        Next
        ' Dicke des Materials setzen. (Minimum, Standard, Maximum)
        Materialdicke_1_setzen(0.015, 0.01, 0.03)
        ' Thickness fields 2 and 4 get their own values here, unlike detail 43, where only fields
        ' 1 to 3 got nonzero values.
        Materialdicke_2_setzen(0.07, 0.1, 0.25)
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        Materialdicke_4_setzen(0.07, 0.02, 0.3)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)
        ' Shows the preview for detail number 44.
        Vorlage_Vorschau(44)
    End Sub

    Private Sub Detail_44_Vorschau()
        ' Uses the same path and separator handling as Detail_43_Vorschau, for the detail 44
        ' image.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\" & "Bild_44.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

End Class
