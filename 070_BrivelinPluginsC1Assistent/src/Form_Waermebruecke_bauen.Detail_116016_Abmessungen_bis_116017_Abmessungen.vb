' Builds two-dimensional thermal bridge models for details 116016 and 116017: a layered vertical
' wall with two mirrored horizontal legs separated by a gap. Detail_116017_Setzen presets five
' material selectors, the thickness inputs and the preview image. The Abmessungen methods read the
' five entered thicknesses and write every vertex into the shared Punkt array and the model height
' into Wirkungslaenge. Detail_116016_Bauen calls its Abmessungen method first, then reads those
' points to create heat areas, boundaries, a U-value section, a dimension chain and labels in a
' new PsiTherm view, and finally closes the form. Both shared arrays are rebuilt on each
' Abmessungen call, so points from an earlier detail do not carry over.
Imports System
Imports System.Math
Imports System.Resources
Imports System.Drawing

Imports Brivelin
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyCore
Imports Torvolio.CyPlugIn
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.PlugIns.PsiTherm

Imports DevComponents.DotNetBar

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    '****************************************************************************************************
    '****************************
    ' Variablen-Deklarationen
    '****************************
    '
    '****************************
    '****************************
    '****************************
    '****************************
    '
    '****************************************************************************************************


    Private Sub Detail_116016_Abmessungen()

        '****************************
        ' Variablen fuer die Abmessungen
        '****************************
        Dim b As Double
        Dim c As Double
        Dim d As Double
        Dim e As Double
        Dim f As Double
        '
        b = CSng(Dicke_Material_1.Text)
        ' CSng is applied to each of the five thickness boxes, so text that does not parse as a
        ' number in the current culture throws here; inside Detail_116016_Bauen that exception is
        ' caught and shown. b, c, d and e are the wall layers from the inner face x=0 outward, and
        ' f is the height of the gap between the two mirrored halves.
        c = CSng(Dicke_Material_2.Text)
        d = CSng(Dicke_Material_3.Text)
        e = CSng(Dicke_Material_4.Text)
        f = CSng(Dicke_Material_5.Text)
        '
        Dim lp As Double
        ' lp is the model extent: three times the wall build-up b+c+d+e, but never less than 1.
        ' Example: 0.01+0.1+0.015+0.24 = 0.365 gives lp=1.095, while a build-up of 0.2 gives 0.6
        ' and so lp=1.
        lp = If(((b + c + d + e) * 3) > 1, (b + c + d + e) * 3, 1)


        ' ReDim without Preserve discards the points of any earlier detail; the index groups below
        ' (0s, 10s and so on up to 249) all fit in 301 slots, and unused slots keep their default
        ' value.
        ReDim Punkt(300)

        ' Only index 1 is filled; Detail_116016_Bauen passes it to the U-value section.
        ReDim Wirkungslaenge(2)

        ' Upper plaster area, listed in Flaeche_131's polygon order: a leg of thickness b down the
        ' wall face from y=lp, a leg along y between -b and 0 out to x=0.75*lp, and a return at
        ' that end dropping to y=-b-c so that it covers the end of the c layer.
        Punkt(0) = New Vector2(0, 0)
        Punkt(1) = New Vector2(0 + lp * 0.75, 0)
        Punkt(2) = New Vector2(0 + lp * 0.75, 0 - b - c)
        Punkt(3) = New Vector2(0 + lp * 0.75 - b, 0 - b - c)
        Punkt(4) = New Vector2(0 + lp * 0.75 - b, 0 - b)
        Punkt(5) = New Vector2(0 - b, 0 - b)
        Punkt(6) = New Vector2(0 - b, 0 + lp)
        Punkt(7) = New Vector2(0, 0 + lp)

        ' Mirror of points 0 to 7 about y = -(b+c+d+f/2): each y equals -(2b+2c+2d+f) minus the
        ' upper y, so the two halves sit f apart.
        Punkt(10) = New Vector2(0, 0 - b - c - d - f - d - c - b)
        Punkt(11) = New Vector2(0 + lp * 0.75, 0 - b - c - d - f - d - c - b)
        Punkt(12) = New Vector2(0 + lp * 0.75, 0 - b - c - d - f - d)
        Punkt(13) = New Vector2(0 + lp * 0.75 - b, 0 - b - c - d - f - d)
        Punkt(14) = New Vector2(0 + lp * 0.75 - b, 0 - b - c - d - f - d - c)
        Punkt(15) = New Vector2(0 - b, 0 - b - c - d - f - d - c)
        Punkt(16) = New Vector2(0 - b, 0 - b - c - d - f - d - c - b - lp)
        Punkt(17) = New Vector2(0, 0 - b - c - d - f - d - c - b - lp)

        ' The c layer lies behind the plaster. Points 20 to 22 and 25 repeat plaster vertices, so
        ' the two areas share their common edge exactly, and 23 is the inner corner offset by b+c
        ' in both directions.
        Punkt(20) = Punkt(5)
        Punkt(21) = Punkt(4)
        Punkt(22) = Punkt(3)
        Punkt(23) = New Vector2(0 - b - c, 0 - b - c)
        Punkt(24) = New Vector2(0 - b - c, 0 + lp)
        Punkt(25) = Punkt(6)

        Punkt(30) = Punkt(15)
        Punkt(31) = Punkt(14)
        Punkt(32) = Punkt(13)
        Punkt(33) = New Vector2(0 - b - c, 0 - b - c - d - f - d)
        Punkt(34) = New Vector2(0 - b - c, 0 - b - c - d - f - d - c - b - lp)
        Punkt(35) = Punkt(16)

        ' The d layer forms an L of thickness d behind the c layer. Its horizontal leg runs on to
        ' x=lp, 0.25*lp beyond the plaster return, so its top face between x=0.75*lp and lp is
        ' exposed and becomes part of the inside boundary.
        Punkt(40) = Punkt(23)
        Punkt(41) = New Vector2(0 + lp, 0 - b - c)
        Punkt(42) = New Vector2(0 + lp, 0 - b - c - d)
        Punkt(43) = New Vector2(0 - b - c - d, 0 - b - c - d)
        Punkt(44) = New Vector2(0 - b - c - d, 0 + lp)
        Punkt(45) = Punkt(24)

        Punkt(50) = Punkt(33)
        Punkt(51) = New Vector2(0 + lp, 0 - b - c - d - f - d)
        Punkt(52) = New Vector2(0 + lp, 0 - b - c - d - f)
        Punkt(53) = New Vector2(0 - b - c - d, 0 - b - c - d - f)
        Punkt(54) = New Vector2(0 - b - c - d, 0 - b - c - d - f - d - c - b - lp)
        Punkt(55) = Punkt(34)

        ' Outer-layer area: a strip of width e along the whole outer face, joined to the band of
        ' height f between the two d layers that reaches x=lp, giving a sideways T. Its vertices
        ' reuse corners of the d areas.
        Punkt(100) = Punkt(44)
        Punkt(101) = New Vector2(0 - b - c - d - e, 0 + lp)
        Punkt(102) = New Vector2(0 - b - c - d - e, 0 - b - c - d - f - d - c - b - lp)
        Punkt(103) = Punkt(54)
        Punkt(104) = Punkt(53)
        Punkt(105) = Punkt(52)
        Punkt(106) = Punkt(42)
        Punkt(107) = Punkt(43)

        ' Horizontal cut at half the upper wall height, from the inner face x=0 to the outer face
        ' x=-(b+c+d+e), so it crosses all four wall layers.
        Punkt(200) = New Vector2(0, lp / 2)
        Punkt(201) = New Vector2(0 - b - c - d - e, lp / 2)

        ' 210 and 211 lie lp/2 into each half's room; 212 centres the title between the outer face
        ' and x=lp, 0.3 above the model top.
        Punkt(210) = New Vector2(lp / 2, lp / 2)
        Punkt(211) = New Vector2(lp / 2, 0 - b - c - d - f - d - c - b - lp / 2)
        Punkt(212) = New Vector2((Punkt(101).x + Punkt(41).x) / 2, Punkt(7).y + 0.3)

        ' These are the lower and upper ends of the outer face. The distance between them is the
        ' full model height 2*lp+2b+2c+2d+f; with the values above and f=0.115 that is
        ' 2.19+0.25+0.115 = 2.555.
        Punkt(220) = New Vector2(Punkt(101).x, Punkt(102).y)
        Punkt(221) = New Vector2(Punkt(101).x, Punkt(101).y)

        ' In each pair, the first point sits in the middle of one layer's thickness and the second
        ' just inside the room at x=0.1. The heights step by 0.08 from lp/2+0.1, so the four
        ' leaders run at separate heights.
        Punkt(240) = New Vector2(Punkt(0).x - b / 2, lp / 2 + 0.1)
        Punkt(241) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(0).x - b - c / 2, lp / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(0).x - b - c - d / 2, lp / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.26)
        Punkt(246) = New Vector2(Punkt(0).x - b - c - d - e / 2, lp / 2 + 0.34)
        Punkt(247) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.34)

        ' Label 5 points into the middle of the gap f at x=lp/2, with its text end 0.3 above the
        ' gap's upper edge.
        Punkt(248) = New Vector2(lp / 2, Punkt(42).y - f / 2)
        Punkt(249) = New Vector2(lp / 2, Punkt(42).y + 0.3)

        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))

    End Sub


    ''' <summary>
    ''' Refreshes Punkt through Detail_116016_Abmessungen, so the current thickness entries are
    ''' always used. After a view is created, each area, boundary and label is added from fixed
    ''' point indices. On success the new view is activated and the form closes; if an exception
    ''' occurs it is shown and the form stays open.
    ''' </summary>
    Private Sub Detail_116016_Bauen()

        Try
            '****************************
            ' Variablen fuer den Schichtaufbau
            '****************************
            Dim Berechnungsart As Integer
            ' The item data of the selected entry, not its position, drives the calculation type
            ' and the dimension chain below.
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' This must run before any area is built, because every polygon below reads Punkt.
            Detail_116016_Abmessungen()

            Dim AktiveAnsicht As IView = Application.ActiveView

            Dim PsiThermView As IPsiDetailElement

            PsiThermView = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(AktiveAnsicht, 20)
            ' No message is shown in this case, and the form stays open.
            If PsiThermView Is Nothing Then Exit Sub

            ' Only four selectors are read. The outer-layer material fills both the e strip and
            ' the f gap, so the fifth thickness affects only the geometry.
            Dim Putz As IAECMaterial = Auswahl_Material(1).AecMaterial
            Dim Mauerwerk_1 As IAECMaterial = Auswahl_Material(2).AecMaterial
            Dim Mauerwerk_2 As IAECMaterial = Auswahl_Material(3).AecMaterial
            Dim Daemmung As IAECMaterial = Auswahl_Material(4).AecMaterial


            ' Each area is a closed polygon traced in the vertex order set in
            ' Detail_116016_Abmessungen; neighbouring areas meet along repeated coordinates.
            Dim Flaeche_131 As New Poly2
            Flaeche_131.AddPoint(Punkt(0))
            Flaeche_131.AddPoint(Punkt(1))
            Flaeche_131.AddPoint(Punkt(2))
            Flaeche_131.AddPoint(Punkt(3))
            Flaeche_131.AddPoint(Punkt(4))
            Flaeche_131.AddPoint(Punkt(5))
            Flaeche_131.AddPoint(Punkt(6))
            Flaeche_131.AddPoint(Punkt(7))

            PsiThermView.CreateHeatArea(Flaeche_131, Putz)

            Dim Flaeche_132 As New Poly2
            Flaeche_132.AddPoint(Punkt(20))
            Flaeche_132.AddPoint(Punkt(21))
            Flaeche_132.AddPoint(Punkt(22))
            Flaeche_132.AddPoint(Punkt(23))
            Flaeche_132.AddPoint(Punkt(24))
            Flaeche_132.AddPoint(Punkt(25))

            ' The c layer and the outer layer use a coarse mesh; the plaster and the d layer keep
            ' the default density.
            PsiThermView.CreateHeatArea(Flaeche_132, Mauerwerk_1, , eMeshDensity.coarse)

            ' Called once per corner of the c area, with point sets taken from it: the return end
            ' (21, 20, 22, 23) and the top of the wall leg (25, 20, 24, 23).
            Daemmung_einfuegen(PsiThermView, Punkt(21), Punkt(20), Punkt(22), Punkt(23))
            Daemmung_einfuegen(PsiThermView, Punkt(25), Punkt(20), Punkt(24), Punkt(23))


            ' The lower half repeats the upper sequence with the mirrored points, the same
            ' materials and the same mesh settings.
            Dim Flaeche_112 As New Poly2
            Flaeche_112.AddPoint(Punkt(10))
            Flaeche_112.AddPoint(Punkt(11))
            Flaeche_112.AddPoint(Punkt(12))
            Flaeche_112.AddPoint(Punkt(13))
            Flaeche_112.AddPoint(Punkt(14))
            Flaeche_112.AddPoint(Punkt(15))
            Flaeche_112.AddPoint(Punkt(16))
            Flaeche_112.AddPoint(Punkt(17))

            PsiThermView.CreateHeatArea(Flaeche_112, Putz)

            Dim Flaeche_113 As New Poly2
            Flaeche_113.AddPoint(Punkt(30))
            Flaeche_113.AddPoint(Punkt(31))
            Flaeche_113.AddPoint(Punkt(32))
            Flaeche_113.AddPoint(Punkt(33))
            Flaeche_113.AddPoint(Punkt(34))
            Flaeche_113.AddPoint(Punkt(35))

            PsiThermView.CreateHeatArea(Flaeche_113, Mauerwerk_1, , eMeshDensity.coarse)

            Daemmung_einfuegen(PsiThermView, Punkt(31), Punkt(30), Punkt(32), Punkt(33))
            Daemmung_einfuegen(PsiThermView, Punkt(35), Punkt(30), Punkt(34), Punkt(33))


            Dim Flaeche_121 As New Poly2
            Flaeche_121.AddPoint(Punkt(40))
            Flaeche_121.AddPoint(Punkt(41))
            Flaeche_121.AddPoint(Punkt(42))
            Flaeche_121.AddPoint(Punkt(43))
            Flaeche_121.AddPoint(Punkt(44))
            Flaeche_121.AddPoint(Punkt(45))

            PsiThermView.CreateHeatArea(Flaeche_121, Mauerwerk_2)

            Dim Flaeche_122 As New Poly2
            Flaeche_122.AddPoint(Punkt(50))
            Flaeche_122.AddPoint(Punkt(51))
            Flaeche_122.AddPoint(Punkt(52))
            Flaeche_122.AddPoint(Punkt(53))
            Flaeche_122.AddPoint(Punkt(54))
            Flaeche_122.AddPoint(Punkt(55))

            PsiThermView.CreateHeatArea(Flaeche_122, Mauerwerk_2)

            Dim Flaeche_133 As New Poly2
            Flaeche_133.AddPoint(Punkt(100))
            Flaeche_133.AddPoint(Punkt(101))
            Flaeche_133.AddPoint(Punkt(102))
            Flaeche_133.AddPoint(Punkt(103))
            Flaeche_133.AddPoint(Punkt(104))
            Flaeche_133.AddPoint(Punkt(105))
            Flaeche_133.AddPoint(Punkt(106))
            Flaeche_133.AddPoint(Punkt(107))

            PsiThermView.CreateHeatArea(Flaeche_133, Daemmung, , eMeshDensity.coarse)


            ' Only the outer face of the outer layer, from the model bottom to its top, gets an
            ' outside boundary.
            Dim Kante_7_8 As New Poly2
            Kante_7_8.AddPoint(Punkt(101))
            Kante_7_8.AddPoint(Punkt(102))

            PsiThermView.CreateHeatBoundary(BoundaryType.outside, _
                                            Kante_7_8, _
                                            RB_Aussen_1_Farbe, _
                                            RB_Aussen_1_Text, _
                                            RB_Aussen_1_Psi_Temp, _
                                            RB_Aussen_1_Psi_Rs, _
                                            RB_Aussen_1_f_Temp, _
                                            RB_Aussen_1_f_Rs)


            ' Upper room boundary: along the wall face from 7 to 0, along the plaster to 1, down
            ' the return to 2, then along the exposed top of the d layer to 41.
            Dim Kante_1_2 As New Poly2
            Kante_1_2.AddPoint(Punkt(7))
            Kante_1_2.AddPoint(Punkt(0))
            Kante_1_2.AddPoint(Punkt(1))
            Kante_1_2.AddPoint(Punkt(2))
            Kante_1_2.AddPoint(Punkt(41))

            PsiThermView.CreateHeatBoundary(BoundaryType.inside, _
                                            Kante_1_2, _
                                            RB_Innen_2_Farbe, _
                                            RB_Innen_2_Text, _
                                            RB_Innen_2_Psi_Temp, _
                                            RB_Innen_2_Psi_Rs, _
                                            RB_Innen_2_f_Temp, _
                                            RB_Innen_2_f_Rs)


            ' Mirror of the upper inside boundary, traced in the opposite direction with the same
            ' inside conditions.
            Dim Kante_15_16 As New Poly2
            Kante_15_16.AddPoint(Punkt(51))
            Kante_15_16.AddPoint(Punkt(12))
            Kante_15_16.AddPoint(Punkt(11))
            Kante_15_16.AddPoint(Punkt(10))
            Kante_15_16.AddPoint(Punkt(17))

            PsiThermView.CreateHeatBoundary(BoundaryType.inside, _
                                            Kante_15_16, _
                                            RB_Innen_2_Farbe, _
                                            RB_Innen_2_Text, _
                                            RB_Innen_2_Psi_Temp, _
                                            RB_Innen_2_Psi_Rs, _
                                            RB_Innen_2_f_Temp, _
                                            RB_Innen_2_f_Rs)


            Dim U1_1_W_Anfang As Vector2
            Dim U1_1_W_Ende As Vector2

            U1_1_W_Anfang = Punkt(200)
            U1_1_W_Ende = Punkt(201)

            ' The length passed here is the full model height from Wirkungslaenge(1), not the
            ' length of the cut itself.
            PsiThermView.CreateUValueSection(U1_1_W_Anfang, U1_1_W_Ende, "U1", Wirkungslaenge(1), 1)

            ' Any other mode value leaves CalculationType as the view was created.
            Select Case Berechnungsart
                Case 0, 1
                    PsiThermView.CalculationType = eCalculationType.PsiAndFRs
                Case 2
                    PsiThermView.CalculationType = eCalculationType.Psi
            End Select

            If Berechnungsart = 0 Or Berechnungsart = 1 Then
                ' Dimension chain along the whole outer face, offset by -0.3; it is drawn only in
                ' the two modes that also compute FRs.
                Masskette_einfuegen(PsiThermView, Punkt(220), Punkt(221), -0.3, "AAW")
            End If

            ' Both rooms get the same heated label.
            Text_einfuegen(PsiThermView, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(PsiThermView, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Text_einfuegen(PsiThermView, Punkt(212), My.Resources.Name_Auswahl_116_016, HAlignment.Center)

            ' Flags 1 to 4 mark the vertical layers with one orientation code; flag 5, for the
            ' horizontal gap, uses the other.
            If Beschriftung = True Then
                Fahne_einfuegen(PsiThermView, Punkt(240), Punkt(241), "1", "WO")
                Fahne_einfuegen(PsiThermView, Punkt(242), Punkt(243), "2", "WO")
                Fahne_einfuegen(PsiThermView, Punkt(244), Punkt(245), "3", "WO")
                Fahne_einfuegen(PsiThermView, Punkt(246), Punkt(247), "4", "WO")
                Fahne_einfuegen(PsiThermView, Punkt(248), Punkt(249), "5", "NS")
            End If

            ' Closing comes last, so any exception above leaves the form open.
            PsiThermView.ZoomAll()
            Application.OnMdiChildActivate(PsiThermView.ParentView)
            Me.Close()
        Catch ex As Exception
            ' The message includes the stack trace.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try

    End Sub


    ''' <summary>
    ''' Prepares the dialog for detail 116017: five material selectors and thickness inputs are
    ''' enabled and preset, then the preview image is set.
    ''' </summary>
    Private Sub Detail_116017_Setzen()


        '****************************
        ' Variablen fuer den Schichtaufbau
        '****************************
        Dim Materialanzahl As Integer
        '****************************
        Dim MaterialIndex(10) As IAECMaterial
        '****************************
        Berechungsart_Setzen(1, False, False, False, True, False, False)
        '****************************
        'Festlegung der Materialanzahl
        '****************************
        Materialanzahl = 5
        '****************************
        ' Festlegung des dynamischen Aufbaus
        '****************************
        Materialauswahl_aktivieren(Materialanzahl)
        Materialdicke_aktivieren(Materialanzahl)
        '****************************
        ' Festlegung der Materialauswahl
        '****************************
        MaterialIndex(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Materials are looked up by name. Slots 1 and 3 get the same plaster material and slots 4
        ' and 5 the same masonry, while slot 0 and slots 6 to 10 of the array stay unused.
        MaterialIndex(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WI)
        MaterialIndex(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        MaterialIndex(4) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        MaterialIndex(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        '****************************
        ' Festlegung der Materialauswahl
        '****************************
        For i As Integer = 1 To Materialanzahl
            ' Each selector i receives the material found for slot i, for i from 1 to
            ' Materialanzahl.
            Auswahl_Material(i).InitMaterialSelector(MaterialIndex(i))
        Next
        '****************************
        ' Festlegung der Materialdicke
        '****************************
        Materialdicke_1_setzen(0.01, 0.002, 0.05)
        ' In every call the first value lies between the other two; for example, 0.24 falls within
        ' 0.15 to 0.6.
        Materialdicke_2_setzen(0.1, 0.05, 0.3)
        Materialdicke_3_setzen(0.015, 0.002, 0.05)
        Materialdicke_4_setzen(0.24, 0.15, 0.6)
        Materialdicke_5_setzen(0.115, 0.075, 0.3)
        '****************************
        ' Einbindung der Vorschau des Isometrischen Bildes
        '****************************
        Vorlage_Vorschau(116017)

    End Sub


    Private Sub Detail_116017_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator.
        ' Image.FromFile throws if the file is missing and keeps the file open while the image is
        ' in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_116017.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub


    ''' <summary>
    ''' Same geometry as Detail_116016_Abmessungen, except that the c layer tapers along the upper
    ''' and lower horizontal legs.
    ''' </summary>
    Private Sub Detail_116017_Abmessungen()

        '****************************
        ' Variablen fuer die Abmessungen
        '****************************
        Dim b As Double
        Dim c As Double
        Dim d As Double
        Dim e As Double
        Dim f As Double
        '
        b = CSng(Dicke_Material_1.Text)
        c = CSng(Dicke_Material_2.Text)
        d = CSng(Dicke_Material_3.Text)
        e = CSng(Dicke_Material_4.Text)
        f = CSng(Dicke_Material_5.Text)
        '
        Dim g As Double = c
        ' i is the drop of the sloped edge: the c layer keeps its thickness c at the wall and
        ' shrinks to h=0.02 at the return. With c=0.1, i=0.08, so point 1 sits at y=-0.08 and 21
        ' to 22 spans 0.02. With c=0.02 the edge is flat, and with c below 0.02 i is negative and
        ' the layer grows instead.
        Dim h As Double = 0.02
        Dim i As Double = g - h

        Dim lp As Double
        lp = If(((b + c + d + e) * 3) > 1, (b + c + d + e) * 3, 1)


        ReDim Punkt(300)

        ReDim Wirkungslaenge(2)

        Punkt(0) = New Vector2(0, 0)
        ' Points 1 and 4 are lowered by i, so the room-facing plaster edge and the top of the c
        ' layer slope down towards the return while the plaster stays b thick.
        Punkt(1) = New Vector2(0 + lp * 0.75, 0 - (i))
        Punkt(2) = New Vector2(0 + lp * 0.75, 0 - b - c)
        Punkt(3) = New Vector2(0 + lp * 0.75 - b, 0 - b - c)
        Punkt(4) = New Vector2(0 + lp * 0.75 - b, 0 - (i) - b)
        Punkt(5) = New Vector2(0 - b, 0 - b)
        Punkt(6) = New Vector2(0 - b, 0 + lp)
        Punkt(7) = New Vector2(0, 0 + lp)

        Punkt(10) = New Vector2(0, 0 - b - c - d - f - d - c - b)
        ' Mirror of the taper: points 11 and 14 are raised by i.
        Punkt(11) = New Vector2(0 + lp * 0.75, 0 - b - c - d - f - d - c - b + (i))
        Punkt(12) = New Vector2(0 + lp * 0.75, 0 - b - c - d - f - d)
        Punkt(13) = New Vector2(0 + lp * 0.75 - b, 0 - b - c - d - f - d)
        Punkt(14) = New Vector2(0 + lp * 0.75 - b, 0 - b - c - d - f - d - c + (i))
        Punkt(15) = New Vector2(0 - b, 0 - b - c - d - f - d - c)
        Punkt(16) = New Vector2(0 - b, 0 - b - c - d - f - d - c - b - lp)
        Punkt(17) = New Vector2(0, 0 - b - c - d - f - d - c - b - lp)

        Punkt(20) = Punkt(5)
        Punkt(21) = Punkt(4)
        Punkt(22) = Punkt(3)
        Punkt(23) = New Vector2(0 - b - c, 0 - b - c)
        Punkt(24) = New Vector2(0 - b - c, 0 + lp)
        Punkt(25) = Punkt(6)

        Punkt(30) = Punkt(15)
        Punkt(31) = Punkt(14)
        Punkt(32) = Punkt(13)
        Punkt(33) = New Vector2(0 - b - c, 0 - b - c - d - f - d)
        Punkt(34) = New Vector2(0 - b - c, 0 - b - c - d - f - d - c - b - lp)
        Punkt(35) = Punkt(16)

        Punkt(40) = Punkt(23)
        Punkt(41) = New Vector2(0 + lp, 0 - b - c)
        Punkt(42) = New Vector2(0 + lp, 0 - b - c - d)
        Punkt(43) = New Vector2(0 - b - c - d, 0 - b - c - d)
        Punkt(44) = New Vector2(0 - b - c - d, 0 + lp)
        Punkt(45) = Punkt(24)

        Punkt(50) = Punkt(33)
        Punkt(51) = New Vector2(0 + lp, 0 - b - c - d - f - d)
        Punkt(52) = New Vector2(0 + lp, 0 - b - c - d - f)
        Punkt(53) = New Vector2(0 - b - c - d, 0 - b - c - d - f)
        Punkt(54) = New Vector2(0 - b - c - d, 0 - b - c - d - f - d - c - b - lp)
        Punkt(55) = Punkt(34)

        Punkt(100) = Punkt(44)
        Punkt(101) = New Vector2(0 - b - c - d - e, 0 + lp)
        Punkt(102) = New Vector2(0 - b - c - d - e, 0 - b - c - d - f - d - c - b - lp)
        Punkt(103) = Punkt(54)
        Punkt(104) = Punkt(53)
        Punkt(105) = Punkt(52)
        Punkt(106) = Punkt(42)
        Punkt(107) = Punkt(43)

        Punkt(200) = New Vector2(0, lp / 2)
        Punkt(201) = New Vector2(0 - b - c - d - e, lp / 2)

        Punkt(210) = New Vector2(lp / 2, lp / 2)
        Punkt(211) = New Vector2(lp / 2, 0 - b - c - d - f - d - c - b - lp / 2)
        Punkt(212) = New Vector2((Punkt(101).x + Punkt(41).x) / 2, Punkt(7).y + 0.3)

        Punkt(220) = New Vector2(Punkt(101).x, Punkt(102).y)
        Punkt(221) = New Vector2(Punkt(101).x, Punkt(101).y)

        Punkt(240) = New Vector2(Punkt(0).x - b / 2, lp / 2 + 0.1)
        Punkt(241) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.1)
        Punkt(242) = New Vector2(Punkt(0).x - b - c / 2, lp / 2 + 0.18)
        Punkt(243) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.18)
        Punkt(244) = New Vector2(Punkt(0).x - b - c - d / 2, lp / 2 + 0.26)
        Punkt(245) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.26)
        Punkt(246) = New Vector2(Punkt(0).x - b - c - d - e / 2, lp / 2 + 0.34)
        Punkt(247) = New Vector2(Punkt(0).x + 0.1, lp / 2 + 0.34)

        Punkt(248) = New Vector2(lp / 2, Punkt(42).y - f / 2)
        ' The label 5 text end sits 0.2 above the gap, against 0.3 in detail 116016.
        Punkt(249) = New Vector2(lp / 2, Punkt(42).y + 0.2)

        ' The taper leaves the outer face unchanged, so this length matches detail 116016 for the
        ' same thicknesses.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(220), Punkt(221))

    End Sub


End Class
