Imports System.IO
Imports System.Windows.Forms
Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.PlugIns.PsiTherm.Elements
Imports Brivelin.PlugIns.PsiTherm.Elements.Boundarys
Imports Brivelin.PlugIns.PsiTherm.Elements.SuperElements
Imports Brivelin.PlugIns.PsiTherm.Forms
Imports DevComponents.AdvTree
Imports Infragistics.Win.UltraWinToolbars
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.Tests
Imports Torvolio.ZenlaFen
Imports Xunit
Imports CyApp = Torvolio.CyCore.Application
Imports PsiThermPlugIn = Brivelin.PlugIns.PsiTherm.PsiTherm

''' <summary>
''' The C1 assistant's jobs in the program's window (behind the registration check): its builder makes thermal bridge
''' details from templates and calculates them in the new view; its supplement 2 form lists the details of the
''' standard and opens the chosen one.
''' </summary>
Public Class C1AssistentTests

    Private Const Category As String = "Dynamischer Wärmebrückenkatalog"

    Shared Sub New()
        ' Without an entry assembly (the test runner's domain) My.Application.Info.DirectoryPath is the test's folder,
        ' not the program's: the assistant's data folders are put below it as they stand below the program's folder.
        Dim plugIns = Path.Combine(ProgramWindow.ProgramFolder, "PlugIns")
        For Each folder In {"C1Assistent", "C1BB2"}
            Dim target = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PlugIns", folder)
            Directory.CreateDirectory(target)
            For Each f In Directory.GetFiles(Path.Combine(plugIns, folder))
                File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
            Next
        Next
    End Sub

    Private Shared Function Find(c As Control, name As String) As Control
        Return ProgramWindow.AllControls(c).FirstOrDefault(Function(x) x.Name = name)
    End Function

    Private Shared Function TopModal() As Form
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
    End Function

    ''' <summary>A user OKs message boxes and leaves the calculation protocol, which runs and closes itself.</summary>
    Private Shared Function Ok(f As Form) As Button
        If TypeOf f Is PsiThermCalcProtocol Then Return Nothing
        Return ProgramWindow.AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK")
    End Function

    ''' <summary>A new document; the material database the program ships is loaded through its import command (the test
    ''' runner's folder is not the program's, whose database the start reads). The assistant's category shows.</summary>
    Private Shared Function Start(window As MDIParent) As UltraToolbarsManager
        ProgramWindow.Answering("OK", Sub() window.InvokeToolClickEvent("New"))
        System.Windows.Forms.Application.DoEvents()
        Dim database = Path.Combine(ProgramWindow.ProgramFolder, "en-GB", "MaterialDatabase.ini")
        ProgramWindow.ChoosingFile(database, Sub() AECMaterialDatabase.ImportUserMaterials())
        Dim toolbars = window.Controls.OfType(Of UltraToolbarsDockArea)().First().ToolbarsManager
        Dim cat = toolbars.Toolbars("PlugIn").Tools.Cast(Of ToolBase)().Single(Function(t) t.SharedProps.Caption = Category)
        window.InvokeToolClickEvent(cat.Key)
        Return toolbars
    End Function

    Private Shared Function Tool(toolbars As UltraToolbarsManager, caption As String) As String
        Return toolbars.Toolbars("What").Tools.Cast(Of ToolBase)().Single(Function(t) t.SharedProps.Caption = caption AndAlso TypeOf t Is ButtonTool).Key
    End Function

    ''' <summary>What the user chooses in the builder after the template (materials...), if set.</summary>
    Private Shared Choosing As Action(Of Form)

    ''' <summary>The catalogue tool, the area (basement unless given), the template at the given place, calculation on,
    ''' "build"; returns the messages answered.</summary>
    Private Shared Function BuildTemplate(window As MDIParent, toolbars As UltraToolbarsManager, template As Integer, Optional area As String = "Button_Keller") As List(Of String)
        Dim stage = 0
        Dim answered = ProgramWindow.Answering(
            Function(f As Form) As Button
                If stage = 0 AndAlso f.Name = "Form_Waermebruecke_Bereich_Auswahl" Then
                    stage = 1
                    ' Clicks are posted, so that the user's tick ends before the next modal loop starts.
                    f.BeginInvoke(New Action(AddressOf CType(Find(f, area), Button).PerformClick))
                ElseIf stage = 1 AndAlso f.Name = "Form_Waermebruecke_bauen" Then
                    stage = 2
                    CType(Find(f, "Auswahl_Berechnung_Starten"), CheckBox).Checked = True
                    CType(Find(f, "Auswahl_Vorlage"), ComboBox).SelectedIndex = template
                    If Choosing IsNot Nothing Then Choosing(f)
                    f.BeginInvoke(New Action(AddressOf CType(Find(f, "Button_WB_erstellen"), Button).PerformClick))
                ElseIf stage = 2 AndAlso f.Name = "Form_Waermebruecke_bauen" Then
                    If f Is TopModal() Then f.Close()
                ElseIf f.Name <> "Form_Waermebruecke_Bereich_Auswahl" AndAlso f.Name <> "Form_Waermebruecke_bauen" Then
                    Return Ok(f)
                End If
                Return Nothing
            End Function,
            Sub() window.InvokeToolClickEvent(Tool(toolbars, Category)))
        Assert.Equal(2, stage)
        Return answered
    End Function

    ''' <summary>A value of the detail's psi calculation results (L2D, psi).</summary>
    Private Shared Function Result(detail As PsiDetailElement, name As String) As Double
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Dim results = GetType(PsiDetailElement).GetProperty("ResultsPsiCalc", flags).GetValue(detail)
        Return CDbl(results.GetType().GetProperty(name).GetValue(results))
    End Function

    ''' <summary>Two basement templates build two different details with material areas of the database's materials: the
    ''' first in the new document's empty detail, the second in a new thermal bridge view that becomes the active one; each
    ''' is calculated where it was built, with its inside boundaries counted in L2D (the first template's were stored as
    ''' free boundaries, and its L2D was 0).</summary>
    <Fact>
    Public Sub TwoTemplatesBuildAndCalculateTheirDetailsInNewViews()
        ProgramWindow.Run(
            Sub(window)
                Dim toolbars = Start(window)
                Dim first As PsiDetailElement = Nothing
                Dim firstArea = ""
                For Each template In {0, 2}
                    Dim before = CyApp.ActiveView
                    BuildTemplate(window, toolbars, template)
                    Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
                    Assert.NotNull(detail)
                    ' the first template builds into the new document's empty detail, the second needs a new view
                    If template > 0 Then Assert.NotSame(before, CyApp.ActiveView)
                    Dim areas = detail.Foil.BaseObjectList.Cast(Of Object)().OfType(Of SuperElementPoly)().ToList()
                    Assert.NotEmpty(areas)
                    ' the supplement 2 materials of the database: reinforced concrete and insulation among them
                    Assert.Contains(areas, Function(a) a.SuperProps.Lambda = 2.3)
                    Assert.Contains(areas, Function(a) a.SuperProps.Lambda = 0.04)
                    Assert.True(detail.IsCalculated())
                    Assert.True(Result(detail, "Value_L2D") > 0)
                    Dim area = String.Join(" ", areas.Select(Function(a) Math.Round(a.BoundPolys.Area, 4) & ":" & a.SuperProps.Lambda).OrderBy(Function(x) x))
                    If first Is Nothing Then
                        first = detail
                        firstArea = area
                    Else
                        Assert.NotSame(first, detail)
                        Assert.NotEqual(firstArea, area)
                    End If
                Next
            End Sub)
    End Sub
    ''' <summary>The ceiling template, built and calculated (without the convergence check), reports no failed calculation;
    ''' its psi is L2D less the U-value section's U·l.</summary>
    <Fact>
    Public Sub ACalculatedTemplateReportsNoFailure()
        ProgramWindow.Run(
            Sub(window)
                Dim answered = BuildTemplate(window, Start(window), 0, "Button_Decke")
                Assert.DoesNotContain(answered, Function(a) a.Contains("fehlgeschlagen"))
                Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
                Dim section = detail.Foil.BaseObjectList.Cast(Of Object)().OfType(Of UValueSectionElement)().Single()
                Dim l2d = Result(detail, "Value_L2D")
                Assert.True(l2d > 1)
                Assert.Equal(l2d - section.UValProps.UValue * section.UValProps.UValueLenght, Result(detail, "Value_Psi"), 4)
            End Sub)
    End Sub

    ''' <summary>The first basement ceiling template is meshed and calculated: its net, refined where its cells are
    ''' too slender, no longer keeps a link to a cell the refinement replaced (the calculation failed with an error
    ''' message and left the detail uncalculated).</summary>
    <Fact>
    Public Sub TheBasementCeilingTemplateIsCalculated()
        ProgramWindow.Run(
            Sub(window)
                Dim answered = BuildTemplate(window, Start(window), 0, "Button_Kellerdecke")
                Assert.DoesNotContain(answered, Function(a) a.Contains("#20914") OrElse a.Contains("fehlgeschlagen"))
                Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
                Assert.True(detail.IsCalculated())
            End Sub)
    End Sub

    ''' <summary>The aircrete basement template (101 005) finds the aircrete materials it names in the material database,
    ''' builds its walls and slab of them and is calculated (without these materials its walls and slab were left out, the
    ''' net fell apart and the solver stopped on a singular system).</summary>
    <Fact>
    Public Sub TheAircreteBasementTemplateIsCalculated()
        ProgramWindow.Run(
            Sub(window)
                Dim answered = BuildTemplate(window, Start(window), 1, "Button_Keller_YTONG")
                Assert.DoesNotContain(answered, Function(a) a.Contains("#20914") OrElse a.Contains("fehlgeschlagen"))
                Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
                Dim areas = detail.Foil.BaseObjectList.Cast(Of Object)().OfType(Of SuperElementPoly)().ToList()
                Assert.Contains(areas, Function(a) a.SuperProps.Lambda = 0.08)
                Assert.Contains(areas, Function(a) a.SuperProps.Lambda = 0.14)
                Assert.True(detail.IsCalculated())
                Assert.True(Result(detail, "Value_L2D") > 0)
            End Sub)
    End Sub

    ''' <summary>The points (x, y) of a detail's element's outline.</summary>
    Private Shared Function Outline(element As Torvolio.CyCore.Graphics2D.BasePoly) As List(Of Double())
        Return element.Polygon.Points.Select(Function(p) {p.x, p.y}).ToList()
    End Function

    ''' <summary>The basement ceiling on soil template (21) bounds its outside along the outer wall face and on along
    ''' the soil's top (y -0.28) to its far end (x -1.31); it ran through the soil's edges with the wall and the
    ''' foundation down to the bottom (y -1.31) and left the soil's top without a boundary.</summary>
    <Fact>
    Public Sub TheBasementCeilingOnSoilTemplateBoundsTheSoilsTopOutside()
        ProgramWindow.Run(
            Sub(window)
                BuildTemplate(window, Start(window), 1, "Button_Kellerdecke")
                Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
                Dim outside = Outline(detail.Foil.BaseObjectList.Cast(Of Object)().OfType(Of BoundaryElement)().Single(Function(b) b.BoundProps.BoundType = BoundaryType.outsideFree))
                Assert.Equal(-0.28, outside.Min(Function(p) p(1)), 4)
                Assert.Equal(-1.31, outside.Min(Function(p) p(0)), 4)
                Assert.True(detail.IsCalculated())
            End Sub)
    End Sub

    ''' <summary>The inside insulation template (116 003) gives the wall's innermost layer (x -0.01 to 0) the material
    ''' chosen for layer 4, here the concrete of layer 3, and layer 6 the plaster chosen for it (layers 4 and 6 had
    ''' each other's materials).</summary>
    <Fact>
    Public Sub TheInsideInsulationTemplateGivesEachWallLayerItsMaterial()
        ProgramWindow.Run(
            Sub(window)
                Choosing = Sub(f)
                               Dim selectors = ProgramWindow.AllControls(f).OfType(Of UserMaterialSelector)().Where(Function(s) s.Top >= 0).OrderBy(Function(s) s.Top).ToList()
                               selectors(3).InitMaterialSelector(selectors(2).AecMaterial)
                           End Sub
                Try
                    BuildTemplate(window, Start(window), 0, "Button_Innendaemmung_YTONG")
                Finally
                    Choosing = Nothing
                End Try
                Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
                Dim areas = detail.Foil.BaseObjectList.Cast(Of Object)().OfType(Of SuperElementPoly)().ToList()
                Dim layer = Function(x As Double) areas.Single(Function(a) Math.Abs(Outline(a).Max(Function(p) p(0)) - x) < 0.0001 AndAlso Outline(a).Min(Function(p) p(0)) > x - 0.011).SuperProps.Lambda
                Assert.Equal(2.3, layer(0))
                Assert.NotEqual(2.3, layer(-0.11))
            End Sub)
    End Sub

    ''' <summary>The supplement 2 form lists the entries of its navigation data in each of its five trees, its construction
    ''' tabs captioned; selecting one (in another construction tab than the one shown first, clicked by its caption) shows its
    ''' details, OK opens its detail in the builder of its area; Cancel closes the form without opening one.</summary>
    <Fact>
    Public Sub Supplement2FormListsEntriesAndOpensTheChosenDetail()
        ProgramWindow.Run(
            Sub(window)
                Dim toolbars = Start(window)
                Dim trees = {"BauteilTreeInnenwand", "BauteilTreeMonolitisch", "BauteilTreeAussengedaemmt", "BauteilTreeZweischalig", "BauteilTreeHolzbauweise"}
                Dim counts As New List(Of Integer)
                Dim chosen As String = Nothing
                Dim shown As String = Nothing
                Dim opened As String = Nothing
                Dim captions As String = Nothing
                ProgramWindow.Answering(
                    Function(f As Form) As Button
                        If f.Name = "Form_Beiblatt2" AndAlso counts.Count = 0 Then
                            For Each name In trees
                                counts.Add(CType(Find(f, name), AdvTree).Nodes.Count)
                            Next
                            If counts(1) = 0 Then f.Close() : Return Nothing
                            ' the user clicks the two-leaf wall tab and chooses its first entry
                            Dim tabs = CType(Find(f, "TabControlBauweise"), DevComponents.DotNetBar.SuperTabControl)
                            Dim strip = tabs.Controls.OfType(Of FlowLayoutPanel)().Single()
                            captions = String.Join(" ", strip.Controls.Cast(Of Control)().Select(Function(b) b.Text))
                            strip.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Zweischalig")?.PerformClick()
                            System.Windows.Forms.Application.DoEvents()
                            Dim tree = ProgramWindow.AllControls(tabs.SelectedTab.AttachedControl).OfType(Of AdvTree)().Single()
                            chosen = tree.Nodes(0).Text
                            tree.SelectedNode = tree.Nodes(0)
                            shown = Find(f, "Textfeld_Bezeichnung").Text
                            f.BeginInvoke(New Action(AddressOf CType(Find(f, "Button_OK"), Button).PerformClick))
                        ElseIf f.Name = "Form_Waermebruecke_bauen" AndAlso opened Is Nothing Then
                            opened = f.Text
                            f.BeginInvoke(New Action(AddressOf CType(Find(f, "Button_Abbrechen"), Button).PerformClick))
                        ElseIf f.GetType().Name = "MessageBoxForm" Then
                            Return Ok(f)
                        End If
                        Return Nothing
                    End Function,
                    Sub() window.InvokeToolClickEvent(Tool(toolbars, "DIN 4108 - Beiblatt 2")))
                Assert.Equal("Innenwand Monolithisch Außengedämmt Zweischalig Holzbauweise", captions)
                Assert.All(counts, Sub(c) Assert.True(c > 0))
                Assert.Equal(5, counts.Count)
                Assert.Equal(chosen, shown)
                Assert.Equal(shown, opened)

                ' Cancel: the form closes and no builder opens.
                Dim builders = 0
                ProgramWindow.Answering(
                    Function(f As Form) As Button
                        If f.Name = "Form_Beiblatt2" Then Return CType(Find(f, "Button_Abbrechen"), Button)
                        If f.Name = "Form_Waermebruecke_bauen" Then builders += 1 : f.Close()
                        Return Nothing
                    End Function,
                    Sub() window.InvokeToolClickEvent(Tool(toolbars, "DIN 4108 - Beiblatt 2")))
                Assert.Equal(0, builders)
                Assert.DoesNotContain(System.Windows.Forms.Application.OpenForms.Cast(Of Form)(), Function(f) f.Name = "Form_Beiblatt2")
            End Sub)
    End Sub

    ''' <summary>The supplement 2 form's side bar (its font Arial 10), as it opens and with its last group opened by a click
    ''' on its header, shows each group's and item's caption on a button tall enough for its font: the button leaves around
    ''' the caption the room that a default button leaves around the default font (23 - 13 px), in which Mono draws the
    ''' caption (23 px with a 10 pt font drew none).</summary>
    <Fact>
    Public Sub Supplement2SideBarShowsItsCaptionsOnButtonsTallEnoughForTheirFont()
        ProgramWindow.Run(
            Sub(window)
                Dim toolbars = Start(window)
                Dim buttons As New List(Of String)
                ProgramWindow.Answering(
                    Function(f As Form) As Button
                        If f.Name <> "Form_Beiblatt2" Then Return Ok(f)
                        If buttons.Count = 0 Then
                            For Each click In {False, True}
                                If click Then CType(Find(f, "SideBarGruppeGewerbe"), Button).PerformClick()
                                buttons.AddRange(Find(f, "SideBar1").Controls.OfType(Of Button)().Select(Function(b) b.Text & ": " & b.Height & " - " & b.Font.Height & " px, " & (b.Height - b.Font.Height >= 10)))
                            Next
                        End If
                        Return CType(Find(f, "Button_Abbrechen"), Button)
                    End Function,
                    Sub() window.InvokeToolClickEvent(Tool(toolbars, "DIN 4108 - Beiblatt 2")))
                Assert.Equal(11 + 7, buttons.Count)
                Assert.All(buttons, Sub(b) Assert.Matches("^[^:]+: \d+ - \d+ px, True$", b))
            End Sub)
    End Sub
End Class
