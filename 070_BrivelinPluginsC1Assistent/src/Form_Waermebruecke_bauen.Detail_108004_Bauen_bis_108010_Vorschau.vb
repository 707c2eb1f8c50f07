
' Configures the form for thermal-bridge details 108.004, 108.009 and 108.010, shows their preview
' images, and builds the finished detail in the active view. Each Setzen routine sets the
' calculation options, enables a fixed number of material selectors and thickness fields, loads
' default materials and thickness values, and ends with Vorlage_Vorschau and the detail number.
' Each Bauen routine first calls the matching Abmessungen routine, which rebuilds the shared Punkt
' and Wirkungslaenge arrays from the current text fields. It then turns fixed Punkt indices into
' heat areas, boundaries, U-value sections, dimension chains and labels, and closes the form.
Imports Torvolio.PrilaZo
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyMath.Geo3D
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing

Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Imports Brivelin.PlugIns.PsiTherm

Imports Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Variablen"

#End Region

#Region "Einbau Detail 108.004 Bauteilverbindung - Einfach oder Komplex"

    ''' <summary>
    ''' Builds detail 108.004 from the current form inputs. Every geometric element is read from
    ''' fixed Punkt indices, so the order and meaning of points set by Detail_108004_Abmessungen
    ''' must match the indices used here.
    ''' </summary>
    Private Sub Detail_108004_Bauen()
        Try

            ' Berechnungsart aktualisieren vom Auswahlbereich haben wir nur die Auswahl.Text im Feld, keine Variable
            Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt or Wirkungslaenge read below, because it rebuilds both
            ' arrays from the current text fields.
            Detail_108004_Abmessungen()

            Dim View As IView = CyCore.Application.ActiveView()

            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View)

            ' If no PsiTherm view can be created, the routine returns without any message and the
            ' form stays open.
            If Detail Is Nothing Then

                Return

            End If


            ' Visible selectors 1 to 6 map to Material_1, 3, 5, 7, 9 and 11, following the odd
            ' numbering of the Bereich variables that use them.
            Dim Material_1 As IAECMaterial = Auswahl_Material(1).AecMaterial

            Dim Material_3 As IAECMaterial = Auswahl_Material(2).AecMaterial

            Dim Material_5 As IAECMaterial = Auswahl_Material(3).AecMaterial

            Dim Material_7 As IAECMaterial = Auswahl_Material(4).AecMaterial

            Dim Material_9 As IAECMaterial = Auswahl_Material(5).AecMaterial

            Dim Material_11 As IAECMaterial = Auswahl_Material(6).AecMaterial

            Dim Material_0 As IAECMaterial = Auswahl_Material(0).AecMaterial


            ' The invisible selectors supply the air material (index 0) and the material for
            ' Bereich_13 and Bereich_13A (index 2).
            Dim Material_Luft As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial

            Dim Material_unsichtbar As IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial


            'Materialbereiche erzeugen
            Dim Bereich_1 As New Poly2

            Bereich_1.AddPoint(Punkt(0))
            Bereich_1.AddPoint(Punkt(1))
            Bereich_1.AddPoint(Punkt(2))
            Bereich_1.AddPoint(Punkt(3))
            Bereich_1.AddPoint(Punkt(4))
            Bereich_1.AddPoint(Punkt(5))

            ' Bereich_1 is the six-point area over Punkt 0 to 5. The two inside boundaries further
            ' down run along its edges 0-1 and 0-5.
            Detail.CreateHeatArea(Bereich_1, Material_1, False)


            Dim Bereich_3 As New Poly2

            Bereich_3.AddPoint(Punkt(10))
            Bereich_3.AddPoint(Punkt(11))
            Bereich_3.AddPoint(Punkt(12))
            Bereich_3.AddPoint(Punkt(13))

            ' The third argument is left out here, so the method's default applies, and the mesh
            ' density is set explicitly instead.
            Detail.CreateHeatArea(Bereich_3, Material_3, , eMeshDensity.MeshDensityCoarse)


            Dim Bereich_5 As New Poly2

            Bereich_5.AddPoint(Punkt(20))
            Bereich_5.AddPoint(Punkt(21))
            Bereich_5.AddPoint(Punkt(22))
            Bereich_5.AddPoint(Punkt(23))

            Detail.CreateHeatArea(Bereich_5, Material_5, , eMeshDensity.MeshDensityCoarse)

            ' Adds insulation to the area just created, passing three of its corner points. The
            ' same pattern is repeated for Bereich_11A and Bereich_11B.
            Daemmung_einfuegen(Detail, Punkt(23), Punkt(20), Punkt(22))

            'Materialbereiche erzeugen
            Dim Bereich_7 As New Poly2

            Bereich_7.AddPoint(Punkt(30))
            Bereich_7.AddPoint(Punkt(31))
            Bereich_7.AddPoint(Punkt(32))
            Bereich_7.AddPoint(Punkt(33))

            Detail.CreateHeatArea(Bereich_7, Material_7, False)


            Dim Bereich_9 As New Poly2

            Bereich_9.AddPoint(Punkt(50))
            Bereich_9.AddPoint(Punkt(51))
            Bereich_9.AddPoint(Punkt(52))
            Bereich_9.AddPoint(Punkt(53))

            Detail.CreateHeatArea(Bereich_9, Material_9, , eMeshDensity.MeshDensityCoarse)


            Dim Bereich_11 As New Poly2

            Bereich_11.AddPoint(Punkt(60))
            Bereich_11.AddPoint(Punkt(61))
            Bereich_11.AddPoint(Punkt(62))
            Bereich_11.AddPoint(Punkt(63))

            ' Bereich_11 is the only area in this detail filled with the air material, and it is
            ' meshed at medium density.
            Detail.CreateHeatArea(Bereich_11, Material_Luft, , eMeshDensity.MeshDensityMedium)


            Dim Bereich_11A As New Poly2

            Bereich_11A.AddPoint(Punkt(70))
            Bereich_11A.AddPoint(Punkt(71))
            Bereich_11A.AddPoint(Punkt(72))
            Bereich_11A.AddPoint(Punkt(73))

            Detail.CreateHeatArea(Bereich_11A, Material_11, , eMeshDensity.MeshDensityCoarse)

            Daemmung_einfuegen(Detail, Punkt(71), Punkt(70), Punkt(72))

            'Materialbereiche erzeugen
            Dim Bereich_11B As New Poly2

            Bereich_11B.AddPoint(Punkt(80))
            Bereich_11B.AddPoint(Punkt(81))
            Bereich_11B.AddPoint(Punkt(82))
            Bereich_11B.AddPoint(Punkt(83))

            Detail.CreateHeatArea(Bereich_11B, Material_11, , eMeshDensity.MeshDensityCoarse)

            Daemmung_einfuegen(Detail, Punkt(81), Punkt(80), Punkt(82))


            'Holzbereich Holzfaserdaemmung Hohlraum erzeugen
            Dim Bereich_13 As New Poly2

            Bereich_13.AddPoint(Punkt(90))
            Bereich_13.AddPoint(Punkt(91))
            Bereich_13.AddPoint(Punkt(92))
            Bereich_13.AddPoint(Punkt(93))

            ' Both hollow-space areas use the invisible material with medium mesh density.
            Detail.CreateHeatArea(Bereich_13, Material_unsichtbar, , eMeshDensity.MeshDensityMedium)


            Dim Bereich_13A As New Poly2

            Bereich_13A.AddPoint(Punkt(100))
            Bereich_13A.AddPoint(Punkt(101))
            Bereich_13A.AddPoint(Punkt(102))
            Bereich_13A.AddPoint(Punkt(103))

            Detail.CreateHeatArea(Bereich_13A, Material_unsichtbar, , eMeshDensity.MeshDensityMedium)

            ' The two outside boundary segments 32-31 and 31-73 share Punkt(31), so they form one
            ' continuous outer edge. Each segment carries its own parameter set (RB_Aussen_1 and
            ' RB_Aussen_2).
            Dim aa = New Poly2
            aa.AddPoint(Punkt(32))
            aa.AddPoint(Punkt(31))
            Detail.CreateHeatBoundary(BoundaryType.outside, aa, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim Bereich_11C = New Poly2
            Bereich_11C.AddPoint(Punkt(31))
            Bereich_11C.AddPoint(Punkt(73))
            Detail.CreateHeatBoundary(BoundaryType.outside, Bereich_11C, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            ' Membranundichtheit
            Dim Membran = New Poly2
            ' The two inside boundary segments both start at Punkt(0) and use separate parameter
            ' sets (RB_Innen_1 and RB_Innen_2).
            Membran.AddPoint(Punkt(0))
            Membran.AddPoint(Punkt(1))
            Detail.CreateHeatBoundary(BoundaryType.inside, Membran, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Bereich_17 = New Poly2
            Bereich_17.AddPoint(Punkt(0))
            Bereich_17.AddPoint(Punkt(5))
            Detail.CreateHeatBoundary(BoundaryType.inside, Bereich_17, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' Wirkungslaenge räumlicher Wärmedurchgangskoeffizient

            Dim aus, ein As Vector2

            ' Each U-value section takes its length from Wirkungslaenge, which Abmessungen fills.
            ' Index 0 is not used.
            aus = Punkt(200)
            ein = Punkt(201)

            Detail.CreateUValueSection(aus, ein, "U1", Wirkungslaenge(1))


            Dim aus2, ein2 As Vector2

            aus2 = Punkt(202)
            ein2 = Punkt(203)

            Detail.CreateUValueSection(aus2, ein2, "U2", Wirkungslaenge(2))


            ' Values 0 and 1 give a Psi-only calculation and 2 gives both. Any other value leaves
            ' CalculationType as CreatePsiThermView set it.
            Select Case Berechnungsart
                Case 0, 1
                    Detail.CalculationType = eCalculationType.PsiValueCalculation

                Case 2
                    Detail.CalculationType = eCalculationType.CalculationOfBoth

            End Select

            ' Dimension chains are drawn only for the Psi-only cases. The final argument labels
            ' them AAW and AD.
            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then

                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AD")

            End If

            Text_einfuegen(Detail, Punkt(210), My.Resources.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(Detail, Punkt(212), My.Resources.Resources.Name_Auswahl_108_004, HAlignment.Center)

            ' Flags 1 to 4 point one way ("WO") and flags 5 and 6 the other ("NS"), and all of
            ' them appear only when Beschriftung is set.
            If Beschriftung = True Then

                Fahne_einfuegen(Detail, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(Detail, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "4", "WO")

                Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "6", "NS")
            End If

            ' Den Zoom für Rechteck anpassen und Ansicht aktualisieren
            Detail.ZoomAll()

            ' Activates the new detail's parent view so it becomes the current window before the
            ' form closes.
            Application.OnMdiChildActivate(Detail.ParentView)

            ' The form closes only after a successful build. On an exception it stays open and
            ' shows the message and stack trace instead.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub


#End Region

#Region "Einbau Detail 108.009 Bauteilverbindung mit Glied zwischen Wandteilen"

    ''' <summary>
    ''' Prepares the form for detail 108.009 with three material layers.
    ''' </summary>
    Private Sub Detail_108009_Setzen()
        Dim Anzahl As Integer
        ' The array has eleven slots, but only indices 1 to Anzahl are filled and passed on.
        Dim Material(10) As IAECMaterial
        'Materialauswahl kurzfristig
        Berechungsart_Setzen(1, True, False, False, False, False, False)
        Anzahl = 3
        Materialauswahl_aktivieren(Anzahl)
        Materialdicke_aktivieren(Anzahl)
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        ' Selectors 1 to 3 are the ones Detail_108009_Bauen later reads as Material_1, Material_3
        ' and Material_5.
        For i As Integer = 1 To Anzahl
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' Materialdicken übernehmen
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.2, 0.15, 0.3)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)

        Vorlage_Vorschau(108009)
    End Sub

    ''' <summary>
    ''' Loads the preview image from the plugin folder. Backslashes are replaced with the platform
    ''' separator so the same relative path works on any OS. Image.FromFile keeps the file open
    ''' while the image is in use.
    ''' </summary>
    Private Sub Detail_108009_Vorschau()

        ' Bild einfügen
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_108009.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Recomputes every point of detail 108.009 from the three layer thicknesses and the slope
    ''' Neigung. The geometry is mirrored about x = 0, with Punkt(0) at the origin.
    ''' </summary>
    Private Sub Detail_108009_Abmessungen()

        'Berechnung der Additionsdicke für Material 3 (Dicke2 für Material 1, Dicke3 für Material 2 )
        Dim Dicke1 As Double = CSng(Dicke_Material_1.Text)
        ' CSng parses with the current culture's decimal separator and throws on non-numeric text.
        ' That exception reaches the Catch in Detail_108009_Bauen.
        Dim Dicke2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke3 As Double = CSng(Dicke_Material_3.Text)
        Dim Neigung As Double = CSng(Wert_Neigung.Text)
        Dim Abmessung As Double

        ' The drawing width is three times the total thickness, but at least 1. With the defaults,
        ' 0.01 + 0.2 + 0.1 = 0.31, and 0.31 × 3 = 0.93, so Abmessung = 1. A total of 0.4 would
        ' give 1.2.
        If (Dicke1 + Dicke2 + Dicke3) * 3 > 1 Then
            Abmessung = (Dicke1 + Dicke2 + Dicke3) * 3
        Else : Abmessung = 1
        End If

        ' ReDim without Preserve discards every point from the previous build. Indices 0 to 300
        ' are available.
        ReDim Punkt(300)
        ' Only Wirkungslaenge(1) is set for this detail.
        ReDim Wirkungslaenge(2)

        ' Berechnungspunkte zu vorhandenen Abmessungen setzen
        Punkt(0) = New Vector2(0.0, 0.0)            'Punkt 0,       rechts unten
        ' Punkt(5) is found from Punkt(0) using the angle Neigung + 180 and the distance
        ' Abmessung. Punkt(4) is then offset from it by Dicke1 at Neigung + 90.
        Punkt(5) = New Vector2(Punkt_Polar(Neigung + 180, Abmessung, Punkt(0)))    'Punkt 5,       links unten

        Punkt(4) = New Vector2(Punkt_Polar(Neigung + 90, Dicke1, Punkt(5)))   'Punkt 4,       links unten
        Punkt(3) = New Vector2(Punkt_XWert_Winkel(Neigung, (Punkt(0).x - Punkt(4).x), Punkt(4)))   'Punkt 3,       rechts unten

        ' Negating x mirrors Punkt 5 and 4 about the y-axis, which gives the opposite corners
        ' Punkt 1 and 2.
        Punkt(1) = New Vector2(Punkt(5).x * (-1), Punkt(5).y)  ' Punkt 1,     rechts unten
        Punkt(2) = New Vector2(Punkt(4).x * (-1), Punkt(4).y)  ' Punkt 2,     rechts unten

        ' senkrechter Materialbereich 2 unten rechts (Außenluft I_Luft) um Dicke2 nach rechts versetzt
        Punkt(20) = Punkt(3)
        ' The quad 20-21-22-23 lies on the edge 3-4, offset by Dicke2 in the Neigung + 90
        ' direction.
        Punkt(21) = New Vector2(Punkt_Polar(Neigung + 90, Dicke2, Punkt(20)))
        Punkt(23) = Punkt(4)
        Punkt(22) = New Vector2(Punkt_Polar(Neigung + 90, Dicke2, Punkt(23)))


        ' senkrechter Materialbereich links (Trennplatte) um Dicke3 gedreht, um den gewünschten Winkel versetzt, so dass die Unterkante bündig auf dem Winkel im rechten Bereich aufliegt, um Dicke4 nach rechts versetzt
        Punkt(30) = Punkt(3)
        ' Points 31 and 32 mirror 21 and 22. The second quad 30-33 shares Punkt(3) with the first.
        Punkt(31) = New Vector2(Punkt(21).x * (-1), Punkt(21).y)
        Punkt(33) = Punkt(2)
        Punkt(32) = New Vector2(Punkt(22).x * (-1), Punkt(22).y)

        ' Materialpunkte unten

        Punkt(10) = Punkt(20)
        Punkt(11) = Punkt(21)
        Punkt(12) = Punkt(31)

        ' oberer, waagerechter Materialbereich rechts (Dachbereich II_I) um Dicke3 nach oben versetzt
        Punkt(40) = Punkt(22)
        Punkt(41) = Punkt(21)
        Punkt(42) = Punkt(31)
        Punkt(43) = Punkt(32)

        ' Dicke 3
        Punkt(46) = New Vector2(Punkt_Polar(Neigung + 90, Dicke3, Punkt(40)))

        Punkt(44) = New Vector2(Punkt(46).x * (-1), Punkt(46).y)
        Punkt(45) = New Vector2(Punkt_XWert_Winkel(Neigung, (Punkt(0).x - Punkt(46).x), Punkt(46)))

        ' These are the U-value section endpoints, each Abmessung / 2 along the slope from Punkt 5
        ' and Punkt 46.
        Punkt(200) = New Vector2(Punkt_Polar(Neigung, Abmessung / 2, Punkt(5)))
        Punkt(201) = New Vector2(Punkt_Polar(Neigung, Abmessung / 2, Punkt(46)))

        ' Text "beheizte Seite" neu setzen
        Punkt(210) = New Vector2(Punkt(0).x / 2, Punkt(0).y - 0.7)
        Punkt(211) = New Vector2(Punkt(45).x / 2, Punkt(45).y + 0.3)

        ' Masskette zur Bestimmung der Wirkungslänge
        Punkt(220) = Punkt(46)
        Punkt(221) = Punkt(45)
        Punkt(222) = Punkt(45)
        Punkt(223) = Punkt(44)

        ' Fahnen
        Punkt(240) = New Vector2(Abmessung / 2 + 0.1, (Punkt(3).y - Dicke1 / 2))
        Punkt(241) = New Vector2(Abmessung / 2 + 0.1, (Punkt(3).y + 0.2))

        Punkt(242) = New Vector2(Abmessung / 2 + 0.18, (Punkt(3).y - Dicke1 - Dicke2 / 2))
        Punkt(243) = New Vector2(Abmessung / 2 + 0.18, (Punkt(3).y + 0.2))

        Punkt(244) = New Vector2(Abmessung / 2 + 0.26, (Punkt(3).y - Dicke1 - Dicke2 - Dicke3 / 2))
        Punkt(245) = New Vector2(Abmessung / 2 + 0.26, (Punkt(3).y + 0.2))


        ' This is the length of the polyline 46-45-44, which is also the outside boundary in
        ' Detail_108009_Bauen.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(46), Punkt(45)) + Punkt_Abstand(Punkt(45), Punkt(44))

    End Sub

    ''' <summary>
    ''' Builds detail 108.009. It follows the same sequence as Detail_108004_Bauen with fewer areas,
    ''' one outside and one inside boundary, one U-value section, and no flags.
    ''' </summary>
    Private Sub Detail_108009_Bauen()
        Try

            ' Berechnungsart aktualisieren vom Auswahlbereich haben wir nur die Auswahl.Text im Feld, keine Variable
            Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            Detail_108009_Abmessungen()

            Dim View As IView = CyCore.Application.ActiveView()

            Dim Detail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View)

            If Detail Is Nothing Then

                Return

            End If


            ' Selector 2's material fills both Dicke2 quads (Bereich_3 and Bereich_4). Selector
            ' 3's material fills the seven-point Bereich_5.
            Dim Material_1 As IAECMaterial = Auswahl_Material(1).AecMaterial

            Dim Material_3 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_5 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_0 As IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim Material_Luft As IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial


            'Materialbereiche erzeugen
            Dim Bereich_1 As New Poly2

            ' The corners are added in the order 0-5-4-3-2-1 so the polygon runs around its
            ' outline without crossing itself.
            Bereich_1.AddPoint(Punkt(0))
            Bereich_1.AddPoint(Punkt(5))
            Bereich_1.AddPoint(Punkt(4))
            Bereich_1.AddPoint(Punkt(3))

            Bereich_1.AddPoint(Punkt(2))
            Bereich_1.AddPoint(Punkt(1))

            Detail.CreateHeatArea(Bereich_1, Material_1, False)

            Dim Bereich_2 As New Poly2

            ' This is the three-point area between the two mirrored quads.
            Bereich_2.AddPoint(Punkt(10))
            Bereich_2.AddPoint(Punkt(11))
            Bereich_2.AddPoint(Punkt(12))

            Detail.CreateHeatArea(Bereich_2, Material_Luft, , eMeshDensity.MeshDensityMedium)


            Dim Bereich_3 As New Poly2

            Bereich_3.AddPoint(Punkt(20))
            Bereich_3.AddPoint(Punkt(21))
            Bereich_3.AddPoint(Punkt(22))
            Bereich_3.AddPoint(Punkt(23))

            Detail.CreateHeatArea(Bereich_3, Material_3, , eMeshDensity.MeshDensityCoarse)


            Dim Bereich_4 As New Poly2

            Bereich_4.AddPoint(Punkt(30))
            Bereich_4.AddPoint(Punkt(31))
            Bereich_4.AddPoint(Punkt(32))
            Bereich_4.AddPoint(Punkt(33))


            Detail.CreateHeatArea(Bereich_4, Material_3, , eMeshDensity.MeshDensityCoarse)


            Dim Bereich_5 As New Poly2

            Bereich_5.AddPoint(Punkt(40))
            Bereich_5.AddPoint(Punkt(41))
            Bereich_5.AddPoint(Punkt(42))
            Bereich_5.AddPoint(Punkt(43))
            Bereich_5.AddPoint(Punkt(44))
            Bereich_5.AddPoint(Punkt(45))
            Bereich_5.AddPoint(Punkt(46))

            Detail.CreateHeatArea(Bereich_5, Material_5, , eMeshDensity.MeshDensityCoarse)


            ' The outside boundary follows 46-45-44, which is exactly the polyline whose length is
            ' Wirkungslaenge(1). It uses the RB_Aussen_2 parameters.
            Dim aa = New Poly2
            aa.AddPoint(Punkt(46))
            aa.AddPoint(Punkt(45))
            aa.AddPoint(Punkt(44))
            Detail.CreateHeatBoundary(BoundaryType.outside, aa, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)


            ' Membranundichtheit


            Dim Membran = New Poly2
            ' The inside boundary runs along the bottom edge 5-0-1 of Bereich_1.
            Membran.AddPoint(Punkt(5))
            Membran.AddPoint(Punkt(0))
            Membran.AddPoint(Punkt(1))
            Detail.CreateHeatBoundary(BoundaryType.inside, Membran, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            '_____________________________________________________________________
            ' Wirkungslaenge räumlicher Wärmedurchgangskoeffizient

            Dim aus, ein As Vector2

            aus = Punkt(200)
            ein = Punkt(201)

            Detail.CreateUValueSection(aus, ein, "U1", Wirkungslaenge(1))

            ' This uses the same mapping as 108.004: 0 and 1 give Psi only, 2 gives both, and
            ' other values leave the default.
            Select Case Berechnungsart
                Case 0, 1
                    Detail.CalculationType = eCalculationType.PsiValueCalculation

                Case 2
                    Detail.CalculationType = eCalculationType.CalculationOfBoth

            End Select


            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then

                ' Unlike 108.004, these chains get no label text.
                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3)
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3)
            End If

            Text_einfuegen(Detail, Punkt(210), My.Resources.Resources.Text_Beheizt, HAlignment.Center)
            ' The detail name goes at Punkt(211), which Abmessungen places above Punkt(45).
            Text_einfuegen(Detail, Punkt(211), My.Resources.Resources.Name_Auswahl_108_009, HAlignment.Center)

            ' Den Zoom für Rechteck anpassen und Ansicht aktualisieren
            Detail.ZoomAll()

            Application.OnMdiChildActivate(Detail.ParentView)

            ' The form closes only on success. Any exception, including a parse error in
            ' Abmessungen, leaves it open with a message box.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub


#End Region

#Region "Einbau Detail 108.010 Bauteilverbindung - Aufgeständerte Verschattung"


    ''' <summary>
    ''' Prepares the form for detail 108.010 with five material layers. Unlike the 108.009 version,
    ''' any exception is caught here and shown in a message box.
    ''' </summary>
    Private Sub Detail_108010_Setzen()
        Try
            Dim Anzahl As Integer
            Dim Material(10) As IAECMaterial
            'Materialauswahl kurzfristig
            Berechungsart_Setzen(1, True, False, False, False, False, False, 20, 10, 45)
            Anzahl = 5
            Materialauswahl_aktivieren(Anzahl)
            Materialdicke_aktivieren(Anzahl)
            ' The same plaster material is preset for both selector 1 and selector 3.
            Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
            Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
            Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
            Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
            Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_DAA)
            For i As Integer = 1 To Anzahl
                Auswahl_Material(i).InitMaterialSelector(Material(i))
            Next

            ' Materialdicken übernehmen
            Materialdicke_1_setzen(0.01, 0.002, 0.05)
            Materialdicke_2_setzen(0.3, 0.2, 0.6)
            Materialdicke_3_setzen(0.015, 0.002, 0.05)
            Materialdicke_4_setzen(0.2, 0.12, 0.3)
            Materialdicke_5_setzen(0.1, 0.05, 0.3)

            Vorlage_Vorschau(108010)

        Catch ex As Exception
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the 108.010 preview image the same way as for 108.009, with the separator adjusted for
    ''' the platform.
    ''' </summary>
    Private Sub Detail_108010_Vorschau()

        ' Bild einfügen
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_108010.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub


#End Region

End Class
