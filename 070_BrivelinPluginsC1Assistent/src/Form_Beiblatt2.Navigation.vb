' A partial form lets the user choose a thermal-bridge outline point through sidebar groups and
' numbered buttons, and shows the matching component tree for it. Every handler follows the same
' pattern: it sets the three Auswahl_Gliederung indices, updates Label_Kategorie, and then calls
' BauteilTree_fuellen. Nav_XML_Laden reads NavDaten.XML with a streaming reader. Each
' Waermebruecke element advances XML_Nr, and each other element name becomes XML_Typ. Each
' non-empty text node is passed through XML_Wert to XML_NavDaten_Zuweisen, which stores it in the
' matching field of VB_NavLabel(XML_Nr). Form_Load loads the XML before it fills the tree for the
' first time.
Partial Public Class Form_Beiblatt2
    Inherits System.Windows.Forms.Form

#Region "Schreiben der Varianten-Daten aus XML"

    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------

    '------------------------------------------------------------------------------
    Private Auswahl_Gliederung_1 As Integer = 7             'Gliederungspunkt 1 
    ''' <summary>
    ''' The three indices together name the selected outline point, for example 7, 7, 2 for "7.7.2".
    ''' They are shared state that each handler overwrites in full before refilling the tree. The
    ''' initial values 7/2/1 match the default state that Form_Load sets.
    ''' </summary>
    Private Auswahl_Gliederung_2 As Integer = 2             'Gliederungspunkt 2 
    Private Auswahl_Gliederung_3 As Integer = 1             'Gliederungspunkt 3 
    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    Private VB_NavLabel(VB_Anzahl_Nav) As VarNav            'Navigator 
    '------------------------------------------------------------------------------


#End Region

    ''' <summary>
    ''' InitializeComponent must run first so that the designer controls exist before anything
    ''' touches the form.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Try
            ' The form is placed in the middle of the screen. A failure here is only reported and
            ' does not stop construction.
            Me.CenterToScreen()
        Catch ex As Exception
            ' The message box shows both the message and the stack trace. Execution then continues
            ' as if nothing had happened.
            MsgBox(ex.Message & " / " & vbCr & ex.StackTrace)
        End Try
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The order matters: navigation data is loaded first, then the default selection 7.2 is
        ' set, then the tree is filled and evaluated. An exception at any step skips all later
        ' steps and shows a message box instead.
        Try
            'XML-Daten laden
            Nav_XML_Laden()

            'Eingangszustand
            SideBar1.ExpandedPanel = SideBarGruppeGruendung
            '-----------------------
            Auswahl_Gliederung_1 = 7
            Auswahl_Gliederung_2 = 2
            Auswahl_Gliederung_3 = 1
            '-----------------------
            Label_Kategorie.Text = "7.2 Kellerboden"
            '-----------------------
            BauteilTree_fuellen()
            ' This is the only place where BauteilTree_Auswerten is called with the fixed key
            ' "bild-001", and it runs after the tree has been filled.
            BauteilTree_Auswerten("bild-001")

        Catch ex As Exception
            MsgBox(ex.Message & " / " & vbCr & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking a sidebar group header selects that group's first point. Here that means the same
    ''' values as Button_7_2, so any change to one of them must be made in the other as well.
    ''' </summary>
    Private Sub SideBarGruppeGruendung_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SideBarGruppeGruendung.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 2
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.2 Kellerboden"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' The third index is reset to 1 even where the label has only two levels. Without this reset,
    ''' a value left over from an earlier 7.7.x selection, for example 5, would stay in effect.
    ''' </summary>
    Private Sub Button_7_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_2.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 2
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.2 Kellerboden"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' This handler differs from the previous one only in the second index and the label text. The
    ''' label number always repeats the first two indices.
    ''' </summary>
    Private Sub Button_7_3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_3.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 3
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.3 Bodenplatte auf Erdreich"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_4.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 4
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.4 Kellerwandeinbindung"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_5.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 5
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.5 Kellerdecke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_6.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 6
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.6 Tiefgaragendecke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' The Innenwand group header selects 7.7.1, the same point as Button_7_7_1.
    ''' </summary>
    Private Sub SideBarGruppeInnenwand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SideBarGruppeInnenwand.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.7.1 Innenwand auf Bodenplatte"
        '-----------------------
        BauteilTree_fuellen()
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' For 7.7.1 the label shows all three indices, because the 7.7 points are told apart only by
    ''' Auswahl_Gliederung_3.
    ''' </summary>
    Private Sub Button_7_7_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_1.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.7.1 Innenwand auf Bodenplatte"
        '-----------------------
        BauteilTree_fuellen()
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' In the 7.7.x buttons only the third index changes, from 2 to 7 across the buttons. The first
    ''' two indices stay at 7 and 7.
    ''' </summary>
    Private Sub Button_7_7_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_2.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 2
        '-----------------------
        Label_Kategorie.Text = "7.7.2 Innenwand an Kellerdecke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_7_3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_3.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 3
        '-----------------------
        Label_Kategorie.Text = "7.7.3 Innenwand an Tiefgaragendecke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_7_4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_4.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 4
        '-----------------------
        Label_Kategorie.Text = "7.7.4 Innenwand Horizontalschnitt"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_7_5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_5.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 5
        '-----------------------
        Label_Kategorie.Text = "7.7.5 Innenwand an Außenwand"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_7_6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_6.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 6
        '-----------------------
        Label_Kategorie.Text = "7.7.6 Innenwand an Geschossdecke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_7_7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_7_7.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 7
        Auswahl_Gliederung_3 = 7
        '-----------------------
        Label_Kategorie.Text = "7.7.7 Innenwand an Dach"
        '-----------------------
        BauteilTree_fuellen()
    End Sub


    ''' <summary>
    ''' The Decken group header selects 7.8 Terrasse, the same as Button_7_8.
    ''' </summary>
    Private Sub SideBarGruppeDecken_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SideBarGruppeDecken.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 8
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.8 Terrasse"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' From this point on, each button sets the second index equal to its own number, for example
    ''' Button_7_8 sets 8. The third index is always 1.
    ''' </summary>
    Private Sub Button_7_8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_8.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 8
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.8 Terrasse"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_9.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 9
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.9 Geschossdecke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_10.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 10
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.10 Auskragende Decke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_11.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 11
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.11 Zurückspringende Decke"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_12.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 12
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.12 Balkonplatte"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' The FensterTueren group header selects 7.13, the same as Button_7_13.
    ''' </summary>
    Private Sub SideBarGruppeFensterTueren_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SideBarGruppeFensterTueren.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 13
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.13 Fensterbrüstung"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_13.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 13
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.13 Fensterbrüstung"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_14.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 14
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.14 Fensterlaibung"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_15.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 15
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.15 Fenstersturz"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_16.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 16
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.16 Rolladenkasten (Wand)"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_17.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 17
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.17 Rolladenkasten (Fenster)"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' The Dach group header selects 7.18, the same as Button_7_18.
    ''' </summary>
    Private Sub SideBarGruppeDach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SideBarGruppeDach.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 18
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.18 Giebelwand"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_18.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 18
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.18 Giebelwand"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_19.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 19
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.19 Ortgang"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_20.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 20
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.20 Flachdach"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_21.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 21
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.21 Pfettendach"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_22.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 22
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.22 Sparrendach"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_23.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 23
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.23 Pultdach"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_24.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 24
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.24 Gaube"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_25.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 25
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.25 Dachflächenfenster"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_26.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 26
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.26 Lichtkuppel"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_27.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 27
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.27 First"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' The Gewerbe group header selects 7.28, the same as Button_7_28.
    ''' </summary>
    Private Sub SideBarGruppeGewerbe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SideBarGruppeGewerbe.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 28
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.28 Pfosten-Riegel Konstruktion"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

    Private Sub Button_7_28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_7_28.Click
        Auswahl_Gliederung_1 = 7
        Auswahl_Gliederung_2 = 28
        Auswahl_Gliederung_3 = 1
        '-----------------------
        Label_Kategorie.Text = "7.28 Pfosten-Riegel Konstruktion"
        '-----------------------
        BauteilTree_fuellen()
    End Sub

#Region "Schreiben der Varianten-Daten aus XML"

    '------------------------------------------------------------------------------
    Public Sub Nav_XML_Laden()
        'XML-Navigation laden-Modul
        '------------------------------
        Try
            'Navigations-XML-Datei laden
            '-------------------------------------------------------------
            Dim XML_Datei As New System.Xml.XmlTextReader((My.Application.Info.DirectoryPath & "\PlugIns\C1BB2\NavDaten.XML").Replace("\"c, System.IO.Path.DirectorySeparatorChar))
            ' The path above is built relative to the application folder, and its backslashes are
            ' replaced with the platform directory separator. Setting XmlResolver to Nothing means
            ' the reader does not resolve external DTDs or entities while reading.
            XML_Datei.XmlResolver = Nothing

            ' XML_Nr starts at 0 so that the first Waermebruecke element moves writing to entry 1.
            ' Any text that appears before the first Waermebruecke element lands in entry 0, which
            ' the counting loop below skips.
            XML_Nr = 0
            With XML_Datei
                ' The reader advances one node at a time until the end of the document. Only
                ' Element and Text nodes are acted on; all other node types are passed over.
                While .Read
                    Select Case .NodeType
                        Case Xml.XmlNodeType.Element
                            ' For example, the sequence <Waermebruecke><Bezeichnung>X first raises
                            ' XML_Nr to 1 and sets XML_Typ to "Bezeichnung". The text "X" is then
                            ' stored in VB_NavLabel(1).Bezeichnung.
                            If .Name = "Waermebruecke" Then
                                XML_Nr += 1
                            Else
                                ' Any other element name replaces XML_Typ. The next non-empty text
                                ' node is therefore assigned to the field named by the most
                                ' recently opened element.
                                If .Name <> "" Then
                                    XML_Typ = .Name
                                End If
                            End If
                        ' Indentation between elements arrives as Whitespace nodes rather than
                        ' Text nodes, so it never reaches the assignment.
                        Case Xml.XmlNodeType.Text
                            ' Empty text is skipped, so an element without a value leaves the
                            ' existing field unchanged.
                            If .Value <> "" Then
                                XML_Wert = .Value
                                XML_NavDaten_Zuweisen()
                            End If
                    End Select
                End While
                .Close()
            End With
            '-------------------------------------------------------------

            'Anzahl der Wärmebrücken-Gliederungspunkte zählen
            '-------------------------------------------------------------
            Anzahl_Waermebruecken = 0
            ' Only entries 1 through VB_Anzahl_Nav are counted. An entry contributes only when
            ' Aktiv is 1 and Art is "Position"; Frame and Ueberschrift entries, and any other
            ' Aktiv value, add nothing. For example, two active Position entries with Anzahl 3 and
            ' 5 plus one active Ueberschrift give a total of 8.
            For pos_y = 1 To VB_Anzahl_Nav
                Select Case VB_NavLabel(pos_y).Aktiv
                    Case 0
                    Case 1
                        Select Case VB_NavLabel(pos_y).Art
                            Case "Frame"
                            Case "Ueberschrift"
                            Case "Position"
                                Anzahl_Waermebruecken += VB_NavLabel(pos_y).Anzahl
                        End Select
                End Select
            Next pos_y
            '-------------------------------------------------------------


        Catch ex As Exception
            ' If the file is missing or the XML is malformed, reading stops at that point and the
            ' count step is skipped. Entries already filled keep their values, and
            ' Anzahl_Waermebruecken keeps whatever value it had before.
            MsgBox(ex.Message & " / " & vbCr & ex.StackTrace)
        End Try
    End Sub
    '------------------------------------------------------------------------------

    '------------------------------------------------------------------------------
    Public Sub XML_NavDaten_Zuweisen()
        'XML-Navigations-Modul
        '------------------------------
        Try
            '----------------------------------------------------
            With VB_NavLabel(XML_Nr)
                ' This sets the field of entry XML_Nr that XML_Typ names to XML_Wert. Tag names
                ' that are not listed are ignored. If XML_Nr is outside the bounds of VB_NavLabel,
                ' the access throws and only a message box results.
                Select Case XML_Typ
                    ' Any non-empty Bezeichnung marks the entry active. A later Aktiv element in
                    ' the same Waermebruecke overrides this, because fields are set in document
                    ' order.
                    Case "Bezeichnung" : .Bezeichnung = XML_Wert : If .Bezeichnung = "" Then Else .Aktiv = 1
                    Case "Verzeichnis" : .Verzeichnis = XML_Wert
                    Case "Gliederung1" : .Gliederung1 = XML_Wert
                    Case "Gliederung2" : .Gliederung2 = XML_Wert
                    Case "Gliederung3" : .Gliederung3 = XML_Wert
                    Case "BB2Nr" : .BB2Nr = XML_Wert
                    Case "Quelle" : .Quelle = XML_Wert
                    Case "Ausfuehrungsart1" : .Ausfuehrungsart1 = XML_Wert
                    Case "Ausfuehrungsart2" : .Ausfuehrungsart2 = XML_Wert
                    Case "Ausfuehrungsart3" : .Ausfuehrungsart3 = XML_Wert
                    Case "Bemerkung" : .Bemerkung = XML_Wert
                    ' The text is converted to a number implicitly and scaled down. For example,
                    ' "12345" becomes 0.12345. Text that is not numeric throws and is caught
                    ' below.
                    Case "Referenz" : .Referenz = XML_Wert / 100000
                    ' Referenz2 is recognised so that its value is consumed, but it is not stored
                    ' anywhere.
                    Case "Referenz2"
                    Case "Kategorie" : .Kategorie = XML_Wert
                    Case "Randbedingung" : .Randbedingung = XML_Wert
                    Case "Bereich" : .Bereich = XML_Wert
                    Case "Bauteil" : .Bauteil = XML_Wert
                    Case "Art" : .Art = XML_Wert
                    ' Aktiv and Anzahl are converted from text implicitly. They decide which
                    ' entries add to Anzahl_Waermebruecken and by how much.
                    Case "Aktiv" : .Aktiv = XML_Wert
                    Case "Anzahl" : .Anzahl = XML_Wert
                    Case "Katalog" : .Katalog = XML_Wert
                End Select
            End With
            '----------------------------------------------------
        Catch ex As Exception
            ' Because the exception is caught per value, one bad value does not stop parsing. The
            ' reader goes on with the next node.
            MsgBox(ex.Message & " / " & vbCr & ex.StackTrace)
        End Try
    End Sub
    '------------------------------------------------------------------------------

#End Region

    ''' <summary>
    ''' Toggling a category checkbox refills the tree using the current indices. The selection
    ''' itself stays unchanged.
    ''' </summary>
    Private Sub Check_Kategorie_A_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Check_Kategorie_A.ValueChanged
        BauteilTree_fuellen()
    End Sub

    ''' <summary>
    ''' This handler behaves the same way for category B: only the tree is rebuilt.
    ''' </summary>
    Private Sub Check_Kategorie_B_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Check_Kategorie_B.ValueChanged
        BauteilTree_fuellen()
    End Sub

End Class
