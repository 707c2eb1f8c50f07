using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The dialog page of a <see cref="SavePictureData"/>: a property grid on the (copied) data
	/// with the size of the picture and its file. Each edit marks the data changed; the dialog
	/// saves the picture on OK or Apply.
	/// </summary>
	public class SavePictureDataPage : CyUserDialogPage
	{
		private readonly PropertyGrid propertyGrid;

		public SavePictureDataPage()
		{
			this.propertyGrid = new PropertyGrid();
			this.propertyGrid.Dock = DockStyle.Fill;
			this.propertyGrid.ToolbarVisible = false;
			this.propertyGrid.PropertySort = PropertySort.NoSort;
			this.propertyGrid.BrowsableAttributes = new AttributeCollection(new CategoryAttribute(SavePictureData.PropertyCategory));
			this.propertyGrid.PropertyValueChanged += new PropertyValueChangedEventHandler(OnPropertyValueChanged);
			this.Controls.Add(this.propertyGrid);
			this.Size = new Size(360, 320);
			this.Text = ResourceHelper.GetString("Graphics3D.SavePicturePage.Text");
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			SavePictureData data = Data as SavePictureData;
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
			OnNonVisualParamChanged(sender, e);
		}
	}
}
