' Holds a wall or roof build-up of up to 15 layers plus climate settings for a Tau period and a
' Dunst period, and shows the results on four tabs: three picture boxes and a list view. Callers
' set the inputs through the public properties and enter layers with Add, which writes into the
' arrays of Bauteil by slot number. Aktualisieren runs the three chart refresh routines and then
' Picture, which saves the current images as JPEG files under DatenPfad. A resize of the control
' also triggers Aktualisieren. The constructor must size the layer arrays before Clear runs,
' because Clear goes through Add.
Imports System.Math
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class GlaserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose call, not from the finalizer path,
        ' and only if the designer created the container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GlaserControl))
        Me.Grafik_Temp = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Menu_Zwischenablage1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Grafik_Tau = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Menu_Zwischenablage2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Grafik_Dunst = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Menu_Zwischenablage3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ListView = New System.Windows.Forms.ListView()
        CType(Me.Grafik_Temp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.Grafik_Tau, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip2.SuspendLayout()
        CType(Me.Grafik_Dunst, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Grafik_Temp
        '
        Me.Grafik_Temp.BackColor = System.Drawing.Color.White
        Me.Grafik_Temp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grafik_Temp.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.Grafik_Temp, "Grafik_Temp")
        Me.Grafik_Temp.Name = "Grafik_Temp"
        Me.Grafik_Temp.TabStop = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Zwischenablage1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'Menu_Zwischenablage1
        '
        Me.Menu_Zwischenablage1.Name = "Menu_Zwischenablage1"
        resources.ApplyResources(Me.Menu_Zwischenablage1, "Menu_Zwischenablage1")
        '
        'Grafik_Tau
        '
        Me.Grafik_Tau.BackColor = System.Drawing.Color.White
        Me.Grafik_Tau.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grafik_Tau.ContextMenuStrip = Me.ContextMenuStrip2
        resources.ApplyResources(Me.Grafik_Tau, "Grafik_Tau")
        Me.Grafik_Tau.Name = "Grafik_Tau"
        Me.Grafik_Tau.TabStop = False
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Zwischenablage2})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'Menu_Zwischenablage2
        '
        Me.Menu_Zwischenablage2.Name = "Menu_Zwischenablage2"
        resources.ApplyResources(Me.Menu_Zwischenablage2, "Menu_Zwischenablage2")
        '
        'Grafik_Dunst
        '
        Me.Grafik_Dunst.BackColor = System.Drawing.Color.White
        Me.Grafik_Dunst.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Grafik_Dunst.ContextMenuStrip = Me.ContextMenuStrip3
        resources.ApplyResources(Me.Grafik_Dunst, "Grafik_Dunst")
        Me.Grafik_Dunst.Name = "Grafik_Dunst"
        Me.Grafik_Dunst.TabStop = False
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Zwischenablage3})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        '
        'Menu_Zwischenablage3
        '
        Me.Menu_Zwischenablage3.Name = "Menu_Zwischenablage3"
        resources.ApplyResources(Me.Menu_Zwischenablage3, "Menu_Zwischenablage3")
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Grafik_Temp)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Grafik_Tau)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Grafik_Dunst)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.ListView)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'ListView
        '
        Me.ListView.AllowDrop = True
        resources.ApplyResources(Me.ListView, "ListView")
        Me.ListView.FullRowSelect = True
        Me.ListView.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {CType(resources.GetObject("ListView.Groups"), System.Windows.Forms.ListViewGroup), CType(resources.GetObject("ListView.Groups1"), System.Windows.Forms.ListViewGroup)})
        Me.ListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView.MultiSelect = False
        Me.ListView.Name = "ListView"
        Me.ListView.ShowGroups = False
        Me.ListView.UseCompatibleStateImageBehavior = False
        Me.ListView.View = System.Windows.Forms.View.Details
        '
        'GlaserControl
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "GlaserControl"
        CType(Me.Grafik_Temp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.Grafik_Tau, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip2.ResumeLayout(False)
        CType(Me.Grafik_Dunst, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' The three picture boxes sit on TabPage1 to TabPage3, and their Image is what both Picture
    ''' overloads write to disk.
    ''' </summary>
    Friend WithEvents Grafik_Temp As System.Windows.Forms.PictureBox
    Friend WithEvents Grafik_Tau As System.Windows.Forms.PictureBox
    Friend WithEvents Grafik_Dunst As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Each context menu holds a single item and is attached to exactly one picture box.
    ''' </summary>
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Menu_Zwischenablage1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Menu_Zwischenablage2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Menu_Zwischenablage3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Sits on TabPage4 in Details view with full-row, single selection; its two resource groups
    ''' are loaded but hidden because ShowGroups is False.
    ''' </summary>
    Friend WithEvents ListView As System.Windows.Forms.ListView

#Region "Variablen"
    ' Null is the zero the drawing code compares thicknesses with and starts its coordinates from.
    Private Const Null As Single = 0

    ''' <summary>
    ''' Layer arrays are sized 0 to 15 in the constructor, and Add fills only slots 1 to 15.
    ''' </summary>
    Private Bauteil As VarBauteil

    ''' <summary>
    ''' Evaluation arrays are sized 0 to 17, two slots more than the layer arrays.
    ''' </summary>
    Private Bauteilauswertung As VarAuswertung

    ''' <summary>
    ''' View settings are kept as Single values, and the constructor sets each of them to 1.
    ''' </summary>
    Private VB_Sprache As Single
    Private VB_Skalentyp As Single
    Private VB_Legende As Single
    Private VB_Schrift_Temp As Single
    Private VB_Grafik_Qualitaet As Single

    Private Dampf_Fehler(15) As Single
    Private Berechnung_Druck_Pi As Single
    Private Berechnung_Druck_Pe As Single
    Private Berechnung_Druck_Psw(15) As Single

    Private Ergebnis As VarErgebnis

#End Region

#Region "Grundeinstellungen"

    Public Property Bauvorhaben() As String
        Get
            Return Bauteil.Bauvorhaben
        End Get
        Set(ByVal value As String)
            Bauteil.Bauvorhaben = value
        End Set
    End Property

    Public Property Buerozeile() As String
        Get
            Return Bauteil.Buerozeile
        End Get
        Set(ByVal value As String)
            Bauteil.Buerozeile = value
        End Set
    End Property

    Public Property Sprache() As Single
        Get
            Return VB_Sprache
        End Get
        Set(ByVal value As Single)
            VB_Sprache = value
        End Set
    End Property

    Public Property DatenPfad() As String
        Get
            Return Bauteil.DatenPfad
        End Get
        Set(ByVal value As String)
            Bauteil.DatenPfad = value
        End Set
    End Property

    ''' <summary>
    ''' Shares VB_Schrift_Temp with Beschriftung, so setting either property changes what the other
    ''' returns.
    ''' </summary>
    Public Property Beschriftung_Werte() As Single
        Get
            Return VB_Schrift_Temp
        End Get
        Set(ByVal value As Single)
            VB_Schrift_Temp = value
        End Set
    End Property

    Public Property Skalentyp() As Single
        Get
            Return VB_Skalentyp
        End Get
        Set(ByVal value As Single)
            VB_Skalentyp = value
        End Set
    End Property

    Public Property Legende() As Single
        Get
            Return VB_Legende
        End Get
        Set(ByVal value As Single)
            VB_Legende = value
        End Set
    End Property

#End Region

#Region "Temperaturperiode"
#Region "Grundeinstellungen"

    ''' <summary>
    ''' Same backing field as Beschriftung_Werte.
    ''' </summary>
    Public Property Beschriftung() As Single
        Get
            Return VB_Schrift_Temp
        End Get
        Set(ByVal value As Single)
            VB_Schrift_Temp = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0.04 from the constructor; RSE defaults to 0.13.
    ''' </summary>
    Public Property RSI() As Single
        Get
            Return Bauteil.RSI
        End Get
        Set(ByVal value As Single)
            Bauteil.RSI = value
        End Set
    End Property

    Public Property RSE() As Single
        Get
            Return Bauteil.RSE
        End Get
        Set(ByVal value As Single)
            Bauteil.RSE = value
        End Set
    End Property

    Public Property Tau_Temp_Innen() As Single
        Get
            Return Bauteil.Tau_Temp_Innen
        End Get
        Set(ByVal value As Single)
            Bauteil.Tau_Temp_Innen = value
        End Set
    End Property

    Public Property Tau_Temp_Aussen() As Single
        Get
            Return Bauteil.Tau_Temp_Aussen
        End Get
        Set(ByVal value As Single)
            Bauteil.Tau_Temp_Aussen = value
        End Set
    End Property

    Public Property Tau_Feucht_Innen() As Single
        Get
            Return Bauteil.Tau_Feucht_Innen
        End Get
        Set(ByVal value As Single)
            Bauteil.Tau_Feucht_Innen = value
        End Set
    End Property

    Public Property Tau_Feucht_Aussen() As Single
        Get
            Return Bauteil.Tau_Feucht_Aussen
        End Get
        Set(ByVal value As Single)
            Bauteil.Tau_Feucht_Aussen = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 24 * 60 = 1440.
    ''' </summary>
    Public Property Tau_Dauer() As Single
        Get
            Return Bauteil.Tau_Dauer
        End Get
        Set(ByVal value As Single)
            Bauteil.Tau_Dauer = value
        End Set
    End Property

#End Region

#End Region

#Region "Verdunstungsperiode"

    Public Property Dunst_Temp_Innen() As Single
        Get
            Return Bauteil.Dunst_Temp_Innen
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Temp_Innen = value
        End Set
    End Property

    Public Property Dunst_Temp_Aussen() As Single
        Get
            Return Bauteil.Dunst_Temp_Aussen
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Temp_Aussen = value
        End Set
    End Property

    Public Property Dunst_Feucht_Innen() As Single
        Get
            Return Bauteil.Dunst_Feucht_Innen
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Feucht_Innen = value
        End Set
    End Property

    Public Property Dunst_Feucht_Aussen() As Single
        Get
            Return Bauteil.Dunst_Feucht_Aussen
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Feucht_Aussen = value
        End Set
    End Property

    Public Property Dunst_Temp_Dach() As Single
        Get
            Return Bauteil.Dunst_Temp_Dach
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Temp_Dach = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0, with Dunst_Temp_Dach at 20.
    ''' </summary>
    Public Property Dunst_Temp_Dach_Ja() As Single
        Get
            Return Bauteil.Dunst_Temp_Dach_Ja
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Temp_Dach_Ja = value
        End Set
    End Property

    Public Property Dunst_Dauer() As Single
        Get
            Return Bauteil.Dunst_Dauer
        End Get
        Set(ByVal value As Single)
            Bauteil.Dunst_Dauer = value
        End Set
    End Property

#End Region

#Region "Grafik"

    Public Property Grafik_Qualitaet() As Single
        Get
            Return VB_Grafik_Qualitaet
        End Get
        Set(ByVal value As Single)
            VB_Grafik_Qualitaet = value
        End Set
    End Property

#End Region

#Region "Typ"

    ''' <summary>
    ''' Typ, Prozent and Schichtbereich get no value in the constructor, so they keep whatever
    ''' Bauteil starts with until a caller sets them.
    ''' </summary>
    Public Property Typ() As String
        Get
            Return Bauteil.Typ
        End Get
        Set(ByVal value As String)
            Bauteil.Typ = value
        End Set
    End Property

    Public Property Prozent() As Single
        Get
            Return Bauteil.Prozent
        End Get
        Set(ByVal value As Single)
            Bauteil.Prozent = value
        End Set
    End Property

    Public Property Schichtbereich() As String
        Get
            Return Bauteil.Schichtbereich
        End Get
        Set(ByVal value As String)
            Bauteil.Schichtbereich = value
        End Set
    End Property


#End Region

#Region "Initialisierung1"

    ''' <summary>
    ''' Order matters here: the designer controls come first, then the arrays are sized, then Clear
    ''' writes into them, and only then are the default climate and view values set.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Doppelbuffering
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        ' Bauteil
        ReDim Bauteil.Bezeichnung(15)
        ReDim Bauteil.Dichte(15)
        ReDim Bauteil.Dicke(15)
        ReDim Bauteil.Lambda(15)
        ReDim Bauteil.Mue_Min(15)
        ReDim Bauteil.Mue_Max(15)
        ReDim Bauteil.Schraffur(15)

        ' Bauteilauswertung
        ReDim Bauteilauswertung.Temperatur(17)
        ReDim Bauteilauswertung.Lambda(17)
        ReDim Bauteilauswertung.Temp(17)
        ReDim Bauteilauswertung.Dampf(17)

        ReDim Bauteilauswertung.Dampf_Dunst(17)
        ReDim Bauteilauswertung.Temp_Dunst(17)
        ReDim Bauteilauswertung.Lambda_Dunst(17)

        ' This must follow the ReDim lines; otherwise the first Add would index an array that was
        ' never allocated.
        Clear()

        ' Grundeinstellungen
        Bauteil.DatenPfad = My.Application.Info.DirectoryPath
        Bauteil.Bauvorhaben = ""
        Bauteil.Buerozeile = ""

        Bauteil.RSI = 0.04
        Bauteil.RSE = 0.13

        Bauteil.Tau_Temp_Innen = 20
        Bauteil.Tau_Temp_Aussen = -10
        Bauteil.Tau_Feucht_Innen = 50
        Bauteil.Tau_Feucht_Aussen = 80
        Bauteil.Tau_Dauer = 24 * 60

        Bauteil.Dunst_Temp_Innen = 12
        Bauteil.Dunst_Temp_Aussen = 12
        Bauteil.Dunst_Feucht_Innen = 70
        Bauteil.Dunst_Feucht_Aussen = 70
        ' The Dunst period defaults to 2160, against 1440 for the Tau period.
        Bauteil.Dunst_Dauer = 2160
        Bauteil.Dunst_Temp_Dach_Ja = 0
        Bauteil.Dunst_Temp_Dach = 20

        'Ansichtseinstellungen
        VB_Sprache = 1
        VB_Skalentyp = 1
        VB_Legende = 1
        VB_Schrift_Temp = 1
        VB_Grafik_Qualitaet = 1

    End Sub


#Region "Add"

    ''' <summary>
    ''' Resets slots 1 to 15 to an empty name and zeros, so Dicke becomes 0 * 10000 = 0. Slot 0 and
    ''' the evaluation arrays are left untouched.
    ''' </summary>
    Public Sub Clear()
        Add(1, "", 0, 0, 0, 0, 0, 0)
        Add(2, "", 0, 0, 0, 0, 0, 0)
        Add(3, "", 0, 0, 0, 0, 0, 0)
        Add(4, "", 0, 0, 0, 0, 0, 0)
        Add(5, "", 0, 0, 0, 0, 0, 0)
        Add(6, "", 0, 0, 0, 0, 0, 0)
        Add(7, "", 0, 0, 0, 0, 0, 0)
        Add(8, "", 0, 0, 0, 0, 0, 0)
        Add(9, "", 0, 0, 0, 0, 0, 0)
        Add(10, "", 0, 0, 0, 0, 0, 0)
        Add(11, "", 0, 0, 0, 0, 0, 0)
        Add(12, "", 0, 0, 0, 0, 0, 0)
        Add(13, "", 0, 0, 0, 0, 0, 0)
        Add(14, "", 0, 0, 0, 0, 0, 0)
        Add(15, "", 0, 0, 0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Any exception inside the Try is swallowed, including a missing image or a missing temp
    ''' folder. Because the three saves run in sequence, a failure on the first image also skips the
    ''' other two, and the caller is never told.
    ''' </summary>
    Public Sub Picture()

        Try
            'Temperaturgrafik
            Grafik_Temp.Image.Save(IO.Path.Combine(Bauteil.DatenPfad, "temp", "Temperatur.jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

            'Tauperiodengrafik
            Grafik_Tau.Image.Save(IO.Path.Combine(Bauteil.DatenPfad, "temp", "Tauperiode.jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

            'Verdunstungsperiodengrafik
            Grafik_Dunst.Image.Save(IO.Path.Combine(Bauteil.DatenPfad, "temp", "Verdunstungsperiode.jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same as Picture but adds a suffix to each name: Zusatz 2 gives "Temperatur_2.jpg". CStr
    ''' formats the Single in the current culture, so 2.5 becomes "2,5" under a German culture.
    ''' </summary>
    Public Sub Picture(ByVal Zusatz As Single)

        Try
            'Temperaturgrafik
            Grafik_Temp.Image.Save(IO.Path.Combine(Bauteil.DatenPfad, "temp", "Temperatur_" & CStr(Zusatz) & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

            'Tauperiodengrafik
            Grafik_Tau.Image.Save(IO.Path.Combine(Bauteil.DatenPfad, "temp", "Tauperiode_" & CStr(Zusatz) & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

            'Verdunstungsperiodengrafik
            Grafik_Dunst.Image.Save(IO.Path.Combine(Bauteil.DatenPfad, "temp", "Verdunstungsperiode_" & CStr(Zusatz) & ".jpg"), System.Drawing.Imaging.ImageFormat.Jpeg)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Stores one layer in slot Nr. Nr is a Single tested against 0 and 15 before CInt rounds it,
    ''' and CInt rounds halves to even, so 0.3 and 0.5 pass the test but land in slot 0, while 1.5
    ''' lands in slot 2. Any Nr outside that range only shows a message box and stores nothing.
    ''' </summary>
    Public Sub Add(ByVal Nr As Single, ByVal Bezeichnung As String, ByVal Dichte As Single, ByVal Dicke As Single, ByVal Lambda As Single, ByVal Mue_Min As Single, ByVal Mue_Max As Single, ByVal Schraffur As Single)
        If Nr <= 15 And Nr > 0 Then
            Bauteil.Bezeichnung(CInt(Nr)) = Bezeichnung
            Bauteil.Dichte(CInt(Nr)) = Dichte
            ' Dicke is stored scaled by 10000, so an input of 0.2 is kept as 2000.
            Bauteil.Dicke(CInt(Nr)) = Dicke * 10000
            Bauteil.Lambda(CInt(Nr)) = Lambda
            Bauteil.Mue_Min(CInt(Nr)) = Mue_Min
            Bauteil.Mue_Max(CInt(Nr)) = Mue_Max
            Bauteil.Schraffur(CInt(Nr)) = Schraffur
        Else
            MsgBox(My.Resources.Meldung_max_Anzahl)
        End If
    End Sub
#End Region

#End Region

#Region "Aktualisieren"
    ''' <summary>
    ''' The three refresh calls come before Picture so the saved JPEG files show the current state.
    ''' Each call therefore rewrites the three files on disk.
    ''' </summary>
    Public Sub Aktualisieren()
        Grafik_Temp_Aktualisieren()
        Grafik_Tauperiode_Aktualisieren()
        Grafik_Verdunstungsperiode_Aktualisieren()
        Picture()
    End Sub
    ''' <summary>
    ''' Each call redraws all three charts and rewrites the image files, not only those of the
    ''' selected tab.
    ''' </summary>
    Private Sub TabControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Aktualisieren()
    End Sub

    ''' <summary>
    ''' Every resize step reruns all three refreshes plus the three file saves. Continuous resizing
    ''' therefore writes the JPEG files repeatedly.
    ''' </summary>
    Private Sub GlaserControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Aktualisieren()
    End Sub
#End Region

End Class
