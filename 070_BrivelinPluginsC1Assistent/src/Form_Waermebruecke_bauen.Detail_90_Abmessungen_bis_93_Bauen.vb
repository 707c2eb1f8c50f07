' Builds a two-dimensional thermal-bridge model for detail 90 and provides preview and build
' handlers for details 91 to 93 on the wizard form. For detail 90, Detail_90_Abmessungen turns the
' layer thicknesses typed into the Dicke_Material text boxes into corner points in the shared
' Punkt array and into effective lengths in Wirkungslaenge. Detail_90_Bauen runs it first and then
' joins those points into material areas, boundary lines, U-value sections, dimensions and labels
' on a new PsiTherm view before closing the form. The Setzen methods pass their detail number to
' Vorlage_Vorschau, and the Vorschau methods load the matching picture into the preview box.
Imports Brivelin.PlugIns
Imports Torvolio.CyCore
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.Plugins.PsiTherm
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Punkt with coordinates in the unit of the text boxes, with Punkt(24) at the origin. In
    ''' what follows, dN means the value of Dicke_Material_N. Y runs from 0 down through -d1 and
    ''' -(d1+d2) to -(d1+d2+d3), and the lower part of the detail hangs below that last level. Every
    ''' value is read with CSng, so a non-numeric entry throws InvalidCastException before any point
    ''' is set.
    ''' </summary>
    Private Sub Detail_90_Abmessungen()
        Dim B_Mindest_Unten As Double

        ' Wärmebrücke Ecke Stahlbeton-Balkon und Mauerwerk-Außenwand (MW) mit Innenwärmedämmung ÖNORM B 8110-2 Tabelle 21 Typ 1

        If (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
            ' B_Mindest_Unten is the larger of 1 and three times d4+d5. For d4+d5 = 0.25 the
            ' product is 0.75, so 1 is used; for d4+d5 = 0.4 it is 1.2. This value is how far the
            ' model reaches above the origin, below the third level and to the right of the slab.
            B_Mindest_Unten = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
        Else
            B_Mindest_Unten = 1
        End If

        ' ReDim without Preserve discards points from any earlier build. Slots left unassigned
        ' below, such as 0, 19, 20, 37 to 39 and 44, keep the element default, and Detail_90_Bauen
        ' does not read them.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        'Punkt(0) --> Nicht vorhanden

        Dim Dicke_Fensterbank As Double = 0.07
        ' This offset centres the d4+d5 band on the strip between X = -0.07 and 0. Punkt(1).X
        ' works out to (d4+d5)/2 - 0.035 and Punkt(8).X to -(d4+d5)/2 - 0.035. With d4+d5 = 0.25
        ' the offset is 0.09, giving Punkt(8).X = -0.16 and Punkt(1).X = 0.09.
        Dim B_Anschluss_AW_nach_Innen As Double = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) / 2 - Dicke_Fensterbank / 2
        Dim B_Laibung As Double = 0.06

        ' Points 1 to 9 outline the lower part. Points 1 and 2 lie on -(d1+d2+d3), points 3, 7 and
        ' 9 lie 0.15 lower, and points 4, 5, 6 and 8 lie a full B_Mindest_Unten lower. Going left
        ' from Punkt(1), X steps by d4 to Punkt(2), by d5 to Punkt(8), and by d6 to Punkt(4).
        Punkt(1) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(2) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(3) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 0.15)
        Punkt(4) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen - CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - B_Mindest_Unten)
        Punkt(5) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - B_Mindest_Unten)
        Punkt(6) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - B_Mindest_Unten)
        Punkt(7) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + B_Laibung, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 0.15)
        Punkt(8) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - B_Mindest_Unten)
        Punkt(9) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 0.15)
        ' Points 10 to 16 sit at the bottom of the second level, -(d1+d2): points 11 and 13 are
        ' 0.06 higher, and points 15 and 16 are only 0.01 higher. Points 12 to 18 use the fixed X
        ' values -0.07 and 0.
        Punkt(10) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + B_Laibung, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(11) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + B_Laibung)
        Punkt(12) = New Vector2(-Dicke_Fensterbank, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(13) = New Vector2(-Dicke_Fensterbank, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + B_Laibung)
        Punkt(14) = New Vector2(0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(15) = New Vector2(-Dicke_Fensterbank, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 1 / 100)
        Punkt(16) = New Vector2(0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 1 / 100)
        Punkt(17) = New Vector2(-Dicke_Fensterbank, 0 + B_Mindest_Unten)
        Punkt(18) = New Vector2(0, 0 + B_Mindest_Unten)

        ' Points 21, 30 and 31 lie 0.28, 0.2 and 0.15 above Punkt(9). The 0.15 rise puts Punkt(31)
        ' back on the level of Punkt(2).
        Punkt(21) = New Vector2(Punkt(9).X, Punkt(9).Y + 0.28)
        ' Points 22, 23, 28 and 29 share X = Punkt(1).X + B_Mindest_Unten, which is the right edge
        ' of the model. They sit at Y = -(d1+d2+d3), -(d1+d2), -d1 and 0.
        Punkt(22) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + B_Mindest_Unten, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(23) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + B_Mindest_Unten, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
        Punkt(24) = New Vector2(0, 0)
        ' Points 24 to 27 form a band 0.02 wide, from Y = 0 down to -d1, directly right of the
        ' origin.
        Punkt(25) = New Vector2(2 / 100, 0)
        Punkt(26) = New Vector2(0, -CSng(Dicke_Material_1.Text))
        Punkt(27) = New Vector2(2 / 100, -CSng(Dicke_Material_1.Text))
        Punkt(28) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + B_Mindest_Unten, -CSng(Dicke_Material_1.Text))
        Punkt(29) = New Vector2(-Dicke_Fensterbank - B_Anschluss_AW_nach_Innen + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + B_Mindest_Unten, 0)

        Punkt(30) = New Vector2(Punkt(9).X, Punkt(9).Y + 0.2)
        Punkt(31) = New Vector2(Punkt(9).X, Punkt(9).Y + 0.15)

        ' Punkt(32) lies d6 left of Punkt(9), which equals Punkt(4).X. Points 33 to 36 lie 1
        ' further left than Punkt(9), at the heights of points 21 (minus 0.02), 30, 31 and 9.
        Punkt(32) = New Vector2(Punkt(9).X - CSng(Dicke_Material_6.Text), Punkt(9).Y)
        Punkt(33) = New Vector2(Punkt(9).X - 1, Punkt(21).Y - 2 / 100)
        Punkt(34) = New Vector2(Punkt(9).X - 1, Punkt(30).Y)
        Punkt(35) = New Vector2(Punkt(9).X - 1, Punkt(31).Y)
        Punkt(36) = New Vector2(Punkt(9).X - 1, Punkt(9).Y)

        ' Points 40 and 41 span X = 0 to -0.07 halfway up the top part. Points 42 and 43 span from
        ' Punkt(5).X to Punkt(4).X halfway down the lower part. Each pair becomes one U-value
        ' section.
        Punkt(40) = New Vector2(Punkt(18).X, B_Mindest_Unten / 2)
        Punkt(41) = New Vector2(Punkt(17).X, B_Mindest_Unten / 2)

        Punkt(42) = New Vector2(Punkt(5).X, (-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - B_Mindest_Unten / 2))
        Punkt(43) = New Vector2(Punkt(4).X, (-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - B_Mindest_Unten / 2))

        Punkt(45) = New Vector2(B_Mindest_Unten / 2, Punkt(40).Y)
        Punkt(46) = New Vector2(B_Mindest_Unten / 2, Punkt(42).Y)

        ' Points 50 to 52 share Punkt(4).X, so each effective length is a vertical span: Punkt(50)
        ' is at -(d1+d2+d3)-B_Mindest_Unten, Punkt(51) at -(d1+d2), and Punkt(52) at
        ' +B_Mindest_Unten.
        Punkt(50) = New Vector2(Punkt(4).X, Punkt(4).Y)
        Punkt(51) = New Vector2(Punkt(4).X, Punkt(10).Y)
        Punkt(52) = New Vector2(Punkt(4).X, Punkt(17).Y)

        Punkt(100) = New Vector2(Punkt(18).X, Punkt(18).Y + 0.3)

        ' Berechnung der Wirkungslängen
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(51), Punkt(52))
        ' As an example, take d1 = 0.02, d2 = 0.2, d3 = 0.05 and B_Mindest_Unten = 1. Then
        ' Punkt(51) to Punkt(52) spans 1.22 and Punkt(50) to Punkt(51) spans 1.05; these are the
        ' point pairs that Punkt_Abstand is given for U1 and U2.
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(50), Punkt(51))
    End Sub

    ''' <summary>
    ''' Converts the detail 90 points into a PsiTherm model: material areas, outside and inside
    ''' boundaries, two U-value sections, the calculation type, dimensions, labels and insulation
    ''' marks. It then activates the view and closes the form.
    ''' </summary>
    Private Sub Detail_90_Bauen()

        ' Wärmebrücke Ecke Stahlbeton-Balkon und Mauerwerk-Außenwand (MW) mit Innenwärmedämmung ÖNORM B 8110-2 Tabelle 21 Typ 1

        Dim Auswahl_f_Rsi As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' This call must precede every Punkt read below, because it refills the shared array from
        ' the current text box values.
        Detail_90_Abmessungen()
        Dim View_1 As IView = Torvolio.CyCore.Application.ActiveView
        Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View_1, 20)
        ' When no view is created the method returns here, so Close is never reached and the form
        ' stays open.
        If PsiThermView Is Nothing Then Exit Sub

        Dim poly As Poly2

        ' Stahlbetonbalkon
        poly = New Poly2
        With poly
            .AddPoint(Punkt(1))
            .AddPoint(Punkt(2))
            .AddPoint(Punkt(6))
            .AddPoint(Punkt(5))
        End With
        ' Each area is a new Poly2 handed over with a material from Auswahl_Material by index and
        ' a mesh density. Here the slab is the rectangle 1-2-6-5, d4 wide and B_Mindest_Unten
        ' deep.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(4).AecMaterial, False, eMeshDensity.Coarse, False)

        ' Estrich
        poly = New Poly2
        With poly
            .AddPoint(Punkt(3))
            .AddPoint(Punkt(9))
            .AddPoint(Punkt(8))
            .AddPoint(Punkt(6))
        End With
        ' Band 3-9-8-6 is d5 wide and runs from 0.15 below the third level down to the bottom
        ' edge.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(5).AecMaterial, False, eMeshDensity.Fine, False)

        ' Heraklith
        poly = New Poly2
        With poly
            .AddPoint(Punkt(9))
            .AddPoint(Punkt(32))
            .AddPoint(Punkt(4))
            .AddPoint(Punkt(8))
        End With
        ' Strip 9-32-4-8 is d6 wide and covers the same height as the band before it.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Coarse, False)

        ' Fensterstein Äußeres Blatt
        poly = New Poly2
        With poly
            .AddPoint(Punkt(12))
            .AddPoint(Punkt(14))
            .AddPoint(Punkt(16))
            .AddPoint(Punkt(15))
        End With
        ' Thin band 12-14-16-15 measures 0.07 by 0.01.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(6).AecMaterial, False, eMeshDensity.Medium, False)

        ' Deckenkonsole
        poly = New Poly2
        With poly
            .AddPoint(Punkt(15))
            .AddPoint(Punkt(16))
            .AddPoint(Punkt(18))
            .AddPoint(Punkt(17))
        End With
        ' This is the only area whose last argument is True. It covers X from -0.07 to 0, from
        ' 0.01 above -(d1+d2) up to the top edge.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(7).AecMaterial, False, eMeshDensity.Medium, True)

        ' Mörtel strengen Kanten unten
        poly = New Poly2
        With poly
            .AddPoint(Punkt(7))
            .AddPoint(Punkt(9))
            .AddPoint(Punkt(11))
            .AddPoint(Punkt(13))
            .AddPoint(Punkt(12))
            .AddPoint(Punkt(10))
        End With
        ' These six points run up from points 7 and 9 to points 11 and 13, then back down through
        ' points 12 and 10. The area spans from 0.15 below the third level to 0.06 above the
        ' second.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Medium, False)

        ' Mörtel geschwungene Kanten
        poly = New Poly2
        With poly
            .AddPoint(Punkt(10))
            .AddPoint(Punkt(7))
            .AddPoint(Punkt(3))
            .AddPoint(Punkt(2))
            .AddPoint(Punkt(22))
            .AddPoint(Punkt(23))
        End With
        ' Points 10, 7, 3 and 2 follow the inner corner around the slab, and points 22 and 23
        ' close the area along the right edge.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Fine, False)

        ' Mörtel geschwungene Kanten
        poly = New Poly2
        With poly
            .AddPoint(Punkt(9))
            .AddPoint(Punkt(36))
            .AddPoint(Punkt(35))
            .AddPoint(Punkt(31))
        End With
        ' Three bands are stacked above Punkt(9), each reaching 1 to its left: 0 to 0.15, 0.15 to
        ' 0.2, and 0.2 to 0.28. The top band narrows to 0.06 at its left end because Punkt(33)
        ' sits 0.02 below Punkt(21).
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(3).AecMaterial, False, eMeshDensity.Fine, False)

        ' Innerer Fassadenputz
        poly = New Poly2
        With poly
            .AddPoint(Punkt(30))
            .AddPoint(Punkt(31))
            .AddPoint(Punkt(35))
            .AddPoint(Punkt(34))
        End With
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Medium, False)

        ' Kalkzementputz
        poly = New Poly2
        With poly
            .AddPoint(Punkt(21))
            .AddPoint(Punkt(30))
            .AddPoint(Punkt(34))
            .AddPoint(Punkt(33))
        End With
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(1).AecMaterial, False, eMeshDensity.Medium, False)

        ' Fensterstein inneres Blatt
        poly = New Poly2
        With poly
            .AddPoint(Punkt(24))
            .AddPoint(Punkt(25))
            .AddPoint(Punkt(27))
            .AddPoint(Punkt(26))
        End With
        ' Band 24-25-27-26 is 0.02 wide and d1 deep, starting at the origin.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Coarse, False)

        ' Vorsatzschale horizontal
        poly = New Poly2
        With poly
            .AddPoint(Punkt(14))
            .AddPoint(Punkt(23))
            .AddPoint(Punkt(28))
            .AddPoint(Punkt(26))
        End With
        ' This area covers the second level, from X = 0 to the right edge.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(2).AecMaterial, False, eMeshDensity.Medium, False)

        ' Vorsatzschale rechts
        poly = New Poly2
        With poly
            .AddPoint(Punkt(25))
            .AddPoint(Punkt(27))
            .AddPoint(Punkt(28))
            .AddPoint(Punkt(29))
        End With
        ' This area covers the first level, from X = 0.02 to the right edge.
        PsiThermView.CreateHeatArea(poly, Auswahl_Material(1).AecMaterial, False, eMeshDensity.Medium, False)


        ' Äußere Randbedingungen                           (Begrenzung oder Loch)
        poly = New Poly2
        With poly
            .AddPoint(Punkt(17))
            .AddPoint(Punkt(13))
            .AddPoint(Punkt(11))
            .AddPoint(Punkt(21))
            .AddPoint(Punkt(33))
            .AddPoint(Punkt(36))
            .AddPoint(Punkt(32))
            .AddPoint(Punkt(4))
        End With
        ' The outside boundary is one open polyline of eight points, running from the top-left
        ' corner Punkt(17) down the left faces to the bottom-left corner Punkt(4). Its colour,
        ' text and Psi and f values come from the RB_Aussen_1 fields.
        PsiThermView.CreateHeatBoundary(BoundaryType.outside, poly, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        ' Innere Randbedingungen                            (Begrenzung oder Loch)
        poly = New Poly2
        With poly
            .AddPoint(Punkt(18))
            .AddPoint(Punkt(24))
        End With
        ' The four inside boundaries are two-point segments that share the RB_Innen_2 settings.
        ' Segment 18-24 runs down X = 0 above the origin and segment 24-29 runs along Y = 0 to the
        ' right edge. Segment 1-22 runs along the slab level, and segment 1-5 runs down the slab's
        ' right face.
        PsiThermView.CreateHeatBoundary(BoundaryType.inside, poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' Innere Randbedingungen                            (Begrenzung oder Loch)
        poly = New Poly2
        With poly
            .AddPoint(Punkt(24))
            .AddPoint(Punkt(29))
        End With
        PsiThermView.CreateHeatBoundary(BoundaryType.inside, poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' Innere Randbedingungen                            (Begrenzung oder Loch)
        poly = New Poly2
        With poly
            .AddPoint(Punkt(1))
            .AddPoint(Punkt(22))
        End With
        PsiThermView.CreateHeatBoundary(BoundaryType.inside, poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' Innere Randbedingungen                            (Begrenzung oder Loch)
        poly = New Poly2
        With poly
            .AddPoint(Punkt(1))
            .AddPoint(Punkt(5))
        End With
        PsiThermView.CreateHeatBoundary(BoundaryType.inside, poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        ' U-Wert Messungen hinzufügen
        Dim U_Punkt1 As Vector2 = Punkt(40)
        Dim U_Punkt2 As Vector2 = Punkt(41)
        ' U1 uses Wirkungslaenge(1) and U2 uses Wirkungslaenge(2), so both rely on
        ' Detail_90_Abmessungen having run. The trailing 1 is passed the same way to both.
        PsiThermView.CreateUValueSection(U_Punkt1, U_Punkt2, "U1", Wirkungslaenge(1), 1)

        Dim U_Punkt4 As Vector2 = Punkt(42)
        Dim U_Punkt5 As Vector2 = Punkt(43)
        PsiThermView.CreateUValueSection(U_Punkt4, U_Punkt5, "U2", Wirkungslaenge(2), 1)

        ' Fall fRsi und fTemp unterscheiden
        Select Case Auswahl_f_Rsi
            ' ItemData values 0 and 1 both select the room-condition variant, and 2 selects
            ' BIP/Lambda. Any other value leaves CalculationType as the view set it.
            Case 0, 1
                PsiThermView.CalculationType = eCalculationType.fTemp_Raumkondition
            Case 2 ' fTemp BIP / Lambda
                PsiThermView.CalculationType = eCalculationType.fTemp_BIP_Lambda
        End Select

        ' Bemaßungen
        Masskette_einfuegen(PsiThermView, Punkt(50), Punkt(51), -2 / 10, "AAW")
        ' Both dimension chains follow Punkt(4).X with offset -0.2 and measure the same spans as
        ' the two effective lengths.
        Masskette_einfuegen(PsiThermView, Punkt(51), Punkt(52), -2 / 10, "AW")

        ' Beheizte Raumseite eintragen
        Text_einfuegen(PsiThermView, Punkt(45), My.Resources.Text_Beheizt)
        Text_einfuegen(PsiThermView, Punkt(46), My.Resources.Text_Beheizt)
        ' The title sits 0.3 above the top-right corner Punkt(18) and is centred on it.
        Text_einfuegen(PsiThermView, Punkt(100), My.Resources.Name_Auswahl_90, CyGUI.Drawing.HAlignment.Center)

        ' Each call passes three corner points of one area built above.
        Daemmung_einfuegen(PsiThermView, Punkt(24), Punkt(26), Punkt(25))
        Daemmung_einfuegen(PsiThermView, Punkt(14), Punkt(23), Punkt(26))

        Daemmung_einfuegen(PsiThermView, Punkt(7), Punkt(10), Punkt(9))
        Daemmung_einfuegen(PsiThermView, Punkt(13), Punkt(11), Punkt(12))
        Daemmung_einfuegen(PsiThermView, Punkt(12), Punkt(14), Punkt(15))
        Daemmung_einfuegen(PsiThermView, Punkt(35), Punkt(31), Punkt(34))

        PsiThermView.ZoomAll()
        ' The new view's parent is activated before this wizard form closes.
        Application.OnMdiChildActivate(PsiThermView.ParentView)
        Close()
    End Sub

    ''' <summary>
    ''' Hands detail number 91 to Vorlage_Vorschau.
    ''' </summary>
    Private Sub Detail_91_Setzen()
        Vorlage_Vorschau(91)
    End Sub

    Private Sub Detail_91_Vorschau()
        ' The path is written with backslashes and then converted to the platform's directory
        ' separator. Image.FromFile throws if the picture is missing.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_91.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_91_Abmessungen()
        ' Wärmebrücke Ecke Stahlbeton-Balkon und Leichtbauwand (GKB) mit Außenwärmedämmung ÖNORM B 8110-2 Tabelle 21 Typ 1
    End Sub

    ''' <summary>
    ''' Runs the same create, zoom, activate and close sequence as Detail_90_Bauen, with nothing
    ''' added to the view in between.
    ''' </summary>
    Private Sub Detail_91_Bauen()
        ' Wärmebrücke Ecke Stahlbeton-Balkon und Leichtbauwand (GKB) mit Außenwärmedämmung ÖNORM B 8110-2 Tabelle 21 Typ 1

        Dim Auswahl_f_Rsi As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_91_Abmessungen()
        Dim View_1 As IView = Torvolio.CyCore.Application.ActiveView
        Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View_1, 20)
        If PsiThermView Is Nothing Then Exit Sub

        PsiThermView.ZoomAll()

        Application.OnMdiChildActivate(PsiThermView.ParentView)
        Close()

    End Sub

    Private Sub Detail_92_Setzen()
        Vorlage_Vorschau(92)
    End Sub

    Private Sub Detail_92_Vorschau()
        ' Same lookup as Detail_91_Vorschau, loading Bild_92.png.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_92.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    Private Sub Detail_92_Abmessungen()
        ' Wärmebrücke Zweischaliges Mauerwerk mit Hohlraumdämmung ÖNORM B 8110-2 Tabelle 21 Typ 1
    End Sub

    ''' <summary>
    ''' Same sequence as Detail_91_Bauen, using the detail 92 dimensions method.
    ''' </summary>
    Private Sub Detail_92_Bauen()
        ' Wärmebrücke Zweischaliges Mauerwerk mit Hohlraumdämmung ÖNORM B 8110-2 Tabelle 21 Typ 1

        Dim Auswahl_f_Rsi As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_92_Abmessungen()
        Dim View_1 As IView = Torvolio.CyCore.Application.ActiveView
        Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View_1, 20)
        If PsiThermView Is Nothing Then Exit Sub

        PsiThermView.ZoomAll()

        Application.OnMdiChildActivate(PsiThermView.ParentView)
        Close()
    End Sub

    Private Sub Detail_93_Setzen()
        Vorlage_Vorschau(93)
    End Sub

    Private Sub Detail_93_Vorschau()
        ' Same lookup as Detail_91_Vorschau, loading Bild_93.png.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_93.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    Private Sub Detail_93_Abmessungen()
        ' Wärmebrücke Zweischaliges Mauerwerk mit Hohlraumdämmung ÖNORM B 8110-2 Tabelle 21 Typ 1
    End Sub

    Private Sub Detail_93_Bauen()
        ' Wärmebrücke Zweischaliges Mauerwerk mit Hohlraumdämmung ÖNORM B 8110-2 Tabelle 21 Typ 1

        Dim Auswahl_f_Rsi As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        Detail_93_Abmessungen()
        Dim View_1 As IView = Torvolio.CyCore.Application.ActiveView
        Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View_1, 20)
        ' As in the other Bauen methods, a failed view creation returns here and leaves the form
        ' open.
        If PsiThermView Is Nothing Then Exit Sub

        PsiThermView.ZoomAll()

        Application.OnMdiChildActivate(PsiThermView.ParentView)
        Close()
    End Sub


End Class
