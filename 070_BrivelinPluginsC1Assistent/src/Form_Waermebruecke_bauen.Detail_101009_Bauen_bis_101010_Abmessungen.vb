' Builds a two-dimensional thermal-bridge detail in a PsiTherm view from the form's material and
' thickness inputs, and prepares the form for detail 101010. Detail_101009_Bauen calls its
' dimension routine first, then reads the shared Punkt and Wirkungslaenge arrays to add material
' areas, boundaries, U-value sections, dimension chains, labels and optional flags, and finally
' closes the form. Detail_101010_Setzen sets up the input rows, default materials and thickness
' ranges for 101010. Detail_101010_Abmessungen converts the thickness text boxes into the numbered
' points and effective lengths that a build routine later reads, so it must run before those
' arrays are used.
#Region "USING"

Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm

#End Region ' USING

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "MEMBER"

#Region "STEUERELEMENTE"

#End Region 'STEUERELEMENTE

#Region "ALLGEMEINE_VARIABLEN"

#End Region 'ALLGEMEINE_VARIABLEN

#Region "MATERIALAUSWAHL_VARIABLEN"

#End Region 'MATERIALAUSWAHL_VARIABLEN

#Region "RANDBEDINGUNGEN_VARIABLEN"

#End Region 'RANDBEDINGUNGEN VARIABLEN

#Region "ABMESSUNGEN_VARIABLEN"

#End Region 'ABMESSUNGEN VARIABLEN

#End Region 'MEMBER

#Region "DETAILS"

#Region "DETAILS BAUEN"

    ''' <summary>
    ''' Creates a new detail view, fills it from Punkt and Wirkungslaenge, and closes the form only
    ''' when every step succeeds.
    ''' </summary>
    Private Sub Detail_101009_Bauen()
        ' Any exception is shown in a message box; Me.Close is then skipped, so the form stays
        ' open.
        Try
            ' Calculation Type
            Dim iAuswahlRechenart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Vektoren Berechnen
            Detail_101009_Abmessungen()

            ' Erzeuge neues Fenster. Kopiere Eigenschaften und Einstellungen von Alt auf Neu
            Dim View As CyCore.IView = CyCore.Application.ActiveView
            ' The new view is derived from the currently active view; if none is returned, the
            ' routine ends silently and the form stays open.
            Dim Detail As IPsiDetailElement = Global.Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)
            If Detail Is Nothing Then
                Exit Sub
            End If

            ' Materialauswahl Objektdefinition
            Dim El As IAECMaterial
            ' Selector rows 2 to 8 supply the named layer materials; row 0 is read separately into
            ' El for the two areas that pass True.
            Dim Estrich As IAECMaterial = Me.Auswahl_Material(2).AecMaterial
            Dim Daemmung As IAECMaterial = Me.Auswahl_Material(3).AecMaterial
            Dim Decke_YTONG As IAECMaterial = Me.Auswahl_Material(4).AecMaterial
            Dim Putz As IAECMaterial = Me.Auswahl_Material(5).AecMaterial
            Dim Mauerwerk_YTONG_WD As IAECMaterial = Me.Auswahl_Material(6).AecMaterial
            Dim Mauerwerk_Multipor_WA As IAECMaterial = Me.Auswahl_Material(7).AecMaterial
            Dim Innenputz As IAECMaterial = Me.Auswahl_Material(8).AecMaterial

            ' Polygon erstellen und in Detail einbinden (koordinaten-System Punkt-Liste)
