' Sets up and builds two thermal bridge templates, 102006 and 102007, on this form. For each
' template, a Setzen method fixes the calculation-type options and calls the activation routines
' with the template's material count. It also fills the material selectors from the material
' database, presets the thickness fields and requests the preview. A Vorschau method loads the
' template's PNG into PictureBox_Vorschau, and an Abmessungen method parses the thickness text
' fields and rebuilds the shared Punkt and Wirkungslaenge arrays. Detail_102006_Bauen calls its
' Abmessungen first, then reads only those arrays to draw areas, boundaries, U-value sections,
' dimension chains, texts and flags into a new PsiTherm view before closing the form.
Imports System

Imports Infragistics.Win.UltraWinToolbars
Imports System.Xml.XPath
Imports System.Xml.Serialization

Imports DevComponents.DotNetBar

Imports Microsoft.VisualBasic.Compatibility.VB6

Imports CyCore = Torvolio.CyCore
Imports CyGUI = Torvolio.CyGUI
Imports CyMath = Torvolio.CyMath
Imports CyUtil = Torvolio.PrilaZo

Imports CyAEC = Torvolio.CaltaRa

Imports CyPsiTherm = Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "********** Variablen **********"

    'variable für die Randbedingungen

    'Variable für die Punkte
#End Region

#Region "Details der Wärmebrücken"
#Region "Detail_102006_Setzen"
    ''' <summary>
    ''' Prepares the form for template 102006 with seven materials, then asks for the preview of
    ''' number 102006.
    ''' </summary>
    Private Sub Detail_102006_Setzen()
#Region "Unterer Bereich"

        ' Lokale Deklarationen
        ' =================================================================================================
        ' Die angegebenen Werte gelten für: Parameter = 1
        Dim AnzahlMaterialien As Integer
        ' Indices 0 to 10 exist, but only 1 to AnzahlMaterialien are filled, so slot k lines up
        ' with selector Auswahl_Material(k).
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' Objekteigenschaften zuweisen
        ' =================================================================================================
        ' Berechnungsart setzen
        Call Berechungsart_Setzen(2, False, False, False, True, False, False)

        ' Anzahl der Materialauswahlen und Materialdicken-Felder setzen
        AnzahlMaterialien = 7

        ' Materialauswahlen aktivieren
        Call Materialauswahl_aktivieren(AnzahlMaterialien)

        ' Materialdicken-Felder aktivieren
        Call Materialdicke_aktivieren(AnzahlMaterialien)

        ' Material Aufbau
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_Multipor_WA)
        Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Putz)

        'Materialauswahlen initialisieren
        For counter = 1 To AnzahlMaterialien
            ' Selector k receives Material(k); selector 0 is not touched here, although
            ' Detail_102006_Bauen later reads it for Material_9.
            Auswahl_Material(counter).InitMaterialSelector(Material(counter))
        Next

        ' Material Dicke
        Materialdicke_1_setzen(0.05, 0.03, 0.15) 'Estrich
        ' Each thickness call passes three numbers where the first lies between the other two,
        ' e.g. field 3 gets 0.18 bounded by 0.1 and 0.3.
        Materialdicke_2_setzen(0.05, 0.03, 0.2) 'Dämmung
        Materialdicke_3_setzen(0.18, 0.1, 0.3) 'Stahlbeton
        Materialdicke_4_setzen(0.05, 0.03, 0.2) 'Dämmung
        Materialdicke_5_setzen(0.175, 0.1, 0.6) 'Ytong WM
        Materialdicke_6_setzen(0.1, 0.03, 0.3) 'Multpor WA 20
        Materialdicke_7_setzen(0.015, 0.005, 0.05) 'Putz

        ' Anzeige der Vorlage
        Vorlage_Vorschau(102006)
#End Region
    End Sub
#End Region

