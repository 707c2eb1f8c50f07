' Builds a thermal-bridge model from a chosen template and can then calculate it. A click on the
' build button reads the numeric code stored with the selected template entry and runs the
' matching Detail_N_Bauen routine. If the checkbox is ticked, it then starts the calculation on
' the active view. For template 1, the routines here set up the calculation options, six material
' selectors with their thickness fields and the preview image. They also turn the thickness texts
' into the shared Punkt coordinate array and the two Wirkungslaenge lengths. Detail_1_Abmessungen
' rewrites these shared arrays, so anything that reads them must run after it.
Imports Torvolio.CaltaRa
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath
Imports Torvolio.PrilaZo
Imports Torvolio.CyPlugIn
Imports Torvolio.CaltaRa.Materials
Imports Brivelin.Plugins.PsiTherm
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Variables"

#Region "Materialvariablen"

#End Region

#End Region

#Region "Funktionsformulare"

#Region "Button WB erstellen"

    Private Sub Button_WB_erstellen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_WB_erstellen.Click

        ' The dispatch uses the item data attached to the list entry, not its position, so
        ' reordering the entries does not change which routine runs. A code with no matching Case
        ' builds nothing, but the calculation step below still runs if it is requested.
        Select Case VB6.GetItemData(Me.Auswahl_Vorlage, Me.Auswahl_Vorlage.SelectedIndex)

            Case 1 : Detail_1_Bauen()
            Case 2 : Detail_2_Bauen()
            Case 3 : Detail_3_Bauen()
            Case 4 : Detail_4_Bauen()

            Case 10 : Detail_10_Bauen()
            Case 11 : Detail_11_Bauen()

            Case 20 : Detail_20_Bauen()
            Case 21 : Detail_21_Bauen()
            Case 22 : Detail_22_Bauen()

            Case 30 : Detail_30_Bauen()
            Case 31 : Detail_31_Bauen()
            Case 32 : Detail_32_Bauen()

            Case 40 : Detail_40_Bauen()
            Case 41 : Detail_41_Bauen()
            Case 42 : Detail_42_Bauen()
            Case 43 : Detail_43_Bauen()
            Case 44 : Detail_44_Bauen()
            Case 45 : Detail_45_Bauen()

            Case 50 : Detail_50_Bauen()
            Case 51 : Detail_51_Bauen()
            Case 52 : Detail_52_Bauen()
            Case 53 : Detail_53_Bauen()
            Case 54 : Detail_54_Bauen()
            Case 55 : Detail_55_Bauen()

            Case 60 : Detail_60_Bauen()
            Case 61 : Detail_61_Bauen()
            Case 62 : Detail_62_Bauen()
            Case 63 : Detail_63_Bauen()
            Case 64 : Detail_64_Bauen()
            Case 65 : Detail_65_Bauen()

            Case 70 : Detail_70_Bauen()
            Case 71 : Detail_71_Bauen()
            Case 72 : Detail_72_Bauen()
            Case 73 : Detail_73_Bauen()

            Case 80 : Detail_80_Bauen()
            Case 81 : Detail_81_Bauen()
            Case 82 : Detail_82_Bauen()
            Case 83 : Detail_83_Bauen()
            Case 84 : Detail_84_Bauen()
            Case 85 : Detail_85_Bauen()

            Case 90 : Detail_90_Bauen()
            Case 91 : Detail_91_Bauen()
            Case 92 : Detail_92_Bauen()
            Case 93 : Detail_93_Bauen()

            Case 100 : Detail_100_Bauen()
            Case 101 : Detail_101_Bauen()

            Case 110 : Detail_110_Bauen()
            Case 111 : Detail_111_Bauen()

            Case 120 : Detail_120_Bauen()
            Case 121 : Detail_121_Bauen()
            Case 122 : Detail_122_Bauen()
            Case 123 : Detail_123_Bauen()

            Case 130 : Detail_130_Bauen()
            Case 131 : Detail_131_Bauen()
            Case 132 : Detail_132_Bauen()
            Case 133 : Detail_133_Bauen()

            Case 140 : Detail_140_Bauen()
            Case 141 : Detail_141_Bauen()
            Case 142 : Detail_142_Bauen()
            Case 143 : Detail_143_Bauen()
            Case 144 : Detail_144_Bauen()


            Case 101004 : Detail_101004_Bauen()
            Case 101005 : Detail_101005_Bauen()
            Case 1010051 : Detail_1010051_Bauen()
            Case 101007 : Detail_101007_Bauen()
            Case 1010071 : Detail_1010071_Bauen()
            Case 101009 : Detail_101009_Bauen()

            Case 101010 : Detail_101010_Bauen()
            Case 1010101 : Detail_1010101_Bauen()

            Case 101012 : Detail_101012_Bauen()
            Case 1010121 : Detail_1010121_Bauen()

            Case 101014 : Detail_101014_Bauen()
            Case 1010141 : Detail_1010141_Bauen()

            Case 102001 : Detail_102001_Bauen()
            Case 102005 : Detail_102005_Bauen()
            Case 102006 : Detail_102006_Bauen()
            Case 102007 : Detail_102007_Bauen()
            Case 102009 : Detail_102009_Bauen()

            Case 103003 : Detail_103003_Bauen()
            Case 103004 : Detail_103004_Bauen()
            Case 103007 : Detail_103007_Bauen()
            Case 103008 : Detail_103008_Bauen()
            Case 103009 : Detail_103009_Bauen()
            Case 103010 : Detail_103010_Bauen()
            Case 103013 : Detail_103013_Bauen()
            Case 103014 : Detail_103014_Bauen()
            Case 103015 : Detail_103015_Bauen()
            Case 103016 : Detail_103016_Bauen()

            Case 104001 : Detail_104001_Bauen()
            Case 104004 : Detail_104004_Bauen()
            Case 104005 : Detail_104005_Bauen()

            Case 105001 : Detail_105001_Bauen()

            Case 107001 : Detail_107001_Bauen()
            Case 107002 : Detail_107002_Bauen()
            Case 107003 : Detail_107003_Bauen()
            Case 107004 : Detail_107004_Bauen()
            Case 107005 : Detail_107005_Bauen()
            Case 107009 : Detail_107009_Bauen()
            Case 107010 : Detail_107010_Bauen()
            Case 107011 : Detail_107011_Bauen()
            Case 107012 : Detail_107012_Bauen()

            Case 108001 : Detail_108001_Bauen()
            Case 108002 : Detail_108002_Bauen()
            Case 108003 : Detail_108003_Bauen()
            Case 108004 : Detail_108004_Bauen()
            Case 108009 : Detail_108009_Bauen()
            Case 108010 : Detail_108010_Bauen()
            Case 108011 : Detail_108011_Bauen()
            Case 108021 : Detail_108021_Bauen()
            Case 108023 : Detail_108023_Bauen()
            Case 108025 : Detail_108025_Bauen()
            Case 108026 : Detail_108026_Bauen()
            Case 108027 : Detail_108027_Bauen()
            Case 108028 : Detail_108028_Bauen()

            Case 109001 : Detail_109001_Bauen()
            Case 109002 : Detail_109002_Bauen()
            Case 109005 : Detail_109005_Bauen()
            Case 109006 : Detail_109006_Bauen()
            Case 109008 : Detail_109008_Bauen()
            Case 109009 : Detail_109009_Bauen()

            Case 109014 : Detail_109014_Bauen()
            Case 109015 : Detail_109015_Bauen()
            Case 109019 : Detail_109019_Bauen()

            Case 116001 : Detail_116001_Bauen()
            Case 116002 : Detail_116002_Bauen()
            Case 116003 : Detail_116003_Bauen()
            Case 116004 : Detail_116004_Bauen()
            Case 116006 : Detail_116006_Bauen()

            Case 116013 : Detail_116013_Bauen()
            Case 116014 : Detail_116014_Bauen()
            Case 116015 : Detail_116015_Bauen()
            Case 116016 : Detail_116016_Bauen()
            Case 116017 : Detail_116017_Bauen()
            Case 116018 : Detail_116018_Bauen()
            Case 116019 : Detail_116019_Bauen()

            Case 119020 : Detail_119020_Bauen()
            Case 119021 : Detail_119021_Bauen()
            Case 119031 : Detail_119031_Bauen()

        End Select

        ' This runs only after the Select Case, so the calculation sees whatever the chosen build
        ' routine left in the active view.
        If Me.Auswahl_Berechnung_Starten.Checked Then
            Berechnung_starten()
        End If

    End Sub

    Private Sub Berechnung_starten()

        Try

            ' The active view and the PsiTherm object are fetched fresh on each call rather than
            ' kept in fields.
            Dim Sicht As IView = CyCore.Application.ActiveView
            Dim PsiThermObjekt As IPsiTherm = PsiTherm.PsiTherm.PsiThermObject

            ' Without a PsiTherm object there is nothing to calculate, so the user is told and the
            ' routine stops before any view is used.
            If PsiThermObjekt Is Nothing Then
                MessageBox.Show("Es IST keine Wärmebrücke im Projekt vorhanden! ")
                Exit Sub
            End If

            ' The detail is looked up per view, so a detail that exists only in another window is
            ' not found here and produces the second message.
            Dim Detail As IPsiDetailElement = PsiThermObjekt.GetCurrentDetail(Sicht)

            If Detail Is Nothing Then
                MessageBox.Show("Es ist keine Wärmebrücke im aktivem Fenster vorhanden !")
                Exit Sub
            End If

            ' Calculate reports failure through its return value. The detail's calculation type
            ' only chooses the message text: Psi value, fRSi value, or a generic text for any
            ' other type.
            If Not PsiThermObjekt.Calculate(Sicht, False) Then
                Dim Berechnungsart As eCalculationType = Detail.CalculationType

                Select Case Berechnungsart
                    Case eCalculationType.Psi_Wert
                        MessageBox.Show("Die Berechnung des Psi-Wertes ist fehlgeschlagen")

                    Case eCalculationType.fRSi_Wert
                        MessageBox.Show("Die Berechnung des fRSI-Wertes ist fehlgeschlagen")

                    Case Else
                        MessageBox.Show("Fataler Fehler. Die Berechnung ist fehlgeschlagen")
                End Select
            End If

            ' Zooming and switching to the catalog page also happen after a failed calculation,
            ' because the failure branch does not exit.
            Detail.ZoomAll()
            PsiThermObjekt.ActivateCatalogPage()

        Catch ex As Exception
            ' Any exception from the steps above ends here and is shown as its message and stack
            ' trace joined by a slash. Nothing is rethrown, so the click handler returns normally.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try

    End Sub


