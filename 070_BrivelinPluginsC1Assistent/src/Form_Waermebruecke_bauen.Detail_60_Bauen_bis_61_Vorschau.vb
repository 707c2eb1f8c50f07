' Builds one thermal-bridge detail in a PsiTherm view from the form's inputs, and sets up the
' form's controls and preview for detail 61. Detail_61_Setzen fills nine material selectors and
' their thickness ranges. Detail_60_Bauen later reads those selectors back through AecMaterial and
' uses the Punkt coordinates to create heat areas, boundaries, U-value sections and annotations.
' Punkt is read only after Detail_60_Abmessungen has run. Once the detail view exists, the form
' activates that view and closes itself.
Option Explicit On

Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.PrilaZo
Imports Brivelin.PlugIns
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    Private Sub Detail_60_Bauen()
        ' The calculation type below is chosen by the selected entry's item data, not by its
        ' position in the list.
        Dim Berechungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' This runs before the view is created and before any Punkt index is read, so every
        ' polygon below uses the values present after this call.
        Call Detail_60_Abmessungen()

        Dim view As IView = CyCore.Application.ActiveView

        Dim psiDetailElement As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

        ' If CreatePsiThermView returns Nothing, nothing is drawn, no view is activated and the
        ' form stays open.
        If Not psiDetailElement Is Nothing Then
            'Fensterrahmen am Fenster unten und Anschluss zwischen Fenster und Wand
            Dim heatAreaPo00 As Poly2
            ' The order of the corners defines the outline, so swapping two AddPoint calls
            ' reshapes the area.
            heatAreaPo00 = New Poly2
            heatAreaPo00.AddPoint(Punkt(1))
            heatAreaPo00.AddPoint(Punkt(2))
            heatAreaPo00.AddPoint(Punkt(23))
            heatAreaPo00.AddPoint(Punkt(28))
            heatAreaPo00.AddPoint(Punkt(26))
            heatAreaPo00.AddPoint(Punkt(24))

            ' The material is read from selector 1 at build time, so it reflects the user's
            ' current choice and not the material set by InitMaterialSelector.
            psiDetailElement.CreateHeatArea(heatAreaPo00, Auswahl_Material(1).AecMaterial, False, eMeshDensity.Normal, False)

            'Wandanschluss
            Dim heatAreaPo50 As Poly2
            heatAreaPo50 = New Poly2
            heatAreaPo50.AddPoint(Punkt(2))
            heatAreaPo50.AddPoint(Punkt(3))
            heatAreaPo50.AddPoint(Punkt(7))
            heatAreaPo50.AddPoint(Punkt(6))

            ' VeryFine meshing is used only here and for the left window opening; the other areas
            ' use Fine or Normal.
            psiDetailElement.CreateHeatArea(heatAreaPo50, Auswahl_Material(2).AecMaterial, False, eMeshDensity.VeryFine, False)

            Dim area10 As Poly2 = New Poly2
            area10.AddPoint(Punkt(3))
            area10.AddPoint(Punkt(4))
            area10.AddPoint(Punkt(18))
            area10.AddPoint(Punkt(25))
            area10.AddPoint(Punkt(27))
            area10.AddPoint(Punkt(19))
            psiDetailElement.CreateHeatArea(area10, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Normal, False)

            'Zwischen Fensterrahmen unten und Beton Wand
            Dim area09 As Poly2 = New Poly2
            area09.AddPoint(Punkt(7))
            area09.AddPoint(Punkt(10))
            area09.AddPoint(Punkt(13))
            area09.AddPoint(Punkt(12))
            ' Selector 2 supplies the material for the wall connection, this strip and the lower
            ' wall, so one choice changes all three areas.
            psiDetailElement.CreateHeatArea(area09, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Fine, False)

            'Beton Wand unten
            Dim area08 As Poly2 = New Poly2
            area08.AddPoint(Punkt(12))
            area08.AddPoint(Punkt(19))
            area08.AddPoint(Punkt(23))
            area08.AddPoint(Punkt(16))
            area08.AddPoint(Punkt(15))
            area08.AddPoint(Punkt(22))
            area08.AddPoint(Punkt(20))
            area08.AddPoint(Punkt(13))
            psiDetailElement.CreateHeatArea(area08, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Fine, False)

            'Fensterrahmen links
            Dim area19 As Poly2 = New Poly2
            area19.AddPoint(Punkt(9))
            area19.AddPoint(Punkt(10))
            area19.AddPoint(Punkt(20))
            area19.AddPoint(Punkt(21))
            ' Selector 5 is shared by this frame, area01, area02 and area31.
            psiDetailElement.CreateHeatArea(area19, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Fine, False)

            'Fensteröffnung links
            Dim area06 As Poly2 = New Poly2
            area06.AddPoint(Punkt(9))
            area06.AddPoint(Punkt(34))
            area06.AddPoint(Punkt(33))
            area06.AddPoint(Punkt(15))
            area06.AddPoint(Punkt(22))
            area06.AddPoint(Punkt(21))

            psiDetailElement.CreateHeatArea(area06, Auswahl_Material(6).AecMaterial, False, eMeshDensity.VeryFine, False)

            'Fensterrahmen rechts
            'Außenwand

            Dim area01 As Poly2 = New Poly2
            area01.AddPoint(Punkt(35))
            area01.AddPoint(Punkt(36))
            area01.AddPoint(Punkt(38))
            area01.AddPoint(Punkt(37))
            psiDetailElement.CreateHeatArea(area01, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

            Dim area02 As Poly2 = New Poly2
            area02.AddPoint(Punkt(5))
            area02.AddPoint(Punkt(34))
            area02.AddPoint(Punkt(39))
            area02.AddPoint(Punkt(37))
            psiDetailElement.CreateHeatArea(area02, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Fine, False)

            Dim area04 As Poly2 = New Poly2
            area04.AddPoint(Punkt(36))
            area04.AddPoint(Punkt(38))
            area04.AddPoint(Punkt(39))
            area04.AddPoint(Punkt(40))
            psiDetailElement.CreateHeatArea(area04, Auswahl_Material(4).AecMaterial, False, eMeshDensity.Fine, False)

            'Fenster
            Dim area18 As Poly2 = New Poly2
            area18.AddPoint(Punkt(29))
            area18.AddPoint(Punkt(30))
            area18.AddPoint(Punkt(32))
            area18.AddPoint(Punkt(31))
            ' This is the only heat area created with True as the last argument; every other area
            ' passes False.
            psiDetailElement.CreateHeatArea(area18, Auswahl_Material(7).AecMaterial, False, eMeshDensity.Fine, True)

            Dim area31 As Poly2 = New Poly2
            area31.AddPoint(Punkt(27))
            area31.AddPoint(Punkt(29))
            area31.AddPoint(Punkt(30))
            area31.AddPoint(Punkt(28))
            psiDetailElement.CreateHeatArea(area31, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Fine, False)

            Dim boundaryLine01 As Poly2 = New Poly2
            ' Corners 4, 18 and 25 appear here in the same order as in area10, so this edge runs
            ' along that area's outline.
            boundaryLine01.AddPoint(Punkt(4))
            boundaryLine01.AddPoint(Punkt(18))
            boundaryLine01.AddPoint(Punkt(25))
            boundaryLine01.AddPoint(Punkt(31))
            ' The outer edge is the only outside boundary. Both inner edges are inside ones and share
            ' the RB_Innen_2 values, so changing those values changes both edges.
            psiDetailElement.CreateHeatBoundary(BoundaryType.outside, boundaryLine01, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim boundaryLine03 As Poly2 = New Poly2
            boundaryLine03.AddPoint(Punkt(1))
            boundaryLine03.AddPoint(Punkt(35))
            boundaryLine03.AddPoint(Punkt(40))
            psiDetailElement.CreateHeatBoundary(BoundaryType.inside, boundaryLine03, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim boundaryLine04 As Poly2 = New Poly2
            boundaryLine04.AddPoint(Punkt(33))
            boundaryLine04.AddPoint(Punkt(17))
            boundaryLine04.AddPoint(Punkt(24))
            boundaryLine04.AddPoint(Punkt(26))
            boundaryLine04.AddPoint(Punkt(32))
            psiDetailElement.CreateHeatBoundary(BoundaryType.inside, boundaryLine04, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' The lengths come from Wirkungslaenge(1) and Wirkungslaenge(2) as they stand when the
            ' build runs, after Detail_60_Abmessungen.
            psiDetailElement.CreateUValueSection(Punkt(41), Punkt(42), "U1", Wirkungslaenge(1), 1.0)
            psiDetailElement.CreateUValueSection(Punkt(43), Punkt(44), "U2", Wirkungslaenge(2), 1.0)

            ' Item data 0 and 1 both select UValueGradient, and only 2 selects UValueMaxGradient.
            ' Any other value matches no case and leaves CalculationType as the view was created.
            Select Case Berechungsart
                Case 0 'm²K
                    psiDetailElement.CalculationType = eCalculationType.UValueGradient
                Case 1 'mK
                    psiDetailElement.CalculationType = eCalculationType.UValueGradient
                Case 2 'mm
                    psiDetailElement.CalculationType = eCalculationType.UValueMaxGradient
            End Select

            Call Masskette_einfuegen(psiDetailElement, Punkt(50), Punkt(51), -0.2, "AAW")
            Call Masskette_einfuegen(psiDetailElement, Punkt(52), Punkt(53), -0.2, "AW")

            ' Points 54 and 55 both receive the same Text_Beheizt label.
            Call Text_einfuegen(psiDetailElement, Punkt(54), My.Resources.Text_Beheizt)
            Call Text_einfuegen(psiDetailElement, Punkt(55), My.Resources.Text_Beheizt)

            ' The title is centred; the two labels above pass no alignment and use whatever
            ' Text_einfuegen applies without that argument.
            Call Text_einfuegen(psiDetailElement, Punkt(100), My.Resources.Name_Auswahl_60, Torvolio.CyGUI.Drawing.HAlignment.Center)

            ' Each insulation mark takes three corners of an existing area: 21, 9 and 20 from the
            ' left frame; 35, 37 and 36 from area01; 5, 34 and 37 from area02; 27, 28 and 29 from
            ' area31.
            Call Daemmung_einfuegen(psiDetailElement, Punkt(21), Punkt(9), Punkt(20))
            Call Daemmung_einfuegen(psiDetailElement, Punkt(35), Punkt(37), Punkt(36))
            Call Daemmung_einfuegen(psiDetailElement, Punkt(5), Punkt(34), Punkt(37))
            Call Daemmung_einfuegen(psiDetailElement, Punkt(27), Punkt(28), Punkt(29))

            'View anpassen
            psiDetailElement.ZoomAll()

            ' This runs after ZoomAll, once every element exists, so the activated view shows the
            ' complete detail; the form closes only on this success path.
            CyCore.Application.OnMdiChildActivate(psiDetailElement.ParentView)
            Me.Close()
        End If
    End Sub

    Private Sub Detail_61_Setzen()
        ' The array is declared with upper bound 10, giving indices 0 to 10. Only 1 to 9 are
        ' filled, so Material(i) lines up with selector i in the loop below.
        Dim Material(10) As IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Materialauswahl für jede zur verfügung stehende Auswahl erzeugen
        Dim anzahl As Integer = 9
        ' The count of 9 enables nine material selectors and nine thickness inputs, and the loop
        ' below initialises the same nine.
        Call Materialauswahl_aktivieren(anzahl)
        Call Materialdicke_aktivieren(anzahl)

        'Materialien zuweisen
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Lookups are by name. Material_Daemmung is looked up for positions 3, 5 and 8, and
        ' Material_Stahlbeton for 6 and 9, so those selectors start with the same material.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        'Werte den Auswahlboxen zuweisen
        For i As Integer = 1 To anzahl
            ' Selector i receives Material(i). Detail_60_Bauen reads these selectors back through
            ' AecMaterial.
            Call Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        'Detaildicken zuweisen
        Call Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Call Materialdicke_2_setzen(0.175, 0.1, 0.3)
        Call Materialdicke_3_setzen(0.1, 0.05, 0.2)
        Call Materialdicke_4_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_5_setzen(0.03, 0.02, 0.1)
        Call Materialdicke_6_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_7_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_8_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_9_setzen(0.0, 0.0, 0.0)

        'Vorschaubild laden
        Call Vorlage_Vorschau(61)
    End Sub

    Private Sub Detail_61_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator
        ' character. Image.FromFile throws if Bild_61.png is missing or not a valid image, and
        ' nothing here catches the exception. GDI+ also keeps the file open while the image is in
        ' use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_61.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
End Class
