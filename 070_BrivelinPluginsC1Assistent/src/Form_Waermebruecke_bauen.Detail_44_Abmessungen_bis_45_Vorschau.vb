' Builds a two-dimensional thermal-bridge model for detail 44, and prepares the material selectors
' and preview picture for detail 45 in the assistant form. Detail_44_Abmessungen turns the
' thickness text boxes into corner coordinates in the shared Punkt array and fills Wirkungslaenge.
' Detail_44_Bauen calls it first and then reads those points to create heat areas, boundary
' conditions, U-value sections, dimension chains and labels in a new PsiTherm view. Materials
' reach the model through the Auswahl_Material selectors, which Detail_45_Setzen initialises for
' detail 45 together with its thicknesses. Detail_45_Vorschau only loads a preview image from the
' plug-in folder.
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D

Imports Torvolio.CyCore
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    'Global Materialdefinition


    'Globale Randbedingungen aussen 1
    'Globale Randberingunen innen 2

    ' Globales Feld zur Erzeugung der Punktkoordinaten


    ' Globales Feld zur Speicherung der Wirkungslängen, für die Dreidimensionale U-bestimmung

    '***************************************************************************************************************************
    '                               Allgemeine Funktionen zur Abmessungsbestimmung
    '***************************************************************************************************************************
    Private Sub Detail_44_Abmessungen()

        ' Gesamthoehe is the height of the upper part and also of the lower part of the section.
        ' It is three times the sum of the four thicknesses, but never less than 1.
        Dim Gesamthoehe As Double

        ' Example: thicknesses 0.015, 0.1, 0.015 and 0.12 add up to 0.25, and 3 × 0.25 = 0.75, so
        ' Gesamthoehe becomes 1. A sum of 0.4 gives 1.2. CSng parses with the current culture and
        ' throws InvalidCastException on text that is not numeric.
        If (CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_4.Text)) * 3 > 1 Then
            Gesamthoehe = (CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_4.Text)) * 3
        Else
            Gesamthoehe = 1
        End If

        ' Globale Definition der Feldgröße
        ReDim Punkt(100)

        ' Only indices 1 and 2 are used, one for each U-value section.
        ReDim Wirkungslaenge(2)

        'Benötigte Punkte definieren
        Dim RSI As Double = 0.07
        ' RSI and RSE act here as geometric offsets. The structural layer's left face lies at x =
        ' -RSI, and the upper strip spans from -RSI to 0. The top band of the lower part has
        ' height RSE.
        Dim RSE As Double = 0.02
        ' E widens rectangle 1 by 0.05 beyond the Putz column. F and G are the heights of the Putz
        ' strip and the Innenputz strip stacked below the top band.
        Dim E As Double = 0.05
        Dim F As Double = 0.01
        Dim G As Double = 0.08

        ' Koordinaten für Systemaufbau
        Punkt(1) = New Vector2(0, 0)
        ' Example with d2 = 0.1 and d3 = 0.015: x = -0.07 + 0.115 + 0.05 = 0.095, so rectangle 1
        ' spans x 0 to 0.095 and y 0 to -0.02.
        Punkt(2) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text) + E, 0)
        Punkt(3) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text) + E, 0 - RSE)
        ' Pairs such as 4/5, 8/9, 10/13, 16/17 and 20/21 hold equal coordinates, so each rectangle
        ' reads its own block of consecutive indices. Changing one of a pair without the other
        ' opens a gap or an overlap between neighbouring areas.
        Punkt(4) = New Vector2(0, 0 - RSE)
        Punkt(5) = New Vector2(0, 0 - RSE)
        Punkt(6) = New Vector2(0, Gesamthoehe)
        Punkt(7) = New Vector2(0 - RSI, Gesamthoehe)
        Punkt(8) = New Vector2(0 - RSI, 0 - RSE)
        Punkt(9) = New Vector2(0 - RSI, 0 - RSE)
        ' Tragwerk column: x from -RSI to -RSI + d3, y from -RSE down to -Gesamthoehe.
        Punkt(10) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - RSE)
        Punkt(11) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - Gesamthoehe)
        Punkt(12) = New Vector2(0 - RSI, 0 - Gesamthoehe)
        ' Points 13 to 24 stack three rectangles in the column between -RSI + d3 and -RSI + d3 +
        ' d2. Putz reaches F below -RSE, Innenputz reaches G further down, and Dämmung fills the
        ' rest down to -Gesamthoehe.
        Punkt(13) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - RSE)
        Punkt(14) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - RSE)
        Punkt(15) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - RSE - F)
        Punkt(16) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - RSE - F)
        Punkt(17) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - RSE - F)
        Punkt(18) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - RSE - F)
        Punkt(19) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - RSE - F - G)
        Punkt(20) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - RSE - F - G)
        Punkt(21) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - RSE - F - G)
        Punkt(22) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - RSE - F - G)
        Punkt(23) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - Gesamthoehe)
        Punkt(24) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text), 0 - Gesamthoehe)
        Punkt(25) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - Gesamthoehe)
        Punkt(26) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text), 0 - RSE)
        ' The Fensterbank column adds d1 to the right of that column. Its right edge, -RSI + d1 +
        ' d2 + d3, is the rightmost x of the lower part.
        Punkt(27) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text), 0 - RSE)
        Punkt(28) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text), 0 - Gesamthoehe)
        Punkt(29) = New Vector2(0 - RSI, 0 - Gesamthoehe)
        ' The window's top edge lies 0.03 above -RSE (at y = 0.01). It still stays left of x =
        ' -RSI, where rectangle 2 begins, so the two areas do not overlap.
        Punkt(30) = New Vector2(0 - RSI, 0 - RSE + 0.03)
        Punkt(31) = New Vector2(0 - RSI - CSng(Me.Dicke_Material_4.Text), 0 - RSE + 0.03)
        Punkt(32) = New Vector2(0 - RSI - CSng(Me.Dicke_Material_4.Text), 0 - Gesamthoehe)


        ' Koordinaten für Randbedingungen
        Punkt(90) = New Vector2(0.4, -0.3)


        ' The dimension anchors sit 0.2 left of -RSI. 93→92 spans the upper part from 0 to
        ' Gesamthoehe, and 95→94 spans the lower part. Because 93 and 94 coincide, the two chains
        ' meet at y = 0.
        Punkt(92) = New Vector2(0 - RSI - 0.2, 0 + Gesamthoehe)
        Punkt(93) = New Vector2(0 - RSI - 0.2, 0)
        Punkt(94) = New Vector2(0 - RSI - 0.2, 0)
        Punkt(95) = New Vector2(0 - RSI - 0.2, 0 - Gesamthoehe)


        ' für Irreguläre 3D Berechnung
        Punkt(96) = New Vector2(0, 0 + (Gesamthoehe / 2))
        ' Section U1 cuts the upper strip horizontally at half its height, from x = 0 to x = -RSI.
        Punkt(97) = New Vector2(0 - RSI, 0 + (Gesamthoehe / 2))
        ' Section U2 cuts the whole lower part at -Gesamthoehe/2, from the Fensterbank's right
        ' edge to the window's left face.
        Punkt(98) = New Vector2(0 - RSI + CSng(Me.Dicke_Material_3.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_1.Text), 0 - (Gesamthoehe / 2))
        Punkt(99) = New Vector2(0 - RSI - CSng(Me.Dicke_Material_4.Text), 0 - (Gesamthoehe / 2))

        ' Anchor for the detail title, 0.3 above point 6, the top of the upper strip.
        Punkt(100) = New Vector2(Punkt(6).x, Punkt(6).y + 0.3)


        ' Both effective lengths equal Gesamthoehe, the height of the part that each section cuts,
        ' and are passed as the length of U1 and U2.
        Wirkungslaenge(1) = Gesamthoehe
        Wirkungslaenge(2) = Gesamthoehe


    End Sub

    '***************************************************************************************************************************
    '                               Konstruktion
    '***************************************************************************************************************************
    Private Sub Detail_44_Bauen()

        'Berechnungsart auslesen
        Dim Auswahlindex As Integer = GetItemData(Me.Auswahl_Berechungsart, Me.Auswahl_Berechungsart.SelectedIndex)

        ' This must run before any Punkt access. Its ReDim without Preserve clears and refills the
        ' shared array, so points left from an earlier build are discarded.
        Detail_44_Abmessungen()


        Dim VW As IView = CyCore.Application.ActiveView
        ' If no view is returned, nothing is built and the dialog stays open, because Me.Close is
        ' only reached inside this block.
        Dim R As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(VW, 20)
        If Not R Is Nothing Then


            '**
            '************************************************************************************************************************************************************
            '							           Rechtecke erzeugen -> HeatAreas
            '************************************************************************************************************************************************************
            '*****************************************************************************************************************************************************


            'Rechteck 1 (Bereich oben rechts, Rückwand) erstellen.
            Dim RP As New Poly2
            RP.AddPoint(Punkt(1))
            RP.AddPoint(Punkt(2))
            RP.AddPoint(Punkt(3))
            RP.AddPoint(Punkt(4))
            ' Each area takes its material from one selector: rectangle 1 uses 6, 2 uses 5,
            ' Innenputz 8, Dämmung 2, Putz 7, Fenster 4, Fensterbank 1 and Tragwerk 3. Changing
            ' the order of the selectors changes which layer gets which material.
            Dim CM As IAECMaterial = Me.Auswahl_Material(6).AecMaterial
            R.CreateHeatArea(RP, CM, False, eMeshDensity.Normal, False)


            'Rechteck 2 (Bereich oben links, Aussenwand) erstellen.
            Dim RP2 As New Poly2
            RP2.AddPoint(Punkt(5))
            RP2.AddPoint(Punkt(6))
            RP2.AddPoint(Punkt(7))
            RP2.AddPoint(Punkt(8))
            Dim CM2 As IAECMaterial = Me.Auswahl_Material(5).AecMaterial
            ' Rectangle 2 is the only area created with True as the last argument.
            R.CreateHeatArea(RP2, CM2, False, eMeshDensity.Fine, True)

            'Rechteck 3 (Innenputz) erstellen.
            Dim RP5 As New Poly2
            RP5.AddPoint(Punkt(17))
            RP5.AddPoint(Punkt(18))
            RP5.AddPoint(Punkt(19))
            RP5.AddPoint(Punkt(20))
            Dim CM5 As IAECMaterial = Me.Auswahl_Material(8).AecMaterial
            R.CreateHeatArea(RP5, CM5, False, eMeshDensity.Fine2, False)

            'Rechteck 4 (Dämmung) erstellen.
            Dim RP1 As New Poly2
            RP1.AddPoint(Punkt(21))
            RP1.AddPoint(Punkt(22))
            RP1.AddPoint(Punkt(23))
            RP1.AddPoint(Punkt(24))
            Dim CM1 As IAECMaterial = Me.Auswahl_Material(2).AecMaterial
            R.CreateHeatArea(RP1, CM1, False, eMeshDensity.Fine2, False)

            'Rechteck 5 (Putz) erstellen.
            Dim RP3 As New Poly2
            RP3.AddPoint(Punkt(13))
            RP3.AddPoint(Punkt(14))
            RP3.AddPoint(Punkt(15))
            RP3.AddPoint(Punkt(16))
            Dim CM3 As IAECMaterial = Me.Auswahl_Material(7).AecMaterial
            R.CreateHeatArea(RP3, CM3, False, eMeshDensity.Normal, False)

            'Rechteck 6 (Fenster) erstellen.
            Dim RP9 As New Poly2
            ' The corners run top-left, top-right, bottom-right, bottom-left, so 31/30 form the
            ' raised top edge and 29/32 lie on -Gesamthoehe.
            RP9.AddPoint(Punkt(31))
            RP9.AddPoint(Punkt(30))
            RP9.AddPoint(Punkt(29))
            RP9.AddPoint(Punkt(32))
            Dim CM9 As IAECMaterial = Me.Auswahl_Material(4).AecMaterial
            R.CreateHeatArea(RP9, CM9, False, eMeshDensity.Fine, False)

            'Rechteck 7 (Fensterbank) erstellen.
            Dim RP8 As New Poly2
            RP8.AddPoint(Punkt(26))
            RP8.AddPoint(Punkt(27))
            RP8.AddPoint(Punkt(28))
            RP8.AddPoint(Punkt(25))
            Dim CM8 As IAECMaterial = Me.Auswahl_Material(1).AecMaterial
            R.CreateHeatArea(RP8, CM8, False, eMeshDensity.Normal, False)

            'Rechteck 8 (Tragwerk) erstellen.
            Dim RP10 As New Poly2
            RP10.AddPoint(Punkt(9))
            RP10.AddPoint(Punkt(10))
            RP10.AddPoint(Punkt(11))
            RP10.AddPoint(Punkt(12))
            Dim CM10 As IAECMaterial = Me.Auswahl_Material(3).AecMaterial
            R.CreateHeatArea(RP10, CM10, False, eMeshDensity.Normal, False)


            '******************************************************************************************************************************************
            '									Randbedingungen erzeugen
            '******************************************************************************************************************************************
            '*****************************************************************************************************************************************


            'Randbedingung 1 erzeugen (beheizt)
            Dim poly1 As New Poly2
            poly1.AddPoint(Punkt(7))
            poly1.AddPoint(Punkt(30))
            poly1.AddPoint(Punkt(31))
            poly1.AddPoint(Punkt(32))
            ' The outside boundary follows the left outline from the top of the wall down the
            ' outer faces of the window.
            R.CreateHeatBoundary(BoundaryType.outside, poly1, Me.RB_Aussen_1_Farbe, Me.RB_Aussen_1_Text, Me.RB_Aussen_1_Psi_Temp, Me.RB_Aussen_1_Psi_Rs, Me.RB_Aussen_1_f_Temp, Me.RB_Aussen_1_f_Rs)

            'Randbedingung 2 erzeugen (unbeheizt)
            Dim poly2 As New Poly2
            poly2.AddPoint(Punkt(6))
            poly2.AddPoint(Punkt(1))
            poly2.AddPoint(Punkt(2))
            poly2.AddPoint(Punkt(3))
            poly2.AddPoint(Punkt(27))
            poly2.AddPoint(Punkt(28))
            ' The inside boundary traces the remaining outer faces, from point 6 across the top
            ' and down the right side to the bottom at point 28.
            R.CreateHeatBoundary(BoundaryType.inside, poly2, Me.RB_Innen_2_Farbe, Me.RB_Innen_2_Text, Me.RB_Innen_2_Psi_Temp, Me.RB_Innen_2_Psi_Rs, Me.RB_Innen_2_f_Temp, Me.RB_Innen_2_f_Rs)


            '******************************************************************************************************************************************
            '									Sections erzeugen für 3D Berechnung
            '******************************************************************************************************************************************
            '*****************************************************************************************************************************************

            Dim p1 As Vector2 = Punkt(96)
            Dim p2 As Vector2 = Punkt(97)
            ' Both sections pass 1 as the final argument and their effective length from
            ' Wirkungslaenge.
            R.CreateUValueSection(p1, p2, "U1", Wirkungslaenge(1), 1)
            Dim p3 As Vector2 = Punkt(98)
            Dim p4 As Vector2 = Punkt(99)
            R.CreateUValueSection(p3, p4, "U2", Wirkungslaenge(2), 1)

            'Berechnungsart setzen
            Select Case Auswahlindex
                ' Auswahlindex is the item data of the selected entry, not its position. Any value
                ' other than 0, 1 or 2 leaves CalculationType as the new view set it.
                Case 0, 1
                    R.CalculationType = eCalculationType.LinearThermalTransmission
                Case 2
                    R.CalculationType = eCalculationType.IrregularThermalTransmission

            End Select


            '***************************************************************************************************************************************
            '									Bemaßung
            '***************************************************************************************************************************************
            '***************************************************************************************************************************************


            Masskette_einfuegen(R, Punkt(93), Punkt(92), -0.2, "AW")
            ' The offset of -0.2 and the labels AW and AAW go to Masskette_einfuegen for the upper
            ' and lower chains.
            Masskette_einfuegen(R, Punkt(95), Punkt(94), -0.2, "AAW")
            ' The heated-side label sits at the fixed point (0.4, -0.3) and does not move with
            ' Gesamthoehe.
            Text_einfuegen(R, Punkt(90), My.Resources.Text_Beheizt)
            Text_einfuegen(R, Punkt(100), My.Resources.Name_Auswahl_44, HAlignment.HLinks)

            ' Each call receives the four corners of one region, in order the Dämmung, Putz and
            ' Fenster rectangles.
            Daemmung_einfuegen(R, Punkt(21), Punkt(24), Punkt(22), Punkt(23))
            Daemmung_einfuegen(R, Punkt(16), Punkt(15), Punkt(13), Punkt(14))
            Daemmung_einfuegen(R, Punkt(31), Punkt(32), Punkt(30), Punkt(29))


            'Komplette Zeichnung anzeigen
            R.ZoomAll()
            ' After zooming, the view's parent window is passed to OnMdiChildActivate so the
            ' application handles it as the activated MDI child.
            CyCore.Application.OnMdiChildActivate(R.ParentView)

            'Dialog schliessen
            Me.Close()

        End If


    End Sub

    '***************************************************************************************************************************
    '                               Materialauswahl
    '***************************************************************************************************************************
    Private Sub Detail_45_Setzen()


        Dim Anzahl_Materialauswahl As Integer
        ' S is indexed from 1 to match the Auswahl_Material numbering; elements 0 and 10 stay
        ' unused.
        Dim S(10) As IAECMaterial

        'Berechungsarten freischalten
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Anzahl der freizuschaltenden Materialgruppen definieren
        Anzahl_Materialauswahl = 9

        ' Materialgruppen freischalten
        Materialauswahl_aktivieren(Anzahl_Materialauswahl)

        ' Materialdicken frei schalten
        Materialdicke_aktivieren(Anzahl_Materialauswahl)


        ' Materials are looked up by name constants, and the same constant is reused for several
        ' selectors.
        S(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        S(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        S(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        S(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        S(5) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        S(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        S(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fensterbank)
        S(8) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        S(9) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)

        'Materialien dem Feld aller Materialkomponenten zufuegen
        For I As Integer = 1 To Anzahl_Materialauswahl
            ' The loop bound of 9 means every selector from 1 to 9 receives S(I), including any
            ' lookup result that came back empty.
            Me.Auswahl_Material(I).InitMaterialSelector(S(I))
        Next

        ' Feste Dicken vergeben
        Materialdicke_1_setzen(0.015, 0.01, 0.03)
        ' Groups 1, 3 and 5 share the values 0.015, 0.01, 0.03, while groups 2 and 4 get larger
        ' ones.
        Materialdicke_2_setzen(0.1, 0.05, 0.2)
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        Materialdicke_4_setzen(0.12, 0.1, 0.3)
        Materialdicke_5_setzen(0.015, 0.01, 0.03)
        ' Groups 6 to 9 receive all-zero thickness values.
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)
        Materialdicke_9_setzen(0, 0, 0)


        'Vorschaubild einspielen
        Vorlage_Vorschau(45)


    End Sub

    '***************************************************************************************************************************
    '                               Vorschaubild
    '***************************************************************************************************************************
    Private Sub Detail_45_Vorschau()

        ' The path is built with backslashes and then converted to the platform separator.
        ' Image.FromFile throws FileNotFoundException if the picture is missing and keeps the file
        ' locked until the image is disposed.
        Me.PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_45.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub


End Class
