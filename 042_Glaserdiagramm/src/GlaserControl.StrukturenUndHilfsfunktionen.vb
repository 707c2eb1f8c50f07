Option Explicit On 

Imports System.Drawing
Imports Microsoft.VisualBasic

Partial Public Class GlaserControl
    Inherits System.Windows.Forms.UserControl

#Region "Globale Verwendete Strukturen"

#Region "TypBauteil"

    Public Structure VarBauteil
        Public Bauvorhaben As String

        'Arbeitsjournalfom
        Public Buerozeile As String
        Public DatenPfad As String
        ''Bauteil.Datenpfad

        'Bauteil.RSI-Wert
        Public RSI As Single
        'Bauteil.RSE-Wert
        Public RSE As Single
        'Bauteil.U-Wert
        Public UWert As Single

        'Varianten Variante.Temp_Tau_Innen
        Public Tau_Temp_Innen As Single
        'Variante.Temp_Tau_Aussen
        Public Tau_Temp_Aussen As Single
        'Variante.Feuchte_Tau_Innen
        Public Tau_Feucht_Innen As Single
        'Variante.Feuchte_Tau_Aussen
        Public Tau_Feucht_Aussen As Single
        'Variante.Dauer_Tau
        Public Tau_Dauer As Single

        'Variante.Temp_Dunst_Aussen
        Public Dunst_Temp_Aussen As Single
        'Variante.Temp_Dunst_Innen
        Public Dunst_Temp_Innen As Single
        'Variante.Temp_Dunst_Dach
        Public Dunst_Temp_Dach As Single
        'Variante.Temp_Dunst_Dach
        Public Dunst_Temp_Dach_Ja As Single
        'Variante.Feucht_Dunst_Aussen
        Public Dunst_Feucht_Aussen As Single
        'Variante.Feucht_Dunst_Innen
        Public Dunst_Feucht_Innen As Single
        'Variante.Dauer_Dunst
        Public Dunst_Dauer As Single

        ''' <summary>
        ''' Arrays in a Structure are reference fields. Assigning a VarBauteil copies only the
        ''' references, so both copies share the same layer values. The arrays are Nothing until a
        ''' ReDim sizes them.
        ''' </summary>
        Public Bezeichnung() As String
        Public Dichte() As Single
        Public Dicke() As Single
        Public Lambda() As Single
        Public Mue_Min() As Single
        Public Mue_Max() As Single
        ''' <summary>
        ''' Single matches the parameter type of FunktionHatch. A code that none of its cases lists
        ''' is drawn transparent.
        ''' </summary>
        Public Schraffur() As Single

        Public Prozent As Single
        Public Typ As String
        Public Schichtbereich As String


    End Structure

#End Region

#Region "TypAuswertung"
    ''' <summary>
    ''' As in VarBauteil, copying this structure shares its arrays with the copy, and each array is
    ''' Nothing until it is sized.
    ''' </summary>
    Public Structure VarAuswertung
        'Tauperiode
        Public Temperatur() As Single
        Public Lambda() As Single
        Public Temp() As Single
        Public Dampf() As Single

        'Verdunstungsperiode
        Public Dampf_Dunst() As Single
        Public Temp_Dunst() As Single
        Public Lambda_Dunst() As Single
    End Structure
#End Region

#Region "TypErgebnis"
    ''' <summary>Ergebnisse der  Tauwasserberechnungen</summary>
    Public Structure VarErgebnis
        Public Fall As String
        Public Tauwasser_gi As Single
        Public Tauwasser_ge As Single
        Public Tauwasser_m_W_T As Single
        Public Verdunstung_gi As Single
        Public Verdunstung_ge As Single
        Public Verdunstung_m_W_V As Single
        Public Ergebnis As String
    End Structure
#End Region

#End Region

