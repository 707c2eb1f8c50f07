' Builds a two-dimensional thermal-bridge model and writes it into a new PsiTherm view: a
' horizontal slab runs right from x = 0, layered walls sit at negative x above and below it, and
' air lies outside. Detail_1010071_Setzen fills nine material selectors and their thickness fields
' and shows a preview. Detail_1010071_Abmessungen turns the thickness fields into corner points in
' the shared Punkt array and effective lengths in Wirkungslaenge. Detail_101007_Bauen reads those
' arrays, the material selectors, the boundary fields and the calculation-type list to create
' areas, boundaries, U-value sections, dimension chains and texts. Point indices are the only link
' between the dimensioning and the building steps, so renumbering points on one side breaks the
' other.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Allgemein"

    ''' <summary>
    ''' Fills the new view in a fixed order: geometry, materials, areas, boundaries, U-value
    ''' sections, calculation type, dimension chains, texts and optional labels, then shows the view
    ''' and closes the form. An exception from any step is caught at the end and shown in a message
    ''' box; whatever was already added stays in the view, and the form stays open.
    ''' </summary>
    Private Sub Detail_101007_Bauen()

        Try

            ' Uses the item data of the selected entry, not its position in the list: 0 and 1 give
            ' a T2D calculation with dimension chains, 2 gives Psi.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before anything below, because every polygon, boundary, section and text
            ' position is read from the shared Punkt and Wirkungslaenge arrays.
            Detail_101007_Abmessungen()

            Dim View As CyCore.IView = CyCore.Application.ActiveView
            Dim neueWaermebrueckenView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

            ' Without a view the method returns quietly, with no message, and the form stays open.
            If IsNothing(neueWaermebrueckenView) Then
                Exit Sub
            End If

            ' Materialien
            Dim Luft As IAECMaterial = Auswahl_Material(1).AecMaterial

            ' Selector 2 feeds three variables, so Estrich, Beton and Betondecke always hold one
            ' and the same material; changing selector 2 changes every area that uses any of them.
            Dim Estrich As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Beton As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Betondecke As IAECMaterial = Auswahl_Material(2).AecMaterial

            Dim Daemmung As IAECMaterial = Auswahl_Material(3).AecMaterial

            ' Selectors 4 to 9 each feed one variable; selector 0 is read only further down, for
            ' the air region.
            Dim Beton_Rechteck As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Beton_Stahl_Sonder As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Beton_Rechteck_oben As IAECMaterial = Auswahl_Material(6).AecMaterial

            Dim Putz As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Mauer As IAECMaterial = Auswahl_Material(8).AecMaterial

            Dim Mauer_Putz As IAECMaterial = Auswahl_Material(9).AecMaterial

            ' Estrich
            Dim MyEstrich As New Poly2
            ' Each area is a quadrilateral whose corners are given in order around its outline
            ' (here 5, 6, 9, 3); changing that order can make the edges cross.
            MyEstrich.AddPoint(Punkt(5))
            MyEstrich.AddPoint(Punkt(6))
            MyEstrich.AddPoint(Punkt(9))
            MyEstrich.AddPoint(Punkt(3))
            neueWaermebrueckenView.CreateHeatArea(MyEstrich, Luft, False, eMeshDensity.Medium, False)

            ' Beton-Estrich
            Dim MyBeton_Estrich As New Poly2
            ' Strip from x = 0 to 0.02 over the full slab depth; it borders the area above along x
            ' = 0.02.
            MyBeton_Estrich.AddPoint(Punkt(1))
            MyBeton_Estrich.AddPoint(Punkt(2))
            MyBeton_Estrich.AddPoint(Punkt(8))
            MyBeton_Estrich.AddPoint(Punkt(5))
            neueWaermebrueckenView.CreateHeatArea(MyBeton_Estrich, Estrich, False, eMeshDensity.Small, False)
            Daemmung_einfuegen(neueWaermebrueckenView, Punkt(1), Punkt(2), Punkt(5))

            ' Estrich-Rand
            Dim MyEstrich_Rand As New Poly2
            ' Lower slab band from x = 0.02 to Breite; its top edge Punkt(6)–Punkt(9) is the
            ' bottom edge of the first area.
            MyEstrich_Rand.AddPoint(Punkt(6))
            MyEstrich_Rand.AddPoint(Punkt(8))
            MyEstrich_Rand.AddPoint(Punkt(4))
            MyEstrich_Rand.AddPoint(Punkt(9))
            neueWaermebrueckenView.CreateHeatArea(MyEstrich_Rand, Beton, False, eMeshDensity.Medium, False)

            ' Daemmung
            Daemmung_einfuegen(neueWaermebrueckenView, Punkt(8), Punkt(4), Punkt(10))
            ' Both calls use the mid-depth points 7 and 10 of the lower slab band: one pairs them
            ' with the bottom edge, the other with the top edge.
            Daemmung_einfuegen(neueWaermebrueckenView, Punkt(7), Punkt(10), Punkt(9))

            ' Beton
            Dim MyBeton As New Poly2

            ' The wall layers sit left of x = 0 and run from the slab underside up to Hoehe.
            ' Neighbouring layers reuse each other's edge points, so their outlines share those
            ' edges exactly.
            MyBeton.AddPoint(Punkt(20))
            MyBeton.AddPoint(Punkt(21))
            MyBeton.AddPoint(Punkt(22))
            MyBeton.AddPoint(Punkt(23))

            neueWaermebrueckenView.CreateHeatArea(MyBeton, Beton_Rechteck, False, eMeshDensity.Small, False)

            ' Stahl
            Dim MyStahl As New Poly2

            MyStahl.AddPoint(Punkt(30))
            MyStahl.AddPoint(Punkt(31))
            MyStahl.AddPoint(Punkt(32))
            MyStahl.AddPoint(Punkt(33))

            neueWaermebrueckenView.CreateHeatArea(MyStahl, Beton_Stahl_Sonder, False, eMeshDensity.Large, False)

            ' Beton-Rand 
            Dim MyBeton_Rand As New Poly2

            MyBeton_Rand.AddPoint(Punkt(40))
            MyBeton_Rand.AddPoint(Punkt(41))
            MyBeton_Rand.AddPoint(Punkt(42))
            MyBeton_Rand.AddPoint(Punkt(43))

            neueWaermebrueckenView.CreateHeatArea(MyBeton_Rand, Beton_Rechteck_oben, False, eMeshDensity.Medium, False)

            Daemmung_einfuegen(neueWaermebrueckenView, Punkt(40), Punkt(43), Punkt(41))

            ' Putz
            Dim MyPutz As New Poly2

            MyPutz.AddPoint(Punkt(50))
            MyPutz.AddPoint(Punkt(51))
            MyPutz.AddPoint(Punkt(52))
            MyPutz.AddPoint(Punkt(53))

            neueWaermebrueckenView.CreateHeatArea(MyPutz, Putz, False, eMeshDensity.Small, False)

            ' Mauerwerk
            Dim MyMauer As New Poly2

            MyMauer.AddPoint(Punkt(100))
            MyMauer.AddPoint(Punkt(101))
            MyMauer.AddPoint(Punkt(102))
            MyMauer.AddPoint(Punkt(103))

            ' The band below the slab, one Daemmung_Dicke deep, is split into strips: MyMauer2,
            ' MyBeton2, MyBeton_Rand2, MyDachdeckung and this one. With the default thicknesses
            ' their edges lie at x = -0.3, -0.285, -0.215, -0.185 and -0.055, and the band ends at
            ' Breite 1.
            neueWaermebrueckenView.CreateHeatArea(MyMauer, Daemmung, False, eMeshDensity.Large, False)

            ' Mauerwerk
            Dim MyMauer2 As New Poly2

            MyMauer2.AddPoint(Punkt(140))
            MyMauer2.AddPoint(Punkt(141))
            MyMauer2.AddPoint(Punkt(142))
            MyMauer2.AddPoint(Punkt(143))

            neueWaermebrueckenView.CreateHeatArea(MyMauer2, Putz, False, eMeshDensity.Small, False)

            ' Beton
            Dim MyBeton2 As New Poly2

            MyBeton2.AddPoint(Punkt(130))
            MyBeton2.AddPoint(Punkt(131))
            MyBeton2.AddPoint(Punkt(132))
            MyBeton2.AddPoint(Punkt(133))

            neueWaermebrueckenView.CreateHeatArea(MyBeton2, Beton_Stahl_Sonder, False, eMeshDensity.Medium, False)

            ' Beton-Rand
            Dim MyBeton_Rand2 As New Poly2

            MyBeton_Rand2.AddPoint(Punkt(120))
            MyBeton_Rand2.AddPoint(Punkt(121))
            MyBeton_Rand2.AddPoint(Punkt(122))
            MyBeton_Rand2.AddPoint(Punkt(123))

            neueWaermebrueckenView.CreateHeatArea(MyBeton_Rand2, Betondecke, False, eMeshDensity.Small, False)

            Daemmung_einfuegen(neueWaermebrueckenView, Punkt(120), Punkt(123), Punkt(121))

            ' Dachdeckung
            Dim MyDachdeckung As New Poly2

            MyDachdeckung.AddPoint(Punkt(110))
            MyDachdeckung.AddPoint(Punkt(111))
            MyDachdeckung.AddPoint(Punkt(112))
            MyDachdeckung.AddPoint(Punkt(113))

            neueWaermebrueckenView.CreateHeatArea(MyDachdeckung, Mauer_Putz, False, eMeshDensity.Small, False)

            ' Stahl-Betondecke oben
            Dim MyBetondecke As New Poly2

            ' The lower wall hangs below the band: three layers, each Hoehe tall. With the
            ' defaults they span x -0.3 to -0.285, -0.285 to 0.015 and 0.015 to 0.025.
            MyBetondecke.AddPoint(Punkt(60))
            MyBetondecke.AddPoint(Punkt(61))
            MyBetondecke.AddPoint(Punkt(62))
            MyBetondecke.AddPoint(Punkt(63))

            neueWaermebrueckenView.CreateHeatArea(MyBetondecke, Beton_Rechteck, False, eMeshDensity.Small, False)

            ' Stahlbeton-Mauerwerk unten
            Dim MyStahlbeton_Mauerwerk As New Poly2

            MyStahlbeton_Mauerwerk.AddPoint(Punkt(70))
            MyStahlbeton_Mauerwerk.AddPoint(Punkt(71))
            MyStahlbeton_Mauerwerk.AddPoint(Punkt(72))
            MyStahlbeton_Mauerwerk.AddPoint(Punkt(73))

            neueWaermebrueckenView.CreateHeatArea(MyStahlbeton_Mauerwerk, Mauer, False, eMeshDensity.Large, False)

            ' Stahlbeton-Mauerwerk 2
            Dim MyStahlbeton_Mauerwerk2 As New Poly2

            MyStahlbeton_Mauerwerk2.AddPoint(Punkt(80))
            MyStahlbeton_Mauerwerk2.AddPoint(Punkt(81))
            MyStahlbeton_Mauerwerk2.AddPoint(Punkt(82))
            MyStahlbeton_Mauerwerk2.AddPoint(Punkt(83))

            neueWaermebrueckenView.CreateHeatArea(MyStahlbeton_Mauerwerk2, Putz, False, eMeshDensity.Small, False)

            ' Luft
            Dim MyLuft As New Poly2

            MyLuft.AddPoint(Punkt(150))
            MyLuft.AddPoint(Punkt(151))
            MyLuft.AddPoint(Punkt(152))
            MyLuft.AddPoint(Punkt(153))

            ' Selector 0 is used only for this area.
            Dim myLuftmaterial As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' Only the air region passes True as the third argument. Its outline is a strip of
            ' fixed width 1 left of the outer wall face, from the slab underside down to the
            ' bottom of the lower wall.
            neueWaermebrueckenView.CreateHeatArea(MyLuft, myLuftmaterial, True, eMeshDensity.Large, False)

            ' Randbedingungen
            Dim MyRandbedingungen_Aussen_1 As New Poly2

            MyRandbedingungen_Aussen_1.AddPoint(Punkt(82))
            MyRandbedingungen_Aussen_1.AddPoint(Punkt(52))

            ' The outside boundary is one straight segment along the outer face at x =
            ' Punkt(51).X, from the bottom corner of the lower wall, Punkt(82), up to the top of
            ' the upper wall, Punkt(52).
            neueWaermebrueckenView.CreateHeatBoundary(BoundaryType.outside, MyRandbedingungen_Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' Randbedingungen Innen_2 
            Dim MyRandbedingungen_Innen_2 As New Poly2

            MyRandbedingungen_Innen_2.AddPoint(Punkt(23))
            MyRandbedingungen_Innen_2.AddPoint(Punkt(1))

            ' All four inside segments reuse the RB_Innen_2 settings: the inner face of the upper
            ' wall (23 to 1), the top of the slab (1 to 3), the underside of the band (103 to 60)
            ' and the inner face of the lower wall (60 to 63).
            neueWaermebrueckenView.CreateHeatBoundary(BoundaryType.inside, MyRandbedingungen_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Randbedingungen Innen_3 
            Dim MyRandbedingungen_Innen_3 As New Poly2

            MyRandbedingungen_Innen_3.AddPoint(Punkt(1))
            MyRandbedingungen_Innen_3.AddPoint(Punkt(3))

            neueWaermebrueckenView.CreateHeatBoundary(BoundaryType.inside, MyRandbedingungen_Innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Randbedingungen Innen_4 
            Dim MyRandbedingungen_Innen_4 As New Poly2

            MyRandbedingungen_Innen_4.AddPoint(Punkt(103))
            MyRandbedingungen_Innen_4.AddPoint(Punkt(60))

            neueWaermebrueckenView.CreateHeatBoundary(BoundaryType.inside, MyRandbedingungen_Innen_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Randbedingungen Innen_5 
            Dim MyRandbedingungen_Innen_5 As New Poly2

            MyRandbedingungen_Innen_5.AddPoint(Punkt(60))
            MyRandbedingungen_Innen_5.AddPoint(Punkt(63))

            neueWaermebrueckenView.CreateHeatBoundary(BoundaryType.inside, MyRandbedingungen_Innen_5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' k-Werte
            neueWaermebrueckenView.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)   ' Betondecke
            ' U1 cuts horizontally through the upper wall at half height, from x = 0 to the outer
            ' face. U2 cuts vertically at x = Hoehe/2 through the slab and the band beneath it.
            ' Each uses the effective length of the same index.
            neueWaermebrueckenView.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)   ' Wand links

            ' Berechnungsart
            Select Case Berechnungsart
                ' Values other than 0, 1 and 2 leave CalculationType as the view was created.
                Case 0, 1
                    neueWaermebrueckenView.CalculationType = eCalculationType.T2D
                Case 2
                    neueWaermebrueckenView.CalculationType = eCalculationType.Psi
            End Select

            ' Massketten
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                ' The first chain runs up the outer face from the slab underside to Hoehe. The
                ' second runs along the bottom of the lower wall, from the outer face to Breite.
                ' Both use offset -0.3.
                Masskette_einfuegen(neueWaermebrueckenView, Punkt(220), Punkt(221), -0.3, "AAW1")
                Masskette_einfuegen(neueWaermebrueckenView, Punkt(222), Punkt(223), -0.3, "AAW2")
            End If

            ' Text

            Text_einfuegen(neueWaermebrueckenView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            ' The same resource text is placed once above the slab and once below the band, each
            ' at half of Hoehe from it. The title is placed centred over the model, 0.3 above the
            ' top of the wall.
            Text_einfuegen(neueWaermebrueckenView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(neueWaermebrueckenView, Punkt(212), My.Resources.Name_Auswahl_101_007, HAlignment.Center)

            If Beschriftung = True Then

                ' Beschriftung

                Fahne_einfuegen(neueWaermebrueckenView, Punkt(240), Punkt(241), "1", "SN")
                ' Labels 1 to 3 point into the slab layers and use "SN"; labels 4 to 8 point into
                ' the wall layers and use "WO". Each label takes the point pair with the matching
                ' offset built in Detail_1010071_Abmessungen.
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(neueWaermebrueckenView, Punkt(254), Punkt(255), "8", "WO")

            End If

            ' Close is reached only if no step above threw, and only after the view has been
            ' zoomed and activated.
            neueWaermebrueckenView.ZoomAll()
            CyCore.Application.OnMdiChildActivate(neueWaermebrueckenView.ParentView)

            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for this variant: it enables nine material selectors and thickness fields,
    ''' hands each selector its material, and passes a starting triple to each thickness setter.
    ''' </summary>
    Private Sub Detail_1010071_Setzen()

        ' Indices 0 to 10 exist, but only 1 to 9 are filled and passed on.
        Dim Material(10) As IAECMaterial

        Berechungsart_Setzen(2, False, False, False, True, False, False)

        ' Bounds both enabling calls and the loop below; a higher count needs matching entries in
        ' Material, or the extra selectors receive Nothing.
        Dim Anzahl_Materialien As Integer = 9

        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Putz and Mauerwerk_YTONG_WM are each looked up twice, for selectors 4 and 7 and for
        ' selectors 5 and 8.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        For i As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next
        ' In rows 1 to 8 the first number lies between the other two; row 9 gets zeros.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.3, 0.24, 0.6)
        Materialdicke_9_setzen(0, 0, 0)

        Vorlage_Vorschau(1010071)
    End Sub

    Private Sub Detail_1010071_Vorschau()

        ' The path is written with backslashes and then rewritten to the platform separator, so
        ' the same literal also works where the separator is '/'. Image.FromFile throws if the
        ' file is missing or is not an image, and nothing here catches it.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_101007-unbeheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Turns the thickness fields into points and effective lengths. The origin is the inner corner
    ''' on top of the slab, and y grows upwards: the slab and everything below it have negative y,
    ''' and every wall layer has negative x.
    ''' </summary>
    Private Sub Detail_1010071_Abmessungen()
        ' CSng parses with the current culture and throws on text that is not a number. It rounds
        ' to single precision before widening, so 0.175 arrives as about 0.17499999701976776.
        Dim Stahlbeton_Dicke As Double = CSng(Dicke_Material_1.Text)
        Dim Estrich_Dicke As Double = CSng(Dicke_Material_2.Text)
        Dim Daemmung_Dicke As Double = CSng(Dicke_Material_3.Text)

        Dim Putz_Dicke As Double = CSng(Dicke_Material_4.Text)

        Dim YTONG_Ziegel_Dicke As Double = CSng(Dicke_Material_5.Text)
        Dim Multipor_Dicke As Double = CSng(Dicke_Material_6.Text)
        Dim YTONG_Ziegel_2_Dicke As Double = CSng(Dicke_Material_7.Text)
        Dim Putz_2_Dicke As Double = CSng(Dicke_Material_8.Text)
        ' Fixed horizontal offsets that no input field changes. Ueberstand and Anschluss set the
        ' widths of the two narrow strips under the slab; Stahl_Beton_Anschluss_rechts moves the
        ' left end of MyMauer 0.07 left of Punkt(61).X.
        Dim Ueberstand As Double = 0.07
        Dim Anschluss As Double = 0.03
        Dim Stahl_Beton_Anschluss_rechts As Double = 0.07

        Dim Breite As Double

        ' Breite is three times the total wall thickness, but never less than 1. With the
        ' defaults, 0.01 + 0.175 + 0.1 + 0.015 = 0.3, three times that is 0.9, so Breite = 1; with
        ' 0.6 wall blocks and 0.3 Multipor, 0.96 × 3 gives 2.88.
        If (Putz_Dicke + YTONG_Ziegel_Dicke + Multipor_Dicke + YTONG_Ziegel_2_Dicke) * 3 > 1 Then
            Breite = (Putz_Dicke + YTONG_Ziegel_Dicke + Multipor_Dicke + YTONG_Ziegel_2_Dicke) * 3
        Else
            Breite = 1
        End If
        ' The model is square: Hoehe sets the height of the upper wall and the depth of the lower
        ' wall.
        Dim Hoehe As Double = Breite

        ' ReDim without Preserve discards every point from an earlier call; indices not assigned
        ' below are left unset.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Stahlbeton
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Stahlbeton_Dicke - Estrich_Dicke)
        Punkt(3) = New Vector2(Breite, 0)
        Punkt(4) = New Vector2(Breite, -Stahlbeton_Dicke - Estrich_Dicke)
        ' The fixed 0.02 offset splits the slab near the inner face so that the first strip can
        ' run the full slab depth there.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Stahlbeton_Dicke)
        ' Points 7 and 10 mark the middle of the lower slab band at both ends.
        Punkt(7) = New Vector2(0.02, -Stahlbeton_Dicke - Estrich_Dicke / 2)
        Punkt(8) = New Vector2(0.02, -Stahlbeton_Dicke - Estrich_Dicke)

        Punkt(9) = New Vector2(Breite, -Stahlbeton_Dicke)
        Punkt(10) = New Vector2(Breite, -Stahlbeton_Dicke - Estrich_Dicke / 2)

        ' Mauerwerk
        Punkt(20) = Punkt(2)
        ' Each layer starts where the previous one ended, one thickness further left. With the
        ' defaults the faces lie at x = 0, -0.01, -0.185, -0.285 and -0.3.
        Punkt(21) = New Vector2(-Putz_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)
        Punkt(22) = New Vector2(-Putz_Dicke, Hoehe)
        Punkt(23) = New Vector2(0, Hoehe)

        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)
        Punkt(32) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke, Hoehe)
        Punkt(33) = Punkt(22)

        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)
        Punkt(42) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke, Hoehe)
        Punkt(43) = Punkt(32)

        Punkt(50) = Punkt(41)
        Punkt(51) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)

        Punkt(52) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, Hoehe)

        Punkt(53) = Punkt(42)

        ' Stahlbeton oben
        Punkt(60) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke + Putz_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' The long sums cancel: minus the four layers plus YTONG_Ziegel_2_Dicke is -W, with W =
        ' Putz + YTONG + Multipor. So Punkt(61).X is -W + Putz_2_Dicke and Punkt(60).X adds
        ' Putz_Dicke; with the defaults that gives 0.015 and 0.025. This level starts at -S-E-D
        ' and goes down by Hoehe (-0.3 to -1.3).
        Punkt(61) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        Punkt(62) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe)

        Punkt(63) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke + Putz_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe)

        ' Stahlbeton unten

        Punkt(70) = Punkt(61)
        ' Punkt(71) lies at x = -W, below the outer face of the Multipor layer, so the middle
        ' lower layer spans from -W to Punkt(61).X.
        Punkt(71) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        Punkt(72) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe)

        Punkt(73) = Punkt(62)

        Punkt(80) = Punkt(71)
        Punkt(81) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        Punkt(82) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe)

        Punkt(83) = Punkt(72)

        Punkt(100) = Punkt(4)
        ' If Putz_2_Dicke is small, this edge moves left toward the narrow strips that start at -W
        ' + Ueberstand + Anschluss.
        Punkt(101) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke - Stahl_Beton_Anschluss_rechts, -Stahlbeton_Dicke - Estrich_Dicke)

        Punkt(102) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke - Stahl_Beton_Anschluss_rechts, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        Punkt(103) = New Vector2(Breite, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' Dachdeckung
        Punkt(110) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand + Anschluss, -Stahlbeton_Dicke - Estrich_Dicke)
        ' Reuses the left edge of MyMauer, so that strip and this one meet without a gap.
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand + Anschluss, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' Stahlbeton-Mauerwerk oben
        Punkt(120) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand, -Stahlbeton_Dicke - Estrich_Dicke)
        ' Strip from -W + Ueberstand to -W + Ueberstand + Anschluss (with the defaults -0.215 to
        ' -0.185), one Daemmung_Dicke deep.
        Punkt(121) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand + Anschluss, -Stahlbeton_Dicke - Estrich_Dicke)
        Punkt(122) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand + Anschluss, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)
        Punkt(123) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' Stahlbeton-Mauerwerkunten
        Punkt(130) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)
        ' Strip from -W to -W + Ueberstand (-0.285 to -0.215 with the defaults).
        Punkt(131) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand, -Stahlbeton_Dicke - Estrich_Dicke)
        Punkt(132) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke + Ueberstand, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)
        Punkt(133) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' Strip below the outer wall layer, from -W - YTONG_Ziegel_2_Dicke to -W.
        Punkt(140) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)

        Punkt(141) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)

        Punkt(142) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        Punkt(143) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' Luft

        Punkt(150) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke)

        ' The air region spans a fixed width of 1 left of the outer face, regardless of the
        ' thicknesses.
        Punkt(151) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe)

        Punkt(152) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke - 1, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe)

        Punkt(153) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke - 1, -Stahlbeton_Dicke - Estrich_Dicke)

        ' Wirkungslaengen
        Punkt(200) = New Vector2(0, Hoehe / 2)
        ' Section ends: one pair crosses the upper wall at y = Hoehe/2, the other crosses slab and
        ' band at x = Hoehe/2; Hoehe equals Breite, so both sit at mid-model.
        Punkt(201) = New Vector2(-Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke, Hoehe / 2)
        Punkt(202) = New Vector2(Hoehe / 2, 0)
        Punkt(203) = New Vector2(Hoehe / 2, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke)

        ' Text
        Punkt(210) = New Vector2(Hoehe / 2, Hoehe / 2)
        ' The second text point sits at half of Hoehe below the band. The title x is midway
        ' between the outer Multipor face and Breite.
        Punkt(211) = New Vector2(Hoehe / 2, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe / 2)

        Punkt(212) = New Vector2((Punkt(41).X + Punkt(3).X) / 2, Punkt(42).Y + 0.3)

        ' Massketten

        Punkt(220) = New Vector2(Punkt(51).X, Punkt(41).Y)
        ' The chain points are taken from corners already set above, so they follow any change in
        ' thickness.
        Punkt(221) = New Vector2(Punkt(51).X, Punkt(42).Y)
        Punkt(222) = New Vector2(Punkt(140).X, Punkt(82).Y)
        Punkt(223) = New Vector2(Punkt(103).X, Punkt(82).Y)

        ' Beschriftung
        Punkt(240) = New Vector2(Hoehe / 2 + 0.1, Punkt(3).Y - Stahlbeton_Dicke / 2)
        ' Each label is a pair: a point in the middle of the layer, and a point 0.2 above the slab
        ' top. The x offsets 0.1, 0.18 and 0.26 stagger the leaders so they do not overlap.
        Punkt(241) = New Vector2(Hoehe / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(242) = New Vector2(Hoehe / 2 + 0.18, Punkt(3).Y - Stahlbeton_Dicke - Estrich_Dicke / 2)
        Punkt(243) = New Vector2(Hoehe / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(244) = New Vector2(Hoehe / 2 + 0.26, Punkt(3).Y - Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke / 2)
        Punkt(245) = New Vector2(Hoehe / 2 + 0.26, Punkt(3).Y + 0.2)

        ' Wall labels pair a point in the middle of each layer with a point 0.1 right of the inner
        ' face. The heights step by 0.08 from Hoehe/2 + 0.1 to keep the leaders apart.
        Punkt(246) = New Vector2(Punkt(1).X - Putz_Dicke / 2, Hoehe / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).X + 0.1, Hoehe / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).X - Putz_Dicke - YTONG_Ziegel_Dicke / 2, Hoehe / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).X + 0.1, Hoehe / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).X - Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke / 2, Hoehe / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).X + 0.1, Hoehe / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).X - Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke / 2, Hoehe / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).X + 0.1, Hoehe / 2 + 0.34)
        ' Label 8 points into the middle of the Putz_2_Dicke layer below, 0.2 under half the lower
        ' wall height, with its end 0.1 right of Punkt(63).
        Punkt(254) = New Vector2(Punkt(1).X - Putz_Dicke - YTONG_Ziegel_Dicke - Multipor_Dicke - YTONG_Ziegel_2_Dicke + YTONG_Ziegel_2_Dicke + Putz_2_Dicke / 2, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe / 2 - 0.2)
        Punkt(255) = New Vector2(Punkt(63).X + 0.1, -Stahlbeton_Dicke - Estrich_Dicke - Daemmung_Dicke - Hoehe / 2 - 0.2)

        ' With the defaults and Hoehe = 1, Wirkungslaenge(1) = 1 + 0.05 + 0.05 = 1.1 and
        ' Wirkungslaenge(2) = 0.3 + 1 = 1.3.
        Wirkungslaenge(1) = Hoehe + Stahlbeton_Dicke + Estrich_Dicke
        Wirkungslaenge(2) = Putz_Dicke + YTONG_Ziegel_Dicke + Multipor_Dicke + YTONG_Ziegel_2_Dicke + Hoehe

    End Sub

#End Region


End Class
