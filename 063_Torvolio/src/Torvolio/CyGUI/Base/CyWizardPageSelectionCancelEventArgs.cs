using System.ComponentModel;

namespace Torvolio.CyGUI.Base
{
	/// <summary>
	/// Event data of a page change in a wizard; setting Cancel in the -ing events keeps the old page.
	/// </summary>
	public class CyWizardPageSelectionCancelEventArgs : CancelEventArgs
	{
		private readonly CyWizardPage oldPage;
		private readonly CyWizardPage newPage;

		public CyWizardPageSelectionCancelEventArgs(CyWizardPage oldPage, CyWizardPage newPage)
		{
			this.oldPage = oldPage;
			this.newPage = newPage;
		}

		public CyWizardPage OldPage
		{
			get { return oldPage; }
		}

		public CyWizardPage NewPage
		{
			get { return newPage; }
		}
	}
}
