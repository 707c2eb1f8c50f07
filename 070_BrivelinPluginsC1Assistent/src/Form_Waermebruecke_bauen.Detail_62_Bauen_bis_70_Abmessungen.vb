' Implements the preview and build steps for thermal-bridge details 62 to 65 and the setup and
' geometry for detail 70 of this form. Each Setzen routine passes its detail number to
' Vorlage_Vorschau, and each Vorschau routine loads the matching PNG into PictureBox_Vorschau.
' Each Bauen routine reads the selected calculation type, runs its Abmessungen routine, then asks
' PsiTherm for a new view on the active view and closes the form once that succeeds.
' Detail_70_Setzen fills the material selectors and thickness limits. Detail_70_Abmessungen then
' turns the thickness text boxes into the form-level Punkt and Wirkungslaenge arrays, so it must
' run after the thickness boxes hold numbers.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyCore
Imports Torvolio.CyMath
Imports Torvolio.CyPlugIn
Imports Torvolio.CyGUI
Imports Torvolio.PrilaZo

Imports Brivelin.PlugIns.PsiTherm
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Global definitions"

#End Region

#Region "WB62 Aufsparrendämmung"
    Private Sub Detail_62_Bauen()
        Dim Berechnungsart As Integer

        ' GetItemData returns the item data of the selected entry, not the index itself, so
        ' reordering the combo box items does not change this value.
        Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_62_Abmessungen()

        Dim psiThermDet As IPsiDetailElement

        Dim targetView As IView = Application.ActiveView
        psiThermDet = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(targetView, 20)
        ' The view is only zoomed and activated, and the form only closed, when PsiTherm returns
        ' an object; if it returns Nothing the form stays open and nothing else happens.
        If psiThermDet Is Nothing = False Then
            psiThermDet.ZoomAll()
            Application.OnMdiChildActivate(psiThermDet.ParentView)
            Me.Close()
        End If

    End Sub
#End Region
#Region "WB63 Sparrendämmung"
    Private Sub Detail_63_Setzen()
        Vorlage_Vorschau(63)
    End Sub
    Private Sub Detail_63_Vorschau()
        ' The path is written with backslashes and then converted to the platform separator, so
        ' the same literal works where the separator differs; Image.FromFile throws if the file is
        ' missing and keeps it open while the image is in use.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_63.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    Private Sub Detail_63_Abmessungen()
    End Sub
    Private Sub Detail_63_Bauen()
        Dim Berechnungsart As Integer

        Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_63_Abmessungen()

        Dim psiThermDet As IPsiDetailElement

        Dim targetView As IView = Application.ActiveView
        psiThermDet = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(targetView, 20)
        If psiThermDet Is Nothing = False Then
            psiThermDet.ZoomAll()
            Application.OnMdiChildActivate(psiThermDet.ParentView)
            Me.Close()
        End If

    End Sub
#End Region
#Region "WB64 Aufsparrendämmung"
    Private Sub Detail_64_Setzen()
        Vorlage_Vorschau(64)
    End Sub
    Private Sub Detail_64_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_64.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    Private Sub Detail_64_Abmessungen()
    End Sub
    Private Sub Detail_64_Bauen()
        Dim Berechnungsart As Integer

        Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_64_Abmessungen()

        Dim psiThermDet As IPsiDetailElement

        Dim targetView As IView = Application.ActiveView
        psiThermDet = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(targetView, 20)
        If psiThermDet Is Nothing = False Then
            psiThermDet.ZoomAll()
            Application.OnMdiChildActivate(psiThermDet.ParentView)
            Me.Close()
        End If

    End Sub
#End Region
#Region "WB Detail 65 Sparrendämmung"
    Private Sub Detail_65_Setzen()
        Vorlage_Vorschau(65)
    End Sub
    Private Sub Detail_65_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_65.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    Private Sub Detail_65_Abmessungen()
    End Sub
    Private Sub Detail_65_Bauen()

        Dim Berechnungsart As Integer

        Berechnungsart = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        Detail_65_Abmessungen()

        Dim psiThermDet As IPsiDetailElement

        Dim targetView As IView = Application.ActiveView
        psiThermDet = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(targetView, 20)
        If psiThermDet Is Nothing = False Then
            psiThermDet.ZoomAll()
            Application.OnMdiChildActivate(psiThermDet.ParentView)
            Me.Close()
        End If

    End Sub
