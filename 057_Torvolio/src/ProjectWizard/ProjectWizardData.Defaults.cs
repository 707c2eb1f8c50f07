using Torvolio.CyGUI.Base;

namespace ProjectWizard
{
	partial class ProjectWizardData
	{
		/// <summary>
		/// The planner is the same from project to project: his address is read from the defaults.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return plannerData.ReadDefaults(eventArgs);
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return plannerData.WriteDefaults(eventArgs);
		}
	}
}
