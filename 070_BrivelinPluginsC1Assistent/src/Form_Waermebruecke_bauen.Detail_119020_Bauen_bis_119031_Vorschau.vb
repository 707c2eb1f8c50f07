' Builds two-dimensional thermal-bridge models for several wall details of the wizard form, with
' one group of methods per detail number. They share the form's Punkt and Wirkungslaenge arrays,
' the Auswahl_Material selectors and the RB_* boundary settings. A Setzen method prepares the
' form: it sets how the calculation type list is offered, enables the material and thickness
' inputs, preloads database materials, gives each thickness a default and limits, and passes the
' detail number to Vorlage_Vorschau, while a Vorschau method shows the matching picture. A Bauen
' method has the detail's Abmessungen method recompute all points from the entered thicknesses,
' creates a PsiTherm view and turns those points into heat areas, boundaries, U-value sections,
' dimension chains, texts and labels, and then closes the form.
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D

Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CaltaRa

Imports Torvolio.CyCore

Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing

Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Materialien
    'Randbedingung Außen_1
    'Randbedingung Innen_2
    'gemeinsame Daten


#Region "Detail 119020: Außenwand/Fenster"

    ''' <summary>
    ''' Builds detail 119020 in a new PsiTherm view. All geometry is read from the shared Punkt
    ''' array and Wirkungslaenge, which Detail_119020_Abmessungen refills right after the
    ''' calculation type is read, so thicknesses typed in after Setzen are used. Materials come from
    ''' the selector controls at build time.
    ''' </summary>
    Private Sub Detail_119020_Bauen()

        Dim HeatArea As IPsiDetailElement
        Dim View As IView
        Dim BoundaryPoly As Poly2
        Dim Berechnungsart As Integer
        Dim Uwert As String
        Dim Randbedingung_Farbe As System.Drawing.Color
        Dim HeatPoly As Poly2
        Dim Material_Daemmung As IAECMaterial
        Dim Material_Fenster As IAECMaterial
        Dim Material_Putz As IAECMaterial
        Dim Material_Stahlbeton As IAECMaterial
        Dim Material_Innenputz As IAECMaterial
        Dim Material_Mauerwerk As IAECMaterial

        ' Any exception from here on, including a thickness text that cannot be converted during
        ' the dimension step, ends the build and is reported below; the form then stays open so
        ' the input can be changed.
        Try

            'ausgwählte Berechnungsart abrufen
            Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            'neue Abmessungen ermitteln
            Detail_119020_Abmessungen()

            View = Application.ActiveView

            ' When no PsiTherm element can be created, the method returns without a message and
            ' without closing the form.
            HeatArea = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If HeatArea Is Nothing Then Exit Sub

            'Materialen festlegen
            Material_Mauerwerk = Auswahl_Material(1).AecMaterial
            ' Only the selector indices matter, not the local names: 1 feeds polygon 10–15, 2
            ' rectangle 1–4, 3 polygon 20–25, 4 polygon 30–35, 5 quadrilateral 40–43, and 0 both
            ' areas 50–55 and 60–65.
            Material_Daemmung = Auswahl_Material(2).AecMaterial
            Material_Stahlbeton = Auswahl_Material(3).AecMaterial
            Material_Innenputz = Auswahl_Material(4).AecMaterial
            Material_Fenster = Auswahl_Material(5).AecMaterial
            Material_Putz = Auswahl_Material(0).AecMaterial

            '********* Flächen anlegen *********
            '*** Fläche 1 Mauerwerk oben ***
            HeatPoly = New Poly2
            ' Each heat area is a closed polygon whose corners are added in index order, so the
            ' dimension step must place them along one consistent outline; reordering the AddPoint
            ' calls changes the shape.
            HeatPoly.AddPoint(Punkt(10))
            HeatPoly.AddPoint(Punkt(11))
            HeatPoly.AddPoint(Punkt(12))
            HeatPoly.AddPoint(Punkt(13))
            HeatPoly.AddPoint(Punkt(14))
            HeatPoly.AddPoint(Punkt(15))
            HeatArea.CreateHeatArea(HeatPoly, Material_Mauerwerk, False)

            '*** Fläche 2 Mauerwerk unten ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(1))
            HeatPoly.AddPoint(Punkt(2))
            HeatPoly.AddPoint(Punkt(3))
            HeatPoly.AddPoint(Punkt(4))
            ' Areas created without a mesh argument keep the library's default density; this one
            ' is Coarse and the next Medium.
            HeatArea.CreateHeatArea(HeatPoly, Material_Daemmung, False, eMeshDensity.Coarse)

            '*** Fläche 3 Stahlbetonstütze ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(20))
            HeatPoly.AddPoint(Punkt(21))
            HeatPoly.AddPoint(Punkt(22))
            HeatPoly.AddPoint(Punkt(23))
            HeatPoly.AddPoint(Punkt(24))
            HeatPoly.AddPoint(Punkt(25))
            HeatArea.CreateHeatArea(HeatPoly, Material_Stahlbeton, False, eMeshDensity.Medium)

            '*** Dämmung ***
            Daemmung_einfuegen(HeatArea, Punkt(21), Punkt(20), Punkt(22))
            ' The second insulation hatch takes corners 25, 24 and 23 of polygon 20–25, opposite
            ' to the 21, 20 and 22 used by the call above.
            Daemmung_einfuegen(HeatArea, Punkt(25), Punkt(24), Punkt(23))

            '*** Fläche 4 Fenster ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(30))
            HeatPoly.AddPoint(Punkt(31))
            HeatPoly.AddPoint(Punkt(32))
            HeatPoly.AddPoint(Punkt(33))
            HeatPoly.AddPoint(Punkt(34))
            HeatPoly.AddPoint(Punkt(35))
            HeatArea.CreateHeatArea(HeatPoly, Material_Innenputz, False)

            '*** Fläche 5 Innneputz obere rechte Ecke***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(40))
            HeatPoly.AddPoint(Punkt(41))
            HeatPoly.AddPoint(Punkt(42))
            HeatPoly.AddPoint(Punkt(43))
            ' The trailing True is given here and to both areas filled from selector 0, and to no
            ' other area of this detail.
            HeatArea.CreateHeatArea(HeatPoly, Material_Fenster, False, eMeshDensity.Medium, True)


            '*** Fläche 5 Innneputz obere rechte Ecke***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(50))
            HeatPoly.AddPoint(Punkt(51))
            HeatPoly.AddPoint(Punkt(52))
            HeatPoly.AddPoint(Punkt(53))
            HeatPoly.AddPoint(Punkt(54))
            HeatPoly.AddPoint(Punkt(55))
            ' Areas 50–55 and 60–65 share material, flags and mesh density and differ only in
            ' their corner points.
            HeatArea.CreateHeatArea(HeatPoly, Material_Putz, True, eMeshDensity.Coarse, True)

            '*** Fläche 6 Innneputz untere rechte Ecke ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(60))
            HeatPoly.AddPoint(Punkt(61))
            HeatPoly.AddPoint(Punkt(62))
            HeatPoly.AddPoint(Punkt(63))
            HeatPoly.AddPoint(Punkt(64))
            HeatPoly.AddPoint(Punkt(65))
            HeatArea.CreateHeatArea(HeatPoly, Material_Putz, True, eMeshDensity.Coarse, True)

            '********************* Randbedingungen anlegen
            '*** Randbedingung 1 außen ***
            BoundaryPoly = New Poly2
            ' Both boundary lines reuse corner points of the heat areas, so they lie exactly on
            ' area edges; colour, text and the Psi and f temperature and resistance values come
            ' from the form-wide RB_Aussen_1 and RB_Innen_2 settings.
            BoundaryPoly.AddPoint(Punkt(33))
            BoundaryPoly.AddPoint(Punkt(32))
            BoundaryPoly.AddPoint(Punkt(31))
            BoundaryPoly.AddPoint(Punkt(43))
            HeatArea.CreateHeatBoundary(BoundaryType.Outside, BoundaryPoly, RB_Aussen_1_Farbe, RB_Aussen_1_Text,
                                        RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            '*** Randbedingung 2 innen ***
            BoundaryPoly = New Poly2
            BoundaryPoly.AddPoint(Punkt(13))
            BoundaryPoly.AddPoint(Punkt(12))
            BoundaryPoly.AddPoint(Punkt(11))
            BoundaryPoly.AddPoint(Punkt(42))
            HeatArea.CreateHeatBoundary(BoundaryType.Inside, BoundaryPoly, RB_Innen_2_Farbe, RB_Innen_2_Text,
                                        RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'U-Wert Bereiche
            HeatArea.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            ' Each U-value section runs between two points and carries the matching Wirkungslaenge
            ' entry computed in the dimension step; the last argument is 1 for both.
            HeatArea.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            '******************** Berechnungsart einstellen (Psi/U)
            Select Case Berechnungsart
                ' Types 0 and 1 both select the combined Psi and U calculation, 2 selects the
                ' variant with input from the Psi value, and any other value leaves
                ' CalculationType as the new view set it.
                Case 0, 1 'Berechnungsart UPsi
                    HeatArea.CalculationType = eCalculationType.bothPsiAndU
                Case 2 'Berechnungsart UPsi
                    HeatArea.CalculationType = eCalculationType.bothPsiAndU_InpFromPsiValue
            End Select

            '** Masseketten **
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then
                ' Dimension chains are drawn only for types 0 and 1, both with offset -0.3; with
                ' type 2 they are left out, although the U-value sections still use
                ' Wirkungslaenge.
                Masskette_einfuegen(HeatArea, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(HeatArea, Punkt(222), Punkt(223), -0.3, "AW")
            End If

            'Textfelder einfügen
            Text_einfuegen(HeatArea, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(HeatArea, Punkt(212), My.Resources.Name_Auswahl_119_020, HAlignment.Center)

            ' Five numbered leader flags, each from an anchor point to an end point; this detail
            ' passes "NS" as the last argument, detail 119021 passes "WO".
            If Beschriftung = True Then   'Beschriftung einfügen
                Fahne_einfuegen(HeatArea, Punkt(240), Punkt(241), "1", "NS")
                Fahne_einfuegen(HeatArea, Punkt(242), Punkt(243), "2", "NS")
                Fahne_einfuegen(HeatArea, Punkt(244), Punkt(245), "3", "NS")
                Fahne_einfuegen(HeatArea, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(HeatArea, Punkt(248), Punkt(249), "5", "NS")
            End If

            ' Zooming to the whole model and activating its parent view happen before the wizard
            ' closes; Me.Close is reached only when every step above succeeded.
            HeatArea.ZoomAll()
            Application.OnMdiChildActivate(HeatArea.ParentView)

            Me.Close()

        Catch ex As Exception
            ' The message box shows the exception message and stack trace joined by "/".
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form for detail 119021: five material selectors and thickness fields are
    ''' enabled, selectors 1 to 5 are preloaded from database names, and each thickness field gets a
    ''' default, minimum and maximum.
    ''' </summary>
    Private Sub Detail_119021_Setzen()
        'Berechnungsaufbereitungsart
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Materialauswahl aktivieren
        Dim Materialanzahl As Integer
        ' Sized for indices 0 to 10; only 1 to Materialanzahl are filled and handed to selectors,
        ' so index 0 stays Nothing.
        Dim Material(10) As IAECMaterial

        'Materialauswahl und Dicke aktivieren
        Materialanzahl = 5
        Materialauswahl_aktivieren(Materialanzahl)
        Materialdicke_aktivieren(Materialanzahl)

        '** Material festlegen **
        '1. Außenputz
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        '2. Mauerwerk
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        '3. Dämmung
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        '4. Innenputz
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        '4. Füller
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        ' Selector Ix receives Material(Ix); selectors 1 and 4 get the same database entry
        ' Material_Putz.
        For Ix As Integer = 1 To Materialanzahl
            Auswahl_Material(Ix).InitMaterialSelector(Material(Ix))
        Next

        'Dicke Material 1 bis 4 eintragen: aktuellen Sollwert, Minimal- und Maximalwert
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' With the defaults 0.01, 0.2, 0.1 and 0.015 for fields 1 to 4, three times their sum is
        ' 0.975, so the dimension step uses the minimum wall height of 1.
        Materialdicke_2_setzen(0.2, 0.1, 0.5)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.015, 0.002, 0.05)
        ' Field 5 gets zero for default and both limits; Detail_119021_Abmessungen reads only
        ' fields 1 to 4.
        Materialdicke_5_setzen(0, 0, 0)

        Vorlage_Vorschau(119021)
    End Sub

    Private Sub Detail_119021_Vorschau()
        ' The path is built with backslashes and each one is then replaced by the platform
        ' separator; Image.FromFile throws when the picture is missing and keeps the file open
        ' while the image exists.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_119021.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Recomputes every point of detail 119021 from thickness fields 1 to 4 and stores them in the
    ''' shared Punkt array, plus the two effective lengths in Wirkungslaenge, which
    ''' Detail_119021_Bauen reads right after calling this. Coordinates are relative to the corner
    ''' shared by rectangles 1–4 and 10–13; below, M1 is field 2, D field 3, M2 field 4, Putz field
    ''' 1 and H the wall height.
    ''' </summary>
    Private Sub Detail_119021_Abmessungen()

        Dim Laenge_Putz As Double
        Dim Laenge_Mauerwerk_1 As Double
        Dim Laenge_Daemmung As Double
        Dim Laenge_Mauerwerk_2 As Double
        Dim Laenge_Putz_innen As Double
        Dim Hoehe_Aussenwand As Double
        Dim Abstand_Mauerwerk_Daemmung As Double

        'Abmessungen holen
        Laenge_Putz = CSng(Dicke_Material_1.Text)
        ' CSng parses each text with the current culture and narrows it to Single before it is
        ' widened to Double; non-numeric text throws and is reported by the caller's handler.
        Laenge_Mauerwerk_1 = CSng(Dicke_Material_2.Text)
        Laenge_Daemmung = CSng(Dicke_Material_3.Text)
        Laenge_Mauerwerk_2 = CSng(Dicke_Material_4.Text)
        ' This width is fixed rather than read from the form; half of it, 0.035, is the half-width
        ' of strip 50–53, centred on x = 0.
        Laenge_Putz_innen = 0.07
        ' The height is three times the total of the four thicknesses, but at least 1: the
        ' defaults total 0.325, giving 0.975, so 1 is used; the maxima 0.05 + 0.5 + 0.3 + 0.05 =
        ' 0.9 give 2.7.
        If (Laenge_Putz + Laenge_Mauerwerk_1 + Laenge_Daemmung + Laenge_Mauerwerk_2) * 3 > 1 Then
            Hoehe_Aussenwand = (Laenge_Putz + Laenge_Mauerwerk_1 + Laenge_Daemmung + Laenge_Mauerwerk_2) * 3
        Else
            Hoehe_Aussenwand = 1
        End If
        ' Bottom corner 30 of polygon 30–35 sits this far above y = 0.
        Abstand_Mauerwerk_Daemmung = 0.03

        ' ReDim without Preserve drops the points of any earlier detail; indices 0 to 300 start at
        ' their default value, and those not set below keep it. Wirkungslaenge uses indices 1 and
        ' 2 only.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        '********* Punkte definieren *********
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0 + Laenge_Mauerwerk_1, 0)
        Punkt(3) = New Vector2(0 + Laenge_Mauerwerk_1, 0 - Hoehe_Aussenwand)
        Punkt(4) = New Vector2(0, 0 - Hoehe_Aussenwand)

        ' Rectangle 10–13 mirrors it on the left, x from -D to 0.
        Punkt(10) = New Vector2(0, 0)
        Punkt(11) = New Vector2(0 - Laenge_Daemmung, 0)
        Punkt(12) = New Vector2(0 - Laenge_Daemmung, 0 - Hoehe_Aussenwand)
        Punkt(13) = New Vector2(0, 0 - Hoehe_Aussenwand)

        ' Outline 20–25 wraps the top and right side of rectangle 1–4: from x 0.035 up to y =
        ' Putz, right to M1 + Putz, down to -H, back to x = M1 and up to y 0.
        Punkt(20) = New Vector2(0 + Laenge_Putz_innen / 2, 0)
        Punkt(21) = New Vector2(0 + Laenge_Putz_innen / 2, 0 + Laenge_Putz)
        Punkt(22) = New Vector2(0 + Laenge_Mauerwerk_1 + Laenge_Putz, 0 + Laenge_Putz)
        Punkt(23) = New Vector2(0 + Laenge_Mauerwerk_1 + Laenge_Putz, 0 - Hoehe_Aussenwand)
        Punkt(24) = New Vector2(0 + Laenge_Mauerwerk_1, 0 - Hoehe_Aussenwand)
        Punkt(25) = New Vector2(0 + Laenge_Mauerwerk_1, 0)

        ' Points 32 and 35 come from Punkt_XWert_Winkel with 185 and a length measured from 31 and
        ' 30; the lengths D + M2 - 0.035 and D - 0.035 equal the x distances from x = -0.035 to
        ' corners 33 at -D - M2 and 34 at -D.
        Punkt(30) = New Vector2(0 - Laenge_Putz_innen / 2, 0 + Abstand_Mauerwerk_Daemmung)
        Punkt(31) = New Vector2(0 - Laenge_Putz_innen / 2, 0 + Abstand_Mauerwerk_Daemmung + Laenge_Mauerwerk_2)
        Punkt(32) = New Vector2(Punkt_XWert_Winkel(185, Laenge_Daemmung + Laenge_Mauerwerk_2 - Laenge_Putz_innen / 2, Punkt(31)))
        Punkt(33) = New Vector2(0 - Laenge_Daemmung - Laenge_Mauerwerk_2, 0 - Hoehe_Aussenwand)
        Punkt(34) = New Vector2(0 - Laenge_Daemmung, 0 - Hoehe_Aussenwand)
        Punkt(35) = New Vector2(Punkt_XWert_Winkel(185, Laenge_Daemmung - Laenge_Putz_innen / 2, Punkt(30)))

        'Dämmung unbeheizt
        Punkt(40) = New Vector2(0 - Laenge_Putz_innen / 2, 0)
        Punkt(41) = New Vector2(0 - Laenge_Daemmung, 0)
        Punkt(42) = Punkt(35)
        Punkt(43) = Punkt(30)

        ' Strip 50–53 is 0.07 wide, centred on x = 0, and rises from y 0 to +H.
        Punkt(50) = New Vector2(0 - Laenge_Putz_innen / 2, 0)
        Punkt(51) = New Vector2(0 + Laenge_Putz_innen / 2, 0)
        Punkt(52) = New Vector2(0 + Laenge_Putz_innen / 2, 0 + Hoehe_Aussenwand)
        Punkt(53) = New Vector2(0 - Laenge_Putz_innen / 2, 0 + Hoehe_Aussenwand)

        'rechte Inneneckfläche
        Punkt(60) = Punkt(21)
        Punkt(61) = Punkt(22)
        Punkt(62) = New Vector2(Punkt(22).x, Punkt(52).y)
        Punkt(63) = Punkt(52)

        'linke Inneneckfläche
        Punkt(70) = Punkt(31)
        Punkt(71) = Punkt(32)
        Punkt(72) = New Vector2(Punkt(32).x, Punkt(52).y)
        Punkt(73) = Punkt(53)

        'Punkte für U-Wert
        Punkt(200) = New Vector2(0 + Laenge_Mauerwerk_1 + Laenge_Putz, 0 - Hoehe_Aussenwand / 2)
        Punkt(201) = New Vector2(0 - Laenge_Daemmung - Laenge_Mauerwerk_2, 0 - Hoehe_Aussenwand / 2)
        Punkt(202) = New Vector2(0 + Laenge_Putz_innen / 2, 0 + Hoehe_Aussenwand / 2)
        Punkt(203) = New Vector2(0 - Laenge_Putz_innen / 2, 0 + Hoehe_Aussenwand / 2)
        'Nummer für Text
        Punkt(210) = New Vector2(0.6, 0)
        ' The title sits 0.3 above the top of the strip.
        Punkt(212) = New Vector2(0, 0 + Hoehe_Aussenwand + 0.3)

        'Nummer für Masskette
        Punkt(220) = New Vector2(Punkt(33).x, Punkt(12).y)
        Punkt(221) = New Vector2(Punkt(33).x, Punkt(11).y)
        Punkt(222) = New Vector2(Punkt(33).x, Punkt(11).y)
        Punkt(223) = New Vector2(Punkt(33).x, Punkt(53).y)

        'Nummer für Beschriftung
        Punkt(240) = New Vector2(Punkt(23).x - (Laenge_Putz / 2), 0 - (Hoehe_Aussenwand / 2) + 0.1)
        ' Each flag goes from an anchor in the middle of a layer to an end point 0.2 to the right
        ' of the outer face x = M1 + Putz; the heights 0.1, 0.18, 0.26 and 0.34 above -H/2 step by
        ' 0.08 so the flags stay apart. With M1 = 0.2 and Putz = 0.01, anchor 240 is at x = 0.205.
        Punkt(241) = New Vector2(Punkt(23).x + 0.2, 0 - (Hoehe_Aussenwand / 2) + 0.1)

        Punkt(242) = New Vector2(Punkt(23).x - Laenge_Putz - (Laenge_Mauerwerk_1 / 2), 0 - (Hoehe_Aussenwand / 2) + 0.18)
        Punkt(243) = New Vector2(Punkt(23).x + 0.2, 0 - (Hoehe_Aussenwand / 2) + 0.18)

        ' Subtracting layer widths from M1 + Putz gives x = M1/2 for anchor 242, -D/2 for 244 and
        ' -D - M2/2 for 246, the middles of rectangle 1–4, rectangle 10–13 and the span between
        ' corners 33 and 34.
        Punkt(244) = New Vector2(Punkt(23).x - Laenge_Putz - Laenge_Mauerwerk_1 - (Laenge_Daemmung / 2), 0 - (Hoehe_Aussenwand / 2) + 0.26)
        Punkt(245) = New Vector2(Punkt(23).x + 0.2, 0 - (Hoehe_Aussenwand / 2) + 0.26)

        Punkt(246) = New Vector2(Punkt(23).x - Laenge_Putz - Laenge_Mauerwerk_1 - Laenge_Daemmung - (Laenge_Mauerwerk_2 / 2), 0 - (Hoehe_Aussenwand / 2) + 0.34)
        Punkt(247) = New Vector2(Punkt(23).x + 0.2, 0 - (Hoehe_Aussenwand / 2) + 0.34)

        ' Punkt(51).x minus 0.035 is 0, so flag 5 starts in the middle of the strip, 0.1 above
        ' half height.
        Punkt(248) = New Vector2(Punkt(51).x - (Laenge_Putz_innen / 2), 0 + (Hoehe_Aussenwand / 2) + 0.1)
        Punkt(249) = New Vector2(Punkt(23).x + 0.2, 0 + (Hoehe_Aussenwand / 2) + 0.1)

        'Wirkungslänge_1
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        'Wirkungslänge_2
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))
    End Sub

    ''' <summary>
    ''' Builds detail 119021 in the same sequence as Detail_119020_Bauen, using this detail's point
    ''' layout, one more material from the hidden selector Auswahl_Material_unsichtbar(3), and "WO"
    ''' flags.
    ''' </summary>
    Private Sub Detail_119021_Bauen()

        Dim HeatArea As IPsiDetailElement
        Dim View As IView
        Dim BoundaryPoly As Poly2
        Dim Berechnungsart As Integer
        Dim Uwert As String
        Dim Randbedingung_Farbe As System.Drawing.Color
        Dim HeatPoly As Poly2
        Dim Material_Daemmung As IAECMaterial
        Dim Material_Fenster As IAECMaterial
        Dim Material_Putz As IAECMaterial
        Dim Material_Stahlbeton As IAECMaterial
        Dim Material_Innenputz As IAECMaterial
        Dim Material_Mauerwerk As IAECMaterial
        Dim Material_unbeheizt As IAECMaterial

        Try

            'ausgwählte Berechnungsart abrufen
            Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            'neue Abmessungen ermitteln
            Detail_119021_Abmessungen()

            View = Application.ActiveView

            HeatArea = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If HeatArea Is Nothing Then Exit Sub

            'Materialen festlegen
            Material_Mauerwerk = Auswahl_Material(1).AecMaterial
            ' Selector 1 feeds outline 20–25, 2 rectangle 1–4, 3 rectangle 10–13, 4 polygon 30–35,
            ' 5 strip 50–53, and 0 both corner rectangles 60–63 and 70–73.
            Material_Daemmung = Auswahl_Material(2).AecMaterial
            Material_Stahlbeton = Auswahl_Material(3).AecMaterial
            Material_Innenputz = Auswahl_Material(4).AecMaterial
            Material_Fenster = Auswahl_Material(5).AecMaterial
            Material_Putz = Auswahl_Material(0).AecMaterial
            ' Quadrilateral 40–43 takes its material from hidden selector 3, which
            ' Detail_119021_Setzen does not initialise.
            Material_unbeheizt = Auswahl_Material_unsichtbar(3).AecMaterial


            '********* Flächen anlegen *********
            '*** Fläche 1 Mauerwerk oben ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(20))
            HeatPoly.AddPoint(Punkt(21))
            HeatPoly.AddPoint(Punkt(22))
            HeatPoly.AddPoint(Punkt(23))
            HeatPoly.AddPoint(Punkt(24))
            HeatPoly.AddPoint(Punkt(25))
            HeatArea.CreateHeatArea(HeatPoly, Material_Mauerwerk, False)

            '*** Fläche 2 Mauerwerk unten ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(1))
            HeatPoly.AddPoint(Punkt(2))
            HeatPoly.AddPoint(Punkt(3))
            HeatPoly.AddPoint(Punkt(4))
            HeatArea.CreateHeatArea(HeatPoly, Material_Daemmung, False, eMeshDensity.Coarse)

            '*** Fläche 3 Stahlbetonstütze ***
            HeatPoly = New Poly2
            ' Rectangle 10–13 is followed by an insulation hatch given its corners 13, 10 and 12.
            HeatPoly.AddPoint(Punkt(10))
            HeatPoly.AddPoint(Punkt(11))
            HeatPoly.AddPoint(Punkt(12))
            HeatPoly.AddPoint(Punkt(13))
            HeatArea.CreateHeatArea(HeatPoly, Material_Stahlbeton, False, eMeshDensity.Medium)

            '*** Dämmung ***
            Daemmung_einfuegen(HeatArea, Punkt(13), Punkt(10), Punkt(12))

            '*** Fläche 4 Fenster ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(30))
            HeatPoly.AddPoint(Punkt(31))
            HeatPoly.AddPoint(Punkt(32))
            HeatPoly.AddPoint(Punkt(33))
            HeatPoly.AddPoint(Punkt(34))
            HeatPoly.AddPoint(Punkt(35))
            HeatArea.CreateHeatArea(HeatPoly, Material_Innenputz, False)

            '*** Fläche 5 Innneputz obere rechte Ecke***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(40))
            HeatPoly.AddPoint(Punkt(41))
            HeatPoly.AddPoint(Punkt(42))
            HeatPoly.AddPoint(Punkt(43))
            ' This quadrilateral uses Fine mesh, the finest density in this file.
            HeatArea.CreateHeatArea(HeatPoly, Material_unbeheizt, False, eMeshDensity.Fine, True)
            ' Unlike the three-point calls, this hatch receives all four corners, in the order 40,
            ' 41, 43, 42.
            Daemmung_einfuegen(HeatArea, Punkt(40), Punkt(41), Punkt(43), Punkt(42))

            '*** Fläche 5 Innneputz obere rechte Ecke***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(50))
            HeatPoly.AddPoint(Punkt(51))
            HeatPoly.AddPoint(Punkt(52))
            HeatPoly.AddPoint(Punkt(53))
            HeatArea.CreateHeatArea(HeatPoly, Material_Fenster, False, eMeshDensity.Medium, True)

            '*** Fläche 6 Innneputz untere rechte Ecke ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(60))
            HeatPoly.AddPoint(Punkt(61))
            HeatPoly.AddPoint(Punkt(62))
            HeatPoly.AddPoint(Punkt(63))
            HeatArea.CreateHeatArea(HeatPoly, Material_Putz, True, eMeshDensity.Coarse, True)

            '*** Fläche 6 Innneputz untere rechte Ecke ***
            HeatPoly = New Poly2
            HeatPoly.AddPoint(Punkt(70))
            HeatPoly.AddPoint(Punkt(71))
            HeatPoly.AddPoint(Punkt(72))
            HeatPoly.AddPoint(Punkt(73))
            HeatArea.CreateHeatArea(HeatPoly, Material_Putz, True, eMeshDensity.Coarse, True)

            '********************* Randbedingungen anlegen
            '*** Randbedingung 1 außen ***
            BoundaryPoly = New Poly2
            ' The outside line runs from bottom-left corner 33 along the left side of polygon
            ' 30–35 through 32 and 31, and ends at the strip's top-left corner 53.
            BoundaryPoly.AddPoint(Punkt(33))
            BoundaryPoly.AddPoint(Punkt(32))
            BoundaryPoly.AddPoint(Punkt(31))
            BoundaryPoly.AddPoint(Punkt(53))
            HeatArea.CreateHeatBoundary(BoundaryType.Outside, BoundaryPoly, RB_Aussen_1_Farbe, RB_Aussen_1_Text,
                                        RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            '*** Randbedingung 2 innen ***
            BoundaryPoly = New Poly2
            ' The inside line runs up the right face from 23 to 22, along the top of outline 20–25
            ' to 21, then up the strip's right edge to 52.
            BoundaryPoly.AddPoint(Punkt(23))
            BoundaryPoly.AddPoint(Punkt(22))
            BoundaryPoly.AddPoint(Punkt(21))
            BoundaryPoly.AddPoint(Punkt(52))
            HeatArea.CreateHeatBoundary(BoundaryType.Inside, BoundaryPoly, RB_Innen_2_Farbe, RB_Innen_2_Text,
                                        RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            'U-Wert Bereich_1
            HeatArea.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
            'U-Wert Bereich_2
            HeatArea.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

            '******************** Berechnungsart einstellen (Psi/U)
            Select Case Berechnungsart
                ' Same mapping as detail 119020: 0 and 1 select combined Psi and U, 2 the
                ' Psi-input variant, any other value leaves the type unchanged.
                Case 0, 1 'Berechnungsart UPsi
                    HeatArea.CalculationType = eCalculationType.bothPsiAndU
                Case 2 'Berechnungsart UPsi
                    HeatArea.CalculationType = eCalculationType.bothPsiAndU_InpFromPsiValue
            End Select

            '** Masseketten **
            If Berechnungsart >= 0 And Berechnungsart <= 1 Then
                ' Chains appear only for types 0 and 1, each covering one height H on the left
                ' edge x = -D - M2.
                Masskette_einfuegen(HeatArea, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(HeatArea, Punkt(222), Punkt(223), -0.3, "AW")
            End If

            'Textfelder einfügen
            Text_einfuegen(HeatArea, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(HeatArea, Punkt(212), My.Resources.Name_Auswahl_119_021, HAlignment.Center)

            If Beschriftung = True Then  'Beschriftung einfügen
                ' All five flags pass "WO" and use anchors 240 to 248 from the dimension step.
                Fahne_einfuegen(HeatArea, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(HeatArea, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(HeatArea, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(HeatArea, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(HeatArea, Punkt(248), Punkt(249), "5", "WO")
            End If

            ' The wizard closes only after the model is zoomed and its view activated; a failure
            ' in any earlier step keeps it open.
            HeatArea.ZoomAll()
            Application.OnMdiChildActivate(HeatArea.ParentView)

            Me.Close()

        Catch ex As Exception
            ' Errors are shown as message and stack trace joined by "/".
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try

    End Sub

#End Region

#Region "Detail 119031: Balkonbrüstung"

    ''' <summary>
    ''' Prepares the form for detail 119031 with six material selectors and thickness fields,
    ''' filling selectors 1 to 6 from database names and setting a default and limits for each
    ''' thickness.
    ''' </summary>
    Private Sub Detail_119031_Setzen()

        'Berechnungsaufbereitungsart
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Materialauswahl aktivieren
        Dim Materialanzahl As Integer
        ' Indices 1 to 6 are filled; index 0 and 7 to 10 stay Nothing and are not passed on.
        Dim Material(10) As IAECMaterial

        'Materialauswahl und Dicke aktivieren
        Materialanzahl = 6
        Materialauswahl_aktivieren(Materialanzahl)
        Materialdicke_aktivieren(Materialanzahl)

        '** Material festlegen **
        '1. Außenputz
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        '2. Mauerwerk
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        '3. Dämmung
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        '4. Innenputz
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        '5. Stahlbeton
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        '6. Innenmauerwerk
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)

        ' Selector Ix receives Material(Ix); selectors 1 and 4 again get the same entry
        ' Material_Putz.
        For Ix As Integer = 1 To Materialanzahl
            Auswahl_Material(Ix).InitMaterialSelector(Material(Ix))
        Next

        'Dicke Material 1 bis 6 eintragen: aktuellen Sollwert, Minimal- und Maximalwert
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' Every default lies inside its own minimum and maximum, for example 0.175 within 0.15 to
        ' 0.6 for field 2.
        Materialdicke_2_setzen(0.175, 0.15, 0.6)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.015, 0.002, 0.05)
        Materialdicke_5_setzen(0.16, 0.1, 0.3)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)

        ' The detail number passed here matches the picture name loaded by Detail_119031_Vorschau.
        Vorlage_Vorschau(119031)

    End Sub

    Private Sub Detail_119031_Vorschau()
        ' Same path handling as the 119021 preview: backslashes become the platform separator, and
        ' a missing picture makes FromFile throw.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_119031.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
