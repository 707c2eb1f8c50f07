' Builds thermal-bridge detail 20 as a PsiTherm model, and prepares the form inputs and preview
' image for detail 21. Detail_20_Bauen first calls Detail_20_Abmessungen, which turns the
' thickness text boxes into the form-level Punkt and Wirkungslaenge arrays. It then creates a
' detail view and places material areas, boundary conditions, U-value sections and annotations at
' those points, after which it zooms, activates the view and closes the form. Detail_21_Setzen
' loads default materials and thickness settings for detail 21 and ends with Vorlage_Vorschau(21).
' Detail_21_Vorschau loads the matching preview picture.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic

Imports C1 = Torvolio.CyCore
Imports CyMath = Torvolio.CyMath
Imports Psi = Brivelin.PlugIns.PsiTherm
Imports Aec = Torvolio.CaltaRa
Imports Brivelin.Plugins.C1Assistent.My.Resources
Imports Torvolio.CyGUI.Drawing

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Detail 20 - Untendurchdämmung"
    ''' <summary>
    ''' Computes every coordinate used by Detail_20_Bauen, so it must run again whenever a thickness
    ''' changes; each Dicke_Material_n text is converted with CType to Single, so a non-numeric
    ''' entry raises an exception here. The wall's inner face lies on x = 0 and its layers 1 to 3
    ''' extend into negative x; the floor surface lies on y = 0, with layers 4, 5 and 6 stacked into
    ''' negative y.
    ''' </summary>
    Private Sub Detail_20_Abmessungen()
        Dim L_beheizt, L_unbeheizt As Double

        ' Model extent L_beheizt is three times the total wall thickness but at least 1, e.g. 0.01
        ' + 0.3 + 0.015 = 0.325 gives 0.975 and so 1, while 0.625 gives 1.875.
        If ((CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_3.Text, Single)) * 3) > 1 Then
            L_beheizt = ((CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_3.Text, Single)) * 3)
        Else
            L_beheizt = 1
        End If

        ' Creates fresh arrays on each call, so stale points from an earlier build or another
        ' detail never survive; Punkt has indices 0 to 100 and only the indices assigned below are
        ' filled.
        Punkt = New CyMath.Vector2(100) {}
        Wirkungslaenge = New Double(2) {}

        ' Corners of wall layers 1 to 3 at the top cut (y = L_beheizt) and at the underside of
        ' floor layers 4 and 5 (y = -(d4 + d5)).
        Punkt(1) = New CyMath.Vector2(0, L_beheizt)
        Punkt(2) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single), L_beheizt)
        Punkt(3) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), L_beheizt)
        Punkt(4) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single), L_beheizt)
        Punkt(5) = New CyMath.Vector2(0, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(6) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(7) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(8) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))

        ' Points 9 to 11 step 0.005 inward from the outer wall face and 0.06 past the layer 1 + 2
        ' line, and reach down to the underside of layer 6.
        Punkt(9) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) + 0.005, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(10) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.06, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))
        Punkt(11) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.06, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))

        ' Lower ends of the strips below the wall at 0.4 under the layer 5 underside; point 14
        ' sits 0.2 under it.
        Punkt(12) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.4)
        Punkt(13) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + 0.06, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.4)
        Punkt(14) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) + 0.005, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.2)

        ' The region beside the wall extends 1 beyond the layer 1 + 2 line and reaches down to the
        ' bottom cut at -(d4 + d5 + d6) - L_beheizt.
        Punkt(15) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - 1, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.2)
        Punkt(16) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - 1, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - L_beheizt)

        ' Points 17 to 19 bound a vertical strip of width d7 under layer 6, starting at the layer
        ' 1 + 2 line and running to the bottom cut.
        Punkt(17) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - L_beheizt)
        Punkt(18) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_7.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - L_beheizt)
        Punkt(19) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_7.Text, Single), -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))

        ' Right-hand cut of the slab (layer 6) and of the layer 5 underside at x = L_beheizt.
        Punkt(20) = New CyMath.Vector2(L_beheizt, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))

        Punkt(21) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single) + 0.005, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - 0.4)

        Punkt(23) = New CyMath.Vector2(L_beheizt, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single))

        ' Layer 4 rectangle from x = 0 to L_beheizt; the first 0.02 next to the wall is split off
        ' as its own strip (points 24 to 27).
        Punkt(24) = New CyMath.Vector2(0, 0)
        Punkt(25) = New CyMath.Vector2(0.02, 0)
        Punkt(26) = New CyMath.Vector2(0, -CType(Dicke_Material_4.Text, Single))
        Punkt(27) = New CyMath.Vector2(0.02, -CType(Dicke_Material_4.Text, Single))
        Punkt(28) = New CyMath.Vector2(L_beheizt, -CType(Dicke_Material_4.Text, Single))
        Punkt(29) = New CyMath.Vector2(L_beheizt, 0)

        ' Section endpoints halfway along the wall (y = L/2) and halfway along the floor (x =
        ' L/2); point 36 lies halfway down the part below the slab.
        Punkt(30) = New CyMath.Vector2(0, L_beheizt / 2)
        Punkt(31) = New CyMath.Vector2(-CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single) - CType(Dicke_Material_3.Text, Single), L_beheizt / 2)

        Punkt(32) = New CyMath.Vector2(L_beheizt / 2, 0)
        Punkt(33) = New CyMath.Vector2(L_beheizt / 2, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single))

        Punkt(36) = New CyMath.Vector2(0, -CType(Dicke_Material_4.Text, Single) - CType(Dicke_Material_5.Text, Single) - CType(Dicke_Material_6.Text, Single) - L_beheizt / 2)

        ' Points 40 to 45 reuse coordinates of earlier points for dimension chains and labels, so
        ' they must be assigned after those points.
        Punkt(40) = New CyMath.Vector2(Punkt(4).x, Punkt(8).y)
        Punkt(41) = New CyMath.Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(42) = New CyMath.Vector2(Punkt(4).x, Punkt(17).y)
        Punkt(43) = New CyMath.Vector2(Punkt(20).x, Punkt(17).y)
        Punkt(44) = New CyMath.Vector2(Punkt(32).x, Punkt(30).y)
        Punkt(45) = New CyMath.Vector2(Punkt(32).x, Punkt(36).y)

        ' Title position 0.3 above the top of the wall's inner face.
        Punkt(100) = New CyMath.Vector2(Punkt(1).x, Punkt(1).y + 0.3)

        ' Each value is the length along its section's component: L_beheizt plus the floor layers
        ' 4 and 5 for U1, and L_beheizt plus the full wall for U2. With L = 1, d4 = 0.05 and d5 =
        ' 0.03, the first is 1.08; with wall layers totalling 0.325, the second is 1.325.
        Wirkungslaenge(1) = L_beheizt + CType(Dicke_Material_4.Text, Single) + CType(Dicke_Material_5.Text, Single)
        Wirkungslaenge(2) = L_beheizt + CType(Dicke_Material_1.Text, Single) + CType(Dicke_Material_2.Text, Single) + CType(Dicke_Material_3.Text, Single)
    End Sub

    ''' <summary>
    ''' Creates the PsiTherm model for detail 20 in the active view. If CreatePsiThermView returns
    ''' Nothing, nothing is drawn and the form stays open.
    ''' </summary>
    Private Sub Detail_20_Bauen()
        Dim Berechung_U_Wert As Integer
        ' The item data of the selected calculation-type entry, not its index, chooses between one
        ' and two U-values further down.
        Berechung_U_Wert = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Must run before any Punkt access below, because Punkt and Wirkungslaenge are rebuilt
        ' there.
        Detail_20_Abmessungen()

        Dim aktuelleView As C1.IView = C1.Application.ActiveView
        Dim PsiView As Psi.IPsiDetailElement = Psi.PsiTherm.PsiThermObject.CreatePsiThermView(aktuelleView, 20)

        If PsiView IsNot Nothing Then
            ' Each heat area is a closed polygon paired with the material chosen in
            ' Auswahl_Material(n) and a mesh density; polygons 1 to 3 are the three wall layers
            ' above the floor underside.
            Dim Poly1 As New CyMath.Geo2D.Poly2
            Poly1.AddPoint(Punkt(1))
            Poly1.AddPoint(Punkt(2))
            Poly1.AddPoint(Punkt(6))
            Poly1.AddPoint(Punkt(5))
            Dim Aec1 As Aec.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            PsiView.CreateHeatArea(Poly1, Aec1, False, Psi.eMeshDensity.Mw1_Normal, False)
            Dim Poly2 As New CyMath.Geo2D.Poly2
            Poly2.AddPoint(Punkt(2))
            Poly2.AddPoint(Punkt(3))
            Poly2.AddPoint(Punkt(7))
            Poly2.AddPoint(Punkt(6))
            Dim Aec2 As Aec.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            PsiView.CreateHeatArea(Poly2, Aec2, False, Psi.eMeshDensity.Mw3_Fein, False)
            Dim Poly3 As New CyMath.Geo2D.Poly2
            Poly3.AddPoint(Punkt(3))
            Poly3.AddPoint(Punkt(4))
            Poly3.AddPoint(Punkt(8))
            Poly3.AddPoint(Punkt(7))
            Dim Aec3 As Aec.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            PsiView.CreateHeatArea(Poly3, Aec3, False, Psi.eMeshDensity.Mw1_Normal, False)
            Dim Poly4 As New CyMath.Geo2D.Poly2
            Poly4.AddPoint(Punkt(7))
            Poly4.AddPoint(Punkt(9))
            Poly4.AddPoint(Punkt(21))
            Poly4.AddPoint(Punkt(12))
            Dim Aec4 As Aec.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            PsiView.CreateHeatArea(Poly4, Aec4, False, Psi.eMeshDensity.Mw1_Normal, False)
            ' Material 5 is used for the 0.06 strip under the wall, for the 0.02 strip beside the
            ' wall (Poly9) and for the layer below the floor covering (Poly10).
            Dim Poly5 As New CyMath.Geo2D.Poly2
            Poly5.AddPoint(Punkt(7))
            Poly5.AddPoint(Punkt(10))
            Poly5.AddPoint(Punkt(13))
            Poly5.AddPoint(Punkt(12))
            Dim Aec5 As Aec.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            PsiView.CreateHeatArea(Poly5, Aec5, False, Psi.eMeshDensity.Mw2_FeinNormal, False)
            Dim Poly6 As New CyMath.Geo2D.Poly2
            Poly6.AddPoint(Punkt(10))
            Poly6.AddPoint(Punkt(11))
            Poly6.AddPoint(Punkt(20))
            Poly6.AddPoint(Punkt(23))
            Dim Aec6 As Aec.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            PsiView.CreateHeatArea(Poly6, Aec6, False, Psi.eMeshDensity.Mw3_Fein, False)
            ' Six-point outline of the material 7 strip under the slab; it shares points 11, 12
            ' and 13 with the neighbouring polygons, so all of them must keep the same
            ' coordinates.
            Dim Poly7 As New CyMath.Geo2D.Poly2
            Poly7.AddPoint(Punkt(19))
            Poly7.AddPoint(Punkt(11))
            Poly7.AddPoint(Punkt(13))
            Poly7.AddPoint(Punkt(12))
            Poly7.AddPoint(Punkt(17))
            Poly7.AddPoint(Punkt(18))
            Dim Aec7 As Aec.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            PsiView.CreateHeatArea(Poly7, Aec7, False, Psi.eMeshDensity.Mw3_Fein, False)
            ' The region beside the wall uses Auswahl_Material(0) and is the only area created
            ' with True as its third argument, with the very coarse interaction mesh.
            Dim Poly8 As New CyMath.Geo2D.Poly2
            Poly8.AddPoint(Punkt(14))
            Poly8.AddPoint(Punkt(15))
            Poly8.AddPoint(Punkt(16))
            Poly8.AddPoint(Punkt(17))
            Poly8.AddPoint(Punkt(12))
            Poly8.AddPoint(Punkt(21))
            Dim Aec8 As Aec.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            PsiView.CreateHeatArea(Poly8, Aec8, True, Psi.eMeshDensity.InteractionAreaVeryCoarse, False)

            Dim Poly9 As New CyMath.Geo2D.Poly2
            Poly9.AddPoint(Punkt(24))
            Poly9.AddPoint(Punkt(25))
            Poly9.AddPoint(Punkt(27))
            Poly9.AddPoint(Punkt(26))
            Dim Aec9 As Aec.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            PsiView.CreateHeatArea(Poly9, Aec9, False, Psi.eMeshDensity.Mw1_Normal, False)
            Dim Poly10 As New CyMath.Geo2D.Poly2
            Poly10.AddPoint(Punkt(5))
            Poly10.AddPoint(Punkt(26))
            Poly10.AddPoint(Punkt(28))
            Poly10.AddPoint(Punkt(23))
            Dim Aec10 As Aec.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            PsiView.CreateHeatArea(Poly10, Aec10, False, Psi.eMeshDensity.Mw2_FeinNormal, False)
            Dim Poly11 As New CyMath.Geo2D.Poly2
            Poly11.AddPoint(Punkt(25))
            Poly11.AddPoint(Punkt(27))
            Poly11.AddPoint(Punkt(28))
            Poly11.AddPoint(Punkt(29))
            Dim Aec11 As Aec.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            PsiView.CreateHeatArea(Poly11, Aec11, False, Psi.eMeshDensity.Mw2_FeinNormal, False)

            ' The outside boundary follows the outer wall face from point 4 down to 8, steps 0.005
            ' inward, and runs along the strips below to the bottom cut at point 17.
            Dim Poly12 As New CyMath.Geo2D.Poly2
            Poly12.AddPoint(Punkt(4))
            Poly12.AddPoint(Punkt(8))
            Poly12.AddPoint(Punkt(9))
            Poly12.AddPoint(Punkt(21))
            Poly12.AddPoint(Punkt(12))
            Poly12.AddPoint(Punkt(17))
            PsiView.CreateHeatBoundary(Psi.BoundaryType.outside, Poly12, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            ' Inside boundaries cover the wall's inner face (points 1 to 24) and the floor surface
            ' (points 24 to 29).
            Dim Poly13 As New CyMath.Geo2D.Poly2
            Poly13.AddPoint(Punkt(1))
            Poly13.AddPoint(Punkt(24))
            PsiView.CreateHeatBoundary(Psi.BoundaryType.inside, Poly13, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim Poly14 As New CyMath.Geo2D.Poly2
            Poly14.AddPoint(Punkt(24))
            Poly14.AddPoint(Punkt(29))
            PsiView.CreateHeatBoundary(Psi.BoundaryType.inside, Poly14, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)
            ' The unheated boundaries cover the underside of the slab (points 19 to 20) and the
            ' side of the material 7 strip (points 19 to 18).
            Dim Poly15 As New CyMath.Geo2D.Poly2
            Poly15.AddPoint(Punkt(19))
            Poly15.AddPoint(Punkt(20))
            PsiView.CreateHeatBoundary(Psi.BoundaryType.Unbeheizt, Poly15, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)
            Dim Poly16 As New CyMath.Geo2D.Poly2
            Poly16.AddPoint(Punkt(19))
            Poly16.AddPoint(Punkt(18))
            PsiView.CreateHeatBoundary(Psi.BoundaryType.Unbeheizt, Poly16, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

            ' U1 is measured across the wall at half height and U2 across the floor build-up at x
            ' = L/2, each with its length from Wirkungslaenge.
            PsiView.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1)
            PsiView.CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 0.6)

            ' Values 0 and 1 select one U-value and 2 selects two; any other value leaves
            ' CalculationType as the view set it.
            Select Case Berechung_U_Wert
                Case 0, 1
                    PsiView.CalculationType = Psi.eCalculationType.U_1_Wert
                Case 2
                    PsiView.CalculationType = Psi.eCalculationType.U_2_Werte
            End Select

            ' The dimension chains are drawn only in the single-U-value modes: one along the outer
            ' wall face, one along the bottom cut.
            If Berechung_U_Wert = 0 Or Berechung_U_Wert = 1 Then
                Masskette_einfuegen(PsiView, Punkt(40), Punkt(41), -0.2, "AAW")
                Masskette_einfuegen(PsiView, Punkt(42), Punkt(43), 0.2, "AG")
            End If
            Text_einfuegen(PsiView, Punkt(44), My.Resources.Text_Beheizt)
            Text_einfuegen(PsiView, Punkt(45), My.Resources.Text_Unbeheizt)

            ' Centred title above the wall, placed at point 100.
            Text_einfuegen(PsiView, Punkt(100), My.Resources.Name_Auswahl_20, HAlignment.Center)

            ' Three insulation symbols mark the 0.02 strip at the wall, the layer under the floor
            ' covering and the 0.06 strip under the wall.
            Daemmung_einfuegen(PsiView, Punkt(24), Punkt(26), Punkt(25))
            Daemmung_einfuegen(PsiView, Punkt(5), Punkt(23), Punkt(28))
            Daemmung_einfuegen(PsiView, Punkt(7), Punkt(12), Punkt(13))

            ' Zooms to the finished model, activates its parent view and closes the wizard form;
            ' this happens only after a view was created.
            PsiView.ZoomAll()
            C1.Application.OnMdiChildActivate(PsiView.ParentView)
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Sets up the wizard inputs for detail 21: nine material selectors with preset materials, the
    ''' thickness settings, and then the preview.
    ''' </summary>
    Private Sub Detail_21_Setzen()
        Dim AnzahlMaterial As Integer
        ' Indices 1 to 9 are used; entries 0 and 10 stay Nothing.
        Dim Default_Material(10) As Aec.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, 0, 0, 1, 0, 0)

        ' The same count drives the enabled selectors, the enabled thickness fields and the loop
        ' below, so all three stay in step.
        AnzahlMaterial = 9
        Materialauswahl_aktivieren(AnzahlMaterial)
        Materialdicke_aktivieren(AnzahlMaterial)

        ' Each default is looked up by name in the material database and handed to its selector as
        ' the starting choice.
        Default_Material(1) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Default_Material(2) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Default_Material(3) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        Default_Material(4) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Default_Material(5) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Default_Material(6) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        Default_Material(7) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Default_Material(8) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Default_Material(9) = Aec.AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        For i = 1 To AnzahlMaterial
            Auswahl_Material(i).InitMaterialSelector(Default_Material(i))
        Next i

        ' Each setter takes three numbers; the call for thickness 6 passes two more, and the call
        ' for thickness 9 passes all zeros.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.05, 0.03, 0.1)
        Materialdicke_5_setzen(0.03, 0.03, 0.2)
        Materialdicke_6_setzen(0.18, 0.14, 0.3, 2, 0.01)
        Materialdicke_7_setzen(0.05, 0.03, 0.2)
        Materialdicke_8_setzen(0.3, 0.3, 0.5)
        Materialdicke_9_setzen(0, 0, 0)

        ' Runs after the materials and thicknesses are set, with the detail number 21.
        Vorlage_Vorschau(21)
    End Sub

    ''' <summary>
    ''' Shows the preview image for detail 21 in PictureBox_Vorschau.
    ''' </summary>
    Private Sub Detail_21_Vorschau()

        ' The path is built with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if the file is missing and keeps the file open while the image is
        ' in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_21.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
#End Region
End Class
