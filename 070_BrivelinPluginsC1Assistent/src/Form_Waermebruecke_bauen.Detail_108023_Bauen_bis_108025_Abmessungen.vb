' Builds thermal-bridge detail models for a form. One routine turns a point table into a PsiTherm
' view with material areas, boundary conditions, U-value sections, dimension chains, texts and
' labels. Others prepare detail 108025: they preset the calculation mode, material selectors,
' thickness values and preview image, and compute its point coordinates. The routines share the
' form's Punkt and Wirkungslaenge arrays, which a dimension routine must fill before a build
' routine reads them. They also share the material selectors and thickness text fields, which the
' presetting routine fills and the dimension routine reads back.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits Form

    '' 108023 beheizte Wohnung 103 Aussenecke

    ' Beim Einfügen der Detaildaten kann folgendes eingestellt werden

    ' Setzt die Materialien vor

    ' Setzt die Randbedingungen vor

    ' Nach dem Aufruf durch den User wird die Detaildatenroutine gestartet.

    Private Sub Detail_108023_Bauen()
        Try
            ' The calculation mode comes from Support.GetItemData for the selected entry; its
            ' value picks CalculationType below and decides whether dimension chains are drawn.
            Dim Berechnungsart As Integer = Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Abmessungen initialisieren
            Detail_108023_Abmessungen()

            ' Detail_108023_Abmessungen has already refilled Punkt and Wirkungslaenge by this
            ' point, and every coordinate used below is read from those arrays.
            Dim currentView As IView = Torvolio.CyCore.Application.ActiveView
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(currentView, 20)
            ' If no detail element is created, the routine returns quietly: no message is shown
            ' and the form stays open, because Me.Close is skipped.
            If (Detail Is Nothing) Then Return

            ' Materialien intialisieren
            Dim Material_Waermeschutz As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Selectors map to layers by fixed index, slots 1 to 6 here and slot 0 last for the
            ' exterior insulation, so reordering selectors on the form changes which material
            ' lands in which area.
            Dim Material_Putz As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Mauerwerk_YTONG As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_Putz_aussen As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_Dach As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_Mauerwerk_Aussenwand As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_Daemmung_Aussen As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' Two materials come from the separate Auswahl_Material_unsichtbar list, slots 0 and
            ' 2; slot 0 fills area F_3, and slot 2 fills both F_7 and F_8.
            Dim Material_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_YTONG_PP4_37_5 As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial

            ' Flächen und Randbedingungen einfügen

            Dim F_1 As New Poly2
            ' Each area is a closed polygon built from point indices grouped by tens, and
            ' CreateHeatArea takes the polygon, its material and a mesh density; this first area
            ' is the only one meshed coarsely.
            F_1.AddPoint(Punkt(0)) ' Wand rechts 
            F_1.AddPoint(Punkt(1)) ' Wand rechts
            F_1.AddPoint(Punkt(2)) ' Wand rechts oben
            F_1.AddPoint(Punkt(3)) ' Wand oben
            F_1.AddPoint(Punkt(4)) ' Wand oben außen
            F_1.AddPoint(Punkt(5)) ' Wand außen unten
            Detail.CreateHeatArea(F_1, Material_Waermeschutz, False, eMeshDensity.mdCoarse, False)

            Dim F_1u2 As New Poly2 ' Wand oben unter Dach
            F_1u2.AddPoint(Punkt(10))
            F_1u2.AddPoint(Punkt(11))
            F_1u2.AddPoint(Punkt(12))
            F_1u2.AddPoint(Punkt(13))
            Detail.CreateHeatArea(F_1u2, Material_Putz, False, eMeshDensity.mdFine, False)

            Dim F_1u3 As New Poly2 ' Wand oben unter dach
            F_1u3.AddPoint(Punkt(20))
            F_1u3.AddPoint(Punkt(21))
            F_1u3.AddPoint(Punkt(22))
            F_1u3.AddPoint(Punkt(23))
            Detail.CreateHeatArea(F_1u3, Material_Mauerwerk_YTONG, False, eMeshDensity.mdFine, False)

            ' Daemmung_einfuegen receives the detail and three corners of the area F_1u3 just
            ' created, in the order 23, 20, 22; the same pattern follows F_5 and F_6.
            Call Daemmung_einfuegen(Detail, Punkt(23), Punkt(20), Punkt(22))

            Dim F_1u3u1 As New Poly2 ' Wand oben unter dach
            F_1u3u1.AddPoint(Punkt(30))
            F_1u3u1.AddPoint(Punkt(31))
            F_1u3u1.AddPoint(Punkt(32))
            F_1u3u1.AddPoint(Punkt(33))
            Detail.CreateHeatArea(F_1u3u1, Material_Putz_aussen, False, eMeshDensity.mdFine, False)

            Dim F_2 As New Poly2 ' Dachisolierung
            F_2.AddPoint(Punkt(50))
            F_2.AddPoint(Punkt(51))
            F_2.AddPoint(Punkt(52))
            F_2.AddPoint(Punkt(53))
            Detail.CreateHeatArea(F_2, Material_Dach, False, eMeshDensity.mdFine, False)


            Dim F_3 As New Poly2 ' Hinterlüftung Dach
            F_3.AddPoint(Punkt(60))
            F_3.AddPoint(Punkt(61))
            F_3.AddPoint(Punkt(62))
            F_3.AddPoint(Punkt(63))
            Detail.CreateHeatArea(F_3, Material_unsichtbar, False, eMeshDensity.mdMedium, False)

            Dim F_5 As New Poly2 ' Außenwand
            F_5.AddPoint(Punkt(70))
            F_5.AddPoint(Punkt(71))
            F_5.AddPoint(Punkt(72))
            F_5.AddPoint(Punkt(73))
            Detail.CreateHeatArea(F_5, Material_Mauerwerk_Aussenwand, False, eMeshDensity.mdFine, False)

            Call Daemmung_einfuegen(Detail, Punkt(71), Punkt(70), Punkt(72))

            Dim F_6 As New Poly2 ' Außenwand
            F_6.AddPoint(Punkt(80))
            F_6.AddPoint(Punkt(81))
            F_6.AddPoint(Punkt(82))
            F_6.AddPoint(Punkt(83))
            ' F_6 reuses the exterior wall material of F_5, so one selector drives both areas.
            Detail.CreateHeatArea(F_6, Material_Mauerwerk_Aussenwand, False, eMeshDensity.mdFine, False)

            Call Daemmung_einfuegen(Detail, Punkt(81), Punkt(80), Punkt(82))

            Dim F_7 As New Poly2 ' Attika
            F_7.AddPoint(Punkt(90))
            F_7.AddPoint(Punkt(91))
            F_7.AddPoint(Punkt(92))
            F_7.AddPoint(Punkt(93))
            Detail.CreateHeatArea(F_7, Material_YTONG_PP4_37_5, False, eMeshDensity.mdMedium, False)

            Dim F_8 As New Poly2 ' Fensterbank
            F_8.AddPoint(Punkt(100))
            F_8.AddPoint(Punkt(101))
            F_8.AddPoint(Punkt(102))
            F_8.AddPoint(Punkt(103))
            Detail.CreateHeatArea(F_8, Material_YTONG_PP4_37_5, False, eMeshDensity.mdMedium, False)

            Dim RB_1 As New Poly2
            RB_1.AddPoint(Punkt(32))
            RB_1.AddPoint(Punkt(31))
            ' Boundary conditions are two-point polylines; the two outside segments share
            ' Punkt(31) and the two inside segments share Punkt(0), and each takes colour, text
            ' and Psi and f values from its own set of RB_ form members.
            Detail.CreateHeatBoundary(BoundaryType.outside, RB_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim RB_2 As New Poly2
            RB_2.AddPoint(Punkt(31))
            RB_2.AddPoint(Punkt(73))
            Detail.CreateHeatBoundary(BoundaryType.outside, RB_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim RB_3 As New Poly2
            RB_3.AddPoint(Punkt(0))
            RB_3.AddPoint(Punkt(1))
            Detail.CreateHeatBoundary(BoundaryType.inside, RB_3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim RB_4 As New Poly2
            RB_4.AddPoint(Punkt(0))
            RB_4.AddPoint(Punkt(5))
            Detail.CreateHeatBoundary(BoundaryType.inside, RB_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            ' Each U-value section runs between a pair of helper points and gets its effective
            ' length from Wirkungslaenge, filled by the dimension routine together with Punkt,
            ' plus a factor of 1.0.
            Detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            Detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)

            '' Berechnungsart 
            Select Case Berechnungsart
                ' Modes 0 and 1 both give ctPsiAndTemperature and mode 2 gives ctPsiAndUValue; any
                ' other value leaves CalculationType as the new detail had it.
                Case 0
                    Detail.CalculationType = eCalculationType.ctPsiAndTemperature
                Case 1
                    Detail.CalculationType = eCalculationType.ctPsiAndTemperature
                Case 2
                    Detail.CalculationType = eCalculationType.ctPsiAndUValue
            End Select


            ' Masksketten
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then
                ' Dimension chains are drawn only for modes 0 and 1, so a mode 2 calculation shows
                ' none; both chains use the same offset of -0.3.
                Call Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW")
                Call Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            ' Text einfügen
            Call Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Call Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_108_023, HAlignment.Center)

            ' Beschriftung einfügen
            If Beschriftung = True Then
                ' Labels 1 to 4 pass WO and labels 5 and 6 pass NS as the last argument; each
                ' takes an anchor and an end point from consecutive Punkt indices 240 to 251.
                Call Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "WO")
                Call Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "WO")
                Call Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "WO")
                Call Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "4", "WO")
                Call Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "5", "NS")
                Call Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "6", "NS")
            End If

            'Ansichtsgröße ändern
            Detail.ZoomAll()

            ' Neue geänderte View aufrufen
            Torvolio.CyCore.Application.OnMdiChildActivate(Detail.ParentView)

            ' The form closes only when building and view activation finished without an
            ' exception.
            Me.Close()

        Catch ex As Exception
            ' Any exception from building is shown with its message and stack trace, and the form
            ' is not closed.
            MsgBox(ex.Message + " / " + ex.StackTrace)

        End Try


    End Sub

    ''' <summary>
    ''' Prepares the form for detail 108025: five material selectors and five thickness fields are
    ''' activated, filled from the material database and given preset values, and the preview image
    ''' is requested.
    ''' </summary>
    Private Sub Detail_108025_Setzen()
        Dim Materialaufwand As Integer
        ' Material is sized 0 to 10 but only slots 1 to 5 are filled, matching selector slots 1 to
        ' 5; selector 0 is not initialised here.
        Dim Material(10) As IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, False, False, False) ' Berechnungsart wählen (0 - Alle, 1 - Temperatur, 2 - U-Wert)

        ' Materialaufwand sets the number of activated selectors and thickness fields and also
        ' bounds the loop below, so it must change together with the five lookups and five
        ' Materialdicke calls.
        Materialaufwand = 5
        Call Materialauswahl_aktivieren(Materialaufwand) ' Anzahl der benötigten Materialien setzen 

        Call Materialdicke_aktivieren(Materialaufwand) ' Anzahl der benötigten Materialdicken setzen

        'Daten in Form laden und geladene Materialien setzen
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Slots 1 and 3 both look up Material_Putz, so inner and outer plaster start as the same
        ' material but remain separately selectable.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        For i As Integer = 1 To Materialaufwand
            Call Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' Each call passes three values; in every call here the first lies between the second and
        ' third, e.g. 0.3 within 0.15 to 0.6 for the masonry.
        Call Materialdicke_1_setzen(0.01, 0.002, 0.05) ' Innen-Putz
        Call Materialdicke_2_setzen(0.3, 0.15, 0.6) ' YTONG Mauerwerk
        Call Materialdicke_3_setzen(0.015, 0.002, 0.05) ' Außen-Putz 
        Call Materialdicke_4_setzen(0.2, 0.15, 0.3) ' YTONG Dach
        Call Materialdicke_5_setzen(0.1, 0.05, 0.3) ' Multipor

        Call Vorlage_Vorschau(108025) ' ' Bild laden

    End Sub

    ' Vorschaubild laden
    Private Sub Detail_108025_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator;
        ' Image.FromFile throws if the file is missing and keeps the file open while the image is
        ' in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_108025.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes every coordinate of detail 108025 from the five thickness fields and fixed sizes,
    ''' with Punkt(0) at the origin, x growing to the right and y upward, and derives the effective
    ''' lengths for the U-value sections.
    ''' </summary>
    Private Sub Detail_108025_Abmessungen()
        ' lesen der benötigten parameter

        Dim Dicke_1, Dicke_2, Dicke_3, Dicke_4, Dicke_5 As Double

        ' CSng throws on text that cannot be read as a number, and each value passes through
        ' Single precision before widening to Double, so 0.3 is stored as about 0.30000001.
        Dicke_1 = CSng(Dicke_Material_1.Text)
        Dicke_2 = CSng(Dicke_Material_2.Text)
        Dicke_3 = CSng(Dicke_Material_3.Text)
        Dicke_4 = CSng(Dicke_Material_4.Text)
        Dicke_5 = CSng(Dicke_Material_5.Text)

        ' These sizes are fixed: 0.07 shifts the left edge of points 50 to 53 and 60 to 63, 0.25
        ' is the width of the blocks 80 to 83 and 90 to 93, and 0.4 sets the top of 30 to 33 and
        ' 80 to 83.
        Dim Dicke_Dach_Isolierung As Double = 0.07
        Dim Position_Alb_Daemmung_oben As Double = 0.25
        Dim Position_Alb_Daemmung_unten As Double = 0.4

        Dim Dicke_Attika As Double = 0.03
        Dim Breite_Sturz As Double = 0.07
        Dim Breite_Laibung_unten As Double = 0.03

        Dim Breite_Modell As Double
        ' Breite_Modell is three times the total wall thickness but at least 1; 0.01 + 0.3 + 0.015
        ' = 0.325 gives 0.975 and so 1, while a 0.4 masonry layer gives 3 × 0.425 = 1.275.
        If (Dicke_1 + Dicke_2 + Dicke_3) * 3 > 1 Then
            Breite_Modell = (Dicke_1 + Dicke_2 + Dicke_3) * 3
        Else
            Breite_Modell = 1
        End If


        ' Definieren der Punkte
        ReDim Punkt(300)
        ' Both arrays are re-created without Preserve, so values from an earlier run are gone;
        ' Punkt spans 0 to 300 and Wirkungslaenge 0 to 2, with only slots 1 and 2 set.
        ReDim Wirkungslaenge(2)

        ' Points 0 to 5 outline an L-shaped band of thickness Dicke_1 around the origin, running
        ' right to Breite_Modell above y = 0 and down to -Breite_Modell left of x = 0.
        Punkt(0) = New Vector2(0 + 0, 0 + 0) '0
        Punkt(1) = New Vector2(0 + Breite_Modell, 0 + 0) '1
        Punkt(2) = New Vector2(0 + Breite_Modell, 0 + Dicke_1) '2
        Punkt(3) = New Vector2(0 - Dicke_1, 0 + Dicke_1) '3
        Punkt(4) = New Vector2(0 - Dicke_1, 0 - Breite_Modell) '4
        Punkt(5) = New Vector2(0 + 0, 0 - Breite_Modell) '5
        ' Points 10 to 13 and 30 to 33 stack the next layers leftward: Dicke_2 starting at x =
        ' -Dicke_1, then Dicke_3 outside it, with the outer layer reaching up to Dicke_1 + Dicke_4
        ' + 0.4.
        Punkt(10) = New Vector2(0 - Dicke_1, 0 + Dicke_1) '10
        Punkt(11) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1) '11
        Punkt(12) = New Vector2(0 - Dicke_1 - Dicke_2, 0 - Breite_Modell) '12
        Punkt(13) = New Vector2(0 - Dicke_1, 0 - Breite_Modell) '13
        Punkt(30) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1 + Dicke_4 + Position_Alb_Daemmung_unten) '30
        Punkt(31) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, 0 + Dicke_1 + Dicke_4 + Position_Alb_Daemmung_unten) '31
        Punkt(32) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, 0 - Breite_Modell) '32
        Punkt(33) = New Vector2(0 - Dicke_1 - Dicke_2, 0 - Breite_Modell) '33
        ' Points 50 to 53 form a band Dicke_4 high on top of y = Dicke_1, from 0.07 left of x =
        ' -Dicke_1 to Breite_Modell; 60 to 63 share that left edge and end at -Dicke_1 - Dicke_2 +
        ' 0.1.
        Punkt(50) = New Vector2(0 - Dicke_1 - Dicke_Dach_Isolierung, 0 + Dicke_1) '50
        Punkt(51) = New Vector2(0 + Breite_Modell, 0 + Dicke_1) '51
        Punkt(52) = New Vector2(0 + Breite_Modell, 0 + Dicke_1 + Dicke_4) '52
        Punkt(53) = New Vector2(0 - Dicke_1 - Dicke_Dach_Isolierung, 0 + Dicke_1 + Dicke_4) '53
        Punkt(60) = New Vector2(0 - Dicke_1 - Dicke_Dach_Isolierung, 0 + Dicke_1) '60
        Punkt(61) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz + Breite_Laibung_unten, 0 + Dicke_1) '61
        Punkt(62) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz + Breite_Laibung_unten, 0 + Dicke_1 + Dicke_4) '62
        Punkt(63) = New Vector2(0 - Dicke_1 - Dicke_Dach_Isolierung, 0 + Dicke_1 + Dicke_4) '63
        ' Points 70 to 73 form a band Dicke_5 high above the Dicke_4 band, starting 0.25 right of
        ' layer 2's outer face; with Dicke_1 0.01 and Dicke_2 0.3 it starts at x = 0.25 - 0.31 =
        ' -0.06.
        Punkt(70) = New Vector2(0 + Breite_Modell, 0 + Dicke_1 + Dicke_4) '70
        Punkt(71) = New Vector2(0 - Dicke_1 - Dicke_2 + Position_Alb_Daemmung_oben, 0 + Dicke_1 + Dicke_4) '71
        Punkt(72) = New Vector2(0 - Dicke_1 - Dicke_2 + Position_Alb_Daemmung_oben, 0 + Dicke_1 + Dicke_4 + Dicke_5) '72
        Punkt(73) = New Vector2(0 + Breite_Modell, 0 + Dicke_1 + Dicke_4 + Dicke_5) '73
        ' Points 80 to 83 form a 0.25 wide, 0.4 high block on the Dicke_4 band at layer 2's outer
        ' face, and 90 to 93 a 0.03 high strip on its top that reuses points 83 and 30 as two
        ' corners.
        Punkt(80) = New Vector2(0 - Dicke_1 - Dicke_2 + Position_Alb_Daemmung_oben, 0 + Dicke_1 + Dicke_4) '80
        Punkt(81) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1 + Dicke_4) '81
        Punkt(82) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1 + Dicke_4 + Position_Alb_Daemmung_unten) '82
        Punkt(83) = New Vector2(0 - Dicke_1 - Dicke_2 + Position_Alb_Daemmung_oben, 0 + Dicke_1 + Dicke_4 + Position_Alb_Daemmung_unten) '83
        Punkt(90) = Punkt(83)
        Punkt(91) = Punkt(30)
        Punkt(92) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1 + Dicke_4 + Position_Alb_Daemmung_unten + Dicke_Attika) '92
        Punkt(93) = New Vector2(0 - Dicke_1 - Dicke_2 + Position_Alb_Daemmung_oben, 0 + Dicke_1 + Dicke_4 + Position_Alb_Daemmung_unten + Dicke_Attika) '93
        ' Points 100 to 103 form a 0.07 wide strip at layer 2's outer face within the Dicke_4
        ' band, and 110 to 113 the 0.03 wide strip next to it.
        Punkt(100) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz, 0 + Dicke_1) '100
        Punkt(101) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1) '101
        Punkt(102) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Dicke_1 + Dicke_4) '102
        Punkt(103) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz, 0 + Dicke_1 + Dicke_4) '103
        Punkt(110) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz + Breite_Laibung_unten, 0 + Dicke_1) '110
        Punkt(111) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz, 0 + Dicke_1) '111
        Punkt(112) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz, 0 + Dicke_1 + Dicke_4) '112
        Punkt(113) = New Vector2(0 - Dicke_1 - Dicke_2 + Breite_Sturz + Breite_Laibung_unten, 0 + Dicke_1 + Dicke_4) '113

        ' Hilfspunkte definieren
        Punkt(200) = New Vector2(0, 0 - Breite_Modell / 2)
        ' The U-value section points cross the model halfway along each leg: 200 to 201
        ' horizontally at y = -Breite_Modell/2 out to layer 3's outer face, and 202 to 203
        ' vertically at x = Breite_Modell/2 up to the top of the Dicke_5 band.
        Punkt(201) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, 0 - Breite_Modell / 2)
        Punkt(202) = New Vector2(0 + Breite_Modell / 2, 0)
        Punkt(203) = New Vector2(0 + Breite_Modell / 2, 0 + Dicke_1 + Dicke_4 + Dicke_5)

        ' Text 
        Punkt(210) = New Vector2(Breite_Modell / 2, 0 - Breite_Modell / 2) ' Text "Beheizt"
        ' The detail name is centred between the x values of points 31 and 70 and placed 0.5 above
        ' point 31.
        Punkt(212) = New Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(31).y + 0.5) ' Detail Name

        ' Masskette
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y)
        ' Chain 220 to 221 runs along layer 3's outer face from y = -Breite_Modell to the top of
        ' the Dicke_5 band; chain 222 to 223 runs at the height of point 31 from that face to x =
        ' Breite_Modell.
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(73).y)
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(31).y)

        ' Beschriftung einfügen
        Punkt(240) = New Vector2(Punkt(0).x - Dicke_1 / 2, 0 - Breite_Modell / 2 + 0.1)
        ' Label anchors sit in the middle of layers 1, 2 and 3 with their end points at x = 0.125,
        ' and each pair is 0.08 higher than the one before (0.1, 0.18, 0.26), so the leaders do
        ' not coincide.
        Punkt(241) = New Vector2(Punkt(0).x + 0.125, 0 - Breite_Modell / 2 + 0.1)

        Punkt(242) = New Vector2(Punkt(0).x - Dicke_1 - Dicke_2 / 2, 0 - Breite_Modell / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.125, 0 - Breite_Modell / 2 + 0.18)

        Punkt(244) = New Vector2(Punkt(0).x - Dicke_1 - Dicke_2 - Dicke_3 / 2, 0 - Breite_Modell / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.125, 0 - Breite_Modell / 2 + 0.26)

        ' Labels 4 and 5 run from y = -0.2 into the middle of the Dicke_4 and Dicke_5 bands, at x
        ' offsets of 0.1 and 0.18 past Breite_Modell/2.
        Punkt(246) = New Vector2(Breite_Modell / 2 + 0.1, Punkt(1).y + Dicke_1 + Dicke_4 / 2)
        Punkt(247) = New Vector2(Breite_Modell / 2 + 0.1, Punkt(1).y - 0.2)

        Punkt(248) = New Vector2(Breite_Modell / 2 + 0.18, Punkt(1).y + Dicke_1 + Dicke_4 + Dicke_5 / 2)
        Punkt(249) = New Vector2(Breite_Modell / 2 + 0.18, Punkt(1).y - 0.2)

        ' Wirkungslänge für u-Wert setzen
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class
