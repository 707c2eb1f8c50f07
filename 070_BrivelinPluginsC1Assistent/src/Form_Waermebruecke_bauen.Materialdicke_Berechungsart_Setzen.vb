' Sets up the thickness and calculation-mode part of a form: it shows only the first N pairs of
' thickness and number controls, sets each thickness control's range, precision and step, and
' switches which calculation modes and optional value rows appear. Materialdicke_aktivieren hides
' all ten pairs and writes 0 into every thickness text, so it must run before any
' Materialdicke_N_setzen call, or it overwrites the values those setters wrote. Every
' Berechungsart_Setzen overload fills in default values and passes them to
' Berechungsart_ausfuehren. That method rebuilds the mode list, stacks the optional rows in a
' fixed order while counting them, and then sizes the group box and the window from that count.
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Group box that holds the optional value rows; Berechungsart_ausfuehren is the only code here
    ''' that sets its visibility, width and height.
    ''' </summary>
    Private WithEvents Group_Werte As Infragistics.Win.Misc.UltraGroupBox

#Region "Allgemeine Funktionen"

    ''' <summary>
    ''' Shows the first Anzahl thickness and number pairs and hides the rest. Every call first
    ''' resets all ten pairs, so the result depends only on Anzahl and not on what was shown before.
    ''' Values outside 1 to 10, such as 0, -1 or 11, match no Case, so all twenty controls stay
    ''' hidden and every thickness reads 0. Any exception is shown to the user and not passed to the
    ''' caller.
    ''' </summary>
    Private Sub Materialdicke_aktivieren(Anzahl As Integer)
        Try
            ' Ausblenden aller Werte
            ' Ausblenden
            Dicke_Material_1.Visible = False
            Dicke_Material_2.Visible = False
            Dicke_Material_3.Visible = False
            Dicke_Material_4.Visible = False
            Dicke_Material_5.Visible = False
            Dicke_Material_6.Visible = False
            Dicke_Material_7.Visible = False
            Dicke_Material_8.Visible = False
            Dicke_Material_9.Visible = False
            Dicke_Material_10.Visible = False
            ' Ausblenden
            Nummer_Material_1.Visible = False
            Nummer_Material_2.Visible = False
            Nummer_Material_3.Visible = False
            Nummer_Material_4.Visible = False
            Nummer_Material_5.Visible = False
            Nummer_Material_6.Visible = False
            Nummer_Material_7.Visible = False
            Nummer_Material_8.Visible = False
            Nummer_Material_9.Visible = False
            Nummer_Material_10.Visible = False


            ' Dicke zurück setzen
            Dicke_Material_1.Text = 0
            Dicke_Material_2.Text = 0
            Dicke_Material_3.Text = 0
            Dicke_Material_4.Text = 0
            Dicke_Material_5.Text = 0
            Dicke_Material_6.Text = 0
            Dicke_Material_7.Text = 0
            Dicke_Material_8.Text = 0
            Dicke_Material_9.Text = 0
            Dicke_Material_10.Text = 0


            ' Each Case adds to the ones before it: Anzahl 4 turns on Dicke and Nummer 1 to 4,
            ' while 5 to 10 stay hidden from the reset above. A new eleventh row would need its
            ' own controls, its own hide and reset lines and its own Case.
            Select Case Anzahl
                Case 1
                    Dicke_Material_1.Visible = True

                    Nummer_Material_1.Visible = True

                Case 2
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True

                Case 3
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True

                Case 4
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True

                Case 5
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Dicke_Material_5.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True
                    Nummer_Material_5.Visible = True

                Case 6
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Dicke_Material_5.Visible = True
                    Dicke_Material_6.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True
                    Nummer_Material_5.Visible = True
                    Nummer_Material_6.Visible = True

                Case 7
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Dicke_Material_5.Visible = True
                    Dicke_Material_6.Visible = True
                    Dicke_Material_7.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True
                    Nummer_Material_5.Visible = True
                    Nummer_Material_6.Visible = True
                    Nummer_Material_7.Visible = True

                Case 8
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Dicke_Material_5.Visible = True
                    Dicke_Material_6.Visible = True
                    Dicke_Material_7.Visible = True
                    Dicke_Material_8.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True
                    Nummer_Material_5.Visible = True
                    Nummer_Material_6.Visible = True
                    Nummer_Material_7.Visible = True
                    Nummer_Material_8.Visible = True

                Case 9
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Dicke_Material_5.Visible = True
                    Dicke_Material_6.Visible = True
                    Dicke_Material_7.Visible = True
                    Dicke_Material_8.Visible = True
                    Dicke_Material_9.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True
                    Nummer_Material_5.Visible = True
                    Nummer_Material_6.Visible = True
                    Nummer_Material_7.Visible = True
                    Nummer_Material_8.Visible = True
                    Nummer_Material_9.Visible = True

                Case 10
                    Dicke_Material_1.Visible = True
                    Dicke_Material_2.Visible = True
                    Dicke_Material_3.Visible = True
                    Dicke_Material_4.Visible = True
                    Dicke_Material_5.Visible = True
                    Dicke_Material_6.Visible = True
                    Dicke_Material_7.Visible = True
                    Dicke_Material_8.Visible = True
                    Dicke_Material_9.Visible = True
                    Dicke_Material_10.Visible = True
                    Nummer_Material_1.Visible = True
                    Nummer_Material_2.Visible = True
                    Nummer_Material_3.Visible = True
                    Nummer_Material_4.Visible = True
                    Nummer_Material_5.Visible = True
                    Nummer_Material_6.Visible = True
                    Nummer_Material_7.Visible = True
                    Nummer_Material_8.Visible = True
                    Nummer_Material_9.Visible = True
                    Nummer_Material_10.Visible = True

            End Select

        Catch ex As Exception
            ' The message and the stack trace are joined with "/". The method then returns
            ' normally, so controls changed before the failure keep their new state and the rest
            ' keep their old state.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Gives row 1 a new range and value, keeping its DecimalPlaces and Increment from earlier
    ''' calls. The bounds are set before the text, so the new value is written against the new range
    ''' and not the old one. Min 0 together with Max 0 disables the control and marks the thickness
    ''' as not editable; any other pair enables it.
    ''' </summary>
    Private Sub Materialdicke_1_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_1
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            ' Only when both bounds are exactly 0 is the control disabled: Min 0 with Max 0.5
            ' keeps it enabled, and so does Min 0.1 with Max 0.
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same as the three-argument overload, except that precision and step are set before the text.
    ''' This way the value is written after the control already uses the requested format, for
    ''' example Kommastellen 2 with Interval 0.01.
    ''' </summary>
    Private Sub Materialdicke_1_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_1
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' The overloads for rows 2 to 10 repeat the row 1 logic, each on its own thickness control. A
    ''' change to the enable rule or to the order of assignments has to be made in all twenty
    ''' setters to keep the rows consistent.
    ''' </summary>
    Private Sub Materialdicke_2_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_2
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_2_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_2
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_3_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_3
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_3_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_3
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_4_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_4
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_4_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_4
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_5_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_5
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_5_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_5
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_6_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_6
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_6_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_6
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_7_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_7
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_7_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_7
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_8_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_8
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_8_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_8
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_9_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_9
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_9_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_9
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    ''' <summary>
    ''' A value set on row 10 is only visible to the user after Materialdicke_aktivieren has been
    ''' called with 10. Any smaller count hides the control, and any later call to that method
    ''' resets its text to 0.
    ''' </summary>
    Private Sub Materialdicke_10_setzen(Wert As Double, Min As Double, Max As Double)
        ' Dicke Ersetzen mit Standardwerten
        With Dicke_Material_10
            .Minimum = Min
            .Maximum = Max
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub Materialdicke_10_setzen(Wert As Double, Min As Double, Max As Double, Kommastellen As Integer, Interval As Double)
        ' Dicke Ersetzen mit Wert, wenn Min 0 und Max 0 Dicke disabled
        With Dicke_Material_10
            .Minimum = Min
            .Maximum = Max
            .DecimalPlaces = Kommastellen
            .Increment = Interval
            .Text = Wert
            If Min = 0 And Max = 0 Then
                .Enabled = False
            Else
                .Enabled = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Supplies the slope defaults and the Abseite defaults even when the Neigung or Abseite flag
    ''' is False. Berechungsart_ausfuehren only writes these numbers into the controls when the
    ''' matching flag is True, so with False they have no effect.
    ''' </summary>
    Private Sub Berechungsart_Setzen(Art As Integer, Neigung As Boolean, Abseite As Boolean, Erdanschuettung As Boolean, Korrekturfaktor As Boolean, Hausbreite As Boolean, Rollladennische As Boolean)
        ' Hier sind die Werte die dazugehörigen Steuerelemente
        ' Neigung 45 (35 - 55), Abseite 0,3 (0,3 - 0,5),
        Berechungsart_ausfuehren(Art, Neigung, Abseite, Erdanschuettung, Korrekturfaktor, Hausbreite, Rollladennische, 45, 35, 55, 0.3, 0.3, 0.5)
    End Sub
    ''' <summary>
    ''' Lets the caller choose the slope value and range, while Abseite keeps its default of 0.3
    ''' within 0.3 to 0.5.
    ''' </summary>
    Private Sub Berechungsart_Setzen(Art As Integer, Neigung As Boolean, Abseite As Boolean, Erdanschuettung As Boolean, Korrekturfaktor As Boolean, Hausbreite As Boolean, Rollladennische As Boolean, Neigung_Wert As Double, Neigung_min As Double, Neigung_max As Double)
        ' Hier sind die Werte die dazugehörigen Steuerelemente
        Berechungsart_ausfuehren(Art, Neigung, Abseite, Erdanschuettung, Korrekturfaktor, Hausbreite, Rollladennische, Neigung_Wert, Neigung_min, Neigung_max, 0.3, 0.3, 0.5)
    End Sub
    ''' <summary>
    ''' Passes every argument through unchanged; the other two overloads are shortcuts to this one.
    ''' </summary>
    Private Sub Berechungsart_Setzen(Art As Integer, Neigung As Boolean, Abseite As Boolean, Erdanschuettung As Boolean, Korrekturfaktor As Boolean, Hausbreite As Boolean, Rollladennische As Boolean, Neigung_Wert As Double, Neigung_min As Double, Neigung_max As Double, Abseite_Wert As Double, Abseite_min As Double, Abseite_max As Double)
        ' Hier sind die Werte die dazugehörigen Steuerelemente
        Berechungsart_ausfuehren(Art, Neigung, Abseite, Erdanschuettung, Korrekturfaktor, Hausbreite, Rollladennische, Neigung_Wert, Neigung_min, Neigung_max, Abseite_Wert, Abseite_min, Abseite_max)
    End Sub

    ''' <summary>
    ''' Art 0 and 1 give the same result: two selectable modes with a visible selector. Art 2 offers
    ''' only the Psi mode and hides the selector. Any other Art leaves the list and the selector as
    ''' they were. Korrekturfaktor and Hausbreite appear only in the test for the group's visibility
    ''' and have no row of their own, so if they are the only flags set, the group is first shown
    ''' and then hidden again further down, because the row count stays 0.
    ''' </summary>
    Private Sub Berechungsart_ausfuehren(Art As Integer, Neigung As Boolean, Abseite As Boolean, Erdanschuettung As Boolean, Korrekturfaktor As Boolean, Hausbreite As Boolean, Rollladennische As Boolean, Neigung_Wert As Double, Neigung_min As Double, Neigung_max As Double, Abseite_Wert As Double, Abseite_min As Double, Abseite_max As Double)
        ' Berechnungsart einstellen
        Select Case Art
            Case 0, 1
                Auswahl_Berechungsart.Items.Clear()
                Auswahl_Berechungsart.Items.Add("Psi-Wert Berechnung (Beiblatt 2)")
                ' SetItemData can only address an index that already exists, so each call comes
                ' right after its Add. The item data are 0 for Psi and 2 for fRSI, so code that
                ' reads the item data of the second entry gets 2, not its index 1.
                VB6.SetItemData(Auswahl_Berechungsart, 0, 0)
                Auswahl_Berechungsart.Items.Add("fRSI-Wert Berechnung")
                VB6.SetItemData(Auswahl_Berechungsart, 1, 2)
                ' Selecting index 0 after every rebuild resets the mode to Psi, even if fRSI was
                ' selected before the call.
                Auswahl_Berechungsart.SelectedIndex = 0
                Auswahl_Berechungsart.Visible = True
                Label_Berechnungsart.Visible = True
            Case 2
                Auswahl_Berechungsart.Items.Clear()
                Auswahl_Berechungsart.Items.Add("Psi-Wert Berechnung (Beiblatt 2)")
                VB6.SetItemData(Auswahl_Berechungsart, 0, 0)
                Auswahl_Berechungsart.SelectedIndex = 0
                ' With Art 2, the selector and its label are hidden, but the single Psi entry
                ' stays selected, so code that reads the selection still finds a valid mode.
                Auswahl_Berechungsart.Visible = False
                Label_Berechnungsart.Visible = False
        End Select

        ' Groupbox verstecken wenn nicht nötig
        Dim AnzahlZeilen As Integer
        Dim Group_Position_Oben As Double
        Dim Group_Position_AbstandStartZeile As Double
        AnzahlZeilen = 0
        ' The first visible row starts 19 units from the top of the group, and each further row
        ' sits 25 units lower. AnzahlZeilen counts the rows placed so far and is the index of the
        ' next one.
        Group_Position_Oben = 19
        Group_Position_AbstandStartZeile = 25
        ' Steuerelemente steigen um    0 / 25
        ' Groupbox verstecken wenn nicht nötig
        If Neigung = True Or Abseite = True Or Erdanschuettung = True Or Korrekturfaktor = True Or Hausbreite = True Or Rollladennische = True Then
            Group_Werte.Visible = True
            ' Breite anpassen
            Group_Werte.Width = 469
        Else
            Group_Werte.Visible = False
        End If

        ' Neigung einblenden
        If Neigung = True Then
            Label_Neigung.Visible = True
            Wert_Neigung.Visible = True
            Wert_Neigung.Minimum = Neigung_min
            Wert_Neigung.Maximum = Neigung_max
            ' The bounds are assigned before Value, so the new value is checked against the new
            ' range and not the old one. With the defaults, 45 falls within 35 to 55.
            Wert_Neigung.Value = Neigung_Wert
            ' Position anpassen
            Label_Neigung.Top = Group_Position_Oben + 7 + AnzahlZeilen * Group_Position_AbstandStartZeile
            Wert_Neigung.Top = Group_Position_Oben + 0 + AnzahlZeilen * Group_Position_AbstandStartZeile
            ' Anzahl der eingeblendeten Werte um 1 erhöhen
            AnzahlZeilen = AnzahlZeilen + 1
        Else
            Label_Neigung.Visible = False
            Wert_Neigung.Visible = False
        End If

        ' Abseite einblenden
        If Abseite = True Then
            Label_Abseite.Visible = True
            Wert_Abseite.Visible = True
            Wert_Abseite.Minimum = Abseite_min
            Wert_Abseite.Maximum = Abseite_max
            ' Same bounds-then-value order as for the slope row. With the defaults, 0.3 lies
            ' exactly on the lower bound of 0.3 to 0.5.
            Wert_Abseite.Value = Abseite_Wert
            ' Position anpassen
            Label_Abseite.Top = Group_Position_Oben + 7 + AnzahlZeilen * Group_Position_AbstandStartZeile
            Wert_Abseite.Top = Group_Position_Oben + 0 + AnzahlZeilen * Group_Position_AbstandStartZeile
            ' Anzahl der eingeblendeten Werte um 1 erhöhen
            AnzahlZeilen = AnzahlZeilen + 1
        Else
            Label_Abseite.Visible = False
            Wert_Abseite.Visible = False
        End If

        ' Erdanschüttung einblenden
        If Erdanschuettung = True Then
            ' No value or range is assigned to this row here, only its visibility and position, so
            ' the field keeps whatever content it already has.
            Label_Erdanschuettung.Visible = True
            Wert_Erdanschuettung.Visible = True
            ' Position anpassen
            Label_Erdanschuettung.Top = Group_Position_Oben + 7 + AnzahlZeilen * Group_Position_AbstandStartZeile
            Wert_Erdanschuettung.Top = Group_Position_Oben + 0 + AnzahlZeilen * Group_Position_AbstandStartZeile
            ' Anzahl der eingeblendeten Werte um 1 erhöhen
            AnzahlZeilen = AnzahlZeilen + 1
        Else
            Label_Erdanschuettung.Visible = False
            Wert_Erdanschuettung.Visible = False
        End If


        ' This is the last block, so this row always sits at the bottom of the stack. The order of
        ' the four If blocks decides the vertical order of the rows on screen.
        If Rollladennische = True Then
            Label_Rollladennische.Visible = True
            Wert_Rollladennische.Visible = True
            ' Position anpassen
            Label_Rollladennische.Top = Group_Position_Oben + 7 + AnzahlZeilen * Group_Position_AbstandStartZeile
            Wert_Rollladennische.Top = Group_Position_Oben + 0 + AnzahlZeilen * Group_Position_AbstandStartZeile
            ' Anzahl der eingeblendeten Werte um 1 erhöhen
            AnzahlZeilen = AnzahlZeilen + 1
        Else
            Label_Rollladennische.Visible = False
            Wert_Rollladennische.Visible = False
        End If


        ' Groupbox restliche Werte einstellen, da noch kein Rahmen dazwischen
        If AnzahlZeilen > 0 Then
            ' The group's height is a 25-unit margin plus 25 per row: two rows give 25 + 2 * 25 =
            ' 75. With no rows the group is hidden, which overrides the earlier visibility set
            ' from Korrekturfaktor or Hausbreite.
            Group_Werte.Height = 25 + AnzahlZeilen * Group_Position_AbstandStartZeile
        Else
            Group_Werte.Visible = False
        End If


        ' Fenster größe anpassen z.B. wenn 2 Zeilen
        If AnzahlZeilen > 1 Then
            ' The window grows by 25 for each row after the first: three rows give 530 + 2 * 25 =
            ' 580. Zero rows or one row leave the window at the base height of 530.
            Me.Height = 530 + (AnzahlZeilen - 1) * Group_Position_AbstandStartZeile
        Else
            ' Normal größe
            Me.Height = 530
        End If

    End Sub

#End Region

End Class
