' Builds thermal-bridge details from shared form state, with one group of routines per detail
' number. Setzen routines prepare calculation options, material selectors and thickness fields,
' and Vorschau routines show a preview image. Abmessungen routines turn the entered thicknesses
' into the shared Punkt coordinate array and the Wirkungslaenge lengths. Bauen routines read those
' arrays by index to place heat areas, insulation, boundaries, U-value sections, dimension chains,
' labels and flags in a new PsiTherm view. The indices an Abmessungen routine fills and the ones
' its Bauen routine reads must therefore agree, and Abmessungen must run before Bauen touches
' Punkt.
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '--- Globale Variablen -------------------------------------------

    '-----------------------------------------------------------------
#Region "109008 Innenecke (EG/OG-Decke) gedaemmt"

    ''' <summary>
    ''' Creates the PsiTherm detail for 109008 in one pass: it reads the calculation type,
    ''' recomputes the geometry, adds areas, insulation, boundaries, U-value sections, dimensions,
    ''' labels and optional flags, then shows the view and closes the form; any exception is shown
    ''' in a message box and leaves the form open.
    ''' </summary>
    Private Sub Detail_109008_Bauen()

        Try

            ' GetItemData returns the integer stored with the selected combo entry rather than its
            ' position; this value picks the CalculationType and decides whether dimension chains
            ' are drawn further down.
            Dim Berechnungsart As Integer = Microsoft.VisualBasic.Compatibility.VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Parameter berechnen
            Detail_109008_Abmessungen()

            ' Detail_109008_Abmessungen has to run before this point, because it refills the
            ' shared Punkt and Wirkungslaenge arrays that every call below reads by index.
            Dim view As CyCore.IView = CyCore.Application.ActiveView

            Dim psiDetail As PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

            ' A Nothing result ends the routine without a message, and since Me.Close is never
            ' reached the form stays open.
            If psiDetail Is Nothing Then
                Return
            End If

            ' Materialien definieren
            Dim AECMaterial_DD_Putz As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            ' Materials are taken from the selectors by index; selector 2 feeds two variables and
            ' Auswahl_Material_unsichtbar(3) feeds two more, so each of those pairs always holds
            ' the same material, and the CreateHeatArea calls below decide which polygon gets
            ' which material.
            Dim AECMaterial_DD_Mauerwerk_01 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim AECMaterial_DD_Mauerwerk_02 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim AECMaterial_DD_Hinterfuellung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim AECMaterial_DD_Stahlbeton As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim AECMaterial_DD_Waermedaemmung As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Aecmaterial_DD_Randfuge As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            Dim AECMaterial_DD_Luftschicht As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            Dim AECMaterial_DD_Fussboden As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(8).AecMaterial
            Dim AECMaterial_DD_Raum_unsichtbar_Innen_Aussen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial

            Dim AECMaterial_DD_Raum_unsichtbar As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial
            Dim AECMaterial_DD_Raum_unsichtbar_Innen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            ' Material definieren Mauerwerk
            ' Waermefluss-Flaeche hinzufuegen
            Dim PolyMauerwerk_01 As New CyMath.Geo2D.Poly2
            ' Corners are added in outline order from Punkt; CreateHeatArea then registers the
            ' closed polygon with its material and a mesh density that varies per area between
            ' Coarse, Normal and Fine.
            PolyMauerwerk_01.AddPoint(Punkt(5))
            PolyMauerwerk_01.AddPoint(Punkt(6))
            PolyMauerwerk_01.AddPoint(Punkt(9))
            PolyMauerwerk_01.AddPoint(Punkt(3))
            psiDetail.CreateHeatArea(PolyMauerwerk_01, AECMaterial_DD_Putz, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            Dim PolyMauerwerk_02 As New CyMath.Geo2D.Poly2
            PolyMauerwerk_02.AddPoint(Punkt(1))
            PolyMauerwerk_02.AddPoint(Punkt(2))
            PolyMauerwerk_02.AddPoint(Punkt(8))
            PolyMauerwerk_02.AddPoint(Punkt(5))
            psiDetail.CreateHeatArea(PolyMauerwerk_02, AECMaterial_DD_Mauerwerk_01, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)

            'Dämmung von Mauerwerk
            Daemmung_einfuegen(psiDetail, Punkt(1), Punkt(2), Punkt(5))

            ' Material definieren Deckenbeton
            ' Waermefluss-Flaeche hinzufuegen
            Dim PolyStahlbeton As New CyMath.Geo2D.Poly2
            PolyStahlbeton.AddPoint(Punkt(6))
            PolyStahlbeton.AddPoint(Punkt(8))
            PolyStahlbeton.AddPoint(Punkt(4))
            PolyStahlbeton.AddPoint(Punkt(9))
            psiDetail.CreateHeatArea(PolyStahlbeton, AECMaterial_DD_Mauerwerk_02, False, PlugIns.PsiTherm.eMeshDensity.Normal, False)

            'Dämmung von Fugenmörtel
            Daemmung_einfuegen(psiDetail, Punkt(8), Punkt(4), Punkt(10))
            ' Daemmung_einfuegen is called here with three points and further down with four,
            ' always with corners taken from Punkt.
            Daemmung_einfuegen(psiDetail, Punkt(7), Punkt(10), Punkt(9))

            ' Material definieren Deckenbeton
            'Waermefluss-Flaeche hinzufügen
            Dim Polystahlbeton_oben As New CyMath.Geo2D.Poly2
            Polystahlbeton_oben.AddPoint(Punkt(20))
            Polystahlbeton_oben.AddPoint(Punkt(21))
            Polystahlbeton_oben.AddPoint(Punkt(22))
            Polystahlbeton_oben.AddPoint(Punkt(23))
            Polystahlbeton_oben.AddPoint(Punkt(24))
            Polystahlbeton_oben.AddPoint(Punkt(25))
            ' This is the only six-cornered area, built from Punkt(20) to Punkt(25) in order; its
            ' edge Punkt(24)-Punkt(25) is reused below as the first inside boundary.
            psiDetail.CreateHeatArea(Polystahlbeton_oben, AECMaterial_DD_Hinterfuellung, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            ' Waermefluss-Flaeche hinzufügen
            ' Polygon für das Mauerwerk (Vermauerungsverband) erzeugen
            Dim PolyMauerwerk_unten_01 As New CyMath.Geo2D.Poly2
            PolyMauerwerk_unten_01.AddPoint(Punkt(30))
            PolyMauerwerk_unten_01.AddPoint(Punkt(37))
            PolyMauerwerk_unten_01.AddPoint(Punkt(38))
            PolyMauerwerk_unten_01.AddPoint(Punkt(35))
            psiDetail.CreateHeatArea(PolyMauerwerk_unten_01, AECMaterial_DD_Stahlbeton, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)

            ' Mauerwerk (Stein)
            Dim PolyMauerwerk_unten_00 As New CyMath.Geo2D.Poly2
            PolyMauerwerk_unten_00.AddPoint(Punkt(40))
            PolyMauerwerk_unten_00.AddPoint(Punkt(41))
            PolyMauerwerk_unten_00.AddPoint(Punkt(42))
            PolyMauerwerk_unten_00.AddPoint(Punkt(43))
            psiDetail.CreateHeatArea(PolyMauerwerk_unten_00, AECMaterial_DD_Waermedaemmung, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            ' Mauerwerk
            Dim PolyMauerwerk_Putz As New CyMath.Geo2D.Poly2
            PolyMauerwerk_Putz.AddPoint(Punkt(54))
            PolyMauerwerk_Putz.AddPoint(Punkt(55))
            PolyMauerwerk_Putz.AddPoint(Punkt(53))
            PolyMauerwerk_Putz.AddPoint(Punkt(50))
            ' Unlike the other areas, this one takes its material from the invisible selector
            ' list.
            psiDetail.CreateHeatArea(PolyMauerwerk_Putz, AECMaterial_DD_Raum_unsichtbar_Innen, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            'Dämmung oberen Fensterbrett
            Daemmung_einfuegen(psiDetail, Punkt(54), Punkt(50), Punkt(55), Punkt(53))

            ' Mauerwerk
            Dim PolyMauerwerk_Polystyrol As New CyMath.Geo2D.Poly2
            ' This polygon shares the edge Punkt(54)-Punkt(55) with PolyMauerwerk_Putz, so the two
            ' areas meet along that line, and each gets its own insulation call with the same four
            ' points reordered.
            PolyMauerwerk_Polystyrol.AddPoint(Punkt(54))
            PolyMauerwerk_Polystyrol.AddPoint(Punkt(55))
            PolyMauerwerk_Polystyrol.AddPoint(Punkt(52))
            PolyMauerwerk_Polystyrol.AddPoint(Punkt(51))
            psiDetail.CreateHeatArea(PolyMauerwerk_Polystyrol, AECMaterial_DD_Fussboden, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            'Dämmung unteren Fensterbrett
            Daemmung_einfuegen(psiDetail, Punkt(54), Punkt(51), Punkt(55), Punkt(52))

            ' Mauerwerk (Dämmung)
            Dim PolyMauerwerk_unten_02 As New CyMath.Geo2D.Poly2
            PolyMauerwerk_unten_02.AddPoint(Punkt(60))
            PolyMauerwerk_unten_02.AddPoint(Punkt(67))
            PolyMauerwerk_unten_02.AddPoint(Punkt(68))
            PolyMauerwerk_unten_02.AddPoint(Punkt(65))
            psiDetail.CreateHeatArea(PolyMauerwerk_unten_02, AECMaterial_DD_Luftschicht, False, PlugIns.PsiTherm.eMeshDensity.Coarse, False)

            ' oberes Fensterbrett
            Dim PolyFensterbrett_oben As New CyMath.Geo2D.Poly2
            PolyFensterbrett_oben.AddPoint(Punkt(70))
            PolyFensterbrett_oben.AddPoint(Punkt(71))
            PolyFensterbrett_oben.AddPoint(Punkt(72))
            PolyFensterbrett_oben.AddPoint(Punkt(73))
            psiDetail.CreateHeatArea(PolyFensterbrett_oben, AECMaterial_DD_Fussboden, False, PlugIns.PsiTherm.eMeshDensity.Fine, False)

            ' Kernpunkte für Bilaterales-Obejekt
            Daemmung_einfuegen(psiDetail, Punkt(72), Punkt(73), Punkt(71), Punkt(70))

            ' Waermefluss-Randbedingungen hinzufuegen
            ' Polygon fuer den Waermefluss-Rand
            Dim PolyRBAussen_1 As New CyMath.Geo2D.Poly2
            ' The outside boundary is an open polyline 71-70-67 covering two edges; 71 and 70 are
            ' corners of PolyFensterbrett_oben and 67 is a corner of PolyMauerwerk_unten_02.
            PolyRBAussen_1.AddPoint(Punkt(71))
            PolyRBAussen_1.AddPoint(Punkt(70))
            PolyRBAussen_1.AddPoint(Punkt(67))
            ' Colour, text and the Psi and f temperature and Rs values for this boundary come from
            ' the RB_Aussen_1 form values.
            psiDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, PolyRBAussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            ' Polygon fuer den Waermefluss-Rand
            Dim PolyRBInnen_1 As New CyMath.Geo2D.Poly2
            PolyRBInnen_1.AddPoint(Punkt(24))
            PolyRBInnen_1.AddPoint(Punkt(25))
            psiDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRBInnen_1, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            ' Polygon fuer den Waermefluss-Rand
            Dim PolyRBInnen_2 As New CyMath.Geo2D.Poly2
            PolyRBInnen_2.AddPoint(Punkt(1))
            PolyRBInnen_2.AddPoint(Punkt(3))
            psiDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRBInnen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Neu 15.06.2012
            ' Polygon fuer den Waermefluss-Rand
            Dim PolyRBInnen_3 As New CyMath.Geo2D.Poly2
            ' PolyRBInnen_3 reuses every RB_Innen_2 setting, so the edges 1-3 and 1-37 carry
            ' identical inside conditions and meet at Punkt(1).
            PolyRBInnen_3.AddPoint(Punkt(1))
            PolyRBInnen_3.AddPoint(Punkt(37))
            psiDetail.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, PolyRBInnen_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Berechnungsart festlegen
            ' 0= kurz mit Uebergangswiderstaenden
            '    mit Uebergangswiderstaenden
            ' 1= kurz mit U-Wert und psi-Wert mit detaillierter Bauteilansicht
            ' 2= lang mit psi-Wert ohne detaillierte Bauteilansicht
            ' 3= lang mit Uebergangswiderstaenden

            Dim vBauteil_A1 As CyMath.Vector2
            Dim vBauteil_A2 As CyMath.Vector2
            Dim vBauteil_ANeu_A1 As CyMath.Vector2
            Dim vBauteil_ANeu_A2 As CyMath.Vector2

            ' Breite des Bauteils A einfügen
            vBauteil_A1 = Punkt(200)
            vBauteil_A2 = Punkt(201)

            ' Each U-value section runs between two Punkt entries under the name U1 or U2, with
            ' the matching Wirkungslaenge entry from the Abmessungen step as its length and 1.0 as
            ' the last argument.
            psiDetail.CreateUValueSection(vBauteil_A1, vBauteil_A2, "U1", Wirkungslaenge(1), 1.0)

            ' Breite des Bauteils A einfügen
            vBauteil_ANeu_A1 = Punkt(202)
            vBauteil_ANeu_A2 = Punkt(203)

            psiDetail.CreateUValueSection(vBauteil_ANeu_A1, vBauteil_ANeu_A2, "U2", Wirkungslaenge(2), 1.0)

            ' Value 2 selects the long detailed calculation and 0 or 1 the short one with two
            ' U-values; any other value, 3 included, leaves CalculationType as the new view set
            ' it.
            Select Case Berechnungsart

                Case 2
                    psiDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.tct_LongDetailed
                Case 0, 1
                    psiDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.tct_ShortWithTwoUValue3D

            End Select

            ' Aussendimensionen einfügen
            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                ' Dimension chains are drawn only for the short types 0 and 1, both offset by
                ' -0.15 from their two end points.
                Masskette_einfuegen(psiDetail, Punkt(220), Punkt(221), -0.15)
                Masskette_einfuegen(psiDetail, Punkt(222), Punkt(223), -0.15)
            End If

            ' Komponenten beschriften
            Text_einfuegen(psiDetail, Punkt(210), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.eCenter)
            ' Punkt(210) and Punkt(211) both receive the heated-side text, and Punkt(212) receives
            ' the detail name from resources.
            Text_einfuegen(psiDetail, Punkt(211), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.eCenter)
            Text_einfuegen(psiDetail, Punkt(212), My.Resources.Name_Auswahl_109_008, Torvolio.CyGUI.Drawing.HAlignment.eCenter)

            ' Beschriftung gates all eight flags; each joins two Punkt entries, is numbered 1 to 8
            ' and ends with SN or WO.
            If Beschriftung = True Then
                Fahne_einfuegen(psiDetail, Punkt(240), Punkt(241), "1", "SN")
                Fahne_einfuegen(psiDetail, Punkt(242), Punkt(243), "2", "SN")
                Fahne_einfuegen(psiDetail, Punkt(244), Punkt(245), "3", "SN")

                Fahne_einfuegen(psiDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(psiDetail, Punkt(248), Punkt(249), "5", "WO")
                Fahne_einfuegen(psiDetail, Punkt(250), Punkt(251), "6", "WO")
                Fahne_einfuegen(psiDetail, Punkt(252), Punkt(253), "7", "WO")
                Fahne_einfuegen(psiDetail, Punkt(254), Punkt(255), "8", "SN")
            End If

            ' vollständig darstellen
            psiDetail.ZoomAll()
            ' The drawing is fitted first, then the view's parent is passed to OnMdiChildActivate
            ' before the form closes itself.
            CyCore.Application.OnMdiChildActivate(psiDetail.ParentView)

            ' Formular schliessen
            Me.Close()

        Catch ex As Exception
            ' Message text and stack trace are joined with " / "; the error is not rethrown and
            ' Me.Close is skipped, so the form remains open.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

#End Region
#Region "109009 Innenecke (oberste Geschossdecke) gedaemmt"

    Private Sub Detail_109009_Setzen()
    End Sub

    Private Sub Detail_109009_Vorschau()
    End Sub

    Private Sub Detail_109009_Abmessungen()
    End Sub

    Private Sub Detail_109009_Bauen()
    End Sub

#End Region
#Region "109014 Innenwand (Astschieber) Sturz gedaemmt"

    ''' <summary>
    ''' Prepares the form for detail 109014 by setting the calculation options, enabling five
    ''' material selectors and thickness fields, preselecting five database materials and their
    ''' thicknesses, then showing the preview and detail number.
    ''' </summary>
    Private Sub Detail_109014_Setzen()
        ' Material zuweisen
        Dim AECMaterial_IW_Stuerze(10) As Torvolio.CaltaRa.Materials.IAECMaterial
        Dim StandardMaterialien As Integer

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' This count sets the enabled selectors, the enabled thickness fields and the loop bound
        ' at the same time, so it must match the number of materials loaded below.
        StandardMaterialien = 5

        Materialauswahl_aktivieren(StandardMaterialien)
        Materialdicke_aktivieren(StandardMaterialien)

        ' Material über Materialdatenbank auswählen
        AECMaterial_IW_Stuerze(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AECMaterial_IW_Stuerze(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        ' Slots 1 and 3 both look up Material_Putz, so selectors 1 and 3 start with the same
        ' material.
        AECMaterial_IW_Stuerze(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AECMaterial_IW_Stuerze(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        AECMaterial_IW_Stuerze(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)

        'Standard-Material
        For i = 1 To StandardMaterialien
            ' Selector i is initialised from slot i, with whatever FindMaterial returned for that
            ' name.
            Auswahl_Material(i).InitMaterialSelector(AECMaterial_IW_Stuerze(i))
        Next i

        ' Standard-Dicke_Innenwand
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' In each of these calls the first value lies between the other two, for example 0.3
        ' between 0.15 and 0.6 for field 2.
        Materialdicke_2_setzen(0.3, 0.15, 0.6)
        Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Materialdicke_4_setzen(0.2, 0.15, 0.3)
        Materialdicke_5_setzen(0.1, 0.05, 0.3)

        ' Vorschaubild und Detailnummer anzeigen
        Vorlage_Vorschau(109014)

    End Sub

    Private Sub Detail_109014_Vorschau()
        ' The path is written with backslashes and every backslash is then replaced with the
        ' platform's separator, so the same line finds the file where the separator is "/";
        ' Image.FromFile throws if the file is missing and keeps it open while the image is in
        ' use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_109014.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Converts the five thickness fields and several fixed sizes into Punkt coordinates and the
    ''' two Wirkungslaenge values; Punkt(0) is the origin, the plaster, inner and outer masonry
    ''' layers extend towards negative x, and Bemassung sets how far the drawing reaches towards
    ''' positive x and negative y.
    ''' </summary>
    Private Sub Detail_109014_Abmessungen()

        ' CSng parses with the current culture and throws on non-numeric text; the value passes
        ' through Single precision before widening, so an entered 0.01 becomes about 0.0099999998
        ' as Double.
        Dim Dicke_Material_Putz As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_Material_Mauerwerk_innen As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_Material_Mauerwerk_aussen As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_Material_Beton As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_Material_Daemmung As Double = CSng(Dicke_Material_5.Text)
        ' These sizes are fixed and not read from the form; Mauerwerk_innen (0.25) is separate
        ' from the inner thickness field and moves points 71, 72, 80, 83 and 93 that far back from
        ' the inner masonry's far face towards x=0.
        Dim Randfugen_Mauerwerk As Double = 0.07
        Dim Mauerwerk_innen As Double = 0.25
        Dim Randfugen_Beton As Double = 0.4
        Dim Fuge_Beton_unten As Double = 0.03
        Dim Mauerwerk_Fenstersturz As Double = 0.07
        Dim Randfugen_Mauerwerk_Fenstersturz As Double = 0.03
        Dim Wandbreite As Double = 2
        Dim Bemassung As Double
        Dim hoehe_Vorderkante_Wand As Double
        ' Both values are three times the sum of plaster, inner and outer thickness, with
        ' Bemassung falling back to 1: thicknesses 0.01, 0.3 and 0.015 sum to 0.325, giving 0.975,
        ' so Bemassung is 1; with an inner thickness of 0.4 the product is 1.275 and Bemassung
        ' becomes 1.275.
        hoehe_Vorderkante_Wand = (Dicke_Material_Putz + Dicke_Material_Mauerwerk_innen + Dicke_Material_Mauerwerk_aussen) * 3
        If hoehe_Vorderkante_Wand > 1 Then
            ' hoehe_Vorderkante_Wand only serves as the value tested above; Bemassung repeats the
            ' same formula.
            Bemassung = (Dicke_Material_Putz + Dicke_Material_Mauerwerk_innen + Dicke_Material_Mauerwerk_aussen) * 3
        Else
            Bemassung = 1
        End If

        ' ReDim without Preserve discards every earlier point and yields entries 0 to 300 at their
        ' default value, so any index not assigned below keeps that default; Wirkungslaenge gets
        ' entries 0 to 2, of which only 1 and 2 are set at the end.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Kernpunkte Material 0 - Raum
        Punkt(0) = New CyMath.Vector2(0, 0)

        ' Kernpunkte Material 1 - Putz
        Punkt(1) = New CyMath.Vector2(0 + Bemassung, 0)    'Außenkante oben
        ' Punkt(1) and Punkt(2) lie at x=Bemassung, Punkt(3) and Punkt(4) at minus the plaster
        ' thickness; with Bemassung 1 and plaster 0.01, Punkt(2) is (1, 0.01) and Punkt(4) is
        ' (-0.01, -1).
        Punkt(2) = New CyMath.Vector2(0 + Bemassung, 0 + Dicke_Material_Putz)    'Außenkante unten
        Punkt(3) = New CyMath.Vector2(0 - Dicke_Material_Putz, 0 + Dicke_Material_Putz)    'Innenkante oben
        Punkt(4) = New CyMath.Vector2(0 - Dicke_Material_Putz, 0 - Bemassung)   'Innenkante unten
        Punkt(5) = New CyMath.Vector2(0, 0 - Bemassung)


        ' Kernpunkte Material 2 - Mauerwerk innen
        Punkt(10) = New CyMath.Vector2(0 - Dicke_Material_Putz, 0 + Dicke_Material_Putz)
        ' Punkt(10) to Punkt(13) outline the inner masonry as a rectangle between x=-plaster and
        ' x=-(plaster+inner), from y=plaster thickness to y=-Bemassung.
        Punkt(11) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz)
        Punkt(12) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 - Bemassung)
        Punkt(13) = New CyMath.Vector2(0 - Dicke_Material_Putz, 0 - Bemassung)

        ' Kernpunkte Material 3 - Mauerwerk aussen
        Punkt(30) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Randfugen_Beton)
        ' Fugen links-oben innen
        Punkt(31) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen - Dicke_Material_Mauerwerk_aussen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Randfugen_Beton)
        ' Fugen links-oben aussen
        Punkt(32) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen - Dicke_Material_Mauerwerk_aussen, 0 - Bemassung)
        ' Fugen links-unten aussen
        Punkt(33) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 - Bemassung)
        ' Fugen links-unten innen

        ' Kernpunkte Material Mauerwerk mit Fenstersturz Polystyrol
        Punkt(50) = New CyMath.Vector2(0 - Dicke_Material_Putz - Randfugen_Mauerwerk, 0 + Dicke_Material_Putz)
        ' außen oben innen
        Punkt(51) = New CyMath.Vector2(0 + Bemassung, 0 + Dicke_Material_Putz)
        ' außen oben aussen
        Punkt(52) = New CyMath.Vector2(0 + Bemassung, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen unten aussen
        Punkt(53) = New CyMath.Vector2(0 - Dicke_Material_Putz - Randfugen_Mauerwerk, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen unten innen

        ' Kernpunkte Material Mauerwerk mit Fenstersturz Dämmung
        Punkt(60) = New CyMath.Vector2(0 - Dicke_Material_Putz - Randfugen_Mauerwerk, 0 + Dicke_Material_Putz)
        ' außen oben innen
        Punkt(61) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz + Randfugen_Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz)
        ' außen oben innen
        Punkt(62) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz + Randfugen_Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen unten aussen
        Punkt(63) = New CyMath.Vector2(0 - Dicke_Material_Putz - Randfugen_Mauerwerk, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen unten innen

        ' Kernpunkte Stahlbeton
        Punkt(70) = New CyMath.Vector2(0 + Bemassung, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen unten aussen
        Punkt(71) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen-unten nur 60mm n. AW
        Punkt(72) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Dicke_Material_Daemmung)
        'außen-unten-oben-links
        Punkt(73) = Punkt_XWert_Winkel(Wandbreite, Punkt(70).x - Punkt(72).x, Punkt(72))
        'Pfeil für Beprobung bauteilverbrauch 1.
        Punkt(74) = Punkt_XWert_Winkel(Wandbreite, (Punkt(70).x - Punkt(72).x) / 2, Punkt(72))
        'Pfeil für Beprobung bauteilverbrauch 2.

        ' Kernpunkte Dämmung oberen Beton

        Punkt(80) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen-oben-aussen
        Punkt(81) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        ' außen-oben-innen
        Punkt(82) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Randfugen_Beton)
        ' aussen unten innen
        Punkt(83) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Randfugen_Beton)
        'aussen unten aussen

        Punkt(90) = Punkt(83)
        'aussen unten innen
        Punkt(91) = Punkt(30)
        'Hilfspunkt Mauerwerk

        Punkt(92) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Randfugen_Beton + Fuge_Beton_unten)
        'aussen unten innen
        Punkt(93) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton + Randfugen_Beton + Fuge_Beton_unten)
        'aussen unten aussen

        'oberes Fensterbrett in Polystyrol
        Punkt(100) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz)
        ' Punkt(100) to Punkt(103) form a rectangle as tall as the concrete thickness, starting at
        ' y=plaster thickness and spanning Mauerwerk_Fenstersturz (0.07) from the line
        ' x=-(plaster+inner).
        Punkt(101) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz)
        Punkt(102) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        Punkt(103) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz + Dicke_Material_Beton)

        'unteres Fensterbrett in Polystyrol
        Punkt(110) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz + Randfugen_Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz)
        ' Punkt(110) to Punkt(113) continue that strip from 0.07 to 0.10 past the same line, so
        ' the two rectangles share the edge at x=-(plaster+inner)+0.07.
        Punkt(111) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz)
        Punkt(112) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz + Dicke_Material_Beton)
        Punkt(113) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen + Mauerwerk_Fenstersturz + Randfugen_Mauerwerk_Fenstersturz, 0 + Dicke_Material_Putz + Dicke_Material_Beton)

        ' Kernpunkte U-Werte Wirkungslänge
        Punkt(200) = New CyMath.Vector2(0, 0 - Bemassung / 2)
        ' The first U-value section runs across all three layers at half the Bemassung depth; with
        ' thicknesses 0.01, 0.3 and 0.015 and Bemassung 1, it goes from (0, -0.5) to (-0.325,
        ' -0.5).
        Punkt(201) = New CyMath.Vector2(0 - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen - Dicke_Material_Mauerwerk_aussen, 0 - Bemassung / 2)
        ' The second section is vertical at the x of Punkt(74), from y=0 to Punkt(74).y; Punkt(74)
        ' comes from Punkt_XWert_Winkel with Wandbreite 2 and half of the x distance from
        ' Punkt(72) to Punkt(70), while Punkt(73) was given the full distance, which is 1.06 with
        ' the example values because Punkt(72).x is -0.01-0.3+0.25 = -0.06 and Punkt(70).x is 1.
        Punkt(202) = New CyMath.Vector2(Punkt(74).x, 0)
        Punkt(203) = New CyMath.Vector2(Punkt(74).x, Punkt(74).y)

        ' Kernpunkte Beschriftung
        Punkt(210) = New CyMath.Vector2(Bemassung / 2, 0 - Bemassung / 2)
        'Unten Links
        Punkt(212) = New CyMath.Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(31).y + 0.5)
        'Oben Mitte

        ' Kernpunkte Bemaßung
        Punkt(220) = New CyMath.Vector2(Punkt(32).x, Punkt(32).y)
        ' Punkt(220) and Punkt(221) run along the far face of the outer masonry from y=-Bemassung
        ' to Punkt(74).y, and Punkt(222) and Punkt(223) run along the height of Punkt(31) from
        ' that face to Punkt(73).x; these pairs feed both the dimension chains and the
        ' Wirkungslaenge values.
        Punkt(221) = New CyMath.Vector2(Punkt(31).x, Punkt(74).y)
        Punkt(222) = New CyMath.Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New CyMath.Vector2(Punkt(73).x, Punkt(31).y)

        ' Kernpunkte Fahnen
        ' Fahne 1
        Punkt(240) = New CyMath.Vector2(Punkt(0).x - Dicke_Material_Putz / 2, 0 - Bemassung / 2 + 0.1)
        ' Each flag pair starts in the middle of a layer in x and ends at x=0.125 at the same
        ' height; flags 1 to 3 sit 0.1, 0.18 and 0.26 above half the Bemassung depth, 0.08 apart.
        Punkt(241) = New CyMath.Vector2(Punkt(0).x + 0.125, 0 - Bemassung / 2 + 0.1)
        ' Fahne 2 
        Punkt(242) = New CyMath.Vector2(Punkt(0).x - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen / 2, 0 - Bemassung / 2 + 0.18)
        ' With plaster 0.01, inner masonry 0.3 and Bemassung 1, flag 2 starts at (-0.16, -0.32).
        Punkt(243) = New CyMath.Vector2(Punkt(0).x + 0.125, 0 - Bemassung / 2 + 0.18)
        ' Fahne 3 
        Punkt(244) = New CyMath.Vector2(Punkt(0).x - Dicke_Material_Putz - Dicke_Material_Mauerwerk_innen - Dicke_Material_Mauerwerk_aussen / 2, 0 - Bemassung / 2 + 0.26)
        Punkt(245) = New CyMath.Vector2(Punkt(0).x + 0.125, 0 - Bemassung / 2 + 0.26)

        ' Fahne 4 
        Punkt(246) = New CyMath.Vector2(Bemassung / 2 + 0.1, Punkt(1).y + Dicke_Material_Putz + Dicke_Material_Beton / 2)
        ' Flags 4 and 5 are vertical instead, at x=Bemassung/2 plus 0.1 and 0.18; each starts
        ' halfway through the concrete or insulation layer above y=plaster thickness and ends 0.2
        ' below Punkt(1).y.
        Punkt(247) = New CyMath.Vector2(Bemassung / 2 + 0.1, Punkt(1).y - 0.2)
        ' Fahne 5
        Punkt(248) = New CyMath.Vector2(Bemassung / 2 + 0.18, Punkt(1).y + Dicke_Material_Putz + Dicke_Material_Beton + Dicke_Material_Daemmung / 2)
        Punkt(249) = New CyMath.Vector2(Bemassung / 2 + 0.18, Punkt(1).y - 0.2)

        ' Both lengths come from Punkt_Abstand over the dimension pairs, so they depend on
        ' Punkt(73) and Punkt(74) being set first, and the U-value sections built from them follow
        ' the dimension chains.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub


#End Region
#Region "Deklarationen"

#End Region

End Class
