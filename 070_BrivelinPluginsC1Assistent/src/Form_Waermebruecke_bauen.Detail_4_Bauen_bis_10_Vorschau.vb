' Builds one thermal-bridge template as a PsiTherm detail and prepares the inputs of another
' template. Detail_4_Bauen reads the chosen calculation type and runs Detail_4_Abmessungen. It
' then turns the Punkt coordinates and Auswahl_Material selectors into heat areas, boundary edges,
' U-value sections, dimension chains, texts and insulation marks in a new view, shows that view
' and closes the form. Detail_10_Setzen sets the calculation-type choices, enables seven material
' and thickness rows, seeds each selector from the material database and ends with
' Vorlage_Vorschau(10), while Detail_10_Vorschau loads the matching preview bitmap. Punkt,
' Auswahl_Material, Wirkungslaenge and the RB_* boundary values are declared outside this file and
' shared through the partial class.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports WinForms = System.Windows.Forms

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'benötigte Variablen für Form_Waermebruecke_bauen.vb

    'Materialauswahl

    'Bauteile

    'Randbedingungen

    'U-Wert Bemassung

    '__________________________________________________________________________________
    'Detail und Einstellungen erzeugen

    Private Sub Detail_4_Bauen() 'Detail zur Vorlage wird erzeugt
        ' Holds the item data of the selected calculation-type entry, not its list position; the
        ' three Select Case blocks below branch on it, treating 0 and 1 alike and 2 as a separate
        ' variant.
        Dim Auswahl_Berechungsart_Index As Integer
        Dim Aktive_Ansicht As Torvolio.CyCore.IView
        Dim Psi_Ansicht As Brivelin.PlugIns.PsiTherm.IPsiDetailElement

        Auswahl_Berechungsart_Index = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Detail_4_Abmessungen runs before any Punkt entry is read below, so anything it sets up
        ' must stay ahead of the first polygon.
        Detail_4_Abmessungen()
        Aktive_Ansicht = Torvolio.CyCore.Application.ActiveView
        ' When CreatePsiThermView returns Nothing the whole build is skipped and the form stays
        ' open, because Close is only reached inside the If.
        Psi_Ansicht = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Aktive_Ansicht, 20)
        If Not Psi_Ansicht Is Nothing Then
            'Materialbereiche
            Dim Bereich As Torvolio.CyMath.Geo2D.Poly2
            Dim Material_AEC As Torvolio.CaltaRa.Materials.IAECMaterial
            ' Each area starts from a new Poly2 so its outline holds only its own corner points.
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            ' Corners are added in ring order, here Punkt 1, 2, 6, 5, so consecutive points form
            ' the polygon's edges.
            Bereich.AddPoint(Punkt(1))
            Bereich.AddPoint(Punkt(2))
            Bereich.AddPoint(Punkt(6))
            Bereich.AddPoint(Punkt(5))
            Material_AEC = Auswahl_Material(1).AecMaterial
            ' The fifth argument is False in every area here; the third is True only for the
            ' Auswahl_Material(0) area of variant 0/1, and only the areas at Punkt 1-2-6-5 and
            ' 26-27-29-28 use eMedium, the rest eHigh or eUltra.
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eMedium, False)
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            Bereich.AddPoint(Punkt(2))
            Bereich.AddPoint(Punkt(3))
            Bereich.AddPoint(Punkt(7))
            Bereich.AddPoint(Punkt(6))
            Material_AEC = Auswahl_Material(2).AecMaterial
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            Bereich.AddPoint(Punkt(3))
            Bereich.AddPoint(Punkt(4))
            Bereich.AddPoint(Punkt(10))
            Bereich.AddPoint(Punkt(8))
            Material_AEC = Auswahl_Material(3).AecMaterial
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
            ' This area is a triangle with three corners, Punkt 8, 9 and 10, and shares
            ' Auswahl_Material(6) with two of the variant areas below.
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            Bereich.AddPoint(Punkt(8))
            Bereich.AddPoint(Punkt(9))
            Bereich.AddPoint(Punkt(10))
            Material_AEC = Auswahl_Material(6).AecMaterial
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
            ' If the item data is not 0, 1 or 2, no Case matches, so the soil-side areas, all
            ' boundaries and the calculation type are skipped while the remaining areas,
            ' dimensions, texts and marks are still added.
            Select Case Auswahl_Berechungsart_Index
                Case 0 To 1
                    ' Variants 0/1 and 2 add the same three areas at Punkt 7-9-16-17, 10-11-15-14
                    ' and 14-18-19-16; they differ only in the eight-corner area that follows.
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(7))
                    Bereich.AddPoint(Punkt(9))
                    Bereich.AddPoint(Punkt(16))
                    Bereich.AddPoint(Punkt(17))
                    Material_AEC = Auswahl_Material(6).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(10))
                    Bereich.AddPoint(Punkt(11))
                    Bereich.AddPoint(Punkt(15))
                    Bereich.AddPoint(Punkt(14))
                    Material_AEC = Auswahl_Material(6).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(14))
                    Bereich.AddPoint(Punkt(18))
                    Bereich.AddPoint(Punkt(19))
                    Bereich.AddPoint(Punkt(16))
                    Material_AEC = Auswahl_Material(7).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(20))
                    Bereich.AddPoint(Punkt(24))
                    Bereich.AddPoint(Punkt(25))
                    Bereich.AddPoint(Punkt(19))
                    Bereich.AddPoint(Punkt(18))
                    Bereich.AddPoint(Punkt(15))
                    Bereich.AddPoint(Punkt(11))
                    Bereich.AddPoint(Punkt(21))
                    ' Variant 0/1 fills the eight-corner region running from Punkt 20 round to 21
                    ' with Auswahl_Material(0), passes True as third argument and meshes it at
                    ' eUltra.
                    Material_AEC = Auswahl_Material(0).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, True, eMeshDensity.eUltra, False)
                Case 2
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(7))
                    Bereich.AddPoint(Punkt(9))
                    Bereich.AddPoint(Punkt(16))
                    Bereich.AddPoint(Punkt(17))
                    Material_AEC = Auswahl_Material(6).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(10))
                    Bereich.AddPoint(Punkt(11))
                    Bereich.AddPoint(Punkt(15))
                    Bereich.AddPoint(Punkt(14))
                    Material_AEC = Auswahl_Material(6).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(14))
                    Bereich.AddPoint(Punkt(18))
                    Bereich.AddPoint(Punkt(19))
                    Bereich.AddPoint(Punkt(16))
                    Material_AEC = Auswahl_Material(7).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)

                    Bereich = New Torvolio.CyMath.Geo2D.Poly2
                    Bereich.AddPoint(Punkt(21))
                    Bereich.AddPoint(Punkt(20))
                    Bereich.AddPoint(Punkt(24))
                    Bereich.AddPoint(Punkt(25))
                    Bereich.AddPoint(Punkt(19))
                    Bereich.AddPoint(Punkt(18))
                    Bereich.AddPoint(Punkt(15))
                    Bereich.AddPoint(Punkt(11))
                    ' Variant 2 covers the same eight corners, listed from Punkt 21, but takes
                    ' Auswahl_Material(8) and passes False as third argument.
                    Material_AEC = Auswahl_Material(8).AecMaterial
                    Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eUltra, False)

            End Select
            ' These three areas around Punkt 26 to 31 come after the Select Case, so they are
            ' added for every index, including an unmatched one.
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            Bereich.AddPoint(Punkt(26))
            Bereich.AddPoint(Punkt(27))
            Bereich.AddPoint(Punkt(29))
            Bereich.AddPoint(Punkt(28))
            Material_AEC = Auswahl_Material(5).AecMaterial
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eMedium, False)
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            Bereich.AddPoint(Punkt(28))
            Bereich.AddPoint(Punkt(5))
            Bereich.AddPoint(Punkt(17))
            Bereich.AddPoint(Punkt(30))
            Material_AEC = Auswahl_Material(5).AecMaterial
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
            Bereich = New Torvolio.CyMath.Geo2D.Poly2
            Bereich.AddPoint(Punkt(27))
            Bereich.AddPoint(Punkt(29))
            Bereich.AddPoint(Punkt(30))
            Bereich.AddPoint(Punkt(31))
            Material_AEC = Auswahl_Material(4).AecMaterial
            Psi_Ansicht.CreateHeatArea(Bereich, Material_AEC, False, eMeshDensity.eHigh, False)
            'Randbedingungen
            Select Case Auswahl_Berechungsart_Index
                ' Each boundary is a Poly2 of two to four points along the model edge, passed with
                ' the six RB_* values of one boundary group.
                Case 0, 1
                    Dim Konturpunkt As Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(4))
                    Konturpunkt.AddPoint(Punkt(21))
                    ' Variant 0/1 has the outside edge Punkt 4-21, a terrain edge 21-11 with the
                    ' RB_Erdreich_2 values, two inside edges meeting at Punkt 26 and the
                    ' RB_Erdreich_1 terrain chain 11-15-18-19.
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.outside, Konturpunkt, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(21))
                    Konturpunkt.AddPoint(Punkt(11))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.eTerrain, Konturpunkt, RB_Erdreich_2_Farbe, RB_Erdreich_2_Text, RB_Erdreich_2_Psi_Temp, RB_Erdreich_2_Psi_Rs, RB_Erdreich_2_f_Temp, RB_Erdreich_2_f_Rs)

                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(1))
                    Konturpunkt.AddPoint(Punkt(26))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.inside, Konturpunkt, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(26))
                    Konturpunkt.AddPoint(Punkt(31))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.inside, Konturpunkt, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(11))
                    Konturpunkt.AddPoint(Punkt(15))
                    Konturpunkt.AddPoint(Punkt(18))
                    Konturpunkt.AddPoint(Punkt(19))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.eTerrain, Konturpunkt, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                    ' Only variant 0/1 defines U-value sections; each is a line between two Punkt
                    ' entries, labelled U1 to U3 with the Wirkungslaenge entry of the same number,
                    ' and the last argument is 1 for U1 and 0.6 for U2 and U3.
                    Psi_Ansicht.CreateUValueSection(Punkt(32), Punkt(33), "U1", Wirkungslaenge(1), 1)      'U-Wert Linie kreuzen
                    Psi_Ansicht.CreateUValueSection(Punkt(36), Punkt(37), "U2", Wirkungslaenge(2), 0.6)  'U-Wert Breite kleiner Materialschicht
                    Psi_Ansicht.CreateUValueSection(Punkt(34), Punkt(35), "U3", Wirkungslaenge(3), 0.6)  'U-Wert Breite kleiner Materialschicht

                Case 2
                    ' Variant 2 has no RB_Erdreich_2 edge and no U-value sections; its two inside
                    ' edges match those of variant 0/1.
                    Dim Konturpunkt As Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(4))
                    Konturpunkt.AddPoint(Punkt(21))
                    Konturpunkt.AddPoint(Punkt(20))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.outside, Konturpunkt, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(1))
                    Konturpunkt.AddPoint(Punkt(26))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.inside, Konturpunkt, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(26))
                    Konturpunkt.AddPoint(Punkt(31))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.inside, Konturpunkt, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                    ' In variant 2 the terrain boundary shrinks to the single edge
                    ' Punkt(24)-Punkt(25), and the outside edge above takes in Punkt(20).
                    Konturpunkt = New Torvolio.CyMath.Geo2D.Poly2
                    Konturpunkt.AddPoint(Punkt(24))
                    Konturpunkt.AddPoint(Punkt(25))
                    Psi_Ansicht.CreateHeatBoundary(BoundaryType.eTerrain, Konturpunkt, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            End Select

            ' The calculation type is set after all areas and boundaries exist; an index outside 0
            ' to 2 leaves CalculationType untouched.
            Select Case Auswahl_Berechungsart_Index
                Case 0, 1
                    Psi_Ansicht.CalculationType = eCalculationType.eAbMessungenDifferenz     'Berechnung Psi
                Case 2
                    Psi_Ansicht.CalculationType = eCalculationType.eAbInnenkontur           'Berechnung Psi Berechnung mit innenmaß
            End Select
            'Maßketten
            Masskette_einfuegen(Psi_Ansicht, Punkt(39), Punkt(38), -0.25, "AAW")
            ' Only the first three chains pass a label text; the fourth argument is -0.25 for the
            ' two chains through Punkt 38-40 and 0.2 for the one at Punkt 41-42.
            Masskette_einfuegen(Psi_Ansicht, Punkt(40), Punkt(39), -0.25, "Abw")
            Masskette_einfuegen(Psi_Ansicht, Punkt(41), Punkt(42), 0.2, "Abf")
            ' Punkt 4-3-2-1 are measured as three consecutive segments with the same value -0.15,
            ' and Punkt 19-16-17-30-31 as four segments with 0.2, so each run forms one continuous
            ' chain.
            Masskette_einfuegen(Psi_Ansicht, Punkt(4), Punkt(3), -0.15)
            Masskette_einfuegen(Psi_Ansicht, Punkt(3), Punkt(2), -0.15)
            Masskette_einfuegen(Psi_Ansicht, Punkt(2), Punkt(1), -0.15)
            Masskette_einfuegen(Psi_Ansicht, Punkt(19), Punkt(16), 0.2)
            Masskette_einfuegen(Psi_Ansicht, Punkt(16), Punkt(17), 0.2)
            Masskette_einfuegen(Psi_Ansicht, Punkt(17), Punkt(30), 0.2)
            Masskette_einfuegen(Psi_Ansicht, Punkt(30), Punkt(31), 0.2)

            'Texte
            Text_einfuegen(Psi_Ansicht, Punkt(43), My.Resources.Text_Beheizt)
            ' The template name is placed at Punkt(100) left-aligned, while the heated-side text
            ' above relies on Text_einfuegen's default alignment.
            Text_einfuegen(Psi_Ansicht, Punkt(100), My.Resources.Name_Auswahl_4, Torvolio.CyGUI.Drawing.HAlignment.eLeft)
            'Dämmzeichen
            Daemmung_einfuegen(Psi_Ansicht, Punkt(26), Punkt(28), Punkt(27))
            ' Each insulation mark takes three corners of one area: 26-28-27 and 5-17-28 on the
            ' two Auswahl_Material(5) areas, 8-3-4 on the Auswahl_Material(3) area and 18-19-14 on
            ' the Auswahl_Material(7) area.
            Daemmung_einfuegen(Psi_Ansicht, Punkt(5), Punkt(17), Punkt(28))
            Daemmung_einfuegen(Psi_Ansicht, Punkt(8), Punkt(3), Punkt(4))
            Daemmung_einfuegen(Psi_Ansicht, Punkt(18), Punkt(19), Punkt(14))

            Psi_Ansicht.ZoomAll() 'Gesamte Zeichnung anzeigen   
            ' The new view's parent window is activated before the form closes, so the finished
            ' detail is the active document afterwards.
            Torvolio.CyCore.Application.OnMdiChildActivate(Psi_Ansicht.ParentView)
            ' Close unloads this form, so nothing of it may be used after this line.
            Close() 'ganze Form entladen und freigeben
        End If
    End Sub

    '__________________________________________________________________________________
    '__________________________________________________________________________________
    '__________________________________________________________________________________

    Private Sub Detail_10_Setzen() 'Vorbereitung der Vorlage zur detaillierten Wärmebrückenberechnung
        ' One count drives the enabled material rows, the enabled thickness rows and the selector
        ' loop, keeping all three in step.
        Dim Anzahl_Materialien As Integer
        ' The upper bound 10 gives slots 0 to 10; only 1 to 7 are filled and read, matching the
        ' one-based Auswahl_Material indices used in the loop.
        Dim Material_AEC(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(0, False, False, False, True, True, False)
        Anzahl_Materialien = 7
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Each slot is looked up from its Material_* field; slots 1 and 3 both use Material_Putz,
        ' so two selectors start with the same material.
        Material_AEC(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_AEC(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material_AEC(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_AEC(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material_AEC(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_AEC(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material_AEC(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        ' Selector n is initialised with Material_AEC(n) for n from 1 to 7 inclusive; whatever
        ' FindMaterial returned for that slot is passed on as it is.
        For Schleifen_Index As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(Schleifen_Index).InitMaterialSelector(Material_AEC(Schleifen_Index))
        Next Schleifen_Index

        ' In each call the first value lies between the second and third, for example 0.3 within
        ' 0.24 to 0.55 for row 2.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.55)
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Materialdicke_5_setzen(0.05, 0.03, 0.15)
        ' Row 6 alone passes two extra arguments, 2 and 0.01, and row 7 below gets zero for all
        ' three values.
        Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_7_setzen(0.0, 0.0, 0.0)
        ' Vorlage_Vorschau(10) is called last, after all selectors and thicknesses are set.
        Vorlage_Vorschau(10)
    End Sub

    Private Sub Detail_10_Vorschau() 'Vorschaubild laden (wird beim ersten Start einer Vorlage ausgeführt)
        ' The path is written with backslashes and then converted to the platform's separator
        ' character; Image.FromFile throws if the file is missing and keeps the file open for as
        ' long as the image exists.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_10.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

End Class
