using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Asks how the stories next to a story whose level changed follow it, one choice for the stories
	/// above and one for those below: 0 stretch or shrink the adjacent story, 1 move all stories on
	/// that side, 2 leave them as they are. Stretching is offered only where the adjacent story keeps
	/// a positive height; a side without stories is disabled.
	/// </summary>
	public class AdjustStoriesDialog : CyDialog
	{
		private System.Windows.Forms.Label lblAbove;
		private System.Windows.Forms.Label lblBelow;
		private UltraOptionSet optAbove;
		private UltraOptionSet optBelow;

		public AdjustStoriesDialog(bool hasStoryAbove, bool hasStoryBelow, bool stretchAbove, bool stretchBelow)
		{
			this.SuspendLayout();
			this.lblAbove = CreateLabel("AdjustStories.Above", 12);
			this.optAbove = CreateOptions("AdjustStories.StretchAbove", "AdjustStories.MoveAbove", "AdjustStories.KeepAbove", 32, hasStoryAbove, stretchAbove);
			this.lblBelow = CreateLabel("AdjustStories.Below", 120);
			this.optBelow = CreateOptions("AdjustStories.StretchBelow", "AdjustStories.MoveBelow", "AdjustStories.KeepBelow", 140, hasStoryBelow, stretchBelow);
			this.Text = Strings.ResourceManager.GetString("AdjustStories.Title");
			this.Controls.AddRange(new Control[] { this.lblAbove, this.optAbove, this.lblBelow, this.optBelow });
			this.ResumeLayout(false);
		}

		/// <summary>The choice for the stories above (index 0 stretch, 1 move all, 2 keep).</summary>
		public UltraOptionSet OptAbove
		{
			get { return this.optAbove; }
		}

		/// <summary>The choice for the stories below (index 0 stretch, 1 move all, 2 keep).</summary>
		public UltraOptionSet OptBelow
		{
			get { return this.optBelow; }
		}

		/// <summary>Whether all stories above are moved by the level change.</summary>
		public bool TranslateStoriesAbove
		{
			get { return this.optAbove.CheckedIndex == 1; }
		}

		/// <summary>Whether all stories below are moved by the level change.</summary>
		public bool TranslateStoriesBelow
		{
			get { return this.optBelow.CheckedIndex == 1; }
		}

		private static System.Windows.Forms.Label CreateLabel(string key, int top)
		{
			System.Windows.Forms.Label label = new System.Windows.Forms.Label();
			label.Location = new Point(12, top);
			label.Size = new Size(320, 18);
			label.Text = Strings.ResourceManager.GetString(key);
			return label;
		}

		private static UltraOptionSet CreateOptions(string stretchKey, string moveKey, string keepKey, int top, bool enabled, bool stretch)
		{
			UltraOptionSet options = new UltraOptionSet();
			((System.ComponentModel.ISupportInitialize)options).BeginInit();
			options.Items.AddRange(new ValueListItem[] {
				new ValueListItem(0, Strings.ResourceManager.GetString(stretchKey)),
				new ValueListItem(1, Strings.ResourceManager.GetString(moveKey)),
				new ValueListItem(2, Strings.ResourceManager.GetString(keepKey)) });
			// A story that would get no positive height cannot take up the change.
			options.Items[0].Enabled = stretch;
			options.CheckedIndex = stretch ? 0 : 1;
			options.ItemSpacingVertical = 6;
			options.Location = new Point(24, top);
			options.Size = new Size(308, 76);
			options.Enabled = enabled;
			((System.ComponentModel.ISupportInitialize)options).EndInit();
			return options;
		}
	}
}
