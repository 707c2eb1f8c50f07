' Sets up and builds thermal-bridge details 100 and 101 inside the plug-in form. Detail_100_Setzen
' fills six material selectors and their thickness inputs, and Detail_100_Vorschau shows the
' preview image. Detail_100_Bauen reads the chosen calculation type and calls
' Detail_100_Abmessungen, which rebuilds the shared Punkt and Wirkungslaenge arrays from the
' thickness and slope text boxes. Bauen then turns those points into heat areas, boundaries,
' U-value sections, dimensions and labels in a new PsiTherm view, and closes the form. Detail 101
' is set up with ten materials and its own preview image.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region " Detail100"

    ''' <summary>
    ''' Prepares the form for detail 100, with six material slots, default thicknesses and the
    ''' preview.
    ''' </summary>
    Private Sub Detail_100_Setzen()

        Dim Zahl_Material As Integer = 6
        ' Slot 0 stays empty, so index i here matches selector Auswahl_Material(i) in the loop
        ' below.
        Dim AecMaterial(10) As IAECMaterial

        Berechungsart_Setzen(1, True, False, False, False, False, False)

        Materialauswahl_aktivieren(Zahl_Material)
        Materialdicke_aktivieren(Zahl_Material)

        ' Slots 1 and 3 both look up the plaster material, for the inner and outer faces of the
        ' wall.
        AecMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AecMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        AecMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AecMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AecMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        AecMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)

        For i As Integer = 1 To Zahl_Material

            Call Auswahl_Material(i).InitMaterialSelector(AecMaterial(i))

        Next i

        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.1, 0.06, 0.2)
        Materialdicke_5_setzen(0.18, 0.16, 0.24, 2, 0.01)
        ' Slot 6 gets zero thickness because its region in Bauen, Feld18, is drawn with the fixed
        ' offsets Erdreich_Tief and Erdreich_Nord rather than a thickness box.
        Materialdicke_6_setzen(0.0, 0.0, 0.0)
        Vorlage_Vorschau(100)
    End Sub

    Private Sub Detail_100_Vorschau()
        ' Swapping backslashes for the platform separator lets the same relative path resolve on
        ' other file systems; Image.FromFile throws if the picture is absent.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_100.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' The heated room lies in the quadrant x &gt; 0, y &lt; 0, with the inside faces on the lines
    ''' x = 0 and y = 0. Wall layers 1 to 3 run toward negative x, and layers 4 and 5 stack upward
    ''' from y = 0. Every thickness is parsed from its text box with CSng.
    ''' </summary>
    Private Sub Detail_100_Abmessungen()

        Try
            Dim Berechnung_Innen As Double
            Dim Erdreich_Nord As Double
            Dim Erdreich_Tief As Double
            Dim Abstand_Neigung As Double
            Dim Dicke_Bodenplatte As Double
            Dim x_Erdreich_Nord As Double
            Dim y_Erdreich_Nord As Double

            ' The modelled inner extent is three times the wall thickness, but never less than 1.
            ' Example: 0.01 + 0.3 + 0.015 = 0.325, times 3 is 0.975, so 1.0 is used; with a 0.6
            ' wall, 0.625 times 3 gives 1.875.
            If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
                Berechnung_Innen = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
            Else
                Berechnung_Innen = 1.0
            End If

            ' ReDim without Preserve clears any points from an earlier run; the upper bound of 100
            ' is needed because Punkt(100) holds the title position.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)

            Erdreich_Tief = 0.1
            Erdreich_Nord = 0.1
            Abstand_Neigung = 0.04
            x_Erdreich_Nord = 0.2
            Dicke_Bodenplatte = 0.07
            y_Erdreich_Nord = 0.05

            ' Points 1 to 4 mark the layer faces at y = 0. With the defaults, x is 0, -0.01, -0.31
            ' and -0.325.
            Punkt(1) = New Vector2(0.0, 0.0)
            Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), 0.0)
            Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0.0)
            Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), 0.0)
            ' Points 5 to 8 repeat the same x values at the bottom edge, y = -Berechnung_Innen.
            Punkt(5) = New Vector2(0.0, -Berechnung_Innen)
            Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -Berechnung_Innen)
            Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Berechnung_Innen)
            Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -Berechnung_Innen)
            ' Points 9 and 10 split the strip above the masonry, 0.07 and then 0.05 inward from
            ' its outer face. With the defaults they sit at -0.24 and -0.19; Feld19, Feld20 and
            ' Feld17 meet there.
            Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Bodenplatte, 0.0)
            Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Bodenplatte + y_Erdreich_Nord, 0.0)
            Punkt(11) = New Vector2(0.0 + Berechnung_Innen, 0.0)

            ' Points 12 to 15 lie on the top edge at height d4 + d5, and points 16 and 17 lie at
            ' height d5. With d4 = 0.1 and d5 = 0.18 these heights are 0.28 and 0.18, and
            ' Punkt(17).x = -0.19 + 0.1 = -0.09.
            Punkt(12) = New Vector2(Punkt(4).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
            Punkt(13) = New Vector2(Punkt(3).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
            Punkt(14) = New Vector2(Punkt(9).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
            Punkt(15) = New Vector2(Punkt(10).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
            Punkt(16) = New Vector2(Punkt(10).x, 0 + CSng(Dicke_Material_5.Text))
            Punkt(17) = New Vector2(Punkt(10).x + Erdreich_Tief, 0 + CSng(Dicke_Material_5.Text))
            Punkt(18) = New Vector2(Punkt(16).x, 0 + CSng(Dicke_Material_5.Text) + Erdreich_Nord)
            Punkt(19) = New Vector2(Punkt(17).x, 0 + CSng(Dicke_Material_5.Text) + Erdreich_Nord)
            Punkt(20) = New Vector2(Punkt(11).x, 0 + CSng(Dicke_Material_5.Text))
            Punkt(21) = New Vector2(Punkt(11).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))

            ' Points 22 to 28 follow the slope angle in Wert_Neigung, starting Abstand_Neigung
            ' away from Punkt(18), and they outline the Feld21 region.
            Punkt(22) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 270, Abstand_Neigung, Punkt(18)))

            ' Point 23 is aligned to the height of Punkt(18) when layer 4 is thinner than
            ' Erdreich_Nord, and to the top edge otherwise. The default d4 of 0.1 is not below
            ' 0.1, so the second branch applies.
            If CSng(Dicke_Material_4.Text) < Erdreich_Nord Then
                Punkt(23) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), Punkt(18).y - Punkt(22).y, Punkt(22)))
            Else
                Punkt(23) = New Vector2(Punkt_YWert_Winkel(CSng(Wert_Neigung.Text), Punkt(21).y - Punkt(22).y, Punkt(22)))
            End If
            Punkt(24) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text), Berechnung_Innen, Punkt(22)))
            Punkt(25) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, x_Erdreich_Nord, Punkt(24)))
            ' Punkt(27) is computed before Punkt(26) because 26 is offset from 27.
            Punkt(27) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 180, Berechnung_Innen, Punkt(22)))
            Punkt(26) = New Vector2(Punkt_Polar(CSng(Wert_Neigung.Text) + 90, x_Erdreich_Nord, Punkt(27)))
            Punkt(28) = New Vector2(Punkt_XWert_Winkel(CSng(Wert_Neigung.Text) + 180, Punkt(22).x - Punkt(12).x, Punkt(22)))

            ' For a thin layer 4, points 30 to 38 trace an extra step around the block at points
            ' 16 to 19. Otherwise they collapse onto Punkt(12), Punkt(18), Punkt(19) and
            ' Punkt(15), which leaves repeated vertices in Feld21 and lets Bauen skip the step in
            ' the ground boundary.
            If CSng(Dicke_Material_4.Text) < Erdreich_Nord Then
                Punkt(29) = Punkt(12)
                Punkt(30) = New Vector2(Punkt(17).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
                Punkt(31) = New Vector2(Punkt(16).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
                Punkt(32) = New Vector2(Punkt(17).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
                Punkt(33) = New Vector2(Punkt(16).x, 0 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text))
                Punkt(34) = Punkt(18)
                Punkt(35) = Punkt(31)
                Punkt(36) = Punkt(18)
                Punkt(37) = Punkt(19)
                Punkt(38) = Punkt(30)
            Else
                Punkt(29) = Punkt(12)
                Punkt(30) = Punkt(19)
                Punkt(31) = Punkt(18)
                Punkt(32) = Punkt(15)
                Punkt(33) = Punkt(12)
                Punkt(34) = Punkt(12)
                Punkt(35) = Punkt(12)
                Punkt(36) = Punkt(12)
                Punkt(37) = Punkt(12)
                Punkt(38) = Punkt(12)
            End If

            ' Label and section anchors: 40 sits 0.35 above the top edge, and 41 is the centre of
            ' the heated quadrant. 42 to 43 cut vertically through the roof layers at x =
            ' Berechnung_Innen / 2, and 44 to 45 cut horizontally through the wall at y =
            ' -Berechnung_Innen / 2.
            Punkt(40) = New Vector2(0.0 + (Berechnung_Innen / 2), Punkt(21).y + 0.35)
            Punkt(41) = New Vector2(0.0 + (Berechnung_Innen / 2), 0 - (Berechnung_Innen / 2))
            Punkt(42) = New Vector2(Punkt(41).x, Punkt(11).y)
            Punkt(43) = New Vector2(Punkt(41).x, Punkt(21).y)
            Punkt(44) = New Vector2(Punkt(5).x, Punkt(41).y)
            Punkt(45) = New Vector2(Punkt(8).x, Punkt(41).y)
            Punkt(100) = New Vector2(Punkt(25).x, Punkt(25).y + 0.3)

            ' Points 12 and 21 share y, so the first length is the horizontal span
            ' Berechnung_Innen + d1 + d2 + d3 (1.325 with the defaults). Points 8 and 12 share x,
            ' so the second is Berechnung_Innen + d4 + d5 (1.28).
            Wirkungslaenge(1) = Punkt_Abstand(Punkt(12), Punkt(21))
            Wirkungslaenge(2) = Punkt_Abstand(Punkt(8), Punkt(12))
        Catch ex As Exception
            ' Errors, for example unparsable thickness text, are shown in a message box and are
            ' not rethrown, so the caller continues afterwards.
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the detail 100 model in a new PsiTherm view, using the points that
    ''' Detail_100_Abmessungen has just computed.
    ''' </summary>
    Private Sub Detail_100_Bauen()

        Try
            Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' This call must come first, because every polygon, boundary and length below reads
            ' Punkt and Wirkungslaenge.
            Call Detail_100_Abmessungen()

            Dim view As IView = Application.ActiveView
            ' If no view is created, the method returns early and leaves the form open.
            Dim Psi As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
            If Psi Is Nothing Then
                Exit Sub
            End If
            ' HeatArea
            Dim Feld21 As New Poly2()
            ' The sloped region takes its material from selector 0. It is the only area created
            ' with the third argument True and ExtraFine mesh density.
            Call Feld21.AddPoint(Punkt(29))
            Call Feld21.AddPoint(Punkt(33))
            Call Feld21.AddPoint(Punkt(34))
            Call Feld21.AddPoint(Punkt(23))
            Call Feld21.AddPoint(Punkt(24))
            Call Feld21.AddPoint(Punkt(25))
            Call Feld21.AddPoint(Punkt(26))
            Call Feld21.AddPoint(Punkt(27))
            Call Feld21.AddPoint(Punkt(28))
            Dim AecMaterial As IAECMaterial = Auswahl_Material(0).AecMaterial
            Call Psi.CreateHeatArea(Feld21, AecMaterial, True, eMeshDensity.ExtraFine, False)

            ' Inner wall layer, material 1, between x = 0 and -d1.
            Dim Feld1 As New Poly2()
            Call Feld1.AddPoint(Punkt(1))
            Call Feld1.AddPoint(Punkt(2))
            Call Feld1.AddPoint(Punkt(6))
            Call Feld1.AddPoint(Punkt(5))
            Dim AecMaterial_2 As IAECMaterial = Auswahl_Material(1).AecMaterial
            Call Psi.CreateHeatArea(Feld1, AecMaterial_2, False, eMeshDensity.Normal, False)
            ' Putz
            Dim Feld2 As New Poly2()
            Call Feld2.AddPoint(Punkt(2))
            Call Feld2.AddPoint(Punkt(3))
            Call Feld2.AddPoint(Punkt(7))
            Call Feld2.AddPoint(Punkt(6))
            Dim AecMaterial_3 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Call Psi.CreateHeatArea(Feld2, AecMaterial_3, False, eMeshDensity.Fine, False)
            ' Mauerwerk
            Dim Feld3 As New Poly2()
            Call Feld3.AddPoint(Punkt(8))
            Call Feld3.AddPoint(Punkt(7))
            Call Feld3.AddPoint(Punkt(13))
            Call Feld3.AddPoint(Punkt(12))
            Dim AecMaterial_4 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Call Psi.CreateHeatArea(Feld3, AecMaterial_4, False, eMeshDensity.Normal, False)

            ' Slab of thickness d5 from Punkt(10) to the room edge, material 5.
            Dim Feld17 As New Poly2()
            Call Feld17.AddPoint(Punkt(10))
            Call Feld17.AddPoint(Punkt(11))
            Call Feld17.AddPoint(Punkt(20))
            Call Feld17.AddPoint(Punkt(16))
            Dim AecMaterial_5 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Call Psi.CreateHeatArea(Feld17, AecMaterial_5, False, eMeshDensity.Fine, False)

            ' Fixed block of Erdreich_Tief by Erdreich_Nord above the slab end, material 6.
            Dim Feld18 As New Poly2()
            Call Feld18.AddPoint(Punkt(16))
            Call Feld18.AddPoint(Punkt(17))
            Call Feld18.AddPoint(Punkt(19))
            Call Feld18.AddPoint(Punkt(18))
            Dim AecMaterial_6 As IAECMaterial = Auswahl_Material(6).AecMaterial
            Call Psi.CreateHeatArea(Feld18, AecMaterial_6, False, eMeshDensity.Normal, False)

            ' Strip above the middle wall layer, 0.07 wide, reusing material 2.
            Dim Feld19 As New Poly2()
            Call Feld19.AddPoint(Punkt(3))
            Call Feld19.AddPoint(Punkt(9))
            Call Feld19.AddPoint(Punkt(14))
            Call Feld19.AddPoint(Punkt(13))
            Dim AecMaterial_7 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Call Psi.CreateHeatArea(Feld19, AecMaterial_7, False, eMeshDensity.Fine, False)
            ' Mauerwerk
            Dim Feld20 As New Poly2()
            Call Feld20.AddPoint(Punkt(9))
            Call Feld20.AddPoint(Punkt(10))
            Call Feld20.AddPoint(Punkt(15))
            Call Feld20.AddPoint(Punkt(14))
            Dim AecMaterial_8 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Call Psi.CreateHeatArea(Feld20, AecMaterial_8, False, eMeshDensity.Normal, False)
            ' Daemmung
            Dim Feld22 As New Poly2()
            Call Feld22.AddPoint(Punkt(21))
            Call Feld22.AddPoint(Punkt(20))
            Call Feld22.AddPoint(Punkt(17))
            Call Feld22.AddPoint(Punkt(30))
            Call Feld22.AddPoint(Punkt(31))
            Call Feld22.AddPoint(Punkt(32))
            Dim AecMaterial_9 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Call Psi.CreateHeatArea(Feld22, AecMaterial_9, False, eMeshDensity.Normal, False)
            ' Daemmung
            Dim Punktfeld1 As New Poly2()
            ' Outside boundary along the outer face, from the bottom corner up to the top corner.
            Call Punktfeld1.AddPoint(Punkt(8))
            Call Punktfeld1.AddPoint(Punkt(12))
            Call Psi.CreateHeatBoundary(BoundaryType.outside, Punktfeld1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            ' Erdreich
            Dim Punktfeld2 As New Poly2()
            Call Punktfeld2.AddPoint(Punkt(12))
            ' The step points are added only in the thin-layer case; otherwise Punkt(35) equals
            ' Punkt(12) and the boundary runs straight from 12 to 21.
            If Not Punkt(35).x = Punkt(12).x Then
                Call Punktfeld2.AddPoint(Punkt(35))
                Call Punktfeld2.AddPoint(Punkt(36))
                Call Punktfeld2.AddPoint(Punkt(37))
                Call Punktfeld2.AddPoint(Punkt(38))
            End If
            Call Punktfeld2.AddPoint(Punkt(21))
            Call Psi.CreateHeatBoundary(BoundaryType.Ground, Punktfeld2, RB_Unbeheizt_1_Farbe, RB_Unbeheizt_1_Text, RB_Unbeheizt_1_Psi_Temp, RB_Unbeheizt_1_Psi_Rs, RB_Unbeheizt_1_f_Temp, RB_Unbeheizt_1_f_Rs)

            ' The two inside faces, the underside at y = 0 and the wall face at x = 0, get
            ' separate boundary settings.
            Dim Punktfeld3 As New Poly2()
            Call Punktfeld3.AddPoint(Punkt(11))
            Call Punktfeld3.AddPoint(Punkt(1))
            Call Psi.CreateHeatBoundary(BoundaryType.inside, Punktfeld3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

            Dim Punktfeld4 As New Poly2()
            Call Punktfeld4.AddPoint(Punkt(1))
            Call Punktfeld4.AddPoint(Punkt(5))
            Call Psi.CreateHeatBoundary(BoundaryType.inside, Punktfeld4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Start As Vector2 = Punkt(42)
            Dim Ende As Vector2 = Punkt(43)
            ' Each section uses the matching influence length from Abmessungen; the last arguments
            ' differ, 0.8 and 1.0.
            Call Psi.CreateUValueSection(Start, Ende, "U1", Wirkungslaenge(1), 0.8)

            Dim Start2 As Vector2 = Punkt(44)
            Dim Ende2 As Vector2 = Punkt(45)
            Call Psi.CreateUValueSection(Start2, Ende2, "U2", Wirkungslaenge(2), 1.0)

            ' Items 0 and 1 select linear calculation and item 2 quadratic; any other value leaves
            ' the view's setting unchanged.
            Select Case Berechnungsart
                Case 0, 1
                    Psi.CalculationType = eCalculationType.Linear
                Case 2
                    Psi.CalculationType = eCalculationType.Quadratic

            End Select

            Call Masskette_einfuegen(Psi, Punkt(12), Punkt(21), -0.2, "AD")
            Call Masskette_einfuegen(Psi, Punkt(8), Punkt(12), -0.2, "AAW")
            Call Text_einfuegen(Psi, Punkt(40), My.Resources.Text_Unbeheizt)
            Call Text_einfuegen(Psi, Punkt(41), My.Resources.Text_Beheizt)
            Call Text_einfuegen(Psi, Punkt(100), My.Resources.Name_Auswahl_100, HAlignment.Center)
            Call Daemmung_einfuegen(Psi, Punkt(14), Punkt(9), Punkt(15))
            Call Daemmung_einfuegen(Psi, Punkt(20), Punkt(17), Punkt(21))

            ' A third insulation symbol is drawn only when the top edge is more than 0.02 above
            ' Punkt(18). With d4 = 0.1 and d5 = 0.18, 0.28 is not above 0.30, so it is skipped;
            ' with d4 = 0.2, 0.38 qualifies.
            If Punkt(15).y > Punkt(18).y + 0.02 Then
                Call Daemmung_einfuegen(Psi, Punkt(18), Punkt(19), Punkt(15))
            End If

            Psi.ZoomAll()
            ' The new view is activated before the form closes itself.
            Call Application.OnMdiChildActivate(Psi.ParentView)

            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub

#End Region

#Region " Detail101"

    ''' <summary>
    ''' Prepares the form for detail 101, with ten material slots, default thicknesses and the
    ''' preview.
    ''' </summary>
    Private Sub Detail_101_Setzen()

        Dim Zahl_Material As Integer = 10
        Dim AecMaterial(10) As IAECMaterial

        Berechungsart_Setzen(1, True, False, False, False, False, False)

        Materialauswahl_aktivieren(Zahl_Material)
        Materialdicke_aktivieren(Zahl_Material)

        AecMaterial(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AecMaterial(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        AecMaterial(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AecMaterial(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        ' Slots 4 and 7 both use the insulation material; slot 10 is the air-space material.
        AecMaterial(5) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        AecMaterial(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        AecMaterial(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AecMaterial(8) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        AecMaterial(9) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        AecMaterial(10) = AECManager.MaterialDatabase.FindMaterial(Material_Luftraum)

        For i As Integer = 1 To Zahl_Material

            Call Auswahl_Material(i).InitMaterialSelector(AecMaterial(i))

        Next i

        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.18, 0.16, 0.24)
        Materialdicke_5_setzen(0.0125, 0.01, 0.02, 4, 0.005)
        Materialdicke_6_setzen(0.18, 0.16, 0.24, 2, 0.01)
        Materialdicke_7_setzen(0.05, 0.03, 0.1)
        Materialdicke_8_setzen(0.05, 0.03, 0.1)
        ' Slots 9 and 10 get zero thickness, in the same way as slot 6 of detail 100.
        Materialdicke_9_setzen(0.0, 0.0, 0.0)
        Materialdicke_10_setzen(0.0, 0.0, 0.0)
        Vorlage_Vorschau(101)
    End Sub

    Private Sub Detail_101_Vorschau()
        ' The path is built the same way as for detail 100, pointing at the picture for 101.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
