' Builds two-dimensional thermal bridge details in a PsiTherm view from the wizard form's inputs.
' For each detail, a Setzen routine fills the material selectors and thickness rows and shows a
' preview. An Abmessungen routine reads the thickness text boxes and writes every corner, label
' and dimension point into the form-level Punkt array, and effect lengths into Wirkungslaenge. A
' Bauen routine turns those points into heat areas, boundaries, a U-value section, texts and
' flags. Bauen calls its dimension routine before reading Punkt, so the point indices written
' there and read there must stay in step.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System
Imports Microsoft.VisualBasic.Compatibility

Imports Torvolio.CyCore
Imports Torvolio.PrilaZo
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports System.Drawing

Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each region below is a four-corner Poly2 taken from Punkt and added with its material and
    ''' mesh density. Each boundary is a two-point polyline with its own colour, text and values.
    ''' </summary>
    Private Sub Detail_104005_Bauen()
        'Stahlbetondecke, Estrich, Wärmedämmung

        'Variablen
        Dim Berechnungsart As Integer
        Dim current_view As CyCore.IView
        Dim psi_detail_element As IPsiDetailElement

        'Material
        Dim M_Estrich As IAECMaterial
        Dim M_Daemmung As IAECMaterial
        Dim M_Stahlbeton As IAECMaterial
        Dim M_Putz As IAECMaterial
        Dim M_Mauerwerk As IAECMaterial
        Dim M_Daemmung_hilf As IAECMaterial
        Dim M_Material_0 As IAECMaterial

        Dim M_Luftschicht As IAECMaterial
        Dim M_Luftschicht_einseitig As IAECMaterial
        Dim M_Unsichtbar_3 As IAECMaterial

        Dim Abschnitt As Poly2
        Dim p1 As Vector2
        Dim p2 As Vector2
        Dim Position As Vector2
        Dim EfU1 As Double
        Dim EfU2 As Double


        Try

            ' Reads the item data of the selected calculation-type entry, not its list index.
            ' Values 0 and 1 lead to a psi calculation with a dimension chain, and 2 leads to an
            ' fRsi calculation.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt or Wirkungslaenge read below, since every polygon,
            ' boundary and label position comes from those arrays.
            Detail_104005_Abmessungen()


            current_view = CyCore.Application.ActiveView  'Aktive Zeichnung
            ' All regions and annotations below are added to the element returned here; the second
            ' argument 20 is passed unchanged.
            psi_detail_element = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(current_view, 20) 'Neuen Detailschnitt erzeugen

            ' If no view could be created, the routine returns without a message and without
            ' closing the form.
            If psi_detail_element Is Nothing Then
                Exit Sub
            End If


            'Material auf der Maske holen
            M_Estrich = Auswahl_Material(1).AecMaterial
            ' Index 2 is the slab insulation, and index 6 is a second insulation material given to
            ' the three wall columns at 50, 60 and 70 below.
            M_Daemmung = Auswahl_Material(2).AecMaterial
            M_Stahlbeton = Auswahl_Material(3).AecMaterial
            M_Putz = Auswahl_Material(4).AecMaterial
            M_Mauerwerk = Auswahl_Material(5).AecMaterial
            M_Daemmung_hilf = Auswahl_Material(6).AecMaterial
            M_Material_0 = Auswahl_Material(0).AecMaterial

            ' Index 2, the one-sided air layer, is the material given to both air regions below.
            M_Luftschicht = Auswahl_Material_unsichtbar(0).AecMaterial
            M_Luftschicht_einseitig = Auswahl_Material_unsichtbar(2).AecMaterial
            M_Unsichtbar_3 = Auswahl_Material_unsichtbar(3).AecMaterial


            'Bereich: Estrich
            Abschnitt = New Poly2
            ' Each region reads four consecutive Punkt indices from a block of ten (1-4, 10-13,
            ' 20-23 and so on).
            Abschnitt.AddPoint(Punkt(1))
            Abschnitt.AddPoint(Punkt(2))
            Abschnitt.AddPoint(Punkt(3))
            Abschnitt.AddPoint(Punkt(4))

            ' Mesh density differs by layer: Fine_2 for insulation and masonry, Medium_0 for
            ' screed, concrete and plaster, and Medium_1 for the air layers.
            psi_detail_element.CreateHeatArea(Abschnitt, M_Estrich, False, PsiTherm.eMeshDensity.Medium_0, False)


            'Bereich: Dämmung
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(10))
            Abschnitt.AddPoint(Punkt(11))
            Abschnitt.AddPoint(Punkt(12))
            Abschnitt.AddPoint(Punkt(13))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Daemmung, False, PsiTherm.eMeshDensity.Fine_2, False)


            'Bereich: Stahlbeton
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(20))
            Abschnitt.AddPoint(Punkt(21))
            Abschnitt.AddPoint(Punkt(22))
            Abschnitt.AddPoint(Punkt(23))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Stahlbeton, False, PsiTherm.eMeshDensity.Medium_0, False)


            'Bereich: Putz
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(30))
            Abschnitt.AddPoint(Punkt(31))
            Abschnitt.AddPoint(Punkt(32))
            Abschnitt.AddPoint(Punkt(33))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Putz, False, PsiTherm.eMeshDensity.Medium_0, False)


            'Bereich: Putz
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(35))
            Abschnitt.AddPoint(Punkt(36))
            Abschnitt.AddPoint(Punkt(37))
            Abschnitt.AddPoint(Punkt(38))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Putz, False, PsiTherm.eMeshDensity.Medium_0, False)


            'Bereich: Mauerwerk
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(40))
            Abschnitt.AddPoint(Punkt(41))
            Abschnitt.AddPoint(Punkt(42))
            Abschnitt.AddPoint(Punkt(43))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Mauerwerk, False, PsiTherm.eMeshDensity.Fine_2, False)


            'Bereich: Dämmung hilfsweise
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(50))
            Abschnitt.AddPoint(Punkt(51))
            Abschnitt.AddPoint(Punkt(52))
            Abschnitt.AddPoint(Punkt(53))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Daemmung_hilf, False, PsiTherm.eMeshDensity.Fine_2, False)

            ' Daemmung_einfuegen gets the first, second and fourth corners of the area just added
            ' (50, 51, 53), and the next two columns repeat this pattern.
            Call Daemmung_einfuegen(psi_detail_element, Punkt(50), Punkt(51), Punkt(53))

            'Bereich: Dämmung hilfsweise
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(60))
            Abschnitt.AddPoint(Punkt(61))
            Abschnitt.AddPoint(Punkt(62))
            Abschnitt.AddPoint(Punkt(63))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Daemmung_hilf, False, PsiTherm.eMeshDensity.Fine_2, False)

            Call Daemmung_einfuegen(psi_detail_element, Punkt(60), Punkt(61), Punkt(63))


            'Bereich: Dämmung hilfsweise
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(70))
            Abschnitt.AddPoint(Punkt(71))
            Abschnitt.AddPoint(Punkt(72))
            Abschnitt.AddPoint(Punkt(73))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Daemmung_hilf, False, PsiTherm.eMeshDensity.Fine_2, False)

            Call Daemmung_einfuegen(psi_detail_element, Punkt(70), Punkt(71), Punkt(73))


            'Luftschicht
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(80))
            Abschnitt.AddPoint(Punkt(81))
            Abschnitt.AddPoint(Punkt(82))
            Abschnitt.AddPoint(Punkt(83))


            psi_detail_element.CreateHeatArea(Abschnitt, M_Luftschicht_einseitig, False, PsiTherm.eMeshDensity.Medium_1, False)

            'Luftschicht
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(90))
            Abschnitt.AddPoint(Punkt(91))
            Abschnitt.AddPoint(Punkt(92))
            Abschnitt.AddPoint(Punkt(93))

            psi_detail_element.CreateHeatArea(Abschnitt, M_Luftschicht_einseitig, False, PsiTherm.eMeshDensity.Medium_1, False)

            'RB Außen 2
            Abschnitt = New Poly2
            ' The outside boundary runs from Punkt(73) to Punkt(62), which are corners of the last
            ' two wall-column regions.
            Abschnitt.AddPoint(Punkt(73))
            Abschnitt.AddPoint(Punkt(62))
            psi_detail_element.CreateHeatBoundary(BoundaryType.outside, Abschnitt, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            'RB Innen 1
            Abschnitt = New Poly2
            ' Inside boundaries list their points in descending index order (36 then 35, 31 then
            ' 30), while the outside one goes 73 then 62.
            Abschnitt.AddPoint(Punkt(36))
            Abschnitt.AddPoint(Punkt(35))
            psi_detail_element.CreateHeatBoundary(BoundaryType.inside, Abschnitt, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            'RB Innen 1
            Abschnitt = New Poly2
            Abschnitt.AddPoint(Punkt(31))
            Abschnitt.AddPoint(Punkt(30))
            psi_detail_element.CreateHeatBoundary(BoundaryType.inside, Abschnitt, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            'RB Innen 2
            Abschnitt = New Poly2
            ' Innen 1 and Innen 2 are both inside boundaries, but each carries its own colour, text and
            ' values. Edges of the same room side can therefore get different conditions.
            Abschnitt.AddPoint(Punkt(35))
            Abschnitt.AddPoint(Punkt(22))
            psi_detail_element.CreateHeatBoundary(BoundaryType.inside, Abschnitt, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'RB Innen 2
            Abschnitt = New Poly2
            ' This Innen 2 edge, from Punkt(4) to Punkt(30), shares the RB_Innen_2 values with the
            ' edge from 35 to 22.
            Abschnitt.AddPoint(Punkt(4))
            Abschnitt.AddPoint(Punkt(30))
            psi_detail_element.CreateHeatBoundary(BoundaryType.inside, Abschnitt, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            'EfU-Wert
            p1 = Punkt(200)
            ' The U-value section is the line from Punkt(200) to Punkt(201). Its first factor is
            ' the effect length stored in Wirkungslaenge(1), and its second factor is fixed at 1.
            p2 = Punkt(201)
            EfU1 = Wirkungslaenge(1)
            EfU2 = 1

            psi_detail_element.CreateUValueSection(p1, p2, "U1", EfU1, EfU2)


            ' Any value other than 0, 1 or 2 leaves CalculationType as the element already had it.
            Select Case Berechnungsart
                Case 0, 1
                    psi_detail_element.CalculationType = eCalculationType.Psi
                Case 2
                    psi_detail_element.CalculationType = eCalculationType.fRsi
                Case Else

            End Select

            ' The dimension chain from Punkt(220) to Punkt(221) is added only in the psi cases,
            ' with offset -0.3 and label AAW.
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                Position = Punkt(220)
                Call Masskette_einfuegen(psi_detail_element, Punkt(220), Punkt(221), -0.3, "AAW")
            End If


            ' Two heated-room texts and the detail name are placed, centred, at Punkt(210) to
            ' Punkt(212).
            Text_einfuegen(psi_detail_element, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psi_detail_element, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psi_detail_element, Punkt(212), My.Resources.Name_Auswahl_104_005, HAlignment.Center)


            ' Flags are drawn only when Beschriftung is set. Numbers 1 to 3 use the code WO and 4
            ' to 6 use NS, each running from an anchor point to a text point.
            If Beschriftung Then
                Fahne_einfuegen(psi_detail_element, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(psi_detail_element, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(psi_detail_element, Punkt(244), Punkt(245), "3", "WO")

                Fahne_einfuegen(psi_detail_element, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(psi_detail_element, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(psi_detail_element, Punkt(250), Punkt(251), "6", "NS")

            End If

            ' Close sits inside the Try, so if anything above throws, the wizard stays open.
            psi_detail_element.ZoomAll()
            CyCore.Application.OnMdiChildActivate(psi_detail_element.ParentView)
            Close()
            Exit Sub


        Catch ex As System.Exception
            ' Any exception ends the build with a message box showing its message and stack trace.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Prepares the form for detail 105001. It sets the calculation options, enables six material
    ''' and thickness rows, preselects materials from the database and shows the preview.
    ''' </summary>
    Private Sub Detail_105001_Setzen()
        'Rohboden mit Beton, Estrich und Wärmedämmung

        'Variable
        Dim Anzahl_Materialien As Integer
        ' Indices 1 to 6 are filled and passed to the selectors; index 0 is left empty.
        Dim myMaterial(10) As IAECMaterial
        Dim i As Integer


        Call Berechungsart_Setzen(2, False, False, False, False, False, False)

        Anzahl_Materialien = 6
        Call Materialauswahl_aktivieren(Anzahl_Materialien)
        Call Materialdicke_aktivieren(Anzahl_Materialien)

        ' Rows 2 and 6 both start with Material_Daemmung, so the form offers two separately
        ' selectable insulation materials.
        myMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        myMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        myMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        myMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        myMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        myMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        For i = 1 To Anzahl_Materialien
            Call Auswahl_Material(i).InitMaterialSelector(myMaterial(i))
        Next

        ' Each thickness row gets three values written in millimetres and divided by 1000, so they
        ' are passed in metres. For row 5 these are 0.175, 0.1 and 0.3.
        Call Materialdicke_1_setzen(50 / 1000, 30 / 1000, 150 / 1000)
        Call Materialdicke_2_setzen(50 / 1000, 30 / 1000, 200 / 1000)
        Call Materialdicke_3_setzen(200 / 1000, 100 / 1000, 300 / 1000)
        Call Materialdicke_4_setzen(10 / 1000, 2 / 1000, 50 / 1000)
        Call Materialdicke_5_setzen(175 / 1000, 100 / 1000, 300 / 1000)
        Call Materialdicke_6_setzen(40 / 1000, 20 / 1000, 100 / 1000)

        Call Vorlage_Vorschau(105001)
    End Sub
    ''' <summary>
    ''' Loads the preview from PlugIns\C1Assistent under the application directory. Backslashes are
    ''' swapped for the platform's directory separator so the path also resolves where that
    ''' separator is a slash. Image.FromFile throws if the file is missing, and nothing here catches
    ''' that.
    ''' </summary>
    Private Sub Detail_105001_Vorschau()
        'Rohboden mit Beton, Estrich und Wärmedämmung

        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_105001.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
    ''' <summary>
    ''' Computes the points of detail 105001 from the six thickness fields. The floor surface lies
    ''' at y = 0, with layers D1, D2 and D3 stacked downward. The wall columns D4, D5, D6, D5 and D4
    ''' extend leftward from x = 0 and upward from the bottom of D2.
    ''' </summary>
    Private Sub Detail_105001_Abmessungen()
        'Rohboden mit Beton, Estrich und Wärmedämmung

        'Abmessungen:-----
        Dim D1 As Double
        Dim D2 As Double
        Dim D3 As Double
        Dim D4 As Double
        Dim D5 As Double
        Dim D6 As Double

        Dim Basis_Gesamt_X As Double
        Dim Basis_Gesamt_Y As Double

        ' Each text is parsed with CSng, so the value passes through single precision before being
        ' stored as Double. A non-numeric entry throws here.
        D1 = CSng(Dicke_Material_1.Text)
        D2 = CSng(Dicke_Material_2.Text)
        D3 = CSng(Dicke_Material_3.Text)
        D4 = CSng(Dicke_Material_4.Text)
        D5 = CSng(Dicke_Material_5.Text)
        D6 = CSng(Dicke_Material_6.Text)

        ' The full wall width is made of two outer D4 layers, two D5 layers and the core D6.
        Basis_Gesamt_X = D4 + D5 + D6 + D5 + D4

        ' Floor length and wall height use three times the wall width, with a minimum of 1 m. With
        ' 10, 175 and 40 mm, the width is 0.41 m and three times that is 1.23 m, which exceeds 1
        ' and is kept. A 0.3 m wall would give 0.9 and fall back to 1.
        If (D4 + D5 + D6 + D5 + D4) * 3 > 1 Then
            Basis_Gesamt_Y = (D4 + D5 + D6 + D5 + D4) * 3
        Else
            Basis_Gesamt_Y = 1 ' 1m
        End If

        'Array Punkte anlegen:--------------------------------------------------
        ReDim Punkt(300)
        ' Punkt was just reallocated to indices 0 to 300, which clears the previous points. Only
        ' index 1 of Wirkungslaenge is set below.
        ReDim Wirkungslaenge(2)

        'Hilfspunkte-------------------------
        Punkt(1) = New Vector2(0, 0)
        ' Points 1 to 4 outline the two upper floor layers right of the wall, from x = 0 to
        ' Basis_Gesamt_Y and down to depth D1 + D2.
        Punkt(2) = New Vector2(0, 0 - D1 - D2)
        Punkt(3) = New Vector2(Basis_Gesamt_Y, 0)
        Punkt(4) = New Vector2(Basis_Gesamt_Y, 0 - D1 - D2)

        '---horizontale Schichten----------
        'Oberster Bereich, senkrecht Punkte 
        Punkt(5) = New Vector2(0.02, 0)
        ' Points 5 to 10 lie 0.02 m right of the wall face and at the right end. They mark the
        ' surface, the D1 interface, the middle of D2 and the bottom of D2.
        Punkt(6) = New Vector2(0.02, 0 - D1)
        Punkt(7) = New Vector2(0.02, 0 - D1 - D2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - D1 - D2)
        Punkt(9) = New Vector2(Basis_Gesamt_Y, 0 - D1)
        Punkt(10) = New Vector2(Basis_Gesamt_Y, 0 - D1 - D2 / 2)


        Punkt(11) = New Vector2(0 + Basis_Gesamt_Y, 0 - D1 - D2)
        ' Points 11 to 18 mark the top and bottom edges of D3, running from the far-left line at
        ' -X-Y to the right end at Y. They stop at the wall joints -D4-D5 and -D4-D5-D6.
        Punkt(12) = New Vector2(0 - D4 - D5, 0 - D1 - D2)
        Punkt(13) = New Vector2(0 - D4 - D5 - D6, 0 - D1 - D2)
        Punkt(14) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y, 0 - D1 - D2)
        Punkt(15) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y, 0 - D1 - D2 - D3)
        Punkt(16) = New Vector2(0 - D4 - D5 - D6, 0 - D1 - D2 - D3)
        Punkt(17) = New Vector2(0 - D4 - D5, 0 - D1 - D2 - D3)
        Punkt(18) = New Vector2(0 + Basis_Gesamt_Y, 0 - D1 - D2 - D3)

        '---oberste horizontale Schicht----------
        '1. senkrechte Schicht Beton (1-3)
        Punkt(20) = New Vector2(0, 0 - D1 - D2)
        ' Each four-point block is one wall column rising to y = Basis_Gesamt_Y: 20-23 is D4,
        ' 30-33 is D5, 40-43 is D6, 50-53 is the second D5 and 60-63 is the outer D4.
        Punkt(21) = New Vector2(0 - D4, 0 - D1 - D2)
        Punkt(22) = New Vector2(0 - D4, 0 + Basis_Gesamt_Y)
        Punkt(23) = New Vector2(0, 0 + Basis_Gesamt_Y)

        '2.senkrechte Schicht Putz
        Punkt(30) = New Vector2(0 - D4, 0 - D1 - D2)
        Punkt(31) = New Vector2(0 - D4 - D5, 0 - D1 - D2)
        Punkt(32) = New Vector2(0 - D4 - D5, 0 + Basis_Gesamt_Y)
        Punkt(33) = New Vector2(0 - D4, 0 + Basis_Gesamt_Y)

        '3.senkrechte Schicht Mauerwerk
        'Hilfsdämmung
        Punkt(40) = New Vector2(0 - D4 - D5, 0 - D1 - D2)
        Punkt(41) = New Vector2(0 - D4 - D5 - D6, 0 - D1 - D2)
        Punkt(42) = New Vector2(0 - D4 - D5 - D6, 0 + Basis_Gesamt_Y)
        Punkt(43) = New Vector2(0 - D4 - D5, 0 + Basis_Gesamt_Y)

        'Mauerwerk senkrecht
        Punkt(50) = New Vector2(0 - D4 - D5 - D6, 0 - D1 - D2)
        Punkt(51) = New Vector2(0 - D4 - D5 - D6 - D5, 0 - D1 - D2)
        Punkt(52) = New Vector2(0 - D4 - D5 - D6 - D5, 0 + Basis_Gesamt_Y)
        Punkt(53) = New Vector2(0 - D4 - D5 - D6, 0 + Basis_Gesamt_Y)

        Punkt(60) = New Vector2(0 - D4 - D5 - D6 - D5, 0 - D1 - D2)
        ' Punkt(61).x works out to -Basis_Gesamt_X, so the outer wall face lines up with the left
        ' helper points.
        Punkt(61) = New Vector2(0 - D4 - D5 - D6 - D5 - D4, 0 - D1 - D2)
        Punkt(62) = New Vector2(0 - D4 - D5 - D6 - D5 - D4, 0 + Basis_Gesamt_Y)
        Punkt(63) = New Vector2(0 - D4 - D5 - D6 - D5, 0 + Basis_Gesamt_Y)

        'Hilfspunkte links-------------------------
        Punkt(101) = New Vector2(0 - Basis_Gesamt_X, 0)
        ' Points 101 to 110 mirror points 1 to 10 across the wall, with x becoming -Basis_Gesamt_X
        ' - x. For example, Punkt(3) at x = Y becomes Punkt(103) at x = -X-Y.
        Punkt(102) = New Vector2(0 - Basis_Gesamt_X, 0 - D1 - D2)
        Punkt(103) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y, 0)
        Punkt(104) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y, 0 - D1 - D2)
        Punkt(105) = New Vector2(0 - Basis_Gesamt_X - 0.02, 0)
        Punkt(106) = New Vector2(0 - Basis_Gesamt_X - 0.02, 0 - D1)
        Punkt(107) = New Vector2(0 - Basis_Gesamt_X - 0.02, 0 - D1 - D2 / 2)
        Punkt(108) = New Vector2(0 - Basis_Gesamt_X - 0.02, 0 - D1 - D2)
        Punkt(109) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y, 0 - D1)
        Punkt(110) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y, 0 - D1 - D2 / 2)

        'EfU-Wert Schnitt
        Punkt(200) = New Vector2(0 + Basis_Gesamt_Y / 2, 0)
        ' The section is a vertical line through the middle of the right floor, from the surface
        ' down to the bottom of D3.
        Punkt(201) = New Vector2(0 + Basis_Gesamt_Y / 2, 0 - D1 - D2 - D3)

        '---ay Texte und Fahnen senkrecht-----------------
        '1. Schicht 
        Punkt(210) = New Vector2(Basis_Gesamt_Y / 2, Basis_Gesamt_Y / 2)
        ' Text points sit at the centres of the rooms on both sides of the wall. Point 212 is
        ' centred over the wall at x = -Basis_Gesamt_X/2, since Punkt(62).x is -X and Punkt(23).x
        ' is 0, and it sits 0.3 m above the wall top. With the example values, that is (-0.205,
        ' 1.53).
        Punkt(211) = New Vector2(0 - Basis_Gesamt_X - Basis_Gesamt_Y / 2, Basis_Gesamt_Y / 2)
        Punkt(212) = New Vector2((Punkt(62).x + Punkt(23).x) / 2, Punkt(23).y + 0.3)

        '2. Bemassung
        Punkt(220) = New Vector2(Punkt(15).x, Punkt(15).y)
        ' The chain runs along the bottom of D3 from x = -X-Y to x = Y, so the two points are X +
        ' 2Y = 0.41 + 2.46 = 2.87 m apart with the example values. This pair is what
        ' Wirkungslaenge(1) is computed from at the end.
        Punkt(221) = New Vector2(Punkt(18).x, Punkt(15).y)

        '3. Fahnen 
        Punkt(240) = New Vector2(Basis_Gesamt_Y / 2 + 0.1, Punkt(3).y - D1 / 2)
        ' Flags 1 to 3 anchor at the mid-depth of D1, D2 and D3, with their upper ends 0.2 m above
        ' the surface. Their x positions sit 0.1, 0.18 and 0.26 m right of the floor centre.
        Punkt(241) = New Vector2(Basis_Gesamt_Y / 2 + 0.1, Punkt(3).y + 0.2)

        Punkt(242) = New Vector2(Basis_Gesamt_Y / 2 + 0.18, Punkt(3).y - D1 - D2 / 2)
        Punkt(243) = New Vector2(Basis_Gesamt_Y / 2 + 0.18, Punkt(3).y + 0.2)

        Punkt(244) = New Vector2(Basis_Gesamt_Y / 2 + 0.26, Punkt(3).y - D1 - D2 - D3 / 2)
        Punkt(245) = New Vector2(Basis_Gesamt_Y / 2 + 0.26, Punkt(3).y + 0.2)

        Punkt(246) = New Vector2(Punkt(20).x - D4 / 2, 0 + Basis_Gesamt_Y / 2 + 0.1)
        ' Flags 4 to 6 anchor at the mid-width of D4, D5 and D6 and end at x = 0.125. Their
        ' heights step by 0.08 m above half of Basis_Gesamt_Y.
        Punkt(247) = New Vector2(Punkt(20).x + 0.125, 0 + Basis_Gesamt_Y / 2 + 0.1)

        Punkt(248) = New Vector2(Punkt(20).x - D4 - D5 / 2, 0 + Basis_Gesamt_Y / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(20).x + 0.125, 0 + Basis_Gesamt_Y / 2 + 0.18)

        Punkt(250) = New Vector2(Punkt(20).x - D4 - D5 - D6 / 2, 0 + Basis_Gesamt_Y / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(20).x + 0.125, 0 + Basis_Gesamt_Y / 2 + 0.26)

        'EfU-Wert berechnen-----------------------------------------------------
        'Wirkungslaenge 1:
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))

    End Sub

#Region "Texte"

#End Region


#Region "Material"


#End Region

End Class
