' Builds thermal-bridge details inside this form: one routine assembles detail 108002 as a
' PsiTherm element, and three routines prepare detail 108003 by setting up its selectors, its
' preview picture and its geometry. The Abmessungen routines fill the form-wide Punkt and
' Wirkungslaenge arrays from the thickness text boxes. Every polygon, boundary, U-value section,
' dimension chain and label in a Bauen routine reads point indices from those arrays, so the
' matching Abmessungen must run first. Materials come from the Auswahl_Material selectors that a
' Setzen routine initialises, and the calculation mode comes from the item data of
' Auswahl_Berechungsart. After a successful build the new view is activated and the form closes
' itself; any exception is reported in a message box and the form stays open.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports System
Imports System.Math

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Creates detail 108002 in the active view in fixed stages: materials, heat areas with
    ''' insulation, boundary conditions, U-value sections, calculation type, dimension chains,
    ''' texts, optional leader labels, then zoom and close. Everything runs inside one Try, so a
    ''' failure midway leaves the elements already created in the view and shows the error instead
    ''' of closing.
    ''' </summary>
    Private Sub Detail_108002_Bauen()

        Try
            ' The mode comes from the item data, not from the list position. It is read once here
            ' and reused both for the calculation type and for the dimension chains further down.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Called before anything else because every polygon, boundary and label below reads
            ' its coordinates from Punkt and the section lengths from Wirkungslaenge.
            Detail_108002_Abmessungen()

            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Detail erzeugen
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            Dim Detail_View_Neu As IView = Application.ActiveView

            ' Creates the PsiTherm element inside the currently active view. When no element comes
            ' back, the routine leaves quietly and the form is not closed.
            Dim Detail_Neu As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Detail_View_Neu, 20)
            If Detail_Neu Is Nothing Then Exit Sub
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Materialien laden
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            Dim Material_Putz As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Both masonry variables and the insulation variable read selector 2, so the two wall
            ' areas below always share one material.
            Dim Material_Mauerwerk_1 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Mauerwerk_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Betonstuerz As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_Bodenplatte As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_Dach_1 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_Dach_2 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material_Stahl As IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim Material_Holz As IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim Material_Attika As IAECMaterial = Auswahl_Material(9).AecMaterial
            Dim Material_Kies As IAECMaterial = Auswahl_Material(0).AecMaterial

            ' Taken from a second selector list, separate from Auswahl_Material; this material is
            ' used for the area spanned by points 70 to 73.
            Dim Material_Pappe As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial


            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Verlauf der Schichtungen im Detail
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------


            Dim Heatarea1 As New Poly2

            ' The order of the AddPoint calls defines the outline, so corners are added in
            ' sequence around the area.
            Heatarea1.AddPoint(Punkt(5))
            Heatarea1.AddPoint(Punkt(6))
            Heatarea1.AddPoint(Punkt(9))
            Heatarea1.AddPoint(Punkt(3))

            ' Mesh density is chosen per area: Medium here and for ebene_2 and points 70 to 73,
            ' Normal for ebene_1 and three other areas, and Fine for the rest.
            Detail_Neu.CreateHeatArea(Heatarea1, Material_Putz, False, eMeshDensity.Medium, False)

            Dim ebene_1 As New Poly2

            ebene_1.AddPoint(Punkt(1))
            ebene_1.AddPoint(Punkt(2))
            ebene_1.AddPoint(Punkt(8))
            ebene_1.AddPoint(Punkt(5))

            Detail_Neu.CreateHeatArea(ebene_1, Material_Mauerwerk_1, False, eMeshDensity.Normal, False)

            ' Insulation is inserted right after the area it belongs to, using three of that
            ' area's outline points (1, 2 and 5 of ebene_1).
            Daemmung_einfuegen(Detail_Neu, Punkt(1), Punkt(2), Punkt(5))

            Dim ebene_2 As New Poly2

            ebene_2.AddPoint(Punkt(6))
            ebene_2.AddPoint(Punkt(8))
            ebene_2.AddPoint(Punkt(4))
            ebene_2.AddPoint(Punkt(9))

            Detail_Neu.CreateHeatArea(ebene_2, Material_Mauerwerk_2, False, eMeshDensity.Medium, False)

            Daemmung_einfuegen(Detail_Neu, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(Detail_Neu, Punkt(7), Punkt(10), Punkt(9))

            Dim Betonstuerz_poly2 As New Poly2

            Betonstuerz_poly2.AddPoint(Punkt(100))
            Betonstuerz_poly2.AddPoint(Punkt(101))
            Betonstuerz_poly2.AddPoint(Punkt(102))
            Betonstuerz_poly2.AddPoint(Punkt(103))

            Detail_Neu.CreateHeatArea(Betonstuerz_poly2, Material_Betonstuerz, False, eMeshDensity.Fine, False)

            Dim Bodenplatte_poly2 As New Poly2

            Bodenplatte_poly2.AddPoint(Punkt(20))
            Bodenplatte_poly2.AddPoint(Punkt(21))
            Bodenplatte_poly2.AddPoint(Punkt(22))
            Bodenplatte_poly2.AddPoint(Punkt(23))

            Detail_Neu.CreateHeatArea(Bodenplatte_poly2, Material_Dach_1, False, eMeshDensity.Fine, False)

            Dim Wand_nicht_beheizt As New Poly2

            Wand_nicht_beheizt.AddPoint(Punkt(140))
            Wand_nicht_beheizt.AddPoint(Punkt(141))
            Wand_nicht_beheizt.AddPoint(Punkt(142))
            Wand_nicht_beheizt.AddPoint(Punkt(143))

            Detail_Neu.CreateHeatArea(Wand_nicht_beheizt, Material_Dach_2, False, eMeshDensity.Fine, False)

            ' Passes the four corners of the area above, but in the order 141, 142, 140, 143
            ' rather than the outline order, so an edit to the outline does not carry over here
            ' automatically.
            Daemmung_einfuegen(Detail_Neu, Punkt(141), Punkt(142), Punkt(140), Punkt(143))

            Dim Ortbruststein_poly2 As New Poly2

            Ortbruststein_poly2.AddPoint(Punkt(180))
            Ortbruststein_poly2.AddPoint(Punkt(181))
            Ortbruststein_poly2.AddPoint(Punkt(182))
            Ortbruststein_poly2.AddPoint(Punkt(183))

            Detail_Neu.CreateHeatArea(Ortbruststein_poly2, Material_Stahl, False, eMeshDensity.Normal, False)

            Dim Trassenbretter_und_Attika As New Poly2

            Trassenbretter_und_Attika.AddPoint(Punkt(60))
            Trassenbretter_und_Attika.AddPoint(Punkt(61))
            Trassenbretter_und_Attika.AddPoint(Punkt(62))
            Trassenbretter_und_Attika.AddPoint(Punkt(63))
            Trassenbretter_und_Attika.AddPoint(Punkt(64))
            Trassenbretter_und_Attika.AddPoint(Punkt(65))

            Detail_Neu.CreateHeatArea(Trassenbretter_und_Attika, Material_Bodenplatte, False, eMeshDensity.Normal, False)

            Dim Wolfensparren As New Poly2

            Wolfensparren.AddPoint(Punkt(80))
            Wolfensparren.AddPoint(Punkt(81))
            Wolfensparren.AddPoint(Punkt(82))
            Wolfensparren.AddPoint(Punkt(83))

            Detail_Neu.CreateHeatArea(Wolfensparren, Material_Holz, False, eMeshDensity.Fine, False)

            Dim Kies As New Poly2

            Kies.AddPoint(Punkt(70))
            Kies.AddPoint(Punkt(71))
            Kies.AddPoint(Punkt(72))
            Kies.AddPoint(Punkt(73))

            Detail_Neu.CreateHeatArea(Kies, Material_Pappe, False, eMeshDensity.Medium, False)

            Dim Dachaufbau As New Poly2

            Dachaufbau.AddPoint(Punkt(90))
            Dachaufbau.AddPoint(Punkt(91))
            Dachaufbau.AddPoint(Punkt(92))
            Dachaufbau.AddPoint(Punkt(93))

            Detail_Neu.CreateHeatArea(Dachaufbau, Material_Attika, False, eMeshDensity.Fine, False)

            ' Again the four corners of the preceding area, given as 90, 91, 93, 92 instead of the
            ' outline order 90 to 93.
            Daemmung_einfuegen(Detail_Neu, Punkt(90), Punkt(91), Punkt(93), Punkt(92))


            Dim Wand_nicht_beheizt_ebene_1 As New Poly2

            Wand_nicht_beheizt_ebene_1.AddPoint(Punkt(150))
            Wand_nicht_beheizt_ebene_1.AddPoint(Punkt(151))
            Wand_nicht_beheizt_ebene_1.AddPoint(Punkt(152))
            Wand_nicht_beheizt_ebene_1.AddPoint(Punkt(153))

            Detail_Neu.CreateHeatArea(Wand_nicht_beheizt_ebene_1, Material_Bodenplatte, False, eMeshDensity.Normal, False)

            Dim Wand_nicht_beheizt_ebene_2 As New Poly2

            Wand_nicht_beheizt_ebene_2.AddPoint(Punkt(160))
            Wand_nicht_beheizt_ebene_2.AddPoint(Punkt(161))
            Wand_nicht_beheizt_ebene_2.AddPoint(Punkt(162))
            Wand_nicht_beheizt_ebene_2.AddPoint(Punkt(163))

            Detail_Neu.CreateHeatArea(Wand_nicht_beheizt_ebene_2, Material_Dach_1, False, eMeshDensity.Fine, False)

            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Randbedingungen konfigurieren
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------

            Dim Aussen_1 As New Poly2

            ' The outside boundary runs from 180 to 183 and then continues from 183 to 92 in a
            ' second segment, so the two outside conditions meet at point 183.
            Aussen_1.AddPoint(Punkt(180))
            Aussen_1.AddPoint(Punkt(183))

            Detail_Neu.CreateHeatBoundary(BoundaryType.outside, Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Aussen_2 As New Poly2

            Aussen_2.AddPoint(Punkt(183))
            Aussen_2.AddPoint(Punkt(92))

            Detail_Neu.CreateHeatBoundary(BoundaryType.outside, Aussen_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)


            Dim Innen_1 As New Poly2

            ' Inside boundaries are open polylines; this one has three points and bends once at
            ' point 65.
            Innen_1.AddPoint(Punkt(1))
            Innen_1.AddPoint(Punkt(65))
            Innen_1.AddPoint(Punkt(64))

            Detail_Neu.CreateHeatBoundary(BoundaryType.inside, Innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Innen_2 As New Poly2

            Innen_2.AddPoint(Punkt(1))
            Innen_2.AddPoint(Punkt(3))

            Detail_Neu.CreateHeatBoundary(BoundaryType.inside, Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Innen_3 As New Poly2

            Innen_3.AddPoint(Punkt(150))
            Innen_3.AddPoint(Punkt(153))
            Innen_3.AddPoint(Punkt(103))

            ' Innen_3 reuses every RB_Innen_2 setting, so changing those fields changes both
            ' inside boundaries.
            Detail_Neu.CreateHeatBoundary(BoundaryType.inside, Innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Flächenabschnitte definieren
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------

            Dim Flaeche_1_p1 As Vector2 = Punkt(200)
            Dim Flaeche_1_p2 As Vector2 = Punkt(201)

            ' Each U-value section is a line between two points, labelled U1 or U2, and it takes
            ' the Wirkungslaenge entry with the same index as its label.
            Detail_Neu.CreateUValueSection(Flaeche_1_p1, Flaeche_1_p2, "U1", Wirkungslaenge(1), 1)

            Dim Flaeche_2_p1 As Vector2 = Punkt(202)
            Dim Flaeche_2_p2 As Vector2 = Punkt(203)

            Detail_Neu.CreateUValueSection(Flaeche_2_p1, Flaeche_2_p2, "U2", Wirkungslaenge(2), 1)

            ' Berechnungsart is also tested below for the dimension chains, so both places must agree on
            ' which values count as 0 and 1.
            Select Case Berechnungsart

                ' Modes 0 and 1 both select PsiAndSuspendUor. Any other value leaves the element's
                ' calculation type as it was created.
                Case 0, 1
                    Detail_Neu.CalculationType = eCalculationType.PsiAndSuspendUor
                Case 2
                    Detail_Neu.CalculationType = eCalculationType.PsiAndUor

            End Select

            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Masskette und Fahne einfügen
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                ' Both chains use the same -0.3 offset on the point pairs 220/221 and 222/223; in
                ' mode 2 no chains are drawn.
                Masskette_einfuegen(Detail_Neu, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(Detail_Neu, Punkt(222), Punkt(223), -0.3, "AD")
            End If
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Texte und Beschriftung einfügen
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------

            Text_einfuegen(Detail_Neu, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            ' The same heated-room text is placed at both point 210 and point 211, so both Punkt
            ' entries must be set.
            Text_einfuegen(Detail_Neu, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)

            Text_einfuegen(Detail_Neu, Punkt(212), My.Resources.Name_Auswahl_108_002, HAlignment.Center)

            If Beschriftung = True Then
                ' Seven leader labels, each drawn from a start point to an end point; labels 1 to
                ' 3 share one code and labels 4 to 7 another.
                Fahne_einfuegen(Detail_Neu, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(Detail_Neu, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(Detail_Neu, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(Detail_Neu, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(Detail_Neu, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(Detail_Neu, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(Detail_Neu, Punkt(252), Punkt(253), "7", "WO")
            End If
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            ' Alles zoomen und Abschluss
            '---------------------------------------------------------------------
            '---------------------------------------------------------------------
            Detail_Neu.ZoomAll()
            ' Makes the host treat the new detail's parent view as the activated MDI child before
            ' the form goes away.
            Application.OnMdiChildActivate(Detail_Neu.ParentView)


            ' Reached only when every step above succeeded.
            Close()

        Catch excep As Exception
            ' Shows the message and the stack trace together; the form remains open.
            MsgBox(excep.Message + " / " + excep.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Prepares the form for detail 108003: the calculation-type options, five material selectors
    ''' with defaults from the material database, five thickness ranges, and then the preview.
    ''' </summary>
    Private Sub Detail_108003_Setzen()

        Dim i As Integer


        ' Eleven slots, 0 to 10, indexed like the selectors; slot 0 and the slots above 5 stay
        ' empty here.
        Dim Material() As IAECMaterial = New IAECMaterial(10) {}

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' This count drives the selector activation, the thickness fields and the loop below, so
        ' all three stay in step when it changes.
        Dim Anzahl_Materialauswahl As Integer = 5

        Materialauswahl_aktivieren(Anzahl_Materialauswahl)

        Materialdicke_aktivieren(Anzahl_Materialauswahl)

        ' Materials are looked up by the names held in these fields. Slots 1 and 3 use the same
        ' Putz name, so both plaster selectors start with the same material.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)


        ' Initialises selectors 1 to 5 only; array index 0 is never passed.
        For i = 1 To Anzahl_Materialauswahl

            Auswahl_Material(i).InitMaterialSelector(Material(i))

        Next

        ' Each call gets three values written as centimetres divided by 100, for example 17.5 /
        ' 100 = 0.175. That is the same scale as the fixed lengths such as 0.07 in
        ' Detail_108003_Abmessungen, and in every call the first value lies between the other two.
        Materialdicke_1_setzen(1 / 100, 0.2 / 100, 5 / 100)
        Materialdicke_2_setzen(30 / 100, 17.5 / 100, 60 / 100)
        Materialdicke_3_setzen(1.5 / 100, 0.2 / 100, 5 / 100)
        Materialdicke_4_setzen(20 / 100, 15 / 100, 30 / 100)
        Materialdicke_5_setzen(10 / 100, 5 / 100, 30 / 100)

        ' Hands the detail number to the preview handling once the inputs are set.
        Vorlage_Vorschau(108003)

    End Sub

    Private Sub Detail_108003_Vorschau()


        ' Backslashes are replaced with the platform separator so the path also works where it is
        ' '/'. Image.FromFile throws if the file is missing, and there is no Try here.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\" & "Bild_108003.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Computes all coordinates for detail 108003 from the five thicknesses and stores them in
    ''' Punkt, plus the two section lengths in Wirkungslaenge. The origin is the inner corner of
    ''' layer 1; the wall layers extend to negative x and downward, and the roof bands extend
    ''' upward.
    ''' </summary>
    Private Sub Detail_108003_Abmessungen()

        ' Text is converted to Single and then widened to Double, so each thickness carries Single
        ' rounding (0.3 becomes about 0.30000001). Empty or non-numeric text throws
        ' InvalidCastException, and this routine does not catch it.
        Dim d1 As Double = CType(Dicke_Material_1.Text, Single) 'Putz
        Dim d2 As Double = CType(Dicke_Material_2.Text, Single) 'YTONG
        Dim d3 As Double = CType(Dicke_Material_3.Text, Single) 'Putz
        Dim d4 As Double = CType(Dicke_Material_4.Text, Single)
        Dim d5 As Double = CType(Dicke_Material_5.Text, Single)

        ' Fixed lengths on the same scale as the thicknesses. d6 moves a split in the d4 band to
        ' the left of layer 1, and the other three set the widths of the strips near the wall.
        Dim d6 As Double = 0.07
        Dim d_traufplatte As Double = 0.08
        Dim d_schalung As Double = 0.07
        Dim d_Pappe As Double = 0.03

        Dim a As Double
        ' The side length a is three times the total wall thickness, but at least 1.0. With d1 =
        ' 0.01, d2 = 0.30 and d3 = 0.015 the product is 0.975, so a = 1.0; with d2 = 0.60 it is
        ' 1.875, so a = 1.875.
        If (d1 + d2 + d3) * 3 > 1.0 Then
            a = (d1 + d2 + d3) * 3
        Else
            a = 1.0
        End If

        ' ReDim without Preserve discards the points of any earlier detail. Wirkungslaenge gets
        ' indices 0 to 2, of which only 1 and 2 are filled.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Points 0 to 5 outline layer 1 as an L: a vertical leg from y = -a to d1 between x = -d1
        ' and 0, and a horizontal leg from x = 0 to a between y = 0 and d1.
        Punkt(0) = New Vector2(0 + 0, 0 + 0)
        Punkt(1) = New Vector2(0 + a, 0 + 0)
        Punkt(2) = New Vector2(0 + a, 0 + d1)
        Punkt(3) = New Vector2(0 - d1, 0 + d1)
        Punkt(4) = New Vector2(0 - d1, 0 - a)
        Punkt(5) = New Vector2(0 + 0, 0 - a)

        ' Layer 2 spans x from -d1 to -d1-d2 and y from -a to d1; point 10 coincides with point 3.
        Punkt(10) = New Vector2(0 - d1, 0 + d1)
        Punkt(11) = New Vector2(0 - d1 - d2, 0 + d1)
        Punkt(12) = New Vector2(0 - d1 - d2, 0 - a)
        Punkt(13) = New Vector2(0 - d1, 0 - a)

        ' Layer 3 runs the full height, from -a up to the top of the roof bands at d1+d4+d5.
        Punkt(30) = New Vector2(0 - d1 - d2, 0 + d1 + d4 + d5)
        Punkt(31) = New Vector2(0 - d1 - d2 - d3, 0 + d1 + d4 + d5)
        Punkt(32) = New Vector2(0 - d1 - d2 - d3, 0 - a)
        Punkt(33) = New Vector2(0 - d1 - d2, 0 - a)

        ' The d4 band above layer 1 is split at x = -d1-d6. Points 50 to 53 reach the right edge
        ' a, and points 60 to 63 reach left as far as the strips at 110 to 123.
        Punkt(50) = New Vector2(0 - d1 - d6, 0 + d1)
        Punkt(51) = New Vector2(0 + a, 0 + d1)
        Punkt(52) = New Vector2(0 + a, 0 + d1 + d4)
        Punkt(53) = New Vector2(0 - d1 - d6, 0 + d1 + d4)

        Punkt(60) = New Vector2(0 - d1 - d6, 0 + d1)
        Punkt(61) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe, 0 + d1)
        Punkt(62) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe, 0 + d1 + d4)
        Punkt(63) = New Vector2(0 - d1 - d6, 0 + d1 + d4)

        ' The d5 band is split from right to left into 70 to 73 (0.2 wide), 90 to 93
        ' (d_traufplatte wide), 80 to 83, and 100 to 103 (d_traufplatte wide, next to the strips).
        Punkt(70) = New Vector2(0 + a, 0 + d1 + d4)
        Punkt(71) = New Vector2(0 + a - 0.2, 0 + d1 + d4)
        Punkt(72) = New Vector2(0 + a - 0.2, 0 + d1 + d4 + d5)
        Punkt(73) = New Vector2(0 + a, 0 + d1 + d4 + d5)

        ' With a = 1.0, d1 = 0.01 and d2 = 0.30, this area runs from x = -0.13 to x = 0.72.
        Punkt(80) = New Vector2(0 + a - 0.2 - d_traufplatte, 0 + d1 + d4)
        Punkt(81) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe + d_traufplatte, 0 + d1 + d4)
        Punkt(82) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe + d_traufplatte, 0 + d1 + d4 + d5)
        Punkt(83) = New Vector2(0 + a - 0.2 - d_traufplatte, 0 + d1 + d4 + d5)

        Punkt(90) = New Vector2(0 + a - 0.2, 0 + d1 + d4)
        Punkt(91) = New Vector2(0 + a - 0.2 - d_traufplatte, 0 + d1 + d4)
        Punkt(92) = New Vector2(0 + a - 0.2 - d_traufplatte, 0 + d1 + d4 + d5)
        Punkt(93) = New Vector2(0 + a - 0.2, 0 + d1 + d4 + d5)

        Punkt(100) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe + d_traufplatte, 0 + d1 + d4)
        Punkt(101) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe, 0 + d1 + d4)
        Punkt(102) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe, 0 + d1 + d4 + d5)
        Punkt(103) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe + d_traufplatte, 0 + d1 + d4 + d5)

        ' Two full-height strips above layer 2, from y = d1 to d1+d4+d5: 120 to 123 is d_schalung
        ' wide starting at x = -d1-d2, and 110 to 113 is d_Pappe wide next to it.
        Punkt(110) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe, 0 + d1)
        Punkt(111) = New Vector2(0 - d1 - d2 + d_schalung, 0 + d1)
        Punkt(112) = New Vector2(0 - d1 - d2 + d_schalung, 0 + d1 + d4 + d5)
        Punkt(113) = New Vector2(0 - d1 - d2 + d_schalung + d_Pappe, 0 + d1 + d4 + d5)

        Punkt(120) = New Vector2(0 - d1 - d2 + d_schalung, 0 + d1)
        Punkt(121) = New Vector2(0 - d1 - d2, 0 + d1)
        Punkt(122) = New Vector2(0 - d1 - d2, 0 + d1 + d4 + d5)
        Punkt(123) = New Vector2(0 - d1 - d2 + d_schalung, 0 + d1 + d4 + d5)

        ' U-value section lines: 200 to 201 crosses all three wall layers at y = -a/2, and 202 to
        ' 203 crosses the roof bands at x = a/2.
        Punkt(200) = New Vector2(0 + 0, 0 - a / 2)
        Punkt(201) = New Vector2(0 - d1 - d2 - d3, 0 - a / 2)
        Punkt(202) = New Vector2(0 + a / 2, 0 + 0)
        Punkt(203) = New Vector2(0 + a / 2, 0 + d1 + d4 + d5)

        Punkt(210) = New Vector2(a / 2, 0 - a / 2)

        ' The title point is centred between the outer wall face and the right edge, 0.5 above the
        ' top.
        Punkt(212) = New Vector2(((Punkt(31).x + Punkt(70).x) / 2), Punkt(73).y + 0.5)

        ' Dimension chain end points: 220 to 221 runs along the outer face of layer 3 from bottom
        ' to top, and 222 to 223 runs along the top from that corner to the right edge.
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y)
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(73).y)

        ' Leader pairs start mid-thickness in layers 1, 2 and 3 and end at x = 0.125. Their
        ' heights step by 0.08 (0.10, 0.18 and 0.26 above -a/2) so the lines stay apart.
        Punkt(240) = New Vector2(Punkt(0).x - d1 / 2, 0 - a / 2 + 0.1)
        Punkt(241) = New Vector2(Punkt(0).x + 0.125, 0 - a / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(0).x - d1 - d2 / 2, 0 - a / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.125, 0 - a / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(0).x - d1 - d2 - d3 / 2, 0 - a / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.125, 0 - a / 2 + 0.26)

        ' The leaders for the d4 and d5 bands start mid-band and end 0.2 below the origin, at x =
        ' a/2 plus 0.1 and plus 0.18.
        Punkt(246) = New Vector2(a / 2 + 0.1, Punkt(1).y + d1 + d4 / 2)
        Punkt(247) = New Vector2(a / 2 + 0.1, Punkt(1).y - 0.2)
        Punkt(248) = New Vector2(a / 2 + 0.18, Punkt(1).y + d1 + d4 + d5 / 2)
        Punkt(249) = New Vector2(a / 2 + 0.18, Punkt(1).y - 0.2)

        ' Both pairs are axis-aligned. 220/221 spans y from -a to d1+d4+d5, which is 1.31 with a =
        ' 1.0, d1 = 0.01, d4 = 0.2 and d5 = 0.1. 222/223 spans x from -d1-d2-d3 to a at equal
        ' height.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))


    End Sub


End Class
