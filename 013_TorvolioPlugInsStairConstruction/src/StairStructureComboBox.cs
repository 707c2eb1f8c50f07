/*
 * Image combo box listing stair structure materials, wood and then concrete, each with a text
 * label and a bitmap loaded from resources.
 */
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.StairConstruction
{
	/// <summary>
	/// Summary description for StairStructureComboBox.
	/// </summary>
	public class StairStructureComboBox : ImageComboBox
	{	

		public StairStructureComboBox() : base()
		{
		}

		public void InitializeContent()
		{			
			// Clearing first means repeated calls never duplicate the two entries.
			Items.Clear();
			Items.Add(new ImageComboBoxItem(ResourceHelper.GetString("strStairMat_Wood"), ResourceHelper.LoadBitmap("imgStairMat_Wood")));
			Items.Add(new ImageComboBoxItem(ResourceHelper.GetString("strStairMat_Concrete"), ResourceHelper.LoadBitmap("imgStairMat_Concrete")));
		}

	} // class
} // namespace
