' Builds two-dimensional thermal-bridge details in a PsiTherm view from the materials and layer
' thicknesses chosen in this form. A dimension routine turns the thickness text boxes into corner
' coordinates in the shared Punkt array and lengths in the shared Wirkungslaenge array. A build
' routine calls its detail's dimension routine first, then reads those points to create material
' areas, boundary conditions, U-value sections, dimension chains and labels, and finally hands
' control to the new view and closes the form. The setting routine for detail 30 prepares the form
' by enabling seven material rows, preselecting their materials and thickness ranges, and showing
' a preview.
Imports Torvolio.CyCore
Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.Plugins.C1Assistent.My.Resources
Imports Torvolio.CaltaRa
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.PrilaZo
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ' Variabele un Dimensions bei allen Aufrufen sichtbar
#Region "Variable"
#End Region

#Region "Detail_22_bauen"
    ''' <summary>
    ''' Assembles detail 22 in a fixed order: coordinates, view, material areas, boundaries, U-value
    ''' sections, calculation type, annotations, then view activation. All geometry comes from Punkt
    ''' entries filled just before, so adding a region means adding its corner points in the
    ''' dimension routine first.
    ''' </summary>
    Private Sub Detail_22_Bauen()

        ' Reads the item data of the selected calculation-type entry rather than its list
        ' position, so the Select Case below depends on the data values stored with the list
        ' items.
        Dim Berechnungsart As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        ' Aufrufen der Methode zum Festlegen der Punktkoordinaten
        Detail_22_Abmessungen()

        ' The detail is created in whatever view is active at this moment.
        Dim PsiTherm_View As IView = Application.ActiveView
        Dim PsiDetail As IPsiDetailElement

        ' If no detail element is returned, the routine leaves early, and the form stays open
        ' because Me.Close is never reached.
        PsiDetail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(PsiTherm_View, 20)
        If PsiDetail Is Nothing Then Exit Sub

        '*****************Materialbereiche****************************
        Dim Poly_Daemmung_Perimeter As New Poly2()
        ' Each area is a closed polygon whose corners are added in walking order around its
        ' outline. Neighbouring areas reuse the same Punkt entries, for example Punkt(2) and
        ' Punkt(6) here and in the next polygon, so their edges meet exactly without gaps or
        ' overlaps.
        Poly_Daemmung_Perimeter.AddPoint(Punkt(1))
        Poly_Daemmung_Perimeter.AddPoint(Punkt(2))
        Poly_Daemmung_Perimeter.AddPoint(Punkt(6))
        Poly_Daemmung_Perimeter.AddPoint(Punkt(5))
        ' The material comes from the form's material selector at that index, so the area always
        ' uses the user's current choice, not a fixed material.
        Dim Mat_Poly_Daemmung_Perimeter As IAECMaterial = Auswahl_Material(1).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Daemmung_Perimeter, Mat_Poly_Daemmung_Perimeter)

        Dim Poly_Fenster As New Poly2()
        Poly_Fenster.AddPoint(Punkt(2))
        Poly_Fenster.AddPoint(Punkt(3))
        Poly_Fenster.AddPoint(Punkt(7))
        Poly_Fenster.AddPoint(Punkt(6))
        Dim Mat_Poly_Poly_Fenster As IAECMaterial = Auswahl_Material(2).AecMaterial
        ' The fourth argument sets the mesh density for this area; the third is left at its
        ' default.
        PsiDetail.CreateHeatArea(Poly_Fenster, Mat_Poly_Poly_Fenster, , eMeshDensity.foh)

        Dim Poly_Daemmung_17cm As New Poly2()
        Poly_Daemmung_17cm.AddPoint(Punkt(3))
        Poly_Daemmung_17cm.AddPoint(Punkt(4))
        Poly_Daemmung_17cm.AddPoint(Punkt(8))
        Poly_Daemmung_17cm.AddPoint(Punkt(7))
        Dim Mat_Poly_Daemmung_17cm As IAECMaterial = Auswahl_Material(3).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Daemmung_17cm, Mat_Poly_Daemmung_17cm)

        Dim Poly_Daemmung_Kern_Forst_17cm As New Poly2()
        Poly_Daemmung_Kern_Forst_17cm.AddPoint(Punkt(7))
        Poly_Daemmung_Kern_Forst_17cm.AddPoint(Punkt(9))
        Poly_Daemmung_Kern_Forst_17cm.AddPoint(Punkt(12))
        Poly_Daemmung_Kern_Forst_17cm.AddPoint(Punkt(13))
        ' Reuses selector 3, so this polygon and the previous one always share one material.
        Dim Mat_Poly_Daemmung_Kern_Forst_17cm As IAECMaterial = Auswahl_Material(3).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Daemmung_Kern_Forst_17cm, Mat_Poly_Daemmung_Kern_Forst_17cm)

        Dim Poly_Estrich As New Poly2()
        Poly_Estrich.AddPoint(Punkt(7))
        Poly_Estrich.AddPoint(Punkt(34))
        Poly_Estrich.AddPoint(Punkt(22))
        Poly_Estrich.AddPoint(Punkt(21))
        Dim Mat_Estrich As IAECMaterial = Auswahl_Material(7).AecMaterial
        ' Selector 7 supplies the material both here and for the polygon built from Punkt(34),
        ' Punkt(17), Punkt(18) and Punkt(19).
        PsiDetail.CreateHeatArea(Poly_Estrich, Mat_Estrich, , eMeshDensity.qoh)

        Dim Poly_Beton_Einschub_22cm As New Poly2()
        Poly_Beton_Einschub_22cm.AddPoint(Punkt(21))
        Poly_Beton_Einschub_22cm.AddPoint(Punkt(22))
        Poly_Beton_Einschub_22cm.AddPoint(Punkt(11))
        Poly_Beton_Einschub_22cm.AddPoint(Punkt(10))
        Dim Mat_Beton_Einschub_22cm As IAECMaterial = Auswahl_Material(5).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Beton_Einschub_22cm, Mat_Beton_Einschub_22cm, , eMeshDensity.qoh)

        Dim Poly_Estrich_Breit As New Poly2()
        Poly_Estrich_Breit.AddPoint(Punkt(10))
        Poly_Estrich_Breit.AddPoint(Punkt(11))
        Poly_Estrich_Breit.AddPoint(Punkt(20))
        Poly_Estrich_Breit.AddPoint(Punkt(23))
        Dim Mat_Estrich_Breit As IAECMaterial = Auswahl_Material(6).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Estrich_Breit, Mat_Estrich_Breit, , eMeshDensity.foh)

        Dim Poly_Waermedaemmung_Verbund As New Poly2()
        Poly_Waermedaemmung_Verbund.AddPoint(Punkt(34))
        Poly_Waermedaemmung_Verbund.AddPoint(Punkt(17))
        Poly_Waermedaemmung_Verbund.AddPoint(Punkt(18))
        Poly_Waermedaemmung_Verbund.AddPoint(Punkt(19))
        Dim Mat_Waermedaemmung_Verbund As IAECMaterial = Auswahl_Material(7).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Waermedaemmung_Verbund, Mat_Waermedaemmung_Verbund, , eMeshDensity.foh)


        Dim Poly_Estrich_Beschicht As New Poly2()
        Poly_Estrich_Beschicht.AddPoint(Punkt(19))
        Poly_Estrich_Beschicht.AddPoint(Punkt(18))
        Poly_Estrich_Beschicht.AddPoint(Punkt(36))
        Poly_Estrich_Beschicht.AddPoint(Punkt(35))
        ' Uses selector 1, the same selector as the first polygon.
        Dim Mat_Poly_Estrich_Beschicht As IAECMaterial = Auswahl_Material(1).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Estrich_Beschicht, Mat_Poly_Estrich_Beschicht)

        Dim Poly_Daemmung_Kern As New Poly2()
        Poly_Daemmung_Kern.AddPoint(Punkt(14))
        Poly_Daemmung_Kern.AddPoint(Punkt(15))
        Poly_Daemmung_Kern.AddPoint(Punkt(16))
        Poly_Daemmung_Kern.AddPoint(Punkt(17))
        ' A six-corner outline; it is the only area passed True as the third argument and the
        ' extreme mesh density, and it takes its material from selector 0.
        Poly_Daemmung_Kern.AddPoint(Punkt(13))
        Poly_Daemmung_Kern.AddPoint(Punkt(12))
        Dim Mat_Daemmung_Kern As IAECMaterial = Auswahl_Material(0).AecMaterial
        PsiDetail.CreateHeatArea(Poly_Daemmung_Kern, Mat_Daemmung_Kern, True, eMeshDensity.extreme)
        '*****************Materialbereiche****************************

        '*****************Randbedingungen****************************
        Dim Verlauf_Rand_1 As New Poly2()
        ' Although under the boundary-condition heading, these three polygons are heat areas with
        ' materials, not boundaries; they fill the strip around the origin Punkt(24).
        Verlauf_Rand_1.AddPoint(Punkt(24))
        Verlauf_Rand_1.AddPoint(Punkt(25))
        Verlauf_Rand_1.AddPoint(Punkt(27))
        Verlauf_Rand_1.AddPoint(Punkt(26))
        Dim Mat_Verlauf_Rand_1 As IAECMaterial = Auswahl_Material(5).AecMaterial
        PsiDetail.CreateHeatArea(Verlauf_Rand_1, Mat_Verlauf_Rand_1)

        Dim Verlauf_Rand_2 As New Poly2()
        Verlauf_Rand_2.AddPoint(Punkt(5))
        Verlauf_Rand_2.AddPoint(Punkt(26))
        Verlauf_Rand_2.AddPoint(Punkt(28))
        Verlauf_Rand_2.AddPoint(Punkt(23))
        Dim Mat_Verlauf_Rand_2 As IAECMaterial = Auswahl_Material(5).AecMaterial
        PsiDetail.CreateHeatArea(Verlauf_Rand_2, Mat_Verlauf_Rand_2, , eMeshDensity.qoh)

        Dim Verlauf_Rand_3 As New Poly2()
        Verlauf_Rand_3.AddPoint(Punkt(25))
        Verlauf_Rand_3.AddPoint(Punkt(27))
        Verlauf_Rand_3.AddPoint(Punkt(28))
        Verlauf_Rand_3.AddPoint(Punkt(29))
        Dim Mat_Verlauf_Rand_3 As IAECMaterial = Auswahl_Material(4).AecMaterial
        PsiDetail.CreateHeatArea(Verlauf_Rand_3, Mat_Verlauf_Rand_3, , eMeshDensity.qoh)

        '*****************Randbedingungen****************************

        '********************Raumluefte****************************
        Dim Aussen_1 As New Poly2()
        ' The outside boundary is an open polyline through six points; its colour, text and
        ' temperature and surface-resistance values come from the RB_Aussen_1 fields.
        Aussen_1.AddPoint(Punkt(4))
        Aussen_1.AddPoint(Punkt(8))
        Aussen_1.AddPoint(Punkt(9))
        Aussen_1.AddPoint(Punkt(12))
        Aussen_1.AddPoint(Punkt(13))
        Aussen_1.AddPoint(Punkt(17))

        ' The last four arguments give separate temperature and surface-resistance values for the
        ' Psi and the f calculations.
        PsiDetail.CreateHeatBoundary(BoundaryType.outside, Aussen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        Dim Innen_2_1 As New Poly2()
        ' The inside boundary is split into four two-point segments, each passed the same
        ' RB_Innen_2 settings, so changing those fields changes all four segments together.
        Innen_2_1.AddPoint(Punkt(1))
        Innen_2_1.AddPoint(Punkt(24))

        PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen_2_1, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim Innen_2_2 As New Poly2()
        Innen_2_2.AddPoint(Punkt(24))
        Innen_2_2.AddPoint(Punkt(29))

        PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen_2_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim Innen_2_3 As New Poly2()
        Innen_2_3.AddPoint(Punkt(20))
        Innen_2_3.AddPoint(Punkt(35))

        PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen_2_3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        Dim Innen_2_4 As New Poly2()
        Innen_2_4.AddPoint(Punkt(35))
        Innen_2_4.AddPoint(Punkt(36))

        PsiDetail.CreateHeatBoundary(BoundaryType.inside, Innen_2_4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
        '********************Raumluefte****************************

        '**********************U-Wert-Pfeile*********************************************
        Dim Pfeil_1_Anfang As Vector2 = Punkt(30)
        Dim Pfeil_1_Ende As Vector2 = Punkt(31)
        ' The section runs from Punkt(30) to Punkt(31) with label U1 and length Wirkungslaenge(1);
        ' the final argument is passed as 1.0 for both sections.
        PsiDetail.CreateUValueSection(Pfeil_1_Anfang, Pfeil_1_Ende, "U1", Wirkungslaenge(1), 1.0)
        Dim Pfeil_2_Anfang As Vector2 = Punkt(32)
        Dim Pfeil_2_Ende As Vector2 = Punkt(33)

        ' The second section runs from Punkt(32) to Punkt(33) with Wirkungslaenge(2).
        PsiDetail.CreateUValueSection(Pfeil_2_Anfang, Pfeil_2_Ende, "U2", Wirkungslaenge(2), 1.0)
        '**********************U-Wert-Pfeile*********************************************
        '*************Vorbereitung Psi Berechnung Berechnungsart**************
        Select Case Berechnungsart
            ' Item data 0 and 1 both select calculation type R and 2 selects T; any other value
            ' leaves the detail's calculation type as it was created.
            Case 0, 1 : PsiDetail.CalculationType = eCalculationType.R
            Case 2 : PsiDetail.CalculationType = eCalculationType.T
        End Select
        '*************Vorbereitung Psi Berechnung Berechnungsart**************
        '*****************Ausgabe der AAW**********************
        If Berechnungsart >= 0 AndAlso Berechnungsart <= 1 Then ' AAW1
            ' Dimension chains are drawn only for calculation types 0 and 1, each offset by -0.2
            ' from the line between its two points.
            Masskette_einfuegen(PsiDetail, Punkt(40), Punkt(41), -0.2, "AAW1")
            Masskette_einfuegen(PsiDetail, Punkt(42), Punkt(43), -0.2, "AAW2")
        End If
        '*****************Ausgabe der AAW**********************
        '*********************Ausgabe der Raumlufttemperatur Innen******************************
        Text_einfuegen(PsiDetail, Punkt(44), My.Resources.Text_Beheizt)
        Text_einfuegen(PsiDetail, Punkt(45), My.Resources.Text_Beheizt)
        ' The detail's title is centred on Punkt(100), which is why the point array needs an upper
        ' bound of at least 100.
        Text_einfuegen(PsiDetail, Punkt(100), My.Resources.Name_Auswahl_22, HAlignment.Center)
        '*********************Ausgabe der Raumlufttemperatur Innen******************************

        Daemmung_einfuegen(PsiDetail, Punkt(24), Punkt(26), Punkt(25))
        ' Each call draws an insulation marking defined by three points of one boundary strip.
        Daemmung_einfuegen(PsiDetail, Punkt(5), Punkt(23), Punkt(28))
        Daemmung_einfuegen(PsiDetail, Punkt(11), Punkt(10), Punkt(22))

        ' Zooming, activating the parent view and closing the form come last so that the finished
        ' detail is shown and the wizard disappears only after everything has been added.
        PsiDetail.ZoomAll()
        Application.OnMdiChildActivate(PsiDetail.ParentView)
        Me.Close()
    End Sub
#End Region

#Region "Detail_30_Setzen"
    ''' <summary>
    ''' Configures the form for detail 30: calculation-type options, seven material rows, their
    ''' default materials and thickness ranges, and the preview image.
    ''' </summary>
    Private Sub Detail_30_Setzen()
        ' Used both to enable the first seven selector and thickness rows and to bound the
        ' assignment loop, so these always cover the same rows.
        Dim Anzahl_Material As Integer
        ' Eleven slots, indices 0 to 10; index 0 stays unused because rows are numbered from 1.
        Dim Material(10) As IAECMaterial

        ' Setzen der Berechnungsart
        Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anzahl_Material = 7
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Materialdefinition im Vorschaubild
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        ' Rows 2 and 6 look up the same material name, so both start with the same material.
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        ' Material zuweisen
        For i As Integer = 1 To Anzahl_Material
            ' Each selector i gets Material(i); if a lookup found nothing, that Nothing is passed
            ' on as is.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next i

        ' Dicke Material 1 zuweisen
        Materialdicke_1_setzen(0.05, 0.03, 0.1)
        ' Dicke Material 2 zuweisen
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        ' Dicke Material 3 zuweisen
        Materialdicke_3_setzen(0.2, 0.14, 0.3, 2, 0.01)
        ' Dicke Material 4 zuweisen
        Materialdicke_4_setzen(0.01, 0.005, 0.03)
        ' Dicke Material 5 zuweisen
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        ' Dicke Material 6 zuweisen
        Materialdicke_6_setzen(0.05, 0.03, 0.1)
        ' Dicke Material 7 zuweisen
        Materialdicke_7_setzen(0.0, 0.0, 0.0)
        ' Anzeige des Vorschaubildes
        Vorlage_Vorschau(30)
    End Sub
#End Region

#Region "Geometrie - Vorschaubild"
    Private Sub Detail_30_Vorschau()
        ' The path is written with backslashes and then rewritten with the platform's directory
        ' separator, so the same code finds Bild_30.png under PlugIns\C1Assistent on any platform.
        PictureBox_Vorschau.Image = Bitmap.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_30.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
#End Region

#Region "Geometrie - Zuweisen Detail_30 - Abmessungen"
    ''' <summary>
    ''' Converts the thickness text boxes into the point coordinates and effective lengths used by a
    ''' build routine. The origin Punkt(24) is the inner corner; x grows to the right and y upwards,
    ''' so layers 1, 2 and 3 are stacked downwards. Any parse or conversion error is caught and
    ''' shown in a message box, leaving the arrays partly filled.
    ''' </summary>
    Private Sub Detail_30_Abmessungen()
        Try
            Dim Fenster_Fuerung As Double
            ' The extension length is three times the combined thickness of layers 4 and 5, but at
            ' least 1.0. Example: 0.01 + 0.3 = 0.31, times 3 gives 0.93, not above 1, so 1.0; with
            ' 0.01 + 0.4 it becomes 1.23.
            If (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
                Fenster_Fuerung = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
            Else
                Fenster_Fuerung = 1.0
            End If

            ' ReDim without Preserve creates new arrays, so no coordinates survive from a previous
            ' detail; indices 0 to 100 exist, and Punkt(100) is needed for the title label.
            ReDim Punkt(100)
            ReDim Wirkungslaenge(2)
            Dim Fensterabstand As Double = 0.07

            ' Column width is half of the combined thickness of layers 4 and 5 minus half the 0.07
            ' gap. Example: 0.31 / 2 - 0.035 = 0.12.
            Dim Stuetze_35P = (CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) / 2 - Fensterabstand / 2.0
            Dim Fensterhoehe_Stuetze_35P = 0.5

            '***********************Festlegen der Punktkoordinaten*********************************************
            '*******Polylinienbereich Daemmung Perimeter*******
            Punkt(1) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            Punkt(2) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            Punkt(3) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            Punkt(4) = New Vector2(-Fensterabstand - Stuetze_35P, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))

            ' Points 5, 6 and 8 lie one extension length below that row; with the example values y
            ' = -0.3 - 1.0 = -1.3.
            Punkt(5) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Fenster_Fuerung)
            Punkt(6) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Fenster_Fuerung)
            ' Points 7 and 9 use the fixed height 0.5 below layers 1 and 2 instead of layer 3 and
            ' the extension.
            Punkt(7) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - Fensterhoehe_Stuetze_35P)
            Punkt(8) = New Vector2(-Fensterabstand - Stuetze_35P, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Fenster_Fuerung)
            Punkt(9) = New Vector2(-Fensterabstand - Stuetze_35P, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - Fensterhoehe_Stuetze_35P)
            '*******Polylinienbereich Daemmung Perimeter*******
            '*******Polylinienbereich Stuetze_35P*******
            Punkt(10) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_6.Text), -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            ' These y values add thickness 6 to the underside of layers 1 and 2.
            Punkt(11) = New Vector2(-Fensterabstand - Stuetze_35P, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text))
            Punkt(12) = New Vector2(-Fensterabstand, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            Punkt(13) = New Vector2(-Fensterabstand, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text))
            Punkt(14) = New Vector2(0.0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            '****Ende Daemmung Kern Stuetze_35P******

            Punkt(15) = New Vector2(-Fensterabstand, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 1 / 100)

            '****Ende Weste_U_Wert Fensterabstand links
            Punkt(16) = New Vector2(0.0, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 1 / 100)
            '****Ende Weste_U_Wert Fensterabstand links
            '*******Polylinienbereich Stuetze_35P*******
            '*******Polylinienbereich Oeffnung AAW*******

            Punkt(17) = New Vector2(-Fensterabstand, Fenster_Fuerung)
            ' Points 17 and 18 sit at height +Fenster_Fuerung, above the origin.
            Punkt(18) = New Vector2(0.0, Fenster_Fuerung)



            '*******Polylinienbereich Oeffnung AAW*******
            '***********************Festlegen der Punktkoordinaten*********************************************

            Punkt(19) = New Vector2(-Fensterabstand - Stuetze_35P, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text) - 0.2)
            ' Points 20 and 21 lie 1 to the left of the column edge at x = -Fensterabstand -
            ' Stuetze_35P.
            Punkt(20) = New Vector2(-Fensterabstand - Stuetze_35P - 1, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_6.Text) - 0.2)


            '****************************Estrich Hohl*******************
            Punkt(21) = New Vector2(-Fensterabstand - Stuetze_35P - 1, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Fenster_Fuerung)
            ' Points 22, 23, 28 and 29 share one x, the column edge plus d5 + d4 + the extension
            ' length.
            Punkt(22) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + Fenster_Fuerung, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            Punkt(23) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + Fenster_Fuerung, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
            '****************************Estrich Hohl*******************
            Punkt(24) = New Vector2(0.0, 0.0)

            ' Points 25 to 27 form the 0.02-wide strip next to the origin, from y = 0 down to -d1.
            Punkt(25) = New Vector2(2 / 100, 0)
            Punkt(26) = New Vector2(0, -CSng(Dicke_Material_1.Text))
            Punkt(27) = New Vector2(2 / 100, -CSng(Dicke_Material_1.Text))

            '****************************Fenster abstand rechts*******************
            Punkt(28) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + Fenster_Fuerung, -CSng(Dicke_Material_1.Text))
            Punkt(29) = New Vector2(-Fensterabstand - Stuetze_35P + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + Fenster_Fuerung, 0.0)
            '****************************Fenster abstand rechts*******************
            '****************************Kein Fenster ist von 1.0bis Fensterbreite /2*******************
            Punkt(30) = New Vector2(0.0, Fenster_Fuerung / 2)
            Punkt(31) = New Vector2(-Fensterabstand, Fenster_Fuerung / 2)
            Punkt(32) = New Vector2(Fenster_Fuerung / 2, 0.0)
            Punkt(33) = New Vector2(Fenster_Fuerung / 2, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
            '****************************Kein Fenster ist von 1.0bis Fensterbreite /2*******************

            '****************************Abmessungen Waermedaemmung Estrich*****************
            ' Waermedaemmung von Fenster bis an ende Estrich Hohl
            Punkt(34) = New Vector2(Fenster_Fuerung / 2, Fenster_Fuerung / 2)
            Punkt(35) = New Vector2(Fenster_Fuerung / 2, -CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - Fenster_Fuerung / 2)
            ' Takes the coordinates of Punkt(8).
            Punkt(36) = Punkt(8)
            '****************************Abmessungen Waermedaemmung Estrich*****************

            '*****************************************Abmessungen fuer Bemassung****************************
            Punkt(37) = New Vector2(Punkt(22).x, Punkt(8).y)
            Punkt(38) = New Vector2(Punkt(11).x, Punkt(23).y)

            Punkt(39) = New Vector2(Punkt(11).x, Punkt(17).y)

            Punkt(40) = New Vector2(Punkt(8).x, Punkt(10).y)
            Punkt(41) = New Vector2(Punkt(8).x, Punkt(17).y)
            Punkt(42) = New Vector2(Punkt(8).x, Punkt(8).y)
            Punkt(43) = New Vector2(Punkt(22).x, Punkt(8).y)
            '*****************************************Abmessungen fuer Bemassung****************************

            Punkt(45) = New Vector2(Punkt(32).x, Punkt(30).y)
            Punkt(46) = New Vector2(Punkt(32).x, Punkt(35).y)
            ' Title position, 0.3 above Punkt(18).
            Punkt(100) = New Vector2(Punkt(18).x, Punkt(18).y + 0.3)


            '*****************Eingabe der Wirkungslaengen*******************
            Wirkungslaenge(1) = Fenster_Fuerung + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)
            Wirkungslaenge(2) = CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_4.Text) + Fenster_Fuerung
            '*****************Eingabe der Wirkungslaengen*******************

        Catch ex As Exception
            ' Shows the message and stack trace in one box; the routine then ends normally, so a
            ' following build step still runs.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub
#End Region

End Class
