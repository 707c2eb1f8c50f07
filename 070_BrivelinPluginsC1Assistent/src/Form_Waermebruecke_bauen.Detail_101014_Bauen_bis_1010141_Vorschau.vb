' Builds thermal-bridge detail 101014 as a PsiTherm view from the form's inputs and shows its
' preview picture. Detail_1010141_Setzen prepares the form: it fixes the calculation-type options,
' enables ten material selectors, seeds them from the material database, sets the thickness values
' and calls Vorlage_Vorschau(1010141). Detail_1010141_Vorschau puts the preview image into
' PictureBox_Vorschau. Detail_101014_Bauen later reads the selectors and the chosen calculation
' type back from the form. It turns the Punkt coordinates into heat areas, boundaries, U-value
' sections, dimension chains, texts and flags, and closes the form once all of that succeeds.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Brivelin.Plugins.PsiTherm
Imports Brivelin.Plugins.PsiTherm.PsiTherm
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "PSITHERM-Details"

#Region "Deklaration der Details"

    'Deklaration der Detail 101014 (unbeheizter Raum)



#End Region

#Region "Auswahl-Combo"

    ''' <summary>
    ''' Creates the whole detail in one pass. The order matters: the view must exist before any
    ''' element is added to it, and Me.Close runs only as the last step, so an early exit or an
    ''' exception leaves the form open for another try.
    ''' </summary>
    Private Sub Detail_101014_Bauen()

        Try
            ' The item data of the selected entry, not its list position, decides below whether
            ' the result is psi or FRsi and whether dimension chains are drawn.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs before any Punkt entry is read. Every area, boundary, U-value section, chain,
            ' text and flag below takes its coordinates from Punkt by fixed index.
            Detail_101014_Abmessungen()

            ' Neue PsiTherm-View
            Dim View As CyCore.IView = cyCore.Application.ActiveView
            ' Nothing is returned when no view can be made. The check below then leaves without
            ' closing the form and without an error message.
            Dim PsiDetail As IPsiDetailElement = PsiThermObject.CreatePsiThermView(View, 20)

            ' Prüfe ob PsiDetail erfolgreich erstellt wurde
            If PsiDetail Is Nothing Then
                ' Abbruch
                Exit Sub
            End If

            ' Material aus Auswahl ermitteln
            Dim AussenMauerwerk_Ziegel30 As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Selector 2 feeds three locals, so Estrich_Daemm, Daemmung_TD_0400 and
            ' Daemmung_WA_0040 hold the same material. Which area gets which material is decided
            ' only by the CreateHeatArea calls, not by these local names.
            Dim Estrich_Daemm As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Daemmung_TD_0400 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Daemmung_WA_0040 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Decke_Ytong_175 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Mauerwerk_Ziegel As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Mauerwerk_Ziegel_mittig As IAECMaterial = Auswahl_Material(5).AecMaterial

            Dim Estrich_24 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Putz_15 As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Mauerwerk_Ziegel_15 As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Daemmung_unsichtbar As IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim Fenster As IAECMaterial = Auswahl_Material(10).AecMaterial

            ' These two come from the separate list Auswahl_Material_unsichtbar, indices 0 and 1,
            ' which Detail_1010141_Setzen does not initialise.
            Dim Mauerwerk_Ziegel_unsichtbar_30 As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Mauerwerk_Ziegel_unsichtbar_15 As IAECMaterial = Auswahl_Material_unsichtbar(1).AecMaterial

            ' Fläche Estrich
            Dim HA_Estrich As New Poly2
            ' Corners are added in boundary order, so each Poly2 is a closed outline taken point
            ' by point from Punkt. Shared indices join neighbouring areas; for example, Punkt(5)
            ' is a corner here and also a corner of the insulation area below.
            HA_Estrich.AddPoint(Punkt(5))
            HA_Estrich.AddPoint(Punkt(6))
            HA_Estrich.AddPoint(Punkt(9))
            HA_Estrich.AddPoint(Punkt(3))
            PsiDetail.CreateHeatArea(HA_Estrich, AussenMauerwerk_Ziegel30, False, eMeshDensity.high, False)

            ' Fläche Dämmung
            Dim HA_Daemmung_TD_0400 As New Poly2
            HA_Daemmung_TD_0400.AddPoint(Punkt(1))
            HA_Daemmung_TD_0400.AddPoint(Punkt(2))
            HA_Daemmung_TD_0400.AddPoint(Punkt(8))
            HA_Daemmung_TD_0400.AddPoint(Punkt(5))
            PsiDetail.CreateHeatArea(HA_Daemmung_TD_0400, Estrich_Daemm, False, eMeshDensity.low, False)

            Daemmung_einfuegen(PsiDetail, Punkt(1), Punkt(2), Punkt(5))

            ' Fläche Dämmung
            Dim HA_Daemmung_WA_0040 As New Poly2
            HA_Daemmung_WA_0040.AddPoint(Punkt(6))
            HA_Daemmung_WA_0040.AddPoint(Punkt(8))
            HA_Daemmung_WA_0040.AddPoint(Punkt(4))
            HA_Daemmung_WA_0040.AddPoint(Punkt(9))
            PsiDetail.CreateHeatArea(HA_Daemmung_WA_0040, Daemmung_TD_0400, False, eMeshDensity.high, False)

            Daemmung_einfuegen(PsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(PsiDetail, Punkt(7), Punkt(10), Punkt(9))

            ' Fläche Decke
            Dim HA_Decke As New Poly2
            HA_Decke.AddPoint(Punkt(20))
            HA_Decke.AddPoint(Punkt(21))
            HA_Decke.AddPoint(Punkt(22))
            HA_Decke.AddPoint(Punkt(23))
            PsiDetail.CreateHeatArea(HA_Decke, Mauerwerk_Ziegel, False, eMeshDensity.low, False)
            ' Fläche Mauerwerk
            Dim HA_Mauerwerk As New Poly2
            HA_Mauerwerk.AddPoint(Punkt(30))
            HA_Mauerwerk.AddPoint(Punkt(31))
            HA_Mauerwerk.AddPoint(Punkt(32))
            HA_Mauerwerk.AddPoint(Punkt(33))
            PsiDetail.CreateHeatArea(HA_Mauerwerk, Mauerwerk_Ziegel_mittig, False, eMeshDensity.ultrahigh, False)

            ' Fläche Estrich_Daemmung
            Dim HA_Estrich_Daemmung As New Poly2
            HA_Estrich_Daemmung.AddPoint(Punkt(43))
            HA_Estrich_Daemmung.AddPoint(Punkt(42))
            HA_Estrich_Daemmung.AddPoint(Punkt(45))
            HA_Estrich_Daemmung.AddPoint(Punkt(44))
            PsiDetail.CreateHeatArea(HA_Estrich_Daemmung, Estrich_24, False, eMeshDensity.high, False)
            Daemmung_einfuegen(PsiDetail, Punkt(44), Punkt(43), Punkt(45))

            ' Fläche Estrich_Decke
            Dim HA_Estrich_Decke As New Poly2
            HA_Estrich_Decke.AddPoint(Punkt(72))
            HA_Estrich_Decke.AddPoint(Punkt(89))
            HA_Estrich_Decke.AddPoint(Punkt(88))
            HA_Estrich_Decke.AddPoint(Punkt(83))
            PsiDetail.CreateHeatArea(HA_Estrich_Decke, Daemmung_unsichtbar, False, eMeshDensity.high, False)

            Daemmung_einfuegen(PsiDetail, Punkt(72), Punkt(89), Punkt(83))

            ' Fläche Putz
            Dim HA_Putz As New Poly2
            HA_Putz.AddPoint(Punkt(50))
            HA_Putz.AddPoint(Punkt(51))
            HA_Putz.AddPoint(Punkt(52))
            HA_Putz.AddPoint(Punkt(53))
            PsiDetail.CreateHeatArea(HA_Putz, Putz_15, False, eMeshDensity.low, False)

            Dim HA_Decke_FB1 As New Poly2
            HA_Decke_FB1.AddPoint(Punkt(100))
            HA_Decke_FB1.AddPoint(Punkt(101))
            HA_Decke_FB1.AddPoint(Punkt(102))
            HA_Decke_FB1.AddPoint(Punkt(103))
            PsiDetail.CreateHeatArea(HA_Decke_FB1, Decke_Ytong_175, False, eMeshDensity.ultrahigh, False)

            Dim HA_Decke_FB2 As New Poly2
            HA_Decke_FB2.AddPoint(Punkt(140))
            HA_Decke_FB2.AddPoint(Punkt(141))
            HA_Decke_FB2.AddPoint(Punkt(142))
            HA_Decke_FB2.AddPoint(Punkt(143))
            PsiDetail.CreateHeatArea(HA_Decke_FB2, Putz_15, False, eMeshDensity.low, False)

            Dim HA_Decke_FB3 As New Poly2
            HA_Decke_FB3.AddPoint(Punkt(130))
            HA_Decke_FB3.AddPoint(Punkt(131))
            HA_Decke_FB3.AddPoint(Punkt(132))
            HA_Decke_FB3.AddPoint(Punkt(133))
            PsiDetail.CreateHeatArea(HA_Decke_FB3, Mauerwerk_Ziegel_mittig, False, eMeshDensity.high, False)

            Dim HA_Decke_FB4 As New Poly2
            HA_Decke_FB4.AddPoint(Punkt(110))
            HA_Decke_FB4.AddPoint(Punkt(111))
            HA_Decke_FB4.AddPoint(Punkt(112))
            HA_Decke_FB4.AddPoint(Punkt(113))
            PsiDetail.CreateHeatArea(HA_Decke_FB4, Mauerwerk_Ziegel_unsichtbar_30, False, eMeshDensity.high, False)

            'erste Dämmung
            Dim HA_Daemmung_TD_0400_3_1 As New Poly2
            ' Six points make an outline with more than four corners. Punkt 60, 59 and 58 reappear
            ' in the inside boundary Innen2_3, so that boundary runs along this area's edge.
            HA_Daemmung_TD_0400_3_1.AddPoint(Punkt(60))
            HA_Daemmung_TD_0400_3_1.AddPoint(Punkt(61))
            HA_Daemmung_TD_0400_3_1.AddPoint(Punkt(56))
            HA_Daemmung_TD_0400_3_1.AddPoint(Punkt(57))
            HA_Daemmung_TD_0400_3_1.AddPoint(Punkt(58))
            HA_Daemmung_TD_0400_3_1.AddPoint(Punkt(59))
            PsiDetail.CreateHeatArea(HA_Daemmung_TD_0400_3_1, Mauerwerk_Ziegel, False, eMeshDensity.low, False)

            'zweite Dämmung
            Dim HA_Daemmung_TD_0400_3_2 As New Poly2
            HA_Daemmung_TD_0400_3_2.AddPoint(Punkt(62))
            HA_Daemmung_TD_0400_3_2.AddPoint(Punkt(63))
            HA_Daemmung_TD_0400_3_2.AddPoint(Punkt(64))
            HA_Daemmung_TD_0400_3_2.AddPoint(Punkt(65))
            HA_Daemmung_TD_0400_3_2.AddPoint(Punkt(66))
            HA_Daemmung_TD_0400_3_2.AddPoint(Punkt(67))
            PsiDetail.CreateHeatArea(HA_Daemmung_TD_0400_3_2, Mauerwerk_Ziegel, False, eMeshDensity.low, False)

            Dim HA_Decke_FB4_2 As New Poly2
            HA_Decke_FB4_2.AddPoint(Punkt(70))
            HA_Decke_FB4_2.AddPoint(Punkt(71))
            HA_Decke_FB4_2.AddPoint(Punkt(75))
            HA_Decke_FB4_2.AddPoint(Punkt(74))
            PsiDetail.CreateHeatArea(HA_Decke_FB4_2, Mauerwerk_Ziegel_unsichtbar_15, False, eMeshDensity.ultrahigh, False)

            Dim HA_Decke_FB5_1 As New Poly2
            HA_Decke_FB5_1.AddPoint(Punkt(72))
            HA_Decke_FB5_1.AddPoint(Punkt(73))
            HA_Decke_FB5_1.AddPoint(Punkt(77))
            HA_Decke_FB5_1.AddPoint(Punkt(76))
            PsiDetail.CreateHeatArea(HA_Decke_FB5_1, Mauerwerk_Ziegel_15, False, eMeshDensity.ultrahigh, False)

            Dim HA_Decke_FB5_2 As New Poly2
            HA_Decke_FB5_2.AddPoint(Punkt(80))
            HA_Decke_FB5_2.AddPoint(Punkt(81))
            HA_Decke_FB5_2.AddPoint(Punkt(84))
            HA_Decke_FB5_2.AddPoint(Punkt(85))
            HA_Decke_FB5_2.AddPoint(Punkt(86))
            HA_Decke_FB5_2.AddPoint(Punkt(87))
            PsiDetail.CreateHeatArea(HA_Decke_FB5_2, Putz_15, False, eMeshDensity.low, False)

            ' Shares Punkt 83, 88 and 89 with HA_Estrich_Decke and Punkt 82, 90 and 91 with the
            ' outside boundary Aussen1, so the void sits between the screed area and the outside
            ' edge.
            Dim HA_Decke_void As New Poly2
            HA_Decke_void.AddPoint(Punkt(90))
            HA_Decke_void.AddPoint(Punkt(91))
            HA_Decke_void.AddPoint(Punkt(82))
            HA_Decke_void.AddPoint(Punkt(83))
            HA_Decke_void.AddPoint(Punkt(88))
            HA_Decke_void.AddPoint(Punkt(89))
            PsiDetail.CreateHeatArea(HA_Decke_void, Putz_15, False, eMeshDensity.low, False)

            Dim HA_Grundplatte As New Poly2
            HA_Grundplatte.AddPoint(Punkt(95))
            HA_Grundplatte.AddPoint(Punkt(96))
            HA_Grundplatte.AddPoint(Punkt(97))
            HA_Grundplatte.AddPoint(Punkt(98))
            ' This is the only area here passed True as its last argument.
            PsiDetail.CreateHeatArea(HA_Grundplatte, Fenster, False, eMeshDensity.high, True)

            Dim HA_Putz_0_15 As New Poly2
            HA_Putz_0_15.AddPoint(Punkt(150))
            HA_Putz_0_15.AddPoint(Punkt(151))
            HA_Putz_0_15.AddPoint(Punkt(152))
            HA_Putz_0_15.AddPoint(Punkt(153))
            ' Selector 0 is read only here, and Detail_1010141_Setzen fills only selectors 1 to
            ' 10. This is also the only area passed True as its third argument.
            Dim Putz_0_15 As IAECMaterial = Auswahl_Material(0).AecMaterial
            PsiDetail.CreateHeatArea(HA_Putz_0_15, Putz_0_15, True, eMeshDensity.ultrahigh, False)

            'Randbedingungen
            Dim Aussen1 As New Poly2
            ' Runs along the outer edges of the areas: 82, 91 and 90 are corners of HA_Decke_void,
            ' 85 and 84 of HA_Decke_FB5_2, and 52 of HA_Putz.
            Aussen1.AddPoint(Punkt(82))
            Aussen1.AddPoint(Punkt(91))
            Aussen1.AddPoint(Punkt(90))
            Aussen1.AddPoint(Punkt(85))
            Aussen1.AddPoint(Punkt(84))
            Aussen1.AddPoint(Punkt(52))
            PsiDetail.CreateHeatBoundary(BoundaryType.outside, Aussen1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Innen2 As New Poly2
            ' Innen2, Innen2_1, Innen2_2 and Innen2_3 all use the same RB_Innen_2 settings.
            ' Splitting them into pieces still chains the points, e.g. Innen2 ends at Punkt(1),
            ' where Innen2_1 starts.
            Innen2.AddPoint(Punkt(23))
            Innen2.AddPoint(Punkt(1))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen2_1 As New Poly2
            Innen2_1.AddPoint(Punkt(1))
            Innen2_1.AddPoint(Punkt(3))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen2_1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen2_2 As New Poly2
            Innen2_2.AddPoint(Punkt(103))
            Innen2_2.AddPoint(Punkt(60))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen2_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen2_3 As New Poly2
            Innen2_3.AddPoint(Punkt(60))
            Innen2_3.AddPoint(Punkt(59))
            Innen2_3.AddPoint(Punkt(58))
            Innen2_3.AddPoint(Punkt(65))
            Innen2_3.AddPoint(Punkt(64))
            Innen2_3.AddPoint(Punkt(63))

            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen2_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Creates three U-value sections named U1 to U3. Each one takes its length from the
            ' matching Wirkungslaenge entry and a factor of 1.0.
            PsiDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            PsiDetail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)
            PsiDetail.CreateUValueSection(Punkt(204), Punkt(205), "U3", Wirkungslaenge(3), 1.0)

            ' Values 0 and 1 both give a psi calculation, and 2 gives FRsi. Any other value leaves
            ' CalculationType untouched here.
            Select Case Berechnungsart
                Case 0, 1
                    PsiDetail.CalculationType = PsiTherm.eCalculationType.psi
                Case 2
                    PsiDetail.CalculationType = PsiTherm.eCalculationType.FRsi
                Case Else

            End Select


            ' The same range as the psi case above. For example, Berechnungsart = 2 gives FRsi and
            ' no dimension chains, while 0 or 1 gives psi with four chains, each offset by -0.3.
            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then
                ' Erste Masskettelinie
                Masskette_einfuegen(PsiDetail, Punkt(220), Punkt(221), -0.3, "AAW1")
                ' Zweite Masskettelinie
                Masskette_einfuegen(PsiDetail, Punkt(222), Punkt(223), -0.3, "AAW2")
                ' Dritte Masskettelinie
                Masskette_einfuegen(PsiDetail, Punkt(224), Punkt(225), -0.3, "AW")
                ' Vierte Masskettelinie
                Masskette_einfuegen(PsiDetail, Punkt(226), Punkt(227), -0.3, "AAW2")
            End If

            ' Punkt(210) and Punkt(211) both get the Text_Beheizt label. Punkt(212) gets the name
            ' of this detail.
            Text_einfuegen(PsiDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Left)
            Text_einfuegen(PsiDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Left)
            Text_einfuegen(PsiDetail, Punkt(212), My.Resources.Name_Auswahl_101_014, HAlignment.Left)

            ' Flags are added only when Beschriftung is set. The number texts do not follow the
            ' point order: label "10" takes Punkt 254/255, and labels "8" and "9" follow it.
            If Beschriftung = True Then

                Fahne_einfuegen(PsiDetail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(254), Punkt(255), "10", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(256), Punkt(257), "8", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(258), Punkt(259), "9", "WO")

            End If

            ' Zooms so the whole detail is in view, then passes the view's ParentView to
            ' OnMdiChildActivate before the form closes.
            PsiDetail.ZoomAll()
            cyCore.Application.OnMdiChildActivate(PsiDetail.ParentView)

            Me.Close()
        Catch ex As Exception
            ' Any failure after the view exists leaves the partly built view as it is. Only the
            ' message is shown, and the form stays open because Me.Close is skipped.
            MsgBox(ex.Message)
        End Try



    End Sub

#End Region

#Region "Setzen der Details"

    ''' <summary>
    ''' Sets up the form for this detail. The material selectors filled here are the ones
    ''' Detail_101014_Bauen reads through Auswahl_Material.
    ''' </summary>
    Private Sub Detail_1010141_Setzen()

        Dim Anzahl_Materialien As Integer
        ' Declared with upper bound 10, so there are eleven slots, indices 0 to 10. The loop below
        ' uses only 1 to 10, and slot 0 stays Nothing.
        Dim AuswahlMaterial(10) As IAECMaterial

        Berechungsart_Setzen(2, False, False, False, True, False, False)

        ' The count drives the enabling calls and the loop bound, so all three stay in step.
        ' Raising it past 10 would index beyond AuswahlMaterial.
        Anzahl_Materialien = 10
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Several selectors get the same database entry: positions 4 and 7 both get Material_Putz,
        ' 5 and 8 Material_Mauerwerk_YTONG_WD, and 2 and 9 Material_Daemmung.
        AuswahlMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        AuswahlMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AuswahlMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        AuswahlMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AuswahlMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        AuswahlMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        AuswahlMaterial(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AuswahlMaterial(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        AuswahlMaterial(9) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AuswahlMaterial(10) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        ' Position n of the database results goes to selector n, so the selector index must match
        ' the material slot above.
        For Position As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(Position).InitMaterialSelector(AuswahlMaterial(Position))
        Next Position

        ' In each call from 1 to 8, the first value lies between the other two, e.g. 0.05 between
        ' 0.03 and 0.15. Calls 9 and 10 pass zero for all three.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.24, 0.175, 0.6)
        Materialdicke_9_setzen(0.00, 0.00, 0.00)
        Materialdicke_10_setzen(0.00, 0.00, 0.00)

        Vorlage_Vorschau(1010141)

    End Sub

    Private Sub Detail_1010141_Vorschau()

        ' Builds the path under the application directory with backslashes, then swaps each
        ' backslash for the platform's separator. If the file is missing, Image.FromFile throws,
        ' and nothing here catches it.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101014-unbeheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

#End Region

#End Region

End Class
