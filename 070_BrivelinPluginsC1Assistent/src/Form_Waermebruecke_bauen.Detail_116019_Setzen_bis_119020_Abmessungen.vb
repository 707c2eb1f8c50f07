Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.PlugIns.PsiTherm.BoundaryType
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Material - Rauminformationen je Randbedingung

    Private Sub Detail_116019_Setzen() 'Innendämmung Multipor, Wärmedämmverbundsystem, zweischichtige Mauerwerksgebäude   "WI" / WA
        Dim Anzahl_Materialien As Integer
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, True, False, False)

        Anzahl_Materialien = 6
        Call Materialauswahl_aktivieren(Anzahl_Materialien)
        Call Materialdicke_aktivieren(Anzahl_Materialien)
        'Die Liste der Materialien wird neu aufgebaut:
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Putz)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Mauerwerk_Multipor_WI)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Putz)

        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Mauerwerk_2)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Gipskarton)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Daemmung)

        ' Only selectors 1 to Anzahl_Materialien are initialised here.
        For i As Integer = 1 To Anzahl_Materialien
            Call Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' Each layer gets three values in metres, and the first always lies within the other two.
        Call Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_2_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_4_setzen(0.24, 0.15, 0.6)
        Call Materialdicke_5_setzen(0.015, 0.01, 0.03)
        Call Materialdicke_6_setzen(0.08, 0.04, 0.2)

        Call Vorlage_Vorschau(116019)
    End Sub
    Private Sub Detail_116019_Vorschau()
        ' The image is read from Plugins\C1Assistent below the application directory, and
        ' Image.FromFile throws when the file is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_116019.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    Private Sub Detail_116019_Abmessungen()

        '#################################################
        'Informationen auslesen:
        '#################################################
        'Die Dicke der Materialschichten (in Metern)
        Dim Dicke_Material_A As Double = CSng(Dicke_Material_1.Text) 'die Dicke von Material(1)   "WI" / WA
        Dim Dicke_Material_B As Double = CSng(Dicke_Material_2.Text) 'die Dicke von Material(2)   "WI" / WA
        Dim Dicke_Material_C As Double = CSng(Dicke_Material_3.Text) 'die Dicke von Material(3)   "WI" / WA
        Dim Dicke_Material_D As Double = CSng(Dicke_Material_4.Text) 'die Dicke von Material(4)   "WI" / WA

        '-----------------------------------------------------------------------------------------------------

        'Die Dicke der Leibungsdämmung
        Dim L_t As Double = CSng(Dicke_Material_5.Text) 'die Dicke von Material(5)   "WA"

        'Die Breite der Leibungsdämmung
        Dim L_w As Double = CSng(Dicke_Material_6.Text) 'die Dicke von Material(6)   "WA"

        '##################################################################
        'Formeln zur Berechnung der maximalen Höhe des Modells "H"   "WI" / WA
        '##################################################################
        Dim Hoehe As Double = 2 * L_t + L_w + 2 * L_t 'die maximale Höhe des Modells in Metern   "WI" / WA

        Dim Breite As Double
        'Hierbei handelt es sich um die Breite des Modells


        '#################################################
        'Formeln zur Berechnung der Standartbreite "W"   "WI" / WA
        '#################################################
        'Wenn die gesamte Dicke des Materials über 1 Meter ist, soll sie bis 3 mal die Dicke betragen
        If (Dicke_Material_A + Dicke_Material_B + Dicke_Material_C + Dicke_Material_D) * 3 > 1 Then
            Breite = (Dicke_Material_A + Dicke_Material_B + Dicke_Material_C + Dicke_Material_D) * 3 'die Breite soll beinahe den 3 fachen Wert der Dicke haben   "WI" / WA
        Else
            Breite = 1 'die minimale Breite des Modells in Metern   "WI" / WA
        End If

        ' ReDim without Preserve drops all points of the previously built detail. Every index read
        ' in Detail_116019_Bauen has to be set again below.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        '#################################################
        'Formeln zur Findung der Punkte für die Innendämmung (Multipor)   "WI" / WA
        '#################################################
        Punkt(10) = New Vector2(0, 0 + Hoehe / 2)   'Den Punkt oben der Aussenwand berechnen
        Punkt(11) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B, 0 + Hoehe / 2)    'Den Punkt oben am Aussenputz berechnen
        Punkt(12) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B, 0 + Hoehe / 2 + Dicke_Material_A)   'Den Punkt unten am Aussenputz berechnen
        Punkt(13) = New Vector2(0 - Dicke_Material_A, 0 + Hoehe / 2 + Dicke_Material_A) 'Den Punkt oben am Innenputz berechnen
        Punkt(14) = New Vector2(0 - Dicke_Material_A, 0 + Hoehe / 2 + Breite) 'Den Punkt oben am Innenputz berechnen
        Punkt(15) = New Vector2(0, 0 + Hoehe / 2 + Breite)  'Den Punkt unten der inneren Aussenwand berechnen

        ' Points 20 to 25 mirror 10 to 15 at y = 0, so the model is symmetric about the x axis.
        ' The same mirroring gives 40 to 43, 80 to 83 and 90 to 93.
        Punkt(20) = New Vector2(Punkt(10).x, Punkt(10).y * -1)  'Den Punkt oben der Aussenwand unterm imaginären Geschossdeckenlinie berechnen
        Punkt(21) = New Vector2(Punkt(11).x, Punkt(11).y * -1)  'Den Punkt oben am Aussenputz unterm imaginären Geschossdeckenlinie berechnen
        Punkt(22) = New Vector2(Punkt(12).x, Punkt(12).y * -1)  'Den Punkt unten am Aussenputz unterm imaginären Geschossdeckenlinie berechnen
        Punkt(23) = New Vector2(Punkt(13).x, Punkt(13).y * -1)  'Den Punkt oben am Innenputz unterm imaginären Geschossdeckenlinie berechnen
        Punkt(24) = New Vector2(Punkt(14).x, Punkt(14).y * -1)  'Den Punkt oben am Innenputz unterm imaginären Geschossdeckenlinie berechnen
        Punkt(25) = New Vector2(Punkt(15).x, Punkt(15).y * -1)  'Den Punkt unten der inneren Aussenwand unterm imaginären Geschossdeckenlinie berechnen

        ' Reusing corners of the first group makes the layer 2 polygon share its edge at x = −A
        ' exactly with layer 1.
        Punkt(30) = Punkt(13)    'Der Punkt oben am Innenputz     "WI" / WA
        Punkt(31) = Punkt(12)    'Den Punkt unten am Aussenputz 
        Punkt(32) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B, 0 + Hoehe / 2 + Breite)    'Den Punkt unten am Aussenputz unterm imaginären Geschossdeckenlinie berechnen  "WI" / WA
        Punkt(33) = Punkt(14)   'Der Punkt oben am Innenputz

        Punkt(40) = New Vector2(Punkt(30).x, Punkt(30).y * -1)  'Der Punkt oben am Innenputz unterm imaginären Geschossdeckenlinie
        Punkt(41) = New Vector2(Punkt(31).x, Punkt(31).y * -1)  'Den Punkt unten am Aussenputz unterm imaginären Geschossdeckenlinie     "WI" / WA
        Punkt(42) = New Vector2(Punkt(32).x, Punkt(32).y * -1)  'Den Punkt unten am Aussenputz (unter der Fensterbank) unterm imaginären Geschossdeckenlinie berechnen
        Punkt(43) = New Vector2(Punkt(33).x, Punkt(33).y * -1)  'Der Punkt oben am Innenputz unterm imaginären Geschossdeckenlinie     "WI" / WA

        ' The part at x ≥ 0 is stacked from the top: two material 5 strips (50 to 53, 60 to 63),
        ' the material 6 strip (70 to 73), then the mirrored material 5 strips (80 to 83, 90 to
        ' 93). All of them reach out to x = Breite.
        Punkt(50) = New Vector2(0 + Breite, 0 + Hoehe / 2)  'Den Punkt oben an der Fensterinnenseite berechnen       "WA"
        Punkt(51) = New Vector2(0 + Breite, 0 + Hoehe / 2 - L_t)  'Den Punkt unten an der Fensterinnenseite berechnen   "WA"
        Punkt(52) = New Vector2(0, 0 + Hoehe / 2 - L_t)   'Den Punkt unten am Leibungsputzputz berechnen       "WA"
        Punkt(53) = New Vector2(0, 0 + Hoehe / 2)   'Den Punkt oben am Putz berechnen                       "WA"

        Punkt(60) = New Vector2(0 + Breite, 0 + Hoehe / 2 - L_t)    'Den Punkt oben an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen "WI" / WA
        Punkt(61) = New Vector2(0 + Breite, 0 + Hoehe / 2 - 2 * L_t)    'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen    "WI" / WA
        Punkt(62) = New Vector2(0, 0 + Hoehe / 2 - 2 * L_t)    'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WI" / WA
        Punkt(63) = New Vector2(0, 0 + Hoehe / 2 - L_t)    'Den Punkt oben der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WI" / WA

        Punkt(70) = Punkt(61)    'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen
        Punkt(71) = New Vector2(Punkt(70).x, Punkt(70).y * -1)  'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen
        Punkt(73) = Punkt(62)    'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen
        Punkt(72) = New Vector2(Punkt(73).x, Punkt(73).y * -1)  'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WA"

        Punkt(80) = New Vector2(Punkt(61).x, Punkt(61).y * -1)  'Den Punkt oben an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen "WI" / WA
        Punkt(81) = New Vector2(Punkt(60).x, Punkt(60).y * -1)  'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen    "WI" / WA
        Punkt(82) = New Vector2(Punkt(63).x, Punkt(63).y * -1)  'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WI" / WA
        Punkt(83) = New Vector2(Punkt(62).x, Punkt(62).y * -1)  'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WI" / WA

        Punkt(90) = New Vector2(Punkt(51).x, Punkt(51).y * -1)  'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen  "WA"
        Punkt(91) = New Vector2(Punkt(50).x, Punkt(50).y * -1)  'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen  "WA"
        Punkt(92) = New Vector2(Punkt(53).x, Punkt(53).y * -1)  'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WA"
        Punkt(93) = New Vector2(Punkt(52).x, Punkt(52).y * -1)  'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WA"

        ' Layers 3 and 4 span the same height as layers 1 and 2, from Punkt(42).y to Punkt(32).y.
        ' Every wall layer therefore covers the whole model height H + 2·Breite.
        Punkt(100) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C, Punkt(42).y)  'Der Punkt unten am Innenputz unterm Fenster
        Punkt(101) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C - Dicke_Material_D, Punkt(42).y)  'Den Punkt unten an der Fensterinnenseite unterm imaginären Geschossdecenlinie berechnen    "WI" / WA
        Punkt(102) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C - Dicke_Material_D, Punkt(32).y)  'Den Punkt unten der Leibungsdämmung unterm imaginären Geschossdecenlinie berechnen  "WI" / WA 
        Punkt(103) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C, Punkt(32).y)   'Der Punkt unten am Innenputz unterm Fenster

        Punkt(110) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B, Punkt(42).y)  'Der Punkt oben an der Multipordämmung
        Punkt(111) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C, Punkt(42).y)   'Der Punkt unten an der Multipordämmung
        Punkt(112) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C, Punkt(32).y)   'Der Punkt oben an der Multipordämmung 
        Punkt(113) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B, Punkt(32).y)  'Der Punkt oben an der Multipordämmung 

        '#################################################
        'Formeln zur Findung der Punkte für eine Innendämmung (Multipor)   "WA"
        '#################################################
        Punkt(200) = New Vector2(0, Breite / 2)  'Der Punkt auf der Oberkannte der waagerechten Horizontalschnitt in der Mitte der Materialbereich
        Punkt(201) = New Vector2(0 - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C - Dicke_Material_D, Breite / 2) 'Der Punkt auf der Oberkannte der waagerechten Horizontalschnitt in der Mitte der Materialbereich ans Ende der Materialbereich

        Punkt(210) = New Vector2(Breite / 2, Breite / 2)   'Die Textposition
        Punkt(211) = New Vector2(Breite / 2, 0 - Hoehe - (Breite / 2))    'Die zweite Textposition
        ' The name is centred between the outer face and the right end. With the outer face at
        ' −0.365 and Breite = 1.095 it sits at x = 0.365, 0.3 m above the top edge.
        Punkt(212) = New Vector2((Punkt(102).x + Punkt(50).x) / 2, Punkt(15).y + 0.3)  'Der Name der Auswahl
        Punkt(220) = New Vector2(Punkt(101).x, Punkt(102).y) 'Der Punkt für der Kette (horizontal)
        Punkt(221) = New Vector2(Punkt(101).x, Punkt(101).y) 'Der Punkt für der Kette (horizontal)

        'Der erste Punkt für die Nummerierung der Materialschichten
        Punkt(240) = New Vector2(Punkt(10).x - Dicke_Material_A / 2, Breite / 2 + 0.1)    'Der Punkt auf dem ersten Materialschicht
        Punkt(241) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.1) 'Die Punkt für die Fahne

        'Der zweite Punkt für die Nummerierung der Materialschichten
        Punkt(242) = New Vector2(Punkt(10).x - Dicke_Material_A - (Dicke_Material_B / 2), Breite / 2 + 0.18) 'Der Punkt auf dem zweiten Materialschicht
        Punkt(243) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.18)    'Die Punkt für die Fahne

        'Der dritte Punkt für die Nummerierung der Materialschichten
        Punkt(244) = New Vector2(Punkt(10).x - Dicke_Material_A - Dicke_Material_B - (Dicke_Material_C / 2), Breite / 2 + 0.26) 'Der Punkt auf dem dritten Materialschicht   "WI" / WA
        Punkt(245) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.26)    'Die Punkt für die Fahne   "WI" / WA

        'Der vierte Punkt für die Nummerierung der Materialschichten
        Punkt(246) = New Vector2(Punkt(10).x - Dicke_Material_A - Dicke_Material_B - Dicke_Material_C - (Dicke_Material_D / 2), Breite / 2 + 0.34) 'Der Punkt auf dem vierten Materialschicht   "WI" / WA
        Punkt(247) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.34)    'Die Punkt für die Fahne  "WI" / WA

        ' y = H/2 − L_t is the line between the two upper material 5 strips.
        Punkt(248) = New Vector2(Breite / 2, Punkt(10).y - L_t)     'Der Punkt auf dem fünften Materialschicht
        Punkt(249) = New Vector2(Breite / 2, Punkt(10).y + 0.2) 'Die Punkt für die Fahne
        ' Since H/2 = 2·L_t + L_w/2, this y is 0, the middle of the material 6 strip.
        Punkt(250) = New Vector2(Breite / 2 + 0.08, Punkt(10).y - 2 * L_t - (L_w / 2))   'Der Punkt auf dem sechsten Materialschicht
        Punkt(251) = New Vector2(Breite / 2 + 0.08, Punkt(10).y + 0.2)    'Die Punkt für die Fahne

        ' Points 220 and 221 both lie on the outer face, at y = +(H/2 + Breite) and −(H/2 +
        ' Breite). They are therefore H + 2·Breite apart. With A to D = 0.01, 0.1, 0.015, 0.24 and
        ' H = 0.14 that is 0.14 + 2·1.095 = 2.33 m.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221)) 'Die Wirkunglänge (horizontal)

    End Sub
    Private Sub Detail_116019_Bauen()
        Dim Berechnungsart As Integer
        Dim Materialien(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Dim Kanten_Randbedingung As Geo2D.Poly2
        Dim MaterialBereich As Geo2D.Poly2

        Try

            ' The item data of the selected entry decides the calculation type, not its position
            ' in the list.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            '#################################################
            'Die Abmessungen werden berechnet
            '#################################################
            Call Detail_116019_Abmessungen()

            '#################################################
            'Aktive Zeichnung wird eingestellt
            '#################################################
            Dim View As IView
            View = Application.ActiveView()

            '#################################################
            'Neue Detailzeichnung wird erzeugt
            '#################################################
            Dim PsiThermView As IPsiDetailElement
            PsiThermView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

            ' A missing view ends the build silently, so the form stays open and nothing is drawn.
            If PsiThermView Is Nothing Then Exit Sub


            '#################################################
            'Die Materialeigenschaften werden eingegeben
            '#################################################
            Materialien(1) = Auswahl_Material(1).AecMaterial
            Materialien(2) = Auswahl_Material(2).AecMaterial
            Materialien(3) = Auswahl_Material(3).AecMaterial
            Materialien(4) = Auswahl_Material(4).AecMaterial
            Materialien(5) = Auswahl_Material(5).AecMaterial
            Materialien(6) = Auswahl_Material(6).AecMaterial


            '#################################################
            'Das gesamte Modell wird aufgebaut und die Materialbereiche werden erstellt
            '#################################################

            'Die einzelne Materialschichten erstellen
            '-----------------------------------------
            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(15))
            Materialbereich.AddPoint(Punkt(14))
            Materialbereich.AddPoint(Punkt(24))
            Materialbereich.AddPoint(Punkt(25))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(1), False, eMeshDensity.Normal, False)

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(33))
            Materialbereich.AddPoint(Punkt(32))
            Materialbereich.AddPoint(Punkt(42))
            Materialbereich.AddPoint(Punkt(43))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(2), False, eMeshDensity.Coarse, False)

            Call Daemmung_einfuegen(PsiThermView, Punkt(33), Punkt(43), Punkt(32), Punkt(42))


            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(50))
            Materialbereich.AddPoint(Punkt(51))
            Materialbereich.AddPoint(Punkt(52))
            Materialbereich.AddPoint(Punkt(53))
            ' Material 5 fills four strips and material 6 fills one, all in the column from x = 0
            ' to Breite.
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(5), False, eMeshDensity.Normal, False)

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(60))
            Materialbereich.AddPoint(Punkt(61))
            Materialbereich.AddPoint(Punkt(62))
            Materialbereich.AddPoint(Punkt(63))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(5), False, eMeshDensity.Normal, False)

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(70))
            Materialbereich.AddPoint(Punkt(71))
            Materialbereich.AddPoint(Punkt(72))
            Materialbereich.AddPoint(Punkt(73))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(6), False, eMeshDensity.Fine, False)

            Call Daemmung_einfuegen(PsiThermView, Punkt(70), Punkt(73), Punkt(71), Punkt(72))

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(80))
            Materialbereich.AddPoint(Punkt(81))
            Materialbereich.AddPoint(Punkt(82))
            Materialbereich.AddPoint(Punkt(83))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(5), False, eMeshDensity.Normal, False)

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(90))
            Materialbereich.AddPoint(Punkt(91))
            Materialbereich.AddPoint(Punkt(92))
            Materialbereich.AddPoint(Punkt(93))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(5), False, eMeshDensity.Normal, False)

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(100))
            Materialbereich.AddPoint(Punkt(101))
            Materialbereich.AddPoint(Punkt(102))
            Materialbereich.AddPoint(Punkt(103))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(4), False, eMeshDensity.Coarse, False)

            Materialbereich = New Geo2D.Poly2
            Materialbereich.AddPoint(Punkt(110))
            Materialbereich.AddPoint(Punkt(111))
            Materialbereich.AddPoint(Punkt(112))
            Materialbereich.AddPoint(Punkt(113))
            PsiThermView.CreateHeatArea(Materialbereich, Materialien(3), False, eMeshDensity.Normal, False)

            '--------------------------------------------------------------------------------------------------------
            '#################################################
            'Die Richtungen der einzelnen Randbedingungen werden zugewiesen
            '#################################################
            'Der Außenrandbedingung bis in einen idealen Abstand einfügen
            Kanten_Randbedingung = New Geo2D.Poly2
            ' Only the outermost face, x = −(A + B + C + D), gets the outer boundary, and it
            ' covers the full model height.
            Kanten_Randbedingung.AddPoint(Punkt(101))
            Kanten_Randbedingung.AddPoint(Punkt(102))

            PsiThermView.CreateHeatBoundary(BoundaryType.outside, Kanten_Randbedingung, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Der Innenrandbedingung bis zum Abschluss einfügen
            Kanten_Randbedingung = New Geo2D.Poly2
            ' The inner boundary follows the face x = 0 from the top end down to the strip, then
            ' runs along the top of the strip out to x = Breite. The next polyline does the same
            ' mirrored below. The faces at x = Breite and at y = ±(H/2 + Breite) get no boundary
            ' here.
            Kanten_Randbedingung.AddPoint(Punkt(15))
            Kanten_Randbedingung.AddPoint(Punkt(10))
            Kanten_Randbedingung.AddPoint(Punkt(50))

            PsiThermView.CreateHeatBoundary(BoundaryType.inside, Kanten_Randbedingung, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Kanten_Randbedingung = New Geo2D.Poly2
            Kanten_Randbedingung.AddPoint(Punkt(91))
            Kanten_Randbedingung.AddPoint(Punkt(20))
            Kanten_Randbedingung.AddPoint(Punkt(25))

            PsiThermView.CreateHeatBoundary(BoundaryType.inside, Kanten_Randbedingung, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '#################################################
            'Die Wirkunglänge, die mit den beiden Rechenräumen zusammenhängen, wird eingegeben
            '#################################################
            PsiThermView.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)

            'Berechnungsart
            Select Case Berechnungsart
                Case 0, 1 'Ohne Anschlusselemente, Jahresbilanz
                    PsiThermView.CalculationType = eCalculationType.E_Psi_Temp
                Case 2 'Ohne Anschlusselemente, April bis Oktober
                    PsiThermView.CalculationType = eCalculationType.E_OhneAnschlusselemente
                Case Else
            End Select

            ' The dimension chain is drawn only for types 0 and 1, matching the first case above.
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                Call Masskette_einfuegen(PsiThermView, Punkt(221), Punkt(220), -0.3, "AAW")
            End If

            '#################################################
            'Hinweisstext 
            '#################################################

            Call Text_einfuegen(PsiThermView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.haCenter)
            Call Text_einfuegen(PsiThermView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.haCenter)
            Call Text_einfuegen(PsiThermView, Punkt(212), My.Resources.Name_Auswahl_116_019, HAlignment.haCenter)

            '#################################################
            'Die Beschriftungen werden eingesetzt
            '#################################################
            If Beschriftung = True Then
                Call Fahne_einfuegen(PsiThermView, Punkt(240), Punkt(241), "1", "WO")
                Call Fahne_einfuegen(PsiThermView, Punkt(242), Punkt(243), "2", "WO")
                Call Fahne_einfuegen(PsiThermView, Punkt(244), Punkt(245), "3", "WO")
                Call Fahne_einfuegen(PsiThermView, Punkt(246), Punkt(247), "4", "WO")

                Call Fahne_einfuegen(PsiThermView, Punkt(248), Punkt(249), "5", "NS")
                Call Fahne_einfuegen(PsiThermView, Punkt(250), Punkt(251), "6", "NS")
            End If

            '#################################################
            'Das fertiges Bild wird eingezoomt
            '#################################################
            Call PsiThermView.ZoomAll()
            Call Application.OnMdiChildActivate(PsiThermView.ParentView())
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub
    Private Sub Detail_119020_Setzen() 'Kellershalsausmauerung Mauerwerk, WDVS, Mauerwerksgebäude, Wandschlitz, Leier-Sparq Elemente
        Dim Anzahl_Materialien As Integer
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anzahl_Materialien = 5
        Call Materialauswahl_aktivieren(Anzahl_Materialien)
        Call Materialdicke_aktivieren(Anzahl_Materialien)
        'Die Liste der Materialien wird neu aufgebaut:
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Putz)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Mauerwerk_2)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Putz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase().FindMaterial(Material_Fenster)

        For i As Integer = 1 To Anzahl_Materialien
            Call Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        Call Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_2_setzen(0.2, 0.1, 0.5)
        Call Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_4_setzen(0.015, 0.002, 0.05)
        ' Dicke_Material_5 is never read by Detail_119020_Abmessungen, because the window height
        ' comes from the fixed F_1 instead.
        Call Materialdicke_5_setzen(0, 0, 0)

        Call Vorlage_Vorschau(119020)
    End Sub
    Private Sub Detail_119020_Vorschau()
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_119020.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    Private Sub Detail_119020_Abmessungen()

        '#################################################
        'Informationen auslesen:
        '#################################################
        'Die Dicke der Materialschichten (in Metern)
        Dim Dicke_Material_A As Double = CSng(Dicke_Material_1.Text) 'die Dicke vom Putz
        Dim Dicke_Material_B As Double = CSng(Dicke_Material_2.Text) 'die Dicke vom Mauerwerk
        Dim Dicke_Material_C As Double = CSng(Dicke_Material_3.Text) 'die Dicke von der Dämmung
        Dim Dicke_Material_D As Double = CSng(Dicke_Material_4.Text) 'die Dicke von Material Putz im die Dämmung

        'Rahmen und Fenster der Materialschichten
        Dim M_1 As Double = 0.04 'Wert nach RAL 'Die Dicke der Blendrahmen, in Metern
        Dim F_1 As Double = 0.07 'Wert nach RAL 'Die Dicke der Flügelrahmen. in Metern
        Dim F_offset As Double = 0.03 'Wert nach RAL
        Dim DB_offset As Double = 0.04 'Wert nach RAL

        '------------------------------------------------------------------------------------------------------

        '#################################################
        'Formeln zur Berechnung der Standartbreite "W"
        '#################################################
        Dim Breite As Double

        'Wenn die gesamte Dicke des Materials über 1 Meter ist, soll sie bis 3 mal die Dicke betragen
        If (Dicke_Material_A + Dicke_Material_B + Dicke_Material_C + Dicke_Material_D) * 3 > 1 Then
            Breite = (Dicke_Material_A + Dicke_Material_B + Dicke_Material_C + Dicke_Material_D) * 3 'die Breite soll beinahe den 3 fachen Wert der Dicke haben
        Else
            Breite = 1 'Wert nach RAL
        End If

        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        '#################################################
        'Eine Kellerdecke ist im Modell erforderlich
        '#################################################

        '#################################################
        'Formeln zur Findung der Punkte für die Kellerdecke
        '#################################################
        Punkt(1) = New Vector2(0, 0) 'Der Punkt oben links der Decke
        Punkt(2) = New Vector2(0 - Breite, 0)  'Der Punkt oben recht der Decke 
        Punkt(3) = New Vector2(0 - Breite, 0 - Dicke_Material_B)  'Der Punkt unten links der Decke 
        Punkt(4) = New Vector2(0, 0 - Dicke_Material_B)    'Der Punkt unten recht der Decke 

        '#################################################
        'Formeln zur Findung der Punkte für den Gebäude
        '#################################################
        '#################################################
        'Formeln zur Findung der Mauerwerkschichten
        '#################################################

        Punkt(10) = New Vector2(0, 0 - F_1 / 2)  'Der Punkt oben links der Mauerwerk
        Punkt(11) = New Vector2(0 + Dicke_Material_A, 0 - F_1 / 2)  'Der Punkt oben recht der Mauerwerk 
        Punkt(12) = New Vector2(0 + Dicke_Material_A, 0 - Dicke_Material_B - Dicke_Material_A)  'Der Punkt unten recht der Mauerwerk 
        Punkt(13) = New Vector2(0 - Breite, 0 - Dicke_Material_B - Dicke_Material_A)  'Der Punkt unten links der Mauerwerk 
        Punkt(14) = New Vector2(0 - Breite, 0 - Dicke_Material_B)    'Der Punkt oben links der Mauerwerk 
        Punkt(15) = New Vector2(0, 0 - Dicke_Material_B)   'Der Punkt oben recht der Mauerwerk 

        Punkt(20) = New Vector2(0, 0) 'Der Punkt oben links des Putzes vorne
        Punkt(21) = New Vector2(0 - Breite, 0)  'Der Punkt oben recht des Putzes vorne
        Punkt(22) = New Vector2(0 - Breite, 0 + Dicke_Material_C) 'Der Punkt oben links des Putzes vorne 
        Punkt(23) = New Vector2(0 + M_1, 0 + Dicke_Material_C) 'Der Punkt oben recht des Putzes vorne 
        Punkt(24) = New Vector2(0 + M_1, 0 + F_1 / 2) 'Der Punkt oben links des Putzes vorkragung vorne
        Punkt(25) = New Vector2(0, 0 + F_1 / 2)   'Der Punkt oben recht des Putzes vorkragung vorne

        Punkt(30) = New Vector2(0 + M_1, 0 + F_1 / 2) 'Der Punkt oben links der Dämmung
        Punkt(31) = New Vector2(0 + M_1 + Dicke_Material_D, 0 + F_1 / 2)     'Der Punkt oben recht der Dämmung
        Punkt(32) = New Vector2(0 + M_1 + Dicke_Material_D, 0 + Dicke_Material_C + Dicke_Material_D)    'Der Punkt oben links der Dämmung
        Punkt(33) = New Vector2(0 - Breite, 0 + Dicke_Material_C + Dicke_Material_D)     'Der Punkt oben links der Dämmung
        Punkt(34) = New Vector2(0 - Breite, 0 + Dicke_Material_C)      'Der Punkt oben links der Dämmung
        Punkt(35) = New Vector2(0 + M_1, 0 + Dicke_Material_C)   'Der Punkt oben links der Dämmung

        ' The window band spans x = 0 to Breite and y = −F_1/2 to +F_1/2, so it is 0.07 m high and
        ' centred on y = 0. Points 25 and 40 share a corner, as do 10 and 41.
        Punkt(40) = New Vector2(0, 0 + F_1 / 2) 'Der Punkt links unten des Fensters 
        Punkt(41) = New Vector2(0, 0 - F_1 / 2) 'Der Punkt links oben den Fensters
        Punkt(42) = New Vector2(0 + Breite, 0 - F_1 / 2)  'Der Punkt rechts oben des Fensters
        Punkt(43) = New Vector2(0 + Breite, 0 + F_1 / 2)  'Der Punkt rechts unten des Fensters

        Punkt(50) = New Vector2(0 + Dicke_Material_A, 0 - F_1 / 2) 'Der Punkt oben links des Mauerwerkes
        Punkt(51) = New Vector2(0 + Breite, 0 - F_1 / 2)  'Der Punkt oben recht des Mauerwerkes
        ' This polygon reaches F_offset past the outer corner (A, −B−A) of the L, both to the left
        ' and below.
        Punkt(52) = New Vector2(0 + Breite, 0 - Dicke_Material_B - Dicke_Material_A - F_offset) 'Der Punkt oben links des Mauerwerkes
        Punkt(53) = New Vector2(0 + Dicke_Material_A - F_offset, 0 - Dicke_Material_B - Dicke_Material_A - F_offset)      'Der Punkt oben links des Mauerwerkes
        Punkt(54) = New Vector2(0 + Dicke_Material_A - F_offset, 0 - Dicke_Material_B - Dicke_Material_A) 'Der Punkt oben links des Mauerwerkes
        Punkt(55) = New Vector2(0 + Dicke_Material_A, 0 - Dicke_Material_B - Dicke_Material_A) 'Der Punkt oben links des Mauerwerkes

        Punkt(60) = New Vector2(0 + M_1 + Dicke_Material_D, 0 + F_1 / 2)   'Der Punkt unten links des Mauerwerkes
        Punkt(61) = New Vector2(0 + Breite, 0 + F_1 / 2) 'Der Punkt unten rechts des Mauerwerkes
        ' Likewise, 60 to 65 extends DB_offset above C + D and DB_offset to the left of M_1 + D.
        Punkt(62) = New Vector2(0 + Breite, 0 + Dicke_Material_C + Dicke_Material_D + DB_offset) 'Der Punkt unten rechts des Mauerwerkes
        Punkt(63) = New Vector2(0 + M_1 + Dicke_Material_D - DB_offset, 0 + Dicke_Material_C + Dicke_Material_D + DB_offset) 'Der Punkt unten links der Dämmung
        Punkt(64) = New Vector2(0 + M_1 + Dicke_Material_D - DB_offset, 0 + Dicke_Material_C + Dicke_Material_D) 'Der Punkt unten links der Dämmung
        Punkt(65) = New Vector2(0 + M_1 + Dicke_Material_D, 0 + Dicke_Material_C + Dicke_Material_D) 'Der Punkt unten links der Dämmung

        '#################################################
        'Formeln zur Findung der Punkte für die vertikale "Axial" Horizontalschnitt
        '#################################################
        Punkt(200) = New Vector2(0 - Breite / 2, 0 - Dicke_Material_B - Dicke_Material_A)  'Der Punkt auf der Linkkante der senkrechte Vertikalschnitt in der Mitte der Materialbereich
        Punkt(201) = New Vector2(0 - Breite / 2, 0 + Dicke_Material_C + Dicke_Material_D)   'Der Punkt auf der Linkkante der senkrechte Vertikalschnitt in der Mitte der Materialbereich ans Ende der Materialbereich

        '#################################################
        'Formeln zur Findung der Punkte für die waagerechte "Tangential" Vertikalschnitt
        '#################################################
        Punkt(202) = New Vector2(0 + Breite / 2, 0 - F_1 / 2)  'Der Punkt auf der Rechtskannte der senkrechte Vertikalschnitt in der Mitte der Materialbereich
        Punkt(203) = New Vector2(0 + Breite / 2, 0 + F_1 / 2)  'Der Punkt auf der Rechtskannte der senkrechte Vertikalschnitt in der Mitte der Materialbereich ans Ende der Materialbereich

        '#################################################
        ' Die Mitte der oberen Material
        '#################################################
        Punkt(210) = New Vector2(0, -0.6)  'Die Textposition
        Punkt(212) = New Vector2(0, 0.6)  'Die Textposition
        ' The pairs 220/221 and 222/223 each lie Breite apart on the line y = C + D, one pair left
        ' and one right of x = 0. With Breite = 1 both lengths are 1 m.
        Punkt(220) = New Vector2(Punkt(33).x, Punkt(33).y) 'Der Punkt für der Kette (vertikal)
        Punkt(221) = New Vector2(Punkt(1).x, Punkt(33).y) 'Der Punkt für der Kette (vertikal)
        Punkt(222) = New Vector2(Punkt(1).x, Punkt(33).y) 'Der Punkt für der Kette (horizontal)
        Punkt(223) = New Vector2(Punkt(43).x, Punkt(33).y) 'Der Punkt für der Kette (horizontal)

        'Der erste Punkt für die Nummerierung der Materialschichten
        Punkt(240) = New Vector2(0 - Breite / 2 + 0.1, Punkt(13).y + Dicke_Material_A / 2)    'Der Punkt auf dem ersten Materialschicht
        Punkt(241) = New Vector2(0 - Breite / 2 + 0.1, Punkt(13).y - 0.2) 'Die Punkt für die Fahne

        'Der zweite Punkt für die Nummerierung der Materialschichten
        Punkt(242) = New Vector2(0 - Breite / 2 + 0.18, Punkt(13).y + Dicke_Material_A + (Dicke_Material_B / 2)) 'Der Punkt auf dem zweiten Materialschicht
        Punkt(243) = New Vector2(0 - Breite / 2 + 0.18, Punkt(13).y - 0.2)    'Die Punkt für die Fahne

        'Der dritte Punkt für die Nummerierung der Materialschichten
        Punkt(244) = New Vector2(0 - Breite / 2 + 0.26, Punkt(13).y + Dicke_Material_A + Dicke_Material_B + (Dicke_Material_C / 2)) 'Der Punkt auf dem dritten Materialschicht
        Punkt(245) = New Vector2(0 - Breite / 2 + 0.26, Punkt(13).y - 0.2)    'Die Punkt für die Fahne

        'Der vierte Punkt für die Nummerierung der Materialschichten
        Punkt(246) = New Vector2(0 - Breite / 2 + 0.34, Punkt(13).y + Dicke_Material_A + Dicke_Material_B + Dicke_Material_C + (Dicke_Material_D / 2)) 'Der Punkt auf dem vierten Materialschicht
        Punkt(247) = New Vector2(0 - Breite / 2 + 0.34, Punkt(13).y - 0.2)    'Die Punkt für die Fahne

        'Der fünfte Punkt für die Nummerierung der Materialschichten
        Punkt(248) = New Vector2(0 + Breite / 2 + 0.1, Punkt(41).y + F_1 / 2)    'Der Punkt auf dem fünften Materialschicht
        Punkt(249) = New Vector2(0 + Breite / 2 + 0.1, Punkt(13).y - 0.2)    'Die Punkt für die Fahne
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221)) 'Die Wirkunglänge (vertikal)
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223)) 'Die Wirkunglänge (horizontal)

    End Sub
End Class
