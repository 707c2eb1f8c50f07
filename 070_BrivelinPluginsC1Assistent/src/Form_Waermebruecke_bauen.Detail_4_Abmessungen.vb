' Builds the outline points of a layered construction detail from the thickness text boxes
' Dicke_Material_1 to Dicke_Material_7, then derives three lengths from selected point pairs.
' Layers 1 to 3 stack leftward from x = 0 along negative x, and layers 4 to 7 stack downward from
' y = 0. A surrounding band reaches rightward to Breite_Umgebung, and an earth-fill depth chosen
' through Auswahl_Berechungsart raises several points. Results land in the form-level arrays Punkt
' and Wirkungslaenge, which are reallocated on every call, so anything reading them must run after
' Detail_4_Abmessungen.
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each thickness is converted with CSng wherever it is used, so non-numeric text throws
    ''' partway through with Punkt already reset; only indices 1 to 43 and 100 of Punkt are filled.
    ''' </summary>
    Private Sub Detail_4_Abmessungen()
        Dim Breite_Umgebung As Double
        ' Surrounding width is three times layers 1 to 3, but at least 1: thicknesses 0.2, 0.1 and
        ' 0.05 give 1.05, while 0.1, 0.1 and 0.1 give 0.9 and fall back to 1.
        If ((CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1) Then
            Breite_Umgebung = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            Breite_Umgebung = 1
        End If
        ' ReDim without Preserve discards the points of any earlier call.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(3)
        Dim Tiefe_Erdanschuettung As Double = 2
        ' Item data 0 or 1 takes the depth from Wert_Erdanschuettung; any other value keeps the
        ' default 2.
        Select Case Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            Case 0, 1
                Tiefe_Erdanschuettung = CSng(Wert_Erdanschuettung.Text)
            Case 2
                Tiefe_Erdanschuettung = 2
        End Select

        ' Reference line is y = -(d4 + d5); points 1 to 4 sit 2.5 above it, at x = 0 and at the
        ' left edge of layers 1, 2 and 3.
        Punkt(1) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        Punkt(2) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        Punkt(3) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        Punkt(4) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        ' Points 5 to 7 repeat the layer boundaries of points 1 to 3 on the reference line itself.
        Punkt(5) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(6) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(7) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        ' Point 8 lies d6 below the reference line, then is raised by the thickness of layer 3.
        Punkt(8) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) + CSng(Dicke_Material_3.Text))
        Punkt(9) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(10) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        ' Points 11, 13 and 15 reach 0.4 below the bottom of layer 6; points 14 and 15 are offset
        ' 0.05 right of x = 0.
        Punkt(11) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.4)
        Punkt(12) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(13) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.4)
        Punkt(14) = New CyMath.Vector2(0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(15) = New CyMath.Vector2(0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.4)
        ' Points 16, 17, 19, 25, 30 and 31 mark the right edge at x = Breite_Umgebung.
        Punkt(16) = New CyMath.Vector2(Breite_Umgebung, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(17) = New CyMath.Vector2(Breite_Umgebung, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(18) = New CyMath.Vector2(0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text))
        Punkt(19) = New CyMath.Vector2(Breite_Umgebung, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text))
        ' Points 20 to 24 bound a strip 1 wide left of the outer face, from the earth-fill depth
        ' above the reference line down to 1 below it.
        Punkt(20) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + Tiefe_Erdanschuettung)
        Punkt(21) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + Tiefe_Erdanschuettung)
        Punkt(22) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(23) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(24) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 1)
        Punkt(25) = New CyMath.Vector2(Breite_Umgebung, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 1)
        ' Points 26 to 31 outline the top band of layer 4, with a 0.02-wide strip next to x = 0.
        Punkt(26) = New CyMath.Vector2(0, 0)
        Punkt(27) = New CyMath.Vector2(0.02, 0)
        Punkt(28) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text))
        Punkt(29) = New CyMath.Vector2(0.02, -CSng(Dicke_Material_4.Text))
        Punkt(30) = New CyMath.Vector2(Breite_Umgebung, -CSng(Dicke_Material_4.Text))
        Punkt(31) = New CyMath.Vector2(Breite_Umgebung, 0)
        ' Points 32 and 33 sit halfway between the fill depth and 2.5 above the reference line; a
        ' depth of 1 gives 1.75.
        Punkt(32) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Tiefe_Erdanschuettung + (2.5 - Tiefe_Erdanschuettung) / 2))
        Punkt(33) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Tiefe_Erdanschuettung + (2.5 - Tiefe_Erdanschuettung) / 2))
        ' Points 34 and 35 lie on the vertical midline of the surrounding band.
        Punkt(34) = New CyMath.Vector2(Breite_Umgebung / 2, 0)
        Punkt(35) = New CyMath.Vector2(Breite_Umgebung / 2, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - CSng(Dicke_Material_7.Text))
        ' Points 36 and 37 sit at half the fill depth above the reference line.
        Punkt(36) = New CyMath.Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Tiefe_Erdanschuettung / 2))
        Punkt(37) = New CyMath.Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Tiefe_Erdanschuettung / 2))

        ' Points 38 to 43 copy coordinates from points set above, so they must be built after
        ' them.
        Punkt(38) = New CyMath.Vector2(Punkt(4).x, Punkt(4).y)
        Punkt(39) = New CyMath.Vector2(Punkt(4).x, Punkt(21).y)
        Punkt(40) = New CyMath.Vector2(Punkt(4).x, Punkt(18).y)
        Punkt(41) = New CyMath.Vector2(Punkt(4).x, Punkt(15).y)
        Punkt(42) = New CyMath.Vector2(Punkt(16).x, Punkt(15).y)
        Punkt(43) = New CyMath.Vector2(Punkt(34).x, Punkt(36).y)
        ' Point 100 is placed 0.3 above point 1.
        Punkt(100) = New CyMath.Vector2(Punkt(1).x, Punkt(1).y + 0.3)

        ' Both points lie on the outer face x = -(d1 + d2 + d3), at 2.5 and at the fill depth
        ' above the reference line; with depth 2 they are 0.5 apart.
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(39), Punkt(38))
        ' Continues down the outer face from the fill depth to the bottom of layer 7.
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(40), Punkt(39))
        ' Horizontal pair at the height of point 15, from the outer face to Breite_Umgebung,
        ' spanning d1 + d2 + d3 + Breite_Umgebung.
        Wirkungslaenge(3) = Punkt_Abstand(Punkt(41), Punkt(42))
    End Sub


End Class
