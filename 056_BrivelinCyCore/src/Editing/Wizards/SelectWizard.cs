namespace Torvolio.CyCore.Editing.Wizards
{
	using System;

	/// <summary>
	/// The select mode of the modification tools: ends the running tool and puts the main window
	/// back into selection.
	/// </summary>
	public static class SelectWizard
	{
		public static void OnSelectWizard(IView activeView, Guid toolId)
		{
			if (Application.MDIParent == null)
			{
				return;
			}

			// The main window aborts the active tool and checks its selection button.
			Application.MDIParent.SetSelectionMode(true);
		}
	}
}
