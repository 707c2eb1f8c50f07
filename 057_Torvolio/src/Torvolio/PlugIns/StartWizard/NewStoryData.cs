using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Model;

namespace Torvolio.PlugIns.StartWizard
{
	/// <summary>
	/// Wizard data of the stories of the new building, lowest first: the story of the floor plan and the
	/// stories the roof page adds (an attic). The first story has the wall height of the floor-plan page.
	/// </summary>
	public class NewStoryData : CyDialogData
	{
		private List<StoryInfo> stories = new List<StoryInfo>();

		public NewStoryData()
		{
			BasePropertiesCollList storyPropertiesCollection = Application.BaseProps.FindBasePropertiesList(typeof(BStory));
			StoryProperties storyProperties = storyPropertiesCollection?.GetTypedObject(typeof(StoryProperties)) as StoryProperties;
			this.stories.Add(new StoryInfo(ResourceHelper.GetString("strDefaultStoryName"), storyProperties?.Height ?? 2.8));
		}

		private NewStoryData(NewStoryData source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// The stories, lowest first. While the wizard runs, the first story takes the wall height of the
		/// floor-plan data beside it.
		/// </summary>
		internal List<StoryInfo> StoryData
		{
			get
			{
				if (this.DialogDataObjects != null && this.stories.Count > 0)
				{
					foreach (object data in this.DialogDataObjects)
					{
						NewPlanData planData = data as NewPlanData;
						if (planData != null)
						{
							this.stories[0].Height = planData.Height;
						}
					}
				}
				return this.stories;
			}
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			NewStoryData data = destination as NewStoryData;
			if (data == null || data == this)
				return;
			data.stories = new List<StoryInfo>();
			foreach (StoryInfo story in this.stories)
				data.stories.Add(new StoryInfo(story.Name, story.Height));
		}

		public override object Clone()
		{
			return new NewStoryData(this);
		}
	}
}
