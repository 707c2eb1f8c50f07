' Builds a two-dimensional thermal-bridge detail for a PsiTherm heat-flow calculation from the
' thicknesses, materials and slope entered on the form. Detail_108002_Setzen prepares the form for
' the detail: calculation options, nine material selectors with start materials, thickness
' settings and a preview image. Detail_108002_Abmessungen turns the thickness text boxes and the
' slope into coordinates in the shared Punkt array and two effective lengths in Wirkungslaenge.
' Detail_108001_Bauen calls an Abmessungen routine first and then reads Punkt entries by number to
' create heat areas, boundaries, U-value sections, dimension chains, texts and position flags in a
' new view. The point numbers are therefore the contract between the dimension routines and the
' build routine.
Imports Torvolio.CyCore
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in a fixed order: coordinates first, then the view, then areas, boundaries and
    ''' annotations, because every geometric call reads Punkt entries that only exist after
    ''' Detail_108001_Abmessungen has run.
    ''' </summary>
    Private Sub Detail_108001_Bauen()
        ' Everything runs inside this Try, including the point calculation, so an exception from
        ' any step ends in the message box below instead of reaching the caller.
        Try

            '-------------------------------------------------------------------------
            'Berechnungsart abholen
            '-------------------------------------------------------------------------
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            '-------------------------------------------------------------------------
            'ermittlung der abmessungen 
            '-------------------------------------------------------------------------
            Call Detail_108001_Abmessungen()
            '-------------------------------------------------------------------------
            'Hole ein Viewfenster ab
            '-------------------------------------------------------------------------
            Dim Fenster As IView = Application.ActiveView
            '-------------------------------------------------------------------------
            'Erzeuge eine Detailzeichnung auf diesem Fenster als Ausschnitt 1:20
            '-------------------------------------------------------------------------
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Fenster, 20)
            ' If CreatePsiThermView returns Nothing, the method ends without a message and without
            ' closing the form.
            If Detail Is Nothing Then
                Exit Sub
            End If

            '------------------------------------------------------------------------------------------------
            'Materialien Holen
            '-------------------------------------------------------------------------------------------------
            Dim Material_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Selector indices map to the material variables as follows: selector 1 to Material_1,
            ' selector 2 to Material_2, Material_3 and Material_4, selectors 3 to 8 to Material_5
            ' to Material_10, and selector 0 to Material_11. The areas below refer to these
            ' variables, not to the selector numbers.
            Dim Material_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_3 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_4 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_5 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_6 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_7 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_8 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_9 As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Material_10 As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Material_11 As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' Wandaufbau 4 takes its material from the separate Auswahl_Material_unsichtbar list,
            ' index 0, not from the visible selectors.
            Dim Material_unsichtbar_1 As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            '-------------------------------------------------------------------------
            'Daemmungslage (Flaeche 1)
            '-------------------------------------------------------------------------
            Dim Poly_1 As New Poly2
            ' Corners are added in outline order. With the coordinates from
            ' Detail_108002_Abmessungen, 5 → 6 → 9 → 3 is the rectangle x 0.02..Dachdicke, y
            ' 0..-Dicke_Mat_1. Swapping two corners would make the outline cross itself.
            Poly_1.AddPoint(Punkt(5))
            Poly_1.AddPoint(Punkt(6))
            Poly_1.AddPoint(Punkt(9))
            Poly_1.AddPoint(Punkt(3))
            '-------------------------------------------------------------------------
            'Füllung (Flächen 1 und Innere Randbedingung)
            '-------------------------------------------------------------------------
            Detail.CreateHeatArea(Poly_1, Material_1, False, eMeshDensity.Normal, False)

            '-------------------------------------------------------------------------
            'Daemmung (Flaeche 2)
            '-------------------------------------------------------------------------
            Dim Poly_2 As New Poly2
            ' With the coordinates from Detail_108002_Abmessungen, 1 → 2 → 8 → 5 is a 0.02 wide
            ' strip at x 0..0.02 that covers the full depth of layers 1 and 2.
            Poly_2.AddPoint(Punkt(1))
            Poly_2.AddPoint(Punkt(2))
            Poly_2.AddPoint(Punkt(8))
            Poly_2.AddPoint(Punkt(5))
            '-------------------------------------------------------------------------
            'Füllung (Flaechen 2)
            '-------------------------------------------------------------------------
            Detail.CreateHeatArea(Poly_2, Material_2, False, eMeshDensity.Low, False)
            ' Passes three corners of that same strip: Punkt(1) and Punkt(2) along x = 0, and
            ' Punkt(5) at the strip's 0.02 width.
            Call Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            '-------------------------------------------------------------------------
            'Daemmung (Flaeche 3)
            '-------------------------------------------------------------------------
            Dim Poly_3 As New Poly2
            ' Covers layer 2 beside the 0.02 strip, from Punkt(6)/Punkt(8) at x 0.02 to
            ' Punkt(4)/Punkt(9) at x = Dachdicke.
            Poly_3.AddPoint(Punkt(6))
            Poly_3.AddPoint(Punkt(8))
            Poly_3.AddPoint(Punkt(4))
            Poly_3.AddPoint(Punkt(9))
            '-------------------------------------------------------------------------
            'Füllung (Flaechen 3 )
            '-------------------------------------------------------------------------
            Detail.CreateHeatArea(Poly_3, Material_3, False, eMeshDensity.Normal, False)
            ' Punkt(7) and Punkt(10) lie at half of Dicke_Mat_2, so these two calls split layer 2
            ' into a lower half (8, 4, 10) and an upper half (7, 10, 9).
            Call Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))

            '-------------------------------------------------------------------------
            'Dachaufbau 1
            '-------------------------------------------------------------------------
            Dim Poly_4 As New Poly2
            ' With the coordinates from Detail_108002_Abmessungen, this rectangle runs from x =
            ' Dachdicke to -(Dicke_Mat_4 + Dicke_Mat_5) and lies directly below layers 1 and 2
            ' with depth Dicke_Mat_3. For example, with the default thicknesses x runs 1 to -0.185
            ' and y runs -0.1 to -0.3.
            Poly_4.AddPoint(Punkt(100))
            Poly_4.AddPoint(Punkt(101))
            Poly_4.AddPoint(Punkt(102))
            Poly_4.AddPoint(Punkt(103))
            Detail.CreateHeatArea(Poly_4, Material_5, False, eMeshDensity.High, False)

            '-------------------------------------------------------------------------
            'Dachaufbau 2
            '-------------------------------------------------------------------------
            Dim Poly_5 As New Poly2
            ' The strip lies between x -Dicke_Mat_4 and -(Dicke_Mat_4 + Dicke_Mat_5) and rises
            ' from the underside of layer 2 by the fixed Endlattung of 0.5.
            Poly_5.AddPoint(Punkt(20))
            Poly_5.AddPoint(Punkt(21))
            Poly_5.AddPoint(Punkt(22))
            Poly_5.AddPoint(Punkt(23))
            Detail.CreateHeatArea(Poly_5, Material_7, False, eMeshDensity.High, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 1
            '-------------------------------------------------------------------------
            Dim Poly_6 As New Poly2
            Poly_6.AddPoint(Punkt(40))
            Poly_6.AddPoint(Punkt(41))
            Poly_6.AddPoint(Punkt(42))
            Poly_6.AddPoint(Punkt(43))
            ' Material_7 is shared by four areas here (Dachaufbau 2 and Wandaufbau 1, 20 and 60),
            ' so changing selector 5 changes all four.
            Detail.CreateHeatArea(Poly_6, Material_7, False, eMeshDensity.Normal, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 2
            '-------------------------------------------------------------------------
            Dim Poly_7 As New Poly2
            Poly_7.AddPoint(Punkt(30))
            Poly_7.AddPoint(Punkt(31))
            Poly_7.AddPoint(Punkt(32))
            Poly_7.AddPoint(Punkt(33))
            Detail.CreateHeatArea(Poly_7, Material_8, False, eMeshDensity.Low, False)

            '-------------------------------------------------------------------------
            'Dachaufbau 3
            '-------------------------------------------------------------------------
            Dim Poly_8 As New Poly2
            Poly_8.AddPoint(Punkt(50))
            Poly_8.AddPoint(Punkt(51))
            Poly_8.AddPoint(Punkt(52))
            Poly_8.AddPoint(Punkt(53))
            Detail.CreateHeatArea(Poly_8, Material_3, False, eMeshDensity.Normal, False)

            Call Daemmung_einfuegen(Detail, Punkt(50), Punkt(53), Punkt(51))

            '-------------------------------------------------------------------------
            'Dachaufbau 4
            '-------------------------------------------------------------------------
            Dim Poly_9 As New Poly2
            ' Has six corners. Punkt(60)..Punkt(62) are axis-aligned; Punkt(63)..Punkt(65) come
            ' from the slope calculation, so the outline follows the pitched part.
            Poly_9.AddPoint(Punkt(60))
            Poly_9.AddPoint(Punkt(61))
            Poly_9.AddPoint(Punkt(62))
            Poly_9.AddPoint(Punkt(63))
            Poly_9.AddPoint(Punkt(64))
            Poly_9.AddPoint(Punkt(65))
            Detail.CreateHeatArea(Poly_9, Material_6, False, eMeshDensity.Low, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 3
            '-------------------------------------------------------------------------
            Dim Poly_10 As New Poly2
            ' The strip has thickness Dicke_Mat_8 and length Dachdicke along the slope: Punkt(81)
            ' and Punkt(83) are Dachdicke apart along Neigung, and Punkt(82) is offset from
            ' Punkt(81) at Neigung + 90.
            Poly_10.AddPoint(Punkt(80))
            Poly_10.AddPoint(Punkt(81))
            Poly_10.AddPoint(Punkt(82))
            Poly_10.AddPoint(Punkt(83))
            Detail.CreateHeatArea(Poly_10, Material_9, False, eMeshDensity.High, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 4
            '-------------------------------------------------------------------------
            Dim Poly_11 As New Poly2
            ' Its last corner has the same value as Punkt(83), and Punkt(72) is derived from
            ' Punkt(82), so this area borders Wandaufbau 3.
            Poly_11.AddPoint(Punkt(70))
            Poly_11.AddPoint(Punkt(71))
            Poly_11.AddPoint(Punkt(72))
            Poly_11.AddPoint(Punkt(73))
            Detail.CreateHeatArea(Poly_11, Material_unsichtbar_1, False, eMeshDensity.Normal, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 5
            '-------------------------------------------------------------------------
            Dim Poly_12 As New Poly2
            Poly_12.AddPoint(Punkt(90))
            Poly_12.AddPoint(Punkt(91))
            Poly_12.AddPoint(Punkt(92))
            Poly_12.AddPoint(Punkt(93))
            Poly_12.AddPoint(Punkt(94))
            Poly_12.AddPoint(Punkt(95))
            Detail.CreateHeatArea(Poly_12, Material_10, False, eMeshDensity.High, False)

            ' This call takes four points, unlike the three-point calls elsewhere: Punkt(95) and
            ' three consecutive corners of the polygon above.
            Call Daemmung_einfuegen(Detail, Punkt(95), Punkt(90), Punkt(91), Punkt(92))

            '-------------------------------------------------------------------------
            'Dachaufbau 10
            '-------------------------------------------------------------------------
            Dim Poly_20 As New Poly2
            Poly_20.AddPoint(Punkt(110))
            Poly_20.AddPoint(Punkt(111))
            Poly_20.AddPoint(Punkt(112))
            Poly_20.AddPoint(Punkt(113))
            Detail.CreateHeatArea(Poly_20, Material_3, False, eMeshDensity.Normal, False)

            Call Daemmung_einfuegen(Detail, Punkt(110), Punkt(113), Punkt(111))

            '-------------------------------------------------------------------------
            'Wandaufbau 20
            '-------------------------------------------------------------------------
            Dim Poly_21 As New Poly2
            Poly_21.AddPoint(Punkt(120))
            Poly_21.AddPoint(Punkt(121))
            Poly_21.AddPoint(Punkt(122))
            Poly_21.AddPoint(Punkt(123))
            Detail.CreateHeatArea(Poly_21, Material_7, False, eMeshDensity.Normal, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 30
            '-------------------------------------------------------------------------
            Dim Poly_22 As New Poly2
            ' With the coordinates from Detail_108002_Abmessungen, this is the outermost vertical
            ' layer of width Dicke_Mat_7, from x -(Dicke_Mat_4 + Dicke_Mat_5 + Dicke_Mat_6)
            ' outwards, at the same height as Dachaufbau 1.
            Poly_22.AddPoint(Punkt(130))
            Poly_22.AddPoint(Punkt(131))
            Poly_22.AddPoint(Punkt(132))
            Poly_22.AddPoint(Punkt(133))
            Detail.CreateHeatArea(Poly_22, Material_8, False, eMeshDensity.Low, False)

            '-------------------------------------------------------------------------
            'Dachaufbau 50
            '-------------------------------------------------------------------------
            Dim Poly_50 As New Poly2
            ' The block lies under Dachaufbau 1, from x 0 to -Dicke_Mat_4 and from y -(Dicke_Mat_1
            ' + Dicke_Mat_2 + Dicke_Mat_3) down by Dachdicke.
            Poly_50.AddPoint(Punkt(150))
            Poly_50.AddPoint(Punkt(151))
            Poly_50.AddPoint(Punkt(152))
            Poly_50.AddPoint(Punkt(153))
            Detail.CreateHeatArea(Poly_50, Material_6, False, eMeshDensity.Low, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 60
            '-------------------------------------------------------------------------
            Dim Poly_60 As New Poly2
            ' Continues the column of Dachaufbau 2 below Dachaufbau 1, between x -Dicke_Mat_4 and
            ' -(Dicke_Mat_4 + Dicke_Mat_5).
            Poly_60.AddPoint(Punkt(160))
            Poly_60.AddPoint(Punkt(161))
            Poly_60.AddPoint(Punkt(162))
            Poly_60.AddPoint(Punkt(163))
            Detail.CreateHeatArea(Poly_60, Material_7, False, eMeshDensity.High, False)

            '-------------------------------------------------------------------------
            'Wandaufbau 70
            '-------------------------------------------------------------------------
            Dim Poly_70 As New Poly2
            ' Continues the outer layer of Wandaufbau 30 downwards by Dachdicke.
            Poly_70.AddPoint(Punkt(170))
            Poly_70.AddPoint(Punkt(171))
            Poly_70.AddPoint(Punkt(172))
            Poly_70.AddPoint(Punkt(173))
            Detail.CreateHeatArea(Poly_70, Material_8, False, eMeshDensity.Low, False)

            '-------------------------------------------------------------------------
            'Außere Randbedingung
            '-------------------------------------------------------------------------
            Dim Poly_RB_AUSSEN_1 As New Poly2
            ' The two outside boundaries are chained: the first ends and the second starts at
            ' Punkt(32), giving one continuous outer edge from Punkt(171) to Punkt(91).
            Poly_RB_AUSSEN_1.AddPoint(Punkt(171))
            Poly_RB_AUSSEN_1.AddPoint(Punkt(32))
            Detail.CreateHeatBoundary(BoundaryType.outside, Poly_RB_AUSSEN_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            '-------------------------------------------------------------------------
            'Außere Randbedingung
            '-------------------------------------------------------------------------
            Dim Poly_RB_AUSSEN_2 As New Poly2
            Poly_RB_AUSSEN_2.AddPoint(Punkt(32))
            Poly_RB_AUSSEN_2.AddPoint(Punkt(93))
            Poly_RB_AUSSEN_2.AddPoint(Punkt(92))
            Poly_RB_AUSSEN_2.AddPoint(Punkt(91))
            Detail.CreateHeatBoundary(BoundaryType.outside, Poly_RB_AUSSEN_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)


            '-------------------------------------------------------------------------
            'Innere Randbedingung unterer Bereich
            '-------------------------------------------------------------------------
            Dim Poly_RB_Innen_1 As New Poly2
            ' Starts at the origin Punkt(1) and follows Punkt(65) and Punkt(64), which are built
            ' from the slope.
            Poly_RB_Innen_1.AddPoint(Punkt(1))
            Poly_RB_Innen_1.AddPoint(Punkt(65))
            Poly_RB_Innen_1.AddPoint(Punkt(64))
            Detail.CreateHeatBoundary(BoundaryType.inside, Poly_RB_Innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            '-------------------------------------------------------------------------
            'Innere Randbedingung unterer Bereich
            '-------------------------------------------------------------------------
            Dim Poly_RB_Innen_2 As New Poly2
            ' Runs along y = 0, the top of layer 1, from x 0 to Dachdicke.
            Poly_RB_Innen_2.AddPoint(Punkt(1))
            Poly_RB_Innen_2.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(BoundaryType.inside, Poly_RB_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '-------------------------------------------------------------------------
            'Innere Randbedingung unterer Bereich
            '-------------------------------------------------------------------------
            Dim Poly_RB_Innen_50 As New Poly2
            ' With the coordinates from Detail_108002_Abmessungen, this goes up along x = 0 from
            ' Punkt(150) to Punkt(153), then horizontally to Punkt(103), which forms an L under
            ' Dachaufbau 1. It reuses the colour, text and values of the second inner boundary.
            Poly_RB_Innen_50.AddPoint(Punkt(150))
            Poly_RB_Innen_50.AddPoint(Punkt(153))
            Poly_RB_Innen_50.AddPoint(Punkt(103))
            Detail.CreateHeatBoundary(BoundaryType.inside, Poly_RB_Innen_50, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            '-------------------------------------------------------------------------
            'Materialabschnitte U-Wert
            '-------------------------------------------------------------------------
            Detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            ' Each section is drawn between the same point pair whose distance
            ' Detail_108002_Abmessungen stores in Wirkungslaenge. The factor 1.0 is passed the
            ' same for both sections.
            Detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)

            ' Item data 0 and 1 both select Psi and 2 selects PsiAndTau. Any other value leaves
            ' Detail.CalculationType unchanged.
            Select Case Berechnungsart
                Case 0, 1
                    'Psi Wert Berechnen
                    Detail.CalculationType = eCalculationType.Psi
                Case 2
                    'Psi / Tau Berechnen
                    Detail.CalculationType = eCalculationType.PsiAndTau
            End Select

            ' Dimension chains are added only for the Psi-only modes, so in mode 2 the effective
            ' lengths appear only in the U-value sections.
            If Berechnungsart = 0 Or Berechnungsart = 1 Then

                '-------------------------------------------------------------------------
                'Wirksame Längen
                '-------------------------------------------------------------------------
                Call Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW")
                ' Both chains use the offset -0.3. The chains share Punkt(221)/Punkt(222), which
                ' have the same coordinates, so together they form one continuous chain.
                Call Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            'Textangaben 

            Text_einfuegen(Detail, Punkt(210), My.Resources.Resources.Text_Beheizt, HAlignment.Center)
            ' The same heated-side text is placed twice: at Punkt(210) above the detail (y 0.4)
            ' and at Punkt(211) at mid-depth of the lower block. The detail name goes at
            ' Punkt(212).
            Text_einfuegen(Detail, Punkt(211), My.Resources.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(Detail, Punkt(212), My.Resources.Resources.Name_Auswahl_108_001, HAlignment.Center)

            'Positionsfahnen
            If Beschriftung = True Then
                ' Flags are drawn only when Beschriftung is True. Flags 1–3 use "SN" and flags 4–6
                ' use "WO", and each flag connects a point inside a layer with a label point.
                Call Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "SN")
                Call Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "SN")
                Call Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "SN")

                Call Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "4", "WO")
                Call Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "5", "WO")
                Call Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "6", "WO")
            End If

            ' ZoomAll comes after all elements exist, so the zoomed extent includes them.
            Detail.ZoomAll()

            ' The new view is activated before the form closes.
            Application.OnMdiChildActivate(Detail.ParentView)

            ' Closing comes last, so the form stays open when the view is Nothing or an exception
            ' occurs.
            Me.Close()

        Catch ex As Exception
            ' Shows the message and stack trace. Areas and boundaries already created before the
            ' failure are not removed here.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for this detail: calculation options, material selectors, thicknesses and
    ''' preview. Every selector is initialised before Vorlage_Vorschau runs.
    ''' </summary>
    Private Sub Detail_108002_Setzen()
        Berechungsart_Setzen(1, True, False, False, False, False, False)
        ' This count drives the selector activation, the thickness activation and the
        ' initialisation loop. It has to stay in step with the nine Materialdicke_N_setzen calls
        ' and the filled Material entries.
        Dim Anzahl_Material As Integer = 9
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Material(10) has indices 0..10, of which only 1..9 are filled. With Anzahl_Material = 10
        ' the loop would pass Nothing, and above 10 it would run past the array.
        Dim Material(10) As IAECMaterial
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        ' Putz and Multipor_WA are each looked up twice, once for selectors 4 and 7 and once for 6
        ' and 9, so each selector starts with its own result.
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        For MA As Integer = 1 To Anzahl_Material
            Auswahl_Material(MA).InitMaterialSelector(Material(MA))
        Next
        ' Each call passes three thicknesses, and in every call the first lies between the second
        ' and the third. For example, 0.05 lies within 0.03..0.15.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.15, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.2, 0.15, 0.3)
        Materialdicke_9_setzen(0.1, 0.05, 0.3)
        ' Runs last, after every selector has its material.
        Call Vorlage_Vorschau(108002)
    End Sub

    Private Sub Detail_108002_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator; on
        ' Windows the Replace changes nothing. Image.FromFile throws if the file is missing and
        ' keeps the file open until the Image is disposed.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\" & "C1Assistent" & "\Bild_108002.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Fills Punkt and Wirkungslaenge for this detail; a ReDim discards any earlier values first.
    ''' All lengths are in the units of the thickness boxes, and negative y goes downwards from the
    ''' top of layer 1.
    ''' </summary>
    Private Sub Detail_108002_Abmessungen()
        ' CSng parses the text with the current culture and throws on non-numeric input, with no
        ' handling here. The value is rounded to Single before widening, so 0.175 becomes about
        ' 0.17499999701976776.
        Dim Dicke_Mat_1 As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_Mat_2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_Mat_3 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_Mat_4 As Double = CSng(Dicke_Material_4.Text)                     'Endlattung
        Dim Dicke_Mat_5 As Double = CSng(Dicke_Material_5.Text)                     'Steher
        Dim Dicke_Mat_6 As Double = CSng(Dicke_Material_6.Text)
        Dim Dicke_Mat_7 As Double = CSng(Dicke_Material_7.Text)
        Dim Dicke_Mat_8 As Double = CSng(Dicke_Material_8.Text)
        Dim Dicke_Mat_9 As Double = CSng(Dicke_Material_9.Text)

        ' This fixed height of 0.5 is added to y for the top edge of the vertical strip and for
        ' the start of the sloped layers.
        Dim Endlattung As Double = 0.5
        ' Neigung is used as an angle in the same unit as the 90, 180 and 270 offsets added to it
        ' below.
        Dim Neigung As Double = CSng(Wert_Neigung.Text)
        Dim Dachdicke As Double
        ' Dachdicke is three times layers 4 to 7 combined, but at least 1. With the defaults 0.01
        ' + 0.175 + 0.1 + 0.015 = 0.3, times 3 = 0.9, so Dachdicke = 1. With Dicke_Mat_5 = 0.6 the
        ' sum is 0.725, so Dachdicke = 2.175.
        If (Dicke_Mat_4 + Dicke_Mat_5 + Dicke_Mat_6 + Dicke_Mat_7) * 3 > 1 Then
            Dachdicke = (Dicke_Mat_4 + Dicke_Mat_5 + Dicke_Mat_6 + Dicke_Mat_7) * 3
        Else
            Dachdicke = 1
        End If
        ' ReDim without Preserve clears both arrays, so every index that Detail_108001_Bauen reads
        ' must be set again below.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' The origin is the top inner corner. Punkt(2)..Punkt(4) span layers 1 and 2 from x 0 to
        ' Dachdicke; with the defaults, Punkt(2) = (0, -0.1).
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(3) = New Vector2(Dachdicke, 0)
        Punkt(4) = New Vector2(Dachdicke, 0 - Dicke_Mat_1 - Dicke_Mat_2)

        '----------------------------------------------------------------------
        'Unteransicht
        '----------------------------------------------------------------------
        Punkt(5) = New Vector2(0.02, 0)
        ' Punkt(5)..Punkt(8) lie on x = 0.02, at the top, under layer 1, at half of layer 2 and
        ' under layer 2. Punkt(9) and Punkt(10) repeat those depths at x = Dachdicke.
        Punkt(6) = New Vector2(0.02, 0 - Dicke_Mat_1)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_Mat_1 - Dicke_Mat_2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(9) = New Vector2(Dachdicke, 0 - Dicke_Mat_1)
        Punkt(10) = New Vector2(Dachdicke, 0 - Dicke_Mat_1 - Dicke_Mat_2 / 2)

        ' XWert = Gyposkartondicke
        Punkt(20) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        ' Punkt(20)..Punkt(23) form the strip between -Dicke_Mat_4 and -(Dicke_Mat_4 +
        ' Dicke_Mat_5), rising by Endlattung. With the defaults, Punkt(22) = (-0.185, 0.4).
        Punkt(21) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(22) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2 + Endlattung)
        Punkt(23) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 + Endlattung)

        Punkt(60) = New Vector2(0, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(61) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(62) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 + Endlattung)
        ' Punkt(63) is taken Dachdicke from Punkt(62) at angle Neigung. Punkt(64) is taken
        ' Dicke_Mat_4 from Punkt(63) at Neigung + 270, which is a quarter turn from the slope.
        Punkt(63) = New Vector2(Punkt_Polar(Neigung, Dachdicke, Punkt(62)))
        Punkt(64) = New Vector2(Punkt_Polar(Neigung + 270D, Dicke_Mat_4, Punkt(63)))
        ' The horizontal distance passed here is measured from Punkt(60), whose X is 0, to
        ' Punkt(64), so Punkt(65) is derived back along Neigung + 180 over that distance.
        Punkt(65) = New Vector2(Punkt_XWert_Winkel(Neigung + 180D, Punkt(64).X - Punkt(60).X, Punkt(64)))

        Punkt(80) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 + Endlattung)
        ' The same pattern is one layer further out: forward by Dachdicke, across by Dicke_Mat_8
        ' at Neigung + 90, and back by Dachdicke, so the outline has parallel sides.
        Punkt(81) = New Vector2(Punkt_Polar(Neigung, Dachdicke, Punkt(80)))
        Punkt(82) = New Vector2(Punkt_Polar(Neigung + 90D, Dicke_Mat_8, Punkt(81)))
        Punkt(83) = New Vector2(Punkt_Polar(Neigung + 180D, Dachdicke, Punkt(82)))

        Punkt(70) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 + Endlattung)
        Punkt(71) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2 + Endlattung)
        ' The X distance from Punkt(82) back to Punkt(71) is passed with Neigung + 180, which
        ' places Punkt(72) relative to the outer edge Punkt(71).
        Punkt(72) = New Vector2(Punkt_XWert_Winkel(Neigung + 180D, Punkt(82).X - Punkt(71).X, Punkt(82)))
        ' Punkt(73) takes the value of Punkt(83), so both areas share that corner.
        Punkt(73) = Punkt(83)

        ' Punkt(90) and Punkt(91) reuse corners of the adjacent areas, so only the Dicke_Mat_9
        ' offset at Neigung + 90 adds new geometry.
        Punkt(90) = Punkt(72)
        Punkt(91) = Punkt(82)
        Punkt(92) = New Vector2(Punkt_Polar(Neigung + 90D, Dicke_Mat_9, Punkt(91)))
        Punkt(93) = New Vector2(Punkt_XWert_Winkel(Neigung + 180D, Punkt(92).X - Punkt(72).X, Punkt(92)))

        '---------------------------------------------------------------------------------------------------------------
        '1 hierher zurück holen
        '---------------------------------------------------------------------------------------------------------------
        Punkt(100) = New Vector2(0 + Dachdicke, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        ' With the defaults these are x 1 and -0.185 and y -0.1 and -0.3, the rectangle for
        ' Dachaufbau 1.
        Punkt(101) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(102) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)
        Punkt(103) = New Vector2(0 + Dachdicke, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)

        ' These points repeat the depth band of Punkt(100)..Punkt(103), but only over the width of
        ' layer 7. With the defaults, x runs from -0.285 to -0.3.
        Punkt(130) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(131) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7, 0 - Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(132) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)
        Punkt(133) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)

        '-----------------------------------------------------------------------------------------------------------
        '2 hierher zurück holen
        '-----------------------------------------------------------------------------------------------------------
        Punkt(140) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        ' These lie a further Dachdicke below the layer-3 band. Punkt(143) is derived from
        ' Punkt(93) over the horizontal distance Dicke_Mat_6.
        Punkt(141) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(142) = Punkt(93)
        Punkt(143) = New Vector2(Punkt_XWert_Winkel(Neigung + 180D, Dicke_Mat_6, Punkt(142)))

        '----------------------------------------------------------------------------------------------------------
        '3 hierher zurück holen
        '----------------------------------------------------------------------------------------------------------
        Punkt(180) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(181) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(182) = Punkt(143)
        ' Punkt(183) continues one layer further out from Punkt(143) by Dicke_Mat_7. It is the
        ' shared end point of both effective lengths.
        Punkt(183) = New Vector2(Punkt_XWert_Winkel(Neigung + 180D, Dicke_Mat_7, Punkt(182)))

        '-----------------------------------------------------------------------------------------------------
        '4 Hierher zurück holen
        '-----------------------------------------------------------------------------------------------------
        Punkt(150) = New Vector2(0 + 0, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        ' Punkt(150)..Punkt(153), Punkt(160)..Punkt(163) and Punkt(170)..Punkt(173) cut the lower
        ' block into columns of width Dicke_Mat_4, Dicke_Mat_5 and Dicke_Mat_7, each Dachdicke
        ' tall.
        Punkt(151) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(152) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)
        Punkt(153) = New Vector2(0, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)

        Punkt(160) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(161) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(162) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)
        Punkt(163) = New Vector2(0 - Dicke_Mat_4, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)

        Punkt(170) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(171) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke)
        Punkt(172) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)
        Punkt(173) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)


        '----------------------------------------------------------------------------------------------------
        'Materialabschnitt_  U-Wert
        '----------------------------------------------------------------------------------------------------
        Punkt(200) = New Vector2(0, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke / 2)
        ' This horizontal section line lies at mid-height of the lower block, from x 0 to the
        ' outer face. With the defaults, y = -(0.05 + 0.05 + 0.2) - 0.5 = -0.8 and x runs 0 to
        ' -0.3.
        Punkt(201) = New Vector2(0 - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke / 2)

        ' Both ends are moved by half of Dachdicke along Neigung + 180 from the inner and outer
        ' sloped faces.
        Punkt(202) = New Vector2(Punkt_Polar(Neigung + 180D, Dachdicke / 2, Punkt(64)))
        Punkt(203) = New Vector2(Punkt_Polar(Neigung + 180D, Dachdicke / 2, Punkt(92)))

        '-----------------------------------------------------------------------------------------------------
        'Texte
        '-----------------------------------------------------------------------------------------------------
        Punkt(210) = New Vector2(Dachdicke / 2, 0.4)
        ' Punkt(211) lies at mid-depth of the lower block. Punkt(212) is centred between the
        ' outermost x of Punkt(171) and the x of Punkt(3), 0.3 above Punkt(91).
        Punkt(211) = New Vector2(Dachdicke / 2, 0 - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Dachdicke / 2)
        Punkt(212) = New Vector2((Punkt(171).X + Punkt(3).X) / 2, Punkt(91).Y + 0.3)
        '-----------------------------------------------------------------------------------------------------
        'Wirksame Längen
        '-----------------------------------------------------------------------------------------------------
        Punkt(220) = New Vector2(Punkt(180).X, Punkt(180).Y)
        ' Punkt(221) and Punkt(222) both copy Punkt(183), so the two effective lengths meet there.
        Punkt(221) = New Vector2(Punkt(183).X, Punkt(183).Y)
        Punkt(222) = New Vector2(Punkt(183).X, Punkt(183).Y)
        Punkt(223) = New Vector2(Punkt(92).X, Punkt(92).Y)

        '-----------------------------------------------------------------------------------------------------
        'Positionsfahnen
        '-----------------------------------------------------------------------------------------------------
        Punkt(240) = New Vector2(Dachdicke / 2 + 0.1, Punkt(3).Y - Dicke_Mat_1 / 2)
        ' Flags 1–3 start at mid-depth of layers 1, 2 and 3, x steps by 0.08, and all three end
        ' 0.2 above Punkt(3).Y. With the defaults, the start y values are -0.025, -0.075 and -0.2.
        Punkt(241) = New Vector2(Dachdicke / 2 + 0.1, Punkt(3).Y + 0.2)

        Punkt(242) = New Vector2(Dachdicke / 2 + 0.18, Punkt(3).Y - Dicke_Mat_1 - Dicke_Mat_2 / 2)
        Punkt(243) = New Vector2(Dachdicke / 2 + 0.18, Punkt(3).Y + 0.2)

        Punkt(244) = New Vector2(Dachdicke / 2 + 0.26, Punkt(3).Y - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 / 2)
        Punkt(245) = New Vector2(Dachdicke / 2 + 0.26, Punkt(3).Y + 0.2)

        ' Flags 4–6 start at mid-width of layers 4, 5 and 6 left of x 0. Their heights step by
        ' 0.08 (0.11, 0.19, 0.27), and all end at x 0.125.
        Punkt(246) = New Vector2(Punkt(1).X - Dicke_Mat_4 / 2, 0.11)
        Punkt(247) = New Vector2(Punkt(1).X + 0.125, 0.11)

        Punkt(248) = New Vector2(Punkt(1).X - Dicke_Mat_4 - Dicke_Mat_5 / 2, 0.19)
        Punkt(249) = New Vector2(Punkt(1).X + 0.125, 0.19)

        Punkt(250) = New Vector2(Punkt(1).X - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 / 2, 0.27)
        Punkt(251) = New Vector2(Punkt(1).X + 0.125, 0.27)

        ' This pair follows the same 0.08 step for layer 7.
        Punkt(252) = New Vector2(Punkt(1).X - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 - Dicke_Mat_7 / 2, 0.35000000000000003)
        Punkt(253) = New Vector2(Punkt(1).X + 0.125, 0.35000000000000003)

        'Wirkungslängen
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        ' Each length is the Punkt_Abstand of the pair that Detail_108001_Bauen uses for U-value
        ' sections and dimension chains. Index 0 of Wirkungslaenge is not set.
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub

End Class