#End Region

    ' WB Detail 70 -------------------------------------
    Private Sub Detail_70_Setzen()
        Dim i As Integer
        ' Slots 1 to 8 match the numbering of Auswahl_Material and Dicke_Material_1 to 8; slots 0,
        ' 9 and 10 are left Nothing.
        Dim t_Material(0 To 10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, True)

        ' i carries the number of material rows used by this detail into the two enable calls
        ' before the loop below reuses it as a counter.
        i = 8

        Materialauswahl_aktivieren(i)
        Materialdicke_aktivieren(i)

        t_Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        t_Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        ' Layers 1 and 3 both look up Material_Putz, so each side of the masonry gets the same
        ' material.
        t_Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        t_Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        t_Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        t_Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        t_Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        t_Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Luftraum)

        For i = 1 To 8

            ' Each selector is initialised with the material of the same index, so the order of
            ' the FindMaterial lines decides which layer shows which material.
            Auswahl_Material(i).InitMaterialSelector(t_Material(i))

        Next i

        ' The numbers share the metre scale of the 0.25 Stutzen length used in
        ' Detail_70_Abmessungen; layer 6 passes two extra arguments, and layers 7 and 8 receive
        ' only zeros.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Materialdicke_4_setzen(0.05, 0.03, 0.1)
        Materialdicke_5_setzen(0.03, 0.03, 0.1)
        Materialdicke_6_setzen(0.18, 0.14, 0.3, 2, 0.01)
        Materialdicke_7_setzen(0, 0, 0)
        Materialdicke_8_setzen(0, 0, 0)

        ' The preview is requested only after materials and thicknesses are set, so it is built
        ' from the configured form.
        Vorlage_Vorschau(70)

    End Sub
    Private Sub Detail_70_Vorschau()
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_70.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
    Private Sub Detail_70_Abmessungen()
        ' Hoehe_Unterseite is three times the combined thickness of layers 1 to 3, but at least 1;
        ' for 0.01 + 0.3 + 0.015 = 0.325 the triple is 0.975, so it becomes 1, while a 0.6 wall
        ' gives 0.625 × 3 = 1.875. CSng parses with the current culture and throws on text that is
        ' not a number.
        Dim Hoehe_Unterseite As Double


        ' Festlegen der Wirkungslänge der Temperaturfaktoren
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
            Hoehe_Unterseite = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            Hoehe_Unterseite = 1
        End If

        ' ReDim without Preserve discards points from an earlier call; indices 27, 28, 47 to 49
        ' and 56 to 99 are never assigned here, and Wirkungslaenge(0) is unused.
        ReDim Punkt(0 To 100)
        ReDim Wirkungslaenge(0 To 2)

        ' Punkte festlegen
        ' ****************
        Dim Stutzen_D6 As Double = 0.25      ' Stutzen 25cm

        ' Rollladentasche
        Dim Versatz_Tasche As Double = 0.07
        ' Wert_Rollladennische is divided by 100 while the thicknesses are used directly, so it is
        ' read on a scale a hundred times finer; for layer 3 = 0.015 and a niche value of 20 the
        ' opening is 0.015 + 0.05 + 0.2 = 0.265.
        Dim Oeffnung_Tasche As Double = CSng(Dicke_Material_3.Text) + 0.05 + CSng(Wert_Rollladennische.Text) / 100

        ' x = 0 is the face of layer 1, and layers 1, 2 and 3 follow toward negative x; y = 0 is
        ' the top of layer 4, and layers 4, 5 and 6 follow downward. Points 1 to 4 mark each layer
        ' boundary on the top edge at y = Hoehe_Unterseite.
        Punkt(1) = New Vector2(0, Hoehe_Unterseite)
        Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), Hoehe_Unterseite)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Hoehe_Unterseite)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Hoehe_Unterseite)

        ' Points 5 to 8 repeat those x boundaries at the underside of layers 4 and 5; with 0.05
        ' and 0.03 they lie at y = -0.08.
        Punkt(5) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

        ' Points 9 and 10 sit 0.12 and 0.07 past the boundary between layers 2 and 3, toward layer
        ' 1.
        Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.12, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.07, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

        ' Achtung beim Wärmeeinfluss zum knick achten, Mantellinien 1 und 2 als Lösung könnten auch im selben Punkt liegen, dies vermeiden!
        Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))

        ' Points 11 to 17 lie on the underside of layer 6, reusing the x positions of the upper
        ' row plus the 0.07 and 0.12 offsets.
        Punkt(12) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(13) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.07, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(14) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.12, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))

        Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - 0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.05)

        Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(17) = New Vector2(0.0#, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        ' Points 18 to 23 are Stutzen_D6 below the underside of layer 6; 15, 21 and 22 are pulled
        ' 0.05 inward from their neighbours.
        Punkt(18) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6)
        Punkt(19) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6)
        Punkt(20) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6)
        Punkt(21) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.05)

        Punkt(22) = New Vector2(-CSng(Dicke_Material_1.Text) - 0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 + 0.05)
        Punkt(23) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6)
        ' Points 24 and 26 reach a further layer-1 thickness below the Stutzen row.
        Punkt(24) = New Vector2(0.0#, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 - CSng(Dicke_Material_1.Text))

        ' Points 25, 29 and 31 share x = outer face of layer 3 + Oeffnung_Tasche, and 26, 30 and
        ' 32 lie Versatz_Tasche (0.07) further on; 31 and 32 extend down by another
        ' Hoehe_Unterseite.
        Punkt(25) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 + 0.05)
        Punkt(26) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche + Versatz_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 - CSng(Dicke_Material_1.Text))

        Punkt(29) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6)
        Punkt(30) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche + Versatz_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6)
        Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 - CSng(Dicke_Material_1.Text) - Hoehe_Unterseite)
        Punkt(32) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche + Versatz_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 - CSng(Dicke_Material_1.Text) - Hoehe_Unterseite)

        ' Points 33, 34, 39 and 40 form the far edge at x = Hoehe_Unterseite, level with 17, 5, 37
        ' and 35 in turn.
        Punkt(33) = New Vector2(Hoehe_Unterseite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(34) = New Vector2(Hoehe_Unterseite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))

        ' Punkt 35 und 36 fuer die Darstellung des Rahmens
        Punkt(35) = New Vector2(0.0#, 0.0#)
        ' Points 36 and 38 lie 0.02 beside 35 and 37 at the top and bottom of layer 4.
        Punkt(36) = New Vector2(0.02, 0)
        Punkt(37) = New Vector2(0.0#, -CSng(Dicke_Material_4.Text))
        Punkt(38) = New Vector2(0.02, -CSng(Dicke_Material_4.Text))

        Punkt(39) = New Vector2(Hoehe_Unterseite, -CSng(Dicke_Material_4.Text))
        Punkt(40) = New Vector2(Hoehe_Unterseite, 0.0#)

        ' Points 41 to 44 lie halfway along the top and bottom extents, at Hoehe_Unterseite / 2
        ' from their edges.
        Punkt(41) = New Vector2(0.0#, Hoehe_Unterseite / 2)
        Punkt(42) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Hoehe_Unterseite / 2)
        Punkt(43) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche + Versatz_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 - CSng(Dicke_Material_1.Text) - Hoehe_Unterseite / 2)

        Punkt(44) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Oeffnung_Tasche, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Stutzen_D6 - CSng(Dicke_Material_1.Text) - Hoehe_Unterseite / 2)

        ' Points 45 and 46 copy coordinates from 15, 16 and 23, so they must be set after those
        ' points.
        Punkt(45) = New Vector2(Punkt(15).x, Punkt(16).y)
        Punkt(46) = New Vector2(Punkt(15).x, Punkt(23).y)

        ' Springen zu Kotenanbringungen
        Punkt(50) = New Vector2(Punkt(4).x, Punkt(24).y)
        Punkt(51) = New Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(52) = New Vector2(Punkt(4).x, Punkt(31).y)
        Punkt(53) = New Vector2(Punkt(4).x, Punkt(24).y)
        Punkt(54) = New Vector2(Hoehe_Unterseite / 2, Punkt(41).y)
        Punkt(55) = New Vector2(Hoehe_Unterseite / 2, Punkt(43).y)

        ' Point 100 lies 0.3 above point 1.
        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)

        ' Wirkungslängen der Temperaturfaktorkurven. Werden benötigt um richtige Temperaturen zu bekommen

        Wirkungslaenge(1) = Hoehe_Unterseite + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) + Stutzen_D6 + CSng(Dicke_Material_1.Text)
        ' The second length is the top extent alone, equal to the y of points 1 to 4.
        Wirkungslaenge(2) = Hoehe_Unterseite

    End Sub


End Class
