' Builds two psi-value thermal bridge details, 50 and 51, as new PsiTherm views, and prepares the
' wizard's inputs for details 51 and 52. For a detail, a Setzen routine enables the material and
' thickness inputs, preloads each selector from the AEC material database and sets the thickness
' numbers. A Vorschau routine shows a preview picture. An Abmessungen routine turns the entered
' thicknesses into the form-wide Punkt and Wirkungslaenge arrays. A Bauen routine then reads those
' arrays to place heat areas, boundaries, U-value sections, dimension chains, texts and
' insulation, and it must run its own Abmessungen routine first because point indices only mean
' something after that routine has filled Punkt.
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Allgemein

    'Randbedingungen

    'Geometrie


#Region "Bauen"

    ''' <summary>
    ''' Uses the point layout produced by Detail_50_Abmessungen. If CreatePsiThermView returns
    ''' Nothing, nothing is drawn and the form stays open; otherwise the form closes once the new
    ''' view has been activated.
    ''' </summary>
    Private Sub Detail_50_Bauen()

        ' The Select Case further down maps item data 0 and 1 to Simple_Psi and 2 to Optimal_Psi;
        ' any other value leaves CalculationType as the new view set it.
        Dim Berechungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Must come before every Punkt and Wirkungslaenge lookup below, since it rebuilds both
        ' arrays for this detail.
        Detail_50_Abmessungen()

        Dim Temp_View As IView
        ' The detail view is created from whichever view is active when the build is started.
        Temp_View = Application.ActiveView

        Dim Bauart As IPsiDetailElement
        Bauart = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Temp_View, 20)

        If Not Bauart Is Nothing Then

            ' Each heat area is a polygon whose corners are listed in order around its outline.
            ' Its material comes from the selector with the matching index that the Setzen routine
            ' initialised, so selector 1 fills this first area.
            Dim Temp_Rahmen As New Poly2
            Temp_Rahmen.AddPoint(Punkt(4))
            Temp_Rahmen.AddPoint(Punkt(3))
            Temp_Rahmen.AddPoint(Punkt(7))
            Temp_Rahmen.AddPoint(Punkt(12))
            Temp_Rahmen.AddPoint(Punkt(10))
            Temp_Rahmen.AddPoint(Punkt(8))
            Dim Temp_Material As IAECMaterial
            Temp_Material = Auswahl_Material(1).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(3))
            Temp_Rahmen.AddPoint(Punkt(2))
            Temp_Rahmen.AddPoint(Punkt(6))
            Temp_Rahmen.AddPoint(Punkt(7))
            Temp_Material = Auswahl_Material(2).AecMaterial
            ' The skipped argument leaves the optional parameter between material and mesh density
            ' at its default, and this area is meshed coarsely.
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material, , eMeshDensity.Coarse)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(2))
            Temp_Rahmen.AddPoint(Punkt(6))
            Temp_Rahmen.AddPoint(Punkt(11))
            Temp_Rahmen.AddPoint(Punkt(9))
            Temp_Rahmen.AddPoint(Punkt(5))
            Temp_Rahmen.AddPoint(Punkt(1))
            Temp_Material = Auswahl_Material(3).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(12))
            Temp_Rahmen.AddPoint(Punkt(11))
            Temp_Rahmen.AddPoint(Punkt(13))
            Temp_Rahmen.AddPoint(Punkt(14))
            Temp_Material = Auswahl_Material(5).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(13))
            Temp_Rahmen.AddPoint(Punkt(15))
            Temp_Rahmen.AddPoint(Punkt(16))
            Temp_Rahmen.AddPoint(Punkt(14))
            Temp_Material = Auswahl_Material(4).AecMaterial
            ' Within this routine, selector 4's area is the only one given a fine mesh and the
            ' trailing True flag.
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material, , eMeshDensity.Fine, True)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(16))
            Temp_Rahmen.AddPoint(Punkt(10))
            Temp_Rahmen.AddPoint(Punkt(8))
            Temp_Rahmen.AddPoint(Punkt(4))
            ' Boundaries are open polylines. The colour, label and the temperature and
            ' surface-resistance values for the psi and f calculations come from the RB_Aussen_1
            ' fields here and from the RB_Innen_2 fields for the inside edge.
            Bauart.CreateHeatBoundary(BoundaryType.outside, Temp_Rahmen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(15))
            Temp_Rahmen.AddPoint(Punkt(9))
            Temp_Rahmen.AddPoint(Punkt(5))
            Temp_Rahmen.AddPoint(Punkt(1))
            Bauart.CreateHeatBoundary(BoundaryType.inside, Temp_Rahmen, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Each U-value section is a segment between two points, labelled U1 or U2 and given
            ' the matching effective length computed by the Abmessungen routine.
            Bauart.CreateUValueSection(Punkt(17), Punkt(18), "U1", Wirkungslaenge(1))

            Bauart.CreateUValueSection(Punkt(19), Punkt(20), "U2", Wirkungslaenge(2))

            Select Case Berechungsart
                Case 0, 1
                    Bauart.CalculationType = eCalculationType.Simple_Psi

                Case 2
                    Bauart.CalculationType = eCalculationType.Optimal_Psi

            End Select

            ' Dimension chains are placed between point pairs with an offset of -0.2.
            Masskette_einfuegen(Bauart, Punkt(30), Punkt(31), -0.2, "AAW")
            Masskette_einfuegen(Bauart, Punkt(32), Punkt(33), -0.2, "AW")

            Text_einfuegen(Bauart, Punkt(34), My.Resources.Text_Beheizt)

            Text_einfuegen(Bauart, Punkt(100), My.Resources.Name_Auswahl_50, HAlignment.Center)

            Daemmung_einfuegen(Bauart, Punkt(13), Punkt(14), Punkt(12))

            ' The view is zoomed to its full extent and handed to the MDI host as the active child
            ' before the wizard closes itself.
            Bauart.ZoomAll()
            Application.OnMdiChildActivate(Bauart.ParentView)
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Follows the same sequence as Detail_50_Bauen, with indices from Detail_51_Abmessungen.
    ''' Selector 4 gets the outermost L-shaped layer, 2 the wall block left of x = 0, 1 the L-shape
    ''' below that block, 3 the L-shape between block and outer layer, 6 the strip from x = 0 to
    ''' 0.01 in the bottom band, and 5 the rest of that band.
    ''' </summary>
    Private Sub Detail_51_Bauen()

        Dim Berechungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_51_Abmessungen()

        Dim Temp_View As IView
        Temp_View = Application.ActiveView

        Dim Bauart As IPsiDetailElement
        Bauart = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Temp_View, 20)

        If Not Bauart Is Nothing Then

            Dim Temp_Rahmen As New Poly2
            Temp_Rahmen.AddPoint(Punkt(19))
            Temp_Rahmen.AddPoint(Punkt(20))
            Temp_Rahmen.AddPoint(Punkt(21))
            Temp_Rahmen.AddPoint(Punkt(22))
            Temp_Rahmen.AddPoint(Punkt(23))
            Temp_Rahmen.AddPoint(Punkt(24))
            Dim Temp_Material As IAECMaterial
            Temp_Material = Auswahl_Material(4).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(9))
            Temp_Rahmen.AddPoint(Punkt(10))
            Temp_Rahmen.AddPoint(Punkt(11))
            Temp_Rahmen.AddPoint(Punkt(12))
            Temp_Material = Auswahl_Material(2).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material, , eMeshDensity.Coarse)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(25))
            Temp_Rahmen.AddPoint(Punkt(26))
            Temp_Rahmen.AddPoint(Punkt(27))
            Temp_Rahmen.AddPoint(Punkt(28))
            Temp_Rahmen.AddPoint(Punkt(29))
            Temp_Rahmen.AddPoint(Punkt(30))
            Temp_Material = Auswahl_Material(1).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(13))
            Temp_Rahmen.AddPoint(Punkt(14))
            Temp_Rahmen.AddPoint(Punkt(15))
            Temp_Rahmen.AddPoint(Punkt(16))
            Temp_Rahmen.AddPoint(Punkt(17))
            Temp_Rahmen.AddPoint(Punkt(18))
            Temp_Material = Auswahl_Material(3).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(1))
            Temp_Rahmen.AddPoint(Punkt(2))
            Temp_Rahmen.AddPoint(Punkt(3))
            Temp_Rahmen.AddPoint(Punkt(4))
            Temp_Material = Auswahl_Material(6).AecMaterial
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(5))
            Temp_Rahmen.AddPoint(Punkt(6))
            Temp_Rahmen.AddPoint(Punkt(7))
            Temp_Rahmen.AddPoint(Punkt(8))
            Temp_Material = Auswahl_Material(5).AecMaterial
            ' The bottom band runs from x = 0.01 to Wandbreite and is 0.07 high; as in detail 50,
            ' only this area gets the fine mesh and the True flag.
            Bauart.CreateHeatArea(Temp_Rahmen, Temp_Material, , eMeshDensity.Fine, True)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(7))
            Temp_Rahmen.AddPoint(Punkt(20))
            Temp_Rahmen.AddPoint(Punkt(21))
            Temp_Rahmen.AddPoint(Punkt(22))
            ' The outside edge starts at the band's top right corner (Wandbreite, 0.07), goes to
            ' the outer layer's lower right corner, up its right face and across its top to x =
            ' -Wandbreite.
            Bauart.CreateHeatBoundary(BoundaryType.outside, Temp_Rahmen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Temp_Rahmen = New Poly2
            Temp_Rahmen.AddPoint(Punkt(25))
            Temp_Rahmen.AddPoint(Punkt(26))
            Temp_Rahmen.AddPoint(Punkt(27))
            Temp_Rahmen.AddPoint(Punkt(6))
            ' The inside edge runs along the underside of the layer below the wall block from x =
            ' -Wandbreite to x = d1, then to (d1, 0), then along y = 0 to x = Wandbreite.
            Bauart.CreateHeatBoundary(BoundaryType.inside, Temp_Rahmen, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' U1 crosses the bottom band vertically at x = Wandbreite/2. U2 crosses the whole wall
            ' build-up at x = -Wandbreite/2.
            Bauart.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1))

            Bauart.CreateUValueSection(Punkt(98), Punkt(99), "U2", Wirkungslaenge(2))

            Select Case Berechungsart
                Case 0, 1
                    Bauart.CalculationType = eCalculationType.Simple_Psi

                Case 2
                    Bauart.CalculationType = eCalculationType.Optimal_Psi

            End Select

            ' Both chains lie on the outer top line: AW spans x = 0 to Wandbreite and AAW spans
            ' -Wandbreite to 0.
            Masskette_einfuegen(Bauart, Punkt(93), Punkt(92), -0.2, "AW")
            Masskette_einfuegen(Bauart, Punkt(95), Punkt(94), -0.2, "AAW")

            Text_einfuegen(Bauart, Punkt(90), My.Resources.Text_Beheizt)

            Text_einfuegen(Bauart, Punkt(100), My.Resources.Name_Auswahl_51, HAlignment.Center)

            ' The layer-3 L-shape is split at its bend point 89 into a horizontal part (17, 89,
            ' 16, 15) and a vertical part (13, 14, 18, 89). The third call covers the strip
            ' 1-2-3-4.
            Daemmung_einfuegen(Bauart, Punkt(17), Punkt(89), Punkt(16), Punkt(15))
            Daemmung_einfuegen(Bauart, Punkt(13), Punkt(14), Punkt(18), Punkt(89))
            Daemmung_einfuegen(Bauart, Punkt(4), Punkt(1), Punkt(3), Punkt(2))

            Bauart.ZoomAll()
            Application.OnMdiChildActivate(Bauart.ParentView)
            Me.Close()

        End If

    End Sub

#End Region

#Region "Setzen"

    ''' <summary>
    ''' Enables six material selectors and thickness fields, preloads the selectors and sets the
    ''' thicknesses. Only layers 1 to 4 get non-zero numbers, which matches Detail_51_Abmessungen
    ''' reading only Dicke_Material_1 to 4.
    ''' </summary>
    Private Sub Detail_51_Setzen()

        Dim Anzahl_Material As Integer

        ' Declared with bounds 0 to 10 and filled from index 1, so slot 0 stays empty.
        Dim Auswahl_Material_CUV(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Material = 6
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Entries 1 and 4 look up the same constant, as do entries 3 and 6; each selector still
        ' receives its own initial value.
        Auswahl_Material_CUV(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Auswahl_Material_CUV(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Auswahl_Material_CUV(3) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Auswahl_Material_CUV(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Auswahl_Material_CUV(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Auswahl_Material_CUV(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        ' The loop is bounded by Anzahl_Material, so only the enabled selectors are initialised.
        For i = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Auswahl_Material_CUV(i))
        Next

        ' Each call takes three numbers per layer. In every non-zero call the first number lies
        ' between the other two, e.g. 0.015 within 0.005 to 0.03.
        Materialdicke_1_setzen(0.015, 0.005, 0.03)
        Materialdicke_2_setzen(0.175, 0.1, 0.3)
        Materialdicke_3_setzen(0.1, 0.03, 0.2)
        Materialdicke_4_setzen(0.015, 0.01, 0.03)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0, 0, 0)

        Vorlage_Vorschau(51)

    End Sub

    ''' <summary>
    ''' Follows the same pattern as Detail_51_Setzen but with seven selectors. The thickness calls
    ''' go up to layer 8, with layers 5 to 8 set to zero.
    ''' </summary>
    Private Sub Detail_52_Setzen()

        Dim Anzahl_Material As Integer

        Dim Auswahl_Material_CUV(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Material = 7
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        Auswahl_Material_CUV(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Auswahl_Material_CUV(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Auswahl_Material_CUV(3) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Auswahl_Material_CUV(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Auswahl_Material_CUV(5) = AECManager.MaterialDatabase.FindMaterial(Material_Luftraum)
        Auswahl_Material_CUV(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Auswahl_Material_CUV(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        For i = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Auswahl_Material_CUV(i))
        Next

        Materialdicke_1_setzen(0.015, 0.005, 0.03)
        Materialdicke_2_setzen(0.175, 0.1, 0.3)
        Materialdicke_3_setzen(0.1, 0.03, 0.15)
        Materialdicke_4_setzen(0.1, 0.05, 0.15)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)

        Vorlage_Vorschau(52)

    End Sub

#End Region

#Region "Vorschau"

    Private Sub Detail_51_Vorschau()
        ' The path is built under the application directory and its backslashes are swapped for
        ' the platform separator. Image.FromFile throws if the file is missing and keeps the file
        ' open while the image is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_51.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_52_Vorschau()
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_52.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

#Region "Abmessungen"

    ''' <summary>
    ''' Here x = 0 is the right face of the wall block, negative x runs across the wall to
    ''' -Wandbreite, and y grows from the bottom band upward. Every CSng call throws if its field
    ''' does not hold numeric text.
    ''' </summary>
    Private Sub Detail_51_Abmessungen()

        Dim Wandbreite As Double

        ' Wandbreite is three times the total thickness, with a floor of 1. The defaults 0.015 +
        ' 0.175 + 0.1 + 0.015 = 0.305 give 0.915, so 1 is used; with layer 2 at 0.3 the sum is
        ' 0.43 and Wandbreite becomes 1.29.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3 > 1 Then
            Wandbreite = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3
        Else
            Wandbreite = 1
        End If

        ' ReDim without Preserve discards points left from any earlier call; indices not assigned
        ' below keep their default value.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        ' The bottom band is maue high. Together with Fenster, this puts the wall block's top edge
        ' at 0.07 + 0.03 = 0.10.
        Dim maue As Double
        maue = 0.07

        '-----fixe Betondicke-----
        Dim Beton As Double
        Beton = 0.01

        '----fixe Fensterdicke----
        Dim Fenster As Double
        Fenster = 0.03

        '-----fixe Kleberdicke----
        Dim Kleber As Double
        Kleber = 0.02

        '-----Flanken-----
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0 + Beton, 0)
        Punkt(3) = New Vector2(0 + Beton, 0 + maue)
        Punkt(4) = New Vector2(0, 0 + maue)


        Punkt(5) = New Vector2(0 + Beton, 0)
        Punkt(6) = New Vector2(Wandbreite, 0)
        Punkt(7) = New Vector2(Wandbreite, 0 + maue)
        Punkt(8) = New Vector2(0 + Beton, 0 + maue)

        '-----Mauerwerk-----
        Punkt(9) = New Vector2(0, 0 + maue + Fenster)
        ' Layer 2 hangs down from y = 0.10 by its thickness; with the default 0.175, its lower
        ' edge is at -0.075.
        Punkt(10) = New Vector2(0, 0 + maue + Fenster - CSng(Dicke_Material_2.Text))
        Punkt(11) = New Vector2(0 - Wandbreite, 0 + maue + Fenster - CSng(Dicke_Material_2.Text))
        Punkt(12) = New Vector2(0 - Wandbreite, 0 + maue + Fenster)

        ' Layer 3 forms an L shape: a vertical leg from x = 0 to Beton + Kleber = 0.03 between y =
        ' 0.07 and 0.10, and a horizontal leg of thickness d3 above the wall block.
        Punkt(13) = New Vector2(0, 0 + maue)
        Punkt(14) = New Vector2(0 + Beton + Kleber, 0 + maue)
        Punkt(15) = New Vector2(0 + Beton + Kleber, 0 + maue + Fenster + CSng(Dicke_Material_3.Text))
        Punkt(16) = New Vector2(0 - Wandbreite, 0 + maue + Fenster + CSng(Dicke_Material_3.Text))
        Punkt(17) = New Vector2(0 - Wandbreite, 0 + maue + Fenster)
        Punkt(18) = New Vector2(0, 0 + maue + Fenster)

        ' Layer 4 wraps layer 3 from outside; its top is at 0.10 + d3 + d4, which is 0.215 with
        ' the defaults.
        Punkt(19) = New Vector2(0 + Beton + Kleber, 0 + maue)
        Punkt(20) = New Vector2(0 + Beton + Kleber + CSng(Dicke_Material_4.Text), 0 + maue)

        Punkt(21) = New Vector2(0 + Beton + Kleber + CSng(Dicke_Material_4.Text), 0 + maue + Fenster + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text))
        Punkt(22) = New Vector2(0 - Wandbreite, 0 + maue + Fenster + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text))
        Punkt(23) = New Vector2(0 - Wandbreite, 0 + maue + Fenster + CSng(Dicke_Material_3.Text))
        Punkt(24) = New Vector2(0 + Beton + Kleber, 0 + maue + Fenster + CSng(Dicke_Material_3.Text))

        '-----Wand innen-----
        Punkt(25) = New Vector2(0 - Wandbreite, 0 + maue + Fenster - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text))
        Punkt(26) = New Vector2(0 + CSng(Dicke_Material_1.Text), 0 + maue + Fenster - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text))
        Punkt(27) = New Vector2(0 + CSng(Dicke_Material_1.Text), 0)
        Punkt(28) = New Vector2(0, 0)
        Punkt(29) = New Vector2(0, 0 + maue + Fenster - CSng(Dicke_Material_2.Text))
        Punkt(30) = New Vector2(0 - Wandbreite, 0 + maue + Fenster - CSng(Dicke_Material_2.Text))

        '-----Zusatz-----
        Punkt(89) = New Vector2(Punkt(14).x, Punkt(18).y)
        ' Anchors the Text_Beheizt label 0.1 left of and 0.2 below layer 1's corner 26.
        Punkt(90) = New Vector2(Punkt(26).x - 0.1, Punkt(26).y - 0.2)

        '-----Masse-----
        Punkt(92) = New Vector2(Wandbreite, Punkt(21).y + 0)
        ' Punkt(93) and Punkt(94) coincide at x = 0, so the two dimension chains meet there.
        Punkt(93) = New Vector2(0, Punkt(21).y + 0)
        Punkt(94) = New Vector2(0, Punkt(21).y + 0)
        Punkt(95) = New Vector2(-Wandbreite, Punkt(21).y + 0)
        ' These points give the U-section ends used by Detail_51_Bauen: one across the bottom band
        ' at x = Wandbreite/2, one from layer 1's underside to the outer top at x = -Wandbreite/2.
        Punkt(96) = New Vector2(0 + Wandbreite / 2, 0)
        Punkt(97) = New Vector2(0 + Wandbreite / 2, 0 + maue)
        Punkt(98) = New Vector2(-Wandbreite / 2, Punkt(26).y)
        Punkt(99) = New Vector2(-Wandbreite / 2, Punkt(21).y)
        ' Anchors the centred title 0.35 above the outer top line.
        Punkt(100) = New Vector2(0, Punkt(21).y + 0.35)

        '-----Wirkungslaenge-----
        Wirkungslaenge(1) = Wandbreite
        ' Both effective lengths equal Wandbreite, the distance the model extends on each side of
        ' x = 0.
        Wirkungslaenge(2) = Wandbreite

    End Sub

#End Region

End Class
