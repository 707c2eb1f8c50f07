/*
 * Asks where a new story should be inserted, using two option items. The constructor's flag
 * chooses the wording, "above" or "below", and InsertFromCurrent reports whether the second
 * option, the one relative to the current story, was picked.
 */
using System.Xml.Xsl;
using System.Text;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa.Model
{
	public class InsertStoryDialog : CyDialog
	{
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optLocation;
		private System.Windows.Forms.Label lblLocation;
		private System.ComponentModel.Container components = null;

		public InsertStoryDialog(bool above)
		{
			InitializeComponent();

			// The "above" texts are set first and then overwritten when above is false. Item 0 is
			// the general position and item 1 the position relative to the current story.
			optLocation.Items[0].DisplayText = ResourceHelper.GetString("strInsertStoryAbove");
			optLocation.Items[1].DisplayText = ResourceHelper.GetString("strInsertStoryAboveCurrent");

			if(!above)
			{
				optLocation.Items[0].DisplayText = ResourceHelper.GetString("strInsertStoryBelow");
				optLocation.Items[1].DisplayText = ResourceHelper.GetString("strInsertStoryBelowCurrent");
			}
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// True only when item 1 is checked; the designer starts the selection at item 0.
		/// </summary>
		public bool InsertFromCurrent
		{ 
			get 
			{ return optLocation.CheckedIndex == 1; }
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InsertStoryDialog));
            Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
            this.optLocation = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
            this.lblLocation = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.optLocation)).BeginInit();
            this.SuspendLayout();
            // 
            // optLocation
            // 
            this.optLocation.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            this.optLocation.CheckedIndex = 0;
            valueListItem1.DataValue = "Default Item";
            resources.ApplyResources(valueListItem1, "valueListItem1");
            valueListItem2.DataValue = "ValueListItem1";
            resources.ApplyResources(valueListItem2, "valueListItem2");
            this.optLocation.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2});
            this.optLocation.ItemSpacingVertical = 8;
            resources.ApplyResources(this.optLocation, "optLocation");
            this.optLocation.Name = "optLocation";
            this.optLocation.TextIndentation = 2;
            // 
            // lblLocation
            // 
            resources.ApplyResources(this.lblLocation, "lblLocation");
            this.lblLocation.Name = "lblLocation";
            // 
            // InsertStoryDialog
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.lblLocation);
            this.Controls.Add(this.optLocation);
            this.Name = "InsertStoryDialog";
            this.Controls.SetChildIndex(this.optLocation, 0);
            this.Controls.SetChildIndex(this.lblLocation, 0);
            ((System.ComponentModel.ISupportInitialize)(this.optLocation)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion
	}
}
