' Turns the thicknesses typed into the form into a 2D heat-flow model of detail 103014, and
' prepares the material selectors, thickness defaults and preview picture for detail 103015.
' Detail_103014_Abmessungen fills the form-level Punkt and Wirkungslaenge arrays with corner
' points and effective lengths. Detail_103014_Bauen then reads those points by fixed index to
' build heat areas, boundaries, U-value sections, dimension chains, texts and flags in a new
' PsiTherm view, so Abmessungen must run first. Detail_103015_Setzen fills the selectors and
' thickness ranges and hands the detail number to Vorlage_Vorschau, while Detail_103015_Vorschau
' loads the matching image.
Imports Microsoft.VisualBasic.Compatibility
Imports Brivelin.PlugIns
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Computes every corner point of detail 103014 from the thickness text boxes. Boxes 1–4 and
    ''' 6–9 are read. The results go into the shared Punkt array in numbered groups, one group per
    ''' polygon or annotation built in Detail_103014_Bauen. Y runs negative downward from point 1 at
    ''' the origin, through Dicke_WDVS and then Dicke_Stahlbetondecke. There is no Try here, so a
    ''' failed text conversion goes up to the caller's handler.
    ''' </summary>
    Private Sub Detail_103014_Abmessungen()
        Dim Dicke_WDVS As Double, Dicke_Stahlbetondecke As Double, Dicke_Estrich As Double, Dicke_Putz_Kellerwand As Double, Dicke_Beton_Kellerwand As Double, Dicke_Daemmung_Kellerwand As Double, Dicke_Putz_KeDecke As Double, Dicke_Daemmung_KeDecke As Double
        Dim Breite_Sockelbereich As Double, Ueberstand_Daemmung_unten As Double, Hoehe_Kellerwand As Double, Hoehe_Luefter As Double
        ' CSng parses the text with the current culture's decimal separator and throws
        ' InvalidCastException on empty or non-numeric text. The value passes through Single
        ' before it is widened to Double.
        Dicke_WDVS = CSng(Dicke_Material_1.Text) '10cm
        Dicke_Stahlbetondecke = CSng(Dicke_Material_2.Text) '25cm
        Dicke_Estrich = CSng(Dicke_Material_3.Text) '5cm
        Dicke_Putz_Kellerwand = CSng(Dicke_Material_6.Text) '1,5cm
        Dicke_Beton_Kellerwand = CSng(Dicke_Material_7.Text) '25cm
        Dicke_Daemmung_Kellerwand = CSng(Dicke_Material_8.Text) '5cm
        Dicke_Putz_KeDecke = CSng(Dicke_Material_9.Text) '1,5cm
        ' Box 4, not box 9, feeds this value, so box numbers do not follow the order of the
        ' variables.
        Dicke_Daemmung_KeDecke = CSng(Dicke_Material_4.Text) '5cm
        Ueberstand_Daemmung_unten = 0.05
        ' Worked example with 0.015 for Putz and 0.05 for Daemmung: 0.015 + 0.05 - 0.035 gives
        ' 0.03.
        Hoehe_Kellerwand = Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand - 0.035
        Hoehe_Luefter = 0.07
        ' The base width is three times the sum of the four wall layers, but never less than 1.
        ' With 0.015 + 0.25 + 0.05 + 0.015 = 0.33 the product is 0.99, so 1 is used. With 0.3 of
        ' concrete the sum is 0.38 and the width becomes 1.14.
        If (Dicke_Putz_Kellerwand + Dicke_Beton_Kellerwand + Dicke_Daemmung_Kellerwand + Dicke_Putz_KeDecke) * 3 > 1 Then
            Breite_Sockelbereich = (Dicke_Putz_Kellerwand + Dicke_Beton_Kellerwand + Dicke_Daemmung_Kellerwand + Dicke_Putz_KeDecke) * 3
        Else
            Breite_Sockelbereich = 1
        End If
        ' ReDim without Preserve clears every earlier point, so any index not assigned below is
        ' Nothing. Indices run up to 255, which fits in 300. Wirkungslaenge only uses indices 1
        ' and 2.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        ' Points 1–10 outline the top layers. Points 1–4 are the outer corners. Points 5–8 lie on
        ' the line x = 0.02, which splits off a thin strip next to the y-axis. Points 7 and 10 sit
        ' at mid slab depth so the slab rectangle can be split in two.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(3) = New Vector2(Breite_Sockelbereich, 0)
        Punkt(4) = New Vector2(Breite_Sockelbereich, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Dicke_WDVS)
        Punkt(7) = New Vector2(0.02, -Dicke_WDVS - Dicke_Stahlbetondecke / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(9) = New Vector2(Breite_Sockelbereich, -Dicke_WDVS)
        Punkt(10) = New Vector2(Breite_Sockelbereich, -Dicke_WDVS - Dicke_Stahlbetondecke / 2)
        ' Points 20–23 form the rectangle for area A8, running from y = 0 to the base width. Its
        ' left x is Dicke_Daemmung_KeDecke - Hoehe_Luefter - Hoehe_Kellerwand. For example, 0.05 -
        ' 0.07 - 0.03 gives -0.05.
        Punkt(20) = New Vector2(Dicke_Daemmung_KeDecke - Hoehe_Luefter - Hoehe_Kellerwand, 0)
        Punkt(21) = New Vector2(0, 0)
        Punkt(22) = New Vector2(0, Breite_Sockelbereich)
        Punkt(23) = New Vector2(Dicke_Daemmung_KeDecke - Hoehe_Luefter - Hoehe_Kellerwand, Breite_Sockelbereich)
        ' Points 30–34 form the five-sided area A9. Points 30, 31 and 32 step up from the slab
        ' bottom line by 0.05 + 0.04 and 0.05 + 0.02, which gives the notch that area A12 later
        ' fills.
        Punkt(30) = New Vector2(-Hoehe_Luefter, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.04)
        Punkt(31) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.02)
        Punkt(32) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.02)
        Punkt(33) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, Breite_Sockelbereich)
        Punkt(34) = New Vector2(-Hoehe_Luefter, Breite_Sockelbereich)
        ' Points 40–43 form the strip A5, between x = -Hoehe_Luefter and the y-axis, from the slab
        ' bottom line up to the base width.
        Punkt(40) = New Vector2(0, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(41) = New Vector2(-Hoehe_Luefter, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(42) = New Vector2(-Hoehe_Luefter, Breite_Sockelbereich)
        Punkt(43) = New Vector2(0, Breite_Sockelbereich)
        ' Points 50–55 form the six-sided area A11. It reaches down by Dicke_Estrich plus the base
        ' width. Point 55 sits half a Hoehe_Luefter short of point 54, which gives a corner for
        ' the second Daemmung_einfuegen call.
        Punkt(50) = New Vector2(-Hoehe_Luefter, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05)
        Punkt(51) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05)
        Punkt(52) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(53) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(54) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(55) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand - Hoehe_Luefter / 2, -Dicke_WDVS - Dicke_Stahlbetondecke)
        ' Points 60–63 equal points 50, 51, 31 and 30, so area A12 closes exactly the gap between
        ' A11 and the notch of A9.
        Punkt(60) = New Vector2(-Hoehe_Luefter, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05)
        Punkt(61) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05)
        Punkt(62) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.02)
        Punkt(63) = New Vector2(-Hoehe_Luefter, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.04)
        ' Points 100–103 form area A14, from the x of point 101 out to the base width and one
        ' Dicke_Estrich deep. Point 101 lies Ueberstand_Daemmung_unten beyond the wall layers.
        Punkt(100) = New Vector2(Breite_Sockelbereich, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(101) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Ueberstand_Daemmung_unten, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(102) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Ueberstand_Daemmung_unten, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(103) = New Vector2(Breite_Sockelbereich, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        ' Points 120–123 form the strip A17. It is Ueberstand_Daemmung_unten wide and lies between
        ' point 121 and point 120, so it joins A11 to A14.
        Punkt(120) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Ueberstand_Daemmung_unten, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(121) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke)
        Punkt(122) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(123) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Ueberstand_Daemmung_unten, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        ' Points 130–133 form area A18, under the notch, down to the estrich bottom line. Points
        ' 180–183 continue the same x band below it.
        Punkt(130) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.02)
        Punkt(131) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke + 0.05 + 0.02)
        Punkt(132) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(133) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        ' Point 160 is the outermost x of the lower wall: the start x plus the four layer
        ' thicknesses. Groups 160, 170 and 180 then peel the layers off inward, one rectangle
        ' each, all one base width deep below the estrich line.
        Punkt(160) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Dicke_Beton_Kellerwand + Dicke_Putz_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(161) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Dicke_Beton_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(162) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Dicke_Beton_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(163) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Dicke_Beton_Kellerwand + Dicke_Putz_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(170) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Dicke_Beton_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(171) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(172) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(173) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke + Dicke_Daemmung_Kellerwand + Dicke_Beton_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(180) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(181) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich)
        Punkt(182) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        Punkt(183) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich)
        ' Points 200–203 are the endpoints of the two U-value sections. Points 200 and 201 cross
        ' strip A5 at half the base width. Points 202 and 203 span the whole lower wall at half
        ' its depth, and point 202 has the same x as point 160.
        Punkt(200) = New Vector2(0, Breite_Sockelbereich / 2)
        Punkt(201) = New Vector2(-Hoehe_Luefter, Breite_Sockelbereich / 2)
        Punkt(202) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand + Dicke_Putz_Kellerwand + Dicke_Beton_Kellerwand + Dicke_Daemmung_Kellerwand + Dicke_Putz_KeDecke, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2)
        Punkt(203) = New Vector2(-Hoehe_Luefter - Hoehe_Kellerwand, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2)
        ' Points 210 and 211 are the centres for the two text labels. Point 212 must be computed
        ' after points 33 and 3, because it centres the title between their x values and 0.3 above
        ' point 33.
        Punkt(210) = New Vector2(Breite_Sockelbereich / 2, Breite_Sockelbereich / 2)
        Punkt(211) = New Vector2(Breite_Sockelbereich / 2, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2)
        Punkt(212) = New Vector2((Punkt(33).x + Punkt(3).x) / 2, Punkt(33).y + 0.3)
        ' All dimension-chain points share the x of point 33. Points 220 and 223 are identical, so
        ' both chains end on the slab bottom line.
        Punkt(220) = New Vector2(Punkt(33).x, Punkt(54).y)
        Punkt(221) = New Vector2(Punkt(33).x, Punkt(33).y)
        Punkt(222) = New Vector2(Punkt(33).x, Punkt(182).y)
        Punkt(223) = New Vector2(Punkt(33).x, Punkt(54).y)
        ' Each flag gets a pair of points: an anchor in the middle of a layer, then a label point.
        ' The upper flags step right by 0.08 (+0.1, +0.18, +0.26) so their leader lines do not
        ' cross. The lower flags step down by 0.08, starting from the x of point 160.
        Punkt(240) = New Vector2(Breite_Sockelbereich / 2 + 0.1, Punkt(3).y - Dicke_WDVS / 2)
        Punkt(241) = New Vector2(Breite_Sockelbereich / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Breite_Sockelbereich / 2 + 0.18, Punkt(3).y - Dicke_WDVS - Dicke_Stahlbetondecke / 2)
        Punkt(243) = New Vector2(Breite_Sockelbereich / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Breite_Sockelbereich / 2 + 0.26, Punkt(3).y - Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich / 2)
        Punkt(245) = New Vector2(Breite_Sockelbereich / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(246) = New Vector2(-Hoehe_Luefter / 2, 0 + Breite_Sockelbereich / 2 + 0.2)
        Punkt(247) = New Vector2(Punkt(160).x + 0.1, 0 + Breite_Sockelbereich / 2 + 0.2)
        Punkt(248) = New Vector2(Punkt(160).x - Dicke_Putz_Kellerwand / 2, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.1)
        Punkt(249) = New Vector2(Punkt(160).x + 0.1, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.1)
        Punkt(250) = New Vector2(Punkt(160).x - Dicke_Putz_Kellerwand - Dicke_Beton_Kellerwand / 2, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.18)
        Punkt(251) = New Vector2(Punkt(160).x + 0.1, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.18)
        Punkt(252) = New Vector2(Punkt(160).x - Dicke_Putz_Kellerwand - Dicke_Beton_Kellerwand - Dicke_Daemmung_Kellerwand / 2, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.26)
        Punkt(253) = New Vector2(Punkt(160).x + 0.1, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.26)
        Punkt(254) = New Vector2(Punkt(160).x - Dicke_Putz_Kellerwand - Dicke_Beton_Kellerwand - Dicke_Daemmung_Kellerwand - Dicke_Putz_KeDecke / 2, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.34)
        Punkt(255) = New Vector2(Punkt(160).x + 0.1, -Dicke_WDVS - Dicke_Stahlbetondecke - Dicke_Estrich - Breite_Sockelbereich / 2 - 0.34)
        ' These are the effective lengths handed to the U-value sections. With a base width of 1,
        ' WDVS 0.1 and slab 0.25, U1 gets 1.35. With Estrich 0.05, U2 gets 1.05.
        Wirkungslaenge(1) = Breite_Sockelbereich + Dicke_WDVS + Dicke_Stahlbetondecke
        Wirkungslaenge(2) = Dicke_Estrich + Breite_Sockelbereich
    End Sub
    ''' <summary>
    ''' Builds detail 103014 in a new PsiTherm view from the points computed by
    ''' Detail_103014_Abmessungen. It sets the calculation type and annotations, then activates the
    ''' view and closes the form. Any exception is shown in a message box and leaves the form open.
    ''' </summary>
    Private Sub Detail_103014_Bauen()
        Try

            ' This is the item data stored with the selected entry, not the list index. Values 0
            ' and 1 select linear 2D and 2 selects radial 2D further below.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt access, because ReDim in that method replaces the array;
            ' otherwise earlier or Nothing points would be used.
            Detail_103014_Abmessungen()

            Dim view As IView = CyCore.Application.ActiveView
            ' If no view is created, the method leaves without building anything and the form
            ' stays open.
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
            If Detail Is Nothing Then Exit Sub

            ' Selector 2 feeds Daemmung, Estrich and Zwischenraum, so areas A2, A4 and A12 all get
            ' the material chosen in selector 2.
            Dim Material_Luft As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material_Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Estrich As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Zwischenraum As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Fenster As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_Putz As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_Beton As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_Mauerwerk_WDVS As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Material_Mauerwerk_Luft As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Material_Mauerwerk_Putz As IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim Material_Erde As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' Every area follows the same pattern: corner points are added in outline order to a
            ' Poly2, which is passed to CreateHeatArea with a material, two flags and a mesh
            ' density.
            Dim A1 As New Poly2
            A1.AddPoint(Punkt(5)) : A1.AddPoint(Punkt(6)) : A1.AddPoint(Punkt(9)) : A1.AddPoint(Punkt(3))
            Detail.CreateHeatArea(A1, Material_Luft, False, eMeshDensity.fein, False)
            Dim A2 As New Poly2
            A2.AddPoint(Punkt(1)) : A2.AddPoint(Punkt(2)) : A2.AddPoint(Punkt(8)) : A2.AddPoint(Punkt(5))
            Detail.CreateHeatArea(A2, Material_Daemmung, False, eMeshDensity.normal, False)
            ' Daemmung_einfuegen receives three corner points of the area just created.
            Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            Dim A4 As New Poly2
            A4.AddPoint(Punkt(6)) : A4.AddPoint(Punkt(8)) : A4.AddPoint(Punkt(4)) : A4.AddPoint(Punkt(9))
            Detail.CreateHeatArea(A4, Material_Estrich, False, eMeshDensity.fein, False)
            ' The two calls split rectangle A4 at its mid-depth points 7 and 10.
            Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))

            Dim A5 As New Poly2
            A5.AddPoint(Punkt(40)) : A5.AddPoint(Punkt(41)) : A5.AddPoint(Punkt(42)) : A5.AddPoint(Punkt(43))
            Detail.CreateHeatArea(A5, Material_Putz, False, eMeshDensity.fein, True)

            Dim A8 As New Poly2
            A8.AddPoint(Punkt(20)) : A8.AddPoint(Punkt(21)) : A8.AddPoint(Punkt(22)) : A8.AddPoint(Punkt(23))
            ' Both areas using Material_Erde, A8 and A9, pass True for both flags and use the
            ' finest mesh.
            Detail.CreateHeatArea(A8, Material_Erde, True, eMeshDensity.sehr_fein, True)

            Dim A9 As New Poly2
            A9.AddPoint(Punkt(30)) : A9.AddPoint(Punkt(31)) : A9.AddPoint(Punkt(32)) : A9.AddPoint(Punkt(33)) : A9.AddPoint(Punkt(34))
            Detail.CreateHeatArea(A9, Material_Erde, True, eMeshDensity.sehr_fein, True)


            Dim A11 As New Poly2
            A11.AddPoint(Punkt(50)) : A11.AddPoint(Punkt(51)) : A11.AddPoint(Punkt(52)) : A11.AddPoint(Punkt(53)) : A11.AddPoint(Punkt(54)) : A11.AddPoint(Punkt(55))
            ' Two Daemmung_einfuegen calls follow, each using three corners of A11, one for its
            ' upper end and one for its lower end.
            Detail.CreateHeatArea(A11, Material_Mauerwerk_Luft, False, eMeshDensity.fein, False)
            Daemmung_einfuegen(Detail, Punkt(55), Punkt(50), Punkt(51))
            Daemmung_einfuegen(Detail, Punkt(53), Punkt(54), Punkt(52))

            Dim A12 As New Poly2
            A12.AddPoint(Punkt(60)) : A12.AddPoint(Punkt(61)) : A12.AddPoint(Punkt(62)) : A12.AddPoint(Punkt(63))
            Detail.CreateHeatArea(A12, Material_Estrich, False, eMeshDensity.fein, False)

            Dim A14 As New Poly2
            A14.AddPoint(Punkt(100)) : A14.AddPoint(Punkt(101)) : A14.AddPoint(Punkt(102)) : A14.AddPoint(Punkt(103))
            Detail.CreateHeatArea(A14, Material_Fenster, False, eMeshDensity.sehr_fein, False)

            Dim A17 As New Poly2
            A17.AddPoint(Punkt(120)) : A17.AddPoint(Punkt(121)) : A17.AddPoint(Punkt(122)) : A17.AddPoint(Punkt(123))
            Detail.CreateHeatArea(A17, Material_Mauerwerk_WDVS, False, eMeshDensity.fein, False)

            Dim A18 As New Poly2
            A18.AddPoint(Punkt(130)) : A18.AddPoint(Punkt(131)) : A18.AddPoint(Punkt(132)) : A18.AddPoint(Punkt(133))
            Detail.CreateHeatArea(A18, Material_Mauerwerk_Putz, False, eMeshDensity.normal, False)

            Dim A20 As New Poly2
            A20.AddPoint(Punkt(160)) : A20.AddPoint(Punkt(161)) : A20.AddPoint(Punkt(162)) : A20.AddPoint(Punkt(163))
            Detail.CreateHeatArea(A20, Material_Beton, False, eMeshDensity.normal, False)

            Dim A22 As New Poly2
            A22.AddPoint(Punkt(170)) : A22.AddPoint(Punkt(171)) : A22.AddPoint(Punkt(172)) : A22.AddPoint(Punkt(173))
            Detail.CreateHeatArea(A22, Material_Mauerwerk_WDVS, False, eMeshDensity.sehr_fein, False)

            Dim A24 As New Poly2
            A24.AddPoint(Punkt(180)) : A24.AddPoint(Punkt(181)) : A24.AddPoint(Punkt(182)) : A24.AddPoint(Punkt(183))
            Detail.CreateHeatArea(A24, Material_Mauerwerk_Putz, False, eMeshDensity.normal, False)

            Dim RB_1 As New Poly2
            ' The outside boundary runs from the bottom of the lower wall (point 182), up through
            ' the notch (points 32, 31, 30), to the top of area A9 (point 34). It uses the
            ' RB_Aussen_1 settings.
            RB_1.AddPoint(Punkt(182)) : RB_1.AddPoint(Punkt(32)) : RB_1.AddPoint(Punkt(31)) : RB_1.AddPoint(Punkt(30)) : RB_1.AddPoint(Punkt(34))
            Detail.CreateHeatBoundary(BoundaryType.outside, RB_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim RB_2 As New Poly2
            RB_2.AddPoint(Punkt(22)) : RB_2.AddPoint(Punkt(1))
            ' RB_2 to RB_5 all reuse the RB_Innen_2 settings. RB_2 runs along the y-axis, RB_3
            ' along the top edge, RB_4 along the estrich bottom line and RB_5 down the outer face
            ' from point 160.
            Detail.CreateHeatBoundary(BoundaryType.inside, RB_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            Dim RB_3 As New Poly2
            RB_3.AddPoint(Punkt(1)) : RB_3.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(BoundaryType.inside, RB_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_4 As New Poly2
            RB_4.AddPoint(Punkt(103)) : RB_4.AddPoint(Punkt(160))
            Detail.CreateHeatBoundary(BoundaryType.inside, RB_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim RB_5 As New Poly2
            RB_5.AddPoint(Punkt(160)) : RB_5.AddPoint(Punkt(163))
            Detail.CreateHeatBoundary(BoundaryType.inside, RB_5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim U_1_von As Vector2 = Punkt(200), U_1_bis As Vector2 = Punkt(201)
            ' The section label and effective length come from Wirkungslaenge. U2 uses the section
            ' from point 202 to point 203 in the same way.
            Detail.CreateUValueSection(U_1_von, U_1_bis, "U1", Wirkungslaenge(1), 1)

            Dim U_2_von As Vector2 = Punkt(202), U_2_bis As Vector2 = Punkt(203)
            Detail.CreateUValueSection(U_2_von, U_2_bis, "U2", Wirkungslaenge(2), 1)

            ' Any value other than 0, 1 or 2 leaves CalculationType untouched.
            Select Case Berechnungsart
                Case 0, 1   'L2D
                    Detail.CalculationType = eCalculationType.Linear2D
                Case 2
                    Detail.CalculationType = eCalculationType.Radial2D
            End Select

            ' Dimension chains are only added for values 0 and 1. Both use a fixed offset of -0.3.
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then '=>L2D und L3D
                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AW")
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AAW")
            End If

            ' The two resource texts sit in the centres of the upper and lower regions. The detail
            ' name is placed above at point 212.
            Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(Detail, Punkt(211), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_103_014, CyGUI.Drawing.HAlignment.Center)

            ' Flags are drawn only when Beschriftung is True. Numbers 1–3 use "SN" and 5–9 use
            ' "WO"; there is no flag 4 in this detail.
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

            ' The view is zoomed and activated before the form closes.
            Detail.ZoomAll()

            CyCore.Application.OnMdiChildActivate(Detail.ParentView)
            Me.Close()

        Catch ex As Exception
            ' This also catches text conversion errors from Detail_103014_Abmessungen. The message
            ' and stack trace are shown and the form stays open.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the form with the default settings for detail 103015. In order, it sets the
    ''' calculation type, switches on eight material and thickness fields, fills the selectors, sets
    ''' the thickness values, then selects the preview.
    ''' </summary>
    Private Sub Detail_103015_Setzen()
        ' Datum: 2014-12-22
        ' Version: 0.1
        '
        ' Erläuterung
        ' Vorschlagseinstellung für Detail Nr. 103015: Wärmedämmung Fenster/Mauerwerk/Deckenanschluss

        Dim Anzahl_Materialien As Integer
        ' Has room for indices 0 to 10. Only indices 1 to 8 are filled and read.
        Dim Materialien(10) As IAECMaterial

        '****************
        'Berechnungsart
        Berechungsart_Setzen(1, False, False, False, False, False, False) '=> Vorschlagseinstellung

        'Setzen der auswählbaren Elemente
        Anzahl_Materialien = 8
        ' The same count, 8, limits both the active material selectors and the active thickness
        ' fields.
        Materialauswahl_aktivieren(Anzahl_Materialien)
        Materialdicke_aktivieren(Anzahl_Materialien)

        'Definition der Materialien
        Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich) 'Estrich (z.B.: Quarzsand_1400)
        ' Each slot is filled by looking up a material whose name is held in a form field. Slots 4
        ' and 7, and slots 6 and 8, look up the same name.
        Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung) 'Dämmmaterial (z.B.: WLG035)
        Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG) 'Decken-Ytongsteine
        Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM) 'Ytongsteine (Kern)
        Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster) 'Fenster (Rahmen)
        Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz) 'Putz_Leichtputz
        Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM) 'Ytongsteine (Kern)
        Materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Putz) 'Putz_Leichtputz

        'Setzen der Materialauswahlfelder
        For I As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(I).InitMaterialSelector(Materialien(I))
        Next I

        'Vorbelegung der Dicken
        Materialdicke_1_setzen(0.05, 0.03, 0.15)    '=> Vorbelegung Materialdicke 1     (Dicke der )
        Materialdicke_2_setzen(0.05, 0.03, 0.2)     '=> Vorbelegung Materialdicke 2     (Dicke der )
        Materialdicke_3_setzen(0.2, 0.1, 0.3)       '=> Vorbelegung Materialdicke 3     (Dicke der )
        Materialdicke_4_setzen(0.3, 0.24, 0.6)      '=> Vorbelegung Materialdicke 4     (Dicke der )
        Materialdicke_5_setzen(0.0, 0.0, 0.0)       '=> Vorbelegung Materialdicke 5     (Dicke der )
        Materialdicke_6_setzen(0.01, 0.002, 0.05)   '=> Vorbelegung Materialdicke 6     (Dicke der )
        Materialdicke_7_setzen(0.3, 0.24, 0.6)      '=> Vorbelegung Materialdicke 7     (Dicke der )
        Materialdicke_8_setzen(0.015, 0.002, 0.05)  '=> Vorbelegung Materialdicke 8     (Dicke der )

        'Setzen der Vorschau
        Vorlage_Vorschau(103015)    '=> Auswahl der richtigen Nr. des Detailanschlußes

    End Sub
    ''' <summary>
    ''' Loads the preview PNG from the PlugIns\C1Assistent folder under the application directory.
    ''' Backslashes are replaced with the platform separator so the path also works where that
    ''' separator differs. Image.FromFile throws if the file is missing and keeps the file locked
    ''' while the image is in use.
    ''' </summary>
    Private Sub Detail_103015_Vorschau()
        ' Datum: 2014-12-22
        ' Version: 0.1

        Me.PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103015.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

End Class
