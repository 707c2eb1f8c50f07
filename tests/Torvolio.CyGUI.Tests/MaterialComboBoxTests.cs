/*
 * Gives two combo box items the same base material, then gives the first a new one; the second
 * item must keep a preview image 48 pixels wide.
 */
using Torvolio.CyGUI.Controls;
using Torvolio.CyVisu.Public;
using Xunit;

namespace Torvolio.CyGUI.Tests
{
    public class MaterialComboBoxTests
    {
        /// <summary>Items of one material share its preview; giving one item another material leaves the other's.</summary>
        [Fact]
        public void ChangingAnItemsMaterialKeepsTheSharedPreview()
        {
            using (MaterialComboBox box = new MaterialComboBox())
            {
                // SceneManager is started before any material is created.
                SceneManager.StartupInitialize();
                IMaterial material = SceneManager.CreateBaseMaterial();
                MaterialComboBoxItem first = new MaterialComboBoxItem(box, "A", material);
                MaterialComboBoxItem second = new MaterialComboBoxItem(box, "B", material);
                first.Material = SceneManager.CreateBaseMaterial();
                Assert.Equal(48, second.Image.Width);
            }
        }
    }
}
