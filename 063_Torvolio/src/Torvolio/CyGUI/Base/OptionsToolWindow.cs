using System;
using System.Windows.Forms;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// The options window of a dialog: a property grid with the options of the dialog's data;
	/// each changed value is reported by OptionChanged.
	/// </summary>
	public class OptionsToolWindow : CySlideDialog
	{
		private readonly PropertyGrid propertyGrid;

		public OptionsToolWindow(Form parentDialog) : base(parentDialog)
		{
			Text = ResourceHelper.GetString("strOptionsWindowTitle");
			propertyGrid = new PropertyGrid();
			propertyGrid.Dock = DockStyle.Fill;
			propertyGrid.ToolbarVisible = false;
			propertyGrid.PropertyValueChanged += new PropertyValueChangedEventHandler(OnPropertyValueChanged);
			Controls.Add(propertyGrid);
		}

		public PropertyGrid PropertyGrid
		{
			get { return propertyGrid; }
		}

		public event OptionsEventHandler OptionChanged;

		private void OnPropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
		{
			if (OptionChanged != null)
				OptionChanged(this, new OptionsEventArgs(e.ChangedItem, e.OldValue));
		}
	}
}
