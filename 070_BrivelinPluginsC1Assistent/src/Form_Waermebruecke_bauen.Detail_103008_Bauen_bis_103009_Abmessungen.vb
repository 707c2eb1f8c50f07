' Builds a two-dimensional thermal-bridge model for a PsiTherm view from layer thicknesses and
' materials chosen on this form. Detail_103009_Setzen prepares the form: it sets up the
' calculation-type choice, fills eight material selectors, and sets three thickness values per
' layer. Detail_103009_Abmessungen reads the thickness text boxes and fills the shared arrays
' Punkt (corner coordinates) and Wirkungslaenge (effective lengths). Detail_103008_Bauen builds
' the model from these arrays and from Auswahl_Material. It adds heat areas, boundaries, U-value
' sections, dimension chains, texts and labels to a new PsiTherm view. Because Bauen only reads
' Punkt, the dimension routine must fill it first, and Bauen calls that routine before adding any
' geometry.
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Globale Daten"

#End Region

#Region "Detail 103.008 Kanten mit Aussenlage - verzogen"

    ''' <summary>
    ''' Only closes the form after the whole model is built. Any exception is shown in a message box
    ''' with its stack trace and leaves the form open, so the user can correct the inputs and retry.
    ''' </summary>
    Private Sub Detail_103008_Bauen()

        Try
            Dim Berechnungsart As Integer
            ' GetItemData returns the number stored with the selected combo entry, not the entry's
            ' position, and that stored number selects the calculation type and the dimension
            ' chains further down.
            Berechnungsart = Microsoft.VisualBasic.Compatibility.VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Abmessungen berechnen
            Detail_103008_Abmessungen()

            ' Fangmaterial und Abstand festlegen
            Dim DetailView As CyCore.IView = CyCore.Application.ActiveView
            ' If no PsiTherm view can be created, the routine ends silently here: no message is
            ' shown, and the form stays open.
            Dim PsiThermDetail As PlugIns.PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(DetailView, 20.0)

            If PsiThermDetail Is Nothing Then Exit Sub

            ' Benötigte Materialien festlegen
            Dim Mat_1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Mat_2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_4 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mat_5 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Mat_6 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Mat_7 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Mat_8 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Mat_9 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Mat_10 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Mat_11 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(9).AecMaterial

            ' Einfügen der Materialflächen
            ' Estrich
            Dim PolyEstrich As New CyMath.Geo2D.Poly2()
            PolyEstrich.AddPoint(Punkt(5))
            PolyEstrich.AddPoint(Punkt(6))
            PolyEstrich.AddPoint(Punkt(9))
            PolyEstrich.AddPoint(Punkt(3))
            ' Each polygon lists its corners in drawing order. The CreateHeatArea call then pairs
            ' that outline with a material and a mesh density (Fine, Medium or Coarse).
            PsiThermDetail.CreateHeatArea(PolyEstrich, Mat_1, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            ' Putz
            Dim PolyPutz As New CyMath.Geo2D.Poly2()
            PolyPutz.AddPoint(Punkt(1))
            PolyPutz.AddPoint(Punkt(2))
            PolyPutz.AddPoint(Punkt(8))
            PolyPutz.AddPoint(Punkt(5))
            PsiThermDetail.CreateHeatArea(PolyPutz, Mat_2, False, PlugIns.PsiTherm.eMeshDensity.Medium, False)
            ' Runs right after the plaster area and reuses three of that polygon's corner points,
            ' so it lines up with the area just created.
            Daemmung_einfuegen(PsiThermDetail, Punkt(1), Punkt(2), Punkt(5))
            ' Putz
            Dim Poly_Putz_2 As New CyMath.Geo2D.Poly2()
            Poly_Putz_2.AddPoint(Punkt(6))
            Poly_Putz_2.AddPoint(Punkt(8))
            Poly_Putz_2.AddPoint(Punkt(4))
            Poly_Putz_2.AddPoint(Punkt(9))
            PsiThermDetail.CreateHeatArea(Poly_Putz_2, Mat_3, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            Daemmung_einfuegen(PsiThermDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(PsiThermDetail, Punkt(7), Punkt(10), Punkt(9))
            ' Fensterabdichtung
            Dim PolyAbdichtung As New CyMath.Geo2D.Poly2()
            PolyAbdichtung.AddPoint(Punkt(20))
            PolyAbdichtung.AddPoint(Punkt(21))
            PolyAbdichtung.AddPoint(Punkt(22))
            PolyAbdichtung.AddPoint(Punkt(23))
            PsiThermDetail.CreateHeatArea(PolyAbdichtung, Mat_6, False, PlugIns.PsiTherm.eMeshDensity.Medium, False)
            ' Dämmung aussen
            Dim PolyDaemmung As New CyMath.Geo2D.Poly2()
            PolyDaemmung.AddPoint(Punkt(30))
            PolyDaemmung.AddPoint(Punkt(31))
            PolyDaemmung.AddPoint(Punkt(32))
            PolyDaemmung.AddPoint(Punkt(33))
            PsiThermDetail.CreateHeatArea(PolyDaemmung, Mat_7, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)
            ' Estrich
            Dim PolyEstrich_2 As New CyMath.Geo2D.Poly2()
            PolyEstrich_2.AddPoint(Punkt(34))
            PolyEstrich_2.AddPoint(Punkt(35))
            PolyEstrich_2.AddPoint(Punkt(36))
            PolyEstrich_2.AddPoint(Punkt(37))
            PolyEstrich_2.AddPoint(Punkt(38))
            PolyEstrich_2.AddPoint(Punkt(39))
            PsiThermDetail.CreateHeatArea(PolyEstrich_2, Mat_8, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)
            Daemmung_einfuegen(PsiThermDetail, Punkt(37), Punkt(38), Punkt(36))
            Daemmung_einfuegen(PsiThermDetail, Punkt(39), Punkt(34), Punkt(35))
            ' Dämmung unter dem Estrich
            Dim PolyDaemmung_2 As New CyMath.Geo2D.Poly2()
            PolyDaemmung_2.AddPoint(Punkt(40))
            PolyDaemmung_2.AddPoint(Punkt(41))
            PolyDaemmung_2.AddPoint(Punkt(42))
            PolyDaemmung_2.AddPoint(Punkt(43))
            PolyDaemmung_2.AddPoint(Punkt(44))
            PolyDaemmung_2.AddPoint(Punkt(45))
            PsiThermDetail.CreateHeatArea(PolyDaemmung_2, Mat_9, False, PlugIns.PsiTherm.eMeshDensity.Medium, False)
            ' Fensterabdichtung
            Dim PolyFenster_1 As New CyMath.Geo2D.Poly2()
            PolyFenster_1.AddPoint(Punkt(60))
            PolyFenster_1.AddPoint(Punkt(61))
            PolyFenster_1.AddPoint(Punkt(62))
            PolyFenster_1.AddPoint(Punkt(63))
            PolyFenster_1.AddPoint(Punkt(64))
            PolyFenster_1.AddPoint(Punkt(65))
            PsiThermDetail.CreateHeatArea(PolyFenster_1, Mat_6, False, PlugIns.PsiTherm.eMeshDensity.Medium, False)
            ' Fensterprofil
            Dim Poly_Fenster_Profil_2 As New CyMath.Geo2D.Poly2()
            Poly_Fenster_Profil_2.AddPoint(Punkt(70))
            Poly_Fenster_Profil_2.AddPoint(Punkt(71))
            Poly_Fenster_Profil_2.AddPoint(Punkt(72))
            Poly_Fenster_Profil_2.AddPoint(Punkt(73))
            ' This is the only CreateHeatArea call whose last argument is True. Every other area
            ' passes False there.
            PsiThermDetail.CreateHeatArea(Poly_Fenster_Profil_2, Mat_10, False, PlugIns.PsiTherm.eMeshDensity.Fine, True)
            ' Sturzhalter
            Dim Poly_Sturzhalter_2 As New CyMath.Geo2D.Poly2()
            Poly_Sturzhalter_2.AddPoint(Punkt(80))
            Poly_Sturzhalter_2.AddPoint(Punkt(81))
            Poly_Sturzhalter_2.AddPoint(Punkt(82))
            Poly_Sturzhalter_2.AddPoint(Punkt(83))
            ' The outline runs along 80 to 83 and then back through 87, 86, 85 and 84. Those last
            ' four points also form the next polygon, which is filled separately with Mat_11.
            Poly_Sturzhalter_2.AddPoint(Punkt(87))
            Poly_Sturzhalter_2.AddPoint(Punkt(86))
            Poly_Sturzhalter_2.AddPoint(Punkt(85))
            Poly_Sturzhalter_2.AddPoint(Punkt(84))
            PsiThermDetail.CreateHeatArea(Poly_Sturzhalter_2, Mat_7, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            Dim PolyFenster_Luft As New CyMath.Geo2D.Poly2()
            PolyFenster_Luft.AddPoint(Punkt(84))
            PolyFenster_Luft.AddPoint(Punkt(85))
            PolyFenster_Luft.AddPoint(Punkt(86))
            PolyFenster_Luft.AddPoint(Punkt(87))
            PsiThermDetail.CreateHeatArea(PolyFenster_Luft, Mat_11, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)
            ' Beton
            Dim PolyBeton_1 As New CyMath.Geo2D.Poly2()
            PolyBeton_1.AddPoint(Punkt(100))
            PolyBeton_1.AddPoint(Punkt(101))
            PolyBeton_1.AddPoint(Punkt(102))
            PolyBeton_1.AddPoint(Punkt(103))
            PsiThermDetail.CreateHeatArea(PolyBeton_1, Mat_5, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)
            ' Dämmung unten
            Dim PolyDaemmung_3 As New CyMath.Geo2D.Poly2()
            PolyDaemmung_3.AddPoint(Punkt(130))
            PolyDaemmung_3.AddPoint(Punkt(131))
            PolyDaemmung_3.AddPoint(Punkt(132))
            PolyDaemmung_3.AddPoint(Punkt(133))
            PsiThermDetail.CreateHeatArea(PolyDaemmung_3, Mat_7, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            'Randbedingungen
            ' außen (Vorhangsfassade)
            Dim PolyRandbedingungen As New CyMath.Geo2D.Poly2()
            ' The outside boundary is an open polyline through 72, 43, 42 and 41, not a closed
            ' polygon.
            PolyRandbedingungen.AddPoint(Punkt(72))
            PolyRandbedingungen.AddPoint(Punkt(43))
            PolyRandbedingungen.AddPoint(Punkt(42))
            PolyRandbedingungen.AddPoint(Punkt(41))

            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, PolyRandbedingungen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, _
            RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' innen
            Dim PolyRandbedingungen_2 As New CyMath.Geo2D.Poly2()
            ' The inside boundary is built from several polylines that all use the same RB_Innen_2
            ' settings. They meet at shared points, such as 1 and 60, so together they trace one
            ' continuous inner edge.
            PolyRandbedingungen_2.AddPoint(Punkt(23))
            PolyRandbedingungen_2.AddPoint(Punkt(1))
            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRandbedingungen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, _
            RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim PolyRandbedingungen_2_1 As New CyMath.Geo2D.Poly2()
            PolyRandbedingungen_2_1.AddPoint(Punkt(1))
            PolyRandbedingungen_2_1.AddPoint(Punkt(3))
            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRandbedingungen_2_1, RB_Innen_2_Farbe, RB_Innen_2_Text, _
            RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim PolyRandbedingungen_2_3 As New CyMath.Geo2D.Poly2()
            PolyRandbedingungen_2_3.AddPoint(Punkt(103))
            PolyRandbedingungen_2_3.AddPoint(Punkt(60))
            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRandbedingungen_2_3, RB_Innen_2_Farbe, RB_Innen_2_Text, _
            RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim PolyRandbedingungen_2_2 As New CyMath.Geo2D.Poly2()
            PolyRandbedingungen_2_2.AddPoint(Punkt(60))
            PolyRandbedingungen_2_2.AddPoint(Punkt(65))
            PolyRandbedingungen_2_2.AddPoint(Punkt(64))
            PolyRandbedingungen_2_2.AddPoint(Punkt(73))
            PsiThermDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRandbedingungen_2_2, RB_Innen_2_Farbe, RB_Innen_2_Text, _
            RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'U-Wert Abschnitte
            PsiThermDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            PsiThermDetail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)

            ' Berechnungsart setzen
            Select Case Berechnungsart
                ' Cases 0 and 1 both pick the U-value calculation, and case 2 picks LSI. Any other
                ' stored value leaves CalculationType unchanged.
                Case 0 ' gekoppelte Berechnung bzw. U-Wert Abschnitte
                    PsiThermDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.UValue
                Case 1 ' gekoppelt bzw. U-Wert Abschnitte
                    PsiThermDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.UValue
                Case 2 ' temperaturunabhängige Berechnung
                    PsiThermDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.LSI
            End Select

            ' Masskette AAW
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                Masskette_einfuegen(PsiThermDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(PsiThermDetail, Punkt(222), Punkt(223), -0.3, "AW")
            End If

            ' Texteingaben
            Text_einfuegen(PsiThermDetail, Punkt(210), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(PsiThermDetail, Punkt(211), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(PsiThermDetail, Punkt(212), My.Resources.Name_Auswahl_103_008, Torvolio.CyGUI.Drawing.HAlignment.Center)

            ' Leader labels 1 to 8 are only added when Beschriftung is True. Each label joins a
            ' point inside a layer to a point outside it.
            If Beschriftung = True Then
                Fahne_einfuegen(PsiThermDetail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(PsiThermDetail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(PsiThermDetail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(PsiThermDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiThermDetail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(PsiThermDetail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(PsiThermDetail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(PsiThermDetail, Punkt(254), Punkt(255), "8", "WO")
            End If

            ' Zooming and activating the parent view come before Me.Close, so the new view is
            ' shown and brought to the front before the form goes away.
            PsiThermDetail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(PsiThermDetail.ParentView)

            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 103.009: it sets the calculation-type choice, enables eight
    ''' material and thickness inputs, fills the selectors, and sets three thickness values for each
    ''' layer.
    ''' </summary>
    Private Sub Detail_103009_Setzen()

        Dim numMat As Integer
        Dim numMaterial As Integer
        ' The array holds indices 0 to 10, but only 1 to 8 are filled, and index 0 is never used.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        ' This single count decides how many material and thickness inputs are enabled and how
        ' many selectors the loop below fills, so all three stay in step.
        numMaterial = 8
        Materialauswahl_aktivieren(numMaterial)
        Materialdicke_aktivieren(numMaterial)

        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        ' Material_Putz is looked up twice, for selectors 4 and 6, so both layers start with the
        ' same material.
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Luftraum)

        ' Fills selectors 1 to numMaterial from Material. Raising numMaterial above 10 would index
        ' past the end of the array.
        For numMat = 1 To numMaterial
            Auswahl_Material(numMat).InitMaterialSelector(Material(numMat))
        Next numMat

        ' In each call for layers 1 to 6, the first value lies between the other two. For example,
        ' 0.05 lies between 0.03 and 0.15. Layers 7 and 8 get all zeros, and the dimension routine
        ' reads only thickness fields 1 to 6.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.0, 0.0, 0.0)
        Materialdicke_8_setzen(0.0, 0.0, 0.0)

        ' Passes the detail number to the shared preview routine.
        Vorlage_Vorschau(103009)

    End Sub

    Private Sub Detail_103009_Vorschau()

        ' The path is first built with backslashes, and every backslash is then replaced with the
        ' platform's directory separator. Image.FromFile throws if the picture file does not
        ' exist.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_103009.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Coordinates start at Punkt(1) = (0,0). Layers 1 to 3 stack downward (negative y) with
    ''' thicknesses B1 to B3, and layers 4 to 6 stack leftward (negative x) with thicknesses B4 to
    ''' B6. This routine has no Try block, so a failed conversion or a bad value passes its
    ''' exception on to the caller.
    ''' </summary>
    Private Sub Detail_103009_Abmessungen()

        '*****************************************************
        'Punkte Detail 103.009 - Laibung Mauerwerk - verzogen
        '*****************************************************
        Dim B1, B2, B3, B4, B5, B6 As Double
        Dim B7, B8, B9, B10 As Double
        Dim Stuetz As Double

        'Bemassungen
        B1 = CSng(Dicke_Material_1.Text)
        B2 = CSng(Dicke_Material_2.Text)
        B3 = CSng(Dicke_Material_3.Text)
        B4 = CSng(Dicke_Material_4.Text)
        B5 = CSng(Dicke_Material_5.Text)
        B6 = CSng(Dicke_Material_6.Text)
        ' These sizes are fixed here and cannot be changed on the form. Only B1 to B6 come from
        ' user input.
        B7 = 0.070
        B8 = 0.030
        B9 = 0.250
        B10 = 0.110
        Stuetz = 0.070
        Dim Mauer_Uebersteher As Double = 0.010
        Dim Laenge As Double

        ' Laenge is the larger of three times the wall layers' total thickness and 1. For example,
        ' B4=0.01, B5=0.3 and B6=0.015 give 0.975, so Laenge is 1. With B5=0.6 instead, the sum
        ' becomes 0.625 and Laenge becomes 1.875.
        If (B4 + B5 + B6) * 3 > 1 Then
            Laenge = (B4 + B5 + B6) * 3
        Else
            Laenge = 1
        End If

        ' ReDim without Preserve throws away all previously computed points. Indices that are
        ' never assigned here keep their default value.
        ReDim Punkt(300) 'Unter bzw. Obergrenze der Indizes 
        ' The array gets indices 0 to 2, and only 1 and 2 are used, for sections U1 and U2.
        ReDim Wirkungslaenge(2) 'Unter bzw. Obergrenze der Indizes 

        '*****************************************************
        'Knotenkoordinaten der 103.009 - Laibung Mauerwerk
        '*****************************************************

        Punkt(1) = New CyMath.Vector2(0, 0)
        ' Points 1 to 10 outline the layers to the right of x=0, reaching x=Laenge. Points 7 and
        ' 10 lie halfway through layer 2.
        Punkt(2) = New CyMath.Vector2(0, -B1 - B2)
        Punkt(3) = New CyMath.Vector2(Laenge, 0)
        Punkt(4) = New CyMath.Vector2(Laenge, -B1 - B2)
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, -B1)
        Punkt(7) = New CyMath.Vector2(0.02, -B1 - B2 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, -B1 - B2)
        Punkt(9) = New CyMath.Vector2(Laenge, -B1)
        Punkt(10) = New CyMath.Vector2(Laenge, -B1 - B2 / 2)

        ' Points 20 to 23 outline layer 4, a strip of width B4 to the left of x=0 that rises from
        ' the bottom of layer 2 to y=Laenge. It starts at the same corner as Punkt(2).
        Punkt(20) = Punkt(2)
        Punkt(21) = New CyMath.Vector2(-B4, -B1 - B2)
        Punkt(22) = New CyMath.Vector2(-B4, Laenge)
        Punkt(23) = New CyMath.Vector2(0, Laenge)

        ' Layers 5 and 6 each reuse a corner of the strip to their right, so neighbouring strips
        ' meet exactly. Points 30 to 33 outline layer 5, and points 40 to 43 outline layer 6.
        Punkt(30) = Punkt(21)
        Punkt(31) = New CyMath.Vector2(-B4 - B5, -B1 - B2)
        Punkt(32) = New CyMath.Vector2(-B4 - B5, Laenge)
        Punkt(33) = Punkt(22)
        Punkt(40) = Punkt(31)
        Punkt(41) = New CyMath.Vector2(-B4 - B5 - B6, -B1 - B2)
        Punkt(42) = New CyMath.Vector2(-B4 - B5 - B6, Laenge)
        Punkt(43) = Punkt(32)

        ' Points 50 to 55 lie below layer 3. With B1=0.05, B2=0.05, B3=0.2 and B6=0.015,
        ' Punkt(52).Y = -0.3 - 0.25 - 0.015 = -0.565.
        Punkt(50) = New CyMath.Vector2(-B4 - B5, -B1 - B2 - B3)
        Punkt(51) = New CyMath.Vector2(-B4 - B5 - B6, -B1 - B2 - B3)
        Punkt(52) = New CyMath.Vector2(-B4 - B5 - B6, -B1 - B2 - B3 - B9 - B6)
        Punkt(53) = New CyMath.Vector2(-B4 - B5 - B6 + B10 - Mauer_Uebersteher, -B1 - B2 - B3 - B9 - B6)
        Punkt(54) = New CyMath.Vector2(-B4 - B5 - B6 + B10 - Mauer_Uebersteher, -B1 - B2 - B3 - B9)
        Punkt(55) = New CyMath.Vector2(-B4 - B5, -B1 - B2 - B3 - B9)

        Punkt(60) = New CyMath.Vector2(0, -B1 - B2 - B3)
        Punkt(61) = New CyMath.Vector2(-B4, -B1 - B2 - B3)
        Punkt(62) = New CyMath.Vector2(-B4, -B1 - B2 - B3 - B9)
        ' The x value -B4-B5-B6+B10+Stuetz equals -0.01-0.3-0.015+0.11+0.07 = -0.145 for the
        ' example thicknesses. Punkt(70) repeats this same position.
        Punkt(63) = New CyMath.Vector2(-B4 - B5 - B6 + B10 + Stuetz, -B1 - B2 - B3 - B9)
        Punkt(64) = New CyMath.Vector2(-B4 - B5 - B6 + B10 + Stuetz, -B1 - B2 - B3 - B9 - B4)
        Punkt(65) = New CyMath.Vector2(0, -B1 - B2 - B3 - B9 - B4)

        Punkt(70) = New CyMath.Vector2(-B4 - B5 - B6 + B10 + Stuetz, -B1 - B2 - B3 - B9)
        Punkt(71) = New CyMath.Vector2(-B4 - B5 - B6 + B10, -B1 - B2 - B3 - B9)
        ' Points 72 and 73 extend Laenge below the bottom of layer 3. With the example values this
        ' is -0.3 - 1 = -1.3.
        Punkt(72) = New CyMath.Vector2(-B4 - B5 - B6 + B10, -B1 - B2 - B3 - Laenge)
        Punkt(73) = New CyMath.Vector2(-B4 - B5 - B6 + B10 + Stuetz, -B1 - B2 - B3 - Laenge)

        ' Points 80 to 87 outline two strips, each 0.05 wide. One sits at the left edge of layer 5
        ' and one at its right edge, and both run from the bottom of layer 3 down by B9.
        Punkt(80) = New CyMath.Vector2(-B4 - B5, -B1 - B2 - B3)
        Punkt(81) = New CyMath.Vector2(-B4 - B5, -B1 - B2 - B3 - B9)
        Punkt(82) = New CyMath.Vector2(-B4 - B5 + 0.05, -B1 - B2 - B3 - B9)
        Punkt(83) = New CyMath.Vector2(-B4 - B5 + 0.05, -B1 - B2 - B3)
        Punkt(84) = New CyMath.Vector2(-B4 - 0.05, -B1 - B2 - B3)
        Punkt(85) = New CyMath.Vector2(-B4 - 0.05, -B1 - B2 - B3 - B9)
        Punkt(86) = New CyMath.Vector2(-B4, -B1 - B2 - B3 - B9)
        Punkt(87) = New CyMath.Vector2(-B4, -B1 - B2 - B3)

        ' Points 88 to 94 are offset 0.02 or 0.04 inward from the strip edges above.
        Punkt(88) = New CyMath.Vector2(-B4 - B5 + 0.05 + 0.02, -B1 - B2 - B3 - B9)
        Punkt(89) = New CyMath.Vector2(-B4 - B5 + 0.05 + 0.02, -B1 - B2 - B3 - 0.04)
        Punkt(90) = New CyMath.Vector2(-B4 - B5 + 0.05 + 0.04, -B1 - B2 - B3 - 0.02)
        Punkt(91) = New CyMath.Vector2(-B4 - 0.05 - 0.04, -B1 - B2 - B3 - 0.02)
        Punkt(92) = New CyMath.Vector2(-B4 - 0.05 - 0.02, -B1 - B2 - B3 - 0.04)
        Punkt(93) = New CyMath.Vector2(-B4 - 0.05 - 0.02, -B1 - B2 - B3 - B9 + 0.02)
        Punkt(94) = New CyMath.Vector2(-B4 - B5 - B6 + B10, -B1 - B2 - B3 - B9 + 0.02)

        ' Points 95, 97 and 98 use the same formulas as 71, 53 and 54. This gives other polygons
        ' their own indices for the same corners.
        Punkt(95) = New CyMath.Vector2(-B4 - B5 - B6 + B10, -B1 - B2 - B3 - B9)
        Punkt(96) = New CyMath.Vector2(-B4 - B5 - B6 + B10, -B1 - B2 - B3 - B9 - B6)
        Punkt(97) = New CyMath.Vector2(-B4 - B5 - B6 + B10 - Mauer_Uebersteher, -B1 - B2 - B3 - B9 - B6)
        Punkt(98) = New CyMath.Vector2(-B4 - B5 - B6 + B10 - Mauer_Uebersteher, -B1 - B2 - B3 - B9)

        ' The concrete runs at height B3 from x=Laenge leftward to -B4-B5+B7+B8. With the example
        ' values that edge is at -0.01-0.3+0.07+0.03 = -0.21.
        Punkt(100) = Punkt(4)
        Punkt(101) = New CyMath.Vector2(-B4 - B5 + B7 + B8, -B1 - B2)
        Punkt(102) = New CyMath.Vector2(-B4 - B5 + B7 + B8, -B1 - B2 - B3)
        Punkt(103) = New CyMath.Vector2(Laenge, -B1 - B2 - B3)

        ' Points 140 to 143, 130 to 133 and 120 to 123 outline three adjacent strips of height B3,
        ' with widths B6, B7 and B8. They meet at x = -B4-B5 and -B4-B5+B7, and the third strip
        ' ends where the concrete at 101/102 begins.
        Punkt(120) = New CyMath.Vector2(-B4 - B5 + B7, -B1 - B2)
        Punkt(121) = New CyMath.Vector2(-B4 - B5 + B7 + B8, -B1 - B2)
        Punkt(122) = New CyMath.Vector2(-B4 - B5 + B7 + B8, -B1 - B2 - B3)
        Punkt(123) = New CyMath.Vector2(-B4 - B5 + B7, -B1 - B2 - B3)

        Punkt(130) = New CyMath.Vector2(-B4 - B5, -B1 - B2)
        Punkt(131) = New CyMath.Vector2(-B4 - B5 + B7, -B1 - B2)
        Punkt(132) = New CyMath.Vector2(-B4 - B5 + B7, -B1 - B2 - B3)
        Punkt(133) = New CyMath.Vector2(-B4 - B5, -B1 - B2 - B3)

        Punkt(140) = New CyMath.Vector2(-B4 - B5 - B6, -B1 - B2)
        Punkt(141) = New CyMath.Vector2(-B4 - B5, -B1 - B2)
        Punkt(142) = New CyMath.Vector2(-B4 - B5, -B1 - B2 - B3)
        Punkt(143) = New CyMath.Vector2(-B4 - B5 - B6, -B1 - B2 - B3)

        '**********************************
        'Konstruktionspunkte der Massketten
        '**********************************
        Punkt(200) = New CyMath.Vector2(0, Laenge / 2)
        Punkt(201) = New CyMath.Vector2(-B4 - B5 - B6, Laenge / 2)
        Punkt(202) = New CyMath.Vector2(-B4 - B5 - B6 + B10 + Stuetz, -B1 - B2 - B3 - Laenge / 2)
        Punkt(203) = New CyMath.Vector2(-B4 - B5 - B6 + B10, -B1 - B2 - B3 - Laenge / 2)

        '****************************
        'Konstruktionspunkte Fangmass
        '****************************
        Punkt(210) = New CyMath.Vector2(Laenge / 2, Laenge / 2)
        Punkt(211) = New CyMath.Vector2(Laenge / 2, -B1 - B2 - B3 - Laenge / 2)
        ' This anchor is centred between the outer face (Punkt 41) and x=Laenge, 0.3 above the top
        ' edge. With the example values it is at (0.3375, 1.3).
        Punkt(212) = New CyMath.Vector2((Punkt(41).X + Punkt(3).X) / 2, Punkt(42).Y + 0.3)

        '****************************
        'Konstruktionspunkte Berechnungsart Auswahlfenster
        '****************************
        Punkt(220) = New CyMath.Vector2(Punkt(51).X, Punkt(62).Y)
        Punkt(221) = New CyMath.Vector2(Punkt(51).X, Punkt(42).Y)
        Punkt(222) = New CyMath.Vector2(Punkt(51).X, Punkt(73).Y)
        Punkt(223) = New CyMath.Vector2(Punkt(51).X, Punkt(62).Y)

        '********************************************
        ' Konstruktionspunkte der Bauteilbeschriftung
        '********************************************
        Punkt(240) = New CyMath.Vector2(Laenge / 2 + 0.1, Punkt(3).Y - B1 / 2)
        Punkt(241) = New CyMath.Vector2(Laenge / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(242) = New CyMath.Vector2(Laenge / 2 + 0.18, Punkt(3).Y - B1 - (B2 / 2))
        Punkt(243) = New CyMath.Vector2(Laenge / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(244) = New CyMath.Vector2(Laenge / 2 + 0.26, Punkt(3).Y - B1 - B2 - (B3 / 2))
        Punkt(245) = New CyMath.Vector2(Laenge / 2 + 0.26, Punkt(3).Y + 0.2)

        ' Leader pairs for layers 4 to 6 start at each layer's middle x and end 0.1 to the right
        ' of x=0. The heights are staggered by 0.08.
        Punkt(246) = New CyMath.Vector2(Punkt(1).X - B4 / 2, (Laenge / 2 + 0.1))
        Punkt(247) = New CyMath.Vector2(Punkt(1).X + 0.1, (Laenge / 2 + 0.1))
        Punkt(248) = New CyMath.Vector2(Punkt(1).X - B4 - (B5 / 2), (Laenge / 2 + 0.18))
        Punkt(249) = New CyMath.Vector2(Punkt(1).X + 0.1, (Laenge / 2 + 0.18))
        Punkt(250) = New CyMath.Vector2(Punkt(1).X - B4 - B5 - (B6 / 2), Laenge / 2 + 0.26)
        Punkt(251) = New CyMath.Vector2(Punkt(1).X + 0.1, Laenge / 2 + 0.26)

        ' This pair starts halfway across Stuetz and ends 0.15 to the right of Punkt(73), 0.2
        ' below the middle of the lower section.
        Punkt(252) = New CyMath.Vector2(-B4 - B5 - B6 + B10 + Stuetz / 2, -B1 - B2 - B3 - Laenge / 2 - 0.2)
        Punkt(253) = New CyMath.Vector2(Punkt(73).X + 0.15, -B1 - B2 - B3 - Laenge / 2 - 0.2)


        'Wirkungslängen
        Wirkungslaenge(1) = Laenge + B1 + B2 + B3 + B9
        Wirkungslaenge(2) = Laenge - B9

    End Sub
#End Region

End Class
