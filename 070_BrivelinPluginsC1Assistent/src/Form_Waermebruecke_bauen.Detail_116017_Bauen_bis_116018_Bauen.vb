' Builds the PsiTherm thermal models for details 116017 and 116018 inside the form. For 116018,
' Detail_116018_Setzen sets up the form: it configures the calculation options, enables six
' material and thickness inputs, and preselects their values. Detail_116018_Vorschau loads the
' preview picture. Detail_116018_Abmessungen reads the thickness boxes and fills the shared Punkt
' and Wirkungslaenge arrays. Each Bauen method first runs its detail's Abmessungen routine,
' because everything it builds is read from Punkt by index. It then creates a new view, adds
' material areas, boundaries, a U-value section and labels, activates the view and closes the
' form.
Imports System.Math

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyCore.Application
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Detail 116017 Unterputzdose"
    ''' <summary>
    ''' Turns fixed lists of Punkt indices into the areas, boundaries and labels of a new PsiTherm
    ''' view. Any exception is shown in a message box with its stack trace, and the form stays open.
    ''' </summary>
    Private Sub Detail_116017_Bauen()
        Try
            ' The item data of the selected calculation entry decides both CalculationType and
            ' whether the dimension chain is drawn further down.
            Dim Bauen_Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' This must run before any Punkt read below, since it refills the point array from the
            ' current inputs.
            Detail_116017_Abmessungen()
            Dim activeView As IView = CyCore.Application.ActiveView
            Dim psiDetail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(activeView, 20)
            ' When no view is created, the method returns before Close, so the user stays in the
            ' form.
            If psiDetail Is Nothing Then
                Return
            End If
            ' This detail only reads the first four material selectors.
            Dim M1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim M2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim M3 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim M4 As IAECMaterial = Auswahl_Material(4).AecMaterial

            ' Each area is a polygon of Punkt entries in the order they are added, so a wrong
            ' index or order changes the outline.
            Dim Bereich1 As New CyMath.Geo2D.Poly2
            Bereich1.AddPoint(Punkt(0))
            Bereich1.AddPoint(Punkt(1))
            Bereich1.AddPoint(Punkt(2))
            Bereich1.AddPoint(Punkt(3))
            Bereich1.AddPoint(Punkt(4))
            Bereich1.AddPoint(Punkt(5))
            Bereich1.AddPoint(Punkt(6))
            Bereich1.AddPoint(Punkt(7))
            psiDetail.CreateHeatArea(Bereich1, M1, False, eMeshDensity.Normal, False)
            Dim Bereich2 As New CyMath.Geo2D.Poly2
            Bereich2.AddPoint(Punkt(20))
            Bereich2.AddPoint(Punkt(21))
            Bereich2.AddPoint(Punkt(22))
            Bereich2.AddPoint(Punkt(23))
            Bereich2.AddPoint(Punkt(24))
            Bereich2.AddPoint(Punkt(25))
            psiDetail.CreateHeatArea(Bereich2, M2, False, eMeshDensity.Coarse, False)
            ' The hatching for area 2 reuses that area's own corner points.
            Daemmung_einfuegen(psiDetail, Punkt(21), Punkt(20), Punkt(22), Punkt(23))
            Daemmung_einfuegen(psiDetail, Punkt(25), Punkt(20), Punkt(24), Punkt(23))
            Dim Bereich3 As New CyMath.Geo2D.Poly2
            Bereich3.AddPoint(Punkt(10))
            Bereich3.AddPoint(Punkt(11))
            Bereich3.AddPoint(Punkt(12))
            Bereich3.AddPoint(Punkt(13))
            Bereich3.AddPoint(Punkt(14))
            Bereich3.AddPoint(Punkt(15))
            Bereich3.AddPoint(Punkt(16))
            Bereich3.AddPoint(Punkt(17))
            psiDetail.CreateHeatArea(Bereich3, M1, False, eMeshDensity.Normal, False)
            Dim Bereich4 As New CyMath.Geo2D.Poly2
            Bereich4.AddPoint(Punkt(30))
            Bereich4.AddPoint(Punkt(31))
            Bereich4.AddPoint(Punkt(32))
            Bereich4.AddPoint(Punkt(33))
            Bereich4.AddPoint(Punkt(34))
            Bereich4.AddPoint(Punkt(35))
            psiDetail.CreateHeatArea(Bereich4, M2, False, eMeshDensity.Coarse, False)
            Daemmung_einfuegen(psiDetail, Punkt(31), Punkt(30), Punkt(32), Punkt(33))
            Daemmung_einfuegen(psiDetail, Punkt(35), Punkt(30), Punkt(34), Punkt(33))
            Dim Bereich5 As New CyMath.Geo2D.Poly2
            Bereich5.AddPoint(Punkt(40))
            Bereich5.AddPoint(Punkt(41))
            Bereich5.AddPoint(Punkt(42))
            Bereich5.AddPoint(Punkt(43))
            Bereich5.AddPoint(Punkt(44))
            Bereich5.AddPoint(Punkt(45))
            psiDetail.CreateHeatArea(Bereich5, M3, False, eMeshDensity.Normal, False)
            Dim Bereich6 As New CyMath.Geo2D.Poly2
            Bereich6.AddPoint(Punkt(50))
            Bereich6.AddPoint(Punkt(51))
            Bereich6.AddPoint(Punkt(52))
            Bereich6.AddPoint(Punkt(53))
            Bereich6.AddPoint(Punkt(54))
            Bereich6.AddPoint(Punkt(55))
            psiDetail.CreateHeatArea(Bereich6, M3, False, eMeshDensity.Normal, False)
            Dim Bereich7 As New CyMath.Geo2D.Poly2
            Bereich7.AddPoint(Punkt(100))
            Bereich7.AddPoint(Punkt(101))
            Bereich7.AddPoint(Punkt(102))
            Bereich7.AddPoint(Punkt(103))
            Bereich7.AddPoint(Punkt(104))
            Bereich7.AddPoint(Punkt(105))
            Bereich7.AddPoint(Punkt(106))
            Bereich7.AddPoint(Punkt(107))
            psiDetail.CreateHeatArea(Bereich7, M4, False, eMeshDensity.Coarse, False)

            ' A boundary takes a chain of points along a surface rather than an area. Here it is
            ' two points on the outer face.
            Dim Bereich8 As New CyMath.Geo2D.Poly2
            Bereich8.AddPoint(Punkt(101))
            Bereich8.AddPoint(Punkt(102))
            psiDetail.CreateHeatBoundary(BoundaryType.Outside, Bereich8, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            Dim Bereich9 As New CyMath.Geo2D.Poly2
            Bereich9.AddPoint(Punkt(7))
            Bereich9.AddPoint(Punkt(0))
            Bereich9.AddPoint(Punkt(1))
            Bereich9.AddPoint(Punkt(2))
            Bereich9.AddPoint(Punkt(41))
            psiDetail.CreateHeatBoundary(BoundaryType.inside, Bereich9, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            Dim Bereich10 As New CyMath.Geo2D.Poly2
            Bereich10.AddPoint(Punkt(51))
            Bereich10.AddPoint(Punkt(12))
            Bereich10.AddPoint(Punkt(11))
            Bereich10.AddPoint(Punkt(10))
            Bereich10.AddPoint(Punkt(17))
            psiDetail.CreateHeatBoundary(BoundaryType.inside, Bereich10, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            ' The section runs from Punkt 200 to 201, is named "U1" and takes Wirkungslaenge(1) as
            ' its length argument.
            psiDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)

            ' Values 0 and 1 both select CalcPsi and 2 selects CalculateF. Any other value leaves
            ' the view's CalculationType as created.
            Select Case Bauen_Berechnungsart
                Case 0
                    psiDetail.CalculationType = eCalculationType.CalcPsi
                Case 1
                    psiDetail.CalculationType = eCalculationType.CalcPsi
                Case 2
                    psiDetail.CalculationType = eCalculationType.CalculateF
            End Select

            ' The dimension chain is only added in the two psi modes.
            If Bauen_Berechnungsart = 0 Or Bauen_Berechnungsart = 1 Then Masskette_einfuegen(psiDetail, Punkt(220), Punkt(221), -0.3, "AAW")

            Text_einfuegen(psiDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiDetail, Punkt(212), My.Resources.Name_Auswahl_116_017, HAlignment.Center)

            ' Flags are only drawn when Beschriftung is set. Labels 1 to 4 use "WO" and label 5
            ' uses "NS".
            If Beschriftung Then
                Fahne_einfuegen(psiDetail, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(psiDetail, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(psiDetail, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(psiDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(psiDetail, Punkt(248), Punkt(249), "5", "NS")
            End If

            ' ZoomAll runs after every element is added, so the view extents include all of them.
            psiDetail.ZoomAll()


            ' Activating the new view and closing the form happen only when every step above
            ' succeeded.
            CyCore.Application.OnMdiChildActivate(psiDetail.ParentView)
            Close()
        Catch ex As Exception
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "Detail 116018 Putzadapterdose unterputz"
    ''' <summary>
    ''' Prepares the form for 116018: calculation options, six material selectors with start
    ''' materials, and six thickness fields with their values.
    ''' </summary>
    Private Sub Detail_116018_Setzen()

        ' Only indices 1 to 6 are filled; index 0 and 7 to 10 stay Nothing and are never passed
        ' on.
        Dim MatID(10) As IAECMaterial


        Berechungsart_Setzen(1, False, False, False, True, False, False)

        ' Materialzahl sets how many selectors and thickness fields are enabled and how many MatID
        ' entries are handed over. It must match the six lookups below.
        Dim Materialzahl As Integer = 6

        Materialauswahl_aktivieren(Materialzahl)
        Materialdicke_aktivieren(Materialzahl)

        ' Materials 1 and 3 both look up Material_Putz, so two selectors start with the same
        ' material.
        MatID(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        MatID(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        MatID(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        MatID(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        MatID(5) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        MatID(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        For i = 1 To Materialzahl
            Auswahl_Material(i).InitMaterialSelector(MatID(i))
        Next

        ' Each call passes three values with the first lying between the other two, for example
        ' 0.24 with 0.15 and 0.6 for layer 4.
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        Materialdicke_2_setzen(0.1, 0.05, 0.3)
        Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Materialdicke_4_setzen(0.24, 0.15, 0.6)
        Materialdicke_5_setzen(0.015, 0.01, 0.03)
        Materialdicke_6_setzen(0.08, 0.04, 0.2)

        Vorlage_Vorschau(116018)

    End Sub
    Private Sub Detail_116018_Vorschau()

        ' The path is built with backslashes and then converted to the platform's separator.
        ' Image.FromFile throws when the file is missing, and nothing here catches it.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_116018.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub
    ''' <summary>
    ''' Reads the six thicknesses, derives height and width, and fills Punkt and Wirkungslaenge(1)
    ''' for Detail_116018_Bauen.
    ''' </summary>
    Private Sub Detail_116018_Abmessungen()

        ' CType to Single parses with the current culture and throws on non-numeric text. The
        ' value is then widened to Double and keeps Single rounding.
        Dim Dicke_1 As Double = CType(Dicke_Material_1.Text, Single)
        Dim Dicke_2 As Double = CType(Dicke_Material_2.Text, Single)
        Dim Dicke_3 As Double = CType(Dicke_Material_3.Text, Single)
        Dim Dicke_4 As Double = CType(Dicke_Material_4.Text, Single)
        Dim Dicke_5 As Double = CType(Dicke_Material_5.Text, Single)
        Dim Dicke_6 As Double = CType(Dicke_Material_6.Text, Single)

        ' The height reduces to 4*Dicke_5 + Dicke_6, the stack of two Dicke_5 strips, the Dicke_6
        ' core and two more strips. With the defaults 0.015 and 0.08 this gives 0.14.
        Dim Hoehe As Double = 2 * Dicke_5 + Dicke_6 + (2 * Dicke_5)
        Dim Breite As Double

        ' The width is three times the total wall thickness, with 1 as the minimum. The defaults
        ' give (0.01+0.1+0.015+0.24)*3 = 1.095, while a total of 0.3 would give 0.9 and fall back
        ' to 1.
        If ((Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4) * 3 > 1) Then
            Breite = (Dicke_1 + Dicke_2 + Dicke_3 + Dicke_4) * 3
        Else
            Breite = 1
        End If

        ' ReDim without Preserve discards the previous points, so each build starts from a fresh
        ' array with indices 0 to 300.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' x = 0 is the face touched by the inner boundary, and layers 1 to 4 follow toward
        ' negative x. The geometry is symmetric about y = 0, with the opening between ±Hoehe/2.
        ' Points 10 to 15 outline layer 1 from the opening edge up to Breite above it, plus a
        ' Dicke_1 strip along the opening edge across layers 1 and 2.
        Punkt(10) = New Vector2(0, 0 + Hoehe / 2)
        Punkt(11) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2)
        Punkt(12) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2 + Dicke_1)
        Punkt(13) = New Vector2(0 - Dicke_1, 0 + Hoehe / 2 + Dicke_1)
        Punkt(14) = New Vector2(0 - Dicke_1, 0 + Hoehe / 2 + Breite)
        Punkt(15) = New Vector2(0, 0 + Hoehe / 2 + Breite)

        ' Points 20 to 25 mirror 10 to 15 by negating y, giving the lower plaster outline.
        Punkt(20) = New Vector2(Punkt(10).x, Punkt(10).y * -1)
        Punkt(21) = New Vector2(Punkt(11).x, Punkt(11).y * -1)
        Punkt(22) = New Vector2(Punkt(12).x, Punkt(12).y * -1)
        Punkt(23) = New Vector2(Punkt(13).x, Punkt(13).y * -1)
        Punkt(24) = New Vector2(Punkt(14).x, Punkt(14).y * -1)
        Punkt(25) = New Vector2(Punkt(15).x, Punkt(15).y * -1)

        ' Layer 2 reuses the plaster corners, so its rectangle shares edges with the plaster
        ' exactly.
        Punkt(30) = Punkt(13)
        Punkt(31) = Punkt(12)
        Punkt(32) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2 + Breite)
        Punkt(33) = Punkt(14)

        Punkt(40) = New Vector2(Punkt(30).x, Punkt(30).y * -1)
        Punkt(41) = New Vector2(Punkt(31).x, Punkt(31).y * -1)
        Punkt(42) = New Vector2(Punkt(32).x, Punkt(32).y * -1)
        Punkt(43) = New Vector2(Punkt(33).x, Punkt(33).y * -1)

        ' Points 50 to 53 and 60 to 63 are two Dicke_5 strips just below the upper opening edge.
        ' They run from the layer-2 outer face at x = -Dicke_1-Dicke_2 out to x = Breite.
        Punkt(50) = New Vector2(0 + Breite, 0 + Hoehe / 2)
        Punkt(51) = New Vector2(0 + Breite, 0 + Hoehe / 2 - Dicke_5)
        Punkt(52) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2 - Dicke_5)
        Punkt(53) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2)

        Punkt(60) = New Vector2(0 + Breite, 0 + Hoehe / 2 - Dicke_5)
        Punkt(61) = New Vector2(0 + Breite, 0 + Hoehe / 2 - 2 * Dicke_5)
        Punkt(62) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2 - 2 * Dicke_5)
        Punkt(63) = New Vector2(0 - Dicke_1 - Dicke_2, 0 + Hoehe / 2 - Dicke_5)

        ' The core lies between y = ±(Hoehe/2 - 2*Dicke_5), so its height is Hoehe - 4*Dicke_5 =
        ' Dicke_6. The index order 70, 71, 72, 73 walks around the rectangle.
        Punkt(70) = Punkt(61)
        Punkt(71) = New Vector2(Punkt(70).x, Punkt(70).y * -1)
        Punkt(73) = Punkt(62)
        Punkt(72) = New Vector2(Punkt(73).x, Punkt(73).y * -1)

        ' The mirrors are assigned out of source order, so 80 to 83 and 90 to 93 still walk around
        ' their rectangles.
        Punkt(80) = New Vector2(Punkt(61).x, Punkt(61).y * -1)
        Punkt(81) = New Vector2(Punkt(60).x, Punkt(60).y * -1)
        Punkt(82) = New Vector2(Punkt(63).x, Punkt(63).y * -1)
        Punkt(83) = New Vector2(Punkt(62).x, Punkt(62).y * -1)

        Punkt(90) = New Vector2(Punkt(51).x, Punkt(51).y * -1)
        Punkt(91) = New Vector2(Punkt(50).x, Punkt(50).y * -1)
        Punkt(92) = New Vector2(Punkt(53).x, Punkt(53).y * -1)
        Punkt(93) = New Vector2(Punkt(52).x, Punkt(52).y * -1)

        ' Layers 3 and 4 run the full height, from Punkt(42).y = -(Hoehe/2+Breite) to Punkt(32).y
        ' = Hoehe/2+Breite, without a break at the opening.
        Punkt(100) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, Punkt(42).y)
        Punkt(101) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4, Punkt(42).y)
        Punkt(102) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4, Punkt(32).y)
        Punkt(103) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, Punkt(32).y)

        Punkt(110) = New Vector2(0 - Dicke_1 - Dicke_2, Punkt(42).y)
        Punkt(111) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, Punkt(42).y)
        Punkt(112) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3, Punkt(32).y)
        Punkt(113) = New Vector2(0 - Dicke_1 - Dicke_2, Punkt(32).y)

        ' The U-value cut crosses all four layers at y = Breite/2. That is 0.5475 with the
        ' defaults, clear of the upper strip edge at 0.08.
        Punkt(200) = New Vector2(0, Breite / 2)
        Punkt(201) = New Vector2(0 - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4, Breite / 2)

        ' Text 210 sits in the region above the opening and 211 below it. Title 212 is centred
        ' between the outer face and x = Breite, 0.3 above the top edge.
        Punkt(210) = New Vector2(Breite / 2, Breite / 2)
        Punkt(211) = New Vector2(Breite / 2, 0 - Hoehe - Breite / 2)
        Punkt(212) = New Vector2((Punkt(102).x + Punkt(50).x) / 2, Punkt(15).y + 0.3)

        ' Both ends of the outer face share x. They feed the dimension chain and
        ' Wirkungslaenge(1).
        Punkt(220) = New Vector2(Punkt(101).x, Punkt(102).y)
        Punkt(221) = New Vector2(Punkt(101).x, Punkt(101).y)

        ' Flags 1 to 4 start in the middle of layers 1 to 4 and end at x = 0.1, stepping 0.08
        ' upward from one flag to the next.
        Punkt(240) = New Vector2(Punkt(10).x - Dicke_1 / 2, Breite / 2 + 0.1)
        Punkt(241) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(10).x - Dicke_1 - Dicke_2 / 2, Breite / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(10).x - Dicke_1 - Dicke_2 - Dicke_3 / 2, Breite / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.26)
        Punkt(246) = New Vector2(Punkt(10).x - Dicke_1 - Dicke_2 - Dicke_3 - Dicke_4 / 2, Breite / 2 + 0.34)
        Punkt(247) = New Vector2(Punkt(10).x + 0.1, Breite / 2 + 0.34)

        ' Flag 5 starts at y = Hoehe/2 - Dicke_5, the joint between the two upper strips.
        Punkt(248) = New Vector2(Breite / 2, Punkt(10).y - Dicke_5)
        Punkt(249) = New Vector2(Breite / 2, Punkt(10).y + 0.2)

        ' The y value Hoehe/2 - 2*Dicke_5 - Dicke_6/2 reduces to 0, the middle of the core.
        Punkt(250) = New Vector2(Breite / 2 + 0.08, Punkt(10).y - 2 * Dicke_5 - Dicke_6 / 2)
        Punkt(251) = New Vector2(Breite / 2 + 0.08, Punkt(10).y + 0.2)


        ' Punkt 220 and 221 lie Hoehe + 2*Breite apart in y, which is 0.14 + 2*1.095 = 2.33 with
        ' the defaults.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))


    End Sub
    ''' <summary>
    ''' Builds the 116018 model from the Punkt layout. On success it activates the view and closes
    ''' the form; on an exception it shows a message and keeps the form open.
    ''' </summary>
    Private Sub Detail_116018_Bauen()
        Try
            Dim Bauen_Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            ' This refreshes Punkt from the current thickness inputs before any index is read.
            Detail_116018_Abmessungen()
            Dim activeView As IView = CyCore.Application.ActiveView
            Dim psiDetail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(activeView, 20)
            If psiDetail Is Nothing Then
                Return
            End If
            Dim M1 As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim M2 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim M3 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim M4 As IAECMaterial = Auswahl_Material(4).AecMaterial
            Dim M5 As IAECMaterial = Auswahl_Material(5).AecMaterial
            Dim M6 As IAECMaterial = Auswahl_Material(6).AecMaterial

            ' Both plaster outlines use M1. Selector 3's material goes to layer 3 in area 11
            ' instead.
            Dim Bereich1 As New CyMath.Geo2D.Poly2
            Bereich1.AddPoint(Punkt(10))
            Bereich1.AddPoint(Punkt(11))
            Bereich1.AddPoint(Punkt(12))
            Bereich1.AddPoint(Punkt(13))
            Bereich1.AddPoint(Punkt(14))
            Bereich1.AddPoint(Punkt(15))
            psiDetail.CreateHeatArea(Bereich1, M1, False, eMeshDensity.Normal, False)
            Dim Bereich2 As New CyMath.Geo2D.Poly2
            Bereich2.AddPoint(Punkt(20))
            Bereich2.AddPoint(Punkt(21))
            Bereich2.AddPoint(Punkt(22))
            Bereich2.AddPoint(Punkt(23))
            Bereich2.AddPoint(Punkt(24))
            Bereich2.AddPoint(Punkt(25))
            psiDetail.CreateHeatArea(Bereich2, M1, False, eMeshDensity.Normal, False)
            Dim Bereich3 As New CyMath.Geo2D.Poly2
            Bereich3.AddPoint(Punkt(30))
            Bereich3.AddPoint(Punkt(31))
            Bereich3.AddPoint(Punkt(32))
            Bereich3.AddPoint(Punkt(33))
            psiDetail.CreateHeatArea(Bereich3, M2, False, eMeshDensity.Coarse, False)
            ' The hatching gets the two ends of one long side, then the two ends of the opposite
            ' long side.
            Daemmung_einfuegen(psiDetail, Punkt(30), Punkt(33), Punkt(31), Punkt(32))
            Dim Bereich4 As New CyMath.Geo2D.Poly2
            Bereich4.AddPoint(Punkt(40))
            Bereich4.AddPoint(Punkt(41))
            Bereich4.AddPoint(Punkt(42))
            Bereich4.AddPoint(Punkt(43))
            psiDetail.CreateHeatArea(Bereich4, M2, False, eMeshDensity.Coarse, False)
            Daemmung_einfuegen(psiDetail, Punkt(40), Punkt(43), Punkt(41), Punkt(42))

            ' The four Dicke_5 strips, areas 5, 6, 8 and 9, all use M5.
            Dim Bereich5 As New CyMath.Geo2D.Poly2
            Bereich5.AddPoint(Punkt(50))
            Bereich5.AddPoint(Punkt(51))
            Bereich5.AddPoint(Punkt(52))
            Bereich5.AddPoint(Punkt(53))
            psiDetail.CreateHeatArea(Bereich5, M5, False, eMeshDensity.Normal, False)
            Dim Bereich6 As New CyMath.Geo2D.Poly2
            Bereich6.AddPoint(Punkt(60))
            Bereich6.AddPoint(Punkt(61))
            Bereich6.AddPoint(Punkt(62))
            Bereich6.AddPoint(Punkt(63))
            psiDetail.CreateHeatArea(Bereich6, M5, False, eMeshDensity.Normal, False)

            Dim Bereich7 As New CyMath.Geo2D.Poly2
            Bereich7.AddPoint(Punkt(70))
            Bereich7.AddPoint(Punkt(71))
            Bereich7.AddPoint(Punkt(72))
            Bereich7.AddPoint(Punkt(73))
            ' The core takes M6 and is the only area meshed Fine.
            psiDetail.CreateHeatArea(Bereich7, M6, False, eMeshDensity.Fine, False)
            Daemmung_einfuegen(psiDetail, Punkt(70), Punkt(73), Punkt(71), Punkt(72))

            Dim Bereich8 As New CyMath.Geo2D.Poly2
            Bereich8.AddPoint(Punkt(80))
            Bereich8.AddPoint(Punkt(81))
            Bereich8.AddPoint(Punkt(82))
            Bereich8.AddPoint(Punkt(83))
            psiDetail.CreateHeatArea(Bereich8, M5, False, eMeshDensity.Normal, False)
            Dim Bereich9 As New CyMath.Geo2D.Poly2
            Bereich9.AddPoint(Punkt(90))
            Bereich9.AddPoint(Punkt(91))
            Bereich9.AddPoint(Punkt(92))
            Bereich9.AddPoint(Punkt(93))
            psiDetail.CreateHeatArea(Bereich9, M5, False, eMeshDensity.Normal, False)
            Dim Bereich10 As New CyMath.Geo2D.Poly2
            Bereich10.AddPoint(Punkt(100))
            Bereich10.AddPoint(Punkt(101))
            Bereich10.AddPoint(Punkt(102))
            Bereich10.AddPoint(Punkt(103))
            ' Area 10 is the outermost layer with M4. Area 11 is layer 3 with M3.
            psiDetail.CreateHeatArea(Bereich10, M4, False, eMeshDensity.Coarse, False)
            Dim Bereich11 As New CyMath.Geo2D.Poly2
            Bereich11.AddPoint(Punkt(110))
            Bereich11.AddPoint(Punkt(111))
            Bereich11.AddPoint(Punkt(112))
            Bereich11.AddPoint(Punkt(113))
            psiDetail.CreateHeatArea(Bereich11, M3, False, eMeshDensity.Normal, False)

            ' The outside boundary covers the full height of layer 4's outer face.
            Dim Bereich12 As New CyMath.Geo2D.Poly2
            Bereich12.AddPoint(Punkt(101))
            Bereich12.AddPoint(Punkt(102))
            psiDetail.CreateHeatBoundary(BoundaryType.Outside, Bereich12, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            ' The inner boundary runs down the upper plaster face from 15 to 10, then along the
            ' top of the upper strip out to 50 at x = Breite.
            Dim Bereich13 As New CyMath.Geo2D.Poly2
            Bereich13.AddPoint(Punkt(15))
            Bereich13.AddPoint(Punkt(10))
            Bereich13.AddPoint(Punkt(50))

            psiDetail.CreateHeatBoundary(BoundaryType.inside, Bereich13, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            ' The lower inner boundary runs from 91 at x = Breite back to 20 and down the plaster
            ' face to 25.
            Dim Bereich14 As New CyMath.Geo2D.Poly2
            Bereich14.AddPoint(Punkt(91))
            Bereich14.AddPoint(Punkt(20))
            Bereich14.AddPoint(Punkt(25))

            psiDetail.CreateHeatBoundary(BoundaryType.inside, Bereich14, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            psiDetail.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1.0)

            Select Case Bauen_Berechnungsart
                Case 0
                    psiDetail.CalculationType = eCalculationType.CalcPsi
                Case 1
                    psiDetail.CalculationType = eCalculationType.CalcPsi
                Case 2
                    psiDetail.CalculationType = eCalculationType.CalculateF
            End Select

            ' Here the chain runs from the lower end 221 to the upper end 220.
            If Bauen_Berechnungsart = 0 Or Bauen_Berechnungsart = 1 Then Masskette_einfuegen(psiDetail, Punkt(221), Punkt(220), -0.3, "AAW")

            Text_einfuegen(psiDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(psiDetail, Punkt(212), My.Resources.Name_Auswahl_116_018, HAlignment.Center)

            ' Six flags are drawn: layers 1 to 4 use "WO", while the strip joint and the core use
            ' "NS".
            If Beschriftung Then
                Fahne_einfuegen(psiDetail, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(psiDetail, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(psiDetail, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(psiDetail, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(psiDetail, Punkt(248), Punkt(249), "5", "NS")
                Fahne_einfuegen(psiDetail, Punkt(250), Punkt(251), "6", "NS")
            End If

            psiDetail.ZoomAll()


            CyCore.Application.OnMdiChildActivate(psiDetail.ParentView)
            Close()
        Catch ex As Exception
            MsgBox(ex.Message + "/" + ex.StackTrace)
        End Try
    End Sub
#End Region


End Class
