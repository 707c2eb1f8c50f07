' Builds a two-dimensional thermal-bridge model for detail 103016 from the form's thickness fields
' and material selectors, and sets up the form and preview image for detail 104001.
' Detail_103016_Bauen first calls Detail_103016_Abmessungen, which refills the shared Punkt and
' Wirkungslaenge arrays. Bauen then turns those points into material areas, boundary segments,
' U-value sections, dimension chains, texts and flags on a new PsiTherm view. On success it closes
' the form. Detail_104001_Setzen fills the selectors and thickness presets for 104001, and
' Detail_104001_Vorschau loads that detail's picture.
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa
Imports Brivelin.PlugIns.PsiTherm
Imports DevComponents.DotNetBar
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Variablen"

#End Region

#Region "Geometrie festlegen"

    ''' <summary>
    ''' Computes every vertex of detail 103016 from the thickness fields and stores them at fixed
    ''' indices in Punkt, grouped in tens per layer. It also stores the two U-value section lengths
    ''' in Wirkungslaenge. Only Detail_103016_Bauen reads these indices, so renumbering a point here
    ''' means changing it there too.
    ''' </summary>
    Private Sub Detail_103016_Abmessungen()

        ' CSng parses with the current culture and rounds to Single before widening to Double.
        ' Non-numeric text throws; when called from Detail_103016_Bauen, that lands in its Catch.
        ' Fields 1, 2, 3, 6, 7, 8 and 9 feed b to h, and field 4 feeds i_dick.
        Dim b_dick As Double = CSng(Dicke_Material_1.Text)
        Dim c_dick As Double = CSng(Dicke_Material_2.Text)
        Dim d_dick As Double = CSng(Dicke_Material_3.Text)
        Dim e_dick As Double = CSng(Dicke_Material_6.Text)
        Dim f_dick As Double = CSng(Dicke_Material_7.Text)
        Dim g_dick As Double = CSng(Dicke_Material_8.Text)
        Dim h_dick As Double = CSng(Dicke_Material_9.Text)

        ' i_dick is read only for the width of the area at Punkt(20)..Punkt(23).
        Dim i_dick As Double = CSng(Dicke_Material_4.Text)

        ' Worked example with s4 = 0.07 and s3 = h + g - 0.035: the x of Punkt(54) is -s4 - s3 + h
        ' + g = -0.07 + 0.035 = -0.035 for any h and g, and Punkt(55) then lands exactly on x =
        ' -s4.
        Dim s1 As Double = 0.07             'Isom
        Dim s2 As Double = f_dick - s1      'Forst
        Dim s3 As Double = h_dick + g_dick - 0.035 'Tauwerk
        Dim s4 As Double = 0.07             'Bodenaufbau

        Dim a As Double 'Dicke Bodenaufbau
        ' a is three times the sum of e, f, g and h, but never below 1. With 0.1 + 0.2 + 0.05 +
        ' 0.01 = 0.36, a = 1.08. With a sum of 0.2, the product 0.6 is too small, so a = 1.
        If ((e_dick + f_dick + g_dick + h_dick) * 3) > 1 Then
            a = (e_dick + f_dick + g_dick + h_dick) * 3
        Else
            a = 1
        End If
        '_________________________________
        ReDim Punkt(300)
        ' ReDim without Preserve discards the previous points. Indices that are never assigned
        ' stay Nothing, so Bauen may only use the indices set below.
        ReDim Wirkungslaenge(2)

        ' The origin is the top face of layer b, and y grows upward. Layers b and c go downward to
        ' -(b+c), then d below that, and a gives both the horizontal extent of the upper block and
        ' the height of the blocks above and below.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - b_dick - c_dick)
        Punkt(3) = New Vector2(a, 0)
        Punkt(4) = New Vector2(a, 0 - b_dick - c_dick)

        ' The column at x = 0.02 splits the upper block into a 0.02-wide strip from x = 0 and the
        ' rest up to x = a. Punkt(7) and Punkt(10) mark mid-height of layer c for the later
        ' Daemmung_einfuegen calls.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - b_dick)
        Punkt(7) = New Vector2(0.02, 0 - b_dick - c_dick / 2)
        Punkt(8) = New Vector2(0.02, 0 - b_dick - c_dick)
        Punkt(9) = New Vector2(a, 0 - b_dick)
        Punkt(10) = New Vector2(a, 0 - b_dick - c_dick / 2)

        ' Worked example: with i = 0.3, h = 0.01 and g = 0.05, s3 = 0.025 and the width is 0.3 -
        ' 0.07 - 0.025 = 0.205. This area sits above y = 0 and reaches up to y = a.
        Punkt(20) = New Vector2(i_dick - s4 - s3, 0)
        Punkt(21) = New Vector2(0, 0)
        Punkt(22) = New Vector2(0, a)
        Punkt(23) = New Vector2(i_dick - s4 - s3, a)

        ' These five points form a column left of x = -s4 whose lower edge slopes from 0.11 above
        ' -(b+c) at x = -s4 to 0.09 at Punkt(31). Punkt(30) and Punkt(31) coincide with Punkt(63)
        ' and Punkt(62), so the neighbouring areas share that edge exactly.
        Punkt(30) = New Vector2(0 - s4, 0 - b_dick - c_dick + 0.05 + 0.06)
        Punkt(31) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick + 0.05 + 0.04)
        Punkt(32) = New Vector2(0 - s4 - s3, 0 - b_dick - c_dick + 0.05 + 0.04)
        Punkt(33) = New Vector2(0 - s4 - s3, a)
        Punkt(34) = New Vector2(0 - s4, a)

        ' A strip of width s4 left of x = 0. Punkt(40)..Punkt(43) reach from 0.02 above -(b+c) up
        ' to a, and Punkt(44)/Punkt(45) close a further 0.02-high strip below it.
        Punkt(40) = New Vector2(0, 0 - b_dick - c_dick + 0.02)
        Punkt(41) = New Vector2(0 - s4, 0 - b_dick - c_dick + 0.02)
        Punkt(42) = New Vector2(0 - s4, a)
        Punkt(43) = New Vector2(0, a)
        Punkt(44) = New Vector2(0, 0 - b_dick - c_dick)
        Punkt(45) = New Vector2(0 - s4, 0 - b_dick - c_dick)

        ' An L-shaped outline: it starts 0.05 above -(b+c), runs down a column of width g to the
        ' bottom edge -(b+c+d+a), and returns to -(b+c). Punkt(55) stops s4/2 short, which puts it
        ' on x = -s4. Punkt(50) and Punkt(51) repeat Punkt(60) and Punkt(61).
        Punkt(50) = New Vector2(0 - s4, 0 - b_dick - c_dick + 0.05)
        Punkt(51) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick + 0.05)
        Punkt(52) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick - d_dick - a)
        Punkt(53) = New Vector2(0 - s4 - s3 + h_dick + g_dick, 0 - b_dick - c_dick - d_dick - a)
        Punkt(54) = New Vector2(0 - s4 - s3 + h_dick + g_dick, 0 - b_dick - c_dick)
        Punkt(55) = New Vector2(0 - s4 - s3 + h_dick + g_dick - s4 / 2, 0 - b_dick - c_dick)

        ' A wedge between the 0.05 line and the sloped edge at 0.09/0.11, filling the gap between
        ' the L-shape and the column at Punkt(30)..Punkt(34).
        Punkt(60) = New Vector2(0 - s4, 0 - b_dick - c_dick + 0.05)
        Punkt(61) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick + 0.05)
        Punkt(62) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick + 0.05 + 0.04)
        Punkt(63) = New Vector2(0 - s4, 0 - b_dick - c_dick + 0.05 + 0.06)

        '___STAHLBETON__________________________
        Punkt(100) = New Vector2(a, 0 - b_dick - c_dick)
        ' The left x equals the x of Punkt(54) plus s2 = f - 0.07, i.e. f - 0.105 in absolute
        ' terms. The layer-d slab runs from there to x = a.
        Punkt(101) = New Vector2(0 - s4 - s3 + h_dick + g_dick + s2, 0 - b_dick - c_dick)
        Punkt(102) = New Vector2(0 - s4 - s3 + h_dick + g_dick + s2, 0 - b_dick - c_dick - d_dick)
        Punkt(103) = New Vector2(a, 0 - b_dick - c_dick - d_dick)

        '___DÄMMUNG_PLATTE____________________________
        Punkt(120) = New Vector2(0 - s4 - s3 + h_dick + g_dick + s2, 0 - b_dick - c_dick)
        ' This area fills the width s2 between Punkt(54) and the slab, so its right edge coincides
        ' with Punkt(101)/Punkt(102).
        Punkt(121) = New Vector2(0 - s4 - s3 + h_dick + g_dick, 0 - b_dick - c_dick)
        Punkt(122) = New Vector2(0 - s4 - s3 + h_dick + g_dick, 0 - b_dick - c_dick - d_dick)
        Punkt(123) = New Vector2(0 - s4 - s3 + h_dick + g_dick + s2, 0 - b_dick - c_dick - d_dick)

        '_LUFTSCHICHT_VENTILIERT______________________
        Punkt(130) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick + 0.05 + 0.04)
        ' Width h, from the sloped edge's low point down to -(b+c+d). Punkt(132)/Punkt(133) are
        ' also the top corners of the area at Punkt(180)..Punkt(183).
        Punkt(131) = New Vector2(0 - s4 - s3, 0 - b_dick - c_dick + 0.05 + 0.04)
        Punkt(132) = New Vector2(0 - s4 - s3, 0 - b_dick - c_dick - d_dick)
        Punkt(133) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick - d_dick)

        '_MAUERWERK___________________________________
        Punkt(160) = New Vector2(0 - s4 - s3 + h_dick + g_dick + f_dick + e_dick, 0 - b_dick - c_dick - d_dick)
        ' Width e, the outermost column. Punkt(160).x = -s4 - s3 + h + g + f + e, which also
        ' anchors the U2 section and the flag positions.
        Punkt(161) = New Vector2(0 - s4 - s3 + h_dick + g_dick + f_dick, 0 - b_dick - c_dick - d_dick)
        Punkt(162) = New Vector2(0 - s4 - s3 + h_dick + g_dick + f_dick, 0 - b_dick - c_dick - d_dick - a)
        Punkt(163) = New Vector2(0 - s4 - s3 + h_dick + g_dick + f_dick + e_dick, 0 - b_dick - c_dick - d_dick - a)

        '_TAUWERK_____________________________________
        Punkt(170) = New Vector2(0 - s4 - s3 + h_dick + g_dick + f_dick, 0 - b_dick - c_dick - d_dick)
        ' Width f, lying between the columns of width g and e. Punkt(171) coincides with
        ' Punkt(122) and Punkt(170) with Punkt(161).
        Punkt(171) = New Vector2(0 - s4 - s3 + h_dick + g_dick, 0 - b_dick - c_dick - d_dick)
        Punkt(172) = New Vector2(0 - s4 - s3 + h_dick + g_dick, 0 - b_dick - c_dick - d_dick - a)
        Punkt(173) = New Vector2(0 - s4 - s3 + h_dick + g_dick + f_dick, 0 - b_dick - c_dick - d_dick - a)

        '___FORST__________________________________________
        Punkt(180) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick - d_dick)
        ' Width h, under the area at Punkt(130)..Punkt(133). Its bottom-left corner Punkt(182)
        ' starts the outside boundary.
        Punkt(181) = New Vector2(0 - s4 - s3, 0 - b_dick - c_dick - d_dick)
        Punkt(182) = New Vector2(0 - s4 - s3, 0 - b_dick - c_dick - d_dick - a)
        Punkt(183) = New Vector2(0 - s4 - s3 + h_dick, 0 - b_dick - c_dick - d_dick - a)

        '___BEMASSUNG______________________________________________________________________________

        Punkt(200) = New Vector2(0, a / 2)
        ' The U1 section is a horizontal cut at half height a/2 across the strip from x = 0 to
        ' -s4. The U2 cut runs at half height of the lower block from x = -s4 - s3 to the x of
        ' Punkt(160), crossing all four columns.
        Punkt(201) = New Vector2(0 - s4, a / 2)
        Punkt(202) = New Vector2(0 - s4 - s3 + e_dick + f_dick + g_dick + h_dick, 0 - b_dick - c_dick - d_dick - a / 2)
        Punkt(203) = New Vector2(0 - s4 - s3, 0 - b_dick - c_dick - d_dick - a / 2)

        Punkt(210) = New Vector2(a / 2, a / 2)                                     'Text_beheizt
        Punkt(211) = New Vector2(a / 2, 0 - b_dick - c_dick - d_dick - a / 2)      'Text_beheizt
        ' The heading sits midway between the left edge Punkt(33) and the right edge Punkt(3), 0.3
        ' above the top y = a.
        Punkt(212) = New Vector2((Punkt(33).x + Punkt(3).x) / 2, Punkt(33).y + 0.3)

        ' All four points share the left edge x. Punkt(220)/Punkt(221) span from -(b+c) up to a,
        ' and Punkt(222)/Punkt(223) from the bottom -(b+c+d+a) up to -(b+c).
        Punkt(220) = New Vector2(Punkt(33).x, Punkt(54).y)              'Bewehrungsüberdeckung
        Punkt(221) = New Vector2(Punkt(33).x, Punkt(33).y)              'Bewehrungsüberdeckung
        Punkt(222) = New Vector2(Punkt(33).x, Punkt(182).y)              'Bewehrungsüberdeckung
        Punkt(223) = New Vector2(Punkt(33).x, Punkt(54).y)              'Bewehrungsüberdeckung

        ' Each pair starts at mid-thickness of a layer and ends at a label position. The
        ' horizontal offsets 0.1, 0.18 and 0.26, and below the vertical steps -0.1 to -0.34, step
        ' by 0.08 so that leader lines do not overlap.
        Punkt(240) = New Vector2(a / 2 + 0.1, Punkt(3).y - b_dick / 2)  'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(241) = New Vector2(a / 2 + 0.1, Punkt(3).y + 0.2)         'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(242) = New Vector2(a / 2 + 0.18, Punkt(3).y - b_dick - c_dick / 2)  'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(243) = New Vector2(a / 2 + 0.18, Punkt(3).y + 0.2)         'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(244) = New Vector2(a / 2 + 0.26, Punkt(3).y - b_dick - c_dick - d_dick / 2)  'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(245) = New Vector2(a / 2 + 0.26, Punkt(3).y + 0.2)         'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(246) = New Vector2(0 - s4 / 2, 0 + a / 2 + 0.2)          'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(247) = New Vector2(Punkt(160).x + 0.1, 0 + a / 2 + 0.2)   'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(248) = New Vector2(Punkt(160).x - e_dick / 2, 0 - b_dick - c_dick - d_dick - a / 2 - 0.1)          'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(249) = New Vector2(Punkt(160).x + 0.1, 0 - b_dick - c_dick - d_dick - a / 2 - 0.1)   'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(250) = New Vector2(Punkt(160).x - e_dick - f_dick / 2, 0 - b_dick - c_dick - d_dick - a / 2 - 0.18)          'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(251) = New Vector2(Punkt(160).x + 0.1, 0 - b_dick - c_dick - d_dick - a / 2 - 0.18)   'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(252) = New Vector2(Punkt(160).x - e_dick - f_dick - g_dick / 2, 0 - b_dick - c_dick - d_dick - a / 2 - 0.26)          'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(253) = New Vector2(Punkt(160).x + 0.1, 0 - b_dick - c_dick - d_dick - a / 2 - 0.26)   'Beschriftung Wärmestrom   Fahne-Punkt 2
        Punkt(254) = New Vector2(Punkt(160).x - e_dick - f_dick - g_dick - h_dick / 2, 0 - b_dick - c_dick - d_dick - a / 2 - 0.34)          'Beschriftung Wärmestrom   Fahne-Punkt 1
        Punkt(255) = New Vector2(Punkt(160).x + 0.1, 0 - b_dick - c_dick - d_dick - a / 2 - 0.34)   'Beschriftung Wärmestrom   Fahne-Punkt 2

        'WIRKUNGSLÄNGE_________________________________
        Wirkungslaenge(1) = a + b_dick + c_dick
        Wirkungslaenge(2) = d_dick + a

    End Sub

    ''' <summary>
    ''' Builds detail 103016 into a new PsiTherm view and closes the form on success. Every
    ''' exception, including failed number parsing in Detail_103016_Abmessungen, is shown in a
    ''' message box, and the form stays open.
    ''' </summary>
    Private Sub Detail_103016_Bauen()

        'Parameter festlegen___________________________________________________________________________________________________________
        Try
            ' The selected entry's item data, not its index, decides the calculation type and
            ' whether dimension chains are drawn.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt access below, because it reallocates and fills the shared
            ' arrays.
            Detail_103016_Abmessungen()

            '_____________________________________________________________________________
            Dim view As IView = CyCore.Application.ActiveView
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

            ' If no view could be created, the method returns without a message, and the form
            ' stays open.
            If Detail Is Nothing Then Exit Sub

            ' Selector indices are mapped to areas by position here. Daemmung and Forst both come
            ' from selector 2, so those areas always share one material.
            Dim Beton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Forst As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mauer As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mauerwerk_alt As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Tauwerk As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Tauwerk_Keil As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Platte As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Luftschicht As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Daemmung_Luftschlitz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim Estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial

            Dim Beton_unsichtbar As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            '---PLATTE---------------------------------
            Dim poly_Platte As Geo2D.Poly2 = New Geo2D.Poly2
            ' Polygon from x = 0.02 to a and from 0 down to -b, listed 5, 6, 9, 3 in the order the
            ' inline comments prescribe.
            poly_Platte.AddPoint(Punkt(5))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Platte.AddPoint(Punkt(6))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Platte.AddPoint(Punkt(9))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Platte.AddPoint(Punkt(3))     'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Platte, Beton, False, eMeshDensity.fein, False)
            '---DÄMMUNG-------------------------------------
            Dim poly_Daemmung As Geo2D.Poly2 = New Geo2D.Poly2
            poly_Daemmung.AddPoint(Punkt(1))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Daemmung.AddPoint(Punkt(2))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Daemmung.AddPoint(Punkt(8))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Daemmung.AddPoint(Punkt(5))     'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Daemmung, Daemmung, False, eMeshDensity.normal, False)
            ' Gets the corners of the strip just created. The further Daemmung_einfuegen calls
            ' below likewise get corners of the area built just before them.
            Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))
            '---FORST _________________________________________________
            Dim poly_Forst As Geo2D.Poly2 = New Geo2D.Poly2
            ' Covers layer c from x = 0.02 to a. Punkt(7) and Punkt(10) at mid-height are passed
            ' to the two following calls.
            poly_Forst.AddPoint(Punkt(6))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst.AddPoint(Punkt(8))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst.AddPoint(Punkt(4))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst.AddPoint(Punkt(9))     'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Forst, Forst, False, eMeshDensity.fein, False)
            Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))
            '_____________________________________________________________________________
            '---PLATTE -----------------------------------
            Dim poly_platte_werner As Geo2D.Poly2 = New Geo2D.Poly2
            ' The strip of width s4 left of x = 0 from just above -(b+c) up to a. The 0.02-high
            ' part below it follows as a separate area.
            poly_platte_werner.AddPoint(Punkt(40))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_platte_werner.AddPoint(Punkt(41))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_platte_werner.AddPoint(Punkt(42))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_platte_werner.AddPoint(Punkt(43))     'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_platte_werner, Tauwerk, False, eMeshDensity.fein, True)
            '---FORST platte_________________________________________________
            Dim poly_Forst_Platte As Geo2D.Poly2 = New Geo2D.Poly2
            poly_Forst_Platte.AddPoint(Punkt(40))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst_Platte.AddPoint(Punkt(41))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst_Platte.AddPoint(Punkt(45))     'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst_Platte.AddPoint(Punkt(44))     'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Forst_Platte, Forst, False, eMeshDensity.fein, False)
            Daemmung_einfuegen(Detail, Punkt(40), Punkt(41), Punkt(44), Punkt(45))
            '_____________________________________________________________________________
            '---beton_______________________________________________
            Dim poly_beton As Geo2D.Poly2 = New Geo2D.Poly2
            ' Together with the next area, this is the only one passing True as the third
            ' argument, and both use the sehr_fein mesh.
            poly_beton.AddPoint(Punkt(20))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_beton.AddPoint(Punkt(21))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_beton.AddPoint(Punkt(22))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_beton.AddPoint(Punkt(23))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_beton, Estrich, True, eMeshDensity.sehr_fein, True)
            '---luftschlitz_______________________________________________
            Dim poly_luftschlitz As Geo2D.Poly2 = New Geo2D.Poly2
            ' Five points, because the lower edge is sloped from Punkt(30) to Punkt(31).
            poly_luftschlitz.AddPoint(Punkt(30))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz.AddPoint(Punkt(31))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz.AddPoint(Punkt(32))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz.AddPoint(Punkt(33))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz.AddPoint(Punkt(34))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_luftschlitz, Estrich, True, eMeshDensity.sehr_fein, True)
            '_____________________________________________________________________________
            '---dämmset fins______________________________________________________________________
            Dim poly_hartbitumen As Geo2D.Poly2 = New Geo2D.Poly2
            ' Six points trace the L-shape, and the two calls after it pass its upper and lower
            ' corner groups.
            poly_hartbitumen.AddPoint(Punkt(50))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_hartbitumen.AddPoint(Punkt(51))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_hartbitumen.AddPoint(Punkt(52))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_hartbitumen.AddPoint(Punkt(53))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_hartbitumen.AddPoint(Punkt(54))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_hartbitumen.AddPoint(Punkt(55))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_hartbitumen, Luftschicht, False, eMeshDensity.fein, False)
            Daemmung_einfuegen(Detail, Punkt(55), Punkt(50), Punkt(51))
            Daemmung_einfuegen(Detail, Punkt(53), Punkt(54), Punkt(52))
            '---dämmset_luft______________________________________________________________________
            Dim poly_luftschlitz_daemmung As Geo2D.Poly2 = New Geo2D.Poly2
            poly_luftschlitz_daemmung.AddPoint(Punkt(60))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz_daemmung.AddPoint(Punkt(61))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz_daemmung.AddPoint(Punkt(62))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz_daemmung.AddPoint(Punkt(63))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_luftschlitz_daemmung, Forst, False, eMeshDensity.fein, False)
            Daemmung_einfuegen(Detail, Punkt(60), Punkt(61), Punkt(63), Punkt(62))
            '---STAHLBETON________________________________________________________
            Dim poly_stahlbeton As Geo2D.Poly2 = New Geo2D.Poly2
            ' Slab in layer d between x = a and Punkt(101).
            poly_stahlbeton.AddPoint(Punkt(100))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_stahlbeton.AddPoint(Punkt(101))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_stahlbeton.AddPoint(Punkt(102))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_stahlbeton.AddPoint(Punkt(103))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_stahlbeton, Mauerwerk_alt, False, eMeshDensity.sehr_fein, False)

            '---DÄMMUNG_PLATTE_______________________________________________
            Dim poly_daemmung_platte As Geo2D.Poly2 = New Geo2D.Poly2
            ' Uses the material of the invisible selector list, index 0.
            poly_daemmung_platte.AddPoint(Punkt(120))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_daemmung_platte.AddPoint(Punkt(121))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_daemmung_platte.AddPoint(Punkt(122))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_daemmung_platte.AddPoint(Punkt(123))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_daemmung_platte, Beton_unsichtbar, False, eMeshDensity.fein, False)

            '---LUFTSCHICHT_VENTILIERT________________________________________
            Dim poly_luftschlitz_nonpaced As Geo2D.Poly2 = New Geo2D.Poly2
            poly_luftschlitz_nonpaced.AddPoint(Punkt(130))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz_nonpaced.AddPoint(Punkt(131))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz_nonpaced.AddPoint(Punkt(132))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_luftschlitz_nonpaced.AddPoint(Punkt(133))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_luftschlitz_nonpaced, Daemmung_Luftschlitz, False, eMeshDensity.normal, False)

            '---MAUERWERK_____________________________________________________
            Dim poly_Mauerwerk As Geo2D.Poly2 = New Geo2D.Poly2
            poly_Mauerwerk.AddPoint(Punkt(160))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Mauerwerk.AddPoint(Punkt(161))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Mauerwerk.AddPoint(Punkt(162))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Mauerwerk.AddPoint(Punkt(163))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Mauerwerk, Tauwerk_Keil, False, eMeshDensity.normal, False)

            '---TAUWERK________________________________________________________
            Dim poly_Tauwerk As Geo2D.Poly2 = New Geo2D.Poly2
            poly_Tauwerk.AddPoint(Punkt(170))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Tauwerk.AddPoint(Punkt(171))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Tauwerk.AddPoint(Punkt(172))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Tauwerk.AddPoint(Punkt(173))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Tauwerk, Platte, False, eMeshDensity.sehr_fein, False)

            '---FORST______________________________________________________________
            Dim poly_Forst_rest As Geo2D.Poly2 = New Geo2D.Poly2
            poly_Forst_rest.AddPoint(Punkt(180))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst_rest.AddPoint(Punkt(181))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst_rest.AddPoint(Punkt(182))         'Punkte im Uhrzeigersinn aufzeichnen
            poly_Forst_rest.AddPoint(Punkt(183))         'Punkte im Uhrzeigersinn aufzeichnen
            Detail.CreateHeatArea(poly_Forst_rest, Daemmung_Luftschlitz, False, eMeshDensity.normal, False)

            '---RANDBEDINGUNGEN__________________________________________________________

            Dim poly_RB_Aussen_1 As CyMath.Geo2D.Poly2 = New CyMath.Geo2D.Poly2
            ' The outside boundary follows the left face from the bottom corner Punkt(182) up to
            ' Punkt(32), along the sloped edge to Punkt(30), then up to Punkt(34) at y = a.
            poly_RB_Aussen_1.AddPoint(Punkt(182))
            poly_RB_Aussen_1.AddPoint(Punkt(32))
            poly_RB_Aussen_1.AddPoint(Punkt(31))
            poly_RB_Aussen_1.AddPoint(Punkt(30))
            poly_RB_Aussen_1.AddPoint(Punkt(34))
            Detail.CreateHeatBoundary(BoundaryType.outside, poly_RB_Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim poly_RB_Innen_1 As CyMath.Geo2D.Poly2 = New CyMath.Geo2D.Poly2
            ' The four inside segments cover the left face of the top area, the top face y = 0,
            ' the underside of layer d out to the x of Punkt(160), and the right face of the outer
            ' column. All four take the RB_Innen_2 settings.
            poly_RB_Innen_1.AddPoint(Punkt(22))
            poly_RB_Innen_1.AddPoint(Punkt(1))
            Detail.CreateHeatBoundary(BoundaryType.inside, poly_RB_Innen_1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim poly_RB_Innen_2 As CyMath.Geo2D.Poly2 = New CyMath.Geo2D.Poly2
            poly_RB_Innen_2.AddPoint(Punkt(1))
            poly_RB_Innen_2.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(BoundaryType.inside, poly_RB_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim poly_RB_Innen_3 As CyMath.Geo2D.Poly2 = New CyMath.Geo2D.Poly2
            poly_RB_Innen_3.AddPoint(Punkt(103))
            poly_RB_Innen_3.AddPoint(Punkt(160))
            Detail.CreateHeatBoundary(BoundaryType.inside, poly_RB_Innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim poly_RB_Innen_4 As CyMath.Geo2D.Poly2 = New CyMath.Geo2D.Poly2
            poly_RB_Innen_4.AddPoint(Punkt(160))
            poly_RB_Innen_4.AddPoint(Punkt(163))
            Detail.CreateHeatBoundary(BoundaryType.inside, poly_RB_Innen_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            '_U-WERT_______________________________________________________________________________________________________

            Detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            Detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)
            ' Values other than 0, 1 and 2 leave CalculationType as the new view set it.
            Select Case Berechnungsart
                Case 0, 1 'KANTG, EnEV, Baubestand
                    Detail.CalculationType = eCalculationType.EnEV_KanteOG
                Case 2    'Mittelwand
                    Detail.CalculationType = eCalculationType.EnEV_MittelwandOG
            End Select
            '_BESCHRIFTUNG_____________________________________________________________________________________________________
            If Berechnungsart = 0 Or Berechnungsart = 1 Then 'KANTG, Baubestand
                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AW")   'Bauteilhöhe AW
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AAW")   'Bauteilhöhe AAW
            End If

            Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(Detail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_103_016, HAlignment.Center)
            '_FAHNE__________________________________________________________________________________________
            If Beschriftung = True Then
                Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "5", "WO")
                Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "6", "WO")
                Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "7", "WO")
                Fahne_einfuegen(Detail, Punkt(252), Punkt(253), "8", "WO")
                Fahne_einfuegen(Detail, Punkt(254), Punkt(255), "9", "WO")
            End If
            '_________________________________________________________________________________________________

            Detail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(Detail.ParentView)

            ' Reached only when no exception occurred, so a failure keeps the assistant open for
            ' correction.
            Me.Close()                      'Form's Assistent-Auswahl- und bauen beenden
        Catch ex As Exception
            ' Shows message and stack trace. The partly built view is not removed.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Geometrie vorauswählen"
    ''' <summary>
    ''' Presets the form for detail 104001: calculation type, five active selectors with default
    ''' materials, thickness presets, and finally the preview.
    ''' </summary>
    Private Sub Detail_104001_Setzen()

        ' Sized 0..10, but only indices 1..max_material are filled and read.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(2, False, False, False, False, False, False)                    '104001_1 (Innentür in Innenwand)

        Dim max_material As Integer

        ' The same count drives how many selectors and thickness inputs are enabled and how far
        ' the loop below initialises.
        max_material = 5
        Materialauswahl_aktivieren(max_material)
        Materialdicke_aktivieren(max_material)

        ' Materials are looked up by the names held in the Material_ fields. Index n goes to
        ' Auswahl_Material(n).
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)

        For x As Integer = 1 To max_material
            Auswahl_Material(x).InitMaterialSelector(Material(x))
        Next

        ' In each of the five calls, the first value lies between the second and third, e.g. 0.2
        ' between 0.1 and 0.3 for field 3.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.1, 0.05, 0.3)

        ' Runs last, after selectors and thicknesses are set.
        Vorlage_Vorschau(104001)                                                             '104001_1 (Innentür in Innenwand)
    End Sub


    Private Sub Detail_104001_Vorschau()
        ' The path is built with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if the file is missing and keeps the file locked while the image
        ' is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_104001" & ".png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
