Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Torvolio.CyCore
Imports Brivelin.PlugIns
Imports Brivelin.PlugIns.PsiTherm
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region " Detail_55 - Fußboden an Innenwand "

    'Deklaration der Detail_55-spezifischen Globalen Objekte:-------------------------------------------------------------------------
    'ACHTUNG: Namen sollten per "Bearbeiten" - "Ersetzen" + Option: Gesamte Projektmappe durchsuchen" gefunden werden -------------------------------------------------------------------------
    'sonstige Globale Variablen:

    'Funktion Detail_55_Abmessungen berechnet die Abmessungen von Detail_55
    'und legt die Punkte (Punkt()) fest:
    Private Sub Detail_55_Abmessungen()

        'Breite Last Material_1
        Dim Breite As Double
        ' Breite is three times the sum of the five entered thicknesses, but never below 1. The
        ' Detail_60 defaults give 0.01+0.3+0.015+0.05+0.03 = 0.405, times 3 = 1.215, so Breite =
        ' 1.215; a sum of 0.3 gives 0.9, so Breite = 1. CSng reads the Text with the current
        ' culture, and non-numeric text throws here before any point is set.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 > 1 Then ' wenn alle Dicken größer 1m definiert wurden
            Breite = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)) * 3 'wird für die Wirkungslänge U-Wert Messung definiert
        Else                                                                                                                                                                                                                                'wenn nicht benutze die Breite für Länge größenordnung 1m
            Breite = 1
        End If

        'Definieren aller Variablen zu Materialen 
        Dim h_d As Double = 0.07  'Höhe Decke 
        ' These sizes are fixed in metres and do not follow the entered thicknesses.
        Dim Override As Double = 0.02   'Breite Überstand
        Dim Override_Belag As Double = 0.08  'Breite Überstand Kragen des Belages
        Dim Dicke_Daemmung As Double = 0.03  'Dicke der Dämmung

        ' ReDim drops all points from an earlier call. Index 0 and the indices from 35 to 89 and
        ' 91 stay Nothing; 100 is the highest index used.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        'Koordinaten Punkte festlegen
        Punkt(1) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(2) = New Torvolio.CyMath.Vector2(0, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        ' Punkt(3) and Punkt(8) are the same coordinate, so the 0.02 m strip and the slab meet at
        ' this corner.
        Punkt(3) = New Torvolio.CyMath.Vector2(0, 0 + h_d)
        Punkt(4) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d)

        Punkt(5) = New Torvolio.CyMath.Vector2(0, 0)
        Punkt(6) = New Torvolio.CyMath.Vector2(Breite, 0)
        Punkt(7) = New Torvolio.CyMath.Vector2(Breite, 0 + h_d)
        Punkt(8) = New Torvolio.CyMath.Vector2(0, 0 + h_d)

        Punkt(9) = New Torvolio.CyMath.Vector2(0 - Override - Override_Belag, 0 + h_d - CSng(Dicke_Material_4.Text))
        Punkt(10) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d - CSng(Dicke_Material_4.Text))
        Punkt(11) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d)
        Punkt(12) = New Torvolio.CyMath.Vector2(0 - Override - Override_Belag, 0 + h_d)

        Punkt(13) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text))
        Punkt(14) = New Torvolio.CyMath.Vector2(0 - Override - Override_Belag, 0 + h_d - CSng(Dicke_Material_4.Text))
        Punkt(15) = New Torvolio.CyMath.Vector2(0 - Override - Override_Belag, 0 + h_d)
        Punkt(16) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d)

        Punkt(17) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d)
        ' Layer 5 reaches 0.03 past x = 0 onto the top of the slab. Punkt(18) is where the upper
        ' boundary passes from this layer to the slab surface.
        Punkt(18) = New Torvolio.CyMath.Vector2(0 + Dicke_Daemmung, 0 + h_d)
        Punkt(19) = New Torvolio.CyMath.Vector2(0 + Dicke_Daemmung, 0 + h_d + CSng(Dicke_Material_5.Text))
        Punkt(20) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d + CSng(Dicke_Material_5.Text))

        Punkt(21) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text))
        Punkt(22) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text))
        Punkt(23) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d - CSng(Dicke_Material_4.Text))
        Punkt(24) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text))

        Punkt(25) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(26) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(27) = New Torvolio.CyMath.Vector2(0 - Override, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text))
        Punkt(28) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text))

        Punkt(29) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_1.Text))
        ' Material 1 forms an L. It runs d1 below layers 2 to 4 from -Breite to x = d1, then rises
        ' at x = 0..d1 up to y = 0, under the slab edge. With the defaults its bottom edge lies at
        ' 0.07-0.365-0.01 = -0.305.
        Punkt(30) = New Torvolio.CyMath.Vector2(0 + CSng(Dicke_Material_1.Text), 0 + h_d - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(31) = New Torvolio.CyMath.Vector2(0 + CSng(Dicke_Material_1.Text), 0)
        Punkt(32) = New Torvolio.CyMath.Vector2(0, 0)
        Punkt(33) = New Torvolio.CyMath.Vector2(0, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))
        Punkt(34) = New Torvolio.CyMath.Vector2(0 - Breite, 0 + h_d - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_2.Text))

        'Punkte für Texte festlegen
        Punkt(90) = New Torvolio.CyMath.Vector2(Punkt(30).x - 0.1, Punkt(30).y - 0.2)

        'Punkte für MaßKette festlegen
        'Punkt(90)&Punkt(91) wird für Titel benutzt
        Punkt(92) = New Torvolio.CyMath.Vector2(Breite, Punkt(19).y)          'Masskette 1-Untersicht unter Beplankung
        ' Chain 1 spans 0 to Breite and chain 2 spans -Breite to 0. Both run along the top of
        ' layer 5, and both are drawn with an offset of -0.2.
        Punkt(93) = New Torvolio.CyMath.Vector2(0, Punkt(19).y)           'Masskette 1-Untersicht unter Beplankung
        Punkt(94) = New Torvolio.CyMath.Vector2(0, Punkt(19).y)           'Masskette 2-Untersicht unterhalb Betonrippe
        Punkt(95) = New Torvolio.CyMath.Vector2(0 - Breite, Punkt(19).y)        'Masskette 2-Untersicht unterhalb Betonrippe
        Punkt(96) = New Torvolio.CyMath.Vector2(0 + Breite / 2, 0)        'U-Wert 1 unterhalb Betondecke 1
        Punkt(97) = New Torvolio.CyMath.Vector2(0 + Breite / 2, 0 + h_d)        'U-Wert 1 unterhalb Betondecke 2
        Punkt(98) = New Torvolio.CyMath.Vector2(0 - Breite / 2, Punkt(30).y)        'U-Wert 2  Dämmung oberhalb Fußboden/Estrich 1
        Punkt(99) = New Torvolio.CyMath.Vector2(0 - Breite / 2, Punkt(19).y)        'U-Wert 2 unterhalb Dämmung
        Punkt(100) = New Torvolio.CyMath.Vector2(0, Punkt(19).y + 0.3)

        'Wirkungslaengen der U-Wert Messungen festlegen
        Wirkungslaenge(1) = Breite '1m unter undichter Calc reichen aus!
        ' Both sections use Breite as their length, so each is at least 1.
        Wirkungslaenge(2) = Breite '1m reichen aus!

    End Sub

    'Funktion Detail_55_Bauen baut Detail_55:
    Private Sub Detail_55_Bauen()
        Dim Berechnungstyp As Integer = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        'Abmessungen aller Punkte festlegen:
        'muss vor Berechnungsart-Zuweisung, weil es zur Prüfung -
        'ob alle Daten größer 1 sind notwendig ist
        Call Detail_55_Abmessungen()

        'Berechnungsart   ---------------------------------------------------------------------------------------------------
        Dim CView As IView = Torvolio.CyCore.Application.ActiveView
        ' The view is created only after Detail_55_Abmessungen has run, so a bad thickness throws
        ' before any simulation view exists.
        Dim thermView As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(CView, 20)
        ' If no view is created, the method returns without closing the dialog, so the entries
        ' stay in place.
        If thermView Is Nothing Then Return

        'Bereiche konstruieren (AECMaterial = Auswahl_Material())

        'Baufugen   -----------------------------------------------------------------------------------------------------
        'Definieren der jeweiligen Bereiche
        'Temperatur- und Rs-Felder werden erst später definiert 
        'und sind anders als im Code oben! Die Reihenfolge der Felder änder sich 


        'Mauerwerk_2_712x316 (Fußboden/Estrich)
        Dim p30 As New Poly2
        p30.AddPoint(Punkt(29))
        p30.AddPoint(Punkt(30))
        p30.AddPoint(Punkt(31))
        p30.AddPoint(Punkt(32))
        p30.AddPoint(Punkt(33))
        p30.AddPoint(Punkt(34))
        ' For the areas built from Dicke_Material_1 to Dicke_Material_5, selector n always belongs
        ' to thickness n: p30 is 1, p28 is 2, p26 is 3, p14 is 4 and p18 is 5. Changing a selector
        ' index without changing the matching thickness would put the wrong material on a layer.
        Dim Material_p30 As IAECMaterial = Auswahl_Material(1).AecMaterial
        thermView.CreateHeatArea(p30, Material_p30, False)

        'Mauerwerk_2_712x316 (Wand Betonrippe links mit Beplankung)
        Dim p14 As New Poly2
        p14.AddPoint(Punkt(13))
        p14.AddPoint(Punkt(14))
        p14.AddPoint(Punkt(15))
        p14.AddPoint(Punkt(16))
        Dim Material_p14 As IAECMaterial = Auswahl_Material(4).AecMaterial
        thermView.CreateHeatArea(p14, Material_p14, False, PsiTherm.eMeshDensity.Normal)

        'Mauerwerk_2_712x316 (Fußboden/Estrich)
        Dim p18 As New Poly2
        p18.AddPoint(Punkt(17))
        p18.AddPoint(Punkt(18))
        p18.AddPoint(Punkt(19))
        p18.AddPoint(Punkt(20))
        Dim Material_p18 As IAECMaterial = Auswahl_Material(5).AecMaterial
        thermView.CreateHeatArea(p18, Material_p18, False)

        'Mauerwerk_2_712x316 (Betonrippe links)
        Dim p26 As New Poly2
        p26.AddPoint(Punkt(21))
        p26.AddPoint(Punkt(22))
        p26.AddPoint(Punkt(23))
        p26.AddPoint(Punkt(24))
        Dim Material_p26 As IAECMaterial = Auswahl_Material(3).AecMaterial
        thermView.CreateHeatArea(p26, Material_p26, False)

        'Mauerwerk_2_712x316 (Hohlkasten)
        Dim p28 As New Poly2
        p28.AddPoint(Punkt(25))
        p28.AddPoint(Punkt(26))
        p28.AddPoint(Punkt(27))
        p28.AddPoint(Punkt(28))
        Dim Material_p28 As IAECMaterial = Auswahl_Material(2).AecMaterial
        thermView.CreateHeatArea(p28, Material_p28, False, PsiTherm.eMeshDensity.Normal)

        'Mauerwerk_2_712x316 (Wand Betonrippe rechts)
        Dim p10 As New Poly2
        p10.AddPoint(Punkt(9))
        p10.AddPoint(Punkt(10))
        p10.AddPoint(Punkt(11))
        p10.AddPoint(Punkt(12))
        ' Selectors 6, 7 and 8 are used on areas of fixed size: Override_Belag, Override and h_d.
        ' No thickness field changes them.
        Dim Material_p10 As IAECMaterial = Auswahl_Material(6).AecMaterial
        thermView.CreateHeatArea(p10, Material_p10, False, PsiTherm.eMeshDensity.Normal)

        'Mauerwerk_2_712x316 (Decke)
        Dim p02 As New Poly2
        p02.AddPoint(Punkt(1))
        p02.AddPoint(Punkt(2))
        p02.AddPoint(Punkt(3))
        p02.AddPoint(Punkt(4))
        Dim Material_p02 As IAECMaterial = Auswahl_Material(7).AecMaterial
        thermView.CreateHeatArea(p02, Material_p02, False)

        'Mauerwerk_2_712x316 (Abdichtung)
        Dim p06 As New Poly2
        p06.AddPoint(Punkt(5))
        p06.AddPoint(Punkt(6))
        p06.AddPoint(Punkt(7))
        p06.AddPoint(Punkt(8))
        Dim Material_p06 As IAECMaterial = Auswahl_Material(8).AecMaterial
        ' Only the slab area is meshed Fine; the others are meshed Normal or with the default
        ' call.
        thermView.CreateHeatArea(p06, Material_p06, False, PsiTherm.eMeshDensity.Fine, True)

        'Definieren Innen-/Außentemperaturfelder
        'Außentemperatur (Bereich oberhalb Dämmung)
        Dim clusterBoundaryBottom As New Poly2
        clusterBoundaryBottom.AddPoint(Punkt(20))
        clusterBoundaryBottom.AddPoint(Punkt(19))
        clusterBoundaryBottom.AddPoint(Punkt(18))
        ' The boundary runs along the top of layer 5 and then along the rest of the slab top to x
        ' = Breite. Both lie on y = h_d + d5 and y = h_d.
        clusterBoundaryBottom.AddPoint(Punkt(7))
        thermView.CreateHeatBoundary(PsiTherm.BoundaryType.outside, clusterBoundaryBottom, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

        'Innentemperatur (auch *P31] bis [P36])
        Dim clusterBoundaryRight As New Poly2
        clusterBoundaryRight.AddPoint(Punkt(29))
        clusterBoundaryRight.AddPoint(Punkt(30))
        clusterBoundaryRight.AddPoint(Punkt(31))
        ' The boundary runs along the bottom of material 1, up its right edge to y = 0, and along
        ' the slab underside to x = Breite.
        clusterBoundaryRight.AddPoint(Punkt(6))
        thermView.CreateHeatBoundary(PsiTherm.BoundaryType.inside, clusterBoundaryRight, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

        'U-Wert Flächen konstruieren - ULib - LSHB

        'Material_ohne_RSE (Decke)
        Call thermView.CreateUValueSection(Punkt(96), Punkt(97), "U1", Wirkungslaenge(1))

        ' U2 is placed at x = -Breite/2, from the bottom of material 1 to the top of layer 5, so
        ' it crosses all five entered layers. U1 crosses only the slab at x = +Breite/2.
        Call thermView.CreateUValueSection(Punkt(98), Punkt(99), "U2", Wirkungslaenge(2))

        'Berechnungsart  -----------------------------------------------------------------------------------------------
        Select Case Berechnungstyp
            ' Item data 0 and 1 both select the simple check. Any value other than 0 to 2 leaves
            ' the view's calculation type unchanged.
            Case 0, 1
                thermView.CalculationType = PsiTherm.eCalculationType.SimpleHeatBridgeCheck
            Case 2
                thermView.CalculationType = PsiTherm.eCalculationType.UValueCalculation
        End Select

        'Dimensionieren-----------------------------------------------------------------------------------------

        'Masskette erstellen (MasskettenAnfangspunkte, MasskettenEndepunte, Masskettenname, Masskettenposition, Anzahl Isothermen (für Innentemperatur-Felder), 
        ' Unterschied zwischen den Isothermen, optional: alle Isothermen symetrisch zur Masskette, gerundete Linien, optional: Inversion, )

        'Masskette 1 unterhalb Gipskartonbeplankung
        Call Masskette_einfuegen(thermView, Punkt(93), Punkt(92), -0.2, "AW")

        'Masskette 2 unterhalb Betonrippe
        Call Masskette_einfuegen(thermView, Punkt(95), Punkt(94), -0.2, "AAW")

        'Textfeld erzeugen
        Call Text_einfuegen(thermView, Punkt(90), My.Resources.Text_Beheizt)

        'Name einfügen 
        'Auswahlname einfügen:
        Call Text_einfuegen(thermView, Punkt(100), My.Resources.Name_Auswahl_55, Torvolio.CyGUI.Drawing.HAlignment.Center)

        'Dämmung Einfügen
        Call Daemmung_einfuegen(thermView, Punkt(13), Punkt(14), Punkt(16), Punkt(15))
        ' In each of the three calls, the first two points run along the long edge of the strip.
        ' For this vertical 0.02 m strip that edge is vertical, so the point order differs from
        ' the calls around it.
        Call Daemmung_einfuegen(thermView, Punkt(4), Punkt(1), Punkt(3), Punkt(2))
        Call Daemmung_einfuegen(thermView, Punkt(25), Punkt(26), Punkt(28), Punkt(27))

        thermView.ZoomAll()
        Torvolio.CyCore.Application.OnMdiChildActivate(thermView.ParentView)
        ' The form is closed last, after the view is zoomed and activated.
        Me.Close()

    End Sub

#End Region

#Region " Detail_60 "

    'Funktion Detail_60_Setzen setzt die Voreinstellungen von Detail_60:-------------------------------------------------
    Private Sub Detail_60_Setzen()

        'gemeinsamen Lokalen Variablen deklarieren  

        'Materialdeklarierung - Baufuge
        Dim Material_Voreinstellung(10) As IAECMaterial

        'Berechnungsart/Baufuge/Bereich Voreinstellung -----------------------------------------------------------------------------------------------------------------------

        '' Berechnungsart Setzen (combo, label, combo, textox, txtbox, combobox)
        Call Berechungsart_Setzen(1, False, False, False, False, False, False)

        'Baufuge/Bereich Materialnummer setzen:
        Dim Materialnummer As Integer = 7
        ' The same number 7 enables the selectors, sets the thickness fields and bounds the loop
        ' below, so these three must stay in step.
        Call Materialauswahl_aktivieren(Materialnummer)

        'Baufuge/Bereich Dicke der Materialliste setzen:
        Call Materialdicke_aktivieren(Materialnummer)

        'Voreinstellungen der einzelnen Materialien ---------------------------------------------------------------------------------------------------------------
        Material_Voreinstellung(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material_Voreinstellung(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material_Voreinstellung(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        Material_Voreinstellung(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material_Voreinstellung(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material_Voreinstellung(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material_Voreinstellung(7) = AECManager.MaterialDatabase.FindMaterial(Material_Fenster)
        ' The loop reads Auswahl_Material(1) to (7). Auswahl_Material therefore needs at least
        ' eight entries, and Material_Voreinstellung entries 8 to 10 are never used.
        For i As Integer = 1 To Materialnummer
            Auswahl_Material(i).InitMaterialSelector(Material_Voreinstellung(i))
        Next

        'Dicke der Materialien für die jeweilige Baufuge/Berechnungsart festlegen
        Call Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Call Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Call Materialdicke_3_setzen(0.015, 0.005, 0.03)
        Call Materialdicke_4_setzen(0.05, 0.03, 0.1)
        Call Materialdicke_5_setzen(0.03, 0.03, 0.1)
        Call Materialdicke_6_setzen(0.18, 0.14, 0.3, 2, 0.01)
        Call Materialdicke_7_setzen(0, 0, 0)

        'Voreinstellung oder Materialänderung abholen und Vorschau senden
        Call Vorlage_Vorschau(60)

    End Sub

    'Funktion Detail_60_Vorschau zeigt die Vorschau von Detail_60 an
    Private Sub Detail_60_Vorschau()
        ' The file is resolved under the application directory. Image.FromFile throws if it is
        ' missing and keeps the file locked while the image is in use.
        PictureBox_Vorschau.Image = System.Drawing.Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_60.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

End Class