#Region "Textfelder für numerische Eingaben"

    ''' <summary>
    ''' Each call toggles the selection. With nothing selected, the whole text is selected.
    ''' Otherwise the caret moves to the end and the selection is dropped. sender is late-bound and
    ''' must offer SelectedText, SelectAll and Select.
    ''' </summary>
    Private Sub Textfelder_Markieren(ByVal sender As Object, ByVal e As System.EventArgs)
        With sender
            If .SelectedText.Length = 0 Then
                .SelectAll()
            Else : .Select(.Text.Length, 0)
            End If
        End With
    End Sub

    Private Sub Textfelder_pruefen(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' sender is late-bound, so any control that offers Text, TextLength, SelectionLength and
        ' AppendText works here. A control without these members fails at run time.
        With sender
            ' 44 is the comma and 46 the period, and both are handled as the decimal comma. 48 To
            ' 57 are the digits and 8 is Backspace. Every other key is swallowed, the minus sign
            ' included, so a negative value cannot be typed into a field that uses this handler.
            Select Case Asc(e.KeyChar)
                Case 44, 46
                    ' Once the text holds a comma, any further separator is rejected. When the
                    ' field is empty or fully selected, the key is replaced by "0," so a value
                    ' never starts with the separator. In any other case the key is turned into a
                    ' comma, so a period never reaches the text.
                    If InStr(.Text, ",") < 1 Then
                        If .textLength = 0 Or .Selectionlength = .TextLength Then
                            ' The text is cleared first so that "0," replaces the whole selection,
                            ' because AppendText only adds at the end.
                            If .Selectionlength > 0 Then .Text = ""
                            .Appendtext("0,")
                            e.Handled = True
                        Else : e.KeyChar = ","c
                        End If
                    Else : e.Handled = True
                    End If
                Case 48 To 57
                Case 8
                Case Else : e.Handled = True
            End Select
        End With
    End Sub

#End Region

#Region "Funktionen für Begrenzen der Wertebereiche in den Textfeldern"
    ''Funktionen für Begrenzen der Wertebereiche in den Textfeldern

    ''Funktion für Zwischenwertberechnung, startwert immer oben, also großer Wert
    Public Function Druck_Korr(ByVal Startwert, ByVal Endwert, _
        ByVal Restbreite, ByVal Breite) As Single
        ' Linear interpolation: Breite = 0 gives Startwert and Breite = Restbreite gives Endwert.
        ' With Startwert 2340, Endwert 600, Restbreite 10 and Breite 2.5 the result is 2340 - 1740
        ' * 0.25 = 1905. Restbreite must not be zero. The parameters are untyped Objects, so the
        ' arithmetic is late-bound and only the result is converted to Single.
        Druck_Korr = CSng(Startwert - (Startwert - Endwert) * (Breite / Restbreite))
    End Function

    ''' <summary>Ermittlung des Sättigungsdampfdruckes PS in [Pa]
    ''' durch Interpolation aus Tabelle 5, DIN 4108-3 Seite 10
    ''' </summary>
    ''' <param name="Wert_Temp">Eingelesene Temperatur innerhalb
    ''' eines Temperaturabschnittes in Grad celsius (°C)</param>
    ''' <returns>Sättigungsdampfdruck in Pa</returns>
    ''' <remarks>Temperaturen bis 30.9 °C und nach unten bis 
    ''' -20.9 °C abgedeckt (weitere Temperaturbereiche möglich)
    '''</remarks>
    Public Function Wert_DampfDruck(ByVal Wert_Temp As Single) As Single
        'Temp und Dampfdruck bereiche 30.00 °C - 30.9 °C

        'Variablen definieren
        Dim x1, x2, y1, y2 As Single

        ' The cases are tried top to bottom and the first match wins, so a whole-degree boundary
        ' such as 20 falls into the bin above it ("20 To 21"). Both neighbouring bins hold the
        ' same pressure at that point, so the result has no jump at any boundary.
        Select Case Wert_Temp
            ' Above 30.9 °C and below -20.9 °C the limits become x 0..1 and y 0..0, so the
            ' function returns 0 Pa instead of raising an error. No temperature inside the table
            ' yields 0, so a 0 here means the input was out of range.
            Case Is > 30.9  'Bereich nicht abgedeckt
                x1 = 0F
                x2 = 1.0F
                y1 = 0F
                y2 = 0F
            ' This bin is also 0.9 K wide. For 30.45 °C the result is 4244 + 0.5 * 225 = 4356.5
            ' Pa.
            Case 30 To 30.9
                'Vorgabelimite für x festlegen
                x1 = 30.0F
                x2 = 30.9F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5)
                y1 = 4244.0F
                y2 = 4469.0F
                'Andere Aufteilung für Uebergang zwischen den europaeischen und aussereuropaeischenBereichen
            Case 29 To 30 'Außereuropäischer Bereich
                'Vorgabelimite für x festlegen
                x1 = 29.0F
                x2 = 30.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5)
                y1 = 4006.0F
                y2 = 4244.0F
            Case 28 To 29  'Temp und Dampfdruck bereiche 29.00 °C - 28.00 °C
                'Vorgabelimite für x festlegen
                x1 = 28.0F
                x2 = 29.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 3781.0F
                y2 = 4006.0F
            Case 27 To 28  'Temp und Dampfdruck bereiche 28.00 °C - 27.00 °C
                'Vorgabelimite für x festlegen
                x1 = 27.0F
                x2 = 28.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 3566.0F
                y2 = 3781.0F
            Case 26 To 27  'Temp und Dampfdruck bereiche 27.00 °C - 26.00 °C
                'Vorgabelimite für x festlegen
                x1 = 26.0F
                x2 = 27.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 3362.0F
                y2 = 3566.0F
            Case 25 To 26  'Temp und Dampfdruck bereiche 26.00 °C - 25.00 °C
                'Vorgabelimite für x festlegen
                x1 = 25.0F
                x2 = 26.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5)
                y1 = 3169.0F
                y2 = 3362.0F
            Case 24 To 25  'Temp und Dampfdruck bereiche 25.00 °C - 24.00 °C
                'Vorgabelimite für x festlegen
                x1 = 24.0F
                x2 = 25.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5)
                y1 = 2985.0F
                y2 = 3169.0F
            Case 23 To 24  'Temp und Dampfdruck bereiche 24.00 °C - 23.00 °C
                'Vorgabelimite für x festlegen
                x1 = 23.0F
                x2 = 24.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5)
                y1 = 2810.0F
                y2 = 2985.0F
            Case 22 To 23  'Temp und Dampfdruck bereiche 23.00 °C - 22.00 °C
                'Vorgabelimite für x festlegen
                x1 = 22.0F
                x2 = 23.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 2645.0F
                y2 = 2810.0F
            Case 21 To 22  'Temp und Dampfdruck bereiche 22.00 °C - 21.00 °C
                'Vorgabelimite für x festlegen
                x1 = 21.0F
                x2 = 22.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 2487.0F
                y2 = 2645.0F
            Case 20 To 21  'Temp und Dampfdruck bereiche 21.00 °C - 20.00 °C
                'Vorgabelimite für x festlegen
                x1 = 20.0F
                x2 = 21.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 2340.0F
                y2 = 2487.0F
            Case 19 To 20  'Temp und Dampfdruck bereiche 20.00 °C - 19.00 °C
                'Vorgabelimite für x festlegen
                x1 = 19.0F
                x2 = 20.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 2197.0F
                y2 = 2340.0F
            Case 18 To 19  'Temp und Dampfdruck bereiche 19.00 °C - 18.00 °C
                'Vorgabelimite für x festlegen
                x1 = 18.0F
                x2 = 19.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 2065.0F
                y2 = 2197.0F
            Case 17 To 18  'Temp und Dampfdruck bereiche 18.00 °C - 17.00 °C
                'Vorgabelimite für x festlegen
                x1 = 17.0F
                x2 = 18.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1937.0F
                y2 = 2065.0F
            Case 16 To 17  'Temp und Dampfdruck bereiche 17.00 °C - 16.00 °C
                'Vorgabelimite für x festlegen
                x1 = 16.0F
                x2 = 17.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1818.0F
                y2 = 1937.0F
            Case 15 To 16  'Temp und Dampfdruck bereiche 16.00 °C - 15.00 °C
                'Vorgabelimite für x festlegen
                x1 = 15.0F
                x2 = 16.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1706.0F
                y2 = 1818.0F
            Case 14 To 15  'Temp und Dampfdruck bereiche 15.00 °C - 14.00 °C
                'Vorgabelimite für x festlegen
                x1 = 14.0F
                x2 = 15.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1599.0F
                y2 = 1706.0F
            Case 13 To 14  'Temp und Dampfdruck bereiche 14.00 °C - 13.00 °C
                'Vorgabelimite für x festlegen
                x1 = 13.0F
                x2 = 14.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1498.0F
                y2 = 1599.0F
            Case 12 To 13  'Temp und Dampfdruck bereiche 13.00 °C - 12.00 °C
                'Vorgabelimite für x festlegen
                x1 = 12.0F
                x2 = 13.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1403.0F
                y2 = 1498.0F
            Case 11 To 12  'Temp und Dampfdruck bereiche 12.00 °C - 11.00 °C
                'Vorgabelimite für x festlegen
                x1 = 11.0F
                x2 = 12.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1312.0F
                y2 = 1403.0F
            Case 10 To 11  'Temp und Dampfdruck bereiche 11.00 °C - 10.00 °C
                'Vorgabelimite für x festlegen
                x1 = 10.0F
                x2 = 11.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1228.0F
                y2 = 1312.0F
            Case 9 To 10  'Temp und Dampfdruck bereiche 10.00 °C - 9.00 °C
                'Vorgabelimite für x festlegen
                x1 = 9.0F
                x2 = 10.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1148.0F
                y2 = 1228.0F
            Case 8 To 9  'Temp und Dampfdruck bereiche 9.00 °C - 8.00 °C
                'Vorgabelimite für x festlegen
                x1 = 8.0F
                x2 = 9.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1073.0F
                y2 = 1148.0F
            Case 7 To 8  'Temp und Dampfdruck bereiche 8.00 °C - 7.00 °C
                'Vorgabelimite für x festlegen
                x1 = 7.0F
                x2 = 8.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 1002.0F
                y2 = 1073.0F
            Case 6 To 7  'Temp und Dampfdruck bereiche 7.00 °C - 6.00 °C
                'Vorgabelimite für x festlegen
                x1 = 6.0F
                x2 = 7.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 935.0F
                y2 = 1002.0F
            Case 5 To 6  'Temp und Dampfdruck bereiche 6.00 °C - 5.00 °C
                'Vorgabelimite für x festlegen
                x1 = 5.0F
                x2 = 6.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 872.0F
                y2 = 935.0F
            Case 4 To 5   'Temp und Dampfdruck bereiche 5.00 °C - 4.00 °C
                'Vorgabelimite für x festlegen
                x1 = 4.0F
                x2 = 5.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 813.0F
                y2 = 872.0F
            Case 3 To 4   'Temp und Dampfdruck bereiche 4.00 °C - 3.00 °C
                'Vorgabelimite für x festlegen
                x1 = 3.0F
                x2 = 4.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 759.0F
                y2 = 813.0F
            Case 2 To 3   'Temp und Dampfdruck bereiche 3.00 °C - 2.00 °C
                'Vorgabelimite für x festlegen
                x1 = 2.0F
                x2 = 3.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 705.0F
                y2 = 759.0F
            Case 1 To 2  'Temp und Dampfdruck bereiche 2.00 °C - 1.00 °C
                'Vorgabelimite für x festlegen
                x1 = 1.0F
                x2 = 2.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 657.0F
                y2 = 705.0F
            Case 0 To 1  'Temp und Dampfdruck bereiche 1.00 °C - 0.00 °C
                'Vorgabelimite für x festlegen
                x1 = 0F
                x2 = 1.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 611.0F
                y2 = 657.0F
            Case -1 To 0 ' 0.00 °C - "-1.00" °C
                'Vorgabelimite für x festlegen
                x1 = -1.0F
                x2 = 0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 562
                y2 = 611.0F
            Case -2 To -1 '-1.00 °C - "-2.00" °C
                'Vorgabelimite für x festlegen
                x1 = -2.0F
                x2 = -1.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 517.0F
                y2 = 562.0F
            Case -3 To -2 '-2.00 °C - "-3.00" °C
                'Vorgabelimite für x festlegen
                x1 = -3.0F
                x2 = -2.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 476.0F
                y2 = 517.0F
            Case -4 To -3 '-3.00 °C - "-4.00" °C
                'Vorgabelimite für x festlegen
                x1 = -4.0F
                x2 = -3.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 437.0F
                y2 = 476.0F
            Case -5 To -4 '-4.00 °C - "-5.00" °C
                'Vorgabelimite für x festlegen
                x1 = -5.0F
                x2 = -4.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 401.0F
                y2 = 437.0F
            Case -6 To -5 '-5.00 °C - "-6.00" °C
                'Vorgabelimite für x festlegen
                x1 = -6.0F
                x2 = -5.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 368.0F
                y2 = 401.0F
            Case -7 To -6 '-6.00 °C - "-7.00" °C
                'Vorgabelimite für x festlegen
                x1 = -7.0F
                x2 = -6.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 337.0F
                y2 = 368.0F
            Case -8 To -7 '-7.00 °C - "-8.00" °C
                'Vorgabelimite für x festlegen
                x1 = -8.0F
                x2 = -7.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 310.0F
                y2 = 337.0F
            Case -9 To -8 '-8.00 °C - "-9.00" °C
                'Vorgabelimite für x festlegen
                x1 = -9.0F
                x2 = -8.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 284.0F
                y2 = 310.0F
            Case -10 To -9 '-9.00°C bis -10.00°C
                x1 = -10.0F
                x2 = -9.0F
                y1 = 260.0F
                y2 = 284.0F
            Case -11 To -10 '-10.00°C bis -11.00°C
                x1 = -11.0F
                x2 = -10.0F
                y1 = 237.0F
                y2 = 260.0F
            Case -12 To -11 '-11.00°C bis -12.00°C
                x1 = -12.0F
                x2 = -11.0F
                y1 = 217.0F
                y2 = 237.0F
            Case -13 To -12 '-12.00°C bis -13.00°C
                x1 = -13.0F
                x2 = -12.0F
                y1 = 198.0F
                y2 = 217.0F
            Case -14 To -13 '-13.00°C bis -14.00°C
                x1 = -14.0F
                x2 = -13.0F
                y1 = 181.0F
                y2 = 198.0F
            Case -15 To -14 '-14.00°C bis -15.00°C
                x1 = -15.0F
                x2 = -14.0F
                y1 = 165.0F
                y2 = 181.0F
            Case -16 To -15 '-15.00°C bis -16.00°C
                x1 = -16.0F
                x2 = -15.0F
                y1 = 150.0F
                y2 = 165.0F
            Case -17 To -16 '-16.00°C bis -17.00°C
                x1 = -17.0F
                x2 = -16.0F
                y1 = 137.0F
                y2 = 150.0F
            Case -18 To -17 '-17.00°C bis -18.00°C
                x1 = -18.0F
                x2 = -17.0F
                y1 = 125.0F
                y2 = 137.0F
            Case -19 To -18 '-18.00°C bis -19.00°C
                x1 = -19.0F
                x2 = -18.0F
                y1 = 114.0F
                y2 = 125.0F
            Case -20 To -19 '-19.00°C bis -20.00°C
                x1 = -20.0F
                x2 = -19.0F
                y1 = 103.0F
                y2 = 114.0F
            ' This bin is only 0.9 K wide, so b = 0.9 here. For -20.45 °C: a = 0.45, c = 9, d = 94
            ' + 0.5 * 9 = 98.5 Pa.
            Case -20.9 To -20 '-20.00°C bis -20.90°C
                'Vorgabelimite für x festlegen
                x1 = -20.9F
                x2 = -20.0F
                'Vorgabelimite für y festlegen --> Limitstufen in Pascal angegeben(Tabelle 5 )
                y1 = 94.0F
                y2 = 103.0F
            Case Is < -20.9
                x1 = 0
                x2 = 1
                y1 = 0
                y2 = 0
        End Select
        'Berechnung des Abstandes von der unteren Vorgabelimite x1 bis zum eingelesenen Wert
        Dim a As Single
        Dim b As Single
        Dim c As Single
        Dim d As Single
        ' For 20.5 °C this gives a = 0.5, b = 1, c = 2487 - 2340 = 147, so d = 2340 + 0.5 * 147 =
        ' 2413.5 Pa. A NaN input matches no case, x1 and x2 stay 0, and NaN is returned.
        a = Wert_Temp - x1
        'Berechnung des Vorgabenbreite von der unteren Vorgabelimite x1
        'bis zur oberen Vorgabelimite x2
        b = x2 - x1
        'Berechnung der Vorgabenbreite für Y
        'bzw. des Sät.-Dampfdruckes bei der oberen
        'Vorgabetemperatur in PA von der unteren zur oberen Vorgabelimite
        c = y2 - y1
        'Berechnung des Sät.-Dampfdruckes bei der oberen Temperatur in PA
        'Diff = Dampfdruck_Temperaturdifferenz
        d = y1 + ((a / b) * c)
        Wert_DampfDruck = d

    End Function

