' Builds thermal-bridge models in a PsiTherm view from the wizard form's inputs, with one region
' per detail number. A Setzen routine prepares the form: calculation-type options, five material
' selectors with default materials, thickness defaults, and a request for the preview through
' Vorlage_Vorschau. An Abmessungen routine turns the entered thicknesses and slope into the
' class-level punkt and Wirkungslaenge arrays. A Bauen routine calls its Abmessungen first, then
' reads those arrays by index to create heat areas, boundaries, U-value sections, dimension
' chains, texts and optional flags before closing the form. The indices a Bauen reads must
' therefore match what its Abmessungen writes. Each layer reuses vertices of the layer below, so
' neighbouring areas share edges exactly.
Imports Torvolio.CyCore
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Torvolio.CyGUI.Drawing
Imports Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits Form

#Region " Fensterbank 116014 "

    ''' <summary>
    ''' Reads the chosen calculation type, rebuilds the geometry, then draws every layer, boundary
    ''' and annotation into a new PsiTherm view. Any exception, including one from the geometry
    ''' step, ends in the message box and leaves the form open.
    ''' </summary>
    Private Sub Detail_116014_Bauen()
        Try
            ' Only the values 0, 1 and 2 are handled by the Select Case further down. Any other
            ' value keeps the view's default calculation type and adds no dimension chains.
            Dim Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' Must run before any punkt or Wirkungslaenge lookup below, because every polygon
            ' reads those arrays by index. It sits inside the Try, so its failures also reach the
            ' message box.
            Detail_116014_Abmessungen()

            'Wärmebrückendetail erstellen
            Dim view As IView = Application.ActiveView
            ' If no view is created, the routine returns silently and the form stays open.
            Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
            If PsiThermView Is Nothing Then Exit Sub

            'Materialien aktuallisieren
            Dim Material_1 = Auswahl_Material(1).AecMaterial
            Dim Material_2 = Auswahl_Material(2).AecMaterial
            Dim Material_3 = Auswahl_Material(3).AecMaterial
            Dim Material_4 = Auswahl_Material(4).AecMaterial
            Dim Material_5 = Auswahl_Material(5).AecMaterial
            Dim Material_6 = Auswahl_Material(6).AecMaterial
            Dim Material_7 = Auswahl_Material(7).AecMaterial
            Dim Material_8 = Auswahl_Material(0).AecMaterial

            ' The Rand materials come from the hidden selectors 0, 2 and 3. They are used only for
            ' the coarse-meshed edge strips below.
            Dim Rand_1 = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Rand_2 = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Rand_3 = Auswahl_Material_unsichtbar(3).AecMaterial

            ' Each heat area is a closed polygon taken from one block of point indices (0–5,
            ' 10–13, 30–33, and so on). The AddPoint order must walk the outline.
            Dim PolyMauerwerk As New Poly2
            PolyMauerwerk.AddPoint(punkt(0))
            PolyMauerwerk.AddPoint(punkt(1))
            PolyMauerwerk.AddPoint(punkt(2))
            PolyMauerwerk.AddPoint(punkt(3))
            PolyMauerwerk.AddPoint(punkt(4))
            PolyMauerwerk.AddPoint(punkt(5))
            PsiThermView.CreateHeatArea(PolyMauerwerk, Material_1, False, eMeshDensity.Normal, False)

            Dim PolyPutz As New Poly2
            PolyPutz.AddPoint(punkt(10))
            PolyPutz.AddPoint(punkt(11))
            PolyPutz.AddPoint(punkt(12))
            PolyPutz.AddPoint(punkt(13))
            PsiThermView.CreateHeatArea(PolyPutz, Material_2, False, eMeshDensity.Fine, False)

            Dim PolyMauerwerk_2 As New Poly2
            PolyMauerwerk_2.AddPoint(punkt(30))
            PolyMauerwerk_2.AddPoint(punkt(31))
            PolyMauerwerk_2.AddPoint(punkt(32))
            PolyMauerwerk_2.AddPoint(punkt(33))
            PsiThermView.CreateHeatArea(PolyMauerwerk_2, Material_3, False, eMeshDensity.Normal, False)

            Dim Polydaemmung As New Poly2
            Polydaemmung.AddPoint(punkt(50))
            Polydaemmung.AddPoint(punkt(51))
            Polydaemmung.AddPoint(punkt(52))
            Polydaemmung.AddPoint(punkt(53))
            PsiThermView.CreateHeatArea(Polydaemmung, Material_6, False, eMeshDensity.Fine, False)

            Dim Polyputz_1 As New Poly2
            Polyputz_1.AddPoint(punkt(60))
            Polyputz_1.AddPoint(punkt(61))
            Polyputz_1.AddPoint(punkt(62))
            Polyputz_1.AddPoint(punkt(63))
            PsiThermView.CreateHeatArea(Polyputz_1, Rand_1, False, eMeshDensity.Coarse, False)

            Dim Polyputz_Dicht As New Poly2
            Polyputz_Dicht.AddPoint(punkt(110))
            Polyputz_Dicht.AddPoint(punkt(111))
            Polyputz_Dicht.AddPoint(punkt(112))
            Polyputz_Dicht.AddPoint(punkt(113))
            PsiThermView.CreateHeatArea(Polyputz_Dicht, Rand_3, False, eMeshDensity.Coarse, False)
            ' Daemmung_einfuegen gets three corners of the area just created. The same step
            ' follows the 70s, 80s and 150s areas, each with its own corner order.
            Daemmung_einfuegen(PsiThermView, punkt(110), punkt(113), punkt(111))

            Dim Polyputz_1_2 As New Poly2
            Polyputz_1_2.AddPoint(punkt(120))
            Polyputz_1_2.AddPoint(punkt(121))
            Polyputz_1_2.AddPoint(punkt(122))
            Polyputz_1_2.AddPoint(punkt(123))
            PsiThermView.CreateHeatArea(Polyputz_1_2, Material_2, False, eMeshDensity.Coarse, False)

            Dim Polyputz_2 As New Poly2
            Polyputz_2.AddPoint(punkt(70))
            Polyputz_2.AddPoint(punkt(71))
            Polyputz_2.AddPoint(punkt(72))
            Polyputz_2.AddPoint(punkt(73))
            PsiThermView.CreateHeatArea(Polyputz_2, Material_7, False, eMeshDensity.Fine, False)
            Daemmung_einfuegen(PsiThermView, punkt(71), punkt(70), punkt(72))

            Dim Polyputz_3 As New Poly2
            Polyputz_3.AddPoint(punkt(80))
            Polyputz_3.AddPoint(punkt(81))
            Polyputz_3.AddPoint(punkt(82))
            Polyputz_3.AddPoint(punkt(83))
            PsiThermView.CreateHeatArea(Polyputz_3, Material_7, False, eMeshDensity.Fine, False)
            Daemmung_einfuegen(PsiThermView, punkt(81), punkt(80), punkt(82))

            Dim Rand_Polyputz_1 As New Poly2
            Rand_Polyputz_1.AddPoint(punkt(90))
            Rand_Polyputz_1.AddPoint(punkt(91))
            Rand_Polyputz_1.AddPoint(punkt(92))
            Rand_Polyputz_1.AddPoint(punkt(93))
            PsiThermView.CreateHeatArea(Rand_Polyputz_1, Rand_2, False, eMeshDensity.Coarse, False)

            Dim Rand_Polyputz_3 As New Poly2
            Rand_Polyputz_3.AddPoint(punkt(100))
            Rand_Polyputz_3.AddPoint(punkt(101))
            Rand_Polyputz_3.AddPoint(punkt(102))
            Rand_Polyputz_3.AddPoint(punkt(103))
            PsiThermView.CreateHeatArea(Rand_Polyputz_3, Rand_2, False, eMeshDensity.Coarse, False)

            Dim Dachdaemmung As New Poly2
            Dachdaemmung.AddPoint(punkt(150))
            Dachdaemmung.AddPoint(punkt(151))
            Dachdaemmung.AddPoint(punkt(152))
            Dachdaemmung.AddPoint(punkt(153))
            PsiThermView.CreateHeatArea(Dachdaemmung, Material_5, False, eMeshDensity.Fine, False)
            Daemmung_einfuegen(PsiThermView, punkt(151), punkt(150), punkt(152))

            Dim Mauerwerk As New Poly2
            Mauerwerk.AddPoint(punkt(160))
            Mauerwerk.AddPoint(punkt(161))
            Mauerwerk.AddPoint(punkt(162))
            Mauerwerk.AddPoint(punkt(163))
            PsiThermView.CreateHeatArea(Mauerwerk, Material_4, False, eMeshDensity.Normal, False)

            ' The two outside segments run 32 to 31 and 31 to 73. They meet at punkt(31), so the
            ' exterior line is continuous while each part gets its own RB_Aussen settings.
            Dim Grenze_4 As New Poly2
            Grenze_4.AddPoint(punkt(32))
            Grenze_4.AddPoint(punkt(31))
            PsiThermView.CreateHeatBoundary(BoundaryType.outside, Grenze_4,
                                            RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Grenze_5 As New Poly2
            Grenze_5.AddPoint(punkt(31))
            Grenze_5.AddPoint(punkt(73))
            PsiThermView.CreateHeatBoundary(BoundaryType.outside, Grenze_5,
                                            RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            ' Both inside segments start at punkt(160): one runs to 161 and the other to punkt(5),
            ' with the RB_Innen_1 and RB_Innen_2 settings.
            Dim Grenze_1 As New Poly2
            Grenze_1.AddPoint(punkt(160))
            Grenze_1.AddPoint(punkt(161))
            PsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_1,
                                            RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Grenze_2 As New Poly2
            Grenze_2.AddPoint(punkt(160))
            Grenze_2.AddPoint(punkt(5))
            PsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_2,
                                            RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Two U-value sections, each with its own Wirkungslaenge entry from the geometry step.
            PsiThermView.CreateUValueSection(punkt(200), punkt(201), "U1", Wirkungslaenge(1), 1)
            PsiThermView.CreateUValueSection(punkt(202), punkt(203), "U2", Wirkungslaenge(2), 1)

            'Nullernie angepasst
            Select Case Berechnungsart
                ' Cases 0 and 1 both give a normal calculation with two dimension chains offset by
                ' -0.3 and labelled AAW and AD. Case 2 switches to the balcony type and adds no
                ' chains.
                Case 0, 1
                    PsiThermView.CalculationType = eCalculationType.Normal
                    Masskette_einfuegen(PsiThermView, punkt(220), punkt(221), -0.3, "AAW")
                    Masskette_einfuegen(PsiThermView, punkt(222), punkt(223), -0.3, "AD")
                Case 2
                    PsiThermView.CalculationType = eCalculationType.Balcony
            End Select

            ' punkt(210) holds the heated-side text and punkt(212) the detail name.
            Text_einfuegen(PsiThermView, punkt(210), My.Resources.Text_Beheizt, HAlignment.Left)
            Text_einfuegen(PsiThermView, punkt(212), My.Resources.Name_Auswahl_116_014, HAlignment.Left)

            ' Flags 1 to 7 are added only when Beschriftung is set. Flags 1–3 pass "WO" and flags
            ' 4–7 pass "NS".
            Dim Beschriftungsarray As Boolean = Beschriftung
            If Beschriftungsarray = True Then
                Fahne_einfuegen(PsiThermView, punkt(240), punkt(241), "1", "WO")
                Fahne_einfuegen(PsiThermView, punkt(242), punkt(243), "2", "WO")
                Fahne_einfuegen(PsiThermView, punkt(244), punkt(245), "3", "WO")
                Fahne_einfuegen(PsiThermView, punkt(246), punkt(247), "4", "NS")
                Fahne_einfuegen(PsiThermView, punkt(248), punkt(249), "5", "NS")
                Fahne_einfuegen(PsiThermView, punkt(250), punkt(251), "6", "NS")
                Fahne_einfuegen(PsiThermView, punkt(252), punkt(253), "7", "NS")
            End If

            ' Zooming, activating the parent view and closing the form happen only when nothing
            ' above has thrown.
            PsiThermView.ZoomAll()
            Application.OnMdiChildActivate(PsiThermView.ParentView)
            Me.Close()
        Catch ex As Exception
            ' The message shows the exception text followed by its stack trace.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region " Türsturz 116015 "

    ''' <summary>
    ''' Prepares the form for detail 116015: sets the calculation-type options, enables five
    ''' material selectors with paired thickness inputs, loads the defaults and requests the
    ''' preview.
    ''' </summary>
    Private Sub Detail_116015_Setzen()

        ' Indexed 1 to 5 to line up with Auswahl_Material. Slot 0 and slots 6 to 10 stay Nothing.
        Dim Materialauswahl_Farbe(10) As IAECMaterial
        Dim Anzahl_Material As Integer

        'Berechnungsart setzen
        Berechungsart_Setzen(1, True, False, False, False, False, False)  'Normal, Balkon, Erker, Dach, Keller, Attika

        'Materialauswahl aktivieren
        Anzahl_Material = 5
        ' Both enabling calls get the same count, which keeps the selectors and thickness fields
        ' paired.
        Materialauswahl_aktivieren(Anzahl_Material)

        'Materialdicke aktivieren
        Materialdicke_aktivieren(Anzahl_Material)

        'Materialien setzen
        Materialauswahl_Farbe(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Materials 1 and 3 share Material_Putz. Slots 1 to 5 follow the order in which
        ' Detail_116015_Abmessungen stacks thicknesses 1 to 5 from the inner edge outward.
        Materialauswahl_Farbe(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        Materialauswahl_Farbe(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Materialauswahl_Farbe(4) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Materialauswahl_Farbe(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)

        ' Starts at 1, so Auswahl_Material(0) is not initialised here.
        For Anzahl As Integer = 1 To Anzahl_Material
            Auswahl_Material(Anzahl).InitMaterialSelector(Materialauswahl_Farbe(Anzahl))
        Next

        'Materialdicken setzen
        Materialdicke_1_setzen(0.01, 0.002, 0.05) 'Putz
        ' In every call the first value lies between the second and third, for example 0.1 between
        ' 0.05 and 0.3 for layer 2.
        Materialdicke_2_setzen(0.1, 0.05, 0.3)  'Fassade
        Materialdicke_3_setzen(0.01, 0.002, 0.05) 'Putz
        Materialdicke_4_setzen(0.2, 0.15, 0.3)  'Dach
        Materialdicke_5_setzen(0.1, 0.05, 0.3)  'Fassade

        'Vorschaubild aktuallisieren
        Vorlage_Vorschau(116015)

    End Sub

    ''' <summary>
    ''' Loads the preview from the PlugIns\C1Assistent folder under the application directory.
    ''' Backslashes are swapped for the platform separator. Image.FromFile throws if the file is
    ''' absent, and nothing here catches it.
    ''' </summary>
    Private Sub Detail_116015_Vorschau()

        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_116015.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Converts the five thickness fields and the slope into punkt for 116015: a five-layer chevron
    ''' band, mirror-symmetric about x = 0, in which each layer is built on the top edge of the one
    ''' below.
    ''' </summary>
    Private Sub Detail_116015_Abmessungen()

        'Materialdicke laden
        Dim Materialdicke_1 As Double = CSng(Dicke_Material_1.Text)
        ' CSng parses with the current culture and throws on non-numeric text. The Single result
        ' is widened to Double, so the values carry Single precision.
        Dim Materialdicke_2 As Double = CSng(Dicke_Material_2.Text)
        Dim Materialdicke_3 As Double = CSng(Dicke_Material_3.Text)
        Dim Materialdicke_4 As Double = CSng(Dicke_Material_4.Text)
        Dim Materialdicke_5 As Double = CSng(Dicke_Material_5.Text)
        ' Wert_Neig is the base angle of every polar step below: adding 180 lays out the inner
        ' edge from punkt(0), and adding 90 steps across a layer by its thickness.
        Dim Wert_Neig As Double = CSng(Wert_Neigung.Text)

        'Breite festlegen
        Dim Breite As Double
        ' The width is three times the total build-up, but never less than 1. With the defaults,
        ' 0.01+0.1+0.01+0.2+0.1 = 0.42 and 0.42·3 = 1.26, so 1.26 is used. A total of 0.3 would
        ' give 0.9 and fall back to 1.
        If ((Materialdicke_1 + Materialdicke_2 + Materialdicke_3 + Materialdicke_4 + Materialdicke_5) * 3) > 1 Then
            Breite = (Materialdicke_1 + Materialdicke_2 + Materialdicke_3 + Materialdicke_4 + Materialdicke_5) * 3
        Else
            Breite = 1
        End If

        'Punkte generieren
        ReDim punkt(300)    'ReDimensionierung des Vektors
        ' ReDim without Preserve discards the points and lengths of a previously built detail.
        ' Only Wirkungslaenge(1) is set below, so entries 0 and 2 stay at their default.
        ReDim Wirkungslaenge(2)    'ReDimensionierung des Array für die Wirkungslänge

        'Punkt Außen links
        punkt(0) = New Vector2(0, 0)

        'Punkt Innen links (waagerecht)
        punkt(5) = New Vector2(Punkt_Polar(Wert_Neig + 180, Breite, punkt(0)))

        'Punkt Fensterbank links (waagerecht)
        punkt(4) = New Vector2(Punkt_Polar(Wert_Neig + 90, Materialdicke_1, punkt(5)))

        'Punkt Rand-Mauerwerk links (senkrecht)
        punkt(3) = New Vector2(Punkt_XWert_Winkel(Wert_Neig, punkt(0).x - punkt(4).x, punkt(4)))

        'Punkt Außen rechts (Spiegelung von Punkt 5)
        punkt(1) = New Vector2(punkt(5).x * -1, punkt(5).y)

        'Punkt Fensterbank rechts (Spiegelung von Punkt 4)
        punkt(2) = New Vector2(punkt(4).x * -1, punkt(4).y)

        'Punkt Rand-Mauerwerk links (senkrecht)
        punkt(50) = punkt(3)

        'Punkt Putz-Mauerwerk links (waagerecht)
        punkt(55) = punkt(4)

        'Punkt Putz-Mauerwerk oben links (senkrecht)
        punkt(54) = New Vector2(Punkt_Polar(Wert_Neig + 90, Materialdicke_2, punkt(55)))

        'Punkt Putz-Mauerwerk links oben (waagerecht)
        punkt(53) = New Vector2(Punkt_XWert_Winkel(Wert_Neig, punkt(50).x - punkt(54).x, punkt(54)))

        'Punkt Rand rechts
        punkt(51) = punkt(2)

        'Punkt Rand (Spiegelung von Punkt 54)
        punkt(52) = New Vector2(punkt(54).x * -1, punkt(54).y)

        'Punkt Heizung links unten
        punkt(60) = punkt(53)

        'Punkt Putz-Dach links (senkrecht)
        punkt(65) = punkt(54)

        'Punkt Punkt Putz-Dach links (senkrecht)
        punkt(64) = New Vector2(Punkt_Polar(Wert_Neig + 90, Materialdicke_3, punkt(65)))

        'Punkt Putz-Dach links oben (waagerecht)
        punkt(63) = New Vector2(Punkt_XWert_Winkel(Wert_Neig, punkt(60).x - punkt(64).x, punkt(64)))

        'Punkt Heizung rechts
        punkt(61) = punkt(52)

        'Punkt Putz-Dach rechts (Spiegelung von 64)
        punkt(62) = New Vector2(punkt(64).x * -1, punkt(64).y)

        'Punkt Dachdämmung links unten
        punkt(20) = punkt(63)

        'Punkt Dachdämmung links oben
        punkt(21) = New Vector2(Punkt_Polar(Wert_Neig + 90, Materialdicke_4, punkt(20)))

        'Punkt Dachdämmung rechts unten
        punkt(23) = punkt(64)

        'Punkt Dachdämmung rechts oben
        punkt(22) = New Vector2(Punkt_Polar(Wert_Neig + 90, Materialdicke_4, punkt(23)))

        'Punkt Mauerwerk links unten 
        punkt(30) = punkt(63)

        'Punkt Mauerwerk links oben
        punkt(31) = New Vector2(punkt(21).x * -1, punkt(21).y)

        'Punkt Mauerwerk rechts unten
        punkt(33) = punkt(62)

        'Punkt Mauerwerk rechts oben
        punkt(32) = New Vector2(punkt(22).x * -1, punkt(22).y)

        'Rand-Putz links
        punkt(10) = punkt(20)
        ' Triangle 20-21-31 fills the wedge between the two halves of layer 4. Because punkt(31)
        ' mirrors punkt(21), the two corners coincide only when punkt(21).x is 0.
        punkt(11) = punkt(21)
        punkt(12) = punkt(31)

        'Dach-Rand-Putz
        punkt(40) = punkt(22)
        ' The covering's outline starts on the top edges of both layer-4 halves and on the wedge
        ' (22, 21, 31, 32), so it sits on the layers below without a gap.
        punkt(41) = punkt(21)
        punkt(42) = punkt(31)
        punkt(43) = punkt(32)

        'Punkt Dachdeckung
        punkt(46) = New Vector2(Punkt_Polar(Wert_Neig + 90, Materialdicke_5, punkt(40)))

        'Punkt Dachdeckung (Spiegelung von Punkt 46)
        punkt(44) = New Vector2(punkt(46).x * -1, punkt(46).y)

        'Punkt Dachdeckung rechts unten
        punkt(45) = New Vector2(Punkt_XWert_Winkel(Wert_Neig, punkt(0).x - punkt(46).x, punkt(46)))

        'Punkt U-Wert 1  (oberer Mittelpunkt)
        punkt(200) = New Vector2(Punkt_Polar(Wert_Neig, Breite / 2, punkt(5)))

        'Punkt U-Wert 2 (unterer Mittelpunkt)
        punkt(201) = New Vector2(Punkt_Polar(Wert_Neig, Breite / 2, punkt(46)))

        'Punkt Wärmebrückentext
        punkt(210) = New Vector2(punkt(0).x / 2, punkt(0).y - 0.7)

        'Punkt Detailname
        punkt(211) = New Vector2(punkt(45).x / 2, punkt(45).y + 0.3)

        'Punkt Maskette AAW vertikal
        punkt(220) = punkt(46)
        ' The AAW chain runs from punkt(46) to the apex punkt(45).
        punkt(221) = punkt(45)

        'Punkt Maskette AD horizontal
        punkt(222) = punkt(45)
        ' The AD chain continues from the apex to punkt(44). The two chains together span the
        ' outer edge measured by Wirkungslaenge(1).
        punkt(223) = punkt(44)

        'Punkt Fahne 1
        punkt(240) = New Vector2(Breite / 2 + 0.1, punkt(3).y - (Materialdicke_1 / 2))
        ' The flag x positions are staggered by 0.08 beyond Breite/2 (0.1, 0.18, 0.26, 0.34, 0.42)
        ' so the leaders stay apart. Every leader ends 0.2 above punkt(3).y, and each anchor sits
        ' at half its own layer below the layers before it. Flag 1 with defaults: punkt(3).y -
        ' 0.005.
        punkt(241) = New Vector2(Breite / 2 + 0.1, punkt(3).y + 0.2)

        'Punkt Fahne 2
        punkt(242) = New Vector2(Breite / 2 + 0.18, punkt(3).y - Materialdicke_1 - (Materialdicke_2 / 2))
        ' With defaults: punkt(3).y - 0.01 - 0.05 = punkt(3).y - 0.06.
        punkt(243) = New Vector2(Breite / 2 + 0.18, punkt(3).y + 0.2)

        'Punkt Fahne 3
        punkt(244) = New Vector2(Breite / 2 + 0.26, punkt(3).y - Materialdicke_1 - Materialdicke_2 - (Materialdicke_3 / 2))
        ' With defaults: punkt(3).y - 0.01 - 0.1 - 0.005 = punkt(3).y - 0.115.
        punkt(245) = New Vector2(Breite / 2 + 0.26, punkt(3).y + 0.2)

        'Punkt Fahne 4
        punkt(246) = New Vector2(Breite / 2 + 0.34, punkt(3).y - Materialdicke_1 - Materialdicke_2 - Materialdicke_3 - (Materialdicke_4 / 2))
        ' With defaults: punkt(3).y - 0.12 - 0.1 = punkt(3).y - 0.22.
        punkt(247) = New Vector2(Breite / 2 + 0.34, punkt(3).y + 0.2)

        'Punkt Fahne 5
        punkt(248) = New Vector2(Breite / 2 + 0.42, punkt(3).y - Materialdicke_1 - Materialdicke_2 - Materialdicke_3 - Materialdicke_4 - (Materialdicke_5 / 2))
        ' With defaults: punkt(3).y - 0.32 - 0.05 = punkt(3).y - 0.37.
        punkt(249) = New Vector2(Breite / 2 + 0.42, punkt(3).y + 0.2)

        'Wirkungslänge U-Wert 1 
        Wirkungslaenge(1) = Punkt_Abstand(punkt(46), punkt(45)) + Punkt_Abstand(punkt(45), punkt(44))

    End Sub

    ''' <summary>
    ''' Follows the same flow as detail 116014, applied to the band from Detail_116015_Abmessungen.
    ''' It creates one U-value section and dimension chains without labels.
    ''' </summary>
    Private Sub Detail_116015_Bauen()

        Try
            ' Only the values 0, 1 and 2 change the calculation type further down.
            Dim Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' Redimensions and refills punkt and Wirkungslaenge. A thickness text that CSng cannot
            ' parse throws here and is reported by the Catch.
            Detail_116015_Abmessungen()

            'Wärmebrückendetail erstellen
            Dim view As IView = Application.ActiveView
            Dim PsiThermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
            ' If no view is created, the routine returns silently and the form stays open.
            If PsiThermView Is Nothing Then Exit Sub

            'Materialien aktuallisieren
            Dim Material_1 = Auswahl_Material(1).AecMaterial
            Dim Material_2 = Auswahl_Material(2).AecMaterial
            Dim Material_3 = Auswahl_Material(3).AecMaterial
            Dim Material_4 = Auswahl_Material(4).AecMaterial
            Dim Material_5 = Auswahl_Material(5).AecMaterial
            Dim Material_6 = Auswahl_Material(0).AecMaterial

            ' Only hidden selector 0 is used, for the wedge triangle.
            Dim Rand_1 = Auswahl_Material_unsichtbar(0).AecMaterial

            ' The outline walks from the centre of the inner edge to its left end, up to the left
            ' corner, over apex punkt(3), down to the right corner and ends at the right end of
            ' the inner edge.
            Dim PolyMauerwerk As New Poly2
            PolyMauerwerk.AddPoint(punkt(0))
            PolyMauerwerk.AddPoint(punkt(5))
            PolyMauerwerk.AddPoint(punkt(4))
            PolyMauerwerk.AddPoint(punkt(3))
            PolyMauerwerk.AddPoint(punkt(2))
            PolyMauerwerk.AddPoint(punkt(1))
            PsiThermView.CreateHeatArea(PolyMauerwerk, Material_1, False, eMeshDensity.Normal, False)

            ' Layer 2 shares punkt(3), punkt(4) and punkt(2) with layer 1 as 50, 55 and 51, so the
            ' two areas meet exactly.
            Dim PolyPutz As New Poly2
            PolyPutz.AddPoint(punkt(50))
            PolyPutz.AddPoint(punkt(55))
            PolyPutz.AddPoint(punkt(54))
            PolyPutz.AddPoint(punkt(53))
            PolyPutz.AddPoint(punkt(52))
            PolyPutz.AddPoint(punkt(51))
            PsiThermView.CreateHeatArea(PolyPutz, Material_2, False, eMeshDensity.Fine, False)
            ' One call per half. Each gets that half's outer corners plus the apex pair 50 and 53.
            Daemmung_einfuegen(PsiThermView, punkt(55), punkt(50), punkt(54), punkt(53))
            Daemmung_einfuegen(PsiThermView, punkt(51), punkt(50), punkt(52), punkt(53))

            ' Layer 3 repeats the pattern on the top edge of layer 2, sharing 53, 54 and 52.
            Dim Poly_Putz_Dach As New Poly2
            Poly_Putz_Dach.AddPoint(punkt(60))
            Poly_Putz_Dach.AddPoint(punkt(65))
            Poly_Putz_Dach.AddPoint(punkt(64))
            Poly_Putz_Dach.AddPoint(punkt(63))
            Poly_Putz_Dach.AddPoint(punkt(62))
            Poly_Putz_Dach.AddPoint(punkt(61))
            PsiThermView.CreateHeatArea(Poly_Putz_Dach, Material_3, False, eMeshDensity.Normal, False)

            ' The triangle filling the gap between the two layer-4 halves gets the hidden Rand_1
            ' material and a coarse mesh.
            Dim Rand_Mitte As New Poly2
            Rand_Mitte.AddPoint(punkt(10))
            Rand_Mitte.AddPoint(punkt(11))
            Rand_Mitte.AddPoint(punkt(12))
            PsiThermView.CreateHeatArea(Rand_Mitte, Rand_1, False, eMeshDensity.Coarse, False)

            ' The left half of layer 4. The right half below uses the same Material_4.
            Dim Putz_Dach As New Poly2
            Putz_Dach.AddPoint(punkt(20))
            Putz_Dach.AddPoint(punkt(21))
            Putz_Dach.AddPoint(punkt(22))
            Putz_Dach.AddPoint(punkt(23))
            PsiThermView.CreateHeatArea(Putz_Dach, Material_4, False, eMeshDensity.Fine, False)

            Dim Putz_Dach_2 As New Poly2
            Putz_Dach_2.AddPoint(punkt(30))
            Putz_Dach_2.AddPoint(punkt(31))
            Putz_Dach_2.AddPoint(punkt(32))
            Putz_Dach_2.AddPoint(punkt(33))
            PsiThermView.CreateHeatArea(Putz_Dach_2, Material_4, False, eMeshDensity.Fine, False)

            ' The seven-point covering spans both halves and the wedge.
            Dim Dach As New Poly2
            Dach.AddPoint(punkt(40))
            Dach.AddPoint(punkt(41))
            Dach.AddPoint(punkt(42))
            Dach.AddPoint(punkt(43))
            Dach.AddPoint(punkt(44))
            Dach.AddPoint(punkt(45))
            Dach.AddPoint(punkt(46))
            PsiThermView.CreateHeatArea(Dach, Material_5, False, eMeshDensity.Fine, False)

            Dim Grenze_2 As New Poly2
            Grenze_2.AddPoint(punkt(46))
            Grenze_2.AddPoint(punkt(45))
            Grenze_2.AddPoint(punkt(44))
            ' The outside boundary is the outer surface, which is the top of the roof covering running over
            ' both halves.
            PsiThermView.CreateHeatBoundary(BoundaryType.outside, Grenze_2,
                                            RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            Dim Grenze_1 As New Poly2
            Grenze_1.AddPoint(punkt(5))
            Grenze_1.AddPoint(punkt(0))
            Grenze_1.AddPoint(punkt(1))
            ' The inside boundary is the inner surface, which is the line punkt(5)-punkt(0)-punkt(1) on the
            ' side where the Text_Beheizt label sits, 0.7 below punkt(0).
            PsiThermView.CreateHeatBoundary(BoundaryType.inside, Grenze_1,
                                            RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            ' The section runs from the middle of the left inner edge (punkt(200)) to the matching
            ' point on the covering (punkt(201)). Its length Wirkungslaenge(1) is the full outer
            ' edge 46–45–44.
            PsiThermView.CreateUValueSection(punkt(200), punkt(201), "U1", Wirkungslaenge(1), 1)

            'Nullernie angepasst
            Select Case Berechnungsart
                ' Same choice as in detail 116014, but Masskette_einfuegen is called without a
                ' label argument here.
                Case 0, 1
                    PsiThermView.CalculationType = eCalculationType.Normal
                    Masskette_einfuegen(PsiThermView, punkt(220), punkt(221), -0.3)
                    Masskette_einfuegen(PsiThermView, punkt(222), punkt(223), -0.3)
                Case 2
                    PsiThermView.CalculationType = eCalculationType.Balcony
            End Select

            Text_einfuegen(PsiThermView, punkt(210), My.Resources.Text_Beheizt, HAlignment.Left)
            ' The detail name sits at punkt(211), 0.3 above apex punkt(45).
            Text_einfuegen(PsiThermView, punkt(211), My.Resources.Name_Auswahl_116_015, HAlignment.Left)

            Dim Beschriftungsarray As Boolean = Beschriftung
            ' All five flags pass "SN".
            If Beschriftungsarray = True Then
                Fahne_einfuegen(PsiThermView, punkt(240), punkt(241), "1", "SN")
                Fahne_einfuegen(PsiThermView, punkt(242), punkt(243), "2", "SN")
                Fahne_einfuegen(PsiThermView, punkt(244), punkt(245), "3", "SN")
                Fahne_einfuegen(PsiThermView, punkt(246), punkt(247), "4", "SN")
                Fahne_einfuegen(PsiThermView, punkt(248), punkt(249), "5", "SN")
            End If

            ' Zooming, activating and closing happen only after every step above succeeded.
            PsiThermView.ZoomAll()
            Application.OnMdiChildActivate(PsiThermView.ParentView)
            Me.Close()
        Catch ex As Exception
            ' The message shows the exception text followed by its stack trace.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try

    End Sub

#End Region

#Region " Rollladenkasten 116016 "

    ''' <summary>
    ''' Prepares the form for detail 116016 in the same way as 116015. It differs in the
    ''' calculation-type flag that is set, in materials 4 and 5, and in the thickness ranges.
    ''' </summary>
    Private Sub Detail_116016_Setzen()

        Dim Materialauswahl_Farbe(10) As IAECMaterial
        Dim Anzahl_Material As Integer

        'Berechnungsart setzen
        Berechungsart_Setzen(1, False, False, False, True, False, False)  'Normal, Balkon, Erker, Dach, Keller, Attika

        'Materialauswahl aktivieren
        Anzahl_Material = 5
        ' Both enabling calls get the same count, which keeps the selectors and thickness fields
        ' paired.
        Materialauswahl_aktivieren(Anzahl_Material)

        'Materialdicke aktivieren
        Materialdicke_aktivieren(Anzahl_Material)

        'Materialien setzen
        Materialauswahl_Farbe(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Materials 1 and 3 share Material_Putz, and materials 4 and 5 both use
        ' Material_Mauerwerk_2.
        Materialauswahl_Farbe(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        Materialauswahl_Farbe(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Materialauswahl_Farbe(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Materialauswahl_Farbe(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)

        ' Starts at 1, so Auswahl_Material(0) is not initialised here.
        For Anzahl As Integer = 1 To Anzahl_Material
            Auswahl_Material(Anzahl).InitMaterialSelector(Materialauswahl_Farbe(Anzahl))
        Next

        'Materialdicken setzen
        Materialdicke_1_setzen(0.01, 0.002, 0.05) 'Putz
        Materialdicke_2_setzen(0.1, 0.05, 0.3)  'Fassade
        ' Layer 3 starts at 0.015 here, against 0.01 in detail 116015.
        Materialdicke_3_setzen(0.015, 0.002, 0.05) 'Putz
        ' Layer 4 has the widest range: 0.24 between 0.15 and 0.6.
        Materialdicke_4_setzen(0.24, 0.15, 0.6)  'Fassade
        Materialdicke_5_setzen(0.115, 0.075, 0.3)  'Fassade

        'Vorschaubild aktuallisieren
        Vorlage_Vorschau(116016)

    End Sub

    ''' <summary>
    ''' Loads Bild_116016.png the same way as the 116015 preview. Image.FromFile throws if the file
    ''' is absent, and nothing here catches it.
    ''' </summary>
    Private Sub Detail_116016_Vorschau()

        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_116016.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

#End Region

    '-----------------------------------------------------------------------------------------------------------------------------------------

End Class
