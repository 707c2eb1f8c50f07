' Moves the shared layer data in a (four areas of 15 slots each, climate values, surface
' resistances and area shares) into two consumers: the GlaserControl1 diagram, which only receives
' the area of the selected tab, and Class_UWert, which receives all four areas. Dicke_Ueberpruefen
' first derives area 1's share as the remainder of 100 and compares the total thicknesses of the
' areas. Only then does it let U_Wert_Aktualisieren recalculate. A Button_Schichtbereich_N click
' opens the copy menu with item N disabled, and a Kopie_Schicht_N click overwrites the selected
' tab's area with area N before calling Alles_Aktualisieren. Enter moves focus onward in the input
' boxes, and the thickness menu fills its box from each item's Tag.
Imports DLL_6946

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds the moisture diagram from scratch for the area on the selected tab, using the
    ''' climate and surface resistance values in a. Any exception ends the redraw silently.
    ''' Because Clear runs first, the diagram can then stay empty.
    ''' </summary>
    Private Sub Grafik_Aktualisieren()
        Try
            GlaserControl1.Clear()
            GlaserControl1.Skalentyp = 0
            GlaserControl1.Beschriftung = 0
            Dim i As Single
            Dim bereich As Single
            Dim i_von As Integer
            Dim i_bis As Integer
            ' Button_1_1 turns black as soon as any slot of area 1 holds a material name; nothing
            ' here sets it back to another colour.
            For i = 1 To 15
                If a.Schichtaufbau(1, i).Material <> "" Then
                    Button_1_1.ForeColor = Color.Black
                End If
                If a.Schichtaufbau(2, i).Material <> "" Then
                End If
                If a.Schichtaufbau(3, i).Material <> "" Then
                End If
                If a.Schichtaufbau(4, i).Material <> "" Then
                End If
            Next i
            ' All resistance, climate and type values are handed over before any layer is added,
            ' and the drawing call comes last.
            GlaserControl1.RSI = a.RSIWert
            GlaserControl1.RSE = a.RSEWert
            GlaserControl1.Tau_Temp_Innen = a.Klima.Tau_Temp_Innen
            GlaserControl1.Tau_Temp_Aussen = a.Klima.Tau_Temp_Aussen
            GlaserControl1.Tau_Feucht_Innen = a.Klima.Tau_Feucht_Innen
            GlaserControl1.Tau_Feucht_Aussen = a.Klima.Tau_Feucht_Aussen
            GlaserControl1.Tau_Dauer = a.Klima.Tau_Dauer
            GlaserControl1.Dunst_Temp_Innen = a.Klima.Dunst_Temp_Innen
            GlaserControl1.Dunst_Temp_Aussen = a.Klima.Dunst_Temp_Aussen
            GlaserControl1.Dunst_Feucht_Innen = a.Klima.Dunst_Feucht_Innen
            GlaserControl1.Dunst_Feucht_Aussen = a.Klima.Dunst_Feucht_Aussen
            GlaserControl1.Dunst_Dauer = a.Klima.Dunst_Dauer
            GlaserControl1.Typ = Auswahl_Typ.Text
            ' Tab index 0 to 3 maps to area 1 to 4, and any later tab falls back to area 1; for
            ' example, the fifth tab has index 4, giving 5, which becomes 1.
            Aktueller_Schichtbereich = Me.TabSchichtbereiche.SelectedTab.Index + 1
            If Aktueller_Schichtbereich > 4 Then Aktueller_Schichtbereich = 1
            ' The four cases differ only in the area row. Empty slots are skipped and filled ones
            ' are numbered consecutively, so slots 2, 5 and 9 filled give Add calls with bereich
            ' 1, 2 and 3.
            Select Case Aktueller_Schichtbereich
                Case 1
                    bereich = 0
                    For i = 1 To 15
                        If a.Schichtaufbau(1, i).Material <> "" Then
                            bereich += 1
                            ' i_von holds the area row and i_bis the slot index within that row.
                            i_von = 1
                            i_bis = i
                            GlaserControl1.Add(bereich, a.Schichtaufbau(i_von, i_bis).Material, a.Schichtaufbau(i_von, i_bis).Dichte, a.Schichtaufbau(i_von, i_bis).Dicke, a.Schichtaufbau(i_von, i_bis).Lambda, a.Schichtaufbau(i_von, i_bis).MueMin, a.Schichtaufbau(i_von, i_bis).MueMax, a.Schichtaufbau(i_von, i_bis).Muster)
                        End If
                    Next
                    ' The diagram gets only the share of the area being drawn, plus that area's
                    ' number as text.
                    GlaserControl1.Prozent = a.Prozent(1)
                    GlaserControl1.Schichtbereich = "1"
                Case 2
                    bereich = 0
                    For i = 1 To 15
                        If a.Schichtaufbau(2, i).Material <> "" Then
                            bereich += 1
                            i_von = 2
                            i_bis = i
                            GlaserControl1.Add(bereich, a.Schichtaufbau(i_von, i_bis).Material, a.Schichtaufbau(i_von, i_bis).Dichte, a.Schichtaufbau(i_von, i_bis).Dicke, a.Schichtaufbau(i_von, i_bis).Lambda, a.Schichtaufbau(i_von, i_bis).MueMin, a.Schichtaufbau(i_von, i_bis).MueMax, a.Schichtaufbau(i_von, i_bis).Muster)
                        End If
                    Next
                    GlaserControl1.Prozent = a.Prozent(2)
                    GlaserControl1.Schichtbereich = "2"
                Case 3
                    bereich = 0
                    For i = 1 To 15
                        If a.Schichtaufbau(3, i).Material <> "" Then
                            bereich += 1
                            i_von = 3
                            i_bis = i
                            GlaserControl1.Add(bereich, a.Schichtaufbau(i_von, i_bis).Material, a.Schichtaufbau(i_von, i_bis).Dichte, a.Schichtaufbau(i_von, i_bis).Dicke, a.Schichtaufbau(i_von, i_bis).Lambda, a.Schichtaufbau(i_von, i_bis).MueMin, a.Schichtaufbau(i_von, i_bis).MueMax, a.Schichtaufbau(i_von, i_bis).Muster)
                        End If
                    Next
                    GlaserControl1.Prozent = a.Prozent(3)
                    GlaserControl1.Schichtbereich = "3"
                Case 4
                    bereich = 0
                    For i = 1 To 15
                        If a.Schichtaufbau(4, i).Material <> "" Then
                            bereich += 1
                            i_von = 4
                            i_bis = i
                            GlaserControl1.Add(bereich, a.Schichtaufbau(i_von, i_bis).Material, a.Schichtaufbau(i_von, i_bis).Dichte, a.Schichtaufbau(i_von, i_bis).Dicke, a.Schichtaufbau(i_von, i_bis).Lambda, a.Schichtaufbau(i_von, i_bis).MueMin, a.Schichtaufbau(i_von, i_bis).MueMax, a.Schichtaufbau(i_von, i_bis).Muster)
                        End If
                    Next
                    GlaserControl1.Prozent = a.Prozent(4)
                    GlaserControl1.Schichtbereich = "4"
            End Select
            ' Called only after Clear, the properties and every Add, so the control works on the
            ' complete set for one area.
            GlaserControl1.Aktualisieren()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Passes all four areas with every slot, empty ones included, to Class_UWert. The result is
    ''' written to a, the numeric box and the menu entry.
    ''' </summary>
    Private Sub U_Wert_Aktualisieren()
        Dim RW As New Class_UWert
        ' The box is switched off here and not switched back on in this method.
        Text_UWert.Enabled = False
        RW.Clear()
        RW.VB_Class_RSI = a.RSIWert
        RW.VB_Class_RSE = a.RSEWert
        ' Only the shares of areas 2 to 4 are passed; area 1's share, which Dicke_Ueberpruefen
        ' derives as the remainder, is not set on RW.
        RW.VB_Class_Anteil(2) = a.Prozent(2)
        RW.VB_Class_Anteil(3) = a.Prozent(3)
        RW.VB_Class_Anteil(4) = a.Prozent(4)
        ' Single loop counters are used as array indexes and are converted to whole numbers when
        ' indexing.
        For kreuz As Single = 1 To 4
            For spalte As Single = 1 To 15
                RW.VB_Class_BT_Dicke(kreuz, spalte) = a.Schichtaufbau(kreuz, spalte).Dicke
                RW.VB_Class_BT_Lambda(kreuz, spalte) = a.Schichtaufbau(kreuz, spalte).Lambda
            Next
        Next
        RW.UWert_Berechnen()
        a.UWert = RW.VB_UWert
        ' A negative result is clamped to 0 before it is stored and shown.
        If a.UWert < 0 Then
            a.UWert = 0
        End If
        ' Rounded to three decimals using the regional number format, e.g. 0.24563 is shown as
        ' 0.246.
        Text_UWert.Text = FormatNumber(a.UWert, 3)

        ' Shows the same rounded value with label and unit.
        Text_UWert_Gesamt.Text = "U-Wert: " & FormatNumber(a.UWert, 3) & " W/(m²K)"

    End Sub

    Private Sub Dicke_Ueberpruefen()
        Try
            ' Area 1's share is whatever areas 2 to 4 leave of 100, e.g. 20, 30 and 10 give 40; it
            ' is written to its box before any check.
            a.Prozent(1) = 100 - a.Prozent(2) - a.Prozent(3) - a.Prozent(4)
            TextBox_Prozent_1.Text = a.Prozent(1)
            ' Shares of areas 2 to 4 above 100 in total leave a negative remainder, which stays
            ' visible in the box while the method stops without recalculating.
            If a.Prozent(1) < 0 Then Exit Sub
            Dim Summe_1 As Single = 0
            Dim Summe_2 As Single = 0
            Dim Summe_3 As Single = 0
            Dim Summe_4 As Single = 0
            ' Every slot is summed, empty ones included, so empty slots must carry a thickness of
            ' 0 to leave the totals unaffected.
            For i As Single = 1 To 15
                Summe_1 += a.Schichtaufbau(1, i).Dicke
                Summe_2 += a.Schichtaufbau(2, i).Dicke
                Summe_3 += a.Schichtaufbau(3, i).Dicke
                Summe_4 += a.Schichtaufbau(4, i).Dicke
            Next
            ' Scaling by 10000 and rounding to an integer lets the equality checks below ignore
            ' small floating-point noise, e.g. a sum of 0.3000001 becomes 3000 just as 0.3 does.
            Summe_1 = CInt(Summe_1 * 10000)
            Summe_2 = CInt(Summe_2 * 10000)
            Summe_3 = CInt(Summe_3 * 10000)
            Summe_4 = CInt(Summe_4 * 10000)
            ' With no thickness in any area the U-value is not recalculated.
            If Summe_1 + Summe_2 + Summe_3 + Summe_4 = 0 Then Exit Sub
            ' Areas 2, 3 and 4 are compared with area 1 in that order. An area only has to match
            ' when it has a non-zero share. On any mismatch nothing happens: the U-value keeps its
            ' last value and no message is shown.
            If Summe_1 = Summe_2 Or a.Prozent(2) = 0 Then
                If Summe_1 = Summe_3 Or a.Prozent(3) = 0 Then
                    If Summe_1 = Summe_4 Or a.Prozent(4) = 0 Then
                        U_Wert_Aktualisieren()
                    Else
                    End If
                Else
                End If
            Else
            End If
        Catch ex As Exception
            ' Unlike the diagram redraw, errors here are reported in a message box.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all layer input boxes and the hatch combo box.
    ''' </summary>
    Private Sub Return_springen(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Schichtauswahl_Schraffur.KeyPress, TextBox_Schichtauswahl_MueMin.KeyPress, TextBox_Schichtauswahl_MueMax.KeyPress, TextBox_Schichtauswahl_C.KeyPress, TextBox_Schichtauswahl_Dicke.KeyPress, TextBox_Schichtauswahl_Bezeichnung.KeyPress, TextBox_Schichtauswahl_Dichte.KeyPress, TextBox_Schichtauswahl_Lambda.KeyPress, TextBox_Luftschichtauswahl_Dicke.KeyPress, TextBox_Luftschichtauswahl_Bezeichnung.KeyPress, TextBox_Schicht_MueMax.KeyPress, TextBox_Schicht_MueMin.KeyPress, TextBox_Schicht_Dicke.KeyPress, TextBox_Schicht_C.KeyPress, TextBox_Schicht_Lambda.KeyPress, TextBox_Schicht_Dichte.KeyPress, TextBox_Schicht_Bezeichnung.KeyPress, Combo_Schicht_Schraffur.KeyPress
        With sender
            ' Character code 13 is the Enter key; every other key is left alone.
            Select Case Asc(e.KeyChar)
                Case 13
                    ' Moves focus forward by tab order, also into nested controls, and wraps from
                    ' the last control back to the first.
                    Me.SelectNextControl(sender, True, True, True, True)
            End Select
        End With
    End Sub

    Private Sub Kopie_Schicht_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Kopie_Schicht_1.Click

        ' The target is the area of the selected tab, not the button that opened the menu; tab
        ' index 0 to 3 gives area 1 to 4.
        Dim bereich As Single = Me.TabSchichtbereiche.SelectedTab.Index + 1
        ' All 15 slots are copied, empty ones too, so any slot of the target that area 1 leaves
        ' empty loses its old material, values and pattern.
        For i As Single = 1 To 15
            a.Schichtaufbau(bereich, i).Material = a.Schichtaufbau(1, i).Material
            a.Schichtaufbau(bereich, i).Dichte = a.Schichtaufbau(1, i).Dichte
            a.Schichtaufbau(bereich, i).Lambda = a.Schichtaufbau(1, i).Lambda
            a.Schichtaufbau(bereich, i).CWirk = a.Schichtaufbau(1, i).CWirk
            a.Schichtaufbau(bereich, i).Dicke = a.Schichtaufbau(1, i).Dicke
            a.Schichtaufbau(bereich, i).Muster = a.Schichtaufbau(1, i).Muster
            a.Schichtaufbau(bereich, i).MueMin = a.Schichtaufbau(1, i).MueMin
            a.Schichtaufbau(bereich, i).MueMax = a.Schichtaufbau(1, i).MueMax
        Next
        ' The refresh runs after the full copy, so it never sees a half-copied area.
        Alles_Aktualisieren()

    End Sub

    ''' <summary>
    ''' Same copy as for area 1, with area 2 as the source.
    ''' </summary>
    Private Sub Kopie_Schicht_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Kopie_Schicht_2.Click

        Dim bereich As Single = Me.TabSchichtbereiche.SelectedTab.Index + 1
        For i As Single = 1 To 15
            a.Schichtaufbau(bereich, i).Material = a.Schichtaufbau(2, i).Material
            a.Schichtaufbau(bereich, i).Dichte = a.Schichtaufbau(2, i).Dichte
            a.Schichtaufbau(bereich, i).Lambda = a.Schichtaufbau(2, i).Lambda
            a.Schichtaufbau(bereich, i).CWirk = a.Schichtaufbau(2, i).CWirk
            a.Schichtaufbau(bereich, i).Dicke = a.Schichtaufbau(2, i).Dicke
            a.Schichtaufbau(bereich, i).Muster = a.Schichtaufbau(2, i).Muster
            a.Schichtaufbau(bereich, i).MueMin = a.Schichtaufbau(2, i).MueMin
            a.Schichtaufbau(bereich, i).MueMax = a.Schichtaufbau(2, i).MueMax
        Next
        Alles_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Same copy as for area 1, with area 3 as the source.
    ''' </summary>
    Private Sub Kopie_Schicht_3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Kopie_Schicht_3.Click

        Dim bereich As Single = Me.TabSchichtbereiche.SelectedTab.Index + 1
        For i As Single = 1 To 15
            a.Schichtaufbau(bereich, i).Material = a.Schichtaufbau(3, i).Material
            a.Schichtaufbau(bereich, i).Dichte = a.Schichtaufbau(3, i).Dichte
            a.Schichtaufbau(bereich, i).Lambda = a.Schichtaufbau(3, i).Lambda
            a.Schichtaufbau(bereich, i).CWirk = a.Schichtaufbau(3, i).CWirk
            a.Schichtaufbau(bereich, i).Dicke = a.Schichtaufbau(3, i).Dicke
            a.Schichtaufbau(bereich, i).Muster = a.Schichtaufbau(3, i).Muster
            a.Schichtaufbau(bereich, i).MueMin = a.Schichtaufbau(3, i).MueMin
            a.Schichtaufbau(bereich, i).MueMax = a.Schichtaufbau(3, i).MueMax
        Next
        Alles_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Same copy as for area 1, with area 4 as the source.
    ''' </summary>
    Private Sub Kopie_Schicht_4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Kopie_Schicht_4.Click

        Dim bereich As Single = Me.TabSchichtbereiche.SelectedTab.Index + 1
        For i As Single = 1 To 15
            a.Schichtaufbau(bereich, i).Material = a.Schichtaufbau(4, i).Material
            a.Schichtaufbau(bereich, i).Dichte = a.Schichtaufbau(4, i).Dichte
            a.Schichtaufbau(bereich, i).Lambda = a.Schichtaufbau(4, i).Lambda
            a.Schichtaufbau(bereich, i).CWirk = a.Schichtaufbau(4, i).CWirk
            a.Schichtaufbau(bereich, i).Dicke = a.Schichtaufbau(4, i).Dicke
            a.Schichtaufbau(bereich, i).Muster = a.Schichtaufbau(4, i).Muster
            a.Schichtaufbau(bereich, i).MueMin = a.Schichtaufbau(4, i).MueMin
            a.Schichtaufbau(bereich, i).MueMax = a.Schichtaufbau(4, i).MueMax
        Next
        Alles_Aktualisieren()
    End Sub

    Private Sub Button_Schichtbereich_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schichtbereich_1.Click
        ' The menu opens at the button's top-left corner. Item 1 is disabled after Show, while the
        ' menu is already open, so every item's Enabled state is set anew on each click.
        ContextMenuStrip1.Show(sender, 0, 0)
        Kopie_Schicht_1.Enabled = False
        Kopie_Schicht_2.Enabled = True
        Kopie_Schicht_3.Enabled = True
        Kopie_Schicht_4.Enabled = True
    End Sub

    Private Sub Button_Schichtbereich_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schichtbereich_2.Click
        ' Same as for button 1, but with copy item 2 disabled.
        ContextMenuStrip1.Show(sender, 0, 0)
        Kopie_Schicht_1.Enabled = True
        Kopie_Schicht_2.Enabled = False
        Kopie_Schicht_3.Enabled = True
        Kopie_Schicht_4.Enabled = True
    End Sub

    Private Sub Button_Schichtbereich_3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schichtbereich_3.Click
        ' Same as for button 1, but with copy item 3 disabled.
        ContextMenuStrip1.Show(sender, 0, 0)
        Kopie_Schicht_1.Enabled = True
        Kopie_Schicht_2.Enabled = True
        Kopie_Schicht_3.Enabled = False
        Kopie_Schicht_4.Enabled = True
    End Sub

    Private Sub Button_Schichtbereich_4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schichtbereich_4.Click
        ' Same as for button 1, but with copy item 4 disabled.
        ContextMenuStrip1.Show(sender, 0, 0)
        Kopie_Schicht_1.Enabled = True
        Kopie_Schicht_2.Enabled = True
        Kopie_Schicht_3.Enabled = True
        Kopie_Schicht_4.Enabled = False
    End Sub

    Private Sub TextBox_Schichtauswahl_Dicke_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_Schichtauswahl_Dicke.Click
        ' Opens the thickness menu at the cursor position in screen coordinates whenever the box
        ' is clicked.
        ContextMenuStrip2.Show(MousePosition.X, MousePosition.Y)
    End Sub

    Private Sub Menu_Dicke_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Dicke_01.Click, Menu_Dicke_02.Click, Menu_Dicke_03.Click, Menu_Dicke_04.Click, Menu_Dicke_05.Click, Menu_Dicke_06.Click, Menu_Dicke_07.Click, Menu_Dicke_08.Click, Menu_Dicke_09.Click, Menu_Dicke_10.Click, Menu_Dicke_11.Click, Menu_Dicke_12.Click, Menu_Dicke_13.Click, Menu_Dicke_14.Click, Menu_Dicke_15.Click, Menu_Dicke_16.Click, Menu_Dicke_17.Click, Menu_Dicke_18.Click, Menu_Dicke_19.Click, Menu_Dicke_20.Click, Menu_Dicke_21.Click, Menu_Dicke_22.Click, Menu_Dicke_23.Click
        ' All 23 thickness items share this handler. The clicked item's Tag, read late-bound,
        ' becomes the box text, so each item's Tag must hold the thickness it stands for.
        TextBox_Schichtauswahl_Dicke.Text = sender.tag
    End Sub

End Class
