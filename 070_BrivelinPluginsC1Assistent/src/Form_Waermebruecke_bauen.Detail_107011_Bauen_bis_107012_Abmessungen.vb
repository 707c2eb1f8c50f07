' Builds a thermal-bridge drawing in a PsiTherm view and prepares the form for detail 107012.
' Detail_107011_Bauen reads the chosen calculation type and has the dimensions computed. It then
' turns numbered entries of the shared Punkt array into heat areas, boundaries, U-value sections,
' dimension chains, texts and flags, and closes the form. Detail_107012_Setzen fills the material
' selectors and thickness values and requests the preview, and Detail_107012_Vorschau loads the
' preview picture. Detail_107012_Abmessungen converts the seven thickness fields into Punkt
' coordinates and Wirkungslaenge lengths, so it has to run before those arrays are read for that
' detail.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Variablen


    Private Sub Detail_107011_Bauen()
        ' ******************************************************************************
        ' Bauen des Details

        Try
            Dim AecMaterial_Muell As IAECMaterial
            Dim AecMaterial_Daemmung As IAECMaterial
            Dim AecMaterial_Holz As IAECMaterial
            Dim AecMaterial_Gipskarton As IAECMaterial
            Dim AecMaterial_Ausgleichsebene As IAECMaterial
            Dim AecMaterial_Luftschicht As IAECMaterial
            Dim AecMaterial_Choose1 As IAECMaterial
            Dim AecMaterial_Uebertragung As IAECMaterial
            Dim AecMaterial_Rahmen As IAECMaterial
            Dim AecMaterial_Luft As IAECMaterial

            Dim Berechnungsart As Integer

            ' Reads the integer stored with the selected calculation-type entry, not its list
            ' position. The values 0, 1 and 2 later choose the calculation type and decide whether
            ' dimension chains are drawn, so an entry must be selected before this runs.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs before any Punkt or Wirkungslaenge lookup below, because every polygon,
            ' boundary, section and annotation takes its coordinates or lengths from those arrays.
            Detail_107011_Abmessungen()

            Dim activeView = CyCore.Application.ActiveView

            ' Every area, boundary and annotation below is added to this one PsiTherm object,
            ' which is tied to the view that is active at this moment.
            Dim PsiT_Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(activeView, 20)


            ' When no drawing can be created, the routine leaves without closing the form or
            ' showing a message, so the dialog stays open unchanged.
            If PsiT_Detail Is Nothing Then Exit Sub ' Programmabbruch!

            ' Visible selectors 1 to 6 feed the six named materials. Index 0 of the visible list
            ' and indices 0, 2 and 3 of the hidden list are read as well, so all of these entries
            ' must exist here.
            AecMaterial_Muell = Auswahl_Material(1).AecMaterial
            AecMaterial_Daemmung = Auswahl_Material(2).AecMaterial
            AecMaterial_Holz = Auswahl_Material(3).AecMaterial
            AecMaterial_Gipskarton = Auswahl_Material(4).AecMaterial
            AecMaterial_Ausgleichsebene = Auswahl_Material(5).AecMaterial
            AecMaterial_Luftschicht = Auswahl_Material(6).AecMaterial

            AecMaterial_Choose1 = Auswahl_Material(0).AecMaterial
            AecMaterial_Uebertragung = Auswahl_Material_unsichtbar(0).AecMaterial
            AecMaterial_Rahmen = Auswahl_Material_unsichtbar(2).AecMaterial
            AecMaterial_Luft = Auswahl_Material_unsichtbar(3).AecMaterial

            ' A Poly2 keeps its corners in the order they are added, so the sequence of point
            ' numbers defines the outline; four points give a quadrilateral.
            Dim Mauer_Loch As New Poly2

            Mauer_Loch.AddPoint(Punkt(10))
            Mauer_Loch.AddPoint(Punkt(11))
            Mauer_Loch.AddPoint(Punkt(12))
            Mauer_Loch.AddPoint(Punkt(13))

            ' Areas created without a typ argument use the library's default mesh density, while
            ' the layered pieces below request fein or verfeinert.
            PsiT_Detail.CreateHeatArea(Mauer_Loch, AecMaterial_Muell)

            ' Gang is the only six-corner outline in this routine; it takes points 20 to 25 in
            ' sequence.
            Dim Gang As New Poly2

            Gang.AddPoint(Punkt(20))
            Gang.AddPoint(Punkt(21))
            Gang.AddPoint(Punkt(22))
            Gang.AddPoint(Punkt(23))
            Gang.AddPoint(Punkt(24))
            Gang.AddPoint(Punkt(25))

            PsiT_Detail.CreateHeatArea(Gang, AecMaterial_Daemmung, typ:=eMeshDensity.verfeinert)

            Dim Mauer_Loch_2 As New Poly2

            Mauer_Loch_2.AddPoint(Punkt(40))
            Mauer_Loch_2.AddPoint(Punkt(41))
            Mauer_Loch_2.AddPoint(Punkt(42))
            Mauer_Loch_2.AddPoint(Punkt(43))

            PsiT_Detail.CreateHeatArea(Mauer_Loch_2, AecMaterial_Holz)

            Dim Mauer_Loch_3 As New Poly2

            Mauer_Loch_3.AddPoint(Punkt(50))
            Mauer_Loch_3.AddPoint(Punkt(51))
            Mauer_Loch_3.AddPoint(Punkt(52))
            Mauer_Loch_3.AddPoint(Punkt(53))

            PsiT_Detail.CreateHeatArea(Mauer_Loch_3, AecMaterial_Luft, typ:=eMeshDensity.fein)

            ' Daemmung_einfuegen receives the drawing and three corners of the area just created,
            ' here in the order 50, 51, 53. The later calls pass their corners in the order 70,
            ' 73, 71 and 90, 93, 91.
            Daemmung_einfuegen(PsiT_Detail, Punkt(50), Punkt(51), Punkt(53))

            Dim Rahmen_1 As New Poly2

            Rahmen_1.AddPoint(Punkt(60))
            Rahmen_1.AddPoint(Punkt(61))
            Rahmen_1.AddPoint(Punkt(62))
            Rahmen_1.AddPoint(Punkt(63))

            ' Both Rahmen pairs follow the same pattern: a frame area in the hidden Rahmen
            ' material, then a neighbour in the Luftschicht material, followed by a
            ' Daemmung_einfuegen call on that neighbour.
            PsiT_Detail.CreateHeatArea(Rahmen_1, AecMaterial_Rahmen, typ:=eMeshDensity.fein)

            Dim Rahmen_2 As New Poly2

            Rahmen_2.AddPoint(Punkt(70))
            Rahmen_2.AddPoint(Punkt(71))
            Rahmen_2.AddPoint(Punkt(72))
            Rahmen_2.AddPoint(Punkt(73))

            PsiT_Detail.CreateHeatArea(Rahmen_2, AecMaterial_Luftschicht, typ:=eMeshDensity.verfeinert)

            Daemmung_einfuegen(PsiT_Detail, Punkt(70), Punkt(73), Punkt(71))

            Dim Rahmen_1_u As New Poly2

            Rahmen_1_u.AddPoint(Punkt(80))
            Rahmen_1_u.AddPoint(Punkt(81))
            Rahmen_1_u.AddPoint(Punkt(82))
            Rahmen_1_u.AddPoint(Punkt(83))

            PsiT_Detail.CreateHeatArea(Rahmen_1_u, AecMaterial_Rahmen, typ:=eMeshDensity.fein)

            Dim Rahmen_2_u As New Poly2

            Rahmen_2_u.AddPoint(Punkt(90))
            Rahmen_2_u.AddPoint(Punkt(91))
            Rahmen_2_u.AddPoint(Punkt(92))
            Rahmen_2_u.AddPoint(Punkt(93))

            PsiT_Detail.CreateHeatArea(Rahmen_2_u, AecMaterial_Luftschicht, typ:=eMeshDensity.verfeinert)

            Daemmung_einfuegen(PsiT_Detail, Punkt(90), Punkt(93), Punkt(91))

            Dim Mauer_unten As New Poly2

            Mauer_unten.AddPoint(Punkt(100))
            Mauer_unten.AddPoint(Punkt(101))
            Mauer_unten.AddPoint(Punkt(102))
            Mauer_unten.AddPoint(Punkt(103))

            PsiT_Detail.CreateHeatArea(Mauer_unten, AecMaterial_Ausgleichsebene)

            Dim Mauer_oben As New Poly2

            Mauer_oben.AddPoint(Punkt(110))
            Mauer_oben.AddPoint(Punkt(111))
            Mauer_oben.AddPoint(Punkt(112))
            Mauer_oben.AddPoint(Punkt(113))

            PsiT_Detail.CreateHeatArea(Mauer_oben, AecMaterial_Gipskarton)

            Dim Rand_aussen_1 As New Poly2

            Rand_aussen_1.AddPoint(Punkt(42))
            Rand_aussen_1.AddPoint(Punkt(43))

            ' Outer edges are outside and inner edges inside boundaries, each with its own
            ' six-value RB group in this argument order.
            PsiT_Detail.CreateHeatBoundary(BoundaryType.outside, Rand_aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' Unlike the two-point edges, this boundary chains four points, 43, 24, 25 and 90, so
            ' a single outside condition covers several connected edges.
            Dim Rand_aussen_2 As New Poly2

            Rand_aussen_2.AddPoint(Punkt(43))
            Rand_aussen_2.AddPoint(Punkt(24))
            Rand_aussen_2.AddPoint(Punkt(25))
            Rand_aussen_2.AddPoint(Punkt(90))

            PsiT_Detail.CreateHeatBoundary(BoundaryType.outside, Rand_aussen_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim Rand_innen_1 As New Poly2

            Rand_innen_1.AddPoint(Punkt(111))
            Rand_innen_1.AddPoint(Punkt(10))

            ' The two inside edges meet at point 10, so the path 111–10–11 is split into two
            ' boundaries that each carry their own RB group.
            PsiT_Detail.CreateHeatBoundary(BoundaryType.inside, Rand_innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Rand_innen_2 As New Poly2

            Rand_innen_2.AddPoint(Punkt(10))
            Rand_innen_2.AddPoint(Punkt(11))

            PsiT_Detail.CreateHeatBoundary(BoundaryType.inside, Rand_innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Punkt_Oben_Links As Vector2
            Dim Punkt_Oben_Rechts As Vector2
            Dim Punkt_Unten_Links As Vector2
            Dim Punkt_Unten_Rechts As Vector2

            Punkt_Oben_Links = Punkt(200)
            Punkt_Oben_Rechts = Punkt(201)
            ' Each U-value section is the line between two points. U1 uses Wirkungslaenge(1) and
            ' U2 uses Wirkungslaenge(2), so both entries must be filled by the dimension step.
            PsiT_Detail.CreateUValueSection(Punkt_Oben_Links, Punkt_Oben_Rechts, "U1", Wirkungslaenge(1), 1)

            Punkt_Unten_Links = Punkt(202)
            Punkt_Unten_Rechts = Punkt(203)
            PsiT_Detail.CreateUValueSection(Punkt_Unten_Links, Punkt_Unten_Rechts, "U2", Wirkungslaenge(2), 1)

            ' Types 0 and 1 share PunktByRsi and type 2 selects PunktByRsiNew. Any other value
            ' leaves CalculationType as the view was created.
            Select Case Berechnungsart

                Case 0, 1
                    PsiT_Detail.CalculationType = eCalculationType.PunktByRsi
                Case 2
                    PsiT_Detail.CalculationType = eCalculationType.PunktByRsiNew
                Case Else

            End Select

            ' Dimension chains are drawn only for types 0 and 1, so a type-2 drawing has none. The
            ' two chains are given offsets of opposite sign, 0.3 and -0.3.
            If (Berechnungsart = 0) Or (Berechnungsart = 1) Then
                Masskette_einfuegen(PsiT_Detail, Punkt(220), Punkt(221), 0.3, "AAW")

                Masskette_einfuegen(PsiT_Detail, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            ' Both texts are centred on their anchor point; the second one carries the detail name
            ' taken from the resources.
            Text_einfuegen(PsiT_Detail, Punkt(210), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(PsiT_Detail, Punkt(212), My.Resources.Name_Auswahl_107_011, HAlignment.Center)

            ' Flags are drawn only when Beschriftung is set. Flags 1 to 3 are tagged OW and flags
            ' 4 to 6 NS, and each one spans a consecutive pair of Punkt entries from 240 to 251.
            If Beschriftung Then
                Fahne_einfuegen(PsiT_Detail, Punkt(240), Punkt(241), "1", "OW")

                Fahne_einfuegen(PsiT_Detail, Punkt(242), Punkt(243), "2", "OW")

                Fahne_einfuegen(PsiT_Detail, Punkt(244), Punkt(245), "3", "OW")

                Fahne_einfuegen(PsiT_Detail, Punkt(246), Punkt(247), "4", "NS")

                Fahne_einfuegen(PsiT_Detail, Punkt(248), Punkt(249), "5", "NS")

                Fahne_einfuegen(PsiT_Detail, Punkt(250), Punkt(251), "6", "NS")

            End If

            ' Fits the finished drawing to the view, then passes the parent view to the activation
            ' handler so it becomes the current child window before the dialog closes.
            PsiT_Detail.ZoomAll()

            CyCore.Application.OnMdiChildActivate(PsiT_Detail.ParentView)

            Me.Close()
        Catch ex As Exception
            ' Any exception in the steps above is shown with its message and stack trace. Me.Close
            ' is reached only after every step has succeeded, so on an error the form stays open.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 107012. It sets the calculation-type options, enables seven
    ''' material selectors and thickness fields, loads seven starting materials from the database,
    ''' sets the thickness values and requests the preview.
    ''' </summary>
    Private Sub Detail_107012_Setzen()
        ' ******************************************************************************
        ' Setzen der Details bezogen auf das ausgewählte Detail
        ' Materialien setzen
        Dim AecMaterial(10) As IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' The count 7 drives the two activation calls and the loop below. AecMaterial has indices
        ' 0 to 10, but only indices 1 to 7 are filled.
        Dim Anzahl_Materialien = 7

        Materialauswahl_aktivieren(Anzahl_Materialien)

        ' Eigenschaften herausfinden
        Materialdicke_aktivieren(Anzahl_Materialien)

        ' Aktuelle Materialien setzen
        AecMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        ' Slots 1 and 4 both look up Material_Putz, so those two selectors start with the same
        ' material.
        AecMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)

        AecMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        AecMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        AecMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)

        AecMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)

        AecMaterial(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)


        ' Selector i receives AecMaterial(i), so the order of the lookups above fixes which
        ' material each numbered selector shows at first.
        For i As Integer = 1 To Anzahl_Materialien
            Auswahl_Material(i).InitMaterialSelector(AecMaterial(i))
        Next


        ' Materialdicke
        ' Müllfassette
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' Mauerwerk
        Materialdicke_2_setzen(0.175, 0.1, 0.6)
        ' Mauerwerk WA
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        ' Holzrahmen
        Materialdicke_4_setzen(0.015, 0.002, 0.05)
        ' Ausgleichsebene
        Materialdicke_5_setzen(0.015, 0.01, 0.05)
        ' Lufschicht
        Materialdicke_6_setzen(0.02, 0.01, 0.05)
        ' Gipskarton
        Materialdicke_7_setzen(0.2, 0.1, 0.3)

        ' Each Materialdicke_n_setzen call above passes three numbers, and in every call the first
        ' lies between the other two; field 2, for example, gets 0.175 between 0.1 and 0.6. The
        ' preview is then requested with this detail's number.
        Vorlage_Vorschau(107012)

    End Sub

    ''' <summary>
    ''' Loads Bild_107012.png from PlugIns\C1Assistent under the application directory. The path is
    ''' built with backslashes and then each backslash is replaced by the platform's directory
    ''' separator, so the same string also resolves where the separator is '/'. Image.FromFile
    ''' throws if the file is missing or cannot be read as an image.
    ''' </summary>
    Private Sub Detail_107012_Vorschau()
        ' ******************************************************************************
        ' Auswahl der Vorschau für Detail
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_107012.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub


    ''' <summary>
    ''' Turns the seven thickness fields into coordinates, with point 10 at the origin. Wall layers
    ''' 1 to 4 are stacked along x from 0 to their total width W and reach down to y = -AECTestM.
    ''' Slab layers 5 to 7 are stacked upward from y = 0 to their total height H and reach left to x
    ''' = -AECTestM.
    ''' </summary>
    Private Sub Detail_107012_Abmessungen()

        ' Berechnung der Punkte in Abhängigkeit der Wandstärken (angefügter Text)
        Dim Materialstaerke_muell As Double
        Dim Materialstaerke_daemmung As Double
        Dim Materialstaerke_holz As Double
        Dim Materialstaerke_gips As Double
        Dim Materialstaerke_ausgleich As Double
        Dim Materialstaerke_luft As Double
        Dim Materialstaerke_gips_u As Double

        ' CSng parses the text using the current culture and throws InvalidCastException on
        ' non-numeric input. The Single result is widened to Double, so a typed 0.175 arrives as
        ' about 0.17499999701976776.
        Materialstaerke_muell = CSng(Dicke_Material_1.Text)
        Materialstaerke_daemmung = CSng(Dicke_Material_2.Text)
        Materialstaerke_holz = CSng(Dicke_Material_3.Text)
        Materialstaerke_gips = CSng(Dicke_Material_4.Text)

        ' Fields 5, 6 and 7 are the slab layers from bottom to top: ausgleich starts at y = 0,
        ' luft follows, and gips_u ends at the slab top H.
        Materialstaerke_ausgleich = CSng(Dicke_Material_5.Text)
        Materialstaerke_luft = CSng(Dicke_Material_6.Text)

        Materialstaerke_gips_u = CSng(Dicke_Material_7.Text)

        ' The four values below are fixed and do not depend on any field, so changing a field
        ' never moves the edges they define.
        Dim Material_8_muell_Schnitt As Double
        Dim Material_5_Dämmung_Schnitt As Double
        Dim Material_20mm_gips_u_Schnitt As Double
        Dim Material_25mm_holz_Schnitt As Double

        ' 0.07 is the width of the areas from points 60–63 and 80–83, and 0.02 is the width of the
        ' area from points 50–53, which ends at x = muell.
        Material_8_muell_Schnitt = 0.07
        Material_5_Dämmung_Schnitt = 0.02

        ' 0.115 is how far points 24 and 25 step back in x from the outer edge of the second wall
        ' layer.
        Material_20mm_gips_u_Schnitt = 0.115

        ' 0.25 is how far the wall layers and the Gang outline rise above the slab top H, for
        ' example to points 23, 24, 33 and 43.
        Material_25mm_holz_Schnitt = 0.25

        Dim AECTestM As Double

        ' AECTestM is three times the total of the four wall thicknesses, but at least 1. For
        ' example, 0.01+0.175+0.1+0.015 = 0.3, and 0.9 gives 1; with 0.4 instead of 0.175 the
        ' total 0.525 gives 1.575.
        If ((Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips) * 3) > 1 Then

            AECTestM = (Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips) * 3

        Else

            ' This floor keeps the wall reaching at least 1 below the corner and the slab at least
            ' 1 to its left, even when the layers are thin.
            AECTestM = 1

        End If


        ' ReDim without Preserve discards every earlier point and allocates indices 0 to 300. Only
        ' the indices assigned below get coordinates; all others keep the element type's default
        ' value.
        ReDim Punkt(300)
        ' The top slab layer is tiled left to right by the areas from points 90–93, 80–83, 70–73,
        ' 60–63 and 50–53. With AECTestM 1 and muell 0.01, their x borders are -1, -0.8, -0.73,
        ' -0.08, -0.01 and 0.01. Points 212, 220–223 and the flag points read earlier entries such
        ' as 10, 24, 25, 42, 43 and 90, so those must be assigned first.
        ReDim Wirkungslaenge(2)


        'Punkt 10 (1 Punkt oben links Innenoberfläche)
        Punkt(10) = New Vector2(0 + 0, 0 + 0)

        'Punkt 11 (2 Punkt unten links Innenoberfläche)
        Punkt(11) = New Vector2(0 + 0, 0 - AECTestM)

        'Punkt 12 (3 Punkt unten rechts Innenoberfläche)
        Punkt(12) = New Vector2(0 + Materialstaerke_muell, 0 - AECTestM)

        'Punkt 13 (4 Punkt oben rechts Innenoberfläche)
        Punkt(13) = New Vector2(0 + Materialstaerke_muell, 0 + 0)


        'Punkt 20 (5 Punkt oben links Hilfspunkt Gang)
        Punkt(20) = New Vector2(0 + Materialstaerke_muell, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)

        'Punkt 21 (6 Punkt unten links Hilfspunkt Gang)
        Punkt(21) = New Vector2(0 + Materialstaerke_muell, 0 - AECTestM)

        'Punkt 22 (7 Punkt unten rechts Hilfspunkt Gang)
        Punkt(22) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung, 0 - AECTestM)

        'Punkt 23 (8 Punkt oben rechts Hilfspunkt Gang)
        Punkt(23) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u + Material_25mm_holz_Schnitt)

        'Punkt 24 (9 Punkt untere Linie Hilfspunkt Gang)
        Punkt(24) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung - Material_20mm_gips_u_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u + Material_25mm_holz_Schnitt)

        'Punkt 25 (10 Punkt obere Linie Hilfspunkt Gang)
        Punkt(25) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung - Material_20mm_gips_u_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 30 (11 Punkt oben links Holzbrillreihe)
        Punkt(30) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u + Material_25mm_holz_Schnitt)

        'Punkt 31 (12 Punkt unten links Holzbrillreihe)
        Punkt(31) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung, 0 - AECTestM)

        'Punkt 32 (13 Punkt unten rechts Holzbrillreihe)
        Punkt(32) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz, 0 - AECTestM)

        'Punkt 33 (14 Punkt oben rechts Holzbrillreihe)
        Punkt(33) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u + Material_25mm_holz_Schnitt)


        'Punkt 40 (11 Punkt oben links zweiteHolzbrillreihe)
        Punkt(40) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u + Material_25mm_holz_Schnitt)

        'Punkt 41 (12 Punkt unten links zweiteHolzbrillreihe)
        Punkt(41) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz, 0 - AECTestM)

        'Punkt 42 (13 Punkt unten rechts zweiteHolzbrillreihe)
        Punkt(42) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips, 0 - AECTestM)

        'Punkt 43 (14 Punkt oben rechts zweiteHolzbrillreihe)
        Punkt(43) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u + Material_25mm_holz_Schnitt)


        'Punkt 50 (15 Punkt oben links Luftschicht)
        Punkt(50) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)

        'Punkt 51 (16 Punkt unten links Luftschicht)
        Punkt(51) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 52 (17 Punkt unten rechts Luftschicht)
        Punkt(52) = New Vector2(0 + Materialstaerke_muell, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 53 (18 Punkt oben rechts Luftschicht)
        Punkt(53) = New Vector2(0 + Materialstaerke_muell, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 60 (19 Punkt oben links Rahmen 1)
        Punkt(60) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt - Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)

        'Punkt 61 (20 Punkt unten links Rahmen 1)
        Punkt(61) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt - Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 62 (21 Punkt unten rechts Rahmen 1)
        Punkt(62) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 63 (22 Punkt oben rechts Rahmen 1)
        Punkt(63) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 70 (23 Punkt oben links Rahmen 2)
        Punkt(70) = New Vector2(0 - AECTestM + 0.2 + Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)

        'Punkt 71 (24 Punkt unten links Rahmen 2)
        Punkt(71) = New Vector2(0 - AECTestM + 0.2 + Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 72 (25 Punkt unten rechts Rahmen 2)
        Punkt(72) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt - Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 73 (26 Punkt oben rechts Rahmen 2)
        Punkt(73) = New Vector2(0 + Materialstaerke_muell - Material_5_Dämmung_Schnitt - Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 80 (27 Punkt oben links Rahmen 1 unten)
        Punkt(80) = New Vector2(0 - AECTestM + 0.2, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)

        'Punkt 81 (28 Punkt unten links Rahmen 1 unten)
        Punkt(81) = New Vector2(0 - AECTestM + 0.2, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 82 (29 Punkt unten rechts Rahmen 1 unten)
        Punkt(82) = New Vector2(0 - AECTestM + 0.2 + Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 83 (30 Punkt oben rechts Rahmen 1 unten)
        Punkt(83) = New Vector2(0 - AECTestM + 0.2 + Material_8_muell_Schnitt, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 90 (31 Punkt oben links Rahmen 2 unten)
        Punkt(90) = New Vector2(0 - AECTestM, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)

        'Punkt 91 (32 Punkt unten links Rahmen 2 unten)
        Punkt(91) = New Vector2(0 - AECTestM, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 92 (33 Punkt unten rechts Rahmen 2 unten)
        Punkt(92) = New Vector2(0 - AECTestM + 0.2, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 93 (34 Punkt oben rechts Rahmen 2 unten)
        Punkt(93) = New Vector2(0 - AECTestM + 0.2, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 100 (35 Punkt oben links untere Mauer)
        Punkt(100) = New Vector2(0 - AECTestM, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)

        'Punkt 101 (36 Punkt unten links untere Mauer)
        Punkt(101) = New Vector2(0 - AECTestM, 0 + Materialstaerke_ausgleich)

        'Punkt 102 (37 Punkt unten rechts untere Mauer)
        Punkt(102) = New Vector2(0 + Materialstaerke_muell, 0 + Materialstaerke_ausgleich)

        'Punkt 103 (38 Punkt oben rechts untere Mauer)
        Punkt(103) = New Vector2(0 + Materialstaerke_muell, 0 + Materialstaerke_ausgleich + Materialstaerke_luft)


        'Punkt 110 (39 Punkt oben links obere Mauer)
        Punkt(110) = New Vector2(0 - AECTestM, 0 + Materialstaerke_ausgleich)

        'Punkt 111 (40 Punkt unten links obere Mauer)
        Punkt(111) = New Vector2(0 - AECTestM, 0)

        'Punkt 112 (41 Punkt unten rechts obere Mauer)
        Punkt(112) = New Vector2(0 + Materialstaerke_muell, 0 + 0)

        'Punkt 113 (42 Punkt oben rechts obere Mauer)
        Punkt(113) = New Vector2(0 + Materialstaerke_muell, 0 + Materialstaerke_ausgleich)


        'Punkt 200 (43 Punkt Uwert U1-Wert oben links)
        Punkt(200) = New Vector2(0, 0 - AECTestM / 2)

        'Punkt 201 (44 Punkt Uwert U1-Wert oben rechts)
        Punkt(201) = New Vector2(0 + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips, 0 - AECTestM / 2)

        'Punkt 202 (45 Punkt Uwert U2-Wert unten links)
        Punkt(202) = New Vector2(0 - AECTestM / 2, 0)

        'Punkt 203 (46 Punkt Uwert U2-Wert unten rechts)
        Punkt(203) = New Vector2(0 - AECTestM / 2, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u)


        'Punkt 210 (47 Punkt Beschriftung Material links)
        Punkt(210) = New Vector2(0 - AECTestM / 2, 0 - AECTestM / 2)

        'Punkt 212 (49 Punkt Beschriftung Detailtyp Text)
        Punkt(212) = New Vector2((Punkt(90).x + Punkt(43).x) / 2, Punkt(24).y + 0.5)


        'Punkt 220 (50 Punkt Maßkette AAW oben)
        Punkt(220) = New Vector2(Punkt(42).x, Punkt(42).y)

        'Punkt 221 (51 Punkt Maßkette AAW unten)
        Punkt(221) = New Vector2(Punkt(42).x, Punkt(25).y)

        'Punkt 222 (52 Punkt Maßkette AD links)
        Punkt(222) = New Vector2(Punkt(90).x, Punkt(24).y)

        'Punkt 223 (53 Punkt Maßkette AD rechts)
        Punkt(223) = New Vector2(Punkt(42).x, Punkt(24).y)


        'Punkt 240 (60 Punkt Fahnenmaß 1 oben)
        Punkt(240) = New Vector2(Punkt(10).x + Materialstaerke_muell / 2, 0 - AECTestM / 2 - 0.1)

        'Punkt 241 (61 Punkt Fahnenmaß 1 unten)
        Punkt(241) = New Vector2(Punkt(10).x - 0.2, 0 - AECTestM / 2 - 0.1)

        'Punkt 242 (62 Punkt Fahnenmaß 2 oben)
        Punkt(242) = New Vector2(Punkt(10).x + Materialstaerke_muell + Materialstaerke_daemmung / 2, 0 - AECTestM / 2 - 0.18)

        'Punkt 243 (63 Punkt Fahnenmaß 2 unten)
        Punkt(243) = New Vector2(Punkt(10).x - 0.2, 0 - AECTestM / 2 - 0.18)

        'Punkt 244 (64 Punkt Fahnenmaß 3 oben)
        Punkt(244) = New Vector2(Punkt(10).x + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz / 2, 0 - AECTestM / 2 - 0.26)

        'Punkt 245 (65 Punkt Fahnenmaß 3 unten)
        Punkt(245) = New Vector2(Punkt(10).x - 0.2, 0 - AECTestM / 2 - 0.26)

        'Punkt 246 (66 Punkt Fahnenmaß 4 oben)
        Punkt(246) = New Vector2(Punkt(10).x + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips / 2, 0 - AECTestM / 2 - 0.34)

        'Punkt 247 (67 Punkt Fahnenmaß 4 unten)
        Punkt(247) = New Vector2(Punkt(10).x - 0.2, 0 - AECTestM / 2 - 0.34)

        'Punkt 248 (68 Punkt Fahnenmaß 5 oben)
        Punkt(248) = New Vector2(0 - AECTestM / 2 + 0.1, 0 + Materialstaerke_ausgleich / 2)

        'Punkt 249 (69 Punkt Fahnenmaß 5 unten)
        Punkt(249) = New Vector2(0 - AECTestM / 2 + 0.1, 0 - 0.2)

        'Punkt 250 (70 Punkt Fahnenmaß 6 oben)
        Punkt(250) = New Vector2(0 - AECTestM / 2 + 0.18, 0 + Materialstaerke_ausgleich + Materialstaerke_luft / 2)

        'Punkt 251 (71 Punkt Fahnenmaß 6 unten)
        Punkt(251) = New Vector2(0 - AECTestM / 2 + 0.18, 0 - 0.2)

        'Punkt 252 (72 Punkt Fahnenmaß 7 oben)
        Punkt(252) = New Vector2(0 - AECTestM / 2 + 0.26, 0 + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u / 2)

        'Punkt 253 (73 Punkt Fahnenmaß 7 unten)
        Punkt(253) = New Vector2(0 - AECTestM / 2 + 0.26, 0 - 0.2)


        ' für die Wirkungslänge

        Wirkungslaenge(1) = AECTestM + Materialstaerke_ausgleich + Materialstaerke_luft + Materialstaerke_gips_u

        ' Wirkungslaenge(1) is AECTestM plus the slab height H, and Wirkungslaenge(2) is AECTestM
        ' plus the wall width W. With AECTestM 1, H = 0.015+0.02+0.2 = 0.235 and W 0.3, they
        ' become 1.235 and 1.3.
        Wirkungslaenge(2) = AECTestM + Materialstaerke_muell + Materialstaerke_daemmung + Materialstaerke_holz + Materialstaerke_gips

    End Sub

End Class
