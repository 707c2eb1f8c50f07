' Helpers for the form that turn angles and lengths into 2D points and insert drawing objects into
' the document behind an IPsiDetailElement. The objects are texts, lines, leader flags, insulation
' lines and dimension lines. Each insert method follows the same path: fetch the default
' properties for the object type from Application.BaseProps, or create new ones when none exist,
' then adjust them. It then lifts the 2D points to z = 0, builds the object and inserts it on the
' detail's ParentFoil as an undoable InsertObject step. Fahne_einfuegen and the annotated
' Masskette_einfuegen add their labels through Text_einfuegen; the latter also places the label
' with Punkt_Polar.
Imports System.Math
Imports Torvolio.CyCore.Graphics2D

Imports Torvolio.CyMath
Imports Torvolio.CyMath.Geo2D
Imports Brivelin.PlugIns.PsiTherm
Imports Torvolio.CyCore
Imports Torvolio.CyCore.Text
Imports Torvolio.CyCore.Document
Imports Torvolio.CyCore.Measurement
Imports Torvolio.CyGUI
Imports Torvolio.CyGUI.Drawing



Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Kinds stored as Long codes with explicit values, so each member keeps its number even if
    ''' members are reordered. Codes 1 to 18 and 23 to 32 come in outside/inside pairs with
    ''' consecutive values; the outside member always has the odd number.
    ''' </summary>
    Public Enum RBTyp As Long
        Aussenwand_Aussen = 1
        Aussenwand_Innen = 2
        Bodenplatte_Aussen = 3
        Bodenplatte_Innen = 4
        Innenwand_Bodenplatte_Aussen = 5
        Innenwand_Bodenplatte_Innen = 6
        Wand_Erdreich_Aussen = 7
        Wand_Erdreich_Innen = 8
        Kellerdecke_unbeheizt_Aussen = 9
        Kellerdecke_unbeheizt_Innen = 10
        Wand_unbeheizt_Aussen = 11
        Wand_unbeheizt_Innen = 12
        Tuer_Fenster_Aussen = 13
        Tuer_Fenster_Innen = 14
        Geschossdecke_unbeheizter_Dachraum_Aussen = 15
        Geschossdecke_unbeheizter_Dachraum_Innen = 16
        Dach_Aussen = 17
        Dach_Innen = 18
        ''' <summary>
        ''' The only member in the range 1 to 19 without an outside/inside partner.
        ''' </summary>
        Erdreich_Spezial = 19
        ' The kinds that Randbedingung_setzen names
        Aussenluft = 20
        Erdreich = 21
        Innenluft = 22
        Innenwand_auf_Bodenplatte_aussen = 23
        Innenwand_auf_Bodenplatte_innen = 24
        Obere_Decke_beheizt_Dach_unbeheizt_aussen = 25
        Obere_Decke_beheizt_Dach_unbeheizt_innen = 26
        Oberstes_Geschoss_Dach_als_Systemgrenze_aussen = 27
        Oberstes_Geschoss_Dach_als_Systemgrenze_innen = 28
        Wand_zum_Erdreich_aussen = 29
        Wand_zum_Erdreich_innen = 30
        Wand_zum_unbeheizten_Keller_aussen = 31
        Wand_zum_unbeheizten_Keller_innen = 32
    End Enum

    ''' <summary>
    ''' Returns the point reached from Ursprung along the ray at Winkel degrees after rising or
    ''' falling LaengeY vertically, so the horizontal offset is LaengeY / Tan(Winkel). Example:
    ''' Winkel 135, LaengeY 1 gives Tan = -1 and a result of (X - 1, Y + 1). Near 0 or 180 degrees
    ''' the tangent is zero or nearly zero, so the X offset becomes infinite or huge.
    ''' </summary>
    Public Function Punkt_YWert_Winkel(ByVal Winkel As Double, ByVal LaengeY As Double, ByVal Ursprung As Vector2) As Vector2
        Dim LaengeX As Double
        Dim NeueX As Double = 0
        Dim NeueY As Double = 0
        Try
            ' VB takes the first matching Case, so shared bounds go to the earlier branch: 90 to
            ' the first, 180 to the second, 270 to the third. Angles outside -360..360 match no
            ' branch and yield (0, 0), not Ursprung.
            Select Case Winkel
                Case 0 To 90, -360 To -270
                    LaengeX = LaengeY / Tan((Winkel / 180) * PI)
                    LaengeY = LaengeY
                    NeueX = Ursprung.X + LaengeX
                    NeueY = Ursprung.Y + LaengeY
                Case 90 To 180, -270 To -180
                    ' The sign flip here and the subtraction below cancel, so X still moves by
                    ' LaengeY / Tan(Winkel). Only the Y direction differs between the upper and
                    ' lower half-circle.
                    LaengeX = (LaengeY / Tan((Winkel / 180) * PI)) * -1
                    LaengeY = LaengeY
                    NeueX = Ursprung.X - LaengeX
                    NeueY = Ursprung.Y + LaengeY
                Case 180 To 270, -180 To -90
                    LaengeX = LaengeY / Tan((Winkel / 180) * PI)
                    LaengeY = LaengeY
                    NeueX = Ursprung.X - LaengeX
                    NeueY = Ursprung.Y - LaengeY
                Case 270 To 360, -90 To 0
                    LaengeX = (LaengeY / Tan((Winkel / 180) * PI)) * -1
                    LaengeY = LaengeY
                    NeueX = Ursprung.X + LaengeX
                    NeueY = Ursprung.Y - LaengeY
            End Select
            Punkt_YWert_Winkel = New Vector2(NeueX, NeueY)
        Catch ex As Exception
            ' On an error only a message box is shown; the function result is never assigned.
            MsgBox(ex.Message & "/" & ex.StackTrace & "/Punkt_YWert_Winkel")
        End Try

    End Function
    ''' <summary>
    ''' Polar-to-Cartesian offset from Ursprung with Winkel in degrees. Every branch reduces to X +
    ''' Laenge·Cos(Winkel), Y + Laenge·Sin(Winkel). Example: Winkel 210, Laenge 2 gives (X - 1.732,
    ''' Y - 1). A negative Laenge points the opposite way, which Masskette_einfuegen relies on.
    ''' </summary>
    Public Function Punkt_Polar(ByVal Winkel As Double, ByVal Laenge As Double, ByVal Ursprung As Vector2) As Vector2

        Dim LaengeX As Double
        Dim LaengeY As Double
        Dim NeueX As Double = 0
        Dim NeueY As Double = 0
        Try
            ' Same first-match rule and out-of-range result (0, 0) as in Punkt_YWert_Winkel.
            Select Case Winkel
                Case 0 To 90, -360 To -270

                    LaengeX = Cos((Winkel / 180) * PI) * Laenge
                    LaengeY = Sin((Winkel / 180) * PI) * Laenge
                    NeueX = Ursprung.X + LaengeX
                    NeueY = Ursprung.Y + LaengeY

                Case 90 To 180, -270 To -180
                    LaengeX = Cos((Winkel / 180) * PI) * Laenge * -1
                    LaengeY = Sin((Winkel / 180) * PI) * Laenge
                    NeueX = Ursprung.X - LaengeX
                    NeueY = Ursprung.Y + LaengeY

                Case 180 To 270, -180 To -90
                    LaengeX = Cos((Winkel / 180) * PI) * Laenge * -1
                    ' Sin(-w) = -Sin(w), so subtracting this still adds Laenge·Sin(Winkel) to Y.
                    LaengeY = Sin((Winkel * -1 / 180) * PI) * Laenge
                    NeueX = Ursprung.X - LaengeX
                    NeueY = Ursprung.Y - LaengeY

                Case 270 To 360, -90 To 0
                    LaengeX = Cos((Winkel * -1 / 180) * PI) * Laenge
                    LaengeY = Sin((Winkel * -1 / 180) * PI) * Laenge
                    NeueX = Ursprung.X + LaengeX
                    NeueY = Ursprung.Y - LaengeY
            End Select
            Punkt_Polar = New Vector2(NeueX, NeueY)
        Catch ex As Exception
            MsgBox(ex.Message & "/" & ex.StackTrace & "/Function Punkt_Polar")
        End Try

    End Function
    ''' <summary>
    ''' Euclidean distance between the two points, taken as the length of a Line2 built on copies of
    ''' them.
    ''' </summary>
    Public Function Punkt_Abstand(ByVal Punkt1 As Vector2, ByVal Punkt2 As Vector2) As Double
        Dim Pkt1 As New Vector2(Punkt1.X, Punkt1.Y)
        Dim Pkt2 As New Vector2(Punkt2.X, Punkt2.Y)
        Dim line As New Line2(Pkt1, Pkt2)
        Punkt_Abstand = line.Length

    End Function

    ''' <summary>
    ''' Places a horizontal text whose top edge sits at Position. The alignment and angle set below
    ''' are written onto the properties object returned by FindBaseProperties, not onto a clone.
    ''' </summary>
    Private Sub Text_einfuegen(ByVal detail As IPsiDetailElement, ByVal Position As Vector2, ByVal Text As String)
        Dim pos3 As New Vector3(Position.X, Position.Y, 0)
        Dim pr As TextProperties
        Dim bt As BText
        pr = Application.BaseProps.FindBaseProperties(GetType(BText), 0)
        If pr Is Nothing Then
            pr = New TextProperties(GetType(BText), 0)
        End If
        pr.TextData.VAlign = VAlignment.Top
        pr.Angle = 0
        pr.Text = Text
        ' The text object is created for the detail's ParentView as well as its document; line and
        ' dimension objects below are created without a view.
        bt = New BText(detail.ParentDocument, detail.ParentView, True, pos3, pr) ' Objekt erzeugen
        detail.ParentDocument.Insert(bt, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen

    End Sub
    ''' <summary>
    ''' Like the first overload, but the text's bottom edge sits at Position with the given
    ''' horizontal alignment. Fahne_einfuegen labels its flags through this overload.
    ''' </summary>
    Private Sub Text_einfuegen(ByVal detail As IPsiDetailElement, ByVal Position As Vector2, ByVal Text As String, ByVal Ausrichtung As HAlignment)
        Dim pos3 As New Vector3(Position.X, Position.Y, 0)
        Dim pr As TextProperties
        Dim bt As BText
        pr = Application.BaseProps.FindBaseProperties(GetType(BText), 0)
        If pr Is Nothing Then
            pr = New TextProperties(GetType(BText), 0)
        End If
        pr.TextData.VAlign = VAlignment.Bottom
        pr.TextData.HAlign = Ausrichtung
        pr.Angle = 0
        pr.Text = Text
        bt = New BText(detail.ParentDocument, detail.ParentView, True, pos3, pr) ' Objekt erzeugen
        detail.ParentDocument.Insert(bt, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen

    End Sub
    ''' <summary>
    ''' Fully parameterised variant: Winkel is passed to pr.Angle unchanged. Masskette_einfuegen
    ''' hands it the angle exactly as Line3.Angle returns it, not the degree value it gives
    ''' Punkt_Polar.
    ''' </summary>
    Private Sub Text_einfuegen(ByVal detail As IPsiDetailElement, ByVal Position As Vector2, ByVal Text As String, ByVal Winkel As Double, ByVal VAlign As VAlignment, ByVal HAlign As HAlignment)
        Dim pos3 As New Vector3(Position.X, Position.Y, 0)
        Dim pr As TextProperties
        Dim bt As BText
        pr = Application.BaseProps.FindBaseProperties(GetType(BText), 0)
        If pr Is Nothing Then
            pr = New TextProperties(GetType(BText), 0)
        End If
        pr.TextData.VAlign = VAlign
        pr.TextData.HAlign = HAlign
        pr.Angle = Winkel
        pr.Text = Text
        bt = New BText(detail.ParentDocument, detail.ParentView, True, pos3, pr) ' Objekt erzeugen
        detail.ParentDocument.Insert(bt, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen

    End Sub

    ''' <summary>
    ''' Draws a plain straight line with the base-line properties of variant 0, the same variant
    ''' Fahne_einfuegen uses.
    ''' </summary>
    Private Sub Linie_einfuegen(ByVal detail As IPsiDetailElement, ByVal Anfangspunkt As Vector2, ByVal Endpunkt As Vector2)
        Dim pr As Line2DProperties
        Dim bl As BaseLine
        pr = Application.BaseProps.FindBaseProperties(GetType(BaseLine), 0)
        If pr Is Nothing Then
            pr = New Line2DProperties(GetType(BaseLine), 0)
        End If
        Dim AP As New Vector3(Anfangspunkt.X, Anfangspunkt.Y, 0)
        Dim EP As New Vector3(Endpunkt.X, Endpunkt.Y, 0)
        bl = New BaseLine(detail.ParentDocument, True, AP, EP, pr)
        detail.ParentDocument.Insert(bl, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen
    End Sub
    ''' <summary>
    ''' Draws a leader line and a left-aligned, bottom-anchored label near Endpunkt. Ausrichtung
    ''' picks the label offset: "WO" 0.04 right and 0.05 down, "OW" 0.04 left and 0.05 down, "NS"
    ''' 0.1 down, "SN" 0.02 up.
    ''' </summary>
    Private Sub Fahne_einfuegen(ByVal detail As IPsiDetailElement, ByVal Anfangspunkt As Vector2, ByVal Endpunkt As Vector2, ByVal Text As String, ByVal Ausrichtung As String)
        Dim pr As Line2DProperties
        Dim bl As BaseLine
        pr = Application.BaseProps.FindBaseProperties(GetType(BaseLine), 0)
        If pr Is Nothing Then
            pr = New Line2DProperties(GetType(BaseLine), 0)
        End If
        Dim AP As New Vector3(Anfangspunkt.X, Anfangspunkt.Y, 0)
        Dim EP As New Vector3(Endpunkt.X, Endpunkt.Y, 0)
        bl = New BaseLine(detail.ParentDocument, True, AP, EP, pr)
        detail.ParentDocument.Insert(bl, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen
        Dim Text_Punkt As Vector2
        ' Any other code matches no case, so Text_Punkt is never assigned before the label is
        ' inserted.
        Select Case Ausrichtung
            Case "WO"
                Text_Punkt = New Vector2(Endpunkt.X + 0.04, Endpunkt.Y - 0.05)
            Case "OW"
                Text_Punkt = New Vector2(Endpunkt.X - 0.04, Endpunkt.Y - 0.05)
            Case "NS"
                Text_Punkt = New Vector2(Endpunkt.X, Endpunkt.Y - 0.1)
            Case "SN"
                Text_Punkt = New Vector2(Endpunkt.X, Endpunkt.Y + 0.02)
        End Select
        Text_einfuegen(detail, Text_Punkt, Text, HAlignment.Left)

    End Sub

    ''' <summary>
    ''' Draws an insulation line from Anfangspunkt to Endpunkt whose height and side come from
    ''' Punkt3. It uses base-line properties of variant 1 with width 0.01, not variant 0 as the
    ''' plain lines do.
    ''' </summary>
    Private Sub Daemmung_einfuegen(ByVal detail As IPsiDetailElement, ByVal Anfangspunkt As Vector2, ByVal Endpunkt As Vector2, ByVal Punkt3 As Vector2)

        'Freihand-Linie als Dämmung einfügen
        Dim pr As Line2DProperties
        Dim bl As BaseLine
        pr = Application.BaseProps.FindBaseProperties(GetType(BaseLine), 1)
        If pr Is Nothing Then
            pr = New Line2DProperties(GetType(BaseLine), 1)
        End If
        pr.LineProps.Width = 0.01
        Dim AP As New Vector3(Anfangspunkt.X, Anfangspunkt.Y, 0)
        Dim EP As New Vector3(Endpunkt.X, Endpunkt.Y, 0)
        Dim punkt_d As New Vector3(Punkt3.X, Punkt3.Y, 0)
        Dim line As New Torvolio.CyMath.Geo3D.Line3(AP, EP)
        ' The direction returned by this call is not stored or used.
        line.GetDirection(True)
        ' Checked by sign below: a negative value means Punkt3 lies on the other side of the line.
        Dim Abstand_D3 As Double = line.GetDistanceTo(punkt_d)
        ' Swapping the endpoints reverses the line's direction, so that Punkt3 ends up on the side
        ' the positive deviation is drawn towards.
        If Abstand_D3 < 0 Then
            Dim Punkt_Tausch As Vector3 = AP
            AP = EP
            EP = Punkt_Tausch
        End If
        Dim pr2 As Line2DProperties
        ' DeviationHeight is set on a clone, so the fetched properties get the width change but
        ' not this per-call height. Example: Punkt3 0.2 from the line gives a height of 0.2
        ' whichever side it lies on.
        pr2 = TryCast(pr.Clone(), Line2DProperties)
        pr2.DeviationHeight = Math.Abs(Abstand_D3)

        bl = New BaseLine(detail.ParentDocument, True, AP, EP, pr2)

        detail.ParentDocument.Insert(bl, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen

    End Sub
    ''' <summary>
    ''' Draws a trapezoidal insulation object between the edge Anfangspunkt–Endpunkt and the edge
    ''' Punkt3–Punkt4. Unlike the three-point overload, no side check or endpoint swap is done, so
    ''' the order in which the points are passed is used as given.
    ''' </summary>
    Private Sub Daemmung_einfuegen(ByVal detail As IPsiDetailElement, ByVal Anfangspunkt As Vector2, ByVal Endpunkt As Vector2, ByVal Punkt3 As Vector2, ByVal Punkt4 As Vector2)

        'Freihand-Linie als Dämmung einfügen
        Dim pr As Line2DProperties
        Dim bl As BaseInsulationlineTrapez
        pr = Application.BaseProps.FindBaseProperties(GetType(BaseLine), 1)
        If pr Is Nothing Then
            pr = New Line2DProperties(GetType(BaseLine), 1)
        End If
        pr.LineProps.Width = 0.01
        Dim AP As New Vector3(Anfangspunkt.X, Anfangspunkt.Y, 0)
        Dim EP As New Vector3(Endpunkt.X, Endpunkt.Y, 0)
        Dim punkt_d As New Vector3(Punkt3.X, Punkt3.Y, 0)
        Dim Punkt_D4 As New Vector3(Punkt4.X, Punkt4.Y, 0)
        Dim line1 As New Torvolio.CyMath.Geo3D.Line3(AP, EP)
        Dim line2 As New Torvolio.CyMath.Geo3D.Line3(punkt_d, Punkt_D4)
        Dim pr2 As Line2DProperties
        pr2 = TryCast(pr.Clone(), Line2DProperties)
        bl = New BaseInsulationlineTrapez(detail.ParentDocument, True, line1, line2, pr2)
        detail.ParentDocument.Insert(bl, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen

    End Sub

    ''' <summary>
    ''' Inserts a single dimension from Anfangspunkt to Endpunkt drawn at offset Abstand. Margin,
    ''' guide and extension lengths are overwritten on every call, whatever the defaults were.
    ''' </summary>
    Private Sub Masskette_einfuegen(ByVal detail As IPsiDetailElement, ByVal Anfangspunkt As Vector2, ByVal Endpunkt As Vector2, ByVal Abstand As Double)
        Dim pr As MeasureProperties
        Dim mt As MeasureType
        mt = MeasureType.[Single]
        pr = Application.BaseProps.FindBaseProperties(GetType(BMeasure), mt)
        If pr Is Nothing Then
            pr = New MeasureProperties(mt)
        End If
        pr.MarginLength = 0.05
        pr.GuideLength = 0.1
        pr.ExtensionLength = 0.03
        Dim AP As New Vector3(Anfangspunkt.X, Anfangspunkt.Y, 0)
        Dim EP As New Vector3(Endpunkt.X, Endpunkt.Y, 0)
        Dim mse_neu As New BMeasure(detail.ParentDocument, True, AP, EP, Abstand, False, MeasureType.[Single], pr)
        detail.ParentDocument.Insert(mse_neu, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen
    End Sub
    ''' <summary>
    ''' Same dimension as the first overload, followed by a rotated label "(Zusatztext)" placed
    ''' beside it.
    ''' </summary>
    Private Sub Masskette_einfuegen(ByVal detail As IPsiDetailElement, ByVal Anfangspunkt As Vector2, ByVal Endpunkt As Vector2, ByVal Abstand As Double, ByVal Zusatztext As String)
        Dim pr As MeasureProperties
        Dim mt As MeasureType
        mt = MeasureType.[Single]
        pr = Application.BaseProps.FindBaseProperties(GetType(BMeasure), mt)
        If pr Is Nothing Then
            pr = New MeasureProperties(mt)
        End If
        pr.MarginLength = 0.05
        pr.GuideLength = 0.1
        pr.ExtensionLength = 0.03
        Dim AP As New Vector3(Anfangspunkt.X, Anfangspunkt.Y, 0)
        Dim EP As New Vector3(Endpunkt.X, Endpunkt.Y, 0)
        Dim mse_neu As New BMeasure(detail.ParentDocument, True, AP, EP, Abstand, False, MeasureType.[Single], pr)
        detail.ParentDocument.Insert(mse_neu, detail.ParentFoil, UndoMode.InsertObject) ' Objekt einfügen
        Dim line As New Torvolio.CyMath.Geo3D.Line3(AP, EP)
        Dim laenge As Double = line.Length
        ' Line3.Angle is converted here from radians to degrees for Punkt_Polar; the unconverted
        ' value is still used to rotate the label.
        Dim winkel As Double = line.Angle
        Dim winkel2 As Double = winkel * 180 / PI
        ' First step of placing the label: move half the line length along the line to its
        ' midpoint.
        Dim Text_punkt As Vector2 = Punkt_Polar(winkel2, laenge / 2, Anfangspunkt)
        ' Second step: move Abstand + 0.1 perpendicular to the line. The negative length turns the
        ' +90° direction into -90°. Example: a line from (0,0) to (2,0) with Abstand 0.2 gives the
        ' midpoint (1,0), then a label point of (1,-0.3).
        Text_punkt = Punkt_Polar(winkel2 + 90, -(Abstand + 0.1), Text_punkt)
        Text_einfuegen(detail, Text_punkt, "(" & Zusatztext & ")", winkel, VAlignment.Bottom, HAlignment.Left)
    End Sub

End Class

Module Modul_Funktionen
    ''' <summary>
    ''' Opens the file at path Datei through the application's document manager; nothing is returned
    ''' to the caller.
    ''' </summary>
    Public Sub Beispiel_einlesen(ByVal Datei As String)
        Application.DocManager.OpenDocument(Datei)
    End Sub


End Module
