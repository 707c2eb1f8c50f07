' Reads a serial number and fifteen numeric slots from a dongle through DongleLicense, shows them,
' and renders the bits of slots 1, 5 and 8 as three checked lists. Both the constructor and the
' read button run HL_Infotexte before HL_Features, because HL_Features parses the Text_Var boxes
' that HL_Infotexte fills instead of querying the dongle again. The update path works in several
' steps. It Base64-decodes the pasted code and splits it into seventeen semicolon-separated
' fields, then divides each slot field by a fixed divisor. It next checks a summed checksum and
' the serial number, and only then writes the boxes back to the dongle and re-reads them. The
' Text_Var boxes are the state shared by all of these methods.
Imports System.Text
Imports DongleLicensing

Namespace VB_NET_Hardlock_Matrix

Public Class Form_Matrix
    ''' <summary>
    ''' Lets the first mouse click in the update-code box clear the placeholder text once, and never
    ''' again afterwards.
    ''' </summary>
    Private TextBox_Updatecode_klick As Boolean = False


    ''' <summary>
    ''' InitializeComponent has to run first, because HL_Infotexte writes into the controls it
    ''' creates. Without a dongle, the form still opens, with the "0" defaults and the info and
    ''' update groups hidden.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        ' HL abfragen und Variable lesen
        If DongleLicense.IsDonglePresent() = True Then
            ' Textfelder füllen
            HL_Infotexte()
            ' Must follow HL_Infotexte, since it parses the freshly filled Text_Var boxes.
            HL_Features()
        Else
            ' Only a message box appears; the form stays usable, so the read button can be tried
            ' again later.
            MsgBox("Kein Hardlock oder falscher Hardlock gefunden!")
        End If

    End Sub

    Private Sub Button_Beenden_Click(sender As Object, e As EventArgs) Handles Button_Beenden.Click

        ' Closing this form ends the application only if it is the startup form.
        Me.Close()

    End Sub

    ' Daten vom Hardlock auslesen
    Private Sub Button_HL_Lesen_Click(sender As Object, e As EventArgs) Handles Button_HL_Lesen.Click


        ' HL abfragen und Variable lesen
        If DongleLicense.IsDonglePresent() = True Then
            ' Textfelder füllen
            HL_Infotexte()
            ' Same order as in the constructor, so the check lists reflect the values just read.
            HL_Features()
        Else
            ' A failed read leaves the earlier values and lists untouched.
            MsgBox("Kein Hardlock oder falscher Hardlock gefunden!")
        End If

    End Sub
    ''' <summary>
    ''' Fills the serial box and slot boxes 1 to 15, rebuilds the clipboard summary from fresh
    ''' dongle reads, and reveals the info and update groups.
    ''' </summary>
    Private Sub HL_Infotexte() ' Hardlock-Infotexte anzeigen

        ' Text_SNr is what the update-code check later compares the code's serial field against.
        Text_SNr.Text = DongleLicense.ReadSerialNumber()


        ' Variablen aus dem HL anzeigen
        Text_Var_001.Text = DongleLicense.ReadDataValue(1)
        ' Box n always receives slot n; the update parser and feature_Reset rely on this same
        ' box-to-slot mapping.
        Text_Var_002.Text = DongleLicense.ReadDataValue(2)
        Text_Var_003.Text = DongleLicense.ReadDataValue(3)
        Text_Var_004.Text = DongleLicense.ReadDataValue(4)
        Text_Var_005.Text = DongleLicense.ReadDataValue(5)
        Text_Var_006.Text = DongleLicense.ReadDataValue(6)
        Text_Var_007.Text = DongleLicense.ReadDataValue(7)
        Text_Var_008.Text = DongleLicense.ReadDataValue(8)
        Text_Var_009.Text = DongleLicense.ReadDataValue(9)
        Text_Var_010.Text = DongleLicense.ReadDataValue(10)
        Text_Var_011.Text = DongleLicense.ReadDataValue(11)
        Text_Var_012.Text = DongleLicense.ReadDataValue(12)
        Text_Var_013.Text = DongleLicense.ReadDataValue(13)
        Text_Var_014.Text = DongleLicense.ReadDataValue(14)
        Text_Var_015.Text = DongleLicense.ReadDataValue(15)

        ' Text für Kopieren in Zwischenablage erzeugen
        TextBox.Text = "Variablenübersicht Hardlockfeatures" & vbCr & vbLf
        ' Every line ends in vbCr & vbLf, so the multiline box and the clipboard get CRLF line
        ' breaks.
        TextBox.Text += vbCr & vbLf
        TextBox.Text += vbCr & vbLf
        TextBox.Text += "Variablen" & vbCr & vbLf
        TextBox.Text += "Variablenübersicht Hardlockfeatures" & vbCr & vbLf

        ' Seriennummer einfügen
        TextBox.Text += "Seriennummer: " + DongleLicense.ReadSerialNumber() & vbCr & vbLf
        ' An empty string plus CRLF adds a blank separator line.
        TextBox.Text += "" & vbCr & vbLf

        ' Psi-Therm
        TextBox.Text += "Psi-Therm Paket: " & CStr(DongleLicense.ReadDataValue(8)) & " / " & CStr(DongleLicense.ReadDataValue(9)) & vbCr & vbLf
        ' Each package entry shows two slots as "a / b"; for example, slots 8 and 9 holding 12 and
        ' 3 give "Psi-Therm Paket: 12 / 3".
        TextBox.Text += "" & vbCr & vbLf ' Leerzeile

        ' Endselect
        TextBox.Text += "Endselect Paket: " & CStr(DongleLicense.ReadDataValue(1)) & " / " & CStr(DongleLicense.ReadDataValue(2)) & vbCr & vbLf
        TextBox.Text += "" & vbCr & vbLf ' Leerzeile

        ' Beiblatt 2
        TextBox.Text += "Demo-Version Beiblatt 2 Paket: " & CStr(DongleLicense.ReadDataValue(5)) & " / " & CStr(DongleLicense.ReadDataValue(6)) & vbCr & vbLf
        TextBox.Text += "" & vbCr & vbLf ' Leerzeile

        ' Buchstatik
        TextBox.Text += "Buchstatik" & vbCr & vbLf

        ' Revealing these groups only after a successful read means an update code can only be
        ' entered once Text_SNr holds the dongle's serial.
        Group_Hardlockinfo.Visible = True
        Group_Updatecode.Visible = True

    End Sub
    ''' <summary>
    ''' For each list, clears it, adds 32 entries "n: " whose check state is bit n of one slot
    ''' value, then replaces the captions of the known positions.
    ''' </summary>
    Private Sub HL_Features() ' Listboxen befüllen

        ' i runs 1 to 32, so list index i - 1 holds bit i.
        Dim i As Long
        ' features(32) has 33 elements, 0 to 32; element 0 is never used. The array is reused by
        ' all three loops, and each loop overwrites elements 1 to 32.
        Dim features(32) As Boolean

        ' Psi-Therm Text aktivieren / deaktivieren
        ListBox_Psi_Therm.Items.Clear()
        ' CLng needs the box to hold a number; text such as "" or "abc" raises an
        ' InvalidCastException, which nothing here catches.
        For i = 1 To 32

            ' Feature abfragen
            features(i) = DongleLicense.IsBitSet(CLng(Text_Var_001.Text), CInt(i))

            ' Textfeld aktivieren deaktivieren je nach Hardlock Feature
            ListBox_Psi_Therm.Items.Add(CStr(i) + ": ", features(i))

        Next i

        ' Only indexes 0 to 14 get names; entries 16 to 32 keep their bare "n: " captions.
        ListBox_Psi_Therm.Items.Item(0) = "1: Programmstart mitteilen"
        ListBox_Psi_Therm.Items.Item(1) = "2: Bauantrag schreiben"
        ListBox_Psi_Therm.Items.Item(2) = "3: Heizungspumpenauswahl"
        ListBox_Psi_Therm.Items.Item(3) = "4: Messwerteinfügung"
        ListBox_Psi_Therm.Items.Item(4) = "5: Pumpliste erstellen"
        ListBox_Psi_Therm.Items.Item(5) = "6: Transportbehälter drucken"
        ListBox_Psi_Therm.Items.Item(6) = "7: Molekulardatei bearbeiten"
        ListBox_Psi_Therm.Items.Item(7) = "8: PsiTherm Installation"
        ListBox_Psi_Therm.Items.Item(8) = "9: Pumpenkataloge suchen (Pumpen)"
        ListBox_Psi_Therm.Items.Item(9) = "10: Menge in Verhältnis zur Gasleitung"
        ListBox_Psi_Therm.Items.Item(10) = "11: Energieberater und Quellenbaukatalog"
        ListBox_Psi_Therm.Items.Item(11) = "12: Molekülverwaltung"
        ListBox_Psi_Therm.Items.Item(12) = "13: Baukatalog und Hydraulik"
        ListBox_Psi_Therm.Items.Item(13) = "14: Masseeingabe"
        ListBox_Psi_Therm.Items.Item(14) = "15: Pumpengenerator und Programmstart"

        ' Bescheinigung 2-Treppenhaus-Auswahl
        ListBox_Beiblatt_2.Items.Clear()
        ' Same bit loop, driven by slot 5 (Text_Var_005).
        For i = 1 To 32

            ' Feature abfragen
            features(i) = DongleLicense.IsBitSet(CLng(Text_Var_005.Text), CInt(i))

            ' Textfeld aktivieren deaktivieren je nach Hardlock Feature
            ListBox_Beiblatt_2.Items.Add(CStr(i) + ": ", features(i))

        Next i

        ' Only bits 1, 2, 3, 11 and 12 are named in this list.
        ListBox_Beiblatt_2.Items.Item(0) = "1: Seite 1-6"
        ListBox_Beiblatt_2.Items.Item(1) = "2: Seite 1-5 + 7"
        ListBox_Beiblatt_2.Items.Item(2) = "3: Seite 1 + 9-15"
        ListBox_Beiblatt_2.Items.Item(10) = "11: Auswahlliste anzeigen"
        ListBox_Beiblatt_2.Items.Item(11) = "12: neuer Treppenhausbildausdruck"


        ' gegPRO / Berechnungsgrundlagen
        ListBox_GEG_PRO.Items.Clear()
        ' Same bit loop, driven by slot 8 (Text_Var_008).
        For i = 1 To 32

            ' Feature abfragen
            features(i) = DongleLicense.IsBitSet(CLng(Text_Var_008.Text), CInt(i))

            ' Textfeld aktivieren deaktivieren je nach Hardlock Feature
            ListBox_GEG_PRO.Items.Add(CStr(i) + ": ", features(i))

        Next i

        ' Bits 1 to 15 are named; bits 16 to 32 stay numbered only.
        ListBox_GEG_PRO.Items.Item(0) = "1: Einstellung Baujahr"
        ListBox_GEG_PRO.Items.Item(1) = "2: Einstellung Firma, Baujahr und Adresse"
        ListBox_GEG_PRO.Items.Item(2) = "3: Einfügung ISP-Scyboter"
        ListBox_GEG_PRO.Items.Item(3) = "4: Leistung nachträglich einfügen"
        ListBox_GEG_PRO.Items.Item(4) = "5: nur Programm starten (Fertigliste als Arbeitsgrundlage)"
        ListBox_GEG_PRO.Items.Item(5) = "6: Demo-Version mit Verbandsberechnung"
        ListBox_GEG_PRO.Items.Item(6) = "7: Abkürzungsverzeichnis"
        ListBox_GEG_PRO.Items.Item(7) = "8: Bearbeitung der INFO-Datei"
        ListBox_GEG_PRO.Items.Item(8) = "9: 3V-Brauchwassertabelle"
        ListBox_GEG_PRO.Items.Item(9) = "10: Projektdatenbank"
        ListBox_GEG_PRO.Items.Item(10) = "11: Baualtersklasse-Einstellung"
        ListBox_GEG_PRO.Items.Item(11) = "12: Exel-Export"
        ListBox_GEG_PRO.Items.Item(12) = "13: erweiterte Schornsteinindividualisierung"
        ListBox_GEG_PRO.Items.Item(13) = "14: Programminfos"
        ListBox_GEG_PRO.Items.Item(14) = "15: Anlagendaten-Export"
    End Sub
    ''' <summary>
    ''' Expects Base64 text that decodes to "serial;s1;...;s15;checksum". Every failure is reported
    ''' either through an explicit branch or through the Catch.
    ''' </summary>
    Private Sub Button_Updatecode_einlesen_Click(sender As Object, e As EventArgs) Handles Button_Updatecode_einlesen.Click

        ' Textbuffer einlesen, trennen und interpretieren
        Try

            ' Updatecode auslesen
            Dim Zahl As Integer
            ' 21 slots are allocated; indexes 0 to 16 are used, covering the serial, fifteen
            ' scaled slots and the checksum.
            Dim VarArray(20) As Integer
            ' Convert.FromBase64String throws a FormatException on invalid Base64, which lands in
            ' the Catch.
            Dim codeText As String = FromBase64(TextBox_Updatecode.Text())

            ' Set before parsing, so the hidden box keeps the decoded text even when a later step
            ' fails.
            Text_Auswertung.Text = codeText

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            ' Zahl is the position of the next ';' and String_Left returns the characters before
            ' it. With no ';', Zahl is -1, Substring(0, -1) throws, and the code is reported as
            ' invalid. The string is converted implicitly to Integer, so a non-numeric field also
            ' throws.
            VarArray(0) = String_Left(codeText, Zahl)
            TextBox_Seriennummer.Text = CStr(VarArray(0))
            ' Removes the field together with its ';', so the next IndexOf finds the following
            ' field.
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            ' "/" yields a Double, and CInt rounds half to even. For example, a field of "7" gives
            ' 3.5, which becomes 4, while "5" gives 2.5, which becomes 2. The divisors for slots 1
            ' to 15 are 2, 4, 8, 3, 5, 7, 1, 2, 3, 4, 5, 4, 3, 2, 1.
            VarArray(1) = CInt(CInt(String_Left(codeText, Zahl)) / 2)
            ' The boxes are overwritten as each field parses, before any check passes; if a later
            ' check fails, they keep the parsed values until the next dongle read.
            Text_Var_001.Text = CStr(VarArray(1))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            ' Divisor 4: "10" becomes 2.5, which rounds to 2, and "14" becomes 3.5, which rounds
            ' to 4.
            VarArray(2) = CInt(CInt(String_Left(codeText, Zahl)) / 4)
            Text_Var_002.Text = CStr(VarArray(2))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(3) = CInt(CInt(String_Left(codeText, Zahl)) / 8)
            Text_Var_003.Text = CStr(VarArray(3))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(4) = CInt(CInt(String_Left(codeText, Zahl)) / 3)
            Text_Var_004.Text = CStr(VarArray(4))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(5) = CInt(CInt(String_Left(codeText, Zahl)) / 5)
            Text_Var_005.Text = CStr(VarArray(5))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(6) = CInt(CInt(String_Left(codeText, Zahl)) / 7)
            Text_Var_006.Text = CStr(VarArray(6))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            ' Divisor 1, so the field only passes through the integer conversion.
            VarArray(7) = CInt(CInt(String_Left(codeText, Zahl)) / 1)
            Text_Var_007.Text = CStr(VarArray(7))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(8) = CInt(CInt(String_Left(codeText, Zahl)) / 2)
            Text_Var_008.Text = CStr(VarArray(8))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(9) = CInt(CInt(String_Left(codeText, Zahl)) / 3)
            Text_Var_009.Text = CStr(VarArray(9))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(10) = CInt(CInt(String_Left(codeText, Zahl)) / 4)
            Text_Var_010.Text = CStr(VarArray(10))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(11) = CInt(CInt(String_Left(codeText, Zahl)) / 5)
            Text_Var_011.Text = CStr(VarArray(11))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(12) = CInt(CInt(String_Left(codeText, Zahl)) / 4)
            Text_Var_012.Text = CStr(VarArray(12))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(13) = CInt(CInt(String_Left(codeText, Zahl)) / 3)
            Text_Var_013.Text = CStr(VarArray(13))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(14) = CInt(CInt(String_Left(codeText, Zahl)) / 2)
            Text_Var_014.Text = CStr(VarArray(14))
            codeText = codeText.Remove(0, Zahl + 1)

            ' Updatecode segmentieren
            Zahl = codeText.IndexOf(";")
            VarArray(15) = CInt(CInt(String_Left(codeText, Zahl)) / 1)
            Text_Var_015.Text = CStr(VarArray(15))
            codeText = codeText.Remove(0, Zahl + 1)

            ' The last field has no trailing ';', so the whole remainder must be a single integer.
            ' The check that follows requires it to equal the serial plus the fifteen scaled
            ' values; for example, serial 100 and slot 1 = 3 with all other slots 0 need a
            ' checksum of 103. An Integer overflow in that sum throws and is caught.
            VarArray(16) = CInt(codeText)

            ' Updatecode interpretieren
            If VarArray(16) = VarArray(0) + VarArray(1) + VarArray(2) + VarArray(3) + VarArray(4) + VarArray(5) + VarArray(6) + VarArray(7) + VarArray(8) + VarArray(9) + VarArray(10) + VarArray(11) + VarArray(12) + VarArray(13) + VarArray(14) + VarArray(15) Then

                ' Compared as text, so CStr of the parsed serial must match Text_SNr exactly; for
                ' example, "42" does not equal "0042".
                If Text_SNr.Text = TextBox_Seriennummer.Text Then

                    ' Wenn = Seriennummer, dann gibt es einen passenden Updatecode
                    If DongleLicense.IsDonglePresent() Then

                        ' Neue Werte in den Hardlock schreiben und neu einlesen
                        Call HL_Features()
                        ' feature_Reset writes the parsed boxes to the dongle. It must precede
                        ' HL_Infotexte, which re-reads the dongle and would otherwise restore the
                        ' old values.
                        Call feature_Reset()
                        Call HL_Infotexte()
                        ' Rebuilds the lists from the values just read back from the dongle.
                        Call HL_Features()

                    Else
                        ' All checks passed, but nothing is written without a dongle present.
                        MsgBox("Kein Hardlock oder falscher Hardlock gefunden!")
                    End If

                Else

                    ' The checksum matched but the serial did not; the dongle stays unchanged.
                    MsgBox("Der Updatecode passt nicht zu dieser Seriennummer.")

                End If
            Else
                ' The checksum did not match; the dongle stays unchanged.
                MsgBox("Der Updatecode ist UNGÜLTIG!")
            End If


        Catch ex As Exception

            ' Catches bad Base64, a missing ';', non-numeric fields and overflow alike.
            ' feature_Reset is never reached from these cases.
            MsgBox("Der Updatecode ist UNGÜLTIG!")

        End Try

    End Sub

    ' Daten in die Zwischenablage kopieren
    Private Sub Button_Zwischenablage_kopieren_Click(sender As Object, e As EventArgs) Handles Button_Zwischenablage_kopieren.Click
        ' TextBox is only reachable after HL_Infotexte has filled it; Clipboard.SetText throws for
        ' an empty string.
        My.Computer.Clipboard.SetText(TextBox.Text, TextDataFormat.Text)

    End Sub

    ''' <summary>
    ''' Writes box n to slot n for n = 1 to 15, parsing each box with CLng, so every box must hold
    ''' numeric text.
    ''' </summary>
    Private Sub feature_Reset()

        ' Alle Variablen in den Hardlock schreiben

        Dim HL_Var_001 = DongleLicense.WriteDataValue(CLng(Text_Var_001.Text), 1)
        ' The argument order is value first, then slot number.
        Dim HL_Var_002 = DongleLicense.WriteDataValue(CLng(Text_Var_002.Text), 2)
        Dim HL_Var_003 = DongleLicense.WriteDataValue(CLng(Text_Var_003.Text), 3)
        Dim HL_Var_004 = DongleLicense.WriteDataValue(CLng(Text_Var_004.Text), 4)
        DongleLicense.WriteDataValue(CLng(Text_Var_005.Text), 5)
        DongleLicense.WriteDataValue(CLng(Text_Var_006.Text), 6)
        Dim HL_Var_007 = DongleLicense.WriteDataValue(CLng(Text_Var_007.Text), 7)
        Dim HL_Var_008 = DongleLicense.WriteDataValue(CLng(Text_Var_008.Text), 8)
        Dim HL_Var_009 = DongleLicense.WriteDataValue(CLng(Text_Var_009.Text), 9)
        DongleLicense.WriteDataValue(CLng(Text_Var_010.Text), 10)
        DongleLicense.WriteDataValue(CLng(Text_Var_011.Text), 11)
        Dim HL_Var_012 = DongleLicense.WriteDataValue(CLng(Text_Var_012.Text), 12)
        Dim HL_Var_013 = DongleLicense.WriteDataValue(CLng(Text_Var_013.Text), 13)
        DongleLicense.WriteDataValue(CLng(Text_Var_014.Text), 14)
        DongleLicense.WriteDataValue(CLng(Text_Var_015.Text), 15)

    End Sub
    ''' <summary>
    ''' Clamps an oversized length to the string length, but a negative length still throws; the
    ''' update parser depends on that throw when a ';' is missing.
    ''' </summary>
    Public Function String_Left(ByVal sText As String, ByVal nLen As Int32) As String
        If nLen > sText.Length Then nLen = sText.Length

        ' For example, ("123;45", 3) returns "123".
        Return sText.Substring(0, nLen)
    End Function
    Public Function String_Right(ByVal sText As String, ByVal nLen As Int32) As String
        If nLen > sText.Length Then nLen = sText.Length

        ' For example, ("123;45", 2) returns "45"; an oversized length returns the whole string.
        Return sText.Substring(sText.Length - nLen)
    End Function
    Public Function ToBase64(ByVal sText As String) As String

        ' Encoding.Default makes the bytes depend on the runtime's default encoding, so encoding
        ' and decoding must happen under the same setting.
        Dim bytesToEncode() As Byte = Encoding.Default.GetBytes(sText)

        ' The inverse of FromBase64 when both use the same encoding.
        Return Convert.ToBase64String(bytesToEncode)
    End Function
    Public Function FromBase64(ByVal sText As String) As String

        ' Throws a FormatException for text that is not valid Base64.
        Dim decodedBytes() As Byte = Convert.FromBase64String(sText)

        ' Decodes the bytes with the same Encoding.Default that ToBase64 uses.
        Return Encoding.Default.GetString(decodedBytes)
    End Function

    ''' <summary>
    ''' Only mouse clicks clear the box; focusing it with Tab leaves the placeholder in place.
    ''' </summary>
    Private Sub TextBox_Updatecode_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox_Updatecode.MouseClick

        ' Textfenster löschen
        If TextBox_Updatecode_klick = False Then
            ' Clears only on the first click, so a code pasted afterwards is never wiped by later
            ' clicks.
            TextBox_Updatecode.Text = ""
            ' The flag is never reset, so clearing happens at most once per form instance.
            TextBox_Updatecode_klick = True
        End If

    End Sub
End Class
End Namespace
