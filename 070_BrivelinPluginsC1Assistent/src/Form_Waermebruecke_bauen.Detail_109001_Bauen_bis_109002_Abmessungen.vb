' Builds a two-dimensional thermal-bridge detail in the PsiTherm module. Detail_109002_Setzen
' loads six default materials and thickness settings into the form. Detail_109002_Abmessungen
' turns the six thickness inputs into corner points held in the shared Punkt and Wirkungslaenge
' arrays, and Detail_109002_Vorschau shows a preview picture. Detail_109001_Bauen reads the
' calculation type and calls its dimensions routine. It then fills a new PsiTherm view with
' material areas, insulation hatches, boundary conditions, U-value sections, dimension chains,
' texts and flags, all looked up by fixed Punkt indices. The dimensions call must come first
' because every polygon reads Punkt, and the form closes itself once building succeeds.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyPlugIn
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports System.Windows
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

' ## 109001 ##################################################################################################

   Private Sub Detail_109001_Bauen()

        Try

            ' The item data of the chosen entry selects the calculation type, not its list
            ' position. Value 2 selects psi from isotherm and 0 or 1 select plain psi, and only 0
            ' and 1 also get dimension chains further down. Any other value matches no case and
            ' leaves the calculation type as CreatePsiThermView set it.
            Dim Berechungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' --------------------------------------------------------------------------------------------------
            ' -- Abmessungen
            ' --------------------------------------------------------------------------------------------------

            Detail_109001_Abmessungen()

            ' --------------------------------------------------------------------------------------------------
            ' -- Neuer PsiTherm Detail
            ' --------------------------------------------------------------------------------------------------

            Dim View As IView = CyCore.Application.ActiveView

            ' From here on everything reads the Punkt entries filled by the dimensions call above;
            ' the detail is created on whichever view is active at this moment.
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20.0)

            ' Leaving here skips Close at the end, so the form stays open when no detail is
            ' returned.
            If Detail Is Nothing Then Exit Sub

            ' --------------------------------------------------------------------------------------------------
            ' -- Materialien
            ' --------------------------------------------------------------------------------------------------

            Dim Material_1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Selectors 1 to 5 feed areas 1 to 5 in order; the invisible selectors 2 and 3 supply
            ' the interior areas and the right-hand fill below.
            Dim Material_2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_3 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_4 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_5 As IAECMaterial = Auswahl_Material(5).AecMaterial

            Dim Material_6 As IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim Material_Luft_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_7 As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Material_8 As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            ' -----------------------------------------------------------------------------
            ' -- Geometrie
            ' -----------------------------------------------------------------------------

            ' -- bis 30 Scheidung von innen und aussen (Abstand 1 m)

            ' -- 1
            Dim PolyMR1 As New Geo2D.Poly2
            ' Each heat area is a polygon built from consecutive Punkt entries; this one has six
            ' corners, the others four. Mesh density is set per area: low for areas 1 and 3, high
            ' for 2, 4 and 5, mid for the interior and remaining fills.
            PolyMR1.AddPoint(Punkt(0)) ' X y
            PolyMR1.AddPoint(Punkt(1)) ' X y
            PolyMR1.AddPoint(Punkt(2)) ' X y
            PolyMR1.AddPoint(Punkt(3)) ' X y
            PolyMR1.AddPoint(Punkt(4)) ' X y
            PolyMR1.AddPoint(Punkt(5)) ' X y
            Detail.CreateHeatArea(PolyMR1, Material_1, False, eMeshDensity.eMeshDensity_Low, False)

            ' -- 2
            Dim PolyMR2 As New Geo2D.Poly2
            PolyMR2.AddPoint(Punkt(10)) ' X y
            PolyMR2.AddPoint(Punkt(11)) ' X y
            PolyMR2.AddPoint(Punkt(12)) ' X y
            PolyMR2.AddPoint(Punkt(13)) ' X y
            Detail.CreateHeatArea(PolyMR2, Material_2, False, eMeshDensity.eMeshDensity_High, False)

            ' -- 3
            Dim PolyMR3 As New Geo2D.Poly2
            PolyMR3.AddPoint(Punkt(30)) ' X y
            PolyMR3.AddPoint(Punkt(31)) ' X y
            PolyMR3.AddPoint(Punkt(32)) ' X y
            PolyMR3.AddPoint(Punkt(33)) ' X y
            Detail.CreateHeatArea(PolyMR3, Material_3, False, eMeshDensity.eMeshDensity_Low, False)

            ' -- 4
            Dim PolyMR4 As New Geo2D.Poly2
            PolyMR4.AddPoint(Punkt(50)) ' X y
            PolyMR4.AddPoint(Punkt(51)) ' X y
            PolyMR4.AddPoint(Punkt(52)) ' X y
            PolyMR4.AddPoint(Punkt(53)) ' X y
            Detail.CreateHeatArea(PolyMR4, Material_4, False, eMeshDensity.eMeshDensity_High, False)

            ' -- 5
            Dim PolyMR5 As New Geo2D.Poly2
            PolyMR5.AddPoint(Punkt(70)) ' X y
            PolyMR5.AddPoint(Punkt(71)) ' X y
            PolyMR5.AddPoint(Punkt(72)) ' X y
            PolyMR5.AddPoint(Punkt(73)) ' X y
            Detail.CreateHeatArea(PolyMR5, Material_5, False, eMeshDensity.eMeshDensity_High, False)

            ' The insulation hatch for area 5 receives its corners in the order 71, 70, 72, 73,
            ' which is not the order used for the polygon just above.
            Daemmung_einfuegen(Detail, Punkt(71), Punkt(70), Punkt(72), Punkt(73))

            ' -- Innen 1
            Dim PolyMRI1 As New Geo2D.Poly2
            PolyMRI1.AddPoint(Punkt(80))
            PolyMRI1.AddPoint(Punkt(81))
            PolyMRI1.AddPoint(Punkt(82))
            PolyMRI1.AddPoint(Punkt(83))
            Detail.CreateHeatArea(PolyMRI1, Material_7, False, eMeshDensity.eMeshDensity_Mid, False)

            ' -- Innen 2
            Dim PolyMRI2 As New Geo2D.Poly2
            PolyMRI2.AddPoint(Punkt(90))
            PolyMRI2.AddPoint(Punkt(91))
            PolyMRI2.AddPoint(Punkt(92))
            PolyMRI2.AddPoint(Punkt(93))
            Detail.CreateHeatArea(PolyMRI2, Material_8, False, eMeshDensity.eMeshDensity_Mid, False)

            ' Hatch for the second interior area, again with corners reordered as 90, 93, 91, 92.
            Daemmung_einfuegen(Detail, Punkt(90), Punkt(93), Punkt(91), Punkt(92))

            ' -- Rest mit Luft füllen innen links
           Dim PolyMRLIL As New Geo2D.Poly2
            PolyMRLIL.AddPoint(Punkt(100))
            PolyMRLIL.AddPoint(Punkt(101))
            PolyMRLIL.AddPoint(Punkt(102))
            PolyMRLIL.AddPoint(Punkt(103))
            ' The left remaining area takes Material_2, the selector-2 material, while the right
            ' one below takes the invisible material 3.
            Detail.CreateHeatArea(PolyMRLIL, Material_2, False, eMeshDensity.eMeshDensity_Mid, False)

            ' -- Rest mit Luft füllen innen rechts
           Dim PolyMRLIR As New Geo2D.Poly2
            PolyMRLIR.AddPoint(Punkt(110))
            PolyMRLIR.AddPoint(Punkt(111))
            PolyMRLIR.AddPoint(Punkt(112))
            PolyMRLIR.AddPoint(Punkt(113))
            Detail.CreateHeatArea(PolyMRLIR, Material_8, False, eMeshDensity.eMeshDensity_Mid, False) ' dunkle Luft

            ' Only three corners, 110, 113 and 111, are passed for the hatch of the right-hand
            ' fill.
            Daemmung_einfuegen(Detail, Punkt(110), Punkt(113), Punkt(111))


            ' -- Randtypen definieren

            ' -- Rand aussen 1
            Dim Poly As New Geo2D.Poly2
            ' Boundaries reuse the same Punkt entries as the area edges, so they share exact
            ' coordinates with them. The outside boundaries cover the edge 32 to 31 and the
            ' two-segment chain 31, 72, 73.
            Poly.AddPoint(Punkt(32)) ' X y
            Poly.AddPoint(Punkt(31)) ' X y
            Detail.CreateHeatBoundary(PsiTherm.BoundaryType.outside, Poly, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' -- Rand aussen 2
            Dim Poly2 As New Geo2D.Poly2
            Poly2.AddPoint(Punkt(31)) ' X y
            Poly2.AddPoint(Punkt(72)) ' X y
            Poly2.AddPoint(Punkt(73)) ' X y
            Detail.CreateHeatBoundary(PsiTherm.BoundaryType.outside, Poly2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            ' -- Rand innen 1
            Dim Poly_Innen1 As New Geo2D.Poly2
            ' Both edges meeting at Punkt(0) are inside boundaries.
            Poly_Innen1.AddPoint(Punkt(0)) ' X y
            Poly_Innen1.AddPoint(Punkt(1)) ' X y
            ' Each boundary takes the colour, label and the Psi_ and f_ temperature and Rs values
            ' from its own RB_ field set. Changing a boundary's conditions therefore means
            ' changing those fields, not this call.
            Detail.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Poly_Innen1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            ' -- Rand innen 2
            Dim Poly_Innen2 As New Geo2D.Poly2
            Poly_Innen2.AddPoint(Punkt(0)) ' X y
            Poly_Innen2.AddPoint(Punkt(5)) ' X y
            Detail.CreateHeatBoundary(PsiTherm.BoundaryType.inside, Poly_Innen2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' --------------------------------------------------------------------------------------------------
            ' -- U-Wert-Querschnitt-Definition
            ' --------------------------------------------------------------------------------------------------

            Dim UW_1 As Vector2 = Punkt(200)
            Dim UW_2 As Vector2 = Punkt(201)
            ' Two U-value sections cut the construction between point pairs 200–201 and 202–203.
            ' Each is labelled U1 or U2, carries the matching Wirkungslaenge entry from the
            ' dimensions routine and a factor of 1.0.
            Detail.CreateUValueSection(UW_1, UW_2, "U1", Wirkungslaenge(1), 1.0)

            Dim UW_3 As Vector2 = Punkt(202)
            Dim UW_4 As Vector2 = Punkt(203)
            Detail.CreateUValueSection(UW_3, UW_4, "U2", Wirkungslaenge(2), 1.0)

            ' -- Berechnungsart
            Select Case Berechungsart
                Case 2
                Detail.CalculationType = eCalculationType.eCalculationType_PsiValueFromIsotherm

                Case 0, 1
                Detail.CalculationType = eCalculationType.eCalculationType_PsiValue
            End Select

            ' --------------------------------------------------------------------------------------------------
            ' -- Bemaßung
            ' --------------------------------------------------------------------------------------------------

            Select Case Berechungsart
                Case 0, 1
                    ' Both chains use the offset -0.3; the codes AAW and AD are handed to
                    ' Masskette_einfuegen as they stand.
                    Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW")
                    Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AD")

            End Select

            ' --------------------------------------------------------------------------------------------------
            ' -- Text einfügen
            ' --------------------------------------------------------------------------------------------------

            'Bauteil
            Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.eHAlignment_Left)

            'Name
            Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_109_001, HAlignment.eHAlignment_Left)

            ' -- Fahnen

            If Beschriftung = True Then

                ' 1
                Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "WO")
                ' 2
                Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "WO")
                ' 3
                Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "WO")
                ' 4
                Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "4", "NS")
                ' 5
                Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "5", "NS")

            End If

            ' --------------------------------------------------------------------------------------------------
            ' -- ZoomAll
            ' --------------------------------------------------------------------------------------------------

            Detail.ZoomAll()
            ' The parent view of the finished detail is activated as the MDI child, and only then
            ' does the wizard form close itself.
            CyCore.Application.OnMdiChildActivate(Detail.ParentView)
            Close()
        Catch ex As Exception
            ' Any exception while building is shown with its message and stack trace. Close is not
            ' reached, so the form stays open, and nothing here removes what was already added to
            ' the detail.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try

    End Sub

    ' ## 109002 ##################################################################################################

    Private Sub Detail_109002_Setzen()

        ' -- Initialiserung Materialauswahl

        Dim Anzahl As Integer
        ' Indices 0 to 10 exist, but only 1 to Anzahl are filled; index 0 stays empty and is never
        ' passed on.
        Dim List_Materials(10) As IAECMaterial

        ' -- Berechnungsart aktivieren

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' -- Auswahl der Anzahl der aktiven Umrandungen

        Anzahl = 6

        ' -- Aktivierung der Dickenauswahl und der zugehörigen Materialien

        Materialauswahl_aktivieren(Anzahl)
        ' Anzahl = 6 enables six material selectors and six thickness inputs, which the dimensions
        ' routine later reads from Dicke_Material_1 to Dicke_Material_6.
        Materialdicke_aktivieren(Anzahl)

        ' -- Default-Materialien

        List_Materials(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Entry i of this list goes to selector i in the loop below; slots 1 and 4 both receive
        ' the Material_Putz entry.
        List_Materials(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        List_Materials(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        List_Materials(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        List_Materials(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        List_Materials(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)

        For i As Integer = 1 To Anzahl
            ' The loop bound comes from Anzahl, so Anzahl must stay at or below the upper bound 10
            ' of List_Materials.
            Auswahl_Material(i).InitMaterialSelector(List_Materials(i))
        Next i

        ' -- Default-Dicken

        ' --- Material 1 ---
        Materialdicke_1_setzen(0.010, 0.002, 0.050)

        ' --- Material 2 ---
        Materialdicke_2_setzen(0.175, 0.100, 0.600)

        ' --- Material 3 ---
        Materialdicke_3_setzen(0.100, 0.050, 0.300)

        ' --- Matrial 4 ---
        Materialdicke_4_setzen(0.015, 0.002, 0.050)

        ' --- Matrial 5 ---
        Materialdicke_5_setzen(0.160, 0.150, 0.300)

        ' --- Matrial 6 ---
        Materialdicke_6_setzen(0.100, 0.050, 0.300)

        ' -- Vorlage Vorschau setzen

        Vorlage_Vorschau(109002)

    End Sub

    ''' <summary>
    ''' Shows the preview picture from the PlugIns\C1Assistent folder below the application
    ''' directory.
    ''' </summary>
    Private Sub Detail_109002_Vorschau()
        ' Backslashes are replaced by the platform's directory separator, so the same path text
        ' also works where the separator differs. A missing file makes FromFile throw, and nothing
        ' here catches that.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_109002.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Converts the six thickness inputs into the shared Punkt table and the two Wirkungslaenge
    ''' values. All coordinates are relative to the origin Punkt(0), where the inner faces meet.
    ''' </summary>
    Private Sub Detail_109002_Abmessungen()

        ' -----------------------------------------------------------------------------
        ' -- Abmessungen
        ' -----------------------------------------------------------------------------

        Dim Material_Ueberhang_Links As Double = CSng(Dicke_Material_1.Text)
        ' CSng parses with the current culture and rounds to single precision before widening, so
        ' 0.175 arrives as about 0.17499999702; text that is not a number raises an exception.
        Dim Material_Mauerwerk_Links As Double = CSng(Dicke_Material_2.Text)
        Dim Material_Luft_Links As Double = CSng(Dicke_Material_3.Text)
        Dim Material_Ueberhang_Rechts As Double = CSng(Dicke_Material_4.Text)
        Dim Material_Mauerwerk_Rechts As Double = CSng(Dicke_Material_5.Text)
        Dim Material_Luft_Rechts As Double = CSng(Dicke_Material_6.Text)

        ' Fixed x offsets measured from the line x = -(Dicke 1 + Dicke 2): 0.15 places points 71,
        ' 72, 80 and 83, 0.02 places 81, 82, 90 and 93, and 0.07 places 50, 53, 100 and 103.
        Dim Breite_X_innen As Double = 0.15
        ' The height of strips 80–83 and 90–93 follows Dicke 6.
        Dim Breite_X_40 As Double = Material_Luft_Rechts
        Dim Breite_X_5 As Double = 0.02
        Dim Breite_X_4 As Double = 0.07
        ' Angle 2 is passed to Punkt_XWert_Winkel for points 73 and 74.
        Dim Winkel As Double = 2
        Dim L As Double

        ' L, the length of the arms, is three times (Dicke 1 + Dicke 2 + Dicke 4), but at least 1.
        ' With the defaults, 0.010 + 0.175 + 0.015 = 0.2, and times 3 gives 0.6, so L = 1. With
        ' 0.05 + 0.6 + 0.05 = 0.7 the result is L = 2.1.
        If (((Material_Ueberhang_Links + Material_Mauerwerk_Links + Material_Ueberhang_Rechts) * 3) > 1) Then
            L = ((Material_Ueberhang_Links + Material_Mauerwerk_Links + Material_Ueberhang_Rechts) * 3)
        Else
            L = 1
        End If

        ' ReDim without Preserve discards all earlier points and leaves indices 0 to 300; entries
        ' not assigned below keep their default value. Wirkungslaenge gets indices 0 to 2, of
        ' which only 1 and 2 are set.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' -----------------------------------------------------------------------------
        ' -- Geometrie
        ' -----------------------------------------------------------------------------

        ' -- bis 30 Scheidung von innen und aussen (Abstand 1 m)

        ' -- 0 bis 5
        Punkt(0) = New Vector2(0.0, 0.0)
        ' Six corners of an L-shaped band of thickness Dicke 1 whose inner faces lie on x = 0 and
        ' y = 0. It spans x from -Dicke 1 to L on top and y from -L to Dicke 1 on the left.
        Punkt(1) = New Vector2(0.0 + L, 0.0)
        Punkt(2) = New Vector2(0.0 + L, 0.0 + Material_Ueberhang_Links)
        Punkt(3) = New Vector2(0.0 - Material_Ueberhang_Links, 0.0 + Material_Ueberhang_Links)
        Punkt(4) = New Vector2(0.0 - Material_Ueberhang_Links, 0.0 - L)
        Punkt(5) = New Vector2(0.0, 0.0 - L)

        ' -- 10 bis 13
        Punkt(10) = New Vector2(0.0 - Material_Ueberhang_Links, 0.0 + Material_Ueberhang_Links)
        ' Vertical strip of Dicke 2 directly outside the band, from y = -L up to y = Dicke 1.
        Punkt(11) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 + Material_Ueberhang_Links)
        Punkt(12) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 - L)
        Punkt(13) = New Vector2(0.0 - Material_Ueberhang_Links, 0.0 - L)

        ' -- 20 bis 23
        Punkt(20) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        ' Next strip outward, Dicke 3 wide, reaching up to y = Dicke 1 + Dicke 5.
        Punkt(21) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(22) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links, 0.0 - L)
        Punkt(23) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 - L)

        ' -- 30 bis 33
        Punkt(30) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        ' Outermost strip, Dicke 4 wide. Its outer face x = -(Dicke 1 + 2 + 3 + 4) is reused by
        ' sections, texts and dimensions, and with the defaults it is -(0.010 + 0.175 + 0.100 +
        ' 0.015) = -0.3.
        Punkt(31) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links - Material_Ueberhang_Rechts, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(32) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links - Material_Ueberhang_Rechts, 0.0 - L)
        Punkt(33) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links, 0.0 - L)

        ' -- 50 bis 53
        Punkt(50) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_4, 0.0 + Material_Ueberhang_Links)
        ' Horizontal layer of Dicke 5 resting on the band, starting 0.07 right of the line x =
        ' -(Dicke 1 + Dicke 2) and running to x = L.
        Punkt(51) = New Vector2(0.0 + L, 0.0 + Material_Ueberhang_Links)
        Punkt(52) = New Vector2(0.0 + L, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(53) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_4, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)

        ' -- 70 bis 74
        Punkt(70) = New Vector2(0.0 + L, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        ' Layer of Dicke 6 on top of the Dicke 5 layer; point 71 sits 0.15 right of that line, and
        ' 72 lies directly above 71.
        Punkt(71) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_innen, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(72) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_innen, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts + Material_Luft_Rechts)
        ' Point 73 comes from Punkt_XWert_Winkel with angle 2, the horizontal distance from 72 to
        ' 70, and start point 72. With the defaults that distance is 1 - (-0.035) = 1.035. Point
        ' 74 uses half of it and later anchors U-value section 2.
        Punkt(73) = Punkt_XWert_Winkel(Winkel, Punkt(70).x - Punkt(72).x, Punkt(72))
        Punkt(74) = Punkt_XWert_Winkel(Winkel, (Punkt(70).x - Punkt(72).x) / 2, Punkt(72))

        ' -- 80 bis 83
        Punkt(80) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_innen, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        ' Strip between the offsets 0.02 and 0.15 above the Dicke 5 layer, Dicke 6 high; point 80
        ' coincides with 71.
        Punkt(81) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_5, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(82) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_5, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts + Breite_X_40)
        Punkt(83) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_innen, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts + Breite_X_40)

        ' -- 90 bis 93
        Punkt(90) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_5, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        ' Narrow 0.02-wide strip to its left, starting on the line x = -(Dicke 1 + Dicke 2).
        Punkt(91) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(92) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts + Breite_X_40)
        Punkt(93) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_5, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts + Breite_X_40)

        ' -- 100 bis 103
        Punkt(100) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_4, 0.0 + Material_Ueberhang_Links)
        ' Gap of width 0.07 between that line and the start of the Dicke 5 layer, at the layer's
        ' height; corners 100 and 103 equal 50 and 53.
        Punkt(101) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 + Material_Ueberhang_Links)
        Punkt(102) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)
        Punkt(103) = New Vector2(0.0 - Material_Ueberhang_Links - Material_Mauerwerk_Links + Breite_X_4, 0.0 + Material_Ueberhang_Links + Material_Mauerwerk_Rechts)

        ' -- 200 bis 203
        Punkt(200) = New Vector2(0, 0 - L / 2)
        ' Section 1 runs horizontally at y = -L/2 from the inner face x = 0 to the outer face of
        ' strip 30–33. Section 2 runs vertically at the x of point 74, from y = 0 to the height of
        ' 74.
        Punkt(201) = New Vector2(0 - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links - Material_Ueberhang_Rechts, 0 - L / 2)
        Punkt(202) = New Vector2(Punkt(74).x, 0.0)
        Punkt(203) = New Vector2(Punkt(74).x, Punkt(74).y)

        ' -- 210 bis 212
        Punkt(210) = New Vector2(L / 2, 0 - L / 2)
        ' Text anchors: 210 lies at (L/2, -L/2), which is (0.5, -0.5) with the defaults. Point 212
        ' is centred between the outer face and x = L, 0.5 above the top of the Dicke 5 layer.
        Punkt(212) = New Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(31).y + 0.5)

        ' -- 220 bis 223
        Punkt(220) = New Vector2(Punkt(32).x, Punkt(32).y)
        ' Dimension 1, whose length becomes Wirkungslaenge(1), runs along the outer face from y =
        ' -L to the top of the Dicke 6 layer. Both points share x, so only y differs: with the
        ' defaults from -1 to 0.27, which is 1.27.
        Punkt(221) = New Vector2(Punkt(31).x, Punkt(72).y)
        ' Dimension 2, whose length becomes Wirkungslaenge(2), runs horizontally at y = Dicke 1 +
        ' Dicke 5 from the outer face to the x of point 73.
        Punkt(222) = New Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Vector2(Punkt(73).x, Punkt(31).y)

        ' -- 240 bis 251 Beschriftung
        Punkt(240) = New Vector2(Punkt(0).x - Material_Ueberhang_Links / 2, 0 - L / 2 + 0.1)
        ' Flag start points sit at the middle of each vertical layer, and all end at x = 0.125.
        ' Their heights step by 0.08 upward from -L/2 + 0.1, which keeps the leader lines apart.
        Punkt(241) = New Vector2(Punkt(0).x + 0.125, 0 - L / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(0).x - Material_Ueberhang_Links - Material_Mauerwerk_Links / 2, 0 - L / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.125, 0 - L / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(0).x - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links / 2, 0 - L / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.125, 0 - L / 2 + 0.26)
        Punkt(246) = New Vector2(Punkt(0).x - Material_Ueberhang_Links - Material_Mauerwerk_Links - Material_Luft_Links - Material_Ueberhang_Rechts / 2, 0 - L / 2 + 0.34)
        Punkt(247) = New Vector2(Punkt(0).x + 0.125, 0 - L / 2 + 0.34)
        ' Flags for the horizontal layers start at the mid-height of the Dicke 5 and Dicke 6
        ' layers, at x = L/2 + 0.1 and L/2 + 0.18, and end at y = -0.2, since Punkt(1).y is 0.
        Punkt(248) = New Vector2(L / 2 + 0.1, Punkt(1).y + Material_Ueberhang_Links + Material_Mauerwerk_Rechts / 2)
        Punkt(249) = New Vector2(L / 2 + 0.1, Punkt(1).y - 0.2)
        Punkt(250) = New Vector2(L / 2 + 0.18, Punkt(1).y + Material_Ueberhang_Links + Material_Mauerwerk_Rechts + Material_Luft_Rechts / 2)
        Punkt(251) = New Vector2(L / 2 + 0.18, Punkt(1).y - 0.2)

        ' -----------------------------------------------------------------------------
        ' -- Wirkungslängen
        ' -----------------------------------------------------------------------------

        ' -- Außen
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))

        ' -- Innen
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class 'Form_Waermebruecke_bauen
