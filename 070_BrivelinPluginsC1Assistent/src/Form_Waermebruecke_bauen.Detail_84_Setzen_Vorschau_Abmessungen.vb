' Builds one wall-connection detail for the form in three steps. The first seeds seven material
' layers with default materials and thickness triples, then hands detail number 84 to the preview
' template. The second loads the matching preview picture. The third turns the thicknesses entered
' for layers 1–4 into the shared Punkt coordinate array and the Wirkungslaenge array. It parses
' the Dicke_Material_1 to Dicke_Material_4 text boxes, so they must hold numbers whenever it runs.
Imports Torvolio.CyMath

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Defaults for detail 84: seven layers, each with a material taken from the material database
    ''' by name and a thickness triple.
    ''' </summary>
    Private Sub Detail_84_Setzen()
        Dim Anzahl_Schichten As Integer
        ' The upper bound of 10 gives slots 0 to 10; slot 0 stays unused and only slots 1 to 7 are
        ' filled, matching the 1-based layer numbers used by the selector loop.
        Dim Schicht_Material(10) As Torvolio.CaltaRa.Materials.IAECMaterial

        Berechungsart_Setzen(1, False, False, False, False, False, False)

        Anzahl_Schichten = 7

        ' The same count of 7 both enables the controls and bounds the selector loop below, so
        ' Auswahl_Material must reach index 7.
        Materialauswahl_aktivieren(Anzahl_Schichten)
        Materialdicke_aktivieren(Anzahl_Schichten)

        ' Layers 1 to 4 alternate board and insulation, layer 5 is solid wood, and layers 6 and 7
        ' repeat insulation and board.
        Schicht_Material(1) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Schicht_Material(2) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Schicht_Material(3) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)
        Schicht_Material(4) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)

        Schicht_Material(5) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holz)

        Schicht_Material(6) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
        Schicht_Material(7) = Torvolio.CaltaRa.AECManager.MaterialDatabase.FindMaterial(Material_Holzwerkstoffplatte)

        For Nr_Schicht As Integer = 1 To Anzahl_Schichten
            Auswahl_Material(Nr_Schicht).InitMaterialSelector(Schicht_Material(Nr_Schicht))
        Next

        ' For layers 1 to 4 the first argument lies between the second and third. Layers 5 to 7
        ' get all zeros even though they were given materials, and the geometry below reads only
        ' layers 1 to 4.
        Materialdicke_1_setzen(0.0125, 0.005, 0.05)
        Materialdicke_2_setzen(0.12, 0.1, 0.3)
        Materialdicke_3_setzen(0.0125, 0.005, 0.05)
        Materialdicke_4_setzen(0.04, 0.01, 0.15)
        Materialdicke_5_setzen(0, 0, 0)
        Materialdicke_6_setzen(0, 0, 0)
        Materialdicke_7_setzen(0, 0, 0)

        Vorlage_Vorschau(84)
    End Sub

    Private Sub Detail_84_Vorschau()
        ' The path is written with backslashes and then converted to the platform's separator, so
        ' the same literal works outside Windows; Image.FromFile throws FileNotFoundException if
        ' the picture is absent.
        PictureBox_Vorschau.Image = Image.FromFile((My.Application.Info.DirectoryPath & "\PlugIns\C1Assistent\Bild_84.png").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Recomputes all section points from the current text boxes. Each call starts from a fresh
    ''' Punkt array, so it can run again after any thickness edit.
    ''' </summary>
    Private Sub Detail_84_Abmessungen()
        Dim Breite_3D As Double
        ' The model extends three times the summed thickness of layers 1–4, but never less than 1.
        ' With the defaults, 0.0125 + 0.12 + 0.0125 + 0.04 = 0.185, times 3 gives 0.555, so
        ' Breite_3D becomes 1. CSng follows the current culture and throws on non-numeric text.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3 > 1 Then
            Breite_3D = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text)) * 3
        Else
            Breite_3D = 1
        End If

        ' ReDim without Preserve drops the previous points; slots 69–89, 94, 95, 98 and 99 stay
        ' unassigned.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(1)

        ' These four thicknesses are fixed here and do not come from the form.
        Dim Dicke_Estrich As Double = 0.05
        Dim Dicke_Holzwerkstoffplatte As Double = 0.08
        Dim Hoehe_Anschluss As Double = 0.08
        Dim Dicke_Dampfbremse As Double = 0.0125

        ' x = 0 is the inner face of layer 1; the layers stack toward negative x, and the model
        ' spans y from -Breite_3D to +Breite_3D.
        Punkt(1) = New Vector2(0.0#, 0.0#)
        Punkt(2) = New Vector2(0.0#, 0.0# + Breite_3D)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text), Breite_3D)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text), 0)

        ' Layer 2 near the origin is cut into a block from y = 0 up to Hoehe_Anschluss. Points
        ' 9–14 mark the remaining edges of layer 2 above that block.
        Punkt(5) = New Vector2(-CSng(Dicke_Material_1.Text), 0)
        Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), +Hoehe_Anschluss)
        Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), +Hoehe_Anschluss)
        Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0)

        Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text), +Hoehe_Anschluss)
        Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text), Breite_3D)

        Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Breite_3D)
        Punkt(12) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), +Hoehe_Anschluss)
        Punkt(13) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Breite_3D)
        Punkt(14) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), +Breite_3D)

        Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), +Breite_3D)
        Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -Breite_3D)

        ' Band of height Dicke_Dampfbremse just below y = 0, running from the inner face of layer
        ' 2 out to +Breite_3D.
        Punkt(17) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Dampfbremse)
        Punkt(18) = New Vector2(+Breite_3D, -Dicke_Dampfbremse)
        Punkt(19) = New Vector2(+Breite_3D, 0)
        Punkt(20) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0)

        ' Two stacked bands on the positive-x side: the screed from y = 0 to 0.05, then a
        ' Dicke_Dampfbremse layer from 0.05 to 0.0625.
        Punkt(21) = New Vector2(0, 0)
        Punkt(22) = New Vector2(+Breite_3D, 0)
        Punkt(23) = New Vector2(+Breite_3D, +Dicke_Estrich)
        Punkt(24) = New Vector2(0, +Dicke_Estrich)

        Punkt(25) = New Vector2(0, +Dicke_Estrich)
        Punkt(26) = New Vector2(+Breite_3D, +Dicke_Estrich)
        Punkt(27) = New Vector2(+Breite_3D, +Dicke_Estrich + Dicke_Dampfbremse)
        Punkt(28) = New Vector2(0, +Dicke_Estrich + Dicke_Dampfbremse)

        ' Everything down to y = -(Dicke_Dampfbremse + 2 × Dicke_Holzwerkstoffplatte) = -0.1725 is
        ' fixed. Only x depends on input, e.g. -0.1325 + 0.0125 = -0.12 with the defaults.
        Punkt(29) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(30) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Dampfbremse, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Dampfbremse, -Dicke_Dampfbremse)
        Punkt(32) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Dampfbremse)

        Punkt(33) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Dampfbremse, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)
        Punkt(34) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)

        Punkt(35) = New Vector2(0, -Dicke_Dampfbremse)
        Punkt(36) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Dampfbremse, -Dicke_Dampfbremse)
        Punkt(37) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Dampfbremse, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(38) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(39) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)
        Punkt(40) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + Dicke_Dampfbremse, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)

        ' Two board layers of 0.08 each lie under the thin band, spanning y from -0.0125 to
        ' -0.0925 and from -0.0925 to -0.1725, between x = 0 and +Breite_3D.
        Punkt(41) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)
        Punkt(42) = New Vector2(+Breite_3D, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)
        Punkt(43) = New Vector2(+Breite_3D, -Dicke_Dampfbremse)
        Punkt(44) = New Vector2(0, -Dicke_Dampfbremse)

        Punkt(45) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(46) = New Vector2(+Breite_3D, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(47) = New Vector2(+Breite_3D, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)
        Punkt(48) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte)

        ' Below the boards, layer 2 again has a block of height Hoehe_Anschluss, reaching y =
        ' -0.2525. Points 53–60 close layers 1 and 2 down to -Breite_3D.
        Punkt(49) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2 - Hoehe_Anschluss)
        Punkt(50) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2 - Hoehe_Anschluss)
        Punkt(51) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(52) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)

        Punkt(53) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Breite_3D)
        Punkt(54) = New Vector2(-CSng(Dicke_Material_1.Text), -Breite_3D)

        Punkt(55) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2 - Hoehe_Anschluss)
        Punkt(56) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2 - Hoehe_Anschluss)
        Punkt(57) = New Vector2(-CSng(Dicke_Material_1.Text), -Breite_3D)
        Punkt(58) = New Vector2(0, -Breite_3D)

        Punkt(59) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(60) = New Vector2(-CSng(Dicke_Material_1.Text), -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)

        ' A last thin band at y = -0.185 to -0.1725 sits under the lower board.
        Punkt(61) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2 - Dicke_Dampfbremse)
        Punkt(62) = New Vector2(+Breite_3D, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2 - Dicke_Dampfbremse)
        Punkt(63) = New Vector2(+Breite_3D, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)
        Punkt(64) = New Vector2(0, -Dicke_Dampfbremse - Dicke_Holzwerkstoffplatte * 2)

        ' Layer 4 runs undivided over the full height ±Breite_3D, from x = -(d1+d2+d3) to
        ' -(d1+d2+d3+d4).
        Punkt(65) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), -Breite_3D)
        Punkt(66) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -Breite_3D)
        Punkt(67) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), +Breite_3D)
        Punkt(68) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text), +Breite_3D)

        '   Maßlinien
        '   2 Detailschnittpunkte
        Punkt(90) = New Vector2(Punkt(27).x - 0.1, Punkt(2).y - 0.2)
        Punkt(91) = New Vector2(Punkt(27).x - 0.1, Punkt(62).y - 0.2)
        ' Points 92 and 93 share x, 0.05 outside layer 4, and differ only in y, from +Breite_3D to
        ' -Breite_3D.
        Punkt(92) = New Vector2(Punkt(68).x - 0.05, Punkt(15).y)
        Punkt(93) = New Vector2(Punkt(68).x - 0.05, Punkt(16).y)
        '   2 Symmetriepunkte
        Punkt(96) = New Vector2(0.0#, 0.0# + Breite_3D / 2)
        Punkt(97) = New Vector2(Punkt(65).x, 0.0# + Breite_3D / 2)
        Punkt(100) = New Vector2(0, Punkt(15).y + 0.3)
        ' The only entry filled is taken between the two vertical dimension anchors, whose
        ' separation is 2 × Breite_3D, which is 2 with the defaults.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(92), Punkt(93))
    End Sub

End Class
