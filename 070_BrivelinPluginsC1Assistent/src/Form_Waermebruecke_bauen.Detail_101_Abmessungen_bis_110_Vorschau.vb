' Builds thermal-bridge detail 101 as a PsiTherm view from the thicknesses and slope entered in
' the dialog, and prepares the dialog and preview picture for detail 110. Detail_101_Bauen first
' reads the selected calculation type, then calls Detail_101_Abmessungen, which fills the
' form-level arrays Punkt and Wirkungslaenge. Bauen then turns those points into heat areas,
' boundary lines, U-value sections, dimension chains and texts, and closes the dialog.
' Detail_110_Setzen enables and pre-fills six material selectors and thickness fields before
' asking for preview 110. Detail_110_Vorschau loads the matching picture from the plug-in folder.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Deklaration"

    'Materialauswahl

    'Randbedingungen
    'Außen
    'Innen

#End Region

#Region "Details"

    ''' <summary>
    ''' Fills Punkt and Wirkungslaenge from the thickness, slope and Abseite textboxes. Many points
    ''' are built from earlier ones, so the order of assignments matters. Every index that
    ''' Detail_101_Bauen reads must be set here; the ReDim below clears any points left from an
    ''' earlier run.
    ''' </summary>
    Private Sub Detail_101_Abmessungen()
        Try
            'Definitionen
            'Dicke Estrich/Warmwasser
            Dim Dicke_Estrich As Double
            ' The screed extent is three times the wall build-up, with a floor of 1. For
            ' thicknesses 0.01 + 0.3 + 0.015 the result is 0.325 * 3 = 0.975, which is below 1, so
            ' 1 is used; for a total of 0.4 it would be 1.2.
            If ((CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3) > 1 Then
                Dicke_Estrich = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
            Else
                ' The floor of 1 keeps the screed strip and the lower wall edge a fixed minimum
                ' length for thin walls.
                Dicke_Estrich = 1
            End If
            'Anzahl der Punkte festlegen
            ReDim Punkt(100)
            'Wirkungslaengen
            ReDim Wirkungslaenge(2)
            'Beheizungsabstaende
            Dim Abstand_Heizrohr_X As Double = 0.1
            ' Fixed offsets in the drawing's length units; only layer thicknesses, Abseite and the
            ' slope come from the dialog.
            Dim Abstand_Heizrohr_Y As Double = 0.1
            Dim Dicke_Versatz As Double = 0.04
            ' CSng parses the text with the current culture and widens the Single to Double. Text
            ' that cannot be converted throws, and the Catch at the end of this method handles it.
            Dim Dicke_Heizrohr As Double = CSng(Dicke_Material_4.Text)
            Dim Dicke_Warmwasserleitung As Double = 0.07
            Dim Dicke_Warmwasserdaemmung As Double = 0.05
            ' Abseite sets how far the Glattstrich points 30 to 32 lie from Punkt(16) in x.
            Dim Abseite As Double = CSng(Wert_Abseite.Text)

            'Punkte festlegen
            'Schichtgrenzen _X
            Punkt(1) = New Vector2(0, 0)
            ' Points 1 to 4 mark the layer boundaries on y = 0, running toward negative x. With
            ' 0.01, 0.3 and 0.015 they sit at x = 0, -0.01, -0.31 and -0.325.
            Punkt(2) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0)
            Punkt(3) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0)
            Punkt(4) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0)

            ' Points 5 to 8 repeat the x values of 1 to 4 at y = -Dicke_Estrich, so pairs such as
            ' 1-2-6-5 form the layer rectangles.
            Punkt(5) = New Vector2(0, 0 - Dicke_Estrich)
            Punkt(6) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0 - Dicke_Estrich)
            Punkt(7) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - Dicke_Estrich)
            Punkt(8) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0 - Dicke_Estrich)
            'Estrichkante
            Punkt(9) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Warmwasserleitung, 0)
            ' Points 9 and 10 lie inside the masonry, 0.07 and 0.12 to the right of Punkt(3). With
            ' Punkt(3).x = -0.31 they are at -0.24 and -0.19.
            Punkt(10) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Warmwasserleitung + Dicke_Warmwasserdaemmung, 0)
            ' Punkt(11) mirrors the screed extent onto positive x; it is a corner of both the
            ' Estrich Litzen area and the inside boundary rb_linie_5.
            Punkt(11) = New Vector2(0 + Dicke_Estrich, 0)
            'Heizrohr_X
            Punkt(12) = New Vector2(Punkt(4).x, 0 + CSng(Dicke_Material_6.Text) + Abstand_Heizrohr_Y)
            ' Points 12 to 15 share the height Dicke_Material_6 + 0.1 and take their x from points
            ' 4, 3, 9 and 10. They close the layer and Litzen polygons at the top.
            Punkt(13) = New Vector2(Punkt(3).x, 0 + CSng(Dicke_Material_6.Text) + Abstand_Heizrohr_Y)
            Punkt(14) = New Vector2(Punkt(9).x, 0 + CSng(Dicke_Material_6.Text) + Abstand_Heizrohr_Y)
            Punkt(15) = New Vector2(Punkt(10).x, 0 + CSng(Dicke_Material_6.Text) + Abstand_Heizrohr_Y)
            'Warmwasserdämmung
            Punkt(16) = New Vector2(Punkt(10).x, 0 + CSng(Dicke_Material_6.Text))
            ' Points 16, 17, 18 and 19 form a 0.1 by 0.1 square starting at Punkt(10).x, used for
            ' the Litzendämmung area.
            Punkt(17) = New Vector2(Punkt(10).x + Abstand_Heizrohr_X, 0 + CSng(Dicke_Material_6.Text))
            Punkt(18) = New Vector2(Punkt(16).x, 0 + CSng(Dicke_Material_6.Text) + Abstand_Heizrohr_Y)
            Punkt(19) = New Vector2(Punkt(17).x, 0 + CSng(Dicke_Material_6.Text) + Abstand_Heizrohr_Y)
            ' Punkt(20) sits at the screed extent on height Dicke_Material_6; together with 10, 11
            ' and 16 it bounds the Estrich Litzen area.
            Punkt(20) = New Vector2(Punkt(11).x, 0 + CSng(Dicke_Material_6.Text))
            'Heizrohr und Fussboden
            Punkt(22) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, Dicke_Versatz, Punkt(18)))
            ' Punkt_Polar is called with an angle (Wert_Neigung plus a quarter-turn offset), a
            ' length and a start point. Punkt(22) is offset by Dicke_Versatz from Punkt(18), and
            ' Punkt(23) uses the height difference between 18 and 22.
            Punkt(23) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), Punkt(18).y - Punkt(22).y, Punkt(22)))
            Punkt(24) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), Dicke_Estrich, Punkt(22)))
            ' Punkt(24) lies Dicke_Estrich along the slope from 22, and Punkt(25) lies
            ' Dicke_Heizrohr across it (+90). Punkt(25) ends both the second outside boundary and
            ' the second effective length.
            Punkt(25) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, Dicke_Heizrohr, Punkt(24)))
            'Heizrohr und Trennwand
            Punkt(27) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 180, Dicke_Estrich, Punkt(22)))
            ' Punkt(27) is the counterpart of 24 in the opposite direction (+180). It must be
            ' computed before Punkt(26), which is offset from it like 25 is offset from 24.
            Punkt(26) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, Dicke_Heizrohr, Punkt(27)))
            'Schalungsabstand
            Punkt(28) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, Punkt(22).x - Punkt(12).x, Punkt(22)))
            'Heizrohr Durchbrechung Trennwand
            Punkt(29) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(12).x - Punkt(26).x, Punkt(26)))
            'Glattstrich
            Punkt(30) = New Vector2(Punkt(16).x + Abseite - CSng(Dicke_Material_5.Text) - 0.03, Punkt(17).y)
            ' Points 30, 31 and 32 lie on the height of Punkt(17). Their x values are Punkt(16).x
            ' + Abseite minus Dicke_Material_5 + 0.03, minus Dicke_Material_5, and minus nothing.
            Punkt(31) = New Vector2(Punkt(16).x + Abseite - CSng(Dicke_Material_5.Text), Punkt(17).y)
            Punkt(32) = New Vector2(Punkt(16).x + Abseite, Punkt(17).y)
            'Die Dicke des Glattstrichs ist unskaliert
            Punkt(33) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(30).x - Punkt(23).x, Punkt(23)))
            ' Points 33 to 35 follow the slope from Punkt(23) to reach the x values of 30 to 32;
            ' they close the insulation and Glattstrich areas at the top.
            Punkt(34) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(31).x - Punkt(23).x, Punkt(23)))
            Punkt(35) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(32).x - Punkt(23).x, Punkt(23)))
            ' Punkt(36) drops straight down (270) by Dicke_Material_5, while Punkt(37) drops
            ' perpendicular to the slope from 24. These two offsets give the two Glattstrich
            ' polygons their different shapes.
            Punkt(36) = New Vector2(Punkt_Polar(270, CSng(Dicke_Material_5.Text), Punkt(35)))
            ' Punkt(37) starts the inside boundary rb_linie_3 and is the anchor for the U2 label
            ' points.
            Punkt(37) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, CSng(Dicke_Material_5.Text), Punkt(24)))

            'Abdichtung
            Punkt(38) = New Vector2(Punkt(32).x, Punkt(20).y + CSng(Dicke_Material_7.Text))
            ' The sealing and floor-covering stack sits above Punkt(20) by Dicke_Material_7 and
            ' then by Dicke_Material_8. Points 39 and 41 are 0.02 to the right of Punkt(32), which
            ' gives the floor strip its width.
            Punkt(39) = New Vector2(Punkt(32).x + 0.02, Punkt(20).y + CSng(Dicke_Material_7.Text))
            Punkt(40) = New Vector2(Punkt(32).x, Punkt(20).y + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_8.Text))
            Punkt(41) = New Vector2(Punkt(32).x + 0.02, Punkt(20).y + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_8.Text))
            Punkt(42) = New Vector2(Punkt(20).x, Punkt(20).y + CSng(Dicke_Material_7.Text))
            ' Punkt(43) ends rb_linie_4 and is the outer top corner of the Bodenbelag area.
            Punkt(43) = New Vector2(Punkt(20).x, Punkt(20).y + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_8.Text))

            'Beschriftung
            Punkt(50) = New Vector2(0 + Dicke_Estrich / 2, Punkt(12).y + 0.25)
            ' Punkt(51) is at mid-height of the wall (-Dicke_Estrich / 2). Points 52 and 53 copy
            ' that height with the x values of 5 and 8, so the U1 section spans the full wall
            ' thickness.
            Punkt(51) = New Vector2(0 + Dicke_Estrich / 2, 0 - Dicke_Estrich / 2)
            Punkt(52) = New Vector2(Punkt(5).x, Punkt(51).y)
            Punkt(53) = New Vector2(Punkt(8).x, Punkt(51).y)
            ' Punkt(54) is 0.25 back along the slope from 37. Punkt(55) crosses the slope by
            ' Dicke_Heizrohr + Dicke_Material_5, so U2 runs across the sloped layers.
            Punkt(54) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 180, 0.25, Punkt(37)))
            Punkt(55) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, Dicke_Heizrohr + CSng(Dicke_Material_5.Text), Punkt(54)))

            'Infotext
            Punkt(100) = New Vector2(Punkt(25).x, Punkt(25).y + 0.3)

            'Wirkungslaengen
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(8), Punkt(29))
            ' Both effective lengths use the same point pairs as the two outside boundaries and
            ' the two dimension chains (8 to 29, then 29 to 25). They must change together with
            ' those.
            Wirkungslaenge(2) = Punkt_Abstand(Punkt(29), Punkt(25))
        Catch ex As Exception
            ' Errors are shown with message and stack trace instead of being passed to the caller.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Creates detail 101 in a new PsiTherm view. Detail_101_Abmessungen has to run before any
    ''' Punkt index is read. After building the detail, the method zooms, hands the view to the
    ''' application and closes the dialog.
    ''' </summary>
    Private Sub Detail_101_Bauen()
        Try
            ' GetItemData maps the selected list entry to a number; the Select Case near the end
            ' expects 0, 1 or 2.
            Dim Berechungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            Detail_101_Abmessungen()

            'View bereitstellen
            Dim View As IView = Application.ActiveView
            ' 20 is passed unchanged to CreatePsiThermView. If no detail comes back, the method
            ' returns early and the dialog stays open.
            Dim NeuesDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If NeuesDetail Is Nothing Then Exit Sub

#Region "Wärmeflächen"

            'Heizfläche
            Dim Heizfl_Material As New Geo2D.Poly2
            ' The heating polygon 29-26-27-28 uses selector 0. It is the only area created with
            ' True as the third argument.
            Heizfl_Material.AddPoint(Punkt(29))
            Heizfl_Material.AddPoint(Punkt(26))
            Heizfl_Material.AddPoint(Punkt(27))
            Heizfl_Material.AddPoint(Punkt(28))
            Dim Heizfl_Material_Wert As IAECMaterial = Auswahl_Material(0).AecMaterial
            NeuesDetail.CreateHeatArea(Heizfl_Material, Heizfl_Material_Wert, True, eMeshDensity.Alles, False)

            'Wärmeflächen für Materialien
            'Außenputz
            Dim Materialfl_Putz As New Geo2D.Poly2
            ' Each polygon lists its corners in order around the shape (1-2-6-5, not 1-2-5-6), so
            ' its edges do not cross.
            Materialfl_Putz.AddPoint(Punkt(1))
            Materialfl_Putz.AddPoint(Punkt(2))
            Materialfl_Putz.AddPoint(Punkt(6))
            Materialfl_Putz.AddPoint(Punkt(5))
            Dim Materialfl_Putz_Wert As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Mesh density is chosen per area: Grosse for the plaster layers, Kleine for masonry
            ' and screed, Mittel for most of the rest.
            NeuesDetail.CreateHeatArea(Materialfl_Putz, Materialfl_Putz_Wert, False, eMeshDensity.Grosse, False)
            'Mauerwerk
            Dim Materialfl_Mauerwerk As New Geo2D.Poly2
            Materialfl_Mauerwerk.AddPoint(Punkt(2))
            Materialfl_Mauerwerk.AddPoint(Punkt(3))
            Materialfl_Mauerwerk.AddPoint(Punkt(7))
            Materialfl_Mauerwerk.AddPoint(Punkt(6))
            ' Selector indexes run from 0 to 10 across this method, so Auswahl_Material needs at
            ' least eleven entries.
            Dim Materialfl_Mauerwerk_Wert As IAECMaterial = Auswahl_Material(2).AecMaterial
            NeuesDetail.CreateHeatArea(Materialfl_Mauerwerk, Materialfl_Mauerwerk_Wert, False, eMeshDensity.Kleine, False)
            'Innenputz
            Dim Materialfl_Putz_2 As New Geo2D.Poly2
            Materialfl_Putz_2.AddPoint(Punkt(8))
            Materialfl_Putz_2.AddPoint(Punkt(7))
            Materialfl_Putz_2.AddPoint(Punkt(13))
            Materialfl_Putz_2.AddPoint(Punkt(12))
            Dim Materialfl_Putz_2_Wert As IAECMaterial = Auswahl_Material(3).AecMaterial
            NeuesDetail.CreateHeatArea(Materialfl_Putz_2, Materialfl_Putz_2_Wert, False, eMeshDensity.Grosse, False)

            'Wärmeflächen für Warmwasseranlage
            'Estrich Litzen
            Dim Warmwasserlitze_Estrich As New Geo2D.Poly2
            Warmwasserlitze_Estrich.AddPoint(Punkt(10))
            Warmwasserlitze_Estrich.AddPoint(Punkt(11))
            Warmwasserlitze_Estrich.AddPoint(Punkt(20))
            Warmwasserlitze_Estrich.AddPoint(Punkt(16))
            Dim Warmwasserlitze_Estrich_Wert As IAECMaterial = Auswahl_Material(6).AecMaterial
            NeuesDetail.CreateHeatArea(Warmwasserlitze_Estrich, Warmwasserlitze_Estrich_Wert, False, eMeshDensity.Kleine, False)
            'Litzendämmung
            Dim Warmwasserlitze_Daemmung As New Geo2D.Poly2
            Warmwasserlitze_Daemmung.AddPoint(Punkt(16))
            Warmwasserlitze_Daemmung.AddPoint(Punkt(17))
            Warmwasserlitze_Daemmung.AddPoint(Punkt(19))
            Warmwasserlitze_Daemmung.AddPoint(Punkt(18))
            Dim Warmwasserlitze_Daemmung_Wert As IAECMaterial = Auswahl_Material(9).AecMaterial
            NeuesDetail.CreateHeatArea(Warmwasserlitze_Daemmung, Warmwasserlitze_Daemmung_Wert, False, eMeshDensity.Mittel, False)
            'Litzenstein
            Dim Warmwasserlitze_Stein As New Geo2D.Poly2
            Warmwasserlitze_Stein.AddPoint(Punkt(3))
            Warmwasserlitze_Stein.AddPoint(Punkt(9))
            Warmwasserlitze_Stein.AddPoint(Punkt(14))
            Warmwasserlitze_Stein.AddPoint(Punkt(13))
            ' The Litzenstein area reuses the masonry material from selector 2, so both areas
            ' always get the same material.
            Dim Warmwasserlitze_Stein_Wert As IAECMaterial = Auswahl_Material(2).AecMaterial
            NeuesDetail.CreateHeatArea(Warmwasserlitze_Stein, Warmwasserlitze_Stein_Wert, False, eMeshDensity.Mittel, False)
            'Litzenestrich
            Dim Warmwasserlitze_Estrich_2 As New Geo2D.Poly2
            Warmwasserlitze_Estrich_2.AddPoint(Punkt(9))
            Warmwasserlitze_Estrich_2.AddPoint(Punkt(10))
            Warmwasserlitze_Estrich_2.AddPoint(Punkt(15))
            Warmwasserlitze_Estrich_2.AddPoint(Punkt(14))
            Dim Warmwasserlitze_Estrich_2_Wert As IAECMaterial = Auswahl_Material(4).AecMaterial
            NeuesDetail.CreateHeatArea(Warmwasserlitze_Estrich_2, Warmwasserlitze_Estrich_2_Wert, False, eMeshDensity.Mittel, False)

            'Wärmeflächen für Heizkreis
            'Estrich bis Trennwand
            Dim Heizfl_Estrich As New Geo2D.Poly2
            ' This five-corner polygon has its top edge along the slope from 23 to 24, closing the
            ' gap between the wall top and the sloped screed.
            Heizfl_Estrich.AddPoint(Punkt(12))
            Heizfl_Estrich.AddPoint(Punkt(29))
            Heizfl_Estrich.AddPoint(Punkt(25))
            Heizfl_Estrich.AddPoint(Punkt(24))
            Heizfl_Estrich.AddPoint(Punkt(23))
            Dim Heizfl_Estrich_Wert As IAECMaterial = Auswahl_Material(4).AecMaterial
            NeuesDetail.CreateHeatArea(Heizfl_Estrich, Heizfl_Estrich_Wert, False, eMeshDensity.Kleine, False)
            'Schallschutzdämmung
            Dim Heizfl_Schallschutz As New Geo2D.Poly2
            Heizfl_Schallschutz.AddPoint(Punkt(30))
            Heizfl_Schallschutz.AddPoint(Punkt(31))
            Heizfl_Schallschutz.AddPoint(Punkt(34))
            Heizfl_Schallschutz.AddPoint(Punkt(33))
            ' Schallschutz and Litzendämmung both take selector 9.
            Dim Heizfl_Schallschutz_Wert As IAECMaterial = Auswahl_Material(9).AecMaterial
            NeuesDetail.CreateHeatArea(Heizfl_Schallschutz, Heizfl_Schallschutz_Wert, False, eMeshDensity.Mittel, False)
            'Glattstrich
            Dim Heizfl_Glattstrich As New Geo2D.Poly2
            Heizfl_Glattstrich.AddPoint(Punkt(31))
            Heizfl_Glattstrich.AddPoint(Punkt(32))
            Heizfl_Glattstrich.AddPoint(Punkt(35))
            Heizfl_Glattstrich.AddPoint(Punkt(34))
            Dim Heizfl_Glattstrich_Wert As IAECMaterial = Auswahl_Material(5).AecMaterial
            NeuesDetail.CreateHeatArea(Heizfl_Glattstrich, Heizfl_Glattstrich_Wert, False, eMeshDensity.Grosse, False)
            'Glattstrich_2
            Dim Heizfl_Glattstrich_2 As New Geo2D.Poly2
            Heizfl_Glattstrich_2.AddPoint(Punkt(35))
            Heizfl_Glattstrich_2.AddPoint(Punkt(36))
            Heizfl_Glattstrich_2.AddPoint(Punkt(37))
            Heizfl_Glattstrich_2.AddPoint(Punkt(24))
            ' Both Glattstrich polygons take selector 5; they differ only by the vertical and
            ' sloped offsets of points 36 and 37.
            Dim Heizfl_Glattstrich_2_Wert As IAECMaterial = Auswahl_Material(5).AecMaterial
            NeuesDetail.CreateHeatArea(Heizfl_Glattstrich_2, Heizfl_Glattstrich_2_Wert, False, eMeshDensity.Grosse, False)

            'Wärmeflächen für Abdichtung und Bodenbelag
            'Boden
            Dim Materialfl_Boden As New Geo2D.Poly2
            Materialfl_Boden.AddPoint(Punkt(38))
            Materialfl_Boden.AddPoint(Punkt(39))
            Materialfl_Boden.AddPoint(Punkt(41))
            Materialfl_Boden.AddPoint(Punkt(40))
            Dim Materialfl_Boden_Wert As IAECMaterial = Auswahl_Material(7).AecMaterial
            NeuesDetail.CreateHeatArea(Materialfl_Boden, Materialfl_Boden_Wert, False, eMeshDensity.Grosse, False)
            'Abdichtung
            Dim Materialfl_Abdichtung As New Geo2D.Poly2
            Materialfl_Abdichtung.AddPoint(Punkt(32))
            Materialfl_Abdichtung.AddPoint(Punkt(20))
            Materialfl_Abdichtung.AddPoint(Punkt(42))
            Materialfl_Abdichtung.AddPoint(Punkt(38))
            ' Boden and Abdichtung share selector 7; Bodenbelag uses 8.
            Dim Materialfl_Abdichtung_Wert As IAECMaterial = Auswahl_Material(7).AecMaterial
            NeuesDetail.CreateHeatArea(Materialfl_Abdichtung, Materialfl_Abdichtung_Wert, False, eMeshDensity.Mittel, False)
            'Bodenbelag
            Dim Materialfl_Bodenbelag As New Geo2D.Poly2
            Materialfl_Bodenbelag.AddPoint(Punkt(41))
            Materialfl_Bodenbelag.AddPoint(Punkt(39))
            Materialfl_Bodenbelag.AddPoint(Punkt(42))
            Materialfl_Bodenbelag.AddPoint(Punkt(43))
            Dim Materialfl_Bodenbelag_Wert As IAECMaterial = Auswahl_Material(8).AecMaterial
            NeuesDetail.CreateHeatArea(Materialfl_Bodenbelag, Materialfl_Bodenbelag_Wert, False, eMeshDensity.Mittel, False)

            'Dämmung
            Dim Materialfl_Daemmung As New Geo2D.Poly2
            Materialfl_Daemmung.AddPoint(Punkt(33))
            Materialfl_Daemmung.AddPoint(Punkt(23))
            Materialfl_Daemmung.AddPoint(Punkt(19))
            Materialfl_Daemmung.AddPoint(Punkt(17))
            Materialfl_Daemmung.AddPoint(Punkt(30))
            Dim Materialfl_Daemmung_Wert As IAECMaterial = Auswahl_Material(10).AecMaterial
            NeuesDetail.CreateHeatArea(Materialfl_Daemmung, Materialfl_Daemmung_Wert, False, eMeshDensity.Mittel, False)

#End Region

#Region "Randbedingungen"

            'Randbedingung festlegen
            Dim rb_linie_1 As New Geo2D.Poly2
            rb_linie_1.AddPoint(Punkt(8))
            rb_linie_1.AddPoint(Punkt(29))
            NeuesDetail.CreateHeatBoundary(BoundaryType.outside, rb_linie_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim rb_linie_2 As New Geo2D.Poly2
            rb_linie_2.AddPoint(Punkt(29))
            rb_linie_2.AddPoint(Punkt(25))
            NeuesDetail.CreateHeatBoundary(BoundaryType.outside, rb_linie_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim rb_linie_3 As New Geo2D.Poly2
            rb_linie_3.AddPoint(Punkt(37))
            rb_linie_3.AddPoint(Punkt(36))
            rb_linie_3.AddPoint(Punkt(40))
            ' The inside boundary runs from the sloped Glattstrich up to the floor stack
            ' (37-36-40). rb_linie_4 continues it to Punkt(43).
            NeuesDetail.CreateHeatBoundary(BoundaryType.inside, rb_linie_3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim rb_linie_4 As New Geo2D.Poly2
            rb_linie_4.AddPoint(Punkt(40))
            rb_linie_4.AddPoint(Punkt(43))
            NeuesDetail.CreateHeatBoundary(BoundaryType.inside, rb_linie_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim rb_linie_5 As New Geo2D.Poly2
            rb_linie_5.AddPoint(Punkt(11))
            rb_linie_5.AddPoint(Punkt(1))
            rb_linie_5.AddPoint(Punkt(5))
            ' The third inside line (11-1-5) reuses the RB_Innen_2 values rather than a separate
            ' set.
            NeuesDetail.CreateHeatBoundary(BoundaryType.inside, rb_linie_5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Uwert-Abschnitte
            Dim uVonPunkt_1 As Vector2 = Punkt(52)
            Dim uBisPunkt_1 As Vector2 = Punkt(53)
            ' The U sections pass the effective lengths computed with the same boundary point
            ' pairs; both use 1 as the last argument.
            NeuesDetail.CreateUValueSection(uVonPunkt_1, uBisPunkt_1, "U1", Wirkungslaenge(1), 1)

            Dim uVonPunkt_2 As Vector2 = Punkt(54)
            Dim uBisPunkt_2 As Vector2 = Punkt(55)
            NeuesDetail.CreateUValueSection(uVonPunkt_2, uBisPunkt_2, "U2", Wirkungslaenge(2), 1)

            'Berechnungsart
            Select Case Berechungsart
                ' Calculation types 0 and 1 both give UWert. Any other value leaves
                ' CalculationType at whatever the new detail already had.
                Case 0, 1
                    NeuesDetail.CalculationType = eCalculationType.UWert
                Case Is = 2
                    NeuesDetail.CalculationType = eCalculationType.PsiWert_FRsi
            End Select

            'Masskette einfügen
            Masskette_einfuegen(NeuesDetail, Punkt(8), Punkt(29), -0.2, "AAW")
            Masskette_einfuegen(NeuesDetail, Punkt(29), Punkt(25), -0.2, "AD")

            'Text einfügen
            Text_einfuegen(NeuesDetail, Punkt(50), My.Resources.Resources.Text_Beheizt)
            ' The same resource text is placed at both label points 50 and 51.
            Text_einfuegen(NeuesDetail, Punkt(51), My.Resources.Resources.Text_Beheizt)

            'Infotext einfügen
            Text_einfuegen(NeuesDetail, Punkt(100), My.Resources.Resources.Name_Auswahl_101, HAlignment.Right)

            'Zoom
            NeuesDetail.ZoomAll()

            'Aktuell Aktives Dokument feststellen und an Application Weitergeben
            Application.OnMdiChildActivate(NeuesDetail.ParentView)

            'Schließt den Waermebruecken_Dialog
            Close()
#End Region
        Catch ex As Exception
            ' Close is only reached on success, so after an error the dialog stays open with its
            ' inputs.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the dialog for detail 110: calculation type, six material selectors with default
    ''' materials, thickness fields, and finally the preview template 110.
    ''' </summary>
    Private Sub Detail_110_Setzen()
        'Materialien bereithalten
        'Materialgroessen bereithalten
        'Defintionen
        Dim anzahlmaterial As Integer
        ' The array has eleven slots (0 to 10), but only 1 to 6 are filled and read.
        Dim material_wert(10) As IAECMaterial

        'Berechungsart bereitstellen
        Berechungsart_Setzen(1, True, False, False, False, False, False)

        'Materialauswahl freigaben
        anzahlmaterial = 6
        ' The same count enables the material selectors and the thickness fields and limits the
        ' loop below, so all three stay in step.
        Materialauswahl_aktivieren(anzahlmaterial)

        'Materialdickenangabe freigaben
        Materialdicke_aktivieren(anzahlmaterial)

        'Materialeigenschaften festlegen
        material_wert(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        material_wert(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        ' Slot 3 uses the plaster material again, as the inner plaster counterpart of slot 1.
        material_wert(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        material_wert(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        material_wert(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        material_wert(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)

        'Materialauswahl anzeigen
        For I As Integer = 1 To anzahlmaterial
            Auswahl_Material(I).InitMaterialSelector(material_wert(I))
        Next

        'Textbox Materialdicke festlegen
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03) 'Innenputz
        Materialdicke_4_setzen(0.1, 0.08, 0.16)
        Materialdicke_5_setzen(0.18, 0.16, 0.3, 2, 0.01)
        ' Field 6 is set to all zeros; the existing comment marks it as unused.
        Materialdicke_6_setzen(0, 0, 0) 'Nicht belegt: "0" 

        ' The preview is chosen by the detail number 110.
        Vorlage_Vorschau(110)
    End Sub

    Private Sub Detail_110_Vorschau()
        ' The path starts at the application folder, and backslashes are swapped for the platform
        ' separator. Image.FromFile throws if the file is missing; this method has no Try, so the
        ' exception goes to the caller.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_110.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
