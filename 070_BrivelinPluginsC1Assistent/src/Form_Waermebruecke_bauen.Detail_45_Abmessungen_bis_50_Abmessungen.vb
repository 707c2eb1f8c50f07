' Builds two-dimensional thermal-bridge models for detail 45 and prepares detail 50, working on
' the form's layer thickness boxes, material selectors and the shared Punkt and Wirkungslaenge
' arrays. Each Abmessungen method reallocates those arrays and fills them with corner and anchor
' points derived from the thickness texts and fixed dimensions. Detail_45_Bauen then reads the
' points by index to create heat areas, boundaries, U-value sections and annotations in a new
' PsiTherm view, so the points must be computed first; it calls Detail_45_Abmessungen itself to
' ensure that. Detail_50_Setzen presets materials and thicknesses. Detail_50_Vorschau loads the
' preview image. Every thickness box must hold text that CSng can convert, or an
' InvalidCastException stops the method.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
  Inherits System.Windows.Forms.Form

#Region "Variablen und Eigenschaften"

#End Region

#Region "Details - Abmessungen"
  ''' <summary>
  ''' Fills Punkt with the corners of the detail 45 rectangles and the annotation anchors, from the
  ''' five layer thicknesses plus fixed dimensions. Indices 37 to 89 and 91 stay Nothing, and
  ''' Detail_45_Bauen reads only indices that are set here.
  ''' </summary>
  Private Sub Detail_45_Abmessungen()
    Dim Pfeilerabstand As Double
    ' Span is three times the total layer thickness, but never below 1. Example:
    ' 0.015+0.3+0.01+0+0 = 0.325, times 3 is 0.975, which is not above 1, so 1 is used. A total of
    ' 0.4 gives 1.2.
    If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then
      Pfeilerabstand = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3
    Else
      Pfeilerabstand = 1
    End If
    ' ReDim without Preserve discards earlier points, so no stale coordinates from another detail
    ' survive. Punkt then runs from 0 to 100 and Wirkungslaenge from 0 to 2.
    ReDim Punkt(100), Wirkungslaenge(2)
    ' Fixed dimensions in the same units as the thickness boxes; the user cannot change them.
    Dim Dicke_Pfeiler As Double = 0.07
    Dim Dicke_Betondecke As Double = 0.02
    Dim Dicke_Kran As Double = 0.05
    Dim Dicke_Anschluss As Double = 0.01
    Dim Hoehe_Kran As Double = 0.08
    Punkt(1) = New CyMath.Vector2(0, 0)
    ' Punkt 1 to 4 form a rectangle from the origin down to -0.02. Its right edge is at
    ' -0.07+m2+m3+m4+m5+0.05; with m2=0.3, m3=0.01 and m4=m5=0, that is 0.29.
    Punkt(2) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + Dicke_Kran, 0)
    Punkt(3) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + Dicke_Kran, -Dicke_Betondecke)
    Punkt(4) = New CyMath.Vector2(0, -Dicke_Betondecke)
    ' Punkt 5 repeats Punkt 4 and starts a second rectangle, from x -0.07 to 0 and from y -0.02 up
    ' to the span.
    Punkt(5) = New CyMath.Vector2(0, -Dicke_Betondecke)
    Punkt(6) = New CyMath.Vector2(0, Pfeilerabstand)
    Punkt(7) = New CyMath.Vector2(-Dicke_Pfeiler, Pfeilerabstand)
    Punkt(8) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke)
    ' Punkt 9 to 12 form a column of width m5 left of x=-0.07, from y 0.01 (-0.02+0.03) down to
    ' minus the span.
    Punkt(9) = New CyMath.Vector2(-Dicke_Pfeiler - CSng(Dicke_Material_5.Text), -Dicke_Betondecke + 0.03)
    Punkt(10) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke + 0.03)
    Punkt(11) = New CyMath.Vector2(-Dicke_Pfeiler, -Pfeilerabstand)
    Punkt(12) = New CyMath.Vector2(-Dicke_Pfeiler - CSng(Dicke_Material_5.Text), -Pfeilerabstand)
    ' Punkt 13 to 16 and 17 to 20 share the x range -0.07 to -0.07+m4. The first runs from -0.03
    ' down by 0.08 to -0.11; the second continues from -0.11 to minus the span. With m4 = 0 both
    ' have zero width.
    Punkt(13) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(14) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text), -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(15) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text), -Dicke_Betondecke - Dicke_Anschluss - Hoehe_Kran)
    Punkt(16) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke - Dicke_Anschluss - Hoehe_Kran)
    Punkt(17) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke - Dicke_Anschluss - Hoehe_Kran)
    Punkt(18) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text), -Dicke_Betondecke - Dicke_Anschluss - Hoehe_Kran)
    Punkt(19) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text), -Pfeilerabstand)
    Punkt(20) = New CyMath.Vector2(-Dicke_Pfeiler, -Pfeilerabstand)
    ' Punkt 21 to 24 (width m3) and 25 to 28 (width m2) are columns placed side by side right of
    ' the m4 column. Both run from -0.03 to minus the span.
    Punkt(21) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text), -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(22) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text), -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(23) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text), -Pfeilerabstand)
    Punkt(24) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text), -Pfeilerabstand)
    Punkt(25) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text), -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(26) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text), -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(27) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text), -Pfeilerabstand)
    Punkt(28) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text), -Pfeilerabstand)
    ' Punkt 29 to 32 form the outermost column of width m1. It starts higher, at -0.02, and ends
    ' at minus the span.
    Punkt(29) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text), -Dicke_Betondecke)
    Punkt(30) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_1.Text), -Dicke_Betondecke)
    Punkt(31) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_1.Text), -Pfeilerabstand)
    Punkt(32) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text), -Pfeilerabstand)
    ' Punkt 33 to 36 form a band 0.01 high between y -0.02 and -0.03. It spans from x -0.07 to the
    ' right edge of the m2 column and closes the gap above the m4, m3 and m2 columns.
    Punkt(33) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke)
    Punkt(34) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text), -Dicke_Betondecke)
    Punkt(35) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text), -Dicke_Betondecke - Dicke_Anschluss)
    Punkt(36) = New CyMath.Vector2(-Dicke_Pfeiler, -Dicke_Betondecke - Dicke_Anschluss)
    ' Anchors for annotations. Punkt 92 to 95 are dimension chain ends 0.2 left of the pier, and
    ' 93 and 94 coincide so that both chains meet at y 0. Punkt 96 to 99 mark the U-value cuts at
    ' half the span. Punkt 100 lies 0.3 above Punkt 6.
    Punkt(90) = New CyMath.Vector2(0.4, -0.3)
    Punkt(92) = New CyMath.Vector2(-Dicke_Pfeiler - 0.2, +Pfeilerabstand)
    Punkt(93) = New CyMath.Vector2(-Dicke_Pfeiler - 0.2, 0)
    Punkt(94) = New CyMath.Vector2(-Dicke_Pfeiler - 0.2, 0)
    Punkt(95) = New CyMath.Vector2(-Dicke_Pfeiler - 0.2, -Pfeilerabstand)
    Punkt(96) = New CyMath.Vector2(0, +Pfeilerabstand / 2)
    Punkt(97) = New CyMath.Vector2(-Dicke_Pfeiler, +Pfeilerabstand / 2)
    Punkt(98) = New CyMath.Vector2(-Dicke_Pfeiler + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_1.Text), -Pfeilerabstand / 2)
    Punkt(99) = New CyMath.Vector2(-Dicke_Pfeiler - CSng(Dicke_Material_5.Text), -Pfeilerabstand / 2)
    Punkt(100) = New CyMath.Vector2(Punkt(6).x, Punkt(6).y + 0.3)
    ' Both effective lengths equal the span and are passed to the U1 and U2 sections.
    Wirkungslaenge(1) = Pfeilerabstand
    Wirkungslaenge(2) = Pfeilerabstand
  End Sub
#End Region

#Region "Details bauen"

  ''' <summary>
  ''' Computes the points, opens a new PsiTherm view and builds the full model in it, then closes
  ''' the form.
  ''' </summary>
  Private Sub Detail_45_Bauen()
    ' The calculation type is read before the geometry is built and is applied later by the Select
    ' Case.
    Dim Berechnungsart As Integer = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
    Detail_45_Abmessungen()
    Dim view As CyCore.IView = CyCore.Application.ActiveView
    Dim PsiThermObject As PlugIns.PsiTherm.IPsiDetailElement = PlugIns.PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(view, 20)
    ' If no view was created, nothing is built and the form stays open.
    If PsiThermObject IsNot Nothing Then
      Dim Polygon As CyMath.Geo2D.Poly2
      Dim PolyMaterial As Torvolio.CaltaRa.Materials.IAECMaterial
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(1))
      Polygon.AddPoint(Punkt(2))
      Polygon.AddPoint(Punkt(3))
      Polygon.AddPoint(Punkt(4))
      ' Heat areas read selectors 1 to 9, so Auswahl_Material must hold a selector at
      ' each of these indices before this runs.
      PolyMaterial = Auswahl_Material(7).AecMaterial
      ' Each area is one rectangle of four points, given in order around its outline, paired with
      ' a fixed selector index. Mesh density varies by area: the small anchor pieces use fine, the
      ' pier uses middle.
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.coarse)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(5))
      Polygon.AddPoint(Punkt(6))
      Polygon.AddPoint(Punkt(7))
      Polygon.AddPoint(Punkt(8))
      PolyMaterial = Auswahl_Material(6).AecMaterial
      ' Only the pier area passes the extra trailing True argument.
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.middle, True)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(13))
      Polygon.AddPoint(Punkt(14))
      Polygon.AddPoint(Punkt(15))
      Polygon.AddPoint(Punkt(16))
      PolyMaterial = Auswahl_Material(9).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.fine)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(17))
      Polygon.AddPoint(Punkt(18))
      Polygon.AddPoint(Punkt(19))
      Polygon.AddPoint(Punkt(20))
      PolyMaterial = Auswahl_Material(4).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.fine)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(33))
      Polygon.AddPoint(Punkt(34))
      Polygon.AddPoint(Punkt(35))
      Polygon.AddPoint(Punkt(36))
      PolyMaterial = Auswahl_Material(8).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.coarse)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(25))
      Polygon.AddPoint(Punkt(26))
      Polygon.AddPoint(Punkt(27))
      Polygon.AddPoint(Punkt(28))
      PolyMaterial = Auswahl_Material(2).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.fine)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(29))
      Polygon.AddPoint(Punkt(30))
      Polygon.AddPoint(Punkt(31))
      Polygon.AddPoint(Punkt(32))
      PolyMaterial = Auswahl_Material(1).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.coarse)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(9))
      Polygon.AddPoint(Punkt(10))
      Polygon.AddPoint(Punkt(11))
      Polygon.AddPoint(Punkt(12))
      PolyMaterial = Auswahl_Material(5).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.coarse)
      Polygon = New CyMath.Geo2D.Poly2
      Polygon.AddPoint(Punkt(21))
      Polygon.AddPoint(Punkt(22))
      Polygon.AddPoint(Punkt(23))
      Polygon.AddPoint(Punkt(24))
      PolyMaterial = Auswahl_Material(3).AecMaterial
      PsiThermObject.CreateHeatArea(Polygon, PolyMaterial, False, PlugIns.PsiTherm.eMeshDensity.coarse)
      'Randbedingung aussen
      Polygon = New CyMath.Geo2D.Poly2
      ' The outside boundary runs from the top of the pier's left edge down to y 0.01, then across
      ' and down the outer face of the m5 column to minus the span.
      Polygon.AddPoint(Punkt(7))
      Polygon.AddPoint(Punkt(10))
      Polygon.AddPoint(Punkt(9))
      Polygon.AddPoint(Punkt(12))
      PsiThermObject.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.outside, Polygon, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
      'Randbedingung innen
      Dim Polygon5 As New CyMath.Geo2D.Poly2
      ' The inside boundary runs from the top of the pier's right face down to the origin, along
      ' the underside of the top rectangle and its right end, across to the m1 column, and down
      ' its outer face.
      Polygon5.AddPoint(Punkt(6))
      Polygon5.AddPoint(Punkt(1))
      Polygon5.AddPoint(Punkt(2))
      Polygon5.AddPoint(Punkt(3))
      Polygon5.AddPoint(Punkt(30))
      Polygon5.AddPoint(Punkt(31))
      PsiThermObject.CreateHeatBoundary(PlugIns.PsiTherm.BoundaryType.inside, Polygon5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
      Dim P1 As CyMath.Vector2 = Punkt(96)
      Dim P2 As CyMath.Vector2 = Punkt(97)
      ' U1 cuts horizontally through the pier at half the span. U2 cuts across all columns at
      ' minus half the span, from the outer m1 face to the outer m5 face.
      PsiThermObject.CreateUValueSection(P1, P2, "U1", Wirkungslaenge(1), 1)
      Dim p3 As CyMath.Vector2 = Punkt(98)
      Dim p4 As CyMath.Vector2 = Punkt(99)
      PsiThermObject.CreateUValueSection(p3, p4, "U2", Wirkungslaenge(2), 1)
      ' Values other than 0, 1 and 2 leave CalculationType as the new view set it.
      Select Case Berechnungsart
        Case 0, 1 'Lambda-Linie
          PsiThermObject.CalculationType = PlugIns.PsiTherm.eCalculationType.LambdaLine
        Case 2 'U+Lambda-Linie
          PsiThermObject.CalculationType = PlugIns.PsiTherm.eCalculationType.ULambdaLine
      End Select
      ' Both chains use a -0.2 offset, and each is labelled by its last argument.
      Masskette_einfuegen(PsiThermObject, Punkt(93), Punkt(92), -0.2, "AW")
      Masskette_einfuegen(PsiThermObject, Punkt(95), Punkt(94), -0.2, "AAW")
      Text_einfuegen(PsiThermObject, Punkt(90), My.Resources.Text_Beheizt)
      Text_einfuegen(PsiThermObject, Punkt(100), My.Resources.Name_Auswahl_45, CyGUI.Drawing.HAlignment.center)
      ' Insulation symbols are drawn over the lower m4 column, the m2 column and the band 33 to
      ' 36.
      Daemmung_einfuegen(PsiThermObject, Punkt(17), Punkt(20), Punkt(18), Punkt(19))
      Daemmung_einfuegen(PsiThermObject, Punkt(25), Punkt(28), Punkt(26), Punkt(27))
      Daemmung_einfuegen(PsiThermObject, Punkt(35), Punkt(36), Punkt(33), Punkt(34))
      ' Zoom and activation run while the view is complete; closing the form comes last.
      PsiThermObject.ZoomAll()
      CyCore.Application.OnMdiChildActivate(PsiThermObject.ParentView)
      Me.Close()
    End If
  End Sub
#End Region

#Region "Details - Setzen"

  ''' <summary>
  ''' Presets detail 50 with five material selectors, each with a thickness and two bounds, then
  ''' shows the preview for 50.
  ''' </summary>
  Private Sub Detail_50_Setzen()
    Dim MatNr As Integer
    Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial
    Berechungsart_Setzen(1, False, False, False, False, False, False)
    ' MatNr sets how many selectors and thickness boxes are activated and how many entries the
    ' loop below initialises.
    MatNr = 5
    Materialauswahl_aktivieren(MatNr)
    Materialdicke_aktivieren(MatNr)
    ' Selectors 1 and 3 both start from Material_Putz. Each FindMaterial result goes to its
    ' selector as it is.
    Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
    Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
    Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)
    Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
    Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
    ' Only entries 1 to MatNr are used; Material(0) and 6 to 10 stay Nothing.
    For i As Integer = 1 To MatNr
      Auswahl_Material(i).InitMaterialSelector(Material(i))
    Next
    ' In each call the first value lies between the other two, for example 0.3 between 0.24 and
    ' 0.6. Layers 4 and 5 are set to zero.
    Materialdicke_1_setzen(0.015, 0.005, 0.03)
    Materialdicke_2_setzen(0.3, 0.24, 0.6)
    Materialdicke_3_setzen(0.01, 0.005, 0.03)
    Materialdicke_4_setzen(0, 0, 0)
    Materialdicke_5_setzen(0, 0, 0)
    Vorlage_Vorschau(50)
  End Sub

#End Region

#Region "Details - Vorschau"
  Private Sub Detail_50_Vorschau()
    ' The path is written with backslashes and then converted to the platform separator.
    ' Image.FromFile throws if the file is missing.
    PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath + "\PlugIns\C1Assistent\Bild_50.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
  End Sub
#End Region

#Region "Details - Abmessungen"
  ''' <summary>
  ''' Computes the detail 50 points from the first three layer thicknesses, with the wall layers
  ''' centred on the concrete band.
  ''' </summary>
  Private Sub Detail_50_Abmessungen()
    Dim Pfeilerabstand As Double
    ' Same span rule as detail 45, using only three layers: three times the sum, at least 1.
    If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
      Pfeilerabstand = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
    Else
      Pfeilerabstand = 1
    End If
    ReDim Punkt(100), Wirkungslaenge(2)
    Dim Dicke_Beton As Double = 0.07
    ' Offset that centres the wall layers on the band from 0 to 0.07. Example: a total of 0.325
    ' gives 0.1625-0.035 = 0.1275. The wall top is then 0.07+0.1275 = 0.1975 and its bottom is
    ' 0.1975-0.325 = -0.1275, so the centre is at 0.035.
    Dim Schwerpunkt_Versatz As Double = ((CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) / 2) - (Dicke_Beton / 2)
    ' Punkt 1 to 4 lie at x = minus the span, on the layer boundaries from the wall bottom up
    ' through m3 and m2 to the top.
    Punkt(1) = New CyMath.Vector2(-Pfeilerabstand, +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
    Punkt(2) = New CyMath.Vector2(-Pfeilerabstand, +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
    Punkt(3) = New CyMath.Vector2(-Pfeilerabstand, +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text))
    Punkt(4) = New CyMath.Vector2(-Pfeilerabstand, +Dicke_Beton + Schwerpunkt_Versatz)
    Punkt(5) = New CyMath.Vector2(0, +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
    Punkt(6) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text), +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text))
    Punkt(7) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text), +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text))
    Punkt(8) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_1.Text), +Dicke_Beton + Schwerpunkt_Versatz)
    ' Punkt 9 to 12 and 15, 16 outline the band from y 0 to 0.07, running from x -m3 to plus the
    ' span.
    Punkt(9) = New CyMath.Vector2(0, 0)
    Punkt(10) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_1.Text), +Dicke_Beton)
    Punkt(11) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text), 0)
    Punkt(12) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text), +Dicke_Beton)
    ' Punkt 13 and 14 lie 0.01 to the right of Punkt 11 and 12.
    Punkt(13) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text) + 0.01, 0)
    Punkt(14) = New CyMath.Vector2(-CSng(Dicke_Material_3.Text) + 0.01, +Dicke_Beton)
    Punkt(15) = New CyMath.Vector2(0 + Pfeilerabstand, 0)
    Punkt(16) = New CyMath.Vector2(0 + Pfeilerabstand, +Dicke_Beton)
    ' Points at half the span on either side, for cuts through the band and through the wall.
    Punkt(17) = New CyMath.Vector2(Pfeilerabstand / 2, 0)
    Punkt(18) = New CyMath.Vector2(Pfeilerabstand / 2, +Dicke_Beton)
    Punkt(19) = New CyMath.Vector2(-Pfeilerabstand / 2, +Dicke_Beton + Schwerpunkt_Versatz - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text))
    Punkt(20) = New CyMath.Vector2(-Pfeilerabstand / 2, +Dicke_Beton + Schwerpunkt_Versatz)
    ' Reference points on the wall-top level: Punkt 31 and 32 coincide, and Punkt 34 lies below
    ' Punkt 5 at minus half the span.
    Punkt(30) = New CyMath.Vector2(Punkt(4).x, Punkt(4).y)
    Punkt(31) = New CyMath.Vector2(Punkt(5).x, Punkt(4).y)
    Punkt(32) = New CyMath.Vector2(Punkt(5).x, Punkt(4).y)
    Punkt(33) = New CyMath.Vector2(Punkt(16).x, Punkt(4).y)
    Punkt(34) = New CyMath.Vector2(Punkt(5).x, -Pfeilerabstand / 2)
    ' Anchor 0.3 above Punkt 8.
    Punkt(100) = New CyMath.Vector2(Punkt(8).x, Punkt(8).y + 0.3)
    Wirkungslaenge(1) = Pfeilerabstand
    Wirkungslaenge(2) = Pfeilerabstand
  End Sub
#End Region

End Class
