' Builds a two-dimensional heat-bridge model in a PsiTherm view and prepares the form inputs for
' the next detail. The form fields, the shared Punkt and Wirkungslaenge arrays and the material
' selectors connect the steps. A "Setzen" routine fills the material selectors and default
' thicknesses, and the "Vorschau" routine shows a preview image. An "Abmessungen" routine turns
' the entered thicknesses into corner coordinates. A "Bauen" routine then reads those coordinates
' to create areas, boundaries, U-value sections, labels and flags, so Abmessungen must run before
' Bauen reads Punkt.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyPlugIn
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole model in a new PsiTherm view from the form's choices and the shared Punkt
    ''' array, then closes the form. If creating the view fails, or any step throws, the form stays
    ''' open.
    ''' </summary>
    Private Sub Detail_107009_Bauen()
        Try
            ' The item data of the chosen entry, not its list position, picks the calculation type
            ' further down and decides whether dimension chains are drawn.
            Dim Berechnungsvariante As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' Dimensionen aller Punkte bestimmen
            Detail_107009_Abmessungen()
            ' Prüfen ob PsiTherm verfügbar ist.
            Dim Zeichnung As IView = CyCore.Application.ActiveView
            ' Every object below is added through psiObj, so nothing can be drawn without it.
            Dim psiObj As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(Zeichnung, 20)
            ' Returning here skips Me.Close, so the dialog stays open with its inputs intact.
            If psiObj Is Nothing Then
                Exit Sub
            End If
            ' *** Erste Stufe ***'
            ' Material der Flächen zur Farbgebung holen
            Dim Material1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material3 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material4 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material5 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material6 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Material7 As IAECMaterial = Auswahl_Material(0).AecMaterial
            ' Unsichtbare Farben auswählen
            Dim huell1_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            ' The areas that take one of these instead of a user-selected material are areas 4, 5,
            ' 7 and 11.
            Dim huell2_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim huell3_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            ' Farbfläche 1 Putz außen links unten
            Dim Flaeche_1 As New Poly2
            ' Each area is a quad whose four points are added in ring order. The Punkt indices
            ' come in groups of ten, so area 1 uses 10 to 13, and the dimensions step must have
            ' set each of them.
            Flaeche_1.AddPoint(Punkt(10))
            Flaeche_1.AddPoint(Punkt(11))
            Flaeche_1.AddPoint(Punkt(12))
            Flaeche_1.AddPoint(Punkt(13))
            ' Mesh density is chosen per area: plaster, frame and reveal areas use VeryRough,
            ' masonry uses Standard, and most mortar areas use Rough.
            psiObj.CreateHeatArea(Flaeche_1, Material1, False, eMeshDensity.enmVeryRough, False)
            ' Farbfläche 2 Mauerwerk links unten
            Dim Flaeche_2 As New Poly2
            Flaeche_2.AddPoint(Punkt(20))
            Flaeche_2.AddPoint(Punkt(21))
            Flaeche_2.AddPoint(Punkt(22))
            Flaeche_2.AddPoint(Punkt(23))
            psiObj.CreateHeatArea(Flaeche_2, Material2, False, eMeshDensity.enmStandard, False)
            ' Farbfläche 3 Putz außen links Mitte
            Dim Flaeche_3 As New Poly2
            Flaeche_3.AddPoint(Punkt(40))
            Flaeche_3.AddPoint(Punkt(41))
            Flaeche_3.AddPoint(Punkt(42))
            Flaeche_3.AddPoint(Punkt(43))
            psiObj.CreateHeatArea(Flaeche_3, Material3, False, eMeshDensity.enmVeryRough, False)
            ' Farbfläche 4 Fugenmörtel
            Dim Flaeche_4 As New Poly2
            Flaeche_4.AddPoint(Punkt(50))
            Flaeche_4.AddPoint(Punkt(51))
            Flaeche_4.AddPoint(Punkt(52))
            Flaeche_4.AddPoint(Punkt(53))
            psiObj.CreateHeatArea(Flaeche_4, huell3_unsichtbar, False, eMeshDensity.enmRough, False)
            ' Daemmung_einfuegen gets one corner of the quad just created together with its two
            ' adjacent corners (50 with 51 and 53). Areas 6 and 8 repeat this with corners 70 and
            ' 90.
            Daemmung_einfuegen(psiObj, Punkt(50), Punkt(51), Punkt(53))
            ' Farbfläche 5 Mauerwerk links Mitte
            Dim Flaeche_5 As New Poly2
            Flaeche_5.AddPoint(Punkt(60))
            Flaeche_5.AddPoint(Punkt(61))
            Flaeche_5.AddPoint(Punkt(62))
            Flaeche_5.AddPoint(Punkt(63))
            psiObj.CreateHeatArea(Flaeche_5, huell2_unsichtbar, False, eMeshDensity.enmRough, False)
            ' Farbfläche 6 Mauerwerk rechts
            Dim Flaeche_6 As New Poly2
            Flaeche_6.AddPoint(Punkt(70))
            Flaeche_6.AddPoint(Punkt(71))
            Flaeche_6.AddPoint(Punkt(72))
            Flaeche_6.AddPoint(Punkt(73))
            psiObj.CreateHeatArea(Flaeche_6, Material6, False, eMeshDensity.enmStandard, False)
            Daemmung_einfuegen(psiObj, Punkt(70), Punkt(73), Punkt(71))
            ' Farbfläche 7 Mörtel
            Dim Flaeche_7 As New Poly2
            Flaeche_7.AddPoint(Punkt(80))
            Flaeche_7.AddPoint(Punkt(81))
            Flaeche_7.AddPoint(Punkt(82))
            Flaeche_7.AddPoint(Punkt(83))
            psiObj.CreateHeatArea(Flaeche_7, huell2_unsichtbar, False, eMeshDensity.enmRough, False)
            ' Farbfläche 8 Mauerwerk rechts
            Dim Flaeche_8 As New Poly2
            Flaeche_8.AddPoint(Punkt(90))
            Flaeche_8.AddPoint(Punkt(91))
            Flaeche_8.AddPoint(Punkt(92))
            Flaeche_8.AddPoint(Punkt(93))
            psiObj.CreateHeatArea(Flaeche_8, Material6, False, eMeshDensity.enmStandard, False)
            Daemmung_einfuegen(psiObj, Punkt(90), Punkt(93), Punkt(91))
            ' Farbfläche 9 Holzzarge
            Dim Flaeche_9 As New Poly2
            Flaeche_9.AddPoint(Punkt(100))
            Flaeche_9.AddPoint(Punkt(101))
            Flaeche_9.AddPoint(Punkt(102))
            Flaeche_9.AddPoint(Punkt(103))
            psiObj.CreateHeatArea(Flaeche_9, Material5, False, eMeshDensity.enmVeryRough, False)
            ' Farbfläche 10 Leibung
            Dim Flaeche_10 As New Poly2
            Flaeche_10.AddPoint(Punkt(110))
            Flaeche_10.AddPoint(Punkt(111))
            Flaeche_10.AddPoint(Punkt(112))
            Flaeche_10.AddPoint(Punkt(113))
            psiObj.CreateHeatArea(Flaeche_10, Material4, False, eMeshDensity.enmVeryRough, False)
            ' Farbfläche 11 Mörtel
            Dim Flaeche_11 As New Poly2
            Flaeche_11.AddPoint(Punkt(120))
            Flaeche_11.AddPoint(Punkt(121))
            Flaeche_11.AddPoint(Punkt(122))
            Flaeche_11.AddPoint(Punkt(123))
            psiObj.CreateHeatArea(Flaeche_11, huell2_unsichtbar, False, eMeshDensity.enmVeryRough, False)

            ' *** Zweite Stufe ***'
            ' Rb_1 Außen links unten
            Dim RB_1 As New Poly2
            ' Each boundary is a two-point segment. RB_1 and RB_2 meet at Punkt(123), and RB_3 and
            ' RB_4 meet at Punkt(10), so the outside and inside edges each form a connected chain.
            ' Each segment takes its own colour, text, Psi and f values from the form's fields.
            RB_1.AddPoint(Punkt(42))
            RB_1.AddPoint(Punkt(123))
            psiObj.CreateHeatBoundary(BoundaryType.outside, RB_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            ' Rb_2 Außen links Mitte/oben
            Dim RB_2 As New Poly2
            RB_2.AddPoint(Punkt(123))
            RB_2.AddPoint(Punkt(90))
            psiObj.CreateHeatBoundary(BoundaryType.outside, RB_2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)
            ' Rb_3 Innen links unten
            Dim RB_3 As New Poly2
            RB_3.AddPoint(Punkt(111))
            RB_3.AddPoint(Punkt(10))
            psiObj.CreateHeatBoundary(BoundaryType.inside, RB_3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            ' Rb_4 Innen links Mitte/ oben
            Dim RB_4 As New Poly2
            RB_4.AddPoint(Punkt(10))
            RB_4.AddPoint(Punkt(11))
            psiObj.CreateHeatBoundary(BoundaryType.inside, RB_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' U-Wert-Schnitte einfügen
            Dim P1 As Vector2
            Dim P2 As Vector2
            ' The two U-value sections run between point pairs 200/201 and 202/203. Their lengths
            ' come from Wirkungslaenge(1) and (2), which the dimensions step fills together with
            ' Punkt.
            P1 = Punkt(200)
            P2 = Punkt(201)
            psiObj.CreateUValueSection(P1, P2, "U1", Wirkungslaenge(1), 1)
            P1 = Punkt(202)
            P2 = Punkt(203)
            psiObj.CreateUValueSection(P1, P2, "U2", Wirkungslaenge(2), 1)

            ' Berechnungsvariante
            Select Case Berechnungsvariante
                ' Variants 0 and 1 share linear temperatures and 2 uses radiation temperatures.
                ' Any other value leaves CalculationType as CreatePsiThermView set it. Only
                ' variants 0 and 1 also get the two dimension chains, and their offsets of
                ' opposite sign (0.3 and -0.3) put them on different sides of the measured edge.
                Case 0, 1
                    psiObj.CalculationType = eCalculationType.LinearTemp
                Case 2
                    psiObj.CalculationType = eCalculationType.RadiationTemp
            End Select
            ' Maßketten je nach ausgewählter Berechnung einfügen
            If Berechnungsvariante = 0 Or Berechnungsvariante = 1 Then
                'AAW Wärmebrücke Breite Außen gesamt
                Masskette_einfuegen(psiObj, Punkt(220), Punkt(221), 0.3, "AAW")
                ' AD Wärmebrücke Dicke gesamt
                Masskette_einfuegen(psiObj, Punkt(222), Punkt(223), -0.3, "AD")
            End If
            ' Texte anfügen
            Text_einfuegen(psiObj, Punkt(210), My.Resources.Text_Beheizt, HAlignment.enmCenter)
            ' Both texts are centred on their anchor points, which the dimensions step places.
            Text_einfuegen(psiObj, Punkt(212), My.Resources.Name_Auswahl_107_009, HAlignment.enmCenter)
            ' Fahnen einfügen
            If Beschriftung = True Then
                ' Flags are drawn only when Beschriftung is True. Each flag joins an anchor point
                ' on a layer to a label point. Flags 1 to 3 are tagged "OW" and flags 4 to 6 "NS".
                Fahne_einfuegen(psiObj, Punkt(240), Punkt(241), "1", "OW")
                Fahne_einfuegen(psiObj, Punkt(242), Punkt(243), "2", "OW")
                Fahne_einfuegen(psiObj, Punkt(244), Punkt(245), "3", "OW")
                Fahne_einfuegen(psiObj, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(psiObj, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(psiObj, Punkt(250), Punkt(251), "6", "NS")
            End If
            ' Finale Berechnungen
            psiObj.ZoomAll()
            ' After zooming to the full model, the view that holds psiObj is made the active child
            ' window so the user sees the result.
            CyCore.Application.OnMdiChildActivate(psiObj.ParentView)

            ' The form closes only when every step above has succeeded.
            Me.Close()
        Catch ex As Exception
            ' The message shows the stack trace along with the error text, and the form stays open
            ' so the input can be corrected.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Configures the form for detail 107010. It sets the calculation-type buttons, enables seven
    ''' material selectors and thickness fields, loads a default material into each selector, sets
    ''' the thickness values and shows the preview.
    ''' </summary>
    Private Sub Detail_107010_Setzen()
        Dim Max_Materialien As Integer
        ' The array holds indices 0 to 10, but only 1 to 7 are filled, so that index i lines up
        ' with Auswahl_Material(i) in the loop below.
        Dim Material(10) As IAECMaterial

        '_______Buttons der Berechenungsart______________________
        Call Berechungsart_Setzen(1, False, False, False, False, False, False)
        '______Materialauswahl,Dicke und Beispielmaterial auswählen_____
        '______Standart
        Max_Materialien = 7

        ' The same count drives both activation calls and the initialisation loop, so changing it
        ' changes all three.
        Call Materialauswahl_aktivieren(Max_Materialien)
        Call Materialdicke_aktivieren(Max_Materialien)

        '_____Augewählte Materialien zuweisen
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        For i = 1 To Max_Materialien
            ' Selector i is initialised with Material(i) for i from 1 to Max_Materialien, so
            ' selector 0 is left untouched here.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        '______Materialdicken zuweisen
        Call Materialdicke_1_setzen(0.010, 0.002, 0.05)
        ' In every call the first value lies between the second and third, for example 0.175
        ' within 0.1 to 0.6.
        Call Materialdicke_2_setzen(0.175, 0.1, 0.6)
        Call Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_4_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_5_setzen(0.015, 0.01, 0.05)
        Call Materialdicke_6_setzen(0.02, 0.01, 0.05)
        Call Materialdicke_7_setzen(0.2, 0.1, 0.3)
        '______Vorschaubild anzeigen
        Call Vorlage_Vorschau(107010)
    End Sub

    Private Sub Detail_107010_Vorschau()
        ' The path is built with backslashes and then rewritten to the platform's directory
        ' separator. Image.FromFile throws if the file does not exist.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_107010.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Reads seven layer thicknesses from the form and computes every corner, label and flag
    ''' coordinate into Punkt, plus the two effective lengths into Wirkungslaenge.
    ''' </summary>
    Private Sub Detail_107010_Abmessungen()
        'Materialdicken zuweisen
        Dim Putz_1 As Double = CSng(Dicke_Material_1.Text)
        Dim Mauerwerk_1 As Double = CSng(Dicke_Material_2.Text)
        Dim Mauerwerk_2 As Double = CSng(Dicke_Material_3.Text)
        Dim Putz_2 As Double = CSng(Dicke_Material_4.Text)
        Dim Gipsplatte As Double = CSng(Dicke_Material_5.Text)
        Dim Luftschicht As Double = CSng(Dicke_Material_6.Text)
        Dim Zarge As Double = CSng(Dicke_Material_7.Text)

        ' These three sizes are fixed and cannot be changed through the form.
        Dim wandstaerke As Double = 0.07
        Dim fugendicke As Double = 0.02
        Dim laufmeter As Double = 0.02
        Dim Abstand_Linke_Wand As Double
        ' The left extent is three times the total wall thickness but at least 1. With the
        ' defaults, 0.010+0.175+0.1+0.015 = 0.3, and 0.3 × 3 = 0.9, so 1 is used; with a first
        ' masonry layer of 0.3 the sum is 0.425 and the extent becomes 1.275.
        If (Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2) * 3 > 1 Then
            Abstand_Linke_Wand = (Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2) * 3
        Else
            Abstand_Linke_Wand = 1
        End If

        '    '  Punktkoordinaten   '
        ' Aufteilung der Fläche in 4 rechteckige Bereiche oben links
        ReDim Punkt(300)
        ' ReDim without Preserve discards all earlier points. Punkt covers indices 0 to 300, and
        ' Wirkungslaenge holds 0 to 2, of which 1 and 2 are used.
        ReDim Wirkungslaenge(2)
        '________Fläche Außen links unten (Putz)
        Punkt(10) = New Vector2(0, 0)
        ' The wall layers run along x from 0 to their total thickness and reach down to y =
        ' -Abstand_Linke_Wand. The Gipsplatte, Luftschicht and Zarge layers stack upward from y =
        ' 0.
        Punkt(11) = New Vector2(0, -Abstand_Linke_Wand)
        Punkt(12) = New Vector2(0 + Putz_1, -Abstand_Linke_Wand)
        Punkt(13) = New Vector2(0 + Putz_1, 0)
        '________Fläche_1 Mauerwerk links unten
        Punkt(20) = New Vector2(0 + Putz_1, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        ' The top of these layer regions stops fugendicke below Gipsplatte + Luftschicht + Zarge.
        ' Points 120 to 123 fill that strip.
        Punkt(21) = New Vector2(0 + Putz_1, 0 - Abstand_Linke_Wand)
        Punkt(22) = New Vector2(0 + Putz_1 + Mauerwerk_1, 0 - Abstand_Linke_Wand)
        Punkt(23) = New Vector2(0 + Putz_1 + Mauerwerk_1, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        '________Fläche_2 Putz links Mitte
        Punkt(30) = New Vector2(0 + Putz_1 + Mauerwerk_1, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        Punkt(31) = New Vector2(0 + Putz_1 + Mauerwerk_1, 0 - Abstand_Linke_Wand)
        Punkt(32) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2, 0 - Abstand_Linke_Wand)
        Punkt(33) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        '________Fläche_3 Putz links oben
        Punkt(40) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        Punkt(41) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2, 0 - Abstand_Linke_Wand)
        Punkt(42) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2, 0 - Abstand_Linke_Wand)
        Punkt(43) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        ' Aufteilung der Fläche in 4 rechteckige Bereiche oben Mitte
        '________Fläche_5 THK Kleber
        Punkt(50) = New Vector2(0 + Putz_1 - laufmeter, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        ' Points 50 to 53 sit laufmeter left of x = Putz_1, and points 60 to 63 a further
        ' wandstaerke to the left, with both spanning y from Gipsplatte + Luftschicht up to the
        ' strip.
        Punkt(51) = New Vector2(0 + Putz_1 - laufmeter, 0 + Gipsplatte + Luftschicht)
        Punkt(52) = New Vector2(0 + Putz_1, 0 + Gipsplatte + Luftschicht)
        Punkt(53) = New Vector2(0 + Putz_1, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        '________Fläche_6 Mauerwerk
        Punkt(60) = New Vector2(0 + Putz_1 - laufmeter - wandstaerke, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        Punkt(61) = New Vector2(0 + Putz_1 - laufmeter - wandstaerke, 0 + Gipsplatte + Luftschicht)
        Punkt(62) = New Vector2(0 + Putz_1 - laufmeter, 0 + Gipsplatte + Luftschicht)
        Punkt(63) = New Vector2(0 + Putz_1 - laufmeter, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        ' Aufteilung der Fläche in 4 rechteckige Bereiche oben rechts
        '________Fläche_8 Putz
        Punkt(70) = New Vector2(0 - Abstand_Linke_Wand + 0.2 + wandstaerke, 0 + Gipsplatte + Luftschicht + Zarge)
        ' From here the regions extend leftwards to x = -Abstand_Linke_Wand. Points 90 to 93 are
        ' 0.2 wide, points 80 to 83 add wandstaerke, and points 70 to 73 reach to Putz_1 -
        ' laufmeter - wandstaerke.
        Punkt(71) = New Vector2(0 - Abstand_Linke_Wand + 0.2 + wandstaerke, 0 + Gipsplatte + Luftschicht)
        Punkt(72) = New Vector2(0 + Putz_1 - laufmeter - wandstaerke, 0 + Gipsplatte + Luftschicht)
        Punkt(73) = New Vector2(0 + Putz_1 - laufmeter - wandstaerke, 0 + Gipsplatte + Luftschicht + Zarge)
        '________Fläche_9 THK Kleber
        Punkt(80) = New Vector2(0 - Abstand_Linke_Wand + 0.2, 0 + Gipsplatte + Luftschicht + Zarge)
        Punkt(81) = New Vector2(0 - Abstand_Linke_Wand + 0.2, 0 + Gipsplatte + Luftschicht)
        Punkt(82) = New Vector2(0 - Abstand_Linke_Wand + 0.2 + wandstaerke, 0 + Gipsplatte + Luftschicht)
        Punkt(83) = New Vector2(0 - Abstand_Linke_Wand + 0.2 + wandstaerke, 0 + Gipsplatte + Luftschicht + Zarge)
        '________Fläche_10 Mauerwerk rechts
        Punkt(90) = New Vector2(0 - Abstand_Linke_Wand, 0 + Gipsplatte + Luftschicht + Zarge)
        Punkt(91) = New Vector2(0 - Abstand_Linke_Wand, 0 + Gipsplatte + Luftschicht)
        Punkt(92) = New Vector2(0 - Abstand_Linke_Wand + 0.2, 0 + Gipsplatte + Luftschicht)
        Punkt(93) = New Vector2(0 - Abstand_Linke_Wand + 0.2, 0 + Gipsplatte + Luftschicht + Zarge)
        ' Aufteilung der Fläche in 4 rechteckige Bereiche unten rechts
        '________Fläche_11 Lattung
        Punkt(100) = New Vector2(0 - Abstand_Linke_Wand, 0 + Gipsplatte + Luftschicht)
        ' Points 100 to 113 form the Luftschicht and Gipsplatte bands, each running from
        ' -Abstand_Linke_Wand to Putz_1.
        Punkt(101) = New Vector2(0 - Abstand_Linke_Wand, 0 + Gipsplatte)
        Punkt(102) = New Vector2(0 + Putz_1, 0 + Gipsplatte)
        Punkt(103) = New Vector2(0 + Putz_1, 0 + Gipsplatte + Luftschicht)
        '________Fläche_12 Leibung
        Punkt(110) = New Vector2(0 - Abstand_Linke_Wand, 0 + Gipsplatte)
        Punkt(111) = New Vector2(0 - Abstand_Linke_Wand, 0)
        Punkt(112) = New Vector2(0 + Putz_1, 0)
        Punkt(113) = New Vector2(0 + Putz_1, 0 + Gipsplatte)
        '________Fläche_13 THK Kleber
        Punkt(120) = New Vector2(0 + Putz_1 - laufmeter - wandstaerke, 0 + Gipsplatte + Luftschicht + Zarge)
        ' This strip is fugendicke high and spans from the left edge of region 60 to the outer
        ' face of the wall.
        Punkt(121) = New Vector2(0 + Putz_1 - laufmeter - wandstaerke, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        Punkt(122) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2, 0 + Gipsplatte + Luftschicht + Zarge - fugendicke)
        Punkt(123) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2, 0 + Gipsplatte + Luftschicht + Zarge)
        '______Punkte für U-Wert-Schnitte
        Punkt(200) = New Vector2(0, -Abstand_Linke_Wand / 2)
        ' The first section crosses the whole wall thickness horizontally at half the left extent.
        ' The second runs vertically at x = -Abstand_Linke_Wand/2 from y = 0 to the top of the
        ' Zarge layer.
        Punkt(201) = New Vector2(0 + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2, -Abstand_Linke_Wand / 2)
        Punkt(202) = New Vector2(-Abstand_Linke_Wand / 2, 0)
        Punkt(203) = New Vector2(-Abstand_Linke_Wand / 2, 0 + Gipsplatte + Luftschicht + Zarge)
        '______Textposition
        Punkt(210) = New Vector2(-Abstand_Linke_Wand / 2, -Abstand_Linke_Wand / 2)
        ' The x value is centred between Punkt(90) and Punkt(43), and the y value lies 0.5 above
        ' Punkt(90), so both points must already be set. With the defaults, x = (-1 + 0.3)/2 =
        ' -0.35 and y = 0.235 + 0.5 = 0.735.
        Punkt(212) = New Vector2((Punkt(90).X + Punkt(43).X) / 2, Punkt(90).Y + 0.5)
        '______Maßketten
        Punkt(220) = New Vector2(Punkt(42).X, Punkt(42).Y)
        ' The dimension-chain ends copy corners computed above, so these lines must stay after
        ' those corners are assigned.
        Punkt(221) = New Vector2(Punkt(123).X, Punkt(123).Y)
        Punkt(222) = New Vector2(Punkt(90).X, Punkt(90).Y)
        Punkt(223) = New Vector2(Punkt(123).X, Punkt(123).Y)
        '______Fahnen
        Punkt(240) = New Vector2(Punkt(10).X + (Putz_1 / 2), -Abstand_Linke_Wand / 2 - 0.1)
        ' Each flag pairs an anchor in the middle of one layer with a label point at x = -0.2. The
        ' pairs step down in 0.08 increments (0.1, 0.18, 0.26, 0.34 below -Abstand_Linke_Wand/2),
        ' so their leader lines do not overlap.
        Punkt(241) = New Vector2(Punkt(10).X - 0.2, -Abstand_Linke_Wand / 2 - 0.1)
        Punkt(242) = New Vector2(Punkt(10).X + Putz_1 + (Mauerwerk_1 / 2), -Abstand_Linke_Wand / 2 - 0.18)
        Punkt(243) = New Vector2(Punkt(10).X - 0.2, -Abstand_Linke_Wand / 2 - 0.18)
        Punkt(244) = New Vector2(Punkt(10).X + Putz_1 + Mauerwerk_1 + (Mauerwerk_2 / 2), -Abstand_Linke_Wand / 2 - 0.26)
        Punkt(245) = New Vector2(Punkt(10).X - 0.2, -Abstand_Linke_Wand / 2 - 0.26)
        Punkt(246) = New Vector2(Punkt(10).X + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + (Putz_2 / 2), -Abstand_Linke_Wand / 2 - 0.34)
        Punkt(247) = New Vector2(Punkt(10).X - 0.2, -Abstand_Linke_Wand / 2 - 0.34)

        ' The second group anchors in the middle of the Gipsplatte, Luftschicht and Zarge layers.
        ' Its label points sit at y = -0.2 and step right by 0.08 from -Abstand_Linke_Wand/2 +
        ' 0.1.
        Punkt(248) = New Vector2(-Abstand_Linke_Wand / 2 + 0.1, 0 + (Gipsplatte / 2))
        Punkt(249) = New Vector2(-Abstand_Linke_Wand / 2 + 0.1, -0.2)
        Punkt(250) = New Vector2(-Abstand_Linke_Wand / 2 + 0.18, 0 + Gipsplatte + (Luftschicht / 2))
        Punkt(251) = New Vector2(-Abstand_Linke_Wand / 2 + 0.18, -0.2)
        Punkt(252) = New Vector2(-Abstand_Linke_Wand / 2 + 0.26, 0 + Gipsplatte + Luftschicht + (Zarge / 2))
        Punkt(253) = New Vector2(-Abstand_Linke_Wand / 2 + 0.26, -0.2)

        ' Each effective length adds the left extent to the height or thickness that its U-value
        ' section crosses. With the defaults, Wirkungslaenge(1) = 1 + 0.015 + 0.02 + 0.2 = 1.235
        ' and Wirkungslaenge(2) = 1 + 0.3 = 1.3.
        Wirkungslaenge(1) = Abstand_Linke_Wand + Gipsplatte + Luftschicht + Zarge
        Wirkungslaenge(2) = Abstand_Linke_Wand + Putz_1 + Mauerwerk_1 + Mauerwerk_2 + Putz_2
    End Sub

End Class
