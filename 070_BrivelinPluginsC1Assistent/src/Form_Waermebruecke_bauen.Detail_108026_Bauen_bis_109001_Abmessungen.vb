' Builds heat-flow details in a PsiTherm view and prepares the form and geometry for a window
' lintel detail. The Setzen routine sets up the form: the calculation type, how many material
' selectors and thickness fields are active, their default materials and thickness ranges, and the
' preview image. The Abmessungen routine reads the thickness boxes and fills the shared Punkt
' array and the Wirkungslaenge array with coordinates and effective lengths. The Bauen routine
' calls its Abmessungen routine first and then reads Punkt by fixed index to create the areas,
' boundaries, U-value sections, dimension chains, texts and flags, so the two routines must agree
' on every index.
Imports System
Imports System.Drawing
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports CyApplication = Torvolio.CyCore.Application
Imports CyAECManager = Torvolio.CaltaRa.AECManager

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------------------------------------------------------------------
    ' Form Berechnungsart
    '---------------------------------------------------------------------------------------------------------------------------------------
    'Code wird in der Form ausgeführt, wenn ein Detail ausgewählt wird 

    '---------------------------------------------------------------------------------------------------------------------------------------
    ' Form Material
    '---------------------------------------------------------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------------------------------------------------------
    ' Form Randbedingung
    '---------------------------------------------------------------------------------------------------------------------------------------


    '---------------------------------------------------------------------------------------------------------------------------------------
    ' 80000 - ETA - Keller
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    '80000_Außen_Sockel_01	
    '80000_Außen_Loggia_1	
    '80000_Balkon_Außen_Front		
    '80000_Innen_Fenster_Laibung_1	
    '80000_Innen_Tür_Laibung_1	


    '---------------------------------------------------------------------------------------------------------------------------------------
    ' 81000 - ETA - Befenster
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    '81001_Rollladenkasten_Sturz_rechteckig	
    '81002_Rollladenkasten_Sturz_rund	
    '81010_Mauerwerk_Wandbildner	
    '81030_Befeslter_Riss_1	


    '---------------------------------------------------------------------------------------------------------------------------------------
    ' 82000 - ETA - Raumecken
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    ' Raumeck_innen_Betondecke_2D	
    ' ---------------------------------------------------------------------------------------------------------------------------------------

    Private Sub Detail_108026_Bauen()
        ' Any exception in the steps below is shown as its message plus stack trace in a message
        ' box. In that case Me.Close is skipped, so the form stays open.
        Try
            ' Berechnungsart ermitteln
            ' --------------------------
            Dim nBerechnungsArt As Integer
            ' The item data of the selected entry picks the calculation type, not its list
            ' position. Values 0 and 1 lead to US_Fusspunkt with interior dimension chains, and 2
            ' leads to US_Eckpunkt without them.
            nBerechnungsArt = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Punkte berechnen
            ' -------------------
            Detail_108026_Abmessungen()

            ' Bauen des Details
            ' -------------------
            Dim ActiveView As IView = CyApplication.ActiveView
            ' Each call creates a new PsiTherm detail on the active view. If creation returns
            ' Nothing, the routine exits without a message and leaves the form open.
            Dim PsiDetail1 As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ActiveView, 20.0)
            If PsiDetail1 Is Nothing Then Exit Sub

            'Materialzuweisung
            ' ---------------------
            Dim Material_Leicht_Mauerwerk As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Selector n supplies the material for the layer configured at position n when the
            ' detail was set up. Reordering the selectors therefore changes which polygon gets
            ' which material.
            Dim Material_Kalksandstein As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Schotter As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_EPS_Daemmung As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_Beton As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_Klimamauerstein_Multipor As IAECMaterial = Auswahl_Material(6).AecMaterial

            Dim Material_AChtung As IAECMaterial = Auswahl_Material(0).AecMaterial
            ' The air layer and the GK layer take their materials from entries 0 and 2 of the
            ' separate Auswahl_Material_unsichtbar array, not from the user-numbered selectors.
            Dim Material_Luftschicht As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_GK_daemmung As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial

            'Erstellung der Flächen
            ' --------------------------

            'Erstellung der Außenwand 30cm Leichtmauerwerk 
            Dim Area30_has As Poly2
            Area30_has = New Poly2
            ' A Poly2 outline is formed by the order in which points are added, so the points must
            ' follow the perimeter. Points 0 to 5 trace a six-corner outline for this wall.
            Area30_has.AddPoint(Punkt(0))


            Area30_has.AddPoint(Punkt(1))
            Area30_has.AddPoint(Punkt(2))
            Area30_has.AddPoint(Punkt(3))
            Area30_has.AddPoint(Punkt(4))
            Area30_has.AddPoint(Punkt(5))

            ' The two False arguments are kept the same for every area. The mesh density varies
            ' per area: Normal, High or Rough.
            PsiDetail1.CreateHeatArea(Area30_has, Material_Leicht_Mauerwerk, False, eMeshDensity.Normal, False)


            'Erstellung der Innenwand 15cm Kalksandstein
            Dim Area15_has As Poly2
            Area15_has = New Poly2
            ' Points 10 to 13 must also go around the rectangle in order; swapping two of them
            ' would produce a crossed outline.
            Area15_has.AddPoint(Punkt(10))

            Area15_has.AddPoint(Punkt(11))
            Area15_has.AddPoint(Punkt(12))
            Area15_has.AddPoint(Punkt(13))

            PsiDetail1.CreateHeatArea(Area15_has, Material_Kalksandstein, False, eMeshDensity.High, False)

            'Erstellung des Fußbodens 
            Dim Areafussboden_has As Poly2
            Areafussboden_has = New Poly2
            Areafussboden_has.AddPoint(Punkt(20))
            Areafussboden_has.AddPoint(Punkt(21))
            Areafussboden_has.AddPoint(Punkt(22))
            Areafussboden_has.AddPoint(Punkt(23))

            ' After the floor area is created, Daemmung_einfuegen receives three corners of that
            ' same floor rectangle, so the insulation is placed relative to the floor.
            PsiDetail1.CreateHeatArea(Areafussboden_has, Material_Schotter, False, eMeshDensity.High, False)

            'Erstellung der EPS Dämmung
            Daemmung_einfuegen(PsiDetail1, Punkt(23), Punkt(20), Punkt(22))

            'Erstellung der Decke 30 cm EPS Dämmung
            Dim Decke30_has As Poly2
            Decke30_has = New Poly2
            Decke30_has.AddPoint(Punkt(30))
            Decke30_has.AddPoint(Punkt(31))
            Decke30_has.AddPoint(Punkt(32))
            Decke30_has.AddPoint(Punkt(33))

            ' The ceiling insulation is a four-point outline made from points 30 to 33, meshed at
            ' Normal density.
            PsiDetail1.CreateHeatArea(Decke30_has, Material_EPS_Daemmung, False, eMeshDensity.Normal, False)


            'Erstellung der Zwischendecke 1 Beton
            Dim Zwichendecke01_has As Poly2
            Zwichendecke01_has = New Poly2
            Zwichendecke01_has.AddPoint(Punkt(50))
            Zwichendecke01_has.AddPoint(Punkt(51))
            Zwichendecke01_has.AddPoint(Punkt(52))
            Zwichendecke01_has.AddPoint(Punkt(53))

            PsiDetail1.CreateHeatArea(Zwichendecke01_has, Material_Beton, False, eMeshDensity.High, False)


            'Erstellung der Luftschicht 
            Dim Luftschicht01_has As Poly2
            Luftschicht01_has = New Poly2
            Luftschicht01_has.AddPoint(Punkt(60))
            Luftschicht01_has.AddPoint(Punkt(61))
            Luftschicht01_has.AddPoint(Punkt(62))
            Luftschicht01_has.AddPoint(Punkt(63))

            ' The air layer uses the Rough mesh density, unlike the High density used for the
            ' concrete and masonry slabs next to it.
            PsiDetail1.CreateHeatArea(Luftschicht01_has, Material_Luftschicht, False, eMeshDensity.Rough, False)

            'Erstellung der Zwischendecke 2 Klimamauerstein Multipor
            Dim Zwichendecke02_has As Poly2
            Zwichendecke02_has = New Poly2
            Zwichendecke02_has.AddPoint(Punkt(70))
            Zwichendecke02_has.AddPoint(Punkt(71))
            Zwichendecke02_has.AddPoint(Punkt(72))
            Zwichendecke02_has.AddPoint(Punkt(73))

            PsiDetail1.CreateHeatArea(Zwichendecke02_has, Material_Klimamauerstein_Multipor, False, eMeshDensity.High, False)

            ' EPS Dämmung
            Daemmung_einfuegen(PsiDetail1, Punkt(71), Punkt(70), Punkt(72))

            'Erstellung der Decke 15cm Kalksandstein
            Dim Decke15_has As Poly2
            Decke15_has = New Poly2
            Decke15_has.AddPoint(Punkt(80))
            Decke15_has.AddPoint(Punkt(81))
            Decke15_has.AddPoint(Punkt(82))
            Decke15_has.AddPoint(Punkt(83))
            PsiDetail1.CreateHeatArea(Decke15_has, Material_Kalksandstein, False, eMeshDensity.Rough, False)

            'Erstellung des GK-Platte an der Deckenunterseite (2cm)
            Dim Decke_GK_has As Poly2
            Decke_GK_has = New Poly2
            Decke_GK_has.AddPoint(Punkt(90))
            Decke_GK_has.AddPoint(Punkt(91))
            Decke_GK_has.AddPoint(Punkt(92))
            Decke_GK_has.AddPoint(Punkt(93))

            PsiDetail1.CreateHeatArea(Decke_GK_has, Material_GK_daemmung, False, eMeshDensity.Normal, False)


            'Randbedingung
            Dim Rand_Aussen_1_has As Poly2
            Rand_Aussen_1_has = New Poly2
            ' A boundary is an open chain of points, not a closed area. Outside boundary 1 runs
            ' 32-31-30 and then ends at 92, where outside boundary 2 starts, so the two outside
            ' zones meet end to end.
            Rand_Aussen_1_has.AddPoint(Punkt(32))
            Rand_Aussen_1_has.AddPoint(Punkt(31))
            Rand_Aussen_1_has.AddPoint(Punkt(30))
            Rand_Aussen_1_has.AddPoint(Punkt(92))
            ' Each boundary takes its own colour, label and temperature and surface-resistance
            ' values from the matching RB_ fields. These fields are filled on the
            ' boundary-condition page of the form.
            PsiDetail1.CreateHeatBoundary(BoundaryType.outside, Rand_Aussen_1_has, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Rand_Aussen_2_has As Poly2
            Rand_Aussen_2_has = New Poly2
            Rand_Aussen_2_has.AddPoint(Punkt(92))
            Rand_Aussen_2_has.AddPoint(Punkt(93))
            Rand_Aussen_2_has.AddPoint(Punkt(72))
            Rand_Aussen_2_has.AddPoint(Punkt(73))
            PsiDetail1.CreateHeatBoundary(BoundaryType.outside, Rand_Aussen_2_has, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim Rand_Innen_1_has As Poly2
            Rand_Innen_1_has = New Poly2
            ' Both inside boundaries start at Punkt(0). They form two legs from one corner,
            ' running 0-1 and 0-5 along the heated faces of the outer wall.
            Rand_Innen_1_has.AddPoint(Punkt(0))
            Rand_Innen_1_has.AddPoint(Punkt(1))
            PsiDetail1.CreateHeatBoundary(BoundaryType.inside, Rand_Innen_1_has, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Rand_Innen_2_has As Poly2
            Rand_Innen_2_has = New Poly2
            Rand_Innen_2_has.AddPoint(Punkt(0))
            Rand_Innen_2_has.AddPoint(Punkt(5))
            PsiDetail1.CreateHeatBoundary(BoundaryType.inside, Rand_Innen_2_has, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            'U-Wert-Ebenen bemaßen (Die Länge ist hier begrenzt, falls vorhanden)

            PsiDetail1.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)
            ' The U1 and U2 sections span points 200 to 201 and 202 to 203. Their lengths are
            ' limited by Wirkungslaenge entries 1 and 2, which the dimension routine must fill
            ' before this runs.
            PsiDetail1.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1.0)

            'Berechungsart setzen
            '---------------------------------------------------------------------------------------------------------------------------------------
            'US_Fußpunkt ReadStandardGeometry
            '---------------------------------------------------------------------------------------------------------------------------------------

            Select Case nBerechnungsArt


                ' There is no Case Else, so any other item-data value leaves CalculationType at
                ' the new detail's default.
                Case 0, 1
                    PsiDetail1.CalculationType = eCalculationType.US_Fusspunkt

                Case 2
                    PsiDetail1.CalculationType = eCalculationType.US_Eckpunkt

            End Select

            ' Bemaßungen einfügen 
            ' -----------------------
            ' Bemaßungen innen
            If (nBerechnungsArt = 0 Or nBerechnungsArt = 1) Then
                ' Both chains are drawn at an offset of -0.3 from their measured line. Their
                ' labels AAW and AD only appear in the Fusspunkt variants.
                Masskette_einfuegen(PsiDetail1, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(PsiDetail1, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            ' The heated-side label is placed at Punkt(210) and the detail name at Punkt(212).
            ' Both texts come from the resource file and are left-aligned.
            Text_einfuegen(PsiDetail1, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Left)
            Text_einfuegen(PsiDetail1, Punkt(212), My.Resources.Name_Auswahl_108_026, HAlignment.Left)


            ' The six sample flags are only added when Beschriftung is set. Each flag joins an
            ' anchor point inside a layer to a text point, with code WO for flags 1 to 4 and NS
            ' for flags 5 and 6.
            If Beschriftung = True Then
                'Musterfaehnchen
                Fahne_einfuegen(PsiDetail1, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(PsiDetail1, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(PsiDetail1, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(PsiDetail1, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiDetail1, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(PsiDetail1, Punkt(250), Punkt(251), "6", "NS")

            End If

            ' The view is zoomed to its contents and then handed to the application as the active
            ' MDI child. The form closes only after the whole build has succeeded.
            PsiDetail1.ZoomAll()
            CyApplication.OnMdiChildActivate(PsiDetail1.ParentView)

            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    Private Sub Detail_108027_Setzen()

    End Sub
    Private Sub Detail_108027_Vorschau()

    End Sub
    Private Sub Detail_108027_Abmessungen()

    End Sub
    Private Sub Detail_108027_Bauen()

    End Sub
    Private Sub Detail_108028_Setzen()

    End Sub
    Private Sub Detail_108028_Vorschau()

    End Sub
    Private Sub Detail_108028_Abmessungen()

    End Sub
    Private Sub Detail_108028_Bauen()

    End Sub


    '---------------------------------------------------------------------------------------------------------------------------------------
    ' 109000 - ETA - Stürze
    ' ---------------------------------------------------------------------------------------------------------------------------------------
    'Sturz_Standard_1	
    '---------------------------------------------------------------------------------------------------------------------------------------
    ' 109000 - ETA - Stürze
    '---------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Detail_109001_Setzen()
        'Berechnungsart
        Dim materialien(10) As IAECMaterial
        ' The lintel detail enables calculation option 1 and passes False for all six other flags.
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Materialauswahl
        Dim nAnzahl As Integer
        ' nAnzahl sets how many selectors and thickness fields are activated, and it is also the
        ' upper bound of the loop below. It must stay at or below 10, the upper bound of
        ' materialien, because index 0 of materialien is never filled.
        nAnzahl = 5
        Materialauswahl_aktivieren(nAnzahl)
        Materialdicke_aktivieren(nAnzahl)

        ' Entries 1 and 3 both look up Material_Putz. The position of each entry decides which
        ' Dicke_Material_n box the thickness routine reads for that layer.
        materialien(1) = CyAECManager.MaterialDatabase.FindMaterial(Material_Putz)
        materialien(2) = CyAECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        materialien(3) = CyAECManager.MaterialDatabase.FindMaterial(Material_Putz)
        materialien(4) = CyAECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        materialien(5) = CyAECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)

        For i As Integer = 1 To nAnzahl
            ' Each selector starts with the material found by name above. If FindMaterial returns
            ' Nothing for a name, that Nothing is passed on unchanged.
            Auswahl_Material(i).InitMaterialSelector(materialien(i))
        Next

        'Materialdicken
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' In each of the five calls, the first value lies between the second and third. For
        ' example, 0.3 lies between 0.15 and 0.6.
        Materialdicke_2_setzen(0.3, 0.15, 0.6)
        Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Materialdicke_4_setzen(0.16, 0.15, 0.3)
        Materialdicke_5_setzen(0.1, 0.05, 0.3)


        Vorlage_Vorschau(109001)
    End Sub
    ''' <summary>
    ''' The path is written with backslashes and then converted to the platform's directory
    ''' separator. Image.FromFile throws an exception if the file is missing, and this routine does
    ''' not catch it.
    ''' </summary>
    Private Sub Detail_109001_Vorschau()
        'Bild Vorlage
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_109001.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_109001_Abmessungen()

        ' CSng parses the text using the current culture's number format and throws an exception
        ' for non-numeric input. Passing through Single before widening to Double keeps only about
        ' seven significant digits.
        Dim dicke_Styropor As Double = CSng(Dicke_Material_1.Text)
        Dim dicke_Mauerwerk_Multipor_DAA As Double = CSng(Dicke_Material_2.Text)
        Dim dicke_Putz As Double = CSng(Dicke_Material_3.Text)
        Dim dicke_Stahlbeton As Double = CSng(Dicke_Material_4.Text)
        Dim dicke_Mauerwerk As Double = CSng(Dicke_Material_5.Text)


        ' These are fixed offsets, measured from the inner face of layer 2, for the window frame,
        ' frame gap, plaster and system width. They do not change with the entered thicknesses.
        ' winkel is only passed to Punkt_XWert_Winkel.
        Dim System_Fenster_x As Double = 0.15
        Dim Sturz_x As Double = dicke_Mauerwerk
        Dim Fenster_Putzschicht_x As Double = 0.02
        Dim Fenster_Zarge_x As Double = 0.07
        Dim Zarge_Befensterung_x As Double = 0.03
        Dim winkel As Double = 2.0

        Dim laenge As Double
        ' laenge is three times the sum of the first three layers, but never less than 1.0. For
        ' example, with the defaults 0.01 + 0.3 + 0.015 = 0.325, and 0.325 × 3 = 0.975, so laenge
        ' becomes 1.0. With 0.05 + 0.6 + 0.05 = 0.7, laenge becomes 2.1.
        If (dicke_Styropor + dicke_Mauerwerk_Multipor_DAA + dicke_Putz) * 3 > 1 Then laenge = (dicke_Styropor + dicke_Mauerwerk_Multipor_DAA + dicke_Putz) * 3 Else laenge = 1.0

        ' ReDim without Preserve discards the previous contents of both arrays on every run. Punkt
        ' gets indices 0 to 300 and Wirkungslaenge gets indices 0 to 2, and any index not assigned
        ' below keeps its default value.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Punkt(0) is the origin. Layers build up toward negative x from it, and the first layer
        ' reaches to x = laenge on the right. With defaults, Punkt(3) = (-0.01, 0.01) and Punkt(4)
        ' = (-0.01, -1).
        Punkt(0) = New Vector2(0 + 0, 0 + 0)
        Punkt(1) = New Vector2(0 + laenge, 0 + 0)
        Punkt(2) = New Vector2(0 + laenge, 0 + dicke_Styropor)
        Punkt(3) = New Vector2(0 - dicke_Styropor, 0 + dicke_Styropor)
        Punkt(4) = New Vector2(0 - dicke_Styropor, 0 - laenge)
        Punkt(5) = New Vector2(0 + 0, 0 - laenge)

        ' Points 10 to 13 form the layer-2 rectangle directly left of layer 1. Punkt(10) equals
        ' Punkt(3), so the two areas share an edge.
        Punkt(10) = New Vector2(0 - dicke_Styropor, 0 + dicke_Styropor)
        Punkt(11) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 + dicke_Styropor)
        Punkt(12) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 - laenge)
        Punkt(13) = New Vector2(0 - dicke_Styropor, 0 - laenge)


        ' The layer-3 strip rises to the top edge of the lintel, at y = dicke_Styropor +
        ' dicke_Stahlbeton + Sturz_x. Its right edge lies on the left face of layer 2.
        Punkt(30) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 + dicke_Styropor + dicke_Stahlbeton + Sturz_x)
        Punkt(31) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA - dicke_Putz, 0 + dicke_Styropor + dicke_Stahlbeton + Sturz_x)
        Punkt(32) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA - dicke_Putz, 0 - laenge)
        Punkt(33) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 - laenge)

        ' The concrete slab starts 0.07 + 0.03 = 0.1 right of the inner face of layer 2 and
        ' reaches x = laenge. Its height is dicke_Stahlbeton, measured up from y = dicke_Styropor.
        Punkt(50) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x + Zarge_Befensterung_x, 0 + dicke_Styropor)
        Punkt(51) = New Vector2(0 + laenge, 0 + dicke_Styropor)
        Punkt(52) = New Vector2(0 + laenge, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(53) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x + Zarge_Befensterung_x, 0 + dicke_Styropor + dicke_Stahlbeton)


        'Luftschicht
        Punkt(70) = New Vector2(0 + laenge, 0 + dicke_Styropor + dicke_Stahlbeton)
        ' Punkt(73) and Punkt(74) are derived from Punkt(72) by Punkt_XWert_Winkel, using winkel
        ' with the full and half x-distance from 72 to 70. Punkt(74) later sets the U2 section and
        ' the upper end of the AAW chain.
        Punkt(71) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + System_Fenster_x, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(72) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + System_Fenster_x, 0 + dicke_Styropor + dicke_Stahlbeton + dicke_Mauerwerk)
        Punkt(73) = Punkt_XWert_Winkel(winkel, Punkt(70).x - Punkt(72).x, Punkt(72))
        Punkt(74) = Punkt_XWert_Winkel(winkel, (Punkt(70).x - Punkt(72).x) / 2, Punkt(72))

        'Gipskarton(GK) an Decke 
        Punkt(80) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + System_Fenster_x, 0 + dicke_Styropor + dicke_Stahlbeton)
        ' Punkt(80) equals Punkt(71), Punkt(81) equals Punkt(90), and Punkt(82) equals Punkt(93).
        ' This means the GK area and the area made from points 90 to 93 share edges without gaps.
        Punkt(81) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Putzschicht_x, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(82) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Putzschicht_x, 0 + dicke_Styropor + dicke_Stahlbeton + Sturz_x)
        Punkt(83) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + System_Fenster_x, 0 + dicke_Styropor + dicke_Stahlbeton + Sturz_x)

        'Muster Fenstertür
        Punkt(90) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Putzschicht_x, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(91) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(92) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 + dicke_Styropor + dicke_Stahlbeton + Sturz_x)
        Punkt(93) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Putzschicht_x, 0 + dicke_Styropor + dicke_Stahlbeton + Sturz_x)

        ' Points 100 to 103 and 110 to 113 form two side-by-side rectangles, from 0 to 0.07 and
        ' from 0.07 to 0.1 past the inner face of layer 2. Punkt(110) equals Punkt(50).
        Punkt(100) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x, 0 + dicke_Styropor)
        Punkt(101) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 + dicke_Styropor)
        Punkt(102) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(103) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x, 0 + dicke_Styropor + dicke_Stahlbeton)

        Punkt(110) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x + Zarge_Befensterung_x, 0 + dicke_Styropor)
        Punkt(111) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x, 0 + dicke_Styropor)
        Punkt(112) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x, 0 + dicke_Styropor + dicke_Stahlbeton)
        Punkt(113) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA + Fenster_Zarge_x + Zarge_Befensterung_x, 0 + dicke_Styropor + dicke_Stahlbeton)

        'Hilfslinien für Bemaßung

        Punkt(200) = New Vector2(0 + 0, 0 - laenge / 2)
        ' The U1 line is horizontal at y = -laenge/2, running from x = 0 to the outer face of
        ' layer 3. The U2 line is vertical at the x of Punkt(74), running from y = 0 to
        ' Punkt(74).y.
        Punkt(201) = New Vector2(0 - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA - dicke_Putz, 0 - laenge / 2)


        Punkt(202) = New Vector2(Punkt(74).x, 0 + 0)
        Punkt(203) = New Vector2(Punkt(74).x, Punkt(74).y)

        'Bemaßung innen
        'Verortung Fenster Punkt (Menge mit Koord. XY)
        Punkt(210) = New Vector2(0 + laenge / 2, 0 - laenge / 2)
        ' The detail name is placed halfway between the x of Punkt(31) and Punkt(70), and 0.5
        ' above the top of layer 3.
        Punkt(212) = New Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(31).y + 0.5)

        ' Chain AAW runs vertically along the outer face of layer 3, from its bottom up to the
        ' height of Punkt(74). Chain AD runs horizontally along the top, from that face to the x
        ' of Punkt(73).
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y)
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(74).y)
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(31).y)


        'Beschriftung
        Punkt(240) = New Vector2(Punkt(0).x - dicke_Styropor / 2, 0 - laenge / 2 + 0.1)
        Punkt(241) = New Vector2(Punkt(0).x + 0.125, 0 - laenge / 2 + 0.1)

        Punkt(242) = New Vector2(Punkt(0).x - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA / 2, 0 - laenge / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.125, 0 - laenge / 2 + 0.18)

        Punkt(244) = New Vector2(Punkt(0).x - dicke_Styropor - dicke_Mauerwerk_Multipor_DAA - dicke_Putz / 2, 0 - laenge / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.125, 0 - laenge / 2 + 0.26)

        ' These two flags run vertically instead. Their anchors sit at the middle height of the
        ' concrete slab and of the Sturz_x layer, and their text points sit at y = -0.2.
        Punkt(246) = New Vector2(laenge / 2 + 0.1, Punkt(1).y + dicke_Styropor + dicke_Stahlbeton / 2)
        Punkt(247) = New Vector2(laenge / 2 + 0.1, Punkt(1).y - 0.2)
        Punkt(248) = New Vector2(laenge / 2 + 0.18, Punkt(1).y + dicke_Styropor + dicke_Stahlbeton + dicke_Mauerwerk / 2)
        Punkt(249) = New Vector2(laenge / 2 + 0.18, Punkt(1).y - 0.2)

        'U-Wert
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub

End Class
