' Gives the Steuerelement user control its public properties for a wall build-up, and resets that
' build-up to defaults. Bezeichnung, UWert, the surface values, Typ and the Klima_ group read and
' write members of a directly. The indexed Schicht_ properties address a.Schichtaufbau by range
' and layer. Three read-only properties turn a layer's Muster into two colours and a hatch style
' through the Funktion_Hatch_ helpers. The constructor sets the painting styles and calls Clear,
' which sizes the arrays, writes the defaults, fills the selection lists and then calls
' Material_Datein_lesen.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports C1.Win.C1FlexGrid
Imports Glaserdiagramm
Imports System.Drawing.Drawing2D
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win

Partial Public Class Steuerelement
    Inherits System.Windows.Forms.UserControl

#Region " Vom Komponenten-Designer generierter Code "

#End Region

#Region "Definition der externen Adressierung"

#Region "Definition der Material-Eigenschaften"

#Region "Definition des allgemeinen Wandaufbaus"

#End Region

    ''' <summary>
    ''' The field initializer sets this when the instance is created, before the constructor body
    ''' runs, so the default is the System\Material folder below the application directory. The
    ''' setter stores any string as given.
    ''' </summary>
    Dim VB_Pfad_Material As String = My.Application.Info.DirectoryPath + "\System\Material"
    Public Property Pfad_Material() As String
        Get
            Return VB_Pfad_Material
        End Get
        Set(ByVal value As String)
            VB_Pfad_Material = value
        End Set
    End Property

    ''' <summary>
    ''' This starts with the same folder as Pfad_Material, but the two fields are independent, so
    ''' setting one leaves the other unchanged.
    ''' </summary>
    Dim VB_Pfad_Bauteil As String = My.Application.Info.DirectoryPath + "\System\Material"
    Public Property Pfad_Bauteil() As String
        Get
            Return VB_Pfad_Bauteil
        End Get
        Set(ByVal value As String)
            VB_Pfad_Bauteil = value
        End Set
    End Property

    ''' <summary>
    ''' Bezeichnung through Typ pass values straight to and from a with no checks, so negative, zero
    ''' or NaN values are stored as given.
    ''' </summary>
    Public Property Bezeichnung() As String
        Get
            Return a.Bezeichnung
        End Get
        Set(ByVal value As String)
            a.Bezeichnung = value
        End Set
    End Property
    Public Property UWert() As Single
        Get
            Return a.UWert
        End Get
        Set(ByVal value As Single)
            a.UWert = value
        End Set
    End Property
    Public Property RSEWert() As Single
        Get
            ' Assigning to the property name returns the same value as Return a.RSEWert.
            RSEWert = a.RSEWert
        End Get
        Set(ByVal value As Single)
            a.RSEWert = value
        End Set
    End Property
    Public Property RSIWert() As Single
        Get
            Return a.RSIWert
        End Get
        Set(ByVal value As Single)
            a.RSIWert = value
        End Set
    End Property
    ''' <summary>
    ''' Typ is a Single, while the item data of Auswahl_Typ are the whole numbers 0 to 13; Clear
    ''' sets it to 0.
    ''' </summary>
    Public Property Typ() As Single
        Get
            Return a.Typ
        End Get
        Set(ByVal value As Single)
            a.Typ = value
        End Set
    End Property

    ''' <summary>
    ''' Prozentwerte des Wandaufbaus
    ''' </summary>
    ''' <remarks></remarks>
    Default Public Property Prozent(ByVal Nr As Integer) As Single
        Get
            ' As the default property, ctl(Nr) means the same as ctl.Prozent(Nr). After Clear,
            ' a.Prozent has bounds 0 to 4, so Nr = 5 or a negative Nr raises
            ' IndexOutOfRangeException.
            Return a.Prozent(Nr)
        End Get
        Set(ByVal value As Single)
            a.Prozent(Nr) = value
        End Set
    End Property

#Region "Definition des Schichtaufbaus"

    ''' <summary>
    ''' Array mit Materialbezeichnungen der jeweiligen Schichten im Aufbau
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_Material(ByVal Bereich As Integer, ByVal Schicht As Integer) As String
        Get
            ' After Clear, Bereich runs from 0 to 4 and Schicht from 0 to 15. For example,
            ' Schicht_Material(2, 15) is the last layer of range 2, and Schicht_Material(2, 16)
            ' throws.
            Return a.Schichtaufbau(Bereich, Schicht).Material
        End Get
        Set(ByVal value As String)
            a.Schichtaufbau(Bereich, Schicht).Material = value
        End Set
    End Property

    ''' <summary>
    ''' Array mit Materialdichte
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_Dichte(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            ' Every Schicht_ property with the same (Bereich, Schicht) pair addresses one element
            ' of a.Schichtaufbau. A layer's Material, Dichte, Lambda, CWirk, Dicke, Muster and Mue
            ' values therefore stay together in one element.
            Return a.Schichtaufbau(Bereich, Schicht).Dichte
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).Dichte = value
        End Set
    End Property

    ''' <summary>
    ''' Array mit Lambdawert
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_Lambda(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            Return a.Schichtaufbau(Bereich, Schicht).Lambda
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).Lambda = value
        End Set
    End Property

    ''' <summary>
    ''' Array mit wirksamer Wärmespeicherkaäzität (bezogen auf 1m²)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_CWirk(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            Return a.Schichtaufbau(Bereich, Schicht).CWirk
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).CWirk = value
        End Set
    End Property

    ''' <summary>
    ''' Array mit Schichtdicke
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_Dicke(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            Return a.Schichtaufbau(Bereich, Schicht).Dicke
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).Dicke = value
        End Set
    End Property

    ''' <summary>
    ''' Array mit Muster Ja/Nein
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_Muster(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            Return a.Schichtaufbau(Bereich, Schicht).Muster
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).Muster = value
        End Set
    End Property

    ''' <summary>
    ''' Der Farbwert  wird aus dem Schichtfüllmuster ermittelt
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Schicht_FillColor(ByVal Bereich As Integer, ByVal Schicht As Integer) As System.Drawing.Color
        Get
            ' This property has no setter, so the colour can only change through Schicht_Muster.
            ' It is recomputed from Muster on every read, and nothing is cached.
            Return Funktion_Hatch_FillColor(a.Schichtaufbau(Bereich, Schicht).Muster)
        End Get
    End Property

    ''' <summary>
    ''' Der Farbwert  wird aus dem Schichtfüllmuster ermittelt
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Schicht_BackColor(ByVal Bereich As Integer, ByVal Schicht As Integer) As System.Drawing.Color
        Get
            ' This reads the same Muster as Schicht_FillColor, so the fore and back colours of a
            ' layer change together.
            Return Funktion_Hatch_BackColor(a.Schichtaufbau(Bereich, Schicht).Muster)
        End Get
    End Property

    ''' <summary>
    ''' Art der Schichtschraffur  wird aus dem Schichtfüllmuster ermittelt
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Schicht_HatchStyle(ByVal Bereich As Integer, ByVal Schicht As Integer) As System.Drawing.Drawing2D.HatchStyle
        Get
            ' All three derived values come from one Muster value, so a HatchBrush built from
            ' style, fill and back colour stays in step with Schicht_Muster.
            Return Funktion_Hatch_Style(a.Schichtaufbau(Bereich, Schicht).Muster)
        End Get
    End Property

    ''' <summary>
    ''' Minimale Dampfdiffusionswiederstandszahl 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_MueMin(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            ' MueMin and MueMax are stored separately, and nothing here requires MueMin to be at
            ' most MueMax.
            Return a.Schichtaufbau(Bereich, Schicht).MueMin
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).MueMin = value
        End Set
    End Property

    ''' <summary>
    ''' Maximale Dampfdiffusionswiederstandszahl 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Schicht_MueMax(ByVal Bereich As Integer, ByVal Schicht As Integer) As Single
        Get
            Return a.Schichtaufbau(Bereich, Schicht).MueMax
        End Get
        Set(ByVal value As Single)
            a.Schichtaufbau(Bereich, Schicht).MueMax = value
        End Set
    End Property
#End Region

#End Region

#Region "Definition für das Klima"

    Public Property Klima_Tau_Temp_Innen() As Single
        Get
            ' The Tau_ group and the Dunst_ group each hold five values: inside and outside
            ' temperature, inside and outside humidity, and a duration. After Clear the Tau_ set
            ' is 20, -10, 50, 80, 1440 and the Dunst_ set is 12, 12, 70, 70, 2160.
            Return a.Klima.Tau_Temp_Innen
        End Get
        Set(ByVal value As Single)
            a.Klima.Tau_Temp_Innen = value
        End Set
    End Property

    Public Property Klima_Tau_Temp_Aussen() As Single
        Get
            Return a.Klima.Tau_Temp_Aussen
        End Get
        Set(ByVal value As Single)
            a.Klima.Tau_Temp_Aussen = value
        End Set
    End Property

    Public Property Klima_Tau_Feucht_Innen() As Single
        Get
            Return a.Klima.Tau_Feucht_Innen
        End Get
        Set(ByVal value As Single)
            a.Klima.Tau_Feucht_Innen = value
        End Set
    End Property

    Public Property Klima_Tau_Feucht_Aussen() As Single
        Get
            Return a.Klima.Tau_Feucht_Aussen
        End Get
        Set(ByVal value As Single)
            a.Klima.Tau_Feucht_Aussen = value
        End Set
    End Property

    Public Property Klima_Tau_Dauer() As Single
        Get
            Return a.Klima.Tau_Dauer
        End Get
        Set(ByVal value As Single)
            a.Klima.Tau_Dauer = value
        End Set
    End Property

    Public Property Klima_Dunst_Temp_Innen() As Single
        Get
            Return a.Klima.Dunst_Temp_Innen
        End Get
        Set(ByVal value As Single)
            a.Klima.Dunst_Temp_Innen = value
        End Set
    End Property

    Public Property Klima_Dunst_Temp_Aussen() As Single
        Get
            Return a.Klima.Dunst_Temp_Aussen
        End Get
        Set(ByVal value As Single)
            a.Klima.Dunst_Temp_Aussen = value
        End Set
    End Property

    Public Property Klima_Dunst_Feucht_Innen() As Single
        Get
            Return a.Klima.Dunst_Feucht_Innen
        End Get
        Set(ByVal value As Single)
            a.Klima.Dunst_Feucht_Innen = value
        End Set
    End Property

    Public Property Klima_Dunst_Feucht_Aussen() As Single
        Get
            Return a.Klima.Dunst_Feucht_Aussen
        End Get
        Set(ByVal value As Single)
            a.Klima.Dunst_Feucht_Aussen = value
        End Set
    End Property

    Public Property Klima_Dunst_Dauer() As Single
        Get
            Return a.Klima.Dunst_Dauer
        End Get
        Set(ByVal value As Single)
            a.Klima.Dunst_Dauer = value
        End Set
    End Property

#End Region

#End Region
#Region "Wird von Wandaufbau benötigt - aber Datenbank noch nicht miteinbezogen"
    ''' <summary>
    ''' A bound of 20 gives 21 entries, with indices 0 to 20. These arrays are sized only here,
    ''' because Clear does not re-dimension them.
    ''' </summary>
    Dim DB_Materialgruppen(20) As String
    Dim DB_MaterialgruppenDatei(20) As String

    Dim DB_MaterialHerstellergruppen(20) As String
    Dim DB_MaterialHerstellergruppenDatei(20) As String
    Dim DB_MaterialHerstellergruppenBild(20) As String
#End Region

#Region "Definition eines Bildelementes"

#Region "Definition der Bauteilaufbau- bzw. Materialdatenbank"

    ''' <summary>
    ''' This is False on every new instance, and Clear does not reset it.
    ''' </summary>
    Dim Bauteil_geladen As Boolean = False


