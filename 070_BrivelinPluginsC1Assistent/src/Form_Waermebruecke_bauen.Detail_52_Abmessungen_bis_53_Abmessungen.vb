' Builds two thermal-bridge details. For detail 52 it turns the thickness text boxes into a table
' of 2D corner points and draws heat areas, boundaries, U-value cuts, dimensions and labels into a
' new PsiTherm view. For detail 53 it sets up the material and thickness inputs, shows a preview
' picture and lays out its own point table. Punkt and Wirkungslaenge are form-level arrays that
' each Abmessungen routine re-dimensions and refills, so a builder must call its matching
' Abmessungen before reading them. The thickness boxes are converted with CType to Single at every
' use, so their text must be numeric whenever geometry is computed.
Imports Torvolio.CaltaRa
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ' ***************************************************************************************
    ' *** Gemeinsame Deklaration für Detailausbildungen (siehe Dataset und DetailElements) ***
    ' ***************************************************************************************


    Private Sub Detail_52_Abmessungen()


        '****************************
        '* Definition Materialdicke *
        '****************************

        Dim dicke_holzwand As Double
        ' The model extends three times the total build-up plus 0.01 to each side of x = 0, but
        ' never less than 1.0. For example, thicknesses 0.015, 0.15, 0.015 and 0 give (0.18 +
        ' 0.01) * 3 = 0.57, so the width becomes 1.0, while a total of 0.4 gives 1.23.
        If (CType(Dicke_Material_1.Text, Single) + _
            CType(Dicke_Material_2.Text, Single) + _
            CType(Dicke_Material_3.Text, Single) + _
            CType(Dicke_Material_4.Text, Single) + 0.01) * 3.0 > 1.0 Then
            dicke_holzwand = (CType(Dicke_Material_1.Text, Single) + _
                              CType(Dicke_Material_2.Text, Single) + _
                              CType(Dicke_Material_3.Text, Single) + _
                              CType(Dicke_Material_4.Text, Single) + 0.01) * 3.0
        Else : dicke_holzwand = 1.0
        End If


        ' ReDim without Preserve discards the points of any previously laid-out detail; indices
        ' not assigned below, such as 0, 39 to 89 and 91, keep only the array's default value.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        ' These sizes are fixed rather than read from the form: a 0.07 thick layer right of x = 0,
        ' a 0.02 wide strip, and a 0.02 high strip between materials 3 and 4.
        Dim dicke_daemmung As Double = 0.07
        Dim jutebreite As Double = 0.02
        Dim capillaryhoehe As Double = 0.02

        ' Points 1 to 4 form a 0.02 square below the origin; Detail_52_Bauen uses only Punkt(4),
        ' the origin, as a corner of the inside boundary.
        Punkt(1) = New Vector2(0, -jutebreite)
        Punkt(2) = New Vector2(+jutebreite, -jutebreite)
        Punkt(3) = New Vector2(+jutebreite, 0.0)
        Punkt(4) = New Vector2(0, 0)
        ' Points 5 to 8 enclose the rectangle from (0, 0) to (width, 0.07) right of the junction.
        Punkt(5) = New Vector2(0, 0)
        Punkt(6) = New Vector2(+dicke_holzwand, 0)
        Punkt(7) = New Vector2(+dicke_holzwand, +dicke_daemmung)
        Punkt(8) = New Vector2(0, +dicke_daemmung)
        ' Points 9 to 14 trace an L-shape below y = 0. Its lower edge runs from -width to 0 at y =
        ' -(t1 + t2), it rises along x = 0 to the origin, then steps in at x = -t1 and y = -t2.
        ' Points 15 to 18 fill the notch between x = -width and -t1, y = -t2 and 0.
        Punkt(9) = New Vector2(-dicke_holzwand, -CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single))
        Punkt(10) = New Vector2(0, -CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single))
        Punkt(11) = New Vector2(0, 0)
        Punkt(12) = New Vector2(-CType(Dicke_Material_1.Text, Single), 0.0)
        Punkt(13) = New Vector2(-CType(Dicke_Material_1.Text, Single), -CType(Dicke_Material_2.Text, Single))
        Punkt(14) = New Vector2(-dicke_holzwand, -CType(Dicke_Material_2.Text, Single))
        Punkt(15) = New Vector2(-dicke_holzwand, -CType(Dicke_Material_2.Text, Single))
        Punkt(16) = New Vector2(-CType(Dicke_Material_1.Text, Single), -CType(Dicke_Material_2.Text, Single))
        Punkt(17) = New Vector2(-CType(Dicke_Material_1.Text, Single), 0.0)
        Punkt(18) = New Vector2(-dicke_holzwand, 0.0)
        ' Points 19 to 24 outline the layer above y = 0: up x = 0 to 0.09, left to x = 0.02 - t4,
        ' down to y = t3 and back to -width, so its left part is t3 high.
        Punkt(19) = New Vector2(-dicke_holzwand, 0.0)
        Punkt(20) = New Vector2(0.0, 0.0)
        Punkt(21) = New Vector2(0.0, +dicke_daemmung + jutebreite)
        Punkt(22) = New Vector2(+jutebreite - CType(Dicke_Material_4.Text, Single), +dicke_daemmung + jutebreite)
        Punkt(23) = New Vector2(+jutebreite - CType(Dicke_Material_4.Text, Single), +CType(Dicke_Material_3.Text, Single))
        Punkt(24) = New Vector2(-dicke_holzwand, +CType(Dicke_Material_3.Text, Single))
        ' Points 25 to 28 form the 0.02 high strip from y = t3 to t3 + 0.02. Points 29 to 34 stack
        ' material 4 on top of it, reaching y = t3 + 0.02 + t4 and widening to x = 0.02 above y =
        ' 0.09.
        Punkt(25) = New Vector2(-dicke_holzwand, +CType(Dicke_Material_3.Text, Single))
        Punkt(26) = New Vector2(+jutebreite - CType(Dicke_Material_4.Text, Single), +CType(Dicke_Material_3.Text, Single))
        Punkt(27) = New Vector2(+jutebreite - CType(Dicke_Material_4.Text, Single), +CType(Dicke_Material_3.Text, Single) + capillaryhoehe)
        Punkt(28) = New Vector2(-dicke_holzwand, +CType(Dicke_Material_3.Text, Single) + capillaryhoehe)
        Punkt(29) = New Vector2(-dicke_holzwand, +CType(Dicke_Material_3.Text, Single) + capillaryhoehe)
        Punkt(30) = New Vector2(+jutebreite - CType(Dicke_Material_4.Text, Single), +CType(Dicke_Material_3.Text, Single) + capillaryhoehe)
        Punkt(31) = New Vector2(+jutebreite - CType(Dicke_Material_4.Text, Single), +dicke_daemmung + jutebreite)
        Punkt(32) = New Vector2(+jutebreite, +dicke_daemmung + jutebreite)
        Punkt(33) = New Vector2(+jutebreite, +CType(Dicke_Material_3.Text, Single) + capillaryhoehe + CType(Dicke_Material_4.Text, Single))
        Punkt(34) = New Vector2(-dicke_holzwand, +CType(Dicke_Material_3.Text, Single) + capillaryhoehe + CType(Dicke_Material_4.Text, Single))
        ' Points 35 to 38 form the 0.02 square at x = 0 to 0.02, y = 0.07 to 0.09, on top of the
        ' right-hand rectangle.
        Punkt(35) = New Vector2(0.0, +dicke_daemmung)
        Punkt(36) = New Vector2(+jutebreite, +dicke_daemmung)
        Punkt(37) = New Vector2(+jutebreite, +dicke_daemmung + jutebreite)
        Punkt(38) = New Vector2(0.0, +dicke_daemmung + jutebreite)



        '****************
        '* Achsmarkierungen *
        '****************

        Punkt(90) = New Vector2(Punkt(10).x - 0.1, Punkt(10).y - 0.2)

        '****************
        '* Wirkungslänge *
        '****************

        Punkt(92) = New Vector2(+dicke_holzwand, Punkt(33).y)
        ' Together with Punkt(92), these points lie on the top edge at the height of Punkt(33).
        ' They bound the right span 0 to width and the left span -width to 0 for the dimension
        ' chains.
        Punkt(93) = New Vector2(0, Punkt(33).y)
        Punkt(94) = New Vector2(0, Punkt(33).y)
        Punkt(95) = New Vector2(-dicke_holzwand, Punkt(33).y)

        '****************
        '* U-Wert-Schnitt *
        '****************

        Punkt(96) = New Vector2(+dicke_holzwand / 2.0, 0)
        ' The first U-value cut is vertical at half the right span and crosses only the 0.07
        ' layer.
        Punkt(97) = New Vector2(+dicke_holzwand / 2.0, +dicke_daemmung)

        ' The second cut, at x = -width / 2 (x = -0.5 when the width is 1.0), spans the whole left
        ' build-up from the bottom edge at Punkt(10) to the top edge at Punkt(33).
        Punkt(98) = New Vector2(-dicke_holzwand / 2.0, Punkt(10).y)
        Punkt(99) = New Vector2(-dicke_holzwand / 2.0, Punkt(33).y)

        '****************
        '* Name          *
        '****************

        Punkt(100) = New Vector2(0, Punkt(33).y + 0.3)


        ' Both U-value sections receive the full model width as their effective length in
        ' Detail_52_Bauen.
        Wirkungslaenge(1) = dicke_holzwand
        Wirkungslaenge(2) = dicke_holzwand


    End Sub

    ''' <summary>
    ''' Builds detail 52 in a new PsiTherm view and closes the form afterwards; if no view can be
    ''' created, nothing is drawn and the form stays open.
    ''' </summary>
    Private Sub Detail_52_Bauen()


        ' The calculation type is picked by the item data stored with the selected entry, not by
        ' its position in the list.
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)


        ' Must run before any polygon is built, since every outline below reads the freshly
        ' computed Punkt entries.
        Detail_52_Abmessungen()

        Dim _View As IView = Application.ActiveView
        Dim _ThermDetail As IPsiDetailElement = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(_View, 20)

        If _ThermDetail Is Nothing Then Exit Sub

        ' Each heat area pairs a point outline with the material of one selector, and the selector
        ' numbers do not follow the polygon numbers. For example, the 0.02 strip (points 25 to 28)
        ' takes material 5, and the L-shape takes material 1.
        Dim Polygon_1 As Poly2 = New Poly2
        Polygon_1.AddPoint(Punkt(25))
        Polygon_1.AddPoint(Punkt(26))
        Polygon_1.AddPoint(Punkt(27))
        Polygon_1.AddPoint(Punkt(28))
        _ThermDetail.CreateHeatArea(Polygon_1, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Standard, False)

        Dim Polygon_2 As Poly2 = New Poly2
        Polygon_2.AddPoint(Punkt(15))
        Polygon_2.AddPoint(Punkt(16))
        Polygon_2.AddPoint(Punkt(17))
        Polygon_2.AddPoint(Punkt(18))
        _ThermDetail.CreateHeatArea(Polygon_2, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Medium, False)

        Dim Polygon_3 As Poly2 = New Poly2
        Polygon_3.AddPoint(Punkt(9))
        Polygon_3.AddPoint(Punkt(10))
        Polygon_3.AddPoint(Punkt(11))
        Polygon_3.AddPoint(Punkt(12))
        Polygon_3.AddPoint(Punkt(13))
        Polygon_3.AddPoint(Punkt(14))
        _ThermDetail.CreateHeatArea(Polygon_3, Auswahl_Material(1).AecMaterial, False, eMeshDensity.Standard, False)

        Dim Polygon_4 As Poly2 = New Poly2
        Polygon_4.AddPoint(Punkt(29))
        Polygon_4.AddPoint(Punkt(30))
        Polygon_4.AddPoint(Punkt(31))
        Polygon_4.AddPoint(Punkt(32))
        Polygon_4.AddPoint(Punkt(33))
        Polygon_4.AddPoint(Punkt(34))
        _ThermDetail.CreateHeatArea(Polygon_4, Auswahl_Material(4).AecMaterial, False, eMeshDensity.Medium, False)

        Dim Polygon_5 As Poly2 = New Poly2
        Polygon_5.AddPoint(Punkt(19))
        Polygon_5.AddPoint(Punkt(20))
        Polygon_5.AddPoint(Punkt(21))
        Polygon_5.AddPoint(Punkt(22))
        Polygon_5.AddPoint(Punkt(23))
        Polygon_5.AddPoint(Punkt(24))
        _ThermDetail.CreateHeatArea(Polygon_5, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Standard, False)


        Dim Polygon_6 As Poly2 = New Poly2
        Polygon_6.AddPoint(Punkt(35))
        Polygon_6.AddPoint(Punkt(36))
        Polygon_6.AddPoint(Punkt(37))
        Polygon_6.AddPoint(Punkt(38))
        _ThermDetail.CreateHeatArea(Polygon_6, Auswahl_Material(7).AecMaterial, False, eMeshDensity.Standard, False)

        Dim Polygon_7 As Poly2 = New Poly2
        Polygon_7.AddPoint(Punkt(5))
        Polygon_7.AddPoint(Punkt(6))
        Polygon_7.AddPoint(Punkt(7))
        Polygon_7.AddPoint(Punkt(8))
        ' Only the right-hand rectangle gets the Fine mesh density, and it is the only area
        ' created with the last argument True.
        _ThermDetail.CreateHeatArea(Polygon_7, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Fine, True)

        ' The outside boundary runs along the top edge from -width to x = 0.02, drops to (0.02,
        ' 0.07) and follows the top of the 0.07 layer to (width, 0.07).
        Dim Polygon_Aussenflaeche As Poly2 = New Poly2
        Polygon_Aussenflaeche.AddPoint(Punkt(34))
        Polygon_Aussenflaeche.AddPoint(Punkt(33))
        Polygon_Aussenflaeche.AddPoint(Punkt(36))
        Polygon_Aussenflaeche.AddPoint(Punkt(7))

        _ThermDetail.CreateHeatBoundary(BoundaryType.outside, Polygon_Aussenflaeche, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)


        ' The inside boundary runs along the bottom edge of the L-shape to x = 0, up to the
        ' origin, then along y = 0 to (width, 0).
        Dim Polygon_Innenflaeche As Poly2 = New Poly2
        Polygon_Innenflaeche.AddPoint(Punkt(9))
        Polygon_Innenflaeche.AddPoint(Punkt(10))
        Polygon_Innenflaeche.AddPoint(Punkt(4))
        Polygon_Innenflaeche.AddPoint(Punkt(6))

        _ThermDetail.CreateHeatBoundary(BoundaryType.inside, Polygon_Innenflaeche, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


        _ThermDetail.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1), 1.0)
        _ThermDetail.CreateUValueSection(Punkt(98), Punkt(99), "U2", Wirkungslaenge(2), 1.0)


        ' Item data 0 and 1 both select the U-factor calculation and 2 selects UEva; any other
        ' value leaves the view's calculation type as it was created.
        Select Case Berechnungsart

            Case 0, 1
                _ThermDetail.CalculationType = eCalculationType.CalculationType_UFactor


            Case 2
                _ThermDetail.CalculationType = eCalculationType.CalculationType_UEva

        End Select


        ' Both dimension chains measure along the top edge, one per span, with an offset of -0.2.
        Masskette_einfuegen(_ThermDetail, Punkt(93), Punkt(92), -0.2, "AW")
        Masskette_einfuegen(_ThermDetail, Punkt(95), Punkt(94), -0.2, "AAW")


        Text_einfuegen(_ThermDetail, Punkt(90), My.Resources.Text_Beheizt)
        Text_einfuegen(_ThermDetail, Punkt(100), My.Resources.Name_Auswahl_52, CyGUI.Drawing.HAlignment.Middle)

        ' The two three-point calls mark the two parts of the material-3 layer, and the four-point
        ' call marks the 0.02 square of material 7.
        Daemmung_einfuegen(_ThermDetail, Punkt(24), Punkt(23), Punkt(19))
        Daemmung_einfuegen(_ThermDetail, Punkt(22), Punkt(21), Punkt(20))
        Daemmung_einfuegen(_ThermDetail, Punkt(35), Punkt(36), Punkt(38), Punkt(37))

        _ThermDetail.ZoomAll()

        ' Runs only after every element exists in the view, so the detail is complete when the
        ' dialog closes.
        Application.OnMdiChildActivate(_ThermDetail.ParentView)
        Me.Close()

    End Sub


    ' ***********************************************************************
    ' *** Detail 53 ***
    ' ***********************************************************************

    Private Sub Detail_53_Setzen()


        Dim Anzahl_Materialien As Integer
        Dim defaultMats() As Torvolio.CaltaRa.Materials.IAECMaterial
        ' The array is sized 0 to 10, but only slots 1 to 6 are filled, one for each selector
        ' initialised below.
        ReDim defaultMats(10)

        Berechungsart_Setzen(1, False, False, False, False, False, False)


        Anzahl_Materialien = 6

        ' The same count of six enables both the material selectors and the thickness inputs, so
        ' the loop below must not exceed it.
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        defaultMats(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        defaultMats(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        defaultMats(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        defaultMats(4) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        defaultMats(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        defaultMats(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)


        For i As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(i).InitMaterialSelector(defaultMats(i))
        Next


        ' Each thickness input receives three numbers. Inputs 4 to 6 get only zeros, and
        ' Detail_53_Abmessungen reads only thicknesses 1 to 3.
        Materialdicke_1_setzen(0.015, 0.005, 0.03)
        Materialdicke_2_setzen(0.15, 0.1, 0.3)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.0, 0.0, 0.0)
        Materialdicke_5_setzen(0.0, 0.0, 0.0)
        Materialdicke_6_setzen(0.0, 0.0, 0.0)


        Vorlage_Vorschau(53)

    End Sub

    Private Sub Detail_53_Vorschau()

        ' The path is written with backslashes and converted to the platform separator;
        ' Image.FromFile throws if the picture file is absent.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_53.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))


    End Sub


    ''' <summary>
    ''' Lays out detail 53 in the same shared arrays, replacing whatever points a previous detail
    ''' left there.
    ''' </summary>
    Private Sub Detail_53_Abmessungen()


        '****************************
        '* Definition Materialdicke *
        '****************************

        Dim dicke_holzwand As Double
        ' Here the width is three times t1 + t2 + t3, without the 0.01 added in detail 52, and is
        ' still at least 1.0. The defaults 0.015 + 0.15 + 0.015 give 0.54, so 1.0 is used; even t2
        ' at 0.3 gives 0.33 * 3 = 0.99, which still yields 1.0.
        If (CType(Dicke_Material_1.Text, Single) + _
              CType(Dicke_Material_2.Text, Single) + _
              CType(Dicke_Material_3.Text, Single)) * 3 > 1 Then
            dicke_holzwand = (CType(Dicke_Material_1.Text, Single) + _
                              CType(Dicke_Material_2.Text, Single) + _
                              CType(Dicke_Material_3.Text, Single)) * 3
        Else : dicke_holzwand = 1.0
        End If


        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        ' These sizes are fixed: a 0.07 layer right of x = 0, strips 0.01 and 0.08 wide left of x
        ' = 0, and a 0.03 overhang of the top layer past x = 0.
        Dim dicke_daemmung As Double = 0.07
        Dim gipskartonbreite As Double = 0.01
        Dim zellulosebreite As Double = 0.08
        Dim zelluloseeinbindung As Double = 0.03

        ' Points 1 to 4 form a strip from x = -0.01 to 0, spanning y = 0.07 - t2 to 0.07, so layer
        ' 2 ends flush with the top of the right-hand rectangle.
        Punkt(1) = New Vector2(-gipskartonbreite, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(2) = New Vector2(0.0, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(3) = New Vector2(0.0, 0 + dicke_daemmung)
        Punkt(4) = New Vector2(-gipskartonbreite, 0 + dicke_daemmung)
        Punkt(5) = New Vector2(0.0, 0.0)
        Punkt(6) = New Vector2(+dicke_holzwand, 0)
        Punkt(7) = New Vector2(+dicke_holzwand, 0 + dicke_daemmung)
        Punkt(8) = New Vector2(0.0, +dicke_daemmung)
        ' Points 9 to 12 form the 0.08 wide strip further left, and points 13 to 16 continue at
        ' the same heights from -width to x = -0.09.
        Punkt(9) = New Vector2(-gipskartonbreite - zellulosebreite, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(10) = New Vector2(-gipskartonbreite, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(11) = New Vector2(-gipskartonbreite, 0 + dicke_daemmung)
        Punkt(12) = New Vector2(-gipskartonbreite - zellulosebreite, 0 + dicke_daemmung)
        Punkt(13) = New Vector2(-dicke_holzwand, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(14) = New Vector2(-gipskartonbreite - zellulosebreite, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(15) = New Vector2(-gipskartonbreite - zellulosebreite, 0 + dicke_daemmung)
        Punkt(16) = New Vector2(-dicke_holzwand, 0 + dicke_daemmung)
        ' Points 17 to 20 form the top layer, t3 thick, resting on y = 0.07 from -width to x =
        ' 0.03.
        Punkt(17) = New Vector2(-dicke_holzwand, 0 + dicke_daemmung)
        Punkt(18) = New Vector2(+zelluloseeinbindung, 0 + dicke_daemmung)
        Punkt(19) = New Vector2(+zelluloseeinbindung, 0 + dicke_daemmung + CType(Dicke_Material_3.Text, Single))
        Punkt(20) = New Vector2(-dicke_holzwand, 0 + dicke_daemmung + CType(Dicke_Material_3.Text, Single))
        ' Points 21 to 26 form an L-shape. With t1 = 0.015 and t2 = 0.15 its bottom lies at 0.07 -
        ' 0.165 = -0.095 from -width to x = t1, it rises to y = 0, steps back to the origin, then
        ' rises to 0.07 - t2 = -0.08.
        Punkt(21) = New Vector2(-dicke_holzwand, 0 + dicke_daemmung - CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single))
        Punkt(22) = New Vector2(+CType(Dicke_Material_1.Text, Single), 0 + dicke_daemmung - CType(Dicke_Material_1.Text, Single) - CType(Dicke_Material_2.Text, Single))
        Punkt(23) = New Vector2(+CType(Dicke_Material_1.Text, Single), 0)
        Punkt(24) = New Vector2(0.0, 0.0)
        Punkt(25) = New Vector2(0.0, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))
        Punkt(26) = New Vector2(-dicke_holzwand, 0 + dicke_daemmung - CType(Dicke_Material_2.Text, Single))

        '****************
        '* Achsmarkierungen *
        '****************

        Punkt(90) = New Vector2(Punkt(22).x - 0.1, Punkt(22).y - 0.2)


        '****************
        '* Wirkungslänge *
        '****************

        Punkt(92) = New Vector2(+dicke_holzwand, Punkt(19).y)
        ' Like Punkt(92), these points lie at the top edge, 0.07 + t3 high, bounding the right and
        ' left spans.
        Punkt(93) = New Vector2(0, Punkt(19).y)
        Punkt(94) = New Vector2(0, Punkt(19).y)
        Punkt(95) = New Vector2(-dicke_holzwand, Punkt(19).y)

        '****************
        '* U-Wert-Schnitt *
        '****************

        Punkt(96) = New Vector2(+dicke_holzwand / 2.0, 0)
        Punkt(97) = New Vector2(+dicke_holzwand / 2.0, +dicke_daemmung)

        ' The second cut at x = -width / 2 runs from the bottom of the L-shape at Punkt(22) to the
        ' top of layer 3 at Punkt(19).
        Punkt(98) = New Vector2(-dicke_holzwand / 2.0, Punkt(22).y)
        Punkt(99) = New Vector2(-dicke_holzwand / 2.0, Punkt(19).y)

        '****************
        '* Name          *
        '****************

        Punkt(100) = New Vector2(0, Punkt(19).y + 0.3)


        ' As in detail 52, both effective lengths equal the model width.
        Wirkungslaenge(1) = dicke_holzwand
        Wirkungslaenge(2) = dicke_holzwand

    End Sub



End Class
