namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Handed to ICyWizardPageProvider.AddWizardPages: the wizard the data object adds its pages to.
	/// </summary>
	public class CyWizardPageArgs
	{
		private readonly CyWizard wizardDialog;

		public CyWizardPageArgs(CyWizard wizardDialog)
		{
			this.wizardDialog = wizardDialog;
		}

		public CyWizard WizardDialog
		{
			get { return wizardDialog; }
		}
	}
}
