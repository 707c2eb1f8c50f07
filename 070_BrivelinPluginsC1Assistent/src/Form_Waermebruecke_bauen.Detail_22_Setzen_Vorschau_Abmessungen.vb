' Sets up the form for detail 22, where a rendered outer wall with render on both sides meets a
' ceiling of screed, insulation and reinforced concrete, with masonry below and soil in the last
' slot. Detail_22_Setzen picks the calculation mode, activates eight material and thickness
' fields, preselects each material by a name looked up in the material database, proposes default
' thicknesses and finally calls Vorlage_Vorschau(22). Detail_22_Abmessungen later reads the
' thickness text boxes back and turns them into the shared point array Punkt and the two effective
' lengths in Wirkungslaenge, so those text boxes must hold numbers by then. Detail_22_Vorschau
' only loads the preview picture.
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order matters: the fields are activated first, then the materials are chosen, then the
    ''' thicknesses are set, and only then is the preview built from these values.
    ''' </summary>
    Private Sub Detail_22_Setzen()

        'In diesem Unterprogramm erfolgt das Setzen der Kontrollelemente

        'Deklaration der lokalen Felder
        Dim v_Vorlage(10) As IAECMaterial

        'Das Formularfeld für die Berechnunsgart aktivieren

        Berechungsart_Setzen(1, False, False, False, True, False, False)

        'Das Formularfeld für Materialauswahl aktivieren
        Dim v_anzahl_material As Integer = 8
        ' The same count drives both activation calls and the selector loop below, so raising it
        ' means filling matching v_Vorlage slots; the array only goes up to index 10, and index 0
        ' stays unused.
        Materialauswahl_aktivieren(v_anzahl_material)

        'Das Formularfeld für Materialdicken aktivieren
        Materialdicke_aktivieren(v_anzahl_material)

        'Für jedes aktivierte Materialfeld setzen wir die Drop-Down-Auswahl 
        'entsprechend dem Profil fest

        'Im Feld 1 steht der Putz, ...
        v_Vorlage(1) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        'Im Feld 2 steht das Mauerwerk, ...
        v_Vorlage(2) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        'Im Feld 3 wieder Putz, ...
        v_Vorlage(3) = AECManager.MaterialDatabase.FindMaterial(Material_Putz)
        'Feld 4 ist der Estrich, ...
        v_Vorlage(4) = AECManager.MaterialDatabase.FindMaterial(Material_Estrich)
        'Es folgt die Dämmung, ...
        v_Vorlage(5) = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        'Die Decke ist aus Stahlbeton, ...
        v_Vorlage(6) = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
        'Der Rest ist Mauerwerk, ...
        v_Vorlage(7) = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_1)
        'Wobei nur das obere Feld Erdreich ist.
        v_Vorlage(8) = AECManager.MaterialDatabase.FindMaterial(Material_Erdreich)


        'So - jetzt können wir die Auswahl eintragen
        For i As Integer = 1 To v_anzahl_material
            ' Selectors and templates are both numbered from 1, so slot i of the form gets the
            ' material found for slot i above.
            Auswahl_Material(i).InitMaterialSelector(v_Vorlage(i))
        Next

        'Nach den Materialien sind jetzt die Dicken dran
        'Deren Dicken sind bereits aus dem Profilassistenten bekannt
        'Wir versuchen also, diese sinnvoll zu setzen
        '1: Putz
        Materialdicke_1_setzen(0.01, 0.005, 0.03)
        '2: Mauerwerk
        Materialdicke_2_setzen(0.3, 0.24, 0.6)
        '3: Putz
        Materialdicke_3_setzen(0.015, 0.01, 0.03)
        '4: Estrich
        Materialdicke_4_setzen(0.05, 0.03, 0.1)
        '5: Daemmung
        Materialdicke_5_setzen(0.03, 0.03, 0.2)
        '6: Decke aus Stahlbeton
        Materialdicke_6_setzen(0.2, 0.14, 0.3, 2, 0.01)
        '7: Mauerwerk
        Materialdicke_7_setzen(0.3, 0.3, 0.5)
        '8: Erdreich oder leer
        Materialdicke_8_setzen(0, 0, 0)

        'Nachdem die grundsätzlichen Daten eingetragen sind, können wir die Punkte (die schließlich hier sitzen) bestimmen und eintragen
        Vorlage_Vorschau(22)
    End Sub

    ''' <summary>
    ''' Shows the fixed preview picture for this detail and reads none of the entered values.
    ''' </summary>
    Private Sub Detail_22_Vorschau()
        ' The path is written with backslashes and then switched to the platform's separator so
        ' the same string works where the separator is '/'. Image.FromFile throws if the picture
        ' is missing.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_22.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub


    ''' <summary>
    ''' All coordinates are in the same unit as the thicknesses. The origin is the top of the screed
    ''' at the inner wall face. Wall layers 1 to 3 run to negative x, and ceiling layers 4 to 6 run
    ''' to negative y. CSng raises an exception when a thickness box holds no number.
    ''' </summary>
    Private Sub Detail_22_Abmessungen()

        'Wir versuchen hier eine sinnvolle Höhe des Profilbereiches herauszubekommen
        Dim v_ymax As Double
        ' The height of the section is three times the total thickness of the wall, but never less
        ' than 1. With 0.01, 0.3 and 0.015 the sum 0.325 times 3 gives 0.975, so the height stays
        ' 1; with 0.35 masonry it gives 1.125.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
            v_ymax = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            v_ymax = 1
        End If

        'jetzt richten wir uns nach v_ymax

        ReDim Punkt(100)
        ' ReDim without Preserve discards any points from an earlier detail. Punkt keeps slots 0
        ' to 100, and only the slots assigned below get values here.
        ReDim Wirkungslaenge(2)
        ' Points 1 to 4 are the top edges of the wall layers at height v_ymax; with the example
        ' thicknesses, point 4 lies at (-0.325, 1).
        Punkt(1) = New Vector2(0, v_ymax)
        Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), v_ymax)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), v_ymax)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), v_ymax)
        ' Points 5 to 8 repeat the layer borders at the underside of the insulation; with screed
        ' 0.05 and insulation 0.03 their y is -0.08.
        Punkt(5) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        ' The 0.005 offset puts these points just inside the outer face of the wall, 5 mm in from
        ' point 8.
        Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + 0.005, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        ' The ceiling slab reaches 0.15 past the inner face of the masonry; with the example, x =
        ' -0.31 + 0.15 = -0.16, and point 11 lies one slab thickness lower.
        Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.15, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.15, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(12) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + 0.005, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(13) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(14) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + 0.005, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.2)
        ' Points 15 to 19 outline a region 1 to the outside of the masonry and a wall below that
        ' extends v_ymax under the slab and is as thick as layer 7.
        Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.2)
        Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - v_ymax)
        Punkt(17) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - v_ymax)
        Punkt(18) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_7.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - v_ymax)
        Punkt(19) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_7.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(20) = New Vector2(v_ymax, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(21) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(22) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(23) = New Vector2(v_ymax, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        ' Points 24 to 29 mark the screed layer at the top of the floor, with a narrow strip 0.02
        ' wide at the wall face and the far end at x = v_ymax.
        Punkt(24) = New Vector2(0, 0)
        Punkt(25) = New Vector2(0.02, 0)
        Punkt(26) = New Vector2(0, -CSng(Dicke_Material_4.Text))
        Punkt(27) = New Vector2(0.02, -CSng(Dicke_Material_4.Text))
        Punkt(28) = New Vector2(v_ymax, -CSng(Dicke_Material_4.Text))
        Punkt(29) = New Vector2(v_ymax, 0)
        ' Points 30 to 37 are the midpoints of the upper wall, the lower wall and the floor,
        ' halfway along the extent v_ymax.
        Punkt(30) = New Vector2(0, v_ymax / 2)
        Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), v_ymax / 2)
        Punkt(32) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_7.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - v_ymax / 2)
        Punkt(33) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - v_ymax / 2)
        Punkt(34) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(35) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(36) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_7.Text) + CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - v_ymax)
        Punkt(37) = New Vector2(v_ymax / 2, 0)
        ' Points 40 to 45 are built from coordinates of earlier points, so they must come after
        ' points 4, 7, 17, 30, 32 and 37.
        Punkt(40) = New Vector2(Punkt(4).x, Punkt(7).y)
        Punkt(41) = New Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(42) = New Vector2(Punkt(4).x, Punkt(17).y)
        Punkt(43) = New Vector2(Punkt(4).x, Punkt(7).y)
        Punkt(44) = New Vector2(Punkt(37).x, Punkt(30).y)
        Punkt(45) = New Vector2(Punkt(37).x, Punkt(32).y)


        'Berechnungsbreich anpassen
        'Wieviel Toleranz nach oben?
        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)

        'Wirkungslaengen
        Wirkungslaenge(1) = v_ymax + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text)
        ' The effective lengths run from the far edges to the layer borders. With v_ymax 1, screed
        ' 0.05, insulation 0.03 and slab 0.2, they come to 1.08 and 1.2.
        Wirkungslaenge(2) = v_ymax + CSng(Dicke_Material_6.Text)

    End Sub

End Class
