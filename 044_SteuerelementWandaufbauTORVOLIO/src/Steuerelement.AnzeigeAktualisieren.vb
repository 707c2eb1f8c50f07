' Keeps the control's display in step with the component data held in a. Text fields, percentage
' boxes and the type list are read into a, then the four layer-area tables and the graphic are
' refreshed from it. Werte_sind_geladen copies a into the fields and sets Bauteil_geladen, and
' Alles_Aktualisieren does nothing until that flag is set. Resize, tab clicks and percentage edits
' all lead into Alles_Aktualisieren. Table widths and header labels are written later, by a Timer1
' tick that stops the timer again and is started after each refresh and resize.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills the airflow list with three directions whose item data equals their list position (0,
    ''' 1, 2), so GetItemData on the selection returns the same number as SelectedIndex.
    ''' </summary>
    Private Sub Auswahl_fuellen_Luftschicht_Luftstrom()
        ' Luftschichteingaben
        Auswahl_Luftschicht_Luftstrom.Items.Clear()
        Auswahl_Luftschicht_Luftstrom.Items.Add("aufwärts")
        SetItemData(Auswahl_Luftschicht_Luftstrom, 0, 0)

        Auswahl_Luftschicht_Luftstrom.Items.Add("Horizontal")
        SetItemData(Auswahl_Luftschicht_Luftstrom, 1, 1)
        Auswahl_Luftschicht_Luftstrom.Items.Add("abwärts")
        SetItemData(Auswahl_Luftschicht_Luftstrom, 2, 2)
        Auswahl_Luftschicht_Luftstrom.SelectedIndex = 0 ' Dieser Wert wird eingetragen, falls die Luftschichten angezeigt wird
    End Sub

    ''' <summary>
    ''' Refreshes at once, then starts Timer1 so that widths and headers are set in a later tick,
    ''' after this Resize handler has returned.
    ''' </summary>
    Private Sub Bild_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Alles_Aktualisieren()
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Stopping the timer first makes each start of Timer1 produce a single tick. Widths and header
    ''' texts are then rewritten on every tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'Überschrift Schichtbereich neu zeichnen
        Timer1.Stop()

        ' Each table is 181 narrower than the tab control, and its material column (1) takes what
        ' remains after 395 for the other columns. For example, a tab width of 800 gives tables
        ' 619 wide and a column 1 that is 224 wide.
        Grundtabelle_Schichtbereich_1.Width = TabSchichtbereiche.Width - 181
        Schichtentabelle_Schichtbereich_1.Width = TabSchichtbereiche.Width - 181
        Grundtabelle_Schichtbereich_1.ColWidth(1) = Grundtabelle_Schichtbereich_1.Width - 395
        ' The layer table's column 1 uses the base table's width, which equals its own because
        ' both were just set from the same expression.
        Schichtentabelle_Schichtbereich_1.ColWidth(1) = Grundtabelle_Schichtbereich_1.Width - 395

        Grundtabelle_Schichtbereich_2.Width = TabSchichtbereiche.Width - 181
        Schichtentabelle_Schichtbereich_2.Width = TabSchichtbereiche.Width - 181
        Grundtabelle_Schichtbereich_2.ColWidth(1) = Grundtabelle_Schichtbereich_2.Width - 395
        Schichtentabelle_Schichtbereich_2.ColWidth(1) = Grundtabelle_Schichtbereich_2.Width - 395

        Grundtabelle_Schichtbereich_3.Width = TabSchichtbereiche.Width - 181
        Schichtentabelle_Schichtbereich_3.Width = TabSchichtbereiche.Width - 181
        Grundtabelle_Schichtbereich_3.ColWidth(1) = Grundtabelle_Schichtbereich_3.Width - 395
        Schichtentabelle_Schichtbereich_3.ColWidth(1) = Grundtabelle_Schichtbereich_3.Width - 395

        Grundtabelle_Schichtbereich_4.Width = TabSchichtbereiche.Width - 181
        Schichtentabelle_Schichtbereich_4.Width = TabSchichtbereiche.Width - 181
        Grundtabelle_Schichtbereich_4.ColWidth(1) = Grundtabelle_Schichtbereich_4.Width - 395
        Schichtentabelle_Schichtbereich_4.ColWidth(1) = Grundtabelle_Schichtbereich_4.Width - 395

        ' Row 0 carries the headings for columns 1 to 7, which the layer table below fills in
        ' Tabelle_Aktualisieren. Rows 1 and 8 are labelled as the inner (RSI) and outer (RSE)
        ' surface rows.
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 1) = "Material"
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 2) = "Dichte"
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 3) = "Lambda"
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 4) = "C"
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 5) = "Dicke"
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 6) = "MueMin"
        Grundtabelle_Schichtbereich_1.TextMatrix(0, 7) = "MueMax"
        Grundtabelle_Schichtbereich_1.TextMatrix(1, 0) = "RSI"
        Grundtabelle_Schichtbereich_1.TextMatrix(8, 0) = "RSE"
        Grundtabelle_Schichtbereich_1.TextMatrix(1, 1) = "Innenseite"
        Grundtabelle_Schichtbereich_1.TextMatrix(8, 1) = "Aussenseite"

        ' Labels rows 0 to 14 as Schicht 1 to Schicht 15. The Single counter goes through CInt for
        ' the row index, and its whole values print without decimals. For example, n = 3 gives row
        ' 2 labelled Schicht 3.
        For n As Single = 1 To 15
            Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(n - 1), 0) = "Schicht " & n
        Next

        ' Areas 2 to 4 repeat the same widths, headings and labels on their own tables.
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 1) = "Material"
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 2) = "Dichte"
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 3) = "Lambda"
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 4) = "C"
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 5) = "Dicke"
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 6) = "MueMin"
        Grundtabelle_Schichtbereich_2.TextMatrix(0, 7) = "MueMax"
        Grundtabelle_Schichtbereich_2.TextMatrix(1, 0) = "RSI"
        Grundtabelle_Schichtbereich_2.TextMatrix(8, 0) = "RSE"
        Grundtabelle_Schichtbereich_2.TextMatrix(1, 1) = "Innenseite"
        Grundtabelle_Schichtbereich_2.TextMatrix(8, 1) = "Aussenseite"

        For n As Single = 1 To 15
            Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(n - 1), 0) = "Schicht " & n
        Next

        Grundtabelle_Schichtbereich_3.TextMatrix(0, 1) = "Material"
        Grundtabelle_Schichtbereich_3.TextMatrix(0, 2) = "Dichte"
        Grundtabelle_Schichtbereich_3.TextMatrix(0, 3) = "Lambda"
        Grundtabelle_Schichtbereich_3.TextMatrix(0, 4) = "C"
        Grundtabelle_Schichtbereich_3.TextMatrix(0, 5) = "Dicke"
        Grundtabelle_Schichtbereich_3.TextMatrix(0, 6) = "MueMin"
        Grundtabelle_Schichtbereich_3.TextMatrix(0, 7) = "MueMax"
        Grundtabelle_Schichtbereich_3.TextMatrix(1, 0) = "RSI"
        Grundtabelle_Schichtbereich_3.TextMatrix(8, 0) = "RSE"
        Grundtabelle_Schichtbereich_3.TextMatrix(1, 1) = "Innenseite"
        Grundtabelle_Schichtbereich_3.TextMatrix(8, 1) = "Aussenseite"

        For n As Single = 1 To 15
            Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(n - 1), 0) = "Schicht " & n
        Next

        Grundtabelle_Schichtbereich_4.TextMatrix(0, 1) = "Material"
        Grundtabelle_Schichtbereich_4.TextMatrix(0, 2) = "Dichte"
        Grundtabelle_Schichtbereich_4.TextMatrix(0, 3) = "Lambda"
        Grundtabelle_Schichtbereich_4.TextMatrix(0, 4) = "C"
        Grundtabelle_Schichtbereich_4.TextMatrix(0, 5) = "Dicke"
        Grundtabelle_Schichtbereich_4.TextMatrix(0, 6) = "MueMin"
        Grundtabelle_Schichtbereich_4.TextMatrix(0, 7) = "MueMax"
        Grundtabelle_Schichtbereich_4.TextMatrix(1, 0) = "RSI"
        Grundtabelle_Schichtbereich_4.TextMatrix(8, 0) = "RSE"
        Grundtabelle_Schichtbereich_4.TextMatrix(1, 1) = "Innenseite"
        Grundtabelle_Schichtbereich_4.TextMatrix(8, 1) = "Aussenseite"

        For n As Single = 1 To 15
            Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(n - 1), 0) = "Schicht " & n
        Next

    End Sub

    ''' <summary>
    ''' Call this after a has been loaded. It writes a into the input fields first, because the
    ''' refresh at the end reads those fields back into a through Felder_Auslesen and would
    ''' otherwise overwrite a with whatever the fields held.
    ''' </summary>
    Sub Werte_sind_geladen()

        ' The U value is shown with three decimals, while RSI and RSE use FormatNumber's default
        ' digit count.
        Text_UWert.Text = FormatNumber(a.UWert, 3)
        Text_RSI.Text = FormatNumber(a.RSIWert)
        Text_RSE.Text = FormatNumber(a.RSEWert)

        TextBox_Prozent_2.Text = a.Prozent(2)
        TextBox_Prozent_3.Text = a.Prozent(3)
        TextBox_Prozent_4.Text = a.Prozent(4)

        ' Selects the list entry whose item data equals a.Typ. The loop does not stop at a match,
        ' so with duplicates the last one wins, and with no match the previous selection stays.
        For n As Single = 0 To Auswahl_Typ.Items.Count - 1
            If GetItemData(Auswahl_Typ, n) = a.Typ Then
                Auswahl_Typ.SelectedIndex = n
            End If
        Next

        ' The flag is set only after the fields are filled. If it was False before, the
        ' ValueChanged handlers fired by the assignments above do not refresh while the fields are
        ' half filled. It must be True before the next call, or that call does nothing.
        Bauteil_geladen = True
        Alles_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Runs the full refresh in a fixed order: fields into a, thickness check, tables from a,
    ''' graphic, then the timer for widths and headers. Any exception is swallowed and skips the
    ''' remaining steps, including the timer start.
    ''' </summary>
    Private Sub Alles_Aktualisieren()
        Try
            If Bauteil_geladen = True Then
                Felder_Auslesen()
                Dicke_Ueberpruefen()
                Tabelle_Aktualisieren()
                Grafik_Aktualisieren()
                Timer1.Start()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A field whose text is not numeric keeps its old value in a, and with no type selected
    ''' (SelectedIndex -1) the type stays; the other fields are still read.
    ''' </summary>
    Private Sub Felder_Auslesen()
        Try
            If IsNumeric(Text_UWert.Text) Then a.UWert = CSng(Text_UWert.Text)
            If Auswahl_Typ.SelectedIndex >= 0 Then a.Typ = GetItemData(Auswahl_Typ, Auswahl_Typ.SelectedIndex)
            If IsNumeric(Text_RSI.Text) Then a.RSIWert = CSng(Text_RSI.Text)
            If IsNumeric(Text_RSE.Text) Then a.RSEWert = CSng(Text_RSE.Text)

            ' The percentage boxes are read from Value without a numeric check. If one conversion
            ' throws, the boxes after it are not read, while the assignments already made stay in
            ' a.
            a.Prozent(2) = CSng(TextBox_Prozent_2.Value)
            a.Prozent(3) = CSng(TextBox_Prozent_3.Value)
            a.Prozent(4) = CSng(TextBox_Prozent_4.Value)


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes a into the four areas' tables. Area k uses a.Schichtaufbau(k, i) for layers i = 1 to
    ''' 15 in row i - 1, with columns 1 to 7 in the order of the base table headings. Because a
    ''' single Try covers all four areas, a failure leaves that area and the later ones partly on
    ''' their old contents.
    ''' </summary>
    Private Sub Tabelle_Aktualisieren()

        Try
            ' RSI and RSE go into column 3 of the surface rows 1 and 8.
            Grundtabelle_Schichtbereich_1.TextMatrix(1, 3) = FormatNumber(a.RSIWert)
            Grundtabelle_Schichtbereich_1.TextMatrix(8, 3) = FormatNumber(a.RSEWert)

            For i As Single = 1 To 15
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 1) = a.Schichtaufbau(1, i).Material
                ' Digits after the decimal point per column are: density 0, lambda 4, C 1,
                ' thickness 5, and both Mue values 0. For example, a thickness of 0.2 appears with
                ' five decimals as 0.20000 under a point-decimal locale.
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 2) = FormatNumber(a.Schichtaufbau(1, i).Dichte, 0)
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 3) = FormatNumber(a.Schichtaufbau(1, i).Lambda, 4)
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 4) = FormatNumber(a.Schichtaufbau(1, i).CWirk, 1)
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 5) = FormatNumber(a.Schichtaufbau(1, i).Dicke, 5)
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 6) = FormatNumber(a.Schichtaufbau(1, i).MueMin, 0)
                Schichtentabelle_Schichtbereich_1.TextMatrix(CInt(i - 1), 7) = FormatNumber(a.Schichtaufbau(1, i).MueMax, 0)

            Next

            Grundtabelle_Schichtbereich_2.TextMatrix(1, 3) = FormatNumber(a.RSIWert)
            Grundtabelle_Schichtbereich_2.TextMatrix(8, 3) = FormatNumber(a.RSEWert)

            For i As Single = 1 To 15
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 1) = a.Schichtaufbau(2, i).Material
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 2) = FormatNumber(a.Schichtaufbau(2, i).Dichte, 0)
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 3) = FormatNumber(a.Schichtaufbau(2, i).Lambda, 4)
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 4) = FormatNumber(a.Schichtaufbau(2, i).CWirk, 1)
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 5) = FormatNumber(a.Schichtaufbau(2, i).Dicke, 5)
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 6) = FormatNumber(a.Schichtaufbau(2, i).MueMin, 0)
                Schichtentabelle_Schichtbereich_2.TextMatrix(CInt(i - 1), 7) = FormatNumber(a.Schichtaufbau(2, i).MueMax, 0)

            Next

            Grundtabelle_Schichtbereich_3.TextMatrix(1, 3) = FormatNumber(a.RSIWert)
            Grundtabelle_Schichtbereich_3.TextMatrix(8, 3) = FormatNumber(a.RSEWert)

            For i As Single = 1 To 15
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 1) = a.Schichtaufbau(3, i).Material
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 2) = FormatNumber(a.Schichtaufbau(3, i).Dichte, 0)
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 3) = FormatNumber(a.Schichtaufbau(3, i).Lambda, 4)
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 4) = FormatNumber(a.Schichtaufbau(3, i).CWirk, 1)
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 5) = FormatNumber(a.Schichtaufbau(3, i).Dicke, 5)
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 6) = FormatNumber(a.Schichtaufbau(3, i).MueMin, 0)
                Schichtentabelle_Schichtbereich_3.TextMatrix(CInt(i - 1), 7) = FormatNumber(a.Schichtaufbau(3, i).MueMax, 0)
            Next

            Grundtabelle_Schichtbereich_4.TextMatrix(1, 3) = FormatNumber(a.RSIWert)
            Grundtabelle_Schichtbereich_4.TextMatrix(8, 3) = FormatNumber(a.RSEWert)

            For i As Single = 1 To 15
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 1) = a.Schichtaufbau(4, i).Material
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 2) = FormatNumber(a.Schichtaufbau(4, i).Dichte, 0)
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 3) = FormatNumber(a.Schichtaufbau(4, i).Lambda, 4)
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 4) = FormatNumber(a.Schichtaufbau(4, i).CWirk, 1)
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 5) = FormatNumber(a.Schichtaufbau(4, i).Dicke, 5)
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 6) = FormatNumber(a.Schichtaufbau(4, i).MueMin, 0)
                Schichtentabelle_Schichtbereich_4.TextMatrix(CInt(i - 1), 7) = FormatNumber(a.Schichtaufbau(4, i).MueMax, 0)
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' One handler serves the ValueChanged and LostFocus events of all three percentage boxes, and
    ''' sender is read late-bound. Text that is not numeric changes nothing until a later valid
    ''' edit, and before a component is loaded no refresh happens.
    ''' </summary>
    Private Sub TextBox_Prozent_2_LostFocus( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles TextBox_Prozent_2.ValueChanged, TextBox_Prozent_2.LostFocus, _
              TextBox_Prozent_3.ValueChanged, TextBox_Prozent_3.LostFocus, _
              TextBox_Prozent_4.ValueChanged, TextBox_Prozent_4.LostFocus

        If Not IsNumeric(sender.Text) Then
        Else
            If Bauteil_geladen = True Then
                Alles_Aktualisieren()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only clicks while one of the first four tabs (index 0 to 3) is selected refresh the display.
    ''' Any further tab is left alone.
    ''' </summary>
    Private Sub TabControl1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabSchichtbereiche.MouseClick
        Select Case TabSchichtbereiche.SelectedTab.Index
            Case 0 To 3
                Alles_Aktualisieren()
        End Select
    End Sub

    ''' <summary>
    ''' Only hides the edit box; nothing is read from it or written to a here.
    ''' </summary>
    Private Sub Button_Schicht_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schicht_Abbrechen.Click
        Box_Schicht_editieren.Visible = False
    End Sub
End Class
