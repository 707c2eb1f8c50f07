' Builds a two-dimensional PsiTherm heat-flow model of detail 104004 from the shared Punkt point
' table and prepares the form for detail 104005: it sets up the material pickers and thickness
' fields, shows a preview picture and computes the point table. Detail_104004_Bauen calls
' Detail_104004_Abmessungen before it reads any Punkt or Wirkungslaenge entry, so the build must
' always run after a dimension routine. Detail_104005_Abmessungen turns the six thickness text
' boxes into corner coordinates that share one origin. Each region there is a rectangle of four
' numbered points, and labels, flags, dimension chain and U-value cut take their positions from
' the 200+ indices.
Imports Brivelin
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


#Region " Globale Variable "

    'Wärmebrückeknoten

    '########## KONSTRUKTIONSANFORDERUNG_BAUEN ##########
    '### Punkt ###

#End Region


#Region " 104004 Wärmebrückeknoten in der Gebäudeecke "
    ''' <summary>
    ''' Creates a new PsiTherm view and fills it with heat areas, boundaries, a U-value cut and
    ''' labels, all placed from the Punkt table; the form closes only when every step succeeded.
    ''' </summary>
    Private Sub Detail_104004_Bauen()

        Try
            'aktuelle View
            Dim Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            Dim View As IView
            ' The dimension routine runs before any Punkt index is read, so the coordinates
            ' reflect the thickness fields as they are at the moment of the build.
            Detail_104004_Abmessungen()

            'Berechnung anlegen, wenn keine offen
            View = Application.ActiveView
            ' When no view comes back, the sub returns at once: nothing is built, no error is
            ' shown and the form stays open.
            Dim CurrentPsiThermView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If CurrentPsiThermView Is Nothing Then Exit Sub

            'Material deklarieren
            Dim Material1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Material1 to Material6 come from selectors 1 to 6, while Material7 takes selector 0.
            Dim Material2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material3 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material4 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material5 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material6 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material7 As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' These three materials come from a second, hidden selector array and use its indices
            ' 0, 2 and 3.
            Dim Material_3b As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_Rahmen As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Material_TX_Measure As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            '#####################################
            '########## ERSTELLEN VON ELEMENTEN ##########
            'Material_1
            Dim MaterialArea1 As New CyMath.Geo2D.Poly2
            ' Each heat area is a four-corner polygon whose corners are added in point-number
            ' order, so the point table must list them around the outline and not crosswise.
            MaterialArea1.AddPoint(Punkt(1))
            MaterialArea1.AddPoint(Punkt(2))
            MaterialArea1.AddPoint(Punkt(3))
            MaterialArea1.AddPoint(Punkt(4))
            ' Standard mesh is used here; the Material2 and Material6 areas use Dense and the two
            ' frame areas use Coarse.
            CurrentPsiThermView.CreateHeatArea(MaterialArea1, Material1, False, eMeshDensity.Standard, False)

            'Material_2(10,11,12,13)
            Dim MaterialArea2 As New CyMath.Geo2D.Poly2
            MaterialArea2.AddPoint(Punkt(10))
            MaterialArea2.AddPoint(Punkt(11))
            MaterialArea2.AddPoint(Punkt(12))
            MaterialArea2.AddPoint(Punkt(13))
            CurrentPsiThermView.CreateHeatArea(MaterialArea2, Material2, False, eMeshDensity.Dense, False)

            'Material_3(20 - 23) 

            Dim MaterialArea3 As New CyMath.Geo2D.Poly2
            MaterialArea3.AddPoint(Punkt(20))
            MaterialArea3.AddPoint(Punkt(21))
            MaterialArea3.AddPoint(Punkt(22))
            MaterialArea3.AddPoint(Punkt(23))
            CurrentPsiThermView.CreateHeatArea(MaterialArea3, Material3, False, eMeshDensity.Standard, False)

            'Material_4(30 - 33, 35 - 38)
            Dim MaterialArea4_1 As New CyMath.Geo2D.Poly2
            MaterialArea4_1.AddPoint(Punkt(30))
            MaterialArea4_1.AddPoint(Punkt(31))
            MaterialArea4_1.AddPoint(Punkt(32))
            MaterialArea4_1.AddPoint(Punkt(33))
            CurrentPsiThermView.CreateHeatArea(MaterialArea4_1, Material4, False, eMeshDensity.Standard, False)

            ' Material4 fills two separate rectangles (30–33 and 35–38), each registered as its
            ' own heat area.
            Dim MaterialArea4_2 As New CyMath.Geo2D.Poly2
            MaterialArea4_2.AddPoint(Punkt(35))
            MaterialArea4_2.AddPoint(Punkt(36))
            MaterialArea4_2.AddPoint(Punkt(37))
            MaterialArea4_2.AddPoint(Punkt(38))
            CurrentPsiThermView.CreateHeatArea(MaterialArea4_2, Material4, False, eMeshDensity.Standard, False)

            'Material_5(40 - 43, 45 - 48)
            Dim MaterialArea5_1 As New CyMath.Geo2D.Poly2
            MaterialArea5_1.AddPoint(Punkt(40))
            MaterialArea5_1.AddPoint(Punkt(41))
            MaterialArea5_1.AddPoint(Punkt(42))
            MaterialArea5_1.AddPoint(Punkt(43))
            CurrentPsiThermView.CreateHeatArea(MaterialArea5_1, Material5, False, eMeshDensity.Standard, False)

            ' As with Material4, one material covers two separate rectangles, 40–43 and 45–48.
            Dim MaterialArea5_2 As New CyMath.Geo2D.Poly2
            MaterialArea5_2.AddPoint(Punkt(45))
            MaterialArea5_2.AddPoint(Punkt(46))
            MaterialArea5_2.AddPoint(Punkt(47))
            MaterialArea5_2.AddPoint(Punkt(48))
            CurrentPsiThermView.CreateHeatArea(MaterialArea5_2, Material5, False, eMeshDensity.Standard, False)

            'Material_6
            'Material_6_a(50 - 53)
            Dim MaterialArea6_a_1 As New CyMath.Geo2D.Poly2
            MaterialArea6_a_1.AddPoint(Punkt(50))
            MaterialArea6_a_1.AddPoint(Punkt(51))
            MaterialArea6_a_1.AddPoint(Punkt(52))
            MaterialArea6_a_1.AddPoint(Punkt(53))
            CurrentPsiThermView.CreateHeatArea(MaterialArea6_a_1, Material6, False, eMeshDensity.Dense, False)
            ' The insulation helper receives the first, second and fourth corners of the area, not
            ' all four.
            Daemmung_einfuegen(CurrentPsiThermView, Punkt(50), Punkt(51), Punkt(53))

            'Material_6_a(60 - 63)
            Dim MaterialArea6_a_2 As New CyMath.Geo2D.Poly2
            MaterialArea6_a_2.AddPoint(Punkt(60))
            MaterialArea6_a_2.AddPoint(Punkt(61))
            MaterialArea6_a_2.AddPoint(Punkt(62))
            MaterialArea6_a_2.AddPoint(Punkt(63))
            CurrentPsiThermView.CreateHeatArea(MaterialArea6_a_2, Material6, False, eMeshDensity.Dense, False)
            ' Same pattern for the second insulation piece: corners 60, 61 and 63.
            Daemmung_einfuegen(CurrentPsiThermView, Punkt(60), Punkt(61), Punkt(63))

            'Material_6_a(70 - 73)
            Dim MaterialArea6_a_3 As New CyMath.Geo2D.Poly2
            MaterialArea6_a_3.AddPoint(Punkt(70))
            MaterialArea6_a_3.AddPoint(Punkt(71))
            MaterialArea6_a_3.AddPoint(Punkt(72))
            MaterialArea6_a_3.AddPoint(Punkt(73))
            CurrentPsiThermView.CreateHeatArea(MaterialArea6_a_3, Material6, False, eMeshDensity.Dense, False)
            Daemmung_einfuegen(CurrentPsiThermView, Punkt(70), Punkt(71), Punkt(73))

            'Material_Rahmen(80 - 83)
            Dim MaterialArea7_1 As New CyMath.Geo2D.Poly2
            MaterialArea7_1.AddPoint(Punkt(80))
            MaterialArea7_1.AddPoint(Punkt(81))
            MaterialArea7_1.AddPoint(Punkt(82))
            MaterialArea7_1.AddPoint(Punkt(83))
            ' The frame areas take their material from hidden selector 2 and get the coarsest
            ' mesh.
            CurrentPsiThermView.CreateHeatArea(MaterialArea7_1, Material_Rahmen, False, eMeshDensity.Coarse, False)

            'Material_Rahmen(90 - 93)
            Dim MaterialArea7_2 As New CyMath.Geo2D.Poly2
            MaterialArea7_2.AddPoint(Punkt(90))
            MaterialArea7_2.AddPoint(Punkt(91))
            MaterialArea7_2.AddPoint(Punkt(92))
            MaterialArea7_2.AddPoint(Punkt(93))
            CurrentPsiThermView.CreateHeatArea(MaterialArea7_2, Material_Rahmen, False, eMeshDensity.Coarse, False)

            'Rand oben
            Dim Grenze_Aussen_2 As New CyMath.Geo2D.Poly2
            ' The outside boundary runs from point 73 to point 62.
            Grenze_Aussen_2.AddPoint(Punkt(73))
            Grenze_Aussen_2.AddPoint(Punkt(62))
            ' Only the top edge is an outside boundary; every other edge here is an inside one.
            CurrentPsiThermView.CreateHeatBoundary(BoundaryType.outside, Grenze_Aussen_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            'Rand rechts
            Dim Grenze_Innen_1 As New CyMath.Geo2D.Poly2
            ' The right and concrete edges share the RB_Innen_1 colour, text and resistance
            ' settings, while the lower and left edges below use RB_Innen_2.
            Grenze_Innen_1.AddPoint(Punkt(36))
            Grenze_Innen_1.AddPoint(Punkt(35))
            CurrentPsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_Innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            'Rand Beton
            Dim Grenze_Innen_1b As New CyMath.Geo2D.Poly2
            Grenze_Innen_1b.AddPoint(Punkt(31))
            Grenze_Innen_1b.AddPoint(Punkt(30))
            CurrentPsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_Innen_1b, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            'Rand unten
            Dim Grenze_Innen_2 As New CyMath.Geo2D.Poly2
            ' Point 35 is the end of the previous edge and the start of this one, so the two
            ' inside edges meet at one corner.
            Grenze_Innen_2.AddPoint(Punkt(35))
            Grenze_Innen_2.AddPoint(Punkt(22))
            CurrentPsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Rand links
            Dim Grenze_Innen_2b As New CyMath.Geo2D.Poly2
            Grenze_Innen_2b.AddPoint(Punkt(4))
            Grenze_Innen_2b.AddPoint(Punkt(30))
            CurrentPsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_Innen_2b, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Uwert_Abschnitt
            Dim AbschnittA As Vector2
            Dim AbschnittB As Vector2
            AbschnittA = Punkt(200)
            AbschnittB = Punkt(201)
            ' The U-value section runs from point 200 to point 201, is labelled "U1" and uses
            ' Wirkungslaenge(1) as its length.
            CurrentPsiThermView.CreateUValueSection(AbschnittA, AbschnittB, "U1", Wirkungslaenge(1), 1)

            'Rechenart einstellen
            Select Case Berechnungsart
                ' Indices 0 and 1 both give temperature factor plus psi value and 2 gives a
                ' temperature profile; any other value leaves the view's calculation type as it
                ' was.
                Case 0 : CurrentPsiThermView.CalculationType = eCalculationType.TemperaturfactorAndPsiValue
                Case 1 : CurrentPsiThermView.CalculationType = eCalculationType.TemperaturfactorAndPsiValue
                Case 2 : CurrentPsiThermView.CalculationType = eCalculationType.TemperatureProfile
            End Select

            'Sonstige Beschriftung
            'Bemassung
            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then
                ' The dimension chain between points 220 and 221 is drawn only for indices 0 and
                ' 1, not for the temperature-profile case.
                Masskette_einfuegen(CurrentPsiThermView, Punkt(220), Punkt(221), -0.3, "AAW")
            End If
            ' Points 210 and 211 carry the same resource text, and point 212 carries the detail's
            ' name.
            Text_einfuegen(CurrentPsiThermView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(CurrentPsiThermView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(CurrentPsiThermView, Punkt(212), My.Resources.Name_Auswahl_104_004, HAlignment.Center)
            'Fahne
            If Beschriftung Then
                ' When Beschriftung is set, six numbered flags are placed; flags 1–3 get "WO" and
                ' flags 4–6 get "NS".
                Fahne_einfuegen(CurrentPsiThermView, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(CurrentPsiThermView, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(CurrentPsiThermView, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(CurrentPsiThermView, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(CurrentPsiThermView, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(CurrentPsiThermView, Punkt(250), Punkt(251), "6", "NS")
            End If

            'all zoom
            CurrentPsiThermView.ZoomAll()

            ' The new view's parent is activated before the form closes, so the freshly built
            ' model becomes the active window.
            Application.OnMdiChildActivate(CurrentPsiThermView.ParentView)
            Close()

        Catch ex As Exception
            ' Any exception in the build ends up here: message and stack trace are shown and the
            ' form stays open, with whatever was already added left in the view.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 104005: enables six material pickers and thickness fields,
    ''' fills them with database materials and starting thicknesses, then selects the preview.
    ''' </summary>
    Private Sub Detail_104005_Setzen()

        'Variablendeklaration
        Dim Max_Anzahl_Materialien As Integer
        ' The array has slots 0 to 10, but only slots 1 to 6 are filled below.
        Dim Material(10) As IAECMaterial

        'Belegung Lambda-Typ (Bemaßung, Fahne)
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Materialauswahl und Materialdicke aktivieren
        'Auswahl_Material(0) ist das Material für die Bemaßung
        Max_Anzahl_Materialien = 6
        ' Pickers and thickness fields are enabled for the count given here, which must match the
        ' loop bound below.
        Materialauswahl_aktivieren(Max_Anzahl_Materialien)
        Materialdicke_aktivieren(Max_Anzahl_Materialien)

        'Material auslesen aus der Materialdatenbank (Name der Ausgangs-Materialien)
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' The plaster material name is looked up for slots 1, 3 and 4, so those three pickers
        ' start with the same material.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)


        'Auswahl_Material auffüllen und im Formular anzeigen
        'Auswahl_Material(0) ist das Material für die Bemaßung
        For i = 1 To Max_Anzahl_Materialien
            ' Only pickers 1 to 6 are initialised; picker 0 keeps whatever it already holds.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        'Materialdicke einsetzen und im Formular anzeigen
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.1, 0.05, 0.3)
        Materialdicke_3_setzen(0.01, 0.002, 0.05)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.2, 0.1, 0.3)
        Materialdicke_6_setzen(0.1, 0.05, 0.2)

        'Vorlage auswählen und Vorlage_Setzen
        Vorlage_Vorschau(104005)


    End Sub
    Private Sub Detail_104005_Vorschau()

        ' The preview path is written with backslashes and then converted to the platform's
        ' directory separator; Image.FromFile throws if the file does not exist there.
        PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_104005.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Computes all corner points for detail 104005 from the six thickness fields, with x growing
    ''' to the right and y upward from the origin at point 1.
    ''' </summary>
    Private Sub Detail_104005_Abmessungen()

        'Variablen Deklaration
        Dim Breite_Medium_1 As Double
        Dim Breite_Medium_2 As Double
        Dim Breite_Medium_3 As Double
        Dim Dicke_Medium_1 As Double
        Dim Dicke_Medium_2 As Double
        Dim Dicke_Medium_3 As Double

        'Werte einsetzen
        Breite_Medium_1 = CSng(Dicke_Material_1.Text)
        ' The first three boxes become the widths of the three vertical layers and boxes 4 to 6
        ' become the thicknesses of the horizontal layers. CSng follows the current culture and
        ' throws on non-numeric text, and each value passes through Single before being stored as
        ' Double.
        Breite_Medium_2 = CSng(Dicke_Material_2.Text)
        Breite_Medium_3 = CSng(Dicke_Material_3.Text)
        Dicke_Medium_1 = CSng(Dicke_Material_4.Text)
        Dicke_Medium_2 = CSng(Dicke_Material_5.Text)
        Dicke_Medium_3 = CSng(Dicke_Material_6.Text)

        ' Width of each of the two frame strips that sit beside the centred block in the top
        ' layer.
        Dim Gips_Breite = 0.07
        Dim Erdbereich_oberhalb As Double
        Dim Erdbereich_seitlich As Double

        Dim Bischofsmuetzen1 As Vector2
        Dim Bischofsmuetzen2 As Vector2
        Dim Bischofsmuetzen3 As Vector2

        ' The side soil width is three times the summed horizontal-layer thickness but never less
        ' than 1. With the starting values 0.01 + 0.2 + 0.1 = 0.31 it gives 0.93, so 1 is used;
        ' with 0.01 + 0.3 + 0.2 it gives 1.53.
        If (Dicke_Medium_1 + Dicke_Medium_2 + Dicke_Medium_3) * 3 > 1 Then
            Erdbereich_seitlich = (Dicke_Medium_1 + Dicke_Medium_2 + Dicke_Medium_3) * 3
        Else
            Erdbereich_seitlich = 1
        End If

        ' The soil above uses the same extent as the side soil.
        Erdbereich_oberhalb = Erdbereich_seitlich

        'Abbildung_Detail_A Punkt(1,..) wie Vortage, Punkt(2,...) im Uhrzeigersinn
        ReDim Punkt(300)
        ' Both arrays are recreated without Preserve, so no point left from an earlier detail
        ' survives; Punkt offers indices 0 to 300 and Wirkungslaenge 0 to 2.
        ReDim Wirkungslaenge(2)

        'Koordinate_280_Wirkungslaenge 200,201, Wärmestrom 210,211, Name_Detail 240 - 
        ''############# Punkt(1,..) Materialien Außenwand ###############
        Punkt(1) = New Vector2(0, 0)
        ' Points 1–4 form the first vertical layer: B1 wide to the left of x = 0, reaching from y
        ' = 0 down to −(side soil + D1).
        Punkt(2) = New Vector2(-Breite_Medium_1, 0)
        Punkt(3) = New Vector2(-Breite_Medium_1, -Erdbereich_seitlich - Dicke_Medium_1)
        Punkt(4) = New Vector2(0, -Erdbereich_seitlich - Dicke_Medium_1)


        '############# Punkt(10,..)Mauerwerk ###############
        Punkt(10) = New Vector2(-Breite_Medium_1, 0)
        ' The second vertical layer sits directly left of the first and has the same height.
        Punkt(11) = New Vector2(-Breite_Medium_1 - Breite_Medium_2, 0)
        Punkt(12) = New Vector2(-Breite_Medium_1 - Breite_Medium_2, -Erdbereich_seitlich - Dicke_Medium_1)
        Punkt(13) = New Vector2(-Breite_Medium_1, -Erdbereich_seitlich - Dicke_Medium_1)

        '############# Punkt(20,..)Medium_3 ###############
        Punkt(20) = New Vector2(-Breite_Medium_1 - Breite_Medium_2, 0)
        ' The third layer continues further left, so its outer edge lies at x = −(B1+B2+B3).
        Punkt(21) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3, 0)
        Punkt(22) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3, -Erdbereich_seitlich - Dicke_Medium_1)
        Punkt(23) = New Vector2(-Breite_Medium_1 - Breite_Medium_2, -Erdbereich_seitlich - Dicke_Medium_1)

        '############# Punkt(30,..)Medium_2 Boden ###############
        Punkt(30) = New Vector2(0, -Dicke_Medium_1)
        ' Rectangle right of x = 0 with the soil width and thickness D1, lying just below y = 0.
        Punkt(31) = New Vector2(Erdbereich_oberhalb, -Dicke_Medium_1)
        Punkt(32) = New Vector2(Erdbereich_oberhalb, 0)
        Punkt(33) = New Vector2(0, 0)

        '############# Punkt(35,..)Betondeckeplatte unterhalb Erdreich ###############
        Punkt(35) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3, -Dicke_Medium_1)
        ' Mirror of points 30–33 on the far left, outside the third vertical layer.
        Punkt(36) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb, -Dicke_Medium_1)
        Punkt(37) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb, 0)
        Punkt(38) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3, 0)

        '############# Punkt(40,..)Boden ###############
        Punkt(40) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb, 0)
        ' This band spans the full model width, from the left soil edge to x = soil width, and is
        ' D2 thick above y = 0.
        Punkt(41) = New Vector2(Erdbereich_oberhalb, 0)
        Punkt(42) = New Vector2(Erdbereich_oberhalb, Dicke_Medium_2)

        Punkt(43) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb, Dicke_Medium_2)

        '############# Punkt(50,..)Dämmung ###############
        Punkt(50) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 - 0.5, Dicke_Medium_2)
        ' A block exactly 1.0 wide, centred on the middle of the second vertical layer and D3
        ' thick, whatever B2 is. With B1 = 0.01 and B2 = 0.1 its centre is at x = −0.06, so it
        ' runs from −0.56 to 0.44.
        Punkt(51) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 + 0.5, Dicke_Medium_2)
        Punkt(52) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 + 0.5, Dicke_Medium_2 + Dicke_Medium_3)
        Punkt(53) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 - 0.5, Dicke_Medium_2 + Dicke_Medium_3)

        ' The right piece of the top layer begins one frame width (0.07) past the block and runs
        ' to the right model edge; in the example above it starts at x = 0.51.
        Punkt(60) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 + 0.5 + Gips_Breite, Dicke_Medium_2)
        Punkt(61) = New Vector2(Erdbereich_oberhalb, Dicke_Medium_2)
        Punkt(62) = New Vector2(Erdbereich_oberhalb, Dicke_Medium_2 + Dicke_Medium_3)
        Punkt(63) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 + 0.5 + Gips_Breite, Dicke_Medium_2 + Dicke_Medium_3)

        Punkt(70) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb, Dicke_Medium_2)
        ' The left piece ends one frame width before the block, at x = −0.63 in the same example,
        ' and begins at the left model edge.
        Punkt(71) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 - 0.5 - Gips_Breite, Dicke_Medium_2)
        Punkt(72) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 / 2 - 0.5 - Gips_Breite, Dicke_Medium_2 + Dicke_Medium_3)
        Punkt(73) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb, Dicke_Medium_2 + Dicke_Medium_3)

        ' Frame 80–83 reuses the corners on either side of the right gap, so it exactly fills the
        ' 0.07 strip between the block and the right piece.
        Punkt(80) = Punkt(51)
        Punkt(81) = Punkt(60)
        Punkt(82) = Punkt(63)
        Punkt(83) = Punkt(52)

        ' Frame 90–93 fills the left gap in the same way, built from corners of the left piece and
        ' the block.
        Punkt(90) = Punkt(71)
        Punkt(91) = Punkt(50)
        Punkt(92) = Punkt(53)
        Punkt(93) = Punkt(72)

        '############# Punkt(200,..) Abschnitt für U-Wert Berechnung ###############
        Punkt(200) = New Vector2(+Erdbereich_oberhalb / 4, -Dicke_Medium_1)
        ' The U-value cut is a vertical line at a quarter of the soil width right of x = 0, from
        ' the bottom of points 30–33 up to the top of the top layer.
        Punkt(201) = New Vector2(+Erdbereich_oberhalb / 4, Dicke_Medium_2 + Dicke_Medium_3)

        '############# Punkt(210,..) Schriftart Medien(5,33) Wärmestrom(6) ###############
        Punkt(210) = New Vector2(-Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 - Erdbereich_oberhalb / 2, -Erdbereich_oberhalb / 2)
        ' The two label points sit at the centres of the left and right soil regions, half the
        ' soil width below y = 0.
        Punkt(211) = New Vector2(+Erdbereich_oberhalb / 2, -Erdbereich_oberhalb / 2)

        '############# Punkt(212,...)Wärmebrückenname formatieren ###############
        Bischofsmuetzen1 = Punkt(73)
        Bischofsmuetzen2 = Punkt(62)
        ' The name is centred between the top-left and top-right corners and placed 0.5 above
        ' them. With a left edge at −1.12, a right edge at 1 and D2 + D3 = 0.3, it lands at
        ' (−0.06, 0.8).
        Punkt(212) = New Vector2((Bischofsmuetzen1.x + Bischofsmuetzen2.x) / 2, Bischofsmuetzen1.y + 0.5)

        '############# Punkt(220,...)Masskette ###############
        Bischofsmuetzen1 = Punkt(73)
        Bischofsmuetzen2 = Punkt(62)
        Bischofsmuetzen3 = Punkt(73)

        ' Both chain endpoints take the y of point 73, so the chain measures the full top edge
        ' horizontally from point 73 to the x of point 62.
        Punkt(220) = New Vector2(Bischofsmuetzen1.x, Bischofsmuetzen1.y)
        Punkt(221) = New Vector2(Bischofsmuetzen2.x, Bischofsmuetzen3.y)

        '############# Punkt(240,...)Name_Detail ###############

        Punkt(240) = New Vector2(Punkt(4).x - Breite_Medium_1 / 2, -Erdbereich_seitlich / 2 - 0.1)
        ' Flags 240–245 start at the middle of each vertical layer (point 4 has x = 0) and all end
        ' at x = 0.2. Their heights step by 0.08 (−0.1, −0.18, −0.26 below half the side soil),
        ' which keeps the leaders apart.
        Punkt(241) = New Vector2(Punkt(4).x + 0.2, -Erdbereich_seitlich / 2 - 0.1)

        Punkt(242) = New Vector2(Punkt(4).x - Breite_Medium_1 - Breite_Medium_2 / 2, -Erdbereich_seitlich / 2 - 0.18)
        Punkt(243) = New Vector2(Punkt(4).x + 0.2, -Erdbereich_seitlich / 2 - 0.18)

        Punkt(244) = New Vector2(Punkt(4).x - Breite_Medium_1 - Breite_Medium_2 - Breite_Medium_3 / 2, -Erdbereich_seitlich / 2 - 0.26)
        Punkt(245) = New Vector2(Punkt(4).x + 0.2, -Erdbereich_seitlich / 2 - 0.26)

        ' Flags 246–251 start at mid-height of the right-hand horizontal layers and end 0.2 below
        ' their bottom, with x positions stepped by 0.08.
        Punkt(246) = New Vector2(+Erdbereich_oberhalb / 2 + 0.1, -Dicke_Medium_1 + Dicke_Medium_1 / 2)
        Punkt(247) = New Vector2(+Erdbereich_oberhalb / 2 + 0.1, -Dicke_Medium_1 - 0.2)

        ' −D1 + D1 cancels, so this start point is at y = D2/2 and the next one at y = D2 + D3/2.
        Punkt(248) = New Vector2(+Erdbereich_oberhalb / 2 + 0.18, -Dicke_Medium_1 + Dicke_Medium_1 + Dicke_Medium_2 / 2)
        Punkt(249) = New Vector2(+Erdbereich_oberhalb / 2 + 0.18, -Dicke_Medium_1 - 0.2)

        Punkt(250) = New Vector2(+Erdbereich_oberhalb / 2 + 0.26, -Dicke_Medium_1 + Dicke_Medium_1 + Dicke_Medium_2 + Dicke_Medium_3 / 2)
        Punkt(251) = New Vector2(+Erdbereich_oberhalb / 2 + 0.26, -Dicke_Medium_1 - 0.2)

        ' The effective length is the full model width: two soil widths plus the three layer
        ' widths. With soil width 1 and widths 0.01, 0.1 and 0.01 it is 2.12.
        Wirkungslaenge(1) = Erdbereich_oberhalb + Breite_Medium_1 + Breite_Medium_2 + Breite_Medium_3 + Erdbereich_oberhalb

    End Sub

#End Region


End Class
