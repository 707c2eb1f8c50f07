' Builds the template picker for the thermal-bridge form. The constructor first fills the form's
' fields: empty control slot arrays, fixed material entry names, eleven boundary presets and
' fixed-size geometry buffers. It then calls InitializeComponent to create the designer controls,
' sets localized captions, and fills the Auswahl_Vorlage list with the templates for the group
' chosen by Typ. Each list row gets an integer code through SetItemData, stored at the same index
' as the row just added. Other code can then read the template from the selected row's code
' instead of from its display text, which comes from resources and can change.
Imports vb = Microsoft.VisualBasic
Imports System
Imports System.Math

Imports Microsoft.VisualBasic.Compatibility.VB6

Imports Torvolio.CyGUI
Imports Torvolio.CyCore
Imports Torvolio.CyMath


Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree

Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Typ picks one group of templates. The Case values handled are 0 to 14, 101 to 109, 1016 and
    ''' 1019. There is no Case Else, so any other Typ leaves the template list empty. All field
    ''' setup happens before InitializeComponent, and none of it touches controls, so its order
    ''' among itself does not matter.
    ''' </summary>
    Sub New(Typ As Integer)
        MyBase.New()
        ' Beschriftung starts False on every new form. This constructor never sets it to True.
        Beschriftung = False
        ' VB array bounds are upper bounds, so (10) gives 11 slots, indices 0 to 10. Every slot
        ' starts as Nothing, and this constructor puts no selector or NumericUpDown into any of
        ' them. The three arrays have the same length, so one index can address the visible
        ' selector, the hidden selector and the thickness box of the same layer.
        Auswahl_Material = New UserMaterialSelector(10) {}
        Auswahl_Material_unsichtbar = New UserMaterialSelector(10) {}
        Auswahl_Materialdicke = New NumericUpDown(10) {}
        ' Each material field holds the exact display name of a catalogue entry. The spelling,
        ' spaces and umlauts must stay as they are, because the text is all that identifies the
        ' entry. The entries from here to Luftraum share the prefix "Beiblatt 2 - ".
        Material_Mauerwerk_1 = "Beiblatt 2 - Mauerwerk Typ 1"
        Material_Mauerwerk_2 = "Beiblatt 2 - Mauerwerk Typ 2"
        Material_Mauerwerk_3 = "Beiblatt 2 - Mauerwerk Typ 3"
        Material_Stahlbeton = "Beiblatt 2 - Stahlbeton"
        Material_unbewehrter_Beton = "Beiblatt 2 - unbewehrter Beton"
        Material_Estrich = "Beiblatt 2 - Estrich"
        Material_Putz = "Beiblatt 2 - Putz"
        Material_Daemmung = "Beiblatt 2 - Dämmung"
        Material_Holz = "Beiblatt 2 - Holz"
        Material_Gipskarton = "Beiblatt 2 - Gipskarton"
        Material_Holzwerkstoffplatte = "Beiblatt 2 - Holzwerkstoffplatte"
        Material_Erdreich = "Beiblatt 2 - Erdreich"
        Material_Fenster = "Beiblatt 2 - Fenster"
        Material_Fensterbank = "Beiblatt 2 - unbewehrter Beton"
        Material_unberuecksichtigt = "Beiblatt 2 - unberuecksichtigt"
        Material_Luftraum = "Beiblatt 2 - Luftraum"
        ' From here to the end of the material block the names are manufacturer-specific entries
        ' rather than the generic "Beiblatt 2" entries. Each has its own field, so templates can
        ' use either set.
        Material_Mauerwerk_YTONG_WD = "Ytong Planblock PP 4/0,50 - 0,13"
        Material_Mauerwerk_YTONG_WM = "Ytong Planblock PP 2/0,35 - 0,08"
        Material_Decke_YTONG = "Ytong Deckenplatte PDE 4,4/0,55 - 0,14"
        Material_Dach_YTONG = "Ytong Dachplatte PDA 4,4/0,55 - 0,14"
        Material_Mauerwerk_SILKA = "Silka Kalksandstein RDK 1,8"
        Material_Mauerwerk_SILKA_Kimmstein = "Silka Therm Kimmstein 1,2"
        Material_Mauerwerk_Multipor_WI = "Ytong Multipor Mineraldämmplatte WI"
        Material_Mauerwerk_Multipor_WA = "Ytong Multipor Mineraldämmplatte WAP"
        Material_Mauerwerk_Multipor_DAA = "Ytong Multipor Mineraldämmplatte DAD ds"
        Material_Mauerwerk_YTONG_Flachsturz = "Ytong Flachsturz 0,55"
        ' Each boundary preset is set as a group of six fields: a colour, a caption from
        ' resources, and two Temp/Rs pairs, one with the suffix Psi and one with the suffix f. A
        ' preset can therefore use different values in the two sets. Alpha 255 with a named colour
        ' gives a fully opaque version of that colour.
        RB_Aussen_1_Farbe = Color.FromArgb(255, Color.DarkBlue)
        RB_Aussen_1_Text = My.Resources.Text_RB_Aussen_1
        RB_Aussen_1_Psi_Temp = -5.0
        RB_Aussen_1_Psi_Rs = 0.04
        RB_Aussen_1_f_Temp = -5.0
        RB_Aussen_1_f_Rs = 0.04
        ' Aussen_2 matches Aussen_1 except for Psi_Rs, which is 0.1 instead of 0.04. The f pair of
        ' both presets is still -5.0 and 0.04.
        RB_Aussen_2_Farbe = Color.FromArgb(255, Color.Blue)
        RB_Aussen_2_Text = My.Resources.Text_RB_Aussen_2
        RB_Aussen_2_Psi_Temp = -5.0
        RB_Aussen_2_Psi_Rs = 0.1
        RB_Aussen_2_f_Temp = -5.0
        RB_Aussen_2_f_Rs = 0.04
        ' Innen_1 is the only preset with an alpha below 255. 150 out of 255 is about 59 percent
        ' opacity, so its colour blends with whatever is drawn underneath.
        RB_Innen_1_Farbe = Color.FromArgb(150, Color.DarkViolet)
        RB_Innen_1_Text = My.Resources.Text_RB_Innen_1
        ' All three Innen presets use 20.0 for both Temp values and 0.25 for f_Rs. They differ
        ' only in Psi_Rs, which is 0.1, 0.13 and 0.17 for Innen_1, Innen_2 and Innen_3.
        RB_Innen_1_Psi_Temp = 20.0
        RB_Innen_1_Psi_Rs = 0.1
        RB_Innen_1_f_Temp = 20.0
        RB_Innen_1_f_Rs = 0.25
        RB_Innen_2_Farbe = Color.FromArgb(255, Color.DarkOrange)
        RB_Innen_2_Text = My.Resources.Text_RB_Innen_2
        RB_Innen_2_Psi_Temp = 20.0
        RB_Innen_2_Psi_Rs = 0.13
        RB_Innen_2_f_Temp = 20.0
        RB_Innen_2_f_Rs = 0.25
        RB_Innen_3_Farbe = Color.FromArgb(255, Color.OrangeRed)
        RB_Innen_3_Text = My.Resources.Text_RB_Innen_3
        RB_Innen_3_Psi_Temp = 20.0
        RB_Innen_3_Psi_Rs = 0.17
        RB_Innen_3_f_Temp = 20.0
        RB_Innen_3_f_Rs = 0.25
        ' The Erdreich presets set all four Rs values to 0.0. Erdreich_1 uses 5.0 for Psi_Temp but
        ' 10.0 for f_Temp, so its two sets give different temperatures.
        RB_Erdreich_1_Farbe = Color.FromArgb(255, Color.DarkRed)
        RB_Erdreich_1_Text = My.Resources.Text_RB_Erdreich_1
        RB_Erdreich_1_Psi_Temp = 5.0
        RB_Erdreich_1_Psi_Rs = 0.0
        RB_Erdreich_1_f_Temp = 10.0
        RB_Erdreich_1_f_Rs = 0.0
        ' Erdreich_2 and Erdreich_3 have the same colour, so on screen they are told apart only by
        ' their captions. Between them only Psi_Temp differs, 5.0 against 7.5. Both f pairs are
        ' 0.0 and 0.0.
        RB_Erdreich_2_Farbe = Color.FromArgb(255, Color.MediumVioletRed)
        RB_Erdreich_2_Text = My.Resources.Text_RB_Erdreich_2
        RB_Erdreich_2_Psi_Temp = 5.0
        RB_Erdreich_2_Psi_Rs = 0.0
        RB_Erdreich_2_f_Temp = 0.0
        RB_Erdreich_2_f_Rs = 0.0
        RB_Erdreich_3_Farbe = Color.FromArgb(255, Color.MediumVioletRed)
        RB_Erdreich_3_Text = My.Resources.Text_RB_Erdreich_3
        RB_Erdreich_3_Psi_Temp = 7.5
        RB_Erdreich_3_Psi_Rs = 0.0
        RB_Erdreich_3_f_Temp = 0.0
        RB_Erdreich_3_f_Rs = 0.0
        ' Unbeheizt_1 has Psi_Temp 0.0 but f_Temp -5.0, while both of its Rs values are 0.1.
        ' Unbeheizt_2 and Unbeheizt_3 use 5.0 and 10.0 for their Temp values.
        RB_Unbeheizt_1_Farbe = Color.FromArgb(255, Color.Magenta)
        RB_Unbeheizt_1_Text = My.Resources.Text_RB_Unbeheizt_1
        RB_Unbeheizt_1_Psi_Temp = 0.0
        RB_Unbeheizt_1_Psi_Rs = 0.1
        RB_Unbeheizt_1_f_Temp = -5.0
        RB_Unbeheizt_1_f_Rs = 0.1
        RB_Unbeheizt_2_Farbe = Color.FromArgb(255, Color.DarkGreen)
        RB_Unbeheizt_2_Text = My.Resources.Text_RB_Unbeheizt_2
        ' Unbeheizt_2 and Unbeheizt_3 differ only in Psi_Rs, 0.13 against 0.17, and in colour.
        ' Their f values are the same: 10.0 and 0.17.
        RB_Unbeheizt_2_Psi_Temp = 5.0
        RB_Unbeheizt_2_Psi_Rs = 0.13
        RB_Unbeheizt_2_f_Temp = 10.0
        RB_Unbeheizt_2_f_Rs = 0.17
        ' This colour is built from explicit RGB values (0, 200, 0) rather than a named colour.
        ' Alpha is 255, so it is opaque like the other non-Innen_1 presets.
        RB_Unbeheizt_3_Farbe = Color.FromArgb(255, 0, 200, 0)
        RB_Unbeheizt_3_Text = My.Resources.Text_RB_Unbeheizt_3
        RB_Unbeheizt_3_Psi_Temp = 5.0
        RB_Unbeheizt_3_Psi_Rs = 0.17
        RB_Unbeheizt_3_f_Temp = 10.0
        RB_Unbeheizt_3_f_Rs = 0.17
        ' The geometry buffers have fixed sizes: 21 entries (0 to 20) for X, Y, Breite and Hoehe,
        ' 101 Vector2 points (0 to 100) and 4 Wirkungslaenge values (0 to 3). All start at zero.
        ' An index past the bound throws IndexOutOfRangeException, so a template that needs more
        ' rectangles or points needs larger arrays here.
        X = New Double(20) {}
        Y = New Double(20) {}
        Breite = New Double(20) {}
        Hoehe = New Double(20) {}
        Punkt = New Vector2(100) {}
        Wirkungslaenge = New Double(3) {}
        ' InitializeComponent creates Label_Auswahl_Vorlage, GroupBox_Materialauswahl and
        ' Auswahl_Vorlage. Every line below uses those controls, so moving any of them above this
        ' call would reach a control that is still Nothing and throw.
        Me.InitializeComponent()
        ' Captions come from My.Resources instead of literals, so the resource file sets the
        ' language of the form.
        Label_Auswahl_Vorlage.Text = My.Resources.Text_Auswahl_Vorlage
        GroupBox_Materialauswahl.Text = My.Resources.Text_Materialauswahl
        ' Every branch follows one pattern: Items.Add appends a row, then SetItemData stores a
        ' code at that row's index. Because Add always appends, the index passed must be the row
        ' count before the Add, counting 0, 1, 2 in order. Inserting or removing a row without
        ' renumbering the following indices would attach codes to the wrong rows. For Typ 1 to 14
        ' the codes are Typ times 10 plus the row, for example Typ 4 gives 40 to 45.
        Select Case Typ           ' Auswahl einer Vorlage
            ' Typ 0 is the exception to the times-10 pattern. Its codes are 1 to 4, not 0 to 3, so
            ' no template code here is zero.
            Case 0            ' Decke-Wand
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_1)
                SetItemData(Auswahl_Vorlage, 0, 1)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_2)
                SetItemData(Auswahl_Vorlage, 1, 2)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_3)
                SetItemData(Auswahl_Vorlage, 2, 3)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_4)
                SetItemData(Auswahl_Vorlage, 3, 4)
            Case 1            ' Bodenplatte-Aussenwand
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_10)
                SetItemData(Auswahl_Vorlage, 0, 10)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_11)
                SetItemData(Auswahl_Vorlage, 1, 11)
            Case 2            ' Innenwand-Bodenplatte
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_20)
                SetItemData(Auswahl_Vorlage, 0, 20)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_21)
                SetItemData(Auswahl_Vorlage, 1, 21)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_22)
                SetItemData(Auswahl_Vorlage, 2, 22)
            Case 3            ' Zwischenwand-Bodenplatte
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_30)
                SetItemData(Auswahl_Vorlage, 0, 30)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_31)
                SetItemData(Auswahl_Vorlage, 1, 31)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_32)
                SetItemData(Auswahl_Vorlage, 2, 32)
            Case 4            ' Dachterrasse-Aussenwand
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_40)
                SetItemData(Auswahl_Vorlage, 0, 40)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_41)
                SetItemData(Auswahl_Vorlage, 1, 41)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_42)
                SetItemData(Auswahl_Vorlage, 2, 42)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_43)
                SetItemData(Auswahl_Vorlage, 3, 43)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_44)
                SetItemData(Auswahl_Vorlage, 4, 44)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_45)
                SetItemData(Auswahl_Vorlage, 5, 45)
            Case 5            ' Stahlbetondecke-Aussenwand
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_50)
                SetItemData(Auswahl_Vorlage, 0, 50)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_51)
                SetItemData(Auswahl_Vorlage, 1, 51)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_52)
                SetItemData(Auswahl_Vorlage, 2, 52)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_53)
                SetItemData(Auswahl_Vorlage, 3, 53)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_54)
                SetItemData(Auswahl_Vorlage, 4, 54)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_55)
                SetItemData(Auswahl_Vorlage, 5, 55)
            Case 6            ' Stahlbetondecke-Innenwand
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_60)
                SetItemData(Auswahl_Vorlage, 0, 60)
            Case 7            ' Stahlbetondecke-Terrassentuer
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_70)
                SetItemData(Auswahl_Vorlage, 0, 70)
            Case 8            ' Sturz-Wand
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_80)
                SetItemData(Auswahl_Vorlage, 0, 80)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_81)
                SetItemData(Auswahl_Vorlage, 1, 81)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_82)
                SetItemData(Auswahl_Vorlage, 2, 82)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_83)
                SetItemData(Auswahl_Vorlage, 3, 83)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_84)
                SetItemData(Auswahl_Vorlage, 4, 84)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_85)
                SetItemData(Auswahl_Vorlage, 5, 85)
            Case 9            ' Fenster-Sturz
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_90)
                SetItemData(Auswahl_Vorlage, 0, 90)
            ' For Typ 10 the pattern gives 100 and 101. The number 101 is also a Typ value further
            ' down, but Typ values and item codes are separate, so the code 101 and the Typ 101
            ' group do not conflict.
            Case 10
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_100)
                SetItemData(Auswahl_Vorlage, 0, 100)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101)
                SetItemData(Auswahl_Vorlage, 1, 101)
            Case 11
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_110)
                SetItemData(Auswahl_Vorlage, 0, 110)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_111)
                SetItemData(Auswahl_Vorlage, 1, 111)
            Case 12
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_120)
                SetItemData(Auswahl_Vorlage, 0, 120)
            Case 13
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_130)
                SetItemData(Auswahl_Vorlage, 0, 130)
            Case 14
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_140)
                SetItemData(Auswahl_Vorlage, 0, 140)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_141)
                SetItemData(Auswahl_Vorlage, 1, 141)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_142)
                SetItemData(Auswahl_Vorlage, 2, 142)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_143)
                SetItemData(Auswahl_Vorlage, 3, 143)
            ' For the three-digit Typ groups the code is Typ times 1000 plus the number in the
            ' resource name, for example 101 and _004 give 101004. The _unbeheizt variants add a
            ' digit 1 to the code of their base row: 101005 times 10 plus 1 gives 1010051. These
            ' are seven-digit codes that cannot collide with the six-digit ones.
            Case 101
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_004)
                SetItemData(Auswahl_Vorlage, 0, 101004)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_005)
                SetItemData(Auswahl_Vorlage, 1, 101005)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_005_unbeheizt)
                SetItemData(Auswahl_Vorlage, 2, 1010051)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_007)
                SetItemData(Auswahl_Vorlage, 3, 101007)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_007_unbeheizt)
                SetItemData(Auswahl_Vorlage, 4, 1010071)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_009)
                SetItemData(Auswahl_Vorlage, 5, 101009)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_010)
                SetItemData(Auswahl_Vorlage, 6, 101010)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_010_unbeheizt)
                SetItemData(Auswahl_Vorlage, 7, 1010101)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_012)
                SetItemData(Auswahl_Vorlage, 8, 101012)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_012_unbeheizt)
                SetItemData(Auswahl_Vorlage, 9, 1010121)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_014)
                SetItemData(Auswahl_Vorlage, 10, 101014)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_101_014_unbeheizt)
                SetItemData(Auswahl_Vorlage, 11, 1010141)

            ' The suffixes skip numbers (001, 005, 006 …), but the row indices still run 0 to 4
            ' without gaps. The index follows the row's position in the list, and the code follows
            ' the resource name.
            Case 102
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_102_001)
                SetItemData(Auswahl_Vorlage, 0, 102001)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_102_005)
                SetItemData(Auswahl_Vorlage, 1, 102005)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_102_006)
                SetItemData(Auswahl_Vorlage, 2, 102006)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_102_007)
                SetItemData(Auswahl_Vorlage, 3, 102007)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_102_009)
                SetItemData(Auswahl_Vorlage, 4, 102009)

            ' Typ 103 adds ten rows, indices 0 to 9. The codes follow the suffixes from 103003 to
            ' 103016, with the same gaps as the resource names.
            Case 103
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_003)
                SetItemData(Auswahl_Vorlage, 0, 103003)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_004)
                SetItemData(Auswahl_Vorlage, 1, 103004)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_007)
                SetItemData(Auswahl_Vorlage, 2, 103007)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_008)
                SetItemData(Auswahl_Vorlage, 3, 103008)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_009)
                SetItemData(Auswahl_Vorlage, 4, 103009)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_010)
                SetItemData(Auswahl_Vorlage, 5, 103010)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_013)
                SetItemData(Auswahl_Vorlage, 6, 103013)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_014)
                SetItemData(Auswahl_Vorlage, 7, 103014)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_015)
                SetItemData(Auswahl_Vorlage, 8, 103015)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_103_016)
                SetItemData(Auswahl_Vorlage, 9, 103016)

            ' Typ 104 has three rows. Their codes are 104001, 104004 and 104005.
            Case 104
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_104_001)
                SetItemData(Auswahl_Vorlage, 0, 104001)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_104_004)
                SetItemData(Auswahl_Vorlage, 1, 104004)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_104_005)
                SetItemData(Auswahl_Vorlage, 2, 104005)

            ' Typ 105 adds one row, so the list has code 105001 at index 0 and nothing else.
            Case 105
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_105_001)
                SetItemData(Auswahl_Vorlage, 0, 105001)

            Case 106

            ' Typ 107 adds nine rows, indices 0 to 8. The codes run from 107001 to 107012,
            ' skipping the numbers that have no resource name.
            Case 107
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_001)
                SetItemData(Auswahl_Vorlage, 0, 107001)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_002)
                SetItemData(Auswahl_Vorlage, 1, 107002)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_003)
                SetItemData(Auswahl_Vorlage, 2, 107003)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_004)
                SetItemData(Auswahl_Vorlage, 3, 107004)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_005)
                SetItemData(Auswahl_Vorlage, 4, 107005)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_009)
                SetItemData(Auswahl_Vorlage, 5, 107009)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_010)
                SetItemData(Auswahl_Vorlage, 6, 107010)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_011)
                SetItemData(Auswahl_Vorlage, 7, 107011)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_107_012)
                SetItemData(Auswahl_Vorlage, 8, 107012)

            ' Typ 108 adds eleven rows, indices 0 to 10. The suffixes jump from 011 to 021, so the
            ' codes run from 108001 to 108026.
            Case 108
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_001)
                SetItemData(Auswahl_Vorlage, 0, 108001)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_002)
                SetItemData(Auswahl_Vorlage, 1, 108002)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_003)
                SetItemData(Auswahl_Vorlage, 2, 108003)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_004)
                SetItemData(Auswahl_Vorlage, 3, 108004)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_009)
                SetItemData(Auswahl_Vorlage, 4, 108009)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_010)
                SetItemData(Auswahl_Vorlage, 5, 108010)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_011)
                SetItemData(Auswahl_Vorlage, 6, 108011)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_021)
                SetItemData(Auswahl_Vorlage, 7, 108021)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_023)
                SetItemData(Auswahl_Vorlage, 8, 108023)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_025)
                SetItemData(Auswahl_Vorlage, 9, 108025)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_108_026)
                SetItemData(Auswahl_Vorlage, 10, 108026)

            ' Typ 109 adds seven rows. The code of each row is 109000 plus its resource suffix,
            ' from 109001 to 109015.
            Case 109
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_001)
                SetItemData(Auswahl_Vorlage, 0, 109001)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_002)
                SetItemData(Auswahl_Vorlage, 1, 109002)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_005)
                SetItemData(Auswahl_Vorlage, 2, 109005)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_006)
                SetItemData(Auswahl_Vorlage, 3, 109006)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_008)
                SetItemData(Auswahl_Vorlage, 4, 109008)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_014)
                SetItemData(Auswahl_Vorlage, 5, 109014)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_109_015)
                SetItemData(Auswahl_Vorlage, 6, 109015)

            ' Here the code is not built from Typ. Typ 1016 uses the 116 prefix of its resource
            ' names, so its codes run from 116003 to 116019. Code that reads these codes has to
            ' match on 116xxx, not on 1016xxx.
            Case 1016
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_003)
                SetItemData(Auswahl_Vorlage, 0, 116003)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_004)
                SetItemData(Auswahl_Vorlage, 1, 116004)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_006)
                SetItemData(Auswahl_Vorlage, 2, 116006)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_013)
                SetItemData(Auswahl_Vorlage, 3, 116013)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_014)
                SetItemData(Auswahl_Vorlage, 4, 116014)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_015)
                SetItemData(Auswahl_Vorlage, 5, 116015)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_016)
                SetItemData(Auswahl_Vorlage, 6, 116016)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_017)
                SetItemData(Auswahl_Vorlage, 7, 116017)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_018)
                SetItemData(Auswahl_Vorlage, 8, 116018)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_116_019)
                SetItemData(Auswahl_Vorlage, 9, 116019)

            ' Typ 1019 likewise uses the 119 prefix, giving 119020, 119021 and 119031 at indices 0
            ' to 2. This is the last group in the Select Case.
            Case 1019
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_119_020)
                SetItemData(Auswahl_Vorlage, 0, 119020)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_119_021)
                SetItemData(Auswahl_Vorlage, 1, 119021)
                Auswahl_Vorlage.Items.Add(My.Resources.Name_Auswahl_119_031)
                SetItemData(Auswahl_Vorlage, 2, 119031)
        End Select
    End Sub

End Class
