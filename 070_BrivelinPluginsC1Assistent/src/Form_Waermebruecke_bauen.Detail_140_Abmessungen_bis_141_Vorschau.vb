' Builds a two-dimensional thermal-bridge model from the layer thicknesses typed into the form and
' draws it into a new PsiTherm detail view. Detail_140_Abmessungen turns the thickness text boxes
' into corner coordinates stored in the form-level arrays Punkt and Wirkungslaenge.
' Detail_140_Bauen must run it first, then reads those points to create heat areas, boundaries, an
' optional U-value section, labels and insulation hatching, and closes the form. The chosen
' calculation variant decides the slab materials, where the ground boundary goes and the
' calculation type. Detail_141_Setzen and Detail_141_Vorschau prepare the layer inputs, default
' materials and preview image for variant 141.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm

Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Waermebruecken bauen"


    ''' <summary>
    ''' Fills Punkt and Wirkungslaenge for Detail_140_Bauen. x = 0 is the right face of a
    ''' three-layer wall that runs towards negative x, y = 0 is the top of the floor band beside the
    ''' wall, and a slab lies below that band.
    ''' </summary>
    Private Sub Detail_140_Abmessungen()
        Try


            ' Width of the floor strip on each side of the wall and height of the wall above y =
            ' 0: three times the floor build-up (d3 + d4 + d5), but at least 1.
            Dim Laenge_Aussen As Double

            ' Example: d3 = 0.05, d4 = 0.05 and d5 = 0.2 give 0.9, so the width stays 1; with d5 =
            ' 0.3 it becomes 1.2.
            If (CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
                Laenge_Aussen = (CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
            Else
                Laenge_Aussen = 1
            End If

            ' ReDim discards the previous points, so every call starts fresh. Indices 0, 27 to 29
            ' and 34 to 99 are never set here.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)

            ' Points 1 to 4 are the top edge of the wall at y = Laenge_Aussen and points 5 to 8
            ' its bottom edge at y = -(d3 + d4). From right to left the layers are d1, d2 and
            ' another d1, so points 4 and 8 lie at x = -(2·d1 + d2).
            Punkt(1) = New Vector2(0, Laenge_Aussen)
            Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), Laenge_Aussen)
            Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Laenge_Aussen)
            Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), Laenge_Aussen)
            Punkt(5) = New Vector2(0, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            ' Points 9 and 10 carry the slab top out by Laenge_Aussen beyond each outer wall face.
            Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text) - Laenge_Aussen, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(10) = New Vector2(Laenge_Aussen, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            ' Points 11 and 12 are the slab underside, lower by d5.
            Punkt(11) = New Vector2(Punkt(9).x, Punkt(9).y - CSng(Dicke_Material_5.Text))
            Punkt(12) = New Vector2(Punkt(10).x, Punkt(10).y - CSng(Dicke_Material_5.Text))

            ' Points 13 to 24 split the band from y = -(d3 + d4) to y = 0 into a lower layer of
            ' thickness d4 and an upper layer of thickness d3. Each side also gets a 0.02-wide
            ' strip directly against the wall face.
            Punkt(13) = New Vector2(Punkt(9).x, -CSng(Dicke_Material_3.Text))
            Punkt(14) = New Vector2(Punkt(8).x - 0.02, -CSng(Dicke_Material_3.Text))
            Punkt(15) = New Vector2(Punkt(8).x, -CSng(Dicke_Material_3.Text))
            Punkt(16) = New Vector2(Punkt(8).x - 0.02, 0)
            Punkt(17) = New Vector2(Punkt(8).x, 0)
            Punkt(18) = New Vector2(Punkt(9).x, 0)
            Punkt(19) = New Vector2(Punkt(10).x, -CSng(Dicke_Material_3.Text))
            Punkt(20) = New Vector2(Punkt(5).x, -CSng(Dicke_Material_3.Text))
            Punkt(21) = New Vector2(Punkt(5).x + 0.02, -CSng(Dicke_Material_3.Text))
            Punkt(22) = New Vector2(Punkt(5).x, 0)
            Punkt(23) = New Vector2(Punkt(5).x + 0.02, 0)
            Punkt(24) = New Vector2(Laenge_Aussen, 0)
            ' Points 25 and 26 lie exactly 1 below the slab underside and enclose a further layer
            ' under the slab.
            Punkt(25) = New Vector2(Punkt(11).x, Punkt(11).y - 1)
            Punkt(26) = New Vector2(Punkt(12).x, Punkt(12).y - 1)

            ' Points 30 and 31 lie in the middle of the right-hand floor strip and span from y = 0
            ' down to the slab top. The U-value section in variant 0 uses them.
            Punkt(30) = New Vector2(Laenge_Aussen / 2, Punkt(24).y)
            Punkt(31) = New Vector2(Laenge_Aussen / 2, Punkt(10).y)
            ' Label anchors sit at half the wall height, 0.1 left of the middle of each floor
            ' strip.
            Punkt(32) = New Vector2(Laenge_Aussen / 2 - 0.1, Laenge_Aussen / 2)
            Punkt(33) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text) - Laenge_Aussen / 2 - 0.1, Laenge_Aussen / 2)

            ' Title anchor, 0.3 above the top-left corner of the wall.
            Punkt(100) = New Vector2(Punkt(4).x, Punkt(4).y + 0.3)

            ' Full slab width, 2·Laenge_Aussen + 2·d1 + d2. For example, with Laenge_Aussen = 1,
            ' d1 = 0.01 and d2 = 0.175 this is 2.195.
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(11), Punkt(12))

        Catch ex As Exception
            ' CSng throws on text it cannot convert. The error is only shown here and not
            ' rethrown, so the caller goes on after this method returns.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the PsiTherm detail from the points of Detail_140_Abmessungen and the calculation
    ''' variant chosen in Auswahl_Berechungsart, then closes the form.
    ''' </summary>
    Private Sub Detail_140_Bauen()
        Dim Index_Berechungsart As Integer

        ' The item data stored with the selected entry drives the variant, not its list position.
        ' The code handles 0, 1 and 2.
        Index_Berechungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' Must come before any use of Punkt below, because it re-creates the point array.
        Detail_140_Abmessungen()

        Dim CyView As IView = Application.ActiveView
        Dim aDetail As IPsiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(CyView, 20)

        ' If no detail view is created, nothing is drawn and the form stays open.
        If aDetail Is Nothing Then Exit Sub


        ' Each area is a rectangle whose four corners are added in order around its outline. The
        ' Auswahl_Material index picks the layer material.
        Dim Polygon_Mauerwerk_1 As New Poly2
        Polygon_Mauerwerk_1.AddPoint(Punkt(1))
        Polygon_Mauerwerk_1.AddPoint(Punkt(2))
        Polygon_Mauerwerk_1.AddPoint(Punkt(6))
        Polygon_Mauerwerk_1.AddPoint(Punkt(5))
        Dim Mauerwerk As IAECMaterial = Auswahl_Material(1).AecMaterial
        aDetail.CreateHeatArea(Polygon_Mauerwerk_1, Mauerwerk, False, eMeshDensity.Normal, False)

        Dim Polygon_Putz As New Poly2
        Polygon_Putz.AddPoint(Punkt(2))
        Polygon_Putz.AddPoint(Punkt(3))
        Polygon_Putz.AddPoint(Punkt(7))
        Polygon_Putz.AddPoint(Punkt(6))
        Dim Putz As IAECMaterial = Auswahl_Material(2).AecMaterial
        aDetail.CreateHeatArea(Polygon_Putz, Putz, False, eMeshDensity.VeryFine, False)

        Dim Polygon_Mauerwerk_2 As New Poly2
        Polygon_Mauerwerk_2.AddPoint(Punkt(3))
        Polygon_Mauerwerk_2.AddPoint(Punkt(4))
        Polygon_Mauerwerk_2.AddPoint(Punkt(8))
        Polygon_Mauerwerk_2.AddPoint(Punkt(7))
        Dim Mauerwerk_2 As IAECMaterial = Auswahl_Material(1).AecMaterial
        aDetail.CreateHeatArea(Polygon_Mauerwerk_2, Mauerwerk_2, False, eMeshDensity.Normal, False)

        'unterer Teil, Beton unten
        Select Case Index_Berechungsart
            ' In variants 0 and 1 both the slab and the layer beneath it use material 0. In
            ' variant 2 they use materials 5 and 6 with the third argument False.
            Case 0, 1
                Dim Polygon_Estrich_2 As New Poly2
                Polygon_Estrich_2.AddPoint(Punkt(9))
                Polygon_Estrich_2.AddPoint(Punkt(10))
                Polygon_Estrich_2.AddPoint(Punkt(12))
                Polygon_Estrich_2.AddPoint(Punkt(11))
                Dim Estrich_2 As IAECMaterial = Auswahl_Material(0).AecMaterial
                aDetail.CreateHeatArea(Polygon_Estrich_2, Estrich_2, True, eMeshDensity.VeryFine, False)

                Dim Polygon_Estrich_2_2 As New Poly2
                Polygon_Estrich_2_2.AddPoint(Punkt(11))
                Polygon_Estrich_2_2.AddPoint(Punkt(12))
                Polygon_Estrich_2_2.AddPoint(Punkt(26))
                Polygon_Estrich_2_2.AddPoint(Punkt(25))
                Dim Estrich_2_2 As IAECMaterial = Auswahl_Material(0).AecMaterial
                aDetail.CreateHeatArea(Polygon_Estrich_2_2, Estrich_2_2, True, eMeshDensity.Angle, False)

            Case 2
                Dim Polygon_Stahlbeton_1 As New Poly2
                Polygon_Stahlbeton_1.AddPoint(Punkt(9))
                Polygon_Stahlbeton_1.AddPoint(Punkt(10))
                Polygon_Stahlbeton_1.AddPoint(Punkt(12))
                Polygon_Stahlbeton_1.AddPoint(Punkt(11))
                Dim Stahlbeton_1 As IAECMaterial = Auswahl_Material(5).AecMaterial
                aDetail.CreateHeatArea(Polygon_Stahlbeton_1, Stahlbeton_1, False, eMeshDensity.VeryFine, False)

                Dim Polygon_Stahlbeton_1_2 As New Poly2
                Polygon_Stahlbeton_1_2.AddPoint(Punkt(11))
                Polygon_Stahlbeton_1_2.AddPoint(Punkt(12))
                Polygon_Stahlbeton_1_2.AddPoint(Punkt(26))
                Polygon_Stahlbeton_1_2.AddPoint(Punkt(25))
                Dim Stahlbeton_1_2 As IAECMaterial = Auswahl_Material(6).AecMaterial
                aDetail.CreateHeatArea(Polygon_Stahlbeton_1_2, Stahlbeton_1_2, False, eMeshDensity.Angle, False)
        End Select

        ' The two 0.02 strips against the outer wall faces (left, then right) use material 4.
        Dim Polygon_Putz_3 As New Poly2
        Polygon_Putz_3.AddPoint(Punkt(14))
        Polygon_Putz_3.AddPoint(Punkt(15))
        Polygon_Putz_3.AddPoint(Punkt(17))
        Polygon_Putz_3.AddPoint(Punkt(16))
        Dim Putz_3 As IAECMaterial = Auswahl_Material(4).AecMaterial
        aDetail.CreateHeatArea(Polygon_Putz_3, Putz_3, False, eMeshDensity.Normal, False)

        Dim Polygon_Putz_4 As New Poly2
        Polygon_Putz_4.AddPoint(Punkt(20))
        Polygon_Putz_4.AddPoint(Punkt(21))
        Polygon_Putz_4.AddPoint(Punkt(23))
        Polygon_Putz_4.AddPoint(Punkt(22))
        Dim Putz_4 As IAECMaterial = Auswahl_Material(4).AecMaterial
        aDetail.CreateHeatArea(Polygon_Putz_4, Putz_4, False, eMeshDensity.Normal, False)

        ' Insulation layer of thickness d4 under the floor band on each side, also with material
        ' 4.
        Dim Polygon_Daemmschicht_2_1_1 As New Poly2
        Polygon_Daemmschicht_2_1_1.AddPoint(Punkt(9))
        Polygon_Daemmschicht_2_1_1.AddPoint(Punkt(8))
        Polygon_Daemmschicht_2_1_1.AddPoint(Punkt(15))
        Polygon_Daemmschicht_2_1_1.AddPoint(Punkt(13))
        Dim Daemmschicht_2_1_1 As IAECMaterial = Auswahl_Material(4).AecMaterial
        aDetail.CreateHeatArea(Polygon_Daemmschicht_2_1_1, Daemmschicht_2_1_1, False, eMeshDensity.Fine, False)

        Dim Polygon_Daemmschicht_2_1_2 As New Poly2
        Polygon_Daemmschicht_2_1_2.AddPoint(Punkt(5))
        Polygon_Daemmschicht_2_1_2.AddPoint(Punkt(10))
        Polygon_Daemmschicht_2_1_2.AddPoint(Punkt(19))
        Polygon_Daemmschicht_2_1_2.AddPoint(Punkt(20))
        Dim Daemmschicht_2_1_2 As IAECMaterial = Auswahl_Material(4).AecMaterial
        aDetail.CreateHeatArea(Polygon_Daemmschicht_2_1_2, Daemmschicht_2_1_2, False, eMeshDensity.Fine, False)


        ' Upper band of thickness d3 on each side, from the outer edge to the 0.02 strip, with
        ' material 3.
        Dim Polygon_Luft_1_1 As New Poly2
        Polygon_Luft_1_1.AddPoint(Punkt(13))
        Polygon_Luft_1_1.AddPoint(Punkt(14))
        Polygon_Luft_1_1.AddPoint(Punkt(16))
        Polygon_Luft_1_1.AddPoint(Punkt(18))
        Dim Luft_1_1 As IAECMaterial = Auswahl_Material(3).AecMaterial
        aDetail.CreateHeatArea(Polygon_Luft_1_1, Luft_1_1, False, eMeshDensity.Fine, False)

        Dim Polygon_Luft_1_2 As New Poly2
        Polygon_Luft_1_2.AddPoint(Punkt(21))
        Polygon_Luft_1_2.AddPoint(Punkt(19))
        Polygon_Luft_1_2.AddPoint(Punkt(24))
        Polygon_Luft_1_2.AddPoint(Punkt(23))
        Dim Luft_1_2 As IAECMaterial = Auswahl_Material(3).AecMaterial
        aDetail.CreateHeatArea(Polygon_Luft_1_2, Luft_1_2, False, eMeshDensity.Fine, False)

        'Innenrand Kante 1 raus für Erster Punkt Waermeschluss
        Dim Polygon_Innenrand_2_1 As New Poly2
        ' Right wall face from its top down to y = 0, using the RB_Innen_2 settings.
        Polygon_Innenrand_2_1.AddPoint(Punkt(1))
        Polygon_Innenrand_2_1.AddPoint(Punkt(22))
        aDetail.CreateHeatBoundary(BoundaryType.inside, Polygon_Innenrand_2_1, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                                   RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        'Innenrand Kante 1 raus nach Innenluft
        Dim Polygon_Innenrand_3_1 As New Poly2
        ' Top of the right floor band from the wall face outward, using the RB_Innen_3 settings.
        Polygon_Innenrand_3_1.AddPoint(Punkt(22))
        Polygon_Innenrand_3_1.AddPoint(Punkt(24))
        aDetail.CreateHeatBoundary(BoundaryType.inside, Polygon_Innenrand_3_1, RB_Innen_3_Farbe, RB_Innen_3_Text, _
                                   RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)


        Dim Polygon_Innenrand_2_2 As New Poly2
        ' The left side mirrors the two boundaries above: wall face with RB_Innen_2, then floor
        ' band top with RB_Innen_3.
        Polygon_Innenrand_2_2.AddPoint(Punkt(4))
        Polygon_Innenrand_2_2.AddPoint(Punkt(17))
        aDetail.CreateHeatBoundary(BoundaryType.inside, Polygon_Innenrand_2_2, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                                   RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim Polygon_Innenrand_3_2 As New Poly2
        Polygon_Innenrand_3_2.AddPoint(Punkt(17))
        Polygon_Innenrand_3_2.AddPoint(Punkt(18))
        aDetail.CreateHeatBoundary(BoundaryType.inside, Polygon_Innenrand_3_2, RB_Innen_3_Farbe, RB_Innen_3_Text, _
                                   RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

        Select Case Index_Berechungsart
            Case 0
                ' Variant 0 puts the ground boundary on the slab top and adds a U-value section
                ' between points 30 and 31, using the full slab width as its length. Variant 1
                ' gets no ground boundary.
                Dim Polygon_Erdreich_1 As New Poly2
                Polygon_Erdreich_1.AddPoint(Punkt(9))
                Polygon_Erdreich_1.AddPoint(Punkt(10))
                aDetail.CreateHeatBoundary(BoundaryType.Ground, Polygon_Erdreich_1, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, _
                                           RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)
                Dim PV1_1 As Vector2 = Punkt(30)
                Dim PV1_2 As Vector2 = Punkt(31)
                aDetail.CreateUValueSection(PV1_1, PV1_2, "U1", Wirkungslaenge(1), 0.6)

            Case 2
                ' Variant 2 puts the ground boundary at the bottom of the extra 1-thick layer
                ' under the slab.
                Dim Polygon_Erdreich_1 As New Poly2
                Polygon_Erdreich_1.AddPoint(Punkt(25))
                Polygon_Erdreich_1.AddPoint(Punkt(26))
                aDetail.CreateHeatBoundary(BoundaryType.Ground, Polygon_Erdreich_1, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, _
                                           RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)
        End Select

        Select Case Index_Berechungsart
            Case 0, 1
                ' Any other variant value leaves the calculation type as the view set it.
                aDetail.CalculationType = eCalculationType.UValue
            Case 2
                aDetail.CalculationType = eCalculationType.KSite_3D_Element
        End Select

        If Index_Berechungsart >= 0 AndAlso Index_Berechungsart < 2 Then
            ' A dimension chain along the slab underside, offset by 0.3. Only variants 0 and 1 get
            ' it.
            Masskette_einfuegen(aDetail, Punkt(11), Punkt(12), 0.3)
        End If

        Text_einfuegen(aDetail, Punkt(32), My.Resources.Text_Beheizt)
        Text_einfuegen(aDetail, Punkt(33), My.Resources.Text_Beheizt)
        Text_einfuegen(aDetail, Punkt(100), My.Resources.Name_Auswahl_140, HAlignment.Right)

        ' Insulation symbols go into the two d4 layers and the two 0.02 strips, each placed by
        ' three of its corner points.
        Daemmung_einfuegen(aDetail, Punkt(9), Punkt(8), Punkt(13))
        Daemmung_einfuegen(aDetail, Punkt(5), Punkt(10), Punkt(20))
        Daemmung_einfuegen(aDetail, Punkt(15), Punkt(17), Punkt(14))
        Daemmung_einfuegen(aDetail, Punkt(22), Punkt(20), Punkt(23))

        ' The new view is fitted to the drawing and activated before the assistant form closes.
        aDetail.ZoomAll()
        Application.OnMdiChildActivate(aDetail.ParentView)
        Close()
    End Sub


    ''' <summary>
    ''' Sets up variant 141: seven layer selectors and thickness inputs, their default materials and
    ''' thicknesses, and the preview.
    ''' </summary>
    Private Sub Detail_141_Setzen()
        Dim Anzahl_Material_Schichten As Integer
        ' Index 0 of this array stays empty, and only indices 1 to 7 are read below.
        Dim aAECMaterial(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Material_Schichten = 7
        Materialauswahl_aktivieren(Anzahl_Material_Schichten)
        Materialdicke_aktivieren(Anzahl_Material_Schichten)

        aAECMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        aAECMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        aAECMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        aAECMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        aAECMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        ' Layers 4 and 6 start with the same material.
        aAECMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        aAECMaterial(7) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        ' Selector i receives material i, so the order of the lookups above decides which layer
        ' gets which default.
        For i As Integer = 1 To Anzahl_Material_Schichten
            Auswahl_Material(i).InitMaterialSelector(aAECMaterial(i))
        Next

        ' The values are passed unchanged to each layer's thickness setter. Layer 5 gets two extra
        ' arguments, and layer 7 gets all zeros.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.175, 0.115, 0.3)
        Materialdicke_3_setzen(0.05, 0.03, 0.15)
        Materialdicke_4_setzen(0.05, 0.03, 0.15)
        Materialdicke_5_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_6_setzen(0.05, 0.03, 0.15)
        Materialdicke_7_setzen(0, 0, 0)
        Vorlage_Vorschau(141)
    End Sub
    Private Sub Detail_141_Vorschau()
        ' Builds the path under the application folder with backslashes, then converts them to the
        ' platform's separator. Image.FromFile throws if the file is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_141.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region


End Class
