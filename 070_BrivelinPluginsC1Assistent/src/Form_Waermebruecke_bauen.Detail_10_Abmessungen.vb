' Builds the point coordinates of a layered two-dimensional detail from six thickness text boxes
' and stores them in the form's Punkt array. It also stores two lengths in the Wirkungslaenge
' array. Layers 1 to 3 are stacked from x = 0 toward negative x, and layers 4 to 6 are stacked
' from y = 0 toward negative y. Both arrays are recreated on every call, so any code that reads
' them has to run after this procedure.
Imports Torvolio.CyMath
Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

#Region "Datendefinitionen"
    '******************************************************************************************************************************
    'Zusätzliche Datendefinitionen sind in dieser Datei 
    'Sämtliche Prozeduren sind hier enthalten
    '******************************************************************************************************************************

#End Region

#Region "Form ladene Prozeduren"



    ''' <summary>
    ''' Each thickness is parsed with CSng on every use, so the text boxes must hold numbers valid
    ''' in the current culture; otherwise CSng throws before the arrays are complete.
    ''' </summary>
    Private Sub Detail_10_Abmessungen()

        '****************************************************************************************
        '           Nomierung                                           Position
        '****************************************************************************************
        '           P1   -- AUSSEN
        '           P2   
        '           P3  
        '           P4   
        '           P5   
        '           P6  --
        '           P7  -- 
        '           P8   -- INNEN
        '         

        Dim Verlaengerung_Unten As Double
        ' The extension length is three times the total thickness of layers 1 to 3, with a floor
        ' of 1.0. For example, thicknesses 0.2, 0.1 and 0.05 give 1.05, while a total of 0.3 gives
        ' 0.9, so the extension becomes 1.0.
        If (CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text)) * 3 > 1 Then
            Verlaengerung_Unten = (CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text)) * 3
        Else
            Verlaengerung_Unten = 1.0
        End If


        ' ReDim without Preserve discards any earlier points, and indices 0, 37 to 39 and 45 to 99
        ' stay Nothing.
        ReDim Me.Punkt(100)
        ' Only indices 1 and 2 are filled below, and index 0 is left unset.
        ReDim Me.Wirkungslaenge(2)

        '************************************Position
        Me.Punkt(1) = New Torvolio.CyMath.Vector2(0.0, Verlaengerung_Unten)
        ' Points 1 to 4 lie on the top edge at y = extension, one at each boundary between layers
        ' 1 to 3, starting at x = 0.
        Me.Punkt(2) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text), Verlaengerung_Unten)
        Me.Punkt(3) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text), Verlaengerung_Unten)
        Me.Punkt(4) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text), Verlaengerung_Unten)

        ' Point 6 is offset 0.005 toward positive x from the outer face at x = -(d1+d2+d3), while
        ' point 7 lies exactly on that face.
        Me.Punkt(5) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text), 0.0)
        Me.Punkt(6) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) + 0.005, 0.0)
        Me.Punkt(7) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text), 0.0)

        ' Points 8 to 10 lie on the bottom of layer 5, at y = -(d4+d5).
        Me.Punkt(8) = New Torvolio.CyMath.Vector2(0.0, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text))
        Me.Punkt(9) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text), -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text))
        Me.Punkt(10) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text), -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text))
        ' Points 11 to 13 lie 0.05 below the bottom of layer 5. Point 13 extends past the outer
        ' face by the extension length.
        Me.Punkt(11) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text), -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.05)


        Me.Punkt(12) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) + 0.005, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.05)
        Me.Punkt(13) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Verlaengerung_Unten, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.05)
        ' Points 14 to 17 lie on the bottom of layer 6. Point 14 is 0.04 to the right of the
        ' boundary at x = -(d1+d2).
        Me.Punkt(14) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.04, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text))
        Me.Punkt(15) = New Torvolio.CyMath.Vector2(0.0, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text))
        ' Point 16 is moved 0.4 to the right of x = -(d1+d2) when d1+d2 is below 0.4, and 0.6 to
        ' the right otherwise. For example, d1+d2 = 0.3 gives x = 0.1, and d1+d2 = 0.5 also gives
        ' x = 0.1.
        If (CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text)) < 0.4 Then
            Me.Punkt(16) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.4, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text))
        Else
            Me.Punkt(16) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.6, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text))
        End If
        ' The x of point 17 equals the extension length, which mirrors how far the top edge
        ' reaches in y.
        Me.Punkt(17) = New Torvolio.CyMath.Vector2(Verlaengerung_Unten + 0.0, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text))
        ' Points 18 and 19 lie a fixed 0.4 below the bottom of layer 5, independent of d6.
        Me.Punkt(18) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text), -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.4)
        Me.Punkt(19) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.04, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.4)
        ' Points 20 to 22 lie 0.8 below the bottom of layer 6. Point 22 uses the same 0.4/0.6 rule
        ' as point 16.
        Me.Punkt(20) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text), -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - 0.8)
        Me.Punkt(21) = New Torvolio.CyMath.Vector2(0.0, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - 0.8)
        If (CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text)) < 0.4 Then
            Me.Punkt(22) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.4, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - 0.8)
        Else
            Me.Punkt(22) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.6, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - CSng(Me.Dicke_Material_6.Text) - 0.8)
        End If
        ' Points 23 and 24 lie 3.0 below points 11 to 13 and span the full width from x =
        ' -(d1+d2+d3) - extension to x = extension.
        Me.Punkt(23) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text) - Verlaengerung_Unten, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.05 - 3.0)
        Me.Punkt(24) = New Torvolio.CyMath.Vector2(Verlaengerung_Unten + 0.0, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text) - 0.05 - 3.0)

        ' Points 25 to 28 form short 0.02-wide segments starting at x = 0, at y = 0 and at y =
        ' -d4.
        Me.Punkt(25) = New Torvolio.CyMath.Vector2(0.0, 0.0)
        Me.Punkt(26) = New Torvolio.CyMath.Vector2(0.02, 0.0)
        Me.Punkt(27) = New Torvolio.CyMath.Vector2(0.0, -CSng(Me.Dicke_Material_4.Text))
        Me.Punkt(28) = New Torvolio.CyMath.Vector2(0.02, -CSng(Me.Dicke_Material_4.Text))
        ' Points 29 to 31 lie at x = extension, at the levels y = 0, y = -d4 and y = -(d4+d5).
        Me.Punkt(29) = New Torvolio.CyMath.Vector2(Verlaengerung_Unten + 0.0, 0.0)
        Me.Punkt(30) = New Torvolio.CyMath.Vector2(Verlaengerung_Unten + 0.0, -CSng(Me.Dicke_Material_4.Text))
        Me.Punkt(31) = New Torvolio.CyMath.Vector2(Verlaengerung_Unten + 0.0, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text))
        ' Points 32 to 35 lie halfway along the extension, on the line x = 0, on the outer face,
        ' on y = 0 and on the bottom of layer 5.
        Me.Punkt(32) = New Torvolio.CyMath.Vector2(0.0, (Verlaengerung_Unten) / 2)
        Me.Punkt(33) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) - CSng(Me.Dicke_Material_3.Text), (Verlaengerung_Unten) / 2)
        Me.Punkt(34) = New Torvolio.CyMath.Vector2(((Verlaengerung_Unten) / 2), 0.0)
        Me.Punkt(35) = New Torvolio.CyMath.Vector2(((Verlaengerung_Unten) / 2), -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text))

        Me.Punkt(36) = New Torvolio.CyMath.Vector2(-CSng(Me.Dicke_Material_1.Text) - CSng(Me.Dicke_Material_2.Text) + 0.04, -CSng(Me.Dicke_Material_4.Text) - CSng(Me.Dicke_Material_5.Text))

        '************************************

        Me.Punkt(40) = New Torvolio.CyMath.Vector2(Me.Punkt(4).x, Me.Punkt(10).y)
        ' Points 40 to 44 copy coordinates from points set above, so they must come after those
        ' points. For example, point 42 takes the x of point 4 and the y of point 20.
        Me.Punkt(41) = New Torvolio.CyMath.Vector2(Me.Punkt(4).x, Me.Punkt(4).y)
        Me.Punkt(42) = New Torvolio.CyMath.Vector2(Me.Punkt(4).x, Me.Punkt(20).y)
        Me.Punkt(43) = New Torvolio.CyMath.Vector2(Me.Punkt(17).x, Me.Punkt(20).y)
        Me.Punkt(44) = New Torvolio.CyMath.Vector2(Me.Punkt(34).x, Me.Punkt(32).y)

        ' Point 100 is 0.3 above point 1.
        Me.Punkt(100) = New Torvolio.CyMath.Vector2(Me.Punkt(1).x, Me.Punkt(1).y + 0.3)

        ' Wirkungslaenge(1) is the extension plus d4 and d5, which is the vertical distance
        ' between y = extension and y = -(d4+d5). Wirkungslaenge(2) is the extension plus the
        ' total thickness of layers 1 to 3, which is the horizontal distance between x =
        ' -(d1+d2+d3) and x = extension.
        Me.Wirkungslaenge(1) = Verlaengerung_Unten + CSng(Me.Dicke_Material_4.Text) + CSng(Me.Dicke_Material_5.Text)
        Me.Wirkungslaenge(2) = Verlaengerung_Unten + CSng(Me.Dicke_Material_1.Text) + CSng(Me.Dicke_Material_2.Text) + CSng(Me.Dicke_Material_3.Text)

    End Sub


#End Region

End Class
