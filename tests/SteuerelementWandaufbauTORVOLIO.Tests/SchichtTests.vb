Imports System.Drawing
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports Steuerelement_Wandaufbau_TORVOLIO
Imports Xunit

' Shows the wall layer control in a form: run under an X display (xvfb-run).
Public Class SchichtTests

    Private Shared Function Feld(ByVal s As Control, ByVal name As String) As Object
        Return s.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub LayerIsAddedEditedAndRemovedThroughTheButtons()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Using f As New Form With {.Size = New Size(1100, 800)}
            Dim s As New Steuerelement With {.Dock = DockStyle.Fill}
            f.Controls.Add(s)
            f.Show()
            s.Werte_sind_geladen()

            ' Insert: the material selection opens, its values go into the selected slot.
            Feld(s, "Button_1_1").PerformClick()
            Feld(s, "TextBox_Schichtauswahl_Bezeichnung").Text = "Beton"
            Feld(s, "TextBox_Schichtauswahl_Dichte").Text = "2400"
            Feld(s, "TextBox_Schichtauswahl_Lambda").Text = "2.1"
            Feld(s, "TextBox_Schichtauswahl_C").Text = "1"
            Feld(s, "TextBox_Schichtauswahl_Dicke").Text = "0.2"
            Feld(s, "TextBox_Schichtauswahl_MueMin").Text = "70"
            Feld(s, "TextBox_Schichtauswahl_MueMax").Text = "150"
            Feld(s, "TextBox_Schichtauswahl_Schraffur").Text = "20"
            Feld(s, "Button_Schicht_einfuegen").PerformClick()
            Assert.Equal("Beton", s.Schicht_Material(1, 1))
            Assert.Equal(1 / (0.13 + 0.04 + 0.2 / 2.1), s.UWert, 2)

            ' Edit: the box shows the layer of the selected row; the user changes thickness, density and lambda,
            ' OK writes what the boxes show back (the untouched ones too) and the U value follows.
            Feld(s, "Schichtentabelle_Schichtbereich_1").Row = 0
            Feld(s, "Button_1_2").PerformClick()
            Assert.Equal("Beton", Feld(s, "TextBox_Schicht_Bezeichnung").Text)
            Feld(s, "TextBox_Schicht_Dicke").Value = 0.3D
            Feld(s, "TextBox_Schicht_Dichte").Value = 2200D
            Feld(s, "TextBox_Schicht_Lambda").Value = 1.6D
            Feld(s, "Button_Schicht_OK").PerformClick()
            Assert.Equal(0.3F, s.Schicht_Dicke(1, 1))
            Assert.Equal(2200.0F, s.Schicht_Dichte(1, 1))
            Assert.Equal(1.6F, s.Schicht_Lambda(1, 1))
            Assert.Equal(1.0F, s.Schicht_CWirk(1, 1))
            Assert.Equal(70.0F, s.Schicht_MueMin(1, 1))
            Assert.Equal(150.0F, s.Schicht_MueMax(1, 1))
            Assert.Equal(1 / (0.13 + 0.04 + 0.3 / 1.6), s.UWert, 2)

            ' Remove: the slot is empty again.
            Feld(s, "Button_1_3").PerformClick()
            Assert.True(String.IsNullOrEmpty(s.Schicht_Material(1, 1)))
            Assert.Equal(0.0F, s.Schicht_Dicke(1, 1))
        End Using
    End Sub

    ' Clear resets a loaded control: its lists hold each entry once, and a layer inserted
    ' afterwards still gets its U value although no component type is selected any more.
    <Fact>
    Public Sub ClearedControlListsEachEntryOnceAndStillComputes()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Using f As New Form With {.Size = New Size(1100, 800)}
            Dim s As New Steuerelement With {.Dock = DockStyle.Fill}
            f.Controls.Add(s)
            f.Show()
            s.Werte_sind_geladen()
            s.Clear()
            Assert.Equal(14, Feld(s, "Auswahl_Typ").Items.Count)

            Feld(s, "Button_1_1").PerformClick()
            Feld(s, "TextBox_Schichtauswahl_Bezeichnung").Text = "Beton"
            Feld(s, "TextBox_Schichtauswahl_Dichte").Text = "2400"
            Feld(s, "TextBox_Schichtauswahl_Lambda").Text = "2.1"
            Feld(s, "TextBox_Schichtauswahl_C").Text = "1"
            Feld(s, "TextBox_Schichtauswahl_Dicke").Text = "0.2"
            Feld(s, "TextBox_Schichtauswahl_MueMin").Text = "70"
            Feld(s, "TextBox_Schichtauswahl_MueMax").Text = "150"
            Feld(s, "TextBox_Schichtauswahl_Schraffur").Text = "20"
            Feld(s, "Button_Schicht_einfuegen").PerformClick()
            Assert.Equal(1 / (0.13 + 0.04 + 0.2 / 2.1), s.UWert, 2)
        End Using
    End Sub

    ' A key pressed in a material tree while none of its entries is selected (here no catalogue is
    ' there, so the trees are empty) selects nothing and leaves the control running.
    <Fact>
    Public Sub AKeyInAMaterialTreeWithNoEntrySelectedSelectsNothing()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Using f As New Form With {.Size = New Size(1100, 800)}
            Dim s As New Steuerelement With {.Dock = DockStyle.Fill}
            f.Controls.Add(s)
            f.Show()
            s.Werte_sind_geladen()
            Feld(s, "Button_1_1").PerformClick()
            Dim taste As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            For Each baum As String In {"TreeView_Hersteller", "TreeView_DIN"}
                Dim t As TreeView = Feld(s, baum)
                Assert.Null(t.SelectedNode)
                taste.Invoke(t, New Object() {New KeyEventArgs(Keys.Down)})
            Next
            Assert.Equal("", Feld(s, "TextBox_Schichtauswahl_Bezeichnung").Text)
        End Using
    End Sub

    ' Area 2 unused (no share, no layers) and area 3 as thick as area 1 with a share of 20 %: the U
    ' value is worked out over areas 1 and 3, as the U value class gives it for them.
    <Fact>
    Public Sub AnAreaAsThickAsAreaOneBeyondAnUnusedAreaGetsItsUValue()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Using f As New Form With {.Size = New Size(1100, 800)}
            Dim s As New Steuerelement With {.Dock = DockStyle.Fill}
            f.Controls.Add(s)
            f.Show()
            s.Schicht_Material(1, 1) = "Beton" : s.Schicht_Dicke(1, 1) = 0.2 : s.Schicht_Lambda(1, 1) = 2.1
            s.Schicht_Material(3, 1) = "Mineralwolle" : s.Schicht_Dicke(3, 1) = 0.2 : s.Schicht_Lambda(3, 1) = 0.04
            s.Prozent(3) = 20
            s.Werte_sind_geladen()

            Dim rw As New DLL_6946.Class_UWert
            rw.VB_Class_RSI = 0.13 : rw.VB_Class_RSE = 0.04
            rw.VB_Class_Anteil(3) = 20
            rw.VB_Class_BT_Dicke(1, 1) = 0.2 : rw.VB_Class_BT_Lambda(1, 1) = 2.1
            rw.VB_Class_BT_Dicke(3, 1) = 0.2 : rw.VB_Class_BT_Lambda(3, 1) = 0.04
            rw.UWert_Berechnen()
            Assert.True(rw.VB_UWert > 0 AndAlso rw.VB_UWert < 1 / (0.13 + 0.04 + 0.2 / 2.1))
            Assert.Equal(rw.VB_UWert, s.UWert, 2)
        End Using
    End Sub

End Class
