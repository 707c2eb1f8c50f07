' Builds thermal-bridge details 102001 and 102005 into a new thermal view of the active view, and
' prepares the dialog for 102005. Detail_102005_Setzen fills the material selectors and thickness
' rows. Detail_102005_Abmessungen reads the thickness text boxes and fills the form-level Punkt
' and Wirkungslaenge arrays. Each Bauen method then reads those arrays to add material areas,
' insulation markers, boundaries, U-value sections, dimension chains, texts and flags, then zooms
' and closes the form. Because the arrays are shared form state, each Bauen method calls its
' Abmessungen step before reading any Punkt.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    'Gemeinsamkeiten bei den Randbedingungen


    'Geometrie

#Region "102001"
    ''' <summary>
    ''' Builds detail 102001 in the same numbered steps as Detail_102005_Bauen, but with rectangular
    ''' areas only, Sturz areas at points 60–63 and 70–73, and a ground boundary from just the two
    ''' points 72 and 63.
    ''' </summary>
    Private Sub Detail_102001_Bauen()
        Try
            ' The item data of the selected entry, not its list position, decides the calculation
            ' type and whether dimension chains are drawn further down.
            Dim Art_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            '1. Abmessungen festlegen und Punkte aufbauen
            Detail_102001_Abmessungen()
            '2. CyPsiDetail-Objekt erstellen
            Dim View As IView = Application.ActiveView
            Dim TmpPsiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            ' When no view could be created, the method returns quietly: nothing is built and the
            ' form stays open.
            If TmpPsiDetail Is Nothing Then Exit Sub
            '3. Rechenart zuweisen

            '4. Bauteile mit Materialien und Randbedingungen belegen
            Dim Mat_ETstrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Mat_Stahlbeton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Mat_Daemmung_Sturz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Mat_Mauerwerk_YTONG_WM As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Mat_Rollladenkasten As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial

            'Estrich
            Dim Area1 As New Geo2D.Poly2
            With Area1
                .AddPoint(Punkt(5))
                .AddPoint(Punkt(6))
                .AddPoint(Punkt(9))
                .AddPoint(Punkt(3))
            End With
            ' Mesh density is set per area: coarse here, dense for the strip at points 1, 2, 8, 5,
            ' and normal for the edge areas.
            TmpPsiDetail.CreateHeatArea(Area1, Mat_ETstrich, False, eMeshDensity.coarse, False)

            'Stahlbeton-MIW
            Dim Area2 As New Geo2D.Poly2
            With Area2
                .AddPoint(Punkt(1))
                .AddPoint(Punkt(2))
                .AddPoint(Punkt(8))
                .AddPoint(Punkt(5))
            End With
            TmpPsiDetail.CreateHeatArea(Area2, Mat_Stahlbeton, False, eMeshDensity.dense, False)

            'Dämmung-MIW
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(1), Punkt(2), Punkt(5))

            'Stahlbeton-MAW
            Dim Area3 As New Geo2D.Poly2
            With Area3
                .AddPoint(Punkt(6))
                .AddPoint(Punkt(8))
                .AddPoint(Punkt(4))
                .AddPoint(Punkt(9))
            End With
            TmpPsiDetail.CreateHeatArea(Area3, Mat_Daemmung, False, eMeshDensity.coarse, False)

            'Dämmung-MAW
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(7), Punkt(10), Punkt(9))

            'Randdämmung
            Dim Area4 As New Geo2D.Poly2
            With Area4
                .AddPoint(Punkt(50))
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(52))
                .AddPoint(Punkt(53))
            End With
            TmpPsiDetail.CreateHeatArea(Area4, Mat_Putz, False, eMeshDensity.normal, False)


            'Dämung Fensterbank
            Dim Area6 As New Geo2D.Poly2
            With Area6
                .AddPoint(Punkt(20))
                .AddPoint(Punkt(21))
                .AddPoint(Punkt(22))
                .AddPoint(Punkt(23))
            End With
            TmpPsiDetail.CreateHeatArea(Area6, Mat_Mauerwerk_YTONG_WM, False, eMeshDensity.normal, False)


            'RB-Bereich außen1
            Dim Area7 As New Geo2D.Poly2
            With Area7
                .AddPoint(Punkt(30))
                .AddPoint(Punkt(31))
                .AddPoint(Punkt(32))
                .AddPoint(Punkt(33))
            End With
            TmpPsiDetail.CreateHeatArea(Area7, Mat_Rollladenkasten, False, eMeshDensity.dense, False)

            'Dämmung Sturzbereich
            Dim Area8 As New Geo2D.Poly2
            With Area8
                .AddPoint(Punkt(60))
                .AddPoint(Punkt(61))
                .AddPoint(Punkt(62))
                .AddPoint(Punkt(63))
            End With
            TmpPsiDetail.CreateHeatArea(Area8, Mat_Daemmung_Sturz, False, eMeshDensity.coarse, False)
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(60), Punkt(61), Punkt(63))

            'Dämmung Sturzbereich zu 7
            Dim Area9 As New Geo2D.Poly2
            With Area9
                .AddPoint(Punkt(70))
                .AddPoint(Punkt(71))
                .AddPoint(Punkt(72))
                .AddPoint(Punkt(73))
            End With
            TmpPsiDetail.CreateHeatArea(Area9, Mat_Daemmung_Sturz, False, eMeshDensity.coarse, False)
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(70), Punkt(73), Punkt(71))

            '5. Randbedingungen festlegen  
            'RB 6-Außenluft
            Dim B6_strich_R6_Rand As New Geo2D.Poly2
            With B6_strich_R6_Rand
                .AddPoint(Punkt(72))
                .AddPoint(Punkt(71))
                .AddPoint(Punkt(31))
                .AddPoint(Punkt(32))
            End With
            ' The outside boundary is an open four-point polyline. The two inside boundaries below
            ' are single segments, 23 to 1 and 1 to 3, meeting at corner point 1.
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.outside, B6_strich_R6_Rand, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            'Adiabat-Fenster
            Dim R2_Rand As New Geo2D.Poly2
            With R2_Rand
                .AddPoint(Punkt(23))
                .AddPoint(Punkt(1))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.inside, R2_Rand, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'Adiabat- Boden
            Dim R3_Rand As New Geo2D.Poly2
            With R3_Rand
                .AddPoint(Punkt(1))
                .AddPoint(Punkt(3))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.inside, R3_Rand, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)
            'RB 4-Erdreich
            Dim B4_strich_R4_Rand As New Geo2D.Poly2
            With B4_strich_R4_Rand
                .AddPoint(Punkt(72))
                .AddPoint(Punkt(63))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.Ground, B4_strich_R4_Rand, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            '6. U-Wert-Kennzeichnung und Vorgabewert festlegen
            Call TmpPsiDetail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1)
            Call TmpPsiDetail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6)

            'Rechenart festlegen
            Select Case Art_Berechnung
                Case 0, 1
                    TmpPsiDetail.CalculationType = eCalculationType.Temperature
                Case 2
                    TmpPsiDetail.CalculationType = eCalculationType.LinearMode
            End Select

            'Bemaßungen einfügen
            If Art_Berechnung >= 0 AndAlso Art_Berechnung <= 1 Then
                Masskette_einfuegen(TmpPsiDetail, Punkt(120), Punkt(121), -0.3, "AAW")
                Masskette_einfuegen(TmpPsiDetail, Punkt(122), Punkt(123), 0.3, "Abf")
            End If

            '7.sonstige Symbole und Beschriftungen einfügen
            Call Text_einfuegen(TmpPsiDetail, Punkt(110), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Call Text_einfuegen(TmpPsiDetail, Punkt(111), My.Resources.Name_Auswahl_102_001, CyGUI.Drawing.HAlignment.Center)

            '8. Fahnen einfügen und mit Namen versehen
            If Beschriftung Then
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(140), Punkt(141), "1", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(142), Punkt(143), "2", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(144), Punkt(145), "3", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(146), Punkt(147), "4", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(148), Punkt(149), "5", "WO")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(150), Punkt(151), "6", "WO")
            End If


            '9. abschließende Anweisungen (Zoom etc.), Form schließen
            TmpPsiDetail.ZoomAll()
            Application.OnMdiChildActivate(TmpPsiDetail.ParentView)

            Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region


#Region "102005"

    ''' <summary>
    ''' Prepares the dialog for detail 102005. It enables six material rows and six thickness rows,
    ''' initialises each selector with a material looked up by name, gives each thickness row three
    ''' values, then requests the preview for 102005.
    ''' </summary>
    Private Sub Detail_102005_Setzen()
        Dim Anzahl_Belegung As Integer
        ' Only indices 1 to 6 are filled and passed on; index 0 and indices 7 to 10 stay Nothing.
        Dim Mat(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Call Berechungsart_Setzen(2, False, False, False, True, False, False)
        Anzahl_Belegung = 6
        Call Materialauswahl_aktivieren(Anzahl_Belegung)
        Call Materialdicke_aktivieren(Anzahl_Belegung)

        ' Rows 2 and 4 both start from the material named by Material_Daemmung. This order must
        ' match the selector indices read in Detail_102005_Bauen.
        Mat(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Mat(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Mat(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Mat(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Mat(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Mat(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)


        ' The loop bound equals Anzahl_Belegung, so every enabled selector i receives Mat(i) as
        ' its start material.
        For i As Integer = 1 To Anzahl_Belegung
            Auswahl_Material(i).InitMaterialSelector(Mat(i))
        Next

        'Dicken Materialschichten
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.18, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_5_setzen(0.3, 0.175, 0.6)
        Call Materialdicke_6_setzen(0.015, 0.005, 0.05)
        Call Vorlage_Vorschau(102005)

    End Sub
    ''' <summary>
    ''' Loads the preview bitmap from PlugIns\C1Assistent below the application directory.
    ''' Backslashes are swapped for the platform separator, so the path also works where the
    ''' separator is '/'. If the file is missing, Image.FromFile throws, and nothing here catches
    ''' it.
    ''' </summary>
    Private Sub Detail_102005_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_102005.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Turns the six thickness text boxes into the point table and the two effective lengths. The
    ''' origin is the inner corner where the floor top meets the inner wall face. The floor runs
    ''' along +X to kantenlaenge with its layers going down in -Y, and the wall rises along +Y at
    ''' negative X.
    ''' </summary>
    Private Sub Detail_102005_Abmessungen()

        ' CSng uses the current culture and throws on non-numeric text; the value is rounded to
        ' single precision before being widened to Double. When called from Detail_102005_Bauen,
        ' such an exception ends in that method's message box.
        Dim Breite_MantelEstrich As Double = CSng(Dicke_Material_1.Text)
        Dim Breite_MantelDaemmung As Double = CSng(Dicke_Material_2.Text)
        Dim Breite_SohlenDaemmung As Double = CSng(Dicke_Material_3.Text)
        Dim Breite_RandDaemmung As Double = CSng(Dicke_Material_4.Text)
        Dim Breite_StarkesMauerwerk_MM As Double = CSng(Dicke_Material_5.Text)
        Dim Breite_Putz_WM As Double = CSng(Dicke_Material_6.Text)

        Dim kantenlaenge As Double

        ' The cut-off length is three times the wall build-up but never less than 1. Masonry 0.3
        ' plus plaster 0.015 gives 0.945, so 1 is used; masonry 0.4 gives 1.245.
        If (Breite_StarkesMauerwerk_MM + Breite_Putz_WM) * 3 > 1 Then
            kantenlaenge = (Breite_StarkesMauerwerk_MM + Breite_Putz_WM) * 3
        Else
            kantenlaenge = 1
        End If

        ' ReDim without Preserve discards the previous contents, so points from an earlier build
        ' do not carry over. Punkt covers indices 0 to 200, and any index not assigned below stays
        ' unset.
        ReDim Punkt(200)
        ReDim Wirkungslaenge(2)

        Punkt(1) = New CyMath.Vector2(0, 0)
        Punkt(2) = New CyMath.Vector2(0, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)
        Punkt(3) = New CyMath.Vector2(kantenlaenge, 0)
        Punkt(4) = New CyMath.Vector2(kantenlaenge, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)

        ' The line x = 0.02 separates a strip beside the wall (points 1, 2, 8, 5) from the screed
        ' and the layer below it, which run on to x = kantenlaenge. Points 7 and 10 lie at
        ' mid-depth of that lower layer.
        Punkt(5) = New CyMath.Vector2(0.02, 0)                                                      'Screed
        Punkt(6) = New CyMath.Vector2(0.02, 0 - Breite_MantelEstrich)
        Punkt(7) = New CyMath.Vector2(0.02, 0 - Breite_MantelEstrich - Breite_MantelDaemmung / 2)
        Punkt(8) = New CyMath.Vector2(0.02, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)

        Punkt(9) = New CyMath.Vector2(kantenlaenge, 0 - Breite_MantelEstrich)
        Punkt(10) = New CyMath.Vector2(kantenlaenge, 0 - Breite_MantelEstrich - Breite_MantelDaemmung / 2)

        ' Points 20 to 23 outline the masonry from the underside of the floor build-up up to
        ' height kantenlaenge. Points 30 to 33 reuse two of those corners, so the plaster area
        ' shares that edge exactly.
        Punkt(20) = Punkt(2)
        Punkt(21) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)
        Punkt(22) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM, kantenlaenge)
        Punkt(23) = New CyMath.Vector2(0, kantenlaenge)

        Punkt(30) = Punkt(21)
        Punkt(31) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM - Breite_Putz_WM, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)
        Punkt(32) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM - Breite_Putz_WM, kantenlaenge)
        Punkt(33) = Punkt(22)

        ' Points 50 to 60 describe the zone below the floor build-up. Points 52 and 53 are set in
        ' from the outer masonry face by the Rand thickness: with masonry 0.3 and Rand 0.05, they
        ' sit at x = -0.25. Points 55 and 56 lie a further 0.8 down, points 57 to 59 form a step
        ' 0.4 and 0.5 in from the masonry face, and point 60 runs out to kantenlaenge.
        Punkt(50) = Punkt(4)
        Punkt(51) = Punkt(2)
        Punkt(52) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM + Breite_RandDaemmung, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)
        Punkt(53) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM + Breite_RandDaemmung, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung)
        Punkt(54) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung)
        Punkt(55) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung - 0.8)
        Punkt(56) = New CyMath.Vector2(0, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung - 0.8)
        Punkt(57) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM + 0.4, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung - 0.8)
        Punkt(58) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM + 0.4, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung - 0.1)
        Punkt(59) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM + 0.4 + 0.1, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung)
        Punkt(60) = New CyMath.Vector2(kantenlaenge, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung)

        ' These reused corners give the rectangle between the masonry face and the Rand line
        ' across the Sohlen depth. Punkt(72) has the same coordinates as Punkt(54).
        Punkt(70) = Punkt(52)
        Punkt(71) = Punkt(21)
        Punkt(72) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM, 0 - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung)
        Punkt(73) = Punkt(53)


        'U-Werte
        Punkt(100) = New CyMath.Vector2(0, Kantenlaenge / 2)
        Punkt(101) = New CyMath.Vector2(0 - Breite_StarkesMauerwerk_MM - Breite_Putz_WM, kantenlaenge / 2)

        Punkt(102) = New CyMath.Vector2(kantenlaenge / 2, 0)
        Punkt(103) = New CyMath.Vector2(kantenlaenge / 2, 0 - Breite_MantelEstrich - Breite_MantelDaemmung)

        'Beheizt - Beschriftung
        Punkt(110) = New CyMath.Vector2(kantenlaenge / 2, kantenlaenge / 2)
        ' The title is centred between the outer plaster face and the floor end, 0.3 above the
        ' top. With a wall of 0.315 and kantenlaenge 1, that is x = 0.3425, y = 1.3.
        Punkt(111) = New CyMath.Vector2((Punkt(32).X + Punkt(3).X) / 2, Punkt(23).Y + 0.3)

        'Bemaßungen
        Punkt(120) = New CyMath.Vector2(Punkt(32).X, Punkt(21).Y)
        Punkt(121) = New CyMath.Vector2(Punkt(32).X, Punkt(22).Y)
        Punkt(122) = New CyMath.Vector2(Punkt(32).X, Punkt(72).Y)
        Punkt(123) = New CyMath.Vector2(Punkt(50).X, Punkt(72).Y)


        'Fähnchen
        Punkt(140) = New CyMath.Vector2(Kantenlaenge / 2 + 0.1, Punkt(3).Y - Breite_MantelEstrich / 2)
        Punkt(141) = New CyMath.Vector2(Kantenlaenge / 2 + 0.1, Punkt(3).Y + 0.2)

        Punkt(142) = New CyMath.Vector2(Kantenlaenge / 2 + 0.18, Punkt(3).Y - Breite_MantelEstrich - Breite_MantelDaemmung / 2)
        Punkt(143) = New CyMath.Vector2(Kantenlaenge / 2 + 0.18, Punkt(3).Y + 0.2)

        Punkt(144) = New CyMath.Vector2(Kantenlaenge / 2 + 0.26, Punkt(3).Y - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung / 2)
        Punkt(145) = New CyMath.Vector2(Kantenlaenge / 2 + 0.26, Punkt(3).Y + 0.2)

        ' Wall flags 5 and 6 start at mid-thickness of the masonry and the plaster and end 0.1
        ' inside the inner wall face, staggered 0.08 in height.
        Punkt(148) = New CyMath.Vector2(Punkt(1).X - Breite_StarkesMauerwerk_MM / 2, Kantenlaenge / 2 + 0.1)
        Punkt(149) = New CyMath.Vector2(Punkt(1).X + 0.1, kantenlaenge / 2 + 0.1)

        Punkt(150) = New CyMath.Vector2(Punkt(1).X - Breite_StarkesMauerwerk_MM - Breite_Putz_WM / 2, Kantenlaenge / 2 + 0.18)
        Punkt(151) = New CyMath.Vector2(Punkt(1).X + 0.1, kantenlaenge / 2 + 0.18)

        ' Flag 4 starts in the middle of the Rand strip, at mid-depth of the Sohlen layer, and
        ' ends 0.05 outside the masonry face.
        Punkt(152) = New CyMath.Vector2(Punkt(1).X - Breite_StarkesMauerwerk_MM + Breite_RandDaemmung / 2, Punkt(3).Y - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung / 2)
        Punkt(153) = New CyMath.Vector2(Punkt(1).X - Breite_StarkesMauerwerk_MM - 0.05, Punkt(3).Y - Breite_MantelEstrich - Breite_MantelDaemmung - Breite_SohlenDaemmung / 2)


        'Wirkungslängen
        Wirkungslaenge(1) = Kantenlaenge + Breite_MantelEstrich + Breite_MantelDaemmung
        Wirkungslaenge(2) = Kantenlaenge + Breite_StarkesMauerwerk_MM + Breite_Putz_WM

    End Sub
    ''' <summary>
    ''' Builds detail 102005 in the order dimensions, areas and insulation markers, boundaries,
    ''' U-value sections, calculation type, dimension chains, texts, flags, then zoom and Close. Any
    ''' exception, including non-numeric thickness text, is shown in a message box and leaves the
    ''' form open, and elements already added stay in the view.
    ''' </summary>
    Private Sub Detail_102005_Bauen()
        Try
            Dim Art_Berechnung As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            '1. Abmessungen festlegen und Punkte aufbauen
            Detail_102005_Abmessungen()
            '2. CyPsiDetail-Objekt erstellen
            Dim View As IView = Application.ActiveView
            Dim TmpPsiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If TmpPsiDetail Is Nothing Then Exit Sub
            '3. Rechenart zuweisen

            '4. Bauteile mit Materialien und Randbedingungen belegen
            Dim Mat_Ausgleichsestrich As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Mat_Daemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_d_Stahlbeton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Mat_Daemmung_F As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Mat_Beton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Mat_Rollladenkasten As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            ' Mat_Auswahl reads selector index 0 and is used only for the ground area spanning
            ' points 50 to 60.
            Dim Mat_Auswahl As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial

            'Estrich
            Dim Area1 As New Geo2D.Poly2
            With Area1
                .AddPoint(Punkt(5))
                .AddPoint(Punkt(6))
                .AddPoint(Punkt(9))
                .AddPoint(Punkt(3))
            End With
            TmpPsiDetail.CreateHeatArea(Area1, Mat_Ausgleichsestrich, False, eMeshDensity.coarse, False)

            'Dämmung
            Dim Area2 As New Geo2D.Poly2
            With Area2
                .AddPoint(Punkt(1))
                .AddPoint(Punkt(2))
                .AddPoint(Punkt(8))
                .AddPoint(Punkt(5))
            End With
            TmpPsiDetail.CreateHeatArea(Area2, Mat_Daemmung, False, eMeshDensity.dense, False)
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(1), Punkt(2), Punkt(5))

            'Stahlbeton
            Dim Area3 As New Geo2D.Poly2
            With Area3
                .AddPoint(Punkt(6))
                .AddPoint(Punkt(8))
                .AddPoint(Punkt(4))
                .AddPoint(Punkt(9))
            End With
            TmpPsiDetail.CreateHeatArea(Area3, Mat_d_Stahlbeton, False, eMeshDensity.coarse, False)
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(7), Punkt(10), Punkt(9))

            'Dämmung MW
            Dim Area4 As New Geo2D.Poly2
            With Area4
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(52))
                .AddPoint(Punkt(53))
                .AddPoint(Punkt(54))
                .AddPoint(Punkt(55))
                .AddPoint(Punkt(56))
            End With
            ' The six-point area beneath the masonry follows the outline 51 to 56 and receives the
            ' material from selector 3.
            TmpPsiDetail.CreateHeatArea(Area4, Mat_Putz, False, eMeshDensity.normal, False)

            'RAdialdämmung
            Dim Area5 As New Geo2D.Poly2
            With Area5
                .AddPoint(Punkt(50))
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(56))
                .AddPoint(Punkt(57))
                .AddPoint(Punkt(58))
                .AddPoint(Punkt(59))
                .AddPoint(Punkt(60))
            End With
            ' Only this area passes True as the third argument. It covers the body from Punkt(50)
            ' to Punkt(60), around the step at points 57 to 59.
            TmpPsiDetail.CreateHeatArea(Area5, Mat_Auswahl, True, eMeshDensity.normal, False)

            Dim Area6 As New Geo2D.Poly2
            With Area6
                .AddPoint(Punkt(20))
                .AddPoint(Punkt(21))
                .AddPoint(Punkt(22))
                .AddPoint(Punkt(23))
            End With
            TmpPsiDetail.CreateHeatArea(Area6, Mat_Beton, False, eMeshDensity.normal, False)

            'RB-Bereich außen
            Dim Area7 As New Geo2D.Poly2
            With Area7
                .AddPoint(Punkt(30))
                .AddPoint(Punkt(31))
                .AddPoint(Punkt(32))
                .AddPoint(Punkt(33))
            End With
            TmpPsiDetail.CreateHeatArea(Area7, Mat_Rollladenkasten, False, eMeshDensity.dense, False)

            'Dämmung Sturzbereich
            Dim Area8 As New Geo2D.Poly2
            With Area8
                .AddPoint(Punkt(70))
                .AddPoint(Punkt(71))
                .AddPoint(Punkt(72))
                .AddPoint(Punkt(73))
            End With
            TmpPsiDetail.CreateHeatArea(Area8, Mat_Daemmung_F, False, eMeshDensity.coarse, False)
            Call Daemmung_einfuegen(TmpPsiDetail, Punkt(70), Punkt(73), Punkt(71))

            '5. Randbedingungen festlegen  
            'RB 6-Außenluft
            Dim B6_strich_R6_Rand As New Geo2D.Poly2
            ' The outside boundary runs from the bottom of the ground body (55) up the masonry
            ' face to 21, across the plaster underside to 31, and up the plaster face to 32.
            With B6_strich_R6_Rand
                .AddPoint(Punkt(55))
                .AddPoint(Punkt(21))
                .AddPoint(Punkt(31))
                .AddPoint(Punkt(32))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.outside, B6_strich_R6_Rand, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Adiabat-Fenster
            Dim R2_Rand As New Geo2D.Poly2
            With R2_Rand
                .AddPoint(Punkt(23))
                .AddPoint(Punkt(1))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.inside, R2_Rand, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Adiabat- Boden
            Dim R3_Rand As New Geo2D.Poly2
            With R3_Rand
                .AddPoint(Punkt(1))
                .AddPoint(Punkt(3))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.inside, R3_Rand, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            'RB 4-Erdreich
            Dim B4_strich_R4_Rand As New Geo2D.Poly2
            ' The ground boundary runs along the bottom of the ground body from 55 to 56, up x = 0
            ' to the underside of the floor build-up at 51, and along it to 50 at x =
            ' kantenlaenge.
            With B4_strich_R4_Rand
                .AddPoint(Punkt(55))
                .AddPoint(Punkt(56))
                .AddPoint(Punkt(51))
                .AddPoint(Punkt(50))
            End With
            TmpPsiDetail.CreateHeatBoundary(BoundaryType.Ground, B4_strich_R4_Rand, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            '6. U-Wert-Kennzeichnung und Vorgabewert festlegen
            Call TmpPsiDetail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1)
            Call TmpPsiDetail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6)

            'Rechenart festlegen
            Select Case Art_Berechnung
                Case 0, 1
                    TmpPsiDetail.CalculationType = eCalculationType.Temperature
                Case 2
                    TmpPsiDetail.CalculationType = eCalculationType.LinearMode
            End Select

            'Bemaßungen einfügen
            If Art_Berechnung >= 0 AndAlso Art_Berechnung <= 1 Then
                Masskette_einfuegen(TmpPsiDetail, Punkt(120), Punkt(121), -0.3, "AAW")
                Masskette_einfuegen(TmpPsiDetail, Punkt(122), Punkt(123), 0.3, "Abf")
            End If


            '7.sonstige Symbole und Beschriftungen einfügen
            Call Text_einfuegen(TmpPsiDetail, Punkt(110), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            Call Text_einfuegen(TmpPsiDetail, Punkt(111), My.Resources.Name_Auswahl_102_005, CyGUI.Drawing.HAlignment.Center)

            '8. Fahnen einfügen und mit Namen versehen
            If Beschriftung Then
                ' Flag 4 uses points 152 and 153 with code OW and is added last, so flags are
                ' created in the order 1, 2, 3, 5, 6, 4.
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(140), Punkt(141), "1", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(142), Punkt(143), "2", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(144), Punkt(145), "3", "SN")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(148), Punkt(149), "5", "WO")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(150), Punkt(151), "6", "WO")
                Call Fahne_einfuegen(TmpPsiDetail, Punkt(152), Punkt(153), "4", "OW")
            End If

            '9. abschließende Anweisungen (Zoom etc.), Form schließen
            TmpPsiDetail.ZoomAll()
            Application.OnMdiChildActivate(TmpPsiDetail.ParentView)

            ' Close is reached only after every step has succeeded. An exception jumps to the
            ' message box and keeps the form open.
            Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region


End Class
