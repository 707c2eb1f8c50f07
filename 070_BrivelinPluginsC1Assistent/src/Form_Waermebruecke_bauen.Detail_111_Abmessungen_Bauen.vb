' Builds a two-dimensional thermal bridge detail for a balcony junction from the values typed into
' this form. Detail_111_Abmessungen turns the layer thicknesses, slope, pipe size and spacing into
' the form-level point table Punkt and the two lengths in Wirkungslaenge. Detail_111_Bauen calls
' it first and then reads those shared arrays to create a Psi detail view. It fills that view with
' material areas, outside and inside boundaries, two U-value sections, dimension chains and
' labels, and then closes the form.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '111-Sichtschutzschaeden, Balkon
    Private Sub Detail_111_Abmessungen()
        Try
            ' d_balken is the depth used for the wall part and the horizontal reach. It is three
            ' times the sum of thicknesses 1 to 3, but never less than 1. For example, 0.2 + 0.1 +
            ' 0.015 = 0.315 gives 0.945, so 1 is used; 0.4 + 0.2 + 0.02 = 0.62 gives 1.86.
            Dim d_balken As Double

            ' Any thickness field that CSng cannot convert throws here, before any point is set,
            ' and the Catch below passes the exception on.
            If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
                d_balken = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
            Else
                d_balken = 1
            End If

            ' ReDim without Preserve drops every point from an earlier run. Only the indices
            ' assigned below get a new value, so gaps such as 11 to 14 and 22 are never set here,
            ' and index 100 holds the title position.
            ReDim Punkt(100)
            ' Only indices 1 and 2 are filled. They become the lengths of the U1 and U2 sections.
            ReDim Wirkungslaenge(2)

            ' s1 to s7 are lengths in the same unit as the thickness fields. Only s4 and s7 come
            ' from the form; the others are fixed.
            Dim s1 As Double = 0.15 'Abstand Balken vom Rohrgitter
            Dim s2 As Double = 0.05 'Balkenbreite für Balkonabdichtung
            Dim s3 As Double = 0.04 'Durchmesser isolierer Flächen
            Dim s4 As Double = CSng(Dicke_Material_4.Text) 'Rohrdurchmesser
            Dim s5 As Double = 0.07 'Abstand Rohr Rohrgitteranfang
            Dim s6 As Double = 0.05 'Abstand Rohrgitterende Blech
            Dim s7 As Double = CSng(Wert_Abseite.Text) 'Rohrabstand  0.2

            'Referenzpunkt Punkt(1)
            Punkt(1) = New Vector2(0, 0)
            ' Punkt(1) is the origin. Points 2 to 4 step to negative x through the thicknesses of
            ' materials 1, 2 and 3. For example, 0.2, 0.1 and 0.015 give x = -0.2, -0.3 and
            ' -0.315.
            Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), 0)
            Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0)
            Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0)
            ' Points 5 to 8 repeat the x values of 1 to 4 at y = -d_balken, so each pair spans one
            ' layer over the full depth.
            Punkt(5) = New Vector2(0, -d_balken)
            Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -d_balken)
            Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -d_balken)
            Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -d_balken)
            ' Points 9 and 10 start from the x of Punkt(3) and move s5 and then s5 + s6 toward the
            ' origin.
            Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + s5, 0)
            Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + s5 + s6, 0)
            ' Points 15 to 17 lie at the height given by the thickness of material 6. Punkt(16) is
            ' s1 to the right of 15, and 17 is s2 above 15.
            Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + s5 + s6, CSng(Dicke_Material_6.Text))
            Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + s5 + s6 + s1, CSng(Dicke_Material_6.Text))
            Punkt(17) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + s5 + s6, CSng(Dicke_Material_6.Text) + s2)
            'Abwinklung vom Ausgangpunkt 17  in Ansicht Kante obere Dachhaut
            Punkt(18) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), s1 / 2, Punkt(17)))
            ' The distance passed is s1 minus the x step from 17 to 18. The two steps therefore
            ' add up to s1, which is the x gap between 17 and 16.
            Punkt(19) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 270, s1 - (Punkt(18).x - Punkt(17).x), Punkt(18)))
            ' From here on, every angle passed to the helpers is the slope from Wert_Neigung plus
            ' 0, 90, 180 or 270. A change in slope therefore moves all points from 18 onward
            ' except those fixed directly in x and y.
            Punkt(20) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), 0.05, Punkt(18)))
            Punkt(21) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), 0.05, Punkt(19)))

            ' Points 23 and 24 set the right edge at x = d_balken, at y = 0 and at the height of
            ' material 6.
            Punkt(23) = New Vector2(0 + d_balken, 0)
            Punkt(24) = New Vector2(0 + d_balken, CSng(Dicke_Material_6.Text))
            ' Points 25 to 29 chain off each other. Each step uses the slope with s3, d_balken,
            ' s4, 2 * d_balken and s4 - s3, so changing one step shifts every later point in the
            ' chain.
            Punkt(25) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, s3, Punkt(20)))
            Punkt(26) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), d_balken, Punkt(25)))
            Punkt(27) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, s4, Punkt(26)))
            ' The step back is 2 * d_balken from 27. The point therefore passes the origin side by
            ' the same reach that 26 went forward from 25.
            Punkt(28) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 180, 2 * d_balken, Punkt(27)))
            Punkt(29) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, s4 - s3, Punkt(28)))
            Punkt(30) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, s6, Punkt(17)))
            ' Points 31 and 32 take the x of the faces of materials 2 and 3 and the y of
            ' Punkt(30). This keeps the lower boundary edges vertical.
            Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Punkt(30).y)
            Punkt(32) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Punkt(30).y)
            Punkt(33) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, s4 - s3, Punkt(20)))
            ' The x difference to Punkt(31) is passed as the distance. Point 34 is meant to end at
            ' the x of 31, and point 54 below is meant to end at the x of 32 in the same way.
            Punkt(34) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, Punkt(33).x - Punkt(31).x, Punkt(33)))
            Punkt(35) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, s5 + CSng(Dicke_Material_3.Text), Punkt(30)))
            ' Point 37 lies s7 right of 16, and 36 lies the thickness of material 5 before it. For
            ' example, s7 = 0.2 and a thickness of 0.02 place them at 16.x + 0.18 and 16.x + 0.2.
            ' Point 48 below lies another 0.03 back, at 16.x + 0.15.
            Punkt(36) = New Vector2(Punkt(16).x + s7 - CSng(Dicke_Material_5.Text), Punkt(16).y)
            Punkt(37) = New Vector2(Punkt(16).x + s7, Punkt(16).y)
            ' Points 38, 39 and 49 are taken from 25 along the slope with the x distance to 36, 37
            ' and 48. The strip 36-37-39-38 is therefore upright.
            Punkt(38) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(36).x - Punkt(25).x, Punkt(25)))
            Punkt(39) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(37).x - Punkt(25).x, Punkt(25)))
            ' This angle is a fixed 270, not slope-based. Point 40 is offset straight down from
            ' 39, unlike 41, which is offset across the slope from 26.
            Punkt(40) = New Vector2(Punkt_Polar(270, CSng(Dicke_Material_5.Text), Punkt(39)))
            Punkt(41) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, CSng(Dicke_Material_5.Text), Punkt(26)))
            ' Points 42 to 47 stack the thicknesses of materials 7 and 8 above the height of 24.
            ' They sit at three x positions: 37, 37 + 0.02 and 24.x.
            Punkt(42) = New Vector2(Punkt(37).x, Punkt(24).y + CSng(Dicke_Material_7.Text))
            Punkt(43) = New Vector2(Punkt(37).x + 0.02, Punkt(24).y + CSng(Dicke_Material_7.Text))
            Punkt(44) = New Vector2(Punkt(24).x, Punkt(24).y + CSng(Dicke_Material_7.Text))
            Punkt(45) = New Vector2(Punkt(37).x, Punkt(24).y + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_8.Text))
            Punkt(46) = New Vector2(Punkt(37).x + 0.02, Punkt(24).y + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_8.Text))
            Punkt(47) = New Vector2(Punkt(24).x, Punkt(24).y + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_8.Text))
            Punkt(48) = New Vector2(Punkt(16).x + s7 - CSng(Dicke_Material_5.Text) - 0.03, Punkt(16).y)
            Punkt(49) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text), Punkt(48).x - Punkt(25).x, Punkt(25)))
            ' Points 50 and 51 cut across materials 1 to 3 at half the depth. They are the end
            ' points of section U1.
            Punkt(50) = New Vector2(0, -d_balken / 2)
            Punkt(51) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -d_balken / 2)
            ' Point 52 lies 0.25 back along the slope from 41. Point 53 crosses from 52 by s4 plus
            ' the thickness of material 5, and the two form section U2.
            Punkt(52) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 180, 0.25, Punkt(41)))
            Punkt(53) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, s4 + CSng(Dicke_Material_5.Text), Punkt(52)))
            Punkt(54) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, Punkt(34).x - Punkt(32).x, Punkt(34)))
            ' Point 55 sits 0.2 above the top of material 8, and 56 at half the wall depth. Both
            ' carry the heated-side label, and 100 carries the title 0.3 above 27.
            Punkt(55) = New Vector2(0 + d_balken / 2, Punkt(47).y + 0.2)
            Punkt(56) = New Vector2(0 + d_balken / 2, Punkt(50).y)
            Punkt(100) = New Vector2(Punkt(27).x, Punkt(27).y + 0.3)

            ' The two lengths use the same point pairs (8 to 54 and 54 to 27) as the AAW and AD
            ' dimension chains in Detail_111_Bauen. The labelled dimensions therefore match the
            ' lengths given to U1 and U2.
            Wirkungslaenge(1) = (Punkt_Abstand(Punkt(8), Punkt(54)))
            Wirkungslaenge(2) = (Punkt_Abstand(Punkt(54), Punkt(27)))

        Catch ex As Exception
            ' The exception is rethrown; Detail_111_Bauen shows its message and stack trace once.
            Throw
        End Try
    End Sub

    '111-Sichtschutzschaeden, Balkon
    Private Sub Detail_111_Bauen()
        Try
            Dim berechn_art As Integer
            'Bestimmung der Berechnungsart
            berechn_art = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any area is built, since every polygon, boundary, section and label
            ' below reads Punkt and Wirkungslaenge filled there. Errors inside it are rethrown and
            ' shown by the Catch below, so this method stops without building the detail.
            Detail_111_Abmessungen()

            'Kontrolle ob View vorhanden ist
            Dim View As IView
            View = CyCore.Application.ActiveView
            ' If no view comes back, the method leaves without building anything. The points are
            ' already computed and the form stays open.
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If Detail Is Nothing Then Exit Sub 'Wenn noch kein Detail fenster da Ausstieg

            'Erzeugt die Balkonabdichtung
            Dim Bereich_a As New Poly2()
            ' Each area is a closed polygon through shared Punkt entries. Neighbouring areas meet
            ' exactly because they reuse the same points, so moving one point reshapes every area
            ' that lists it.
            Bereich_a.AddPoint(Punkt(28))
            Bereich_a.AddPoint(Punkt(29))
            Bereich_a.AddPoint(Punkt(35))
            Bereich_a.AddPoint(Punkt(32))
            Bereich_a.AddPoint(Punkt(31))
            Bereich_a.AddPoint(Punkt(34))
            ' The material comes from the form's selection slot of that index. Slots 0 to 10 are
            ' all used, and slots 2, 4, 5, 7 and 9 fill more than one area.
            Dim material_a As IAECMaterial = Auswahl_Material(0).AecMaterial
            Detail.CreateHeatArea(Bereich_a, material_a, True, eMeshDensity.Middle)

            'Erzeugt die Blechabdeckung
            Dim Bereich_b As New Poly2()
            Bereich_b.AddPoint(Punkt(1))
            Bereich_b.AddPoint(Punkt(2))
            Bereich_b.AddPoint(Punkt(6))
            Bereich_b.AddPoint(Punkt(5))
            Dim material_b As IAECMaterial = Auswahl_Material(1).AecMaterial
            Detail.CreateHeatArea(Bereich_b, material_b)

            'Erzeugt den Betonbereich 
            Dim Bereich_c As New Poly2()
            Bereich_c.AddPoint(Punkt(2))
            Bereich_c.AddPoint(Punkt(3))
            Bereich_c.AddPoint(Punkt(7))
            Bereich_c.AddPoint(Punkt(6))
            Dim material_c As IAECMaterial = Auswahl_Material(2).AecMaterial
            Detail.CreateHeatArea(Bereich_c, material_c, False, eMeshDensity.Rough)

            'Erzeugt Putzschicht
            Dim Bereich_d As New Poly2()
            Bereich_d.AddPoint(Punkt(8))
            Bereich_d.AddPoint(Punkt(7))
            Bereich_d.AddPoint(Punkt(31))
            Bereich_d.AddPoint(Punkt(32))
            Dim material_d As IAECMaterial = Auswahl_Material(3).AecMaterial
            Detail.CreateHeatArea(Bereich_d, material_d)

            'Erzeugt dreiecksförmige Putzschicht
            Dim Bereich_e As New Poly2()
            ' This seven-point polygon closes the gap between the origin-side edge at 23/24 and
            ' the sloped points 18 and 19. It depends on 18 and 19 lying between 17 and 16 in x.
            Bereich_e.AddPoint(Punkt(23))
            Bereich_e.AddPoint(Punkt(10))
            Bereich_e.AddPoint(Punkt(17))
            Bereich_e.AddPoint(Punkt(18))
            Bereich_e.AddPoint(Punkt(19))
            Bereich_e.AddPoint(Punkt(16))
            Bereich_e.AddPoint(Punkt(24))
            Dim material_e As IAECMaterial = Auswahl_Material(6).AecMaterial
            Detail.CreateHeatArea(Bereich_e, material_e, False, eMeshDensity.Rough)

            'Erzeugt die horziontale schraege Putzschicht aussen
            Dim Bereich_f As New Poly2()
            Bereich_f.AddPoint(Punkt(19))
            Bereich_f.AddPoint(Punkt(18))
            Bereich_f.AddPoint(Punkt(20))
            Bereich_f.AddPoint(Punkt(21))
            Dim material_f As IAECMaterial = Auswahl_Material(9).AecMaterial
            Detail.CreateHeatArea(Bereich_f, material_f)

            'Erzeuge die Hinterlueftung
            Dim Bereich_g As New Poly2()
            Bereich_g.AddPoint(Punkt(9))
            Bereich_g.AddPoint(Punkt(10))
            Bereich_g.AddPoint(Punkt(17))
            Bereich_g.AddPoint(Punkt(30))
            Dim material_g As IAECMaterial = Auswahl_Material(4).AecMaterial
            Detail.CreateHeatArea(Bereich_g, material_g)

            'Erzeuge die Dachdämmung
            Dim Bereich_h As New Poly2()
            Bereich_h.AddPoint(Punkt(20))
            Bereich_h.AddPoint(Punkt(33))
            Bereich_h.AddPoint(Punkt(34))
            Bereich_h.AddPoint(Punkt(31))
            Bereich_h.AddPoint(Punkt(30))
            Bereich_h.AddPoint(Punkt(17))
            Bereich_h.AddPoint(Punkt(18))
            Dim material_h As IAECMaterial = Auswahl_Material(4).AecMaterial
            Detail.CreateHeatArea(Bereich_h, material_h)

            'Erzeuge die Randdämmung
            Dim Bereich_i As New Poly2()
            ' Punkt(33) closes this polygon. It lies s4 - s3 across the slope from 20, which
            ' matches the offset of 29 from 28.
            Bereich_i.AddPoint(Punkt(25))
            Bereich_i.AddPoint(Punkt(26))
            Bereich_i.AddPoint(Punkt(27))
            Bereich_i.AddPoint(Punkt(33))
            Dim material_i As IAECMaterial = Auswahl_Material(4).AecMaterial
            Detail.CreateHeatArea(Bereich_i, material_i, False, eMeshDensity.Rough)

            'Erzeuge die Betonschraege
            Dim Bereich_j As New Poly2()
            Bereich_j.AddPoint(Punkt(3))
            Bereich_j.AddPoint(Punkt(9))
            Bereich_j.AddPoint(Punkt(30))
            Bereich_j.AddPoint(Punkt(31))
            Dim material_j As IAECMaterial = Auswahl_Material(2).AecMaterial
            Detail.CreateHeatArea(Bereich_j, material_j, False, eMeshDensity.Rough)

            'Erzeuge die Folie über der Holzdecke
            Dim Bereich_k As New Poly2()
            Bereich_k.AddPoint(Punkt(36))
            Bereich_k.AddPoint(Punkt(37))
            Bereich_k.AddPoint(Punkt(39))
            Bereich_k.AddPoint(Punkt(38))
            Dim material_k As IAECMaterial = Auswahl_Material(5).AecMaterial
            Detail.CreateHeatArea(Bereich_k, material_k)

            'Erzeuge die Folie über der Horizontalen Dämmung
            Dim Bereich_l As New Poly2()
            Bereich_l.AddPoint(Punkt(39))
            Bereich_l.AddPoint(Punkt(40))
            Bereich_l.AddPoint(Punkt(41))
            Bereich_l.AddPoint(Punkt(26))
            Dim material_l As IAECMaterial = Auswahl_Material(5).AecMaterial
            Detail.CreateHeatArea(Bereich_l, material_l)

            'Erzeuge den inneren Kern des Terrassenbelags
            Dim Bereich_m As New Poly2()
            ' The layer areas m, n and o share points 42 to 47. Layer 7 therefore has an inner
            ' part and an outer part next to each other, and layer 8 sits beneath them.
            Bereich_m.AddPoint(Punkt(42))
            Bereich_m.AddPoint(Punkt(43))
            Bereich_m.AddPoint(Punkt(46))
            Bereich_m.AddPoint(Punkt(45))
            Dim material_m As IAECMaterial = Auswahl_Material(7).AecMaterial
            Detail.CreateHeatArea(Bereich_m, material_m)

            'Erzeuge den obearen Teil des Terassenbelags
            Dim Bereich_n As New Poly2()
            Bereich_n.AddPoint(Punkt(37))
            Bereich_n.AddPoint(Punkt(24))
            Bereich_n.AddPoint(Punkt(44))
            Bereich_n.AddPoint(Punkt(42))
            Dim material_n As IAECMaterial = Auswahl_Material(7).AecMaterial
            Detail.CreateHeatArea(Bereich_n, material_n, False, eMeshDensity.Rough)

            'Erzeuge den unteren Teil des Terassenbelags
            Dim Bereich_o As New Poly2()
            Bereich_o.AddPoint(Punkt(46))
            Bereich_o.AddPoint(Punkt(43))
            Bereich_o.AddPoint(Punkt(44))
            Bereich_o.AddPoint(Punkt(47))
            Dim material_o As IAECMaterial = Auswahl_Material(8).AecMaterial
            Detail.CreateHeatArea(Bereich_o, material_o, False, eMeshDensity.Rough)

            'Erzeuge Bodenmaterial unter Folie
            Dim Bereich_p As New Poly2()
            Bereich_p.AddPoint(Punkt(49))
            Bereich_p.AddPoint(Punkt(38))
            Bereich_p.AddPoint(Punkt(36))
            Bereich_p.AddPoint(Punkt(48))
            Dim material_p As IAECMaterial = Auswahl_Material(9).AecMaterial
            Detail.CreateHeatArea(Bereich_p, material_p)

            'Erzeuge Bodenmaterial ueber Folie
            Dim Bereich_q As New Poly2()
            Bereich_q.AddPoint(Punkt(25))
            Bereich_q.AddPoint(Punkt(49))
            Bereich_q.AddPoint(Punkt(48))
            Bereich_q.AddPoint(Punkt(16))
            Bereich_q.AddPoint(Punkt(19))
            Bereich_q.AddPoint(Punkt(21))
            Dim material_q As IAECMaterial = Auswahl_Material(10).AecMaterial
            Detail.CreateHeatArea(Bereich_q, material_q, False, eMeshDensity.Rough)

            'Erstelle äußere Randbedingungen
            Dim Bereich_a1 As New Poly2()
            ' The outside boundary runs as an open line along the outer faces, from 8 up to 34 and
            ' then on to 27. It is split at 34 so that each part can carry its own set of boundary
            ' values.
            Bereich_a1.AddPoint(Punkt(8))
            Bereich_a1.AddPoint(Punkt(32))
            Bereich_a1.AddPoint(Punkt(31))
            Bereich_a1.AddPoint(Punkt(34))
            Detail.CreateHeatBoundary(BoundaryType.outside, Bereich_a1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Bereich_a2 As New Poly2()
            Bereich_a2.AddPoint(Punkt(34))
            Bereich_a2.AddPoint(Punkt(27))
            Detail.CreateHeatBoundary(BoundaryType.outside, Bereich_a2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            'Erstelle innere Randbedingungen
            Dim Bereich_i1 As New Poly2()
            ' The inside boundaries cover the top side (41-40-45 and 45-47) and the origin side
            ' (23-1-5). The origin-side part takes the same settings as the second inside
            ' boundary.
            Bereich_i1.AddPoint(Punkt(41))
            Bereich_i1.AddPoint(Punkt(40))
            Bereich_i1.AddPoint(Punkt(45))
            Detail.CreateHeatBoundary(BoundaryType.inside, Bereich_i1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Bereich_i2 As New Poly2()
            Bereich_i2.AddPoint(Punkt(45))
            Bereich_i2.AddPoint(Punkt(47))
            Detail.CreateHeatBoundary(BoundaryType.inside, Bereich_i2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Bereich_i3 As New Poly2()
            Bereich_i3.AddPoint(Punkt(23))
            Bereich_i3.AddPoint(Punkt(1))
            Bereich_i3.AddPoint(Punkt(5))
            Detail.CreateHeatBoundary(BoundaryType.inside, Bereich_i3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Erzeuge U-Wert Schnitte
            Dim Bereich_u1_p1 As Vector2 = Punkt(50)
            Dim Bereich_u1_p2 As Vector2 = Punkt(51)
            ' The last argument is 1 for both sections. The lengths come from Wirkungslaenge, so
            ' they follow any change made to the points in Detail_111_Abmessungen.
            Detail.CreateUValueSection(Bereich_u1_p1, Bereich_u1_p2, "U1", Wirkungslaenge(1), 1)

            Dim Bereich_u2_p1 As Vector2 = Punkt(52)
            Dim Bereich_u2_p2 As Vector2 = Punkt(53)
            Detail.CreateUValueSection(Bereich_u2_p1, Bereich_u2_p2, "U2", Wirkungslaenge(2), 1)

            ' Values 0 and 1 select Psi and f-values, and 2 selects all results. Any other value
            ' leaves the view's calculation type as it was.
            Select Case berechn_art
                Case 0, 1
                    Detail.CalculationType = eCalculationType.psi_and_fValue
                Case 2
                    Detail.CalculationType = eCalculationType.allResults
            End Select

            'Erstelle Masskette oben
            Masskette_einfuegen(Detail, Punkt(54), Punkt(27), -0.2, "AD")
            Masskette_einfuegen(Detail, Punkt(8), Punkt(54), -0.2, "AAW")

            'Setze Texte ein
            Text_einfuegen(Detail, Punkt(55), My.Resources.Text_Beheizt)
            Text_einfuegen(Detail, Punkt(56), My.Resources.Text_Beheizt)
            Text_einfuegen(Detail, Punkt(100), My.Resources.Name_Auswahl_111, HAlignment.Center)

            ' The form closes only after the whole detail has been built. If any step throws,
            ' control jumps to the Catch and the form stays open.
            Detail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(Detail.ParentView)
            Close()

        Catch ex As Exception
            ' This also catches the exceptions rethrown from Detail_111_Abmessungen. It shows the
            ' message and the stack trace joined by "/".
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub
End Class
