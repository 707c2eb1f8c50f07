using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Resources;

namespace Torvolio.CaltaRa
{
	/// <summary>
	/// Asks before a foil's offset change moves its objects out of the story: above the story's top
	/// (a new offset of zero or more) or below the story's level (a negative offset). OK moves the
	/// objects, Cancel keeps the old offset.
	/// </summary>
	public class FoilLevelChangedDialog : CyDialog
	{
		private System.Windows.Forms.Label lblMessage;

		public FoilLevelChangedDialog(bool aboveStory)
		{
			this.lblMessage = new System.Windows.Forms.Label();
			this.SuspendLayout();
			this.lblMessage.Location = new Point(12, 12);
			this.lblMessage.Size = new Size(320, 48);
			this.lblMessage.Text = Strings.ResourceManager.GetString(aboveStory ? "FoilLevelChanged.AboveStory" : "FoilLevelChanged.BelowStory");
			this.Text = Strings.ResourceManager.GetString("FoilLevelChanged.Title");
			this.Controls.Add(this.lblMessage);
			this.ResumeLayout(false);
		}
	}
}
