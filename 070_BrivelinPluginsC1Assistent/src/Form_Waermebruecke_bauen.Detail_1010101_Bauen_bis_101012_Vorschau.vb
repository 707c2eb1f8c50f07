' Prepares the form for a thermal-bridge detail, shows its preview picture and turns the form's
' inputs into a PsiTherm model. Detail_101012_Setzen fills the calculation-type choices, eight
' material selectors and their thickness fields, then hands 101012 to Vorlage_Vorschau.
' Detail_101012_Vorschau loads the matching picture. Detail_1010101_Bauen reads the selected
' calculation type, materials, boundary settings and the Punkt coordinates, and draws areas,
' boundaries, U-value sections, dimensions, texts and flags into a new view. The form is closed
' only after every drawing step has succeeded.
Imports System.Convert
Imports System.Math
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.PrilaZo
Imports Brivelin.PlugIns.PsiTherm.BoundaryType
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
	Inherits System.Windows.Forms.Form



	''' <summary>
	''' Builds the model in a fixed order: areas first, then boundaries, U-value sections,
	''' calculation type and annotations. Any exception from the PsiTherm or form calls is caught
	''' and only its message is shown. Because Me.Close is the last step inside the Try, a failure
	''' leaves the form open, so the user can change inputs and try again.
	''' </summary>
	Private Sub Detail_1010101_Bauen()
		Try
			Dim Berechungsart As Integer
			' GetItemData returns the integer stored with the selected combo entry, not its
			' position in the list. The Select Case and the dimension check below branch on this
			' stored value.
			Berechungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

			' Called before any Punkt lookup, so every coordinate read below comes after this
			' step.
			Detail_1010101_Abmessungen()

			Dim View As IView = Application.ActiveView
			Dim Waermebruecke As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

			' If no view can be created, the method returns without a message and without closing
			' the form.
			If Waermebruecke Is Nothing Then Exit Sub

			' Materials are taken from the selectors by position. Selector 2 supplies three of
			' these variables, and selector 0 is read later for the symmetry area.
			Dim Material_Estrich_COM As IAECMaterial = Auswahl_Material(1).AecMaterial
			Dim Material_Daemmung As IAECMaterial = Auswahl_Material(2).AecMaterial
			Dim Material_Mauerwerk_YTONG As IAECMaterial = Auswahl_Material(2).AecMaterial
			Dim Material_Decke_YTONG As IAECMaterial = Auswahl_Material(2).AecMaterial
			Dim Material_Putz_COM As IAECMaterial = Auswahl_Material(3).AecMaterial
			Dim Material_Mauerwerk_YTONG_WM As IAECMaterial = Auswahl_Material(4).AecMaterial
			Dim Material_Decke_YTONG_WM As IAECMaterial = Auswahl_Material(5).AecMaterial

			Dim Material_Putz_Putz As IAECMaterial = Auswahl_Material(6).AecMaterial
			Dim Material_Mauerwerk_YTONG_Putz As IAECMaterial = Auswahl_Material(7).AecMaterial
			Dim Material_Auswahl_8 As IAECMaterial = Auswahl_Material(8).AecMaterial
			Dim Material_Auswahl_9 As IAECMaterial = Auswahl_Material(9).AecMaterial

			' Each area is a four-point outline passed to CreateHeatArea with a material and a
			' mesh density. Points are added in order around the outline, so swapping two of them
			' changes the polygon's shape.
			Dim Rand_Decke As Poly2 = New Poly2()


			Rand_Decke.AddPoint(Punkt(5))
			Rand_Decke.AddPoint(Punkt(6))
			Rand_Decke.AddPoint(Punkt(9))
			Rand_Decke.AddPoint(Punkt(3))
			Waermebruecke.CreateHeatArea(Rand_Decke, Material_Estrich_COM, False, eMeshDensity.Normal, False)


			Dim Rand_Schicht_oben As Poly2 = New Poly2()

			Rand_Schicht_oben.AddPoint(Punkt(1))
			Rand_Schicht_oben.AddPoint(Punkt(2))
			Rand_Schicht_oben.AddPoint(Punkt(8))
			Rand_Schicht_oben.AddPoint(Punkt(5))
			Waermebruecke.CreateHeatArea(Rand_Schicht_oben, Material_Daemmung, False, eMeshDensity.Coarse, False)

			' Daemmung_einfuegen receives three corner points of the area just created.
			Daemmung_einfuegen(Waermebruecke, Punkt(1), Punkt(2), Punkt(5))


			Dim Rand_Schicht_unten As Poly2 = New Poly2()
			Rand_Schicht_unten.AddPoint(Punkt(6))
			Rand_Schicht_unten.AddPoint(Punkt(8))
			Rand_Schicht_unten.AddPoint(Punkt(4))
			Rand_Schicht_unten.AddPoint(Punkt(9))
			Waermebruecke.CreateHeatArea(Rand_Schicht_unten, Material_Mauerwerk_YTONG, False, eMeshDensity.Normal, False)

			Daemmung_einfuegen(Waermebruecke, Punkt(8), Punkt(4), Punkt(10))
			Daemmung_einfuegen(Waermebruecke, Punkt(7), Punkt(10), Punkt(9))

			Dim Rand_Mauerwerk_oben_links As Poly2 = New Poly2()

			Rand_Mauerwerk_oben_links.AddPoint(Punkt(20))
			Rand_Mauerwerk_oben_links.AddPoint(Punkt(21))
			Rand_Mauerwerk_oben_links.AddPoint(Punkt(22))
			Rand_Mauerwerk_oben_links.AddPoint(Punkt(23))
			Waermebruecke.CreateHeatArea(Rand_Mauerwerk_oben_links, Material_Mauerwerk_YTONG_WM, False, eMeshDensity.Coarse, False)

			Dim Rand_Mauerwerk_Mitte_links As Poly2 = New Poly2()
			Rand_Mauerwerk_Mitte_links.AddPoint(Punkt(30))
			Rand_Mauerwerk_Mitte_links.AddPoint(Punkt(31))
			Rand_Mauerwerk_Mitte_links.AddPoint(Punkt(32))
			Rand_Mauerwerk_Mitte_links.AddPoint(Punkt(33))
			Waermebruecke.CreateHeatArea(Rand_Mauerwerk_Mitte_links, Material_Decke_YTONG_WM, False, eMeshDensity.Refined, False)

			Dim Rand_Ziegel_oben_twischen As Poly2 = New Poly2()

			Rand_Ziegel_oben_twischen.AddPoint(Punkt(43))
			Rand_Ziegel_oben_twischen.AddPoint(Punkt(42))
			Rand_Ziegel_oben_twischen.AddPoint(Punkt(45))
			Rand_Ziegel_oben_twischen.AddPoint(Punkt(44))
			Waermebruecke.CreateHeatArea(Rand_Ziegel_oben_twischen, Material_Putz_Putz, False, eMeshDensity.Normal, False)

			Daemmung_einfuegen(Waermebruecke, Punkt(44), Punkt(43), Punkt(45))

			Dim Rand_Mauerwerk_unten_rechts As Poly2 = New Poly2()

			Rand_Mauerwerk_unten_rechts.AddPoint(Punkt(50))
			Rand_Mauerwerk_unten_rechts.AddPoint(Punkt(51))
			Rand_Mauerwerk_unten_rechts.AddPoint(Punkt(52))
			Rand_Mauerwerk_unten_rechts.AddPoint(Punkt(53))
			Waermebruecke.CreateHeatArea(Rand_Mauerwerk_unten_rechts, Material_Mauerwerk_YTONG_Putz, False, eMeshDensity.Coarse, False)

			Dim Rand_Mauerwerk_unten_links As Poly2 = New Poly2()
			Rand_Mauerwerk_unten_links.AddPoint(Punkt(100))
			Rand_Mauerwerk_unten_links.AddPoint(Punkt(101))
			Rand_Mauerwerk_unten_links.AddPoint(Punkt(102))
			Rand_Mauerwerk_unten_links.AddPoint(Punkt(103))
			Waermebruecke.CreateHeatArea(Rand_Mauerwerk_unten_links, Material_Putz_COM, False, eMeshDensity.Refined, False)

			Dim Rand_montageluecke As Poly2 = New Poly2()
			Rand_montageluecke.AddPoint(Punkt(140))
			Rand_montageluecke.AddPoint(Punkt(141))
			Rand_montageluecke.AddPoint(Punkt(142))
			Rand_montageluecke.AddPoint(Punkt(143))
			Waermebruecke.CreateHeatArea(Rand_montageluecke, Material_Mauerwerk_YTONG_Putz, False, eMeshDensity.Coarse, False)


			Dim Rand_Ziegel_unten_links As Poly2 = New Poly2()
			Rand_Ziegel_unten_links.AddPoint(Punkt(130))
			Rand_Ziegel_unten_links.AddPoint(Punkt(131))
			Rand_Ziegel_unten_links.AddPoint(Punkt(132))
			Rand_Ziegel_unten_links.AddPoint(Punkt(133))
			Waermebruecke.CreateHeatArea(Rand_Ziegel_unten_links, Material_Decke_YTONG_WM, False, eMeshDensity.Normal, False)

			Dim Rand_Geschoss_unten_links As Poly2 = New Poly2()
			Rand_Geschoss_unten_links.AddPoint(Punkt(110))
			Rand_Geschoss_unten_links.AddPoint(Punkt(111))
			Rand_Geschoss_unten_links.AddPoint(Punkt(112))
			Rand_Geschoss_unten_links.AddPoint(Punkt(113))
			Waermebruecke.CreateHeatArea(Rand_Geschoss_unten_links, Material_Auswahl_9, False, eMeshDensity.Coarse, False)

			Dim Rand_Oberwand_oben As Poly2 = New Poly2()
			Rand_Oberwand_oben.AddPoint(Punkt(60))
			Rand_Oberwand_oben.AddPoint(Punkt(61))
			Rand_Oberwand_oben.AddPoint(Punkt(62))
			Rand_Oberwand_oben.AddPoint(Punkt(63))
			Waermebruecke.CreateHeatArea(Rand_Oberwand_oben, Material_Mauerwerk_YTONG_WM, False, eMeshDensity.Coarse, False)

			Dim Rand_Oberwand_Putz_mitte As Poly2 = New Poly2()
			Rand_Oberwand_Putz_mitte.AddPoint(Punkt(70))
			Rand_Oberwand_Putz_mitte.AddPoint(Punkt(71))
			Rand_Oberwand_Putz_mitte.AddPoint(Punkt(72))
			Rand_Oberwand_Putz_mitte.AddPoint(Punkt(73))
			Waermebruecke.CreateHeatArea(Rand_Oberwand_Putz_mitte, Material_Auswahl_8, False, eMeshDensity.Refined, False)

			Dim Rand_Oberwand_Putz_unten As Poly2 = New Poly2()
			Rand_Oberwand_Putz_unten.AddPoint(Punkt(80))
			Rand_Oberwand_Putz_unten.AddPoint(Punkt(81))
			Rand_Oberwand_Putz_unten.AddPoint(Punkt(82))
			Rand_Oberwand_Putz_unten.AddPoint(Punkt(83))
			Waermebruecke.CreateHeatArea(Rand_Oberwand_Putz_unten, Material_Mauerwerk_YTONG_Putz, False, eMeshDensity.Coarse, False)


			' The third argument to CreateHeatArea is True only for this area; every other area in
			' this method passes False.
			Dim Symetrie_links As Poly2 = New Poly2()
			Symetrie_links.AddPoint(Punkt(150))
			Symetrie_links.AddPoint(Punkt(151))
			Symetrie_links.AddPoint(Punkt(152))
			Symetrie_links.AddPoint(Punkt(153))

			Dim Material_Symetrie As IAECMaterial = Auswahl_Material(0).AecMaterial
			Waermebruecke.CreateHeatArea(Symetrie_links, Material_Symetrie, True, eMeshDensity.Refined, False)

			' Boundaries are two-point segments. Their type (outside, inside or free) and their
			' colour, text and two Psi and two f values all come from the form's RB_ fields.
			Dim Rand_Auszen_1 As Poly2 = New Poly2()
			Rand_Auszen_1.AddPoint(Punkt(82))
			Rand_Auszen_1.AddPoint(Punkt(52))
			Waermebruecke.CreateHeatBoundary(outside, Rand_Auszen_1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

			' The inside edge is split at Punkt(1) into two segments that share the same settings.
			Dim Rand_Innen_2a As Poly2 = New Poly2()
			Rand_Innen_2a.AddPoint(Punkt(23))
			Rand_Innen_2a.AddPoint(Punkt(1))
			Waermebruecke.CreateHeatBoundary(inside, Rand_Innen_2a, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
			Dim Rand_Innen_2b As Poly2 = New Poly2()
			Rand_Innen_2b.AddPoint(Punkt(1))
			Rand_Innen_2b.AddPoint(Punkt(3))
			Waermebruecke.CreateHeatBoundary(inside, Rand_Innen_2b, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)


			Dim Rand_Unbeheizt_2 As Poly2 = New Poly2()
			Rand_Unbeheizt_2.AddPoint(Punkt(103))
			Rand_Unbeheizt_2.AddPoint(Punkt(60))
			Waermebruecke.CreateHeatBoundary(free, Rand_Unbeheizt_2, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

			Dim Rand_Unbeheizt_3 As Poly2 = New Poly2()
			Rand_Unbeheizt_3.AddPoint(Punkt(60))
			Rand_Unbeheizt_3.AddPoint(Punkt(63))
			Waermebruecke.CreateHeatBoundary(free, Rand_Unbeheizt_3, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

			Dim Bereich_oben_von As Vector2 = Punkt(200)
			Dim Bereich_oben_bis As Vector2 = Punkt(201)
			' Each U-value section spans two points and carries a label, a length from
			' Wirkungslaenge and a fixed last argument: 1.0 for U1 and 0.6 for U2.
			Waermebruecke.CreateUValueSection(Bereich_oben_von, Bereich_oben_bis, "U1", Wirkungslaenge(1), 1.0)
			Dim Bereich_unten_von As Vector2 = Punkt(202)
			Dim Bereich_unten_bis As Vector2 = Punkt(203)
			Waermebruecke.CreateUValueSection(Bereich_unten_von, Bereich_unten_bis, "U2", Wirkungslaenge(2), 0.6)

			' Values 0 and 1 both select the top-left symmetry axis, and 2 selects bottom-right.
			' Any other value leaves CalculationType unchanged.
			Select Case Berechungsart
				Case 0, 1
					Waermebruecke.CalculationType = eCalculationType.Symetrisch_Achse_links_oben
				Case 2
					Waermebruecke.CalculationType = eCalculationType.Symetrisch_Achse_rechts_unten
			End Select

			' Dimension chains are added only for the top-left cases 0 and 1, each with -0.3 as
			' its fourth argument.
			If Berechungsart = 0 Or Berechungsart = 1 Then
				Masskette_einfuegen(Waermebruecke, Punkt(220), Punkt(221), -0.3, "AAW")
				Masskette_einfuegen(Waermebruecke, Punkt(222), Punkt(223), -0.3, "AG")
			End If

			Text_einfuegen(Waermebruecke, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
			Text_einfuegen(Waermebruecke, Punkt(211), My.Resources.Text_Unbeheizt, HAlignment.Center)

            Text_einfuegen(Waermebruecke, Punkt(212), My.Resources.Name_Auswahl_101_010_unbeheizt, HAlignment.Center)

			' Numbered flags are added only when labelling is switched on. Each flag is anchored
			' by a pair of consecutive Punkt entries. Flags 1 to 3 get "SN" and flags 4 to 8 get
			' "WO".
			If Beschriftung = True Then
				Fahne_einfuegen(Waermebruecke, Punkt(240), Punkt(241), "1", "SN")
				Fahne_einfuegen(Waermebruecke, Punkt(242), Punkt(243), "2", "SN")
				Fahne_einfuegen(Waermebruecke, Punkt(244), Punkt(245), "3", "SN")

				Fahne_einfuegen(Waermebruecke, Punkt(246), Punkt(247), "4", "WO")
				Fahne_einfuegen(Waermebruecke, Punkt(248), Punkt(249), "5", "WO")
				Fahne_einfuegen(Waermebruecke, Punkt(250), Punkt(251), "6", "WO")
				Fahne_einfuegen(Waermebruecke, Punkt(252), Punkt(253), "7", "WO")
				Fahne_einfuegen(Waermebruecke, Punkt(254), Punkt(255), "8", "WO")

			End If

			' ZoomAll fits the finished model. The parent view is then activated as the current
			' MDI child before the form closes.
			Waermebruecke.ZoomAll()

			Application.OnMdiChildActivate(Waermebruecke.ParentView)

			Me.Close()
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Chooses the calculation-type settings, enables eight material and thickness rows, and
	''' preselects their materials by name from the material database.
	''' </summary>
	Private Sub Detail_101012_Setzen()


		' Only indices 1 to 8 are filled and used; entries 0, 9 and 10 stay Nothing and are never
		' passed on.
		Dim Material(10) As IAECMaterial
		Berechungsart_Setzen(2, False, False, False, True, False, False)

		' This count decides which selectors and thickness fields are enabled and how many
		' selectors the loop below initializes. The three uses must therefore stay in step.
		Dim Anzahl_Material As Integer = 8
		Materialauswahl_aktivieren(Anzahl_Material)
		Materialdicke_aktivieren(Anzahl_Material)
		Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
		Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
		Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Decke_YTONG)

		Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
		Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
		' Positions 6 and 7 repeat the lookups of positions 4 and 5.
		Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
		Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
		Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

		For i As Integer = 1 To Anzahl_Material
			Auswahl_Material(i).InitMaterialSelector(Material(i))
		Next

		' Each row gets three numbers. In rows 1 to 7 the first value lies between the other two;
		' for example, row 1 gets 0.05 between 0.03 and 0.15. Row 8 gets zeros.
		Materialdicke_1_setzen(0.05, 0.03, 0.15)
		Materialdicke_2_setzen(0.05, 0.03, 0.2)
		Materialdicke_3_setzen(0.2, 0.1, 0.3)
		Materialdicke_4_setzen(0.01, 0.002, 0.05)
		Materialdicke_5_setzen(0.3, 0.24, 0.6)
		Materialdicke_6_setzen(0.015, 0.002, 0.05)
		Materialdicke_7_setzen(0.3, 0.24, 0.6)
		Materialdicke_8_setzen(0, 0, 0)

		Vorlage_Vorschau(101012)
	End Sub

	''' <summary>
	''' Loads the preview from a path relative to the application folder. Replacing backslashes with
	''' the platform separator keeps the path valid where the separator differs. Image.FromFile
	''' throws if the file is missing, and nothing in this method catches that.
	''' </summary>
	Private Sub Detail_101012_Vorschau()
		PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & _
		"\PlugIns\C1Assistent\Bild_101012-beheizt.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
	End Sub


End Class
