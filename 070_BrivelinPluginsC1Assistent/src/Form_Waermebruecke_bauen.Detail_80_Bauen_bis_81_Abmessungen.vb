' Builds a two-dimensional thermal model in a new PsiTherm view from the layer thicknesses typed
' into the form. It also prepares the form's seven material and thickness inputs and the preview
' image for detail 81. Detail_80_Bauen turns the Dicke_Material_n fields into grid coordinates,
' places rectangular heat areas with the materials chosen in Auswahl_Material, and adds inside and
' outside boundary lines, a U-value section, a dimension chain and labels. It then activates the
' view and closes the form. The labels and the dimension chain read the shared Me.Punkt array, so
' the Abmessungen step must fill it before they are placed. Detail_81_Abmessungen fills Punkt and
' Wirkungslaenge from the same thickness fields.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region " Detail erzeugen: "
    ' ========================
    ' Die Bemassungspunkte werden festgelegt.
    ' =======================================
    Private Sub Detail_80_Bauen() ' ########## Boden gegen Erdreich

        ' The index from the calculation-type combo box is mapped to its item data, and the Select
        ' Case near the end of this method reads it to set the view's calculation type.
        Dim Auswahl_Berechungsart = CInt(GetItemData(Me.Auswahl_Berechungsart, Me.Auswahl_Berechungsart.SelectedIndex))
        ' Called first because the dimension chain and text calls at the end read Me.Punkt
        ' entries, which must be filled before then.
        Detail_80_Abmessungen()

        Dim Bodenplatte_ueberstand As Double
        ' The ground margin is three times the summed thicknesses of layers 4, 5 and 6. CSng
        ' parses with the current culture and throws on non-numeric text. For example, 0.3 + 0.2 +
        ' 0.01 = 0.51 gives 1.53.
        Bodenplatte_ueberstand = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text)) * 3

        ' Values of 1 or less are raised to 1, so 0.285 * 3 = 0.855 becomes 1. Larger values are
        ' kept unchanged by the self-assignment.
        If Bodenplatte_ueberstand > 1 Then ' Mindest-Erdreich-Breite ist ein Meter
            Bodenplatte_ueberstand = Bodenplatte_ueberstand
        Else
            Bodenplatte_ueberstand = 1
        End If

        ' Both arrays run from 0 to 20, but only indices 1 to 8 are used. X = 0 and Y = 0 are the
        ' origin, negative X lies to the left and negative Y lies below.
        Dim X_Punkt(20), Y_Punkt(20) As Double

        ' With d4 = 0.01, d5 = 0.175, d6 = 0.1 and a margin of 1: X1 = -0.285, X2 = -0.185, X3 =
        ' X1 + 0.1 = -0.185, X4 = -0.135, X5 = -0.01, X6 = 0, X7 = 0.02, X8 = 1.
        X_Punkt(1) = -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text)
        X_Punkt(2) = -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text)
        X_Punkt(3) = -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) + 0.1
        X_Punkt(4) = -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) + 0.15
        X_Punkt(5) = -CSng(Dicke_Material_4.Text)
        X_Punkt(6) = +0
        X_Punkt(7) = +0.02
        X_Punkt(8) = 0 + Bodenplatte_ueberstand

        ' The Y grid is cumulative depths of layers 1 to 4. With d1 = 0.05, d2 = 0.03, d3 = 0.18,
        ' d4 = 0.01 and a margin of 1: Y1 = -1.27, Y2 = -0.77, Y3 = -0.27, Y4 = -0.26, Y5 = -0.08,
        ' Y6 = -0.05, Y7 = 0, Y8 = 1.
        Y_Punkt(1) = -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - Bodenplatte_ueberstand
        Y_Punkt(2) = -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - Bodenplatte_ueberstand / 2
        Y_Punkt(3) = -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text)
        Y_Punkt(4) = -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text)
        Y_Punkt(5) = -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text)
        Y_Punkt(6) = -CSng(Dicke_Material_1.Text)
        Y_Punkt(7) = +0
        Y_Punkt(8) = Bodenplatte_ueberstand

        Dim s_Gesamt As Double
        ' Equals Y8 - Y1, the full height of the model. In the example this is 1 + 0.27 + 1 =
        ' 2.27, and it is passed as the section length to CreateUValueSection.
        s_Gesamt = (Bodenplatte_ueberstand + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) + Bodenplatte_ueberstand
        Dim TORVOLIO_3D As IView = Application.ActiveView
        ' If no view is created, nothing is built and the form stays open, because the closing
        ' calls sit inside this If.
        Dim view As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(TORVOLIO_3D, 20)
        If Not view Is Nothing Then

            ' Material --> Multischicht-Bauteil
            Dim a_Area As New Torvolio.CyMath.Geo2D.Poly2
            ' Every area is an axis-aligned rectangle given as lower-left, lower-right,
            ' upper-right, upper-left. This one spans X5 to X6 between Y5 and Y8 and uses material
            ' selector 4.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(8)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(8)))
            Dim origin_material As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            view.CreateHeatArea(a_Area, origin_material)

            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' Same column X5 to X6, but below the band: from Y1 up to Y4, again with material 4.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(1)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(1)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(4)))
            Dim origin_material1 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            view.CreateHeatArea(a_Area, origin_material1)

            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' A horizontal strip from X6 to X8 between Y3 and Y4, thickness d4, using material 4.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(3)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(3)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(4)))
            Dim origin_material10 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(4).AecMaterial
            view.CreateHeatArea(a_Area, origin_material10)

            'Estrich
            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' Material 5 fills X2 to X5 above Y5 with low mesh density. The rectangle that follows
            ' covers the same column below Y4.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(8)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(8)))
            Dim origin_material11 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            view.CreateHeatArea(a_Area, origin_material11, , eMeshDensity.Low_Density)


            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(1)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(1)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(5), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(4)))
            Dim origin_material2 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            view.CreateHeatArea(a_Area, origin_material2, , eMeshDensity.Low_Density)

            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' The narrow column X2 to X3 inside the band Y4 to Y5 keeps material 5 but uses the
            ' default internal density.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(3), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(3), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(5)))
            Dim origin_material3 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(5).AecMaterial
            view.CreateHeatArea(a_Area, origin_material3, , eMeshDensity.Default_Intern)

            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' Material 6 covers the outermost column X1 to X2 over the full height, from Y1 to Y8.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(1), Y_Punkt(1)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(1)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(2), Y_Punkt(8)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(1), Y_Punkt(8)))
            Dim origin_material4 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(6).AecMaterial
            view.CreateHeatArea(a_Area, origin_material4)

            'Erdreich
            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' Material 3 fills the band between Y4 and Y5 from X4 to the right edge X8, at low
            ' density.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(4), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(4), Y_Punkt(5)))
            Dim origin_material5 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(3).AecMaterial
            view.CreateHeatArea(a_Area, origin_material5, , eMeshDensity.Low_Density)


            'Randbedingung
            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' A 2 cm wide cell, X6 to X7 between Y6 and Y7, takes material 2.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(6)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(7), Y_Punkt(6)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(7), Y_Punkt(7)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(7)))
            Dim origin_material6 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            view.CreateHeatArea(a_Area, origin_material6)

            'Erdreich
            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' Material 2 also fills the band X6 to X8 between Y5 and Y6, directly above the
            ' material 3 band.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(6)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(6)))
            Dim origin_material7 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            view.CreateHeatArea(a_Area, origin_material7, , eMeshDensity.Default_Intern)

            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' The top layer between Y6 and Y7, to the right of the 2 cm cell, uses material 1.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(7), Y_Punkt(6)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(6)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(7)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(7), Y_Punkt(7)))
            Dim origin_material8 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(1).AecMaterial
            view.CreateHeatArea(a_Area, origin_material8, , eMeshDensity.Default_Intern)


            a_Area = New Torvolio.CyMath.Geo2D.Poly2
            ' This closes the gap between X3 and X4 inside the Y4 to Y5 band with material 2.
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(3), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(4), Y_Punkt(4)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(4), Y_Punkt(5)))
            a_Area.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(3), Y_Punkt(5)))
            Dim origin_material9 As Torvolio.CaltaRa.Materials.IAECMaterial = Auswahl_Material(2).AecMaterial
            view.CreateHeatArea(a_Area, origin_material9, , eMeshDensity.Default_Intern)

            'Innnere

            Dim inside As New Torvolio.CyMath.Geo2D.Poly2
            inside = New Torvolio.CyMath.Geo2D.Poly2
            ' An open three-point polyline: down the line x = 0 from Y8 to Y7, then along y = 0 to
            ' X8. Both inside boundaries use the RB_Innen_2 parameter set.
            inside.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(8)))
            inside.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(7)))
            inside.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(7)))
            view.CreateHeatBoundary(BoundaryType.Inside, inside, _
RB_Innen_2_Farbe, _
RB_Innen_2_Text, _
RB_Innen_2_Psi_Temp, _
RB_Innen_2_Psi_Rs, _
RB_Innen_2_f_Temp, _
RB_Innen_2_f_Rs)

            inside = New Torvolio.CyMath.Geo2D.Poly2
            inside = New Torvolio.CyMath.Geo2D.Poly2
            ' The second inside boundary mirrors the first in the lower part: up x = 0 from Y1 to
            ' Y3, then along Y3 to X8.
            inside.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(1)))
            inside.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(3)))
            inside.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(8), Y_Punkt(3)))
            view.CreateHeatBoundary(BoundaryType.Inside, inside, _
RB_Innen_2_Farbe, _
RB_Innen_2_Text, _
RB_Innen_2_Psi_Temp, _
RB_Innen_2_Psi_Rs, _
RB_Innen_2_f_Temp, _
RB_Innen_2_f_Rs)

            ' Aussenseite 1
            Dim outside1 As New Torvolio.CyMath.Geo2D.Poly2
            outside1 = New Torvolio.CyMath.Geo2D.Poly2
            ' The outside boundary is the single vertical edge at X1, running the full height from
            ' Y1 to Y8, with the RB_Aussen_1 parameters.
            outside1.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(1), Y_Punkt(1)))
            outside1.AddPoint(New Torvolio.CyMath.Vector2(X_Punkt(1), Y_Punkt(8)))
            view.CreateHeatBoundary(BoundaryType.outside, outside1, _
RB_Aussen_1_Farbe, _
RB_Aussen_1_Text, _
RB_Aussen_1_Psi_Temp, _
RB_Aussen_1_Psi_Rs, _
RB_Aussen_1_f_Temp, _
RB_Aussen_1_f_Rs)


            ' The U-value section runs horizontally at Y2, from the line x = 0 to the outer edge
            ' X1, with s_Gesamt as its length.
            Dim Punkt_U1 As New Torvolio.CyMath.Vector2(X_Punkt(6), Y_Punkt(2))
            Dim Punkt_U2 As New Torvolio.CyMath.Vector2(X_Punkt(1), Y_Punkt(2))
            view.CreateUValueSection(Punkt_U1, Punkt_U2, "U1", s_Gesamt, 1)

            ' Only item data 0 and 2 change the calculation type. Any other value leaves whatever
            ' type the view was created with.
            Select Case Auswahl_Berechungsart
                Case 0 ' Berechnet AAW Warmeverlust
                    view.CalculationType = eCalculationType.Flaechenbezogen
                Case 2
                    view.CalculationType = eCalculationType.Gesamt
            End Select
            ' Mass -> Dicke Wand
            Masskette_einfuegen(view, Punkt(50), Punkt(53), -0.2, "AAW")

            ' The dimension chain above and these labels read Punkt(50), Punkt(53), Punkt(54) and
            ' Punkt(55), which must already be set in Me.Punkt.
            Text_einfuegen(view, Punkt(54), My.Resources.Text_Beheizt)
            Text_einfuegen(view, Punkt(55), My.Resources.Text_Beheizt)

            ' The detail's title is placed at Punkt(100), right-aligned.
            Text_einfuegen(view, Punkt(100), My.Resources.Name_Auswahl_80, HAlignment.Right)
            ' Zooming and activating the view's parent window happen before the form closes, so
            ' the new model is visible and focused.
            view.ZoomAll()
            Application.OnMdiChildActivate(view.ParentView)

            Me.Close()
        End If
    End Sub

