' Builds two-dimensional thermal-bridge details for basement wall templates in a new PsiTherm
' view. Detail_102007_Bauen reads the materials chosen in the form's selectors and the shared
' point table Punkt. It turns polygons of those points into heat areas, boundary lines, U-value
' sections, dimension chains, texts and flags, then activates the view and closes the form. For
' template 102009, Detail_102009_Setzen prepares the selectors and thickness ranges and asks for
' the preview, Detail_102009_Vorschau loads the preview image, and Detail_102009_Abmessungen
' derives Punkt and Wirkungslaenge from the entered thicknesses. Both arrays are form-wide state,
' so a dimension routine must run before any geometry is built from them.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Variablen Allgemein
    'Variablen Berechnungseinstellungen: Randbedingungen

    'Variablen Detail speziell
    'Berechnungsabmessungen

#Region "Detailvorlage 102007: Aussenwand - Anbindung Außenputz - Keller wärmebrückenfrei"
    Private Sub Detail_102007_Bauen()
        Try
            ' The calculation type comes from the item data stored with the selected entry, not
            ' from its position in the list.
            Dim CalcType As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex())
            ' Fills Punkt and Wirkungslaenge for this template; every polygon, section and label
            ' below indexes those arrays, so this call must come first.
            Detail_102007_Abmessungen()
            Dim ActiveView As CyCore.IView = CyCore.Application.ActiveView
            Dim PsiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ActiveView, 20)
            ' If no view could be created, the method returns before drawing anything and the form
            ' stays open.
            If PsiDetail Is Nothing Then
                Return
            End If

            'Fläche Stahlbeton 30cm
            Dim Beton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            'Fläche Estrich + XPS
            Dim Estrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            ' Estrich and Estrich2 both take the material of selector 2, so the two layer areas
            ' built from them share one material.
            Dim Estrich2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Trennwand As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim XPS As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Kellerfenster As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim PolyStahlbeton As New Poly2         'Poly1 für Stahlbeton 30cm
            PolyStahlbeton.AddPoint(Punkt(5))       'Außen unten
            PolyStahlbeton.AddPoint(Punkt(6))       'Außen oben
            PolyStahlbeton.AddPoint(Punkt(9))       'Innen oben
            PolyStahlbeton.AddPoint(Punkt(3))       'Innen unten
            PsiDetail.CreateHeatArea(PolyStahlbeton, Beton, False, eMeshDensity.Normal, False)
            Dim PolyDaemmung1 As New Poly2         'Poly2 für Dämmung- 6cm
            PolyDaemmung1.AddPoint(Punkt(1))       'Außen unten
            PolyDaemmung1.AddPoint(Punkt(2))       'Außen oben
            PolyDaemmung1.AddPoint(Punkt(8))       'Innen oben
            PolyDaemmung1.AddPoint(Punkt(5))       'Innen unten
            ' This is the only area meshed Coarse; the other areas use Normal or VeryFine density.
            PsiDetail.CreateHeatArea(PolyDaemmung1, Estrich, False, eMeshDensity.Coarse, False)

            ' The three points passed here are corners of the polygon just created, so the
            ' insulation marking lies inside that area.
            Daemmung_einfuegen(PsiDetail, Punkt(1), Punkt(2), Punkt(5))

            Dim PolyDaemmung2 As New Poly2         'Poly2 für Dämmung- 3cm
            PolyDaemmung2.AddPoint(Punkt(6))       'Außen unten
            PolyDaemmung2.AddPoint(Punkt(8))       'Außen oben
            PolyDaemmung2.AddPoint(Punkt(4))       'Innen oben
            PolyDaemmung2.AddPoint(Punkt(9))       'Innen unten
            PsiDetail.CreateHeatArea(PolyDaemmung2, Estrich2, False, eMeshDensity.Normal, False)
            Daemmung_einfuegen(PsiDetail, Punkt(8), Punkt(4), Punkt(10))
            ' Two markings split the second layer at Punkt(7) and Punkt(10), which the dimension
            ' routine is expected to place at its mid-depth.
            Daemmung_einfuegen(PsiDetail, Punkt(7), Punkt(10), Punkt(9))

            Dim PolyLuft1 As New Poly2                      'Poly3 für LuftsschichtTrennWand
            PolyLuft1.AddPoint(Punkt(50))
            PolyLuft1.AddPoint(Punkt(51))
            PolyLuft1.AddPoint(Punkt(52))
            PolyLuft1.AddPoint(Punkt(53))


            PsiDetail.CreateHeatArea(PolyLuft1, Trennwand, False, eMeshDensity.VeryFine, False)
            Dim PolyLuft2 As New Poly2
            PolyLuft2.AddPoint(Punkt(30))
            PolyLuft2.AddPoint(Punkt(31))
            PolyLuft2.AddPoint(Punkt(32))
            PolyLuft2.AddPoint(Punkt(33))
            Dim Luft As IAECMaterial = Auswahl_Material(0).AecMaterial
            ' The third argument is True only for the two areas made from selector 0 (Luft); every
            ' other area passes False.
            PsiDetail.CreateHeatArea(PolyLuft2, Luft, True, eMeshDensity.VeryFine, False)

            Dim PolyLuft3 As New Poly2
            PolyLuft3.AddPoint(Punkt(40))
            PolyLuft3.AddPoint(Punkt(41))
            PolyLuft3.AddPoint(Punkt(42))
            PolyLuft3.AddPoint(Punkt(43))
            PolyLuft3.AddPoint(Punkt(44))
            PolyLuft3.AddPoint(Punkt(45))
            PsiDetail.CreateHeatArea(PolyLuft3, Luft, True, eMeshDensity.VeryFine, False)

            Dim Yton As New Poly2                                  'Poly3 für Luftschicht Stahlbecke
            Yton.AddPoint(Punkt(20))
            Yton.AddPoint(Punkt(21))
            Yton.AddPoint(Punkt(22))
            Yton.AddPoint(Punkt(23))
            ' This area is the only one that passes True as the last argument.
            PsiDetail.CreateHeatArea(Yton, Kellerfenster, False, eMeshDensity.VeryFine, True)


            Dim PolyDaemmung3 As New Poly2                  'Poly4 für Dämmung Kellerwand
            PolyDaemmung3.AddPoint(Punkt(60))
            PolyDaemmung3.AddPoint(Punkt(61))
            PolyDaemmung3.AddPoint(Punkt(62))
            PolyDaemmung3.AddPoint(Punkt(63))

            PsiDetail.CreateHeatArea(PolyDaemmung3, XPS, False, eMeshDensity.Normal, False)

            Daemmung_einfuegen(PsiDetail, Punkt(60), Punkt(61), Punkt(63))
            Dim PolyDaemmung4 As New Poly2                  'Poly4 für Dämmung Kellerwand
            PolyDaemmung4.AddPoint(Punkt(70))
            PolyDaemmung4.AddPoint(Punkt(71))
            PolyDaemmung4.AddPoint(Punkt(72))
            PolyDaemmung4.AddPoint(Punkt(73))
            PsiDetail.CreateHeatArea(PolyDaemmung4, XPS, False, eMeshDensity.Normal, False)

            Daemmung_einfuegen(PsiDetail, Punkt(70), Punkt(73), Punkt(71))
            Dim PolyDaemmung5 As New Poly2                  'Poly5 für AussenDaemmung
            PolyDaemmung5.AddPoint(Punkt(80))
            PolyDaemmung5.AddPoint(Punkt(81))
            PolyDaemmung5.AddPoint(Punkt(82))
            PolyDaemmung5.AddPoint(Punkt(83))
            PsiDetail.CreateHeatArea(PolyDaemmung5, XPS, False, eMeshDensity.Normal, False)

            Daemmung_einfuegen(PsiDetail, Punkt(80), Punkt(83), Punkt(81))

            ' The outside boundary runs as one open polyline through six points and ends at
            ' Punkt(22), the upper end of the Kellerfenster area.
            Dim Poly1RB As New Poly2                            'Poly fuer RB_Außen_1_rot
            Poly1RB.AddPoint(Punkt(72))
            Poly1RB.AddPoint(Punkt(71))
            Poly1RB.AddPoint(Punkt(81))
            Poly1RB.AddPoint(Punkt(82))
            Poly1RB.AddPoint(Punkt(83))
            Poly1RB.AddPoint(Punkt(22))

            PsiDetail.CreateHeatBoundary(BoundaryType.Outside, Poly1RB, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Poly2RB As New Poly2
            ' Runs from Punkt(23) down to Punkt(1), and Poly3RB continues from Punkt(1), so the
            ' two inside boundaries meet at that point.
            Poly2RB.AddPoint(Punkt(23))
            Poly2RB.AddPoint(Punkt(1))

            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Poly2RB, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Poly3RB As New Poly2 ' Poly fuer RB_Innen_3_gruen
            Poly3RB.AddPoint(Punkt(1))
            Poly3RB.AddPoint(Punkt(3))

            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Poly3RB, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            Dim PolyErdreichRB As New Poly2 'Poly fuer RB_Erdreich_1
            ' Starts at Punkt(72), which is also the first point of the outside boundary, so soil
            ' and outside boundaries touch there.
            PolyErdreichRB.AddPoint(Punkt(72))
            PolyErdreichRB.AddPoint(Punkt(63))

            PsiDetail.CreateHeatBoundary(BoundaryType.Soil, PolyErdreichRB, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            ' Each section spans the two given points and gets its length from Wirkungslaenge,
            ' filled by the dimension routine; the last argument is 1.0 for U1 and 0.6 for U2.
            PsiDetail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1.0)
            PsiDetail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6)

            ' Any value other than 0, 1 or 2 matches no case and leaves CalculationType as the
            ' view was created.
            Select Case CalcType
                Case 0, 1
                    PsiDetail.CalculationType = eCalculationType.psi
                Case 2
                    PsiDetail.CalculationType = eCalculationType.psi_und_Bewertung
            End Select

            ' Dimension chains are added only for types 0 and 1; type 2 gets texts and optional
            ' flags but no chains.
            If CalcType >= 0 And CalcType <= 1 Then
                Masskette_einfuegen(PsiDetail, Punkt(120), Punkt(121), -0.3, "AAW")
                Masskette_einfuegen(PsiDetail, Punkt(122), Punkt(123), +0.3, "Abf")
            End If
            Text_einfuegen(PsiDetail, Punkt(110), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Left)
            Text_einfuegen(PsiDetail, Punkt(111), My.Resources.Name_Auswahl_102_007, CyGUI.Drawing.HAlignment.Left)

            ' Flags are optional; each is placed by a pair of points and gets a number text.
            If Beschriftung Then
                Fahne_einfuegen(PsiDetail, Punkt(140), Punkt(141), "1", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(142), Punkt(143), "2", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(144), Punkt(145), "3", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(146), Punkt(147), "4", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(148), Punkt(149), "6", "WO")
            End If

            PsiDetail.ZoomAll()

            ' The new view is activated before the form closes, so the user lands on the finished
            ' detail.
            CyCore.Application.OnMdiChildActivate(PsiDetail.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
#End Region
#Region "Detailvorlage 102009: Aussenwand - Anbindung Außenputz - Keller wärmebrückenfrei"

    ''' <summary>
    ''' Prepares the form for template 102009: calculation options, six material selectors with
    ''' start materials, thickness ranges and the preview.
    ''' </summary>
    Private Sub Detail_102009_Setzen()
        ' Only elements 1 to 6 are filled and read below; element 0 and elements 7 to 10 stay
        ' Nothing.
        Dim Materialien(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Berechungsart_Setzen(2, False, False, False, True, False, False)

        ' One count controls how many selectors and thickness fields are enabled and the upper
        ' bound of the initialising loop, so they stay in step.
        Dim MaterialAnzahl As Integer = 6
        Materialauswahl_aktivieren(MaterialAnzahl)
        Materialdicke_aktivieren(MaterialAnzahl)
        Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)                             'Fuellung
        Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)                            'Daemmung
        Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)                          'Normalbeton
        ' Selectors 2 and 4 start with the same insulation material; selector 3 starts with
        ' concrete.
        Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)                            'Daemmung
        Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)                  'YTON
        Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)                             'Kellerfenster

        'Aktivierung der erforderlichen Listen
        For i As Integer = 1 To MaterialAnzahl
            Auswahl_Material(i).InitMaterialSelector(Materialien(i))
        Next
        ' Each call gets three thicknesses in metres; in every call here the first value lies
        ' between the second and the third.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.18, 0.1, 0.3)
        Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Materialdicke_5_setzen(0.3, 0.175, 0.6)
        ' The sixth thickness is zero in all three values, as selector 6 holds the window
        ' material.
        Materialdicke_6_setzen(0.0, 0.0, 0.0)

        Vorlage_Vorschau(102009)

    End Sub
    Private Sub Detail_102009_Vorschau()

        ' Builds the path with backslashes and then swaps them for the platform separator, so the
        ' same string works outside Windows; Image.FromFile throws if the file is absent.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_102009.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
    Private Sub Detail_102009_Abmessungen()

        ' CSng parses the text with the current culture and throws on empty or non-numeric input;
        ' the caller's Catch then shows the message.
        Dim D1 As Double = CSng(Dicke_Material_1.Text)
        Dim D2 As Double = CSng(Dicke_Material_2.Text)
        Dim D3 As Double = CSng(Dicke_Material_3.Text)
        Dim D4 As Double = CSng(Dicke_Material_4.Text)
        Dim D5 As Double = CSng(Dicke_Material_5.Text)


        ' The strip left of the origin always has a fixed width of 0.07, independent of the
        ' entered thicknesses.
        Dim Kellerwanddicke As Double = 0.07
        ' Example: with D4 = 0.05 the outer concrete strip is 0.06 wide.
        Dim Kellerwandbeton As Double = D4 + 0.01
        Dim Hoehehorizontal As Double
        ' Extent of the modelled region is three times D5, but never less than 1.0; D5 = 0.3 gives
        ' 0.9, so 1.0 is used, while D5 = 0.5 gives 1.5.
        If D5 * 3 > 1 Then
            Hoehehorizontal = D5 * 3
        Else
            Hoehehorizontal = 1.0
        End If

        'Bereinigung der Einstellvariablen
        ReDim Punkt(200)
        ReDim Wirkungslaenge(2)


        'Markierung der Hauptpunkte
        Punkt(1) = New Vector2(+0.0, +0.0)                                          'Ursprung bei Decke / Stahlbetonplatte
        Punkt(2) = New Vector2(+0.0, +0.0 - D1 - D2)
        Punkt(3) = New Vector2(+Hoehehorizontal, +0.0)
        Punkt(4) = New Vector2(+Hoehehorizontal, +0.0 - D1 - D2)

        Punkt(5) = New Vector2(+0.02, +0.0)                                         'Ausenaussenputz
        Punkt(6) = New Vector2(+0.02, +0.0 - D1)
        ' Punkt(7) and Punkt(10) sit at half the depth of layer 2, on the line x = 0.02 and at the
        ' far edge x = Hoehehorizontal.
        Punkt(7) = New Vector2(+0.02, +0.0 - D1 - D2 / 2)
        Punkt(8) = New Vector2(+0.02, +0.0 - D1 - D2)
        Punkt(9) = New Vector2(+Hoehehorizontal, +0.0 - D1)                                       'Beton
        Punkt(10) = New Vector2(+Hoehehorizontal, +0.0 - D1 - D2 / 2)

        'Kellerfenster
        Punkt(20) = Punkt(2)            'Eckpunkt
        ' Punkt(20) to Punkt(23) frame a strip of width Kellerwanddicke left of x = 0, from the
        ' bottom of layer 2 up to Hoehehorizontal.
        Punkt(21) = New Vector2(-Kellerwanddicke, 0.0 - D1 - D2)
        Punkt(22) = New Vector2(-Kellerwanddicke, +Hoehehorizontal)
        Punkt(23) = New Vector2(+0.0, +Hoehehorizontal)

        'Innenwand
        Punkt(30) = New Vector2(-Kellerwanddicke - Kellerwandbeton + D5, +0.0)
        Punkt(31) = New Vector2(+0.0, +0.0)
        Punkt(32) = New Vector2(+0.0, +Hoehehorizontal)
        Punkt(33) = New Vector2(-Kellerwanddicke - Kellerwandbeton + D5, +Hoehehorizontal)

        ' Six corners of an L-shaped outline: a step of height 0.05 and width D4 above the bottom
        ' of layer 2, then up the outer face to Hoehehorizontal.
        Punkt(40) = New Vector2(-Kellerwanddicke, +0.0 - D1 - D2 + 0.05)
        Punkt(41) = New Vector2(-Kellerwanddicke - D4, +0.0 - D1 - D2 + 0.05)
        Punkt(42) = New Vector2(-Kellerwanddicke - D4, +0.0 - D1 - D2)
        Punkt(43) = New Vector2(-Kellerwanddicke - Kellerwandbeton, +0.0 - D1 - D2)
        Punkt(44) = New Vector2(-Kellerwanddicke - Kellerwandbeton, +Hoehehorizontal)
        Punkt(45) = New Vector2(-Kellerwanddicke, +Hoehehorizontal)



        ' Reuses the corner at the far bottom of layer 2 as the start of this outline, so it
        ' shares that corner with the layer polygons.
        Punkt(50) = Punkt(4)
        Punkt(51) = New Vector2(-Kellerwanddicke - Kellerwandbeton + D5, 0.0 - D1 - D2)
        Punkt(52) = New Vector2(-Kellerwanddicke - Kellerwandbeton + D4, 0.0 - D1 - D2)
        Punkt(53) = New Vector2(-Kellerwanddicke - Kellerwandbeton + D4, 0.0 - D1 - D2 - D3)
        Punkt(54) = New Vector2(-Kellerwanddicke - Kellerwandbeton, 0.0 - D1 - D2 - D3)
        ' Punkt(55) to Punkt(57) lie 0.8 below the bottom of layer 3.
        Punkt(55) = New Vector2(-Kellerwanddicke - Kellerwandbeton, 0.0 - D1 - D2 - D3 - 0.8)
        Punkt(56) = New Vector2(-Kellerwanddicke - Kellerwandbeton + D5, 0.0 - D1 - D2 - D3 - 0.8)
        Punkt(57) = New Vector2(-Kellerwanddicke - Kellerwandbeton + 0.4, 0.0 - D1 - D2 - D3 - 0.8)
        Punkt(58) = New Vector2(-Kellerwanddicke - Kellerwandbeton + 0.4, 0.0 - D1 - D2 - D3 - 0.1)
        Punkt(59) = New Vector2(-Kellerwanddicke - Kellerwandbeton + 0.4 + 0.1, 0.0 - D1 - D2 - D3)
        Punkt(60) = New Vector2(+Hoehehorizontal, +0.0 - D1 - D2 - D3)

        'Daemmung
        Punkt(70) = Punkt(52)
        Punkt(71) = New Vector2(-Kellerwanddicke - Kellerwandbeton, 0.0 - D1 - D2)
        Punkt(72) = New Vector2(-Kellerwanddicke - Kellerwandbeton, +0.0 - D1 - D2 - D3)
        Punkt(73) = Punkt(53)

        ' Punkt(74) to Punkt(76) repeat the coordinates of Punkt(40) to Punkt(42).
        Punkt(74) = New Vector2(-Kellerwanddicke, +0.0 - D1 - D2 + 0.05)
        Punkt(75) = New Vector2(-Kellerwanddicke - D4, +0.0 - D1 - D2 + 0.05)
        Punkt(76) = New Vector2(-Kellerwanddicke - D4, +0.0 - D1 - D2)
        Punkt(77) = New Vector2(-Kellerwanddicke, +0.0 - D1 - D2)


        ' Punkt(100)/Punkt(101) cross the left strip at half height, and Punkt(102)/Punkt(103)
        ' cross layers 1 and 2 at half the width.
        Punkt(100) = New Vector2(+0.0, +Hoehehorizontal / 2)
        Punkt(101) = New Vector2(-Kellerwanddicke, +Hoehehorizontal / 2)
        Punkt(102) = New Vector2(+Hoehehorizontal / 2, +0.0)
        Punkt(103) = New Vector2(+Hoehehorizontal / 2, +0.0 - D1 - D2)


        Punkt(110) = New Vector2(+Hoehehorizontal / 2, +Hoehehorizontal / 2)
        ' x is midway between Punkt(32).x = 0 and Punkt(3).x = Hoehehorizontal, and y is 0.3 above
        ' the top of the region, so this text is centred above it.
        Punkt(111) = New Vector2((Punkt(32).x + Punkt(3).x) / 2, Punkt(23).y + 0.3)

        'Parameter für Masskette 120;121
        Punkt(120) = New Vector2(Punkt(32).x, Punkt(21).y)
        Punkt(121) = New Vector2(Punkt(32).x, Punkt(22).y)

        ' Horizontal chain at the bottom of layer 3 from the outer face to x = Hoehehorizontal;
        ' its length equals Wirkungslaenge(2), e.g. 1.0 + 0.07 + 0.06 = 1.13.
        Punkt(122) = New Vector2(Punkt(43).x, Punkt(72).y)
        Punkt(123) = New Vector2(Punkt(50).x, Punkt(72).y)

        'Parameter fuer die Fahne 140;141
        Punkt(140) = New Vector2(Hoehehorizontal / 2 + 0.1, Punkt(3).y - D1 / 2)
        Punkt(141) = New Vector2(Hoehehorizontal / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(142) = New Vector2(Hoehehorizontal / 2 + 0.18, Punkt(3).y - D1 - D2 / 2)
        Punkt(143) = New Vector2(Hoehehorizontal / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(144) = New Vector2(Hoehehorizontal / 2 + 0.26, Punkt(3).y - D1 - D2 - D3 / 2)
        Punkt(145) = New Vector2(Hoehehorizontal / 2 + 0.26, Punkt(3).y + 0.2)
        ' This flag runs horizontally at height Hoehehorizontal / 2 + 0.1, from the middle of the
        ' left strip to x = 0.1.
        Punkt(148) = New Vector2(Punkt(1).x - Kellerwanddicke / 2, Hoehehorizontal / 2 + 0.1)
        Punkt(149) = New Vector2(Punkt(1).x + 0.1, Hoehehorizontal / 2 + 0.1)

        'Punkte fuer die indiv Beschriftung der Isolierebene
        Punkt(152) = New Vector2(Punkt(1).x - Kellerwanddicke - Kellerwandbeton + D4 / 2, Punkt(3).y - D1 - D2 - D3 / 2)
        Punkt(153) = New Vector2(Punkt(1).x - Kellerwanddicke - Kellerwandbeton - 0.05, Punkt(3).y - D1 - D2 - D3 / 2)

        'Wirkungslaengen
        Wirkungslaenge(1) = Hoehehorizontal + D1 + D2
        Wirkungslaenge(2) = Hoehehorizontal + Kellerwanddicke + Kellerwandbeton

    End Sub
#End Region
End Class
