' Builds the corner and reference points for detail 60 from the layer thicknesses typed into
' Dicke_Material_1 to Dicke_Material_6, plus a fixed screw height of 0.25 and width of 0.07, and
' stores them in the form's Punkt and Wirkungslaenge arrays. Layers 1 to 3 stack leftward from x =
' 0, layers 4 to 6 stack downward from y = 0, and a screw slot sits below layer 6. The margin
' Randomrange1 sets how far the geometry reaches above, to the right and below the layers. Points
' from 50 on copy coordinates from earlier points, so the order of the assignments matters.
Option Explicit On
Imports Torvolio.PrilaZo
Imports Torvolio.CyMath
Imports Torvolio.CaltaRa
Imports System.Resources

Partial Public Class Form_Waermebruecke_bauen
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Every thickness is parsed again with CSng at each use, under the current culture; empty or
  ''' non-numeric text throws InvalidCastException, and if that happens after the ReDim, Punkt is
  ''' left only partly filled.
  ''' </summary>
  Private Sub Detail_60_Abmessungen()


    '###Detail 60
    Dim Randomrange1 As Double
    ' The margin is three times the combined thickness of layers 1 to 3, but never below 1. For
    ' example, 0.1 + 0.2 + 0.05 = 0.35 gives 1.05, while a sum of 0.2 gives 0.6, so 1 is used.
    If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
      Randomrange1 = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
    Else
      Randomrange1 = 1
    End If

    ' ReDim without Preserve discards the previous contents. Indices 0, 45 to 49 and 56 to 99 are
    ' never set here and keep their default value.
    ReDim Punkt(100)
    ReDim Wirkungslaenge(2)
    Dim Schraubenhöhe As Double = 0.25
    Dim Schraubenbreite As Double = 0.07
    ' Offset from the left edge of layer 3 that centres the screw on layers 1 to 3. For a sum of
    ' 0.35 it gives 0.175 - 0.035 = 0.14, so the slot spans x = -0.21 to -0.14, centred on -0.175.
    Dim Mitte_Spalt As Double = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) / 2 - Schraubenbreite / 2

    ' Points 1 to 4 lie on the top edge at y = Randomrange1, one at x = 0 and one at each leftward
    ' layer boundary.
    Punkt(1) = New Vector2(0, Randomrange1)
    Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), Randomrange1)
    Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), Randomrange1)
    Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Randomrange1)
    ' Points 5 to 8 repeat those x positions at the bottom of layer 5.
    Punkt(5) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    ' These x values sit 0.12 and 0.07 to the right of the boundary between layers 2 and 3, so
    ' they fall inside layer 2 when it is thicker than 0.12.
    Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.12, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.07, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    ' Points 11 to 17 lie at the bottom of layer 6.
    Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(12) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(13) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.07, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(14) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.12, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(15) = New Vector2(-CSng(Dicke_Material_1.Text) - 0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(16) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(17) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    ' Points 18 to 24 lie one screw height below layer 6. Point 18 is lowered further by the
    ' thickness of layer 3 and point 24 by that of layer 1, while points 20 to 22 are raised 0.05.
    Punkt(18) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe - CSng(Dicke_Material_3.Text))
    Punkt(19) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe)
    Punkt(20) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.07, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe + 0.05)
    Punkt(21) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) + 0.12, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe + 0.05)
    Punkt(22) = New Vector2(-CSng(Dicke_Material_1.Text) - 0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe + 0.05) '22 muss tiefer als Punkt 6, weil d Energie sonst zu klein wird!
    Punkt(23) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe)
    Punkt(24) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - Schraubenhöhe - CSng(Dicke_Material_1.Text))
    ' Points 25 to 32 are the slot edges. Odd indices form the left edge and even indices the
    ' right edge, 0.07 further right. Points 29 and 30 sit 0.01 below 27 and 28, and points 31 and
    ' 32 extend the slot down by a further Randomrange1.
    Punkt(25) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - CSng(Dicke_Material_3.Text))
    Punkt(26) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt + Schraubenbreite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - CSng(Dicke_Material_1.Text))
    Punkt(27) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe))
    Punkt(28) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt + Schraubenbreite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe))
    Punkt(29) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - 0.01)
    Punkt(30) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt + Schraubenbreite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - 0.01)
    Punkt(31) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - CSng(Dicke_Material_1.Text) - Randomrange1)
    Punkt(32) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt + Schraubenbreite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - CSng(Dicke_Material_1.Text) - Randomrange1)
    ' Points 33 and 34 mark the right margin at x = Randomrange1, level with the bottoms of layers
    ' 6 and 5.
    Punkt(33) = New Vector2(Randomrange1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
    Punkt(34) = New Vector2(Randomrange1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
    ' Points 35 to 38 form 0.02-wide pairs at the top and bottom of layer 4.
    Punkt(35) = New Vector2(0, 0)
    Punkt(36) = New Vector2(0.02, 0)
    Punkt(37) = New Vector2(0, -CSng(Dicke_Material_4.Text))
    Punkt(38) = New Vector2(0.02, -CSng(Dicke_Material_4.Text))
    Punkt(39) = New Vector2(Randomrange1, -CSng(Dicke_Material_4.Text))
    Punkt(40) = New Vector2(Randomrange1, 0) '39,40 für waagerechte Bemaßung
    ' Points 41 and 42 lie at half the top margin, spanning from x = 0 to the left edge of layer
    ' 3.
    Punkt(41) = New Vector2(0, Randomrange1 / 2)
    Punkt(42) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), Randomrange1 / 2)
    Punkt(43) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt + Schraubenbreite, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - CSng(Dicke_Material_1.Text) - Randomrange1 / 2)
    Punkt(44) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) + Mitte_Spalt, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - (Schraubenhöhe) - CSng(Dicke_Material_1.Text) - Randomrange1 / 2)

    ' These points copy coordinates from points 4, 24, 31, 41 and 43, so they must stay after
    ' them. Points 50 and 53 get identical values.
    Punkt(50) = New Vector2(Punkt(4).x, Punkt(24).y) 'für gestrichelte Linien in Abmessungen
    Punkt(51) = New Vector2(Punkt(4).x, Punkt(4).y)
    Punkt(52) = New Vector2(Punkt(4).x, Punkt(31).y) 'WS6
    Punkt(53) = New Vector2(Punkt(4).x, Punkt(24).y) 'WS1
    Punkt(54) = New Vector2(Randomrange1 / 2, Punkt(41).y) 'WS4
    Punkt(55) = New Vector2(Randomrange1 / 2, Punkt(43).y) 'WS5
    '56 ist letzter wenn dann Punkt 100:
    Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3) 'WS3..ganz oben (Punkt1.y+...

    ' Wirkungslaenge(1) equals the depth of points 31 and 32 below y = 0. With layer 1 = 0.1,
    ' layers 4 to 6 = 0.05 each and a margin of 1.05, it is 1.05 + 0.15 + 0.25 + 0.1 = 1.55.
    Wirkungslaenge(1) = Randomrange1 + CSng(Dicke_Material_4.Text) + CSng(Dicke_Material_5.Text) + CSng(Dicke_Material_6.Text) + Schraubenhöhe + CSng(Dicke_Material_1.Text)
    ' Wirkungslaenge(2) is the height of the top edge above y = 0.
    Wirkungslaenge(2) = Randomrange1
  End Sub


End Class
