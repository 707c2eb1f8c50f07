' Builds the thermal-bridge model for detail 107010 and prepares, previews and dimensions detail
' 107011 on this wizard form. The build routine first calls a dimension routine that fills the
' form's shared Punkt and Wirkungslaenge arrays from the thickness fields. It then creates a
' PsiTherm view and adds, in order, quadrilateral heat areas, boundary edges, U-value sections,
' dimension chains, texts and optional label flags. Last, it zooms, activates the view and closes
' the form. Point indices are a fixed contract between the dimension and build routines: area n
' uses points n0 to n3, and points from 200 upward place sections, texts, chains and flags.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


#Region "Detail 107010 Zwischensparrendämmung mit Flachdach Details"
    Private Sub Detail_107010_Bauen()
        Try

            ' The mode is the selected entry's item data, not its list index. Values 0 and 1 later
            ' choose an axisymmetric model with dimension chains, and 2 chooses a plain 2D model.
            Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt access, because it rebuilds the point and length arrays
            ' from the current thickness fields.
            Detail_107010_Abmessungen()

            Dim v = CyCore.Application.ActiveView

            ' The new PsiTherm view is created on the host application's active view; if creation
            ' fails, the build stops quietly and the form stays open.
            Dim PsiThermObj = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(v, 20.0)

            If PsiThermObj Is Nothing Then Return


            ' Selector slots map to layers by index. The second timber and plasterboard materials
            ' come from the hidden selector list instead of the visible one.
            Dim Material_Daemmung = Auswahl_Material(1).AecMaterial
            Dim Material_Holz_1 = Auswahl_Material(2).AecMaterial
            Dim Material_Putz = Auswahl_Material(3).AecMaterial
            Dim Material_Gipskarton_1 = Auswahl_Material(4).AecMaterial
            Dim Material_Dachspitze = Auswahl_Material(5).AecMaterial
            Dim Material_Daemmung_Sual = Auswahl_Material(6).AecMaterial
            Dim Material_Daemmung_100 = Auswahl_Material(7).AecMaterial
            Dim Material_0 = Auswahl_Material(0).AecMaterial
            Dim Material_Dachspitze_100 = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_Holz_2 = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Material_Gipskarton_2 = Auswahl_Material_unsichtbar(3).AecMaterial

            Dim Umriss_1 As New CyMath.Geo2D.Poly2

            ' Each heat area is a quadrilateral traced through four consecutive points n0..n3 from
            ' the dimension routine, so changing a layer's shape means changing those four points
            ' there.
            Umriss_1.AddPoint(Punkt(10))
            Umriss_1.AddPoint(Punkt(11))
            Umriss_1.AddPoint(Punkt(12))
            Umriss_1.AddPoint(Punkt(13))
            PsiThermObj.CreateHeatArea(Umriss_1, Material_Daemmung)

            Dim Umriss_2 As New CyMath.Geo2D.Poly2

            Umriss_2.AddPoint(Punkt(20))
            Umriss_2.AddPoint(Punkt(21))
            Umriss_2.AddPoint(Punkt(22))
            Umriss_2.AddPoint(Punkt(23))
            ' Where the mesh argument is omitted, as for areas 1 and 4, the library default
            ' applies; the other areas pick normal, fine or coarse explicitly.
            PsiThermObj.CreateHeatArea(Umriss_2, Material_Holz_1, , PlugIns.PsiTherm.eMeshDensity.eMDNormal)

            Dim Umriss_3 As New CyMath.Geo2D.Poly2

            Umriss_3.AddPoint(Punkt(30))
            Umriss_3.AddPoint(Punkt(31))
            Umriss_3.AddPoint(Punkt(32))
            Umriss_3.AddPoint(Punkt(33))
            PsiThermObj.CreateHeatArea(Umriss_3, Material_Putz, , PlugIns.PsiTherm.eMeshDensity.eMDNormal)

            ' Daemmung_einfuegen receives three corners of the area just created. The order of the
            ' last two points differs between calls (31, 33 here, but 73, 71 for area 7), so keep
            ' each call's order when editing.
            Daemmung_einfuegen(PsiThermObj, Punkt(30), Punkt(31), Punkt(33))

            Dim Umriss_4 As New CyMath.Geo2D.Poly2

            Umriss_4.AddPoint(Punkt(40))
            Umriss_4.AddPoint(Punkt(41))
            Umriss_4.AddPoint(Punkt(42))
            Umriss_4.AddPoint(Punkt(43))
            PsiThermObj.CreateHeatArea(Umriss_4, Material_Gipskarton_1)


            Dim Umriss_5 As New CyMath.Geo2D.Poly2

            Umriss_5.AddPoint(Punkt(50))
            Umriss_5.AddPoint(Punkt(51))
            Umriss_5.AddPoint(Punkt(52))
            Umriss_5.AddPoint(Punkt(53))
            PsiThermObj.CreateHeatArea(Umriss_5, Material_Gipskarton_2, , PlugIns.PsiTherm.eMeshDensity.eMDFine)

            Daemmung_einfuegen(PsiThermObj, Punkt(50), Punkt(51), Punkt(53))

            Dim Umriss_6 As New CyMath.Geo2D.Poly2
            Umriss_6.AddPoint(Punkt(60))
            Umriss_6.AddPoint(Punkt(61))
            Umriss_6.AddPoint(Punkt(62))
            Umriss_6.AddPoint(Punkt(63))

            PsiThermObj.CreateHeatArea(Umriss_6, Material_Holz_2, , PlugIns.PsiTherm.eMeshDensity.eMDFine)

            Dim Umriss_7 As New CyMath.Geo2D.Poly2
            Umriss_7.AddPoint(Punkt(70))
            Umriss_7.AddPoint(Punkt(71))
            Umriss_7.AddPoint(Punkt(72))
            Umriss_7.AddPoint(Punkt(73))

            PsiThermObj.CreateHeatArea(Umriss_7, Material_Daemmung_100, , PlugIns.PsiTherm.eMeshDensity.eMDNormal)


            Daemmung_einfuegen(PsiThermObj, Punkt(70), Punkt(73), Punkt(71))


            Dim Umriss_8 As New CyMath.Geo2D.Poly2
            Umriss_8.AddPoint(Punkt(80))
            Umriss_8.AddPoint(Punkt(81))
            Umriss_8.AddPoint(Punkt(82))
            Umriss_8.AddPoint(Punkt(83))

            PsiThermObj.CreateHeatArea(Umriss_8, Material_Holz_2, , PlugIns.PsiTherm.eMeshDensity.eMDFine)


            Dim Umriss_9 As New CyMath.Geo2D.Poly2
            Umriss_9.AddPoint(Punkt(90))
            Umriss_9.AddPoint(Punkt(91))
            Umriss_9.AddPoint(Punkt(92))
            Umriss_9.AddPoint(Punkt(93))

            PsiThermObj.CreateHeatArea(Umriss_9, Material_Daemmung_100, , PlugIns.PsiTherm.eMeshDensity.eMDNormal)


            Daemmung_einfuegen(PsiThermObj, Punkt(90), Punkt(93), Punkt(91))


            Dim Umriss_10 As New CyMath.Geo2D.Poly2
            Umriss_10.AddPoint(Punkt(100))
            Umriss_10.AddPoint(Punkt(101))
            Umriss_10.AddPoint(Punkt(102))
            Umriss_10.AddPoint(Punkt(103))
            PsiThermObj.CreateHeatArea(Umriss_10, Material_Daemmung_Sual, , PlugIns.PsiTherm.eMeshDensity.eMDCoarse)

            Dim Umriss_11 As New CyMath.Geo2D.Poly2
            Umriss_11.AddPoint(Punkt(110))
            Umriss_11.AddPoint(Punkt(111))
            Umriss_11.AddPoint(Punkt(112))
            Umriss_11.AddPoint(Punkt(113))
            PsiThermObj.CreateHeatArea(Umriss_11, Material_Dachspitze, , PlugIns.PsiTherm.eMeshDensity.eMDCoarse)


            Dim Umriss_12 As New CyMath.Geo2D.Poly2
            Umriss_12.AddPoint(Punkt(120))
            Umriss_12.AddPoint(Punkt(121))
            Umriss_12.AddPoint(Punkt(122))
            Umriss_12.AddPoint(Punkt(123))
            PsiThermObj.CreateHeatArea(Umriss_12, Material_Holz_2, , PlugIns.PsiTherm.eMeshDensity.eMDCoarse)


            Dim Drempel_umriss_1 As New CyMath.Geo2D.Poly2
            Drempel_umriss_1.AddPoint(Punkt(42))
            Drempel_umriss_1.AddPoint(Punkt(123))
            ' The outside boundary is split into two segments joined at Punkt(123). Each segment
            ' takes its own RB_Aussen colour, text and surface values.
            PsiThermObj.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Drempel_umriss_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Drempel_umriss_2 As New CyMath.Geo2D.Poly2
            Drempel_umriss_2.AddPoint(Punkt(123))
            Drempel_umriss_2.AddPoint(Punkt(90))
            PsiThermObj.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Drempel_umriss_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            ' The inside edges meet at Punkt(10). Edge 111 to 10 gets RB_Innen_1 and edge 10 to 11
            ' gets RB_Innen_2, both as inside boundaries.
            Dim Drempel_umriss_3 As New CyMath.Geo2D.Poly2
            Drempel_umriss_3.AddPoint(Punkt(111))
            Drempel_umriss_3.AddPoint(Punkt(10))
            PsiThermObj.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Drempel_umriss_3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            Dim Drempel_umriss_4 As New CyMath.Geo2D.Poly2
            Drempel_umriss_4.AddPoint(Punkt(10))
            Drempel_umriss_4.AddPoint(Punkt(11))
            PsiThermObj.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Drempel_umriss_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            Dim U_1_1 As CyMath.Vector2 = Punkt(200)
            Dim U_1_2 As CyMath.Vector2 = Punkt(201)
            PsiThermObj.CreateUValueSection(U_1_1, U_1_2, "U1", Wirkungslaenge(1))

            Dim U_2_1 As CyMath.Vector2 = Punkt(202)
            Dim U_2_2 As CyMath.Vector2 = Punkt(203)
            PsiThermObj.CreateUValueSection(U_2_1, U_2_2, "U2", Wirkungslaenge(2))
            ' Any value other than 0, 1 or 2 leaves the view's calculation type as it was.
            Select Case Berechnungsart
                Case 0, 1
                    PsiThermObj.CalculationType = PlugIns.PsiTherm.eCalculationType.ctAxisymmetric
                Case 2
                    PsiThermObj.CalculationType = PlugIns.PsiTherm.eCalculationType.ct2D
            End Select


            ' Dimension chains are drawn only for modes 0 and 1, the same modes that set the
            ' axisymmetric type above.
            If Berechnungsart = 0 Or Berechnungsart = 1 Then

                Masskette_einfuegen(PsiThermObj, Punkt(220), Punkt(221), 0.3, "AAW")
                Masskette_einfuegen(PsiThermObj, Punkt(222), Punkt(223), -0.3, "AD")

            End If
            Text_einfuegen(PsiThermObj, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.eHACenter)

            Text_einfuegen(PsiThermObj, Punkt(212), My.Resources.Name_Auswahl_107_010, CyGUI.Drawing.HAlignment.eHACenter)

            ' Flags are optional; each call passes two points, a running number from 1 to 7 and a
            ' two-letter code.
            If Beschriftung = True Then
                Fahne_einfuegen(PsiThermObj, Punkt(240), Punkt(241), "1", "OW")
                Fahne_einfuegen(PsiThermObj, Punkt(242), Punkt(243), "2", "OW")
                Fahne_einfuegen(PsiThermObj, Punkt(244), Punkt(245), "3", "OW")
                Fahne_einfuegen(PsiThermObj, Punkt(246), Punkt(247), "4", "OW")
                Fahne_einfuegen(PsiThermObj, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(PsiThermObj, Punkt(250), Punkt(251), "6", "NS")
                Fahne_einfuegen(PsiThermObj, Punkt(252), Punkt(253), "7", "NS")
            End If

            ' Zooming and activation happen only once every object exists, and then the wizard
            ' form closes.
            PsiThermObj.ZoomAll()

            CyCore.Application.OnMdiChildActivate(PsiThermObj.ParentView)

            Me.Close()
        Catch ex As Exception
            ' Any exception above skips zoom, activation and closing; the message and stack trace
            ' are shown, and the form and any partly built view remain as they are.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 107011 by setting the calculation options, enabling six
    ''' material and thickness rows, preselecting materials from the database and loading the
    ''' preview.
    ''' </summary>
    Private Sub Detail_107011_Setzen()

        Dim Ausgewaehltes_PSI_Detail As Integer = 107011

        ' Only indices 1 to 6 are filled, so slot numbers match the Auswahl_Material indices; slot
        ' 0 and slots 7 to 10 stay Nothing.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Dim Anzahl_Material As Integer

        Berechungsart_Setzen(1, False, False, False, False, False, False)
        Anzahl_Material = 6

        Materialauswahl_aktivieren(Anzahl_Material)

        Materialdicke_aktivieren(Anzahl_Material)

        ' Putz is looked up twice, for layers 1 and 3, so both rows start with the same material.
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)


        For i = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In each of the six calls the first value lies between the second and third; for layer 2,
        ' for example, 0.3 lies within 0.24 to 0.6.
        Materialdicke_1_setzen(1 / 100, 2 / 1000, 5 / 100)

        Materialdicke_2_setzen(30 / 100, 24 / 100, 60 / 100)

        Materialdicke_3_setzen(15 / 1000, 2 / 1000, 5 / 100)

        Materialdicke_4_setzen(15 / 1000, 1 / 100, 5 / 100)

        Materialdicke_5_setzen(20 / 1000, 1 / 100, 5 / 100)

        Materialdicke_6_setzen(20 / 100, 10 / 100, 30 / 100)


        ' Hands the detail number to Vorlage_Vorschau.
        Vorlage_Vorschau(Ausgewaehltes_PSI_Detail)

    End Sub
    Private Sub Detail_107011_Vorschau()

        ' Backslashes become the platform separator, so the path to Bild_107011.png under the
        ' application folder also resolves where the separator is a slash. Image.FromFile throws
        ' if the file is absent, and nothing here catches that.
        PictureBox_Vorschau.Image = (System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_107011.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar)))

    End Sub
    Private Sub Detail_107011_Abmessungen()

        ' CSng throws on empty or non-numeric text and parses with the current culture. Values
        ' also pass through Single precision before widening to Double, so 0.3 arrives as about
        ' 0.30000001.
        Dim d_1 As Double = CSng(Dicke_Material_1.Text)
        Dim d_2 As Double = CSng(Dicke_Material_2.Text)
        Dim d_3 As Double = CSng(Dicke_Material_3.Text)
        Dim d_4 As Double = CSng(Dicke_Material_4.Text)
        Dim d_5 As Double = CSng(Dicke_Material_5.Text)
        Dim d_6 As Double = CSng(Dicke_Material_6.Text)

        ' These sizes are fixed, not read from the form: underhang 0.07, inner plasterboard 0.02
        ' and the adjoining masonry stub 0.2.
        Dim Unterhang As Double = 7 / 100
        Dim Gipskarton_innen As Double = 2 / 100
        Dim Anstehendemauerwerk As Double = 20 / 100

        Dim Dicke_Zwischensparrendämmung As Double

        ' The insulation depth D is three times the sum of layers 1 to 3, but never less than 1.
        ' Example: 0.01 + 0.3 + 0.015 = 0.325, times 3 is 0.975, so 1 is used; with layer 2 at 0.6
        ' the sum is 0.625 and D is 1.875.
        If (d_1 + d_2 + d_3) * 3 > 1 Then
            Dicke_Zwischensparrendämmung = (d_1 + d_2 + d_3) * 3
        Else
            Dicke_Zwischensparrendämmung = 1
        End If

        'Anzahl Punkte
        ReDim Punkt(300)
        ' Both arrays are redimensioned without Preserve, so points and lengths from any earlier
        ' detail are discarded. Punkt spans 0 to 300, and Wirkungslaenge uses indices 1 and 2.
        ReDim Wirkungslaenge(2)
        '1
        Punkt(10) = New CyMath.Vector2(0, 0)
        ' Punkt(10) is the origin. With H = d_4 + d_5 + d_6, area 1 spans x from 0 to d_1 and y
        ' from -D to 0.
        Punkt(11) = New CyMath.Vector2(0 + 0, 0 - Dicke_Zwischensparrendämmung)
        Punkt(12) = New CyMath.Vector2(0 + d_1, 0 - Dicke_Zwischensparrendämmung)
        Punkt(13) = New CyMath.Vector2(0 + d_1, 0)
        '2
        Punkt(20) = New CyMath.Vector2(0 + d_1, 0 + d_4 + d_5 + d_6)
        Punkt(21) = New CyMath.Vector2(0 + d_1, 0 - Dicke_Zwischensparrendämmung)
        Punkt(22) = New CyMath.Vector2(0 + d_1 + d_2, 0 - Dicke_Zwischensparrendämmung)
        ' Points 23 and 40 reach 0.2 above H. Points 24 and 25 mark the inner side of that masonry
        ' stub, and their coordinates later place the title and the dimension chains.
        Punkt(23) = New CyMath.Vector2(0 + d_1 + d_2, 0 + d_4 + d_5 + d_6 + Anstehendemauerwerk)
        Punkt(24) = New CyMath.Vector2(0 + d_1 + d_2 - Anstehendemauerwerk, 0 + d_4 + d_5 + d_6 + Anstehendemauerwerk)
        Punkt(25) = New CyMath.Vector2(0 + d_1 + d_2 - Anstehendemauerwerk, 0 + d_4 + d_5 + d_6)
        '4

        Punkt(40) = New CyMath.Vector2(0 + d_1 + d_2, 0 + d_4 + d_5 + d_6 + Anstehendemauerwerk)
        ' Area 4 is layer 3, lying right of layer 2 from x = d_1 + d_2 to d_1 + d_2 + d_3, and of
        ' the same height.
        Punkt(41) = New CyMath.Vector2(0 + d_1 + d_2, 0 - Dicke_Zwischensparrendämmung)
        Punkt(42) = New CyMath.Vector2(0 + d_1 + d_2 + d_3, 0 - Dicke_Zwischensparrendämmung)
        Punkt(43) = New CyMath.Vector2(0 + d_1 + d_2 + d_3, 0 + d_4 + d_5 + d_6 + Anstehendemauerwerk)
        '5

        Punkt(50) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen, 0 + d_4 + d_5 + d_6)
        ' Areas 5 to 9 fill the band from y = d_4 + d_5 to H, going leftward: plasterboard 0.02
        ' wide, the 0.07 underhang, a middle span, a 0.07 strip, and a 0.2 strip at x = -D.
        ' Example with D = 1 and d_1 = 0.01: area 7 runs from x = -0.73 to -0.08.
        Punkt(51) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen, 0 + d_4 + d_5)
        Punkt(52) = New CyMath.Vector2(0 + d_1, 0 + d_4 + d_5)
        Punkt(53) = New CyMath.Vector2(0 + d_1, 0 + d_4 + d_5 + d_6)
        '6

        Punkt(60) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen - Unterhang, 0 + d_4 + d_5 + d_6)
        Punkt(61) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen - Unterhang, 0 + d_4 + d_5)
        Punkt(62) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen, 0 + d_4 + d_5)
        Punkt(63) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen, 0 + d_4 + d_5 + d_6)
        '7

        Punkt(70) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2 + Unterhang, 0 + d_4 + d_5 + d_6)
        Punkt(71) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2 + Unterhang, 0 + d_4 + d_5)
        Punkt(72) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen - Unterhang, 0 + d_4 + d_5)
        Punkt(73) = New CyMath.Vector2(0 + d_1 - Gipskarton_innen - Unterhang, 0 + d_4 + d_5 + d_6)
        '8
        Punkt(80) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2, 0 + d_4 + d_5 + d_6)
        Punkt(81) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2, 0 + d_4 + d_5)
        Punkt(82) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2 + Unterhang, 0 + d_4 + d_5)
        Punkt(83) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2 + Unterhang, 0 + d_4 + d_5 + d_6)
        '9
        Punkt(90) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung, 0 + d_4 + d_5 + d_6)
        Punkt(91) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung, 0 + d_4 + d_5)
        Punkt(92) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2, 0 + d_4 + d_5)
        Punkt(93) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung + 0.2, 0 + d_4 + d_5 + d_6)
        '10
        Punkt(100) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung, 0 + d_4 + d_5)
        ' Area 10 covers the band from d_4 to d_4 + d_5, and area 11 the band from 0 to d_4, both
        ' across the full width from -D to d_1.
        Punkt(101) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung, 0 + d_4)
        Punkt(102) = New CyMath.Vector2(0 + d_1, 0 + d_4)
        Punkt(103) = New CyMath.Vector2(0 + d_1, 0 + d_4 + d_5)
        '11

        Punkt(110) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung, 0 + d_4)
        Punkt(111) = New CyMath.Vector2(0 - Dicke_Zwischensparrendämmung, 0)
        Punkt(112) = New CyMath.Vector2(0 + d_1, 0)
        Punkt(113) = New CyMath.Vector2(0 + d_1, 0 + d_4)

        '13Masskettenführung

        Punkt(200) = New CyMath.Vector2(0, 0 - (Dicke_Zwischensparrendämmung / 2))
        ' Section 200-201 crosses layers 1 to 3 horizontally at y = -D/2. Section 202-203 runs
        ' vertically at x = -D/2 over the height H.
        Punkt(201) = New CyMath.Vector2(0 + d_1 + d_2 + d_3, 0 - (Dicke_Zwischensparrendämmung / 2))

        Punkt(202) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2), 0)
        Punkt(203) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2), 0 + d_4 + d_5 + d_6)
        '14 Text
        Punkt(210) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2), 0 - (Dicke_Zwischensparrendämmung / 2))

        ' The title is centred between the left edge (x of Punkt 90) and the right edge (x of
        ' Punkt 43), 0.5 above the stub top. Example with D = 1 and d_1..d_3 = 0.01, 0.3, 0.015: x
        ' = (-1 + 0.325) / 2 = -0.3375.
        Punkt(212) = New CyMath.Vector2((Punkt(90).x + Punkt(43).x) / 2, Punkt(24).y + 0.5)

        ' Chain 220-221 runs vertically along the right edge from -D to H. Chain 222-223 runs
        ' horizontally at the stub top from x = -D to the right edge.
        Punkt(220) = New CyMath.Vector2(Punkt(42).x, Punkt(42).y)
        Punkt(221) = New CyMath.Vector2(Punkt(42).x, Punkt(25).y)
        Punkt(222) = New CyMath.Vector2(Punkt(90).x, Punkt(24).y)
        Punkt(223) = New CyMath.Vector2(Punkt(42).x, Punkt(24).y)

        'Beschriftung
        Punkt(240) = New CyMath.Vector2(Punkt(10).x + d_1 / 2, 0 - (Dicke_Zwischensparrendämmung / 2) - 0.1)
        Punkt(241) = New CyMath.Vector2(Punkt(10).x - 0.2, 0 - (Dicke_Zwischensparrendämmung / 2) - 0.1)

        Punkt(242) = New CyMath.Vector2(Punkt(10).x + d_1 + d_2 / 2, 0 - (Dicke_Zwischensparrendämmung / 2) - 0.18)
        Punkt(243) = New CyMath.Vector2(Punkt(10).x - 0.2, 0 - (Dicke_Zwischensparrendämmung / 2) - 0.18)

        Punkt(244) = New CyMath.Vector2(Punkt(10).x + d_1 + d_2 + d_3 / 2, 0 - (Dicke_Zwischensparrendämmung / 2) - 0.26)
        Punkt(245) = New CyMath.Vector2(Punkt(10).x - 0.2, 0 - (Dicke_Zwischensparrendämmung / 2) - 0.26)

        Punkt(246) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2) + 0.1, 0 + d_4 / 2)
        Punkt(247) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2) + 0.1, 0 - 0.2)

        Punkt(248) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2) + 0.18, 0 + d_4 + d_5 / 2)
        Punkt(249) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2) + 0.18, 0 - 0.2)

        Punkt(250) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2) + 0.26, 0 + d_4 + d_5 + d_6 / 2)
        Punkt(251) = New CyMath.Vector2(0 - (Dicke_Zwischensparrendämmung / 2) + 0.26, 0 - 0.2)


        'Längen festeln
        Wirkungslaenge(1) = Dicke_Zwischensparrendämmung + d_4 + d_5 + d_6

        ' Each section length adds D to a layer sum: Wirkungslaenge(1) is D + H. With D = 1 and
        ' d_1..d_3 = 0.01, 0.3, 0.015, Wirkungslaenge(2) is 1.325.
        Wirkungslaenge(2) = Dicke_Zwischensparrendämmung + d_1 + d_2 + d_3


    End Sub

#End Region

End Class
