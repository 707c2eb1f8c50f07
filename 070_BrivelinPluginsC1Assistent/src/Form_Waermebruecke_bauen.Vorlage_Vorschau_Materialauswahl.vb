' Picks which detail preview to run for a numeric template code, and rebuilds the material
' selector controls inside the material group box. Vorlage_Vorschau only dispatches: each listed
' code calls one Detail_…_Vorschau routine, and any other code does nothing.
' Materialauswahl_aktivieren first disposes the selectors left in the Auswahl_Material and
' Auswahl_Material_unsichtbar arrays. It then creates Anzahl visible selectors stacked in rows,
' plus hidden selectors preloaded with fixed materials from AECManager.MaterialDatabase. Every
' selector it creates routes its Click event to Auswahl_Material_Click, and each old selector it
' finds is unsubscribed before disposal, so subscriptions stay matched to live controls.
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials

Partial Public Class Form_Waermebruecke_bauen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for every material selector. Materialauswahl_aktivieren adds to and removes from
    ''' its Controls collection, so the field must be set before that method runs, or the
    ''' NullReferenceException ends up in that method's Catch.
    ''' </summary>
    Private WithEvents GroupBox_Materialauswahl As Infragistics.Win.Misc.UltraGroupBox

    ' Initialisierung der Arrays

    Private Sub Vorlage_Vorschau(ByVal Auswahl As Integer)
        Select Case Auswahl
            Case 1
                Detail_1_Vorschau()

            Case 2
                Detail_2_Vorschau()

            Case 3
                Detail_3_Vorschau()

            Case 4
                Detail_4_Vorschau()

            Case 10
                Detail_10_Vorschau()

            Case 11
                Detail_11_Vorschau()

            Case 20
                Detail_20_Vorschau()

            Case 21
                Detail_21_Vorschau()

            Case 22
                Detail_22_Vorschau()

            Case 30
                Detail_30_Vorschau()

            Case 31
                Detail_31_Vorschau()

            Case 32
                Detail_32_Vorschau()

            Case 40
                Detail_40_Vorschau()

            Case 41
                Detail_41_Vorschau()

            Case 42
                Detail_42_Vorschau()

            Case 43
                Detail_43_Vorschau()

            Case 44
                Detail_44_Vorschau()

            Case 45
                Detail_45_Vorschau()

            Case 50
                Detail_50_Vorschau()

            Case 51
                Detail_51_Vorschau()

            Case 52
                Detail_52_Vorschau()

            Case 53
                Detail_53_Vorschau()

            Case 54
                Detail_54_Vorschau()

            Case 55
                Detail_55_Vorschau()

            Case 60
                Detail_60_Vorschau()

            Case 61
                Detail_61_Vorschau()

            Case 62
                Detail_62_Vorschau()

            Case 63
                Detail_63_Vorschau()

            Case 64
                Detail_64_Vorschau()

            Case 65
                Detail_65_Vorschau()

            Case 70
                Detail_70_Vorschau()

            Case 71
                Detail_71_Vorschau()

            Case 72
                Detail_72_Vorschau()

            Case 73
                Detail_73_Vorschau()

            Case 80
                Detail_80_Vorschau()

            Case 81
                Detail_81_Vorschau()

            Case 82
                Detail_82_Vorschau()

            Case 83
                Detail_83_Vorschau()

            Case 84
                Detail_84_Vorschau()

            Case 85
                Detail_85_Vorschau()

            Case 90
                Detail_90_Vorschau()

            Case 91
                Detail_91_Vorschau()

            Case 92
                Detail_92_Vorschau()

            Case 93
                Detail_93_Vorschau()

            Case 100
                Detail_100_Vorschau()

            Case 101
                Detail_101_Vorschau()

            Case 110
                Detail_110_Vorschau()

            Case 111
                Detail_111_Vorschau()

            Case 120
                Detail_120_Vorschau()

            Case 121
                Detail_121_Vorschau()

            Case 122
                Detail_122_Vorschau()

            Case 123
                Detail_123_Vorschau()

            Case 130
                Detail_130_Vorschau()

            Case 131
                Detail_131_Vorschau()

            Case 132
                Detail_132_Vorschau()

            Case 133
                Detail_133_Vorschau()

            Case 140
                Detail_140_Vorschau()

            Case 141
                Detail_141_Vorschau()

            Case 142
                Detail_142_Vorschau()

            Case 143
                Detail_143_Vorschau()

            Case 144
                Detail_144_Vorschau()

            ' From here on the codes have six digits, and seven for the 1010xx1 group further
            ' down; each is still matched against its exact value.
            Case 101004
                Detail_101004_Vorschau()

            Case 101005
                Detail_101005_Vorschau()

            Case 101007
                Detail_101007_Vorschau()

            Case 101009
                Detail_101009_Vorschau()

            Case 101010
                Detail_101010_Vorschau()

            Case 101012
                Detail_101012_Vorschau()

            Case 101014
                Detail_101014_Vorschau()

            Case 102001
                Detail_102001_Vorschau()

            Case 102005
                Detail_102005_Vorschau()

            Case 102006
                Detail_102006_Vorschau()

            Case 102007
                Detail_102007_Vorschau()

            Case 102009
                Detail_102009_Vorschau()

            Case 103003
                Detail_103003_Vorschau()

            Case 103004
                Detail_103004_Vorschau()

            Case 103007
                Detail_103007_Vorschau()

            Case 103008
                Detail_103008_Vorschau()

            Case 103009
                Detail_103009_Vorschau()

            Case 103010
                Detail_103010_Vorschau()

            Case 103013
                Detail_103013_Vorschau()

            Case 103014
                Detail_103014_Vorschau()

            Case 103015
                Detail_103015_Vorschau()

            Case 103016
                Detail_103016_Vorschau()

            Case 104001
                Detail_104001_Vorschau()

            Case 104004
                Detail_104004_Vorschau()

            Case 104005
                Detail_104005_Vorschau()

            Case 105001
                Detail_105001_Vorschau()

            Case 107001
                Detail_107001_Vorschau()

            Case 107002
                Detail_107002_Vorschau()

            Case 107003
                Detail_107003_Vorschau()

            Case 107004
                Detail_107004_Vorschau()

            Case 107005
                Detail_107005_Vorschau()

            Case 107009
                Detail_107009_Vorschau()

            Case 107010
                Detail_107010_Vorschau()

            Case 107011
                Detail_107011_Vorschau()

            Case 107012
                Detail_107012_Vorschau()

            Case 108001
                Detail_108001_Vorschau()

            Case 108002
                Detail_108002_Vorschau()

            Case 108003
                Detail_108003_Vorschau()

            Case 108004
                Detail_108004_Vorschau()

            Case 108009
                Detail_108009_Vorschau()

            Case 108010
                Detail_108010_Vorschau()

            Case 108011
                Detail_108011_Vorschau()

            Case 108021
                Detail_108021_Vorschau()

            Case 108023
                Detail_108023_Vorschau()

            Case 108025
                Detail_108025_Vorschau()

            Case 108026
                Detail_108026_Vorschau()

            Case 108027
                Detail_108027_Vorschau()

            Case 108028
                Detail_108028_Vorschau()

            Case 109001
                Detail_109001_Vorschau()

            Case 109002
                Detail_109002_Vorschau()

            Case 109005
                Detail_109005_Vorschau()

            Case 109006
                Detail_109006_Vorschau()

            Case 109008
                Detail_109008_Vorschau()

            Case 109009
                Detail_109009_Vorschau()

            Case 109014
                Detail_109014_Vorschau()

            Case 109015
                Detail_109015_Vorschau()

            Case 109019
                Detail_109019_Vorschau()

            Case 116001
                Detail_116001_Vorschau()

            Case 116002
                Detail_116002_Vorschau()

            Case 116003
                Detail_116003_Vorschau()

            Case 116004
                Detail_116004_Vorschau()

            Case 116006
                Detail_116006_Vorschau()

            Case 116013
                Detail_116013_Vorschau()

            Case 116014
                Detail_116014_Vorschau()

            Case 116015
                Detail_116015_Vorschau()

            Case 116016
                Detail_116016_Vorschau()

            Case 116017
                Detail_116017_Vorschau()

            Case 116018
                Detail_116018_Vorschau()

            Case 116019
                Detail_116019_Vorschau()

            Case 119020
                Detail_119020_Vorschau()

            Case 1010051
                Detail_1010051_Vorschau()

            Case 1010071
                Detail_1010071_Vorschau()

            Case 1010101
                Detail_1010101_Vorschau()

            Case 1010121
                Detail_1010121_Vorschau()

            Case 1010141
                Detail_1010141_Vorschau()

            ' Case order has no effect: 119021 and 119031 come after the seven-digit codes, but
            ' every value is distinct, so at most one branch can match.
            Case 119021
                Detail_119021_Vorschau()

            Case 119031
                Detail_119031_Vorschau()

        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the whole selector set for Anzahl visible rows. Indices 1 to Anzahl of
    ''' Auswahl_Material are the visible rows; index 0 and the four Auswahl_Material_unsichtbar
    ''' entries are hidden selectors holding fixed materials. Anzahl must not exceed the upper bound
    ''' of Auswahl_Material, or the assignment throws IndexOutOfRangeException, which the Catch
    ''' reports.
    ''' </summary>
    Private Sub Materialauswahl_aktivieren(ByVal Anzahl As Integer)
        Try

            ' Reused for all five lookups; each result is handed to InitMaterialSelector before
            ' the next FindMaterial call overwrites it.
            Dim AECMaterial As IAECMaterial
            Dim I As Integer


            ' Tears down the selectors from a previous call, scanning indices 0 to 10. Each one is
            ' removed from the group box, its Click handler is detached with the same AddressOf
            ' used to attach it, and then it is disposed, so repeated calls don't pile up controls
            ' or handlers. Null slots, as on the first call, are skipped.
            For I = 0 To 10
                If Auswahl_Material(I) IsNot Nothing Then
                    Me.GroupBox_Materialauswahl.Controls.Remove(Auswahl_Material(I))
                    RemoveHandler Auswahl_Material(I).Click, AddressOf Auswahl_Material_Click
                    Auswahl_Material(I).Dispose()
                End If
            Next


            ' Visible rows start at index 1, so a row's number equals its index. An Anzahl of 0
            ' skips this loop and creates only the hidden selectors.
            For I = 1 To Anzahl
                Auswahl_Material(I) = New UserMaterialSelector
                Me.GroupBox_Materialauswahl.Controls.Add(Auswahl_Material(I))

                With Auswahl_Material(I)
                    .Left = 10
                    ' Rows are 30 pixels apart, starting at 20: I = 1 gives Top 20, I = 2 gives
                    ' 50, I = 3 gives 80.
                    .Top = 20 + (30 * I - 30)
                    ' AutoSize is turned off before Width is set, so the fixed width of 330 is
                    ' kept rather than sized from the content.
                    .AutoSize = False
                    .BackColor = Color.Transparent
                    .Width = 330
                End With
                AddHandler Auswahl_Material(I).Click, AddressOf Auswahl_Material_Click
            Next

            ' Index 0 is created after the visible rows and placed hidden at Top -10, above the
            ' group box's client area. It carries the material named by Material_unberuecksichtigt
            ' and is not one of the visible rows.
            Auswahl_Material(0) = New UserMaterialSelector
            Me.GroupBox_Materialauswahl.Controls.Add(Auswahl_Material(0))

            With Auswahl_Material(0)
                .Left = 10
                .Top = -10
                .AutoSize = False
                .BackColor = Color.Transparent
                .Width = 330
                .Visible = False
            End With
            AddHandler Auswahl_Material(0).Click, AddressOf Auswahl_Material_Click

            ' The material is looked up only after the selector exists, has been added to the
            ' group box and is wired, and is then loaded with InitMaterialSelector.
            AECMaterial = AECManager.MaterialDatabase.FindMaterial(Material_unberuecksichtigt)
            Auswahl_Material(0).InitMaterialSelector(AECMaterial)

            ' Same teardown as above for the four hidden selectors, indices 0 to 3, so they can be
            ' recreated fresh below.
            For I = 0 To 3
                If Auswahl_Material_unsichtbar(I) IsNot Nothing Then
                    Me.GroupBox_Materialauswahl.Controls.Remove(Auswahl_Material_unsichtbar(I))
                    RemoveHandler Auswahl_Material_unsichtbar(I).Click, AddressOf Auswahl_Material_Click
                    Auswahl_Material_unsichtbar(I).Dispose()
                End If
            Next

            ' Each of the four hidden selectors repeats one pattern: create it, add it to the
            ' group box, place it hidden at Top -10 with width 330, wire Click, then load one
            ' fixed material from its own material field.
            Auswahl_Material_unsichtbar(0) = New UserMaterialSelector
            Me.GroupBox_Materialauswahl.Controls.Add(Auswahl_Material_unsichtbar(0))

            With Auswahl_Material_unsichtbar(0)
                .Left = 10
                .Top = -10
                .AutoSize = False
                .BackColor = Color.Transparent
                .Width = 330
                .Visible = False
            End With
            AddHandler Auswahl_Material_unsichtbar(0).Click, AddressOf Auswahl_Material_Click

            AECMaterial = AECManager.MaterialDatabase.FindMaterial(Material_Stahlbeton)
            Auswahl_Material_unsichtbar(0).InitMaterialSelector(AECMaterial)

            ' Visible stays False for every hidden selector, so none of them shows up among the
            ' stacked rows even though they share the group box.
            Auswahl_Material_unsichtbar(1) = New UserMaterialSelector
            Me.GroupBox_Materialauswahl.Controls.Add(Auswahl_Material_unsichtbar(1))

            With Auswahl_Material_unsichtbar(1)
                .Left = 10
                .Top = -10
                .AutoSize = False
                .BackColor = Color.Transparent
                .Width = 330
                .Visible = False
            End With
            AddHandler Auswahl_Material_unsichtbar(1).Click, AddressOf Auswahl_Material_Click

            AECMaterial = AECManager.MaterialDatabase.FindMaterial(Material_Mauerwerk_YTONG_Flachsturz)
            Auswahl_Material_unsichtbar(1).InitMaterialSelector(AECMaterial)

            Auswahl_Material_unsichtbar(2) = New UserMaterialSelector
            Me.GroupBox_Materialauswahl.Controls.Add(Auswahl_Material_unsichtbar(2))

            With Auswahl_Material_unsichtbar(2)
                .Left = 10
                .Top = -10
                .AutoSize = False
                .BackColor = Color.Transparent
                .Width = 330
                .Visible = False
            End With
            AddHandler Auswahl_Material_unsichtbar(2).Click, AddressOf Auswahl_Material_Click

            AECMaterial = AECManager.MaterialDatabase.FindMaterial(Material_Holz)
            Auswahl_Material_unsichtbar(2).InitMaterialSelector(AECMaterial)

            Auswahl_Material_unsichtbar(3) = New UserMaterialSelector
            Me.GroupBox_Materialauswahl.Controls.Add(Auswahl_Material_unsichtbar(3))

            With Auswahl_Material_unsichtbar(3)
                .Left = 10
                .Top = -10
                .AutoSize = False
                .BackColor = Color.Transparent
                .Width = 330
                .Visible = False
            End With
            AddHandler Auswahl_Material_unsichtbar(3).Click, AddressOf Auswahl_Material_Click

            ' This is the last lookup. If any earlier step throws, the Catch skips everything
            ' after it, so later selectors are left missing or without a material.
            AECMaterial = AECManager.MaterialDatabase.FindMaterial(Material_Daemmung)
            Auswahl_Material_unsichtbar(3).InitMaterialSelector(AECMaterial)
        Catch ex As Exception
            ' Any failure, such as an index or lookup error, is shown to the user as the message
            ' and stack trace joined by "/". The method then returns without rethrowing, so the
            ' caller cannot tell that the rebuild stopped partway.
            MsgBox(ex.Message & "/" & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Shared Click target for every selector created above, both visible and hidden. The teardown
    ''' loops detach with this same method, so RemoveHandler only finds subscriptions made through
    ''' this handler.
    ''' </summary>
    Private Sub Auswahl_Material_Click(sender As Object, e As EventArgs)

    End Sub

End Class