#End Region

#Region "Funktion FunktionHatch"
    'Schraffurmuster für Fachwerke -----------
    ' 10,12,13,14,17,18,19 nur gestrichelte Linien
    Public Function FunktionHatch(ByVal Schraffur As Single) As Brush

        'Standardwert Backgroundcolor
        FunktionHatch = Brushes.Transparent

        ' The codes are Singles, so a fractional code such as 29.5 lies between the ranges and
        ' falls to Case Else. The shared Brushes instances returned for 0, 1, 101 and unknown
        ' codes must not be disposed. Every other code gets a new HatchBrush on each call, and
        ' that brush is the caller's to dispose.
        Select Case Schraffur

            Case 0, 1   'Keine Kühllasten
                FunktionHatch = Brushes.White
            Case 10, 12, 13, 14, 17, 18, 19
                'Lüftung  
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.Gray, Color.WhiteSmoke)
            Case 11
                'Senkrechtsteuerung   
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.Gray, Color.LightGoldenrodYellow)

            Case 15, 16
                'Elektrogeräte
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.Gray, Color.LightPink)

            Case 20 To 29
                'Beleuchtung
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Divot, Color.Gray, Color.LightGray)
            Case 30 To 39
                'Personen
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.Gray, Color.LightGreen)
            Case 40 To 49
                'Wärmeleitung Außenwand
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Horizontal, Color.Gray, Color.LightGray)
            Case 50 To 59
                'Infiltration
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Wave, Color.White, Color.LightGray)
            Case 60 To 69
                'Summe
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.ZigZag, Color.Gray, Color.LightGoldenrodYellow)
            Case 70 To 79
                '0.5*den Einzellastpositionen
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.ZigZag, Color.White, Color.Khaki)

            Case 101
                'Bauteilschicht
                FunktionHatch = Brushes.WhiteSmoke
            Case 102
                'Tauzone /Innnenseite Wasserrückseite
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent70, Color.Transparent, Color.LightSkyBlue)
            Case 103
                'Verdunstungszone
                FunktionHatch = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent70, Color.Transparent, Color.LightPink)
            Case Else
                FunktionHatch = Brushes.Transparent
        End Select

    End Function
