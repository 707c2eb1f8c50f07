' Builds two thermal-bridge details for this form from the thickness text boxes and material
' selectors. For detail 108010, Detail_108010_Abmessungen turns the entered thicknesses and slope
' into coordinates in the shared Punkt array and two lengths in Wirkungslaenge.
' Detail_108010_Bauen then reads those arrays to create heat areas, boundaries, U-value sections,
' dimensions and labels in a new PsiTherm view. For detail 108011, Detail_108011_Setzen configures
' six material selectors and thickness ranges, Detail_108011_Vorschau shows its preview image, and
' Detail_108011_Abmessungen fills Punkt and Wirkungslaenge the same way for four layers. Each
' Abmessungen routine re-dimensions both arrays, so it must run before anything reads them.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Computes the geometry of detail 108010 into the form-level arrays Punkt and Wirkungslaenge.
    ''' Three layer widths b_in_1..3 run along x from the origin, and the layer thicknesses are
    ''' stacked perpendicular to the slope. Any exception, such as non-numeric text in a thickness
    ''' box, is shown in a message box and the method returns.
    ''' </summary>
    Private Sub Detail_108010_Abmessungen()
        Try
            ' CSng parses with the current culture and yields a Single that is then widened to
            ' Double, so an entry of 0.175 arrives as about 0.17499999701976776, not exactly
            ' 0.175.
            Dim b_in_1 As Double = CSng(Dicke_Material_1.Text)
            Dim b_in_2 As Double = CSng(Dicke_Material_2.Text)
            Dim b_in_3 As Double = CSng(Dicke_Material_3.Text)
            ' Thickness boxes 4 and 5 feed the sloped layers, not the horizontal widths.
            Dim s_in_1 As Double = CSng(Dicke_Material_4.Text)
            Dim s_in_2 As Double = CSng(Dicke_Material_5.Text)
            ' A fixed plaster width and label gap, used only to shift points 70..93 to the left of
            ' the b_in_1+b_in_2 line.
            Dim Putz As Double = 0.07
            Dim Abstand_Beschriftung As Double = 0.03
            Dim Wert_Neigung As Double = CSng(Me.Wert_Neigung.Text)
            Dim hoehe_in As Double
            ' The model height is three times the total width but never less than 1: widths
            ' 0.24+0.1+0.05 give 1.17, while 0.175+0.1+0.015 give 0.87, which is raised to 1.
            If (b_in_1 + b_in_2 + b_in_3) * 3 > 1 Then
                hoehe_in = (b_in_1 + b_in_2 + b_in_3) * 3
            Else
                hoehe_in = 1
            End If
            ' ReDim without Preserve discards every point and length from an earlier detail, so
            ' stale entries cannot carry over; indices 0..300 are available, and the numbering is
            ' grouped by the part each point belongs to.
            ReDim Punkt(300)
            ReDim Wirkungslaenge(2)
            'Innenecke
            Punkt(1) = New CyMath.Vector2(0, 0)
            ' Punkt(1..6) outline the first layer: the vertical edge at x=0 runs down to hoehe_in,
            ' with a parallel edge b_in_1 to the right.
            Punkt(2) = New CyMath.Vector2(0, 0 - hoehe_in)
            Punkt(3) = New CyMath.Vector2(0 + b_in_1, 0 - hoehe_in)
            ' Punkt(6) lies hoehe_in from the origin at angle Wert_Neigung+180, and Punkt(5) lies
            ' b_in_1 further at Wert_Neigung+90; with a slope of 45 these directions are 225 and
            ' 135 degrees.
            Punkt(6) = New CyMath.Vector2(New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 180, hoehe_in, Punkt(1))))
            Punkt(5) = New CyMath.Vector2(New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, b_in_1, Punkt(6))))
            ' The x-offset passed is the horizontal gap from Punkt(5) to the first layer's right
            ' edge at Punkt(3), taken along the slope angle.
            Punkt(4) = New CyMath.Vector2(New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung,
                                                                  Punkt(3).x - Punkt(5).x, Punkt(5))))
            ' Punkt(10..13) bound the second layer between x=b_in_1 and x=b_in_1+b_in_2; its top
            ' corner Punkt(13) reuses the y of Punkt(10).
            Punkt(10) = Punkt(4)
            Punkt(11) = New CyMath.Vector2(0 + b_in_1, 0 - hoehe_in)
            Punkt(12) = New CyMath.Vector2(0 + b_in_1 + b_in_2, 0 - hoehe_in)
            Punkt(13) = New CyMath.Vector2(0 + b_in_1 + b_in_2, Punkt(10).y)
            ' Punkt(20..23) form a band of thickness s_in_1, offset perpendicular to the slope
            ' from the edge Punkt(5)-Punkt(4).
            Punkt(20) = Punkt(4)
            Punkt(21) = Punkt(5)
            Punkt(22) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, s_in_1, Punkt(21)))
            Punkt(23) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, s_in_1, Punkt(20)))
            ' Punkt(60..63) form the next band, offset by s_in_1 from Punkt(22); each long edge is
            ' extended along the slope until its x reaches Punkt(12).x.
            Punkt(61) = Punkt(22)
            Punkt(62) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, s_in_1, Punkt(61)))
            Punkt(60) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, Punkt(12).x - Punkt(61).x, Punkt(61)))
            Punkt(63) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, Punkt(12).x - Punkt(62).x, Punkt(62)))
            ' Punkt(40..43) bound the third layer of width b_in_3, starting at the outer band
            ' corner Punkt(63).
            Punkt(40) = Punkt(63)
            Punkt(41) = New CyMath.Vector2(0 + b_in_1 + b_in_2, 0 - hoehe_in)
            Punkt(42) = New CyMath.Vector2(0 + b_in_1 + b_in_2 + b_in_3, 0 - hoehe_in)
            Punkt(43) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, b_in_3, Punkt(40)))
            ' Punkt(50..52) form a triangle: Punkt(50) is 0.02 along the slope from Punkt(23),
            ' Punkt(51) projects it horizontally onto x=b_in_1+b_in_2, and Punkt(52) is the band
            ' corner Punkt(60).
            Punkt(50) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung, 0.02, Punkt(23)))
            Punkt(51) = New CyMath.Vector2(0 + b_in_1 + b_in_2, Punkt(50).y)
            Punkt(52) = Punkt(60)
            ' Punkt(70) and Punkt(74) sit Putz+Abstand_Beschriftung = 0.1 left of the second
            ' layer's right edge; for example, with b_in_1+b_in_2 = 0.275 they lie at x = 0.175.
            Punkt(70) = New CyMath.Vector2(Punkt(13).x - Abstand_Beschriftung - Putz, Punkt(13).y)
            Punkt(71) = Punkt(10)
            Punkt(72) = Punkt(23)
            Punkt(73) = Punkt(50)
            Punkt(74) = New CyMath.Vector2(Punkt(51).x - Abstand_Beschriftung - Putz, Punkt(51).y)
            ' Points 80..83 span the 0.07-wide strip left of that edge, and points 90..93 span the
            ' 0.03-wide strip left of that; in the same example x runs from 0.205 to 0.275 and
            ' from 0.175 to 0.205.
            Punkt(80) = New CyMath.Vector2(Punkt(51).x - Putz, Punkt(51).y)
            Punkt(81) = New CyMath.Vector2(Punkt(13).x - Putz, Punkt(13).y)
            Punkt(82) = Punkt(13)
            Punkt(83) = Punkt(51)
            Punkt(90) = New CyMath.Vector2(Punkt(51).x - Putz - Abstand_Beschriftung, Punkt(51).y)
            Punkt(91) = New CyMath.Vector2(Punkt(13).x - Putz - Abstand_Beschriftung, Punkt(13).y)
            Punkt(92) = Punkt(81)
            Punkt(93) = Punkt(80)
            'Wirkungslängen
            Punkt(200) = New CyMath.Vector2(0, 0 - (hoehe_in / 2))
            Punkt(201) = New CyMath.Vector2(0 + b_in_1 + b_in_2 + b_in_3, 0 - hoehe_in / 2)
            Punkt(202) = New CyMath.Vector2(New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, hoehe_in / 2, Punkt(6))))
            Punkt(203) = New CyMath.Vector2(New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, hoehe_in / 2, Punkt(62))))
            ' These are text anchors. Punkt(210) is at (-hoehe_in/2, -hoehe_in/1.5), for example
            ' (-0.5, about -0.667) for height 1. Punkt(212) lies midway in x between Punkt(62) and
            ' Punkt(43), and 0.5 above Punkt(43).
            Punkt(210) = New CyMath.Vector2(0 - hoehe_in / 2, 0 - hoehe_in / 1.5)
            Punkt(212) = New CyMath.Vector2((Punkt(62).x + Punkt(43).x) / 2, Punkt(43).y + 0.5)
            ' These are the endpoints for both dimension chains and effective lengths: the outer
            ' edge of the third layer, and the span from Punkt(62) to Punkt(43).
            Punkt(220) = Punkt(42)
            Punkt(221) = Punkt(43)
            Punkt(222) = Punkt(62)
            Punkt(223) = Punkt(43)
            'Beschriftung
            Punkt(240) = New CyMath.Vector2(Punkt(2).x + b_in_1 / 2, 0 - hoehe_in / 2 - 0.1)
            Punkt(241) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.1)
            Punkt(242) = New CyMath.Vector2(Punkt(2).x + b_in_1 + b_in_2 / 2, 0 - hoehe_in / 2 - 0.18)
            Punkt(243) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.18)
            Punkt(244) = New CyMath.Vector2(Punkt(2).x + b_in_1 + b_in_2 + b_in_3 / 2, 0 - hoehe_in / 2 - 0.26)
            Punkt(245) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.26)
            ' The flags for the sloped layers sit at x = -hoehe_in/2 + 0.1 and + 0.18, at y =
            ' s_in_1/2 and s_in_1+s_in_2/2, with their other ends at y = -0.2.
            Punkt(246) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.1, 0 + s_in_1 / 2)
            Punkt(247) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.1, -0.2)
            Punkt(248) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.18, 0 + s_in_1 + s_in_2 / 2)
            Punkt(249) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.18, -0.2)
            'Wirkungslänge
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
            Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
        Catch ex As Exception
            ' Reports the failure to the user; the exception is not rethrown.
            MsgBox(ex.Message & " / " & ex.StackTrace, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the PsiTherm model for detail 108010: it computes the geometry, opens a new view,
    ''' turns point groups into heat areas, and adds boundaries, U-value sections, optional
    ''' dimensions and labels. It then zooms, activates the view and closes this form. On any
    ''' exception the message box appears and the form stays open, because Me.Close is skipped.
    ''' </summary>
    Private Sub Detail_108010_Bauen()
        Try
            Dim Berechnungsart As Integer
            ' The calculation mode is the integer stored with the selected combo entry, not the
            ' entry's position in the list.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' This call must come before any use of Punkt or Wirkungslaenge below, since it
            ' re-dimensions and refills both arrays.
            Detail_108010_Abmessungen()
            'PsiTherm3D-Ansicht erstellen
            Dim v As CyCore.IView = CyCore.Application.ActiveView
            Dim psiDetail As PlugIns.PsiTherm.IPsiDetailElement =
                PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(v, 20)
            ' If no view was created, the method returns without building anything and leaves the
            ' form open.
            If psiDetail Is Nothing Then
                Exit Sub
            End If
            'Materialinfos einlesen
            Dim Material_beheizt As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material_Stein_1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Stein_2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_Stein_3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            ' This local variable hides the member of the same name that Detail_108011_Setzen
            ' passes to FindMaterial.
            Dim Material_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim Material_unbeheizt As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Mo1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Mo2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial
            'inneres Mauerwerk
            Dim mauerWerk1 As New CyMath.Geo2D.Poly2
            mauerWerk1.AddPoint(Punkt(1))
            mauerWerk1.AddPoint(Punkt(2))
            mauerWerk1.AddPoint(Punkt(3))
            mauerWerk1.AddPoint(Punkt(4))
            mauerWerk1.AddPoint(Punkt(5))
            mauerWerk1.AddPoint(Punkt(6))
            psiDetail.CreateHeatArea(mauerWerk1, Material_beheizt, False, PlugIns.PsiTherm.eMeshDensity.Standard, False)
            'Verstärkung
            Dim Wand_2 As New CyMath.Geo2D.Poly2
            Wand_2.AddPoint(Punkt(10))
            Wand_2.AddPoint(Punkt(11))
            Wand_2.AddPoint(Punkt(12))
            Wand_2.AddPoint(Punkt(13))
            psiDetail.CreateHeatArea(Wand_2, Material_Stein_1, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)
            'Sturz
            Dim Draufsicht_Sturz As New CyMath.Geo2D.Poly2
            Draufsicht_Sturz.AddPoint(Punkt(40))
            Draufsicht_Sturz.AddPoint(Punkt(41))
            Draufsicht_Sturz.AddPoint(Punkt(42))
            Draufsicht_Sturz.AddPoint(Punkt(43))
            psiDetail.CreateHeatArea(Draufsicht_Sturz, Material_Stein_2, False, PlugIns.PsiTherm.eMeshDensity.Standard, False)
            'Restauflager
            Dim Ansicht_Auflager As New CyMath.Geo2D.Poly2
            Ansicht_Auflager.AddPoint(Punkt(20))
            Ansicht_Auflager.AddPoint(Punkt(21))
            Ansicht_Auflager.AddPoint(Punkt(22))
            Ansicht_Auflager.AddPoint(Punkt(23))
            psiDetail.CreateHeatArea(Ansicht_Auflager, Material_Stein_3, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)
            'Dämmung
            Dim Ansicht_Daemmung As New CyMath.Geo2D.Poly2
            Ansicht_Daemmung.AddPoint(Punkt(60))
            Ansicht_Daemmung.AddPoint(Punkt(61))
            Ansicht_Daemmung.AddPoint(Punkt(62))
            Ansicht_Daemmung.AddPoint(Punkt(63))
            psiDetail.CreateHeatArea(Ansicht_Daemmung, Material_Daemmung, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)
            ' Daemmung_einfuegen receives the same four band corners, reordered as 61, 60, 62, 63.
            Daemmung_einfuegen(psiDetail, Punkt(61), Punkt(60), Punkt(62), Punkt(63))
            'Ansicht_innere_Verstärkung
            Dim Ansicht_innere_Verstaerkung As New CyMath.Geo2D.Poly2
            Ansicht_innere_Verstaerkung.AddPoint(Punkt(80))
            Ansicht_innere_Verstaerkung.AddPoint(Punkt(81))
            Ansicht_innere_Verstaerkung.AddPoint(Punkt(82))
            Ansicht_innere_Verstaerkung.AddPoint(Punkt(83))
            ' The thin strips beside the second layer's edge use Fine meshing, while the wide
            ' bands above use Coarse.
            psiDetail.CreateHeatArea(Ansicht_innere_Verstaerkung, Material_Stein_1, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            'Ansicht_innerer_Putz
            Dim Ansicht_innerer_Putz As New CyMath.Geo2D.Poly2
            Ansicht_innerer_Putz.AddPoint(Punkt(90))
            Ansicht_innerer_Putz.AddPoint(Punkt(91))
            Ansicht_innerer_Putz.AddPoint(Punkt(92))
            Ansicht_innerer_Putz.AddPoint(Punkt(93))
            psiDetail.CreateHeatArea(Ansicht_innerer_Putz, Mo2, False, PlugIns.PsiTherm.eMeshDensity.Standard, False)
            ' The 0.03-wide plaster strip gets the same call, with its points ordered 90, 91, 93,
            ' 92.
            Daemmung_einfuegen(psiDetail, Punkt(90), Punkt(91), Punkt(93), Punkt(92))
            'Beschnitt
            Dim Ansicht_Beschnitt As New CyMath.Geo2D.Poly2
            ' This area has only three points: the triangle between Punkt(50), Punkt(51) and the
            ' band corner Punkt(60).
            Ansicht_Beschnitt.AddPoint(Punkt(50))
            Ansicht_Beschnitt.AddPoint(Punkt(51))
            Ansicht_Beschnitt.AddPoint(Punkt(52))
            psiDetail.CreateHeatArea(Ansicht_Beschnitt, Material_Stein_1, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            'Ansicht_Putz
            Dim Ansicht_Putz As New CyMath.Geo2D.Poly2
            ' A five-point outline runs from the second layer's top corner, shifted 0.1 left,
            ' around to Punkt(74), and is filled with the unheated material.
            Ansicht_Putz.AddPoint(Punkt(70))
            Ansicht_Putz.AddPoint(Punkt(71))
            Ansicht_Putz.AddPoint(Punkt(72))
            Ansicht_Putz.AddPoint(Punkt(73))
            Ansicht_Putz.AddPoint(Punkt(74))
            psiDetail.CreateHeatArea(Ansicht_Putz, Material_unbeheizt, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            'Verweis auf nächsten unit
            Dim Außen_Unit_1 As New CyMath.Geo2D.Poly2
            ' Outside boundaries lie on the far edge of the third layer and on
            ' Punkt(62)-Punkt(43); inside boundaries lie on the slope edge Punkt(1)-Punkt(6) and
            ' the vertical edge Punkt(2)-Punkt(1). Each boundary takes its colour, text and four
            ' values from the form's RB_ members.
            Außen_Unit_1.AddPoint(Punkt(42))
            Außen_Unit_1.AddPoint(Punkt(43))
            psiDetail.CreateHeatBoundary(
                PlugIns.PsiTherm.BoundaryType.outside, Außen_Unit_1,
                RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            Dim Außen_Unit_2 As New CyMath.Geo2D.Poly2
            Außen_Unit_2.AddPoint(Punkt(62))
            Außen_Unit_2.AddPoint(Punkt(43))
            psiDetail.CreateHeatBoundary(
                PlugIns.PsiTherm.BoundaryType.outside, Außen_Unit_2,
                RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)
            'Verweis auf vorherigen unit
            Dim Innen_Unit_1 As New CyMath.Geo2D.Poly2
            Innen_Unit_1.AddPoint(Punkt(1))
            Innen_Unit_1.AddPoint(Punkt(6))
            psiDetail.CreateHeatBoundary(
                PlugIns.PsiTherm.BoundaryType.inside, Innen_Unit_1,
                RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            Dim Innen_Unit_2 As New CyMath.Geo2D.Poly2
            Innen_Unit_2.AddPoint(Punkt(2))
            Innen_Unit_2.AddPoint(Punkt(1))
            psiDetail.CreateHeatBoundary(
                PlugIns.PsiTherm.BoundaryType.inside, Innen_Unit_2,
                RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'U-Wert-Wärmeflussabschnitt
            Dim Wirkungslaenge_Schnitt1_Anfang As CyMath.Vector2 = Punkt(200)
            Dim Wirkungslaenge_Schnitt1_Ende As CyMath.Vector2 = Punkt(201)
            psiDetail.CreateUValueSection(Wirkungslaenge_Schnitt1_Anfang, Wirkungslaenge_Schnitt1_Ende, "U1", Wirkungslaenge(1), 1)
            Dim Wirkungslaenge_Schnitt2_Anfang As CyMath.Vector2 = Punkt(202)
            Dim Wirkungslaenge_Schnitt2_Ende As CyMath.Vector2 = Punkt(203)
            psiDetail.CreateUValueSection(Wirkungslaenge_Schnitt2_Anfang, Wirkungslaenge_Schnitt2_Ende, "U2", Wirkungslaenge(2), 1)
            'Berechungsart
            Select Case Berechnungsart
                Case 0, 1
                    psiDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.TwoDimensional
                Case 2
                    psiDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.ThreeDimensional
            End Select
            'Vermassung
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                'Vermassung Wärmeutragender Schnitt
                Masskette_einfuegen(psiDetail, Punkt(220), Punkt(221), 0.3, "AAW")
                'Vermassung mittlere Wanddicke
                Masskette_einfuegen(psiDetail, Punkt(222), Punkt(223), -0.3, "AD")
            End If
            'Beschriftung
            Text_einfuegen(psiDetail, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(psiDetail, Punkt(212), My.Resources.Name_Auswahl_108_010, CyGUI.Drawing.HAlignment.Center)
            ' Numbered flags 1..3 mark the three width layers and flags 4..5 the two sloped
            ' layers, using the anchor pairs 240..249.
            If Beschriftung = True Then
                Fahne_einfuegen(psiDetail, Punkt(240), Punkt(241), "1", "OW")
                Fahne_einfuegen(psiDetail, Punkt(242), Punkt(243), "2", "OW")
                Fahne_einfuegen(psiDetail, Punkt(244), Punkt(245), "3", "OW")
                Fahne_einfuegen(psiDetail, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(psiDetail, Punkt(248), Punkt(249), "5", "NS")
            End If
            'Darstellung anpassen
            psiDetail.ZoomAll()
            'neue PsiThermView aktivieren, damit man sie sofort sieht
            CyCore.Application.OnMdiChildActivate(psiDetail.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 108011. It sets the calculation options, enables six material
    ''' selectors and thickness boxes, preloads database materials and default thicknesses, then
    ''' shows the preview. Errors are only reported in a message box.
    ''' </summary>
    Private Sub Detail_108011_Setzen()
        Try
            Dim Anzahl_Anzueigende_Materialauswahlbuttons As Integer
            ' Only indices 1..6 of this array are assigned and read by the loop below; index 0 and
            ' indices 7..10 stay unset.
            Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial
            Berechungsart_Setzen(1, True, False, False, False, False, False, 20, 10, 45)
            ' This one count drives how many selectors and thickness boxes are enabled and how
            ' many selectors the loop initialises; raising it above 6 would pass Material entries
            ' that were never assigned.
            Anzahl_Anzueigende_Materialauswahlbuttons = 6
            Materialauswahl_aktivieren(Anzahl_Anzueigende_Materialauswahlbuttons)
            Materialdicke_aktivieren(Anzahl_Anzueigende_Materialauswahlbuttons)
            ' Slots 1 and 4 both receive the material found under Material_Putz.
            Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
            Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
            Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
            Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
            Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
            Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)
            For i As Integer = 1 To Anzahl_Anzueigende_Materialauswahlbuttons
                Auswahl_Material(i).InitMaterialSelector(Material(i))
            Next
            ' In every call the first number lies between the other two; for example, box 2 gets
            ' 0.175, between 0.1 and 0.6.
            Materialdicke_1_setzen(0.01, 0.002, 0.05)
            Materialdicke_2_setzen(0.175, 0.1, 0.6)
            Materialdicke_3_setzen(0.1, 0.05, 0.3)
            Materialdicke_4_setzen(0.015, 0.002, 0.05)
            Materialdicke_5_setzen(0.2, 0.12, 0.3)
            Materialdicke_6_setzen(0.1, 0.05, 0.3)
            Vorlage_Vorschau(108011)
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the image path from the application folder and replaces every backslash with the
    ''' platform's separator, so the same literal works where the separator is '/'. Image.FromFile
    ''' throws if the file is missing, there is no handler here, and the file stays locked while the
    ''' image is in use.
    ''' </summary>
    Private Sub Detail_108011_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_108011.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Uses the same construction as Detail_108010_Abmessungen, but with four width layers
    ''' b_in_1..b_in_4 and the sloped layers read from boxes 5 and 6. It has no exception handler,
    ''' so a non-numeric entry propagates to the caller.
    ''' </summary>
    Private Sub Detail_108011_Abmessungen()
        Dim b_in_1 As Double = CSng(Dicke_Material_1.Text)
        Dim b_in_2 As Double = CSng(Dicke_Material_2.Text)
        Dim b_in_3 As Double = CSng(Dicke_Material_3.Text)
        Dim b_in_4 As Double = CSng(Dicke_Material_4.Text)
        Dim s_in_1 As Double = CSng(Dicke_Material_5.Text)
        Dim s_in_2 As Double = CSng(Dicke_Material_6.Text)
        Dim Wert_Neigung As Double = CSng(Me.Wert_Neigung.Text)
        Dim hoehe_in As Double
        ' The height is three times the sum of the four widths, with a minimum of 1: widths
        ' 0.2+0.175+0.1+0.05 = 0.525 give 1.575.
        If (b_in_1 + b_in_2 + b_in_3 + b_in_4) * 3 > 1 Then
            hoehe_in = (b_in_1 + b_in_2 + b_in_3 + b_in_4) * 3
        Else
            hoehe_in = 1
        End If
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        'Unten
        Punkt(1) = New CyMath.Vector2(0, 0)
        Punkt(2) = New CyMath.Vector2(0, 0 - hoehe_in)
        Punkt(3) = New CyMath.Vector2(0 + b_in_1, 0 - hoehe_in)
        Punkt(6) = New CyMath.Vector2(New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 180, hoehe_in, Punkt(1))))
        Punkt(5) = New CyMath.Vector2(New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, b_in_1, Punkt(6))))
        Punkt(4) = New CyMath.Vector2(New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung,
                                                                  Punkt(3).x - Punkt(5).x, Punkt(5))))
        Punkt(10) = Punkt(4)
        Punkt(11) = New CyMath.Vector2(0 + b_in_1, 0 - hoehe_in)
        Punkt(12) = New CyMath.Vector2(0 + b_in_1 + b_in_2, 0 - hoehe_in)
        Punkt(13) = New CyMath.Vector2(0 + b_in_1 + b_in_2, Punkt(10).y)
        Punkt(20) = Punkt(4)
        Punkt(21) = Punkt(5)
        Punkt(22) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, s_in_1, Punkt(21)))
        Punkt(23) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, s_in_1, Punkt(20)))
        Punkt(61) = Punkt(22)
        Punkt(62) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung + 90, s_in_1, Punkt(61)))
        Punkt(60) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, Punkt(12).x - Punkt(61).x, Punkt(61)))
        Punkt(63) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, Punkt(12).x - Punkt(62).x, Punkt(62)))
        ' The width layers chain outward. Punkt(30..33) bound the third layer starting at
        ' Punkt(63), and Punkt(40..43) bound the fourth starting at Punkt(33); each is extended
        ' along the slope by its own width.
        Punkt(30) = Punkt(63)
        Punkt(31) = New CyMath.Vector2(0 + b_in_1 + b_in_2, 0 - hoehe_in)
        Punkt(32) = New CyMath.Vector2(0 + b_in_1 + b_in_2 + b_in_3, 0 - hoehe_in)
        Punkt(33) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, b_in_3, Punkt(30)))
        Punkt(40) = Punkt(33)
        Punkt(41) = New CyMath.Vector2(0 + b_in_1 + b_in_2 + b_in_3, 0 - hoehe_in)
        Punkt(42) = New CyMath.Vector2(0 + b_in_1 + b_in_2 + b_in_3 + b_in_4, 0 - hoehe_in)
        Punkt(43) = New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, b_in_4, Punkt(40)))
        Punkt(50) = New CyMath.Vector2(Punkt_Polar(Wert_Neigung, 0.02, Punkt(23)))
        Punkt(51) = New CyMath.Vector2(0 + b_in_1 + b_in_2, Punkt(50).y)
        Punkt(52) = Punkt(60)
        ' Here points 70..74 follow the second layer's edge exactly, with no plaster offset, and
        ' no points 80..93 are defined.
        Punkt(70) = Punkt(13)
        Punkt(71) = Punkt(10)
        Punkt(72) = Punkt(23)
        Punkt(73) = Punkt(50)
        Punkt(74) = Punkt(51)
        'Wirkungslängen
        Punkt(200) = New CyMath.Vector2(0, 0 - (hoehe_in / 2))
        ' The horizontal cut now spans all four widths. Points 220..223 are set as in detail
        ' 108010, so the lengths measure the fourth layer's outer edge and Punkt(62)-Punkt(43).
        Punkt(201) = New CyMath.Vector2(0 + b_in_1 + b_in_2 + b_in_3 + b_in_4, 0 - hoehe_in / 2)
        Punkt(202) = New CyMath.Vector2(New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, hoehe_in / 2, Punkt(6))))
        Punkt(203) = New CyMath.Vector2(New CyMath.Vector2(Punkt_XWert_Winkel(Wert_Neigung, hoehe_in / 2, Punkt(62))))
        Punkt(210) = New CyMath.Vector2(0 - hoehe_in / 2, 0 - hoehe_in / 1.5)
        Punkt(212) = New CyMath.Vector2((Punkt(62).x + Punkt(43).x) / 2, Punkt(43).y + 0.5)
        Punkt(220) = Punkt(42)
        Punkt(221) = Punkt(43)
        Punkt(222) = Punkt(62)
        Punkt(223) = Punkt(43)
        'Beschriftung
        Punkt(240) = New CyMath.Vector2(Punkt(2).x + b_in_1 / 2, 0 - hoehe_in / 2 - 0.1)
        Punkt(241) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.1)
        Punkt(242) = New CyMath.Vector2(Punkt(2).x + b_in_1 + b_in_2 / 2, 0 - hoehe_in / 2 - 0.18)
        Punkt(243) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.18)
        Punkt(244) = New CyMath.Vector2(Punkt(2).x + b_in_1 + b_in_2 + b_in_3 / 2, 0 - hoehe_in / 2 - 0.26)
        Punkt(245) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.26)
        Punkt(246) = New CyMath.Vector2(Punkt(2).x + b_in_1 + b_in_2 + b_in_3 + b_in_4 / 2, 0 - hoehe_in / 2 - 0.34)
        Punkt(247) = New CyMath.Vector2(Punkt(2).x - 0.2, 0 - hoehe_in / 2 - 0.34)
        Punkt(248) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.1, 0 + s_in_1 / 2)
        Punkt(249) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.1, -0.2)
        Punkt(250) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.18, 0 + s_in_1 + s_in_2 / 2)
        Punkt(251) = New CyMath.Vector2(0 - hoehe_in / 2 + 0.18, -0.2)
        'Wirkungslänge
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub

End Class