#End Region


    ''' <summary>
    ''' Prepares the form for template 1: it sets the calculation options, enables six material and
    ''' thickness inputs, preselects materials and thickness settings, and shows the preview.
    ''' </summary>
    Private Sub Detail_1_Setzen()

        Dim Anzahl_Material As Integer

        ' The array bounds 0 to 10 leave room beyond the six materials used here. Index 0 stays
        ' empty so that Material(i) lines up with Auswahl_Material(i) and with the Materialdicke_i
        ' routines.
        Dim Material(10) As IAECMaterial

        Berechungsart_Setzen(0, False, False, False, True, True, False)

        ' This count drives both the enabling of inputs and the loop below, so it must match the
        ' number of Material entries filled in.
        Anzahl_Material = 6
        Materialauswahl_aktivieren(Anzahl_Material)
        Materialdicke_aktivieren(Anzahl_Material)

        ' Each lookup uses a material name held in a form field, and its result goes unchanged
        ' into the selector, whatever FindMaterial returns.
        Material(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        Material(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        Material(3) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        Material(4) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Material(5) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        Material(6) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)

        For i = 1 To Anzahl_Material
            Auswahl_Material(i).InitMaterialSelector(Material(i))
        Next

        ' Each Materialdicke_n_setzen routine receives three numbers for its thickness field. The
        ' fifth call passes two more, and the sixth passes zeros. Detail_1_Abmessungen reads only
        ' thicknesses 1 to 5.
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        Materialdicke_3_setzen(0.05, 0.03, 0.1)
        Materialdicke_4_setzen(0.05, 0.03, 0.2)
        Materialdicke_5_setzen(0.2, 0.14, 0.3, 2, 0.01)
        Materialdicke_6_setzen(0, 0, 0)

        Vorlage_Vorschau(1)

    End Sub


    ''' <summary>
    ''' Loads the template 1 sketch from the PlugIns\C1Assistent folder below the application
    ''' directory.
    ''' </summary>
    Private Sub Detail_1_Vorschau()

        ' The path is written with backslashes and then converted to the platform's directory
        ' separator, so it also resolves where the separator differs. Bitmap.FromFile throws if
        ' the file is missing.
        Me.PictureBox_Vorschau.Image = Bitmap.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_1.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))

    End Sub

    ''' <summary>
    ''' Converts the thickness texts into the points of the template 1 geometry and the two
    ''' effective lengths. Below, d1 to d5 stand for the parsed values of Dicke_Material_1 to 5.
    ''' </summary>
    Private Sub Detail_1_Abmessungen()

        Dim Hoehe As Double

        ' Hoehe is three times d1 plus d2, but at least 1. Example: 0.01 and 0.3 give 0.93, so
        ' Hoehe becomes 1; 0.01 and 0.36 give 1.11, which is kept. CSng parses with the current
        ' culture and throws on non-numeric text.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)) * 3 > 1 Then
            Hoehe = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)) * 3
        Else
            Hoehe = 1
        End If

        ' ReDim without Preserve discards the previous points and lengths, so values from another
        ' template cannot carry over. Indices 0, 17, 18 and 39 to 99 are not assigned here.
        ReDim Punkt(100), Wirkungslaenge(2)

        ' Layers 1 and 2 lie to the left of x = 0, with layer 1 nearer, reaching to x = -(d1+d2).
        ' Points 1 to 3 mark these three x positions at the top, y = Hoehe.
        Punkt(1) = New Vector2(0, Hoehe)
        Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), Hoehe)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Hoehe)
        ' Points 4 to 6 mark the same three x positions at y = -(d3+d4), the underside of layers 3
        ' and 4, which start at y = 0.
        Punkt(4) = New Vector2(0, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        Punkt(5) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        ' Points 7 to 14 sit at or near the bottom of layer 5, at y = -(d3+d4+d5). They use fixed
        ' offsets of 0.05 upward or sideways and 0.4 downward.
        Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 0.05)
        Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 0.05, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 0.05, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(11) = New Vector2(0, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(12) = New Vector2(0, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(13) = New Vector2(0.05, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(14) = New Vector2(0.05, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        ' Point 15 lies 1 above the underside of layers 3 and 4 on the line x = -(d1+d2). Points
        ' 16 and 19 put the right edge at x = Hoehe, so the model reaches as far right as it
        ' reaches up.
        Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + 1)
        Punkt(16) = New Vector2(Hoehe, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(19) = New Vector2(Hoehe, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        ' Points 20 to 23 extend the outline 1 further left than x = -(d1+d2) and 3 below the
        ' underside of layers 3 and 4.
        Punkt(20) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + 1)
        Punkt(21) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        Punkt(22) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - 3)
        Punkt(23) = New Vector2(Hoehe, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - 3)
        ' Points 24 to 29 lie on the lines y = 0 and y = -d3, between x = 0 and x = Hoehe, with an
        ' extra pair 0.02 to the right of x = 0.
        Punkt(24) = New Vector2(0, 0)
        Punkt(25) = New Vector2(0.02, 0)
        Punkt(26) = New Vector2(0, -CSng(Dicke_Material_3.Text))
        Punkt(27) = New Vector2(0.02, -CSng(Dicke_Material_3.Text))
        Punkt(28) = New Vector2(Hoehe, -CSng(Dicke_Material_3.Text))
        Punkt(29) = New Vector2(Hoehe, 0)
        ' Points 30 to 33 are midpoints. Two sit at half height on the vertical lines x = 0 and x
        ' = -(d1+d2). Two sit at half width on y = 0 and on the underside of layers 3 and 4.
        Punkt(30) = New Vector2(0, Hoehe / 2)
        Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Hoehe / 2)
        Punkt(32) = New Vector2(Hoehe / 2, 0)
        Punkt(33) = New Vector2(Hoehe / 2, -CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))

        ' Points 34 and 35 are new Vector2 objects with the coordinates of points 6 and 3.
        Punkt(34) = New Vector2(Punkt(6).x, Punkt(6).y)
        Punkt(35) = New Vector2(Punkt(3).x, Punkt(3).y)

        ' Points 36 and 37 take the x of points 8 and 16 and the y of point 10, which is 0.4 below
        ' layer 5.
        Punkt(36) = New Vector2(Punkt(8).x, Punkt(10).y)
        Punkt(37) = New Vector2(Punkt(16).x, Punkt(10).y)

        ' Point 38 is (Hoehe/2, Hoehe/2): the x of point 32 combined with the y of point 30.
        Punkt(38) = New Vector2(Punkt(32).x, Punkt(30).y)

        ' Point 100 sits 0.3 above point 1, at x = 0.
        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)


        ' Wirkungslaenge(1) is the vertical distance from point 1 down to point 4.
        ' Wirkungslaenge(2) is the horizontal distance from point 3 to point 19. Example: d1 0.01,
        ' d2 0.3, d3 0.05 and d4 0.05 give Hoehe 1, so the lengths are 1.1 and 1.31.
        Wirkungslaenge(1) = Hoehe + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)
        Wirkungslaenge(2) = Hoehe + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)

    End Sub

#End Region

End Class
