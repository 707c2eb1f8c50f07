Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Glaserdiagramm
Imports Xunit

' Creates controls: run under an X display (xvfb-run).
Public Class GlaserTests

    Private Shared Function NewControl() As GlaserControl
        Dim g As New GlaserControl()
        g.Size = New Size(900, 600)
        ' The diagrams are saved below DatenPfad; a folder that does not exist keeps them unsaved.
        g.DatenPfad = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "daten")
        Return g
    End Function

    Private Shared Function Field(ByVal g As GlaserControl, ByVal name As String) As Object
        Return GetType(GlaserControl).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(g)
    End Function

    <Fact>
    Public Sub InsulationInsideConcreteCondensesAtTheConcrete()
        Dim g = NewControl()
        g.Add(1, "Gipsputz", 1200, 0.015, 0.51, 10, 10, 101)
        g.Add(2, "Mineralwolle", 30, 0.1, 0.04, 1, 1, 101)
        g.Add(3, "Beton", 2400, 0.2, 2.1, 70, 150, 101)
        g.Aktualisieren()
        Dim flags = CType(Field(g, "Dampf_Fehler"), Single())
        Assert.Equal(New Single() {0, 0, 1, 0}, flags.Take(4).ToArray())
        Dim e = CType(Field(g, "Ergebnis"), GlaserControl.VarErgebnis)
        Assert.Equal("b", e.Fall)
        Assert.True(e.Tauwasser_m_W_T > 0.5)
        Assert.Equal("Nicht Erfüllt", e.Ergebnis)
    End Sub

    <Fact>
    Public Sub InsulationOutsideConcreteStaysDry()
        Dim g = NewControl()
        g.Add(1, "Beton", 2400, 0.2, 2.1, 70, 150, 101)
        g.Add(2, "Mineralwolle", 30, 0.1, 0.04, 1, 1, 101)
        g.Aktualisieren()
        Dim e = CType(Field(g, "Ergebnis"), GlaserControl.VarErgebnis)
        Assert.Equal("a", e.Fall)
        Assert.Equal(0.0F, e.Tauwasser_m_W_T)
        Assert.Equal("Erfüllt", e.Ergebnis)
    End Sub

    ' Two tight layers wet two separate planes in the dew period. The inner plane is dry after
    ' about 1511 h; the outer one then still dries outwards and also inwards through both inner
    ' layers: 0.47 kg in all against 0.458 kg of condensate, which meets the limit.
    <Fact>
    Public Sub OuterPlaneAlsoDriesInwardsOnceTheInnerIsDry()
        Dim g = NewControl()
        g.Add(1, "Platte", 900, 0.0125, 0.25, 40, 40, 101)
        g.Add(2, "Holzfaser", 50, 0.1, 0.04, 5, 5, 101)
        g.Add(3, "Platte", 2400, 0.02, 2.1, 500, 500, 101)
        g.Add(4, "Holzfaser", 50, 0.06, 0.04, 5, 5, 101)
        g.Add(5, "Platte", 2400, 0.02, 2.1, 1000, 1000, 101)
        g.Aktualisieren()
        Dim e = CType(Field(g, "Ergebnis"), GlaserControl.VarErgebnis)
        Assert.Equal("c", e.Fall)
        Assert.Equal(0.458, e.Tauwasser_m_W_T, 3)
        Assert.Equal(0.47, e.Verdunstung_m_W_V, 2)
        Assert.Equal("Erfüllt", e.Ergebnis)
    End Sub

    ' Without condensation the vapour pressure falls linearly with the sd value, so eight equal
    ' layers lower it in eight equal steps down to the outdoor pressure.
    <Fact>
    Public Sub EqualLayersLowerThePressureInEqualSteps()
        Dim g = NewControl()
        For i = 1 To 8
            g.Add(i, "Holzfaser", 200, 0.025, 0.05, 5, 5, 101)
        Next
        g.Aktualisieren()
        Dim psw = CType(Field(g, "Berechnung_Druck_Psw"), Single())
        Dim pi = CSng(Field(g, "Berechnung_Druck_Pi"))
        Dim pe = CSng(Field(g, "Berechnung_Druck_Pe"))
        For i = 1 To 8
            Assert.Equal(pi - (pi - pe) * i / 8, psw(i), 1)
        Next
    End Sub

    ' Table 5 of DIN 4108-3 interpolated within one degree; outside -20.9 to 30.9 degrees it gives 0.
    <Theory>
    <InlineData(20.5F, 2413.5F)>
    <InlineData(-10.0F, 260.0F)>
    <InlineData(31.0F, 0.0F)>
    <InlineData(-21.0F, 0.0F)>
    Public Sub SaturationPressureFollowsTheTable(ByVal temp As Single, ByVal pascal As Single)
        Assert.Equal(pascal, NewControl().Wert_DampfDruck(temp), 1)
    End Sub

    ' The three diagrams are saved in the temp folder below the data folder.
    <Fact>
    Public Sub TheDiagramsAreSavedInTheDataFoldersTempFolder()
        Dim g = NewControl()
        Directory.CreateDirectory(Path.Combine(g.DatenPfad, "temp"))
        g.Add(1, "Beton", 2400, 0.2, 2.1, 70, 150, 101)
        g.Aktualisieren()
        g.Picture()
        Assert.Equal({"Tauperiode.jpg", "Temperatur.jpg", "Verdunstungsperiode.jpg"},
                     Directory.GetFiles(Path.Combine(g.DatenPfad, "temp")).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f).ToArray())
    End Sub

End Class