#Region "Materialdefinition"

            ' Each area is a closed four-corner polygon taken from Punkt in outline order, so
            ' reordering the AddPoint calls would produce a crossed shape rather than a rectangle.
            Dim PA As New Poly2
            PA.AddPoint(Me.Punkt(20))
            PA.AddPoint(Me.Punkt(21))
            PA.AddPoint(Me.Punkt(22))
            PA.AddPoint(Me.Punkt(23))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PA, Estrich)

            Dim PB As New Poly2
            PB.AddPoint(Me.Punkt(30))
            PB.AddPoint(Me.Punkt(31))
            PB.AddPoint(Me.Punkt(32))
            PB.AddPoint(Me.Punkt(33))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PB, Daemmung, False, 2)

            ' After this area is added, Daemmung_einfuegen receives three of its corners (40, 43,
            ' 41).
            Dim PC As New Poly2
            PC.AddPoint(Me.Punkt(40))
            PC.AddPoint(Me.Punkt(41))
            PC.AddPoint(Me.Punkt(42))
            PC.AddPoint(Me.Punkt(43))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PC, Decke_YTONG, False, 1)

            'Dämmschicht Einfügen
            Call Daemmung_einfuegen(Detail, Me.Punkt(40), Me.Punkt(43), Me.Punkt(41))

            Dim PD As New Poly2
            PD.AddPoint(Me.Punkt(50))
            PD.AddPoint(Me.Punkt(51))
            PD.AddPoint(Me.Punkt(52))
            PD.AddPoint(Me.Punkt(53))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PD, Putz)

            ' This outline mixes corners from two point groups (100/103 and 60/64), so it depends
            ' on those groups sharing coordinates.
            Dim PE As New Poly2
            PE.AddPoint(Me.Punkt(100))
            PE.AddPoint(Me.Punkt(103))
            PE.AddPoint(Me.Punkt(60))
            PE.AddPoint(Me.Punkt(64))
            ' Fläche zu Detail hinzufügen
            El = Me.Auswahl_Material(0).AecMaterial
            Call Detail.CreateHeatArea(PE, El, True, 2)

            Dim PF As New Poly2
            PF.AddPoint(Me.Punkt(140))
            PF.AddPoint(Me.Punkt(141))
            PF.AddPoint(Me.Punkt(142))
            PF.AddPoint(Me.Punkt(143))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PF, Putz)

            Dim PG As New Poly2
            PG.AddPoint(Me.Punkt(130))
            PG.AddPoint(Me.Punkt(131))
            PG.AddPoint(Me.Punkt(132))
            PG.AddPoint(Me.Punkt(133))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PG, Daemmung, False, 1)

            ' Reuses corners 65 and 61, so this area meets PL and the area at corner 61 without a
            ' gap.
            Dim Ph As New Poly2
            Ph.AddPoint(Me.Punkt(101))
            Ph.AddPoint(Me.Punkt(65))
            Ph.AddPoint(Me.Punkt(61))
            Ph.AddPoint(Me.Punkt(102))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(Ph, Daemmung, False, 1)

            ' As with PC, Daemmung_einfuegen is given three corners of this area (120, 123, 121).
            Dim PI As New Poly2
            PI.AddPoint(Me.Punkt(120))
            PI.AddPoint(Me.Punkt(121))
            PI.AddPoint(Me.Punkt(122))
            PI.AddPoint(Me.Punkt(123))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PI, Innenputz)

            'Dämmschicht Einfügen
            Call Daemmung_einfuegen(Detail, Me.Punkt(120), Me.Punkt(123), Me.Punkt(121))

            Dim PK As New Poly2
            PK.AddPoint(Me.Punkt(110))
            PK.AddPoint(Me.Punkt(111))
            PK.AddPoint(Me.Punkt(112))
            PK.AddPoint(Me.Punkt(113))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PK, Mauerwerk_Multipor_WA)

            ' Corner 64 is also in PE and corner 65 is also in Ph, which ties this area to both
            ' neighbours.
            Dim PL As New Poly2
            PL.AddPoint(Me.Punkt(64))
            PL.AddPoint(Me.Punkt(65))
            PL.AddPoint(Me.Punkt(62))
            PL.AddPoint(Me.Punkt(63))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PL, Estrich)

            Dim PM As New Poly2
            PM.AddPoint(Me.Punkt(70))
            PM.AddPoint(Me.Punkt(71))
            PM.AddPoint(Me.Punkt(72))
            PM.AddPoint(Me.Punkt(73))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PM, Mauerwerk_YTONG_WD, False, 2)

            Dim PN As New Poly2
            PN.AddPoint(Me.Punkt(80))
            PN.AddPoint(Me.Punkt(81))
            PN.AddPoint(Me.Punkt(82))
            PN.AddPoint(Me.Punkt(83))
            ' Fläche zu Detail hinzufügen
            Call Detail.CreateHeatArea(PN, Putz)

            ' Uses the row 0 material again, with the same True flag as PE.
            Dim PP As New Poly2
            PP.AddPoint(Me.Punkt(150))
            PP.AddPoint(Me.Punkt(151))
            PP.AddPoint(Me.Punkt(152))
            PP.AddPoint(Me.Punkt(153))
            ' Fläche zu Detail hinzufügen
            El = Me.Auswahl_Material(0).AecMaterial
            Call Detail.CreateHeatArea(PP, El, True, 2)

