' Builds one thermal-bridge detail for the form: it computes the corner coordinates of the detail
' and then turns them into heat areas, boundary conditions, U-value sections, dimension chains and
' labels in a PsiTherm view. Detail_119031_Abmessungen fills the form-level arrays Punkt and
' Wirkungslaenge from the thickness text boxes. Detail_119031_Bauen must call it before reading
' any point, because every polygon it creates is built from those shared array slots.
' Punkt_XWert_Winkel supplies the sloped points of the detail. Randbedingung_setzen maps a
' boundary kind to fixed colour, label and climate values. Vorschaubild_laden shows a preview
' image.
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm

Imports System.io
Imports System.Math
Imports Torvolio.CyGUI.Controls
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Computes every coordinate of the detail into Punkt, in the form's layer units, with x = 0 as
    ''' the inner face and x decreasing outward through insulation, wall, screed and top concrete.
    ''' It then stores the two effective lengths in Wirkungslaenge. The text is parsed with CSng and
    ''' widened to Double, so values carry single precision. Text that is not a number throws here;
    ''' the Try in Detail_119031_Bauen catches it.
    ''' </summary>
    Private Sub Detail_119031_Abmessungen()

        ''Angaben

        Dim Daemmung As Double = CSng(Dicke_Material_1.Text)
        ' Only the first four thicknesses set the size of the model; Dach and Verbund set the
        ' heights of the horizontal bands drawn above y = Daemmung.
        Dim Wand As Double = CSng(Dicke_Material_2.Text)
        Dim Estrich As Double = CSng(Dicke_Material_3.Text)
        Dim Aufbeton As Double = CSng(Dicke_Material_4.Text)
        Dim Dach As Double = CSng(Dicke_Material_5.Text)
        Dim Verbund As Double = CSng(Dicke_Material_6.Text)


        ' Verbund_IW + Verbund_AW always equals Wand. The points that use both of them (71, 72,
        ' 85, 88, 90, 93) therefore land at x = -Daemmung, the outer face of the insulation.
        Dim Verbund_AW As Double = 0.03          'Ausführung Außenwand über Bodenplatte entspr. Plan '30.6.2017 3cm
        Dim Verbund_IW As Double = Wand - Verbund_AW
        ' This fixed 0.4 m lifts the top edge of the wall, screed and top-concrete strips (points
        ' 20–33, 82, 83, 87, 88) to Daemmung + Dach + 0.4.
        Dim Aufbeton_vor_AW As Double = 0.4      'Ausführung Aufbeton vor Außenwand für Berechnungszwecke (großer Holzklotz zum Kippen) EnEV
        Dim Aufbeton_vor_IW As Double = 0.05
        ' The 0.05 and 0.03 widths split the band between y = Daemmung and Daemmung + Dach into
        ' three rectangles: 65–68, then 60–63, then 50–53 running out to Laenge.
        Dim Daemmebene_Estrich As Double = 0.03  'Lage Dämmung in Bodenplatte
        Dim Daemmebene_Aufbeton As Double = 0.03 'Lage Dämmung in Bodenplatte
        ' Slope in degrees of the top edge of the soil wedge from point 72 to point 73. It is
        ' passed to Punkt_XWert_Winkel.
        Dim Winkel As Double = 2


        '-------------------------------------------------------------------------------

        'Bodenplatte / Erdreich Abmessungen

        Dim Laenge As Double
        ' The model extends three times the summed layer thickness, but never less than 1 m.
        ' Example: 0.1 + 0.2 + 0.05 + 0.15 = 0.5 gives 1.5. A sum of 0.3 gives 0.9, so Laenge
        ' becomes 1.
        If (Daemmung + Wand + Estrich + Aufbeton) * 3 > 1 Then
            Laenge = (Daemmung + Wand + Estrich + Aufbeton) * 3 'EnEV > 1m
        Else
            Laenge = 1
        End If

        ' ReDim without Preserve discards the points of any earlier build and allows indices 0 to
        ' 300; only the named slots are filled. Wirkungslaenge gets slots 0 to 2, and only 1 and 2
        ' are assigned.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Points 0–5 outline the L-shaped inner region: along y = 0 to Laenge, up by Daemmung,
        ' left to -Daemmung, then down to -Laenge.
        Punkt(0) = New Vector2(0, 0)
        Punkt(1) = New Vector2(0 + Laenge, 0)
        Punkt(2) = New Vector2(0 + Laenge, 0 + Daemmung)
        Punkt(3) = New Vector2(0 - Daemmung, 0 + Daemmung)
        Punkt(4) = New Vector2(0 - Daemmung, 0 - Laenge)
        Punkt(5) = New Vector2(0, 0 - Laenge)

        'Mauerwerk

        Punkt(10) = New Vector2(0 - Daemmung, 0 + Daemmung)
        ' Points 10–13 form the wall strip, between x = -Daemmung and -Daemmung - Wand, reaching
        ' down to -Laenge.
        Punkt(11) = New Vector2(0 - Daemmung - Wand, 0 + Daemmung)
        Punkt(12) = New Vector2(0 - Daemmung - Wand, 0 - Laenge)
        Punkt(13) = New Vector2(0 - Daemmung, 0 - Laenge)

        'Betonplatte

        Punkt(20) = New Vector2(0 - Daemmung - Wand, 0 + Daemmung + Dach + Aufbeton_vor_AW)  '30.6.2017 Neu für EnEVnet
        ' Points 20–23 and 30–33 are the next two vertical strips outward, with widths Estrich and
        ' Aufbeton. Their top edge is the raised height set by Aufbeton_vor_AW.
        Punkt(21) = New Vector2(0 - Daemmung - Wand - Estrich, 0 + Daemmung + Dach + Aufbeton_vor_AW)
        Punkt(22) = New Vector2(0 - Daemmung - Wand - Estrich, 0 - Laenge)
        Punkt(23) = New Vector2(0 - Daemmung - Wand, 0 - Laenge)

        'Dämmung

        Punkt(30) = New Vector2(0 - Daemmung - Wand - Estrich, 0 + Daemmung + Dach + Aufbeton_vor_AW)
        Punkt(31) = New Vector2(0 - Daemmung - Wand - Estrich - Aufbeton, 0 + Daemmung + Dach + Aufbeton_vor_AW)
        Punkt(32) = New Vector2(0 - Daemmung - Wand - Estrich - Aufbeton, 0 - Laenge)
        Punkt(33) = New Vector2(0 - Daemmung - Wand - Estrich, 0 - Laenge)

        'Erdreich - Materialfeld links
        Punkt(50) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW + Daemmebene_Estrich, 0 + Daemmung)
        ' Points 50–53 span from 0.08 m right of the wall's outer face to x = Laenge, with a
        ' height of Dach above y = Daemmung.
        Punkt(51) = New Vector2(0 + Laenge, 0 + Daemmung)
        Punkt(52) = New Vector2(0 + Laenge, 0 + Daemmung + Dach)
        Punkt(53) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW + Daemmebene_Estrich, 0 + Daemmung + Dach)

        'Verbund 

        Punkt(60) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW + Daemmebene_Estrich, 0 + Daemmung)
        Punkt(61) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW, 0 + Daemmung)
        Punkt(62) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW, 0 + Daemmung + Dach)
        Punkt(63) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW + Daemmebene_Estrich, 0 + Daemmung + Dach)

        'Aufbeton_vor_IW

        Punkt(65) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW, 0 + Daemmung)
        Punkt(66) = New Vector2(0 - Daemmung - Wand, 0 + Daemmung)
        Punkt(67) = New Vector2(0 - Daemmung - Wand, 0 + Daemmung + Dach)
        Punkt(68) = New Vector2(0 - Daemmung - Wand + Aufbeton_vor_IW, 0 + Daemmung + Dach)

        'Erdreich

        'Punkt 70 Materialfeld links unten
        'Punkt 71 Anschluß in Materialfeld rechts unten
        'Punkt 72 Anschluß in Materialfeld rechts oben
        'Punkt 73 __/ Winkel
        'Punkt 74 Text

        Punkt(70) = New Vector2(0 + Laenge, 0 + Daemmung + Dach)                                       'Materialfeld links
        ' With Verbund_IW + Verbund_AW = Wand these reduce to x = -Daemmung. The wedge 70–73
        ' therefore begins at the insulation face and rises by Verbund from y = Daemmung + Dach.
        Punkt(71) = New Vector2(0 - Daemmung - Wand + Verbund_IW + Verbund_AW, 0 + Daemmung + Dach)   'Anschluß in Materialfeld rechts unten
        Punkt(72) = New Vector2(0 - Daemmung - Wand + Verbund_IW + Verbund_AW, 0 + Daemmung + Dach + Verbund)   'Anschluß in Materialfeld rechts 
        ' LaengeX = Laenge - (-Daemmung) = Laenge + Daemmung. Example: Laenge 1.5 and Daemmung 0.1
        ' give 1.6; tan 2° ≈ 0.0349 adds ≈ 0.056 to the y of point 72, at x = 1.5.
        Punkt(73) = Punkt_XWert_Winkel(Winkel, Punkt(70).X - Punkt(72).X, Punkt(72))                     '__/ Winkel
        ' Point 74 is the midpoint of that slope. With the same numbers, x = -0.1 + 0.8 = 0.7 and
        ' the rise is ≈ 0.028. It also fixes the right U-value cut at 202–203.
        Punkt(74) = Punkt_XWert_Winkel(Winkel, ((Punkt(70).X - Punkt(72).X) / 2), Punkt(72))             'Text

        'Verbund 80-83

        Punkt(80) = New Vector2(0 - Daemmung - Wand + Verbund_IW, 0 + Daemmung + Dach)
        ' Points 80–83 and 85–88 split the 0.4 m high band above Dach into a Verbund_IW wide part
        ' and a 0.03 m part. Both parts end at x = -Daemmung.
        Punkt(81) = New Vector2(0 - Daemmung - Wand, 0 + Daemmung + Dach)
        Punkt(82) = New Vector2(0 - Daemmung - Wand, 0 + Daemmung + Dach + Aufbeton_vor_AW)
        Punkt(83) = New Vector2(0 - Daemmung - Wand + Verbund_IW, 0 + Daemmung + Dach + Aufbeton_vor_AW)                '30.6.2017

        'Estrich_vor_IW

        Punkt(85) = New Vector2(0 - Daemmung - Wand + Verbund_IW + Verbund_AW, 0 + Daemmung + Dach)
        Punkt(86) = New Vector2(0 - Daemmung - Wand + Verbund_IW, 0 + Daemmung + Dach)
        Punkt(87) = New Vector2(0 - Daemmung - Wand + Verbund_IW, 0 + Daemmung + Dach + Aufbeton_vor_AW)
        Punkt(88) = New Vector2(0 - Daemmung - Wand + Verbund_IW + Verbund_AW, 0 + Daemmung + Dach + Aufbeton_vor_AW)


        'Zementestrich zweigeteilt 90-93 (wegen Klotz)

        Punkt(90) = Punkt(88)
        ' Points 90–93 are a 0.03 m strip lying on top of the raised edge. It runs from the
        ' insulation face (point 88) to the outer screed face (point 21).
        Punkt(91) = Punkt(21)
        Punkt(92) = New Vector2(0 - Daemmung - Wand - Estrich, 0 + Daemmung + Dach + Aufbeton_vor_AW + Daemmebene_Aufbeton)
        Punkt(93) = New Vector2(0 - Daemmung - Wand + Verbund_IW + Verbund_AW, 0 + Daemmung + Dach + Aufbeton_vor_AW + Daemmebene_Aufbeton)

        'U-Wert-Abschnitt

        Punkt(200) = New Vector2(0, 0 - Laenge / 2)
        Punkt(201) = New Vector2(0 - Daemmung - Wand - Estrich - Aufbeton, 0 - Laenge / 2)

        ' The right U-value cut is vertical at the slope's midpoint. It runs from y = 0 up to the
        ' sloped soil edge.
        Punkt(202) = New Vector2(Punkt(74).X, 0)
        Punkt(203) = New Vector2(Punkt(74).X, Punkt(74).Y)

        'Text

        Punkt(210) = New Vector2(Laenge / 2, 0 - Laenge / 2)

        ' The detail's title is placed 0.5 above the top-left corner, centred between the outer
        ' face (point 31) and the right end (point 70).
        Punkt(212) = New Vector2((Punkt(31).X + Punkt(70).X) / 2, Punkt(31).Y + 0.5)   '30.6.2017 EnEVnet


        '-------------------------------------------------------------------------
        'Masskette
        '-------------------------------------------------------------------------

        Punkt(220) = New Vector2(Punkt(32).X, Punkt(32).Y)
        ' The first chain is vertical along x of point 31. It runs from the bottom of the model (y
        ' = -Laenge) up to the slope-midpoint height.
        Punkt(221) = New Vector2(Punkt(31).X, Punkt(74).Y)
        Punkt(222) = New Vector2(Punkt(31).X, Punkt(31).Y)
        ' The second chain is horizontal along the raised top edge. It runs from the outer face to
        ' x of point 73, which is Laenge.
        Punkt(223) = New Vector2(Punkt(73).X, Punkt(31).Y)

    
        'Fahnen

        Punkt(240) = New Vector2(Punkt(0).X - Daemmung / 2, 0 - Laenge / 2 + 1 / 10)
        Punkt(241) = New Vector2(Punkt(0).X + 1 / 8, 0 - Laenge / 2 + 1 / 10)

        Punkt(242) = New Vector2(Punkt(0).X - Daemmung - Wand / 2, 0 - Laenge / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).X + 1 / 8, 0 - Laenge / 2 + 0.18)

        Punkt(244) = New Vector2(Punkt(0).X - Daemmung - Wand - Estrich / 2, 0 - Laenge / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).X + 1 / 8, 0 - Laenge / 2 + 0.26)

        Punkt(246) = New Vector2(Punkt(0).X - Daemmung - Wand - Estrich - Aufbeton / 2, 0 - Laenge / 2 + 0.34)
        Punkt(247) = New Vector2(Punkt(0).X + 1 / 8, 0 - Laenge / 2 + 0.34)

       
        'Innenluft

        Punkt(248) = New Vector2(Laenge / 2 + 1 / 10, Punkt(1).Y + Daemmung + Dach / 2)
        Punkt(249) = New Vector2(Laenge / 2 + 1 / 10, Punkt(1).Y - 1 / 5)

        'Scheinbare Unterkante

        Punkt(250) = New Vector2(Laenge / 2 + 0.18, Punkt(1).Y + Daemmung + Dach + Verbund / 2)
        Punkt(251) = New Vector2(Laenge / 2 + 0.18, Punkt(1).Y - 1 / 5)


        'Wirkungslänge Wandbildung
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

    ''' <summary>
    ''' Builds the detail in a new PsiTherm view: geometry first, then materials and heat areas,
    ''' boundaries, U-value sections, calculation type, annotations, and finally zoom and
    ''' activation. The form closes only when every step succeeds. Any exception, including bad
    ''' thickness text, is shown in a message box and leaves the form open.
    ''' </summary>
    Private Sub Detail_119031_Bauen()

        ' Detail_119031_Abmessungen must run before any Punkt slot is read below, because it
        ' re-creates the arrays.
        Try
            'Angaben
            Dim iBerechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            'Abmessungen
            Detail_119031_Abmessungen()

            'Aktive Torvolio-Fläche
            Dim aktiveView As IView = CyCore.Application.ActiveView
            Dim iDetail As IPsiDetailElement

            ' If no view is created, the sub returns without closing the form and without a
            ' message.
            iDetail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(aktiveView, 20)
            If iDetail Is Nothing Then Exit Sub

            ' Übergabe der Materialien
            Dim Estrich_Verbund As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' The selections are read by fixed index: slot 0 is insulation and slots 1–6 are the
            ' other layers. The visible names of the locals do not match the areas they are later
            ' assigned to.
            Dim Ziegel As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Estrich As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Aufbeton As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Estrich_vor_IW As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Aufbeton_vor_IW As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Daemmung As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' The materials from Auswahl_Material_unsichtbar are used for the thin strips 60–63,
            ' 85–88 and 90–93.
            Dim unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Estrich_vor_IW_U As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Aufbeton_vor_IW_U As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            'Gebäude Bodenplatte/Erdreich

            Dim meshellipticBridge As New Poly2

            ' The points are added in the outline order computed in Detail_119031_Abmessungen, so
            ' each polygon is traversed around its edge, not across it.
            meshellipticBridge.AddPoint(Punkt(0))
            meshellipticBridge.AddPoint(Punkt(1))
            meshellipticBridge.AddPoint(Punkt(2))
            meshellipticBridge.AddPoint(Punkt(3))
            meshellipticBridge.AddPoint(Punkt(4))
            meshellipticBridge.AddPoint(Punkt(5))

            iDetail.CreateHeatArea(meshellipticBridge, Estrich_Verbund, False, eMeshDensity.Coarse, False)


            ' ' Mauerwerk
            Dim Fuellelement As New Poly2

            Fuellelement.AddPoint(Punkt(10))
            Fuellelement.AddPoint(Punkt(11))
            Fuellelement.AddPoint(Punkt(12))
            Fuellelement.AddPoint(Punkt(13))

            ' The thin or critical strips get Dense or Medium meshes; the large regions get
            ' Coarse.
            iDetail.CreateHeatArea(Fuellelement, Ziegel, False, eMeshDensity.Dense, False)


            Dim Fuellelement2 As New Poly2

            Fuellelement2.AddPoint(Punkt(20))
            Fuellelement2.AddPoint(Punkt(21))
            Fuellelement2.AddPoint(Punkt(22))
            Fuellelement2.AddPoint(Punkt(23))

            iDetail.CreateHeatArea(Fuellelement2, Estrich, False, eMeshDensity.Dense, False)

            ' Receives the bottom corners and the top-right corner of the screed strip just
            ' created. The four-point calls below pass both pairs of opposite corners of their
            ' strip.
            Daemmung_einfuegen(iDetail, Punkt(23), Punkt(20), Punkt(22))


            'Betonplatte

            Dim Fuellelement3 As New Poly2

            Fuellelement3.AddPoint(Punkt(30))
            Fuellelement3.AddPoint(Punkt(31))
            Fuellelement3.AddPoint(Punkt(32))
            Fuellelement3.AddPoint(Punkt(33))

            iDetail.CreateHeatArea(Fuellelement3, Aufbeton, False, eMeshDensity.Coarse, False)

            'Erdreich - Materialfeld links
            Dim U_Wert As New Poly2
            U_Wert.AddPoint(Punkt(50))
            U_Wert.AddPoint(Punkt(51))
            U_Wert.AddPoint(Punkt(52))
            U_Wert.AddPoint(Punkt(53))

            iDetail.CreateHeatArea(U_Wert, Estrich_vor_IW, False, eMeshDensity.Dense, False)


            'Verbund

            Dim mesh_elliBridge1 As New Poly2

            mesh_elliBridge1.AddPoint(Punkt(60))
            mesh_elliBridge1.AddPoint(Punkt(61))
            mesh_elliBridge1.AddPoint(Punkt(62))
            mesh_elliBridge1.AddPoint(Punkt(63))

            iDetail.CreateHeatArea(mesh_elliBridge1, Aufbeton_vor_IW_U, False, eMeshDensity.Medium, False)

            Daemmung_einfuegen(iDetail, Punkt(60), Punkt(63), Punkt(61), Punkt(62))


            'Aufbeton_vor_IW

            Dim mesh_elliBridge2 As New Poly2

            mesh_elliBridge2.AddPoint(Punkt(65))
            mesh_elliBridge2.AddPoint(Punkt(66))
            mesh_elliBridge2.AddPoint(Punkt(67))
            mesh_elliBridge2.AddPoint(Punkt(68))

            iDetail.CreateHeatArea(mesh_elliBridge2, Ziegel, False, eMeshDensity.Medium, False)

            ' Erdreich
            Dim Erdreich As New Poly2

            Erdreich.AddPoint(Punkt(70))
            Erdreich.AddPoint(Punkt(71))
            Erdreich.AddPoint(Punkt(72))
            Erdreich.AddPoint(Punkt(73))

            ' This area is the sloped wedge 70–71–72–73; its top edge rises at the angle Winkel.
            iDetail.CreateHeatArea(Erdreich, Aufbeton_vor_IW, False, eMeshDensity.Dense, False)

            Daemmung_einfuegen(iDetail, Punkt(71), Punkt(70), Punkt(72), Punkt(73))

            'Verbund 80-83

            Dim Fuellverbund As New Poly2

            Fuellverbund.AddPoint(Punkt(80))
            Fuellverbund.AddPoint(Punkt(81))
            Fuellverbund.AddPoint(Punkt(82))
            Fuellverbund.AddPoint(Punkt(83))

            iDetail.CreateHeatArea(Fuellverbund, Ziegel, False, eMeshDensity.Medium, False)

            'Aufbeton_vor_IW 85-88

            Dim mesh_ellipticBridge1 As New Poly2

            mesh_ellipticBridge1.AddPoint(Punkt(85))
            mesh_ellipticBridge1.AddPoint(Punkt(86))
            mesh_ellipticBridge1.AddPoint(Punkt(87))
            mesh_ellipticBridge1.AddPoint(Punkt(88))

            iDetail.CreateHeatArea(mesh_ellipticBridge1, Aufbeton_vor_IW_U, False, eMeshDensity.Medium, False)

            Daemmung_einfuegen(iDetail, Punkt(85), Punkt(88), Punkt(86), Punkt(87))

            'Zementestrich Temp.

            Dim Fuellelement4 As New Poly2

            Fuellelement4.AddPoint(Punkt(90))
            Fuellelement4.AddPoint(Punkt(91))
            Fuellelement4.AddPoint(Punkt(92))
            Fuellelement4.AddPoint(Punkt(93))

            iDetail.CreateHeatArea(Fuellelement4, Estrich_vor_IW_U, False, eMeshDensity.Coarse, False)

            'Randbedingungen

            'Außenbereich links

            Dim Ausenluft1 As New Poly2

            ' The outer boundary runs up the outer face (32 to 31), across the raised top (30) and
            ' on to 92. It continues from 92 in Ausenluft2 along the top strip and the soil slope
            ' to 73, so the two polylines meet at point 92.
            Ausenluft1.AddPoint(Punkt(32))
            Ausenluft1.AddPoint(Punkt(31))
            Ausenluft1.AddPoint(Punkt(30))
            Ausenluft1.AddPoint(Punkt(92))

            iDetail.CreateHeatBoundary(BoundaryType.outside, Ausenluft1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Außenluft rechts

            Dim Ausenluft2 As New Poly2

            Ausenluft2.AddPoint(Punkt(92))
            Ausenluft2.AddPoint(Punkt(93))
            Ausenluft2.AddPoint(Punkt(72))
            Ausenluft2.AddPoint(Punkt(73))

            iDetail.CreateHeatBoundary(BoundaryType.outside, Ausenluft2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            'Innenluft oben

            Dim Innenluft As New Poly2

            ' The inner boundaries are the two legs of the L at the origin: y = 0 out to Laenge,
            ' and x = 0 down to -Laenge.
            Innenluft.AddPoint(Punkt(0))
            Innenluft.AddPoint(Punkt(1))

            iDetail.CreateHeatBoundary(BoundaryType.inside, Innenluft, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)


            'Innenluft unten innen

            Dim Innenluft1 As New Poly2

            Innenluft1.AddPoint(Punkt(0))
            Innenluft1.AddPoint(Punkt(5))

            iDetail.CreateHeatBoundary(BoundaryType.inside, Innenluft1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'U-Wert links

            Dim P1 As Vector2 = (Punkt(200))
            Dim P2 As Vector2 = (Punkt(201))

            ' The length passed is the effective length of the matching dimension chain, in
            ' Wirkungslaenge(1) and (2).
            iDetail.CreateUValueSection(P1, P2, "U1", Wirkungslaenge(1), 1)

            'U-Wert rechts

            Dim P3 As Vector2 = (Punkt(202))
            Dim P4 As Vector2 = (Punkt(203))

            iDetail.CreateUValueSection(P3, P4, "U2", Wirkungslaenge(2), 1)

            'Legt die Berechnungsart fest
            Select Case iBerechnungsart
                Case 2
                    iDetail.CalculationType = eCalculationType.Group
                Case 0, 1
                    iDetail.CalculationType = eCalculationType.Temperature
            End Select

            'Maßketten
            If iBerechnungsart >= 0 AndAlso iBerechnungsart <= 1 Then
                Masskette_einfuegen(iDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(iDetail, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            Text_einfuegen(iDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(iDetail, Punkt(212), My.Resources.Name_Auswahl_119_031, HAlignment.Center)

            '20.3.2016 Fahnen

            If Beschriftung = True Then

                Fahne_einfuegen(iDetail, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(iDetail, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(iDetail, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(iDetail, Punkt(246), Punkt(247), "4", "WO")

                Fahne_einfuegen(iDetail, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(iDetail, Punkt(250), Punkt(251), "6", "NS")

            End If

            ' Reached only after every element has been created; it shows the whole detail,
            ' activates its window and closes this form.
            iDetail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(iDetail.ParentView)
            Me.Close()


        Catch ex As Exception
            ' The message includes the stack trace; the form stays open so the user can correct
            ' the input.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a boundary kind to a fixed colour, label and two temperature/resistance pairs, then
    ''' creates the boundary on the given polyline. The Psi_* pair and the f_* pair can differ for
    ''' the same kind; for example, Innenluft uses 20/0.13 and 20/0.25. A Typ that matches no Case
    ''' leaves the locals at their default values.
    ''' </summary>
    Private Sub Randbedingung_setzen(ByVal detail As IPsiDetailElement, ByVal poly As Poly2, ByVal Typ As RBTyp)


        Dim Farbe As Color
        Dim Text As String
        Dim Psi_Temp As Double
        Dim Psi_Rs As Double
        Dim f_Temp As Double
        Dim f_Rs As Double
        Dim bndType As BoundaryType

        Select Case Typ
            Case RBTyp.Aussenluft
                ' Alpha 150 is used only for the two inner roof kinds; all others are fully
                ' opaque.
                Farbe = Color.FromArgb(255, Color.DarkBlue)
                Text = "Außenwand (Außen)"
                Psi_Temp = -5
                Psi_Rs = 0.04
                f_Temp = -5
                f_Rs = 0.04
                bndType = BoundaryType.ExternalAir
            Case RBTyp.Innenluft
                Farbe = Color.FromArgb(255, Color.DarkOrange)
                Text = "Außenwand (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.13
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Bodenplatte_aussen
                Farbe = Color.FromArgb(255, Color.DarkRed)
                Text = "Bodenplatte (Außen)"
                Psi_Temp = 5
                Psi_Rs = 0
                f_Temp = 10
                f_Rs = 0
                bndType = BoundaryType.Ground
            Case RBTyp.Bodenplatte_innen
                Farbe = Color.FromArgb(255, Color.OrangeRed)
                Text = "Bodenplatte (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.17
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Innenwand_auf_Bodenplatte_aussen
                Farbe = Color.FromArgb(255, Color.DarkRed)
                Text = "Innenwand auf Bodenplatte (Außen)"
                Psi_Temp = 5
                Psi_Rs = 0
                f_Temp = 10
                f_Rs = 0
                bndType = BoundaryType.Ground
            Case RBTyp.Innenwand_auf_Bodenplatte_innen
                Farbe = Color.FromArgb(255, Color.OrangeRed)
                Text = "Innenwand auf Bodenplatte (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.17
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Wand_zum_Erdreich_aussen
                Farbe = Color.FromArgb(255, Color.MediumVioletRed)
                Text = "Wand zum Erdreich (Einbindung > 1m) (Außen)"
                Psi_Temp = 5
                Psi_Rs = 0
                f_Temp = 0
                f_Rs = 0
                bndType = BoundaryType.Ground
            Case RBTyp.Wand_zum_Erdreich_innen
                Farbe = Color.FromArgb(255, Color.DarkOrange)
                Text = "Wand zum Erdreich (Einbindung > 1m) (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.13
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Kellerdecke_unbeheizt_aussen
                Farbe = Color.FromArgb(255, 0, 200, 0)
                Text = "Kellerdecke zum unbeheiztem Keller (Außen)"
                Psi_Temp = 5
                Psi_Rs = 0.17
                f_Temp = 10
                f_Rs = 0.17
                bndType = BoundaryType.ExternalAir
            Case RBTyp.Kellerdecke_unbeheizt_innen
                Farbe = Color.FromArgb(255, Color.OrangeRed)
                Text = "Kellerdecke zum unbeheiztem Keller (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.17
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Wand_zum_unbeheizten_Keller_aussen
                Farbe = Color.FromArgb(255, Color.DarkGreen)
                Text = "Wand zum unbeheiztem Keller (Außen)"
                Psi_Temp = 5
                Psi_Rs = 0.13
                f_Temp = 10
                f_Rs = 0.13
                bndType = BoundaryType.ExternalAir
            Case RBTyp.Wand_zum_unbeheizten_Keller_innen
                Farbe = Color.FromArgb(255, Color.DarkOrange)
                Text = "Wand zum unbeheiztem Keller (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.13
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Tuer_Fenster_aussen
                Farbe = Color.FromArgb(255, Color.DarkBlue)
                Text = "Tür/Fenster (Außen)"
                Psi_Temp = -5
                Psi_Rs = 0.04
                f_Temp = -5
                f_Rs = 0.04
                bndType = BoundaryType.ExternalAir
            Case RBTyp.Tuer_Fenster_innen
                Farbe = Color.FromArgb(255, Color.DarkOrange)
                Text = "Tür/Fenster (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.13
                f_Temp = 20
                f_Rs = 0.13
                bndType = BoundaryType.InternalAir
            Case RBTyp.Obere_Decke_beheizt_Dach_unbeheizt_aussen
                Farbe = Color.FromArgb(255, Color.Magenta)
                Text = "Obere Geschossdecke (Dachraum unbeheizt) (Außen)"
                Psi_Temp = 0
                Psi_Rs = 0.1
                f_Temp = -5
                f_Rs = 0.1
                bndType = BoundaryType.ExternalAir
            Case RBTyp.Obere_Decke_beheizt_Dach_unbeheizt_innen
                Farbe = Color.FromArgb(150, Color.DarkViolet)
                Text = "Obere Geschossdecke (Dachraum unbeheizt) (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.1
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Oberstes_Geschoss_Dach_als_Systemgrenze_aussen
                Farbe = Color.FromArgb(255, Color.Blue)
                Text = "Dach (als Systemgrenze) (Außen)"
                Psi_Temp = -5
                Psi_Rs = 0.1
                f_Temp = -5
                f_Rs = 0.04
                bndType = BoundaryType.ExternalAir
            Case RBTyp.Oberstes_Geschoss_Dach_als_Systemgrenze_innen
                Farbe = Color.FromArgb(150, Color.DarkViolet)
                Text = "Dach (als Systemgrenze) (Innen)"
                Psi_Temp = 20
                Psi_Rs = 0.1
                f_Temp = 20
                f_Rs = 0.25
                bndType = BoundaryType.InternalAir
            Case RBTyp.Erdreich
                Farbe = Color.FromArgb(255, Color.MediumVioletRed)
                Text = "Erdreich"
                Psi_Temp = 7.5
                Psi_Rs = 0
                f_Temp = 0
                f_Rs = 0
                bndType = BoundaryType.Ground
        End Select

        ' The boundary type, colour, label and both value pairs are passed in one call, so every
        ' boundary kind always yields exactly one boundary.
        detail.CreateHeatBoundary(bndType, poly, Farbe, Text, Psi_Temp, Psi_Rs, f_Temp, f_Rs)
    End Sub
    ''' <summary>
    ''' Shows the named image from the C1Assistent plugin folder under the application directory. If
    ''' the file is not found, the current preview is kept.
    ''' </summary>
    Private Sub Vorschaubild_laden(ByVal Bildname As String)

        If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Plugins\" & "C1Assistent" & "\" & Bildname) = True Then
            ' Backslashes are replaced with the platform separator only for loading; the existence
            ' check above uses the unreplaced path.
            PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\" & "C1Assistent" & "\" & Bildname).Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        End If

    End Sub

    ''' <summary>
    ''' Returns the point reached from Ursprung by moving LaengeX horizontally along a ray at Winkel
    ''' degrees. The vertical offset is tan(Winkel)·LaengeX, and the quadrant sets the sign of both
    ''' offsets.
    ''' </summary>
    Public Function Punkt_XWert_Winkel(ByVal Winkel As Double, ByVal LaengeX As Double, ByVal Ursprung As Vector2) As Vector2

        Dim DeltaX As Double
        Dim LaengeY As Double
        Dim pX As Double = 0
        Dim pY As Double = 0

        Try

            ' Ranges overlap at 0, ±90, ±180, ±270 and ±360, and the first matching Case wins; for
            ' example, 90 takes the first branch. Negative angles map to the quadrant 360° higher.
            Select Case Winkel
                Case 0 To 90, -360 To -270
                    DeltaX = LaengeX
                    ' Example: Winkel 2, LaengeX 1.6 and origin (-0.1, y) give (1.5, y + 0.056).
                    LaengeY = Tan((Winkel / 180) * PI) * (LaengeX)
                    pX = Ursprung.X + DeltaX
                    pY = Ursprung.Y + LaengeY
                Case 90 To 180, -270 To -180
                    DeltaX = LaengeX
                    ' Here tan is negative, so the negation yields an upward offset. Example: 135°
                    ' with LaengeX 1 gives (X - 1, Y + 1).
                    LaengeY = Tan((Winkel / 180) * PI) * (LaengeX) * (-1)
                    pX = Ursprung.X - DeltaX
                    pY = Ursprung.Y + LaengeY
                Case 180 To 270, -180 To -90
                    DeltaX = LaengeX
                    LaengeY = Tan((Winkel / 180) * PI) * (LaengeX)
                    pX = Ursprung.X - DeltaX
                    ' Example: 225° with LaengeX 1 gives tan = 1, so the result is (X - 1, Y - 1).
                    pY = Ursprung.Y - LaengeY
                Case 270 To 360, -90 To 0
                    DeltaX = LaengeX
                    LaengeY = Tan((Winkel / 180) * PI) * (LaengeX) * (-1)
                    pX = Ursprung.X + DeltaX
                    pY = Ursprung.Y - LaengeY
            End Select


            ' An angle outside -360 to 360 matches no Case, so pX and pY keep 0 and the result is
            ' (0, 0), not an offset from Ursprung.
            Punkt_XWert_Winkel = New Vector2(pX, pY)


        Catch ex As Exception
            MsgBox(ex.Message & "/" & ex.StackTrace & "/Punkt_XWert_Winkel")
        End Try

    End Function

End Class
