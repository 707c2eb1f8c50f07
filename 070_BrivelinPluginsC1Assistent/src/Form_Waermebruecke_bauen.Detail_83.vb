' Builds thermal-bridge detail 83 as sixteen rectangular heat areas in a PsiTherm detail view. The
' geometry is a vertical build-up of three layers on the left, crossed by horizontal bands that
' run out to the right. Detail_83_Setzen prepares the form: six material selectors with default
' materials, thickness values for the three editable layers, and the preview. Detail_83_Bauen
' first calls Detail_83_Abmessungen, which reads the three thickness text boxes and refills the
' shared Punkt and Wirkungslaenge arrays. It then turns those points into heat areas, boundary
' conditions, a U-value section, a dimension, labels and insulation marks, and closes the form.
Option Explicit On
Option Strict On

Imports Torvolio.CyCore
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyGUI
Imports Torvolio.CyPlugIn
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
	Inherits System.Windows.Forms.Form
	'Randbedingung_Außen=1; Randbedingung_Innen=2									'für Randbedingungen

	'Steuerung der Wärmebrückenart

	' Detail 83

	Private Sub Detail_83_Setzen()
		Dim Anzahl_Material As Integer
		' Only slots 1 to 6 are filled; each lines up with Auswahl_Material of the same index.
		Dim Material(10) As IAECMaterial

		Berechungsart_Setzen(1, False, False, False, False, False, False)
		' Slots 1 to 3 are the three editable layers. Slots 4 to 6 get no thickness of their own,
		' and Detail_83_Bauen uses them for bands sized from the layer thicknesses, Temp and the
		' fixed sizes in Detail_83_Abmessungen.
		Anzahl_Material = 6

		Materialauswahl_aktivieren(Anzahl_Material)
		Materialdicke_aktivieren(Anzahl_Material)

		' Defaults are board, insulation and board for the three layers, then timber, insulation
		' and board for slots 4 to 6.
		Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
		Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
		Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
		Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
		Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
		Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
		For i = 1 To Anzahl_Material
			' Each selector starts on the default material of the same slot; the user may change
			' it before building.
			Auswahl_Material(i).InitMaterialSelector(Material(i))
		Next

		' Detail_83_Abmessungen reads only the text of Dicke_Material_1 to 3, so only these three
		' thickness calls affect the geometry.
		Materialdicke_1_setzen(0.0125, 0.005, 0.05)
		Materialdicke_2_setzen(0.12, 0.1, 0.3)

		Materialdicke_3_setzen(0.0125, 0.005, 0.05)
		' Layers 4 to 6 get all zeros; no geometry code reads their thickness fields.
		Materialdicke_4_setzen(0, 0, 0)
		Materialdicke_5_setzen(0, 0, 0)
		Materialdicke_6_setzen(0, 0, 0)
		Vorlage_Vorschau(83)
	End Sub

	Private Sub Detail_83_Vorschau()
		' The path is written with backslashes and then switched to the platform separator, so it
		' also resolves where the separator is '/'. Image.FromFile throws if the file is missing
		' and keeps the file open while the image lives.
		PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_83.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

	End Sub

	''' <summary>
	''' Computes every corner and label point for the current text box values; it must run before
	''' any polygon is built.
	''' </summary>
	Private Sub Detail_83_Abmessungen()

		Dim Temp As Double
		' Temp is both the half-height of the model and its extent to the right of x = 0: three
		' times the summed layer thicknesses, but at least 1.0. With the defaults, 0.0125 + 0.12 +
		' 0.0125 = 0.145, times 3 gives 0.435, so Temp = 1.0; with 0.05 + 0.3 + 0.05 = 0.4 it
		' becomes 1.2. CSng throws on text that is not a number in the current culture.
		If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
			Temp = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
		Else
			Temp = 1.0
		End If

		' ReDim without Preserve discards all points of any earlier build, so every index must be
		' set again below before it is used.
		ReDim Punkt(100)
		ReDim Wirkungslaenge(1)

		' Fixed sizes that the user cannot edit: 0.05 and 0.0125 stack upward from y = 0 on the
		' right. Each 0.08 band is one timber or insulation band, and 0.0125 is each thin board
		' strip.
		Dim Dicke_Lage_Aussen As Double = 0.05			' Dämmung Fassadendämmung
		Dim Dicke_Lage_Rahmen As Double = 0.08			' Zusätzlichen Rahmenholz
		Dim Dicke_Lage_Rahmen_Dach As Double = 0.08		' Zusätzlichen Rahmenholz
		Dim Dicke_Lage_Gips_Dach As Double = 0.0125		' Gipsplatte Decke


		' Frame: x = 0 is the right face of layer 1, and layers 1 to 3 reach left with thicknesses
		' d1, d2 and d3. The right part runs to x = Temp, and y runs from -Temp to +Temp. Each
		' group of four points is one rectangle, in the order Detail_83_Bauen adds it to a
		' polygon; this first one is layer 1 above y = 0.
		Punkt(1) = New Vector2(0.0, 0.0)
		Punkt(2) = New Vector2(0.0, 0.0 + Temp)
		Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text), Temp)
		Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text), 0.0)

		' Bottom band of layer 2 above y = 0, 0.08 high; with d1 = 0.0125 and d2 = 0.12 it spans x
		' from -0.1325 to -0.0125. Detail_83_Bauen fills it from slot 4.
		Punkt(5) = New Vector2(-CSng(Dicke_Material_1.Text), 0.0)
		Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), Dicke_Lage_Rahmen_Dach)
		Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Dicke_Lage_Rahmen_Dach)
		Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0.0)

		' The rest of layer 2, from y = 0.08 up to Temp, filled from slot 2.
		Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text), Dicke_Lage_Rahmen_Dach)
		Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text), Temp)
		Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Temp)
		Punkt(12) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Dicke_Lage_Rahmen_Dach)

		' Layer 3 over the full height; its left edge from Punkt(15) to Punkt(16) becomes the
		' outside boundary.
		Punkt(13) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Temp)
		Punkt(14) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Temp)
		Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Temp)
		Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -Temp)

		' Board strip 0.0125 thick just below y = 0, running from the layer 2/3 joint to the right
		' edge.
		Punkt(17) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Lage_Gips_Dach)
		Punkt(18) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach)
		Punkt(19) = New Vector2(+Temp, 0.0)
		Punkt(20) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0.0)

		' Right of x = 0 above y = 0: a 0.05 band, then a 0.0125 band from y = 0.05 to 0.0625,
		' whose top edge belongs to the upper inside boundary.
		Punkt(21) = New Vector2(0.0, 0.0)
		Punkt(22) = New Vector2(+Temp, 0.0)
		Punkt(23) = New Vector2(+Temp, 0 + Dicke_Lage_Aussen)
		Punkt(24) = New Vector2(0.0, 0 + Dicke_Lage_Aussen)

		Punkt(25) = New Vector2(0.0, 0 + Dicke_Lage_Aussen)
		Punkt(26) = New Vector2(+Temp, 0 + Dicke_Lage_Aussen)
		Punkt(27) = New Vector2(+Temp, 0 + Dicke_Lage_Aussen + Dicke_Lage_Gips_Dach)
		Punkt(28) = New Vector2(0.0, 0 + Dicke_Lage_Aussen + Dicke_Lage_Gips_Dach)

		' Vertical board strip 0.0125 wide at the layer 2/3 joint, from y = -0.0125 down to
		' -0.1725 (0.0125 + 2 × 0.08).
		Punkt(29) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(30) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Lage_Gips_Dach, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Lage_Gips_Dach, -Dicke_Lage_Gips_Dach)
		Punkt(32) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Lage_Gips_Dach)

		' Two 0.08 bands between that strip and x = 0: y from -0.0925 to -0.0125, then from
		' -0.1725 to -0.0925.
		Punkt(33) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Lage_Gips_Dach, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)
		Punkt(34) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)
		Punkt(35) = New Vector2(0.0, -Dicke_Lage_Gips_Dach)
		Punkt(36) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Lage_Gips_Dach, -Dicke_Lage_Gips_Dach)

		Punkt(37) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Lage_Gips_Dach, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(38) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(39) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)
		Punkt(40) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Lage_Gips_Dach, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)

		' The same two bands continue from x = 0 to Temp; Detail_83_Bauen fills the upper one from
		' slot 4 and the lower one from slot 5.
		Punkt(41) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)
		Punkt(42) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)
		Punkt(43) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach)
		Punkt(44) = New Vector2(0.0, -Dicke_Lage_Gips_Dach)

		Punkt(45) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(46) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(47) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)
		Punkt(48) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen)

		' Layer 2 below the bands: a 0.08 band from -0.1725 to -0.2525 (slot 4), then the rest
		' down to -Temp (slot 2).
		Punkt(49) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0 - Dicke_Lage_Rahmen_Dach)
		Punkt(50) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0 - Dicke_Lage_Rahmen_Dach)
		Punkt(51) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(52) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)

		Punkt(53) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Temp)
		Punkt(54) = New Vector2(-CSng(Dicke_Material_1.Text), -Temp)
		Punkt(55) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0 - Dicke_Lage_Rahmen_Dach)
		Punkt(56) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0 - Dicke_Lage_Rahmen_Dach)

		' Layer 1 from -Temp up to -0.1725; between there and y = 0 its width is covered by the
		' bands built from Punkt(33) to Punkt(40).
		Punkt(57) = New Vector2(-CSng(Dicke_Material_1.Text), -Temp)
		Punkt(58) = New Vector2(0.0, -Temp)
		Punkt(59) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(60) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)

		' Board band from y = -0.185 to -0.1725 on the right; its bottom edge and the x = 0 face
		' below it form the lower inside boundary.
		Punkt(61) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0 - Dicke_Lage_Gips_Dach)
		Punkt(62) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0 - Dicke_Lage_Gips_Dach)
		Punkt(63) = New Vector2(+Temp, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)
		Punkt(64) = New Vector2(0.0, -Dicke_Lage_Gips_Dach - Dicke_Lage_Rahmen * 2.0)

		' Must come after the rectangles, because these reuse their coordinates. Punkt(27).x is
		' Temp, so both labels sit 0.1 left of the right edge: at y = Temp - 0.2 and at y = -0.185
		' - 0.2 = -0.385.
		Punkt(90) = New Vector2(Punkt(27).x - 0.1, Punkt(2).y - 0.2)				' Beheizt
		Punkt(91) = New Vector2(Punkt(27).x - 0.1, Punkt(62).y - 0.2)			' Beheizt
		' Dimension ends, 0.05 left of the outside face, at y = +Temp and -Temp.
		Punkt(92) = New Vector2(Punkt(15).x - 0.05, Punkt(15).y)
		Punkt(93) = New Vector2(Punkt(16).x - 0.05, Punkt(16).y)
		' Section lines at ±Temp/2 from x = 0 to the outside face; only the lower pair is passed
		' to CreateUValueSection.
		Punkt(96) = New Vector2(0.0, 0.0 + Temp / 2.0)					' U-Wert oben
		Punkt(97) = New Vector2(Punkt(15).x, 0.0 + Temp / 2.0)			' U-Wert oben
		Punkt(98) = New Vector2(0.0, 0.0 - Temp / 2.0)					' U-Wert unten
		Punkt(99) = New Vector2(Punkt(16).x, 0.0 - Temp / 2.0)			' U-Wert unten
		' Title position, centred on x = 0, 0.3 above the top edge.
		Punkt(100) = New Vector2(0.0, Punkt(15).y + 0.3)				' Name Auswahl_83

		' Punkt(92) and Punkt(93) share x and lie 2·Temp apart, e.g. 2.0 for Temp = 1.0; this
		' value is handed to CreateUValueSection.
		Wirkungslaenge(1) = Punkt_Abstand(Punkt(92), Punkt(93))
	End Sub
	''' <summary>
	''' Reads the chosen calculation mode, rebuilds the geometry and creates all model elements in a
	''' new PsiTherm view; the form closes only if that view exists.
	''' </summary>
	Private Sub Detail_83_Bauen()

		Dim item As Integer
		Dim Berechnungsart As Integer

		item = Auswahl_Berechungsart.SelectedIndex
		' GetItemData returns the number stored with the selected entry, not its position; the
		' Select Case further down maps that number to a calculation type.
		Berechnungsart = Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, item)

		' Runs before the view is created, so a non-numeric thickness throws before anything is
		' added to the document.
		Detail_83_Abmessungen()
		Dim activeView As IView = CyCore.Application.ActiveView
		Dim aDetailView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(activeView, 20)
		' When no view is returned, nothing is built and the form stays open with its inputs.
		If Not aDetailView Is Nothing Then

			' heat area 1
			Dim aPolygonHeatArea1 As New Poly2()
			aPolygonHeatArea1.AddPoint(Punkt(1))
			aPolygonHeatArea1.AddPoint(Punkt(2))
			aPolygonHeatArea1.AddPoint(Punkt(3))
			aPolygonHeatArea1.AddPoint(Punkt(4))

			Dim UserMaterial1 As IAECMaterial
			UserMaterial1 = Auswahl_Material(1).AecMaterial
			' VeryFine meshing goes to every area from slots 1, 3 and 6 (the thin boards by
			' default); areas from slots 2, 4 and 5 use Fine.
			aDetailView.CreateHeatArea(aPolygonHeatArea1, UserMaterial1, False, eMeshDensity.VeryFine, False)

			' heat area 2
			Dim aPolygonHeatArea2 As New Poly2()
			aPolygonHeatArea2.AddPoint(Punkt(5))
			aPolygonHeatArea2.AddPoint(Punkt(6))
			aPolygonHeatArea2.AddPoint(Punkt(7))
			aPolygonHeatArea2.AddPoint(Punkt(8))

			Dim UserMaterial2 As IAECMaterial
			' Slot 4, not slot 2: the 0.08 band at the bottom of layer 2 takes the timber-slot
			' material, while the rest of layer 2 uses slot 2.
			UserMaterial2 = Auswahl_Material(4).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea2, UserMaterial2, False, eMeshDensity.Fine, False)

			' heat area 3
			Dim aPolygonHeatArea3 As New Poly2()
			aPolygonHeatArea3.AddPoint(Punkt(9))
			aPolygonHeatArea3.AddPoint(Punkt(10))
			aPolygonHeatArea3.AddPoint(Punkt(11))
			aPolygonHeatArea3.AddPoint(Punkt(12))

			Dim UserMaterial3 As IAECMaterial
			UserMaterial3 = Auswahl_Material(2).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea3, UserMaterial3, False, eMeshDensity.Fine, False)

			' heat area 4
			Dim aPolygonHeatArea4 As New Poly2()
			aPolygonHeatArea4.AddPoint(Punkt(13))
			aPolygonHeatArea4.AddPoint(Punkt(14))
			aPolygonHeatArea4.AddPoint(Punkt(15))
			aPolygonHeatArea4.AddPoint(Punkt(16))

			Dim UserMaterial4 As IAECMaterial
			UserMaterial4 = Auswahl_Material(3).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea4, UserMaterial4, False, eMeshDensity.VeryFine, False)

			' heat area 5
			Dim aPolygonHeatArea5 As New Poly2()
			aPolygonHeatArea5.AddPoint(Punkt(17))
			aPolygonHeatArea5.AddPoint(Punkt(18))
			aPolygonHeatArea5.AddPoint(Punkt(19))
			aPolygonHeatArea5.AddPoint(Punkt(20))

			Dim UserMaterial5 As IAECMaterial
			UserMaterial5 = Auswahl_Material(6).AecMaterial
			' Slot 6 supplies all five thin strips: this one, areas 7, 8, 15 and 16.
			aDetailView.CreateHeatArea(aPolygonHeatArea5, UserMaterial5, False, eMeshDensity.VeryFine, False)

			' heat area 6
			Dim aPolygonHeatArea6 As New Poly2()
			aPolygonHeatArea6.AddPoint(Punkt(21))
			aPolygonHeatArea6.AddPoint(Punkt(22))
			aPolygonHeatArea6.AddPoint(Punkt(23))
			aPolygonHeatArea6.AddPoint(Punkt(24))

			Dim UserMaterial6 As IAECMaterial
			UserMaterial6 = Auswahl_Material(5).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea6, UserMaterial6, False, eMeshDensity.Fine, False)

			' heat area 7
			Dim aPolygonHeatArea7 As New Poly2()
			aPolygonHeatArea7.AddPoint(Punkt(25))
			aPolygonHeatArea7.AddPoint(Punkt(26))
			aPolygonHeatArea7.AddPoint(Punkt(27))
			aPolygonHeatArea7.AddPoint(Punkt(28))

			Dim UserMaterial7 As IAECMaterial
			UserMaterial7 = Auswahl_Material(6).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea7, UserMaterial7, False, eMeshDensity.VeryFine, False)

			' heat area 8
			Dim aPolygonHeatArea8 As New Poly2()
			aPolygonHeatArea8.AddPoint(Punkt(29))
			aPolygonHeatArea8.AddPoint(Punkt(30))
			aPolygonHeatArea8.AddPoint(Punkt(31))
			aPolygonHeatArea8.AddPoint(Punkt(32))

			Dim UserMaterial8 As IAECMaterial
			UserMaterial8 = Auswahl_Material(6).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea8, UserMaterial8, False, eMeshDensity.VeryFine, False)

			' heat area 9
			Dim aPolygonHeatArea9 As New Poly2()
			aPolygonHeatArea9.AddPoint(Punkt(33))
			aPolygonHeatArea9.AddPoint(Punkt(34))
			aPolygonHeatArea9.AddPoint(Punkt(35))
			aPolygonHeatArea9.AddPoint(Punkt(36))

			Dim UserMaterial9 As IAECMaterial
			UserMaterial9 = Auswahl_Material(5).AecMaterial
			' Areas 9, 10 and 12 all use slot 5, and area 11 uses slot 4, so the band pattern
			' right of the strip follows those two slots, not the layer slots.
			aDetailView.CreateHeatArea(aPolygonHeatArea9, UserMaterial9, False, eMeshDensity.Fine, False)


			' heat area 10
			Dim aPolygonHeatArea10 As New Poly2()
			aPolygonHeatArea10.AddPoint(Punkt(37))
			aPolygonHeatArea10.AddPoint(Punkt(38))
			aPolygonHeatArea10.AddPoint(Punkt(39))
			aPolygonHeatArea10.AddPoint(Punkt(40))

			Dim UserMaterial10 As IAECMaterial
			UserMaterial10 = Auswahl_Material(5).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea10, UserMaterial10, False, eMeshDensity.Fine, False)

			' heat area 11
			Dim aPolygonHeatArea11 As New Poly2()
			aPolygonHeatArea11.AddPoint(Punkt(41))
			aPolygonHeatArea11.AddPoint(Punkt(42))
			aPolygonHeatArea11.AddPoint(Punkt(43))
			aPolygonHeatArea11.AddPoint(Punkt(44))

			Dim UserMaterial11 As IAECMaterial
			UserMaterial11 = Auswahl_Material(4).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea11, UserMaterial11, False, eMeshDensity.Fine, False)

			' heat area 12
			Dim aPolygonHeatArea12 As New Poly2()
			aPolygonHeatArea12.AddPoint(Punkt(45))
			aPolygonHeatArea12.AddPoint(Punkt(46))
			aPolygonHeatArea12.AddPoint(Punkt(47))
			aPolygonHeatArea12.AddPoint(Punkt(48))

			Dim UserMaterial12 As IAECMaterial
			UserMaterial12 = Auswahl_Material(5).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea12, UserMaterial12, False, eMeshDensity.Fine, False)

			' heat area 13
			Dim aPolygonHeatArea13 As New Poly2()
			aPolygonHeatArea13.AddPoint(Punkt(49))
			aPolygonHeatArea13.AddPoint(Punkt(50))
			aPolygonHeatArea13.AddPoint(Punkt(51))
			aPolygonHeatArea13.AddPoint(Punkt(52))

			Dim UserMaterial13 As IAECMaterial
			UserMaterial13 = Auswahl_Material(4).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea13, UserMaterial13, False, eMeshDensity.Fine, False)

			' heat area 14
			Dim aPolygonHeatArea14 As New Poly2()
			aPolygonHeatArea14.AddPoint(Punkt(53))
			aPolygonHeatArea14.AddPoint(Punkt(54))
			aPolygonHeatArea14.AddPoint(Punkt(55))
			aPolygonHeatArea14.AddPoint(Punkt(56))

			Dim UserMaterial14 As IAECMaterial
			UserMaterial14 = Auswahl_Material(2).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea14, UserMaterial14, False, eMeshDensity.Fine, False)

			' heat area 15
			Dim aPolygonHeatArea15 As New Poly2()
			aPolygonHeatArea15.AddPoint(Punkt(57))
			aPolygonHeatArea15.AddPoint(Punkt(58))
			aPolygonHeatArea15.AddPoint(Punkt(59))
			aPolygonHeatArea15.AddPoint(Punkt(60))

			Dim UserMaterial15 As IAECMaterial
			UserMaterial15 = Auswahl_Material(6).AecMaterial
			' Layer 1 below the bands takes slot 6 here, while above y = 0 it uses slot 1.
			aDetailView.CreateHeatArea(aPolygonHeatArea15, UserMaterial15, False, eMeshDensity.VeryFine, False)

			' heat area 16
			Dim aPolygonHeatArea16 As New Poly2()
			aPolygonHeatArea16.AddPoint(Punkt(61))
			aPolygonHeatArea16.AddPoint(Punkt(62))
			aPolygonHeatArea16.AddPoint(Punkt(63))
			aPolygonHeatArea16.AddPoint(Punkt(64))

			Dim UserMaterial16 As IAECMaterial
			UserMaterial16 = Auswahl_Material(6).AecMaterial
			aDetailView.CreateHeatArea(aPolygonHeatArea16, UserMaterial16, False, eMeshDensity.VeryFine, False)

			' Rbedingung1 erstellen
			Dim RbPoly1 As New Poly2()
			' Outside boundary along the full left face of layer 3, from +Temp down to -Temp.
			RbPoly1.AddPoint(Punkt(15))
			RbPoly1.AddPoint(Punkt(16))
			aDetailView.CreateHeatBoundary(BoundaryType.outside, RbPoly1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

			' Rbedingung2 erstellen
			Dim RbPoly2 As New Poly2()
			' Upper inside boundary: down the x = 0 face from Temp to 0.0625, then right along the
			' top of the 0.0125 band to Temp.
			RbPoly2.AddPoint(Punkt(2))
			RbPoly2.AddPoint(Punkt(28))
			RbPoly2.AddPoint(Punkt(27))
			aDetailView.CreateHeatBoundary(BoundaryType.inside, RbPoly2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

			' Rbedingung3 erstellen
			Dim RbPoly3 As New Poly2()
			' Lower inside boundary: leftward along the bottom of the lowest right-hand band, then
			' down the x = 0 face to -Temp; it reuses the RB_Innen_2 settings of the upper one.
			RbPoly3.AddPoint(Punkt(62))
			RbPoly3.AddPoint(Punkt(61))
			RbPoly3.AddPoint(Punkt(58))
			aDetailView.CreateHeatBoundary(BoundaryType.inside, RbPoly3, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

			' U - Wert erstellen
			aDetailView.CreateUValueSection(Punkt(98), Punkt(99), "U1", Wirkungslaenge(1), 1.0)

			' Berechnungsmodus setzen
			Select Case Berechnungsart
				' Values 0 and 1 both select a U-value run and 2 a psi-value run; any other value
				' leaves CalculationType as the new view has it.
				Case 0, 1
					aDetailView.CalculationType = eCalculationType.UValue
				Case 2
					aDetailView.CalculationType = eCalculationType.PsiValue
			End Select

			' eine Bemaßung 'AAW' einfügen
			Masskette_einfuegen(aDetailView, Punkt(93), Punkt(92), -0.2, "AAW")

			' Text einfügen
			Text_einfuegen(aDetailView, Punkt(90), My.Resources.Text_Beheizt)
			' Each of the two separate inside regions gets the same heated label.
			Text_einfuegen(aDetailView, Punkt(91), My.Resources.Text_Beheizt)
			Text_einfuegen(aDetailView, Punkt(100), My.Resources.Name_Auswahl_83, CyGUI.Drawing.HAlignment.Center)

			' eine Dämmung einfügen
			Daemmung_einfuegen(aDetailView, Punkt(9), Punkt(10), Punkt(12), Punkt(11))
			' These calls mark each area filled from slot 2 or 5 (areas 3, 6, 9, 10, 12 and 14).
			' The corners are passed in a different order than in the polygons, e.g. 9, 10, 12,
			' 11.
			Daemmung_einfuegen(aDetailView, Punkt(21), Punkt(22), Punkt(24), Punkt(23))
			Daemmung_einfuegen(aDetailView, Punkt(33), Punkt(34), Punkt(36), Punkt(35))
			Daemmung_einfuegen(aDetailView, Punkt(37), Punkt(38), Punkt(40), Punkt(39))
			Daemmung_einfuegen(aDetailView, Punkt(45), Punkt(46), Punkt(48), Punkt(47))
			Daemmung_einfuegen(aDetailView, Punkt(54), Punkt(55), Punkt(53), Punkt(56))

			' view auf ganzen Detail-Inhalt zoomen
			aDetailView.ZoomAll()

			'dieser Befehl sorgt dafür, dass der Menüpunkt 'Bauteil bearbeiten' im
			'Kontextmenü aufscheint
			CyCore.Application.OnMdiChildActivate(aDetailView.ParentView)
			' Reached only after the view was built, so the form closes once the detail exists.
			Me.Close()
		End If
	End Sub

End Class
