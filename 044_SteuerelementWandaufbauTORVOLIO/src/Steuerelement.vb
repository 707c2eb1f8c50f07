' Declares the designer-generated child controls and data fields of a Windows Forms user control
' for building up a layered wall component, and releases its component container on disposal. Most
' controls come in four numbered sets, one per layer area: a panel, numbered buttons, a percentage
' input, a share label and two FlexGrid tables. Around them sit U-value and type inputs, a
' material database group with DIN and manufacturer tree views, insert panels for material and air
' layers, a layer edit box, a Glaser diagram control, context menus and a load/save menu. Material
' properties are held in two-dimensional arrays, one set for DIN materials and one for
' manufacturer materials. Because every control field is declared WithEvents, any method of the
' class can attach to its events with a Handles clause.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base class still releases its window handle and child
        ' controls even if disposing the container throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone; components can also be Nothing if nothing was ever added to the
            ' container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs on both the disposing and the finalizer path, and it must come last so the base
            ' class is torn down after the owned components.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new instance to any of these WithEvents fields detaches Handles-bound event
    ''' handlers from the old object and attaches them to the new one, so replacing a control in
    ''' code keeps its handlers.
    ''' </summary>
    Friend WithEvents TabSchichtbereiche As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage2 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    ''' <summary>
    ''' The fields ending in 1, 2, 3 and 4 form four parallel sets, one per layer area, so a change
    ''' to one area's controls usually has to be repeated for the other three.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button_Schichtbereich_1 As System.Windows.Forms.Button
    Friend WithEvents Button_1_1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button_1_2 As System.Windows.Forms.Button
    Friend WithEvents Label_Anteil_1 As System.Windows.Forms.Label
    Friend WithEvents Button_1_3 As System.Windows.Forms.Button
    ''' <summary>
    ''' Unlike areas 2 to 4, area 1's percentage input is a TextBox, so its content arrives as text
    ''' and must be parsed, while the others expose a Decimal Value.
    ''' </summary>
    Friend WithEvents TextBox_Prozent_1 As System.Windows.Forms.TextBox
    Friend WithEvents Button_1_7 As System.Windows.Forms.Button
    Friend WithEvents Button_1_8 As System.Windows.Forms.Button
    Friend WithEvents UltraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button_Schichtbereich_2 As System.Windows.Forms.Button
    ''' <summary>
    ''' A NumericUpDown throws ArgumentOutOfRangeException if Value is set outside its Minimum and
    ''' Maximum, so values written into these inputs from code have to lie in range first.
    ''' </summary>
    Friend WithEvents TextBox_Prozent_2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_2_1 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label_Anteil_2 As System.Windows.Forms.Label
    Friend WithEvents Button_2_2 As System.Windows.Forms.Button
    Friend WithEvents Button_2_8 As System.Windows.Forms.Button
    Friend WithEvents Button_2_3 As System.Windows.Forms.Button
    Friend WithEvents Button_2_7 As System.Windows.Forms.Button
    Friend WithEvents UltraTabPageControl5 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button_Schichtbereich_3 As System.Windows.Forms.Button
    Friend WithEvents TextBox_Prozent_3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label_Anteil_3 As System.Windows.Forms.Label
    Friend WithEvents Button_3_1 As System.Windows.Forms.Button
    Friend WithEvents Button_3_2 As System.Windows.Forms.Button
    Friend WithEvents Button_3_8 As System.Windows.Forms.Button
    Friend WithEvents Button_3_3 As System.Windows.Forms.Button
    Friend WithEvents Button_3_7 As System.Windows.Forms.Button
    Friend WithEvents UltraTabPageControl6 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Button_Schichtbereich_4 As System.Windows.Forms.Button
    Friend WithEvents TextBox_Prozent_4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label_Anteil_4 As System.Windows.Forms.Label
    Friend WithEvents Button_4_1 As System.Windows.Forms.Button
    Friend WithEvents Button_4_2 As System.Windows.Forms.Button
    Friend WithEvents Button_4_8 As System.Windows.Forms.Button
    Friend WithEvents Button_4_3 As System.Windows.Forms.Button
    Friend WithEvents Button_4_7 As System.Windows.Forms.Button
    Friend WithEvents UltraTabPageControl7 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    ''' <summary>
    ''' These inputs return Decimal values, which need converting wherever they are combined with
    ''' the Single fields below.
    ''' </summary>
    Friend WithEvents Text_RSE As System.Windows.Forms.NumericUpDown
    Friend WithEvents Text_RSI As System.Windows.Forms.NumericUpDown
    Friend WithEvents Text_UWert As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Auswahl_Typ As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label_UWert As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label_Typ As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents UltraTabPageControl8 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents Frame_Materialdatenbank As Infragistics.Win.Misc.UltraGroupBox
    ''' <summary>
    ''' The air layer insert panel asks only for name, thickness, type and heat flow direction,
    ''' while the material panel also takes lambda, density, heat capacity, the two diffusion values
    ''' and hatching.
    ''' </summary>
    Friend WithEvents Panel_Schichtauswahl_Luftschicht As System.Windows.Forms.Panel
    Friend WithEvents Button_Luftschicht_einfuegen_Abbrechen As System.Windows.Forms.Button
    Friend WithEvents Auswahl_Luftschicht_Luftstrom As System.Windows.Forms.ComboBox
    Friend WithEvents Auswahl_Luftschicht_Typ As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Luftschichtauswahl_Waermestrom As System.Windows.Forms.Label
    Friend WithEvents Label_Luftschichtauswahl_Typ As System.Windows.Forms.Label
    ''' <summary>
    ''' Insert panel fields are plain TextBoxes, so their values are text that must be parsed,
    ''' unlike the NumericUpDown fields of the layer edit box.
    ''' </summary>
    Friend WithEvents TextBox_Luftschichtauswahl_Dicke As System.Windows.Forms.TextBox
    Friend WithEvents Label_Luftschichtauswahl_Dicke As System.Windows.Forms.Label
    Friend WithEvents TextBox_Luftschichtauswahl_Bezeichnung As System.Windows.Forms.TextBox
    Friend WithEvents Label_Luftschichtauswahl_Bezeichnung As System.Windows.Forms.Label
    Friend WithEvents Button_Luftschicht_einfuegen As System.Windows.Forms.Button
    Friend WithEvents Panel_Schichtauswahl_Material As System.Windows.Forms.Panel
    Friend WithEvents Button_Schicht_einfuegen_Abbrechen As System.Windows.Forms.Button
    Friend WithEvents TextBox_Schichtauswahl_Schraffur As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Schichtauswahl_MueMax As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Schichtauswahl_MueMin As System.Windows.Forms.TextBox
    Friend WithEvents Label_Schichtauswahl_Diffussionswiderstand As System.Windows.Forms.Label
    Friend WithEvents Label_Schichtauswahl_C As System.Windows.Forms.Label
    Friend WithEvents TextBox_Schichtauswahl_C As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Schichtauswahl_Dicke As System.Windows.Forms.TextBox
    Friend WithEvents Label_Schichtauswahl_Dicke As System.Windows.Forms.Label
    Friend WithEvents TextBox_Schichtauswahl_Bezeichnung As System.Windows.Forms.TextBox
    Friend WithEvents Label_Schichtauswahl_Bezeichnung As System.Windows.Forms.Label
    Friend WithEvents Label_Schichtauswahl_Dichte As System.Windows.Forms.Label
    Friend WithEvents TextBox_Schichtauswahl_Dichte As System.Windows.Forms.TextBox
    Friend WithEvents Label_Schichtauswahl_Lambda As System.Windows.Forms.Label
    Friend WithEvents TextBox_Schichtauswahl_Lambda As System.Windows.Forms.TextBox
    Friend WithEvents Button_Schicht_einfuegen As System.Windows.Forms.Button
    ''' <summary>
    ''' Holds two tabs, one with the DIN tree view and one with the manufacturer tree view.
    ''' </summary>
    Friend WithEvents TabMaterialdatenbank As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents TreeView_DIN As System.Windows.Forms.TreeView
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents TreeView_Hersteller As System.Windows.Forms.TreeView
    Friend WithEvents GlaserControl1 As Glaserdiagramm.GlaserControl
    ''' <summary>
    ''' Edits an existing layer with NumericUpDown inputs for thickness, lambda, density, heat
    ''' capacity and both diffusion values, and a combo box for hatching, confirmed or cancelled by
    ''' its two buttons.
    ''' </summary>
    Friend WithEvents Box_Schicht_editieren As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents TextBox_Schicht_MueMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox_Schicht_MueMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox_Schicht_Dicke As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox_Schicht_C As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox_Schicht_Lambda As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox_Schicht_Dichte As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_Schicht_Abbrechen As System.Windows.Forms.Button
    Friend WithEvents TextBox_Schicht_Bezeichnung As System.Windows.Forms.TextBox
    Friend WithEvents Label_Schicht_Dicke As System.Windows.Forms.Label
    Friend WithEvents Label_Schicht_Schraffur As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label_Schicht_Bezeichnung As System.Windows.Forms.Label
    Friend WithEvents Combo_Schicht_Schraffur As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label_Schicht_Dichte As System.Windows.Forms.Label
    Friend WithEvents Label_Schicht_C As System.Windows.Forms.Label
    Friend WithEvents Button_Schicht_OK As System.Windows.Forms.Button
    Friend WithEvents Label_Schicht_Diffussionswiderstand As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label_Schicht_Lambda As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch these controls
    ''' directly without Invoke.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' There are 24 thickness items, 00 to 23; the order in which they are declared here has no
    ''' effect on their order in the menu.
    ''' </summary>
    Friend WithEvents Menu_Dicke_00 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_01 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_02 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_03 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_04 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_05 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_06 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_07 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_08 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_09 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_14 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_15 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_16 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Dicke_17 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Four copy items, one for each numbered layer area.
    ''' </summary>
    Friend WithEvents Kopie_Schicht_1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Kopie_Schicht_2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Kopie_Schicht_3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Kopie_Schicht_4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Each area has a layer table and a base table, eight grids in all, using the classic FlexGrid
    ''' API.
    ''' </summary>
    Friend WithEvents Schichtentabelle_Schichtbereich_1 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Grundtabelle_Schichtbereich_1 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Schichtentabelle_Schichtbereich_2 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Grundtabelle_Schichtbereich_2 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Schichtentabelle_Schichtbereich_3 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Grundtabelle_Schichtbereich_3 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Schichtentabelle_Schichtbereich_4 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents Grundtabelle_Schichtbereich_4 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents BauteilaufbauToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Bauteil_Laden As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Bauteil_Speichern As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' The overall U-value is shown by a menu item, so it is read and written through that item's
    ''' Text string.
    ''' </summary>
    Friend WithEvents Text_UWert_Gesamt As System.Windows.Forms.ToolStripMenuItem

    Private a As VarSE


#Region "Variablen Material"


    'Datenfeld für Material
    ''' <summary>
    ''' Counts are kept as Single; using one as an array bound or loop limit converts it to an
    ''' integer, and Single holds whole numbers exactly only up to 16,777,216.
    ''' </summary>
    Private DB_MaterialgruppenAnzahl As Single

    ''' <summary>
    ''' Counts the manufacturer groups as the line above counts the material groups, with the same
    ''' Single caveat.
    ''' </summary>
    Private DB_MaterialHerstellergruppenAnzahl As Single

    'Felder für Bauteilaufbau
    Private VB_BT_BEZEICHNUNG(,) As String
    ''' <summary>
    ''' These arrays are declared without bounds, so each stays Nothing until it is ReDim'd;
    ''' indexing one earlier throws NullReferenceException.
    ''' </summary>
    Private VB_BT_DICHTE(,) As Single
    Private VB_BT_CWIRK(,) As Single

    Private VB_BT_Lambda(,) As Single
    ''' <summary>
    ''' The hatching is stored as a number, although the edit box offers it through a combo box and
    ''' the insert panel through a TextBox.
    ''' </summary>
    Private VB_BT_Schraffur(,) As Single
    Private VB_BT_MueMin(,) As Single
    Private VB_BT_MueMax(,) As Single

    ''' <summary>
    ''' Manufacturer materials get their own array set, named like the DIN set with Hersteller
    ''' added.
    ''' </summary>
    Private VB_BT_Hersteller_BEZEICHNUNG(,) As String
    Private VB_BT_Hersteller_DICHTE(,) As Single
    Private VB_BT_Hersteller_CWIRK(,) As Single

    Private VB_BT_Hersteller_Lambda(,) As Single
    Private VB_BT_Hersteller_Schraffur(,) As Single
    Private VB_BT_Hersteller_MueMin(,) As Single
    Private VB_BT_Hersteller_MueMax(,) As Single

    ''' <summary>
    ''' Only the manufacturer set has thickness, picture and flyer arrays; the DIN set has no
    ''' counterpart for them.
    ''' </summary>
    Private VB_BT_Hersteller_Dicke(,) As Single
    Private VB_BT_Hersteller_Bild(,) As Single
    Private VB_BT_Hersteller_Flyer(,) As String

    ''' <summary>
    ''' Kept as a Single like the counts; code comparing it with the area numbers 1 to 4 relies on
    ''' it holding a whole number.
    ''' </summary>
    Private Aktueller_Schichtbereich As Single

#End Region

End Class
