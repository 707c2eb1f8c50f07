' Builds a two-dimensional thermal-bridge detail in a PsiTherm view from the layer thicknesses and
' materials chosen on this form. For each detail number, a Setzen routine prepares the form with
' calculation modes, six material selectors, thickness values and a preview. An Abmessungen
' routine turns the entered thicknesses into corner points in the shared Punkt array and effective
' lengths in Wirkungslaenge. A Bauen routine reads those indices to create heat areas, boundaries,
' U-value sections, dimension chains, texts and flags, so it calls its Abmessungen first. In the
' 108004 geometry the inner corner lies at the origin, layers 1 to 4 stack toward negative x, and
' layers 5 and 6 stack toward positive y.
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '-------------------------------------------------------------------------

    '-------------------------------------------------------------------------

    '-------------------------------------------------------------------------

    '-------------------------------------------------------------------------

    '-------------------------------------------------------------------------

    Private Sub Detail_108003_Bauen()
        ' An exception from reading inputs or building the view is caught at the end and shown
        ' with its stack trace. The form then stays open, because Me.Close is only reached on
        ' success.
        Try
            ' The item data of the selected calculation-type entry, not its list position, decides
            ' the calculation type and whether dimension chains are drawn further down.
            Dim Berechnungsart As Integer = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Must run before any Punkt or Wirkungslaenge lookup below, since it rebuilds those
            ' arrays from the current thickness inputs.
            Detail_108003_Abmessungen()

            Dim viw As Torvolio.CyCore.IView = Torvolio.CyCore.Application.ActiveView
            ' Creates the detail view on top of the active view. If the plug-in returns Nothing,
            ' the routine stops before any geometry is added and the form stays open.
            Dim psiv As Brivelin.PlugIns.PsiTherm.IPsiDetailElement = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(viw, 20)

            If psiv Is Nothing Then
                Return
            End If

            ' Selector indices map to regions unevenly: visible selectors 1 to 5 give the outer
            ' and insulation materials, while hidden selectors 0, 2 and 3 supply the interior and
            ' the two hidden filler materials.
            Dim Material_aussen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Material_Daemmung_2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Material_Daemmung_3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Material_Daemmung_4 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim Material_Daemmung_5 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim Material_Daemmung_6 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(0).AecMaterial
            Dim Material_innen As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(0).AecMaterial
            Dim Material_unsichtbar_1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(2).AecMaterial
            Dim Material_unsichtbar_2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material_unsichtbar(3).AecMaterial

            '---------------------------------------------------------------------

            Dim m1 As New Torvolio.CyMath.Geo2D.Poly2 : m1.AddPoint(Punkt(0)) : m1.AddPoint(Punkt(1)) : m1.AddPoint(Punkt(2)) : m1.AddPoint(Punkt(3)) : m1.AddPoint(Punkt(4)) : m1.AddPoint(Punkt(5)) : psiv.CreateHeatArea(m1, Material_aussen, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Normal)
            Dim m2 As New Torvolio.CyMath.Geo2D.Poly2 : m2.AddPoint(Punkt(10)) : m2.AddPoint(Punkt(11)) : m2.AddPoint(Punkt(12)) : m2.AddPoint(Punkt(13)) : psiv.CreateHeatArea(m2, Material_Daemmung_2, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Dense)
            Dim m3 As New Torvolio.CyMath.Geo2D.Poly2 : m3.AddPoint(Punkt(30)) : m3.AddPoint(Punkt(31)) : m3.AddPoint(Punkt(32)) : m3.AddPoint(Punkt(33)) : psiv.CreateHeatArea(m3, Material_Daemmung_3, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Normal)
            Dim m4 As New Torvolio.CyMath.Geo2D.Poly2 : m4.AddPoint(Punkt(50)) : m4.AddPoint(Punkt(51)) : m4.AddPoint(Punkt(52)) : m4.AddPoint(Punkt(53)) : psiv.CreateHeatArea(m4, Material_Daemmung_4, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Dense)
            Dim m5 As New Torvolio.CyMath.Geo2D.Poly2 : m5.AddPoint(Punkt(60)) : m5.AddPoint(Punkt(61)) : m5.AddPoint(Punkt(62)) : m5.AddPoint(Punkt(63)) : psiv.CreateHeatArea(m5, Material_innen, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Coarse)
            ' Daemmung_einfuegen gets three corners of the region just created. The corner order
            ' differs between m6 and a2/a3, so keep it when editing these lines.
            Dim m6 As New Torvolio.CyMath.Geo2D.Poly2 : m6.AddPoint(Punkt(110)) : m6.AddPoint(Punkt(111)) : m6.AddPoint(Punkt(112)) : m6.AddPoint(Punkt(113)) : psiv.CreateHeatArea(m6, Material_unsichtbar_2, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Coarse) : Daemmung_einfuegen(psiv, Punkt(110), Punkt(113), Punkt(111))

            Dim a1 As New Torvolio.CyMath.Geo2D.Poly2 : a1.AddPoint(Punkt(120)) : a1.AddPoint(Punkt(121)) : a1.AddPoint(Punkt(122)) : a1.AddPoint(Punkt(123)) : psiv.CreateHeatArea(a1, Material_Daemmung_2, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Coarse)
            Dim a2 As New Torvolio.CyMath.Geo2D.Poly2 : a2.AddPoint(Punkt(70)) : a2.AddPoint(Punkt(71)) : a2.AddPoint(Punkt(72)) : a2.AddPoint(Punkt(73)) : psiv.CreateHeatArea(a2, Material_Daemmung_5, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Dense) : Daemmung_einfuegen(psiv, Punkt(71), Punkt(70), Punkt(72))
            Dim a3 As New Torvolio.CyMath.Geo2D.Poly2 : a3.AddPoint(Punkt(80)) : a3.AddPoint(Punkt(81)) : a3.AddPoint(Punkt(82)) : a3.AddPoint(Punkt(83)) : psiv.CreateHeatArea(a3, Material_Daemmung_5, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Dense) : Daemmung_einfuegen(psiv, Punkt(81), Punkt(80), Punkt(82))
            Dim a4 As New Torvolio.CyMath.Geo2D.Poly2 : a4.AddPoint(Punkt(90)) : a4.AddPoint(Punkt(91)) : a4.AddPoint(Punkt(92)) : a4.AddPoint(Punkt(93)) : psiv.CreateHeatArea(a4, Material_unsichtbar_1, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Coarse)
            Dim a5 As New Torvolio.CyMath.Geo2D.Poly2 : a5.AddPoint(Punkt(100)) : a5.AddPoint(Punkt(101)) : a5.AddPoint(Punkt(102)) : a5.AddPoint(Punkt(103)) : psiv.CreateHeatArea(a5, Material_unsichtbar_1, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Coarse)

            '---------------------------------------------------------------------

            Dim l1 As New Torvolio.CyMath.Geo2D.Poly2 : l1.AddPoint(Punkt(32)) : l1.AddPoint(Punkt(31)) : psiv.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.outside, l1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            Dim l2 As New Torvolio.CyMath.Geo2D.Poly2 : l2.AddPoint(Punkt(31)) : l2.AddPoint(Punkt(73)) : psiv.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.outside, l2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

            ' Both inside boundaries start at Punkt(0), so they meet at that corner.
            Dim l3 As New Torvolio.CyMath.Geo2D.Poly2 : l3.AddPoint(Punkt(0)) : l3.AddPoint(Punkt(1)) : psiv.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, l3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)
            Dim l4 As New Torvolio.CyMath.Geo2D.Poly2 : l4.AddPoint(Punkt(0)) : l4.AddPoint(Punkt(5)) : psiv.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, l4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            '---------------------------------------------------------------------

            Dim s1 As Torvolio.CyMath.Vector2 = Punkt(200)
            Dim e1 As Torvolio.CyMath.Vector2 = Punkt(201)
            psiv.CreateUValueSection(s1, e1, "U1", Wirkungslaenge(1), 1)

            Dim s2 As Torvolio.CyMath.Vector2 = Punkt(202)
            Dim e2 As Torvolio.CyMath.Vector2 = Punkt(203)
            psiv.CreateUValueSection(s2, e2, "U2", Wirkungslaenge(2), 1)

            '---------------------------------------------------------------------

            Select Case Berechnungsart
                Case 0, 1 : psiv.CalculationType = Brivelin.PlugIns.PsiTherm.eCalculationType.Psi_f_U
                Case 2 : psiv.CalculationType = Brivelin.PlugIns.PsiTherm.eCalculationType.U
            End Select

            '---------------------------------------------------------------------

            If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then
                Masskette_einfuegen(psiv, Punkt(220), Punkt(221), -0.3, "AAW")
                Masskette_einfuegen(psiv, Punkt(222), Punkt(223), -0.3, "AD")
            End If

            '---------------------------------------------------------------------

            Text_einfuegen(psiv, Punkt(210), My.Resources.Text_Beheizt, Torvolio.CyGUI.Drawing.HAlignment.Center)
            Text_einfuegen(psiv, Punkt(212), My.Resources.Name_Auswahl_108_003, Torvolio.CyGUI.Drawing.HAlignment.Center)

            ' Numbered flags are only added when Beschriftung is set. The last argument is WO for
            ' flags 1 to 3 and NS for flags 4 and 5.
            If Beschriftung = True Then
                Fahne_einfuegen(psiv, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(psiv, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(psiv, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(psiv, Punkt(246), Punkt(247), "4", "NS")
                Fahne_einfuegen(psiv, Punkt(248), Punkt(249), "5", "NS")
            End If

            '---------------------------------------------------------------------

            psiv.ZoomAll()
            Torvolio.CyCore.Application.OnMdiChildActivate(psiv.ParentView)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message + " / " + ex.StackTrace)
        End Try
    End Sub

    Private Sub Detail_108004_Setzen()
        ' Prepares the form for detail 108004 with one calculation-type setting, six layers with
        ' preset materials and thickness values, and the preview.
        Dim Anzahl_Schichten As Integer
        ' Sized 0 to 10 so layer numbers can serve directly as indices. Only 1 to 6 are filled;
        ' index 0 stays empty.
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anzahl_Schichten = 6
        ' Both activation calls receive the same layer count that the selector loop below uses.
        Materialauswahl_aktivieren(Anzahl_Schichten)
        Materialdicke_aktivieren(Anzahl_Schichten)
        ' Materials are looked up by name in the material database. Layers 1 and 4 share the
        ' plaster entry, and layers 3 and 6 share the same masonry entry.
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WD)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Dach_YTONG)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        For Anzahl As Integer = 1 To Anzahl_Schichten
            Auswahl_Material(Anzahl).InitMaterialSelector(Material(Anzahl))
        Next

        ' Each layer gets a triple, and in every triple the first value lies between the other
        ' two; for example, layer 2 uses 0.175 within 0.15 to 0.6.
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.175, 0.15, 0.6)
        Materialdicke_3_setzen(0.1, 0.05, 0.3)
        Materialdicke_4_setzen(0.015, 0.002, 0.05)
        Materialdicke_5_setzen(0.2, 0.15, 0.3)
        Materialdicke_6_setzen(0.1, 0.05, 0.3)

        Vorlage_Vorschau(108004)
    End Sub

    Private Sub Detail_108004_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator.
        ' Image.FromFile throws if the image is missing.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\" & "Bild_108004.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    '-------------------------------------------------------------------------

    Private Sub Detail_108004_Abmessungen()
        ' CSng parses each thickness with the current culture and rounds it to single precision
        ' before it is widened to Double. Non-numeric text throws InvalidCastException.
        Dim Dicke_1 As Double = CSng(Dicke_Material_1.Text)
        Dim Dicke_2 As Double = CSng(Dicke_Material_2.Text)
        Dim Dicke_3 As Double = CSng(Dicke_Material_3.Text)
        Dim Dicke_4 As Double = CSng(Dicke_Material_4.Text)
        Dim Dicke_5 As Double = CSng(Dicke_Material_5.Text)
        Dim Dicke_6 As Double = CSng(Dicke_Material_6.Text)

        ' Extra_H is how far the slab reaches past layer 1 into layer 2. Extra_T is the width of
        ' the narrow strips at both ends of the band above the slab.
        Dim Extra_H As Double = 0.07
        Dim Extra_T As Double = 0.08
        Dim dZ As Double

        ' dZ is the leg length of the detail: three times the thickness of layers 1 to 4, but at
        ' least 1. With the presets, 0.01 + 0.175 + 0.1 + 0.015 = 0.3, and three times that is
        ' 0.9, so dZ = 1. With layer 2 at 0.3, the sum is 0.425 and dZ = 1.275.
        If (Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4) * 3 > 1 Then
            dZ = (Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4) * 3
        Else
            dZ = 1
        End If

        '----------------------------------------------------------------

        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)
        '----------------------------------------------------------------

        Punkt(0) = New Torvolio.CyMath.Vector2(0 + 0, 0 + 0)
        Punkt(1) = New Torvolio.CyMath.Vector2(0 + dZ, 0 + 0)
        Punkt(2) = New Torvolio.CyMath.Vector2(0 + dZ, 0 + Dicke_1)
        Punkt(3) = New Torvolio.CyMath.Vector2(0 - Dicke_1, 0 + Dicke_1)
        Punkt(4) = New Torvolio.CyMath.Vector2(0 - Dicke_1, 0 - dZ)
        Punkt(5) = New Torvolio.CyMath.Vector2(0 + 0, 0 - dZ)

        ' Layers 2, 3 and 4 are vertical bands stacked toward negative x, each sharing its inner
        ' edge with the previous band's outer edge. Layer 2 ends at the top of layer 1, while
        ' layers 3 and 4 rise to the top of layer 6.
        Punkt(10) = New Torvolio.CyMath.Vector2(0 - Dicke_1, 0 + Dicke_1)
        Punkt(11) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2), 0 + Dicke_1)
        Punkt(12) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2), 0 - dZ)
        Punkt(13) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + 0), 0 - dZ)

        Punkt(20) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + 0, 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(21) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3), 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(22) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3), 0 - dZ)
        Punkt(23) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + 0, 0 - dZ)

        Punkt(30) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3), 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(31) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4), 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(32) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4), 0 - dZ)
        Punkt(33) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3), 0 - dZ)

        ' The slab (layer 5) sits on layer 1 and runs from x = dZ back to x = -(Dicke_1 +
        ' Extra_H). Region 60 fills the rest of layer 2's width beside the slab end.
        Punkt(50) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Extra_H), 0 + Dicke_1)
        Punkt(51) = New Torvolio.CyMath.Vector2(0 + dZ, 0 + Dicke_1)
        Punkt(52) = New Torvolio.CyMath.Vector2(0 + dZ, 0 + Dicke_1 + Dicke_5)
        Punkt(53) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Extra_H), 0 + Dicke_1 + Dicke_5)

        Punkt(60) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Extra_H), 0 + Dicke_1)
        Punkt(61) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2), 0 + Dicke_1)
        Punkt(62) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2), 0 + Dicke_1 + Dicke_5)
        Punkt(63) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Extra_H), 0 + Dicke_1 + Dicke_5)

        ' The band of height Dicke_6 above the slab is split along x into four pieces. Region 100
        ' is Extra_T wide against layer 2, 80 is the middle, 90 is Extra_T wide, and 70 covers the
        ' last 0.2 up to dZ.
        Punkt(70) = New Torvolio.CyMath.Vector2(0 + dZ, 0 + Dicke_1 + Dicke_5)
        Punkt(71) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2, 0 + Dicke_1 + Dicke_5)
        Punkt(72) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2, 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(73) = New Torvolio.CyMath.Vector2(0 + dZ, 0 + Dicke_1 + Dicke_5 + Dicke_6)

        ' Because dZ is at least 1, Punkt(80).x is at least 0.72, while Punkt(81).x is at most
        ' Extra_T. The middle piece therefore keeps a positive width for non-negative thicknesses.
        Punkt(80) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2 - Extra_T, 0 + Dicke_1 + Dicke_5)
        Punkt(81) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + Extra_T, 0 + Dicke_1 + Dicke_5)
        Punkt(82) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + Extra_T, 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(83) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2 - Extra_T, 0 + Dicke_1 + Dicke_5 + Dicke_6)

        Punkt(90) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2, 0 + Dicke_1 + Dicke_5)
        Punkt(91) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2 - Extra_T, 0 + Dicke_1 + Dicke_5)
        Punkt(92) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2 - Extra_T, 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(93) = New Torvolio.CyMath.Vector2(0 + dZ - 0.2, 0 + Dicke_1 + Dicke_5 + Dicke_6)

        Punkt(100) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + Extra_T, 0 + Dicke_1 + Dicke_5)
        Punkt(101) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + 0, 0 + Dicke_1 + Dicke_5)
        Punkt(102) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + 0, 0 + Dicke_1 + Dicke_5 + Dicke_6)
        Punkt(103) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2) + Extra_T, 0 + Dicke_1 + Dicke_5 + Dicke_6)

        ' The section points cut the vertical part at y = -dZ / 2 and the horizontal part at x =
        ' dZ / 2, each across its full build-up.
        Punkt(200) = New Torvolio.CyMath.Vector2(0 + 0, 0 - dZ / 2)
        Punkt(201) = New Torvolio.CyMath.Vector2(0 - (Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4), 0 - dZ / 2)
        Punkt(202) = New Torvolio.CyMath.Vector2(0 + dZ / 2, 0 + 0)
        Punkt(203) = New Torvolio.CyMath.Vector2(0 + dZ / 2, 0 + Dicke_1 + Dicke_5 + Dicke_6)
        '----------------------------------------------------------------

        Punkt(210) = New Torvolio.CyMath.Vector2(0 + dZ / 2, 0 - dZ / 2)
        ' The title point is centred between the outer face of layer 4 and the right end, 0.5
        ' above the top edge.
        Punkt(212) = New Torvolio.CyMath.Vector2((Punkt(31).x + Punkt(70).x) / 2, Punkt(73).y + 0.5)
        '----------------------------------------------------------------
        Punkt(220) = New Torvolio.CyMath.Vector2(Punkt(32).x, Punkt(32).y)
        Punkt(221) = New Torvolio.CyMath.Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(222) = New Torvolio.CyMath.Vector2(Punkt(31).x, Punkt(31).y)
        Punkt(223) = New Torvolio.CyMath.Vector2(Punkt(73).x, Punkt(73).y)
        '----------------------------------------------------------------
        Punkt(240) = New Torvolio.CyMath.Vector2(Punkt(0).x - Dicke_1 / 2, 0 - dZ / 2 + 0.1)
        Punkt(241) = New Torvolio.CyMath.Vector2(Punkt(0).x + +0.125, 0 - dZ / 2 + 0.1)

        Punkt(242) = New Torvolio.CyMath.Vector2(Punkt(0).x - Dicke_1 - Dicke_2 / 2, 0 - dZ / 2 + 0.18)
        Punkt(243) = New Torvolio.CyMath.Vector2(Punkt(0).x + +0.125, 0 - dZ / 2 + 0.18)

        Punkt(244) = New Torvolio.CyMath.Vector2(Punkt(0).x - Dicke_1 - Dicke_2 - Dicke_3 / 2, 0 - dZ / 2 + 0.26)
        Punkt(245) = New Torvolio.CyMath.Vector2(Punkt(0).x + +0.125, 0 - dZ / 2 + 0.26)

        Punkt(246) = New Torvolio.CyMath.Vector2(Punkt(0).x - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4 / 2, 0 - dZ / 2 + 0.34)
        Punkt(247) = New Torvolio.CyMath.Vector2(Punkt(0).x + +0.125, 0 - dZ / 2 + 0.34)

        Punkt(248) = New Torvolio.CyMath.Vector2(dZ / 2 + 0.1, Punkt(1).y + Dicke_1 + Dicke_5 / 2)
        Punkt(249) = New Torvolio.CyMath.Vector2(dZ / 2 + 0.1, Punkt(1).y - 0.2)

        Punkt(250) = New Torvolio.CyMath.Vector2(dZ / 2 + 0.18, Punkt(1).y + Dicke_1 + Dicke_5 + Dicke_6 / 2)
        Punkt(251) = New Torvolio.CyMath.Vector2(dZ / 2 + 0.18, Punkt(1).y - 0.2)
        '----------------------------------------------------------------
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(222), Punkt(223))

    End Sub

End Class