#End Region ' Materialdefinition

#Region "Randbedingungendefinition"

            ' Polygon erstellen und in Detail einbinden (Bauteile)

            Dim PO As New Poly2
            ' The single outside boundary runs from Punkt(82) to Punkt(52) and uses the
            ' RB_Aussen_1 settings.
            PO.AddPoint(Me.Punkt(82))
            PO.AddPoint(Me.Punkt(52))
            ' Randbedingung zu Detail hinzufügen
            Call Detail.CreateHeatBoundary(BoundaryType.outside, PO, Me.RB_Aussen_1_Farbe, Me.RB_Aussen_1_Text, Me.RB_Aussen_1_Psi_Temp, Me.RB_Aussen_1_Psi_Rs, Me.RB_Aussen_1_f_Temp, Me.RB_Aussen_1_f_Rs)

            ' The three inside segments form the chain 23 → 1 → 64 → 63, each starting where the
            ' last ended, all with the same RB_Innen_2 settings.
            Dim PP1 As New Poly2
            PP1.AddPoint(Me.Punkt(23))
            PP1.AddPoint(Me.Punkt(1))
            ' Randbedingung zu Detail hinzufügen
            Call Detail.CreateHeatBoundary(BoundaryType.inside, PP1, Me.RB_Innen_2_Farbe, Me.RB_Innen_2_Text, Me.RB_Innen_2_Psi_Temp, Me.RB_Innen_2_Psi_Rs, Me.RB_Innen_2_f_Temp, Me.RB_Innen_2_f_Rs)

            Dim PP2 As New Poly2
            PP2.AddPoint(Me.Punkt(1))
            PP2.AddPoint(Me.Punkt(64))
            ' Randbedingung zu Detail hinzufügen
            Call Detail.CreateHeatBoundary(BoundaryType.inside, PP2, Me.RB_Innen_2_Farbe, Me.RB_Innen_2_Text, Me.RB_Innen_2_Psi_Temp, Me.RB_Innen_2_Psi_Rs, Me.RB_Innen_2_f_Temp, Me.RB_Innen_2_f_Rs)

            Dim PP3 As New Poly2
            PP3.AddPoint(Me.Punkt(64))
            PP3.AddPoint(Me.Punkt(63))
            ' Randbedingung zu Detail hinzufügen
            Call Detail.CreateHeatBoundary(BoundaryType.inside, PP3, Me.RB_Innen_2_Farbe, Me.RB_Innen_2_Text, Me.RB_Innen_2_Psi_Temp, Me.RB_Innen_2_Psi_Rs, Me.RB_Innen_2_f_Temp, Me.RB_Innen_2_f_Rs)

#End Region ' Randbedingungendefinition

#Region "U-Wert Berechung"

            ' Wirkungslaenge(1) and (2) must be filled by the dimension routine before this point;
            ' U1 and U2 are the section names shown in the detail.
            Call Detail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)

            Call Detail.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)

#End Region ' U-Wert Berechnung

