' Builds two-dimensional thermal-bridge models in a PsiTherm view from the form's inputs, for
' detail 109015 and detail 116001. The 116001 routines split the work into steps. Setzen loads the
' default materials and thickness limits into the form and shows a preview. Vorschau loads the
' preview picture. Abmessungen turns the entered thicknesses into corner coordinates in the shared
' Punkt array and effective lengths in Wirkungslaenge. Each Bauen routine calls its Abmessungen
' first, then joins Punkt indices into polygons for material regions, boundaries, U-value cuts and
' labels, and then closes the form. The Bauen routines also read the form's shared RB_* boundary
' settings, the Beschriftung switch and the material selectors.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Ausfüllfeld Materialien

    Private Sub Detail_109015_Bauen()
        Try
            ' The value compared against 0, 1 and 2 below is the number stored with the selected
            ' combo entry, not its list position.
            Dim Auswahl_Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt read, because it rebuilds Punkt and Wirkungslaenge from
            ' the current thickness fields.
            Detail_109015_Abmessungen()

            Dim View As IView = Torvolio.CyCore.Application.ActiveView
            Dim View_Psi As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            ' Returns before Close, so if no view can be created the form stays open and nothing
            ' is drawn.
            If View_Psi Is Nothing Then Exit Sub

            ' Materials are read from the selectors at build time, so the user's current choices
            ' are used rather than the defaults loaded during setup.
            Dim MatBeton As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim MatDaemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim MatDaemmung_2 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim MatAdapter As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim MatDaemmung_3 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim MatDaemmung_AD As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim MatLuft As IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim MatLuft_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim MatDaemmung_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial

            Dim R1 As New Poly2
            R1.AddPoint(Punkt(0))
            R1.AddPoint(Punkt(1))
            R1.AddPoint(Punkt(2))
            R1.AddPoint(Punkt(3))
            R1.AddPoint(Punkt(4))
            R1.AddPoint(Punkt(5))
            ' Each region is a closed polygon built from one block of Punkt indices (0–5, 10–13,
            ' 20–23 …). The mesh argument sets grob, mittel or fein per region; R2, R3, R6 and R7
            ' are meshed fein.
            View_Psi.CreateHeatArea(R1, MatBeton, False, PsiTherm.eMeshDensity.grob, False)
            Dim R2 As New Poly2
            R2.AddPoint(Punkt(10))
            R2.AddPoint(Punkt(11))
            R2.AddPoint(Punkt(12))
            R2.AddPoint(Punkt(13))
            View_Psi.CreateHeatArea(R2, MatDaemmung, False, PsiTherm.eMeshDensity.fein, False)
            Dim R3 As New Poly2
            R3.AddPoint(Punkt(20))
            R3.AddPoint(Punkt(21))
            R3.AddPoint(Punkt(22))
            R3.AddPoint(Punkt(23))
            View_Psi.CreateHeatArea(R3, MatDaemmung_2, False, PsiTherm.eMeshDensity.fein, False)
            ' Adds an insulation strip using three corners of the R3 region just created; the
            ' later call for R7 passes four corners.
            Daemmung_einfuegen(View_Psi, Punkt(23), Punkt(20), Punkt(22))
            Dim R4 As New Poly2
            R4.AddPoint(Punkt(30))
            R4.AddPoint(Punkt(31))
            R4.AddPoint(Punkt(32))
            R4.AddPoint(Punkt(33))
            View_Psi.CreateHeatArea(R4, MatAdapter, False, PsiTherm.eMeshDensity.grob, False)
            Dim R6 As New Poly2
            R6.AddPoint(Punkt(50))
            R6.AddPoint(Punkt(51))
            R6.AddPoint(Punkt(52))
            R6.AddPoint(Punkt(53))
            View_Psi.CreateHeatArea(R6, MatDaemmung_3, False, PsiTherm.eMeshDensity.fein, False)
            Dim R5 As New Poly2
            R5.AddPoint(Punkt(60))
            R5.AddPoint(Punkt(61))
            R5.AddPoint(Punkt(62))
            R5.AddPoint(Punkt(63))
            ' This region uses points 60–63 with the invisible air material, while R6 uses points
            ' 50–53, so the variable numbers do not follow the point blocks.
            View_Psi.CreateHeatArea(R5, MatLuft_unsichtbar, False, PsiTherm.eMeshDensity.mittel, False)
            Dim R7 As New Poly2
            R7.AddPoint(Punkt(70))
            R7.AddPoint(Punkt(71))
            R7.AddPoint(Punkt(72))
            R7.AddPoint(Punkt(73))
            View_Psi.CreateHeatArea(R7, MatDaemmung_AD, False, PsiTherm.eMeshDensity.fein, False)
            Daemmung_einfuegen(View_Psi, Punkt(71), Punkt(70), Punkt(72), Punkt(73))
            Dim R8 As New Poly2
            R8.AddPoint(Punkt(80))
            R8.AddPoint(Punkt(81))
            R8.AddPoint(Punkt(82))
            R8.AddPoint(Punkt(83))
            View_Psi.CreateHeatArea(R8, MatDaemmung, False, PsiTherm.eMeshDensity.mittel, False)
            Dim R9 As New Poly2
            R9.AddPoint(Punkt(90))
            R9.AddPoint(Punkt(91))
            R9.AddPoint(Punkt(92))
            R9.AddPoint(Punkt(93))
            View_Psi.CreateHeatArea(R9, MatDaemmung_unsichtbar, False, PsiTherm.eMeshDensity.grob, False)

            Dim R13 As New Poly2
            R13.AddPoint(Punkt(32))
            R13.AddPoint(Punkt(31))
            R13.AddPoint(Punkt(30))
            R13.AddPoint(Punkt(92))
            ' R13 and R14 meet at Punkt(92), which gives one continuous exterior path
            ' 32→31→30→92→93→72→73. The path is split so that each part carries its own
            ' RB_Aussen_1 or RB_Aussen_2 settings.
            View_Psi.CreateHeatBoundary(PsiTherm.BoundaryType.outside, R13, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            Dim R14 As New Poly2
            R14.AddPoint(Punkt(92))
            R14.AddPoint(Punkt(93))
            R14.AddPoint(Punkt(72))
            R14.AddPoint(Punkt(73))
            View_Psi.CreateHeatBoundary(PsiTherm.BoundaryType.outside, R14, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)
            Dim R10 As New Poly2
            R10.AddPoint(Punkt(0))
            R10.AddPoint(Punkt(1))
            ' Both interior boundaries start at Punkt(0): this one runs to Punkt(1), the next one
            ' to Punkt(5), each with its own RB_Innen set.
            View_Psi.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R10, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            Dim R11 As New Poly2
            R11.AddPoint(Punkt(0))
            R11.AddPoint(Punkt(5))
            View_Psi.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R11, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Each U-value cut is drawn between a pair of points and weighted by the
            ' Wirkungslaenge entry computed in the dimensions step.
            View_Psi.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            View_Psi.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            ' Berechnungsverfahren
            Select Case Auswahl_Berechnungsart
                ' "Case Is = 0, 1" matches either 0 or 1. Any other stored code leaves
                ' CalculationType at whatever value the new view already had.
                Case Is = 0, 1
                    View_Psi.CalculationType = PsiTherm.eCalculationType.PsiNach14683
                Case Is = 2
                    View_Psi.CalculationType = PsiTherm.eCalculationType.PsiKlassisch
            End Select

            ' Mess- und Beschriftungstext
            If Auswahl_Berechnungsart = 0 Or Auswahl_Berechnungsart = 1 Then
                ' Dimension chains are drawn only for codes 0 and 1, the same codes that select
                ' PsiNach14683, and are offset by -0.3.
                Masskette_einfuegen(View_Psi, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(View_Psi, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            Text_einfuegen(View_Psi, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(View_Psi, Punkt(212), My.Resources.Name_Auswahl_109_015, HAlignment.Center)

            ' Flags 1–4 get the tag "WO" and flags 5–6 get "NS"; none are drawn unless
            ' Beschriftung is set.
            If Beschriftung = True Then
                Fahne_einfuegen(View_Psi, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(View_Psi, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(View_Psi, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(View_Psi, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(View_Psi, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(View_Psi, Punkt(250), Punkt(251), "6", "NS")
            End If
            ' Einpassen
            View_Psi.ZoomAll()
            ' Close is the last statement in the Try block, so any exception before it leaves the
            ' form open.
            Torvolio.CyCore.Application.OnMdiChildActivate(View_Psi.ParentView)
            Close()
        Catch ex As Exception
            ' Catches failures from parsing, geometry or the PsiTherm calls alike and shows the
            ' message with its stack trace.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try
    End Sub
    Private Sub Detail_109019_Setzen()

    End Sub
    Private Sub Detail_109019_Vorschau()

    End Sub
    Private Sub Detail_109019_Abmessungen()

    End Sub
    Private Sub Detail_109019_Bauen()

    End Sub
    ''' <summary>
    ''' Prepares the form for detail 116001: it enables five layers, loads default materials by
    ''' name, sets a numeric triplet per thickness field and shows the template preview.
    ''' </summary>
    Private Sub Detail_116001_Setzen()

        Dim i As Integer
        Dim MatMaterialien(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, True, False, False)

        ' i is the number of active layers. It bounds the enabling calls and the selector loop, so
        ' adding a layer means raising i and filling the matching MatMaterialien slot.
        i = 5
        Materialauswahl_aktivieren(i)
        Materialdicke_aktivieren(i)

        ' Slot 0 and slots 6–10 stay Nothing and are never passed to a selector. Material_Putz is
        ' used for both plaster positions 2 and 4.
        MatMaterialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        MatMaterialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        MatMaterialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        MatMaterialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        MatMaterialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        For j As Integer = 1 To i
            Auswahl_Material(j).InitMaterialSelector(MatMaterialien(j))
        Next

        ' Layer 5 (the window) gets zeros. Abmessungen never reads its field, because the window
        ' height comes from the fixed MaterialDicke_aussen = 0.07.
        Materialdicke_1_setzen(0.2, 0.1, 0.5)
        Materialdicke_2_setzen(0.01, 0.002, 0.05)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0, 0, 0)

        Vorlage_Vorschau(116001)

    End Sub
    Private Sub Detail_116001_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator so it
        ' also resolves where '/' is used. Image.FromFile throws if the picture is missing, and
        ' nothing here catches that.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116001.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Turns the four entered thicknesses into corner points, U-cut points, label anchors and
    ''' effective lengths, all relative to Punkt(1) at the origin.
    ''' </summary>
    Private Sub Detail_116001_Abmessungen()

        ' CSng parses with the current culture and throws InvalidCastException on non-numeric
        ' text. The value is rounded to Single before widening, so 0.2 is stored as about
        ' 0.2000000030.
        Dim MaterialDicke_1 As Double = CSng(Dicke_Material_1.Text)
        Dim MaterialDicke_2 As Double = CSng(Dicke_Material_2.Text)
        Dim MaterialDicke_3 As Double = CSng(Dicke_Material_3.Text)
        Dim MaterialDicke_4 As Double = CSng(Dicke_Material_4.Text)

        ' These sizes are fixed, not taken from the form: a 0.06 horizontal step, a 0.07
        ' window-gap height, and offsets of 0.03 and 0.04 for the air regions below and above.
        Dim MaterialDicke_innen As Double = 0.06
        Dim MaterialDicke_aussen As Double = 0.07
        Dim MaterialDicke_Dampfbremse As Double = 0.03
        Dim MaterialDicke_Regenschutz As Double = 0.04

        Dim Bereich_innen As Double

        ' The width is three times the total layer thickness, but never less than 1. Defaults
        ' 0.2+0.01+0.1+0.01 = 0.32 give 0.96, so the width is 1. Thicknesses 0.5+0.05+0.3+0.05
        ' give 2.7.
        If (MaterialDicke_1 + MaterialDicke_2 + MaterialDicke_3 + MaterialDicke_4) * 3 > 1 Then
            Bereich_innen = (MaterialDicke_1 + MaterialDicke_2 + MaterialDicke_3 + MaterialDicke_4) * 3
        Else
            Bereich_innen = 1
        End If

        ' ReDim without Preserve discards all points from an earlier build, so every index that
        ' Bauen reads must be set again below.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' With the defaults (d1 = 0.2, width 1) this L-shape runs (0,0) → (-1.06,0) → (-1.06,-0.2)
        ' → (-0.06,-0.2) → (-0.06,-0.1) → (0,-0.1), a step of depth d1/2.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(-MaterialDicke_innen - Bereich_innen, 0)
        Punkt(3) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_1)
        Punkt(4) = New Vector2(-MaterialDicke_innen, -MaterialDicke_1)
        Punkt(5) = New Vector2(-MaterialDicke_innen, -MaterialDicke_1 / 2)
        Punkt(6) = New Vector2(0, -MaterialDicke_1 / 2)

        ' A d2-thick layer wraps under the first region and up its step: (-0.06,-0.1),
        ' (-0.05,-0.1), (-0.05,-0.21), (-1.06,-0.21), (-1.06,-0.2), (-0.06,-0.2) with the
        ' defaults.
        Punkt(10) = New Vector2(-MaterialDicke_innen, -MaterialDicke_1 / 2)
        Punkt(11) = New Vector2(-MaterialDicke_innen + MaterialDicke_2, -MaterialDicke_1 / 2)
        Punkt(12) = New Vector2(-MaterialDicke_innen + MaterialDicke_2, -MaterialDicke_1 - MaterialDicke_2)
        Punkt(13) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_1 - MaterialDicke_2)
        Punkt(14) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_1)
        Punkt(15) = New Vector2(-MaterialDicke_innen, -MaterialDicke_1)

        ' The second solid layer starts 0.07 below the step, leaving the window gap, and reaches
        ' down to -(d1+d2+d3) = -0.31 with the defaults.
        Punkt(20) = New Vector2(-MaterialDicke_innen + MaterialDicke_2, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(21) = New Vector2(0, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(22) = New Vector2(0, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3)
        Punkt(23) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3)
        Punkt(24) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_2 - MaterialDicke_1)
        Punkt(25) = New Vector2(-MaterialDicke_innen + MaterialDicke_2, -MaterialDicke_2 - MaterialDicke_1)

        ' The outer d4 layer wraps the second one on its right side and bottom. With the defaults
        ' it reaches x = 0.01 and y = -0.32.
        Punkt(30) = New Vector2(0, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(31) = New Vector2(0 + MaterialDicke_4, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(32) = New Vector2(0 + MaterialDicke_4, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3 - MaterialDicke_4)
        Punkt(33) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3 - MaterialDicke_4)
        Punkt(34) = New Vector2(-MaterialDicke_innen - Bereich_innen, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3)
        Punkt(35) = New Vector2(0, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3)

        ' The window spans from x = -0.03 to x = width, between y = -d1/2 - 0.07 and y = -d1/2.
        ' Points 44 and 45 sit 0.02 further left, which bounds the air strip next to the window.
        Punkt(40) = New Vector2(-MaterialDicke_innen + MaterialDicke_2 + 0.02, -(MaterialDicke_1 / 2) - MaterialDicke_aussen)
        Punkt(41) = New Vector2(-MaterialDicke_innen + MaterialDicke_2 + 0.02, -MaterialDicke_1 / 2)
        Punkt(42) = New Vector2(Bereich_innen, -MaterialDicke_1 / 2)
        Punkt(43) = New Vector2(Bereich_innen, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(44) = New Vector2(-MaterialDicke_innen + MaterialDicke_2, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(45) = New Vector2(-MaterialDicke_innen + MaterialDicke_2, -MaterialDicke_1 / 2)

        ' The lower air region reuses corners 31, 43 and 32 and sits 0.03 below the fourth layer.
        ' With the defaults its bottom is at -0.35.
        Punkt(50) = Punkt(31)
        Punkt(51) = Punkt(43)
        Punkt(52) = New Vector2(Punkt(51).x, Punkt(32).y - MaterialDicke_Dampfbremse)
        Punkt(53) = New Vector2(Punkt(32).x - MaterialDicke_Dampfbremse, Punkt(52).y)
        Punkt(54) = New Vector2(Punkt(53).x, Punkt(32).y)
        Punkt(55) = Punkt(32)

        ' The upper air region reuses corners 6, 42 and 1 and rises 0.04 above the origin line.
        Punkt(60) = Punkt(6)
        Punkt(61) = Punkt(42)
        Punkt(62) = New Vector2(Punkt(61).x, Punkt(1).y + MaterialDicke_Regenschutz)
        Punkt(63) = New Vector2(Punkt(1).x - MaterialDicke_Regenschutz, Punkt(62).y)
        Punkt(64) = New Vector2(Punkt(63).x, Punkt(1).y)
        Punkt(65) = Punkt(1)

        ' Punkte für die U-Wert-Schnitte
        Punkt(200) = New Vector2(-Bereich_innen / 2, -MaterialDicke_2 - MaterialDicke_1 - MaterialDicke_3 - MaterialDicke_4)
        ' The first cut is vertical at x = -width/2 and crosses the whole layered wall from its
        ' bottom to y = 0. The second cut, at x = +width/2, crosses only the window height.
        Punkt(201) = New Vector2(-Bereich_innen / 2, 0)
        Punkt(202) = New Vector2(Bereich_innen / 2, -MaterialDicke_1 / 2 - MaterialDicke_aussen)
        Punkt(203) = New Vector2(Bereich_innen / 2, -MaterialDicke_1 / 2)

        ' Text
        Punkt(210) = New Vector2(0, -Bereich_innen)
        ' Punkt(210) lies at y = -width, below the wall on the side of the interior boundary; the
        ' title anchor lies above it.
        Punkt(212) = New Vector2(0, Bereich_innen / 2)

        ' Mass einfügen
        Punkt(220) = New Vector2(Punkt(2).x, Punkt(1).y)
        ' Both chains lie on y = 0. With the defaults the first runs from -1.06 to -0.06 (length
        ' 1.0) and the second from -0.06 to 1 (length 1.06).
        Punkt(221) = New Vector2(Punkt(10).x, Punkt(1).y)

        Punkt(222) = New Vector2(Punkt(10).x, Punkt(1).y)
        Punkt(223) = New Vector2(Punkt(43).x, Punkt(1).y)

        ' Fahne einfügen
        Punkt(240) = New Vector2(-Bereich_innen / 2 + 0.1, Punkt(33).y + MaterialDicke_4 / 2)
        ' The flags step right by 0.08 from x = -width/2 + 0.1. Each tip sits at the middle of one
        ' layer, counted up from Punkt(33).y, and each tail sits 0.2 below the wall bottom. With
        ' the defaults flag 1 points at y = -0.315 (layer 4) and flag 4 at -0.1 (layer 1).
        Punkt(241) = New Vector2(-Bereich_innen / 2 + 0.1, Punkt(33).y - 0.2)
        Punkt(242) = New Vector2(-Bereich_innen / 2 + 0.18, Punkt(33).y + MaterialDicke_4 + (MaterialDicke_3) / 2)
        Punkt(243) = New Vector2(-Bereich_innen / 2 + 0.18, Punkt(33).y - 0.2)
        Punkt(244) = New Vector2(-Bereich_innen / 2 + 0.26, Punkt(33).y + MaterialDicke_4 + (MaterialDicke_3) + MaterialDicke_2 / 2)
        Punkt(245) = New Vector2(-Bereich_innen / 2 + 0.26, Punkt(33).y - 0.2)
        Punkt(246) = New Vector2(-Bereich_innen / 2 + 0.34, Punkt(33).y + MaterialDicke_4 + (MaterialDicke_3) + MaterialDicke_2 + MaterialDicke_1 / 2)

        Punkt(247) = New Vector2(-Bereich_innen / 2 + 0.34, Punkt(33).y - 0.2)
        ' The fifth flag points at the middle of the window height, at x = width/2 + 0.1.
        Punkt(248) = New Vector2(Bereich_innen / 2 + 0.1, Punkt(43).y + MaterialDicke_aussen / 2)
        Punkt(249) = New Vector2(Bereich_innen / 2 + 0.1, Punkt(43).y - 0.2)

        ' The effective lengths are taken between the same point pairs as the two dimension
        ' chains, so U1 and U2 are weighted by those chain lengths.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub
    ''' <summary>
    ''' Builds detail 116001 in a new PsiTherm view from the freshly computed points, then closes
    ''' the form.
    ''' </summary>
    Private Sub Detail_116001_Bauen()
        Try
            Dim Auswahl_Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt read, because it rebuilds Punkt and Wirkungslaenge from
            ' the current thickness fields.
            Detail_116001_Abmessungen()

            Dim View As IView = Torvolio.CyCore.Application.ActiveView
            Dim View_Psi As PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            ' Returns before Close, so if no view is created the form stays open and nothing is
            ' drawn.
            If View_Psi Is Nothing Then Exit Sub

            Dim MatMauerwerk_WI As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim MatPutz_WI As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim MatMauerwerk_WI_2 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim MatPutz_WI_2 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim MatFenster As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim MatLuft As IAECMaterial = Auswahl_Material(0).AecMaterial
            ' This detail takes invisible selector 3, whereas detail 109015 takes 0 and 2.
            Dim MatLuft_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            ' Polygone anlegen und mit Materialeigenschaften füllen
            Dim R1 As New Poly2
            ' Each solid layer here is a six-point polygon, because every layer wraps around the
            ' step at the window gap.
            R1.AddPoint(Punkt(1))
            R1.AddPoint(Punkt(2))
            R1.AddPoint(Punkt(3))
            R1.AddPoint(Punkt(4))
            R1.AddPoint(Punkt(5))
            R1.AddPoint(Punkt(6))
            View_Psi.CreateHeatArea(R1, MatMauerwerk_WI, False, PsiTherm.eMeshDensity.fein, False)
            Dim R2 As New Poly2
            R2.AddPoint(Punkt(10))
            R2.AddPoint(Punkt(11))
            R2.AddPoint(Punkt(12))
            R2.AddPoint(Punkt(13))
            R2.AddPoint(Punkt(14))
            R2.AddPoint(Punkt(15))
            View_Psi.CreateHeatArea(R2, MatPutz_WI, False, PsiTherm.eMeshDensity.grob, False)
            Dim R3 As New Poly2
            R3.AddPoint(Punkt(20))
            R3.AddPoint(Punkt(21))
            R3.AddPoint(Punkt(22))
            R3.AddPoint(Punkt(23))
            R3.AddPoint(Punkt(24))
            R3.AddPoint(Punkt(25))
            View_Psi.CreateHeatArea(R3, MatMauerwerk_WI_2, False, PsiTherm.eMeshDensity.mittel, False)
            ' Dämmstreifen einfügen
            Daemmung_einfuegen(View_Psi, Punkt(24), Punkt(25), Punkt(23))
            ' The second masonry region gets two insulation strips, one at its left end (24/25/23)
            ' and one at its right end (21/22/20).
            Daemmung_einfuegen(View_Psi, Punkt(21), Punkt(22), Punkt(20))
            Dim R4 As New Poly2
            R4.AddPoint(Punkt(30))
            R4.AddPoint(Punkt(31))
            R4.AddPoint(Punkt(32))
            R4.AddPoint(Punkt(33))
            R4.AddPoint(Punkt(34))
            R4.AddPoint(Punkt(35))
            View_Psi.CreateHeatArea(R4, MatPutz_WI_2, False, PsiTherm.eMeshDensity.grob, False)
            Dim R5 As New Poly2
            R5.AddPoint(Punkt(40))
            R5.AddPoint(Punkt(41))
            R5.AddPoint(Punkt(42))
            R5.AddPoint(Punkt(43))
            ' The window passes True as its last argument, as do the two air regions R7 and R8;
            ' the solid layers and the 0.02 strip pass False.
            View_Psi.CreateHeatArea(R5, MatFenster, False, PsiTherm.eMeshDensity.mittel, True)
            Dim R6 As New Poly2
            R6.AddPoint(Punkt(40))
            R6.AddPoint(Punkt(41))
            R6.AddPoint(Punkt(45))
            R6.AddPoint(Punkt(44))
            ' This is the 0.02-wide strip between the plaster edge at x = -0.05 and the window
            ' edge at x = -0.03, filled with the invisible air material and given its own
            ' insulation strip below.
            View_Psi.CreateHeatArea(R6, MatLuft_unsichtbar, False, PsiTherm.eMeshDensity.mittel, False)
            ' Dämmstreifen einfügen
            Daemmung_einfuegen(View_Psi, Punkt(40), Punkt(41), Punkt(45))
            Dim R7 As New Poly2
            R7.AddPoint(Punkt(50))
            R7.AddPoint(Punkt(51))
            R7.AddPoint(Punkt(52))
            R7.AddPoint(Punkt(53))
            R7.AddPoint(Punkt(54))
            R7.AddPoint(Punkt(55))
            ' R7 and R8 pass True in both flag positions. They follow the interior and exterior
            ' boundary paths and are offset from them by 0.03 and 0.04.
            View_Psi.CreateHeatArea(R7, MatLuft, True, PsiTherm.eMeshDensity.fein, True)
            Dim R8 As New Poly2
            R8.AddPoint(Punkt(60))
            R8.AddPoint(Punkt(61))
            R8.AddPoint(Punkt(62))
            R8.AddPoint(Punkt(63))
            R8.AddPoint(Punkt(64))
            R8.AddPoint(Punkt(65))
            View_Psi.CreateHeatArea(R8, MatLuft, True, PsiTherm.eMeshDensity.fein, True)
            Dim R13 As New Poly2
            R13.AddPoint(Punkt(2))
            R13.AddPoint(Punkt(1))
            R13.AddPoint(Punkt(6))
            R13.AddPoint(Punkt(42))
            ' The exterior path runs along the top face of the first layer, steps down at the
            ' origin and then follows the window top out to x = width.
            View_Psi.CreateHeatBoundary(PsiTherm.BoundaryType.outside, R13, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            Dim R10 As New Poly2
            R10.AddPoint(Punkt(33))
            R10.AddPoint(Punkt(32))
            R10.AddPoint(Punkt(31))
            R10.AddPoint(Punkt(43))
            ' This interior boundary uses the RB_Innen_2 settings. It runs along the bottom of the
            ' fourth layer, up its right side and along the window bottom.
            View_Psi.CreateHeatBoundary(PsiTherm.BoundaryType.inside, R10, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            View_Psi.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            View_Psi.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            ' Berechnungsverfahren
            Select Case Auswahl_Berechnungsart
                ' Codes 0 and 1 select PsiNach14683 and code 2 selects PsiKlassisch; any other
                ' code leaves the view's own setting in place.
                Case Is = 0, 1
                    View_Psi.CalculationType = PsiTherm.eCalculationType.PsiNach14683
                Case Is = 2
                    View_Psi.CalculationType = PsiTherm.eCalculationType.PsiKlassisch
            End Select

            ' Mess- und Beschriftungstext
            If Auswahl_Berechnungsart = 0 Or Auswahl_Berechnungsart = 1 Then
                Masskette_einfuegen(View_Psi, Punkt(220), Punkt(221), -0.3, "AAW")
                ' Unlike 109015, the second chain here is labelled "AW".
                Masskette_einfuegen(View_Psi, Punkt(222), Punkt(223), -0.3, "AW")
            End If

            Text_einfuegen(View_Psi, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(View_Psi, Punkt(212), My.Resources.Name_Auswahl_116_001, HAlignment.Center)

            If Beschriftung = True Then
                ' Flag "1" points at the outermost thin layer and flag "4" at the first layer, so
                ' the numbering runs from the bottom of the wall upward; every flag gets the tag
                ' "NS".
                Fahne_einfuegen(View_Psi, Punkt(240), Punkt(241), "1", "NS")
                Fahne_einfuegen(View_Psi, Punkt(242), Punkt(243), "2", "NS")
                Fahne_einfuegen(View_Psi, Punkt(244), Punkt(245), "3", "NS")
                Fahne_einfuegen(View_Psi, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(View_Psi, Punkt(248), Punkt(249), "5", "NS")
            End If
            ' Einpassen
            View_Psi.ZoomAll()
            ' Close is the last statement in the Try block, so any exception before it leaves the
            ' form open.
            Torvolio.CyCore.Application.OnMdiChildActivate(View_Psi.ParentView)
            Close()
        Catch ex As Exception
            ' Reports any failure from parsing, geometry or the PsiTherm calls together with its
            ' stack trace; nothing is cleaned up in the view.
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub

End Class
