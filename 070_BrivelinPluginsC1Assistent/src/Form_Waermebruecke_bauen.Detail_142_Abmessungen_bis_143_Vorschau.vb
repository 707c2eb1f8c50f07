' Builds thermal-bridge detail 142 in a PsiTherm view and prepares the form's inputs for detail
' 143. Detail_142_Abmessungen turns the thickness text boxes into coordinates in the class-level
' Punkt and Wirkungslaenge arrays. Detail_142_Bauen must call it first, and it reads those same
' indices to create heat areas, boundary conditions, a U-value section, dimensions and labels.
' After that it closes the form. Detail_143_Setzen loads default materials and thickness ranges
' into the form's selectors and asks for the preview, and Detail_143_Vorschau loads the preview
' picture from the application folder.
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyMath
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
  Inherits System.Windows.Forms.Form

  '================================================================================================
  '================================================================================================
  '=============================    Variablen Deklaration       ===================================
  '================================================================================================
  '================================================================================================


  '============================      globale Variablen    =========================================

  'Komponenten RB_Innen_2

  'Komponenten RB_Innen_3

  'Komponenten RB_Unbeheizt_2

  'Komponenten RB_Unbeheizt_3

  'Punkte für Abmessungen

  '================================================================================================
  '================================================================================================
  '=============================      Bauvorschrift 142     =======================================
  '================================================================================================
  '================================================================================================

  Private Sub Detail_142_Abmessungen()

    ' CSng parses the text with the current culture, so text it cannot convert throws here and
    ' ends in the Catch block below.
    Try

      ' T_dinnen is the length of the flanking sections drawn beyond the wall faces, above the
      ' floor and below the slab.
      Dim T_dinnen As Double

      ' Three times the sum of thicknesses 3, 4 and 5, but never less than 1; for example 0.3 +
      ' 0.05 + 0.05 gives 1.2, while 0.175 + 0.05 + 0.05 gives 0.825 and so falls back to 1.
      If (CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
        T_dinnen = (CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
      Else
        T_dinnen = 1
      End If

      ' ReDim throws away the previous points, so Detail_142_Bauen always sees points from this
      ' call only; indices 0, 33 to 39 and 46 to 99 stay unset and must not be used.
      ReDim Punkt(100)
      ReDim Wirkungslaenge(2)

      ' In this frame x = 0 is the right face of the upper wall and y = 0 is the top of the floor;
      ' points 1 to 4 run left across layer 1, layer 2 and layer 1 again at height T_dinnen.
      Punkt(1) = New Vector2(0, T_dinnen)
      Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), T_dinnen)
      Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), T_dinnen)
      Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), T_dinnen)
      ' Points 5 to 8 repeat the x values of 1 to 4 at the bottom of the floor build-up, y = -(d4
      ' + d5).
      Punkt(5) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
      Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
      Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
      Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
      ' Points 9 and 10 reach T_dinnen beyond each wall face, and 11 and 12 below them drop by
      ' slab thickness d6.
      Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text) - T_dinnen, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
      Punkt(10) = New Vector2(T_dinnen, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

      Punkt(11) = New Vector2(Punkt(9).x, Punkt(9).y - CSng(Dicke_Material_6.Text))
      Punkt(12) = New Vector2(Punkt(10).x, Punkt(10).y - CSng(Dicke_Material_6.Text))

      ' Points 13 to 24 lie at y = -d4 and y = 0 and split the floor build-up into a lower layer
      ' of thickness d5 and an upper layer of thickness d4; 14, 16, 21 and 23 sit 0.02 from the
      ' wall faces to form narrow strips beside the wall.
      Punkt(13) = New Vector2(Punkt(9).x, -CSng(Dicke_Material_4.Text))
      Punkt(14) = New Vector2(Punkt(8).x - 0.02, -CSng(Dicke_Material_4.Text))
      Punkt(15) = New Vector2(Punkt(8).x, -CSng(Dicke_Material_4.Text))
      Punkt(16) = New Vector2(Punkt(8).x - 0.02, 0)
      Punkt(17) = New Vector2(Punkt(8).x, 0)
      Punkt(18) = New Vector2(Punkt(9).x, 0)
      Punkt(19) = New Vector2(Punkt(10).x, -CSng(Dicke_Material_4.Text))
      Punkt(20) = New Vector2(Punkt(5).x, -CSng(Dicke_Material_4.Text))
      Punkt(21) = New Vector2(Punkt(5).x + 0.02, -CSng(Dicke_Material_4.Text))
      Punkt(22) = New Vector2(Punkt(5).x, 0)
      Punkt(23) = New Vector2(Punkt(5).x + 0.02, 0)
      Punkt(24) = New Vector2(T_dinnen, 0)

      ' Centres the lower wall under the upper one. With d1 = 0.01, d2 = 0.175 and d3 = 0.175, x25
      ' = -0.01 - 0.0875 - 0.0875 - 0.01 = -0.195 and x28 = 0, so both walls are centred on
      ' -0.0975.
      Punkt(25) = New Vector2(Punkt(6).x - CSng(Dicke_Material_2.Text) / 2 - CSng(Dicke_Material_3.Text) / 2 - CSng(Dicke_Material_1.Text), Punkt(11).y)
      Punkt(26) = New Vector2(Punkt(25).x + CSng(Dicke_Material_1.Text), Punkt(11).y)
      Punkt(27) = New Vector2(Punkt(26).x + CSng(Dicke_Material_3.Text), Punkt(11).y)
      Punkt(28) = New Vector2(Punkt(27).x + CSng(Dicke_Material_1.Text), Punkt(11).y)

      ' Points 29 to 32 lie T_dinnen below the slab and end the lower wall.
      Punkt(29) = New Vector2(Punkt(25).x, Punkt(11).y - T_dinnen)
      Punkt(30) = New Vector2(Punkt(26).x, Punkt(11).y - T_dinnen)
      Punkt(31) = New Vector2(Punkt(27).x, Punkt(11).y - T_dinnen)
      Punkt(32) = New Vector2(Punkt(28).x, Punkt(11).y - T_dinnen)

      ' Points 40 and 41 give a vertical line at x = T_dinnen / 2 from the top of the floor to the
      ' bottom of the slab; 42 to 45 are label positions half of T_dinnen into the rooms on both
      ' sides, shifted 0.1 to the left.
      Punkt(40) = New Vector2(T_dinnen / 2, Punkt(24).y)
      Punkt(41) = New Vector2(T_dinnen / 2, Punkt(12).y)
      Punkt(42) = New Vector2(T_dinnen / 2 - 0.1, T_dinnen / 2)
      Punkt(43) = New Vector2(T_dinnen / 2 - 0.1, Punkt(28).y - T_dinnen / 2)
      Punkt(44) = New Vector2(Punkt(17).x - T_dinnen / 2 - 0.1, T_dinnen / 2)
      Punkt(45) = New Vector2(Punkt(17).x - T_dinnen / 2 - 0.1, Punkt(28).y - T_dinnen / 2)

      ' Title anchor, 0.3 above the top-left corner of the upper wall.
      Punkt(100) = New Vector2(Punkt(4).x, Punkt(4).y + 0.3)

      ' Points 11 and 12 share one y, and their x values differ by 2*T_dinnen + 2*d1 + d2; for
      ' T_dinnen = 1, d1 = 0.01 and d2 = 0.175 that is 2.195.
      Wirkungslaenge(1) = Punkt_Abstand(Punkt(11), Punkt(12))

    Catch ex As Exception
      ' Errors are shown and not rethrown. The points are cleared, so the caller can tell that
      ' the dimensions are not usable.
      MsgBox(ex.Message & "/" & ex.StackTrace)
      Erase Punkt
    End Try

  End Sub

  ''' <summary>
  ''' Builds detail 142. The points must come from Detail_142_Abmessungen in the same call, and
  ''' every area and boundary below uses their fixed indices.
  ''' </summary>
  Private Sub Detail_142_Bauen()

    ' The item data of the selected entry is read before any geometry; only the values 0, 1 and 2
    ' are acted on below.
    Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
    Detail_142_Abmessungen()
    ' Punkt is Nothing only after the Erase in Detail_142_Abmessungen's Catch block, so invalid
    ' input builds nothing.
    If Punkt Is Nothing Then Exit Sub

    Dim view As CyCore.IView = CyCore.Application.ActiveView
    ' If no view comes back, nothing is created and the form stays open.
    Dim psiDetail As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)

    If Not psiDetail Is Nothing Then

      Dim Material_Umgebung_Putz As IAECMaterial        'Putz Aussen

      'Flächenobjekte erzeugen
      Dim A_Putz_Aussen_1 As New Poly2
      ' Each heat area is a quadrilateral whose points follow its outline. This one is the
      ' right-hand layer 1 of the upper wall, from its top down to the bottom of the floor
      ' build-up.
      A_Putz_Aussen_1.AddPoint(Punkt(1))
      A_Putz_Aussen_1.AddPoint(Punkt(2))
      A_Putz_Aussen_1.AddPoint(Punkt(6))
      A_Putz_Aussen_1.AddPoint(Punkt(5))
      Material_Umgebung_Putz = Auswahl_Material(1).AecMaterial
      ' Mesh density follows the layer: Coarse for thick masonry and concrete, Normal for layer-1
      ' strips, Fine for the thin floor layers.
      psiDetail.CreateHeatArea(A_Putz_Aussen_1, Material_Umgebung_Putz, False, eMeshDensity.Normal, False)

      Dim A_Mauerwerk_1 As New Poly2
      A_Mauerwerk_1.AddPoint(Punkt(2))
      A_Mauerwerk_1.AddPoint(Punkt(3))
      A_Mauerwerk_1.AddPoint(Punkt(7))
      A_Mauerwerk_1.AddPoint(Punkt(6))
      Dim M_Mauerwerk_1 As IAECMaterial = Auswahl_Material(2).AecMaterial
      psiDetail.CreateHeatArea(A_Mauerwerk_1, M_Mauerwerk_1, False, eMeshDensity.Coarse, False)

      Dim A_Putz_Aussen_2 As New Poly2
      A_Putz_Aussen_2.AddPoint(Punkt(3))
      A_Putz_Aussen_2.AddPoint(Punkt(4))
      A_Putz_Aussen_2.AddPoint(Punkt(8))
      A_Putz_Aussen_2.AddPoint(Punkt(7))
      Dim M_Putz_Aussen_2 As IAECMaterial = Auswahl_Material(1).AecMaterial
      psiDetail.CreateHeatArea(A_Putz_Aussen_2, M_Putz_Aussen_2, False, eMeshDensity.Normal, False)

      ' The slab spans the full width from point 9 to point 10 and takes material 6.
      Dim A_Stahlbeton_1 As New Poly2
      A_Stahlbeton_1.AddPoint(Punkt(9))
      A_Stahlbeton_1.AddPoint(Punkt(10))
      A_Stahlbeton_1.AddPoint(Punkt(12))
      A_Stahlbeton_1.AddPoint(Punkt(11))
      Dim M_Stahlbeton_1 As IAECMaterial = Auswahl_Material(6).AecMaterial
      psiDetail.CreateHeatArea(A_Stahlbeton_1, M_Stahlbeton_1, False, eMeshDensity.Coarse, False)

      ' The lower wall is three areas between points 25 and 32 with materials 1, 3 and 1,
      ' mirroring the layer order of the upper wall.
      Dim A_Mauerwerk_4 As New Poly2
      A_Mauerwerk_4.AddPoint(Punkt(27))
      A_Mauerwerk_4.AddPoint(Punkt(28))
      A_Mauerwerk_4.AddPoint(Punkt(32))
      A_Mauerwerk_4.AddPoint(Punkt(31))
      Dim M_Mauerwerk_4 As IAECMaterial = Auswahl_Material(1).AecMaterial
      psiDetail.CreateHeatArea(A_Mauerwerk_4, M_Mauerwerk_4, False, eMeshDensity.Normal, False)

      Dim M_Mauerwerk_3 As IAECMaterial = Auswahl_Material(3).AecMaterial
      Dim A_Mauerwerk_3 As New Poly2
      A_Mauerwerk_3.AddPoint(Punkt(27))
      A_Mauerwerk_3.AddPoint(Punkt(26))
      A_Mauerwerk_3.AddPoint(Punkt(30))
      A_Mauerwerk_3.AddPoint(Punkt(31))
      psiDetail.CreateHeatArea(A_Mauerwerk_3, M_Mauerwerk_3, False, eMeshDensity.Coarse, False)

      Dim M_Mauerwerk_2 As IAECMaterial = Auswahl_Material(1).AecMaterial
      Dim A_Mauerwerk_2 As New Poly2
      A_Mauerwerk_2.AddPoint(Punkt(25))
      A_Mauerwerk_2.AddPoint(Punkt(26))
      A_Mauerwerk_2.AddPoint(Punkt(30))
      A_Mauerwerk_2.AddPoint(Punkt(29))
      psiDetail.CreateHeatArea(A_Mauerwerk_2, M_Mauerwerk_2, False, eMeshDensity.Normal, False)

      ' The 0.02-wide strips beside both wall faces take material 5, the same material as the
      ' lower floor layer on each side.
      Dim M_Putz_Aussen_5 As IAECMaterial = Auswahl_Material(5).AecMaterial
      Dim A_Putz_Aussen_5 As New Poly2
      A_Putz_Aussen_5.AddPoint(Punkt(14))
      A_Putz_Aussen_5.AddPoint(Punkt(15))
      A_Putz_Aussen_5.AddPoint(Punkt(17))
      A_Putz_Aussen_5.AddPoint(Punkt(16))
      psiDetail.CreateHeatArea(A_Putz_Aussen_5, M_Putz_Aussen_5, False, eMeshDensity.Normal, False)

      Dim A_Putz_Aussen_4 As New Poly2
      A_Putz_Aussen_4.AddPoint(Punkt(20))
      A_Putz_Aussen_4.AddPoint(Punkt(21))
      A_Putz_Aussen_4.AddPoint(Punkt(23))
      A_Putz_Aussen_4.AddPoint(Punkt(22))
      Dim M_Putz_Aussen_4 As IAECMaterial = Auswahl_Material(5).AecMaterial
      psiDetail.CreateHeatArea(A_Putz_Aussen_4, M_Putz_Aussen_4, False, eMeshDensity.Normal, False)

      Dim M_Putz_Aussen_1 As IAECMaterial = Auswahl_Material(5).AecMaterial
      Dim A_Putz_Aussen_3 As New Poly2
      A_Putz_Aussen_3.AddPoint(Punkt(9))
      A_Putz_Aussen_3.AddPoint(Punkt(8))
      A_Putz_Aussen_3.AddPoint(Punkt(15))
      A_Putz_Aussen_3.AddPoint(Punkt(13))
      psiDetail.CreateHeatArea(A_Putz_Aussen_3, M_Putz_Aussen_1, False, eMeshDensity.Fine, False)

      Dim A_Estrich_1 As New Poly2
      A_Estrich_1.AddPoint(Punkt(5))
      A_Estrich_1.AddPoint(Punkt(10))
      A_Estrich_1.AddPoint(Punkt(19))
      A_Estrich_1.AddPoint(Punkt(20))
      Dim M_Estrich_1 As IAECMaterial = Auswahl_Material(5).AecMaterial
      psiDetail.CreateHeatArea(A_Estrich_1, M_Estrich_1, False, eMeshDensity.Fine, False)

      ' The upper floor layer, thickness d4, takes material 4 on both sides of the wall.
      Dim M_Daemmung_2 As IAECMaterial = Auswahl_Material(4).AecMaterial
      Dim A_Daemmung_2 As New Poly2
      A_Daemmung_2.AddPoint(Punkt(13))
      A_Daemmung_2.AddPoint(Punkt(14))
      A_Daemmung_2.AddPoint(Punkt(16))
      A_Daemmung_2.AddPoint(Punkt(18))
      psiDetail.CreateHeatArea(A_Daemmung_2, M_Daemmung_2, False, eMeshDensity.Fine, False)

      Dim M_Daemmung_1 As IAECMaterial = Auswahl_Material(4).AecMaterial
      Dim A_Daemmung_1 As New Poly2
      A_Daemmung_1.AddPoint(Punkt(21))
      A_Daemmung_1.AddPoint(Punkt(19))
      A_Daemmung_1.AddPoint(Punkt(24))
      A_Daemmung_1.AddPoint(Punkt(23))
      psiDetail.CreateHeatArea(A_Daemmung_1, M_Daemmung_1, False, eMeshDensity.Fine, False)

      '-------------------------------------------------
      'Stuerung der Randbedingungen
      '-------------------------------------------------

      Dim RB_Innen_2 As New Poly2

      ' The inside boundary runs down the left face of the upper wall from its top to the top of
      ' the floor, and then left along the floor.
      RB_Innen_2.AddPoint(Punkt(4))
      RB_Innen_2.AddPoint(Punkt(17))

      psiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_2, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

      Dim RB_Innen_3 As New Poly2
      RB_Innen_3.AddPoint(Punkt(17))
      RB_Innen_3.AddPoint(Punkt(18))
      psiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_3, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)


      ' The 2a and 3a segments repeat the right-hand side of the wall with the same colour, text
      ' and values as segments 2 and 3, so both rooms above the slab get the same conditions.
      Dim RB_Innen_2a As New Poly2
      RB_Innen_2a.AddPoint(Punkt(1))
      RB_Innen_2a.AddPoint(Punkt(22))
      psiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_2a, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

      Dim RB_Innen_3a As New Poly2
      RB_Innen_3a.AddPoint(Punkt(22))
      RB_Innen_3a.AddPoint(Punkt(24))
      psiDetail.CreateHeatBoundary(BoundaryType.inside, RB_Innen_3a, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)

      ' The semi-exterior boundary runs along the underside of the slab and down each face of the
      ' lower wall; the 2a and 3a segments again reuse the settings of 2 and 3 on the right.
      Dim RB_Unbeheizt_3 As New Poly2
      RB_Unbeheizt_3.AddPoint(Punkt(11))
      RB_Unbeheizt_3.AddPoint(Punkt(25))
      psiDetail.CreateHeatBoundary(BoundaryType.BC_SemiExterior, RB_Unbeheizt_3, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, _
                                   RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

      Dim RB_Unbeheizt_2 As New Poly2
      RB_Unbeheizt_2.AddPoint(Punkt(25))
      RB_Unbeheizt_2.AddPoint(Punkt(29))
      psiDetail.CreateHeatBoundary(BoundaryType.BC_SemiExterior, RB_Unbeheizt_2, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

      Dim RB_Unbeheizt_3a As New Poly2
      RB_Unbeheizt_3a.AddPoint(Punkt(12))
      RB_Unbeheizt_3a.AddPoint(Punkt(28))
      psiDetail.CreateHeatBoundary(BoundaryType.BC_SemiExterior, RB_Unbeheizt_3a, RB_Unbeheizt_3_Farbe, RB_Unbeheizt_3_Text, RB_Unbeheizt_3_Psi_Temp, RB_Unbeheizt_3_Psi_Rs, RB_Unbeheizt_3_f_Temp, RB_Unbeheizt_3_f_Rs)

      Dim RB_Unbeheizt_2a As New Poly2
      RB_Unbeheizt_2a.AddPoint(Punkt(28))
      RB_Unbeheizt_2a.AddPoint(Punkt(32))
      psiDetail.CreateHeatBoundary(BoundaryType.BC_SemiExterior, RB_Unbeheizt_2a, RB_Unbeheizt_2_Farbe, RB_Unbeheizt_2_Text, RB_Unbeheizt_2_Psi_Temp, RB_Unbeheizt_2_Psi_Rs, RB_Unbeheizt_2_f_Temp, RB_Unbeheizt_2_f_Rs)

      'U-Wert Rechnung
      psiDetail.CreateUValueSection(Punkt(40), Punkt(41), "U1", Wirkungslaenge(1), 0.6)

      ' Any other value leaves CalculationType as the newly created view set it.
      Select Case (Berechnungsart)
        Case 0, 1
          'Design Code  ("EN 10211")
          psiDetail.CalculationType = eCalculationType.Design
        Case 2
          'Psi-Only-Code ("EN 10211 (ΨI)")
          psiDetail.CalculationType = eCalculationType.LinearOnly
      End Select

      ' A dimension chain is added only for values 0 and 1, along the bottom edge of the slab from
      ' point 11 to 12, offset 0.3.
      If Berechnungsart >= 0 And Berechnungsart <= 1 Then
        'Maßlinien einfügen
        Masskette_einfuegen(psiDetail, Punkt(11), Punkt(12), 0.3)
      End If

      ' Labels go in pairs: heated above the slab and unheated below it, once on each side of the
      ' wall.
      Text_einfuegen(psiDetail, Punkt(42), My.Resources.Text_Beheizt)
      Text_einfuegen(psiDetail, Punkt(43), My.Resources.Text_Unbeheizt)
      Text_einfuegen(psiDetail, Punkt(44), My.Resources.Text_Beheizt)
      Text_einfuegen(psiDetail, Punkt(45), My.Resources.Text_Unbeheizt)


      ' The title is left-aligned at point 100 above the wall.
      Text_einfuegen(psiDetail, Punkt(100), My.Resources.Name_Auswahl_142, HAlignment.Left)

      ' Each call names three corners of one of the four areas that take material 5: the lower
      ' floor layer on each side and the two narrow strips.
      Daemmung_einfuegen(psiDetail, Punkt(9), Punkt(8), Punkt(13))
      Daemmung_einfuegen(psiDetail, Punkt(5), Punkt(10), Punkt(20))
      Daemmung_einfuegen(psiDetail, Punkt(15), Punkt(17), Punkt(14))
      Daemmung_einfuegen(psiDetail, Punkt(22), Punkt(20), Punkt(23))

      ' Zooms to the whole detail and then activates its parent view in the host application.
      psiDetail.ZoomAll()
      CyCore.Application.OnMdiChildActivate(psiDetail.ParentView)

      ' The wizard closes only after the detail has been built.
      Me.Close()
    End If
  End Sub



  '================================================================================================
  '================================================================================================
  '=============================      Bauvorschrift 143     =======================================
  '================================================================================================
  '================================================================================================

  Private Sub Detail_143_Setzen()

    ' Only indices 1 to 7 are filled; 0 and 8 to 10 stay unused.
    Dim detail_Mat(10) As IAECMaterial    'Array welches die Materialien aufnimmt.

    Berechungsart_Setzen(1, False, False, False, False, False, False)

    ' n sets both how many selectors and thickness inputs are enabled and the loop bound, so it
    ' must match the filled entries of detail_Mat.
    Dim n As Integer = 7

    Materialauswahl_aktivieren(n)
    Materialdicke_aktivieren(n)

    ' Entries 2 and 3 look up the same masonry name, and entries 5 and 7 the same insulation name.
    detail_Mat(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
    detail_Mat(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
    detail_Mat(3) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_2)
    detail_Mat(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
    detail_Mat(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
    detail_Mat(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
    detail_Mat(7) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

    For i As Integer = 1 To n
      ' Each selector i gets detail_Mat(i) as its starting material, which Detail_142_Bauen-style
      ' code later reads back through AecMaterial.
      Auswahl_Material(i).InitMaterialSelector(detail_Mat(i))
    Next i

    ' One call per material index in the same order as detail_Mat; in each call the first value
    ' lies between the second and the third.
    Materialdicke_1_setzen(0.01, 0.005, 0.03)
    Materialdicke_2_setzen(0.175, 0.115, 0.3)
    Materialdicke_3_setzen(0.175, 0.115, 0.3)
    Materialdicke_4_setzen(0.05, 0.03, 0.15)
    Materialdicke_5_setzen(0.05, 0.03, 0.15)
    Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
    Materialdicke_7_setzen(0.05, 0.03, 0.15)

    ' Passes this detail's number, 143, to the shared preview handling.
    Vorlage_Vorschau(143)

  End Sub

  ''' <summary>
  ''' Image.FromFile throws if Bild_143.png is missing, and nothing here catches it, so the error
  ''' goes to the caller.
  ''' </summary>
  Private Sub Detail_143_Vorschau()

    'Liest das Vorschaubild ein (gespeichert unter: [Anwendung]\Plugins\C1Assistent\)

    PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_143.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

  End Sub


End Class
