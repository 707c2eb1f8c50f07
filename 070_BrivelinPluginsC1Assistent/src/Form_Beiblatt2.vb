' Declares the designer half of a Windows Forms dialog built from DotNetBar parts: a side bar with
' panel groups of numbered ButtonItems, a SuperTabControl whose tabs each hold an AdvTree, two
' category switch buttons, a panel of labels and picture boxes, and OK and Abbrechen buttons.
' Every control field is WithEvents, so handlers in any part of this partial class can attach to
' them through Handles clauses. Dispose frees the designer's component container before handing
' off to the base Form. A few private fields keep XML-related strings, a number and a count on the
' form instance, and a public constant exposes the value 500. The Imports of System.Math lets math
' functions such as Abs or Round be called without the Math prefix anywhere in this file.
Imports System.Math
Imports DevComponents.AdvTree


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form_Beiblatt2
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally guarantees that the base class still gets its Dispose call even if
        ' disposing the container raises an exception.
        Try
            ' Managed components are only released when disposing is True, meaning Dispose was
            ' called explicitly rather than from finalization; components may be Nothing, so the
            ' check must come before the call.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form releases its window handle and child controls here, so this call must
            ' run on every path, which the Finally block ensures.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The SideBar and the SideBarPanelItem and ButtonItem fields after it are DotNetBar items;
    ''' because they are WithEvents, assigning a new item to one of these fields detaches any
    ''' Handles-bound handlers from the old item and attaches them to the new one.
    ''' </summary>
    Friend WithEvents SideBar1 As DevComponents.DotNetBar.SideBar
    Friend WithEvents SideBarGruppeInnenwand As DevComponents.DotNetBar.SideBarPanelItem
    Friend WithEvents Button_7_7_1 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_7_2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_7_3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_7_4 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_7_5 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_7_6 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_7_7 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SideBarGruppeGruendung As DevComponents.DotNetBar.SideBarPanelItem
    Friend WithEvents Button_7_2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_4 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_5 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_6 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SideBarGruppeDecken As DevComponents.DotNetBar.SideBarPanelItem
    Friend WithEvents SideBarGruppeFensterTueren As DevComponents.DotNetBar.SideBarPanelItem
    Friend WithEvents Button_7_13 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_14 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_15 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_8 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_9 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_10 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_11 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_12 As DevComponents.DotNetBar.ButtonItem
    ''' <summary>
    ''' Each SuperTabItem here is declared next to a SuperTabControlPanel, but the panel numbers do
    ''' not run in the same sequence as the tabs (panel 4 sits beside TabHolzbauweise, panel 2
    ''' beside TabAussengedaemmt).
    ''' </summary>
    Friend WithEvents TabControlBauweise As DevComponents.DotNetBar.SuperTabControl
    Friend WithEvents SuperTabControlPanel1 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents TabMonolithisch As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents SuperTabControlPanel4 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents TabHolzbauweise As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents SuperTabControlPanel3 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents TabZweischalig As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents SuperTabControlPanel2 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents TabAussengedaemmt As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents Label_Kategorie As System.Windows.Forms.Label
    Friend WithEvents ImageListExplorer As System.Windows.Forms.ImageList
    Friend WithEvents StyleManager1 As DevComponents.DotNetBar.StyleManager
    Friend WithEvents Label_Kategorie_B As System.Windows.Forms.Label
    Friend WithEvents Check_Kategorie_B As DevComponents.DotNetBar.Controls.SwitchButton
    Friend WithEvents Label_Kategorie_A As System.Windows.Forms.Label
    Friend WithEvents Check_Kategorie_A As DevComponents.DotNetBar.Controls.SwitchButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Each of the five AdvTree fields has its own Node, NodeConnector and pair of ElementStyles.
    ''' The style numbers follow the node number rather than the declaration order: node n pairs
    ''' with styles 2n-1 and 2n, so Node3 goes with ElementStyle5 and ElementStyle6.
    ''' </summary>
    Friend WithEvents BauteilTreeMonolitisch As DevComponents.AdvTree.AdvTree
    Friend WithEvents Node1 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle2 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents BauteilTreeAussengedaemmt As DevComponents.AdvTree.AdvTree
    Friend WithEvents Node2 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector2 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle3 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle4 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents BauteilTreeHolzbauweise As DevComponents.AdvTree.AdvTree
    Friend WithEvents Node4 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector4 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle7 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle8 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents BauteilTreeZweischalig As DevComponents.AdvTree.AdvTree
    Friend WithEvents Node3 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector3 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle5 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle6 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents SuperTabControlPanel5 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents TabInnenwand As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents BauteilTreeInnenwand As DevComponents.AdvTree.AdvTree
    Friend WithEvents Node5 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector5 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle9 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents ElementStyle10 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' The Textfeld_ fields are Label controls, so users cannot edit their text; it can only be set
    ''' from code.
    ''' </summary>
    Friend WithEvents Textfeld_Quelle As System.Windows.Forms.Label
    Friend WithEvents Textfeld_Bemerkung As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Textfeld_Ausfuehrungsart As System.Windows.Forms.Label
    Friend WithEvents Textfeld_Referenzwert As System.Windows.Forms.Label
    Friend WithEvents Textfeld_Kategorie As System.Windows.Forms.Label
    Friend WithEvents Textfeld_Bezeichnung As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Abbrechen As System.Windows.Forms.Button
    Friend WithEvents SideBarGruppeDach As DevComponents.DotNetBar.SideBarPanelItem
    Friend WithEvents Button_7_16 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_17 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_18 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_19 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_20 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_21 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_22 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_23 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_24 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_25 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_26 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button_7_27 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SideBarGruppeGewerbe As DevComponents.DotNetBar.SideBarPanelItem
    Friend WithEvents Button_7_28 As DevComponents.DotNetBar.ButtonItem

    ''' <summary>
    ''' Because XML_Nr is stored as a Single, whole numbers above 16,777,216 (2^24) can no longer be
    ''' told apart. For example, 16,777,217 is stored as 16,777,216.
    ''' </summary>
    Private XML_Nr As Single
    ''' <summary>
    ''' XML_Typ and XML_Wert start out as Nothing until they are assigned, so any code that reads
    ''' them first must handle Nothing as well as empty text.
    ''' </summary>
    Private XML_Typ As String
    Private XML_Wert As String
    ''' <summary>
    ''' This count starts at 0 for each new instance of the form and keeps its value for as long as
    ''' the form object exists.
    ''' </summary>
    Private Anzahl_Waermebruecken As Integer
    Private VB_Verzeichnis_WB As String

    ''' <summary>
    ''' As a Const, 500 is copied into every caller at compile time, so code in other assemblies
    ''' that reads Form_Beiblatt2.VB_Anzahl_Nav must be rebuilt after the value changes. 500 is
    ''' stored exactly in a Single.
    ''' </summary>
    Public Const VB_Anzahl_Nav As Single = 500

End Class
