' Builds thermal bridge detail 107002 in the active view, and sets up the form controls and
' preview picture for detail 107003. Detail_107002_Bauen first calls Detail_107002_Abmessungen,
' before any Punkt entry is read. It then creates heat areas, boundary lines, U-value sections,
' dimension chains, texts and, optionally, flags on one PsiTherm detail element, all placed at
' numbered Punkt entries. Materials come from the form's visible and invisible material selectors,
' and boundary settings come from the RB_ fields. Detail_107003_Setzen enables nine component
' rows, loads their default materials and thickness values, and then calls Vorlage_Vorschau with
' 107003.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Torvolio.CyGUI.Drawing
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.CyMath
Imports Brivelin.PlugIns.PsiTherm

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Losgehende Punkte"

    '----------------------------------
    '107002
    Private Sub Detail_107002_Bauen()
        ' Zeichnet das Detail in die Zeichnung
        Try

            ' The calculation type comes from the ItemData stored with the selected combo entry,
            ' not from its position in the list, so the Select Case further down depends on how
            ' the entries were filled.
            Dim Berechnungsart As Integer
            Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

            ' Die Abmessungen des Details berechnen
            Detail_107002_Abmessungen()

            ' Das Objekt in eine Zeichnung einfuegen
            Dim View As IView = Application.ActiveView
            ' If this returns Nothing, the whole build is skipped without a message and the form
            ' stays open, because Me.Close is reached only inside the If block.
            Dim DetailElement As IPsiDetailElement = PsiTherm.PsiTherm.PsiThermObject.CreatePsiThermView(View, 20)

            If Not DetailElement Is Nothing Then

                Dim Material_Innen As IAECMaterial
                Dim Material_Waermebruecke_1 As IAECMaterial
                Dim Material_Waermebruecke_2 As IAECMaterial
                Dim Material_Waermebruecke_3 As IAECMaterial
                Dim Material_Waermebruecke_4 As IAECMaterial
                Dim Material_Waermebruecke_5 As IAECMaterial
                Dim Material_Waermebruecke_6 As IAECMaterial
                Dim Material_Waermebruecke_7 As IAECMaterial
                Dim Material_Waermebruecke_8 As IAECMaterial
                Dim Material_Waermebruecke_9 As IAECMaterial
                Dim Material_Waermebruecke_10 As IAECMaterial
                Dim Material_Balkon As IAECMaterial

                ' The selector indices do not follow the variable numbering. Selector 1 feeds _9,
                ' selector 2 feeds both Material_Innen and _8, and selector 0 feeds the balcony
                ' area, so reordering the form's selectors means updating this mapping.
                Material_Waermebruecke_9 = Auswahl_Material(1).AecMaterial
                Material_Innen = Auswahl_Material(2).AecMaterial
                Material_Waermebruecke_8 = Auswahl_Material(2).AecMaterial
                Material_Waermebruecke_5 = Auswahl_Material(3).AecMaterial
                Material_Waermebruecke_2 = Auswahl_Material(4).AecMaterial
                Material_Waermebruecke_4 = Auswahl_Material(5).AecMaterial
                Material_Waermebruecke_6 = Auswahl_Material(6).AecMaterial
                Material_Waermebruecke_3 = Auswahl_Material(7).AecMaterial
                Material_Waermebruecke_1 = Auswahl_Material(8).AecMaterial
                Material_Waermebruecke_10 = Auswahl_Material(9).AecMaterial
                Material_Waermebruecke_7 = Auswahl_Material(10).AecMaterial
                Material_Balkon = Auswahl_Material(0).AecMaterial

                Dim Material_Daemmung_RB_Aussen As IAECMaterial
                ' These come from the invisible selectors. RB1 reads invisible slot 2, and RB2 and
                ' RB3 both read slot 3, so the screed, plasterboard and outer-wall areas below all
                ' get the same material.
                Material_Daemmung_RB_Aussen = Auswahl_Material_unsichtbar(0).AecMaterial
                Dim Material_RB1 As IAECMaterial
                Dim Material_RB2 As IAECMaterial
                Dim Material_RB3 As IAECMaterial
                Material_RB1 = Auswahl_Material_unsichtbar(2).AecMaterial
                Material_RB2 = Auswahl_Material_unsichtbar(3).AecMaterial
                Material_RB3 = Auswahl_Material_unsichtbar(3).AecMaterial

                ' *** Elemente einfuegen ***

                ' *** Waermefluesse ***

                ' Raumseite-Boden-+-Gehbelag--------------------------
                Dim Wärmeflussbereich0 As New Geo2D.Poly2
                ' Corners are added in outline order, and CreateHeatArea takes the polygon as
                ' drawn, so swapping two AddPoint calls would make the outline cross itself. The
                ' fourth argument sets mesh fineness for this area only.
                Wärmeflussbereich0.AddPoint(Punkt(5))
                Wärmeflussbereich0.AddPoint(Punkt(6))
                Wärmeflussbereich0.AddPoint(Punkt(9))
                Wärmeflussbereich0.AddPoint(Punkt(3))
                DetailElement.CreateHeatArea(Wärmeflussbereich0, Material_Waermebruecke_9, False, eMeshDensity.High)

                ' Raumseite-Daemmung-+-Estrich--------------------------
                Dim Wärmeflussbereich1 As New Geo2D.Poly2
                Wärmeflussbereich1.AddPoint(Punkt(1))
                Wärmeflussbereich1.AddPoint(Punkt(2))
                Wärmeflussbereich1.AddPoint(Punkt(8))
                Wärmeflussbereich1.AddPoint(Punkt(5))
                ' This call and the one for area 7 are the only two that pass no mesh density, so
                ' they use whatever default CreateHeatArea has.
                DetailElement.CreateHeatArea(Wärmeflussbereich1, Material_Innen, False)
                ' Daemmung_einfuegen gets three of this area's four corners, Punkt 1, 2 and 5,
                ' after the area itself has been created.
                Daemmung_einfuegen(DetailElement, Punkt(1), Punkt(2), Punkt(5))

                ' Raumseite + Beton------------------------------------------
                Dim Wärmeflussbereich2 As New Geo2D.Poly2
                Wärmeflussbereich2.AddPoint(Punkt(6))
                Wärmeflussbereich2.AddPoint(Punkt(8))
                Wärmeflussbereich2.AddPoint(Punkt(4))
                Wärmeflussbereich2.AddPoint(Punkt(9))
                ' Area 2 reuses Punkt 6 and 9 from area 0 and Punkt 8 from area 1, so the three
                ' room-side areas share corners instead of leaving gaps.
                DetailElement.CreateHeatArea(Wärmeflussbereich2, Material_Waermebruecke_8, False, eMeshDensity.High)
                ' The two calls split the area into two triangles-worth of corner sets, 8-4-10 and
                ' 7-10-9, and both meet at Punkt 10.
                Daemmung_einfuegen(DetailElement, Punkt(8), Punkt(4), Punkt(10))
                Daemmung_einfuegen(DetailElement, Punkt(7), Punkt(10), Punkt(9))

                ' --- Kragarm; Bereich 1
                ' Gehbelag --------------------
                Dim Wärmeflussbereich3 As New Geo2D.Poly2
                Wärmeflussbereich3.AddPoint(Punkt(20))
                Wärmeflussbereich3.AddPoint(Punkt(21))
                Wärmeflussbereich3.AddPoint(Punkt(22))
                Wärmeflussbereich3.AddPoint(Punkt(23))
                ' The cantilever areas use the finest mesh levels, VeryHigh here and for the slab
                ' and balcony, while the screed parts further out use Low.
                DetailElement.CreateHeatArea(Wärmeflussbereich3, Material_Waermebruecke_5, False, eMeshDensity.VeryHigh)

                ' Daemmung -------------------
                Dim Wärmeflussbereich7 As New Geo2D.Poly2
                Wärmeflussbereich7.AddPoint(Punkt(30))
                Wärmeflussbereich7.AddPoint(Punkt(31))
                Wärmeflussbereich7.AddPoint(Punkt(32))
                Wärmeflussbereich7.AddPoint(Punkt(33))
                DetailElement.CreateHeatArea(Wärmeflussbereich7, Material_RB1, False)

                ' Estrich -------------------
                Dim Wärmeflussbereich8 As New Geo2D.Poly2
                Wärmeflussbereich8.AddPoint(Punkt(35))
                Wärmeflussbereich8.AddPoint(Punkt(36))
                Wärmeflussbereich8.AddPoint(Punkt(37))
                Wärmeflussbereich8.AddPoint(Punkt(38))
                ' The screed uses Material_RB3, which comes from the same invisible selector as
                ' Material_RB2 used in the side view.
                DetailElement.CreateHeatArea(Wärmeflussbereich8, Material_RB3, False, eMeshDensity.Low)
                Daemmung_einfuegen(DetailElement, Punkt(35), Punkt(36), Punkt(37))

                ' Kragplatte--------------------------------------- 
                Dim Wärmeflussbereich9 As New Geo2D.Poly2
                ' This slab outline is the only five-point area. Punkt 44 and 45 are also corners
                ' of area 6 below, so the two slab parts join along that edge.
                Wärmeflussbereich9.AddPoint(Punkt(43))
                Wärmeflussbereich9.AddPoint(Punkt(44))
                Wärmeflussbereich9.AddPoint(Punkt(45))
                Wärmeflussbereich9.AddPoint(Punkt(46))
                Wärmeflussbereich9.AddPoint(Punkt(47))
                DetailElement.CreateHeatArea(Wärmeflussbereich9, Material_Waermebruecke_7, False, eMeshDensity.VeryHigh)
                ' The four-point call uses the slab corners 43, 45, 47 and 46, leaving out Punkt
                ' 44.
                Daemmung_einfuegen(DetailElement, Punkt(43), Punkt(45), Punkt(47), Punkt(46))

                ' --- Kragarm; Bereich 2
                ' Gehbelauf
                Dim Wärmeflussbereich4 As New Geo2D.Poly2
                ' At nine points this is the largest outline, and it is the only CreateHeatArea
                ' call that passes True as its third argument.
                Wärmeflussbereich4.AddPoint(Punkt(40))
                Wärmeflussbereich4.AddPoint(Punkt(42))
                Wärmeflussbereich4.AddPoint(Punkt(54))
                Wärmeflussbereich4.AddPoint(Punkt(48))
                Wärmeflussbereich4.AddPoint(Punkt(49))
                Wärmeflussbereich4.AddPoint(Punkt(50))
                Wärmeflussbereich4.AddPoint(Punkt(51))
                Wärmeflussbereich4.AddPoint(Punkt(52))
                Wärmeflussbereich4.AddPoint(Punkt(53))
                DetailElement.CreateHeatArea(Wärmeflussbereich4, Material_Balkon, True, eMeshDensity.VeryHigh)

                ' Estrich
                Dim Wärmeflussbereich5 As New Geo2D.Poly2
                Wärmeflussbereich5.AddPoint(Punkt(55))
                Wärmeflussbereich5.AddPoint(Punkt(56))
                Wärmeflussbereich5.AddPoint(Punkt(58))
                Wärmeflussbereich5.AddPoint(Punkt(57))
                DetailElement.CreateHeatArea(Wärmeflussbereich5, Material_Waermebruecke_1, False, eMeshDensity.Low)

                ' Kragplatte
                Dim Wärmeflussbereich6 As New Geo2D.Poly2
                ' Area 6 takes Punkt 45 and 44 from slab area 9 and Punkt 55 and 57 from screed
                ' area 5, so it fills the space between them.
                Wärmeflussbereich6.AddPoint(Punkt(45))
                Wärmeflussbereich6.AddPoint(Punkt(55))
                Wärmeflussbereich6.AddPoint(Punkt(57))
                Wärmeflussbereich6.AddPoint(Punkt(44))
                DetailElement.CreateHeatArea(Wärmeflussbereich6, Material_Waermebruecke_10, False, eMeshDensity.Low)

                ' --- Seitenansicht rechts; Bereich 1
                ' Innenputz
                Dim Wärmeflussbereich10 As New Geo2D.Poly2
                Wärmeflussbereich10.AddPoint(Punkt(70))
                Wärmeflussbereich10.AddPoint(Punkt(71))
                Wärmeflussbereich10.AddPoint(Punkt(72))
                Wärmeflussbereich10.AddPoint(Punkt(73))
                DetailElement.CreateHeatArea(Wärmeflussbereich10, Material_Waermebruecke_4, False, eMeshDensity.High)

                ' Gipskarton
                Dim Wärmeflussbereich11 As New Geo2D.Poly2
                ' The Daemmung_einfuegen call after this area passes the corners as 80, 83, 81,
                ' 82, not in the order in which the outline was built.
                Wärmeflussbereich11.AddPoint(Punkt(80))
                Wärmeflussbereich11.AddPoint(Punkt(81))
                Wärmeflussbereich11.AddPoint(Punkt(82))
                Wärmeflussbereich11.AddPoint(Punkt(83))
                DetailElement.CreateHeatArea(Wärmeflussbereich11, Material_RB2, False, eMeshDensity.High)
                Daemmung_einfuegen(DetailElement, Punkt(80), Punkt(83), Punkt(81), Punkt(82))

                ' Aussenwand + Putz
                Dim Wärmeflussbereich12 As New Geo2D.Poly2
                Wärmeflussbereich12.AddPoint(Punkt(85))
                Wärmeflussbereich12.AddPoint(Punkt(86))
                Wärmeflussbereich12.AddPoint(Punkt(87))
                Wärmeflussbereich12.AddPoint(Punkt(88))
                ' The outer wall shares Material_RB2 with the plasterboard above it, so one
                ' invisible selector sets both layers.
                DetailElement.CreateHeatArea(Wärmeflussbereich12, Material_RB2, False, eMeshDensity.High)
                Daemmung_einfuegen(DetailElement, Punkt(85), Punkt(86), Punkt(88), Punkt(87))

                ' --- Seitenansicht links; Bereich 2
                ' Innenputz
                Dim Wärmeflussbereich13 As New Geo2D.Poly2
                Wärmeflussbereich13.AddPoint(Punkt(130))
                Wärmeflussbereich13.AddPoint(Punkt(131))
                Wärmeflussbereich13.AddPoint(Punkt(132))
                Wärmeflussbereich13.AddPoint(Punkt(133))
                ' Areas 13 and 17 both use Material_Waermebruecke_3, which comes from selector 7.
                DetailElement.CreateHeatArea(Wärmeflussbereich13, Material_Waermebruecke_3, False, eMeshDensity.Low)

                ' Raumseite-Aussenwand
                Dim Wärmeflussbereich14 As New Geo2D.Poly2
                Wärmeflussbereich14.AddPoint(Punkt(150))
                Wärmeflussbereich14.AddPoint(Punkt(151))
                Wärmeflussbereich14.AddPoint(Punkt(152))
                Wärmeflussbereich14.AddPoint(Punkt(153))
                DetailElement.CreateHeatArea(Wärmeflussbereich14, Material_Waermebruecke_2, False, eMeshDensity.Low)

                ' Raumseite-Boden-+-Gehbelag-wandnah
                Dim Wärmeflussbereich15 As New Geo2D.Poly2
                Wärmeflussbereich15.AddPoint(Punkt(160))
                Wärmeflussbereich15.AddPoint(Punkt(161))
                Wärmeflussbereich15.AddPoint(Punkt(162))
                Wärmeflussbereich15.AddPoint(Punkt(163))
                ' This area reuses Material_Waermebruecke_4 from selector 5, as the inner plaster
                ' of area 10 does, but with a VeryHigh mesh.
                DetailElement.CreateHeatArea(Wärmeflussbereich15, Material_Waermebruecke_4, False, eMeshDensity.VeryHigh)

                ' Außenputz
                Dim Wärmeflussbereich16 As New Geo2D.Poly2
                Wärmeflussbereich16.AddPoint(Punkt(180))
                Wärmeflussbereich16.AddPoint(Punkt(181))
                Wärmeflussbereich16.AddPoint(Punkt(182))
                Wärmeflussbereich16.AddPoint(Punkt(183))
                DetailElement.CreateHeatArea(Wärmeflussbereich16, Material_Waermebruecke_6, False, eMeshDensity.High)
                Daemmung_einfuegen(DetailElement, Punkt(180), Punkt(183), Punkt(181), Punkt(182))

                ' Holzwand (dünner)
                Dim Wärmeflussbereich17 As New Geo2D.Poly2
                Wärmeflussbereich17.AddPoint(Punkt(170))
                Wärmeflussbereich17.AddPoint(Punkt(171))
                Wärmeflussbereich17.AddPoint(Punkt(172))
                Wärmeflussbereich17.AddPoint(Punkt(173))
                DetailElement.CreateHeatArea(Wärmeflussbereich17, Material_Waermebruecke_3, False, eMeshDensity.Low)

                ' *** Randbedingungen ***

                ' Aussen-1---------------------------------------------
                Dim Grenze1 As New Geo2D.Poly2
                ' Outer edges are outside and inner edges inside boundaries. Both outer edges start at
                ' Punkt(130), and both inner edges start at Punkt(1).
                Grenze1.AddPoint(Punkt(130))
                Grenze1.AddPoint(Punkt(170))
                ' Each boundary passes its own colour, label, and the Psi and f temperature and
                ' surface-resistance fields for that boundary group.
                DetailElement.CreateHeatBoundary(BoundaryType.outside, Grenze1, RB_Aussen_1_Farbe, RB_Aussen_1_Text, RB_Aussen_1_Psi_Temp, RB_Aussen_1_Psi_Rs, RB_Aussen_1_f_Temp, RB_Aussen_1_f_Rs)

                ' Aussen-2
                Dim Grenze2 As New Geo2D.Poly2
                ' Aussen-2 is an open polyline through six points. It runs from Punkt 130 along
                ' the edges of the cantilever, outer wall and plasterboard to slab corner 46.
                Grenze2.AddPoint(Punkt(130))
                Grenze2.AddPoint(Punkt(31))
                Grenze2.AddPoint(Punkt(87))
                Grenze2.AddPoint(Punkt(88))
                Grenze2.AddPoint(Punkt(82))
                Grenze2.AddPoint(Punkt(46))
                DetailElement.CreateHeatBoundary(BoundaryType.outside, Grenze2, RB_Aussen_2_Farbe, RB_Aussen_2_Text, RB_Aussen_2_Psi_Temp, RB_Aussen_2_Psi_Rs, RB_Aussen_2_f_Temp, RB_Aussen_2_f_Rs)

                ' Innen-1 
                Dim Grenze3 As New Geo2D.Poly2
                ' Innen-1 runs from Punkt 1 to the screed corners 58 and 56, so it follows the
                ' outer screed area 5.
                Grenze3.AddPoint(Punkt(1))
                Grenze3.AddPoint(Punkt(58))
                Grenze3.AddPoint(Punkt(56))
                DetailElement.CreateHeatBoundary(BoundaryType.inside, Grenze3, RB_Innen_1_Farbe, RB_Innen_1_Text, RB_Innen_1_Psi_Temp, RB_Innen_1_Psi_Rs, RB_Innen_1_f_Temp, RB_Innen_1_f_Rs)

                ' Innen-2  
                Dim Grenze4 As New Geo2D.Poly2
                Grenze4.AddPoint(Punkt(1))
                Grenze4.AddPoint(Punkt(3))
                DetailElement.CreateHeatBoundary(BoundaryType.inside, Grenze4, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                ' This third inside boundary has no label of its own. It reuses every RB_Innen_2
                ' setting, so it is a second Innen-2 segment from cantilever corner 23 across the
                ' room-side wall corners 152 and 151.
                Dim Grenze5 As New Geo2D.Poly2
                Grenze5.AddPoint(Punkt(23))
                Grenze5.AddPoint(Punkt(152))
                Grenze5.AddPoint(Punkt(151))
                DetailElement.CreateHeatBoundary(BoundaryType.inside, Grenze5, RB_Innen_2_Farbe, RB_Innen_2_Text, RB_Innen_2_Psi_Temp, RB_Innen_2_Psi_Rs, RB_Innen_2_f_Temp, RB_Innen_2_f_Rs)

                ' *** U-Wert Abschnitte ***

                DetailElement.CreateUValueSection(Punkt(200), Punkt(201), "U1", Wirkungslaenge(1), 1)
                ' Each U-value section runs between two consecutive Punkt entries from 200 to 207.
                ' Labels U1 to U4 pair with Wirkungslaenge(1) to (4), and all pass 1 as the last
                ' argument.
                DetailElement.CreateUValueSection(Punkt(202), Punkt(203), "U2", Wirkungslaenge(2), 1)
                DetailElement.CreateUValueSection(Punkt(204), Punkt(205), "U3", Wirkungslaenge(3), 1)
                DetailElement.CreateUValueSection(Punkt(206), Punkt(207), "U4", Wirkungslaenge(4), 1)

                ' *** Berechnungsart setzen ***

                Select Case Berechnungsart
                    ' Values 0 and 1 give the same calculation type. Any other value besides 2
                    ' matches no Case, which leaves CalculationType as the element already had it.
                    Case 0, 1
                        ' ohne Wärmebrücken-Effekt
                        DetailElement.CalculationType = eCalculationType.WithoutLinearThermalBridge

                    ' Value 2 is the only one that switches on the linear thermal bridge
                    ' calculation, and it also suppresses the dimension chains below.
                    Case 2
                        ' mit Wärmebrücken-Effekt
                        DetailElement.CalculationType = eCalculationType.WithLinearThermalBridge

                End Select

                ' *** Masskette ***
                If Berechnungsart = 0 Or Berechnungsart = 1 Then
                    ' The chains are drawn for values 0 and 1 only. Each spans two consecutive
                    ' Punkt entries from 220 to 227 at offset -0.3, and only the first and last
                    ' chain carry a label.
                    Masskette_einfuegen(DetailElement, Punkt(220), Punkt(221), -0.3, "AAW")
                    Masskette_einfuegen(DetailElement, Punkt(222), Punkt(223), -0.3)
                    Masskette_einfuegen(DetailElement, Punkt(224), Punkt(225), -0.3)
                    Masskette_einfuegen(DetailElement, Punkt(226), Punkt(227), -0.3, "AD")
                End If

                ' *** Text  ***
                ' Text 1: "beheizt"
                Text_einfuegen(DetailElement, Punkt(210), My.Resources.Text_Beheizt, HAlignment.Center)
                ' Text 2: "beheizt"
                Text_einfuegen(DetailElement, Punkt(211), My.Resources.Text_Beheizt, HAlignment.Center)
                ' Text 3: Name der Auswahl
                Text_einfuegen(DetailElement, Punkt(212), My.Resources.Name_Auswahl_107_002, HAlignment.Center)

                ' The flags are added only when Beschriftung is set. Each one takes a pair of
                ' Punkt entries from 240 to 259, its number as text, and a direction code: "SN"
                ' for the room-side and wall parts, and "WO" for flags 4 to 7 on the cantilever.
                If Beschriftung = True Then

                    ' *** Fahnen 1-10 ***
                    ' Fahne 1: Raumseite-Boden-+-Gehbelag
                    Fahne_einfuegen(DetailElement, Punkt(240), Punkt(241), "1", "SN")

                    ' Fahne 2: Raumseite-Daemmung-+-Estrich
                    Fahne_einfuegen(DetailElement, Punkt(242), Punkt(243), "2", "SN")

                    ' Fahne 3: Raumseite + Beton
                    Fahne_einfuegen(DetailElement, Punkt(244), Punkt(245), "3", "SN")

                    ' Fahne 4: Kragarm; Bereich 1; Gehbelauf
                    Fahne_einfuegen(DetailElement, Punkt(246), Punkt(247), "4", "WO")

                    ' Fahne 5: Kragarm; Bereich 1; Estrich
                    Fahne_einfuegen(DetailElement, Punkt(248), Punkt(249), "5", "WO")

                    ' Fahne 6: Kragarm; Bereich 1; Kragplatte
                    Fahne_einfuegen(DetailElement, Punkt(250), Punkt(251), "6", "WO")

                    ' Fahne 7: Kragarm; Bereich 2
                    Fahne_einfuegen(DetailElement, Punkt(252), Punkt(253), "7", "WO")

                    ' Fahne 8: Seitenansicht rechts; Bereich 1; Innenputz
                    Fahne_einfuegen(DetailElement, Punkt(254), Punkt(255), "8", "SN")

                    ' Fahne 9: Seitenansicht rechts; Gipskarton
                    Fahne_einfuegen(DetailElement, Punkt(256), Punkt(257), "9", "SN")

                    ' Fahne 10
                    Fahne_einfuegen(DetailElement, Punkt(258), Punkt(259), "10", "SN")

                End If

                ' Zooming comes after every area, boundary, text and flag has been added, so the
                ' view extents include them all.
                DetailElement.ZoomAll()

                ' The view that holds the new element is activated before the form closes, so it
                ' becomes the current MDI child.
                Application.OnMdiChildActivate(DetailElement.ParentView)

                ' The form closes only after a successful build. Failures go to the Catch block
                ' and leave it open.
                Me.Close()
            End If

        Catch ex As Exception
            ' Any exception shows its message and stack trace and is then swallowed. Elements
            ' already added before the failure are not removed by this code.
            MsgBox(ex.Message & " / " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form for detail 107003 by enabling nine component rows, giving each a default
    ''' material and thickness values, and then showing the template preview.
    ''' </summary>
    Private Sub Detail_107003_Setzen()

        ' The array has slots 0 to 10, but only slots 1 to 9 are filled and read by the loop.
        Dim Material(10) As IAECMaterial

        ' Reihenfolge der Objekte in der Datenbank und auf dem Formular: 
        ' Oben beginnend von links nach rechts
        Dim Anzahl_Komponenten As Integer = 9

        ' The calculation-type setup and the enabling of selectors and thickness fields for
        ' Anzahl_Komponenten rows come before any selector is initialised.
        Berechungsart_Setzen(1, True, False, False, False, False, False)
        Materialauswahl_aktivieren(Anzahl_Komponenten)
        Materialdicke_aktivieren(Anzahl_Komponenten)

        ' Materials are looked up by name in the material database. Putz fills slots 4 and 6, and
        ' Daemmung fills slots 2 and 9.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_WM)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(7) = AECManager.MaterialDatabase.FindMaterial(Material_Gipskarton)
        Material(8) = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
        Material(9) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        Dim i As Integer
        For i = 1 To Anzahl_Komponenten
            ' Visible selector i gets Material(i) for i from 1 to 9. Selectors 0 and 10 are not
            ' initialised here, although Detail_107002_Bauen reads both.
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next i

        ' *** Dicke der 9 Komponenten ***
        Materialdicke_1_setzen(0.05, 0.03, 0.15)
        ' Each component gets three values, and in every call the first lies between the other
        ' two. For example, component 1 gets 0.05, which lies between 0.03 and 0.15.
        Materialdicke_2_setzen(0.05, 0.03, 0.2)
        Materialdicke_3_setzen(0.2, 0.1, 0.3)
        Materialdicke_4_setzen(0.01, 0.002, 0.05)
        Materialdicke_5_setzen(0.3, 0.24, 0.6)
        Materialdicke_6_setzen(0.015, 0.002, 0.05)
        Materialdicke_7_setzen(0.015, 0.01, 0.03)
        Materialdicke_8_setzen(0.02, 0.01, 0.05)
        Materialdicke_9_setzen(0.2, 0.1, 0.3)

        ' The preview for the template is requested only after materials and thicknesses have been
        ' set.
        Vorlage_Vorschau(107003)

    End Sub

    Private Sub Detail_107003_Vorschau()
        ' The path is built relative to the application folder, and each backslash is replaced by
        ' the platform's directory separator. Image.FromFile throws if the file is missing and
        ' keeps the file open while the image is in use, and with no Try here the error reaches
        ' the caller.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_107003.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub
#End Region

End Class
