namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;
	using System.Windows.Forms;

	using Torvolio.CyGUI.Base;

	using Torvolio.CyCore.Collections;

	/// <summary>
	/// A source object of the property assignment that offers options on which target objects
	/// receive its properties (e.g. only outer walls).
	/// </summary>
	public interface IChooseTargetOptionsProvider
	{
		/// <summary>
		/// Creates the control that shows and edits the options.
		/// </summary>
		UserControl CreateOptionsControl(CyDialogData optionsData);

		/// <summary>
		/// Creates the options, preset for this source object.
		/// </summary>
		CyDialogData CreateOptionsData();

		/// <summary>
		/// Removes the target objects that the options leave out.
		/// </summary>
		void FilterTargetObjects(BaseObjectCollList targetObjects, CyDialogData optionsData);
	}
}
