Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar

' The trees of the Beiblatt form: filled from the navigation data (VB_NavLabel) for the chosen outline point,
' and the details of one entry shown beside them.
Partial Public Class Form_Beiblatt2

    ''' <summary>
    ''' Fills the trees of the construction tabs with the active positions of the chosen outline point
    ''' (Auswahl_Gliederung_1 to _3) whose category (A, B) is switched on. An entry goes into the tree of the tab
    ''' whose text its Ausfuehrungsart1 names; a tab without entries is disabled.
    ''' </summary>
    Private Sub BauteilTree_fuellen()
        Dim Baeume() As AdvTree = {BauteilTreeInnenwand, BauteilTreeMonolitisch, BauteilTreeAussengedaemmt, BauteilTreeZweischalig, BauteilTreeHolzbauweise}
        Dim Tabs() As SuperTabItem = {TabInnenwand, TabMonolithisch, TabAussengedaemmt, TabZweischalig, TabHolzbauweise}
        For Each Baum As AdvTree In Baeume
            Baum.Nodes.Clear()
        Next
        For pos As Integer = 1 To CInt(VB_Anzahl_Nav)
            With VB_NavLabel(pos)
                If .Aktiv <> 1 OrElse .Art <> "Position" Then Continue For
                If Val(.Gliederung1) <> Auswahl_Gliederung_1 OrElse Val(.Gliederung2) <> Auswahl_Gliederung_2 Then Continue For
                ' Only the 7.7 entries carry a third outline number; the others stand under 1.
                If Val(.Gliederung3) <> Auswahl_Gliederung_3 AndAlso Not (.Gliederung3 = "" AndAlso Auswahl_Gliederung_3 = 1) Then Continue For
                If .Kategorie = "A" AndAlso Not Check_Kategorie_A.Value Then Continue For
                If .Kategorie = "B" AndAlso Not Check_Kategorie_B.Value Then Continue For
                For i As Integer = 0 To Tabs.Length - 1
                    If String.Equals(Trim(.Ausfuehrungsart1), Tabs(i).Text, StringComparison.OrdinalIgnoreCase) Then
                        Dim Knoten As New Node(.Bezeichnung)
                        Knoten.Name = .Verzeichnis
                        Knoten.Tag = pos
                        Baeume(i).Nodes.Add(Knoten)
                    End If
                Next
            End With
        Next
        For i As Integer = 0 To Tabs.Length - 1
            Tabs(i).Enabled = Baeume(i).Nodes.Count > 0
        Next
    End Sub

    ''' <summary>
    ''' Shows the details of the entry whose picture (Verzeichnis) is Bild: name, category, reference value,
    ''' construction, source and remark, and its picture from the Beiblatt folder when it is there. Without such
    ''' an entry the fields show "-".
    ''' </summary>
    Private Sub BauteilTree_Auswerten(ByVal Bild As String)
        Textfeld_Bezeichnung.Text = "-"
        Textfeld_Kategorie.Text = "-"
        Textfeld_Referenzwert.Text = "-"
        Textfeld_Ausfuehrungsart.Text = "-"
        Textfeld_Quelle.Text = "-"
        Textfeld_Bemerkung.Text = "-"
        For pos As Integer = 1 To CInt(VB_Anzahl_Nav)
            With VB_NavLabel(pos)
                If .Aktiv = 1 AndAlso String.Equals(.Verzeichnis, Bild, StringComparison.OrdinalIgnoreCase) Then
                    Textfeld_Bezeichnung.Text = .Bezeichnung
                    Textfeld_Kategorie.Text = .Kategorie
                    Textfeld_Referenzwert.Text = .Referenz.ToString()
                    Textfeld_Ausfuehrungsart.Text = Trim(.Ausfuehrungsart1 & " " & .Ausfuehrungsart2 & " " & .Ausfuehrungsart3)
                    Textfeld_Quelle.Text = .Quelle
                    Textfeld_Bemerkung.Text = .Bemerkung
                    Dim Datei As String = (My.Application.Info.DirectoryPath & "\PlugIns\C1BB2\" & Bild & ".png").Replace("\"c, System.IO.Path.DirectorySeparatorChar)
                    If System.IO.File.Exists(Datei) Then PictureBox1.Image = Image.FromFile(Datei)
                    Exit For
                End If
            End With
        Next
    End Sub

    ''' <summary>The entry chosen in one of the trees (its position in VB_NavLabel), 0 for none.</summary>
    Private Auswahl_Eintrag As Integer

    ''' <summary>
    ''' Selecting an entry in a tree shows its details and makes it the chosen one.
    ''' </summary>
    Private Sub BauteilTree_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BauteilTreeInnenwand.SelectedIndexChanged, BauteilTreeMonolitisch.SelectedIndexChanged, BauteilTreeAussengedaemmt.SelectedIndexChanged, BauteilTreeZweischalig.SelectedIndexChanged, BauteilTreeHolzbauweise.SelectedIndexChanged
        Dim Knoten As Node = TryCast(CType(sender, AdvTree).SelectedNode, Node)
        If Knoten Is Nothing Then Return
        Auswahl_Eintrag = CInt(Knoten.Tag)
        BauteilTree_Auswerten(Knoten.Name)
    End Sub

    ''' <summary>
    ''' Opens the chosen entry's detail in the thermal bridge builder of its building area (Katalog), as the area
    ''' picker does, and closes the form; without a chosen entry nothing opens.
    ''' </summary>
    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        If Auswahl_Eintrag < 1 Then Return
        Dim FormWarm As New Form_Waermebruecke_bauen(CInt(Val(VB_NavLabel(Auswahl_Eintrag).Katalog)))
        FormWarm.Text = VB_NavLabel(Auswahl_Eintrag).Bezeichnung
        FormWarm.ShowDialog()
        FormWarm.Dispose()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes the form without opening a detail.
    ''' </summary>
    Private Sub Button_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Abbrechen.Click
        Me.Close()
    End Sub

End Class
