Imports System.Drawing.Drawing2D    ' Zum Schraffieren
Imports System.Drawing.Printing
Imports System.Math
Imports System.Xml
Imports Infragistics.Win.UltraWinTabControl
Imports DLL_6946

Partial Public Class Steuerelement
	Inherits System.Windows.Forms.UserControl

#Region "Programmweit nutzbare Variablen und Subs"

#End Region

#Region "Subs für direkte Kopplung mit Revit"

	''' <summary>Liest Bauteile aus der zugehörigen XML-Datei ein.</summary>
	Private Sub Bauteil_Laden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bauteil_Laden.Click
		Try
			Dim FD_Laden_Bauteil As OpenFileDialog           ' Erzeugt Dialog zum öffen einer Datei
			FD_Laden_Bauteil = New OpenFileDialog()                                       ' Instanzieren
			FD_Laden_Bauteil.InitialDirectory = VB_Pfad_Bauteil                 ' Gibt den Anfangspfad an
			FD_Laden_Bauteil.CheckFileExists = True                                        ' Dialog kann nur existierende Dateien einlesen
			FD_Laden_Bauteil.CheckPathExists = True                                        ' Dialog kann nur funktionieren, wenn der Pfad auch vorhanden ist.
			FD_Laden_Bauteil.DefaultExt = "RBT"                                           ' Dateiendung des Programms wird automatisch angefügt.
			FD_Laden_Bauteil.DereferenceLinks = True
			FD_Laden_Bauteil.Multiselect = False                                           ' Dialog kann nur eine Datei auswählen.
			' RestoreDirectory puts the process's current directory back after the dialog
			' closes, so browsing here does not change how relative paths resolve elsewhere.
			FD_Laden_Bauteil.RestoreDirectory = True                                      ' Pfad wird wiederhergestellt, wenn der Benutzer verzeichnis ändert, bevor er die Dialogbox schließt.
			FD_Laden_Bauteil.ShowHelp = False                                            ' Hilft-Knopf
			FD_Laden_Bauteil.ShowReadOnly = False                                         ' Schreibgesperte Dateien anzeigen
			FD_Laden_Bauteil.ReadOnlyChecked = False                                 ' Sucht schreibgesperte Dateien.
			FD_Laden_Bauteil.ValidateNames = True                                        ' Prüft, ob die Zeichen akzeptabel sind. Hier im Bereich Win32 (Dateinamen).
			FD_Laden_Bauteil.Filter = "Bauteilaufbau|*.RBT"                                ' Filter, der den Speicherstandard (Dateityp) angibt
			FD_Laden_Bauteil.FilterIndex = 1                                               ' zu verwendende Filter
			FD_Laden_Bauteil.Title = "Bauteilaufbau laden"                      ' Titel des Dialogs.
			' Cancelling skips loading, but the Finally block still calls Werte_sind_geladen.
			If FD_Laden_Bauteil.ShowDialog = Windows.Forms.DialogResult.OK Then
				' Die Funktion zum Bauteilaufbau laden wird aufgerufen.
				Bauteilaufbauten_Laden(FD_Laden_Bauteil.FileName)
			Else
			End If
		Catch ex As Exception
			' Bauteilaufbauten_Laden catches its own errors, so only failures of the dialog
			' itself reach this handler.
			MsgBox("Beim Einlesen der Datei ist es zu einem Fehler gekommen. (" & ex.Message & "-" & ex.StackTrace & ")")
		Finally
			' Die Funktion aktualisiert alle Werte auf der Maske und als Informationen für das Programm.
			Werte_sind_geladen()
		End Try
	End Sub

	''' <summary>Funktion zum Laden der Bauteilaufbauten.</summary>
	''' <remarks>Diese Funktion liest die für das Programm wichtigen Werte der 
	''' Bauteilaufbauten ein. Diese sind im Berechnungsverfahren nach DIN 6946 geordnet und dienen
	''' der Kopplung mit dem Revit-Verfahren.</remarks>
	''' <param name="Datei">Enthält den Dateinamen (String) der zu öffnenden Datei.</param>
	Public Sub Bauteilaufbauten_Laden(ByVal Datei As String)
		Dim Eintrag As String = ""         ' Beinhaltet den Datensatz, der eingelesen wurde.
		Dim Wert As String = ""
		Dim xRead As XmlReader = Nothing
		Try
			If System.IO.File.Exists(Datei) = True Then
				xRead = New XmlTextReader(Datei)
				' With no resolver, DTDs and external entities referenced by the file are not
				' fetched.
				DirectCast(xRead, XmlTextReader).XmlResolver = Nothing
				With xRead
					Do While .Read()
						Select Case .NodeType
							Case XmlNodeType.Element ' Die Überschrift der Datei (Beispiel: Klimabedingung)
								' Eintrag keeps the name of the most recent start element and
								' is not cleared at end tags. Any text node is therefore filed
								' under the last element opened before it.
								If .Name <> "" Then
									Eintrag = .Name

								End If
							' Only Text nodes are passed on, so whitespace, CDATA and empty
							' elements are skipped. Nothing here resets a, so a field whose
							' element is empty or missing keeps its previous value.
							Case XmlNodeType.Text
								If .Value <> "" Then
									Wert = .Value
									Datensatz_Bauteilaufbauten_Lesen_Neu(Eintrag, Wert)
								End If
						End Select
					Loop
					.Close()
				End With
			Else
				' A missing file only produces a warning. No exception reaches the caller, and
				' a is left unchanged.
				MessageBox.Show("Die Datei konnte nicht gefunden werden.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
			End If
		Catch ex As Exception
			MsgBox(ex.Message & "-" & ex.StackTrace)
		Finally
			If xRead IsNot Nothing Then xRead.Close()
		End Try
	End Sub

	''' <summary>Funktion zum Datensatz Bauteilaufbauten lesen.</summary>
	''' <remarks>Diese Funktion extrahiert die Koordinaten aus der Kurzbezeichnung (Schlüssel) und übergibt den dazugehörigen Wert.
	''' Mit der Funktion "InStrRev" wird der Schlüssel von hinten nach vorne zerlegt. Das letzte Segment wird verworfen, danach folgen
	''' die laufende Nummer, die Schichtnummer, der Bauteiltyp ("00", "S1" bis "S4") und die laufende Nummer des Layers.
	''' Die ersten zwei Zeichen geben den Bereich an (Beispiel: "RB"). Die Werte werden vor der Übergabe zurückgewandelt.</remarks>
	''' <param name="Schluessel">Enthält die Kurzbezeichnung der Datenreihe.</param>
	''' <param name="Wert">Enthält den Wert (Inhalt der Datenreihe).</param>
	Public Sub Datensatz_Bauteilaufbauten_Lesen_Neu(ByVal Schluessel As String, ByVal Wert As String)
		Dim LNr As Single ' Die laufende Nummer des Layers.
		Dim Schicht As String ' Um welchen Bereich (Beispiel: RB) handelt es sich?
		Dim KNrZ As Single, KNrS As Single, KNrLauf As Single ' Definiert die Koordinaten. 
		Dim KNrTyp As String ' Der Bauteiltyp
		Dim KOTyp As String ' Die Koordinate für die laufende Nummer des Layers

		Dim Spalte As String ' Bereich (die ersten zwei Zeichen)
		Dim Spalte_K1 As String ' Schlüssel ohne das letzte Segment
		Dim Spalte_K2 As String ' Enthält die laufende Nummer bzw. den Rest des Schlüssels
		Dim Spalte_K3 As String ' Enthält die Schichtnummer bzw. den Rest des Schlüssels
		Dim Spalte_K4 As String ' Enthält den Bauteiltyp bzw. den Rest des Schlüssels

		Dim Eintrag As String
		Eintrag = Schluessel

		' Splits the key from the right on "-". Example "RB-1-00-2-5-X": the last segment "X"
		' is dropped, 5 becomes KNrLauf, 2 becomes KNrS, "00" becomes KNrTyp and 1 becomes
		' LNr. The first two characters, "RB", select the area. The second, third and fifth
		' segments from the right must be numbers.
		KNrZ = InStrRev(Eintrag, "-")
		If KNrZ <> 0 Then
			Spalte_K1 = Strings.Left(Eintrag, KNrZ - 1)
		Else
			Spalte_K1 = Eintrag
		End If
		KNrZ = InStrRev(Spalte_K1, "-")
		Spalte_K2 = Mid(Spalte_K1, KNrZ + 1)    ' Bauteil laufende Nummer
		' CSng throws InvalidCastException on a non-numeric segment, including when no "-" is
		' left in the key. The exception ends the whole load in Bauteilaufbauten_Laden, so
		' later entries in the file are not read.
		KNrLauf = CSng(Spalte_K2)
		KNrZ = InStrRev(Spalte_K1, "-")
		If KNrZ <> 0 Then
			Spalte_K2 = Strings.Left(Spalte_K1, KNrZ - 1)
		Else
			Spalte_K2 = Spalte_K1
		End If
		KNrZ = InStrRev(Spalte_K2, "-")
		Spalte_K3 = Mid(Spalte_K2, KNrZ + 1)    ' Schichtnummer
		KNrS = CSng(Spalte_K3)
		KNrZ = InStrRev(Spalte_K2, "-")
		If KNrZ <> 0 Then
			Spalte_K3 = Strings.Left(Spalte_K2, KNrZ - 1)
		Else
			Spalte_K3 = Spalte_K2
		End If
		KNrZ = InStrRev(Spalte_K3, "-")
		Spalte_K4 = Mid(Spalte_K3, KNrZ + 1)    'Bauteiltyp
		KNrTyp = Spalte_K4
		If KNrZ <> 0 Then
			Spalte_K4 = Strings.Left(Spalte_K3, KNrZ - 1)
		Else
			Spalte_K4 = Spalte_K3
		End If
		KNrZ = InStrRev(Spalte_K4, "-")
		KOTyp = Mid(Spalte_K4, KNrZ + 1)    ' Eintrag "laufende Nummer" des Layers
		LNr = CSng(KOTyp)
		Spalte = Strings.Left(Spalte_K4, 2)
		Schicht = Spalte
		' Undoes the substitution made in XML_Schreiben, so "<" and ">" stored as "'" and "´"
		' come back as they were entered.
		Wert = CStr(ReplaceX(Wert, False))
		Select Case Schicht
			' Keys whose first two characters are not "RB" are parsed and then discarded. They
			' still have to parse, or the load stops.
			Case "RB"
				Datensatz_Lesen_Bauteilaufbauten(Wert, KNrLauf, KNrS, KNrTyp)
		End Select
	End Sub

	''' <summary>Funktion zum Lesen der Daten für das Bauteil.</summary>
	''' <param name="Wert">Enthält den Wert des zu bestimmenden speicherfähigen Objekts.</param>
	''' <param name="LaufendeNr">Enthält die Nummer des zu bestimmenden speicherfähigen Objekts.</param>
	''' <param name="SchichtNr">Enthält die laufende Schichtnummer des zu bestimmenden Bauteilaufbaus.</param>
	''' <param name="UnterTyp">Einteilung in 00 oder S1-S4.</param>
	Private Sub Datensatz_Lesen_Bauteilaufbauten(ByVal Wert As String, ByVal LaufendeNr As Single, ByVal SchichtNr As Single, ByVal UnterTyp As String)
		' Type codes other than "00" and "S1" to "S4" are ignored without error.
		Select Case UnterTyp
			Case "00" ' Bauteilaufbauten
				Select Case LaufendeNr
					Case 1 ' Bezeichnung der Bauteilaufbauten.
						a.Bezeichnung = Wert
					Case 3 ' UWert der Bauteilaufbauten.
						' Wert is converted implicitly to Single using the current culture's
						' number format. A value that does not parse throws, and
						' Bauteilaufbauten_Laden stops reading at that point.
						a.UWert = Wert
					Case 4 ' Typ der Bauteilaufbauten.
						a.Typ = Wert
					Case 5 ' RSI der Bauteilaufbauten.
						a.RSIWert = Wert
					Case 6 ' RSE der Bauteilaufbauten.
						a.RSEWert = Wert
					' Prozent must already be allocated up to index 4 before loading, since
					' VarSE leaves the array Nothing. Index 1 is not filled here, and
					' LaufendeNr 2, 10 and anything above 20 are ignored.
					Case 7
						a.Prozent(2) = Wert
					Case 8
						a.Prozent(3) = Wert
					Case 9
						a.Prozent(4) = Wert
					' a is a Structure field, so nested assignments such as
					' a.Klima.Dunst_Temp_Innen change it in place. Copying a into a local
					' first would lose them.
					Case 11
						a.Klima.Dunst_Temp_Innen = Wert
					Case 12
						a.Klima.Dunst_Temp_Aussen = Wert
					Case 13
						a.Klima.Dunst_Feucht_Innen = Wert
					Case 14
						a.Klima.Dunst_Feucht_Aussen = Wert
					Case 15
						a.Klima.Dunst_Dauer = Wert
					Case 16
						a.Klima.Tau_Temp_Innen = Wert
					Case 17
						a.Klima.Tau_Temp_Aussen = Wert
					Case 18
						a.Klima.Tau_Feucht_Innen = Wert
					Case 19
						a.Klima.Tau_Feucht_Aussen = Wert
					Case 20
						a.Klima.Tau_Dauer = Wert
				End Select
			Case "S1" ' Schichtaufbau 1.
				' The build-up number taken from the type code is passed third and the layer
				' number fourth.
				Dim SNr As Single = 1
				Datensatz_Lesen_Bauteilaufbauten_Schichtaufbau(Wert, LaufendeNr, SNr, SchichtNr)
			Case "S2" ' Schichtaufbau 2.
				Dim SNr As Single = 2
				Datensatz_Lesen_Bauteilaufbauten_Schichtaufbau(Wert, LaufendeNr, SNr, SchichtNr)
			Case "S3" ' Schichtaufbau 3.
				Dim SNr As Single = 3
				Datensatz_Lesen_Bauteilaufbauten_Schichtaufbau(Wert, LaufendeNr, SNr, SchichtNr)
			Case "S4" ' Schichtaufbau 4.
				Dim SNr As Single = 4
				Datensatz_Lesen_Bauteilaufbauten_Schichtaufbau(Wert, LaufendeNr, SNr, SchichtNr)
		End Select
	End Sub

	''' <summary>Funktion zum Lesen einer Schicht eines Schichtaufbaus.</summary>
	''' <param name="Wert">Enthält den Wert des zu bestimmenden speicherfähigen Objekts.</param>
	''' <param name="LaufendeNr">Nummer des Werts: 1 Material, 2 Dichte, 3 Lambda, 4 CWirk, 5 Dicke,
	''' 6 Muster, 7 MueMin, 8 MueMax; other numbers are ignored.</param>
	''' <param name="SNr">Schichtbereich 1 bis 4.</param>
	''' <param name="SchichtNr">Schicht 1 bis 15 des Schichtbereichs.</param>
	Private Sub Datensatz_Lesen_Bauteilaufbauten_Schichtaufbau(ByVal Wert As String, ByVal LaufendeNr As Single, ByVal SNr As Single, ByVal SchichtNr As Single)
		Select Case LaufendeNr
			Case 1
				a.Schichtaufbau(SNr, SchichtNr).Material = Wert
			Case 2
				a.Schichtaufbau(SNr, SchichtNr).Dichte = Wert
			Case 3
				a.Schichtaufbau(SNr, SchichtNr).Lambda = Wert
			Case 4
				a.Schichtaufbau(SNr, SchichtNr).CWirk = Wert
			Case 5
				a.Schichtaufbau(SNr, SchichtNr).Dicke = Wert
			Case 6
				a.Schichtaufbau(SNr, SchichtNr).Muster = Wert
			Case 7
				a.Schichtaufbau(SNr, SchichtNr).MueMin = Wert
			Case 8
				a.Schichtaufbau(SNr, SchichtNr).MueMax = Wert
		End Select
	End Sub

	''' <summary>Funktion zum Bauteilaufbau speichern.</summary>
	''' <remarks>Diese Funktion schreibt einen, mit den globalen Variablen beschriebenen, Bauteilaufbau in eine 
	''' XML-Datei. Es wird die Methode ohne Rückgabewert nach Abschluß verwendet (Sub). Dem Benutzer wird ein Datei-Dialog zur Verfügung 
	''' gestellt, um den Namen der Datei anzupassen und um das Verzeichnis festzulegen. Die Datei wird in XML-Format gespeichert, analog 
	''' zur Revit-Datei. Die Datei wird vorrangig für die direkte Kopplung mit Revit geschaffen. Die Vorteile liegen aber in der Übertragung 
	''' der Daten an andere Programmierer.</remarks>
	Private Sub Bauteil_Speichern_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Bauteil_Speichern.Click
		Dim FD_Save_Bauteilaufbau As SaveFileDialog           ' Erzeugt Dialog zum Speichern einer Datei
		FD_Save_Bauteilaufbau = New SaveFileDialog()                                      'Öffnet den Speicherdialog.
		FD_Save_Bauteilaufbau.InitialDirectory = VB_Pfad_Bauteil                 ' Gibt den Anfangspfad an
		FD_Save_Bauteilaufbau.AddExtension = True                                      ' Dialogbox fügt automatisch Dateiendung, falls der Benutzer keine gewhlt wird.
		FD_Save_Bauteilaufbau.CheckPathExists = True                                   ' Prüft, ob der Pfad vorhanden ist.
		FD_Save_Bauteilaufbau.CreatePrompt = False                                     ' Prüft, ob die Datei existiert. Benutzer ist aufgefordert, die Datei anzulegen.
		FD_Save_Bauteilaufbau.OverwritePrompt = True                                 ' Abfrage des Programms, ob die Datei schon existiert.
		FD_Save_Bauteilaufbau.ValidateNames = True                                    ' Prüft, ob die Zeichen akzeptabel sind. Hier im Bereich Win32 (Dateinamen).
		FD_Save_Bauteilaufbau.ShowHelp = False                                        ' Hilft-Knopf
		FD_Save_Bauteilaufbau.DefaultExt = "RBT"                                      ' Dateiendung des Programms wird automatisch angefügt.
		FD_Save_Bauteilaufbau.FileName = "Bauteilaufbau.RBT".ToString()         ' Name der Datei.
		FD_Save_Bauteilaufbau.Filter = "Bauteilaufbau|*.RBT"                          ' Filter, der den Standard angibt.
		FD_Save_Bauteilaufbau.FilterIndex = 1                                          ' Zu verwendender Filter
		FD_Save_Bauteilaufbau.Title = "Bauteilaufbau speichern"                 ' Titel des Dialogs.
		If FD_Save_Bauteilaufbau.ShowDialog = Windows.Forms.DialogResult.OK Then
			' Die Funktion zum Bauteilaufbau speichern wird aufgerufen
			Dim xTW As XmlTextWriter                                    'Erzeugt Instanz.
			' Encoding.Default is the system ANSI code page. The writer names it in the XML
			' declaration, and XmlTextReader decodes the file by that declaration when
			' loading.
			xTW = New XmlTextWriter(FD_Save_Bauteilaufbau.FileName, System.Text.Encoding.Default)
			xTW.WriteStartDocument()        ' Start des Dokuments für die XML-Datei.
			' The reader only uses element names that carry text, so the root name is not
			' checked when loading.
			xTW.WriteStartElement("Referenzbauteil")        ' Elternknoten
			Bauteilaufbauten_XML_Speichern(xTW)
			xTW.WriteEndElement()
			xTW.WriteEndDocument() 'Dokument schließen
			' Close flushes the buffered output; the file is incomplete until then.
			xTW.Close()
		Else
			'Es ist kein Pfad vorhanden.
		End If
	End Sub

	''' <summary>
	''' Writes the build-up in a as one element per value, keyed "RB-1-00-0-n-Name" for the
	''' build-up values and "RB-1-Sb-s-n-Name" for value n of layer s in region b, the keys that
	''' Datensatz_Bauteilaufbauten_Lesen_Neu reads back. Empty layer slots are not written.
	''' </summary>
	Private Sub Bauteilaufbauten_XML_Speichern(ByVal XML As XmlWriter)
		XML_Schreiben(XML, "RB-1-00-0-1-Bezeichnung", a.Bezeichnung)
		XML_Schreiben(XML, "RB-1-00-0-3-UWert", CStr(a.UWert))
		XML_Schreiben(XML, "RB-1-00-0-4-Typ", CStr(a.Typ))
		XML_Schreiben(XML, "RB-1-00-0-5-RSI", CStr(a.RSIWert))
		XML_Schreiben(XML, "RB-1-00-0-6-RSE", CStr(a.RSEWert))
		XML_Schreiben(XML, "RB-1-00-0-7-Prozent", CStr(a.Prozent(2)))
		XML_Schreiben(XML, "RB-1-00-0-8-Prozent", CStr(a.Prozent(3)))
		XML_Schreiben(XML, "RB-1-00-0-9-Prozent", CStr(a.Prozent(4)))
		XML_Schreiben(XML, "RB-1-00-0-11-Dunst_Temp_Innen", CStr(a.Klima.Dunst_Temp_Innen))
		XML_Schreiben(XML, "RB-1-00-0-12-Dunst_Temp_Aussen", CStr(a.Klima.Dunst_Temp_Aussen))
		XML_Schreiben(XML, "RB-1-00-0-13-Dunst_Feucht_Innen", CStr(a.Klima.Dunst_Feucht_Innen))
		XML_Schreiben(XML, "RB-1-00-0-14-Dunst_Feucht_Aussen", CStr(a.Klima.Dunst_Feucht_Aussen))
		XML_Schreiben(XML, "RB-1-00-0-15-Dunst_Dauer", CStr(a.Klima.Dunst_Dauer))
		XML_Schreiben(XML, "RB-1-00-0-16-Tau_Temp_Innen", CStr(a.Klima.Tau_Temp_Innen))
		XML_Schreiben(XML, "RB-1-00-0-17-Tau_Temp_Aussen", CStr(a.Klima.Tau_Temp_Aussen))
		XML_Schreiben(XML, "RB-1-00-0-18-Tau_Feucht_Innen", CStr(a.Klima.Tau_Feucht_Innen))
		XML_Schreiben(XML, "RB-1-00-0-19-Tau_Feucht_Aussen", CStr(a.Klima.Tau_Feucht_Aussen))
		XML_Schreiben(XML, "RB-1-00-0-20-Tau_Dauer", CStr(a.Klima.Tau_Dauer))
		For b As Integer = 1 To 4
			For s As Integer = 1 To 15
				If a.Schichtaufbau(b, s).Material <> "" Then
					Dim k As String = "RB-1-S" & b & "-" & s & "-"
					XML_Schreiben(XML, k & "1-Material", a.Schichtaufbau(b, s).Material)
					XML_Schreiben(XML, k & "2-Dichte", CStr(a.Schichtaufbau(b, s).Dichte))
					XML_Schreiben(XML, k & "3-Lambda", CStr(a.Schichtaufbau(b, s).Lambda))
					XML_Schreiben(XML, k & "4-CWirk", CStr(a.Schichtaufbau(b, s).CWirk))
					XML_Schreiben(XML, k & "5-Dicke", CStr(a.Schichtaufbau(b, s).Dicke))
					XML_Schreiben(XML, k & "6-Muster", CStr(a.Schichtaufbau(b, s).Muster))
					XML_Schreiben(XML, k & "7-MueMin", CStr(a.Schichtaufbau(b, s).MueMin))
					XML_Schreiben(XML, k & "8-MueMax", CStr(a.Schichtaufbau(b, s).MueMax))
				End If
			Next
		Next
	End Sub

	''' <summary>Unterfunktion schreibt einen Knoten in die XML-Datei.</summary>
	Sub XML_Schreiben(ByVal XML As XmlWriter, ByVal name As String, ByVal Wert As String)
		XML.WriteStartElement(name)
		' Each value is written as its own element named by the key. "<" and ">" are swapped
		' out by ReplaceX before XmlWriter escapes the rest.
		XML.WriteString(ReplaceX(Wert, True))
		XML.WriteEndElement()
	End Sub
	''' <summary>
	''' Richtung True turns "&lt;" into "'" and "&gt;" into "´" for writing, and False turns
	''' them back on reading. A value that already contains "'" or "´" therefore comes back with
	''' "&lt;" or "&gt;" in its place. Declared without a return type, so it returns Object and
	''' callers convert with CStr.
	''' </summary>
	Public Function ReplaceX(ByVal Wert As String, ByVal Richtung As Boolean)
		Const Zurueck As Boolean = True
		Const Hin As Boolean = False
		Select Case Richtung
			Case Hin : Wert = Replace(Wert, "'", "<") : Wert = Replace(Wert, "´", ">")
			Case Zurueck : Wert = Replace(Wert, "<", "'") : Wert = Replace(Wert, ">", "´")
		End Select
		Return Wert
	End Function

#End Region

#Region "Funktion zur Definition der Hatch-Muster"
	''' <summary>Definition der Hintergrundfarbe der Schraffur.</summary>
	''' <param name="Schraffurnummer">Enthält die Nummer der Schraffur.</param>
	''' <returns>Farbe des Hintergrunds.</returns>
	''' <remarks>Alte Regelung von 0 bis 21.</remarks>
	Public Function Funktion_Hatch_FillColor(ByVal Schraffurnummer As Integer) As System.Drawing.Color
		' Numbers without a case (2 to 9, 80 to 100, above 103) give Transparent.
		' Funktion_Hatch_BackColor and Funktion_Hatch_Style use the same numbering, so a new
		' number has to be added to all three.
		Dim FC As System.Drawing.Color = System.Drawing.Color.Transparent
		Select Case Schraffurnummer
			Case Is = 0 : FC = System.Drawing.Color.White               ' Luft
			Case Is = 1 : FC = System.Drawing.Color.White               ' Säge-Profil
			Case Is = 10 : FC = System.Drawing.Color.Gray                ' Quer-Kreuz-Schraffur 70%
			Case Is = 11 : FC = System.Drawing.Color.Gray                ' Quer-3D-Schraffur
			Case Is = 12 : FC = System.Drawing.Color.Gray                ' Querschraffur 70%
			Case Is = 13 : FC = System.Drawing.Color.Gray                ' Steinwolle
			Case Is = 14 : FC = System.Drawing.Color.Gray                ' Kalksandstein
			Case Is = 15 : FC = System.Drawing.Color.Gray                ' Opalplatte
			Case Is = 16 : FC = System.Drawing.Color.Gray                ' Gasbetonblöcke
			Case Is = 17 : FC = System.Drawing.Color.Gray                ' STB/Stahlbeton
			Case Is = 18 : FC = System.Drawing.Color.Gray                ' Putz/Mauerwerk
			Case Is = 19 : FC = System.Drawing.Color.Gray                ' Beton
			Case Is = 20 : FC = System.Drawing.Color.Gray                ' Tondachziegel (D-P-Deutsches Profil)
			Case Is = 21 : FC = System.Drawing.Color.Gray                ' Tondachziegel (D-P-Seitliches Deutsches Profil)
			Case 22 To 29 : FC = System.Drawing.Color.Gray                ' Tondachziegel
			Case Is = 30 : FC = System.Drawing.Color.Gray                ' Tondachziegel (EZ-Einfalz-Profil)
			Case Is = 31 : FC = System.Drawing.Color.Gray                ' Steildachziegel 89
			Case Is = 32 : FC = System.Drawing.Color.Gray                ' HLz20_OZ1_30
			Case Is = 33 : FC = System.Drawing.Color.Gray                ' HLz20_OZ2
			Case Is = 34 : FC = System.Drawing.Color.Gray                ' HLz20_OZ2_KZ
			Case Is = 35 : FC = System.Drawing.Color.Gray                ' HLz25_OZ1_30
			Case Is = 36 : FC = System.Drawing.Color.Gray                ' Hlz25_OZ2
			Case Is = 37 : FC = System.Drawing.Color.Gray                ' HLz25_OZ2_KZ
			Case Is = 38 : FC = System.Drawing.Color.Gray                ' HLz30_OZ1_30
			Case Is = 39 : FC = System.Drawing.Color.Gray                ' HLz30_OZ2
			Case Is = 40 : FC = System.Drawing.Color.Gray                ' HLz30_OZ2_KZ
			Case Is = 41 : FC = System.Drawing.Color.Gray                ' HLz36_OZ1_30
			Case Is = 42 : FC = System.Drawing.Color.Gray                ' HLz36_OZ2
			Case Is = 43 : FC = System.Drawing.Color.Gray                ' HLz36_OZ2_KZ
			Case Is = 44 : FC = System.Drawing.Color.Gray                ' HLz42_OZ1_30
			Case Is = 45 : FC = System.Drawing.Color.Gray               ' HLz42_OZ2
			Case Is = 46 : FC = System.Drawing.Color.Gray                ' HLz42_OZ2_KZ
			Case Is = 47 : FC = System.Drawing.Color.Gray                ' HLz49_OZ1_30
			Case Is = 48 : FC = System.Drawing.Color.Gray                 ' HLz49_OZ2
			Case Is = 49 : FC = System.Drawing.Color.Gray                ' HLz49_OZ2_KZ
			Case Is = 50 : FC = System.Drawing.Color.White                ' KSL025_OZ1_30
			Case Is = 51 : FC = System.Drawing.Color.White               ' KSL025_OZ2
			Case Is = 52 : FC = System.Drawing.Color.White               ' KSL025_OZ2_KZ
			Case Is = 53 : FC = System.Drawing.Color.White               ' KSL030_OZ1_30
			Case Is = 54 : FC = System.Drawing.Color.White                 ' KSL030_OZ2
			Case Is = 55 : FC = System.Drawing.Color.White                ' KSL030_OZ2_KZ
			Case Is = 56 : FC = System.Drawing.Color.White                ' KSL036_OZ1_30
			Case Is = 57 : FC = System.Drawing.Color.White                ' KSL036_OZ2
			Case Is = 58 : FC = System.Drawing.Color.White                ' KSL036_OZ2_KZ
			Case Is = 59 : FC = System.Drawing.Color.White                ' KSL042_OZ1_30
			Case Is = 60 : FC = System.Drawing.Color.Gray                ' KSL042_OZ2
			Case Is = 61 : FC = System.Drawing.Color.Gray                ' KSL042_OZ2_KZ
			Case Is = 62 : FC = System.Drawing.Color.Gray                ' KSL049_OZ1_30
			Case Is = 63 : FC = System.Drawing.Color.Gray                ' KSL049_OZ2
			Case Is = 64 : FC = System.Drawing.Color.Gray                ' KSL049_OZ2_KZ
			Case Is = 65 : FC = System.Drawing.Color.Gray                ' HLzLzAl_OZ1_30
			Case Is = 66 : FC = System.Drawing.Color.Gray                ' HLzLzAl_OZ2
			Case Is = 67 : FC = System.Drawing.Color.Gray                ' HLzLzAl_OZ2_KZ
			Case Is = 68 : FC = System.Drawing.Color.Gray                ' HLzPor_OZ1_30
			Case Is = 69 : FC = System.Drawing.Color.Gray                ' HLzPor_OZ2
			Case Is = 70 : FC = System.Drawing.Color.White                ' HLzPor_OZ2_KZ
			Case Is = 71 : FC = System.Drawing.Color.White                ' PorRait_OZ1_30
			Case Is = 72 : FC = System.Drawing.Color.White                ' PorRait_OZ2
			Case Is = 73 : FC = System.Drawing.Color.White                ' PorRait_OZ2_KZ
			Case Is = 74 : FC = System.Drawing.Color.White                ' Ra08_OZ1_30
			Case Is = 75 : FC = System.Drawing.Color.White                ' Ra08_OZ2
			Case Is = 76 : FC = System.Drawing.Color.White               ' Ra08_OZ2_KZ
			Case Is = 77 : FC = System.Drawing.Color.White                ' PtMz_OZ1_30
			Case Is = 78 : FC = System.Drawing.Color.White                ' PtMz_OZ2
			Case Is = 79 : FC = System.Drawing.Color.White               ' PtMz_OZ2_KZ
			' 101 to 103 stand for build-ups S1 to S4 rather than materials.
			Case Is = 101 : FC = System.Drawing.Color.WhiteSmoke        ' Bauteil S1 und S2
			Case Is = 102 : FC = System.Drawing.Color.Transparent        ' Bauteil S3 und S4 Anpassung
			Case Is = 103 : FC = System.Drawing.Color.Transparent        ' Bauteil S3 und S4 Anpassung nicht
			Case Else : FC = System.Drawing.Color.Transparent
		End Select
		Return FC
	End Function

	''' <summary>Definition der Vordergrundfarbe der Schraffur.</summary>
	''' <param name="Schraffurnummer">Enthält die Nummer der Schraffur.</param>
	''' <returns>Farbe des Vordergrunds.</returns>
	Public Function Funktion_Hatch_BackColor(ByVal Schraffurnummer) As System.Drawing.Color
		Dim BC As System.Drawing.Color = System.Drawing.Color.Transparent
		' The parameter has no type, so the comparisons below are late-bound, and Option
		' Strict must stay off for them to compile.
		Dim KOSNr1 As Object
		KOSNr1 = Schraffurnummer
		If KOSNr1 = 0 OrElse KOSNr1 = 1 Then
			BC = System.Drawing.Color.WhiteSmoke
		ElseIf KOSNr1 = 10 OrElse KOSNr1 = 12 OrElse _
			KOSNr1 = 13 OrElse KOSNr1 = 14 OrElse _
			KOSNr1 = 17 OrElse KOSNr1 = 18 OrElse _
			KOSNr1 = 19 Then
			BC = System.Drawing.Color.WhiteSmoke
		ElseIf KOSNr1 = 11 Then
			BC = System.Drawing.Color.LightGoldenrodYellow   ' Quer-3D-Schraffur
		ElseIf KOSNr1 = 15 OrElse KOSNr1 = 16 Then
			BC = System.Drawing.Color.LightPink
		ElseIf KOSNr1 >= 20 AndAlso KOSNr1 <= 29 Then
			BC = System.Drawing.Color.LightGray
			' Tondachziegel
		ElseIf KOSNr1 >= 30 AndAlso KOSNr1 <= 39 Then
			BC = System.Drawing.Color.LightGreen
		ElseIf KOSNr1 >= 40 AndAlso KOSNr1 <= 49 Then
			BC = System.Drawing.Color.LightGray
		ElseIf KOSNr1 >= 50 AndAlso KOSNr1 <= 59 Then
			BC = System.Drawing.Color.LightGray
		ElseIf KOSNr1 >= 60 AndAlso KOSNr1 <= 69 Then
			BC = System.Drawing.Color.LightGoldenrodYellow
			' Porenziegel
		ElseIf KOSNr1 >= 70 AndAlso KOSNr1 <= 79 Then
			BC = System.Drawing.Color.Khaki
			' Bauteile S1 und S2
		ElseIf KOSNr1 = 101 Then
			BC = System.Drawing.Color.WhiteSmoke
			' Bauteile S3 und S4
		ElseIf KOSNr1 = 102 Then
			BC = System.Drawing.Color.LightSkyBlue   ' Bauteile S3 und S4 (kann überschrieben werden.
			' Bauteile S3 und S4 mit Anpassung.
		ElseIf KOSNr1 = 103 Then
			BC = System.Drawing.Color.LightPink
		Else
			BC = System.Drawing.Color.Transparent
		End If
		Return BC
	End Function

	''' <summary>Definition der verwendeten Schraffur-art.</summary>
	''' <param name="Schraffurnummer">Enthält die Nummer der Schraffur.</param>
	''' <returns>Schraffurstil.</returns>
	Public Function Funktion_Hatch_Style(ByVal Schraffurnummer) As System.Drawing.Drawing2D.HatchStyle
		' Percent05 is the result for unknown numbers, the same as for 0, 1 and 101.
		Dim HS As System.Drawing.Drawing2D.HatchStyle = HatchStyle.Percent05
		Dim KOSNr1 As Object
		KOSNr1 = Schraffurnummer
		If KOSNr1 = 0 OrElse KOSNr1 = 1 Then
			HS = HatchStyle.Percent05     ' Luft
		ElseIf KOSNr1 = 10 OrElse KOSNr1 = 12 OrElse _
			KOSNr1 = 13 OrElse KOSNr1 = 14 OrElse _
			KOSNr1 = 17 OrElse KOSNr1 = 18 OrElse _
			KOSNr1 = 19 Then
			HS = HatchStyle.BackwardDiagonal   ' Beton
		ElseIf KOSNr1 = 11 Then
			HS = HatchStyle.BackwardDiagonal   ' Quer-3D-Schraffur
		ElseIf KOSNr1 = 15 OrElse KOSNr1 = 16 Then
			HS = HatchStyle.BackwardDiagonal   ' Beton
		ElseIf KOSNr1 >= 20 AndAlso KOSNr1 <= 29 Then
			HS = HatchStyle.Divot   ' Tondachziegel
		ElseIf KOSNr1 >= 30 AndAlso KOSNr1 <= 39 Then
			HS = HatchStyle.DiagonalCross
		ElseIf KOSNr1 >= 40 AndAlso KOSNr1 <= 49 Then
			HS = HatchStyle.Horizontal
		ElseIf KOSNr1 >= 50 AndAlso KOSNr1 <= 59 Then
			HS = HatchStyle.Wave
		ElseIf KOSNr1 >= 60 AndAlso KOSNr1 <= 69 Then
			HS = HatchStyle.ZigZag
			' Porenziegel
		ElseIf KOSNr1 >= 70 AndAlso KOSNr1 <= 79 Then
			HS = HatchStyle.ZigZag
		ElseIf KOSNr1 = 101 Then
			HS = HatchStyle.Percent05     ' kein schraffieren, nur hintegrundschraffur
		ElseIf KOSNr1 = 102 Then
			' 102 and 103 share Percent70 and differ only in their colours.
			HS = HatchStyle.Percent70
		ElseIf KOSNr1 = 103 Then
			HS = HatchStyle.Percent70
		Else
			HS = HatchStyle.Percent05
		End If
		Return HS
	End Function
#End Region

	''' <summary>Struktur für alle Klimabedingungen aus dem Revit Projekt.</summary>
	Public Structure VarKlimaBedingungen
		''' <summary>Eintrag:[Taupunkt-Temperaturbereich-Innen](Klimabedingung)</summary>
		Dim Tau_Temp_Innen As Single
		''' <summary>Eintrag:[Taupunkt-Temperaturbereich-Aussen](Klimabedingung)</summary>
		Dim Tau_Temp_Aussen As Single
		''' <summary>Eintrag:[Taupunkt-Feuchte-Innen](Klimabedingung)</summary>
		Dim Tau_Feucht_Innen As Single
		''' <summary>Eintrag:[Taupunkt-Feuchte-Aussen](Klimabedingung)</summary>
		Dim Tau_Feucht_Aussen As Single
		''' <summary>Eintrag:[Taupunkt-Dauer](Klimabedingung)</summary>
		Dim Tau_Dauer As Single
		''' <summary>Eintrag:[Dunst-Temp-Innen](Klimabedingung)</summary>
		Dim Dunst_Temp_Innen As Single
		''' <summary>Eintrag:[Dunst-Temp-Aussen](Klimabedingung)</summary>
		Dim Dunst_Temp_Aussen As Single
		''' <summary>Eintrag:[Dunst-Feuchte-Innen](Klimabedingung)</summary>
		Dim Dunst_Feucht_Innen As Single
		''' <summary>Eintrag:[Dunst-Feuchte-Aussen](Klimabedingung)</summary>
		Dim Dunst_Feucht_Aussen As Single
		''' <summary>Eintrag:[Dunst-Dauer](Klimabedingung)</summary>
		Dim Dunst_Dauer As Single
	End Structure

	''' <summary>
	''' Holds one build-up as read from a file. Prozent and Schichtaufbau start as Nothing and
	''' must be sized before use.
	''' </summary>
	Public Structure VarSE
		''' <summary>Eintrag:[Bezeichnung](Projektdaten)</summary>
		Dim Bezeichnung As String
		''' <summary>Eintrag:[Typ](Projektdaten)</summary>
		Dim Typ As Single
		''' <summary>Eintrag:[UWert](Projektdaten)</summary>
		Dim UWert As Single
		''' <summary>Eintrag:[RseWert](Projektdaten)</summary>
		Dim RSEWert As Single
		''' <summary>Eintrag:[RsiWert](Projektdaten)</summary>
		Dim RSIWert As Single
		''' <summary>Eintrag:[Prozent(1,2,3,4,5](Projektdaten)</summary>
		Dim Prozent() As Single
		''' <summary>Eintrag:[Schicht(1,2,3,4,5](Projekdaten)</summary>
		Dim Schichtaufbau(,) As VarSchichtaufbau
		''' <summary>Eintrag:[Klima](Projekdaten)</summary>
		Dim Klima As VarKlimaBedingungen
	End Structure
End Class
