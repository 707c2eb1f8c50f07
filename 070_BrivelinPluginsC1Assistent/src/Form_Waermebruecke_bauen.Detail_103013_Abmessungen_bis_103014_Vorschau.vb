' Builds a two-dimensional thermal-bridge model in a PsiTherm view from the layer thicknesses
' typed into the form, and prepares the form's material and thickness inputs and its preview
' image. Detail_103013_Abmessungen turns the thickness text boxes into the form-level point table
' Punkt and the two lengths in Wirkungslaenge. Detail_103013_Bauen calls it first, then reads
' those points to draw material areas, boundary lines, U-value sections, dimension chains, text
' and leader flags. Detail_103014_Setzen fills the nine material selectors and thickness limits,
' and Detail_103014_Vorschau loads the matching picture from the plug-in folder.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits Form

#Region "Variablen"

#End Region

#Region "Abmessungen"

    'Subroutine zum Bestimmen der Abmessungen 

    Private Sub Detail_103013_Abmessungen()
        ' Each text is converted to Single before being widened to Double, so 0.1 arrives as about
        ' 0.100000001490116; text that is not a number throws, and the Try in Detail_103013_Bauen
        ' turns that into a message box.
        Dim Dicke_A As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_B As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_C As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_D As Double = CSng(Dicke_Material_6.Text)
        Dim Dicke_E As Double = CSng(Dicke_Material_7.Text)
        Dim Dicke_F As Double = CSng(Dicke_Material_8.Text)
        ' Dicke_G is read from Dicke_Material_4, out of sequence with D to F, which are read from
        ' boxes 6 to 8.
        Dim Dicke_G As Double = CSng(Dicke_Material_4.Text)
        ' H to K are fixed widths in the same units as the inputs; K and J place the x positions
        ' left of the origin, -K = -0.07 and -K-J = -0.18.
        Dim Dicke_H As Double = 0.07
        Dim Dicke_I As Double = 0.03
        Dim Dicke_J As Double = 0.11
        Dim Dicke_K As Double = 0.07

        'Statt Wirkungslänge Blickwinkel verwenden:
        Dim L_scheinbar As Double

        ' The drawn length is three times the combined D+E+F width, but never below 1.0: a sum of
        ' 0.285 gives 0.855, so 1.0 is used, while 0.4 gives 1.2.
        If (Dicke_D + Dicke_E + Dicke_F) * 3 > 1 Then
            L_scheinbar = (Dicke_D + Dicke_E + Dicke_F) * 3
        Else
            L_scheinbar = 1.0
        End If


        ' ReDim without Preserve discards all earlier points; only the grouped indices below are
        ' assigned, and every index Detail_103013_Bauen reads is among them.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' The y axis points up, so layers A, B and C stack downward into negative y; points 1 to 4
        ' enclose A+B from x 0 to L_scheinbar.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Dicke_A - Dicke_B)
        Punkt(3) = New Vector2(L_scheinbar, 0)
        Punkt(4) = New Vector2(L_scheinbar, -Dicke_A - Dicke_B)

        ' Points 5 to 10 split that slab at x = 0.02 and at depths -A and -A-B/2, giving the
        ' corners of the sub-areas and insulation planes.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Dicke_A)
        Punkt(7) = New Vector2(0.02, -Dicke_A - Dicke_B / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_A - Dicke_B)
        Punkt(9) = New Vector2(L_scheinbar, -Dicke_A)
        Punkt(10) = New Vector2(L_scheinbar, -Dicke_A - Dicke_B / 2)

        ' Rectangle 20 to 23 rises from y 0 to L_scheinbar, with x from 0 to G-K-J; with G = 0.3
        ' it is 0.12 wide, and if G is below 0.18 its right side lies left of the origin.
        Punkt(20) = New Vector2(Dicke_G - Dicke_K - Dicke_J, 0)
        Punkt(21) = New Vector2(0, 0)
        Punkt(22) = New Vector2(0, L_scheinbar)
        Punkt(23) = New Vector2(Dicke_G - Dicke_K - Dicke_J, L_scheinbar)

        ' Outline 30 to 34 spans x from -K-J to -K with a stepped lower edge, 0.09 above the slab
        ' bottom at x = -K and 0.07 above it from -K-J+F leftward.
        Punkt(30) = New Vector2(-Dicke_K, -Dicke_A - Dicke_B + 0.05 + 0.04)
        Punkt(31) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B + 0.05 + 0.02)
        Punkt(32) = New Vector2(-Dicke_K - Dicke_J, -Dicke_A - Dicke_B + 0.05 + 0.02)
        Punkt(33) = New Vector2(-Dicke_K - Dicke_J, L_scheinbar)
        Punkt(34) = New Vector2(-Dicke_K, L_scheinbar)

        ' Strip 40 to 43 lies between x = -K and 0, from 0.05 above the slab bottom up to
        ' L_scheinbar.
        Punkt(40) = New Vector2(0, -Dicke_A - Dicke_B + 0.05)
        Punkt(41) = New Vector2(-Dicke_K, -Dicke_A - Dicke_B + 0.05)
        Punkt(42) = New Vector2(-Dicke_K, L_scheinbar)
        Punkt(43) = New Vector2(0, L_scheinbar)

        ' Band 50 to 53 is 0.05 high at the slab bottom, from x 0 to -K-J+F; points 60 to 63 fill
        ' the wedge between its top and the step of outline 30 to 34.
        Punkt(50) = New Vector2(0, -Dicke_A - Dicke_B)
        Punkt(51) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B)
        Punkt(52) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B + 0.05)
        Punkt(53) = New Vector2(0, -Dicke_A - Dicke_B + 0.05)

        Punkt(60) = New Vector2(-Dicke_K, -Dicke_A - Dicke_B + 0.05)
        Punkt(61) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B + 0.05)
        Punkt(62) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B + 0.05 + 0.02)
        Punkt(63) = New Vector2(-Dicke_K, -Dicke_A - Dicke_B + 0.05 + 0.04)

        ' Layer C, below -(A+B), is cut at x = -K-J+F, +H and +H+I; with F = 0.1 those are -0.08,
        ' -0.01 and 0.02, and area 100 to 103 runs from the last one to L_scheinbar.
        Punkt(100) = New Vector2(L_scheinbar, -Dicke_A - Dicke_B)
        Punkt(101) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H + Dicke_I, -Dicke_A - Dicke_B)
        Punkt(102) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H + Dicke_I, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(103) = New Vector2(L_scheinbar, -Dicke_A - Dicke_B - Dicke_C)

        Punkt(110) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H + Dicke_I, -Dicke_A - Dicke_B)
        Punkt(111) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H, -Dicke_A - Dicke_B)
        Punkt(112) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(113) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H + Dicke_I, -Dicke_A - Dicke_B - Dicke_C)

        Punkt(120) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H, -Dicke_A - Dicke_B)
        Punkt(121) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B)
        Punkt(122) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(123) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_H, -Dicke_A - Dicke_B - Dicke_C)

        ' Block 130 to 133 spans x -K-J to -K-J+F, from the step height 0.07 above the slab bottom
        ' down to the underside of C.
        Punkt(130) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B + 0.05 + 0.02)
        Punkt(131) = New Vector2(-Dicke_K - Dicke_J, -Dicke_A - Dicke_B + 0.05 + 0.02)
        Punkt(132) = New Vector2(-Dicke_K - Dicke_J, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(133) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B - Dicke_C)

        ' Strips 160 to 183 hang L_scheinbar below C; from left to right they are F, E and D wide,
        ' starting at x = -K-J.
        Punkt(160) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_E + Dicke_D, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(161) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_E, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(162) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_E, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar)
        Punkt(163) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_E + Dicke_D, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar)

        Punkt(170) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_E, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(171) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(172) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar)
        Punkt(173) = New Vector2(-Dicke_K - Dicke_J + Dicke_F + Dicke_E, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar)

        Punkt(180) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(181) = New Vector2(-Dicke_K - Dicke_J, -Dicke_A - Dicke_B - Dicke_C)
        Punkt(182) = New Vector2(-Dicke_K - Dicke_J, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar)
        Punkt(183) = New Vector2(-Dicke_K - Dicke_J + Dicke_F, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar)

        ' Points 200 to 203 are the ends of the two U-value sections, each halfway along
        ' L_scheinbar: the upper one crosses x 0 to -K, the lower one spans all three hanging
        ' strips.
        Punkt(200) = New Vector2(0, L_scheinbar / 2)
        Punkt(201) = New Vector2(-Dicke_K, L_scheinbar / 2)
        Punkt(202) = New Vector2(-Dicke_K - Dicke_J + Dicke_D + Dicke_E + Dicke_F, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2)
        Punkt(203) = New Vector2(-Dicke_K - Dicke_J, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2)

        Punkt(210) = New Vector2(L_scheinbar / 2, L_scheinbar / 2)
        Punkt(211) = New Vector2(L_scheinbar / 2, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2)
        ' Punkt(212) depends on points 33 and 3 being set already: it sits midway between x = -K-J
        ' and L_scheinbar, 0.3 above the top edge.
        Punkt(212) = New Vector2((Punkt(33).X + Punkt(3).X) / 2, Punkt(33).Y + 0.3)

        ' All four lie on x = -K-J; 220 and 223 are the same point at -(A+B), so one chain reaches
        ' up to L_scheinbar and the other down to the lowest edge.
        Punkt(220) = New Vector2(Punkt(33).X, Punkt(50).Y)
        Punkt(221) = New Vector2(Punkt(33).X, Punkt(33).Y)
        Punkt(222) = New Vector2(Punkt(33).X, Punkt(182).Y)
        Punkt(223) = New Vector2(Punkt(33).X, Punkt(50).Y)

        'Linienzeigenpunkte
        Punkt(240) = New Vector2(L_scheinbar / 2 + 0.1, Punkt(3).Y - Dicke_A / 2)
        ' Each leader pair has an anchor at half depth of layer A, B or C and an end 0.2 above y =
        ' 0 (Punkt(3).Y); x steps of 0.08 keep the three leaders apart.
        Punkt(241) = New Vector2(L_scheinbar / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(242) = New Vector2(L_scheinbar / 2 + 0.18, Punkt(3).Y - Dicke_A - Dicke_B / 2)
        Punkt(243) = New Vector2(L_scheinbar / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(244) = New Vector2(L_scheinbar / 2 + 0.26, Punkt(3).Y - Dicke_A - Dicke_B - Dicke_C / 2)
        Punkt(245) = New Vector2(L_scheinbar / 2 + 0.26, Punkt(3).Y + 0.2)

        Punkt(246) = New Vector2(-Dicke_K / 2, 0 + L_scheinbar / 2 + 0.2)
        Punkt(247) = New Vector2(Punkt(40).X + 0.15, 0 + L_scheinbar / 2 + 0.2)

        ' The lower leaders are anchored at mid-width of D, E and F, measured leftward from
        ' Punkt(160).X, and end 0.1 to its right at 0.1, 0.18 and 0.26 below mid-height.
        Punkt(248) = New Vector2(Punkt(160).X - Dicke_D / 2, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2 - 0.1)
        Punkt(249) = New Vector2(Punkt(160).X + 0.1, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2 - 0.1)
        Punkt(250) = New Vector2(Punkt(160).X - Dicke_D - Dicke_E / 2, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2 - 0.18)
        Punkt(251) = New Vector2(Punkt(160).X + 0.1, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2 - 0.18)
        Punkt(252) = New Vector2(Punkt(160).X - Dicke_D - Dicke_E - Dicke_F / 2, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2 - 0.26)
        Punkt(253) = New Vector2(Punkt(160).X + 0.1, -Dicke_A - Dicke_B - Dicke_C - L_scheinbar / 2 - 0.26)

        ' These lengths are passed to the U-value sections: with L = 1, A = B = 0.05 and C = 0.2,
        ' U1 gets 1.1 and U2 gets 1.2.
        Wirkungslaenge(1) = L_scheinbar + Dicke_A + Dicke_B
        Wirkungslaenge(2) = Dicke_C + L_scheinbar

    End Sub

#End Region

#Region "Berechnung"

    'Subroutine zum Bauen der Wärmebrücke 103013

    Private Sub Detail_103013_Bauen()
        Dim Berechnungsart As Integer
        Dim View As IView
        Dim Heat_Detail As IPsiDetailElement

        Try
        ' The integer stored with the selected list entry chooses the calculation type and whether
        ' dimension chains are drawn.
        Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' This has to run before any Punkt or Wirkungslaenge entry is read below, since it
        ' re-creates both arrays.
        Detail_103013_Abmessungen()

        'Heat-Detail-View erzeugen
        View = Application.ActiveView

        ' If no view comes back, the method returns without a message and the form stays open.
        Heat_Detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

        If Heat_Detail Is Nothing Then
            Exit Sub
        End If


        '- Aufbau
        Dim Material_Estrich As IAECMaterial
        ' These locals share names with members that Detail_103014_Setzen passes to FindMaterial;
        ' within this method the names refer to the locals.
        Dim Material_Daemmung As IAECMaterial
        Dim Material_Betonwand_innen As IAECMaterial
        Dim Material_Verguss As IAECMaterial
        Dim RB_Daemmung As IAECMaterial
        Dim RB_Verguss As IAECMaterial
        Dim Material_Betonwand_aussen As IAECMaterial
        Dim Material_Mauerwerk As IAECMaterial
        Dim Material_Fenster As IAECMaterial
        Dim Material_Putz As IAECMaterial

        ' Selector 2 supplies the Daemmung, Betonwand_innen and Verguss materials alike, selector
        ' 0 supplies Putz, and selector 4 is not read here.
        Material_Estrich = Auswahl_Material(1).AecMaterial
        Material_Daemmung = Auswahl_Material(2).AecMaterial
        Material_Betonwand_innen = Auswahl_Material(2).AecMaterial
        Material_Verguss = Auswahl_Material(2).AecMaterial
        RB_Daemmung = Auswahl_Material(3).AecMaterial
        RB_Verguss = Auswahl_Material(5).AecMaterial
        Material_Betonwand_aussen = Auswahl_Material(6).AecMaterial
        Material_Mauerwerk = Auswahl_Material(7).AecMaterial
        Material_Fenster = Auswahl_Material(8).AecMaterial
        Material_Putz = Auswahl_Material(0).AecMaterial

        '1. Heatarea erzeugen (1.Estrich)
        Dim Poly_Area As Poly2
        Poly_Area = New Poly2
        ' Points 5, 6, 9 and 3 run around layer A from x = 0.02 to L_scheinbar.
        Poly_Area.AddPoint(Punkt(5))
        Poly_Area.AddPoint(Punkt(6))
        Poly_Area.AddPoint(Punkt(9))
        Poly_Area.AddPoint(Punkt(3))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Estrich, False, eMeshDensity.Normal, False)

        ' 2. Heatarea erzeugen und Dämmebene einfügen (2.Terasitten)
        Poly_Area = New Poly2
        ' This is the 0.02-wide strip at x 0 over the full A+B depth, and its corners 1, 2 and 5
        ' are passed on for the insulation plane.
        Poly_Area.AddPoint(Punkt(1))
        Poly_Area.AddPoint(Punkt(2))
        Poly_Area.AddPoint(Punkt(8))
        Poly_Area.AddPoint(Punkt(5))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Daemmung, False, eMeshDensity.Default, False)

        Daemmung_einfuegen(Heat_Detail, Punkt(1), Punkt(2), Punkt(5))

        ' 3. Heatarea erzeugen und Dämmebene einfügen (3.Terasitten)
        Poly_Area = New Poly2

        ' Layer B from x 0.02 to L_scheinbar gets two insulation planes, one for its lower half
        ' (8, 4, 10) and one for its upper half (7, 10, 9).
        Poly_Area.AddPoint(Punkt(6))
        Poly_Area.AddPoint(Punkt(8))
        Poly_Area.AddPoint(Punkt(4))
        Poly_Area.AddPoint(Punkt(9))

        Heat_Detail.CreateHeatArea(Poly_Area, Material_Betonwand_innen, False, eMeshDensity.Normal, False)
        Daemmung_einfuegen(Heat_Detail, Punkt(8), Punkt(4), Punkt(10))
        Daemmung_einfuegen(Heat_Detail, Punkt(7), Punkt(10), Punkt(9))

        'Heatarea im Isokörper abziehen
        Poly_Area = New Poly2

        Poly_Area.AddPoint(Punkt(40))
        Poly_Area.AddPoint(Punkt(41))
        Poly_Area.AddPoint(Punkt(42))
        Poly_Area.AddPoint(Punkt(43))

        ' Only this area and the two Putz areas that follow pass True as the last argument, in
        ' line with the "abziehen" comments; all other areas pass False.
        Heat_Detail.CreateHeatArea(Poly_Area, RB_Verguss, False, eMeshDensity.Normal, True)

        ' 5. Heatarea erzeugen und Dämmebene einfügen (5.Verguss)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(20))
        Poly_Area.AddPoint(Punkt(21))
        Poly_Area.AddPoint(Punkt(22))
        Poly_Area.AddPoint(Punkt(23))
        ' Both Putz areas also pass True as the third argument and request a fine mesh.
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Putz, True, eMeshDensity.Fine, True)

        'Heatarea im Isokörper abziehen
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(30))
        Poly_Area.AddPoint(Punkt(31))
        Poly_Area.AddPoint(Punkt(32))
        Poly_Area.AddPoint(Punkt(33))
        Poly_Area.AddPoint(Punkt(34))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Putz, True, eMeshDensity.Fine, True)


        ' 8. Heatarea erzeugen (8.Terasitten)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(50))
        Poly_Area.AddPoint(Punkt(51))
        Poly_Area.AddPoint(Punkt(52))
        Poly_Area.AddPoint(Punkt(53))

        Heat_Detail.CreateHeatArea(Poly_Area, Material_Mauerwerk, False, eMeshDensity.Normal, False)

        ' 9. Heatarea erzeugen und Dämmebene einfügen (9.Terasitten)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(60))
        Poly_Area.AddPoint(Punkt(61))
        Poly_Area.AddPoint(Punkt(62))
        Poly_Area.AddPoint(Punkt(63))

        Heat_Detail.CreateHeatArea(Poly_Area, Material_Betonwand_innen, False, eMeshDensity.Normal, False)

        ' 11. Heatarea erzeugen und Dämmebene einfügen (11.Verguss)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(100))
        Poly_Area.AddPoint(Punkt(101))
        Poly_Area.AddPoint(Punkt(102))
        Poly_Area.AddPoint(Punkt(103))
        Heat_Detail.CreateHeatArea(Poly_Area, RB_Daemmung, False, eMeshDensity.Fine, False)


        ' 12. Heatarea erzeugen und Dämmebene einfügen (12.Verguss)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(110))
        Poly_Area.AddPoint(Punkt(111))
        Poly_Area.AddPoint(Punkt(112))
        Poly_Area.AddPoint(Punkt(113))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Verguss, False, eMeshDensity.Default, False)

        Daemmung_einfuegen(Heat_Detail, Punkt(110), Punkt(113), Punkt(111))

        ' 14. Heatarea erzeugen und Dämmebene einfügen (14.Terasitten)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(120))
        Poly_Area.AddPoint(Punkt(121))
        Poly_Area.AddPoint(Punkt(122))
        Poly_Area.AddPoint(Punkt(123))

        Heat_Detail.CreateHeatArea(Poly_Area, Material_Mauerwerk, False, eMeshDensity.Normal, False)

        ' 15. Heatarea erzeugen (15.Stahlbeton)
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(130))
        Poly_Area.AddPoint(Punkt(131))
        Poly_Area.AddPoint(Punkt(132))
        Poly_Area.AddPoint(Punkt(133))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Fenster, False, eMeshDensity.Default, False)


        ' 18. Heatarea erzeugen (18.Loch)
        Poly_Area = New Poly2
        ' The three hanging strips (D, E, F) get the selector 6, 7 and 8 materials, from right to
        ' left.
        Poly_Area.AddPoint(Punkt(160))
        Poly_Area.AddPoint(Punkt(161))
        Poly_Area.AddPoint(Punkt(162))
        Poly_Area.AddPoint(Punkt(163))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Betonwand_aussen, False, eMeshDensity.Default, False)

        'Loch vollständig eingefügt
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(170))
        Poly_Area.AddPoint(Punkt(171))
        Poly_Area.AddPoint(Punkt(172))
        Poly_Area.AddPoint(Punkt(173))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Mauerwerk, False, eMeshDensity.Fine, False)

        'Loch ergänzen
        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(180))
        Poly_Area.AddPoint(Punkt(181))
        Poly_Area.AddPoint(Punkt(182))
        Poly_Area.AddPoint(Punkt(183))
        Heat_Detail.CreateHeatArea(Poly_Area, Material_Fenster, False, eMeshDensity.Default, False)


        ' 21. Wärmeisolierte Außenschale
        Poly_Area = New Poly2
        ' The outside boundary follows the left face from the bottom of the hanging strips up x =
        ' -K-J, across the step (32, 31, 30), then up x = -K to L_scheinbar.
        Poly_Area.AddPoint(Punkt(182))
        Poly_Area.AddPoint(Punkt(32))
        Poly_Area.AddPoint(Punkt(31))
        Poly_Area.AddPoint(Punkt(30))
        Poly_Area.AddPoint(Punkt(34))
        Heat_Detail.CreateHeatBoundary(BoundaryType.outside, Poly_Area, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        'Isowände (gegen "I") als Innen-Randbedingung
        Poly_Area = New Poly2
        ' The four inside boundaries are straight segments: x = 0 from the top down to the origin,
        ' the top of layer A, the underside of C right of strip D, and the right face of strip D.
        Poly_Area.AddPoint(Punkt(22))
        Poly_Area.AddPoint(Punkt(1))
        Heat_Detail.CreateHeatBoundary(BoundaryType.inside, Poly_Area, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(1))
        Poly_Area.AddPoint(Punkt(3))
        Heat_Detail.CreateHeatBoundary(BoundaryType.inside, Poly_Area, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(103))
        Poly_Area.AddPoint(Punkt(160))
        Heat_Detail.CreateHeatBoundary(BoundaryType.inside, Poly_Area, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Poly_Area = New Poly2
        Poly_Area.AddPoint(Punkt(160))
        Poly_Area.AddPoint(Punkt(163))
        Heat_Detail.CreateHeatBoundary(BoundaryType.inside, Poly_Area, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


        Dim ups0_1 As Vector2
        Dim upe0_1 As Vector2

        ups0_1 = Punkt(200)
        upe0_1 = Punkt(201)
        ' Each section is handed the matching Wirkungslaenge computed in
        ' Detail_103013_Abmessungen, together with a fixed 1.0.
        Heat_Detail.CreateUValueSection(ups0_1, upe0_1, "U1", Wirkungslaenge(1), 1.0)

        Dim ups0_2 As Vector2
        Dim upe0_2 As Vector2

        ups0_2 = Punkt(202)
        upe0_2 = Punkt(203)
        Heat_Detail.CreateUValueSection(ups0_2, upe0_2, "U2", Wirkungslaenge(2), 1.0)

        ' Values other than 0, 1 or 2 leave CalculationType as the new view created it.
        Select Case Berechnungsart
            Case 0, 1
                Heat_Detail.CalculationType = eCalculationType.Calculation_Linear
            Case 2
                Heat_Detail.CalculationType = eCalculationType.Calculation_3D_RadialSymmetric
        End Select

        '16. Textfeld und Fahnen einfügen

        If Berechnungsart >= 0 And Berechnungsart <= 1 Then
            Masskette_einfuegen(Heat_Detail, Punkt(220), Punkt(221), -0.3, "AW")
            Masskette_einfuegen(Heat_Detail, Punkt(222), Punkt(223), -0.3, "AAW")
        End If

        ' Both heated labels sit at x = L_scheinbar/2, centred in the upper and the lower field.
        Text_einfuegen(Heat_Detail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
        Text_einfuegen(Heat_Detail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
        Text_einfuegen(Heat_Detail, Punkt(212), My.Resources.Name_Auswahl_103_013, HAlignment.Center)
        ' Flags are numbered 1, 2, 3 and 5 to 8, three of them on the upper layers and four on the
        ' left-hand parts.
        If Beschriftung = True Then
            Fahne_einfuegen(Heat_Detail, Punkt(240), Punkt(241), "1", "SN")
            Fahne_einfuegen(Heat_Detail, Punkt(242), Punkt(243), "2", "SN")
            Fahne_einfuegen(Heat_Detail, Punkt(244), Punkt(245), "3", "SN")
            Fahne_einfuegen(Heat_Detail, Punkt(246), Punkt(247), "5", "WO")
            Fahne_einfuegen(Heat_Detail, Punkt(248), Punkt(249), "6", "WO")
            Fahne_einfuegen(Heat_Detail, Punkt(250), Punkt(251), "7", "WO")
            Fahne_einfuegen(Heat_Detail, Punkt(252), Punkt(253), "8", "WO")

        End If

        ' Zooming, activating the view and closing the form happen only when every step above
        ' succeeded; after an exception the message is shown and the form stays open.
        Heat_Detail.ZoomAll()

        Application.OnMdiChildActivate(Heat_Detail.ParentView)

        Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "Materialien"

    ' Detail_103014 

    Private Sub Detail_103014_Setzen()
        Dim letztes_Material As Integer

        ' Festlegen der Materialvariablen
        Dim Material(10) As IAECMaterial

        ' Laden der Materialien
        Berechungsart_Setzen(1, False, False, False, False, False, False)
        ' Nine selectors are used; Material has slots 0 to 10, and the loop fills selectors 1 to 9
        ' from the same indices, so slots 0 and 10 stay empty.
        letztes_Material = 9
        Materialauswahl_aktivieren(letztes_Material)
        Materialdicke_aktivieren(letztes_Material)
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        ' Slots 6 and 9 look up the same Putz material.
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        For i = 1 To letztes_Material
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next i

        ' Festlegen der Materialdicken
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' Each thickness setting takes three values, and in every non-zero triple the first lies
        ' between the other two, e.g. 0.3 between 0.24 and 0.6; setting 5 gets zeros throughout.
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.3, 0.24, 0.6)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0.01, 0.002, 0.05)
        Materialdicke_7_setzen(0.175, 0.1, 0.6)
        Materialdicke_8_setzen(0.1, 0.05, 0.2)
        Materialdicke_9_setzen(0.015, 0.002, 0.05)

        ' Bild setzen
        Vorlage_Vorschau(103014)
    End Sub

    Private Sub Detail_103014_Vorschau()
        ' The path is built from the application folder with backslashes swapped for the platform
        ' separator; Image.FromFile throws if the file is missing and keeps it locked while the
        ' image is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103014.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
