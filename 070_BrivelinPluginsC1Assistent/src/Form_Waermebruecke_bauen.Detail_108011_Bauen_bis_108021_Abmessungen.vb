' Builds two-dimensional thermal-bridge models for catalogue details in a form. A Setzen method
' configures the material selectors, thickness limits and preview for detail 108021, and a
' Vorschau method loads its preview image. An Abmessungen method turns the entered thicknesses and
' slope into the form-wide Punkt coordinate array and the Wirkungslaenge lengths. The Bauen method
' for detail 108011 reads such points back to create heat areas, boundary conditions, U-value
' sections, dimension chains and labels in a new PsiTherm view. Because Punkt and Wirkungslaenge
' are shared form state, the dimensions method must run before any builder reads them, which
' Detail_108011_Bauen ensures by calling its own one first.
Imports System.Drawing.Imaging
Imports System.Math
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyCore

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Steuerelemente"

#End Region

#Region "Variablen"



#End Region

#Region "Geometrie"

#Region "Details"

#Region "108011: Deckenplatte und Außenwand ohne Dämmung"


    ''' <summary>
    ''' Turns the current form inputs into a finished PsiTherm model in a fixed order: points, then
    ''' areas and boundaries, then calculation settings and annotations, then the view is shown and
    ''' the form closes. All steps after the view is created write into that one view, so an
    ''' exception part way leaves a partly built view and keeps the form open with the error shown.
    ''' </summary>
    Private Sub Detail_108011_Bauen()
        Try
            'Abfragen der Auswahl, ob 2D Berechnung gewählt
            Dim Berechnungsart As Integer
            ' The item data of the selected entry, not its index, chooses the calculation type
            ' below: 0 and 1 give a heat-flux psi calculation with dimension chains, 2 gives a 1D
            ' psi calculation without them, and any other value leaves the view's calculation type
            ' untouched.
            Berechnungsart = Microsoft.VisualBasic.Compatibility.VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt index is read below, because it refills the point array
            ' from the current thickness fields.
            Detail_108011_Abmessungen()

            Dim ActiveView As IView = Application.ActiveView

            ' A Nothing result ends the method quietly: nothing is drawn, no message appears and
            ' the form stays open.
            Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(ActiveView, 20)
            If PsiThermView Is Nothing Then Return

            ' Materials are taken by selector position, and which polygon receives each one is
            ' fixed only by the CreateHeatArea calls below, so reordering selectors changes the
            ' materials in the model.
            Dim Beton As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Holzbalken As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Estrich As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Mauerwerk As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Daemmplatte As IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim Putz As IAECMaterial = Auswahl_Material(0).AecMaterial

            Dim Luft As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Gebaudeinterior As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Gebaudeexterior As IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial


            'Geometrie zeichnen

            'Mauerwerk
            Dim P1 As New Poly2

            P1.AddPoint(Punkt(1))
            P1.AddPoint(Punkt(2))
            P1.AddPoint(Punkt(3))
            P1.AddPoint(Punkt(4))
            P1.AddPoint(Punkt(5))
            P1.AddPoint(Punkt(6))

            ' Areas without a mesh density argument use the library default; later areas pass
            ' Normal, and the three-point and five-point outlines pass Dense.
            PsiThermView.CreateHeatArea(P1, Beton)

            'Estrich
            Dim P2 As New Poly2

            P2.AddPoint(Punkt(10))
            P2.AddPoint(Punkt(11))
            P2.AddPoint(Punkt(12))
            P2.AddPoint(Punkt(13))

            PsiThermView.CreateHeatArea(P2, Daemmung, , eMeshDensity.Normal)

            'Beton
            Dim P3 As New Poly2

            P3.AddPoint(Punkt(30))
            P3.AddPoint(Punkt(31))
            P3.AddPoint(Punkt(32))
            P3.AddPoint(Punkt(33))

            PsiThermView.CreateHeatArea(P3, Holzbalken, , eMeshDensity.Normal)

            ' Passes the four corners of the P3 area to Daemmung_einfuegen in the order 32, 33,
            ' 31, 30; the second call below passes the P5a corners as 61, 60, 62, 63.
            Daemmung_einfuegen(PsiThermView, Punkt(32), Punkt(33), Punkt(31), Punkt(30))

            'Unterputz
            Dim P4 As New Poly2

            P4.AddPoint(Punkt(40))
            P4.AddPoint(Punkt(41))
            P4.AddPoint(Punkt(42))
            P4.AddPoint(Punkt(43))

            PsiThermView.CreateHeatArea(P4, Estrich)

            'Daemmung
            Dim P5 As New Poly2

            P5.AddPoint(Punkt(20))
            P5.AddPoint(Punkt(21))
            P5.AddPoint(Punkt(22))
            P5.AddPoint(Punkt(23))

            PsiThermView.CreateHeatArea(P5, Mauerwerk, , eMeshDensity.Normal)

            Dim P5a As New Poly2

            P5a.AddPoint(Punkt(60))
            P5a.AddPoint(Punkt(61))
            P5a.AddPoint(Punkt(62))
            P5a.AddPoint(Punkt(63))

            PsiThermView.CreateHeatArea(P5a, Daemmplatte, , eMeshDensity.Normal)

            Daemmung_einfuegen(PsiThermView, Punkt(61), Punkt(60), Punkt(62), Punkt(63))

            'Mauerwerk Sturz
            Dim P6 As New Poly2

            P6.AddPoint(Punkt(50))
            P6.AddPoint(Punkt(51))
            P6.AddPoint(Punkt(52))

            PsiThermView.CreateHeatArea(P6, Daemmung, , eMeshDensity.Dense)

            'Außenputz
            Dim P7 As New Poly2

            P7.AddPoint(Punkt(70))
            P7.AddPoint(Punkt(71))
            P7.AddPoint(Punkt(72))
            P7.AddPoint(Punkt(73))
            P7.AddPoint(Punkt(74))

            PsiThermView.CreateHeatArea(P7, Luft, , eMeshDensity.Dense)

            'Randbedingungen
            Dim PR1 As New Poly2

            PR1.AddPoint(Punkt(42))
            PR1.AddPoint(Punkt(43))

            ' Boundaries are two-point polylines on area edges; both outside lines share Punkt(43)
            ' and both inside lines share Punkt(1), so each pair meets at a corner. Each call
            ' takes colour, label and separate Psi and f values from the matching RB_ settings.
            PsiThermView.CreateHeatBoundary(BoundaryType.outside, PR1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim PR2 As New Poly2

            PR2.AddPoint(Punkt(62))
            PR2.AddPoint(Punkt(43))

            PsiThermView.CreateHeatBoundary(BoundaryType.outside, PR2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim PR3 As New Poly2

            PR3.AddPoint(Punkt(1))
            PR3.AddPoint(Punkt(6))

            PsiThermView.CreateHeatBoundary(BoundaryType.inside, PR3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim PR4 As New Poly2

            PR4.AddPoint(Punkt(2))
            PR4.AddPoint(Punkt(1))

            PsiThermView.CreateHeatBoundary(BoundaryType.inside, PR4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Each U-value section spans two reference points and carries the effective length
            ' computed by the dimensions method: U1 uses Wirkungslaenge(1), U2 uses
            ' Wirkungslaenge(2).
            PsiThermView.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            PsiThermView.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            'Berechnungsart
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                PsiThermView.CalculationType = eCalculationType.PsiHeatFlux
            ElseIf Berechnungsart = 2 Then
                PsiThermView.CalculationType = eCalculationType.Psi1D
            End If

            ' Dimension chains are added only for the heat-flux variants; their offsets of 0.3 and
            ' -0.3 have opposite signs.
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                Masskette_einfuegen(PsiThermView, Punkt(220), Punkt(221), 0.3, "AAW")
                Masskette_einfuegen(PsiThermView, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            'Beschriftung
            Text_einfuegen(PsiThermView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Left)

            Text_einfuegen(PsiThermView, Punkt(212), My.Resources.Name_Auswahl_108_011, HAlignment.Left)

            ' Numbered leader flags appear only when labelling is switched on; flags 1 to 4 pass
            ' OW, flags 5 and 6 pass NS.
            If Beschriftung = True Then
                Fahne_einfuegen(PsiThermView, Punkt(240), Punkt(241), "1", "OW")
                Fahne_einfuegen(PsiThermView, Punkt(242), Punkt(243), "2", "OW")
                Fahne_einfuegen(PsiThermView, Punkt(244), Punkt(245), "3", "OW")
                Fahne_einfuegen(PsiThermView, Punkt(246), Punkt(247), "4", "OW")
                Fahne_einfuegen(PsiThermView, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(PsiThermView, Punkt(250), Punkt(251), "6", "NS")
            End If


            PsiThermView.ZoomAll()
            ' Hands the new view's parent window to the MDI activation handler before this form
            ' closes.
            Application.OnMdiChildActivate(PsiThermView.ParentView)

            Me.Close()

        Catch ex As Exception

            ' Message and stack trace are shown together and the exception is swallowed, so the
            ' caller never sees the failure and the form remains open.
            MsgBox(ex.Message & " / " & ex.StackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 108021: heat-flux psi calculation with only the first of six
    ''' flags set, nine material selectors with thickness fields, database defaults per slot,
    ''' thickness values per field, then the preview.
    ''' </summary>
    Private Sub Detail_108021_Setzen()

        Dim Anzahl_Auswahlfelder As Integer
        ' Indexed to match the selector numbers 1 to 9; elements 0 and 10 stay Nothing and are
        ' never passed on.
        Dim Auswahl_Materialien(10) As IAECMaterial

        Call Berechungsart_Setzen(eCalculationType.PsiHeatFlux, True, False, False, False, False, False)

        'Materialien einstellen:

        Anzahl_Auswahlfelder = 9

        Call Materialauswahl_aktivieren(Anzahl_Auswahlfelder)

        Call Materialdicke_aktivieren(Anzahl_Auswahlfelder)

        ' Slots 2 and 6 are both looked up with Material_Daemmung, so those two selectors start
        ' with the same material.
        Auswahl_Materialien(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Auswahl_Materialien(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Auswahl_Materialien(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Auswahl_Materialien(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Auswahl_Materialien(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Auswahl_Materialien(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Auswahl_Materialien(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_3)
        Auswahl_Materialien(8) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Auswahl_Materialien(9) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        For i = 1 To Anzahl_Auswahlfelder
            Auswahl_Material(i).InitMaterialSelector(Auswahl_Materialien(i))
        Next i

        ' Each call passes three thickness values where the first always lies between the other
        ' two, e.g. 0.175 between 0.15 and 0.6 for field 5.
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_5_setzen(0.175, 0.15, 0.6)
        Call Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_7_setzen(0.115, 0.08, 0.15)
        Call Materialdicke_8_setzen(0.2, 0.15, 0.3)
        Call Materialdicke_9_setzen(0.1, 0.05, 0.3)

        Call Vorlage_Vorschau(108021)

    End Sub
    Private Sub Detail_108021_Vorschau()

        ' Builds the path with backslashes and swaps them for the platform separator;
        ' Image.FromFile throws if the file is missing and keeps the file locked while the image
        ' is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_108021.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub


    ''' <summary>
    ''' Converts the nine thickness fields and the slope into the form-wide Punkt and Wirkungslaenge
    ''' arrays. The origin lies on the upper surface; layers 1 to 3 stack downward in y, layers 4 to
    ''' 7 step outward in negative x, and the sloped upper part is chained from Punkt(62) and
    ''' Punkt(80) by angle and length.
    ''' </summary>
    Private Sub Detail_108021_Abmessungen()
        Dim Dicke_1 As Double
        Dim Dicke_2 As Double
        Dim Dicke_3 As Double
        Dim Dicke_4 As Double
        Dim Dicke_5 As Double
        Dim Dicke_6 As Double
        Dim Dicke_7 As Double
        Dim Dicke_8 As Double
        Dim Dicke_9 As Double

        Dim Dicke_Unterputz As Double

        Dim Neigung As Double

        Dim Laenge As Double

        'Einlesen der Dicken

        'Mauerwerk Sturz

        Dicke_1 = CSng(Dicke_Material_1.Text)
        ' CSng parses with the current culture and throws on empty or non-numeric text; each value
        ' is rounded to Single precision before being widened to Double.
        Dicke_2 = CSng(Dicke_Material_2.Text)
        Dicke_3 = CSng(Dicke_Material_3.Text)
        Dicke_4 = CSng(Dicke_Material_4.Text)
        Dicke_5 = CSng(Dicke_Material_5.Text)
        Dicke_6 = CSng(Dicke_Material_6.Text)
        Dicke_7 = CSng(Dicke_Material_7.Text)
        Dicke_8 = CSng(Dicke_Material_8.Text)
        Dicke_9 = CSng(Dicke_Material_9.Text)

        ' Fixed height of 0.5, independent of any input, added above the layer stack for the upper
        ' wall-end points such as 22, 62, 80 and 182.
        Dicke_Unterputz = 0.5

        ' The slope is passed as the angle argument to Punkt_Polar and Punkt_XWert_Winkel, with
        ' 90, 180 and 270 added to it for the other directions.
        Neigung = CSng(Wert_Neigung.Text)

        ' Section length is three times the wall build-up, but at least 1. With thicknesses 0.01,
        ' 0.175, 0.1 and 0.115 (the first values set in Detail_108021_Setzen) the sum is 0.4,
        ' three times that is 1.2, so Laenge = 1.2; a build-up of 1/3 or less gives 1.
        If (Dicke_4 + Dicke_5 + Dicke_6 + Dicke_7) * 3 > 1 Then
            Laenge = (Dicke_4 + Dicke_5 + Dicke_6 + Dicke_7) * 3
        Else
            Laenge = 1
        End If

        ' ReDim without Preserve discards every previous point, so each index a builder reads must
        ' be assigned again below.
        ReDim Punkt(300)

        ' Holds indices 0 to 2; only 1 and 2 are filled, at the end of this method.
        ReDim Wirkungslaenge(2)

        'Punkte festlegen

        'Nullpunkt untere AR-Oberfläche + Putz
        Punkt(1) = New Vector2(0, 0)
        ' With Dicke_1 = Dicke_2 = 0.05 this is (0, -0.1), the bottom of the second layer below
        ' the origin.
        Punkt(2) = New Vector2(0, 0 - Dicke_1 - Dicke_2)
        Punkt(3) = New Vector2(Laenge, 0)
        Punkt(4) = New Vector2(Laenge, 0 - Dicke_1 - Dicke_2)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Dicke_1)
        Punkt(7) = New Vector2(0.02, 0 - Dicke_1 - Dicke_2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Dicke_1 - Dicke_2)
        Punkt(9) = New Vector2(Laenge, 0 - Dicke_1)
        Punkt(10) = New Vector2(Laenge, 0 - Dicke_1 - Dicke_2 / 2)

        'Punkte Dämmung
        'Rechts unten
        Punkt(20) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2)
        ' x = -Dicke_4 and -Dicke_4-Dicke_5 bound layer 5; adding the 0.5 gives the upper corners,
        ' e.g. Punkt(22) = (-0.185, 0.4) with the values 0.01, 0.175, 0.05 and 0.05.
        Punkt(21) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2)
        Punkt(22) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        Punkt(23) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        'Links unten
        Punkt(60) = New Vector2(0, 0 - Dicke_1 - Dicke_2)
        Punkt(61) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2)
        Punkt(62) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        ' The sloped points are chained: 63 is Laenge from 62 at the slope angle, 64 is Dicke_4
        ' from 63 at slope+270, and 65 comes from 64 with the x distance back to Punkt(60), so
        ' changing one shifts all that follow.
        Punkt(63) = New Vector2(Punkt_Polar(Neigung, Laenge, Punkt(62)))
        Punkt(64) = New Vector2(Punkt_Polar(Neigung + 270, Dicke_4, Punkt(63)))
        Punkt(65) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(64).x - Punkt(60).x, Punkt(64)))
        'Rechts oben
        Punkt(80) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        Punkt(81) = New Vector2(Punkt_Polar(Neigung, Laenge, Punkt(80)))
        Punkt(82) = New Vector2(Punkt_Polar(Neigung + 90, Dicke_8, Punkt(81)))
        ' Points 81 to 83 trace a band of thickness Dicke_8 along the slope from Punkt(80); they
        ' must be computed before Punkt(72), which reads Punkt(82).
        Punkt(83) = New Vector2(Punkt_Polar(Neigung + 180, Laenge, Punkt(82)))
        'Links oben
        Punkt(70) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        Punkt(71) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        Punkt(72) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(82).x - Punkt(71).x, Punkt(82)))
        Punkt(73) = Punkt(83)
        'Ausbuchtung
        Punkt(90) = Punkt(72)
        Punkt(91) = Punkt(82)
        Punkt(92) = New Vector2(Punkt_Polar(Neigung + 90, Dicke_9, Punkt(91)))
        ' The Ausbuchtung band adds Dicke_9 on top of the Dicke_8 band; Punkt(93) is found by the
        ' x distance back to Punkt(72) and is reused later as Punkt(142).
        Punkt(93) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Punkt(92).x - Punkt(72).x, Punkt(92)))


        'Punkte Mauerwerk
        Punkt(100) = New Vector2(0 + Laenge, 0 - Dicke_1 - Dicke_2)
        Punkt(101) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2)
        Punkt(102) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(103) = New Vector2(0 + Laenge, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        'Punkte Mauerwerk Deckenabschluss
        Punkt(130) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2)
        ' The outer layers 6 and 7 reach from x = -Dicke_4-Dicke_5 out to
        ' -Dicke_4-Dicke_5-Dicke_6-Dicke_7, between the bottoms of layers 2 and 3.
        Punkt(131) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2)
        Punkt(132) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(133) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        'Punkte Estrich mit Punkten für Mauerwerk unten
        Punkt(140) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        ' The lower points lie Laenge below the bottom of layer 3, so the lower wall section has
        ' the same length as the horizontal extent to Punkt(3).
        Punkt(141) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(142) = Punkt(93)
        ' Punkt(143) depends on Punkt(142), which equals Punkt(93), so this block must follow the
        ' Ausbuchtung block.
        Punkt(143) = New Vector2(Punkt_XWert_Winkel(Neigung + 180, Dicke_6, Punkt(142)))

        'Punkte Mauerwerk Außensturz
        Punkt(180) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(181) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(182) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)
        Punkt(183) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2 + Dicke_Unterputz)

        'Punkte Jalousiegarage
        Punkt(150) = New Vector2(0, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        ' The lower strips run from the bottom of layer 3 down by Laenge: x from 0 to -Dicke_4
        ' here, then -Dicke_4 to -Dicke_4-Dicke_5, then the outer Dicke_7 strip.
        Punkt(151) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(152) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(153) = New Vector2(0, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        Punkt(160) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(161) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(162) = New Vector2(0 - Dicke_4 - Dicke_5, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(163) = New Vector2(0 - Dicke_4, 0 - Dicke_1 - Dicke_2 - Dicke_3)

        Punkt(170) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(171) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge)
        Punkt(172) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2 - Dicke_3)
        Punkt(173) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6, 0 - Dicke_1 - Dicke_2 - Dicke_3)


        'Abstandspunkte für U-Wert Berechnung
        Punkt(200) = New Vector2(0, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge / 2)
        ' Both reference points sit halfway down the lower wall at y =
        ' -Dicke_1-Dicke_2-Dicke_3-Laenge/2, which is -0.9 with thicknesses 0.05, 0.05, 0.2 and
        ' Laenge 1.2; 202 and 203 lie Laenge/2 from Punkt(64) and Punkt(92) at slope+180.
        Punkt(201) = New Vector2(0 - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge / 2)
        Punkt(202) = New Vector2(Punkt_Polar(Neigung + 180, Laenge / 2, Punkt(64)))
        Punkt(203) = New Vector2(Punkt_Polar(Neigung + 180, Laenge / 2, Punkt(92)))

        'Punkte Positionstext
        Punkt(210) = New Vector2(Laenge / 2, 0.4)
        Punkt(211) = New Vector2(Laenge / 2, 0 - Dicke_1 - Dicke_2 - Dicke_3 - Laenge / 2)

        ' The title point is centred in x between Punkt(171) and the far end Punkt(3), and lies
        ' 0.3 above Punkt(91).
        Punkt(212) = New Vector2(((Punkt(171).x + Punkt(3).x) / 2), Punkt(91).y + 0.3)

        'Punkte Wirkungslänge 
        Punkt(220) = New Vector2(Punkt(180).x, Punkt(180).y)
        ' Punkt(221) keeps the x of Punkt(183), which equals that of Punkt(180), but takes the y
        ' of Punkt(143), so the first chain runs vertically along the outer face.
        Punkt(221) = New Vector2(Punkt(183).x, Punkt(143).y)
        Punkt(222) = New Vector2(Punkt(143).x, Punkt(143).y)
        Punkt(223) = New Vector2(Punkt(92).x, Punkt(92).y)

        'Punkte Beschriftungsfahnen

        Punkt(240) = New Vector2(Laenge / 2 + 0.1, Punkt(3).y - Dicke_1 / 2)
        Punkt(241) = New Vector2(Laenge / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Laenge / 2 + 0.18, Punkt(3).y - Dicke_1 - Dicke_2 / 2)
        Punkt(243) = New Vector2(Laenge / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Laenge / 2 + 0.26, Punkt(3).y - Dicke_1 - Dicke_2 - Dicke_3 / 2)
        Punkt(245) = New Vector2(Laenge / 2 + 0.26, Punkt(3).y + 0.2)

        ' The wall flag anchors sit mid-layer for layers 4 to 7, at heights stepping by 0.08 from
        ' 0.11 to 0.35, and each leader ends 0.125 to the right of the origin.
        Punkt(246) = New Vector2(Punkt(1).x - Dicke_4 / 2, 0.11)
        Punkt(247) = New Vector2(Punkt(1).x + 0.125, 0.11)
        Punkt(248) = New Vector2(Punkt(1).x - Dicke_4 - Dicke_5 / 2, 0.19)
        Punkt(249) = New Vector2(Punkt(1).x + 0.125, 0.19)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke_4 - Dicke_5 - Dicke_6 / 2, 0.27)
        Punkt(251) = New Vector2(Punkt(1).x + 0.125, 0.27)
        Punkt(252) = New Vector2(Punkt(1).x - Dicke_4 - Dicke_5 - Dicke_6 - Dicke_7 / 2, 0.35000000000000003)
        Punkt(253) = New Vector2(Punkt(1).x + 0.125, 0.35000000000000003)


        ' Effective lengths are straight-line distances: the first runs vertically from the bottom
        ' of the lower wall up to the height of Punkt(143), the second from Punkt(143) to
        ' Punkt(92).
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))


    End Sub

#End Region

#End Region

#End Region


End Class
