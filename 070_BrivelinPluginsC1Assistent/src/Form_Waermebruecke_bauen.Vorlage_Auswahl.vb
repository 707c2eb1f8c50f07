' Reacts to the user's choice of a thermal bridge template and keeps the input fields and preview
' in step with it. Each template entry carries an integer code in its item data, and that code,
' not the list position, is the key for both steps. Choosing a template first loads its default
' values through Vorlage_Setzen and then calls Vorlage_Vorschau. The timer tick and the preview
' button repeat only the preview step for the current code. A separate calculation-method list
' switches the house width input on or off.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loading sets the selection to the first entry, which raises SelectedIndexChanged when the
    ''' index changes from its initial value, so the first template's defaults and preview are
    ''' applied as the form opens. Setting the index to 0 on an empty list throws an
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub Form_Waermebruecke_bauen_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Auswahl_Vorlage.SelectedIndex = 0
        ' The timer starts only after a valid index is set, because its tick handler reads the
        ' item data of SelectedIndex and needs a real entry there.
        Timer1.Start()
    End Sub

    Private Sub Button_Abbrechen_Click(sender As Object, e As EventArgs) Handles Button_Abbrechen.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The list position and the code can differ: an entry shown third may carry a code such as
    ''' 101004. Vorlage_Setzen runs before Vorlage_Vorschau, so the preview call comes after the new
    ''' template's defaults are in the fields.
    ''' </summary>
    Private Sub Auswahl_Vorlage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Auswahl_Vorlage.SelectedIndexChanged

        ' Integer is wide enough for the largest template codes, such as the seven-digit 1010141.
        Dim Auswahl_Detail As Integer

        'Auswahl prüfen und entsprechende Details suchen
        Auswahl_Detail = VB6.GetItemData(Auswahl_Vorlage, Auswahl_Vorlage.SelectedIndex)

        ' Standardwerte für das ausgewählte Detail setzen
        Vorlage_Setzen(Auswahl_Detail)

        ' Vorschau aktiv? Dann Vorschau erstellen
        Vorlage_Vorschau(Auswahl_Detail)

    End Sub

    ''' <summary>
    ''' Reads the item data code of the chosen calculation method, not its position, and enables or
    ''' disables the house width input from it.
    ''' </summary>
    Private Sub Auswahl_Berechungsart_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Auswahl_Berechungsart.SelectedIndexChanged

        Dim Berechnungsart As Integer

        'Auswahl prüfen
        Berechnungsart = VB6.GetItemData(Auswahl_Berechungsart, Auswahl_Berechungsart.SelectedIndex)

        'Je nach Auswahl OCX entsprechend sperren oder freigeben
        Select Case Berechnungsart
            ' Codes 0 and 2 grey out both the label and the input box, so no house width can be
            ' entered for those methods.
            Case Is = 0, 2
                Label_Hausbreite.Enabled = False
                Wert_Hausbreite.Enabled = False
            ' Code 1 is the only one that makes the house width editable again.
            Case Is = 1
                Label_Hausbreite.Enabled = True
                ' A code other than 0, 1 or 2 matches no case, so the label and box keep whatever
                ' enabled state they had.
                Wert_Hausbreite.Enabled = True
        End Select


    End Sub

    ''' <summary>
    ''' Dispatches a template code to the Detail routine of the same number. Each Case Is = n is a
    ''' plain equality test. A code not listed, such as 5 or 119030, matches nothing, so the fields
    ''' keep the values from the previous template.
    ''' </summary>
    Private Sub Vorlage_Setzen(ByVal Auswahl As Integer)

        Select Case Auswahl
            Case Is = 1 : Detail_1_Setzen()
            Case Is = 2 : Detail_2_Setzen()
            Case Is = 3 : Detail_3_Setzen()
            Case Is = 4 : Detail_4_Setzen()
            Case Is = 10 : Detail_10_Setzen()
            Case Is = 11 : Detail_11_Setzen()
            Case Is = 20 : Detail_20_Setzen()
            Case Is = 21 : Detail_21_Setzen()
            Case Is = 22 : Detail_22_Setzen()
            Case Is = 30 : Detail_30_Setzen()
            Case Is = 31 : Detail_31_Setzen()
            Case Is = 32 : Detail_32_Setzen()

            Case Is = 40 : Detail_40_Setzen()
            Case Is = 41 : Detail_41_Setzen()
            Case Is = 42 : Detail_42_Setzen()
            Case Is = 43 : Detail_43_Setzen()
            Case Is = 44 : Detail_44_Setzen()
            Case Is = 45 : Detail_45_Setzen()

            Case Is = 50 : Detail_50_Setzen()
            Case Is = 51 : Detail_51_Setzen()
            Case Is = 52 : Detail_52_Setzen()
            Case Is = 53 : Detail_53_Setzen()
            Case Is = 54 : Detail_54_Setzen()
            Case Is = 55 : Detail_55_Setzen()

            Case Is = 60 : Detail_60_Setzen()
            Case Is = 61 : Detail_61_Setzen()
            Case Is = 62 : Detail_62_Setzen()
            Case Is = 63 : Detail_63_Setzen()
            Case Is = 64 : Detail_64_Setzen()
            Case Is = 65 : Detail_65_Setzen()

            Case Is = 70 : Detail_70_Setzen()
            Case Is = 71 : Detail_71_Setzen()
            Case Is = 72 : Detail_72_Setzen()
            Case Is = 73 : Detail_73_Setzen()

            Case Is = 80 : Detail_80_Setzen()
            Case Is = 81 : Detail_81_Setzen()
            Case Is = 82 : Detail_82_Setzen()
            Case Is = 83 : Detail_83_Setzen()
            Case Is = 84 : Detail_84_Setzen()
            Case Is = 85 : Detail_85_Setzen()

            Case Is = 90 : Detail_90_Setzen()
            Case Is = 91 : Detail_91_Setzen()
            Case Is = 92 : Detail_92_Setzen()
            Case Is = 93 : Detail_93_Setzen()

            Case Is = 100 : Detail_100_Setzen()

            Case Is = 101 : Detail_101_Setzen()
            Case Is = 110 : Detail_110_Setzen()
            Case Is = 111 : Detail_111_Setzen()

            Case Is = 120 : Detail_120_Setzen()
            Case Is = 121 : Detail_121_Setzen()
            Case Is = 122 : Detail_122_Setzen()
            Case Is = 123 : Detail_123_Setzen()

            Case Is = 130 : Detail_130_Setzen()
            Case Is = 131 : Detail_131_Setzen()
            Case Is = 132 : Detail_132_Setzen()
            Case Is = 133 : Detail_133_Setzen()

            Case Is = 140 : Detail_140_Setzen()
            Case Is = 141 : Detail_141_Setzen()
            Case Is = 142 : Detail_142_Setzen()
            Case Is = 143 : Detail_143_Setzen()
            Case Is = 144 : Detail_144_Setzen()

            ' The six-digit codes form numbered families, and some have seven-digit neighbours
            ' such as 101005 and 1010051. Each of these is a separate key compared as a whole
            ' number, so 1010051 runs only Detail_1010051_Setzen, never Detail_101005_Setzen.
            Case Is = 101004 : Detail_101004_Setzen()
            Case Is = 101005 : Detail_101005_Setzen()
            Case Is = 1010051 : Detail_1010051_Setzen()
            Case Is = 101007 : Detail_101007_Setzen()
            Case Is = 1010071 : Detail_1010071_Setzen()
            Case Is = 101009 : Detail_101009_Setzen()
            Case Is = 101010 : Detail_101010_Setzen()
            Case Is = 1010101 : Detail_1010101_Setzen()
            Case Is = 101012 : Detail_101012_Setzen()
            Case Is = 1010121 : Detail_1010121_Setzen()
            Case Is = 101014 : Detail_101014_Setzen()
            Case Is = 1010141 : Detail_1010141_Setzen()

            Case Is = 102001 : Detail_102001_Setzen()
            Case Is = 102005 : Detail_102005_Setzen()
            Case Is = 102006 : Detail_102006_Setzen()
            Case Is = 102007 : Detail_102007_Setzen()
            Case Is = 102009 : Detail_102009_Setzen()

            Case Is = 103003 : Detail_103003_Setzen()
            Case Is = 103004 : Detail_103004_Setzen()
            Case Is = 103007 : Detail_103007_Setzen()
            Case Is = 103008 : Detail_103008_Setzen()
            Case Is = 103009 : Detail_103009_Setzen()
            Case Is = 103010 : Detail_103010_Setzen()
            Case Is = 103013 : Detail_103013_Setzen()
            Case Is = 103014 : Detail_103014_Setzen()
            Case Is = 103015 : Detail_103015_Setzen()
            Case Is = 103016 : Detail_103016_Setzen()

            Case Is = 104001 : Detail_104001_Setzen()
            Case Is = 104004 : Detail_104004_Setzen()
            Case Is = 104005 : Detail_104005_Setzen()

            Case Is = 105001 : Detail_105001_Setzen()

            Case Is = 107001 : Detail_107001_Setzen()
            Case Is = 107002 : Detail_107002_Setzen()
            Case Is = 107003 : Detail_107003_Setzen()
            Case Is = 107004 : Detail_107004_Setzen()
            Case Is = 107005 : Detail_107005_Setzen()
            Case Is = 107009 : Detail_107009_Setzen()
            Case Is = 107010 : Detail_107010_Setzen()
            Case Is = 107011 : Detail_107011_Setzen()
            Case Is = 107012 : Detail_107012_Setzen()

            Case Is = 108001 : Detail_108001_Setzen()
            Case Is = 108002 : Detail_108002_Setzen()
            Case Is = 108003 : Detail_108003_Setzen()
            Case Is = 108004 : Detail_108004_Setzen()
            Case Is = 108009 : Detail_108009_Setzen()
            Case Is = 108010 : Detail_108010_Setzen()
            Case Is = 108011 : Detail_108011_Setzen()
            Case Is = 108021 : Detail_108021_Setzen()
            Case Is = 108023 : Detail_108023_Setzen()
            Case Is = 108025 : Detail_108025_Setzen()
            Case Is = 108026 : Detail_108026_Setzen()
            Case Is = 108027 : Detail_108027_Setzen()
            Case Is = 108028 : Detail_108028_Setzen()

            Case Is = 109001 : Detail_109001_Setzen()
            Case Is = 109002 : Detail_109002_Setzen()
            Case Is = 109005 : Detail_109005_Setzen()
            Case Is = 109006 : Detail_109006_Setzen()
            Case Is = 109008 : Detail_109008_Setzen()
            Case Is = 109009 : Detail_109009_Setzen()
            Case Is = 109014 : Detail_109014_Setzen()
            Case Is = 109015 : Detail_109015_Setzen()
            Case Is = 109019 : Detail_109019_Setzen()

            Case Is = 116001 : Detail_116001_Setzen()
            Case Is = 116002 : Detail_116002_Setzen()
            Case Is = 116003 : Detail_116003_Setzen()
            Case Is = 116004 : Detail_116004_Setzen()
            Case Is = 116006 : Detail_116006_Setzen()
            Case Is = 116013 : Detail_116013_Setzen()
            Case Is = 116014 : Detail_116014_Setzen()
            Case Is = 116015 : Detail_116015_Setzen()
            Case Is = 116016 : Detail_116016_Setzen()
            Case Is = 116017 : Detail_116017_Setzen()
            Case Is = 116018 : Detail_116018_Setzen()
            Case Is = 116019 : Detail_116019_Setzen()

            ' In the 119 family only 119020, 119021 and 119031 are handled, so other codes in that
            ' range fall through without changes.
            Case Is = 119020 : Detail_119020_Setzen()
            Case Is = 119021 : Detail_119021_Setzen()

            Case Is = 119031 : Detail_119031_Setzen()
        End Select

    End Sub

    ''' <summary>
    ''' Each tick takes the code of the currently selected template and calls only the preview step.
    ''' Because Vorlage_Setzen is not called here, values the user has typed are not reset to
    ''' template defaults by the timer.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Dim Auswahl_Detail As Integer

        'Auswahl prüfen und entsprechende Details suchen
        Auswahl_Detail = VB6.GetItemData(Auswahl_Vorlage, Auswahl_Vorlage.SelectedIndex)

        ' Vorschau aktiv? Dann Vorschau erstellen
        Vorlage_Vorschau(Auswahl_Detail)

    End Sub

    ''' <summary>
    ''' Rebuilds the preview on demand with the same two steps as the timer tick. It does not reload
    ''' the template defaults, so the preview uses the current field values.
    ''' </summary>
    Private Sub Button_Vorschau_Click(sender As Object, e As EventArgs) Handles Button_Vorschau.Click
        Dim Auswahl_Detail As Integer

        'Auswahl prüfen und entsprechende Details suchen
        Auswahl_Detail = VB6.GetItemData(Auswahl_Vorlage, Auswahl_Vorlage.SelectedIndex)
        'Vorschau von PsiTherm erstellen
        Vorlage_Vorschau(Auswahl_Detail)
    End Sub

End Class
