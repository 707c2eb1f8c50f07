/*
 * Holds the options for copying a building (source and target documents, target view, building
 * name and the project and view flags) and supplies the dialog page that edits them. Clone and the
 * public CopyValuesTo both go through the private typed CopyValuesTo, which copies every field one
 * by one.
 */
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
	public class CopyBuildingSettings : CyDialogData, ICyDialogPageProvider
	{
		private Document currDoc;

		private IView currLayout;

		private bool newProject;

		internal CopyBuildingSettings(Document targetDoc, IView targetView)
		{
			currDoc = targetDoc;
			currLayout = targetView;
			// MaximizeView defaults to true only through this constructor; a clone takes whatever
			// value its original holds.
			MaximizeView = true;
		}

		private CopyBuildingSettings(CopyBuildingSettings original)
		{
			original.CopyValuesTo(this);
		}

		public Document TargetDoc
		{
			get
			{
				return currDoc;
			}
			set
			{
				currDoc = value;
			}
		}

		public IView TargetView
		{
			get
			{
				return currLayout;
			}
			set
			{
				currLayout = value;
			}
		}

		public string BuildingName { get; set; }

		public bool NewProject
		{
			get
			{
				return newProject;
			}
			set
			{
				newProject = value;
			}
		}

		public bool ChangeProject { get; set; }

		public bool MaximizeView { get; set; }

		public Document SourceDoc { get; set; }

		private void CopyValuesTo(CopyBuildingSettings destination)
		{
			destination.currDoc = currDoc;
			destination.currLayout = currLayout;
			destination.BuildingName = BuildingName;
			destination.newProject = newProject;
			destination.ChangeProject = ChangeProject;
			destination.MaximizeView = MaximizeView;
			destination.SourceDoc = SourceDoc;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			// A destination of any other CyDialogData type is left unchanged, without an error.
			if (destination is CopyBuildingSettings copyBuildingSettings)
			{
				CopyValuesTo(copyBuildingSettings);
			}
		}

		public override object Clone()
		{
			return new CopyBuildingSettings(this);
		}

		public virtual bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			CopyBuildingSettingsPage copyBuildingSettingsPage = new CopyBuildingSettingsPage();
			copyBuildingSettingsPage.ListImage = ResourceHelper.LoadBitmap("imgCopyStoryProps32");
			copyBuildingSettingsPage.TreeImage = ResourceHelper.LoadBitmap("imgCopyStory16");
			// The page receives this instance as its data reference.
			copyBuildingSettingsPage.SetDataReference(this);
			// With a parent node the page is nested under it; otherwise it goes at the top level
			// of the page container.
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(copyBuildingSettingsPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(copyBuildingSettingsPage);
			}
			return true;
		}
	}
}
