' Builds a two-dimensional thermal bridge model in the active view from the settings on this form,
' and prepares the form for one detail variant. The methods form a chain. A Setzen method sets the
' calculation mode, the material selectors and the thickness ranges, then shows a preview. An
' Abmessungen method turns the entered thicknesses into the shared Punkt coordinate array and the
' Wirkungslaenge lengths. A Bauen method reads those arrays to create heat areas, boundaries,
' U-value sections, dimension chains, labels and flags. Abmessungen reallocates both arrays, so it
' has to run before any drawing code reads a point index.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Detailvariablen festlegen----------------------------------------------------------------------------------------------------------------------

    'Randbedingungen-Variablen festlegen------------------------------------------------------------------------------------------------------------
    'RB Aussen_1

    'RB Innen_2

    'RB Unbeheizt_2

    'RB Unbeheizt_3

    'Abmessungen-Variablen festlegen----------------------------------------------------------------------------------------------------------------

#Region "Bauen der Detailvarianten"

#Region "101.014"
    ''' <summary>
    ''' Reads the calculation mode, fills the coordinates, opens a new PsiTherm view and adds every
    ''' region, boundary and annotation in turn, then activates the view and closes the form. Any
    ''' exception is only shown in a message box. The form then stays open, and whatever was already
    ''' added to the new view stays in place.
    ''' </summary>
    Private Sub Detail_1010141_Bauen()
        Try

            'Detailvariablen festlegen--------------------------------------------------------------------------------------------------------------------
            'Berechnungsart
            Dim Berechnungsart As Integer
            ' The item data stored with the selected entry decides the mode, not the list
            ' position. Later, 0 or 1 selects the AWG calculation with dimension chains and 2
            ' selects ThermComplete. Any other value leaves the view's calculation type as it was
            ' created.
            Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            'Abmessungen--------------------------------------------------------------------------------------------------------------------------------
            Call Detail_1010141_Abmessungen()

            Dim app As IView = CyCore.Application.ActiveView
            Dim ThermHeatDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(app, 20.0)
            ' If no detail view can be created, the method returns without a message and the form
            ' stays open.
            If ThermHeatDetail Is Nothing Then Exit Sub

            'Detailvariablen eingeben--------------------------------------------------------------------------------------------------------------------
            'Materialien
            Dim Material_Stahlbeton_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' The selector index, not the variable name, decides each region's material, and
            ' several variables here read the same selector.
            Dim Material_Estrich_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Daemmung_3 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Putz_4 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Stahlbeton_5 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_Daemmung_6 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_Mauerwerk_7 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_Daemmung_8 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_Erdreich_9 As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Material_Beton_10 As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Material_Beton_11 As IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim Material_Erdreich_12 As IAECMaterial = Auswahl_Material(10).AecMaterial
            ' The two air materials come from the second selector collection, indices 0 and 1, not
            ' from Auswahl_Material.
            Dim Material_Luft_13 As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_Luft_14 As IAECMaterial = Auswahl_Material_unsichtbar(1).AecMaterial

            'Detail zeichnen--------------------------------------------------------------------------------------------------------------------

            'Heatarea
            Dim Poly21 As New Poly2
            ' Each heat area is a closed outline built from Punkt indices, listed in order around
            ' its edge. Every index must have been set by the Abmessungen call above.
            Poly21.AddPoint(Punkt(5))
            Poly21.AddPoint(Punkt(6))
            Poly21.AddPoint(Punkt(9))
            Poly21.AddPoint(Punkt(3))
            Call ThermHeatDetail.CreateHeatArea(Poly21, Material_Stahlbeton_1)

            Dim Poly22 As New Poly2
            Poly22.AddPoint(Punkt(1))
            Poly22.AddPoint(Punkt(2))
            Poly22.AddPoint(Punkt(8))
            Poly22.AddPoint(Punkt(5))
            ' The third argument is left empty so its default applies, while the fourth sets a
            ' coarse mesh for this area.
            Call ThermHeatDetail.CreateHeatArea(Poly22, Material_Estrich_2, , eMeshDensity.Low)
            ' Daemmung_einfuegen gets three of the four corners of the area just created (1, 2 and
            ' 5).
            Call Daemmung_einfuegen(ThermHeatDetail, Punkt(1), Punkt(2), Punkt(5))

            Dim Poly23 As New Poly2
            Poly23.AddPoint(Punkt(6))
            Poly23.AddPoint(Punkt(8))
            Poly23.AddPoint(Punkt(4))
            Poly23.AddPoint(Punkt(9))
            Call ThermHeatDetail.CreateHeatArea(Poly23, Material_Daemmung_3)
            Call Daemmung_einfuegen(ThermHeatDetail, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(ThermHeatDetail, Punkt(7), Punkt(10), Punkt(9))

            Dim Poly26 As New Poly2
            Poly26.AddPoint(Punkt(20))
            Poly26.AddPoint(Punkt(21))
            Poly26.AddPoint(Punkt(22))
            Poly26.AddPoint(Punkt(23))
            Call ThermHeatDetail.CreateHeatArea(Poly26, Material_Daemmung_6, , eMeshDensity.Low)

            Dim Poly29 As New Poly2
            Poly29.AddPoint(Punkt(30))
            Poly29.AddPoint(Punkt(31))
            Poly29.AddPoint(Punkt(32))
            Poly29.AddPoint(Punkt(33))
            ' The masonry area gets a fine mesh, while large soil and insulation areas use a
            ' coarse one.
            Call ThermHeatDetail.CreateHeatArea(Poly29, Material_Mauerwerk_7, , eMeshDensity.High)

            Dim Poly210 As New Poly2
            Poly210.AddPoint(Punkt(43))
            Poly210.AddPoint(Punkt(42))
            Poly210.AddPoint(Punkt(45))
            Poly210.AddPoint(Punkt(44))
            Call ThermHeatDetail.CreateHeatArea(Poly210, Material_Daemmung_8)
            Call Daemmung_einfuegen(ThermHeatDetail, Punkt(44), Punkt(43), Punkt(45))

            Dim Poly214 As New Poly2
            Poly214.AddPoint(Punkt(72))
            Poly214.AddPoint(Punkt(89))
            Poly214.AddPoint(Punkt(88))
            Poly214.AddPoint(Punkt(83))
            Call ThermHeatDetail.CreateHeatArea(Poly214, Material_Beton_11)
            Call Daemmung_einfuegen(ThermHeatDetail, Punkt(72), Punkt(89), Punkt(83))

            Dim Poly218 As New Poly2
            Poly218.AddPoint(Punkt(50))
            Poly218.AddPoint(Punkt(51))
            Poly218.AddPoint(Punkt(52))
            Poly218.AddPoint(Punkt(53))
            Call ThermHeatDetail.CreateHeatArea(Poly218, Material_Erdreich_9, , eMeshDensity.Low)

            Dim Poly219 As New Poly2
            Poly219.AddPoint(Punkt(100))
            Poly219.AddPoint(Punkt(101))
            Poly219.AddPoint(Punkt(102))
            Poly219.AddPoint(Punkt(103))
            Call ThermHeatDetail.CreateHeatArea(Poly219, Material_Stahlbeton_5, , eMeshDensity.High)

            Dim Poly220 As New Poly2
            Poly220.AddPoint(Punkt(140))
            Poly220.AddPoint(Punkt(141))
            Poly220.AddPoint(Punkt(142))
            Poly220.AddPoint(Punkt(143))
            Call ThermHeatDetail.CreateHeatArea(Poly220, Material_Erdreich_9, , eMeshDensity.Low)

            Dim Poly221 As New Poly2
            Poly221.AddPoint(Punkt(130))
            Poly221.AddPoint(Punkt(131))
            Poly221.AddPoint(Punkt(132))
            Poly221.AddPoint(Punkt(133))
            Call ThermHeatDetail.CreateHeatArea(Poly221, Material_Mauerwerk_7)

            Dim Poly222 As New Poly2
            Poly222.AddPoint(Punkt(110))
            Poly222.AddPoint(Punkt(111))
            Poly222.AddPoint(Punkt(112))
            Poly222.AddPoint(Punkt(113))
            Call ThermHeatDetail.CreateHeatArea(Poly222, Material_Luft_13)

            'Randbedingungen----------------------------------------
            Dim Poly11 As New Poly2
            Poly11.AddPoint(Punkt(60))
            Poly11.AddPoint(Punkt(61))
            Poly11.AddPoint(Punkt(56))
            Poly11.AddPoint(Punkt(57))
            Poly11.AddPoint(Punkt(58))
            Poly11.AddPoint(Punkt(59))
            ' The boundary-zone areas below use six-point outlines where a region wraps around a
            ' corner.
            Call ThermHeatDetail.CreateHeatArea(Poly11, Material_Daemmung_6, , eMeshDensity.Low)

            Dim Poly12 As New Poly2
            Poly12.AddPoint(Punkt(62))
            Poly12.AddPoint(Punkt(63))
            Poly12.AddPoint(Punkt(64))
            Poly12.AddPoint(Punkt(65))
            Poly12.AddPoint(Punkt(66))
            Poly12.AddPoint(Punkt(67))
            Call ThermHeatDetail.CreateHeatArea(Poly12, Material_Daemmung_6, , eMeshDensity.Low)

            Dim Poly15 As New Poly2
            Poly15.AddPoint(Punkt(70))
            Poly15.AddPoint(Punkt(71))
            Poly15.AddPoint(Punkt(75))
            Poly15.AddPoint(Punkt(74))
            Call ThermHeatDetail.CreateHeatArea(Poly15, Material_Luft_14, , eMeshDensity.High)

            Dim Poly16 As New Poly2
            Poly16.AddPoint(Punkt(72))
            Poly16.AddPoint(Punkt(73))
            Poly16.AddPoint(Punkt(77))
            Poly16.AddPoint(Punkt(76))
            Call ThermHeatDetail.CreateHeatArea(Poly16, Material_Beton_10, , eMeshDensity.High)

            Dim Poly17 As New Poly2
            Poly17.AddPoint(Punkt(80))
            Poly17.AddPoint(Punkt(81))
            Poly17.AddPoint(Punkt(84))
            Poly17.AddPoint(Punkt(85))
            Poly17.AddPoint(Punkt(86))
            Poly17.AddPoint(Punkt(87))
            Call ThermHeatDetail.CreateHeatArea(Poly17, Material_Erdreich_9, , eMeshDensity.Low)

            Dim Poly18 As New Poly2
            Poly18.AddPoint(Punkt(90))
            Poly18.AddPoint(Punkt(91))
            Poly18.AddPoint(Punkt(82))
            Poly18.AddPoint(Punkt(83))
            Poly18.AddPoint(Punkt(88))
            Poly18.AddPoint(Punkt(89))
            Call ThermHeatDetail.CreateHeatArea(Poly18, Material_Erdreich_9, , eMeshDensity.Low)

            Dim Poly110 As New Poly2
            Poly110.AddPoint(Punkt(95))
            Poly110.AddPoint(Punkt(96))
            Poly110.AddPoint(Punkt(97))
            Poly110.AddPoint(Punkt(98))
            ' This area passes True as the fifth argument and leaves the third and fourth at their
            ' defaults.
            Call ThermHeatDetail.CreateHeatArea(Poly110, Material_Erdreich_12, , , True)

            'U-Wert-Länge----------------------
            Dim Poly111 As New Poly2
            Poly111.AddPoint(Punkt(150))
            Poly111.AddPoint(Punkt(151))
            Poly111.AddPoint(Punkt(152))
            Poly111.AddPoint(Punkt(153))
            ' This is the only area that uses selector 0's material and passes True as the third
            ' argument, with a fine mesh.
            Call ThermHeatDetail.CreateHeatArea(Poly111, Auswahl_Material(0).AecMaterial, True, eMeshDensity.High)

            Dim Poly112 As New Poly2
            Poly112.AddPoint(Punkt(82))
            Poly112.AddPoint(Punkt(91))
            Poly112.AddPoint(Punkt(90))
            Poly112.AddPoint(Punkt(85))
            Poly112.AddPoint(Punkt(84))
            Poly112.AddPoint(Punkt(52))
            ' The outside boundary follows the six-point polyline 82, 91, 90, 85, 84, 52. Its
            ' colour, label and the temperature and surface-resistance pairs come from the
            ' RB_Aussen_1 settings.
            Call ThermHeatDetail.CreateHeatBoundary(BoundaryType.outside, Poly112, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Poly113 As New Poly2
            Poly113.AddPoint(Punkt(23))
            Poly113.AddPoint(Punkt(1))
            ' The two inside boundary segments, 23 to 1 and 1 to 3, meet at point 1 and use the
            ' same RB_Innen_2 values.
            Call ThermHeatDetail.CreateHeatBoundary(BoundaryType.inside, Poly113, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Poly114 As New Poly2
            Poly114.AddPoint(Punkt(1))
            Poly114.AddPoint(Punkt(3))
            Call ThermHeatDetail.CreateHeatBoundary(BoundaryType.inside, Poly114, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Poly115 As New Poly2
            Poly115.AddPoint(Punkt(103))
            Poly115.AddPoint(Punkt(60))
            ' The unheated boundaries use two settings groups: segment 103 to 60 takes
            ' RB_Unbeheizt_3, and the polyline starting at 60 takes RB_Unbeheizt_2.
            Call ThermHeatDetail.CreateHeatBoundary(BoundaryType.Unbeheizt, Poly115, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

            Dim Poly116 As New Poly2
            Poly116.AddPoint(Punkt(60))
            Poly116.AddPoint(Punkt(59))
            Poly116.AddPoint(Punkt(58))
            Poly116.AddPoint(Punkt(65))
            Poly116.AddPoint(Punkt(64))
            Poly116.AddPoint(Punkt(63))
            Call ThermHeatDetail.CreateHeatBoundary(BoundaryType.Unbeheizt, Poly116, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

            'U-Wertlänge eintragen
            Call ThermHeatDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            ' Like U1 above, each section spans two points and takes its length from
            ' Wirkungslaenge, which Abmessungen fills. Only the last argument differs: 1.0 for U1
            ' and 0.6 for U2.
            Call ThermHeatDetail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 0.6)

            'Berechnung--------------------------------------------------------------------------------------------------------------------------------
            Select Case Berechnungsart
                Case 0, 1
                    ' Modes 0 and 1 share the AWG calculation and differ only in their item data.
                    ThermHeatDetail.CalculationType = eCalculationType.AWG
                Case 2
                    ' Mode 2 gets the complete calculation and no dimension chains.
                    ThermHeatDetail.CalculationType = eCalculationType.ThermComplete
            End Select

            'Maßkette einfügen ------------------------------------------------------------------------------------------------------------------------------------
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then
                ' Dimension chains are added only for modes 0 and 1, each offset by -0.3 from its
                ' two end points.
                Call Masskette_einfuegen(ThermHeatDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                Call Masskette_einfuegen(ThermHeatDetail, Punkt(222), Punkt(223), -0.3, "AG")
            End If

            'Bezeichnungen einfügen--------------------------------------------------------------------------------------------------------------------------------
            Call Text_einfuegen(ThermHeatDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Centre)
            ' Label texts come from the project resources and are centred on their points.
            Call Text_einfuegen(ThermHeatDetail, Punkt(211), My.Resources.Text_Unbeheizt, HAlignment.Centre)
            Call Text_einfuegen(ThermHeatDetail, Punkt(212), My.Resources.Name_Auswahl_101_014_unbeheizt, HAlignment.Centre)

            'Fahnen einfügen----------------------------------------------------------------------------------------------------------------------------------------
            If Beschriftung = True Then
                ' Flags are added only when Beschriftung is True. Each uses a consecutive pair of
                ' points from 240 to 259, a number and a code: SN for the first three, WO for the
                ' rest.
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(240), Punkt(241), "1", "SN")
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(242), Punkt(243), "2", "SN")
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(244), Punkt(245), "3", "SN")

                Call Fahne_einfuegen(ThermHeatDetail, Punkt(246), Punkt(247), "4", "WO")

                Call Fahne_einfuegen(ThermHeatDetail, Punkt(248), Punkt(249), "5", "WO")
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(250), Punkt(251), "6", "WO")
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(252), Punkt(253), "7", "WO")

                Call Fahne_einfuegen(ThermHeatDetail, Punkt(254), Punkt(255), "10", "WO")
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(256), Punkt(257), "8", "WO")
                Call Fahne_einfuegen(ThermHeatDetail, Punkt(258), Punkt(259), "9", "WO")
            End If

            ' After fitting the drawing to the window, activating the parent view makes the new
            ' detail the current child window before the form closes.
            ThermHeatDetail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(ThermHeatDetail.ParentView)

            'Form schließen------------------------------------------------------------------------------------------------------------------------------------------
            Me.Close()

        Catch ex As Exception
            ' The error text is the only feedback. Close is skipped, so the user can change inputs
            ' and try again.
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

