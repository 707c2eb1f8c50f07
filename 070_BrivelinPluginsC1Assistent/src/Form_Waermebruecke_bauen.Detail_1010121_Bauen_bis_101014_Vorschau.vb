' Builds a thermal-bridge model in a new PsiTherm view and sets up the form for a further detail.
' Detail_1010121_Bauen first calls Detail_1010121_Abmessungen, which must fill the Punkt
' coordinates that every polygon, boundary, U-value section, dimension chain, text and flag below
' reads. It then adds material areas from the form's material selectors, boundary conditions and
' annotations, zooms, activates the view and closes the form. Detail_101014_Setzen sets the
' calculation options, ten material selectors and thickness rows, then requests the template
' preview. Detail_101014_Vorschau loads the preview picture from the plugin folder.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen

    Inherits System.Windows.Forms.Form

    Private Sub Detail_1010121_Bauen()
        Try
            Dim Berechnungsart As Integer
            ' The value is the ItemData stored with the selected entry, not its list position. The
            ' Select Case and the dimension-chain test further down both depend on it.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Geometrie Erzeugung
            Detail_1010121_Abmessungen()

            Dim Aktive_View As IView = CyCore.Application.ActiveView
            Dim psiObj As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Aktive_View, 20.0)
            ' If no view is created, the routine returns without building anything, without a
            ' message, and leaves the form open.
            If psiObj Is Nothing Then Exit Sub

            ' Materialdefinition
            Dim Wdam_Wolle As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Beton_Putz As IAECMaterial = Auswahl_Material(2).AecMaterial
            ' Selector 2 feeds three variables, so one choice sets the material of all three
            ' concrete areas.
            Dim Beton_Azushub As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Beton_Mauer As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim flaechen_Daemmung As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Holz As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Dampfsperre As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim EPS As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Ausgleich As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Profil As IAECMaterial = Auswahl_Material(8).AecMaterial
            ' The two hidden placeholder materials come from a separate selector array, indexed
            ' from 0.
            Dim Unbeheizt_Dummy As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Boden_Dummy As IAECMaterial = Auswahl_Material_unsichtbar(1).AecMaterial
            ' Materialdefinition Ende

            Dim p As Poly2

            ' A fresh Poly2 is made before each area so that the points of one outline are not
            ' added to the next.
            p = New Poly2()
            p.AddPoint(Punkt(5))
            p.AddPoint(Punkt(6))
            p.AddPoint(Punkt(9))
            p.AddPoint(Punkt(3))
            psiObj.CreateHeatArea(p, Wdam_Wolle, False, eMeshDensity.Fein, False)
            p = New Poly2()
            p.AddPoint(Punkt(1))
            p.AddPoint(Punkt(2))
            p.AddPoint(Punkt(8))
            p.AddPoint(Punkt(5))
            psiObj.CreateHeatArea(p, Beton_Putz, False, eMeshDensity.Mittel, False)
            ' The insulation helper runs right after the concrete area and gets three of that
            ' area's corner points.
            Daemmung_einfuegen(psiObj, Punkt(1), Punkt(2), Punkt(5))
            p = New Poly2()
            p.AddPoint(Punkt(6))
            p.AddPoint(Punkt(8))
            p.AddPoint(Punkt(4))
            p.AddPoint(Punkt(9))
            psiObj.CreateHeatArea(p, Beton_Azushub, False, eMeshDensity.Fein, False)
            ' This concrete area gets two insulation calls, sharing point 10.
            Daemmung_einfuegen(psiObj, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(psiObj, Punkt(7), Punkt(10), Punkt(9))

            '-------------------------------
            p = New Poly2()
            p.AddPoint(Punkt(20))
            p.AddPoint(Punkt(21))
            p.AddPoint(Punkt(22))
            p.AddPoint(Punkt(23))
            psiObj.CreateHeatArea(p, Holz, False, eMeshDensity.Mittel, False)

            p = New Poly2()
            p.AddPoint(Punkt(30))
            p.AddPoint(Punkt(31))
            p.AddPoint(Punkt(32))
            p.AddPoint(Punkt(33))
            psiObj.CreateHeatArea(p, Dampfsperre, False, eMeshDensity.Grob, False)

            p = New Poly2()
            p.AddPoint(Punkt(40))
            p.AddPoint(Punkt(41))
            p.AddPoint(Punkt(42))
            p.AddPoint(Punkt(43))
            psiObj.CreateHeatArea(p, EPS, False, eMeshDensity.Mittel, False)

            p = New Poly2()
            p.AddPoint(Punkt(100))
            p.AddPoint(Punkt(101))
            p.AddPoint(Punkt(102))
            p.AddPoint(Punkt(103))
            psiObj.CreateHeatArea(p, flaechen_Daemmung, False, eMeshDensity.Grob, False)

            p = New Poly2()
            p.AddPoint(Punkt(140))
            p.AddPoint(Punkt(141))
            p.AddPoint(Punkt(142))
            p.AddPoint(Punkt(143))
            psiObj.CreateHeatArea(p, EPS, False, eMeshDensity.Mittel, False)

            p = New Poly2()
            p.AddPoint(Punkt(130))
            p.AddPoint(Punkt(131))
            p.AddPoint(Punkt(132))
            p.AddPoint(Punkt(133))
            psiObj.CreateHeatArea(p, Dampfsperre, False, eMeshDensity.Fein, False)

            p = New Poly2()
            p.AddPoint(Punkt(120))
            p.AddPoint(Punkt(121))
            p.AddPoint(Punkt(122))
            p.AddPoint(Punkt(123))
            psiObj.CreateHeatArea(p, Beton_Mauer, False, eMeshDensity.Mittel, False)
            Daemmung_einfuegen(psiObj, Punkt(120), Punkt(123), Punkt(121))

            p = New Poly2()
            p.AddPoint(Punkt(110))
            p.AddPoint(Punkt(111))
            p.AddPoint(Punkt(112))
            p.AddPoint(Punkt(113))
            psiObj.CreateHeatArea(p, Unbeheizt_Dummy, False, eMeshDensity.Mittel, False)

            '-------------------------------
            p = New Poly2()
            ' These two wood outlines have six corners each, unlike the four-corner rectangles
            ' above.
            p.AddPoint(Punkt(60))
            p.AddPoint(Punkt(61))
            p.AddPoint(Punkt(56))
            p.AddPoint(Punkt(57))
            p.AddPoint(Punkt(58))
            p.AddPoint(Punkt(59))
            psiObj.CreateHeatArea(p, Holz, False, eMeshDensity.Mittel, False)

            p = New Poly2()
            p.AddPoint(Punkt(62))
            p.AddPoint(Punkt(63))
            p.AddPoint(Punkt(64))
            p.AddPoint(Punkt(65))
            p.AddPoint(Punkt(66))
            p.AddPoint(Punkt(67))
            psiObj.CreateHeatArea(p, Holz, False, eMeshDensity.Mittel, False)

            '-------------------------------
            p = New Poly2()
            p.AddPoint(Punkt(70))
            p.AddPoint(Punkt(71))
            p.AddPoint(Punkt(75))
            p.AddPoint(Punkt(74))
            psiObj.CreateHeatArea(p, Boden_Dummy, False, eMeshDensity.Grob, False)

            p = New Poly2()
            p.AddPoint(Punkt(72))
            p.AddPoint(Punkt(73))
            p.AddPoint(Punkt(77))
            p.AddPoint(Punkt(76))
            psiObj.CreateHeatArea(p, Ausgleich, False, eMeshDensity.Grob, False)

            p = New Poly2()
            p.AddPoint(Punkt(80))
            p.AddPoint(Punkt(81))
            p.AddPoint(Punkt(84))
            p.AddPoint(Punkt(85))
            p.AddPoint(Punkt(86))
            p.AddPoint(Punkt(87))
            psiObj.CreateHeatArea(p, EPS, False, eMeshDensity.Mittel, False)

            p = New Poly2()
            p.AddPoint(Punkt(90))
            p.AddPoint(Punkt(91))
            p.AddPoint(Punkt(82))
            p.AddPoint(Punkt(83))
            p.AddPoint(Punkt(88))
            p.AddPoint(Punkt(89))
            psiObj.CreateHeatArea(p, EPS, False, eMeshDensity.Mittel, False)

            p = New Poly2()
            p.AddPoint(Punkt(50))
            p.AddPoint(Punkt(51))
            p.AddPoint(Punkt(52))
            p.AddPoint(Punkt(53))
            ' The Profil area is the only call here that passes True as the last argument.
            psiObj.CreateHeatArea(p, Profil, False, eMeshDensity.Mittel, True)

            p = New Poly2()
            p.AddPoint(Punkt(150))
            p.AddPoint(Punkt(151))
            p.AddPoint(Punkt(152))
            p.AddPoint(Punkt(153))
            ' EPS1 reads selector 0, which the material block above does not use. This is also the
            ' only area created with True as the third argument.
            Dim EPS1 As IAECMaterial = Auswahl_Material(0).AecMaterial
            psiObj.CreateHeatArea(p, EPS1, True, eMeshDensity.Grob, False)
            ' Materialdefinition Ende


            ' Randbedingungen
            p = New Poly2()
            ' The outside boundary runs along corners of the two six-point EPS areas (82, 91, 90
            ' and 85, 84) and ends at point 42, a corner of the EPS area 40 to 43.
            p.AddPoint(Punkt(82))
            p.AddPoint(Punkt(91))
            p.AddPoint(Punkt(90))
            p.AddPoint(Punkt(85))
            p.AddPoint(Punkt(84))
            p.AddPoint(Punkt(42))
            psiObj.CreateHeatBoundary(BoundaryType.outside, p, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            p = New Poly2()
            p.AddPoint(Punkt(23))
            p.AddPoint(Punkt(1))
            ' The inside boundary is built as two segments meeting at point 1 (23 to 1, then 1 to
            ' 3), both with the same RB_Innen_2 settings.
            psiObj.CreateHeatBoundary(BoundaryType.inside, p, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            p = New Poly2()
            p.AddPoint(Punkt(1))
            p.AddPoint(Punkt(3))
            psiObj.CreateHeatBoundary(BoundaryType.inside, p, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            p = New Poly2()
            p.AddPoint(Punkt(103))
            p.AddPoint(Punkt(60))
            ' The two unheated boundaries use different parameter sets, _3 for this segment and _2
            ' for the polyline along the wood parts.
            psiObj.CreateHeatBoundary(BoundaryType.Unbeheizt, p, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)
            p = New Poly2()
            p.AddPoint(Punkt(60))
            p.AddPoint(Punkt(59))
            p.AddPoint(Punkt(58))
            p.AddPoint(Punkt(65))
            p.AddPoint(Punkt(64))
            p.AddPoint(Punkt(63))
            psiObj.CreateHeatBoundary(BoundaryType.Unbeheizt, p, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)
            ' Randbedingungen Ende
            psiObj.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            ' Both sections take their length from Wirkungslaenge. The last argument is 1.0 for U1
            ' and 0.6 for U2.
            psiObj.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 0.6)
            ' For example, ItemData 2 selects the combined 2D and 3D calculation. Any value other
            ' than 0, 1 or 2 leaves CalculationType as the new view set it.
            Select Case Berechnungsart
                Case 0, 1
                    psiObj.CalculationType = eCalculationType.PsiTwoD
                Case 2
                    psiObj.CalculationType = eCalculationType.PsiTwoD_and_ThreeD
            End Select
            ' Dimension chains are added only in the cases that select PsiTwoD.
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                Masskette_einfuegen(psiObj, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(psiObj, Punkt(222), Punkt(223), -0.3, "AG")
            End If
            Text_einfuegen(psiObj, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(psiObj, Punkt(211), My.Resources.Text_Unbeheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(psiObj, Punkt(212), My.Resources.Name_Auswahl_101_012_unbeheizt, CyGUI.Drawing.HAlignment.Center)
            ' The flag numbers run in order except for the last two: points 252/253 get "8" and
            ' 254/255 get "7".
            If Beschriftung Then
                Fahne_einfuegen(psiObj, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(psiObj, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(psiObj, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(psiObj, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(psiObj, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(psiObj, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(psiObj, Punkt(252), Punkt(253), "8", "WO")
                Fahne_einfuegen(psiObj, Punkt(254), Punkt(255), "7", "WO")
            End If

            ' Zooming, activating the view and closing the form happen only when every step above
            ' succeeded.
            psiObj.ZoomAll()
            CyCore.Application.OnMdiChildActivate(psiObj.ParentView)
            Me.Close()

        Catch ex As Exception
            ' Any exception while building is only shown as a message, so the form stays open.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Detail_101014_Setzen()
        ' The array has indices 0 to 10. Only 1 to anzahl are filled and passed on, so anzahl must
        ' not exceed 10.
        Dim materialien(10) As IAECMaterial
        Dim anzahl As Integer
        Berechungsart_Setzen(2, False, False, False, True, False, False)
        ' The same count enables the material selectors and thickness rows and bounds the
        ' initialisation loop.
        anzahl = 10
        Materialauswahl_aktivieren(anzahl)
        Materialdicke_aktivieren(anzahl)

        materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        ' Slots 4 and 7 both use the plaster material, 5 and 8 the same masonry, and 2 and 9 the
        ' insulation, so each pair of selectors starts on the same material.
        materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        materialien(9) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        materialien(10) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        For i As Integer = 1 To anzahl
            Auswahl_Material(i).InitMaterialSelector(materialien(i))
        Next i

        ' In each of the first eight rows, the first value lies between the second and the third.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.24, 0.175, 0.6)
        ' Rows 9 and 10 get all zeros, even though material selectors 9 and 10 are enabled.
        Materialdicke_9_setzen(0, 0, 0)
        Materialdicke_10_setzen(0, 0, 0)

        ' The preview is requested with the detail number as an integer.
        Vorlage_Vorschau(101014)
    End Sub

    Private Sub Detail_101014_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator
        ' character. A missing file makes Image.FromFile throw, and nothing here catches it.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101014-beheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
End Class
