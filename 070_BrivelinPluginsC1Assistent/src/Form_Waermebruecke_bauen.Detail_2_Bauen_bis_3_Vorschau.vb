' Builds a two-dimensional heat-flow model for detail template 2 in a new PsiTherm view, and
' prepares the input form and preview picture for template 3. Detail_2_Bauen reads the calculation
' type from the form's selection. It then turns the Punkt coordinates and the Auswahl_Material
' selectors into heat areas, boundaries, U-value sections, dimension chains, texts and
' Daemmung_einfuegen marks, and closes the form once the view is filled. Detail_3_Setzen loads
' materials into selectors 1 to 7 and sets the thickness inputs before calling
' Vorlage_Vorschau(3), while Detail_3_Vorschau loads Bild_3.png into the preview box. Both
' templates use Auswahl_Material: Detail_3_Setzen initialises selectors 1 to 7, and Detail_2_Bauen
' reads selectors 0 to 7 through AecMaterial.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyPlugIn
Imports Microsoft.VisualBasic.Compatibility


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '**********************************************************************************************
    '************************************* Vorlagefunktionen  *************************************
    '**********************************************************************************************

    ' Detail_2_Bauen            Baut die Geometrie und Randbedingung für Detailvorlage 2
    ' Detail_3_Setzen           Setzt die Werte für die Detailvorlage 3
    ' Detail_3_Vorschau         Laden der Detailvorlage Bild_3.png
    '**********************************************************************************************
    '************************************** start Vorlage 2  **************************************
    '**********************************************************************************************
    Private Sub Detail_2_Bauen()
        ' Abmessungen in das Formular Detail_2_Abmessungen schreiben
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Runs before the view is created and before any Punkt value is read, so every polygon
        ' below uses the coordinates as they stand after this call.
        Detail_2_Abmessungen()

        Dim view As IView = Application.ActiveView
        ' The value 20 is passed as given; a Nothing result leads to the Return below, so no area
        ' is built and the form stays open because Me.Close is never reached.
        Dim Detail_el As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
        If Detail_el Is Nothing Then
            Return
        Else

            ' The order of the AddPoint calls sets the vertex order of each outline, so swapping
            ' two calls changes the shape; Mauerwerk_1 uses corners 1-2-5-4 with selector 1 and
            ' the coarse mesh.
            Dim Mauerwerk_1 As New Poly2
            Mauerwerk_1.AddPoint(Punkt(1))
            Mauerwerk_1.AddPoint(Punkt(2))
            Mauerwerk_1.AddPoint(Punkt(5))
            Mauerwerk_1.AddPoint(Punkt(4))
            Detail_el.CreateHeatArea(Mauerwerk_1, Auswahl_Material(1).AecMaterial, False, eMeshDensity.Coarse, False)

            ' Daemmung_1 reuses Punkt 2 and 5, so it shares the edge 2-5 with Mauerwerk_1 and the
            ' two areas meet without a gap.
            Dim Daemmung_1 As New Poly2
            Daemmung_1.AddPoint(Punkt(2))
            Daemmung_1.AddPoint(Punkt(3))
            Daemmung_1.AddPoint(Punkt(6))
            Daemmung_1.AddPoint(Punkt(5))
            Detail_el.CreateHeatArea(Daemmung_1, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Normal, False)

            ' Berechnungsart is the item data of the selected entry, not its list index. Cases 0 and 1 build
            ' the slab variant and case 2 the ceiling variant; any other value gets only the areas
            ' outside this Select.
            Select Case Berechnungsart
                Case 0, 1 'Bodenplatte
                    ' Stahlbeton_1, Stahlbeton_2, Estrich_2 and Putz_1 are repeated unchanged in
                    ' Case 2, with the same points, selectors and mesh.
                    Dim Stahlbeton_1 As New Poly2
                    Stahlbeton_1.AddPoint(Punkt(6))
                    Stahlbeton_1.AddPoint(Punkt(8))
                    Stahlbeton_1.AddPoint(Punkt(16))
                    Stahlbeton_1.AddPoint(Punkt(19))
                    Detail_el.CreateHeatArea(Stahlbeton_1, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

                    Dim Stahlbeton_2 As New Poly2
                    Stahlbeton_2.AddPoint(Punkt(9))
                    Stahlbeton_2.AddPoint(Punkt(10))
                    Stahlbeton_2.AddPoint(Punkt(14))
                    Stahlbeton_2.AddPoint(Punkt(13))
                    Detail_el.CreateHeatArea(Stahlbeton_2, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

                    Dim Estrich_2 As New Poly2
                    Estrich_2.AddPoint(Punkt(13))
                    Estrich_2.AddPoint(Punkt(17))
                    Estrich_2.AddPoint(Punkt(18))
                    Estrich_2.AddPoint(Punkt(16))
                    Detail_el.CreateHeatArea(Estrich_2, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Normal, False)

                    ' Putz_1 is a triangle 7-8-9 and takes selector 5, like both Stahlbeton areas.
                    Dim Putz_1 As New Poly2
                    Putz_1.AddPoint(Punkt(7))
                    Putz_1.AddPoint(Punkt(8))
                    Putz_1.AddPoint(Punkt(9))
                    Detail_el.CreateHeatArea(Putz_1, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

                    ' Erdreich_1 is the only area in this case built with True as third argument;
                    ' its ten corners run 15-20-22-23 and then back through 18, 17, 14, 10, 9 and
                    ' 7, the points that also bound Estrich_2, Stahlbeton_2 and Putz_1.
                    Dim Erdreich_1 As New Poly2
                    Erdreich_1.AddPoint(Punkt(15))
                    Erdreich_1.AddPoint(Punkt(20))
                    Erdreich_1.AddPoint(Punkt(22))
                    Erdreich_1.AddPoint(Punkt(23))
                    Erdreich_1.AddPoint(Punkt(18))
                    Erdreich_1.AddPoint(Punkt(17))
                    Erdreich_1.AddPoint(Punkt(14))
                    Erdreich_1.AddPoint(Punkt(10))
                    Erdreich_1.AddPoint(Punkt(9))
                    Erdreich_1.AddPoint(Punkt(7))
                    Detail_el.CreateHeatArea(Erdreich_1, Auswahl_Material(0).AecMaterial, True, eMeshDensity.Fine, False)

                ' Keeps the first four areas of Case 0, 1 and splits their former ground outline
                ' into Sturz_1 and a smaller Erdreich_1.
                Case 2 'Kellerdecke

                    Dim Stahlbeton_1 As New Poly2
                    Stahlbeton_1.AddPoint(Punkt(6))
                    Stahlbeton_1.AddPoint(Punkt(8))
                    Stahlbeton_1.AddPoint(Punkt(16))
                    Stahlbeton_1.AddPoint(Punkt(19))
                    Detail_el.CreateHeatArea(Stahlbeton_1, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

                    Dim Stahlbeton_2 As New Poly2
                    Stahlbeton_2.AddPoint(Punkt(9))
                    Stahlbeton_2.AddPoint(Punkt(10))
                    Stahlbeton_2.AddPoint(Punkt(14))
                    Stahlbeton_2.AddPoint(Punkt(13))
                    Detail_el.CreateHeatArea(Stahlbeton_2, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

                    Dim Estrich_2 As New Poly2
                    Estrich_2.AddPoint(Punkt(13))
                    Estrich_2.AddPoint(Punkt(17))
                    Estrich_2.AddPoint(Punkt(18))
                    Estrich_2.AddPoint(Punkt(16))
                    Detail_el.CreateHeatArea(Estrich_2, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Normal, False)

                    Dim Putz_1 As New Poly2
                    Putz_1.AddPoint(Punkt(7))
                    Putz_1.AddPoint(Punkt(8))
                    Putz_1.AddPoint(Punkt(9))
                    Detail_el.CreateHeatArea(Putz_1, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Normal, False)

                    ' Sturz_1 walks the same ten-point outline as Erdreich_1 in Case 0, 1, except
                    ' that it starts at 6-21 instead of 15-20; it takes selector 7 with False as
                    ' third argument.
                    Dim Sturz_1 As New Poly2
                    Sturz_1.AddPoint(Punkt(6))
                    Sturz_1.AddPoint(Punkt(21))
                    Sturz_1.AddPoint(Punkt(22))
                    Sturz_1.AddPoint(Punkt(23))
                    Sturz_1.AddPoint(Punkt(18))
                    Sturz_1.AddPoint(Punkt(17))
                    Sturz_1.AddPoint(Punkt(14))
                    Sturz_1.AddPoint(Punkt(10))
                    Sturz_1.AddPoint(Punkt(9))
                    Sturz_1.AddPoint(Punkt(7))
                    Detail_el.CreateHeatArea(Sturz_1, Auswahl_Material(7).AecMaterial, False, eMeshDensity.Fine, False)

                    ' The strip 15-20-21-6 becomes the area with True as third argument; it shares
                    ' the edge 21-6 with Sturz_1.
                    Dim Erdreich_1 As New Poly2
                    Erdreich_1.AddPoint(Punkt(15))
                    Erdreich_1.AddPoint(Punkt(20))
                    Erdreich_1.AddPoint(Punkt(21))
                    Erdreich_1.AddPoint(Punkt(6))
                    Detail_el.CreateHeatArea(Erdreich_1, Auswahl_Material(0).AecMaterial, True, eMeshDensity.Fine, False)
            End Select

            ' The areas after End Select are built for every Berechnungsart value.
            Dim Daemmung_2 As New Poly2
            Daemmung_2.AddPoint(Punkt(24))
            Daemmung_2.AddPoint(Punkt(25))
            Daemmung_2.AddPoint(Punkt(27))
            Daemmung_2.AddPoint(Punkt(26))
            Detail_el.CreateHeatArea(Daemmung_2, Auswahl_Material(4).AecMaterial, False, eMeshDensity.Coarse, False)

            ' Deckenputz shares corner 26 with Daemmung_2 and corner 28 with Fliesenbelag, and it
            ' takes selector 4 like Daemmung_2.
            Dim Deckenputz As New Poly2
            Deckenputz.AddPoint(Punkt(4))
            Deckenputz.AddPoint(Punkt(26))
            Deckenputz.AddPoint(Punkt(28))
            Deckenputz.AddPoint(Punkt(19))
            Detail_el.CreateHeatArea(Deckenputz, Auswahl_Material(4).AecMaterial, False, eMeshDensity.Normal, False)

            ' Selector 3 is read only here.
            Dim Fliesenbelag As New Poly2
            Fliesenbelag.AddPoint(Punkt(25))
            Fliesenbelag.AddPoint(Punkt(27))
            Fliesenbelag.AddPoint(Punkt(28))
            Fliesenbelag.AddPoint(Punkt(29))
            Detail_el.CreateHeatArea(Fliesenbelag, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Normal, False)

            ' Berechnungsart 0, 1 and 2 get boundaries here. Berechnungsart 1 shares the areas, the Temperatures
            ' calculation and the boundary and U-value sections with Berechnungsart 0.
            Select Case Berechnungsart
                Case 0, 1

                    Dim RB_1 As New Poly2
                        RB_1.AddPoint(Punkt(3))
                        RB_1.AddPoint(Punkt(7))
                        RB_1.AddPoint(Punkt(9))
                        RB_1.AddPoint(Punkt(10))
                    ' The outer edge 3-7-9-10 is an outside boundary with the RB_Aussen_1 colour,
                    ' text and factor values.
                    Detail_el.CreateHeatBoundary(BoundaryType.outside, RB_1,
                                                 RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                        ' The inside boundaries 1-24 and 24-29 are the same in both cases; only
                        ' the outside and ground boundaries differ.
                        Dim RB_2 As New Poly2
                        RB_2.AddPoint(Punkt(1))
                    RB_2.AddPoint(Punkt(24))
                    Detail_el.CreateHeatBoundary(BoundaryType.inside, RB_2,
                                                 RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                    Dim RB_3 As New Poly2
                    RB_3.AddPoint(Punkt(24))
                    RB_3.AddPoint(Punkt(29))
                    Detail_el.CreateHeatBoundary(BoundaryType.inside, RB_3,
                                                     RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

                    ' The ground boundary 10-14-17-18 runs through the same points that Erdreich_1
                    ' passes in reverse, so it lies on the edge between the ground area and the
                    ' Stahlbeton_2 and Estrich_2 areas.
                    Dim RB_4 As New Poly2
                    RB_4.AddPoint(Punkt(10))
                    RB_4.AddPoint(Punkt(14))
                    RB_4.AddPoint(Punkt(17))
                    RB_4.AddPoint(Punkt(18))
                    Detail_el.CreateHeatBoundary(BoundaryType.Ground, RB_4,
                                                     RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

                    ' Only Berechnungsart 0 and 1 create U-value sections; U1 spans Punkt 30 to 31
                    ' and U2 spans Punkt 32 to 33, and the last arguments 1 and 0.6 are passed as
                    ' given.
                    Detail_el.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1)
                    Detail_el.CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 0.6)
                Case 2

                    ' In Case 2 the outside boundary stops at 3-6-21, ending on the edge 6-21 that
                    ' the ground strip shares with Sturz_1.
                    Dim RB_1 As New Poly2
                    RB_1.AddPoint(Punkt(3))
                    RB_1.AddPoint(Punkt(6))
                    RB_1.AddPoint(Punkt(21))
                    Detail_el.CreateHeatBoundary(BoundaryType.outside, RB_1,
                                                 RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                    Dim RB_2 As New Poly2
                    RB_2.AddPoint(Punkt(1))
                    RB_2.AddPoint(Punkt(24))
                    Detail_el.CreateHeatBoundary(BoundaryType.inside, RB_2,
                                                 RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                    Dim RB_3 As New Poly2
                    RB_3.AddPoint(Punkt(24))
                    RB_3.AddPoint(Punkt(29))
                    Detail_el.CreateHeatBoundary(BoundaryType.inside, RB_3,
                                                     RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)


                    ' The ground boundary here is the single segment 22-23, which is also an edge
                    ' of Sturz_1.
                    Dim RB_4 As New Poly2
                    RB_4.AddPoint(Punkt(22))
                    RB_4.AddPoint(Punkt(23))
                    Detail_el.CreateHeatBoundary(BoundaryType.Ground, RB_4,
                                                     RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            End Select
            ' For a Berechnungsart outside 0 to 2, CalculationType keeps whatever value the created view had.
            Select Case Berechnungsart
                Case 0, 1
                    Detail_el.CalculationType = eCalculationType.Temperatures
                Case 2
                    Detail_el.CalculationType = eCalculationType.U_Value
            End Select


            ' The two labelled chains use Punkt 34 to 37 and are added only for 0 and 1, at
            ' offsets -0.25 and 0.2.
            If Berechnungsart = 0 OrElse Berechnungsart = 1 Then
                Masskette_einfuegen(Detail_el, Punkt(34), Punkt(35), -0.25, "AAW")
                Masskette_einfuegen(Detail_el, Punkt(36), Punkt(37), 0.2, "Abf")
            End If

            ' These chains are added for every Berechnungsart. 3-2 and 2-1 are edges of Daemmung_1
            ' and Mauerwerk_1 at offset -0.15. The chains 18-16, 16-19, 19-28 and 28-29 form one
            ' continuous line at offset 0.2, because each one starts where the one before it ends.
            Masskette_einfuegen(Detail_el, Punkt(3), Punkt(2), -0.15)
            Masskette_einfuegen(Detail_el, Punkt(2), Punkt(1), -0.15)
            Masskette_einfuegen(Detail_el, Punkt(18), Punkt(16), 0.2)
            Masskette_einfuegen(Detail_el, Punkt(16), Punkt(19), 0.2)
            Masskette_einfuegen(Detail_el, Punkt(19), Punkt(28), 0.2)
            Masskette_einfuegen(Detail_el, Punkt(28), Punkt(29), 0.2)

            ' The first text uses the default alignment of Text_einfuegen; the second is centred
            ' on Punkt(100).
            Text_einfuegen(Detail_el, Punkt(38), My.Resources.Text_Beheizt)
            Text_einfuegen(Detail_el, Punkt(100), My.Resources.Name_Auswahl_2, HAlignment.Center)

            ' Each call receives three corners of one area: 27-25-26 of Daemmung_2, 4-19-26 of
            ' Deckenputz and 17-18-13 of Estrich_2; the third call also runs when Berechnungsart
            ' builds no Estrich_2.
            Daemmung_einfuegen(Detail_el, Punkt(27), Punkt(25), Punkt(26))
            Daemmung_einfuegen(Detail_el, Punkt(4), Punkt(19), Punkt(26))
            Daemmung_einfuegen(Detail_el, Punkt(17), Punkt(18), Punkt(13))

            ' ZoomAll fits the finished model, the parent view is activated as the MDI child, and
            ' only then is the form closed; this is reached only when the view was created.
            Detail_el.ZoomAll()
            Application.OnMdiChildActivate(Detail_el.ParentView)
            Me.Close()
        End If
    End Sub


    '**********************************************************************************************
    '************************************ start Vorlage 3  ****************************************
    '**********************************************************************************************
    Private Sub Detail_3_Setzen()
        ' Abmessungen in Setzen
        Dim i As Integer
        ' The array has indices 0 to 10, but only 1 to 7 are filled and read; the others stay
        ' Nothing.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Berechungsart_Setzen(0, False, False, True, True, True, False)
        ' i counts the material rows of template 3. It sets how many selectors and thickness
        ' inputs are enabled and bounds the loop below, so adding a material means raising i and
        ' filling Material(i).
        i = 7
        Materialauswahl_aktivieren(i)
        Materialdicke_aktivieren(i)
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Material(3) and Material(5) look up the same name, so selectors 3 and 5 start with the
        ' same material.
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)
        ' Selector x receives Material(x); Auswahl_Material(0) is not initialised here.
        For x As Integer = 1 To i
            Auswahl_Material(x).InitMaterialSelector(Material(x))
        Next

        ' In each of the first six calls the first value lies between the second and third, for
        ' example 0.005 <= 0.01 <= 0.03. The sixth call passes two more values, 2 and 0.01, and
        ' the seventh passes only zeros.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.05, 0.03, 0.15)
        Materialdicke_4_setzen(0.05, 0.03, 0.15)
        Materialdicke_5_setzen(0.05, 0.03, 0.2)
        Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_7_setzen(0, 0, 0)
        ' Runs last, after all selectors and thicknesses are set.
        Vorlage_Vorschau(3)
    End Sub

    '**********************************************************************************************
    '*************************************** start Vorschau  **************************************
    '**********************************************************************************************
    Private Sub Detail_3_Vorschau()
        ' The path is built with backslashes, and then every backslash is replaced by the
        ' platform's separator, so on a system that uses '/' it ends in
        ' /PlugIns/C1Assistent/Bild_3.png. Image.FromFile throws if the file is missing or is not
        ' a valid image, and the file stays open as long as the Image object is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_3.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

End Class
