' Builds thermal-bridge models for two window details with a roller-shutter box. For detail 31,
' Detail_31_Setzen configures the material selectors and thickness limits, and
' Detail_31_Abmessungen turns the entered thicknesses into the shared Punkt and Wirkungslaenge
' arrays. Detail_30_Bauen calls Detail_30_Abmessungen first and then reads those arrays to create
' heat areas, boundary conditions, U-value sections, dimension chains, labels and insulation
' hatches in a new PsiTherm view. Punkt is addressed by fixed point numbers, so a detail's
' dimension routine and its build routine must use the same numbering.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region " Rahmenbedingungen "
#Region " Detail 30 - Fensterprofil mit Rolladenkasten, einseitige Kältebrücke, rahmenumlaufend "

    ''' <summary>
    ''' Turns the geometry of detail 30 into a PsiTherm model, then closes the form. The dimension
    ''' routine runs before any polygon is built because every shape below reads Punkt and
    ''' Wirkungslaenge by fixed index.
    ''' </summary>
    Private Sub Detail_30_Bauen()
        ' Filled from the item data of the selected list entry, not from its position, so the
        ' Select Case below tests the stored values 0, 1 and 2.
        Dim Berechnungsart As Integer

        'Berechnungsart ermitteln
        Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        'Abmessungen
        Detail_30_Abmessungen()

        Dim View As IView = CyCore.Application.ActiveView
        Dim PsiDetailElement As PlugIns.PsiTherm.IPsiDetailElement
        PsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

        ' If no view could be created, nothing is drawn and the form stays open.
        If PsiDetailElement Is Nothing Then Return

        'Fläche 2: Mauerwerk
        Dim poly2_1 As New Geo2D.Poly2
        ' Vertices are added in perimeter order, so swapping two AddPoint calls would produce a
        ' crossed outline.
        poly2_1.AddPoint(Punkt(1))
        poly2_1.AddPoint(Punkt(2))
        poly2_1.AddPoint(Punkt(6))
        poly2_1.AddPoint(Punkt(5))
        ' The material comes from the selector with the same index, so selector numbering decides
        ' which material fills which area.
        PsiDetailElement.CreateHeatArea(poly2_1, Auswahl_Material(4).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Standard, False)

        'Fläche 3: Wärmedämmverbundsystem
        Dim poly2_2 As New Geo2D.Poly2
        poly2_2.AddPoint(Punkt(2))
        poly2_2.AddPoint(Punkt(3))
        poly2_2.AddPoint(Punkt(7))
        poly2_2.AddPoint(Punkt(9))
        poly2_2.AddPoint(Punkt(8))
        poly2_2.AddPoint(Punkt(6))
        PsiDetailElement.CreateHeatArea(poly2_2, Auswahl_Material(5).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.FineInsulate, False)

        'Fläche 12: Sturzstein
        Dim poly2_4 As New Geo2D.Poly2
        poly2_4.AddPoint(Punkt(12))
        poly2_4.AddPoint(Punkt(14))
        poly2_4.AddPoint(Punkt(16))
        poly2_4.AddPoint(Punkt(15))
        PsiDetailElement.CreateHeatArea(poly2_4, Auswahl_Material(6).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Standard, False)

        'Fläche 18: Fensterstock
        Dim poly2_6 As New Geo2D.Poly2
        poly2_6.AddPoint(Punkt(15))
        poly2_6.AddPoint(Punkt(16))
        poly2_6.AddPoint(Punkt(18))
        poly2_6.AddPoint(Punkt(17))
        ' Of all the heat areas here, only the window frame passes True as the last argument.
        PsiDetailElement.CreateHeatArea(poly2_6, Auswahl_Material(7).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Fine, True)

        'Fläche 4: Innenputz
        Dim poly2_9 As New Geo2D.Poly2
        poly2_9.AddPoint(Punkt(7))
        poly2_9.AddPoint(Punkt(10))
        poly2_9.AddPoint(Punkt(12))
        poly2_9.AddPoint(Punkt(13))
        poly2_9.AddPoint(Punkt(11))
        poly2_9.AddPoint(Punkt(9))
        ' Shares selector 6 with the lintel area above, so both areas always get the same
        ' material.
        PsiDetailElement.CreateHeatArea(poly2_9, Auswahl_Material(6).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Fine, False)

        'Fläche 5: Putz
        Dim poly2_7 As New Geo2D.Poly2
        poly2_7.AddPoint(Punkt(10))
        poly2_7.AddPoint(Punkt(3))
        poly2_7.AddPoint(Punkt(22))
        poly2_7.AddPoint(Punkt(23))
        PsiDetailElement.CreateHeatArea(poly2_7, Auswahl_Material(3).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.FineInsulate, False)

        'Fläche 13: Dämmung unten
        Dim poly2_5 As New Geo2D.Poly2
        poly2_5.AddPoint(Punkt(24))
        poly2_5.AddPoint(Punkt(25))
        poly2_5.AddPoint(Punkt(27))
        poly2_5.AddPoint(Punkt(26))
        PsiDetailElement.CreateHeatArea(poly2_5, Auswahl_Material(2).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Standard, False)

        'Fläche 14: Dämmung rechts
        Dim poly2_8 As New Geo2D.Poly2
        poly2_8.AddPoint(Punkt(14))
        poly2_8.AddPoint(Punkt(23))
        poly2_8.AddPoint(Punkt(28))
        poly2_8.AddPoint(Punkt(26))
        PsiDetailElement.CreateHeatArea(poly2_8, Auswahl_Material(2).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Fine, False)

        'Fläche 15: Dämmung oben
        Dim poly2_10 As New Geo2D.Poly2
        poly2_10.AddPoint(Punkt(25))
        poly2_10.AddPoint(Punkt(27))
        poly2_10.AddPoint(Punkt(28))
        poly2_10.AddPoint(Punkt(29))
        PsiDetailElement.CreateHeatArea(poly2_10, Auswahl_Material(1).AecMaterial, False,
                                        PlugIns.PsiTherm.eMeshDensity.Fine, False)

        'Fläche 8: Außenluft
        Dim poly2_14 As New Geo2D.Poly2
        poly2_14.AddPoint(Punkt(20))
        poly2_14.AddPoint(Punkt(21))
        poly2_14.AddPoint(Punkt(8))
        poly2_14.AddPoint(Punkt(19))
        ' The only area that passes True as the third argument, with selector 0 and the
        ' ExtremeFine mesh; selector 0 is not among the selectors 1 to 7 that Detail_31_Setzen
        ' initialises.
        PsiDetailElement.CreateHeatArea(poly2_14, Auswahl_Material(0).AecMaterial, True,
                                        PlugIns.PsiTherm.eMeshDensity.ExtremeFine, False)

        'Randbedingungen
        Dim poly2_13 As New Geo2D.Poly2
        ' Boundary conditions are open polylines along area edges rather than closed polygons;
        ' this one runs 17-13-11-8 with the outside settings.
        poly2_13.AddPoint(Punkt(17))
        poly2_13.AddPoint(Punkt(13))
        poly2_13.AddPoint(Punkt(11))
        poly2_13.AddPoint(Punkt(8))
        PsiDetailElement.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, poly2_13,
                                       RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs,
                                       RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
        Dim poly2_11 As New Geo2D.Poly2
        poly2_11.AddPoint(Punkt(18))
        poly2_11.AddPoint(Punkt(24))
        PsiDetailElement.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, poly2_11,
                                        RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs,
                                        RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' A second inside boundary continues from point 24, the shared end of the previous
        ' segment, up to point 29.
        Dim poly2_12 As New Geo2D.Poly2
        poly2_12.AddPoint(Punkt(24))
        poly2_12.AddPoint(Punkt(29))
        PsiDetailElement.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, poly2_12,
                                        RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs,
                                        RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

        Dim poly2_15 As New Geo2D.Poly2
        poly2_15.AddPoint(Punkt(1))
        poly2_15.AddPoint(Punkt(22))
        PsiDetailElement.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Unheated, poly2_15,
                                        RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp,
                                        RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

        Dim poly2_16 As New Geo2D.Poly2
        poly2_16.AddPoint(Punkt(1))
        poly2_16.AddPoint(Punkt(5))
        PsiDetailElement.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.Unheated, poly2_16,
                                        RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp,
                                        RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

        ' U1 and U2 take their effective lengths from Wirkungslaenge(1) and (2), which the
        ' dimension routine must have set.
        PsiDetailElement.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1)
        PsiDetailElement.CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 0.6)

        ' Values 0 and 1 both select a plain Psi calculation; any other value leaves
        ' CalculationType as CreatePsiThermView set it.
        Select Case Berechnungsart
            Case 0, 1
                PsiDetailElement.CalculationType = PlugIns.PsiTherm.eCalculationType.Psi
            Case 2
                PsiDetailElement.CalculationType = PlugIns.PsiTherm.eCalculationType.PsiUValue
        End Select

        ' The end points are derived anchors (40 to 43) that the dimension routine computes from
        ' other points.
        Masskette_einfuegen(PsiDetailElement, Punkt(40), Punkt(41), -0.2, "AW")
        Masskette_einfuegen(PsiDetailElement, Punkt(42), Punkt(43), 0.2, "AG")

        Text_einfuegen(PsiDetailElement, Punkt(45), My.Resources.Text_Beheizt)
        Text_einfuegen(PsiDetailElement, Punkt(46), My.Resources.Text_Unbeheizt)
        ' Point 100 anchors the centred detail title.
        Text_einfuegen(PsiDetailElement, Punkt(100), My.Resources.Name_Auswahl_30, CyGUI.Drawing.HAlignment.Center)

        ' Each call passes three Punkt corners of a rectangle that gets an insulation hatch.
        Daemmung_einfuegen(PsiDetailElement, Punkt(24), Punkt(26), Punkt(25))
        Daemmung_einfuegen(PsiDetailElement, Punkt(14), Punkt(23), Punkt(26))
        Daemmung_einfuegen(PsiDetailElement, Punkt(7), Punkt(10), Punkt(9))
        Daemmung_einfuegen(PsiDetailElement, Punkt(13), Punkt(11), Punkt(12))
        Daemmung_einfuegen(PsiDetailElement, Punkt(12), Punkt(14), Punkt(15))

        ' The view is zoomed and activated before the form closes, so the user lands on the
        ' finished model.
        PsiDetailElement.ZoomAll()
        CyCore.Application.OnMdiChildActivate(PsiDetailElement.ParentView)

        'Fenster schließen
        Me.Close()
    End Sub
#End Region

#Region " Detail 31 - Fensterprofil mit Rolladenkasten, einseitige Kältebrücke, kurz "

    ''' <summary>
    ''' Prepares the form for detail 31: seven material selectors with preset materials, thickness
    ''' fields with defaults and limits, and the template preview.
    ''' </summary>
    Private Sub Detail_31_Setzen()
        Dim Anzahl_Materialauswahl As Integer

        ' Declared with indices 0 to 10; only 1 to 7 are filled, matching the selector count
        ' below.
        Dim Aktuelles_Material(10) As IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Anzahl der anzuzeigenden Materialauswahlmenüs, Dicken und Definitionspunkte festsetzen
        Anzahl_Materialauswahl = 7
        ' Selectors and thickness fields are switched on together so each visible selector has its
        ' thickness field.
        Call Materialauswahl_aktivieren(Anzahl_Materialauswahl)
        Call Materialdicke_aktivieren(Anzahl_Materialauswahl)

        'Vorbelegung der Materialauswahl
        Aktuelles_Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Material_Daemmung is preset for selectors 2, 4 and 6.
        Aktuelles_Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Aktuelles_Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Aktuelles_Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Aktuelles_Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Aktuelles_Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Aktuelles_Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        ' Starts at 1 because index 0 of Aktuelles_Material is never filled.
        For i As Integer = 1 To Anzahl_Materialauswahl
            Auswahl_Material(i).InitMaterialSelector(Aktuelles_Material(i))
        Next

        'Vorbelgung der Dicken
        Materialdicke_1_setzen(0.05, 0.03, 0.1)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.05, 0.03, 0.1)
        ' The seventh thickness has default, lower and upper bound all zero, and
        ' Detail_31_Abmessungen never reads Dicke_Material_7.
        Materialdicke_7_setzen(0, 0, 0)

        Vorlage_Vorschau(31)
    End Sub

    Private Sub Detail_31_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator, so
        ' the same literal works on every OS.
        PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_31.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes all Punkt coordinates and both effective lengths for detail 31 from the thickness
    ''' text fields, in metres. Point 24 is the origin, with y falling through layers 1 to 4 and x
    ''' growing to the right. CSng parses each field with the current culture's decimal separator.
    ''' </summary>
    Private Sub Detail_31_Abmessungen()
        ' A non-numeric thickness field makes CSng throw; the catch block reports it, and Punkt
        ' keeps whatever was assigned before the failing line.
        Try
            Dim b As Double
            ' Extent b is three times the sum of thicknesses 4 and 5, but at least 1. Defaults
            ' 0.05 and 0.3 give 0.35 × 3 = 1.05, so b = 1.05; with 0.1 and 0.2 the product is 0.9
            ' and b stays 1.
            If (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
                b = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
            Else
                b = 1
            End If

            ' ReDim without Preserve discards the points of any earlier calculation; indices run
            ' from 0 to 100, and unused ones are never assigned here.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)

            Dim detaildicke As Double = 0.07
            ' Centres the 0.07-wide detail on layers 4 and 5 together: with the defaults, 0.35 / 2
            ' − 0.035 = 0.14, so the left edge at points 4, 8, 9 and 11 sits at x = −0.07 − 0.14 =
            ' −0.21.
            Dim versatz_7 As Double = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) / 2 - detaildicke / 2
            ' A fixed 0.5 depth below layers 1 and 2 sets the lower ends of points 7 and 9,
            ' independent of any entered thickness.
            Dim dicke_2 As Double = 0.5

            ' Points 1 and 2 sit at the right face of layer 5. With defaults, point 1 is (0.09,
            ' −0.35), the bottom of layer 4, and point 2 is (0.09, −0.3).
            Punkt(1) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text),
                                   -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(2) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text),
                                   -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            Punkt(3) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_6.Text),
                                   -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            Punkt(4) = New Vector2(-detaildicke - versatz_7,
                                   -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))


            ' Points 5 and 6 extend the model by b to the right and downward; with defaults, point
            ' 5 is (1.14, −0.35) and point 6 is (0.09, −1.35).
            Punkt(5) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text) + b, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) _
                                      - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
            Punkt(6) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) _
                                          - CSng(Dicke_Material_3.Text) - b)

            Punkt(7) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) _
                                      - dicke_2)
            Punkt(8) = New Vector2(-detaildicke - versatz_7, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - b)
            Punkt(9) = New Vector2(-detaildicke - versatz_7, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - dicke_2)


            Punkt(10) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            Punkt(11) = New Vector2(-detaildicke - versatz_7, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text))
            ' Points 12 to 16 lie on the two vertical edges x = −detaildicke and x = 0. Points 15
            ' and 16 sit 0.01 above 12 and 14 and form a thin strip.
            Punkt(12) = New Vector2(-detaildicke, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            Punkt(13) = New Vector2(-detaildicke, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text))
            Punkt(14) = New Vector2(0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            Punkt(15) = New Vector2(-detaildicke, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.01)
            Punkt(16) = New Vector2(0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.01)
            ' Points 17 and 18 run the detail upward by b, to y = 1.05 with defaults.
            Punkt(17) = New Vector2(-detaildicke, 0 + b)
            Punkt(18) = New Vector2(0, 0 + b)

            'Masskettenhilfspunkte
            Punkt(19) = New Vector2(-detaildicke - versatz_7, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text) - 0.2)
            ' Points 20 and 21 lie one metre left of the left edge. Points 22, 23, 28 and 29 share
            ' the right edge x = −0.21 + 0.3 + b, which is 1.14 with defaults.
            Punkt(20) = New Vector2(-detaildicke - versatz_7 - 1, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text) - 0.2)
            Punkt(21) = New Vector2(-detaildicke - versatz_7 - 1, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - b)
            Punkt(22) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text) + b, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) _
                                          - CSng(Dicke_Material_3.Text))
            Punkt(23) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text) + b, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))

            ' Points 24 to 27 frame a 0.02-wide strip to the right of the origin, as deep as layer
            ' 1.
            Punkt(24) = New Vector2(0, 0)
            Punkt(25) = New Vector2(0.02, 0)
            Punkt(26) = New Vector2(0, -CSng(Dicke_Material_1.Text))
            Punkt(27) = New Vector2(0.02, -CSng(Dicke_Material_1.Text))
            Punkt(28) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text) + b, -CSng(Dicke_Material_1.Text))
            Punkt(29) = New Vector2(-detaildicke - versatz_7 + CSng(Dicke_Material_5.Text) + b, 0)

            'Hilfspunkte U-Value
            Punkt(30) = New Vector2(0, 0 + b / 2)
            ' U-value section points lie at half of b: with defaults, (0, 0.525) to (−0.07, 0.525)
            ' and (0.525, 0) down to (0.525, −0.35).
            Punkt(31) = New Vector2(-detaildicke, 0 + b / 2)
            Punkt(32) = New Vector2(b / 2, 0)
            Punkt(33) = New Vector2(b / 2, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))

            ' Point 35 is used here only to place label point 46, at half b below the bottom of
            ' layer 4.
            Punkt(35) = New Vector2(0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - b / 2)

            ' Anchors 40 to 46 copy coordinates from points assigned above, so these lines must
            ' stay after them.
            Punkt(40) = New Vector2(Punkt(8).x, Punkt(5).y)
            Punkt(41) = New Vector2(Punkt(8).x, Punkt(17).y)

            Punkt(42) = New Vector2(Punkt(8).x, Punkt(8).y)
            Punkt(43) = New Vector2(Punkt(22).x, Punkt(8).y)

            Punkt(45) = New Vector2(Punkt(32).x, Punkt(30).y)
            Punkt(46) = New Vector2(Punkt(32).x, Punkt(35).y)

            ' Sets the title anchor 0.3 above point 18.
            Punkt(100) = New Vector2(Punkt(18).x, Punkt(18).y + 0.3)

            ' With defaults, Wirkungslaenge(1) = 1.05 + 0.35 = 1.4 (b plus layers 1 to 4) and
            ' Wirkungslaenge(2) = 0.3 + 1.05 = 1.35.
            Wirkungslaenge(1) = b + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)
            Wirkungslaenge(2) = CSng(Dicke_Material_5.Text) + b

        Catch ex As Exception
            ' Any exception is shown to the user with its stack trace and is not rethrown, so the
            ' caller carries on with the partly filled arrays.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub
#End Region
#End Region

End Class
