' Builds the corner coordinates of a wall-to-slab detail from the layer thicknesses typed into the
' form, for the thermal bridge calculation. Detail_3_Abmessungen reads the thickness text boxes
' and picks a fill height from the selected calculation type. It then fills the shared Punkt array
' and derives the three Wirkungslaenge values from points it has just set. x runs negative through
' the wall layers and y runs negative downward from the top of layer 4, so the order of
' assignments matters wherever a later point copies an earlier one.
Imports System
Imports System.Math
Imports System.Drawing

Imports System.Windows.Forms

Imports DevComponents.DotNetBar
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports Torvolio.CyMath
Imports Torvolio.CyCore
Imports Torvolio.CyPlugIn


Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Für die Wärmebrücken Berechnung

#Region "Einstellungen für das Würfelfeld im Detail_3"
    ''' <summary>
    ''' Every thickness is read with CSng at each use, so non-numeric text in any Dicke_Material box
    ''' raises a conversion exception before any point is written.
    ''' </summary>
    Private Sub Detail_3_Abmessungen()
        '        Materialdicken setzen
        Dim Abmessung_x As Double                                    'gibt die Entfernung zwichen den einzelnen Materialien vor
        Dim Wert_y As Double
        ' The slab length to the right is three times the total wall thickness d1+d2+d3, but at
        ' least 1.0; e.g. 0.2+0.1+0.05 gives 1.05, while 0.1+0.1+0.1 gives 0.9 and falls back to
        ' 1.0.
        If (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3 > 1 Then
            Abmessung_x = (CSng(Dicke_Material_1.Text) + CSng(Dicke_Material_2.Text) + CSng(Dicke_Material_3.Text)) * 3
        Else
            Abmessung_x = 1.0
        End If
        ' ReDim without Preserve discards the points of any earlier run, so indexes not assigned
        ' below (0, 18, 19, 44 to 99) hold the default value of Vector2.
        ReDim Punkt(100)
        ' Only indexes 1 to 3 are filled at the end of this method.
        ReDim Wirkungslaenge(3)
        ' Item data values other than 0, 1 or 2 keep this default fill height.
        Wert_y = 2          '2 ist der Defaultwert für die Erdanschüttung

        ' Cases 0 and 1 take the fill height from Wert_Erdanschuettung, while case 2 fixes it at
        ' 2.
        Select Case VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)
            '                Wert aus dem Wert_Erdanschuettung---------------------------------------------
            Case 0, 1
                Wert_y = CSng(Wert_Erdanschuettung.Text)
            Case 2
                Wert_y = 2
        End Select
        '        Detail 3
        Punkt(1) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        ' Points 1 to 4 lie 2.5 above the base level -d4-d5 and step left across the outer faces
        ' of layers 1, 2 and 3; points 5 to 7 repeat those x values at the base level.
        Punkt(2) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        Punkt(3) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        Punkt(4) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + 2.5)
        Punkt(5) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(6) = New Vector2(-CSng(Dicke_Material_1.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(7) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        ' Point 8 sits on the boundary between layers 2 and 3, raised by d3 above the bottom of
        ' layer 6 at -d4-d5-d6.
        Punkt(8) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) + CSng(Dicke_Material_3.Text))
        Punkt(9) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(10) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        ' Points 11, 13 and 15 lie 0.4 below the bottom of layer 6; points 14 and 15 bound a strip
        ' 0.05 wide to the right of x = 0.
        Punkt(11) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.4)
        Punkt(12) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(13) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.4)
        Punkt(14) = New Vector2(0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(15) = New Vector2(0.05, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text) - 0.4)
        ' Points 16, 17, 25, 30 and 31 close the model at the right edge x = Abmessung_x.
        Punkt(16) = New Vector2(Abmessung_x, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - CSng(Dicke_Material_6.Text))
        Punkt(17) = New Vector2(Abmessung_x, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        '        Detail 1
        Punkt(20) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + Wert_y)
        ' Points 20 to 24 reach 1 beyond the outer face; 20 and 21 sit at the fill height Wert_y
        ' above base level, and 24 lies 1 below base level.
        Punkt(21) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + Wert_y)
        Punkt(22) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(23) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(24) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text) - 1, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 1)
        Punkt(25) = New Vector2(Abmessung_x, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) - 1)
        ' Points 26 to 29 outline a strip 0.02 wide at x = 0 through layer 4, from y = 0 down to
        ' -d4.
        Punkt(26) = New Vector2(0, 0)
        Punkt(27) = New Vector2(0.02, 0)
        Punkt(28) = New Vector2(0, -CSng(Dicke_Material_4.Text))
        Punkt(29) = New Vector2(0.02, -CSng(Dicke_Material_4.Text))
        Punkt(30) = New Vector2(Abmessung_x, -CSng(Dicke_Material_4.Text))
        Punkt(31) = New Vector2(Abmessung_x, 0)
        ' Points 32 and 33 sit halfway between the fill height and 2.5, at (Wert_y+2.5)/2 above
        ' base level; with Wert_y = 2 that is 2.25.
        Punkt(32) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Wert_y + (2.5 - Wert_y) / 2))
        Punkt(33) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Wert_y + (2.5 - Wert_y) / 2))
        Punkt(34) = New Vector2(Abmessung_x / 2, 0)
        Punkt(35) = New Vector2(Abmessung_x / 2, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text))
        Punkt(36) = New Vector2(0, -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Wert_y / 2))
        Punkt(37) = New Vector2(-CSng(Dicke_Material_1.Text) - CSng(Dicke_Material_2.Text) - CSng(Dicke_Material_3.Text), -CSng(Dicke_Material_4.Text) - CSng(Dicke_Material_5.Text) + (Wert_y / 2))
        '        Punkte für die Berechnung 4 und 3
        Punkt(38) = New Vector2(Punkt(4).x, Punkt(4).y)
        ' Points 38 to 43 copy coordinates of points 4, 7, 15, 16, 21, 34 and 36, so they must
        ' stay after those assignments.
        Punkt(39) = New Vector2(Punkt(4).x, Punkt(21).y)
        Punkt(40) = New Vector2(Punkt(4).x, Punkt(7).y)
        Punkt(41) = New Vector2(Punkt(4).x, Punkt(15).y)
        Punkt(42) = New Vector2(Punkt(16).x, Punkt(15).y)
        Punkt(43) = New Vector2(Punkt(34).x, Punkt(36).y)

        'werden zu Berechnung der Wärmebrücken Länge verwendet
        Punkt(100) = New Vector2(Punkt(1).x, Punkt(1).y + 0.3)
        'Diese Punkte sind nur global um im Badewannen Konzept den Abstand im Startpunkt zu bekommen
        Wirkungslaenge(1) = Punkt_Abstand(Punkt(39), (Punkt(38)))
        ' Points 39 and 38 share x and are 2.5 − Wert_y apart vertically (0.5 for Wert_y = 2);
        ' points 40 and 39 are Wert_y apart.
        Wirkungslaenge(2) = Punkt_Abstand(Punkt(40), (Punkt(39)))
        ' Points 41 and 42 share the y value 0.4 below layer 6 and are d1+d2+d3+Abmessung_x apart
        ' horizontally, e.g. 0.35+1.05 = 1.4.
        Wirkungslaenge(3) = Punkt_Abstand(Punkt(41), (Punkt(42)))
    End Sub
#End Region
End Class
