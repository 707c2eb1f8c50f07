Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Waermebruecke_bauen))
        Me.Button_WB_erstellen = New System.Windows.Forms.Button()
        Me.Button_Vorschau = New System.Windows.Forms.Button()
        Me.Auswahl_Vorlage = New System.Windows.Forms.ComboBox()
        Me.Label_Auswahl_Vorlage = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox_Materialauswahl = New Infragistics.Win.Misc.UltraGroupBox()
        Me.GroupBox_Voreinstellung = New Infragistics.Win.Misc.UltraGroupBox()
        Me.Label_Berechnungsart = New System.Windows.Forms.Label()
        Me.Auswahl_Berechungsart = New System.Windows.Forms.ComboBox()
        Me.GroupBox_Vorschau = New Infragistics.Win.Misc.UltraGroupBox()
        Me.PictureBox_Vorschau = New System.Windows.Forms.PictureBox()
        Me.GroupBox_Materialdicke = New Infragistics.Win.Misc.UltraGroupBox()
        Me.Dicke_Material_10 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_9 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_8 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_7 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_6 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_5 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_4 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_3 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_2 = New System.Windows.Forms.NumericUpDown()
        Me.Dicke_Material_1 = New System.Windows.Forms.NumericUpDown()
        Me.Nummer_Material_1 = New System.Windows.Forms.Label()
        Me.Nummer_Material_2 = New System.Windows.Forms.Label()
        Me.Nummer_Material_3 = New System.Windows.Forms.Label()
        Me.Nummer_Material_4 = New System.Windows.Forms.Label()
        Me.Nummer_Material_5 = New System.Windows.Forms.Label()
        Me.Nummer_Material_6 = New System.Windows.Forms.Label()
        Me.Nummer_Material_7 = New System.Windows.Forms.Label()
        Me.Nummer_Material_8 = New System.Windows.Forms.Label()
        Me.Nummer_Material_9 = New System.Windows.Forms.Label()
        Me.Nummer_Material_10 = New System.Windows.Forms.Label()
        Me.Panel_Form = New System.Windows.Forms.Panel()
        Me.Auswahl_Berechnung_Starten = New System.Windows.Forms.CheckBox()
        Me.Button_Abbrechen = New System.Windows.Forms.Button()
        Me.Group_Werte = New Infragistics.Win.Misc.UltraGroupBox()
        Me.Wert_Korrekturfaktor = New System.Windows.Forms.NumericUpDown()
        Me.Label_Korrekturfaktor = New System.Windows.Forms.Label()
        Me.Wert_Rollladennische = New System.Windows.Forms.NumericUpDown()
        Me.Label_Rollladennische = New System.Windows.Forms.Label()
        Me.Wert_Erdanschuettung = New System.Windows.Forms.NumericUpDown()
        Me.Label_Erdanschuettung = New System.Windows.Forms.Label()
        Me.Wert_Abseite = New System.Windows.Forms.NumericUpDown()
        Me.Label_Abseite = New System.Windows.Forms.Label()
        Me.Wert_Hausbreite = New System.Windows.Forms.NumericUpDown()
        Me.Label_Hausbreite = New System.Windows.Forms.Label()
        Me.Wert_Neigung = New System.Windows.Forms.NumericUpDown()
        Me.Label_Neigung = New System.Windows.Forms.Label()
        CType(Me.GroupBox_Materialauswahl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupBox_Voreinstellung, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox_Voreinstellung.SuspendLayout()
        CType(Me.GroupBox_Vorschau, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox_Vorschau.SuspendLayout()
        CType(Me.PictureBox_Vorschau, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupBox_Materialdicke, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox_Materialdicke.SuspendLayout()
        CType(Me.Dicke_Material_10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dicke_Material_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Form.SuspendLayout()
        CType(Me.Group_Werte, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_Werte.SuspendLayout()
        CType(Me.Wert_Korrekturfaktor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Wert_Rollladennische, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Wert_Erdanschuettung, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Wert_Abseite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Wert_Hausbreite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Wert_Neigung, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button_WB_erstellen
        '
        resources.ApplyResources(Me.Button_WB_erstellen, "Button_WB_erstellen")
        Me.Button_WB_erstellen.Name = "Button_WB_erstellen"
        Me.Button_WB_erstellen.UseVisualStyleBackColor = True
        '
        'Button_Vorschau
        '
        resources.ApplyResources(Me.Button_Vorschau, "Button_Vorschau")
        Me.Button_Vorschau.Name = "Button_Vorschau"
        Me.Button_Vorschau.UseVisualStyleBackColor = True
        '
        'Auswahl_Vorlage
        '
        Me.Auswahl_Vorlage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Auswahl_Vorlage.FormattingEnabled = True
        resources.ApplyResources(Me.Auswahl_Vorlage, "Auswahl_Vorlage")
        Me.Auswahl_Vorlage.Name = "Auswahl_Vorlage"
        '
        'Label_Auswahl_Vorlage
        '
        resources.ApplyResources(Me.Label_Auswahl_Vorlage, "Label_Auswahl_Vorlage")
        Me.Label_Auswahl_Vorlage.Name = "Label_Auswahl_Vorlage"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'GroupBox_Materialauswahl
        '
        resources.ApplyResources(Me.GroupBox_Materialauswahl, "GroupBox_Materialauswahl")
        Me.GroupBox_Materialauswahl.Name = "GroupBox_Materialauswahl"
        '
        'GroupBox_Voreinstellung
        '
        Me.GroupBox_Voreinstellung.Controls.Add(Me.Label_Berechnungsart)
        Me.GroupBox_Voreinstellung.Controls.Add(Me.Label_Auswahl_Vorlage)
        Me.GroupBox_Voreinstellung.Controls.Add(Me.Auswahl_Berechungsart)
        Me.GroupBox_Voreinstellung.Controls.Add(Me.Auswahl_Vorlage)
        resources.ApplyResources(Me.GroupBox_Voreinstellung, "GroupBox_Voreinstellung")
        Me.GroupBox_Voreinstellung.Name = "GroupBox_Voreinstellung"
        '
        'Label_Berechnungsart
        '
        resources.ApplyResources(Me.Label_Berechnungsart, "Label_Berechnungsart")
        Me.Label_Berechnungsart.Name = "Label_Berechnungsart"
        '
        'Auswahl_Berechungsart
        '
        Me.Auswahl_Berechungsart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Auswahl_Berechungsart.FormattingEnabled = True
        resources.ApplyResources(Me.Auswahl_Berechungsart, "Auswahl_Berechungsart")
        Me.Auswahl_Berechungsart.Name = "Auswahl_Berechungsart"
        '
        'GroupBox_Vorschau
        '
        Me.GroupBox_Vorschau.Controls.Add(Me.Button_Vorschau)
        Me.GroupBox_Vorschau.Controls.Add(Me.PictureBox_Vorschau)
        resources.ApplyResources(Me.GroupBox_Vorschau, "GroupBox_Vorschau")
        Me.GroupBox_Vorschau.Name = "GroupBox_Vorschau"
        '
        'PictureBox_Vorschau
        '
        Me.PictureBox_Vorschau.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.PictureBox_Vorschau, "PictureBox_Vorschau")
        Me.PictureBox_Vorschau.Name = "PictureBox_Vorschau"
        Me.PictureBox_Vorschau.TabStop = False
        '
        'GroupBox_Materialdicke
        '
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_10)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_9)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_8)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_7)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_6)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_5)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_4)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_3)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_2)
        Me.GroupBox_Materialdicke.Controls.Add(Me.Dicke_Material_1)
        resources.ApplyResources(Me.GroupBox_Materialdicke, "GroupBox_Materialdicke")
        Me.GroupBox_Materialdicke.Name = "GroupBox_Materialdicke"
        '
        'Dicke_Material_10
        '
        Me.Dicke_Material_10.DecimalPlaces = 3
        Me.Dicke_Material_10.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_10, "Dicke_Material_10")
        Me.Dicke_Material_10.Name = "Dicke_Material_10"
        '
        'Dicke_Material_9
        '
        Me.Dicke_Material_9.DecimalPlaces = 3
        Me.Dicke_Material_9.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_9, "Dicke_Material_9")
        Me.Dicke_Material_9.Name = "Dicke_Material_9"
        '
        'Dicke_Material_8
        '
        Me.Dicke_Material_8.DecimalPlaces = 3
        Me.Dicke_Material_8.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_8, "Dicke_Material_8")
        Me.Dicke_Material_8.Name = "Dicke_Material_8"
        '
        'Dicke_Material_7
        '
        Me.Dicke_Material_7.DecimalPlaces = 3
        Me.Dicke_Material_7.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_7, "Dicke_Material_7")
        Me.Dicke_Material_7.Name = "Dicke_Material_7"
        '
        'Dicke_Material_6
        '
        Me.Dicke_Material_6.DecimalPlaces = 3
        Me.Dicke_Material_6.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_6, "Dicke_Material_6")
        Me.Dicke_Material_6.Name = "Dicke_Material_6"
        '
        'Dicke_Material_5
        '
        Me.Dicke_Material_5.DecimalPlaces = 3
        Me.Dicke_Material_5.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_5, "Dicke_Material_5")
        Me.Dicke_Material_5.Name = "Dicke_Material_5"
        '
        'Dicke_Material_4
        '
        Me.Dicke_Material_4.DecimalPlaces = 3
        Me.Dicke_Material_4.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_4, "Dicke_Material_4")
        Me.Dicke_Material_4.Name = "Dicke_Material_4"
        '
        'Dicke_Material_3
        '
        Me.Dicke_Material_3.DecimalPlaces = 3
        Me.Dicke_Material_3.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_3, "Dicke_Material_3")
        Me.Dicke_Material_3.Name = "Dicke_Material_3"
        '
        'Dicke_Material_2
        '
        Me.Dicke_Material_2.DecimalPlaces = 3
        Me.Dicke_Material_2.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_2, "Dicke_Material_2")
        Me.Dicke_Material_2.Name = "Dicke_Material_2"
        '
        'Dicke_Material_1
        '
        Me.Dicke_Material_1.DecimalPlaces = 3
        Me.Dicke_Material_1.Increment = New Decimal(New Integer() {5, 0, 0, 196608})
        resources.ApplyResources(Me.Dicke_Material_1, "Dicke_Material_1")
        Me.Dicke_Material_1.Name = "Dicke_Material_1"
        '
        'Nummer_Material_1
        '
        resources.ApplyResources(Me.Nummer_Material_1, "Nummer_Material_1")
        Me.Nummer_Material_1.Name = "Nummer_Material_1"
        '
        'Nummer_Material_2
        '
        resources.ApplyResources(Me.Nummer_Material_2, "Nummer_Material_2")
        Me.Nummer_Material_2.Name = "Nummer_Material_2"
        '
        'Nummer_Material_3
        '
        resources.ApplyResources(Me.Nummer_Material_3, "Nummer_Material_3")
        Me.Nummer_Material_3.Name = "Nummer_Material_3"
        '
        'Nummer_Material_4
        '
        resources.ApplyResources(Me.Nummer_Material_4, "Nummer_Material_4")
        Me.Nummer_Material_4.Name = "Nummer_Material_4"
        '
        'Nummer_Material_5
        '
        resources.ApplyResources(Me.Nummer_Material_5, "Nummer_Material_5")
        Me.Nummer_Material_5.Name = "Nummer_Material_5"
        '
        'Nummer_Material_6
        '
        resources.ApplyResources(Me.Nummer_Material_6, "Nummer_Material_6")
        Me.Nummer_Material_6.Name = "Nummer_Material_6"
        '
        'Nummer_Material_7
        '
        resources.ApplyResources(Me.Nummer_Material_7, "Nummer_Material_7")
        Me.Nummer_Material_7.Name = "Nummer_Material_7"
        '
        'Nummer_Material_8
        '
        resources.ApplyResources(Me.Nummer_Material_8, "Nummer_Material_8")
        Me.Nummer_Material_8.Name = "Nummer_Material_8"
        '
        'Nummer_Material_9
        '
        resources.ApplyResources(Me.Nummer_Material_9, "Nummer_Material_9")
        Me.Nummer_Material_9.Name = "Nummer_Material_9"
        '
        'Nummer_Material_10
        '
        resources.ApplyResources(Me.Nummer_Material_10, "Nummer_Material_10")
        Me.Nummer_Material_10.Name = "Nummer_Material_10"
        '
        'Panel_Form
        '
        resources.ApplyResources(Me.Panel_Form, "Panel_Form")
        Me.Panel_Form.Controls.Add(Me.Auswahl_Berechnung_Starten)
        Me.Panel_Form.Controls.Add(Me.Button_Abbrechen)
        Me.Panel_Form.Controls.Add(Me.GroupBox_Voreinstellung)
        Me.Panel_Form.Controls.Add(Me.Group_Werte)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_10)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_2)
        Me.Panel_Form.Controls.Add(Me.GroupBox_Materialdicke)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_1)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_9)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_3)
        Me.Panel_Form.Controls.Add(Me.Button_WB_erstellen)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_8)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_4)
        Me.Panel_Form.Controls.Add(Me.GroupBox_Vorschau)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_5)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_7)
        Me.Panel_Form.Controls.Add(Me.GroupBox_Materialauswahl)
        Me.Panel_Form.Controls.Add(Me.Nummer_Material_6)
        Me.Panel_Form.Name = "Panel_Form"
        '
        'Auswahl_Berechnung_Starten
        '
        Me.Auswahl_Berechnung_Starten.Checked = True
        Me.Auswahl_Berechnung_Starten.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.Auswahl_Berechnung_Starten, "Auswahl_Berechnung_Starten")
        Me.Auswahl_Berechnung_Starten.Name = "Auswahl_Berechnung_Starten"
        Me.Auswahl_Berechnung_Starten.UseVisualStyleBackColor = True
        '
        'Button_Abbrechen
        '
        resources.ApplyResources(Me.Button_Abbrechen, "Button_Abbrechen")
        Me.Button_Abbrechen.Name = "Button_Abbrechen"
        Me.Button_Abbrechen.UseVisualStyleBackColor = True
        '
        'Group_Werte
        '
        Me.Group_Werte.Controls.Add(Me.Wert_Korrekturfaktor)
        Me.Group_Werte.Controls.Add(Me.Label_Korrekturfaktor)
        Me.Group_Werte.Controls.Add(Me.Wert_Rollladennische)
        Me.Group_Werte.Controls.Add(Me.Label_Rollladennische)
        Me.Group_Werte.Controls.Add(Me.Wert_Erdanschuettung)
        Me.Group_Werte.Controls.Add(Me.Label_Erdanschuettung)
        Me.Group_Werte.Controls.Add(Me.Wert_Abseite)
        Me.Group_Werte.Controls.Add(Me.Label_Abseite)
        Me.Group_Werte.Controls.Add(Me.Wert_Hausbreite)
        Me.Group_Werte.Controls.Add(Me.Label_Hausbreite)
        Me.Group_Werte.Controls.Add(Me.Wert_Neigung)
        Me.Group_Werte.Controls.Add(Me.Label_Neigung)
        resources.ApplyResources(Me.Group_Werte, "Group_Werte")
        Me.Group_Werte.Name = "Group_Werte"
        '
        'Wert_Korrekturfaktor
        '
        Me.Wert_Korrekturfaktor.DecimalPlaces = 2
        Me.Wert_Korrekturfaktor.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        resources.ApplyResources(Me.Wert_Korrekturfaktor, "Wert_Korrekturfaktor")
        Me.Wert_Korrekturfaktor.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Wert_Korrekturfaktor.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.Wert_Korrekturfaktor.Name = "Wert_Korrekturfaktor"
        Me.Wert_Korrekturfaktor.Value = New Decimal(New Integer() {6, 0, 0, 65536})
        '
        'Label_Korrekturfaktor
        '
        resources.ApplyResources(Me.Label_Korrekturfaktor, "Label_Korrekturfaktor")
        Me.Label_Korrekturfaktor.Name = "Label_Korrekturfaktor"
        '
        'Wert_Rollladennische
        '
        Me.Wert_Rollladennische.DecimalPlaces = 1
        Me.Wert_Rollladennische.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        resources.ApplyResources(Me.Wert_Rollladennische, "Wert_Rollladennische")
        Me.Wert_Rollladennische.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.Wert_Rollladennische.Minimum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Wert_Rollladennische.Name = "Wert_Rollladennische"
        Me.Wert_Rollladennische.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label_Rollladennische
        '
        resources.ApplyResources(Me.Label_Rollladennische, "Label_Rollladennische")
        Me.Label_Rollladennische.Name = "Label_Rollladennische"
        '
        'Wert_Erdanschuettung
        '
        Me.Wert_Erdanschuettung.DecimalPlaces = 2
        Me.Wert_Erdanschuettung.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        resources.ApplyResources(Me.Wert_Erdanschuettung, "Wert_Erdanschuettung")
        Me.Wert_Erdanschuettung.Maximum = New Decimal(New Integer() {225, 0, 0, 131072})
        Me.Wert_Erdanschuettung.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Wert_Erdanschuettung.Name = "Wert_Erdanschuettung"
        Me.Wert_Erdanschuettung.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label_Erdanschuettung
        '
        resources.ApplyResources(Me.Label_Erdanschuettung, "Label_Erdanschuettung")
        Me.Label_Erdanschuettung.Name = "Label_Erdanschuettung"
        '
        'Wert_Abseite
        '
        Me.Wert_Abseite.DecimalPlaces = 2
        Me.Wert_Abseite.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        resources.ApplyResources(Me.Wert_Abseite, "Wert_Abseite")
        Me.Wert_Abseite.Maximum = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.Wert_Abseite.Minimum = New Decimal(New Integer() {3, 0, 0, 65536})
        Me.Wert_Abseite.Name = "Wert_Abseite"
        Me.Wert_Abseite.Value = New Decimal(New Integer() {3, 0, 0, 65536})
        '
        'Label_Abseite
        '
        resources.ApplyResources(Me.Label_Abseite, "Label_Abseite")
        Me.Label_Abseite.Name = "Label_Abseite"
        '
        'Wert_Hausbreite
        '
        Me.Wert_Hausbreite.DecimalPlaces = 2
        Me.Wert_Hausbreite.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        resources.ApplyResources(Me.Wert_Hausbreite, "Wert_Hausbreite")
        Me.Wert_Hausbreite.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.Wert_Hausbreite.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Wert_Hausbreite.Name = "Wert_Hausbreite"
        Me.Wert_Hausbreite.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label_Hausbreite
        '
        resources.ApplyResources(Me.Label_Hausbreite, "Label_Hausbreite")
        Me.Label_Hausbreite.Name = "Label_Hausbreite"
        '
        'Wert_Neigung
        '
        resources.ApplyResources(Me.Wert_Neigung, "Wert_Neigung")
        Me.Wert_Neigung.Maximum = New Decimal(New Integer() {55, 0, 0, 0})
        Me.Wert_Neigung.Minimum = New Decimal(New Integer() {35, 0, 0, 0})
        Me.Wert_Neigung.Name = "Wert_Neigung"
        Me.Wert_Neigung.Value = New Decimal(New Integer() {45, 0, 0, 0})
        '
        'Label_Neigung
        '
        resources.ApplyResources(Me.Label_Neigung, "Label_Neigung")
        Me.Label_Neigung.Name = "Label_Neigung"
        '
        'Form_Waermebruecke_bauen
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.Controls.Add(Me.Panel_Form)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Waermebruecke_bauen"
        CType(Me.GroupBox_Materialauswahl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupBox_Voreinstellung, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox_Voreinstellung.ResumeLayout(False)
        Me.GroupBox_Voreinstellung.PerformLayout()
        CType(Me.GroupBox_Vorschau, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox_Vorschau.ResumeLayout(False)
        CType(Me.PictureBox_Vorschau, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupBox_Materialdicke, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox_Materialdicke.ResumeLayout(False)
        CType(Me.Dicke_Material_10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dicke_Material_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Form.ResumeLayout(False)
        Me.Panel_Form.PerformLayout()
        CType(Me.Group_Werte, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_Werte.ResumeLayout(False)
        Me.Group_Werte.PerformLayout()
        CType(Me.Wert_Korrekturfaktor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Wert_Rollladennische, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Wert_Erdanschuettung, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Wert_Abseite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Wert_Hausbreite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Wert_Neigung, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
