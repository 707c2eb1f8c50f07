' Builds the geometry, PsiTherm heat model and preview for two wall and slab junction templates on
' this form, 116006 and 116013. Detail_116006_Abmessungen turns the seven thickness text boxes
' into corner points stored in the form-level arrays Punkt and Wirkungslaenge. Detail_116006_Bauen
' calls it first and then reads those points to create heat areas, boundaries, a U-value section,
' dimensions, texts and flags in a new PsiTherm view. Detail_116013_Setzen prepares the input
' controls for template 116013 (materials and thickness values) and then requests its preview,
' which Detail_116013_Vorschau loads from a PNG beside the application.
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Gemeinsame Variablen für die Wärmebrücken

    Private Sub Detail_116006_Abmessungen()

        ' Dimensioniert die Wärmebrücken-Vorlage
        Dim Dicke_Material_1 As Double
        ' Fills Punkt with every corner and anchor point that Detail_116006_Bauen uses. The origin
        ' Punkt(1) is the inner corner. Slab layers 1, 2 and 3 stack downward (negative y) and run
        ' right to x = Berechnungsbereich. Wall layers 4 to 7 stack leftward (negative x) and run
        ' up to y = Berechnungsbereich.
        Dim Dicke_Material_2 As Double
        Dim Dicke_Material_3 As Double
        Dim Dicke_Material_4 As Double
        Dim Dicke_Material_5 As Double
        Dim Dicke_Material_6 As Double
        Dim Dicke_Material_7 As Double
        Dim Dicke_Material_Speicher As Double
        Dim Dicke_Daemmung_100_Mauern As Double
        Dim Dicke_Wand_Rechts As Double
        Dim Berechnungsbereich As Double
        ' CSng parses the text with the current culture and throws on empty or non-numeric input.
        ' The value is rounded to single precision before it is widened to Double.
        ' Detail_116006_Bauen calls this method inside its Try, so such an error ends up in its
        ' message box.
        Dicke_Material_1 = CSng(Me.Dicke_Material_1.Text)
        Dicke_Material_2 = CSng(Me.Dicke_Material_2.Text)
        Dicke_Material_3 = CSng(Me.Dicke_Material_3.Text)
        Dicke_Material_4 = CSng(Me.Dicke_Material_4.Text)
        Dicke_Material_5 = CSng(Me.Dicke_Material_5.Text)
        Dicke_Material_6 = CSng(Me.Dicke_Material_6.Text)
        Dicke_Material_7 = CSng(Me.Dicke_Material_7.Text)

        ' These three depths are not read from the form: the extra step below layer 3 is fixed at
        ' 0.05, the right-hand wall offset at 0.02, and the lower wall insulation depth simply
        ' repeats layer 5.
        Dicke_Material_Speicher = 0.05
        Dicke_Daemmung_100_Mauern = Dicke_Material_5
        Dicke_Wand_Rechts = 0.02
        ' The model extends at least 1 and otherwise three times the total wall thickness.
        ' Example: 0.01 + 0.3 + 0.015 + 0.1 = 0.425, and 0.425 × 3 = 1.275, so the extent is
        ' 1.275. A total of 0.2 gives 0.6, so the extent stays 1.
        If (Dicke_Material_4 + Dicke_Material_5 + Dicke_Material_6 + Dicke_Material_7) * 3 > 1 _
         Then Berechnungsbereich = (Dicke_Material_4 + Dicke_Material_5 + Dicke_Material_6 + Dicke_Material_7) * 3 _
         Else Berechnungsbereich = 1
        ' ReDim without Preserve discards the points from any earlier run. Unassigned indices in
        ' the gaps between the numbered blocks stay Nothing, and the highest index used is 253.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Outline of slab layers 1 and 2 together, from the inner corner to the right edge of the
        ' model.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(3) = New Vector2(Berechnungsbereich, 0)
        Punkt(4) = New Vector2(Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2)

        ' The vertical line at x = 0.02 splits off a narrow strip next to the wall. Punkt(7) and
        ' Punkt(10) lie halfway down layer 2.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke_Material_1)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_Material_1 - Dicke_Material_2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(9) = New Vector2(Berechnungsbereich, 0 - Dicke_Material_1)
        Punkt(10) = New Vector2(Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2 / 2)

        ' Each block of four (20s, 30s, 40s, 50s) is one wall layer rectangle, from the underside
        ' of layer 2 up to the top edge. Each block starts where the previous one ends. Example:
        ' with d4 = 0.01 and d5 = 0.3, layer 5 spans x from -0.01 to -0.31.
        Punkt(20) = New Vector2(0, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(21) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(22) = New Vector2(0 - Dicke_Material_4, Berechnungsbereich)
        Punkt(23) = New Vector2(0, Berechnungsbereich)

        Punkt(30) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(31) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(32) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, Berechnungsbereich)
        Punkt(33) = New Vector2(0 - Dicke_Material_4, Berechnungsbereich)

        Punkt(40) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(41) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(42) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, Berechnungsbereich)
        Punkt(43) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, Berechnungsbereich)

        Punkt(50) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(51) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(52) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, Berechnungsbereich)
        Punkt(53) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, Berechnungsbereich)

        ' Points 100–105 and 110–113 start at the middle of layer 7. From there they reach down
        ' through layer 3 and the fixed 0.05 below it, while the 100s run right to the model edge.
        Punkt(100) = New Vector2(Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(101) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7 / 2, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(102) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7 / 2, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Material_Speicher)
        Punkt(103) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Material_Speicher)
        Punkt(104) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(105) = New Vector2(Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)

        Punkt(110) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7 / 2, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(111) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2)
        Punkt(112) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Material_Speicher)
        Punkt(113) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7 / 2, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Material_Speicher)

        ' Lower part below layer 3, which extends a further Berechnungsbereich downward. Example:
        ' with d1 = d2 = 0.05, d3 = 0.2, d4 = 0.01, d5 = 0.3 and extent 1.275, Punkt(152) and
        ' Punkt(153) reach y = -(0.05+0.05+0.2+0.3+0.01+1.275) = -1.885.
        Punkt(150) = New Vector2(0 + Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Wand_Rechts)
        Punkt(151) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern)
        Punkt(152) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)
        Punkt(153) = New Vector2(0, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)
        Punkt(154) = New Vector2(0, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4)
        Punkt(155) = New Vector2(0 + Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Wand_Rechts - Dicke_Material_4)

        ' Punkt(165) repeats Punkt(160) and Punkt(166) repeats Punkt(151). Because of this, the
        ' upper strip polygon shares its corners exactly with the neighbouring areas.
        Punkt(160) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(161) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(162) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)
        Punkt(163) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)
        Punkt(164) = New Vector2(0 + Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(165) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(166) = New Vector2(0 - Dicke_Material_4, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern)
        Punkt(167) = New Vector2(0 + Berechnungsbereich, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Wand_Rechts)

        Punkt(170) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(171) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(172) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)
        Punkt(173) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)

        Punkt(180) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(181) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3)
        Punkt(182) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)
        Punkt(183) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Dicke_Daemmung_100_Mauern - Dicke_Material_4 - Berechnungsbereich)

        ' Punkt(200) and Punkt(201) span the full wall thickness at half height and define the
        ' U-value section. Punkt(210) and Punkt(211) place the heated-room labels in the upper and
        ' lower zones.
        Punkt(200) = New Vector2(0, Berechnungsbereich / 2)
        Punkt(201) = New Vector2(0 - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7, Berechnungsbereich / 2)
        Punkt(210) = New Vector2(Berechnungsbereich / 2, Berechnungsbereich / 2)
        Punkt(211) = New Vector2(Berechnungsbereich / 2, 0 - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 - Berechnungsbereich / 2)
        ' Places the template name centred between the outer wall face and the right edge, 0.3
        ' above the top. Example: with outer face -0.425 and edge 1.275, x = 0.425.
        Punkt(212) = New Vector2((Punkt(52).x + Punkt(3).x) / 2, Punkt(52).y + 0.3)

        ' The dimension chain runs along the outer wall face, from the bottom of the lower part to
        ' the top edge.
        Punkt(220) = New Vector2(Punkt(182).x, Punkt(182).y)
        Punkt(221) = New Vector2(Punkt(182).x, Punkt(52).y)

        ' Flag pairs: the first point sits in the middle of a layer's thickness and the second
        ' sits outside the model. The x or y offsets step by 0.08 (0.1, 0.18, 0.26, 0.34), so
        ' neighbouring flags do not overlap.
        Punkt(240) = New Vector2(Berechnungsbereich / 2 + 0.1, Punkt(3).y - Dicke_Material_1 / 2)
        Punkt(241) = New Vector2(Berechnungsbereich / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Berechnungsbereich / 2 + 0.18, Punkt(3).y - Dicke_Material_1 - Dicke_Material_2 / 2)
        Punkt(243) = New Vector2(Berechnungsbereich / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Berechnungsbereich / 2 + 0.26, Punkt(3).y - Dicke_Material_1 - Dicke_Material_2 - Dicke_Material_3 / 2)
        Punkt(245) = New Vector2(Berechnungsbereich / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(246) = New Vector2(Punkt(1).x - Dicke_Material_4 / 2, Berechnungsbereich / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Berechnungsbereich / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Dicke_Material_4 - Dicke_Material_5 / 2, Berechnungsbereich / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Berechnungsbereich / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 / 2, Berechnungsbereich / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Berechnungsbereich / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Dicke_Material_4 - Dicke_Material_5 - Dicke_Material_6 - Dicke_Material_7 / 2, Berechnungsbereich / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, Berechnungsbereich / 2 + 0.34)

        ' Length passed to the U-value section: twice the extent plus all slab layers, the lower
        ' insulation depth and layer 4. Example: 1.275 + 0.05 + 0.05 + 0.2 + 0.3 + 0.01 + 1.275 =
        ' 3.16.
        Wirkungslaenge(1) = Berechnungsbereich + Dicke_Material_1 + Dicke_Material_2 + Dicke_Material_3 + Dicke_Daemmung_100_Mauern + Dicke_Material_4 + Berechnungsbereich


    End Sub

    ''' <summary>
    ''' Builds template 116006 in a new PsiTherm view from the points computed above and closes the
    ''' form on success. Any exception is shown to the user and leaves the form open.
    ''' </summary>
    Private Sub Detail_116006_Bauen()
        Try
            Dim Berechnungsart As Integer

            ' The item data of the selected calculation type (0, 1 or 2 below) decides the
            ' calculation mode and whether a dimension chain is drawn.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt access, because it re-creates the arrays that all the
            ' polygons below read.
            Detail_116006_Abmessungen()

            Dim view As CyCore.IView = CyCore.Application.ActiveView
            Dim view_psitherm As PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20) ' Wenn überflüssige Strecken abgeschnitten werden, ist PsiThermView = Nothing
            ' Returns without a message and without closing the form.
            If view_psitherm Is Nothing Then Return
            ' Maps material selectors to local names by index. Selector 2 feeds three of these
            ' names, so those areas receive the same material.
            Dim Material_Stahlbeton = Auswahl_Material(1).AecMaterial
            Dim Material_Daemmung = Auswahl_Material(2).AecMaterial
            Dim Material_Estrich = Auswahl_Material(2).AecMaterial                 'a03
            Dim Material_Heizestrich = Auswahl_Material(2).AecMaterial             'a04
            Dim Material_Putz = Auswahl_Material(3).AecMaterial                    'a03
            Dim Material_YTONG_WM = Auswahl_Material(4).AecMaterial                'a05
            Dim Material_Mauerwerk_Innenputz = Auswahl_Material(5).AecMaterial     'a06
            Dim Material_Mauerwerk_Multipor_WI = Auswahl_Material(6).AecMaterial   'a07
            Dim Material_Steildach = Auswahl_Material(7).AecMaterial               'a08
            'Wärmebrücken-Vorlage
            Dim Heizbereichspolygon As Geo2D.Poly2
            ' Each heat area is a closed polygon whose points are added in order around its
            ' outline. Material and mesh density are then assigned per area.
            Heizbereichspolygon = New Geo2D.Poly2()                                'a03
            Heizbereichspolygon.AddPoint(Punkt(5))                                 'a03
            Heizbereichspolygon.AddPoint(Punkt(6))                                 'a03
            Heizbereichspolygon.AddPoint(Punkt(9))                                 'a03
            Heizbereichspolygon.AddPoint(Punkt(3))                                 'a03
            view_psitherm.CreateHeatArea(Heizbereichspolygon, Material_Stahlbeton, False, PsiTherm.eMeshDensity.mittel, False) 'a05
            Dim Heizbereichspolygon_180_Daemmung As New Poly2()                'a06
            Heizbereichspolygon_180_Daemmung.AddPoint(Punkt(1))                    'a06
            Heizbereichspolygon_180_Daemmung.AddPoint(Punkt(2))                    'a06
            Heizbereichspolygon_180_Daemmung.AddPoint(Punkt(8))                    'a06
            Heizbereichspolygon_180_Daemmung.AddPoint(Punkt(5))                    'a06
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Daemmung, Material_Daemmung, False, PsiTherm.eMeshDensity.grob, False) 'a06
            ' Daemmung_einfuegen receives the corner points of the area just created, in the order
            ' given here.
            Daemmung_einfuegen(view_psitherm, Punkt(1), Punkt(2), Punkt(5))     'a06
            Dim Heizbereichspolygon_180_Estrich As New Poly2()                 'a06
            Heizbereichspolygon_180_Estrich.AddPoint(Punkt(6))                     'a06
            Heizbereichspolygon_180_Estrich.AddPoint(Punkt(8))                     'a06
            Heizbereichspolygon_180_Estrich.AddPoint(Punkt(4))                     'a06
            Heizbereichspolygon_180_Estrich.AddPoint(Punkt(9))                     'a06
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Estrich, Material_Estrich, False, PsiTherm.eMeshDensity.mittel, False) 'a06
            Daemmung_einfuegen(view_psitherm, Punkt(8), Punkt(4), Punkt(10))     'a06
            Daemmung_einfuegen(view_psitherm, Punkt(7), Punkt(10), Punkt(9))         'a06
            'Zusammenstellung der Materialien
            Dim choice As New Poly2()                                          'a03
            choice.AddPoint(Punkt(20))                                                 'a03
            choice.AddPoint(Punkt(21))                                                 'a03
            choice.AddPoint(Punkt(22))                                                 'a03
            choice.AddPoint(Punkt(23))                                                 'a03
            ' The wall layers 4 to 7 are created as four adjacent rectangles whose shared edges
            ' come from identical coordinates in Detail_116006_Abmessungen.
            view_psitherm.CreateHeatArea(choice, Material_YTONG_WM, False, PsiTherm.eMeshDensity.grob, False) 'a05
            Dim Heizbereichspolygon_180_Heizestrich As New Poly2                                 'a05
            Heizbereichspolygon_180_Heizestrich.AddPoint(Punkt(30))                              'a05
            Heizbereichspolygon_180_Heizestrich.AddPoint(Punkt(31))                               'a05
            Heizbereichspolygon_180_Heizestrich.AddPoint(Punkt(32))                              'a05
            Heizbereichspolygon_180_Heizestrich.AddPoint(Punkt(33))                             'a05
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Heizestrich, Material_Mauerwerk_Innenputz, False, PsiTherm.eMeshDensity.fein, False) 'a05
            Daemmung_einfuegen(view_psitherm, Punkt(30), Punkt(33), Punkt(31))
            Dim Heizbereichspolygon_180_Putz As New Poly2()                 'a06
            Heizbereichspolygon_180_Putz.AddPoint(Punkt(40))                     'a06
            Heizbereichspolygon_180_Putz.AddPoint(Punkt(41))                     'a06
            Heizbereichspolygon_180_Putz.AddPoint(Punkt(42))                     'a06
            Heizbereichspolygon_180_Putz.AddPoint(Punkt(43))                     'a06
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Putz, Material_Mauerwerk_Multipor_WI, False, PsiTherm.eMeshDensity.grob, False) 'a06
            Dim Heizbereichspolygon_180_Ytong_WM As New Poly2()                                 'a05
            Heizbereichspolygon_180_Ytong_WM.AddPoint(Punkt(50))                              'a05
            Heizbereichspolygon_180_Ytong_WM.AddPoint(Punkt(51))                               'a05
            Heizbereichspolygon_180_Ytong_WM.AddPoint(Punkt(52))                              'a05
            Heizbereichspolygon_180_Ytong_WM.AddPoint(Punkt(53))                             'a05
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Ytong_WM, Material_Steildach, False, PsiTherm.eMeshDensity.fein, False) 'a05
            '-----------Heizestrich----------------
            Dim Heizbereichspolygon_180_Ytong As New Poly2()      'a04
            ' Six-point outline that uses the fixed 0.05 step computed in
            ' Detail_116006_Abmessungen.
            Heizbereichspolygon_180_Ytong.AddPoint(Punkt(100))                     'a04
            Heizbereichspolygon_180_Ytong.AddPoint(Punkt(101))                     'a04
            Heizbereichspolygon_180_Ytong.AddPoint(Punkt(102))                     'a04
            Heizbereichspolygon_180_Ytong.AddPoint(Punkt(103))                     'a04
            Heizbereichspolygon_180_Ytong.AddPoint(Punkt(104))                     'a04
            Heizbereichspolygon_180_Ytong.AddPoint(Punkt(105))                     'a04
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Ytong, Material_Putz, False, PsiTherm.eMeshDensity.fein, False) 'a04
            Dim Heizbereichspolygon_180_Estrich_2 As New Poly2()       'a04
            Heizbereichspolygon_180_Estrich_2.AddPoint(Punkt(110))                     'a04
            Heizbereichspolygon_180_Estrich_2.AddPoint(Punkt(111))                     'a04
            Heizbereichspolygon_180_Estrich_2.AddPoint(Punkt(112))                     'a04
            Heizbereichspolygon_180_Estrich_2.AddPoint(Punkt(113))                     'a04
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Estrich_2, Material_Steildach, False, PsiTherm.eMeshDensity.mittel, False) 'a04
            '-----------Heizestrich Ende ----------------
            Dim Heizbereichspolygon_180_Sp_67_08_Stahlbeton As New Poly2()                 'a04
            ' Lower part outline; its right edge is offset by the fixed 0.02 and by layer 4.
            Heizbereichspolygon_180_Sp_67_08_Stahlbeton.AddPoint(Punkt(150))                    'a04
            Heizbereichspolygon_180_Sp_67_08_Stahlbeton.AddPoint(Punkt(151))                     'a04
            Heizbereichspolygon_180_Sp_67_08_Stahlbeton.AddPoint(Punkt(152))                     'a04
            Heizbereichspolygon_180_Sp_67_08_Stahlbeton.AddPoint(Punkt(153))                     'a04
            Heizbereichspolygon_180_Sp_67_08_Stahlbeton.AddPoint(Punkt(154))                     'a04
            Heizbereichspolygon_180_Sp_67_08_Stahlbeton.AddPoint(Punkt(155))                     'a04
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Sp_67_08_Stahlbeton, Material_YTONG_WM, False, PsiTherm.eMeshDensity.grob, False) 'a04
            Dim Heizbereichspolygon_180_Putz_links As New Poly2()                       'a06
            Heizbereichspolygon_180_Putz_links.AddPoint(Punkt(160))                  'a06
            Heizbereichspolygon_180_Putz_links.AddPoint(Punkt(161))                    'a06
            Heizbereichspolygon_180_Putz_links.AddPoint(Punkt(162))                  'a06
            Heizbereichspolygon_180_Putz_links.AddPoint(Punkt(163))                 'a06
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Putz_links, Material_Mauerwerk_Innenputz, False, PsiTherm.eMeshDensity.fein, False) 'a06
            Daemmung_einfuegen(view_psitherm, Punkt(160), Punkt(163), Punkt(161))   'a06
            Dim Heizbereichspolygon_180_Putz_oben As New Poly2()                      'a06
            Heizbereichspolygon_180_Putz_oben.AddPoint(Punkt(164))                    'a06
            Heizbereichspolygon_180_Putz_oben.AddPoint(Punkt(165))                 'a06
            Heizbereichspolygon_180_Putz_oben.AddPoint(Punkt(166))                 'a06
            Heizbereichspolygon_180_Putz_oben.AddPoint(Punkt(167))                 'a06
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Putz_oben, Material_Mauerwerk_Innenputz, False, PsiTherm.eMeshDensity.fein, False) 'a06
            ' This call passes four points, unlike the three-point calls above.
            Daemmung_einfuegen(view_psitherm, Punkt(164), Punkt(165), Punkt(167), Punkt(166))   'a06
            Dim Heizbereichspolygon_180_Putz_oben_Ecke_Mitte As New Poly2()           'a06
            Heizbereichspolygon_180_Putz_oben_Ecke_Mitte.AddPoint(Punkt(170))       'a06
            Heizbereichspolygon_180_Putz_oben_Ecke_Mitte.AddPoint(Punkt(171))      'a06
            Heizbereichspolygon_180_Putz_oben_Ecke_Mitte.AddPoint(Punkt(172))       'a06
            Heizbereichspolygon_180_Putz_oben_Ecke_Mitte.AddPoint(Punkt(173))      'a06
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Putz_oben_Ecke_Mitte, Material_Mauerwerk_Multipor_WI, False, PsiTherm.eMeshDensity.grob, False) 'a06
            Dim Heizbereichspolygon_180_Ytong_WA As New Poly2()      'a05
            Heizbereichspolygon_180_Ytong_WA.AddPoint(Punkt(180))                     'a05
            Heizbereichspolygon_180_Ytong_WA.AddPoint(Punkt(181))                     'a05
            Heizbereichspolygon_180_Ytong_WA.AddPoint(Punkt(182))                     'a05
            Heizbereichspolygon_180_Ytong_WA.AddPoint(Punkt(183))                     'a05
            view_psitherm.CreateHeatArea(Heizbereichspolygon_180_Ytong_WA, Material_Steildach, False, PsiTherm.eMeshDensity.fein, False) 'a05
            'Innen generell= links oben, Außen generell=rechts unten
            'Randbedingung 1 (Außen)
            Dim aussen_1 As New Poly2()
            ' Outside boundary along the full outer wall face, from the bottom of the lower part
            ' (Punkt(182)) to the top edge (Punkt(52)).
            aussen_1.AddPoint(Punkt(182))
            aussen_1.AddPoint(Punkt(52))
            view_psitherm.CreateHeatBoundary(PsiTherm.BoundaryType.outside, aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            'Randbedingung 2 (Innen)
            Dim innen_1 As New Poly2()
            ' All inside boundaries share the RB_Innen_2 settings. They cover the inner wall face,
            ' the top of the slab and two edges of the lower part.
            innen_1.AddPoint(Punkt(23))
            innen_1.AddPoint(Punkt(1))
            view_psitherm.CreateHeatBoundary(PsiTherm.BoundaryType.inside, innen_1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'Randbedingung 2.1 (Innen)
            Dim innen_2 As New Poly2()                                          'a03
            innen_2.AddPoint(Punkt(1))                                                 'a03
            innen_2.AddPoint(Punkt(3))
            view_psitherm.CreateHeatBoundary(PsiTherm.BoundaryType.inside, innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'Randbedingung 2.2 (Innen)
            Dim innen_3 As New Poly2()                                          'a03
            innen_3.AddPoint(Punkt(153))                                                 'a03
            innen_3.AddPoint(Punkt(154))
            view_psitherm.CreateHeatBoundary(PsiTherm.BoundaryType.inside, innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim innen_4 As New Poly2()                                          'a03
            innen_4.AddPoint(Punkt(154))                                                 'a03
            innen_4.AddPoint(Punkt(155))
            view_psitherm.CreateHeatBoundary(PsiTherm.BoundaryType.inside, innen_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'U-Wert-Schnitt
            view_psitherm.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)

            ' Values 0 and 1 select Heatings and 2 selects Krwmean. Any other value leaves the
            ' view's calculation type unchanged.
            Select Case Berechnungsart
                Case 0, 1
                    view_psitherm.CalculationType = PsiTherm.eCalculationType.Heatings
                Case 2
                    view_psitherm.CalculationType = PsiTherm.eCalculationType.Krwmean
            End Select

            ' Bemaßung
            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then
                ' The dimension chain is drawn only for types 0 and 1. It is placed 0.3 off the
                ' line Punkt(220)–Punkt(221).
                Masskette_einfuegen(view_psitherm, Punkt(220), Punkt(221), -0.3, "AAW")
            End If

            ' The same heated-room text is placed in both zones, while the template name goes
            ' above the model.
            Text_einfuegen(view_psitherm, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Right)
            Text_einfuegen(view_psitherm, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Right)
            Text_einfuegen(view_psitherm, Punkt(212), My.Resources.Name_Auswahl_116_006, HAlignment.Right)

            ' Flags are numbered 1 to 7 for the layer thicknesses. The first three are passed "SN"
            ' and the wall layers are passed "WO".
            If Beschriftung = True Then
                Fahne_einfuegen(view_psitherm, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(view_psitherm, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(view_psitherm, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(view_psitherm, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(view_psitherm, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(view_psitherm, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(view_psitherm, Punkt(252), Punkt(253), "7", "WO")
            End If


            ' Zooms to fit and activates the new view's parent window before this form is closed.
            view_psitherm.ZoomAll()
            CyCore.Application.OnMdiChildActivate(view_psitherm.ParentView)

            Me.Close()
        Catch ex As Exception
            ' Shows message and stack trace. Because Me.Close is skipped, the user stays on the
            ' form.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for template 116013: it enables nine material selectors and thickness
    ''' fields, preselects their materials, sets the thickness values and shows the preview.
    ''' </summary>
    Private Sub Detail_116013_Setzen()
        Dim Anzahl_Materialien As Integer
        ' Upper bound 10 gives indices 0 to 10; only 1 to 9 are used, matching Anzahl_Materialien.
        Dim suchen_material(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Berechungsart_Setzen(1, True, False, False, False, False, False)
        Anzahl_Materialien = 9
        Materialauswahl_aktivieren(Anzahl_Materialien)
        ' The activation calls use the same count of nine, which must match the number of lookups
        ' and thickness setters below.
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Looks up each preset by the name held in a form field. Material_Putz is looked up twice,
        ' so selectors 4 and 6 start with the same material.
        suchen_material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        suchen_material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)      'a03
        suchen_material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)    'a03
        suchen_material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)        'a03
        suchen_material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM) 'a03
        suchen_material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)          'a06
        suchen_material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)            'a06
        suchen_material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)      'a03
        suchen_material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)               'a06

        ' Index i of suchen_material feeds selector i. A lookup that finds nothing is passed on
        ' unchanged.
        For i = 1 To Anzahl_Materialien
            Auswahl_Material(i).InitMaterialSelector(suchen_material(i))
        Next

        ' In every call the first value lies between the second and the third.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.1, 0.05, 0.3)
        Materialdicke_8_setzen(0.2, 0.15, 0.3)
        Materialdicke_9_setzen(0.1, 0.05, 0.3)

        ' Loads the picture for this template into the preview.
        Vorlage_Vorschau(116013)

    End Sub



    ''' <summary>
    ''' Shows the template picture from the plug-in folder beside the application executable.
    ''' </summary>
    Private Sub Detail_116013_Vorschau()
        ' Backslashes are replaced with the platform separator before loading. Image.FromFile
        ' throws if the file is missing and keeps the file open while the image is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_116013.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub


End Class
