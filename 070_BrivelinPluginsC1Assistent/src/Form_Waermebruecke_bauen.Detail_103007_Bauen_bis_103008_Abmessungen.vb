' Builds a thermal-bridge calculation for construction detail 103.007, and prepares the inputs,
' preview picture and point geometry for detail 103.008. The build path works in this order: it
' reads the calculation type, runs the 103.007 dimension step, and asks for a thermal detail on
' the active view. It then turns indexed entries of the class-level Punkt array into material
' areas, boundary conditions, U-value sections, dimension chains, texts and optional labels, and
' closes the form. For 103.008, one method fills the nine material selectors and thickness fields
' with defaults, one shows the preview image, and one computes Punkt and Wirkungslaenge from
' thickness fields 1 to 7. Build code reads those shared arrays only by index, so dimensions must
' be computed before a build reads them.
Imports System.Windows.Forms.Form

Imports Microsoft.VisualBasic.Compatibility

Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing

Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D

Imports DevComponents.DotNetBar


Imports Torvolio.CyCore
Imports Brivelin.Plugins.PsiTherm


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Variablen"

#End Region


#Region "Baudetail 103.007 Bauen"

    ''' <summary>
    ''' On success the detail is zoomed to fit, its parent view is reported as the active MDI child,
    ''' and the form closes. If no detail is returned, the method leaves without a message and the
    ''' form stays open. Any exception is shown in a message box, and the form also stays open.
    ''' </summary>
    Private Sub Detail_103007_Bauen()

        ' Baut die Wärmebrückenberechnung, welche den Bauteilquerschnitt abbildet.

        Try
            ' The calculation type is the item data of the selected entry, not its list position.
            ' Further down it picks CalculationType and decides whether dimension chains are
            ' added.
            Dim intCalcType As Integer = VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Runs before any Punkt or Wirkungslaenge entry is read below, so every index used
            ' afterwards is read after this step.
            Call Detail_103007_Abmessungen()

            ' Baustelle finden
            Dim objActiveView As Torvolio.CyCore.IView
            objActiveView = Torvolio.CyCore.Application.ActiveView

            ' Prüfen, ob die insertierte View ein PsiTherm.View ist
            Dim psiThermPsiDetail As Brivelin.PlugIns.PsiTherm.IPsiDetailElement
            ' The view returned by the application is passed straight in along with 20.0. A
            ' Nothing result is the only early exit that skips the message box and leaves the form
            ' open for another try.
            psiThermPsiDetail = Brivelin.PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(objActiveView, 20.0)
            If psiThermPsiDetail Is Nothing Then
                Exit Sub
            End If

            ' --------------------------------------------------------------------------------
            ' Materialien suchen
            ' --------------------------------------------------------------------------------
            Dim aecMaterial_Estrich As IAECMaterial, aecMaterial_Daemmung As IAECMaterial, aecMaterial_Ziegel As IAECMaterial
            Dim aecMaterial_Stahlbeton As IAECMaterial, aecMaterial_Putz As IAECMaterial, aecMaterial_Mauerwerk_Ytong As IAECMaterial
            Dim aecMaterial_Mauerwerk_Multipor As IAECMaterial, aecMaterial_Sumpfkalkputz As IAECMaterial, aecMaterial_Sumpfkalkputz_Wand As IAECMaterial
            Dim aecMaterial_Material_8 As IAECMaterial

            ' Each material variable comes from a selector slot by index. The slot number, not the
            ' variable name, decides which material an area gets.
            aecMaterial_Estrich = Me.Auswahl_Material(1).AecMaterial
            aecMaterial_Daemmung = Me.Auswahl_Material(2).AecMaterial
            aecMaterial_Ziegel = Me.Auswahl_Material(2).AecMaterial
            aecMaterial_Stahlbeton = Me.Auswahl_Material(2).AecMaterial

            aecMaterial_Putz = Me.Auswahl_Material(3).AecMaterial
            aecMaterial_Mauerwerk_Ytong = Me.Auswahl_Material(4).AecMaterial
            aecMaterial_Mauerwerk_Multipor = Me.Auswahl_Material(5).AecMaterial
            aecMaterial_Sumpfkalkputz = Me.Auswahl_Material(6).AecMaterial
            aecMaterial_Sumpfkalkputz_Wand = Me.Auswahl_Material(7).AecMaterial
            aecMaterial_Material_8 = Me.Auswahl_Material(8).AecMaterial

            ' --------------------------------------------------------------------------------
            ' Materialflächen erzeugen
            ' --------------------------------------------------------------------------------
            Dim PolyA As New Poly2
            ' Each area is a closed outline given by Punkt indices in drawing order. Swapping two
            ' indices changes the outline and can make it cross itself.
            PolyA.AddPoint(Punkt(5))
            PolyA.AddPoint(Punkt(6))
            PolyA.AddPoint(Punkt(9))
            PolyA.AddPoint(Punkt(3))
            psiThermPsiDetail.CreateHeatArea(PolyA, aecMaterial_Estrich, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, False)

            Dim PolyC As New Poly2
            PolyC.AddPoint(Punkt(1))
            PolyC.AddPoint(Punkt(2))
            PolyC.AddPoint(Punkt(8))
            PolyC.AddPoint(Punkt(5))
            psiThermPsiDetail.CreateHeatArea(PolyC, aecMaterial_Daemmung, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)

            Daemmung_einfuegen(psiThermPsiDetail, Punkt(1), Punkt(2), Punkt(5))

            Dim PolyB As New Poly2
            PolyB.AddPoint(Punkt(6))
            PolyB.AddPoint(Punkt(8))
            PolyB.AddPoint(Punkt(4))
            PolyB.AddPoint(Punkt(9))
            psiThermPsiDetail.CreateHeatArea(PolyB, aecMaterial_Ziegel, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, False)

            Daemmung_einfuegen(psiThermPsiDetail, Punkt(8), Punkt(4), Punkt(10))
            Daemmung_einfuegen(psiThermPsiDetail, Punkt(7), Punkt(10), Punkt(9))

            Dim PolyG As New Poly2
            PolyG.AddPoint(Punkt(20))
            PolyG.AddPoint(Punkt(21))
            PolyG.AddPoint(Punkt(22))
            PolyG.AddPoint(Punkt(23))
            psiThermPsiDetail.CreateHeatArea(PolyG, aecMaterial_Mauerwerk_Ytong, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)

            Dim PolyD As New Poly2
            PolyD.AddPoint(Punkt(30))
            PolyD.AddPoint(Punkt(31))
            PolyD.AddPoint(Punkt(32))
            PolyD.AddPoint(Punkt(33))
            psiThermPsiDetail.CreateHeatArea(PolyD, aecMaterial_Mauerwerk_Multipor, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.High, False)

            Dim PolyE As New Poly2
            PolyE.AddPoint(Punkt(40))
            PolyE.AddPoint(Punkt(41))
            PolyE.AddPoint(Punkt(42))
            PolyE.AddPoint(Punkt(43))
            psiThermPsiDetail.CreateHeatArea(PolyE, aecMaterial_Sumpfkalkputz, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)

            Dim PolyF As New Poly2
            PolyF.AddPoint(Punkt(50))
            PolyF.AddPoint(Punkt(51))
            PolyF.AddPoint(Punkt(52))
            PolyF.AddPoint(Punkt(53))
            PolyF.AddPoint(Punkt(54))
            PolyF.AddPoint(Punkt(55))
            psiThermPsiDetail.CreateHeatArea(PolyF, aecMaterial_Sumpfkalkputz, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)

            Dim PolyH As New Poly2
            PolyH.AddPoint(Punkt(60))
            PolyH.AddPoint(Punkt(61))
            PolyH.AddPoint(Punkt(62))
            PolyH.AddPoint(Punkt(63))
            PolyH.AddPoint(Punkt(64))
            PolyH.AddPoint(Punkt(65))
            psiThermPsiDetail.CreateHeatArea(PolyH, aecMaterial_Mauerwerk_Ytong, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)


            Dim PolyI As New Poly2
            PolyI.AddPoint(Punkt(70))
            PolyI.AddPoint(Punkt(71))
            PolyI.AddPoint(Punkt(72))
            PolyI.AddPoint(Punkt(73))
            ' This is the only area in the build that passes True as the last CreateHeatArea
            ' argument; every other call passes False there.
            psiThermPsiDetail.CreateHeatArea(PolyI, aecMaterial_Sumpfkalkputz_Wand, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, True)

            Dim PolyJ As New Poly2
            PolyJ.AddPoint(Punkt(80))
            PolyJ.AddPoint(Punkt(81))
            PolyJ.AddPoint(Punkt(82))
            PolyJ.AddPoint(Punkt(83))
            PolyJ.AddPoint(Punkt(84))
            PolyJ.AddPoint(Punkt(85))
            PolyJ.AddPoint(Punkt(86))
            PolyJ.AddPoint(Punkt(87))
            psiThermPsiDetail.CreateHeatArea(PolyJ, aecMaterial_Mauerwerk_Multipor, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, False)

            Dim PolyK As New Poly2
            ' PolyK starts with 87 and 86, the last two points of PolyJ, so the two areas meet
            ' along exactly that edge.
            PolyK.AddPoint(Punkt(87))
            PolyK.AddPoint(Punkt(86))
            PolyK.AddPoint(Punkt(89))
            PolyK.AddPoint(Punkt(88))
            psiThermPsiDetail.CreateHeatArea(PolyK, aecMaterial_Stahlbeton, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, False)

            Daemmung_einfuegen(psiThermPsiDetail, Punkt(89), Punkt(88), Punkt(86))

            Dim PolyL As New Poly2
            ' PolyL reuses 88 and 89 from PolyK and 85 and 84 from PolyJ, filling the space
            ' between those two areas without new coordinates.
            PolyL.AddPoint(Punkt(88))
            PolyL.AddPoint(Punkt(89))
            PolyL.AddPoint(Punkt(85))
            PolyL.AddPoint(Punkt(84))
            psiThermPsiDetail.CreateHeatArea(PolyL, aecMaterial_Material_8, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, False)

            Dim PolyM As New Poly2
            PolyM.AddPoint(Punkt(100))
            PolyM.AddPoint(Punkt(101))
            PolyM.AddPoint(Punkt(102))
            PolyM.AddPoint(Punkt(103))
            psiThermPsiDetail.CreateHeatArea(PolyM, aecMaterial_Putz, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.High, False)

            Dim PolyN As New Poly2
            PolyN.AddPoint(Punkt(140))
            PolyN.AddPoint(Punkt(141))
            PolyN.AddPoint(Punkt(142))
            PolyN.AddPoint(Punkt(143))
            psiThermPsiDetail.CreateHeatArea(PolyN, aecMaterial_Sumpfkalkputz, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)

            Dim PolyO As New Poly2
            PolyO.AddPoint(Punkt(130))
            PolyO.AddPoint(Punkt(131))
            PolyO.AddPoint(Punkt(132))
            PolyO.AddPoint(Punkt(133))
            psiThermPsiDetail.CreateHeatArea(PolyO, aecMaterial_Mauerwerk_Multipor, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Medium, False)

            Dim PolyP As New Poly2
            PolyP.AddPoint(Punkt(120))
            PolyP.AddPoint(Punkt(121))
            PolyP.AddPoint(Punkt(122))
            PolyP.AddPoint(Punkt(123))
            psiThermPsiDetail.CreateHeatArea(PolyP, aecMaterial_Stahlbeton, False, Brivelin.PlugIns.PsiTherm.eMeshDensity.Low, False)

            Daemmung_einfuegen(psiThermPsiDetail, Punkt(120), Punkt(123), Punkt(121))

            ' --------------------------------------------------------------------------------
            ' Randbedingungen erzeugen
            ' --------------------------------------------------------------------------------
            Dim PolyRB1 As New Poly2
            ' This is the only outside edge, and it uses the RB_Aussen_1 values. All other
            ' boundaries are inside edges that reuse the RB_Innen_2 values.
            PolyRB1.AddPoint(Punkt(72))
            PolyRB1.AddPoint(Punkt(53))
            PolyRB1.AddPoint(Punkt(52))
            PolyRB1.AddPoint(Punkt(42))
            psiThermPsiDetail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.outside, PolyRB1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

            Dim PolyRB2 As New Poly2
            ' Inside boundaries are open polylines rather than closed areas: two points give one
            ' edge, while PolyRB5 follows three edges through four points.
            PolyRB2.AddPoint(Punkt(23))
            PolyRB2.AddPoint(Punkt(1))
            psiThermPsiDetail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, PolyRB2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim PolyRB3 As New Poly2
            PolyRB3.AddPoint(Punkt(1))
            PolyRB3.AddPoint(Punkt(3))
            psiThermPsiDetail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, PolyRB3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim PolyRB4 As New Poly2
            PolyRB4.AddPoint(Punkt(103))
            PolyRB4.AddPoint(Punkt(60))
            psiThermPsiDetail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, PolyRB4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim PolyRB5 As New Poly2
            PolyRB5.AddPoint(Punkt(60))
            PolyRB5.AddPoint(Punkt(65))
            PolyRB5.AddPoint(Punkt(64))
            PolyRB5.AddPoint(Punkt(73))
            psiThermPsiDetail.CreateHeatBoundary(Brivelin.PlugIns.PsiTherm.BoundaryType.inside, PolyRB5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

            Dim Punkt_U1 As Vector2 = Punkt(200), Punkt_U2 As Vector2 = Punkt(201)
            ' Each U-value section runs between two points and gets its own label and
            ' Wirkungslaenge entry: index 1 goes to U1 and index 2 to U2, both with a factor of
            ' 1.0.
            psiThermPsiDetail.CreateUValueSection(Punkt_U1, Punkt_U2, "U1", Wirkungslaenge(1), 1.0)

            Dim Punkt_U3 As Vector2 = Punkt(202), Punkt_U4 As Vector2 = Punkt(203)
            psiThermPsiDetail.CreateUValueSection(Punkt_U3, Punkt_U4, "U2", Wirkungslaenge(2), 1.0)

            ' Only item data 0, 1 and 2 set CalculationType; any other value leaves the detail's
            ' own setting untouched.
            Select Case intCalcType
                Case 0, 1
                    psiThermPsiDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.f_Rsi_Tsi
                Case 2
                    psiThermPsiDetail.CalculationType = PlugIns.PsiTherm.eCalculationType.f_RSI
            End Select

            ' Masskette einfügen
            Select Case intCalcType
                Case 0, 1
                    ' Dimension chains are added only for types 0 and 1, so type 2 gets none. The
                    ' offset and label are passed as given.
                    Call Masskette_einfuegen(psiThermPsiDetail, Punkt(220), Punkt(221), -0.3, "AAW")
                    Call Masskette_einfuegen(psiThermPsiDetail, Punkt(222), Punkt(223), -0.3, "AW")
            End Select

            ' Texte einfügen
            Call Text_einfuegen(psiThermPsiDetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
            ' The heated-side label is placed at two separate points, and the detail name goes to
            ' a third.
            Call Text_einfuegen(psiThermPsiDetail, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
            Call Text_einfuegen(psiThermPsiDetail, Punkt(212), My.Resources.Name_Auswahl_103_007, HAlignment.Center)

            ' Beschriftung
            If Beschriftung = True Then
                ' Labels are drawn only when Beschriftung is True. Each flag runs from its first
                ' to its second point and carries a number and a two-letter code, both passed
                ' through unchanged.
                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(240), Punkt(241), "1", "SN")
                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(242), Punkt(243), "2", "SN")
                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(244), Punkt(245), "3", "SN")

                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(246), Punkt(247), "4", "WO")
                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(248), Punkt(249), "5", "WO")
                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(250), Punkt(251), "6", "WO")
                Call Fahne_einfuegen(psiThermPsiDetail, Punkt(252), Punkt(253), "7", "WO")
            End If

            ' --------------------------------------------------------------------------------
            ' Ausschnitt zeichnen
            ' --------------------------------------------------------------------------------
            psiThermPsiDetail.ZoomAll()

            ' OnMdiChildActivate feuern
            CyCore.Application.OnMdiChildActivate(psiThermPsiDetail.ParentView)

            ' formular schließen
            Me.Close()

        Catch ex As Exception
            ' Message and stack trace are joined with " / ". Areas and boundaries added before the
            ' failure are not removed here, and the form stays open.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try

    End Sub

#End Region


#Region "Baudetail 103.008 Setzen, Vorschau, Abmessungen"

    ''' <summary>
    ''' Sets up the form for detail 103.008: calculation type options, nine material slots with
    ''' default materials, three values for each thickness field, and the template preview.
    ''' Detail_103008_Abmessungen later parses thickness fields 1 to 7 filled here.
    ''' </summary>
    Private Sub Detail_103008_Setzen()

        Dim intMaxMaterial As Integer ' Maximale Anzahl an Eingabefeldern und Texten
        ' Slots run from 0 to 10, but only 1 to 9 are filled and read, matching the one-based
        ' selector indices.
        Dim Default_Material(10) As IAECMaterial


        ' --------------------------------------------------------------------------------
        ' Berechnungsart
        ' --------------------------------------------------------------------------------
        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        ' --------------------------------------------------------------------------------
        ' Anzahl der Materialien an dieser Stelle festlegen
        ' --------------------------------------------------------------------------------
        intMaxMaterial = 9
        ' The same count bounds the selectors, the thickness fields and the init loop below. A
        ' value above 10 would make the loop index past the end of Default_Material.
        Call Materialauswahl_aktivieren(intMaxMaterial)
        Call Materialdicke_aktivieren(intMaxMaterial)

        ' --------------------------------------------------------------------------------
        ' Materialien
        ' --------------------------------------------------------------------------------
        Default_Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Estrich)
        Default_Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Daemmung)
        ' Slots 3 and 9 look up the same material, and so do slots 4 and 7.
        Default_Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Stahlbeton)
        Default_Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Putz)
        Default_Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Mauerwerk_YTONG_WM)
        Default_Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Mauerwerk_Multipor_WA)
        Default_Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Putz)
        Default_Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Fenster)
        Default_Material(9) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Me.Material_Stahlbeton)

        For i As Integer = 1 To intMaxMaterial
            ' Each selector starts on the material in its slot, pairing slot i with selector i.
            Auswahl_Material(i).InitMaterialSelector(Default_Material(i))
        Next

        ' --------------------------------------------------------------------------------
        ' Materialdicke
        ' --------------------------------------------------------------------------------
        Call Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' Each call passes three values for one field. In fields 1 to 7 the first value lies
        ' between the other two, e.g. field 5 gets 0.175 within 0.1 and 0.6. Fields 8 and 9 get
        ' zero for all three.
        Call Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Call Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Call Materialdicke_4_setzen(0.01, 0.002, 0.05)

        Call Materialdicke_5_setzen(0.175, 0.1, 0.6)
        Call Materialdicke_6_setzen(0.1, 0.05, 0.3)
        Call Materialdicke_7_setzen(0.015, 0.002, 0.05)
        Call Materialdicke_8_setzen(0, 0, 0)
        Call Materialdicke_9_setzen(0, 0, 0)

        ' The detail number is passed as the integer 103008, without the dot.
        Call Vorlage_Vorschau(103008)

    End Sub

    Private Sub Detail_103008_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator, so
        ' the same string works where that separator is "/". Image.FromFile throws if the file is
        ' missing, and the exception goes to the caller.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_103008.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    Private Sub Detail_103008_Abmessungen()

        ' Field n feeds the variable with suffix n. CSng parses with the current culture and
        ' throws InvalidCastException on empty or non-numeric text. Each value is rounded to
        ' Single precision before widening to Double, so 0.175 is held as about
        ' 0.17499999701976776.
        Dim Dicke_EPS_1 As Double = CSng(Me.Dicke_Material_1.Text)
        Dim Dicke_Estrich_2 As Double = CSng(Me.Dicke_Material_2.Text)
        Dim Dicke_Stahlbeton_3 As Double = CSng(Me.Dicke_Material_3.Text)
        Dim Dicke_Mauerwerk_Ziegel_4 As Double = CSng(Me.Dicke_Material_4.Text)
        Dim Dicke_Mauerwerk_Ytong_5 As Double = CSng(Me.Dicke_Material_5.Text)
        Dim Dicke_Mauerwerk_Multipor_6 As Double = CSng(Me.Dicke_Material_6.Text)
        Dim Dicke_Sumpfkalkputz_7 As Double = CSng(Me.Dicke_Material_7.Text)
        ' Fixed sizes in the same unit as the thickness fields. ZZ_B is the depth of the zone
        ' below layer 3, ZZ_C and ZZ_E1 shift points 63 and 70 to 73 in x, ZZ_D8 is the width of
        ' the strip at points 130 to 133, and ZZ_A1 is the inset of points 84 to 87.
        Dim ZZ_D8 As Double = 0.05
        Dim ZZ_B As Double = 0.25
        Dim ZZ_C As Double = 0.035
        Dim ZZ_E1 As Double = 0.07
        Dim ZZ_A1 As Double = 0.05
        Dim ZZ_A As Double


        ' --------------------------------------------------------------------------------
        ' Materialstärken einbinden
        ' --------------------------------------------------------------------------------
        If (Dicke_Mauerwerk_Ziegel_4 + Dicke_Mauerwerk_Ytong_5 + Dicke_Mauerwerk_Multipor_6 + Dicke_Sumpfkalkputz_7) * 3 > 1 Then
            ' ZZ_A is the model's extent beyond the junction: three times the total of fields 4 to
            ' 7, but at least 1. With the defaults, 0.01 + 0.175 + 0.1 + 0.015 = 0.3, times 3 is
            ' 0.9, so ZZ_A is 1. With field 5 at 0.6 the sum is 0.725 and ZZ_A becomes 2.175.
            ZZ_A = (Dicke_Mauerwerk_Ziegel_4 + Dicke_Mauerwerk_Ytong_5 + Dicke_Mauerwerk_Multipor_6 + Dicke_Sumpfkalkputz_7) * 3
        Else
            ZZ_A = 1
        End If

        ' ReDim without Preserve drops every earlier point, so any index not assigned below holds
        ' the element type's default. Punkt gets indices 0 to 300 and Wirkungslaenge 0 to 2, and
        ' index 0 is never set in either.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(2)

        ' Point 1 is the origin. Layers from fields 1 to 3 stack toward negative y, wall layers
        ' from fields 4 to 7 stack toward negative x, and the model reaches ZZ_A toward positive x
        ' and positive y.
        Punkt(1) = New Vector2(0, 0)
        Punkt(2) = New Vector2(0, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(3) = New Vector2(ZZ_A, 0)
        Punkt(4) = New Vector2(ZZ_A, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -Dicke_EPS_1)
        ' Points 5 to 9 sit on a fixed line at x = 0.02. Points 7 and 10 lie at half the depth of
        ' layer 2, which gives y = -0.05 - 0.025 = -0.075 with the defaults.
        Punkt(7) = New Vector2(0.02, -Dicke_EPS_1 - Dicke_Estrich_2 / 2)
        Punkt(8) = New Vector2(0.02, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(9) = New Vector2(ZZ_A, -Dicke_EPS_1)
        Punkt(10) = New Vector2(ZZ_A, -Dicke_EPS_1 - Dicke_Estrich_2 / 2)

        ' Assigning an earlier point to a new index copies that position, so adjoining outlines
        ' share exact coordinates instead of recomputed ones.
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(-Dicke_Mauerwerk_Ziegel_4, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(22) = New Vector2(-Dicke_Mauerwerk_Ziegel_4, ZZ_A)
        Punkt(23) = New Vector2(0, ZZ_A)

        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(32) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, ZZ_A)
        Punkt(33) = Punkt(22)

        Punkt(34) = Punkt(32)
        Punkt(35) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6, ZZ_A)
        ' With the defaults, y = -0.05 - 0.05 - 0.2 - 0.25 - 0.02 = -0.57, which is 0.02 below the
        ' ZZ_B zone.
        Punkt(36) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - 0.02)
        Punkt(37) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - 0.02)
        Punkt(38) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        Punkt(39) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)

        Punkt(40) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6, ZZ_A)
        Punkt(41) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 - Dicke_Sumpfkalkputz_7, ZZ_A)
        ' Point 42 drops a further field-7 thickness below point 36: -0.57 - 0.015 = -0.585 with
        ' the defaults.
        Punkt(42) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 - Dicke_Sumpfkalkputz_7, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - Dicke_Sumpfkalkputz_7 - 0.02)
        Punkt(43) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - Dicke_Sumpfkalkputz_7 - 0.02)
        Punkt(44) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - 0.02)
        Punkt(45) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - 0.02)

        Punkt(60) = New Vector2(0, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(61) = New Vector2(-Dicke_Mauerwerk_Ziegel_4, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(62) = New Vector2(-Dicke_Mauerwerk_Ziegel_4, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        ' Point 63 lies ZZ_E1 - ZZ_C = 0.035 right of the boundary between layers 4 and 5. With
        ' the defaults, x = -0.185 - 0.035 + 0.07 = -0.15.
        Punkt(63) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C + ZZ_E1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        ' Points 64 and 65 lie one field-4 thickness below the ZZ_B zone, giving y = -0.55 - 0.01
        ' = -0.56 with the defaults.
        Punkt(64) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C + ZZ_E1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - Dicke_Mauerwerk_Ziegel_4)
        Punkt(65) = New Vector2(0, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B - Dicke_Mauerwerk_Ziegel_4)

        Punkt(70) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C + ZZ_E1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        Punkt(71) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        ' Points 72 and 73 reach ZZ_A below the bottom of layer 3, mirroring the ZZ_A extent above
        ' y = 0. With the defaults, y = -0.3 - 1 = -1.3.
        Punkt(72) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A)
        Punkt(73) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C + ZZ_E1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A)

        Punkt(80) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(81) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        Punkt(82) = New Vector2(-Dicke_Mauerwerk_Ziegel_4, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B)
        Punkt(83) = New Vector2(-Dicke_Mauerwerk_Ziegel_4, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        ' Points 84 to 87 inset the 80 to 83 rectangle by ZZ_A1 on both sides and at the bottom,
        ' while sharing its top line. With the defaults, x runs from -0.135 to -0.06 and the
        ' bottom sits at -0.5 instead of -0.55.
        Punkt(84) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 + ZZ_A1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(85) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 + ZZ_A1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B + ZZ_A1)
        Punkt(86) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - ZZ_A1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_B + ZZ_A1)
        Punkt(87) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - ZZ_A1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)

        Punkt(100) = Punkt(4)
        ' Points 101 and 102 share x with points 131 and 132, so the rectangles 100 to 103 and 130
        ' to 133 border each other along that line. The strip is ZZ_D8 = 0.05 wide.
        Punkt(101) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 + ZZ_D8, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(102) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 + ZZ_D8, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(103) = New Vector2(ZZ_A, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)

        Punkt(130) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(131) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 + ZZ_D8, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(132) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 + ZZ_D8, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(133) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)

        ' The outermost strip spans field 7 between the outer face and layer 6, over the same
        ' depth band as layer 3.
        Punkt(140) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 - Dicke_Sumpfkalkputz_7, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(141) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6, -Dicke_EPS_1 - Dicke_Estrich_2)
        Punkt(142) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)
        Punkt(143) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 - Dicke_Sumpfkalkputz_7, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3)

        ' Points 200 and 201 cross the full wall thickness at y = ZZ_A / 2. Points 202 and 203
        ' cross the ZZ_E1-wide band at ZZ_A / 2 below layer 3.
        Punkt(200) = New Vector2(0, ZZ_A / 2)
        Punkt(201) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 - Dicke_Sumpfkalkputz_7, ZZ_A / 2)
        Punkt(202) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C + ZZ_E1, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A / 2)
        Punkt(203) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A / 2)

        ' The two text anchors sit at the middle of the ZZ_A extents, one above y = 0 and one
        ' below layer 3.
        Punkt(210) = New Vector2(ZZ_A / 2, ZZ_A / 2)
        Punkt(211) = New Vector2(ZZ_A / 2, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A / 2)

        ' The title is centred in x between the outer face and the right end. With the defaults
        ' that is (-0.3 + 1) / 2 = 0.35, at y = 1 + 0.3 = 1.3.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(41).y + 0.3)

        ' All four chain points share the outer-face x. Points 220 and 221 span from the bottom of
        ' the ZZ_B zone (point 39) up to ZZ_A, and points 222 and 223 span from the lower end
        ' (point 73) up to point 39.
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(39).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(73).y)
        Punkt(223) = New Vector2(Punkt(41).x, Punkt(39).y)

        ' Each pair starts in the middle of one of layers 1 to 3 and ends 0.2 above y = 0. The
        ' pairs sit at x = ZZ_A / 2 + 0.1, 0.18 and 0.26, spaced 0.08 apart; with the defaults the
        ' first starts at y = -0.025.
        Punkt(240) = New Vector2(ZZ_A / 2 + 0.1, Punkt(3).y - Dicke_EPS_1 / 2)
        Punkt(241) = New Vector2(ZZ_A / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(ZZ_A / 2 + 0.18, Punkt(3).y - Dicke_EPS_1 - Dicke_Estrich_2 / 2)
        Punkt(243) = New Vector2(ZZ_A / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(ZZ_A / 2 + 0.26, Punkt(3).y - Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 / 2)
        Punkt(245) = New Vector2(ZZ_A / 2 + 0.26, Punkt(3).y + 0.2)

        ' These pairs start at mid-thickness of layers 4 to 7 and end at x = 0.1. Each is 0.08
        ' higher than the one before, from ZZ_A / 2 + 0.1 up to ZZ_A / 2 + 0.34.
        Punkt(246) = New Vector2(Punkt(1).x - Dicke_Mauerwerk_Ziegel_4 / 2, ZZ_A / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, ZZ_A / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 / 2, ZZ_A / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, ZZ_A / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 / 2, ZZ_A / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, ZZ_A / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - Dicke_Mauerwerk_Multipor_6 - Dicke_Sumpfkalkputz_7 / 2, ZZ_A / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, ZZ_A / 2 + 0.34)
        ' One more pair sits 0.2 below the 202 and 203 section. Point 254 is centred on the ZZ_E1
        ' band, and point 255 lies 0.15 right of point 73.
        Punkt(254) = New Vector2(-Dicke_Mauerwerk_Ziegel_4 - Dicke_Mauerwerk_Ytong_5 - ZZ_C + ZZ_E1 / 2, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A / 2 - 0.2)
        Punkt(255) = New Vector2(Punkt(73).x + 0.15, -Dicke_EPS_1 - Dicke_Estrich_2 - Dicke_Stahlbeton_3 - ZZ_A / 2 - 0.2)

        ' Wirkungslaenge(1) adds the upper extent, layers 1 to 3 and ZZ_B; Wirkungslaenge(2) is
        ' ZZ_A less ZZ_B. With the defaults that gives 1 + 0.05 + 0.05 + 0.2 + 0.25 = 1.55 and 1 -
        ' 0.25 = 0.75. Because ZZ_A is at least 1, Wirkungslaenge(2) is never below 0.75.
        Wirkungslaenge(1) = ZZ_A + Dicke_EPS_1 + Dicke_Estrich_2 + Dicke_Stahlbeton_3 + ZZ_B
        Wirkungslaenge(2) = ZZ_A - ZZ_B

    End Sub

#End Region

End Class
