' Turns eight thickness values typed into the form's text boxes into the vertex coordinates of a
' layered cross-section drawing. The results go into the form's shared arrays Punkt and
' Wirkungslaenge. Points are grouped by index range (1–10, 20–49, 50–91, 100–153, 200–255), and
' each group holds one outline or a set of helper points. Many points reuse or read earlier ones,
' so later assignments depend on the earlier ones already being set. Both arrays are reallocated
' on every call, so nothing from a previous run survives.
Imports Torvolio.CyMath

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    Private Sub Detail_1010121_Abmessungen()
        ' CType parses the text as Single and then widens it to Double, so only single precision
        ' is kept. Text that is not a number raises InvalidCastException before any point is
        ' written.
        Dim s1 As Double = CType(Dicke_Material_1.Text, Single)
        Dim s2 As Double = CType(Dicke_Material_2.Text, Single)
        Dim s3 As Double = CType(Dicke_Material_3.Text, Single)
        Dim s4 As Double = CType(Dicke_Material_4.Text, Single)
        Dim s5 As Double = CType(Dicke_Material_5.Text, Single)
        Dim s6 As Double = CType(Dicke_Material_6.Text, Single)
        Dim s7 As Double = CType(Dicke_Material_7.Text, Single)
        Dim s8 As Double = CType(Dicke_Material_8.Text, Single)
        ' Fixed offsets in the same units as the thicknesses; they only shift point positions
        ' below.
        Dim a As Double = 0.125
        Dim b As Double = 0.5
        Dim c As Double = 0.07
        Dim d As Double = 0.1
        Dim bt As Double
        ' The width bt is three times the sum of s4, s5 and s6, but never less than 1. For
        ' example, 0.2 + 0.1 + 0.05 gives 1.05, while 0.1 + 0.1 + 0.1 gives 0.9 and is raised to
        ' 1.
        If (s4 + s5 + s6) * 3 > 1 Then bt = (s4 + s5 + s6) * 3 Else bt = 1
        ' ReDim without Preserve clears all earlier entries. Indices that are not assigned below
        ' keep their default value, and so do index 0 and index 3 of Wirkungslaenge.
        ReDim Punkt(300)
        ReDim Wirkungslaenge(3)
        '1.WBSB
        Punkt(1) = New Vector2(0, 0)
        ' Y grows upward, so layers s1 and s2 run downward from y = 0. Points 6/9 mark depth s1,
        ' and points 7/10 mark the middle of s2.
        Punkt(2) = New Vector2(0, -s1 - s2)
        Punkt(3) = New Vector2(bt, 0)
        Punkt(4) = New Vector2(bt, -s1 - s2)
        Punkt(5) = New Vector2(0.02, 0)
        Punkt(6) = New Vector2(0.02, -s1)
        Punkt(7) = New Vector2(0.02, -s1 - s2 / 2)
        Punkt(8) = New Vector2(0.02, -s1 - s2)
        Punkt(9) = New Vector2(bt, -s1)
        Punkt(10) = New Vector2(bt, -s1 - s2 / 2)
        '2.Linie
        Punkt(20) = Punkt(2)
        Punkt(21) = New Vector2(-s4, -s1 - s2)
        Punkt(22) = New Vector2(-s4, bt)
        Punkt(23) = New Vector2(0, bt)
        '3.Linie
        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(-s4 - s5, -s1 - s2)
        Punkt(32) = New Vector2(-s4 - s5, bt)
        Punkt(33) = Punkt(22)
        '4.Linie
        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(-s4 - s5 - s6, -s1 - s2)
        Punkt(42) = New Vector2(-s4 - s5 - s6, bt)
        Punkt(43) = Punkt(32)

        '1.lohr
        Punkt(50) = New Vector2(-s4 - s5 - s6 + s6 + d + c, -s1 - s2 - s3 - a)
        Punkt(51) = New Vector2(-s4 - s5 - s6 + s6 + d, -s1 - s2 - s3 - a)
        Punkt(52) = New Vector2(-s4 - s5 - s6 + s6 + d, -s1 - s2 - s3 - a - b)
        Punkt(53) = New Vector2(-s4 - s5 - s6 + s6 + d + c, -s1 - s2 - s3 - a - b)
        '2.lohr
        Punkt(56) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3 - a)
        Punkt(57) = New Vector2(-s4 - s5 - s6 + s6 + d + c, -s1 - s2 - s3 - a)
        ' The thickness s4 is reused here as a vertical offset and also as the width added to s7.
        Punkt(58) = New Vector2(-s4 - s5 - s6 + s6 + d + c, -s1 - s2 - s3 - a - s4)
        Punkt(59) = New Vector2(-s4 - s5 - s6 + s6 + s7 + s4, -s1 - s2 - s3 - a - s4)
        Punkt(60) = New Vector2(-s4 - s5 - s6 + s6 + s7 + s4, -s1 - s2 - s3)
        Punkt(61) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3)
        '3.lohr
        Punkt(62) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3 - a - b - bt)
        Punkt(63) = New Vector2(-s4 - s5 - s6 + s6 + s7 + s4, -s1 - s2 - s3 - a - b - bt)
        Punkt(64) = New Vector2(-s4 - s5 - s6 + s6 + s7 + s4, -s1 - s2 - s3 - a - b + s4)
        Punkt(65) = New Vector2(-s4 - s5 - s6 + s6 + d + c, -s1 - s2 - s3 - a - b + s4)
        Punkt(66) = New Vector2(-s4 - s5 - s6 + s6 + d + c, -s1 - s2 - s3 - a - b)
        Punkt(67) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3 - a - b)
        '4.lohr
        Punkt(70) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3)
        Punkt(71) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3)
        Punkt(72) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3 - a - b - bt)
        Punkt(73) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3 - a - b - bt)
        Punkt(74) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3 - a)
        Punkt(75) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3 - a)
        Punkt(76) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3 - a - b)
        Punkt(77) = New Vector2(-s4 - s5 - s6 + s6 + s7, -s1 - s2 - s3 - a - b)
        '5.lohr
        Punkt(80) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3)
        ' This group runs from the outer left edge -(s4 + s5 + s6) to -(s4 + s5), and uses s6 as a
        ' vertical step.
        Punkt(81) = New Vector2(-s4 - s5 - s6, -s1 - s2 - s3)
        Punkt(82) = New Vector2(-s4 - s5 - s6, -s1 - s2 - s3 - a - b - bt)
        Punkt(83) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3 - a - b - bt)
        Punkt(84) = New Vector2(-s4 - s5 - s6, -s1 - s2 - s3 - a - s6)
        Punkt(85) = New Vector2(-s4 - s5 - s6 + s6 + d, -s1 - s2 - s3 - a - s6)
        Punkt(86) = New Vector2(-s4 - s5 - s6 + s6 + d, -s1 - s2 - s3 - a)
        Punkt(87) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3 - a)
        Punkt(88) = New Vector2(-s4 - s5 - s6 + s6, -s1 - s2 - s3 - a - b)
        Punkt(89) = New Vector2(-s4 - s5 - s6 + s6 + d, -s1 - s2 - s3 - a - b)
        Punkt(90) = New Vector2(-s4 - s5 - s6 + s6 + d, -s1 - s2 - s3 - a - b + s6)
        Punkt(91) = New Vector2(-s4 - s5 - s6, -s1 - s2 - s3 - a - b + s6)
        'Anschlussleiste
        Punkt(100) = Punkt(4)
        ' The strip starts at the bottom-right corner Punkt(4) and spans the s3 band; point 101
        ' sits at -(s4 + s5) + s7 - c.
        Punkt(101) = New Vector2(-s4 - s5 - s6 + s6 + s7 - c, -s1 - s2)
        Punkt(102) = New Vector2(-s4 - s5 - s6 + s6 + s7 - c, -s1 - s2 - s3)
        Punkt(103) = New Vector2(bt, -s1 - s2 - s3)
        'Anschlussleiste lohr 1
        Punkt(110) = New Vector2(-s4 - s5 + c + 0.03, -s1 - s2)
        Punkt(111) = Punkt(101)
        Punkt(112) = Punkt(102)
        Punkt(113) = New Vector2(-s4 - s5 + c + 0.03, -s1 - s2 - s3)
        'Anschlussleiste lohr 2
        Punkt(120) = New Vector2(-s4 - s5 + c, -s1 - s2)
        Punkt(121) = New Vector2(-s4 - s5 + c + 0.03, -s1 - s2)
        Punkt(122) = New Vector2(-s4 - s5 + c + 0.03, -s1 - s2 - s3)
        Punkt(123) = New Vector2(-s4 - s5 + c, -s1 - s2 - s3)
        'Anschlussleiste lohr 3
        Punkt(130) = New Vector2(-s4 - s5, -s1 - s2)
        Punkt(131) = New Vector2(-s4 - s5 + c, -s1 - s2)
        Punkt(132) = New Vector2(-s4 - s5 + c, -s1 - s2 - s3)
        Punkt(133) = New Vector2(-s4 - s5, -s1 - s2 - s3)
        'Anschlussleiste lohr 4
        Punkt(140) = New Vector2(-s4 - s5 - s6, -s1 - s2)
        Punkt(141) = New Vector2(-s4 - s5, -s1 - s2)
        Punkt(142) = New Vector2(-s4 - s5, -s1 - s2 - s3)
        Punkt(143) = New Vector2(-s4 - s5 - s6, -s1 - s2 - s3)
        'Anschlussleiste lohr 5
        Punkt(150) = New Vector2(-s4 - s5 - s6, -s1 - s2)
        Punkt(151) = New Vector2(-s4 - s5 - s6, -s1 - s2 - s3 - a - b - bt)
        ' This outline extends exactly 1 unit further left than the outer edge of s6.
        Punkt(152) = New Vector2(-s4 - s5 - s6 - 1, -s1 - s2 - s3 - a - b - bt)
        Punkt(153) = New Vector2(-s4 - s5 - s6 - 1, -s1 - s2)
        'Punkt für die Schnittlinien
        Punkt(200) = New Vector2(0, bt / 2)
        Punkt(201) = New Vector2(-s4 - s5 - s6, bt / 2)
        Punkt(202) = New Vector2(bt / 2, 0)
        Punkt(203) = New Vector2(bt / 2, -s1 - s2 - s3)
        Punkt(210) = New Vector2(bt / 2, bt / 2)
        Punkt(211) = New Vector2(bt / 2, -s1 - s2 - s3 - bt / 2)
        ' X is the midpoint between the far-left edge and bt, that is (bt - s4 - s5 - s6) / 2, and
        ' y is 0.3 above the top bt. Points 3, 41 and 42 must already be set.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)
        'Fläche bei angenommener Materialdicke
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(82).y)
        Punkt(223) = New Vector2(Punkt(103).x, Punkt(82).y)

        '_____________________Linien in Querrichtung_____________________
        'Anfang
        Punkt(240) = New Vector2(bt / 2 + d, Punkt(3).y - s1 / 2)
        Punkt(241) = New Vector2(bt / 2 + d, Punkt(3).y + 0.2)
        'Lorh 1
        Punkt(242) = New Vector2(bt / 2 + 0.18, Punkt(3).y - s1 - s2 / 2)
        Punkt(243) = New Vector2(bt / 2 + 0.18, Punkt(3).y + 0.2)
        'Lorh 2
        Punkt(244) = New Vector2(bt / 2 + 0.26, Punkt(3).y - s1 - s2 - s3 / 2)
        Punkt(245) = New Vector2(bt / 2 + 0.26, Punkt(3).y + 0.2)
        'Anfang
        Punkt(246) = New Vector2(Punkt(1).x - s4 / 2, bt / 2 + d)
        Punkt(247) = New Vector2(Punkt(1).x + d, bt / 2 + d)
        'Lorh 1
        Punkt(248) = New Vector2(Punkt(1).x - s4 - s5 / 2, bt / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + d, bt / 2 + 0.18)
        'Lorh 2
        Punkt(250) = New Vector2(Punkt(1).x - s4 - s5 - s6 / 2, bt / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + d, bt / 2 + 0.26)
        'Anfang bis Position d
        Punkt(252) = New Vector2(Punkt(1).x - s4 - s5 - s6 + s6 + d + c / 2, -s1 - s2 - s3 - a - b / 2)
        ' The right end sits d beyond Punkt(63).x, so point 63 must be assigned earlier.
        Punkt(253) = New Vector2(Punkt(63).x + d, -s1 - s2 - s3 - a - b / 2)
        Punkt(254) = New Vector2(Punkt(1).x - s4 - s5 - s6 + s6 + s7 / 2, -s1 - s2 - s3 - a - b - bt / 2)
        Punkt(255) = New Vector2(Punkt(63).x + d, -s1 - s2 - s3 - a - b - bt / 2)
        '______________________________Zusammenfassung______________________________
        'Wirkungslänge der Zeichnung
        Wirkungslaenge(1) = bt + s1 + s2
        Wirkungslaenge(2) = s4 + s5 + s6 + bt

    End Sub


End Class
