using System.Linq;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyMath;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PrilaZo;
using Torvolio.Tests;
using Xunit;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.QuantitySurvey.Tests
{
    public class QuantitySurveyTests
    {
        /// <summary>The plug-in the program loaded refuses this application, whose guid is not the one it asks for.</summary>
        [Fact]
        public void ThePlugInRefusesThisApplication()
        {
            ProgramWindow.Run(window => Assert.False(CyPlugInHost.PlugIns.Cast<PlugInData>().Single(d => d.PlugIn is QuantitySurvey).Initialized));
        }

        /// <summary>The survey's entry of a 5 m outer wall (inserted as the wall tool does, in a plan view) lists its volume:
        /// length times thickness times height.</summary>
        [Fact]
        public void WallEntryListsTheWallsVolume()
        {
            ProgramWindow.Run(window =>
            {
                ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
                window.InvokeToolClickEvent("New2DView");
                BStory story = AECManager.GetEnvironment(Application.ActiveDocument).Buildings.Cast<BBuilding>().Single().Stories.Cast<BStory>().Single();
                Document doc = story.Document;
                BasePropertiesCollList props = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)WallType.Outer);
                // the layer's material, as the material catalog gives it
                var layout = (BaseLayoutProperties)props.GetTypedObject(typeof(BaseLayoutProperties));
                layout.Materials.Clear();
                layout.Materials.Add(new AECMaterial("Brick", "B1"));
                var wall = new BaseWall(doc, story, new Vector3(0, 0, 0), new Vector3(5, 0, 0), 0, 0, props);
                doc.Insert(wall, story.CurrentFoil, "Wall");

                var node = (QuantityNode)QuantitySurvey.GetElementList().Single(n => n.Type == typeof(BaseWall));
                node.GetQuantities(wall);

                string volume = ((Unit)GlobalConfig.Units[(int)UnitType.Volume].Clone()).FormatValue(5 * wall.Thickness * wall.Height, false);
                Assert.Equal(volume, node.OutDataList.Single(i => i.Text == "Volume").Content);
            });
        }
    }
}
