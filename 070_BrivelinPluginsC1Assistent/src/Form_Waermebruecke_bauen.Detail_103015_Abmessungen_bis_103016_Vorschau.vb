' Builds two-dimensional thermal-bridge details in a PsiTherm view and prepares the form for a
' neighbouring detail number. Detail_103015_Abmessungen turns the thickness text boxes into corner
' coordinates and stores them in the form-level arrays Punkt and Wirkungslaenge.
' Detail_103015_Bauen calls it first, then reads those indices to create heat areas, boundary
' edges, U-value sections, dimension chains, texts and flags on a newly created view, and finally
' closes the form. Detail_103016_Setzen configures the layer selectors and thickness fields for
' detail 103016, and Detail_103016_Vorschau loads that detail's preview picture.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Punkt with every corner, anchor and label position that Detail_103015_Bauen reads, and
    ''' fills Wirkungslaenge with the two lengths passed to its U-value sections. The origin is the
    ''' inner top corner at x = 0, y = 0. The layers from fields 1, 2 and 3 stack downward from
    ''' there. In the comments below, B = -Dicke_Daemmung1 - Dicke_Putz1 is the underside of the
    ''' second layer, and the third layer ends at B - Dicke_Stahlbeton.
    ''' </summary>
    Private Sub Detail_103015_Abmessungen()
        Dim Dicke_Daemmung1 As Double
        Dim Dicke_Stahlbeton As Double
        Dim Dicke_Daemmung2 As Double
        Dim Dicke_Putz1 As Double
        Dim Dicke_Putz2 As Double
        Dim Dicke_Fenster As Double
        Dim Dicke_Decke As Double
        Dim Abstand_Auflager As Double
        Dim Daemmung As Double 'Vertikale Dämmung
        Dim Distanz As Double 'Hilfsabstand für Vertikale Dämmung

        ' CSng parses with the current culture and throws on empty or non-numeric text; the
        ' caller's Try turns that into a message box. Each value is rounded to Single before it
        ' widens to Double, so 0.1 arrives as about 0.10000000149.
        Dicke_Daemmung1 = CSng(Dicke_Material_1.Text)
        Dicke_Putz1 = CSng(Dicke_Material_2.Text)
        Dicke_Stahlbeton = CSng(Dicke_Material_3.Text)
        Dicke_Fenster = CSng(Dicke_Material_6.Text)
        Dicke_Daemmung2 = CSng(Dicke_Material_7.Text)
        Dicke_Putz2 = CSng(Dicke_Material_8.Text)
        ' Field 4 is not a layer of the stack; it only sets the width of the rectangle from
        ' Punkt(20) to Punkt(23). Fields 5 and 9 are not read here.
        Dicke_Decke = CSng(Dicke_Material_4.Text)
        ' These widths are fixed and do not depend on the fields; with Distanz1 = 0.07 and
        ' Abstand_Auflager = 0.11, the outer face lies at x = -0.18 in every build.
        Daemmung = 0.07                     'Breite des horizontalen Dämmung
        Distanz = 0.03                      'Breite des Abstandes zw. Decke und vert. Dämmung
        Abstand_Auflager = 0.11             'Abstand zw. vert. Dämmung und Decke
        Dim Distanz1 As Double = 0.07       'Distanz Fensteroberkante - Dämmung oben
        Dim Distanz2 As Double = 0.07       'Distanz Fensterunterkante - Dämmung unten
        Dim Dehnung As Double

        ' Dehnung is how far the drawing extends beyond the layer stack in each free direction:
        ' three times the combined width of fields 6, 7 and 8, but never below 1. Example: 0.01 +
        ' 0.175 + 0.1 = 0.285, times 3 is 0.855, so Dehnung = 1; with 0.05 + 0.6 + 0.2 = 0.85 it
        ' becomes 2.55.
        If (Dicke_Fenster + Dicke_Daemmung2 + Dicke_Putz2) * 3 > 1 Then
            Dehnung = (Dicke_Fenster + Dicke_Daemmung2 + Dicke_Putz2) * 3
        Else
            Dehnung = 1
        End If

        ' ReDim discards the points of any earlier build. Indices that are skipped, such as 0 and
        ' the gaps between groups, keep their default value.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Points 1 to 4 span the first two layers from x = 0 to x = Dehnung.
        Punkt(1) = New CyMath.Vector2(0, 0)
        Punkt(2) = New CyMath.Vector2(0, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(3) = New CyMath.Vector2(Dehnung, 0)
        Punkt(4) = New CyMath.Vector2(Dehnung, -Dicke_Daemmung1 - Dicke_Putz1)

        ' Points 5 to 10 split that rectangle at x = 0.02 into a narrow column and the rest.
        ' Points 6 and 9 mark the boundary between the layers at -Dicke_Daemmung1, and points 7
        ' and 10 mark the mid-height of the second layer.
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, -Dicke_Daemmung1)
        Punkt(7) = New CyMath.Vector2(0.02, -Dicke_Daemmung1 - Dicke_Putz1 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(9) = New CyMath.Vector2(Dehnung, -Dicke_Daemmung1)
        Punkt(10) = New CyMath.Vector2(Dehnung, -Dicke_Daemmung1 - Dicke_Putz1 / 2)

        ' This rectangle runs from x = 0 up to y = Dehnung, and its width is Dicke_Decke - 0.18;
        ' for example, 0.3 - 0.07 - 0.11 = 0.12. Punkt(21) repeats Punkt(1).
        Punkt(20) = New CyMath.Vector2(Dicke_Decke - Distanz1 - Abstand_Auflager, 0)
        Punkt(21) = New CyMath.Vector2(0, 0)
        Punkt(22) = New CyMath.Vector2(0, Dehnung)
        Punkt(23) = New CyMath.Vector2(Dicke_Decke - Distanz1 - Abstand_Auflager, Dehnung)

        ' The points up to 81 rise from B by fixed amounts of 0.05, 0.07, 0.09 or 0.11. Punkt(30)
        ' and Punkt(31) give Fensterstock1 a sloped lower edge, from B + 0.11 at x = -Distanz1
        ' down to B + 0.09 at x = -0.18 + Dicke_Putz2. Punkt(63) and Punkt(62) repeat that edge as
        ' the top of Fensterstockunten, so the two areas meet along it.
        Punkt(30) = New CyMath.Vector2(-Distanz1, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.06)
        Punkt(31) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.04)
        Punkt(32) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.04)
        Punkt(33) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, Dehnung)
        Punkt(34) = New CyMath.Vector2(-Distanz1, Dehnung)

        ' This strip lies between x = -Distanz1 and 0 and reaches from B + 0.07 up to y = Dehnung.
        ' Punkt(44) and Punkt(45) close the band from B + 0.05 to B + 0.07 beneath it.
        Punkt(40) = New CyMath.Vector2(0, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.02)
        Punkt(41) = New CyMath.Vector2(-Distanz1, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.02)
        Punkt(42) = New CyMath.Vector2(-Distanz1, Dehnung)
        Punkt(43) = New CyMath.Vector2(0, Dehnung)

        Punkt(44) = New CyMath.Vector2(0, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05)
        Punkt(45) = New CyMath.Vector2(-Distanz1, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05)

        ' Band from B to B + 0.05, between x = 0 and x = -0.18 + Dicke_Putz2.
        Punkt(50) = New CyMath.Vector2(0, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(51) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(52) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05)
        Punkt(53) = New CyMath.Vector2(0, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05)

        Punkt(60) = New CyMath.Vector2(-Distanz1, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05)
        Punkt(61) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05)
        Punkt(62) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.04)
        Punkt(63) = New CyMath.Vector2(-Distanz1, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.06)

        ' Points 100 to 133 tile the third layer, from B down to B - Dicke_Stahlbeton, in strips
        ' running left from x = Dehnung. The strip edges lie at -0.18 + Dicke_Putz2 +
        ' Dicke_Daemmung2 + Dicke_Fenster - 0.07, then -0.18 + Dicke_Putz2 + 0.10, then + 0.07,
        ' then -0.18 + Dicke_Putz2, then -0.18. The first two edges stay in this order only while
        ' Dicke_Daemmung2 + Dicke_Fenster is at least 0.17; for example, 0.175 + 0.01 leaves a
        ' strip 0.015 wide.
        Punkt(100) = New CyMath.Vector2(Dehnung, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(101) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2 + Dicke_Fenster - Distanz2, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(102) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2 + Dicke_Fenster - Distanz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(103) = New CyMath.Vector2(Dehnung, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)

        Punkt(105) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2 + Dicke_Fenster - Distanz2, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(106) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung + Distanz, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(107) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung + Distanz, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(108) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2 + Dicke_Fenster - Distanz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)

        Punkt(110) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung + Distanz, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(111) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(112) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(113) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung + Distanz, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)

        Punkt(120) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(121) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1)
        Punkt(122) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(123) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Daemmung, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)

        ' The leftmost column reaches from B + 0.09 down to the underside of the third layer. Its
        ' top edge coincides with the lower edge of Fensterstock1 from Punkt(32) to Punkt(31).
        Punkt(130) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.04)
        Punkt(131) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, -Dicke_Daemmung1 - Dicke_Putz1 + 0.05 + 0.04)
        Punkt(132) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(133) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)

        ' Points 160 to 183 form three columns below the third layer, each Dehnung tall. From
        ' right to left their widths are Dicke_Fenster, Dicke_Daemmung2 and Dicke_Putz2, and they
        ' end at x = -0.18.
        Punkt(160) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2 + Dicke_Fenster, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(161) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(162) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung)
        Punkt(163) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2 + Dicke_Fenster, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung)

        Punkt(170) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(171) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(172) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung)
        Punkt(173) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2 + Dicke_Daemmung2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung)

        Punkt(180) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(181) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton)
        Punkt(182) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung)
        Punkt(183) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung)

        ' End points of the two U-value sections. The section from 200 to 201 crosses the strip
        ' from 40 to 43 halfway up Dehnung. The section from 202 to 203 crosses all three lower
        ' columns at their mid-height.
        Punkt(200) = New CyMath.Vector2(0, Dehnung / 2)
        Punkt(201) = New CyMath.Vector2(-Distanz1, Dehnung / 2)
        Punkt(202) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager + Dicke_Fenster + Dicke_Daemmung2 + Dicke_Putz2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2)
        Punkt(203) = New CyMath.Vector2(-Distanz1 - Abstand_Auflager, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2)

        Punkt(210) = New CyMath.Vector2(Dehnung / 2, Dehnung / 2)                   'Text Beheizt XXX
        Punkt(211) = New CyMath.Vector2(Dehnung / 2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2)  'Text Beheizt XXX
        ' Centred between the outer face at x = -0.18 and the right edge at x = Dehnung, 0.3 above
        ' the top.
        Punkt(212) = New CyMath.Vector2((Punkt(33).x + (Punkt(3).x)) / 2, Punkt(33).y + 0.3)                        'Name der Konstruktion
        ' Both dimension chains lie on x = -0.18. The chain from 220 to 221 runs from B up to the
        ' top, and the chain from 222 to 223 runs from the bottom of the lower columns up to B, so
        ' the two meet at B.
        Punkt(220) = New CyMath.Vector2(Punkt(33).x, Punkt(50).y)                   'Messkette
        Punkt(221) = New CyMath.Vector2(Punkt(33).x, Punkt(33).y)                   'Messkette
        Punkt(222) = New CyMath.Vector2(Punkt(33).x, Punkt(182).y)                  'Messkette
        Punkt(223) = New CyMath.Vector2(Punkt(33).x, Punkt(50).y)                   'Messkette

        ' Each flag pairs an anchor in the middle of a layer with an end point outside the
        ' drawing. The ends are staggered by 0.08 so the leader lines stay apart: x offsets of
        ' 0.1, 0.18 and 0.26 above, and y offsets of -0.1, -0.18 and -0.26 below. Punkt(3).y is
        ' always 0, so 241, 243 and 245 lie at y = 0.2.
        Punkt(240) = New CyMath.Vector2(Dehnung / 2 + 0.1, Punkt(3).y - Dicke_Daemmung1 / 2)           'Beschriftung 1
        Punkt(241) = New CyMath.Vector2(Dehnung / 2 + 0.1, Punkt(3).y + 0.2)        'Beschriftung 1
        Punkt(242) = New CyMath.Vector2(Dehnung / 2 + 0.18, Punkt(3).y - Dicke_Daemmung1 - Dicke_Putz1 / 2)           'Beschriftung 2
        Punkt(243) = New CyMath.Vector2(Dehnung / 2 + 0.18, Punkt(3).y + 0.2)        'Beschriftung 2
        Punkt(244) = New CyMath.Vector2(Dehnung / 2 + 0.26, Punkt(3).y - Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton / 2)           'Beschriftung 3
        Punkt(245) = New CyMath.Vector2(Dehnung / 2 + 0.26, Punkt(3).y + 0.2)       'Beschriftung 3
        Punkt(246) = New CyMath.Vector2(-Distanz1 / 2, 0 + Dehnung / 2 + 0.2)       'Beschriftung 5
        Punkt(247) = New CyMath.Vector2(Punkt(40).x + 0.15, 0 + Dehnung / 2 + 0.2)  'Beschriftung 5
        Punkt(248) = New CyMath.Vector2(Punkt(160).x - Dicke_Fenster / 2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2 - 0.1)           'Beschriftung 6
        Punkt(249) = New CyMath.Vector2(Punkt(160).x + 0.1, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2 - 0.1)           'Beschriftung 6
        Punkt(250) = New CyMath.Vector2(Punkt(160).x - Dicke_Fenster - Dicke_Daemmung2 / 2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2 - 0.18)           'Beschriftung 7
        Punkt(251) = New CyMath.Vector2(Punkt(160).x + 0.1, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2 - 0.18)           'Beschriftung 7
        Punkt(252) = New CyMath.Vector2(Punkt(160).x - Dicke_Fenster - Dicke_Daemmung2 - Dicke_Putz2 / 2, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2 - 0.26)           'Beschriftung 8
        Punkt(253) = New CyMath.Vector2(Punkt(160).x + 0.1, -Dicke_Daemmung1 - Dicke_Putz1 - Dicke_Stahlbeton - Dehnung / 2 - 0.26)           'Beschriftung 8


        ' Wirkungslaenge(1) is the vertical extent from the top at y = Dehnung down to B.
        ' Wirkungslaenge(2) is the extent from B down to the bottom of the lower columns. With
        ' Dehnung = 1 and thicknesses of 0.05, 0.05 and 0.2, they are 1.10 and 1.20.
        Wirkungslaenge(1) = Dehnung + Dicke_Daemmung1 + Dicke_Putz1
        Wirkungslaenge(2) = Dicke_Stahlbeton + Dehnung

    End Sub

#Region "Detail bauen"
    ''' <summary>
    ''' Creates the detail in a new PsiTherm view, then zooms it, activates its parent view and
    ''' closes the form. Any exception, including a non-numeric thickness, appears in a message box
    ''' and leaves the form open. If no view is created, the method returns without a message and
    ''' the form also stays open.
    ''' </summary>
    Private Sub Detail_103015_Bauen()

        Try

            ' The item data of the selected entry decides the calculation type below, not the
            ' entry's position in the list.
            Dim Calculation_Type As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' This call must come before any Punkt index is read, because it re-dimensions and
            ' fills the array.
            Detail_103015_Abmessungen()

            'Detail erzeugen 
            Dim AppView As CyCore.IView = CyCore.Application.ActiveView
            Dim Detail As PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(AppView, 20)
            If Detail Is Nothing Then Exit Sub

            'Materialdefinition
            Dim Estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Putz1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Putz2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Decke_YTONG As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Fassade As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Fenster As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Sturz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Mauerwerk_Reste As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Nutzschicht As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            ' The material from Auswahl_Material_unsichtbar(0) fills only the strip RestMauer,
            ' while selector 0 fills only Betondecke and Fensterstock1.
            Dim Material_unsichtbar As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial

            'Wärmegebietsdefinition
            Dim Waermegebiet1 As New CyMath.Geo2D.Poly2
            ' Each polygon in this method lists its Punkt corners in order around its outline.
            Waermegebiet1.AddPoint(Punkt(5))
            Waermegebiet1.AddPoint(Punkt(6))
            Waermegebiet1.AddPoint(Punkt(9))
            Waermegebiet1.AddPoint(Punkt(3))
            Detail.CreateHeatArea(Waermegebiet1, Estrich, False, 1, False)

            Dim Waermegebiet2 As New CyMath.Geo2D.Poly2
            Waermegebiet2.AddPoint(Punkt(1))
            Waermegebiet2.AddPoint(Punkt(2))
            Waermegebiet2.AddPoint(Punkt(8))
            Waermegebiet2.AddPoint(Punkt(5))
            Detail.CreateHeatArea(Waermegebiet2, Daemmung, False, 0, False)
            ' Daemmung_einfuegen receives three corners here and at 206, 207 and 278, and four
            ' corners at 222 and 253. The calls at 206 and 207 meet at the mid-height points
            ' Punkt(7) and Punkt(10).
            Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            Dim Waermegebiet3 As New CyMath.Geo2D.Poly2
            Waermegebiet3.AddPoint(Punkt(6))
            Waermegebiet3.AddPoint(Punkt(8))
            Waermegebiet3.AddPoint(Punkt(4))
            Waermegebiet3.AddPoint(Punkt(9))
            Detail.CreateHeatArea(Waermegebiet3, Putz1, False, 1, False)
            Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))

            Dim Waermegebiet4 As New CyMath.Geo2D.Poly2
            Waermegebiet4.AddPoint(Punkt(40))
            Waermegebiet4.AddPoint(Punkt(41))
            Waermegebiet4.AddPoint(Punkt(42))
            Waermegebiet4.AddPoint(Punkt(43))
            Detail.CreateHeatArea(Waermegebiet4, Fassade, False, 1, True)

            Dim Waermegebiet5 As New CyMath.Geo2D.Poly2
            Waermegebiet5.AddPoint(Punkt(40))
            Waermegebiet5.AddPoint(Punkt(41))
            Waermegebiet5.AddPoint(Punkt(45))
            Waermegebiet5.AddPoint(Punkt(44))
            Detail.CreateHeatArea(Waermegebiet5, Putz1, False, 1, False)
            Daemmung_einfuegen(Detail, Punkt(40), Punkt(41), Punkt(44), Punkt(45))

            Dim Betondecke As New CyMath.Geo2D.Poly2
            Betondecke.AddPoint(Punkt(20))
            Betondecke.AddPoint(Punkt(21))
            Betondecke.AddPoint(Punkt(22))
            Betondecke.AddPoint(Punkt(23))
            ' Betondecke and Fensterstock1 are the only areas created with True as the third
            ' argument. Together with Waermegebiet4, they are the only ones with True as the last
            ' argument.
            Detail.CreateHeatArea(Betondecke, Nutzschicht, True, 2, True)

            Dim Fensterstock1 As New CyMath.Geo2D.Poly2
            Fensterstock1.AddPoint(Punkt(30))
            Fensterstock1.AddPoint(Punkt(31))
            Fensterstock1.AddPoint(Punkt(32))
            Fensterstock1.AddPoint(Punkt(33))
            Fensterstock1.AddPoint(Punkt(34))
            Detail.CreateHeatArea(Fensterstock1, Nutzschicht, True, 2, True)

            'Unterer Fensterwerkstoff
            Dim Sturzunten As New CyMath.Geo2D.Poly2
            Sturzunten.AddPoint(Punkt(50))
            Sturzunten.AddPoint(Punkt(51))
            Sturzunten.AddPoint(Punkt(52))
            Sturzunten.AddPoint(Punkt(53))
            Detail.CreateHeatArea(Sturzunten, Sturz, False, 1, False)

            Dim Fensterstockunten As New CyMath.Geo2D.Poly2
            Fensterstockunten.AddPoint(Punkt(60))
            Fensterstockunten.AddPoint(Punkt(61))
            Fensterstockunten.AddPoint(Punkt(62))
            Fensterstockunten.AddPoint(Punkt(63))
            Detail.CreateHeatArea(Fensterstockunten, Putz1, False, 1, False)
            Daemmung_einfuegen(Detail, Punkt(60), Punkt(61), Punkt(63), Punkt(62))

            'Materiallager1
            Dim GipsplattenMauer As New CyMath.Geo2D.Poly2
            GipsplattenMauer.AddPoint(Punkt(100))
            GipsplattenMauer.AddPoint(Punkt(101))
            GipsplattenMauer.AddPoint(Punkt(102))
            GipsplattenMauer.AddPoint(Punkt(103))
            ' From right to left, the strips of the third layer use selector 3, the hidden
            ' material, selector 2, selector 7 and selector 8.
            Detail.CreateHeatArea(GipsplattenMauer, Decke_YTONG, False, 2, False)

            Dim RestMauer As New CyMath.Geo2D.Poly2
            RestMauer.AddPoint(Punkt(105))
            RestMauer.AddPoint(Punkt(106))
            RestMauer.AddPoint(Punkt(107))
            RestMauer.AddPoint(Punkt(108))
            Detail.CreateHeatArea(RestMauer, Material_unsichtbar, False, 2, False)


            'Materiallager2
            Dim RestMauer2 As New CyMath.Geo2D.Poly2
            RestMauer2.AddPoint(Punkt(110))
            RestMauer2.AddPoint(Punkt(111))
            RestMauer2.AddPoint(Punkt(112))
            RestMauer2.AddPoint(Punkt(113))
            Detail.CreateHeatArea(RestMauer2, Putz2, False, 0, False)
            Daemmung_einfuegen(Detail, Punkt(110), Punkt(113), Punkt(111))

            'Oberer Fensterwerkstoff
            Dim Sturzoben As New CyMath.Geo2D.Poly2
            Sturzoben.AddPoint(Punkt(120))
            Sturzoben.AddPoint(Punkt(121))
            Sturzoben.AddPoint(Punkt(122))
            Sturzoben.AddPoint(Punkt(123))
            Detail.CreateHeatArea(Sturzoben, Sturz, False, 1, False)

            Dim Fensterstockoben As New CyMath.Geo2D.Poly2
            Fensterstockoben.AddPoint(Punkt(130))
            Fensterstockoben.AddPoint(Punkt(131))
            Fensterstockoben.AddPoint(Punkt(132))
            Fensterstockoben.AddPoint(Punkt(133))
            Detail.CreateHeatArea(Fensterstockoben, Mauerwerk_Reste, False, 0, False)

            Dim Mauerwerk As New CyMath.Geo2D.Poly2
            Mauerwerk.AddPoint(Punkt(160))
            Mauerwerk.AddPoint(Punkt(161))
            Mauerwerk.AddPoint(Punkt(162))
            Mauerwerk.AddPoint(Punkt(163))
            ' The three lower columns use selectors 6, 7 and 8, matching the fields 6, 7 and 8
            ' that set their widths.
            Detail.CreateHeatArea(Mauerwerk, Fenster, False, 0, False)

            Dim Mauerwerk_Etage11 As New CyMath.Geo2D.Poly2
            Mauerwerk_Etage11.AddPoint(Punkt(170))
            Mauerwerk_Etage11.AddPoint(Punkt(171))
            Mauerwerk_Etage11.AddPoint(Punkt(172))
            Mauerwerk_Etage11.AddPoint(Punkt(173))
            Detail.CreateHeatArea(Mauerwerk_Etage11, Sturz, False, 2, False)

            Dim Mauerwerk_Etage12 As New CyMath.Geo2D.Poly2
            Mauerwerk_Etage12.AddPoint(Punkt(180))
            Mauerwerk_Etage12.AddPoint(Punkt(181))
            Mauerwerk_Etage12.AddPoint(Punkt(182))
            Mauerwerk_Etage12.AddPoint(Punkt(183))
            Detail.CreateHeatArea(Mauerwerk_Etage12, Mauerwerk_Reste, False, 0, False)

            ' Randbedingung anlegen
            Dim Kante_aussen As New CyMath.Geo2D.Poly2
            ' The outside edge starts at the bottom of the leftmost column and climbs the face x =
            ' -0.18 to B + 0.09. It then runs across to Punkt(31), along the sloped edge to
            ' Punkt(30), and up x = -Distanz1 to the top.
            Kante_aussen.AddPoint(Punkt(182))
            Kante_aussen.AddPoint(Punkt(32))
            Kante_aussen.AddPoint(Punkt(31))
            Kante_aussen.AddPoint(Punkt(30))
            Kante_aussen.AddPoint(Punkt(34))
            Detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Kante_aussen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Kante_innen1 As New CyMath.Geo2D.Poly2
            ' The inside edges follow x = 0 and y = 0 from the origin, then the underside of the
            ' third layer from x = Dehnung to the lower columns, then the right face of those
            ' columns. All four edges use the RB_Innen_2 settings.
            Kante_innen1.AddPoint(Punkt(22))
            Kante_innen1.AddPoint(Punkt(1))
            Detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Kante_innen1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Kante_innen2 As New CyMath.Geo2D.Poly2
            Kante_innen2.AddPoint(Punkt(1))
            Kante_innen2.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Kante_innen2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Kante_innen3 As New CyMath.Geo2D.Poly2
            Kante_innen3.AddPoint(Punkt(103))
            Kante_innen3.AddPoint(Punkt(160))
            Detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Kante_innen3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Kante_innen4 As New CyMath.Geo2D.Poly2
            Kante_innen4.AddPoint(Punkt(160))
            Kante_innen4.AddPoint(Punkt(163))
            Detail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Kante_innen4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' U-Wert Rahmen einfügen
            Detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            Detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            ' Values 0 and 1 both select Temperature, and 2 selects TemperatureRadiation. Any
            ' other value leaves CalculationType unchanged.
            Select Case Calculation_Type
                Case 0, 1
                    Detail.CalculationType = PlugIns.PsiTherm.eCalculationType.Temperature
                Case 2
                    Detail.CalculationType = PlugIns.PsiTherm.eCalculationType.TemperatureRadiation
            End Select

            ' Both chains are drawn only for types 0 and 1, each with an offset of -0.3 from x =
            ' -0.18.
            If Calculation_Type = 0 Or Calculation_Type = 1 Then
                'Masskette einfügen (nur beim Temperaturdetail, weil nicht schön.
                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AW") 'Oberer Abschnitt
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AAW") 'Unterer Abschnitt
            End If

            'Texte setzen
            Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center) 'Text Beheizt
            Text_einfuegen(Detail, Punkt(211), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center) 'Text Beheizt
            Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_103_015, CyGUI.Drawing.HAlignment.Center) 'Name der Konstruktion

            ' The flags are numbered 1, 2, 3, 5, 6, 7 and 8, each matching the selector of the
            ' area its anchor sits in. There is no flag 4, since selector 4 supplies no area.
            If Beschriftung = True Then
                'Beschriftung einfügen
                Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "5", "WO")
                Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "6", "WO")
                Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "7", "WO")
                Fahne_einfuegen(Detail, Punkt(252), Punkt(253), "8", "WO")
            End If

            ' Zooming and activation run only after every element has been added, and Me.Close is
            ' reached only when nothing has thrown.
            Detail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(Detail.ParentView)

            Me.Close()
        Catch Exception As Exception
            MsgBox(Exception.Message)
        End Try
    End Sub
#End Region

#Region "Detail setzen"
    ''' <summary>
    ''' Prepares the form for detail 103016. It sets the calculation options, enables nine layers,
    ''' assigns a material from the database to each selector, fills the nine thickness fields and
    ''' shows the template preview.
    ''' </summary>
    Private Sub Detail_103016_Setzen()
        Dim i As Integer
        ' The array bounds are 0 to 10, but only indices 1 to 9 are assigned.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        'Randbedingung setzen
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Schichtanzahl setzen
        i = 9
        ' The value 9 serves both as the count passed to the activation helpers and as the loop
        ' bound, so selectors 1 to 9 receive Material(1) to Material(9).
        Materialauswahl_aktivieren(i)
        Materialdicke_aktivieren(i)

        'Materialbelegung
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        ' Material_Putz fills both slot 6 and slot 9.
        Material(9) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        For iSchicht As Integer = 1 To i
            Auswahl_Material(iSchicht).InitMaterialSelector(Material(iSchicht))
        Next

        'Dicke_Material setzen
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.3, 0.24, 0.6)
        Materialdicke_5_setzen(0.0, 0.0, 0.0)
        Materialdicke_6_setzen(0.01, 0.002, 0.05)
        Materialdicke_7_setzen(0.175, 0.1, 0.6)
        Materialdicke_8_setzen(0.1, 0.05, 0.2)
        Materialdicke_9_setzen(0.015, 0.002, 0.05)

        Vorlage_Vorschau(103016)

    End Sub
#End Region

#Region "Detail Vorschau"
    ''' <summary>
    ''' Loads Bild_103016.png from PlugIns\C1Assistent below the application directory, replacing
    ''' backslashes with the platform separator. Image.FromFile throws if the file is missing, and
    ''' it keeps the file open while the image is in use.
    ''' </summary>
    Private Sub Detail_103016_Vorschau()

        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103016.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
#End Region

End Class
