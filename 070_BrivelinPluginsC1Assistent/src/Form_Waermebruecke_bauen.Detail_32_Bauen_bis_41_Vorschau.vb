' Builds the thermal-bridge models for details 32 and 40, and prepares the input form for details
' 40 and 41. Each *_Setzen routine configures the form: the calculation-type options, how many
' material and thickness fields are active, their default materials and thickness values, and the
' preview picture. Each *_Bauen routine first calls the matching *_Abmessungen routine and then
' reads the shared Punkt and Wirkungslaenge arrays. It creates a PsiTherm view on the active view
' and fills it with heat areas, boundaries, U-value sections, dimension chains, texts and
' insulation hatches. Point indices are the contract between a detail's Abmessungen and Bauen
' routines, so the two routines must be changed together.
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Torvolio.CaltaRa
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.PrilaZo
Imports Brivelin.PlugIns.PsiTherm
Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds detail 32 into a new PsiTherm view and closes the form on success; every geometry
    ''' call reads Punkt or Wirkungslaenge, and only after the Detail_32_Abmessungen call.
    ''' </summary>
    Private Sub Detail_32_Bauen()

        'Daten aus der Form auslesen
        Dim Berechungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' Must stay before any Punkt access below, since every polygon, section, dimension chain
        ' and text position comes from that array.
        Detail_32_Abmessungen()

        Dim view0 As IView = CyCore.Application.ActiveView
        ' The second argument is the Decimal literal 20; if no view comes back, nothing is built
        ' and the form stays open.
        Dim bau As PlugIns.PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView( _
                        view0, 20d)
        If bau Is Nothing = False Then

            ' Heat areas: each Poly2 lists its corners in drawing order and is paired with one
            ' material selector; selector 6 fills both s3 and s5, and selector 2 fills both s7 and
            ' s8.
            Dim s As New Torvolio.CyMath.Geo2D.Poly2

            s.AddPoint(Punkt(1))
            s.AddPoint(Punkt(2))
            s.AddPoint(Punkt(6))
            s.AddPoint(Punkt(5))
            Dim hmaterial As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            bau.CreateHeatArea(s, hmaterial, False, 0, False)

            Dim s2 As New Torvolio.CyMath.Geo2D.Poly2

            s2.AddPoint(Punkt(2))
            s2.AddPoint(Punkt(3))
            s2.AddPoint(Punkt(7))
            s2.AddPoint(Punkt(9))
            s2.AddPoint(Punkt(8))
            s2.AddPoint(Punkt(6))
            Dim hmaterial2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            bau.CreateHeatArea(s2, hmaterial2, False, 2, False)

            Dim s3 As New Torvolio.CyMath.Geo2D.Poly2

            s3.AddPoint(Punkt(12))
            s3.AddPoint(Punkt(14))
            s3.AddPoint(Punkt(16))
            s3.AddPoint(Punkt(15))
            Dim hmaterial3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            bau.CreateHeatArea(s3, hmaterial3, False, 0, False)

            Dim s4 As New Torvolio.CyMath.Geo2D.Poly2

            s4.AddPoint(Punkt(15))
            s4.AddPoint(Punkt(16))
            s4.AddPoint(Punkt(18))
            s4.AddPoint(Punkt(17))
            Dim hmaterial4 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(7).AecMaterial
            ' Only this area passes True as the last argument, the same combination of 1 and True
            ' as the strip area in Detail_40_Bauen.
            bau.CreateHeatArea(s4, hmaterial4, False, 1, True)

            Dim s5 As New Torvolio.CyMath.Geo2D.Poly2

            s5.AddPoint(Punkt(7))
            s5.AddPoint(Punkt(10))
            s5.AddPoint(Punkt(12))
            s5.AddPoint(Punkt(13))
            s5.AddPoint(Punkt(11))
            s5.AddPoint(Punkt(9))
            Dim hmaterial5 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            bau.CreateHeatArea(s5, hmaterial5, False, 1, False)

            Dim s6 As New Torvolio.CyMath.Geo2D.Poly2

            s6.AddPoint(Punkt(10))
            s6.AddPoint(Punkt(3))
            s6.AddPoint(Punkt(22))
            s6.AddPoint(Punkt(23))
            Dim hmaterial6 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            bau.CreateHeatArea(s6, hmaterial6, False, 2, False)

            Dim s7 As New Torvolio.CyMath.Geo2D.Poly2

            s7.AddPoint(Punkt(24))
            s7.AddPoint(Punkt(25))
            s7.AddPoint(Punkt(27))
            s7.AddPoint(Punkt(26))
            Dim hmaterial7 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            bau.CreateHeatArea(s7, hmaterial7, False, 0, False)

            Dim s8 As New Torvolio.CyMath.Geo2D.Poly2

            s8.AddPoint(Punkt(14))
            s8.AddPoint(Punkt(23))
            s8.AddPoint(Punkt(28))
            s8.AddPoint(Punkt(26))
            Dim hmaterial8 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            bau.CreateHeatArea(s8, hmaterial8, False, 1, False)

            Dim s9 As New Torvolio.CyMath.Geo2D.Poly2

            s9.AddPoint(Punkt(25))
            s9.AddPoint(Punkt(27))
            s9.AddPoint(Punkt(28))
            s9.AddPoint(Punkt(29))
            Dim hmaterial9 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            bau.CreateHeatArea(s9, hmaterial9, False, 1, False)

            Dim s10 As New Torvolio.CyMath.Geo2D.Poly2

            s10.AddPoint(Punkt(20))
            s10.AddPoint(Punkt(21))
            s10.AddPoint(Punkt(8))
            s10.AddPoint(Punkt(19))
            Dim hmaterial10 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            ' Only this area uses selector 0 and passes True as the third argument; all other
            ' areas in this method pass False there.
            bau.CreateHeatArea(s10, hmaterial10, True, 3, False)

            ' One outside polyline through four points, then four separate two-point inside
            ' segments that all share the RB_Innen_2 settings, so editing those fields affects all
            ' four.
            Dim b0 As New Torvolio.CyMath.Geo2D.Poly2

            b0.AddPoint(Punkt(17))
            b0.AddPoint(Punkt(13))
            b0.AddPoint(Punkt(11))
            b0.AddPoint(Punkt(8))
            bau.CreateHeatBoundary(BoundaryType.outside, b0, RB_Aussen_1_Farbe, RB_Aussen_1_Text, _
                RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)


            Dim b1 As New Torvolio.CyMath.Geo2D.Poly2

            b1.AddPoint(Punkt(18))
            b1.AddPoint(Punkt(24))
            bau.CreateHeatBoundary(BoundaryType.inside, b1, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim b2 As New Torvolio.CyMath.Geo2D.Poly2

            b2.AddPoint(Punkt(24))
            b2.AddPoint(Punkt(29))
            bau.CreateHeatBoundary(BoundaryType.inside, b2, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim b3 As New Torvolio.CyMath.Geo2D.Poly2

            b3.AddPoint(Punkt(1))
            b3.AddPoint(Punkt(22))
            bau.CreateHeatBoundary(BoundaryType.inside, b3, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim b4 As New Torvolio.CyMath.Geo2D.Poly2

            b4.AddPoint(Punkt(1))
            b4.AddPoint(Punkt(5))
            bau.CreateHeatBoundary(BoundaryType.inside, b4, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Ubauteile

            bau.CreateUValueSection(Punkt(30), Punkt(31), "U1", Wirkungslaenge(1), 1.0)
            ' Both U-value sections take their effective length from Wirkungslaenge indices 1 and
            ' 2 with a factor of 1.0, so that array needs at least three entries.
            bau.CreateUValueSection(Punkt(32), Punkt(33), "U2", Wirkungslaenge(2), 1.0)

            ' Values 0 and 1 both map to SubCase1 and 2 to SubCase3; any other value leaves
            ' CalculationType as the new view set it.
            Select Case Berechungsart
                Case 0, 1
                    bau.CalculationType = eCalculationType.SubCase1
                Case 2
                    bau.CalculationType = eCalculationType.SubCase3
            End Select

            'Masslinien
            Masskette_einfuegen(bau, Punkt(40), Punkt(41), -0.2, "AW")
            ' Both dimension chains use the same offset of -0.2.
            Masskette_einfuegen(bau, Punkt(42), Punkt(43), -0.2, "AAW")


            'Texte
            Text_einfuegen(bau, Punkt(45), My.Resources.Resources.Text_Beheizt)
            Text_einfuegen(bau, Punkt(46), My.Resources.Resources.Text_Beheizt)
            ' The title sits at Punkt(100) and is centred; the two texts above use the default
            ' alignment.
            Text_einfuegen(bau, Punkt(100), My.Resources.Resources.Name_Auswahl_32, HAlignment.Center)


            ' Each hatch takes three corners of one heat area: s7, s8, s5, s5 and s3 in turn, so
            ' moving those area points moves the hatches too.
            Daemmung_einfuegen(bau, Punkt(24), Punkt(26), Punkt(25))
            Daemmung_einfuegen(bau, Punkt(14), Punkt(23), Punkt(26))
            Daemmung_einfuegen(bau, Punkt(7), Punkt(10), Punkt(9))
            Daemmung_einfuegen(bau, Punkt(13), Punkt(11), Punkt(12))
            Daemmung_einfuegen(bau, Punkt(12), Punkt(14), Punkt(15))

            ' Zooms to the new geometry and activates its parent view before the assistant closes
            ' itself.
            bau.ZoomAll()
            Torvolio.CyCore.Application.OnMdiChildActivate(bau.ParentView)

            Me.Close()

        End If
    End Sub

    'Detail 40 - Außenwand 36,5 cm an Decke mit PUR-Ortschaum gedämmt, Balkonplatte
    Private Sub Detail_40_Setzen()

        Dim i As Integer
        ' Indices 0 to 10 exist; slot 0 is never filled and only slots 1 to i are handed to the
        ' selectors.
        Dim Material_Standard(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' Detail 41 calls this with the same arguments.
        Call Berechungsart_Setzen(1, False, False, False, _
            False, False, False)

        'Anzahl Materialfelder festlegen
        i = 6

        'Materialauswahlfelder aktivieren
        Call Materialauswahl_aktivieren(i)

        'Materialdickefelder aktivieren
        Call Materialdicke_aktivieren(i)

        'Standardmaterialen definieren
        Material_Standard(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Slots 1 and 3 both look up Material_Putz, so the two outer layers start with the same
        ' material but keep separate selectors.
        Material_Standard(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material_Standard(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Standard(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material_Standard(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fensterbank)
        Material_Standard(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        'Standardmaterialfelder einrichten
        For j = 1 To i
            ' Runs over exactly the i selectors activated above, so i, the activation calls and
            ' the filled slots must stay in step; a slot left unfilled passes Nothing to
            ' InitMaterialSelector.
            Auswahl_Material(j).InitMaterialSelector(Material_Standard(j))
        Next

        'Dickenbereiche festlegen
        Call Materialdicke_1_setzen(0.01, 0.005, 0.03)
        ' In every call the first value lies between the other two; fields 4 to 6 get zero for all
        ' three.
        Call Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Call Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Call Materialdicke_4_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_5_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_6_setzen(0.0, 0.0, 0.0)


        'Vorlage ins Vorschaubild setzen
        Call Vorlage_Vorschau(40)

    End Sub

    ''' <summary>
    ''' Loads the preview from the plugin folder under the application directory, turning
    ''' backslashes into the platform separator; Image.FromFile throws if the file is absent.
    ''' </summary>
    Private Sub Detail_40_Vorschau()

        'Vorlage ins Vorschaubild setzen
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_40.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Fills Punkt and Wirkungslaenge for detail 40 from the thickness boxes of layers 1 to 3:
    ''' layer 1 is on the positive x side, layer 3 on the negative side, and x = 0 and x = -0.07
    ''' bound a strip centred in the wall.
    ''' </summary>
    Private Sub Detail_40_Abmessungen()

        'Maueröffnung parameterisieren
        Dim Mauerhoehe As Double
        Dim Sprung1 As Double
        Dim Sprung2 As Double
        Dim Sprung3 As Double

        ' Height is three times the total of layers 1 to 3, but at least 1: the defaults 0.01 +
        ' 0.3 + 0.015 = 0.325 give 0.975, so Mauerhoehe is 1; with 0.5 in layer 2, 0.525 gives
        ' 1.575. CSng throws if a box holds no number.
        If ((CSng(Dicke_Material_1.Text)) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) _
            * 3 > 1 Then
            Mauerhoehe = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + _
                CSng(Dicke_Material_3.Text)) * 3
        Else
            Mauerhoehe = 1
        End If

        ' ReDim without Preserve discards points left by a previous detail; 0 to 100 covers the
        ' highest index used, Punkt(100), and Wirkungslaenge gets indices 0 to 2.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        'Mauerreiterentfernung
        Sprung1 = 0.07

        'Konstruktionsachse
        Sprung2 = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) / 2 - Sprung1 / 2

        '1.Mauerreiterunterkante
        Sprung3 = 0.02

        '2.Mauerreiterunterkante
        Dim Sprung4 As Double = 0.03

        ' Sprung2 centres the wall on x = -Sprung1 / 2. With a total of 0.325, Sprung2 = 0.1625 -
        ' 0.035 = 0.1275, the left face is -0.1975 and Punkt(1) lands at -0.1975 + 0.325 = 0.1275.
        ' Punkt(1) to Punkt(4) are the layer faces from right to left at the bottom, y =
        ' -Mauerhoehe.
        Punkt(1) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text), -Mauerhoehe)
        Punkt(2) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text), -Mauerhoehe)
        Punkt(3) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_3.Text), -Mauerhoehe)
        Punkt(4) = New Vector2(-Sprung1 - Sprung2, -Mauerhoehe)
        ' Punkt(5) to Punkt(8) repeat those x positions higher up: Punkt(5) at y = -Sprung3 and
        ' the others one layer-1 thickness lower, for example -0.03 with layer 1 at 0.01.
        Punkt(5) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text), -Sprung3)
        Punkt(6) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text), -Sprung3 - CSng(Dicke_Material_1.Text))
        Punkt(7) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_3.Text), -Sprung3 - CSng(Dicke_Material_1.Text))
        Punkt(8) = New Vector2(-Sprung1 - Sprung2, -Sprung3 - CSng(Dicke_Material_1.Text))
        ' Punkt(9) and Punkt(10) mark the strip edges at that lower height, and Punkt(11) and
        ' Punkt(12) its right edge at -Sprung3 and 0.
        Punkt(9) = New Vector2(0.0, -Sprung3 - CSng(Dicke_Material_1.Text))
        Punkt(10) = New Vector2(-Sprung1, -Sprung3 - CSng(Dicke_Material_1.Text))
        Punkt(11) = New Vector2(0.0, -Sprung3)
        Punkt(12) = New Vector2(0.0, 0.0)
        ' Punkt(13) and Punkt(14) lie Sprung4 = 0.03 beyond the outer face of layer 1, at 0.1575
        ' with the defaults, and bound the selector-5 area together with Punkt(11) and Punkt(12).
        Punkt(13) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + Sprung4, 0.0)
        Punkt(14) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + Sprung4, -Sprung3)
        ' Punkt(15) and Punkt(16) sit 0.01 above Punkt(9) and Punkt(10); with layer 1 at 0.01 they
        ' reach exactly y = -Sprung3, so Punkt(15) coincides with Punkt(11).
        Punkt(15) = New Vector2(0.0, -Sprung3 - CSng(Dicke_Material_1.Text) + 0.01)
        Punkt(16) = New Vector2(-Sprung1, -Sprung3 - CSng(Dicke_Material_1.Text) + 0.01)
        ' The strip rises to +Mauerhoehe while the wall layers reach down to -Mauerhoehe, so the
        ' detail spans 2 × Mauerhoehe vertically.
        Punkt(17) = New Vector2(0.0, Mauerhoehe)
        Punkt(18) = New Vector2(-Sprung1, Mauerhoehe)
        ' Punkt(19) and Punkt(20) cross the wall at half its lower height, and Punkt(21) and
        ' Punkt(22) cross the strip at half its upper height; they become the U-value section
        ' lines.
        Punkt(19) = New Vector2(-Sprung1 - Sprung2 + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text), -Mauerhoehe / 2)
        Punkt(20) = New Vector2(-Sprung1 - Sprung2, -Mauerhoehe / 2)
        Punkt(21) = New Vector2(0.0, Mauerhoehe / 2)
        Punkt(22) = New Vector2(-Sprung1, Mauerhoehe / 2)

        'Ubause
        Punkt(30) = New Vector2(Punkt(4).x, Punkt(12).y)
        ' Punkt(30) to Punkt(31) spans 0 to Mauerhoehe on the left face, and Punkt(32) to
        ' Punkt(33) spans -Mauerhoehe to 0; these copy from Punkt(4), Punkt(12) and Punkt(18), so
        ' they must come after them.
        Punkt(31) = New Vector2(Punkt(4).x, Punkt(18).y)

        Punkt(32) = New Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(33) = New Vector2(Punkt(4).x, Punkt(12).y)
        ' Text anchor at x = Mauerhoehe / 2 on y = 0, for example (0.5, 0) for a height of 1.
        Punkt(34) = New Vector2(Mauerhoehe / 2, Punkt(12).y)


        'Textposition und anderes
        Punkt(100) = New Vector2(Punkt(17).x, Punkt(17).y + 0.3)

        ' Both sections get the full Mauerhoehe as effective length, not the half heights where
        ' their lines are drawn.
        Wirkungslaenge(1) = Mauerhoehe
        Wirkungslaenge(2) = Mauerhoehe

    End Sub

    ''' <summary>
    ''' Follows the same sequence as Detail_32_Bauen with detail 40's points: six heat areas and two
    ''' boundaries, and the form closes only when the view was created.
    ''' </summary>
    Private Sub Detail_40_Bauen()

        'Daten aus der Form auslesen
        Dim Berechungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_40_Abmessungen()

        Dim view0 As IView = CyCore.Application.ActiveView
        Dim bau As PlugIns.PsiTherm.IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView( _
                        view0, 20d)
        If bau Is Nothing = False Then

            Dim s As New Torvolio.CyMath.Geo2D.Poly2

            s.AddPoint(Punkt(1))
            s.AddPoint(Punkt(2))
            s.AddPoint(Punkt(6))
            s.AddPoint(Punkt(9))
            s.AddPoint(Punkt(11))
            s.AddPoint(Punkt(5))
            Dim hmaterial As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            ' The first area covers layer 1 and then turns inward between Punkt(6) and Punkt(11),
            ' up to the strip edge at x = 0.
            bau.CreateHeatArea(s, hmaterial, False, 0, False)

            Dim s2 As New Torvolio.CyMath.Geo2D.Poly2

            s2.AddPoint(Punkt(2))
            s2.AddPoint(Punkt(3))
            s2.AddPoint(Punkt(7))
            s2.AddPoint(Punkt(6))
            Dim hmaterial2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            ' Selectors 2 and 3 take the layers between Punkt(2) and Punkt(3) and between Punkt(3)
            ' and Punkt(4).
            bau.CreateHeatArea(s2, hmaterial2, False, 2, False)

            Dim s3 As New Torvolio.CyMath.Geo2D.Poly2

            s3.AddPoint(Punkt(3))
            s3.AddPoint(Punkt(4))
            s3.AddPoint(Punkt(8))
            s3.AddPoint(Punkt(7))
            Dim hmaterial3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            bau.CreateHeatArea(s3, hmaterial3, False, 0, False)

            Dim s4 As New Torvolio.CyMath.Geo2D.Poly2

            s4.AddPoint(Punkt(9))
            s4.AddPoint(Punkt(10))
            s4.AddPoint(Punkt(16))
            s4.AddPoint(Punkt(15))
            Dim hmaterial4 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            ' The thin area under the strip, from Punkt(9) and Punkt(10) up to Punkt(15) and
            ' Punkt(16), is 0.01 high whatever layer 1's thickness is.
            bau.CreateHeatArea(s4, hmaterial4, False, 0, False)

            Dim s5 As New Torvolio.CyMath.Geo2D.Poly2

            s5.AddPoint(Punkt(11))
            s5.AddPoint(Punkt(12))
            s5.AddPoint(Punkt(13))
            s5.AddPoint(Punkt(14))
            Dim hmaterial5 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            bau.CreateHeatArea(s5, hmaterial5, False, 0, False)

            Dim s6 As New Torvolio.CyMath.Geo2D.Poly2

            s6.AddPoint(Punkt(15))
            s6.AddPoint(Punkt(16))
            s6.AddPoint(Punkt(18))
            s6.AddPoint(Punkt(17))
            Dim hmaterial6 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            ' The strip itself uses selector 4 and passes 1 and True.
            bau.CreateHeatArea(s6, hmaterial6, False, 1, True)

            Dim b0 As New Torvolio.CyMath.Geo2D.Poly2

            b0.AddPoint(Punkt(18))
            b0.AddPoint(Punkt(10))
            b0.AddPoint(Punkt(8))
            b0.AddPoint(Punkt(4))
            ' The outside boundary runs down the strip's left edge, across to the wall's left face
            ' and down to its bottom corner Punkt(4).
            bau.CreateHeatBoundary(BoundaryType.outside, b0, RB_Aussen_1_Farbe, RB_Aussen_1_Text, _
                RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim b1 As New Torvolio.CyMath.Geo2D.Poly2

            b1.AddPoint(Punkt(17))
            b1.AddPoint(Punkt(12))
            b1.AddPoint(Punkt(13))
            b1.AddPoint(Punkt(14))
            b1.AddPoint(Punkt(5))
            b1.AddPoint(Punkt(1))

            ' The inside boundary runs from the strip top down x = 0, around Punkt(13) and
            ' Punkt(14), and down the wall's right face to Punkt(1).
            bau.CreateHeatBoundary(BoundaryType.inside, b1, RB_Innen_2_Farbe, RB_Innen_2_Text, _
                RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            'Ubauteile
            bau.CreateUValueSection(Punkt(21), Punkt(22), "U1", Wirkungslaenge(1), 1.0)
            ' U1 crosses the strip at +Mauerhoehe / 2, and U2 crosses the wall at -Mauerhoehe / 2.
            bau.CreateUValueSection(Punkt(19), Punkt(20), "U2", Wirkungslaenge(2), 1.0)

            ' Same mapping as in Detail_32_Bauen; other values leave the view's own setting.
            Select Case Berechungsart
                Case 0, 1
                    bau.CalculationType = eCalculationType.SubCase1
                Case 2
                    bau.CalculationType = eCalculationType.SubCase3
            End Select

            'Masslinien
            Masskette_einfuegen(bau, Punkt(30), Punkt(31), -0.2, "AW")
            ' Both chains lie on the wall's left face, covering the upper and the lower half.
            Masskette_einfuegen(bau, Punkt(32), Punkt(33), -0.2, "AAW")

            'Texte
            Text_einfuegen(bau, Punkt(34), My.Resources.Resources.Text_Beheizt)
            ' Only one label here, besides the centred title above the strip top.
            Text_einfuegen(bau, Punkt(100), My.Resources.Resources.Name_Auswahl_40, HAlignment.Center)


            ' Only one hatch, placed on three corners of the thin area below the strip.
            Daemmung_einfuegen(bau, Punkt(10), Punkt(9), Punkt(15))

            ' The view is activated before the form closes, so the new detail is in front once the
            ' assistant disappears.
            bau.ZoomAll()
            Torvolio.CyCore.Application.OnMdiChildActivate(bau.ParentView)

            Me.Close()

        End If

    End Sub

#Region "Detail 41"

    'Detail 41 - Außenwand 36,5 cm, Gemauerte Brüstung mit Beton, Terasse
    Private Sub Detail_41_Setzen()

        ' Same setup as detail 40, but with seven fields and Material_Daemmung as the third layer;
        ' the thickness values shift by one field, so field 4 gets the 0.015 values that field 3
        ' gets for detail 40.
        Dim i As Integer
        Dim Material_Standard(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Call Berechungsart_Setzen(1, False, False, False, _
            False, False, False)

        'Anzahl Materialfelder festlegen
        i = 7

        'Materialauswahlfelder aktivieren
        Call Materialauswahl_aktivieren(i)

        'Materialdickefelder aktivieren
        Call Materialdicke_aktivieren(i)

        'Standardmaterialen definieren
        Material_Standard(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Material_Daemmung is looked up for slots 3 and 7, and Material_Putz for slots 1 and 4.
        Material_Standard(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        Material_Standard(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Standard(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Standard(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        Material_Standard(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fensterbank)
        Material_Standard(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        'Standardmaterialfelder einrichten
        For j = 1 To i
            ' Again limited to the i activated selectors; all seven slots are filled above.
            Auswahl_Material(j).InitMaterialSelector(Material_Standard(j))
        Next

        'Dickenbereiche festlegen
        Call Materialdicke_1_setzen(0.01, 0.005, 0.03)
        ' Fields 5 to 7 get zero for all three values.
        Call Materialdicke_2_setzen(0.175, 0.15, 0.6)
        Call Materialdicke_3_setzen(0.1, 0.06, 0.6)
        Call Materialdicke_4_setzen(0.015, 0.005, 0.03)
        Call Materialdicke_5_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_6_setzen(0.0, 0.0, 0.0)
        Call Materialdicke_7_setzen(0.0, 0.0, 0.0)

        'Vorlage ins Vorschaubild setzen
        Call Vorlage_Vorschau(41)

    End Sub

    ''' <summary>
    ''' Same loading as Detail_40_Vorschau, but for Bild_41.png.
    ''' </summary>
    Private Sub Detail_41_Vorschau()

        'Vorlage ins Vorschaubild setzen
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_41.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

#End Region

End Class
