' Builds the thermal-bridge model for detail 107005 in a new PsiTherm view, and prepares the
' form's inputs and preview for detail 107009. The 107009 setup enables six material selectors and
' thickness fields with preset values. Its dimension routine turns the entered thicknesses into
' the form-level Punkt coordinate array and the two Wirkungslaenge lengths. The build routine
' fills those arrays through its own dimension routine, then places heat areas, boundaries,
' U-value sections, dimension chains, texts and optional flags by Punkt index. It finally zooms,
' activates the new view and closes the form, or shows a message box on any exception.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Erklärung der Variablen"



#End Region

#Region "Detail"

    ''' <summary>
    ''' Creates the PsiTherm model of detail 107005. Coordinates come from Detail_107005_Abmessungen
    ''' and materials from the form's selectors. Every area, boundary, section, label and flag is
    ''' addressed by Punkt index, so the numbering here and in the dimension routine must stay in
    ''' step.
    ''' </summary>
    Private Sub Detail_107005_Bauen()

    ' Everything up to Me.Close runs inside this block, so any exception thrown along the way
    ' skips the closing and leaves the form open with a message box instead.
    Try   'Fehlerüberprüfung ob genug Informationen vorhanden


        ' The item data of the selected entry, not its position in the list, decides the
        ' calculation type; it is used twice at the end, to pick 2D or 3D and to decide on
        ' dimension chains.
        Dim Calculation_Type As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
        ' Fills Punkt and Wirkungslaenge before any of them is read below; otherwise every polygon
        ' would be drawn from whatever the arrays held before.
        Detail_107005_Abmessungen()


        Dim View As CyCore.IView
        View = CyCore.Application.ActiveView
        Dim PsiThermView As PsiTherm.IPsiDetailElement
        ' The new view is derived from the currently active application view and receives every
        ' heat area, boundary and annotation created below.
        PsiThermView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)  'Neue Ansicht in PsiTherm erstellen
        ' Without a view nothing can be built: the method returns quietly, no message appears and
        ' the form stays open.
        If PsiThermView Is Nothing Then Exit Sub


        'Material zur Verfügung stellen
        Dim Material_Beton, Material_Daemmung, Material_Beton_b, Material_Putz, Material_Holzstift, Material_Gipskarton, Material_Mauerwerk_c, Material_Mauerwerk_SK, Material_Luft_a, Material_Luft_d As IAECMaterial
        Dim RahmenUndSteherMaterial As IAECMaterial
        Dim Material_Luft_3 As IAECMaterial
        Dim Material_RB_innen As IAECMaterial
        Dim Material_RB_aussen As IAECMaterial


            ' Local material slots are filled from the visible selectors by index: selector 2
            ' supplies both Material_Mauerwerk_c and Material_Beton_b, and selector 0 supplies
            ' Material_Mauerwerk_SK. These locals share names such as Material_Putz with the
            ' members passed to FindMaterial in Detail_107009_Setzen, so they hide those members
            ' for the rest of this method.
            Material_Putz = Auswahl_Material(1).AecMaterial
            Material_Mauerwerk_c = Auswahl_Material(2).AecMaterial
            Material_Beton_b = Auswahl_Material(2).AecMaterial
            Material_Gipskarton = Auswahl_Material(3).AecMaterial
            Material_Holzstift = Auswahl_Material(4).AecMaterial
            Material_Beton = Auswahl_Material(5).AecMaterial
            Material_Daemmung = Auswahl_Material(6).AecMaterial
            Material_Luft_3 = Auswahl_Material(7).AecMaterial
            Material_Luft_a = Auswahl_Material(8).AecMaterial
            Material_Luft_d = Auswahl_Material(9).AecMaterial
            Material_Mauerwerk_SK = Auswahl_Material(0).AecMaterial

            ' Hidden selectors 0, 2 and 3 supply Material_RB_aussen, RahmenUndSteherMaterial and
            ' Material_RB_innen; hidden selector 1 is not read here.
            Material_RB_aussen = Auswahl_Material_unsichtbar(0).AecMaterial
            RahmenUndSteherMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Material_RB_innen_Wand As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial
            Material_RB_innen = Auswahl_Material_unsichtbar(3).AecMaterial

        'Zeichnen

        'Mit Rahmen--------------------------------------

        'Geometrie zeichnen Beginnend unten links:


        'Rahmen
        Dim Rahmen As Geo2D.Poly2 : Rahmen = New Geo2D.Poly2()
        ' Each polygon is built by adding Punkt entries in the order its outline is traversed,
        ' then passed to CreateHeatArea with one material and a mesh density; reordering the
        ' AddPoint calls changes the outline, not just the listing.
        Rahmen.AddPoint(Punkt(5)) : Rahmen.AddPoint(Punkt(6)) : Rahmen.AddPoint(Punkt(9)) : Rahmen.AddPoint(Punkt(3))
        PsiThermView.CreateHeatArea(Rahmen, Material_Putz, False, eMeshDensity.Normal, False)
        Dim M_innen_Dämmung As Geo2D.Poly2 : M_innen_Dämmung = New Geo2D.Poly2()
        M_innen_Dämmung.AddPoint(Punkt(1)) : M_innen_Dämmung.AddPoint(Punkt(2)) : M_innen_Dämmung.AddPoint(Punkt(8)) : M_innen_Dämmung.AddPoint(Punkt(5))
        PsiThermView.CreateHeatArea(M_innen_Dämmung, Material_Mauerwerk_c, False, eMeshDensity.Coarse, False)
        ' Daemmung_einfuegen often follows an area and takes some of its corner points. VB ignores
        ' case, so the differently spelled calls below reach the same method, which is called with
        ' both three and four points.
        Daemmung_einfuegen(PsiThermView, Punkt(1), Punkt(2), Punkt(5))
        Dim M_INNEN_DÄMMUNG_1 As Geo2D.Poly2
        M_INNEN_DÄMMUNG_1 = New Geo2D.Poly2()
        M_INNEN_DÄMMUNG_1.AddPoint(Punkt(6))
        M_INNEN_DÄMMUNG_1.AddPoint(Punkt(8))
        M_INNEN_DÄMMUNG_1.AddPoint(Punkt(4))
        M_INNEN_DÄMMUNG_1.AddPoint(Punkt(9))
        PsiThermView.CreateHeatArea(M_INNEN_DÄMMUNG_1, Material_Beton_b, False, eMeshDensity.Normal, False)
        Daemmung_einfuegen(PsiThermView, Punkt(8), Punkt(4), Punkt(10))
        Daemmung_einfuegen(PsiThermView, Punkt(7), Punkt(10), Punkt(9))
        'Geometrie RahmenUndSteher zeichnen
        Dim rUndS_unten As Geo2D.Poly2
        rUndS_unten = New Geo2D.Poly2()
        rUndS_unten.AddPoint(Punkt(20))
        rUndS_unten.AddPoint(Punkt(21))
        rUndS_unten.AddPoint(Punkt(22))
        rUndS_unten.AddPoint(Punkt(23))
        PsiThermView.CreateHeatArea(rUndS_unten, Material_Gipskarton, False, eMeshDensity.Fine, False)
        Dim rUndS_links As Geo2D.Poly2
        rUndS_links = New Geo2D.Poly2()
        rUndS_links.AddPoint(Punkt(30))
        rUndS_links.AddPoint(Punkt(31))
        rUndS_links.AddPoint(Punkt(32))
        rUndS_links.AddPoint(Punkt(33))
        PsiThermView.CreateHeatArea(rUndS_links, RahmenUndSteherMaterial, False, eMeshDensity.Coarse, False)

        Dim rUndS_rechts As Geo2D.Poly2
        rUndS_rechts = New Geo2D.Poly2()
        rUndS_rechts.AddPoint(Punkt(40))
        rUndS_rechts.AddPoint(Punkt(42))
        rUndS_rechts.AddPoint(Punkt(43))
        rUndS_rechts.AddPoint(Punkt(44))
        rUndS_rechts.AddPoint(Punkt(45))
        rUndS_rechts.AddPoint(Punkt(46))
        rUndS_rechts.AddPoint(Punkt(47))
        rUndS_rechts.AddPoint(Punkt(48))
        PsiThermView.CreateHeatArea(rUndS_rechts, Material_Luft_d, False, eMeshDensity.Fine, False)
        daemmung_einfuegen(PsiThermView, Punkt(42), Punkt(46), Punkt(48), Punkt(47))


        'RB
        Dim RB_aussen1 As Geo2D.Poly2
        RB_aussen1 = New Geo2D.Poly2()
        RB_aussen1.AddPoint(Punkt(51))
        RB_aussen1.AddPoint(Punkt(52))
        RB_aussen1.AddPoint(Punkt(53))
        RB_aussen1.AddPoint(Punkt(54))
        ' This is the only heat area created with True as the third argument; all others pass
        ' False.
        PsiThermView.CreateHeatArea(RB_aussen1, Material_Mauerwerk_SK, True, eMeshDensity.Fine, False)
        Dim RB_innen1 As Geo2D.Poly2
        RB_innen1 = New Geo2D.Poly2()
        RB_innen1.AddPoint(Punkt(55))
        RB_innen1.AddPoint(Punkt(56))
        ' The vertex order is 55, 56, 58, 57, so the outline runs from 56 to 58 before returning
        ' via 57; the same 58-56 edge later receives the inside boundary RB_Innen_1.
        RB_innen1.AddPoint(Punkt(58))
        RB_innen1.AddPoint(Punkt(57))
        PsiThermView.CreateHeatArea(RB_innen1, Material_Luft_3, False, eMeshDensity.Coarse, False)

        Dim Anschluss_Versprung As Geo2D.Poly2
        Anschluss_Versprung = New Geo2D.Poly2()
        Anschluss_Versprung.AddPoint(Punkt(46))
        Anschluss_Versprung.AddPoint(Punkt(55))
        Anschluss_Versprung.AddPoint(Punkt(57))
        Anschluss_Versprung.AddPoint(Punkt(45))
        ' This area shares edge 55-57 with RB_innen1 and edge 45-46 with rUndS_rechts, so the
        ' three areas meet along those edges.
        PsiThermView.CreateHeatArea(Anschluss_Versprung, Material_Luft_a, False, eMeshDensity.Coarse, False)


        'Rähmchen innen (Kante Putz);
        Dim M_INNEN_Rand_KantePutz As Geo2D.Poly2
        M_INNEN_Rand_KantePutz = New Geo2D.Poly2()
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(80))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(81))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(82))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(88))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(85))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(86))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(87))
        M_INNEN_Rand_KantePutz.AddPoint(Punkt(83))
        PsiThermView.CreateHeatArea(M_INNEN_Rand_KantePutz, Material_Beton, False, eMeshDensity.Fine, False)
        'Außen-Rähmchen-Putz
        Dim WDVS_Relief1 As Geo2D.Poly2
        WDVS_Relief1 = New Geo2D.Poly2()
        WDVS_Relief1.AddPoint(Punkt(86))
        WDVS_Relief1.AddPoint(Punkt(87))
        WDVS_Relief1.AddPoint(Punkt(93))
        WDVS_Relief1.AddPoint(Punkt(90))
        PsiThermView.CreateHeatArea(WDVS_Relief1, Material_RB_innen, False, eMeshDensity.Normal, False)
        DAEMMUNG_EINFUEGEN(PsiThermView, Punkt(86), Punkt(87), Punkt(90))


        Dim AUHEN_RB_KANTE_Putz As Geo2D.Poly2
        AUHEN_RB_KANTE_Putz = New Geo2D.Poly2()
        AUHEN_RB_KANTE_Putz.AddPoint(Punkt(90))
        AUHEN_RB_KANTE_Putz.AddPoint(Punkt(91))
        AUHEN_RB_KANTE_Putz.AddPoint(Punkt(92))
        AUHEN_RB_KANTE_Putz.AddPoint(Punkt(93))
        PsiThermView.CreateHeatArea(AUHEN_RB_KANTE_Putz, Material_RB_aussen, False, eMeshDensity.Fine, False)


        Dim Anschluss_DaemmeWohnungstrennende_Wand As Geo2D.Poly2
        Anschluss_DaemmeWohnungstrennende_Wand = New Geo2D.Poly2()
        Anschluss_DaemmeWohnungstrennende_Wand.AddPoint(Punkt(32))
        Anschluss_DaemmeWohnungstrennende_Wand.AddPoint(Punkt(81))
        Anschluss_DaemmeWohnungstrennende_Wand.AddPoint(Punkt(44))
        Anschluss_DaemmeWohnungstrennende_Wand.AddPoint(Punkt(42))
        Anschluss_DaemmeWohnungstrennende_Wand.AddPoint(Punkt(31))

        PsiThermView.CreateHeatArea(Anschluss_DaemmeWohnungstrennende_Wand, Material_RB_innen, False, eMeshDensity.Normal, False)

        Daemmung_einfuegen(PsiThermView, Punkt(81), Punkt(44), Punkt(32), Punkt(43))

        Dim WT_W_Relief1, WT_W_Relief2, WT_W_Relief3 As Geo2D.Poly2
        WT_W_Relief1 = New Geo2D.Poly2()
        WT_W_Relief1.AddPoint(Punkt(110))
        WT_W_Relief1.AddPoint(Punkt(111))
        WT_W_Relief1.AddPoint(Punkt(112))
        WT_W_Relief1.AddPoint(Punkt(113))
        PsiThermView.CreateHeatArea(WT_W_Relief1, Material_RB_innen, False, eMeshDensity.Normal, False)
        daemmung_einfuegen(PsiThermView, Punkt(111), Punkt(112), Punkt(110), Punkt(113))
        WT_W_Relief2 = New Geo2D.Poly2()
        WT_W_Relief2.AddPoint(Punkt(115))
        WT_W_Relief2.AddPoint(Punkt(116))
        WT_W_Relief2.AddPoint(Punkt(117))
        WT_W_Relief2.AddPoint(Punkt(118))
        PsiThermView.CreateHeatArea(WT_W_Relief2, Material_RB_innen, False, eMeshDensity.Normal, False)
        daemmung_einfuegen(PsiThermView, Punkt(116), Punkt(117), Punkt(115), Punkt(118))

        'Bereich oberer RB_unten
        Dim Bereich_oberer_RB As Geo2D.Poly2
        Bereich_oberer_RB = New Geo2D.Poly2()
        Bereich_oberer_RB.AddPoint(Punkt(120))
        Bereich_oberer_RB.AddPoint(Punkt(121))
        Bereich_oberer_RB.AddPoint(Punkt(122))
        Bereich_oberer_RB.AddPoint(Punkt(123))
        PsiThermView.CreateHeatArea(Bereich_oberer_RB, Material_Beton, False, eMeshDensity.Normal, False)

        WT_W_Relief3 = New Geo2D.Poly2()
        WT_W_Relief3.AddPoint(Punkt(125))
        WT_W_Relief3.AddPoint(Punkt(126))
        WT_W_Relief3.AddPoint(Punkt(127))
        WT_W_Relief3.AddPoint(Punkt(128))
        PsiThermView.CreateHeatArea(WT_W_Relief3, Material_Beton, False, eMeshDensity.Normal, False)

        'WDVS Relief 3 einfügen
        Dim WT_W_Relief4 As Geo2D.Poly2
        WT_W_Relief4 = New Geo2D.Poly2()
        WT_W_Relief4.AddPoint(Punkt(130))
        WT_W_Relief4.AddPoint(Punkt(131))
        WT_W_Relief4.AddPoint(Punkt(132))
        WT_W_Relief4.AddPoint(Punkt(133))
        PsiThermView.CreateHeatArea(WT_W_Relief4, Material_Daemmung, False, eMeshDensity.Coarse, False)
        Dim RB_Aussen_Relief1, RB_Aussen_Relief2 As Geo2D.Poly2

        'RB_Aussen_Relief1
        RB_Aussen_Relief1 = New Geo2D.Poly2()
        RB_Aussen_Relief1.AddPoint(Punkt(70))
        RB_Aussen_Relief1.AddPoint(Punkt(71))
        RB_Aussen_Relief1.AddPoint(Punkt(72))
        RB_Aussen_Relief1.AddPoint(Punkt(73))
        PsiThermView.CreateHeatArea(RB_Aussen_Relief1, Material_Holzstift, False, eMeshDensity.Coarse, False)
        'RB_Aussen_Relief2
        RB_Aussen_Relief2 = New Geo2D.Poly2()
        RB_Aussen_Relief2.AddPoint(Punkt(150))
        RB_Aussen_Relief2.AddPoint(Punkt(151))
        RB_Aussen_Relief2.AddPoint(Punkt(152))
        RB_Aussen_Relief2.AddPoint(Punkt(153))
        PsiThermView.CreateHeatArea(RB_Aussen_Relief2, Material_Holzstift, False, eMeshDensity.Coarse, False)
        Dim RB_Alu As Geo2D.Poly2

        'RB_Alu
        RB_Alu = New Geo2D.Poly2()
        RB_Alu.AddPoint(Punkt(160))
        RB_Alu.AddPoint(Punkt(161))
        RB_Alu.AddPoint(Punkt(162))
        RB_Alu.AddPoint(Punkt(163))
        PsiThermView.CreateHeatArea(RB_Alu, Material_Beton, False, eMeshDensity.Fine, False)

        'RB_Alu_Relief1
        Dim RB_Alu_Relief1 As Geo2D.Poly2
        RB_Alu_Relief1 = New Geo2D.Poly2()
        RB_Alu_Relief1.AddPoint(Punkt(170))
        RB_Alu_Relief1.AddPoint(Punkt(171))
        RB_Alu_Relief1.AddPoint(Punkt(172))
        RB_Alu_Relief1.AddPoint(Punkt(173))
        PsiThermView.CreateHeatArea(RB_Alu_Relief1, Material_Daemmung, False, eMeshDensity.Coarse, False)
        'RB_Aussen_Teil_1
        Dim WT_W_Relief5 As Geo2D.Poly2
        WT_W_Relief5 = New Geo2D.Poly2()
        WT_W_Relief5.AddPoint(Punkt(51))
        WT_W_Relief5.AddPoint(Punkt(170))
        ' Outside boundaries are open polylines, here the two-point segment from Punkt 51 to 170.
        ' Each one carries its own colour, text, Psi and f parameter set, here from the
        ' RB_Aussen_1 fields.
        PsiThermView.CreateHeatBoundary( _
            BoundaryType.outside, _
            WT_W_Relief5, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
        'RB_Aussen_Teil_2

        Dim RB_Alu_Fenster1 As Geo2D.Poly2
        RB_Alu_Fenster1 = New Geo2D.Poly2()
        RB_Alu_Fenster1.AddPoint(Punkt(51))
        RB_Alu_Fenster1.AddPoint(Punkt(47))
        PsiThermView.CreateHeatBoundary( _
                BoundaryType.outside, _
                RB_Alu_Fenster1, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

        'RB innen
        'RB_Innen_1_Teil_1
        Dim RB_Innen_1, RB_Innen_2 As Geo2D.Poly2

        RB_Innen_1 = New Geo2D.Poly2()
        RB_Innen_1.AddPoint(Punkt(58))
        RB_Innen_1.AddPoint(Punkt(56))
        PsiThermView.CreateHeatBoundary( _
                BoundaryType.inside, _
                RB_Innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
        'RB_Innen_1_Teil_2
        RB_Innen_2 = New Geo2D.Poly2()
        ' A three-point polyline from 58 via 1 to 3, so one inside boundary turns a corner while
        ' keeping a single parameter set.
        RB_Innen_2.AddPoint(Punkt(58))
        RB_Innen_2.AddPoint(Punkt(1))
        RB_Innen_2.AddPoint(Punkt(3))
        PsiThermView.CreateHeatBoundary( _
                BoundaryType.inside, _
                RB_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
        Dim RB_Innen_3 As Geo2D.Poly2

        'Einbau fehlendes Randbedingungsteil für RB_innen_2
        RB_Innen_3 = New Geo2D.Poly2()
        RB_Innen_3.AddPoint(Punkt(23))
        RB_Innen_3.AddPoint(Punkt(152))
        RB_Innen_3.AddPoint(Punkt(151))
        ' This third inside piece reuses the complete RB_Innen_2 parameter set, so both pieces
        ' show the same colour and text and get the same Psi and f values; changing the RB_Innen_2
        ' settings affects both.
        PsiThermView.CreateHeatBoundary( _
                BoundaryType.inside, _
                RB_Innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim U1, U2 As Vector2
        U1 = Punkt(200)
        U2 = Punkt(201)
        ' Each U-value section is drawn between two points and takes its length from
        ' Wirkungslaenge, so indices 1 and 2 of that array must be filled by the dimension
        ' routine; the trailing 1 is the same for both sections.
        PsiThermView.CreateUValueSection(U1, U2, "U1", Wirkungslaenge(1), 1)
        Dim U21, U22 As Vector2
        U21 = Punkt(202)
        U22 = Punkt(203)
        PsiThermView.CreateUValueSection(U21, U22, "U2", Wirkungslaenge(2), 1)

        ' Item data 0 and 1 both give a 2D Psi calculation and 2 gives 3D; any other value leaves
        ' the calculation type as CreatePsiThermView set it.
        Select Case Calculation_Type
            Case 0 To 1
                PsiThermView.CalculationType = eCalculationType.Psi_2D
            Case 2
                PsiThermView.CalculationType = eCalculationType.Psi_3D
        End Select
        Select Case Calculation_Type
            Case 0 To 1
                'Bemaßungen
                'Maßkette Bereich oberen RB_Aussen, die nur sichtbar wird, wenn keine 3D-Berechnung

                Masskette_einfuegen(PsiThermView, Punkt(220), Punkt(221), -0.3, "AAW")


                Masskette_einfuegen(PsiThermView, Punkt(222), Punkt(223), -0.3, "AD")

        End Select

        'Text einfügen
        Text_einfuegen(PsiThermView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
        ' Both labels use the same resource text, one at Punkt 210 and one at 211, each centred on
        ' its point.
        Text_einfuegen(PsiThermView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)

        'Bauteilbezeichnung eintragen

        Text_einfuegen(PsiThermView, Punkt(212), My.Resources.Name_Auswahl_107_005, HAlignment.Center)
        ' Flags are added only when Beschriftung is set. Each call passes a pair of consecutive
        ' Punkt entries (240/241 up to 256/257), a number label and one of two codes, which are
        ' used as they stand.
        If Beschriftung Then
            'Fahne einfügen 107_005_1_fahne_1
            Fahne_einfuegen(PsiThermView, Punkt(240), Punkt(241), "1", "SN")
            'Fahne einfügen 107_005_2_fahne_2
            Fahne_einfuegen(PsiThermView, Punkt(242), Punkt(243), "2", "SN")
            'Fahne einfügen 107_005_3_fahne_3
            Fahne_einfuegen(PsiThermView, Punkt(244), Punkt(245), "3", "SN")
            'Fahne einfügen 107_005_4_fahne_4
            Fahne_einfuegen(PsiThermView, Punkt(246), Punkt(247), "4", "WO")
            'Fahne einfügen 107_005_5_fahne_5
            Fahne_einfuegen(PsiThermView, Punkt(248), Punkt(249), "5", "WO")
            'Fahne einfügen 107_005_6_fahne_6
            Fahne_einfuegen(PsiThermView, Punkt(250), Punkt(251), "6", "WO")
            'Fahne einfügen 107_005_7_fahne_7
            Fahne_einfuegen(PsiThermView, Punkt(252), Punkt(253), "7", "SN")
            'Fahne einfügen 107_005_8_fahne_8
            Fahne_einfuegen(PsiThermView, Punkt(254), Punkt(255), "8", "SN")
            'Fahne einfügen 107_005_9_fahne_9
            Fahne_einfuegen(PsiThermView, Punkt(256), Punkt(257), "9", "SN")

        End If
        PsiThermView.ZoomAll()  'Zoomed die Ansicht aus
        ' The parent window of the new view is activated before the form closes; both steps are
        ' reached only when nothing above threw.
        CyCore.Application.OnMdiChildActivate(PsiThermView.ParentView)
        Me.Close() 'Schließen von Pop-Up-Fenstern
        Catch ex As Exception
            ' Message and stack trace are shown together; the exception is not rethrown, so the
            ' caller sees the method return normally.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 107009. It switches the calculation options, enables six
    ''' material and thickness inputs, preselects materials from the database and sets thickness
    ''' values, then calls Vorlage_Vorschau with the detail number.
    ''' </summary>
    Private Sub Detail_107009_Setzen()

        ' Indices 0 to 10 exist, but only 1 to 6 are filled and read; the rest stay Nothing.
        Dim Material_Array(10) As IAECMaterial
        Dim Berechnungsart As Integer

        'Berechnungsarten aktivieren / deaktivieren
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' The value 6 is used as a count: it is passed to both enable routines and bounds the loop
        ' that initialises selectors 1 to 6.
        Berechnungsart = 6
        Materialauswahl_aktivieren(Berechnungsart)
        Materialdicke_aktivieren(Berechnungsart)

        'Materialauswahl setzen
        Material_Array(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Array(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        ' Selector 3 is looked up with the same name as selector 1, so both start with the same
        ' material.
        Material_Array(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Array(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material_Array(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material_Array(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        ' Each visible selector A from 1 to 6 gets Material_Array(A); a FindMaterial result of
        ' Nothing is passed on unchanged.
        For A As Integer = 1 To Berechnungsart
            Auswahl_Material(A).InitMaterialSelector(Material_Array(A))
        Next

        'Materialdicken
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Materialdicke_4_setzen(0.015, 0.01, 0.05)
        Materialdicke_5_setzen(0.02, 0.01, 0.05)
        Materialdicke_6_setzen(0.2, 0.1, 0.3)


        'Tabelle mit Vorlagekürzel und zugehörigem Bild
        Vorlage_Vorschau(107009)

    End Sub

    ''' <summary>
    ''' Loads the preview picture from the PlugIns\C1Assistent folder under the application
    ''' directory. Backslashes are converted to the platform separator, so the path also works where
    ''' that separator differs. Image.FromFile throws if the file is missing and keeps the file open
    ''' while the image is in use.
    ''' </summary>
    Private Sub Detail_107009_Vorschau()

        'Zuweisung des Bildes

        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_107009.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))


    End Sub

    ''' <summary>
    ''' Turns the six thickness fields into the Punkt coordinates and the two Wirkungslaenge values
    ''' of detail 107009. x grows rightwards from 0 through layers 1 to 3, with a left block
    ''' reaching to x = -Breite_Oberer_RB. y runs from -Breite_Oberer_RB up to Höhe_Fundament +
    ''' dicke_m5 + Bauhöhe_UG.
    ''' </summary>
    Private Sub Detail_107009_Abmessungen()
        ' The insulation thickness is fixed at 0.07 and is not read from the form; it offsets
        ' strips 60 to 63, 70 to 73, points 82 and 83, and the band 120 to 121.
        Dim Dämmdicke As Double = 0.07
        Dim d2, d3 As Double

        'Übertragung der Eingabewerte
        Dim dicke_m1 As Double = CSng(Dicke_Material_1.Text)
        Dim dicke_m2 As Double = CSng(Dicke_Material_2.Text)
        Dim dicke_m3 As Double = CSng(Dicke_Material_3.Text)
        ' Fields 4 and 6 are used as heights, not as layer thicknesses: Höhe_Fundament, dicke_m5
        ' and Bauhöhe_UG stack upwards along y.
        Dim Höhe_Fundament As Double = CSng(Dicke_Material_4.Text)
        Dim dicke_m5 As Double = CSng(Dicke_Material_5.Text)
        Dim Bauhöhe_UG As Double = CSng(Dicke_Material_6.Text)

        ' d2 is the width of the strip left of x = dicke_m1 and d3 the gap kept below the top
        ' edge; both are fixed at 0.02.
        d2 = 0.02 : d3 = 0.02

        'Variablen der Abmessungen definieren
        Dim Breite_Oberer_RB As Double
        Dim Oberer_RB_Dicke_Min As Double
        ' Breite_Oberer_RB is three times the total of layers 1 to 3, but at least 1.0. With 0.01
        ' + 0.3 + 0.015 = 0.325 the product 0.975 gives 1.0; with 0.05 + 0.6 + 0.05 = 0.7 it gives
        ' 2.1.
        If (dicke_m1 + dicke_m2 + dicke_m3) * 3 > 1 Then Oberer_RB_Dicke_Min = (dicke_m1 + dicke_m2 + dicke_m3) * 3 Else Oberer_RB_Dicke_Min = 1.0
        Breite_Oberer_RB = Oberer_RB_Dicke_Min

        ' ReDim without Preserve discards all previous points; indices 0 to 300 exist, and any
        ' index not assigned below holds the element default.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        '…Punkte definieren und übertragen…
        'unten links
        Punkt(10) = New Vector2(0, 0)
        Punkt(11) = New Vector2(0, 0 - Breite_Oberer_RB)
        Punkt(12) = New Vector2(0 + dicke_m1, 0 - Breite_Oberer_RB)
        Punkt(13) = New Vector2(0 + dicke_m1, 0)

        'Rahmen+Steherhöhe, RB_aussen_1
        Punkt(20) = New Vector2(0 + dicke_m1, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        ' Points 20 to 23 outline layer 2 from y = -Breite_Oberer_RB up to d3 below the top, and
        ' 40 to 43 do the same for layer 3; points 10 to 13 cover layer 1 only below y = 0.
        Punkt(21) = New Vector2(0 + dicke_m1, 0 - Breite_Oberer_RB)
        Punkt(22) = New Vector2(0 + dicke_m1 + dicke_m2, 0 - Breite_Oberer_RB)
        Punkt(23) = New Vector2(0 + dicke_m1 + dicke_m2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)

        'Außenwände +Sockel…
        'Außen UG innen
        Punkt(40) = New Vector2(0 + dicke_m1 + dicke_m2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        Punkt(41) = New Vector2(0 + dicke_m1 + dicke_m2, 0 - Breite_Oberer_RB)
        Punkt(42) = New Vector2(0 + dicke_m1 + dicke_m2 + dicke_m3, 0 - Breite_Oberer_RB)
        Punkt(43) = New Vector2(0 + dicke_m1 + dicke_m2 + dicke_m3, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)

        'Rähmchen innen (Kante RB_innen);
        Punkt(50) = New Vector2(0 + dicke_m1 - d2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        ' Points 50 to 53 form the d2-wide strip just left of x = dicke_m1, from the top of the
        ' dicke_m5 layer to d3 below the top; 60 to 63 add a Dämmdicke-wide strip left of that.
        Punkt(51) = New Vector2(0 + dicke_m1 - d2, 0 + Höhe_Fundament + dicke_m5)
        Punkt(52) = New Vector2(0 + dicke_m1, 0 + Höhe_Fundament + dicke_m5)
        Punkt(53) = New Vector2(0 + dicke_m1, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        'Rähmchen innen (Kante Putz);
        Punkt(60) = New Vector2(0 + dicke_m1 - d2 - Dämmdicke, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        Punkt(61) = New Vector2(0 + dicke_m1 - d2 - Dämmdicke, 0 + Höhe_Fundament + dicke_m5)
        Punkt(62) = New Vector2(0 + dicke_m1 - d2, 0 + Höhe_Fundament + dicke_m5)
        Punkt(63) = New Vector2(0 + dicke_m1 - d2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)

        'Rähmchen Sockel
        Punkt(70) = New Vector2(0 - Breite_Oberer_RB + 0.2 + Dämmdicke, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)
        ' With Breite_Oberer_RB = 1.0 and dicke_m1 = 0.01, the strip 70 to 73 runs from x = -0.73
        ' (-1 + 0.2 + 0.07) to x = -0.08 (0.01 - 0.02 - 0.07) over the full Bauhöhe_UG height.
        Punkt(71) = New Vector2(0 - Breite_Oberer_RB + 0.2 + Dämmdicke, 0 + Höhe_Fundament + dicke_m5)
        Punkt(72) = New Vector2(0 + dicke_m1 - d2 - Dämmdicke, 0 + Höhe_Fundament + dicke_m5)
        Punkt(73) = New Vector2(0 + dicke_m1 - d2 - Dämmdicke, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)

        Punkt(80) = New Vector2(0 - Breite_Oberer_RB + 0.2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)
        Punkt(81) = New Vector2(0 - Breite_Oberer_RB + 0.2, 0 + Höhe_Fundament + dicke_m5)
        Punkt(82) = New Vector2(0 - Breite_Oberer_RB + 0.2 + Dämmdicke, 0 + Höhe_Fundament + dicke_m5)
        Punkt(83) = New Vector2(0 - Breite_Oberer_RB + 0.2 + Dämmdicke, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)

        'umlaufende Wärmedämmung
        Punkt(90) = New Vector2(0 - Breite_Oberer_RB, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)
        ' Points 90 to 93 form a 0.2-wide band at the far left and 80 to 83 the Dämmdicke-wide
        ' band beside it; strip 70 to 73 starts exactly at the right edge of 80 to 83.
        Punkt(91) = New Vector2(0 - Breite_Oberer_RB, 0 + Höhe_Fundament + dicke_m5)
        Punkt(92) = New Vector2(0 - Breite_Oberer_RB + 0.2, 0 + Höhe_Fundament + dicke_m5)
        Punkt(93) = New Vector2(0 - Breite_Oberer_RB + 0.2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)

        'RB_Aussen_1
        Punkt(100) = New Vector2(0 - Breite_Oberer_RB, 0 + Höhe_Fundament + dicke_m5)
        ' Points 100 to 103 and 110 to 113 reach from x = -Breite_Oberer_RB to dicke_m1, over the
        ' dicke_m5 layer and the Höhe_Fundament layer respectively.
        Punkt(101) = New Vector2(0 - Breite_Oberer_RB, 0 + Höhe_Fundament)
        Punkt(102) = New Vector2(0 + dicke_m1, 0 + Höhe_Fundament)
        Punkt(103) = New Vector2(0 + dicke_m1, 0 + Höhe_Fundament + dicke_m5)

        'RB_unten
        Punkt(110) = New Vector2(0 - Breite_Oberer_RB, 0 + Höhe_Fundament)
        Punkt(111) = New Vector2(0 - Breite_Oberer_RB, 0)
        Punkt(112) = New Vector2(0 + dicke_m1, 0)
        Punkt(113) = New Vector2(0 + dicke_m1, 0 + Höhe_Fundament)

        'Bereich oberen RB_unten
        Punkt(120) = New Vector2(0 + dicke_m1 - d2 - Dämmdicke, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)
        ' The band 120 to 123 is d3 high and spans from the left edge of strip 60 to 63 to the
        ' outer face of layer 3.
        Punkt(121) = New Vector2(0 + dicke_m1 - d2 - Dämmdicke, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        Punkt(122) = New Vector2(0 + dicke_m1 + dicke_m2 + dicke_m3, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG - d3)
        Punkt(123) = New Vector2(0 + dicke_m1 + dicke_m2 + dicke_m3, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)

        'Wirkungslängen
        Punkt(200) = New Vector2(0, 0 - Breite_Oberer_RB / 2)                                'Punkt außerhalb der Gebäudes (Becken)
        ' The U-value lines cross the middle of each block: 200 to 201 run horizontally at y =
        ' -Breite_Oberer_RB / 2 across layers 1 to 3, and 202 to 203 run vertically at x =
        ' -Breite_Oberer_RB / 2 from 0 to the top.
        Punkt(201) = New Vector2(0 + dicke_m1 + dicke_m2 + dicke_m3, 0 - Breite_Oberer_RB / 2) 'Punkt außerhalb
        Punkt(202) = New Vector2(0 - Breite_Oberer_RB / 2, 0)                                'Punkt außerhalb der Gebäudes (Links)
        Punkt(203) = New Vector2(0 - Breite_Oberer_RB / 2, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG)  'Punkt außerhalb

        'Orientierungspunkte
        Punkt(210) = New Vector2(0 - Breite_Oberer_RB / 2, 0 - Breite_Oberer_RB / 2)


        ' With point 90 at x = -1.0 and point 43 at x = 0.325, the label sits at x = -0.3375, 0.5
        ' above the top edge.
        Punkt(212) = New Vector2(((Punkt(90).x + Punkt(43).x) / 2), Punkt(90).y + 0.5) 'Bezeichungsname erhält Offset

        'Maßketten oberes Detail
        Punkt(220) = New Vector2(Punkt(42).x, Punkt(42).y)
        ' These points copy the coordinates of 42, 123 and 90, so they must be assigned after
        ' those points; 221 and 223 end up identical.
        Punkt(221) = New Vector2(Punkt(123).x, Punkt(123).y)
        Punkt(222) = New Vector2(Punkt(90).x, Punkt(90).y)
        Punkt(223) = New Vector2(Punkt(123).x, Punkt(123).y)

        'Fahnenpositionen
        Punkt(240) = New Vector2(Punkt(10).x + dicke_m1 / 2, 0 - Breite_Oberer_RB / 2 - 0.1)
        ' Flags 1 to 3 point at the middle of layers 1 to 3, at heights stepped 0.08 apart below y
        ' = -Breite_Oberer_RB / 2, and each has its second point at x = -0.2, so the three lines
        ' are stacked.
        Punkt(241) = New Vector2(Punkt(10).x - 0.2, 0 - Breite_Oberer_RB / 2 - 0.1)  'Set to RBO_2_start
        Punkt(242) = New Vector2(Punkt(10).x + dicke_m1 + dicke_m2 / 2, 0 - Breite_Oberer_RB / 2 - 0.18)
        Punkt(243) = New Vector2(Punkt(10).x - 0.2, 0 - Breite_Oberer_RB / 2 - 0.18) 'Set to RBO_2_start
        Punkt(244) = New Vector2(Punkt(10).x + dicke_m1 + dicke_m2 + dicke_m3 / 2, 0 - Breite_Oberer_RB / 2 - 0.26)
        Punkt(245) = New Vector2(Punkt(10).x - 0.2, 0 - Breite_Oberer_RB / 2 - 0.26) 'Set to RBO_2_start
        ' Flags 4 to 6 do the same on the left: their x steps to 0.1, 0.18 and 0.26 right of
        ' -Breite_Oberer_RB / 2. Their first points lie at mid-height of the Höhe_Fundament,
        ' dicke_m5 and Bauhöhe_UG layers, and all second points lie at y = -0.2.
        Punkt(246) = New Vector2(0 - Breite_Oberer_RB / 2 + 0.1, 0 + Höhe_Fundament / 2)
        Punkt(247) = New Vector2(0 - Breite_Oberer_RB / 2 + 0.1, 0 - 0.2) 'Set to RBu_start
        Punkt(248) = New Vector2(0 - Breite_Oberer_RB / 2 + 0.18, 0 + Höhe_Fundament + dicke_m5 / 2)
        Punkt(249) = New Vector2(0 - Breite_Oberer_RB / 2 + 0.18, 0 - 0.2) 'Set to RBu_start
        Punkt(250) = New Vector2(0 - Breite_Oberer_RB / 2 + 0.26, 0 + Höhe_Fundament + dicke_m5 + Bauhöhe_UG / 2)
        Punkt(251) = New Vector2(0 - Breite_Oberer_RB / 2 + 0.26, 0 - 0.2) 'Set to RBu_start
        ' Wirkungslaenge(1) is the full vertical extent and Wirkungslaenge(2) the full horizontal
        ' extent of the model: with Breite_Oberer_RB = 1.0, heights 0.015 + 0.02 + 0.2 and layers
        ' totalling 0.325, they are 1.235 and 1.325.
        Wirkungslaenge(1) = Breite_Oberer_RB + Höhe_Fundament + dicke_m5 + Bauhöhe_UG
        Wirkungslaenge(2) = Breite_Oberer_RB + dicke_m1 + dicke_m2 + dicke_m3

    End Sub

#End Region

End Class
