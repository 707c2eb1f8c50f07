namespace Torvolio.CyGUI.Controls
{
	partial class BoundsSelector
	{
		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BoundsSelector));
			this.SuspendLayout();
			// 
			// BoundsSelector
			// 
			resources.ApplyResources(this, "$this");
			this.SplitButton = false;
			this.ResumeLayout(false);
		}

		#endregion
	}
}
