namespace Torvolio.CyCore.Editing.Wizards
{
	using System;
	using System.Collections.Generic;
	using System.Windows.Forms;

	using Torvolio.CyGUI.Base;
	using Torvolio.CyCore.Views;
	using Application = Torvolio.CyCore.Application;
	using ResourceHelper = Torvolio.CyCore.ResourceHelper;

	/// <summary>
	/// The close views mode of the modification tools: the user picks in a wizard which views of
	/// the document to close, and they are closed together without asking for each one.
	/// </summary>
	public static class CloseViewsWizard
	{
		private static bool isClosingViews;

		/// <summary>
		/// True while the chosen views are being closed; the closing view then asks nothing.
		/// </summary>
		public static bool IsClosingViews
		{
			get { return isClosingViews; }
		}

		public static void OnCloseViewsWizard(IView activeView, Guid toolId)
		{
			Document document = activeView != null ? activeView.Document : Application.ActiveDocument;
			if (document == null || Application.MDIParent == null)
			{
				return;
			}

			// Every view of the document is offered, all of them checked.
			ChooseViewsData viewsData = new ChooseViewsData(new ViewSelectionList(document));
			CyDialogDataList dialogDataList = new CyDialogDataList(null, 1);
			dialogDataList.Add(viewsData);

			List<IView> views;
			using (CyWizard wizard = new CyWizard())
			{
				wizard.Text = ResourceHelper.GetString("Tool_CloseViewsMode");
				if (wizard.ShowDialog(Application.MDIWindow, dialogDataList) != DialogResult.OK)
				{
					return;
				}
				views = viewsData.ViewSelection.SelectedViews;
			}

			isClosingViews = true;
			try
			{
				foreach (IView view in views)
				{
					Application.MDIParent.CloseView(view);
				}
			}
			finally
			{
				isClosingViews = false;
			}
		}
	}
}
