' Builds two thermal-bridge details for a PsiTherm heat-flow view. One routine turns a point table
' into material areas, boundary lines, U-value sections, dimension chains, labels and flags. The
' 109005 routines prepare the form's material selectors, thickness inputs and preview picture, and
' compute that detail's point table. The state they share is the form-level Punkt and
' Wirkungslaenge arrays: an Abmessungen routine fills them from the thickness text boxes, and the
' build step then reads them by fixed index. The build step needs the view created and the
' materials picked before any area is added, and it closes the form only after the whole view is
' built.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath.Vector2
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.PlugIns.PsiTherm.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


#Region "Detail_109002"


    '/////////////////////////////////////////////////////////////////////
    '//  Detail 109002 Bauen
    '//
    '//  06.04.10
    '/////////////////////////////////////////////////////////////////////
    Private Sub Detail_109002_Bauen()
        ' Any exception below ends up in the single handler at the bottom. There the error is only
        ' shown, and the form stays open.
        Try


            Dim Berechungsart As Integer
            Dim View As IView
            Dim PsiView As IPsiDetailElement
            Dim poly2 As Poly2

            Dim Material_Stahlbeton As IAECMaterial
            Dim Material_Putz As IAECMaterial
            Dim Material_Daemmung As IAECMaterial
            Dim Material_Fenster As IAECMaterial
            Dim Material_Mauerwerk_YTONG_WM As IAECMaterial
            Dim Material_Mauerwerk_Multipor_DAA As IAECMaterial
            Dim Material_Standard As IAECMaterial

            Dim Material_Luft_sichtbar As IAECMaterial
            Dim Material_Unsichtbar As IAECMaterial
            Dim Material_Schornstein_hinterlueftet_Luftschicht_Volumen As IAECMaterial


            ' The item data of the selected entry, not its list position, decides both the
            ' calculation type and whether dimension chains are drawn further down.
            Berechungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs before the view is created. Every polygon, boundary, section and label below
            ' takes its coordinates from Punkt by fixed index, and the two U-value sections read
            ' Wirkungslaenge(1) and (2).
            Detail_109002_Abmessungen()

            '************************************************************************************
            'View erzeugen
            View = Application.ActiveView
            ' The value 20 is passed unchanged to CreatePsiThermView. If no view comes back, the
            ' routine leaves without a message, with nothing built and the form still open.
            PsiView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

            If PsiView Is Nothing Then Exit Sub

            'Materialauswahl 
            Material_Stahlbeton = Auswahl_Material(1).AecMaterial
            ' Selector slots are read by index, so the local variable names only decide which area
            ' below gets which slot. Slots 1 to 6 feed the visible areas.
            Material_Putz = Auswahl_Material(2).AecMaterial
            Material_Daemmung = Auswahl_Material(3).AecMaterial
            Material_Mauerwerk_YTONG_WM = Auswahl_Material(4).AecMaterial
            Material_Fenster = Auswahl_Material(5).AecMaterial
            Material_Mauerwerk_Multipor_DAA = Auswahl_Material(6).AecMaterial
            Material_Standard = Auswahl_Material(0).AecMaterial

            '***   verdeckte Materialien *** 
            Material_Unsichtbar = Auswahl_Material_unsichtbar(0).AecMaterial

            ' The hidden selectors are indexed separately: slot 2 feeds the area from Punkt(80)
            ' and slot 3 the area from Punkt(90).
            Material_Luft_sichtbar = Auswahl_Material_unsichtbar(2).AecMaterial

            Material_Schornstein_hinterlueftet_Luftschicht_Volumen = Auswahl_Material_unsichtbar(3).AecMaterial


            'Beton Strichmännchenwanne
            '***************************************************************************************************
            poly2 = New Poly2     'Flächenbildendes Polygon der Basis
            ' AddPoint order is the polygon's corner order. This six-corner outline, Punkt(0) to
            ' Punkt(5), is the only area that is not a quadrilateral.
            poly2.AddPoint(Punkt(0))
            poly2.AddPoint(Punkt(1))
            poly2.AddPoint(Punkt(2))
            poly2.AddPoint(Punkt(3))
            poly2.AddPoint(Punkt(4))
            poly2.AddPoint(Punkt(5))
            ' Every area passes False for both flags, and only the mesh density varies. It is
            ' medium here and for the Punkt(30) area, fine for the three areas from Punkt(80) on,
            ' and coarse for the rest.
            PsiView.CreateHeatArea(poly2, Material_Stahlbeton, False, PsiTherm.eMeshDensity.medium, False)

            'Luftschicht Wanne bis Fenster
            '***************************************************************************************************
            poly2 = New Poly2     'Flächenbildendes Polygon der Mauer
            poly2.AddPoint(Punkt(10))
            poly2.AddPoint(Punkt(11))
            poly2.AddPoint(Punkt(12))
            poly2.AddPoint(Punkt(13))
            PsiView.CreateHeatArea(poly2, Material_Putz, False, PsiTherm.eMeshDensity.coarse, False)

            'Beton Stehwand
            '***************************************************************************************************
            poly2 = New Poly2     'Flächenbildendes Polygon der Isolation
            poly2.AddPoint(Punkt(20))
            poly2.AddPoint(Punkt(21))
            poly2.AddPoint(Punkt(22))
            poly2.AddPoint(Punkt(23))
            PsiView.CreateHeatArea(poly2, Material_Daemmung, False, PsiTherm.eMeshDensity.coarse, False)

            ' Daemmung_einfuegen receives the same four corners as the area above, but in the
            ' order 20, 23, 21, 22 rather than the polygon order. Keep that argument order if the
            ' polygon changes.
            Daemmung_einfuegen(PsiView, Punkt(20), Punkt(23), Punkt(21), Punkt(22))

            'Sporn
            '***************************************************************************************************
            poly2 = New Poly2     'Flächenbildendes Polygon der Dämmung innen
            poly2.AddPoint(Punkt(30))
            poly2.AddPoint(Punkt(31))
            poly2.AddPoint(Punkt(32))
            poly2.AddPoint(Punkt(33))
            PsiView.CreateHeatArea(poly2, Material_Mauerwerk_YTONG_WM, False, PsiTherm.eMeshDensity.medium, False)


            'Putz verdeckt
            '***************************************************************************************************
            poly2 = New Poly2     'Flächenbildendes Polygon der Dämmung innen
            poly2.AddPoint(Punkt(50))
            poly2.AddPoint(Punkt(51))
            poly2.AddPoint(Punkt(52))
            poly2.AddPoint(Punkt(53))
            PsiView.CreateHeatArea(poly2, Material_Fenster, False, PsiTherm.eMeshDensity.coarse, False)


            'Putz verdeckt
            '***************************************************************************************************
            poly2 = New Poly2     'Flächenbildendes Polygon der Dämmung innen

            poly2.AddPoint(Punkt(70))
            poly2.AddPoint(Punkt(71))
            poly2.AddPoint(Punkt(72))
            poly2.AddPoint(Punkt(73))
            PsiView.CreateHeatArea(poly2, Material_Mauerwerk_Multipor_DAA, False, PsiTherm.eMeshDensity.coarse, False)

            ' The corner order here is 71, 70, 72, 73, which differs from the polygon's 70 to 73.
            Daemmung_einfuegen(PsiView, Punkt(71), Punkt(70), Punkt(72), Punkt(73))


            'Fenster
            poly2 = New Poly2     'Flächenbildendes Polygon der Dämmung innen
            poly2.AddPoint(Punkt(80))
            poly2.AddPoint(Punkt(81))
            poly2.AddPoint(Punkt(82))
            poly2.AddPoint(Punkt(83))
            PsiView.CreateHeatArea(poly2, Material_Luft_sichtbar, False, PsiTherm.eMeshDensity.fine, False)

            'Sturz
            poly2 = New Poly2     'Flächenbildendes Polygon der Dämmung innen
            poly2.AddPoint(Punkt(90))
            poly2.AddPoint(Punkt(91))
            poly2.AddPoint(Punkt(92))
            poly2.AddPoint(Punkt(93))
            PsiView.CreateHeatArea(poly2, Material_Schornstein_hinterlueftet_Luftschicht_Volumen, False, PsiTherm.eMeshDensity.fine, False)

            ' The corner order here is 90, 93, 91, 92, the same pattern as the call after the
            ' Punkt(20) area.
            Daemmung_einfuegen(PsiView, Punkt(90), Punkt(93), Punkt(91), Punkt(92))

            poly2 = New Poly2     'Flächenbildendes Polygon der Dämmung innen
            poly2.AddPoint(Punkt(100))
            poly2.AddPoint(Punkt(101))
            poly2.AddPoint(Punkt(102))
            poly2.AddPoint(Punkt(103))
            ' This is the second area that uses Material_Putz, this time with a fine mesh instead
            ' of coarse.
            PsiView.CreateHeatArea(poly2, Material_Putz, False, PsiTherm.eMeshDensity.fine, False)

            'Außentemp. 1
            Dim poly2b As Poly2
            poly2b = New Poly2     'Flächenbildendes Polygon der Außentemperatur 1
            poly2b.AddPoint(Punkt(32))
            poly2b.AddPoint(Punkt(31))
            poly2b.AddPoint(Punkt(20))
            poly2b.AddPoint(Punkt(92))

            ' Each boundary takes its colour, text and four temperature and resistance values from
            ' its own RB_ form fields, so outside 1 and outside 2 can carry different conditions.
            PsiView.CreateHeatBoundary(BoundaryType.outside, poly2b, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Außentemp. 2
            Dim poly2c As Poly2
            poly2c = New Poly2     'Flächenbildendes Polygon der Außentemperatur 2
            ' The second outside boundary starts at Punkt(92), where the first one ends, so the
            ' two outside edges share that point.
            poly2c.AddPoint(Punkt(92))
            poly2c.AddPoint(Punkt(72))
            poly2c.AddPoint(Punkt(73))

            PsiView.CreateHeatBoundary(BoundaryType.outside, poly2c, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)


            'Innentemp. 1 Wand oben
            Dim poly2a As Poly2
            ' Berechnung des vom Plugin umfahrenen Bereiches
            '***************************************************************************************************
            poly2a = New Poly2     'Flächenbildendes Polygon der Innentemperatur 1
            ' The inside boundaries are two-point lines, and both start at Punkt(0). This one goes
            ' to Punkt(1); the next goes to Punkt(5).
            poly2a.AddPoint(Punkt(0))
            poly2a.AddPoint(Punkt(1))

            PsiView.CreateHeatBoundary(BoundaryType.inside, poly2a, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)


            Dim poly2d As Poly2
            ' Berechnung des vom Plugin umfahrenen Bereiches
            '***************************************************************************************************
            poly2d = New Poly2     'Flächenbildendes Polygon der Innentemperatur 2
            poly2d.AddPoint(Punkt(0))
            poly2d.AddPoint(Punkt(5))


            PsiView.CreateHeatBoundary(BoundaryType.inside, poly2d, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            Dim u_Section_Punkt1 As Vector2
            Dim u_Section_Punkt2 As Vector2

            ' Section U1 runs from Punkt(200) to Punkt(201) and is paired with Wirkungslaenge(1).
            ' U2 below pairs Punkt(202) and Punkt(203) with Wirkungslaenge(2). Both pass 1 as the
            ' last argument.
            u_Section_Punkt1 = Punkt(200)
            u_Section_Punkt2 = Punkt(201)

            PsiView.CreateUValueSection(u_Section_Punkt1, u_Section_Punkt2, "U1", Wirkungslaenge(1), 1)


            'U-Wert Section 2 (außentemp)
            u_Section_Punkt1 = Punkt(202)
            u_Section_Punkt2 = Punkt(203)

            PsiView.CreateUValueSection(u_Section_Punkt1, u_Section_Punkt2, "U2", Wirkungslaenge(2), 1)

            'Berechungsart wechseln
            If Berechungsart = 0 Then
                ' Values 0 and 1 both select U_and_psi, and 2 selects fRsi_and_psi. Any other
                ' value leaves CalculationType as the view already had it.
                PsiView.CalculationType = eCalculationType.U_and_psi
            ElseIf Berechungsart = 1 Then
                PsiView.CalculationType = eCalculationType.U_and_psi
            ElseIf Berechungsart = 2 Then
                PsiView.CalculationType = eCalculationType.fRsi_and_psi
            End If

            If Berechungsart >= 0 And Berechungsart <= 1 Then 'nur U und Psi anzeigen
                ' Dimension chains are drawn only in the U/psi modes. Both chains get the same
                ' -0.3 argument: AAW spans Punkt(220) to Punkt(221), and AD spans Punkt(222) to
                ' Punkt(223).
                Masskette_einfuegen(PsiView, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(PsiView, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            'Beschriftung einfügen  
            Text_einfuegen(PsiView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)

            'Name einfügen  
            Text_einfuegen(PsiView, Punkt(212), My.Resources.Name_Auswahl_109_002, HAlignment.Center)

            ' Fahne einfügen
            If Beschriftung = True Then
                ' Each flag pairs an even Punkt index with the next odd one. Flags 1 to 4 pass
                ' "WO" and flags 5 and 6 pass "NS" as their last argument.
                Fahne_einfuegen(PsiView, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(PsiView, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(PsiView, Punkt(244), Punkt(245), "3", "WO")

                Fahne_einfuegen(PsiView, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiView, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(PsiView, Punkt(250), Punkt(251), "6", "NS")
            End If


            'Zoomfaktor einstellen
            PsiView.ZoomAll()
            ' ZoomAll runs only after every element has been added. The parent view is then
            ' activated and the form closed, so the form closes only when the build succeeds.
            Application.OnMdiChildActivate(PsiView.ParentView)
            Me.Close()

        Catch ex As Exception
            ' Message and stack trace are shown together. The exception is not rethrown, so the
            ' caller never learns that the build failed.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Detail_109005"

    '//  06.04.10

    Private Sub Detail_109005_Setzen()
        Dim Anzahl_Material_Boden As Integer
        ' The array spans indices 0 to 10, and only slots 1 to Anzahl_Material_Boden are filled
        ' and read. The count must therefore stay at most 10.
        Dim Material(10) As IAECMaterial


        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Material festsetzen  **************************************
        Anzahl_Material_Boden = 8

        'Materialauswahl aktivieren
        Materialauswahl_aktivieren(Anzahl_Material_Boden)

        'Materialdickenauswahl aktivieren
        Materialdicke_aktivieren(Anzahl_Material_Boden)

        'Materialauswahl setzen
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Here FindMaterial receives the class-level Material_ names; the same-named locals in
        ' Detail_109002_Bauen exist only inside that routine. Material_Putz is looked up twice,
        ' for slots 4 and 6.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        

        For i As Integer = 1 To Anzahl_Material_Boden
            ' Selector i receives Material(i), so slot numbers must line up with the
            ' Dicke_Material_i inputs that Detail_109005_Abmessungen reads.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        'Materialdickenauswahl setzen
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' In each call the first value lies between the other two, for example 0.05 within 0.03 to
        ' 0.15. The eighth input, which goes with the Material_Fenster slot, gets all zeros.
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.2, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.12, 0.05, 0.3)
        Materialdicke_8_setzen(0, 0, 0)

        'Vorschau darstellen
        Call Vorlage_Vorschau(109005)
    End Sub


    '//  06.04.10

    Private Sub Detail_109005_Vorschau()

        ' Backslashes in the assembled path are replaced by the platform's separator, so the same
        ' relative path works where '/' is used. Image.FromFile throws if the PNG is missing, and
        ' nothing here catches that.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\" + "Bild_109005.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_109005_Abmessungen()

        ' CSng parses each text box with the current culture's decimal separator and throws
        ' InvalidCastException on non-numeric text. The value is also rounded to Single before
        ' being widened, so "0.1" becomes 0.100000001490116.
        Dim c_dicke_Material_1 As Double = CSng(Dicke_Material_1.Text)
        Dim c_dicke_Material_2 As Double = CSng(Dicke_Material_2.Text)
        Dim c_dicke_Material_3 As Double = CSng(Dicke_Material_3.Text)

        Dim c_dicke_Material_4 As Double = CSng(Dicke_Material_4.Text)
        Dim c_dicke_Material_5 As Double = CSng(Dicke_Material_5.Text)
        Dim c_dicke_Material_6 As Double = CSng(Dicke_Material_6.Text)
        Dim c_dicke_Material_7 As Double = CSng(Dicke_Material_7.Text)

        ' c_nocke and c_mauerstein_auflage are fixed and not taken from the form. c_versatz_nocke
        ' follows layer 7: a thickness of 0.12 gives 0.17.
        Dim c_nocke As Double = 0.07
        Dim c_mauerstein_auflage As Double = 0.11
        Dim c_versatz_nocke As Double = c_dicke_Material_7 + 0.05

        ' c_delta_sturz is the combined thickness of layers 4 to 6. The whole left part of the
        ' detail is shifted left of x = 0 by this amount; with the default thicknesses it is 0.01
        ' + 0.3 + 0.015 = 0.325.
        Dim c_delta_sturz As Double = c_dicke_Material_4 + c_dicke_Material_5 + c_dicke_Material_6
        ' Spiegel is three times layers 4 to 6 but never less than 1. With 0.325 the product is
        ' 0.975, so 1 is used; with layer 5 at its bound of 0.6 the sum is 0.625 and Spiegel
        ' becomes 1.875. It sets the width of the layers and the height of the upper parts.
        Dim Spiegel As Double

        '1/3 vom max gewählten Werte
        If (c_dicke_Material_4 + c_dicke_Material_5 + c_dicke_Material_6) * 3 > 1 Then
            Spiegel = (c_dicke_Material_4 + c_dicke_Material_5 + c_dicke_Material_6) * 3
        Else
            Spiegel = 1

        End If


        ' ReDim without Preserve discards every point of a previously built detail. Punkt holds
        ' indices 0 to 300, and Wirkungslaenge holds 0 to 2.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)


        'Punkt(2) Ecke unten links
        '***************************************************************************************************
        Punkt(1) = New Vector2(0, 0)
        ' y runs negative downward through layers 1 and 2. With 0.05 + 0.05, Punkt(2) is (0,
        ' -0.1). The points at x = 0.02 and x = Spiegel mark the top, the layer 1/2 joint and the
        ' mid-depth of layer 2.
        Punkt(2) = New Vector2(0, -c_dicke_Material_1 - c_dicke_Material_2)
        Punkt(3) = New Vector2(Spiegel, 0)
        Punkt(4) = New Vector2(Spiegel, -c_dicke_Material_1 - c_dicke_Material_2)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - c_dicke_Material_1)
        Punkt(7) = New Vector2(0.02, 0 - c_dicke_Material_1 - c_dicke_Material_2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - c_dicke_Material_1 - c_dicke_Material_2)

        Punkt(9) = New Vector2(Spiegel, 0 - c_dicke_Material_1)
        Punkt(10) = New Vector2(Spiegel, 0 - c_dicke_Material_1 - c_dicke_Material_2 / 2)


        ' Layer 3 hangs below layer 2 and reaches from x = -c_delta_sturz - Spiegel to x =
        ' Spiegel. With the defaults that is x from -1.325 to 1 and y from -0.1 to -0.3.
        Punkt(20) = New Vector2(0 + Spiegel, -c_dicke_Material_1 - c_dicke_Material_2)
        Punkt(21) = New Vector2(0, -c_dicke_Material_1 - c_dicke_Material_2)
        Punkt(22) = New Vector2(0 - c_delta_sturz, -c_dicke_Material_1 - c_dicke_Material_2)
        Punkt(23) = New Vector2(0 - c_delta_sturz - Spiegel, -c_dicke_Material_1 - c_dicke_Material_2)

        Punkt(24) = New Vector2(0 - c_delta_sturz - Spiegel, -c_dicke_Material_1 - c_dicke_Material_2 - c_dicke_Material_3)
        Punkt(25) = New Vector2(0 + Spiegel, -c_dicke_Material_1 - c_dicke_Material_2 - c_dicke_Material_3)


        'Punkte Fensterbank
        Punkt(30) = Punkt(21)
        ' Punkt(30) copies Punkt(21) = (0, -0.1). With the defaults, Punkt(31) is (0, 0.07),
        ' Punkt(32).x is -0.325 + 0.11 + 0.07 = -0.145, and Punkt(33).y is 0.07 - 0.01 = 0.06.
        Punkt(31) = New Vector2(Punkt(30).x, Punkt(30).y + c_versatz_nocke)
        Punkt(32) = New Vector2(Punkt(30).x - c_delta_sturz + c_mauerstein_auflage + c_nocke, Punkt(30).y + c_versatz_nocke)
        Punkt(33) = New Vector2(Punkt(30).x - c_delta_sturz + c_mauerstein_auflage + c_nocke, Punkt(30).y + c_versatz_nocke - c_dicke_Material_4)
        Punkt(34) = New Vector2(Punkt(30).x - c_dicke_Material_4, Punkt(30).y + c_versatz_nocke - c_dicke_Material_4)
        Punkt(35) = New Vector2(Punkt(30).x - c_dicke_Material_4, Punkt(30).y)

        Punkt(36) = Punkt(31)
        ' The top is layer 7 plus Spiegel above Punkt(30). Punkt(67), Punkt(81) and Punkt(82)
        ' share this height, because Punkt(60).y equals Punkt(30).y.
        Punkt(37) = New Vector2(Punkt(30).x, Punkt(30).y + c_dicke_Material_7 + Spiegel)
        Punkt(38) = New Vector2(Punkt(30).x - c_dicke_Material_4, Punkt(30).y + c_dicke_Material_7 + Spiegel)
        Punkt(39) = New Vector2(Punkt(30).x - c_dicke_Material_4, Punkt(30).y + c_versatz_nocke)

        Punkt(40) = Punkt(35)
        Punkt(41) = Punkt(34)
        ' Layer 5 is stepped off to the left of layer 4, starting from Punkt(34) and Punkt(35).
        Punkt(42) = New Vector2(Punkt(41).x - c_dicke_Material_5, Punkt(41).y)
        Punkt(43) = New Vector2(Punkt(40).x - c_dicke_Material_5, Punkt(40).y)

        'Punkte Wand Unten
        Punkt(60) = Punkt(22)
        ' Punkt(61) lies layer 6 above the height of Punkt(33): with the defaults, 0.06 + 0.015 =
        ' 0.075. Punkt(62) is 0.11 to the right, at x = -0.215.
        Punkt(61) = New Vector2(Punkt(60).x, Punkt(60).y + c_versatz_nocke - c_dicke_Material_4 + c_dicke_Material_6)
        Punkt(62) = New Vector2(Punkt(60).x + c_mauerstein_auflage, Punkt(60).y + c_versatz_nocke - c_dicke_Material_4 + c_dicke_Material_6)
        Punkt(63) = New Vector2(Punkt(60).x + c_mauerstein_auflage, Punkt(60).y + c_versatz_nocke - c_dicke_Material_4)

        Punkt(64) = Punkt(42)
        Punkt(65) = Punkt(43)
        Punkt(66) = Punkt(61)
        Punkt(67) = New Vector2(Punkt(60).x, Punkt(60).y + c_dicke_Material_7 + Spiegel)
        Punkt(68) = New Vector2(Punkt(60).x + c_dicke_Material_6, Punkt(60).y + c_dicke_Material_7 + Spiegel)
        ' The doubled plus acts as a unary plus, so this y equals that of Punkt(61) and Punkt(62).
        Punkt(69) = New Vector2(Punkt(60).x + c_dicke_Material_6, Punkt(60).y + c_versatz_nocke - c_dicke_Material_4 + +c_dicke_Material_6)

        'Punkte Wand Oben
        Punkt(70) = New Vector2(Punkt(22).x, Punkt(22).y + c_dicke_Material_7)
        Dim winkel As Double = 2
        ' Punkt(71) and Punkt(74) both come from Punkt_XWert_Winkel with angle 182 (winkel + 180),
        ' starting from Punkt(70). The lengths are Spiegel for Punkt(71) and Spiegel/2 for
        ' Punkt(74). Punkt(70) lies layer 7 above Punkt(22).
        Punkt(71) = Punkt_XWert_Winkel(winkel + 180, Spiegel, Punkt(70))

        ' These points have the same coordinates as Punkt(23) and Punkt(22), the upper corners of
        ' layer 3 on the left.
        Punkt(72) = New Vector2(Punkt(23).x, Punkt(23).y)
        Punkt(73) = New Vector2(Punkt(22).x, Punkt(22).y)
        Punkt(74) = Punkt_XWert_Winkel(winkel + 180, Spiegel / 2, Punkt(70))

        'Fenster
        Punkt(80) = Punkt(33)
        ' The window area spans from the x of Punkt(33) to the x of Punkt(63), -0.145 to -0.215
        ' with the defaults, and reaches up to the shared top height.
        Punkt(81) = New Vector2(Punkt(80).x, Punkt(60).y + c_dicke_Material_7 + Spiegel)
        Punkt(82) = New Vector2(Punkt(63).x, Punkt(60).y + c_dicke_Material_7 + Spiegel)
        Punkt(83) = Punkt(63)

        'U-Wert Section Heizung 
        Punkt(200) = Punkt(74)
        ' The first U-value section drops vertically from Punkt(74) to the bottom of layer 3.
        Punkt(201) = New Vector2(Punkt(74).x, -c_dicke_Material_1 - c_dicke_Material_2 - c_dicke_Material_3)

        ' The second section runs horizontally at y = Spiegel/2 across the window's x range.
        Punkt(202) = New Vector2(Punkt(80).x, Spiegel / 2)
        Punkt(203) = New Vector2(Punkt(83).x, Spiegel / 2)

        'Beschriftung einfügen 
        Punkt(210) = New Vector2(Spiegel / 2, Spiegel / 2)

        ' Punkt(210) is the centre of the Spiegel-by-Spiegel square at the origin. Punkt(211) lies
        ' midway in x between Punkt(60) and Punkt(30), Spiegel/2 below layer 3. Punkt(212) is
        ' centred 0.3 above the window top.
        Punkt(211) = New Vector2((Punkt(60).x + Punkt(30).x) / 2, -c_dicke_Material_1 - c_dicke_Material_2 - c_dicke_Material_3 - Spiegel / 2)
        Punkt(212) = New Vector2((Punkt(81).x + Punkt(82).x) / 2, Punkt(81).y + 0.3)

        ' Maßkettenpunkt
        Punkt(220) = New Vector2(Punkt(71).x, Punkt(67).y)
        ' Punkt(220) and Punkt(221) lie at the height of Punkt(67), between the x of Punkt(71) and
        ' Punkt(70). Punkt(222) and Punkt(223) run vertically at the x of Punkt(71), and their
        ' heights differ by exactly Spiegel, since Punkt(67).y adds Spiegel to Punkt(70).y.
        Punkt(221) = New Vector2(Punkt(70).x, Punkt(67).y)
        Punkt(222) = New Vector2(Punkt(71).x, Punkt(70).y)
        Punkt(223) = New Vector2(Punkt(71).x, Punkt(67).y)

        ' Fahnenpunkte
        Punkt(240) = New Vector2(Spiegel / 2 + 0.1, Punkt(3).y - (c_dicke_Material_1) / 2)
        ' Each flag starts at a layer's mid-depth and ends straight above it at y = 0.2, because
        ' Punkt(3).y is 0. The x offsets step by 0.08 (0.1, 0.18, 0.26) so the leaders stay apart.
        Punkt(241) = New Vector2(Spiegel / 2 + 0.1, Punkt(3).y + 0.2)

        Punkt(242) = New Vector2(Spiegel / 2 + 0.18, Punkt(3).y - c_dicke_Material_1 - c_dicke_Material_2 / 2)
        Punkt(243) = New Vector2(Spiegel / 2 + 0.18, Punkt(3).y + 0.2)

        Punkt(244) = New Vector2(Spiegel / 2 + 0.26, Punkt(3).y - c_dicke_Material_1 - c_dicke_Material_2 - c_dicke_Material_3 / 2)
        Punkt(245) = New Vector2(Spiegel / 2 + 0.26, Punkt(3).y + 0.2)

        ' The flags for layers 4 to 6 and for the nose all end at x = Punkt(30).x + 0.125. Their
        ' heights climb in 0.08 steps from Spiegel/2 + 0.1.
        Punkt(246) = New Vector2(Punkt(30).x - c_dicke_Material_4 / 2, 0 + Spiegel / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(30).x + 0.125, 0 + Spiegel / 2 + 0.1)

        Punkt(248) = New Vector2(Punkt(30).x - c_dicke_Material_4 - c_dicke_Material_5 / 3, 0 + Spiegel / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(30).x + 0.125, 0 + Spiegel / 2 + 0.18)

        Punkt(250) = New Vector2(Punkt(30).x - c_dicke_Material_4 - c_dicke_Material_5 - c_dicke_Material_6 / 2, 0 + Spiegel / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(30).x + 0.125, 0 + Spiegel / 2 + 0.26)

        Punkt(252) = New Vector2(Punkt(30).x - c_delta_sturz + c_mauerstein_auflage + c_nocke / 2, 0 + Spiegel / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(30).x + 0.125, 0 + Spiegel / 2 + 0.34)

        ' The layer 7 flag sits Spiegel/2 left of -c_delta_sturz, shifted 0.1 to the right.
        Punkt(254) = New Vector2(0 - c_delta_sturz - Spiegel / 2 + 0.1, Punkt(3).y - c_dicke_Material_7 / 2)
        Punkt(255) = New Vector2(0 - c_delta_sturz - Spiegel / 2 + 0.1, Punkt(3).y + 0.2)

        ' Wirkungslänge festlegen 
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

#End Region

End Class
