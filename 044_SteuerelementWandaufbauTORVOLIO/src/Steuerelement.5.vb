Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl


#Region "Steuerelement (UI)"


    Private Sub Button_Hochschieben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_7.Click, Button_2_7.Click, Button_3_7.Click, Button_4_7.Click
        Dim pos, index As Single

        ' The tab index starts at 0, so adding 1 gives the zone number used as the first array
        ' index.
        index = TabSchichtbereiche.SelectedTab.Index + 1
        Select Case index
            Case 1
                ' Row + 1 turns the grid row into the layer index in Schichtaufbau, so the check
                ' below skips pos 1, which has nothing above it but the scratch slot.
                pos = Schichtentabelle_Schichtbereich_1.Row + 1
                ' Eine Position noch vor dem ersten Element wird abgefangen
                If pos > 1 Then
                    ' Slot 0 of each zone is only scratch space for this swap and never holds a
                    ' real layer, since every move up or down overwrites it.
                    a.Schichtaufbau(1, 0) = a.Schichtaufbau(1, pos)
                    a.Schichtaufbau(1, pos) = a.Schichtaufbau(1, pos - 1)
                    a.Schichtaufbau(1, pos - 1) = a.Schichtaufbau(1, 0)
                    Alles_Aktualisieren()
                    ' The selection follows the moved layer one row up, so repeated clicks keep
                    ' moving the same layer.
                    Schichtentabelle_Schichtbereich_1.Row = Schichtentabelle_Schichtbereich_1.RowSel - 1
                End If
            Case 2
                pos = Schichtentabelle_Schichtbereich_2.Row + 1
                ' Eine Position noch vor dem ersten Element wird abgefangen
                If pos > 1 Then
                    a.Schichtaufbau(2, 0) = a.Schichtaufbau(2, pos)
                    a.Schichtaufbau(2, pos) = a.Schichtaufbau(2, pos - 1)
                    a.Schichtaufbau(2, pos - 1) = a.Schichtaufbau(2, 0)
                    Alles_Aktualisieren()
                    Schichtentabelle_Schichtbereich_2.Row = Schichtentabelle_Schichtbereich_2.RowSel - 1
                End If
            Case 3
                pos = Schichtentabelle_Schichtbereich_3.Row + 1
                ' Eine Position noch vor dem ersten Element wird abgefangen
                If pos > 1 Then
                    a.Schichtaufbau(3, 0) = a.Schichtaufbau(3, pos)
                    a.Schichtaufbau(3, pos) = a.Schichtaufbau(3, pos - 1)
                    a.Schichtaufbau(3, pos - 1) = a.Schichtaufbau(3, 0)
                    Alles_Aktualisieren()
                    Schichtentabelle_Schichtbereich_3.Row = Schichtentabelle_Schichtbereich_3.RowSel - 1
                End If
            Case 4
                pos = Schichtentabelle_Schichtbereich_4.Row + 1
                ' Eine Position noch vor dem ersten Element wird abgefangen
                If pos > 1 Then
                    a.Schichtaufbau(4, 0) = a.Schichtaufbau(4, pos)
                    a.Schichtaufbau(4, pos) = a.Schichtaufbau(4, pos - 1)
                    a.Schichtaufbau(4, pos - 1) = a.Schichtaufbau(4, 0)
                    Alles_Aktualisieren()
                    Schichtentabelle_Schichtbereich_4.Row = Schichtentabelle_Schichtbereich_4.RowSel - 1
                End If
        End Select
    End Sub

    Private Sub Button_Runterschieben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_8.Click, Button_2_8.Click, Button_3_8.Click, Button_4_8.Click
        Dim pos, index As Single

        index = TabSchichtbereiche.SelectedTab.Index + 1
        Select Case index
            Case 1
                pos = Schichtentabelle_Schichtbereich_1.Row + 1
                ' Eine Position vor der letzten Schicht wird abgefangen
                If pos < 14 Then
                    a.Schichtaufbau(1, 0) = a.Schichtaufbau(1, pos)
                    a.Schichtaufbau(1, pos) = a.Schichtaufbau(1, pos + 1)
                    a.Schichtaufbau(1, pos + 1) = a.Schichtaufbau(1, 0)
                    Alles_Aktualisieren()
                    ' The selection follows the moved layer one row down, so repeated clicks keep
                    ' moving the same layer.
                    Schichtentabelle_Schichtbereich_1.Row = Schichtentabelle_Schichtbereich_1.RowSel + 1
                End If
            Case 2
                pos = Schichtentabelle_Schichtbereich_2.Row + 1
                ' Eine Position vor der letzten Schicht wird abgefangen
                If pos < 14 Then
                    a.Schichtaufbau(2, 0) = a.Schichtaufbau(2, pos)
                    a.Schichtaufbau(2, pos) = a.Schichtaufbau(2, pos + 1)
                    a.Schichtaufbau(2, pos + 1) = a.Schichtaufbau(2, 0)
                    Alles_Aktualisieren()
                    Schichtentabelle_Schichtbereich_2.Row = Schichtentabelle_Schichtbereich_2.RowSel + 1
                End If
            Case 3
                pos = Schichtentabelle_Schichtbereich_3.Row + 1
                ' Eine Position vor der letzten Schicht wird abgefangen
                If pos < 14 Then
                    a.Schichtaufbau(3, 0) = a.Schichtaufbau(3, pos)
                    a.Schichtaufbau(3, pos) = a.Schichtaufbau(3, pos + 1)
                    a.Schichtaufbau(3, pos + 1) = a.Schichtaufbau(3, 0)
                    Alles_Aktualisieren()
                    Schichtentabelle_Schichtbereich_3.Row = Schichtentabelle_Schichtbereich_3.RowSel + 1
                End If
            Case 4
                pos = Schichtentabelle_Schichtbereich_4.Row + 1
                ' Eine Position vor der letzten Schicht wird abgefangen
                If pos < 14 Then
                    a.Schichtaufbau(4, 0) = a.Schichtaufbau(4, pos)
                    a.Schichtaufbau(4, pos) = a.Schichtaufbau(4, pos + 1)
                    a.Schichtaufbau(4, pos + 1) = a.Schichtaufbau(4, 0)
                    Alles_Aktualisieren()
                    Schichtentabelle_Schichtbereich_4.Row = Schichtentabelle_Schichtbereich_4.RowSel + 1
                End If
        End Select
    End Sub


    Private Sub Button_Schicht_Einfuegen_Auswahl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_1.Click, Button_2_1.Click, Button_3_1.Click, Button_4_1.Click
        ' The database frame and the diagram are always toggled as a pair; every path that hides
        ' the frame shows the diagram again.
        Frame_Materialdatenbank.Visible = True
        GlaserControl1.Visible = False
    End Sub

    Private Sub Button_Datenbank_Abbrechen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Luftschicht_einfuegen_Abbrechen.Click, Button_Schicht_einfuegen_Abbrechen.Click
        Frame_Materialdatenbank.Visible = False
        GlaserControl1.Visible = True
    End Sub

    Private Sub Button_Schicht_einfuegen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schicht_einfuegen.Click
        Dim index, pos As Single
        Dim zeile, spalte As Integer

        Frame_Materialdatenbank.Visible = False
        GlaserControl1.Visible = True

        index = TabSchichtbereiche.SelectedTab.Index + 1
        Select Case index
            Case 1
                pos = Schichtentabelle_Schichtbereich_1.Row + 1
                ' The new layer goes into the slot after the selected row, and the cursor moves
                ' there while pos is below 15, so repeated inserts fill consecutive slots; from
                ' pos 15 on the cursor stays put but the write still uses pos.
                If pos < 15 Then Schichtentabelle_Schichtbereich_1.Row = pos
            Case 2
                pos = Schichtentabelle_Schichtbereich_2.Row + 1
                If pos < 15 Then Schichtentabelle_Schichtbereich_2.Row = pos
            Case 3
                pos = Schichtentabelle_Schichtbereich_3.Row + 1
                If pos < 15 Then Schichtentabelle_Schichtbereich_3.Row = pos
            Case 4
                pos = Schichtentabelle_Schichtbereich_4.Row + 1
                If pos < 15 Then Schichtentabelle_Schichtbereich_4.Row = pos
        End Select

        ' Variable übersetzen
        zeile = index
        spalte = pos
        a.Schichtaufbau(zeile, spalte).Material = TextBox_Schichtauswahl_Bezeichnung.Text
        a.Schichtaufbau(zeile, spalte).Dichte = TextBox_Schichtauswahl_Dichte.Text
        a.Schichtaufbau(zeile, spalte).Lambda = TextBox_Schichtauswahl_Lambda.Text
        a.Schichtaufbau(zeile, spalte).CWirk = TextBox_Schichtauswahl_C.Text
        a.Schichtaufbau(zeile, spalte).Dicke = TextBox_Schichtauswahl_Dicke.Text
        a.Schichtaufbau(zeile, spalte).MueMin = TextBox_Schichtauswahl_MueMin.Text
        a.Schichtaufbau(zeile, spalte).MueMax = TextBox_Schichtauswahl_MueMax.Text
        a.Schichtaufbau(zeile, spalte).Muster = TextBox_Schichtauswahl_Schraffur.Text

        Alles_Aktualisieren()
    End Sub

    Private Sub Button_Luftschicht_einfuegen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Luftschicht_einfuegen.Click
        Dim index, pos As Single
        Dim lambda_l As Single
        Dim zeile, spalte As Integer

        Frame_Materialdatenbank.Visible = False  ' Luftschicht Auswahl abstellen
        GlaserControl1.Visible = True  ' Grafik wieder aktivieren

        index = TabSchichtbereiche.SelectedTab.Index + 1 ' Tab-Index der ausgewählten Seite

        Select Case index
            Case 1
                pos = Schichtentabelle_Schichtbereich_1.Row + 1
            Case 2
                pos = Schichtentabelle_Schichtbereich_2.Row + 1
            Case 3
                pos = Schichtentabelle_Schichtbereich_3.Row + 1
            Case 4
                pos = Schichtentabelle_Schichtbereich_4.Row + 1
        End Select

        ' Variable übersetzen
        zeile = index
        ' Unlike the material insert, the air layer is written to the slot after the selected row
        ' without moving the selection.
        spalte = pos

        ' A type or airflow index other than the ones listed leaves lambda_l at 0, so the layer is
        ' stored with zero conductivity.
        Select Case Auswahl_Luftschicht_Typ.SelectedIndex
            Case 0  ' Verglasung
                Select Case Auswahl_Luftschicht_Luftstrom.SelectedIndex
                    Case 0
                        ' Conductivity is a fixed factor times the entered thickness, e.g. 6.25 ×
                        ' 0.02 = 0.125; the text is converted implicitly, so a non-numeric
                        ' thickness throws here.
                        lambda_l = 6.25 * TextBox_Luftschichtauswahl_Dicke.Text
                    Case 1
                        lambda_l = 5.55 * TextBox_Luftschichtauswahl_Dicke.Text
                    Case 2
                        lambda_l = 4.951 * TextBox_Luftschichtauswahl_Dicke.Text
                End Select

            Case 1   ' Opake Konstruktion
                Select Case Auswahl_Luftschicht_Luftstrom.SelectedIndex
                    Case 0
                        lambda_l = 12.5 * TextBox_Luftschichtauswahl_Dicke.Text
                    Case 1
                        lambda_l = 11.111 * TextBox_Luftschichtauswahl_Dicke.Text
                    Case 2
                        lambda_l = 9.901 * TextBox_Luftschichtauswahl_Dicke.Text
                End Select
        End Select
        a.Schichtaufbau(zeile, spalte).Material = TextBox_Luftschichtauswahl_Bezeichnung.Text

        ' Air is stored with no density or heat capacity, a vapour resistance factor of 1 for both
        ' bounds and hatch pattern 1.
        a.Schichtaufbau(zeile, spalte).Dichte = 0
        a.Schichtaufbau(zeile, spalte).Lambda = lambda_l
        a.Schichtaufbau(zeile, spalte).CWirk = 0
        a.Schichtaufbau(zeile, spalte).Dicke = TextBox_Luftschichtauswahl_Dicke.Text
        a.Schichtaufbau(zeile, spalte).MueMin = 1
        a.Schichtaufbau(zeile, spalte).MueMax = 1
        a.Schichtaufbau(zeile, spalte).Muster = 1

        Alles_Aktualisieren()
    End Sub

    Private Sub TreeView_Hersteller_Key(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView_Hersteller.KeyDown, TreeView_Hersteller.KeyUp
        Dim E0, material As Single
        ' Name and Tag must convert to numbers; unlike the click handler nothing catches a
        ' failure, and no selected node also throws. The handler runs on both KeyDown and KeyUp,
        ' so one keystroke selects twice.
        E0 = CSng(TreeView_Hersteller.SelectedNode.Name)
        material = CSng(TreeView_Hersteller.SelectedNode.Tag)
        TreeView_Hersteller_Selektieren(E0, material)
    End Sub

    Private Sub TreeView_Hersteller_Auswahl(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView_Hersteller.NodeMouseClick
        Try
            Dim E0, material As Single
            ' A node whose Name or Tag does not convert throws, the exception is swallowed, and
            ' the click then changes nothing.
            E0 = CSng(e.Node.Name)
            material = CSng(e.Node.Tag)

            TreeView_Hersteller_Selektieren(E0, material)

        Catch ex As Exception
        End Try
    End Sub


    Private Sub TreeView_DIN_Key(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView_DIN.KeyDown, TreeView_DIN.KeyUp
        Dim E0, material As Single
        ' Same rules as the manufacturer tree's key handler: uncaught conversion errors, and two
        ' selections per keystroke.
        E0 = CSng(TreeView_DIN.SelectedNode.Name)
        material = CSng(TreeView_DIN.SelectedNode.Tag)
        TreeView_DIN_Selektieren(E0, material)

    End Sub

    Private Sub TreeView_DIN_Auswahl(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView_DIN.NodeMouseClick
        Try
            Dim E0, material As Single
            ' As with the manufacturer tree, a failed conversion is swallowed and the click
            ' changes nothing.
            E0 = CSng(e.Node.Name)
            material = CSng(e.Node.Tag)
            TreeView_DIN_Selektieren(E0, material)

        Catch ex As Exception

        End Try
    End Sub


    Private Sub Referenzbauteil_Auswahl(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Auswahl_Typ.SelectedIndexChanged
        Dim i As Integer

        ' GetItemData returns the number stored with the entry, not its list position, so the
        ' cases below follow that number even if the list order changes; values 1 to 13 map to
        ' cases 0 to 12.
        i = GetItemData(Auswahl_Typ, Auswahl_Typ.SelectedIndex)

        ' Any other value leaves both surface resistances unchanged, but the refresh below still
        ' runs.
        Select Case (i - 1)
            Case 0
                ' With -1 digits FormatNumber uses the regional default, so the decimal separator
                ' follows the current culture.
                Text_RSI.Text = FormatNumber(0.13, -1)
                Text_RSE.Text = FormatNumber(0.04, -1)
            Case 1
                Text_RSI.Text = FormatNumber(0.13, -1)
                Text_RSE.Text = FormatNumber(0.08, -1)
            Case 2
                Text_RSI.Text = FormatNumber(0.17, -1)
                Text_RSE.Text = FormatNumber(0, -1)
            Case 3
                Text_RSI.Text = FormatNumber(0.17, -1)
                Text_RSE.Text = FormatNumber(0.04, -1)
            Case 4
                Text_RSI.Text = FormatNumber(0.1, -1)
                Text_RSE.Text = FormatNumber(0.04, -1)
            Case 5
                Text_RSI.Text = FormatNumber(0.17, -1)
                Text_RSE.Text = FormatNumber(0.04, -1)
            Case 6
                Text_RSI.Text = FormatNumber(0.13, -1)
                Text_RSE.Text = FormatNumber(0.08, -1)
            Case 7
                Text_RSI.Text = FormatNumber(0.1, -1)
                Text_RSE.Text = FormatNumber(0.1, -1)
            Case 8
                Text_RSI.Text = FormatNumber(0.17, -1)
                Text_RSE.Text = FormatNumber(0.17, -1)
            Case 9
                Text_RSI.Text = FormatNumber(0.1, -1)
                Text_RSE.Text = FormatNumber(0.04, -1)
            Case 10
                Text_RSI.Text = FormatNumber(0.13, -1)
                Text_RSE.Text = FormatNumber(0, -1)
            Case 11
                Text_RSI.Text = FormatNumber(0.17, -1)
                Text_RSE.Text = FormatNumber(0.17, -1)
            Case 12
                Text_RSI.Text = FormatNumber(0.13, -1)
                Text_RSE.Text = FormatNumber(0.13, -1)
        End Select
        ' The refresh comes after both resistances are set, so the moisture diagram uses the new
        ' values.
        Alles_Aktualisieren()
    End Sub


#End Region


End Class
