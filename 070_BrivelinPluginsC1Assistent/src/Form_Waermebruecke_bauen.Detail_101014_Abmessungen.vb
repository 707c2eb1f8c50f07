' Builds the coordinates of one layered section drawing from eight layer thicknesses typed into
' the form plus fixed dimensions, and stores them in the Punkt and Wirkungslaenge arrays. The
' origin is the top left corner of the horizontal layers. Y falls downward through those layers
' and the lower band, and the vertical layers stack toward negative x. Points come in groups
' numbered by tens, and neighbouring groups reuse shared corners. Each call rebuilds both arrays
' from scratch, so anything that reads them sees only the latest thicknesses.
Imports Microsoft.VisualBasic.Compatibility
Imports Torvolio.CyCore
Imports Torvolio.CyGUI
Imports Torvolio.CyMath

Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms.ToolBar
Imports System.Windows.Forms.ToolBarButton
Imports DevComponents.DotNetBar

Partial Public Class Form_Waermebruecke_bauen

    Inherits Form
    ''' <summary>
    ''' Every point depends only on the eight text values and the local constants, so calling this
    ''' again after a thickness changes gives a consistent set of points.
    ''' </summary>
    Private Sub Detail_101014_Abmessungen()
        ' CSng parses with the current culture and throws InvalidCastException on empty or
        ' non-numeric text, so every thickness box must hold a number first; the value also passes
        ' through Single precision before it is widened to Double.
        Dim Mat1Dicke As Double = CSng(Dicke_Material_1.Text)
        Dim Mat2Dicke As Double = CSng(Dicke_Material_2.Text)
        Dim Mat3Dicke As Double = CSng(Dicke_Material_3.Text)
        Dim Mat4Dicke As Double = CSng(Dicke_Material_4.Text)
        Dim Mat5Dicke As Double = CSng(Dicke_Material_5.Text)
        Dim Mat6Dicke As Double = CSng(Dicke_Material_6.Text)
        Dim Mat7Dicke As Double = CSng(Dicke_Material_7.Text)
        Dim Mat8Dicke As Double = CSng(Dicke_Material_8.Text)
        ' Fixed dimensions in the same units as the typed thicknesses; only the thicknesses vary
        ' between drawings.
        Dim Estrich As Double = 0.05
        Dim Trittschall As Double = 0.07
        Dim Belag As Double = 0.125
        Dim Decke As Double = 0.5
        Dim PuDa As Double = 0.07
        Dim Parkett As Double = 0.1
        Dim PE As Double = 0.02
        ' Maxänge is the length of the free ends (wall height above the origin, depth below the
        ' lower band, width to the right); it is three times the four vertical layers' total, but
        ' never below 1.
        Dim Maxänge As Double
        ' Example: thicknesses 0.2, 0.1, 0.05 and 0.02 sum to 0.37, giving 1.11, which is kept; a
        ' total of 0.3 gives 0.9, so Maxänge becomes 1.
        If (Mat4Dicke + Mat5Dicke + Mat6Dicke + Mat7Dicke) * 3 > 1 Then
            Maxänge = (Mat4Dicke + Mat5Dicke + Mat6Dicke + Mat7Dicke) * 3
        Else
            Maxänge = 1
        End If
        ' ReDim without Preserve drops all earlier points; indices run 0 to 300, and any index not
        ' set below stays at its default.
        ReDim Punkt(300)
        ' Indices 1 to 3 are filled at the end; index 0 is not set here.
        ReDim Wirkungslaenge(3)

        ' Points 1 to 4 are the corners of the two top horizontal layers, which run from x = 0 to
        ' x = Maxänge and are Mat1 plus Mat2 thick.
        Punkt(1) = New Vector2(0, 0) 'FB oben links
        Punkt(2) = New Vector2(0, 0 - Mat1Dicke - Mat2Dicke) 'FB unten links
        Punkt(3) = New Vector2(Maxänge, 0) 'FB oben rechts
        Punkt(4) = New Vector2(Maxänge, 0 - Mat1Dicke - Mat2Dicke) 'FB unten rechts
        ' Points 5 to 8 sit 0.02 right of the left edge at the top, the Mat1 boundary, the middle
        ' of Mat2 and the bottom of Mat2.
        Punkt(5) = New Vector2(0 + 0.02, 0)
        Punkt(6) = New Vector2(0 + 0.02, 0 - Mat1Dicke)
        Punkt(7) = New Vector2(0 + 0.02, 0 - Mat1Dicke - Mat2Dicke / 2)
        Punkt(8) = New Vector2(0 + 0.02, 0 - Mat1Dicke - Mat2Dicke)
        ' Points 9 and 10 are the matching right-edge points for the Mat1 boundary and the Mat2
        ' middle.
        Punkt(9) = New Vector2(Maxänge, 0 - Mat1Dicke)
        Punkt(10) = New Vector2(Maxänge, 0 - Mat1Dicke - Mat2Dicke / 2)

        ' Each group 20, 30, 40 and 50 is one vertical layer's rectangle, from the floor underside
        ' up to y = Maxänge; its first and last corners reuse the previous group's outer corners,
        ' so the layers share edges exactly.
        Punkt(20) = Punkt(2)                    'Wand
        Punkt(21) = New Vector2(0 - Mat4Dicke, 0 - Mat1Dicke - Mat2Dicke) 'Wand unten links
        Punkt(22) = New Vector2(0 - Mat4Dicke, Maxänge) 'Wand oben links
        Punkt(23) = New Vector2(0, Maxänge)         'Wand oben links

        Punkt(30) = Punkt(21)
        Punkt(31) = New Vector2(0 - Mat4Dicke - Mat5Dicke, 0 - Mat1Dicke - Mat2Dicke) 'Wand unten links
        Punkt(32) = New Vector2(0 - Mat4Dicke - Mat5Dicke, Maxänge) 'Wand oben links
        Punkt(33) = Punkt(22)

        Punkt(40) = Punkt(31)
        Punkt(41) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke) 'Wand unten links
        Punkt(42) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke, Maxänge) 'Wand oben links
        Punkt(43) = Punkt(32)
        ' Points 44 and 45 span the Mat6 layer at depth Mat1 + Mat2 + Mat3 + Belag + PE.
        Punkt(44) = New Vector2(0 - Mat4Dicke - Mat5Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - PE)
        Punkt(45) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - PE)

        Punkt(50) = Punkt(41) 'Wand
        Punkt(51) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke) 'Wand unten links
        Punkt(52) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, Maxänge) 'Wand oben links
        Punkt(53) = Punkt(42) 'Wand
        ' Terms like -Mat4 - Mat5 - Mat6 - Mat7 + Mat7 + Mat6 + Mat8 cancel to -Mat4 - Mat5 +
        ' Mat8; with 0.2, 0.1 and 0.24 that is x = -0.06, at depth Mat1 + Mat2 + Mat3 + Belag.
        Punkt(56) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag)
        Punkt(57) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag)
        Punkt(58) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Mat4Dicke)
        Punkt(59) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke + Mat4Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Mat4Dicke)
        Punkt(60) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke + Mat4Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(61) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        ' Points 62 and 63 reach the lowest level of the drawing, Maxänge below the underside of
        ' Decke.
        Punkt(62) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        Punkt(63) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke + Mat4Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        Punkt(64) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke + Mat4Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke + Mat4Dicke)
        Punkt(65) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke + Mat4Dicke)
        Punkt(66) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke)
        Punkt(67) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke)

        Punkt(70) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(71) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke) 'Wand unten links
        Punkt(72) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge) 'Wand oben links
        Punkt(73) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        Punkt(74) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag)
        Punkt(75) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag)
        Punkt(76) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke)
        Punkt(77) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke)
        ' Groups 70 and 80 are the columns bounded by x = -Mat4 - Mat5 - Mat6 - Mat7, -Mat4 - Mat5
        ' - Mat6, -Mat4 - Mat5 and -Mat4 - Mat5 + Mat8; they run from the bottom of Mat3 down to
        ' the lowest level.
        Punkt(80) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(81) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(82) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        Punkt(83) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        ' Points 84 to 91 offset the Belag and Decke levels by PE, and some also by Mat7Dicke, so
        ' thin bands sit just inside those levels.
        Punkt(84) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Mat7Dicke - PE)
        Punkt(85) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Mat7Dicke - PE)
        Punkt(86) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - PE)
        Punkt(87) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - PE)
        Punkt(88) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke + PE)
        Punkt(89) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke + PE)
        Punkt(90) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke + Mat7Dicke + PE)
        Punkt(91) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke + Mat7Dicke + PE)

        ' Points 95 to 98 frame a strip PuDa wide whose left edge is Parkett right of the Mat6
        ' outer face (x = -Mat4 - Mat5 - Mat6 + Parkett), over the full Decke height.
        Punkt(95) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag)
        Punkt(96) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag)
        Punkt(97) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke)
        Punkt(98) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke)

        Punkt(100) = Punkt(4)  'FB unten rechts, siehe mitte
        ' Points 101 and 102 lie Trittschall left of the x = -Mat4 - Mat5 + Mat8 column, at the
        ' bottom of Mat2 and Mat3; group 110 reuses them as its right corners.
        Punkt(101) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke - Trittschall, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(102) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke - Trittschall, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(103) = New Vector2(Maxänge, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke) 'FB unten rechts nach Estrich


        ' Groups 110 and 130 split the Mat3 band at Estrich right of the Mat5 outer face: 130 is
        ' the strip Estrich wide, and 110 runs from there to the Trittschall line.
        Punkt(110) = New Vector2(0 - Mat4Dicke - Mat5Dicke + Estrich, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(111) = Punkt(101) 'FB unten rechts nach Estrich
        Punkt(112) = Punkt(102) 'FB unten rechts nach Estrich
        Punkt(113) = New Vector2(0 - Mat4Dicke - Mat5Dicke + Estrich, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)

        Punkt(130) = New Vector2(0 - Mat4Dicke - Mat5Dicke, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(131) = New Vector2(0 - Mat4Dicke - Mat5Dicke + Estrich, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(132) = New Vector2(0 - Mat4Dicke - Mat5Dicke + Estrich, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(133) = New Vector2(0 - Mat4Dicke - Mat5Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)

        ' Group 140 is the Mat3-deep rectangle directly under the Mat7 layer.
        Punkt(140) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(141) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(142) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)
        Punkt(143) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke)

        ' Group 150 is a band 1 unit wide outside the outermost vertical layer, from the floor
        ' underside to the lowest level.
        Punkt(150) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke)
        Punkt(151) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        Punkt(152) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke - 1, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge)
        Punkt(153) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke - 1, 0 - Mat1Dicke - Mat2Dicke)


        ' Points 200 to 205 are mid-height or mid-width positions of the free ends and of Decke.
        Punkt(200) = New Vector2(0, Maxänge / 2)    'WB links mitte
        Punkt(201) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, Maxänge / 2)    'WB mitte
        Punkt(202) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke / 2)    'WB recht mitte
        Punkt(203) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke / 2)    'WB recht unten
        Punkt(204) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke + Mat4Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge / 2)    'WB links unten
        Punkt(205) = New Vector2(0 - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge / 2)    'WB  unten links
        ' Points 210 and 211 use Maxänge / 2 for x; 210 also uses it for y, above the top, and 211
        ' sits half of Maxänge below Mat3.
        Punkt(210) = New Vector2(Maxänge / 2, Maxänge / 2)    'FB  mitte oben rechts
        Punkt(211) = New Vector2(Maxänge / 2, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Maxänge / 2)    'FB  mitte  unten rechts
        ' From here on, points read earlier entries such as Punkt(1), 3, 41, 42, 63, 72, 75 and
        ' 76, so they must stay after those assignments; 212 is midway between the Mat6 outer face
        ' and the right edge, 0.3 above the wall top.
        Punkt(212) = New Vector2((Punkt(41).x + Punkt(3).x) / 2, Punkt(42).y + 0.3)
        ' Points 220 to 227 all lie on the vertical line of the Mat6 outer face, at heights taken
        ' from other points; 220 and 227 both equal Punkt(41), and 223 and 224, like 225 and 226,
        ' coincide.
        Punkt(220) = New Vector2(Punkt(41).x, Punkt(41).y)
        Punkt(221) = New Vector2(Punkt(41).x, Punkt(42).y)
        Punkt(222) = New Vector2(Punkt(41).x, Punkt(72).y)
        Punkt(223) = New Vector2(Punkt(41).x, Punkt(76).y)
        Punkt(224) = New Vector2(Punkt(41).x, Punkt(76).y)
        Punkt(225) = New Vector2(Punkt(41).x, Punkt(75).y)
        Punkt(226) = New Vector2(Punkt(41).x, Punkt(75).y)
        Punkt(227) = New Vector2(Punkt(41).x, Punkt(41).y)

        ' Pairs 240 to 245 join the middle of Mat1, Mat2 and Mat3 to a spot 0.2 above the top;
        ' their x steps by 0.08 (0.1, 0.18, 0.26) so the three vertical lines stay apart.
        Punkt(240) = New Vector2(Maxänge / 2 + 0.1, Punkt(3).y - Mat1Dicke / 2)
        Punkt(241) = New Vector2(Maxänge / 2 + 0.1, Punkt(3).y + 0.2)
        Punkt(242) = New Vector2(Maxänge / 2 + 0.18, Punkt(3).y - Mat1Dicke - Mat2Dicke / 2)
        Punkt(243) = New Vector2(Maxänge / 2 + 0.18, Punkt(3).y + 0.2)
        Punkt(244) = New Vector2(Maxänge / 2 + 0.26, Punkt(3).y - Mat1Dicke - Mat2Dicke - Mat3Dicke / 2)
        Punkt(245) = New Vector2(Maxänge / 2 + 0.26, Punkt(3).y + 0.2)

        ' Pairs 246 to 253 do the same for the four vertical layers: each starts at a layer's
        ' midline and ends at x = 0.1, with heights stepping by 0.08 from Maxänge / 2 + 0.1.
        Punkt(246) = New Vector2(Punkt(1).x - Mat4Dicke / 2, Maxänge / 2 + 0.1)
        Punkt(247) = New Vector2(Punkt(1).x + 0.1, Maxänge / 2 + 0.1)
        Punkt(248) = New Vector2(Punkt(1).x - Mat4Dicke - Mat5Dicke / 2, Maxänge / 2 + 0.18)
        Punkt(249) = New Vector2(Punkt(1).x + 0.1, Maxänge / 2 + 0.18)
        Punkt(250) = New Vector2(Punkt(1).x - Mat4Dicke - Mat5Dicke - Mat6Dicke / 2, Maxänge / 2 + 0.26)
        Punkt(251) = New Vector2(Punkt(1).x + 0.1, Maxänge / 2 + 0.26)
        Punkt(252) = New Vector2(Punkt(1).x - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke / 2, Maxänge / 2 + 0.34)
        Punkt(253) = New Vector2(Punkt(1).x + 0.1, Maxänge / 2 + 0.34)

        ' Pairs 254 to 259 join the middles of the PuDa strip, the Mat8 column and the Mat6 column
        ' to x = Punkt(63).X + 0.1, right of the widest lower column; the last pair is raised 0.08
        ' from the previous one.
        Punkt(254) = New Vector2(Punkt(1).x - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Parkett + PuDa / 2, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke / 2)
        Punkt(255) = New Vector2(Punkt(63).X + 0.1, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke / 2)
        Punkt(256) = New Vector2(Punkt(1).x - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke + Mat8Dicke / 2, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge / 2)
        Punkt(257) = New Vector2(Punkt(63).X + 0.1, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge / 2)
        Punkt(258) = New Vector2(Punkt(1).x - Mat4Dicke - Mat5Dicke - Mat6Dicke - Mat7Dicke + Mat7Dicke + Mat6Dicke / 2, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge / 2 + 0.08)
        Punkt(259) = New Vector2(Punkt(63).X + 0.1, 0 - Mat1Dicke - Mat2Dicke - Mat3Dicke - Belag - Decke - Maxänge / 2 + 0.08)

        ' Vertical span from the wall top to the floor underside; with Maxänge 1.11, Mat1 0.05 and
        ' Mat2 0.04 this is 1.2.
        Wirkungslaenge(1) = Maxänge + Mat1Dicke + Mat2Dicke
        ' Only the fixed Decke height, independent of the typed thicknesses.
        Wirkungslaenge(2) = Decke
        ' Span from the Mat2 underside through Mat3 and Belag, plus Maxänge, matching the free end
        ' below the lower band.
        Wirkungslaenge(3) = Mat3Dicke + Belag + Maxänge


    End Sub

End Class
