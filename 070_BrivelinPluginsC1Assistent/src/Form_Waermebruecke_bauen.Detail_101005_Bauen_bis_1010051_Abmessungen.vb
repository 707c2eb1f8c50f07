' Builds a two-dimensional thermal-bridge model of a floor slab meeting an external wall in a
' PsiTherm view opened on the active CyCore window. Detail_1010051_Setzen prepares the form by
' filling eight material selectors and eight thickness fields, and Detail_1010051_Vorschau shows
' the preview picture. Detail_1010051_Abmessungen turns the seven thickness fields into the shared
' Punkt and Wirkungslaenge arrays. Detail_101005_Bauen first calls Detail_101005_Abmessungen and
' then reads Punkt by fixed index to create heat areas, boundaries, U-value sections, dimension
' chains, texts and flags, and finally closes the form. Every index Bauen reads is one that
' Detail_1010051_Abmessungen assigns, so the point layout must change on both sides together.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' User-defined data type Detail
    ' Zusammnephörende Informationen für jede Berechnungsart abgetrennt speichern

    ' Einstellungen der Standart-Randbedingungen

    ' Einstellungen der Standart-Randbedingungen

    ' ----------------------- Abmessungsdefinition --------------------------

    '### Detail_101005_Bauen ##################################################################################################
    Private Sub Detail_101005_Bauen()

        ' All the build steps run inside this handler, so an exception from any of them shows its
        ' message and skips Me.Close. GetItemData returns the item data stored with the selected
        ' combo entry, not the index itself. Its value, 0, 1 or 2, later picks the calculation
        ' type and decides whether dimension chains are drawn. Detail_101005_Abmessungen must run
        ' before any Punkt index is read, because every polygon, boundary and section takes its
        ' corners from that array.
        Try
            'Berechnungsart festlegen
            Dim Auswahl_Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            '######## Berechnungsparameter festlegen #######################################################################
            Detail_101005_Abmessungen()

            '######## Psi-Therm Objekt anlegen #############################################################################
            'aktuelles View holen 
            Dim CyView_Aktiv As CyCore.IView = CyCore.Application.ActiveView

            '######## Werkstoffe auswählen # Reihenfolge der Materialien in der Combobox ###################################
            Dim View_Psi_Therm As PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(CyView_Aktiv, 20)
            ' If no view could be created the method returns without a message, and the form stays
            ' open because Me.Close is never reached.
            If View_Psi_Therm Is Nothing Then Exit Sub

            ' Wärmefluss Einfügen ###############################################################################################
            Dim pAECMaterial_Wärmebrucke_1101005 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Each area is bound to a selector index. In Detail_1010051_Abmessungen the thickness
            ' field with the same number sets that area's size: selector 1 fills the layer of
            ' depth A, selector 3 the slab of depth B2, selectors 4, 5 and 6 the wall layers of
            ' width C, C1 and C2, and selector 7 the lower core of width D.
            Dim pAECMaterial_Estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim pAECMaterial_Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim pAECMaterial_Beton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim pAECMaterial_Stahlbeton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim pAECMaterial_Mauerwerk_YTONG As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim pAECMaterial_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim pAECMaterial_Mauerwerk_YTONG_WM As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim pAECMaterial_Decke_YTONG As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim pAECMaterial_Hohlraum As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial

            '#####################################################################################################################
            Dim pPoly1 As New CyMath.Geo2D.Poly2
            ' The corners are listed around the perimeter, so consecutive points form the
            ' rectangle's edges. With A=0.05 and a component size of 1 the corners are (0.02,0),
            ' (0.02,-0.05), (1,-0.05) and (1,0): the top floor layer to the right of a 0.02-wide
            ' edge strip.
            pPoly1.AddPoint(Punkt(5)) : pPoly1.AddPoint(Punkt(6)) : pPoly1.AddPoint(Punkt(9)) : pPoly1.AddPoint(Punkt(3))
            View_Psi_Therm.CreateHeatArea(pPoly1, pAECMaterial_Wärmebrucke_1101005, False, PlugIns.PsiTherm.eMeshDensity.Middle, False)

            '#####################################################################################################################
            Dim pPoly2 As New CyMath.Geo2D.Poly2
            ' The 0.02-wide strip at x 0..0.02 spans both top layers (depth A+B1) along the wall
            ' face. Daemmung_einfuegen then receives three of its corners: 1 top-left, 2
            ' bottom-left and 5 top-right.
            pPoly2.AddPoint(Punkt(1)) : pPoly2.AddPoint(Punkt(2)) : pPoly2.AddPoint(Punkt(8)) : pPoly2.AddPoint(Punkt(5))
            View_Psi_Therm.CreateHeatArea(pPoly2, pAECMaterial_Estrich, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            Call Daemmung_einfuegen(View_Psi_Therm, Punkt(1), Punkt(2), Punkt(5))

            '#####################################################################################################################
            Dim pPoly3 As New CyMath.Geo2D.Poly2
            ' This is the lower floor layer (depth B1) to the right of the edge strip. The two
            ' calls that follow each pass one half of it, split at the mid-depth points 7 and 10:
            ' (8,4,10) covers the lower half and (7,10,9) the upper half.
            pPoly3.AddPoint(Punkt(6)) : pPoly3.AddPoint(Punkt(8)) : pPoly3.AddPoint(Punkt(4)) : pPoly3.AddPoint(Punkt(9))
            View_Psi_Therm.CreateHeatArea(pPoly3, pAECMaterial_Daemmung, False, PlugIns.PsiTherm.eMeshDensity.Middle, False)
            Daemmung_einfuegen(View_Psi_Therm, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(View_Psi_Therm, Punkt(7), Punkt(10), Punkt(9))

            '#####################################################################################################################
            Dim pPoly4 As New CyMath.Geo2D.Poly2
            ' This is the innermost upper wall layer, from x=-C to 0, rising from the slab top
            ' -A-B1 to the component size. Its corners 20 and 23 lie on the inner face x=0.
            pPoly4.AddPoint(Punkt(20)) : pPoly4.AddPoint(Punkt(21)) : pPoly4.AddPoint(Punkt(22)) : pPoly4.AddPoint(Punkt(23))
            View_Psi_Therm.CreateHeatArea(pPoly4, pAECMaterial_Mauerwerk_YTONG, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            '#####################################################################################################################
            Dim pPoly5 As New CyMath.Geo2D.Poly2
            ' The next layer outward covers x from -C-C1 to -C, at the same height as the layer
            ' before it.
            pPoly5.AddPoint(Punkt(30)) : pPoly5.AddPoint(Punkt(31)) : pPoly5.AddPoint(Punkt(32)) : pPoly5.AddPoint(Punkt(33))
            View_Psi_Therm.CreateHeatArea(pPoly5, pAECMaterial_Putz, False, PlugIns.PsiTherm.eMeshDensity.Special, False)

            '#####################################################################################################################
            Dim pPoly6 As New CyMath.Geo2D.Poly2
            ' The outermost upper wall layer covers x from -C-C1-C2 to -C-C1, so its corner 42
            ' lies on the outer face.
            pPoly6.AddPoint(Punkt(40)) : pPoly6.AddPoint(Punkt(41)) : pPoly6.AddPoint(Punkt(42)) : pPoly6.AddPoint(Punkt(43))
            View_Psi_Therm.CreateHeatArea(pPoly6, pAECMaterial_Mauerwerk_YTONG_WM, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            '#####################################################################################################################
            Dim pPoly7 As New CyMath.Geo2D.Poly2
            ' This is the slab of depth B2, from x=D-C-C1-0.07 to the component size. With C=0.01,
            ' C1=0.3 and D=0.3 it runs from -0.08 to 1.
            pPoly7.AddPoint(Punkt(100)) : pPoly7.AddPoint(Punkt(101)) : pPoly7.AddPoint(Punkt(102)) : pPoly7.AddPoint(Punkt(103))
            View_Psi_Therm.CreateHeatArea(pPoly7, pAECMaterial_Stahlbeton, False, PlugIns.PsiTherm.eMeshDensity.Special, False)

            '#####################################################################################################################
            Dim pPoly8 As New CyMath.Geo2D.Poly2
            ' Between y=-A-B1 and -A-B1-B2 the slab band is cut into five strips, from the outside
            ' in: 140s (width C2), 130s (0.07), 120s (0.03), 110s (width D-0.17) and 100s. With
            ' the example values they span -0.325..-0.31, -0.31..-0.24, -0.24..-0.21, -0.21..-0.08
            ' and -0.08..1. The strips keep this left-to-right order only while D exceeds 0.17.
            pPoly8.AddPoint(Punkt(140)) : pPoly8.AddPoint(Punkt(141)) : pPoly8.AddPoint(Punkt(142)) : pPoly8.AddPoint(Punkt(143))
            View_Psi_Therm.CreateHeatArea(pPoly8, pAECMaterial_Mauerwerk_YTONG_WM, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            '#####################################################################################################################
            Dim pPoly9 As New CyMath.Geo2D.Poly2
            pPoly9.AddPoint(Punkt(130)) : pPoly9.AddPoint(Punkt(131)) : pPoly9.AddPoint(Punkt(132)) : pPoly9.AddPoint(Punkt(133))
            View_Psi_Therm.CreateHeatArea(pPoly9, pAECMaterial_Putz, False, PlugIns.PsiTherm.eMeshDensity.Middle, False)

            '#####################################################################################################################
            Dim pPoly10 As New CyMath.Geo2D.Poly2
            pPoly10.AddPoint(Punkt(120)) : pPoly10.AddPoint(Punkt(121)) : pPoly10.AddPoint(Punkt(122)) : pPoly10.AddPoint(Punkt(123))
            View_Psi_Therm.CreateHeatArea(pPoly10, pAECMaterial_Beton, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            ' Insulation for the 0.03-wide strip is passed as its top-left (120), bottom-left
            ' (123) and top-right (121) corners.
            Call Daemmung_einfuegen(View_Psi_Therm, Punkt(120), Punkt(123), Punkt(121))

            '#####################################################################################################################
            Dim pPoly11 As New CyMath.Geo2D.Poly2
            pPoly11.AddPoint(Punkt(110)) : pPoly11.AddPoint(Punkt(111)) : pPoly11.AddPoint(Punkt(112)) : pPoly11.AddPoint(Punkt(113))
            View_Psi_Therm.CreateHeatArea(pPoly11, pAECMaterial_Hohlraum, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            '#####################################################################################################################
            Dim pPoly12 As New CyMath.Geo2D.Poly2
            ' The lower wall hangs below the slab underside by the component size. The 60s strip
            ' is its innermost layer, from x=D-C-C1 to D-C1 (width C). With C1 equal to D its
            ' inner face lines up with the upper wall's face at x=0.
            pPoly12.AddPoint(Punkt(60)) : pPoly12.AddPoint(Punkt(61)) : pPoly12.AddPoint(Punkt(62)) : pPoly12.AddPoint(Punkt(63))
            View_Psi_Therm.CreateHeatArea(pPoly12, pAECMaterial_Mauerwerk_YTONG, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            '#####################################################################################################################
            Dim pPoly13 As New CyMath.Geo2D.Poly2
            ' The 70s strip is the lower wall's core, from x=-C-C1 to D-C-C1 (width D).
            pPoly13.AddPoint(Punkt(70)) : pPoly13.AddPoint(Punkt(71)) : pPoly13.AddPoint(Punkt(72)) : pPoly13.AddPoint(Punkt(73))
            View_Psi_Therm.CreateHeatArea(pPoly13, pAECMaterial_Decke_YTONG, False, PlugIns.PsiTherm.eMeshDensity.Special, False)

            '#####################################################################################################################
            Dim pPoly14 As New CyMath.Geo2D.Poly2
            ' The 80s strip is the lower wall's outer layer of width C2, and its corner 82 lies on
            ' the outer face.
            pPoly14.AddPoint(Punkt(80)) : pPoly14.AddPoint(Punkt(81)) : pPoly14.AddPoint(Punkt(82)) : pPoly14.AddPoint(Punkt(83))
            View_Psi_Therm.CreateHeatArea(pPoly14, pAECMaterial_Mauerwerk_YTONG_WM, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            '#####################################################################################################################
            Dim pPoly15 As New CyMath.Geo2D.Poly2
            pPoly15.AddPoint(Punkt(150)) : pPoly15.AddPoint(Punkt(151)) : pPoly15.AddPoint(Punkt(152)) : pPoly15.AddPoint(Punkt(153))
            Dim pAECMaterial_Affen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            ' The only area created with the third argument True lies entirely outside the outer
            ' face. It is 1 wide and runs from the slab top down to the bottom of the lower wall,
            ' taking its material from selector 0.
            View_Psi_Therm.CreateHeatArea(pPoly15, pAECMaterial_Affen, True, PlugIns.PsiTherm.eMeshDensity.Special, False)

            '############# Wärmeübergang einfügen #############################
            'Aussenrand 1 ###################################################
            Dim pPoly16 As New CyMath.Geo2D.Poly2
            ' The outside boundary runs along the full outer face x=-(C+C1+C2), from the bottom of
            ' the lower wall up to the top of the upper wall. With the example values that is from
            ' y=-1.3 to y=1.
            pPoly16.AddPoint(Punkt(82)) : pPoly16.AddPoint(Punkt(42))
            View_Psi_Therm.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, pPoly16, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Innenrand 2 ####################################################
            Dim pPoly17 As New CyMath.Geo2D.Poly2
            ' Four inside segments share the RB_Innen_2 settings: the upper wall face (23 to 1),
            ' the floor top (1 to 3), the slab underside from the right edge back to the lower
            ' wall (103 to 60), and the lower wall's inner face (60 to 63). The first pair meets
            ' at point 1 and the second pair at point 60.
            pPoly17.AddPoint(Punkt(23)) : pPoly17.AddPoint(Punkt(1))
            View_Psi_Therm.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, pPoly17, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim pPoly18 As New CyMath.Geo2D.Poly2
            pPoly18.AddPoint(Punkt(1)) : pPoly18.AddPoint(Punkt(3))
            View_Psi_Therm.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, pPoly18, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim pPoly19 As New CyMath.Geo2D.Poly2
            pPoly19.AddPoint(Punkt(103)) : pPoly19.AddPoint(Punkt(60))
            View_Psi_Therm.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, pPoly19, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim pPoly20 As New CyMath.Geo2D.Poly2
            pPoly20.AddPoint(Punkt(60)) : pPoly20.AddPoint(Punkt(63))
            View_Psi_Therm.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, pPoly20, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '############# Bezugslinien ########################################################################################
            Dim P1_Bezugslinie_U1 As CyMath.Vector2 = Punkt(200) : Dim P2_Bezugslinie_U1 As CyMath.Vector2 = Punkt(201)
            ' U1 lies on a horizontal line at half the component size through the whole upper
            ' wall, from x=0 to the outer face. Wirkungslaenge(1) is passed alongside it.
            View_Psi_Therm.CreateUValueSection(P1_Bezugslinie_U1, P2_Bezugslinie_U1, "U1", Wirkungslaenge(1), 1.0000000000000000)

            Dim P1_Bezugslinie_U2 As CyMath.Vector2 = Punkt(202) : Dim P2_Bezugslinie_U2 As CyMath.Vector2 = Punkt(203)
            ' U2 runs vertically at x = size/2 through the three floor layers, from y=0 down to
            ' -A-B1-B2.
            View_Psi_Therm.CreateUValueSection(P1_Bezugslinie_U2, P2_Bezugslinie_U2, "U2", Wirkungslaenge(2), 1.0000000000000000)

            '############# Vorbereitung Ergebnis ##############################################################################
            Select Case Auswahl_Berechnungsart
                ' Item data other than 0, 1 or 2 leaves CalculationType as the view already has
                ' it. Only the value 2 selects the combined U-value and linear calculation.
                Case 0, 1 : View_Psi_Therm.CalculationType = PlugIns.PsiTherm.eCalculationType.LinearCalculation
                Case 2 : View_Psi_Therm.CalculationType = PlugIns.PsiTherm.eCalculationType.UValueAndLinearCalculation
            End Select

            ' Dimension chains are added only for the values 0 and 1. One runs vertically along
            ' the outer face over the upper wall's height (220 to 221). The other runs
            ' horizontally along the bottom edge, from the outer face to the right edge (222 to
            ' 223).
            If Auswahl_Berechnungsart = 0 Or Auswahl_Berechnungsart = 1 Then
                '############# Masskette einfügen ###############################################################################
                Call Masskette_einfuegen(View_Psi_Therm, Punkt(220), Punkt(221), -0.3, "AAW1")
                Call Masskette_einfuegen(View_Psi_Therm, Punkt(222), Punkt(223), -0.3, "AAW2")
            End If

            '############# Text einfügen ##################################################################################
            Call Text_einfuegen(View_Psi_Therm, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            ' The same heated-room label is centred at half the component size in the area above
            ' the floor and in the area below the slab, at mid-height of the lower wall.
            Call Text_einfuegen(View_Psi_Therm, Punkt(211), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            ' The title sits 0.3 above the top of the wall, horizontally centred between the outer
            ' face and the right edge.
            Call Text_einfuegen(View_Psi_Therm, Punkt(212), My.Resources.Name_Auswahl_101_005, CyGUI.Drawing.HAlignment.Center)

#Region "Fahnen und Text einfügen"
            '############# Fahne einfügen ##################################################################################
            If Beschriftung = True Then
                ' Flag labels 1 to 7 match thickness fields Dicke_Material_1 to _7. Each first
                ' point lies in the middle of that layer, and each second point lies outside the
                ' construction. SN flags lead to 0.2 above the floor, and WO flags lead to 0.1
                ' right of the inner wall face. Their offsets step by 0.08 from flag to flag, so
                ' neighbouring leaders stand apart.
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(240), Punkt(241), "1", "SN")
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(242), Punkt(243), "2", "SN")
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(244), Punkt(245), "3", "SN")
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(246), Punkt(247), "4", "WO")
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(248), Punkt(249), "5", "WO")
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(250), Punkt(251), "6", "WO")
                ' Flag 7 starts in the lower core of width D, 0.2 below the lower wall's
                ' mid-height, and leads to 0.1 right of the lower inner face.
                Call Fahne_einfuegen(View_Psi_Therm, Punkt(252), Punkt(253), "7", "WO")
            End If

#End Region

            'Ansicht vergrößern
            View_Psi_Therm.ZoomAll()

            ' Menüstatus aktualisieren
            CyCore.Application.OnMdiChildActivate(View_Psi_Therm.ParentView)

            ' Fenster schließen
            Me.Close()

        Catch ex As Exception
            ' Because Me.Close is the last statement of the Try block, any failure above leaves
            ' the form open after the message is shown.
            MsgBox(ex.Message)
        End Try

    End Sub

    '### Detail_1010051_Setzen ###########################################################################################
    Private Sub Detail_1010051_Setzen()

        ' The array has indices 0 to 10, but only 1 to 8 are filled and handed to selectors.
        Dim pAecMaterial(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' Auswahlboxen aktivieren und Berechunsart auswählen
        Call Berechungsart_Setzen(2, False, False, False, True, False, False)

        ' Eight selectors and eight thickness fields are switched on, matching the 1 to 8 loop
        ' below.
        Dim Anzahl_Material As Integer = 8
        Call Materialauswahl_aktivieren(Anzahl_Material)
        Call Materialdicke_aktivieren(Anzahl_Material)

        ' Material laden
        pAecMaterial(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        pAecMaterial(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        pAecMaterial(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        pAecMaterial(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        pAecMaterial(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        pAecMaterial(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        pAecMaterial(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        pAecMaterial(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        For I As Integer = 1 To Anzahl_Material
            Auswahl_Material(I).InitMaterialSelector(pAecMaterial(I))
        Next I

        ' In each of the first seven calls the first value lies between the second and third, for
        ' example 0.05 within 0.03..0.15 and 0.3 within 0.24..0.6.
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15) : Call Materialdicke_2_setzen(0.05, 0.03, 0.2) : Call Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05) : Call Materialdicke_5_setzen(0.3, 0.24, 0.6) : Call Materialdicke_6_setzen(0.015, 0.002, 0.05)
        ' The eighth field gets 0 three times. Detail_1010051_Abmessungen never reads
        ' Dicke_Material_8, because the strip that selector 8 fills takes its width from D.
        Call Materialdicke_7_setzen(0.3, 0.24, 0.6) : Call Materialdicke_8_setzen(0, 0, 0)

        ' Vorlagebezeichnung übertragen
        Call Vorlage_Vorschau(1010051)
    End Sub


    '### Detail_1010051_Vorschau ##############################################################################
    Private Sub Detail_1010051_Vorschau()

        ' Vorschaubild übertragen
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101005-unbeheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    '### Detail_1010051_Abmessungen ##########################################################################################
    Private Sub Detail_1010051_Abmessungen()

        ' Lade Variablen zu Kontrolle
        Dim Dicke_Material_A As Double = CSng(Dicke_Material_1.Text) ' Estrich
        ' Each field passes through CSng before widening to Double, so it carries only single
        ' precision: 0.015 arrives close to, but not exactly, 0.015. Text that is not a number in
        ' the current culture makes CSng throw, and this method has no handler for that.
        Dim Dicke_Material_B1 As Double = CSng(Dicke_Material_2.Text) ' Dämmung B1
        Dim Dicke_Material_B2 As Double = CSng(Dicke_Material_3.Text) ' Decke
        Dim Dicke_Material_C As Double = CSng(Dicke_Material_4.Text) ' Putz 1 unten
        Dim Dicke_Material_C1 As Double = CSng(Dicke_Material_5.Text) ' Mauerwerk
        Dim Dicke_Material_C2 As Double = CSng(Dicke_Material_6.Text) ' Putz 2 unten
        ' D is the width of the lower wall's core, and it plays no part in the component size
        ' below.
        Dim Dicke_Material_D As Double = CSng(Dicke_Material_7.Text) ' Decke unten

        ' ----------------------- Abmessungsdefinition --------------------------
        Dim Abmessung_Bauteildicke As Double
        ' The component size is three times the wall's total thickness C+C1+C2, with a minimum of
        ' 1. With 0.01+0.3+0.015=0.325 the product is 0.975, so the size is 1; with C1=0.36 it
        ' becomes 3*0.385=1.155.
        If (Dicke_Material_C + Dicke_Material_C1 + Dicke_Material_C2) * 3 > 1 Then
            Abmessung_Bauteildicke = (Dicke_Material_C + Dicke_Material_C1 + Dicke_Material_C2) * 3
        Else
            Abmessung_Bauteildicke = 1
        End If

        ' ReDim without Preserve discards every point from an earlier run and makes indices 0 to
        ' 300 available.
        ReDim Punkt(300)
        ' This gives indices 0 to 2, of which only 1 and 2 are set at the end.
        ReDim Wirkungslaenge(2)

        '############ Abmessungen definieren ###########################################################################################
        ' Bauteil ###################################################
        ' Estrich
        Punkt(1) = New CyMath.Vector2(0, 0)
        ' The origin is the top inner corner where the floor meets the wall face, and y grows
        ' upward. The floor layers therefore lie at negative y and the upper wall at negative x.
        Punkt(2) = New CyMath.Vector2(0, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(3) = New CyMath.Vector2(Abmessung_Bauteildicke, 0)
        Punkt(4) = New CyMath.Vector2(Abmessung_Bauteildicke, 0 - Dicke_Material_A - Dicke_Material_B1)

        ' The line x=0.02 marks the edge strip beside the wall face, and points 7 and 10 sit at
        ' half the depth of layer B1.
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, 0 - Dicke_Material_A)
        Punkt(7) = New CyMath.Vector2(0.02, 0 - Dicke_Material_A - Dicke_Material_B1 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(9) = New CyMath.Vector2(Abmessung_Bauteildicke, 0 - Dicke_Material_A)
        Punkt(10) = New CyMath.Vector2(Abmessung_Bauteildicke, 0 - Dicke_Material_A - Dicke_Material_B1 / 2)
        'Putz  #######################################################
        Punkt(20) = Punkt(2)
        ' The upper wall layers step outward in negative x, to -C, -C-C1 and -C-C1-C2. Each rises
        ' from the slab top -A-B1 to the component size.
        Punkt(21) = New CyMath.Vector2(0 - Dicke_Material_C, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(22) = New CyMath.Vector2(0 - Dicke_Material_C, Abmessung_Bauteildicke)
        Punkt(23) = New CyMath.Vector2(0, Abmessung_Bauteildicke)
        'Mauerwerk  ##################################################
        Punkt(30) = Punkt(21)
        Punkt(31) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(32) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1, Abmessung_Bauteildicke)
        Punkt(33) = Punkt(22)
        ' Putz 2 ####################################################
        Punkt(40) = Punkt(31)
        Punkt(41) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(42) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, Abmessung_Bauteildicke)
        Punkt(43) = Punkt(32)
        'Decke #############################################################
        Punkt(60) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D + Dicke_Material_C, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        ' This x simplifies to D-C-C1, so the 60s strip has width C; with the example values it
        ' spans -0.01..0.
        Punkt(61) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(62) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke)
        Punkt(63) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D + Dicke_Material_C, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke)
        '############## Mauerwerk  ############################################################
        Punkt(70) = Punkt(61)
        ' This x is -C-C1, so the 70s strip spans exactly D.
        Punkt(71) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(72) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke)
        Punkt(73) = Punkt(62)
        '#################### Putz 2 unten  ########################################################################
        Punkt(80) = Punkt(71)
        ' This x is the outer face -C-C1-C2, which gives the 80s strip a width of C2.
        Punkt(81) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(82) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke)
        Punkt(83) = Punkt(72)
        'Hülse 1 ##############################################################################################
        Punkt(100) = Punkt(4)
        ' After the C2 terms cancel, this x is D-C-C1-0.07; with the example values it is -0.08.
        ' Point 101 is shared as corner 111 of the hollow strip.
        Punkt(101) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D - 0.07, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(102) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D - 0.07, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(103) = New CyMath.Vector2(Abmessung_Bauteildicke, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        'Hülse 1 ##############################################################################################
        Punkt(110) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07 + 0.03, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07 + 0.03, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        'Hülse 2 ##############################################################################################
        Punkt(120) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(121) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07 + 0.03, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(122) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07 + 0.03, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(123) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        'Hülse 2 unten ##############################################################################################
        Punkt(130) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(131) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(132) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 + 0.07, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(133) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        'Hülse 3 unten ##############################################################################################
        Punkt(140) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(141) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1, 0 - Dicke_Material_A - Dicke_Material_B1)
        Punkt(142) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        Punkt(143) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        ' Heizfläche Aussenwand ----------------------------------------------------------------------------------------------
        Punkt(150) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1)
        ' This area lies wholly outside the outer face: it is 1 wide and runs from the slab top to
        ' the bottom of the lower wall.
        Punkt(151) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke)
        Punkt(152) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 - 1, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke)
        Punkt(153) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 - 1, 0 - Dicke_Material_A - Dicke_Material_B1)

        '#### Bezugsstrecke Punkt(200) ####################################################################### 
        Punkt(200) = New CyMath.Vector2(0, Abmessung_Bauteildicke / 2)
        ' U1 runs horizontally at mid-height of the upper wall, from the inner face x=0 to the
        ' outer face.
        Punkt(201) = New CyMath.Vector2(0 - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2, Abmessung_Bauteildicke / 2)
        Punkt(202) = New CyMath.Vector2(Abmessung_Bauteildicke / 2, 0)
        Punkt(203) = New CyMath.Vector2(Abmessung_Bauteildicke / 2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2)
        ' The room label points sit at half the component size in from the wall face and from the
        ' floor or the slab underside.
        Punkt(210) = New CyMath.Vector2(Abmessung_Bauteildicke / 2, Abmessung_Bauteildicke / 2)
        Punkt(211) = New CyMath.Vector2(Abmessung_Bauteildicke / 2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke / 2)
        ' With the example values this point is ((-0.325+1)/2, 1+0.3) = (0.3375, 1.3).
        Punkt(212) = New CyMath.Vector2((Punkt(41).X + Punkt(3).X) / 2, Punkt(42).Y + 3 / 10)
        'Masskettenzugspunkte
        Punkt(220) = New CyMath.Vector2(Punkt(41).X, Punkt(41).Y)
        ' The vertical chain follows the outer face from the slab top up to the top of the wall.
        Punkt(221) = New CyMath.Vector2(Punkt(41).X, Punkt(42).Y)

        ' The horizontal chain lies on the bottom line of the lower wall (Punkt(72).Y). With the
        ' example values it runs from (-0.325,-1.3) to (1,-1.3).
        Punkt(222) = New CyMath.Vector2(Punkt(140).X, Punkt(72).Y)
        Punkt(223) = New CyMath.Vector2(Punkt(103).X, Punkt(72).Y)

        ' Position Textfahne
        Punkt(240) = New CyMath.Vector2(Abmessung_Bauteildicke / 2 + 0.1, Punkt(3).Y - Dicke_Material_A / 2)
        ' SN flags sit right of centre at size/2+0.1, +0.18 and +0.26. Their first points are at
        ' mid-depth of layers A, B1 and B2, and all lead to 0.2 above the floor.
        Punkt(241) = New CyMath.Vector2(Abmessung_Bauteildicke / 2 + 0.1, Punkt(3).Y + 0.2)

        Punkt(242) = New CyMath.Vector2(Abmessung_Bauteildicke / 2 + 0.18, Punkt(3).Y - Dicke_Material_A - Dicke_Material_B1 / 2)
        Punkt(243) = New CyMath.Vector2(Abmessung_Bauteildicke / 2 + 0.18, Punkt(3).Y + 0.2)

        Punkt(244) = New CyMath.Vector2(Abmessung_Bauteildicke / 2 + 0.26, Punkt(3).Y - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 / 2)
        Punkt(245) = New CyMath.Vector2(Abmessung_Bauteildicke / 2 + 0.26, Punkt(3).Y + 0.2)

        'Position Fahne WO
        Punkt(246) = New CyMath.Vector2(Punkt(1).X - Dicke_Material_C / 2, Abmessung_Bauteildicke / 2 + 0.1)
        ' WO flags sit at mid-width of layers C, C1 and C2. Their heights step 0.1, 0.18 and 0.26
        ' above mid-wall, and all lead to x=0.1.
        Punkt(247) = New CyMath.Vector2(Punkt(1).X + 0.1, Abmessung_Bauteildicke / 2 + 0.1)

        Punkt(248) = New CyMath.Vector2(Punkt(1).X - Dicke_Material_C - Dicke_Material_C1 / 2, Abmessung_Bauteildicke / 2 + 0.18)
        Punkt(249) = New CyMath.Vector2(Punkt(1).X + 0.1, Abmessung_Bauteildicke / 2 + 0.18)

        Punkt(250) = New CyMath.Vector2(Punkt(1).X - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 / 2, Abmessung_Bauteildicke / 2 + 0.26)
        Punkt(251) = New CyMath.Vector2(Punkt(1).X + 0.1, Abmessung_Bauteildicke / 2 + 0.26)

        ' After the C2 terms cancel, this x is D/2-C-C1, the middle of the lower core.
        Punkt(252) = New CyMath.Vector2(Punkt(1).X - Dicke_Material_C - Dicke_Material_C1 - Dicke_Material_C2 + Dicke_Material_C2 + Dicke_Material_D / 2, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke / 2 - 0.2)
        Punkt(253) = New CyMath.Vector2(Punkt(63).X + 0.1, 0 - Dicke_Material_A - Dicke_Material_B1 - Dicke_Material_B2 - Abmessung_Bauteildicke / 2 - 0.2)

        'Wirkungslänge definieren
        Wirkungslaenge(1) = Abmessung_Bauteildicke + Dicke_Material_A + Dicke_Material_B1
        ' Wirkungslaenge(1) is the component size plus floor layers A and B1, and
        ' Wirkungslaenge(2) is the total wall thickness plus the component size. With the example
        ' values they are 1+0.05+0.05=1.1 and 0.325+1=1.325.
        Wirkungslaenge(2) = Dicke_Material_C + Dicke_Material_C1 + Dicke_Material_C2 + Abmessung_Bauteildicke
    End Sub

End Class