#Region "Detail_102006_Vorschau"
    ''' <summary>
    ''' Shows the 102006 template image in PictureBox_Vorschau.
    ''' </summary>
    Private Sub Detail_102006_Vorschau()
        ' Lokale Deklarationen
        ' ======================================================================
        Dim Bildverweis As String
        ' The path is written with backslashes and then converted to the platform separator, so on
        ' Windows the Replace changes nothing and elsewhere it still yields a usable path.
        Bildverweis = (My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_102006.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        ' Bitmap.FromFile throws if the PNG is absent or unreadable, and nothing here catches
        ' that, so the exception goes to the caller.
        PictureBox_Vorschau.Image = System.Drawing.Bitmap.FromFile(Bildverweis)
    End Sub
#End Region

#Region "102006_Abmessungen"
    ''' <summary>
    ''' Turns the seven thickness fields into corner coordinates. y = 0 is the top of the floor
    ''' build-up, with the wall rising to positive y. x = 0 is the inner wall face, with the wall
    ''' layers at negative x and the floor at positive x. Every point and both effective lengths are
    ''' rewritten on each call, so this must run before anything reads Punkt or Wirkungslaenge.
    ''' </summary>
    Private Sub Detail_102006_Abmessungen()

        ' Lokale Deklarationen
        ' =================================================================================================
        Dim Aufbau1 As Double
        Dim Aufbau2 As Double
        Dim Aufbau3 As Double
        Dim Aufbau4 As Double
        Dim Aufbau7 As Double
        Dim AufbauDaemmung As Double
        Dim AufbauPutz As Double
        Dim BauteilbreiteHalb As Double

        'Materialdicken zuweisen 
        Aufbau1 = CSng(Dicke_Material_1.Text) 'Estrich
        ' CSng parses with the current culture and throws InvalidCastException on non-numeric
        ' text. The Single result is then widened to Double, so 0.175 arrives as about
        ' 0.17499999701976776.
        Aufbau2 = CSng(Dicke_Material_2.Text) 'Dämmung
        Aufbau3 = CSng(Dicke_Material_3.Text) 'Stahlbeton
        Aufbau4 = CSng(Dicke_Material_4.Text) 'Dämmung
        ' The wall layers come from fields 5, 6 and 7: AufbauDaemmung is the innermost (x from 0
        ' to -field 5), AufbauPutz the middle one and Aufbau7 the outermost.
        AufbauDaemmung = CSng(Dicke_Material_5.Text) 'Ytong WM
        AufbauPutz = CSng(Dicke_Material_6.Text) 'Multipor WA
        Aufbau7 = CSng(Dicke_Material_7.Text) 'Putz
        ' The modelled length of both legs is three times the total wall thickness, but never
        ' below 1. Defaults give 0.175 + 0.1 + 0.015 = 0.29, times 3 is 0.87, so 1 is used; with
        ' field 5 at 0.3 the sum 0.415 gives 1.245.
        If (AufbauDaemmung + AufbauPutz + Aufbau7) * 3 > 1 Then
            BauteilbreiteHalb = (AufbauDaemmung + AufbauPutz + Aufbau7) * 3
        Else
            BauteilbreiteHalb = 1
        End If

        'Setzen der Punkte
        ReDim Punkt(200)
        ' ReDim without Preserve drops every earlier point, so indices not set below keep their
        ' default value. Punkt holds 0 to 200 and Wirkungslaenge 0 to 2, and index 0 is unused in
        ' both.
        ReDim Wirkungslaenge(2)

        'Punkte Dämmung
        Punkt(1) = New CyMath.Vector2(0, 0)
        ' Points 1 to 4 bound the floor build-up of depth Aufbau1 + Aufbau2, from x = 0 to
        ' BauteilbreiteHalb.
        Punkt(2) = New CyMath.Vector2(0, 0 - Aufbau1 - Aufbau2)
        Punkt(3) = New CyMath.Vector2(BauteilbreiteHalb, 0)
        Punkt(4) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2)
        ' Points 5 to 8 sit 0.02 in from the wall face and split off a narrow vertical edge strip
        ' through the screed and the second layer.
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, 0 - Aufbau1)
        ' Points 7 and 10 lie at half the depth of the second layer; Bauen passes them, with that
        ' layer's corners, to Daemmung_einfuegen.
        Punkt(7) = New CyMath.Vector2(0.02, 0 - Aufbau1 - Aufbau2 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, 0 - Aufbau1 - Aufbau2)
        Punkt(9) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1)
        Punkt(10) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2 / 2)

        'Punkte Innenwand
        Punkt(20) = Punkt(2)

        ' Innermost wall layer, from x = 0 to -AufbauDaemmung, rising from the floor underside at
        ' -(Aufbau1 + Aufbau2) to BauteilbreiteHalb.
        Punkt(21) = New CyMath.Vector2(0 - AufbauDaemmung, 0 - Aufbau1 - Aufbau2)
        Punkt(22) = New CyMath.Vector2(0 - AufbauDaemmung, BauteilbreiteHalb)
        Punkt(23) = New CyMath.Vector2(0, BauteilbreiteHalb)

        'Punkte Decke
        Punkt(30) = Punkt(21) 'Hilfpunkt für die Masskette
        ' Middle wall layer, from -AufbauDaemmung to -(AufbauDaemmung + AufbauPutz); points 30 and
        ' 33 copy 21 and 22, so it shares the innermost layer's outer edge exactly.
        Punkt(31) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz, 0 - Aufbau1 - Aufbau2)
        Punkt(32) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz, BauteilbreiteHalb)
        Punkt(33) = Punkt(22)

        'Punkte Außendämmung
        Punkt(40) = Punkt(31)
        ' Outer wall layer of thickness Aufbau7; its outer face at -(AufbauDaemmung + AufbauPutz +
        ' Aufbau7) is where the outside boundary and the U1 section end.
        Punkt(41) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz - Aufbau7, 0 - Aufbau1 - Aufbau2)
        Punkt(42) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz - Aufbau7, BauteilbreiteHalb)
        Punkt(43) = Punkt(32)

        'Punkte Mauerwerk
        Punkt(50) = Punkt(4)
        Punkt(51) = Punkt(2)
        ' Points 52 and 53 step in by Aufbau4 from the middle layer's outer face and go down the
        ' full slab depth Aufbau3. They form the notch that Polygon_16 fills and Polygon_11 wraps
        ' around.
        Punkt(52) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz + Aufbau4, 0 - Aufbau1 - Aufbau2)
        Punkt(53) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz + Aufbau4, 0 - Aufbau1 - Aufbau2 - Aufbau3)
        Punkt(54) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz, 0 - Aufbau1 - Aufbau2 - Aufbau3)
        ' The region below the slab reaches a fixed 0.8 below its underside, and point 56 closes
        ' it back at x = 0.
        Punkt(55) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz, 0 - Aufbau1 - Aufbau2 - Aufbau3 - 0.8)
        Punkt(56) = New CyMath.Vector2(0, 0 - Aufbau1 - Aufbau2 - Aufbau3 - 0.8)
        ' Points 57 to 59 form a downstand whose far edge is 0.4 out from the middle layer's outer
        ' face, with a 0.1 by 0.1 bevel up to the slab underside. With default thicknesses that
        ' face is at -0.275, so the far edge sits at x = 0.125.
        Punkt(57) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz + 0.4, 0 - Aufbau1 - Aufbau2 - Aufbau3 - 0.8)
        Punkt(58) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz + 0.4, 0 - Aufbau1 - Aufbau2 - Aufbau3 - 0.1)
        Punkt(59) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz + 0.4 + 0.1, 0 - Aufbau1 - Aufbau2 - Aufbau3)
        Punkt(60) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2 - Aufbau3)

        'Punkte Putz
        Punkt(70) = Punkt(52)
        Punkt(71) = Punkt(31) 'Hilfspunkt für die Masskette
        ' Punkt(72) is the notch's lower outer corner, directly below Punkt(31).
        Punkt(72) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz, 0 - Aufbau1 - Aufbau2 - Aufbau3)
        Punkt(73) = Punkt(53)

        'Punkt U-Wert
        Punkt(100) = New CyMath.Vector2(0, BauteilbreiteHalb / 2)
        ' U1 runs horizontally through all three wall layers at half the modelled height, from the
        ' inner face to the outer face.
        Punkt(101) = New CyMath.Vector2(0 - AufbauDaemmung - AufbauPutz - Aufbau7, BauteilbreiteHalb / 2)

        'Punkte Materialbreite
        Punkt(102) = New CyMath.Vector2(BauteilbreiteHalb / 2, 0)
        ' U2 runs vertically through the screed and the second layer at half the modelled floor
        ' length.
        Punkt(103) = New CyMath.Vector2(BauteilbreiteHalb / 2, 0 - Aufbau1 - Aufbau2)

        'Punkt Beschriften
        Punkt(110) = New CyMath.Vector2(BauteilbreiteHalb / 2, BauteilbreiteHalb / 2)
        ' The title point sits 0.3 above the wall top, midway between the middle layer's outer
        ' face and the floor end. Defaults give x = (-0.275 + 1) / 2 = 0.3625 and y = 1.3.
        Punkt(111) = New CyMath.Vector2((Punkt(32).X + Punkt(3).X) / 2, Punkt(23).Y + 0.3)

        'Punkte Masskette
        Punkt(120) = New CyMath.Vector2(Punkt(32).X, Punkt(21).Y) 'AAW
        ' Chain AAW runs up the middle layer's outer face, from the floor underside to the wall
        ' top.
        Punkt(121) = New CyMath.Vector2(Punkt(32).X, Punkt(22).Y)
        ' Chain Abf runs along the slab underside, from the outer wall face to BauteilbreiteHalb.
        Punkt(122) = New CyMath.Vector2(Punkt(42).X, Punkt(72).Y) 'Abf
        Punkt(123) = New CyMath.Vector2(Punkt(50).X, Punkt(72).Y)

        'Punkt Messpunkte
        Punkt(140) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.1, Punkt(3).Y - Aufbau1 / 2) ' Estrich
        ' Each flag is an anchor inside a layer plus a label point. The floor flags step right by
        ' 0.08 (0.1, 0.18, 0.26) and all end 0.2 above the floor top, so their labels stay apart.
        Punkt(141) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(142) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.18, Punkt(3).Y - Aufbau1 - Aufbau2 / 2) 'Dämmung
        Punkt(143) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(144) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.26, Punkt(3).Y - Aufbau1 - Aufbau2 - Aufbau3 / 2) 'Beton
        Punkt(145) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.26, Punkt(3).Y + 0.2)
        ' Flag 4 is anchored in the middle of the notch and ends 0.05 outside the middle layer's
        ' outer face.
        Punkt(146) = New CyMath.Vector2(Punkt(1).X - AufbauDaemmung - AufbauPutz + Aufbau4 / 2, Punkt(3).Y - Aufbau1 - Aufbau2 - Aufbau3 / 2) 'Dämmung
        Punkt(147) = New CyMath.Vector2(Punkt(1).X - AufbauDaemmung - AufbauPutz - 0.05, Punkt(3).Y - Aufbau1 - Aufbau2 - Aufbau3 / 2)
        ' The wall flags step up by 0.08 from half height and end on the heated side at x = 0.1.
        Punkt(148) = New CyMath.Vector2(Punkt(1).X - AufbauDaemmung / 2, BauteilbreiteHalb / 2 + 0.1) 'Putz
        Punkt(149) = New CyMath.Vector2(Punkt(1).X + 0.1, BauteilbreiteHalb / 2 + 0.1)
        Punkt(150) = New CyMath.Vector2(Punkt(1).X - AufbauDaemmung - AufbauPutz / 2, BauteilbreiteHalb / 2 + 0.18) 'Mauerwerk
        Punkt(151) = New CyMath.Vector2(Punkt(1).X + 0.1, BauteilbreiteHalb / 2 + 0.18)
        Punkt(152) = New CyMath.Vector2(Punkt(1).X - AufbauDaemmung - AufbauPutz - Aufbau7 / 2, BauteilbreiteHalb / 2 + 0.26) 'Außendämmung
        Punkt(153) = New CyMath.Vector2(Punkt(1).X + 0.1, BauteilbreiteHalb / 2 + 0.26)

        'Wirkungslänge definieren
        ' Wirkungslänge setzen
        Wirkungslaenge(1) = BauteilbreiteHalb + Aufbau1 + Aufbau2
        ' Each effective length adds the other leg's thickness to BauteilbreiteHalb. With defaults
        ' and B = 1, Wirkungslaenge(1) = 1 + 0.05 + 0.05 = 1.1 and Wirkungslaenge(2) = 1 + 0.175 +
        ' 0.1 + 0.015 = 1.29.
        Wirkungslaenge(2) = BauteilbreiteHalb + AufbauDaemmung + AufbauPutz + Aufbau7
    End Sub
#End Region

#Region "Detail bauen 102006"
    ''' <summary>
    ''' Builds the 102006 model in a new PsiTherm view from the current form values, then closes the
    ''' form. If anything in the Try throws, the message is shown and the form stays open.
    ''' </summary>
    Private Sub Detail_102006_Bauen()

        Try

            ' Lokale Deklarationen
            ' =================================================================================================
            Dim i_Berechnungstyp As Integer

            Dim Detail As CyPsiTherm.IPsiDetailElement
            Dim UView As CyCore.IView

            ' Die angegebenen Werte gelten für: Parameter = 1
            Dim Material_1 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_2 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_3 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_4 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_5 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_6 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_7 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_8 As Torvolio.CaltaRa.Materials.IAECMaterial
            Dim Material_9 As Torvolio.CaltaRa.Materials.IAECMaterial

            ' Objekteigenschaften auslesen
            ' =================================================================================================
            ' Berechnungsart auslesen
            i_Berechnungstyp = GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            'Definieren der Punkte und Wirkungslänge
            Detail_102006_Abmessungen()

            ' Objekteigenschaften zuweisen
            ' =================================================================================================

            ' Aktuelle Zeichnung auslesen
            UView = CyCore.Application.ActiveView

            ' PSITherm-Objekte erstellen
            Detail = CyPsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(UView, 20)
            ' By this point Detail_102006_Abmessungen has refilled Punkt and Wirkungslaenge, which
            ' everything below reads. When no view could be created, the method returns without
            ' drawing and without closing the form.
            If Detail Is Nothing Then Exit Sub

            ' Materialtypen importieren
            ' Aufbau
            Material_1 = Auswahl_Material(1).AecMaterial  'Estrich
            ' Selector 2 feeds both Material_2 and Material_3, selector 0 feeds Material_9, and
            ' selectors 3 to 7 feed Material_4 to Material_8. The area calls below use these
            ' variables, not the selector numbers.
            Material_2 = Auswahl_Material(2).AecMaterial  'Dämmung
            Material_3 = Auswahl_Material(2).AecMaterial  'Dämmung
            Material_4 = Auswahl_Material(3).AecMaterial  'Beton
            Material_5 = Auswahl_Material(4).AecMaterial  'Dämmung
            Material_6 = Auswahl_Material(5).AecMaterial  'Mauerwerk
            Material_7 = Auswahl_Material(6).AecMaterial  'Mauerwerk
            Material_8 = Auswahl_Material(7).AecMaterial  'Putz
            Material_9 = Auswahl_Material(0).AecMaterial  'Aussendämmung

            'Zeichnen des Bauteils
            'Bereich 1
            Dim Polygon_1 As New CyMath.Geo2D.Poly2
            ' Screed layer from x = 0.02 to BauteilbreiteHalb, with depth Aufbau1.
            Polygon_1.AddPoint(Punkt(5))
            Polygon_1.AddPoint(Punkt(6))
            Polygon_1.AddPoint(Punkt(9))
            Polygon_1.AddPoint(Punkt(3))
            Detail.CreateHeatArea(Polygon_1, Material_1, False, CyPsiTherm.eMeshDensity.Normal, False)

            'Bereich Dämmung innen
            Dim Polygon_10 As New CyMath.Geo2D.Poly2
            ' Edge strip 0.02 wide over the full floor build-up depth, between the wall face and
            ' the screed, using Material_2 and a coarse mesh.
            Polygon_10.AddPoint(Punkt(1))
            Polygon_10.AddPoint(Punkt(2))
            Polygon_10.AddPoint(Punkt(8))
            Polygon_10.AddPoint(Punkt(5))
            Detail.CreateHeatArea(Polygon_10, Material_2, False, CyPsiTherm.eMeshDensity.Coarse, False)
            Call Daemmung_einfuegen(Detail, Punkt(1), Punkt(2), Punkt(5))

            Dim Polygon_2 As New CyMath.Geo2D.Poly2
            ' Second floor layer under the screed, from x = 0.02 to BauteilbreiteHalb, using
            ' Material_3.
            Polygon_2.AddPoint(Punkt(6))
            Polygon_2.AddPoint(Punkt(8))
            Polygon_2.AddPoint(Punkt(4))
            Polygon_2.AddPoint(Punkt(9))
            Detail.CreateHeatArea(Polygon_2, Material_3, False, CyPsiTherm.eMeshDensity.Normal, False)
            ' These two calls pair the mid-depth points 7 and 10 with the layer's corners,
            ' covering its lower half and then its upper half.
            Call Daemmung_einfuegen(Detail, Punkt(8), Punkt(4), Punkt(10))
            Call Daemmung_einfuegen(Detail, Punkt(7), Punkt(10), Punkt(9))

            Dim Polygon_11 As New CyMath.Geo2D.Poly2
            ' Region below the floor build-up, shaped to leave out the notch that Polygon_16
            ' fills, reaching 0.8 below the slab; it shares the edge at x = 0 with Polygon_12.
            Polygon_11.AddPoint(Punkt(51))
            Polygon_11.AddPoint(Punkt(52))
            Polygon_11.AddPoint(Punkt(53))
            Polygon_11.AddPoint(Punkt(54))
            Polygon_11.AddPoint(Punkt(55))
            Polygon_11.AddPoint(Punkt(56))
            Detail.CreateHeatArea(Polygon_11, Material_4, False, CyPsiTherm.eMeshDensity.Fine, False)

            Dim Polygon_12 As New CyMath.Geo2D.Poly2
            ' Slab from x = 0 to BauteilbreiteHalb with the downstand and bevel below it, using
            ' Material_9; it is the only area passed True as its third argument.
            Polygon_12.AddPoint(Punkt(50))
            Polygon_12.AddPoint(Punkt(51))
            Polygon_12.AddPoint(Punkt(56))
            Polygon_12.AddPoint(Punkt(57))
            Polygon_12.AddPoint(Punkt(58))
            Polygon_12.AddPoint(Punkt(59))
            Polygon_12.AddPoint(Punkt(60))
            Detail.CreateHeatArea(Polygon_12, Material_9, True, CyPsiTherm.eMeshDensity.Fine, False)

            Dim Polygon_13 As New CyMath.Geo2D.Poly2
            ' The wall layers, from inner to outer, use Material_6, Material_7 and Material_8,
            ' each spanning from the floor underside to the top.
            Polygon_13.AddPoint(Punkt(20))
            Polygon_13.AddPoint(Punkt(21))
            Polygon_13.AddPoint(Punkt(22))
            Polygon_13.AddPoint(Punkt(23))
            Detail.CreateHeatArea(Polygon_13, Material_6, False, CyPsiTherm.eMeshDensity.Fine, False)

            Dim Polygon_14 As New CyMath.Geo2D.Poly2
            Polygon_14.AddPoint(Punkt(30))
            Polygon_14.AddPoint(Punkt(31))
            Polygon_14.AddPoint(Punkt(32))
            Polygon_14.AddPoint(Punkt(33))
            Detail.CreateHeatArea(Polygon_14, Material_7, False, CyPsiTherm.eMeshDensity.Fine, False)
            Call Daemmung_einfuegen(Detail, Punkt(30), Punkt(33), Punkt(31))

            Dim Polygon_15 As New CyMath.Geo2D.Poly2
            Polygon_15.AddPoint(Punkt(40))
            Polygon_15.AddPoint(Punkt(41))
            Polygon_15.AddPoint(Punkt(42))
            Polygon_15.AddPoint(Punkt(43))
            Detail.CreateHeatArea(Polygon_15, Material_8, False, CyPsiTherm.eMeshDensity.Coarse, False)

            Dim Polygon_16 As New CyMath.Geo2D.Poly2
            ' Fills the notch left open in Polygon_11 with Material_5; the call after it receives
            ' three of its corners.
            Polygon_16.AddPoint(Punkt(70))
            Polygon_16.AddPoint(Punkt(71))
            Polygon_16.AddPoint(Punkt(72))
            Polygon_16.AddPoint(Punkt(73))
            Detail.CreateHeatArea(Polygon_16, Material_5, False, CyPsiTherm.eMeshDensity.Normal, False)
            Call Daemmung_einfuegen(Detail, Punkt(70), Punkt(73), Punkt(71))

            'Zeichnen der Randbedingungen
            ' Randbedingung aussen definieren
            Dim Polygon_B_10 As New CyMath.Geo2D.Poly2
            ' Outside edge: up the middle layer's outer face from the bottom of the region below
            ' the slab to the floor underside, across under the outer layer, then up its outer
            ' face to the top.
            Polygon_B_10.AddPoint(Punkt(55))
            Polygon_B_10.AddPoint(Punkt(31))
            Polygon_B_10.AddPoint(Punkt(41))
            Polygon_B_10.AddPoint(Punkt(42))
            Detail.CreateHeatBoundary(CyPsiTherm.BoundaryType.outside, Polygon_B_10, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)
            ' Randbedingung innen definieren
            Dim Polygon_B_20 As New CyMath.Geo2D.Poly2
            ' Inside edge along the wall's inner face, from the top down to the origin.
            Polygon_B_20.AddPoint(Punkt(23))
            Polygon_B_20.AddPoint(Punkt(1))
            Detail.CreateHeatBoundary(CyPsiTherm.BoundaryType.inside, Polygon_B_20, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)
            ' Randbedingung Beheizt definieren
            Dim Polygon_B_30 As New CyMath.Geo2D.Poly2
            ' Heated edge along the floor top from the origin to BauteilbreiteHalb; it is also of
            ' inside type, but uses its own parameter set.
            Polygon_B_30.AddPoint(Punkt(1))
            Polygon_B_30.AddPoint(Punkt(3))
            Detail.CreateHeatBoundary(CyPsiTherm.BoundaryType.inside, Polygon_B_30, RB_Innen_3_Farbe, RB_Innen_3_Text, RB_Innen_3_Psi_Temp, RB_Innen_3_Psi_Rs, RB_Innen_3_f_Temp, RB_Innen_3_f_Rs)
            ' Randbedingung Erdreich definieren
            Dim Polygon_B_40 As New CyMath.Geo2D.Poly2
            ' Ground edge: along the bottom at -(Aufbau1 + Aufbau2 + Aufbau3) - 0.8, up x = 0 to
            ' the floor underside, then out to BauteilbreiteHalb.
            Polygon_B_40.AddPoint(Punkt(55))
            Polygon_B_40.AddPoint(Punkt(56))
            Polygon_B_40.AddPoint(Punkt(51))
            Polygon_B_40.AddPoint(Punkt(50))
            Detail.CreateHeatBoundary(CyPsiTherm.BoundaryType.Ground, Polygon_B_40, RB_Erdreich_1_Farbe, RB_Erdreich_1_Text, RB_Erdreich_1_Psi_Temp, RB_Erdreich_1_Psi_Rs, RB_Erdreich_1_f_Temp, RB_Erdreich_1_f_Rs)

            'U-Wert-Abschnitte definieren
            Detail.CreateUValueSection(Punkt(100), Punkt(101), "U1", Wirkungslaenge(1), 1.0#)
            ' U2 uses Wirkungslaenge(2) with 0.6 as its last argument, while U1 above uses
            ' Wirkungslaenge(1) with 1.0.
            Detail.CreateUValueSection(Punkt(102), Punkt(103), "U2", Wirkungslaenge(2), 0.6#)

            ' Berechnung der Wärmebrücke definieren
            Select Case i_Berechnungstyp
                ' Values 0 and 1 select the Psi value and 2 selects f_Temp. Any other value leaves
                ' CalculationType as CreatePsiThermView set it.
                Case 0, 1
                    ' Unterscheidungstyp ist Psi-Wert - Berechnungsergebnis ohne Temperatur
                    Detail.CalculationType = CyPsiTherm.eCalculationType.PsiWert

                Case 2
                    ' Unterscheidungstyp ist f-Wert, Ermittlung f_Temp - Berechnungsergebnis ohne Temperatur
                    Detail.CalculationType = CyPsiTherm.eCalculationType.f_Temp

            End Select

            'Masskette zeichnen
            If i_Berechnungstyp >= 0 And i_Berechnungstyp <= 1 Then
                ' Dimension chains are drawn only for values 0 and 1; AAW is offset by -0.3 and
                ' Abf by +0.3.
                Call Masskette_einfuegen(Detail, Punkt(120), Punkt(121), -0.3, "AAW")
                Call Masskette_einfuegen(Detail, Punkt(122), Punkt(123), 0.3, "Abf")
            End If

            'Text einfügen
            Call Text_einfuegen(Detail, Punkt(110), My.Resources.Resources.Text_Beheizt, CyGUI.Drawing.HAlignment.Center)
            ' Punkt(110), at (BauteilbreiteHalb / 2, BauteilbreiteHalb / 2), receives
            ' Text_Beheizt; Punkt(111), above the wall, receives Name_Auswahl_102_006.
            Call Text_einfuegen(Detail, Punkt(111), My.Resources.Resources.Name_Auswahl_102_006, CyGUI.Drawing.HAlignment.Center)


            'Messpunkte setzen
            If Beschriftung = True Then

                ' Flags are added only when Beschriftung is True, numbered 1 to 7 in the same
                ' order as points 140 to 153.
                Call Fahne_einfuegen(Detail, Punkt(140), Punkt(141), "1", "SN") 'Estrich
                Call Fahne_einfuegen(Detail, Punkt(142), Punkt(143), "2", "SN") 'Dämmung
                Call Fahne_einfuegen(Detail, Punkt(144), Punkt(145), "3", "SN") 'Beton
                Call Fahne_einfuegen(Detail, Punkt(146), Punkt(147), "4", "OW") 'Dämmung
                Call Fahne_einfuegen(Detail, Punkt(148), Punkt(149), "5", "WO") 'Putz
                Call Fahne_einfuegen(Detail, Punkt(150), Punkt(151), "6", "WO") 'Mauerwerk
                Call Fahne_einfuegen(Detail, Punkt(152), Punkt(153), "7", "WO") 'Außendämmung
            End If


            ' Detail skalieren
            ' =================================================================================================
            Detail.ZoomAll()

            ' Aufgeräumt verlassen
            CyCore.Application.OnMdiChildActivate(Detail.ParentView)
            ' ZoomAll fits the drawing, and OnMdiChildActivate is given the new view's parent
            ' before the form closes itself.
            Me.Close()

        Catch ex As Exception

            ' Any exception from parsing, material access or drawing ends up here. Nothing created
            ' before the failure is removed.
            MsgBox(ex.Message)

        End Try
    End Sub
#End Region
#End Region

#Region "Detail 102007"
#Region "Detail_102007_Setzen"
    ''' <summary>
    ''' Prepares the form for template 102007 with six materials; the sixth selector is preset with
    ''' Material_Fenster.
    ''' </summary>
    Private Sub Detail_102007_Setzen()
#Region "Unterer Bereich"

        ' Lokale Deklarationen
        ' =================================================================================================
        ' Die angegebenen Werte gelten für: Parameter = 1
        Dim AnzahlMaterialien As Integer
        Dim Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        ' Objekteigenschaften zuweisen
        ' =================================================================================================
        ' Berechnungsart setzen
        Call Berechungsart_Setzen(2, False, False, False, True, False, False)

        ' Anzahl der Materialauswahlen und Materialdicken-Felder setzen
        AnzahlMaterialien = 6

        ' Materialauswahlen aktivieren
        Call Materialauswahl_aktivieren(AnzahlMaterialien)

        ' Materialdicken-Felder aktivieren
        Call Materialdicke_aktivieren(AnzahlMaterialien)

        ' Material Aufbau
        Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Fenster)

        'Materialauswahlen initialisieren
        For counter = 1 To AnzahlMaterialien
            Auswahl_Material(counter).InitMaterialSelector(Material(counter))
        Next

        ' Material Dicke
        Materialdicke_1_setzen(0.05, 0.03, 0.15) 'Estrich
        ' Field 5 is preset here to 0.3, between 0.175 and 0.6, where 102006 uses 0.175.
        Materialdicke_2_setzen(0.05, 0.03, 0.2) 'Dämmung
        Materialdicke_3_setzen(0.18, 0.1, 0.3) 'Stahlbeton
        Materialdicke_4_setzen(0.05, 0.03, 0.2) 'Dämmung
        Materialdicke_5_setzen(0.3, 0.175, 0.6) 'Ytong WM
        ' Field 6 is preset with all zeros; Detail_102007_Abmessungen does not read it and uses
        ' fixed values instead.
        Materialdicke_6_setzen(0, 0, 0) 'Kastenfenster

        ' Anzeige der Vorlage
        Vorlage_Vorschau(102007)
#End Region
    End Sub
#End Region

#Region "Detail_102007_Vorschau"
    Private Sub Detail_102007_Vorschau()
        ' Lokale Deklarationen
        ' ======================================================================
        Dim Bildverweis As String
        ' Same path handling as the 102006 preview, pointing at Bild_102007.png.
        Bildverweis = (My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_102007.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        PictureBox_Vorschau.Image = System.Drawing.Bitmap.FromFile(Bildverweis)
    End Sub
#End Region

#Region "102007_Abmessungen"
    ''' <summary>
    ''' Computes the 102007 points in the same coordinate frame as 102006, from five parsed fields
    ''' and two fixed values. The wall is an inner layer of width Aufbau6 and an outer band of width
    ''' Aufbau7. The floor build-up continues downward through a slab of Aufbau3 and a further layer
    ''' of Aufbau4.
    ''' </summary>
    Private Sub Detail_102007_Abmessungen()

        ' Lokale Deklarationen
        ' =================================================================================================
        Dim Aufbau1 As Double
        Dim Aufbau2 As Double
        Dim Aufbau3 As Double
        Dim Aufbau4 As Double
        Dim Aufbau5 As Double
        Dim BauteilbreiteHalb As Double

        'Materialdicken zuweisen 
        Aufbau1 = CSng(Dicke_Material_1.Text) 'Estrich
        ' Same CSng parsing as in 102006: it uses the current culture and throws
        ' InvalidCastException on non-numeric text.
        Aufbau2 = CSng(Dicke_Material_2.Text) 'Dämmung
        Aufbau3 = CSng(Dicke_Material_3.Text) 'Stahlbeton
        Aufbau4 = CSng(Dicke_Material_4.Text) 'Dämmung
        Aufbau5 = CSng(Dicke_Material_5.Text) 'Ytong WM
        ' Aufbau6 is fixed at 0.07, and Aufbau7 is field 4 plus 0.01, so the default 0.05 gives
        ' 0.06.
        Dim Aufbau6 As Double = 0.07 'Anputz
        Dim Aufbau7 As Double = Aufbau4 + 0.01 'Kastendämmung

        ' Only field 5 sets the modelled length here: the default 0.3 gives 0.9, so 1 is used,
        ' while 0.4 would give 1.2.
        If Aufbau5 * 3 > 1 Then
            BauteilbreiteHalb = Aufbau5 * 3
        Else
            BauteilbreiteHalb = 1
        End If

        'Setzen der Punkte
        ReDim Punkt(200)
        ReDim Wirkungslaenge(2)

        'Punkte Dämmung
        Punkt(1) = New CyMath.Vector2(0, 0)
        Punkt(2) = New CyMath.Vector2(0, 0 - Aufbau1 - Aufbau2)
        Punkt(3) = New CyMath.Vector2(BauteilbreiteHalb, 0)
        Punkt(4) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2)
        Punkt(5) = New CyMath.Vector2(0.02, 0)
        Punkt(6) = New CyMath.Vector2(0.02, 0 - Aufbau1)
        Punkt(7) = New CyMath.Vector2(0.02, 0 - Aufbau1 - Aufbau2 / 2)
        Punkt(8) = New CyMath.Vector2(0.02, 0 - Aufbau1 - Aufbau2)
        Punkt(9) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1)
        Punkt(10) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2 / 2)

        'Punkte Innenwand
        Punkt(20) = Punkt(2)

        ' Inner wall layer of fixed width Aufbau6, from the floor underside up to the top.
        Punkt(21) = New CyMath.Vector2(0 - Aufbau6, 0 - Aufbau1 - Aufbau2)
        Punkt(22) = New CyMath.Vector2(0 - Aufbau6, BauteilbreiteHalb)
        Punkt(23) = New CyMath.Vector2(0, BauteilbreiteHalb)

        ' Points 30 to 33 form a rectangle between x = 0 and x = Aufbau5 - Aufbau6 - Aufbau7 over
        ' the full height. Defaults give 0.3 - 0.07 - 0.06 = 0.17, so its far edge lies on the
        ' floor side.
        Punkt(30) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau5, 0)
        Punkt(31) = New CyMath.Vector2(0, 0)
        Punkt(32) = New CyMath.Vector2(0, BauteilbreiteHalb)
        Punkt(33) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau5, BauteilbreiteHalb)
        ' Points 40 to 42 mark a block Aufbau4 wide and 0.05 high, resting at floor-underside
        ' level just outside the inner layer. Points 43 to 45 bound the band of width Aufbau7
        ' outside that layer.
        Punkt(40) = New CyMath.Vector2(0 - Aufbau6, 0 - Aufbau1 - Aufbau2 + 0.05)
        Punkt(41) = New CyMath.Vector2(0 - Aufbau6 - Aufbau4, 0 - Aufbau1 - Aufbau2 + 0.05)
        Punkt(42) = New CyMath.Vector2(0 - Aufbau6 - Aufbau4, 0 - Aufbau1 - Aufbau2)
        Punkt(43) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7, 0 - Aufbau1 - Aufbau2)
        Punkt(44) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7, BauteilbreiteHalb)
        Punkt(45) = New CyMath.Vector2(0 - Aufbau6, BauteilbreiteHalb)

        'Punkte Mauerwerk
        Punkt(50) = Punkt(4)
        ' Slab from x = Aufbau4 - Aufbau6 - Aufbau7 (-0.08 with defaults) to BauteilbreiteHalb,
        ' with depth Aufbau3 below the floor build-up.
        Punkt(51) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau4, 0 - Aufbau1 - Aufbau2)
        Punkt(52) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau4, 0 - Aufbau1 - Aufbau2 - Aufbau3)
        Punkt(53) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2 - Aufbau3)

        'Punkte Putz
        Punkt(60) = Punkt(53)
        Punkt(61) = Punkt(52)
        ' A further layer of depth Aufbau4 lies under the slab over the same x range.
        Punkt(62) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau4, 0 - Aufbau1 - Aufbau2 - Aufbau3 - Aufbau4)
        Punkt(63) = New CyMath.Vector2(BauteilbreiteHalb, 0 - Aufbau1 - Aufbau2 - Aufbau3 - Aufbau4)

        'Untere Linie
        Punkt(70) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau4, 0 - Aufbau1 - Aufbau2)
        ' Points 70 to 73 close the strip of width Aufbau4 between the outer band's face and the
        ' slab edge, reaching down to the bottom of that lower layer.
        Punkt(71) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7, 0 - Aufbau1 - Aufbau2)
        Punkt(72) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7, 0 - Aufbau1 - Aufbau2 - Aufbau3 - Aufbau4)
        Punkt(73) = New CyMath.Vector2(0 - Aufbau6 - Aufbau7 + Aufbau4, 0 - Aufbau1 - Aufbau2 - Aufbau3 - Aufbau4)

        'obere Linie
        Punkt(80) = New CyMath.Vector2(0 - Aufbau6, 0 - Aufbau1 - Aufbau2)
        ' Points 80 to 83 trace the same block as 40 to 42, in the opposite order, plus its corner
        ' at (-Aufbau6, -(Aufbau1 + Aufbau2)).
        Punkt(81) = New CyMath.Vector2(0 - Aufbau6 - Aufbau4, 0 - Aufbau1 - Aufbau2)
        Punkt(82) = New CyMath.Vector2(0 - Aufbau6 - Aufbau4, 0 - Aufbau1 - Aufbau2 + 0.05)
        Punkt(83) = New CyMath.Vector2(0 - Aufbau6, 0 - Aufbau1 - Aufbau2 + 0.05)

        'Punkt U-Wert
        Punkt(100) = New CyMath.Vector2(0, BauteilbreiteHalb / 2)
        ' U1 crosses only the inner layer Aufbau6, at half height.
        Punkt(101) = New CyMath.Vector2(0 - Aufbau6, BauteilbreiteHalb / 2)

        'Punkte Materialbreite
        Punkt(102) = New CyMath.Vector2(BauteilbreiteHalb / 2, 0)
        ' U2 crosses the whole floor build-up, the slab and the bottom layer, at half the floor
        ' length.
        Punkt(103) = New CyMath.Vector2(BauteilbreiteHalb / 2, 0 - Aufbau1 - Aufbau2 - Aufbau3 - Aufbau4)

        'Punkt Beschriften
        Punkt(110) = New CyMath.Vector2(BauteilbreiteHalb / 2, BauteilbreiteHalb / 2)
        ' The title point's x is midway between the outer band's face and the floor end; defaults
        ' give (-0.13 + 1) / 2 = 0.435.
        Punkt(111) = New CyMath.Vector2((Punkt(72).X + Punkt(3).X) / 2, Punkt(23).Y + 0.3)

        'Punkte Masskette
        Punkt(120) = New CyMath.Vector2(Punkt(72).X, Punkt(72).Y) 'AAW
        Punkt(121) = New CyMath.Vector2(Punkt(72).X, Punkt(23).Y)
        ' Punkt(122) coincides with Punkt(120) because Punkt(71).X equals Punkt(72).X, so both
        ' chains start at the outer bottom corner.
        Punkt(122) = New CyMath.Vector2(Punkt(71).X, Punkt(72).Y) 'Abf
        Punkt(123) = New CyMath.Vector2(Punkt(60).X, Punkt(72).Y)

        'Punkt Messpunkte
        Punkt(140) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.1, Punkt(3).Y - Aufbau1 / 2) ' Estrich
        Punkt(141) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.1, Punkt(3).Y + 0.2)
        Punkt(142) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.18, Punkt(3).Y - Aufbau1 - Aufbau2 / 2) 'Dämmung
        Punkt(143) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.18, Punkt(3).Y + 0.2)
        Punkt(144) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.26, Punkt(3).Y - Aufbau1 - Aufbau2 - Aufbau3 / 2) 'Beton
        Punkt(145) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.26, Punkt(3).Y + 0.2)
        ' The fourth floor flag, at +0.34, is anchored in the middle of the bottom layer of depth
        ' Aufbau4.
        Punkt(146) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.34, Punkt(3).Y - Aufbau1 - Aufbau2 - Aufbau3 - Aufbau4 / 2) 'Ytong WM
        Punkt(147) = New CyMath.Vector2(BauteilbreiteHalb / 2 + 0.34, Punkt(3).Y + 0.2)
        ' This flag is anchored in the middle of the inner layer Aufbau6, with its label at x =
        ' 0.1.
        Punkt(148) = New CyMath.Vector2(Punkt(1).X - Aufbau6 / 2, BauteilbreiteHalb / 2 + 0.1) 'Anputz
        Punkt(149) = New CyMath.Vector2(Punkt(1).X + 0.1, BauteilbreiteHalb / 2 + 0.1)

        'Wirkungslänge definieren
        ' Wirkungslänge setzen
        Wirkungslaenge(1) = BauteilbreiteHalb + Aufbau1 + Aufbau2 + Aufbau3 + Aufbau4
        ' With defaults and B = 1, Wirkungslaenge(1) = 1 + 0.05 + 0.05 + 0.18 + 0.05 = 1.33 and
        ' Wirkungslaenge(2) = 1 + 0.07 + 0.06 = 1.13.
        Wirkungslaenge(2) = BauteilbreiteHalb + Aufbau6 + Aufbau7
    End Sub
#End Region
#End Region

End Class
