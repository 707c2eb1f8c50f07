namespace Torvolio.CyCore.Editing.Wizards
{
	using System;

	/// <summary>
	/// The delete mode of the modification tools: deletes the selected objects of the document
	/// shown in the active view (the objects that may not be deleted stay).
	/// </summary>
	public static class DeleteWizard
	{
		public static void OnDeleteWizard(IView activeView, Guid toolId)
		{
			Document document = activeView != null ? activeView.Document : Application.ActiveDocument;
			if (document == null || document.SelectedObjects.Count < 1)
			{
				return;
			}

			document.DeleteSelectedObjects();
		}
	}
}
