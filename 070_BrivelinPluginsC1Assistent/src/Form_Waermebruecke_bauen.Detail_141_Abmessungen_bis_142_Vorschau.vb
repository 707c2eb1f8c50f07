' Builds two wall details on this form: detail 141 as heat-transfer regions, boundaries and
' annotations in a new PsiTherm view, and detail 142 as material and thickness presets plus a
' preview picture. Detail_141_Abmessungen reads the thickness text boxes and fills the shared
' arrays Punkt and Wirkungslaenge. Detail_141_Bauen calls it first and then reads only those
' arrays, so the points must be rebuilt before each build. Detail_142_Setzen prepares the material
' selectors and thickness fields, and Detail_142_Vorschau shows the matching image.
Imports Torvolio.CaltaRa.Materials
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Computes every corner point of detail 141 from the thickness fields. The right wall face is
    ''' at x = 0, the wall runs to negative x, and the floor layers run below y = 0. The points go
    ''' into Punkt and the horizontal floor length goes into Wirkungslaenge(1), ready for
    ''' Detail_141_Bauen.
    ''' </summary>
    Private Sub Detail_141_Abmessungen()
        Try
            Dim D_Gesamt As Double
            ' The model's extent beyond the wall is three times the summed thicknesses 3 to 5, but
            ' at least 1. For example, 0.05 + 0.05 + 0.05 gives 0.45, which is below 1, so
            ' D_Gesamt becomes 1.
            If (CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
                D_Gesamt = (CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
            Else
                D_Gesamt = 1
            End If
            ' ReDim throws away the points of any earlier build. Indices 29 and 34 to 99 stay
            ' Nothing, and only index 1 of Wirkungslaenge is filled.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)

            ' Points 1 to 4 form the wall's top edge at y = D_Gesamt, stepping left through the
            ' layers. The outermost step subtracts Dicke_Material_1 again, so the wall is d1 + d2
            ' + d1 thick. With d1 = 0.01 and d2 = 0.175, x is 0, -0.01, -0.185 and -0.195.
            Punkt(1) = New CyMath.Vector2(0, D_Gesamt)
            Punkt(2) = New CyMath.Vector2((0 - CSng(Dicke_Material_1.Text)), D_Gesamt)
            Punkt(3) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), D_Gesamt)
            Punkt(4) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), D_Gesamt)

            ' Points 5 to 8 lie at the same x positions but at the wall's foot, y = -(d3 + d4).
            Punkt(5) = New CyMath.Vector2(0, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(6) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(7) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(8) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))

            ' Points 9 and 10 extend the wall-foot line by D_Gesamt beyond each wall face.
            Punkt(9) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text) - D_Gesamt, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(10) = New CyMath.Vector2(D_Gesamt, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))

            ' Points 11 and 12 lie d5 below points 9 and 10, bounding the layer that spans the
            ' full width.
            Punkt(11) = New CyMath.Vector2(Punkt(9).x, Punkt(9).y - CSng(Dicke_Material_5.Text))
            Punkt(12) = New CyMath.Vector2(Punkt(10).x, Punkt(10).y - CSng(Dicke_Material_5.Text))

            ' Points 13 to 24 sit on the lines y = -d3 and y = 0. The 0.02 offsets from the wall
            ' faces (points 8 and 5) mark narrow strips that separate the wall from the upper
            ' floor layer on each side.
            Punkt(13) = New CyMath.Vector2(Punkt(9).x, 0 - CSng(Dicke_Material_3.Text))
            Punkt(14) = New CyMath.Vector2(Punkt(8).x - 0.02, 0 - CSng(Dicke_Material_3.Text))
            Punkt(15) = New CyMath.Vector2(Punkt(8).x, 0 - CSng(Dicke_Material_3.Text))
            Punkt(16) = New CyMath.Vector2(Punkt(8).x - 0.02, 0)
            Punkt(17) = New CyMath.Vector2(Punkt(8).x, 0)
            Punkt(18) = New CyMath.Vector2(Punkt(9).x, 0)
            Punkt(19) = New CyMath.Vector2(Punkt(10).x, 0 - CSng(Dicke_Material_3.Text))
            Punkt(20) = New CyMath.Vector2(Punkt(5).x, 0 - CSng(Dicke_Material_3.Text))
            Punkt(21) = New CyMath.Vector2(Punkt(5).x + 0.02, 0 - CSng(Dicke_Material_3.Text))
            Punkt(22) = New CyMath.Vector2(Punkt(5).x, 0)
            Punkt(23) = New CyMath.Vector2(Punkt(5).x + 0.02, 0)
            Punkt(24) = New CyMath.Vector2(D_Gesamt, 0)

            ' Points 25 and 26 lie d6 below 11 and 12. Points 27 and 28 lie a further fixed 1
            ' below those, forming the bottom block.
            Punkt(25) = New CyMath.Vector2(Punkt(11).x, Punkt(11).y - CSng(Dicke_Material_6.Text))
            Punkt(26) = New CyMath.Vector2(Punkt(12).x, Punkt(12).y - CSng(Dicke_Material_6.Text))

            Punkt(27) = New CyMath.Vector2(Punkt(25).x, Punkt(25).y - 1)
            Punkt(28) = New CyMath.Vector2(Punkt(26).x, Punkt(26).y - 1)

            ' Points 30 and 31 define a vertical cut at x = D_Gesamt / 2. It runs from the floor
            ' surface down to the underside of layer 6.
            Punkt(30) = New CyMath.Vector2(D_Gesamt / 2, Punkt(24).y)
            Punkt(31) = New CyMath.Vector2(D_Gesamt / 2, Punkt(26).y)

            ' These are text anchors at half the model height, one on each side of the wall, each
            ' shifted 0.1 left of the centre of its side.
            Punkt(32) = New CyMath.Vector2(D_Gesamt / 2 - 0.1, D_Gesamt / 2)
            Punkt(33) = New CyMath.Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text) - D_Gesamt / 2 - 0.1, D_Gesamt / 2)

            ' This anchor is the title position, 0.3 above the top-left corner of the wall.
            Punkt(100) = New CyMath.Vector2(Punkt(4).x, Punkt(4).y + 0.3)

            ' Points 11 and 12 span the wall plus D_Gesamt on both sides. With D_Gesamt = 1 and a
            ' wall of 0.195, they lie 2.195 apart horizontally.
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(11), Punkt(12))
        Catch ex As Exception
            MsgBox(ex.Message & "/" & ex.StackTrace)
            Punkt = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Turns the computed points into the PsiTherm model of detail 141: wall regions, floor regions
    ''' that depend on the calculation type, inner and outer boundaries, and then annotations. The
    ''' form closes only after everything has been created.
    ''' </summary>
    Private Sub Detail_141_Bauen()
        ' The value comes from the item data attached to the selected combo entry, not from the
        ' list position. Values 0, 1 and 2 choose the branches below.
        Dim Berechnungsart As Integer = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_141_Abmessungen()
        ' Without valid geometry nothing is created and the form stays open.
        If Punkt Is Nothing Then Exit Sub

        Dim iView As CyCore.IView = CyCore.Application.ActiveView
        ' If no view can be created, the method returns before adding any geometry, so the form
        ' also stays open.
        Dim psiView As Brivelin.PlugIns.PsiTherm.IPsiDetailElement = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(iView, 20)

        If psiView Is Nothing Then Exit Sub

        ' Regions 1 to 3 are the three wall layers, each reaching from the wall foot at points 5
        ' to 8 up to the top edge at points 1 to 4.
        Dim Gebietsumriss1 As New CyMath.Geo2D.Poly2()
        Gebietsumriss1.AddPoint(Punkt(1))
        Gebietsumriss1.AddPoint(Punkt(2))
        Gebietsumriss1.AddPoint(Punkt(6))
        Gebietsumriss1.AddPoint(Punkt(5))
        Dim Material_1 As IAECMaterial = Me.Auswahl_Material(1).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss1, Material_1, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense, False)
        Dim Gebietsumriss2 As New CyMath.Geo2D.Poly2()
        Gebietsumriss2.AddPoint(Punkt(2))
        Gebietsumriss2.AddPoint(Punkt(3))
        Gebietsumriss2.AddPoint(Punkt(7))
        Gebietsumriss2.AddPoint(Punkt(6))
        Dim Material_2 As IAECMaterial = Me.Auswahl_Material(2).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss2, Material_2, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense2, False)
        Dim Gebietsumriss3 As New CyMath.Geo2D.Poly2()
        Gebietsumriss3.AddPoint(Punkt(3))
        Gebietsumriss3.AddPoint(Punkt(4))
        Gebietsumriss3.AddPoint(Punkt(8))
        Gebietsumriss3.AddPoint(Punkt(7))
        ' The outer wall layer reuses selector 1, matching the reuse of Dicke_Material_1 for its
        ' thickness.
        Dim Material_3 As IAECMaterial = Me.Auswahl_Material(1).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss3, Material_3, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense, False)


        ' Regions 7 to 9 stack the d5 layer, the d6 layer and the 1-deep bottom block across the
        ' full width. The two branches differ only in region 9.
        Select Case Berechnungsart
            Case 0, 1
                Dim Gebietsumriss7 As New CyMath.Geo2D.Poly2()
                Gebietsumriss7.AddPoint(Punkt(9))
                Gebietsumriss7.AddPoint(Punkt(10))
                Gebietsumriss7.AddPoint(Punkt(12))
                Gebietsumriss7.AddPoint(Punkt(11))
                Dim Material_7 As IAECMaterial = Me.Auswahl_Material(5).AecMaterial
                psiView.CreateHeatArea(Gebietsumriss7, Material_7, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense2, False)
                Dim Gebietsumriss8 As New CyMath.Geo2D.Poly2()
                Gebietsumriss8.AddPoint(Punkt(11))
                Gebietsumriss8.AddPoint(Punkt(12))
                Gebietsumriss8.AddPoint(Punkt(26))
                Gebietsumriss8.AddPoint(Punkt(25))
                Dim Material_8 As IAECMaterial = Me.Auswahl_Material(6).AecMaterial
                psiView.CreateHeatArea(Gebietsumriss8, Material_8, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense2, False)
                Dim Gebietsumriss9 As New CyMath.Geo2D.Poly2()
                Gebietsumriss9.AddPoint(Punkt(25))
                Gebietsumriss9.AddPoint(Punkt(26))
                Gebietsumriss9.AddPoint(Punkt(28))
                Gebietsumriss9.AddPoint(Punkt(27))
                ' For types 0 and 1, the bottom block takes selector 0 and passes True as the
                ' third argument. Type 2 uses selector 6 with False instead.
                Dim Material_9 As IAECMaterial = Me.Auswahl_Material(0).AecMaterial
                psiView.CreateHeatArea(Gebietsumriss9, Material_9, True, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense3, False)

            Case 2

                Dim Gebietsumriss7 As New CyMath.Geo2D.Poly2()
                Gebietsumriss7.AddPoint(Punkt(9))
                Gebietsumriss7.AddPoint(Punkt(10))
                Gebietsumriss7.AddPoint(Punkt(12))
                Gebietsumriss7.AddPoint(Punkt(11))
                Dim Material_7 As IAECMaterial = Me.Auswahl_Material(5).AecMaterial
                psiView.CreateHeatArea(Gebietsumriss7, Material_7, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense2, False)
                Dim Gebietsumriss8 As New CyMath.Geo2D.Poly2()
                Gebietsumriss8.AddPoint(Punkt(11))
                Gebietsumriss8.AddPoint(Punkt(12))
                Gebietsumriss8.AddPoint(Punkt(26))
                Gebietsumriss8.AddPoint(Punkt(25))
                Dim Material_8 As IAECMaterial = Me.Auswahl_Material(6).AecMaterial
                psiView.CreateHeatArea(Gebietsumriss8, Material_8, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense2, False)
                Dim Gebietsumriss9 As New CyMath.Geo2D.Poly2()
                Gebietsumriss9.AddPoint(Punkt(25))
                Gebietsumriss9.AddPoint(Punkt(26))
                Gebietsumriss9.AddPoint(Punkt(28))
                Gebietsumriss9.AddPoint(Punkt(27))
                Dim Material_9 As IAECMaterial = Me.Auswahl_Material(6).AecMaterial
                psiView.CreateHeatArea(Gebietsumriss9, Material_9, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense3, False)
        End Select

        ' Regions 6 and 16 are the 0.02-wide strips beside the wall faces, between y = -d3 and y =
        ' 0.
        Dim Gebietsumriss6 As New CyMath.Geo2D.Poly2()
        Gebietsumriss6.AddPoint(Punkt(14))
        Gebietsumriss6.AddPoint(Punkt(15))
        Gebietsumriss6.AddPoint(Punkt(17))
        Gebietsumriss6.AddPoint(Punkt(16))
        Dim Material_6 As IAECMaterial = Me.Auswahl_Material(4).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss6, Material_6, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense, False)
        Dim Gebietsumriss16 As New CyMath.Geo2D.Poly2()
        Gebietsumriss16.AddPoint(Punkt(20))
        Gebietsumriss16.AddPoint(Punkt(21))
        Gebietsumriss16.AddPoint(Punkt(23))
        Gebietsumriss16.AddPoint(Punkt(22))
        Dim Material_16 As IAECMaterial = Me.Auswahl_Material(4).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss16, Material_16, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense, False)


        ' Regions 4 and 5 form the d4 layer on the left and right of the wall. Regions 13 and 14
        ' form the d3 layer above it, beside the strips.
        Dim Gebietsumriss4 As New CyMath.Geo2D.Poly2()
        Gebietsumriss4.AddPoint(Punkt(9))
        Gebietsumriss4.AddPoint(Punkt(8))
        Gebietsumriss4.AddPoint(Punkt(15))
        Gebietsumriss4.AddPoint(Punkt(13))
        Dim Material_4 As IAECMaterial = Me.Auswahl_Material(4).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss4, Material_4, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense1, False)

        Dim Gebietsumriss5 As New CyMath.Geo2D.Poly2()
        Gebietsumriss5.AddPoint(Punkt(5))
        Gebietsumriss5.AddPoint(Punkt(10))
        Gebietsumriss5.AddPoint(Punkt(19))
        Gebietsumriss5.AddPoint(Punkt(20))
        Dim Material_5 As IAECMaterial = Me.Auswahl_Material(4).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss5, Material_5, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense1, False)

        Dim Gebietsumriss13 As New CyMath.Geo2D.Poly2()
        Gebietsumriss13.AddPoint(Punkt(13))
        Gebietsumriss13.AddPoint(Punkt(14))
        Gebietsumriss13.AddPoint(Punkt(16))
        Gebietsumriss13.AddPoint(Punkt(18))
        Dim Material_13 As IAECMaterial = Me.Auswahl_Material(3).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss13, Material_13, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense1, False)

        Dim Gebietsumriss14 As New CyMath.Geo2D.Poly2()
        Gebietsumriss14.AddPoint(Punkt(21))
        Gebietsumriss14.AddPoint(Punkt(19))
        Gebietsumriss14.AddPoint(Punkt(24))
        Gebietsumriss14.AddPoint(Punkt(23))
        Dim Material_14 As IAECMaterial = Me.Auswahl_Material(3).AecMaterial
        psiView.CreateHeatArea(Gebietsumriss14, Material_14, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.eMesh_Dense1, False)


        ' The inside boundaries cover the two exposed wall faces (RB_Innen_2 settings) and the two
        ' floor surfaces at y = 0 (RB_Innen_3 settings), on the right and on the left of the wall.
        Dim R_Boundary_10 As New CyMath.Geo2D.Poly2()
        R_Boundary_10.AddPoint(Punkt(1))
        R_Boundary_10.AddPoint(Punkt(22))
        psiView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R_Boundary_10, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim R_Boundary_11 As New CyMath.Geo2D.Poly2()
        R_Boundary_11.AddPoint(Punkt(22))
        R_Boundary_11.AddPoint(Punkt(24))
        psiView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R_Boundary_11, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)


        Dim R_Boundary_12 As New CyMath.Geo2D.Poly2()
        R_Boundary_12.AddPoint(Punkt(4))
        R_Boundary_12.AddPoint(Punkt(17))
        psiView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R_Boundary_12, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim R_Boundary_13 As New CyMath.Geo2D.Poly2()
        R_Boundary_13.AddPoint(Punkt(17))
        R_Boundary_13.AddPoint(Punkt(18))
        psiView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R_Boundary_13, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)


        ' The outer temperature boundary lies under layer 6 for type 0 and under the bottom block
        ' for type 2. Type 1 adds no outer boundary here.
        Select Case Berechnungsart
            Case 0
                Dim R_Boundary_20 As New CyMath.Geo2D.Poly2()
                R_Boundary_20.AddPoint(Punkt(25))
                R_Boundary_20.AddPoint(Punkt(26))
                psiView.CreateHeatBoundary(PsiTherm.BoundaryType.Outer_Boundary_Temperature, R_Boundary_20, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)
                ' The U-value section uses the vertical cut through points 30 and 31 and the floor
                ' length computed in Detail_141_Abmessungen.
                psiView.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 0.6)
            Case 2
                Dim R_Boundary_20 As New CyMath.Geo2D.Poly2()
                R_Boundary_20.AddPoint(Punkt(27))
                R_Boundary_20.AddPoint(Punkt(28))
                psiView.CreateHeatBoundary(PsiTherm.BoundaryType.Outer_Boundary_Temperature, R_Boundary_20, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)
        End Select

        ' Types 0 and 1 use Calculation_Originaltemp, while type 2 uses the 2D variant.
        Select Case Berechnungsart
            Case 0, 1
                psiView.CalculationType = PsiTherm.eCalculationType.Calculation_Originaltemp
            Case 2
                psiView.CalculationType = PsiTherm.eCalculationType.Calculation_Originaltemp_2D
        End Select

        Select Case Berechnungsart
            Case 0, 1
                ' Types 0 and 1 get an annotation along the underside of layer 6, with points 25,
                ' 26 and an offset of 0.3.
                Masskette_einfuegen(psiView, Punkt(25), Punkt(26), 0.3)
        End Select
        ' The same resource text goes on both sides of the wall, and the title is centred on point
        ' 100.
        Text_einfuegen(psiView, Punkt(32), My.Resources.Text_Beheizt)
        Text_einfuegen(psiView, Punkt(33), My.Resources.Text_Beheizt)
        Text_einfuegen(psiView, Punkt(100), My.Resources.Name_Auswahl_141, CyGUI.Drawing.HAlignment.Center)

        ' Each call passes two corners and a third corner of one region: regions 4, 5, 6, 16 and
        ' then region 8.
        Daemmung_einfuegen(psiView, Punkt(9), Punkt(8), Punkt(13))
        Daemmung_einfuegen(psiView, Punkt(5), Punkt(10), Punkt(20))
        Daemmung_einfuegen(psiView, Punkt(15), Punkt(17), Punkt(14))
        Daemmung_einfuegen(psiView, Punkt(22), Punkt(20), Punkt(23))

        Daemmung_einfuegen(psiView, Punkt(25), Punkt(26), Punkt(11))


        ' The new view is zoomed to fit and activated as the MDI child before the form closes.
        psiView.ZoomAll()
        CyCore.Application.OnMdiChildActivate(psiView.ParentView)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 142. It sets up the calculation-type options, enables six
    ''' material selectors and six thickness fields, and loads default materials and thickness
    ''' values into them.
    ''' </summary>
    Private Sub Detail_142_Setzen()
        Dim Anzahl_Material As Integer
        ' The array is filled from index 1 to match the selector numbering. Index 0 is never set.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' All six flags passed are False.
        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Material = 6
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Materials 2 and 3 both look up Material_Mauerwerk_2.
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        For i As Integer = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next i

        ' Each call passes three numbers, and in every call the first lies between the other two.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.175, 0.115, 0.3)
        Materialdicke_3_setzen(0.175, 0.115, 0.3)
        Materialdicke_4_setzen(0.05, 0.03, 0.15)
        Materialdicke_5_setzen(0.05, 0.03, 0.15)
        ' The sixth field also receives two extra arguments, 2 and 0.01.
        Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Vorlage_Vorschau(142)
    End Sub

    ''' <summary>
    ''' Shows the preview image for detail 142 from the application's PlugIns folder.
    ''' </summary>
    Private Sub Detail_142_Vorschau()
        ' The backslashes in the path are swapped for the platform's directory separator, so the
        ' same path string also works where that separator is a slash.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_142.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

End Class
