' Builds a two-dimensional thermal-bridge model in a PsiTherm view from form input, and prepares
' the form for detail 109015. The set-up routine fills six material selectors, passes three
' numbers to each thickness field and shows a preview image. The dimension routine turns six
' thickness text boxes into numbered corner points in the shared Punkt array and two lengths in
' Wirkungslaenge. The build routine for 109014 first runs its dimension routine, then reads Punkt
' and Wirkungslaenge to create areas, boundaries, U-value sections, dimension chains, texts and
' flags, and finally closes the form.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '*******************************************************************************************
    '*******************************************************************************************
    '*******************************************************************************************
    '***
    '*** Bereich neuer Wärmebrücken-Konstruktionen
    '***
    '*******************************************************************************************
    '*******************************************************************************************
    'Beschreibung von AuswahlMaterial()
    '[0]: Luft
    '[1]: Putz
    '[2]: Mauerwerk_YTONG_WD
    '[3]: Mauerwerk Multipor
    '[4]: Putz
    '[5]: Decke_YTONG
    '[6]: Mauerwerk_OBEN
    '***************************************************
    'Sonstiges und Allgemeines
    '***************************************************
    '***************************************************
    'Register 109014_Bauen
    '***************************************************
    Private Sub Detail_109014_Bauen()
        ' Any exception in the build ends in a message box showing message and stack trace; the
        ' form then stays open because Me.Close is skipped.
        Try
            Dim Berechnungsart As Integer
            ' The calculation type is the ItemData of the selected combo entry, not its index: 0
            ' and 1 give a thermal calculation with dimension chains, 2 a U-value calculation, and
            ' any other value leaves CalculationType untouched.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            'Bauteilabmessungen berechnen
            Detail_109014_Abmessungen()
            ' Every polygon below is assembled only from Punkt indices, so the dimension call
            ' above must have filled Punkt and Wirkungslaenge before this point.
            Dim ActiveView As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView
            ' If no PsiTherm view can be created the routine returns quietly: nothing is built and
            ' the form stays open.
            Dim psiElement As IPsiDetailElement = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ActiveView, 20)
            If psiElement Is Nothing Then Exit Sub
            ' Materials come from visible selectors 0 to 5 and hidden selectors 0, 2 and 3; which
            ' material an area receives is fixed only by the variable passed to CreateHeatArea,
            ' not by the heading above it.
            Dim MaterialPutz As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim MaterialDaemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim MaterialMauerwerk As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim MaterialStoffPutz As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim MaterialDecke As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim MaterialLuft As IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim MaterialDaemmung_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim MaterialMauerwerk_Oben_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim MaterialMauerwerk_Unten_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial
            'Materialbereich eintragen
            'Istmaß-Patches
            'MAUERWERK
            Dim Area_Mauerwerk As New Poly2
            ' Corners are added in order around the outline, so swapping two AddPoint lines would
            ' give a self-crossing polygon.
            Area_Mauerwerk.AddPoint(Punkt(0))
            Area_Mauerwerk.AddPoint(Punkt(1))
            Area_Mauerwerk.AddPoint(Punkt(2))
            Area_Mauerwerk.AddPoint(Punkt(3))
            Area_Mauerwerk.AddPoint(Punkt(4))
            Area_Mauerwerk.AddPoint(Punkt(5))
            psiElement.CreateHeatArea(Area_Mauerwerk, MaterialPutz, False, eMeshDensity.maWeite, False)
            'PUTZ
            Dim Area_Putz_1 As New Poly2
            Area_Putz_1.AddPoint(Punkt(10))
            Area_Putz_1.AddPoint(Punkt(11))
            Area_Putz_1.AddPoint(Punkt(12))
            Area_Putz_1.AddPoint(Punkt(13))
            psiElement.CreateHeatArea(Area_Putz_1, MaterialDaemmung, False, eMeshDensity.maMittel, False)
            'MAUERWERK
            Dim Area_Mauerwerk_2 As New Poly2
            Area_Mauerwerk_2.AddPoint(Punkt(30))
            Area_Mauerwerk_2.AddPoint(Punkt(31))
            Area_Mauerwerk_2.AddPoint(Punkt(32))
            Area_Mauerwerk_2.AddPoint(Punkt(33))
            psiElement.CreateHeatArea(Area_Mauerwerk_2, MaterialMauerwerk, False, eMeshDensity.maWeite, False)
            'PUTZ
            Dim Area_Putz_2 As New Poly2
            Area_Putz_2.AddPoint(Punkt(50))
            Area_Putz_2.AddPoint(Punkt(51))
            Area_Putz_2.AddPoint(Punkt(52))
            Area_Putz_2.AddPoint(Punkt(53))
            psiElement.CreateHeatArea(Area_Putz_2, MaterialStoffPutz, False, eMeshDensity.maMittel, False)
            'LUFT
            Dim Area_Luft As New Poly2
            Area_Luft.AddPoint(Punkt(60))
            Area_Luft.AddPoint(Punkt(61))
            Area_Luft.AddPoint(Punkt(62))
            Area_Luft.AddPoint(Punkt(63))
            ' The hidden-material selectors feed this area and the two areas built from points
            ' 90–93 and 110–113.
            psiElement.CreateHeatArea(Area_Luft, MaterialDaemmung_unsichtbar, False, eMeshDensity.maFein, False)
            'PUTZ
            Dim Area_Putz_3 As New Poly2
            Area_Putz_3.AddPoint(Punkt(70))
            Area_Putz_3.AddPoint(Punkt(71))
            Area_Putz_3.AddPoint(Punkt(72))
            Area_Putz_3.AddPoint(Punkt(73))
            psiElement.CreateHeatArea(Area_Putz_3, MaterialDecke, False, eMeshDensity.maMittel, False)
            ' Daemmung_einfuegen receives this area's corners in the order 71, 70, 72, 73, not the
            ' order used to build the polygon.
            Daemmung_einfuegen(psiElement, Punkt(71), Punkt(70), Punkt(72), Punkt(73))
            'DECKE
            Dim Area_Decke_2 As New Poly2
            Area_Decke_2.AddPoint(Punkt(80))
            Area_Decke_2.AddPoint(Punkt(81))
            Area_Decke_2.AddPoint(Punkt(82))
            Area_Decke_2.AddPoint(Punkt(83))
            psiElement.CreateHeatArea(Area_Decke_2, MaterialDaemmung, False, eMeshDensity.maFein, False)
            'LUFT
            Dim Area_Luft_2 As New Poly2
            Area_Luft_2.AddPoint(Punkt(90))
            Area_Luft_2.AddPoint(Punkt(91))
            Area_Luft_2.AddPoint(Punkt(92))
            Area_Luft_2.AddPoint(Punkt(93))
            psiElement.CreateHeatArea(Area_Luft_2, MaterialMauerwerk_Oben_unsichtbar, False, eMeshDensity.maWeite, False)
            'PUTZ
            Dim Area_Putz_4 As New Poly2
            Area_Putz_4.AddPoint(Punkt(100))
            Area_Putz_4.AddPoint(Punkt(101))
            Area_Putz_4.AddPoint(Punkt(102))
            Area_Putz_4.AddPoint(Punkt(103))
            psiElement.CreateHeatArea(Area_Putz_4, MaterialDaemmung, False, eMeshDensity.maFein, False)
            'LUFT unsichtbar
            Dim Area_Luft_unsichtbar_2 As New Poly2
            Area_Luft_unsichtbar_2.AddPoint(Punkt(110))
            Area_Luft_unsichtbar_2.AddPoint(Punkt(111))
            Area_Luft_unsichtbar_2.AddPoint(Punkt(112))
            Area_Luft_unsichtbar_2.AddPoint(Punkt(113))
            psiElement.CreateHeatArea(Area_Luft_unsichtbar_2, MaterialMauerwerk_Unten_unsichtbar, False, eMeshDensity.maFein, False)
            ' Only three corners are passed here, with 113 ahead of 111.
            Daemmung_einfuegen(psiElement, Punkt(110), Punkt(113), Punkt(111))
            'Definition weiterer Randbedingungen bzw. Probenummerierung
            'AussenBereich links
            Dim Contour_RB_Innen_1 As New Poly2
            ' The left outside contour climbs 32–31–30 and then steps to 92, where the right
            ' contour starts, so the two share point 92.
            Contour_RB_Innen_1.AddPoint(Punkt(32))
            Contour_RB_Innen_1.AddPoint(Punkt(31))
            Contour_RB_Innen_1.AddPoint(Punkt(30))
            Contour_RB_Innen_1.AddPoint(Punkt(92))
            ' Colour, label and the Psi and f value pairs for this boundary come from the six
            ' RB_Aussen_1 fields of the form.
            psiElement.CreateHeatBoundary(BoundaryType.outside, Contour_RB_Innen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            'AussenBereich rechts
            Dim Contour_RB_Innen_2 As New Poly2
            Contour_RB_Innen_2.AddPoint(Punkt(92))
            Contour_RB_Innen_2.AddPoint(Punkt(93))
            Contour_RB_Innen_2.AddPoint(Punkt(72))
            Contour_RB_Innen_2.AddPoint(Punkt(73))
            psiElement.CreateHeatBoundary(BoundaryType.outside, Contour_RB_Innen_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)
            'Innenbereich_oben
            Dim Contour_RB_Innen_3 As New Poly2
            ' Both inside boundaries are single segments from the origin Punkt(0), one along 0–1
            ' and one along 0–5, i.e. two edges of the first area.
            Contour_RB_Innen_3.AddPoint(Punkt(0))
            Contour_RB_Innen_3.AddPoint(Punkt(1))
            psiElement.CreateHeatBoundary(BoundaryType.inside, Contour_RB_Innen_3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            'Innenbereich_links
            Dim Contour_RB_Innen_4 As New Poly2
            Contour_RB_Innen_4.AddPoint(Punkt(0))
            Contour_RB_Innen_4.AddPoint(Punkt(5))
            psiElement.CreateHeatBoundary(BoundaryType.inside, Contour_RB_Innen_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'U-WERT-bereiche
            Dim U_1_start, U_1_ende As Vector2
            ' Each U-value section spans two points and takes its length from Wirkungslaenge(1) or
            ' (2); slot 0 of that array is never read.
            U_1_start = Punkt(200)
            U_1_ende = Punkt(201)
            psiElement.CreateUValueSection(U_1_start, U_1_ende, "U1", Wirkungslaenge(1), 1)
            Dim U_2_start, U_2_ende As Vector2
            U_2_start = Punkt(202)
            U_2_ende = Punkt(203)
            psiElement.CreateUValueSection(U_2_start, U_2_ende, "U2", Wirkungslaenge(2), 1)
            Select Case Berechnungsart
                Case 0, 1
                    psiElement.CalculationType = eCalculationType.ctThermalWithRadiationThreshold
                Case 2
                    psiElement.CalculationType = eCalculationType.ctUwertWithRadiationThreshold
            End Select
            'Textbereich
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                Masskette_einfuegen(psiElement, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(psiElement, Punkt(222), Punkt(223), -0.3, "AD")
            End If
            Text_einfuegen(psiElement, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiElement, Punkt(212), My.Resources.Name_Auswahl_109_014, HAlignment.Center)
            ' Flags 1 to 5 appear only when Beschriftung is True; points 250 and 251 are not used
            ' here.
            If Beschriftung = True Then
                Fahne_einfuegen(psiElement, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(psiElement, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(psiElement, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(psiElement, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(psiElement, Punkt(248), Punkt(249), "5", "NS")
            End If
            ' Zoom, view activation and closing come last, so they run only when every creation
            ' step above succeeded.
            psiElement.ZoomAll()
            Torvolio.CyCore.Application.OnMdiChildActivate(psiElement.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the form for detail 109015: restricts the calculation choice, enables six material
    ''' and thickness inputs, preselects materials and loads the preview.
    ''' </summary>
    Private Sub Detail_109015_Setzen()
        Dim Anzahl_Material As Integer
        ' Upper bound 10, but only slots 1 to 6 are filled and read; slot 0 stays Nothing.
        Dim AuswahlMaterial(10) As IAECMaterial
        '**************************************
        'Berechnungsart auswählen (nur Psi möglich)
        Berechungsart_Setzen(1, False, False, False, False, False, False)
        'Materialien einsetzen
        Anzahl_Material = 6
        ' The count 6 both enables the inputs and bounds the loop below, so it must match the
        ' number of FindMaterial lines.
        Materialauswahl_aktivieren(Anzahl_Material)
        'Materialdicke aktivieren
        Materialdicke_aktivieren(Anzahl_Material)
        ' Slots 1 and 4 look up the same material constant.
        AuswahlMaterial(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AuswahlMaterial(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        AuswahlMaterial(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        AuswahlMaterial(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AuswahlMaterial(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        AuswahlMaterial(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)
        ' Selector i gets AuswahlMaterial(i), so selector 0 keeps whatever it already shows.
        For Index = 1 To Anzahl_Material
            Auswahl_Material(Index).InitMaterialSelector(AuswahlMaterial(Index))
        Next
        'Setzen der für die Berechnung benötigten Istmaße
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' In every call here the first number lies between the second and third, e.g. 0.175
        ' between 0.15 and 0.6.
        Materialdicke_2_setzen(0.175, 0.15, 0.6)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.015, 0.002, 0.05)
        Materialdicke_5_setzen(0.2, 0.15, 0.3)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Vorlage_Vorschau(109015)
    End Sub
    Private Sub Detail_109015_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator, so it
        ' also resolves where the separator is '/'; Image.FromFile throws if the file is missing
        ' and keeps it open while the image is alive.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_109015.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Converts the six thickness text boxes into Punkt coordinates and the two Wirkungslaenge
    ''' lengths; x grows to the right from the origin Punkt(0), and the layers are stacked towards
    ''' negative x.
    ''' </summary>
    Private Sub Detail_109015_Abmessungen()
        'Definition der für die Konstruktion wichtigsten Eingangsmaße
        Dim Dicke_Mauerwerk As Double
        Dim Dicke_Putz As Double
        Dim Dicke_Daemmung_Tuerzarge As Double
        Dim Dicke_Mauerwerk_Decke As Double
        Dim Dicke_Decke_YTONG As Double
        Dim Dicke_Mauerwerk_Fenstersturz As Double
        Dim Istmass_Breite_Sturz As Double
        Dim Versatz_Punkt71 As Double
        Dim Istmass_Hoehe_Sturz As Double
        Dim Breite_aussen_Punkt70 As Double
        ' CSng throws on empty or non-numeric text, aborting before any point is written; each
        ' value passes through Single precision before widening to Double.
        Dicke_Mauerwerk = CSng(Me.Dicke_Material_1.Text)
        Dicke_Putz = CSng(Me.Dicke_Material_2.Text)
        Dicke_Daemmung_Tuerzarge = CSng(Me.Dicke_Material_3.Text)
        Dicke_Mauerwerk_Decke = CSng(Me.Dicke_Material_4.Text)
        Dicke_Decke_YTONG = CSng(Me.Dicke_Material_5.Text)
        Dicke_Mauerwerk_Fenstersturz = CSng(Me.Dicke_Material_6.Text)
        Istmass_Breite_Sturz = 0.07
        ' Versatz_Punkt71 equals Dicke_Putz, so every x written as -Dicke_Mauerwerk - Dicke_Putz +
        ' Versatz_Punkt71 reduces to -Dicke_Mauerwerk (points 71, 72, 80, 83 and 93).
        Versatz_Punkt71 = Dicke_Putz
        Istmass_Hoehe_Sturz = 0.4
        Breite_aussen_Punkt70 = 0.03 'Empfehlung
        'HilfsmaßDefinition
        Dim Winkel_Tuerzarge As Double
        Winkel_Tuerzarge = 2
        Dim Hilfsmaß As Double
        ' Hilfsmaß is three times the first four thicknesses, but at least 1: 0.01+0.175+0.1+0.015
        ' = 0.3, times 3 = 0.9, gives 1, while Dicke_Putz 0.6 gives 0.725×3 = 2.175. Slab and
        ' Fenstersturz thickness do not count.
        If (Dicke_Mauerwerk + Dicke_Putz + Dicke_Daemmung_Tuerzarge + Dicke_Mauerwerk_Decke) * 3 > 1 Then
            Hilfsmaß = (Dicke_Mauerwerk + Dicke_Putz + Dicke_Daemmung_Tuerzarge + Dicke_Mauerwerk_Decke) * 3
        Else
            Hilfsmaß = 1
        End If
        'ArrayPunkt in ARRAY schreiben
        ReDim Punkt(300)
        ' Both arrays are recreated without Preserve, so no point from an earlier run survives;
        ' Punkt has slots 0 to 300, of which only the indices below are set.
        ReDim Wirkungslaenge(2)
        'Festlegung aller Punkte in einer Zeichnung mit Hilfe der Koordinaten
        Punkt(0) = New Vector2(0, 0)
        ' With thicknesses 0.01, 0.175, 0.1, 0.015, 0.2, 0.1 and Hilfsmaß 1, points 0–5 are (0,0),
        ' (1,0), (1,0.01), (-0.01,0.01), (-0.01,-1), (0,-1), an L of thickness Dicke_Mauerwerk.
        Punkt(1) = New Vector2(0 + Hilfsmaß, 0)
        Punkt(2) = New Vector2(0 + Hilfsmaß, 0 + Dicke_Mauerwerk)
        Punkt(3) = New Vector2(0 - Dicke_Mauerwerk, 0 + Dicke_Mauerwerk)
        Punkt(4) = New Vector2(0 - Dicke_Mauerwerk, 0 - Hilfsmaß)
        Punkt(5) = New Vector2(0, 0 - Hilfsmaß)
        ' Each following block is a rectangle sharing an edge with its neighbour: 10–13 spans x
        ' -0.01 to -0.185 up to y 0.01, 20–23 reaches -0.285 and 30–33 reaches -0.3, both from y
        ' -1 to 0.61.
        Punkt(10) = New Vector2(0 - Dicke_Mauerwerk, 0 + Dicke_Mauerwerk)
        Punkt(11) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 + Dicke_Mauerwerk)
        Punkt(12) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 - Hilfsmaß)
        Punkt(13) = New Vector2(0 - Dicke_Mauerwerk, 0 - Hilfsmaß)
        Punkt(20) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz)
        Punkt(21) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz)
        Punkt(22) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge, 0 - Hilfsmaß)
        Punkt(23) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 - Hilfsmaß)
        Punkt(30) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz)
        Punkt(31) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge - Dicke_Mauerwerk_Decke, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz)
        Punkt(32) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge - Dicke_Mauerwerk_Decke, 0 - Hilfsmaß)
        Punkt(33) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge, 0 - Hilfsmaß)
        ' Points 50–53 form the slab band from y 0.01 to 0.21, starting Istmass_Breite_Sturz left
        ' of the wall face at x -0.08; 60–63 fill the gap from -0.08 to -0.185.
        Punkt(50) = New Vector2(0 - Dicke_Mauerwerk - Istmass_Breite_Sturz, 0 + Dicke_Mauerwerk)
        Punkt(51) = New Vector2(0 + Hilfsmaß, 0 + Dicke_Mauerwerk)
        Punkt(52) = New Vector2(0 + Hilfsmaß, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(53) = New Vector2(0 - Dicke_Mauerwerk - Istmass_Breite_Sturz, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(60) = New Vector2(0 - Dicke_Mauerwerk - Istmass_Breite_Sturz, 0 + Dicke_Mauerwerk)
        Punkt(61) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 + Dicke_Mauerwerk)
        Punkt(62) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(63) = New Vector2(0 - Dicke_Mauerwerk - Istmass_Breite_Sturz, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        ' In the example 70 is (1,0.21), 71 is (-0.01,0.21), and 72 sits
        ' Dicke_Mauerwerk_Fenstersturz higher at (-0.01,0.31).
        Punkt(70) = New Vector2(0 + Hilfsmaß, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(71) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz + Versatz_Punkt71, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(72) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz + Versatz_Punkt71, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Dicke_Mauerwerk_Fenstersturz)
        ' 73 and 74 both start at 72 and use angle value 2 with the full and the half x distance
        ' from 72 to 70, 1.01 and 0.505 in the example.
        Punkt(73) = Punkt_XWert_Winkel(Winkel_Tuerzarge, (Punkt(70).x - Punkt(72).x), Punkt(72))
        Punkt(74) = Punkt_XWert_Winkel(Winkel_Tuerzarge, (((Punkt(70).x - Punkt(72).x) / 2)), Punkt(72))
        Punkt(80) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz + Versatz_Punkt71, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(81) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG)
        Punkt(82) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz)
        Punkt(83) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz + Versatz_Punkt71, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz)
        ' 90 and 91 reuse 83 and 21, so the top band 90–93 lines up exactly with the blocks below;
        ' Breite_aussen_Punkt70 sets its height, y 0.61 to 0.64.
        Punkt(90) = Punkt(83)
        Punkt(91) = Punkt(21)
        Punkt(92) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz + Breite_aussen_Punkt70)
        Punkt(93) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz + Versatz_Punkt71, 0 + Dicke_Mauerwerk + Dicke_Decke_YTONG + Istmass_Hoehe_Sturz + Breite_aussen_Punkt70)
        'U-Werte Abmessungen
        Punkt(200) = New Vector2(0, 0 - Hilfsmaß / 2)
        Punkt(201) = New Vector2(0 - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge - Dicke_Mauerwerk_Decke, 0 - Hilfsmaß / 2)
        Punkt(202) = New Vector2(Punkt(74).x, 0)
        Punkt(203) = New Vector2(Punkt(74).x, Punkt(74).y)
        'Textbereich
        Punkt(210) = New Vector2(Hilfsmaß / 2, 0 - Hilfsmaß / 2)
        Punkt(212) = New Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(31).y + 0.5)
        ' 220–221 run up the outer face x = Punkt(31).x from the bottom to 74's height; 222–223
        ' run along y = Punkt(31).y from that face to 73's x.
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y)
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(74).y)
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(31).y)
        'Fahnen
        Punkt(240) = New Vector2(Punkt(0).x - (Dicke_Mauerwerk / 2), 0 - Hilfsmaß / 2 + 0.1)
        Punkt(241) = New Vector2(Punkt(0).x + 0.125, 0 - Hilfsmaß / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(0).x - Dicke_Mauerwerk - (Dicke_Putz / 2), 0 - Hilfsmaß / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.125, 0 - Hilfsmaß / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(0).x - Dicke_Mauerwerk - Dicke_Putz - (Dicke_Daemmung_Tuerzarge / 2), 0 - Hilfsmaß / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.125, 0 - Hilfsmaß / 2 + 0.26)
        Punkt(246) = New Vector2(Punkt(0).x - Dicke_Mauerwerk - Dicke_Putz - Dicke_Daemmung_Tuerzarge - (Dicke_Mauerwerk_Decke / 2), 0 - Hilfsmaß / 2 + 0.34)
        Punkt(247) = New Vector2(Punkt(0).x + 0.125, 0 - Hilfsmaß / 2 + 0.34)
        ' Punkt(1).y is always 0, so 248 lies at mid-height of the slab band (y 0.11) and 250 at
        ' mid-height of the Fenstersturz band (y 0.26); their partners end at y -0.2.
        Punkt(248) = New Vector2(Hilfsmaß / 2 + 0.1, Punkt(1).y + Dicke_Mauerwerk + Dicke_Decke_YTONG / 2)
        Punkt(249) = New Vector2(Hilfsmaß / 2 + 0.1, Punkt(1).y - 0.2)
        Punkt(250) = New Vector2(Hilfsmaß / 2 + 0.18, Punkt(1).y + Dicke_Mauerwerk + Dicke_Decke_YTONG + Dicke_Mauerwerk_Fenstersturz / 2)
        Punkt(251) = New Vector2(Hilfsmaß / 2 + 0.18, Punkt(1).y - 0.2)
        'Punkt für die Einträge der Wirkungslänge
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub
End Class
