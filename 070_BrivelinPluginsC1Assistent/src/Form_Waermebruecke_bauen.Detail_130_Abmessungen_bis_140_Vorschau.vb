' Configures, previews and builds the thermal-bridge details 130 to 140 for this form. Each Setzen
' method prepares the form and calls Vorlage_Vorschau with its number, and each Vorschau method
' loads that detail's preview picture. For detail 130, Detail_130_Abmessungen fills the form-level
' Punkt and Wirkungslaenge arrays from the thickness text boxes. Detail_130_Bauen must call it
' first, because every polygon, boundary, section and label it creates reads those Punkt indices.
' The Bauen methods for 131 to 133 only create, zoom and activate a PsiTherm view and close the
' form.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Mitglieder Detail_130"

    'Masterkoordinaten

    'Positionspunkte

    'Kontaktlänge und Flächenanteil

    'Materialpräferenzen

    'Rand1

    'Rand2

    'Rand3

    'Rand4


#End Region

#Region "Estimate Sill - Abgesetzte Fensterbank an Mauerwerk"
#Region "Berechnungsart 130"
    ''' <summary>
    ''' Detail_130_Abmessungen
    ''' </summary>
    Private Sub Detail_130_Abmessungen()
        ' Fills Punkt (indices 1–32, 40–44 and 100) and Wirkungslaenge(1..2) from the six
        ' thickness boxes, with the inner corner Punkt(22) as origin. Let T = D4+D5+D6. The wall
        ' layers lie at negative x from y = -BasisPunkt up to T - Innenputz. The house layers span
        ' x = 0..BasisPunkt and y = 0..T. The quadrant x > 0, y < 0 is left without any heat area.
        Try
            'Masterkoordinaten
            Dim BasisPunkt As Double

            'erzwungende Werte für Berechnung im 2D

            If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1.0 Then
                ' BasisPunkt is three times the wall thickness D1+D2+D3, but at least 1.0. For
                ' example, 0.02+0.14+0.10 = 0.26 gives 0.78, so 1.0 is used, while a total of 0.5
                ' gives 1.5. It sets both how far the wall reaches below the origin and how wide
                ' the house part is.
                BasisPunkt = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
            Else
                BasisPunkt = 1.0
            End If

            'Positionspunkte

            ReDim Punkt(100)
            'Kontaktlänge und Flächenanteil

            ReDim Wirkungslaenge(2)

            Dim d_Bodenplatte As Double = 0.25 'Höhe der Bodenplatte
            Dim Nase_Dicke As Double = 0.08 'Dicke der Ausnehmung für die Bodenplatte
            ' Innenputz also serves as a plain 0.05 offset: it lowers the wall top to T - 0.05 and
            ' sets the width of the strip at x = 0..0.05 on the house side.
            Dim Innenputz As Double = 0.05
            '###########################


            'Masterkoordinaten
            'Unten auf 0
            'Links direkt vor der Wand 
            'rechts bei der Fensterbank nach außen gzogen

            'Punkte für alle Bereiche
            Punkt(1) = New Vector2(0.0, -BasisPunkt)
            ' Points 1 to 4 lie on the bottom edge y = -BasisPunkt, at the inner face and at the
            ' layer boundaries x = -D1, -(D1+D2) and -(D1+D2+D3).
            Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), -BasisPunkt)
            Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -BasisPunkt)
            Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -BasisPunkt)

            'Wand
            Punkt(5) = New Vector2(-CSng(Dicke_Material_1.Text), +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            ' Points 5 to 10 lie on the wall top at T - Innenputz. Points 6, 7 and 8 are fixed
            ' offsets from the layer boundaries: with D1 = 0.02 and D2 = 0.14 they fall at x =
            ' -0.07, -0.04 and -0.09, so their left-to-right order depends on the thicknesses.
            Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text) - 0.05, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.12, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.07, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)

            'Bodenplatte
            Punkt(11) = New Vector2(Punkt(6).x, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz - d_Bodenplatte)
            ' Points 11 to 13 drop d_Bodenplatte below the wall top at the x of points 6, 7 and 8,
            ' and serve as lower corners for Poly2, Poly8 and Poly10. Point 14 sits at the full
            ' height T on the outer face and is the corner shared by both outside boundaries and
            ' both dimension chains.
            Punkt(12) = New Vector2(Punkt(7).x, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz - d_Bodenplatte)
            Punkt(13) = New Vector2(Punkt(8).x, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz - d_Bodenplatte)
            Punkt(14) = New Vector2(Punkt(10).x, +CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text))

            'Innenseite
            Punkt(15) = New Vector2(0, CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text))
            ' Points 15 to 22 lie on x = 0, or Innenputz to its right, at the house heights T, T -
            ' Innenputz, D5+D6, D6 and 0. The right-shifted copies mark the edge of the narrow
            ' strip beside the wall.
            Punkt(16) = New Vector2(0 + Innenputz, CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text))
            Punkt(17) = New Vector2(0, CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            Punkt(18) = New Vector2(0 + Innenputz, CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) - Innenputz)
            Punkt(19) = New Vector2(0, CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text))
            Punkt(20) = New Vector2(0 + Innenputz, CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text))
            Punkt(21) = New Vector2(0, CSng(Dicke_Material_6.Text))
            Punkt(22) = New Vector2(0, 0.0)

            'Haus
            Punkt(23) = New Vector2(+Punkt(20).x + Nase_Dicke, +Punkt(20).y)
            ' Points 23 and 24 shift that strip edge by Nase_Dicke at heights D5+D6 and T. Points
            ' 25 to 28 form the right model edge x = BasisPunkt at heights 0, D6, D5+D6 and T.
            Punkt(24) = New Vector2(+Punkt(16).x + Nase_Dicke, +Punkt(16).y)
            Punkt(25) = New Vector2(+BasisPunkt, 0.0)
            Punkt(26) = New Vector2(+BasisPunkt, +Punkt(21).y)
            Punkt(27) = New Vector2(+BasisPunkt, +Punkt(19).y)
            Punkt(28) = New Vector2(+BasisPunkt, +Punkt(24).y)

            ' Points 29 to 32 form a rectangle Nase_Dicke wide whose right side is 0.1 left of the
            ' model edge, spanning D5+D6 to T. Poly4, Poly81, Poly5 and Poly9 therefore split that
            ' band into four pieces from x = 0.05 to BasisPunkt.
            Punkt(29) = New Vector2(+BasisPunkt - 0.1 - Nase_Dicke, +Punkt(27).y)
            Punkt(30) = New Vector2(+BasisPunkt - 0.1, +Punkt(27).y)
            Punkt(31) = New Vector2(+BasisPunkt - 0.1 - Nase_Dicke, +Punkt(28).y)
            Punkt(32) = New Vector2(+BasisPunkt - 0.1, +Punkt(28).y)

            'zusätzliche Punkte für Textausgabe
            Punkt(40) = New Vector2(Punkt(1).x, -BasisPunkt / 2) 'Breite Wand
            ' Points 40/41 and 42/43 are the ends of the two U-value sections. The first is a
            ' horizontal cut across the whole wall at y = -BasisPunkt/2. The second is a vertical
            ' cut through the house part at x = BasisPunkt/2, from 0 to T.
            Punkt(41) = New Vector2(Punkt(4).x, -BasisPunkt / 2)
            Punkt(42) = New Vector2(BasisPunkt / 2, Punkt(25).y) 'Variable Breite des Anbaus
            Punkt(43) = New Vector2(BasisPunkt / 2, Punkt(28).y) 'Variable Breite des Anbaus
            ' (BasisPunkt/2, -BasisPunkt/2) falls in the quadrant x > 0, y < 0, which no heat area
            ' covers and which lies between the two inside boundaries; Bauen places the
            ' Text_Beheizt label here.
            Punkt(44) = New Vector2(Punkt(42).x, Punkt(40).y)    'Text in der Bodenplatte

            'Namenstext
            Punkt(100) = New Vector2(Punkt(15).x, Punkt(15).y + 0.35)

            'Kontaktlänge und Flächenanteil für Punktbezug

            Wirkungslaenge(1) = Punkt_Abstand(Punkt(4), Punkt(14))    'Ensp-Leibung
            ' Each value is taken between the same two points as the matching outside boundary and
            ' dimension chain in Detail_130_Bauen, and is passed as the length argument of the U1
            ' and U2 sections.
            Wirkungslaenge(2) = Punkt_Abstand(Punkt(14), Punkt(28))   'Ensp-Anbau

        Catch ex As Exception
            ' A failure, such as a thickness text that CSng cannot convert, is only shown in a
            ' message box. The Sub still returns normally, so Detail_130_Bauen goes on building
            ' with whatever Punkt then holds.
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub

    '*************************************************************************************
    Private Sub Detail_130_Bauen()
        ' Builds detail 130: reads the calculation type, fills Punkt, then adds heat areas,
        ' boundaries, U-value sections, dimension chains, labels and Daemmung_einfuegen marks.
        ' VB6.GetItemData returns the integer data stored with the selected entry, not its index,
        ' and the Select Case below maps that data.
        Dim BerechnungsTyp As Integer

        'Berechnungsart auslesen 
        BerechnungsTyp = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        'Detail(s)  erzeugen
        'Detailelement 1
        Detail_130_Abmessungen()

        Dim PsiView As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView
        ' If CreatePsiThermView returns Nothing, none of the geometry is created and the form
        ' stays open.
        Dim pth_det As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(PsiView, 20)

        If pth_det IsNot Nothing Then

            'Beginn der Zuweisung
            ' ###########################################################################################
            ' bevorzugt als ClockWise
            '

            Dim Poly1 As New Geo2D.Poly2
            'Mauerwerk 140mm
            Poly1.AddPoint(Punkt(5))
            ' Poly1 is the innermost wall layer, from x = 0 to -D1, spanning -BasisPunkt to T -
            ' Innenputz.
            Poly1.AddPoint(Punkt(17))
            Poly1.AddPoint(Punkt(1))
            Poly1.AddPoint(Punkt(2))

            ' Material slots are fixed per area: 1 to 3 for the wall layers, 4 for most house
            ' pieces, 5 and 6 for the two lower house bands, 7 for Poly4 and Poly5, and 8 for
            ' Poly10.
            pth_det.CreateHeatArea(Poly1, Auswahl_Material(1).AecMaterial, False, PsiTherm.eMeshDensity.Normal, False)

            'Dämmung
            Dim Poly2 As New Geo2D.Poly2
            ' Poly2 spans -D1 to -(D1+D2). Along its top the outline steps down by d_Bodenplatte
            ' from point 8 through 13 and 11 to 6, so its shape depends on where points 6 and 8
            ' fall.
            Poly2.AddPoint(Punkt(5))
            Poly2.AddPoint(Punkt(2))
            Poly2.AddPoint(Punkt(3))
            Poly2.AddPoint(Punkt(9))
            Poly2.AddPoint(Punkt(8))
            Poly2.AddPoint(Punkt(13))
            Poly2.AddPoint(Punkt(11))
            Poly2.AddPoint(Punkt(6))

            pth_det.CreateHeatArea(Poly2, Auswahl_Material(2).AecMaterial, False, PsiTherm.eMeshDensity.VeryFine, False)

            'Innenputz
            Dim Poly3 As New Geo2D.Poly2
            ' Poly3 is the outermost wall layer, between x = -(D1+D2) and the outer face.
            Poly3.AddPoint(Punkt(9))
            Poly3.AddPoint(Punkt(10))
            Poly3.AddPoint(Punkt(4))
            Poly3.AddPoint(Punkt(3))

            pth_det.CreateHeatArea(Poly3, Auswahl_Material(3).AecMaterial, False, PsiTherm.eMeshDensity.Normal, False)

            'Fensterbank
            Dim Poly4 As New Geo2D.Poly2
            ' Poly4 spans x = Innenputz to Innenputz + Nase_Dicke and y = D5+D6 to T.
            Poly4.AddPoint(Punkt(20))
            Poly4.AddPoint(Punkt(23))
            Poly4.AddPoint(Punkt(24))
            Poly4.AddPoint(Punkt(16))

            pth_det.CreateHeatArea(Poly4, Auswahl_Material(7).AecMaterial, False, PsiTherm.eMeshDensity.Fine, False)

            'Flügelrahmen unten
            Dim Poly5 As New Geo2D.Poly2
            ' Poly5 is the rectangle from points 29 to 32 and uses the same material slot, 7, as
            ' Poly4.
            Poly5.AddPoint(Punkt(32))
            Poly5.AddPoint(Punkt(31))
            Poly5.AddPoint(Punkt(29))
            Poly5.AddPoint(Punkt(30))

            pth_det.CreateHeatArea(Poly5, Auswahl_Material(7).AecMaterial, False, PsiTherm.eMeshDensity.Fine, False)

            'Bodenplatte, Bereich links
            Dim Poly6 As New Geo2D.Poly2
            ' Poly6 is a strip Innenputz high just below T, running from the outer face to x =
            ' Innenputz across all three wall layers.
            Poly6.AddPoint(Punkt(14))
            Poly6.AddPoint(Punkt(16))
            Poly6.AddPoint(Punkt(18))
            Poly6.AddPoint(Punkt(10))

            pth_det.CreateHeatArea(Poly6, Auswahl_Material(4).AecMaterial, False, PsiTherm.eMeshDensity.Normal, False)


            'Bodenplatte, Bereich unten
            Dim Poly7 As New Geo2D.Poly2
            ' Poly7 fills x = 0..Innenputz between D5+D6 and T - Innenputz, directly under Poly6.
            Poly7.AddPoint(Punkt(17))
            Poly7.AddPoint(Punkt(18))
            Poly7.AddPoint(Punkt(20))
            Poly7.AddPoint(Punkt(19))

            pth_det.CreateHeatArea(Poly7, Auswahl_Material(4).AecMaterial, False, PsiTherm.eMeshDensity.Normal, False)

            'Bodenplatte, Bereich unten halbe Breite 
            Dim Poly8 As New Geo2D.Poly2
            ' Poly8 spans the x of points 7 and 8 and reaches d_Bodenplatte below the wall top.
            Poly8.AddPoint(Punkt(12))
            Poly8.AddPoint(Punkt(13))
            Poly8.AddPoint(Punkt(8))
            Poly8.AddPoint(Punkt(7))

            pth_det.CreateHeatArea(Poly8, Auswahl_Material(4).AecMaterial, False, PsiTherm.eMeshDensity.Fine, False)

            'unterer Anbau
            Dim Poly81 As New Geo2D.Poly2
            ' Poly81 fills the band between Poly4 and Poly5.
            Poly81.AddPoint(Punkt(24))
            Poly81.AddPoint(Punkt(23))
            Poly81.AddPoint(Punkt(29))
            Poly81.AddPoint(Punkt(31))

            pth_det.CreateHeatArea(Poly81, Auswahl_Material(4).AecMaterial, False, PsiTherm.eMeshDensity.VeryFine, False)

            'Anbau
            Dim Poly9 As New Geo2D.Poly2
            ' Poly9 is the last 0.1 of the band, up to the right edge x = BasisPunkt.
            Poly9.AddPoint(Punkt(32))
            Poly9.AddPoint(Punkt(30))
            Poly9.AddPoint(Punkt(27))
            Poly9.AddPoint(Punkt(28))

            pth_det.CreateHeatArea(Poly9, Auswahl_Material(4).AecMaterial, False, PsiTherm.eMeshDensity.VeryFine, False)

            'Verputzung Bodenplatte
            Dim Poly10 As New Geo2D.Poly2
            ' Poly10 spans the x of points 6 and 7, down to the same depth as Poly8.
            Poly10.AddPoint(Punkt(6))
            Poly10.AddPoint(Punkt(7))
            Poly10.AddPoint(Punkt(12))
            Poly10.AddPoint(Punkt(11))

            pth_det.CreateHeatArea(Poly10, Auswahl_Material(8).AecMaterial, False, PsiTherm.eMeshDensity.VeryFine, False)

            'Abschlussverputzung Holzhaus
            Dim Poly11 As New Geo2D.Poly2
            ' Poly11 is the full-width band from D6 to D5+D6.
            Poly11.AddPoint(Punkt(19))
            Poly11.AddPoint(Punkt(27))
            Poly11.AddPoint(Punkt(26))
            Poly11.AddPoint(Punkt(21))

            pth_det.CreateHeatArea(Poly11, Auswahl_Material(5).AecMaterial, False, PsiTherm.eMeshDensity.Normal, False)

            'Haus
            Dim Poly12 As New Geo2D.Poly2
            ' Poly12 is the full-width band from 0 to D6, whose bottom edge carries the first
            ' inside boundary.
            Poly12.AddPoint(Punkt(21))
            Poly12.AddPoint(Punkt(26))
            Poly12.AddPoint(Punkt(25))
            Poly12.AddPoint(Punkt(22))

            pth_det.CreateHeatArea(Poly12, Auswahl_Material(6).AecMaterial, False, PsiTherm.eMeshDensity.Normal, False)


            '-----------------------------------------------------------------------------------
            'Randbedingungen des Modells
            '-----------------------------------------------------------------------------------

            'Autocenter mit ganzen Überhang
            '-----------------------------------------------------------------------------------

            Dim Geometrie_Frei As New Geo2D.Poly2
            'Raum
            Geometrie_Frei.AddPoint(Punkt(4))
            ' This first outside boundary is the vertical outer face, from -BasisPunkt up to T.
            Geometrie_Frei.AddPoint(Punkt(14))
            pth_det.CreateHeatBoundary(PsiTherm.BoundaryType.outside, Geometrie_Frei, Me.RB_Aussen_1_Farbe,
                                          Me.RB_Aussen_1_Text, Me.RB_Aussen_1_Psi_Temp, Me.RB_Aussen_1_Psi_Rs,
                                          Me.RB_Aussen_1_f_Temp, Me.RB_Aussen_1_f_Rs)
            'Anbau
            Dim Geometrie_Frei2 As New Geo2D.Poly2
            Geometrie_Frei2.AddPoint(Punkt(14))
            ' This second outside boundary runs along the top y = T, from the outer face to x =
            ' BasisPunkt, since point 28 lies at height T.
            Geometrie_Frei2.AddPoint(Punkt(28))

            pth_det.CreateHeatBoundary(PsiTherm.BoundaryType.outside, Geometrie_Frei2, Me.RB_Aussen_2_Farbe,
                                          Me.RB_Aussen_2_Text, Me.RB_Aussen_2_Psi_Temp, Me.RB_Aussen_2_Psi_Rs,
                                          Me.RB_Aussen_2_f_Temp, Me.RB_Aussen_2_f_Rs)

            Dim Geometrie_kont As New Geo2D.Poly2
            'Haus
            Geometrie_kont.AddPoint(Punkt(22))
            ' The first inside boundary runs along y = 0 from the origin to x = BasisPunkt, under
            ' Poly12.
            Geometrie_kont.AddPoint(Punkt(25))
            pth_det.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Geometrie_kont, Me.RB_Innen_1_Farbe,
                                           Me.RB_Innen_1_Text, Me.RB_Innen_1_Psi_Temp, Me.RB_Innen_1_Psi_Rs,
                                           Me.RB_Innen_1_f_Temp, Me.RB_Innen_1_f_Rs)
            'boden
            Dim Geometrie_kont2 As New Geo2D.Poly2
            Geometrie_kont2.AddPoint(Punkt(22))
            ' The second inside boundary runs down x = 0 from the origin to -BasisPunkt, along
            ' Poly1. Both inside boundaries share point 22.
            Geometrie_kont2.AddPoint(Punkt(1))
            pth_det.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Geometrie_kont2, Me.RB_Innen_2_Farbe,
                                           Me.RB_Innen_2_Text, Me.RB_Innen_2_Psi_Temp, Me.RB_Innen_2_Psi_Rs,
                                           Me.RB_Innen_2_f_Temp, Me.RB_Innen_2_f_Rs)

            ' start and end are reused for both sections, so each pair must be assigned before its
            ' CreateUValueSection call.
            Dim start As Vector2
            Dim [end] As Vector2

            start = Punkt(40)
            [end] = Punkt(41)
            pth_det.CreateUValueSection(start, [end], "U1", Wirkungslaenge(1), 1)
            start = Punkt(42)
            [end] = Punkt(43)
            pth_det.CreateUValueSection(start, [end], "U2", Wirkungslaenge(2), 1)

            'Art der Berechnung
            Select Case BerechnungsTyp
                ' Any item data other than 0, 1 or 2 leaves CalculationType at whatever the new
                ' view already had.
                Case 0, 1
                    pth_det.CalculationType = PsiTherm.eCalculationType.Cartesian
                Case 2
                    pth_det.CalculationType = PsiTherm.eCalculationType.SymetricX
            End Select

            ' The dimension chains measure the same two segments as the outside boundaries, each
            ' offset by -0.2.
            Masskette_einfuegen(pth_det, Punkt(4), Punkt(14), -0.2, "AAW")
            Masskette_einfuegen(pth_det, Punkt(14), Punkt(28), -0.2, "AD")

            Text_einfuegen(pth_det, Punkt(44), My.Resources.Text_Beheizt)
            ' Point 100 lies 0.35 above the top edge at x = 0, and the name text is centered on
            ' it.
            Text_einfuegen(pth_det, Punkt(100), My.Resources.Name_Auswahl_130, Torvolio.CyGUI.Drawing.HAlignment.center)

            'Luftschichten des Holzes eintragen
            Daemmung_einfuegen(pth_det, Punkt(14), Punkt(16), Punkt(10))
            ' Each triple is three corners of one area, in order Poly6, Poly7, Poly8, Poly81 and
            ' Poly9.
            Daemmung_einfuegen(pth_det, Punkt(20), Punkt(18), Punkt(19))
            Daemmung_einfuegen(pth_det, Punkt(12), Punkt(7), Punkt(13))
            Daemmung_einfuegen(pth_det, Punkt(23), Punkt(29), Punkt(24))
            Daemmung_einfuegen(pth_det, Punkt(30), Punkt(27), Punkt(32))

            ' ZoomAll comes after all elements are added, so the extent it fits includes them.
            pth_det.ZoomAll()

            'Fensters aktivieren

            Torvolio.CyCore.Application.OnMdiChildActivate(pth_det.ParentView)
            ' The form closes only after the new view has been activated, and only on the branch
            ' where a view was created.
            Me.Close()

        End If
    End Sub

#End Region
#Region " Detail_131 - Holzfensterbank abgesetzt oder nicht abgesetzt an Mauerwerk"

    '*************************************************************************************
    Private Sub Detail_131_Setzen()
        ' Only shows the preview, while Detail_140_Setzen also configures calculation type,
        ' materials and thicknesses before calling Vorlage_Vorschau.
        Vorlage_Vorschau(131)

    End Sub

    '*************************************************************************************
    Private Sub Detail_131_Vorschau()
        ' Builds the path from the application folder and plugin subfolder, replacing backslashes
        ' with the platform separator. Image.FromFile throws if the file is missing and keeps it
        ' locked while the image is in use.
        Me.PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\" + "Bild_131.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    '*************************************************************************************
    Private Sub Detail_131_Abmessungen()
    End Sub

    '********************************************************************
    Private Sub Detail_131_Bauen()
        ' Follows the same sequence as Detail_130_Bauen, but Detail_131_Abmessungen is empty and
        ' no areas or boundaries are added, so the result is an empty PsiTherm view.
        Dim BerechnungsTyp As Integer

        'Berechnungsart auslesen 
        BerechnungsTyp = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        'Detail(s)  erzeugen
        'Detailelement 1
        Detail_131_Abmessungen()

        Dim PsiView As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView
        Dim pth_det As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(PsiView, 20)

        If pth_det IsNot Nothing Then
            ' Zoom and activation run only when CreatePsiThermView returned a view; otherwise the
            ' form stays open.
            pth_det.ZoomAll()

            'Fensters aktivieren
            Torvolio.CyCore.Application.OnMdiChildActivate(pth_det.ParentView)
            Me.Close()

        End If
    End Sub

#End Region
#Region "Detail_132 - "

    '*************************************************************************************
    Private Sub Detail_132_Setzen()
        ' Same as Detail_131_Setzen, with number 132.
        Vorlage_Vorschau(132)

    End Sub

    '*************************************************************************************
    Private Sub Detail_132_Vorschau()
        ' Loads Bild_132.png in the same way as Detail_131_Vorschau.
        Me.PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\" + "Bild_132.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    '*************************************************************************************
    Private Sub Detail_132_Abmessungen()
    End Sub

    '********************************************************************
    Private Sub Detail_132_Bauen()
        ' Same sequence as Detail_131_Bauen: it creates, zooms and activates an empty view, then
        ' closes the form.
        Dim BerechnungsTyp As Integer

        'Berechnungsart auslesen 
        BerechnungsTyp = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        'Detail(s)  erzeugen
        'Detailelement 1
        Detail_132_Abmessungen()

        Dim PsiView As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView
        Dim pth_det As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(PsiView, 20)

        If pth_det IsNot Nothing Then
            pth_det.ZoomAll()

            'Fensters aktivieren

            Torvolio.CyCore.Application.OnMdiChildActivate(pth_det.ParentView)

            Me.Close()

        End If
    End Sub
#End Region
#Region "Detail_133  -  "

    '*************************************************************************************
    Private Sub Detail_133_Setzen()
        ' Same as Detail_131_Setzen, with number 133.
        Vorlage_Vorschau(133)

    End Sub

    '*************************************************************************************
    Private Sub Detail_133_Vorschau()
        ' Loads Bild_133.png in the same way as Detail_131_Vorschau.
        Me.PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\" + "Bild_133.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    '*************************************************************************************
    Private Sub Detail_133_Abmessungen()
    End Sub

    '********************************************************************
    Private Sub Detail_133_Bauen()
        ' Same sequence as Detail_131_Bauen, using the empty Detail_133_Abmessungen.
        Dim BerechnungsTyp As Integer

        'Berechnungsart auslesen 
        BerechnungsTyp = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        'Detail(s)  erzeugen
        'Detailelement 1
        Detail_133_Abmessungen()

        Dim PsiView As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView
        Dim pth_det As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(PsiView, 20)

        If pth_det IsNot Nothing Then
            pth_det.ZoomAll()

            'Fensters aktivieren

            Torvolio.CyCore.Application.OnMdiChildActivate(pth_det.ParentView)

            Me.Close()

        End If
    End Sub
#End Region
#Region "Detail_140  -  "

    '*************************************************************************************
    Private Sub Detail_140_Setzen()
        '   Von hier an sind die Details individuell zu behandelnd je nach Benötigung
        Dim Anzahl_Materialien As Integer

        ' _Materialien has 11 slots (0 to 10), but only 1 to 6 are filled, matching
        ' Anzahl_Materialien and the loop below.
        Dim _Materialien(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anzahl_Materialien = 6
        ' Selectors and thickness inputs are activated for six layers before the loop indexes
        ' Auswahl_Material(1..6).
        Call Materialauswahl_aktivieren(Anzahl_Materialien)
        Call Materialdicke_aktivieren(Anzahl_Materialien)

        _Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        _Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        _Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        _Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        _Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        _Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        For i As Integer = 1 To Anzahl_Materialien
            ' Each selector i is initialized with the material found for slot i, so the
            ' FindMaterial order above fixes which layer gets which material.
            Auswahl_Material(i).InitMaterialSelector(_Materialien(i))
        Next

        Call Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Call Materialdicke_2_setzen(0.175, 0.115, 0.3)
        Call Materialdicke_3_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_4_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_5_setzen(0.2, 0.14, 0.3, 2, 0.01)
        ' Layer 6 is activated like the others but receives 0 for all three values.
        Call Materialdicke_6_setzen(0, 0, 0)

        ' The preview is shown last, after calculation type, materials and thicknesses are set.
        Call Vorlage_Vorschau(140)

    End Sub

    '*************************************************************************************
    Private Sub Detail_140_Vorschau()
        ' Loads Bild_140.png with the same path building and platform separator replacement as the
        ' other Vorschau methods.
        Me.PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\" + "Bild_140.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
#End Region
#End Region


End Class
