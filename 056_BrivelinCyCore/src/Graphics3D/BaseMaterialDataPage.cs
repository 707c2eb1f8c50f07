using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The dialog page of a <see cref="BaseMaterialData"/>: a property grid on the (copied) data
	/// that shows the material's properties for editing. Each edit marks the data changed; the
	/// dialog applies it to the material on OK or Apply and drops it on Cancel.
	/// </summary>
	public class BaseMaterialDataPage : CyUserDialogPage
	{
		private readonly PropertyGrid propertyGrid;

		public BaseMaterialDataPage()
		{
			this.propertyGrid = new PropertyGrid();
			this.propertyGrid.Dock = DockStyle.Fill;
			this.propertyGrid.ToolbarVisible = false;
			this.propertyGrid.PropertySort = PropertySort.Alphabetical;
			this.propertyGrid.BrowsableAttributes = new AttributeCollection(new CategoryAttribute(BaseMaterialData.PropertyCategory));
			this.propertyGrid.PropertyValueChanged += new PropertyValueChangedEventHandler(OnPropertyValueChanged);
			this.Controls.Add(this.propertyGrid);
			this.Size = new Size(360, 320);
			this.Text = ResourceHelper.GetString("Graphics3D.MaterialPage.Text");
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			BaseMaterialData data = Data as BaseMaterialData;
			if (data == null)
			{
				return UpdateDialogDataResult.DataTypeInvalid;
			}

			// the grid edits the data itself: only the way into the controls has work to do
			if (updateDialogData)
			{
				return UpdateDialogDataResult.DataValidated;
			}

			this.updatingDialogData = true;
			try
			{
				if (this.propertyGrid.SelectedObject != data)
				{
					this.propertyGrid.SelectedObject = data;
				}
				else
				{
					this.propertyGrid.Refresh();
				}
			}
			finally
			{
				this.updatingDialogData = false;
			}
			return UpdateDialogDataResult.DialogUpdated;
		}

		private void OnPropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
		{
			OnMaterialChanged(sender, e);
		}
	}
}
