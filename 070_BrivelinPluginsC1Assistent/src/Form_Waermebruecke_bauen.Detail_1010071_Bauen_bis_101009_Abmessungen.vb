' Builds a two-dimensional thermal-bridge model in a psi-therm detail view and prepares the form
' inputs for detail 101009. Detail_1010071_Bauen reads the calculation type, has the dimension
' routine fill the shared Punkt and Wirkungslaenge arrays, and then turns point indices into
' material areas, boundaries, U-value sections, dimension chains, texts and flags. For detail
' 101009, Detail_101009_Setzen configures the material selectors and thickness inputs, and
' Detail_101009_Vorschau shows its preview picture. Detail_101009_Abmessungen converts the entered
' thicknesses into the coordinates of Punkt and the two lengths in Wirkungslaenge. The build step
' reads these arrays, so the dimension routine must run first.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.PrilaZo
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Materialauswahl

    'Materialbezeichnungen

    'Randbedingungen Aussen 1

    'Randbedingungen Innen 2

    'Randbedingungen Unbeheizt 2

    'Randbedingungen Unbeheizt 3


    'Punktekoordinaten

    'Wirkungslänge

#Region "Details"

    ''' <summary>
    ''' Every element is added straight into the new detail view, so an exception midway leaves the
    ''' elements created up to that point in the document. The Catch only shows the message, and the
    ''' form stays open.
    ''' </summary>
    Private Sub Detail_1010071_Bauen()
        Try
            ' The calculation code comes from the item data of the chosen list entry, not from its
            ' position, so reordering the list does not change the codes tested by the Select Case
            ' blocks below.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' This must run before any Punkt or Wirkungslaenge entry is read below, because every
            ' contour, boundary and label takes its coordinates from those arrays.
            Detail_1010071_Abmessungen()

            Dim aView As IView = Torvolio.CyCore.Application.ActiveView
            'Create a new psi-therm detail view and add it to the current TORVOLIO document.
            Dim aDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(aView, 20)
            ' If no view is created, the method returns without a message and the form stays open.
            If aDetail Is Nothing Then Return

            'Anschluss
            Dim Mat_2 As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Mat_3, Mat_4 and Mat_5 all read selector 2, so the three areas built from them
            ' always get the same material.
            Dim Mat_3 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_4 As IAECMaterial = Auswahl_Material(2).AecMaterial

            Dim Mat_5 As IAECMaterial = Auswahl_Material(2).AecMaterial

            'Mauerwerk
            Dim Mat_8 As IAECMaterial = Auswahl_Material(3).AecMaterial

            Dim Mat_9 As IAECMaterial = Auswahl_Material(4).AecMaterial

            Dim Mat_11 As IAECMaterial = Auswahl_Material(5).AecMaterial

            Dim Mat_13 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Mat_14 As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Mat_15 As IAECMaterial = Auswahl_Material(8).AecMaterial

            Dim Mat_17 As IAECMaterial = Auswahl_Material(9).AecMaterial

            'Geometrie
            'TMR Platte
            Dim Kontour_1 As New Geo2D.Poly2
            ' Each heat area is a closed quadrilateral taken in the point order given.
            ' Neighbouring areas reuse the same Punkt indices, so their shared edges coincide
            ' exactly.
            Kontour_1.AddPoint(Punkt(5))
            Kontour_1.AddPoint(Punkt(6))
            Kontour_1.AddPoint(Punkt(9))
            Kontour_1.AddPoint(Punkt(3))
            aDetail.CreateHeatArea(Kontour_1, Mat_2, False, eMeshDensity.mdMeshDensity_Medium, False)

            'Luftraum hinter TMR Isolierung
            Dim Kontour_2 As New Geo2D.Poly2
            Kontour_2.AddPoint(Punkt(1))
            Kontour_2.AddPoint(Punkt(2))
            Kontour_2.AddPoint(Punkt(8))
            Kontour_2.AddPoint(Punkt(5))
            aDetail.CreateHeatArea(Kontour_2, Mat_3, False, eMeshDensity.mdMeshDensity_Coarse, False)
            ' The three points passed here all belong to the contour just created.
            Daemmung_einfuegen(aDetail, Punkt(1), Punkt(2), Punkt(5))

            'Putz
            Dim Kontour_3 As New Geo2D.Poly2
            Kontour_3.AddPoint(Punkt(6))
            Kontour_3.AddPoint(Punkt(8))
            Kontour_3.AddPoint(Punkt(4))
            Kontour_3.AddPoint(Punkt(9))
            aDetail.CreateHeatArea(Kontour_3, Mat_4, False, eMeshDensity.mdMeshDensity_Medium, False)
            Daemmung_einfuegen(aDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(aDetail, Punkt(7), Punkt(10), Punkt(9))

            'Putz
            Dim Kontour_6 As New Geo2D.Poly2
            Kontour_6.AddPoint(Punkt(20))
            Kontour_6.AddPoint(Punkt(21))
            Kontour_6.AddPoint(Punkt(22))
            Kontour_6.AddPoint(Punkt(23))
            aDetail.CreateHeatArea(Kontour_6, Mat_9, False, eMeshDensity.mdMeshDensity_Coarse, False)

            'Polierte Aluminiumbleche
            Dim Kontour_7 As New Geo2D.Poly2
            Kontour_7.AddPoint(Punkt(30))
            Kontour_7.AddPoint(Punkt(31))
            Kontour_7.AddPoint(Punkt(32))
            Kontour_7.AddPoint(Punkt(33))
            aDetail.CreateHeatArea(Kontour_7, Mat_11, False, eMeshDensity.mdMeshDensity_Fine, False)

            'Stahlbetonstütze
            Dim Kontour_9 As New Geo2D.Poly2
            Kontour_9.AddPoint(Punkt(40))
            Kontour_9.AddPoint(Punkt(41))
            Kontour_9.AddPoint(Punkt(42))
            Kontour_9.AddPoint(Punkt(43))
            aDetail.CreateHeatArea(Kontour_9, Mat_13, False, eMeshDensity.mdMeshDensity_Medium, False)
            Daemmung_einfuegen(aDetail, Punkt(40), Punkt(43), Punkt(41))

            'Bimsbeton Deckenplatte
            Dim Kontour_11 As New Geo2D.Poly2
            Kontour_11.AddPoint(Punkt(50))
            Kontour_11.AddPoint(Punkt(51))
            Kontour_11.AddPoint(Punkt(52))
            Kontour_11.AddPoint(Punkt(53))
            aDetail.CreateHeatArea(Kontour_11, Mat_14, False, eMeshDensity.mdMeshDensity_Coarse, False)

            'YTONG Wand Mauerwerk3
            Dim Kontour_17 As New Geo2D.Poly2
            Kontour_17.AddPoint(Punkt(100))
            Kontour_17.AddPoint(Punkt(101))
            Kontour_17.AddPoint(Punkt(102))
            Kontour_17.AddPoint(Punkt(103))
            aDetail.CreateHeatArea(Kontour_17, Mat_8, False, eMeshDensity.mdMeshDensity_Fine, False)

            'Bimsbeton Deckenplatte
            Dim Kontour_3_20A As New Geo2D.Poly2
            Kontour_3_20A.AddPoint(Punkt(140))
            Kontour_3_20A.AddPoint(Punkt(141))
            Kontour_3_20A.AddPoint(Punkt(142))
            Kontour_3_20A.AddPoint(Punkt(143))
            aDetail.CreateHeatArea(Kontour_3_20A, Mat_14, False, eMeshDensity.mdMeshDensity_Coarse, False)

            'YTONG Wand Mauerwerk3
            Dim Kontour_13_20B As New Geo2D.Poly2
            Kontour_13_20B.AddPoint(Punkt(130))
            Kontour_13_20B.AddPoint(Punkt(131))
            Kontour_13_20B.AddPoint(Punkt(132))
            Kontour_13_20B.AddPoint(Punkt(133))
            aDetail.CreateHeatArea(Kontour_13_20B, Mat_11, False, eMeshDensity.mdMeshDensity_Medium, False)

            'YTONG Deckenelement
            Dim Kontour_23_20 As New Geo2D.Poly2
            Kontour_23_20.AddPoint(Punkt(120))
            Kontour_23_20.AddPoint(Punkt(121))
            Kontour_23_20.AddPoint(Punkt(122))
            Kontour_23_20.AddPoint(Punkt(123))
            aDetail.CreateHeatArea(Kontour_23_20, Mat_5, False, eMeshDensity.mdMeshDensity_Coarse, False)
            Daemmung_einfuegen(aDetail, Punkt(120), Punkt(123), Punkt(121))

            'Mineralwolle unbeheizt
            Dim Kontour_21_20 As New Geo2D.Poly2
            Kontour_21_20.AddPoint(Punkt(110))
            Kontour_21_20.AddPoint(Punkt(111))
            Kontour_21_20.AddPoint(Punkt(112))
            Kontour_21_20.AddPoint(Punkt(113))
            aDetail.CreateHeatArea(Kontour_21_20, Mat_17, False, eMeshDensity.mdMeshDensity_Coarse, False)

            'Putz
            Dim Kontour_3_10 As New Geo2D.Poly2
            Kontour_3_10.AddPoint(Punkt(60))
            Kontour_3_10.AddPoint(Punkt(61))
            Kontour_3_10.AddPoint(Punkt(62))
            Kontour_3_10.AddPoint(Punkt(63))
            aDetail.CreateHeatArea(Kontour_3_10, Mat_9, False, eMeshDensity.mdMeshDensity_Coarse, False)

            'YTONG Wand Mauerwerk3
            Dim Kontour_13_10_1 As New Geo2D.Poly2
            Kontour_13_10_1.AddPoint(Punkt(70))
            Kontour_13_10_1.AddPoint(Punkt(71))
            Kontour_13_10_1.AddPoint(Punkt(72))
            Kontour_13_10_1.AddPoint(Punkt(73))
            aDetail.CreateHeatArea(Kontour_13_10_1, Mat_15, False, eMeshDensity.mdMeshDensity_Fine, False)

            'YTONG Wand Mauerwerk3
            Dim Kontour_13_10_2 As New Geo2D.Poly2
            Kontour_13_10_2.AddPoint(Punkt(80))
            Kontour_13_10_2.AddPoint(Punkt(81))
            Kontour_13_10_2.AddPoint(Punkt(82))
            Kontour_13_10_2.AddPoint(Punkt(83))
            aDetail.CreateHeatArea(Kontour_13_10_2, Mat_14, False, eMeshDensity.mdMeshDensity_Coarse, False)

            'Stahlbetonstütze
            Dim Kontour_ENG_150 As New Geo2D.Poly2
            Kontour_ENG_150.AddPoint(Punkt(150))
            Kontour_ENG_150.AddPoint(Punkt(151))
            Kontour_ENG_150.AddPoint(Punkt(152))
            Kontour_ENG_150.AddPoint(Punkt(153))
            Dim Mat150 As IAECMaterial = Auswahl_Material(0).AecMaterial
            ' Only this area takes its material from selector 0 and passes True as the third
            ' argument; every other area passes False.
            aDetail.CreateHeatArea(Kontour_ENG_150, Mat150, True, eMeshDensity.mdMeshDensity_Fine, False)

            'Randbedingungen
            'Aussen 1 (TMR Platte bzw. Fensterblech)
            Dim Randbed_11 As New Geo2D.Poly2
            Randbed_11.AddPoint(Punkt(82))
            Randbed_11.AddPoint(Punkt(52))
            ' Boundaries are open two-point polylines. Colour, text, and the psi and f temperature
            ' and surface-resistance values all come from the matching RB_ field set.
            aDetail.CreateHeatBoundary(BoundaryType.outside, Randbed_11, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Innen 2 (beheizt)
            Dim Randbed_2 As New Geo2D.Poly2
            Randbed_2.AddPoint(Punkt(23))
            Randbed_2.AddPoint(Punkt(1))
            aDetail.CreateHeatBoundary(BoundaryType.inside, Randbed_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' This segment starts at Punkt(1), where the previous inside segment ends, so the two
            ' form one continuous heated edge.
            Dim Randbed_3 As New Geo2D.Poly2
            Randbed_3.AddPoint(Punkt(1))
            Randbed_3.AddPoint(Punkt(3))
            aDetail.CreateHeatBoundary(BoundaryType.inside, Randbed_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Unbeheizt 1 (Keller ungedämmt)
            Dim Randbed_2_1 As New Geo2D.Poly2
            Randbed_2_1.AddPoint(Punkt(103))
            Randbed_2_1.AddPoint(Punkt(60))
            ' This segment takes the RB_Unbeheizt_3 value set, while the next one takes
            ' RB_Unbeheizt_2. Both use btOutside2 and meet at Punkt(60).
            aDetail.CreateHeatBoundary(BoundaryType.btOutside2, Randbed_2_1, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

            'Unbeheizt 2 (Holzrahmenbauwand speste Schicht)
            Dim Randbed_2_2 As New Geo2D.Poly2
            Randbed_2_2.AddPoint(Punkt(60))
            Randbed_2_2.AddPoint(Punkt(63))
            aDetail.CreateHeatBoundary(BoundaryType.btOutside2, Randbed_2_2, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

            'U-Wert Ebene
            aDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            aDetail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 0.6)
            'Berechnungsart
            Select Case Berechnungsart

                ' Code 2 selects psi and codes 0 or 1 select U. Any other code leaves
                ' CalculationType at whatever the new view started with.
                Case 2
                    aDetail.CalculationType = eCalculationType.ctPsi
                Case 0, 1
                    aDetail.CalculationType = eCalculationType.ctU
            End Select

            'abhängig von Berechnungsart
            Select Case Berechnungsart

                ' Dimension chains are added only in the two U modes, so a psi calculation gets
                ' none.
                Case 0, 1

                    'Masskette
                    Masskette_einfuegen(aDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                    Masskette_einfuegen(aDetail, Punkt(222), Punkt(223), -0.3, "AG")
            End Select

            'Text
            Text_einfuegen(aDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(aDetail, Punkt(211), My.Resources.Text_Unbeheizt, HAlignment.Center)
            Text_einfuegen(aDetail, Punkt(212), My.Resources.Name_Auswahl_101_007_unbeheizt, HAlignment.Center)

            'Fahne
            If Beschriftung = True Then
                Fahne_einfuegen(aDetail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(aDetail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(aDetail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(aDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(aDetail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(aDetail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(aDetail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(aDetail, Punkt(254), Punkt(255), "8", "WO")

            End If

            ' Zooming, activating the view and closing the form happen only when every step above
            ' succeeded.
            aDetail.ZoomAll()
            Torvolio.CyCore.Application.OnMdiChildActivate(aDetail.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 101009: the calculation options, 8 active material selectors
    ''' with their start materials, the thickness inputs and the preview picture.
    ''' </summary>
    Private Sub Detail_101009_Setzen()
        Dim Anzahl_Material As Integer
        ' The array runs from 0 to 10, but only indices 1 to 8 are filled, so each index matches
        ' the selector it initialises.
        Dim Aec_material(10) As IAECMaterial
        Berechungsart_Setzen(2, False, False, False, True, False, False)
        Anzahl_Material = 8
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Each FindMaterial result is passed to its selector unchanged, including whatever the
        ' lookup returns when no material matches.
        Aec_material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        Aec_material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Aec_material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Aec_material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        Aec_material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Aec_material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)

        Aec_material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Aec_material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)


        For I As Integer = 1 To Anzahl_Material
            Auswahl_Material(I).InitMaterialSelector(Aec_material(I))
        Next

        ' In every non-zero call the first value lies between the second and third, for example
        ' 0.2 within 0.1 to 0.3.
        Materialdicke_1_setzen(0.2, 0.1, 0.3)

        Materialdicke_2_setzen(0.01, 0.002, 0.05)
        Materialdicke_3_setzen(0.175, 0.1, 0.6)

        Materialdicke_4_setzen(0.1, 0.05, 0.3)
        Materialdicke_5_setzen(0.015, +0.002, 0.05)

        Materialdicke_6_setzen(0.3, 0.24, 0.6)
        ' Inputs 7 and 8 are given all-zero values.
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)

        Vorlage_Vorschau(101009)
    End Sub

    Private Sub Detail_101009_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if the file is missing and keeps the file open while the image is
        ' in use.
        Me.PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_101009.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Fills Punkt and Wirkungslaenge for detail 101009. The upper block spans y from 0 to H, the
    ''' lower block lies below a strip of height d_a, and the wall layers stack leftwards from x =
    ''' 0.
    ''' </summary>
    Private Sub Detail_101009_Abmessungen()
        ' Both offsets are zero, so every term that uses them drops out. For example, Punkt(2)
        ' equals Punkt(1) at (0, 0), and points 1 to 10 all lie on y = 0.
        Dim d_Putz As Double = 0.0
        Dim d_Armierung As Double = 0.0

        ' CSng parses using the current culture and throws on empty or non-numeric text, which the
        ' caller has to handle. The value passes through Single, so "0.175" becomes about
        ' 0.17499999701976776. Inputs 1 to 6 map to d_a, d_b, d_c, d_h1, d_i and d_h.
        Dim d_a As Double = CSng(Me.Dicke_Material_1.Text)
        Dim d_b As Double = CSng(Me.Dicke_Material_2.Text)
        Dim d_c As Double = CSng(Me.Dicke_Material_3.Text)
        Dim d_h1 As Double = CSng(Me.Dicke_Material_4.Text)
        Dim d_i As Double = CSng(Me.Dicke_Material_5.Text)
        Dim d_h As Double = CSng(Me.Dicke_Material_6.Text)

        ' These fixed widths set the narrow strips below the wall: d_h2 and d_b2 are their widths,
        ' and d_b3 moves Punkt(101) left of the lower right edge.
        Dim d_h2 As Double = 0.07

        Dim d_b2 As Double = 0.03
        Dim d_b3 As Double = 0.07

        Dim H As Double
        ' H is three times the layer total, but at least 1. With d_b = 0.01, d_c = 0.175, d_h1 =
        ' 0.1 and d_i = 0.015 the total is 0.3, which gives 0.9, so H = 1. With d_c = 0.3 the
        ' total is 0.425, so H = 1.275. The doubled plus sign is only a unary plus.
        If (d_b + d_c + +d_h1 + d_i) * 3 > 1 Then H = (d_b + d_c + +d_h1 + d_i) * 3 Else H = 1

        'Punkte definieren
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        'Fenster
        Punkt(1) = New Torvolio.CyMath.Vector2(0, 0)
        Punkt(2) = New Torvolio.CyMath.Vector2(0, 0 - d_Putz - d_Armierung)
        Punkt(3) = New Torvolio.CyMath.Vector2(H, 0)
        Punkt(4) = New Torvolio.CyMath.Vector2(H, 0 - d_Putz - d_Armierung)

        Punkt(5) = New Torvolio.CyMath.Vector2(0.02, 0)
        Punkt(6) = New Torvolio.CyMath.Vector2(0.02, 0 - d_Putz)
        Punkt(7) = New Torvolio.CyMath.Vector2(0.02, 0 - d_Putz - d_Armierung / 2)
        Punkt(8) = New Torvolio.CyMath.Vector2(0.02, 0 - d_Putz - d_Armierung)

        Punkt(9) = New Torvolio.CyMath.Vector2(H, 0 - d_Putz)
        Punkt(10) = New Torvolio.CyMath.Vector2(H, 0 - d_Putz - d_Armierung / 2)

        'Decke
        Punkt(20) = Punkt(2)
        Punkt(21) = New Torvolio.CyMath.Vector2(0 - d_b, 0 - d_Putz - d_Armierung)
        Punkt(22) = New Torvolio.CyMath.Vector2(0 - d_b, H)
        Punkt(23) = New Torvolio.CyMath.Vector2(0, H)

        'Stuetze
        Punkt(30) = Punkt(21)
        Punkt(31) = New Torvolio.CyMath.Vector2(0 - d_b - d_c, 0 - d_Putz - d_Armierung)
        Punkt(32) = New Torvolio.CyMath.Vector2(0 - d_b - d_c, H)
        Punkt(33) = Punkt(22)

        'YTONG Wand
        Punkt(40) = Punkt(31)
        Punkt(41) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1, 0 - d_Putz - d_Armierung)
        Punkt(42) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1, H)
        Punkt(43) = Punkt(32)

        'beheizt
        Punkt(50) = Punkt(41)
        Punkt(51) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung)
        Punkt(52) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, H)
        Punkt(53) = Punkt(42)

        'unbeheizt
        '3
        Punkt(60) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h + d_b, 0 - d_Putz - d_Armierung - d_a)
        Punkt(61) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h, 0 - d_Putz - d_Armierung - d_a)
        Punkt(62) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h, 0 - d_Putz - d_Armierung - d_a - H)
        Punkt(63) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h + d_b, 0 - d_Putz - d_Armierung - d_a - H)
        Punkt(64) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h + d_b, 0 - d_Putz - d_Armierung)
        Punkt(65) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h, 0 - d_Putz - d_Armierung)

        '2
        Punkt(70) = Punkt(61)
        ' Rectangle 70–73 runs from x = -d_b - d_c - d_h1 to Punkt(61).x, a width of exactly d_h.
        ' Rectangle 80–83 then fills the d_i-wide gap out to the outer face.
        Punkt(71) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i, 0 - d_Putz - d_Armierung - d_a)
        Punkt(72) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i, 0 - d_Putz - d_Armierung - d_a - H)
        Punkt(73) = Punkt(62)

        Punkt(80) = Punkt(71)
        Punkt(81) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung - d_a)
        Punkt(82) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung - d_a - H)
        Punkt(83) = Punkt(72)


        ' Rectangle 100–103 covers the strip between y = 0 and y = -d_a, from Punkt(101).x to H.
        Punkt(100) = Punkt(4)
        Punkt(101) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h - d_b3, 0 - d_Putz - d_Armierung)
        Punkt(102) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h - d_b3, 0 - d_Putz - d_Armierung - d_a)
        Punkt(103) = New Torvolio.CyMath.Vector2(H, 0 - d_Putz - d_Armierung - d_a)

        'unten Rechts
        Punkt(110) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2 + d_b2, 0 - d_Putz - d_Armierung)
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2 + d_b2, 0 - d_Putz - d_Armierung - d_a)

        'unten Mitte
        Punkt(120) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2, 0 - d_Putz - d_Armierung)
        Punkt(121) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2 + d_b2, 0 - d_Putz - d_Armierung)
        Punkt(122) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2 + d_b2, 0 - d_Putz - d_Armierung - d_a)
        Punkt(123) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2, 0 - d_Putz - d_Armierung - d_a)

        'unbeheizt2
        'oben
        Punkt(130) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1, 0 - d_Putz - d_Armierung)
        Punkt(131) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2, 0 - d_Putz - d_Armierung)
        Punkt(132) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 + d_h2, 0 - d_Putz - d_Armierung - d_a)
        Punkt(133) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1, 0 - d_Putz - d_Armierung - d_a)

        'unten
        Punkt(140) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung)
        Punkt(141) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1, 0 - d_Putz - d_Armierung)
        Punkt(142) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1, 0 - d_Putz - d_Armierung - d_a)
        Punkt(143) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung - d_a)

        'Kontour(150)
        'Kältebrücke
        Punkt(150) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung)
        Punkt(151) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung - d_a - H)
        Punkt(152) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i - 1, 0 - d_Putz - d_Armierung - d_a - H)
        Punkt(153) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i - 1, 0 - d_Putz - d_Armierung)

        'Randbed(200)
        'U-Wert
        Punkt(200) = New Torvolio.CyMath.Vector2(0, H / 2)
        Punkt(201) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, H / 2)
        '1
        Punkt(202) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i + d_i + d_h + d_b, 0 - d_Putz - d_Armierung - d_a - H / 2)
        Punkt(203) = New Torvolio.CyMath.Vector2(0 - d_b - d_c - d_h1 - d_i, 0 - d_Putz - d_Armierung - d_a - H / 2)

        'Bemassung
        'interior 1
        Punkt(210) = New Torvolio.CyMath.Vector2(H / 2, H / 2)
        Punkt(211) = New Torvolio.CyMath.Vector2(H / 2, 0 - d_Putz - d_Armierung - d_a - H / 2)
        ' The x position is midway between Punkt(41) and Punkt(3), and the y position is 0.3 above
        ' the top edge at H.
        Punkt(212) = New Torvolio.CyMath.Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)

        'Mass1
        Punkt(220) = New Torvolio.CyMath.Vector2(Punkt(51).x, Punkt(41).y)
        Punkt(221) = New Torvolio.CyMath.Vector2(Punkt(51).x, Punkt(42).y)
        Punkt(222) = New Torvolio.CyMath.Vector2(Punkt(51).x, Punkt(82).y)
        Punkt(223) = New Torvolio.CyMath.Vector2(Punkt(51).x, Punkt(140).y)

        'InInterior 62 Ende
        Punkt(244) = New Torvolio.CyMath.Vector2(H / 2 + 0.1, Punkt(3).y - d_Putz - d_Armierung - d_a / 2)
        Punkt(245) = New Torvolio.CyMath.Vector2(H / 2 + 0.1, Punkt(3).y + 0.2)

        ' Flags 4 to 7 point into the d_b, d_c, d_h1 and d_i layers at their centres. Their y
        ' positions step up by 0.08 (H/2 + 0.1 up to H/2 + 0.34) so they do not overlap, and all
        ' end 0.1 right of Punkt(1).
        Punkt(246) = New Torvolio.CyMath.Vector2(Punkt(1).x - d_b / 2, H / 2 + 0.1)
        Punkt(247) = New Torvolio.CyMath.Vector2(Punkt(1).x + 0.1, H / 2 + 0.1)
        Punkt(248) = New Torvolio.CyMath.Vector2(Punkt(1).x - d_b - d_c / 2, H / 2 + 0.18)
        Punkt(249) = New Torvolio.CyMath.Vector2(Punkt(1).x + 0.1, H / 2 + 0.18)
        Punkt(250) = New Torvolio.CyMath.Vector2(Punkt(1).x - d_b - d_c - d_h1 / 2, H / 2 + 0.26)
        Punkt(251) = New Torvolio.CyMath.Vector2(Punkt(1).x + 0.1, H / 2 + 0.26)
        Punkt(252) = New Torvolio.CyMath.Vector2(Punkt(1).x - d_b - d_c - d_h1 - d_i / 2, H / 2 + 0.34)
        Punkt(253) = New Torvolio.CyMath.Vector2(Punkt(1).x + 0.1, H / 2 + 0.34)
        ' With both offsets zero, y is -d_a - H/2 - 0.2, and x reduces to -d_b - d_c - d_h1 +
        ' d_h/2, the centre of rectangle 70–73.
        Punkt(254) = New Torvolio.CyMath.Vector2(Punkt(1).x - d_b - d_c - d_h1 - d_i + d_i + d_h / 2, d_Putz - d_Armierung - d_a - H / 2 - 0.2)
        'InInterior 62 Ende
        Punkt(255) = New Torvolio.CyMath.Vector2(Punkt(63).x + 0.1, d_Putz - d_Armierung - d_a - H / 2 - 0.2)

        'Wirkungslänge
        Wirkungslaenge(1) = H + d_Putz + d_Armierung
        Wirkungslaenge(2) = H + d_a

    End Sub

#End Region

End Class
