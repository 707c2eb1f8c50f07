/*
 * Fills an image combo box with one item per display mode once initialization ends, and maps
 * between the selection and a DisplayMode through each item's Tag. EndInit calls FillCombo, and
 * SelectedMode reads and writes the selection by matching tags.
 */
using System.Text;

using Torvolio.CyGUI.Controls;


using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Controls
{
	public class DisplayModeComboBox :	ImageComboBox, System.ComponentModel.ISupportInitialize
	{
		public void BeginInit()
		{
			// nothing to do
		}
		public void EndInit()
		{
			// Items exist only after this call, so setting SelectedMode before EndInit finds no
			// match and clears the selection.
			FillCombo();
		}

		public DisplayMode SelectedMode
		{
			get
			{
				// With no selection the getter reports GouraudTextured; a selected item that is
				// not an ImageComboBoxItem reports FullFeatured.
				if( SelectedIndex >= 0 )
				{
					ImageComboBoxItem itm = this.SelectedItem as ImageComboBoxItem;
					if( itm != null )
						return (DisplayMode)itm.Tag;
					else
						return DisplayMode.FullFeatured;
				}
				else
					return DisplayMode.GouraudTextured;
			}
			set
			{
                foreach (object obj in this.Items)
                {
                    ImageComboBoxItem itm = obj as ImageComboBoxItem;
                    // The unboxing cast expects each item's Tag to hold a DisplayMode, as
                    // FillCombo sets.
                    if (itm != null && value == (DisplayMode)itm.Tag)
                    {
                        this.SelectedItem = itm;
                        return;
                    }                    
                }
                    
                // A mode with no matching item leaves nothing selected, which the getter then
                // reads back as GouraudTextured.
                this.SelectedIndex = -1;
			}
		}


		
		#region private Methods
		private void FillCombo()
		{
			// Clearing first keeps repeated EndInit calls from duplicating the five entries.
			Items.Clear();
			ImageComboBoxItem itm;
			itm = new ImageComboBoxItem(ResourceHelper.GetString("strDisplayModeGouraudTextured"), ResourceHelper.LoadBitmap("imgDisplayModeGouraudTextured"));
			itm.Tag = DisplayMode.GouraudTextured;
			Items.Add(itm);
			itm = new ImageComboBoxItem(ResourceHelper.GetString("strDisplayModeWire"), ResourceHelper.LoadBitmap("imgDisplayModeWire"));
			itm.Tag = DisplayMode.Wire;
			Items.Add(itm);
			itm = new ImageComboBoxItem(ResourceHelper.GetString("strDisplayModeHiddenLine"), ResourceHelper.LoadBitmap("imgDisplayModeHiddenLine"));
			itm.Tag = DisplayMode.Hidden;
			Items.Add(itm);
			itm = new ImageComboBoxItem(ResourceHelper.GetString("strDisplayModeInklined"), ResourceHelper.LoadBitmap("imgDisplayModeInklined"));
			itm.Tag = DisplayMode.Inclined;
			Items.Add(itm);
			itm = new ImageComboBoxItem(ResourceHelper.GetString("strDisplayModeFullFeatured"), ResourceHelper.LoadBitmap("imgDisplayModeFullFeatured"));
            itm.Tag = DisplayMode.FullFeatured;
			Items.Add(itm);
		}
		#endregion
	}
}