#End Region

#Region " Detail anzeigen: "
    ' =========================
    ' Berechnungsart wird angezeigt
    ' =============================
    Private Sub Detail_81_Setzen()
        ' Prepares the form for detail 81: it sets the calculation options, enables seven inputs,
        ' sets their start materials and thickness settings, and requests the preview.
        Dim Anzahl_Bauteile As Integer
        Dim AEC_Material(10) As IAECMaterial

        ' The first argument is 1 and all six flags are False. Their meaning is defined by
        ' Berechungsart_Setzen.
        Call Berechungsart_Setzen(1, _
                      False, _
                      False, _
                      False, _
                      False, _
        False, False)

        ' Seven components means selectors and thickness fields 1 to 7 are activated, matching the
        ' seven materials looked up below.
        Anzahl_Bauteile = 7
        ' Für die Simulierung des Detailes werden folgende Angaben benötigt:
        ' Materialien müssen ausgewählt werden.
        ' =====================================
        Call Materialauswahl_aktivieren(Anzahl_Bauteile)
        Call Materialdicke_aktivieren(Anzahl_Bauteile)

        ' AEC_Material runs from 0 to 10, but only 1 to 7 are filled. The insulation and plaster
        ' materials are each looked up twice, at positions 2 and 6 and at 4 and 7.
        AEC_Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        AEC_Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AEC_Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        AEC_Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        AEC_Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
        AEC_Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        AEC_Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        ' Each selector i is initialised with the material found for position i. Selector and
        ' array indices both start at 1.
        For intZaehler As Integer = 1 To Anzahl_Bauteile
            Auswahl_Material(intZaehler).InitMaterialSelector(AEC_Material(intZaehler))
        Next intZaehler

        ' Auswahl der Materialdicke.
        ' ==========================
        Call Materialdicke_1_setzen(0.05, _
                                    0.03, _
                                    0.1)

        Call Materialdicke_2_setzen(0.03, _
                                    0.03, _
                                    0.1)

        ' Layer 3 is the only one called with two extra arguments, 2 and 0.01.
        Call Materialdicke_3_setzen(0.18, _
                                    0.14, _
                                    0.3, _
                                    2, _
                                    0.01)

        Call Materialdicke_4_setzen(0.01, _
                                    0.005, _
                                    0.03)

        Call Materialdicke_5_setzen(0.175, _
                                    0.15, _
                                    0.6)

        Call Materialdicke_6_setzen(0.1, _
                                    0.04, _
                                    0.3)

        ' This is the last thickness setting. After it, the preview routine is started with detail
        ' number 81.
        Call Materialdicke_7_setzen(0.015, _
                                            0.005, _
                                            0.03)

        ' Ablauf der Routine anstoessen.
        ' ===============================
        Call Vorlage_Vorschau(81)
    End Sub

    ''' <summary>
    ''' Loads the detail's preview picture into PictureBox_Vorschau.
    ''' </summary>
    Private Sub Detail_81_Vorschau()
        ' The path is built with backslashes and then converted to the platform's
        ' DirectorySeparatorChar. Image.FromFile throws if the file is missing and keeps the file
        ' open while the image is alive.
        PictureBox_Vorschau.Image = System.Drawing.Bitmap.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\" & "C1Assistent\" & "Bild_81.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Fills the shared Punkt and Wirkungslaenge arrays from the seven thickness fields.
    ''' Detail_80_Bauen reads those points for its dimension chain and labels.
    ''' </summary>
    Private Sub Detail_81_Abmessungen()
        Dim Bodenplatte_ueberstand As Double
        ' Same rule as in Detail_80_Bauen, but layer 7 is included. With 0.01 + 0.175 + 0.1 +
        ' 0.015 = 0.3, times 3 gives 0.9, which the following check raises to 1.
        Bodenplatte_ueberstand = (CSng(Me.Dicke_Material_4.Text) + CSng(Me.Dicke_Material_5.Text) + CSng(Me.Dicke_Material_6.Text) + CSng(Me.Dicke_Material_7.Text)) * 3

        If Bodenplatte_ueberstand > 1 Then ' Mindest-Erdreich-Breite ist ein Meter
            ' Recomputes the same sum, so values above 1 stay unchanged.
            Bodenplatte_ueberstand = (CSng(Me.Dicke_Material_4.Text) + CSng(Me.Dicke_Material_5.Text) + CSng(Me.Dicke_Material_6.Text) + CSng(Me.Dicke_Material_7.Text)) * 3
        Else
            Bodenplatte_ueberstand = 1
        End If

        ' ReDim without Preserve discards all earlier points, so any index not assigned below
        ' keeps its default value.
        ReDim Me.Punkt(100) ' Abstaende der Punkte und Vektoren
        ReDim Me.Wirkungslaenge(1) ' Abstaende der Punkte = Wirkungslänge

        ' Vektoren werden bestimmt. Diese stellen die Abmessungen des Aufbaues dar.
        ' Alle Abmessungen werden von Punkt zu Punkt bestimmt.
        ' Der Koordinatenursprung ist die Oberkannte Boden.
        Me.Punkt(1) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - CSng(Me.Dicke_Material_7.Text), _
                                                  Bodenplatte_ueberstand)
        ' Points 1 to 5 lie on the top edge y = margin, at the cumulative outer faces of layers 7,
        ' 6, 5 and 4 and at x = 0.
        Me.Punkt(2) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text), _
                                                  Bodenplatte_ueberstand)
        Me.Punkt(3) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text), _
                                                  Bodenplatte_ueberstand)
        Me.Punkt(4) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text), _
                                                  Bodenplatte_ueberstand)
        Me.Punkt(5) = New Torvolio.CyMath.Vector2(0, _
                                                  Bodenplatte_ueberstand)
        ' Points 6 to 10 repeat the same x positions on the bottom edge. With the example
        ' defaults, y = -(0.05 + 0.03 + 0.18) - 1 = -1.26.
        Me.Punkt(6) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - CSng(Me.Dicke_Material_7.Text), _
                                                  -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Bodenplatte_ueberstand)
        Me.Punkt(7) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text), _
                                                  -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Bodenplatte_ueberstand)
        Me.Punkt(8) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text), _
                                                  -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Bodenplatte_ueberstand)
        Me.Punkt(9) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text), _
                                                  -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Bodenplatte_ueberstand)
        Me.Punkt(10) = New Torvolio.CyMath.Vector2(0, _
                                                 -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Bodenplatte_ueberstand)

        ' Points 11 and 12 lie at the inner face of layer 5 (x = -(d4 + d5)), at depths d1 + d2
        ' and d1 + d2 + d3.
        Me.Punkt(11) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text), _
                                                   -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text))
        Me.Punkt(12) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text), _
                                                   -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text))

        ' Aussenwand, weiter entfernt
        Me.Punkt(13) = New Torvolio.CyMath.Vector2(0 + Bodenplatte_ueberstand, _
                                                 -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text))
        ' Points 13 and 14 use the same two depths at the right edge x = margin.
        Me.Punkt(14) = New Torvolio.CyMath.Vector2(0 + Bodenplatte_ueberstand, _
                                                 -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text))

        ' Innen 1
        Me.Punkt(15) = New Torvolio.CyMath.Vector2(0, _
                                                   -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text))

        ' Innen 2
        ' Punkt(16) nicht nötig
        Me.Punkt(16) = New Torvolio.CyMath.Vector2(0, 0)

        ' Points 17 and 18 sit 2 cm right of x = 0, matching X7 = 0.02 in Detail_80_Bauen.
        Me.Punkt(17) = New Torvolio.CyMath.Vector2(0.02, 0) ' Z.B. nach Oldenburg - DBZ 1999 Heft 3

        ' Innen 1
        Me.Punkt(18) = New Torvolio.CyMath.Vector2(0.02, _
                                                   -CSng(Me.Dicke_Material_1.Text))
        ' Aussen 1
        Me.Punkt(19) = New Torvolio.CyMath.Vector2(0 + Bodenplatte_ueberstand, _
                                                    -CSng(Me.Dicke_Material_1.Text))
        ' Aussen 2
        ' Punkt(20) nicht nötig
        Me.Punkt(20) = New Torvolio.CyMath.Vector2(0 + Bodenplatte_ueberstand, 0)

        ' Innen 2
        Me.Punkt(21) = New Torvolio.CyMath.Vector2(0, _
                                                    -CSng(Me.Dicke_Material_1.Text))
        ' Bemaßungspunkte

        Me.Punkt(22) = New Torvolio.CyMath.Vector2(0, Bodenplatte_ueberstand / 2)

        ' Points 22 and 23 lie half the margin above the origin, on the line x = 0 and on the
        ' outer face.
        Me.Punkt(23) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - CSng(Me.Dicke_Material_7.Text), _
                                                   Bodenplatte_ueberstand / 2)
        ' Point 24 is the bottom of layer 3 on the line x = 0.
        Me.Punkt(24) = New Torvolio.CyMath.Vector2(0, -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text))

        ' Bemaße Bodenplatte
        Me.Punkt(50) = New Torvolio.CyMath.Vector2(Me.Punkt(1).x, Me.Punkt(6).y)

        ' Point 50 is the bottom-left corner (top-left x, bottom y), and point 51 repeats point 1,
        ' the top-left corner.
        Me.Punkt(51) = New Torvolio.CyMath.Vector2(Me.Punkt(1).x, Me.Punkt(1).y)

        ' Label anchors centred in the upper and lower margin zones. With a margin of 1 these are
        ' (0.5, 0.5) and (0.5, -0.26 - 0.5).
        Me.Punkt(54) = New Torvolio.CyMath.Vector2(Bodenplatte_ueberstand / 2, Me.Punkt(22).y)
        Me.Punkt(55) = New Torvolio.CyMath.Vector2(Bodenplatte_ueberstand / 2, -CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Bodenplatte_ueberstand / 2)

        ' The title anchor sits 0.3 above point 5 at x = 0.
        Me.Punkt(100) = New Torvolio.CyMath.Vector2(Me.Punkt(5).x, Me.Punkt(5).y + 0.3)

        ' Effective length equals the full model height, Punkt(1).y - Punkt(6).y. With the
        ' defaults this is 1 + 1 + 0.05 + 0.03 + 0.18 = 2.26.
        Me.Wirkungslaenge(1) = Bodenplatte_ueberstand + Bodenplatte_ueberstand + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)

    End Sub
#End Region
End Class
