/*
 * A dialog with two labels and a checkbox that starts checked, whose state is exposed through
 * Translate.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;


namespace Torvolio.CaltaRa.Model
{
	public class TranslateStoriesDialog : CyDialog
	{


		public TranslateStoriesDialog()
		{
			InitializeComponent();
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) { components.Dispose(); }
			}
			base.Dispose(disposing);
		}


		/// <summary>
		/// Indicates whether the checkbox has been checked by the user or not.
		/// </summary>
		public bool Translate
		{
			get
			{
				// Reads the checkbox live, so it stays true unless the user clears the box.
				return this.cbTranslateStories.Checked;
			}
		}


		#region Windows designer generated code

		private System.Windows.Forms.Label lblAbove;
		private System.Windows.Forms.Label lblHint;
		private System.Windows.Forms.CheckBox cbTranslateStories;
		private System.ComponentModel.Container components = null;


		///<summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		///</summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TranslateStoriesDialog));
			this.lblAbove = new System.Windows.Forms.Label();
			this.lblHint = new System.Windows.Forms.Label();
			this.cbTranslateStories = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// lblAbove
			// 
			resources.ApplyResources(this.lblAbove, "lblAbove");
			this.lblAbove.Name = "lblAbove";
			// 
			// lblHint
			// 
			this.lblHint.BackColor = System.Drawing.SystemColors.Control;
			this.lblHint.ForeColor = System.Drawing.SystemColors.HotTrack;
			resources.ApplyResources(this.lblHint, "lblHint");
			this.lblHint.Name = "lblHint";
			// 
			// cbTranslateStories
			// 
			resources.ApplyResources(this.cbTranslateStories, "cbTranslateStories");
			this.cbTranslateStories.Checked = true;
			this.cbTranslateStories.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbTranslateStories.Name = "cbTranslateStories";
			this.cbTranslateStories.UseVisualStyleBackColor = true;
			// 
			// TranslateStoriesDialog
			// 
			this.Controls.Add(this.cbTranslateStories);
			this.Controls.Add(this.lblHint);
			this.Controls.Add(this.lblAbove);
			this.Name = "TranslateStoriesDialog";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion Windows designer generated code

	}
}
