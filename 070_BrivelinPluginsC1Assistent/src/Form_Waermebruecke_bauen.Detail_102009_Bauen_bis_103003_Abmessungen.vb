Imports Microsoft.VisualBasic.Compatibility
Imports Brivelin
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyPlugIn
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.PrilaZo
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Standard-Materialien

    'Sturz über Wärmedämmung wird mit dieser Zwischenschicht gerechnet. Sie hat zwischen 20 und 25 cm Bauhöhe....
    'Sollte die Dämmung hinter dem Mauerwerk aufhören, so entsteht an der Ecke eine kleine Luftschicht
    'Diese ist ebenfalls über dem Fenster und liegt beim Flachsturz bei ca 1 bis 6cm unter der Oberkannte des Sturzes.
    'Temperaturuntersuchungen zeigen, dass die Ausmauerung nach oben mit den Leichtlochbausteinen das Temperaturniveau nach oben hin weiter verändert

    'Parameter für Bereiche

    'Temperatur - und rSi - Punkte

    'Wirskungslängen für U-Wert-Berechnung


#Region "102.009"

    ''' <summary>
    ''' Builds the detail from the prepared points. Any exception is reported with its stack trace
    ''' and leaves the form open; the form closes only after every step succeeded.
    ''' </summary>
    Private Sub Detail_102009_Bauen()

        Try
            '===============================
            Dim NrAuswahl As Integer

            ' The item data, not the list position, decides the mode: 0 and 1 give a psi
            ' calculation, 2 gives a U calculation.
            NrAuswahl = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            '========================================================================
            'Profil des Bauproduktes mit Punkten gemäss Detailhandbuch festlegen
            '========================================================================
            Detail_102009_Abmessungen()

            '====================================================================
            'Detailobjekt bauen
            '====================================================================

            'erstmal die Detailansicht holen
            Dim view As CyCore.IView = CyCore.Application.ActiveView

            'dann das Detailobjekt mit der halben Mesh-Grösse anlegen
            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

            ' Without a detail the form stays open and no message is shown.
            If Detail Is Nothing Then Exit Sub

            'Materialien finden
            Dim Material_1 As IAECMaterial
            Dim Material_2 As IAECMaterial
            Dim Material_3 As IAECMaterial
            Dim Material_4 As IAECMaterial
            Dim Material_5 As IAECMaterial
            Dim Material_6 As IAECMaterial
            Dim Material_7 As IAECMaterial

            ' Selector indices do not run in step with the material numbers: Material_2 and
            ' Material_3 both come from selector 2, Material_6 from selector 6 and Material_7 from
            ' selector 0.
            Material_1 = Auswahl_Material(1).AecMaterial 'aus dem Selektionsarray holen
            Material_2 = Auswahl_Material(2).AecMaterial
            Material_3 = Auswahl_Material(2).AecMaterial
            Material_4 = Auswahl_Material(3).AecMaterial
            Material_5 = Auswahl_Material(4).AecMaterial
            Material_6 = Auswahl_Material(6).AecMaterial
            Material_7 = Auswahl_Material(0).AecMaterial

            'Materialflächen verteilen
            Dim Wandpfad(9) As CyMath.Geo2D.Poly2

            'Estrich
            Wandpfad(1) = New CyMath.Geo2D.Poly2
            Wandpfad(1).AddPoint(Punkt(5)) 'unten links
            Wandpfad(1).AddPoint(Punkt(6)) 'oben links
            Wandpfad(1).AddPoint(Punkt(9)) 'oben rechts
            Wandpfad(1).AddPoint(Punkt(3)) 'unten rechts
            Detail.CreateHeatArea(Wandpfad(1), Material_1, False, 1, False)

            'Dämmung
            Wandpfad(2) = New CyMath.Geo2D.Poly2
            Wandpfad(2).AddPoint(Punkt(1)) 'unten links
            Wandpfad(2).AddPoint(Punkt(2)) 'oben links
            Wandpfad(2).AddPoint(Punkt(8)) 'oben rechts
            Wandpfad(2).AddPoint(Punkt(5)) 'unten rechts
            Detail.CreateHeatArea(Wandpfad(2), Material_2, False, 0, False)

            'Dämmung in 2 Stücken dem Detail hinzufügen
            Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            Wandpfad(3) = New CyMath.Geo2D.Poly2
            Wandpfad(3).AddPoint(Punkt(6)) 'unten links
            Wandpfad(3).AddPoint(Punkt(8)) 'oben links
            Wandpfad(3).AddPoint(Punkt(4)) 'oben rechts
            Wandpfad(3).AddPoint(Punkt(9)) 'unten rechts
            Detail.CreateHeatArea(Wandpfad(3), Material_3, False, 1, False)

            Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))

            'Dämmung folgt nicht bis nach unten
            Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))

            'Sturz, Flacher
            'momentan in Kombination mit dem Putz darüber, der kleinen Luftschicht und dem Fenster im Norm-Format

            'Sturz
            Wandpfad(8) = New CyMath.Geo2D.Poly2
            Wandpfad(8).AddPoint(Punkt(51)) 'unten links von Block K814
            Wandpfad(8).AddPoint(Punkt(52)) 'oben links von Block K814
            Wandpfad(8).AddPoint(Punkt(53)) 'oben rechts von Block K814
            Wandpfad(8).AddPoint(Punkt(54)) 'unten rechts von Block K814
            Wandpfad(8).AddPoint(Punkt(55))
            Wandpfad(8).AddPoint(Punkt(56))
            Detail.CreateHeatArea(Wandpfad(8), Material_4, False, 2, False)

            Wandpfad(9) = New CyMath.Geo2D.Poly2
            Wandpfad(9).AddPoint(Punkt(50)) 'unten links von Block K814
            Wandpfad(9).AddPoint(Punkt(51)) 'oben links von Block K814
            Wandpfad(9).AddPoint(Punkt(56)) 'oben rechts von Block K814
            Wandpfad(9).AddPoint(Punkt(57)) 'Schulterecke unten rechts
            Wandpfad(9).AddPoint(Punkt(58)) 'oberste Ecke oben rechts
            Wandpfad(9).AddPoint(Punkt(59)) 'Ecke Verzahnung links unten
            Wandpfad(9).AddPoint(Punkt(60)) 'allgmeiner Punkt 60 auf dem Putz
            Detail.CreateHeatArea(Wandpfad(9), Material_7, True, 2, False)

            'Fenster verteilen
            Dim Wandpfad_2(1) As CyMath.Geo2D.Poly2

            'Luftschicht oben
            Wandpfad_2(0) = New CyMath.Geo2D.Poly2
            Wandpfad_2(0).AddPoint(Punkt(30)) 'oben rechts
            Wandpfad_2(0).AddPoint(Punkt(31)) 'oben links
            Wandpfad_2(0).AddPoint(Punkt(32)) 'unten links
            Wandpfad_2(0).AddPoint(Punkt(33)) 'unten rechts

            ' From here on Material_1 holds the selector-0 material, the same one as Material_7.
            ' The air layers below are built with it, not with the screed material.
            Material_1 = Auswahl_Material(0).AecMaterial 'aus dem Selektionsarray holen
            Detail.CreateHeatArea(Wandpfad_2(0), Material_1, True, 2, False)

            'Luftschicht links
            Wandpfad_2(1) = New CyMath.Geo2D.Poly2
            Wandpfad_2(1).AddPoint(Punkt(40)) 'oben rechts
            Wandpfad_2(1).AddPoint(Punkt(41)) 'oben links
            Wandpfad_2(1).AddPoint(Punkt(42)) 'unten links
            Wandpfad_2(1).AddPoint(Punkt(43)) 'unten rechts
            Wandpfad_2(1).AddPoint(Punkt(44)) 'unten rechts
            Wandpfad_2(1).AddPoint(Punkt(45)) 'unten rechts
            Detail.CreateHeatArea(Wandpfad_2(1), Material_1, True, 2, False)

            Dim Wandpfad_3(3) As CyMath.Geo2D.Poly2


            '420/580/350, einschalig
            Wandpfad_3(0) = New CyMath.Geo2D.Poly2
            Wandpfad_3(0).AddPoint(Punkt(20)) 'oben rechts
            Wandpfad_3(0).AddPoint(Punkt(21)) 'oben links
            Wandpfad_3(0).AddPoint(Punkt(22)) 'unten links
            Wandpfad_3(0).AddPoint(Punkt(23)) 'unten rechts

            Detail.CreateHeatArea(Wandpfad_3(0), Material_6, False, 2, True)

            Wandpfad_3(2) = New CyMath.Geo2D.Poly2
            Wandpfad_3(2).AddPoint(Punkt(70)) 'oben rechts
            Wandpfad_3(2).AddPoint(Punkt(71)) 'oben links
            Wandpfad_3(2).AddPoint(Punkt(72)) 'unten links
            Wandpfad_3(2).AddPoint(Punkt(73)) 'unten rechts
            Detail.CreateHeatArea(Wandpfad_3(2), Material_5, False, 1, False)

            Daemmung_einfuegen(Detail, Punkt(70), Punkt(73), Punkt(71))


            Wandpfad_3(3) = New CyMath.Geo2D.Poly2
            Wandpfad_3(3).AddPoint(Punkt(74)) 'oben rechts
            Wandpfad_3(3).AddPoint(Punkt(75)) 'oben links
            Wandpfad_3(3).AddPoint(Punkt(76)) 'unten links
            Wandpfad_3(3).AddPoint(Punkt(77)) 'unten rechts
            Detail.CreateHeatArea(Wandpfad_3(3), Material_5, False, 1, False)

            Daemmung_einfuegen(Detail, Punkt(74), Punkt(77), Punkt(75))

            '====================================================================
            'Grenzbedingungen einsetzen
            '====================================================================

            Dim Waermeuebergangspfad(3) As CyMath.Geo2D.Poly2

            'außen rSi nach Situation. Linke Abfolge etwas variabel, da Workarounds für das Einsetzen der Wärmeübergangsbedingungen
            Waermeuebergangspfad(0) = New CyMath.Geo2D.Poly2
            ' Punkt(55) also opens the ground boundary below, so the exterior and ground
            ' conditions meet at that corner. It must stay an end point of this path.
            Waermeuebergangspfad(0).AddPoint(Punkt(55))
            Waermeuebergangspfad(0).AddPoint(Punkt(43))
            Waermeuebergangspfad(0).AddPoint(Punkt(42))
            Waermeuebergangspfad(0).AddPoint(Punkt(41))
            Waermeuebergangspfad(0).AddPoint(Punkt(40))
            Waermeuebergangspfad(0).AddPoint(Punkt(45))

            Detail.CreateHeatBoundary(BoundaryType.outside, Waermeuebergangspfad(0), RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            'Innen rSi nach Situation
            Waermeuebergangspfad(1) = New CyMath.Geo2D.Poly2
            Waermeuebergangspfad(1).AddPoint(Punkt(23))
            ' Punkt(1) ends this interior run and starts the next one, so the two interior
            ' conditions meet at the origin.
            Waermeuebergangspfad(1).AddPoint(Punkt(1))

            Detail.CreateHeatBoundary(BoundaryType.inside, Waermeuebergangspfad(1), RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Innen rSi nach Situation
            Waermeuebergangspfad(2) = New CyMath.Geo2D.Poly2
            Waermeuebergangspfad(2).AddPoint(Punkt(1))
            Waermeuebergangspfad(2).AddPoint(Punkt(3))

            Detail.CreateHeatBoundary(BoundaryType.inside, Waermeuebergangspfad(2), RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

            'erdreich Boden
            Waermeuebergangspfad(3) = New CyMath.Geo2D.Poly2
            Waermeuebergangspfad(3).AddPoint(Punkt(55))
            Waermeuebergangspfad(3).AddPoint(Punkt(56))
            Waermeuebergangspfad(3).AddPoint(Punkt(51))
            Waermeuebergangspfad(3).AddPoint(Punkt(50))


            Detail.CreateHeatBoundary(BoundaryType.rsG, Waermeuebergangspfad(3), RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            'Abschnitte für U-Wert-Berechnung
            Detail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1.0)
            ' Both sections read Wirkungslaenge(1) and (2), so the dimension step above has to
            ' fill them before this point.
            Detail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6)

            '=========================================================================================================================
            'Berechnungsart wählen
            Select Case NrAuswahl
                ' Any other item data leaves CalculationType as the new detail was created.
                Case 0, 1
                    Detail.CalculationType = eCalculationType.psi

                Case 2
                    Detail.CalculationType = eCalculationType.U
            End Select

            '=========================================================================================================================
            'Positionsmasse einfügen:

            'Aussen - Innenmass
            If NrAuswahl >= 0 And NrAuswahl <= 1 Then 'Aussen - Innenmass nie bei Berechnung des U-Wertes, nur bei psi-Wert-Berechnung
                Masskette_einfuegen(Detail, Punkt(120), Punkt(121), -0.3, "AAW")
                Masskette_einfuegen(Detail, Punkt(122), Punkt(123), 0.3, "Abf")
            End If

            '=========================================================================================================================
            'Text einfügen - per Textfeld

            'Text mit Namensgebung ABerechnungsart über die Konstruktion
            Text_einfuegen(Detail, Punkt(110), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(Detail, Punkt(111), My.Resources.Name_Auswahl_102_009, HAlignment.Center)

            '=========================================================================================================================
            'Fahne mit Nummerierung einfügen
            If Beschriftung = True Then
                Fahne_einfuegen(Detail, Punkt(140), Punkt(141), "1", "SN")
                Fahne_einfuegen(Detail, Punkt(142), Punkt(143), "2", "SN")
                Fahne_einfuegen(Detail, Punkt(144), Punkt(145), "3", "SN")
                Fahne_einfuegen(Detail, Punkt(148), Punkt(149), "6", "WO")
                Fahne_einfuegen(Detail, Punkt(152), Punkt(153), "4", "OW")
            End If

            '=========================================================================================================================
            'Ansicht aktuallisieren
            Detail.ZoomAll()

            'Anzeige aktualisieren
            CyCore.Application.OnMdiChildActivate((Detail.ParentView))
            ' Reached only when nothing above threw, so a failed build keeps the form and its
            ' entries.
            Me.Close()


        Catch ex As Exception
            ' Message and stack trace are shown together, and nothing created before the failure
            ' is removed.
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' AnzahlAuswahl drives the field activation and the preset loop together, so it may not exceed
    ''' the upper bound of Material (10).
    ''' </summary>
    Private Sub Detail_103003_Setzen()

        Dim AnzahlAuswahl As Integer

        'Berechnen Kombobox vorbelegen und sperren etc.
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Materialauswahlfelder aktivieren
        AnzahlAuswahl = 8
        Materialauswahl_aktivieren(AnzahlAuswahl)

        'Materialdickenfelder aktivieren
        Materialdicke_aktivieren(AnzahlAuswahl)

        '===================================================================================================
        'Materialien vorbelegen

        Dim Material(10) As IAECMaterial

        ' Slots 4 and 6 both start with the plaster material; slot 4 sets Dicke_Putz and slot 6
        ' sets Dicke_Putz_2 in the layout.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_Flachsturz)

        'Materialauswahlfelder vorbelegen
        For i As Integer = 1 To AnzahlAuswahl
            ' Only entries 1 to AnzahlAuswahl are preset; entry 0 keeps whatever it held.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next


        '===================================================================================================
        'Abmessungen vorbelegen
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        ' Fields 7 and 8 get zero for all three values.
        Materialdicke_7_setzen(0.0, 0.0, 0.0)
        Materialdicke_8_setzen(0.0, 0.0, 0.0)

        '===================================================================================================
        'Vorschau Bild einsetzen

        Vorlage_Vorschau(103003)


    End Sub
    Private Sub Detail_103003_Vorschau()

        ' The path is relative to the application directory. FromFile throws when the file is
        ' missing and keeps the file locked while the image is held.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103003.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    Private Sub Detail_103003_Abmessungen()

        Dim Dicke_Estrich, Dicke_Daemmung, Dicke_Stahlbeton, Dicke_Putz, Dicke_Mauerwerk, Dicke_Putz_2 As Double
        Dim B1, B2, B3, B4, B5 As Double
        Dim Fensterbreite As Double

        ' CSng parses the control text with the current culture and is then widened to Double, so
        ' the values carry single precision. Empty or unparsable text throws here.
        Dicke_Estrich = CSng(Dicke_Material_1.Text)
        Dicke_Daemmung = CSng(Dicke_Material_2.Text)
        Dicke_Stahlbeton = CSng(Dicke_Material_3.Text)
        Dicke_Putz = CSng(Dicke_Material_4.Text)
        Dicke_Mauerwerk = CSng(Dicke_Material_5.Text)
        Dicke_Putz_2 = CSng(Dicke_Material_6.Text)
        ' B1 to B5 are fixed and do not follow any user entry.
        B1 = 0.07 'Halbe Wandhöhe
        B2 = 0.03 'SturzMitte ab Unterkannte Raum
        B3 = 0.25 'Höhe aussenliegende Schicht, z.B. Putz
        B4 = 0.11 'Breite der Verzahnung im Stturz Block K814, David-Stahlstein et cetera.
        B5 = 0.07 'Höhe der Oberkannte der Verzahnung im Sturz Block K814, David-Stahlstein et cetera. ab Unterkannte des Blockes.

        'Berechnete Abmessungen
        If (Dicke_Putz + Dicke_Mauerwerk + Dicke_Putz_2) * 3 > 1 Then 'Gibt die zweifache Wirkungslänge des Sturzes an dessen Ende frei.. Oder mindestens 3 mal Breite der definierten temperaturbestimmenden Punkte (Fenster, Fassade, Dek)
            Fensterbreite = (Dicke_Putz + Dicke_Mauerwerk + Dicke_Putz_2) * 3
        Else
            Fensterbreite = 1.0
        End If
        '========================================================================================================================================
        'Die Konstruktion gemäss Detailhandbuch zusammensetzen
        'projektspezifisches Dämmplatten- und Fensterminimum, normgemäss 2 cm, besser 10 cm breit einsetzen
        '========================================================================================================================================

        'Punkte gemäss Masstabelle (Datei: Masstabelle) eintragen.
        ReDim Punkt(300)

        'rsi und Temp. Punkte
        ReDim Wirkungslaenge(2)

        'Wandstärke, rSi masspunkt (Hilfspunkt)
        Punkt(1) = New Vector2(0.0, 0.0)
        ' With the presets 0.05 and 0.05 this corner lies at y = -0.10.
        Punkt(2) = New Vector2(0.0, -Dicke_Estrich - Dicke_Daemmung)

        'Diese Punkte sind als Hilfspunkte für die Stützlinien wichtig ( des Psi-Wertberechnungbereiches)
        'Wandstärke, rSi masspunkt (Hilfspunkt)
        Punkt(3) = New Vector2(Fensterbreite, 0.0)
        Punkt(4) = New Vector2(Fensterbreite, -Dicke_Estrich - Dicke_Daemmung)

        'Wandhöhen, Dämmungsschichten, Putzschichten, Estrich
        Punkt(5) = New Vector2(0.02, 0.0)
        Punkt(6) = New Vector2(0.02, -Dicke_Estrich)
        ' Punkt(7) and Punkt(10) split the insulation at half its depth.
        Punkt(7) = New Vector2(0.02, -Dicke_Estrich - Dicke_Daemmung / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(9) = New Vector2(Fensterbreite, -Dicke_Estrich)
        Punkt(10) = New Vector2(Fensterbreite, -Dicke_Estrich - Dicke_Daemmung / 2)

        'Sturz, z.Bsp KISO
        Punkt(20) = Punkt(2)
        ' The wall part rises above the origin by Fensterbreite. Punkt(20), Punkt(30), Punkt(33),
        ' Punkt(40) and Punkt(43) reuse earlier points, so adjacent layers meet on identical
        ' coordinates.
        Punkt(21) = New Vector2(-Dicke_Putz, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(22) = New Vector2(-Dicke_Putz, Fensterbreite)
        Punkt(23) = New Vector2(0.0, Fensterbreite)

        'Luftschicht zur nächsten Öffnung
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(32) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, Fensterbreite)
        Punkt(33) = Punkt(22)

        'Luftschicht zur nächsten Öffnung
        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(42) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, Fensterbreite)
        Punkt(43) = Punkt(32)

        'Sturz , Variante nun flach etc.
        'Letzter Punkt: MAssgebinder masspunkt, bestimmt rsi-Wert
        'erster Punkt bestimmt Fenstertemperatur
        Punkt(50) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(51) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        ' Dicke_Putz_2 is also applied vertically here, below the B3 layer.
        Punkt(52) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 - Dicke_Putz_2)
        Punkt(53) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 - Dicke_Putz_2)
        Punkt(54) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)
        Punkt(55) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)

        'Flacher Sturz, Variante 2 Sturz
        'Letzter Punkt: MAssgebinder masspunkt, bestimmt rsi-Wert
        'erster Punkt bestimmt Fenstertemperatur
        Punkt(60) = New Vector2(0.0, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(61) = New Vector2(-Dicke_Putz, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(62) = New Vector2(-Dicke_Putz, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)
        Punkt(63) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4 + B5, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)
        Punkt(64) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4 + B5, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 - Dicke_Putz)
        Punkt(65) = New Vector2(0.0, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 - Dicke_Putz)

        'Temperaturpunkte in der Fläche der einfallenden Steine definieren
        Punkt(70) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4 + B5, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)
        Punkt(71) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)
        ' These two points extend downward by Fensterbreite below the concrete.
        Punkt(72) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite)
        Punkt(73) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4 + B5, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite)

        'Temperaturpunkte im Sturz
        Punkt(80) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(81) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 / 2)
        Punkt(82) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)

        Punkt(83) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk / 2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)
        Punkt(84) = New Vector2(-Dicke_Putz, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3)

        Punkt(85) = New Vector2(-Dicke_Putz, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 / 2)
        Punkt(86) = New Vector2(-Dicke_Putz, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        Punkt(87) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk / 2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - B3 / 2)

        'Schnittlinien für U-Wert-Berechnung, WWerte werden zur horizontalen gezeichnet.
        Punkt(100) = Punkt(4)
        ' With the presets, x = -0.01 - 0.3 + 0.07 + 0.03 = -0.21.
        Punkt(101) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1 + B2, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(102) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1 + B2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(103) = New Vector2(Fensterbreite, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        'Position Höhen
        Punkt(120) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(121) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1 + B2, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(122) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1 + B2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(123) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)


        'Position Breiten
        Punkt(130) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(131) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(132) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk + B1, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)
        Punkt(133) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)


        'Position Wand in Öffnungsrichtung
        Punkt(140) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(141) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung)
        Punkt(142) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        Punkt(143) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton)

        'Mittelpunkte für die Beschriftung
        Punkt(200) = New Vector2(0.0, Fensterbreite / 2)
        Punkt(201) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2, Fensterbreite / 2)
        Punkt(202) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4 + B5, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite / 2)
        Punkt(203) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite / 2)
        Punkt(210) = New Vector2(Fensterbreite / 2, Fensterbreite / 2)
        Punkt(211) = New Vector2(Fensterbreite / 2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite / 2)

        ' Midway between the outermost face and Punkt(3), 0.3 above the top of the wall part.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)


        'Positionskommentare einsetzen
        Punkt(220) = New Vector2(Punkt(51).x, Punkt(62).y)
        Punkt(221) = New Vector2(Punkt(51).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(51).x, Punkt(73).y)
        Punkt(223) = New Vector2(Punkt(51).x, Punkt(62).y)

        ' The three leader points step right by 0.08 from layer to layer (0.1, 0.18, 0.26), and
        ' the same steps are used upward for the wall layers below.
        Punkt(240) = New Vector2(Fensterbreite / 2 + 0.1, Punkt(3).y - Dicke_Estrich / 2)
        Punkt(241) = New Vector2(Fensterbreite / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Fensterbreite / 2 + 0.18, Punkt(3).y - Dicke_Estrich - Dicke_Daemmung / 2)
        Punkt(243) = New Vector2(Fensterbreite / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Fensterbreite / 2 + 0.26, Punkt(3).y - Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton / 2)
        Punkt(245) = New Vector2(Fensterbreite / 2 + 0.26, Punkt(3).y + 0.2)
        Punkt(246) = New Vector2(Punkt(1).x - Dicke_Putz / 2, Fensterbreite / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Fensterbreite / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Dicke_Putz - Dicke_Mauerwerk / 2, Fensterbreite / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Fensterbreite / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 / 2, Fensterbreite / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Fensterbreite / 2 + 0.26)
        Punkt(252) = New Vector2(-Dicke_Putz - Dicke_Mauerwerk - Dicke_Putz_2 + B4 + B5 / 2, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite / 2 - 0.2)
        Punkt(253) = New Vector2(Punkt(73).x + 0.15, -Dicke_Estrich - Dicke_Daemmung - Dicke_Stahlbeton - Fensterbreite / 2 - 0.2)

        'Wirkungslängen für U-Wert-Berechnung
        Wirkungslaenge(1) = Fensterbreite + Dicke_Estrich + Dicke_Daemmung + Dicke_Stahlbeton + B3
        ' Fensterbreite is at least 1.0 and B3 is 0.25, so this length stays positive (0.75 with
        ' the defaults).
        Wirkungslaenge(2) = Fensterbreite - B3 'kann verkürzt werden


    End Sub

#End Region


End Class
