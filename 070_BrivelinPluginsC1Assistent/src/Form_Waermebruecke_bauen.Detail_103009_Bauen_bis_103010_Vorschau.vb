' Builds the thermal-bridge detail 103009 as a PsiTherm view, and prepares the form for detail
' 103010. Detail_103010_Setzen configures the shared form controls for that detail: the
' calculation-type options, how many material selectors and thickness inputs are active, the
' preselected materials and the thickness ranges, and it ends with the template preview.
' Detail_103009_Bauen reads back the chosen calculation type and the Auswahl_Material selectors.
' It turns numbered Punkt coordinates into material areas, heat boundaries, U-value sections,
' dimension chains, texts and optional flags, then activates the new view and closes the form.
' Detail_103010_Vorschau only loads the detail's preview picture into PictureBox_Vorschau.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Variablen"                 'Variablen


#End Region

#Region "103009" '                  'Detail 103009 erzeugen

    ''' <summary>
    ''' Every element below is placed by index into Punkt. Adjoining areas and boundaries reuse the
    ''' same Punkt indices on their common edges, so changing one coordinate moves every element
    ''' that refers to it. The form closes only when the whole build runs through without an
    ''' exception.
    ''' </summary>
    Private Sub Detail_103009_Bauen()       'Detail 103009 erzeugen

        Try
            ' GetItemData returns the item data stored with the selected entry, not its position
            ' in the list. The Select Case blocks further down compare against those stored codes
            ' (0, 1 or 2).
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' This call comes before the first Punkt access. Moving it after the area code would
            ' build the detail from the Punkt values present before it ran.
            Call Detail_103009_Abmessungen()

            Dim ParentView As CyCore.IView = CyCore.Application.ActiveView

            ' The detail view is created inside the currently active view. If creation returns
            ' Nothing, the method leaves at once, nothing is built and the form stays open.
            Dim psiDetailView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ParentView, 20)
            If psiDetailView Is Nothing Then Exit Sub

            ' Slot 1 feeds Flaeche_1. Slot 2 is read into three variables, which are used for
            ' Flaeche_2, Flaeche_3, Flaeche_10 to 12 and Flaeche_17. Slots 3 to 8 feed the
            ' remaining variables. The variable names describe a role in the drawing, but the
            ' material used is whatever the selector holds.
            Dim Material_1_Luft As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material_2_Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_3_Stahlbeton As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_4_Beton As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_5_Dachdaemmung As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_6_Holzbalken As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_7_Gipskarton As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_8_Luftraumdaemmung As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_9_Wandverkleidung As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Material_10_Mauerwerk As IAECMaterial = Auswahl_Material(8).AecMaterial

            ' Corners are added in drawing order. Each Poly2 is then handed to CreateHeatArea
            ' together with its material and a mesh density, which varies between Extreme_Low and
            ' Medium from area to area.
            Dim Flaeche_1 As New Poly2
            Flaeche_1.AddPoint(Punkt(5))
            Flaeche_1.AddPoint(Punkt(6))
            Flaeche_1.AddPoint(Punkt(9))
            Flaeche_1.AddPoint(Punkt(3))
            psiDetailView.CreateHeatArea(Flaeche_1, Material_1_Luft, False, eMeshDensity.Low)

            Dim Flaeche_2 As New Poly2
            Flaeche_2.AddPoint(Punkt(1))
            Flaeche_2.AddPoint(Punkt(2))
            Flaeche_2.AddPoint(Punkt(8))
            Flaeche_2.AddPoint(Punkt(5))
            psiDetailView.CreateHeatArea(Flaeche_2, Material_2_Daemmung, False, eMeshDensity.Extreme_Low)   'Dämmung
            ' Daemmung_einfuegen receives three corner points of the area just created (1, 2 and 5
            ' of Flaeche_2). The same pattern follows Flaeche_10, Flaeche_11 and Flaeche_17.
            Daemmung_einfuegen(psiDetailView, Punkt(1), Punkt(2), Punkt(5))

            Dim Flaeche_3 As New Poly2
            Flaeche_3.AddPoint(Punkt(6))
            Flaeche_3.AddPoint(Punkt(8))
            Flaeche_3.AddPoint(Punkt(4))
            Flaeche_3.AddPoint(Punkt(9))
            psiDetailView.CreateHeatArea(Flaeche_3, Material_3_Stahlbeton, False, eMeshDensity.Low)
            ' Both calls after Flaeche_3 mix its corners 8, 4 and 9 with Punkt(10) and Punkt(7),
            ' which are corners of none of the areas built here.
            Daemmung_einfuegen(psiDetailView, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(psiDetailView, Punkt(7), Punkt(10), Punkt(9))

            Dim Flaeche_4 As New Poly2
            Flaeche_4.AddPoint(Punkt(20))
            Flaeche_4.AddPoint(Punkt(21))
            Flaeche_4.AddPoint(Punkt(22))
            Flaeche_4.AddPoint(Punkt(23))
            psiDetailView.CreateHeatArea(Flaeche_4, Material_6_Holzbalken, False, eMeshDensity.Extreme_Low)

            Dim Flaeche_5 As New Poly2
            Flaeche_5.AddPoint(Punkt(30))
            Flaeche_5.AddPoint(Punkt(31))
            Flaeche_5.AddPoint(Punkt(32))
            Flaeche_5.AddPoint(Punkt(33))
            psiDetailView.CreateHeatArea(Flaeche_5, Material_7_Gipskarton, False, eMeshDensity.Medium)

            Dim Flaeche_6 As New Poly2
            Flaeche_6.AddPoint(Punkt(40))
            Flaeche_6.AddPoint(Punkt(41))
            Flaeche_6.AddPoint(Punkt(42))
            Flaeche_6.AddPoint(Punkt(43))
            psiDetailView.CreateHeatArea(Flaeche_6, Material_8_Luftraumdaemmung, False, eMeshDensity.Extreme_Low)

            Dim Flaeche_7 As New Poly2
            Flaeche_7.AddPoint(Punkt(50))
            Flaeche_7.AddPoint(Punkt(51))
            Flaeche_7.AddPoint(Punkt(52))
            Flaeche_7.AddPoint(Punkt(53))
            Flaeche_7.AddPoint(Punkt(54))
            Flaeche_7.AddPoint(Punkt(55))
            psiDetailView.CreateHeatArea(Flaeche_7, Material_8_Luftraumdaemmung, False, eMeshDensity.Extreme_Low)

            Dim Flaeche_8 As New Poly2
            Flaeche_8.AddPoint(Punkt(60))
            Flaeche_8.AddPoint(Punkt(61))
            Flaeche_8.AddPoint(Punkt(62))
            Flaeche_8.AddPoint(Punkt(63))
            Flaeche_8.AddPoint(Punkt(64))
            Flaeche_8.AddPoint(Punkt(65))
            psiDetailView.CreateHeatArea(Flaeche_8, Material_6_Holzbalken, False, eMeshDensity.Extreme_Low)

            Dim Flaeche_9 As New Poly2
            Flaeche_9.AddPoint(Punkt(70))
            Flaeche_9.AddPoint(Punkt(71))
            Flaeche_9.AddPoint(Punkt(72))
            Flaeche_9.AddPoint(Punkt(73))
            ' Only this area passes the optional fifth argument True to CreateHeatArea. Its
            ' corners 72 and 73 are reused by the outside boundary Grenze_1 and the inside
            ' boundary Grenze_5.
            psiDetailView.CreateHeatArea(Flaeche_9, Material_9_Wandverkleidung, False, eMeshDensity.Low, True)

            Dim Flaeche_10 As New Poly2
            Flaeche_10.AddPoint(Punkt(80))
            Flaeche_10.AddPoint(Punkt(81))
            Flaeche_10.AddPoint(Punkt(82))
            Flaeche_10.AddPoint(Punkt(83))
            psiDetailView.CreateHeatArea(Flaeche_10, Material_4_Beton, False, eMeshDensity.Low)
            Daemmung_einfuegen(psiDetailView, Punkt(80), Punkt(81), Punkt(83))

            Dim Flaeche_11 As New Poly2
            Flaeche_11.AddPoint(Punkt(84))
            Flaeche_11.AddPoint(Punkt(85))
            Flaeche_11.AddPoint(Punkt(86))
            Flaeche_11.AddPoint(Punkt(87))
            psiDetailView.CreateHeatArea(Flaeche_11, Material_4_Beton, False, eMeshDensity.Low)
            Daemmung_einfuegen(psiDetailView, Punkt(84), Punkt(85), Punkt(87))

            ' Flaeche_12 starts on edge 83-82 of Flaeche_10, runs through 88 to 95, which are also
            ' the first eight corners of Flaeche_13, and returns over edge 85-84 of Flaeche_11.
            ' The four areas therefore meet on identical corner points.
            Dim Flaeche_12 As New Poly2
            Flaeche_12.AddPoint(Punkt(83))
            Flaeche_12.AddPoint(Punkt(82))
            Flaeche_12.AddPoint(Punkt(88))
            Flaeche_12.AddPoint(Punkt(89))
            Flaeche_12.AddPoint(Punkt(90))
            Flaeche_12.AddPoint(Punkt(91))
            Flaeche_12.AddPoint(Punkt(92))
            Flaeche_12.AddPoint(Punkt(93))
            Flaeche_12.AddPoint(Punkt(94))
            Flaeche_12.AddPoint(Punkt(95))
            Flaeche_12.AddPoint(Punkt(85))
            Flaeche_12.AddPoint(Punkt(84))
            psiDetailView.CreateHeatArea(Flaeche_12, Material_4_Beton, False, eMeshDensity.Low)

            ' This area continues the shared chain 88 to 95 and closes over 96, 97 and 98.
            ' Punkt(96) is also a point of the outside boundary Grenze_1.
            Dim Flaeche_13 As New Poly2
            Flaeche_13.AddPoint(Punkt(88))
            Flaeche_13.AddPoint(Punkt(89))
            Flaeche_13.AddPoint(Punkt(90))
            Flaeche_13.AddPoint(Punkt(91))
            Flaeche_13.AddPoint(Punkt(92))
            Flaeche_13.AddPoint(Punkt(93))
            Flaeche_13.AddPoint(Punkt(94))
            Flaeche_13.AddPoint(Punkt(95))
            Flaeche_13.AddPoint(Punkt(96))
            Flaeche_13.AddPoint(Punkt(97))
            Flaeche_13.AddPoint(Punkt(98))
            psiDetailView.CreateHeatArea(Flaeche_13, Material_10_Mauerwerk, False, eMeshDensity.Low)

            Dim Flaeche_14 As New Poly2
            Flaeche_14.AddPoint(Punkt(100))
            Flaeche_14.AddPoint(Punkt(101))
            Flaeche_14.AddPoint(Punkt(102))
            Flaeche_14.AddPoint(Punkt(103))
            psiDetailView.CreateHeatArea(Flaeche_14, Material_5_Dachdaemmung, False, eMeshDensity.Medium)

            Dim Flaeche_15 As New Poly2
            Flaeche_15.AddPoint(Punkt(140))
            Flaeche_15.AddPoint(Punkt(141))
            Flaeche_15.AddPoint(Punkt(142))
            Flaeche_15.AddPoint(Punkt(143))
            psiDetailView.CreateHeatArea(Flaeche_15, Material_8_Luftraumdaemmung, False, eMeshDensity.Extreme_Low)

            Dim Flaeche_16 As New Poly2
            Flaeche_16.AddPoint(Punkt(130))
            Flaeche_16.AddPoint(Punkt(131))
            Flaeche_16.AddPoint(Punkt(132))
            Flaeche_16.AddPoint(Punkt(133))
            psiDetailView.CreateHeatArea(Flaeche_16, Material_7_Gipskarton, False, eMeshDensity.Low)

            Dim Flaeche_17 As New Poly2
            Flaeche_17.AddPoint(Punkt(120))
            Flaeche_17.AddPoint(Punkt(121))
            Flaeche_17.AddPoint(Punkt(122))
            Flaeche_17.AddPoint(Punkt(123))
            psiDetailView.CreateHeatArea(Flaeche_17, Material_4_Beton, False, eMeshDensity.Extreme_Low)
            Daemmung_einfuegen(psiDetailView, Punkt(120), Punkt(123), Punkt(121))

            ' Grenze_1 passes through corners of Flaeche_9 (72), Flaeche_13 (96), Flaeche_7 (52)
            ' and Flaeche_6 (42) and uses the RB_Aussen_1 settings. Grenze_2 to Grenze_5 all use
            ' the same RB_Innen_2 settings.
            Dim Grenze_1 As New Poly2
            Grenze_1.AddPoint(Punkt(72))
            Grenze_1.AddPoint(Punkt(96))
            Grenze_1.AddPoint(Punkt(52))
            Grenze_1.AddPoint(Punkt(42))
            psiDetailView.CreateHeatBoundary(BoundaryType.outside, Grenze_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' Grenze_2 and Grenze_3 meet at Punkt(1), the first corner of Flaeche_2, so together
            ' they form an inside edge from 23 through 1 to 3.
            Dim Grenze_2 As New Poly2
            Grenze_2.AddPoint(Punkt(23))
            Grenze_2.AddPoint(Punkt(1))
            psiDetailView.CreateHeatBoundary(BoundaryType.inside, Grenze_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Grenze_3 As New Poly2
            Grenze_3.AddPoint(Punkt(1))
            Grenze_3.AddPoint(Punkt(3))
            psiDetailView.CreateHeatBoundary(BoundaryType.inside, Grenze_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Grenze_4 and Grenze_5 meet at Punkt(60), the first corner of Flaeche_8. Grenze_5
            ' then follows Flaeche_8 backwards through 65 and 64 and ends at corner 73 of
            ' Flaeche_9.
            Dim Grenze_4 As New Poly2
            Grenze_4.AddPoint(Punkt(103))
            Grenze_4.AddPoint(Punkt(60))
            psiDetailView.CreateHeatBoundary(BoundaryType.inside, Grenze_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Grenze_5 As New Poly2
            Grenze_5.AddPoint(Punkt(60))
            Grenze_5.AddPoint(Punkt(65))
            Grenze_5.AddPoint(Punkt(64))
            Grenze_5.AddPoint(Punkt(73))
            psiDetailView.CreateHeatBoundary(BoundaryType.inside, Grenze_5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Two U-value sections, labelled U1 and U2, are each placed between two points. Each
            ' is paired with its own Wirkungslaenge entry, 1 and 2 respectively.
            psiDetailView.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)   'U-Wert

            psiDetailView.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)   'U-Wert

            ' Codes 0 and 1 select PSI and code 2 selects TAU. Any other code leaves
            ' CalculationType at whatever value the new view starts with.
            Select Case Berechnungsart               'Berechnungsart
                Case 0, 1                          'bei Psi und Tau, bei Psi
                    psiDetailView.CalculationType = eCalculationType.PSI
                Case 2                             'bei Tau
                    psiDetailView.CalculationType = eCalculationType.TAU
            End Select

            ' The dimension chains AAW and AW, both given -0.3, are added only for codes 0 and 1,
            ' so a TAU detail (code 2) gets none.
            Select Case Berechnungsart               'Berechnungsart
                Case 0, 1
                    Masskette_einfuegen(psiDetailView, Punkt(220), Punkt(221), -0.3, "AAW")
                    Masskette_einfuegen(psiDetailView, Punkt(222), Punkt(223), -0.3, "AW")
            End Select

            ' Two labels use the same Text_Beheizt resource, at Punkt(210) and Punkt(211).
            ' Punkt(212) carries the detail name from Name_Auswahl_103_009.
            Text_einfuegen(psiDetailView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiDetailView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiDetailView, Punkt(212), My.Resources.Name_Auswahl_103_009, HAlignment.Center)

            ' Flags numbered 1 to 7 are added only when Beschriftung is True. The first three pass
            ' "SN" as the last argument and the other four pass "WO".
            If Beschriftung = True Then                'Wenn die Beschriftung eingefügt werden soll
                Fahne_einfuegen(psiDetailView, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(psiDetailView, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(psiDetailView, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(psiDetailView, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(psiDetailView, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(psiDetailView, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(psiDetailView, Punkt(252), Punkt(253), "7", "WO")
            End If

            ' The zoom runs only after every element exists, so the fit covers the finished
            ' detail. The view's ParentView is then activated and the form closed. An exception
            ' anywhere above skips all three of these steps.
            psiDetailView.ZoomAll()

            CyCore.Application.OnMdiChildActivate(psiDetailView.ParentView)
            Me.Close()

        Catch ex As Exception
            ' The error is shown with its message and stack trace, and the form stays open so the
            ' inputs can be changed. Elements created before the failure are not removed by this
            ' handler.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try

    End Sub

#End Region

#Region "103010" '                  'Detail 103010 erzeugen

    ''' <summary>
    ''' Materialanzahl controls which selectors and thickness inputs are enabled, and how many
    ''' Material entries are handed to InitMaterialSelector. For example, 9 means selectors 1 to 9
    ''' each receive Material(1) to Material(9).
    ''' </summary>
    Private Sub Detail_103010_Setzen()  'Detail 103010 vorbereiten

        ' The array has bounds 0 to 10. Only indices 1 to 9 are filled and read, so 0 and 10 stay
        ' Nothing.
        Dim Material(10) As IAECMaterial

        ' Berechungsart_Setzen receives 1 followed by six False flags, which configures the
        ' calculation-type options offered for this detail.
        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        Dim Materialanzahl As Integer = 9
        Call Materialauswahl_aktivieren(Materialanzahl)       'Materialauswahl aktivieren/deaktivieren
        Call Materialdicke_aktivieren(Materialanzahl)         'Materialdicke aktivieren/deaktivieren

        'Materialien aus der Datenbank holen
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Materials are looked up by the Material_* values. Material_Putz is fetched twice, for
        ' slots 4 and 7, so both selectors start with the same material.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Luftraum)

        'Materialien setzen
        For i As Integer = 1 To Materialanzahl
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' There is one setter per thickness input, each taking three values in meters. The
        ' sequence runs to 9 to match Materialanzahl.
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_3_setzen(0.2, 0.1, 0.3)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_5_setzen(0.175, 0.1, 0.6)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_6_setzen(0.1, 0.05, 0.3)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_7_setzen(0.015, 0.002, 0.05)          'Materialdicke in Meter; min, voreingestellt, max
        ' Inputs 8 and 9 receive 0.0 for all three values.
        Call Materialdicke_8_setzen(0.0, 0.0, 0.0)          'Materialdicke in Meter; min, voreingestellt, max
        Call Materialdicke_9_setzen(0.0, 0.0, 0.0)          'Materialdicke in Meter; min, voreingestellt, max

        ' Vorlage_Vorschau runs last, after every selector and thickness value is set, and takes
        ' the detail number as its only argument.
        Call Vorlage_Vorschau(103010)

    End Sub

    Private Sub Detail_103010_Vorschau()    'Detail 103010 Vorschau

        ' The path is written with backslashes and then converted to the platform's
        ' DirectorySeparatorChar, so the same string also works where the separator is '/'.
        ' Image.FromFile throws if the file is missing, and it keeps the file open while the image
        ' is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103010.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

#End Region

End Class
