' Fills this form for the wall-and-slab details 120–123 and 130 and, for detail 120, draws the
' finished detail in a new PsiTherm view. For each detail number a _Setzen method presets the
' material selectors and thickness boxes and calls Vorlage_Vorschau, and a _Vorschau method loads
' the matching preview picture. Detail_120_Bauen first calls Detail_120_Abmessungen, which turns
' the thickness text boxes into the form-level Punkt array and the two Wirkungslaenge lengths.
' Bauen then reads only those fields, so Abmessungen must run first; a Wirkungslaenge of Nothing
' tells Bauen the geometry failed. Details 121–123 create and show a view without adding any
' geometry, and detail 130 only prepares the form and preview.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports ZenlaFen = Torvolio.CyCore.Application

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '=================================
    'Variablen fÃ¼r die ÃberprÃ¼fung, ob der Datensatz in der Datenbank gefunden wird
    '=================================


    '=================================
    'Variablen fÃ¼r die Randbedingungen
    '=================================


    '=================================
    'Variablen fÃ¼r die Punkte ist
    '=================================


    '###########################################################################################################
    '   Neue Waermebruecke / 120 - 121 - 122 - 123
    '--------------------------------------------

    Private Sub Detail_120_Setzen()
        Dim Anzahl_Materialien As Integer
        ' Slots 1 to Anzahl_Materialien hold the preset for the selector with the same index; slot
        ' 0 is not used, and the array has room for up to ten materials.
        Dim Detail_Mat(10) As IAECMaterial

        Berechungsart_Setzen(1, 0, 0, 0, 0, 0, 0)

        ' The slot order must match Detail_120_Bauen, which takes the plaster inside from selector
        ' 1, masonry from 2, plaster outside from 3, insulation from 4 and concrete from 5.
        Anzahl_Materialien = 5
        Materialauswahl_aktivieren(Anzahl_Materialien) 'Aktiviert die Materialauswahlboxen
        Materialdicke_aktivieren(Anzahl_Materialien) 'Aktiviert die Materialdickenauswahlboxen

        ' Slots 1 and 3 both look up Material_Putz, so the two plaster layers start with the same
        ' material but remain separately selectable.
        Detail_Mat(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Detail_Mat(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Detail_Mat(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Detail_Mat(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Detail_Mat(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        For Idx As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(Idx).InitMaterialSelector(Detail_Mat(Idx)) 'Bestimmt den in den Boxen angezeigten Materialnamen
        Next

        ' Three values per layer, the first lying between the other two (for example 0.3 between
        ' 0.24 and 0.6 for layer 2); Detail_120_Abmessungen later reads the resulting thicknesses
        ' back from the Dicke_Material_1 to _5 text boxes.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.2, 0.1, 0.3)
        Materialdicke_5_setzen(0.2, 0.16, 0.3, 2, 0.01)

        Vorlage_Vorschau(120)
    End Sub

    ''' <summary>
    ''' Loads Bild_120.png from PlugIns\C1Assistent under the application directory; backslashes are
    ''' swapped for the platform separator so the same path also works where '/' separates folders.
    ''' Image.FromFile throws if the file is missing.
    ''' </summary>
    Private Sub Detail_120_Vorschau()
        'Blendet das Bild in der Form ein, welches zusammenfafsst, welche Bemmasung butoetig werden, um das Element zu erstellen.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_120.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Builds the detail's corner points from the thickness boxes. x = 0 is the inner wall face,
    ''' with the wall layers running to negative x; y = 0 is the slab underside, with the wall
    ''' running down and the slab and the zone above it running up. The heated room is the quadrant
    ''' x &gt; 0, y &lt; 0.
    ''' </summary>
    Private Sub Detail_120_Abmessungen()
        Try
            Dim Abstand_Symmetrie As Double

            ' The cut-off distance is three times the total wall thickness but at least 1. With
            ' the defaults 0.01 + 0.3 + 0.015 = 0.325, times 3 is 0.975, so 1 is used; with 0.6
            ' masonry it becomes 0.625 * 3 = 1.875.
            If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
                Abstand_Symmetrie = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
            Else
                Abstand_Symmetrie = 1
            End If

            ' Point 100 is the title anchor, so the upper bound must stay 100; indices 27–29 and
            ' 38–99 are not assigned here. Wirkungslaenge uses indices 1 and 2.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)
            ' Kappenabstand cuts the masonry top back from its outer face for an insulation strip,
            ' and Sparrenabstand is the width of the zone above the slab measured from that face.
            Dim Kappenabstand As Double = 0.06
            Dim Sparrenabstand As Double = 0.3
            ' This is the height of the zone above the slab top. With insulation 0.2 and slab 0.2
            ' the top edge (points 18–21) lies at 0.2 + 0.5 = 0.7.
            Dim Dicke_Daempfung As Double = 0.3 + CSng(Dicke_Material_4.Text)


            ' Points 1–5 lie on y = 0 across the wall top: inner face, plaster/masonry joint, the
            ' 0.06 cut-back, masonry outer face and outer plaster face. A non-numeric thickness
            ' text makes CSng throw, which lands in the Catch below.
            Punkt(1) = New Vector2(0, 0)
            Punkt(2) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0)   'Putz | Mauerwerk
            Punkt(3) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Kappenabstand, 0)   'Putz | Mauerwerk
            Punkt(4) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0)   'Mauerwerk | Putz
            Punkt(5) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0)   'Putz | Aussenseite Wand

            ' Points 6–9 repeat the wall joints at the lower cut-off y = -Abstand_Symmetrie.
            Punkt(6) = New Vector2(0, 0 - Abstand_Symmetrie)
            Punkt(7) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0 - Abstand_Symmetrie)
            Punkt(8) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - Abstand_Symmetrie)
            Punkt(9) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0 - Abstand_Symmetrie)

            ' Points 10 and 11 end the 0.06 strip 0.25 below the slab underside; the masonry
            ' polygon goes around this notch and the insulation polygon fills it.
            Punkt(10) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Kappenabstand, -0.25)
            Punkt(11) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -0.25)

            ' Points 12 and 13 are the slab's underside and top at the horizontal cut-off x =
            ' Abstand_Symmetrie.
            Punkt(12) = New Vector2(0 + Abstand_Symmetrie, 0)
            Punkt(13) = New Vector2(0 + Abstand_Symmetrie, 0 + CSng(Dicke_Material_5.Text))

            ' Points 14–17 outline the concrete rising above the slab top. Point 14 is on the slab
            ' top, 0.06 short of the zone's right edge. Point 15 is its upper-left corner, 0.06
            ' below the top edge. Points 16 and 17 cut its upper-right corner with a 0.02 chamfer.
            Punkt(14) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Sparrenabstand - Kappenabstand, 0 + CSng(Dicke_Material_5.Text))
            Punkt(15) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Kappenabstand, 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung - Kappenabstand)
            Punkt(16) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Sparrenabstand - Kappenabstand - 0.02, 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung - Kappenabstand)
            Punkt(17) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Sparrenabstand - Kappenabstand, 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung - Kappenabstand - 0.02)

            ' Points 18–21 run along the top edge from the masonry outer face (x of point 4) at
            ' offsets 0, 0.06, 0.24 and 0.3.
            Punkt(18) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung)
            Punkt(19) = New Vector2(Punkt(18).x + Kappenabstand, 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung)
            Punkt(20) = New Vector2(Punkt(18).x + Sparrenabstand - Kappenabstand, 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung)
            Punkt(21) = New Vector2(Punkt(18).x + Sparrenabstand, 0 + CSng(Dicke_Material_5.Text) + Dicke_Daempfung)

            ' Points 22–25 lie on the right edge of the zone: 22 at the slab top, 23 on top of the
            ' layer of thickness d4 above the slab, and 24 and 25 span a 0.03 triangle at that
            ' corner.
            Punkt(22) = New Vector2(Punkt(18).x + Sparrenabstand, 0 + CSng(Dicke_Material_5.Text))
            Punkt(23) = New Vector2(Punkt(18).x + Sparrenabstand, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
            Punkt(24) = New Vector2(Punkt(18).x + Sparrenabstand, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + 0.03)
            Punkt(25) = New Vector2(Punkt(18).x + Sparrenabstand + 0.03, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))

            ' Point 26 closes the layer above the slab at the horizontal cut-off.
            Punkt(26) = New Vector2(0 + Abstand_Symmetrie, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))


            '   Mittelpunkte
            '----------------------------------------------
            Punkt(30) = New Vector2(Punkt(1).x, 0 - Abstand_Symmetrie / 2) 'u1
            ' With point 30 above, these are the ends of the U-value sections: 30/31 cross the
            ' wall horizontally at half the cut-off depth, and 32/33 cross the slab and the layer
            ' above it vertically at half the cut-off width.
            Punkt(31) = New Vector2(Punkt(9).x, 0 - Abstand_Symmetrie / 2) 'u2
            Punkt(32) = New Vector2(Abstand_Symmetrie / 2, Punkt(12).y) 'u3
            Punkt(33) = New Vector2(Abstand_Symmetrie / 2, Punkt(26).y) 'u4
            ' Point 34 is the middle of the heated-room quadrant, used for its label.
            Punkt(34) = New Vector2(Abstand_Symmetrie / 2, 0 - Abstand_Symmetrie / 2) 'Text "Beheizt"

            ' Points 35–37 are dimension ends: 37 is at the outer plaster face on the top-edge
            ' level, 35 is on that level at the cut-off x, and 36 is below 37 at the top of the
            ' layer above the slab.
            Punkt(35) = New Vector2(Punkt(12).x, Punkt(18).y)
            Punkt(36) = New Vector2(Punkt(9).x, Punkt(26).y)
            Punkt(37) = New Vector2(Punkt(9).x, Punkt(18).y)

            ' Point 100 places the detail title 0.3 above the zone's top-right corner.
            Punkt(100) = New Vector2(Punkt(21).x, Punkt(21).y + 0.3)

            '   Wirkungslaenge
            '----------------------------------------------
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(9), Punkt(36))
            ' Points 9 and 36 share x and lie Abstand_Symmetrie + d4 + d5 apart (1 + 0.2 + 0.2 =
            ' 1.4 with defaults). Points 37 and 35 share y and lie Abstand_Symmetrie + d1 + d2 +
            ' d3 apart (1 + 0.325 = 1.325).
            Wirkungslaenge(2) = Punkt_Abstand(Punkt(37), Punkt(35))

        Catch ex As Exception
            ' A conversion or geometry error is shown to the user. Setting Wirkungslaenge to
            ' Nothing is the signal Detail_120_Bauen checks so that it stops before building.
            MsgBox(ex.Message & "/" & ex.StackTrace)
            Wirkungslaenge = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws detail 120 into a new PsiTherm view from the points of Detail_120_Abmessungen, using
    ''' whatever material each selector currently holds.
    ''' </summary>
    Private Sub Detail_120_Bauen()
        ' Takes the item data of the chosen calculation entry, not its position; this value
        ' selects the calculation mode further down.
        Dim Berechnungsauswahl As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_120_Abmessungen()
        ' Leaves without creating a view when the geometry failed, so the form stays open for
        ' correcting the thicknesses.
        If Wirkungslaenge Is Nothing Then Exit Sub

        Dim viewZielEbene As IView
        viewZielEbene = ZenlaFen.ActiveView

        ' Erzeugt eine Peview fÃ¼r PSI-Berechnung
        ' ---------------------------------------------------------------------
        Dim Thermoview As IPsiDetailElement
        Thermoview = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(viewZielEbene, 20)
        ' If the view cannot be created, nothing is drawn and the form is not closed.
        If Not Thermoview Is Nothing Then

            ' WÃ¤rmedÃ¤mmung hinzufÃ¼gen
            ' ---------------------------------------------------------------------
            'Etage 1

            Dim Putz_0_Poly As New Poly2()
            ' Inner plaster strip over the full wall height, with material from selector 1.
            Putz_0_Poly.AddPoint(Punkt(1))
            Putz_0_Poly.AddPoint(Punkt(2))
            Putz_0_Poly.AddPoint(Punkt(7))
            Putz_0_Poly.AddPoint(Punkt(6))
            Dim Putz_0_Pointer = Auswahl_Material(1).AecMaterial
            Thermoview.CreateHeatArea(Putz_0_Poly, Putz_0_Pointer, False, eMeshDensity.Standard, False)

            Dim Mauer_Poly As New Poly2()
            ' Masonry steps around the 0.06 × 0.25 notch at its outer top corner (3-10-11),
            ' leaving that notch to the insulation region; it gets the finer mesh.
            Mauer_Poly.AddPoint(Punkt(2))
            Mauer_Poly.AddPoint(Punkt(3))
            Mauer_Poly.AddPoint(Punkt(10))
            Mauer_Poly.AddPoint(Punkt(11))
            Mauer_Poly.AddPoint(Punkt(8))
            Mauer_Poly.AddPoint(Punkt(7))
            Dim Mauer_1_Pointer = Auswahl_Material(2).AecMaterial
            Thermoview.CreateHeatArea(Mauer_Poly, Mauer_1_Pointer, False, eMeshDensity.Fein, False)

            Dim Putz_Poly As New Poly2()
            ' Outer plaster ends at y = 0, so above that level the outer face continues along the
            ' masonry line from point 4.
            Putz_Poly.AddPoint(Punkt(4))
            Putz_Poly.AddPoint(Punkt(5))
            Putz_Poly.AddPoint(Punkt(9))
            Putz_Poly.AddPoint(Punkt(8))
            Dim Putz_Pointer = Auswahl_Material(3).AecMaterial
            Thermoview.CreateHeatArea(Putz_Poly, Putz_Pointer, False, eMeshDensity.Standard, False)

            'Decke 
            '------------------------

            Dim Beton_Poly As New Poly2()
            ' Runs along the slab underside from the notch to the cut-off, back over the slab top
            ' to point 14, up and across the chamfered top (17, 16) to point 15, and down the
            ' notch line to point 3.
            Beton_Poly.AddPoint(Punkt(3))
            Beton_Poly.AddPoint(Punkt(12))
            Beton_Poly.AddPoint(Punkt(13))
            Beton_Poly.AddPoint(Punkt(14))
            Beton_Poly.AddPoint(Punkt(17))
            Beton_Poly.AddPoint(Punkt(16))
            Beton_Poly.AddPoint(Punkt(15))
            Dim Beton_Pointer = Auswahl_Material(5).AecMaterial
            Thermoview.CreateHeatArea(Beton_Poly, Beton_Pointer, False, eMeshDensity.Fein, False)

            Dim Daemmung_Poly As New Poly2()
            ' Fills the notch and the whole zone around the concrete: up the masonry line to the
            ' top edge, across to 21, down to the slab top at 22, and back along the concrete
            ' outline 14-17-16-15.
            Daemmung_Poly.AddPoint(Punkt(10))
            Daemmung_Poly.AddPoint(Punkt(11))
            Daemmung_Poly.AddPoint(Punkt(18))
            Daemmung_Poly.AddPoint(Punkt(21))
            Daemmung_Poly.AddPoint(Punkt(22))
            Daemmung_Poly.AddPoint(Punkt(14))
            Daemmung_Poly.AddPoint(Punkt(17))
            Daemmung_Poly.AddPoint(Punkt(16))
            Daemmung_Poly.AddPoint(Punkt(15))
            Dim Daemmung_Pointer = Auswahl_Material(4).AecMaterial
            Thermoview.CreateHeatArea(Daemmung_Poly, Daemmung_Pointer, False, eMeshDensity.Mittel, False)

            Dim HolzDaemmungsplatte_Poly As New Poly2()
            ' Layer of thickness d4 on the slab top from the zone's right edge to the cut-off; it
            ' also takes selector 4's material.
            HolzDaemmungsplatte_Poly.AddPoint(Punkt(22))
            HolzDaemmungsplatte_Poly.AddPoint(Punkt(23))
            HolzDaemmungsplatte_Poly.AddPoint(Punkt(26))
            HolzDaemmungsplatte_Poly.AddPoint(Punkt(13))
            Dim HolzDaemmungsplatte_Pointer = Auswahl_Material(4).AecMaterial
            Thermoview.CreateHeatArea(HolzDaemmungsplatte_Poly, HolzDaemmungsplatte_Pointer, False, eMeshDensity.Mittel, False)

            Dim Sparren_Poly As New Poly2()
            ' The 0.03 triangle where the zone's right edge meets the layer above the slab, again
            ' with selector 4's material.
            Sparren_Poly.AddPoint(Punkt(23))
            Sparren_Poly.AddPoint(Punkt(24))
            Sparren_Poly.AddPoint(Punkt(25))
            Dim Sparren_Poly_Pointer = Auswahl_Material(4).AecMaterial
            Thermoview.CreateHeatArea(Sparren_Poly, Sparren_Poly_Pointer, False, eMeshDensity.Mittel, False)

            'Randbedingungen
            '----------------------------------------------
            '----------------------------------------------
            Dim Aussenseite_Poly As New Poly2()
            ' Outside face: up the outer plaster, across the plaster's top edge to point 4, then
            ' up the masonry line to the top corner 18.
            Aussenseite_Poly.AddPoint(Punkt(9))
            Aussenseite_Poly.AddPoint(Punkt(5))
            Aussenseite_Poly.AddPoint(Punkt(4))
            Aussenseite_Poly.AddPoint(Punkt(18))
            Thermoview.CreateHeatBoundary(BoundaryType.outside,
                                            Aussenseite_Poly,
                                            RB_Aussen_1_Farbe,
                                            RB_Aussen_1_Text,
                                            RB_Aussen_1_Psi_Temp,
                                            RB_Aussen_1_Psi_Rs,
                                            RB_Aussen_1_f_Temp,
                                            RB_Aussen_1_f_Rs)

            Dim Aussenseite_2_Poly As New Poly2()
            ' Continues along the top edge, down the zone's right side, across the triangle (24 to
            ' 25) and along the layer top to the cut-off; both outside segments use the
            ' RB_Aussen_1 values.
            Aussenseite_2_Poly.AddPoint(Punkt(18))
            Aussenseite_2_Poly.AddPoint(Punkt(21))
            Aussenseite_2_Poly.AddPoint(Punkt(24))
            Aussenseite_2_Poly.AddPoint(Punkt(25))
            Aussenseite_2_Poly.AddPoint(Punkt(26))
            Thermoview.CreateHeatBoundary(BoundaryType.outside,
                                                Aussenseite_2_Poly,
                                                RB_Aussen_1_Farbe,
                                                RB_Aussen_1_Text,
                                                RB_Aussen_1_Psi_Temp,
                                                RB_Aussen_1_Psi_Rs,
                                                RB_Aussen_1_f_Temp,
                                                RB_Aussen_1_f_Rs)

            Dim Innenseite_Poly As New Poly2()
            ' The ceiling underside uses the Innen_1 conditions and the wall face uses Innen_2.
            Innenseite_Poly.AddPoint(Punkt(12))
            Innenseite_Poly.AddPoint(Punkt(1))
            Thermoview.CreateHeatBoundary(BoundaryType.inside,
                                                Innenseite_Poly,
                                                RB_Innen_1_Farbe,
                                                RB_Innen_1_Text,
                                                RB_Innen_1_Psi_Temp,
                                                RB_Innen_1_Psi_Rs,
                                                RB_Innen_1_f_Temp,
                                                RB_Innen_1_f_Rs)

            Dim Innenseite2_Poly As New Poly2()
            ' Wall inner face from the corner down to the lower cut-off; the two inside segments
            ' meet at point 1.
            Innenseite2_Poly.AddPoint(Punkt(1))
            Innenseite2_Poly.AddPoint(Punkt(6))
            Thermoview.CreateHeatBoundary(BoundaryType.inside,
                                                Innenseite2_Poly,
                                                RB_Innen_2_Farbe,
                                                RB_Innen_2_Text,
                                                RB_Innen_2_Psi_Temp,
                                                RB_Innen_2_Psi_Rs,
                                                RB_Innen_2_f_Temp,
                                                RB_Innen_2_f_Rs)
            'Wirkungslaenge
            '----------------------------------------------
            Thermoview.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1)
            ' U1 crosses the wall and is given the vertical length Wirkungslaenge(1); U2 crosses
            ' slab and layer and is given the horizontal length Wirkungslaenge(2).
            Thermoview.CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 1)
            '----------------------------------------------

            '----------------------------------------------
            'Berechnungsart
            Select Case Berechnungsauswahl
                ' Item data 0 and 1 both give GesamtEnergieFlussnorm and 2 gives
                ' Psi_Berechnung_oberflaechentemp_min; any other value leaves CalculationType as
                ' the new view set it.
                Case 0, 1
                    Thermoview.CalculationType = eCalculationType.GesamtEnergieFlussnorm
                Case 2
                    Thermoview.CalculationType = eCalculationType.Psi_Berechnung_oberflaechentemp_min
            End Select
            'Massketten--------------------------------------------
            Masskette_einfuegen(Thermoview, Punkt(37), Punkt(35), -0.2, "AD")
            ' Together with the chain above, these dimension the same point pairs that produced
            ' Wirkungslaenge(2) and Wirkungslaenge(1), so the drawn sizes match the section
            ' lengths.
            Masskette_einfuegen(Thermoview, Punkt(9), Punkt(36), -0.2, "AAW")

            ' Labels the heated room at point 34 and centres the detail title at point 100.
            Text_einfuegen(Thermoview, Punkt(34), My.Resources.Text_Beheizt)
            Text_einfuegen(Thermoview, Punkt(100), My.Resources.Name_Auswahl_120, HAlignment.Center)

            '----------------------------------------------
            'Ãbergebe Dammung
            Daemmung_einfuegen(Thermoview, Punkt(10), Punkt(19), Punkt(11))
            ' Daemmung_einfuegen is called once per insulated zone with three of its points: the
            ' strip left of the concrete (10, 19, 11), the band above it (19, 20, 15), the strip
            ' to its right (21, 22, 20) and the layer on the slab (22, 13, 23).
            Daemmung_einfuegen(Thermoview, Punkt(19), Punkt(20), Punkt(15))
            Daemmung_einfuegen(Thermoview, Punkt(21), Punkt(22), Punkt(20))
            Daemmung_einfuegen(Thermoview, Punkt(22), Punkt(13), Punkt(23))
            '----------------------------------------------

            ' Zeichne die Ansicht an den alten Bereich, so daÃ alles neue zu sehen ist
            Thermoview.ZoomAll()
            ' Aktiviere in der Brivelin-Application fÃ¼r die GUI die View, sonst ist das neue Fenster versteckt
            ZenlaFen.OnMdiChildActivate(Thermoview.ParentView)
            ' Nach Erzeugung der ThermoView ist der Form ÃberflÃ¼ssig

            Me.Close()
        End If
    End Sub

    '~~~~~

    Private Sub Detail_121_Setzen()
        ' Unlike detail 120, no selectors, thicknesses or calculation options are set here; only
        ' the preview number is passed on.
        Vorlage_Vorschau(121)
    End Sub

    ''' <summary>
    ''' Loads Bild_121.png in the same way as Detail_120_Vorschau; a missing file makes
    ''' Image.FromFile throw.
    ''' </summary>
    Private Sub Detail_121_Vorschau()
        'Blendet das Bild in der Form ein, welches zusammenfafsst, welche Bemmasung butoetig werden, um das Element zu erstellen.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_121.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes nothing, so Detail_121_Bauen gets no points and no failure signal.
    ''' </summary>
    Private Sub Detail_121_Abmessungen()
    End Sub

    ''' <summary>
    ''' Creates a PsiTherm view without heat areas, boundaries or sections, zooms and activates it,
    ''' and closes the form only if the view was created.
    ''' </summary>
    Private Sub Detail_121_Bauen()
        Dim Berechnungsauswahl As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_121_Abmessungen()
        Dim viewZielEbene As IView
        viewZielEbene = ZenlaFen.ActiveView

        ' Erzeugt eine Peview fÃ¼r PSI-Berechnung
        ' ---------------------------------------------------------------------
        Dim Thermoview As IPsiDetailElement
        Thermoview = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(viewZielEbene, 20)
        If Not Thermoview Is Nothing Then

            ' Zeichne die Ansicht an den alten Bereich, so daÃ alles neue zu sehen ist
            Thermoview.ZoomAll()
            ' Aktiviere in der Brivelin-Application fÃ¼r die GUI die View, sonst ist das neue Fenster versteckt
            ZenlaFen.OnMdiChildActivate(Thermoview.ParentView)
            ' Nach Erzeugung der ThermoView ist der Form ÃberflÃ¼ssig

            Me.Close()
        End If
    End Sub

    '~~~~~

    Private Sub Detail_122_Setzen()
        ' As for detail 121, only the preview number is passed on.
        Vorlage_Vorschau(122)
    End Sub

    ''' <summary>
    ''' Loads Bild_122.png the same way as the other preview methods.
    ''' </summary>
    Private Sub Detail_122_Vorschau()
        'Blendet das Bild in der Form ein, welches zusammenfafsst, welche Bemmasung butoetig werden, um das Element zu erstellen.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_122.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes nothing before Detail_122_Bauen runs.
    ''' </summary>
    Private Sub Detail_122_Abmessungen()
    End Sub

    ''' <summary>
    ''' Same sequence as Detail_121_Bauen: an empty view is created, zoomed and activated, and the
    ''' form closes only if creation succeeded.
    ''' </summary>
    Private Sub Detail_122_Bauen()
        Dim Berechnungsauswahl As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_122_Abmessungen()
        Dim viewZielEbene As IView
        viewZielEbene = ZenlaFen.ActiveView

        ' Erzeugt eine Peview fÃ¼r PSI-Berechnung
        ' ---------------------------------------------------------------------
        Dim Thermoview As IPsiDetailElement
        Thermoview = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(viewZielEbene, 20)
        If Not Thermoview Is Nothing Then

            ' Zeichne die Ansicht an den alten Bereich, so daÃ alles neue zu sehen ist
            Thermoview.ZoomAll()
            ' Aktiviere in der Brivelin-Application fÃ¼r die GUI die View, sonst ist das neue Fenster versteckt
            ZenlaFen.OnMdiChildActivate(Thermoview.ParentView)
            ' Nach Erzeugung der ThermoView ist der Form ÃberflÃ¼ssig
            Me.Close()
        End If
    End Sub

    '~~~~~

    Private Sub Detail_123_Setzen()
        ' As for details 121 and 122, only the preview number is passed on.
        Vorlage_Vorschau(123)
    End Sub

    ''' <summary>
    ''' Loads Bild_123.png the same way as the other preview methods.
    ''' </summary>
    Private Sub Detail_123_Vorschau()
        'Blendet das Bild in der Form ein, welches zusammenfafsst, welche Bemmasung butoetig werden, um das Element zu erstellen.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_123.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes nothing before Detail_123_Bauen runs.
    ''' </summary>
    Private Sub Detail_123_Abmessungen()
    End Sub

    ''' <summary>
    ''' Same sequence as Detail_121_Bauen, producing an empty view for detail 123.
    ''' </summary>
    Private Sub Detail_123_Bauen()
        Dim Berechnungsauswahl As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_123_Abmessungen()
        Dim viewZielEbene As IView
        viewZielEbene = ZenlaFen.ActiveView

        ' Erzeugt eine Peview fÃ¼r PSI-Berechnung
        ' ---------------------------------------------------------------------
        Dim Thermoview As IPsiDetailElement
        Thermoview = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(viewZielEbene, 20)
        If Not Thermoview Is Nothing Then

            ' Zeichne die Ansicht an den alten Bereich, so daÃ alles neue zu sehen ist
            Thermoview.ZoomAll()
            ' Aktiviere in der Brivelin-Application fÃ¼r die GUI die View, sonst ist das neue Fenster versteckt
            ZenlaFen.OnMdiChildActivate(Thermoview.ParentView)
            ' Nach Erzeugung der ThermoView ist der Form ÃberflÃ¼ssig
            Me.Close()
        End If
    End Sub

    '###########################################################################################################
    '   Dach ohne mDU 130
    '-----------------------

    Private Sub Detail_130_Setzen()
        Dim Anzahl_Materialien As Integer
        Dim Detail_Mat(10) As IAECMaterial

        Berechungsart_Setzen(1, 0, 0, 0, 0, 0, 0)

        ' Eight slots: the first four match detail 120, Material_Holzwerkstoffplatte,
        ' Material_Gipskarton and Material_Holz take slots 5–7, and Material_Stahlbeton moves from
        ' slot 5 to slot 8.
        Anzahl_Materialien = 8
        Materialauswahl_aktivieren(Anzahl_Materialien) 'Aktiviert die Materialauswahlboxen
        Materialdicke_aktivieren(Anzahl_Materialien) 'Aktiviert die Materialdickenauswahlboxen

        Detail_Mat(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Detail_Mat(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Detail_Mat(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Detail_Mat(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Detail_Mat(5) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Detail_Mat(6) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Detail_Mat(7) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Detail_Mat(8) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        For Idx As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(Idx).InitMaterialSelector(Detail_Mat(Idx)) 'Bestimmt den in den Boxen angezeigten Materialnamen
        Next

        ' Layers 1–3 get the same values as in detail 120, layer 4 differs only in its second
        ' value (0.18 instead of 0.1), layers 5 and 6 share one setting, and layers 7 and 8 get
        ' 0.0 for all three values.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.2, 0.18, 0.3)
        Materialdicke_5_setzen(0.015, 0.01, 0.03, 4, 0.005)
        Materialdicke_6_setzen(0.015, 0.01, 0.03, 4, 0.005)
        Materialdicke_7_setzen(0.0, 0.0, 0.0)
        Materialdicke_8_setzen(0.0, 0.0, 0.0)

        Vorlage_Vorschau(130)
    End Sub

    ''' <summary>
    ''' Loads Bild_130.png the same way as the other preview methods.
    ''' </summary>
    Private Sub Detail_130_Vorschau()
        'Blendet das Bild in der Form ein, welches zusammenfafsst, welche Bemmasung butoetig werden, um das Element zu erstellen.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_130.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
End Class
