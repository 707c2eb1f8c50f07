' Turns the thickness fields of a thermal-bridge form into 2D geometry and, for detail 101004,
' into a PsiTherm model. Each Abmessungen method reads the thickness boxes and fills the shared
' Punkt and Wirkungslaenge arrays. Detail_101004_Bauen reads those arrays, so its own call to
' Detail_101004_Abmessungen must come before any polygon is built. Because each Abmessungen call
' ReDims Punkt, points from a previously built detail are thrown away. Detail_101005_Setzen fills
' the material selectors and thickness limits for detail 101005, and Detail_101005_Vorschau shows
' its preview image.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Class Form_Waermebruecke_bauen
    Inherits Form

#Region "Statische Variable"


#Region "Variable für alle Details"




#End Region

#Region "Variable für einzelne Details"

#Region "Variable für Wärmebrückenkatalogseite"

#Region "Formel für Detail 101004 und Detail 101005"
    '--------------------------------------------------------------
    'Beschriftung ein oder ausschalten
    '
    '
    ' Materialauswahl für die einzelnen Materialien am Detail
    'Materialien für die Beschriftung oder Hilfslinien
    '--------------------------------------------------------------
#End Region

#End Region

#End Region
#End Region

#Region "Variable für Einstellunge A"

#Region "Einstellungen Rand Aussen 1"
    '--------------------------------------------------------------
    '(1)Rand Aussen
    '

#End Region

#Region "Einstellungen Rand Innen 2"
    '--------------------------------------------------------------
    '(2)Rand Innen Wärmetechnisch nicht Relevant
    '

#End Region

#Region "Einstellungen Rand Innen 3"
    '--------------------------------------------------------------
    '(3)Rand Innen Wärmetechnisch nicht Relevant
    '

#End Region

#Region "Einstellungen Rand Erdreich"
    '--------------------------------------------------------------
    '(4)Rand Erdreich
    '

#End Region

#End Region

#Region "Variable für Calculation B"

#Region "Punkt für Details definieren "
    '--------------------------------------------------------------
    '
    ' definieren Punkt Vector 2
    '
    '--------------------------------------------------------------
#End Region