#Region "Variablen für das Laden der Materialdatein"
#End Region

#Region "Variablen für das Laden der Materialdatein des Herstellers"
#End Region

#End Region

#End Region

    Public Sub New()
        ' MyBase.New must come before InitializeComponent so that the UserControl base exists when
        ' the child controls are created.
        MyBase.New()
        InitializeComponent()
        ' UserPaint with AllPaintingInWmPaint makes the control draw everything in its paint
        ' handler without a separate background erase. OptimizedDoubleBuffer draws into a buffer
        ' first, and ResizeRedraw repaints the whole surface on each resize.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        ' Clear sizes the arrays of a and sets the defaults. It has to run before
        ' Alles_Aktualisieren or any property that indexes those arrays.
        Clear()
        Alles_Aktualisieren()
    End Sub

#Region "Clear"

    ''' <summary>
    ''' Each ReDim here creates a new array without Preserve, so a second call drops all layer data
    ''' and material entries. The lists are refilled and the material files are read again, so
    ''' calling Clear is a full reset.
    ''' </summary>
    Public Sub Clear()
        ' Variabel: Prozent auf Null Setzen - um neuaufbau der Datei zu ermöglichen
        ReDim a.Prozent(4)
        ' Variable: Schichtaufbau auf Null Setzen - um neuaufbau der Datei zu ermöglichen
        ReDim a.Schichtaufbau(4, 15)

#Region "Laden der Material-Datenbank (noch keine Datenbankanagindung"

        ' Texte die das Bauteil bezeichnen
        ReDim VB_BT_BEZEICHNUNG(20, 300)

#Region "Variable 1-CWirk-Dicke-Dichte-Lambda-Mue-Mue-Schraffur-Max_HG-Max_M"
        ' Bereich: 5, Schicht 15, Auswahl 20, Material 300
        ' Variable auf Null setzen, um erneuten Start zu ermöglichen
        ReDim VB_BT_DICHTE(20, 300)
        ' A size of (20, 300) gives 21 × 301 = 6321 entries in each of these arrays.
        ReDim VB_BT_CWIRK(20, 300)
        ReDim VB_BT_Lambda(20, 300)
        ReDim VB_BT_Schraffur(20, 300)
        ReDim VB_BT_MueMin(20, 300)
        ReDim VB_BT_MueMax(20, 300)

#End Region

#End Region

#Region "Laden der Material-Datenbank des Hersteller (noch keine Datenbankanagindung"

#Region "Variable 1-CWirk-Dicke-Dichte-Lambda-Mue-Mue-Schraffur-Max_HG-Max_M"
        ' Bereich: 5, Schicht 15, Auswahl 20, Material 300
        ' Variable auf Null setzen, um erneuten Start zu ermöglichen

        ' Texte die das Bauteil bezeichnen
        ReDim VB_BT_Hersteller_BEZEICHNUNG(20, 300)

        ' The manufacturer set has Dicke, Bild and Flyer arrays that the general set above lacks.
        ' All of them get the same 21 × 301 size.
        ReDim VB_BT_Hersteller_DICHTE(20, 300)
        ReDim VB_BT_Hersteller_CWIRK(20, 300)
        ReDim VB_BT_Hersteller_Lambda(20, 300)
        ReDim VB_BT_Hersteller_Schraffur(20, 300)
        ReDim VB_BT_Hersteller_MueMin(20, 300)
        ReDim VB_BT_Hersteller_MueMax(20, 300)
        ReDim VB_BT_Hersteller_Dicke(20, 300)
        ReDim VB_BT_Hersteller_Bild(20, 300)
        ReDim VB_BT_Hersteller_Flyer(20, 300)
#End Region

#End Region

        ' The defaults are written only after the arrays are re-created. They replace any values
        ' the properties held before: Typ and UWert become 0, RSIWert 0.13 and RSEWert 0.04.
        a.Typ = 0
        a.UWert = 0
        a.RSIWert = 0.13
        a.RSEWert = 0.04
        a.Klima.Tau_Temp_Innen = 20
        a.Klima.Tau_Temp_Aussen = -10
        a.Klima.Tau_Feucht_Innen = 50
        a.Klima.Tau_Feucht_Aussen = 80
        a.Klima.Tau_Dauer = 1440
        a.Klima.Dunst_Temp_Innen = 12
        a.Klima.Dunst_Temp_Aussen = 12
        a.Klima.Dunst_Feucht_Innen = 70
        a.Klima.Dunst_Feucht_Aussen = 70
        a.Klima.Dunst_Dauer = 2160
        ' Füllbox: Bauteiltyp
        Auswahl_fuellen_Typ()
        ' Füllbox: Wandschichten
        Auswahl_fuellen_Schicht_Schraffur()
        'Füllbox: Typ Luftschicht
        Auswahl_fuellen_Luftschicht_Typ()
        Auswahl_fuellen_Luftschicht_Luftstrom() 'Füllbox: Luftstrom Luftschicht
        ' This runs last, after every VB_BT array has been resized and the three lists have been
        ' filled.
        Material_Datein_lesen()
    End Sub

    ''' <summary>
    ''' Items.Clear comes first so that a repeated Clear rebuilds the 14 entries instead of adding a
    ''' second set. Item data here equal the list position; for example, "Kellerwand" is position 11
    ''' with data 11.
    ''' </summary>
    Private Sub Auswahl_fuellen_Typ()
        ' Füllbox: Bauteiltyp
        Me.Auswahl_Typ.Items.Clear()
        Me.Auswahl_Typ.Items.Add("keine Auswahl")
        ' SetItemData finds its item by position. Each call must therefore follow the Add that
        ' created that position, or the data would land on the wrong entry.
        VB6.SetItemData(Me.Auswahl_Typ, 0, 0)
        Me.Auswahl_Typ.Items.Add("Außenwand")
        VB6.SetItemData(Me.Auswahl_Typ, 1, 1)
        Me.Auswahl_Typ.Items.Add("Abseitenwand")
        VB6.SetItemData(Me.Auswahl_Typ, 2, 2)
        Me.Auswahl_Typ.Items.Add("Bodenplatte auf Erdreich")
        VB6.SetItemData(Me.Auswahl_Typ, 3, 3)
        Me.Auswahl_Typ.Items.Add("Aufgeständerte Bodenplatte")
        VB6.SetItemData(Me.Auswahl_Typ, 4, 4)
        Me.Auswahl_Typ.Items.Add("Decke nach oben gegen Außenluft")
        VB6.SetItemData(Me.Auswahl_Typ, 5, 5)
        Me.Auswahl_Typ.Items.Add("Decke nach unten gegen Außenluft")
        VB6.SetItemData(Me.Auswahl_Typ, 6, 6)
        Me.Auswahl_Typ.Items.Add("Decke unter nicht ausgebauten Dachräumen")
        VB6.SetItemData(Me.Auswahl_Typ, 7, 7)
        Me.Auswahl_Typ.Items.Add("Decke nach oben gegen niedrig/unbeheiztem Raum")
        VB6.SetItemData(Me.Auswahl_Typ, 8, 8)
        Me.Auswahl_Typ.Items.Add("Decke nach unten gegen niedrig/unbeheiztem Raum")
        VB6.SetItemData(Me.Auswahl_Typ, 9, 9)
        Me.Auswahl_Typ.Items.Add("Dach/Flachdach")
        VB6.SetItemData(Me.Auswahl_Typ, 10, 10)
        Me.Auswahl_Typ.Items.Add("Kellerwand")
        VB6.SetItemData(Me.Auswahl_Typ, 11, 11)
        Me.Auswahl_Typ.Items.Add("Kellerdecke")
        VB6.SetItemData(Me.Auswahl_Typ, 12, 12)
        Me.Auswahl_Typ.Items.Add("Trennwand zu niedrig/unbeheiztem Raum")
        VB6.SetItemData(Me.Auswahl_Typ, 13, 13)

    End Sub

    ''' <summary>
    ''' Here item data differ from position and are grouped by tens: 10–18 masonry, 20–23 concrete,
    ''' 30 insulation, 40 plaster, 50 screed, 60 wood, 70–71 sand and loam, 80 metal, 90 plastic.
    ''' For example, "Kalksandstein" is position 4 with data 12, so the selected pattern code must
    ''' be read from the item data and not from SelectedIndex.
    ''' </summary>
    Private Sub Auswahl_fuellen_Schicht_Schraffur()
        Me.Combo_Schicht_Schraffur.Items.Clear()
        Me.Combo_Schicht_Schraffur.Items.Add("keine Schraffur")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 0, 0)
        Me.Combo_Schicht_Schraffur.Items.Add("Luft")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 1, 1)
        Me.Combo_Schicht_Schraffur.Items.Add("Mauerwerk allgemein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 2, 10)
        Me.Combo_Schicht_Schraffur.Items.Add("Porenbeton")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 3, 11)
        Me.Combo_Schicht_Schraffur.Items.Add("Kalksandstein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 4, 12)
        Me.Combo_Schicht_Schraffur.Items.Add("Bims")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 5, 13)
        Me.Combo_Schicht_Schraffur.Items.Add("Blähton")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 6, 14)
        Me.Combo_Schicht_Schraffur.Items.Add("Poroton")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 7, 15)
        Me.Combo_Schicht_Schraffur.Items.Add("Verblendmauerwerk")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 8, 16)
        Me.Combo_Schicht_Schraffur.Items.Add("Gips")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 9, 17)
        Me.Combo_Schicht_Schraffur.Items.Add("Hochlochziegel")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 10, 18)
        Me.Combo_Schicht_Schraffur.Items.Add("Beton allgemein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 11, 20)
        Me.Combo_Schicht_Schraffur.Items.Add("Normalbeton")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 12, 21)
        Me.Combo_Schicht_Schraffur.Items.Add("Stahlfaserbeton")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 13, 22)
        Me.Combo_Schicht_Schraffur.Items.Add("Leichtbeton")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 14, 23)
        Me.Combo_Schicht_Schraffur.Items.Add("Dämmung allgemein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 15, 30)
        Me.Combo_Schicht_Schraffur.Items.Add("Putz allgemein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 16, 40)
        Me.Combo_Schicht_Schraffur.Items.Add("Estrich allgemein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 17, 50)
        Me.Combo_Schicht_Schraffur.Items.Add("Holz allgemein")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 18, 60)
        Me.Combo_Schicht_Schraffur.Items.Add("Sand/Kies")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 19, 70)
        Me.Combo_Schicht_Schraffur.Items.Add("Lehm")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 20, 71)
        Me.Combo_Schicht_Schraffur.Items.Add("Metall")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 21, 80)
        Me.Combo_Schicht_Schraffur.Items.Add("Kunststoff")
        VB6.SetItemData(Me.Combo_Schicht_Schraffur, 22, 90)
    End Sub

    Private Sub Auswahl_fuellen_Luftschicht_Typ()
        'Füllbox: Typ Luftschicht
        Auswahl_Luftschicht_Typ.Items.Clear()
        Auswahl_Luftschicht_Typ.Items.Add("ruhend")
        VB6.SetItemData(Auswahl_Luftschicht_Typ, 0, 0)
        Auswahl_Luftschicht_Typ.Items.Add("schwach belüftet")
        VB6.SetItemData(Auswahl_Luftschicht_Typ, 1, 1)
        ' Only this list gets a preselection, so "ruhend" with data 0 is shown after every Clear.
        ' Auswahl_Typ and Combo_Schicht_Schraffur are left with no selected item after their
        ' Items.Clear.
        Auswahl_Luftschicht_Typ.SelectedIndex = 0
    End Sub

#End Region


End Class
