' Lets the user build and edit the layer sequence of four layer regions, each on its own tab with
' its own layer table, and loads the material catalogue used to fill them. Each layer edit works
' on a.Schichtaufbau(region, slot), where the region is the selected tab index plus one and the
' slot is the selected table row plus one. The handlers that change layers call
' Alles_Aktualisieren afterwards. Material_Datein_lesen fills the catalogue arrays and two trees;
' choosing a tree entry copies it into the selection fields, and the insert button turns those
' fields into a layer. The database frame and GlaserControl1 are shown alternately, one hiding the
' other.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl


#Region "Steuerelement (UI)"


    ''' <summary>
    ''' Moves the selected layer one slot up within the region on the current tab by swapping it
    ''' with the slot above. Slot 0 of the region serves as the swap buffer, so whatever it held is
    ''' overwritten. Example: row 2 selected gives pos 3; slots 3 and 2 trade places and the
    ''' selection moves to row 1, staying on the moved layer.
    ''' </summary>
    Private Sub Button_Hochschieben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_7.Click, Button_2_7.Click, Button_3_7.Click, Button_4_7.Click
        ' Declared Single, yet used directly as array indices; the whole-number values convert
        ' without loss.
        Dim pos, index As Single

        ' Tabs count from 0, regions from 1.
        index = TabSchichtbereiche.SelectedTab.Index + 1
        Select Case index
            Case 1
                pos = Schichtentabelle_Schichtbereich_1.Row + 1
                ' Eine Position noch vor dem ersten Element wird abgefangen
                If pos > 1 Then
                    a.Schichtaufbau(1, 0) = a.Schichtaufbau(1, pos)
                    a.Schichtaufbau(1, pos) = a.Schichtaufbau(1, pos - 1)
                    a.Schichtaufbau(1, pos - 1) = a.Schichtaufbau(1, 0)
                    Alles_Aktualisieren()
                    ' The new row is taken from RowSel after the refresh, one row up, so the
                    ' selection follows the layer to its new slot.
                    Schichtentabelle_Schichtbereich_1.Row = Schichtentabelle_Schichtbereich_1.RowSel - 1
                End If
            ' Regions 2 to 4 repeat the same swap on their own tables.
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

    ''' <summary>
    ''' Mirror of the up move: swaps the selected slot with the one below, again through slot 0. pos
    ''' must stay below 14 so pos + 1 reaches at most slot 14. Row 12 gives pos 13 and swaps slots
    ''' 13 and 14, while row 13 (pos 14) is left alone.
    ''' </summary>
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
                    ' The selection follows the layer one row down.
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


    ''' <summary>
    ''' Opens the material database frame in place of the graphic; no layer is written until
    ''' Button_Schicht_einfuegen is pressed.
    ''' </summary>
    Private Sub Button_Schicht_Einfuegen_Auswahl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_1.Click, Button_2_1.Click, Button_3_1.Click, Button_4_1.Click
        Frame_Materialdatenbank.Visible = True
        GlaserControl1.Visible = False
    End Sub

    ''' <summary>
    ''' Both cancel buttons close the database frame without touching any layer.
    ''' </summary>
    Private Sub Button_Datenbank_Abbrechen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Luftschicht_einfuegen_Abbrechen.Click, Button_Schicht_einfuegen_Abbrechen.Click
        Frame_Materialdatenbank.Visible = False
        GlaserControl1.Visible = True
    End Sub

    ''' <summary>
    ''' Writes the values shown in the selection fields into the slot of the selected row, then
    ''' moves the table selection one row down so repeated inserts fill consecutive slots. Example:
    ''' row 4 selected gives pos 5; slot 5 receives the material and row 5 becomes selected. When
    ''' pos is 15 or more the selection stays put, but the slot is still written.
    ''' </summary>
    Private Sub Button_Schicht_einfuegen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schicht_einfuegen.Click
        Dim index, pos As Single
        Dim zeile, spalte As Integer

        Frame_Materialdatenbank.Visible = False
        GlaserControl1.Visible = True

        index = TabSchichtbereiche.SelectedTab.Index + 1
        Select Case index
            Case 1
                pos = Schichtentabelle_Schichtbereich_1.Row + 1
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
        ' Converts the whole-number Single slot to the Integer index.
        spalte = pos
        ' Fields holding numbers take the text by implicit conversion, so non-numeric text raises
        ' an exception part-way through, leaving the earlier fields written and no refresh.
        a.Schichtaufbau(zeile, spalte).Material = TextBox_Schichtauswahl_Bezeichnung.Text
        a.Schichtaufbau(zeile, spalte).Dichte = TextBox_Schichtauswahl_Dichte.Text
        a.Schichtaufbau(zeile, spalte).Lambda = TextBox_Schichtauswahl_Lambda.Text
        a.Schichtaufbau(zeile, spalte).CWirk = TextBox_Schichtauswahl_C.Text
        ' Only the manufacturer catalogue fills the thickness field, so a standard material keeps
        ' whatever thickness the field last held.
        a.Schichtaufbau(zeile, spalte).Dicke = TextBox_Schichtauswahl_Dicke.Text
        a.Schichtaufbau(zeile, spalte).MueMin = TextBox_Schichtauswahl_MueMin.Text
        a.Schichtaufbau(zeile, spalte).MueMax = TextBox_Schichtauswahl_MueMax.Text
        a.Schichtaufbau(zeile, spalte).Muster = TextBox_Schichtauswahl_Schraffur.Text

        Alles_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Builds an air layer in the selected slot from the air-layer fields: the conductivity is
    ''' derived from construction type, airflow option and thickness, and the remaining values are
    ''' fixed. Unlike the material insert, the table selection is not advanced.
    ''' </summary>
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
        spalte = pos

        ' lambda_l is the thickness times a factor picked by type and airflow option. Example:
        ' glazing with option 0 and thickness 0.02 gives 6.25 × 0.02 = 0.125. If no case matches,
        ' for instance a list with no selection (SelectedIndex -1), lambda_l stays 0.
        Select Case Auswahl_Luftschicht_Typ.SelectedIndex
            Case 0  ' Verglasung
                Select Case Auswahl_Luftschicht_Luftstrom.SelectedIndex
                    Case 0
                        ' The thickness text converts implicitly; non-numeric text raises an
                        ' exception before any field of the layer is written.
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

        ' Every air layer gets Dichte and CWirk 0, MueMin and MueMax 1 and Muster 1, regardless of
        ' earlier slot contents.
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
        ' failure. With no node selected the key selects nothing. The handler runs on both KeyDown
        ' and KeyUp, so one keystroke selects twice.
        If TreeView_Hersteller.SelectedNode Is Nothing Then Exit Sub
        E0 = CSng(TreeView_Hersteller.SelectedNode.Name)
        material = CSng(TreeView_Hersteller.SelectedNode.Tag)
        TreeView_Hersteller_Selektieren(E0, material)
    End Sub

    ''' <summary>
    ''' Uses the node carried by the click event rather than SelectedNode. Group nodes (Tag "0")
    ''' pass through and are ignored by the selection method; Name or Tag values that fail to
    ''' convert are swallowed by the empty Catch, leaving the fields unchanged.
    ''' </summary>
    Private Sub TreeView_Hersteller_Auswahl(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView_Hersteller.NodeMouseClick
        Try
            Dim E0, material As Single
            E0 = CSng(e.Node.Name)
            material = CSng(e.Node.Tag)

            TreeView_Hersteller_Selektieren(E0, material)

        Catch ex As Exception
        End Try
    End Sub


    Private Sub TreeView_DIN_Key(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView_DIN.KeyDown, TreeView_DIN.KeyUp
        Dim E0, material As Single
        ' Same rules as the manufacturer tree's key handler: uncaught conversion errors, nothing
        ' selected without a selected node, and two selections per keystroke.
        If TreeView_DIN.SelectedNode Is Nothing Then Exit Sub
        E0 = CSng(TreeView_DIN.SelectedNode.Name)
        material = CSng(TreeView_DIN.SelectedNode.Tag)
        TreeView_DIN_Selektieren(E0, material)

    End Sub

    ''' <summary>
    ''' Same behaviour as the manufacturer click handler, for the standard catalogue.
    ''' </summary>
    Private Sub TreeView_DIN_Auswahl(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView_DIN.NodeMouseClick
        Try
            Dim E0, material As Single
            E0 = CSng(e.Node.Name)
            material = CSng(e.Node.Tag)
            TreeView_DIN_Selektieren(E0, material)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Reads the material catalogue from Pfad_Material into the material arrays and the two trees.
    ''' Materialgruppen.txt lists the standard groups, one "Name;File" a line, and
    ''' Herstellergruppen.txt the manufacturer groups, one "Name;File;Picture" a line, at most 20
    ''' each. A group file holds one material a line, at most 300:
    ''' "Bezeichnung;Dichte;Lambda;CWirk;MueMin;MueMax;Schraffur", manufacturer files followed by
    ''' ";Dicke;Bild;Flyer". Numbers are read in the current culture. A group node has the group
    ''' number as Name and 0 as Tag, a material node the group number as Name and the material
    ''' number as Tag. Missing files leave the trees empty.
    ''' </summary>
    Private Sub Material_Datein_lesen()
        ' Clearing trees and counters first lets the catalogue be read again without duplicate
        ' nodes.
        TreeView_DIN.Nodes.Clear()
        TreeView_Hersteller.Nodes.Clear()
        DB_MaterialgruppenAnzahl = 0
        DB_MaterialHerstellergruppenAnzahl = 0
        Dim liste As String = System.IO.Path.Combine(VB_Pfad_Material, "Materialgruppen.txt")
        If System.IO.File.Exists(liste) Then
            For Each zeile As String In System.IO.File.ReadAllLines(liste)
                Dim f() As String = zeile.Split(";"c)
                ' Lines with fewer than two fields are skipped without using a group number, and
                ' lines beyond the twentieth group are ignored, so group numbers run from 1 to 20
                ' without gaps and index 0 is never filled.
                If f.Length < 2 OrElse DB_MaterialgruppenAnzahl >= 20 Then Continue For
                DB_MaterialgruppenAnzahl += 1
                Dim g As Integer = CInt(DB_MaterialgruppenAnzahl)
                DB_Materialgruppen(g) = f(0)
                DB_MaterialgruppenDatei(g) = f(1)
                ' The group node is created before its file is checked, so a group whose file is
                ' absent still appears, just without materials.
                Dim gruppe As TreeNode = TreeView_DIN.Nodes.Add(CStr(g), f(0))
                gruppe.Tag = "0"
                Dim datei As String = System.IO.Path.Combine(VB_Pfad_Material, f(1))
                If Not System.IO.File.Exists(datei) Then Continue For
                Dim m As Integer = 0
                For Each eintrag As String In System.IO.File.ReadAllLines(datei)
                    Dim w() As String = eintrag.Split(";"c)
                    If w.Length < 7 OrElse m >= 300 Then Continue For
                    m += 1
                    VB_BT_BEZEICHNUNG(g, m) = w(0)
                    ' CSng parses in the current culture and throws on a non-number; nothing here
                    ' catches it, so reading stops with the trees only partly built.
                    VB_BT_DICHTE(g, m) = CSng(w(1))
                    VB_BT_Lambda(g, m) = CSng(w(2))
                    VB_BT_CWIRK(g, m) = CSng(w(3))
                    VB_BT_MueMin(g, m) = CSng(w(4))
                    VB_BT_MueMax(g, m) = CSng(w(5))
                    VB_BT_Schraffur(g, m) = CSng(w(6))
                    ' Child nodes also take the group number as key, so for either kind of node
                    ' Name gives the group and Tag tells group ("0") from material. Example: the
                    ' third accepted line of group 2 gets Name "2" and Tag "3" and is looked up at
                    ' index (2, 3).
                    gruppe.Nodes.Add(CStr(g), w(0)).Tag = CStr(m)
                Next
            Next
        End If
        liste = System.IO.Path.Combine(VB_Pfad_Material, "Herstellergruppen.txt")
        If System.IO.File.Exists(liste) Then
            For Each zeile As String In System.IO.File.ReadAllLines(liste)
                Dim f() As String = zeile.Split(";"c)
                ' Same counting rules as the standard groups; the picture column is optional.
                If f.Length < 2 OrElse DB_MaterialHerstellergruppenAnzahl >= 20 Then Continue For
                DB_MaterialHerstellergruppenAnzahl += 1
                Dim g As Integer = CInt(DB_MaterialHerstellergruppenAnzahl)
                DB_MaterialHerstellergruppen(g) = f(0)
                DB_MaterialHerstellergruppenDatei(g) = f(1)
                If f.Length > 2 Then DB_MaterialHerstellergruppenBild(g) = f(2)
                Dim gruppe As TreeNode = TreeView_Hersteller.Nodes.Add(CStr(g), f(0))
                gruppe.Tag = "0"
                Dim datei As String = System.IO.Path.Combine(VB_Pfad_Material, f(1))
                If Not System.IO.File.Exists(datei) Then Continue For
                Dim m As Integer = 0
                For Each eintrag As String In System.IO.File.ReadAllLines(datei)
                    Dim w() As String = eintrag.Split(";"c)
                    ' Manufacturer lines need all ten fields; shorter lines are skipped without
                    ' using a material number. Bild is stored as a number, Flyer as text.
                    If w.Length < 10 OrElse m >= 300 Then Continue For
                    m += 1
                    VB_BT_Hersteller_BEZEICHNUNG(g, m) = w(0)
                    VB_BT_Hersteller_DICHTE(g, m) = CSng(w(1))
                    VB_BT_Hersteller_Lambda(g, m) = CSng(w(2))
                    VB_BT_Hersteller_CWIRK(g, m) = CSng(w(3))
                    VB_BT_Hersteller_MueMin(g, m) = CSng(w(4))
                    VB_BT_Hersteller_MueMax(g, m) = CSng(w(5))
                    VB_BT_Hersteller_Schraffur(g, m) = CSng(w(6))
                    VB_BT_Hersteller_Dicke(g, m) = CSng(w(7))
                    VB_BT_Hersteller_Bild(g, m) = CSng(w(8))
                    VB_BT_Hersteller_Flyer(g, m) = w(9)
                    gruppe.Nodes.Add(CStr(g), w(0)).Tag = CStr(m)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Puts material number material of standard group E0 into the fields of the layer selection; a
    ''' group node (material 0) or an empty entry changes nothing.
    ''' </summary>
    Private Sub TreeView_DIN_Selektieren(ByVal E0 As Single, ByVal material As Single)
        ' The Single arguments become whole-number array indices. Numbers are turned into text in
        ' the current culture, the same culture the insert handler parses them back in. The
        ' thickness field is left untouched.
        If material < 1 OrElse VB_BT_BEZEICHNUNG(E0, material) = "" Then Exit Sub
        TextBox_Schichtauswahl_Bezeichnung.Text = VB_BT_BEZEICHNUNG(E0, material)
        TextBox_Schichtauswahl_Dichte.Text = VB_BT_DICHTE(E0, material)
        TextBox_Schichtauswahl_Lambda.Text = VB_BT_Lambda(E0, material)
        TextBox_Schichtauswahl_C.Text = VB_BT_CWIRK(E0, material)
        TextBox_Schichtauswahl_MueMin.Text = VB_BT_MueMin(E0, material)
        TextBox_Schichtauswahl_MueMax.Text = VB_BT_MueMax(E0, material)
        TextBox_Schichtauswahl_Schraffur.Text = VB_BT_Schraffur(E0, material)
    End Sub

    ''' <summary>
    ''' As TreeView_DIN_Selektieren for the manufacturer catalogue, which also gives the thickness.
    ''' </summary>
    Private Sub TreeView_Hersteller_Selektieren(ByVal E0 As Single, ByVal material As Single)
        ' Unlike the standard version this also overwrites the thickness field, so a following
        ' insert uses the catalogue thickness.
        If material < 1 OrElse VB_BT_Hersteller_BEZEICHNUNG(E0, material) = "" Then Exit Sub
        TextBox_Schichtauswahl_Bezeichnung.Text = VB_BT_Hersteller_BEZEICHNUNG(E0, material)
        TextBox_Schichtauswahl_Dichte.Text = VB_BT_Hersteller_DICHTE(E0, material)
        TextBox_Schichtauswahl_Lambda.Text = VB_BT_Hersteller_Lambda(E0, material)
        TextBox_Schichtauswahl_C.Text = VB_BT_Hersteller_CWIRK(E0, material)
        TextBox_Schichtauswahl_MueMin.Text = VB_BT_Hersteller_MueMin(E0, material)
        TextBox_Schichtauswahl_MueMax.Text = VB_BT_Hersteller_MueMax(E0, material)
        TextBox_Schichtauswahl_Schraffur.Text = VB_BT_Hersteller_Schraffur(E0, material)
        TextBox_Schichtauswahl_Dicke.Text = VB_BT_Hersteller_Dicke(E0, material)
    End Sub

    ''' <summary>
    ''' Sets RSI and RSE from the item data of the chosen reference component type; the item data
    ''' minus one selects the case, so item data 1 to 13 are handled. Example: item data 3 gives
    ''' case 2, RSI 0.17 and RSE 0. Any other value leaves both fields as they were, yet the refresh
    ''' still runs.
    ''' </summary>
    Private Sub Referenzbauteil_Auswahl(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Auswahl_Typ.SelectedIndexChanged
        Dim i As Integer

        i = GetItemData(Auswahl_Typ, Auswahl_Typ.SelectedIndex)

        Select Case (i - 1)
            Case 0
                ' FormatNumber with -1 uses the regional default number of decimals.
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
        Alles_Aktualisieren()
    End Sub


    ''' <summary>
    ''' Layer slot of the row selected in the layer table of region index (1 to 4): row r shows
    ''' layer r + 1.
    ''' </summary>
    Private Function Ausgewaehlte_Schicht(ByVal index As Integer) As Integer
        ' Case Else sends any index outside 1 to 3 to region 4.
        Select Case index
            Case 1
                Return Schichtentabelle_Schichtbereich_1.Row + 1
            Case 2
                Return Schichtentabelle_Schichtbereich_2.Row + 1
            Case 3
                Return Schichtentabelle_Schichtbereich_3.Row + 1
            Case Else
                Return Schichtentabelle_Schichtbereich_4.Row + 1
        End Select
    End Function

    ''' <summary>
    ''' Opens the edit box with the values of the selected layer of the region on the current tab.
    ''' </summary>
    Private Sub Button_Schicht_Editieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_2.Click, Button_2_2.Click, Button_3_2.Click, Button_4_2.Click
        Dim index As Integer = TabSchichtbereiche.SelectedTab.Index + 1
        Dim pos As Integer = Ausgewaehlte_Schicht(index)

        TextBox_Schicht_Bezeichnung.Text = a.Schichtaufbau(index, pos).Material
        ' Each value is clamped to the control's Maximum before assignment, so a larger stored
        ' value shows as the maximum and, if confirmed with OK, is saved as that maximum.
        TextBox_Schicht_Dichte.Value = Math.Min(CDec(a.Schichtaufbau(index, pos).Dichte), TextBox_Schicht_Dichte.Maximum)
        TextBox_Schicht_Lambda.Value = Math.Min(CDec(a.Schichtaufbau(index, pos).Lambda), TextBox_Schicht_Lambda.Maximum)
        TextBox_Schicht_C.Value = Math.Min(CDec(a.Schichtaufbau(index, pos).CWirk), TextBox_Schicht_C.Maximum)
        TextBox_Schicht_Dicke.Value = Math.Min(CDec(a.Schichtaufbau(index, pos).Dicke), TextBox_Schicht_Dicke.Maximum)
        TextBox_Schicht_MueMin.Value = Math.Min(CDec(a.Schichtaufbau(index, pos).MueMin), TextBox_Schicht_MueMin.Maximum)
        TextBox_Schicht_MueMax.Value = Math.Min(CDec(a.Schichtaufbau(index, pos).MueMax), TextBox_Schicht_MueMax.Maximum)
        ' All items are checked and the last one whose item data equals the stored pattern wins;
        ' with no match the combo keeps its previous selection.
        For n As Integer = 0 To Combo_Schicht_Schraffur.Items.Count - 1
            If GetItemData(Combo_Schicht_Schraffur, n) = a.Schichtaufbau(index, pos).Muster Then
                Combo_Schicht_Schraffur.SelectedIndex = n
            End If
        Next
        Box_Schicht_editieren.Visible = True
    End Sub

    ''' <summary>
    ''' Writes the values of the edit box back into the selected layer and closes the box.
    ''' </summary>
    Private Sub Button_Schicht_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Schicht_OK.Click
        ' Tab and row are read again when OK is pressed, so the values land on whichever layer is
        ' selected at that moment, not necessarily the one the box was opened for.
        Dim index As Integer = TabSchichtbereiche.SelectedTab.Index + 1
        Dim pos As Integer = Ausgewaehlte_Schicht(index)

        Box_Schicht_editieren.Visible = False
        a.Schichtaufbau(index, pos).Material = TextBox_Schicht_Bezeichnung.Text
        a.Schichtaufbau(index, pos).Dichte = CSng(TextBox_Schicht_Dichte.Value)
        a.Schichtaufbau(index, pos).Lambda = CSng(TextBox_Schicht_Lambda.Value)
        a.Schichtaufbau(index, pos).CWirk = CSng(TextBox_Schicht_C.Value)
        a.Schichtaufbau(index, pos).Dicke = CSng(TextBox_Schicht_Dicke.Value)
        a.Schichtaufbau(index, pos).MueMin = CSng(TextBox_Schicht_MueMin.Value)
        a.Schichtaufbau(index, pos).MueMax = CSng(TextBox_Schicht_MueMax.Value)
        ' With no pattern chosen, the layer keeps its stored pattern.
        If Combo_Schicht_Schraffur.SelectedIndex >= 0 Then
            a.Schichtaufbau(index, pos).Muster = GetItemData(Combo_Schicht_Schraffur, Combo_Schicht_Schraffur.SelectedIndex)
        End If

        Alles_Aktualisieren()
    End Sub

    ''' <summary>
    ''' Empties the selected layer slot; an empty slot is left out of the diagram and adds nothing to
    ''' the U-value.
    ''' </summary>
    Private Sub Button_Schicht_Loeschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_1_3.Click, Button_2_3.Click, Button_3_3.Click, Button_4_3.Click
        Dim index As Integer = TabSchichtbereiche.SelectedTab.Index + 1

        ' A fresh VarSchichtaufbau replaces only this slot; the layers below keep their slots, so
        ' a gap remains rather than the sequence closing up.
        a.Schichtaufbau(index, Ausgewaehlte_Schicht(index)) = New VarSchichtaufbau
        Alles_Aktualisieren()
    End Sub


#End Region


End Class
