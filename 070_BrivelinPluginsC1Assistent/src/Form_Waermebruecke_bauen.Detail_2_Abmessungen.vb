' Builds the corner geometry for detail 2 from the layer thicknesses typed into the
' Dicke_Material_1 to _6 text boxes. It fills the shared Punkt array with Vector2 coordinates and
' Wirkungslaenge with two lengths. Materials 1 and 2 stack leftward from x = 0. Materials 3 to 6
' stack downward from y = 0. Each text box must hold a number CSng can convert, or the conversion
' throws.
Imports Torvolio.CyMath
Imports System.Math
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    Private Sub Detail_2_Abmessungen()

        ' Punkt_19 is the outer extent: three times the combined thickness of materials 1 and 2,
        ' but never below 1. For example, 0.2 + 0.1 gives 0.9, so it becomes 1; 0.3 + 0.1 gives
        ' 1.2, which is kept.
        Dim Punkt_19 As Double
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)) * 3 > 1 _
        Then Punkt_19 = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)) * 3 _
        Else Punkt_19 = 1

        ' ReDim discards any earlier points. Only indices 1 to 38 and 100 are filled; the rest
        ' stay at their default.
        ReDim Punkt(100)
        ReDim Wirkungslaenge(2)

        ' Points 1 to 3 lie on the top edge, at x = 0 and at the left faces of materials 1 and 2.
        Punkt(1) = New Vector2(0, Punkt_19)
        Punkt(2) = New Vector2(0 - CSng(Dicke_Material_1.Text), Punkt_19)
        Punkt(3) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Punkt_19)

        ' Points 4 to 6 repeat those x positions at the bottom face of material 4.
        Punkt(4) = New Vector2(0, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        Punkt(5) = New Vector2(0 - CSng(Dicke_Material_1.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        Punkt(6) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))

        ' Points 7 to 10 use fixed offsets of 0.05 and 0.4 around the lower left corner under
        ' material 5.
        Punkt(7) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 0.05)
        Punkt(8) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(9) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 0.05, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(10) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 0.05, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)

        ' Points 11 to 14 outline a strip from x = 0 to 0.05, running 0.4 below material 5.
        Punkt(11) = New Vector2(0, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(12) = New Vector2(0, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)
        Punkt(13) = New Vector2(0.05, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(14) = New Vector2(0.05, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 0.4)

        Punkt(15) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + 1)
        Punkt(16) = New Vector2(Punkt_19, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(17) = New Vector2(0.05, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(18) = New Vector2(Punkt_19, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))

        Punkt(19) = New Vector2(Punkt_19, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))
        ' Points 20 to 23 reach 1 unit beyond the left face and 3 units below material 4.
        Punkt(20) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) + 1)
        Punkt(21) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text))

        Punkt(22) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - 1, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - 3)
        Punkt(23) = New Vector2(Punkt_19, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - 3)

        ' Points 24 to 29 outline the material 3 band, with a 0.02 offset at x = 0.
        Punkt(24) = New Vector2(0, 0)
        Punkt(25) = New Vector2(0.02, 0)
        Punkt(26) = New Vector2(0, 0 - CSng(Dicke_Material_3.Text))
        Punkt(27) = New Vector2(0.02, 0 - CSng(Dicke_Material_3.Text))
        Punkt(28) = New Vector2(Punkt_19, 0 - CSng(Dicke_Material_3.Text))
        Punkt(29) = New Vector2(Punkt_19, 0)
        ' Points 30 to 33 sit at half of Punkt_19.
        Punkt(30) = New Vector2(0, Punkt_19 / 2)

        Punkt(31) = New Vector2(0 - CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Punkt_19 / 2)
        Punkt(32) = New Vector2(Punkt_19 / 2, 0)

        Punkt(33) = New Vector2(Punkt_19 / 2, 0 - CSng(Dicke_Material_3.Text) - CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))

        ' These points copy coordinates from points set above, so they must stay after those
        ' assignments.
        Punkt(34) = New Vector2(Punkt(6).x, Punkt(17).y)
        Punkt(35) = New Vector2(Punkt(3).x, Punkt(3).y)
        Punkt(36) = New Vector2(Punkt(8).x, Punkt(14).y)
        Punkt(37) = New Vector2(Punkt(16).x, Punkt(14).y)
        Punkt(38) = New Vector2(Punkt(32).x, Punkt(30).y)


        ' Point 100 lies 0.3 above point 1.
        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)

        ' Each length adds Punkt_19 to the total thickness of one layer stack. For example,
        ' Punkt_19 = 1 with materials 1 and 2 at 0.2 and 0.1 gives Wirkungslaenge(2) = 1.3.
        Wirkungslaenge(1) = Punkt_19 + CSng(Dicke_Material_3.Text) + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text)
        Wirkungslaenge(2) = Punkt_19 + CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text)


    End Sub

End Class
