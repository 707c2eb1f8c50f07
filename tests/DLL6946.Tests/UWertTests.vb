Imports DLL_6946
Imports Xunit

Public Class UWertTests

    <Fact>
    Public Sub HomogeneousWallAddsSurfaceAndLayerResistances()
        Dim rw As New Class_UWert
        rw.VB_Class_RSI = 0.13
        rw.VB_Class_RSE = 0.04
        rw.VB_Class_BT_Dicke(1, 1) = 0.24
        rw.VB_Class_BT_Lambda(1, 1) = 0.8
        ' A layer without conductivity adds no resistance.
        rw.VB_Class_BT_Dicke(1, 2) = 0.1
        rw.VB_Class_BT_Lambda(1, 2) = 0
        rw.UWert_Berechnen()
        Assert.Equal(1 / 0.47, rw.VB_UWert, 3)
    End Sub

    ' A share of 1 or more is read as percent, below 1 as a fraction.
    <Theory>
    <InlineData(10.0F)>
    <InlineData(0.1F)>
    Public Sub MixedWallAveragesSideBySideAndSliceBySlice(share As Single)
        Dim rw As New Class_UWert
        rw.VB_Class_RSI = 0.13
        rw.VB_Class_RSE = 0.04
        rw.VB_Class_BT_Dicke(1, 1) = 0.2
        rw.VB_Class_BT_Lambda(1, 1) = 0.04
        rw.VB_Class_BT_Dicke(2, 1) = 0.2
        rw.VB_Class_BT_Lambda(2, 1) = 0.2
        rw.VB_Class_Anteil(2) = share
        rw.UWert_Berechnen()
        Assert.Equal(0.263, rw.VB_UWert, 3)
    End Sub

    <Fact>
    Public Sub WallWithoutThicknessHasNoUValue()
        Dim rw As New Class_UWert
        rw.VB_Class_RSI = 0.13
        rw.VB_Class_RSE = 0.04
        rw.VB_Class_BT_Lambda(1, 1) = 0.8
        rw.UWert_Berechnen()
        Assert.Equal(0.0F, rw.VB_UWert)
    End Sub

End Class
