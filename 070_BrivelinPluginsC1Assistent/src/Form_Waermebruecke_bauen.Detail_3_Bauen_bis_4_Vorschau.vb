' Builds a two-dimensional thermal bridge model for detail 3, and prepares the form for detail 4.
' Detail_3_Bauen reads the chosen calculation type and calls Detail_3_Abmessungen. It then turns
' numbered entries of the shared Punkt array into material areas, boundary lines, U-value
' sections, dimensions, labels and insulation symbols on a new PsiTherm view, and closes the form.
' Detail_4_Setzen sets up the calculation-type choices, eight material selectors and their
' thickness fields, then shows template 4, and Detail_4_Vorschau loads the matching preview
' picture. The build works only if the Punkt indices used here match the points
' Detail_3_Abmessungen prepares.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports CyCore = Torvolio.CyCore
Imports CyGUI = Torvolio.CyGUI
Imports psitherm = Brivelin.PlugIns.PsiTherm
Imports CyAEC = Torvolio.CaltaRa

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the model in a fixed order: areas that depend on the type, shared areas, boundaries,
    ''' the calculation type, then annotations.
    ''' </summary>
    Private Sub Detail_3_Bauen()

        ' Art is the item data of the selected entry, not its list position. Only values 0, 1 and
        ' 2 are handled below, so any other value gets none of the type-specific areas, no
        ' boundaries and no calculation type.
        Dim Art As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Called before the first Punkt lookup, so every polygon below is built from what this
        ' call prepares.
        Detail_3_Abmessungen()
        Dim view As CyCore.IView = CyCore.Application.ActiveView
        ' If no view can be created, nothing below runs and the form stays open, because Close is
        ' reached only inside this If block.
        Dim _iTherm As psitherm.IPsiDetailElement = psitherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

        If _iTherm IsNot Nothing Then
            ' Each area is a polygon whose corners are added in outline order, so swapping two
            ' AddPoint calls changes the shape. This first layer, with material 1, is the only
            ' type-independent area besides Punkt 26-27-29-28 that uses a coarse mesh.
            Dim p2d As New Poly2()
            p2d.AddPoint(Punkt(1))
            p2d.AddPoint(Punkt(2))
            p2d.AddPoint(Punkt(6))
            p2d.AddPoint(Punkt(5))
            Dim mat As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eCoarse, False)

            p2d = New Poly2()
            p2d.AddPoint(Punkt(2))
            p2d.AddPoint(Punkt(3))
            p2d.AddPoint(Punkt(7))
            p2d.AddPoint(Punkt(6))
            mat = Auswahl_Material(2).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

            p2d = New Poly2()
            p2d.AddPoint(Punkt(3))
            p2d.AddPoint(Punkt(4))
            p2d.AddPoint(Punkt(10))
            p2d.AddPoint(Punkt(8))
            mat = Auswahl_Material(3).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

            ' This area is a triangle, Punkt 8-9-10, filled with material 6.
            p2d = New Poly2()
            p2d.AddPoint(Punkt(8))
            p2d.AddPoint(Punkt(9))
            p2d.AddPoint(Punkt(10))
            mat = Auswahl_Material(6).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

            ' Types 0 and 1 share the same geometry. In it, material 0 fills three areas that are
            ' the only ones passed True as the third argument. Type 2 replaces these five areas
            ' with three, taking material 7 for the large eight-point area.
            Select Case Art
                Case 0, 1
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(7))
                    p2d.AddPoint(Punkt(9))
                    p2d.AddPoint(Punkt(12))
                    p2d.AddPoint(Punkt(5))
                    mat = Auswahl_Material(6).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(5))
                    p2d.AddPoint(Punkt(12))
                    p2d.AddPoint(Punkt(16))
                    p2d.AddPoint(Punkt(17))
                    mat = Auswahl_Material(0).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, True, psitherm.eMeshDensity.eMedium, False)

                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(10))
                    p2d.AddPoint(Punkt(11))
                    p2d.AddPoint(Punkt(13))
                    p2d.AddPoint(Punkt(12))
                    mat = Auswahl_Material(6).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(12))
                    p2d.AddPoint(Punkt(13))
                    p2d.AddPoint(Punkt(15))
                    p2d.AddPoint(Punkt(14))
                    mat = Auswahl_Material(0).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, True, psitherm.eMeshDensity.eMedium, False)

                    ' An eight-point outline with a fine mesh. Type 2 uses the same eight points,
                    ' starting at Punkt 21 instead of Punkt 20.
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(20))
                    p2d.AddPoint(Punkt(24))
                    p2d.AddPoint(Punkt(25))
                    p2d.AddPoint(Punkt(16))
                    p2d.AddPoint(Punkt(14))
                    p2d.AddPoint(Punkt(15))
                    p2d.AddPoint(Punkt(11))
                    p2d.AddPoint(Punkt(21))
                    mat = Auswahl_Material(0).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, True, psitherm.eMeshDensity.eFine, False)
                Case 2
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(7))
                    p2d.AddPoint(Punkt(9))
                    p2d.AddPoint(Punkt(16))
                    p2d.AddPoint(Punkt(17))
                    mat = Auswahl_Material(6).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(10))
                    p2d.AddPoint(Punkt(11))
                    p2d.AddPoint(Punkt(15))
                    p2d.AddPoint(Punkt(14))
                    mat = Auswahl_Material(6).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(21))
                    p2d.AddPoint(Punkt(20))
                    p2d.AddPoint(Punkt(24))
                    p2d.AddPoint(Punkt(25))
                    p2d.AddPoint(Punkt(16))
                    p2d.AddPoint(Punkt(14))
                    p2d.AddPoint(Punkt(15))
                    p2d.AddPoint(Punkt(11))
                    mat = Auswahl_Material(7).AecMaterial
                    _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eFine, False)
            End Select

            ' From here on the areas are built for every type, after the type-specific ones.
            p2d = New Poly2()
            p2d.AddPoint(Punkt(26))
            p2d.AddPoint(Punkt(27))
            p2d.AddPoint(Punkt(29))
            p2d.AddPoint(Punkt(28))
            mat = Auswahl_Material(5).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eCoarse, False)

            p2d = New Poly2()
            p2d.AddPoint(Punkt(28))
            p2d.AddPoint(Punkt(5))
            p2d.AddPoint(Punkt(17))
            p2d.AddPoint(Punkt(30))
            mat = Auswahl_Material(5).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

            p2d = New Poly2()
            p2d.AddPoint(Punkt(27))
            p2d.AddPoint(Punkt(29))
            p2d.AddPoint(Punkt(30))
            p2d.AddPoint(Punkt(31))
            mat = Auswahl_Material(4).AecMaterial
            _iTherm.CreateHeatArea(p2d, mat, False, psitherm.eMeshDensity.eMedium, False)

            ' Boundaries are only created for types 0 and 2. Type 1 gets areas and a calculation
            ' type, but no boundary lines and no U-value sections.
            Select Case Art
                Case 0
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(4))
                    p2d.AddPoint(Punkt(21))
                    ' Each boundary takes its color, text and the Psi and f values for temperature
                    ' and Rs from a group of RB_ members, named by side and number.
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.outside, p2d, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(21))
                    p2d.AddPoint(Punkt(11))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.ExtLand, p2d, RB_Erdreich_2_Farbe, RB_Erdreich_2_Text, RB_Erdreich_2_Psi_Temp, RB_Erdreich_2_Psi_Rs, RB_Erdreich_2_f_Temp, RB_Erdreich_2_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(1))
                    p2d.AddPoint(Punkt(26))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.inside, p2d, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(26))
                    p2d.AddPoint(Punkt(31))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.inside, p2d, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(11))
                    p2d.AddPoint(Punkt(13))
                    p2d.AddPoint(Punkt(5))
                    p2d.AddPoint(Punkt(17))

                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.ExtLand, p2d, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                    ' U-value sections exist only for type 0. Each takes two Punkt entries, a
                    ' label, a Wirkungslaenge entry and a final factor, which is 1 for U1 and 0.6
                    ' for U2 and U3.
                    _iTherm.CreateUValueSection(Punkt(32), Punkt(33), "U1", Wirkungslaenge(1), 1)
                    _iTherm.CreateUValueSection(Punkt(36), Punkt(37), "U2", Wirkungslaenge(2), 0.6)
                    _iTherm.CreateUValueSection(Punkt(34), Punkt(35), "U3", Wirkungslaenge(3), 0.6)

                Case 2
                    ' Here the outside boundary runs on from Punkt 21 to 20. Type 0 instead has a
                    ' separate ground boundary from Punkt 21 to 11.
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(4))
                    p2d.AddPoint(Punkt(21))
                    p2d.AddPoint(Punkt(20))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.outside, p2d, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(1))
                    p2d.AddPoint(Punkt(26))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.inside, p2d, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(26))
                    p2d.AddPoint(Punkt(31))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.inside, p2d, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)
                    p2d = New Poly2()
                    p2d.AddPoint(Punkt(24))
                    p2d.AddPoint(Punkt(25))
                    _iTherm.CreateHeatBoundary(psitherm.BoundaryType.ExtLand, p2d, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)
            End Select

            ' Types 0 and 1 calculate temperatures and type 2 calculates fRsi, so types 0 and 1
            ' differ only in boundaries and U-value sections.
            Select Case Art
                Case 0, 1
                    _iTherm.CalculationType = psitherm.eCalculationType.Temperatur
                Case 2
                    _iTherm.CalculationType = psitherm.eCalculationType.fRsi
            End Select

            ' The first three dimension chains carry a label and the last six do not. The sign of
            ' the fourth argument differs between chains and is passed on unchanged.
            Masskette_einfuegen(_iTherm, Punkt(39), Punkt(38), -0.25, "AAW")
            Masskette_einfuegen(_iTherm, Punkt(40), Punkt(39), -0.25, "Abw")
            Masskette_einfuegen(_iTherm, Punkt(41), Punkt(42), +0.2, "Abf")
            Masskette_einfuegen(_iTherm, Punkt(4), Punkt(3), -0.15)
            Masskette_einfuegen(_iTherm, Punkt(3), Punkt(2), -0.15)
            Masskette_einfuegen(_iTherm, Punkt(2), Punkt(1), -0.15)
            Masskette_einfuegen(_iTherm, Punkt(16), Punkt(17), +0.2)
            Masskette_einfuegen(_iTherm, Punkt(17), Punkt(30), +0.2)
            Masskette_einfuegen(_iTherm, Punkt(30), Punkt(31), +0.2)

            ' Punkt 43 holds the heated-room text. The resource title at Punkt 100 is centered
            ' horizontally.
            Text_einfuegen(_iTherm, Punkt(43), My.Resources.Text_Beheizt)
            Text_einfuegen(_iTherm, Punkt(100), My.Resources.Name_Auswahl_3, CyGUI.Drawing.HAlignment.Center)

            ' Each insulation symbol is placed with three Punkt entries.
            Daemmung_einfuegen(_iTherm, Punkt(26), Punkt(28), Punkt(27))
            Daemmung_einfuegen(_iTherm, Punkt(5), Punkt(17), Punkt(28))
            Daemmung_einfuegen(_iTherm, Punkt(8), Punkt(3), Punkt(4))

            ' Fits the drawing to the view and activates the view's parent window before the
            ' dialog closes.
            _iTherm.ZoomAll()
            CyCore.Application.OnMdiChildActivate(_iTherm.ParentView)
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Sets up the form for detail 4. This does not build any model; it only sets up the inputs and
    ''' the preview.
    ''' </summary>
    Private Sub Detail_4_Setzen()
        Dim count As Integer
        ' Declared for indices 0 to 10, but only slots 1 to 8 are filled and read. This lines them
        ' up with the selector numbers used by Auswahl_Material.
        Dim Mat(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' The flag pattern and the leading 0 are passed on unchanged to Berechungsart_Setzen.
        Berechungsart_Setzen(0, False, False, True, True, True, False)

        ' The same count enables the selectors and thickness fields and also bounds the loop
        ' below, so all three stay in step.
        count = 8
        Materialauswahl_aktivieren(count)
        Materialdicke_aktivieren(count)

        Mat(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Mat(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Mat(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Mat(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' The insulation material is looked up three times, for slots 3, 5 and 7. Each of those
        ' selectors starts with it but can be changed on its own.
        Mat(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Mat(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Mat(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Mat(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        For index As Integer = 1 To count
            Auswahl_Material(index).InitMaterialSelector(Mat(index))
        Next

        ' In each call the first value lies between the second and third, for example 0.3 between
        ' 0.24 and 0.6. The eighth thickness is all zero, and only the sixth call takes the extra
        ' arguments 2 and 0.01.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.05, 0.03, 0.15)
        Materialdicke_4_setzen(0.05, 0.03, 0.15)
        Materialdicke_5_setzen(0.05, 0.03, 0.2)
        Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_7_setzen(0.05, 0.03, 0.2)
        Materialdicke_8_setzen(0, 0, 0)

        ' Shows template 4 once all selectors and thicknesses are set.
        Vorlage_Vorschau(4)
    End Sub
    ''' <summary>
    ''' Loads the preview from PlugIns\C1Assistent\Bild_4.png under the application folder. It swaps
    ''' each backslash for the platform's directory separator, and Image.FromFile throws if the file
    ''' is missing.
    ''' </summary>
    Private Sub Detail_4_Vorschau()
        'Vorschau einblenden
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_4.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
End Class
