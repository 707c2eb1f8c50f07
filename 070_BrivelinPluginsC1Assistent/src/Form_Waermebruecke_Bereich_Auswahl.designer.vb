<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Waermebruecke_Bereich_Auswahl
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Waermebruecke_Bereich_Auswahl))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button_Keller = New System.Windows.Forms.Button()
        Me.Button_Bodenplatte = New System.Windows.Forms.Button()
        Me.Button_Kellerdecke = New System.Windows.Forms.Button()
        Me.Button_Bruestung = New System.Windows.Forms.Button()
        Me.Button_Laibung = New System.Windows.Forms.Button()
        Me.Button_Balkon = New System.Windows.Forms.Button()
        Me.Button_Terrassenfenster = New System.Windows.Forms.Button()
        Me.Button_Decke = New System.Windows.Forms.Button()
        Me.Button_Rollladenkasten = New System.Windows.Forms.Button()
        Me.Button_Sturz = New System.Windows.Forms.Button()
        Me.Button_Innenwand = New System.Windows.Forms.Button()
        Me.Button_Ortgang = New System.Windows.Forms.Button()
        Me.Button_Flachdach = New System.Windows.Forms.Button()
        Me.Button_Pfettendach = New System.Windows.Forms.Button()
        Me.Button_Satteldach = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button_Haustrennwand_YTONG = New System.Windows.Forms.Button()
        Me.Button_Multipor_YTONG = New System.Windows.Forms.Button()
        Me.Button_Innendaemmung_YTONG = New System.Windows.Forms.Button()
        Me.Button_Flachdach_YTONG = New System.Windows.Forms.Button()
        Me.Button_Dachbereich_PB_YTONG = New System.Windows.Forms.Button()
        Me.Button_Dachbereich_H_YTONG = New System.Windows.Forms.Button()
        Me.Button_Innenwand_YTONG = New System.Windows.Forms.Button()
        Me.Button_Aussenwand_YTONG = New System.Windows.Forms.Button()
        Me.Button_Bodenplatte_YTONG = New System.Windows.Forms.Button()
        Me.Button_Keller_YTONG = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Magenta
        Me.ImageList1.Images.SetKeyName(0, "Keller.gif")
        Me.ImageList1.Images.SetKeyName(1, "Sohle.gif")
        Me.ImageList1.Images.SetKeyName(2, "Kellerdecke.gif")
        Me.ImageList1.Images.SetKeyName(3, "Bruestung.gif")
        Me.ImageList1.Images.SetKeyName(4, "Laibung.gif")
        Me.ImageList1.Images.SetKeyName(5, "Sturz.gif")
        Me.ImageList1.Images.SetKeyName(6, "Rollladenkasten.gif")
        Me.ImageList1.Images.SetKeyName(7, "Decke.gif")
        Me.ImageList1.Images.SetKeyName(8, "Terassenfenster.gif")
        Me.ImageList1.Images.SetKeyName(9, "Balkon.gif")
        Me.ImageList1.Images.SetKeyName(10, "Sparrendach.gif")
        Me.ImageList1.Images.SetKeyName(11, "Pfettendach.gif")
        Me.ImageList1.Images.SetKeyName(12, "Attika.gif")
        Me.ImageList1.Images.SetKeyName(13, "Ortgang.gif")
        Me.ImageList1.Images.SetKeyName(14, "Innenwand.gif")
        Me.ImageList1.Images.SetKeyName(15, "Trennwand.gif")
        Me.ImageList1.Images.SetKeyName(16, "Innendaemmung.gif")
        Me.ImageList1.Images.SetKeyName(17, "Multipor.gif")
        '
        'Button_Keller
        '
        Me.Button_Keller.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Keller.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Keller, "Button_Keller")
        Me.Button_Keller.ImageList = Me.ImageList1
        Me.Button_Keller.Name = "Button_Keller"
        Me.Button_Keller.UseVisualStyleBackColor = False
        '
        'Button_Bodenplatte
        '
        Me.Button_Bodenplatte.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Bodenplatte.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Bodenplatte, "Button_Bodenplatte")
        Me.Button_Bodenplatte.ImageList = Me.ImageList1
        Me.Button_Bodenplatte.Name = "Button_Bodenplatte"
        Me.Button_Bodenplatte.UseVisualStyleBackColor = False
        '
        'Button_Kellerdecke
        '
        Me.Button_Kellerdecke.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Kellerdecke.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Kellerdecke, "Button_Kellerdecke")
        Me.Button_Kellerdecke.ImageList = Me.ImageList1
        Me.Button_Kellerdecke.Name = "Button_Kellerdecke"
        Me.Button_Kellerdecke.UseVisualStyleBackColor = False
        '
        'Button_Bruestung
        '
        Me.Button_Bruestung.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Bruestung.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Bruestung, "Button_Bruestung")
        Me.Button_Bruestung.ImageList = Me.ImageList1
        Me.Button_Bruestung.Name = "Button_Bruestung"
        Me.Button_Bruestung.UseVisualStyleBackColor = False
        '
        'Button_Laibung
        '
        Me.Button_Laibung.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Laibung.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Laibung, "Button_Laibung")
        Me.Button_Laibung.ImageList = Me.ImageList1
        Me.Button_Laibung.Name = "Button_Laibung"
        Me.Button_Laibung.UseVisualStyleBackColor = False
        '
        'Button_Balkon
        '
        Me.Button_Balkon.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Balkon.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Balkon, "Button_Balkon")
        Me.Button_Balkon.ImageList = Me.ImageList1
        Me.Button_Balkon.Name = "Button_Balkon"
        Me.Button_Balkon.UseVisualStyleBackColor = False
        '
        'Button_Terrassenfenster
        '
        Me.Button_Terrassenfenster.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Terrassenfenster.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Terrassenfenster, "Button_Terrassenfenster")
        Me.Button_Terrassenfenster.ImageList = Me.ImageList1
        Me.Button_Terrassenfenster.Name = "Button_Terrassenfenster"
        Me.Button_Terrassenfenster.UseVisualStyleBackColor = False
        '
        'Button_Decke
        '
        Me.Button_Decke.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Decke.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Decke, "Button_Decke")
        Me.Button_Decke.ImageList = Me.ImageList1
        Me.Button_Decke.Name = "Button_Decke"
        Me.Button_Decke.UseVisualStyleBackColor = False
        '
        'Button_Rollladenkasten
        '
        Me.Button_Rollladenkasten.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Rollladenkasten.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Rollladenkasten, "Button_Rollladenkasten")
        Me.Button_Rollladenkasten.ImageList = Me.ImageList1
        Me.Button_Rollladenkasten.Name = "Button_Rollladenkasten"
        Me.Button_Rollladenkasten.UseVisualStyleBackColor = False
        '
        'Button_Sturz
        '
        Me.Button_Sturz.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Sturz.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Sturz, "Button_Sturz")
        Me.Button_Sturz.ImageList = Me.ImageList1
        Me.Button_Sturz.Name = "Button_Sturz"
        Me.Button_Sturz.UseVisualStyleBackColor = False
        '
        'Button_Innenwand
        '
        Me.Button_Innenwand.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Innenwand.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Innenwand, "Button_Innenwand")
        Me.Button_Innenwand.ImageList = Me.ImageList1
        Me.Button_Innenwand.Name = "Button_Innenwand"
        Me.Button_Innenwand.UseVisualStyleBackColor = False
        '
        'Button_Ortgang
        '
        Me.Button_Ortgang.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Ortgang.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Ortgang, "Button_Ortgang")
        Me.Button_Ortgang.ImageList = Me.ImageList1
        Me.Button_Ortgang.Name = "Button_Ortgang"
        Me.Button_Ortgang.UseVisualStyleBackColor = False
        '
        'Button_Flachdach
        '
        Me.Button_Flachdach.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Flachdach.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Flachdach, "Button_Flachdach")
        Me.Button_Flachdach.ImageList = Me.ImageList1
        Me.Button_Flachdach.Name = "Button_Flachdach"
        Me.Button_Flachdach.UseVisualStyleBackColor = False
        '
        'Button_Pfettendach
        '
        Me.Button_Pfettendach.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Pfettendach.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Pfettendach, "Button_Pfettendach")
        Me.Button_Pfettendach.ImageList = Me.ImageList1
        Me.Button_Pfettendach.Name = "Button_Pfettendach"
        Me.Button_Pfettendach.UseVisualStyleBackColor = False
        '
        'Button_Satteldach
        '
        Me.Button_Satteldach.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Satteldach.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Satteldach, "Button_Satteldach")
        Me.Button_Satteldach.ImageList = Me.ImageList1
        Me.Button_Satteldach.Name = "Button_Satteldach"
        Me.Button_Satteldach.UseVisualStyleBackColor = False
        '
        'Button17
        '
        Me.Button17.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button17.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.ImageList = Me.ImageList1
        Me.Button17.Name = "Button17"
        Me.Button17.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button_Keller)
        Me.GroupBox1.Controls.Add(Me.Button_Bodenplatte)
        Me.GroupBox1.Controls.Add(Me.Button_Innenwand)
        Me.GroupBox1.Controls.Add(Me.Button_Kellerdecke)
        Me.GroupBox1.Controls.Add(Me.Button_Ortgang)
        Me.GroupBox1.Controls.Add(Me.Button_Bruestung)
        Me.GroupBox1.Controls.Add(Me.Button_Flachdach)
        Me.GroupBox1.Controls.Add(Me.Button_Laibung)
        Me.GroupBox1.Controls.Add(Me.Button_Pfettendach)
        Me.GroupBox1.Controls.Add(Me.Button_Sturz)
        Me.GroupBox1.Controls.Add(Me.Button_Satteldach)
        Me.GroupBox1.Controls.Add(Me.Button_Rollladenkasten)
        Me.GroupBox1.Controls.Add(Me.Button_Balkon)
        Me.GroupBox1.Controls.Add(Me.Button_Decke)
        Me.GroupBox1.Controls.Add(Me.Button_Terrassenfenster)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button_Haustrennwand_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Multipor_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Innendaemmung_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Flachdach_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Dachbereich_PB_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Dachbereich_H_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Innenwand_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Aussenwand_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Bodenplatte_YTONG)
        Me.GroupBox2.Controls.Add(Me.Button_Keller_YTONG)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Button_Haustrennwand_YTONG
        '
        Me.Button_Haustrennwand_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Haustrennwand_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Haustrennwand_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Haustrennwand_YTONG, "Button_Haustrennwand_YTONG")
        Me.Button_Haustrennwand_YTONG.ImageList = Me.ImageList1
        Me.Button_Haustrennwand_YTONG.Name = "Button_Haustrennwand_YTONG"
        Me.Button_Haustrennwand_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Multipor_YTONG
        '
        Me.Button_Multipor_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Multipor_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Multipor_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Multipor_YTONG, "Button_Multipor_YTONG")
        Me.Button_Multipor_YTONG.ImageList = Me.ImageList1
        Me.Button_Multipor_YTONG.Name = "Button_Multipor_YTONG"
        Me.Button_Multipor_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Innendaemmung_YTONG
        '
        Me.Button_Innendaemmung_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Innendaemmung_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Innendaemmung_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Innendaemmung_YTONG, "Button_Innendaemmung_YTONG")
        Me.Button_Innendaemmung_YTONG.ImageList = Me.ImageList1
        Me.Button_Innendaemmung_YTONG.Name = "Button_Innendaemmung_YTONG"
        Me.Button_Innendaemmung_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Flachdach_YTONG
        '
        Me.Button_Flachdach_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Flachdach_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Flachdach_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Flachdach_YTONG, "Button_Flachdach_YTONG")
        Me.Button_Flachdach_YTONG.ImageList = Me.ImageList1
        Me.Button_Flachdach_YTONG.Name = "Button_Flachdach_YTONG"
        Me.Button_Flachdach_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Dachbereich_PB_YTONG
        '
        Me.Button_Dachbereich_PB_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Dachbereich_PB_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Dachbereich_PB_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Dachbereich_PB_YTONG, "Button_Dachbereich_PB_YTONG")
        Me.Button_Dachbereich_PB_YTONG.ImageList = Me.ImageList1
        Me.Button_Dachbereich_PB_YTONG.Name = "Button_Dachbereich_PB_YTONG"
        Me.Button_Dachbereich_PB_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Dachbereich_H_YTONG
        '
        Me.Button_Dachbereich_H_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Dachbereich_H_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Dachbereich_H_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Dachbereich_H_YTONG, "Button_Dachbereich_H_YTONG")
        Me.Button_Dachbereich_H_YTONG.ImageList = Me.ImageList1
        Me.Button_Dachbereich_H_YTONG.Name = "Button_Dachbereich_H_YTONG"
        Me.Button_Dachbereich_H_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Innenwand_YTONG
        '
        Me.Button_Innenwand_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Innenwand_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Innenwand_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Innenwand_YTONG, "Button_Innenwand_YTONG")
        Me.Button_Innenwand_YTONG.ImageList = Me.ImageList1
        Me.Button_Innenwand_YTONG.Name = "Button_Innenwand_YTONG"
        Me.Button_Innenwand_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Aussenwand_YTONG
        '
        Me.Button_Aussenwand_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Aussenwand_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Aussenwand_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Aussenwand_YTONG, "Button_Aussenwand_YTONG")
        Me.Button_Aussenwand_YTONG.ImageList = Me.ImageList1
        Me.Button_Aussenwand_YTONG.Name = "Button_Aussenwand_YTONG"
        Me.Button_Aussenwand_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Bodenplatte_YTONG
        '
        Me.Button_Bodenplatte_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Bodenplatte_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Bodenplatte_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Bodenplatte_YTONG, "Button_Bodenplatte_YTONG")
        Me.Button_Bodenplatte_YTONG.ImageList = Me.ImageList1
        Me.Button_Bodenplatte_YTONG.Name = "Button_Bodenplatte_YTONG"
        Me.Button_Bodenplatte_YTONG.UseVisualStyleBackColor = False
        '
        'Button_Keller_YTONG
        '
        Me.Button_Keller_YTONG.BackColor = System.Drawing.Color.Gold
        Me.Button_Keller_YTONG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Keller_YTONG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        resources.ApplyResources(Me.Button_Keller_YTONG, "Button_Keller_YTONG")
        Me.Button_Keller_YTONG.ImageList = Me.ImageList1
        Me.Button_Keller_YTONG.Name = "Button_Keller_YTONG"
        Me.Button_Keller_YTONG.UseVisualStyleBackColor = False
        '
        'Form_Waermebruecke_Bereich_Auswahl
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button17)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Waermebruecke_Bereich_Auswahl"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Button_Keller As System.Windows.Forms.Button
    Friend WithEvents Button_Bodenplatte As System.Windows.Forms.Button
    Friend WithEvents Button_Kellerdecke As System.Windows.Forms.Button
    Friend WithEvents Button_Bruestung As System.Windows.Forms.Button
    Friend WithEvents Button_Laibung As System.Windows.Forms.Button
    Friend WithEvents Button_Balkon As System.Windows.Forms.Button
    Friend WithEvents Button_Terrassenfenster As System.Windows.Forms.Button
    Friend WithEvents Button_Decke As System.Windows.Forms.Button
    Friend WithEvents Button_Rollladenkasten As System.Windows.Forms.Button
    Friend WithEvents Button_Sturz As System.Windows.Forms.Button
    Friend WithEvents Button_Innenwand As System.Windows.Forms.Button
    Friend WithEvents Button_Ortgang As System.Windows.Forms.Button
    Friend WithEvents Button_Flachdach As System.Windows.Forms.Button
    Friend WithEvents Button_Pfettendach As System.Windows.Forms.Button
    Friend WithEvents Button_Satteldach As System.Windows.Forms.Button
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Keller_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Bodenplatte_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Flachdach_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Dachbereich_PB_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Dachbereich_H_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Innenwand_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Aussenwand_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Haustrennwand_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Multipor_YTONG As System.Windows.Forms.Button
    Friend WithEvents Button_Innendaemmung_YTONG As System.Windows.Forms.Button
End Class
