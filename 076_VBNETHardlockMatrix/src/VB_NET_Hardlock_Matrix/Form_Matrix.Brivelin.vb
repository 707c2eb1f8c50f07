' Builds the single fixed-size window that shows dongle values, the feature check lists and the
' update-code entry. InitializeComponent creates every control, nests the labels and text boxes in
' their group boxes, and adds the groups to the form, with layout suspended until all are placed.
' GroupBox1, GroupBox2 and GroupBox3 hold the fifteen Text_Var boxes but start hidden. They also
' sit at x = 804, beyond the 784-pixel client width, so those values work as storage rather than
' display. Group_Hardlockinfo and Group_Updatecode also start hidden and are shown by the other
' half of the class once a dongle has been read.
Namespace VB_NET_Hardlock_Matrix
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Matrix
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the component container throws,
        ' so the form's own handles are still released.
        Try
            ' disposing is False when the runtime finalizes the form; managed components are then
            ' left alone. components can be Nothing because InitializeComponent never assigns it.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposes whatever the designer registered in the container.
                components.Dispose()
            End If
        Finally
            ' Must run last so the base form tears down its window after the owned components are
            ' gone.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Matrix))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Text_Var_004 = New System.Windows.Forms.TextBox()
        Me.Text_Var_003 = New System.Windows.Forms.TextBox()
        Me.Text_Var_002 = New System.Windows.Forms.TextBox()
        Me.Text_Var_001 = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Text_Var_015 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Text_Var_007 = New System.Windows.Forms.TextBox()
        Me.Text_Var_006 = New System.Windows.Forms.TextBox()
        Me.Text_Var_005 = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Text_Var_014 = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Text_Var_013 = New System.Windows.Forms.TextBox()
        Me.Text_Var_012 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Text_Var_011 = New System.Windows.Forms.TextBox()
        Me.Text_Var_010 = New System.Windows.Forms.TextBox()
        Me.Text_Var_009 = New System.Windows.Forms.TextBox()
        Me.Text_Var_008 = New System.Windows.Forms.TextBox()
        Me.Button_HL_Lesen = New System.Windows.Forms.Button()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Text_SNr = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.ListBox_Psi_Therm = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.ListBox_Beiblatt_2 = New System.Windows.Forms.CheckedListBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.ListBox_GEG_PRO = New System.Windows.Forms.CheckedListBox()
        Me.TextBox = New System.Windows.Forms.TextBox()
        Me.Button_Beenden = New System.Windows.Forms.Button()
        Me.Group_Updatecode = New System.Windows.Forms.GroupBox()
        Me.TextBox_Updatecode = New System.Windows.Forms.TextBox()
        Me.Button_Updatecode_einlesen = New System.Windows.Forms.Button()
        Me.Text_Auswertung = New System.Windows.Forms.TextBox()
        Me.TextBox_Seriennummer = New System.Windows.Forms.TextBox()
        Me.Button_Zwischenablage_kopieren = New System.Windows.Forms.Button()
        Me.Group_Hardlockinfo = New System.Windows.Forms.GroupBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.Group_Updatecode.SuspendLayout()
        Me.Group_Hardlockinfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Text_Var_004)
        Me.GroupBox1.Controls.Add(Me.Text_Var_003)
        Me.GroupBox1.Controls.Add(Me.Text_Var_002)
        Me.GroupBox1.Controls.Add(Me.Text_Var_001)
        Me.GroupBox1.Location = New System.Drawing.Point(804, 50)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(222, 268)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Psi-Therm"
        Me.GroupBox1.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(138, 113)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Demo-Feld"
        Me.Label8.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(138, 84)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(56, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Demo-Feld"
        Me.Label9.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(138, 55)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(44, 13)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "beliebig"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(138, 26)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(37, 13)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "Feld 4"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 113)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Feld"
        Me.Label4.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Feld"
        Me.Label3.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Feld"
        Me.Label2.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Feld"
        Me.Label1.Visible = False
        '
        'Text_Var_004
        '
        Me.Text_Var_004.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_004.Location = New System.Drawing.Point(38, 108)
        Me.Text_Var_004.Name = "Text_Var_004"
        Me.Text_Var_004.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_004.TabIndex = 3
        Me.Text_Var_004.Text = "0"
        Me.Text_Var_004.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_003
        '
        Me.Text_Var_003.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_003.Location = New System.Drawing.Point(38, 79)
        Me.Text_Var_003.Name = "Text_Var_003"
        Me.Text_Var_003.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_003.TabIndex = 2
        Me.Text_Var_003.Text = "0"
        Me.Text_Var_003.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_002
        '
        Me.Text_Var_002.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_002.Location = New System.Drawing.Point(38, 50)
        Me.Text_Var_002.Name = "Text_Var_002"
        Me.Text_Var_002.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_002.TabIndex = 1
        Me.Text_Var_002.Text = "0"
        Me.Text_Var_002.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_001
        '
        Me.Text_Var_001.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_001.Location = New System.Drawing.Point(38, 21)
        Me.Text_Var_001.Name = "Text_Var_001"
        Me.Text_Var_001.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_001.TabIndex = 0
        Me.Text_Var_001.Text = "0"
        Me.Text_Var_001.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label29)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label30)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Text_Var_015)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Text_Var_007)
        Me.GroupBox2.Controls.Add(Me.Text_Var_006)
        Me.GroupBox2.Controls.Add(Me.Text_Var_005)
        Me.GroupBox2.Location = New System.Drawing.Point(804, 713)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(222, 180)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Beiblatt 2"
        Me.GroupBox2.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(138, 84)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(69, 13)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "Bauantrag ..."
        Me.Label12.Visible = False
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(138, 113)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(47, 13)
        Me.Label29.TabIndex = 35
        Me.Label29.Text = "Molekül"
        Me.Label29.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(138, 55)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(44, 13)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "beliebig"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(138, 26)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(37, 13)
        Me.Label14.TabIndex = 13
        Me.Label14.Text = "Feld 4"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(6, 113)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(32, 13)
        Me.Label30.TabIndex = 34
        Me.Label30.Text = "Feld "
        Me.Label30.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(26, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Feld"
        Me.Label5.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Feld"
        Me.Label6.Visible = False
        '
        'Text_Var_015
        '
        Me.Text_Var_015.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_015.Location = New System.Drawing.Point(38, 108)
        Me.Text_Var_015.Name = "Text_Var_015"
        Me.Text_Var_015.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_015.TabIndex = 15
        Me.Text_Var_015.Text = "0"
        Me.Text_Var_015.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(26, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Feld"
        Me.Label7.Visible = False
        '
        'Text_Var_007
        '
        Me.Text_Var_007.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_007.Location = New System.Drawing.Point(38, 79)
        Me.Text_Var_007.Name = "Text_Var_007"
        Me.Text_Var_007.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_007.TabIndex = 2
        Me.Text_Var_007.Text = "0"
        Me.Text_Var_007.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_006
        '
        Me.Text_Var_006.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_006.Location = New System.Drawing.Point(38, 50)
        Me.Text_Var_006.Name = "Text_Var_006"
        Me.Text_Var_006.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_006.TabIndex = 1
        Me.Text_Var_006.Text = "0"
        Me.Text_Var_006.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_005
        '
        Me.Text_Var_005.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_005.Location = New System.Drawing.Point(38, 21)
        Me.Text_Var_005.Name = "Text_Var_005"
        Me.Text_Var_005.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_005.TabIndex = 0
        Me.Text_Var_005.Text = "0"
        Me.Text_Var_005.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label27)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.Text_Var_014)
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Controls.Add(Me.Label24)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Controls.Add(Me.Label26)
        Me.GroupBox3.Controls.Add(Me.Text_Var_013)
        Me.GroupBox3.Controls.Add(Me.Text_Var_012)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.Text_Var_011)
        Me.GroupBox3.Controls.Add(Me.Text_Var_010)
        Me.GroupBox3.Controls.Add(Me.Text_Var_009)
        Me.GroupBox3.Controls.Add(Me.Text_Var_008)
        Me.GroupBox3.Location = New System.Drawing.Point(804, 324)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(222, 383)
        Me.GroupBox3.TabIndex = 15
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "GEG + Pro-SFP"
        Me.GroupBox3.Visible = False
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(138, 200)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(65, 13)
        Me.Label27.TabIndex = 32
        Me.Label27.Text = "Erweitert 1"
        Me.Label27.Visible = False
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(6, 200)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(32, 13)
        Me.Label28.TabIndex = 31
        Me.Label28.Text = "Feld "
        Me.Label28.Visible = False
        '
        'Text_Var_014
        '
        Me.Text_Var_014.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_014.Location = New System.Drawing.Point(38, 195)
        Me.Text_Var_014.Name = "Text_Var_014"
        Me.Text_Var_014.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_014.TabIndex = 6
        Me.Text_Var_014.Text = "0"
        Me.Text_Var_014.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Text_Var_014.Visible = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(138, 171)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(65, 13)
        Me.Label23.TabIndex = 29
        Me.Label23.Text = "Erweitert 0"
        Me.Label23.Visible = False
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(138, 142)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(56, 13)
        Me.Label24.TabIndex = 28
        Me.Label24.Text = "Demo-Feld"
        Me.Label24.Visible = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(6, 171)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(32, 13)
        Me.Label25.TabIndex = 27
        Me.Label25.Text = "Feld "
        Me.Label25.Visible = False
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(6, 142)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(32, 13)
        Me.Label26.TabIndex = 26
        Me.Label26.Text = "Feld "
        Me.Label26.Visible = False
        '
        'Text_Var_013
        '
        Me.Text_Var_013.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_013.Location = New System.Drawing.Point(38, 166)
        Me.Text_Var_013.Name = "Text_Var_013"
        Me.Text_Var_013.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_013.TabIndex = 5
        Me.Text_Var_013.Text = "0"
        Me.Text_Var_013.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Text_Var_013.Visible = False
        '
        'Text_Var_012
        '
        Me.Text_Var_012.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_012.Location = New System.Drawing.Point(38, 137)
        Me.Text_Var_012.Name = "Text_Var_012"
        Me.Text_Var_012.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_012.TabIndex = 4
        Me.Text_Var_012.Text = "0"
        Me.Text_Var_012.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(138, 113)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(68, 13)
        Me.Label15.TabIndex = 23
        Me.Label15.Text = "Beides Lizenz"
        Me.Label15.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(138, 84)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(60, 13)
        Me.Label16.TabIndex = 22
        Me.Label16.Text = "Softlock ..."
        Me.Label16.Visible = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(138, 55)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(44, 13)
        Me.Label17.TabIndex = 21
        Me.Label17.Text = "beliebig"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(138, 26)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(37, 13)
        Me.Label18.TabIndex = 20
        Me.Label18.Text = "Feld 4"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(6, 113)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(32, 13)
        Me.Label19.TabIndex = 19
        Me.Label19.Text = "Feld "
        Me.Label19.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 84)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(32, 13)
        Me.Label20.TabIndex = 18
        Me.Label20.Text = "Feld "
        Me.Label20.Visible = False
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(6, 55)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(26, 13)
        Me.Label21.TabIndex = 17
        Me.Label21.Text = "Feld"
        Me.Label21.Visible = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(6, 26)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(26, 13)
        Me.Label22.TabIndex = 16
        Me.Label22.Text = "Feld"
        Me.Label22.Visible = False
        '
        'Text_Var_011
        '
        Me.Text_Var_011.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_011.Location = New System.Drawing.Point(38, 108)
        Me.Text_Var_011.Name = "Text_Var_011"
        Me.Text_Var_011.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_011.TabIndex = 3
        Me.Text_Var_011.Text = "0"
        Me.Text_Var_011.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_010
        '
        Me.Text_Var_010.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_010.Location = New System.Drawing.Point(38, 79)
        Me.Text_Var_010.Name = "Text_Var_010"
        Me.Text_Var_010.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_010.TabIndex = 2
        Me.Text_Var_010.Text = "0"
        Me.Text_Var_010.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_009
        '
        Me.Text_Var_009.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_009.Location = New System.Drawing.Point(38, 50)
        Me.Text_Var_009.Name = "Text_Var_009"
        Me.Text_Var_009.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_009.TabIndex = 1
        Me.Text_Var_009.Text = "0"
        Me.Text_Var_009.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Text_Var_008
        '
        Me.Text_Var_008.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_Var_008.Location = New System.Drawing.Point(38, 21)
        Me.Text_Var_008.Name = "Text_Var_008"
        Me.Text_Var_008.Size = New System.Drawing.Size(94, 23)
        Me.Text_Var_008.TabIndex = 0
        Me.Text_Var_008.Text = "0"
        Me.Text_Var_008.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Button_HL_Lesen
        '
        Me.Button_HL_Lesen.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button_HL_Lesen.Location = New System.Drawing.Point(12, 12)
        Me.Button_HL_Lesen.Name = "Button_HL_Lesen"
        Me.Button_HL_Lesen.Size = New System.Drawing.Size(148, 41)
        Me.Button_HL_Lesen.TabIndex = 0
        Me.Button_HL_Lesen.Text = "Hardlock sperren"
        Me.Button_HL_Lesen.UseVisualStyleBackColor = False
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(22, 71)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(28, 13)
        Me.Label31.TabIndex = 37
        Me.Label31.Text = "SNr:"
        '
        'Text_SNr
        '
        Me.Text_SNr.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text_SNr.Location = New System.Drawing.Point(54, 66)
        Me.Text_SNr.Name = "Text_SNr"
        Me.Text_SNr.ReadOnly = True
        Me.Text_SNr.Size = New System.Drawing.Size(198, 23)
        Me.Text_SNr.TabIndex = 36
        Me.Text_SNr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ListBox_Psi_Therm)
        Me.GroupBox4.Location = New System.Drawing.Point(394, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(380, 306)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Psi-Therm"
        '
        'ListBox_Psi_Therm
        '
        Me.ListBox_Psi_Therm.CheckOnClick = True
        Me.ListBox_Psi_Therm.Enabled = False
        Me.ListBox_Psi_Therm.FormattingEnabled = True
        Me.ListBox_Psi_Therm.Location = New System.Drawing.Point(6, 19)
        Me.ListBox_Psi_Therm.Name = "ListBox_Psi_Therm"
        Me.ListBox_Psi_Therm.Size = New System.Drawing.Size(368, 274)
        Me.ListBox_Psi_Therm.TabIndex = 0
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.ListBox_Beiblatt_2)
        Me.GroupBox5.Location = New System.Drawing.Point(394, 713)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(380, 227)
        Me.GroupBox5.TabIndex = 10
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Beiblatt 2"
        '
        'ListBox_Beiblatt_2
        '
        Me.ListBox_Beiblatt_2.CheckOnClick = True
        Me.ListBox_Beiblatt_2.Enabled = False
        Me.ListBox_Beiblatt_2.FormattingEnabled = True
        Me.ListBox_Beiblatt_2.Location = New System.Drawing.Point(6, 19)
        Me.ListBox_Beiblatt_2.Name = "ListBox_Beiblatt_2"
        Me.ListBox_Beiblatt_2.Size = New System.Drawing.Size(368, 199)
        Me.ListBox_Beiblatt_2.TabIndex = 0
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.ListBox_GEG_PRO)
        Me.GroupBox6.Location = New System.Drawing.Point(394, 324)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(380, 383)
        Me.GroupBox6.TabIndex = 16
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "GEG + Pro-SFP"
        '
        'ListBox_GEG_PRO
        '
        Me.ListBox_GEG_PRO.CheckOnClick = True
        Me.ListBox_GEG_PRO.Enabled = False
        Me.ListBox_GEG_PRO.FormattingEnabled = True
        Me.ListBox_GEG_PRO.Location = New System.Drawing.Point(6, 19)
        Me.ListBox_GEG_PRO.Name = "ListBox_GEG_PRO"
        Me.ListBox_GEG_PRO.Size = New System.Drawing.Size(368, 349)
        Me.ListBox_GEG_PRO.TabIndex = 0
        '
        'TextBox
        '
        Me.TextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox.Location = New System.Drawing.Point(13, 19)
        Me.TextBox.Multiline = True
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Size = New System.Drawing.Size(357, 265)
        Me.TextBox.TabIndex = 38
        '
        'Button_Beenden
        '
        Me.Button_Beenden.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button_Beenden.Location = New System.Drawing.Point(166, 12)
        Me.Button_Beenden.Name = "Button_Beenden"
        Me.Button_Beenden.Size = New System.Drawing.Size(148, 41)
        Me.Button_Beenden.TabIndex = 39
        Me.Button_Beenden.Text = "Beenden"
        Me.Button_Beenden.UseVisualStyleBackColor = False
        '
        'Group_Updatecode
        '
        Me.Group_Updatecode.Controls.Add(Me.TextBox_Updatecode)
        Me.Group_Updatecode.Controls.Add(Me.Button_Updatecode_einlesen)
        Me.Group_Updatecode.Location = New System.Drawing.Point(12, 451)
        Me.Group_Updatecode.Name = "Group_Updatecode"
        Me.Group_Updatecode.Size = New System.Drawing.Size(376, 186)
        Me.Group_Updatecode.TabIndex = 40
        Me.Group_Updatecode.TabStop = False
        Me.Group_Updatecode.Text = "Updatecode einlesen"
        Me.Group_Updatecode.Visible = False
        '
        'TextBox_Updatecode
        '
        Me.TextBox_Updatecode.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Updatecode.Location = New System.Drawing.Point(13, 19)
        Me.TextBox_Updatecode.Multiline = True
        Me.TextBox_Updatecode.Name = "TextBox_Updatecode"
        Me.TextBox_Updatecode.Size = New System.Drawing.Size(357, 109)
        Me.TextBox_Updatecode.TabIndex = 1
        Me.TextBox_Updatecode.Text = "Testcode"
        Me.TextBox_Updatecode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Button_Updatecode_einlesen
        '
        Me.Button_Updatecode_einlesen.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button_Updatecode_einlesen.Location = New System.Drawing.Point(13, 134)
        Me.Button_Updatecode_einlesen.Name = "Button_Updatecode_einlesen"
        Me.Button_Updatecode_einlesen.Size = New System.Drawing.Size(357, 39)
        Me.Button_Updatecode_einlesen.TabIndex = 0
        Me.Button_Updatecode_einlesen.Text = "Updatecode einlesen"
        Me.Button_Updatecode_einlesen.UseVisualStyleBackColor = False
        '
        'Text_Auswertung
        '
        Me.Text_Auswertung.Location = New System.Drawing.Point(12, 643)
        Me.Text_Auswertung.Multiline = True
        Me.Text_Auswertung.Name = "Text_Auswertung"
        Me.Text_Auswertung.Size = New System.Drawing.Size(376, 109)
        Me.Text_Auswertung.TabIndex = 41
        Me.Text_Auswertung.Visible = False
        '
        'TextBox_Seriennummer
        '
        Me.TextBox_Seriennummer.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox_Seriennummer.Location = New System.Drawing.Point(842, 21)
        Me.TextBox_Seriennummer.Name = "TextBox_Seriennummer"
        Me.TextBox_Seriennummer.Size = New System.Drawing.Size(137, 23)
        Me.TextBox_Seriennummer.TabIndex = 42
        Me.TextBox_Seriennummer.Text = "0"
        Me.TextBox_Seriennummer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TextBox_Seriennummer.Visible = False
        '
        'Button_Zwischenablage_kopieren
        '
        Me.Button_Zwischenablage_kopieren.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zwischenablage_kopieren.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button_Zwischenablage_kopieren.Location = New System.Drawing.Point(13, 290)
        Me.Button_Zwischenablage_kopieren.Name = "Button_Zwischenablage_kopieren"
        Me.Button_Zwischenablage_kopieren.Size = New System.Drawing.Size(357, 39)
        Me.Button_Zwischenablage_kopieren.TabIndex = 2
        Me.Button_Zwischenablage_kopieren.Text = "In Zwischenablage kopieren"
        Me.Button_Zwischenablage_kopieren.UseVisualStyleBackColor = False
        '
        'Group_Hardlockinfo
        '
        Me.Group_Hardlockinfo.Controls.Add(Me.TextBox)
        Me.Group_Hardlockinfo.Controls.Add(Me.Button_Zwischenablage_kopieren)
        Me.Group_Hardlockinfo.Location = New System.Drawing.Point(12, 105)
        Me.Group_Hardlockinfo.Name = "Group_Hardlockinfo"
        Me.Group_Hardlockinfo.Size = New System.Drawing.Size(376, 340)
        Me.Group_Hardlockinfo.TabIndex = 43
        Me.Group_Hardlockinfo.TabStop = False
        Me.Group_Hardlockinfo.Text = "Hardlocklinfo-Datei"
        Me.Group_Hardlockinfo.Visible = False
        '
        'Form_Matrix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 946)
        Me.Controls.Add(Me.Group_Hardlockinfo)
        Me.Controls.Add(Me.TextBox_Seriennummer)
        Me.Controls.Add(Me.Text_Auswertung)
        Me.Controls.Add(Me.Button_Beenden)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.Group_Updatecode)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.Label31)
        Me.Controls.Add(Me.Text_SNr)
        Me.Controls.Add(Me.Button_HL_Lesen)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Matrix"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Hardlock sperren"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.Group_Updatecode.ResumeLayout(False)
        Me.Group_Updatecode.PerformLayout()
        Me.Group_Hardlockinfo.ResumeLayout(False)
        Me.Group_Hardlockinfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Hidden group for Text_Var_001 to Text_Var_004; its placement outside the client area keeps
    ''' it out of view even if Visible is switched on.
    ''' </summary>
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Text_Var_004 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_003 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_002 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Every Text_Var box starts as "0" and holds one dongle slot as text. HL_Infotexte fills it,
    ''' HL_Features and feature_Reset parse it with CLng, and the update-code handler overwrites it.
    ''' </summary>
    Friend WithEvents Text_Var_001 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Hidden group for Text_Var_005 to Text_Var_007 and Text_Var_015.
    ''' </summary>
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Text_Var_007 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_006 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_005 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Hidden group for Text_Var_008 to Text_Var_014; Text_Var_013 and Text_Var_014 are
    ''' additionally hidden on their own.
    ''' </summary>
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Text_Var_014 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Text_Var_013 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_012 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Text_Var_011 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_010 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_009 As System.Windows.Forms.TextBox
    Friend WithEvents Text_Var_008 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The caption reads "Hardlock sperren", but the Click handler only reads the dongle and
    ''' refreshes the display.
    ''' </summary>
    Friend WithEvents Button_HL_Lesen As System.Windows.Forms.Button
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Text_Var_015 As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    ''' <summary>
    ''' Read-only; the update-code check compares its text with TextBox_Seriennummer.
    ''' </summary>
    Friend WithEvents Text_SNr As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Disabled, so its check marks only mirror bits of slot 1 and cannot be toggled by the user.
    ''' ListBox_Beiblatt_2 and ListBox_GEG_PRO work the same way for slots 5 and 8.
    ''' </summary>
    Friend WithEvents ListBox_Psi_Therm As System.Windows.Forms.CheckedListBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents ListBox_Beiblatt_2 As System.Windows.Forms.CheckedListBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents ListBox_GEG_PRO As System.Windows.Forms.CheckedListBox
    ''' <summary>
    ''' Editable multiline summary anchored on all sides; the clipboard button copies its current
    ''' text, including any manual edits.
    ''' </summary>
    Friend WithEvents TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Button_Beenden As System.Windows.Forms.Button
    Friend WithEvents Group_Updatecode As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Starts with placeholder text that the first mouse click clears.
    ''' </summary>
    Friend WithEvents TextBox_Updatecode As System.Windows.Forms.TextBox
    Friend WithEvents Button_Updatecode_einlesen As System.Windows.Forms.Button
    ''' <summary>
    ''' Hidden; receives the decoded update code before it is parsed.
    ''' </summary>
    Friend WithEvents Text_Auswertung As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Hidden; receives the serial-number field parsed from an update code.
    ''' </summary>
    Friend WithEvents TextBox_Seriennummer As System.Windows.Forms.TextBox
    Friend WithEvents Button_Zwischenablage_kopieren As System.Windows.Forms.Button
    ''' <summary>
    ''' Hidden until HL_Infotexte runs, which keeps the clipboard button unreachable while TextBox
    ''' is still empty.
    ''' </summary>
    Friend WithEvents Group_Hardlockinfo As System.Windows.Forms.GroupBox

End Class
End Namespace
