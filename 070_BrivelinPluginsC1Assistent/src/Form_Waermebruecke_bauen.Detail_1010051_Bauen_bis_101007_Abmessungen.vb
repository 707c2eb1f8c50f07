' Builds a two-dimensional thermal-bridge detail from the thicknesses and materials entered on the
' form. Detail_101007_Setzen prepares the material selectors, thickness fields and preview image.
' Detail_101007_Abmessungen turns the entered thicknesses into the shared Punkt corner table and
' the two Wirkungslaenge values. Detail_1010051_Bauen reads those arrays by fixed index to create
' heat areas, boundary lines, U-value sections, dimension chains, texts and flags in a new
' PsiTherm view. The index numbers therefore tie the geometry step to the building step: an index
' moved in one place must be moved in the other.
Option Strict Off
Option Explicit On

Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility



Partial Public Class Form_Waermebruecke_bauen
	Inherits System.Windows.Forms.Form



	''' <summary>
	''' Reads the calculation type, fills the point table, then adds elements in a fixed order:
	''' areas, boundaries, U-value sections, calculation type, dimension chains, texts and flags.
	''' All of this runs inside one Try, so elements created before a failure are not removed here,
	''' and only the exception message is shown.
	''' </summary>
	Private Sub Detail_1010051_Bauen()
		Try
			Dim Berechnungsart As Integer
			' Berechnungsart is the item data of the selected entry, not its index. Values 0 and 1 use
			' plain heat flow and get dimension chains, and 2 uses the VDI variant. Any other
			' value leaves CalculationType as created.
			Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

			' Must run before anything below reads Punkt or Wirkungslaenge, since every outline,
			' line and label position comes from those arrays by index.
			Detail_1010051_Abmessungen()

			Dim aView As IView = Application.ActiveView
			Dim aAbstand As Double = 20
			Dim newdetail As IPsiDetailElement

			newdetail = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(aView, aAbstand)

			' A Nothing result ends the method without a message and without closing the form.
			If newdetail Is Nothing Then Exit Sub

			' Only the selector index decides which material an area gets, not the variable name.
			' Selector 2 feeds three variables, so those areas share one material. Selector 0 is
			' read only for the Beton area further down.
			Dim Material_Bimsbeton As IAECMaterial = Auswahl_Material(1).AecMaterial
			Dim Material_Gipskarton As IAECMaterial = Auswahl_Material(2).AecMaterial
			Dim Material_Putz As IAECMaterial = Auswahl_Material(2).AecMaterial
			Dim Material_Mauerwerk_aussen As IAECMaterial = Auswahl_Material(2).AecMaterial
			Dim Material_EPS_Daemmung As IAECMaterial = Auswahl_Material(3).AecMaterial
			Dim Material_Ziegel_21 As IAECMaterial = Auswahl_Material(4).AecMaterial
			Dim Material_Ziegel_25 As IAECMaterial = Auswahl_Material(5).AecMaterial
			Dim Material_ETICS_Putz As IAECMaterial = Auswahl_Material(6).AecMaterial
			Dim Material_Mauerwerk_Ziegel As IAECMaterial = Auswahl_Material(7).AecMaterial
			Dim Material_PUR_Hartschaumplatten As IAECMaterial = Auswahl_Material(8).AecMaterial

			' Each area outline is four corners added in order around a rectangle. In the point
			' table of Detail_101007_Abmessungen, 5, 6, 9, 3 runs (0.02, 0), (0.02, -Einschub1),
			' (Temp, -Einschub1), (Temp, 0).
			Dim Bimsbeton As New Geo2D.Poly2
			Bimsbeton.AddPoint(Punkt(5))
			Bimsbeton.AddPoint(Punkt(6))
			Bimsbeton.AddPoint(Punkt(9))
			Bimsbeton.AddPoint(Punkt(3))
			newdetail.CreateHeatArea(Bimsbeton, Material_Bimsbeton)

			Dim Estrich As New Geo2D.Poly2
			Estrich.AddPoint(Punkt(1))
			Estrich.AddPoint(Punkt(2))
			Estrich.AddPoint(Punkt(8))
			Estrich.AddPoint(Punkt(5))
			newdetail.CreateHeatArea(Estrich, Material_Gipskarton, False, eMeshDensity.eMeshDensity_Normal)
			' Daemmung_einfuegen gets the detail and three corner points of the area created just
			' before it.
			Daemmung_einfuegen(newdetail, Punkt(1), Punkt(2), Punkt(5))

			Dim Decke_YTONG As New Geo2D.Poly2
			Decke_YTONG.AddPoint(Punkt(6))
			Decke_YTONG.AddPoint(Punkt(8))
			Decke_YTONG.AddPoint(Punkt(4))
			Decke_YTONG.AddPoint(Punkt(9))
			newdetail.CreateHeatArea(Decke_YTONG, Material_Putz)
			Daemmung_einfuegen(newdetail, Punkt(8), Punkt(4), Punkt(10))
			Daemmung_einfuegen(newdetail, Punkt(7), Punkt(10), Punkt(9))

			Dim Putz_aussen_EPE As New Geo2D.Poly2
			Putz_aussen_EPE.AddPoint(Punkt(20))
			Putz_aussen_EPE.AddPoint(Punkt(21))
			Putz_aussen_EPE.AddPoint(Punkt(22))
			Putz_aussen_EPE.AddPoint(Punkt(23))
			newdetail.CreateHeatArea(Putz_aussen_EPE, Material_Ziegel_21, False, eMeshDensity.eMeshDensity_Normal)

			Dim EPS_Daemmung_aussen As New Geo2D.Poly2
			EPS_Daemmung_aussen.AddPoint(Punkt(30))
			EPS_Daemmung_aussen.AddPoint(Punkt(31))
			EPS_Daemmung_aussen.AddPoint(Punkt(32))
			EPS_Daemmung_aussen.AddPoint(Punkt(33))
			newdetail.CreateHeatArea(EPS_Daemmung_aussen, Material_Ziegel_25, False, eMeshDensity.eMeshDensity_Fine)

			Dim Ziegel_21_Wand As New Geo2D.Poly2
			Ziegel_21_Wand.AddPoint(Punkt(40))
			Ziegel_21_Wand.AddPoint(Punkt(41))
			Ziegel_21_Wand.AddPoint(Punkt(42))
			Ziegel_21_Wand.AddPoint(Punkt(43))
			newdetail.CreateHeatArea(Ziegel_21_Wand, Material_ETICS_Putz, False, eMeshDensity.eMeshDensity_Normal)

			Dim Ziegel_25_Wand As New Geo2D.Poly2
			Ziegel_25_Wand.AddPoint(Punkt(100))
			Ziegel_25_Wand.AddPoint(Punkt(101))
			Ziegel_25_Wand.AddPoint(Punkt(102))
			Ziegel_25_Wand.AddPoint(Punkt(103))
			newdetail.CreateHeatArea(Ziegel_25_Wand, Material_EPS_Daemmung, False, eMeshDensity.eMeshDensity_Fine)

			Dim Ziegel_21_Daemmung As New Geo2D.Poly2
			Ziegel_21_Daemmung.AddPoint(Punkt(140))
			Ziegel_21_Daemmung.AddPoint(Punkt(141))
			Ziegel_21_Daemmung.AddPoint(Punkt(142))
			Ziegel_21_Daemmung.AddPoint(Punkt(143))
			newdetail.CreateHeatArea(Ziegel_21_Daemmung, Material_ETICS_Putz, False, eMeshDensity.eMeshDensity_Normal)

			Dim Ziegel_25_Daemmung As New Geo2D.Poly2
			Ziegel_25_Daemmung.AddPoint(Punkt(130))
			Ziegel_25_Daemmung.AddPoint(Punkt(131))
			Ziegel_25_Daemmung.AddPoint(Punkt(132))
			Ziegel_25_Daemmung.AddPoint(Punkt(133))
			newdetail.CreateHeatArea(Ziegel_25_Daemmung, Material_Ziegel_25)

			Dim Output_Putz_innen As New Geo2D.Poly2
			Output_Putz_innen.AddPoint(Punkt(120))
			Output_Putz_innen.AddPoint(Punkt(121))
			Output_Putz_innen.AddPoint(Punkt(122))
			Output_Putz_innen.AddPoint(Punkt(123))
			newdetail.CreateHeatArea(Output_Putz_innen, Material_Mauerwerk_aussen, False, eMeshDensity.eMeshDensity_Normal)
			Daemmung_einfuegen(newdetail, Punkt(120), Punkt(123), Punkt(121))

			Dim Stahlbetonstuetze As New Geo2D.Poly2
			Stahlbetonstuetze.AddPoint(Punkt(110))
			Stahlbetonstuetze.AddPoint(Punkt(111))
			Stahlbetonstuetze.AddPoint(Punkt(112))
			Stahlbetonstuetze.AddPoint(Punkt(113))
			newdetail.CreateHeatArea(Stahlbetonstuetze, Material_PUR_Hartschaumplatten, False, eMeshDensity.eMeshDensity_Normal)

			Dim ETICS_Putz_innen As New Geo2D.Poly2
			ETICS_Putz_innen.AddPoint(Punkt(60))
			ETICS_Putz_innen.AddPoint(Punkt(61))
			ETICS_Putz_innen.AddPoint(Punkt(62))
			ETICS_Putz_innen.AddPoint(Punkt(63))
			newdetail.CreateHeatArea(ETICS_Putz_innen, Material_Ziegel_21, False, eMeshDensity.eMeshDensity_Normal)

			Dim Ziegel_21_Putz As New Geo2D.Poly2
			Ziegel_21_Putz.AddPoint(Punkt(70))
			Ziegel_21_Putz.AddPoint(Punkt(71))
			Ziegel_21_Putz.AddPoint(Punkt(72))
			Ziegel_21_Putz.AddPoint(Punkt(73))
			newdetail.CreateHeatArea(Ziegel_21_Putz, Material_Mauerwerk_Ziegel, False, eMeshDensity.eMeshDensity_Fine)

			Dim Deckenputz As New Geo2D.Poly2
			Deckenputz.AddPoint(Punkt(80))
			Deckenputz.AddPoint(Punkt(81))
			Deckenputz.AddPoint(Punkt(82))
			Deckenputz.AddPoint(Punkt(83))
			newdetail.CreateHeatArea(Deckenputz, Material_ETICS_Putz, False, eMeshDensity.eMeshDensity_Normal)

			Dim Beton As New Geo2D.Poly2
			Beton.AddPoint(Punkt(150))
			Beton.AddPoint(Punkt(151))
			Beton.AddPoint(Punkt(152))
			Beton.AddPoint(Punkt(153))
			Dim auto_material As IAECMaterial = Auswahl_Material(0).AecMaterial
			' This is the only area that passes True as the third argument. Its material comes
			' from selector 0, which lies outside the 1-to-Anz loop in Detail_101007_Setzen.
			newdetail.CreateHeatArea(Beton, auto_material, True, eMeshDensity.eMeshDensity_Fine)

			' Boundaries are open two-point lines. With the default thicknesses this one runs from
			' (-0.3, -1.3) to (-0.285, 1), along the outer faces of the lower and upper walls.
			Dim LE_aussen As New Geo2D.Poly2
			LE_aussen.AddPoint(Punkt(82))
			LE_aussen.AddPoint(Punkt(42))
			newdetail.CreateHeatBoundary(BoundaryType.outside, LE_aussen, RB_Aussen_1_Farbe, RB_Aussen_1_Text,
										 RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

			' The heated side is two segments meeting at the origin Punkt(1), both using parameter
			' set 2. The segment from 23 to 1 runs down the wall face at x = 0, and the one from 1
			' to 3 runs along y = 0 out to Temp.
			Dim LE_beheizt1 As New Geo2D.Poly2
			LE_beheizt1.AddPoint(Punkt(23))
			LE_beheizt1.AddPoint(Punkt(1))
			newdetail.CreateHeatBoundary(BoundaryType.inside, LE_beheizt1, RB_Innen_2_Farbe, RB_Innen_2_Text,
										 RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

			Dim LE_beheizt2 As New Geo2D.Poly2
			LE_beheizt2.AddPoint(Punkt(1))
			LE_beheizt2.AddPoint(Punkt(3))
			newdetail.CreateHeatBoundary(BoundaryType.inside, LE_beheizt2, RB_Innen_2_Farbe, RB_Innen_2_Text,
										 RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

			' The unheated side also meets at one point, Punkt(60), but uses two parameter sets:
			' set 3 for the horizontal segment from 103 and set 2 for the vertical segment down to
			' 63.
			Dim LE_unbeheizt1 As New Geo2D.Poly2
			LE_unbeheizt1.AddPoint(Punkt(103))
			LE_unbeheizt1.AddPoint(Punkt(60))
			newdetail.CreateHeatBoundary(BoundaryType.eBoundaryTypeUnbeheizt, LE_unbeheizt1, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text,
										 RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

			Dim LE_unbeheizt2 As New Geo2D.Poly2
			LE_unbeheizt2.AddPoint(Punkt(60))
			LE_unbeheizt2.AddPoint(Punkt(63))
			newdetail.CreateHeatBoundary(BoundaryType.eBoundaryTypeUnbeheizt, LE_unbeheizt2, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text,
										 RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)




			' Each section crosses one wall at mid-height and carries a label and a length from
			' Wirkungslaenge. With the default thicknesses, U1 runs from (0, 0.5) to (-0.3, 0.5)
			' with length 1.1. The last argument, 1.0 or 0.6, is passed as given.
			Dim UWert_Ziegel_beheizt1 As Vector2 = Punkt(200)        'Temp
			Dim UWert_Ziegel_beheizt2 As Vector2 = Punkt(201)       'Temp
			newdetail.CreateUValueSection(UWert_Ziegel_beheizt1, UWert_Ziegel_beheizt2, "U1", Wirkungslaenge(1), 1.0)
			Dim UWert_Ziegel_unbeheizt1 As Vector2 = Punkt(202)       'Ts
			Dim UWert_Ziegel_unbeheizt2 As Vector2 = Punkt(203)       'Ts
			newdetail.CreateUValueSection(UWert_Ziegel_unbeheizt1, UWert_Ziegel_unbeheizt2, "U2", Wirkungslaenge(2), 0.6)

			Select Case Berechnungsart
				Case Is = 0, Is = 1 'Wärmestrom
					newdetail.CalculationType = eCalculationType.eTypeHeatFlow

				Case Is = 2 '2D
					newdetail.CalculationType = eCalculationType.eTypeHeatFlowVDI
			End Select

			' Dimension chains are added only for types 0 and 1, with offset -0.3. Both lie on the
			' outermost face x = Punkt(51).x: AAW spans the upper wall and AG the lower part.
			If Berechnungsart = 0 Or Berechnungsart = 1 Then

				Masskette_einfuegen(newdetail, Punkt(220), Punkt(221), -0.3, "AAW")
				Masskette_einfuegen(newdetail, Punkt(222), Punkt(223), -0.3, "AG")

			End If

			Text_einfuegen(newdetail, Punkt(210), My.Resources.Text_Beheizt, HAlignment.eHALeft)
			Text_einfuegen(newdetail, Punkt(211), My.Resources.Text_Unbeheizt, HAlignment.eHALeft)
			Text_einfuegen(newdetail, Punkt(212), My.Resources.Name_Auswahl_101_005_unbeheizt, HAlignment.eHALeft)

			' Each flag joins an anchor inside one layer to a label point outside the drawing.
			' Flags 1 to 3 mark the horizontal layers and pass "SN"; flags 4 to 7 mark the wall
			' layers and pass "WO".
			If Beschriftung Then
				Fahne_einfuegen(newdetail, Punkt(240), Punkt(241), "1", "SN")
				Fahne_einfuegen(newdetail, Punkt(242), Punkt(243), "2", "SN")
				Fahne_einfuegen(newdetail, Punkt(244), Punkt(245), "3", "SN")

				Fahne_einfuegen(newdetail, Punkt(246), Punkt(247), "4", "WO")
				Fahne_einfuegen(newdetail, Punkt(248), Punkt(249), "5", "WO")
				Fahne_einfuegen(newdetail, Punkt(250), Punkt(251), "6", "WO")
				Fahne_einfuegen(newdetail, Punkt(252), Punkt(253), "7", "WO")

			End If

			' The form closes only after every step above has finished without an exception.
			newdetail.ZoomAll()
			Application.OnMdiChildActivate(newdetail.ParentView)
			Me.Close()
		Catch Exp As Exception
			' Only the message is shown; the form stays open so the input can be changed and the
			' build retried.
			MsgBox(Exp.Message)
		End Try

	End Sub

	''' <summary>
	''' Prepares the form for this detail. It sets the calculation-type options, enables nine
	''' material and thickness inputs, loads each selector with a database material, sets three
	''' values per thickness field, and shows the preview.
	''' </summary>
	Private Sub Detail_101007_Setzen()


		Dim Anz As Integer
		' Declared with indices 0 to 10, but only 1 to 9 are filled and read, matching Anz.
		Dim Material(10) As IAECMaterial


		Berechungsart_Setzen(2, 0, 0, 0, 1, 0, 0)


		Anz = 9
		Materialauswahl_aktivieren(Anz)
		Materialdicke_aktivieren(Anz)

		' Material_Putz and Material_Mauerwerk_YTONG_WM are each looked up twice, so selectors 4
		' and 7, and selectors 5 and 8, start with the same material.
		Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
		Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
		Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)
		Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
		Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
		Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
		Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
		Material(8) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
		Material(9) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)

		Dim i As Integer
		' Starts at 1, so selector 0 is not set here.
		For i = 1 To Anz
			Auswahl_Material(i).InitMaterialSelector(Material(i))
		Next i

		Materialdicke_1_setzen(0.05, 0.03, 0.15)
		Materialdicke_2_setzen(0.05, 0.03, 0.2)
		Materialdicke_3_setzen(0.2, 0.1, 0.3)
		Materialdicke_4_setzen(0.01, 0.002, 0.05)
		Materialdicke_5_setzen(0.175, 0.1, 0.6)
		Materialdicke_6_setzen(0.1, 0.05, 0.3)
		Materialdicke_7_setzen(0.015, 0.002, 0.05)
		Materialdicke_8_setzen(0.3, 0.24, 0.6)
		' Field 9 gets zeros throughout; Detail_101007_Abmessungen reads only thickness fields 1
		' to 8.
		Materialdicke_9_setzen(0, 0, 0)

		Vorlage_Vorschau(101007)

	End Sub

	Private Sub Detail_101007_Vorschau()

		' The path is written with backslashes and then converted to the platform separator, so
		' the same text also works where the separator is '/'. Image.FromFile throws if the file
		' is absent, and this method does not catch it.
		PictureBox_Vorschau.Image = Global.System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_101007-beheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

	End Sub

	''' <summary>
	''' Origin Punkt(1) is the corner where the two heated boundary lines meet. The x axis grows
	''' toward Temp, the upper wall layers lie at negative x, and the horizontal layers Einschub1,
	''' Einschub2 and Daemmung_2cm stack downward at negative y. Corners shared by neighbouring
	''' areas are assigned from the earlier point so their edges coincide.
	''' </summary>
	Private Sub Detail_101007_Abmessungen()

		' CSng parses by the current culture and throws InvalidCastException on non-numeric text.
		' The value is then widened to Double with single precision, so 0.175 becomes about
		' 0.17499999701976776.
		Dim Einschub1 As Double = CSng(Dicke_Material_1.Text)
		Dim Einschub2 As Double = CSng(Dicke_Material_2.Text)
		Dim Daemmung_2cm As Double = CSng(Dicke_Material_3.Text)
		Dim Ziegel_1cm As Double = CSng(Dicke_Material_4.Text)
		Dim Ziegel_7cm As Double = CSng(Dicke_Material_5.Text)
		Dim Ziegel_5cm As Double = CSng(Dicke_Material_6.Text)
		Dim Putz As Double = CSng(Dicke_Material_7.Text)
		Dim Beton_30cm As Double = CSng(Dicke_Material_8.Text)

		' These widths are fixed in code and cannot be changed on the form; they position points
		' 101 to 133.
		Dim Beton_7cm As Double = 0.07
		Dim Einschub3 As Double = 0.03
		Dim Beton_7cm2 As Double = 0.07
		Dim Temp As Double
		' Temp is three times the upper wall thickness, but at least 1. With the defaults 0.01 +
		' 0.175 + 0.1 + 0.015 = 0.3, times 3 gives 0.9, so Temp = 1. With Ziegel_7cm at its 0.6
		' limit the sum is 0.725 and Temp = 2.175. Temp sets the wall heights and how far the
		' horizontal layers reach.
		If (Ziegel_1cm + Ziegel_7cm + Ziegel_5cm + Putz) * 3 > 1 Then
			Temp = (Ziegel_1cm + Ziegel_7cm + Ziegel_5cm + Putz) * 3
		Else
			Temp = 1
		End If

		' ReDim without Preserve drops all earlier points. Only the indices assigned below get
		' values.
		ReDim Punkt(300)
		ReDim Wirkungslaenge(2)

		' Points 1 to 10 are the corners of the two top horizontal layers, from x = 0 or 0.02 to
		' Temp. With the defaults Punkt(2) = (0, -0.1) and Punkt(4) = (1, -0.1); points 7 and 10
		' split Einschub2 in half.
		Punkt(1) = New Vector2(0, 0)
		Punkt(2) = New Vector2(0, 0 - Einschub1 - Einschub2)
		Punkt(3) = New Vector2(Temp, 0)
		Punkt(4) = New Vector2(Temp, 0 - Einschub1 - Einschub2)
		Punkt(5) = New Vector2(0.02, 0)
		Punkt(6) = New Vector2(0.02, 0 - Einschub1)
		Punkt(7) = New Vector2(0.02, 0 - Einschub1 - Einschub2 / 2)
		Punkt(8) = New Vector2(0.02, 0 - Einschub1 - Einschub2)
		Punkt(9) = New Vector2(Temp, 0 - Einschub1)
		Punkt(10) = New Vector2(Temp, 0 - Einschub1 - Einschub2 / 2)
		' Points 20 to 53 build the upper wall outward from x = 0 in steps of Ziegel_1cm,
		' Ziegel_7cm, Ziegel_5cm and Putz. Each step spans y = -(Einschub1 + Einschub2) up to Temp
		' and reuses the previous step's outer corners. With the defaults the outer face lies at x
		' = -0.3.
		Punkt(20) = Punkt(2)
		Punkt(21) = New Vector2(0 - Ziegel_1cm, 0 - Einschub1 - Einschub2)
		Punkt(22) = New Vector2(0 - Ziegel_1cm, Temp)
		Punkt(23) = New Vector2(0, Temp)
		Punkt(30) = Punkt(21)
		Punkt(31) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm, 0 - Einschub1 - Einschub2)
		Punkt(32) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm, Temp)
		Punkt(33) = Punkt(22)
		Punkt(40) = Punkt(31)
		Punkt(41) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm, 0 - Einschub1 - Einschub2)
		Punkt(42) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm, Temp)
		Punkt(43) = Punkt(32)
		Punkt(50) = Punkt(41)
		Punkt(51) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2)
		Punkt(52) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, Temp)
		Punkt(53) = Punkt(42)
		' The x term reduces to Beton_30cm - Ziegel_7cm - Ziegel_5cm, which is 0.3 - 0.175 - 0.1 =
		' 0.025 with the defaults. The lower wall starts below Daemmung_2cm at y = -0.3 and
		' reaches down by Temp to y = -1.3.
		Punkt(60) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm + Ziegel_1cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(61) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(62) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp)
		Punkt(63) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm + Ziegel_1cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp)
		' Lower wall layers with the defaults: 80 to 83 span x -0.3 to -0.285, 70 to 73 span
		' -0.285 to 0.015, and 60 to 63 span 0.015 to 0.025.
		Punkt(70) = Punkt(61)
		Punkt(71) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(72) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp)
		Punkt(73) = Punkt(62)
		Punkt(80) = Punkt(71)
		Punkt(81) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(82) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp)
		Punkt(83) = Punkt(72)
		' Points 100 to 103 span x from -0.055 (Beton_30cm - Beton_7cm2 - 0.285 with the defaults)
		' to Temp, between y -0.1 and -0.3.
		Punkt(100) = Punkt(4)
		Punkt(101) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm - Beton_7cm2, 0 - Einschub1 - Einschub2)
		Punkt(102) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm - Beton_7cm2, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(103) = New Vector2(Temp, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		' Between the horizontal layers and the lower wall, blocks 140, 130, 120 and 110 continue
		' leftward from 101. With the defaults they span x -0.3 to -0.285, -0.285 to -0.215,
		' -0.215 to -0.185 and -0.185 to -0.055, so the band y -0.1 to -0.3 is covered from x =
		' -0.3 to Temp.
		Punkt(110) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm + Einschub3, 0 - Einschub1 - Einschub2)
		Punkt(111) = Punkt(101)
		Punkt(112) = Punkt(102)
		Punkt(113) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm + Einschub3, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(120) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm, 0 - Einschub1 - Einschub2)
		Punkt(121) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm + Einschub3, 0 - Einschub1 - Einschub2)
		Punkt(122) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm + Einschub3, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(123) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(130) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm, 0 - Einschub1 - Einschub2)
		Punkt(131) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm, 0 - Einschub1 - Einschub2)
		Punkt(132) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm + Beton_7cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(133) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(140) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2)
		Punkt(141) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm, 0 - Einschub1 - Einschub2)
		Punkt(142) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		Punkt(143) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm)
		' A block 1 wide outside the outer face: with the defaults x runs from -1.3 to -0.3 and y
		' from -1.3 to -0.1.
		Punkt(150) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2)
		Punkt(151) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp)
		Punkt(152) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz - 1, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp)
		Punkt(153) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz - 1, 0 - Einschub1 - Einschub2)

		' These are U-section endpoints at mid-height of each wall, running from its inner face to
		' the outer face x = Punkt(51).x. With the defaults the lower section lies at y = -0.8.
		Punkt(200) = New Vector2(0, Temp / 2)
		Punkt(201) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, Temp / 2)
		Punkt(202) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm + Ziegel_1cm, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp / 2)
		Punkt(203) = New Vector2(0 - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp / 2)

		' Label positions: with the defaults (0.5, 0.5) for the heated side and (0.5, -0.8) for
		' the unheated side.
		Punkt(210) = New Vector2(Temp / 2, Temp / 2)
		Punkt(211) = New Vector2(Temp / 2, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp / 2)

		' Centred in x between the wall's outer layer edge and Temp, 0.3 above the wall top. With
		' the defaults this is (0.3575, 1.3).
		Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)

		' Chain ends on the outermost face. 220 to 221 spans y -0.1 to Temp, and 222 to 223 spans
		' the lower wall bottom up to -0.1.
		Punkt(220) = New Vector2(Punkt(51).x, Punkt(41).y)
		Punkt(221) = New Vector2(Punkt(51).x, Punkt(42).y)
		Punkt(222) = New Vector2(Punkt(51).x, Punkt(82).y)
		Punkt(223) = New Vector2(Punkt(51).x, Punkt(140).y)

		' Each horizontal-layer flag anchors at the middle of its layer's depth and ends 0.2 above
		' y = 0. The x values are staggered by 0.08 so the leader lines do not overlap.
		Punkt(240) = New Vector2(Temp / 2 + 0.1, Punkt(3).y - Einschub1 / 2)
		Punkt(241) = New Vector2(Temp / 2 + 0.1, Punkt(3).y + 0.2)

		Punkt(242) = New Vector2(Temp / 2 + 0.18, Punkt(3).y - Einschub1 - Einschub2 / 2)
		Punkt(243) = New Vector2(Temp / 2 + 0.18, Punkt(3).y + 0.2)

		Punkt(244) = New Vector2(Temp / 2 + 0.26, Punkt(3).y - Einschub1 - Einschub2 - Daemmung_2cm / 2)
		Punkt(245) = New Vector2(Temp / 2 + 0.26, Punkt(3).y + 0.2)

		' Each wall-layer flag anchors at the middle of its layer's width and ends 0.1 right of
		' the origin. The heights are staggered by 0.08 from Temp/2 + 0.1.
		Punkt(246) = New Vector2(Punkt(1).x - Ziegel_1cm / 2, Temp / 2 + 0.1)
		Punkt(247) = New Vector2(Punkt(1).x + 0.1, Temp / 2 + 0.1)

		Punkt(248) = New Vector2(Punkt(1).x - Ziegel_1cm - Ziegel_7cm / 2, Temp / 2 + 0.18)
		Punkt(249) = New Vector2(Punkt(1).x + 0.1, Temp / 2 + 0.18)

		Punkt(250) = New Vector2(Punkt(1).x - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm / 2, Temp / 2 + 0.26)
		Punkt(251) = New Vector2(Punkt(1).x + 0.1, Temp / 2 + 0.26)

		Punkt(252) = New Vector2(Punkt(1).x - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz / 2, Temp / 2 + 0.34)
		Punkt(253) = New Vector2(Punkt(1).x + 0.1, Temp / 2 + 0.34)

		Punkt(254) = New Vector2(Punkt(1).x - Ziegel_1cm - Ziegel_7cm - Ziegel_5cm - Putz + Putz + Beton_30cm / 2, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp / 2 - 0.2)
		Punkt(255) = New Vector2(Punkt(63).x + 0.1, 0 - Einschub1 - Einschub2 - Daemmung_2cm - Temp / 2 - 0.2)


		' With the defaults these are 1 + 0.05 + 0.05 = 1.1 for U1 and 1 + 0.2 = 1.2 for U2; U2
		' omits Einschub1 and Einschub2.
		Wirkungslaenge(1) = Temp + Einschub1 + Einschub2
		Wirkungslaenge(2) = Temp + Daemmung_2cm

	End Sub


End Class
