' Builds a two-dimensional thermal-bridge model for detail 107001 and prepares the form for detail
' 107002. Detail_107001_Bauen reads the selected calculation type and calls
' Detail_107001_Abmessungen before any Punkt value is read. It then creates a PsiTherm view in the
' active view and fills it from the material selectors and Punkt coordinates: first heat areas,
' then boundary conditions, U-value sections, dimension chains, texts and optional flags.
' Detail_107002_Setzen sets calculation defaults, fills ten material selectors from the material
' database, sets thickness values and ends by calling Vorlage_Vorschau(107002).
' Detail_107002_Vorschau shows that detail's preview image.
#Region "Imports"
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI.Drawing
Imports Microsoft.VisualBasic.Compatibility
#End Region

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Gemeinsam verwendete Variablen"

#End Region

#Region "Detail_107001"
#Region "Bauen"
    Private Sub Detail_107001_Bauen()
        Try
            ' GetItemData returns the integer stored with the selected list entry, not the list
            ' position, so the values 0, 1 and 2 tested further down depend on how the list was
            ' filled.
            Dim intBerechungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex) 'Welche Berechnungsart soll verwendet werden

            ' Must stay before the geometry code, because every Punkt lookup below follows this
            ' call.
            Detail_107001_Abmessungen()

            Dim AktiveAnsicht As IView = CyCore.Application.ActiveView
            ' If no PsiTherm view comes back, the method returns quietly and the form stays open,
            ' since Close is only reached at the end.
            Dim PsiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(AktiveAnsicht, 20)
            If PsiDetail Is Nothing Then
                Return
            End If

            'Material anlegen
            Dim Area As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Daemmung_1 and Daemmung_2 both read selector 2, so the two insulation areas get the
            ' same material; selector 10 is not read in this method.
            Dim Daemmung_1 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Daemmung_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Holz_1 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Holz_2 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Holz_3 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Holz_4 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Putz As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Gipskarton As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Sparren As IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim Material_0 As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' The invisible selectors give the materials used for the AAW and AD areas; AD_unten
            ' and AD_oben both read index 3 and are therefore the same material.
            Dim Wunsch_Temperaturen As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial 'Ein Dummy-Material zur Ausrichtung der Temperaturen
            Dim AAW_unten As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial 'Ein Dummy-Material
            Dim AD_unten As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial 'Ein Dummy-Material
            Dim AD_oben As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial 'Ein Dummy-Material

            ' Each area follows the same pattern: a new Poly2, its corners added in outline order,
            ' then CreateHeatArea with material, a flag, mesh density and a second flag. The
            ' corner order defines the outline, so swapping two points can turn a quadrilateral
            ' into a crossed shape.
            Dim Poly As Poly2 = New Poly2
            Poly.AddPoint(Punkt(5))
            Poly.AddPoint(Punkt(6))
            Poly.AddPoint(Punkt(9))
            Poly.AddPoint(Punkt(3))
            PsiDetail.CreateHeatArea(Poly, Area, False, PsiTherm.eMeshDensity.Dense, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(1))
            Poly.AddPoint(Punkt(2))
            Poly.AddPoint(Punkt(8))
            Poly.AddPoint(Punkt(5))
            PsiDetail.CreateHeatArea(Poly, Daemmung_1, False, PsiTherm.eMeshDensity.Standard, False)
            ' Daemmung_einfuegen receives corner points of the area just created; it is called
            ' with three or four points depending on the area.
            Daemmung_einfuegen(PsiDetail, Punkt(1), Punkt(2), Punkt(5))

            Poly = New Poly2
            Poly.AddPoint(Punkt(6))
            Poly.AddPoint(Punkt(8))
            Poly.AddPoint(Punkt(4))
            Poly.AddPoint(Punkt(9))
            PsiDetail.CreateHeatArea(Poly, Daemmung_2, False, PsiTherm.eMeshDensity.Dense, False)
            Daemmung_einfuegen(PsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(PsiDetail, Punkt(7), Punkt(10), Punkt(9))

            Poly = New Poly2
            Poly.AddPoint(Punkt(20))
            Poly.AddPoint(Punkt(21))
            Poly.AddPoint(Punkt(22))
            Poly.AddPoint(Punkt(23))
            PsiDetail.CreateHeatArea(Poly, Holz_1, False, PsiTherm.eMeshDensity.Dense, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(30))
            Poly.AddPoint(Punkt(31))
            Poly.AddPoint(Punkt(32))
            Poly.AddPoint(Punkt(33))
            PsiDetail.CreateHeatArea(Poly, AAW_unten, False, PsiTherm.eMeshDensity.Standard, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(35))
            Poly.AddPoint(Punkt(36))
            Poly.AddPoint(Punkt(37))
            Poly.AddPoint(Punkt(38))
            PsiDetail.CreateHeatArea(Poly, AD_oben, False, PsiTherm.eMeshDensity.Standard, False)
            Daemmung_einfuegen(PsiDetail, Punkt(35), Punkt(36), Punkt(37))

            Poly = New Poly2
            Poly.AddPoint(Punkt(43))
            Poly.AddPoint(Punkt(44))
            Poly.AddPoint(Punkt(45))
            Poly.AddPoint(Punkt(46))
            Poly.AddPoint(Punkt(47))
            ' The five-point rafter outline gets the finest mesh, VeryDense, as do the nine-point
            ' area below and the area built from points 160 to 163.
            PsiDetail.CreateHeatArea(Poly, Sparren, False, PsiTherm.eMeshDensity.VeryDense, False)
            Daemmung_einfuegen(PsiDetail, Punkt(43), Punkt(45), Punkt(47), Punkt(46))

            Poly = New Poly2
            Poly.AddPoint(Punkt(40))
            Poly.AddPoint(Punkt(42))
            Poly.AddPoint(Punkt(54))
            Poly.AddPoint(Punkt(48))
            Poly.AddPoint(Punkt(49))
            Poly.AddPoint(Punkt(50))
            Poly.AddPoint(Punkt(51))
            Poly.AddPoint(Punkt(52))
            Poly.AddPoint(Punkt(53))
            ' The only CreateHeatArea call here whose third argument is True; its outline runs
            ' through nine points and uses selector 0.
            PsiDetail.CreateHeatArea(Poly, Material_0, True, PsiTherm.eMeshDensity.VeryDense, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(55))
            Poly.AddPoint(Punkt(56))
            Poly.AddPoint(Punkt(58))
            Poly.AddPoint(Punkt(57))
            PsiDetail.CreateHeatArea(Poly, Putz, False, PsiTherm.eMeshDensity.Standard, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(45))
            Poly.AddPoint(Punkt(55))
            Poly.AddPoint(Punkt(57))
            Poly.AddPoint(Punkt(44))
            PsiDetail.CreateHeatArea(Poly, Gipskarton, False, PsiTherm.eMeshDensity.Standard, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(70))
            Poly.AddPoint(Punkt(71))
            Poly.AddPoint(Punkt(72))
            Poly.AddPoint(Punkt(73))
            PsiDetail.CreateHeatArea(Poly, Holz_3, False, PsiTherm.eMeshDensity.Dense, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(80))
            Poly.AddPoint(Punkt(81))
            Poly.AddPoint(Punkt(82))
            Poly.AddPoint(Punkt(83))
            PsiDetail.CreateHeatArea(Poly, AD_unten, False, PsiTherm.eMeshDensity.Dense, False)
            Daemmung_einfuegen(PsiDetail, Punkt(80), Punkt(83), Punkt(81), Punkt(82))

            Poly = New Poly2
            Poly.AddPoint(Punkt(85))
            Poly.AddPoint(Punkt(86))
            Poly.AddPoint(Punkt(87))
            Poly.AddPoint(Punkt(88))
            PsiDetail.CreateHeatArea(Poly, AD_unten, False, PsiTherm.eMeshDensity.Dense, False)
            Daemmung_einfuegen(PsiDetail, Punkt(85), Punkt(86), Punkt(88), Punkt(87))

            Poly = New Poly2
            Poly.AddPoint(Punkt(110))
            Poly.AddPoint(Punkt(111))
            Poly.AddPoint(Punkt(112))
            Poly.AddPoint(Punkt(113))
            PsiDetail.CreateHeatArea(Poly, AD_oben, False, PsiTherm.eMeshDensity.Dense, False)
            Daemmung_einfuegen(PsiDetail, Punkt(110), Punkt(113), Punkt(111))

            Poly = New Poly2
            Poly.AddPoint(Punkt(120))
            Poly.AddPoint(Punkt(121))
            Poly.AddPoint(Punkt(122))
            Poly.AddPoint(Punkt(123))
            PsiDetail.CreateHeatArea(Poly, Holz_3, False, PsiTherm.eMeshDensity.Dense, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(130))
            Poly.AddPoint(Punkt(131))
            Poly.AddPoint(Punkt(132))
            Poly.AddPoint(Punkt(133))
            PsiDetail.CreateHeatArea(Poly, Holz_4, False, PsiTherm.eMeshDensity.Standard, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(150))
            Poly.AddPoint(Punkt(151))
            Poly.AddPoint(Punkt(152))
            Poly.AddPoint(Punkt(153))
            PsiDetail.CreateHeatArea(Poly, Holz_2, False, PsiTherm.eMeshDensity.Standard, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(160))
            Poly.AddPoint(Punkt(161))
            Poly.AddPoint(Punkt(162))
            Poly.AddPoint(Punkt(163))
            PsiDetail.CreateHeatArea(Poly, Holz_3, False, PsiTherm.eMeshDensity.VeryDense, False)

            Poly = New Poly2
            Poly.AddPoint(Punkt(170))
            Poly.AddPoint(Punkt(171))
            Poly.AddPoint(Punkt(172))
            Poly.AddPoint(Punkt(173))
            PsiDetail.CreateHeatArea(Poly, Holz_4, False, PsiTherm.eMeshDensity.Standard, False)

            'Temperaturen anlegen
            Poly = New Poly2
            Poly.AddPoint(Punkt(130))
            Poly.AddPoint(Punkt(170))
            ' Boundaries are open polylines, not closed outlines: this outside edge has only two
            ' points, 130 and 170, and the next one runs through six points sharing 130 as its
            ' start.
            PsiDetail.CreateHeatBoundary(BoundaryType.outside, Poly, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(130))
            Poly.AddPoint(Punkt(31))
            Poly.AddPoint(Punkt(87))
            Poly.AddPoint(Punkt(88))
            Poly.AddPoint(Punkt(82))
            Poly.AddPoint(Punkt(46))
            PsiDetail.CreateHeatBoundary(BoundaryType.outside, Poly, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(1))
            Poly.AddPoint(Punkt(58))
            Poly.AddPoint(Punkt(56))
            ' The inside edge through 1, 58 and 56 uses the Innen_1 set; the two polylines that
            ' follow both use the Innen_2 set, so one set of boundary values covers two separate
            ' edges.
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Poly, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(1))
            Poly.AddPoint(Punkt(3))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Poly = New Poly2
            Poly.AddPoint(Punkt(23))
            Poly.AddPoint(Punkt(152))
            Poly.AddPoint(Punkt(151))
            PsiDetail.CreateHeatBoundary(BoundaryType.inside, Poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim StartPunkt As Vector2 = Punkt(200)
            Dim EndPunkt As Vector2 = Punkt(201)
            ' Each U-value section spans a consecutive Punkt pair, 200/201 up to 206/207, with
            ' labels U1 to U4, the matching Wirkungslaenge entry and a final argument of 1.
            PsiDetail.CreateUValueSection(StartPunkt, EndPunkt, "U1", Wirkungslaenge(1), 1)

            StartPunkt = Punkt(202)
            EndPunkt = Punkt(203)
            PsiDetail.CreateUValueSection(StartPunkt, EndPunkt, "U2", Wirkungslaenge(2), 1)

            StartPunkt = Punkt(204)
            EndPunkt = Punkt(205)
            PsiDetail.CreateUValueSection(StartPunkt, EndPunkt, "U3", Wirkungslaenge(3), 1)

            StartPunkt = Punkt(206)
            EndPunkt = Punkt(207)
            PsiDetail.CreateUValueSection(StartPunkt, EndPunkt, "U4", Wirkungslaenge(4), 1)

            ' A type of 0 or 1 selects plain two-dimensional heat flow and 2 adds the Fsi
            ' calculation; any other value leaves CalculationType as the view was created.
            Select Case intBerechungsart
                Case 0, 1
                    PsiDetail.CalculationType = PsiTherm.eCalculationType.Two_dim_Heat_flow
                Case 2
                    PsiDetail.CalculationType = PsiTherm.eCalculationType.Two_dim_Heat_flow_with_Fsi
            End Select

            ' Dimension chains are drawn only for types 0 and 1, all with offset -0.3; only the
            ' first and last carry a label, "AAW" and "AD".
            If intBerechungsart = 0 OrElse intBerechungsart = 1 Then
                'Masskette(machen)
                Masskette_einfuegen(PsiDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(PsiDetail, Punkt(222), Punkt(223), -0.3)
                Masskette_einfuegen(PsiDetail, Punkt(224), Punkt(225), -0.3)
                Masskette_einfuegen(PsiDetail, Punkt(226), Punkt(227), -0.3, "AD")
            End If

            'Text(n)
            Text_einfuegen(PsiDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            ' The same heated-room text is placed at both Punkt(210) and Punkt(211); Punkt(212)
            ' gets the detail name.
            Text_einfuegen(PsiDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(PsiDetail, Punkt(212), My.Resources.Name_Auswahl_107_001, HAlignment.Center)

            'Fahnen
            If Beschriftung Then
                ' Flags are added only when Beschriftung is set: nine flags numbered 1 to 9, each
                ' between a consecutive Punkt pair from 240/241 to 256/257, with direction codes
                ' "SN" or "WO".
                Fahne_einfuegen(PsiDetail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(252), Punkt(253), "7", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(254), Punkt(255), "8", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(256), Punkt(257), "9", "SN")
            End If

            'Fertigstellung
            PsiDetail.ZoomAll()
            ' The new view's parent is activated as the MDI child before the form closes, so it
            ' becomes the active window once the wizard is gone.
            CyCore.Application.OnMdiChildActivate(PsiDetail.ParentView)
            Close()
        Catch ex As Exception
            ' Any exception from lookup, geometry or PsiTherm calls ends here: the message and
            ' stack trace are shown and the form stays open, so a half-built view may remain.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub
#End Region
#End Region

#Region "Detail_107002"
#Region "Setzen"
    Private Sub Detail_107002_Setzen()
        Dim SumMaterial As Integer
        ' Declared with upper bound 10, giving eleven slots; index 0 is never filled and the loop
        ' below reads 1 to 10.
        Dim ElPsiMaterial(10) As IAECMaterial

        'Standardeinstellung
        Berechungsart_Setzen(1, True, True, False, False, False, False, 45, 35, 55, 0.8, 0.6, 1.2)
        ' SumMaterial sets how many selectors and thickness fields are activated and the upper
        ' bound of the loop; a value above 10 would read past the end of ElPsiMaterial.
        SumMaterial = 10
        Materialauswahl_aktivieren(SumMaterial)
        Materialdicke_aktivieren(SumMaterial)

        'Materialzuweisungen in die Datenbank erzeugen
        ElPsiMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ElPsiMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        ElPsiMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        ElPsiMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ElPsiMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        ElPsiMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        ElPsiMaterial(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ElPsiMaterial(8) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        ElPsiMaterial(9) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        ElPsiMaterial(10) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        For z As Integer = 1 To SumMaterial
            ' Selectors 1 to 10 are initialised with the material found for the same slot;
            ' selector 0 is left untouched here.
            Auswahl_Material(z).InitMaterialSelector(ElPsiMaterial(z))
        Next

        ' Each thickness call takes three values, and in every call the first lies between the
        ' second and the third, for example 0.05 between 0.03 and 0.15 here and 0.175 between 0.1
        ' and 0.6 for slot 5.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.015, 0.01, 0.03)
        Materialdicke_9_setzen(0.02, 0.01, 0.05)
        Materialdicke_10_setzen(0.2, 0.1, 0.3)
        ' Runs last, after calculation type, materials and thicknesses are set, with the detail
        ' number 107002.
        Vorlage_Vorschau(107002)
    End Sub
#End Region

#Region "Vorschau"

    Private Sub Detail_107002_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if the file is missing and keeps the file open while the image is
        ' in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_107002.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region
#End Region

End Class
