' Builds two thermal-bridge details for the PsiTherm plug-in from what the user picked on this
' form. Detail_107003_Bauen reads the calculation type and the chosen materials, opens a new
' PsiTherm view, then fills it with heat areas, boundary conditions, U-value sections, dimension
' chains, texts and flags, all placed at entries of Punkt. Detail_107004_Setzen prepares the form
' for detail 107004 by loading default materials into ten selectors and setting three thickness
' values per layer, then hands over to Vorlage_Vorschau. Detail_107004_Vorschau shows that
' detail's preview picture.
Option Explicit On
Option Strict Off

Imports Torvolio.CyCore
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Variablen"

    'Materialauswahl ''''''''''''''''''''''

    'Randbedingungsdefinition Frontend''''''''''''''''''''''''

    'Variablen für Punkt- und Wirkungsbereich-Definition

#End Region

#Region " Porträt Designer-Code "

#End Region

#Region "Lokale Prozeduren & Funktionen - Detailberechnung"

    Private Sub Detail_107003_Bauen()
        Try


            ' The selected entry's item data, not its list position, picks the calculation type,
            ' so reordering the list does not change which type is used.
            Dim Berechnungsart As Integer
            ' Selected before anything is built, because the Select Case and the dimension-chain
            ' check near the end both rely on this value.
            Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            'Abmessungen initialisieren
            Detail_107003_Abmessungen()

            'Neuen Schnitt aufmachen
            Dim app As IView, View As IPsiDetailElement
            ' The new section is created against the view active at this moment, so another view
            ' activated first would become its host.
            app = CyCore.Application.ActiveView
            View = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(app, 20)
            ' Leaves without an error message and without Me.Close, so the form stays open and
            ' nothing is built.
            If View Is Nothing Then Exit Sub

            'Materialien für den Detailbau vom Formular übertragen
            Dim Mat_Waermebruecke_108004_Zone_1, Mat_Waermebruecke_108004_Zone_2, Mat_Waermebruecke_108004_Zone_3 As IAECMaterial
            ' All material references are read from the selectors once here, so every area below
            ' uses the choice as it stood when building started.
            Mat_Waermebruecke_108004_Zone_1 = Auswahl_Material(1).AecMaterial
            Mat_Waermebruecke_108004_Zone_2 = Auswahl_Material(2).AecMaterial
            Mat_Waermebruecke_108004_Zone_3 = Auswahl_Material(2).AecMaterial


            Dim Mat_Waermebruecke_Daemmung, Mat_Waermebruecke_Betondecke As IAECMaterial

            Mat_Waermebruecke_Betondecke = Auswahl_Material(3).AecMaterial
            Mat_Waermebruecke_Daemmung = Auswahl_Material(4).AecMaterial

            Dim Mat_Waermebruecke_Innenputz_Mauerwerk, Mat_Waermebruecke_Innenputz_Beton As IAECMaterial
            Mat_Waermebruecke_Innenputz_Mauerwerk = Auswahl_Material(5).AecMaterial
            Mat_Waermebruecke_Innenputz_Beton = Auswahl_Material(6).AecMaterial

            Dim Mat_Waermebruecke_Mauerwerk, Mat_Waermebruecke_Gipskartonplatte, Mat_Waermebruecke_Holz As IAECMaterial
            Mat_Waermebruecke_Mauerwerk = Auswahl_Material(7).AecMaterial
            Mat_Waermebruecke_Gipskartonplatte = Auswahl_Material(8).AecMaterial
            Mat_Waermebruecke_Holz = Auswahl_Material(9).AecMaterial


            Dim Mat_Waermebruecke_107003_Zone_1 As IAECMaterial
            Mat_Waermebruecke_107003_Zone_1 = Auswahl_Material(0).AecMaterial


            Dim Mat_Waermebruecke_korrekte_Dicke As IAECMaterial
            ' The hidden selectors (Auswahl_Material_unsichtbar) supply materials that the user
            ' does not pick directly.
            Mat_Waermebruecke_korrekte_Dicke = Auswahl_Material_unsichtbar(0).AecMaterial

            Dim Mat_Holzschalung, Mat_Holzschalung_Bereich As IAECMaterial
            Mat_Holzschalung = Auswahl_Material_unsichtbar(2).AecMaterial
            Mat_Holzschalung_Bereich = Auswahl_Material_unsichtbar(3).AecMaterial
            Mat_Holzschalung_Bereich = Auswahl_Material_unsichtbar(3).AecMaterial

            Dim Heat_Area As Poly2

            'aktuelles Detail bauen
            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(5))
            Heat_Area.AddPoint(Punkt(6))
            Heat_Area.AddPoint(Punkt(9))
            Heat_Area.AddPoint(Punkt(3))
            ' The points go in as the polygon's corners in the order added, so swapping two
            ' AddPoint lines changes the outline.
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_108004_Zone_1, False, eMeshDensity.Normal_1, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(1))
            Heat_Area.AddPoint(Punkt(2))
            Heat_Area.AddPoint(Punkt(8))
            Heat_Area.AddPoint(Punkt(5))
            ' Areas differ in mesh density (VeryCoarse_0, Normal_1, Fine_2) and the value is
            ' chosen per area, so changing one area's density leaves the others as they are.
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_108004_Zone_2, False, eMeshDensity.VeryCoarse_0, False)
            ' Daemmung_einfuegen is called right after its area, with corners of that area (here
            ' 1, 2 and 5 of the 1-2-8-5 polygon).
            Daemmung_einfuegen(View, Punkt(1), Punkt(2), Punkt(5))


            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(6))
            Heat_Area.AddPoint(Punkt(8))
            Heat_Area.AddPoint(Punkt(4))
            Heat_Area.AddPoint(Punkt(9))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_108004_Zone_3, False, eMeshDensity.Normal_1, False)
            ' Two Daemmung_einfuegen calls for one area; the second uses points 7 and 10, which
            ' are not corners of the area itself.
            Daemmung_einfuegen(View, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(View, Punkt(7), Punkt(10), Punkt(9))


            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(20))
            Heat_Area.AddPoint(Punkt(21))
            Heat_Area.AddPoint(Punkt(22))
            Heat_Area.AddPoint(Punkt(23))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Betondecke, False, eMeshDensity.Fine_2, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(30))
            Heat_Area.AddPoint(Punkt(31))
            Heat_Area.AddPoint(Punkt(32))
            Heat_Area.AddPoint(Punkt(33))
            View.CreateHeatArea(Heat_Area, Mat_Holzschalung, False, eMeshDensity.VeryCoarse_0, False)

            Heat_Area = New Poly2()
            ' Eight-corner outline that skips Punkt(41); the four-point Daemmung_einfuegen call
            ' after it uses 42, 46, 48 and 47 from this outline.
            Heat_Area.AddPoint(Punkt(40))
            Heat_Area.AddPoint(Punkt(42))
            Heat_Area.AddPoint(Punkt(43))
            Heat_Area.AddPoint(Punkt(44))
            Heat_Area.AddPoint(Punkt(45))
            Heat_Area.AddPoint(Punkt(46))
            Heat_Area.AddPoint(Punkt(47))
            Heat_Area.AddPoint(Punkt(48))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Holz, False, eMeshDensity.Fine_2, False)
            Daemmung_einfuegen(View, Punkt(42), Punkt(46), Punkt(48), Punkt(47))

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(51))
            Heat_Area.AddPoint(Punkt(52))
            Heat_Area.AddPoint(Punkt(53))
            Heat_Area.AddPoint(Punkt(54))
            ' This is the only CreateHeatArea call in the method whose third argument is True; all
            ' other areas pass False.
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_107003_Zone_1, True, eMeshDensity.Fine_2, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(55))
            Heat_Area.AddPoint(Punkt(56))
            Heat_Area.AddPoint(Punkt(58))
            Heat_Area.AddPoint(Punkt(57))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Mauerwerk, False, eMeshDensity.VeryCoarse_0, False)

            Heat_Area = New Poly2()
            ' Shares 46 and 45 with the eight-point area and 55 and 57 with the area before it, so
            ' these areas meet at common points.
            Heat_Area.AddPoint(Punkt(46))
            Heat_Area.AddPoint(Punkt(55))
            Heat_Area.AddPoint(Punkt(57))
            Heat_Area.AddPoint(Punkt(45))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Gipskartonplatte, False, eMeshDensity.VeryCoarse_0, False)


            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(80))
            Heat_Area.AddPoint(Punkt(81))
            Heat_Area.AddPoint(Punkt(82))
            Heat_Area.AddPoint(Punkt(83))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Mauerwerk, False, eMeshDensity.Normal_1, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(85))
            Heat_Area.AddPoint(Punkt(86))
            Heat_Area.AddPoint(Punkt(87))
            Heat_Area.AddPoint(Punkt(88))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Mauerwerk, False, eMeshDensity.Normal_1, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(90))
            Heat_Area.AddPoint(Punkt(91))
            Heat_Area.AddPoint(Punkt(92))
            Heat_Area.AddPoint(Punkt(93))
            ' Uses the material from the hidden selector at index 0 rather than a visible choice.
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_korrekte_Dicke, False, eMeshDensity.Normal_1, False)

            Heat_Area = New Poly2()
            ' Five-corner area joining points of other areas: 80 and 81 from the plaster area
            ' above, 44 and 42 from the eight-point area, 31 from the area built from points 30 to
            ' 33.
            Heat_Area.AddPoint(Punkt(80))
            Heat_Area.AddPoint(Punkt(81))
            Heat_Area.AddPoint(Punkt(44))
            Heat_Area.AddPoint(Punkt(42))
            Heat_Area.AddPoint(Punkt(31))
            View.CreateHeatArea(Heat_Area, Mat_Holzschalung_Bereich, False, eMeshDensity.Normal_1, False)
            ' Same four-point Daemmung_einfuegen pattern as the two Mat_Holzschalung_Bereich areas
            ' below, each taking their own corners in a changed order.
            Daemmung_einfuegen(View, Punkt(81), Punkt(44), Punkt(80), Punkt(43))

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(110))
            Heat_Area.AddPoint(Punkt(111))
            Heat_Area.AddPoint(Punkt(112))
            Heat_Area.AddPoint(Punkt(113))
            View.CreateHeatArea(Heat_Area, Mat_Holzschalung_Bereich, False, eMeshDensity.Normal_1, False)
            Daemmung_einfuegen(View, Punkt(111), Punkt(112), Punkt(110), Punkt(113))

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(115))
            Heat_Area.AddPoint(Punkt(116))
            Heat_Area.AddPoint(Punkt(117))
            Heat_Area.AddPoint(Punkt(118))
            View.CreateHeatArea(Heat_Area, Mat_Holzschalung_Bereich, False, eMeshDensity.Normal_1, False)
            Daemmung_einfuegen(View, Punkt(116), Punkt(117), Punkt(115), Punkt(118))

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(120))
            Heat_Area.AddPoint(Punkt(121))
            Heat_Area.AddPoint(Punkt(122))
            Heat_Area.AddPoint(Punkt(123))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Mauerwerk, False, eMeshDensity.Normal_1, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(125))
            Heat_Area.AddPoint(Punkt(126))
            Heat_Area.AddPoint(Punkt(127))
            Heat_Area.AddPoint(Punkt(128))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Mauerwerk, False, eMeshDensity.Normal_1, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(130))
            Heat_Area.AddPoint(Punkt(131))
            Heat_Area.AddPoint(Punkt(132))
            Heat_Area.AddPoint(Punkt(133))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Beton, False, eMeshDensity.VeryCoarse_0, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(70))
            Heat_Area.AddPoint(Punkt(71))
            Heat_Area.AddPoint(Punkt(72))
            Heat_Area.AddPoint(Punkt(73))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Daemmung, False, eMeshDensity.VeryCoarse_0, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(150))
            Heat_Area.AddPoint(Punkt(151))
            Heat_Area.AddPoint(Punkt(152))
            Heat_Area.AddPoint(Punkt(153))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Daemmung, False, eMeshDensity.VeryCoarse_0, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(160))
            Heat_Area.AddPoint(Punkt(161))
            Heat_Area.AddPoint(Punkt(162))
            Heat_Area.AddPoint(Punkt(163))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Mauerwerk, False, eMeshDensity.Fine_2, False)

            Heat_Area = New Poly2()
            Heat_Area.AddPoint(Punkt(170))
            Heat_Area.AddPoint(Punkt(171))
            Heat_Area.AddPoint(Punkt(172))
            Heat_Area.AddPoint(Punkt(173))
            View.CreateHeatArea(Heat_Area, Mat_Waermebruecke_Innenputz_Beton, False, eMeshDensity.VeryCoarse_0, False)

            ' Boundaries use open polylines of two or three points, not closed areas; a separate
            ' Poly variable keeps them apart from Heat_Area.
            Dim Poly As Poly2
            Poly = New Poly2()
            Poly.AddPoint(Punkt(51))
            Poly.AddPoint(Punkt(170))
            ' The colour, label and the four Psi/f temperature and surface-resistance values come
            ' from the RB_Aussen_1 form settings.
            View.CreateHeatBoundary(BoundaryType.Outside, Poly, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Poly = New Poly2()
            Poly.AddPoint(Punkt(51))
            Poly.AddPoint(Punkt(47))
            View.CreateHeatBoundary(BoundaryType.Outside, Poly, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)


            Poly = New Poly2()
            Poly.AddPoint(Punkt(58))
            Poly.AddPoint(Punkt(56))
            View.CreateHeatBoundary(BoundaryType.Inside, Poly, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            ' Three-point inside boundary running 58, 1, 3.
            Poly = New Poly2()
            Poly.AddPoint(Punkt(58))
            Poly.AddPoint(Punkt(1))
            Poly.AddPoint(Punkt(3))
            View.CreateHeatBoundary(BoundaryType.Inside, Poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Reuses the full RB_Innen_2 settings, so this segment and the previous one always get
            ' identical inside conditions; changing one set changes both.
            Poly = New Poly2()
            Poly.AddPoint(Punkt(23))
            Poly.AddPoint(Punkt(152))
            Poly.AddPoint(Punkt(151))
            View.CreateHeatBoundary(BoundaryType.Inside, Poly, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Two U-value sections labelled U1 and U2, each taking its length from the matching
            ' Wirkungslaenge entry; both pass 1 as the last argument.
            View.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            View.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            ' Types 0 and 1 get a U-value-only calculation and type 2 adds Psi; any other value
            ' sets nothing, so the view keeps whatever calculation type it started with.
            Select Case Berechnungsart
                Case 0, 1 'Innendämmung, Außendämmung
                    View.CalculationType = eCalculationType.UValue
                Case 2 'Verbund
                    View.CalculationType = eCalculationType.UValue_and_Psi
            End Select

            ' Same 0 to 1 range as the first Case, so dimension chains are only added for those
            ' two types and never for type 2 (Verbund); both use an offset of -0.3.
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then
                Masskette_einfuegen(View, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(View, Punkt(222), Punkt(223), -0.3, "AD")
            End If


            ' The first two texts use the same resource string at different points; the third
            ' shows this detail's name.
            Text_einfuegen(View, Punkt(210), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Left)
            Text_einfuegen(View, Punkt(211), My.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Left)
            Text_einfuegen(View, Punkt(212), My.Resources.Name_Auswahl_107_003, CyGUI.Drawing.HAlignment.Left)

            ' The nine numbered flags appear only when Beschriftung is True, each drawn between a
            ' pair of consecutive Punkt entries from 240 to 257.
            If Beschriftung = True Then
                Fahne_einfuegen(View, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(View, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(View, Punkt(244), Punkt(245), "3", "SN")

                Fahne_einfuegen(View, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(View, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(View, Punkt(250), Punkt(251), "6", "WO")

                Fahne_einfuegen(View, Punkt(252), Punkt(253), "7", "SN")
                Fahne_einfuegen(View, Punkt(254), Punkt(255), "8", "SN")
                Fahne_einfuegen(View, Punkt(256), Punkt(257), "9", "SN")
            End If

            ' Zoom and activation happen only after every element exists, so the whole detail fits
            ' the window when it first appears.
            View.ZoomAll()
            CyCore.Application.OnMdiChildActivate(View.ParentView)

            ' The form closes only after a complete build; the early exit and the Catch path both
            ' leave it open.
            Me.Close()

        Catch ex As Exception
            ' Any error during the build is shown with its stack trace and not thrown again; a
            ' view created before the error remains as it is, with the elements added so far.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

#End Region

#Region "Lokale Prozeduren & Funktionen - Vorlageverwaltung"

    ''' <summary>
    ''' Prepares the form for detail 107004: it sets the calculation-type options, turns on ten
    ''' material and thickness inputs, loads a default material into selectors 1 to 10, sets each
    ''' layer's thickness values, then starts the preview.
    ''' </summary>
    Private Sub Detail_107004_Setzen()
        Dim i As Integer
        ' Declared with upper bound 10, so indices 0 to 10 exist; index 0 is never assigned or
        ' passed on.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(1, True, False, False, False, False, False)

        ' The value 10 matches the ten selectors filled by the loop below; i is then reused as
        ' that loop's counter.
        i = 10
        Materialauswahl_aktivieren(i)
        Materialdicke_aktivieren(i)

        ' The lookup runs by the name constant, so the same constant gives the same material in
        ' two slots: plaster in 4 and 7, insulation in 2 and 10.
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material(9) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material(10) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        ' Hands each material to its selector, so slot i on the form gets Material(i), for example
        ' slot 3 gets the reinforced-concrete lookup.
        For i = 1 To 10
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next i

        ' In every one of these ten calls the first value lies between the second and third, for
        ' example 0.05 between 0.03 and 0.15, or 0.175 between 0.1 and 0.6.
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Materialdicke_8_setzen(0.015, 0.01, 0.03)
        Materialdicke_9_setzen(0.02, 0.01, 0.05)
        Materialdicke_10_setzen(0.2, 0.1, 0.3)
        ' Called last, after the materials and thicknesses are in place.
        Vorlage_Vorschau(107004)

    End Sub

    Private Sub Detail_107004_Vorschau()

        ' Builds the path to Bild_107004.png under PlugIns\C1Assistent in the application folder
        ' and swaps each backslash for the platform's separator; a missing file makes
        ' Image.FromFile throw, which this method does not catch.
        PictureBox_Vorschau.Image = Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_" & 107004 & ".png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub


#End Region

End Class
