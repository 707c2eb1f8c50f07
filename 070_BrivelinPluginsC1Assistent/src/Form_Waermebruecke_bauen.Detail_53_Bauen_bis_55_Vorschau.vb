' Sets up and builds the wall details 53 to 55 of the thermal-bridge form. A Setzen routine
' configures the calculation-type choice, enables a fixed number of material selectors and
' thickness fields, seeds each selector from the material database and shows the preview picture.
' An Abmessungen routine reads the thickness text boxes and fills the shared Punkt and
' Wirkungslaenge arrays with 2D coordinates. A Bauen routine runs its Abmessungen first, then asks
' PsiTherm for a detail element on the active view and turns groups of Punkt entries into heat
' areas, boundary conditions, U-value sections, dimension chains, texts and insulation hatches. It
' then fits the drawing, activates that view and closes the form, so Punkt must be rebuilt
' immediately before any geometry is read.
#Region "Imports statements"

Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

#End Region

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Inherited members"

#Region "Private Designer members"

#End Region ' Private Designer members

#End Region ' Inherited members

#Region "Getter/Setter"

#End Region ' Getter/Setter

#Region "Private methods"

    Private Sub Detail_53_Bauen()

        ' The combo's item data, not its visible position, selects the calculation type; the
        ' Select Case further down maps it.
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex) 'Berechnungsart (1D/2D/3D)

        ' Rebuilds Punkt and Wirkungslaenge from the current thickness text boxes; every point
        ' used below comes from those arrays, so this call must stay first.
        Detail_53_Abmessungen()

        Dim vw As IView = CyCore.Application.ActiveView
        Dim pe As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(vw, 20)
        ' If no detail element comes back, the whole block is skipped, nothing is drawn and the
        ' form stays open.
        If Not pe Is Nothing Then

            'Fläche: Material Nr. 1 (Holzwerkstoffplatte)
            Dim p2 = New Poly2
            p2.AddPoint(Punkt(21))
            p2.AddPoint(Punkt(22))
            p2.AddPoint(Punkt(23))
            p2.AddPoint(Punkt(24))
            p2.AddPoint(Punkt(25))
            p2.AddPoint(Punkt(26))
            ' Each heat area pairs a point outline with the material chosen in the selector of the
            ' same slot number, so slot numbers here must match those seeded in the Setzen
            ' routine.
            pe.CreateHeatArea(p2, Auswahl_Material(1).AecMaterial, False, eMeshDensity._50, False)

            'Fläche: Material Nr. 2 (Dämmung)
            p2 = New Poly2
            p2.AddPoint(Punkt(13))
            p2.AddPoint(Punkt(14))
            p2.AddPoint(Punkt(15))
            p2.AddPoint(Punkt(16))
            pe.CreateHeatArea(p2, Auswahl_Material(2).AecMaterial, False, eMeshDensity._200, False)

            'Fläche: Material Nr. 3 (Holzwerkstoffplatte)
            p2 = New Poly2
            p2.AddPoint(Punkt(17))
            p2.AddPoint(Punkt(18))
            p2.AddPoint(Punkt(19))
            p2.AddPoint(Punkt(20))
            pe.CreateHeatArea(p2, Auswahl_Material(3).AecMaterial, False, eMeshDensity._50, False)

            'Fläche: Material Nr. 4 (Sparren Daemmung)
            p2 = New Poly2
            p2.AddPoint(Punkt(9))
            p2.AddPoint(Punkt(10))
            p2.AddPoint(Punkt(11))
            p2.AddPoint(Punkt(12))
            pe.CreateHeatArea(p2, Auswahl_Material(4).AecMaterial, False, eMeshDensity._200, False)

            'Fläche: Material Nr. 5 (Glattstrich)
            p2 = New Poly2
            p2.AddPoint(Punkt(1))
            p2.AddPoint(Punkt(2))
            p2.AddPoint(Punkt(3))
            p2.AddPoint(Punkt(4))
            pe.CreateHeatArea(p2, Auswahl_Material(5).AecMaterial, False, eMeshDensity._50, False)

            'Fläche: Material Nr. 6 (Fenster)
            p2 = New Poly2
            p2.AddPoint(Punkt(5))
            p2.AddPoint(Punkt(6))
            p2.AddPoint(Punkt(7))
            p2.AddPoint(Punkt(8))
            ' Only the window area gets the True final flag and the _100 mesh density; the other
            ' areas use _50 or _200.
            pe.CreateHeatArea(p2, Auswahl_Material(6).AecMaterial, False, eMeshDensity._100, True)

            'Neu eingefügt: Außenrandbedingung 1
            p2 = New Poly2
            p2.AddPoint(Punkt(20))
            p2.AddPoint(Punkt(19))
            p2.AddPoint(Punkt(18))
            p2.AddPoint(Punkt(7))
            ' Boundaries are open point chains along edges of the areas above; the RB_Aussen_1_*
            ' fields supply colour, text and the Psi and f temperature and Rs values.
            pe.CreateHeatBoundary(BoundaryType.outside,
                                p2, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp,
                                RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Neu eingefügt:  Innenrandbedingung 2
            p2 = New Poly2
            p2.AddPoint(Punkt(21))
            p2.AddPoint(Punkt(22))
            p2.AddPoint(Punkt(23))
            p2.AddPoint(Punkt(6))
            pe.CreateHeatBoundary(BoundaryType.inside,
                                p2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp,
                                RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Wirkungslänge eingeben
            pe.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1), 1.0)
            ' Each U-value section is a cut between two points, labelled U1 or U2 and weighted by
            ' the Wirkungslaenge entry that the Abmessungen routine sets; 1.0 is passed as the
            ' last argument for both.
            pe.CreateUValueSection(Punkt(98), Punkt(99), "U2", Wirkungslaenge(2), 1.0)

            ' Item data 0 and 1 both map to Stationary2D, so a 1D choice is still calculated in
            ' 2D; 2 gives Stationary3D, and any other value leaves CalculationType as the element
            ' was created.
            Select Case Berechnungsart
                Case 0 ' 1D
                    pe.CalculationType = eCalculationType.Stationary2D
                Case 1 ' 2D
                    pe.CalculationType = eCalculationType.Stationary2D
                Case 2 ' 3D
                    pe.CalculationType = eCalculationType.Stationary3D
            End Select

            'Maßketten
            Masskette_einfuegen(pe, Punkt(93), Punkt(92), -0.25, "AW")
            ' Both chains use offset -0.25; Detail_54_Bauen uses -0.2 for the same point pairs.
            Masskette_einfuegen(pe, Punkt(95), Punkt(94), -0.25, "AAW")

            'Text (beheizt)
            Text_einfuegen(pe, Punkt(90), My.Resources.Text_Beheizt)

            'Text (Name des Auswahldetails)
            Text_einfuegen(pe, Punkt(100), My.Resources.Name_Auswahl_53, HAlignment.Center)

            ' These hatches reuse the corners of areas 2 and 5, but in a different order
            ' (13,14,16,15 and 4,1,3,2) from their outlines; keep this order when editing.
            Daemmung_einfuegen(pe, Punkt(13), Punkt(14), Punkt(16), Punkt(15))
            Daemmung_einfuegen(pe, Punkt(4), Punkt(1), Punkt(3), Punkt(2))

            'Zeichnung einpassen
            pe.ZoomAll()
            ' Activation comes after ZoomAll so the view is brought forward already fitted to the
            ' new drawing.
            CyCore.Application.OnMdiChildActivate(pe.ParentView)

            ' The form closes only after a detail element was created and filled.
            Me.Close()

        End If
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 54: calculation type, seven material slots, their default
    ''' materials, default thickness ranges and the preview image.
    ''' </summary>
    Private Sub Detail_54_Setzen()

        Dim Materialanzahl As Integer
        ' Slots 1 to Materialanzahl are used; slot 0 and the slots above the count stay Nothing
        ' and are never handed to a selector.
        Dim Materialien(10) As IAECMaterial

        '###########################################################################
        ' Berechnungsart auswählen  

        Berechungsart_Setzen(1, False, False, False, False, False, False)   '(Start_Ort, 1D, 2D, 3D)

        '###########################################################################
        'Auswahl Material aktivieren 

        Materialanzahl = 7

        ' Seven selectors and seven thickness fields are enabled; the seeding loop below must not
        ' run past this count.
        Materialauswahl_aktivieren(Materialanzahl)

        '###########################################################################
        'Materialdicken aktivieren

        Materialdicke_aktivieren(Materialanzahl)

        '###########################################################################
        'Werte für Details einfügen

        Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)

        ' Seeds each enabled selector; in detail 54, slot 4 is the insulation above the wall and
        ' slot 7 the wood strip between Punkt 9 to 12, as Detail_54_Bauen uses them.
        For x As Integer = 1 To Materialanzahl
            Auswahl_Material(x).InitMaterialSelector(Materialien(x))
        Next

        '###########################################################################
        'Standardwerte für das Texfeld Materialdicke einsetzen 

        'Funktion ["Materialdicke_x_setzen (Dicke Dämmung, Minimum Dämmung, Maximum Dämmung)"]

        Materialdicke_1_setzen(0.015, 0.005, 0.03)
        ' Only slots 1 to 4 get non-zero ranges, and these are exactly the four thickness fields
        ' that Detail_54_Abmessungen reads.
        Materialdicke_2_setzen(0.15, 0.1, 0.3)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.05, 0.02, 0.3)
        ' Slots 5 to 7 are zeroed because their areas are sized from fixed constants and from
        ' other slots' thicknesses in Detail_54_Abmessungen.
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)

        '###########################################################################
        'Bild Vorschau

        Vorlage_Vorschau(54)

    End Sub

    Private Sub Detail_54_Vorschau()
        ' Loads Bild_54.png below the application folder; backslashes are swapped for the platform
        ' separator so the path also resolves where it differs. Image.FromFile throws if the file
        ' is missing and keeps the file open while the image is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_54.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Places every point of detail 54 relative to the lower-left corner of the Glattstrich strip:
    ''' positive x runs through the window, negative x through the wall layers, and the layers stack
    ''' in y below and above the fixed 0.07 height. dN below stands for the value in
    ''' Dicke_Material_N.
    ''' </summary>
    Private Sub Detail_54_Abmessungen()

        ' Muss größer als die Materialdicken sein
        ' ############ Rechenausdruck der Dämmungs-Gesamt-Dicke dürfen weder 0 noch kleiner sein!!!
        Dim Z2_Spaltkante_waagerecht As Double

        ' Z2 is the drawing's extent on each side of x = 0: three times d1+d2+d3+d4, but at least
        ' 1. Defaults 0.015+0.15+0.015+0.05 = 0.23, times 3 is 0.69, so Z2 = 1; with d2 and d4
        ' both 0.3 the sum is 0.63 and Z2 = 1.89. CSng parses with the current culture and throws
        ' on non-numeric text.
        If ((CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3 > 1) Then
            Z2_Spaltkante_waagerecht = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3
        Else
            ' Any sum of one third or less gives this same fixed extent.
            Z2_Spaltkante_waagerecht = 1
        End If

        ' ReDim without Preserve drops all earlier points; below, only indices 1 to 30, 90 and 92
        ' to 100 are set, the rest stay Nothing.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        ' Feste Werte
        Dim Z1_Spaltkante_senkrecht As Double = 0.07 'Sparren
        Dim Z3_Spaltkante_senkrecht As Double = 0.01 'Glattstrich
        Dim Z4_Spaltkante_waagerecht As Double = 0.08 'Stroh / EPS
        Dim Z5_Fenster_Luftraum As Double = 0.03 'Spalt Fenster

        ' Es folgen die Punkte
        Punkt(1) = New Vector2(0# + 0, 0)
        ' Points 1 to 4 form the Glattstrich rectangle, x 0 to 0.01, y 0 to 0.07; points 5 to 8
        ' continue from its right edge to x = Z2 as the window.
        Punkt(2) = New Vector2(0 + Z3_Spaltkante_senkrecht, 0)
        Punkt(3) = New Vector2(0 + Z3_Spaltkante_senkrecht, 0 + Z1_Spaltkante_senkrecht)
        Punkt(4) = New Vector2(0, 0 + Z1_Spaltkante_senkrecht)

        Punkt(5) = New Vector2(0 + Z3_Spaltkante_senkrecht, 0)
        Punkt(6) = New Vector2(0 + Z2_Spaltkante_waagerecht, 0)
        Punkt(7) = New Vector2(0 + Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht)
        Punkt(8) = New Vector2(0 + Z3_Spaltkante_senkrecht, 0 + Z1_Spaltkante_senkrecht)

        ' Points 9 to 16 share one band from y = 0.07 - d3 - d2 up to 0.07 - d3: 9 to 12 span x
        ' -0.08 to 0, and 13 to 16 span -Z2 to -0.08. With defaults the band is y = -0.095 to
        ' 0.055.
        Punkt(9) = New Vector2(0 - Z4_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(10) = New Vector2(0, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(11) = New Vector2(0, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text))
        Punkt(12) = New Vector2(0 - Z4_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text))

        Punkt(13) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(14) = New Vector2(0 - Z4_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(15) = New Vector2(0 - Z4_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text))
        Punkt(16) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text))

        ' Points 17 to 20 are plate 3, the top wall layer from y = 0.07 - d3 to 0.07 across x -Z2
        ' to 0.
        Punkt(17) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text))
        Punkt(18) = New Vector2(0, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text))
        Punkt(19) = New Vector2(0, 0 + Z1_Spaltkante_senkrecht)
        Punkt(20) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht)

        ' Points 21 to 26 outline plate 1 as an L: a d1-thick strip under the whole wall plus a
        ' d1-wide leg at x 0 to d1 rising to y = 0, where the Glattstrich and window begin. With
        ' defaults and Z2 = 1, Punkt(21) = (-1, -0.11) and Punkt(22) = (0.015, -0.11).
        Punkt(21) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text))
        Punkt(22) = New Vector2(0 + CSng(Dicke_Material_1.Text), 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text))
        Punkt(23) = New Vector2(0 + CSng(Dicke_Material_1.Text), 0)
        Punkt(24) = New Vector2(0, 0)
        Punkt(25) = New Vector2(0, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
        Punkt(26) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(27) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht)

        ' Points 27 to 30 outline the upper insulation from y = 0.07 to 0.07 + d4 across x -Z2 to
        ' 0.04 (0.01 + 0.03); Punkt(27) has the same coordinates as Punkt(20).
        Punkt(28) = New Vector2(0 + Z5_Fenster_Luftraum + Z3_Spaltkante_senkrecht, 0 + Z1_Spaltkante_senkrecht)
        Punkt(29) = New Vector2(0 + Z3_Spaltkante_senkrecht + Z5_Fenster_Luftraum, 0 + Z1_Spaltkante_senkrecht + CSng(Dicke_Material_4.Text))
        Punkt(30) = New Vector2(0 - Z2_Spaltkante_waagerecht, 0 + Z1_Spaltkante_senkrecht + CSng(Dicke_Material_4.Text))

        ' Annotation anchors: 90 lies 0.1 left of and 0.2 below Punkt(22), (-0.085, -0.31) with
        ' defaults; 92 to 95 lie on the top edge y = 0.07 + d4 and split it at x = 0 for the two
        ' dimension chains; 100 is 0.3 above that edge for the centred title.
        Punkt(90) = New Vector2(Punkt(22).X - 0.1, Punkt(22).Y - 0.2)
        Punkt(92) = New Vector2(Z2_Spaltkante_waagerecht, Punkt(29).Y)
        Punkt(93) = New Vector2(0, Punkt(29).Y)
        Punkt(94) = New Vector2(0, Punkt(29).Y)
        Punkt(95) = New Vector2(0 - Z2_Spaltkante_waagerecht, Punkt(29).Y)
        ' 96 and 97 cut vertically through the window at x = Z2/2; 98 and 99 cut through the whole
        ' wall stack at x = -Z2/2, from the underside of plate 1 to the top of the upper
        ' insulation.
        Punkt(96) = New Vector2(0 + Z2_Spaltkante_waagerecht / 2.0, 0)
        Punkt(97) = New Vector2(0 + Z2_Spaltkante_waagerecht / 2.0, 0 + Z1_Spaltkante_senkrecht)
        Punkt(98) = New Vector2(0 - Z2_Spaltkante_waagerecht / 2.0, Punkt(22).Y)
        Punkt(99) = New Vector2(0 - Z2_Spaltkante_waagerecht / 2.0, Punkt(29).Y)

        Punkt(100) = New Vector2(0, Punkt(29).Y + 0.3)

        ' Both effective lengths equal Z2, the width of each half that the two sections cut
        ' through.
        Wirkungslaenge(1) = Z2_Spaltkante_waagerecht
        Wirkungslaenge(2) = Z2_Spaltkante_waagerecht
    End Sub

    ''' <summary>
    ''' Same build sequence as Detail_53_Bauen but on detail 54 points: material 4 becomes the
    ''' insulation above the wall, slot 7 fills the strip at points 9 to 12, and the outside
    ''' boundary follows the upper insulation.
    ''' </summary>
    Private Sub Detail_54_Bauen()

        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex) 'Berechnungsart (1D/2D/3D)

        Detail_54_Abmessungen()

        Dim vw As IView = CyCore.Application.ActiveView
        Dim pe As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(vw, 20)
        If Not pe Is Nothing Then


            'Fläche: Material Nr. 1 (Holzwerkstoffplatte)
            Dim p2 = New Poly2
            p2.AddPoint(Punkt(21))
            p2.AddPoint(Punkt(22))
            p2.AddPoint(Punkt(23))
            p2.AddPoint(Punkt(24))
            p2.AddPoint(Punkt(25))
            p2.AddPoint(Punkt(26))
            pe.CreateHeatArea(p2, Auswahl_Material(1).AecMaterial, False, eMeshDensity._50, False)

            'Fläche: Material Nr. 2 (Dämmung)
            p2 = New Poly2
            p2.AddPoint(Punkt(13))
            p2.AddPoint(Punkt(14))
            p2.AddPoint(Punkt(15))
            p2.AddPoint(Punkt(16))
            pe.CreateHeatArea(p2, Auswahl_Material(2).AecMaterial, False, eMeshDensity._200, False)

            'Fläche: Material Nr. 3 (Holzwerkstoffplatte)
            p2 = New Poly2
            p2.AddPoint(Punkt(17))
            p2.AddPoint(Punkt(18))
            p2.AddPoint(Punkt(19))
            p2.AddPoint(Punkt(20))
            pe.CreateHeatArea(p2, Auswahl_Material(3).AecMaterial, False, eMeshDensity._50, False)

            'Fläche: Material Nr. 4 (Sparren-Dämmung)
            p2 = New Poly2
            ' Uses points 27 to 30 where detail 53 uses 9 to 12, so material 4 lies on top of the
            ' wall here.
            p2.AddPoint(Punkt(27))
            p2.AddPoint(Punkt(28))
            p2.AddPoint(Punkt(29))
            p2.AddPoint(Punkt(30))
            pe.CreateHeatArea(p2, Auswahl_Material(4).AecMaterial, False, eMeshDensity._200, False)

            'Fläche: Material Nr. 7 (Holz)
            p2 = New Poly2
            p2.AddPoint(Punkt(9))
            p2.AddPoint(Punkt(10))
            p2.AddPoint(Punkt(11))
            p2.AddPoint(Punkt(12))
            pe.CreateHeatArea(p2, Auswahl_Material(7).AecMaterial, False, eMeshDensity._200, False)

            'Fläche: Material Nr. 5 (Glattstrich)
            p2 = New Poly2
            p2.AddPoint(Punkt(1))
            p2.AddPoint(Punkt(2))
            p2.AddPoint(Punkt(3))
            p2.AddPoint(Punkt(4))
            pe.CreateHeatArea(p2, Auswahl_Material(5).AecMaterial, False, eMeshDensity._50, False)

            'Fläche: Material Nr. 6 (Fenster)
            p2 = New Poly2
            p2.AddPoint(Punkt(5))
            p2.AddPoint(Punkt(6))
            p2.AddPoint(Punkt(7))
            p2.AddPoint(Punkt(8))
            pe.CreateHeatArea(p2, Auswahl_Material(6).AecMaterial, False, eMeshDensity._100, True)

            'Neu eingefügt: Außenrandbedingung 1
            p2 = New Poly2
            p2.AddPoint(Punkt(30))
            p2.AddPoint(Punkt(29))
            p2.AddPoint(Punkt(28))
            p2.AddPoint(Punkt(7))
            ' The outside boundary runs along the top of the upper insulation from Punkt(30) to
            ' 29, down its right edge to 28, then along y = 0.07 to Punkt(7), the window's outer
            ' corner.
            pe.CreateHeatBoundary(BoundaryType.outside,
                                p2, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp,
                                RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Neu eingefügt:  Innenrandbedingung 2
            p2 = New Poly2
            p2.AddPoint(Punkt(21))
            p2.AddPoint(Punkt(22))
            p2.AddPoint(Punkt(23))
            p2.AddPoint(Punkt(6))
            ' The inside boundary runs along the underside of plate 1, up its leg at x = d1 and
            ' along y = 0 to Punkt(6), the lower corner of the window at x = Z2.
            pe.CreateHeatBoundary(BoundaryType.inside,
                                p2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp,
                                RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Wirkungslänge eingeben
            pe.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1), 1.0)
            pe.CreateUValueSection(Punkt(98), Punkt(99), "U2", Wirkungslaenge(2), 1.0)

            Select Case Berechnungsart
                Case 0 ' 1D
                    pe.CalculationType = eCalculationType.Stationary2D
                Case 1 ' 2D
                    pe.CalculationType = eCalculationType.Stationary2D
                Case 2 ' 3D
                    pe.CalculationType = eCalculationType.Stationary3D
            End Select

            'Maßketten
            Masskette_einfuegen(pe, Punkt(93), Punkt(92), -0.2, "AW")
            ' Offset -0.2 here, against -0.25 in Detail_53_Bauen.
            Masskette_einfuegen(pe, Punkt(95), Punkt(94), -0.2, "AAW")

            'Text (beheizt)
            Text_einfuegen(pe, Punkt(90), My.Resources.Text_Beheizt)

            'Text (Name des Auswahldetails)
            Text_einfuegen(pe, Punkt(100), My.Resources.Name_Auswahl_54, HAlignment.Center)

            Daemmung_einfuegen(pe, Punkt(13), Punkt(14), Punkt(16), Punkt(15))
            Daemmung_einfuegen(pe, Punkt(4), Punkt(1), Punkt(3), Punkt(2))
            ' Only three corners of the upper insulation are passed; its fourth corner, Punkt(29),
            ' is left out.
            Daemmung_einfuegen(pe, Punkt(27), Punkt(28), Punkt(30))

            'Zeichnung einpassen
            pe.ZoomAll()
            CyCore.Application.OnMdiChildActivate(pe.ParentView)

            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 55 the same way as Detail_54_Setzen, with eight material slots.
    ''' </summary>
    Private Sub Detail_55_Setzen()

        Dim Materialanzahl As Integer
        Dim Materialien(10) As IAECMaterial

        '###########################################################################
        ' Berechnungsart auswählen  

        Berechungsart_Setzen(1, False, False, False, False, False, False)   '(Start_Ort, 1D, 2D, 3D)

        '###########################################################################
        'Auswahl Material aktivieren 

        Materialanzahl = 8

        ' Eight selectors and eight thickness fields; Materialien has room up to index 10, so this
        ' count fits.
        Materialauswahl_aktivieren(Materialanzahl)

        '###########################################################################
        'Materialdicken aktivieren

        Materialdicke_aktivieren(Materialanzahl)

        '###########################################################################
        'Werte für Details einfügen

        Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        ' The window sits in slot 8 in this detail, whereas detail 54 keeps it in slot 6.
        Materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        For x As Integer = 1 To Materialanzahl
            Auswahl_Material(x).InitMaterialSelector(Materialien(x))
        Next

        '###########################################################################
        'Standardwerte für das Texfeld Materialdicke einsetzen 

        'Funktion ["Materialdicke_x_setzen (Dicke Dämmung, Minimum Dämmung, Maximum Dämmung)"]

        Materialdicke_1_setzen(0.015, 0.005, 0.03)
        ' Slots 1 to 5 get editable ranges here, one more than in detail 54; slots 6 to 8 are
        ' zeroed.
        Materialdicke_2_setzen(0.08, 0.02, 0.2)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.12, 0.1, 0.3)
        Materialdicke_5_setzen(0.015, 0.005, 0.03)
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)

        '###########################################################################
        'Bild Vorschau

        Vorlage_Vorschau(55)

    End Sub

    Private Sub Detail_55_Vorschau()
        ' Same loading and separator handling as Detail_54_Vorschau, for Bild_55.png.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_55.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region ' Private methods

End Class
