using System.Linq;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.Settings;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Configuration;
using Torvolio.Tests;
using Xunit;

namespace Torvolio.CyCore.Tests;

public class QuantityTests
{
    private sealed class Factor : AreaPolyInfo
    {
        public Factor(double factor) : base(factor) { }
        public override object Clone() => new Factor(ContributionFactor);
    }

    private static Poly3Ex Square(double x, double size, double factor)
    {
        Poly3 outline = new Poly3(4, true);
        outline.Points.Add(new Vector3(x, x, 0));
        outline.Points.Add(new Vector3(x + size, x, 0));
        outline.Points.Add(new Vector3(x + size, x + size, 0));
        outline.Points.Add(new Vector3(x, x + size, 0));
        return new Poly3Ex(outline) { Tag = new Factor(factor) };
    }

    /// <summary>A 4 x 4 area less a 1 x 1 hole (factor -1), with a last part that counts nothing (factor 0): the
    /// formula puts the hole's factor before a bracket that it closes, and ends without an add symbol.</summary>
    [Fact]
    public void AreaFormulaOfAHoleIsWellFormed()
    {
        ProgramWindow.Run(window =>
        {
            AreaResult result = FormulaCreator.CreateAreaResult(new Poly3ExList { Square(0, 4, 1), Square(1, 1, -1), Square(2, 1, 0) });
            string formula = result.Formula;
            Assert.Equal(15, result.Area, 6);
            Assert.Equal(formula.Count(c => c == '('), formula.Count(c => c == ')'));
            Assert.Contains("-1" + FormulaCreator.Settings.Multiply + "(", formula);
            Assert.False(formula.TrimEnd().EndsWith(FormulaCreator.Settings.Add), formula);
        });
    }

    /// <summary>The materials stored as used (UsedMat1 first) are read into the settings that read the
    /// defaults, in the stored order.</summary>
    [Fact]
    public void CommonSettingsReadTheUsedMaterialsInTheStoredOrder()
    {
        CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs { ConfigCategory = new CyConfigCategory("Common") };
        args.ConfigCategory.SetValue("UsedMat1", "Brick");
        args.ConfigCategory.SetValue("UsedMat2", "Wood");
        CommonSettings settings = new CommonSettings();
        Assert.True(settings.ReadDefaults(args));
        Assert.Equal(new[] { "Brick", "Wood" }, settings.UsedMaterials.Select(m => m.MatName));
    }
}
