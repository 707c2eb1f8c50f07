' Builds two-dimensional thermal-bridge models in a PsiTherm view and prepares the dialog fields
' for them, using the form's shared punkt point array and Wirkungslaenge lengths. An Abmessungen
' method turns the thickness text boxes into corner coordinates. Detail_108021_Bauen calls its
' Abmessungen first and then reads those points to create heat areas, boundary edges, U-value
' sections, dimension chains, texts and flags. Detail_108023_Setzen enables the material selectors
' and thickness fields with start values, and Detail_108023_Vorschau shows the preview image.
' Detail_108023_Abmessungen redimensions punkt and Wirkungslaenge, so points left by an earlier
' detail are gone after it runs.
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '****************************************************
    ' Globale Variablen für die Position und Abmessungen

    '*******************************************************
    ' Auswahlkasten für die Materialien

    '*******************************************************
    'Randbedingungen

    '**************************************************************************************************
    Private Sub Detail_108021_Bauen()

        ' Any exception from the steps below, including from the dimension calculation and the
        ' view calls, is caught at the end and shown in a message box; the form then stays open
        ' because Me.Close is not reached.
        Try

            Dim Betrachtungstyp As Integer

            ' The selected entry's item data, not its list position, decides two things further
            ' down: 0 or 1 gives a Psi calculation with dimension chains, and 2 gives a U
            ' calculation without them.
            Betrachtungstyp = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run first: every polygon, boundary, section and label below reads the shared
            ' punkt array, and the U-value sections read Wirkungslaenge(1) and (2).
            Call Detail_108021_Abmessungen()

            '******************************
            'PSI-Therm View erzeugen
            Dim activeView As IView
            activeView = Application.ActiveView
            Dim PsiTherm As IPsiDetailElement
            PsiTherm = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(activeView, 20)

            ' When no view is created the method returns silently, with no message and without
            ' closing the form.
            If PsiTherm Is Nothing Then
                Exit Sub
            End If


            'Schichten erzeugen
            Dim Material_Putz As IAECMaterial
            Dim Material_Mauerwerk_YTONG_WD As IAECMaterial
            Dim Material_Mauerwerk_Multipor_WA As IAECMaterial
            Dim Material_Mauerwerk_Ton_30N As IAECMaterial

            Dim Material_Mauerwerk_Dach_YTONG As IAECMaterial
            Dim Material_Mauerwerk_Dach_EPS As IAECMaterial
            Dim Material_Mauerwerk_Dach_EPS_Multipor As IAECMaterial

            Dim Material_Mauerwerk_3 As IAECMaterial
            Dim Material_Dach_YTONG As IAECMaterial
            Dim Material_Daemmung_WA As IAECMaterial
            Dim Material_Putz_innen As IAECMaterial

            Dim Material_Sichtbar As IAECMaterial
            Dim Material_Unsichtbar As IAECMaterial


            ' Selector indexes map to model roles here; selector 2 feeds three variables, so the
            ' one material chosen there is used for both the upper and the lower TH3 area.
            Material_Putz = Auswahl_Material(1).AecMaterial
            Material_Mauerwerk_YTONG_WD = Auswahl_Material(2).AecMaterial
            Material_Mauerwerk_Ton_30N = Auswahl_Material(2).AecMaterial
            Material_Mauerwerk_Dach_YTONG = Auswahl_Material(2).AecMaterial
            Material_Mauerwerk_Multipor_WA = Auswahl_Material(3).AecMaterial

            Material_Mauerwerk_Dach_EPS = Auswahl_Material(4).AecMaterial
            Material_Mauerwerk_Dach_EPS_Multipor = Auswahl_Material(5).AecMaterial


            Material_Mauerwerk_3 = Auswahl_Material(6).AecMaterial
            Material_Dach_YTONG = Auswahl_Material(7).AecMaterial
            Material_Daemmung_WA = Auswahl_Material(8).AecMaterial
            Material_Sichtbar = Auswahl_Material(9).AecMaterial
            Material_Putz_innen = Auswahl_Material(0).AecMaterial


            ' Taken from the separate Auswahl_Material_unsichtbar list and used only for the area
            ' on points 70 to 73.
            Material_Unsichtbar = Auswahl_Material_unsichtbar(0).AecMaterial

            '*****************************************************************
            'Darstellung der Symbole in der View
            '*****************************************************************

            ' Region Putz
            Dim polygon_Bereich As New Poly2

            polygon_Bereich.AddPoint(punkt(5))
            polygon_Bereich.AddPoint(punkt(6))
            polygon_Bereich.AddPoint(punkt(9))
            polygon_Bereich.AddPoint(punkt(3))


            ' Arguments are the outline, the material and the mesh density; the two False flags
            ' are passed the same way for every area in this method.
            PsiTherm.CreateHeatArea(polygon_Bereich, Material_Putz, False, eMeshDensity.Normal, False)

            ' TH3 oberer Teil
            Dim polygon_TH3_Nadler As New Poly2
            polygon_TH3_Nadler.AddPoint(punkt(1))
            polygon_TH3_Nadler.AddPoint(punkt(2))
            polygon_TH3_Nadler.AddPoint(punkt(8))
            polygon_TH3_Nadler.AddPoint(punkt(5))
            PsiTherm.CreateHeatArea(polygon_TH3_Nadler, Material_Mauerwerk_YTONG_WD, False, eMeshDensity.Coarse, False)
            ' Receives corner points of the area just created; it is called with three points here
            ' and with four for Mauer_4 and Daemmung_a_2.
            Call Daemmung_einfuegen(PsiTherm, punkt(1), punkt(2), punkt(5))


            ' TH3 unterer Teil
            Dim polygon_TH3_Nadler_2 As New Poly2
            polygon_TH3_Nadler_2.AddPoint(punkt(6))
            polygon_TH3_Nadler_2.AddPoint(punkt(8))
            polygon_TH3_Nadler_2.AddPoint(punkt(4))
            polygon_TH3_Nadler_2.AddPoint(punkt(9))
            PsiTherm.CreateHeatArea(polygon_TH3_Nadler_2, Material_Mauerwerk_Ton_30N, False, eMeshDensity.Normal, False)

            ' Two insertions on the lower TH3 part, sharing punkt(10) as a common corner.
            Call Daemmung_einfuegen(PsiTherm, punkt(8), punkt(4), punkt(10))
            Call Daemmung_einfuegen(PsiTherm, punkt(7), punkt(10), punkt(9))

            ' Region TP 2
            Dim polygon_TP2 As New Poly2
            polygon_TP2.AddPoint(punkt(100))
            polygon_TP2.AddPoint(punkt(101))
            polygon_TP2.AddPoint(punkt(102))
            polygon_TP2.AddPoint(punkt(103))

            PsiTherm.CreateHeatArea(polygon_TP2, Material_Mauerwerk_Multipor_WA, False, eMeshDensity.Fine, False)


            ' Region Dach_Putz
            Dim polygon_Dach_Putz As New Poly2
            polygon_Dach_Putz.AddPoint(punkt(20))
            polygon_Dach_Putz.AddPoint(punkt(21))
            polygon_Dach_Putz.AddPoint(punkt(22))
            polygon_Dach_Putz.AddPoint(punkt(23))
            PsiTherm.CreateHeatArea(polygon_Dach_Putz, Material_Mauerwerk_Dach_EPS_Multipor, False, eMeshDensity.Fine, False)


            '*****************************************************************************
            ' Region Mauer_4
            Dim polygon_Mauer_4 As New Poly2
            polygon_Mauer_4.AddPoint(punkt(140))
            polygon_Mauer_4.AddPoint(punkt(141))
            polygon_Mauer_4.AddPoint(punkt(142))
            polygon_Mauer_4.AddPoint(punkt(143))
            PsiTherm.CreateHeatArea(polygon_Mauer_4, Material_Mauerwerk_3, False, eMeshDensity.Fine, False)

            Call Daemmung_einfuegen(PsiTherm, punkt(141), punkt(142), punkt(140), punkt(143))

            ' Region Mauer_3
            Dim polygon_Mauer_3 As New Poly2
            polygon_Mauer_3.AddPoint(punkt(180))
            polygon_Mauer_3.AddPoint(punkt(181))
            polygon_Mauer_3.AddPoint(punkt(182))
            polygon_Mauer_3.AddPoint(punkt(183))

            PsiTherm.CreateHeatArea(polygon_Mauer_3, Material_Dach_YTONG, False, eMeshDensity.Fine, False)



            ' Region Daemmung_i  punkte 60 bis 65
            Dim polygon_Daemmung_i As New Poly2

            polygon_Daemmung_i.AddPoint(punkt(60))
            polygon_Daemmung_i.AddPoint(punkt(61))
            polygon_Daemmung_i.AddPoint(punkt(62))
            polygon_Daemmung_i.AddPoint(punkt(63))
            polygon_Daemmung_i.AddPoint(punkt(64))
            polygon_Daemmung_i.AddPoint(punkt(65))

            PsiTherm.CreateHeatArea(polygon_Daemmung_i, Material_Mauerwerk_Dach_EPS, False, eMeshDensity.Coarse, False)

            ' Region Daemmung_a  punkte 80 bis 83
            Dim polygon_Daemmung_a As New Poly2
            polygon_Daemmung_a.AddPoint(punkt(80))
            polygon_Daemmung_a.AddPoint(punkt(81))
            polygon_Daemmung_a.AddPoint(punkt(82))
            polygon_Daemmung_a.AddPoint(punkt(83))

            PsiTherm.CreateHeatArea(polygon_Daemmung_a, Material_Daemmung_WA, False, eMeshDensity.Fine, False)

            Dim polygon_Daemmung_a_1 As New Poly2
            polygon_Daemmung_a_1.AddPoint(punkt(70))
            polygon_Daemmung_a_1.AddPoint(punkt(71))
            polygon_Daemmung_a_1.AddPoint(punkt(72))
            polygon_Daemmung_a_1.AddPoint(punkt(73))

            PsiTherm.CreateHeatArea(polygon_Daemmung_a_1, Material_Unsichtbar, False, eMeshDensity.Normal, False)

            ' Region Daemmung_a_2  punkte 90, 91, 92, 93
            Dim polygon_Daemmung_a_2 As New Poly2
            polygon_Daemmung_a_2.AddPoint(punkt(90))
            polygon_Daemmung_a_2.AddPoint(punkt(91))
            polygon_Daemmung_a_2.AddPoint(punkt(92))
            polygon_Daemmung_a_2.AddPoint(punkt(93))
            PsiTherm.CreateHeatArea(polygon_Daemmung_a_2, Material_Sichtbar, False, eMeshDensity.Fine, False)
            Call Daemmung_einfuegen(PsiTherm, punkt(90), punkt(91), punkt(93), punkt(92))

            ' Region Decke_i    150-153
            Dim polygon_Decke_i As New Poly2
            polygon_Decke_i.AddPoint(punkt(150))
            polygon_Decke_i.AddPoint(punkt(151))
            polygon_Decke_i.AddPoint(punkt(152))
            polygon_Decke_i.AddPoint(punkt(153))
            ' Decke_i uses the same selector-4 material and coarse mesh as Daemmung_i, and Decke_a
            ' below uses the selector-5 material of Dach_Putz, so changing either selector affects
            ' two regions.
            PsiTherm.CreateHeatArea(polygon_Decke_i, Material_Mauerwerk_Dach_EPS, False, eMeshDensity.Coarse, False)

            ' Region Decke_a    punkte 160-163
            Dim polygon_Decke_a As New Poly2
            polygon_Decke_a.AddPoint(punkt(160))
            polygon_Decke_a.AddPoint(punkt(161))
            polygon_Decke_a.AddPoint(punkt(162))
            polygon_Decke_a.AddPoint(punkt(163))
            PsiTherm.CreateHeatArea(polygon_Decke_a, Material_Mauerwerk_Dach_EPS_Multipor, False, eMeshDensity.Fine, False)


            ' Randbedingungen einfuegen
            '*********************************************
            ' Außen
            Dim polygon_RB_Aussen_1 As New Poly2
            polygon_RB_Aussen_1.AddPoint(punkt(180))
            polygon_RB_Aussen_1.AddPoint(punkt(183))
            polygon_RB_Aussen_1.AddPoint(punkt(182))
            polygon_RB_Aussen_1.AddPoint(punkt(143))
            ' Each boundary is a polyline through existing corners; this one follows Mauer_3
            ' through 180, 183 and 182 and ends at punkt(143), a corner of Mauer_4, with colour,
            ' text and four values from the RB_Aussen_1 fields.
            PsiTherm.CreateHeatBoundary(BoundaryType.outside, polygon_RB_Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' Balkon Außen
            Dim polygon_RB_Aussen_2 As New Poly2
            polygon_RB_Aussen_2.AddPoint(punkt(143))
            polygon_RB_Aussen_2.AddPoint(punkt(92))
            ' Starts at punkt(143), where the previous outside boundary ended, so the two outside
            ' edges join into one run.
            PsiTherm.CreateHeatBoundary(BoundaryType.outside, polygon_RB_Aussen_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            ' Innen
            Dim polygon_RB_Innen_1 As New Poly2
            polygon_RB_Innen_1.AddPoint(punkt(1))
            polygon_RB_Innen_1.AddPoint(punkt(65))
            polygon_RB_Innen_1.AddPoint(punkt(64))
            PsiTherm.CreateHeatBoundary(BoundaryType.inside, polygon_RB_Innen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            ' Innen links
            Dim polygon_RB_Innen_2 As New Poly2
            polygon_RB_Innen_2.AddPoint(punkt(1))
            polygon_RB_Innen_2.AddPoint(punkt(3))
            PsiTherm.CreateHeatBoundary(BoundaryType.inside, polygon_RB_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Balkondecke   punkte 150, 153, 103
            Dim polygon_RB_Innen_3 As New Poly2
            polygon_RB_Innen_3.AddPoint(punkt(150))
            polygon_RB_Innen_3.AddPoint(punkt(153))
            polygon_RB_Innen_3.AddPoint(punkt(103))
            ' Reuses the RB_Innen_2 colour, text and values, so this edge gets the same conditions
            ' as the left inside edge.
            PsiTherm.CreateHeatBoundary(BoundaryType.inside, polygon_RB_Innen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


            'U-Wert Schnitte einfügen
            Dim vPunkt1 As Vector2 = punkt(200)
            Dim vPunkt2 As Vector2 = punkt(201)

            ' Both cuts run between fixed points, are named U1 and U2, and are weighted by the
            ' effect lengths from the dimension step; the trailing 1 is the same for both.
            PsiTherm.CreateUValueSection(vPunkt1, vPunkt2, "U1", Wirkungslaenge(1), 1)


            Dim vPunkt3 As Vector2 = punkt(202)
            Dim vPunkt4 As Vector2 = punkt(203)

            PsiTherm.CreateUValueSection(vPunkt3, vPunkt4, "U2", Wirkungslaenge(2), 1)


            ' Values other than 0, 1 and 2 leave CalculationType as the view had it on creation.
            Select Case Betrachtungstyp

                Case 0, 1
                    PsiTherm.CalculationType = eCalculationType.Psi

                Case 2
                    PsiTherm.CalculationType = eCalculationType.U 'U-Wert Formel nach ISO 6946

            End Select
            '*********************************************
            ' Geom. Massketten einfügen
            If (Betrachtungstyp = 0 Or Betrachtungstyp = 1) Then
                ' Drawn only for the two Psi cases, matching the Select above; with type 2 no
                ' chains appear.
                Call Masskette_einfuegen(PsiTherm, punkt(220), punkt(221), -0.3, ("AAW"))
                Call Masskette_einfuegen(PsiTherm, punkt(222), punkt(223), -0.3, ("AD"))
            End If

            ' Both heated labels use the same resource text at two positions; the third labels the
            ' detail by name.
            Call Text_einfuegen(PsiTherm, punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Call Text_einfuegen(PsiTherm, punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Call Text_einfuegen(PsiTherm, punkt(212), My.Resources.Name_Auswahl_108_021, HAlignment.Center)


            ' Fahnen einfügen
            If Beschriftung = True Then
                ' Seven numbered flags, 1 to 3 with SN and 4 to 7 with WO, each drawn from its
                ' first point to its second, only when Beschriftung is True.
                Call Fahne_einfuegen(PsiTherm, punkt(240), punkt(241), "1", "SN")
                Call Fahne_einfuegen(PsiTherm, punkt(242), punkt(243), "2", "SN")
                Call Fahne_einfuegen(PsiTherm, punkt(244), punkt(245), "3", "SN")
                Call Fahne_einfuegen(PsiTherm, punkt(246), punkt(247), "4", "WO")

                Call Fahne_einfuegen(PsiTherm, punkt(248), punkt(249), "5", "WO")
                Call Fahne_einfuegen(PsiTherm, punkt(250), punkt(251), "6", "WO")
                Call Fahne_einfuegen(PsiTherm, punkt(252), punkt(253), "7", "WO")
            End If

            ' Zooms to fit the finished model, activates its view as the MDI child, then closes
            ' this dialog.
            PsiTherm.ZoomAll()
            Application.OnMdiChildActivate(PsiTherm.ParentView)
            Me.Close()

        Catch ex As System.Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    '************************************************************************************
    Private Sub Detail_108023_Setzen()

        Dim i As Integer
        Dim Anzahl_Material As Integer
        Dim Material As IAECMaterial()

        ' Gives indexes 0 to 10; only 1 to 6 are filled and handed to selectors.
        ReDim Material(10)

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' This count decides how many selectors and thickness fields are switched on and how many
        ' entries the loop below initialises.
        Anzahl_Material = 6

        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' These names are not declared in this method, so they resolve outside it; in
        ' Detail_108021_Bauen, locals of the same names shadow them. Entries 3 and 6 are looked up
        ' by the same name and so start with the same material.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)  'Aussen
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)  'Aussen
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)


        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_3)  'Aussen
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)  'Aussen

        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)  'Innen


        For i = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' In each call the first value lies between the other two, for example 0.01 within 0.002
        ' to 0.05.
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.175, 0.15, 0.6)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.115, 0.08, 0.2)
        Materialdicke_5_setzen(0.2, 0.15, 0.3)
        Materialdicke_6_setzen(0.18, 0.1, 0.3)

        Vorlage_Vorschau(108023)
        '*************************************************

    End Sub

    '**************************************************************************************

    Private Sub Detail_108023_Vorschau()

        ' The path is built with backslashes and each is then swapped for the platform's directory
        ' separator; Image.FromFile throws if the file is missing, and nothing here catches that.
        PictureBox_Vorschau.Image = Bitmap.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_108023.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
    ''' <summary>
    ''' Turns the six thickness boxes into corner points: the origin is punkt(0), wall layers stack
    ''' toward negative x and the slab and upper layers stack toward positive y.
    ''' </summary>
    Private Sub Detail_108023_Abmessungen()

        Dim Dicke_Putz_a As Double 'Dicke_Material_1
        Dim Dicke_TH3 As Double 'Dicke_Material_2
        Dim Daemmung_dicke_Dach_i As Double 'Dicke_Material_3
        Dim Mauerdicke_TP2 As Double 'Dicke_Material_4
        Dim Dicke_Putz_Balkon As Double 'Dicke_Material_5
        Dim Dicke_Mauerwerk As Double 'Dicke_Material_6

        Dim Dicke_Decke As Double
        Dim Daemmung_dicke_Dach_a As Double

        ' CSng converts with the current culture and throws InvalidCastException on non-numeric
        ' text, which reaches the caller since there is no handler; the value is rounded to Single
        ' precision before it is widened to Double.
        Dicke_Putz_a = CSng(Dicke_Material_1.Text)
        Dicke_TH3 = CSng(Dicke_Material_2.Text)
        Daemmung_dicke_Dach_i = CSng(Dicke_Material_3.Text)
        Mauerdicke_TP2 = CSng(Dicke_Material_4.Text)
        Dicke_Putz_Balkon = CSng(Dicke_Material_5.Text)
        Dicke_Mauerwerk = CSng(Dicke_Material_6.Text)

        ' Slab and outer insulation thicknesses are fixed here, not read from the form.
        Dicke_Decke = 0.07
        Daemmung_dicke_Dach_a = 0.08

        Dim k As Double
        ' k sets how far the model reaches from the corner along each axis: three times the four
        ' wall thicknesses, but at least 1. The start values give 0.01+0.175+0.1+0.115 = 0.4, so k
        ' = 1.2; the lowest values give 0.282 and 0.846 < 1, so k = 1.
        If (Dicke_Putz_a + Dicke_TH3 + Daemmung_dicke_Dach_i + Mauerdicke_TP2) * 3 > 1 Then
            k = (Dicke_Putz_a + Dicke_TH3 + Daemmung_dicke_Dach_i + Mauerdicke_TP2) * 3
        Else
            k = 1
        End If

        ' ReDim without Preserve replaces both arrays, so earlier points are discarded; indexes
        ' run to 300 and to 2, and entries not assigned below keep their default.
        ReDim punkt(300)
        ReDim Wirkungslaenge(2)

        punkt(0) = New Vector2(0, 0) 'Symbol-Pfeil 

        ' Points 1 to 5 outline the Dicke_Putz_a strip around the origin corner, from y=-k up to
        ' y=Dicke_Putz_a and from x=-Dicke_Putz_a out to x=k.
        punkt(1) = New Vector2(0 + k, 0)
        punkt(2) = New Vector2(0 + k, 0 + Dicke_Putz_a)
        punkt(3) = New Vector2(0 - Dicke_Putz_a, 0 + Dicke_Putz_a)
        punkt(4) = New Vector2(0 - Dicke_Putz_a, 0 - k)
        punkt(5) = New Vector2(0, 0 - k)

        ' Each further group of four is a rectangle one layer further toward negative x; 10-13
        ' stop at y=Dicke_Putz_a, while 20-23 and 30-33 reach the top height
        ' Dicke_Putz_a+Dicke_Putz_Balkon+Dicke_Mauerwerk, 0.39 with the start values.
        punkt(10) = New Vector2(0 - Dicke_Putz_a, 0 + Dicke_Putz_a)
        punkt(11) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 + Dicke_Putz_a)
        punkt(12) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 - k)
        punkt(13) = New Vector2(0 - Dicke_Putz_a, 0 - k)


        punkt(20) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(21) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(22) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i, 0 - k)
        punkt(23) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 - k)


        punkt(30) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(31) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i - Mauerdicke_TP2, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(32) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i - Mauerdicke_TP2, 0 - k)
        punkt(33) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i, 0 - k)

        'Balkondecke
        punkt(50) = New Vector2(0 - Dicke_Putz_a - Dicke_Decke, 0 + Dicke_Putz_a)
        ' Points 50 to 53 form the slab band between y=Dicke_Putz_a and
        ' y=Dicke_Putz_a+Dicke_Putz_Balkon, reaching from Dicke_Decke beyond the Dicke_Putz_a face
        ' out to x=k.
        punkt(51) = New Vector2(0 + k, 0 + Dicke_Putz_a)
        punkt(52) = New Vector2(0 + k, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(53) = New Vector2(0 - Dicke_Putz_a - Dicke_Decke, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)

        ' Same band, but only from x=-Dicke_Putz_a-Dicke_Decke to the far face of the TH3 layer;
        ' with the start values these are -0.08 and -0.185.
        punkt(60) = New Vector2(0 - Dicke_Putz_a - Dicke_Decke, 0 + Dicke_Putz_a)
        punkt(61) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 + Dicke_Putz_a)
        punkt(62) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(63) = New Vector2(0 - Dicke_Putz_a - Dicke_Decke, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)

        ' Above the slab band the strip up to the top height is split from right to left: 70-73 is
        ' a 0.2 wide block ending at x=k, 90-93 a Daemmung_dicke_Dach_a wide strip beside it,
        ' 80-83 the middle part and 100-103 a second strip of that width against the TH3 face.
        punkt(70) = New Vector2(0 + k, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(71) = New Vector2(0 + k - 0.2, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(72) = New Vector2(0 + k - 0.2, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(73) = New Vector2(0 + k, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)

        ' With the start values the middle part spans x=-0.185+0.08 = -0.105 to 1.2-0.2-0.08 =
        ' 0.92.
        punkt(80) = New Vector2(0 + k - 0.2 - Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(81) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 + Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(82) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 + Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(83) = New Vector2(0 + k - 0.2 - Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)

        punkt(90) = New Vector2(0 + k - 0.2, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(91) = New Vector2(0 + k - 0.2 - Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(92) = New Vector2(0 + k - 0.2 - Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(93) = New Vector2(0 + k - 0.2, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)

        punkt(100) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 + Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(101) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 + Dicke_Putz_a + Dicke_Putz_Balkon)
        punkt(102) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)
        punkt(103) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 + Daemmung_dicke_Dach_a, 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)

        ' Cut 1 runs horizontally at y=-k/2 from the origin across all four wall layers, (0,-0.6)
        ' to (-0.4,-0.6) with the start values; cut 2 runs vertically at x=k/2 from y=0 to the top
        ' height, (0.6,0) to (0.6,0.39).
        punkt(200) = New Vector2(0, 0 - (k / 2))
        punkt(201) = New Vector2(0 - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i - Mauerdicke_TP2, 0 - (k / 2))
        punkt(202) = New Vector2(0 + (k / 2), 0)
        punkt(203) = New Vector2(0 + (k / 2), 0 + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk)


        ' Text 210 sits at (k/2,-k/2); 212 is centred between the outermost wall face and the
        ' right end and 0.5 above the top edge, (0.4, 0.89) with the start values.
        punkt(210) = New Vector2(k / 2, 0 - ((k / 2)))
        punkt(212) = New Vector2((punkt(31).x + punkt(70).x) / 2, punkt(73).y + 0.5)

        'Geometrische Massketten
        punkt(220) = New Vector2(punkt(32).x, punkt(32).y)
        ' The first chain runs up the outermost layer's outer face from y=-k to the top; the
        ' second runs along the top edge from that face to x=k.
        punkt(221) = New Vector2(punkt(31).x, punkt(31).y)

        punkt(222) = New Vector2(punkt(31).x, punkt(31).y)
        punkt(223) = New Vector2(punkt(73).x, punkt(73).y)

        ' Hier stehen die Punkte für Fahne einfügen
        punkt(240) = New Vector2((punkt(0).x - (Dicke_Putz_a / 2)), 0 - ((k / 2)) + 0.1)
        ' Each flag pair starts in the middle of one layer, e.g. x=-Dicke_Putz_a-Dicke_TH3/2 for
        ' layer 2 since division binds before subtraction, and ends at x=0.125; y offsets rise by
        ' 0.08 from 0.1 above -k/2 so the four leaders stay apart.
        punkt(241) = New Vector2((punkt(0).x + 0.125), 0 - ((k / 2)) + 0.1)

        punkt(242) = New Vector2((punkt(0).x - Dicke_Putz_a - Dicke_TH3 / 2), 0 - ((k / 2)) + 0.18)
        punkt(243) = New Vector2((punkt(0).x + 0.125), 0 - ((k / 2)) + 0.18)

        punkt(244) = New Vector2((punkt(0).x - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i / 2), 0 - ((k / 2)) + 0.26)
        punkt(245) = New Vector2((punkt(0).x + 0.125), 0 - ((k / 2)) + 0.26)

        punkt(246) = New Vector2((punkt(0).x - Dicke_Putz_a - Dicke_TH3 - Daemmung_dicke_Dach_i - Mauerdicke_TP2 / 2), 0 - ((k / 2)) + 0.34)
        punkt(247) = New Vector2((punkt(0).x + 0.125), 0 - ((k / 2)) + 0.34)

        ' Flags 5 and 6 are vertical: they start at mid-height of the slab band and of the upper
        ' layer, at x=k/2+0.1 and k/2+0.18, and end at y=-0.2 since punkt(1).y is 0.
        punkt(248) = New Vector2((k / 2) + 0.1, punkt(1).y + Dicke_Putz_a + Dicke_Putz_Balkon / 2)
        punkt(249) = New Vector2((k / 2) + 0.1, punkt(1).y - 0.2)

        punkt(250) = New Vector2((k / 2) + 0.18, punkt(1).y + Dicke_Putz_a + Dicke_Putz_Balkon + Dicke_Mauerwerk / 2)
        punkt(251) = New Vector2((k / 2) + 0.18, punkt(1).y - 0.2)


        ' The effect lengths use the same endpoints as the two dimension chains, so they follow
        ' the entered thicknesses and k; with the start values these are (-0.4,-1.2) to
        ' (-0.4,0.39) and (-0.4,0.39) to (1.2,0.39).
        Wirkungslaenge(1) = Punkt_Abstand(punkt(220), punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(punkt(222), punkt(223))
    End Sub
End Class
