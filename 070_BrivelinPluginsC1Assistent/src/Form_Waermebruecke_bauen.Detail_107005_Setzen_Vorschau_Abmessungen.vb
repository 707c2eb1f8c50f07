' Sets up and draws construction detail 107005 for the Form_Waermebruecke_bauen dialog.
' Detail_107005_Setzen fills nine material slots from the material database and gives each slot
' three thickness values. Detail_107005_Vorschau shows the preview picture for this detail.
' Detail_107005_Abmessungen reads the nine thicknesses back from Dicke_Material_1 to
' Dicke_Material_9, plus the slope from Wert_Neigung. From these it rebuilds the shared Punkt
' array of outline and helper points and the first two Wirkungslaenge entries. Slot number i ties
' Auswahl_Material(i), the Materialdicke_i_setzen call and Dicke_Material_i to the same layer.
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.PrilaZo

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prepares the dialog for this detail: activates nine slots, preselects one material per slot,
    ''' sets the three thickness values per slot and then hands the detail number to
    ''' Vorlage_Vorschau.
    ''' </summary>
    Private Sub Detail_107005_Setzen()

        ' The same count drives material activation, thickness activation and the initialisation
        ' loop, so all three cover slots 1 to 9.
        Dim Anzahl_Auswahl As Integer
        ' Declared with upper bound 10, so indices 0 to 10 exist; only 1 to 9 are filled and read
        ' below.
        Dim Material(10) As IAECMaterial
        Berechungsart_Setzen(1, True, False, False, False, False, False)
        Anzahl_Auswahl = 9
        Materialauswahl_aktivieren(Anzahl_Auswahl)
        Materialdicke_aktivieren(Anzahl_Auswahl)

        ' The slot order must match the thickness order in Detail_107005_Abmessungen: 1 screed, 2
        ' insulation, 3 reinforced concrete, 4 and 6 plaster, 5 masonry, 7 plasterboard, 8 wood, 9
        ' insulation. Plaster and insulation are each looked up twice, once per slot.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        ' Each slot's selector gets the material found at the same index, so reordering the
        ' lookups above changes which layer gets which material.
        For i As Integer = 1 To Anzahl_Auswahl
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In every call the first value lies between the second and third, e.g. slot 5 gets 0.3
        ' with 0.24 and 0.6. Slot 4 and slot 6 share the 0.002 to 0.05 span but start at 0.01 and
        ' 0.015.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.015, 0.01, 0.03)
        Materialdicke_8_setzen(0.02, 0.01, 0.05)
        Materialdicke_9_setzen(0.2, 0.1, 0.3)

        ' Uses the same detail number that appears in the preview image file name.
        Vorlage_Vorschau(107005)
    End Sub

    ''' <summary>
    ''' Loads the fixed preview picture for this detail into PictureBox_Vorschau.
    ''' </summary>
    Private Sub Detail_107005_Vorschau()
        ' The path is written with backslashes and then rewritten to the platform separator, so it
        ' resolves where the separator is '/'. Image.FromFile throws if the file is missing or not
        ' a valid image.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_107005.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Builds the drawing geometry from the current text box values. The origin is the top of the
    ''' screed at x = 0, y grows upwards, floor layers run to the right and the wall sits left of x
    ''' = 0. Many points are taken from earlier ones, so the order of assignments matters.
    ''' </summary>
    Private Sub Detail_107005_Abmessungen()

        Dim Dicke_Estrich, Dicke_Daemmung, Dicke_Beton, Dicke_Putz_aussen, Dicke_Mauerwerk As Double
        Dim Dicke_Putz_innen, Dicke_Gipskarton, Dicke_Holz_horizontal, Dicke_Holz_vertikal As Double
        ' CSng parses with the current culture and throws on text that is not a number. The value
        ' passes through Single precision, so 0.05 arrives as about 0.0500000007 in the Double.
        Dicke_Estrich = CSng(Dicke_Material_1.Text)
        Dicke_Daemmung = CSng(Dicke_Material_2.Text)
        Dicke_Beton = CSng(Dicke_Material_3.Text)
        Dicke_Putz_aussen = CSng(Dicke_Material_4.Text)
        Dicke_Mauerwerk = CSng(Dicke_Material_5.Text)
        Dicke_Putz_innen = CSng(Dicke_Material_6.Text)
        Dicke_Gipskarton = CSng(Dicke_Material_7.Text)
        ' Slot 8 supplies the vertical wood thickness and slot 9 the horizontal one; the two are
        ' used at different steps of the sloped part below.
        Dicke_Holz_vertikal = CSng(Dicke_Material_8.Text)
        Dicke_Holz_horizontal = CSng(Dicke_Material_9.Text)
        Dim Baual_Position As Double
        ' Total thickness of the three wall layers; with the default thicknesses 0.01 + 0.3 +
        ' 0.015 = 0.325. Subtracting it from 0 gives the wall's left face, so inner plaster,
        ' masonry and outer plaster end exactly at x = 0.
        Baual_Position = Dicke_Putz_aussen + Dicke_Mauerwerk + Dicke_Putz_innen

        Dim Luecken_Breite, Platten_Ueberstand, Hoehe_Decke, Dicke_Mauer_innen, Dicke_Gipsplatte As Double
        ' Fixed dimensions that are not read from the form, so the user cannot change them for
        ' this detail.
        Luecken_Breite = 0.05
        Platten_Ueberstand = 0.05
        Hoehe_Decke = 0.25
        Dicke_Mauer_innen = 0.07
        Dicke_Gipsplatte = 0.05

        Dim Bahn_Breite, Bahn_Hoehe, Hoehe_Wand_rechts, Luecken_Breite_Wand_innen, Neigung As Double
        Dim Bahn_Breite_oberer_Einfassrahmen, Versatz_Fenster_oben As Double
        Bahn_Breite = 0.12
        Bahn_Hoehe = 0.12
        Hoehe_Wand_rechts = 0.52
        Luecken_Breite_Wand_innen = 0.06
        Bahn_Breite_oberer_Einfassrahmen = 0.02
        Versatz_Fenster_oben = 0.4
        ' The slope is added to with 90, 180 and 270 in the helper calls below, giving directions
        ' across and against the slope.
        Neigung = CSng(Wert_Neigung.Text)
        Dim Breite_Bauteil As Double
        ' Width of the drawn part is three times the wall thickness, but never less than 1:
        ' defaults give 0.325 * 3 = 0.975, so 1 is used; a 0.36 masonry layer gives 0.385 * 3 =
        ' 1.155.
        If (Dicke_Putz_aussen + Dicke_Mauerwerk + Dicke_Putz_innen) * 3 > 1 Then
            Breite_Bauteil = (Dicke_Putz_aussen + Dicke_Mauerwerk + Dicke_Putz_innen) * 3
        Else
            Breite_Bauteil = 1
        End If

        ' ReDim without Preserve discards every point from a previous call, so all points this
        ' detail needs must be set again below. Index 300 is the upper bound and the highest index
        ' set here is 257.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(4)

        ' Points 1 to 4 enclose screed plus insulation from x = 0 to Breite_Bauteil; with defaults
        ' the bottom is at y = -0.05 - 0.05 = -0.1.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(3) = New Vector2(Breite_Bauteil, 0)
        Punkt(4) = New Vector2(Breite_Bauteil, 0 - Dicke_Estrich - Dicke_Daemmung)

        ' Points 5 to 10 sit at x = 0.02 and on the right edge at the screed bottom and at
        ' mid-insulation depth, so they split the floor build-up into its layers.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke_Estrich)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_Estrich - Dicke_Daemmung / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(9) = New Vector2(Breite_Bauteil, 0 - Dicke_Estrich)
        Punkt(10) = New Vector2(Breite_Bauteil, 0 - Dicke_Estrich - Dicke_Daemmung / 2)

        ' Slab outline: it starts left of x = 0 at the wall face plus inner plaster, inner wall
        ' and gypsum board. With defaults that is -0.325 + 0.015 + 0.07 + 0.05 = -0.19, and the
        ' slab runs from y = -0.1 down to -0.3.
        Punkt(20) = New Vector2(0 + Breite_Bauteil, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(21) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(22) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(23) = New Vector2(0 + Breite_Bauteil, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        ' Square of side 0.12 centred 0.06 right of the slab's left end and sitting 0.52 above the
        ' slab top; with defaults x spans -0.19 to -0.07 and y spans 0.42 to 0.54.
        Punkt(30) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte + Luecken_Breite_Wand_innen - Bahn_Breite / 2, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts + Bahn_Hoehe)
        Punkt(31) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte + Luecken_Breite_Wand_innen + Bahn_Breite / 2, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts + Bahn_Hoehe)
        Punkt(32) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte + Luecken_Breite_Wand_innen + Bahn_Breite / 2, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(33) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte + Luecken_Breite_Wand_innen - Bahn_Breite / 2, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)

        ' The sloped build-up starts at the top-left corner of that square. Each following point
        ' is derived from the one before along the slope, across it (plus 90 or 270) or back along
        ' it (plus 180), so the sequence cannot be reordered.
        Punkt(40) = Punkt(30)
        Punkt(41) = New Vector2(Punkt_Polar(Neigung + 270, Bahn_Breite_oberer_Einfassrahmen, Punkt(40)))
        Punkt(42) = New Vector2(Punkt_YWert_Winkel(Neigung, Punkt(40).y - Punkt(41).y, Punkt(41)))
        Punkt(43) = New Vector2(Punkt_XWert_Winkel(Neigung, 0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte + Luecken_Breite_Wand_innen + Bahn_Breite / 2 - Punkt(42).x, Punkt(42)))
        Punkt(44) = New Vector2(Punkt_XWert_Winkel(Neigung, 0 - Dicke_Putz_aussen - Punkt(43).x, Punkt(43)))
        Punkt(45) = New Vector2(Punkt_XWert_Winkel(Neigung, 0 - Punkt(44).x, Punkt(44)))
        ' Runs the full component width along the slope and then across it by the horizontal wood
        ' thickness, giving the far end of the layer.
        Punkt(46) = New Vector2(Punkt_Polar(Neigung, Breite_Bauteil, Punkt(45)))
        Punkt(47) = New Vector2(Punkt_Polar(Neigung + 90, Dicke_Holz_horizontal, Punkt(46)))
        ' Steps back from the far end by the horizontal distance to point 40, then by gypsum
        ' board, inner wall, inner plaster and finally the fixed 0.4 offset. This places the layer
        ' joints over the vertical wall layers.
        Punkt(48) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(47).x - Punkt(40).x, Punkt(47)))
        Punkt(49) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Dicke_Gipsplatte, Punkt(48)))
        Punkt(50) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Dicke_Mauer_innen, Punkt(49)))
        Punkt(51) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Dicke_Putz_innen, Punkt(50)))
        Punkt(52) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Versatz_Fenster_oben, Punkt(51)))
        Punkt(53) = New Vector2(Punkt_Polar(Neigung + 270, Dicke_Holz_horizontal, Punkt(52)))
        Punkt(54) = New Vector2(Punkt_XWert_Winkel(Neigung, Punkt(51).x - Punkt(53).x, Punkt(53)))
        ' Points 55 to 58 offset the far end by plasterboard and then vertical wood thickness, and
        ' take both back to the x of point 1, which is x = 0.
        Punkt(55) = New Vector2(Punkt_Polar(Neigung + 270, Dicke_Gipskarton, Punkt(46)))
        Punkt(56) = New Vector2(Punkt_Polar(Neigung + 270, Dicke_Holz_vertikal, Punkt(55)))
        Punkt(57) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(55).x - Punkt(1).x, Punkt(55)))
        Punkt(58) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(56).x - Punkt(1).x, Punkt(56)))

        ' Reuses the sloped points 44 and 45 and closes the outer plaster strip down to the slab
        ' top between x = -Dicke_Putz_aussen and x = 0.
        Punkt(70) = Punkt(44)
        Punkt(71) = Punkt(45)
        Punkt(72) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk + Dicke_Putz_aussen, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(73) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung)

        ' Outlines above the slab at the masonry level, 0.05 in from the masonry faces. Their
        ' lower edge sits Hoehe_Decke - Luecken_Breite below the upper line, with defaults at y =
        ' 0.42 - 0.25 + 0.05 = 0.22.
        Punkt(80) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk - Luecken_Breite, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(81) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(82) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(83) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk - Luecken_Breite, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts - Hoehe_Decke + Luecken_Breite)
        Punkt(85) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(86) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Luecken_Breite, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(87) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Luecken_Breite, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts - Hoehe_Decke + Luecken_Breite)
        Punkt(88) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(90) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Luecken_Breite + Platten_Ueberstand, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(91) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk - Luecken_Breite, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(92) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk - Luecken_Breite, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts - Hoehe_Decke + Luecken_Breite)
        Punkt(93) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Luecken_Breite + Platten_Ueberstand, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts - Hoehe_Decke + Luecken_Breite)

        ' Gypsum board strip, from x = -0.24 to -0.19 with defaults: the upper part ends at sloped
        ' points 48 and 49, the lower part spans the slab depth.
        Punkt(110) = Punkt(49)
        Punkt(111) = Punkt(48)
        Punkt(112) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(113) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)

        Punkt(115) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(116) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(117) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen + Dicke_Gipsplatte, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(118) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        ' Same pattern for the inner wall strip, one layer further left (defaults x = -0.31 to
        ' -0.24), ending at sloped points 49 and 50.
        Punkt(120) = Punkt(50)
        Punkt(121) = Punkt(49)
        Punkt(122) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(123) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung + Hoehe_Wand_rechts)
        Punkt(125) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(126) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen, 0 - Dicke_Estrich - Dicke_Daemmung)
        Punkt(127) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauer_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(128) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        ' Inner plaster strip, ending at sloped points 50 and 51 above and at the wall face at
        ' slab bottom.
        Punkt(130) = Punkt(51)
        Punkt(131) = Punkt(50)
        Punkt(132) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(133) = New Vector2(0 - Baual_Position, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        ' Wall below the slab, drawn Breite_Bauteil deep: points 150 to 153 outer plaster, 160 to
        ' 163 masonry, 170 to 173 inner plaster. With defaults y runs from -0.3 to -1.3.
        Punkt(150) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil)
        Punkt(151) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk + Dicke_Putz_aussen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil)
        Punkt(152) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk + Dicke_Putz_aussen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(153) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        Punkt(160) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil)
        Punkt(161) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil)
        Punkt(162) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(163) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        Punkt(170) = New Vector2(0 - Baual_Position, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil)
        Punkt(171) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil)
        Punkt(172) = New Vector2(0 - Baual_Position + Dicke_Putz_innen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)
        Punkt(173) = New Vector2(0 - Baual_Position, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton)

        ' Points 200 and 201 cross the lower wall halfway down its depth, and 202 and 203 lie half
        ' the component width back along the slope from points 56 and 47.
        Punkt(200) = New Vector2(0 - Baual_Position + Dicke_Putz_innen + Dicke_Mauerwerk + Dicke_Putz_aussen, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2)
        Punkt(201) = New Vector2(0 - Baual_Position, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2)
        Punkt(202) = New Vector2(Punkt_Polar(Neigung + 180, Breite_Bauteil / 2, Punkt(56)))
        Punkt(203) = New Vector2(Punkt_Polar(Neigung + 180, Breite_Bauteil / 2, Punkt(47)))

        ' Points 210 and 211 share x = Breite_Bauteil / 2. Point 212 is centred between the wall's
        ' left face and the slab's right end, 0.3 above point 47, so it depends on points 170, 23
        ' and 47 being set first.
        Punkt(210) = New Vector2(Breite_Bauteil / 2, 0.4)
        Punkt(211) = New Vector2(Breite_Bauteil / 2, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2)
        Punkt(212) = New Vector2((Punkt(170).x + Punkt(23).x) / 2, Punkt(47).y + 0.3)

        ' Endpoint pairs for the two lengths below: wall bottom to sloped point 51, and 51 to the
        ' far end 47.
        Punkt(220) = Punkt(170)
        Punkt(221) = Punkt(51)
        Punkt(222) = Punkt(51)
        Punkt(223) = Punkt(47)

        ' Pairs for the floor layers: each first point sits at the middle depth of screed,
        ' insulation or concrete, and its partner 0.2 above the top. Their x values are spaced
        ' 0.08 apart so the pairs do not overlap.
        Punkt(240) = New Vector2(Breite_Bauteil / 2 + 0.1, Punkt(3).y - Dicke_Estrich / 2)
        Punkt(241) = New Vector2(Breite_Bauteil / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Breite_Bauteil / 2 + 0.18, Punkt(3).y - Dicke_Estrich - Dicke_Daemmung / 2)
        Punkt(243) = New Vector2(Breite_Bauteil / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Breite_Bauteil / 2 + 0.26, Punkt(3).y - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton / 2)
        Punkt(245) = New Vector2(Breite_Bauteil / 2 + 0.26, Punkt(3).y + 0.2)
        ' Same scheme for the three wall layers. The first point is at each layer's middle
        ' measured from the outer face x of point 151, the second 0.125 beyond it. The heights
        ' step by 0.08 from 0.1 above the lower wall's mid line.
        Punkt(246) = New Vector2(Punkt(151).x - Dicke_Putz_aussen / 2, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(151).x + 0.125, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(151).x - Dicke_Putz_aussen - Dicke_Mauerwerk / 2, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(151).x + 0.125, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(151).x - Dicke_Putz_aussen - Dicke_Mauerwerk - Dicke_Putz_innen / 2, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(151).x + 0.125, 0 - Dicke_Estrich - Dicke_Daemmung - Dicke_Beton - Breite_Bauteil / 2 + 0.26)
        ' Pairs for plasterboard and the two wood layers, measured from the y of point 170 with
        ' the same 0.1, 0.18 and 0.26 x offsets as the floor pairs.
        Punkt(252) = New Vector2(Breite_Bauteil / 2 + 0.1, Punkt(170).y - Dicke_Gipskarton / 2)
        Punkt(253) = New Vector2(Breite_Bauteil / 2 + 0.1, Punkt(170).y + 0.2)
        Punkt(254) = New Vector2(Breite_Bauteil / 2 + 0.18, Punkt(170).y - Dicke_Gipskarton - Dicke_Holz_vertikal / 2)
        Punkt(255) = New Vector2(Breite_Bauteil / 2 + 0.18, Punkt(170).y + 0.2)
        Punkt(256) = New Vector2(Breite_Bauteil / 2 + 0.26, Punkt(170).y - Dicke_Gipskarton - Dicke_Holz_vertikal - Dicke_Holz_horizontal / 2)
        Punkt(257) = New Vector2(Breite_Bauteil / 2 + 0.26, Punkt(170).y + 0.2)

        ' Only entries 1 and 2 of Wirkungslaenge are set here; both depend on the sloped chain, so
        ' any change to Neigung or to thicknesses 4 to 9 changes them.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class
