/*
 * Declares a resizable tool window whose whole client area is one multiline, vertically scrolling
 * text box. Callers reach the box through the internal Details property to set or read its text.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;

namespace Torvolio.PlugIns.Quantities
{
	public class DetailsForm : Form
	{
		private System.ComponentModel.IContainer components;
    private System.Windows.Forms.TextBox txtDetails;
		
		public DetailsForm()
		{
      Initialize();
		}

    /// <summary>
    /// Exposes the text box itself within the assembly, so callers set its Text and other
    /// properties directly.
    /// </summary>
    internal System.Windows.Forms.TextBox Details
    {
      get { return txtDetails; }
    }

    /// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only the components container is disposed here; the text box sits in Controls and is
			// released by the base Form disposal.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void Initialize()
		{
			this.txtDetails = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// txtDetails
			// 
			this.txtDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			// A fixed-pitch font keeps columns of text aligned.
			this.txtDetails.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtDetails.Location = new System.Drawing.Point(0, 0);
			this.txtDetails.Multiline = true;
			this.txtDetails.Name = "txtDetails";
			this.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			// Text box and client area are both 624 by 446, so the docked box fills the window
			// from the start.
			this.txtDetails.Size = new System.Drawing.Size(624, 446);
			this.txtDetails.TabIndex = 0;
			// 
			// DetailsForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6, 13);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(624, 446);
			this.Controls.Add(this.txtDetails);
			// A sizable tool window with no icon and no taskbar entry.
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Name = "DetailsForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Text = "Details";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
