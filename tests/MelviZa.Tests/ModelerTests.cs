using MelviZa.Ifc;
using Xunit;

namespace MelviZa.Tests
{
    public class ModelerTests
    {
        /// <summary>
        /// The thermal material table the modeler keeps in the model (a marked-up block): saved, changed and saved
        /// again, it reads back from the model with the last values.
        /// </summary>
        [Fact]
        public void ThermalMaterialTableIsKeptInTheModel()
        {
            var model = new IfcModel();
            var modeler = new IfcSectionalModeler(model);
            Assert.Null(modeler.ReadIfcThermalMaterialTable());

            modeler.GlobalThermalMaterials.Add(new IfcThermalMaterial { Name = "Insulation", ElementKeyWord = IfcKeys.Entites.IfcWall, Thickness = 0.12, Lambda = 0.04 });
            modeler.SaveThermalMaterialTable();
            modeler.GlobalThermalMaterials[0].Lambda = 0.035;
            modeler.SaveThermalMaterialTable();

            IfcThermalMaterialList table = modeler.ReadIfcThermalMaterialTable();
            IfcThermalMaterial read = Assert.Single(table);
            Assert.Equal("Insulation", read.Name);
            Assert.Equal(0.035, read.Lambda, 6);
            Assert.Single(model.Blocks);
        }
    }
}
