' Builds two-dimensional thermal bridge details for a PsiTherm calculation from the form's inputs.
' The point table Punkt and the length table Wirkungslaenge are shared state: an Abmessungen
' method turns the thickness text boxes into corner points and reference lengths, and a Bauen
' method reads them back by fixed indices. The Bauen method also reads the material selectors and
' the RB_* boundary settings, then draws areas, boundaries, U-value sections, dimension chains,
' labels and flags into a new PsiTherm view. For 108026, Setzen prepares the six material
' selectors, their thickness values and the preview image before any dimensions are computed.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Vorkonfiguration der Auswahlmenüs


    ' Vorkonfiguration der Randbedingungselemente

    ' Variablen für den Detailbau


    'Detail 108025: Akuelles Detail bauen
    Private Sub Detail_108025_Bauen()
        ' Every step sits in one Try; on any exception the message and stack trace are shown and
        ' Me.Close is skipped, so the form stays open.
        Try
            ' Art is the item data stored with the selected entry, not its list position, so
            ' reordering the list does not change the calculation type chosen below.
            Dim Art As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' Abmessungen bestimmen...
            ' ... im Detailbau
            Detail_108025_Abmessungen()
            ' Aufruf des Kältekonzepts: Grundgerüst
            Dim view As CyCore.IView = CyCore.Application.ActiveView
            'Anlegen des Kältekonzepts in Temperatur und Randbedingung
            Dim pco As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
            ' If no PsiTherm view could be created, the method returns without a message and the
            ' form stays open.
            If pco Is Nothing Then Return
            ' Materialien sichern
            Dim dämmung As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim eps As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim stb As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim putz1 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim putz2 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim aecnull As IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim luft As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim dichtung As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim dampfsperre As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            ' Aufbau der Wand
            Dim poly1 As New Poly2
            ' Vertices are added in outline order, so each area depends on the index order of its
            ' Punkt entries and not just on which points are used.
            poly1.AddPoint(Punkt(0))
            poly1.AddPoint(Punkt(1))
            poly1.AddPoint(Punkt(2))
            poly1.AddPoint(Punkt(3))
            poly1.AddPoint(Punkt(4))
            poly1.AddPoint(Punkt(5))
            ' Mesh density is chosen per area: thin render and insulation layers get Fein or
            ' Mittel, the bulk areas Normal.
            pco.CreateHeatArea(poly1, dämmung, False, eMeshDensity.Normal, False)

            ' Wärmedämmung
            Dim poly2 As New Poly2
            poly2.AddPoint(Punkt(10))
            poly2.AddPoint(Punkt(11))
            poly2.AddPoint(Punkt(12))
            poly2.AddPoint(Punkt(13))
            pco.CreateHeatArea(poly2, eps, False, eMeshDensity.Fein, False)

            ' Verlängerung
            Dim poly3 As New Poly2
            poly3.AddPoint(Punkt(30))
            poly3.AddPoint(Punkt(31))
            poly3.AddPoint(Punkt(32))
            poly3.AddPoint(Punkt(33))
            pco.CreateHeatArea(poly3, stb, False, eMeshDensity.Normal, False)

            'Putz 1
            Dim poly4 As New Poly2
            poly4.AddPoint(Punkt(50))
            poly4.AddPoint(Punkt(51))
            poly4.AddPoint(Punkt(52))
            poly4.AddPoint(Punkt(53))
            pco.CreateHeatArea(poly4, putz1, False, eMeshDensity.Fein, False)

            ' Luft
            Dim poly5 As New Poly2
            poly5.AddPoint(Punkt(60))
            poly5.AddPoint(Punkt(61))
            poly5.AddPoint(Punkt(62))
            poly5.AddPoint(Punkt(63))
            pco.CreateHeatArea(poly5, luft, False, eMeshDensity.Mittel, False)

            ' Putz 2
            Dim poly6 As New Poly2
            poly6.AddPoint(Punkt(70))
            poly6.AddPoint(Punkt(71))
            poly6.AddPoint(Punkt(72))
            poly6.AddPoint(Punkt(73))
            pco.CreateHeatArea(poly6, putz2, False, eMeshDensity.Fein, False)

            ' Dämmung Innen
            Daemmung_einfuegen(pco, Punkt(71), Punkt(70), Punkt(72))

            Dim poly7 As New Poly2
            poly7.AddPoint(Punkt(80))
            poly7.AddPoint(Punkt(81))
            poly7.AddPoint(Punkt(82))
            poly7.AddPoint(Punkt(83))
            pco.CreateHeatArea(poly7, eps, False, eMeshDensity.Mittel, False)

            ' Dichtung
            Dim poly8 As New Poly2
            poly8.AddPoint(Punkt(90))
            poly8.AddPoint(Punkt(91))
            poly8.AddPoint(Punkt(92))
            poly8.AddPoint(Punkt(93))
            pco.CreateHeatArea(poly8, dichtung, False, eMeshDensity.Normal, False)

            ' Dämmung
            Dim poly9 As New Poly2
            poly9.AddPoint(Punkt(100))
            poly9.AddPoint(Punkt(101))
            poly9.AddPoint(Punkt(102))
            poly9.AddPoint(Punkt(103))
            pco.CreateHeatArea(poly9, eps, False, eMeshDensity.Mittel, False)

            ' Dampfsperre
            Dim poly10 As New Poly2
            poly10.AddPoint(Punkt(110))
            poly10.AddPoint(Punkt(111))
            poly10.AddPoint(Punkt(112))
            poly10.AddPoint(Punkt(113))
            pco.CreateHeatArea(poly10, dampfsperre, False, eMeshDensity.Mittel, False)

            ' Dämmung Innen
            Daemmung_einfuegen(pco, Punkt(110), Punkt(113), Punkt(111))


            ' Anlegen der Randbedingung
            Dim polyRB1 As New Poly2
            polyRB1.AddPoint(Punkt(32))
            polyRB1.AddPoint(Punkt(31))
            polyRB1.AddPoint(Punkt(30))
            polyRB1.AddPoint(Punkt(92))
            ' Boundary polylines are open point chains; the first outside chain ends at Punkt(92),
            ' where the second one starts, so together they form one continuous outside edge.
            pco.CreateHeatBoundary(BoundaryType.outside, polyRB1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim polyRB2 As New Poly2
            polyRB2.AddPoint(Punkt(92))
            polyRB2.AddPoint(Punkt(93))
            polyRB2.AddPoint(Punkt(72))
            polyRB2.AddPoint(Punkt(73))
            pco.CreateHeatBoundary(BoundaryType.outside, polyRB2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim polyRB3 As New Poly2
            polyRB3.AddPoint(Punkt(0))
            polyRB3.AddPoint(Punkt(1))
            ' Both inside boundaries start at Punkt(0) and run along the two edges meeting there.
            pco.CreateHeatBoundary(BoundaryType.inside, polyRB3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim polyRB4 As New Poly2
            polyRB4.AddPoint(Punkt(0))
            polyRB4.AddPoint(Punkt(5))
            pco.CreateHeatBoundary(BoundaryType.inside, polyRB4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' U-Wert-Track
            Dim P1U1 As Vector2 = Punkt(200)
            Dim P2U1 As Vector2 = Punkt(201)
            ' The reference lengths come from Wirkungslaenge, which the dimension step fills, so
            ' the U-value sections change together with the entered thicknesses.
            pco.CreateUValueSection(P1U1, P2U1, "U1", Wirkungslaenge(1), 1)

            Dim P1U2 As Vector2 = Punkt(202)
            Dim P2U2 As Vector2 = Punkt(203)
            pco.CreateUValueSection(P1U2, P2U2, "U2", Wirkungslaenge(2), 1)

            ' Berechnungsart setzen
            Select Case Art
                Case 0, 1
                    pco.CalculationType = eCalculationType.PSI_WB_ISO_10211
                Case 2
                    pco.CalculationType = eCalculationType.Chi_WB_ISO_14683
            End Select
            ' Masskettenelemente einfügen
            If Art = 0 Or Art = 1 Then
                Dim punkt1 As Vector2 = Punkt(220)
                Dim punkt2 As Vector2 = Punkt(221)
                Masskette_einfuegen(pco, punkt1, punkt2, -0.3, "AAW")
                Dim punkt3 As Vector2 = Punkt(222)
                Dim punkt4 As Vector2 = Punkt(223)
                Masskette_einfuegen(pco, punkt3, punkt4, -0.3, "AD")
            End If
            ' Bezeichnungen einfügen
            Dim PB As Vector2 ' Position Beheizt
            Dim PN As Vector2 ' Position Name Auswahl
            ' The heated-side label and the detail name are both centred on their anchor points.
            PB = Punkt(210)
            PN = Punkt(212)
            Text_einfuegen(pco, PB, My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(pco, PN, My.Resources.Name_Auswahl_108_025, CyGUI.Drawing.HAlignment.Center)
            ' Fahnen einfügen 
            If Beschriftung Then
                Dim PF1_1 As Vector2 = Punkt(240)
                Dim PF1_2 As Vector2 = Punkt(241)
                Dim PF2_1 As Vector2 = Punkt(242)
                Dim PF2_2 As Vector2 = Punkt(243)
                Dim PF3_1 As Vector2 = Punkt(244)
                Dim PF3_2 As Vector2 = Punkt(245)
                Dim PF4_1 As Vector2 = Punkt(246)
                Dim PF4_2 As Vector2 = Punkt(247)
                Dim PF5_1 As Vector2 = Punkt(248)
                Dim PF5_2 As Vector2 = Punkt(249)
                Fahne_einfuegen(pco, PF1_1, PF1_2, "1", "WO")
                Fahne_einfuegen(pco, PF2_1, PF2_2, "2", "WO")
                Fahne_einfuegen(pco, PF3_1, PF3_2, "3", "WO")
                Fahne_einfuegen(pco, PF4_1, PF4_2, "4", "NS")
                Fahne_einfuegen(pco, PF5_1, PF5_2, "5", "NS")
            End If
            ' Ansicht einpassen und aktivieren
            pco.ZoomAll()
            CyCore.Application.OnMdiChildActivate(pco.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    'Detail 108026: Art der WB aus albumsystem
    Private Sub Detail_108026_Setzen()
        ' setzt die verwendeten Wandaufbauten und Vorbelegung der Maße

        ' Aufbau der Auswahloptionen
        Dim Anzahl_Materialien_typisch As Integer
        ' The array has indices 0 to 10, but only 1 to 6 are filled, so each index matches the
        ' selector number in the loop below.
        Dim Material(10) As IAECMaterial

        ' Berechnungsart
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' Materialwahl und Dicken aufrufen
        Anzahl_Materialien_typisch = 6
        ' Six selectors and six thickness fields are enabled before they are initialised, and the
        ' count bounds the loop below.
        Materialauswahl_aktivieren(Anzahl_Materialien_typisch)
        ' Aufgerufen werden sollten die verwendeten Bauteile auch. Bei Bedarf dann später erweitern
        Materialdicke_aktivieren(Anzahl_Materialien_typisch)

        ' Materials are looked up by name; slots 1 and 4 use the same render material, and slots 3
        ' and 6 the same masonry material.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        For i = 1 To Anzahl_Materialien_typisch
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next
        ' Materialdicken einsetzen
        Materialdicke_1_setzen(0.01, 0.002, 0.05)   ' Putz
        Materialdicke_2_setzen(0.175, 0.15, 0.6)    ' Wand
        Materialdicke_3_setzen(0.1, 0.05, 0.3)      ' Dämmung
        Materialdicke_4_setzen(0.015, 0.002, 0.05)  ' Putz
        Materialdicke_5_setzen(0.2, 0.15, 0.3)      ' Dach
        Materialdicke_6_setzen(0.1, 0.05, 0.3)      ' Schalung

        ' Vorschaubild
        Vorlage_Vorschau(108026)

    End Sub
    Private Sub Detail_108026_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator
        ' character; Image.FromFile throws if the file is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_108026.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_108026_Abmessungen()
        ' Abmessungen Eingabe

        ' Eingabe

        Dim c1 As Double = CSng(Dicke_Material_1.Text) ' Putz
        Dim c2 As Double = CSng(Dicke_Material_2.Text)  ' Dämmung
        Dim c3 As Double = CSng(Dicke_Material_3.Text)  ' Ytong
        Dim c4 As Double = CSng(Dicke_Material_4.Text) ' Putz
        Dim c5 As Double = CSng(Dicke_Material_5.Text)  ' Beton
        Dim c6 As Double = CSng(Dicke_Material_6.Text)  ' Estrich
        ' Fixed offsets in the same unit as the thicknesses, independent of the user's input.
        Dim d1 As Double = 0.07     ' Breite Auskragung Decke
        Dim d2 As Double = 0.125    ' Höhe Überstand Decke
        Dim d3 As Double = 0.4      ' Maßergänzung unten d1 unten
        Dim d4 As Double = 0.03     ' Höhenabzug für Randbedingung INNEN
        Dim d5 As Double

        ' d5 is three times the wall build-up, but at least 1; e.g. 0.01 + 0.175 + 0.1 + 0.015 =
        ' 0.3, times 3 is 0.9, so d5 = 1, while a 0.3 wall gives 0.425 × 3 = 1.275.
        If ((c1 + c2 + c3 + c4) * 3 > 1) Then
            d5 = (c1 + c2 + c3 + c4) * 3
        Else
            d5 = 1
        End If
        ' ReDim without Preserve discards all earlier points, leaving indices 0 to 300 fresh for
        ' this detail.
        ReDim Punkt(300)
        ' Indices 0 to 2 exist; only 1 and 2 are used.
        ReDim Wirkungslaenge(2)
        ' Außen Außenwand
        Punkt(0) = New Vector2(0 + 0, 0 + 0)
        Punkt(1) = New Vector2(0 + d5, 0 + 0)
        Punkt(2) = New Vector2(0 + d5, 0 + c1)
        Punkt(3) = New Vector2(0 - c1, 0 + c1)
        Punkt(4) = New Vector2(0 - c1, 0 - d5)
        Punkt(5) = New Vector2(0 + 0, 0 - d5)

        ' The vertical layers stack leftward from x = -c1, each one starting where the previous
        ' one ends, down to y = -d5.
        Punkt(10) = New Vector2(0 - c1, 0 + c1)
        Punkt(11) = New Vector2(0 - c1 - c2, 0 + c1)
        Punkt(12) = New Vector2(0 - c1 - c2, 0 - d5)
        Punkt(13) = New Vector2(0 - c1, 0 - d5)

        ' Layers 20–23 and 30–33 rise to y = c1 + c5 + d3, higher than the layers to their right.
        Punkt(20) = New Vector2(0 - c1 - c2, 0 + c1 + c5 + d3)
        Punkt(21) = New Vector2(0 - c1 - c2 - c3, 0 + c1 + c5 + d3)
        Punkt(22) = New Vector2(0 - c1 - c2 - c3, 0 - d5)
        Punkt(23) = New Vector2(0 - c1 - c2, 0 - d5)

        Punkt(30) = New Vector2(0 - c1 - c2 - c3, 0 + c1 + c5 + d3)
        Punkt(31) = New Vector2(0 - c1 - c2 - c3 - c4, 0 + c1 + c5 + d3)
        Punkt(32) = New Vector2(0 - c1 - c2 - c3 - c4, 0 - d5)
        Punkt(33) = New Vector2(0 - c1 - c2 - c3, 0 - d5)

        ' Horizontal band of height c5 above the L, from x = -c1 - d1 to x = d5.
        Punkt(50) = New Vector2(0 - c1 - d1, 0 + c1)
        Punkt(51) = New Vector2(0 + d5, 0 + c1)
        Punkt(52) = New Vector2(0 + d5, 0 + c1 + c5)
        Punkt(53) = New Vector2(0 - c1 - d1, 0 + c1 + c5)

        ' Fills the gap between x = -c1 - c2 and the left end of the band above, over the same
        ' height c5.
        Punkt(60) = New Vector2(0 - c1 - d1, 0 + c1)
        Punkt(61) = New Vector2(0 - c1 - c2, 0 + c1)
        Punkt(62) = New Vector2(0 - c1 - c2, 0 + c1 + c5)
        Punkt(63) = New Vector2(0 - c1 - d1, 0 + c1 + c5)

        ' Band of height c6 on top of the c5 band, starting d2 to the right of the line x = -c1 -
        ' c2.
        Punkt(70) = New Vector2(0 + d5, 0 + c1 + c5)
        Punkt(71) = New Vector2(0 - c1 - c2 + d2, 0 + c1 + c5)
        Punkt(72) = New Vector2(0 - c1 - c2 + d2, 0 + c1 + c5 + c6)
        Punkt(73) = New Vector2(0 + d5, 0 + c1 + c5 + c6)

        ' Block of width d2 and height d3 just left of the c6 band's start, reaching the top of
        ' the tall vertical layers.
        Punkt(80) = New Vector2(0 - c1 - c2 + d2, 0 + c1 + c5)
        Punkt(81) = New Vector2(0 - c1 - c2, 0 + c1 + c5)
        Punkt(82) = New Vector2(0 - c1 - c2, 0 + c1 + c5 + d3)
        Punkt(83) = New Vector2(0 - c1 - c2 + d2, 0 + c1 + c5 + d3)


        ' Deckenplatte
        Punkt(90) = Punkt(83)
        Punkt(91) = Punkt(21)

        ' Punkt(92) and Punkt(93) lie d4 above the top of the tall layers.
        Punkt(92) = New Vector2(0 - c1 - c2 - c3, 0 + c1 + c5 + d3 + d4)
        Punkt(93) = New Vector2(0 - c1 - c2 + d2, 0 + c1 + c5 + d3 + d4)

        ' U Werte
        Punkt(200) = New Vector2(0 + 0, 0 - d5 / 2)
        Punkt(201) = New Vector2(0 - c1 - c2 - c3 - c4, 0 - d5 / 2)
        Punkt(202) = New Vector2(0 + d5 / 2, 0 + 0)
        Punkt(203) = New Vector2(0 + d5 / 2, 0 + c1 + c5 + c6)

        ' Beschriftungen
        Punkt(210) = New Vector2(d5 / 2, 0 - d5 / 2)
        ' The name label sits midway between the outer wall face and the right end of the slab,
        ' 0.5 above the top of the tall layers.
        Punkt(212) = New Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(31).y + 0.5)

        ' Maßketten
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y)
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(73).y)
        ' Points 222 and 223 share y, so they span from the outer wall face to x = d5.
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(31).y)


        ' Fahnen für die Randbedingungen

        Dim PF1_1 As Vector2 = New Vector2(Punkt(0).x - c1 / 2, 0 - d5 / 2 + 0.1)
        Dim PF1_2 As Vector2 = New Vector2(Punkt(0).x + 0.125, 0 - d5 / 2 + 0.1)
        Punkt(240) = PF1_1
        Punkt(241) = PF1_2
        Dim PF2_1 As Vector2 = New Vector2(Punkt(0).x - c1 - c2 / 2, 0 - d5 / 2 + 0.18)
        Dim PF2_2 As Vector2 = New Vector2(Punkt(0).x + 0.125, 0 - d5 / 2 + 0.18)
        Punkt(242) = PF2_1
        Punkt(243) = PF2_2
        Dim PF3_1 As Vector2 = New Vector2(Punkt(0).x - c1 - c2 - c3 / 2, 0 - d5 / 2 + 0.26)
        Dim PF3_2 As Vector2 = New Vector2(Punkt(0).x + 0.125, 0 - d5 / 2 + 0.26)
        Punkt(244) = PF3_1
        Punkt(245) = PF3_2
        Dim PF4_1 As Vector2 = New Vector2(Punkt(0).x - c1 - c2 - c3 - c4 / 2, 0 - d5 / 2 + 0.34)
        Dim PF4_2 As Vector2 = New Vector2(Punkt(0).x + 0.125, 0 - d5 / 2 + 0.34)
        Punkt(246) = PF4_1
        Punkt(247) = PF4_2

        ' These flags start in the middle of the c5 and c6 bands and run down to y = -0.2, offset
        ' 0.1 and 0.18 right of d5/2.
        Dim PF5_1 As Vector2 = New Vector2(d5 / 2 + 0.1, Punkt(1).y + c1 + c5 / 2)
        Dim PF5_2 As Vector2 = New Vector2(d5 / 2 + 0.1, Punkt(1).y - 0.2)
        Punkt(248) = PF5_1
        Punkt(249) = PF5_2
        Dim PF6_1 As Vector2 = New Vector2(d5 / 2 + 0.18, Punkt(1).y + c1 + c5 + c6 / 2)
        Dim PF6_2 As Vector2 = New Vector2(d5 / 2 + 0.18, Punkt(1).y - 0.2)
        Punkt(250) = PF6_1
        Punkt(251) = PF6_2


        ' Both lengths are taken from the dimension chain points, so the U-value sections and the
        ' dimension chains follow the same extents.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class
