' Builds thermal-bridge detail 110 as a PsiTherm view, and prepares the form for detail 111. For
' detail 110, Detail_110_Bauen first calls Detail_110_Abmessungen, which reads the thickness and
' slope text boxes and fills the form-level arrays Punkt and Wirkungslaenge. It then assembles
' closed Poly2 outlines from those points and adds them to the new view as heat areas, heat
' boundaries and U-value sections, followed by dimension chains and labels. For detail 111,
' Detail_111_Setzen fills the material selectors and thickness ranges, and Detail_111_Vorschau
' loads the preview picture.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Dialogs
Imports Torvolio.CyPlugIn
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Derives every vertex of detail 110 from the Dicke_Material_1 to _5 and Wert_Neigung text
    ''' boxes. The origin is where the wall's inner face meets the top edge of the heated room: wall
    ''' layers run towards negative x, and the slab rises above y = 0. Any failed CSng conversion is
    ''' caught below, which leaves Punkt only partly filled.
    ''' </summary>
    Private Sub Detail_110_Abmessungen()
        Try

            ' i is the length modelled past the junction in each direction: three times the total
            ' wall thickness, but at least 1. For example, 0.01 + 0.3 + 0.015 = 0.325, times 3 is
            ' 0.975, so i = 1; with 0.03 + 0.6 + 0.03 it becomes 1.98.
            Dim i As Double
            If ((CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3) > 1 Then
                i = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3

            Else
                i = 1
            End If
            ' ReDim without Preserve clears all earlier points, so index slots that are not
            ' assigned below stay empty. Wirkungslaenge uses only indices 1 and 2.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)

            Dim c, s1, s2, h1, y, y2 As Double

            ' These are fixed offsets in the same unit as the thickness boxes; they do not come
            ' from the form.
            c = 0.15 : s1 = 0.05 : s2 = 0.04
            h1 = 0.18 : y = 0.07 : y2 = 0.05
            ' Points 1 to 4 mark the layer boundaries of the wall at y = 0, and points 5 to 8 mark
            ' the same boundaries at y = -i. With 0.01/0.3/0.015 and i = 1, Punkt(4) is (-0.325,
            ' 0) and Punkt(8) is (-0.325, -1).
            Punkt(1) = New Vector2(0, 0)
            Punkt(2) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0)
            Punkt(3) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0)
            Punkt(4) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0)
            Punkt(5) = New Vector2(0, 0 - i)
            Punkt(6) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0 - i)
            Punkt(7) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - i)
            Punkt(8) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0 - i)
            ' Points 9 and 10 lie y and y + y2 inside the inner face of layer 2. With d1 = 0.01
            ' and d2 = 0.3, their x values are -0.24 and -0.19.
            Punkt(9) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + y, 0)
            Punkt(10) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + y + y2, 0)
            ' Points 15 to 17 sit at height Dicke_Material_5 (plus s1 for 17), and point 16 is
            ' shifted by c. The sloped points from 18 onward are chained: each is computed from an
            ' earlier one, so this order must be kept.
            Punkt(15) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + y + y2, CSng(Dicke_Material_5.Text))
            Punkt(16) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + y + y2 + c, CSng(Dicke_Material_5.Text))
            Punkt(17) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + y + y2, CSng(Dicke_Material_5.Text) + s1)
            Punkt(18) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), c / 2, Punkt(17)))
            Punkt(19) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 270, c - (Punkt(18).x - Punkt(17).x), Punkt(18)))
            Punkt(20) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), 0.05, Punkt(18)))
            Punkt(21) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), 0.05, Punkt(19)))

            ' Points 23 and 24 close the room side at x = +i, at heights 0 and Dicke_Material_5.
            Punkt(23) = New Vector2(0 + i, 0)
            Punkt(24) = New Vector2(0 + i, CSng(Dicke_Material_5.Text))
            ' Points 25 to 29 trace the sloped outer element. They run from Punkt(20), using the
            ' angle Wert_Neigung rotated by 90, 180 or 270 and the lengths s2, i, h1 and 2*i.
            ' Points 26 and 28 therefore lie a distance i either side of the start along the
            ' slope.
            Punkt(25) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, s2, Punkt(20)))
            Punkt(26) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), i, Punkt(25)))
            Punkt(27) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, h1, Punkt(26)))
            Punkt(28) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 180, 2 * i, Punkt(27)))
            Punkt(29) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, h1 - s2, Punkt(28)))
            ' Points 30 to 35 connect the sloped part back to the wall layers. Points 31 and 32
            ' take the height of point 30 at the x positions of the layer 2/3 boundary and the
            ' outer face.
            Punkt(30) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, y2, Punkt(17)))
            Punkt(31) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Punkt(30).y)
            Punkt(32) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Punkt(30).y)
            Punkt(33) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, h1 - s2 - 0.02, Punkt(20)))
            Punkt(34) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, Punkt(33).x - Punkt(31).x, Punkt(33)))
            Punkt(35) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, y + CSng(Dicke_Material_3.Text), Punkt(30)))

            ' This branch compares how far Punkt(21) rises above Punkt(16) with Dicke_Material_4.
            ' If it rises further, the kink of the upper outline is placed on the line from
            ' Punkt(19), and Punkt(42) is Punkt(21). Otherwise the kink is found from Punkt(21) at
            ' a right angle, and Punkt(42) is Punkt(38). Both branches put points 40 and 41 0.22
            ' to the right of Punkt(38).
            If Punkt(21).y - Punkt(16).y > CSng(Dicke_Material_4.Text) Then
                Punkt(36) = Punkt(19)
                Punkt(37) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), CSng(Dicke_Material_4.Text) - (Punkt(19).y - Punkt(16).y), Punkt(36)))
                Punkt(38) = Punkt(37)
                Punkt(39) = New Vector2(0 + i, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
                Punkt(40) = New Vector2(Punkt(38).x + 0.22, Punkt(39).y)
                Punkt(41) = New Vector2(Punkt(38).x + 0.22, Punkt(33).y)
                Punkt(42) = Punkt(21)
            Else
                Punkt(36) = Punkt(19)
                Punkt(37) = Punkt(21)
                Punkt(38) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text) + 90, CSng(Dicke_Material_4.Text) - (Punkt(21).y - Punkt(16).y), Punkt(37)))
                Punkt(39) = New Vector2(0 + i, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
                Punkt(40) = New Vector2(Punkt(38).x + 0.22, Punkt(39).y)
                Punkt(41) = New Vector2(Punkt(38).x + 0.22, Punkt(33).y)
                Punkt(42) = Punkt(38)
            End If
            ' Point 43 closes the outer area; it is computed from Punkt(25) so that it reaches the
            ' height of Punkt(41).
            Punkt(43) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), Punkt(41).y - Punkt(25).y, Punkt(25)))

            ' Points 50 to 53 are the end points of the two U-value sections: one across the wall
            ' at mid-depth y = -i/2, and one through the slab at x = i/2. Points 54 to 56 and 100
            ' only anchor labels and dimensions.
            Punkt(50) = New Vector2(0, 0 - i / 2)
            Punkt(51) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0 - i / 2)
            Punkt(52) = New Vector2(0 + i / 2, 0)
            Punkt(53) = New Vector2(0 + i / 2, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
            Punkt(54) = New Vector2(Punkt(52).x, Punkt(50).y)
            Punkt(55) = New Vector2(Punkt(8).x, Punkt(39).y)
            Punkt(56) = New Vector2(Punkt(52).x, Punkt(39).y + 0.4)
            Punkt(100) = New Vector2(Punkt(27).x, Punkt(27).y + 0.3)

            ' These are the lengths handed to the U-value sections. With i = 1, d4 = 0.18 and d5 =
            ' 0.0125, the first is 1.1925; with 0.325 of wall it is 1.325 for the second.
            Wirkungslaenge(1) = i + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)
            Wirkungslaenge(2) = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + i)

        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller carries on after this method
            ' returns.
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The view is created only after the points exist; Detail_110_Abmessungen has to run first
    ''' because every polygon below reads Punkt.
    ''' </summary>
    Private Sub Detail_110_Bauen()
        Dim Berechungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_110_Abmessungen()

        Dim View As IView = Application.ActiveView
        Dim MyView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
        ' If no view could be created, nothing is built and the form stays open.
        If MyView Is Nothing = False Then

            ' The trailing numbers repeat the Punkt index of each vertex, and each polygon is
            ' listed in outline order. This outer area is the only one created with the third
            ' argument True and with High mesh density.
            Dim Fläche_Aussen1 As New Poly2 : With Fläche_Aussen1
                .AddPoint(Punkt(43)) '43
                .AddPoint(Punkt(26)) '26
                .AddPoint(Punkt(27)) '27
                .AddPoint(Punkt(28)) '28
                .AddPoint(Punkt(29)) '29
                .AddPoint(Punkt(35)) '35
                .AddPoint(Punkt(32)) '32
                .AddPoint(Punkt(31)) '31
                .AddPoint(Punkt(34)) '34
                .AddPoint(Punkt(33)) '33
            End With
            ' Auswahl_Material is read by fixed index per area. Index 4 supplies four areas, and
            ' index 2 supplies both Fläche_Luft2 and Füllung2.
            Dim Material_Aussen1 As IAECMaterial = Auswahl_Material(0).AecMaterial
            MyView.CreateHeatArea(Fläche_Aussen1, Material_Aussen1, True, eMeshDensity.High, False)

            Dim Fläche_Luft1 As New Poly2 : With Fläche_Luft1
                .AddPoint(Punkt(1)) '1
                .AddPoint(Punkt(2)) '2
                .AddPoint(Punkt(6)) '6
                .AddPoint(Punkt(5)) '5
            End With
            Dim Material_Luft1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            MyView.CreateHeatArea(Fläche_Luft1, Material_Luft1, False, eMeshDensity.Zero, False)

            Dim Fläche_Luft2 As New Poly2 : With Fläche_Luft2
                .AddPoint(Punkt(2)) '2
                .AddPoint(Punkt(3)) '3
                .AddPoint(Punkt(7)) '7
                .AddPoint(Punkt(6)) '6
            End With
            Dim Material_Luft2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            MyView.CreateHeatArea(Fläche_Luft2, Material_Luft2, False, eMeshDensity.Low, False)

            Dim Füllung1 As New Poly2 : With Füllung1
                .AddPoint(Punkt(8)) '8
                .AddPoint(Punkt(7)) '7
                .AddPoint(Punkt(31)) '31
                .AddPoint(Punkt(32)) '32
            End With
            Dim Material_Füllung1 As IAECMaterial = Auswahl_Material(3).AecMaterial
            MyView.CreateHeatArea(Füllung1, Material_Füllung1, False, eMeshDensity.Zero, False)

            Dim Fläche_innen1 As New Poly2 : With Fläche_innen1
                .AddPoint(Punkt(23)) '23
                .AddPoint(Punkt(10)) '10
                .AddPoint(Punkt(17)) '17
                .AddPoint(Punkt(18)) '18
                .AddPoint(Punkt(19)) '19
                .AddPoint(Punkt(16)) '16
                .AddPoint(Punkt(24)) '24
            End With
            Dim Material_innen1 As IAECMaterial = Auswahl_Material(5).AecMaterial
            MyView.CreateHeatArea(Fläche_innen1, Material_innen1, False, eMeshDensity.Low, False)

            Dim Decke_innen1 As New Poly2 : With Decke_innen1
                .AddPoint(Punkt(19)) '19
                .AddPoint(Punkt(18)) '18
                .AddPoint(Punkt(20)) '20
                .AddPoint(Punkt(21)) '21
            End With
            Dim Material_Decke_innen As IAECMaterial = Auswahl_Material(6).AecMaterial
            MyView.CreateHeatArea(Decke_innen1, Material_Decke_innen, False, eMeshDensity.Zero, False)

            Dim Wand_innen1 As New Poly2 : With Wand_innen1
                .AddPoint(Punkt(9)) '9
                .AddPoint(Punkt(10)) '10
                .AddPoint(Punkt(17)) '17
                .AddPoint(Punkt(30)) '30
            End With
            Dim Material_Wand_innen As IAECMaterial = Auswahl_Material(4).AecMaterial
            MyView.CreateHeatArea(Wand_innen1, Material_Wand_innen, False, eMeshDensity.Zero, False)

            Dim oberer_Bereich_innen1 As New Poly2 : With oberer_Bereich_innen1
                .AddPoint(Punkt(20)) '20
                .AddPoint(Punkt(33)) '33
                .AddPoint(Punkt(34)) '34
                .AddPoint(Punkt(31)) '31
                .AddPoint(Punkt(30)) '30
                .AddPoint(Punkt(17)) '17
                .AddPoint(Punkt(18)) '18
            End With
            Dim Material_oberer_Bereich_innen1 As IAECMaterial = Auswahl_Material(4).AecMaterial
            MyView.CreateHeatArea(oberer_Bereich_innen1, Material_oberer_Bereich_innen1, False, eMeshDensity.Zero, False)

            Dim unterer_Bereich_innen1 As New Poly2 : With unterer_Bereich_innen1
                .AddPoint(Punkt(24)) '24
                .AddPoint(Punkt(16)) '16
                .AddPoint(Punkt(36)) '36
                .AddPoint(Punkt(37)) '37
                .AddPoint(Punkt(38)) '38
                .AddPoint(Punkt(39)) '39
            End With
            Dim Material_unterer_Bereich_innen1 As IAECMaterial = Auswahl_Material(4).AecMaterial
            MyView.CreateHeatArea(unterer_Bereich_innen1, Material_unterer_Bereich_innen1, False, eMeshDensity.Low, False)

            Dim oberer_Bereich_1 As New Poly2 : With oberer_Bereich_1
                .AddPoint(Punkt(38)) '38
                .AddPoint(Punkt(40)) '40
                .AddPoint(Punkt(41)) '41
                .AddPoint(Punkt(33)) '33
                .AddPoint(Punkt(42)) '42
            End With
            Dim Material_oberer_Bereich_1 As IAECMaterial = Auswahl_Material(4).AecMaterial
            MyView.CreateHeatArea(oberer_Bereich_1, Material_oberer_Bereich_1, False, eMeshDensity.Low, False)

            Dim Füllung2 As New Poly2 : With Füllung2
                .AddPoint(Punkt(3)) '3
                .AddPoint(Punkt(9)) '9
                .AddPoint(Punkt(30)) '30
                .AddPoint(Punkt(31)) '31
            End With
            Dim Material_Füllung2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            MyView.CreateHeatArea(Füllung2, Material_Füllung2, False, eMeshDensity.Low, False)

            Dim Fläche_Rahmen_Innen_Rs As New Poly2 : With Fläche_Rahmen_Innen_Rs
                .AddPoint(Punkt(8)) '8
                .AddPoint(Punkt(32)) '32
                .AddPoint(Punkt(31)) '31
                .AddPoint(Punkt(34)) '34
                .AddPoint(Punkt(33)) '33
            End With
            ' The outside boundary follows the outer face from Punkt(8) up to Punkt(33), reusing
            ' the same vertices as the outer heat area.
            MyView.CreateHeatBoundary(BoundaryType.outside, Fläche_Rahmen_Innen_Rs, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)


            Dim Fläche_Rahmen_Unbeheizt_1 As New Poly2 : With Fläche_Rahmen_Unbeheizt_1
                .AddPoint(Punkt(33)) '33
                .AddPoint(Punkt(41)) '41
                .AddPoint(Punkt(40)) '40
                .AddPoint(Punkt(39)) '39
            End With
            ' The top edge, from Punkt(33) across to Punkt(39), gets the BC_DiffusionRs boundary
            ' with its own RB_Unbeheizt_1 settings.
            MyView.CreateHeatBoundary(BoundaryType.BC_DiffusionRs, Fläche_Rahmen_Unbeheizt_1, RB_Unbeheizt_1_Farbe, RB_Unbeheizt_1_Text, RB_Unbeheizt_1_Psi_Temp, RB_Unbeheizt_1_Psi_Rs, RB_Unbeheizt_1_f_Temp, RB_Unbeheizt_1_f_Rs)


            Dim Seite_1 As New Poly2 : With Seite_1
                .AddPoint(Punkt(23)) '23
                .AddPoint(Punkt(1)) '1
            End With
            ' Two inside boundaries meet at the origin: one along the floor from x = i to 0, and
            ' one down the wall face from 0 to -i.
            MyView.CreateHeatBoundary(BoundaryType.inside, Seite_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Seite_2 As New Poly2 : With Seite_2
                .AddPoint(Punkt(1)) '1
                .AddPoint(Punkt(5)) '5
            End With
            MyView.CreateHeatBoundary(BoundaryType.inside, Seite_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' U1 spans the wall at mid-depth and U2 spans the slab. Each is given its
            ' Wirkungslaenge entry and a last argument of 1 or 0.8.
            MyView.CreateUValueSection(Punkt(50), Punkt(51), "U1", Wirkungslaenge(1), 1)
            MyView.CreateUValueSection(Punkt(52), Punkt(53), "U2", Wirkungslaenge(2), 0.8)
            ' Selections 0 and 1 both give a linear calculation and 2 adds condensation. Any other
            ' value leaves CalculationType as the view created it.
            Select Case Berechungsart
                Case 0, 1
                    MyView.CalculationType = PsiTherm.eCalculationType.ctLinear
                Case 2
                    MyView.CalculationType = PsiTherm.eCalculationType.ctLinearCondensation
            End Select

            ' The first dimension chain runs up the outer face to the top height, and the second
            ' runs from there across to Punkt(39); the negative offsets set their distance from
            ' the geometry.
            Masskette_einfuegen(MyView, Punkt(8), Punkt(55), -0.2, "AAW")
            Masskette_einfuegen(MyView, Punkt(55), Punkt(39), -0.3, "AD")
            Text_einfuegen(MyView, Punkt(54), My.Resources.Text_Beheizt)
            Text_einfuegen(MyView, Punkt(56), My.Resources.Text_Unbeheizt)
            Text_einfuegen(MyView, Punkt(100), My.Resources.Name_Auswahl_110, CyGUI.Drawing.HAlignment.Center)


            ' The form is closed only after the view has been zoomed and its parent activated, so
            ' it stays open whenever MyView was Nothing.
            MyView.ZoomAll()
            Application.OnMdiChildActivate(MyView.ParentView)

            Me.Close()

        End If
    End Sub


    ''' <summary>
    ''' Prepares the form for detail 111: it sets the calculation options, enables ten material and
    ''' thickness rows, and loads their defaults.
    ''' </summary>
    Private Sub Detail_111_Setzen()
        Dim i, Anzahl_Materialien_1_Luft As Integer
        ' Index 0 of this array is never filled; the loop below uses 1 to 10 so that
        ' Auswahl_Material(i) matches Wand_Aussen_Innen_Material(i).
        Dim Wand_Aussen_Innen_Material(10) As IAECMaterial

        Berechungsart_Setzen(1, True, False, False, False, False, False)

        Anzahl_Materialien_1_Luft = 10

        Materialauswahl_aktivieren(Anzahl_Materialien_1_Luft)
        Materialdicke_aktivieren(Anzahl_Materialien_1_Luft)


        ' FindMaterial is called once per row; Material_Putz and Material_Daemmung are each looked
        ' up twice for separate layers.
        Wand_Aussen_Innen_Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Wand_Aussen_Innen_Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Wand_Aussen_Innen_Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Wand_Aussen_Innen_Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Wand_Aussen_Innen_Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Wand_Aussen_Innen_Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Wand_Aussen_Innen_Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Wand_Aussen_Innen_Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Wand_Aussen_Innen_Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Wand_Aussen_Innen_Material(10) = AECManager.MaterialDatabase.FindMaterial(Material_Luftraum)

        For i = 1 To Anzahl_Materialien_1_Luft
            Auswahl_Material(i).InitMaterialSelector(Wand_Aussen_Innen_Material(i))
        Next

        ' Each call passes three thickness values for one row. Rows 5 and 6 pass two extra
        ' arguments, and rows 9 and 10 get all zeros.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.18, 0.16, 0.24)
        Materialdicke_5_setzen(0.0125, 0.01, 0.02, 4, 0.005)
        Materialdicke_6_setzen(0.18, 0.16, 0.24, 2, 0.01)
        Materialdicke_7_setzen(0.05, 0.03, 0.1)
        Materialdicke_8_setzen(0.05, 0.03, 0.1)
        Materialdicke_9_setzen(0, 0, 0)
        Materialdicke_10_setzen(0, 0, 0)

        ' Shows the template preview for detail 111 once the selectors and thicknesses are set.
        Vorlage_Vorschau(111)
    End Sub

    Private Sub Detail_111_Vorschau()
        ' The picture path is built from the application folder, and backslashes are swapped for
        ' the platform separator. Image.FromFile throws if the file is missing and keeps the file
        ' open while the image is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_111.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub


End Class
