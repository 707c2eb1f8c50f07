/*
 * Holds the options for copying a story and supplies the dialog page that edits them. The options
 * are the target document and view, whether to create a new building, the story name, the project
 * flags, two level values and a target building. Clone and the public CopyValuesTo share the
 * private typed CopyValuesTo, which copies all ten fields one by one.
 */
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
	public class CopyStorySettings : CyDialogData, ICyDialogPageProvider
	{
		private Document currDoc;

		private IView currLayout;

		private bool bNewBuilding;

		private bool newProject;

		private double newLevel;

		private BBuilding newBuilding;

		internal CopyStorySettings(Document targetDoc, IView targetView, double level)
		{
			// Level and NewLevel both start at the given level and are set independently
			// afterwards.
			newLevel = level;
			Level = level;
			currDoc = targetDoc;
			currLayout = targetView;
			// MaximizeView defaults to true only through this constructor; a clone takes its
			// original's value.
			MaximizeView = true;
		}

		private CopyStorySettings(CopyStorySettings original)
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

		public bool NewBuilding
		{
			get
			{
				return bNewBuilding;
			}
			set
			{
				bNewBuilding = value;
			}
		}

		public string StoryName { get; set; }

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

		public double Level { get; set; }

		public bool MaximizeView { get; set; }

		public BBuilding TargetBuilding
		{
			get
			{
				return newBuilding;
			}
			set
			{
				newBuilding = value;
			}
		}

		public double NewLevel
		{
			get
			{
				return newLevel;
			}
			set
			{
				newLevel = value;
			}
		}

		private void CopyValuesTo(CopyStorySettings destination)
		{
			destination.currDoc = currDoc;
			destination.currLayout = currLayout;
			destination.bNewBuilding = bNewBuilding;
			destination.StoryName = StoryName;
			destination.newProject = newProject;
			destination.ChangeProject = ChangeProject;
			destination.MaximizeView = MaximizeView;
			destination.Level = Level;
			destination.newBuilding = newBuilding;
			destination.newLevel = newLevel;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			// A destination of any other CyDialogData type is left unchanged, without an error.
			if (destination is CopyStorySettings copyStorySettings)
			{
				CopyValuesTo(copyStorySettings);
			}
		}

		public override object Clone()
		{
			return new CopyStorySettings(this);
		}

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			CopyStorySettingsPage copyStorySettingsPage = new CopyStorySettingsPage();
			copyStorySettingsPage.ListImage = ResourceHelper.LoadBitmap("imgCopyStoryProps32");
			copyStorySettingsPage.TreeImage = ResourceHelper.LoadBitmap("imgCopyStory16");
			// The page receives this instance as its data reference.
			copyStorySettingsPage.SetDataReference(this);
			// With a parent node the page is nested under it; otherwise it goes at the top level
			// of the page container.
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(copyStorySettingsPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(copyStorySettingsPage);
			}
			return true;
		}
	}
}