#Region "102.001"
    ''' <summary>
    ''' Sets up the form for detail 102.001: calculation-mode options, six material selectors with
    ''' starting materials, thickness ranges and the preview image. It builds no geometry itself.
    ''' </summary>
    Private Sub Detail_102001_Setzen()

        Dim Anzahl_Material As Integer
        ' The array holds indices 0 to 10. Only 1 to 6 are filled to match the six selectors, and
        ' index 0 stays Nothing.
        Dim Materialnummern(10) As IAECMaterial

        'Berechnungsart festlegen
        Call Berechungsart_Setzen(2, False, False, False, True, False, False)

        'Materialauswahl und -dicke festlegen
        Anzahl_Material = 6
        ' Selectors and thickness fields for six materials are enabled first, so the loop below
        ' initialises only fields that are active.
        Call Materialauswahl_aktivieren(Anzahl_Material)
        Call Materialdicke_aktivieren(Anzahl_Material)

        ' Materials are looked up by name constants. The same insulation constant is used for
        ' materials 2 and 4, so both selectors start with the same material.
        Materialnummern(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Materialnummern(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialnummern(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Materialnummern(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialnummern(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Materialnummern(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        For i = 1 To Anzahl_Material Step 1
            ' Selector i receives Materialnummern(i), so selector 1 starts with screed and
            ' selector 6 with plaster.
            Auswahl_Material(i).InitMaterialSelector(Materialnummern(i))
        Next

        'Dicke von Material 1
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' In every call the first value lies between the second and third. For example, 0.05 lies
        ' within 0.03 to 0.2, and 0.3 within 0.175 to 0.6.
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.18, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_5_setzen(0.3, 0.175, 0.6)
        Call Materialdicke_6_setzen(0.015, 0.005, 0.05)

        'Vorschau zeichnen
        Call Vorlage_Vorschau(102001)

    End Sub

    ''' <summary>
    ''' The path is written with backslashes and then converted to the platform separator.
    ''' Image.FromFile throws if the file is missing, and nothing here catches that.
    ''' </summary>
    Private Sub Detail_102001_Vorschau()
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_102001.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    ''' <summary>
    ''' Reads the six thickness fields and derives the influence range. It then reallocates Punkt
    ''' and Wirkungslaenge and sets every coordinate, with Punkt(1) as the origin. Layers 1 to 4
    ''' stack downward in negative y, layers 5 and 6 extend into negative x, and the model reaches
    ''' Einflussbereich in positive x and y.
    ''' </summary>
    Private Sub Detail_102001_Abmessungen()
        'Detailvariablen festlegen-------------------------------------------------------------------------------------------------------------
        'Materialdicke 
        Dim Dicke_1 As Double = CSng(Dicke_Material_1.Text)
        ' CSng parses with the current culture and throws InvalidCastException on text that is not
        ' a number. The value passes through Single before widening to Double, so a typed 0.05
        ' carries single-precision rounding into every coordinate.
        Dim Dicke_2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_3 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_4 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_5 As Double = CSng(Dicke_Material_5.Text)
        Dim Dicke_6 As Double = CSng(Dicke_Material_6.Text)

        'Detailund Einflussbereich
        Dim Einflussbereich As Double
        ' Einflussbereich is the larger of 3 × (Dicke_5 + Dicke_6) and 1. With the defaults, 3 ×
        ' (0.3 + 0.015) = 0.945, so it becomes 1. With 0.6 and 0.05 it becomes 1.95.
        If (Dicke_5 + Dicke_6) * 3 > 1 Then
            Einflussbereich = (Dicke_5 + Dicke_6) * 3
        Else
            Einflussbereich = 1
        End If

        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        'Koordinaten festlegen---
        ReDim Punkt(200)
        ' ReDim without Preserve discards all earlier points. Punkt gets indices 0 to 200 and
        ' Wirkungslaenge 0 to 2, and index 0 of each stays unused.
        ReDim Wirkungslaenge(2)

        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        'Punkte ausrechnen

        'Aussenwand
        Punkt(1) = New Vector2(0.0, 0.0)
        ' Layers 1 and 2 reach down to y = -(Dicke_1 + Dicke_2). With the default thicknesses,
        ' Punkt(2) is (0, -0.1) and Punkt(4) is (1, -0.1).
        Punkt(2) = New Vector2(0.0, (0 - Dicke_1 - Dicke_2))
        Punkt(3) = New Vector2((Einflussbereich), 0.0)
        Punkt(4) = New Vector2((Einflussbereich), (0 - Dicke_1 - Dicke_2))
        ' Points 5 to 10 sit at a fixed x of 0.02, whatever the thicknesses. Points 7 and 10 lie
        ' at mid-depth of layer 2, for example y = -0.075 with the defaults.
        Punkt(5) = New Vector2((0.02), 0.0)
        Punkt(6) = New Vector2((0.02), (0 - Dicke_1))
        Punkt(7) = New Vector2((0.02), 0 - Dicke_1 - (Dicke_2 / 2))
        Punkt(8) = New Vector2((0.02), (0 - Dicke_1 - Dicke_2))
        Punkt(9) = New Vector2((Einflussbereich), 0 - Dicke_1)
        Punkt(10) = New Vector2((Einflussbereich), 0 - Dicke_1 - (Dicke_2 / 2))

        'Boden
        Punkt(20) = Punkt(2)
        ' Layer 5 runs from x = 0 to -Dicke_5, and layer 6 continues to -(Dicke_5 + Dicke_6). Both
        ' extend up to y = Einflussbereich, giving x = -0.3 and -0.315 with the defaults.
        Punkt(21) = New Vector2((0 - Dicke_5), (0 - Dicke_1 - Dicke_2))
        Punkt(22) = New Vector2((0 - Dicke_5), (Einflussbereich))
        Punkt(23) = New Vector2((0), (Einflussbereich))
        ' Copying earlier entries makes neighbouring outlines use identical coordinates at their
        ' shared corners.
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2((0 - Dicke_5 - Dicke_6), 0 - Dicke_1 - Dicke_2)
        Punkt(32) = New Vector2((0 - Dicke_5 - Dicke_6), Einflussbereich)
        Punkt(33) = Punkt(22)

        'Decke
        Punkt(50) = Punkt(4)
        ' Points 51 and 52 lie at x = Dicke_4 - Dicke_5, so -0.25 with the defaults. Layer 3
        ' reaches down to y = -0.28, and layer 4 to -0.33 at points 62 and 63.
        Punkt(51) = New Vector2((0 - Dicke_5 + Dicke_4), (0 - Dicke_1 - Dicke_2))
        Punkt(52) = New Vector2((0 - Dicke_5 + Dicke_4), (0 - Dicke_1 - Dicke_2 - Dicke_3))
        Punkt(53) = New Vector2(Einflussbereich, (0 - Dicke_1 - Dicke_2 - Dicke_3))
        Punkt(60) = Punkt(53)
        Punkt(61) = Punkt(52)
        Punkt(62) = New Vector2((0 - Dicke_5 + Dicke_4), (0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4))
        Punkt(63) = New Vector2(Einflussbereich, (0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4))
        Punkt(70) = Punkt(51)
        Punkt(71) = Punkt(21)
        ' Punkt(72) is the bottom corner under the inner face of layer 5, at (-0.3, -0.33) with
        ' the defaults.
        Punkt(72) = New Vector2((0 - Dicke_5), (0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4))
        Punkt(73) = Punkt(62)

        'Beschriftung 
        Punkt(100) = New Vector2(0, (Einflussbereich / 2))
        ' Points 100 to 103 mark half the influence range: on the inner wall face, the outer wall
        ' face, the top line and the bottom edge of layer 4.
        Punkt(101) = New Vector2((0 - Dicke_5 - Dicke_6), (Einflussbereich / 2))
        Punkt(102) = New Vector2((Einflussbereich / 2), 0)
        Punkt(103) = New Vector2((Einflussbereich / 2), (0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4))
        Punkt(110) = New Vector2((Einflussbereich / 2), (Einflussbereich / 2))
        ' Punkt(111) sits midway between the outer wall face and the right edge, 0.3 above the
        ' top. With the defaults that is ((-0.315 + 1) / 2, 1.3) = (0.3425, 1.3).
        Punkt(111) = New Vector2(((Punkt(32).x + Punkt(3).x) / 2), (Punkt(23).y + 0.3))
        ' Points 120 and 122 come from the same expression, so they always coincide.
        Punkt(120) = New Vector2(Punkt(32).x, Punkt(72).y)
        Punkt(121) = New Vector2(Punkt(32).x, Punkt(22).y)
        Punkt(122) = New Vector2(Punkt(32).x, Punkt(72).y)
        ' Punkt(123) takes the x of Punkt(50), which is Einflussbereich, at the bottom line of
        ' layer 4.
        Punkt(123) = New Vector2(Punkt(50).x, Punkt(72).y)

        'Masskette
        Punkt(140) = New Vector2(((Einflussbereich / 2) + 0.1), (Punkt(3).y - (Dicke_1 / 2)))
        ' Pairs 140/141 to 146/147 step right by 0.08 each, starting 0.1 right of mid-range. Each
        ' runs from mid-depth of layers 1 to 4 up to 0.2 above the top line, since Punkt(3).y is
        ' 0. With the defaults, 140 is (0.6, -0.025) and 141 is (0.6, 0.2).
        Punkt(141) = New Vector2(((Einflussbereich / 2) + 0.1), (Punkt(3).y + 0.2))
        Punkt(142) = New Vector2(((Einflussbereich / 2) + 0.18), (Punkt(3).y - Dicke_1 - (Dicke_2 / 2)))
        Punkt(143) = New Vector2(((Einflussbereich / 2) + 0.18), (Punkt(3).y + 0.2))
        Punkt(144) = New Vector2(((Einflussbereich / 2) + 0.26), (Punkt(3).y - Dicke_1 - Dicke_2 - (Dicke_3 / 2)))
        Punkt(145) = New Vector2(((Einflussbereich / 2) + 0.26), (Punkt(3).y + 0.2))
        Punkt(146) = New Vector2(((Einflussbereich / 2) + 0.34), (Punkt(3).y - Dicke_1 - Dicke_2 - Dicke_3 - (Dicke_4 / 2)))
        Punkt(147) = New Vector2(((Einflussbereich / 2) + 0.34), (Punkt(3).y + 0.2))
        ' Points 148 to 151 form horizontal pairs at heights Einflussbereich / 2 + 0.1 and + 0.18.
        ' Each pair runs from the middle of layer 5 or layer 6 to x = 0.1.
        Punkt(148) = New Vector2((Punkt(1).x - (Dicke_5 / 2)), ((Einflussbereich / 2) + 0.1))
        Punkt(149) = New Vector2((Punkt(1).x + 0.1), ((Einflussbereich / 2) + 0.1))
        Punkt(150) = New Vector2((Punkt(1).x - Dicke_5 - (Dicke_6 / 2)), ((Einflussbereich / 2) + 0.18))
        Punkt(151) = New Vector2((Punkt(1).x + 0.1), ((Einflussbereich / 2) + 0.18))

        'Wirkungslänge
        Wirkungslaenge(1) = Einflussbereich + Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4
        ' With the defaults, Wirkungslaenge(1) = 1 + 0.05 + 0.05 + 0.18 + 0.05 = 1.33 and
        ' Wirkungslaenge(2) = 1 + 0.3 + 0.015 = 1.315, apart from the single-precision rounding.
        Wirkungslaenge(2) = Einflussbereich + Dicke_5 + Dicke_6
    End Sub
#End Region

#End Region

End Class
