' Builds the two-dimensional thermal-bridge model for detail 143 from the thickness text boxes,
' and holds the preview and preset routines for details 144 and 101004. Detail_143_Abmessungen
' turns the entered thicknesses into corner points in the class-level arrays Punkt and
' Wirkungslaenge, and clears or sets Detail_143_Abmessungen_Fehler. Detail_143_Bauen must call it
' first and stops if the flag is set. It then reads those points to create a PsiTherm view and
' fill it with material areas, boundary conditions, a U-value section, dimensions, labels and
' insulation hatching. Finally it activates the view and closes the form.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by Detail_143_Abmessungen when any conversion or point calculation throws, so
    ''' Detail_143_Bauen can stop before building from incomplete points.
    ''' </summary>
    Private Detail_143_Abmessungen_Fehler As Boolean

    ''' <summary>
    ''' Fills Punkt with the detail's coordinates. The wall face at x = 0 is one reference line, and
    ''' the floor surface at y = 0 is the other. Upper wall strips extend left and upward, and the
    ''' ceiling buildup extends downward. The flag is reset at entry so an earlier failure does not
    ''' block a later run.
    ''' </summary>
    Private Sub Detail_143_Abmessungen()
        Detail_143_Abmessungen_Fehler = False
        Try

            Dim Seitenmass As Double
            ' The side margin is three times the total thickness of layers 4 to 7, but at least
            ' 1.0. For example, 0.05 + 0.10 + 0.20 + 0.10 = 0.45 gives 1.35, while a total of 0.30
            ' gives 0.9, so the margin becomes 1.0.
            If (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) + CSng(Dicke_Material_7.Text)) * 3 > 1 Then
                Seitenmass = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) + CSng(Dicke_Material_7.Text)) * 3
            Else
                Seitenmass = 1.0
            End If

            ' ReDim without Preserve discards the previous points. Indices 37 to 39 and 46 to 99
            ' are never set and stay Nothing.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)

            ' Top edge of the upper wall at y = Seitenmass, with three strips running left from x
            ' = 0: layer 1, layer 2 and layer 1 again.
            Punkt(1) = New Vector2(0.0, Seitenmass)
            Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), Seitenmass)
            Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Seitenmass)
            ' The outermost strip reuses the layer 1 thickness, so both outer strips of the upper
            ' wall are equally thick.
            Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), Seitenmass)

            ' Bottom edge of the same strips, at the underside of layers 4 and 5, so the wall
            ' reaches down through that floor band.
            Punkt(5) = New Vector2(0.0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
            Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
            Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
            Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

            ' The slab top runs from Seitenmass beyond the wall's left face (Punkt 8) to x =
            ' Seitenmass right of x = 0.
            Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text) - Seitenmass, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
            Punkt(10) = New Vector2(Seitenmass, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

            ' Layer 6 hangs directly below that line across the full slab width.
            Punkt(11) = New Vector2(Punkt(9).x, Punkt(9).y - CSng(Dicke_Material_6.Text))
            Punkt(12) = New Vector2(Punkt(10).x, Punkt(10).y - CSng(Dicke_Material_6.Text))

            ' Points on y = -d4 and y = 0 split the floor band into a layer 4 part and a layer 5
            ' part. They also cut a 0.02 wide strip against each wall face, from Punkt 8 inward
            ' and from x = 0 outward.
            Punkt(13) = New Vector2(Punkt(9).x, -CSng(Dicke_Material_4.Text))
            Punkt(14) = New Vector2(Punkt(8).x - 0.02, -CSng(Dicke_Material_4.Text))
            Punkt(15) = New Vector2(Punkt(8).x, -CSng(Dicke_Material_4.Text))
            Punkt(16) = New Vector2(Punkt(8).x - 0.02, 0.0)
            Punkt(17) = New Vector2(Punkt(8).x, 0.0)
            Punkt(18) = New Vector2(Punkt(9).x, 0.0)
            Punkt(19) = New Vector2(Punkt(10).x, -CSng(Dicke_Material_4.Text))
            Punkt(20) = New Vector2(Punkt(5).x, -CSng(Dicke_Material_4.Text))
            Punkt(21) = New Vector2(Punkt(5).x + 0.02, -CSng(Dicke_Material_4.Text))
            Punkt(22) = New Vector2(Punkt(5).x, 0.0)
            Punkt(23) = New Vector2(Punkt(5).x + 0.02, 0.0)
            Punkt(24) = New Vector2(Seitenmass, 0.0)

            ' The lower wall is centred under the upper middle strip. With d1 = 0.015, d2 = 0.175
            ' and d3 = 0.24, Punkt 25 to 28 lie at x = -0.2375, -0.2225, 0.0175 and 0.0325. The
            ' centre of the d3 strip is then -0.1025, which equals -d1 - d2/2.
            Punkt(25) = New Vector2(Punkt(6).x - (CSng(Dicke_Material_2.Text) / 2) - (CSng(Dicke_Material_3.Text) / 2) - CSng(Dicke_Material_1.Text), Punkt(11).y)
            Punkt(26) = New Vector2(Punkt(25).x + CSng(Dicke_Material_1.Text), Punkt(11).y)
            Punkt(27) = New Vector2(Punkt(26).x + CSng(Dicke_Material_3.Text), Punkt(11).y)
            Punkt(28) = New Vector2(Punkt(27).x + CSng(Dicke_Material_1.Text), Punkt(11).y)

            ' The lower wall continues Seitenmass below the underside of layer 7.
            Punkt(29) = New Vector2(Punkt(25).x, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text) - Seitenmass)
            Punkt(30) = New Vector2(Punkt(26).x, Punkt(29).y)
            Punkt(31) = New Vector2(Punkt(27).x, Punkt(29).y)
            Punkt(32) = New Vector2(Punkt(28).x, Punkt(29).y)

            ' Underside of layer 7, split at both faces of the lower wall into a left and a right
            ' part.
            Punkt(33) = New Vector2(Punkt(11).x, Punkt(11).y - CSng(Dicke_Material_7.Text))
            Punkt(34) = New Vector2(Punkt(25).x, Punkt(11).y - CSng(Dicke_Material_7.Text))
            Punkt(35) = New Vector2(Punkt(28).x, Punkt(11).y - CSng(Dicke_Material_7.Text))
            Punkt(36) = New Vector2(Punkt(12).x, Punkt(11).y - CSng(Dicke_Material_7.Text))


            ' The U-value section runs vertically at x = Seitenmass/2, from the floor surface to
            ' the underside of layer 7, through the undisturbed buildup on the right.
            Punkt(40) = New Vector2(Seitenmass / 2, Punkt(24).y)
            Punkt(41) = New Vector2(Seitenmass / 2, Punkt(36).y)

            ' Label anchors: two above and two below the slab, on the right (x near Seitenmass/2)
            ' and on the left (mirrored from the left wall face).
            Punkt(42) = New Vector2(Seitenmass / 2 - 0.1, Seitenmass / 2)
            Punkt(43) = New Vector2(Seitenmass / 2 - 0.1, Punkt(28).y - Seitenmass / 2)
            Punkt(44) = New Vector2(Punkt(17).x - Seitenmass / 2 - 0.1, Seitenmass / 2)
            Punkt(45) = New Vector2(Punkt(17).x - Seitenmass / 2 - 0.1, Punkt(28).y - Seitenmass / 2)

            ' Title anchor, 0.3 above the top-left corner of the upper wall.
            Punkt(100) = New Vector2(Punkt(4).x, Punkt(4).y + 0.3)

            ' Slab length between the lower ends of layer 6. This value is handed to the U-value
            ' section in Detail_143_Bauen.
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(11), Punkt(12))


        Catch ex As Exception
            ' Any non-numeric thickness text makes CSng throw and lands here. The message is shown
            ' and the flag tells the caller to abort.
            MsgBox(ex.Message & "/" & ex.StackTrace)
            Detail_143_Abmessungen_Fehler = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds the detail 143 model in a new PsiTherm view, using the points just computed, then
    ''' hands the view to the application and closes this form.
    ''' </summary>
    Private Sub Detail_143_Bauen()
        Try
            ' The calculation type comes from the item data of the selected entry, not from its
            ' index. It decides the calculation type and whether dimensions are added.
            Dim Art As Integer = VB6.GetItemData(Auswahl_Berechungsart,
                Auswahl_Berechungsart.SelectedIndex)

            Detail_143_Abmessungen()
            ' Stops here so that no view is created from a Punkt array that was only partly
            ' filled.
            If Detail_143_Abmessungen_Fehler Then Exit Sub

            Dim v As IView = Application.ActiveView

            Dim ThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(v, 20)
            ' Without a view nothing can be added, so the form stays open.
            If ThermView Is Nothing Then Exit Sub

            Dim Poly As Poly2

            ' Each area is a quadrilateral whose four points go around its outline. Upper wall,
            ' left to right: layer 1, layer 2 (dense mesh), layer 1.
            Poly = New Poly2
            Poly.AddPoint(Punkt(1))
            Poly.AddPoint(Punkt(2))
            Poly.AddPoint(Punkt(6))
            Poly.AddPoint(Punkt(5))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(1).AecMaterial, False, eMeshDensity.DefaultDensity, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(2))
            Poly.AddPoint(Punkt(3))
            Poly.AddPoint(Punkt(7))
            Poly.AddPoint(Punkt(6))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(2).AecMaterial, False, eMeshDensity.DenseDensity, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(3))
            Poly.AddPoint(Punkt(4))
            Poly.AddPoint(Punkt(8))
            Poly.AddPoint(Punkt(7))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(1).AecMaterial, False, eMeshDensity.DefaultDensity, False)

            ' Slab of layer 6 across the full width, meshed densely.
            Poly = New Poly2
            Poly.AddPoint(Punkt(9))
            Poly.AddPoint(Punkt(10))
            Poly.AddPoint(Punkt(12))
            Poly.AddPoint(Punkt(11))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(6).AecMaterial, False, eMeshDensity.DenseDensity, False)

            ' Lower wall: two layer 1 strips around the denser layer 3 core.
            Poly = New Poly2
            Poly.AddPoint(Punkt(27))
            Poly.AddPoint(Punkt(28))
            Poly.AddPoint(Punkt(32))
            Poly.AddPoint(Punkt(31))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(1).AecMaterial, False, eMeshDensity.DefaultDensity, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(27))
            Poly.AddPoint(Punkt(26))
            Poly.AddPoint(Punkt(30))
            Poly.AddPoint(Punkt(31))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(3).AecMaterial, False, eMeshDensity.DenseDensity, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(25))
            Poly.AddPoint(Punkt(26))
            Poly.AddPoint(Punkt(30))
            Poly.AddPoint(Punkt(29))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(1).AecMaterial, False, eMeshDensity.DefaultDensity, False)

            ' The two 0.02 strips against the wall faces get material 5, which makes them
            ' continuous with the layer 5 band beneath.
            Poly = New Poly2
            Poly.AddPoint(Punkt(14))
            Poly.AddPoint(Punkt(15))
            Poly.AddPoint(Punkt(17))
            Poly.AddPoint(Punkt(16))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(5).AecMaterial, False, eMeshDensity.DefaultDensity, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(20))
            Poly.AddPoint(Punkt(21))
            Poly.AddPoint(Punkt(23))
            Poly.AddPoint(Punkt(22))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(5).AecMaterial, False, eMeshDensity.DefaultDensity, False)

            ' Layer 5 band left and right of the wall, between y = -(d4+d5) and y = -d4.
            Poly = New Poly2
            Poly.AddPoint(Punkt(9))
            Poly.AddPoint(Punkt(8))
            Poly.AddPoint(Punkt(15))
            Poly.AddPoint(Punkt(13))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(5).AecMaterial, False, eMeshDensity.MeshDensity1, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(5))
            Poly.AddPoint(Punkt(10))
            Poly.AddPoint(Punkt(19))
            Poly.AddPoint(Punkt(20))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(5).AecMaterial, False, eMeshDensity.MeshDensity1, False)

            ' Layer 4 fills the rest of the floor band up to y = 0, ending at the 0.02 strips.
            Poly = New Poly2
            Poly.AddPoint(Punkt(13))
            Poly.AddPoint(Punkt(14))
            Poly.AddPoint(Punkt(16))
            Poly.AddPoint(Punkt(18))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(4).AecMaterial, False, eMeshDensity.MeshDensity1, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(21))
            Poly.AddPoint(Punkt(19))
            Poly.AddPoint(Punkt(24))
            Poly.AddPoint(Punkt(23))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(4).AecMaterial, False, eMeshDensity.MeshDensity1, False)

            ' Layer 7 under the slab, on both sides of the lower wall.
            Poly = New Poly2
            Poly.AddPoint(Punkt(11))
            Poly.AddPoint(Punkt(25))
            Poly.AddPoint(Punkt(34))
            Poly.AddPoint(Punkt(33))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(7).AecMaterial, False, eMeshDensity.MeshDensity1, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(12))
            Poly.AddPoint(Punkt(28))
            Poly.AddPoint(Punkt(35))
            Poly.AddPoint(Punkt(36))
            ThermView.CreateHeatArea(Poly, Auswahl_Material(7).AecMaterial, False, eMeshDensity.MeshDensity1, False)


            'Randbedingung halbieren
            Poly = New Poly2
            ' Punkt 4 and Punkt 17 share the same x, so this boundary runs down the left face of
            ' the upper wall to the floor surface. Boundary set 2 is used on wall faces and set 3
            ' on the horizontal surfaces.
            Poly.AddPoint(Punkt(4))
            Poly.AddPoint(Punkt(17))
            ThermView.CreateHeatBoundary(BoundaryType.inside, Poly,
                                         RB_Innen_2_Farbe,
                                         RB_Innen_2_Text,
                                         RB_Innen_2_Psi_Temp,
                                         RB_Innen_2_Psi_Rs,
                                         RB_Innen_2_f_Temp,
                                         RB_Innen_2_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(17))
            Poly.AddPoint(Punkt(18))
            ThermView.CreateHeatBoundary(BoundaryType.inside, Poly,
                                         RB_Innen_3_Farbe,
                                         RB_Innen_3_Text,
                                         RB_Innen_3_Psi_Temp,
                                         RB_Innen_3_Psi_Rs,
                                         RB_Innen_3_f_Temp,
                                         RB_Innen_3_f_Rs)

            'andere Seite
            Poly = New Poly2
            ' The mirror pair on the right: the wall face at x = 0, then the floor surface out to
            ' Seitenmass.
            Poly.AddPoint(Punkt(1))
            Poly.AddPoint(Punkt(22))
            ThermView.CreateHeatBoundary(BoundaryType.inside, Poly,
                                         RB_Innen_2_Farbe,
                                         RB_Innen_2_Text,
                                         RB_Innen_2_Psi_Temp,
                                         RB_Innen_2_Psi_Rs,
                                         RB_Innen_2_f_Temp,
                                         RB_Innen_2_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(22))
            Poly.AddPoint(Punkt(24))
            ThermView.CreateHeatBoundary(BoundaryType.inside, Poly,
                                         RB_Innen_3_Farbe,
                                         RB_Innen_3_Text,
                                         RB_Innen_3_Psi_Temp,
                                         RB_Innen_3_Psi_Rs,
                                         RB_Innen_3_f_Temp,
                                         RB_Innen_3_f_Rs)

            ' The unheated side follows the same split: set 3 on the underside of layer 7 and set
            ' 2 down the faces of the lower wall, on both sides.
            Poly = New Poly2
            Poly.AddPoint(Punkt(33))
            Poly.AddPoint(Punkt(34))
            ThermView.CreateHeatBoundary(BoundaryType.Unheated, Poly,
                                         RB_Unbeheizt_3_Farbe,
                                         RB_Unbeheizt_3_Text,
                                         RB_Unbeheizt_3_Psi_Temp,
                                         RB_Unbeheizt_3_Psi_Rs,
                                         RB_Unbeheizt_3_f_Temp,
                                         RB_Unbeheizt_3_f_Rs)


            Poly = New Poly2
            Poly.AddPoint(Punkt(34))
            Poly.AddPoint(Punkt(29))
            ThermView.CreateHeatBoundary(BoundaryType.Unheated, Poly,
                                         RB_Unbeheizt_2_Farbe,
                                         RB_Unbeheizt_2_Text,
                                         RB_Unbeheizt_2_Psi_Temp,
                                         RB_Unbeheizt_2_Psi_Rs,
                                         RB_Unbeheizt_2_f_Temp,
                                         RB_Unbeheizt_2_f_Rs)


            Poly = New Poly2
            Poly.AddPoint(Punkt(36))
            Poly.AddPoint(Punkt(35))
            ThermView.CreateHeatBoundary(BoundaryType.Unheated, Poly,
                                         RB_Unbeheizt_3_Farbe,
                                         RB_Unbeheizt_3_Text,
                                         RB_Unbeheizt_3_Psi_Temp,
                                         RB_Unbeheizt_3_Psi_Rs,
                                         RB_Unbeheizt_3_f_Temp,
                                         RB_Unbeheizt_3_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(35))
            Poly.AddPoint(Punkt(32))
            ThermView.CreateHeatBoundary(BoundaryType.Unheated, Poly,
                                         RB_Unbeheizt_2_Farbe,
                                         RB_Unbeheizt_2_Text,
                                         RB_Unbeheizt_2_Psi_Temp,
                                         RB_Unbeheizt_2_Psi_Rs,
                                         RB_Unbeheizt_2_f_Temp,
                                         RB_Unbeheizt_2_f_Rs)

            ' The section's end points lie on the floor surface and on the underside of layer 7
            ' (see Punkt 40 and 41).
            Dim PointU1 As Vector2 = Punkt(40)
            Dim PointU2 As Vector2 = Punkt(41)

            'U-Wert Gitter
            ThermView.CreateUValueSection(PointU1, PointU2, "U1", Wirkungslaenge(1), 0.6)

            ' Art values other than 0, 1 and 2 leave the view's default calculation type
            ' unchanged.
            Select Case Art
                Case 0, 1
                    ThermView.CalculationType = eCalculationType.psiType
                Case 2
                    ThermView.CalculationType = eCalculationType.fType
                    'fRsi
            End Select

            ' Only the psi types get a dimension along the slab's underside, offset by 0.3.
            Select Case Art
                Case 0, 1
                    Masskette_einfuegen(ThermView, Punkt(11), Punkt(12), 0.3)
            End Select

            ' Heated is labelled above the slab and unheated below it, on both sides.
            Text_einfuegen(ThermView, Punkt(42), My.Resources.Text_Beheizt)
            Text_einfuegen(ThermView, Punkt(43), My.Resources.Text_Unbeheizt)
            Text_einfuegen(ThermView, Punkt(44), My.Resources.Text_Beheizt)
            Text_einfuegen(ThermView, Punkt(45), My.Resources.Text_Unbeheizt)

            Text_einfuegen(ThermView, Punkt(100), My.Resources.Name_Auswahl_143, HAlignment.Left)

            ' Hatching goes on the regions built from materials 5 and 7. These are the two layer 5
            ' blocks, the two 0.02 strips and the two layer 7 blocks.
            Daemmung_einfuegen(ThermView, Punkt(9), Punkt(8), Punkt(13))
            Daemmung_einfuegen(ThermView, Punkt(5), Punkt(10), Punkt(20))
            Daemmung_einfuegen(ThermView, Punkt(15), Punkt(17), Punkt(14))
            Daemmung_einfuegen(ThermView, Punkt(22), Punkt(20), Punkt(23))
            Daemmung_einfuegen(ThermView, Punkt(33), Punkt(34), Punkt(11))
            Daemmung_einfuegen(ThermView, Punkt(35), Punkt(36), Punkt(12))

            ' The view is zoomed and activated before the form closes, so the model is visible
            ' once the dialog is gone.
            ThermView.ZoomAll()
            Application.OnMdiChildActivate(ThermView.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

#Region "Detail 144"

    Private Sub Detail_144_Setzen()
        Vorlage_Vorschau(144)
    End Sub

    Private Sub Detail_144_Vorschau()
        ' The path is written with backslashes and then converted to the platform's directory
        ' separator, so the same literal resolves on systems that use '/'.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath &
    "\PlugIns\C1Assistent\Bild_144.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_144_Abmessungen()
    End Sub

    Private Sub Detail_144_Bauen()
        ' Unlike Detail_143_Bauen, this routine has no Try block, so exceptions from it reach the
        ' caller.
        Dim Art As Integer = VB6.GetItemData(Auswahl_Berechungsart,
            Auswahl_Berechungsart.SelectedIndex)

        Detail_144_Abmessungen()

        Dim v As IView = Application.ActiveView

        Dim ThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(v, 20)
        If ThermView Is Nothing Then Exit Sub

        ThermView.ZoomAll()
        Application.OnMdiChildActivate(ThermView.ParentView)
        Me.Close()
    End Sub
#End Region

#Region "Detail 101004"

    Private Sub Detail_101004_Setzen()
        Dim Materialanzahl As Integer
        Dim Material(10) As IAECMaterial

        ' Materialanzahl drives the number of enabled material and thickness controls, and also
        ' the bound of the selector loop below.
        Berechungsart_Setzen(2, False, False, False, True, False, False)
        Materialanzahl = 5

        Materialauswahl_aktivieren(Materialanzahl)
        Materialdicke_aktivieren(Materialanzahl)

        ' Index 0 of Material is left unused to match the 1-based numbering of Auswahl_Material.
        ' Entries 6 to 10 stay Nothing.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        For i As Integer = 1 To Materialanzahl
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In each of these calls the first value lies between the second and the third.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.20)
        Materialdicke_3_setzen(0.18, 0.10, 0.30)
        Materialdicke_4_setzen(0.175, 0.10, 0.60)
        Materialdicke_5_setzen(0.10, 0.05, 0.30)

        Vorlage_Vorschau(101004)
    End Sub

    Private Sub Detail_101004_Vorschau()
        ' Loads the preview image from the plug-in folder under the application directory, with
        ' the same separator conversion as for detail 144.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath &
                                                   "\PlugIns\C1Assistent\Bild_101004.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