#Region "Abmessungen Einfügen"

            ' Berechungsart Einfügen
            Select Case iAuswahlRechenart
                ' Item data 0 and 1 both map to Instationary and 2 maps to Periodic; any other
                ' value leaves the calculation type as the view was created.
                Case 0, 1
                    Detail.CalculationType = eCalculationType.Instationary
                Case 2
                    Detail.CalculationType = eCalculationType.Periodic
            End Select

            ' Abmessungen Einfügen
            If iAuswahlRechenart >= 0 And iAuswahlRechenart <= 1 Then
                ' Dimension chains are drawn only for item data 0 or 1, each offset by -0.3 from
                ' its measured line.
                Masskette_einfuegen(Detail, Punkt(220), Punkt(221), -0.3, "AAW1")
                Masskette_einfuegen(Detail, Punkt(222), Punkt(223), -0.3, "AAW2")
            End If

            ' Beschriftung Einfügen
            Call Text_einfuegen(Detail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            ' Both regions labelled with the same heated text; Punkt(212) then receives the
            ' detail's name.
            Call Text_einfuegen(Detail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)

            Call Text_einfuegen(Detail, Punkt(212), My.Resources.Name_Auswahl_101_009, HAlignment.Center)

#End Region 'Abmessungen einfügen 

            ' Fahne zur Beschriftung
            If Beschriftung = True Then
                ' Six numbered flags, each drawn from an anchor point to a leader end point
                ' (244/245 through 254/255), only when Beschriftung is True.
                Call Fahne_einfuegen(Detail, Punkt(244), Punkt(245), "1", "SN")
                Call Fahne_einfuegen(Detail, Punkt(246), Punkt(247), "2", "WO")
                Call Fahne_einfuegen(Detail, Punkt(248), Punkt(249), "3", "WO")
                Call Fahne_einfuegen(Detail, Punkt(250), Punkt(251), "4", "WO")
                Call Fahne_einfuegen(Detail, Punkt(252), Punkt(253), "5", "WO")
                Call Fahne_einfuegen(Detail, Punkt(254), Punkt(255), "6", "WO")
            End If

            ' Dateigröße auf die Detailzeichnung Anpassen
            Call Detail.ZoomAll()

            ' Aktualisiere das Eigenschaftenfenster, indem die Neuen Eigenschaften geladen werden (Objektspezifisch)
            Call CyCore.Application.OnMdiChildActivate(Detail.ParentView)

            ' Schließe das Fenster
            Me.Close()

        Catch ex As Exception
            ' Reports the failure but keeps the form open.
            MsgBox(ex.Message)
        End Try

    End Sub

#End Region 'DETAILS BAUEN

#Region "DETAILS SETZEN"

    ''' <summary>
    ''' Prepares the form for detail 101010: calculation view, nine active rows, default materials,
    ''' thickness defaults and ranges, then the preview.
    ''' </summary>
    Private Sub Detail_101010_Setzen()

        Dim i As Integer
        Dim AktiveZeilen As Integer

        ' Only indices 1 to 9 are filled, matching selector rows 1 to AktiveZeilen.
        Dim Material(10) As IAECMaterial

        ' Konstruktionsansicht setzen
        Call Berechungsart_Setzen(2, False, False, False, True, False, False)

        'Zeilen die ausgeblendet werden sollen (inklusive)
        AktiveZeilen = 9

        'Material aktivieren
        Call Materialauswahl_aktivieren(AktiveZeilen)

        'Materialdicken aktivieren
        Call Materialdicke_aktivieren(AktiveZeilen)

        'Materialauswahl füllen
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Rows 4 and 7 both look up Material_Putz, and rows 5 and 8 both look up
        ' Material_Mauerwerk_YTONG_WD; each row gets its own lookup result.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

        ' AktiveZeilen sets both how many rows are activated and how many selectors are
        ' initialised, so changing it means extending Material and the thickness calls to match.
        For i = 1 To AktiveZeilen
            Call Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next i
        'Materialschichtdicke einstellen (am, min,max)
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' Arguments are value, minimum and maximum in metres, following the "(am, min,max)" order;
        ' row 2, for example, starts at 0.05 and allows 0.03 to 0.2.
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Call Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Call Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_8_setzen(0.24, 0.175, 0.6)
        ' Row 9 has value, minimum and maximum all set to 0.
        Call Materialdicke_9_setzen(0.0, 0.0, 0.0)
        Call Vorlage_Vorschau(101010)
    End Sub

    Private Sub Detail_101010_Vorschau()
        ' The backslashes in the relative path are replaced with the platform's directory
        ' separator, so the same string also works where '/' is the separator.
        Me.PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101010-beheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Converts the eight thickness inputs into coordinates in Punkt and two effective lengths in
    ''' Wirkungslaenge, with the origin at Punkt(1) = (0, 0); Ay values stack downward in y, and Ax
    ''' values stack leftward in x.
    ''' </summary>
    Private Sub Detail_101010_Abmessungen()

        Dim Ay1 As Double
        Dim Ay2 As Double
        Dim Ay4 As Double
        Dim Ax1 As Double
        Dim Ax2 As Double
        Dim Ax3 As Double
        Dim Ax4 As Double
        Dim Ax6 As Double
        Dim Ay_Drittel As Double

        'Abmessung in Metern

        'Initialisierung Parameter aus den Eingabefenster 
        Ay1 = CSng(Dicke_Material_1.Text)
        ' CSng parses with the current culture and throws on text that is not a number; because
        ' this routine has no Try, the error reaches the caller. Each value passes through Single
        ' precision before it is stored as a Double.
        Ay2 = CSng(Dicke_Material_2.Text)
        Ay4 = CSng(Dicke_Material_3.Text)
        Ax1 = CSng(Dicke_Material_4.Text)
        Ax2 = CSng(Dicke_Material_5.Text)
        Ax3 = CSng(Dicke_Material_6.Text)
        Ax4 = CSng(Dicke_Material_7.Text)
        Ax6 = CSng(Dicke_Material_8.Text)

        ' Ax7 and Ax9 are fixed widths in metres that are not tied to any input row.
        Dim Ax7 As Double = 0.05
        Dim Ax9 As Double = 0.07

        'Nebenrechnungen
        If (Ax1 + Ax2 + Ax3 + Ax4) * 3 > 1 Then
            ' The height is three times the total of Ax1 to Ax4, but never below 1 m. With 0.01,
            ' 0.175, 0.1 and 0.015 (the first arguments of Materialdicke_4 to _7_setzen), 0.3 × 3
            ' = 0.9, so Ay_Drittel becomes 1; with Ax2 = 0.6, 0.725 × 3 = 2.175 is used.
            Ay_Drittel = (Ax1 + Ax2 + Ax3 + Ax4) * 3
        Else
            ' This 1 m minimum keeps the upper and lower regions at least 1 m tall even for thin
            ' layers.
            Ay_Drittel = 1
        End If

        'Punktevektoren deklarieren (Spalte 1 = x-Richtung, Spalte 2 = y-Richtung)
        ReDim Me.Punkt(300)
        ' ReDim without Preserve discards earlier points; Punkt then holds indices 0 to 300 and
        ' Wirkungslaenge holds 0 to 2, so every point must be reassigned here before any build
        ' routine reads it.
        ReDim Me.Wirkungslaenge(2)

        'Grundkörper (neue Version Material)
        Punkt(1) = New Vector2(0, 0)
        ' The base block runs from y = 0 down to -(Ay1 + Ay2) and spans x from 0 to Ay_Drittel.
        Punkt(2) = New Vector2(0, 0 - Ay1 - Ay2)
        Punkt(3) = New Vector2(Ay_Drittel, 0)
        Punkt(4) = New Vector2(Ay_Drittel, 0 - Ay1 - Ay2)

        'Beschriftung
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, 0 - Ay1)
        Punkt(7) = New Vector2(0.02, 0 - Ay1 - Ay2 / 2)
        Punkt(8) = New Vector2(0.02, 0 - Ay1 - Ay2)
        Punkt(9) = New Vector2(Ay_Drittel, 0 - Ay1)
        Punkt(10) = New Vector2(Ay_Drittel, 0 - Ay1 - Ay2 / 2)

        ' Polygon erstellen und in Detail einbinden
        Punkt(20) = (Punkt(2))
        ' Groups 20, 30, 40 and 50 are strips of width Ax1, Ax2, Ax3 and Ax4, each starting where
        ' the last ended, running from y = -(Ay1 + Ay2) up to Ay_Drittel; each group's first and
        ' last corners copy the previous group's edge.
        Punkt(21) = New Vector2(0 - Ax1, 0 - Ay1 - Ay2)
        Punkt(22) = New Vector2(0 - Ax1, Ay_Drittel)
        Punkt(23) = New Vector2(0, Ay_Drittel)

        Punkt(30) = (Punkt(21))
        Punkt(31) = New Vector2(0 - Ax1 - Ax2, 0 - Ay1 - Ay2)
        Punkt(32) = New Vector2(0 - Ax1 - Ax2, Ay_Drittel)
        Punkt(33) = (Punkt(22))

        Punkt(40) = (Punkt(31))
        Punkt(41) = New Vector2(0 - Ax1 - Ax2 - Ax3, 0 - Ay1 - Ay2)
        Punkt(42) = New Vector2(0 - Ax1 - Ax2 - Ax3, Ay_Drittel)
        Punkt(43) = (Punkt(32))

        ' Both points lie Ay_Drittel below the band that ends at -(Ay1 + Ay2 + Ay4).
        Punkt(44) = New Vector2(0 - Ax1 - Ax2, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)
        Punkt(45) = New Vector2(0 - Ax1 - Ax2 - Ax3, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)

        Punkt(50) = (Punkt(41))
        Punkt(51) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2)
        Punkt(52) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, Ay_Drittel)
        Punkt(53) = (Punkt(42))

        ' The x terms cancel to -Ax2 + Ax6 here and to -Ax1 - Ax2 + Ax6 on the next line. With Ax1
        ' = 0.01, Ax2 = 0.175 and Ax6 = 0.24, these give 0.065 and 0.055, a strip of width Ax1 in
        ' the lower region.
        Punkt(60) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6 + Ax1, 0 - Ay1 - Ay2 - Ay4)
        Punkt(61) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6, 0 - Ay1 - Ay2 - Ay4)
        Punkt(62) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)
        Punkt(63) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6 + Ax1, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)

        Punkt(70) = (Punkt(61))
        Punkt(71) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3, 0 - Ay1 - Ay2 - Ay4)
        Punkt(72) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)
        Punkt(73) = (Punkt(62))

        Punkt(80) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4, 0 - Ay1 - Ay2 - Ay4)
        Punkt(81) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2 - Ay4)
        Punkt(82) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)
        Punkt(83) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)

        Punkt(100) = (Punkt(4))
        ' The x value simplifies to -Ax1 - Ax2 + Ax6 - Ax9; with the example values, -0.185 + 0.24
        ' - 0.07 = -0.015.
        Punkt(101) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6 - Ax9, 0 - Ay1 - Ay2)
        Punkt(102) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6 - Ax9, 0 - Ay1 - Ay2 - Ay4)
        Punkt(103) = New Vector2(Ay_Drittel, 0 - Ay1 - Ay2 - Ay4)

        ' The strip from here to Punkt(111) is Ax6 - Ax7 - Ax9 wide, for example 0.24 - 0.05 -
        ' 0.07 = 0.12; Ax6 below 0.12 would reverse it, but the row 8 minimum of 0.175 leaves
        ' 0.055.
        Punkt(110) = New Vector2(0 - Ax1 - Ax2 + Ax7, 0 - Ay1 - Ay2)
        Punkt(111) = (Punkt(101))
        Punkt(112) = (Punkt(102))
        Punkt(113) = New Vector2(0 - Ax1 - Ax2 + Ax7, 0 - Ay1 - Ay2 - Ay4)

        ' This strip is Ax7 (0.05) wide, starts at x = -Ax1 - Ax2, and spans the Ay4 band.
        Punkt(130) = New Vector2(0 - Ax1 - Ax2, 0 - Ay1 - Ay2)
        Punkt(131) = New Vector2(0 - Ax1 - Ax2 + Ax7, 0 - Ay1 - Ay2)
        Punkt(132) = New Vector2(0 - Ax1 - Ax2 + Ax7, 0 - Ay1 - Ay2 - Ay4)
        Punkt(133) = New Vector2(0 - Ax1 - Ax2, 0 - Ay1 - Ay2 - Ay4)

        ' This strip is Ax4 wide at the outer face and also lies within the Ay4 band.
        Punkt(140) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2)
        Punkt(141) = New Vector2(0 - Ax1 - Ax2 - Ax3, 0 - Ay1 - Ay2)
        Punkt(142) = New Vector2(0 - Ax1 - Ax2 - Ax3, 0 - Ay1 - Ay2 - Ay4)
        Punkt(143) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2 - Ay4)

        Punkt(150) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2)
        Punkt(151) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)
        ' This area extends a fixed 1 m beyond the outer face, from the top of the Ay4 band to the
        ' bottom of the lower region.
        Punkt(152) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 - 1, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel)
        Punkt(153) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 - 1, 0 - Ay1 - Ay2)

        'U-Wert Berechnung
        Punkt(200) = New Vector2(0, Ay_Drittel / 2)
        ' The U-value cut is a horizontal line halfway up the upper region, from x = 0 to the
        ' outer face.
        Punkt(201) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, Ay_Drittel / 2)

        ' The lower cut lies at mid-height of the lower region, from x = -Ax2 + Ax6 (same as
        ' Punkt(60)) to the outer face.
        Punkt(202) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6 + Ax1, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel / 2)
        Punkt(203) = New Vector2(0 - Ax1 - Ax2 - Ax3 - Ax4, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel / 2)

        'Text
        Punkt(210) = New Vector2(Ay_Drittel / 2, Ay_Drittel / 2)
        ' Texts sit at the centres of the upper and lower regions, horizontally at Ay_Drittel / 2.
        Punkt(211) = New Vector2(Ay_Drittel / 2, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel / 2)
        ' Punkt(41), Punkt(3) and Punkt(42) are already set above, so this title point can be
        ' centred between them, 0.3 above the top edge.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)

        'Abmessungen
        Punkt(220) = New Vector2(Punkt(51).x, Punkt(41).y)
        ' Both chains lie on the outer face x: the first spans the upper region, and the second
        ' spans from the bottom of the lower region to y = -(Ay1 + Ay2).
        Punkt(221) = New Vector2(Punkt(51).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(51).x, Punkt(82).y)
        Punkt(223) = New Vector2(Punkt(51).x, Punkt(140).y)

        ' Each flag pair is an anchor at the middle of a y-layer and a leader end 0.2 above the
        ' top; x offsets of 0.1, 0.18 and 0.26 keep the three leaders apart.
        Punkt(240) = New Vector2(Ay_Drittel / 2 + 0.1, Punkt(3).y - Ay1 / 2)
        Punkt(241) = New Vector2(Ay_Drittel / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Ay_Drittel / 2 + 0.18, Punkt(3).y - Ay1 - Ay2 / 2)
        Punkt(243) = New Vector2(Ay_Drittel / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Ay_Drittel / 2 + 0.26, Punkt(3).y - Ay1 - Ay2 - Ay4 / 2)
        Punkt(245) = New Vector2(Ay_Drittel / 2 + 0.26, Punkt(3).y + 0.2)

        ' Anchors sit at the middle of the Ax1 to Ax4 strips; the leader ends sit at x = 0.1 and
        ' rise in 0.08 steps from Ay_Drittel / 2 + 0.1.
        Punkt(246) = New Vector2(Punkt(1).x - Ax1 / 2, Ay_Drittel / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Ay_Drittel / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Ax1 - Ax2 / 2, Ay_Drittel / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Ay_Drittel / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Ax1 - Ax2 - Ax3 / 2, Ay_Drittel / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Ay_Drittel / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Ax1 - Ax2 - Ax3 - Ax4 / 2, Ay_Drittel / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, Ay_Drittel / 2 + 0.34)
        ' The anchor simplifies to x = -Ax1 - Ax2 + Ax6 / 2, the middle of the Ax6-wide strip,
        ' placed 0.2 below the middle of the lower region.
        Punkt(254) = New Vector2(Punkt(1).x - Ax1 - Ax2 - Ax3 - Ax4 + Ax4 + Ax3 + Ax6 / 2, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel / 2 - 0.2)
        ' After this point, the effective lengths are set to the upper height plus Ay1 + Ay2 for
        ' the inner section, and to the lower height plus Ay4 for the outer section; for example,
        ' with Ay_Drittel = 1 and Ay1 = Ay2 = 0.05, Ay4 = 0.2, these give 1.1 and 1.2.
        Punkt(255) = New Vector2(Punkt(63).x + 0.1, 0 - Ay1 - Ay2 - Ay4 - Ay_Drittel / 2 - 0.2)

        'U-Wert Berechnung der Wärmflussrichtung
        'U-Wert Berechnung innere Temperatur 
        Wirkungslaenge(1) = Ay_Drittel + Ay1 + Ay2
        'U-Wert Berechnung äußere Temperatur
        Wirkungslaenge(2) = Ay_Drittel + Ay4

    End Sub

#End Region 'DETAILS SETZEN

#End Region 'DETAILS

End Class