#End Region

    ''' <summary>
    ''' Lays out detail 101004 with x = 0 as the inner face of the wall and y = 0 as the top of the
    ''' floor. Floor layers 1 to 3 are stacked downward from y = 0. Wall layers 4 and 5 extend
    ''' leftward from x = 0 and rise up to y = Laenge.
    ''' </summary>
    Private Sub Detail_101004_Abmessungen()
        ' CSng parses the text with the current culture and then widens it to Double, so a value
        ' such as 0.1 carries Single rounding. Non-numeric text throws here, and
        ' Detail_101004_Bauen catches that because it calls this method inside its Try.
        Dim Dicke1 As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke3 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke4 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke5 As Double = CSng(Dicke_Material_5.Text)
        Dim Laenge As Double
        ' The drawn leg length is three times the wall thickness, but never less than 1. For
        ' example, 0.015 + 0.365 = 0.38 gives 1.14, while 0.01 + 0.3 = 0.31 gives 0.93, which is
        ' raised to 1.
        If (Dicke4 + Dicke5) * 3 > 1 Then
            Laenge = (Dicke4 + Dicke5) * 3
        Else
            Laenge = 1
        End If
        ' ReDim without Preserve clears every point, so indices this method does not set (for
        ' example 11 to 19) stay Nothing.
        ReDim Punkt(200)
        ReDim Wirkungslaenge(2)
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Dicke1 - Dicke2)
        Punkt(3) = New Vector2(Laenge, 0)
        Punkt(4) = New Vector2(Laenge, 0 - Dicke1 - Dicke2)
        ' Layers 1 and 2 start at x = 0.02, not 0, which leaves a 0.02-wide strip at the wall face
        ' that Bauen fills separately. Point 7 and point 10 lie halfway down layer 2.
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke1)
        Punkt(7) = New Vector2(0.02, 0 - Dicke1 - Dicke2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke1 - Dicke2)
        Punkt(9) = New Vector2(Laenge, 0 - Dicke1)
        Punkt(10) = New Vector2(Laenge, 0 - Dicke1 - Dicke2 / 2)
        ' Points 20 to 23 outline the inner wall layer of thickness Dicke4, running from the
        ' underside of layer 2 up to Laenge. Reusing Punkt(2) makes this polygon share an exact
        ' vertex with the floor.
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(0 - Dicke4, 0 - Dicke1 - Dicke2)
        Punkt(22) = New Vector2(0 - Dicke4, Laenge)
        Punkt(23) = New Vector2(0, Laenge)
        ' Points 30 to 33 outline the outer wall layer Dicke5 and reuse corners 21 and 22 of the
        ' inner layer.
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(0 - Dicke4 - Dicke5, 0 - Dicke1 - Dicke2)
        Punkt(32) = New Vector2(0 - Dicke4 - Dicke5, Laenge)
        Punkt(33) = Punkt(22)
        ' Points 50 to 56 describe layer 3 under the wall and the floor. Points 53 and 54 step
        ' 0.05 beyond the inner wall layer, and 53 also sits 0.05 below layer 2.
        Punkt(50) = Punkt(4)
        Punkt(51) = Punkt(2)
        Punkt(52) = Punkt(21)
        Punkt(53) = New Vector2(0 - Dicke4 - 0.05, 0 - Dicke1 - Dicke2 - 0.05)
        Punkt(54) = New Vector2(0 - Dicke4 - 0.05, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(55) = New Vector2(0, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(56) = New Vector2(Laenge, 0 - Dicke1 - Dicke2 - Dicke3)
        ' Endpoints of the two U-value cuts, taken at half the leg length. Points 100 and 101
        ' cross the whole wall, and points 102 and 103 cross layers 1 and 2.
        Punkt(100) = New Vector2(0, Laenge / 2)
        Punkt(101) = New Vector2(0 - Dicke4 - Dicke5, Laenge / 2)
        Punkt(102) = New Vector2(Laenge / 2, 0)
        Punkt(103) = New Vector2(Laenge / 2, 0 - Dicke1 - Dicke2)
        Punkt(110) = New Vector2(Laenge / 2, Laenge / 2)
        ' The title is centred between the outer wall face and the floor end, 0.3 above the top of
        ' the wall.
        Punkt(111) = New Vector2((Punkt(32).x + Punkt(3).x) / 2, Punkt(23).y + 0.3)
        ' Dimension chain anchors lie on the outer wall face. Point 120 to point 121 spans the
        ' wall height, and point 122 to point 123 spans the bottom of layer 3 out to Laenge.
        Punkt(120) = New Vector2(Punkt(32).x, Punkt(21).y)
        Punkt(121) = New Vector2(Punkt(32).x, Punkt(22).y)
        Punkt(122) = New Vector2(Punkt(32).x, Punkt(56).y)
        Punkt(123) = New Vector2(Punkt(56).x, Punkt(56).y)
        ' Leader pairs: the first point sits mid-depth in a layer and the second sits 0.2 above
        ' the floor top. The x values are staggered by 0.08 so the leaders do not overlap. Points
        ' 146 to 149 do the same for the wall layers.
        Punkt(140) = New Vector2(Laenge / 2 + 0.1, Punkt(3).y - Dicke1 / 2)
        Punkt(141) = New Vector2(Laenge / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(142) = New Vector2(Laenge / 2 + 0.18, Punkt(3).y - Dicke1 - Dicke2 / 2)
        Punkt(143) = New Vector2(Laenge / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(144) = New Vector2(Laenge / 2 + 0.26, Punkt(3).y - Dicke1 - Dicke2 - Dicke3 / 2)
        Punkt(145) = New Vector2(Laenge / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(146) = New Vector2(Punkt(1).x - Dicke4 / 2, Laenge / 2 + 0.1)
        Punkt(147) = New Vector2(Punkt(1).x + 0.1, Laenge / 2 + 0.1)
        Punkt(148) = New Vector2(Punkt(1).x - Dicke4 - Dicke5 / 2, Laenge / 2 + 0.18)
        Punkt(149) = New Vector2(Punkt(1).x + 0.1, Laenge / 2 + 0.18)
        ' Each effective length adds the thickness of the crossing element to the leg. With Laenge
        ' 1.14, Dicke1 = Dicke2 = 0.05 and a wall of 0.38, this gives 1.24 and 1.52.
        Wirkungslaenge(1) = Laenge + Dicke1 + Dicke2
        Wirkungslaenge(2) = Laenge + Dicke4 + Dicke5
    End Sub

    ''' <summary>
    ''' Builds the PsiTherm model of detail 101004 from the points: heat areas, boundaries, U-value
    ''' sections, then dimensions, texts and optional leaders. Any exception is shown in a message
    ''' box and the form stays open.
    ''' </summary>
    Private Sub Detail_101004_Bauen()
        Try
            ' The calculation kind is the item data stored with the selected entry, not the list
            ' position.
            Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' Must run before any Punkt access, because it creates the points for this detail.
            Detail_101004_Abmessungen()
            Dim Ansicht As IView = CyCore.Application.ActiveView
            ' If no view can be created, the method returns before anything is drawn and the form
            ' is not closed.
            Dim PsiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Ansicht, 20)
            If PsiDetail Is Nothing Then
                Return
            End If
            ' Selector 2 supplies both the 0.02 strip and layer 2, so Material_2 and Material_3
            ' are the same material. Selector 0 is used separately for layer 3 below.
            Dim Material_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_3 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_4 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_5 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_6 As IAECMaterial = Auswahl_Material(5).AecMaterial

            ' Layer 1 is a rectangle from x = 0.02 to Laenge and from y = 0 to -Dicke1.
            Dim Flaeche_1 As New Poly2()
            Flaeche_1.AddPoint(Punkt(5))
            Flaeche_1.AddPoint(Punkt(6))
            Flaeche_1.AddPoint(Punkt(9))
            Flaeche_1.AddPoint(Punkt(3))
            PsiDetail.CreateHeatArea(Flaeche_1, Material_1, False, eMeshDensity.Normal, False)

            ' The 0.02 strip at the wall face spans layers 1 and 2 and is meshed coarsely.
            ' Daemmung_einfuegen is given three of its corner points.
            Dim Flaeche_2 As New Poly2()
            Flaeche_2.AddPoint(Punkt(1))
            Flaeche_2.AddPoint(Punkt(2))
            Flaeche_2.AddPoint(Punkt(8))
            Flaeche_2.AddPoint(Punkt(5))
            PsiDetail.CreateHeatArea(Flaeche_2, Material_2, False, eMeshDensity.Coarse, False)
            Daemmung_einfuegen(PsiDetail, Punkt(1), Punkt(2), Punkt(5))

            ' Layer 2 is a rectangle from x = 0.02 to Laenge. It gets two Daemmung_einfuegen
            ' calls, one in each half of its depth, split at points 7 and 10.
            Dim Flaeche_3 As New Poly2()
            Flaeche_3.AddPoint(Punkt(6))
            Flaeche_3.AddPoint(Punkt(8))
            Flaeche_3.AddPoint(Punkt(4))
            Flaeche_3.AddPoint(Punkt(9))
            PsiDetail.CreateHeatArea(Flaeche_3, Material_3, False, eMeshDensity.Normal, False)
            Daemmung_einfuegen(PsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(PsiDetail, Punkt(7), Punkt(10), Punkt(9))

            ' The piece of layer 3 under the wall is a five-point polygon, so that it includes the
            ' 0.05 step at point 53.
            Dim Flaeche_4 As New Poly2()
            Flaeche_4.AddPoint(Punkt(51))
            Flaeche_4.AddPoint(Punkt(52))
            Flaeche_4.AddPoint(Punkt(53))
            Flaeche_4.AddPoint(Punkt(54))
            Flaeche_4.AddPoint(Punkt(55))
            PsiDetail.CreateHeatArea(Flaeche_4, Material_4, False, eMeshDensity.Fine, False)

            Dim Flaeche_5 As New Poly2()
            Flaeche_5.AddPoint(Punkt(20))
            Flaeche_5.AddPoint(Punkt(21))
            Flaeche_5.AddPoint(Punkt(22))
            Flaeche_5.AddPoint(Punkt(23))
            PsiDetail.CreateHeatArea(Flaeche_5, Material_5, False, eMeshDensity.Fine, False)

            Dim Flaeche_6 As New Poly2()
            Flaeche_6.AddPoint(Punkt(30))
            Flaeche_6.AddPoint(Punkt(31))
            Flaeche_6.AddPoint(Punkt(32))
            Flaeche_6.AddPoint(Punkt(33))
            PsiDetail.CreateHeatArea(Flaeche_6, Material_6, False, eMeshDensity.Normal, False)
            Daemmung_einfuegen(PsiDetail, Punkt(30), Punkt(33), Punkt(31))

            Dim Flaeche_7 As New Poly2()
            Flaeche_7.AddPoint(Punkt(50))
            Flaeche_7.AddPoint(Punkt(51))
            Flaeche_7.AddPoint(Punkt(55))
            Flaeche_7.AddPoint(Punkt(56))
            Dim Material_7 As IAECMaterial = Auswahl_Material(0).AecMaterial
            ' This is the only heat area built with True as the third argument.
            PsiDetail.CreateHeatArea(Flaeche_7, Material_7, True, eMeshDensity.Fine, False)

            ' The outside boundary runs from the step under the wall up the outer face of layer 5
            ' to the top of the wall.
            Dim Rand_1 As New Poly2()
            Rand_1.AddPoint(Punkt(54))
            Rand_1.AddPoint(Punkt(53))
            Rand_1.AddPoint(Punkt(52))
            Rand_1.AddPoint(Punkt(31))
            Rand_1.AddPoint(Punkt(32))
            PsiDetail.CreateHeatBoundary(BoundaryType.Outside, Rand_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Rand_2 As New Poly2()
            Rand_2.AddPoint(Punkt(54))
            Rand_2.AddPoint(Punkt(55))
            Rand_2.AddPoint(Punkt(51))
            Rand_2.AddPoint(Punkt(50))
            ' The ground boundary runs along the bottom of layer 3 and then out along the
            ' underside of layer 2 to the floor end.
            PsiDetail.CreateHeatBoundary(BoundaryType.Ground, Rand_2, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            Dim Rand_3 As New Poly2()
            Rand_3.AddPoint(Punkt(23))
            Rand_3.AddPoint(Punkt(1))
            ' Both inside boundaries meet at Punkt(1). This one follows the inner wall face, and
            ' the next one follows the floor top.
            PsiDetail.CreateHeatBoundary(BoundaryType.Inside, Rand_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Rand_4 As New Poly2()
            Rand_4.AddPoint(Punkt(1))
            Rand_4.AddPoint(Punkt(3))
            PsiDetail.CreateHeatBoundary(BoundaryType.Inside, Rand_4, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            ' The U1 cut crosses the wall and the U2 cut crosses the floor. Each uses the matching
            ' effective length computed in Detail_101004_Abmessungen.
            PsiDetail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1)
            PsiDetail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6)

            ' Kinds 0 and 1 give a psi calculation and kind 2 gives a temperature factor. Any
            ' other value leaves CalculationType unchanged.
            Select Case Berechnungsart
                Case 0, 1
                    PsiDetail.CalculationType = eCalculationType.PsiValue
                Case 2
                    PsiDetail.CalculationType = eCalculationType.TemperatureFactor
            End Select

            ' Dimension chains are added only for kinds 0 and 1, so a temperature-factor model is
            ' built without them.
            Select Case Berechnungsart
                Case 0, 1
                    Masskette_einfuegen(PsiDetail, Punkt(120), Punkt(121), -0.3, "AAW")
                    Masskette_einfuegen(PsiDetail, Punkt(122), Punkt(123), 0.3, "Abf")
            End Select

            ' The first text is placed at the middle of the heated area enclosed by the wall and
            ' the floor.
            Text_einfuegen(PsiDetail, Punkt(110), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(PsiDetail, Punkt(111), My.Resources.Name_Auswahl_101_004, HAlignment.Center)

            ' Numbered leaders are drawn only when labelling is switched on. Labels 1 to 3 mark
            ' the floor layers and labels 4 and 5 mark the wall layers.
            If Beschriftung Then
                Fahne_einfuegen(PsiDetail, Punkt(140), Punkt(141), "1", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(142), Punkt(143), "2", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(144), Punkt(145), "3", "SN")
                Fahne_einfuegen(PsiDetail, Punkt(146), Punkt(147), "4", "WO")
                Fahne_einfuegen(PsiDetail, Punkt(148), Punkt(149), "5", "WO")
            End If

            ' Zooms to the model, activates its parent view, and only then closes the form. The
            ' form is closed only after every step has succeeded.
            PsiDetail.ZoomAll()
            CyCore.Application.OnMdiChildActivate(PsiDetail.ParentView)
            Close()
        Catch ex As Exception
            ' Shows only the exception message, so the form stays open for corrections.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 101005: it enables eight material selectors and eight thickness
    ''' fields, gives each selector a default material, sets the thickness values and loads the
    ''' template preview.
    ''' </summary>
    Private Sub Detail_101005_Setzen()
        Dim Anzahl As Integer
        ' Only indices 1 to Anzahl are filled and read. Index 0, 9 and 10 stay Nothing.
        Dim Materialien(10) As IAECMaterial
        Berechungsart_Setzen(2, False, False, False, True, False, False)
        Anzahl = 8
        Materialauswahl_aktivieren(Anzahl)
        Materialdicke_aktivieren(Anzahl)
        ' Some material names are used twice: indices 4 and 6 share Material_Putz, and indices 5
        ' and 7 share Material_Mauerwerk_YTONG_WM.
        Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        ' Each enabled selector Index receives Materialien(Index), so Anzahl must not exceed the
        ' highest filled index.
        For Index As Integer = 1 To Anzahl
            Auswahl_Material(Index).InitMaterialSelector(Materialien(Index))
        Next
        ' In every call the first of the three values lies between the other two. For field 8 all
        ' three values are 0.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.3, 0.24, 0.6)
        Materialdicke_8_setzen(0, 0, 0)
        Vorlage_Vorschau(101005)
    End Sub

    Private Sub Detail_101005_Vorschau()
        ' The path is built with backslashes, and each one is replaced by the platform separator
        ' so the same string also works where the separator differs. A missing file makes
        ' Image.FromFile throw.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101005-beheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Lays out detail 101005: the same floor as detail 101004, a three-layer wall above it, a
    ''' three-layer wall below layer 3, and strips at the slab edge. The results are written to
    ''' Punkt and Wirkungslaenge.
    ''' </summary>
    Private Sub Detail_101005_Abmessungen()
        Dim Dicke1 As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke3 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke4 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke5 As Double = CSng(Dicke_Material_5.Text)
        Dim Dicke6 As Double = CSng(Dicke_Material_6.Text)
        Dim Dicke7 As Double = CSng(Dicke_Material_7.Text)
        Dim Laenge As Double
        ' With the default thicknesses 0.01 + 0.3 + 0.015 = 0.325, three times that is 0.975, so
        ' Laenge becomes 1.
        If (Dicke4 + Dicke5 + Dicke6) * 3 > 1 Then
            Laenge = (Dicke4 + Dicke5 + Dicke6) * 3
        Else
            Laenge = 1
        End If
        ' More indices are needed than for detail 101004, because points run up to 253.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, 0 - Dicke1 - Dicke2)
        Punkt(3) = New Vector2(Laenge, 0)
        Punkt(4) = New Vector2(Laenge, 0 - Dicke1 - Dicke2)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke1)
        Punkt(7) = New Vector2(0.02, 0 - Dicke1 - Dicke2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke1 - Dicke2)
        Punkt(9) = New Vector2(Laenge, 0 - Dicke1)
        Punkt(10) = New Vector2(Laenge, 0 - Dicke1 - Dicke2 / 2)
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(0 - Dicke4, 0 - Dicke1 - Dicke2)
        Punkt(22) = New Vector2(0 - Dicke4, Laenge)
        Punkt(23) = New Vector2(0, Laenge)
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(0 - Dicke4 - Dicke5, 0 - Dicke1 - Dicke2)
        Punkt(32) = New Vector2(0 - Dicke4 - Dicke5, Laenge)
        Punkt(33) = Punkt(22)
        ' Points 40 to 43 outline the outermost upper wall layer Dicke6. Its left edge at x =
        ' -(Dicke4 + Dicke5 + Dicke6) is the outer face used for dimensions and U-values.
        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2)
        Punkt(42) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, Laenge)
        Punkt(43) = Punkt(32)
        ' The x term simplifies to Dicke7 - Dicke5. Going left, the lower wall holds Dicke4 (60 to
        ' 61), Dicke7 (61 to 71) and Dicke6 (71 to 81), and it extends Laenge below layer 3. With
        ' the defaults, 60.x = 0, 61.x = -0.01, 71.x = -0.31 and 81.x = -0.325, so the outer face
        ' lines up with the upper wall.
        Punkt(60) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7 + Dicke4, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(61) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(62) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge)
        Punkt(63) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7 + Dicke4, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge)
        Punkt(70) = Punkt(61)
        Punkt(71) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(72) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge)
        Punkt(73) = Punkt(62)
        Punkt(80) = Punkt(71)
        Punkt(81) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(82) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge)
        Punkt(83) = Punkt(72)
        ' The slab height (layer 3) is split into strips from the outside inward. Points 140 to
        ' 143 cover width Dicke6, points 130 to 133 cover 0.07, points 120 to 123 cover 0.03,
        ' points 110 to 113 reach up to 0.07 short of point 61, and points 100 to 103 run from
        ' there to Laenge.
        Punkt(100) = Punkt(4)
        Punkt(101) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7 - 0.07, 0 - Dicke1 - Dicke2)
        Punkt(102) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7 - 0.07, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(103) = New Vector2(Laenge, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(110) = New Vector2(0 - Dicke4 - Dicke5 + 0.07 + 0.03, 0 - Dicke1 - Dicke2)
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Vector2(0 - Dicke4 - Dicke5 + 0.07 + 0.03, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(120) = New Vector2(0 - Dicke4 - Dicke5 + 0.07, 0 - Dicke1 - Dicke2)
        Punkt(121) = New Vector2(0 - Dicke4 - Dicke5 + 0.07 + 0.03, 0 - Dicke1 - Dicke2)
        Punkt(122) = New Vector2(0 - Dicke4 - Dicke5 + 0.07 + 0.03, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(123) = New Vector2(0 - Dicke4 - Dicke5 + 0.07, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(130) = New Vector2(0 - Dicke4 - Dicke5, 0 - Dicke1 - Dicke2)
        Punkt(131) = New Vector2(0 - Dicke4 - Dicke5 + 0.07, 0 - Dicke1 - Dicke2)
        Punkt(132) = New Vector2(0 - Dicke4 - Dicke5 + 0.07, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(133) = New Vector2(0 - Dicke4 - Dicke5, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(140) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2)
        Punkt(141) = New Vector2(0 - Dicke4 - Dicke5, 0 - Dicke1 - Dicke2)
        Punkt(142) = New Vector2(0 - Dicke4 - Dicke5, 0 - Dicke1 - Dicke2 - Dicke3)
        Punkt(143) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2 - Dicke3)
        ' A rectangle 1 wide lies outside the outer face, from the underside of layer 2 down to
        ' the bottom of the lower wall.
        Punkt(150) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2)
        Punkt(151) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge)
        Punkt(152) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 - 1, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge)
        Punkt(153) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 - 1, 0 - Dicke1 - Dicke2)
        ' U-value cuts cross the upper wall at half Laenge (points 200 and 201) and the full lower
        ' wall at its mid-height (points 202 and 203).
        Punkt(200) = New Vector2(0, Laenge / 2)
        Punkt(201) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, Laenge / 2)
        Punkt(202) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7 + Dicke4, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge / 2)
        Punkt(203) = New Vector2(0 - Dicke4 - Dicke5 - Dicke6, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge / 2)
        Punkt(210) = New Vector2(Laenge / 2, Laenge / 2)
        Punkt(211) = New Vector2(Laenge / 2, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge / 2)
        ' The title is centred above the upper wall, 0.3 above its top.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)
        ' Dimension anchors on the outer face: the upper wall from point 220 to point 221, and the
        ' lower wall from point 223 down to point 222. Points 220 and 223 have the same
        ' coordinates.
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(82).y)
        Punkt(223) = New Vector2(Punkt(41).x, Punkt(140).y)
        Punkt(240) = New Vector2(Laenge / 2 + 0.1, Punkt(3).y - Dicke1 / 2)
        Punkt(241) = New Vector2(Laenge / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Laenge / 2 + 0.18, Punkt(3).y - Dicke1 - Dicke2 / 2)
        Punkt(243) = New Vector2(Laenge / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Laenge / 2 + 0.26, Punkt(3).y - Dicke1 - Dicke2 - Dicke3 / 2)
        Punkt(245) = New Vector2(Laenge / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(246) = New Vector2(Punkt(1).x - Dicke4 / 2, Laenge / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Laenge / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Dicke4 - Dicke5 / 2, Laenge / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Laenge / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke4 - Dicke5 - Dicke6 / 2, Laenge / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Laenge / 2 + 0.26)
        ' The leader for the lower wall's Dicke7 layer starts mid-layer, 0.2 below its mid-height,
        ' and ends 0.1 right of the lower wall's inner face.
        Punkt(252) = New Vector2(Punkt(1).x - Dicke4 - Dicke5 - Dicke6 + Dicke6 + Dicke7 / 2, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge / 2 - 0.2)
        Punkt(253) = New Vector2(Punkt(63).x + 0.1, 0 - Dicke1 - Dicke2 - Dicke3 - Laenge / 2 - 0.2)
        ' The lower wall's length adds only Dicke3. With the defaults and Laenge 1 this gives 1.1
        ' and 1.2.
        Wirkungslaenge(1) = Laenge + Dicke1 + Dicke2
        Wirkungslaenge(2) = Laenge + Dicke3
    End Sub

End Class
