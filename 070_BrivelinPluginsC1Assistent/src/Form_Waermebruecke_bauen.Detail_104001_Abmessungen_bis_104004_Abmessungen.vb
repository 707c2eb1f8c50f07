' Computes the 2D geometry of thermal bridge details 104001 and 104004 from the thickness text
' boxes, builds the PsiTherm model for 104001, and sets up the material selectors and preview for
' 104004. Each Abmessungen routine rebuilds the form's shared Punkt and Wirkungslaenge arrays, and
' the Bauen routine turns those points into heat areas, boundaries and annotations.
' Detail_104001_Bauen therefore has to call Detail_104001_Abmessungen before it reads any point.
' Point indices are a convention shared by both routines: 1–23 and 30–63 outline the construction,
' 100-series points mirror it, and 200-series points place sections, texts and labels.
#Region "Imports type-lib-references"
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility
#End Region

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Psi_Bauen_Module"


#Region "Öffentliche_Variablen"

#End Region

    ''' <summary>
    ''' Fills Punkt with the outline of detail 104001. The upper part lies at x ≥ 0 below y = 0, the
    ''' vertical wall layers run upward from it, and a mirrored lower part sits to the left of the
    ''' wall.
    ''' </summary>
    Private Sub Detail_104001_Abmessungen()
        ' CSng parses the text with the current culture and throws on non-numeric input. The
        ' Single result is then widened to Double, so values carry single precision; 0.1 becomes
        ' roughly 0.100000001.
        Dim Dicke_Daemmung As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_Holz As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_OSB As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_Mauer As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_Putz As Double = CSng(Dicke_Material_5.Text)
        ' Total wall width, made of layer 4, then layer 5, then layer 4 again. The mirrored part
        ' on the left is shifted by exactly this amount, so it meets the outermost wall face.
        Dim Versatz_Wand_y As Double = Dicke_Mauer + Dicke_Putz + Dicke_Mauer
        Dim Laenge As Double
        ' The model extends to three times the horizontal build-up, but never less than 1. For
        ' example, 0.1 + 0.05 + 0.02 = 0.17 gives 0.51 and is raised to 1, while 0.4 total gives
        ' 1.2.
        If (Dicke_Daemmung + Dicke_Holz + Dicke_OSB) * 3 > 1 Then
            Laenge = (Dicke_Daemmung + Dicke_Holz + Dicke_OSB) * 3
        Else
            Laenge = 1
        End If

        ' ReDim without Preserve discards all points from any earlier detail, so only the indices
        ' set below are valid for this detail.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Corners of the upper horizontal part: x from 0 to Laenge, y from 0 down to -(layer 1 +
        ' layer 2).
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Dicke_Daemmung - Dicke_Holz)
        Punkt(3) = New Vector2(Laenge, 0)
        Punkt(4) = New Vector2(Laenge, -Dicke_Daemmung - Dicke_Holz)
        ' A 0.02-wide vertical strip at x = 0 to 0.02 separates the end of the part from the main
        ' layers. Points 7 and 10 mark mid-height of layer 2 for the insulation inserts.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Dicke_Daemmung)
        Punkt(7) = New Vector2(0.02, -Dicke_Daemmung - Dicke_Holz / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_Daemmung - Dicke_Holz)
        Punkt(9) = New Vector2(Laenge, -Dicke_Daemmung)
        Punkt(10) = New Vector2(Laenge, -Dicke_Daemmung - Dicke_Holz / 2)
        Punkt(11) = New Vector2(0 + Laenge, -Dicke_Daemmung - Dicke_Holz)
        ' Layer 3 forms a band directly below both parts. It spans the full width from x =
        ' -Versatz_Wand_y - Laenge to x = Laenge.
        Punkt(14) = New Vector2(0 - Versatz_Wand_y - Laenge, -Dicke_Daemmung - Dicke_Holz)
        Punkt(15) = New Vector2(0 - Versatz_Wand_y - Laenge, -Dicke_Daemmung - Dicke_Holz - Dicke_OSB)
        Punkt(18) = New Vector2(0 + Laenge, -Dicke_Daemmung - Dicke_Holz - Dicke_OSB)
        Punkt(20) = New Vector2(0, -Dicke_Daemmung - Dicke_Holz)
        ' The three vertical wall layers stand side by side from x = 0 leftward, each rising from
        ' the top of the band to y = Laenge. Point 61 ends at x = -Versatz_Wand_y, where the
        ' mirrored part begins.
        Punkt(21) = New Vector2(0 - Dicke_Mauer, -Dicke_Daemmung - Dicke_Holz)
        Punkt(22) = New Vector2(0 - Dicke_Mauer, 0 + Laenge)
        Punkt(23) = New Vector2(0, 0 + Laenge)
        Punkt(30) = New Vector2(0 - Dicke_Mauer, -Dicke_Daemmung - Dicke_Holz)
        Punkt(31) = New Vector2(0 - Dicke_Mauer - Dicke_Putz, -Dicke_Daemmung - Dicke_Holz)
        Punkt(32) = New Vector2(0 - Dicke_Mauer - Dicke_Putz, 0 + Laenge)
        Punkt(33) = New Vector2(0 - Dicke_Mauer, 0 + Laenge)
        Punkt(60) = New Vector2(0 - Dicke_Mauer - Dicke_Putz, -Dicke_Daemmung - Dicke_Holz)
        Punkt(61) = New Vector2(0 - Dicke_Mauer - Dicke_Putz - Dicke_Mauer, -Dicke_Daemmung - Dicke_Holz)
        Punkt(62) = New Vector2(0 - Dicke_Mauer - Dicke_Putz - Dicke_Mauer, 0 + Laenge)
        Punkt(63) = New Vector2(0 - Dicke_Mauer - Dicke_Putz, 0 + Laenge)

        ' Mirror image of points 1–10, reflected about the wall, with x counted leftward from
        ' -Versatz_Wand_y.
        Punkt(101) = New Vector2(0 - Versatz_Wand_y, 0)
        Punkt(102) = New Vector2(0 - Versatz_Wand_y, -Dicke_Daemmung - Dicke_Holz)
        Punkt(103) = New Vector2(0 - Versatz_Wand_y - Laenge, 0)
        Punkt(104) = New Vector2(0 - Versatz_Wand_y - Laenge, -Dicke_Daemmung - Dicke_Holz)
        Punkt(105) = New Vector2(0 - Versatz_Wand_y - 0.02, 0)
        Punkt(106) = New Vector2(0 - Versatz_Wand_y - 0.02, -Dicke_Daemmung)
        Punkt(107) = New Vector2(0 - Versatz_Wand_y - 0.02, -Dicke_Daemmung - Dicke_Holz / 2)
        Punkt(108) = New Vector2(0 - Versatz_Wand_y - 0.02, -Dicke_Daemmung - Dicke_Holz)
        Punkt(109) = New Vector2(0 - Versatz_Wand_y - Laenge, -Dicke_Daemmung)
        Punkt(110) = New Vector2(0 - Versatz_Wand_y - Laenge, -Dicke_Daemmung - Dicke_Holz / 2)

        ' Vertical cut at x = Laenge/2 from y = 0 down to the bottom of the band, used as the
        ' U-value section.
        Punkt(200) = New Vector2(0 + Laenge / 2, 0)
        Punkt(201) = New Vector2(0 + Laenge / 2, -Dicke_Daemmung - Dicke_Holz - Dicke_OSB)

        ' Text anchors centred over each part, at half of Laenge to the side of the wall and
        ' Laenge/2 high.
        Punkt(210) = New Vector2(Laenge / 2, Laenge / 2)
        Punkt(211) = New Vector2(0 - Versatz_Wand_y - Laenge / 2, Laenge / 2)
        ' Title anchor: horizontally halfway between the wall's outer faces (x = -Versatz_Wand_y
        ' and 0) and 0.3 above the wall top.
        Punkt(212) = New Vector2((Punkt(62).X + Punkt(23).X) / 2, (Punkt(23).Y + 0.3))

        ' Bottom edge of the band at the height of point 15, from its left end to its right end.
        ' It is used for the dimension chain and for Wirkungslaenge.
        Punkt(220) = New Vector2(Punkt(15).X, Punkt(15).Y)
        Punkt(221) = New Vector2(Punkt(18).X, Punkt(15).Y)

        'Beschriftung
        Punkt(240) = New Vector2(Laenge / 2 + 0.1, Punkt(3).Y - Dicke_Daemmung / 2)
        ' Label pairs: the first point of each pair sits at mid-depth of layer 1, 2 and 3 in turn.
        ' Its partner sits 0.2 above y = 0, with the x offset growing by 0.08 per label so the
        ' leaders do not overlap.
        Punkt(241) = New Vector2(Laenge / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(242) = New Vector2(Laenge / 2 + 0.18, Punkt(3).Y - Dicke_Daemmung - Dicke_Holz / 2)
        Punkt(243) = New Vector2(Laenge / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(244) = New Vector2(Laenge / 2 + 0.26, Punkt(3).Y - Dicke_Daemmung - Dicke_Holz - Dicke_OSB / 2)
        Punkt(245) = New Vector2(Laenge / 2 + 0.26, Punkt(3).Y + 0.2)
        ' Wall labels point at the middle of layer 4 and of layer 5, with their text ends 0.125 to
        ' the right of x = 0.
        Punkt(246) = New Vector2(Punkt(20).X - Dicke_Mauer / 2, 0 + Laenge / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(20).X + 0.125, 0 + Laenge / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(20).X - Dicke_Mauer - Dicke_Putz / 2, 0 + Laenge / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(20).X + 0.125, 0 + Laenge / 2 + 0.18)

        ' Points 220 and 221 share a Y, so the span is 2·Laenge + Versatz_Wand_y. For example,
        ' Laenge 1 and Versatz_Wand_y 0.125 give 2.125.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
    End Sub

    ''' <summary>
    ''' Builds detail 104001 in a new PsiTherm view. Any exception in geometry, view creation or
    ''' material access is caught and shown, and in that case the form stays open.
    ''' </summary>
    Private Sub Detail_104001_Bauen()
        Try
            Dim Auswahl_Berechnungsart As Integer
            ' The calculation type is the item data of the selected combo entry, not its index. It
            ' picks the calculation type and decides whether a dimension chain is drawn.
            Auswahl_Berechnungsart = VB6.GetItemData(Me.Auswahl_Berechungsart, Me.Auswahl_Berechungsart.SelectedIndex)

            ' Must run first, because every polygon below reads Punkt and the U-value section
            ' reads Wirkungslaenge(1).
            Detail_104001_Abmessungen()

            Dim View As IView
            View = Application.ActiveView

            Dim DetailView As IPsiDetailElement
            ' If no view is returned, the routine leaves quietly and the form remains open,
            ' because Me.Close is skipped.
            DetailView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

            If DetailView Is Nothing Then Exit Sub

            'Definiere Materialien
            Dim Putz As IAECMaterial
            Dim Daemmung As IAECMaterial
            Dim Holz As IAECMaterial
            Dim Gipskarton As IAECMaterial
            Dim Mauerwerk_YTONG_WM As IAECMaterial

            ' Materials come from selectors 1 to 5 in order. Each polygon's material is picked by
            ' selector index, independently of which thickness field sized it.
            Putz = Auswahl_Material(1).AecMaterial
            Daemmung = Auswahl_Material(2).AecMaterial
            Holz = Auswahl_Material(3).AecMaterial
            Gipskarton = Auswahl_Material(4).AecMaterial
            Mauerwerk_YTONG_WM = Auswahl_Material(5).AecMaterial

            'Wandflächen einfügen
            'oben
            Dim KonstruktionsFlaeche_1 As New Geo2D.Poly2
            ' Rectangle from x = 0.02 to Laenge over the depth of layer 1, meshed at high density.
            KonstruktionsFlaeche_1.AddPoint(Punkt(5))
            KonstruktionsFlaeche_1.AddPoint(Punkt(6))
            KonstruktionsFlaeche_1.AddPoint(Punkt(9))
            KonstruktionsFlaeche_1.AddPoint(Punkt(3))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_1, Putz, False, eMeshDensity.eMD_High)

            Dim KonstruktionsFlaeche_2 As New Geo2D.Poly2
            ' The 0.02-wide end strip over the full depth of layers 1 and 2.
            KonstruktionsFlaeche_2.AddPoint(Punkt(1))
            KonstruktionsFlaeche_2.AddPoint(Punkt(2))
            KonstruktionsFlaeche_2.AddPoint(Punkt(8))
            KonstruktionsFlaeche_2.AddPoint(Punkt(5))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_2, Daemmung, False)

            'Schlaufendaemmung einfügen
            Daemmung_einfuegen(DetailView, Punkt(1), Punkt(2), Punkt(5))

            Dim KonstruktionsFlaeche_5 As New Geo2D.Poly2
            ' Layer 2 from x = 0.02 to Laenge, again meshed at high density. The two inserts that
            ' follow use mid-height points 7 and 10.
            KonstruktionsFlaeche_5.AddPoint(Punkt(6))
            KonstruktionsFlaeche_5.AddPoint(Punkt(8))
            KonstruktionsFlaeche_5.AddPoint(Punkt(4))
            KonstruktionsFlaeche_5.AddPoint(Punkt(9))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_5, Daemmung, False, eMeshDensity.eMD_High)

            'Schlaufendaemmung einfügen
            Daemmung_einfuegen(DetailView, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(DetailView, Punkt(7), Punkt(10), Punkt(9))

            'unten
            Dim KonstruktionsFlaeche_1b As New Geo2D.Poly2
            ' The same four areas and inserts as the upper part, built from the mirrored
            ' 100-series points.
            KonstruktionsFlaeche_1b.AddPoint(Punkt(105))
            KonstruktionsFlaeche_1b.AddPoint(Punkt(106))
            KonstruktionsFlaeche_1b.AddPoint(Punkt(109))
            KonstruktionsFlaeche_1b.AddPoint(Punkt(103))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_1b, Putz, False, eMeshDensity.eMD_High)

            Dim KonstruktionsFlaeche_2b As New Geo2D.Poly2
            KonstruktionsFlaeche_2b.AddPoint(Punkt(101))
            KonstruktionsFlaeche_2b.AddPoint(Punkt(102))
            KonstruktionsFlaeche_2b.AddPoint(Punkt(108))
            KonstruktionsFlaeche_2b.AddPoint(Punkt(105))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_2b, Daemmung, False)

            Daemmung_einfuegen(DetailView, Punkt(101), Punkt(102), Punkt(105))

            Dim KonstruktionsFlaeche_5b As New Geo2D.Poly2
            KonstruktionsFlaeche_5b.AddPoint(Punkt(106))
            KonstruktionsFlaeche_5b.AddPoint(Punkt(108))
            KonstruktionsFlaeche_5b.AddPoint(Punkt(104))
            KonstruktionsFlaeche_5b.AddPoint(Punkt(109))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_5b, Daemmung, False, eMeshDensity.eMD_High)

            'Schlaufendaemmung einfügen
            Daemmung_einfuegen(DetailView, Punkt(108), Punkt(104), Punkt(110))
            Daemmung_einfuegen(DetailView, Punkt(107), Punkt(110), Punkt(109))

            'Wandquerschnitt einziehen
            Dim KonstruktionsFlaeche_6 As New Geo2D.Poly2
            ' Full-width band along the bottom, meshed at the finest density because it joins both
            ' parts and the wall.
            KonstruktionsFlaeche_6.AddPoint(Punkt(11))
            KonstruktionsFlaeche_6.AddPoint(Punkt(14))
            KonstruktionsFlaeche_6.AddPoint(Punkt(15))
            KonstruktionsFlaeche_6.AddPoint(Punkt(18))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_6, Holz, False, eMeshDensity.eMD_UltraHigh)

            Dim KonstruktionsFlaeche_7 As New Geo2D.Poly2
            ' Areas 7, 8 and 9 fill the three wall layers. The outer two share selector 4, and the
            ' middle one uses selector 5 with the finest mesh.
            KonstruktionsFlaeche_7.AddPoint(Punkt(20))
            KonstruktionsFlaeche_7.AddPoint(Punkt(21))
            KonstruktionsFlaeche_7.AddPoint(Punkt(22))
            KonstruktionsFlaeche_7.AddPoint(Punkt(23))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_7, Gipskarton, False)

            Dim KonstruktionsFlaeche_8 As New Geo2D.Poly2
            KonstruktionsFlaeche_8.AddPoint(Punkt(60))
            KonstruktionsFlaeche_8.AddPoint(Punkt(61))
            KonstruktionsFlaeche_8.AddPoint(Punkt(62))
            KonstruktionsFlaeche_8.AddPoint(Punkt(63))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_8, Gipskarton, False)

            Dim KonstruktionsFlaeche_9 As New Geo2D.Poly2
            KonstruktionsFlaeche_9.AddPoint(Punkt(30))
            KonstruktionsFlaeche_9.AddPoint(Punkt(31))
            KonstruktionsFlaeche_9.AddPoint(Punkt(32))
            KonstruktionsFlaeche_9.AddPoint(Punkt(33))
            DetailView.CreateHeatArea(KonstruktionsFlaeche_9, Mauerwerk_YTONG_WM, False, eMeshDensity.eMD_UltraHigh)

            'Randbedingungen einziehen
            'Bereich Erdreich 
            Dim Rand_1 As New Geo2D.Poly2
            ' The ground boundary runs along the whole bottom edge of the band.
            Rand_1.AddPoint(Punkt(15))
            Rand_1.AddPoint(Punkt(18))
            DetailView.CreateHeatBoundary(PsiTherm.BoundaryType.BDT_Ground, Rand_1, RB_Erdreich_3_Farbe, RB_Erdreich_3_Text, RB_Erdreich_3_Psi_Temp, RB_Erdreich_3_Psi_Rs, RB_Erdreich_3_f_Temp, RB_Erdreich_3_f_Rs)

            'Bereich Innen
            Dim Rand_2 As New Geo2D.Poly2
            ' The top faces of both horizontal parts use the RB_Innen_3 parameter set.
            Rand_2.AddPoint(Punkt(103))
            Rand_2.AddPoint(Punkt(101))
            DetailView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Rand_2, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Dim Rand_3 As New Geo2D.Poly2
            Rand_3.AddPoint(Punkt(1))
            Rand_3.AddPoint(Punkt(3))
            DetailView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Rand_3, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Dim Rand_4 As New Geo2D.Poly2
            ' The two exposed vertical wall faces use the RB_Innen_2 parameter set: x =
            ' -Versatz_Wand_y on the left and x = 0 on the right, each from y = 0 to Laenge.
            Rand_4.AddPoint(Punkt(101))
            Rand_4.AddPoint(Punkt(62))
            DetailView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Rand_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Rand_5 As New Geo2D.Poly2
            Rand_5.AddPoint(Punkt(1))
            Rand_5.AddPoint(Punkt(23))
            DetailView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Rand_5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Einfügen des U-Wert-Schnitts mit zugehöriger Wirkungslänge
            Dim Punkt_U1_unten As Vector2
            Punkt_U1_unten = Punkt(200)
            Dim Punkt_U1_oben As Vector2
            Punkt_U1_oben = Punkt(201)
            ' The section from point 200 to point 201 is tied to the full band width computed in
            ' Wirkungslaenge(1).
            DetailView.CreateUValueSection(Punkt_U1_unten, Punkt_U1_oben, "U1", Wirkungslaenge(1), 1.0)

            ' Item data 0 and 1 select the axisymmetric model and 2 selects plain 2D. Any other
            ' value leaves the view's calculation type unchanged.
            Select Case Auswahl_Berechnungsart
                Case 0, 1
                    DetailView.CalculationType = eCalculationType.eCT_AXI 'Dämmung ganz innen drin!

                Case 2
                    DetailView.CalculationType = eCalculationType.eCT_2D

            End Select

            DetailView.SetClimateData(PsiTherm.eTypeOfClimateData.eTOCD_RiEi, 7.5, 20.0)

            'Masskette einfügen
            If Auswahl_Berechnungsart >= 0 AndAlso Auswahl_Berechnungsart <= 1 Then
                ' The dimension chain along the bottom edge is drawn only for the axisymmetric
                ' cases 0 and 1, offset by 0.3.
                Masskette_einfuegen(DetailView, Punkt(220), Punkt(221), 0.3)
            End If

            ' Both parts get the same heated-room text, and the title text goes above the wall.
            Text_einfuegen(DetailView, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(DetailView, Punkt(211), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)

            Text_einfuegen(DetailView, Punkt(212), My.Resources.Name_Auswahl_104_001, CyGUI.Drawing.HAlignment.Center)

            'Beschriftung
            If Beschriftung = True Then
                ' Leader flags numbered 1–3 point at the horizontal layers and use one style
                ' string. Flags 4–5 point at the wall layers and use the other.
                Fahne_einfuegen(DetailView, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(DetailView, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(DetailView, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(DetailView, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(DetailView, Punkt(248), Punkt(249), "5", "WO")
            End If

            ' The form closes only after the view is zoomed and activated, that is, only when
            ' every step above succeeded.
            DetailView.ZoomAll()
            Application.OnMdiChildActivate(DetailView.ParentView)
            Me.Close()
        Catch ey As Exception
            ' The message and stack trace are shown in one box. Nothing is rethrown, and the form
            ' stays open.
            MsgBox(ey.Message & " / " & ey.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 104004: six material selectors and thickness fields, their
    ''' starting materials and thickness ranges, and the preview.
    ''' </summary>
    Private Sub Detail_104004_Setzen()
        Dim Anzahl_Materialien As Integer
        ' Indices 0 to 10 exist, but only 1 to 6 are filled and passed on.
        Dim Bauteil(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Materialien = 6
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Selectors 1 and 3 both start with the same material.
        Bauteil(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Bauteil(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Bauteil(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Bauteil(4) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Bauteil(5) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Bauteil(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        ' Each active selector is initialised with the material at the same index.
        For i As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(i).InitMaterialSelector(Bauteil(i))
        Next

        ' In every call the first value lies between the second and the third.
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.1, 0.05, 0.3)
        Materialdicke_3_setzen(0.01, 0.002, 0.05)
        Materialdicke_4_setzen(0.015, 0.01, 0.05)
        Materialdicke_5_setzen(0.02, 0.01, 0.05)
        Materialdicke_6_setzen(0.2, 0.1, 0.3)

        Vorlage_Vorschau(104004)
    End Sub

    Private Sub Detail_104004_Vorschau()
        ' The backslashes are replaced with the platform separator so the same relative path
        ' resolves on any OS. Image.FromFile throws if the file is missing and keeps the file open
        ' while the image is in use.
        PictureBox_Vorschau.Image = (Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_104004.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar)))
    End Sub

    ''' <summary>
    ''' Fills Punkt for detail 104004: three vertical layers left of x = 0, and horizontal layers on
    ''' both sides of them, broken near the wall by a 1.0-wide strip and two 0.07-wide gaps.
    ''' </summary>
    Private Sub Detail_104004_Abmessungen()
        Dim Dicke_Putz_Beton_innen As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_Mauer1 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_Daemmung1 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_Mauer2 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_Daemmung2 As Double = CSng(Dicke_Material_5.Text)
        Dim Dicke_Holz As Double = CSng(Dicke_Material_6.Text)
        ' Fixed width of the two gaps beside the central strip. No input field changes it.
        Dim Dicke_Putz_Beton_aussen As Double = 0.07
        Dim Laenge As Double
        ' Same rule as for 104001, but based on layers 4–6. For example, 0.015 + 0.02 + 0.2 =
        ' 0.235 gives 0.705 and is raised to 1.
        If (Dicke_Mauer2 + Dicke_Daemmung2 + Dicke_Holz) * 3 > 1 Then
            Laenge = (Dicke_Mauer2 + Dicke_Daemmung2 + Dicke_Holz) * 3
        Else
            Laenge = 1
        End If

        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)


        ' The vertical layers (points 1–4, 10–13 and 20–23) step leftward from x = 0 and reach
        ' down to -(Laenge + layer 4 + layer 6).
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(-Dicke_Putz_Beton_innen, 0)
        Punkt(3) = New Vector2(-Dicke_Putz_Beton_innen, -Laenge - Dicke_Mauer2 - Dicke_Holz)
        Punkt(4) = New Vector2(0, -Laenge - Dicke_Mauer2 - Dicke_Holz)

        Punkt(10) = New Vector2(-Dicke_Putz_Beton_innen, 0)
        Punkt(11) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1, 0)
        Punkt(12) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1, -Laenge - Dicke_Mauer2 - Dicke_Holz)
        Punkt(13) = New Vector2(-Dicke_Putz_Beton_innen, -Laenge - Dicke_Mauer2 - Dicke_Holz)

        Punkt(20) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1, 0)
        Punkt(21) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1, 0)
        Punkt(22) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1, -Laenge - Dicke_Mauer2 - Dicke_Holz)
        Punkt(23) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1, -Laenge - Dicke_Mauer2 - Dicke_Holz)

        ' Below y = 0 two horizontal layers run out Laenge to both sides: layer 5 lowest, then
        ' layer 4 up to y = 0. The left copies start at the outer face of layer 3.
        Punkt(30) = New Vector2(0, -Dicke_Mauer2 - Dicke_Daemmung2)
        Punkt(31) = New Vector2(0 + Laenge, -Dicke_Mauer2 - Dicke_Daemmung2)
        Punkt(32) = New Vector2(0 + Laenge, -Dicke_Mauer2)
        Punkt(33) = New Vector2(0, -Dicke_Mauer2)

        Punkt(35) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1, -Dicke_Mauer2 - Dicke_Daemmung2)
        Punkt(36) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge, -Dicke_Mauer2 - Dicke_Daemmung2)
        Punkt(37) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge, -Dicke_Mauer2)
        Punkt(38) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1, -Dicke_Mauer2)

        Punkt(40) = New Vector2(0, -Dicke_Mauer2)
        Punkt(41) = New Vector2(0 + Laenge, -Dicke_Mauer2)
        Punkt(42) = New Vector2(0 + Laenge, 0)
        Punkt(43) = New Vector2(0, 0)

        Punkt(45) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1, -Dicke_Mauer2)
        Punkt(46) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge, -Dicke_Mauer2)
        Punkt(47) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge, 0)
        Punkt(48) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1, 0)

        ' Top layer from y = 0 to layer 6's thickness. It is 1.0 wide and centred on the middle of
        ' layer 2, so it may reach past x = 0.
        Punkt(50) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 - 0.5, 0)
        Punkt(51) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 + 0.5, 0)
        Punkt(52) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 + 0.5, Dicke_Holz)
        Punkt(53) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 - 0.5, Dicke_Holz)

        ' Right-hand top segment from 0.07 beyond the strip out to x = Laenge. Points 70–73 are
        ' its left-hand counterpart.
        Punkt(60) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 + 0.5 + Dicke_Putz_Beton_aussen, 0)
        Punkt(61) = New Vector2(0 + Laenge, 0)
        Punkt(62) = New Vector2(0 + Laenge, Dicke_Holz)
        Punkt(63) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 + 0.5 + Dicke_Putz_Beton_aussen, Dicke_Holz)

        Punkt(70) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge, 0)
        Punkt(71) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 - 0.5 - Dicke_Putz_Beton_aussen, 0)
        Punkt(72) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2 - 0.5 - Dicke_Putz_Beton_aussen, Dicke_Holz)
        Punkt(73) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge, Dicke_Holz)

        ' Points 80–83 and 90–93 reuse existing coordinates to outline the two 0.07 gaps between
        ' the strip and the side segments.
        Punkt(80) = Punkt(51)
        Punkt(81) = Punkt(60)
        Punkt(82) = Punkt(63)
        Punkt(83) = Punkt(52)

        Punkt(90) = Punkt(71)
        Punkt(91) = Punkt(50)
        Punkt(92) = Punkt(53)
        Punkt(93) = Punkt(72)

        ' U-value cut at a quarter of Laenge, spanning from the bottom of layer 5 up to the top of
        ' layer 6.
        Punkt(200) = New Vector2(0 + Laenge / 4, -Dicke_Mauer2 - Dicke_Daemmung2)
        Punkt(201) = New Vector2(0 + Laenge / 4, Dicke_Holz)

        ' Text anchors at half Laenge below y = 0 on each side, and a title 0.5 above the top edge
        ' midway across the model.
        Punkt(210) = New Vector2(-Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 - Laenge / 2, -Laenge / 2)
        Punkt(211) = New Vector2(0 + Laenge / 2, -Laenge / 2)
        Punkt(212) = New Vector2((Punkt(73).X + Punkt(62).X) / 2, (Punkt(73).Y + 0.5))

        ' Top edge of the whole model, from the left end of segment 70–73 to the right end of
        ' segment 60–63.
        Punkt(220) = New Vector2(Punkt(73).X, Punkt(73).Y)
        Punkt(221) = New Vector2(Punkt(62).X, Punkt(73).Y)

        'Beschriftung
        Punkt(240) = New Vector2(Punkt(4).X - Dicke_Putz_Beton_innen / 2, -Laenge / 2 - 0.1)
        Punkt(241) = New Vector2(Punkt(4).X + 0.2, -Laenge / 2 - 0.1)
        Punkt(242) = New Vector2(Punkt(4).X - Dicke_Putz_Beton_innen - Dicke_Mauer1 / 2, -Laenge / 2 - 0.18)
        Punkt(243) = New Vector2(Punkt(4).X + 0.2, -Laenge / 2 - 0.18)
        Punkt(244) = New Vector2(Punkt(4).X - Dicke_Putz_Beton_innen - Dicke_Mauer1 - Dicke_Daemmung1 / 2, -Laenge / 2 - 0.26)
        Punkt(245) = New Vector2(Punkt(4).X + 0.2, -Laenge / 2 - 0.26)
        ' The Y terms simplify to mid-depth positions: -layer 4 - layer 5/2 for point 246, -layer
        ' 4/2 for point 248, and layer 6/2 for point 250. The text ends sit 0.2 below the lowest
        ' layer.
        Punkt(246) = New Vector2(0 + Laenge / 2 + 0.1, -Dicke_Mauer2 - Dicke_Daemmung2 + Dicke_Daemmung2 / 2)
        Punkt(247) = New Vector2(0 + Laenge / 2 + 0.1, -Dicke_Mauer2 - Dicke_Daemmung2 - 0.2)
        Punkt(248) = New Vector2(0 + Laenge / 2 + 0.18, -Dicke_Mauer2 - Dicke_Daemmung2 + Dicke_Daemmung2 + Dicke_Mauer2 / 2)
        Punkt(249) = New Vector2(0 + Laenge / 2 + 0.18, -Dicke_Mauer2 - Dicke_Daemmung2 - 0.2)
        Punkt(250) = New Vector2(0 + Laenge / 2 + 0.26, -Dicke_Mauer2 - Dicke_Daemmung2 + Dicke_Mauer2 + Dicke_Daemmung2 + Dicke_Holz / 2)
        Punkt(251) = New Vector2(0 + Laenge / 2 + 0.26, -Dicke_Mauer2 - Dicke_Daemmung2 - 0.2)

        ' Equals the width from x = -(layer 1 + layer 2 + layer 3 + Laenge) to x = Laenge. For
        ' example, Laenge 1 with 0.01, 0.1 and 0.01 gives 2.12.
        Wirkungslaenge(1) = Laenge + Dicke_Putz_Beton_innen + Dicke_Mauer1 + Dicke_Daemmung1 + Laenge

    End Sub

#End Region

End Class
