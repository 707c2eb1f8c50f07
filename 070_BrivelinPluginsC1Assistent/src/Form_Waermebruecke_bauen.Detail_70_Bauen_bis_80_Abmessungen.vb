' Builds thermal-bridge detail templates in a new PsiTherm view. For each template number, the
' Setzen method prepares the form's material selectors, thickness fields and preview. The
' Abmessungen method turns the thickness text boxes into the shared Punkt coordinate array. The
' Bauen method first calls Abmessungen, then links those points into heat areas, boundaries,
' U-value sections, dimension chains, texts and insulation hatches, and finally closes the form.
' Templates 71 to 73 have empty Abmessungen methods, so their Bauen methods produce a view with no
' geometry.
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "globale Variablen"


#End Region

#Region "Detailvorlage 70 - AW-Anschlüsse mit Fenster, Vorsatzschale, Zweifachverglasung"
    Private Sub Detail_70_Bauen()
        ' The combo's item data, not its position, is compared against 0, 1 and 2 further down, so
        ' reordering the list entries does not change which calculation type is chosen.
        Dim Auswahl_Art_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' Must run before any Punkt access, because every polygon below reads points from the
        ' array this call fills.
        Detail_70_Abmessungen()

        Dim view = Application.ActiveView
        Dim psi_detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
        ' If no view is created, nothing is built and the form stays open.
        If psi_detail IsNot Nothing Then

            ' Each heat area is a closed outline of Punkt indices passed in order around its edge,
            ' paired with the material from one selector slot and a mesh density.
            Dim polygon1 As New Poly2()
            polygon1.AddPoint(Punkt(1))
            polygon1.AddPoint(Punkt(2))
            polygon1.AddPoint(Punkt(23))
            polygon1.AddPoint(Punkt(30))
            polygon1.AddPoint(Punkt(26))
            polygon1.AddPoint(Punkt(24))

            Dim Material_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            psi_detail.CreateHeatArea(polygon1, Material_1, False, eMeshDensity.[Default], False)

            ' Heizfläche 2
            Dim polygon2 As New Poly2()
            polygon2.AddPoint(Punkt(2))
            polygon2.AddPoint(Punkt(3))
            polygon2.AddPoint(Punkt(7))
            polygon2.AddPoint(Punkt(6))

            Dim Material_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            psi_detail.CreateHeatArea(polygon2, Material_2, False, eMeshDensity.Fine, False)

            ' Heizfläche 3
            Dim polygon3 As New Poly2()
            polygon3.AddPoint(Punkt(3))
            polygon3.AddPoint(Punkt(4))
            polygon3.AddPoint(Punkt(18))
            polygon3.AddPoint(Punkt(19))

            Dim Material_3 As IAECMaterial = Auswahl_Material(3).AecMaterial
            psi_detail.CreateHeatArea(polygon3, Material_3, False, eMeshDensity.[Default], False)

            ' Heizfläche 4
            Dim polygon4 As New Poly2()
            polygon4.AddPoint(Punkt(7))
            polygon4.AddPoint(Punkt(10))
            polygon4.AddPoint(Punkt(13))
            polygon4.AddPoint(Punkt(12))

            ' Reuses selector slot 2, the same material as area 2, but meshes it coarser.
            Dim Material_4 As IAECMaterial = Auswahl_Material(2).AecMaterial
            psi_detail.CreateHeatArea(polygon4, Material_4, False, eMeshDensity.Coarse, False)

            ' Heizfläche 5
            Dim polygon5 As New Poly2()
            polygon5.AddPoint(Punkt(9))
            polygon5.AddPoint(Punkt(10))
            polygon5.AddPoint(Punkt(13))
            polygon5.AddPoint(Punkt(14))

            Dim Material_5 As IAECMaterial = Auswahl_Material(5).AecMaterial
            psi_detail.CreateHeatArea(polygon5, Material_5, False, eMeshDensity.Coarse, False)

            ' Heizfläche 6
            Dim polygon6 As New Poly2()
            polygon6.AddPoint(Punkt(9))
            polygon6.AddPoint(Punkt(14))
            polygon6.AddPoint(Punkt(33))
            polygon6.AddPoint(Punkt(34))

            Dim Material_6 As IAECMaterial = Auswahl_Material(6).AecMaterial
            psi_detail.CreateHeatArea(polygon6, Material_6, False, eMeshDensity.Fine, False)

            ' Heizfläche 7
            Dim polygon7 As New Poly2()
            polygon7.AddPoint(Punkt(19))
            polygon7.AddPoint(Punkt(12))
            polygon7.AddPoint(Punkt(16))
            polygon7.AddPoint(Punkt(23))
            polygon7.AddPoint(Punkt(29))
            polygon7.AddPoint(Punkt(25))
            polygon7.AddPoint(Punkt(22))
            polygon7.AddPoint(Punkt(15))
            polygon7.AddPoint(Punkt(21))
            polygon7.AddPoint(Punkt(20))

            ' Area 7 shares the points 20, 21, 15, 22, 25 and 29 with area 8, so when area 8
            ' exists the two fit edge to edge.
            Dim Material_7 As IAECMaterial = Auswahl_Material(5).AecMaterial
            psi_detail.CreateHeatArea(polygon7, Material_7, False, eMeshDensity.Coarse, False)

            ' Heizfläche 8
            If CSng(Wert_Rollladennische.Text) <= 1 Then
                Dim polygon8 As New Poly2()
                polygon8.AddPoint(Punkt(20))
                polygon8.AddPoint(Punkt(21))
                polygon8.AddPoint(Punkt(15))
                polygon8.AddPoint(Punkt(22))
                polygon8.AddPoint(Punkt(25))
                polygon8.AddPoint(Punkt(29))

                Dim Material_8 As IAECMaterial = Auswahl_Material(8).AecMaterial
                psi_detail.CreateHeatArea(polygon8, Material_8, False, eMeshDensity.Coarse, False)
            End If

            ' --- Heizfläche 9
            Dim polygon9 As New Poly2()
            polygon9.AddPoint(Punkt(35))
            polygon9.AddPoint(Punkt(36))
            polygon9.AddPoint(Punkt(38))
            polygon9.AddPoint(Punkt(37))

            Dim Material_9 As IAECMaterial = Auswahl_Material(5).AecMaterial
            psi_detail.CreateHeatArea(polygon9, Material_9, False, eMeshDensity.[Default], False)

            ' --- Heizfläche 10
            Dim polygon10 As New Poly2()
            polygon10.AddPoint(Punkt(5))
            polygon10.AddPoint(Punkt(34))
            polygon10.AddPoint(Punkt(39))
            polygon10.AddPoint(Punkt(37))

            Dim Material_10 As IAECMaterial = Auswahl_Material(5).AecMaterial
            psi_detail.CreateHeatArea(polygon10, Material_10, False, eMeshDensity.Coarse, False)

            ' --- Heizfläche 11
            Dim polygon11 As New Poly2()
            polygon11.AddPoint(Punkt(36))
            polygon11.AddPoint(Punkt(38))
            polygon11.AddPoint(Punkt(39))
            polygon11.AddPoint(Punkt(40))

            Dim Material_11 As IAECMaterial = Auswahl_Material(4).AecMaterial
            psi_detail.CreateHeatArea(polygon11, Material_11, False, eMeshDensity.Coarse, False)


            ' -------- Glas
            Dim polygon12 As New Poly2()
            polygon12.AddPoint(Punkt(29))
            polygon12.AddPoint(Punkt(30))
            polygon12.AddPoint(Punkt(32))
            polygon12.AddPoint(Punkt(31))

            Dim Material_12 As IAECMaterial = Auswahl_Material(7).AecMaterial
            ' The glass area differs from the others only in its final argument, which is True
            ' here and False for every other heat area.
            psi_detail.CreateHeatArea(polygon12, Material_12, False, eMeshDensity.Coarse, True)


            ' -------- Wärmedurchgangsrandbedingung RB_1 Raum - Raumluft
            Dim polygon13 As New Poly2()
            ' Same test as for area 8. When that area is absent, the boundary follows the niche
            ' outline through points 20, 21, 15, 22 and 25, so the region is bordered by air
            ' rather than by solid material.
            If CSng(Wert_Rollladennische.Text) <= 1 Then
                polygon13.AddPoint(Punkt(4))
                polygon13.AddPoint(Punkt(18))
                polygon13.AddPoint(Punkt(29))
                polygon13.AddPoint(Punkt(31))
            Else
                polygon13.AddPoint(Punkt(4))
                polygon13.AddPoint(Punkt(18))
                polygon13.AddPoint(Punkt(20))
                polygon13.AddPoint(Punkt(21))
                polygon13.AddPoint(Punkt(15))
                polygon13.AddPoint(Punkt(22))
                polygon13.AddPoint(Punkt(25))
                polygon13.AddPoint(Punkt(31))
            End If

            ' Boundary polylines are open point sequences, not closed areas; this one takes the
            ' outside parameter set RB_Aussen_1.
            psi_detail.CreateHeatBoundary(BoundaryType.outside, polygon13, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim polygon14 As New Poly2()
            polygon14.AddPoint(Punkt(1))
            polygon14.AddPoint(Punkt(35))
            polygon14.AddPoint(Punkt(40))

            ' Both inside boundaries, this one and polygon15, use the identical RB_Innen_2
            ' parameter set, so they appear as one boundary condition split over two edges.
            psi_detail.CreateHeatBoundary(BoundaryType.inside, polygon14, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim polygon15 As New Poly2()
            polygon15.AddPoint(Punkt(33))
            polygon15.AddPoint(Punkt(17))
            polygon15.AddPoint(Punkt(24))
            polygon15.AddPoint(Punkt(26))
            polygon15.AddPoint(Punkt(32))

            psi_detail.CreateHeatBoundary(BoundaryType.inside, polygon15, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim P1 = Punkt(41)
            Dim P2 = Punkt(42)
            Dim psi_u1 As String = "U1"
            ' Each U-value section spans two points and takes its length from Wirkungslaenge; U1
            ' uses entry 1 and U2 uses entry 2.
            psi_detail.CreateUValueSection(P1, P2, psi_u1, Wirkungslaenge(1), 1)


            Dim P3 = Punkt(43)
            Dim P4 = Punkt(44)
            Dim psi_u2 As String = "U2"
            psi_detail.CreateUValueSection(P3, P4, psi_u2, Wirkungslaenge(2), 1)

            ' Berechungsart = Insulated 
            If Auswahl_Art_Berechnung = 0 Then
                psi_detail.CalculationType = eCalculationType.Insulated
            End If

            ' Berechungsart = Insulated 
            If Auswahl_Art_Berechnung = 1 Then
                psi_detail.CalculationType = eCalculationType.Insulated
            End If

            ' Berechungsart = ExtendedReference 
            If Auswahl_Art_Berechnung = 2 Then
                psi_detail.CalculationType = eCalculationType.ExtendedReference
            End If

            ' Two chains with the same -0.2 offset; they are labelled separately as AAW and AW.
            Masskette_einfuegen(psi_detail, Punkt(50), Punkt(51), -0.2, "AAW")
            Masskette_einfuegen(psi_detail, Punkt(52), Punkt(53), -0.2, "AW")
            Text_einfuegen(psi_detail, Punkt(54), My.Resources.Text_Beheizt)
            Text_einfuegen(psi_detail, Punkt(55), My.Resources.Text_Beheizt)
            ' Punkt(100) anchors the template name, right-aligned through HAlignment.Far.
            Text_einfuegen(psi_detail, Punkt(100), My.Resources.Name_Auswahl_70, CyGUI.Drawing.HAlignment.Far)

            ' Dämmbereich
            Daemmung_einfuegen(psi_detail, Punkt(35), Punkt(37), Punkt(36))
            Daemmung_einfuegen(psi_detail, Punkt(5), Punkt(34), Punkt(37))

            Daemmung_einfuegen(psi_detail, Punkt(9), Punkt(14), Punkt(10))
            Daemmung_einfuegen(psi_detail, Punkt(19), Punkt(12), Punkt(20))
            Daemmung_einfuegen(psi_detail, Punkt(21), Punkt(15), Punkt(45))
            Daemmung_einfuegen(psi_detail, Punkt(23), Punkt(16), Punkt(46))
            Daemmung_einfuegen(psi_detail, Punkt(22), Punkt(25), Punkt(29))

            ' The form is closed last, because the steps above still read its controls and point
            ' arrays.
            psi_detail.ZoomAll()
            Application.OnMdiChildActivate(psi_detail.ParentView)
            Me.Close()
        End If


    End Sub

#End Region

#Region "Detailvorlage 71 - AW-Anschlüsse mit Fenster, Rollladenbeton - UC"
    ''' <summary>
    ''' Unlike template 80, no materials or thicknesses are configured; only the preview is set.
    ''' </summary>
    Private Sub Detail_71_Setzen()
        Vorlage_Vorschau(71)
    End Sub

    Private Sub Detail_71_Vorschau()
        ' The path is written with backslashes and converted to the platform separator, so the
        ' same literal works on every OS. Image.FromFile throws if the file is absent.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_71.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_71_Abmessungen()

    End Sub

    ''' <summary>
    ''' With Detail_71_Abmessungen empty, this only creates the view, zooms and closes the form.
    ''' </summary>
    Private Sub Detail_71_Bauen()
        Dim Auswahl_Art_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_71_Abmessungen()

        Dim view = Application.ActiveView
        Dim psi_detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

        If psi_detail IsNot Nothing Then

            psi_detail.ZoomAll()
            Application.OnMdiChildActivate(psi_detail.ParentView)
            Me.Close()
        End If


    End Sub

#End Region

#Region "Detailvorlage 72 - AW-Anschluss mit Fenster, Holzrahmen - UC Türsturzdämmung"
    Private Sub Detail_72_Setzen()
        Vorlage_Vorschau(72)
    End Sub

    Private Sub Detail_72_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_72.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_72_Abmessungen()

    End Sub

    ''' <summary>
    ''' Same flow as template 71, producing an empty view.
    ''' </summary>
    Private Sub Detail_72_Bauen()
        Dim Auswahl_Art_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_72_Abmessungen()

        Dim view = Application.ActiveView
        Dim psi_detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

        If psi_detail IsNot Nothing Then

            psi_detail.ZoomAll()
            Application.OnMdiChildActivate(psi_detail.ParentView)
            Me.Close()
        End If

    End Sub

#End Region

#Region "Detailvorlage 73 - AW-Anschluss mit Fenster, Holzrahmen - AA Türsturzdämmung"
    Private Sub Detail_73_Setzen()
        Vorlage_Vorschau(73)
    End Sub

    Private Sub Detail_73_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_73.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_73_Abmessungen()

    End Sub

    ''' <summary>
    ''' Same flow as template 71, producing an empty view.
    ''' </summary>
    Private Sub Detail_73_Bauen()
        Dim Auswahl_Art_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_73_Abmessungen()

        Dim view = Application.ActiveView
        Dim psi_detail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

        If psi_detail IsNot Nothing Then

            psi_detail.ZoomAll()
            Application.OnMdiChildActivate(psi_detail.ParentView)
            Me.Close()
        End If

    End Sub

#End Region


#Region "Detailvorlage 80 - AW-Anschlüsse - Fenster Sturz"
    Private Sub Detail_80_Setzen()
        ' Sized 0..10, but only slots 1 to 6 are filled below; slot 0 stays unused.
        Dim Material(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        ' One count drives both control activation and the init loop, so raising it also requires
        ' filling the matching Material entry. Slots 4 and 6 both receive plaster.
        Dim Anzahl_Materialien As Integer = 6
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        For i As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In each call the first value lies between the next two. For example, 0.18 lies between
        ' 0.14 and 0.3 for slot 3, which alone passes two extra arguments.
        Materialdicke_1_setzen(0.05, 0.03, 0.1)
        Materialdicke_2_setzen(0.03, 0.03, 0.1)
        Materialdicke_3_setzen(0.18, 0.14, 0.3, 2, 0.01)
        Materialdicke_4_setzen(0.01, 0.005, 0.03)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.005, 0.03)

        Vorlage_Vorschau(80)
    End Sub

    Private Sub Detail_80_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_80.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_80_Abmessungen()
        Dim Hoehe_Fenster As Double

        ' The window height is three times the wall thickness (layers 4, 5 and 6), but at least 1.
        ' Defaults: (0.01 + 0.3 + 0.015) * 3 = 0.975, so 1 is used. With 0.36 masonry the sum is
        ' 0.385 and the height is 1.155.
        If (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text)) * 3 > 1 Then
            Hoehe_Fenster = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text)) * 3
        Else
            Hoehe_Fenster = 1
        End If

        ' ReDim discards every earlier point. Only indices 1 to 5, 50 to 55 and 100 are set here.
        ' Wirkungslaenge is resized to entries 0 to 2 but not filled.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        ' The x value is the negative wall thickness and the y value lies below all four layers
        ' and the window height. Defaults: x = -0.325 and y = -(0.05 + 0.03 + 0.18 + 0.01) - 1 =
        ' -1.27.
        Punkt(1) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - Hoehe_Fenster)
        ' Same x as Punkt(1); y is just under layers 1 and 2, which gives -0.08 with defaults.
        Punkt(2) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        ' The top of the left edge sits at +Hoehe_Fenster, so the detail extends the window height
        ' both above and below the layer stack.
        Punkt(3) = New Vector2(-CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text), Hoehe_Fenster)
        ' The y value lies half a window height below layers 1 to 3. Defaults: -0.26 - 0.5 =
        ' -0.76.
        Punkt(4) = New Vector2(0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - (Hoehe_Fenster / 2))
        Punkt(5) = New Vector2(0, Hoehe_Fenster)

        ' Maßlinien
        Punkt(50) = New Vector2(Punkt(1).x, Punkt(1).y)
        Punkt(51) = New Vector2(Punkt(1).x, Punkt(2).y)
        Punkt(52) = New Vector2(Punkt(1).x, Punkt(2).y)
        Punkt(53) = New Vector2(Punkt(1).x, Punkt(3).y)

        ' Texte
        Punkt(54) = New Vector2(Hoehe_Fenster / 2, Hoehe_Fenster / 2)
        Punkt(55) = New Vector2(Hoehe_Fenster / 2, Punkt(4).y)

        ' Namen und Ergebnisse
        Punkt(100) = New Vector2(Punkt(5).x, Punkt(5).y + 0.3)
    End Sub

#End Region

End Class
