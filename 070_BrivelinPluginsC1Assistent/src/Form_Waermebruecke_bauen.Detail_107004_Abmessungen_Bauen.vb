' Builds a two-dimensional thermal-bridge detail for a corrugated-sheet bracket.
' Detail_107004_Abmessungen reads ten layer thicknesses and an inclination from the form's text
' boxes. It fills the shared Punkt array with corner points and the Wirkungslaenge array with two
' lengths. Detail_107004_Bauen calls it first, creates a new detail on the active view, and turns
' groups of those points into material areas, boundaries, U-value sections, dimension chains,
' texts and labels. The point indices are the only link between the two methods, so a moved or
' renumbered point must be matched in every polygon that uses it.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Punkt(1) is the origin at the upper-left corner of the top layers. D1, D2 and D3 stack
    ''' downward as negative y, and D7, D6, D5 and D4 run from x = -D_gesamt to x = 0 in that order,
    ''' so -D_gesamt + D7 + D6 + D5 + D4 reduces to 0. The sloped points are built by stepping from
    ''' earlier points with Winkel, so they must be computed in this order.
    ''' </summary>
    Private Sub Detail_107004_Abmessungen()
        'Wellblechkonsole

        Dim D1 As Double
        Dim D2 As Double
        Dim D3 As Double
        Dim D4 As Double
        Dim D5 As Double
        Dim D6 As Double
        Dim D7 As Double
        Dim D8 As Double
        Dim D9 As Double
        Dim D10 As Double
        Dim D_gesamt As Double

        Dim leg_dampfendicht As Double
        Dim leg_konsole_dampfdicht As Double
        Dim leg_eps As Double
        Dim leg_konsole_luftdicht As Double
        Dim leg_abstand_Schicht As Double
        Dim leg_abstand_Mauerwerk As Double

        Dim Wellenhoehe As Double
        Dim Winkel As Double

        ' CSng throws on empty or non-numeric text and uses the current culture's decimal
        ' separator. Nothing is checked here, so the exception reaches the Try in
        ' Detail_107004_Bauen. Each value passes through Single before being stored as Double.
        D1 = CSng(Dicke_Material_1.Text)
        D2 = CSng(Dicke_Material_2.Text)
        D3 = CSng(Dicke_Material_3.Text)
        D4 = CSng(Dicke_Material_4.Text)
        D5 = CSng(Dicke_Material_5.Text)
        D6 = CSng(Dicke_Material_6.Text)
        D7 = CSng(Dicke_Material_7.Text)
        D8 = CSng(Dicke_Material_8.Text)
        D9 = CSng(Dicke_Material_9.Text)
        D10 = CSng(Dicke_Material_10.Text)

        ' This is the total width of layers 4 to 7. With D4 = 0.1, D5 = 0.0002, D6 = 0.06 and D7 =
        ' 0.1 it is 0.2602, so the left edge of the stack sits at x = -0.2602.
        D_gesamt = D4 + D5 + D6 + D7

        ' The inclination is the base direction for the sloped points 40 to 58 and for 202/203;
        ' quarter turns from it are written as Winkel + 90, + 180 and + 270.
        Winkel = CSng(Wert_Neigung.Text)

        ' These are fixed sizes in drawing units: the 0.12 by 0.12 block of points 30 to 33, its
        ' 0.06 offset from the D6 edge, its 0.395 height above the D2 underside, the 0.02 spacing
        ' for the sloped layer, and the 0.4 length of the block at points 51 to 54.
        leg_dampfendicht = 0.12
        leg_konsole_dampfdicht = 0.12
        leg_eps = 0.395
        leg_konsole_luftdicht = 0.06
        leg_abstand_Schicht = 0.02
        leg_abstand_Mauerwerk = 0.4

        ' Wellenhoehe is three times the layer 4-to-7 stack, but never less than 1. A stack of
        ' 0.2602 gives 0.7806, so 1 is used; a stack of 0.4 gives 1.2.
        If (D4 + D5 + D6 + D7) * 3 > 1 Then
            Wellenhoehe = (D4 + D5 + D6 + D7) * 3
        Else
            Wellenhoehe = 1
        End If

        ' ReDim without Preserve discards whatever an earlier build left in the shared arrays, so
        ' each build starts fresh, and any index not set below stays at its default.
        ' Wirkungslaenge gets indices 0 to 4, and entries 1 and 2 are filled at the end.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(4)

        '############################

        Punkt(1) = New Vector2(0.0#, 0.0#)                                                                '0/0 Schnittpunkt
        ' Points 1 to 4 frame the full D1 + D2 band from x = 0 to x = Wellenhoehe.
        Punkt(2) = New Vector2(0.0#, -D1 - D2)                                                                'nach unten D1 + D2
        Punkt(3) = New Vector2(Wellenhoehe, 0.0#)                                                                'nach rechts Punkt 1 + Wellenhöhe
        Punkt(4) = New Vector2(Wellenhoehe, -D1 - D2)                                                    'nach rechts + nach unten


        ' #### Außen #### (Y = 5,6,7,8,9)
        Punkt(5) = New Vector2(0.02, 0.0#)                                                                'Nach rechts 0.02
        ' Points 5 to 10 split that band at x = 0.02 and at the D1 line. Points 7 and 10 sit at
        ' half the D2 depth, so the lower area can later be split into two triangles.
        Punkt(6) = New Vector2(0.02, -D1)                                                                'nach unten D1
        Punkt(7) = New Vector2(0.02, -D1 - D2 / 2)                                                    'nach unten halbe D2
        Punkt(8) = New Vector2(0.02, -D1 - D2)                                                            'nach unten D2
        Punkt(9) = New Vector2(Wellenhoehe, -D1)                                                    'nach rechts Wellh. + nach unten

        Punkt(10) = New Vector2(Wellenhoehe, -D1 - D2 / 2)                                    'nach rechts Wellh. + nach unten


        Punkt(20) = New Vector2(0.0# + Wellenhoehe, -D1 - D2)

        ' Points 20 to 23 bound the D3 band from x = -(D4 + D5) to x = Wellenhoehe; with the
        ' example sizes the left edge is at -0.1002.
        Punkt(21) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2)
        Punkt(22) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2 - D3)                        'nach unten D1 + D2 + D3
        Punkt(23) = New Vector2(0.0# + Wellenhoehe, -D1 - D2 - D3)                                    'nach untenD1 + D2 + D3


        ' #### Parapetblech #### (Y = 30,31,32,33)

        Punkt(30) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht - leg_dampfendicht / 2, -D1 - D2 + leg_eps + leg_konsole_dampfdicht)
        ' Points 30 to 33 form a block leg_dampfendicht wide, centred leg_konsole_luftdicht right
        ' of the D6/D5 boundary, and leg_konsole_dampfdicht tall, standing leg_eps above the D2
        ' underside. With the example sizes and D1 + D2 = 0.3, it spans x from -0.1002 to 0.0198
        ' and y from 0.095 to 0.215.
        Punkt(31) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2, -D1 - D2 + leg_eps + leg_konsole_dampfdicht)
        Punkt(32) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2, -D1 - D2 + leg_eps)
        Punkt(33) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht - leg_dampfendicht / 2, -D1 - D2 + leg_eps)

        ' #### Außen #### (Y = 40,41,42,43,44)

        Punkt(40) = Punkt(30)                                                     'Punkt 30
        ' Punkt(41) is read only for the next line, where the y difference between it and
        ' Punkt(40) is passed to Punkt_YWert_Winkel together with Punkt(41) to give Punkt(42).
        Punkt(41) = New Vector2(Punkt_Polar(Winkel + 270, leg_abstand_Schicht, Punkt(40)))                     'um leg_abstand_Schicht senkrecht nach unten von Punkt(40)
        Punkt(42) = New Vector2(Punkt_YWert_Winkel(Winkel, Punkt(40).y - Punkt(41).y, Punkt(41)))                    'schneidet den Schichtenverlauf parallel im Abstand von "leg_abstand_Schicht"
        ' Points 43, 44 and 45 come from Punkt_XWert_Winkel, called with the x difference from the
        ' previous point to a target x. The targets are the right edge of block 30 to 33, then x =
        ' -D4, then the y-axis at x = 0, so each point depends on the one before.
        Punkt(43) = New Vector2(Punkt_XWert_Winkel(Winkel, -D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2 - Punkt(42).x, Punkt(42)))                     'nach links zur Mitte des Fensterbleches
        Punkt(44) = New Vector2(Punkt_XWert_Winkel(Winkel, -D4 - Punkt(43).x, Punkt(43)))                    'nach links zur Schnittpunkt Achse D1/D2
        Punkt(45) = New Vector2(Punkt_XWert_Winkel(Winkel, 0.0# - Punkt(44).x, Punkt(44)))                    'nach links zur Schnittpunkt Achse y-Achse
        ' From Punkt(45), Punkt(46) steps Wellenhoehe along Winkel, and Punkt(47) steps D10 at
        ' Winkel + 90. Punkt(48) then goes along Winkel + 180 by the x difference between
        ' Punkt(47) and Punkt(40), which closes the band used for Folie_mehrteilig.
        Punkt(46) = New Vector2(Punkt_Polar(Winkel, Wellenhoehe, Punkt(45)))                    'nach unten so weit wie die Wellenhöhe
        Punkt(47) = New Vector2(Punkt_Polar(Winkel + 90, D10, Punkt(46)))                'um D10 senkrecht zur Neigung nach oben
        Punkt(48) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Punkt(47).x - Punkt(40).x, Punkt(47)))

        ' #### Konsole #### (Y = 50,51,52,53,54)

        '     airgap        
        Punkt(50) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, D6, Punkt(48)))                                    'um D6 nach rechts in Richtung 180-Winkel Grad Neigung
        ' Points 50, 51 and 52 continue from Punkt(48) in the Winkel + 180 direction by D6, D7 and
        ' leg_abstand_Mauerwerk. Points 51 to 54 then outline a block of thickness D10, which
        ' becomes the PUR_material area.
        Punkt(51) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, D7, Punkt(50)))                                    'um D7 nach rechts in Richtung 180-Winkel Grad Neigung
        Punkt(52) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, leg_abstand_Mauerwerk, Punkt(51)))                    'zum Mauerwerk um leg_abstand_Mauerwerk nach rechts
        Punkt(53) = New Vector2(Punkt_Polar(Winkel + 270, D10, Punkt(52)))                        'um D10 senkrecht nach unten
        Punkt(54) = New Vector2(Punkt_XWert_Winkel(Winkel, Punkt(51).x - Punkt(53).x, Punkt(53)))                    'um den Abstand von Punkt 51 zu Punkt 53 senkrecht senkrecht hoch

        ' #### Innen #### (Y = 55, 56,57)
        Punkt(55) = New Vector2(Punkt_Polar(Winkel + 270, D8, Punkt(46)))                                'um D8 unter Punkt 46
        ' Points 55 and 56 lie D8 and D8 + D9 from Punkt(46) at Winkel + 270. Points 57 and 58
        ' carry them along Winkel + 180 to x = Punkt(1).x, which gives the D8 and D9 bands their
        ' ends on the y-axis.
        Punkt(56) = New Vector2(Punkt_Polar(Winkel + 270, D9, Punkt(55)))                                    'um D9 unter Punkt 55
        Punkt(57) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Punkt(55).x - Punkt(1).x, Punkt(55)))                'auf y-Achse
        Punkt(58) = New Vector2(Punkt_XWert_Winkel(Winkel + 180, Punkt(56).x - Punkt(1).x, Punkt(56)))                'auf y-Achse


        ' #### Wärmeübergang Parapetblech außen #### (Y = 70,71,72,73)
        Punkt(70) = Punkt(44)                                                            'Punkt 44
        ' Points 70 to 73 reuse slope points 44 and 45 and close on the D2 underside at x = 0 and
        ' x = -D4, since -D_gesamt + D7 + D6 + D5 equals -D4.
        Punkt(71) = Punkt(45)                                                            'Punkt 45
        Punkt(72) = New Vector2(-D_gesamt + D7 + D6 + D5 + D4, -D1 - D2)
        Punkt(73) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2)

        ' #### Wärmeübergang Parapetblech installiert #### (Y = 80,81,82,83)
        Punkt(80) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2, -D1 - D2 + leg_eps)            'Punkt 32
        Punkt(81) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2 + leg_eps)
        Punkt(82) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2)
        Punkt(83) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2, -D1 - D2)

        ' #### Wärmeübergang Dampfsperre innen #### (Y = 85,86,87,88)
        Punkt(85) = New Vector2(-D_gesamt + D7, -D1 - D2 + leg_eps)
        Punkt(86) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2 + leg_eps)
        Punkt(87) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2)
        Punkt(88) = New Vector2(-D_gesamt + D7, -D1 - D2)

        ' #### Wärmeübergang Dampfsperre innen #### (Y = 90,91,92,93)

        Punkt(90) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2 + leg_eps)
        Punkt(91) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2, -D1 - D2 + leg_eps)            'Punkt 32
        Punkt(92) = New Vector2(-D_gesamt + D7 + D6 + leg_konsole_luftdicht + leg_dampfendicht / 2, -D1 - D2)                                'Punkt 83
        Punkt(93) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2)                                'Punkt 90

        ' #### Innen #### (Y = 120,121,122,123)

        Punkt(130) = Punkt(51)                                'kommt zu Bereich Konsole
        Punkt(131) = Punkt(50)                                'kommt zu Bereich Konsole
        Punkt(132) = New Vector2(-D_gesamt + D7, -D1 - D2 - D3)
        Punkt(133) = New Vector2(-D_gesamt, -D1 - D2 - D3)


        ' #### Fenster außen #### (Y = 150,151,152,153)

        Punkt(150) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2 - D3 - Wellenhoehe)
        ' Three rectangles of height Wellenhoehe hang below the D3 underside: the D4 strip (150 to
        ' 153), the D5 strip (160 to 163) and the D7 strip (170 to 173). Points 160 and 171 are
        ' also corners of the airgap area.
        Punkt(151) = New Vector2(-D_gesamt + D7 + D6 + D5 + D4, -D1 - D2 - D3 - Wellenhoehe)
        Punkt(152) = New Vector2(-D_gesamt + D7 + D6 + D5 + D4, -D1 - D2 - D3)
        Punkt(153) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2 - D3)
        ' #### Beheizte Seite #### (Y = 160,161,162,163)

        Punkt(160) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2 - D3 - Wellenhoehe)    'Punkt 21 + Wellenhöhe
        Punkt(161) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2 - D3 - Wellenhoehe)
        Punkt(162) = New Vector2(-D_gesamt + D7 + D6 + D5, -D1 - D2 - D3)
        Punkt(163) = New Vector2(-D_gesamt + D7 + D6, -D1 - D2 - D3)

        ' #### Außen #### (Y = 170,171,172,173)

        Punkt(170) = New Vector2(-D_gesamt, -D1 - D2 - D3 - Wellenhoehe)
        Punkt(171) = New Vector2(-D_gesamt + D7, -D1 - D2 - D3 - Wellenhoehe)
        Punkt(172) = New Vector2(-D_gesamt + D7, -D1 - D2 - D3)
        Punkt(173) = New Vector2(-D_gesamt, -D1 - D2 - D3)

        ' ## Außen Linien ##
        Punkt(200) = New Vector2(-D_gesamt + D7 + D5 + D6 + D4, -D1 - D2 - D3 - Wellenhoehe / 2)       'Punkt 151 - Wellenhoehe/2
        ' Points 200 and 201 cross the whole stack at half Wellenhoehe below the D3 underside,
        ' from x = 0 to x = -D_gesamt, and form the U1 section. Points 202 and 203 lie Wellenhoehe
        ' / 2 along Winkel + 180 from points 56 and 47 and form U2.
        Punkt(201) = New Vector2(-D_gesamt, -D1 - D2 - D3 - Wellenhoehe / 2)                'Punkt 170 - Wellenhoehe/2

        Punkt(202) = New Vector2(Punkt_Polar(Winkel + 180, Wellenhoehe / 2, Punkt(56)))        'ausgehend von Punkt 56 nach links um Wellenhoehe/2
        Punkt(203) = New Vector2(Punkt_Polar(Winkel + 180, Wellenhoehe / 2, Punkt(47)))                'ausgehend von Punkt 47 nach links um Wellenhoehe/2


        ' Textpositionen
        ' Bauteil beheizt
        Punkt(210) = New Vector2(Wellenhoehe / 2, 0.4)                            'public Bereich beheiztes
        ' These are text anchors. Point 210 sits 0.4 above the origin, and 211 sits midway down
        ' the lower strips, both at x = Wellenhoehe / 2. Point 212 is centred between Punkt(170)
        ' and Punkt(23) in x and sits 0.3 above Punkt(47).
        Punkt(211) = New Vector2(Wellenhoehe / 2, -D1 - D2 - D3 - Wellenhoehe / 2)
        Punkt(212) = New Vector2((Punkt(170).x + Punkt(23).x) / 2, Punkt(47).y + 0.3)

        ' TemperaturverlaufX
        Punkt(220) = Punkt(170)                                'public temperaturverlauf
        ' The two dimension chains run from 170 to 51 and from 51 to 47; the same pairs give the
        ' two Wirkungslaenge values.
        Punkt(221) = Punkt(51)
        Punkt(222) = Punkt(51)
        Punkt(223) = Punkt(47)

        ' Masskette für die Berechnungsart
        Punkt(240) = New Vector2(Wellenhoehe / 2 + 0.1, Punkt(3).y - D1 / 2)                            'ausgehend von Punkt 3
        Punkt(241) = New Vector2(Wellenhoehe / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Wellenhoehe / 2 + 0.18, Punkt(3).y - D1 - D2 / 2)
        Punkt(243) = New Vector2(Wellenhoehe / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Wellenhoehe / 2 + 0.26, Punkt(3).y - D1 - D2 - D3 / 2)
        Punkt(245) = New Vector2(Wellenhoehe / 2 + 0.26, Punkt(3).y + 0.2)

        ' Fahnen
        Punkt(246) = New Vector2(Punkt(151).x - D4 / 2, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.1)                'Fahne 4
        Punkt(247) = New Vector2(Punkt(151).x + 0.125, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(151).x - D4 - D5 / 2, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.18)            'Folie 25
        Punkt(249) = New Vector2(Punkt(151).x + 0.125, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(151).x - D4 - D5 - D6 / 2, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.26)            'XPS 300
        Punkt(251) = New Vector2(Punkt(151).x + 0.125, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(151).x - D4 - D5 - D6 - D7 / 2, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.34)            'PUR
        Punkt(253) = New Vector2(Punkt(151).x + 0.125, -D1 - D2 - D3 - Wellenhoehe / 2 + 0.34)
        ' Layers 8 to 10 are labelled with targets D8 / 2, D8 + D9 / 2 and D8 + D9 + D10 / 2 below
        ' Punkt(170).y, the bottom of the lower strips.
        Punkt(254) = New Vector2(Wellenhoehe / 2 + 0.1, Punkt(170).y - D8 / 2)                            'ausgehend von Punkt 170
        Punkt(255) = New Vector2(Wellenhoehe / 2 + 0.1, Punkt(170).y + 0.2)
        Punkt(256) = New Vector2(Wellenhoehe / 2 + 0.18, Punkt(170).y - D8 - D9 / 2)
        Punkt(257) = New Vector2(Wellenhoehe / 2 + 0.18, Punkt(170).y + 0.2)
        Punkt(258) = New Vector2(Wellenhoehe / 2 + 0.26, Punkt(170).y - D8 - D9 - D10 / 2)
        Punkt(259) = New Vector2(Wellenhoehe / 2 + 0.26, Punkt(170).y + 0.2)

        ' These are straight-line distances between the dimension-chain ends, passed later as the
        ' lengths of the U1 and U2 sections.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

    ''' <summary>
    ''' Builds the detail in steps. Each area is a Poly2 with its corners added in outline order,
    ''' handed to CreateHeatArea with a material and a mesh density. Boundaries, U-value sections,
    ''' dimension chains, texts and labels follow. Any exception, including bad text in the
    ''' thickness boxes, lands in the single Catch.
    ''' </summary>
    Private Sub Detail_107004_Bauen()

        Try

            ' ##### Berechungsart #####

            Dim Berechnungsart As Integer = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' This call must come before any read of Punkt or Wirkungslaenge below, because it
            ' re-creates both arrays; Berechnungsart above holds the item data of the selected
            ' entry, not its index.
            Detail_107004_Abmessungen()

            Dim View As CyCore.IView = CyCore.Application.ActiveView

            Dim Detail As Brivelin.PlugIns.PsiTherm.IPsiDetailElement
            ' This creates a new detail on the active view. If none is returned, the method exits
            ' and the form stays open.
            Detail = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20.0#)
            If Detail Is Nothing Then Exit Sub

            Dim EPS As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim EPS2 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim EPS3 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Stahl As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Folie As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim MDF3000 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim PUR As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim EPS_Verguss As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim XPS_300 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Metallschraube As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Alu_Material As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim XPS_300Schlitz As Torvolio.CaltaRa.Materials.IAECMaterial

            Dim XPS_300Keil As Torvolio.CaltaRa.Materials.IAECMaterial

            Dim unsichtbar As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim unsichtbar2 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim unsichtbar4 As Torvolio.CaltaRa.Materials.IAECMaterial

            ' Materials come from the form's selection lists by fixed index. EPS2 and EPS3 both
            ' read entry 2, and several variable names differ from the areas they fill, so trace a
            ' material by its index, not its name.
            EPS = Auswahl_Material(1).AecMaterial
            EPS2 = Auswahl_Material(2).AecMaterial
            EPS3 = Auswahl_Material(2).AecMaterial
            Stahl = Auswahl_Material(3).AecMaterial
            Folie = Auswahl_Material(4).AecMaterial
            MDF3000 = Auswahl_Material(5).AecMaterial
            PUR = Auswahl_Material(6).AecMaterial
            EPS_Verguss = Auswahl_Material(7).AecMaterial
            XPS_300 = Auswahl_Material(8).AecMaterial
            Metallschraube = Auswahl_Material(9).AecMaterial
            Alu_Material = Auswahl_Material(10).AecMaterial
            XPS_300Schlitz = Auswahl_Material(0).AecMaterial

            XPS_300Keil = Auswahl_Material_unsichtbar(0).AecMaterial

            unsichtbar = Auswahl_Material_unsichtbar(2).AecMaterial
            unsichtbar2 = Auswahl_Material_unsichtbar(3).AecMaterial
            unsichtbar4 = Auswahl_Material_unsichtbar(3).AecMaterial

            'Wellblechkonsole

            ' ## Außen ##
            Dim EPS_Dämmung As New Poly2()
            ' The first area is the layer 1 strip from x = 0.02 to Wellenhoehe, with corners 5, 6,
            ' 9 and 3.
            EPS_Dämmung.AddPoint(Punkt(5))
            EPS_Dämmung.AddPoint(Punkt(6))
            EPS_Dämmung.AddPoint(Punkt(9))
            EPS_Dämmung.AddPoint(Punkt(3))
            Detail.CreateHeatArea(EPS_Dämmung, EPS, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Fein, False)

            Dim Dämmung_mehrteilig_oben As New Poly2()
            Dämmung_mehrteilig_oben.AddPoint(Punkt(1))
            Dämmung_mehrteilig_oben.AddPoint(Punkt(2))
            Dämmung_mehrteilig_oben.AddPoint(Punkt(8))
            Dämmung_mehrteilig_oben.AddPoint(Punkt(5))
            Detail.CreateHeatArea(Dämmung_mehrteilig_oben, EPS2, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)
            ' Daemmung_einfuegen gets the detail and corners 1, 2 and 5 of the area just created;
            ' it is called below with three or four points as well.
            Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            Dim keil As New Poly2()
            keil.AddPoint(Punkt(6))
            keil.AddPoint(Punkt(8))
            keil.AddPoint(Punkt(4))
            keil.AddPoint(Punkt(9))
            Detail.CreateHeatArea(keil, EPS3, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Fein, False)
            ' The keil area is handed to the helper as two triangles meeting at half the D2 depth:
            ' 8, 4, 10 and 7, 10, 9.
            Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))


            Dim Konsole_D6 As New Poly2()
            Konsole_D6.AddPoint(Punkt(20))
            Konsole_D6.AddPoint(Punkt(21))
            Konsole_D6.AddPoint(Punkt(22))
            Konsole_D6.AddPoint(Punkt(23))
            ' The D3 band gets the Superfein mesh, as do the sloped band, the PUR_material block,
            ' Fenster_innen_rechts and the airgap; the remaining areas use Fein or Grob.
            Detail.CreateHeatArea(Konsole_D6, Stahl, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Superfein, False)

            Dim MDF3000Material As New Poly2()
            MDF3000Material.AddPoint(Punkt(30))
            MDF3000Material.AddPoint(Punkt(31))
            MDF3000Material.AddPoint(Punkt(32))
            MDF3000Material.AddPoint(Punkt(33))
            ' Block 30 to 33 uses the unsichtbar material from the second selection list.
            Detail.CreateHeatArea(MDF3000Material, unsichtbar, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Fein, False)

            Dim Folie_mehrteilig As New Poly2()
            Folie_mehrteilig.AddPoint(Punkt(40))
            Folie_mehrteilig.AddPoint(Punkt(42))
            Folie_mehrteilig.AddPoint(Punkt(43))
            Folie_mehrteilig.AddPoint(Punkt(44))
            Folie_mehrteilig.AddPoint(Punkt(45))
            Folie_mehrteilig.AddPoint(Punkt(46))
            Folie_mehrteilig.AddPoint(Punkt(47))
            Folie_mehrteilig.AddPoint(Punkt(48))
            ' The eight corners follow the sloped band: 40, 42, 43, 44 and 45 along one side, 46
            ' and 47 at its end, and 48 back near the start.
            Detail.CreateHeatArea(Folie_mehrteilig, Alu_Material, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Superfein, False)
            Daemmung_einfuegen(Detail, Punkt(42), Punkt(46), Punkt(48), Punkt(47))

            Dim PUR_material As New Poly2()
            PUR_material.AddPoint(Punkt(51))
            PUR_material.AddPoint(Punkt(52))
            PUR_material.AddPoint(Punkt(53))
            PUR_material.AddPoint(Punkt(54))
            ' This is the one area that passes True as the third argument of CreateHeatArea; every
            ' other call passes False.
            Detail.CreateHeatArea(PUR_material, XPS_300Schlitz, True, Brivelin.PlugIns.PsiTherm.eMeshDensity.Superfein, False)

            Dim XPS300_material_BSP As New Poly2()
            XPS300_material_BSP.AddPoint(Punkt(55))
            XPS300_material_BSP.AddPoint(Punkt(56))
            XPS300_material_BSP.AddPoint(Punkt(58))
            XPS300_material_BSP.AddPoint(Punkt(57))
            ' This is the D9 band, between slope points 55 and 56 and their projections 58 and 57
            ' on the y-axis.
            Detail.CreateHeatArea(XPS300_material_BSP, XPS_300, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)

            Dim EPSVerguss_4 As New Poly2()
            EPSVerguss_4.AddPoint(Punkt(46))
            EPSVerguss_4.AddPoint(Punkt(55))
            EPSVerguss_4.AddPoint(Punkt(57))
            EPSVerguss_4.AddPoint(Punkt(45))
            ' This is the D8 band, between slope points 45 and 46 and points 55 and 57 below them.
            Detail.CreateHeatArea(EPSVerguss_4, Metallschraube, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)


            ' ## Außen ##
            Dim Dampfsperre_außen As New Poly2()
            Dampfsperre_außen.AddPoint(Punkt(80))
            Dampfsperre_außen.AddPoint(Punkt(81))
            Dampfsperre_außen.AddPoint(Punkt(82))
            Dampfsperre_außen.AddPoint(Punkt(83))
            Detail.CreateHeatArea(Dampfsperre_außen, MDF3000, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Fein, False)

            Dim Dampfsperre_oben As New Poly2()
            Dampfsperre_oben.AddPoint(Punkt(90))
            Dampfsperre_oben.AddPoint(Punkt(91))
            Dampfsperre_oben.AddPoint(Punkt(92))
            Dampfsperre_oben.AddPoint(Punkt(93))
            Detail.CreateHeatArea(Dampfsperre_oben, XPS_300Keil, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Fein, False)

            Dim XPS300_material_KB_außen As New Poly2()
            XPS300_material_KB_außen.AddPoint(Punkt(80))
            XPS300_material_KB_außen.AddPoint(Punkt(81))
            XPS300_material_KB_außen.AddPoint(Punkt(44))
            XPS300_material_KB_außen.AddPoint(Punkt(42))
            XPS300_material_KB_außen.AddPoint(Punkt(31))
            ' The five corners run from strip 80/81 to slope points 44 and 42 and back to corner
            ' 31 of the block; the helper then gets four of these points.
            Detail.CreateHeatArea(XPS300_material_KB_außen, unsichtbar4, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)
            Daemmung_einfuegen(Detail, Punkt(81), Punkt(44), Punkt(80), Punkt(43))

            Dim Multiplex As New Poly2()
            Multiplex.AddPoint(Punkt(130))
            Multiplex.AddPoint(Punkt(131))
            Multiplex.AddPoint(Punkt(132))
            Multiplex.AddPoint(Punkt(133))
            ' The Multiplex area is layer 7, from slope points 51 and 50 down to the D3 underside.
            Detail.CreateHeatArea(Multiplex, EPS_Verguss, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)

            ' ## Innen ##
            Dim Fenster As New Poly2()
            Fenster.AddPoint(Punkt(70))
            Fenster.AddPoint(Punkt(71))
            Fenster.AddPoint(Punkt(72))
            Fenster.AddPoint(Punkt(73))
            ' The Fenster area is the D4 strip between slope points 44 and 45 and the D2
            ' underside.
            Detail.CreateHeatArea(Fenster, Folie, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)

            Dim Fenster_innen_links As New Poly2()
            Fenster_innen_links.AddPoint(Punkt(150))
            Fenster_innen_links.AddPoint(Punkt(151))
            Fenster_innen_links.AddPoint(Punkt(152))
            Fenster_innen_links.AddPoint(Punkt(153))
            Detail.CreateHeatArea(Fenster_innen_links, Folie, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)

            Dim Fenster_innen_rechts As New Poly2()
            Fenster_innen_rechts.AddPoint(Punkt(160))
            Fenster_innen_rechts.AddPoint(Punkt(161))
            Fenster_innen_rechts.AddPoint(Punkt(162))
            Fenster_innen_rechts.AddPoint(Punkt(163))
            Detail.CreateHeatArea(Fenster_innen_rechts, MDF3000, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Superfein, False)

            Dim airgap As New Poly2()
            airgap.AddPoint(Punkt(48))
            airgap.AddPoint(Punkt(50))
            airgap.AddPoint(Punkt(171))
            airgap.AddPoint(Punkt(160))
            ' The airgap joins slope points 48 and 50 to the top corners 171 and 160 of the lower
            ' strips; the helper gets the same four points in a different order.
            Detail.CreateHeatArea(airgap, PUR, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Superfein, False)
            Daemmung_einfuegen(Detail, Punkt(160), Punkt(48), Punkt(171), Punkt(50))

            Dim Daemmung_außen_unten As New Poly2()
            Daemmung_außen_unten.AddPoint(Punkt(170))
            Daemmung_außen_unten.AddPoint(Punkt(171))
            Daemmung_außen_unten.AddPoint(Punkt(172))
            Daemmung_außen_unten.AddPoint(Punkt(173))
            Detail.CreateHeatArea(Daemmung_außen_unten, EPS_Verguss, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Grob, False)
            Dim Beheizt As New Poly2()
            Beheizt.AddPoint(Punkt(51))
            Beheizt.AddPoint(Punkt(170))
            ' This is an outside boundary from slope point 51 to Punkt(170), the lower-left
            ' corner, using the six RB_Aussen_1 values from the form.
            Detail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.outside, Beheizt, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Beheizt2 As New Poly2()
            Beheizt2.AddPoint(Punkt(51))
            Beheizt2.AddPoint(Punkt(47))
            ' This second outside boundary runs along the short edge from 51 to 47 and uses the
            ' RB_Aussen_2 values.
            Detail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.outside, Beheizt2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim Temperaturverlauf_X As New Poly2()
            Temperaturverlauf_X.AddPoint(Punkt(58))
            Temperaturverlauf_X.AddPoint(Punkt(56))
            ' This inside boundary runs from 58 to 56 with the RB_Innen_1 values; both polylines
            ' below use RB_Innen_2.
            Detail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, Temperaturverlauf_X, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Temperaturverlauf_X2 As New Poly2()
            Temperaturverlauf_X2.AddPoint(Punkt(58))
            Temperaturverlauf_X2.AddPoint(Punkt(1))
            ' The path 58, 1, 3 goes up the y-axis to the origin, then along the top edge to x =
            ' Wellenhoehe.
            Temperaturverlauf_X2.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, Temperaturverlauf_X2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Temperaturverlauf_Kate As New Poly2()
            Temperaturverlauf_Kate.AddPoint(Punkt(23))
            ' The path 23, 152, 151 runs along the D3 underside from x = Wellenhoehe to 0, then
            ' down the right edge of the D4 strip.
            Temperaturverlauf_Kate.AddPoint(Punkt(152))
            Temperaturverlauf_Kate.AddPoint(Punkt(151))
            Detail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, Temperaturverlauf_Kate, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            Dim U_Wert_section_1_von As Vector2 = Punkt(200)
            Dim U_Wert_section_1_bis As Vector2 = Punkt(201)
            ' U1 takes Wirkungslaenge(1), the 170-to-51 distance, and U2 takes the 51-to-47
            ' distance; both pass 1.0 as the last argument.
            Detail.CreateUValueSection(U_Wert_section_1_von, U_Wert_section_1_bis, "U1", Wirkungslaenge(1), 1.0#)

            Dim U_Wert_section_2_von As Vector2 = Punkt(202)
            Dim U_Wert_section_2_bis As Vector2 = Punkt(203)
            Detail.CreateUValueSection(U_Wert_section_2_von, U_Wert_section_2_bis, "U2", Wirkungslaenge(2), 1.0#)

            ' ##### Berechnungsart #####
            Select Case Berechnungsart
                ' Item data 0 and 1 both select the temperature-field calculation, and 2 selects
                ' the ISO 10211 psi calculation. Any other value leaves the new detail's
                ' calculation type unchanged.
                Case 0, 1
                    Detail.CalculationType = Brivelin.PlugIns.PsiTherm.eCalculationType.Temperaturfeldberechnung
                Case 2
                    Detail.CalculationType = Brivelin.PlugIns.PsiTherm.eCalculationType.Psi_Wert_Berechnung_ISO_10211
            End Select

            ' ##### Masskette #####
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                ' Dimension chains are drawn only for item data 0 or 1, with offset -0.3 and
                ' labels AAW and AD.
                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            ' The heated-side resource text is placed twice, above the top layers and among the
            ' lower strips; the detail name goes at Punkt(212).
            Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.HAlign_CENTER)
            Text_einfuegen(Detail, Punkt(211), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.HAlign_CENTER)

            Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_107_004, Torvolio.CyGUI.Drawing.HAlignment.HAlign_CENTER)

            ' ##### Beschriftung großes Detail #####
            If Beschriftung Then
                ' Labels 1 to 10 are drawn only when the form's Beschriftung flag is set; SN and
                ' WO are passed unchanged to Fahne_einfuegen.
                Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(Detail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(Detail, Punkt(254), Punkt(255), "8", "SN")
                Fahne_einfuegen(Detail, Punkt(256), Punkt(257), "9", "SN")
                Fahne_einfuegen(Detail, Punkt(258), Punkt(259), "10", "SN")
            End If


            ' Zooming, activating the parent view and closing the form happen only if every step
            ' above succeeded.
            Detail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(Detail.ParentView)
            Me.Close()

        Catch ex As System.Exception
            ' Shows the message and stack trace; the form stays open, and anything already added
            ' to the detail is left in place.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

End Class
