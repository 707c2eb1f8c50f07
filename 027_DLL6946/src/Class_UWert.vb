''' <summary>
''' Computes a thermal transmittance value for a building element made of up to four sections, each
''' with up to fifteen layers given by thickness and conductivity, plus two surface resistances.
''' Callers fill the public arrays (Clear resets them), call UWert_Berechnen, and read VB_UWert.
''' When sections 2–4 have no share, the dispatcher sends the element to UWert_Homogen, which treats
''' the layers of section 1 alone as a series of resistances. Otherwise UWert_Inhomogen combines all
''' sections by their shares. A total thickness of zero leaves VB_UWert at 0.
''' </summary>
Public Class Class_UWert
    Public VB_Class_RSE As Single
    Public VB_Class_RSI As Single

    ''' <summary>
    ''' The calculations never read index 1; section 1 gets whatever share sections 2 to 4 leave
    ''' over. Values of 1 or more are read as percent and smaller ones as fractions.
    ''' </summary>
    Public VB_Class_Anteil() As Single        '0-100 MASSENANTEIL [%]

    ''' <summary>
    ''' The first index is the section (1–4) and the second is the layer; layer 0 counts toward the
    ''' thickness check, but the resistance loops skip it.
    ''' </summary>
    Public VB_Class_BT_Dicke(,) As Single     '0-15
    Public VB_Class_BT_Lambda(,) As Single    '0-15

    Public VB_UWert As Single

    ''' <summary>
    ''' Each dimension also has an index 0, but the calculations use sections 1–4 and layers 1–15.
    ''' </summary>
    Public Sub New()
        ReDim VB_Class_Anteil(4)
        ReDim VB_Class_BT_Dicke(4, 15)
        ReDim VB_Class_BT_Lambda(4, 15)
    End Sub

    ''' <summary>
    ''' Only indices 1..4 and 1..15 are reset, so section 0 and layer 0 keep their earlier values.
    ''' </summary>
    Public Sub Clear()
        Dim n1, n2 As Single
        VB_Class_RSI = 0
        VB_Class_RSE = 0

        For n1 = 1 To 4
            VB_Class_Anteil(n1) = 0
        Next n1

        For n1 = 1 To 4
            For n2 = 1 To 15
                VB_Class_BT_Dicke(n1, n2) = 0
                VB_Class_BT_Lambda(n1, n2) = 0
            Next n2
        Next n1

        VB_UWert = 0
    End Sub

    Public Sub UWert_Berechnen()

        ' A positive share in any of sections 2–4 means the element is not uniform.
        If VB_Class_Anteil(2) > 0 Or VB_Class_Anteil(3) > 0 Or VB_Class_Anteil(4) > 0 Then
            UWert_Inhomogen()
        Else
            UWert_Homogen()
        End If
    End Sub

    Public Sub UWert_Homogen()
        '
        ' U-Wert Homogenes Bauteil Berechnen
        '
        Dim DickeSumme As Single
        Dim Lambda_BT(0 To 15) As Single
        Dim n As Single

        DickeSumme = 0
        For n = 0 To 15
            Lambda_BT(n) = 0
            DickeSumme = DickeSumme + VB_Class_BT_Dicke(1, n)
        Next n

        If DickeSumme > 0 Then
            ' Layer resistances add in series. With RSI 0.13, RSE 0.04 and one layer 0.2 thick at
            ' lambda 0.5, Lambda_BT(0) = 0.17 + 0.4 = 0.57 and VB_UWert ≈ 1.75.
            Lambda_BT(0) = VB_Class_RSI + VB_Class_RSE
            For n = 1 To 15 ' jetzt die einzelnen Lambda/Dicken Verhältnisse
                ' Layers whose lambda is zero or negative are skipped, which also keeps the
                ' division defined.
                If VB_Class_BT_Lambda(1, n) > 0 Then
                    Lambda_BT(n) = VB_Class_BT_Dicke(1, n) / VB_Class_BT_Lambda(1, n)
                    Lambda_BT(0) = Lambda_BT(0) + Lambda_BT(n)

                End If

            Next n
            VB_UWert = 1 / Lambda_BT(0)
        Else
            VB_UWert = 0
        End If

    End Sub

    Public Sub UWert_Inhomogen()

        '
        ' U-Wert inhom. Bauteil Berechnen
        '
        Dim Lambda_BT1(0 To 15) As Single        'Bauteilschichtenbeschreibung von RSI bis RSE
        Dim Lambda_BT2(0 To 15) As Single
        Dim Lambda_BT3(0 To 15) As Single
        Dim Lambda_BT4(0 To 15) As Single
        ' Each entry holds the lambda of one slice, one thousandth of a thickness unit deep, at
        ' that depth (one millimetre when thicknesses are in metres).
        Dim Lambda_B1(0 To 2000) As Single
        Dim Lambda_B2(0 To 2000) As Single
        Dim Lambda_B3(0 To 2000) As Single
        Dim Lambda_B4(0 To 2000) As Single
        Dim dicke As Single                                     'Schichtendicke der einzelnen Abschnitte
        Dim DickeSumme As Single                                'Summe der Schichtendicken muss > 0 sein
        Dim wand, var As Single                                       'Wandvariabel
        Dim m1, m2, m3, m4 As Single                         'Massenanteil der Abschnitte
        Dim x As Single
        Dim R_Schichtweise As Single
        Dim UW_Mittel As Single
        Dim Lambda_0 As Single
        Dim Lambda_R As Single
        Dim BTSumme As Single

        '--initialisieren der arrays
        For x = 1 To 2000
            Lambda_B1(x) = 0
            Lambda_B2(x) = 0
            Lambda_B3(x) = 0
            Lambda_B4(x) = 0
        Next x

        DickeSumme = 0
        For x = 0 To 15
            Lambda_BT1(x) = 0
            Lambda_BT2(x) = 0
            Lambda_BT3(x) = 0
            Lambda_BT4(x) = 0

            DickeSumme = DickeSumme + VB_Class_BT_Dicke(1, x) + VB_Class_BT_Dicke(2, x) + VB_Class_BT_Dicke(3, x) + VB_Class_BT_Dicke(4, x)
        Next x


        'Berechnen der BT-Schichtung

        If DickeSumme > 0 Then

            ' This repeats the dispatcher's check, so a direct call on an element without shares
            ' in sections 2–4 returns 0 instead of a homogeneous result.
            If VB_Class_Anteil(2) > 0 Or VB_Class_Anteil(3) > 0 Or VB_Class_Anteil(4) > 0 Then

                '--Belegen der Arrays Lambda_i hier für gesamtes inhom. Bauteil
                wand = 0
                var = 0
                For x = 1 To 15             'BT-Schicht1
                    ' CInt rounds the thickness to whole slices, and layers are laid end to end
                    ' from the inner side while wand tracks the depth filled so far. A layer
                    ' 0.0004 thick rounds to 0 slices and drops out of this profile.
                    dicke = CInt(VB_Class_BT_Dicke(1, x) * 1000)
                    If dicke > 0 Then
                        For var = 1 To dicke
                            Lambda_B1(wand + var) = VB_Class_BT_Lambda(1, x)
                        Next var

                        wand = wand + dicke
                    End If
                Next x

                ' Each section restarts at depth 0, so slice x lines up across all four profiles.
                wand = 0
                var = 0
                For x = 1 To 15             'BT-Schicht2
                    dicke = CInt(VB_Class_BT_Dicke(2, x) * 1000)
                    If dicke > 0 Then
                        For var = 1 To dicke
                            Lambda_B2(wand + var) = VB_Class_BT_Lambda(2, x)
                        Next var

                        wand = wand + dicke
                    End If
                Next x

                wand = 0
                var = 0
                For x = 1 To 15             'BT-Schicht3
                    dicke = CInt(VB_Class_BT_Dicke(3, x) * 1000)
                    If dicke > 0 Then
                        For var = 1 To dicke
                            Lambda_B3(wand + var) = VB_Class_BT_Lambda(3, x)
                        Next var

                        wand = wand + dicke
                    End If
                Next x

                wand = 0
                var = 0
                For x = 1 To 15             'BT-Schicht4
                    dicke = CInt(VB_Class_BT_Dicke(4, x) * 1000)
                    If dicke > 0 Then
                        For var = 1 To dicke
                            Lambda_B4(wand + var) = VB_Class_BT_Lambda(4, x)
                        Next var

                        wand = wand + dicke
                    End If
                Next x

                '--Berechnung int. U-Wert bezogen auf ein Kompartiment
                If VB_Class_Anteil(2) >= 1 Then m2 = VB_Class_Anteil(2) * 0.01 Else m2 = VB_Class_Anteil(2)
                If VB_Class_Anteil(3) >= 1 Then m3 = VB_Class_Anteil(3) * 0.01 Else m3 = VB_Class_Anteil(3)
                If VB_Class_Anteil(4) >= 1 Then m4 = VB_Class_Anteil(4) * 0.01 Else m4 = VB_Class_Anteil(4)
                m1 = 1 - m2 - m3 - m4

                '--------------
                '-Berechnung-
                '--------------
                BTSumme = 0
                For x = 1 To 2000
                    ' For each slice, lambda is the share-weighted mean across the sections, and
                    ' its 0.001/lambda resistance is added to the sum. A slice that is empty in
                    ' every section adds nothing.
                    If Lambda_B1(x) * m1 + Lambda_B2(x) * m2 + Lambda_B3(x) * m3 + Lambda_B4(x) * m4 > 0 Then
                        BTSumme = BTSumme + (0.001 / (Lambda_B1(x) * m1 + Lambda_B2(x) * m2 + Lambda_B3(x) * m3 + Lambda_B4(x) * m4))
                    End If
                Next x

                ' This is the layer-wise estimate: sections are combined within each slice, then
                ' the slices are added in series.
                R_Schichtweise = VB_Class_RSI + BTSumme + VB_Class_RSE

                Lambda_BT1(0) = VB_Class_RSI + VB_Class_RSE
                Lambda_BT2(0) = VB_Class_RSI + VB_Class_RSE
                Lambda_BT3(0) = VB_Class_RSI + VB_Class_RSE
                Lambda_BT4(0) = VB_Class_RSI + VB_Class_RSE

                For x = 1 To 15 ' jetzt die einzelnen Lambda/Dicken Verhältnisse speichern
                    If VB_Class_BT_Lambda(1, x) > 0 Then
                        Lambda_BT1(x) = VB_Class_BT_Dicke(1, x) / VB_Class_BT_Lambda(1, x)
                        Lambda_BT1(0) = Lambda_BT1(0) + Lambda_BT1(x)

                    End If

                Next x

                For x = 1 To 15 ' jetzt die einzelnen Lambda/Dicken Verhältnisse speichern
                    If VB_Class_BT_Lambda(2, x) > 0 Then
                        Lambda_BT2(x) = VB_Class_BT_Dicke(2, x) / VB_Class_BT_Lambda(2, x)
                        Lambda_BT2(0) = Lambda_BT2(0) + Lambda_BT2(x)
                    End If

                Next x

                For x = 1 To 15 ' jetzt die einzelnen Lambda/Dicken Verhältnisse speichern
                    If VB_Class_BT_Lambda(3, x) > 0 Then
                        Lambda_BT3(x) = VB_Class_BT_Dicke(3, x) / VB_Class_BT_Lambda(3, x)
                        Lambda_BT3(0) = Lambda_BT3(0) + Lambda_BT3(x)

                    End If

                Next x

                For x = 1 To 15 ' jetzt die einzelnen Lambda/Dicken Verhältnisse speichern
                    If VB_Class_BT_Lambda(4, x) > 0 Then
                        Lambda_BT4(x) = VB_Class_BT_Dicke(4, x) / VB_Class_BT_Lambda(4, x)
                        Lambda_BT4(0) = Lambda_BT4(0) + Lambda_BT4(x)

                    End If

                Next x
                ' This is the section-wise estimate: each section gets its full series resistance,
                ' then the sections are combined in parallel, weighted by share.
                Lambda_0 = 0
                If Lambda_BT1(0) <> 0 Then Lambda_0 = Lambda_0 + m1 / Lambda_BT1(0)
                If Lambda_BT2(0) <> 0 Then Lambda_0 = Lambda_0 + m2 / Lambda_BT2(0)
                If Lambda_BT3(0) <> 0 Then Lambda_0 = Lambda_0 + m3 / Lambda_BT3(0)
                If Lambda_BT4(0) <> 0 Then Lambda_0 = Lambda_0 + m4 / Lambda_BT4(0)
                Lambda_R = 1 / Lambda_0

                ' The result is the mean of both estimates. Example: RSI 0.13 and RSE 0.04, with
                ' section 1 at 0.1 thick and lambda 0.04, and section 2 at 0.1 thick and lambda
                ' 0.13 with share 10. The slice lambda of 0.049 gives R_Schichtweise ≈ 2.211. R1 =
                ' 2.67 and R2 ≈ 0.939 give Lambda_R ≈ 2.254, so the mean is ≈ 2.233 and VB_UWert ≈
                ' 0.448.
                UW_Mittel = (Lambda_R + R_Schichtweise) / 2
                VB_UWert = 1 / UW_Mittel
            Else
                VB_UWert = 0

            End If   '--Ende vom inhomogenen Bauteil

        Else
            ' A total thickness of zero across all sections yields 0 instead of dividing.
            VB_UWert = 0
        End If

    End Sub

End Class
