Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.PlugIns.PsiTherm.Elements
Imports Brivelin.PlugIns.PsiTherm.Elements.Boundarys
Imports Brivelin.PlugIns.PsiTherm.Elements.SuperElements
Imports Infragistics.Win.UltraWinToolbars
Imports Torvolio.CaltaRa
Imports Torvolio.CaltaRa.Materials
Imports Torvolio.ZenlaFen
Imports Xunit
Imports CyApp = Torvolio.CyCore.Application
Imports PsiThermPlugIn = Brivelin.PlugIns.PsiTherm.PsiTherm

' Shows forms: run under an X display (xvfb-run).
Public Class C1AssistentTests

    Private Shared Function Find(c As Control, name As String) As Control
        If c.Name = name Then Return c
        For Each child As Control In c.Controls
            Dim found = Find(child, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Behind the registration check, the main window with the assistant and PsiTherm loaded by the host from
    ''' their folder (no licence: the program is the demo, so PsiTherm skips its lock check as the demo does): the
    ''' assistant's catalogue tool opens the area picker, "Keller" opens the builder, whose first template (psi value)
    ''' builds the detail in a new PsiTherm detail view: its material areas, the outside, two inside and the ground
    ''' boundary and two U value sections; the builder's calculation runs in its protocol window and the detail is
    ''' calculated.</summary>
    <Fact>
    Public Sub CatalogueToolBuildsTheFirstBasementDetailInAPsiThermView()
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Try
                                     BuildDetail()
                                 Catch e As Exception
                                     failure = e
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(300000), "the job did not end")
        If failure IsNot Nothing Then Throw New Exception("the job failed", failure)
    End Sub

    Private Shared Sub BuildDetail()
        ' The start as MDIParent.Main runs it before it builds the window.
        Torvolio.PrilaZo.GlobalConfig.Initialize()
        Torvolio.PrilaZo.VersionResources.Initialize()
        Torvolio.PrilaZo.IO.IOManager.Initialize()
        Torvolio.PrilaZo.GlobalConfig.ReadExeConfigFile()
        CyApp.Initialize()
        ' The program's layout: the plug-ins in their folder, the assistant's preview pictures in
        ' <program folder>\PlugIns\C1Assistent (under the test runner, the program folder is the
        ' folder the assistant is loaded from).
        Dim here = Path.GetDirectoryName(GetType(C1AssistentTests).Assembly.Location)
        Dim dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each name In {"Brivelin.Plugins.C1Assistent.dll", "Brivelin.PlugIns.PsiTherm.dll"}
            File.Copy(Path.Combine(here, name), Path.Combine(dir, name))
        Next
        Directory.CreateDirectory(Path.Combine(dir, "PlugIns", "C1Assistent"))
        For Each f In Directory.GetFiles(Path.Combine(here, "C1Assistent"))
            File.Copy(f, Path.Combine(dir, "PlugIns", "C1Assistent", Path.GetFileName(f)))
        Next
        CyApp.PlugInHost.CollectPlugIns(dir)
        CyApp.RegisterCoreBaseObjectTypes()
        CyApp.RegisterCoreBaseProperties()
        Torvolio.CyVisu.Public.SceneManager.StartupInitialize()
        CyApp.OnAppInitialized()

        Using window As New MDIParent()
            Dim stage = 0
            Dim user As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler user.Tick,
                Sub()
                    Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                    If f Is Nothing Then Return
                    ' Clicks are posted, so that this tick ends before the next modal loop starts.
                    If stage = 0 AndAlso f.Name = "Form_Waermebruecke_Bereich_Auswahl" Then
                        f.BeginInvoke(New Action(AddressOf CType(Find(f, "Button_Keller"), Button).PerformClick))
                        stage = 1
                    ElseIf stage = 1 AndAlso f.Name = "Form_Waermebruecke_bauen" Then
                        CType(Find(f, "Auswahl_Berechnung_Starten"), CheckBox).Checked = True
                        CType(Find(f, "Auswahl_Vorlage"), ComboBox).SelectedIndex = 0
                        f.BeginInvoke(New Action(AddressOf CType(Find(f, "Button_WB_erstellen"), Button).PerformClick))
                        stage = 2
                    ElseIf stage = 2 AndAlso f.Name = "Form_Waermebruecke_bauen" Then
                        f.Close()
                    ElseIf f.Name = "PsiThermCalcProtocol" Then
                        ' the calculation runs in it, it closes itself
                    Else
                        ' the first show's boxes (plug-ins that failed to load, expired trials)
                        Dim ok = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "OK")
                        If ok IsNot Nothing Then ok.PerformClick()
                    End If
                End Sub
            user.Start()
            Try
                window.Show()
                System.Windows.Forms.Application.DoEvents()
                ' The material database holds the supplement 2 materials the templates name, with their conductivities.
                Dim config As New Torvolio.PrilaZo.Configuration.CyConfig("Beiblatt2Materials", False)
                For Each m In {("Putz", 0.7), ("Mauerwerk Typ 1", 0.5), ("Estrich", 1.4), ("Dämmung", 0.04), ("Stahlbeton", 2.3), ("Erdreich", 2.0), ("unberuecksichtigt", 1.0)}
                    Dim cat = config.Categories("Beiblatt 2 - " & m.Item1, True)
                    cat.Options("ThermalConductivity", True).Value = m.Item2
                    Dim material As New AECMaterial("Beiblatt 2 - " & m.Item1)
                    material.ReadFromConfig(cat)
                    AECManager.MaterialDatabase.Root.Materials.Add(material)
                Next
                Dim toolbars = window.Controls.OfType(Of UltraToolbarsDockArea)().First().ToolbarsManager
                Dim category = toolbars.Toolbars("PlugIn").Tools.Cast(Of ToolBase)().Single(Function(t) t.SharedProps.Caption = "Dynamischer Wärmebrückenkatalog")
                window.InvokeToolClickEvent(category.Key)
                Dim tool = toolbars.Toolbars("What").Tools.Cast(Of ToolBase)().Single(Function(t) t.SharedProps.Caption = "Dynamischer Wärmebrückenkatalog" AndAlso TypeOf t Is ButtonTool)
                window.InvokeToolClickEvent(tool.Key)
            Finally
                user.Stop()
                Directory.Delete(dir, True)
            End Try
            Assert.Equal(2, stage)

            Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
            Assert.NotNull(detail)
            Assert.Equal(eCalculationType.psiValue, detail.CalculationType)
            Dim objects = detail.Foil.BaseObjectList.Cast(Of Object)().ToList()
            Assert.Equal(11, objects.OfType(Of SuperElementPoly)().Count())
            Assert.Equal(4, objects.OfType(Of BoundaryElement)().Count())
            Assert.Equal(2, objects.OfType(Of UValueSectionElement)().Count())
            Assert.True(detail.IsCalculated())
        End Using
    End Sub
End Class
