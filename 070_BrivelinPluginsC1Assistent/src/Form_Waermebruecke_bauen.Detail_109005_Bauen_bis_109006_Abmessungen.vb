' Turns layer thicknesses and material choices from the form into a two-dimensional thermal-bridge
' model in a PsiTherm view. The routines here do one of three jobs for a detail: prepare the form
' (materials, thickness values, preview), compute a numbered point table in the form-level Punkt
' array plus effective lengths in Wirkungslaenge, or build the model from those points.
' Detail_109005_Bauen calls its dimension routine first, so every polygon, boundary, text and flag
' it creates reads freshly computed points. Detail_109006_Abmessungen reads the thickness text
' boxes directly and replaces Punkt and Wirkungslaenge for that detail.
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyCore
Imports Torvolio.CaltaRa
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports AEC = Torvolio.CaltaRa
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Musterzeichnung Wand Decke
    Private Sub Detail_109005_Bauen()
        ' Builds detail 109005 in five stages: recompute the point table, open a new PsiTherm
        ' view, fill it with material areas, boundaries and U-value sections, add texts and
        ' optional flags, then show the view and close this form. An exception in any step is
        ' caught below and shown with its message and stack trace, and the form then stays open.
        Try

            ' The item data of the selected entry, not its list position, drives both the Select
            ' Case and the dimension-chain check further down.
            Dim Abfrage_Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt index is read, because it fills the point table that every
            ' polygon, boundary and label below uses.
            Detail_109005_Abmessungen()


            Dim CView = CyCore.Application.ActiveView
            ' If no view is created, the sub leaves without a message and with the form still
            ' open.
            Dim PTDetail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(CView, 20)
            If PTDetail Is Nothing Then Exit Sub

            ' Materials are taken by selector index, and Daemmung and Mauerwerk_Leicht both read
            ' selector 2; Luft comes from the hidden selector list.
            Dim Estrich = Auswahl_Material(1).AecMaterial
            Dim Daemmung = Auswahl_Material(2).AecMaterial
            Dim Mauerwerk_Leicht = Auswahl_Material(2).AecMaterial
            Dim Rohbeton = Auswahl_Material(3).AecMaterial
            Dim Putz = Auswahl_Material(4).AecMaterial
            Dim Mauerwerk = Auswahl_Material(5).AecMaterial
            Dim Klinker = Auswahl_Material(6).AecMaterial
            Dim Linoleum = Auswahl_Material(7).AecMaterial
            Dim Schwimmbadfliesen = Auswahl_Material(8).AecMaterial
            Dim Fliesen = Auswahl_Material(0).AecMaterial
            Dim Luft = Auswahl_Material_unsichtbar(3).AecMaterial

            '1. Neues Polygon mit 4 Eckpunkten erzeugen und zur PolyStruktur adden
            Dim PolyEstrich As New Torvolio.CyMath.Geo2D.Poly2
            ' The area outline follows the order of the AddPoint calls, so the order of corners
            ' matters as much as the indices.
            PolyEstrich.AddPoint(Punkt(5))
            PolyEstrich.AddPoint(Punkt(6))
            PolyEstrich.AddPoint(Punkt(9))
            PolyEstrich.AddPoint(Punkt(3))

            ' Mesh density is chosen per area: Fine for the areas given Rohbeton, Mauerwerk and
            ' Linoleum, Coarse for those given Daemmung, Putz and Klinker, and Normal for the
            ' rest.
            PTDetail.CreateHeatArea(PolyEstrich, Estrich, False, eMeshDensity.Normal, False)

            Dim PolyBeton As New Torvolio.CyMath.Geo2D.Poly2
            PolyBeton.AddPoint(Punkt(1))
            PolyBeton.AddPoint(Punkt(2))
            PolyBeton.AddPoint(Punkt(8))
            PolyBeton.AddPoint(Punkt(5))

            PTDetail.CreateHeatArea(PolyBeton, Daemmung, False, eMeshDensity.Coarse, False)

            ' Points 1, 2 and 5 are corners of PolyBeton, the area this insulation call refers to.
            Daemmung_einfuegen(PTDetail, Punkt(1), Punkt(2), Punkt(5))


            Dim PolyEstrich2 As New Torvolio.CyMath.Geo2D.Poly2
            PolyEstrich2.AddPoint(Punkt(6))
            PolyEstrich2.AddPoint(Punkt(8))
            PolyEstrich2.AddPoint(Punkt(4))
            PolyEstrich2.AddPoint(Punkt(9))
            PTDetail.CreateHeatArea(PolyEstrich2, Mauerwerk_Leicht, False, eMeshDensity.Normal, False)

            Daemmung_einfuegen(PTDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(PTDetail, Punkt(7), Punkt(10), Punkt(9))


            Dim PolyStahlbeton As New Torvolio.CyMath.Geo2D.Poly2
            PolyStahlbeton.AddPoint(Punkt(20))
            PolyStahlbeton.AddPoint(Punkt(21))
            PolyStahlbeton.AddPoint(Punkt(22))
            PolyStahlbeton.AddPoint(Punkt(23))
            PolyStahlbeton.AddPoint(Punkt(24))
            PolyStahlbeton.AddPoint(Punkt(25))


            PTDetail.CreateHeatArea(PolyStahlbeton, Rohbeton, False, eMeshDensity.Fine, False)

            Dim PolyPutz As New Torvolio.CyMath.Geo2D.Poly2
            PolyPutz.AddPoint(Punkt(30))
            PolyPutz.AddPoint(Punkt(31))
            PolyPutz.AddPoint(Punkt(32))
            PolyPutz.AddPoint(Punkt(33))
            PolyPutz.AddPoint(Punkt(34))
            PolyPutz.AddPoint(Punkt(35))

            PTDetail.CreateHeatArea(PolyPutz, Putz, False, eMeshDensity.Coarse, False)

            Dim PolyMauerwerk As New Torvolio.CyMath.Geo2D.Poly2
            PolyMauerwerk.AddPoint(Punkt(40))
            PolyMauerwerk.AddPoint(Punkt(41))
            PolyMauerwerk.AddPoint(Punkt(42))
            PolyMauerwerk.AddPoint(Punkt(43))

            PTDetail.CreateHeatArea(PolyMauerwerk, Mauerwerk, False, eMeshDensity.Fine, False)


            Dim PolyFliesen As New Torvolio.CyMath.Geo2D.Poly2
            PolyFliesen.AddPoint(Punkt(60))
            PolyFliesen.AddPoint(Punkt(61))
            PolyFliesen.AddPoint(Punkt(62))
            PolyFliesen.AddPoint(Punkt(63))
            PolyFliesen.AddPoint(Punkt(64))
            PolyFliesen.AddPoint(Punkt(65))


            PTDetail.CreateHeatArea(PolyFliesen, Klinker, False, eMeshDensity.Coarse, False)

            Dim PolyLuft As New Torvolio.CyMath.Geo2D.Poly2
            PolyLuft.AddPoint(Punkt(80))
            PolyLuft.AddPoint(Punkt(81))
            PolyLuft.AddPoint(Punkt(82))
            PolyLuft.AddPoint(Punkt(83))

            ' This is the only CreateHeatArea call whose last argument is True; the other eight
            ' pass False.
            PTDetail.CreateHeatArea(PolyLuft, Schwimmbadfliesen, False, eMeshDensity.Normal, True)


            Dim PolyStahlbeton2 As New Torvolio.CyMath.Geo2D.Poly2
            PolyStahlbeton2.AddPoint(Punkt(70))
            PolyStahlbeton2.AddPoint(Punkt(71))
            PolyStahlbeton2.AddPoint(Punkt(72))
            PolyStahlbeton2.AddPoint(Punkt(73))

            PTDetail.CreateHeatArea(PolyStahlbeton2, Linoleum, False, eMeshDensity.Fine, False)

            ' This call passes four points, all corners of PolyStahlbeton2, in an order that
            ' differs from the polygon's own order.
            Daemmung_einfuegen(PTDetail, Punkt(72), Punkt(73), Punkt(71), Punkt(70))

            'WWAussenband_70_111
            Dim Poly_WWB_Aussen As New Poly2
            Poly_WWB_Aussen.AddPoint(Punkt(71))
            Poly_WWB_Aussen.AddPoint(Punkt(70))
            Poly_WWB_Aussen.AddPoint(Punkt(61))
            Poly_WWB_Aussen.AddPoint(Punkt(62))
            Poly_WWB_Aussen.AddPoint(Punkt(82))
            ' The outside boundary shares points 71 and 70 with PolyStahlbeton2, 61 and 62 with
            ' PolyFliesen, and 82 with PolyLuft. The RB_Aussen_1 set supplies its colour, text and
            ' psi and f values.
            PTDetail.CreateHeatBoundary(BoundaryType.outside, Poly_WWB_Aussen, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'wwb_innen_1_24_25
            Dim Poli_WWB_Innen_1 As New Poly2
            Poli_WWB_Innen_1.AddPoint(Punkt(24))
            Poli_WWB_Innen_1.AddPoint(Punkt(25))
            PTDetail.CreateHeatBoundary(BoundaryType.inside, Poli_WWB_Innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            'WWB_Innen_2_1_3
            Dim Poli_WWB_Innen_2 As New Poly2
            Poli_WWB_Innen_2.AddPoint(Punkt(1))
            Poli_WWB_Innen_2.AddPoint(Punkt(3))
            PTDetail.CreateHeatBoundary(BoundaryType.inside, Poli_WWB_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'WWB_Innen_2_
            Dim Poli_WWB_Innen_3 As New Poly2
            Poli_WWB_Innen_3.AddPoint(Punkt(1))
            Poli_WWB_Innen_3.AddPoint(Punkt(31))
            Poli_WWB_Innen_3.AddPoint(Punkt(32))
            Poli_WWB_Innen_3.AddPoint(Punkt(81))
            ' This third inside boundary reuses the RB_Innen_2 parameter set, so boundaries 2 and
            ' 3 carry the same colour, text and values.
            PTDetail.CreateHeatBoundary(BoundaryType.inside, Poli_WWB_Innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            'U-Werte Ermittlung
            PTDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            ' Each section runs between two points and carries the effective length that the
            ' dimension routine stored in the matching Wirkungslaenge slot.
            PTDetail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)
            'Berechnungsart
            Select Case Abfrage_Berechnungsart
                Case 0, 1 'Geometrie/Temperatur, Temperatur
                    PTDetail.CalculationType = PsiTherm.eCalculationType.UValue
                Case 2 'Transmission
                    PTDetail.CalculationType = PsiTherm.eCalculationType.ISOhoerig
            End Select

            ' Same condition as Case 0, 1: dimension chains are drawn only for those two types,
            ' each offset by -0.15.
            If Abfrage_Berechnungsart >= 0 AndAlso Abfrage_Berechnungsart <= 1 Then
                Masskette_einfuegen(PTDetail, Punkt(220), Punkt(221), -0.15)
                Masskette_einfuegen(PTDetail, Punkt(222), Punkt(223), -0.15)
            End If

            Text_einfuegen(PTDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(PTDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)

            Text_einfuegen(PTDetail, Punkt(212), My.Resources.Name_Auswahl_109_005, HAlignment.Center)

            If Beschriftung = True Then
                Fahne_einfuegen(PTDetail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(PTDetail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(PTDetail, Punkt(244), Punkt(245), "3", "SN")
                Fahne_einfuegen(PTDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PTDetail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(PTDetail, Punkt(250), Punkt(251), "6", "WO")
                ' The labels are swapped here: flag "8" uses points 252/253 and flag "7" uses
                ' 254/255.
                Fahne_einfuegen(PTDetail, Punkt(252), Punkt(253), "8", "WO")
                Fahne_einfuegen(PTDetail, Punkt(254), Punkt(255), "7", "SN")
            End If

            ' Close runs last, so a failure in any step above leaves the form open behind the
            ' error message.
            PTDetail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(PTDetail.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 109006. Seven material selectors are initialised from database
    ''' lookups, each of seven thickness setters gets three values, and Vorlage_Vorschau is called
    ''' with the detail number.
    ''' </summary>
    Private Sub Detail_109006_Setzen()

        Dim Anzahl_Matsel As Integer ' Anzahl von Materialauswahl

        Dim Point_Material As Integer
        ' Slots 0 to 10 exist, but only 1 to 7 are filled and read; the loop starts at 1 to match
        ' the Auswahl_Material numbering used here.
        Dim Mat_Typ(10) As AEC.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anzahl_Matsel = 7
        Materialauswahl_aktivieren(Anzahl_Matsel)
        Materialdicke_aktivieren(Anzahl_Matsel)

        Mat_Typ(1) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Mat_Typ(2) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Mat_Typ(3) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Mat_Typ(4) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Mat_Typ(5) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        ' Selectors 4 and 6 both start with Material_Putz.
        Mat_Typ(6) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Mat_Typ(7) = AEC.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)

        For Point_Material = 1 To Anzahl_Matsel

            Auswahl_Material(Point_Material).InitMaterialSelector(Mat_Typ(Point_Material))
        Next

        ' In every call the first value lies between the other two; for example, 0.05 lies between
        ' 0.03 and 0.15.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.2, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.12, 0.05, 0.3)

        Vorlage_Vorschau(109006)

    End Sub

    Private Sub Detail_109006_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator, so
        ' the same string also works where the separator is '/'. Image.FromFile throws if the
        ' picture is missing, and this sub has no handler.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_109006.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Computes the 109006 point table from seven thicknesses. y = 0 is the top of layer 1, and
    ''' layers 1 to 3 stack downward. x = 0 is the inner wall face, and layers 4, 5 and 6 stack
    ''' leftward to x = -Dicke_Gesamt_Putz_Mauerwerk. The wall rises from the slab top.
    ''' </summary>
    Private Sub Detail_109006_Abmessungen()

        ' Scales the label offsets: times 6.25 gives 0.125, times 9 gives 0.18, times 10 gives
        ' 0.2, times 13 gives 0.26, and times 15 gives 0.3.
        Const Variable As Double = 0.02

        ' CSng parses with the current culture and throws InvalidCastException on text that is not
        ' a number. The Single result is widened to Double, so 0.05 arrives as about 0.0500000007,
        ' not exactly 0.05.
        Dim Dicke_Mat_1 As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_Mat_2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_Mat_3 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_Mat_4 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_Mat_5 As Double = CSng(Dicke_Material_5.Text)
        Dim Dicke_Mat_6 As Double = CSng(Dicke_Material_6.Text)
        Dim Dicke_Mat_7 As Double = CSng(Dicke_Material_7.Text)
        Dim Dicke_Gesamt_Putz_Mauerwerk As Double = Dicke_Mat_4 + Dicke_Mat_5 + Dicke_Mat_6
        Dim Winkel_Wan_Decke As Double = 2
        Dim Schraegkante_Groesse As Double

        ' Three times the wall thickness d4+d5+d6, but at least 1. With d4 = 0.01, d5 = 0.3 and d6
        ' = 0.015, the sum is 0.325 and three times that is 0.975, so 1 is used; with d5 = 0.6 the
        ' sum is 0.625 and the result is 1.875. This value sets how far floor, slab and wall reach
        ' from the junction.
        If ((Dicke_Mat_4 + Dicke_Mat_5 + Dicke_Mat_6) * 3) > 1 Then
            Schraegkante_Groesse = (Dicke_Mat_4 + Dicke_Mat_5 + Dicke_Mat_6) * 3
        Else
            Schraegkante_Groesse = 1
        End If

        ' ReDim without Preserve replaces both arrays with fresh default elements, so points from
        ' an earlier detail do not survive.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Layers 1 and 2 run from x = 0 to Schraegkante_Groesse, and point 2 marks their joint
        ' bottom at the inner wall face.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(3) = New Vector2(Schraegkante_Groesse, 0)
        Punkt(4) = New Vector2(Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2)

        ' Estrich
        Punkt(5) = New Vector2(0.02, 0)
        ' Points 5 to 10 sit at x = 0.02, and points 7 and 10 lie halfway through layer 2.
        Punkt(6) = New Vector2(0.02, -Dicke_Mat_1)
        Punkt(7) = New Vector2(0.02, -Dicke_Mat_1 - Dicke_Mat_2 / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(9) = New Vector2(Schraegkante_Groesse, -Dicke_Mat_1)
        Punkt(10) = New Vector2(Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2 / 2)

        ' Decke
        Punkt(20) = New Vector2(0 + Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2)
        ' The slab, layer 3, spans from x = -(wall thickness + S) to +S. Points 72 and 73 below
        ' repeat the coordinates of 23 and 22.
        Punkt(21) = New Vector2(0, -Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(22) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk, -Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(23) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk - Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(24) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk - Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)

        Punkt(25) = New Vector2(0 + Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)

        ' PutzF
        Punkt(30) = Punkt(21)
        ' Layer 4 starts at point 21 and rises d7 + S above the slab top. Layer 5 follows outward
        ' by d5, and layer 6 closes the wall between points 65 and 60.
        Punkt(35) = New Vector2(Punkt(30).x - Dicke_Mat_4, Punkt(30).y)
        Punkt(37) = New Vector2(Punkt(30).x, Punkt(30).y + Dicke_Mat_7 + Schraegkante_Groesse)
        Punkt(38) = New Vector2(Punkt(30).x - Dicke_Mat_4, Punkt(30).y + Dicke_Mat_7 + Schraegkante_Groesse)

        ' Mauerwerk
        Punkt(40) = Punkt(35)
        Punkt(41) = Punkt(38)
        Punkt(42) = New Vector2(Punkt(41).x - Dicke_Mat_5, Punkt(41).y)
        Punkt(43) = New Vector2(Punkt(40).x - Dicke_Mat_5, Punkt(40).y)

        'Fliesen
        Punkt(60) = Punkt(22)
        Punkt(65) = Punkt(43)
        Punkt(67) = New Vector2(Punkt(60).x, Punkt(60).y + Dicke_Mat_7 + Schraegkante_Groesse)
        Punkt(68) = New Vector2(Punkt(60).x + Dicke_Mat_6, Punkt(60).y + Dicke_Mat_7 + Schraegkante_Groesse)

        'StahlBetonschraeg
        Punkt(70) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk, -Dicke_Mat_1 - Dicke_Mat_2 + Dicke_Mat_7)
        ' Point 70 lies d7 above the slab top at the outer wall face. Points 71 and 74 come from
        ' Punkt_XWert_Winkel with angle 182 (2 + 180) and lengths S and S/2, measured from point
        ' 70.
        Punkt(71) = Punkt_XWert_Winkel(Winkel_Wan_Decke + 180, Schraegkante_Groesse, Punkt(70))
        Punkt(72) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk - Schraegkante_Groesse, -Dicke_Mat_1 - Dicke_Mat_2)
        Punkt(73) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk, -Dicke_Mat_1 - Dicke_Mat_2)

        'Luft
        Punkt(74) = Punkt_XWert_Winkel(Winkel_Wan_Decke + 180, Schraegkante_Groesse / 2, Punkt(70))

        ' U1 runs vertically from point 74 down to the slab underside; U2 runs horizontally across
        ' the wall, from x = 0 to x = -Dicke_Gesamt_Putz_Mauerwerk at height S/2.
        Punkt(200) = Punkt(74)
        Punkt(201) = New Vector2(Punkt(74).x, -Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3)
        Punkt(202) = New Vector2(Punkt(37).x, +Schraegkante_Groesse / 2)
        Punkt(203) = New Vector2(Punkt(67).x, +Schraegkante_Groesse / 2)

        'Textholen
        Punkt(210) = New Vector2(Schraegkante_Groesse / 2, Schraegkante_Groesse / 2)
        ' Text 211 sits halfway across the wall thickness and S/2 below the slab; text 212 sits
        ' mid-wall, 0.3 above the wall top.
        Punkt(211) = New Vector2((Punkt(60).x + Punkt(30).x) / 2, -Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 - Schraegkante_Groesse / 2)
        Punkt(212) = New Vector2((Punkt(67).x + Punkt(37).x) / 2, Punkt(37).y + Variable * 15)

        ' Points 220 and 221 differ only in x, by the gap between points 70 and 71. Points 222 and
        ' 223 differ only in y, by y67 - y70 = (-(d1+d2)+d7+S) - (-(d1+d2)+d7) = S, which is 1
        ' with the default thicknesses.
        Punkt(220) = New Vector2(Punkt(71).x, Punkt(67).y)
        Punkt(221) = New Vector2(Punkt(70).x, Punkt(67).y)
        Punkt(222) = New Vector2(Punkt(71).x, Punkt(70).y)
        Punkt(223) = New Vector2(Punkt(71).x, Punkt(67).y)

        'Beschriftung
        Punkt(240) = New Vector2(Schraegkante_Groesse / 2 + 0.1, Punkt(3).y - Dicke_Mat_1 / 2)
        ' In each pair, the first point is at mid-depth of layers 1, 2 and 3, and the second is
        ' 0.2 above y = 0 (Punkt(3).y is 0 here). The x values step by 0.1, 0.18 and 0.26 beyond
        ' S/2.
        Punkt(241) = New Vector2(Schraegkante_Groesse / 2 + 0.1, Punkt(3).y + Variable * 10)
        Punkt(242) = New Vector2(Schraegkante_Groesse / 2 + Variable * 9, Punkt(3).y - Dicke_Mat_1 - Dicke_Mat_2 / 2)
        Punkt(243) = New Vector2(Schraegkante_Groesse / 2 + Variable * 9, Punkt(3).y + Variable * 10)
        Punkt(244) = New Vector2(Schraegkante_Groesse / 2 + Variable * 13, Punkt(3).y - Dicke_Mat_1 - Dicke_Mat_2 - Dicke_Mat_3 / 2)
        Punkt(245) = New Vector2(Schraegkante_Groesse / 2 + Variable * 13, Punkt(3).y + Variable * 10)

        ' The first points sit at mid-thickness of layers 4, 5 and 6; the second points lie 0.125
        ' right of the inner face, at heights S/2 + 0.1, + 0.18 and + 0.26.
        Punkt(246) = New Vector2(Punkt(30).x - Dicke_Mat_4 / 2, 0 + Schraegkante_Groesse / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(30).x + Variable * 6.25, Schraegkante_Groesse / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(30).x - Dicke_Mat_4 - Dicke_Mat_5 / 2, Schraegkante_Groesse / 2 + Variable * 9)
        Punkt(249) = New Vector2(Punkt(30).x + Variable * 6.25, Schraegkante_Groesse / 2 + Variable * 9)
        Punkt(250) = New Vector2(Punkt(30).x - Dicke_Mat_4 - Dicke_Mat_5 - Dicke_Mat_6 / 2, Schraegkante_Groesse / 2 + Variable * 13)
        Punkt(251) = New Vector2(Punkt(30).x + Variable * 6.25, Schraegkante_Groesse / 2 + Variable * 13)

        ' x = -(wall thickness + S/2) + 0.1, and the leader runs from y = -d7/2 up to 0.2.
        Punkt(252) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk - Schraegkante_Groesse / 2 + 0.1, Punkt(3).y - Dicke_Mat_7 / 2)
        Punkt(253) = New Vector2(0 - Dicke_Gesamt_Putz_Mauerwerk - Schraegkante_Groesse / 2 + 0.1, Punkt(3).y + Variable * 10)

        ' Slots 1 and 2 are the ones Detail_109005_Bauen passes to its U1 and U2 sections; slot 0
        ' is never set.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub

End Class