#End Region

#Region "3. XYPosition - for drawing Strings"
    ''' <summary>
    ''' The values run row by row: value \ 3 gives the row (upper, center, lower) and value Mod 3
    ''' gives the column (left, middle, right). DrawRotatedString maps the row to LineAlignment and
    ''' the column to Alignment.
    ''' </summary>
    Public Enum XYPosition As Integer
        UpperLeft = 0
        UpperMiddle = 1
        UpperRight = 2
        CenterLeft = 3
        CenterMiddle = 4
        CenterRight = 5
        LowerLeft = 6
        LowerMiddle = 7
        LowerRight = 8
    End Enum

    ''' <summary>
    ''' Draws s turned by angle about (x, y). pos chooses which corner or edge midpoint of the text
    ''' box lies on that point. The caller's transform is restored afterwards.
    ''' </summary>
    Private Sub DrawRotatedString(ByVal s As String, _
     ByVal gr As Graphics, _
     ByVal fnt As Font, _
     ByVal br As Brush, _
     ByVal x As Single, ByVal y As Single, _
     ByVal angle As Single, _
     ByVal pos As XYPosition)
        '--------------------------------------------------------------
        'draw the text aligned at the origin
        '--------------------------------------------------------------
        Dim sf As StringFormat = StringFormat.GenericTypographic
        ' Graphics.Transform returns a copy, so orig keeps the caller's transform while the
        ' transform is reset and rotated below.
        Dim orig As System.Drawing.Drawing2D.Matrix = gr.Transform
        ' The upper positions keep the default Near line alignment and need no case. Likewise the
        ' left column needs none in the second Select.
        Select Case pos
            Case XYPosition.LowerLeft, XYPosition.LowerMiddle, XYPosition.LowerRight
                sf.LineAlignment = StringAlignment.Far
            Case XYPosition.CenterLeft, XYPosition.CenterMiddle, XYPosition.CenterRight
                sf.LineAlignment = StringAlignment.Center
        End Select
        Select Case pos
            Case XYPosition.UpperRight, XYPosition.CenterRight, XYPosition.LowerRight
                sf.Alignment = StringAlignment.Far
            Case XYPosition.UpperMiddle, XYPosition.CenterMiddle, XYPosition.LowerMiddle
                sf.Alignment = StringAlignment.Center
        End Select
        '--------------------------------------------------------------
        ' Set World Transform equal to Identity Matrix
        '--------------------------------------------------------------
        gr.ResetTransform()
        '--------------------------------------------------------------
        ' Translate world coordinates to final text starting coordinates
        '--------------------------------------------------------------
        gr.TranslateTransform(x, y)
        '--------------------------------------------------------------
        ' Rotate around starting coordinates
        '--------------------------------------------------------------
        gr.RotateTransform(angle)
        ' The transform was reset first, so x and y are page coordinates and not coordinates in
        ' the caller's transform. The text turns about (x, y). angle is in degrees, and a positive
        ' angle turns clockwise on screen, so -90 runs the text bottom to top.
        gr.DrawString(s, fnt, br, 0, 0, sf)
        '--------------------------------------------------------------
        ' Set World Transform equal to original Matrix
        '--------------------------------------------------------------
        gr.Transform = orig
        sf.Dispose()
    End Sub
#End Region

    Private Sub ButtonDesign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ButtonDruck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Clipboard.SetImage throws ArgumentNullException when the image is Nothing. Copying before
    ''' the diagram has been drawn therefore raises an error after the clipboard has already been
    ''' cleared. Clipboard calls need an STA thread, as the Windows Forms UI thread is.
    ''' </summary>
    Private Sub Menu_Zwischenablage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Zwischenablage1.Click
        Clipboard.Clear()
        Clipboard.SetImage(Grafik_Temp.Image)
    End Sub

    ''' <summary>
    ''' The same applies as for the temperature diagram: Grafik_Tau must hold an image before the
    ''' copy.
    ''' </summary>
    Private Sub Menu_Zwischenablage2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Zwischenablage2.Click
        Clipboard.Clear()
        Clipboard.SetImage(Grafik_Tau.Image)
    End Sub

    ''' <summary>
    ''' The same applies as for the temperature diagram: Grafik_Dunst must hold an image before the
    ''' copy.
    ''' </summary>
    Private Sub Menu_Zwischenablage3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu_Zwischenablage3.Click
        Clipboard.Clear()
        Clipboard.SetImage(Grafik_Dunst.Image)
    End Sub
End Class
