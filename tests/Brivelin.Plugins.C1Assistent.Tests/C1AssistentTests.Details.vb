Imports Brivelin.PlugIns.PsiTherm
Imports Brivelin.PlugIns.PsiTherm.Elements
Imports Brivelin.PlugIns.PsiTherm.Elements.SuperElements
Imports Torvolio.Tests
Imports Xunit
Imports CyApp = Torvolio.CyCore.Application
Imports PsiThermPlugIn = Brivelin.PlugIns.PsiTherm.PsiTherm
Imports Torvolio.CyMath

Partial Public Class C1AssistentTests

    ''' <summary>The elements of one kind in the detail of the active view.</summary>
    Private Shared Function Built(Of T)() As List(Of T)
        Dim detail = CType(PsiThermPlugIn.PsiThermObject.GetCurrentDetail(CyApp.ActiveView), PsiDetailElement)
        Return detail.Foil.BaseObjectList.Cast(Of Object)().OfType(Of T)().ToList()
    End Function

    ''' <summary>Two templates built with their default thicknesses lay their layers where they belong: the parapet
    ''' template 44's lower U-value section runs from the inner face to the window's outer face, so the layers it
    ''' crosses fill its length (it started beyond the outer face and stopped short of the inner one); the reveal
    ''' template 51's outer plaster L covers its inner corner (its corner lay on its outer edge, and the L closed
    ''' diagonally, leaving a gap beside the insulation).</summary>
    <Fact>
    Public Sub TwoTemplatesLayTheirLayersWhereTheyBelong()
        ProgramWindow.Run(
            Sub(window)
                Dim toolbars = Start(window)
                BuildTemplate(window, toolbars, 4, "Button_Bruestung")
                Dim u2 = Built(Of UValueSectionElement)().Single(Function(s) s.UValProps.Lettering = "U2")
                Assert.Equal((u2.EndPoint - u2.StartPoint).Length, u2.UValProps.LayerList.Sum(Function(l) l.Thickness), 4)

                BuildTemplate(window, toolbars, 1, "Button_Laibung")
                ' the plaster's leg (x 0.03 to 0.045) just below its top strip (y 0.2 to 0.215)
                Dim corner As New Vector2(0.034, 0.195)
                Assert.Single(Built(Of SuperElementPoly)().Where(Function(a) a.BoundPolys.Any(Function(p) p.IsPointInside(corner))))
            End Sub)
    End Sub
End Class
