' Builds a two-dimensional thermal-bridge model in a PsiTherm view and prepares the form inputs
' for one detail. Detail_108001_Setzen fills the material selectors and thickness fields with
' proposals, and Detail_108001_Vorschau shows the matching preview picture.
' Detail_108001_Abmessungen turns the entered thicknesses and Neigung into coordinates in the
' shared Punkt array and lengths in Wirkungslaenge. Detail_107012_Bauen first runs its own
' dimension step, then reads Punkt and Wirkungslaenge to create heat areas, insulation,
' boundaries, U-value sections, dimension chains, texts and flags in one detail element, and
' closes the form once the view is active. Every drawing call reads Punkt, so the dimension step
' must run first.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.PrilaZo
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports DevComponents
Imports DevComponents.DotNetBar
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Wärmebrücke/Vorschläge
    'Hilfsvariablen für Beschriftungen

    'Materialauswahl

    'Randbedingungen


    Private Sub Detail_107012_Bauen()
        ' Any exception from the dimension step or the view calls ends up in the Catch below,
        ' which shows message and stack trace and leaves the form open instead of closing it.
        Try

            Dim Berechnungsart As Integer
            ' The item data of the selected entry, not its index, decides later between
            ' temperature and fRsi calculation and whether dimension chains are drawn.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs before any Punkt entry is read: every polygon, boundary, text and flag below
            ' takes its coordinates from the shared Punkt array, and the U-value sections take
            ' their lengths from Wirkungslaenge.
            Detail_107012_Abmessungen()

            'Grundstruktur anlegen
            Dim aView As IView
            aView = Application.ActiveView
            Dim DE As IPsiDetailElement
            ' When no detail element comes back the method stops here, so nothing is drawn and the
            ' form stays open without a message.
            DE = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(aView, 20)
            If DE Is Nothing Then
                Exit Sub
            End If

            ' Index 0 stays empty so that Material(n) lines up with selector n for 1 to 7; slots 8
            ' to 11 take the white selector and the hidden selectors 0, 2 and 3.
            Dim Material(11) As IAECMaterial
            Material(1) = Auswahl_Material(1).AecMaterial
            Material(2) = Auswahl_Material(2).AecMaterial
            Material(3) = Auswahl_Material(3).AecMaterial
            Material(4) = Auswahl_Material(4).AecMaterial
            Material(5) = Auswahl_Material(5).AecMaterial
            Material(6) = Auswahl_Material(6).AecMaterial
            Material(7) = Auswahl_Material(7).AecMaterial


            Material(8) = Auswahl_Material(0).AecMaterial ' weißes Material

            Material(9) = Auswahl_Material_unsichtbar(0).AecMaterial ' Beheizt
            Material(10) = Auswahl_Material_unsichtbar(2).AecMaterial
            Material(11) = Auswahl_Material_unsichtbar(3).AecMaterial

            'Materialien einfügen

            Dim HA1 As Poly2 = New Poly2
            ' Each heat area is a polygon of the Punkt entries of one group of ten, four corners
            ' each except six for HA2, added in order, so the outline follows the point order set
            ' in the dimension step.
            HA1.AddPoint(Punkt(10))
            HA1.AddPoint(Punkt(11))
            HA1.AddPoint(Punkt(12))
            HA1.AddPoint(Punkt(13))
            DE.CreateHeatArea(HA1, Material(1), False, eMeshDensity.coarse, False)

            Dim HA2 As Poly2 = New Poly2
            HA2.AddPoint(Punkt(20))
            HA2.AddPoint(Punkt(21))
            HA2.AddPoint(Punkt(22))
            HA2.AddPoint(Punkt(23))
            HA2.AddPoint(Punkt(24))
            HA2.AddPoint(Punkt(25))
            DE.CreateHeatArea(HA2, Material(2), False, eMeshDensity.standard, False)

            Dim HA3 As Poly2 = New Poly2
            HA3.AddPoint(Punkt(30))
            HA3.AddPoint(Punkt(31))
            HA3.AddPoint(Punkt(32))
            HA3.AddPoint(Punkt(33))
            DE.CreateHeatArea(HA3, Material(3), False, eMeshDensity.medium, False)

            ' Insulation is added right after its heat area and gets three of that area's corners;
            ' HA5, HA7 and HA9 follow the same pattern, but for HA7 and HA9 the last two points
            ' are passed as 73/71 and 93/91, so the order of these arguments matters.
            Daemmung_einfuegen(DE, Punkt(30), Punkt(31), Punkt(33))

            Dim HA4 As Poly2 = New Poly2
            HA4.AddPoint(Punkt(40))
            HA4.AddPoint(Punkt(41))
            HA4.AddPoint(Punkt(42))
            HA4.AddPoint(Punkt(43))
            DE.CreateHeatArea(HA4, Material(4), False, eMeshDensity.coarse, False)

            Dim HA5 As Poly2 = New Poly2
            HA5.AddPoint(Punkt(50))
            HA5.AddPoint(Punkt(51))
            HA5.AddPoint(Punkt(52))
            HA5.AddPoint(Punkt(53))
            ' HA5 takes the hidden material from selector 3, and HA6 and HA8 the one from selector
            ' 2; the visible selectors 5 and 6 go to HA11 and HA10 instead.
            DE.CreateHeatArea(HA5, Material(11), False, eMeshDensity.medium, False)

            Daemmung_einfuegen(DE, Punkt(50), Punkt(51), Punkt(53))

            Dim HA6 As Poly2 = New Poly2
            HA6.AddPoint(Punkt(60))
            HA6.AddPoint(Punkt(61))
            HA6.AddPoint(Punkt(62))
            HA6.AddPoint(Punkt(63))
            DE.CreateHeatArea(HA6, Material(10), False, eMeshDensity.medium, False)

            Dim HA7 As Poly2 = New Poly2
            HA7.AddPoint(Punkt(70))
            HA7.AddPoint(Punkt(71))
            HA7.AddPoint(Punkt(72))
            HA7.AddPoint(Punkt(73))
            DE.CreateHeatArea(HA7, Material(7), False, eMeshDensity.standard, False)

            Daemmung_einfuegen(DE, Punkt(70), Punkt(73), Punkt(71))

            Dim HA8 As Poly2 = New Poly2
            HA8.AddPoint(Punkt(80))
            HA8.AddPoint(Punkt(81))
            HA8.AddPoint(Punkt(82))
            HA8.AddPoint(Punkt(83))
            DE.CreateHeatArea(HA8, Material(10), False, eMeshDensity.medium, False)

            Dim HA9 As Poly2 = New Poly2
            HA9.AddPoint(Punkt(90))
            HA9.AddPoint(Punkt(91))
            HA9.AddPoint(Punkt(92))
            HA9.AddPoint(Punkt(93))
            DE.CreateHeatArea(HA9, Material(7), False, eMeshDensity.standard, False)

            Daemmung_einfuegen(DE, Punkt(90), Punkt(93), Punkt(91))

            Dim HA10 As Poly2 = New Poly2
            HA10.AddPoint(Punkt(100))
            HA10.AddPoint(Punkt(101))
            HA10.AddPoint(Punkt(102))
            HA10.AddPoint(Punkt(103))
            DE.CreateHeatArea(HA10, Material(6), False, eMeshDensity.coarse, False)

            Dim HA11 As Poly2 = New Poly2
            HA11.AddPoint(Punkt(110))
            HA11.AddPoint(Punkt(111))
            HA11.AddPoint(Punkt(112))
            HA11.AddPoint(Punkt(113))
            DE.CreateHeatArea(HA11, Material(5), False, eMeshDensity.coarse, False)

            'Randbedingungen

            Dim RB10 As Poly2 = New Poly2
            RB10.AddPoint(Punkt(42))
            RB10.AddPoint(Punkt(43))
            ' Outer edges are outside boundaries and inner edges inside ones, each with its own
            ' colour, text and Psi and f values.
            DE.CreateHeatBoundary(BoundaryType.outside, RB10, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim RB11 As Poly2 = New Poly2
            ' This outside boundary runs over four points, from Punkt(43) through 24 and 25 to 90,
            ' so several edges share one colour, text and set of Psi and f values.
            RB11.AddPoint(Punkt(43))
            RB11.AddPoint(Punkt(24))
            RB11.AddPoint(Punkt(25))
            RB11.AddPoint(Punkt(90))
            DE.CreateHeatBoundary(BoundaryType.outside, RB11, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim RB12 As Poly2 = New Poly2
            ' The two inside boundaries meet at Punkt(10): the first ends there and the second
            ' starts there, so the inside face is split into two parts with separate values.
            RB12.AddPoint(Punkt(111))
            RB12.AddPoint(Punkt(10))
            DE.CreateHeatBoundary(BoundaryType.inside, RB12, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim RB13 As Poly2 = New Poly2
            RB13.AddPoint(Punkt(10))
            RB13.AddPoint(Punkt(11))
            DE.CreateHeatBoundary(BoundaryType.inside, RB13, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim UWert1 As Vector2
            UWert1 = Punkt(200)
            Dim UWert2 As Vector2
            UWert2 = Punkt(201)
            ' U1 uses Wirkungslaenge(1) and U2 Wirkungslaenge(2), with end points Punkt(200/201)
            ' and Punkt(202/203), so the dimension step must fill both lengths and all four
            ' points.
            DE.CreateUValueSection(UWert1, UWert2, "U1", Wirkungslaenge(1), 1)

            Dim UWert3 As Vector2
            UWert3 = Punkt(202)
            Dim UWert4 As Vector2
            UWert4 = Punkt(203)
            DE.CreateUValueSection(UWert3, UWert4, "U2", Wirkungslaenge(2), 1)

            'Berechnungsart einfügen
            Select Case Berechnungsart
                ' Item data 0 and 1 both give a temperature calculation; any value other than 0, 1
                ' or 2 leaves CalculationType as the detail element was created.
                Case 0, 1 'Temperaturverteilung
                    DE.CalculationType = eCalculationType.Temperature
                Case 2 ' Fraktor fRsi

                    DE.CalculationType = eCalculationType.fractor

            End Select

            'Maßkette Dämmung einfügen
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then
                ' Dimension chains are only drawn for the temperature cases 0 and 1, so an fRsi
                ' calculation shows none; the two chains get opposite offsets, 0.3 and -0.3.
                Masskette_einfuegen(DE, Punkt(220), Punkt(221), 0.3, "AAW")

                Masskette_einfuegen(DE, Punkt(222), Punkt(223), -0.3, "AD")

            End If
            'Text einfügen
            Text_einfuegen(DE, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Right)
            'Name einfügen
            Text_einfuegen(DE, Punkt(212), My.Resources.Name_Auswahl_107_012, HAlignment.Right)

            'Fahnen einfügen

            If Beschriftung = True Then
                ' Flags appear only when Beschriftung is True; each joins a start and end point
                ' from Punkt(240) onward with a number, where numbers 1 to 4 carry one code and 5
                ' to 7 the other.
                Fahne_einfuegen(DE, Punkt(240), Punkt(241), "1", "OW")
                Fahne_einfuegen(DE, Punkt(242), Punkt(243), "2", "OW")
                Fahne_einfuegen(DE, Punkt(244), Punkt(245), "3", "OW")
                Fahne_einfuegen(DE, Punkt(246), Punkt(247), "4", "OW")
                Fahne_einfuegen(DE, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(DE, Punkt(250), Punkt(251), "6", "NS")
                Fahne_einfuegen(DE, Punkt(252), Punkt(253), "7", "NS")
            End If

            'einpassen
            DE.ZoomAll()

            ' The new view is activated before the form closes, so closing is the last step and
            ' only happens when every earlier call succeeded.
            Application.OnMdiChildActivate(DE.ParentView)

            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for this detail: enables eight material and thickness rows, proposes a
    ''' material for each, sets three thickness values per row and switches the preview to 108001.
    ''' </summary>
    Private Sub Detail_108001_Setzen()

        Berechungsart_Setzen(1, True, False, False, False, False, False)

        Dim anzahl As Integer
        ' anzahl both enables the rows and bounds the loop below; Material_Vorschlag has slots up
        ' to 10, but 9 and 10 stay Nothing, so raising anzahl without adding proposals would hand
        ' Nothing to InitMaterialSelector.
        anzahl = 8
        Materialauswahl_aktivieren(anzahl)
        Materialdicke_aktivieren(anzahl)

        Dim Material_Vorschlag(10) As IAECMaterial

        ' Proposals are looked up by name in the material database; rows 4 and 6 both get the same
        ' material.
        Material_Vorschlag(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material_Vorschlag(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Vorschlag(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material_Vorschlag(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Vorschlag(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material_Vorschlag(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Vorschlag(7) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material_Vorschlag(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)


        For i = 1 To anzahl
            Auswahl_Material(i).InitMaterialSelector(Material_Vorschlag(i))
        Next

        ' In every call the first value lies between the second and the third, e.g. row 5 with 0.3
        ' inside 0.24 to 0.6.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.2, 0.15, 0.3)
        Materialdicke_8_setzen(0.1, 0.05, 0.3)

        Vorlage_Vorschau(108001)
    End Sub

    Private Sub Detail_108001_Vorschau()
        ' The path is built with backslashes and each one is then swapped for the platform
        ' separator, so the same literal works where the separator differs; Image.FromFile throws
        ' when the picture is missing, and nothing here catches that.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_108001.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Reads eight thicknesses and Neigung from the form, fixes four sizes, picks the overall width
    ''' and fills Punkt and Wirkungslaenge with this detail's coordinates.
    ''' </summary>
    Private Sub Detail_108001_Abmessungen()

        Dim Dicke_Material_1_Wert As Double
        ' CSng parses the text with the current culture and throws on non-numeric input; the
        ' Single result is widened to Double, so each value carries only Single precision.
        Dicke_Material_1_Wert = CSng(Dicke_Material_1.Text)

        Dim Dicke_Material_2_Wert As Double
        Dicke_Material_2_Wert = CSng(Dicke_Material_2.Text)

        Dim Dicke_Material_3_Wert As Double
        Dicke_Material_3_Wert = CSng(Dicke_Material_3.Text)

        Dim Dicke_Material_4_Wert As Double
        Dicke_Material_4_Wert = CSng(Dicke_Material_4.Text)

        Dim Dicke_Material_5_Wert As Double
        Dicke_Material_5_Wert = CSng(Dicke_Material_5.Text)

        Dim Dicke_Material_6_Wert As Double
        Dicke_Material_6_Wert = CSng(Dicke_Material_6.Text)

        Dim Dicke_Material_7_Wert As Double
        Dicke_Material_7_Wert = CSng(Dicke_Material_7.Text)

        Dim Dicke_Material_8_Wert As Double
        Dicke_Material_8_Wert = CSng(Dicke_Material_8.Text)


        Dim Laenge_Blech As Double
        Dim Breite_Blech As Double
        Dim Laenge_Blech_Isolierung As Double
        Dim Abstand_Fenster As Double

        ' These four sizes are fixed, not read from the form: 0.07 and 0.03 are x widths measured
        ' from the outer face of layer 5, while 0.1 and 0.5 are heights added above the top of
        ' layer 3.
        Laenge_Blech = 0.07
        Breite_Blech = 0.1
        Laenge_Blech_Isolierung = 0.03
        Abstand_Fenster = 0.5

        Dim Neigung As Double
        ' Neigung is parsed like the thicknesses and is passed, also with 90, 180 and 270 added,
        ' to Punkt_Polar, Punkt_XWert_Winkel and Punkt_YWert_Winkel below.
        Neigung = CSng(Wert_Neigung.Text)

        Dim Gesamtbreite As Double

        ' Gesamtbreite is three times the sum of thicknesses 4 to 6, but at least 1: with 0.01,
        ' 0.3 and 0.015 the sum 0.325 gives 0.975, so 1 is used; with 0.01, 0.6 and 0.015 it
        ' becomes 1.875.
        If (Dicke_Material_4_Wert + Dicke_Material_5_Wert + Dicke_Material_6_Wert) * 3 > 1 Then
            Gesamtbreite = (Dicke_Material_4_Wert + Dicke_Material_5_Wert + Dicke_Material_6_Wert) * 3
        Else
            Gesamtbreite = 1
        End If
        ' ReDim without Preserve replaces both arrays, so any entry not set below holds its
        ' default value; index 0 of Wirkungslaenge is never filled here.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        'Punktdefinitionen
        'Punkt 1-9 Anschlusslinien
        Punkt(1) = New Vector2(0, 0)
        ' x = 0 is where layer 4 starts, with layers 4 to 6 stacked toward negative x; y = 0 is
        ' the top of layer 1, with layers 1 to 3 stacked toward negative y, so -d1-d2 recurs as
        ' the joint between layers 2 and 3.
        Punkt(2) = New Vector2(0, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(3) = New Vector2(Gesamtbreite, 0)
        Punkt(4) = New Vector2(Gesamtbreite, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke_Material_1_Wert)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(9) = New Vector2(Gesamtbreite, 0 - Dicke_Material_1_Wert)
        Punkt(10) = New Vector2(Gesamtbreite, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert / 2)

        'Punkt 20 bis 89 Materialpunkte
        Punkt(20) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        ' Each group of ten holds the corners of one polygon in drawing order; 20 to 23 span layer
        ' 5 from that joint up by Abstand_Fenster, e.g. with d1 = 0.05 and d2 = 0.05 from y = -0.1
        ' to 0.4.
        Punkt(21) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(22) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(23) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)

        ' Group 30 spans layer 6 and reaches Breite_Blech higher than group 20, up to the joint
        ' height plus 0.6.
        Punkt(30) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(31) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(32) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster + Breite_Blech)
        Punkt(33) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster + Breite_Blech)

        ' Group 40 is the 0.07-wide column starting at the outer face of layer 5, between heights
        ' Abstand_Fenster and Abstand_Fenster + Breite_Blech; group 50 follows directly to the
        ' right with width 0.03.
        Punkt(40) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(41) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(42) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster + Breite_Blech)
        Punkt(43) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster + Breite_Blech)

        Punkt(50) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(51) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(52) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster + Breite_Blech)
        Punkt(53) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster + Breite_Blech)

        ' Group 60 starts with corners at the joint and at Punkt(62), then continues along
        ' Neigung: 63 comes from 62 with Gesamtbreite, 64 from 63 with thickness 4 at Neigung +
        ' 270, and 65 back at Neigung + 180 using the x distance from 64 to 60.
        Punkt(60) = New Vector2(0, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(61) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(62) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(63) = New Vector2(Punkt_Polar(Neigung, Gesamtbreite, Punkt(62)))
        Punkt(64) = New Vector2(Punkt_Polar(Neigung + 270, Dicke_Material_4_Wert, Punkt(63)))
        Punkt(65) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(64).x - Punkt(60).x, Punkt(64)))

        ' Group 80 starts at the same position as 62 and 70, goes along Neigung, steps thickness 7
        ' at Neigung + 90 and returns at Neigung + 180.
        Punkt(80) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        Punkt(81) = New Vector2(Punkt_Polar(Neigung, Gesamtbreite, Punkt(80)))
        Punkt(82) = New Vector2(Punkt_Polar(Neigung + 90, Dicke_Material_7_Wert, Punkt(81)))
        Punkt(83) = New Vector2(Punkt_Polar(Neigung + 180, Gesamtbreite, Punkt(82)))

        Punkt(70) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)
        ' Punkt(71) takes the coordinates of 83 and Punkt(90) those of 82, so groups 70, 80 and 90
        ' meet on identical corner coordinates.
        Punkt(71) = Punkt(83)
        Punkt(72) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(71).x - Punkt(50).x, Punkt(71)))
        Punkt(73) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert + Abstand_Fenster)

        Punkt(90) = Punkt(82)
        Punkt(91) = New Vector2(Punkt_Polar(Neigung + 90, Dicke_Material_8_Wert, Punkt(90)))
        Punkt(92) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(91).x - Punkt(41).x, Punkt(91)))
        Punkt(93) = Punkt(42)

        ' When 92, found from the x distance to Punkt(41), lies lower than Punkt(42), it is
        ' recomputed from the y distance to Punkt(42) instead, and 93 then takes that point rather
        ' than 42.
        If Punkt(92).y < Punkt(42).y Then
            Punkt(92) = New Vector2(Punkt_YWert_Winkel(Neigung + 180, Punkt(91).y - Punkt(42).y, Punkt(91)))
            Punkt(93) = Punkt(92)
        End If
        Punkt(94) = Punkt(53)
        Punkt(95) = Punkt(72)


        'Punkte 100-199 Material-Eckpunkte

        Punkt(100) = New Vector2(0 + Gesamtbreite, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        ' Groups 100 to 130 split the band of layer 3 at x = Gesamtbreite, -d4-d5+0.10,
        ' -d4-d5+0.07, -d4-d5 and -d4-d5-d6, so neighbouring rectangles share their side edges.
        Punkt(101) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(102) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(103) = New Vector2(0 + Gesamtbreite, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)

        Punkt(110) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(111) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(112) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(113) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech + Laenge_Blech_Isolierung, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)


        Punkt(120) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(121) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(122) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(123) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert + Laenge_Blech, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)

        Punkt(130) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(131) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert)
        Punkt(132) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(133) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)

        ' Groups 150, 160 and 170 extend layers 4, 5 and 6 downward from the bottom of layer 3 by
        ' Gesamtbreite.
        Punkt(150) = New Vector2(0, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite)
        Punkt(151) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite)
        Punkt(152) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(153) = New Vector2(0, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)

        Punkt(160) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite)
        Punkt(161) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite)
        Punkt(162) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(163) = New Vector2(0 - Dicke_Material_4_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)

        Punkt(170) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite)
        Punkt(171) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite)
        Punkt(172) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)
        Punkt(173) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert)

        'Punkte 200 Anschluss Kontaktflächen

        Punkt(200) = New Vector2(0, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite / 2)

        ' Punkt(200) and 201 span layers 4 to 6 horizontally, half of Gesamtbreite below layer 3;
        ' 202 and 203 lie Gesamtbreite / 2 back along Neigung + 180 from 64 and 91.
        Punkt(201) = New Vector2(0 - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite / 2)

        Punkt(202) = New Vector2(Punkt_Polar(Neigung + 180, Gesamtbreite / 2, Punkt(64)))
        Punkt(203) = New Vector2(Punkt_Polar(Neigung + 180, Gesamtbreite / 2, Punkt(91)))
        'Punkte 210-219 Resultat/Legende
        Punkt(210) = New Vector2(Gesamtbreite / 2, 0.4)
        Punkt(211) = New Vector2(Gesamtbreite / 2, 0 - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert - Gesamtbreite / 2)
        ' Centred in x between the outer face of layer 6 (Punkt(171)) and Punkt(3) at x =
        ' Gesamtbreite, and 0.3 above Punkt(91).
        Punkt(212) = New Vector2((Punkt(171).x + Punkt(3).x) / 2, Punkt(91).y + 0.3)

        'Punkte 220-239 Eckpunkte
        Punkt(220) = New Vector2(Punkt(171).x, Punkt(171).y)
        ' Punkt(220) copies the bottom outer corner 171, and 221 keeps that x at the height of 92,
        ' so the two differ only in y; 222 and 223 copy 92 and 91.
        Punkt(221) = New Vector2(Punkt(171).x, Punkt(92).y)
        Punkt(222) = New Vector2(Punkt(92).x, Punkt(92).y)
        Punkt(223) = New Vector2(Punkt(91).x, Punkt(91).y)

        'Fahnen
        Punkt(240) = New Vector2(Gesamtbreite / 2 + 0.1, Punkt(3).y - Dicke_Material_1_Wert / 2)
        ' The flags for layers 1 to 3 step their x by 0.08 (0.1, 0.18 and 0.26 right of
        ' Gesamtbreite / 2), start at the middle depth of each layer and end at y = 0.2, since
        ' Punkt(3).y is 0.
        Punkt(241) = New Vector2(Gesamtbreite / 2 + 0.1, Punkt(3).y + 0.2)

        Punkt(242) = New Vector2(Gesamtbreite / 2 + 0.08 * 2.25, Punkt(3).y - Dicke_Material_1_Wert - Dicke_Material_2_Wert / 2)
        Punkt(243) = New Vector2(Gesamtbreite / 2 + 0.08 * 2.25, Punkt(3).y + 0.2)

        Punkt(244) = New Vector2(Gesamtbreite / 2 + 0.08 * 3.25, Punkt(3).y - Dicke_Material_1_Wert - Dicke_Material_2_Wert - Dicke_Material_3_Wert / 2)
        Punkt(245) = New Vector2(Gesamtbreite / 2 + 0.08 * 3.25, Punkt(3).y + 0.2)

        ' The flags for layers 4 to 6 start at the middle of each layer's thickness, e.g. x =
        ' -0.005 for d4 = 0.01, and end at x = 0.125 at heights 0.15, 0.23 and 0.31.
        Punkt(246) = New Vector2(Punkt(1).x - Dicke_Material_4_Wert / 2, 0.08 * 1.875)
        Punkt(247) = New Vector2(Punkt(1).x + 0.125, 0.08 * 1.875)

        Punkt(248) = New Vector2(Punkt(1).x - Dicke_Material_4_Wert - Dicke_Material_5_Wert / 2, 0.08 * 2.875)
        Punkt(249) = New Vector2(Punkt(1).x + 0.125, 0.08 * 2.875)

        Punkt(250) = New Vector2(Punkt(1).x - Dicke_Material_4_Wert - Dicke_Material_5_Wert - Dicke_Material_6_Wert / 2, 0.08 * 3.875)
        Punkt(251) = New Vector2(Punkt(1).x + 0.125, 0.08 * 3.875)

        'Wirkungslängen

        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))

        ' Both lengths are Punkt_Abstand of the pairs 220/221 and 222/223, and they are the only
        ' Wirkungslaenge entries filled here.
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub
End Class
